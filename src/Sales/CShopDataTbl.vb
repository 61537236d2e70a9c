' Keeps accumulated data for each shop, keyed by ShopID, with a nested record class that holds
' each column in a public field. The constructor registers the columns, OnNewRecord produces
' CShopDataRecord instances, and SyncWithFields copies values between a record and the table's
' Fields in either direction. Balance changes are made in one of two ways: SQL run against
' Sales_ShopData, filtered by RegisterID and ShopID, or the lbsIncreaseShopData stored procedure.
' The procedure receives its deltas from a CShopIncreaseData object that is created on first use.
' The Store methods clear that shared object before setting a single amount, so each call submits
' only that one change.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnDB
Imports lbDataAccessHelper
Imports VIPCardLibrary.Enums


Namespace Sales
''' <summary>
''' 商家积累数据
''' </summary>
Public Class CShopDataTbl
    Inherits TVIPCardTable

#Region "Table Defination"
    ''' <summary>
    ''' Factory hook used by the base table to create records of this table's own record type, bound
    ''' to this table.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        Return New CShopDataRecord(Me)
    End Function
    ''' <summary>
    ''' Returns a new, separate table instance that uses the same application object.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New CShopDataTbl(App)
    End Function

    ''' <summary>
    ''' Registers the columns of Sales_ShopData. The names here must match the string keys used in
    ''' SyncWithFields, because that method looks fields up by name.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sales_ShopData")
        With Fields
            With .AddNumericField("ShopID", "ShopID")
                ' Only ShopID is marked as the key, while the SQL in this class also filters by
                ' RegisterID.
                .IsPrimaryKey = True
            End With
            .AddNumericField("StoredValueAmount", "店面=储值金额", MyNumericDataType.Money)
            .AddNumericField("AccTotalAmount", "店面=累计储值", MyNumericDataType.Money).ShowInGrid = False
            .AddNumericField("StoredScoreQty", "店面=积分数量")

            .AddNumericField("AccTotalScoreQty", "累计=积分数量")
            ' The sys score columns use their own names as captions and are hidden from grids.
            .AddNumericField("StoredSysScoreQty", "StoredSysScoreQty").ShowInGrid = False
            .AddNumericField("AccTotalSysScoreQty", "AccTotalSysScoreQty").ShowInGrid = False

            .AddNumericField("StoredMsgCount", "店面=短信数量")
            .AddNumericField("AccStoredMsgCount", "累计=短信数量", MyNumericDataType.Int64).ShowInGrid = False

            .AddNumericField("ConsumedCount", "ConsumedCount").ShowInGrid = False
            .AddNumericField("ConsumedAmount", "ConsumedAmount", MyNumericDataType.Money).ShowInGrid = False
            .AddDateTimeField("LastConsumedDate", "LastConsumedDate").ShowInGrid = False

            ' The spare columns are declared as Byte, matching the Byte fields on the record.
            .AddNumericField("Spare1", "Spare1", MyNumericDataType.Byte).ShowInGrid = False
            .AddNumericField("Spare2", "Spare2", MyNumericDataType.Byte).ShowInGrid = False
            .AddNumericField("Spare3", "Spare3", MyNumericDataType.Byte).ShowInGrid = False
            .AddNumericField("Spare4", "Spare4", MyNumericDataType.Byte).ShowInGrid = False
            .AddNumericField("Spare5", "Spare5", MyNumericDataType.Byte).ShowInGrid = False

            ' ShopName is added through AddUnUsableField rather than as a numeric or date column,
            ' yet the record still syncs it; GetShopName reads the name from Sales_Shop instead.
            .AddUnUsableField("ShopName", "店面名称").ShowInGrid = False
        End With
    End Sub

#End Region


#Region "GetDetail"
    ''' <summary>
    ''' Looks up the shop's name in Sales_Shop for the current RegisterID. It returns the first
    ''' column of the first matching row, or an empty string when no row matches.
    ''' </summary>
    Public Function GetShopName(ByVal nShopID As Integer) As String
        Dim sSql As String
        sSql = "select ShopName from Sales_Shop where RegisterID=" & RegisterID & " and ShopID=" & nShopID
        Dim dt As DataTable = SelectDB.GetDataTable(sSql)
        If dt.Rows.Count > 0 Then
            Return dt.Rows(0)(0)
        Else
            Return ""
        End If
    End Function

#End Region
    ''' <summary>
    ''' Shared, so it can be called without a table instance. It subtracts each amount from both the
    ''' current and the accumulated column, reversing an earlier increase. For example,
    ''' fStoredValueAmount 50 lowers StoredValueAmount and AccTotalAmount by 50 each. The consumed
    ''' count and amount are reduced as well, while the sys score columns and LastConsumedDate are
    ''' left unchanged.
    ''' </summary>
    Public Shared Sub Undo_UpdateShopData(ByVal oApp As TVIPCardApplicationLib, ByVal nShopID As Integer, _
    ByVal fStoredValueAmount As Double, ByVal fStoredScoreQty As Double, ByVal nStoredMsgCount As Integer, ByVal nConsumedCount As Integer, ByVal fConsumedAmount As Double)
        Dim sSql As String
        Dim sWhere As String
        ' Each value is wrapped in parentheses, so a negative argument becomes "-(-5)" and acts as
        ' an addition rather than producing malformed SQL.
        sSql = oApp.DB.UpdateHead & " Sales_ShopData set " & _
            "StoredValueAmount=StoredValueAmount-(" & fStoredValueAmount & ")," & _
             "StoredScoreQty=StoredScoreQty-(" & fStoredScoreQty & ")," & _
            "StoredMsgCount=StoredMsgCount-(" & nStoredMsgCount & ")," & _
             "AccTotalAmount=AccTotalAmount-(" & fStoredValueAmount & ")," & _
              "AccTotalScoreQty=AccTotalScoreQty-(" & fStoredScoreQty & ")," & _
             "AccStoredMsgCount=AccStoredMsgCount-(" & nStoredMsgCount & ")," & _
              "ConsumedCount=ConsumedCount-(" & nConsumedCount & ")," & _
               "ConsumedAmount=ConsumedAmount-(" & fConsumedAmount & ")"

        ' The WHERE clause is appended on a new line after the SET list.
        sWhere = "where RegisterID=" & oApp.RegisterID & " and ShopID=" & nShopID
        sSql &= vbNewLine & " " & sWhere

        oApp.DB.ExecSql(sSql)
    End Sub

    ''' <summary>
    ''' Adds the argument despite the name: a value of -1 lowers StoredMsgCount by one, and a
    ''' positive value raises it. Only the current count changes; AccStoredMsgCount is not touched.
    ''' A value of zero skips the database call.
    ''' </summary>
    Public Sub SubStoredMsgCount(ByVal nShopID As Integer, ByVal nSubStoredMsgCount As Integer)
        If nSubStoredMsgCount = 0 Then Exit Sub

        Dim sSql As String
        sSql = "update " & TableName & " set StoredMsgCount=StoredMsgCount + (" & nSubStoredMsgCount & ")" & _
            " where RegisterID=" & RegisterID & " and ShopID=" & nShopID

        ' Runs on ActionDB, whereas GetShopName reads through SelectDB.
        ActionDB.ExecSql(sSql)

    End Sub


    ''' <summary>
    ''' In-memory copy of one Sales_ShopData row. Its public fields hold the values, and
    ''' SyncWithFields moves them to and from the table's Fields.
    ''' </summary>
    Public Class CShopDataRecord
        Inherits TVIPCardRecord
        Public ShopID As Integer = 0
        Public StoredValueAmount As Double = 0
        Public AccTotalAmount As Single = 0

        Public StoredScoreQty As Integer = 0
        Public AccTotalScoreQty As Long = 0

        Public StoredSysScoreQty As Integer = 0
        Public AccTotalSysScoreQty As Long = 0

        Public StoredMsgCount As Integer = 0
        Public AccStoredMsgCount As Long = 0

        Public ConsumedCount As Integer = 0
        Public ConsumedAmount As Single = 0
        ''' <summary>
        ''' Starts at CFormat.ZeroDate rather than the DateTime default.
        ''' </summary>
        Public LastConsumedDate As DateTime = CFormat.ZeroDate

        Public Spare1 As Byte = 0
        Public Spare2 As Byte = 0
        Public Spare3 As Byte = 0
        Public Spare4 As Byte = 0
        Public Spare5 As Byte = 0

        Public ShopName As String = ""

#Region "GetDetail"
        ''' <summary>
        ''' If the base load returns False, ShopID is put back to the value it had before the call,
        ''' so the key the caller set survives a failed lookup.
        ''' </summary>
        Public Overrides Function GetDetail() As Boolean
            Dim oldValue As Integer
            oldValue = ShopID
            Dim bRet As Boolean
            bRet = MyBase.GetDetail()
            If Not bRet Then
                ShopID = oldValue
            End If

            Return bRet
        End Function
#End Region
        ''' <summary>
        ''' Uses this record's ShopID and delegates to the owning table. The table runs the SQL, so
        ''' this record's in-memory StoredMsgCount is not refreshed.
        ''' </summary>
        Public Sub SubStoredMsgCount(ByVal nSubStoredMsgCount As Integer)
            SubStoredMsgCount(ShopID, nSubStoredMsgCount)
        End Sub
        ''' <summary>
        ''' Casts Table to CShopDataTbl, so the record must belong to a table of that type.
        ''' </summary>
        Public Sub SubStoredMsgCount(ByVal nShopID As Integer, ByVal nSubStoredMsgCount As Integer)
            CType(Table, CShopDataTbl).SubStoredMsgCount(nShopID, nSubStoredMsgCount)
        End Sub

        ''' <summary>
        ''' A shop can send a phone message only while its stored message count is positive; a count
        ''' of zero or below blocks sending.
        ''' </summary>
        Public Function CanSendPhoneMsg() As Boolean
            Return StoredMsgCount > 0
        End Function

        ''' <summary>
        ''' Returns the chosen balance converted to a string. Any other enum value falls back to
        ''' StoredValueAmount.
        ''' </summary>
        Public Function GetStoredData(ByVal eShopDataType As lbeShopDataType) As String
            Select Case eShopDataType
                Case lbeShopDataType.StoredValueAmount
                    Return StoredValueAmount
                Case lbeShopDataType.StoredScoreQty
                    Return StoredScoreQty
                Case lbeShopDataType.StoredMsgCount
                    Return StoredMsgCount
            End Select
            Return StoredValueAmount
        End Function

        ''' <summary>
        ''' Created on first access and reused afterwards, so UpdateCoreData and every Store method
        ''' share one delta object per record.
        ''' </summary>
        Private m_ShopIncreaseData As CShopIncreaseData = Nothing
        Public ReadOnly Property ShopIncreaseData() As CShopIncreaseData
            Get
                If m_ShopIncreaseData Is Nothing Then
                    m_ShopIncreaseData = New CShopIncreaseData
                End If
                Return m_ShopIncreaseData
            End Get
        End Property

        ''' <summary>
        ''' Shop number 1 counts as the top shop.
        ''' </summary>
        Public Function IsTopShop() As Boolean
            Return ShopID = 1
        End Function

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' Base fields are synced first, then every column of this table in the given direction.
        ''' True writes record values into the fields; False reads the fields into the record.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("ShopID").Value = ShopID
                    .Item("StoredValueAmount").Value = StoredValueAmount
                    .Item("AccTotalAmount").Value = AccTotalAmount
                    .Item("StoredScoreQty").Value = StoredScoreQty
                    .Item("AccTotalScoreQty").Value = AccTotalScoreQty
                    .Item("StoredSysScoreQty").Value = StoredSysScoreQty
                    .Item("AccTotalSysScoreQty").Value = AccTotalSysScoreQty
                    .Item("StoredMsgCount").Value = StoredMsgCount
                    .Item("AccStoredMsgCount").Value = AccStoredMsgCount
                    .Item("ConsumedCount").Value = ConsumedCount
                    .Item("ConsumedAmount").Value = ConsumedAmount
                    .Item("LastConsumedDate").Value = LastConsumedDate
                    .Item("Spare1").Value = Spare1
                    .Item("Spare2").Value = Spare2
                    .Item("Spare3").Value = Spare3
                    .Item("Spare4").Value = Spare4
                    .Item("Spare5").Value = Spare5

                    .Item("ShopName").Value = ShopName
                Else
                    ShopID = .Item("ShopID").Value
                    StoredValueAmount = .Item("StoredValueAmount").Value
                    AccTotalAmount = .Item("AccTotalAmount").Value
                    StoredScoreQty = .Item("StoredScoreQty").Value
                    AccTotalScoreQty = .Item("AccTotalScoreQty").Value
                    StoredSysScoreQty = .Item("StoredSysScoreQty").Value
                    AccTotalSysScoreQty = .Item("AccTotalSysScoreQty").Value
                    StoredMsgCount = .Item("StoredMsgCount").Value
                    AccStoredMsgCount = .Item("AccStoredMsgCount").Value
                    ConsumedCount = .Item("ConsumedCount").Value
                    ConsumedAmount = .Item("ConsumedAmount").Value
                    LastConsumedDate = .Item("LastConsumedDate").Value
                    Spare1 = .Item("Spare1").Value
                    Spare2 = .Item("Spare2").Value
                    Spare3 = .Item("Spare3").Value
                    Spare4 = .Item("Spare4").Value
                    Spare5 = .Item("Spare5").Value
                    ShopName = .Item("ShopName").Value
                End If
            End With
        End Sub

#Region "Modify Base Method"
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

#End Region

        ''' <summary>
        ''' Submits whatever deltas the caller has already set on ShopIncreaseData, without clearing
        ''' the object first.
        ''' </summary>
        Public Sub UpdateCoreData()
            OnUpdateCoreData(ShopIncreaseData)
        End Sub
        ''' <summary>
        ''' Clears the shared delta object so that earlier deltas are not resubmitted, then sends
        ''' only the stored value increase.
        ''' </summary>
        Public Sub StoreStoredValue(ByVal fIncreaseStoredValue As Single)
            With ShopIncreaseData
                .Clear()
                .StoredValueAmount = fIncreaseStoredValue
            End With


            OnUpdateCoreData(ShopIncreaseData)
        End Sub

        ''' <summary>
        ''' Same pattern as StoreStoredValue, but for score. The Single is assigned to
        ''' StoredScoreQty on the delta object, and the procedure then receives it as Real.
        ''' </summary>
        Public Sub StoreStoredScore(ByVal fIncreaseStoredScore As Single)
            With ShopIncreaseData
                .Clear()
                .StoredScoreQty = fIncreaseStoredScore
            End With
            OnUpdateCoreData(ShopIncreaseData)
        End Sub

        ''' <summary>
        ''' CInt rounds to the nearest even integer at halves, so 2.5 becomes 2 and 3.5 becomes 4.
        ''' </summary>
        Public Sub StoreStoredMsgCount(ByVal fIncreaseStoredMsgCount As Single)
            With ShopIncreaseData
                .Clear()
                .StoredMsgCount = CInt(fIncreaseStoredMsgCount)
            End With
            OnUpdateCoreData(ShopIncreaseData)
        End Sub

        ''' <summary>
        ''' Passes the deltas to lbsIncreaseShopData together with the current RegisterID, ShopID
        ''' and operator. Records whose ShopID is zero or negative are skipped silently. With a
        ''' Firebird provider, error 1001 is added to DB.Errors and the method returns without
        ''' calling the procedure.
        ''' </summary>
        Public Sub OnUpdateCoreData(ByVal oShopIncreaseData As CShopIncreaseData)
            If ShopID <= 0 Then
                Exit Sub
            End If
            Select Case DB.ProviderType
                Case lbeProviderType.Firebird
                    DB.Errors.Add(1001, "Submit", "商家联盟不支持Firebird数据库！")
                    Exit Sub
            End Select

            Dim oParam As CProcParamList

            oParam = New CProcParamList

            ' The check flags come from the operating user's shop record, not from this record's
            ' shop, so OpShopRecord must be set before this call.
            Dim ShopData As CShopTbl.CShopRecord = App.CurrentUser.OpShopRecord
            With oParam
                .AddParam("RegisterID", RegisterID, MyDataTEnum.Int)
                .AddParam("ShopID", ShopID, MyDataTEnum.Int)

                .AddParam("StoredValueAmount", oShopIncreaseData.StoredValueAmount, MyDataTEnum.Real)

                .AddParam("StoredScoreQty", oShopIncreaseData.StoredScoreQty, MyDataTEnum.Real)

                .AddParam("ConsumedCount", oShopIncreaseData.ConsumedCount, MyDataTEnum.Int)
                .AddParam("ConsumedAmount", oShopIncreaseData.ConsumedAmount, MyDataTEnum.Real)
                .AddParam("LastConsumedDate", oShopIncreaseData.LastConsumedDate, MyDataTEnum.DateTime)

                .AddParam("StoredMsgCount", oShopIncreaseData.StoredMsgCount, MyDataTEnum.Int)

                .AddParam("OpUserID", OpUserID, MyDataTEnum.Int)
                .AddParam("OpShopID", App.OpShopID, MyDataTEnum.Int)

                ' IsUndoOrder and the three check flags are passed as TinyInt; how they are
                ' applied is decided inside the procedure.
                .AddParam("IsUndoOrder", oShopIncreaseData.IsUndoOrder, MyDataTEnum.TinyInt)
                .AddParam("CheckStoredValueAmount", ShopData.CheckStoredValueAmount, MyDataTEnum.TinyInt)
                .AddParam("CheckStoredScoreQty", ShopData.CheckStoredScoreQty, MyDataTEnum.TinyInt)
                .AddParam("CheckStoredMsgCount", ShopData.CheckStoredMsgCount, MyDataTEnum.TinyInt)
            End With

            DB.ExecProcEx("lbsIncreaseShopData", oParam)
        End Sub
    End Class
End Class
End Namespace

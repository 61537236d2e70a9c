Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnDB

Namespace Sales
''' <summary>
''' 会员售卡充值商品库存 (Sales_MemberProductInventory): the service counts a member has bought per
''' product. Quantity is what is left, TotalQty what was bought in all.
''' </summary>
Public Class CMemberProductInventoryTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' The member this table is bound to; when Nothing, loads are not narrowed to one member and
    ''' new rows keep MemberID 0.
    ''' </summary>
    Protected m_MemberRecord As CMemberTbl.CMemberRecord

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord)
        MyBase.New(oApp, "Sales_MemberProductInventory")
        m_MemberRecord = oMemberRecord
        TableText = "会员商品库存"
        With Fields
            Dim oField As TField
            oField = .AddNumericField("MemberID", "MemberID", MyNumericDataType.Integer, 0, 0)
            ' MemberID and ProductID together form the key, so a member has one row per product.
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False
            oField = .AddNumericField("ProductID", "商品", MyNumericDataType.Integer, 0, 0)
            oField.IsPrimaryKey = True
            oField = .AddNumericField("Quantity", "剩余次数", MyNumericDataType.Single, 0, 0)
            ' Counts may be fractional; "0.##" shows at most two decimals, so 2.5 shows as 2.5 and
            ' 3 as 3.
            oField.TextFormat = "0.##"
            oField = .AddNumericField("TotalQty", "累计次数", MyNumericDataType.Single, 0, 0)
            oField.TextFormat = "0.##"
        End With
    End Sub

    Public ReadOnly Property MemberRecord() As CMemberTbl.CMemberRecord
        Get
            Return m_MemberRecord
        End Get
    End Property

    Protected Overrides Function OnNewRecord() As TRecordBase
        Dim oRecord As New CMemberProductInventoryRecord(Me)
        ' New rows take the bound member's ID, so callers only need to set ProductID.
        If Not m_MemberRecord Is Nothing Then oRecord.MemberID = m_MemberRecord.MemberID
        Return oRecord
    End Function

    Public Overrides Function NewTable() As TTableBase
        ' A copy is bound to the same member and so loads the same rows.
        Return New CMemberProductInventoryTbl(App, m_MemberRecord)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        If m_MemberRecord Is Nothing Then Return MyBase.OnGetWhereSegment_SelectAll()
        ' The member filter is ANDed onto the base condition, e.g. MemberID=25 keeps only that
        ' member's products.
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "MemberID=" & m_MemberRecord.MemberID)
    End Function

    Public Class CMemberProductInventoryRecord
        Inherits TVIPCardRecord

        Public MemberID As Integer = 0
        Public ProductID As Integer = 0
        Public Quantity As Single = 0
        Public TotalQty As Single = 0

        ''' <summary>
        ''' Created on first use by IncreaseData, so callers can set the change without a null
        ''' check.
        ''' </summary>
        Private m_IncreaseData As CIncreaseData = Nothing

        Public Sub New(ByVal oTable As CMemberProductInventoryTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' The change to post: StoredValueAmount carries the count (negative when consumed).
        ''' </summary>
        Public ReadOnly Property IncreaseData() As CIncreaseData
            Get
                If m_IncreaseData Is Nothing Then m_IncreaseData = New CIncreaseData
                Return m_IncreaseData
            End Get
        End Property

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("MemberID").Value = MemberID
                    .Item("ProductID").Value = ProductID
                    .Item("Quantity").Value = Quantity
                    .Item("TotalQty").Value = TotalQty
                Else
                    MemberID = .Item("MemberID").Value
                    ProductID = .Item("ProductID").Value
                    Quantity = .Item("Quantity").Value
                    TotalQty = .Item("TotalQty").Value
                End If
            End With
        End Sub

        ''' <summary>
        ''' Adds IncreaseData.StoredValueAmount to the remaining count in one UPDATE (a consumption
        ''' posts a negative count); a positive count also raises TotalQty. The in-memory counts follow.
        ''' </summary>
        Public Sub UpdateCoreData()
            ' The count to post: 10 for a sale of ten uses, -3 for consuming three.
            Dim fQty As Single = IncreaseData.StoredValueAmount
            ' A zero change touches neither the database nor the in-memory counts.
            If fQty = 0 Then Exit Sub
            ' Only additions raise the running total: a sale of 10 adds 10 to TotalQty, a
            ' consumption of 3 adds 0.
            Dim fTotal As Single = IIf(fQty > 0, fQty, 0)
            Dim oParam As New CProcParamList
            With oParam
                .AddParam("Qty", fQty, MyDataTEnum.Real)
                .AddParam("TotalQty", fTotal, MyDataTEnum.Real)
                ' The WHERE clause matches RegisterID together with the two key fields, so only
                ' this member's row for this product is changed.
                .AddParam("RegisterID", RegisterID, MyDataTEnum.Int)
                .AddParam("MemberID", MemberID, MyDataTEnum.Int)
                .AddParam("ProductID", ProductID, MyDataTEnum.Int)
            End With
            ' The UPDATE adds the change to the stored columns instead of writing the in-memory
            ' values, so it does not rely on this record holding the latest counts; it changes
            ' only a row that already exists.
            DB.NonQuery(DB.UpdateHead & Table.TableName & " set Quantity=Quantity+@Qty,TotalQty=TotalQty+@TotalQty" & _
                " where RegisterID=@RegisterID and MemberID=@MemberID and ProductID=@ProductID", CommandType.Text, oParam)
            ' The in-memory counts take the same change, so the record matches the row without
            ' being read again: a remaining count of 5 becomes 2 after consuming 3.
            Quantity += fQty
            TotalQty += fTotal
        End Sub
    End Class
End Class
End Namespace

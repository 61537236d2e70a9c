Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnDB

Namespace Sales
''' <summary>
''' 会员积累数据 (Sales_MemberData): one row per member and shop owner with the usable balance and
''' points and the running totals. Rows only change by increments (OnUpdateCoreData) and their
''' reversal (Undo_UpdateMemberData), both in one UPDATE, so concurrent orders do not overwrite
''' each other.
''' </summary>
Public Class CMemberDataTbl
    Inherits TVIPCardTable

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sales_MemberData")
        TableText = "会员积累数据"
        With Fields
            With .AddNumericField("MemberID", "MemberID", MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            With .AddNumericField("ShopOwnerUserID", "店面拥有者", MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
        End With
        TStoreCoreData.AddFieldsToTable(Me)
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberDataRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CMemberDataTbl(App)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "ShopOwnerUserID=" & ShopOwnerUserID)
    End Function

    ''' <summary>
    ''' Takes back what a recycled stored-value history entry had added: each figure is subtracted
    ''' from the member's row of the current shop owner (a negative figure is added back).
    ''' </summary>
    Public Shared Sub Undo_UpdateMemberData(ByVal oApp As TCommonApplicationLib, ByVal nMemberID As Integer, _
        ByVal fStoredValueAmount As Single, ByVal fStoredScoreQty As Single, ByVal fAccTotalAmount As Single, _
        ByVal fAccTotalScoreQty As Single, ByVal nConsumedCount As Integer, ByVal fConsumedAmount As Single)
        Dim oData As New CIncreaseData
        With oData
            .StoredValueAmount = -fStoredValueAmount
            .StoredScoreQty = -fStoredScoreQty
            .AccTotalAmount = -fAccTotalAmount
            .AccTotalScoreQty = -fAccTotalScoreQty
            .ConsumedCount = -nConsumedCount
            .ConsumedAmount = -fConsumedAmount
        End With
        gIncreaseMemberData(oApp, nMemberID, oApp.ShopOwnerUserID, oData)
    End Sub

    ''' <summary>
    ''' Adds the increments to one member data row in a single UPDATE. Stored value counts the bonus
    ''' too (GetStoredValueAmount); LastConsumedDate is set only when the data carries a real date.
    ''' </summary>
    Friend Shared Sub gIncreaseMemberData(ByVal oApp As TCommonApplicationLib, ByVal nMemberID As Integer, ByVal nShopOwnerUserID As Integer, ByVal oData As CIncreaseData)
        Dim oParam As New CProcParamList
        Dim sSql As String = oApp.DB.UpdateHead & "Sales_MemberData set " & _
            "StoredValueAmount=StoredValueAmount+@StoredValueAmount," & _
            "StoredScoreQty=StoredScoreQty+@StoredScoreQty," & _
            "StoredSysScoreQty=StoredSysScoreQty+@StoredSysScoreQty," & _
            "AccTotalAmount=AccTotalAmount+@AccTotalAmount," & _
            "AccTotalScoreQty=AccTotalScoreQty+@AccTotalScoreQty," & _
            "AccTotalSysScoreQty=AccTotalSysScoreQty+@AccTotalSysScoreQty," & _
            "ConsumedCount=ConsumedCount+@ConsumedCount," & _
            "ConsumedAmount=ConsumedAmount+@ConsumedAmount"
        With oParam
            .AddParam("StoredValueAmount", oData.GetStoredValueAmount(), MyDataTEnum.Real)
            .AddParam("StoredScoreQty", oData.StoredScoreQty, MyDataTEnum.Real)
            .AddParam("StoredSysScoreQty", oData.StoredSysScoreQty, MyDataTEnum.Real)
            .AddParam("AccTotalAmount", oData.AccTotalAmount, MyDataTEnum.Real)
            .AddParam("AccTotalScoreQty", oData.AccTotalScoreQty, MyDataTEnum.Real)
            .AddParam("AccTotalSysScoreQty", oData.AccTotalSysScoreQty, MyDataTEnum.Real)
            .AddParam("ConsumedCount", oData.ConsumedCount, MyDataTEnum.Int)
            .AddParam("ConsumedAmount", oData.ConsumedAmount, MyDataTEnum.Real)
            If oData.LastConsumedDate > CFormat.MinValidedDate Then
                sSql &= ",LastConsumedDate=@LastConsumedDate"
                .AddParam("LastConsumedDate", oData.LastConsumedDate, MyDataTEnum.DateTime)
            End If
            sSql &= " where RegisterID=@RegisterID and MemberID=@MemberID and ShopOwnerUserID=@ShopOwnerUserID"
            .AddParam("RegisterID", oApp.RegisterID, MyDataTEnum.Int)
            .AddParam("MemberID", nMemberID, MyDataTEnum.Int)
            .AddParam("ShopOwnerUserID", nShopOwnerUserID, MyDataTEnum.Int)
        End With
        oApp.DB.NonQuery(sSql, CommandType.Text, oParam)
    End Sub

    Public Class CMemberDataRecord
        Inherits TVIPCardRecord

        Public MemberID As Integer = 0
        Public ShopOwnerUserID As Integer = 0
        Public StoredValueAmount As Single = 0
        Public StoredScoreQty As Single = 0
        Public StoredSysScoreQty As Single = 0
        Public AccTotalAmount As Single = 0
        Public AccTotalScoreQty As Single = 0
        Public AccTotalSysScoreQty As Single = 0
        Public ConsumedCount As Integer = 0
        Public ConsumedAmount As Single = 0
        Public LastConsumedDate As Date = CFormat.ZeroDate

        Private m_IncreaseData As CIncreaseData = Nothing

        Public Sub New(ByVal oTable As CMemberDataTbl)
            MyBase.New(oTable)
            ShopOwnerUserID = oTable.ShopOwnerUserID
        End Sub

        ''' <summary>
        ''' What the order being worked out adds to this member; kept until cleared.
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
                    .Item("ShopOwnerUserID").Value = ShopOwnerUserID
                    .Item("StoredValueAmount").Value = StoredValueAmount
                    .Item("StoredScoreQty").Value = StoredScoreQty
                    .Item("StoredSysScoreQty").Value = StoredSysScoreQty
                    .Item("AccTotalAmount").Value = AccTotalAmount
                    .Item("AccTotalScoreQty").Value = AccTotalScoreQty
                    .Item("AccTotalSysScoreQty").Value = AccTotalSysScoreQty
                    .Item("ConsumedCount").Value = ConsumedCount
                    .Item("ConsumedAmount").Value = ConsumedAmount
                    .Item("LastConsumedDate").Value = LastConsumedDate
                Else
                    MemberID = .Item("MemberID").Value
                    ShopOwnerUserID = .Item("ShopOwnerUserID").Value
                    StoredValueAmount = .Item("StoredValueAmount").Value
                    StoredScoreQty = .Item("StoredScoreQty").Value
                    StoredSysScoreQty = .Item("StoredSysScoreQty").Value
                    AccTotalAmount = .Item("AccTotalAmount").Value
                    AccTotalScoreQty = .Item("AccTotalScoreQty").Value
                    AccTotalSysScoreQty = .Item("AccTotalSysScoreQty").Value
                    ConsumedCount = .Item("ConsumedCount").Value
                    ConsumedAmount = .Item("ConsumedAmount").Value
                    LastConsumedDate = .Item("LastConsumedDate").Value
                End If
            End With
        End Sub

        ''' <summary>
        ''' Inserts an all-zero row for this member and shop owner when none exists yet.
        ''' </summary>
        Friend Sub SafeCreate()
            If MemberID <= 0 Then Exit Sub
            Dim nMemberID As Integer = MemberID
            If Not GetDetail() Then
                MemberID = nMemberID
                ShopOwnerUserID = CurShopOwnerUserID
                SetAdded()
                SubmitExtend(False)
            End If
        End Sub

        ''' <summary>
        ''' Adds oIncreaseData to the member's row (created first when missing), then reads the row
        ''' back so this record shows the new balance and totals. Walk-in customers have no row.
        ''' </summary>
        Public Sub OnUpdateCoreData(ByVal oIncreaseData As CIncreaseData)
            If MemberID <= 0 Then Exit Sub
            SafeCreate()
            gIncreaseMemberData(App, MemberID, ShopOwnerUserID, oIncreaseData)
            Dim nMemberID As Integer = MemberID
            GetDetail()
            MemberID = nMemberID
        End Sub

    End Class
End Class
End Namespace

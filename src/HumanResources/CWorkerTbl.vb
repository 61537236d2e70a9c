Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales

Namespace HumanResources
''' <summary>
''' 员工档案表: the workers of each shop, keyed by WorkerID, with a work number unique in the
''' register, a position and the switch that allows store-value commission. A login user is tied
''' to its worker through WorkerNo.
''' </summary>
Public Class CWorkerTbl
    Inherits TWithShopTbl

    Private m_LoginUser As CUserTbl.CUserRecord = Nothing

    ''' <summary>
    ''' bFillPosiItems loads the position names into PosiID; bFillShopItems the shop names into
    ''' ShopID. With oLoginUser the table works in that user's register.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bFillPosiItems As Boolean, _
                   ByVal oLoginUser As CUserTbl.CUserRecord, ByVal bFillShopItems As Boolean)
        MyBase.New(oApp, "Human_Worker", bFillShopItems)
        TableText = "员工档案"
        m_LoginUser = oLoginUser
        If Not oLoginUser Is Nothing Then ChangeRegisterID(oLoginUser.RegisterID)
        Dim f As TField
        With Fields
            f = .AddNumericField("WorkerID", "员工编号", MyNumericDataType.[Integer], 0, 0)
            f.IsPrimaryKey = True
            f.ShowInGrid = False
            f = .AddTextField("WorkerNo", "工号", 20)
            f.IsAllowNull = False
            f = .AddTextField("WorkerName", "姓名", 35)
            f.IsAllowNull = False
            f = .AddNumericField("PosiID", "职位", MyNumericDataType.TinyInt, 0, 0)
            If bFillPosiItems Then f.ComboBoxFillItems.AddFrom(New CWKTypeTbl(oApp, False).PosiComboBoxFillItems(), True)
            f = .AddNumericField("State", "状态", MyNumericDataType.TinyInt, 0, 0)
            f.ComboBoxFillItems.Add(lbeState.Enabled, "在职", "")
            f.ComboBoxFillItems.Add(lbeState.Disabled, "离职", "")
            f = .AddNumericField("AllowStoreMention", "充值提成", MyNumericDataType.TinyInt, 0, 0)
            f.ComboBoxFillItems.Add(0, "否", "")
            f.ComboBoxFillItems.Add(1, "是", "")
        End With
        UniqueConstraints.AddObject(New TVIPCardUniqueConstraint(Me, "WorkerNo"))
    End Sub

    ''' <summary>
    ''' The workers this table selects (the login user's shops), keyed by WorkerID with the name as
    ''' text and the work number as the third column. Without bAll, workers who left are skipped.
    ''' </summary>
    Public Function SalesWorkerIDComboBoxFillItems(ByVal bAll As Boolean) As TIntKeyValueList
        Dim oDataTbl As DataTable = SelectDB.GetDataTable(GetSelectAllSql(FdPrefix & "WorkerID," & FdPrefix & "WorkerName," & FdPrefix & "WorkerNo," & FdPrefix & "State"))
        DB.DisplayErrorMsgIfExist()
        Dim oList As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKeyAscending, False)
        For i As Integer = 0 To oDataTbl.Rows.Count - 1
            With oDataTbl.Rows(i)
                If bAll OrElse CInt(NZN(.Item("State"))) = lbeState.Enabled Then
                    oList.Add(.Item("WorkerID"), NZZ(.Item("WorkerName")), NZZ(.Item("WorkerNo")))
                End If
            End With
        Next
        Return oList
    End Function

    ''' <summary>
    ''' Payers of purchase payments: every worker, those who left included, so that old payments
    ''' still show a name.
    ''' </summary>
    Public Function PurchaseComboBoxFillItems() As TIntKeyValueList
        Return SalesWorkerIDComboBoxFillItems(True)
    End Function

    Public Overrides Function GetRecycleFieldList() As String
        Return MyBase.GetRecycleFieldList() & ",WorkerID,WorkerNo,WorkerName"
    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CWorkerRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CWorkerTbl(App, False, m_LoginUser, True)
    End Function

    Public Class CWorkerRecord
        Inherits TWithShopRecord
        Public WorkerID As Integer = 0
        Public WorkerNo As String = ""
        Public WorkerName As String = ""
        Public PosiID As Short = 0
        Public State As lbeState = lbeState.Enabled
        Public AllowStoreMention As Byte = 0
        Private m_IncreaseData As CIncreaseData = Nothing

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TWithShopTbl))
        End Sub

        ''' <summary>
        ''' The amounts an order adds to this worker, created on first use.
        ''' </summary>
        Public ReadOnly Property IncreaseData() As CIncreaseData
            Get
                If m_IncreaseData Is Nothing Then m_IncreaseData = New CIncreaseData
                Return m_IncreaseData
            End Get
        End Property

        ''' <summary>
        ''' Loads the worker with the given work number in this register. When there is none, the
        ''' record is emptied (WorkerID 0) and False is returned.
        ''' </summary>
        Public Function GetDetailExtend(ByVal sWorkerNo As String) As Boolean
            If gLoadByField(Me, "WorkerNo", sWorkerNo) Then Return True
            EmptyValues()
            Return False
        End Function

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("WorkerID").Value = WorkerID
                    .Item("WorkerNo").Value = WorkerNo
                    .Item("WorkerName").Value = WorkerName
                    .Item("PosiID").Value = PosiID
                    .Item("State").Value = State
                    .Item("AllowStoreMention").Value = AllowStoreMention
                Else
                    WorkerID = .Item("WorkerID").Value
                    WorkerNo = .Item("WorkerNo").Value
                    WorkerName = .Item("WorkerName").Value
                    PosiID = CShort(.Item("PosiID").Value)
                    State = .Item("State").Value
                    AllowStoreMention = .Item("AllowStoreMention").Value
                End If
            End With
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            If WorkerID < 1 Then WorkerID = CInt(Table.GetMaxID("WorkerID") + 1L)
        End Sub
    End Class
End Class
End Namespace

Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sales
''' <summary>
''' 会员等级表: each grade's discount and score factors (percent, 100 = no discount / normal score),
''' the card price and the values a new card of this grade starts with. The quick top-up amounts
''' and the top-up rules of the current grade are its child tables.
''' </summary>
Public Class CMemberGradeTbl
    Inherits TMainTable

    ''' <summary>
    ''' These start as Nothing and are built on first read of the matching property.
    ''' </summary>
    Protected m_MemberGradeQuickStoreValueTbl As CMemberGradeQuickStoreValueTbl = Nothing
    Protected m_MemberGradeStoreValueRuleTbl As CMemberGradeStoreValueRuleTbl = Nothing

    ''' <summary>
    ''' MemberGradeID is the primary key and is hidden from the grid. GradeName may not be null.
    ''' SysScoreFactor and InitStoredSysScoreQty are hidden from the grid but are still stored.
    ''' oField is reused, so each property set applies only to the field added just before it.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sales_MemberGrade")
        TableText = "会员等级"
        With Fields
            Dim oField As TField
            oField = .AddNumericField("MemberGradeID", "级别编号", MyNumericDataType.Int16, 0, 0)
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False
            oField = .AddTextField("GradeName", "级别名称", 20)
            oField.IsAllowNull = False
            oField = .AddNumericField("DiccountFactor", "折扣(%)", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("ScoreFactor", "积分比例(%)", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("SysScoreFactor", "系统积分比例(%)", MyNumericDataType.Single, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("CardSalePrice", "开卡费", MyNumericDataType.Money, 0, 0)
            oField = .AddNumericField("InitStoredValueAmount", "初始储值", MyNumericDataType.Money, 0, 0)
            oField = .AddNumericField("InitStoredScoreQty", "初始积分", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("InitStoredSysScoreQty", "初始系统积分", MyNumericDataType.Single, 0, 0)
            oField.ShowInGrid = False
            oField = .AddTextField("Note", "备注", 100)
        End With
    End Sub

    ''' <summary>
    ''' Makes the base table build CMemberGradeRecord objects for its rows.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberGradeRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CMemberGradeTbl(App)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    ''' <summary>
    ''' Adds the grade's ID, name and two factors to the base list of columns kept for recycled
    ''' rows.
    ''' </summary>
    Public Overrides Function GetRecycleFieldList() As String
        Return MyBase.GetRecycleFieldList() & ",MemberGradeID,GradeName,DiccountFactor,ScoreFactor"
    End Function

    ''' <summary>
    ''' Grades are always ordered by ascending ID, using the table's field prefix.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        Return FdPrefix & "MemberGradeID"
    End Function

    ''' <summary>
    ''' The grades as key/text items. With bShowDiscount the text carries the discount, e.g.
    ''' "金卡(9.5折)"; with bAddAll an item 0 "全部" comes first.
    ''' </summary>
    Public Function GradeIDComboBoxFillItems(ByVal bShowDiscount As Boolean, ByVal bAddAll As Boolean) As TIntKeyValueList
        ' The list is sorted by key. The optional 0 "全部" item therefore sorts ahead of grade IDs,
        ' which GenerateValuesForNewRecord starts at 1.
        Dim oList As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKey, False)
        If bAddAll Then oList.Add(0, "全部", "")
        ' Loading happens in a separate table from NewTable, so this table's own rows and
        ' CurRecord are left as they are.
        Dim oTbl As CMemberGradeTbl = NewTable()
        oTbl.LoadFromTable()
        ' With no grades the loop does not run. The list then holds only the "全部" item, or
        ' nothing.
        For i As Integer = 0 To oTbl.Rows.UBound
            With CType(oTbl.Rows(i), CMemberGradeRecord)
                ' IIf evaluates both branches, so GetDiscountText runs for each grade even when
                ' bShowDiscount is False.
                oList.Add(.MemberGradeID, IIf(bShowDiscount, .GradeName & "(" & .GetDiscountText() & ")", .GradeName), "")
            End With
        Next
        Return oList
    End Function

    ''' <summary>
    ''' Quick top-up amounts of the current grade (CurRecord).
    ''' </summary>
    Public ReadOnly Property MemberGradeQuickStoreValueTbl() As CMemberGradeQuickStoreValueTbl
        Get
            ' Built only once, with the record that is current at that moment, and registered
            ' through OnAddChildTable. Later reads return the same instance.
            If m_MemberGradeQuickStoreValueTbl Is Nothing Then
                m_MemberGradeQuickStoreValueTbl = New CMemberGradeQuickStoreValueTbl(App, CurRecord)
                OnAddChildTable(m_MemberGradeQuickStoreValueTbl)
            End If
            Return m_MemberGradeQuickStoreValueTbl
        End Get
    End Property

    ''' <summary>
    ''' Top-up rules of the current grade (CurRecord).
    ''' </summary>
    Public ReadOnly Property MemberGradeStoreValueRuleTbl() As CMemberGradeStoreValueRuleTbl
        Get
            ' Built lazily in the same way as the quick top-up table: created once with CurRecord
            ' as the parent, registered as a child table, then reused.
            If m_MemberGradeStoreValueRuleTbl Is Nothing Then
                m_MemberGradeStoreValueRuleTbl = New CMemberGradeStoreValueRuleTbl(App, CurRecord)
                OnAddChildTable(m_MemberGradeStoreValueRuleTbl)
            End If
            Return m_MemberGradeStoreValueRuleTbl
        End Get
    End Property

    Public Class CMemberGradeRecord
        Inherits TMainTableRecord

        Public MemberGradeID As Short = 0
        Public GradeName As String = ""
        ''' <summary>
        ''' A factor of 100 means no discount and normal score. New grades start there, while the
        ''' system score factor starts at 0.
        ''' </summary>
        Public DiccountFactor As Single = 100
        Public ScoreFactor As Single = 100
        Public SysScoreFactor As Single = 0
        Public CardSalePrice As Single = 0
        Public InitStoredValueAmount As Single = 0
        Public InitStoredScoreQty As Single = 0
        Public InitStoredSysScoreQty As Single = 0
        Public Note As String = ""

        Public Sub New(ByVal oTable As CMemberGradeTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' The discount as shop text: 95 gives "9.5折"; 100, more, or 0 and less give "不打折".
        ''' </summary>
        Public Function GetDiscountText() As String
            ' Only factors strictly between 0 and 100 show as a discount.
            If DiccountFactor <= 0 OrElse DiccountFactor >= 100 Then Return "不打折"
            ' The "0.##" format drops trailing zeros. For example, 90 gives "9折", 88 gives "8.8折"
            ' and 85.5 gives "8.55折".
            Return Format(DiccountFactor / 10, "0.##") & "折"
        End Function

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            ' Copies the ten members to their fields when bRecordToField is True, and back when
            ' False, after the base sync.
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("MemberGradeID").Value = MemberGradeID
                    .Item("GradeName").Value = GradeName
                    .Item("DiccountFactor").Value = DiccountFactor
                    .Item("ScoreFactor").Value = ScoreFactor
                    .Item("SysScoreFactor").Value = SysScoreFactor
                    .Item("CardSalePrice").Value = CardSalePrice
                    .Item("InitStoredValueAmount").Value = InitStoredValueAmount
                    .Item("InitStoredScoreQty").Value = InitStoredScoreQty
                    .Item("InitStoredSysScoreQty").Value = InitStoredSysScoreQty
                    .Item("Note").Value = Note
                Else
                    MemberGradeID = .Item("MemberGradeID").Value
                    GradeName = .Item("GradeName").Value
                    DiccountFactor = .Item("DiccountFactor").Value
                    ScoreFactor = .Item("ScoreFactor").Value
                    SysScoreFactor = .Item("SysScoreFactor").Value
                    CardSalePrice = .Item("CardSalePrice").Value
                    InitStoredValueAmount = .Item("InitStoredValueAmount").Value
                    InitStoredScoreQty = .Item("InitStoredScoreQty").Value
                    InitStoredSysScoreQty = .Item("InitStoredSysScoreQty").Value
                    Note = .Item("Note").Value
                End If
            End With
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' An ID of 1 or more is kept. Otherwise the new ID is the highest stored ID plus 1,
            ' for example 6 when the highest is 5. CShort raises an overflow error if that sum
            ' passes 32767.
            If MemberGradeID < 1 Then MemberGradeID = CShort(Table.GetMaxID("MemberGradeID") + 1)
        End Sub

        ''' <summary>
        ''' A grade that members still hold may not be deleted or recycled.
        ''' </summary>
        Public Overrides Function CanDelete() As Boolean
            ' Only members with DeleteFlag 0 count, so soft-deleted members do not block the
            ' delete. The message goes into DB.Errors under code 1001 for the caller to show.
            If TVIPCardTable.gExists(App, "Sales_Member", "MemberGradeID=" & MemberGradeID & " and DeleteFlag=0") Then
                DB.Errors.Add(1001, "CanDelete", GradeName & " 正在被会员使用，禁止删除！")
                Return False
            End If
            Return True
        End Function

        Protected Overrides Function OnBeforeDelete() As Boolean
            ' Deleting runs the same check as CanDelete, so no delete can skip it.
            Return CanDelete()
        End Function
    End Class
End Class
End Namespace

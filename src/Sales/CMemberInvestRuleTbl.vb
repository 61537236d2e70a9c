Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales
''' <summary>
''' 理财投资规则 (Sales_MemberInvestRule): a deposit term of InvestPeriod days/months/years
''' (PeriodType) paying InterestRate percent over the whole term. PeriodOp 等于 pays only when the
''' full term is held; 小于 also pays pro rata when the deposit is closed earlier.
''' </summary>
Public Class CMemberInvestRuleTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' InvestRuleID is the hidden primary key, and RuleName may not be null. PeriodOp gets two
    ''' combo items: 等于 for interest at full term, 小于 for pro rata interest before it.
    ''' CMemberInvestHistoryRecord.CopyFrom copies InvestPeriod, PeriodType, PeriodOp and
    ''' InterestRate into each deposit, and CalcInterest works from those copies.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sales_MemberInvestRule")
        TableText = "理财投资规则"
        With Fields
            Dim oField As TField
            oField = .AddNumericField("InvestRuleID", "InvestRuleID", MyNumericDataType.Integer, 0, 0)
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False
            oField = .AddTextField("RuleName", "规则名称", 50)
            oField.IsAllowNull = False
            oField = .AddNumericField("InvestPeriod", "期限", MyNumericDataType.Int16, 0, 0)
            oField = .AddNumericField("PeriodType", "期限单位", MyNumericDataType.Byte, 0, 0)
            ' One combo item is added for each value of lbeInvestPeriodType, and its text is the
            ' enum name.
            For Each e As lbeInvestPeriodType In [Enum].GetValues(GetType(lbeInvestPeriodType))
                oField.ComboBoxFillItems.Add(e, e.ToString())
            Next
            oField = .AddNumericField("PeriodOp", "计息方式", MyNumericDataType.Byte, 0, 0)
            oField.ComboBoxFillItems.Add(lbeInvestPeriodOp.等于, "满期计息")
            oField.ComboBoxFillItems.Add(lbeInvestPeriodOp.小于, "未满期按比例计息")
            oField = .AddNumericField("InterestRate", "利率(%)", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("MinInvestAmount", "最低金额", MyNumericDataType.Money, 0, 0)
            oField = .AddTextField("Note", "备注", 100)
        End With
    End Sub

    ''' <summary>
    ''' Makes the base table build CMemberInvestRuleRecord objects, which CopyFrom in the deposit
    ''' record reads.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberInvestRuleRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CMemberInvestRuleTbl(App)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    Public Overrides Function GetRecycleFieldList() As String
        ' Keeps the prefixed rule ID and name in the base list of columns kept for recycled rows.
        Return MyBase.GetRecycleFieldList() & "," & FdPrefix & "InvestRuleID," & FdPrefix & "RuleName"
    End Function

    Public Class CMemberInvestRuleRecord
        Inherits TVIPCardRecord

        Public InvestRuleID As Integer = 0
        Public RuleName As String = ""
        Public InvestPeriod As Short = 0
        ''' <summary>
        ''' A new rule counts in days and, under 等于, pays only when the full term is held.
        ''' </summary>
        Public PeriodType As lbeInvestPeriodType = lbeInvestPeriodType.天
        Public PeriodOp As lbeInvestPeriodOp = lbeInvestPeriodOp.等于
        ''' <summary>
        ''' InterestRate is the percent for the whole term, not per year. With 6 and 10000
        ''' deposited, the full term pays 600.
        ''' </summary>
        Public InterestRate As Single = 0
        Public MinInvestAmount As Single = 0
        Public Note As String = ""

        Public Sub New(ByVal oTable As CMemberInvestRuleTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' With bRecordToField True the members are written to their fields; with False they are
        ''' read back, after the base sync. The field names must match the constructor's.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("InvestRuleID").Value = InvestRuleID
                    .Item("RuleName").Value = RuleName
                    .Item("InvestPeriod").Value = InvestPeriod
                    .Item("PeriodType").Value = PeriodType
                    .Item("PeriodOp").Value = PeriodOp
                    .Item("InterestRate").Value = InterestRate
                    .Item("MinInvestAmount").Value = MinInvestAmount
                    .Item("Note").Value = Note
                Else
                    InvestRuleID = .Item("InvestRuleID").Value
                    RuleName = .Item("RuleName").Value
                    InvestPeriod = .Item("InvestPeriod").Value
                    PeriodType = .Item("PeriodType").Value
                    PeriodOp = .Item("PeriodOp").Value
                    InterestRate = .Item("InterestRate").Value
                    MinInvestAmount = .Item("MinInvestAmount").Value
                    Note = .Item("Note").Value
                End If
            End With
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' An ID of 1 or more is kept. Otherwise GetMaxIDExtend supplies the next one.
            If InvestRuleID < 1 Then InvestRuleID = Table.GetMaxIDExtend("InvestRuleID")
        End Sub

        ''' <summary>
        ''' A rule with open deposits may not be deleted.
        ''' </summary>
        Public Overrides Function CanDelete() As Boolean
            ' Only open deposits block the delete: Completed 0 and DeleteFlag 0. Settled deposits
            ' keep their own copy of RuleName and the terms, so they do not depend on the rule
            ' row.
            If TVIPCardTable.gExists(App, "Sales_MemberInvestHistory", "InvestRuleID=" & InvestRuleID & " and Completed=0 and DeleteFlag=0") Then
                DB.Errors.Add(1001, "CanDelete", RuleName & " 有未结算的投资，禁止删除！")
                Return False
            End If
            Return True
        End Function

        Protected Overrides Function OnBeforeDelete() As Boolean
            ' Deleting runs the same open-deposit check, and its message goes into DB.Errors under
            ' code 1001.
            Return CanDelete()
        End Function
    End Class
End Class
End Namespace

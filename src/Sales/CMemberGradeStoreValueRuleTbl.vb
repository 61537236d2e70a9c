Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sales
''' <summary>
''' 会员等级充值规则: per grade, a top-up of StoredValueAmount that gives FirstGive* at once and then
''' GiveAmountEveryTime every SeperateDays days, GiveTotalCount times (copied into
''' Sales.Order.CRuleStoredValHistoryTbl when a member takes the rule).
''' </summary>
Public Class CMemberGradeStoreValueRuleTbl
    Inherits TKeyLineDetailTbl

    ''' <summary>
    ''' Rows are keyed to the parent grade through MemberGradeID. FirstGiveSysScoreQty is hidden
    ''' from the grid but is still stored and synced like the other fields. SeperateDays and
    ''' GiveTotalCount are Single fields even though they hold counts. For example,
    ''' StoredValueAmount 1000, FirstGiveAmount 100, SeperateDays 30, GiveAmountEveryTime 50 and
    ''' GiveTotalCount 6 describe 100 given at once, then 50 every 30 days six times, which is 400
    ''' given in all.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, "Sales_MemberGradeStoreValRule", oParentRecord, "MemberGradeID", "会员级别")
        TableText = "充值规则"
        With Fields
            .AddNumericField("StoredValueAmount", "充值金额", MyNumericDataType.Money, 0, 0)
            .AddNumericField("FirstGiveAmount", "首次赠送储值", MyNumericDataType.Money, 0, 0)
            .AddNumericField("FirstGiveScoreQty", "首次赠送积分", MyNumericDataType.Single, 0, 0)
            .AddNumericField("FirstGiveSysScoreQty", "首次赠送系统积分", MyNumericDataType.Single, 0, 0).ShowInGrid = False
            .AddNumericField("SeperateDays", "后续每隔(天)", MyNumericDataType.Single, 0, 0)
            .AddNumericField("GiveAmountEveryTime", "每次赠送", MyNumericDataType.Money, 0, 0)
            .AddNumericField("GiveTotalCount", "共返赠(次)", MyNumericDataType.Single, 0, 0)
            ' State is stored as a Byte. Its combo items pair each lbeState value with its display
            ' text.
            With .AddNumericField("State", "状态", MyNumericDataType.Byte, 0, 0)
                .ComboBoxFillItems.Add(lbeState.Enabled, "可用")
                .ComboBoxFillItems.Add(lbeState.Disabled, "不可用")
            End With
        End With
    End Sub

    ''' <summary>
    ''' Makes the base table build CMemberGradeStoreValueRuleRecord objects, so the rule members
    ''' below are filled on sync.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberGradeStoreValueRuleRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CMemberGradeStoreValueRuleTbl(App, ParentRecord)
    End Function

    Public Class CMemberGradeStoreValueRuleRecord
        Inherits TKeyLineDetailRecord
        ''' <summary>
        ''' Every amount and count defaults to 0. A new rule therefore gives nothing until its
        ''' values are entered.
        ''' </summary>
        Public StoredValueAmount As Single = 0
        Public FirstGiveAmount As Single = 0
        Public FirstGiveScoreQty As Single = 0
        Public FirstGiveSysScoreQty As Single = 0
        Public SeperateDays As Single = 0
        Public GiveAmountEveryTime As Single = 0
        Public GiveTotalCount As Single = 0
        ''' <summary>
        ''' New rules start enabled.
        ''' </summary>
        Public State As lbeState = lbeState.Enabled

        Public Sub New(ByVal oTable As CMemberGradeStoreValueRuleTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' With bRecordToField True the eight members are written into their fields; with False
        ''' they are read back. The base sync runs first for the key columns. Field names must match
        ''' those added in the constructor.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("StoredValueAmount").Value = StoredValueAmount
                    .Item("FirstGiveAmount").Value = FirstGiveAmount
                    .Item("FirstGiveScoreQty").Value = FirstGiveScoreQty
                    .Item("FirstGiveSysScoreQty").Value = FirstGiveSysScoreQty
                    .Item("SeperateDays").Value = SeperateDays
                    .Item("GiveAmountEveryTime").Value = GiveAmountEveryTime
                    .Item("GiveTotalCount").Value = GiveTotalCount
                    .Item("State").Value = State
                Else
                    StoredValueAmount = .Item("StoredValueAmount").Value
                    FirstGiveAmount = .Item("FirstGiveAmount").Value
                    FirstGiveScoreQty = .Item("FirstGiveScoreQty").Value
                    FirstGiveSysScoreQty = .Item("FirstGiveSysScoreQty").Value
                    SeperateDays = .Item("SeperateDays").Value
                    GiveAmountEveryTime = .Item("GiveAmountEveryTime").Value
                    GiveTotalCount = .Item("GiveTotalCount").Value
                    State = .Item("State").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace

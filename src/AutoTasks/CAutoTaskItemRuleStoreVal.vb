Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Enums
Namespace AutoTasks
''' <summary>
''' Task for one rule-based stored-value history record; completion is kept in that record's
''' Completed field.
''' </summary>
Public Class CAutoTaskItemRuleStoreVal
    Inherits TAutoTaskItemBase
    Protected m_RuleStoredValHistoryRecord As CRuleStoredValHistoryTbl.CRuleStoredValHistoryRecord
    Public Overrides Function ShouldToExec(ByVal dTime As Date) As Boolean
        If Me.Completed Then
            Return False
        End If
        Return True
    End Function
    Public Overrides ReadOnly Property Completed As Boolean
        Get
            ' Any positive value counts as completed.
            Return Me.m_RuleStoredValHistoryRecord.Completed > 0
        End Get
    End Property
    Public Overrides Sub SetCompleted()
        Me.m_RuleStoredValHistoryRecord.Completed = 1
        Me.m_RuleStoredValHistoryRecord.SetModified()
        Me.m_RuleStoredValHistoryRecord.SubmitExtend(False)
    End Sub
    Public Sub New(ByVal oAutoTaskManager As CAutoTaskManager, ByVal oRuleStoredValHistoryRecord As CRuleStoredValHistoryTbl.CRuleStoredValHistoryRecord)
        MyBase.New(oAutoTaskManager, lbeAutoTaskType.按规则定时充值)
        If oRuleStoredValHistoryRecord Is Nothing Then
            Throw New Exception("oRuleStoredValHistoryRecord is nothing.")
        End If
        Me.m_RuleStoredValHistoryRecord = oRuleStoredValHistoryRecord
    End Sub
    ''' <summary>
    ''' Gives the next gift when it is due, from the row as stored: the next date is StoreTime plus
    ''' SeperateDays × (GaveCount + 1) days, compared by date only; with 30 days and GaveCount 2,
    ''' that is StoreTime plus 90 days. The member's stored value is raised by GiveAmountEveryTime
    ''' with a history entry (赠送储值) on the rule's order, and the row is saved with GaveCount
    ''' raised, completed after the last gift. True when a gift was given.
    ''' </summary>
    Public Overrides Function ExecTask() As Boolean
        ExecTask = False
        Dim oRuleStoredValHistoryRecordEx As CRuleStoredValHistoryTbl.CRuleStoredValHistoryRecord = Me.m_RuleStoredValHistoryRecord
        If oRuleStoredValHistoryRecordEx.GetDetail() Then
            Dim nGaveCount As Integer = oRuleStoredValHistoryRecordEx.GaveCount
            ' CInt rounds a fractional day count to the nearest whole number, halves to even.
            Dim nCurrentDate As Integer = CInt(oRuleStoredValHistoryRecordEx.SeperateDays * (nGaveCount + 1))
            Dim nTotalCount As Integer = CInt(oRuleStoredValHistoryRecordEx.GiveTotalCount)
            Dim dNextDate As Date = CFormat.FormatDate(DateAdd(DateInterval.Day, nCurrentDate, oRuleStoredValHistoryRecordEx.StoreTime))
            Dim dNow As Date = CFormat.FormatDate(Me.AutoTaskManager.TaskTime)
            ' Runs only when the due date has been reached, fewer than GiveTotalCount have been
            ' given, the amount is positive and the record is not ignored.
            If dNow >= dNextDate AndAlso
                nGaveCount < nTotalCount AndAlso
                oRuleStoredValHistoryRecordEx.GiveAmountEveryTime > 0 AndAlso
                oRuleStoredValHistoryRecordEx.Ignored < 1 Then
                Dim oMemberRecord As Sales.CMemberTbl.CMemberRecord = New Sales.CMemberTbl(Me.AutoTaskManager.App, False, False).NewRecord(lbDataAccessHelper.lbnDataAccess.lbeRecordState.Readonly)
                oMemberRecord.MemberID = oRuleStoredValHistoryRecordEx.MemberID
                oMemberRecord.MemberDataRecord.OnUpdateCoreData(New Sales.CIncreaseData With {.StoredValueAmount = oRuleStoredValHistoryRecordEx.GiveAmountEveryTime})
                Dim oHistoryRecord As Sales.CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord = New Sales.CMemberStoredValHistoryTbl(Me.AutoTaskManager.App, oMemberRecord).NewRecord(lbDataAccessHelper.lbnDataAccess.lbeRecordState.NewAdd)
                ' Lines are numbered per order: the top-up is line 1, each later gift the next.
                oHistoryRecord.StoredID = nGaveCount + 2
                oHistoryRecord.OrderID = oRuleStoredValHistoryRecordEx.OrderID
                oHistoryRecord.ReasonID = lbeStoredValReasonID.赠送储值
                oHistoryRecord.StoredValueAmount = oRuleStoredValHistoryRecordEx.GiveAmountEveryTime
                oHistoryRecord.SubmitExtend(False)
                oRuleStoredValHistoryRecordEx.GaveCount += 1
                oRuleStoredValHistoryRecordEx.CheckIfCompleted()
                oRuleStoredValHistoryRecordEx.SetModified()
                ExecTask = oRuleStoredValHistoryRecordEx.SubmitExtend(False)
            End If
        End If
        oRuleStoredValHistoryRecordEx = Nothing
    End Function
End Class
End Namespace

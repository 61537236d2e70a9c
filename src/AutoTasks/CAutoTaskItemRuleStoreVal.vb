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
    End Function
    Public Overrides ReadOnly Property Completed As Boolean
        Get
            ' Any positive value counts as completed.
            Return Me.m_RuleStoredValHistoryRecord.Completed > 0
        End Get
    End Property
    Public Overrides Sub SetCompleted()
        Me.m_RuleStoredValHistoryRecord.Completed = 1
    End Sub
    Public Sub New(ByVal oAutoTaskManager As CAutoTaskManager, ByVal oRuleStoredValHistoryRecord As CRuleStoredValHistoryTbl.CRuleStoredValHistoryRecord)
        MyBase.New(oAutoTaskManager, lbeAutoTaskType.按规则定时充值)
        If oRuleStoredValHistoryRecord Is Nothing Then
            Throw New Exception("oRuleStoredValHistoryRecord is nothing.")
        End If
        Me.m_RuleStoredValHistoryRecord = oRuleStoredValHistoryRecord
    End Sub
    ''' <summary>
    ''' GaveCount is raised before the due date is worked out. The next date is StoreTime plus
    ''' SeperateDays × (GaveCount + 1) days, compared by date only; with 30 days and GaveCount 2
    ''' after the increment, that is StoreTime plus 90 days.
    ''' </summary>
    Public Overrides Function ExecTask() As Boolean
        Me.m_RuleStoredValHistoryRecord.GaveCount += 1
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
            End If
        End If
        oRuleStoredValHistoryRecordEx = Nothing
    End Function
End Class
End Namespace

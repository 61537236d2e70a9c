' Keeps the list of automatic task items and rebuilds it at most once per calendar day.
' LoadAutoTasks compares today's date with the stored task date. When they differ, it empties the
' list, creates one rule-based stored-value item per row of the rule history table, and then
' stores today as TaskTime. Items reach App and TaskTime through their manager, and compare their
' due dates against TaskTime, so LoadAutoTasks has to run before the day's items execute.
Imports lbDataAccessHelper
Imports VIPCardLibrary.Sales.Order
Namespace AutoTasks
Public Class CAutoTaskManager
    Private m_App As TCommonApplicationLib
    ''' <summary>
    ''' Starts at the zero date, so the first LoadAutoTasks of a new manager loads the items.
    ''' </summary>
    Private m_TaskTime As Date = CFormat.ZeroDate()
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        m_App = oApp
    End Sub
    Public ReadOnly Property App() As TCommonApplicationLib
        Get
            Return Me.m_App
        End Get
    End Property
    Public ReadOnly Property TaskTime() As Date
        Get
            Return Me.m_TaskTime
        End Get
    End Property
    Private m_AutoTaskItems As lbnUtilities.MyListBase(Of TAutoTaskItemBase) _
        = New lbnUtilities.MyListBase(Of TAutoTaskItemBase)

    Public ReadOnly Property AutoTaskItems() As lbnUtilities.MyListBase(Of TAutoTaskItemBase)
        Get
            Return Me.m_AutoTaskItems
        End Get
    End Property
    Public Sub Clear()
        Me.m_AutoTaskItems.Clear()
    End Sub
    Private m_RuleStoredValHistoryTblEx As CRuleStoredValHistoryTbl
    ''' <summary>
    ''' Every loaded row becomes an item, whatever its completed state; each item later reports
    ''' Completed itself and declines to run when done.
    ''' </summary>
    Protected Sub OnLoadRuleStoredValHistory()
        Me.m_RuleStoredValHistoryTblEx = New CRuleStoredValHistoryTbl(Me.App)
        Me.m_RuleStoredValHistoryTblEx.LoadFromTable()
        Dim oRuleStoredValHistoryRecordEx As CRuleStoredValHistoryTbl.CRuleStoredValHistoryRecord
        Dim oAutoTaskItemRuleStoreVal As CAutoTaskItemRuleStoreVal
        For I As Integer = 0 To Me.m_RuleStoredValHistoryTblEx.Rows.UBound
            oRuleStoredValHistoryRecordEx = Me.m_RuleStoredValHistoryTblEx.Rows(I)
            oAutoTaskItemRuleStoreVal = New CAutoTaskItemRuleStoreVal(Me, oRuleStoredValHistoryRecordEx)
            Me.AutoTaskItems.AddObject(oAutoTaskItemRuleStoreVal, -1)
        Next
    End Sub
    Public Sub LoadAutoTasks()
        Dim dNow As Date = CFormat.FormatDate(Now())
        Dim dTaskTime As Date = CFormat.FormatDate(Me.m_TaskTime)
        ' Only the date part counts. If the last load was yesterday at 23:59 and it is now 00:01,
        ' the dates differ and the list is rebuilt; a second call later today changes nothing.
        If dNow <> dTaskTime Then
            Clear()
            OnLoadRuleStoredValHistory()
            Me.m_TaskTime = dNow
        End If
    End Sub
End Class
End Namespace

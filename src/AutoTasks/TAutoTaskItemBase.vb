' Base class for one unit of automatic work owned by a CAutoTaskManager. Subclasses decide whether
' work remains (Completed), whether to run at a given time (ShouldToExec) and how to run
' (ExecTask), and persist the done state in SetCompleted. The base holds only the owning manager
' and the task type.
Imports VIPCardLibrary.Enums
Namespace AutoTasks
Public MustInherit Class TAutoTaskItemBase
    Private m_AutoTaskManager As CAutoTaskManager
    Protected m_AutoTaskType As lbeAutoTaskType = lbeAutoTaskType.未设定
    Private m_AutoTaskDelegate As AutoTaskDelegate = Nothing
    Public MustOverride ReadOnly Property Completed As Boolean
    Public MustOverride Sub SetCompleted()
    Public MustOverride Function ShouldToExec(ByVal dTime As Date) As Boolean
    Public MustOverride Function ExecTask() As Boolean
    Public ReadOnly Property AutoTaskFuncPtr As AutoTaskDelegate
        Get
            Return Me.m_AutoTaskDelegate
        End Get
    End Property
    Public ReadOnly Property AutoTaskType() As lbeAutoTaskType
        Get
            Return Me.m_AutoTaskType
        End Get
    End Property
    Public ReadOnly Property AutoTaskManager() As CAutoTaskManager
        Get
            Return Me.m_AutoTaskManager
        End Get
    End Property
    ''' <summary>
    ''' Friend scope keeps construction inside this assembly; a missing manager throws at once,
    ''' because items reach App and TaskTime through it.
    ''' </summary>
    Friend Sub New(ByVal oAutoTaskManager As CAutoTaskManager, ByVal eAutoTaskType As lbeAutoTaskType)
        If (oAutoTaskManager Is Nothing) Then
            Throw New Exception("oAutoTaskManager is nothing.")
        End If
        m_AutoTaskManager = oAutoTaskManager
        m_AutoTaskType = eAutoTaskType
    End Sub
End Class
End Namespace

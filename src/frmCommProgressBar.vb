''' <summary>
''' Runs a caller-supplied delegate on a BackgroundWorker while this form shows a progress bar and
''' status labels. BackgroupFuncArgs bundles the delegate, its argument and the display settings.
''' RunFuncAsync applies those settings to the controls and then starts the worker. DoWork invokes
''' the delegate on the worker thread. ProgressChanged copies reported values into the bar. On
''' completion the form shows any error or fills the bar, then closes itself.
''' </summary>
Public NotInheritable Class frmCommProgressBar

#Region "内部类"

    ''' <summary>
    ''' Carries the work delegate and argument together with how the form should look while it runs;
    ''' the two setter methods switch between a status-only layout and a progress layout.
    ''' </summary>
    Public Class BackgroupFuncArgs
        Protected m_BackgroupFuncPtr As BackgroupFuncDelegeate
        Protected m_argument As Object
        Public PBMaxValue As Integer = 0    '进度条最大值
        Public PBVisible As Boolean = True  'True显示进度条 false不显示
        Public StatusAVisible As Boolean = True
        Public StatusBVisible As Boolean = False
        Public StatusAText As String = ""   '提示语

        '设置进度条不可见
        Public Sub SetOnlyStatusA(ByVal sStatusAText As String)
            PBVisible = False
            StatusAVisible = True
            StatusBVisible = False
            StatusAText = sStatusAText
        End Sub

        '设置进度条可见
        Public Sub SetProgressProperties(ByVal nPBMaxValue As Integer, _
                                         ByVal bStatusAVisible As Boolean, _
                                         ByVal bStatusBVisible As Boolean)
            PBMaxValue = nPBMaxValue
            PBVisible = True
            StatusAVisible = bStatusAVisible
            StatusBVisible = bStatusBVisible
        End Sub

        '构造函数
        Public Sub New(ByVal oBackgroupFuncDelegeate As BackgroupFuncDelegeate, _
                       ByVal oArgument As Object)
            m_BackgroupFuncPtr = oBackgroupFuncDelegeate
            m_argument = oArgument
        End Sub

        '属性
        Public ReadOnly Property BackgroupFuncPtr() As BackgroupFuncDelegeate
            Get
                Return m_BackgroupFuncPtr
            End Get
        End Property

        Public ReadOnly Property Argument() As Object
            Get
                Return m_argument
            End Get
        End Property

    End Class

#End Region

#Region "成员函数"

    '异步执行指定函数,执行期间以进度条显示
    Public Sub RunFuncAsync(ByVal eBackgroupFunc As BackgroupFuncArgs)
        ' A call made while earlier work is still running is silently ignored, so its settings are
        ' never applied.
        If BackgroundWorker1.IsBusy = True Then
            Exit Sub
        End If
        lblStatusA.Visible = eBackgroupFunc.StatusAVisible
        lblStatusB.Visible = eBackgroupFunc.StatusBVisible
        Pb.Visible = eBackgroupFunc.PBVisible
        ' A value under Minimum is skipped, so Maximum keeps its current value; for example,
        ' PBMaxValue 100 gives a bar ending at 100.
        If eBackgroupFunc.PBMaxValue >= Pb.Minimum Then
            Pb.Maximum = eBackgroupFunc.PBMaxValue
        End If
        If Pb.Visible = False Then
            ' With the bar hidden, the status label takes the bar's place on the form.
            lblStatusA.Location = Pb.Location
        End If
        lblStatusA.Text = eBackgroupFunc.StatusAText
        ' Repaints before the worker starts, so the new layout is visible right away.
        Me.Refresh()
        ' Start the work.
        BackgroundWorker1.WorkerReportsProgress = True
        BackgroundWorker1.WorkerSupportsCancellation = True
        BackgroundWorker1.RunWorkerAsync(eBackgroupFunc)
    End Sub

#End Region

#Region "进度条FROM事件"

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, _
            ByVal e As System.ComponentModel.DoWorkEventArgs) _
            Handles BackgroundWorker1.DoWork
        Dim eBackgroupFunc As BackgroupFuncArgs = e.Argument
        ' Runs on the worker thread; an exception thrown here reaches RunWorkerCompleted as
        ' e.Error.
        eBackgroupFunc.BackgroupFuncPtr.Invoke(eBackgroupFunc.Argument)
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As System.Object, _
            ByVal e As System.ComponentModel.ProgressChangedEventArgs) _
            Handles BackgroundWorker1.ProgressChanged
        On Error Resume Next
        ' A percentage outside Minimum..Maximum would throw; On Error Resume Next drops it and
        ' leaves the bar unchanged.
        Pb.Value = e.ProgressPercentage
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, _
            ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
            Handles BackgroundWorker1.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            MessageBox.Show(Me, e.Error.Message)
        Else
            Pb.Value = Pb.Maximum
        End If
        ' The form closes after both success and failure.
        Me.Close()
    End Sub

#End Region

End Class

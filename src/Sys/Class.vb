' Keeps a capped history of executed functions with a cursor for stepping through it.
' OnRecordMenuItemFunc records each execution: a repeat of the last function only refreshes that
' step's time, a different function is appended, and either way the cursor moves to the newest
' step. GoBack and GoPrevious re-execute the neighbouring step with this object as sender and move
' the cursor only when that index exists. TFuncStep pairs a function with the time it was last
' recorded.
Namespace Sys
Public Class CFuncNavigate
    Private m_List As New System.Collections.Generic.List(Of TFuncStep)
    ''' <summary>
    ''' The cursor is an index into m_List and stays 0 while the list is empty.
    ''' </summary>
    Private m_CurIndex As Integer = 0
    ReadOnly Property LastStep() As TFuncStep
        Get
            If m_List.Count > 0 Then
                Return m_List.Item(m_List.Count - 1)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Function OnRecordMenuItemFunc(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnUserRight.CFuncExecArgs) As TFuncStep

        ' Calls whose sender is this object, as passed by GoBack and GoPrevious, are not recorded.
        If sender Is Me Then Return Nothing

        Dim oLastStep As TFuncStep = Me.LastStep
        Dim bAddStep As Boolean
        If oLastStep Is Nothing Then

            bAddStep = True

        ElseIf oLastStep.Func.FuncID = e.Func.FuncID Then

            bAddStep = False

        Else

            bAddStep = True

        End If
        ' A repeated function still moves the cursor to the end, even if the user had stepped
        ' back.
        If Not bAddStep Then
            oLastStep.UpdateTime()
            m_CurIndex = Me.Count() - 1
            Return oLastStep
        End If

        Dim oNewStep As New TFuncStep(e.Func)
        m_List.Add(oNewStep)

        ' When the 101st step is added the oldest is dropped, so the list holds 100 and the cursor
        ' becomes 99.
        If m_List.Count > 100 Then Me.m_List.RemoveAt(0)

        m_CurIndex = Me.Count() - 1

        Return oNewStep
    End Function
    Public Function Count() As Integer
        Return m_List.Count
    End Function
    Public Function GoBack() As Boolean

        ' With the cursor at 5, step 4 runs. At 0 the target is -1, nothing runs and False is
        ' returned.
        Dim nIndex As Integer = m_CurIndex - 1
        If Not (nIndex < 0 OrElse nIndex >= Me.Count()) Then
            m_List.Item(nIndex).Func.Execute(Me, lbDataAccessHelper.lbnUserRight.lbeExecMethod.XMsgBox_Error)
            m_CurIndex = nIndex
            Return True
        End If

        Return False
    End Function

    Public Function GoPrevious() As Boolean

        ' This moves toward newer steps: from cursor 3 step 4 runs, and at the last index it
        ' returns False.
        Dim nIndex As Integer = m_CurIndex + 1
        If Not (nIndex < 0 OrElse nIndex >= Me.Count()) Then
            m_List.Item(nIndex).Func.Execute(Me, lbDataAccessHelper.lbnUserRight.lbeExecMethod.XMsgBox_Error)
            m_CurIndex = nIndex
            Return True
        End If

        Return False
    End Function
End Class

Public Class TFuncStep
    Private m_Func As lbDataAccessHelper.lbnUserRight.CFunc
    Private m_Time As DateTime
    Public Sub New(ByVal oFunc As lbDataAccessHelper.lbnUserRight.CFunc)
        m_Func = oFunc
        m_Time = Now
    End Sub
    ReadOnly Property Func() As lbDataAccessHelper.lbnUserRight.CFunc
        Get
            Return m_Func
        End Get
    End Property
    Public Sub UpdateTime()
        m_Time = Now
    End Sub
    ReadOnly Property Time() As DateTime
        Get
            Return m_Time
        End Get
    End Property
End Class
End Namespace

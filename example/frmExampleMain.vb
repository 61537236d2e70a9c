Imports lbDataAccessHelper.lbnUserRight
Imports VIPCardLibrary

''' <summary>
''' The example's main window: the logged-on user's functions on a CtlToolBar above a CtlMemberInfo with no member
''' chosen yet. The core-parameter function opens frmCoreParameter.
''' </summary>
Public Class frmExampleMain
    Inherits Form

    Private ReadOnly m_App As TExampleApplication
    Private WithEvents m_ToolBar As New CtlToolBar With {.Dock = DockStyle.Top}
    Private ReadOnly m_MemberInfo As New CtlMemberInfo With {.Dock = DockStyle.Fill}

    Public Sub New(ByVal oApp As TExampleApplication)
        m_App = oApp
        Text = "VIPCard - " & oApp.CurrentUser.WorkerNo
        Size = New Size(640, 260)
        Controls.Add(m_MemberInfo)
        Controls.Add(m_ToolBar)
        m_ToolBar.AttachUserRecord(oApp.CurrentUser)
        m_ToolBar.AddButtons(oApp.UR.Funcs.GetSubFuncs(True), New CAddButtonArgs())
        m_MemberInfo.Init(New Sales.CMemberTbl(oApp, False, False), True)
    End Sub

    Private Sub m_ToolBar_ExecuteFunc(ByVal sender As Object, ByVal e As CFuncExecArgs) Handles m_ToolBar.ExecuteFunc
        If e.Func.FuncID = TExampleApplication.C_FuncCoreParameter Then
            Call New Sys.frmCoreParameter(m_App, 0, False).Show(Me)
        End If
    End Sub
End Class

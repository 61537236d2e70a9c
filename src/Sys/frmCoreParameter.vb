' Lets the user edit one core-parameter record by splitting its settings into nine groups, listed
' in a list view. Picking a group shows that group's parameter object in a property grid. pSave
' writes back whatever object the grid currently holds, but only if it reports changes. It runs
' before every group switch, on close and on OK, so edits survive moving between groups. OK also
' copies the edited record into the application's shared CoreParameter when the application is a
' TVIPCardApplicationLib, then raises the change notification.
Imports VIPCardLibrary.Enums
Namespace Sys
Public Class frmCoreParameter
    Private m_App As TCommonApplicationLib = Nothing
    Private m_ID As Integer = 0
    Private m_CoreParamTbl As CCoreParameterTbl = Nothing

    Private m_CoreParamRecord As CCoreParameterTbl.CCoreParameterRecord

    ''' <summary>
    ''' Builds a fresh record from the table, sets its ID and loads its details from storage.
    ''' bProfessionParam only selects how the table is constructed.
    ''' </summary>
    Sub New(ByVal oApp As TCommonApplicationLib, ByVal nID As Integer, ByVal bProfessionParam As Boolean)
        MyBase.New()
        m_App = oApp
        m_ID = nID
        Me.InitializeComponent()
        Me.m_CoreParamTbl = New CCoreParameterTbl(oApp, bProfessionParam)
        Me.m_CoreParamRecord = Me.m_CoreParamTbl.NewRecord(0)
        Me.m_CoreParamRecord.ID = nID
        Me.m_CoreParamRecord.GetDetail()
        ' The ID is assigned again after GetDetail, so the record keeps nID even if loading
        ' altered it.
        Me.m_CoreParamRecord.ID = nID
    End Sub
    ''' <summary>
    ''' Wraps a record that is already loaded. The table, the application and the ID all come from
    ''' that record, and no detail load happens here.
    ''' </summary>
    Sub New(ByVal oCoreParamTblRecord As CCoreParameterTbl.CCoreParameterRecord)
        MyBase.new()
        Me.m_CoreParamTbl = oCoreParamTblRecord.Table
        m_App = Me.m_CoreParamTbl.App
        m_ID = oCoreParamTblRecord.ID
        Me.m_CoreParamRecord = oCoreParamTblRecord
        Me.InitializeComponent()
    End Sub
    ''' <summary>
    ''' Closing the form by any route, not only through OK, submits the pending edits of the group
    ''' on screen.
    ''' </summary>
    Private Sub frmCoreParameter_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        pSave()
    End Sub
    Private Sub frmCoreParameter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadLV()
    End Sub

    Private Sub LoadLV()
        ' Columns are rebuilt only when there are not exactly two, so reloading keeps an existing
        ' header.
        If Me.lv.Columns.Count <> 2 Then
            Me.lv.Columns.Clear()
            Me.lv.Columns.Add("编号", 50, HorizontalAlignment.Left)
            Me.lv.Columns.Add("类型", 150, HorizontalAlignment.Left)
        End If
        Me.lv.View = View.Details
        Me.lv.HideSelection = False
        Me.lv.FullRowSelect = True
        Me.lv.MultiSelect = False
        Dim nIndX As Integer = 0, oItm As ListViewItem
        With Me.lv.Items
            .Clear()

            nIndX += 1
            ' Item text is a running number from "1" to "9", and lv_SelectedIndexChanged switches
            ' on that text. Insertion order here must therefore match its Case labels: the fifth
            ' item, "5", shows BalanceParams.
            oItm = .Add(nIndX)
            oItm.SubItems.Add("场地管理")
            ' Selecting the first item raises SelectedIndexChanged, so the grid opens on the first
            ' group.
            oItm.Selected = True


            nIndX += 1
            oItm = .Add(nIndX)
            oItm.SubItems.Add("单据管理")

            nIndX += 1
            oItm = .Add(nIndX)
            oItm.SubItems.Add("会员设置")
            nIndX += 1
            oItm = .Add(nIndX)
            oItm.SubItems.Add("会员网站")

            nIndX += 1
            oItm = .Add(nIndX)
            oItm.SubItems.Add("库存设置")
            nIndX += 1
            oItm = .Add(nIndX)
            oItm.SubItems.Add("其他设置")
            nIndX += 1
            oItm = .Add(nIndX)
            oItm.SubItems.Add("密码设置")
            nIndX += 1
            oItm = .Add(nIndX)
            oItm.SubItems.Add("授权设置")
            nIndX += 1
            oItm = .Add(nIndX)
            oItm.SubItems.Add("外观设置")
        End With
    End Sub

    Private Sub lv_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lv.SelectedIndexChanged


        ' The event also fires when the selection is cleared; that case leaves the grid unchanged.
        If Me.lv.SelectedItems.Count > 0 Then
            ' Saving must come before SelectedObject is replaced, because pSave only examines the
            ' object the grid holds now. Swapping first would drop the previous group's edits.
            pSave()
            Select Case Me.lv.SelectedItems(0).Text
                Case "1"
                    Me.grdProperty.SelectedObject = Me.m_CoreParamRecord.PlaceParams
                Case "2"
                    Me.grdProperty.SelectedObject = Me.m_CoreParamRecord.OrderParams
                Case "3"
                    Me.grdProperty.SelectedObject = Me.m_CoreParamRecord.ConsumeParams
                Case "4"
                    Me.grdProperty.SelectedObject = Me.m_CoreParamRecord.MemberWebParams
                Case "5"
                    Me.grdProperty.SelectedObject = Me.m_CoreParamRecord.BalanceParams
                Case "6"
                    Me.grdProperty.SelectedObject = Me.m_CoreParamRecord.OtherParams
                Case "7"
                    Me.grdProperty.SelectedObject = Me.m_CoreParamRecord.PasswordParams
                Case "8"
                    Me.grdProperty.SelectedObject = Me.m_CoreParamRecord.AuthorizeParams
                Case "9"
                    Me.grdProperty.SelectedObject = Me.m_CoreParamRecord.OutlineParams
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Only the group on screen is submitted, and only when its Changed flag is set; other groups
    ''' were saved when they were left. Exceptions are shown in a message box and swallowed. The
    ''' Finally block always pairs EndTask with BeginTask.
    ''' </summary>
    Private Sub pSave()
        Me.m_App.DB.BeginTask()
        Try
            If Me.grdProperty.SelectedObject IsNot Nothing Then
                ' The assignment assumes every object placed in the grid derives from
                ' CCoreParameterBase.
                Dim oParam As CCoreParameterBase = Me.grdProperty.SelectedObject
                If oParam.Changed Then
                    oParam.SubmitExtend()
                    ' The flag is cleared so later calls, such as closing after OK, do not submit
                    ' the same group again.
                    oParam.Changed = lbeYesNo.否
                    Me.m_CoreParamTbl.DB.DisplayErrorMsgIfExist()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.m_App.MsgBoxTitle)
        Finally
            Me.m_App.DB.EndTask()
        End Try

    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        pSave()
        ' Only a TVIPCardApplicationLib carries the shared CoreParameter. For other application
        ' types the edits are saved but not copied.
        If TypeOf Me.m_CoreParamTbl.App Is TVIPCardApplicationLib Then
            With DirectCast(Me.m_CoreParamTbl.App, TVIPCardApplicationLib)
                .CoreParameter.CopyFrom(Me.m_CoreParamRecord)
                .CoreParameter.GetValuesFromFields()
            End With
        End If
        Me.m_App.DB.BeginTask()
        Try
            ' Listeners are notified after the copy, so they read the new values. Their errors are
            ' reported, not raised.
            Me.m_App.OnCoreParamChanged()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.m_App.MsgBoxTitle)
        Finally
            Me.m_App.DB.EndTask()
        End Try
    End Sub

End Class
End Namespace

' Saves and restores the values of registered controls through the application's INI file, using
' one section per form name and one key per control name. Controls are registered with Add,
' restored by calling ReadlastValues, and saved by StoreLastValues. StoreLastValues runs either
' when called or automatically when the form closes, if no save has happened yet. Only editor,
' text box, check box, combo box and split container controls carry values; other types are
' skipped when saving.
Option Strict On
Option Explicit On

Public Class TFormSetting
    Private m_App As TCommonApplicationLib
    Private m_Form As System.Windows.Forms.Form

    ''' <summary>
    ''' Controls that share a Name map to the same INI key, so the last one written wins.
    ''' </summary>
    Private m_ControlList As New List(Of System.Windows.Forms.Control)

    Public Sub Clear()
        m_ControlList.Clear()
    End Sub
    Public Sub Add(ByVal oControl As System.Windows.Forms.Control)
        m_ControlList.Add(oControl)
    End Sub
    Public Function Count() As Integer
        Return m_ControlList.Count
    End Function
    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As System.Windows.Forms.Control
        Get
            Return m_ControlList(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Set by the first StoreLastValues and never cleared. After an explicit save, the close
    ''' handler does not save again even if values changed.
    ''' </summary>
    Private m_bStored As Boolean = False
    Public Sub StoreLastValues()
        ' On Error Resume Next makes a failing statement for one control be skipped, and the loop
        ' carries on with the rest instead of aborting the save.
        On Error Resume Next
        For Each oControl As System.Windows.Forms.Control In m_ControlList
            ' The type tests run in order and the first match wins, so CtlTextEditor is tested
            ' before the plain WinForms types.
            If TypeOf oControl Is lbDataAccessHelper.lbnDataAccess.CtlTextEditor Then
                Dim oEditor As lbDataAccessHelper.lbnDataAccess.CtlTextEditor = DirectCast(oControl, lbDataAccessHelper.lbnDataAccess.CtlTextEditor)
                m_App.FileManager.Ini.WriteValue(m_Form.Name, oEditor.Name, CStr(oEditor.EditorValue))
            ElseIf TypeOf oControl Is System.Windows.Forms.TextBox Then
                Dim oTextBox As System.Windows.Forms.TextBox = DirectCast(oControl, System.Windows.Forms.TextBox)
                m_App.FileManager.Ini.WriteValue(m_Form.Name, oTextBox.Name, oTextBox.Text)
            ElseIf TypeOf oControl Is System.Windows.Forms.CheckBox Then
                Dim oCheckBox As System.Windows.Forms.CheckBox = DirectCast(oControl, System.Windows.Forms.CheckBox)
                ' Booleans are written as the literal strings True and False, matching the exact
                ' comparison used on restore.
                m_App.FileManager.Ini.WriteValue(m_Form.Name, oCheckBox.Name, CStr(IIf(oCheckBox.Checked, "True", "False")))
            ElseIf TypeOf oControl Is System.Windows.Forms.ComboBox Then
                Dim oComboBox As System.Windows.Forms.ComboBox = DirectCast(oControl, System.Windows.Forms.ComboBox)
                m_App.FileManager.Ini.WriteValue(m_Form.Name, oComboBox.Name, oComboBox.Text)
            ElseIf TypeOf oControl Is System.Windows.Forms.SplitContainer Then
                Dim oSplitContainer As System.Windows.Forms.SplitContainer = DirectCast(oControl, System.Windows.Forms.SplitContainer)
                m_App.FileManager.Ini.WriteValue(m_Form.Name, oControl.Name, CStr(oSplitContainer.SplitterDistance))
            End If
        Next
        m_bStored = True
    End Sub
    Public Sub ReadlastValues()
        On Error Resume Next
        Dim sValue As String = ""
        For Each oControl As System.Windows.Forms.Control In m_ControlList
            ' The value is read for every control with an empty default, so a missing key blanks
            ' text and combo boxes and unchecks check boxes.
            sValue = m_App.FileManager.Ini.ReadValue(m_Form.Name, oControl.Name, "")
            If TypeOf oControl Is lbDataAccessHelper.lbnDataAccess.CtlTextEditor Then
                Dim oEditor As lbDataAccessHelper.lbnDataAccess.CtlTextEditor = DirectCast(oControl, lbDataAccessHelper.lbnDataAccess.CtlTextEditor)
                oEditor.EditorValue = sValue
            ElseIf TypeOf oControl Is System.Windows.Forms.TextBox Then
                Dim oTextBox As System.Windows.Forms.TextBox = DirectCast(oControl, System.Windows.Forms.TextBox)
                oTextBox.Text = sValue
            ElseIf TypeOf oControl Is System.Windows.Forms.CheckBox Then
                Dim oCheckBox As System.Windows.Forms.CheckBox = DirectCast(oControl, System.Windows.Forms.CheckBox)
                ' Only the exact string True checks the box; anything else, including an empty
                ' value, unchecks it.
                oCheckBox.Checked = CBool(IIf(sValue = "True", True, False))
            ElseIf TypeOf oControl Is System.Windows.Forms.ComboBox Then
                Dim oComboBox As System.Windows.Forms.ComboBox = DirectCast(oControl, System.Windows.Forms.ComboBox)
                oComboBox.Text = sValue
            ElseIf TypeOf oControl Is System.Windows.Forms.SplitContainer Then
                Dim oSplitContainer As System.Windows.Forms.SplitContainer = DirectCast(oControl, System.Windows.Forms.SplitContainer)
                ' A non-numeric or missing value leaves the splitter where it is.
                If IsNumeric(sValue) Then
                    oSplitContainer.SplitterDistance = CInt(TxtToNum(sValue))
                End If
            End If
        Next
    End Sub

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oForm As System.Windows.Forms.Form)
        m_App = oApp
        m_Form = oForm
        AddHandler oForm.FormClosed, AddressOf OnFormClosed
    End Sub
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' Removing the handler makes the close-time save run at most once per helper.
        RemoveHandler m_Form.FormClosed, AddressOf OnFormClosed
        If Not m_bStored Then StoreLastValues()
    End Sub
End Class

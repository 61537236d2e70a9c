' Replacement of the maker's framework assembly lbDataAccessHelper (field editor controls and help labels),
' written from the library's callers.

Namespace lbDataAccessHelper.lbnDataAccess

    ''' <summary>
    ''' 字段编辑器: a caption label on the left, the editor chosen by EditorType in the middle and a note on the
    ''' right. EditorValue reads and writes the editor's value whatever its kind. Combo and list editors show
    ''' ComboBoxFillItems and take keys as values. Image-file editors hold a FileID and get or store the image bytes
    ''' through ReadFileBodyEvent and WriteFileBodyEvent.
    ''' </summary>
    Public Class CtlTextEditor
        Inherits UserControl

        Private ReadOnly m_Label As New Label With {.Dock = DockStyle.Left, .TextAlign = ContentAlignment.MiddleRight, .Width = 80}
        Private ReadOnly m_Note As New Label With {.Dock = DockStyle.Right, .AutoSize = True, .TextAlign = ContentAlignment.MiddleLeft}
        Private m_Editor As Control
        Private m_EditorType As lbeEditorType = lbeEditorType.TextBox
        Private m_FillItems As TIntKeyValueList
        Private m_MultiLine As Boolean
        Private m_AutoSize As Boolean = True
        Private m_FileID As Long
        Private m_ImageBytes As Byte()

        Public Event ReadFileBodyEvent(ByVal sender As Object, ByVal e As CReadImageFileBodyArgs)
        Public Event WriteFileBodyEvent(ByVal sender As Object, ByVal e As CWriteImageFileBodyArgs)

        Public Sub New()
            Me.Size = New Size(240, 24)
            Me.Controls.Add(m_Note)
            Me.Controls.Add(m_Label)
            pCreateEditor()
        End Sub

        Public Property EditorType() As lbeEditorType
            Get
                Return m_EditorType
            End Get
            Set(ByVal value As lbeEditorType)
                If value = m_EditorType AndAlso m_Editor IsNot Nothing Then Return
                m_EditorType = value
                pCreateEditor()
            End Set
        End Property

        Public Property LabelWidth() As Integer
            Get
                Return m_Label.Width
            End Get
            Set(ByVal value As Integer)
                m_Label.Width = value
            End Set
        End Property

        Public Property LabelText() As String
            Get
                Return m_Label.Text
            End Get
            Set(ByVal value As String)
                m_Label.Text = value
            End Set
        End Property

        Public Property NoteText() As String
            Get
                Return m_Note.Text
            End Get
            Set(ByVal value As String)
                m_Note.Text = value
            End Set
        End Property

        Public Property NoteVisible() As Boolean
            Get
                Return m_Note.Visible
            End Get
            Set(ByVal value As Boolean)
                m_Note.Visible = value
            End Set
        End Property

        ''' <summary>True: the height follows the editor's preferred height; False: the size set by the caller stays.</summary>
        Public Property AutoSizeOption() As Boolean
            Get
                Return m_AutoSize
            End Get
            Set(ByVal value As Boolean)
                m_AutoSize = value
                pFitHeight()
            End Set
        End Property

        ''' <summary>Multi-line text with a vertical scroll bar (text editors only).</summary>
        Public Property EditorMultiLine() As Boolean
            Get
                Return m_MultiLine
            End Get
            Set(ByVal value As Boolean)
                m_MultiLine = value
                Dim oText As TextBox = TryCast(m_Editor, TextBox)
                If oText IsNot Nothing Then
                    oText.Multiline = value
                    oText.ScrollBars = If(value, ScrollBars.Vertical, ScrollBars.None)
                End If
                pFitHeight()
            End Set
        End Property

        ''' <summary>Key/text items of combo and list editors.</summary>
        Public Property ComboBoxFillItems() As TIntKeyValueList
            Get
                Return m_FillItems
            End Get
            Set(ByVal value As TIntKeyValueList)
                m_FillItems = value
                pFillItems()
            End Set
        End Property

        Private Function pHasItems() As Boolean
            Return m_FillItems IsNot Nothing AndAlso m_FillItems.Count > 0
        End Function

        Private Sub pCreateEditor()
            Dim oOld As Control = m_Editor
            Select Case m_EditorType
                Case lbeEditorType.CheckBox
                    m_Editor = New CheckBox
                Case lbeEditorType.ComboBox, lbeEditorType.SelFromSql, lbeEditorType.fxSelFromSql, lbeEditorType.SelFrom_0_1
                    m_Editor = New ComboBox With {.DropDownStyle = If(m_EditorType = lbeEditorType.ComboBox, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)}
                Case lbeEditorType.DateTimePicker
                    m_Editor = New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy-MM-dd HH:mm"}
                Case lbeEditorType.Label
                    m_Editor = New Label With {.TextAlign = ContentAlignment.MiddleLeft}
                Case lbeEditorType.FreeSizeLabel
                    m_Editor = New Label With {.AutoSize = False, .TextAlign = ContentAlignment.TopLeft}
                Case lbeEditorType.ListBox
                    m_Editor = New ListBox With {.SelectionMode = SelectionMode.MultiExtended}
                Case lbeEditorType.NumericUpDown
                    m_Editor = New NumericUpDown With {.Minimum = Decimal.MinValue, .Maximum = Decimal.MaxValue, .DecimalPlaces = 2}
                Case lbeEditorType.ImageControl, lbeEditorType.ImageFileID
                    m_Editor = New PictureBox With {.SizeMode = PictureBoxSizeMode.Zoom, .BorderStyle = BorderStyle.FixedSingle}
                    AddHandler m_Editor.DoubleClick, AddressOf pPickImage
                Case Else
                    m_Editor = New TextBox With {.Multiline = m_MultiLine, .ScrollBars = If(m_MultiLine, ScrollBars.Vertical, ScrollBars.None)}
            End Select
            m_Editor.Dock = DockStyle.Fill
            Me.SuspendLayout()
            If oOld IsNot Nothing Then
                Me.Controls.Remove(oOld)
                oOld.Dispose()
            End If
            Me.Controls.Add(m_Editor)
            m_Editor.BringToFront()
            Me.ResumeLayout()
            pFillItems()
            pFitHeight()
        End Sub

        Private Sub pFillItems()
            Dim oCombo As ComboBox = TryCast(m_Editor, ComboBox)
            Dim oList As ListBox = TryCast(m_Editor, ListBox)
            Dim oItems As IList = If(oCombo IsNot Nothing, CType(oCombo.Items, IList), If(oList IsNot Nothing, CType(oList.Items, IList), Nothing))
            If oItems Is Nothing Then Return
            oItems.Clear()
            If m_EditorType = lbeEditorType.SelFrom_0_1 AndAlso Not pHasItems() Then
                m_FillItems = New TIntKeyValueList
                m_FillItems.Add(0, "否")
                m_FillItems.Add(1, "是")
            End If
            If Not pHasItems() Then Return
            For I As Integer = 0 To m_FillItems.UBound
                oItems.Add(m_FillItems(I).Value)
            Next
        End Sub

        Private Sub pFitHeight()
            If Not m_AutoSize OrElse m_Editor Is Nothing Then Return
            Select Case True
                Case TypeOf m_Editor Is PictureBox, TypeOf m_Editor Is ListBox, m_MultiLine, m_EditorType = lbeEditorType.FreeSizeLabel
                Case Else
                    Me.Height = m_Editor.PreferredSize.Height + 2
            End Select
        End Sub

        ''' <summary>
        ''' The value: text (text boxes, labels, free combo), Boolean (check box), key (combo with items), Date,
        ''' Decimal, "k1,k2" of the selected keys (list box), image bytes (image control) or FileID (image file).
        ''' Strings are accepted for every kind (settings files store them).
        ''' </summary>
        Public Property EditorValue() As Object
            Get
                Select Case True
                    Case TypeOf m_Editor Is CheckBox
                        Return DirectCast(m_Editor, CheckBox).Checked
                    Case TypeOf m_Editor Is ComboBox
                        Dim oCombo As ComboBox = DirectCast(m_Editor, ComboBox)
                        If pHasItems() AndAlso oCombo.SelectedIndex >= 0 Then Return m_FillItems(oCombo.SelectedIndex).Key
                        Return oCombo.Text
                    Case TypeOf m_Editor Is DateTimePicker
                        Return DirectCast(m_Editor, DateTimePicker).Value
                    Case TypeOf m_Editor Is NumericUpDown
                        Return DirectCast(m_Editor, NumericUpDown).Value
                    Case TypeOf m_Editor Is ListBox
                        Dim oList As ListBox = DirectCast(m_Editor, ListBox)
                        Return String.Join(",", oList.SelectedIndices.Cast(Of Integer).Select(
                            Function(i) If(pHasItems(), CStr(m_FillItems(i).Key), CStr(oList.Items(i)))))
                    Case m_EditorType = lbeEditorType.ImageFileID
                        Return m_FileID
                    Case TypeOf m_Editor Is PictureBox
                        Return m_ImageBytes
                    Case Else
                        Return m_Editor.Text
                End Select
            End Get
            Set(ByVal value As Object)
                If value Is DBNull.Value Then value = Nothing
                Select Case True
                    Case TypeOf m_Editor Is CheckBox
                        Dim s As String = If(value Is Nothing, "", CStr(value))
                        DirectCast(m_Editor, CheckBox).Checked = (String.Compare(s, "True", True) = 0 OrElse Val(s) <> 0)
                    Case TypeOf m_Editor Is ComboBox
                        Dim oCombo As ComboBox = DirectCast(m_Editor, ComboBox)
                        Dim sText As String = If(value Is Nothing, "", CStr(value))
                        If pHasItems() AndAlso IsNumeric(sText) Then sText = m_FillItems.GetValue(CInt(sText))
                        Dim n As Integer = oCombo.Items.IndexOf(sText)
                        If n >= 0 OrElse oCombo.DropDownStyle = ComboBoxStyle.DropDownList Then
                            oCombo.SelectedIndex = n
                        Else
                            oCombo.Text = sText
                        End If
                    Case TypeOf m_Editor Is DateTimePicker
                        If value IsNot Nothing AndAlso IsDate(value) Then
                            Dim d As Date = CDate(value)
                            Dim oPicker As DateTimePicker = DirectCast(m_Editor, DateTimePicker)
                            If d >= oPicker.MinDate AndAlso d <= oPicker.MaxDate Then oPicker.Value = d
                        End If
                    Case TypeOf m_Editor Is NumericUpDown
                        DirectCast(m_Editor, NumericUpDown).Value = CDec(Val(If(value, 0)))
                    Case TypeOf m_Editor Is ListBox
                        Dim oList As ListBox = DirectCast(m_Editor, ListBox)
                        oList.ClearSelected()
                        For Each sPart As String In Split(If(value Is Nothing, "", CStr(value)), ",")
                            Dim n As Integer = -1
                            If pHasItems() AndAlso IsNumeric(sPart) Then
                                n = oList.Items.IndexOf(m_FillItems.GetValue(CInt(sPart)))
                            ElseIf sPart <> "" Then
                                n = oList.Items.IndexOf(sPart)
                            End If
                            If n >= 0 Then oList.SetSelected(n, True)
                        Next
                    Case m_EditorType = lbeEditorType.ImageFileID
                        m_FileID = CLng(Val(If(value, 0)))
                        Dim oArgs As New CReadImageFileBodyArgs(m_FileID)
                        If m_FileID > 0 Then RaiseEvent ReadFileBodyEvent(Me, oArgs)
                        pShowImage(oArgs.FileBytes)
                    Case TypeOf m_Editor Is PictureBox
                        pShowImage(TryCast(value, Byte()))
                    Case Else
                        m_Editor.Text = If(value Is Nothing, "", CStr(value))
                End Select
            End Set
        End Property

        Private Sub pShowImage(ByVal aBytes As Byte())
            m_ImageBytes = aBytes
            Dim oPicture As PictureBox = DirectCast(m_Editor, PictureBox)
            If oPicture.Image IsNot Nothing Then oPicture.Image.Dispose()
            oPicture.Image = Nothing
            If aBytes Is Nothing OrElse aBytes.Length = 0 Then Return
            Try
                Using oStream As New System.IO.MemoryStream(aBytes)
                    oPicture.Image = New Bitmap(Image.FromStream(oStream))
                End Using
            Catch ex As ArgumentException
                ' The bytes are no image: the box stays empty.
            End Try
        End Sub

        ''' <summary>Double-click on an image editor: pick an image file; an image-file editor then stores it.</summary>
        Private Sub pPickImage(ByVal sender As Object, ByVal e As EventArgs)
            Using oDialog As New OpenFileDialog With {.Filter = "Images|*.bmp;*.jpg;*.jpeg;*.png;*.gif|*.*|*.*"}
                If oDialog.ShowDialog(Me) <> DialogResult.OK Then Return
                Dim aBytes As Byte() = System.IO.File.ReadAllBytes(oDialog.FileName)
                If m_EditorType = lbeEditorType.ImageFileID Then
                    Dim oArgs As New CWriteImageFileBodyArgs(m_FileID, aBytes, System.IO.Path.GetFileName(oDialog.FileName))
                    RaiseEvent WriteFileBodyEvent(Me, oArgs)
                    m_FileID = oArgs.rtFileID
                End If
                pShowImage(aBytes)
            End Using
        End Sub
    End Class

    ''' <summary>图片编辑器: a CtlTextEditor that starts as an image control.</summary>
    Public Class CtlPictureBox
        Inherits CtlTextEditor

        Public Sub New()
            MyBase.New()
            EditorType = lbeEditorType.ImageControl
        End Sub
    End Class

    ''' <summary>
    ''' 提示标签: a label whose Note is shown in a pop-up insight window while the mouse rests on it. Labels with
    ''' LabelType below 1 carry user-editable notes (saved per form by the library).
    ''' </summary>
    Public Class InsightWindowLabel
        Inherits Label
        Private m_Note As String = ""
        Private m_ToolTip As ToolTip

        Public Property LabelType As Integer

        Public Property Note() As String
            Get
                Return m_Note
            End Get
            Set(ByVal value As String)
                m_Note = If(value, "")
                If m_ToolTip Is Nothing Then m_ToolTip = New ToolTip With {.AutoPopDelay = 30000, .IsBalloon = True}
                m_ToolTip.SetToolTip(Me, m_Note)
            End Set
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso m_ToolTip IsNot Nothing Then m_ToolTip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace

' Builds a child table whose columns are not fixed in code but read at runtime from system
' definition tables, then lays out and wires editor controls for those columns. The constructor
' looks up the table definition by table type and loads its field rows. It turns each row into a
' typed field whose Tag keeps that definition row. CreateEditorControls later reads the Tag and
' the stored table record to size and place one CtlTextEditor per eligible field on a parent
' control in a grid layout. Image file ID editors get handlers that load and save file bodies
' through the file table.
Imports System.Drawing
Imports System.Windows.Forms
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sys
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper
''' <summary>
''' 子表基类：扩展表结构，即表结构是在运行时通过系统定义库中的定义生成；
''' </summary>
Public MustInherit Class TExpandTableTbl
    Inherits TDetailTable
    ''' <summary>
    ''' Definition row of the table type this instance was built for; set in the constructor and
    ''' read by CreateEditorControls for column count, default editor height and label width.
    ''' </summary>
    Protected m_CurSyTableRecord As CSysTableTbl.CSysTableRecord
    Protected MustOverride Overrides Function OnNewRecord() As TRecordBase
    Public MustOverride Overrides Function NewTable() As TTableBase
    Sub New(ByVal oApp As TCommonApplicationLib, ByVal sExpandTblName As String, _
        ByVal eTableType As Enums.lbeTableType, _
            ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, sExpandTblName, oParentRecord)
        TableText = ""
        With Fields
            Dim sl_oTable As New CSysTableTbl(oApp)
            Dim oTableRecord As CSysTableTbl.CSysTableRecord = sl_oTable.NewRecord()
            ' The definition is found by table type, not by the name passed in, and the resulting
            ' ID drives both GetDetail and the field load below.
            Dim nTableID As Integer = sl_oTable.FindByTableType(eTableType)
            oTableRecord.TableID = nTableID
            oTableRecord.GetDetail()
            ' TableID is assigned again after GetDetail so the record carries the looked-up ID
            ' whatever GetDetail loaded into it.
            oTableRecord.TableID = nTableID
            sl_oTable.CurRecord = oTableRecord
            m_CurSyTableRecord = oTableRecord
            ' The field table is bound to this table record, so LoadFromTable reads only this
            ' table's field definitions, one row per column to create.
            Dim sl_oFieldTable As New CSysFieldTbl(App, oTableRecord)
            sl_oFieldTable.LoadFromTable()
            Dim sl_oRow As CSysFieldTbl.CSysFieldRecord
            Dim sl_oNewField As TField
            For sl_nRowIndex As Integer = 0 To sl_oFieldTable.Rows.UBound
                sl_oRow = sl_oFieldTable.Rows(sl_nRowIndex)
                sl_oNewField = Nothing
                ' Unspecified and text categories become text fields of the defined length, and
                ' numeric becomes a money field. Date-time fields default to the current date. The
                ' two file-ID categories default to 0 with different file types, the blob category
                ' becomes an image field, and any other category falls back to text.
                Select Case sl_oRow.DataCategory()
                    Case MyDataCategory.UnspeifiedData, MyDataCategory.TextData
                        sl_oNewField = .AddTextField(sl_oRow.FieldName, sl_oRow.FieldText, _
                                                    sl_oRow.DataLength)
                    Case MyDataCategory.NumericData
                        sl_oNewField = .AddNumericField(sl_oRow.FieldName, sl_oRow.FieldText, _
                                                        MyNumericDataType.Money, 0, 0)
                    Case MyDataCategory.DateTimeData
                        sl_oNewField = .AddDateTimeField(sl_oRow.FieldName, sl_oRow.FieldText, False)
                        sl_oNewField.Value = CFormat.CurrentDate()
                    Case MyDataCategory.Lng2Data
                        sl_oNewField = .AddFileIDField(sl_oRow.FieldName, sl_oRow.FieldText, _
                                                       MyFileType.DataFileType)
                        sl_oNewField.Value = 0
                    Case MyDataCategory.Lng1Data
                        sl_oNewField = .AddFileIDField(sl_oRow.FieldName, sl_oRow.FieldText, _
                                                       MyFileType.ApplicationFileType)
                        sl_oNewField.Value = 0
                    Case MyDataCategory.Lng8Data  'Blob
                        sl_oNewField = .AddImageField(sl_oRow.FieldName, sl_oRow.FieldText)
                        sl_oNewField.Value = Nothing
                    Case Else
                        sl_oNewField = .AddTextField(sl_oRow.FieldName, sl_oRow.FieldText, _
                                                    sl_oRow.DataLength)
                End Select
                ' Combo items are filled only for selector editors: both SQL selector types take
                ' the items the definition row supplies, and the 0/1 selector gets fixed items 0
                ' and 1 labelled no and yes.
                Select Case sl_oRow.EditorType
                    Case lbeEditorType.SelFromSql
                        sl_oNewField.ComboBoxFillItems.AddFrom(sl_oRow.GetComboBoxFillItems)
                    Case lbeEditorType.fxSelFromSql
                        sl_oNewField.ComboBoxFillItems.AddFrom(sl_oRow.GetComboBoxFillItems)
                    Case lbeEditorType.SelFrom_0_1
                        sl_oNewField.ComboBoxFillItems.Add(0, "否")
                        sl_oNewField.ComboBoxFillItems.Add(1, "是")
                End Select
                If Not (sl_oNewField Is Nothing) Then
                    sl_oNewField.ShowInGrid = (sl_oRow.ShowInGrid <> 0)
                    sl_oNewField.EditorType = sl_oRow.EditorType
                    sl_oNewField.IsSearchField = CBool(sl_oRow.IsSearchField)
                    ' CreateEditorControls casts this Tag back to the definition row and skips any
                    ' field whose Tag is Nothing, so fields not built here never get an editor.
                    sl_oNewField.Tag = sl_oRow
                    ' This check runs after ShowInGrid is copied, so fxSelFromSql fields stay out
                    ' of the grid whatever the definition says.
                    If sl_oRow.EditorType = lbeEditorType.fxSelFromSql Then
                        sl_oNewField.ShowInGrid = False
                    End If
                End If
            Next    'sl_oRow
            ' A field named OpUserID must exist in Fields here; hiding it keeps
            ' CreateEditorControls from building an editor for it.
            .Item("OpUserID").Hidden = True
            .Item("OpUserID").ShowInGrid = False
        End With
    End Sub
    ''' <summary>
    ''' Places one editor per eligible field on oPControl, filling layout cells in field order, and
    ''' attaches each control to its field. With bOnlySearchFiled set, only search fields qualify,
    ''' each takes one cell, and the loop stops once nMaxSearchFieldCount search fields have been
    ''' counted.
    ''' </summary>
    Public Overloads Sub CreateEditorControls(ByVal oPControl As Control, _
                               Optional ByVal bOnlySearchFiled As Boolean = False, _
                               Optional ByVal nMaxSearchFieldCount As Integer = 6)
        Dim sl_nExpectSize As Size = oPControl.Size
        Dim nColumns As Integer = m_CurSyTableRecord.EditorColumns
        If nColumns < 1 Then nColumns = 1
        Dim sl_nDefaultEditorHeight As Integer = m_CurSyTableRecord.DefaultEditorHeight
        Dim sl_nEditorHeight As Integer = 0, sl_nEditorWidth As Integer = 0
        Dim sl_nMarginLeft As Integer = 0
        Dim sl_nMarginHorizon As Integer = 5
        Dim sl_nMarginVertical As Integer = 10
        ' The usable area loses both margins plus 9 more pixels in width; a 500 by 300 parent
        ' leaves 481 by 280 for the layout.
        sl_nExpectSize.Width -= (sl_nMarginHorizon * 2 + 9)
        sl_nExpectSize.Height -= (sl_nMarginVertical * 2)
        Dim sl_oFmt As New TTableLayout(0, nColumns, sl_nExpectSize, sl_nDefaultEditorHeight)
        sl_oFmt.MarginLeft = sl_nMarginHorizon
        sl_oFmt.MarginTop = sl_nMarginVertical + 5
        Dim nRowCount As Integer = 1, nColCount As Integer = 1
        Dim nLabelWidth As Integer = m_CurSyTableRecord.EditorLabelWidth
        ' A label width below 40 from the definition, including zero, is raised to 40 pixels.
        If nLabelWidth < 40 Then nLabelWidth = 40
        Dim sl_bIsSearchField As Boolean = False
        Dim sl_nSearchFieldCount As Integer = 0
        Dim sl_oEditor As TTableLayoutCell
        Dim sl_oControl As Control
        Dim sl_oTextEditor As CtlTextEditor
        With Fields
            Dim oField As TField
            Dim oSysField As CSysFieldTbl.CSysFieldRecord
            Dim sl_nIndex As Integer
            For sl_nIndex = 0 To .UBound
                oField = .Item(sl_nIndex)
                oSysField = oField.Tag
                If bOnlySearchFiled Then
                    sl_bIsSearchField = oField.IsSearchField
                    If sl_bIsSearchField Then
                        ' The count rises for every search field, even ones skipped below as
                        ' hidden or lacking a Tag, so the limit can be reached with fewer editors
                        ' created.
                        sl_nSearchFieldCount += 1
                    End If
                Else
                    sl_bIsSearchField = True
                End If
                If sl_bIsSearchField AndAlso Not oField.Hidden AndAlso (Not (oSysField Is Nothing)) Then
                    sl_oTextEditor = Nothing
                    sl_oControl = New CtlTextEditor()
                    sl_oTextEditor = sl_oControl
                    sl_oTextEditor.EditorType = oField.EditorType
                    sl_oTextEditor.LabelWidth = nLabelWidth
                    sl_oTextEditor.LabelText = oField.Text
                    sl_oTextEditor.AutoSizeOption = False
                    sl_oTextEditor.NoteVisible = False
                    ' A field whose definition type is Image gets a free-size label editor instead
                    ' of its configured editor type.
                    If oSysField.FieldType = MyDataTEnum.Image Then         ' HZ File Data Type
                        sl_oTextEditor.EditorType = lbeEditorType.FreeSizeLabel
                    End If
                    ' pSafeRemoveHandlers detaches these same handlers using the same editor type
                    ' test.
                    If sl_oTextEditor.EditorType = lbeEditorType.ImageFileID Then
                        AddHandler sl_oTextEditor.ReadFileBodyEvent, AddressOf OnImageFileID_ReadFileBodyEvent
                        AddHandler sl_oTextEditor.WriteFileBodyEvent, AddressOf OnImageFileID_WriteFileBodyEvent
                    End If
                    sl_oControl.Name = oField.Name
                    ' When the mode matches no case, nRowCount and nColCount keep the previous
                    ' field's values.
                    sl_nEditorHeight = 0
                    Select Case oSysField.EditorHeightMode
                        Case Sys.lbeEditorHeightMode.CustomHeigth
                            sl_nEditorHeight = oSysField.EditorHeight
                            If sl_nEditorHeight < sl_nDefaultEditorHeight Then
                                sl_nEditorHeight = sl_nDefaultEditorHeight
                            End If
                            ' Custom heights below the default are raised to it, then turned into
                            ' whole rows by integer division; with a row height of 25, a height of
                            ' 60 gives 2 rows.
                            nRowCount = CInt(sl_nEditorHeight \ sl_oFmt.RowHeight)
                        Case Sys.lbeEditorHeightMode.Occupy1Row
                            nRowCount = 1
                        Case Sys.lbeEditorHeightMode.Occupy2Row
                            nRowCount = 2
                        Case Sys.lbeEditorHeightMode.Occupy3Row
                            nRowCount = 3
                        Case Sys.lbeEditorHeightMode.Occupy4Row
                            nRowCount = 4
                        Case Sys.lbeEditorHeightMode.Occupy5Row
                            nRowCount = 5
                    End Select
                    Select Case oSysField.EditorWidthMode
                        Case Sys.lbeEditorWidthMode.CustomWidth
                            If oSysField.EditorWidth <= 0 Then
                                sl_nEditorWidth = sl_oFmt.ColumnWidth
                            Else
                                sl_nEditorWidth = oSysField.EditorWidth
                            End If
                            ' Integer division again, with a floor of 1: an EditorWidth of 250
                            ' over a 120-pixel column gives 2 columns, and a zero or negative
                            ' width uses one column.
                            nColCount = CInt(sl_nEditorWidth \ sl_oFmt.ColumnWidth)
                            If nColCount < 1 Then nColCount = 1
                        Case Sys.lbeEditorWidthMode.Occupy1Col
                            nColCount = 1
                        Case Sys.lbeEditorWidthMode.Occupy2Col
                            nColCount = 2
                        Case Sys.lbeEditorWidthMode.Occupy3Col
                            nColCount = 3
                        Case Sys.lbeEditorWidthMode.Occupy4Col
                            nColCount = 4
                    End Select
                    If bOnlySearchFiled Then
                        nRowCount = 1
                        nColCount = 1
                    End If
                    ' When GetFreeCell returns Nothing, the control is still added and attached
                    ' but keeps its default location and size.
                    sl_oEditor = sl_oFmt.GetFreeCell(nRowCount, nColCount)
                    If Not (sl_oEditor Is Nothing) Then
                        sl_oControl.Location = sl_oEditor.Location
                        sl_oControl.Size = sl_oEditor.ClientSize
                        If Not (sl_oTextEditor Is Nothing) Then
                            ' A text editor becomes multi-line only when a custom height exceeds
                            ' the default and the call is not in search mode.
                            If sl_nEditorHeight > sl_nDefaultEditorHeight AndAlso sl_oTextEditor.EditorType = lbeEditorType.TexTEditor Then
                                If Not bOnlySearchFiled Then
                                    sl_oTextEditor.EditorMultiLine = True
                                End If
                            End If
                        End If
                    End If
                    oPControl.Controls.Add(sl_oControl)
                    oField.AttachControl(sl_oControl)
                    ' The limit is checked after the control is added, so the field that reaches
                    ' the count still gets its editor.
                    If bOnlySearchFiled AndAlso sl_nSearchFieldCount >= nMaxSearchFieldCount Then
                        GoTo lab_exit
                    End If
                End If
            Next
        End With
lab_exit:

    End Sub

    ''' <summary>
    ''' Bound controls are reached through the fields, so the file body handlers are detached from
    ''' image file ID editors before Fields is cleared.
    ''' </summary>
    Private Sub pSafeRemoveHandlers()
        With Fields
            Dim oField As TField
            Dim sl_oTextEditor As CtlTextEditor
            For sl_nIndex As Integer = 0 To .UBound
                oField = .Item(sl_nIndex)
                If oField.HasBindedControl Then
                    If TypeOf oField.BindedControl.FormControl Is CtlTextEditor Then
                        sl_oTextEditor = oField.BindedControl.FormControl
                        If sl_oTextEditor.EditorType = lbeEditorType.ImageFileID Then
                            RemoveHandler sl_oTextEditor.ReadFileBodyEvent, AddressOf OnImageFileID_ReadFileBodyEvent
                            RemoveHandler sl_oTextEditor.WriteFileBodyEvent, AddressOf OnImageFileID_WriteFileBodyEvent
                        End If
                    End If
                End If
            Next
            .Clear()
        End With
    End Sub

    Public Overrides ReadOnly Property TableID() As Integer
        Get
            Return 1        '扩展表ID统一为1
        End Get
    End Property

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
        Return MyBase.GenValuesForRecAddModify(sender, e)
    End Function

    ''' <summary>
    ''' An ID of 0 or less skips the lookup, and both that case and a missing record return no bytes
    ''' and an empty title.
    ''' </summary>
    Protected Overridable Sub OnImageFileID_ReadFileBodyEvent(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CReadImageFileBodyArgs)
        Dim oTable As New VIPCardLibrary.Sys.CFileTbl(App)
        Dim oRecord As CFileTbl.CFileRecord = oTable.NewRecord()
        oRecord.FileID = e.FileID
        If oRecord.FileID > 0 AndAlso oRecord.GetDetail Then
            e.FileBytes = oRecord.FileBody
            e.FileTitle = oRecord.FileTitle
        Else
            e.FileBytes = Nothing
            e.FileTitle = ""
        End If
    End Sub
    ''' <summary>
    ''' An ID of 0 always inserts; a nonzero ID updates when the record exists and inserts when it
    ''' does not.
    ''' </summary>
    Protected Overridable Sub OnImageFileID_WriteFileBodyEvent(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CWriteImageFileBodyArgs)
        Dim oTable As New VIPCardLibrary.Sys.CFileTbl(App)
        Dim oRecord As CFileTbl.CFileRecord = oTable.NewRecord(lbeRecordState.TempEmpty)
        oRecord.FileID = e.rtFileID
        If oRecord.FileID = 0 Then
            oRecord.SetAdded()
        Else
            If oRecord.CheckExist(True) Then
                oRecord.SetModified()
            Else
                oRecord.SetAdded()
            End If
        End If
        oRecord.FileBody = e.FileBytes
        oRecord.FileTitle = e.FileTitle
        oRecord.SubmitExtend()
        ' The ID is read back after SubmitExtend so the editor receives whatever ID the record
        ' holds after the save.
        e.rtFileID = oRecord.FileID
    End Sub
End Class
'End 扩展表结构

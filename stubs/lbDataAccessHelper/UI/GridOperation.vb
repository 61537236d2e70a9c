' Replacement of the maker's framework assembly lbDataAccessHelper (grid service over a WinForms DataGridView),
' written from the library's callers.

Namespace lbDataAccessHelper.lbnDataAccess

    ''' <summary>
    ''' 表格操作: the plain IGridOperation a host hands out as App.GridOP. FillGrid shows the rows in a DataGridView:
    ''' captions, visibility and formats come from the table's fields, key columns with ComboBoxFillItems show their
    ''' texts, and the table's GridOpArgs may put a check-box column first. Only that column can be edited.
    ''' </summary>
    Public Class CDataGridViewOperation
        Implements IGridOperation

        Public Const CheckedColumnName As String = "colChecked"
        Private ReadOnly m_Tables As New Dictionary(Of DataGridView, TTableBase)

        Public Sub FillGrid(ByVal oGrid As Object, ByVal oTable As TTableBase, ByVal dt As DataTable) Implements IGridOperation.FillGrid
            Dim oView As DataGridView = DirectCast(oGrid, DataGridView)
            If Not m_Tables.ContainsKey(oView) Then
                AddHandler oView.CellFormatting, AddressOf pCellFormatting
                AddHandler oView.DataBindingComplete, Sub(s, e) pApplyColumns(oView)
                AddHandler oView.Disposed, Sub(s, e) m_Tables.Remove(oView)
            End If
            m_Tables(oView) = oTable
            With oView
                .DataSource = Nothing
                .Columns.Clear()
                .AutoGenerateColumns = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .DataSource = dt
            End With
            pApplyColumns(oView)
        End Sub

        ''' <summary>Field captions, visibility and formats on the generated columns, and the checked column.</summary>
        Private Sub pApplyColumns(ByVal oView As DataGridView)
            Dim oTable As TTableBase = Nothing
            If oView.Columns.Count = 0 OrElse Not m_Tables.TryGetValue(oView, oTable) OrElse oTable Is Nothing Then Return
            Dim oArgs As CGridOpArgs = oTable.GridOpArgs
            Dim bChecked As Boolean = oArgs IsNot Nothing AndAlso oArgs.InsertCheckedColumnAtFirst
            oView.ReadOnly = Not (bChecked AndAlso oArgs.EditableCheckedColumn)
            For Each oColumn As DataGridViewColumn In oView.Columns
                If oColumn.Name = CheckedColumnName Then Continue For
                oColumn.ReadOnly = True
                If oTable.Fields.ContainsKey(oColumn.DataPropertyName) Then
                    Dim oField As TField = oTable.Fields(oColumn.DataPropertyName)
                    oColumn.HeaderText = oField.Text
                    oColumn.Visible = oField.ShowInGrid AndAlso oField.UserShowInGrid
                    If Len(oField.TextFormat) > 0 Then oColumn.DefaultCellStyle.Format = oField.TextFormat
                End If
            Next
            If bChecked AndAlso Not oView.Columns.Contains(CheckedColumnName) Then
                oView.Columns.Insert(0, New DataGridViewCheckBoxColumn With {.Name = CheckedColumnName, .HeaderText = "", .Width = 24})
            End If
            If bChecked Then oView.Columns(CheckedColumnName).ReadOnly = Not oArgs.EditableCheckedColumn
        End Sub

        ''' <summary>Shows the text of a key for fields with ComboBoxFillItems.</summary>
        Private Sub pCellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
            Dim oView As DataGridView = DirectCast(sender, DataGridView)
            Dim oTable As TTableBase = Nothing
            If e.ColumnIndex < 0 OrElse e.Value Is Nothing OrElse e.Value Is DBNull.Value OrElse Not m_Tables.TryGetValue(oView, oTable) Then Return
            Dim sName As String = oView.Columns(e.ColumnIndex).DataPropertyName
            If oTable Is Nothing OrElse String.IsNullOrEmpty(sName) OrElse Not oTable.Fields.ContainsKey(sName) Then Return
            Dim oItems As TIntKeyValueList = oTable.Fields(sName).ComboBoxFillItems
            If oItems IsNot Nothing AndAlso oItems.Count > 0 AndAlso IsNumeric(e.Value) Then
                Dim sText As String = oItems.GetValue(CInt(e.Value))
                If sText <> "" Then
                    e.Value = sText
                    e.FormattingApplied = True
                End If
            End If
        End Sub
    End Class
End Namespace

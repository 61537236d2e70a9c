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
                For Each oColumn As DataGridViewColumn In .Columns
                    oColumn.ReadOnly = True
                    If oTable IsNot Nothing AndAlso oTable.Fields.ContainsKey(oColumn.DataPropertyName) Then
                        Dim oField As TField = oTable.Fields(oColumn.DataPropertyName)
                        oColumn.HeaderText = oField.Text
                        oColumn.Visible = oField.ShowInGrid AndAlso oField.UserShowInGrid
                        If Len(oField.TextFormat) > 0 Then oColumn.DefaultCellStyle.Format = oField.TextFormat
                    End If
                Next
                Dim oArgs As CGridOpArgs = If(oTable Is Nothing, Nothing, oTable.GridOpArgs)
                .ReadOnly = True
                If oArgs IsNot Nothing AndAlso oArgs.InsertCheckedColumnAtFirst Then
                    .Columns.Insert(0, New DataGridViewCheckBoxColumn With {.Name = CheckedColumnName, .HeaderText = "",
                                    .Width = 24, .ReadOnly = Not oArgs.EditableCheckedColumn})
                    .ReadOnly = Not oArgs.EditableCheckedColumn
                End If
            End With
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

Imports lbDataAccessHelper.lbnDataAccess

Namespace Products
''' <summary>
''' 文档归档: documents filed under one product, one numbered line each, the file body kept in the
''' file table under FileID.
''' </summary>
Public Class CProductDocumentTbl
    Inherits TProductDetailTbl

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, "Prod_ProductDocument", oParentRecord)
        TableText = "文档归档"
        With Fields
            ' LineNumber is the key here, so each document of a product is one numbered line,
            ' hidden from the grid.
            With .AddNumericField("LineNumber", "行号", MyNumericDataType.[Integer], 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            ' The title is required, so a line cannot be saved with an empty title.
            .AddTextField("DocumentTitle", "文档标题", 50).IsAllowNull = False
            ' The row keeps only the file reference; the file body lives in the file table, which
            ' is typed here as a data file.
            .AddFileIDField("FileID", "文档文件", MyFileType.DataFileType)
            .AddTextField("DocumentNote", "备注", 70)
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CProductDocumentRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        ' The copy is built on the same parent record, so it lists the same product's documents.
        Return New CProductDocumentTbl(App, ParentRecord)
    End Function

    Public Class CProductDocumentRecord
        Inherits TProductDetailRecord
        Public DocumentTitle As String = ""
        ''' <summary>
        ''' FileID stays 0 until a file is linked.
        ''' </summary>
        Public FileID As Long = 0
        Public DocumentNote As String = ""

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            ' The base fields are handled first, then this row's title, file and note, in both
            ' directions.
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("DocumentTitle").Value = DocumentTitle
                    .Item("FileID").Value = FileID
                    .Item("DocumentNote").Value = DocumentNote
                Else
                    DocumentTitle = .Item("DocumentTitle").Value
                    FileID = .Item("FileID").Value
                    DocumentNote = .Item("DocumentNote").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace

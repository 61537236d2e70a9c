' Maps the "Sys_Files" table, which has an integer primary key, a 50-character title and a binary
' body, to a nested record class. Shared helpers load one record by ID and turn its bytes into an
' Image or an Icon. SyncWithFields copies values between the record's public fields and the
' table's field list in either direction. A new record gets a generated long ID unless a positive
' one is already set. The record can also store a RichTextBox's content as RTF bytes in its body
' and load it back.
Imports lbDataAccessHelper.lbnDB
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports System.Drawing

Namespace Sys
Public Class CFileTbl
    Inherits TVIPCardTable

    Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_Files")
        Me.TableText = "文件"

        With Me.Fields
            With .AddNumericField("FileID", "FileID", MyNumericDataType.lbnInteger, 0, 0)
                .IsPrimaryKey = True
            End With
            .AddTextField("FileTitle", "FileTitle", 50)
            .AddBinaryField("FileBody", "FileBody")
        End With
    End Sub

    ''' <summary>
    ''' Has no body, so it always returns False, the default for a Boolean function.
    ''' </summary>
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

    End Function




    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CFileRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CFileTbl(Me.App)
    End Function

    Public Shared Function gImageFromFileID(ByVal oApp As TCommonApplicationLib, ByVal nFileID As Long) As Image
        Dim oFile As CFileTbl = New CFileTbl(oApp)

        ' Builds an empty record in the new state, sets only the key, and lets GetDetail fill the
        ' other fields for that ID.
        Dim oRec As CFileRecord = oFile.NewRecord(lbeRecordState.lbnNew)
        oRec.FileID = nFileID
        ' The body is converted only when GetDetail reports success; otherwise the caller receives
        ' Nothing.
        If oRec.GetDetail = True Then
            Return CFile.ByteArrayToImage(oRec.FileBody)
        End If
        Return Nothing
    End Function
    Public Shared Function gIconFromFileID(ByVal oApp As TCommonApplicationLib, ByVal nFileID As Long) As Icon
        Dim oFile As CFileTbl = New CFileTbl(oApp)

        ' Follows the same lookup as gImageFromFileID, but converts the body to an Icon.
        Dim oRec As CFileRecord = oFile.NewRecord(lbeRecordState.lbnNew)
        oRec.FileID = nFileID
        If oRec.GetDetail = True Then
            Return CFile.ByteArrayToIcon(oRec.FileBody)
        End If
        Return Nothing
    End Function

    Public Class CFileRecord
        Inherits TVIPCardRecord
        Public FileID As Long = 0
        Public FileTitle As String = ""
        Public FileBody() As Byte = Nothing

        Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' The base class syncs its own fields first, then this record syncs its three columns.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            Dim oFields As TFieldList = Table.Fields

            ' True pushes record values into the fields, for example before a save; False pulls
            ' field values back into the record.
            If bRecordToField Then
                oFields("FileID").Value = FileID
                oFields("FileTitle").Value = FileTitle
                oFields("FileBody").Value = FileBody
            Else
                FileID = oFields("FileID").Value
                FileTitle = oFields("FileTitle").Value
                FileBody = oFields("FileBody").Value
            End If
            oFields = Nothing
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' The field defaults to 0, so a fresh record gets an ID here, while a caller-assigned
            ' ID of 1 or more is kept.
            If Me.FileID < 1 Then Me.FileID = TUniqueIDGenerator.gGenerateLongID()
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

        Public Sub FileBodyFromRichTextBox(ByVal oRichTextBox As System.Windows.Forms.RichTextBox)
            Dim oWriter As lbcMemoryWriter = New lbcMemoryWriter(1024)
            Dim oBinWriter As IO.BinaryWriter = oWriter.GetBinWriter
            Dim oStream As IO.Stream = oBinWriter.BaseStream
            ' Writes the control's content as RTF into the in-memory stream.
            oRichTextBox.SaveFile(oStream, System.Windows.Forms.RichTextBoxStreamType.RichText)
            ' Flushes before the buffer is read so the written bytes are in it.
            oBinWriter.Flush()
            Me.FileBody = oWriter.GetBuffer
            oWriter.CloseAndFlush()
            oWriter.Dispose()
            oBinWriter = Nothing
        End Sub

        Public Sub FileBodyToRichTextBox(ByVal oRichTextBox As System.Windows.Forms.RichTextBox)
            ' An empty body clears the box instead of loading, because LoadFile needs stream data.
            If Me.FileBody Is Nothing = False Then
                Dim oReader As lbcMemoryReader = New lbcMemoryReader(Me.FileBody)
                Dim oBinReader As IO.BinaryReader = oReader.GetBinReader
                Dim oStream As IO.Stream = oBinReader.BaseStream

                ' The bytes must be RTF, as FileBodyFromRichTextBox stores them.
                oRichTextBox.LoadFile(oStream, System.Windows.Forms.RichTextBoxStreamType.RichText)
                oReader.Dispose()
                oReader.Close()
                oBinReader = Nothing
            Else
                oRichTextBox.Text = ""
            End If
        End Sub

    End Class

End Class
End Namespace

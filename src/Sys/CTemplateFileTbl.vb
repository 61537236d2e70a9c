' Defines a table of template files keyed by FuncID. Its columns hold a profession, a version, a
' zip mark, a title and a binary file body. A nested record class moves values between its public
' members and the table's field list through SyncWithFields, in either direction. The table
' creates these records through OnNewRecord. The column list and select-all filter overrides limit
' rows to RegisterID 0 that are not deleted, and that column list leaves out TemplateFile.
Namespace Sys
    Public Class CTemplateFileTbl
        Inherits TVIPCardTable

        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp, "Sys_TemplateFile")
            TableText = "系统模板文件"

            With Fields
                ' ProfessionID and VersionID are hidden from the grid and are not keys; of the
                ' fields added here, only FuncID is marked as primary key.
                with .AddNumericField("ProfessionID", "ProfessionID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.ndtInteger, 0, 0)
                    .IsPrimaryKey = false
                    .ShowInGrid = false
                end with

                With .AddNumericField("VersionID", "VersionID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.ndtInteger, 0, 0)
                    .IsPrimaryKey = false
                    .ShowInGrid = False
                End With

                .AddNumericField("FuncID", "功能名称", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.ndtInteger, 0, 0).IsPrimaryKey = True

                With .AddNumericField("ZipMark", "ZipMark", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.ndtByte, 0, 0)
                    .ShowInGrid = False
                End With

                .AddTextField("FileTitle", "文件标题", 100)
                
                With .AddBinaryField("TemplateFile", "TemplateFile")
                    .ShowInGrid = False
                End With
            End With
        End Sub

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean

        End Function

        Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
            Return New CTemplateFileRecord(Me)
        End Function

        ''' <summary>
        ''' Builds a fresh, empty table that shares this table's application object.
        ''' </summary>
        Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
            Return New CTemplateFileTbl(App)
        End Function


        Public Overrides Function GetRecycleFieldList() As String
            ' Appends to the base list with a leading comma. TemplateFile is not part of the
            ' recycle list.
            Return MyBase.GetRecycleFieldList() & ",ProfessionID,VersionID,FuncID,ZipMark,FileTitle"
        End Function

        Public Overrides Function OnGetFieldList(ByVal oFields As lbDataAccessHelper.lbnDataAccess.TFieldList, ByVal sTableAlias As String) As String
            ' Both arguments are ignored, so no alias prefix is ever applied. The list includes
            ' RegisterID but not TemplateFile, so the binary body is not among the columns named
            ' here.
            Return "RegisterID,ProfessionID,VersionID,FuncID,ZipMark,FileTitle"
        End Function

        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            ' Select-all returns only rows with RegisterID 0 that are not flagged as deleted.
            Return "RegisterID=0 and DeleteFlag=0"
        End Function

        Public class CTemplateFileRecord
            Inherits TVIPCardRecord

            Public ProfessionID As Integer = 0
            Public VersionID As Integer = 0
            Public FuncID As Integer = 0
            ''' <summary>
            ''' New records start with ZipMark 1, not the field's default of 0, until SyncWithFields
            ''' pulls values from the fields.
            ''' </summary>
            Public ZipMark As Byte = 1
            Public FileTitle As String = ""
            Public TemplateFile() As Byte = Nothing

            Public RegisterID As Integer = 0

            Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
                MyBase.New(oTable)
            End Sub

            Public Sub SaveToFile(ByVal sFile As String)
                ' When there is no file body, nothing is written, and any existing file at sFile
                ' is left as it was.
                If Not TemplateFile Is Nothing Then
                    lbDataAccessHelper.lbnDB.CFile.ByteArrayToFile(TemplateFile, sFile)
                End If
            End Sub

            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)

                with Table.Fields
                    ' True pushes this record's members into the table fields, and False reads the
                    ' fields back into the members. The base sync runs first in both directions.
                    ' On the read path, CInt, CByte and CStr throw if a field holds DBNull.
                    If bRecordToField Then
                        .Item("RegisterID").Value = RegisterID
                        .Item("ProfessionID").Value = ProfessionID
                        .Item("VersionID").Value = VersionID
                        .Item("FuncID").Value = FuncID
                        .Item("ZipMark").Value = ZipMark
                        .Item("FileTitle").Value = FileTitle
                        .Item("TemplateFile").Value = TemplateFile
                    Else
                        RegisterID = CInt(.Item("RegisterID").Value)
                        ProfessionID = CInt(.Item("ProfessionID").Value)
                        VersionID = CInt(.Item("VersionID").Value)
                        FuncID = CInt(.Item("FuncID").Value)
                        ZipMark = CByte(.Item("ZipMark").Value)
                        FileTitle = CStr(.Item("FileTitle").Value)
                        TemplateFile = CType(.Item("TemplateFile").Value, Byte())
                    End If
                End with
            End Sub


            Public Property TemplateFileText() As String
                Get
                    If TemplateFile Is Nothing Then
                        Return ""
                    Else
                        ' Uses Encoding.Default both ways, so text round-trips only when it is
                        ' read and written under the same default encoding.
                        Return System.Text.Encoding.Default.GetString(TemplateFile)
                    End If
                End Get
                Set(ByVal Value As String)
                    ' Len treats Nothing as length 0, so setting either "" or Nothing clears
                    ' TemplateFile. The getter then returns "".
                    If Len(Value) > 0 Then
                        TemplateFile = System.Text.Encoding.Default.GetBytes(Value)
                    Else
                        TemplateFile = Nothing
                    End If
                End Set
            End Property

            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
                ' Each new record is stamped with the running application's version number and
                ' profession. GenerateValuesForModify leaves both unchanged.
                VersionID = App.VersionInfo.VersionNumber
                ProfessionID = App.RegistryInfo.ProfessionID
            End Sub
            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()

            End Sub

            Public Overrides Function PutToRecycle() As Boolean
                ' Copies the members into the fields before CanDelete is checked. The record is
                ' then deleted outright rather than recycled, and False is returned when deletion
                ' is not allowed.
                Me.SetValuesToFields()
                If Me.CanDelete Then
                    Return Delete()
                End If
                Return False
            End Function

        End Class

    End Class
End Namespace

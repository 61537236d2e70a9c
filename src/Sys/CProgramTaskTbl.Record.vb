' Holds one program-task row as typed fields and maps it to and from the table's field list. The
' constructor sets defaults that mark a record as new: ID 0, the 新建 state and the current date as
' start. SyncWithFields runs the base sync first, then copies all thirteen columns in the
' direction given. GenerateValuesForNewRecord assigns a TaskID before insert only when none is
' set. It sets no timestamp, so TaskStartDate keeps whatever the constructor or the caller put
' there.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnUtilities

Namespace Sys
    Partial Class CProgramTaskTbl
        ''' <summary>
        ''' The Byte fields back the one-digit columns the table declares, and FileID and
        ''' SovledFileID are Long to match their wider numeric columns. SharedWithAll = 1 puts a
        ''' task in scope of the table's delete-all filter for every user.
        ''' </summary>
        Public Class CProgramTaskRecord
            Inherits TVIPCardRecord

            '字段：TaskID
            Public TaskID As Integer
            '字段：TaskType1
            Public TaskType1 As Byte
            '字段：TaskType2
            Public TaskType2 As Byte
            '字段：TaskType3
            Public TaskType3 As Byte
            '字段：SharedWithAll
            Public SharedWithAll As Byte
            '字段：TaskName
            Public TaskName As String
            '字段：TaskTypeID
            Public TaskTypeID As Integer
            '字段：FileID
            Public FileID As Long
            '字段：SovledFileID
            Public SovledFileID As Long
            '字段：TaskNote
            Public TaskNote As String
            '字段：TaskState
            Public TaskState As VIPCardLibrary.Enums.lbeProgramTaskState
            '字段：TaskStartDate
            Public TaskStartDate As Date
            '字段：TaskDays
            Public TaskDays As Single

            ''' <summary>
            ''' TaskState starts at 新建, which the table's combo lists as 1. TaskStartDate defaults
            ''' to CFormat.CurrentDate, not a zero date, so new tasks begin dated today unless the
            ''' caller changes it.
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(CType(oTable, TVIPCardTable))
                Me.TaskID = 0
                Me.TaskType1 = 0
                Me.TaskType2 = 0
                Me.TaskType3 = 0
                Me.SharedWithAll = 0
                Me.TaskName = ""
                Me.TaskTypeID = 0
                Me.FileID = 0
                Me.SovledFileID = 0
                Me.TaskNote = ""
                Me.TaskState = VIPCardLibrary.Enums.lbeProgramTaskState.新建
                Me.TaskStartDate = CFormat.CurrentDate
                Me.TaskDays = 0
            End Sub

            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                ' Base columns sync first, in the same direction as the task columns below.
                MyBase.SyncWithFields(bRecordToField)
                With Me.Table.Fields
                    If bRecordToField Then
                        .Item("TaskID").value = Me.TaskID
                        .Item("TaskType1").value = Me.TaskType1
                        .Item("TaskType2").value = Me.TaskType2
                        .Item("TaskType3").value = Me.TaskType3
                        .Item("SharedWithAll").value = Me.SharedWithAll
                        .Item("TaskName").value = Me.TaskName
                        .Item("TaskTypeID").value = Me.TaskTypeID
                        .Item("FileID").value = Me.FileID
                        .Item("SovledFileID").value = Me.SovledFileID
                        .Item("TaskNote").value = Me.TaskNote
                        ' The enum is written to the field as its underlying number.
                        .Item("TaskState").value = Me.TaskState
                        .Item("TaskStartDate").value = Me.TaskStartDate
                        .Item("TaskDays").value = Me.TaskDays
                    Else
                        Me.TaskID = .Item("TaskID").value

                        Me.TaskType1 = .Item("TaskType1").value

                        Me.TaskType2 = .Item("TaskType2").value

                        Me.TaskType3 = .Item("TaskType3").value

                        Me.SharedWithAll = .Item("SharedWithAll").value

                        Me.TaskName = .Item("TaskName").value

                        Me.TaskTypeID = .Item("TaskTypeID").value

                        Me.FileID = .Item("FileID").value

                        Me.SovledFileID = .Item("SovledFileID").value

                        Me.TaskNote = .Item("TaskNote").value

                        ' This is the only read-back with an explicit CType, turning the stored
                        ' number into the enum; the other fields rely on implicit conversion from
                        ' .value.
                        Me.TaskState = CType(.Item("TaskState").value, lbeProgramTaskState)

                        Me.TaskStartDate = .Item("TaskStartDate").value

                        Me.TaskDays = .Item("TaskDays").value

                    End If
                End With
            End Sub

            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()

                ' A positive TaskID set by the caller is kept; 0 or a negative value is replaced
                ' with GetMaxIDExtend("TaskID").
                If Me.TaskID < 1 Then Me.TaskID = Me.Table.GetMaxIDExtend("TaskID")
            End Sub
            Public Overrides Sub GenerateValuesForModify()
                ' Nothing beyond the base behaviour runs on modify; TaskID and TaskStartDate stay
                ' as loaded.
                MyBase.GenerateValuesForModify()

            End Sub
        End Class
    End Class
End Namespace

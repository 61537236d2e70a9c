' Holds one backup-history row as typed fields and copies it to and from the owning table's field
' list. SyncWithFields moves the four values in either direction after the base class has synced
' its own columns. Before an insert, GenerateValuesForNewRecord assigns an ID if none is set and
' stamps the time. PutToRecycle pushes the values into the fields first, then deletes the row only
' when CanDelete agrees.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnUtilities

Namespace Sys
    Partial Class CBackupHistoryTbl
        Public Class CBackupHistoryRecord
            Inherits TVIPCardRecord

            '字段：BackupID
            Public BackupID As Integer
            '字段：BackupTime
            Public BackupTime As Date
            '字段：IsOK
            Public IsOK As VIPCardLibrary.Enums.lbeYesNo
            '字段：DestFileName
            Public DestFileName As String

            ''' <summary>
            ''' BackupID 0 means no ID has been assigned yet, so GenerateValuesForNewRecord will
            ''' fill it in. IsOK starts at 是, which the table's combo list shows as the stored value
            ''' 1.
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(CType(oTable, TVIPCardTable))
                Me.BackupID = 0
                Me.BackupTime = CFormat.ZeroDate
                Me.IsOK = VIPCardLibrary.Enums.lbeYesNo.是
                Me.DestFileName = ""
            End Sub
            '2010-10-25 AUTO：
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                ' The base call runs first so inherited columns sync in the same direction as the
                ' four below.
                MyBase.SyncWithFields(bRecordToField)
                With Me.Table.Fields
                    If bRecordToField Then
                        .Item("BackupID").value = Me.BackupID
                        .Item("BackupTime").value = Me.BackupTime
                        .Item("IsOK").value = Me.IsOK
                        .Item("DestFileName").value = Me.DestFileName
                    Else
                        Me.BackupID = .Item("BackupID").value

                        Me.BackupTime = .Item("BackupTime").value

                        Me.IsOK = .Item("IsOK").value

                        Me.DestFileName = .Item("DestFileName").value
                    End If
                End With
            End Sub

            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()

                ' Only IDs below 1 are replaced, so a positive ID set by the caller is kept; a
                ' fresh record holding 0 gets GetMaxIDExtend("BackupID").
                If Me.BackupID < 1 Then Me.BackupID = Me.Table.GetMaxIDExtend("BackupID")
                ' The time is overwritten on every insert, even if the caller set one.
                Me.BackupTime = Now

            End Sub
            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()

            End Sub
            Public Overrides Function PutToRecycle() As Boolean
                ' The values are pushed to the fields before the check and delete run, so both act
                ' on this record's current values.
                SetValuesToFields()
                If CanDelete() Then
                    Return Delete()
                Else
                    ' Nothing is deleted when CanDelete refuses; the caller just gets False.
                    Return False
                End If
            End Function
        End Class
    End Class
End Namespace

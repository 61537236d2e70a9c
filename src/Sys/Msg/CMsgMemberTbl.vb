' Describes the Sys_MsgMember table, which pairs message tasks with members, and the record type
' that holds one row of it. The constructor declares two integer fields that together form the
' key. OnNewRecord and NewTable let the base data-access classes create records and table
' instances of this exact type. Each record moves its values to and from the table's field
' collection through SyncWithFields.
Option Explicit On
Imports lbDataAccessHelper.lbnDataAccess
Namespace Sys.Msg

    Public Class CMsgMemberTbl


        Inherits TVIPCardTable

        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp, "Sys_MsgMember")
            TableText = "短信会员表"
            With Fields

                ' Both fields are flagged as keys, giving a composite key: a MemberID may repeat
                ' across MsgTaskID values, and a row is identified by the pair.
                .AddNumericField("MsgTaskID", "MsgTaskID", MyNumericDataType.ntInteger).IsPrimaryKey = True
                .AddNumericField("MemberID", "MemberID", MyNumericDataType.ntInteger).IsPrimaryKey = True
            End With

        End Sub

#Region "record process"

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CMsgMemberRecord(Me)
        End Function


        Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
            ' Returns a new, separate table over the same application object rather than this
            ' instance.
            Return New CMsgMemberTbl(Me.App)
        End Function
#Region "record class"

        Public Class CMsgMemberRecord
            Inherits TVIPCardRecord


            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
            End Sub

            Public MsgTaskID As Integer = 0
            Public MemberID As Integer = 0


            ''' <summary>
            ''' The base fields are synced first. True pushes the two integers into Table.Fields,
            ''' and False reads them back with CType, which throws if a field value cannot convert
            ''' to Integer.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)

                With Table.Fields
                    If bRecordToField = True Then
                        .Item("MsgTaskID").Value = MsgTaskID
                        .Item("MemberID").Value = MemberID
                    Else
                        MsgTaskID = CType(.Item("MsgTaskID").Value, Integer)
                        MemberID = CType(.Item("MemberID").Value, Integer)
                    End If
                End With
            End Sub

            Protected Overrides Function OnBeforeDelete() As Boolean
                Return MyBase.OnBeforeDelete()

            End Function


            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
            End Sub

            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub

        End Class

#End Region
#End Region
    End Class
End Namespace

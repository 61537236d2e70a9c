Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys.Msg
''' <summary>
''' Msg Task table
''' </summary>
Public Class CMsgTaskTbl
	Inherits TVIPCardTable


	Public Sub New(ByVal oApp As TCommonApplicationLib)

		MyBase.New(oApp, "Sys_MsgTask")

		TableText = "短信发送任务"

		With Fields
			Dim fld As TField
			' MsgTaskID alone is the primary key. New records get it from
			' GenerateValuesForNewRecord, not from the database.
			fld = .AddNumericField("MsgTaskID", "MsgTaskID", MyNumericDataType.Int, 0, 0)
			fld.IsPrimaryKey = True

			fld = .AddNumericField("MsgTemplateID", "MsgTemplateID", MyNumericDataType.Int, 0, 0)
			' Every task must reference a template, so MsgTemplateID may not be null.
			fld.IsAllowNull = False

			fld = .AddTextField("MsgContent", "MsgContent", 200)
			fld = .AddNumericField("SendTimeType", "SendTimeType", MyNumericDataType.TinyInt, 0, 0)
			fld = .AddDateTimeField("SendTime", "SendTime", False)
		End With

	End Sub

	Protected Overrides Function OnNewRecord() As TRecordBase
		Return New CMsgTaskRecord(Me)
	End Function

	Public Overrides Function NewTable() As TTableBase
		Return New CMsgTaskTbl(App)
	End Function

	Public Overrides Function GetRecycleFieldList() As String
		' The base list is extended after a leading comma, so these names become further
		' comma-separated entries.
		Return MyBase.GetRecycleFieldList() + ",MsgTaskID,MsgTemplateID,SendTime,SendTimeType"
	End Function

	Public Class CMsgTaskRecord
		Inherits TVIPCardRecord

		Public MsgTaskID As Integer = 0
		Public MsgTemplateID As Integer = 0
		Public MsgContent As String = ""

		''' <summary>
		''' Held as Byte to match the TinyInt column, so values range from 0 to 255.
		''' </summary>
		Public SendTimeType As Byte = 0
		Public SendTime As Date = CFormat.ZeroDate()

		Public Sub New(ByVal oTable As TTableBase)
			MyBase.New(CType(oTable, TVIPCardTable))
		End Sub

		''' <summary>
		''' Synchronize this record class with fields in the table
		''' </summary>
		''' <param name="bRecordToField">Is read from record object and write to field object?
		''' </param>
		''' <remarks>
		''' bRecordToField = true, record --> field
		''' bRecordToField = false, field --> record.
		''' </remarks>
		Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)

			MyBase.SyncWithFields(bRecordToField)
			With Table.Fields
				If bRecordToField Then
					.Item("MsgTaskID").Value = MsgTaskID
					.Item("MsgTemplateID").Value = MsgTemplateID
					.Item("MsgContent").Value = MsgContent
					.Item("SendTimeType").Value = SendTimeType
					.Item("SendTime").Value = SendTime
				Else
					MsgTaskID = CType(.Item("MsgTaskID").Value, Integer)
					MsgTemplateID = CType(.Item("MsgTemplateID").Value, Integer)
					MsgContent = CType(.Item("MsgContent").Value, String)
					SendTimeType = CType(.Item("SendTimeType").Value, Byte)
					SendTime = CType(.Item("SendTime").Value, Date)
				End If
			End With
		End Sub

		' Override the OnBeforeDelete
		Protected Overrides Function OnBeforeDelete() As Boolean
			'   Decide if we can delete this record
			'   Return True if it's OK to delete this record
			'   Return False if do not allow delete this record

			Return MyBase.OnBeforeDelete()
		End Function

		Public Overrides Sub GenerateValuesForNewRecord()
			MyBase.GenerateValuesForNewRecord()

			' Zero, the field default, marks an unassigned ID, and a positive ID set by the caller
			' is kept. Example: a highest stored MsgTaskID of 41 gives 42. CInt throws
			' OverflowException if the sum exceeds Integer.MaxValue.
			If MsgTaskID < 1 Then
				MsgTaskID = CInt(Table.GetMaxID("MsgTaskID") + 1L)
			End If
		End Sub

		Public Overrides Sub GenerateValuesForModify()
			MyBase.GenerateValuesForModify()

		End Sub


	End Class


End Class
End Namespace

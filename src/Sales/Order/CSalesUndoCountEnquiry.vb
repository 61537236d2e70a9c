' Counts order header rows for the current RegisterID that have DeleteFlag above zero, narrowed by
' the user's filter. The whole count(*) statement is assembled from this class's own segment
' methods. GetRecordCount runs the query once and caches the number, with -1 meaning not yet
' fetched.
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales.Order
	Public Class CSalesUndoCountEnquiry
		Inherits TSepcialSqlEnquiry

		Private m_RecordCount As Integer
		Public Function GetRecordCount() As Integer
			' -1 is set by the constructor. After the first call the cached value is returned, so
			' later filter changes have no effect on it.
			If m_RecordCount < 0 Then
				Dim oDataTable As DataTable
				oDataTable = GetDataTable()
				If oDataTable.Rows.Count > 0 Then
					' The first column of the first row is the RecordCount alias from
					' OnGetSelectedFieldList.
					m_RecordCount = CInt(oDataTable.Rows(0).Item(0))
				Else
					m_RecordCount = 0
				End If
			End If
			Return m_RecordCount
		End Function

		Public Sub New(ByVal oUndoTbl As CSalesOrderHeaderTbl)
			MyBase.New(oUndoTbl, New CCountFormatTbl(oUndoTbl.App))
			m_RecordCount = -1
		End Sub
		Public ReadOnly Property App() As TCommonApplicationLib
			Get
				Return CType(MainTable.App, TCommonApplicationLib)
			End Get
		End Property
		Protected Overrides Function OnGetConnectSegment() As String
			MainTable.TableAlias = "a"
			' The FROM keyword is included here because OnGetSelectAllSql joins the segments
			' directly, without adding keywords.
			Dim sFrom As String = " from " & MainTable.TableName & " a "
			Return sFrom
		End Function
		Protected Overrides Function OnGetGroupBySegment() As String
			Return ""
		End Function

		Protected Overrides Function OnGetOrderBySegment() As String
			Return ""
		End Function
		Protected Overrides Function OnGetSelectAllSql() As String
			Dim sSelect As String
			' The empty GROUP BY and ORDER BY segments leave only blank lines in the statement.
			sSelect = OnGetSelectedFieldList() + vbCrLf + _
					OnGetConnectSegment() + vbCrLf + _
					OnGetWhereSegment() + vbCrLf + _
					OnGetGroupBySegment() + vbCrLf + _
					OnGetOrderBySegment()
			Return sSelect
		End Function
		Protected Overrides Function OnGetSelectedFieldList() As String
			MainTable.TableAlias = "a"
			Dim sSelect As String = "select count(*) as RecordCount"
			Return sSelect
		End Function
		Protected Overrides Function OnGetWhereSegment() As String
			MainTable.TableAlias = "a"
			' The DeleteFlag condition is always applied, whatever UserFilterWhere contains.
			Dim sWhere As String = "a.RegisterID=" & App.RegisterID & _
					" and a.DeleteFlag>0"
			Return TTableBase.ValidatedWhere(MainTable.MergeWhere_And(sWhere, UserFilterWhere))
		End Function
	End Class
End Namespace

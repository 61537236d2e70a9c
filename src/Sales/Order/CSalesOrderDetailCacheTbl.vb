' Sales order detail table that works on the Sales_SalesOrderDetailCache table. It is tied to one
' header record and creates ordinary detail records.
Imports lbDataAccessHelper
Imports VIPCardLibrary.Enums

Namespace Sales.Order

Public Class CSalesOrderDetailCacheTbl
    Inherits CSalesOrderDetailTbl

	Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oSalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
		MyBase.New(oApp, "Sales_SalesOrderDetailCache", oSalesOrderHeaderRecord)
    End Sub

	Protected Overrides Function OnNewRecord() As lbnDataAccess.TRecordBase
		Return New CSalesOrderDetailTbl.CSalesOrderDetailRecord(Me)
	End Function

    Public Overrides Function NewTable() As lbnDataAccess.TTableBase
        Return New CSalesOrderDetailCacheTbl(App, SalesOrderHeaderRecord)
    End Function

    ''' <summary>
    ''' Deletes only this register's rows for the header's order, e.g. RegisterID 3 and OrderID 120
    ''' give "where RegisterID=3 and OrderID=120".
    ''' </summary>
    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Return oApp.DB.DeleteHead() + TableName + " where RegisterID=" + CStr(RegisterID) + " and OrderID=" + CStr(SalesOrderHeaderRecord.OrderID)
    End Function

End Class

End Namespace

' Presents sales order headers from a hand-created cache table, showing only card, member, note,
' operator and date columns, with the note column relabelled. Records, cloned tables and the child
' detail table are all cache-specific types, so the headers here pair with cache details.
Imports System.Windows.Forms
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnDataAccess.lbcDataAccess
Imports VIPCardLibrary.Enums

Namespace Sales.Order

    Public Class CSalesOrderHeaderCacheTbl

        Inherits CSalesOrderHeaderTbl

        Public Sub New(ByVal oApp As TCommonApplicationLib, Optional ByVal eOrderType As lbeSalesOrderType = lbeSalesOrderType.销售单)

            '表名用CacheTbl ，因为表名为手工创建，不会自动带有货仓限制
            MyBase.New(oApp, "Sales_SalesOrderHeaderCache", False, eOrderType)
            ' Hide every inherited column first, so that only the fields re-enabled below appear
            ' in the grid.
            For i As Integer = 0 To Fields.UBound
                Fields.Item(i).ShowInGrid = False
            Next

            '缓存表与正常表最大差别是多显示CardNo,MemberName等字段
            Fields.Item("CardNo").ShowInGrid = True
            Fields.Item("MemberName").ShowInGrid = True
            Fields.Item("OrderNote").ShowInGrid = True
            Fields.Item("OpUserID").ShowInGrid = True
            Fields.Item("OrderDate").ShowInGrid = True
            Fields.Item("OrderNote").Text = "挂单原因"

            ' Gives the table a current record in the new state from construction onward.
            m_CurRecord = NewRecord(lbeRecordState.rsNew)
        End Sub

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CSalesOrderHeaderRecord(Me)
        End Function

        Public Overrides Function NewTable() As TTableBase
            ' Passes the current OrderType, so a copy keeps the same order type.
            Return New CSalesOrderHeaderCacheTbl(App, OrderType)
        End Function

        Public Overrides ReadOnly Property OrderDetailTbl As CSalesOrderDetailTbl
            Get
                ' Created once, on first access, and bound to whichever header record is current
                ' at that moment.
                If m_OrderDetailTbl Is Nothing Then
                    m_OrderDetailTbl = New CSalesOrderDetailCacheTbl(App, CType(CurRecord, CSalesOrderHeaderRecord))
                    OnAddChildTable(m_OrderDetailTbl)
                End If

                Return m_OrderDetailTbl
            End Get
        End Property

    End Class


End Namespace

Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Sales.Order

Namespace Summary
    ''' <summary>
    ''' 单据汇总：按订单类型合计销售单头的数量、金额和各种支付方式，供交班和汇总报表使用。The caller
    ''' narrows it with UserFilterWhere (period, operator, shop) on alias "a"; the child results
    ''' reuse the same condition through GetWhereSegment.
    ''' </summary>
    Public Class CSummaryEnquiry
        Inherits TSepcialSqlEnquiry

        Public Enum lbeGroupByOption
            None = 0
        End Enum
        Private m_GroupByOption As lbeGroupByOption = lbeGroupByOption.None

        ''' <summary>
        ''' The order table also describes the result columns, which carry its field names.
        ''' </summary>
        Public Sub New(ByVal oOrderTbl As CSalesOrderHeaderTbl, ByVal eGroupBy As lbeGroupByOption)
            MyBase.New(oOrderTbl, oOrderTbl)
            oOrderTbl.TableAlias = "a"
            m_GroupByOption = eGroupBy
        End Sub

        ''' <summary>
        ''' Runs the query now, so each call sees the orders as they are at that moment.
        ''' </summary>
        Public Function GetSalesOrderHeaderDatas() As TSalesOrderHeaderDatas
            Return New TSalesOrderHeaderDatas(GetDataTable())
        End Function

        Protected Overrides Function OnGetSelectAllSql() As String
            Return OnGetSelectedFieldList() & vbCrLf & " " & OnGetConnectSegment() & vbCrLf & " " & OnGetWhereSegment() & vbCrLf & " " & OnGetGroupBySegment() & vbCrLf & " " & OnGetOrderBySegment()
        End Function

        Protected Overrides Function OnGetSelectedFieldList() As String
            MainTable.TableAlias = "a"
            Return "select a.OrderType,sum(a.TotalQtyOrdered) as TotalQtyOrdered,sum(a.TotalAmountDiscount) as TotalAmountDiscount" &
                ",sum(a.Payment_Cash) as Payment_Cash,sum(a.Payment_BankCard) as Payment_BankCard" &
                ",sum(a.Payment_ReplaceMoney) as Payment_ReplaceMoney,sum(a.Payment_Other) as Payment_Other"
        End Function

        Protected Overrides Function OnGetConnectSegment() As String
            MainTable.TableAlias = "a"
            Return " from " & MainTable.TableName & " a"
        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            MainTable.TableAlias = "a"
            Return TTableBase.ValidatedWhere(MainTable.MergeWhere_And(MainTable.GetWhereSegment_SelectAll(), UserFilterWhere))
        End Function

        Protected Overrides Function OnGetGroupBySegment() As String
            Return "group by a.OrderType"
        End Function

        Protected Overrides Function OnGetOrderBySegment() As String
            Return "order by a.OrderType"
        End Function
    End Class
End Namespace

Namespace Summary
    ''' <summary>
    ''' Totals of the order headers of one order type (one row of CSummaryEnquiry).
    ''' </summary>
    Public Class TSalesOrderHeaderData
        Public OrderType As Integer = 0
        Public TotalQtyOrdered As Double = 0
        Public TotalAmountDiscount As Double = 0
        Public Payment_Cash As Double = 0
        Public Payment_BankCard As Double = 0
        Public Payment_ReplaceMoney As Double = 0
        Public Payment_Other As Double = 0

        Public Sub New(ByVal oDataRow As DataRow)
            OrderType = CInt(NZN(oDataRow("OrderType")))
            TotalQtyOrdered = NZN(oDataRow("TotalQtyOrdered"))
            TotalAmountDiscount = NZN(oDataRow("TotalAmountDiscount"))
            Payment_Cash = NZN(oDataRow("Payment_Cash"))
            Payment_BankCard = NZN(oDataRow("Payment_BankCard"))
            Payment_ReplaceMoney = NZN(oDataRow("Payment_ReplaceMoney"))
            Payment_Other = NZN(oDataRow("Payment_Other"))
        End Sub
    End Class

    ''' <summary>
    ''' The order totals of a period keyed by order type (lbeSalesOrderType value), in type order.
    ''' </summary>
    Public Class TSalesOrderHeaderDatas
        Inherits SortedList(Of Integer, TSalesOrderHeaderData)

        Public Sub New(ByVal oDataTable As DataTable)
            For Each oDataRow As DataRow In oDataTable.Rows
                Dim oData As New TSalesOrderHeaderData(oDataRow)
                Me(oData.OrderType) = oData
            Next
        End Sub

        Public ReadOnly Property UBound() As Integer
            Get
                Return Count - 1
            End Get
        End Property

        ''' <summary>
        ''' Adds one value of every order type, e.g. Sum(Function(o) o.Payment_Cash).
        ''' </summary>
        Public Function Sum(ByVal oValue As Func(Of TSalesOrderHeaderData, Double)) As Double
            Dim dResult As Double = 0
            For Each oData As TSalesOrderHeaderData In Values
                dResult += oValue(oData)
            Next
            Return dResult
        End Function
    End Class
End Namespace

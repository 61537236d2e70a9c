Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Enums

Namespace Summary.Cash
    ''' <summary>
    ''' A total over the summary's order types. The drill-down lists the parent's orders narrowed
    ''' by the condition that picks the orders the total is taken from.
    ''' </summary>
    Public MustInherit Class TOrderTotalResultBase
        Inherits TChildResultBase
        ''' <summary>
        ''' SQL condition on alias "a" that picks the orders this total is taken from; it is reused
        ''' only when the drill-down is built.
        ''' </summary>
        Private m_ChildWhere As String

        ''' <summary>
        ''' dResult is the finished total, worked out by the derived class from the summary rows
        ''' before this runs; sChildWhere must use alias "a", as the parent enquiry does.
        ''' </summary>
        Protected Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal dResult As Double, ByVal sChildWhere As String)
            MyBase.New(oParentEnquiry, dResult)
            m_ChildWhere = sChildWhere
        End Sub

        Public Overrides Function GetChildEnquiry() As IEnquiryNavigate
            ' A new order header table and enquiry are built on each call, so every drill-down
            ' starts from its own table state.
            Dim oEnquiry As New CSalesOrderHeaderEnquiry(New CSalesOrderHeaderTbl(App, False, lbeSalesOrderType.Unknown))
            ' The parent's whole where segment is joined with "and" to the child condition, so the
            ' list keeps the parent's period, operator and shop filter; the parentheses keep any
            ' "or" inside the child condition from widening the parent's filter.
            oEnquiry.UserFilterWhere = ParentEnquiry.GetWhereSegment & " and (" & m_ChildWhere & ")"
            Return oEnquiry
        End Function
    End Class

    ''' <summary>
    ''' 销售总额：售卡、充值、续充、充次和普通销售的折后金额之和（与各分项结果同一口径，退货不计入）。
    ''' </summary>
    Public Class TSalesTotalAmountResult
        Inherits TOrderTotalResultBase
        ''' <summary>
        ''' One list feeds both pSum and the "in" condition, so the total and its drill-down always
        ''' cover the same order types.
        ''' </summary>
        Private Shared ReadOnly s_OrderTypes() As lbeSalesOrderType = {lbeSalesOrderType.SalesCard, lbeSalesOrderType.CheckIn,
            lbeSalesOrderType.ChargeUp, lbeSalesOrderType.ChargeCount, lbeSalesOrderType.PosSales}

        Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            ' pSum is Shared because an instance member cannot be called inside the MyBase.New
            ' arguments; each type is written as its integer value, e.g. values 1 and 3 would give
            ' "a.OrderType in (1,3)".
            MyBase.New(oParentEnquiry, pSum(oSalesOrderHeaderDatas), "a.OrderType in (" & String.Join(",", Array.ConvertAll(s_OrderTypes, Function(e) CStr(CInt(e)))) & ")")
        End Sub

        ''' <summary>
        ''' Types absent from the summary add nothing, e.g. SalesCard 100 and PosSales 50 with the
        ''' other three missing give 150; types outside the list are never added.
        ''' </summary>
        Private Shared Function pSum(ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas) As Double
            Dim dResult As Double = 0
            For Each eType As lbeSalesOrderType In s_OrderTypes
                ' The summary is keyed by Integer, so each enum value is looked up by its integer
                ' value.
                If oSalesOrderHeaderDatas.ContainsKey(eType) Then dResult += oSalesOrderHeaderDatas.Item(eType).TotalAmountDiscount
            Next
            Return dResult
        End Function

        ''' <summary>
        ''' GetName returns a fixed identifier and GetText the Chinese display caption; each result
        ''' class below pairs them the same way.
        ''' </summary>
        Public Overrides Function GetName() As String
            Return "SalesTotalAmount"
        End Function

        Public Overrides Function GetText() As String
            Return "销售总额"
        End Function
    End Class

    ''' <summary>
    ''' 现金收入合计：所有单据的现金支付之和。
    ''' </summary>
    Public Class TSalesCashTotalResult
        Inherits TOrderTotalResultBase

        Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            ' Unlike the sales total, this sums the cash column of every order type in the
            ' summary; the "<>0" condition lists just the orders whose cash can change that sum.
            MyBase.New(oParentEnquiry, oSalesOrderHeaderDatas.Sum(Function(o) o.Payment_Cash), "a.Payment_Cash<>0")
        End Sub

        Public Overrides Function GetName() As String
            Return "SalesTotalCash"
        End Function

        Public Overrides Function GetText() As String
            Return "现金收入合计"
        End Function
    End Class

    ''' <summary>
    ''' 银行卡收入：所有单据的银行卡支付之和。
    ''' </summary>
    Public Class TBankIncomeResult
        Inherits TOrderTotalResultBase

        Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            ' Same pattern as the cash total, over the bank card payment column.
            MyBase.New(oParentEnquiry, oSalesOrderHeaderDatas.Sum(Function(o) o.Payment_BankCard), "a.Payment_BankCard<>0")
        End Sub

        Public Overrides Function GetName() As String
            Return "BankIncome"
        End Function

        Public Overrides Function GetText() As String
            Return "银行卡收入"
        End Function
    End Class

    ''' <summary>
    ''' 代金券收入：所有单据的代金券支付之和。
    ''' </summary>
    Public Class TReplaceMoneyIncomeResult
        Inherits TOrderTotalResultBase

        Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            MyBase.New(oParentEnquiry, oSalesOrderHeaderDatas.Sum(Function(o) o.Payment_ReplaceMoney), "a.Payment_ReplaceMoney<>0")
        End Sub

        Public Overrides Function GetName() As String
            Return "ReplaceMoneyIncome"
        End Function

        Public Overrides Function GetText() As String
            Return "代金券收入"
        End Function
    End Class

    ''' <summary>
    ''' 其他收入：所有单据的其他方式支付之和。
    ''' </summary>
    Public Class TOtherIncomeResult
        Inherits TOrderTotalResultBase

        Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            MyBase.New(oParentEnquiry, oSalesOrderHeaderDatas.Sum(Function(o) o.Payment_Other), "a.Payment_Other<>0")
        End Sub

        Public Overrides Function GetName() As String
            Return "OtherIncome"
        End Function

        Public Overrides Function GetText() As String
            Return "其他收入"
        End Function
    End Class
End Namespace

' Declares the message-word contracts. Each interface inherits IGetKeyWordFuncPtr, which maps a
' key word string to a parameterless function returning a string. The shop, member, worker, sales
' order header and summary interfaces expose their values through getters. Nearly all of these
' getters return String, so values reach the caller as text.
Imports VIPCardLibrary.Enums
Public Delegate Function MsgKeyWordGetDelegate() As String

Public Interface IGetKeyWordFuncPtr
    ''' <summary>
    ''' Returns the getter for a key word rather than its value. The caller decides when to invoke
    ''' it, and the value is read at that moment.
    ''' </summary>
    Function GetKeyWordFuncPtr(ByVal sKeyWord As String) As MsgKeyWordGetDelegate
End Interface

Public Interface IMsgShop
    Inherits IGetKeyWordFuncPtr
    Function GetShopName() As String
    Function GetShopAddress() As String
    Function GetShopPhoneNo() As String
    Function GetLtdName() As String
End Interface

Public Interface IMsgMember
    Inherits IGetKeyWordFuncPtr
    Function GetMemberName() As String
    Function GetSex() As String
    Function GetCardNo() As String
    Function GetRCardNo() As String
    Function GetCut_Off_Date() As String
    Function GetStoredValueAmount() As String
    Function GetStoredScoreQty() As String
    Function GetPhoneNo() As String
    Function GetPassword() As String
    Function GetPhoneValidCode() As String
    Function GetRemainProdCount() As String
    Function GetMemberGrade() As String
    Function GetSubCardNo() As String
    Function GetRSubCardNo() As String

End Interface

Public Interface IMsgWorker
    Inherits IGetKeyWordFuncPtr
    Function GetWorkerName() As String
    Function GetWorkerNo() As String
End Interface

Public Interface IMsgSalesOrderHeader
    Inherits IGetKeyWordFuncPtr

    Function GetProductName() As String
    Function GetTotalAmountDiscount() As String
    Function GetTotalAmount() As String
    ''' <summary>
    ''' The only getter here that takes a parameter: the lbePaymentType argument selects which
    ''' payment is returned.
    ''' </summary>
    Function GetPayment(ByVal e As lbePaymentType) As String
    Function GetStoredScoreQty() As String
    Function GetStoredValQty() As String
    Function GetOrderDate() As String
    Function GetOrderTime() As String
    Function GetOrderNumber() As String
    Function GetMentionMoney() As String
    Function GetQtyOrdered() As String

    Function GetOrderNote() As String

End Interface

Public Interface IMsgSummary
    Inherits IGetKeyWordFuncPtr
    ''' <summary>
    ''' GetShopID returns Integer, the one getter in these interfaces that does not return a String.
    ''' </summary>
    Function GetShopID() As Integer
    Function GetCurDate() As String
    Function 昨日新增会员数量() As String
    Function 昨日销售总金额() As String
    Function 昨日充次总金额() As String
    Function 昨日充值总金额() As String
    Function 昨日售卡总金额() As String
    Function 昨日兑现总金额() As String
    Function 昨日计次消费总金额() As String
    Function 昨日退货总金额() As String
    Function 昨日区间现金收入总数() As String
    Function 昨日区间储值收入总数() As String
    Function 昨日区间其它收入总数() As String
    Function 昨日区间代金券收入总数() As String
    Function 昨日区间银行卡收入总数() As String
    Function 昨日储值增加总数量() As String
    Function 昨日销售总数量() As String
    Function 昨日计次消费总数量() As String
    Function 昨日退货总数量() As String

End Interface

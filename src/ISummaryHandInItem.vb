''' <summary>
''' Describes a summary source bounded by shop ID, start time, end time and user ID, read through
''' the four getters. Every other member takes no arguments and returns one figure as a
''' Summary.TChildResultBase. Callers therefore read each figure through that shared type.
''' </summary>
Public Interface ISummaryHandInItem
    Function GetShopID() As Integer
    Function GetStartTime() As DateTime
    Function GetEndTime() As DateTime
    Function GetUserID() As Integer

    ''' <summary>
    ''' The I_ members fall into blocks separated by blank lines, and all share the same signature.
    ''' Adding a figure means adding one more parameterless TChildResultBase function.
    ''' </summary>
    Function I_SalesTotalCash() As Summary.TChildResultBase
    Function I_SalesNormalCash() As Summary.TChildResultBase
    Function I_StoredValCash() As Summary.TChildResultBase
    Function I_StoredCountCash() As Summary.TChildResultBase
    Function I_SalesCardCash() As Summary.TChildResultBase
    Function I_MbrRejectedCash() As Summary.TChildResultBase
    Function I_MbrExchangedCash() As Summary.TChildResultBase

    Function I_NewMemberCount() As Summary.TChildResultBase
    Function I_CountConsumedCt() As Summary.TChildResultBase
    Function I_StoredValAdded() As Summary.TChildResultBase
    Function I_GiftExchangedCount() As Summary.TChildResultBase
    Function I_StoredScoreAdded() As Summary.TChildResultBase
    Function I_StoredScoreDeducted() As Summary.TChildResultBase
    Function I_StoredValDeducted() As Summary.TChildResultBase

    Function I_BankIncome() As Summary.TChildResultBase
    Function I_ReplaceMoneyIncome() As Summary.TChildResultBase
    Function I_OtherIncome() As Summary.TChildResultBase


    Function I_DeletedOrderCount() As Summary.TChildResultBase
End Interface

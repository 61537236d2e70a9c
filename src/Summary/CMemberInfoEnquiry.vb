Namespace Summary
    ''' <summary>
    ''' 会员资料查询（储值、积分、消费）：the member balance enquiry of Sales, under the name the
    ''' hand-in record declares.
    ''' </summary>
    Public Class CMemberInfoEnquiry
        Inherits Sales.CMemberDataEnquiry

        Public Sub New(ByVal oMemberTbl As Sales.CMemberTbl)
            MyBase.New(oMemberTbl)
        End Sub
    End Class
End Namespace

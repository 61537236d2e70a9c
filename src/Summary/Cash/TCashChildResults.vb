' Each class turns one or two sales order types into a cash figure for the summary report, and
' into a drill-down enquiry over the matching order headers. The constructor starts the result at
' 0 through the base class. It then adds TotalAmountDiscount from the header data entry for its
' order type and skips any type that has no entry. GetChildEnquiry reuses the parent enquiry's
' where segment and appends an a.OrderType condition, while GetName and GetText supply the key and
' the display label.
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Enums
Namespace Summary.Cash
    Public Class TSalesCardAmountResult
        Inherits TChildResultBase

        Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
                ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            ' Passing 0 makes m_Result an accumulator; the ContainsKey check leaves it at 0 when
            ' there is no SalesCard entry, instead of reading a missing one.
            MyBase.New(oParentEnquiry, 0)
            If oSalesOrderHeaderDatas.ContainsKey(lbeSalesOrderType.SalesCard) Then
                m_Result += oSalesOrderHeaderDatas.Item(lbeSalesOrderType.SalesCard).TotalAmountDiscount
            End If
        End Sub 'New

        Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
            Dim oEnq As CSalesOrderHeaderEnquiry
            Dim oTbl As New CSalesOrderHeaderTbl(Me.App, False, lbeSalesOrderType.Unknown)
            oEnq = New CSalesOrderHeaderEnquiry(oTbl)
            ' The enum is concatenated as its numeric value; with a parent segment of a.ShopID=2,
            ' the filter becomes a.ShopID=2 and a.OrderType= followed by that number.
            oEnq.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment & " and a.OrderType=" & lbeSalesOrderType.SalesCard
            GetChildEnquiry = oEnq
        End Function 'GetChildEnquiry

        ''' <summary>
        ''' GetName returns the key string for the figure, and GetText returns the label that is
        ''' shown for it.
        ''' </summary>
        Overrides Function GetName() As String
            GetName = "SalesCardAmount"
        End Function 'GetName

        Overrides Function GetText() As String
            GetText = "售卡收入"
        End Function 'GetText
    End Class 'TSalesCardAmountResult

    Public Class TStoredValAmountResult
        Inherits TChildResultBase

        Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
                ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            MyBase.New(oParentEnquiry, 0)

            ' Two order types feed this figure: with CheckIn at 100 and ChargeUp at 50 the result
            ' is 150, and with only ChargeUp present it is 50.
            If oSalesOrderHeaderDatas.ContainsKey(lbeSalesOrderType.CheckIn) Then
                m_Result += oSalesOrderHeaderDatas.Item(lbeSalesOrderType.CheckIn).TotalAmountDiscount
            End If

            If oSalesOrderHeaderDatas.ContainsKey(lbeSalesOrderType.ChargeUp) Then
                m_Result += oSalesOrderHeaderDatas.Item(lbeSalesOrderType.ChargeUp).TotalAmountDiscount
            End If

        End Sub 'New

        Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
            Dim oEnq As CSalesOrderHeaderEnquiry
            ' Reads the application from the parent enquiry's main table, which is the same object
            ' the base App property returns.
            Dim oTbl As New CSalesOrderHeaderTbl(CType(Me.ParentEnquiry.MainTable.App, TCommonApplicationLib), False, lbeSalesOrderType.Unknown)
            oEnq = New CSalesOrderHeaderEnquiry(oTbl)
            ' The parentheses keep the OR inside a single AND term; without them AND binds first,
            ' and ChargeUp rows would match regardless of the parent filter.
            oEnq.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment & " and (a.OrderType=" & lbeSalesOrderType.CheckIn _
                                        & " or a.OrderType=" & lbeSalesOrderType.ChargeUp & ")"
            GetChildEnquiry = oEnq
        End Function 'GetChildEnquiry

        Overrides Function GetName() As String
            GetName = "StoredValAmount"
        End Function 'GetName

        Overrides Function GetText() As String
            GetText = "充值收入"
        End Function 'GetText
    End Class 'TStoredValAmountResult

    Public Class TStoredCountAmountResult
        Inherits TChildResultBase

        Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
                ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            MyBase.New(oParentEnquiry, 0)
            ' Only ChargeCount orders count toward this figure; when that entry is absent the
            ' figure stays 0.
            If oSalesOrderHeaderDatas.ContainsKey(lbeSalesOrderType.ChargeCount) Then
                m_Result += oSalesOrderHeaderDatas.Item(lbeSalesOrderType.ChargeCount).TotalAmountDiscount
            End If
        End Sub 'New

        Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
            Dim oEnq As CSalesOrderHeaderEnquiry
            ' Each call builds a new table and a new enquiry, so each drill-down gets its own
            ' object.
            Dim oTbl As New CSalesOrderHeaderTbl(Me.App, False, lbeSalesOrderType.Unknown)
            oEnq = New CSalesOrderHeaderEnquiry(oTbl)
            oEnq.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment & " and a.OrderType=" & lbeSalesOrderType.ChargeCount
            GetChildEnquiry = oEnq
        End Function 'GetChildEnquiry

        Overrides Function GetName() As String
            GetName = "StoredCountAmount"
        End Function 'GetName

        Overrides Function GetText() As String
            GetText = "充次收入"
        End Function 'GetText
    End Class 'TStoredCountAmountResult

    Public Class TSalesNormalAmountResult
        Inherits TChildResultBase

        Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
                ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            MyBase.New(oParentEnquiry, 0)
            ' Only PosSales orders feed this total, so the other order types handled in this file
            ' are not counted here.
            If oSalesOrderHeaderDatas.ContainsKey(lbeSalesOrderType.PosSales) Then
                m_Result += oSalesOrderHeaderDatas.Item(lbeSalesOrderType.PosSales).TotalAmountDiscount
            End If
        End Sub 'New

        Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
            Dim oEnq As CSalesOrderHeaderEnquiry
            Dim oTbl As New CSalesOrderHeaderTbl(Me.App, False, lbeSalesOrderType.Unknown)
            oEnq = New CSalesOrderHeaderEnquiry(oTbl)
            oEnq.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment & " and a.OrderType=" & lbeSalesOrderType.PosSales
            GetChildEnquiry = oEnq
        End Function 'GetChildEnquiry

        Overrides Function GetName() As String
            GetName = "SalesNormalAmount"
        End Function 'GetName

        Overrides Function GetText() As String
            GetText = "普通销售收入"
        End Function 'GetText
    End Class 'TSalesNormalAmountResult

    Public Class TMbrRejectedAmountResult
        Inherits TChildResultBase

        Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
                ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            MyBase.New(oParentEnquiry, 0)
            ' The MbrRejected total is added as stored, with no sign change, so any sign comes
            ' from the header data.
            If oSalesOrderHeaderDatas.ContainsKey(lbeSalesOrderType.MbrRejected) Then
                m_Result += oSalesOrderHeaderDatas.Item(lbeSalesOrderType.MbrRejected).TotalAmountDiscount
            End If
        End Sub 'New

        Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
            Dim oEnq As CSalesOrderHeaderEnquiry
            Dim oTbl As New CSalesOrderHeaderTbl(Me.App, False, lbeSalesOrderType.Unknown)
            oEnq = New CSalesOrderHeaderEnquiry(oTbl)
            ' Restricted to MbrRejected orders, matching the entry the constructor sums.
            oEnq.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment & " and a.OrderType=" & lbeSalesOrderType.MbrRejected
            GetChildEnquiry = oEnq
        End Function 'GetChildEnquiry

        Overrides Function GetName() As String
            GetName = "MbrRejectedAmount"
        End Function 'GetName

        Overrides Function GetText() As String
            GetText = "销售退货支出"
        End Function 'GetText
    End Class 'TMbrRejectedAmountResult

End Namespace

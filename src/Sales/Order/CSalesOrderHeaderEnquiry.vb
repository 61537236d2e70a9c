' Extends the header enquiry with member details. The constructor adds member columns to the
' header table, rebuilds the enquiry column list with member and payment fields, and fixes the
' alias to "a". The connect override inner-joins the member table as b, so only orders whose
' MemberID matches a member row in the same register are returned. The where override adds the
' register and not-deleted defaults only when the user filter does not already name those columns.
' Unlike the base class, it adds no order-type condition.
Option Compare Text
Option Strict Off
Option Explicit On

Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales.Order
    Public Class CSalesOrderHeaderEnquiry
        Inherits CSalesOrderHeaderEnqBase

#Region "Define Variable"

#End Region

#Region "Define Property"
#End Region

#Region "Init"
        Public Sub New(ByVal oSalesOrderHeaderTbl As CSalesOrderHeaderTbl)
            MyBase.New(oSalesOrderHeaderTbl)

            ' This discards the list the base constructor built, so the full set below replaces it
            ' instead of being appended to it.
            Me.EnquiryFields.Clear() '修改不查询的字段

            ' These four member columns are added to the header table's own field collection
            ' first, because EnquiryFields below looks them up there by name.
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderType", "MemberID", "MemberID", MyDataCategory.StringType, lbeFieldCategory.FactField)
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderType", "CardNo", "会员卡号", MyDataCategory.StringType, lbeFieldCategory.FactField)
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderType", "MemberName", "会员姓名", MyDataCategory.StringType, lbeFieldCategory.FactField)
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderType", "MobilePhoneNo", "手机号码", MyDataCategory.StringType, lbeFieldCategory.FactField)

            With oSalesOrderHeaderTbl.Fields
                EnquiryFields.Add(.Item("RegisterID"))
                EnquiryFields.Add(.Item("OrderID"))
                EnquiryFields.Add(.Item("OrderNumber"))
                EnquiryFields.Add(.Item("OrderType"))
                EnquiryFields.Add(.Item("MemberID"))
                .Item("MemberID").ShowInGrid = False
                EnquiryFields.Add(.Item("CardNo"))
                EnquiryFields.Add(.Item("MemberName"))
                EnquiryFields.Add(.Item("MobilePhoneNo"))
                EnquiryFields.Add(.Item("TotalAmountDiscount"))
                EnquiryFields.Add(.Item("StoredValueAmount"))
                EnquiryFields.Add(.Item("StoredScoreQty"))
                EnquiryFields.Add(.Item("Payment_StoredVal"))
                EnquiryFields.Add(.Item("Payment_Cash"))
                EnquiryFields.Add(.Item("Payment_BankCard"))
                EnquiryFields.Add(.Item("Payment_ReplaceMoney"))
                EnquiryFields.Add(.Item("Payment_Other"))
                EnquiryFields.Add(.Item("OrderDate"))
                EnquiryFields.Add(.Item("ShopID"))
                .Item("ShopID").ShowInGrid = True
                EnquiryFields.Add(.Item("OpUserID"))
                EnquiryFields.Add(.Item("OrderNote"))
            End With

            ' The alias is set here as well as in the where override, so the connect text's "a."
            ' join keys match the main table.
            oSalesOrderHeaderTbl.TableAlias = "a" '修改为容易理解的名称.
        End Sub
#End Region

#Region "SelectAll SQL Command"
        Protected Overrides Function OnGetConnectSegment() As String
            Dim strSQL As String

            strSQL = MainTable.TableName & " " & MainTable.TableAlias & " inner join " & _
                    TblNmMgr.gSales_Member & " b on a.RegisterID=b.RegisterID and a.MemberID=b.MemberID"
            Return strSQL
        End Function
        Protected Overrides Function OnGetWhereSegment() As String
            Dim strSQL As String

            MainTable.TableAlias = "a"
            strSQL = ""
            ' Option Compare Text makes InStr ignore case, so "A.REGISTERID=7" in the user filter
            ' also suppresses this default. An empty or Nothing filter gives 0, so both defaults
            ' are added. For example, the filter "a.DeleteFlag=1" with register 5 gives
            ' "a.RegisterID=5" merged with that filter, which lists deleted orders.
            If InStr(UserFilterWhere, "a.RegisterID") < 1 Then
                strSQL = "a.RegisterID=" & App.RegisterID
            End If
            If InStr(UserFilterWhere, "a.DeleteFlag") < 1 Then
                strSQL = MergeWhere_And(strSQL, "a.DeleteFlag=0")
            End If

            Return MainTable.MergeWhere_And(strSQL, UserFilterWhere)
        End Function
#End Region

#Region "Public Function"
        Public ReadOnly Property App() As TCommonApplicationLib
            Get
                Return MainTable.App
            End Get
        End Property
#End Region
    End Class
End Namespace

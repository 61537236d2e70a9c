' Lists sold product lines by reshaping the header table's fields into a four-table view: header
' a, member b, detail c and product d. The constructor first drops member columns that may already
' be on the table. It then inserts member, detail and product columns after OrderID and rebuilds
' EnquiryFields from them, hiding MemberID and ProductID and formatting the discounted unit price.
' The connect override returns fixed table names rather than going through TblNmMgr. Each override
' sets the alias to "a" before its text is used.
Option Strict Off
Option Explicit On

Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales.Order
    Public Class CSalesProductEnquiry : Inherits TMultiTblEnquiry

        Public Sub New(ByVal oSalesOrderHeaderTbl As CSalesOrderHeaderTbl)
            MyBase.New(oSalesOrderHeaderTbl)

            '如果需要删除多表查询时，相同的字段，必须在此删除，不然运行会出错！！！
            With oSalesOrderHeaderTbl.Fields
                ' The ContainsKey guards let this run on a header table that another enquiry, such
                ' as CSalesOrderHeaderEnquiry, has already extended, so the inserts below never
                ' meet an existing key.
                If .ContainsKey("CardNo") Then .Remove("CardNo")
                If .ContainsKey("MemberName") Then .Remove("MemberName")
                If .ContainsKey("MemberGradeID") Then .Remove("MemberGradeID")
            End With

            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "CardNo", "卡号", MyDataCategory.StringType, lbeFieldCategory.FactField)
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "MemberName", "会员姓名", MyDataCategory.StringType, lbeFieldCategory.FactField)

            ' Each group carries its own category: FactField for the member columns, DetailField
            ' for the order-line columns and JoinField for the product columns.
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "ProductID", "ProductID", MyDataCategory.StringType, lbeFieldCategory.DetailField)
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "UnitPrice", "单价", MyDataCategory.DecimalType, lbeFieldCategory.DetailField)
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "DiscountFactor", "折扣", MyDataCategory.DecimalType, lbeFieldCategory.DetailField)
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "UnitPriceDiscount", "折后单价", MyDataCategory.DecimalType, lbeFieldCategory.DetailField)
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "QtyOrdered", "数量", MyDataCategory.DecimalType, lbeFieldCategory.DetailField)
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "LineAmountDiscount", "金额", MyDataCategory.DecimalType, lbeFieldCategory.DetailField)

            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "ProductCode", "产品编码", MyDataCategory.StringType, lbeFieldCategory.JoinField)
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "ProductName", "产品名称", MyDataCategory.StringType, lbeFieldCategory.JoinField)
            oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "CategoryID", "产品类别", MyDataCategory.DecimalType, lbeFieldCategory.JoinField)

            With oSalesOrderHeaderTbl.Fields
                EnquiryFields.Clear()
                EnquiryFields.Add(.Item("RegisterID"))
                EnquiryFields.Add(.Item("OrderID"))
                EnquiryFields.Add(.Item("OrderNumber"))
                EnquiryFields.Add(.Item("OrderDate"))
                EnquiryFields.Add(.Item("MemberID"))
                .Item("MemberID").ShowInGrid = False
                EnquiryFields.Add(.Item("CardNo"))
                EnquiryFields.Add(.Item("MemberName"))

                EnquiryFields.Add(.Item("ProductID"))
                .Item("ProductID").ShowInGrid = False
                EnquiryFields.Add(.Item("ProductCode"))
                EnquiryFields.Add(.Item("ProductName"))
                EnquiryFields.Add(.Item("CategoryID"))
                EnquiryFields.Add(.Item("UnitPrice"))
                EnquiryFields.Add(.Item("DiscountFactor"))
                EnquiryFields.Add(.Item("UnitPriceDiscount"))
                ' This gives two fixed decimals, so 12.5 shows as 12.50.
                .Item("UnitPriceDiscount").TextFormat = "0.00"
                EnquiryFields.Add(.Item("QtyOrdered"))
                EnquiryFields.Add(.Item("LineAmountDiscount"))
                EnquiryFields.Add(.Item("ShopID"))
                .Item("ShopID").ShowInGrid = True
                EnquiryFields.Add(.Item("OpUserID"))
            End With
        End Sub

#Region "SelectAll SQL Command"
        Protected Overrides Function OnGetSelectAllSql() As String
            MainTable.TableAlias = "a"
            Return MyBase.OnGetSelectAllSql()
        End Function
        Protected Overrides Function OnGetConnectSegment() As String
            MainTable.TableAlias = "a"
            Dim strSQL As String = ""

            ' Every join is an inner join. Orders with no matching member or no detail lines are
            ' dropped, and so are lines whose product row is absent. Each remaining row is one
            ' order line, so header values repeat on every line of the same order.
            strSQL = "Sales_SalesOrderHeader a  " & vbCrLf & _
               " inner join Sales_Member b on a.RegisterID=b.RegisterID and a.MemberID=b.MemberID" & vbCrLf & _
               " inner join Sales_SalesOrderDetail c on a.RegisterID=c.RegisterID and a.OrderID=c.OrderID" & vbCrLf & _
               " inner join Prod_Product d on c.RegisterID=d.RegisterID and c.ProductID=d.ProductID"
            Return strSQL
        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            Dim strSQL As String

            MainTable.TableAlias = "a"
            ' Unlike the other enquiries, the condition comes from the table's own select-all
            ' builder rather than literal text. The alias is set to "a" just before, so it agrees
            ' with the connect text.
            strSQL = MainTable.GetWhereSegment_SelectAll
            Return MainTable.MergeWhere_And(strSQL, UserFilterWhere)
        End Function

#End Region
    End Class
End Namespace

' Defines two order enquiries over the sales order header table, plus a blank column layout table.
' CSalesRejectedDetailEnquiry reworks the header table's field collection, adding member and
' product columns. It then builds a join through member, detail and product tables that gives one
' row per order detail line. CSalesRejectedHeadEnquiry lists only orders whose discounted total
' still exceeds the rejected amount, newest OrderID first. CSalesTotalFormatTbl declares product,
' shop, year, month, quantity and amount columns but never creates records.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace Sales.Order
	Public Class CSalesRejectedDetailEnquiry
		Inherits TMultiTblEnquiry
		Public Sub New(ByVal oSalesOrderHeaderTbl As CSalesOrderHeaderTbl)
			MyBase.New(oSalesOrderHeaderTbl, lbeEnquiryFieldGetOption.lbePartialSelection)

			With oSalesOrderHeaderTbl.Fields
				' These removals change the caller's table object, not a copy. Clearing the
				' entries first lets the InsertAfter calls below add CardNo and MemberName again
				' when the same table is passed a second time.
				If .ContainsKey("CardNo") Then .Remove("CardNo")
				If .ContainsKey("MemberName") Then .Remove("MemberName")
				If .ContainsKey("MemberGradeID") Then .Remove("MemberGradeID")
			End With

			' The columns the enquiry selects, and their order, come from the EnquiryFields list
			' built below, not from the order of these inserts.
			oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "CardNo", "卡号", MyDataCategory.Text, lbeFieldCategory.lbeSelectOnlyRealField)
			oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "MemberName", "会员姓名", MyDataCategory.Text, lbeFieldCategory.lbeSelectOnlyRealField)
			oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "ProductID", "ProductID", MyDataCategory.Text, lbeFieldCategory.lbeSelectOnlyVirtualField)
			oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "QtyOrdered", "退货数量", MyDataCategory.MoneyData, lbeFieldCategory.lbeSelectOnlyVirtualField)
			oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "LineAmountDiscount", "退货金额", MyDataCategory.MoneyData, lbeFieldCategory.lbeSelectOnlyVirtualField)
			oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "ProductCode", "产品编码", MyDataCategory.Text, lbeFieldCategory.lbeReadOnlyVirtualField)
			oSalesOrderHeaderTbl.Fields.InsertAfter("OrderID", "ProductName", "产品名称", MyDataCategory.Text, lbeFieldCategory.lbeReadOnlyVirtualField)

			With oSalesOrderHeaderTbl.Fields
				' Only the fields added here are selected. Clearing first drops whatever the base
				' constructor put in the list.
				EnquiryFields.Clear()
				EnquiryFields.Add(.Item("RegisterID"))
				EnquiryFields.Add(.Item("OrderID"))
				EnquiryFields.Add(.Item("OrderNumber"))

				EnquiryFields.Add(.Item("MemberID"))
				' MemberID and ProductID stay in the selection for lookups but are hidden from the
				' grid.
				.Item("MemberID").ShowInGrid = False
				EnquiryFields.Add(.Item("CardNo"))
				EnquiryFields.Add(.Item("MemberName"))
				EnquiryFields.Add(.Item("ProductID"))
				.Item("ProductID").ShowInGrid = False
				EnquiryFields.Add(.Item("ProductCode"))
				EnquiryFields.Add(.Item("ProductName"))
				EnquiryFields.Add(.Item("QtyOrdered"))
				EnquiryFields.Add(.Item("LineAmountDiscount"))
				EnquiryFields.Add(.Item("ShopID"))
				.Item("ShopID").ShowInGrid = True

				EnquiryFields.Add(.Item("OpUserID"))
				EnquiryFields.Add(.Item("OrderDate"))
			End With
		End Sub

		Protected Overrides Function OnGetSelectAllSql() As String
			' The alias must be "a" before the base builds SQL, so that field references match the
			' FROM text in OnGetConnectSegment.
			MainTable.TableAlias = "a"
			Return MyBase.OnGetSelectAllSql()
		End Function

		Protected Overrides Function OnGetConnectSegment() As String
			MainTable.TableAlias = "a"
			Dim sFrom As String = ""

			' Every join also matches RegisterID. Because the joins are inner joins, an order
			' drops out if it has no member, detail line or product.
			sFrom = "Sales_SalesOrderHeader a  " + vbCrLf + _
				" inner join Sales_Member b on a.RegisterID=b.RegisterID and a.MemberID=b.MemberID" + vbCrLf + _
				" inner join Sales_SalesOrderDetail c on a.RegisterID=c.RegisterID and a.OrderID=c.OrderID" + vbCrLf + _
				" inner join Prod_Product d on c.RegisterID=d.RegisterID and c.ProductID=d.ProductID"
			Return sFrom
		End Function

		Protected Overrides Function OnGetWhereSegment() As String
			MainTable.TableAlias = "a"
			' No rejection condition is added here. Rows are limited only by the table's
			' select-all condition and the user's filter.
			Dim sWhere As String = MainTable.GetWhereSegment_SelectAll()
			Return MainTable.MergeWhere_And(sWhere, UserFilterWhere)
		End Function
	End Class

	Public Class CSalesRejectedHeadEnquiry
		Inherits TEnquiry
		Public Sub New(ByVal oSalesOrderHeaderTbl As CSalesOrderHeaderTbl)
			MyBase.New(oSalesOrderHeaderTbl, False)
			With oSalesOrderHeaderTbl.Fields
				EnquiryFields.Clear()
				EnquiryFields.AddRange(oSalesOrderHeaderTbl.Fields, "RegisterID,OrderID,OrderNumber,ActualConsumedAmount,OrderDate")
				.Item("ActualConsumedAmount").ShowInGrid = True
			End With
		End Sub

		Protected Overrides Function OnGetSelectAllSql() As String
			Return MyBase.OnGetSelectAllSql()
		End Function
		Protected Overrides Function OnGetWhereSegment() As String
			Dim sWhere As String
			sWhere = MainTable.GetWhereSegment_SelectAll()
			Dim sTemp As String
			' For example, a discounted total of 100 with 30 rejected leaves 70, so the order is
			' listed. With 100 rejected, the result is 0 and the order is excluded.
			sTemp = "(TotalQtyOrdered>0 and TotalAmountDiscount-TotalAmountRejected>0)"
			sWhere = MainTable.MergeWhere_And(sWhere, sTemp)
			Return MainTable.MergeWhere_And(sWhere, UserFilterWhere)
		End Function
		Protected Overrides Function OnGetOrderBySegment() As String
			' The alias is prefixed only when one is set, so the ORDER BY matches however the FROM
			' clause names the table.
			If Len(MainTable.TableAlias) > 0 Then
				Return MainTable.TableAlias & ".OrderID desc"
			Else
				Return "OrderID desc"
			End If
		End Function
	End Class

	Public Class CSalesTotalFormatTbl
		Inherits TVIPCardTable
		Public Sub New(ByVal oApp As TCommonApplicationLib)
			' An empty table name is passed, so this table only describes columns for formatting
			' results.
			MyBase.New(oApp, "")
			TableText = "格式化表格使用"

			With Fields
				Dim oField As TField

				oField = .AddNumericField("ProductID", "ProductID", MyNumericDataType.aInteger)
				oField.IsPrimaryKey = True
				oField.ShowInGrid = False

				oField = .AddTextField("ProductCode", "产品编码", 20)
				oField = .AddTextField("ProductName", "产品名称", 35)
				oField = .AddTextField("ShopID", "店铺", 35)
				oField = .AddNumericField("YearID", "年份", MyNumericDataType.aInteger)
				oField = .AddNumericField("MonthID", "月份", MyNumericDataType.aInteger)

				oField = .AddNumericField("QtyOrdered", "销售数量", MyNumericDataType.aInteger)
				oField = .AddNumericField("LineAmountDiscount", "销售总金额", MyNumericDataType.aCurrency)

			End With
		End Sub
		''' <summary>
		''' The empty body returns the Boolean default, False.
		''' </summary>
		Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

		End Function
		Protected Overrides Function OnNewRecord() As TRecordBase
			Return Nothing
		End Function
		Public Overrides Function NewTable() As TTableBase
			' Each copy is built from the same application object.
			Return New CSalesTotalFormatTbl(App)
		End Function
	End Class
End Namespace

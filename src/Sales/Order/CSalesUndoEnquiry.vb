' Builds an enquiry over sales order headers joined to member records. The constructor adds member
' columns to the header table's field list, then rebuilds the enquiry fields and turns on grid
' display for several of them. Each SQL override sets the main table alias to "a" before producing
' its text, so the select, join and where parts match the join clause's "a" and "b" aliases.
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales.Order
    Public Class CSalesUndoEnquiry
        Inherits TMultiTblEnquiry

        Public Sub New(ByVal oSalesOrderHeaderTbl As CSalesOrderHeaderTbl)
            MyBase.New(oSalesOrderHeaderTbl, lbeEnquiryFieldGetOption.ShowGridField)
            ' These inserts chain: each anchors on the field added before it, so CardNo must exist
            ' before MemberName, and MemberName before MemberGradeID.
            Call oSalesOrderHeaderTbl.Fields.InsertAfter("MemberID", "CardNo", "卡号")

            Call oSalesOrderHeaderTbl.Fields.InsertAfter("CardNo", "MemberName", "会员姓名")

            Call oSalesOrderHeaderTbl.Fields.InsertAfter("MemberName", "MemberGradeID", "会员级别", MyDataCategory.Key)

            With oSalesOrderHeaderTbl.Fields

                ' Clearing drops fields gathered by the base constructor, leaving only those added
                ' below, in this order; MemberGradeID is inserted but not added.
                EnquiryFields.Clear()
                EnquiryFields.Add(.Item("RegisterID"))
                EnquiryFields.Add(.Item("OrderID"))
                EnquiryFields.Add(.Item("OrderNumber"))
                EnquiryFields.Add(.Item("OrderType"))
                EnquiryFields.Add(.Item("MemberID"))
                EnquiryFields.Add(.Item("CardNo"))
                EnquiryFields.Add(.Item("MemberName"))

                EnquiryFields.Add(.Item("TotalAmountDiscount"))

                EnquiryFields.Add(.Item("StoredValueAmount"))
                .Item("StoredValueAmount").ShowInGrid = True

                EnquiryFields.Add(.Item("StoredScoreQty"))
                .Item("StoredScoreQty").ShowInGrid = True

                EnquiryFields.Add(.Item("OrderDate"))

                EnquiryFields.Add(.Item("OpUserID"))
                .Item("OpUserID").ShowInGrid = True
                .Item("OpUserID").Hidden = False


                EnquiryFields.Add(.Item("ShopID"))
                .Item("ShopID").ShowInGrid = True

                EnquiryFields.Add(.Item("OrderNote"))
                .Item("OrderNote").ShowInGrid = True

            End With
        End Sub


        Protected Overrides Function OnGetSelectAllSql() As String
            MainTable.TableAlias = "a"

            Return MyBase.OnGetSelectAllSql
        End Function

        Protected Overrides Function OnGetConnectSegment() As String
            MainTable.TableAlias = "a"

            Dim sSql = ""

            ' The inner join keeps only orders whose RegisterID and MemberID pair matches a member
            ' row.
            sSql = "Sales_SalesOrderHeader a inner join Sales_Member b on a.RegisterID=b.RegisterID and a.MemberID=b.MemberID"

            Return sSql

        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            MainTable.TableAlias = "a"

            Dim sWhere = MainTable.GetWhereSegment_SelectAll

            ' The user's filter is joined to the select-all condition with AND.
            Return MainTable.MergeWhere_And(sWhere, UserFilterWhere)
        End Function

        Public Overrides Sub AddDateRangeLtd(ByVal bHasDateRangeLtd As Boolean, ByVal dRgStartDate As System.DateTime, ByVal dRgEndDate As System.DateTime)
            ' Range arguments are forwarded unchanged to the main table.
            MainTable.AddDateRangeLtd(bHasDateRangeLtd, dRgStartDate, dRgEndDate)
        End Sub

    End Class
End Namespace

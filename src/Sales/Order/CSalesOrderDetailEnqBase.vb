' Lists the lines of one sales order. The constructor picks which detail-table columns the enquiry
' returns. The overrides supply join text that pairs each line (alias a) with its product row
' (alias b) on register and product IDs. They also supply a condition limited to the current
' register, undeleted rows and the order held in OrderID. OnGetSelectAllSql sets the main table's
' alias to "a" before deferring to the base, and the hard-coded "a." prefixes in the other
' overrides depend on that alias.
Option Strict Off
Option Explicit On

Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales.Order
    Public Class CSalesOrderDetailEnqBase
        Inherits TMultiTblEnquiry

#Region "Define Variable"
        Private m_OrderID As Long = 0
#End Region

#Region "Define Property"
        Public Property OrderID() As Long
            Get
                Return m_OrderID
            End Get
            Set(ByVal Value As Long)
                m_OrderID = Value
            End Set
        End Property

        Public ReadOnly Property App() As TCommonApplicationLib
            Get
                Return MainTable.App
            End Get
        End Property
#End Region

#Region "Init"
        Public Sub New(ByVal oSalesOrderDetailTbl As CSalesOrderDetailTbl, _
                        ByVal nOrderID As Long)
            MyBase.New(oSalesOrderDetailTbl)
            m_OrderID = nOrderID

            ' The base constructor may already have filled EnquiryFields, so the list is cleared
            ' and rebuilt from the named fields below.
            Me.EnquiryFields.Clear()

            With oSalesOrderDetailTbl.Fields
                EnquiryFields.Add(.Item("RegisterID"))
                EnquiryFields.Add(.Item("OrderID"))
                EnquiryFields.Add(.Item("LineNumber"))
                EnquiryFields.Add(.Item("ProductID"))
                ' ProductID is still selected but is hidden from the grid.
                .Item("ProductID").ShowInGrid = False
                EnquiryFields.Add(.Item("ProductCode"))
                EnquiryFields.Add(.Item("ProductName"))
                EnquiryFields.Add(.Item("UnitPriceDiscount"))
                EnquiryFields.Add(.Item("QtyOrdered"))
                EnquiryFields.Add(.Item("LineAmountDiscount"))
                EnquiryFields.Add(.Item("DiscountFactor"))
                EnquiryFields.Add(.Item("ScoreFactor"))
                EnquiryFields.Add(.Item("StoredScoreQty"))
                EnquiryFields.Add(.Item("SalesWorkerID"))
                EnquiryFields.Add(.Item("MentionMoney"))
            End With
        End Sub
#End Region

#Region "SelectAll"
        Protected Overrides Function OnGetSelectedFieldList() As String
            Return MyBase.OnGetSelectedFieldList()
        End Function
        Protected Overrides Function OnGetSelectAllSql() As String
            MainTable.TableAlias = "a"
            Return MyBase.OnGetSelectAllSql()
        End Function

        Protected Overrides Function OnGetConnectSegment() As String
            Dim strSQL As String
            ' This is an inner join, so a detail line whose product row does not exist for the
            ' same register and ProductID is left out of the results.
            strSQL = TblNmMgr.gSales_SalesOrderDetail() & _
                    " a inner join " & TblNmMgr.gProd_Product() & _
                    " b on a.RegisterID=b.RegisterID and a.ProductID=b.ProductID"
            Return strSQL
        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            Dim strSQL As String

            ' OrderID is read each time this text is built, so setting it after construction
            ' changes which order is listed. With RegisterID 3 and OrderID 1024 this gives
            ' "a.RegisterID=3 and a.DeleteFlag=0 and a.OrderID=1024", which is then merged with
            ' any user filter. The numbers are concatenated straight into the text.
            strSQL = "a.RegisterID=" & App.RegisterID & _
                    " and a.DeleteFlag=0" & _
                    " and a.OrderID=" & m_OrderID
            Return MainTable.MergeWhere_And(strSQL, UserFilterWhere)
        End Function
#End Region
    End Class
End Namespace

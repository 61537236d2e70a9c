' Builds the base enquiry over sales order headers. The constructor picks the header columns to
' return. The overrides build join text from the main table's own segment plus its alias. They
' also build a condition that combines the current register, undeleted rows, an order-type
' restriction from a per-instance CSalesOrderTypeMgr and any user filter. OnGetSelectAllSql and
' OnGetWhereSegment both set the alias to "a", which OnGetConnectSegment reads and the "a."
' prefixes rely on.
Option Strict Off
Option Explicit On

Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales.Order
    Public Class CSalesOrderHeaderEnqBase
        Inherits TMultiTblEnquiry

#Region "Define Variable"

#End Region

#Region "Define Property"
        ''' <summary>
        ''' Each enquiry creates its own manager along with the instance; the where override asks it
        ''' for the order-type condition written against alias a.
        ''' </summary>
        Private m_SalesOrderTypeMgr As New CSalesOrderTypeMgr
        Public ReadOnly Property SalesOrderTypeMgr() As CSalesOrderTypeMgr
            Get
                Return m_SalesOrderTypeMgr
            End Get
        End Property
#End Region

#Region "Init"
        Public Sub New(ByVal oSalesOrderHeaderTbl As CSalesOrderHeaderTbl)
            MyBase.New(oSalesOrderHeaderTbl)
            EnquiryFields.Clear()

            With oSalesOrderHeaderTbl.Fields
                EnquiryFields.Add(.Item("RegisterID"))
                EnquiryFields.Add(.Item("OrderID"))
                EnquiryFields.Add(.Item("OrderNumber"))
                EnquiryFields.Add(.Item("OrderType"))
                EnquiryFields.Add(.Item("TotalAmountDiscount"))
                EnquiryFields.Add(.Item("OrderDate"))
                EnquiryFields.Add(.Item("ShopID"))
                ' ShowInGrid is set on the table's own field entry, not on a copy held by the
                ' enquiry.
                .Item("ShopID").ShowInGrid = True
                EnquiryFields.Add(.Item("OpUserID"))
                EnquiryFields.Add(.Item("OrderNote"))
            End With
        End Sub
#End Region

#Region "SelectAll SQL Command"
        Protected Overrides Function OnGetSelectAllSql() As String
            MainTable.TableAlias = "a"
            Return MyBase.OnGetSelectAllSql()
        End Function
        Protected Overrides Function OnGetSelectedFieldList() As String
            Return MyBase.OnGetSelectedFieldList()
        End Function
        Protected Overrides Function OnGetConnectSegment() As String
            Dim strSQL As String

            ' This reads the alias as the other overrides left it; the condition text assumes that
            ' alias is "a".
            strSQL = MainTable.OnGetConnectSegment & " " & MainTable.TableAlias
            Return strSQL
        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            Dim strSQL As String

            MainTable.TableAlias = "a"
            strSQL = "a.RegisterID=" & App.RegisterID & " and a.DeleteFlag=0"
            strSQL = MainTable.MergeWhere_And(strSQL, SalesOrderTypeMgr.GetOrderTypeWhere("a"))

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

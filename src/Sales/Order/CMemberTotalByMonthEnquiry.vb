' Builds one SQL query that totals each member's order quantities and discounted amounts by year
' and month, optionally split by shop and product. OnGetSelectAllSql joins together the select
' list, joins, filter, grouping and ordering. Each of those segments switches on the same group-by
' option, so the selected, grouped and ordered columns stay in step. Member-only and
' member-plus-shop totals sum the order headers, while the product options join detail lines and
' products and sum line quantities and amounts instead.
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales.Order
  Public Class CMemberTotalByMonthEnquiry
    Inherits TSepcialSqlEnquiry

    ''' <summary>
    ''' Values 0 to 4 match the keys offered by GroupByComboBoxItems.
    ''' </summary>
    Public Enum lbeGroupByOption
      ByMember = 0
      ByMember_Shop = 1
      ByMember_Product = 2
      ByMember_Shop_Product = 3
      ByMember_Product_Shop = 4
    End Enum
    Private m_GroupByOption As lbeGroupByOption = lbeGroupByOption.ByMember
    Private m_MemberTotalFormatTbl As CMemberTotalFormatTbl

    Public Shared Function GroupByComboBoxItems() As TIntKeyValueList
      Dim oKeyValueList As TIntKeyValueList = New TIntKeyValueList(TIntKeyValueList.SortByMode.ItemValue)
      With oKeyValueList
        .Add(0, "会员")
        .Add(1, "会员+店铺")
        .Add(2, "会员+产品")
        .Add(3, "会员+店铺+产品")
        .Add(4, "会员+产品+店铺")
      End With

      Return oKeyValueList
    End Function
    ''' <summary>
    ''' Creates the format table on the first call and returns the same instance after that; it is
    ''' separate from the one passed to the base constructor.
    ''' </summary>
    Public Function GetMemberTotalFormatTbl() As CMemberTotalFormatTbl
      If m_MemberTotalFormatTbl Is Nothing Then
        m_MemberTotalFormatTbl = New CMemberTotalFormatTbl(App)
      End If
      Return m_MemberTotalFormatTbl
    End Function

    ''' <summary>
    ''' The sales order header table is the main table whose filter and alias the segments use.
    ''' </summary>
    Public Sub New(ByVal oSalesOrderHeaderTbl As CSalesOrderHeaderTbl, ByVal eGroupBy As lbeGroupByOption)
      MyBase.New(oSalesOrderHeaderTbl, New CMemberTotalFormatTbl(oSalesOrderHeaderTbl.App))
      m_GroupByOption = eGroupBy
    End Sub
    ''' <summary>
    ''' Segment order matters: select, from and joins, where, group by, order by, each on its own
    ''' line.
    ''' </summary>
    Protected Overrides Function OnGetSelectAllSql() As String
      Return Me.OnGetSelectedFieldList & vbCrLf & " " & _
      Me.OnGetConnectSegment & vbCrLf & " " & _
      Me.OnGetWhereSegment & vbCrLf & " " & _
      Me.OnGetGroupBySegment & vbCrLf & " " & _
      Me.OnGetOrderBySegment
    End Function
    ''' <summary>
    ''' Product options sum detail QtyShipped and LineAmountDiscount under the header column names
    ''' TotalQtyOrdered and TotalAmountDiscount, so every option returns the same total columns.
    ''' Every column not summed here must also appear in OnGetGroupBySegment for the same option.
    ''' </summary>
    Protected Overrides Function OnGetSelectedFieldList() As String
      Me.MainTable.TableAlias = "a"
      Dim sSeg As String = ""
      Select Case Me.m_GroupByOption
        Case lbeGroupByOption.ByMember
          sSeg = "select m.CardNo,m.MemberName,a.YearID,a.MonthID" & _
            ",sum(a.TotalQtyOrdered) as TotalQtyOrdered" & _
            ",sum(a.TotalAmountDiscount) as TotalAmountDiscount"
        Case lbeGroupByOption.ByMember_Product
          sSeg = "select m.CardNo,m.MemberName,a.YearID,a.MonthID" & _
          ",b.ProductID,c.ProductCode,c.ProductName" & _
            ",sum(b.QtyShipped) as TotalQtyOrdered" & _
            ",sum(b.LineAmountDiscount) as TotalAmountDiscount"
        Case lbeGroupByOption.ByMember_Product_Shop
          sSeg = "select m.CardNo,m.MemberName,a.YearID,a.MonthID" & _
          ",b.ProductID,c.ProductCode,c.ProductName,a.ShopID" & _
            ",sum(b.QtyShipped) as TotalQtyOrdered" & _
            ",sum(b.LineAmountDiscount) as TotalAmountDiscount"
        Case lbeGroupByOption.ByMember_Shop
          sSeg = "select m.CardNo,m.MemberName,a.YearID,a.MonthID,a.ShopID" & _
            ",sum(a.TotalQtyOrdered) as TotalQtyOrdered" & _
            ",sum(a.TotalAmountDiscount) as TotalAmountDiscount"
        Case lbeGroupByOption.ByMember_Shop_Product
          sSeg = "select m.CardNo,m.MemberName,a.YearID,a.MonthID,a.ShopID" & _
          ",b.ProductID,c.ProductCode,c.ProductName" & _
            ",sum(b.QtyShipped) as TotalQtyOrdered" & _
            ",sum(b.LineAmountDiscount) as TotalAmountDiscount"

        Case Else
          sSeg = "select m.CardNo,m.MemberName,a.YearID,a.MonthID" & _
          ",sum(a.TotalQtyOrdered) as TotalQtyOrdered" & _
          ",sum(a.TotalAmountDiscount) as TotalAmountDiscount"
      End Select
      Return sSeg
    End Function
    Protected Overrides Function OnGetConnectSegment() As String
      Me.MainTable.TableAlias = "a"
      Dim sSeg As String = ""
      sSeg = " from Sales_SalesOrderHeader a" & _
      " inner join Sales_Member m" & _
      " on a.RegisterID=m.RegisterID and a.MemberID=m.MemberID"

      ' Detail and product joins are added only for the three product options, which are the only
      ' ones using aliases b and c. Adding them for the header-only options would repeat each
      ' header total once per detail line.
      Select Case Me.GroupByOption
        Case lbeGroupByOption.ByMember_Product, _
      lbeGroupByOption.ByMember_Shop_Product, _
      lbeGroupByOption.ByMember_Product_Shop
          sSeg = sSeg & vbCrLf & " inner join Sales_SalesOrderDetail b" & _
          " on a.RegisterID=b.RegisterID and a.OrderID=b.OrderID"
          sSeg = sSeg & vbCrLf & " inner join Prod_Product c" & _
          " on b.RegisterID=c.RegisterID and b.ProductID=c.ProductID"
      End Select
      Return sSeg
    End Function
    ''' <summary>
    ''' Combines the main table's select-all filter with this enquiry's user filter.
    ''' </summary>
    Protected Overrides Function OnGetWhereSegment() As String
      Me.MainTable.TableAlias = "a"
      Dim sSeg As String = ""

      sSeg = Me.MainTable.GetWhereSegment_SelectAll
      sSeg = TTableBase.ValidatedWhere(Me.MainTable.MergeWhere_And(sSeg, Me.UserFilterWhere))
      Return sSeg
    End Function
    ''' <summary>
    ''' Groups by exactly the columns left unsummed for the same option; any other value falls back
    ''' to member-only grouping.
    ''' </summary>
    Protected Overrides Function OnGetGroupBySegment() As String
      Select Case Me.m_GroupByOption
        Case lbeGroupByOption.ByMember
          Return "group by m.CardNo,m.MemberName,a.YearID,a.MonthID"
        Case lbeGroupByOption.ByMember_Product
          Return "group by m.CardNo,m.MemberName,a.YearID,a.MonthID" & _
          ",b.ProductID,c.ProductCode,c.ProductName"
        Case lbeGroupByOption.ByMember_Product_Shop
          Return "group by m.CardNo,m.MemberName,a.YearID,a.MonthID" & _
          ",b.ProductID,c.ProductCode,c.ProductName,a.ShopID"
        Case lbeGroupByOption.ByMember_Shop
          Return "group by m.CardNo,m.MemberName,a.YearID,a.MonthID,a.ShopID"
        Case lbeGroupByOption.ByMember_Shop_Product
          Return "group by m.CardNo,m.MemberName,a.YearID,a.MonthID,a.ShopID" & _
          ",b.ProductID,c.ProductCode,c.ProductName"
        Case Else
          Return "group by m.CardNo,m.MemberName,a.YearID,a.MonthID"
      End Select
    End Function
    ''' <summary>
    ''' Orders by card number, year and month, then by shop and product in the order the option
    ''' names them.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment() As String
      Select Case Me.m_GroupByOption
        Case lbeGroupByOption.ByMember
          Return "order by m.CardNo,a.YearID,a.MonthID"
        Case lbeGroupByOption.ByMember_Product
          Return "order by m.CardNo,a.YearID,a.MonthID,c.ProductCode"
        Case lbeGroupByOption.ByMember_Product_Shop
          Return "order by m.CardNo,a.YearID,a.MonthID,c.ProductCode,a.ShopID"
        Case lbeGroupByOption.ByMember_Shop
          Return "order by m.CardNo,a.YearID,a.MonthID,a.ShopID"
        Case lbeGroupByOption.ByMember_Shop_Product
          Return "order by m.CardNo,a.YearID,a.MonthID,a.ShopID,c.ProductCode"
        Case Else
          Return "order by m.CardNo,a.YearID,a.MonthID"
      End Select
    End Function

    ''' <summary>
    ''' Every segment reads the option when the SQL is built, so changing it after construction
    ''' changes the next query.
    ''' </summary>
    Public Property GroupByOption As lbeGroupByOption
      Get
        Return Me.m_GroupByOption
      End Get
      Set(ByVal value As lbeGroupByOption)
        Me.m_GroupByOption = value
      End Set
    End Property

  End Class
End Namespace

' Defines two enquiries on TMultiTblEnquiry, each of which overrides segment methods that set the
' alias "a" on the main table and return the FROM and WHERE pieces. CProdSalesOrderDetailEnquiry
' lists sales orders joined to their detail lines and members, restricted to one product. Its
' constructor reshapes the header table's fields and fixes the enquiry field list before any SQL
' is built. CProductLikeEnquiry searches products whose State is 0, returning at most twenty rows.
' GetUserFilterWhere turns search text into a match condition.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess

Namespace Products
Public Class CProdSalesOrderDetailEnquiry
    Inherits TMultiTblEnquiry
    ''' <summary>
    ''' Only one enquiry type exists, so the Select Case branches below all take this member.
    ''' </summary>
    Public Enum lbeEnquiryType As Byte
        消售明细
    End Enum
    Private m_EnquiryType As lbeEnquiryType = lbeEnquiryType.消售明细
    Public ReadOnly Property EnquiryType() As lbeEnquiryType
        Get
            Return m_EnquiryType
        End Get
    End Property
    Private m_ProductRecord As CProductTbl.CProductRecord = Nothing
    Public Property ProductRecord() As CProductTbl.CProductRecord
        Get
            Return m_ProductRecord
        End Get
        Set(ByVal Value As CProductTbl.CProductRecord)
            m_ProductRecord = Value
        End Set
    End Property
    ''' <summary>
    ''' The member columns are removed only when present, then re-inserted after OrderDate as
    ''' Special fields, together with the detail-line Lookups fields.
    ''' </summary>
    Public Sub New(ByVal oSalesOrderHeaderTbl As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl, ByVal eEnquiryType As lbeEnquiryType, ByVal oProductRecord As CProductTbl.CProductRecord)
        MyBase.New(oSalesOrderHeaderTbl, lbeEnquiryFieldGetOption.Visible)
        m_ProductRecord = oProductRecord
        m_EnquiryType = eEnquiryType
        With oSalesOrderHeaderTbl.Fields
            If .ContainsKey("CardNo") Then
                .Remove("CardNo")
            End If
            If .ContainsKey("MemberName") Then
                .Remove("MemberName")
            End If
            If .ContainsKey("MemberGradeID") Then
                .Remove("MemberGradeID")
            End If
        End With
        ' The list is cleared so that only the fields added below are selected; ProductID is
        ' inserted into the table but left out of this list.
        EnquiryFields.Clear()
        Select Case m_EnquiryType
            Case lbeEnquiryType.消售明细
                oSalesOrderHeaderTbl.Fields.InsertAfter("OrderDate", "ProductID", "产品编号", MyDataCategory.String, lbeFieldCategory.Lookups)
                oSalesOrderHeaderTbl.Fields.InsertAfter("OrderDate", "QtyOrdered", "销售量", MyDataCategory.String, lbeFieldCategory.Lookups)
                oSalesOrderHeaderTbl.Fields.InsertAfter("OrderDate", "LineAmountDiscount", "折后金额", MyDataCategory.String, lbeFieldCategory.Lookups)



                oSalesOrderHeaderTbl.Fields.InsertAfter("OrderDate", "CardNo", "会员卡号", MyDataCategory.String, lbeFieldCategory.Special)
                oSalesOrderHeaderTbl.Fields.InsertAfter("OrderDate", "MemberName", "会员姓名", MyDataCategory.String, lbeFieldCategory.Special)

                With oSalesOrderHeaderTbl.Fields
                    EnquiryFields.Add(.Item("RegisterID"))
                    EnquiryFields.Add(.Item("OrderID"))
                    EnquiryFields.Add(.Item("OrderNumber"))
                    EnquiryFields.Add(.Item("OrderDate"))
                    EnquiryFields.Add(.Item("MemberID"))
                    ' MemberID stays in the query but is hidden from the grid.
                    .Item("MemberID").ShowInGrid = False

                    EnquiryFields.Add(.Item("CardNo"))
                    EnquiryFields.Add(.Item("MemberName"))


                    EnquiryFields.Add(.Item("QtyOrdered"))
                    EnquiryFields.Add(.Item("LineAmountDiscount"))
                    EnquiryFields.Add(.Item("ShopID"))
                    .Item("ShopID").ShowInGrid = True
                    EnquiryFields.Add(.Item("OpUserID"))
                End With
        End Select


    End Sub

    ''' <summary>
    ''' The alias must be set before the base builds the SQL so that "a." prefixes resolve to the
    ''' order header.
    ''' </summary>
    Protected Overrides Function OnGetSelectAllSql() As String
        MainTable.TableAlias = "a"
        Return MyBase.OnGetSelectAllSql()
    End Function

    Protected Overrides Function OnGetConnectSegment() As String
        MainTable.TableAlias = "a"
        Dim ConnectSegment As String = ""
        Select Case EnquiryType
            Case lbeEnquiryType.消售明细
                ' The inner join keeps only orders that have detail lines, and each order appears
                ' once per line. The left join keeps orders without a member, with member columns
                ' null.
                ConnectSegment = "Sales_SalesOrderHeader a inner join Sales_SalesOrderDetail b on a.RegisterID=b.RegisterID and a.OrderID=b.OrderID" & ControlChars.CrLf & _
                 " left outer join Sales_Member c on  a.RegisterID=c.RegisterID and a.MemberID=c.MemberID"

            ' Builds the same join as the case above.
            Case Else
                ConnectSegment = "Sales_SalesOrderHeader a inner join Sales_SalesOrderDetail b on a.RegisterID=b.RegisterID and a.OrderID=b.OrderID" & ControlChars.CrLf & _
                              " left outer join Sales_Member c on  a.RegisterID=c.RegisterID and a.MemberID=c.MemberID"

        End Select

        Return ConnectSegment
    End Function


    ''' <summary>
    ''' ProductRecord must be set, because its ProductID is read here. With ProductID 7 the base
    ''' condition, "b.ProductID=7" and the user filter are combined with AND.
    ''' </summary>
    Protected Overrides Function OnGetWhereSegment() As String
        MainTable.TableAlias = "a"
        Dim WhereSegment As String = MyBase.MainTable.GetWhereSegment_SelectAll


        WhereSegment = MyBase.MainTable.MergeWhere_And(WhereSegment, "b.ProductID=" & m_ProductRecord.ProductID)

        WhereSegment = MyBase.MainTable.MergeWhere_And(WhereSegment, UserFilterWhere)
        Return WhereSegment
    End Function

End Class

Public Class CProductLikeEnquiry
    Inherits TMultiTblEnquiry

    Private m_ProductTbl As CProductTbl
    Public Sub New(ByVal oProductTbl As CProductTbl)
        MyBase.New(oProductTbl, lbeEnquiryFieldGetOption.Visible)
        ' The table is also kept for this class; the base receives it as the main table.
        m_ProductTbl = oProductTbl
        EnquiryFields.Clear()
        With oProductTbl.Fields
            EnquiryFields.Add(.Item("RegisterID"))
            EnquiryFields.Add(.Item("ProductID"))
            EnquiryFields.Add(.Item("ProductCode"))
            EnquiryFields.Add(.Item("ProductName"))
            EnquiryFields.Add(.Item("SalePrice"))
            EnquiryFields.Add(.Item("UnitID"))
            EnquiryFields.Add(.Item("ShortCut"))
        End With
    End Sub

    ''' <summary>
    ''' Builds the SQL here instead of in the base so the row cap can be inserted between the select
    ''' head and the field list.
    ''' </summary>
    Protected Overrides Function OnGetSelectAllSql() As String
        MainTable.TableAlias = "a"
        OnUpdateTableAlias()
        Dim sFields As String = Me.GetSelectedFieldList()
        Dim sFrom As String = Me.GetConnectedTableList()

        ' TopKeyWords(20) limits the result to twenty rows, in the form the DB object produces.
        Dim sSQL As String = Me.DB.SelectHead & Me.DB.TopKeyWords(20) & sFields & " from " & sFrom
        Dim sWhere As String = GetWhereSegment()
        ' WHERE and ORDER BY are validated and appended only when non-empty, so an empty filter
        ' yields a plain capped select.
        If Len(sWhere) > 0 Then
            sWhere = TTableBase.ValidatedWhere(sWhere)
            sSQL &= ControlChars.CrLf & sWhere
        End If
        Dim sOrderBy As String = GetOrderBySegment()
        If Len(sOrderBy) > 0 Then
            sOrderBy = TTableBase.ValidatedOrderBy(sOrderBy)
            sSQL &= sOrderBy
        End If
        Return sSQL
    End Function

    Protected Overrides Function OnGetConnectSegment() As String
        MainTable.TableAlias = "a"
        Dim ConnectSegment As String = ""
        ' The FROM part is only the product table under alias "a", with no joins.
        ConnectSegment = MainTable.TableName & " a "
        Return ConnectSegment
    End Function

    Protected Overrides Function OnGetWhereSegment() As String
        MainTable.TableAlias = "a"
        Dim WhereSegment As String = MyBase.MainTable.GetWhereSegment_SelectAll
        ' Only products with State 0 are matched, before any user filter is applied.
        WhereSegment = MyBase.MainTable.MergeWhere_And(WhereSegment, "a.State=0")
        WhereSegment = MyBase.MainTable.MergeWhere_And(WhereSegment, UserFilterWhere)
        Return WhereSegment
    End Function

    Public Function GetUserFilterWhere(ByVal sProductText As String) As String
        Dim WhereSegment As String
        ' Text for which IfExistChinaWord is true is matched against the product name through
        ' DB.AddNCLike. Other text is matched against the code through AddCLike or against
        ' ShortCut through AddC.
        If IfExistChinaWord(sProductText) Then
            WhereSegment = "a.ProductName like " & DB.AddNCLike(sProductText)
        Else

            ' The parentheses keep the OR together when this fragment is later combined with other
            ' conditions by AND.
            WhereSegment = "(a.ProductCode like " & DB.AddCLike(sProductText) & " or a.ShortCut like " & DB.AddC(sProductText) & ")"
        End If
        Return WhereSegment
    End Function
End Class
End Namespace

' Builds SQL fragments for sales order queries. CSalesOrderTypeMgr collects order types and turns
' them into a condition on OrderType. CAllSalesOrderEnquiry adds CardNo and MemberName display
' fields to the order header table and supplies the field list, join and where segments that its
' base enquiry puts together. When a member record is given, the results are narrowed to that
' member's orders.
Namespace Sales.Order

  Public Class CSalesOrderTypeMgr
    Dim m_OrderTypeItems As New lbDataAccessHelper.lbnDataAccess.TIntKeyValueList '目的计算该单据类型编号

    Public Overridable Sub Clear()
      m_OrderTypeItems.Clear()
    End Sub
    Public Sub AddOrderType(eSalesOrderType As VIPCardLibrary.Enums.lbeSalesOrderType)
      ' The key is the enum's integer value and the value is its name, so the key is what ends up
      ' in the SQL.
      m_OrderTypeItems.Add(eSalesOrderType, CType(eSalesOrderType, [Enum]).ToString)
    End Sub

    Public Function GetOrderTypeWhere(Optional ByVal sTableAlias As String = "a") As String
      ' A non-empty alias gets a trailing dot, so "a" gives "a.OrderType"; an empty alias leaves
      ' the column unqualified.
      Dim sAliasWithComma As String = IIf(Len(sTableAlias) > 0, sTableAlias & ".", "")
      ' With no types the result is "" (no filter), with one it is "a.OrderType=3", with two it is
      ' "(a.OrderType=3 or a.OrderType=5)", and with three or more it is an in-list built from the
      ' stored keys.
      Select Case m_OrderTypeItems.Count()
        Case Is < 1 : Return ""
        Case Is = 1 : Return sAliasWithComma & "OrderType=" & CType(m_OrderTypeItems.Values(0), lbDataAccessHelper.lbnDataAccess.TKeyValue(Of Integer)).Key
        Case Is = 2 : Return "(" & sAliasWithComma & "OrderType=" & CType(m_OrderTypeItems.Values(0), lbDataAccessHelper.lbnDataAccess.TKeyValue(Of Integer)).Key _
        & " or " & sAliasWithComma & "OrderType=" & CType(m_OrderTypeItems.Values(1), lbDataAccessHelper.lbnDataAccess.TKeyValue(Of Integer)).Key & ")"
        Case Else : Return sAliasWithComma & "OrderType in (" & m_OrderTypeItems.GetWhereKeyList & ")"
      End Select
    End Function

  End Class

  ''' <summary>
  '''   一页式的多表查询
  ''' </summary>
  Public Class CAllSalesOrderEnquiry
    Inherits lbDataAccessHelper.lbnDataAccess.TMultiTblEnquiry

    Public Sub New(ByVal oSalesOrderHeaderTbl As CSalesOrderHeaderTbl, oMemberRecord As CMemberTbl.CMemberRecord)
      MyBase.New(oSalesOrderHeaderTbl, lbDataAccessHelper.lbnDataAccess.lbeEnquiryFieldGetOption.FieldGetSaveValue Or lbDataAccessHelper.lbnDataAccess.lbeEnquiryFieldGetOption.FieldGetChangeValue)
      '扩展（某些特殊）字段
      With oSalesOrderHeaderTbl.Fields
        '添加字段 （加在MemberID 字段位置）
        Dim iPos As Integer = .IndexOfKey("MemberID")
        ' Both new fields are inserted at the index MemberID had before any insertion; the
        ' ContainsKey checks stop a second enquiry on the same table from adding them twice.
        If Not .ContainsKey("CardNo") Then
          Dim oField As New lbDataAccessHelper.lbnDataAccess.TField(oSalesOrderHeaderTbl, "CardNo", "卡号", 0)
          .Insert(oField.Name, oField, iPos)
          oField.FieldCategory = lbDataAccessHelper.lbnDataAccess.lbeFieldCategory.FieldCategory_Value
        End If

        If Not .ContainsKey("MemberName") Then
          Dim oField As New lbDataAccessHelper.lbnDataAccess.TField(oSalesOrderHeaderTbl, "MemberName", "会员姓名", 1)
          .Insert(oField.Name, oField, iPos)
          oField.FieldCategory = lbDataAccessHelper.lbnDataAccess.lbeFieldCategory.FieldCategory_Value
        End If
      End With
      m_MemberRecord = oMemberRecord

      ' These columns stay in the query but are not shown in the grid.
      oSalesOrderHeaderTbl.Fields("MemberID").ShowInGrid = False
      oSalesOrderHeaderTbl.Fields("TotalAmountDiscount").ShowInGrid = False
      oSalesOrderHeaderTbl.Fields("TotalAmount").ShowInGrid = False

      ' With no member the table's own selection (register, shops, not deleted) applies instead.
      If Not oMemberRecord Is Nothing Then m_GetSelectAll_WhereSql = _
"a.RegisterID=" & App.RegisterID & " and a.StoredScoreQty<>0 and a.MemberID = " & oMemberRecord.MemberID

    End Sub
    ''' <summary>
    ''' This stays empty unless the constructor received a member; it is read only when
    ''' m_MemberRecord is set.
    ''' </summary>
    Private m_GetSelectAll_WhereSql As String = ""

    Public ReadOnly Property App() As TCommonApplicationLib
      Get
        Return CType(Me.MainTable.App, TCommonApplicationLib)
      End Get
    End Property

    Private m_OldFieldList As String = ""
    Private m_ExpandFieldList As String = "" '扩展查询字段
    Private m_ExpandConnSegment As String = "" '扩展连接段

    Protected Overrides Function OnGetSelectedFieldList() As String
      ' The first result is cached, so anything appended to m_ExpandFieldList after that first
      ' call is not picked up.
      If Len(m_OldFieldList) > 0 Then Return m_OldFieldList

      Dim sRet As String = Me.MainTable.GetFieldList("a")
      m_OldFieldList = sRet
      If Len(m_ExpandFieldList) > 0 Then m_OldFieldList = m_OldFieldList & vbCrLf & "," & m_ExpandFieldList

      Return m_OldFieldList
    End Function

    Private m_MemberRecord As CMemberTbl.CMemberRecord = Nothing '当前会员

    Protected Overrides Function OnGetSelectAllSql() As String
      ' The alias is set before the base builds the SQL, because the field list and where segments
      ' assume "a".
      Me.MainTable.TableAlias = "a"
      Return MyBase.OnGetSelectAllSql()
    End Function
    Protected Overrides Function OnGetConnectSegment() As String
      Dim sExpand As String = Me.MainTable.OnGetConnectSegment
      Me.MainTable.TableAlias = "a"
      ' Because these are inner joins, orders with no matching shop or member row under the same
      ' RegisterID are dropped.
      Return Me.MainTable.TableName & " a inner join Sales_Shop b on a.RegisterID=b.RegisterID and a.ShopID=b.ShopID inner join Sales_Member c on a.RegisterID=c.RegisterID and a.MemberID=c.MemberID"
    End Function
    Protected Overrides Function OnGetWhereSegment() As String
      Me.MainTable.TableAlias = "a"
      If m_MemberRecord Is Nothing Then Return Me.MainTable.GetWhereSegment_SelectAll()
      ' The member filter also keeps only orders whose StoredScoreQty is not zero.
      Return m_GetSelectAll_WhereSql
    End Function

  End Class

End Namespace

' Lists stored-value history rows joined to member data. The constructor adds CardNo and
' MemberName fields to the history table and sets which fields appear, in what order, with OrderID
' as the key. The SQL overrides assemble the statement in pieces. The from segment joins history
' (alias a) to Sales_Member (alias b) on RegisterID and MemberID. The where segment combines the
' table's own select-all filter with the user's filter. Rows sort by StoredID descending.
Imports lbDataAccessHelper.VBAFuncRef.TCollectionUcaseKey
Imports lbDataAccessHelper.lbnDataAccess
Namespace Sales.Order
    ''' <summary>
    ''' 储值卡储值查询
    ''' </summary>
    Public Class CMemberStoredValHistoryEnquiry
        Inherits TMultiTblEnquiry

        ''' <summary>
        ''' Names the columns this enquiry totals. MemberName is listed alongside the two numeric
        ''' amounts.
        ''' </summary>
        Public Overloads Overrides Function GetNeedTotalFieldList() As List(Of String)
            Dim list As New List(Of String)
            list.Add("MemberName")
            list.Add("StoredScoreQty")
            list.Add("StoredValueAmount")
            Return list
        End Function

        Sub New(oMemberStoredValHistoryTbl As CMemberStoredValHistoryTblEx)
            MyBase.New(oMemberStoredValHistoryTbl, lbeEnquiryFieldGetOption.Table_Enquiry)

            With oMemberStoredValHistoryTbl.GridOpArgs
                .InsertCheckedColumnAtFirst = False
                .EditableCheckedColumn = False
            End With
            ' CardNo is inserted after MemberID and MemberName after CardNo, so these two calls
            ' must keep this order.
            oMemberStoredValHistoryTbl.Fields.InsertAfter("MemberID", "CardNo", "会员卡号", MyDataCategory.Numeric_Chinese, lbeFieldCategory.General)
            oMemberStoredValHistoryTbl.Fields.InsertAfter("CardNo", "MemberName", "会员姓名", MyDataCategory.Numeric_Chinese, lbeFieldCategory.General)

            With oMemberStoredValHistoryTbl.Fields
                ' Clearing first drops any fields the base constructor chose, so only the fields
                ' below appear, in this order.
                Me.EnquiryFields.Clear()
                Me.EnquiryFields.Add(.Item("RegisterID"))
                Me.EnquiryFields.Add(.Item("OrderID"))
                ' Marks OrderID as the key for rows in this enquiry.
                .Item("OrderID").IsPrimaryKey = True
                Me.EnquiryFields.Add(.Item("StoredID"))
                Me.EnquiryFields.Add(.Item("MemberID"))
                Me.EnquiryFields.Add(.Item("CardNo"))
                Me.EnquiryFields.Add(.Item("MemberName"))
                Me.EnquiryFields.Add(.Item("StoredScoreQty"))
                Me.EnquiryFields.Add(.Item("StoredValueAmount"))
                Me.EnquiryFields.Add(.Item("ReasonID"))
                Me.EnquiryFields.Add(.Item("OpUserID"))
                Me.EnquiryFields.Add(.Item("StoredDate"))
                Me.EnquiryFields.Add(.Item("Note"))
            End With

        End Sub

        Protected Overrides Function OnGetSelectAllSql() As String
            ' The alias is set in every SQL piece because the join text calls the history table a,
            ' and any piece may be built first.
            Me.MainTable.TableAlias = "a"

            Return MyBase.OnGetSelectAllSql()
        End Function


        Protected Overrides Function OnGetConnectSegment() As String
            Me.MainTable.TableAlias = "a"

            Dim app As TCommonApplicationLib = Me.MainTable.App

            Dim tableList As String = ""

            ' Because this is an inner join, history rows with no member row matching both
            ' RegisterID and MemberID are left out.
            tableList = "Sales_MemberStoredValHistory a inner join Sales_Member b on a.RegisterID=b.RegisterID and a.MemberID=b.MemberID "


            Return tableList
        End Function


        Protected Overrides Function OnGetWhereSegment() As String
            Me.MainTable.TableAlias = "a"

            Dim sWhere As String
            sWhere = Me.MainTable.GetWhereSegment_SelectAll

            Return Me.MainTable.MergeWhere_And(sWhere, Me.UserFilterWhere)
        End Function

        Protected Overrides Function OnGetOrderBySegment() As String
            ' Puts the largest StoredID first.
            Return "a.StoredID desc"
        End Function

    End Class
End Namespace

' Builds a member enquiry that selects every field of the member table (alias a), plus those of
' the data table (b) and expand table (c) when present, linked by left outer joins. The
' constructor assigns the aliases and prebuilds the join text. OnGetConnectSegment appends that
' join text after the main table. OnGetWhereSegment ANDs the table's select-all condition with
' UserFilterWhere, which SetBirthdayUserFilter can set.
Option Strict Off
Option Explicit On

Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Sales
Imports System

Namespace Sales

    Public Class CMemberMainEnquiry
        Inherits TMultiTblEnquiry

        ''' <summary>
        ''' Join text placed after "a"; stays empty when neither related table exists, leaving the
        ''' source as the main table alone.
        ''' </summary>
        Private m_ExpandConnSegment As String = ""

        Public Sub New(ByVal oMemberTbl As CMemberTbl)
            MyBase.New(oMemberTbl, lbeEnquiryFieldGetOption.SelectAll)

            oMemberTbl.TableAlias = "a"

            If Not (oMemberTbl.MemberDataTbl Is Nothing) Then
                oMemberTbl.MemberDataTbl.TableAlias = "b"
                Me.EnquiryFields.AddFrom(oMemberTbl.MemberDataTbl, lbeEnquiryFieldGetOption.SelectAll)

                ' The data-table join is also limited to the application's ShopOwnerUserID,
                ' concatenated straight into the SQL.
                m_ExpandConnSegment = " left outer join " & oMemberTbl.MemberDataTbl.TableName & " b on a.RegisterID=b.RegisterID and a.MemberID=b.MemberID and b.ShopOwnerUserID=" & oMemberTbl.App.ShopOwnerUserID
            End If

            If (oMemberTbl.HasExpandTable) Then
                oMemberTbl.MemberExpandTbl.TableAlias = "c"
                Me.EnquiryFields.AddFrom(oMemberTbl.MemberExpandTbl, lbeEnquiryFieldGetOption.SelectAll)

                Dim sMemberEx As String = " left outer join " & oMemberTbl.MemberExpandTbl.TableName & " c on a.RegisterID=c.RegisterID and a.MemberID=c.MemberID"

                ' With both joins present, they are separated by a line break; otherwise the
                ' expand join stands alone.
                If (Len(m_ExpandConnSegment) > 0) Then
                    m_ExpandConnSegment &= vbCrLf & " " & sMemberEx
                Else
                    m_ExpandConnSegment = sMemberEx
                End If
            End If
        End Sub

        Protected Overrides Function OnGetSelectedFieldList() As String
            Return MyBase.OnGetSelectedFieldList()
        End Function

        Protected Overrides Function OnGetSelectAllSql() As String
            ' The alias is set again before the base builds SQL, since the join text and field
            ' references assume "a".
            Me.MainTable.TableAlias = "a"
            Return MyBase.OnGetSelectAllSql()
        End Function

        Protected Overrides Function OnGetConnectSegment() As String
            Dim sSql As String = MainTable.TableName & " a "

            If (Len(m_ExpandConnSegment) > 0) Then
                sSql &= " " & m_ExpandConnSegment
            End If

            Return sSql
        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim sSql As String = MainTable.GetWhereSegment_SelectAll

            Dim oApp As TVIPCardApplicationLib = Me.App

            Return MainTable.MergeWhere_And(sSql, Me.UserFilterWhere)
        End Function

        Protected Overrides Function OnGetOrderBySegment() As String
            Return MyBase.OnGetOrderBySegment()
        End Function

        Public Function SetBirthdayUserFilter(ByVal nDaysFrom As Integer, ByVal nDaysTo As Integer) As String
            ' Overwrites any earlier filter; for example, (0, 7) yields "(<ref> between 0 and 7)",
            ' where <ref> comes from GetFieldNameRef("a").
            Me.UserFilterWhere = "(" & Me.MainTable.Fields.Item("BirthdayDays").GetFieldNameRef("a") & " between " & nDaysFrom & " and " & nDaysTo & ")"
            Return Me.UserFilterWhere
        End Function

    End Class

End Namespace

' Builds an enquiry over Sys_MsgSendDetail that joins each detail row to Sales_Member on
' RegisterID and MemberID. The constructor adds two derived display fields to the passed table and
' fixes which fields the enquiry uses and in what order. Each SQL override sets the main table
' alias to "a" before building its segment, so column references match the alias used in the join
' text.
Option Explicit On
Imports lbDataAccessHelper.lbnDataAccess
Namespace Sys.Msg

    Public Class CMsgSendDetailEnquiry
        Inherits TMultiTblEnquiry
        Public Sub New(ByVal oMsgSendDetailTbl As CMsgSendDetailTbl)
            MyBase.New(oMsgSendDetailTbl, lbeEnquiryFieldGetOption.eFieldTarget)
            With oMsgSendDetailTbl.Fields

                ' Removing the fields first lets the constructor run again on the same table
                ' without adding CardNo and MemberName twice.
                If .ContainsKey("CardNo") = True Then .Remove("CardNo")
                If .ContainsKey("MemberName") = True Then .Remove("MemberName")

            End With
            ' The inserts chain on MemberID and then CardNo, giving the order MemberID, CardNo,
            ' MemberName. The second call needs CardNo to exist already.
            oMsgSendDetailTbl.Fields.InsertAfter("MemberID", "CardNo", "卡号", MyDataCategory.dcString, lbeFieldCategory.Derived)
            oMsgSendDetailTbl.Fields.InsertAfter("CardNo", "MemberName", "会员姓名", MyDataCategory.dcString, lbeFieldCategory.Derived)

            With oMsgSendDetailTbl.Fields
                ' Clearing discards any fields the base constructor gathered, so only the fields
                ' added below are enquired, in this order.
                Me.EnquiryFields.Clear()
                Me.EnquiryFields.Add(.Item("RegisterID"))
                Me.EnquiryFields.Add(.Item("SendMsgID"))
                Me.EnquiryFields.Add(.Item("LineNbr"))
                Me.EnquiryFields.Add(.Item("MemberID"))
                ' MemberID stays in the enquiry field list but is not shown in the grid.
                .Item("MemberID").ShowInGrid = False
                Me.EnquiryFields.Add(.Item("CardNo"))


                Me.EnquiryFields.Add(.Item("MemberName"))

                Me.EnquiryFields.Add(.Item("PhoneNo"))
                Me.EnquiryFields.Add(.Item("IsOK"))
                Me.EnquiryFields.Add(.Item("MsgReturnID"))
            End With

        End Sub
        Public ReadOnly Property App() As TCommonApplicationLib
            Get
                Return MainTable.App
            End Get
        End Property
        Protected Overrides Function OnGetSelectAllSql() As String
            MainTable.TableAlias = "a"
            Return MyBase.OnGetSelectAllSql()
        End Function

        Protected Overrides Function OnGetConnectSegment() As String
            MainTable.TableAlias = "a"
            Dim sqlstr As String = ""
            ' The inner join drops any detail row whose RegisterID and MemberID pair has no
            ' matching Sales_Member row.
            sqlstr = "Sys_MsgSendDetail a  " & vbCrLf & _
               " inner join Sales_Member b on a.RegisterID=b.RegisterID and a.MemberID=b.MemberID"

            Return sqlstr
        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            MainTable.TableAlias = "a"
            ' The table's own select-all conditions are combined with the user's filter by AND.
            Dim sqlstr As String = MainTable.GetWhereSegment_SelectAll()
            Return MainTable.MergeWhere_And(sqlstr, Me.UserFilterWhere)

        End Function
    End Class

End Namespace

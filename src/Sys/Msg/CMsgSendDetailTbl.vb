Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sys.Msg
''' <summary>
''' 短信发送明细表: one line per recipient of a sent message (Sys_MsgSendHeader.SendMsgID), with the
''' supplier's return code and whether the message went out.
''' </summary>
Public Class CMsgSendDetailTbl
    Inherits TVIPCardTable

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_MsgSendDetail")
        TableText = "短信发送明细"
        With Fields
            ' SendMsgID and LineNbr together form the key. Each line is one recipient of one send,
            ' and line numbers only need to be unique within a send.
            With .AddNumericField("SendMsgID", "发送编号", MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
            End With
            With .AddNumericField("LineNbr", "行号", MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
            End With
            ' MemberID and PhoneNo identify the recipient.
            .AddNumericField("MemberID", "会员", MyNumericDataType.Integer, 0, 0)
            .AddTextField("PhoneNo", "手机号码", 25)
            With .AddNumericField("MsgReturnID", "返回结果", MyNumericDataType.Integer, 0, 0)
                ' Each return code is labelled by gGetReturnText. For a defined member, that is
                ' the member's own name, for example 发送成功.
                For Each eReturn As lbeMsgReturn In [Enum].GetValues(GetType(lbeMsgReturn))
                    .ComboBoxFillItems.Add(eReturn, CMsgSupplierBase.gGetReturnText(eReturn))
                Next
            End With
            ' Success is stored as a Byte: 0 is shown as 否 and 1 as 是. Any other stored value has
            ' no item.
            With .AddNumericField("IsOK", "是否成功", MyNumericDataType.Byte, 0, 0)
                .ComboBoxFillItems.Add(0, "否")
                .ComboBoxFillItems.Add(1, "是")
            End With
        End With
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMsgSendDetailRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        Return New CMsgSendDetailTbl(App)
    End Function

    Public Class CMsgSendDetailRecord
        Inherits TVIPCardRecord
        Public SendMsgID As Integer = 0
        Public LineNbr As Integer = 0
        Public MemberID As Integer = 0
        Public PhoneNo As String = ""
        ''' <summary>
        ''' A new line starts as 发送成功 while IsOK is 0. Both must be set from the supplier's result.
        ''' </summary>
        Public MsgReturnID As lbeMsgReturn = lbeMsgReturn.发送成功
        Public IsOK As Byte = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub
        ''' <summary>
        ''' True writes all six members into the fields, and False reads them back. MsgReturnID
        ''' comes back as lbeMsgReturn and IsOK as a Byte. The base members are synced first.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("SendMsgID").Value = SendMsgID
                    .Item("LineNbr").Value = LineNbr
                    .Item("MemberID").Value = MemberID
                    .Item("PhoneNo").Value = PhoneNo
                    .Item("MsgReturnID").Value = MsgReturnID
                    .Item("IsOK").Value = IsOK
                Else
                    ' The record has no ID generation of its own, so SendMsgID and LineNbr stay 0
                    ' unless the caller assigns them.
                    SendMsgID = .Item("SendMsgID").Value
                    LineNbr = .Item("LineNbr").Value
                    MemberID = .Item("MemberID").Value
                    PhoneNo = .Item("PhoneNo").Value
                    MsgReturnID = .Item("MsgReturnID").Value
                    IsOK = .Item("IsOK").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace

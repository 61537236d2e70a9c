' Exposes four member-website settings from a core parameter record as typed properties that a
' property grid can show. The constructor hands the record to the base class and names the four
' backing columns. Each setter compares the new value first, then writes both the typed record
' field and the matching table field, and sets Changed to Yes only when the value actually
' differs.
Imports System.ComponentModel
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Enums


Namespace Sys

Public Class CMemberWebParams
    Inherits VIPCardLibrary.Sys.CCoreParameterBase

    Public Sub New(ByVal oRec As CCoreParameterTbl.CCoreParameterRecord)
        MyBase.New(oRec)
        ' Comma-separated with no spaces, this names exactly the four columns the properties below
        ' read and write, so keep it in step when adding or removing one.
        m_FieldList = "WZ_IfStartUsingPlace,WZ_IfStartUsingRegister,WZ_QuickMoneyAccountNo,WZ_Key"
    End Sub

    <Description("会员网站是否启用订购及场地"), Browsable(True), Category("Main")> _
    Public Property 会员网站是否启用订购及场地() As lbeYesNo
        Get
            ' The stored byte is cast straight to lbeYesNo, and a byte matching no member still
            ' converts without error.
            Return CType(ParamRecord.WZ_IfStartUsingPlace, lbeYesNo)
        End Get
        Set(ByVal Value As lbeYesNo)
            ' Comparing before writing means assigning the current value leaves Changed untouched.
            If ParamRecord.WZ_IfStartUsingPlace <> CByte(Value) Then
                ParamRecord.WZ_IfStartUsingPlace = CByte(Value)
                ParamRecord.Table.Fields("WZ_IfStartUsingPlace").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("会员网站是否启用注册功能"), Browsable(True), Category("Main")> _
    Public Property 会员网站是否启用注册功能() As lbeYesNo
        Get
            Return CType(ParamRecord.WZ_IfStartUsingRegister, lbeYesNo)
        End Get
        Set(ByVal Value As lbeYesNo)
            If ParamRecord.WZ_IfStartUsingRegister <> CByte(Value) Then
                ParamRecord.WZ_IfStartUsingRegister = CByte(Value)
                ParamRecord.Table.Fields("WZ_IfStartUsingRegister").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("快钱帐号"), Browsable(True), Category("Main")> _
    Public Property 快钱帐号() As String
        Get
            Return ParamRecord.WZ_QuickMoneyAccountNo
        End Get
        Set(ByVal Value As String)
            ' VB string inequality treats Nothing and "" as equal, so setting "" over a Nothing
            ' value marks no change.
            If ParamRecord.WZ_QuickMoneyAccountNo <> Value Then
                ParamRecord.WZ_QuickMoneyAccountNo = Value
                ParamRecord.Table.Fields("WZ_QuickMoneyAccountNo").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("Key"), Browsable(True), Category("Main")> _
    Public Property [Key]() As String
        Get
            Return ParamRecord.WZ_Key
        End Get
        Set(ByVal Value As String)
            ' Same comparison rule as the account setter, so Nothing and "" count as equal here
            ' too.
            If ParamRecord.WZ_Key <> Value Then
                ParamRecord.WZ_Key = Value
                ParamRecord.Table.Fields("WZ_Key").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

End Class

End Namespace

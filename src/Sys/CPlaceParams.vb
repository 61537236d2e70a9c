' Wraps a core parameter record in objects a property grid can edit, each showing some of the
' record's columns as typed properties. Every setter compares the new value with the record and
' returns if they match. Otherwise it writes the value to the record member and to the matching
' field of the record's table, then sets Changed to 255. Each subclass constructor fills
' m_FieldList with comma-separated column names, and SubmitExtend passes that list to the record's
' SubmitExtendFields.
Imports VIPCardLibrary.Enums

Namespace Sys
Public MustInherit Class CCoreParameterBase
    Protected m_ParamRecord As CCoreParameterTbl.CCoreParameterRecord
    ''' <summary>
    ''' The constructor starts this at 否 and any setter that changes a value sets it to 255; nothing
    ''' in these classes resets it.
    ''' </summary>
    Public Changed As lbeYesNo
    ''' <summary>
    ''' Stays empty in the base class, so a base-only instance submits nothing.
    ''' </summary>
    Protected m_FieldList As String = ""
    Public Sub New(ByVal oRec As CCoreParameterTbl.CCoreParameterRecord)
        Me.Changed = Enums.lbeYesNo.否
        Me.m_ParamRecord = oRec
    End Sub
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ParamRecord() As CCoreParameterTbl.CCoreParameterRecord
        Get
            Return Me.m_ParamRecord
        End Get
    End Property
    Public Overridable Sub SubmitExtend()
        ' With no field names the record is not called at all.
        If Len(m_FieldList) > 0 Then Me.m_ParamRecord.SubmitExtendFields(m_FieldList)
    End Sub

End Class
''' <summary>
''' Makes the reservation expiry property the one a PropertyGrid selects first.
''' </summary>
<System.ComponentModel.DefaultProperty("预定过期保留时间")> _
Public Class CPlaceParams : Inherits CCoreParameterBase

#Region "User define,Don't change,auto create,locked"
    Public Sub New(ByVal oRec As CCoreParameterTbl.CCoreParameterRecord)
        MyBase.New(oRec)
        ' Names exactly the three columns behind this class's properties, so SubmitExtend covers
        ' every field edited here.
        Me.m_FieldList = "CD_ReserveTimeBeforeFailed,CD_ReserveTimeForSendMsg,CD_StopAfterConsumed"
    End Sub

    <System.ComponentModel.Category("Main"), _
    System.ComponentModel.Description("预定过期保留时间(分钟)"), _
    System.ComponentModel.Browsable(True)> _
    Public Property 预定过期保留时间() As Single
        Get
            Return ParamRecord.CD_ReserveTimeBeforeFailed
        End Get
        Set(ByVal value As Single)
            ' The early comparison leaves Changed untouched when the grid writes back the
            ' unchanged value.
            If ParamRecord.CD_ReserveTimeBeforeFailed <> value Then
                ParamRecord.CD_ReserveTimeBeforeFailed = value
                ' Writing both the record member and the table field keeps the two in step for the
                ' later submit.
                ParamRecord.Table.Fields("CD_ReserveTimeBeforeFailed").Value = value
                Me.Changed = 255
            End If
        End Set
    End Property
    <System.ComponentModel.Category("Main"), _
    System.ComponentModel.Description("预定短信提前多久发送(分钟)"), _
    System.ComponentModel.Browsable(True)> _
    Public Property 预定短信提前多久发送() As Single
        Get
            Return ParamRecord.CD_ReserveTimeForSendMsg
        End Get
        Set(ByVal value As Single)
            If ParamRecord.CD_ReserveTimeForSendMsg <> value Then
                ParamRecord.CD_ReserveTimeForSendMsg = value
                ParamRecord.Table.Fields("CD_ReserveTimeForSendMsg").Value = value
                Me.Changed = 255
            End If
        End Set
    End Property
    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("Main"), _
    System.ComponentModel.Description("结帐后是否设置为停用状态)")> _
    Public Property 结帐后是否设置为停用状态() As Enums.lbeYesNo
        Get
            Return ParamRecord.CD_StopAfterConsumed
        End Get
        Set(ByVal value As Enums.lbeYesNo)
            If ParamRecord.CD_StopAfterConsumed <> value Then
                ParamRecord.CD_StopAfterConsumed = value
                ParamRecord.Table.Fields("CD_StopAfterConsumed").Value = value
                Me.Changed = 255
            End If
        End Set
    End Property
#End Region

End Class
Public Class COrderParams : Inherits CCoreParameterBase
#Region "User define,Don't change,auto create,locked"
    Public Sub New(ByVal oRec As CCoreParameterTbl.CCoreParameterRecord)
        MyBase.New(oRec)
        ' Lists nine columns, while this class exposes only two of them as properties, so
        ' SubmitExtend submits all nine.
        Me.m_FieldList = "DJ_AddCountOrderPrefix,DJ_AddStoreValueOrderPrefix,DJ_CountConsumeOrderPrefix,DJ_MemberConsumeOrderPrefix," + _
       "DJ_OrderDefinedText,DJ_PrinterType,DJ_RejectedOrderPrefix,DJ_ScoleConvertOrderPrefix,DJ_SubStoreValueOrderPrefix"
    End Sub
    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("Main"), _
    System.ComponentModel.Description("单据底部自定义内容")> _
    Public Property 单据底部自定义内容() As String
        Get
            Return ParamRecord.DJ_OrderDefinedText
        End Get
        Set(ByVal value As String)
            ' VB's string <> treats Nothing and "" as equal, so replacing Nothing with "" counts
            ' as no change and leaves Changed as it was.
            If ParamRecord.DJ_OrderDefinedText <> value Then
                ParamRecord.DJ_OrderDefinedText = value
                ParamRecord.Table.Fields("DJ_OrderDefinedText").Value = value
                Me.Changed = 255
            End If
        End Set
    End Property
    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("Main"), _
    System.ComponentModel.Description("打印机类型)")> _
    Public Property 打印机类型() As Enums.lbeDJPrinterType
        Get
            Return ParamRecord.DJ_PrinterType
        End Get
        Set(ByVal value As Enums.lbeDJPrinterType)
            If ParamRecord.DJ_PrinterType <> value Then
                ParamRecord.DJ_PrinterType = value
                ParamRecord.Table.Fields("DJ_PrinterType").Value = value
                Me.Changed = 255
            End If
        End Set
    End Property
#End Region
End Class
End Namespace

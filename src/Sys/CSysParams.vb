' Two parameter views over one CCoreParameterRecord: CConsumeParams covers consumption and
' checkout settings, and CBalanceParams covers the stock warning level, document prefixes and
' transfer rules. Each constructor hands the record to CCoreParameterBase and then sets
' m_FieldList to the comma-separated columns that view owns. Every property reads a typed member
' of ParamRecord and converts it to the type shown to the user. A setter does nothing when the new
' value equals the current one; otherwise it updates the typed member, mirrors the value into the
' matching column of ParamRecord.Table.Fields, and sets Changed. Flags kept as booleans on the
' record are persisted through UpdateBitArrayFieldVal(0) instead, and the Browsable, Category and
' Description attributes place each property under "Main" in components that honour them, such as
' a property grid.
Imports VIPCardLibrary.Enums

Namespace Sys
''' <summary>
''' 消费处理参数
''' </summary>
Public Class CConsumeParams
    Inherits VIPCardLibrary.Sys.CCoreParameterBase

    ''' <summary>
    ''' Takes the parameter record these properties read and write, and hands it unchanged to the
    ''' base constructor before the field list is set.
    ''' </summary>
    Public Sub New(ByVal oRec As CCoreParameterTbl.CCoreParameterRecord)

        MyBase.New(oRec)

        ' Column names are joined by commas with no spaces and no trailing comma. Most of them
        ' also appear as Table.Fields.Item keys in the setters below. XF_PaymentName has no
        ' property in this class, and BitArray1 is listed while the last three properties have no
        ' column of their own and go through UpdateBitArrayFieldVal instead.
        Dim _FieldList As String = _
            "XF_AllowFITConsume," & _
            "XF_AllowModifyConsumedTime," & _
            "XF_AllowModifyTotalAmount," & _
            "XF_AllowModifyUnitPrice," & _
            "XF_ConsumedAmountDecimalSetup," & _
            "XF_ConsumedScoreDecimalSetup," & _
            "XF_DaysWarnMemberCutOffDate," & _
            "XF_IfConsumeWhenNoBalance," & _
            "XF_IfFITConsumeDiscount," & _
            "XF_IfScoreAccordingToUnitPrice," & _
            "XF_IfStartScoreConsume," & _
            "XF_IfSubScoreAccordingToShop," & _
            "XF_MaxStoredValToMoneyScale," & _
            "XF_MaxScoreToMoneyScale," & _
            "XF_PaymentName," & _
            "XF_ScoreToMoneyValue," & _
            "XF_StoredValToMoneyScale," & _
            "XF_MemberGradeMinDiscount," & _
            "XF_CheckOutFormOption," & _
            "BitArray1"
        ' This is assigned after MyBase.New returns, so code running inside the base constructor
        ' cannot see this list yet.
        MyBase.m_FieldList = _FieldList
    End Sub

    ''' <summary>
    ''' 允许修改单价
    ''' </summary>
    <System.ComponentModel.Description("是否允许修改单价")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 是否允许修改单价() As VIPCardLibrary.Enums.lbeYesNo
        Get
            ' The stored byte is cast to the enum without a range check, so a byte that matches no
            ' lbeYesNo member comes back as an unnamed enum value.
            Return CType(Me.ParamRecord.XF_AllowModifyUnitPrice, VIPCardLibrary.Enums.lbeYesNo)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            ' The byte comparison comes first, so assigning the current value again changes
            ' nothing, not even Changed.
            If ParamRecord.XF_AllowModifyUnitPrice <> CByte(Value) Then
                ParamRecord.XF_AllowModifyUnitPrice = CByte(Value)
                ' Both the typed record member and the raw table column are written; the member
                ' receives the byte and the column receives the enum itself. Every column-backed
                ' setter in both classes keeps this double write so the two stay in step.
                ParamRecord.Table.Fields.Item("XF_AllowModifyUnitPrice").Value = Value
                ' Changed is set to the byte 255 cast to lbeYesNo, which is the same value used by
                ' every setter in both classes.
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 消费折后金额小数位设置
    ''' </summary>
    <System.ComponentModel.Description("消费折后金额小数位设置")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 消费折后金额小数位设置() As Enums.lbeDecimalSetup
        Get
            Return CType(Me.ParamRecord.XF_ConsumedAmountDecimalSetup, VIPCardLibrary.Enums.lbeDecimalSetup)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeDecimalSetup)
            ' The value is compared and stored as the enum directly, unlike the yes/no settings,
            ' which go through CByte.
            If Me.ParamRecord.XF_ConsumedAmountDecimalSetup <> Value Then
                Me.ParamRecord.XF_ConsumedAmountDecimalSetup = Value
                Me.ParamRecord.Table.Fields.Item("XF_ConsumedAmountDecimalSetup").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 消费积分小数位设置
    ''' </summary>
    <System.ComponentModel.Description("消费积分小数位设置)")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 消费积分小数位设置() As Byte
        Get
            ' This setting is shown as a plain Byte rather than the enum used by 消费折后金额小数位设置, so
            ' the user edits a number; CByte narrows whatever the record holds.
            Return CByte(Me.ParamRecord.XF_ConsumedScoreDecimalSetup)
        End Get
        Set(ByVal Value As Byte)
            If CByte(Me.ParamRecord.XF_ConsumedScoreDecimalSetup) <> Value Then
                ' CType to lbeDecimalSetup performs no range check, so a byte with no matching
                ' member, for example 9, is stored as 9.
                Me.ParamRecord.XF_ConsumedScoreDecimalSetup = CType(Value, VIPCardLibrary.Enums.lbeDecimalSetup)
                ' Unlike the member, the column receives the Byte itself rather than the enum.
                Me.ParamRecord.Table.Fields.Item("XF_ConsumedScoreDecimalSetup").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 是否允许修改消费时间
    ''' </summary>
    <System.ComponentModel.Description("允许修改消费时间")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 允许修改消费时间() As VIPCardLibrary.Enums.lbeYesNo
        Get
            Return CType(Me.ParamRecord.XF_AllowModifyConsumedTime, VIPCardLibrary.Enums.lbeYesNo)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            If ParamRecord.XF_AllowModifyConsumedTime <> CByte(Value) Then
                Me.ParamRecord.XF_AllowModifyConsumedTime = CByte(Value)
                ParamRecord.Table.Fields.Item("XF_AllowModifyConsumedTime").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 储值最大兑现比例 0～1之间
    ''' </summary>
    <System.ComponentModel.Description("储值最大兑现比例 0～1之间)")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 储值兑现上限比例() As String
        Get
            ' The scale is exposed as text. CType formats the stored number using the current
            ' culture, so the decimal separator shown depends on the machine's settings.
            Return CType(Me.ParamRecord.XF_MaxStoredValToMoneyScale, String)
        End Get
        Set(ByVal Value As String)
            ' The text is parsed twice: to Double for this comparison and to Single for storage.
            ' Text that does not parse as a number throws InvalidCastException here, before the
            ' record, the column or Changed is touched.
            If Me.ParamRecord.XF_MaxStoredValToMoneyScale <> CType(Value, Double) Then
                Me.ParamRecord.XF_MaxStoredValToMoneyScale = CType(Value, Single)
                ' The column gets the text exactly as entered, so it can carry more digits than
                ' the Single written to the record member. For example, "0.123456789" is kept
                ' whole in the column, while the member keeps about seven significant digits.
                ParamRecord.Table.Fields.Item("XF_MaxStoredValToMoneyScale").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 储值兑现比例 100表示1:1)
    ''' </summary>
    <System.ComponentModel.Description("储值兑现比例 100表示1:1)")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 储值兑现比例() As String
        Get
            Return CType(Me.ParamRecord.XF_StoredValToMoneyScale, String)
        End Get
        Set(ByVal Value As String)
            ' As with 储值兑现上限比例, the text is parsed to Double to compare and to Single to store,
            ' and the column keeps the original text.
            If Me.ParamRecord.XF_StoredValToMoneyScale <> CType(Value, Double) Then
                Me.ParamRecord.XF_StoredValToMoneyScale = CType(Value, Single)
                ParamRecord.Table.Fields.Item("XF_StoredValToMoneyScale").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 是否允许散客消费
    ''' </summary>
    <System.ComponentModel.Description("是否允许散客消费")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 是否允许散客消费() As VIPCardLibrary.Enums.lbeYesNo
        Get
            Return CType(Me.ParamRecord.XF_AllowFITConsume, VIPCardLibrary.Enums.lbeYesNo)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            If ParamRecord.XF_AllowFITConsume <> CByte(Value) Then
                Me.ParamRecord.XF_AllowFITConsume = CByte(Value)
                ParamRecord.Table.Fields.Item("XF_AllowFITConsume").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 是否允许修改总金额
    ''' </summary>
    <System.ComponentModel.Description("是否允许修改总金额")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 是否允许修改总金额() As VIPCardLibrary.Enums.lbeYesNo
        Get
            Return CType(Me.ParamRecord.XF_AllowModifyTotalAmount, VIPCardLibrary.Enums.lbeYesNo)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            If ParamRecord.XF_AllowModifyTotalAmount <> CByte(Value) Then
                Me.ParamRecord.XF_AllowModifyTotalAmount = CByte(Value)
                ParamRecord.Table.Fields.Item("XF_AllowModifyTotalAmount").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 获取积分是否根据单价变化
    ''' </summary>
    <System.ComponentModel.Description("获取积分是否根据单价变化")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 获取积分是否根据单价变化() As VIPCardLibrary.Enums.lbeYesNo
        Get
            Return CType(Me.ParamRecord.XF_IfScoreAccordingToUnitPrice, VIPCardLibrary.Enums.lbeYesNo)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            If ParamRecord.XF_IfScoreAccordingToUnitPrice <> CByte(Value) Then
                Me.ParamRecord.XF_IfScoreAccordingToUnitPrice = CByte(Value)
                ParamRecord.Table.Fields.Item("XF_IfScoreAccordingToUnitPrice").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 是否开启积分消费
    ''' </summary>
    <System.ComponentModel.Description("获取积分是否根据单价变化")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 是否开启积分消费() As VIPCardLibrary.Enums.lbeYesNo
        Get
            Return CType(Me.ParamRecord.XF_IfStartScoreConsume, VIPCardLibrary.Enums.lbeYesNo)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            If ParamRecord.XF_IfStartScoreConsume <> CByte(Value) Then
                Me.ParamRecord.XF_IfStartScoreConsume = CByte(Value)
                ParamRecord.Table.Fields.Item("XF_IfStartScoreConsume").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 库存不足是否消费
    ''' </summary>
    <System.ComponentModel.Description("获取积分是否根据单价变化")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 库存不足是否消费() As VIPCardLibrary.Enums.lbeYesNo
        Get
            Return CType(Me.ParamRecord.XF_IfConsumeWhenNoBalance, VIPCardLibrary.Enums.lbeYesNo)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            If ParamRecord.XF_IfConsumeWhenNoBalance <> CByte(Value) Then
                Me.ParamRecord.XF_IfConsumeWhenNoBalance = CByte(Value)
                ParamRecord.Table.Fields.Item("XF_IfConsumeWhenNoBalance").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 积分抵现上限比例 0～1之间
    ''' </summary>
    <System.ComponentModel.Description("积分抵现上限比例 0～1之间")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 积分抵现上限比例() As String
        Get
            Return CType(Me.ParamRecord.XF_MaxScoreToMoneyScale, String)
        End Get
        Set(ByVal Value As String)
            ' This uses the same parsing path as the stored-value scales: non-numeric text throws
            ' before anything changes, the record keeps the Single, and the column keeps the text.
            If Me.ParamRecord.XF_MaxScoreToMoneyScale <> CType(Value, Double) Then
                Me.ParamRecord.XF_MaxScoreToMoneyScale = CType(Value, Single)
                ParamRecord.Table.Fields.Item("XF_MaxScoreToMoneyScale").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 禁止各店之间会员共享
    ''' </summary>
    <System.ComponentModel.Description("禁止各店之间会员共享")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 禁止各店之间会员共享() As VIPCardLibrary.Enums.lbeYesNo
        Get
            Return CType(Me.ParamRecord.XF_IfSubScoreAccordingToShop, VIPCardLibrary.Enums.lbeYesNo)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            If ParamRecord.XF_IfSubScoreAccordingToShop <> CByte(Value) Then
                Me.ParamRecord.XF_IfSubScoreAccordingToShop = CByte(Value)
                ParamRecord.Table.Fields.Item("XF_IfSubScoreAccordingToShop").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 积分换金额比例 100表示，100积分换1元
    ''' </summary>
    <System.ComponentModel.Description("积分抵现值,100表示,100积分换1元")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 积分抵现值() As Single
        Get
            Return Me.ParamRecord.XF_ScoreToMoneyValue
        End Get
        Set(ByVal Value As Single)
            ' Single is compared with Single, so exact equality decides. Setting 100 over 100
            ' leaves Changed alone, while 100.0001 counts as a change.
            If Me.ParamRecord.XF_ScoreToMoneyValue <> Value Then
                Me.ParamRecord.XF_ScoreToMoneyValue = Value
                ParamRecord.Table.Fields.Item("XF_ScoreToMoneyValue").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 提前多少天提醒会员到期)
    ''' </summary>
    <System.ComponentModel.Description("提前多少天提醒会员到期)")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 提前多少天提醒会员到期() As Single
        Get
            Return Me.ParamRecord.XF_DaysWarnMemberCutOffDate
        End Get
        Set(ByVal Value As Single)
            If Me.ParamRecord.XF_DaysWarnMemberCutOffDate <> Value Then
                ' CInt rounds to the nearest whole day, with halves going to the even neighbour
                ' (7.5 becomes 8, 6.5 becomes 6). Only that whole number reaches the record
                ' member.
                Me.ParamRecord.XF_DaysWarnMemberCutOffDate = CInt(Value)
                ' The column is given the unrounded Single, so after entering 7.6 the column holds
                ' 7.6, while the member and the getter report 8.
                ParamRecord.Table.Fields.Item("XF_DaysWarnMemberCutOffDate").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 散客消费是否打折
    ''' </summary>
    <System.ComponentModel.Description("散客消费是否打折")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 散客消费是否打折() As VIPCardLibrary.Enums.lbeYesNo
        Get
            Return CType(Me.ParamRecord.XF_IfFITConsumeDiscount, VIPCardLibrary.Enums.lbeYesNo)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            If ParamRecord.XF_IfFITConsumeDiscount <> CByte(Value) Then
                Me.ParamRecord.XF_IfFITConsumeDiscount = CByte(Value)
                ParamRecord.Table.Fields.Item("XF_IfFITConsumeDiscount").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 会员级别最低折扣%)
    ''' </summary>
    <System.ComponentModel.Description("会员级别最低折扣%)")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 会员级别最低折扣() As Single
        Get
            ' The percentage is read and written without conversion, and no bounds are applied to
            ' it here.
            Return Me.ParamRecord.XF_MemberGradeMinDiscount
        End Get
        Set(ByVal Value As Single)
            If Me.ParamRecord.XF_MemberGradeMinDiscount <> Value Then
                Me.ParamRecord.XF_MemberGradeMinDiscount = Value
                ParamRecord.Table.Fields.Item("XF_MemberGradeMinDiscount").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 消费收银界面选项
    ''' </summary>
    <System.ComponentModel.Description("消费收银界面选项")> _
   <System.ComponentModel.Category("Main")> _
   <System.ComponentModel.Browsable(True)> _
    Public Property 消费收银界面选项() As VIPCardLibrary.Enums.lbeCheckOutFormOpion
        Get
            Return CType(Me.ParamRecord.XF_CheckOutFormOption, VIPCardLibrary.Enums.lbeCheckOutFormOpion)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeCheckOutFormOpion)
            ' The value is compared directly as the enum; the CType on the next line only restates
            ' the type of Value.
            If Me.ParamRecord.XF_CheckOutFormOption <> Value Then
                Me.ParamRecord.XF_CheckOutFormOption = CType(Value, VIPCardLibrary.Enums.lbeCheckOutFormOpion)
                ParamRecord.Table.Fields.Item("XF_CheckOutFormOption").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 支付方式界面选项)
    ''' </summary>
    <System.ComponentModel.Description("支付方式界面选项)")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Category("Main")> _
    Public Property 支付方式界面选项() As VIPCardLibrary.Enums.lbePayoutFormOption
        Get
            ' This choice has no column of its own. It is derived from the boolean
            ' EnableSimplePayMode: True gives 简洁支付界面 and False gives 普通支付界面. IIf returns Object,
            ' so the result goes through CByte and then an implicit conversion back to the enum.
            Return ( _
                CByte( _
                IIf((Me.ParamRecord.EnableSimplePayMode), _
                VIPCardLibrary.Enums.lbePayoutFormOption.简洁支付界面, _
                VIPCardLibrary.Enums.lbePayoutFormOption.普通支付界面) _
                ))
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbePayoutFormOption)
            ' The current option is rebuilt from the boolean exactly as the getter does it, so the
            ' comparison below is between two enum values rather than against a stored byte.
            Dim b As VIPCardLibrary.Enums.lbePayoutFormOption = CType(CByte(IIf((ParamRecord.EnableSimplePayMode), _
                lbePayoutFormOption.简洁支付界面, _
                lbePayoutFormOption.普通支付界面)), _
                lbePayoutFormOption)
            If b <> Value Then
                ' Only 简洁支付界面 turns the flag on. Every other value turns it off, including any
                ' other member lbePayoutFormOption may have, and will read back as 普通支付界面.
                ParamRecord.EnableSimplePayMode = CType(IIf( _
                    Value = lbePayoutFormOption.简洁支付界面, _
                    True, False), Boolean)
                ' Nothing is written to Table.Fields by name here. The flag goes through
                ' UpdateBitArrayFieldVal(0) on the record instead, the same call with the same
                ' index used by the two flag properties below, and Changed is set only after it.
                ParamRecord.UpdateBitArrayFieldVal(0)
                Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 储值不足是否允许欠钱消费（储值为负）
    ''' </summary>
    <System.ComponentModel.Description("储值不足是否允许欠钱消费（储值为负）")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 储值不足是否允许欠钱消费() As VIPCardLibrary.Enums.lbeYesNo
        Get
            ' Maps the boolean AllowConsumeIfNoStoredVal to 是 or 否. CByte turns IIf's Object
            ' result into a byte that converts implicitly to lbeYesNo.
            Return CByte(IIf(ParamRecord.AllowConsumeIfNoStoredVal, _
                lbeYesNo.是, _
                lbeYesNo.否))
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            ' Only 是 maps to True; 否 and any other byte, such as 2, map to False.
            Dim b As Boolean = CType(IIf(Value = lbeYesNo.是, _
                           True, False), Boolean)
            ' The comparison is done on booleans, so a value that maps to the current state
            ' changes nothing. For example, assigning 否 when the flag is already False has no
            ' effect.
            If ParamRecord.AllowConsumeIfNoStoredVal <> b Then
                ParamRecord.AllowConsumeIfNoStoredVal = b
                ParamRecord.UpdateBitArrayFieldVal(0)
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' [禁止修改快速消费积分折扣]
    ''' </summary>
    <System.ComponentModel.Description("[禁止修改快速消费积分折扣]")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 禁止修改快速消费积分折扣() As VIPCardLibrary.Enums.lbeYesNo
        Get
            ' This uses the same boolean-to-enum mapping as 储值不足是否允许欠钱消费, applied to
            ' StopChangeQuickConsOption.
            Return CByte(IIf( _
                ParamRecord.StopChangeQuickConsOption, _
                lbeYesNo.是, _
                lbeYesNo.否))
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            Dim b As Boolean = CType(IIf(Value = lbeYesNo.是, _
                           True, False), Boolean)
            ' An unchanged flag returns before UpdateBitArrayFieldVal, so no bit-array update runs
            ' for an assignment that changes nothing.
            If ParamRecord.StopChangeQuickConsOption <> b Then
                ParamRecord.StopChangeQuickConsOption = b
                ParamRecord.UpdateBitArrayFieldVal(0)
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

End Class


''' <summary>
''' 结存参数
''' </summary>
Public Class CBalanceParams
    Inherits VIPCardLibrary.Sys.CCoreParameterBase

    ''' <summary>
    ''' Builds the stock and balance view over the same kind of record as CConsumeParams, with its
    ''' own list of KC_ columns.
    ''' </summary>
    Public Sub New(ByVal oRec As CCoreParameterTbl.CCoreParameterRecord)

        MyBase.New(oRec)

        ' None of this view's properties go through UpdateBitArrayFieldVal, so no BitArray1 entry
        ' appears here; each property writes its own named column.
        Dim _FieldList As String = _
            "KC_AllowChangeShopInAreas," & _
            "KC_CallInOrderPrefix," & _
            "KC_CallOrderPrefix," & _
            "KC_CallOutOrderPrefix," & _
            "KC_CallInOrderPrefix," & _
            "KC_ConsumedItemCalcType," & _
            "KC_MinWarnLtd," & _
            "KC_PanDianOrderPrefix," & _
            "KC_PurchaseInOrderPrefix," & _
            "KC_PurchaseOutOrderPrefix"

        ' As in CConsumeParams, the list is set only after the base constructor has run.
        MyBase.m_FieldList = _FieldList
    End Sub

    ''' <summary>
    ''' 库存预警值
    ''' </summary>
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Description("库存预警值")> _
    <System.ComponentModel.Category("Main")> _
    Public Property 库存预警值() As Single
        Get
            ' The warning threshold is a Single compared by exact equality, and no minimum or
            ' maximum is applied to it.
            Return Me.ParamRecord.KC_MinWarnLtd
        End Get
        Set(ByVal Value As Single)
            If Me.ParamRecord.KC_MinWarnLtd <> Value Then
                Me.ParamRecord.KC_MinWarnLtd = Value
                Me.ParamRecord.Table.Fields.Item("KC_MinWarnLtd").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 调拨单据号
    ''' </summary>
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Description("调拨单据号")> _
    <System.ComponentModel.Browsable(True)> _
   Public Property 调拨单据号() As String
        Get
            Return ParamRecord.KC_CallOrderPrefix
        End Get
        Set(ByVal Value As String)
            ' The <> comparison on strings follows the Option Compare setting in effect for this
            ' file. Whether a case-only edit of a prefix counts as a change depends on that
            ' setting.
            If Me.ParamRecord.KC_CallOrderPrefix <> Value Then
                Me.ParamRecord.KC_CallOrderPrefix = Value
                Me.ParamRecord.Table.Fields.Item("KC_CallOrderPrefix").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 盘点单据号
    ''' </summary>
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Description("盘点单据号")> _
    <System.ComponentModel.Category("Main")> _
    Public Property 盘点单据号() As String
        Get
            Return ParamRecord.KC_PanDianOrderPrefix
        End Get
        Set(ByVal Value As String)
            If Me.ParamRecord.KC_PanDianOrderPrefix <> Value Then
                Me.ParamRecord.KC_PanDianOrderPrefix = Value
                Me.ParamRecord.Table.Fields.Item("KC_PanDianOrderPrefix").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 采购进货单据前缀
    ''' </summary>
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Description("采购进货单据前缀")> _
    <System.ComponentModel.Browsable(True)> _
   Public Property 采购进货单据前缀() As String
        Get
            Return ParamRecord.KC_PurchaseInOrderPrefix
        End Get
        Set(ByVal Value As String)
            If Me.ParamRecord.KC_PurchaseInOrderPrefix <> Value Then
                Me.ParamRecord.KC_PurchaseInOrderPrefix = Value
                Me.ParamRecord.Table.Fields.Item("KC_PurchaseInOrderPrefix").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 采购退货单据前缀
    ''' </summary>
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Description("采购退货单据前缀")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 采购退货单据前缀() As String
        Get
            Return ParamRecord.KC_PurchaseOutOrderPrefix
        End Get
        Set(ByVal Value As String)
            If Me.ParamRecord.KC_PurchaseOutOrderPrefix <> Value Then
                Me.ParamRecord.KC_PurchaseOutOrderPrefix = Value
                Me.ParamRecord.Table.Fields.Item("KC_PurchaseOutOrderPrefix").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 消费项目价格计算类型
    ''' </summary>
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Description("消费项目价格计算类型")> _
    <System.ComponentModel.Browsable(True)> _
   Public Property 消费项目价格计算类型() As VIPCardLibrary.Enums.lbeConsumedItemCalcType
        Get
            ' The value is returned without an explicit CType, relying on an implicit conversion
            ' from the record member's type to lbeConsumedItemCalcType.
            Return ParamRecord.KC_ConsumedItemCalcType
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeConsumedItemCalcType)
            If Me.ParamRecord.KC_ConsumedItemCalcType <> Value Then
                Me.ParamRecord.KC_ConsumedItemCalcType = Value
                Me.ParamRecord.Table.Fields.Item("KC_ConsumedItemCalcType").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 是否允许跨区域调拨
    ''' </summary>
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Description("是否允许跨区域调拨")> _
    <System.ComponentModel.Category("Main")> _
    Public Property 是否允许跨区域调拨() As VIPCardLibrary.Enums.lbeYesNo
        Get
            Return CType(Me.ParamRecord.KC_AllowChangeShopInAreas, VIPCardLibrary.Enums.lbeYesNo)
        End Get
        Set(ByVal Value As VIPCardLibrary.Enums.lbeYesNo)
            ' Both sides are narrowed to Byte before comparing, whereas the consumption flags
            ' compare the record member against CByte(Value) only.
            If CByte(Me.ParamRecord.KC_AllowChangeShopInAreas) <> CByte(Value) Then
                Me.ParamRecord.KC_AllowChangeShopInAreas = CByte(Value)
                Me.ParamRecord.Table.Fields.Item("KC_AllowChangeShopInAreas").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter and setter follow the same compare, write, mirror and flag steps as 调拨单据号, but
    ''' target KC_CallInOrderPrefix.
    ''' </summary>
    <System.ComponentModel.Description("调入货品单据前缀")> _
    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property 调入货品单据前缀() As String
        Get
            Return ParamRecord.KC_CallInOrderPrefix
        End Get
        Set(ByVal Value As String)
            If Me.ParamRecord.KC_CallInOrderPrefix <> Value Then
                Me.ParamRecord.KC_CallInOrderPrefix = Value
                Me.ParamRecord.Table.Fields.Item("KC_CallInOrderPrefix").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

    <System.ComponentModel.Category("Main")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Description("[调出货品单据前缀]")> _
    Public Property 调出货品单据前缀() As String
        Get
            Return ParamRecord.KC_CallOutOrderPrefix
        End Get
        Set(ByVal Value As String)
            If Me.ParamRecord.KC_CallOutOrderPrefix <> Value Then
                Me.ParamRecord.KC_CallOutOrderPrefix = Value
                ' The column is keyed by its literal name. Renaming the column means changing this
                ' string, the member access above, and the entry in the constructor's field list
                ' together.
                Me.ParamRecord.Table.Fields.Item("KC_CallOutOrderPrefix").Value = Value
                Me.Changed = CType(255, lbeYesNo)
            End If
        End Set
    End Property

End Class

End Namespace

Imports System.ComponentModel
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Enums


Namespace Sys

''' <summary>
''' General operating rules page. Yes/no options are stored as bytes and read back by a plain cast,
''' so any stored byte comes back, even one that is not a defined lbeYesNo member.
''' </summary>
Public Class COtherParams
    Inherits VIPCardLibrary.Sys.CCoreParameterBase

    ''' <summary>
    ''' MyBase.New receives the record first, and m_FieldList is set only after that. The list names
    ''' the column of every property below, and each name appears once. A new property needs its
    ''' column added here, spelled exactly as in its Table.Fields call.
    ''' </summary>
    Public Sub New(ByVal oRec As CCoreParameterTbl.CCoreParameterRecord)
        MyBase.New(oRec)
        ' Every segment ends with a comma before the line continuation. Dropping one joins two
        ' field names into a single unknown name.
        m_FieldList = "QT_AllowCodeRepeated,QT_AllowCountingTimeConsumeWarn,QT_AllowEnterCardNoManual," & _
            "QT_AllowPhoneNoRepeated,QT_AllowQuickConsumeScore,QT_CountConsumeUnitText," & _
            "QT_DayCheckOutTimeDot,QT_LoginWithSafeChecking,QT_MemberGradeAutoRaise," & _
            "QT_MemberRechargeMode,QT_MsgPostfix,QT_PhoneMsgInsertTimeSection,QT_RepeatSendInMsg," & _
            "QT_ReportSendOutMsg,QT_AllowChangeIntroducer"
    End Sub

    <Description("计次消费单位"), Browsable(True), Category("Main")> _
    Public Property 计次消费单位() As String
        Get
            ' The typed field is returned as it is, with no trimming or substitution. Whatever the
            ' record holds, including Nothing, reaches the caller.
            Return ParamRecord.QT_CountConsumeUnitText
        End Get
        Set(ByVal Value As String)
            ' The text is stored as given. The comparison follows the project's Option Compare
            ' setting.
            If ParamRecord.QT_CountConsumeUnitText <> Value Then
                ' The typed field is written before the Table.Fields column. If the column lookup
                ' or assignment throws, the typed field already holds the new text and Changed is
                ' left as it was.
                ParamRecord.QT_CountConsumeUnitText = Value
                ParamRecord.Table.Fields("QT_CountConsumeUnitText").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("日结帐时间点"), Browsable(True), Category("Main")> _
    Public Property 日结帐时间点() As Date
        Get
            ' Date is a value type, so the caller gets a copy. Changing that copy does not touch
            ' the record unless it is assigned back through the setter.
            Return ParamRecord.QT_DayCheckOutTimeDot
        End Get
        Set(ByVal Value As Date)
            ' Date <> compares the full date and time. A different calendar day with the same
            ' clock time, or a difference of one second, counts as a change.
            If ParamRecord.QT_DayCheckOutTimeDot <> Value Then
                ' The write order is the same as in the other setters: typed field, then column,
                ' then Changed.
                ParamRecord.QT_DayCheckOutTimeDot = Value
                ParamRecord.Table.Fields("QT_DayCheckOutTimeDot").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("是否允许手动输入卡号"), Browsable(True), Category("Main")> _
    Public Property 是否允许手动输入卡号() As lbeYesNo
        Get
            ' CType here and CByte in the setter convert in opposite directions. A value that is
            ' read and then assigned back unchanged compares equal as a byte and leaves Changed
            ' untouched.
            Return CType(ParamRecord.QT_AllowEnterCardNoManual, lbeYesNo)
        End Get
        Set(ByVal Value As lbeYesNo)
            ' Same pattern as every setter in these pages: write only on a real change, so Changed
            ' becomes Yes only then. Nothing here sets it back to No. Both the typed field and the
            ' Table.Fields column are updated, so readers of either see the new value.
            If ParamRecord.QT_AllowEnterCardNoManual <> CByte(Value) Then
                ' The comparison above already ran CByte(Value). With default overflow checking,
                ' an lbeYesNo value below 0 or above 255 throws OverflowException there, before
                ' anything is written.
                ParamRecord.QT_AllowEnterCardNoManual = CByte(Value)
                ' The column receives the enum value itself, while the typed field received the
                ' byte from CByte. Both hold the same number in different types.
                ParamRecord.Table.Fields("QT_AllowEnterCardNoManual").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("编码是否支持重复"), Browsable(True), Category("Main")> _
    Public Property 编码是否支持重复() As lbeYesNo
        Get
            Return CType(ParamRecord.QT_AllowCodeRepeated, lbeYesNo)
        End Get
        Set(ByVal Value As lbeYesNo)
            ' Example: the record holds 0 and Value is lbeYesNo value 1. The bytes differ, so 1 is
            ' written to the field and the column, and Changed becomes Yes. Assigning 1 again then
            ' skips the write.
            If ParamRecord.QT_AllowCodeRepeated <> CByte(Value) Then
                ParamRecord.QT_AllowCodeRepeated = CByte(Value)
                ParamRecord.Table.Fields("QT_AllowCodeRepeated").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("重复发送呼入挂机短信"), Browsable(True), Category("Main")> _
    Public Property 重复发送呼入挂机短信() As lbeYesNo
        Get
            Return CType(ParamRecord.QT_RepeatSendInMsg, lbeYesNo)
        End Get
        Set(ByVal Value As lbeYesNo)
            If ParamRecord.QT_RepeatSendInMsg <> CByte(Value) Then
                ParamRecord.QT_RepeatSendInMsg = CByte(Value)
                ParamRecord.Table.Fields("QT_RepeatSendInMsg").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("重复发送呼出挂机短信"), Browsable(True), Category("Main")> _
    Public Property 重复发送呼出挂机短信() As lbeYesNo
        Get
            ' The getter, the setter, the Fields string and m_FieldList all name
            ' QT_ReportSendOutMsg. A rename must change all four together.
            Return CType(ParamRecord.QT_ReportSendOutMsg, lbeYesNo)
        End Get
        Set(ByVal Value As lbeYesNo)
            If ParamRecord.QT_ReportSendOutMsg <> CByte(Value) Then
                ParamRecord.QT_ReportSendOutMsg = CByte(Value)
                ParamRecord.Table.Fields("QT_ReportSendOutMsg").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("手机号是否允许重复"), Browsable(True), Category("Main")> _
    Public Property 手机号是否允许重复() As lbeYesNo
        Get
            ' A stored byte outside the lbeYesNo members still comes back through CType, and the
            ' setter compares it as a number.
            Return CType(ParamRecord.QT_AllowPhoneNoRepeated, lbeYesNo)
        End Get
        Set(ByVal Value As lbeYesNo)
            If ParamRecord.QT_AllowPhoneNoRepeated <> CByte(Value) Then
                ParamRecord.QT_AllowPhoneNoRepeated = CByte(Value)
                ParamRecord.Table.Fields("QT_AllowPhoneNoRepeated").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("快速消费输入积分"), Browsable(True), Category("Main")> _
    Public Property 快速消费输入积分() As lbeYesNo
        Get
            Return CType(ParamRecord.QT_AllowQuickConsumeScore, lbeYesNo)
        End Get
        Set(ByVal Value As lbeYesNo)
            ' Only a byte difference counts as a change here. Re-selecting the current option does
            ' not set Changed.
            If ParamRecord.QT_AllowQuickConsumeScore <> CByte(Value) Then
                ParamRecord.QT_AllowQuickConsumeScore = CByte(Value)
                ParamRecord.Table.Fields("QT_AllowQuickConsumeScore").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("手机号是否允许重复"), Browsable(True), Category("Main")> _
    Public Property 会员级别自动升级() As lbeYesNo
        Get
            Return CType(ParamRecord.QT_MemberGradeAutoRaise, lbeYesNo)
        End Get
        Set(ByVal Value As lbeYesNo)
            If ParamRecord.QT_MemberGradeAutoRaise <> CByte(Value) Then
                ParamRecord.QT_MemberGradeAutoRaise = CByte(Value)
                ParamRecord.Table.Fields("QT_MemberGradeAutoRaise").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("刷卡是否启用安全认证"), Browsable(True), Category("Main")> _
    Public Property 刷卡是否启用安全认证() As lbeYesNo
        Get
            ' The getter and the setter convert in the same way as the other yes/no pages: CType
            ' on the way out, CByte on the way in.
            Return CType(ParamRecord.QT_LoginWithSafeChecking, lbeYesNo)
        End Get
        Set(ByVal Value As lbeYesNo)
            If ParamRecord.QT_LoginWithSafeChecking <> CByte(Value) Then
                ParamRecord.QT_LoginWithSafeChecking = CByte(Value)
                ParamRecord.Table.Fields("QT_LoginWithSafeChecking").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("计时消费是否弹出提示"), Browsable(True), Category("Main")> _
    Public Property 计时消费是否弹出提示() As lbeYesNo
        Get
            Return CType(ParamRecord.QT_AllowCountingTimeConsumeWarn, lbeYesNo)
        End Get
        Set(ByVal Value As lbeYesNo)
            ' Reaching this line requires the stored byte and CByte(Value) to differ.
            If ParamRecord.QT_AllowCountingTimeConsumeWarn <> CByte(Value) Then
                ParamRecord.QT_AllowCountingTimeConsumeWarn = CByte(Value)
                ParamRecord.Table.Fields("QT_AllowCountingTimeConsumeWarn").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("短信后缀"), Browsable(True), Category("Main")> _
    Public Property 短信后缀() As String
        Get
            ' The setter stores its value without trimming, so leading or trailing spaces entered
            ' here stay part of the suffix.
            Return ParamRecord.QT_MsgPostfix
        End Get
        Set(ByVal Value As String)
            ' The comparison follows the project's Option Compare setting. Under Binary, an edit
            ' that only changes letter case counts as a change.
            If ParamRecord.QT_MsgPostfix <> Value Then
                ParamRecord.QT_MsgPostfix = Value
                ParamRecord.Table.Fields("QT_MsgPostfix").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("手机短信插入时段类型"), Browsable(True), Category("Main")> _
    Public Property 手机短信插入时段类型() As Integer
        Get
            ' Returned exactly as stored. A value set through the setter comes back unchanged,
            ' whatever its range.
            Return ParamRecord.QT_PhoneMsgInsertTimeSection
        End Get
        Set(ByVal Value As Integer)
            ' There is no range check here. Any Integer is stored as given.
            If ParamRecord.QT_PhoneMsgInsertTimeSection <> Value Then
                ParamRecord.QT_PhoneMsgInsertTimeSection = Value
                ParamRecord.Table.Fields("QT_PhoneMsgInsertTimeSection").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("会员充值模式"), Browsable(True), Category("Main")> _
    Public Property 会员充值模式() As lbeMemberStoreMode
        Get
            ' The read converts the stored field to lbeMemberStoreMode, and the setter converts to
            ' lbeMemberRechargeMode before writing. The two enum types meet only through their
            ' numbers. Example: lbeMemberStoreMode value 2 assigned here is written as 2 and read
            ' back as lbeMemberStoreMode value 2.
            Return CType(ParamRecord.QT_MemberRechargeMode, lbeMemberStoreMode)
        End Get
        Set(ByVal Value As lbeMemberStoreMode)
            If ParamRecord.QT_MemberRechargeMode <> Value Then
                ParamRecord.QT_MemberRechargeMode = CType(Value, lbeMemberRechargeMode)
                ' The column gets the lbeMemberStoreMode value, while the typed field got the
                ' lbeMemberRechargeMode conversion. Both carry the same number.
                ParamRecord.Table.Fields("QT_MemberRechargeMode").Value = Value
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("是否允许修改推荐人"), Browsable(True), Category("Main")> _
    Public Property 是否允许修改推荐人() As lbeYesNo
        Get
            ' Unlike the other yes/no getters, there is no explicit CType here. The conversion
            ' from the field to lbeYesNo follows the compiler's implicit conversion rules.
            Return ParamRecord.QT_AllowChangeIntroducer
        End Get
        Set(ByVal Value As lbeYesNo)
            ' Likewise, there is no CByte here. The comparison and the assignment both use
            ' implicit conversion between the field type and lbeYesNo.
            If ParamRecord.QT_AllowChangeIntroducer <> Value Then
                ParamRecord.QT_AllowChangeIntroducer = Value
                ParamRecord.Table.Fields("QT_AllowChangeIntroducer").Value = Value
                ' Changed is set only inside the If. Assigning the value the field already holds
                ' leaves Changed as it was.
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property
End Class

End Namespace

Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Enums

Namespace Sys
    ''' <summary>
    ''' Table class for VIP_CoreParameter. The constructor registers every column, and
    ''' CCoreParameterRecord holds one row's values.
    ''' </summary>
    Public Class CCoreParameterTbl
        Inherits TVIPCardTable
        ''' <summary>
        ''' Set only by the constructor. It decides whether ID is registered as the primary key.
        ''' </summary>
        Dim m_bProfessionParam As Boolean = False
        ''' <summary>
        ''' Returns the flag stored by the constructor. There is no setter, so a table object keeps
        ''' its key choice for its whole life, and NewTable reads it here to build a matching copy.
        ''' </summary>
        Public Function IsProfessionParam() As Boolean
            Return m_bProfessionParam
        End Function

        ''' <summary>
        ''' bProfessionParam decides whether ID is the primary key of this table object. It is kept
        ''' in m_bProfessionParam so that NewTable builds copies with the same key setup.
        ''' </summary>
        Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bProfessionParam As Boolean)
            ' A VB constructor must call MyBase.New first, so the base table is set up with this
            ' table name before the flag is stored and before any field is added below.
            MyBase.New(oApp, "VIP_CoreParameter")
            ' The If on ID below tests the parameter, not this field. The field is kept so that
            ' IsProfessionParam, and through it NewTable, can pass the same choice to later
            ' copies.
            m_bProfessionParam = bProfessionParam
            ' f is reassigned by every Add call. Only the ID field (its key flag) and MM_PwdMode
            ' (its combo items) are changed through it after being added. For the other columns
            ' the reference is simply overwritten.
            Dim f As TField
            ' Every Add call in this block goes to the table's own field collection.
            ' SyncWithFields later finds these same fields by name through Table.Fields.
            With Me.Fields
                ' ID is an integer column. It is marked as the key only when bProfessionParam is
                ' True.
                f = .AddNumericField("ID", "ID", MyNumericDataType.ftInteger, 0, 0)
                ' Both branches set IsPrimaryKey explicitly, so the result never depends on
                ' AddNumericField's default. New(app, True) gives a table keyed on ID. New(app,
                ' False) marks no field in this constructor as a key.
                If bProfessionParam Then
                    f.IsPrimaryKey = True
                Else
                    ' This explicit False keeps ID out of the key even if the field came back from
                    ' AddNumericField already marked otherwise.
                    f.IsPrimaryKey = False
                End If

                ' Each field's name and column name are the same string. SyncWithFields and
                ' UpdateBitArrayFieldVal look fields up by those same strings, so renaming a field
                ' here means renaming it there as well.
                f = .AddNumericField("CD_ReserveTimeBeforeFailed", "CD_ReserveTimeBeforeFailed", MyNumericDataType.ftSingle, 0, 0)
                ' ftSingle columns pair with Single members in the record, ftSmallInt with Short,
                ' ftInteger with Integer and ftByte with Byte. Changing a data type here means
                ' changing the member's type too.
                f = .AddNumericField("CD_ReserveTimeForSendMsg", "CD_ReserveTimeForSendMsg", MyNumericDataType.ftSingle, 0, 0)
                ' This is a ftSmallInt column held in a Short member, like most of the on/off
                ' style settings registered below.
                f = .AddNumericField("CD_StopAfterConsumed", "CD_StopAfterConsumed", MyNumericDataType.ftSmallInt, 0, 0)
                ' Order number prefixes are all declared with length 2, the same width as the
                ' other prefix columns.
                f = .AddTextField("DJ_AddCountOrderPrefix", "DJ_AddCountOrderPrefix", 2)
                ' Each prefix column here has a String member of the same name in the record. The
                ' length of 2 belongs to the field; the record member itself is a plain String
                ' with no length check in this code.
                f = .AddTextField("DJ_AddStoreValueOrderPrefix", "DJ_AddStoreValueOrderPrefix", 2)
                f = .AddTextField("DJ_CountConsumeOrderPrefix", "DJ_CountConsumeOrderPrefix", 2)
                f = .AddTextField("DJ_MemberConsumeOrderPrefix", "DJ_MemberConsumeOrderPrefix", 2)
                ' This text column passes 0 as its length, unlike the 2 used for the prefixes.
                ' QT_CountConsumeUnitText and QT_MsgPostfix do the same. How a length of 0 is
                ' applied is decided inside AddTextField.
                f = .AddTextField("DJ_OrderDefinedText", "DJ_OrderDefinedText", 0)
                ' The column is a small integer, but the record member is the enum
                ' lbeDJPrinterType. SyncWithFields moves the enum's number into the field and
                ' converts the stored number back to the enum on load.
                f = .AddNumericField("DJ_PrinterType", "DJ_PrinterType", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddTextField("DJ_RejectedOrderPrefix", "DJ_RejectedOrderPrefix", 2)
                f = .AddTextField("DJ_ScoleConvertOrderPrefix", "DJ_ScoleConvertOrderPrefix", 2)
                f = .AddTextField("DJ_SubStoreValueOrderPrefix", "DJ_SubStoreValueOrderPrefix", 2)
                ' The KC_ columns below mix small-integer settings, one Single threshold and
                ' 2-character prefixes, each with a member of the same name and matching type in
                ' the record.
                f = .AddNumericField("KC_AllowChangeShopInAreas", "KC_AllowChangeShopInAreas", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddTextField("KC_CallInOrderPrefix", "KC_CallInOrderPrefix", 2)
                f = .AddTextField("KC_CallOrderPrefix", "KC_CallOrderPrefix", 2)
                f = .AddTextField("KC_CallOutOrderPrefix", "KC_CallOutOrderPrefix", 2)
                ' This is another small-integer column whose record member is an enum
                ' (lbeConsumedItemCalcType). Only the number is stored.
                f = .AddNumericField("KC_ConsumedItemCalcType", "KC_ConsumedItemCalcType", MyNumericDataType.ftSmallInt, 0, 0)
                ' KC_MinWarnLtd is the only Single column in the KC_ group, held in a Single
                ' member.
                f = .AddNumericField("KC_MinWarnLtd", "KC_MinWarnLtd", MyNumericDataType.ftSingle, 0, 0)
                f = .AddTextField("KC_PanDianOrderPrefix", "KC_PanDianOrderPrefix", 2)
                f = .AddTextField("KC_PurchaseInOrderPrefix", "KC_PurchaseInOrderPrefix", 2)
                f = .AddTextField("KC_PurchaseOutOrderPrefix", "KC_PurchaseOutOrderPrefix", 2)
                ' The four MM_Has columns are byte-sized and pair with Byte members, so the values
                ' they can hold range from 0 to 255.
                f = .AddNumericField("MM_HasCountConsumePwd", "MM_HasCountConsumePwd", MyNumericDataType.ftByte, 0, 0)
                f = .AddNumericField("MM_HasScoreConsumePwd", "MM_HasScoreConsumePwd", MyNumericDataType.ftByte, 0, 0)
                f = .AddNumericField("MM_HasScoreConvertPwd", "MM_HasScoreConvertPwd", MyNumericDataType.ftByte, 0, 0)
                f = .AddNumericField("MM_HasStoreConsumePwd", "MM_HasStoreConsumePwd", MyNumericDataType.ftByte, 0, 0)
                ' This is a text column of length 25, the same length given to WZ_Key and
                ' WZ_QuickMoneyAccountNo further down.
                f = .AddTextField("MM_MemberInitPwd", "MM_MemberInitPwd", 25)
                ' MM_PwdMode is a byte choice with two combo items. Value 0 stands for the member
                ' card password, and value 1 for a dynamic password sent to the mobile phone. The
                ' column holds the number, not the text.
                f = .AddNumericField("MM_PwdMode", "MM_PwdMode", MyNumericDataType.ftByte, 0, 0)
                ' The combo items are attached to the field object that AddNumericField just
                ' returned, which is why f is used here. The first argument is the stored number,
                ' and the third is passed as an empty string.
                f.ComboBoxFillItems.Add(0, "会员卡密码", "")
                f.ComboBoxFillItems.Add(1, "手机动态密码", "")
                ' f now moves on to a new field, so the two combo items above stay attached only
                ' to MM_PwdMode.
                f = .AddNumericField("MM_HasMemberSignPwd", "MM_HasMemberSignPwd", MyNumericDataType.ftByte, 0, 0)
                ' The QT_Allow columns here are small integers held in Short members.
                ' QT_AllowChangeIntroducer further down differs: it is a byte column with an enum
                ' member.
                f = .AddNumericField("QT_AllowCodeRepeated", "QT_AllowCodeRepeated", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("QT_AllowCountingTimeConsumeWarn", "QT_AllowCountingTimeConsumeWarn", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("QT_AllowEnterCardNoManual", "QT_AllowEnterCardNoManual", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("QT_AllowPhoneNoRepeated", "QT_AllowPhoneNoRepeated", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("QT_AllowQuickConsumeScore", "QT_AllowQuickConsumeScore", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddTextField("QT_CountConsumeUnitText", "QT_CountConsumeUnitText", 0)
                ' This is the only date-time column in the table; its record member is a Date. The
                ' False argument is interpreted by AddDateTimeField.
                f = .AddDateTimeField("QT_DayCheckOutTimeDot", "QT_DayCheckOutTimeDot", False)
                f = .AddNumericField("QT_LoginWithSafeChecking", "QT_LoginWithSafeChecking", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("QT_MemberGradeAutoRaise", "QT_MemberGradeAutoRaise", MyNumericDataType.ftSmallInt, 0, 0)
                ' This is a small-integer column read into the lbeMemberRechargeMode enum member.
                ' Its stored numbers must keep meaning the same enum values.
                f = .AddNumericField("QT_MemberRechargeMode", "QT_MemberRechargeMode", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddTextField("QT_MsgPostfix", "QT_MsgPostfix", 0)
                ' This is an ftInteger column with an Integer member, so it has a wider range than
                ' the ftSmallInt settings around it.
                f = .AddNumericField("QT_PhoneMsgInsertTimeSection", "QT_PhoneMsgInsertTimeSection", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("QT_RepeatSendInMsg", "QT_RepeatSendInMsg", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("QT_ReportSendOutMsg", "QT_ReportSendOutMsg", MyNumericDataType.ftSmallInt, 0, 0)
                ' This is a byte column whose record member is the lbeYesNo enum, so the enum's
                ' underlying numbers must fit in a byte to be stored.
                f = .AddNumericField("QT_AllowChangeIntroducer", "QT_AllowChangeIntroducer", MyNumericDataType.ftByte, 0, 0)
                f = .AddNumericField("WZ_IfStartUsingPlace", "WZ_IfStartUsingPlace", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("WZ_IfStartUsingRegister", "WZ_IfStartUsingRegister", MyNumericDataType.ftSmallInt, 0, 0)
                ' WZ_Key and the account number column that follows are 25-character text columns,
                ' each held in a String member.
                f = .AddTextField("WZ_Key", "WZ_Key", 25)
                f = .AddTextField("WZ_QuickMoneyAccountNo", "WZ_QuickMoneyAccountNo", 25)
                ' The XF_ group starts here: small-integer switches, two enum-backed decimal
                ' setups, Single scale and discount values, and one text column.
                f = .AddNumericField("XF_AllowFITConsume", "XF_AllowFITConsume", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("XF_AllowModifyConsumedTime", "XF_AllowModifyConsumedTime", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("XF_AllowModifyTotalAmount", "XF_AllowModifyTotalAmount", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("XF_AllowModifyUnitPrice", "XF_AllowModifyUnitPrice", MyNumericDataType.ftSmallInt, 0, 0)
                ' Both decimal-setup columns are small integers read into lbeDecimalSetup enum
                ' members in the record.
                f = .AddNumericField("XF_ConsumedAmountDecimalSetup", "XF_ConsumedAmountDecimalSetup", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("XF_ConsumedScoreDecimalSetup", "XF_ConsumedScoreDecimalSetup", MyNumericDataType.ftSmallInt, 0, 0)
                ' This is an ftInteger column held in an Integer member, like
                ' QT_PhoneMsgInsertTimeSection.
                f = .AddNumericField("XF_DaysWarnMemberCutOffDate", "XF_DaysWarnMemberCutOffDate", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("XF_IfConsumeWhenNoBalance", "XF_IfConsumeWhenNoBalance", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("XF_IfFITConsumeDiscount", "XF_IfFITConsumeDiscount", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("XF_IfScoreAccordingToUnitPrice", "XF_IfScoreAccordingToUnitPrice", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("XF_IfStartScoreConsume", "XF_IfStartScoreConsume", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("XF_IfSubScoreAccordingToShop", "XF_IfSubScoreAccordingToShop", MyNumericDataType.ftSmallInt, 0, 0)
                ' The Single columns from here on (the scales, the score value and the minimum
                ' discount) each map to a Single member of the same name.
                f = .AddNumericField("XF_MaxStoredValToMoneyScale", "XF_MaxStoredValToMoneyScale", MyNumericDataType.ftSingle, 0, 0)
                f = .AddNumericField("XF_MaxScoreToMoneyScale", "XF_MaxScoreToMoneyScale", MyNumericDataType.ftSingle, 0, 0)
                ' XF_PaymentName is the only text column declared with length 20.
                f = .AddTextField("XF_PaymentName", "XF_PaymentName", 20)
                f = .AddNumericField("XF_ScoreToMoneyValue", "XF_ScoreToMoneyValue", MyNumericDataType.ftSingle, 0, 0)
                f = .AddNumericField("XF_StoredValToMoneyScale", "XF_StoredValToMoneyScale", MyNumericDataType.ftSingle, 0, 0)
                f = .AddNumericField("XF_MemberGradeMinDiscount", "XF_MemberGradeMinDiscount", MyNumericDataType.ftSingle, 0, 0)
                ' The column is registered as ftSingle, while the record member is the
                ' lbeCheckOutFormOpion enum. SyncWithFields assigns between the two in both
                ' directions.
                f = .AddNumericField("XF_CheckOutFormOption", "XF_CheckOutFormOption", MyNumericDataType.ftSingle, 0, 0)
                ' The five SQ_ columns are small integers with Short members. They are written and
                ' read in the same order in both branches of SyncWithFields.
                f = .AddNumericField("SQ_IncreaseCount", "SQ_IncreaseCount", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("SQ_MemberStoreValue", "SQ_MemberStoreValue", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("SQ_RejectOrder", "SQ_RejectOrder", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("SQ_ScoreConvert", "SQ_ScoreConvert", MyNumericDataType.ftSmallInt, 0, 0)
                f = .AddNumericField("SQ_MemberRejectProduct", "SQ_MemberRejectProduct", MyNumericDataType.ftSmallInt, 0, 0)
                ' Screen and chart colour settings are stored as integer columns.
                f = .AddNumericField("OT_BarItemQtyColor", "OT_BarItemQtyColor", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("OT_BarItemAmountColor", "OT_BarItemAmountColor", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("OT_ChartForeColor", "OT_ChartForeColor", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("OT_ChartBackColor", "OT_ChartBackColor", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("OT_FormBackColor", "OT_FormBackColor", MyNumericDataType.ftInteger, 0, 0)
                ' The QT_ colour columns follow the OT_ ones with the same ftInteger type, and
                ' each is held in an Integer member.
                f = .AddNumericField("QT_BarItemAddColor", "QT_BarItemAddColor", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("QT_BarItemAddTotalColor", "QT_BarItemAddTotalColor", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("QT_BarItemSubColor", "QT_BarItemSubColor", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("QT_BarItemSubTotalColor", "QT_BarItemSubTotalColor", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("QT_BarBackColor", "QT_BarBackColor", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("QT_NavBackColor", "QT_NavBackColor", MyNumericDataType.ftInteger, 0, 0)
                f = .AddNumericField("QT_FormBackColor", "QT_FormBackColor", MyNumericDataType.ftInteger, 0, 0)
                ' Five byte columns, each packing up to eight on/off options. The record reads and
                ' writes them through its MyBitArray members, not through one column per option.
                f = .AddNumericField("BitArray1", "BitArray1", MyNumericDataType.ftByte, 0, 0)
                ' Each of these bytes has a matching m_BitArray member in the record and a
                ' matching case in UpdateBitArrayFieldVal: BitArray2 is index 1, and so on up to
                ' BitArray5 at index 4.
                f = .AddNumericField("BitArray2", "BitArray2", MyNumericDataType.ftByte, 0, 0)
                f = .AddNumericField("BitArray3", "BitArray3", MyNumericDataType.ftByte, 0, 0)
                f = .AddNumericField("BitArray4", "BitArray4", MyNumericDataType.ftByte, 0, 0)
                f = .AddNumericField("BitArray5", "BitArray5", MyNumericDataType.ftByte, 0, 0)
            End With
        End Sub

        Partial Public Class CCoreParameterRecord
            Inherits TVIPCardRecord

            ''' <summary>
            ''' One row of VIP_CoreParameter as public members, one for each column registered in
            ''' the constructor, plus the flag bytes and grouped views. Values move between these
            ''' members and the table fields only in SyncWithFields.
            ''' </summary>
            Public ID As Integer
            ''' <summary>
            ''' Single members such as this one take their values from the ftSingle columns
            ''' registered in the constructor.
            ''' </summary>
            Public CD_ReserveTimeBeforeFailed As Single
            Public CD_ReserveTimeForSendMsg As Single
            ''' <summary>
            ''' Short members back the ftSmallInt columns. A value copied in from the field must fit
            ''' a Short's range when SyncWithFields converts it.
            ''' </summary>
            Public CD_StopAfterConsumed As Short
            ''' <summary>
            ''' The prefix members are plain Strings. The length of 2 is set on the table field, and
            ''' nothing in this class trims the member before SyncWithFields writes it.
            ''' </summary>
            Public DJ_AddCountOrderPrefix As String
            Public DJ_AddStoreValueOrderPrefix As String
            Public DJ_CountConsumeOrderPrefix As String
            Public DJ_MemberConsumeOrderPrefix As String
            ''' <summary>
            ''' This member backs a text column registered with length 0, unlike the prefix members
            ''' around it.
            ''' </summary>
            Public DJ_OrderDefinedText As String
            ''' <summary>
            ''' Enum-typed members such as this one, KC_ConsumedItemCalcType, QT_MemberRechargeMode,
            ''' QT_AllowChangeIntroducer, the two decimal setups and XF_CheckOutFormOption are kept
            ''' as numbers in their columns. Their numeric values must stay stable, or stored rows
            ''' change meaning.
            ''' </summary>
            Public DJ_PrinterType As lbeDJPrinterType
            Public DJ_RejectedOrderPrefix As String
            Public DJ_ScoleConvertOrderPrefix As String
            Public DJ_SubStoreValueOrderPrefix As String
            Public KC_AllowChangeShopInAreas As Short
            Public KC_CallInOrderPrefix As String
            Public KC_CallOrderPrefix As String
            Public KC_CallOutOrderPrefix As String
            ''' <summary>
            ''' This enum member is read from a small-integer column. Converting a number to an enum
            ''' in VB does not check it against the named values, so an unlisted number loads
            ''' without error.
            ''' </summary>
            Public KC_ConsumedItemCalcType As lbeConsumedItemCalcType
            Public KC_MinWarnLtd As Single
            Public KC_PanDianOrderPrefix As String
            Public KC_PurchaseInOrderPrefix As String
            Public KC_PurchaseOutOrderPrefix As String
            ''' <summary>
            ''' The Byte members here back the byte columns MM_HasCountConsumePwd through
            ''' MM_HasStoreConsumePwd and MM_HasMemberSignPwd.
            ''' </summary>
            Public MM_HasCountConsumePwd As Byte
            Public MM_HasScoreConsumePwd As Byte
            Public MM_HasScoreConvertPwd As Byte
            Public MM_HasStoreConsumePwd As Byte
            ''' <summary>
            ''' This is a String member for a text column of length 25. The record holds the value
            ''' exactly as loaded or assigned.
            ''' </summary>
            Public MM_MemberInitPwd As String
            ''' <summary>
            ''' This member holds the number chosen through the field's two combo items. As a Byte
            ''' it can also hold values that have no combo item.
            ''' </summary>
            Public MM_PwdMode As Byte
            Public MM_HasMemberSignPwd As Byte
            Public QT_AllowCodeRepeated As Short
            Public QT_AllowCountingTimeConsumeWarn As Short
            Public QT_AllowEnterCardNoManual As Short
            Public QT_AllowPhoneNoRepeated As Short
            Public QT_AllowQuickConsumeScore As Short
            Public QT_CountConsumeUnitText As String
            ''' <summary>
            ''' This is the only Date member. Until SyncWithFields(False) runs, it holds VB's
            ''' default Date value.
            ''' </summary>
            Public QT_DayCheckOutTimeDot As Date
            Public QT_LoginWithSafeChecking As Short
            Public QT_MemberGradeAutoRaise As Short
            ''' <summary>
            ''' This enum member is stored as a small integer in QT_MemberRechargeMode.
            ''' </summary>
            Public QT_MemberRechargeMode As lbeMemberRechargeMode
            Public QT_MsgPostfix As String
            Public QT_PhoneMsgInsertTimeSection As Integer
            Public QT_RepeatSendInMsg As Short
            Public QT_ReportSendOutMsg As Short
            ''' <summary>
            ''' This lbeYesNo member is written to a byte column, unlike the Short members used for
            ''' the other QT_Allow settings.
            ''' </summary>
            Public QT_AllowChangeIntroducer As lbeYesNo
            Public WZ_IfStartUsingPlace As Short
            Public WZ_IfStartUsingRegister As Short
            Public WZ_Key As String
            Public WZ_QuickMoneyAccountNo As String
            Public XF_AllowFITConsume As Short
            Public XF_AllowModifyConsumedTime As Short
            Public XF_AllowModifyTotalAmount As Short
            Public XF_AllowModifyUnitPrice As Short
            ''' <summary>
            ''' Both decimal-setup members share the lbeDecimalSetup enum and are stored as small
            ''' integers.
            ''' </summary>
            Public XF_ConsumedAmountDecimalSetup As lbeDecimalSetup
            Public XF_ConsumedScoreDecimalSetup As lbeDecimalSetup
            Public XF_DaysWarnMemberCutOffDate As Integer
            Public XF_IfConsumeWhenNoBalance As Short
            Public XF_IfFITConsumeDiscount As Short
            Public XF_IfScoreAccordingToUnitPrice As Short
            Public XF_IfStartScoreConsume As Short
            Public XF_IfSubScoreAccordingToShop As Short
            Public XF_MaxStoredValToMoneyScale As Single
            Public XF_MaxScoreToMoneyScale As Single
            ''' <summary>
            ''' The field length of 20 applies to this member when it is saved; the member itself is
            ''' a plain String.
            ''' </summary>
            Public XF_PaymentName As String
            Public XF_ScoreToMoneyValue As Single
            Public XF_StoredValToMoneyScale As Single
            Public XF_MemberGradeMinDiscount As Single
            ''' <summary>
            ''' This enum member goes into a column registered as ftSingle in the constructor.
            ''' </summary>
            Public XF_CheckOutFormOption As lbeCheckOutFormOpion
            Public SQ_IncreaseCount As Short
            Public SQ_MemberStoreValue As Short
            Public SQ_RejectOrder As Short
            Public SQ_ScoreConvert As Short
            Public SQ_MemberRejectProduct As Short
            ''' <summary>
            ''' The colour members are Integers, matching the ftInteger colour columns. The record
            ''' does no colour conversion of its own.
            ''' </summary>
            Public OT_BarItemQtyColor As Integer
            Public OT_BarItemAmountColor As Integer
            Public OT_ChartForeColor As Integer
            Public OT_ChartBackColor As Integer
            Public OT_FormBackColor As Integer
            Public QT_BarItemAddColor As Integer
            Public QT_BarItemAddTotalColor As Integer
            Public QT_BarItemSubColor As Integer
            Public QT_BarItemSubTotalColor As Integer
            Public QT_BarBackColor As Integer
            Public QT_NavBackColor As Integer
            ''' <summary>
            ''' QT_FormBackColor is the last plain member. The flag bytes that follow are held in
            ''' MyBitArray objects instead.
            ''' </summary>
            Public QT_FormBackColor As Integer

            ''' <summary>
            ''' Each MyBitArray mirrors one BitArray column byte: m_BitArray1 holds BitArray1, and
            ''' so on. The flag properties below work only on these in-memory copies.
            ''' </summary>
            Protected m_BitArray1 As MyBitArray
            ''' <summary>
            ''' This is the in-memory copy of BitArray2. No named flag property in this class reads
            ''' or writes it.
            ''' </summary>
            Protected m_BitArray2 As MyBitArray
            Protected m_BitArray3 As MyBitArray
            Protected m_BitArray4 As MyBitArray
            ''' <summary>
            ''' This is the in-memory copy of BitArray5, the last of the five. It is written whole
            ''' by SyncWithFields(True) and replaced whole on load.
            ''' </summary>
            Protected m_BitArray5 As MyBitArray
            ''' <summary>
            ''' Copies one in-memory flag byte into its column: 0 goes to BitArray1, 1 to BitArray2,
            ''' and so on up to 4 for BitArray5. Any other index, including a negative one, falls
            ''' back to BitArray1. The flag property setters change only the in-memory bits, so a
            ''' caller that changes a flag and wants it stored must call this with that flag's array
            ''' index. For example, call UpdateBitArrayFieldVal(0) after setting
            ''' EnableSimplePayMode, which lives in BitArray1.
            ''' </summary>
            Public Sub UpdateBitArrayFieldVal(ByVal nIndex As Integer)
                ' The index selects the byte to write. For example, UpdateBitArrayFieldVal(2)
                ' writes BitArray3 and leaves the other four columns as they were.
                Select Case nIndex
                    Case 0
                        ' FieldValue addresses the field by name, so this string must match the
                        ' name given to AddNumericField in the constructor.
                        FieldValue("BitArray1") = m_BitArray1.ByteValue
                    Case 1
                        ' Only this one byte is written, so flags pending in other arrays stay
                        ' unsaved until their own index or SyncWithFields(True) is used.
                        FieldValue("BitArray2") = m_BitArray2.ByteValue
                    Case 2
                        FieldValue("BitArray3") = m_BitArray3.ByteValue
                    Case 3
                        FieldValue("BitArray4") = m_BitArray4.ByteValue
                    Case 4
                        ' Index 4 is the highest valid one, matching BitArray5, the last of the
                        ' five byte columns.
                        FieldValue("BitArray5") = m_BitArray5.ByteValue
                    Case Else
                        ' Case Else repeats Case 0. UpdateBitArrayFieldVal(5) or (-1) rewrites
                        ' BitArray1 and does not touch the byte the caller may have meant.
                        FieldValue("BitArray1") = m_BitArray1.ByteValue
                End Select
            End Sub

            ''' <summary>
            ''' Bit 0 of BitArray1. The setter writes only when the value differs. Either way,
            ''' nothing reaches the column until UpdateBitArrayFieldVal(0) or SyncWithFields(True)
            ''' runs.
            ''' </summary>
            Public Property EnableEmployeeMention() As Boolean
                Get
                    ' The getter reads bit 0 straight from the in-memory array. It reflects both
                    ' the last load and any changes made through the setter that have not yet been
                    ' saved.
                    Return m_BitArray1(0)
                End Get
                Set(ByVal Value As Boolean)
                    ' If the bit already equals Value, the array is not touched. Setting True
                    ' twice leaves the byte as it was after the first call.
                    If Value <> m_BitArray1(0) Then
                        m_BitArray1(0) = Value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Bit 1 of BitArray1. It is stored through UpdateBitArrayFieldVal(0), like the other
            ''' bits of this byte.
            ''' </summary>
            Public Property EnableSimplePayMode() As Boolean
                Get
                    ' The getter reads bit 1 of the same in-memory byte as EnableEmployeeMention,
                    ' so the two share one BitArray1 column value.
                    Return m_BitArray1(1)
                End Get
                Set(ByVal Value As Boolean)
                    ' Like the other flag setters, this compares first and then changes only the
                    ' single bit; the other seven bits of the byte keep their values.
                    If Value <> m_BitArray1(1) Then
                        m_BitArray1(1) = Value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Bit 2 of BitArray1.
            ''' </summary>
            Public Property AllowConsumeIfNoStoredVal() As Boolean
                Get
                    ' The getter reads bit 2 of BitArray1 as currently held in memory.
                    Return m_BitArray1(2)
                End Get
                Set(ByVal Value As Boolean)
                    ' Only bit 2 changes here. Saving it still takes UpdateBitArrayFieldVal(0) or
                    ' SyncWithFields(True).
                    If Value <> m_BitArray1(2) Then
                        m_BitArray1(2) = Value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Bit 3 of BitArray1. Bits 4 to 7 of this byte, and all bits of the other four bytes,
            ''' have no named property here.
            ''' </summary>
            Public Property StopChangeQuickConsOption() As Boolean
                Get
                    ' The getter reads bit 3, the highest bit that has a named property in this
                    ' class.
                    Return m_BitArray1(3)
                End Get
                Set(ByVal Value As Boolean)
                    ' Only bit 3 of the in-memory byte changes. Bits 0 to 2 and 4 to 7 are left as
                    ' they were.
                    If Value <> m_BitArray1(3) Then
                        m_BitArray1(3) = Value
                    End If
                End Set
            End Property


            ''' <summary>
            ''' Grouped settings views. Each is Nothing until its property is first read.
            ''' </summary>
            Dim m_PlaceParams As CPlaceParams
            ''' <summary>
            ''' The view fields are not touched by SyncWithFields or Refresh, so a view created once
            ''' stays with this record across reloads.
            ''' </summary>
            Dim m_OrderParams As COrderParams
            Dim m_AuthorizeParams As CAuthorizeParams
            Dim m_BalanceParams As CBalanceParams
            Dim m_MemberWebParams As CMemberWebParams
            Dim m_OtherParams As COtherParams
            Dim m_ConsumeParams As CConsumeParams
            Dim m_PasswordParams As CPasswordParams
            ''' <summary>
            ''' This is the last of the nine cached views. Each one is built with Me, so all nine
            ''' refer to the same record instance.
            ''' </summary>
            Dim m_OutlineParams As COutlineParams

            ''' <summary>
            ''' The view is created on the first read, given this record, and cached. Later reads
            ''' return the same object.
            ''' </summary>
            Public ReadOnly Property PlaceParams() As CPlaceParams
                Get
                    ' The Is Nothing test is what makes creation happen once. After the first read
                    ' the field is set, and later reads skip straight to the Return.
                    If m_PlaceParams Is Nothing Then
                        ' The view receives this record, so what it reads comes from this record's
                        ' state, not from a separate copy.
                        m_PlaceParams = New CPlaceParams(Me)
                    End If
                    Return m_PlaceParams
                End Get
            End Property

            ''' <summary>
            ''' This uses the same create-once pattern as PlaceParams. The first read builds a
            ''' COrderParams for this record, and every later read returns that object.
            ''' </summary>
            Public ReadOnly Property OrderParams() As COrderParams
                Get
                    If m_OrderParams Is Nothing Then
                        m_OrderParams = New COrderParams(Me)
                    End If
                    Return m_OrderParams
                End Get
            End Property

            ''' <summary>
            ''' The first read builds a CAuthorizeParams around this record and caches it in
            ''' m_AuthorizeParams.
            ''' </summary>
            Public ReadOnly Property AuthorizeParams() As CAuthorizeParams
                Get
                    If m_AuthorizeParams Is Nothing Then
                        m_AuthorizeParams = New CAuthorizeParams(Me)
                    End If
                    Return m_AuthorizeParams
                End Get
            End Property

            ''' <summary>
            ''' A CBalanceParams is created on the first read only. Later reads return the cached
            ''' instance.
            ''' </summary>
            Public ReadOnly Property BalanceParams() As CBalanceParams
                Get
                    If m_BalanceParams Is Nothing Then
                        m_BalanceParams = New CBalanceParams(Me)
                    End If
                    Return m_BalanceParams
                End Get
            End Property

            ''' <summary>
            ''' The first read creates the CMemberWebParams view for this record and keeps it in
            ''' m_MemberWebParams.
            ''' </summary>
            Public ReadOnly Property MemberWebParams() As CMemberWebParams
                Get
                    If m_MemberWebParams Is Nothing Then
                        m_MemberWebParams = New CMemberWebParams(Me)
                    End If
                    Return m_MemberWebParams
                End Get
            End Property

            ''' <summary>
            ''' This works like the views above: COtherParams is built once from Me and then reused.
            ''' </summary>
            Public ReadOnly Property OtherParams() As COtherParams
                Get
                    If m_OtherParams Is Nothing Then
                        m_OtherParams = New COtherParams(Me)
                    End If
                    Return m_OtherParams
                End Get
            End Property

            ''' <summary>
            ''' The first access creates a CConsumeParams bound to this record; after that the
            ''' cached object is returned.
            ''' </summary>
            Public ReadOnly Property ConsumeParams() As CConsumeParams
                Get
                    If m_ConsumeParams Is Nothing Then
                        m_ConsumeParams = New CConsumeParams(Me)
                    End If
                    Return m_ConsumeParams
                End Get
            End Property

            ''' <summary>
            ''' The first read constructs a CPasswordParams over this record. Every later read gets
            ''' the same object.
            ''' </summary>
            Public ReadOnly Property PasswordParams() As CPasswordParams
                Get
                    If m_PasswordParams Is Nothing Then
                        m_PasswordParams = New CPasswordParams(Me)
                    End If
                    Return m_PasswordParams
                End Get
            End Property

            ''' <summary>
            ''' This is the last lazily built view. COutlineParams is created on first read and
            ''' cached in m_OutlineParams.
            ''' </summary>
            Public ReadOnly Property OutlineParams() As COutlineParams
                Get
                    If m_OutlineParams Is Nothing Then
                        m_OutlineParams = New COutlineParams(Me)
                    End If
                    Return m_OutlineParams
                End Get
            End Property

            ''' <summary>
            ''' The ID held before the reload is written back after it. Whatever GetDetail loads
            ''' into the members, the record keeps the ID it had before Refresh was called.
            ''' </summary>
            Public Overrides Sub Refresh()
                ' The ID is captured in a local before the reload, because GetDetail may replace
                ' the members with what it loads.
                Dim nID As Integer = Me.ID
                ' GetDetail's Boolean result is not checked. The ID is restored whether the reload
                ' reported success or not, and Refresh returns nothing to its caller.
                Me.GetDetail()
                ' For example, if ID was 7 before the call, it is 7 again afterwards, even if
                ' GetDetail loaded a different value into ID.
                Me.ID = nID
            End Sub

            Public Overrides Function GetDetail() As Boolean
                ' The override passes straight through to the base, so the work Refresh triggers
                ' is entirely the base class's.
                Return MyBase.GetDetail()
            End Function

            ''' <summary>
            ''' With bRecordToField True, this copies the record members into the table fields; with
            ''' False, it copies the other way. The base part runs first in both directions. Every
            ''' column added in the constructor appears in both branches under the same name string.
            ''' A column missing from either branch is not saved or not loaded.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                ' The base class synchronises its own part before any column of this table is
                ' touched, in both directions.
                MyBase.SyncWithFields(bRecordToField)
                ' Table.Fields is the collection the constructor filled, so each Item name below
                ' must match a name added there.
                With Table.Fields
                    ' True means record-to-field (preparing a save); False means field-to-record
                    ' (after a load).
                    If bRecordToField Then
                        ' ID is written in both table setups, whether or not the constructor
                        ' marked it as the primary key.
                        .Item("ID").Value = ID
                        .Item("CD_ReserveTimeBeforeFailed").Value = CD_ReserveTimeBeforeFailed
                        .Item("CD_ReserveTimeForSendMsg").Value = CD_ReserveTimeForSendMsg
                        .Item("CD_StopAfterConsumed").Value = CD_StopAfterConsumed
                        .Item("DJ_AddCountOrderPrefix").Value = DJ_AddCountOrderPrefix
                        .Item("DJ_AddStoreValueOrderPrefix").Value = DJ_AddStoreValueOrderPrefix
                        .Item("DJ_CountConsumeOrderPrefix").Value = DJ_CountConsumeOrderPrefix
                        .Item("DJ_MemberConsumeOrderPrefix").Value = DJ_MemberConsumeOrderPrefix
                        .Item("DJ_OrderDefinedText").Value = DJ_OrderDefinedText
                        ' The enum is assigned to the numeric field, so the field receives its
                        ' underlying number, not its name.
                        .Item("DJ_PrinterType").Value = DJ_PrinterType
                        .Item("DJ_RejectedOrderPrefix").Value = DJ_RejectedOrderPrefix
                        .Item("DJ_ScoleConvertOrderPrefix").Value = DJ_ScoleConvertOrderPrefix
                        .Item("DJ_SubStoreValueOrderPrefix").Value = DJ_SubStoreValueOrderPrefix
                        .Item("KC_AllowChangeShopInAreas").Value = KC_AllowChangeShopInAreas
                        .Item("KC_CallInOrderPrefix").Value = KC_CallInOrderPrefix
                        .Item("KC_CallOrderPrefix").Value = KC_CallOrderPrefix
                        .Item("KC_CallOutOrderPrefix").Value = KC_CallOutOrderPrefix
                        .Item("KC_ConsumedItemCalcType").Value = KC_ConsumedItemCalcType
                        .Item("KC_MinWarnLtd").Value = KC_MinWarnLtd
                        .Item("KC_PanDianOrderPrefix").Value = KC_PanDianOrderPrefix
                        .Item("KC_PurchaseInOrderPrefix").Value = KC_PurchaseInOrderPrefix
                        .Item("KC_PurchaseOutOrderPrefix").Value = KC_PurchaseOutOrderPrefix
                        .Item("MM_HasCountConsumePwd").Value = MM_HasCountConsumePwd
                        .Item("MM_HasScoreConsumePwd").Value = MM_HasScoreConsumePwd
                        .Item("MM_HasScoreConvertPwd").Value = MM_HasScoreConvertPwd
                        .Item("MM_HasStoreConsumePwd").Value = MM_HasStoreConsumePwd
                        .Item("MM_MemberInitPwd").Value = MM_MemberInitPwd
                        ' The Byte chosen through MM_PwdMode's combo items is written as it is;
                        ' the field stores the number, not the item text.
                        .Item("MM_PwdMode").Value = MM_PwdMode
                        .Item("MM_HasMemberSignPwd").Value = MM_HasMemberSignPwd
                        .Item("QT_AllowCodeRepeated").Value = QT_AllowCodeRepeated
                        .Item("QT_AllowCountingTimeConsumeWarn").Value = QT_AllowCountingTimeConsumeWarn
                        .Item("QT_AllowEnterCardNoManual").Value = QT_AllowEnterCardNoManual
                        .Item("QT_AllowPhoneNoRepeated").Value = QT_AllowPhoneNoRepeated
                        .Item("QT_AllowQuickConsumeScore").Value = QT_AllowQuickConsumeScore
                        .Item("QT_CountConsumeUnitText").Value = QT_CountConsumeUnitText
                        ' The Date member is written to the only date-time field registered in the
                        ' constructor.
                        .Item("QT_DayCheckOutTimeDot").Value = QT_DayCheckOutTimeDot
                        .Item("QT_LoginWithSafeChecking").Value = QT_LoginWithSafeChecking
                        .Item("QT_MemberGradeAutoRaise").Value = QT_MemberGradeAutoRaise
                        .Item("QT_MemberRechargeMode").Value = QT_MemberRechargeMode
                        .Item("QT_MsgPostfix").Value = QT_MsgPostfix
                        .Item("QT_PhoneMsgInsertTimeSection").Value = QT_PhoneMsgInsertTimeSection
                        .Item("QT_RepeatSendInMsg").Value = QT_RepeatSendInMsg
                        .Item("QT_ReportSendOutMsg").Value = QT_ReportSendOutMsg
                        ' The lbeYesNo value goes into a byte column, so its underlying number is
                        ' what is stored.
                        .Item("QT_AllowChangeIntroducer").Value = QT_AllowChangeIntroducer
                        .Item("WZ_IfStartUsingPlace").Value = WZ_IfStartUsingPlace
                        .Item("WZ_IfStartUsingRegister").Value = WZ_IfStartUsingRegister
                        .Item("WZ_Key").Value = WZ_Key
                        .Item("WZ_QuickMoneyAccountNo").Value = WZ_QuickMoneyAccountNo
                        .Item("XF_AllowFITConsume").Value = XF_AllowFITConsume
                        .Item("XF_AllowModifyConsumedTime").Value = XF_AllowModifyConsumedTime
                        .Item("XF_AllowModifyTotalAmount").Value = XF_AllowModifyTotalAmount
                        .Item("XF_AllowModifyUnitPrice").Value = XF_AllowModifyUnitPrice
                        .Item("XF_ConsumedAmountDecimalSetup").Value = XF_ConsumedAmountDecimalSetup
                        .Item("XF_ConsumedScoreDecimalSetup").Value = XF_ConsumedScoreDecimalSetup
                        .Item("XF_DaysWarnMemberCutOffDate").Value = XF_DaysWarnMemberCutOffDate
                        .Item("XF_IfConsumeWhenNoBalance").Value = XF_IfConsumeWhenNoBalance
                        .Item("XF_IfFITConsumeDiscount").Value = XF_IfFITConsumeDiscount
                        .Item("XF_IfScoreAccordingToUnitPrice").Value = XF_IfScoreAccordingToUnitPrice
                        .Item("XF_IfStartScoreConsume").Value = XF_IfStartScoreConsume
                        .Item("XF_IfSubScoreAccordingToShop").Value = XF_IfSubScoreAccordingToShop
                        .Item("XF_MaxStoredValToMoneyScale").Value = XF_MaxStoredValToMoneyScale
                        .Item("XF_MaxScoreToMoneyScale").Value = XF_MaxScoreToMoneyScale
                        .Item("XF_PaymentName").Value = XF_PaymentName
                        .Item("XF_ScoreToMoneyValue").Value = XF_ScoreToMoneyValue
                        .Item("XF_StoredValToMoneyScale").Value = XF_StoredValToMoneyScale
                        .Item("XF_MemberGradeMinDiscount").Value = XF_MemberGradeMinDiscount
                        ' The enum member is assigned to a field registered as ftSingle; the
                        ' enum's number is what the field receives.
                        .Item("XF_CheckOutFormOption").Value = XF_CheckOutFormOption
                        .Item("SQ_IncreaseCount").Value = SQ_IncreaseCount
                        .Item("SQ_MemberStoreValue").Value = SQ_MemberStoreValue
                        .Item("SQ_RejectOrder").Value = SQ_RejectOrder
                        .Item("SQ_ScoreConvert").Value = SQ_ScoreConvert
                        .Item("SQ_MemberRejectProduct").Value = SQ_MemberRejectProduct
                        .Item("OT_BarItemQtyColor").Value = OT_BarItemQtyColor
                        .Item("OT_BarItemAmountColor").Value = OT_BarItemAmountColor
                        .Item("OT_ChartForeColor").Value = OT_ChartForeColor
                        .Item("OT_ChartBackColor").Value = OT_ChartBackColor
                        .Item("OT_FormBackColor").Value = OT_FormBackColor
                        .Item("QT_BarItemAddColor").Value = QT_BarItemAddColor
                        .Item("QT_BarItemAddTotalColor").Value = QT_BarItemAddTotalColor
                        .Item("QT_BarItemSubColor").Value = QT_BarItemSubColor
                        .Item("QT_BarItemSubTotalColor").Value = QT_BarItemSubTotalColor
                        .Item("QT_BarBackColor").Value = QT_BarBackColor
                        .Item("QT_NavBackColor").Value = QT_NavBackColor
                        ' QT_FormBackColor is the last plain column written. The flag bytes follow
                        ' from the MyBitArray copies rather than from members.
                        .Item("QT_FormBackColor").Value = QT_FormBackColor
                        ' All five flag bytes are written whole here. Every flag changed through
                        ' the properties goes out with this call, even if UpdateBitArrayFieldVal
                        ' was never called.
                        .Item("BitArray1").Value = m_BitArray1.ByteValue
                        .Item("BitArray2").Value = m_BitArray2.ByteValue
                        .Item("BitArray3").Value = m_BitArray3.ByteValue
                        .Item("BitArray4").Value = m_BitArray4.ByteValue
                        .Item("BitArray5").Value = m_BitArray5.ByteValue
                    Else
                        ' From here the load direction assigns each field's Value to its member,
                        ' with VB converting it to the member's declared type.
                        ID = .Item("ID").Value
                        CD_ReserveTimeBeforeFailed = .Item("CD_ReserveTimeBeforeFailed").Value
                        CD_ReserveTimeForSendMsg = .Item("CD_ReserveTimeForSendMsg").Value
                        CD_StopAfterConsumed = .Item("CD_StopAfterConsumed").Value
                        DJ_AddCountOrderPrefix = .Item("DJ_AddCountOrderPrefix").Value
                        DJ_AddStoreValueOrderPrefix = .Item("DJ_AddStoreValueOrderPrefix").Value
                        DJ_CountConsumeOrderPrefix = .Item("DJ_CountConsumeOrderPrefix").Value
                        DJ_MemberConsumeOrderPrefix = .Item("DJ_MemberConsumeOrderPrefix").Value
                        DJ_OrderDefinedText = .Item("DJ_OrderDefinedText").Value
                        ' The stored number is converted into lbeDJPrinterType. VB's enum
                        ' conversion does not reject numbers that match no named value.
                        DJ_PrinterType = .Item("DJ_PrinterType").Value
                        DJ_RejectedOrderPrefix = .Item("DJ_RejectedOrderPrefix").Value
                        DJ_ScoleConvertOrderPrefix = .Item("DJ_ScoleConvertOrderPrefix").Value
                        DJ_SubStoreValueOrderPrefix = .Item("DJ_SubStoreValueOrderPrefix").Value
                        KC_AllowChangeShopInAreas = .Item("KC_AllowChangeShopInAreas").Value
                        KC_CallInOrderPrefix = .Item("KC_CallInOrderPrefix").Value
                        KC_CallOrderPrefix = .Item("KC_CallOrderPrefix").Value
                        KC_CallOutOrderPrefix = .Item("KC_CallOutOrderPrefix").Value
                        KC_ConsumedItemCalcType = .Item("KC_ConsumedItemCalcType").Value
                        KC_MinWarnLtd = .Item("KC_MinWarnLtd").Value
                        KC_PanDianOrderPrefix = .Item("KC_PanDianOrderPrefix").Value
                        KC_PurchaseInOrderPrefix = .Item("KC_PurchaseInOrderPrefix").Value
                        KC_PurchaseOutOrderPrefix = .Item("KC_PurchaseOutOrderPrefix").Value
                        MM_HasCountConsumePwd = .Item("MM_HasCountConsumePwd").Value
                        MM_HasScoreConsumePwd = .Item("MM_HasScoreConsumePwd").Value
                        MM_HasScoreConvertPwd = .Item("MM_HasScoreConvertPwd").Value
                        MM_HasStoreConsumePwd = .Item("MM_HasStoreConsumePwd").Value
                        ' The text is taken exactly as the field holds it. This code applies no
                        ' length check or trimming on load.
                        MM_MemberInitPwd = .Item("MM_MemberInitPwd").Value
                        MM_PwdMode = .Item("MM_PwdMode").Value
                        MM_HasMemberSignPwd = .Item("MM_HasMemberSignPwd").Value
                        QT_AllowCodeRepeated = .Item("QT_AllowCodeRepeated").Value
                        QT_AllowCountingTimeConsumeWarn = .Item("QT_AllowCountingTimeConsumeWarn").Value
                        QT_AllowEnterCardNoManual = .Item("QT_AllowEnterCardNoManual").Value
                        QT_AllowPhoneNoRepeated = .Item("QT_AllowPhoneNoRepeated").Value
                        QT_AllowQuickConsumeScore = .Item("QT_AllowQuickConsumeScore").Value
                        QT_CountConsumeUnitText = .Item("QT_CountConsumeUnitText").Value
                        ' The date-time field is converted into the Date member here.
                        QT_DayCheckOutTimeDot = .Item("QT_DayCheckOutTimeDot").Value
                        QT_LoginWithSafeChecking = .Item("QT_LoginWithSafeChecking").Value
                        QT_MemberGradeAutoRaise = .Item("QT_MemberGradeAutoRaise").Value
                        QT_MemberRechargeMode = .Item("QT_MemberRechargeMode").Value
                        QT_MsgPostfix = .Item("QT_MsgPostfix").Value
                        QT_PhoneMsgInsertTimeSection = .Item("QT_PhoneMsgInsertTimeSection").Value
                        QT_RepeatSendInMsg = .Item("QT_RepeatSendInMsg").Value
                        QT_ReportSendOutMsg = .Item("QT_ReportSendOutMsg").Value
                        ' The byte value is converted back into the lbeYesNo enum member.
                        QT_AllowChangeIntroducer = .Item("QT_AllowChangeIntroducer").Value
                        WZ_IfStartUsingPlace = .Item("WZ_IfStartUsingPlace").Value
                        WZ_IfStartUsingRegister = .Item("WZ_IfStartUsingRegister").Value
                        WZ_Key = .Item("WZ_Key").Value
                        WZ_QuickMoneyAccountNo = .Item("WZ_QuickMoneyAccountNo").Value
                        XF_AllowFITConsume = .Item("XF_AllowFITConsume").Value
                        XF_AllowModifyConsumedTime = .Item("XF_AllowModifyConsumedTime").Value
                        XF_AllowModifyTotalAmount = .Item("XF_AllowModifyTotalAmount").Value
                        XF_AllowModifyUnitPrice = .Item("XF_AllowModifyUnitPrice").Value
                        XF_ConsumedAmountDecimalSetup = .Item("XF_ConsumedAmountDecimalSetup").Value
                        XF_ConsumedScoreDecimalSetup = .Item("XF_ConsumedScoreDecimalSetup").Value
                        XF_DaysWarnMemberCutOffDate = .Item("XF_DaysWarnMemberCutOffDate").Value
                        XF_IfConsumeWhenNoBalance = .Item("XF_IfConsumeWhenNoBalance").Value
                        XF_IfFITConsumeDiscount = .Item("XF_IfFITConsumeDiscount").Value
                        XF_IfScoreAccordingToUnitPrice = .Item("XF_IfScoreAccordingToUnitPrice").Value
                        XF_IfStartScoreConsume = .Item("XF_IfStartScoreConsume").Value
                        XF_IfSubScoreAccordingToShop = .Item("XF_IfSubScoreAccordingToShop").Value
                        XF_MaxStoredValToMoneyScale = .Item("XF_MaxStoredValToMoneyScale").Value
                        XF_MaxScoreToMoneyScale = .Item("XF_MaxScoreToMoneyScale").Value
                        XF_PaymentName = .Item("XF_PaymentName").Value
                        XF_ScoreToMoneyValue = .Item("XF_ScoreToMoneyValue").Value
                        XF_StoredValToMoneyScale = .Item("XF_StoredValToMoneyScale").Value
                        XF_MemberGradeMinDiscount = .Item("XF_MemberGradeMinDiscount").Value
                        ' The value from the ftSingle field is converted into the
                        ' lbeCheckOutFormOpion enum member.
                        XF_CheckOutFormOption = .Item("XF_CheckOutFormOption").Value
                        SQ_IncreaseCount = .Item("SQ_IncreaseCount").Value
                        SQ_MemberStoreValue = .Item("SQ_MemberStoreValue").Value
                        SQ_RejectOrder = .Item("SQ_RejectOrder").Value
                        SQ_ScoreConvert = .Item("SQ_ScoreConvert").Value
                        SQ_MemberRejectProduct = .Item("SQ_MemberRejectProduct").Value
                        OT_BarItemQtyColor = .Item("OT_BarItemQtyColor").Value
                        OT_BarItemAmountColor = .Item("OT_BarItemAmountColor").Value
                        OT_ChartForeColor = .Item("OT_ChartForeColor").Value
                        OT_ChartBackColor = .Item("OT_ChartBackColor").Value
                        OT_FormBackColor = .Item("OT_FormBackColor").Value
                        QT_BarItemAddColor = .Item("QT_BarItemAddColor").Value
                        QT_BarItemAddTotalColor = .Item("QT_BarItemAddTotalColor").Value
                        QT_BarItemSubColor = .Item("QT_BarItemSubColor").Value
                        QT_BarItemSubTotalColor = .Item("QT_BarItemSubTotalColor").Value
                        QT_BarBackColor = .Item("QT_BarBackColor").Value
                        QT_NavBackColor = .Item("QT_NavBackColor").Value
                        ' This is the last plain column loaded. The five flag bytes are loaded
                        ' into their MyBitArray objects after it.
                        QT_FormBackColor = .Item("QT_FormBackColor").Value
                        ' Loading replaces all eight bits of each flag byte. Any flag changes made
                        ' through the properties that were not yet written to the fields are lost.
                        m_BitArray1.ByteValue = .Item("BitArray1").Value
                        m_BitArray2.ByteValue = .Item("BitArray2").Value
                        m_BitArray3.ByteValue = .Item("BitArray3").Value
                        m_BitArray4.ByteValue = .Item("BitArray4").Value
                        m_BitArray5.ByteValue = .Item("BitArray5").Value
                    End If
                End With
            End Sub

            Public Overrides Sub GenerateValuesForNewRecord()
                ' There is no extra step for new records. The override only calls the base, so any
                ' change for new rows belongs here after that call.
                MyBase.GenerateValuesForNewRecord()
            End Sub

            Public Overrides Sub GenerateValuesForModify()
                ' The override only delegates to the base. A modify-time change for this table
                ' would go after this call.
                MyBase.GenerateValuesForModify()
            End Sub
        End Class

        ''' <summary>
        ''' Each new record is a CCoreParameterRecord, and the constructor is handed this table.
        ''' </summary>
        Protected Overrides Function OnNewRecord() As TRecordBase
            ' The record is built with this table, so its SyncWithFields works on this table's
            ' Fields through Table.
            Dim r As New CCoreParameterRecord(Me)
            Return r
        End Function

        ''' <summary>
        ''' IsProfessionParam is passed along so the new table registers ID as the key exactly when
        ''' this one does.
        ''' </summary>
        Public Overrides Function NewTable() As TTableBase
            ' Passing App and IsProfessionParam means the copy registers the same columns and
            ' makes ID the key exactly when this table does.
            Return New CCoreParameterTbl(App, IsProfessionParam)
        End Function
    End Class


End Namespace

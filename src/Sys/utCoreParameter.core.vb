' Exposes the password-related settings of a core-parameter record as properties for a property
' grid, all browsable in the "Main" category. Every setter follows one pattern. It ignores a value
' equal to the current one, otherwise stores it both on the typed record member and in the table's
' Fields entry of the same name, and then sets Changed. frmCoreParameter reads Changed to decide
' whether to call SubmitExtend, so a setter that skipped it would lose its edit.
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sys
Imports lbDataAccessHelper
Namespace Sys
    Public Class CPasswordParams
        Inherits VIPCardLibrary.Sys.CCoreParameterBase
        ''' <summary>
        ''' m_FieldList names the seven columns this group covers, comma separated. Each name
        ''' matches a Fields key used by a setter below, so adding a property means adding its
        ''' column here too.
        ''' </summary>
        Public Sub New(ByVal oRec As CCoreParameterTbl.CCoreParameterRecord)
            MyBase.New(oRec)
            m_FieldList = "MM_HasCountConsumePwd,MM_HasScoreConsumePwd,MM_HasScoreConvertPwd,MM_HasStoreConsumePwd," & _
                "MM_MemberInitPwd,MM_PwdMode,MM_HasMemberSignPwd"
        End Sub
        <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Main"), System.ComponentModel.Description("会员卡初始密码")> _
         Public Property 会员卡初始密码() As String
            Get
                Return Me.ParamRecord.MM_MemberInitPwd
            End Get
            Set(value As String)

                ' Writing the same text again leaves Changed unset, and pSave then submits nothing
                ' for this group.
                If Me.ParamRecord.MM_MemberInitPwd <> value Then
                    Me.ParamRecord.MM_MemberInitPwd = value
                    ' The Fields entry is updated alongside the record member so both hold the new
                    ' value.
                    ParamRecord.Table.Fields("MM_MemberInitPwd").Value = value
                    Me.Changed = True
                End If


            End Set
        End Property
        <System.ComponentModel.Description("计次消费是否需要密码"), System.ComponentModel.Category("Main"), System.ComponentModel.Browsable(True)> _
        Public Property 计次消费是否需要密码() As lbeYesNo
            Get
                Return Me.ParamRecord.MM_HasCountConsumePwd
            End Get
            Set(ByVal value As lbeYesNo)
                ' For lbeYesNo properties the grid offers the enum's members as choices; the
                ' comparison is on the enum value.
                If Me.ParamRecord.MM_HasCountConsumePwd <> value Then
                    Me.ParamRecord.MM_HasCountConsumePwd = value
                    ParamRecord.Table.Fields("MM_HasCountConsumePwd").Value = value
                    Me.Changed = True
                End If
            End Set
        End Property
        <System.ComponentModel.Description("积分消费是否需要密码"), System.ComponentModel.Category("Main"), System.ComponentModel.Browsable(True)> _
          Public Property 积分消费是否需要密码() As lbeYesNo
            Get
                Return Me.ParamRecord.MM_HasScoreConsumePwd
            End Get
            Set(ByVal value As lbeYesNo)
                If Me.ParamRecord.MM_HasScoreConsumePwd <> value Then
                    Me.ParamRecord.MM_HasScoreConsumePwd = value
                    ParamRecord.Table.Fields("MM_HasScoreConsumePwd").Value = value
                    Me.Changed = True
                End If
            End Set
        End Property
        <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Main"), System.ComponentModel.Description("积分兑换是否需要密码")> _
        Public Property 积分兑换是否需要密码() As lbeYesNo
            Get
                Return Me.ParamRecord.MM_HasScoreConvertPwd
            End Get
            Set(ByVal value As lbeYesNo)
                If Me.ParamRecord.MM_HasScoreConvertPwd <> value Then
                    Me.ParamRecord.MM_HasScoreConvertPwd = value
                    ParamRecord.Table.Fields("MM_HasScoreConvertPwd").Value = value
                    Me.Changed = True
                End If
            End Set
        End Property
        <System.ComponentModel.Category("Main"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("库存预警值")> _
        Public Property 密码输入模式() As lbePwdMode
            Get
                Return Me.ParamRecord.MM_PwdMode
            End Get
            Set(ByVal value As lbePwdMode)
                ' lbePwdMode is an enum, so the grid limits input to its members.
                If Me.ParamRecord.MM_PwdMode <> value Then
                    Me.ParamRecord.MM_PwdMode = value
                    ParamRecord.Table.Fields("MM_PwdMode").Value = value
                    Me.Changed = True
                End If
            End Set
        End Property
        <System.ComponentModel.Description("储值消费是否需要密码"), System.ComponentModel.Browsable(True), System.ComponentModel.Category("Main")> _
        Public Property 储值消费是否需要密码() As lbeYesNo
            Get
                Return Me.ParamRecord.MM_HasStoreConsumePwd
            End Get
            Set(ByVal value As lbeYesNo)
                If Me.ParamRecord.MM_HasStoreConsumePwd <> value Then
                    Me.ParamRecord.MM_HasStoreConsumePwd = value
                    ParamRecord.Table.Fields("MM_HasStoreConsumePwd").Value = value
                    Me.Changed = True
                End If
            End Set
        End Property


        <System.ComponentModel.Description("会员登记是否输入密码"), System.ComponentModel.Browsable(True), System.ComponentModel.Category("Main")> _
        Public Property 会员登记是否输入密码() As lbeYesNo
            Get
                ' ParamRecord without Me refers to the same inherited record as in the other
                ' properties.
                Return ParamRecord.MM_HasMemberSignPwd
            End Get
            Set(ByVal value As lbeYesNo)
                If ParamRecord.MM_HasMemberSignPwd <> value Then
                    ParamRecord.MM_HasMemberSignPwd = value
                    ParamRecord.Table.Fields("MM_HasMemberSignPwd").Value = value
                    Me.Changed = True
                End If
            End Set
        End Property
    End Class
End Namespace

' Exposes yes/no switches from a core parameter record as browsable, categorised properties for a
' property editor. Each setter acts only when the new value differs from the current one. It then
' updates the record member, mirrors the change into the table's field list, and sets Changed.
' 员工提成 is the exception: it is backed by a Boolean and saved through UpdateBitArrayFieldVal
' instead of a named field.
Imports VIPCardLibrary.Enums

Namespace Sys
    Public Class CAuthorizeParams
        Inherits CCoreParameterBase

        Public Sub New(ByVal oRec As CCoreParameterTbl.CCoreParameterRecord)
            MyBase.New(oRec)
            ' Comma-separated column list used by the base class. BitArray1 has no property of its
            ' own here, and 员工提成 changes reach it through UpdateBitArrayFieldVal.
            m_FieldList = "SQ_IncreaseCount,SQ_MemberStoreValue,SQ_RejectOrder,SQ_ScoreConvert,SQ_MemberRejectProduct,BitArray1"
        End Sub

        ''' <summary>
        ''' The Browsable, Category and Description attributes control whether and how a property
        ''' editor shows this property.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
         <System.ComponentModel.Category("Main")> _
         <System.ComponentModel.Description("增加计次")> _
         Public Property 增加计次() As lbeYesNo
            Get
                Return ParamRecord.SQ_IncreaseCount
            End Get
            Set(ByVal value As lbeYesNo)
                ' Comparing first keeps Changed untouched when the value is unchanged. Writing
                ' both the member and the field keeps record and field list in step without a
                ' SyncWithFields call.
                If ParamRecord.SQ_IncreaseCount <> value Then
                    ParamRecord.SQ_IncreaseCount = value
                    ParamRecord.Table.Fields("SQ_IncreaseCount").Value = value
                    Me.Changed = 255
                End If
            End Set
        End Property

        <System.ComponentModel.Browsable(True)> _
          <System.ComponentModel.Category("Main")> _
          <System.ComponentModel.Description("会员储值")> _
          Public Property 会员储值() As lbeYesNo
            Get
                Return ParamRecord.SQ_MemberStoreValue
            End Get
            Set(ByVal value As lbeYesNo)
                If ParamRecord.SQ_MemberStoreValue <> value Then
                    ParamRecord.SQ_MemberStoreValue = value
                    ParamRecord.Table.Fields("SQ_MemberStoreValue").Value = value
                    Me.Changed = 255
                End If
            End Set
        End Property

        <System.ComponentModel.Browsable(True)> _
          <System.ComponentModel.Category("Main")> _
          <System.ComponentModel.Description("单据撤消")> _
          Public Property 单据撤消() As lbeYesNo
            Get
                Return ParamRecord.SQ_RejectOrder
            End Get
            Set(ByVal value As lbeYesNo)
                If ParamRecord.SQ_RejectOrder <> value Then
                    ParamRecord.SQ_RejectOrder = value
                    ParamRecord.Table.Fields("SQ_RejectOrder").Value = value
                    Me.Changed = 255
                End If
            End Set
        End Property

        <System.ComponentModel.Browsable(True)> _
          <System.ComponentModel.Category("Main")> _
          <System.ComponentModel.Description("积分兑换")> _
          Public Property 积分兑换() As lbeYesNo
            Get
                Return ParamRecord.SQ_ScoreConvert
            End Get
            Set(ByVal value As lbeYesNo)
                If ParamRecord.SQ_ScoreConvert <> value Then
                    ParamRecord.SQ_ScoreConvert = value
                    ParamRecord.Table.Fields("SQ_ScoreConvert").Value = value
                    Me.Changed = 255
                End If
            End Set
        End Property

        <System.ComponentModel.Browsable(True)> _
          <System.ComponentModel.Category("Main")> _
          <System.ComponentModel.Description("顾客退货")> _
          Public Property 顾客退货() As lbeYesNo
            Get
                Return ParamRecord.SQ_MemberRejectProduct
            End Get
            Set(ByVal value As lbeYesNo)
                If ParamRecord.SQ_MemberRejectProduct <> value Then
                    ParamRecord.SQ_MemberRejectProduct = value
                    ParamRecord.Table.Fields("SQ_MemberRejectProduct").Value = value
                    Me.Changed = 255
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike the others, this switch is stored as the Boolean EnableEmployeeMention and
        ''' converted to and from lbeYesNo.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
          <System.ComponentModel.Category("Main")> _
          <System.ComponentModel.Description("员工提成")> _
          Public Property 员工提成() As lbeYesNo
            Get
                ' True maps to 是 and False to 否. The Object result of IIf is converted to lbeYesNo
                ' on return.
                Return IIf(ParamRecord.EnableEmployeeMention, lbeYesNo.是, lbeYesNo.否)
            End Get
            Set(ByVal value As lbeYesNo)
                ' Any value other than 是 counts as False.
                Dim bValue As Boolean = IIf(value = lbeYesNo.是, True, False)
                If ParamRecord.EnableEmployeeMention <> bValue Then
                    ParamRecord.EnableEmployeeMention = value
                    ' The stored field changes through UpdateBitArrayFieldVal(0) instead of a
                    ' direct Fields write.
                    ParamRecord.UpdateBitArrayFieldVal(0)
                    Me.Changed = 255
                End If
            End Set
        End Property
    End Class

End Namespace

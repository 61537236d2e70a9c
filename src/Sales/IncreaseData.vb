' Carries the increments that an order applies to a member's stored value, scores and consumption
' totals, tagged with the sales order type. CIncreaseData holds the shared amounts, and
' CShopIncreaseData adds a message count and an undo flag. The derived Clear and CopyFrom call the
' base versions first and then handle their own fields. Any further subclass that adds fields must
' extend both methods in the same way to keep those fields reset and copied.
Imports VIPCardLibrary.Enums

Namespace Sales

Public Class CIncreaseData
    Protected m_SalesOrderType As lbeSalesOrderType

    Public StoredValueAmount As Single = 0      '注入金额
    Public GiveValueAmount As Single = 0        '赠送金额
    Public StoredScoreQty As Single = 0         '注入积分
    Public StoredSysScoreQty As Single = 0      '注入积分
    Public LastConsumedDate As Date = CFormat.ZeroDate     '最后消费日期
    Public AccTotalAmount As Single = 0         '累计消费金额
    Public AccTotalScoreQty As Single = 0       '累计消费积分
    Public AccTotalSysScoreQty As Single = 0    '累计消费积分
    Public ConsumedCount As Int32 = 0           '消费累计次数
    Public ConsumedAmount As Single = 0         '消费金额

    ''' <summary>
    ''' The stored value counts both injected and given money, e.g. 100 injected plus 20 given
    ''' returns 120.
    ''' </summary>
    Public Function GetStoredValueAmount() As Single
        Return StoredValueAmount + GiveValueAmount
    End Function

    ''' <summary>
    ''' Resets every amount, count and date, but SalesOrderType keeps its value.
    ''' </summary>
    Public Overridable Sub Clear()
        StoredValueAmount = 0
        GiveValueAmount = 0
        StoredScoreQty = 0
        StoredSysScoreQty = 0
        AccTotalAmount = 0
        AccTotalScoreQty = 0
        AccTotalSysScoreQty = 0
        LastConsumedDate = CFormat.ZeroDate
        ConsumedCount = 0
        ConsumedAmount = 0
    End Sub

    Public Property SalesOrderType() As lbeSalesOrderType
        Get
            Return m_SalesOrderType
        End Get
        Set(ByVal Value As lbeSalesOrderType)
            m_SalesOrderType = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the same fields that Clear resets; SalesOrderType is not copied.
    ''' </summary>
    Public Overridable Sub CopyFrom(ByVal oIncreaseData As CIncreaseData)
        With oIncreaseData
            Me.StoredValueAmount = .StoredValueAmount
            Me.GiveValueAmount = .GiveValueAmount
            Me.StoredScoreQty = .StoredScoreQty
            Me.StoredSysScoreQty = .StoredSysScoreQty
            Me.AccTotalAmount = .AccTotalAmount
            Me.AccTotalScoreQty = .AccTotalScoreQty
            Me.AccTotalSysScoreQty = .AccTotalSysScoreQty
            Me.LastConsumedDate = .LastConsumedDate
            Me.ConsumedCount = .ConsumedCount
            Me.ConsumedAmount = .ConsumedAmount
        End With
    End Sub
End Class

Public Class CShopIncreaseData
    Inherits CIncreaseData

    Public StoredMsgCount As Int32 = 0          '注入消息数
    Public IsUndoOrder As Byte = 0      '是否处于反结状态

    ''' <summary>
    ''' StoredMsgCount is reset, while IsUndoOrder keeps its current value.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
        StoredMsgCount = 0
    End Sub

    Public Overrides Sub CopyFrom(ByVal oIncreaseData As CIncreaseData)
        MyBase.CopyFrom(oIncreaseData)

        ' When the source is a plain CIncreaseData, the message count and undo flag keep their
        ' current values here.
        If TypeOf oIncreaseData Is CShopIncreaseData Then
            With CType(oIncreaseData, CShopIncreaseData)
                Me.StoredMsgCount = .StoredMsgCount
                Me.IsUndoOrder = .IsUndoOrder
            End With
        End If
    End Sub
End Class

End Namespace

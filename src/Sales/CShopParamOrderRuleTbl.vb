Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales
''' <summary>
''' 店内设定参数-整单规则 (Sales_ShopParam_OrderRule): amount tiers of a shop. An order whose amount
''' reaches MinSalesAmount gets DiscountSpecialFavour percent off and ScoreSpecialFavour percent
''' extra points; the highest tier reached applies.
''' </summary>
Public Class CShopParamOrderRuleTbl
    Inherits TKeyLineDetailTbl

    ''' <summary>
    ''' Lines are tied to the parent record through the ShopID key, so this table holds the amount
    ''' tiers of the shop whose parameter record is passed. CShopParameterRecord.WholeOrderRuleTbl
    ''' passes itself as that parent.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, "Sales_ShopParam_OrderRule", oParentRecord, "ShopID", "店面")
        TableText = "整单规则"
        With Fields
            .AddNumericField("MinSalesAmount", "整单金额达到", MyNumericDataType.Money, 0, 0)
            .AddNumericField("DiscountSpecialFavour", "整单优惠(%)", MyNumericDataType.Single, 0, 0)
            .AddNumericField("ScoreSpecialFavour", "额外赠送积分(%)", MyNumericDataType.Single, 0, 0)
        End With
    End Sub

    ''' <summary>
    ''' Every loaded row is a CShopParamOrderRuleRecord, so FindByAmount can assign Rows(i) to that
    ''' type.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CShopParamOrderRuleRecord(Me)
    End Function

    ''' <summary>
    ''' The copy keeps the same App and parent record, so it reads the same shop's tiers.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New CShopParamOrderRuleTbl(App, ParentRecord)
    End Function

    ''' <summary>
    ''' The loaded tier with the highest MinSalesAmount not above fTotalAmount; Nothing below the
    ''' lowest tier.
    ''' </summary>
    Public Function FindByAmount(ByVal fTotalAmount As Double) As CShopParamOrderRuleRecord
        ' oFound stays Nothing until a tier at or below the amount is seen, so an amount under
        ' every tier returns Nothing.
        Dim oFound As CShopParamOrderRuleRecord = Nothing
        For i As Integer = 0 To Rows.UBound
            Dim oRecord As CShopParamOrderRuleRecord = Rows(i)
            ' The row order does not matter, because each row is compared with the best row so
            ' far. For example, with tiers 500, 100 and 200 and a total of 350: 500 is skipped,
            ' then 100 is taken, then 200 replaces it, so 200 is returned. Of two tiers with the
            ' same amount, the first one stays, because the test is strictly greater.
            If oRecord.MinSalesAmount <= fTotalAmount AndAlso (oFound Is Nothing OrElse oRecord.MinSalesAmount > oFound.MinSalesAmount) Then oFound = oRecord
        Next
        Return oFound
    End Function

    Public Class CShopParamOrderRuleRecord
        Inherits TKeyLineDetailRecord
        Public MinSalesAmount As Single = 0
        Public DiscountSpecialFavour As Single = 0
        Public ScoreSpecialFavour As Single = 0

        Public Sub New(ByVal oTable As CShopParamOrderRuleTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' When bRecordToField is True, the public members are copied into the table's fields for
        ''' saving. When it is False, they are read back from the fields. The base class syncs its
        ''' own members first.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("MinSalesAmount").Value = MinSalesAmount
                    .Item("DiscountSpecialFavour").Value = DiscountSpecialFavour
                    .Item("ScoreSpecialFavour").Value = ScoreSpecialFavour
                Else
                    MinSalesAmount = .Item("MinSalesAmount").Value
                    DiscountSpecialFavour = .Item("DiscountSpecialFavour").Value
                    ScoreSpecialFavour = .Item("ScoreSpecialFavour").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace

' Defines the grid layout for member sales summaries, where each row holds a member's product
' quantity and discounted amount by shop, year and month. The constructor builds the whole field
' list on top of the VIP card table base. The table never creates records of its own, and NewTable
' returns a fresh copy with the same layout.
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales.Order

    '会员销售汇总
    Public Class CMemberTotalFormatTbl
        Inherits TVIPCardTable
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp, "")
            '------------------------------------
            TableText = "格式化表格使用"
            With Fields
                Dim oField As TField
                'MemberID
                oField = .AddNumericField("MemberID", "MemberID", MyNumericDataType.Int32, 0, 0)
                ' MemberID is the key field but stays hidden, so the grid identifies members by
                ' card number and name.
                oField.IsPrimaryKey = True
                oField.ShowInGrid = False
                '基本资料
                '卡号
                oField = .AddTextField("CardNo", "会员卡号", 20)
                '客户姓名
                oField = .AddTextField("MemberName", "会员姓名", 35)
                '店铺
                oField = .AddTextField("ShopID", "店铺", 35)
                'YearID
                oField = .AddNumericField("YearID", "年份", MyNumericDataType.Int32, 0, 0)
                'MonthID
                oField = .AddNumericField("MonthID", "月份", MyNumericDataType.Int32, 0, 0)
                ' ProductID
                oField = .AddNumericField("ProductID", "ProductID", MyNumericDataType.Int32, 0, 0)
                ' ProductID stays in the row but is hidden, and users see ProductCode and
                ' ProductName instead.
                oField.ShowInGrid = False

                '产品编码
                oField = .AddTextField("ProductCode", "产品编码", 20)
                '产品名称
                oField = .AddTextField("ProductName", "产品名称", 35)

                '数量
                oField = .AddNumericField("TotalQtyOrdered", "消费产品数量", MyNumericDataType.Int32, 0, 0)

                '金额
                oField = .AddNumericField("TotalAmountDiscount", "消费产品金额", MyNumericDataType.Decimal_18_4, 0, 0)
            End With
            '------------------------------------
        End Sub

        ''' <summary>
        ''' The body is empty, so VB returns False, the Boolean default.
        ''' </summary>
        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            ' Returns Nothing, so this table supplies no new record object.
            Return Nothing
        End Function

        Public Overrides Function NewTable() As TTableBase
            ' The new instance runs the same constructor with the same application object, so it
            ' gets an identical field list.
            Return New CMemberTotalFormatTbl(Me.App)
        End Function
    End Class

End Namespace

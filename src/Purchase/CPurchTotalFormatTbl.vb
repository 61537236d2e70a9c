' Defines a column layout, with an empty table name passed to the base, for formatting a purchase
' total grid. Its columns are product code and name, shop, year, month, quantity ordered and line
' total, keyed on a hidden ProductID.
Imports lbDataAccessHelper.lbnDataAccess

Namespace Purchase
''' <summary>
''' 采购汇总表
''' </summary>
Public Class CPurchTotalFormatTbl
    Inherits TVIPCardTable

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "")
        TableText = "格式化表格使用"
        With Fields
            ' ProductID is the primary key but is kept out of the grid.
            With .AddNumericField("ProductID", "ProductID", MyNumericDataType.Int, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            .AddTextField("ProductCode", "产品编码", 20)
            .AddTextField("ProductName", "产品名称", 35)
            .AddTextField("ShopID", "店铺", 35)
            .AddNumericField("YearID", "年份", MyNumericDataType.Int, 0, 0)
            .AddNumericField("MonthID", "月份", MyNumericDataType.Int, 0, 0)
            .AddNumericField("QtyOrdered", "进货数量", MyNumericDataType.Int, 0, 0)
            .AddNumericField("LineTotal", "进货总金额", MyNumericDataType.Decimal, 0, 0)
        End With
    End Sub

    ''' <summary>
    ''' Nothing in a Boolean function evaluates to False.
    ''' </summary>
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
        Return Nothing
    End Function


    ''' <summary>
    ''' No record object is created for this layout.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return Nothing
    End Function

    ''' <summary>
    ''' The new instance is bound to the same application object and rebuilds the same field list in
    ''' its constructor.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New CPurchTotalFormatTbl(Me.App)
    End Function
End Class
End Namespace

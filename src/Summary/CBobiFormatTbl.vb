' Builds a column layout of text date and shop fields, integer year and month, and two-decimal
' sales, score and ratio fields. It creates no records itself, and NewTable returns a fresh copy
' with the same layout.
Imports VIPCardLibrary.ReportTable
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Summary
Namespace Summary
Public Class CBobiFormatTbl : Inherits TVIPCardTable
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "")
        Me.TableText = "格式化表格使用"

        With Me.Fields
            Dim oField As lbDataAccessHelper.lbnDataAccess.TField
            ' Each Add call returns the field it just created, so the TextFormat line that follows
            ' applies only to that field.
            oField = .AddTextField("LDate", "日期", 20)
            oField = .AddTextField("ShopID", "店铺", 35)
            oField = .AddNumericField("YearID", "年份", MyNumericDataType.jlInteger, 0, 0)
            oField = .AddNumericField("MonthID", "月份", MyNumericDataType.jlInteger, 0, 0)
            oField = .AddNumericField("TotalAmountDiscount", "销售额", MyNumericDataType.jlNumeric, 0, 0)
            ' With "0.00", a value of 1234.5 shows as 1234.50.
            oField.TextFormat = "0.00"
            oField = .AddNumericField("StoredScoreQty", "赠送积分", MyNumericDataType.jlNumeric, 0, 0)
            oField.TextFormat = "0.00"
            oField = .AddNumericField("BobiRate", "拨比（%）", MyNumericDataType.jlReal, 0, 0)
            oField.TextFormat = "0.00"

        End With

    End Sub
    ''' <summary>
    ''' With no body, this always returns False, the Boolean default.
    ''' </summary>
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
    End Function
    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        Return Nothing
    End Function
    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        ' The constructor rebuilds the same fields, tied to this table's App.
        Return New CBobiFormatTbl(Me.App)
    End Function

End Class
End Namespace

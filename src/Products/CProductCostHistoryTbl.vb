Imports lbDataAccessHelper.lbnDataAccess

Namespace Products
''' <summary>
''' 历史成本价: the cost prices of one product, one row per start date, held under the product
''' record. The product keeps its history when it is deleted (DeleteFollowParent is set off by
''' CProductTbl).
''' </summary>
Public Class CProductCostHistoryTbl
    Inherits TProductDetailTbl

    ''' <summary>
    ''' The parent record is handed to the detail base table, so the rows loaded here are those held
    ''' under that product record.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, "Prod_ProductCostHistory", oParentRecord)
        TableText = "历史成本价"
        With Fields
            ' StartDate is the only key column declared in this table, and no line number column
            ' is added, so within one product two cost rows cannot share a start date.
            With .AddDateTimeField("StartDate", "开始日期", False)
                .IsPrimaryKey = True
            End With
            .AddNumericField("CostPrice", "成本价", MyNumericDataType.Money, 0, 0)
            ' EndDate is stored as its own column; nothing here derives it from the next row's
            ' StartDate, so the code that writes a row must set it.
            .AddDateTimeField("EndDate", "结束日期", False)
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CProductCostHistoryRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        ' The copy gets the same parent record, so it reads the same product's history.
        Return New CProductCostHistoryTbl(App, ParentRecord)
    End Function

    Public Class CProductCostHistoryRecord
        Inherits TProductDetailRecord
        Public StartDate As Date = CFormat.ZeroDate()
        Public CostPrice As Single = 0
        Public EndDate As Date = CFormat.ZeroDate()

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            ' The base columns are synced first, then the three history columns below.
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("StartDate").Value = StartDate
                    .Item("CostPrice").Value = CostPrice
                    .Item("EndDate").Value = EndDate
                Else
                    StartDate = .Item("StartDate").Value
                    CostPrice = .Item("CostPrice").Value
                    EndDate = .Item("EndDate").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace

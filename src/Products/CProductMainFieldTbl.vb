Imports lbDataAccessHelper.lbnDataAccess

Namespace Products
''' <summary>
''' The main fields of products (code, name, short cut, specification, node image) as the product
''' pick list shows them. The product view with category already reads them, so this table is that
''' view under the name the pick list items (CProductStkListItem) use.
''' </summary>
Public Class CProductMainFieldTbl
    Inherits CProductWithCategoryView

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp)
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CProductMainFieldRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CProductMainFieldTbl(App)
    End Function

    Public Class CProductMainFieldRecord
        Inherits CProductWithCategoryView.CProductWithCategoryRecord

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub
    End Class
End Class
End Namespace

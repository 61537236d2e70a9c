Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Products
''' <summary>
''' 商品扩展表: the user-defined columns of products, in the table named by the system table for
''' etProductTbl. Its columns come from the field definitions (TExpandTableTbl); one row per
''' product, keyed by the parent product's ProductID.
''' </summary>
Public Class CProductExpandTbl
    Inherits TExpandTableTbl

    ''' <summary>
    ''' The values of the definition columns before any row is read, given to every new record.
    ''' </summary>
    Private m_DefaultValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTblName As String, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, sTblName, lbeTableType.etProductTbl, oParentRecord)
        With Fields
            ' The key column is part of every expand table even when no definition row names it.
            If Not .ContainsKey("ProductID") Then .AddNumericField("ProductID", "ProductID", MyNumericDataType.[Integer], 0, 0)
            .Item("ProductID").IsPrimaryKey = True
            .Item("ProductID").ShowInGrid = False
            For i As Integer = 0 To .UBound
                m_DefaultValues(.Item(i).Name) = .Item(i).Value
            Next
        End With
    End Sub

    Public ReadOnly Property ProductID() As Integer
        Get
            Return TProductDetailTbl.gParentProductID(m_ParentRecord)
        End Get
    End Property

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        If m_ParentRecord Is Nothing Then Return MyBase.OnGetWhereSegment_SelectAll()
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "ProductID=" & ProductID)
    End Function

    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Return oApp.DB.DeleteHead & TableName & " where RegisterID=" & RegisterID & " and ProductID=" & ProductID
    End Function

    ''' <summary>
    ''' One row per product: there are no line numbers.
    ''' </summary>
    Public Overrides Sub SetLineNumbers()
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CProductExpandRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CProductExpandTbl(App, TableName, ParentRecord)
    End Function

    ''' <summary>
    ''' A product's expand row. The columns are only known at run time, so the record keeps its
    ''' values by column name; the base columns (RegisterID, DeleteFlag, OpUserID, dates) are kept by
    ''' TVIPCardRecord, and ProductID always follows the parent product.
    ''' </summary>
    Public Class CProductExpandRecord
        Inherits TVIPCardRecord
        Private m_Values As Dictionary(Of String, Object)

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
            m_Values = New Dictionary(Of String, Object)(CType(oTable, CProductExpandTbl).m_DefaultValues, StringComparer.OrdinalIgnoreCase)
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            Dim oTable As CProductExpandTbl = CType(Table, CProductExpandTbl)
            With oTable.Fields
                For i As Integer = 0 To .UBound
                    With .Item(i)
                        If bRecordToField Then
                            If m_Values.ContainsKey(.Name) Then .Value = m_Values(.Name)
                        Else
                            m_Values(.Name) = .Value
                        End If
                    End With
                Next
                If bRecordToField AndAlso Not oTable.ParentRecord Is Nothing Then .Item("ProductID").Value = oTable.ProductID
            End With
            ' The base runs last so that its columns win over the copies kept here.
            MyBase.SyncWithFields(bRecordToField)
        End Sub
    End Class
End Class
End Namespace

Imports lbDataAccessHelper.lbnDataAccess

Namespace Products
''' <summary>
''' Base of the detail tables of one product (cost history, documents, commission items): rows
''' carry the parent product's ProductID, selects and deletes are limited to it, and tables with a
''' LineNumber number their rows. Without a parent record (the cache builds such tables) selects
''' cover every product of the register.
''' </summary>
Public MustInherit Class TProductDetailTbl
    Inherits TDetailTable

    Public MustOverride Overrides Function NewTable() As TTableBase
    Protected MustOverride Overrides Function OnNewRecord() As TRecordBase

    Protected Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, sTableName, oParentRecord)
        Dim f As TField = Fields.AddNumericField("ProductID", "ProductID", MyNumericDataType.[Integer], 0, 0)
        f.IsPrimaryKey = True
        f.ShowInGrid = False
    End Sub

    ''' <summary>
    ''' The ProductID of a product record, 0 when there is none. Also used by CProductExpandTbl.
    ''' </summary>
    Friend Shared Function gParentProductID(ByVal oParentRecord As TVIPCardRecord) As Integer
        If oParentRecord Is Nothing Then Return 0
        Return CType(oParentRecord, CProductTbl.CProductRecord).ProductID
    End Function

    Public ReadOnly Property ProductID() As Integer
        Get
            Return gParentProductID(m_ParentRecord)
        End Get
    End Property

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        If m_ParentRecord Is Nothing Then Return MyBase.OnGetWhereSegment_SelectAll()
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "ProductID=" & ProductID)
    End Function

    ''' <summary>
    ''' Hard delete of the parent product's rows in the current register.
    ''' </summary>
    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Return oApp.DB.DeleteHead & TableName & " where RegisterID=" & RegisterID & " and ProductID=" & ProductID
    End Function

    ''' <summary>
    ''' Renumbers LineNumber 1, 2, 3… in row order; tables without a LineNumber are left alone.
    ''' </summary>
    Public Overrides Sub SetLineNumbers()
        If Not Fields.ContainsKey("LineNumber") Then Return
        For i As Integer = 0 To Rows.UBound
            CType(Rows(i), TProductDetailRecord).LineNumber = i + 1
        Next
    End Sub
End Class

''' <summary>
''' A row of a product detail table. ProductID is the table's parent product; in a table without
''' a parent it is the value the row was loaded with.
''' </summary>
Public Class TProductDetailRecord
    Inherits TVIPCardRecord
    Public LineNumber As Integer = 0
    Private m_ProductID As Integer = 0

    Public Sub New(ByVal oTable As TTableBase)
        MyBase.New(CType(oTable, TVIPCardTable))
    End Sub

    Public ReadOnly Property ProductID() As Integer
        Get
            With CType(Table, TProductDetailTbl)
                If .ParentRecord Is Nothing Then Return m_ProductID
                Return .ProductID
            End With
        End Get
    End Property

    Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        MyBase.SyncWithFields(bRecordToField)
        With Table.Fields
            If bRecordToField Then
                .Item("ProductID").Value = ProductID
            Else
                m_ProductID = .Item("ProductID").Value
            End If
            If .ContainsKey("LineNumber") Then
                If bRecordToField Then
                    .Item("LineNumber").Value = LineNumber
                Else
                    LineNumber = .Item("LineNumber").Value
                End If
            End If
        End With
    End Sub

    Public Overrides Sub GenerateValuesForNewRecord()
        MyBase.GenerateValuesForNewRecord()
        ' A line without a number takes the next one of the register.
        If LineNumber < 1 AndAlso Table.Fields.ContainsKey("LineNumber") Then LineNumber = CInt(Table.GetMaxID("LineNumber") + 1L)
    End Sub
End Class
End Namespace

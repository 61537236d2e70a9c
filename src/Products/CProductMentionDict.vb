Imports VIPCardLibrary.lbDataAccessHelper.ComparisonOperators
Imports VIPCardLibrary.lbDataAccessHelper.SQL

Namespace Products
''' <summary>
''' Holds at most one mention table per product ID.
''' </summary>
Public Class CProductMentionDict

    Public Function SafeAdd(ByVal nProductID As Integer) As CProductMentionTblEx
        If m_Dict.ContainsKey(nProductID) Then
            Return m_Dict(nProductID)
        Else
            Dim oProductMentionTbl As New CProductMentionTblEx(m_ProductTbl.App, nProductID)
            ' The entry is stored before loading, so if LoadFromTable fails it stays cached and
            ' later calls return it without loading again.
            m_Dict.Add(nProductID, oProductMentionTbl)
            oProductMentionTbl.LoadFromTable()
            Return oProductMentionTbl
        End If
    End Function

    Public Function SafeAdd(ByVal oProductRecord As CProductTbl.CProductRecord) As CProductMentionTblEx
        Return SafeAdd(oProductRecord.ProductID)
    End Function

    ''' <summary>
    ''' Never loads; returns Nothing for a product not yet added through SafeAdd.
    ''' </summary>
    Public Function SafeItem(ByVal nProductID As Integer) As CProductMentionTblEx
        If m_Dict.ContainsKey(nProductID) Then
            Return m_Dict(nProductID)
        Else
            Return Nothing
        End If
    End Function
   
    ''' <summary>
    ''' Entries dropped here are reloaded from the database on the next SafeAdd.
    ''' </summary>
    Public Sub Clear()
        m_Dict.Clear()
    End Sub

    'do konstruktora wchodzi CProductTbl dlatego, ze do CProductMentionTblEx trzeba bedzie wejsc potem Type itp
    'a to jest najlatwiej zrobic przez CProductTbl; co zas do CProductTbl to nie zawsze bedzie 
    'dostepny przez oApp, bo musi byc juz nadpisany
    Public Sub New(ByVal oProductTbl As CProductTbl)
        m_Dict = New Dictionary(Of Integer, CProductMentionTblEx)()
        m_ProductTbl = oProductTbl
    End Sub

    Public ReadOnly Property ProductTbl() As CProductTbl
        Get
            Return m_ProductTbl
        End Get
    End Property

    Private m_Dict As Dictionary(Of Integer, CProductMentionTblEx)

    Private m_ProductTbl As CProductTbl


End Class
End Namespace

Imports VIPCardLibrary.Products
Imports VIPCardLibrary.Sales

Namespace HumanResources
''' <summary>
''' The category rules of a consumption rate table (rows with ProductID 0 and a CategoryID),
''' grouped by CategoryID. The sales formulas fall back to them when no product rule fits.
''' </summary>
Public Class CProductCategMemtionList
    Private m_Dict As New Dictionary(Of Integer, List(Of CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord))

    ''' <summary>
    ''' Adds the category rules among the table's loaded rows; product rules are skipped.
    ''' </summary>
    Public Sub AddFrom(ByVal oTbl As CEmployeeConsumeMentionTbl)
        Dim oRec As CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord
        For i As Integer = 0 To oTbl.Rows.UBound
            oRec = oTbl.Rows(i)
            If oRec.ProductID < 1 AndAlso oRec.CategoryID > 0 Then
                If Not m_Dict.ContainsKey(oRec.CategoryID) Then
                    m_Dict.Add(oRec.CategoryID, New List(Of CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord))
                End If
                m_Dict(oRec.CategoryID).Add(oRec)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The rule of the product's category that fits the worker's position and the member's grade
    ''' best, or Nothing when the category has no fitting rule.
    ''' </summary>
    Public Function Find(ByVal oProduct As CProductTbl.CProductRecord, ByVal oMember As CMemberTbl.CMemberRecord, _
                         ByVal oWorker As CWorkerTbl.CWorkerRecord) As CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord
        If Not m_Dict.ContainsKey(oProduct.CategoryID) Then Return Nothing
        Return CEmployeeConsumeMentionTbl.gFindBest(m_Dict(oProduct.CategoryID), oMember, oWorker)
    End Function
End Class
End Namespace

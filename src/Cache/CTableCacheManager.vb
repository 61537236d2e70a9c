Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess

Namespace Cache
''' <summary>
''' The library's cache manager: the groups built with it register themselves here and have their
''' tables tagged with the library's table kinds.
''' </summary>
Public Class CTableCacheManager
    Inherits TTableCacheManagerBase

    ''' <summary>
    ''' Stamps every table cache of the group with the two kinds (read back as CTableCache.TblTypeA
    ''' and TblTypeB), so the tables registered before this call carry them.
    ''' </summary>
    Public Sub F_SetGroupTblTypes(ByVal oGroup As TTableCacheGroupBase, ByVal eTblTypeA As lbeTblTypeA, ByVal eTblTypeB As lbeTblTypeB)
        For i As Integer = 0 To oGroup.Count - 1
            oGroup(i).SetTblTypes(eTblTypeA, eTblTypeB)
        Next
    End Sub

    ''' <summary>Raised for each row deleted from or written to the cache (Index of the table's Maximum rows).</summary>
    Public Event SyncProgress(ByVal sender As Object, ByVal e As CSyncProgressArgs)
    ''' <summary>Raised when a table is done, with the rows written and deleted.</summary>
    Public Event SyncResult(ByVal sender As Object, ByVal e As CSyncResultArgs)

    ''' <summary>
    ''' Brings the cache application's database up to date with the server's: for each cached table
    ''' of the groups that a group builds (each name once), the rows deleted on the server between
    ''' the two dates (its tombstone, DeletionDate) are deleted from the cache, then the rows changed
    ''' between them (LastEditDate) replace the cache's rows of the same key. Each table is one
    ''' transaction of the cache. False when a database reported an error.
    ''' </summary>
    Public Function Synchronize(ByVal oServerApp As TCommonApplicationLib, ByVal oCacheApp As TCommonApplicationLib, ByVal dStartDate As Date, ByVal dEndDate As Date) As Boolean
        Dim oDone As New List(Of String)
        Dim bOK As Boolean = True
        For Each oGroup As TTableCacheGroupBase In Groups
            For i As Integer = 0 To oGroup.Count - 1
                Dim sTableName As String = oGroup(i).TableName
                If oGroup(i).IsCacheTbl AndAlso Not oDone.Contains(sTableName) Then
                    Dim oTable As TVIPCardTable = TryCast(CreateTableByName(oServerApp, sTableName), TVIPCardTable)
                    If oTable IsNot Nothing Then
                        oDone.Add(sTableName)
                        bOK = pSynchronizeTable(oTable, oServerApp, oCacheApp, dStartDate, dEndDate) AndAlso bOK
                    End If
                End If
            Next
        Next
        Return bOK
    End Function

    Private Function pSynchronizeTable(ByVal oTable As TVIPCardTable, ByVal oServerApp As TCommonApplicationLib, ByVal oCacheApp As TCommonApplicationLib, ByVal dStartDate As Date, ByVal dEndDate As Date) As Boolean
        Dim oTombstone As New TVIPCardTableTombstone(oTable, oCacheApp)
        oTombstone.LoadSynchronizeRecords(oServerApp, dStartDate, dEndDate)
        If oServerApp.DB.HasError() Then Return False
        oTable.LoadSynchronizeRecords(oServerApp, dStartDate, dEndDate)
        If oServerApp.DB.HasError() Then Return False
        Dim oDB As lbnDB.lbcDBBase = oCacheApp.DB
        Dim nMaximum As Integer = oTombstone.Rows.Count + oTable.Rows.Count
        Dim nDeleted As Integer = 0
        oDB.BeginTransaction()
        For i As Integer = 0 To oTombstone.Rows.UBound
            oTombstone.Rows(i).SetValuesToFields()
            nDeleted += Math.Max(0, oDB.NonQuery(oDB.DeleteHead & oTable.TableName & TTableBase.ValidatedWhere(oTombstone.GetWhereSegment())))
            RaiseEvent SyncProgress(Me, New CSyncProgressArgs(oTable.TableName, i + 1, nMaximum))
        Next
        For i As Integer = 0 To oTable.Rows.UBound
            ' The row goes as loaded from the server, keys included, not as its record would save it.
            oTable.Fields.GetValuesFromDataRow(oTable.Rows(i).LoadedDataRow)
            oDB.NonQuery(oDB.DeleteHead & oTable.TableName & TTableBase.ValidatedWhere(oTable.GetWhereSegment()))
            Dim oParams As New lbnDB.CProcParamList()
            Dim oCols As New List(Of String)
            For j As Integer = 0 To oTable.Fields.UBound
                With oTable.Fields(j)
                    If .IsTableField() Then
                        oCols.Add(.Name)
                        oParams.AddParam(.Name, .Value)
                    End If
                End With
            Next
            oDB.NonQuery(oDB.InsertHead & oTable.TableName & " (" & String.Join(",", oCols) & ") values (@" & String.Join(",@", oCols) & ")", CommandType.Text, oParams)
            RaiseEvent SyncProgress(Me, New CSyncProgressArgs(oTable.TableName, oTombstone.Rows.Count + i + 1, nMaximum))
        Next
        If oDB.HasError() Then
            oDB.RollbackTransaction()
            Return False
        End If
        oDB.CommitTransaction()
        RaiseEvent SyncResult(Me, New CSyncResultArgs(oTable.TableName, oTable.Rows.Count, nDeleted))
        Return True
    End Function
End Class

''' <summary>
''' The framework's cache group base under the name the core group (CTableCacheMustGroup) uses.
''' </summary>
Public MustInherit Class CTableCacheGroupBase
    Inherits TTableCacheGroupBase
    Public Sub New(ByVal oTableCacheManager As TTableCacheManagerBase, ByVal sGroupName As String)
        MyBase.New(oTableCacheManager, sGroupName)
    End Sub
End Class
End Namespace

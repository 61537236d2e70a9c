Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardExample
Imports VIPCardLibrary
Imports VIPCardLibrary.Cache
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.Products

''' <summary>
''' Covers four areas: how the cache groups register and build their tables, how synchronization
''' copies rows from a server app into a cache app, how a cache app puts rows into the recycle bin,
''' and how rule top-up gifts are handed out by the auto tasks.
''' </summary>
Public Class CacheTests

    ''' <summary>The manager with every cache group registered, as a cache host builds it.</summary>
    Private Shared Function NewCacheManager() As CTableCacheManager
        ' Each group is built with oMgr. The order of this list is the order that the first test
        ' expects from oMgr.Groups, where Groups(5) is Prod and Groups(9) is Doc. Reordering the
        ' list breaks those assertions.
        Dim oMgr As New CTableCacheManager
        Dim oGroups() As TTableCacheGroupBase = {New CTableCacheMustGroup(oMgr), New CTableCacheHumanGroup(oMgr), New CTableCacheHumanGroup.CTableCachePartitionGroup(oMgr),
            New CTableCacheSalesGroup(oMgr), New CTableCacheSysGroup(oMgr), New CTableCacheProdGroup(oMgr), New CTableCachePurchGroup(oMgr),
            New CTableCacheVIPGroup(oMgr), New CTableCacheAllTblGroup(oMgr), New CTableCacheDocGroup(oMgr)}
        Return oMgr
    End Function

    Private Shared Function CacheUnit(ByVal oApp As TExampleApplication, ByVal sName As String) As CUnitTbl.CUnitRecord
        ' NewRecord(NewAdd) only prepares the row. SubmitExtend(False) stores it, and the
        ' assertion names the unit when that fails.
        Dim oRec As CUnitTbl.CUnitRecord = New CUnitTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oRec.UnitName = sName
        Assert.True(oRec.SubmitExtend(False), "unit not stored: " & sName)
        Return oRec
    End Function

    Private Shared Function CacheRows(ByVal oApp As TExampleApplication, ByVal sSQL As String) As String
        ' Joins the fields of each row with spaces and the rows with commas, for example "11 1
        ' kg,11 2 box". An empty result gives "". The row order comes from the ORDER BY in sSQL.
        Return String.Join(",", oApp.DB.GetDataTable(sSQL).Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)))
    End Function

    <Fact>
    Public Sub CacheGroupsRegisterTheirTablesAndBuildThemByName()
        Dim oApp = NewLoggedOnApp()
        Dim oMgr = NewCacheManager()
        ' The Must group and the AllTbl group have empty names. That gives the leading "|" and the
        ' "||" between VIP and Doc.
        Assert.Equal("|Human|Partition|Sales|Sys|Prod|Purch|VIP||Doc", String.Join("|", oMgr.Groups.Select(Function(g) g.GroupName)))
        ' Only group 0 has each of its tables built by name and loaded over the last day. Any name
        ' the manager cannot build is collected, so that the assertion after the loop lists every
        ' failure at once.
        Dim oMust As TTableCacheGroupBase = oMgr.Groups(0), oUnbuilt As New List(Of String)
        For i As Integer = 0 To oMust.Count - 1
            Dim oTbl As TVIPCardTable = oMgr.CreateTableByName(oApp, oMust(i).TableName)
            If oTbl Is Nothing Then oUnbuilt.Add(oMust(i).TableName) : Continue For
            Assert.Equal(oMust(i).TableName, oTbl.TableName)
            oTbl.LoadSynchronizeRecords(oApp, Now.AddDays(-1), Now)
            Assert.False(oApp.DB.HasError(), oMust(i).TableName)
        Next
        Assert.Equal("", String.Join(",", oUnbuilt))
        ' VIP_Registry is built as the server's registry cache table. Purch_OrderHeader gives
        ' Nothing because the manager does not build it by name.
        Assert.IsType(Of VIPServer.Registry.CRegistryCacheTbl)(oMgr.CreateTableByName(oApp, "VIP_Registry"))
        Assert.Null(oMgr.CreateTableByName(oApp, "Purch_OrderHeader"))
        ' Flattens the entries of every group, group by group, so the filter below reports them in
        ' group order.
        Dim oCaches = oMgr.Groups.SelectMany(Function(g) Enumerable.Range(0, g.Count).Select(Function(i) CType(g(i), CTableCache))).ToList()
        Assert.Equal("Sys_NavigateHeader,VIP_Registry,Sales_Shop", String.Join(",", oCaches.Where(Function(c) c.StopClearCache).Select(Function(c) c.TableName)))
        ' TblTypeA follows the group. The first Must table is unset, the first Prod table is
        ' product-related and the first Doc table is document-related.
        Assert.Equal(lbeTblTypeA.未设定, CType(oMust(0), CTableCache).TblTypeA)
        Assert.Equal(lbeTblTypeA.产品相关表, CType(oMgr.Groups(5)(0), CTableCache).TblTypeA)
        Assert.Equal(lbeTblTypeA.文档相关表, CType(oMgr.Groups(9)(0), CTableCache).TblTypeA)
    End Sub

    ''' <summary>A cache client over a fresh database file of its own.</summary>
    Private Shared Function NewCacheApp() As TExampleApplication
        ' Each call gets its own database file, named with a GUID in "N" form. The cache
        ' application type is what makes IsCacheApp true.
        Dim oApp As New TExampleApplication(IO.Path.Combine(IO.Path.GetTempPath(), "vipcard-cache-" & Guid.NewGuid().ToString("N") & ".db3"), lbeApplicationType.tCacheApplication)
        Assert.False(oApp.DB.HasError(), "cache database not created")
        Return oApp
    End Function

    <Fact>
    Public Sub SynchronizeBringsRowsChangedAndDeletedInTheWindowIntoTheCache()
        Dim oServer = NewLoggedOnApp(), oCache = NewCacheApp()
        Assert.True(oCache.IsCacheApp() AndAlso Not oServer.IsCacheApp())
        Dim oMgr = NewCacheManager()
        Dim oResults As New Dictionary(Of String, String), oProgress As New List(Of String)
        ' Keeps "updated/deleted" per table. Each Synchronize call overwrites the entries of the
        ' tables it reports.
        AddHandler oMgr.SyncResult, Sub(sender, e) oResults(e.TableName) = e.UpdateRecordCount & "/" & e.DeleteRecordCount
        ' Records progress only for Prod_Unit, as "index/maximum".
        AddHandler oMgr.SyncProgress, Sub(sender, e) If e.TableName = "Prod_Unit" Then oProgress.Add(e.Index & "/" & e.Maximum)

        ' oBox first holds kg and then box; the pcs record is not kept. The units get IDs 1, 2 and
        ' 3 in this order, as the later assertions show.
        Dim oBox = CacheUnit(oServer, "kg") : oBox = CacheUnit(oServer, "box") : CacheUnit(oServer, "pcs")
        ' Moves the last edit of pcs to 2000, outside the one-minute window, so the first sync
        ' brings only kg and box.
        oServer.DB.ExecSql("update Prod_Unit set LastEditDate='2000-01-01 00:00:00' where UnitName='pcs'")
        ' Adds user data for users 1 and 3 with shop dictionaries. The cache later shows them as
        ' "3,5" and "7".
        Dim oShops As CUsersDataTbl.CUsersDataRecord = New CUsersDataTbl(oServer, 1, False).NewRecord(lbeRecordState.NewAdd)
        oShops.SetShopIDDict(New Dictionary(Of Integer, Integer) From {{3, 3}, {5, 5}})
        Assert.True(oShops.SubmitExtend(False))
        oShops = New CUsersDataTbl(oServer, 3, False).NewRecord(lbeRecordState.NewAdd)
        oShops.SetShopIDDict(New Dictionary(Of Integer, Integer) From {{7, 7}})
        Assert.True(oShops.SubmitExtend(False))
        ' dStart is kept for the second sync as well, so that window still covers the edits made
        ' during the test.
        Dim dStart As Date = Now.AddMinutes(-1)
        Assert.True(oMgr.Synchronize(oServer, oCache, dStart, Now))
        Assert.Equal("11 1 kg,11 2 box", CacheRows(oCache, "select RegisterID, UnitID, UnitName from Prod_Unit order by UnitID"))
        ' Two units, one registry row and two user rows are updated, and nothing is deleted.
        Assert.Equal("2/0", oResults("Prod_Unit"))
        Assert.Equal("1/0", oResults("VIP_Registry"))
        Assert.Equal("2/0", oResults("VIP_UsersData"))
        Assert.Equal("1:3,5;3:7", String.Join(";", oCache.DB.GetDataTable("select UserID, ShopIDList from VIP_UsersData order by UserID").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & ":" & r(1))))

        ' box renamed, kg deleted long ago (outside the window): only the rename moves
        oBox.UnitName = "carton"
        Assert.True(oBox.SubmitExtend(False))
        ' Deleting kg leaves a tombstone row. The update below has no WHERE, so every tombstone is
        ' dated in 2000, outside the window.
        oServer.DB.ExecSql("delete from Prod_Unit where UnitName='kg'")
        oServer.DB.ExecSql("update Prod_Unit_Tombstone set DeletionDate='2000-01-02 00:00:00'")
        Assert.True(oMgr.Synchronize(oServer, oCache, dStart, Now))
        ' kg survives in the cache because its deletion lies outside the window. Only the rename
        ' to carton arrives, and pcs is still absent.
        Assert.Equal("1 kg,2 carton", CacheRows(oCache, "select UnitID, UnitName from Prod_Unit order by UnitID"))
        Assert.Equal("1/0", oResults("Prod_Unit"))

        ' a window from 1999 takes the old deletion and the old edit too
        oProgress.Clear()
        ' A window starting in 1999 takes in the 2000 edit of pcs and the 2000 deletion of kg.
        Assert.True(oMgr.Synchronize(oServer, oCache, #1/1/1999#, Now))
        Assert.Equal("2 carton,3 pcs", CacheRows(oCache, "select UnitID, UnitName from Prod_Unit order by UnitID"))
        ' Two updates (carton, pcs) and one deletion (kg).
        Assert.Equal("2/1", oResults("Prod_Unit"))
        ' Prod_Unit reports three progress steps on this pass, with a maximum of 3, the same as
        ' its two updates plus one deletion.
        Assert.Equal("1/3,2/3,3/3", String.Join(",", oProgress))
    End Sub

    <Fact>
    Public Sub TheCacheAppPutsRowsToTheRecycleBinWithoutVetoes()
        Dim oServer = NewLoggedOnApp(), oCache = NewCacheApp()
        Dim oType As CWKTypeTbl.CWKTypeTblRecord = New CWKTypeTbl(oServer, False).NewRecord(lbeRecordState.NewAdd)
        oType.PosiName = "技师"
        Assert.True(oType.SubmitExtend(False))
        ' The consume-mention row refers to the new position, which makes the position count as in
        ' use on the server.
        Dim oMention As CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord = New CEmployeeConsumeMentionTbl(oServer).NewRecord(lbeRecordState.NewAdd)
        oMention.PosiID = oType.PosiID
        Assert.True(oMention.SubmitExtend(False))
        Assert.True(NewCacheManager().Synchronize(oServer, oCache, Now.AddMinutes(-1), Now))
        ' OpenRegistry works on the cache only because the registration was copied by the sync
        ' above.
        Assert.True(oCache.OpenRegistry("shop-a"), "the merchant's registration came with the cache")

        ' On the server the in-use check refuses the recycle, and the reason is left as the last
        ' DB error.
        Assert.False(oType.PutToRecycle())
        Assert.Equal("职位:技师 正在使用，禁止删除！", oServer.DB.Errors.LastError.Message)
        ' A new record over the cache app's table, loaded by PosiID, is recycled without that
        ' veto. The server row keeps DeleteFlag 0 and the cache row gets 1.
        Assert.True(New CWKTypeTbl.CWKTypeTblRecord(New CWKTypeTbl(oCache, False), oType.PosiID).PutToRecycle())
        Assert.Equal("0", CacheRows(oServer, "select DeleteFlag from Human_WKType"))
        Assert.Equal("1", CacheRows(oCache, "select DeleteFlag from Human_WKType"))
    End Sub

    ''' <summary>A host's backup task: no zip packer.</summary>
    Private Class CHostAutoTask
        Inherits TAutoTaskBase
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp)
        End Sub
        ''' <summary>
        ''' Both zip hooks return False. The class is used here only to reach AutoTasksTimeRecord.
        ''' </summary>
        Public Overrides Function OnMakeZipBackup(ByVal sSourDBFile As String, ByVal sDestZipFile As String) As Boolean
            Return False
        End Function
        Public Overrides Function OnRestoreZipBackup(ByVal sSourZipFile As String, ByVal sDestDBPath As String, ByVal sDestDBFile As String) As Boolean
            Return False
        End Function
    End Class

    ''' <summary>Rule top-ups of 1000 (first 200, then 50 every 30 days, 3 times) stored 40 and 5 days back.</summary>
    <Fact>
    Public Sub AutoTasksGiveTheRuleTopUpsLaterGifts()
        Dim oApp = NewLoggedOnApp()
        Dim oGrade As Sales.CMemberGradeTbl.CMemberGradeRecord = New Sales.CMemberGradeTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oGrade.GradeName = "金卡"
        Assert.True(oGrade.SubmitExtend(False))
        Dim oRule As Sales.CMemberGradeStoreValueRuleTbl.CMemberGradeStoreValueRuleRecord = New Sales.CMemberGradeStoreValueRuleTbl(oApp, oGrade).NewRecord(lbeRecordState.NewAdd)
        ' Rule: storing 1000 gives 200 at once, then 50 every 30 days, 3 times.
        oRule.StoredValueAmount = 1000 : oRule.FirstGiveAmount = 200 : oRule.SeperateDays = 30 : oRule.GiveAmountEveryTime = 50 : oRule.GiveTotalCount = 3
        Assert.True(oRule.SubmitExtend(False))
        For Each nDaysBack As Integer In {40, 5}
            Dim oMember As Sales.CMemberTbl.CMemberRecord = New Sales.CMemberTbl(oApp, False, False).NewRecord(lbeRecordState.NewAdd)
            oMember.CardNo = "R" & nDaysBack : oMember.MemberGradeID = oGrade.MemberGradeID
            Assert.True(oMember.SubmitExtend(False))
            Dim oFormula As New Formulas.CRuleStoreHeaderFormula(oApp, oMember, New Sales.Order.CSalesOrderHeaderTbl(oApp, False, Enums.lbeSalesOrderType.规则储值单).NewRecord(lbeRecordState.NewAdd))
            oFormula.SetStoredRule(oRule)
            ' Called in this order: compute the totals, queue the records, then check out the rule
            ' stored-value order.
            oFormula.CalculateFts() : oFormula.AddRecordsToBatchSubmit() : oFormula.CheckOutOrder(0)
            ' Moves this member's store time nDaysBack days into the past, so R40 has passed one
            ' 30-day step and R5 has passed none.
            oApp.DB.ExecSql("update Sales_RuleStoredValHistory set StoreTime=" & oApp.DB.AddC(Now.AddDays(-nDaysBack)) & " where MemberID=" & oMember.MemberID)
        Next
        ' One row per card: the member's stored value, the count of gifts given and the completed
        ' flag.
        Dim sState As String = "select m.CardNo, d.StoredValueAmount, r.GaveCount, r.Completed from Sales_RuleStoredValHistory r join Sales_Member m on m.MemberID=r.MemberID join Sales_MemberData d on d.MemberID=r.MemberID order by m.CardNo"

        ' A new manager loads both rows at once; only the gift due after 30 days is given, once.
        Dim oMgr As New AutoTasks.CAutoTaskManager(oApp)
        oMgr.LoadAutoTasks()
        Dim oItems = Enumerable.Range(0, oMgr.AutoTaskItems.Count).Select(Function(i) CType(oMgr.AutoTaskItems(i), AutoTasks.CAutoTaskItemRuleStoreVal)).ToList()
        Assert.Equal(2, oItems.Count)
        ' ShouldToExec is true for both items, even R5. Only ExecTask decides whether a gift is
        ' due.
        Assert.True(oItems.All(Function(o) o.ShouldToExec(Now)))
        ' Exactly one item gives a gift, the one for R40 (40 days is at least 30). A second run
        ' gives nothing, because R40's next gift needs 60 days.
        Dim oDue = oItems.Single(Function(o) o.ExecTask())
        Assert.False(oItems.Any(Function(o) o.ExecTask()))
        ' R40 has 1000 + 200 + 50 = 1250 with 1 gift. R5 has 1000 + 200 = 1200 with none.
        Assert.Equal("R40 1250 1 0,R5 1200 0 0", CacheRows(oApp, sState))
        ' Exactly one gift row of 50 carries the 赠送储值 reason, and it is linked to a rule row by
        ' OrderID and MemberID.
        Assert.Equal("50", CacheRows(oApp, "select h.StoredValueAmount from Sales_MemberStoredValHistory h join Sales_RuleStoredValHistory r on r.OrderID=h.OrderID and r.MemberID=h.MemberID where h.ReasonID=" & CInt(Enums.lbeStoredValReasonID.赠送储值)))

        ' 100 days on, the two gifts left are due: then the row is completed.
        oApp.DB.ExecSql("update Sales_RuleStoredValHistory set StoreTime=" & oApp.DB.AddC(Now.AddDays(-100)) & " where GaveCount=1")
        ' After 100 days both remaining gifts are due, one per ExecTask call.
        Assert.True(oDue.ExecTask() AndAlso oDue.ExecTask())
        ' After the third gift the item neither gives nor wants to run.
        Assert.False(oDue.ExecTask() OrElse oDue.ShouldToExec(Now))
        oItems.Single(Function(o) o IsNot oDue).SetCompleted()
        ' R40 has 1250 + 50 + 50 = 1350, 3 gifts, and is completed by ExecTask. R5 is completed
        ' only through SetCompleted and keeps 1200.
        Assert.Equal("R40 1350 3 1,R5 1200 0 1", CacheRows(oApp, sState))

        Dim oTime = New CHostAutoTask(oApp).AutoTasksTimeRecord
        oTime.AutoStoreVal = 1 : oTime.RuleStoreValTime = Today.AddHours(2.5)
        Assert.True(oTime.SubmitExtend(False))
        ' Reading through a second task instance shows that the values written above were stored,
        ' not just kept in memory. Today.AddHours(2.5) is 02:30 today.
        Dim oRead = New CHostAutoTask(oApp).AutoTasksTimeRecord
        Assert.Equal(1, CInt(oRead.AutoStoreVal))
        Assert.Equal(Today.AddHours(2.5), oRead.RuleStoreValTime)
    End Sub

End Class

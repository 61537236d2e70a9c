Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.VIPServer.Registry

''' <summary>
''' Each test creates records with NewRecord(lbeRecordState.NewAdd) and writes them with
''' SubmitExtend(False). A refused write shows up as False, and the reason is read from
''' oApp.DB.Errors.LastError.Message.
''' </summary>
Public Class UsersTests

    ''' <summary>
    ''' Forwards to the database overload, so tests holding only an application and the server host
    ''' share one query path.
    ''' </summary>
    Private Shared Function UsersScalar(ByVal oApp As VIPCardExample.TExampleApplication, ByVal sSql As String) As Object
        Return UsersScalar(oApp.DB, sSql)
    End Function
    Private Shared Function UsersScalar(ByVal oDB As lbDataAccessHelper.lbnDB.lbcDBBase, ByVal sSql As String) As Object
        Dim dt As DataTable = oDB.GetDataTable(sSql)
        ' Returns the first column of the first row, or Nothing when the query yields no rows.
        ' CLng(Nothing) is 0 in VB, so a count of nothing reads as 0.
        Return If(dt.Rows.Count > 0, dt.Rows(0)(0), Nothing)
    End Function

    ''' <summary>
    ''' Adds a shop under parent shop 1 and asserts the insert, so a refused shop fails the calling
    ''' test at this point rather than later.
    ''' </summary>
    Private Shared Function UsersAddShop(ByVal oApp As VIPCardExample.TExampleApplication, ByVal nShopID As Integer, ByVal nOwnerUserID As Integer) As Sales.CShopTbl.CShopRecord
        Dim oShop As Sales.CShopTbl.CShopRecord = New Sales.CShopTbl(oApp, False).NewRecord(lbeRecordState.NewAdd)
        oShop.ShopID = nShopID
        oShop.ParentShopID = 1
        oShop.ShopName = "shop " & nShopID
        oShop.ShopOwnerUserID = nOwnerUserID
        Assert.True(oShop.SubmitExtend(False))
        Return oShop
    End Function

    ''' <summary>
    ''' Every user made here has password "pw", which the Logon calls in the tests rely on.
    ''' </summary>
    Private Shared Function UsersAddUser(ByVal oApp As VIPCardExample.TExampleApplication, ByVal sWorkerNo As String, ByVal nGroupID As Integer, ByVal nOpShopID As Integer) As CUserTbl.CUserRecord
        Dim oUser As CUserTbl.CUserRecord = New CUserTbl(oApp, True).NewRecord(lbeRecordState.NewAdd)
        oUser.WorkerNo = sWorkerNo
        oUser.Name = "user " & sWorkerNo
        oUser.Password = "pw"
        oUser.GroupID = nGroupID
        oUser.OpShopID = nOpShopID
        Assert.True(oUser.SubmitExtend(False))
        Return oUser
    End Function

    <Fact>
    Public Sub TopUserGroupAndShopThenLogon()
        Dim oApp = NewLoggedOnApp("shop-a", 11)
        With oApp.CurrentUser
            Assert.Equal("0001", .WorkerNo)
            Assert.True(.IsRegistryUser() AndAlso .BelongToRegisterGroup())
            Assert.Equal(Enums.lbeUserGroupType.注册人, .CurrentGroup.GroupType)
            ' The registry user gets no shop filter at all. A group user gets "a.ShopID=1"
            ' instead.
            Assert.Equal("", .LoginUserWhereSegment("a"))
        End With
        Assert.Equal(1, oApp.OpShopID)
        Assert.Equal(1, oApp.ShopOwnerUserID)
        Assert.Equal(1L, CLng(UsersScalar(oApp, "select count(*) from Sales_Shop where RegisterID=11 and ShopID=1 and ShopOwnerUserID=1")))
        Assert.Equal(1L, CLng(UsersScalar(oApp, "select count(*) from Sys_LoginHistory where RegisterID=11 and UserID=1 and LoginTime is not null")))
        ' A failed logon clears CurrentUser, as the next assert shows. It does not keep the
        ' previous user.
        Assert.False(oApp.Logon("shop-a", "0001", "wrong"))
        Assert.Null(oApp.CurrentUser)
        ' An unknown worker number and an unknown account are both refused. The correct triple
        ' still succeeds after these failures.
        Assert.False(oApp.Logon("shop-a", "9999", "pw-shop-a"))
        Assert.False(oApp.Logon("nobody", "0001", "pw-shop-a"))
        Assert.True(oApp.Logon("shop-a", "0001", "pw-shop-a"))
    End Sub

    <Fact>
    Public Sub RegistrationAccountUniqueAndDeletableOnlyWhileNew()
        Dim oApp = NewApp()
        Dim oReg = OpenNewMerchant(oApp, "shop-a", 11)
        Dim oTbl As New CRegistryCacheTbl(oApp)
        Dim oDup As CRegistryCacheTbl.CRegistryCacheRecord = oTbl.NewRecord(lbeRecordState.NewAdd)
        ' The duplicate is placed under register ID 12, yet "shop-a" is still refused. So
        ' RegAccountID must be unique across register IDs, not only within one.
        oTbl.ChangeRegisterID(12)
        oDup.RegAccountID = "shop-a"
        Assert.False(oDup.SubmitExtend(False))
        oDup.RegAccountID = "shop-b"
        Assert.True(oDup.SubmitExtend(False))
        ' A registration that is still new can be deleted. Once its state is set to 正常, the delete
        ' is refused with a 禁止删除 message.
        Assert.True(oDup.Delete())
        oReg.RegState = Enums.lbeRegState.正常
        Assert.True(oReg.SubmitExtend(False))
        Assert.False(oReg.Delete())
        Assert.Contains("禁止删除", oApp.DB.Errors.LastError.Message)
        Assert.Equal(1L, CLng(UsersScalar(oApp, "select count(*) from VIP_Registry")))
    End Sub

    <Fact>
    Public Sub RightsAreTheGroupsAndTheProfessions()
        Dim oApp = NewLoggedOnApp()
        Dim oProf As CClientProfessionTbl.CClientProfessionRecord = New CClientProfessionTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        ' Rights are a dictionary keyed by function ID. This profession grants functions 101 and
        ' 102.
        oProf.SetRights(New Dictionary(Of Integer, Integer) From {{101, 101}, {102, 102}})
        Assert.True(oProf.SubmitExtend(False))
        Assert.Equal(1, New CClientProfessionTbl(oApp).LoadFromTable())
        Dim oGroup As CUGroupTbl.CUGroupRecord = New CUGroupTbl(oApp, False).NewRecord(lbeRecordState.NewAdd)
        oGroup.GroupName = "cashiers"
        oGroup.GroupType = Enums.lbeUserGroupType.用户创建
        oGroup.FuncIDList = "101,999"
        Assert.True(oGroup.SubmitExtend(False))
        Assert.Equal(5, oGroup.GroupID)
        UsersAddUser(oApp, "0002", oGroup.GroupID, 1)

        Dim oTop = oApp.CurrentUser
        ' The top user's function list is the profession's: keys 101 and 102.
        Assert.Equal({101, 102}, oApp.ClientProfessionRecord.GetFuncDict().Keys.OrderBy(Function(n) n).ToArray())
        Assert.True(oTop.CheckRight(101) AndAlso oTop.CheckRight(102))
        ' 999 is not in the profession, so even the top user lacks it.
        Assert.False(oTop.CheckRight(999))
        Assert.False(oTop.CanDelete())

        Assert.True(oApp.Logon("shop-a", "0002", "pw"))
        With oApp.CurrentUser
            Assert.Equal(1, .ParentUserID)
            ' Keys keep the order of FuncIDList "101,999", since no sort is applied. The assert
            ' depends on that order.
            Assert.Equal({101, 999}, .GetFuncDict().Keys.ToArray())
            Assert.True(.CheckRight(101))
            ' A right needs both sources. 101 is in the group and the profession, so it is
            ' granted. 999 is only in the group and 102 is only in the profession, so both are
            ' refused.
            Assert.False(.CheckRight(999))
            Assert.False(.CheckRight(102))
            Assert.Equal("a.ShopID=1", .LoginUserWhereSegment("a"))
            ' A group user can be deleted until it owns a shop. Adding shop 3 with this user as
            ' owner makes CanDelete False.
            Assert.True(.CanDelete())
            UsersAddShop(oApp, 3, .UserID)
            Assert.False(.CanDelete())
        End With
    End Sub

    <Fact>
    Public Sub AllLevelUsersAndShopsFollowTheParentUsers()
        Dim oApp = NewLoggedOnApp()
        ' Shop 2 names owner user 2 before that user exists. The next user created receives UserID
        ' 2, which the following assert checks.
        UsersAddShop(oApp, 2, 2)
        Dim oOwner = UsersAddUser(oApp, "0105", 1, 2)
        Assert.Equal(2, oOwner.UserID)
        ' Logging on as the owner of shop 2 makes the application's ShopOwnerUserID 2.
        Assert.True(oApp.Logon("shop-a", "0105", "pw"))
        Assert.Equal(2, oApp.ShopOwnerUserID)
        Dim oClerk = UsersAddUser(oApp, "0106", 1, 2)
        ' A user added while 0105 is logged on gets 0105 (UserID 2) as parent.
        Assert.Equal(2, oClerk.ParentUserID)

        ' Reads the IDs by row index so the asserts below can compare whole arrays, including
        ' their order.
        Dim UserIDs = Function(oTbl As CUserTbl) Enumerable.Range(0, oTbl.Rows.Count).Select(Function(i) CType(oTbl.Rows(i), CUserTbl.CUserRecord).UserID).ToArray()
        Dim ShopIDs = Function(oTbl As Sales.CShopTbl) Enumerable.Range(0, oTbl.Rows.Count).Select(Function(i) CType(oTbl.Rows(i), Sales.CShopTbl.CShopRecord).ShopID).ToArray()
        ' The clerk's levels are its parent chain, users 1 and 2. The owner's chain stops at the
        ' top user 1.
        Assert.Equal({1, 2}, UserIDs(oClerk.GetAllLevelUsers()))
        Assert.Equal({1}, UserIDs(oOwner.GetAllLevelUsers()))
        Assert.Equal({1, 2}, ShopIDs(oClerk.GetAllLevelShops()))
        ' Shop order differs from the user order: the owner's list starts with its own shop 2,
        ' then shop 1.
        Assert.Equal({2, 1}, ShopIDs(oOwner.GetAllLevelShops()))
    End Sub

    <Fact>
    Public Sub UserShopListsAndAuthorizeCodes()
        Dim oApp = NewLoggedOnApp()
        Dim oData As CUsersDataTbl.CUsersDataRecord = New CUsersDataTbl(oApp, 1, False).NewRecord(lbeRecordState.NewAdd)
        ' Stores shops 3 and 5 for user 1. They are saved as the text "3,5", as the next assert
        ' reads back.
        oData.SetShopIDDict(New Dictionary(Of Integer, Integer) From {{3, 3}, {5, 5}})
        Assert.True(oData.SubmitExtend(False))
        Assert.Equal("3,5", CStr(UsersScalar(oApp, "select ShopIDList from VIP_UsersData where RegisterID=11 and UserID=1")))
        Assert.True(oData.GetDetail())
        ' After GetDetail the dictionary also holds shop 1, which is not in the stored list. That
        ' gives three entries, three combo items and the three-shop where clause.
        Assert.Equal({1, 3, 5}, oData.GetShopIDDict().Keys.OrderBy(Function(n) n).ToArray())
        Assert.Equal(3, oData.ShopIDComboBoxItems().Count)
        Assert.Equal("a.ShopID in (1,3,5)", oApp.CurrentUser.GetShopWhereSegment("a"))

        Dim oCodes As New CAuthorizeCodeTbl(oApp)
        ' User 1 appears twice, so AuthorizeID counts per user: 1:1, 1:2, then 2:1 for user 2.
        For Each nUserID As Integer In {1, 1, 2}
            oCodes.UserID = nUserID
            Dim oCode As CAuthorizeCodeTbl.CAuthorizeCodeTblRecord = oCodes.NewRecord(lbeRecordState.NewAdd)
            oCode.AuthorizeCode = "code-" & nUserID
            Assert.True(oCode.SubmitExtend(False))
        Next
        Assert.Equal("1:1,1:2,2:1", String.Join(",", oApp.DB.GetDataTable("select UserID, AuthorizeID from VIP_AuthorizeCode order by UserID, AuthorizeID").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & ":" & r(1))))
    End Sub

    <Fact>
    Public Sub WorkTypeUsedByCommissionRowsCannotBeDeleted()
        Dim oApp = NewLoggedOnApp()
        Dim oTypes As New CWKTypeTbl(oApp, False)
        Dim oType As CWKTypeTbl.CWKTypeTblRecord = oTypes.NewRecord(lbeRecordState.NewAdd)
        oType.ShopID = 1
        oType.PosiName = "技师"
        Assert.True(oType.SubmitExtend(False))
        ' A second work type with the same PosiName in the same shop is refused.
        Dim oSame As CWKTypeTbl.CWKTypeTblRecord = oTypes.NewRecord(lbeRecordState.NewAdd)
        oSame.ShopID = 1
        oSame.PosiName = "技师"
        Assert.False(oSame.SubmitExtend(False))
        Dim oRate As CEmployeeSaleCardMentionTbl.CEmployeeSaleCardMentionRecord = New CEmployeeSaleCardMentionTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oRate.ShopID = 1
        oRate.PosiID = oType.PosiID
        oRate.MentionValue = 5
        Assert.True(oRate.SubmitExtend(False))
        ' A work type referenced by a commission row cannot be deleted. The error names the type,
        ' as in 技师 正在使用.
        Assert.False(oType.Delete())
        Assert.Contains("技师 正在使用", oApp.DB.Errors.LastError.Message)
        Assert.True(oRate.Delete())
        Assert.True(oType.Delete())
        ' Once the type is deleted, shop 1 offers no work types at all.
        Assert.Equal(0, New CWKTypeTbl(oApp, False).PosiComboBoxFillItems(1).Count)
    End Sub

    <Fact>
    Public Sub WorkerCommissionHistoryPerOrderAndTotals()
        Dim oApp = NewLoggedOnApp()
        Dim oWorkers As New CWorkerTbl(oApp, False, oApp.CurrentUser, False)
        ' W2 is inserted first, so it gets the lower WorkerID.
        For Each sNo As String In {"W2", "W1"}
            Dim oWorker As CWorkerTbl.CWorkerRecord = oWorkers.NewRecord(lbeRecordState.NewAdd)
            oWorker.ShopID = 1
            oWorker.WorkerNo = sNo
            oWorker.WorkerName = "name " & sNo
            Assert.True(oWorker.SubmitExtend(False))
        Next
        Dim oRates As New CEmployeeStoreValMentionTbl(oApp)
        ' Two tiers are created: from 0 at commission 1, and from 500 at 500/100+1 = 6.
        For Each fStart As Single In {0, 500}
            Dim oRate As CEmployeeStoreValMentionTbl.CEmployeeStoreValMentionRecord = oRates.NewRecord(lbeRecordState.NewAdd)
            oRate.ShopID = 1
            oRate.StartAmount = fStart
            oRate.MentionValue = fStart / 100 + 1
            Assert.True(oRate.SubmitExtend(False))
        Next
        oRates.LoadShopMemtions(1)
        ' Find picks the tier whose start the amount has reached. 800 reaches the 500 tier, giving
        ' 6. 300 only reaches the 0 tier, giving 1.
        Assert.Equal(6.0F, oRates.Find(800).MentionValue)
        Assert.Equal(1.0F, oRates.Find(300).MentionValue)

        ' order 7: W2 (WorkerID 1) 100 -> 10, W1 (WorkerID 2) 50 -> 5; order 8: WorkerID 1 200 -> 20, WorkerID 2 80 -> 0
        Dim oFirstLine As CWorkerStoredValHistoryTbl.CWorkerStoredValHistoryRecord = Nothing
        ' Lines packs two triples of WorkerID, amount and commission. The Step 3 loop reads them
        ' at offsets 0 and 3, and ProductID becomes 30 or 33.
        For Each oOrder In {New With {.ID = 7L, .Lines = {1, 100, 10, 2, 50, 5}}, New With {.ID = 8L, .Lines = {1, 200, 20, 2, 80, 0}}}
            Dim oHeader As Sales.Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord = New Sales.Order.CSalesOrderHeaderTbl(oApp, False, Enums.lbeSalesOrderType.规则储值单).NewRecord(lbeRecordState.NewAdd)
            oHeader.OrderID = oOrder.ID
            oHeader.OrderDate = #3/5/2024 10:00:00 AM#
            Assert.True(oHeader.SubmitExtend(False))
            Dim oHistory As New CWorkerStoredValHistoryTbl(oApp, oHeader)
            For i As Integer = 0 To 3 Step 3
                ' Lines are only added to the in-memory table here. SetLineNumbers then numbers
                ' them, giving StoredID 1 and 2 within each order, and each row is submitted
                ' afterwards.
                Dim oLine As CWorkerStoredValHistoryTbl.CWorkerStoredValHistoryRecord = oHistory.NewRecord(lbeRecordState.Added)
                oLine.WorkerID = oOrder.Lines(i)
                oLine.LineAmountDiscount = oOrder.Lines(i + 1)
                oLine.MentionMoney = oOrder.Lines(i + 2)
                oLine.ProductID = 30 + i
                oHistory.Rows.AddObject(oLine)
            Next
            oHistory.SetLineNumbers()
            If oFirstLine Is Nothing Then oFirstLine = oHistory.Rows(0)
            For i As Integer = 0 To oHistory.Rows.UBound
                ' On failure the assert message carries the database's last error text.
                Assert.True(CType(oHistory.Rows(i), CWorkerStoredValHistoryTbl.CWorkerStoredValHistoryRecord).SubmitExtend(False), oApp.DB.Errors.LastError?.Message)
            Next
        Next
        ' YearID 2024 and MonthID 3 follow from the OrderDate literal, which VB reads as
        ' month/day, so March 5.
        Assert.Equal("7:1:1,7:2:2,8:1:1,8:2:2", String.Join(",", oApp.DB.GetDataTable("select OrderID, StoredID, WorkerID from Human_EmployeeStoredValHistory where ShopID=1 and YearID=2024 and MonthID=3 order by OrderID, StoredID").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & ":" & r(1) & ":" & r(2))))

        ' A line without a worker is below WorkerID's lower limit: refused, nothing stored.
        Dim oNoWorker As CWorkerStoredValHistoryTbl.CWorkerStoredValHistoryRecord = oFirstLine.Table.NewRecord(lbeRecordState.Added)
        oNoWorker.StoredID = 3 : oNoWorker.LineAmountDiscount = 50 : oNoWorker.MentionMoney = 5
        Assert.False(oNoWorker.SubmitExtend(False))
        Assert.Equal("WorkerID 不能小于 1!", oApp.DB.Errors.LastError.Message)
        ' Still four rows, so the refused line wrote nothing.
        Assert.Equal(4, oApp.DB.GetDataTable("select * from Human_EmployeeStoredValHistory").Rows.Count)

        Dim oEx As New CWorkerStoredValHistoryTblEx(oApp)
        oEx.LoadByOrderID(8)
        Assert.Equal(2, oEx.Rows.Count)
        ' Product 33 is the second line of order 8, with amount 80.
        Assert.Equal(80.0F, oEx.GetSubRowsInExist(33).Single().LineAmountDiscount)

        Dim dtTotals As DataTable = New CWorkerMentionTotalEnquiry(New CWorkerStoredValHistoryTblEx(oApp)).GetDataTable()
        ' Worker 1 sums both orders: 100+200 = 300 and 10+20 = 30. Worker 2 shows only order 7's
        ' 50 and 5, because its order-8 line, with commission 0, is not counted.
        Assert.Equal("1:1:300:30,1:2:50:5", String.Join(",", dtTotals.Rows.Cast(Of DataRow)().Select(Function(r) r("ShopID") & ":" & r("WorkerID") & ":" & r("LineAmountDiscount") & ":" & r("MentionMoney"))))
        Dim dtOrder As DataTable = New COrderWorkerStoredValEnqiry(New CWorkerStoredValHistoryTblEx(oApp), 7).GetDataTable()
        ' Order 7 lists W1 before W2, even though W2 has the lower WorkerID.
        Assert.Equal("W1:name W1:5,W2:name W2:10", String.Join(",", dtOrder.Rows.Cast(Of DataRow)().Select(Function(r) r("WorkerNo") & ":" & r("WorkerName") & ":" & r("MentionMoney"))))

        ' The orders' lines with commission, once the order types are chosen.
        Dim oHeaderEnq As New CWorkerMentionHeaderEnquiry(New CWorkerStoredValHistoryTblEx(oApp))
        oHeaderEnq.AddMentionOrderTypes_All()
        ' Three rows, not four: the order-8 line with commission 0 is again left out.
        Assert.Equal(3, oHeaderEnq.GetDataTable().Rows.Count)
        ' Line 1 of order 7 to the recycle bin: line 1 of order 8 stays.
        Assert.True(oFirstLine.PutToRecycle())
        ' Recycling sets DeleteFlag=1 on that single row only.
        Assert.Equal("7:1", String.Join(",", oApp.DB.GetDataTable("select OrderID, StoredID from Human_EmployeeStoredValHistory where DeleteFlag=1").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & ":" & r(1))))
    End Sub

    ''' <summary>A server host as one derives it: the library's server application over the test database.</summary>
    Private Class UsersSvrApp
        Inherits TVIPCardSvrApplicationLib
        ''' <summary>
        ''' The host owns no connection of its own. Every database call goes to the database passed
        ''' in.
        ''' </summary>
        Private ReadOnly m_DB As lbDataAccessHelper.lbnDB.lbcDBBase
        Sub New(ByVal oDB As lbDataAccessHelper.lbnDB.lbcDBBase)
            m_DB = oDB
        End Sub
        Public Overrides ReadOnly Property DB() As lbDataAccessHelper.lbnDB.lbcDBBase
            Get
                Return m_DB
            End Get
        End Property
        ''' <summary>
        ''' UR, GridOP and AppService each build a new object on every read, so two reads never
        ''' return the same instance.
        ''' </summary>
        Public Overrides ReadOnly Property UR() As lbDataAccessHelper.lbnUserRight.CRightManager
            Get
                Return New lbDataAccessHelper.lbnUserRight.CRightManager
            End Get
        End Property
        Public Overrides ReadOnly Property GridOP() As IGridOperation
            Get
                Return New CDataGridViewOperation
            End Get
        End Property
        Public Overrides ReadOnly Property AppService() As TAppServiceBase
            Get
                Return New VIPCardExample.TExampleAppService(Me)
            End Get
        End Property
        ''' <summary>
        ''' The server IP is ignored. Connecting just connects the wrapped database.
        ''' </summary>
        Public Overrides Function ConnectToServer(ByVal sServerIP As String) As Boolean
            Return m_DB.Connect()
        End Function
        Public Overrides Sub Init()
        End Sub
        Public Overrides Function RequestRegisterID(ByVal sServerIP As String, ByVal sRegAccountID As String) As Integer
            ' Looks the account up in VIP_Registry. With no matching row, the scalar is Nothing
            ' and CInt gives 0.
            Return CInt(UsersScalar(m_DB, "select RegisterID from VIP_Registry where RegAccountID=" & m_DB.AddC(sRegAccountID)))
        End Function
        Public Overrides Sub Register(ByVal oRegistryRecord As CRegistryTbl.CRegistryRecord)
            ' The submit result is discarded, so a refused registration is seen only through a
            ' later RequestRegisterID returning 0.
            oRegistryRecord.SubmitExtend(False)
        End Sub
        Public Overrides Function GetButtonImageList(ByVal e As Enums.lbeButtonImageSizeType) As Object
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub ServerAppKeepsTheClientMenuFileOfThisHost()
        Dim oDB = NewApp().DB
        Dim oSvr As New UsersSvrApp(oDB)
        ' On this host, IsLogon and Logon with any name and password both succeed once connected.
        Assert.True(oSvr.ConnectToServer("") AndAlso oSvr.IsLogon() AndAlso oSvr.Logon("any", "any"))
        Dim oReg As CRegistryTbl.CRegistryRecord = New CRegistryTbl(oSvr).NewRecord(lbeRecordState.NewAdd)
        ' The register ID is set on the record's table before the account is filled in.
        ' RequestRegisterID below must return that 21.
        CType(oReg.Table, CRegistryTbl).ChangeRegisterID(21)
        oReg.RegAccountID = "svr-a"
        oSvr.Register(oReg)
        Assert.Equal(21, oSvr.RequestRegisterID("", "svr-a"))
        With oSvr.ClientMenuFileRecord
            ' The client menu record is bound to this machine's host name.
            Assert.Equal(Net.Dns.GetHostName(), .PCName)
            .UserID = 1
            .ClientMenuFile = "menus\client.xml"
            Assert.True(.SubmitExtend(False))
        End With
        ' A second host over the same database reads the saved file back. The count shows the
        ' record is kept as a single row.
        Assert.Equal("menus\client.xml", New UsersSvrApp(oDB).ClientMenuFileRecord.ClientMenuFile)
        Assert.Equal(1L, CLng(UsersScalar(oDB, "select count(*) from VIP_ClientMenuFile")))
    End Sub

    <Fact>
    Public Sub UDiskKeysAreKeptPerDriveSerial()
        Dim oApp = NewLoggedOnApp()
        Dim oTbl As New CUDiskKeyTbl(oApp)
        Dim oStored As New List(Of Boolean)
        ' "U-1" is repeated, so the third submit is refused and only two keys are loaded back.
        For Each sKey As String In {"U-1", "U-2", "U-1"}
            Dim oKey As CUDiskKeyTbl.CUDiskKeyRecord = oTbl.NewRecord(lbeRecordState.NewAdd)
            oKey.UKey = sKey
            oKey.SoftwareKey = "soft-" & sKey
            oKey.StartDate = #1/1/2024#
            oKey.CutOffDate = #12/31/2024#
            oStored.Add(oKey.SubmitExtend(False))
        Next
        Assert.Equal({True, True, False}, oStored)
        oTbl.LoadFromTable()
        Assert.Equal(2, oTbl.Rows.Count)
        Dim oFirst As CUDiskKeyTbl.CUDiskKeyRecord = Enumerable.Range(0, 2).Select(Function(i) CType(oTbl.Rows(i), CUDiskKeyTbl.CUDiskKeyRecord)).Single(Function(r) r.UKey = "U-1")
        ' The stored record for U-1 keeps the first insert's software key and cut-off date.
        Assert.Equal({"soft-U-1", "2024-12-31"}, {oFirst.SoftwareKey, oFirst.CutOffDate.ToString("yyyy-MM-dd")})
    End Sub

End Class

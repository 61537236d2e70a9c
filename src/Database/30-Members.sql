-- VIPCardLibrary database, members and shops: the view and the procedures that the member and
-- shop classes call (plain SQL as in 20-IDGenerator.sql; batches end at a line GO).

-- lbvMemberBirthdayUsed (CMemberBirthdayTbl): the members that have a birthday set
-- (BirthdayCalc = month*100+day, 0 when none), walk-in customers (MemberID 0) left out.
create view lbvMemberBirthdayUsed as
select RegisterID, DeleteFlag, Insert_Date, Modify_Date, OpUserID, MemberID, CardNo, ShopID, MemberName,
    State, MemberGradeID, MobilePhoneNo, BirthdayType, Birthday, BirthdayCalc, RegisterDate
from Sales_Member
where MemberID > 0 and BirthdayCalc > 0;
GO

-- lbsGetAllLowerMembers (CMemberTeamTbl.LoadAllLowerMembers, off SQL Server): the members that
-- @MemberID introduced, directly or through others, down to level @MaxLevelLtd (the member
-- itself is level 1 and is not returned), level by level, with their balance and points.
create procedure lbsGetAllLowerMembers
    @RegisterID int,
    @MemberID int,
    @MaxLevelLtd int
as
with T (MemberID, Lev) as (
    select MemberID, 1 from Sales_Member where RegisterID = @RegisterID and MemberID = @MemberID
    union all
    select m.MemberID, T.Lev + 1 from Sales_Member m inner join T on m.IntroducerID = T.MemberID
    where m.RegisterID = @RegisterID and m.DeleteFlag = 0 and m.MemberID <> @MemberID and T.Lev < @MaxLevelLtd)
select a.*, b.StoredValueAmount, b.StoredScoreQty, b.AccTotalScoreQty
from T inner join Sales_Member a on a.RegisterID = @RegisterID and a.MemberID = T.MemberID
    inner join Sales_MemberData b on a.RegisterID = b.RegisterID and a.MemberID = b.MemberID
where T.Lev > 1
order by T.Lev, a.IntroducerID, a.MemberID;
GO

-- lbsIncreaseShopData (CShopDataRecord.OnUpdateCoreData): adds the increments to the shop's
-- Sales_ShopData row (made at the first change), to the balances and to their running totals.
-- A shop that must cover what it gives out (Check... = 1) may not go below zero, except when an
-- order is being undone.
create procedure lbsIncreaseShopData
    @RegisterID int,
    @ShopID int,
    @StoredValueAmount float,
    @StoredScoreQty float,
    @ConsumedCount int,
    @ConsumedAmount float,
    @LastConsumedDate datetime,
    @StoredMsgCount int,
    @OpUserID int,
    @OpShopID int,
    @IsUndoOrder tinyint,
    @CheckStoredValueAmount tinyint,
    @CheckStoredScoreQty tinyint,
    @CheckStoredMsgCount tinyint
as
insert into Sales_ShopData (RegisterID, DeleteFlag, Insert_Date, Modify_Date, OpUserID, ShopID)
    select @RegisterID, 0, getdate(), getdate(), @OpUserID, @ShopID
    where not exists (select 1 from Sales_ShopData where RegisterID = @RegisterID and ShopID = @ShopID);
if exists (select 1 from Sales_ShopData where RegisterID = @RegisterID and ShopID = @ShopID and @IsUndoOrder = 0
    and @CheckStoredValueAmount = 1 and @StoredValueAmount < 0 and StoredValueAmount + @StoredValueAmount < 0)
    raiserror('店面储值余额不足!', 16, 1);
if exists (select 1 from Sales_ShopData where RegisterID = @RegisterID and ShopID = @ShopID and @IsUndoOrder = 0
    and @CheckStoredScoreQty = 1 and @StoredScoreQty < 0 and StoredScoreQty + @StoredScoreQty < 0)
    raiserror('店面积分余额不足!', 16, 1);
if exists (select 1 from Sales_ShopData where RegisterID = @RegisterID and ShopID = @ShopID and @IsUndoOrder = 0
    and @CheckStoredMsgCount = 1 and @StoredMsgCount < 0 and StoredMsgCount + @StoredMsgCount < 0)
    raiserror('店面短信余额不足!', 16, 1);
update Sales_ShopData set
    StoredValueAmount = StoredValueAmount + @StoredValueAmount, AccTotalAmount = AccTotalAmount + @StoredValueAmount,
    StoredScoreQty = StoredScoreQty + @StoredScoreQty, AccTotalScoreQty = AccTotalScoreQty + @StoredScoreQty,
    StoredMsgCount = StoredMsgCount + @StoredMsgCount, AccStoredMsgCount = AccStoredMsgCount + @StoredMsgCount,
    ConsumedCount = ConsumedCount + @ConsumedCount, ConsumedAmount = ConsumedAmount + @ConsumedAmount,
    LastConsumedDate = case when @LastConsumedDate > '1920-01-01' then @LastConsumedDate else LastConsumedDate end,
    Modify_Date = getdate(), OpUserID = @OpUserID
where RegisterID = @RegisterID and ShopID = @ShopID;
GO

-- lbsInsertShopStoredValHistory (CShopStoredValHistoryRecord.SubmitExtend): writes the shop's
-- history entry and adds its amounts to the shop's Sales_ShopData row (made at the first change)
-- and their running totals; recycling the entry takes them off again (Undo_UpdateShopData). A
-- shop that must cover what it gives out (Check... = 1) may not go below zero.
create procedure lbsInsertShopStoredValHistory
    @RegisterID int,
    @ShopStoredID bigint,
    @ShopID int,
    @ParentShopID int,
    @ShopOwnerUserID int,
    @StoredDate datetime,
    @StoredLDate int,
    @RefOrderID bigint,
    @RefOrderNumber bigint,
    @RefStoredID int,
    @RefReasonID tinyint,
    @DeleteFlag tinyint,
    @YearID int,
    @MonthID int,
    @StoredValueAmount float,
    @StoredScoreQty float,
    @StoredSysScoreQty float,
    @StoredMsgCount int,
    @ConsumedCount int,
    @ConsumedAmount float,
    @StoredValueReasonID tinyint,
    @StoredScoreReasonID tinyint,
    @StoredMsgReasonID tinyint,
    @StoredType tinyint,
    @Note nvarchar(100),
    @OpUserID int,
    @OpShopID int,
    @CheckStoredValueAmount tinyint,
    @CheckStoredScoreQty tinyint,
    @CheckStoredMsgCount tinyint
as
insert into Sales_ShopData (RegisterID, DeleteFlag, Insert_Date, Modify_Date, OpUserID, ShopID)
    select @RegisterID, 0, getdate(), getdate(), @OpUserID, @ShopID
    where not exists (select 1 from Sales_ShopData where RegisterID = @RegisterID and ShopID = @ShopID);
if exists (select 1 from Sales_ShopData where RegisterID = @RegisterID and ShopID = @ShopID
    and @CheckStoredValueAmount = 1 and @StoredValueAmount < 0 and StoredValueAmount + @StoredValueAmount < 0)
    raiserror('店面储值余额不足!', 16, 1);
if exists (select 1 from Sales_ShopData where RegisterID = @RegisterID and ShopID = @ShopID
    and @CheckStoredScoreQty = 1 and @StoredScoreQty < 0 and StoredScoreQty + @StoredScoreQty < 0)
    raiserror('店面积分余额不足!', 16, 1);
if exists (select 1 from Sales_ShopData where RegisterID = @RegisterID and ShopID = @ShopID
    and @CheckStoredMsgCount = 1 and @StoredMsgCount < 0 and StoredMsgCount + @StoredMsgCount < 0)
    raiserror('店面短信余额不足!', 16, 1);
insert into Sales_ShopStoredValHistory (RegisterID, DeleteFlag, Insert_Date, Modify_Date, OpUserID, ShopID,
        ParentShopID, ShopOwnerUserID, ShopStoredID, StoredDate, StoredLDate, RefOrderID, RefOrderNumber,
        RefStoredID, RefReasonID, YearID, MonthID, StoredValueAmount, StoredScoreQty, StoredSysScoreQty,
        StoredMsgCount, ConsumedCount, ConsumedAmount, StoredValueReasonID, StoredScoreReasonID,
        StoredMsgReasonID, StoredType, OpShopID, Note)
    values (@RegisterID, @DeleteFlag, @StoredDate, @StoredDate, @OpUserID, @ShopID,
        @ParentShopID, @ShopOwnerUserID, @ShopStoredID, @StoredDate, @StoredLDate, @RefOrderID, @RefOrderNumber,
        @RefStoredID, @RefReasonID, @YearID, @MonthID, @StoredValueAmount, @StoredScoreQty, @StoredSysScoreQty,
        @StoredMsgCount, @ConsumedCount, @ConsumedAmount, @StoredValueReasonID, @StoredScoreReasonID,
        @StoredMsgReasonID, @StoredType, @OpShopID, @Note);
update Sales_ShopData set
    StoredValueAmount = StoredValueAmount + @StoredValueAmount, AccTotalAmount = AccTotalAmount + @StoredValueAmount,
    StoredScoreQty = StoredScoreQty + @StoredScoreQty, AccTotalScoreQty = AccTotalScoreQty + @StoredScoreQty,
    StoredMsgCount = StoredMsgCount + @StoredMsgCount, AccStoredMsgCount = AccStoredMsgCount + @StoredMsgCount,
    ConsumedCount = ConsumedCount + @ConsumedCount, ConsumedAmount = ConsumedAmount + @ConsumedAmount,
    Modify_Date = getdate(), OpUserID = @OpUserID
where RegisterID = @RegisterID and ShopID = @ShopID;
GO

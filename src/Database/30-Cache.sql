-- VIPCardLibrary database: what the table cache's synchronisation (Cache.CTableCacheManager.Synchronize)
-- reads on the server, for each table a cache group builds (CTableCacheMustGroup.CreateTableByName):
-- LastEditDate, the time of the row's last insert or update (TVIPCardTable.LoadSynchronizeRecords),
-- and the tombstone table <table>_Tombstone, the key of each deleted row with its DeletionDate
-- (TVIPCardTableTombstone.LoadSynchronizeRecords). Triggers keep both; an insert or update that
-- sets LastEditDate itself keeps its value. The triggers are in SQLite's form (a "create trigger"
-- batch is one statement for lbcDBBase.RunScriptFile); on SQL Server they are the same three
-- triggers over the inserted/deleted tables. Batches end at a line GO.

-- Human_EmployeeCntCsmMention
alter table Human_EmployeeCntCsmMention add LastEditDate datetime;
create table Human_EmployeeCntCsmMention_Tombstone (RegisterID int, MentionID int, DeletionDate datetime);
GO
create trigger Human_EmployeeCntCsmMention_Added after insert on Human_EmployeeCntCsmMention when new.LastEditDate is null begin
    update Human_EmployeeCntCsmMention set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_EmployeeCntCsmMention_Edited after update on Human_EmployeeCntCsmMention when new.LastEditDate is old.LastEditDate begin
    update Human_EmployeeCntCsmMention set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_EmployeeCntCsmMention_Deleted after delete on Human_EmployeeCntCsmMention begin
    insert into Human_EmployeeCntCsmMention_Tombstone (RegisterID, MentionID, DeletionDate) values (old.RegisterID, old.MentionID, getdate()); end
GO

-- Human_EmployeeConsumeMention
alter table Human_EmployeeConsumeMention add LastEditDate datetime;
create table Human_EmployeeConsumeMention_Tombstone (RegisterID int, MentionID int, DeletionDate datetime);
GO
create trigger Human_EmployeeConsumeMention_Added after insert on Human_EmployeeConsumeMention when new.LastEditDate is null begin
    update Human_EmployeeConsumeMention set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_EmployeeConsumeMention_Edited after update on Human_EmployeeConsumeMention when new.LastEditDate is old.LastEditDate begin
    update Human_EmployeeConsumeMention set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_EmployeeConsumeMention_Deleted after delete on Human_EmployeeConsumeMention begin
    insert into Human_EmployeeConsumeMention_Tombstone (RegisterID, MentionID, DeletionDate) values (old.RegisterID, old.MentionID, getdate()); end
GO

-- Human_EmployeeSaleCardMention
alter table Human_EmployeeSaleCardMention add LastEditDate datetime;
create table Human_EmployeeSaleCardMention_Tombstone (RegisterID int, MentionID int, DeletionDate datetime);
GO
create trigger Human_EmployeeSaleCardMention_Added after insert on Human_EmployeeSaleCardMention when new.LastEditDate is null begin
    update Human_EmployeeSaleCardMention set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_EmployeeSaleCardMention_Edited after update on Human_EmployeeSaleCardMention when new.LastEditDate is old.LastEditDate begin
    update Human_EmployeeSaleCardMention set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_EmployeeSaleCardMention_Deleted after delete on Human_EmployeeSaleCardMention begin
    insert into Human_EmployeeSaleCardMention_Tombstone (RegisterID, MentionID, DeletionDate) values (old.RegisterID, old.MentionID, getdate()); end
GO

-- Human_EmployeeStoreValMention
alter table Human_EmployeeStoreValMention add LastEditDate datetime;
create table Human_EmployeeStoreValMention_Tombstone (RegisterID int, MentionID int, DeletionDate datetime);
GO
create trigger Human_EmployeeStoreValMention_Added after insert on Human_EmployeeStoreValMention when new.LastEditDate is null begin
    update Human_EmployeeStoreValMention set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_EmployeeStoreValMention_Edited after update on Human_EmployeeStoreValMention when new.LastEditDate is old.LastEditDate begin
    update Human_EmployeeStoreValMention set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_EmployeeStoreValMention_Deleted after delete on Human_EmployeeStoreValMention begin
    insert into Human_EmployeeStoreValMention_Tombstone (RegisterID, MentionID, DeletionDate) values (old.RegisterID, old.MentionID, getdate()); end
GO

-- Human_WKType
alter table Human_WKType add LastEditDate datetime;
create table Human_WKType_Tombstone (RegisterID int, PosiID tinyint, DeletionDate datetime);
GO
create trigger Human_WKType_Added after insert on Human_WKType when new.LastEditDate is null begin
    update Human_WKType set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_WKType_Edited after update on Human_WKType when new.LastEditDate is old.LastEditDate begin
    update Human_WKType set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_WKType_Deleted after delete on Human_WKType begin
    insert into Human_WKType_Tombstone (RegisterID, PosiID, DeletionDate) values (old.RegisterID, old.PosiID, getdate()); end
GO

-- Human_Worker
alter table Human_Worker add LastEditDate datetime;
create table Human_Worker_Tombstone (RegisterID int, WorkerID int, DeletionDate datetime);
GO
create trigger Human_Worker_Added after insert on Human_Worker when new.LastEditDate is null begin
    update Human_Worker set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_Worker_Edited after update on Human_Worker when new.LastEditDate is old.LastEditDate begin
    update Human_Worker set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Human_Worker_Deleted after delete on Human_Worker begin
    insert into Human_Worker_Tombstone (RegisterID, WorkerID, DeletionDate) values (old.RegisterID, old.WorkerID, getdate()); end
GO

-- Prod_GiftCategory
alter table Prod_GiftCategory add LastEditDate datetime;
create table Prod_GiftCategory_Tombstone (RegisterID int, GiftCategoryID int, DeletionDate datetime);
GO
create trigger Prod_GiftCategory_Added after insert on Prod_GiftCategory when new.LastEditDate is null begin
    update Prod_GiftCategory set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_GiftCategory_Edited after update on Prod_GiftCategory when new.LastEditDate is old.LastEditDate begin
    update Prod_GiftCategory set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_GiftCategory_Deleted after delete on Prod_GiftCategory begin
    insert into Prod_GiftCategory_Tombstone (RegisterID, GiftCategoryID, DeletionDate) values (old.RegisterID, old.GiftCategoryID, getdate()); end
GO

-- Prod_Gift
alter table Prod_Gift add LastEditDate datetime;
create table Prod_Gift_Tombstone (RegisterID int, GiftID int, DeletionDate datetime);
GO
create trigger Prod_Gift_Added after insert on Prod_Gift when new.LastEditDate is null begin
    update Prod_Gift set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_Gift_Edited after update on Prod_Gift when new.LastEditDate is old.LastEditDate begin
    update Prod_Gift set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_Gift_Deleted after delete on Prod_Gift begin
    insert into Prod_Gift_Tombstone (RegisterID, GiftID, DeletionDate) values (old.RegisterID, old.GiftID, getdate()); end
GO

-- Prod_Product
alter table Prod_Product add LastEditDate datetime;
create table Prod_Product_Tombstone (RegisterID int, ProductID int, DeletionDate datetime);
GO
create trigger Prod_Product_Added after insert on Prod_Product when new.LastEditDate is null begin
    update Prod_Product set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_Product_Edited after update on Prod_Product when new.LastEditDate is old.LastEditDate begin
    update Prod_Product set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_Product_Deleted after delete on Prod_Product begin
    insert into Prod_Product_Tombstone (RegisterID, ProductID, DeletionDate) values (old.RegisterID, old.ProductID, getdate()); end
GO

-- Prod_ProductCategory
alter table Prod_ProductCategory add LastEditDate datetime;
create table Prod_ProductCategory_Tombstone (RegisterID int, CategoryID int, DeletionDate datetime);
GO
create trigger Prod_ProductCategory_Added after insert on Prod_ProductCategory when new.LastEditDate is null begin
    update Prod_ProductCategory set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_ProductCategory_Edited after update on Prod_ProductCategory when new.LastEditDate is old.LastEditDate begin
    update Prod_ProductCategory set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_ProductCategory_Deleted after delete on Prod_ProductCategory begin
    insert into Prod_ProductCategory_Tombstone (RegisterID, CategoryID, DeletionDate) values (old.RegisterID, old.CategoryID, getdate()); end
GO

-- Prod_ProductMention
alter table Prod_ProductMention add LastEditDate datetime;
create table Prod_ProductMention_Tombstone (RegisterID int, ProductID int, LineNumber int, DeletionDate datetime);
GO
create trigger Prod_ProductMention_Added after insert on Prod_ProductMention when new.LastEditDate is null begin
    update Prod_ProductMention set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_ProductMention_Edited after update on Prod_ProductMention when new.LastEditDate is old.LastEditDate begin
    update Prod_ProductMention set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_ProductMention_Deleted after delete on Prod_ProductMention begin
    insert into Prod_ProductMention_Tombstone (RegisterID, ProductID, LineNumber, DeletionDate) values (old.RegisterID, old.ProductID, old.LineNumber, getdate()); end
GO

-- Prod_ProductCategoryShop
alter table Prod_ProductCategoryShop add LastEditDate datetime;
create table Prod_ProductCategoryShop_Tombstone (RegisterID int, CategoryID int, ShopID int, DeletionDate datetime);
GO
create trigger Prod_ProductCategoryShop_Added after insert on Prod_ProductCategoryShop when new.LastEditDate is null begin
    update Prod_ProductCategoryShop set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_ProductCategoryShop_Edited after update on Prod_ProductCategoryShop when new.LastEditDate is old.LastEditDate begin
    update Prod_ProductCategoryShop set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_ProductCategoryShop_Deleted after delete on Prod_ProductCategoryShop begin
    insert into Prod_ProductCategoryShop_Tombstone (RegisterID, CategoryID, ShopID, DeletionDate) values (old.RegisterID, old.CategoryID, old.ShopID, getdate()); end
GO

-- Prod_Unit
alter table Prod_Unit add LastEditDate datetime;
create table Prod_Unit_Tombstone (RegisterID int, UnitID int, DeletionDate datetime);
GO
create trigger Prod_Unit_Added after insert on Prod_Unit when new.LastEditDate is null begin
    update Prod_Unit set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_Unit_Edited after update on Prod_Unit when new.LastEditDate is old.LastEditDate begin
    update Prod_Unit set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Prod_Unit_Deleted after delete on Prod_Unit begin
    insert into Prod_Unit_Tombstone (RegisterID, UnitID, DeletionDate) values (old.RegisterID, old.UnitID, getdate()); end
GO

-- Purch_Vendor
alter table Purch_Vendor add LastEditDate datetime;
create table Purch_Vendor_Tombstone (RegisterID int, VendorID int, DeletionDate datetime);
GO
create trigger Purch_Vendor_Added after insert on Purch_Vendor when new.LastEditDate is null begin
    update Purch_Vendor set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Purch_Vendor_Edited after update on Purch_Vendor when new.LastEditDate is old.LastEditDate begin
    update Purch_Vendor set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Purch_Vendor_Deleted after delete on Purch_Vendor begin
    insert into Purch_Vendor_Tombstone (RegisterID, VendorID, DeletionDate) values (old.RegisterID, old.VendorID, getdate()); end
GO

-- Sales_MemberGrade
alter table Sales_MemberGrade add LastEditDate datetime;
create table Sales_MemberGrade_Tombstone (RegisterID int, MemberGradeID smallint, DeletionDate datetime);
GO
create trigger Sales_MemberGrade_Added after insert on Sales_MemberGrade when new.LastEditDate is null begin
    update Sales_MemberGrade set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberGrade_Edited after update on Sales_MemberGrade when new.LastEditDate is old.LastEditDate begin
    update Sales_MemberGrade set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberGrade_Deleted after delete on Sales_MemberGrade begin
    insert into Sales_MemberGrade_Tombstone (RegisterID, MemberGradeID, DeletionDate) values (old.RegisterID, old.MemberGradeID, getdate()); end
GO

-- Sales_Shop
alter table Sales_Shop add LastEditDate datetime;
create table Sales_Shop_Tombstone (RegisterID int, ShopID int, DeletionDate datetime);
GO
create trigger Sales_Shop_Added after insert on Sales_Shop when new.LastEditDate is null begin
    update Sales_Shop set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_Shop_Edited after update on Sales_Shop when new.LastEditDate is old.LastEditDate begin
    update Sales_Shop set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_Shop_Deleted after delete on Sales_Shop begin
    insert into Sales_Shop_Tombstone (RegisterID, ShopID, DeletionDate) values (old.RegisterID, old.ShopID, getdate()); end
GO

-- Sales_ShopParameter
alter table Sales_ShopParameter add LastEditDate datetime;
create table Sales_ShopParameter_Tombstone (RegisterID int, ShopID int, DeletionDate datetime);
GO
create trigger Sales_ShopParameter_Added after insert on Sales_ShopParameter when new.LastEditDate is null begin
    update Sales_ShopParameter set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_ShopParameter_Edited after update on Sales_ShopParameter when new.LastEditDate is old.LastEditDate begin
    update Sales_ShopParameter set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_ShopParameter_Deleted after delete on Sales_ShopParameter begin
    insert into Sales_ShopParameter_Tombstone (RegisterID, ShopID, DeletionDate) values (old.RegisterID, old.ShopID, getdate()); end
GO

-- Sales_ShopParam_OrderRule
alter table Sales_ShopParam_OrderRule add LastEditDate datetime;
create table Sales_ShopParam_OrderRule_Tombstone (RegisterID int, ShopID int, LineNumber smallint, DeletionDate datetime);
GO
create trigger Sales_ShopParam_OrderRule_Added after insert on Sales_ShopParam_OrderRule when new.LastEditDate is null begin
    update Sales_ShopParam_OrderRule set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_ShopParam_OrderRule_Edited after update on Sales_ShopParam_OrderRule when new.LastEditDate is old.LastEditDate begin
    update Sales_ShopParam_OrderRule set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_ShopParam_OrderRule_Deleted after delete on Sales_ShopParam_OrderRule begin
    insert into Sales_ShopParam_OrderRule_Tombstone (RegisterID, ShopID, LineNumber, DeletionDate) values (old.RegisterID, old.ShopID, old.LineNumber, getdate()); end
GO

-- Sales_ShopParam_TimeRule
alter table Sales_ShopParam_TimeRule add LastEditDate datetime;
create table Sales_ShopParam_TimeRule_Tombstone (RegisterID int, ShopID int, LineNumber smallint, DeletionDate datetime);
GO
create trigger Sales_ShopParam_TimeRule_Added after insert on Sales_ShopParam_TimeRule when new.LastEditDate is null begin
    update Sales_ShopParam_TimeRule set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_ShopParam_TimeRule_Edited after update on Sales_ShopParam_TimeRule when new.LastEditDate is old.LastEditDate begin
    update Sales_ShopParam_TimeRule set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_ShopParam_TimeRule_Deleted after delete on Sales_ShopParam_TimeRule begin
    insert into Sales_ShopParam_TimeRule_Tombstone (RegisterID, ShopID, LineNumber, DeletionDate) values (old.RegisterID, old.ShopID, old.LineNumber, getdate()); end
GO

-- Sales_ShopTimeFrameH
alter table Sales_ShopTimeFrameH add LastEditDate datetime;
create table Sales_ShopTimeFrameH_Tombstone (RegisterID int, TimeFrameID int, DeletionDate datetime);
GO
create trigger Sales_ShopTimeFrameH_Added after insert on Sales_ShopTimeFrameH when new.LastEditDate is null begin
    update Sales_ShopTimeFrameH set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_ShopTimeFrameH_Edited after update on Sales_ShopTimeFrameH when new.LastEditDate is old.LastEditDate begin
    update Sales_ShopTimeFrameH set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_ShopTimeFrameH_Deleted after delete on Sales_ShopTimeFrameH begin
    insert into Sales_ShopTimeFrameH_Tombstone (RegisterID, TimeFrameID, DeletionDate) values (old.RegisterID, old.TimeFrameID, getdate()); end
GO

-- Sales_ShopTimeFrameD
alter table Sales_ShopTimeFrameD add LastEditDate datetime;
create table Sales_ShopTimeFrameD_Tombstone (RegisterID int, TimeFrameID int, LineNumber smallint, DeletionDate datetime);
GO
create trigger Sales_ShopTimeFrameD_Added after insert on Sales_ShopTimeFrameD when new.LastEditDate is null begin
    update Sales_ShopTimeFrameD set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_ShopTimeFrameD_Edited after update on Sales_ShopTimeFrameD when new.LastEditDate is old.LastEditDate begin
    update Sales_ShopTimeFrameD set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_ShopTimeFrameD_Deleted after delete on Sales_ShopTimeFrameD begin
    insert into Sales_ShopTimeFrameD_Tombstone (RegisterID, TimeFrameID, LineNumber, DeletionDate) values (old.RegisterID, old.TimeFrameID, old.LineNumber, getdate()); end
GO

-- Sales_MemberUpgrade
alter table Sales_MemberUpgrade add LastEditDate datetime;
create table Sales_MemberUpgrade_Tombstone (RegisterID int, UpgradeID smallint, DeletionDate datetime);
GO
create trigger Sales_MemberUpgrade_Added after insert on Sales_MemberUpgrade when new.LastEditDate is null begin
    update Sales_MemberUpgrade set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberUpgrade_Edited after update on Sales_MemberUpgrade when new.LastEditDate is old.LastEditDate begin
    update Sales_MemberUpgrade set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberUpgrade_Deleted after delete on Sales_MemberUpgrade begin
    insert into Sales_MemberUpgrade_Tombstone (RegisterID, UpgradeID, DeletionDate) values (old.RegisterID, old.UpgradeID, getdate()); end
GO

-- Sales_MemberGradeInit
alter table Sales_MemberGradeInit add LastEditDate datetime;
create table Sales_MemberGradeInit_Tombstone (RegisterID int, MemberGradeID int, LineNumber smallint, DeletionDate datetime);
GO
create trigger Sales_MemberGradeInit_Added after insert on Sales_MemberGradeInit when new.LastEditDate is null begin
    update Sales_MemberGradeInit set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberGradeInit_Edited after update on Sales_MemberGradeInit when new.LastEditDate is old.LastEditDate begin
    update Sales_MemberGradeInit set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberGradeInit_Deleted after delete on Sales_MemberGradeInit begin
    insert into Sales_MemberGradeInit_Tombstone (RegisterID, MemberGradeID, LineNumber, DeletionDate) values (old.RegisterID, old.MemberGradeID, old.LineNumber, getdate()); end
GO

-- Sales_MemberManagementFee
alter table Sales_MemberManagementFee add LastEditDate datetime;
create table Sales_MemberManagementFee_Tombstone (RegisterID int, MemberGradeID int, LineNumber smallint, DeletionDate datetime);
GO
create trigger Sales_MemberManagementFee_Added after insert on Sales_MemberManagementFee when new.LastEditDate is null begin
    update Sales_MemberManagementFee set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberManagementFee_Edited after update on Sales_MemberManagementFee when new.LastEditDate is old.LastEditDate begin
    update Sales_MemberManagementFee set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberManagementFee_Deleted after delete on Sales_MemberManagementFee begin
    insert into Sales_MemberManagementFee_Tombstone (RegisterID, MemberGradeID, LineNumber, DeletionDate) values (old.RegisterID, old.MemberGradeID, old.LineNumber, getdate()); end
GO

-- Sales_MemberGradeStoreValRule
alter table Sales_MemberGradeStoreValRule add LastEditDate datetime;
create table Sales_MemberGradeStoreValRule_Tombstone (RegisterID int, MemberGradeID int, LineNumber smallint, DeletionDate datetime);
GO
create trigger Sales_MemberGradeStoreValRule_Added after insert on Sales_MemberGradeStoreValRule when new.LastEditDate is null begin
    update Sales_MemberGradeStoreValRule set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberGradeStoreValRule_Edited after update on Sales_MemberGradeStoreValRule when new.LastEditDate is old.LastEditDate begin
    update Sales_MemberGradeStoreValRule set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberGradeStoreValRule_Deleted after delete on Sales_MemberGradeStoreValRule begin
    insert into Sales_MemberGradeStoreValRule_Tombstone (RegisterID, MemberGradeID, LineNumber, DeletionDate) values (old.RegisterID, old.MemberGradeID, old.LineNumber, getdate()); end
GO

-- Sales_MemberGradeQkStoreValue
alter table Sales_MemberGradeQkStoreValue add LastEditDate datetime;
create table Sales_MemberGradeQkStoreValue_Tombstone (RegisterID int, MemberGradeID int, LineNumber smallint, DeletionDate datetime);
GO
create trigger Sales_MemberGradeQkStoreValue_Added after insert on Sales_MemberGradeQkStoreValue when new.LastEditDate is null begin
    update Sales_MemberGradeQkStoreValue set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberGradeQkStoreValue_Edited after update on Sales_MemberGradeQkStoreValue when new.LastEditDate is old.LastEditDate begin
    update Sales_MemberGradeQkStoreValue set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_MemberGradeQkStoreValue_Deleted after delete on Sales_MemberGradeQkStoreValue begin
    insert into Sales_MemberGradeQkStoreValue_Tombstone (RegisterID, MemberGradeID, LineNumber, DeletionDate) values (old.RegisterID, old.MemberGradeID, old.LineNumber, getdate()); end
GO

-- Sales_IntroducerRule
alter table Sales_IntroducerRule add LastEditDate datetime;
create table Sales_IntroducerRule_Tombstone (RegisterID int, IntroducerLevel int, DeletionDate datetime);
GO
create trigger Sales_IntroducerRule_Added after insert on Sales_IntroducerRule when new.LastEditDate is null begin
    update Sales_IntroducerRule set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_IntroducerRule_Edited after update on Sales_IntroducerRule when new.LastEditDate is old.LastEditDate begin
    update Sales_IntroducerRule set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sales_IntroducerRule_Deleted after delete on Sales_IntroducerRule begin
    insert into Sales_IntroducerRule_Tombstone (RegisterID, IntroducerLevel, DeletionDate) values (old.RegisterID, old.IntroducerLevel, getdate()); end
GO

-- Sys_NavigateHeader
alter table Sys_NavigateHeader add LastEditDate datetime;
create table Sys_NavigateHeader_Tombstone (RegisterID int, HeaderID int, DeletionDate datetime);
GO
create trigger Sys_NavigateHeader_Added after insert on Sys_NavigateHeader when new.LastEditDate is null begin
    update Sys_NavigateHeader set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_NavigateHeader_Edited after update on Sys_NavigateHeader when new.LastEditDate is old.LastEditDate begin
    update Sys_NavigateHeader set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_NavigateHeader_Deleted after delete on Sys_NavigateHeader begin
    insert into Sys_NavigateHeader_Tombstone (RegisterID, HeaderID, DeletionDate) values (old.RegisterID, old.HeaderID, getdate()); end
GO

-- VIP_Registry
alter table VIP_Registry add LastEditDate datetime;
create table VIP_Registry_Tombstone (RegisterID int, DeletionDate datetime);
GO
create trigger VIP_Registry_Added after insert on VIP_Registry when new.LastEditDate is null begin
    update VIP_Registry set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger VIP_Registry_Edited after update on VIP_Registry when new.LastEditDate is old.LastEditDate begin
    update VIP_Registry set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger VIP_Registry_Deleted after delete on VIP_Registry begin
    insert into VIP_Registry_Tombstone (RegisterID, DeletionDate) values (old.RegisterID, getdate()); end
GO

-- Sys_Table
alter table Sys_Table add LastEditDate datetime;
create table Sys_Table_Tombstone (RegisterID int, TableID int, DeletionDate datetime);
GO
create trigger Sys_Table_Added after insert on Sys_Table when new.LastEditDate is null begin
    update Sys_Table set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_Table_Edited after update on Sys_Table when new.LastEditDate is old.LastEditDate begin
    update Sys_Table set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_Table_Deleted after delete on Sys_Table begin
    insert into Sys_Table_Tombstone (RegisterID, TableID, DeletionDate) values (old.RegisterID, old.TableID, getdate()); end
GO

-- Sys_TableField
alter table Sys_TableField add LastEditDate datetime;
create table Sys_TableField_Tombstone (RegisterID int, ShopOwnerUserID int, TableID int, FieldID int, FieldType tinyint, DeletionDate datetime);
GO
create trigger Sys_TableField_Added after insert on Sys_TableField when new.LastEditDate is null begin
    update Sys_TableField set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_TableField_Edited after update on Sys_TableField when new.LastEditDate is old.LastEditDate begin
    update Sys_TableField set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_TableField_Deleted after delete on Sys_TableField begin
    insert into Sys_TableField_Tombstone (RegisterID, ShopOwnerUserID, TableID, FieldID, FieldType, DeletionDate) values (old.RegisterID, old.ShopOwnerUserID, old.TableID, old.FieldID, old.FieldType, getdate()); end
GO

-- Sys_SortHeader
alter table Sys_SortHeader add LastEditDate datetime;
create table Sys_SortHeader_Tombstone (RegisterID int, HeaderID int, DeletionDate datetime);
GO
create trigger Sys_SortHeader_Added after insert on Sys_SortHeader when new.LastEditDate is null begin
    update Sys_SortHeader set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_SortHeader_Edited after update on Sys_SortHeader when new.LastEditDate is old.LastEditDate begin
    update Sys_SortHeader set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_SortHeader_Deleted after delete on Sys_SortHeader begin
    insert into Sys_SortHeader_Tombstone (RegisterID, HeaderID, DeletionDate) values (old.RegisterID, old.HeaderID, getdate()); end
GO

-- Sys_SearchHeader
alter table Sys_SearchHeader add LastEditDate datetime;
create table Sys_SearchHeader_Tombstone (RegisterID int, HeaderID int, DeletionDate datetime);
GO
create trigger Sys_SearchHeader_Added after insert on Sys_SearchHeader when new.LastEditDate is null begin
    update Sys_SearchHeader set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_SearchHeader_Edited after update on Sys_SearchHeader when new.LastEditDate is old.LastEditDate begin
    update Sys_SearchHeader set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_SearchHeader_Deleted after delete on Sys_SearchHeader begin
    insert into Sys_SearchHeader_Tombstone (RegisterID, HeaderID, DeletionDate) values (old.RegisterID, old.HeaderID, getdate()); end
GO

-- Sys_MsgSetting
alter table Sys_MsgSetting add LastEditDate datetime;
create table Sys_MsgSetting_Tombstone (RegisterID int, DeletionDate datetime);
GO
create trigger Sys_MsgSetting_Added after insert on Sys_MsgSetting when new.LastEditDate is null begin
    update Sys_MsgSetting set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_MsgSetting_Edited after update on Sys_MsgSetting when new.LastEditDate is old.LastEditDate begin
    update Sys_MsgSetting set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_MsgSetting_Deleted after delete on Sys_MsgSetting begin
    insert into Sys_MsgSetting_Tombstone (RegisterID, DeletionDate) values (old.RegisterID, getdate()); end
GO

-- Sys_MsgTemplate
alter table Sys_MsgTemplate add LastEditDate datetime;
create table Sys_MsgTemplate_Tombstone (RegisterID int, MsgTemplateID int, DeletionDate datetime);
GO
create trigger Sys_MsgTemplate_Added after insert on Sys_MsgTemplate when new.LastEditDate is null begin
    update Sys_MsgTemplate set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_MsgTemplate_Edited after update on Sys_MsgTemplate when new.LastEditDate is old.LastEditDate begin
    update Sys_MsgTemplate set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_MsgTemplate_Deleted after delete on Sys_MsgTemplate begin
    insert into Sys_MsgTemplate_Tombstone (RegisterID, MsgTemplateID, DeletionDate) values (old.RegisterID, old.MsgTemplateID, getdate()); end
GO

-- Sys_OwnerConfig
alter table Sys_OwnerConfig add LastEditDate datetime;
create table Sys_OwnerConfig_Tombstone (RegisterID int, DeletionDate datetime);
GO
create trigger Sys_OwnerConfig_Added after insert on Sys_OwnerConfig when new.LastEditDate is null begin
    update Sys_OwnerConfig set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_OwnerConfig_Edited after update on Sys_OwnerConfig when new.LastEditDate is old.LastEditDate begin
    update Sys_OwnerConfig set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_OwnerConfig_Deleted after delete on Sys_OwnerConfig begin
    insert into Sys_OwnerConfig_Tombstone (RegisterID, DeletionDate) values (old.RegisterID, getdate()); end
GO

-- Sys_PrinterSetup
alter table Sys_PrinterSetup add LastEditDate datetime;
create table Sys_PrinterSetup_Tombstone (RegisterID int, ShopOwnerUserID nvarchar(10), PrintCategoryID tinyint, DeletionDate datetime);
GO
create trigger Sys_PrinterSetup_Added after insert on Sys_PrinterSetup when new.LastEditDate is null begin
    update Sys_PrinterSetup set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_PrinterSetup_Edited after update on Sys_PrinterSetup when new.LastEditDate is old.LastEditDate begin
    update Sys_PrinterSetup set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger Sys_PrinterSetup_Deleted after delete on Sys_PrinterSetup begin
    insert into Sys_PrinterSetup_Tombstone (RegisterID, ShopOwnerUserID, PrintCategoryID, DeletionDate) values (old.RegisterID, old.ShopOwnerUserID, old.PrintCategoryID, getdate()); end
GO

-- VIP_CoreParameter
alter table VIP_CoreParameter add LastEditDate datetime;
create table VIP_CoreParameter_Tombstone (RegisterID int, DeletionDate datetime);
GO
create trigger VIP_CoreParameter_Added after insert on VIP_CoreParameter when new.LastEditDate is null begin
    update VIP_CoreParameter set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger VIP_CoreParameter_Edited after update on VIP_CoreParameter when new.LastEditDate is old.LastEditDate begin
    update VIP_CoreParameter set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger VIP_CoreParameter_Deleted after delete on VIP_CoreParameter begin
    insert into VIP_CoreParameter_Tombstone (RegisterID, DeletionDate) values (old.RegisterID, getdate()); end
GO

-- VIP_UsersData
alter table VIP_UsersData add LastEditDate datetime;
create table VIP_UsersData_Tombstone (RegisterID int, UserID int, DeletionDate datetime);
GO
create trigger VIP_UsersData_Added after insert on VIP_UsersData when new.LastEditDate is null begin
    update VIP_UsersData set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger VIP_UsersData_Edited after update on VIP_UsersData when new.LastEditDate is old.LastEditDate begin
    update VIP_UsersData set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger VIP_UsersData_Deleted after delete on VIP_UsersData begin
    insert into VIP_UsersData_Tombstone (RegisterID, UserID, DeletionDate) values (old.RegisterID, old.UserID, getdate()); end
GO

-- VIP_Grid_Control
alter table VIP_Grid_Control add LastEditDate datetime;
create table VIP_Grid_Control_Tombstone (RegisterID int, UserState smallint, GridID nvarchar(50), FieldName nvarchar(50), DeletionDate datetime);
GO
create trigger VIP_Grid_Control_Added after insert on VIP_Grid_Control when new.LastEditDate is null begin
    update VIP_Grid_Control set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger VIP_Grid_Control_Edited after update on VIP_Grid_Control when new.LastEditDate is old.LastEditDate begin
    update VIP_Grid_Control set LastEditDate = getdate() where rowid = new.rowid; end
GO
create trigger VIP_Grid_Control_Deleted after delete on VIP_Grid_Control begin
    insert into VIP_Grid_Control_Tombstone (RegisterID, UserState, GridID, FieldName, DeletionDate) values (old.RegisterID, old.UserState, old.GridID, old.FieldName, getdate()); end
GO

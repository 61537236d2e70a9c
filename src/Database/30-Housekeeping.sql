-- VIPCardLibrary database: housekeeping objects (history copies, recycle bin ...), in the plain SQL
-- of 20-IDGenerator.sql (batches end at a line GO).

-- Prod_Unit_HIS (TVIPCardTable.BackupAndDelete): the backed-up rows of Prod_Unit, same columns in the
-- same order (the copy is "insert into Prod_Unit_HIS select * from Prod_Unit ..."; LastEditDate is the
-- column 30-Cache.sql adds to Prod_Unit); no key, since an ID may be issued again after its row was
-- backed up.
create table Prod_Unit_HIS (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopOwnerUserID int default 0,
    UnitID int default 0,
    UnitName nvarchar(35),
    LastEditDate datetime
);
GO

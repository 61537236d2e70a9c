-- VIPCardLibrary database: the settings area's objects that no table class declares.

-- VIP_GroupNavigates: the functions (FuncID) each user group may use; TAutoTaskBase.BackupSysRights
-- copies a merchant's rows to VIP_GroupNavigates_BAK and RestoreSysRights back (same column order).
create table VIP_GroupNavigates (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    GroupID int default 0,
    FuncID int default 0,
    primary key (RegisterID, GroupID, FuncID)
);
GO

create table VIP_GroupNavigates_BAK (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    GroupID int default 0,
    FuncID int default 0,
    primary key (RegisterID, GroupID, FuncID)
);
GO

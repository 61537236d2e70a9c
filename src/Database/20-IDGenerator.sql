-- VIPCardLibrary database: tables, views and stored procedures the library calls, in plain SQL
-- that runs on SQL Server and, through lbcDBBase.RunScriptFile, on the SQLite stand-in.
-- Batches end at a line GO. A procedure body is statements separated by ";" (plus
-- "if [not] exists (select ...) statement" and "raiserror('text', 16, 1)").
-- Column types: int/bigint for numbers and flags (not bit), money/float for amounts,
-- varchar/nvarchar(n) for text, datetime for dates (stored as 'yyyy-MM-dd HH:mm:ss'), image for blobs.

-- ===== System =====

-- Sys_IDGenerator (CIDGeneratorTbl): the last ID issued per merchant, table and field.
create table Sys_IDGenerator (
    RegisterID int not null,
    DeleteFlag int not null default 0,
    Insert_Date datetime null,
    Modify_Date datetime null,
    OpUserID int not null default 0,
    TableName varchar(70) not null,
    FieldName varchar(70) not null,
    MaxID bigint not null default 0,
    primary key (RegisterID, TableName, FieldName)
);
GO

-- lbsGenerateID (CIDGeneratorTbl.gGenerateID): raises the counter of (RegisterID, TableName,
-- FieldName) by one, starting at 1, and returns the new value as the first column.
create procedure lbsGenerateID
    @RegisterID int,
    @TableName varchar(70),
    @FieldName varchar(70)
as
insert into Sys_IDGenerator (RegisterID, DeleteFlag, Insert_Date, Modify_Date, OpUserID, TableName, FieldName, MaxID)
    select @RegisterID, 0, getdate(), getdate(), 0, @TableName, @FieldName, 0
    where not exists (select 1 from Sys_IDGenerator
                      where RegisterID = @RegisterID and TableName = @TableName and FieldName = @FieldName);
update Sys_IDGenerator set MaxID = MaxID + 1, Modify_Date = getdate()
    where RegisterID = @RegisterID and TableName = @TableName and FieldName = @FieldName;
select MaxID from Sys_IDGenerator
    where RegisterID = @RegisterID and TableName = @TableName and FieldName = @FieldName;
GO

-- VIPCardLibrary database: users, their superiors and the superiors' shops (CUserRecord.GetAllLevelUsers,
-- GetAllLevelShops). Plain SQL as in 20-IDGenerator.sql.

-- lbsGetParentUsers (CUserRecord.GetAllLevelUsers): the users above @UserID of the merchant, following
-- ParentUserID up to the top (the registrant, ParentUserID 0). @Flag is 0 from the callers.
create procedure lbsGetParentUsers
    @Flag int,
    @RegisterID int,
    @UserID int
as
with p (UserID) as (
    select ParentUserID from VIP_Users where RegisterID = @RegisterID and UserID = @UserID
    union all
    select u.ParentUserID from VIP_Users u inner join p on u.RegisterID = @RegisterID and u.UserID = p.UserID
    where p.UserID > 0
)
select u.* from VIP_Users u
where u.RegisterID = @RegisterID and u.DeleteFlag = 0 and u.UserID in (select UserID from p)
order by u.UserID;
GO

-- lbsGetParentShops (CUserRecord.GetAllLevelShops): the shops owned by the users above @UserID (as in
-- lbsGetParentUsers); the user's own shops are read by the caller. @Flag is 0 from the callers.
create procedure lbsGetParentShops
    @Flag int,
    @RegisterID int,
    @UserID int
as
with p (UserID) as (
    select ParentUserID from VIP_Users where RegisterID = @RegisterID and UserID = @UserID
    union all
    select u.ParentUserID from VIP_Users u inner join p on u.RegisterID = @RegisterID and u.UserID = p.UserID
    where p.UserID > 0
)
select s.* from Sales_Shop s
where s.RegisterID = @RegisterID and s.DeleteFlag = 0 and s.ShopOwnerUserID in (select UserID from p)
order by s.ShopID;
GO

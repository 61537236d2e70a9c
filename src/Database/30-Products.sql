-- VIPCardLibrary database, products: the view and the stock procedures that the product classes
-- call (plain SQL as in 20-IDGenerator.sql; batches end at a line GO).

-- lbvProductWithCategory (CProductWithCategoryView, CProductInventoryEnquiryTbl,
-- CProductInvEnquiryForAdjust): every product with its category's name and type.
create view lbvProductWithCategory as
select p.*, c.CategoryName, c.CategoryType
from Prod_Product p left outer join Prod_ProductCategory c
    on p.RegisterID = c.RegisterID and p.CategoryID = c.CategoryID;
GO

-- LBSINCPRODUCTINVENTORY_V1 (CProductInventoryRecord.UpdateCoreQtys, MySql/VistaDB): moves the
-- stock of one product in one shop, creating its row at the first movement. TotalQty (bought)
-- and Quantity (on hand) rise by the amounts given; SalesQty arrives negative for a sale
-- (UpdateCoreData(-3) gives -3), so the total sold rises by its opposite.
create procedure LBSINCPRODUCTINVENTORY_V1
    @RegisterID int,
    @ProductID int,
    @ShopID int,
    @TotalQty float,
    @Quantity float,
    @SalesQty float,
    @Shelf nvarchar(10),
    @Bin int,
    @OpUserID int,
    @ProductInvChangeType tinyint
as
insert into Prod_ProductInventory (RegisterID, DeleteFlag, Insert_Date, Modify_Date, OpUserID, ProductID, ShopID,
        TotalQty, Quantity, SalesQty, Shelf, Bin)
    select @RegisterID, 0, getdate(), getdate(), @OpUserID, @ProductID, @ShopID, 0, 0, 0, @Shelf, @Bin
    where not exists (select 1 from Prod_ProductInventory
                      where RegisterID = @RegisterID and ProductID = @ProductID and ShopID = @ShopID);
update Prod_ProductInventory set TotalQty = TotalQty + @TotalQty, Quantity = Quantity + @Quantity,
        SalesQty = SalesQty - @SalesQty, Modify_Date = getdate(), OpUserID = @OpUserID,
        LastPurchDate = case when @TotalQty > 0 then getdate() else LastPurchDate end,
        LastSalesDate = case when @SalesQty < 0 then getdate() else LastSalesDate end
    where RegisterID = @RegisterID and ProductID = @ProductID and ShopID = @ShopID;
GO

-- lbsIncProductSetInventory (CProductInventoryRecord.UpdateCoreQtys, SQL Server): the same
-- movement for the product, and, when the product is a set (Prod_ProductSetProduct rows with
-- SetProductID = @ProductID), for each of its items times the item's Qty.
create procedure lbsIncProductSetInventory
    @RegisterID int,
    @ProductID int,
    @ShopID int,
    @ParentShopID int,
    @ShopOwnerUserID int,
    @TotalQty float,
    @Quantity float,
    @SalesQty float,
    @Shelf nvarchar(10),
    @Bin int,
    @OpUserID int,
    @ProductInvChangeType tinyint
as
insert into Prod_ProductInventory (RegisterID, DeleteFlag, Insert_Date, Modify_Date, OpUserID, ProductID, ShopID,
        ParentShopID, ShopOwnerUserID, TotalQty, Quantity, SalesQty, Shelf, Bin)
    select @RegisterID, 0, getdate(), getdate(), @OpUserID, p.ProductID, @ShopID, @ParentShopID, @ShopOwnerUserID,
        0, 0, 0, @Shelf, @Bin
    from (select @ProductID as ProductID
          union select ProductID from Prod_ProductSetProduct where RegisterID = @RegisterID and SetProductID = @ProductID) p
    where not exists (select 1 from Prod_ProductInventory i
                      where i.RegisterID = @RegisterID and i.ProductID = p.ProductID and i.ShopID = @ShopID);
update Prod_ProductInventory set TotalQty = TotalQty + @TotalQty, Quantity = Quantity + @Quantity,
        SalesQty = SalesQty - @SalesQty, Modify_Date = getdate(), OpUserID = @OpUserID,
        LastPurchDate = case when @TotalQty > 0 then getdate() else LastPurchDate end,
        LastSalesDate = case when @SalesQty < 0 then getdate() else LastSalesDate end
    where RegisterID = @RegisterID and ProductID = @ProductID and ShopID = @ShopID;
update Prod_ProductInventory set
        TotalQty = TotalQty + @TotalQty * (select s.Qty from Prod_ProductSetProduct s where s.RegisterID = @RegisterID
            and s.SetProductID = @ProductID and s.ProductID = Prod_ProductInventory.ProductID),
        Quantity = Quantity + @Quantity * (select s.Qty from Prod_ProductSetProduct s where s.RegisterID = @RegisterID
            and s.SetProductID = @ProductID and s.ProductID = Prod_ProductInventory.ProductID),
        SalesQty = SalesQty - @SalesQty * (select s.Qty from Prod_ProductSetProduct s where s.RegisterID = @RegisterID
            and s.SetProductID = @ProductID and s.ProductID = Prod_ProductInventory.ProductID),
        Modify_Date = getdate(), OpUserID = @OpUserID
    where RegisterID = @RegisterID and ShopID = @ShopID and ProductID <> @ProductID
        and ProductID in (select ProductID from Prod_ProductSetProduct where RegisterID = @RegisterID and SetProductID = @ProductID);
GO

-- Tables that no class declares but CProductRecord.DeleteForever clears by RegisterID and
-- ProductID: purchase order lines, work orders and their routing, stock transactions and the
-- products of time frames.
create table Purch_OrderDetail (
    RegisterID int default 0,
    ProductID int default 0
);
GO
create table Prod_WorkOrder (
    RegisterID int default 0,
    ProductID int default 0
);
GO
create table Prod_WorkOrderRouting (
    RegisterID int default 0,
    ProductID int default 0
);
GO
create table Prod_TransactionHistory (
    RegisterID int default 0,
    ProductID int default 0
);
GO
create table VIP_TimeFrame_Product (
    RegisterID int default 0,
    ProductID int default 0
);
GO

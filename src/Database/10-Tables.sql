-- VIPCardLibrary database: the tables, with the columns their table classes declare (the class
-- named above each). Runs on SQL Server and, through lbcDBBase.RunScriptFile, on the SQLite stand-in.
-- Numbers default to 0; dates are datetime (stored as 'yyyy-MM-dd HH:mm:ss' on SQLite).

-- HumanResources.CEmployeeCountConsumeMentionTbl
create table Human_EmployeeCntCsmMention (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopID int default 0,
    ParentShopID int default 0,
    ShopOwnerUserID int default 0,
    MentionID int default 0,
    PosiID tinyint default 0,
    MemberGradeID smallint default 0,
    ProductID int default 0,
    CategoryID int default 0,
    CashMentionType tinyint default 0,
    CashMentionValue money default 0,
    CashMentionValue2 money default 0,
    primary key (RegisterID, MentionID)
);
GO

-- HumanResources.CEmployeeConsumeMentionTbl
create table Human_EmployeeConsumeMention (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopID int default 0,
    ParentShopID int default 0,
    ShopOwnerUserID int default 0,
    MentionID int default 0,
    PosiID tinyint default 0,
    MemberGradeID smallint default 0,
    ProductID int default 0,
    CategoryID int default 0,
    CashMentionType tinyint default 0,
    CashMentionValue money default 0,
    CashMentionValue2 money default 0,
    primary key (RegisterID, MentionID)
);
GO

-- HumanResources.CEmployeeSaleCardMentionTbl
create table Human_EmployeeSaleCardMention (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopID int default 0,
    ParentShopID int default 0,
    ShopOwnerUserID int default 0,
    MentionID int default 0,
    PosiID tinyint default 0,
    MemberGradeID smallint default 0,
    MentionType tinyint default 0,
    MentionValue money default 0,
    primary key (RegisterID, MentionID)
);
GO

-- HumanResources.CWorkerStoredValHistoryTbl, HumanResources.CWorkerStoredValHistoryTblEx
create table Human_EmployeeStoredValHistory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    StoredID smallint default 0,
    WorkerID smallint default 0,
    OrderID int default 0,
    ShopID smallint default 0,
    StoredDate datetime,
    YearID smallint default 0,
    MonthID tinyint default 0,
    MentionMoney money default 0,
    ReasonID tinyint default 0,
    LineAmountDiscount money default 0,
    ProductID smallint default 0,
    CashMentionType tinyint default 0,
    CashMentionValue money default 0,
    PointedMentionMoney money default 0,
    NonPointedMentionMoney money default 0,
    MentionNote nvarchar(35),
    SalesWorkerPointed tinyint default 0,
    primary key (RegisterID, OrderID, StoredID)
);
GO

-- HumanResources.CEmployeeStoreValMentionTbl
create table Human_EmployeeStoreValMention (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopID int default 0,
    ParentShopID int default 0,
    ShopOwnerUserID int default 0,
    MentionID int default 0,
    PosiID tinyint default 0,
    StartAmount money default 0,
    MentionType tinyint default 0,
    MentionValue money default 0,
    primary key (RegisterID, MentionID)
);
GO

-- HumanResources.CWKTypeTbl
create table Human_WKType (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ParentShopID int default 0,
    ShopOwnerUserID int default 0,
    PosiID tinyint default 0,
    PosiName nvarchar(35),
    PosiCatg tinyint default 0,
    ShopID int default 0,
    PosiEngName nvarchar(50),
    primary key (RegisterID, PosiID)
);
GO

-- HumanResources.CWorkerTbl
create table Human_Worker (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopID int default 0,
    ParentShopID int default 0,
    ShopOwnerUserID int default 0,
    WorkerID int default 0,
    WorkerNo nvarchar(20),
    WorkerName nvarchar(35),
    PosiID tinyint default 0,
    State tinyint default 0,
    AllowStoreMention tinyint default 0,
    primary key (RegisterID, WorkerID)
);
GO

-- Products.CGiftTbl
create table Prod_Gift (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    GiftID int default 0,
    ShopID int default 0,
    GiftCategoryID smallint default 0,
    GiftName nvarchar(50),
    NeedScoreQty smallint default 0,
    CutOffDate datetime,
    TotalQty smallint default 0,
    Quantity float default 0,
    SalesQty float default 0,
    Shelf nvarchar(10),
    Bin int default 0,
    PhotoFileID int default 0,
    MaxExchangeQty int default 0,
    primary key (RegisterID, GiftID)
);
GO

-- Products.CGiftCategoryTbl
create table Prod_GiftCategory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    GiftCategoryID int default 0,
    ParentID int default 0,
    CategoryName nvarchar(50),
    CategoryType tinyint default 0,
    CategoryNote nvarchar(70),
    primary key (RegisterID, GiftCategoryID)
);
GO

-- Products.CInventoryAdjustHistoryTbl
create table Prod_InventoryAdjustHistory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ParentShopID int default 0,
    ShopOwnerUserID int default 0,
    AdjustID bigint default 0,
    ShopID int default 0,
    ProductID int default 0,
    QtyBeforeAdjust float default 0,
    QtyAfterAdjust float default 0,
    QtyAdjusted float default 0,
    AdjustNote nvarchar(35),
    primary key (RegisterID, AdjustID)
);
GO

-- Products.CMemberGiftQtyTbl
create table Prod_MemberGiftQty (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopOwnerUserID int default 0,
    ShopID int default 0,
    ParentShopID int default 0,
    MemberID bigint default 0,
    GiftID bigint default 0,
    TotalQty float default 0,
    CurrentQty float default 0,
    primary key (RegisterID, MemberID, GiftID)
);
GO

-- Products.CMemberProductQtyTbl
create table Prod_MemberProductQty (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopOwnerUserID int default 0,
    ShopID int default 0,
    ParentShopID int default 0,
    MemberID bigint default 0,
    ProductID bigint default 0,
    TotalQty float default 0,
    CurrentQty float default 0,
    primary key (RegisterID, MemberID, ProductID)
);
GO

-- Products.CProductTbl
create table Prod_Product (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopOwnerUserID int default 0,
    ProductID int default 0,
    ProductCode nvarchar(25),
    State tinyint default 0,
    ProductName nvarchar(50),
    Specification nvarchar(50),
    ProductType smallint default 0,
    ShortCut nvarchar(50),
    CategoryID int default 0,
    ABC tinyint default 0,
    UnitID int default 0,
    ProdModelID int default 0,
    PurchasePrice money default 0,
    SalePrice money default 0,
    SalePrice1 money default 0,
    SalePrice2 money default 0,
    SalePrice3 money default 0,
    SalePrice4 money default 0,
    SalePrice5 money default 0,
    StdCostPrice money default 0,
    AverCostPrice money default 0,
    SP_IsSpecialProduct tinyint default 0,
    SP_SpecialPrice money default 0,
    AllowDiscount tinyint default 0,
    AllowScore tinyint default 0,
    AllowSysScore tinyint default 0,
    AllowLimitShop tinyint default 0,
    SafetyStockLevel smallint default 0,
    ReorderPoint smallint default 0,
    SellStartDate datetime,
    SellEndDate datetime,
    DiscontinuedDate datetime,
    ProductNote nvarchar(70),
    CT_ChargeUnit tinyint default 0,
    CT_FirstPeriodTakeAll tinyint default 0,
    PhotoFileID bigint default 0,
    InUsing tinyint default 0,
    VendorID int default 0,
    primary key (RegisterID, ProductID)
);
GO

-- Products.CProductCategoryTbl
create table Prod_ProductCategory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    CategoryID int default 0,
    ParentID int default 0,
    CategoryName nvarchar(50),
    CategoryType tinyint default 0,
    SafetyStockLevel smallint default 0,
    primary key (RegisterID, CategoryID)
);
GO

-- Products.CProductCategoryShopTbl
create table Prod_ProductCategoryShop (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    CategoryID int default 0,
    ShopID int default 0,
    primary key (RegisterID, CategoryID, ShopID)
);
GO

-- Products.CProductCostHistoryTbl
create table Prod_ProductCostHistory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ProductID int default 0,
    StartDate datetime,
    CostPrice money default 0,
    EndDate datetime,
    primary key (RegisterID, ProductID, StartDate)
);
GO

-- Products.CProductDocumentTbl
create table Prod_ProductDocument (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ProductID int default 0,
    LineNumber int default 0,
    DocumentTitle nvarchar(50),
    FileID bigint default 0,
    DocumentNote nvarchar(70),
    primary key (RegisterID, ProductID, LineNumber)
);
GO

-- Products.CProductInventoryEnquiryTbl, Products.CProductInventoryQtyEnquiry, Products.CProductInventoryTbl
create table Prod_ProductInventory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ProductID int default 0,
    ShopID int default 0,
    TotalQty float default 0,
    Quantity float default 0,
    SalesQty float default 0,
    Shelf nvarchar(10),
    Bin int default 0,
    ParentShopID int default 0,
    ShopOwnerUserID int default 0,
    LastPurchDate datetime,
    LastSalesDate datetime,
    VendorID int default 0,
    primary key (RegisterID, ProductID, ShopID)
);
GO

-- Products.CProductMentionTbl
create table Prod_ProductMention (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ProductID int default 0,
    LineNumber int default 0,
    ShopID int default 0,
    MentionName nvarchar(35),
    MentionType tinyint default 0,
    MentionValue float default 0,
    MentionValue2 float default 0,
    DeductFromTotal tinyint default 0,
    BitArray1 tinyint default 0,
    BitArray2 tinyint default 0,
    BitArray3 tinyint default 0,
    primary key (RegisterID, ProductID, LineNumber)
);
GO

-- Products.CProductOverTimeRuleTbl
create table Prod_ProductOverTimeRule (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ProductID int default 0,
    LineNumber int default 0,
    LessThanTimePeriod float default 0,
    ChargeTimePeriod ntext,
    primary key (RegisterID, ProductID, LineNumber)
);
GO

-- Products.CProductParamTbl
create table Prod_ProductParam (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopID int default 0,
    LineNumber smallint default 0,
    ProductID int default 0,
    DiscountFactor float default 0,
    ScoreFactorType tinyint default 0,
    ScoreFactor float default 0,
    OnlyProductScore tinyint default 0,
    SysScoreFactor float default 0,
    ApplyToSameCategoryProduct tinyint default 0,
    MemberGradeIDList nvarchar(200),
    primary key (RegisterID, ShopID, LineNumber, ProductID)
);
GO

-- Products.CProductSalePriceHistoryTbl
create table Prod_ProductSalePriceHistory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ProductID int default 0,
    StartDate datetime,
    SalePrice float default 0,
    EndDate datetime,
    primary key (RegisterID, ProductID, StartDate)
);
GO

-- Products.CProductSetProductTbl
create table Prod_ProductSetProduct (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    SetProductID int default 0,
    ProductID int default 0,
    Qty float default 0,
    SalesAmount float default 0,
    primary key (RegisterID, SetProductID, ProductID)
);
GO

-- Products.CProductSetShopTbl
create table Prod_ProductSetShop (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    SetProductID int default 0,
    ShopID int default 0,
    primary key (RegisterID, SetProductID, ShopID)
);
GO

-- Products.CSubProductTbl
create table Prod_SubProduct (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    SubProductID int default 0,
    ProductID int default 0,
    RowKeyID int default 0,
    ColumnKeyID int default 0,
    Note nvarchar(25),
    primary key (RegisterID, SubProductID)
);
GO

-- Products.CSubProductInventoryTbl
create table Prod_SubProductInventory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    SubProductID int default 0,
    ShopID int default 0,
    TotalQty float default 0,
    Quantity float default 0,
    SalesQty float default 0,
    Shelf nvarchar(10),
    Bin int default 0,
    primary key (RegisterID, SubProductID, ShopID)
);
GO

-- Products.CUnitTbl
create table Prod_Unit (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopOwnerUserID int default 0,
    UnitID int default 0,
    UnitName nvarchar(35),
    primary key (RegisterID, UnitID)
);
GO

-- Purchase.CPurchOrderHeaderTbl
create table Purch_OrderHeader (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    PurchaseOrderID int default 0,
    OrderType tinyint default 0,
    ShopID int default 0,
    VendorID int default 0,
    OrderDate datetime,
    TotalAmount money default 0,
    OrderNote nvarchar(70),
    primary key (RegisterID, PurchaseOrderID)
);
GO

-- Purchase.CPurchPayTbl
create table Purch_Pay (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    PayID int default 0,
    VendorID int default 0,
    WorkerID int default 0,
    PayDate datetime,
    PayType tinyint default 0,
    PayAmount money default 0,
    PayNote nvarchar(50),
    AdjustAmount money default 0,
    AdjustNote nvarchar(50),
    primary key (RegisterID, PayID)
);
GO

-- Purchase.CProductVendorTbl
create table Purch_ProductVendor (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    VendorID int default 0,
    ProductID int default 0,
    AverageLeadTime int default 0,
    StandardPrice money default 0,
    LastReceiptCost money default 0,
    LastReceiptDate datetime,
    MinQtyOrdered int default 0,
    MaxQtyOrdered int default 0,
    OnQtyOrdered int default 0,
    UnitMeasureCode int default 0,
    primary key (RegisterID, VendorID, ProductID)
);
GO

-- Purchase.CVendorPayEnquiryTbl, Purchase.CVendorTbl
create table Purch_Vendor (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    VendorID int default 0,
    VendorName nvarchar(50),
    VendorType tinyint default 0,
    ContactName nvarchar(35),
    PhoneNo nvarchar(35),
    MobilePhoneNo nvarchar(35),
    AddressLine4 nvarchar(100),
    CreditRating tinyint default 0,
    ActiveFlag tinyint default 0,
    PayAmount money default 0,
    primary key (RegisterID, VendorID)
);
GO

-- Sales.CIntroducerRuleTbl
create table Sales_IntroducerRule (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    IntroducerLevel int default 0,
    MemtionType tinyint default 0,
    MemtionValue float default 0,
    MinSalesAmountLtd money default 0,
    primary key (RegisterID, IntroducerLevel)
);
GO

-- Sales.CMemberTbl, Sales.CMemberTeamTbl
create table Sales_Member (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MemberID int default 0,
    CardNo nvarchar(35),
    SubCardNo nvarchar(20),
    MemberName nvarchar(20),
    MemberGradeID smallint default 0,
    Sex tinyint default 0,
    BirthdayType tinyint default 0,
    Birthday datetime,
    BirthdayCalc int default 0,
    MobilePhoneNo nvarchar(15),
    RegisterDate datetime,
    Cut_Off_Date datetime,
    State tinyint default 0,
    ShopID int default 0,
    IntroducerID int default 0,
    SalesPersonWorkerID int default 0,
    InUsing tinyint default 0,
    Note nvarchar(100),
    primary key (RegisterID, MemberID)
);
GO

-- Sales.CMemberCallInHistoryTbl, Sales.CMemberCallInHistoryView
create table Sales_MemberCallInHistory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    ShopID int default 0,
    ParentShopID int default 0,
    ShopOwnerUserID int default 0,
    MemberID int default 0,
    CallInID bigint default 0,
    CallInLDate int default 0,
    CallInDateTime datetime,
    CallInPhoneNo nvarchar(20),
    ShopPhoneNo nvarchar(20),
    UserReceived tinyint default 0,
    OpUserID int default 0,
    primary key (RegisterID, MemberID, CallInID)
);
GO

-- Sales.CMemberDataTbl
create table Sales_MemberData (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MemberID int default 0,
    ShopOwnerUserID int default 0,
    StoredValueAmount money default 0,
    StoredScoreQty int default 0,
    StoredSysScoreQty int default 0,
    ConsumedAmount money default 0,
    ConsumedCount int default 0,
    LastConsumedDate datetime,
    AccTotalAmount money default 0,
    AccTotalScoreQty int default 0,
    AccTotalSysScoreQty int default 0,
    primary key (RegisterID, MemberID, ShopOwnerUserID)
);
GO

-- Sales.CMemberExchangeGiftTbl
create table Sales_MemberExchangeGift (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ExchangeID int default 0,
    MemberID int default 0,
    OrderID bigint default 0,
    ExchangeDate datetime,
    ShopID int default 0,
    GiftID int default 0,
    Quantity float default 0,
    StoredScoreQty float default 0,
    Note nvarchar(100),
    primary key (RegisterID, ExchangeID)
);
GO

-- Sales.CMemberGradeTbl
create table Sales_MemberGrade (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MemberGradeID smallint default 0,
    GradeName nvarchar(20),
    DiccountFactor float default 0,
    ScoreFactor float default 0,
    SysScoreFactor float default 0,
    CardSalePrice money default 0,
    InitStoredValueAmount money default 0,
    InitStoredScoreQty float default 0,
    InitStoredSysScoreQty float default 0,
    Note nvarchar(100),
    primary key (RegisterID, MemberGradeID)
);
GO

-- Sales.CMemberGradeInitTbl
create table Sales_MemberGradeInit (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MemberGradeID int default 0,
    LineNumber smallint default 0,
    ProductID int default 0,
    MinStoredValueAmount money default 0,
    Note nvarchar(100),
    primary key (RegisterID, MemberGradeID, LineNumber)
);
GO

-- Sales.CMemberGradeQuickStoreValueTbl
create table Sales_MemberGradeQkStoreValue (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MemberGradeID int default 0,
    LineNumber smallint default 0,
    StoredValueAmount money default 0,
    GivePercent float default 0,
    State tinyint default 0,
    primary key (RegisterID, MemberGradeID, LineNumber)
);
GO

-- Sales.CMemberGradeStoreValueRuleTbl
create table Sales_MemberGradeStoreValRule (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MemberGradeID int default 0,
    LineNumber smallint default 0,
    StoredValueAmount money default 0,
    FirstGiveAmount money default 0,
    FirstGiveScoreQty float default 0,
    FirstGiveSysScoreQty float default 0,
    SeperateDays float default 0,
    GiveAmountEveryTime money default 0,
    GiveTotalCount float default 0,
    State tinyint default 0,
    primary key (RegisterID, MemberGradeID, LineNumber)
);
GO

-- Sales.CMemberInvestHistoryTbl
create table Sales_MemberInvestHistory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    InvestID int default 0,
    MemberID int default 0,
    OrderID bigint default 0,
    ShopID int default 0,
    InvestDate datetime,
    InvestRuleID int default 0,
    RuleName nvarchar(50),
    InvestPeriod smallint default 0,
    PeriodType tinyint default 0,
    PeriodOp tinyint default 0,
    InterestRate float default 0,
    StoredValueAmount money default 0,
    DueDate datetime,
    Completed tinyint default 0,
    ClosedOrderID bigint default 0,
    ClosedDate datetime,
    ClosedAmount money default 0,
    InterestAmount money default 0,
    ClosedWorkerID int default 0,
    ClosedReasonNote nvarchar(100),
    primary key (RegisterID, InvestID)
);
GO

-- Sales.CMemberInvestRuleTbl
create table Sales_MemberInvestRule (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    InvestRuleID int default 0,
    RuleName nvarchar(50),
    InvestPeriod smallint default 0,
    PeriodType tinyint default 0,
    PeriodOp tinyint default 0,
    InterestRate float default 0,
    MinInvestAmount money default 0,
    Note nvarchar(100),
    primary key (RegisterID, InvestRuleID)
);
GO

-- Sales.CMemberManagementFeeTbl
create table Sales_MemberManagementFee (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MemberGradeID int default 0,
    LineNumber smallint default 0,
    DeductType tinyint default 0,
    DeductAction tinyint default 0,
    FeeValue money default 0,
    primary key (RegisterID, MemberGradeID, LineNumber)
);
GO

-- Sales.CMemberProductInventoryTbl
create table Sales_MemberProductInventory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MemberID int default 0,
    ProductID int default 0,
    Quantity float default 0,
    TotalQty float default 0,
    primary key (RegisterID, MemberID, ProductID)
);
GO

-- Sales.CMemberPeriodDataTbl, Sales.CMemberStoredValHistoryTbl, Sales.CMemberStoredValHistoryTblEx
create table Sales_MemberStoredValHistory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MemberID int default 0,
    StoredValueAmount money default 0,
    StoredScoreQty int default 0,
    StoredID int default 0,
    OrderID bigint default 0,
    ShopID int default 0,
    StoredDate datetime,
    YearID int default 0,
    MonthID tinyint default 0,
    StoredSysScoreQty int default 0,
    AccTotalAmount int default 0,
    AccTotalScoreQty int default 0,
    AccTotalSysScoreQty int default 0,
    ConsumedCount int default 0,
    ConsumedAmount int default 0,
    ReasonID tinyint default 0,
    Note nvarchar(50),
    primary key (RegisterID, StoredID, OrderID, MemberID)
);
GO

-- Sales.CMemberUpgradeTbl
create table Sales_MemberUpgrade (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    UpgradeID smallint default 0,
    MemberGradeIDBefore smallint default 0,
    StoredScoreQty float default 0,
    MemberGradeIDAfter smallint default 0,
    DeductScoreQty float default 0,
    primary key (RegisterID, UpgradeID)
);
GO

-- Sales.Order.CRuleStoredValHistoryTbl
create table Sales_RuleStoredValHistory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MemberID int default 0,
    RuleStoreID int default 0,
    OrderID int default 0,
    ShopID int default 0,
    Completed tinyint default 0,
    StoreTime datetime,
    StoredValueAmount float default 0,
    FirstGiveAmount float default 0,
    FirstGiveScoreQty float default 0,
    FirstGiveSysScoreQty float default 0,
    SeperateDays float default 0,
    GiveAmountEveryTime float default 0,
    GiveTotalCount float default 0,
    StoreWorkerNo nvarchar(50),
    GaveCount int default 0,
    Ignored tinyint default 0,
    primary key (RegisterID, MemberID, RuleStoreID)
);
GO

-- Sales.Order.CSalesOrderDetailTbl
create table Sales_SalesOrderDetail (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    OrderID int default 0,
    LineNumber smallint default 0,
    ProductID int default 0,
    QtyOrdered float default 0,
    QtyPresent float default 0,
    QtyRejected float default 0,
    UnitPrice money default 0,
    UnitPriceDiscount money default 0,
    DiscountFactor float default 0,
    DiscountFactorPointed float default 0,
    DiscountUserID int default 0,
    PresentUserID int default 0,
    PresentAmount money default 0,
    LineAmount money default 0,
    LineAmountDiscount money default 0,
    ScoreFactor float default 0,
    SysScoreFactor float default 0,
    StoredScoreQty float default 0,
    StoredSysScoreQty float default 0,
    MentionMoney money default 0,
    SalesWorkerID int default 0,
    SalesWorkerPointed tinyint default 0,
    primary key (RegisterID, OrderID, LineNumber)
);
GO

-- Sales.Order.CSalesOrderDetailCacheTbl
create table Sales_SalesOrderDetailCache (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    OrderID int default 0,
    LineNumber smallint default 0,
    ProductID int default 0,
    QtyOrdered float default 0,
    QtyPresent float default 0,
    QtyRejected float default 0,
    UnitPrice money default 0,
    UnitPriceDiscount money default 0,
    DiscountFactor float default 0,
    DiscountFactorPointed float default 0,
    DiscountUserID int default 0,
    PresentUserID int default 0,
    PresentAmount money default 0,
    LineAmount money default 0,
    LineAmountDiscount money default 0,
    ScoreFactor float default 0,
    SysScoreFactor float default 0,
    StoredScoreQty float default 0,
    StoredSysScoreQty float default 0,
    MentionMoney money default 0,
    SalesWorkerID int default 0,
    SalesWorkerPointed tinyint default 0,
    primary key (RegisterID, OrderID, LineNumber)
);
GO

-- Sales.Order.CMemberSalesOrderHeaderTbl, Sales.Order.CSalesOrderHeaderTbl
create table Sales_SalesOrderHeader (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ParentShopID int default 0,
    OrderID int default 0,
    YearID int default 0,
    MonthID tinyint default 0,
    OrderNumber bigint default 0,
    OrderType tinyint default 0,
    ShopID int default 0,
    ShopOwnerUserID int default 0,
    MemberID int default 0,
    OrderDate datetime,
    DueDate datetime,
    ShipDate datetime,
    OrderStatus tinyint default 0,
    OrderDiscountFactor money default 0,
    OrderScoreFactor money default 0,
    OrderSysScoreFactor money default 0,
    TotalQtyOrdered money default 0,
    TotalQtyRejected money default 0,
    TotalAmount money default 0,
    TotalAmountDiscount money default 0,
    TotalAmountRejected money default 0,
    TaxAmt money default 0,
    Freight money default 0,
    StoredValueAmount money default 0,
    StoredScoreQty money default 0,
    StoredSysScoreQty money default 0,
    RefOrderNumber bigint default 0,
    OrderNote nvarchar(35),
    SalesWorkerID int default 0,
    Payment_StoredVal money default 0,
    Payment_Cash money default 0,
    Payment_BankCard money default 0,
    Payment_ReplaceMoney money default 0,
    Payment_Other money default 0,
    MentionMoney money default 0,
    OrderType2 tinyint default 0,
    MemberSex tinyint default 0,
    DiscountUserID int default 0,
    RemoveZeroUserID int default 0,
    TotalAmountPayable money default 0,
    PresentAmount money default 0,
    RemoveZeroAmount money default 0,
    WholeOrdDiscountAmount money default 0,
    primary key (RegisterID, OrderID)
);
GO

-- Sales.Order.CSalesOrderHeaderCacheTbl
create table Sales_SalesOrderHeaderCache (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ParentShopID int default 0,
    OrderID int default 0,
    YearID int default 0,
    MonthID tinyint default 0,
    OrderNumber bigint default 0,
    OrderType tinyint default 0,
    ShopID int default 0,
    ShopOwnerUserID int default 0,
    MemberID int default 0,
    OrderDate datetime,
    DueDate datetime,
    ShipDate datetime,
    OrderStatus tinyint default 0,
    OrderDiscountFactor money default 0,
    OrderScoreFactor money default 0,
    OrderSysScoreFactor money default 0,
    TotalQtyOrdered money default 0,
    TotalQtyRejected money default 0,
    TotalAmount money default 0,
    TotalAmountDiscount money default 0,
    TotalAmountRejected money default 0,
    TaxAmt money default 0,
    Freight money default 0,
    StoredValueAmount money default 0,
    StoredScoreQty money default 0,
    StoredSysScoreQty money default 0,
    RefOrderNumber bigint default 0,
    OrderNote nvarchar(35),
    SalesWorkerID int default 0,
    Payment_StoredVal money default 0,
    Payment_Cash money default 0,
    Payment_BankCard money default 0,
    Payment_ReplaceMoney money default 0,
    Payment_Other money default 0,
    MentionMoney money default 0,
    OrderType2 tinyint default 0,
    MemberSex tinyint default 0,
    DiscountUserID int default 0,
    RemoveZeroUserID int default 0,
    TotalAmountPayable money default 0,
    PresentAmount money default 0,
    RemoveZeroAmount money default 0,
    WholeOrdDiscountAmount money default 0,
    primary key (RegisterID, OrderID)
);
GO

-- Sales.CShopDataView, Sales.CShopTbl
create table Sales_Shop (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopName nvarchar(50),
    ShopID int default 0,
    State tinyint default 0,
    ShopOwnerUserID int default 0,
    ParentShopID int default 0,
    ContactPerson nvarchar(25),
    PhoneNo nvarchar(25),
    Note nvarchar(70),
    CheckStoredValueAmount tinyint default 0,
    CheckStoredScoreQty tinyint default 0,
    CheckStoredMsgCount tinyint default 0,
    primary key (RegisterID, ShopID)
);
GO

-- Sales.CShopDataTbl
create table Sales_ShopData (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopID int default 0,
    StoredValueAmount money default 0,
    AccTotalAmount money default 0,
    StoredScoreQty int default 0,
    AccTotalScoreQty int default 0,
    StoredSysScoreQty int default 0,
    AccTotalSysScoreQty int default 0,
    StoredMsgCount int default 0,
    AccStoredMsgCount bigint default 0,
    ConsumedCount int default 0,
    ConsumedAmount money default 0,
    LastConsumedDate datetime,
    Spare1 tinyint default 0,
    Spare2 tinyint default 0,
    Spare3 tinyint default 0,
    Spare4 tinyint default 0,
    Spare5 tinyint default 0,
    primary key (RegisterID, ShopID)
);
GO

-- Sales.CShopParamOrderRuleTbl
create table Sales_ShopParam_OrderRule (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopID int default 0,
    LineNumber smallint default 0,
    MinSalesAmount money default 0,
    DiscountSpecialFavour float default 0,
    ScoreSpecialFavour float default 0,
    primary key (RegisterID, ShopID, LineNumber)
);
GO

-- Sales.CShopParamTimeRuleTbl
create table Sales_ShopParam_TimeRule (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopID int default 0,
    LineNumber smallint default 0,
    TimeFrameID int default 0,
    TimeFrameType tinyint default 0,
    primary key (RegisterID, ShopID, LineNumber)
);
GO

-- Sales.CShopParameterTbl
create table Sales_ShopParameter (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopID int default 0,
    AllowMemberGradeDiscount tinyint default 0,
    AllowMemberGradeScore tinyint default 0,
    AllowProductDiscount tinyint default 0,
    AllowProductScore tinyint default 0,
    AllowTimeSectionRule tinyint default 0,
    AllowWholeOrderRule tinyint default 0,
    BirthdayDiscountFactor float default 0,
    BirthdayScoreFactor float default 0,
    ShopDiscountFactor float default 0,
    ShopScoreFactor float default 0,
    primary key (RegisterID, ShopID)
);
GO

-- Sales.CShopStoredValHistoryTbl, Sales.CShopStoredValHistoryView
create table Sales_ShopStoredValHistory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopID int default 0,
    ParentShopID int default 0,
    ShopOwnerUserID int default 0,
    ShopStoredID bigint default 0,
    StoredDate datetime,
    StoredLDate int default 0,
    RefOrderID bigint default 0,
    RefOrderNumber bigint default 0,
    RefStoredID int default 0,
    RefReasonID tinyint default 0,
    YearID smallint default 0,
    MonthID tinyint default 0,
    StoredValueAmount float default 0,
    StoredScoreQty float default 0,
    StoredSysScoreQty float default 0,
    StoredMsgCount int default 0,
    ConsumedCount int default 0,
    ConsumedAmount float default 0,
    StoredValueReasonID tinyint default 0,
    StoredScoreReasonID tinyint default 0,
    StoredMsgReasonID tinyint default 0,
    StoredType tinyint default 0,
    OpShopID int default 0,
    Note nvarchar(50),
    primary key (RegisterID, ShopStoredID)
);
GO

-- Sales.CTimeFrameDTbl
create table Sales_ShopTimeFrameD (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    TimeFrameID int default 0,
    LineNumber smallint default 0,
    BeginDate datetime,
    EndDate datetime,
    BeginDay int default 0,
    EndDay int default 0,
    BeginTime int default 0,
    EndTime int default 0,
    ProductID int default 0,
    DiscountFactor float default 0,
    ScoreFactor float default 0,
    primary key (RegisterID, TimeFrameID, LineNumber)
);
GO

-- Sales.CTimeFrameHTbl
create table Sales_ShopTimeFrameH (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    TimeFrameID int default 0,
    TFName nvarchar(50),
    TimeFrameType tinyint default 0,
    Note nvarchar(100),
    primary key (RegisterID, TimeFrameID)
);
GO

-- Summary.CSummaryReportTbl
create table Sales_Summary (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    SummaryID int default 0,
    UserID int default 0,
    ShopID int default 0,
    PCName nvarchar(50),
    StartTime datetime,
    EndTime datetime,
    PreviousCash money default 0,
    HandInCash money default 0,
    NextCash money default 0,
    SalesTotalCash money default 0,
    StoredValCash money default 0,
    StoredCountCash money default 0,
    SalesCardCash money default 0,
    TotalCash money default 0,
    OT_NewMemberCount int default 0,
    OT_StoredValAdded money default 0,
    OT_CountConsumedCt int default 0,
    OT_GiftExchangedCount money default 0,
    OT_StoredScoreAdded money default 0,
    OT_StoredScoreDeducted money default 0,
    OT_StoredValDeducted money default 0,
    OT_BankIncome money default 0,
    OT_ReplaceMoneyIncome money default 0,
    OT_OtherIncome money default 0,
    OT_DeletedOrderCount int default 0,
    primary key (RegisterID, SummaryID)
);
GO

-- Summary.CSummaryHandInTbl
create table Sales_SummaryHandIn (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    SummaryID int default 0,
    UserID int default 0,
    ShopID int default 0,
    PCName nvarchar(50),
    StartTime datetime,
    EndTime datetime,
    PreviousCash money default 0,
    HandInCash money default 0,
    NextCash money default 0,
    SalesTotalCash money default 0,
    StoredValCash money default 0,
    StoredCountCash money default 0,
    SalesCardCash money default 0,
    TotalCash money default 0,
    OT_NewMemberCount int default 0,
    OT_StoredValAdded money default 0,
    OT_CountConsumedCt int default 0,
    OT_GiftExchangedCount money default 0,
    OT_StoredScoreAdded money default 0,
    OT_StoredScoreDeducted money default 0,
    OT_StoredValDeducted money default 0,
    OT_BankIncome money default 0,
    OT_ReplaceMoneyIncome money default 0,
    OT_OtherIncome money default 0,
    OT_DeletedOrderCount int default 0,
    primary key (RegisterID, SummaryID)
);
GO

-- AutoTasks.CAutoTasksTimeTbl
create table Sys_AutoTasksTime (
    RegisterID int default 0,
    DeleteFlag int default 0,
    OpUserID int default 0,
    RuleStoreValTime datetime,
    ServicePlanTime datetime,
    ManageFeeTime datetime,
    AutoStoreVal tinyint default 0,
    AutoServicePlan tinyint default 0,
    AutoManageFee tinyint default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    primary key (RegisterID)
);
GO

-- Sys.CBackupHistoryTbl
create table Sys_BackupHistory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    BackupID int default 0,
    BackupTime datetime,
    IsOK tinyint default 0,
    DestFileName nvarchar(200),
    primary key (RegisterID, BackupID)
);
GO

-- Sys.CBackupSetupTbl
create table Sys_BackupSetup (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    BackupTime datetime,
    BackupDays int default 0,
    BackupPathA nvarchar(200),
    BackupPathB nvarchar(200),
    BackupPathC nvarchar(200),
    MadeBackupDate datetime,
    MadeBackupFlag tinyint default 0,
    AutoRunFlag tinyint default 0,
    primary key (RegisterID)
);
GO

-- Sys.CFileTbl
create table Sys_Files (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    FileID bigint default 0,
    FileTitle nvarchar(50),
    FileBody image,
    primary key (RegisterID, FileID)
);
GO

-- Sys.CHelpInfoTbl
create table Sys_HelpInfo (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ProfessionID int default 0,
    VersionID int default 0,
    FuncID int default 0,
    ZipMark tinyint default 0,
    DevelopDoc image,
    UserDoc image,
    primary key (RegisterID, ProfessionID, VersionID, FuncID)
);
GO

-- Sys.CSysLogTbl
create table Sys_Log (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    LogID bigint default 0,
    LogOpType int default 0,
    LogText nvarchar(200),
    ShopID int default 0,
    primary key (RegisterID, LogID)
);
GO

-- Sys.CLoginHistoryTbl
create table Sys_LoginHistory (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    LoginID int default 0,
    UserID int default 0,
    ShopID int default 0,
    LoginTime datetime,
    LogoutTime datetime,
    primary key (RegisterID, LoginID)
);
GO

-- Sys.CLtdInfoTbl
create table Sys_LtdInfo (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    LtdName nvarchar(100),
    LtdURL nvarchar(100),
    LtdPhoneNo nvarchar(20),
    LogoFileID bigint default 0,
    SmallIconFileID bigint default 0,
    MiddleIconFileID bigint default 0,
    BigIconFileID bigint default 0,
    primary key (RegisterID)
);
GO

-- Sys.Msg.CMsgCostTbl
create table Sys_MsgCost (
    RegisterID int default 0,
    LineNbr int default 0,
    TypeText nvarchar(35),
    AmountText nvarchar(35),
    MsgCountText nvarchar(35),
    UnitPriceText nvarchar(35),
    Insert_Date datetime,
    Modify_Date datetime,
    primary key (RegisterID, LineNbr)
);
GO

-- Sys.Msg.CMsgMemberTbl, Sys.Msg.CMsgWorkerTbl
create table Sys_MsgMember (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MsgTaskID int default 0,
    MemberID int default 0,
    WorkerNo int default 0,
    primary key (RegisterID, MsgTaskID, MemberID, WorkerNo)
);
GO

-- Sys.Msg.CMsgSendDetailTbl
create table Sys_MsgSendDetail (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    SendMsgID int default 0,
    LineNbr int default 0,
    MemberID int default 0,
    PhoneNo nvarchar(25),
    MsgReturnID int default 0,
    IsOK tinyint default 0,
    primary key (RegisterID, SendMsgID, LineNbr)
);
GO

-- Sys.Msg.CMsgSettingTbl
create table Sys_MsgSetting (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    Enabled int default 0,
    MsgSupplierID int default 0,
    MsgAccountNo nvarchar(35),
    MsgAccountPwd nvarchar(35),
    MsgUnitPrice float default 0,
    primary key (RegisterID)
);
GO

-- Sys.Msg.CMsgTaskTbl
create table Sys_MsgTask (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MsgTaskID int default 0,
    MsgTemplateID int default 0,
    MsgContent nvarchar(200),
    SendTimeType tinyint default 0,
    SendTime datetime,
    primary key (RegisterID, MsgTaskID)
);
GO

-- Sys.Msg.CMsgTemplateTbl
create table Sys_MsgTemplate (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    MsgTemplateID int default 0,
    TemplateType tinyint default 0,
    TemplateName nvarchar(50),
    TemplateText nvarchar(500),
    primary key (RegisterID, MsgTemplateID)
);
GO

-- Sys.CNavigateHeaderTbl
create table Sys_NavigateHeader (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    HeaderID int default 0,
    ObjectName nvarchar(70),
    HeaderName nvarchar(50),
    primary key (RegisterID, HeaderID)
);
GO

-- Sys.COwnerConfigTbl
create table Sys_OwnerConfig (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    AllowICDevice tinyint default 0,
    ICDeviceType tinyint default 0,
    ICCardType tinyint default 0,
    primary key (RegisterID)
);
GO

-- Sys.CPerioTbl
create table Sys_Perio (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    PerioID int default 0,
    PerioName nvarchar(35),
    StartDate datetime,
    EndDate datetime,
    primary key (RegisterID, PerioID)
);
GO

-- Sys.CPrinterSetupTbl
create table Sys_PrinterSetup (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopOwnerUserID nvarchar(10),
    PrintCategoryID tinyint default 0,
    PaperType tinyint default 0,
    DefaultPrinterID int default 0,
    PageWidth int default 0,
    PageHeight int default 0,
    Orientation tinyint default 0,
    MarginLeft int default 0,
    MarginTop int default 0,
    MarginRight int default 0,
    MarginBottom int default 0,
    TitleText nvarchar(50),
    FooterText nvarchar(50),
    primary key (RegisterID, ShopOwnerUserID, PrintCategoryID)
);
GO

-- Sys.CProgramTaskTbl
create table Sys_ProgramTask (
    RegisterID int default 0,
    DeleteFlag int default 0,
    OpUserID int default 0,
    TaskID int default 0,
    TaskType1 tinyint default 0,
    TaskType2 tinyint default 0,
    TaskType3 tinyint default 0,
    SharedWithAll tinyint default 0,
    TaskName nvarchar(50),
    TaskTypeID int default 0,
    FileID int default 0,
    SovledFileID int default 0,
    TaskState tinyint default 0,
    TaskStartDate datetime,
    TaskDays int default 0,
    TaskNote nvarchar(100),
    Insert_Date datetime,
    Modify_Date datetime,
    primary key (RegisterID, TaskID)
);
GO

-- Sys.CProgramTaskTypeTbl
create table Sys_ProgramTaskType (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    TaskTypeID int default 0,
    TaskTypeName nvarchar(35),
    primary key (RegisterID, TaskTypeID)
);
GO

-- Sys.CRecycleTbl
create table Sys_Recycle (
    RegisterID int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    RecycleID int default 0,
    TableName nvarchar(50),
    TableText nvarchar(50),
    DeletedRecordCount int default 0,
    DeleteFlag tinyint default 0,
    primary key (RegisterID, RecycleID)
);
GO

-- Sys.CSearchHeaderTbl
create table Sys_SearchHeader (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    HeaderID int default 0,
    ObjectName nvarchar(70),
    HeaderName nvarchar(50),
    primary key (RegisterID, HeaderID)
);
GO

-- Sales.CSettingTbl
create table Sys_Setting (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopOwnerUserID int default 0,
    ShopID int default 0,
    ParentShopID int default 0,
    SettingID int default 0,
    FormName nvarchar(50),
    TabID int default 0,
    ControlName nvarchar(50),
    ControlValue nvarchar(70),
    primary key (RegisterID, SettingID)
);
GO

-- Sys.CSortHeaderTbl
create table Sys_SortHeader (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    HeaderID int default 0,
    ObjectName nvarchar(70),
    HeaderName nvarchar(50),
    primary key (RegisterID, HeaderID)
);
GO

-- Sys.CSysTableTbl
create table Sys_Table (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopOwnerUserID int default 0,
    ShopID int default 0,
    ParentShopID int default 0,
    TableID int default 0,
    TableType tinyint default 0,
    TableName nvarchar(50),
    TableNote nvarchar(70),
    TableCreated tinyint default 0,
    EditorColumns tinyint default 0,
    DefaultEditorHeight smallint default 0,
    EditorRowSep smallint default 0,
    EditorColumnSep smallint default 0,
    EditorLabelWidth int default 0,
    primary key (RegisterID, TableID)
);
GO

-- Sys.CSysFieldTbl
create table Sys_TableField (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ShopOwnerUserID int default 0,
    TableID int default 0,
    FieldID int default 0,
    FieldType tinyint default 0,
    FieldText nvarchar(100),
    FieldPosition int default 0,
    EditorType tinyint default 0,
    ValueList ntext,
    DataLength int default 0,
    DecimalPoint smallint default 0,
    CanRepeated tinyint default 0,
    AllowNull tinyint default 0,
    ShowInGrid tinyint default 0,
    IsSearchField tinyint default 0,
    EditorWidthMode tinyint default 0,
    EditorWidth smallint default 0,
    EditorHeightMode tinyint default 0,
    EditorHeight smallint default 0,
    primary key (RegisterID, ShopOwnerUserID, TableID, FieldID, FieldType)
);
GO

-- Sys.CTemplateFileTbl
create table Sys_TemplateFile (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ProfessionID int default 0,
    VersionID int default 0,
    FuncID int default 0,
    ZipMark tinyint default 0,
    FileTitle nvarchar(100),
    TemplateFile image,
    primary key (RegisterID, FuncID)
);
GO

-- HumanResources.CAuthorizeCodeTbl
create table VIP_AuthorizeCode (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    UserID int default 0,
    AuthorizeID int default 0,
    AuthorizeCode nvarchar(25),
    primary key (RegisterID, UserID, AuthorizeID)
);
GO

-- VIPServer.Registry.CClientMenuFileTbl
create table VIP_ClientMenuFile (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    PCName nvarchar(100),
    UserID int default 0,
    ClientMenuFile nvarchar(300),
    primary key (RegisterID, PCName)
);
GO

-- HumanResources.CClientProfessionTbl
create table VIP_ClientProfession (
    RegisterID int default 0,
    DeleteFlag int default 0,
    OpUserID int default 0,
    ProfessionID int default 0,
    ParentID int default 0,
    Name nvarchar(70),
    ProfessionType smallint default 0,
    EnglishName nvarchar(70),
    ProfessionChanged tinyint default 0,
    DisplayName nvarchar(70),
    Actived tinyint default 0,
    FuncIDList ntext,
    ProfessionState tinyint default 0,
    FormTitleRightPrefix nvarchar(35),
    AllowOtherJoinMe tinyint default 0,
    MaxJoinedMeCount int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    primary key (RegisterID)
);
GO

-- Sys.CCompanyInfoTable
create table VIP_COMPANYINFO (
    RegisterID int default 0,
    DeleteFlag int default 0,
    OpUserID int default 0,
    COMPANYID int default 0,
    COMPANYNAME nvarchar(50),
    PHONENO nvarchar(35),
    ADRESSLINE1 nvarchar(35),
    ADRESSLINE2 nvarchar(35),
    ADRESSLINE3 nvarchar(35),
    EMAILADDRESS nvarchar(70),
    WWWADDRESS nvarchar(100),
    COMPANYNOTE nvarchar(100),
    Insert_Date datetime,
    Modify_Date datetime,
    bigicon image,
    smallicon image,
    primary key (RegisterID, COMPANYID)
);
GO

-- Sys.CCoreParameterTbl
create table VIP_CoreParameter (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ID int default 0,
    CD_ReserveTimeBeforeFailed float default 0,
    CD_ReserveTimeForSendMsg float default 0,
    CD_StopAfterConsumed smallint default 0,
    DJ_AddCountOrderPrefix nvarchar(2),
    DJ_AddStoreValueOrderPrefix nvarchar(2),
    DJ_CountConsumeOrderPrefix nvarchar(2),
    DJ_MemberConsumeOrderPrefix nvarchar(2),
    DJ_OrderDefinedText ntext,
    DJ_PrinterType smallint default 0,
    DJ_RejectedOrderPrefix nvarchar(2),
    DJ_ScoleConvertOrderPrefix nvarchar(2),
    DJ_SubStoreValueOrderPrefix nvarchar(2),
    KC_AllowChangeShopInAreas smallint default 0,
    KC_CallInOrderPrefix nvarchar(2),
    KC_CallOrderPrefix nvarchar(2),
    KC_CallOutOrderPrefix nvarchar(2),
    KC_ConsumedItemCalcType smallint default 0,
    KC_MinWarnLtd float default 0,
    KC_PanDianOrderPrefix nvarchar(2),
    KC_PurchaseInOrderPrefix nvarchar(2),
    KC_PurchaseOutOrderPrefix nvarchar(2),
    MM_HasCountConsumePwd tinyint default 0,
    MM_HasScoreConsumePwd tinyint default 0,
    MM_HasScoreConvertPwd tinyint default 0,
    MM_HasStoreConsumePwd tinyint default 0,
    MM_MemberInitPwd nvarchar(25),
    MM_PwdMode tinyint default 0,
    MM_HasMemberSignPwd tinyint default 0,
    QT_AllowCodeRepeated smallint default 0,
    QT_AllowCountingTimeConsumeWarn smallint default 0,
    QT_AllowEnterCardNoManual smallint default 0,
    QT_AllowPhoneNoRepeated smallint default 0,
    QT_AllowQuickConsumeScore smallint default 0,
    QT_CountConsumeUnitText ntext,
    QT_DayCheckOutTimeDot datetime,
    QT_LoginWithSafeChecking smallint default 0,
    QT_MemberGradeAutoRaise smallint default 0,
    QT_MemberRechargeMode smallint default 0,
    QT_MsgPostfix ntext,
    QT_PhoneMsgInsertTimeSection int default 0,
    QT_RepeatSendInMsg smallint default 0,
    QT_ReportSendOutMsg smallint default 0,
    QT_AllowChangeIntroducer tinyint default 0,
    WZ_IfStartUsingPlace smallint default 0,
    WZ_IfStartUsingRegister smallint default 0,
    WZ_Key nvarchar(25),
    WZ_QuickMoneyAccountNo nvarchar(25),
    XF_AllowFITConsume smallint default 0,
    XF_AllowModifyConsumedTime smallint default 0,
    XF_AllowModifyTotalAmount smallint default 0,
    XF_AllowModifyUnitPrice smallint default 0,
    XF_ConsumedAmountDecimalSetup smallint default 0,
    XF_ConsumedScoreDecimalSetup smallint default 0,
    XF_DaysWarnMemberCutOffDate int default 0,
    XF_IfConsumeWhenNoBalance smallint default 0,
    XF_IfFITConsumeDiscount smallint default 0,
    XF_IfScoreAccordingToUnitPrice smallint default 0,
    XF_IfStartScoreConsume smallint default 0,
    XF_IfSubScoreAccordingToShop smallint default 0,
    XF_MaxStoredValToMoneyScale float default 0,
    XF_MaxScoreToMoneyScale float default 0,
    XF_PaymentName nvarchar(20),
    XF_ScoreToMoneyValue float default 0,
    XF_StoredValToMoneyScale float default 0,
    XF_MemberGradeMinDiscount float default 0,
    XF_CheckOutFormOption float default 0,
    SQ_IncreaseCount smallint default 0,
    SQ_MemberStoreValue smallint default 0,
    SQ_RejectOrder smallint default 0,
    SQ_ScoreConvert smallint default 0,
    SQ_MemberRejectProduct smallint default 0,
    OT_BarItemQtyColor int default 0,
    OT_BarItemAmountColor int default 0,
    OT_ChartForeColor int default 0,
    OT_ChartBackColor int default 0,
    OT_FormBackColor int default 0,
    QT_BarItemAddColor int default 0,
    QT_BarItemAddTotalColor int default 0,
    QT_BarItemSubColor int default 0,
    QT_BarItemSubTotalColor int default 0,
    QT_BarBackColor int default 0,
    QT_NavBackColor int default 0,
    QT_FormBackColor int default 0,
    BitArray1 tinyint default 0,
    BitArray2 tinyint default 0,
    BitArray3 tinyint default 0,
    BitArray4 tinyint default 0,
    BitArray5 tinyint default 0,
    primary key (RegisterID)
);
GO

-- Sys.CGridControlTblBase
create table VIP_Grid_Control (
    RegisterID int default 0,
    DeleteFlag int default 0,
    OpUserID int default 0,
    UserState smallint default 0,
    GridID nvarchar(50),
    FieldPosition int default 0,
    FieldName nvarchar(50),
    ShowInGrid smallint default 0,
    FieldText nvarchar(50),
    Insert_Date datetime,
    Modify_Date datetime,
    ColumnWidth int default 0,
    primary key (RegisterID, UserState, GridID, FieldName)
);
GO

-- Sys.CHardwareSettingTbl
create table VIP_HardwareSetting (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    LineNumber int default 0,
    HardwareType tinyint default 0,
    ComPort tinyint default 0,
    BaudRate int default 0,
    Enabled tinyint default 0,
    primary key (RegisterID, LineNumber)
);
GO

-- Sys.CIniTable
create table VIP_INI_TABLE (
    RegisterID int default 0,
    DeleteFlag int default 0,
    OpUserID int default 0,
    SECTIONKEY nvarchar(100),
    TKEY nvarchar(100),
    VALUETYPE int default 0,
    TVALUE nvarchar(200),
    Insert_Date datetime,
    Modify_Date datetime,
    primary key (RegisterID, SECTIONKEY, TKEY)
);
GO

-- VIPServer.Registry.CProfessionTbl
create table VIP_Profession (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ProfessionID int default 0,
    ProfessionName nvarchar(70),
    ProfessionType tinyint default 0,
    ProfessionState tinyint default 0,
    primary key (RegisterID, ProfessionID)
);
GO

-- VIPServer.Registry.CProgramObjectTbl
create table VIP_ProgramObject (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    ObjectID int default 0,
    ObjectName nvarchar(100),
    XType tinyint default 0,
    State tinyint default 0,
    MSSqlText nvarchar(2048),
    FirebirdText nvarchar(2048),
    OracleText nvarchar(2048),
    primary key (RegisterID, ObjectID)
);
GO

-- VIPServer.Registry.CRegistryCacheTbl, VIPServer.Registry.CRegistryClientTbl, VIPServer.Registry.CRegistryTbl
create table VIP_Registry (
    DeleteFlag int default 0,
    OpUserID int default 0,
    RegisterID int default 0,
    RegAccountID nvarchar(70),
    CompanyName nvarchar(70),
    ProfessionID int default 0,
    AddressLine1 nvarchar(35),
    AddressLine2 nvarchar(35),
    AddressLine3 nvarchar(35),
    AddressLine4 nvarchar(35),
    ContactPerson nvarchar(35),
    ContactSexID smallint default 0,
    ContactPhoneNo nvarchar(25),
    ContactQQ nvarchar(25),
    RegWorkNo nvarchar(25),
    RegPassword nvarchar(25),
    PasswordConfirm nvarchar(25),
    RegDate datetime,
    Cut_Off_Date datetime,
    RegDatabase nvarchar(100),
    DatabaseType tinyint default 0,
    IsAuthorized smallint default 0,
    AllowServicePlan tinyint default 0,
    MemberPwdMode tinyint default 0,
    AllowIntroducerFunc tinyint default 0,
    AllowOtherJoinMe tinyint default 0,
    AllowEmployeeMention tinyint default 0,
    MaxJoinedMeCount int default 0,
    TotalMaxJoinedCount int default 0,
    MaxConnectionCount int default 0,
    MaxLivingUserCount int default 0,
    MaxShopCount int default 0,
    IsTesting tinyint default 0,
    StopProductInventory tinyint default 0,
    ServerIP nvarchar(35),
    ListenPort int default 0,
    RegState tinyint default 0,
    GuidKey nvarchar(36),
    StateNote nvarchar(50),
    Insert_Date datetime,
    Modify_Date datetime,
    BitArray1 tinyint default 0,
    BitArray2 tinyint default 0,
    BitArray3 tinyint default 0,
    BitArray4 tinyint default 0,
    BitArray5 tinyint default 0,
    NoScoreOption tinyint default 0,
    primary key (RegisterID)
);
GO

-- VIPServer.Registry.CUDiskKeyTbl
create table VIP_UDiskKey (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    UKey nvarchar(50),
    SoftwareKey nvarchar(50),
    StartDate datetime,
    CutOffDate datetime,
    Spare1 int default 0,
    Spare2 int default 0,
    Spare3 int default 0,
    Spare4 int default 0,
    Spare5 int default 0,
    primary key (RegisterID, UKey)
);
GO

-- HumanResources.CUGroupTbl
create table VIP_UGroup (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    GroupID int default 0,
    GroupName nvarchar(35),
    GroupType tinyint default 0,
    StopInputCardNoManually tinyint default 0,
    FuncIDList ntext,
    primary key (RegisterID, GroupID)
);
GO

-- HumanResources.CUserTbl
create table VIP_Users (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    UserID bigint default 0,
    WorkerNo nvarchar(35),
    State int default 0,
    ParentUserID bigint default 0,
    IsRegistryUser tinyint default 0,
    ShopOwnerFlag tinyint default 0,
    Name nvarchar(25),
    GroupID bigint default 0,
    OpShopID bigint default 0,
    Password nvarchar(25),
    UserType tinyint default 0,
    MobilePhoneNo nvarchar(15),
    PhoneNo nvarchar(15),
    SetShopRange int default 0,
    StartSafeLogon int default 0,
    StartCountTimeProduct int default 0,
    primary key (RegisterID, UserID)
);
GO

-- HumanResources.CUsersDataTbl
create table VIP_UsersData (
    RegisterID int default 0,
    DeleteFlag int default 0,
    Insert_Date datetime,
    Modify_Date datetime,
    OpUserID int default 0,
    UserID int default 0,
    ShopIDList ntext,
    primary key (RegisterID, UserID)
);
GO

-- The database 004_SysReports reads (AccDb): every table its SQL names, with the columns it names, spelled as the
-- code spells them. Reports, UsersReportsPrev and the views StMovesSumType, ItemsGroups, CustsGroups, VendsGroups
-- and PriceLists are not here: SysMain.UpdateDbFields creates them at start-up when they are missing.
-- IDs are bigint (the program keys its lookup lists with Long values). Business tables get their IDs from whoever
-- inserts the rows (the program itself only reads them). Columns the program reads without a null check, or
-- compares with 0 or '', are NOT NULL with a default.
-- One batch, no GO: statements end with semicolons.

CREATE TABLE Users (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(50) NOT NULL DEFAULT '',
    Password nvarchar(50) NOT NULL DEFAULT '',
    UserIsSupervisor bit NOT NULL DEFAULT 0
);

CREATE TABLE Curency (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(50) NOT NULL DEFAULT '',
    Sign nvarchar(10) NOT NULL DEFAULT '',
    Rate float NOT NULL DEFAULT 1,
    CurFraction nvarchar(50) NOT NULL DEFAULT ''
);

-- Code1..Code10 place an account in the tree (0 = level not used; a level-1 account has Code2=0).
-- AccType (1 credit nature, 2 debit nature) and FinalAcc (2 profit and loss, 3 balance sheet) are read from level 1.
CREATE TABLE Accounts (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(150) NOT NULL DEFAULT '',
    Sign nvarchar(50) NOT NULL DEFAULT '',
    Code1 int NOT NULL DEFAULT 0,
    Code2 int NOT NULL DEFAULT 0,
    Code3 int NOT NULL DEFAULT 0,
    Code4 int NOT NULL DEFAULT 0,
    Code5 int NOT NULL DEFAULT 0,
    Code6 int NOT NULL DEFAULT 0,
    Code7 int NOT NULL DEFAULT 0,
    Code8 int NOT NULL DEFAULT 0,
    Code9 int NOT NULL DEFAULT 0,
    Code10 int NOT NULL DEFAULT 0,
    AccType int NOT NULL DEFAULT 0,
    FinalAcc int NOT NULL DEFAULT 0,
    DefaultCostCenter bigint NOT NULL DEFAULT 0,
    DividType int NOT NULL DEFAULT 0,
    Describtion nvarchar(250) NOT NULL DEFAULT '',
    FinanceAccID bigint NOT NULL DEFAULT 0,
    SubAccID bigint NOT NULL DEFAULT 0
);

CREATE TABLE CostCenter (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT '',
    Sign nvarchar(50) NOT NULL DEFAULT '',
    GroupID bigint NOT NULL DEFAULT 0
);

CREATE TABLE Book (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT ''
);

-- HolderType: 1 notes receivable, 2 notes payable.
CREATE TABLE ChHolders (
    ID bigint NOT NULL PRIMARY KEY,
    HolderType int NOT NULL DEFAULT 0
);

-- BatchType: -1 opening, 0 journal, 1 currency differences, 2 payment, 3 receipt, 5/6 notes settlement,
-- 7 depreciation. InvID, HolderID, BookID: 0 = none. State: 0 or 1.
CREATE TABLE AccMoveBatch (
    ID bigint NOT NULL PRIMARY KEY,
    BatchNo int NOT NULL DEFAULT 0,
    BatchType int NOT NULL DEFAULT 0,
    InvID bigint NOT NULL DEFAULT 0,
    HolderID bigint NOT NULL DEFAULT 0,
    BookID bigint NOT NULL DEFAULT 0,
    SerialFormat nvarchar(50) NOT NULL DEFAULT '',
    SerialType bigint NOT NULL DEFAULT 0,
    Serial int NOT NULL DEFAULT 0,
    [Date] smalldatetime NOT NULL,
    State int NOT NULL DEFAULT 0,
    UserID bigint NOT NULL DEFAULT 0,
    Note nvarchar(250) NOT NULL DEFAULT '',
    LastDatetime datetime NULL,
    Shift int NOT NULL DEFAULT 0
);

CREATE TABLE AccMoveInfo (
    ID bigint NOT NULL PRIMARY KEY,
    BatchID bigint NOT NULL DEFAULT 0,
    MoveDate smalldatetime NULL
);

-- Journal lines. StID: the store of an invoice's line (0 = none).
CREATE TABLE AccMoveMaster (
    ID bigint NOT NULL PRIMARY KEY,
    MoveInfoID bigint NOT NULL DEFAULT 0,
    AccID bigint NOT NULL DEFAULT 0,
    Debit money NOT NULL DEFAULT 0,
    Credit money NOT NULL DEFAULT 0,
    CurID bigint NOT NULL DEFAULT 1,
    CurRate float NOT NULL DEFAULT 1,
    Cc1 bigint NOT NULL DEFAULT 0,
    Cc2 bigint NOT NULL DEFAULT 0,
    DocNo nvarchar(50) NOT NULL DEFAULT '',
    DocNo1 nvarchar(50) NOT NULL DEFAULT '',
    Note nvarchar(250) NOT NULL DEFAULT '',
    InvRef bigint NOT NULL DEFAULT 0,
    PurInvRef bigint NOT NULL DEFAULT 0,
    StID bigint NOT NULL DEFAULT 0
);

CREATE TABLE SystemCounters (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT ''
);

CREATE TABLE MPayTerms (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT ''
);

CREATE TABLE MItemList (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT ''
);

CREATE TABLE SalesPersons (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT '',
    SaleGroup bigint NOT NULL DEFAULT 0
);

CREATE TABLE SideGroups (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT '',
    Sign nvarchar(50) NOT NULL DEFAULT ''
);

-- StoreType: the ID of a FixedGroups row of GroupType 4. GroupID: a FixedGroupsItems row of GroupID 26.
CREATE TABLE Stores (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT '',
    StoreType bigint NOT NULL DEFAULT 0,
    GroupID bigint NOT NULL DEFAULT 0
);

-- TreeIndex: 5 characters per level ('00001', '0000100002', ...).
CREATE TABLE ItemsClass (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(50) NOT NULL DEFAULT '',
    TreeIndex nvarchar(50) NOT NULL DEFAULT ''
);

CREATE TABLE CustClass (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(50) NOT NULL DEFAULT '',
    TreeIndex nvarchar(50) NOT NULL DEFAULT ''
);

-- GroupID1..GroupID20: FixedGroupsItems rows of the item groups (FixedGroups GroupType 3), view ItemsGroups.
CREATE TABLE Items (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT '',
    LName nvarchar(50) NOT NULL DEFAULT '',
    Sign nvarchar(100) NOT NULL DEFAULT '',
    BarCode nvarchar(30) NOT NULL DEFAULT '',
    MainUnit nvarchar(30) NOT NULL DEFAULT '',
    SubUnit nvarchar(30) NOT NULL DEFAULT '',
    SmallUnit nvarchar(30) NOT NULL DEFAULT '',
    MainUnitPack money NOT NULL DEFAULT 1,
    SubUnitPack money NOT NULL DEFAULT 1,
    FUnit nvarchar(50) NOT NULL DEFAULT '',
    Used int NOT NULL DEFAULT 1,
    ItemClassID bigint NOT NULL DEFAULT 0,
    PhotoPath nvarchar(250) NOT NULL DEFAULT '',
    SaleTaxPer money NOT NULL DEFAULT 0,
    SellPrice1 money NOT NULL DEFAULT 0,
    SellPrice2 money NOT NULL DEFAULT 0,
    SellPrice3 money NOT NULL DEFAULT 0,
    SellPrice4 money NOT NULL DEFAULT 0,
    SellPrice5 money NOT NULL DEFAULT 0,
    SellPrice6 money NOT NULL DEFAULT 0,
    SellPrice7 money NOT NULL DEFAULT 0,
    SellPrice8 money NOT NULL DEFAULT 0,
    SellPrice9 money NOT NULL DEFAULT 0,
    SellPrice10 money NOT NULL DEFAULT 0,
    MinPurchasePrice1 money NOT NULL DEFAULT 0,
    MinPurchasePrice2 money NOT NULL DEFAULT 0,
    MinPurchasePrice3 money NOT NULL DEFAULT 0,
    MinPurchasePrice4 money NOT NULL DEFAULT 0,
    MinPurchasePrice5 money NOT NULL DEFAULT 0,
    MaxPurchasePrice1 money NOT NULL DEFAULT 0,
    MaxPurchasePrice2 money NOT NULL DEFAULT 0,
    MaxPurchasePrice3 money NOT NULL DEFAULT 0,
    MaxPurchasePrice4 money NOT NULL DEFAULT 0,
    MaxPurchasePrice5 money NOT NULL DEFAULT 0,
    AveragePrice1 money NOT NULL DEFAULT 0,
    AveragePrice2 money NOT NULL DEFAULT 0,
    AveragePrice3 money NOT NULL DEFAULT 0,
    AveragePrice4 money NOT NULL DEFAULT 0,
    AveragePrice5 money NOT NULL DEFAULT 0,
    LastPurchasePrice1 money NOT NULL DEFAULT 0,
    LastPurchasePrice2 money NOT NULL DEFAULT 0,
    LastPurchasePrice3 money NOT NULL DEFAULT 0,
    LastPurchasePrice4 money NOT NULL DEFAULT 0,
    LastPurchasePrice5 money NOT NULL DEFAULT 0,
    StandardPrice money NOT NULL DEFAULT 0,
    MinQty money NOT NULL DEFAULT 0,
    MaxQty money NOT NULL DEFAULT 0,
    ReOrderQty money NOT NULL DEFAULT 0,
    Commissionable int NOT NULL DEFAULT 0,
    SerialNo int NOT NULL DEFAULT 0,
    Notes nvarchar(250) NOT NULL DEFAULT '',
    Spec1 nvarchar(111) NOT NULL DEFAULT '',
    Spec2 nvarchar(111) NOT NULL DEFAULT '',
    Spec3 nvarchar(111) NOT NULL DEFAULT '',
    Spec4 nvarchar(111) NOT NULL DEFAULT '',
    Spec5 nvarchar(111) NOT NULL DEFAULT '',
    Spec6 nvarchar(111) NOT NULL DEFAULT '',
    Spec7 nvarchar(111) NOT NULL DEFAULT '',
    Spec8 nvarchar(111) NOT NULL DEFAULT '',
    Spec9 nvarchar(111) NOT NULL DEFAULT '',
    Spec10 nvarchar(111) NOT NULL DEFAULT '',
    MinDate1 smalldatetime NULL,
    MinDate2 smalldatetime NULL,
    MinDate3 smalldatetime NULL,
    MinDate4 smalldatetime NULL,
    MinDate5 smalldatetime NULL,
    MaxDate1 smalldatetime NULL,
    MaxDate2 smalldatetime NULL,
    MaxDate3 smalldatetime NULL,
    MaxDate4 smalldatetime NULL,
    MaxDate5 smalldatetime NULL,
    LastDate1 smalldatetime NULL,
    LastDate2 smalldatetime NULL,
    LastDate3 smalldatetime NULL,
    LastDate4 smalldatetime NULL,
    LastDate5 smalldatetime NULL,
    PriceType int NOT NULL DEFAULT 0,
    ReCalDate smalldatetime NULL,
    SubPrice money NOT NULL DEFAULT 0,
    SmallPrice money NOT NULL DEFAULT 0,
    SubBarcode nvarchar(50) NOT NULL DEFAULT '',
    SmallBarcode nvarchar(50) NOT NULL DEFAULT '',
    DaysBeforeExpire int NOT NULL DEFAULT 0,
    LMainUnit nvarchar(50) NOT NULL DEFAULT '',
    LSubUnit nvarchar(50) NOT NULL DEFAULT '',
    LSmallUnit nvarchar(50) NOT NULL DEFAULT '',
    GroupID1 bigint NOT NULL DEFAULT 0,
    GroupID2 bigint NOT NULL DEFAULT 0,
    GroupID3 bigint NOT NULL DEFAULT 0,
    GroupID4 bigint NOT NULL DEFAULT 0,
    GroupID5 bigint NOT NULL DEFAULT 0,
    GroupID6 bigint NOT NULL DEFAULT 0,
    GroupID7 bigint NOT NULL DEFAULT 0,
    GroupID8 bigint NOT NULL DEFAULT 0,
    GroupID9 bigint NOT NULL DEFAULT 0,
    GroupID10 bigint NOT NULL DEFAULT 0,
    GroupID11 bigint NOT NULL DEFAULT 0,
    GroupID12 bigint NOT NULL DEFAULT 0,
    GroupID13 bigint NOT NULL DEFAULT 0,
    GroupID14 bigint NOT NULL DEFAULT 0,
    GroupID15 bigint NOT NULL DEFAULT 0,
    GroupID16 bigint NOT NULL DEFAULT 0,
    GroupID17 bigint NOT NULL DEFAULT 0,
    GroupID18 bigint NOT NULL DEFAULT 0,
    GroupID19 bigint NOT NULL DEFAULT 0,
    GroupID20 bigint NOT NULL DEFAULT 0
);

-- GroupID1..GroupID20: FixedGroupsItems rows of the customer groups (FixedGroups GroupType 1), view CustsGroups.
-- DefaultPriceList, ServiceDefaultPriceList: FixedGroups rows of GroupType 5, view PriceLists.
-- OtherInfo: up to 30 values separated by U+201A, titled by FixedGroups GroupType 15.
CREATE TABLE Customers (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT '',
    LName nvarchar(100) NOT NULL DEFAULT '',
    CustSign nvarchar(50) NOT NULL DEFAULT '',
    [Address] nvarchar(250) NOT NULL DEFAULT '',
    ContactPerson nvarchar(100) NOT NULL DEFAULT '',
    WorkPhone1 nvarchar(30) NOT NULL DEFAULT '',
    WorkPhone2 nvarchar(30) NOT NULL DEFAULT '',
    WorkPhone3 nvarchar(30) NOT NULL DEFAULT '',
    HomePhone nvarchar(30) NOT NULL DEFAULT '',
    Fax nvarchar(30) NOT NULL DEFAULT '',
    Mobile nvarchar(30) NOT NULL DEFAULT '',
    Email nvarchar(100) NOT NULL DEFAULT '',
    WebSite nvarchar(100) NOT NULL DEFAULT '',
    Used bit NOT NULL DEFAULT 1,
    CashLimit money NOT NULL DEFAULT 0,
    PayPaperLimit money NOT NULL DEFAULT 0,
    TotalLimit money NOT NULL DEFAULT 0,
    PayCashFlag bit NOT NULL DEFAULT 0,
    PayCreditFlag bit NOT NULL DEFAULT 0,
    PayDiscountFlag bit NOT NULL DEFAULT 0,
    CreditSellPercent money NOT NULL DEFAULT 0,
    CreditServicePercent money NOT NULL DEFAULT 0,
    DiscountSellPercent money NOT NULL DEFAULT 0,
    DiscountServicePercent money NOT NULL DEFAULT 0,
    DiscName1 nvarchar(50) NOT NULL DEFAULT '',
    DiscPer1 money NOT NULL DEFAULT 0,
    DiscDate1 smalldatetime NULL,
    DiscName2 nvarchar(50) NOT NULL DEFAULT '',
    DiscPer2 money NOT NULL DEFAULT 0,
    DiscDate2 smalldatetime NULL,
    DiscName3 nvarchar(50) NOT NULL DEFAULT '',
    DiscPer3 money NOT NULL DEFAULT 0,
    DiscDate3 smalldatetime NULL,
    LimitDays int NOT NULL DEFAULT 0,
    GroupID1 bigint NOT NULL DEFAULT 0,
    GroupID2 bigint NOT NULL DEFAULT 0,
    GroupID3 bigint NOT NULL DEFAULT 0,
    GroupID4 bigint NOT NULL DEFAULT 0,
    GroupID5 bigint NOT NULL DEFAULT 0,
    GroupID6 bigint NOT NULL DEFAULT 0,
    GroupID7 bigint NOT NULL DEFAULT 0,
    GroupID8 bigint NOT NULL DEFAULT 0,
    GroupID9 bigint NOT NULL DEFAULT 0,
    GroupID10 bigint NOT NULL DEFAULT 0,
    GroupID11 bigint NOT NULL DEFAULT 0,
    GroupID12 bigint NOT NULL DEFAULT 0,
    GroupID13 bigint NOT NULL DEFAULT 0,
    GroupID14 bigint NOT NULL DEFAULT 0,
    GroupID15 bigint NOT NULL DEFAULT 0,
    GroupID16 bigint NOT NULL DEFAULT 0,
    GroupID17 bigint NOT NULL DEFAULT 0,
    GroupID18 bigint NOT NULL DEFAULT 0,
    GroupID19 bigint NOT NULL DEFAULT 0,
    GroupID20 bigint NOT NULL DEFAULT 0,
    AccID bigint NOT NULL DEFAULT 0,
    TermID bigint NOT NULL DEFAULT 0,
    CplID bigint NOT NULL DEFAULT 0,
    DefaultPriceList bigint NOT NULL DEFAULT 0,
    ServiceDefaultPriceList bigint NOT NULL DEFAULT 0,
    DefaultSalesPerson bigint NOT NULL DEFAULT 0,
    CustClassID bigint NOT NULL DEFAULT 0,
    OtherInfo nvarchar(max) NOT NULL DEFAULT ''
);

-- GroupID1..GroupID10: FixedGroupsItems rows of the vendor groups (FixedGroups GroupType 2).
CREATE TABLE Vendors (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT '',
    GroupID1 bigint NOT NULL DEFAULT 0,
    GroupID2 bigint NOT NULL DEFAULT 0,
    GroupID3 bigint NOT NULL DEFAULT 0,
    GroupID4 bigint NOT NULL DEFAULT 0,
    GroupID5 bigint NOT NULL DEFAULT 0,
    GroupID6 bigint NOT NULL DEFAULT 0,
    GroupID7 bigint NOT NULL DEFAULT 0,
    GroupID8 bigint NOT NULL DEFAULT 0,
    GroupID9 bigint NOT NULL DEFAULT 0,
    GroupID10 bigint NOT NULL DEFAULT 0
);

CREATE TABLE Po (
    ID bigint NOT NULL PRIMARY KEY,
    Sign nvarchar(50) NOT NULL DEFAULT '',
    PoDate smalldatetime NULL,
    Description nvarchar(250) NOT NULL DEFAULT '',
    CustID bigint NOT NULL DEFAULT 0
);

-- Invoice header. InvType: a FixedGroupsItems.InvType of GroupID 101 (1, 3 vendor side; 2, 4 customer side);
-- ClientVendorID: Customers.ID or Vendors.ID by that side. DepartmentID: FixedGroupsItems of GroupID 47.
CREATE TABLE InvMaster (
    ID bigint NOT NULL PRIMARY KEY,
    InvType int NOT NULL DEFAULT 0,
    ClientVendorID bigint NOT NULL DEFAULT 0,
    InvDate smalldatetime NULL,
    DocNo nvarchar(50) NOT NULL DEFAULT '',
    EznNo nvarchar(50) NOT NULL DEFAULT '',
    SerialFormat nvarchar(50) NOT NULL DEFAULT '',
    SerialType bigint NOT NULL DEFAULT 0,
    Serial int NOT NULL DEFAULT 0,
    CurID bigint NOT NULL DEFAULT 1,
    CurRate float NOT NULL DEFAULT 1,
    SalesPersonID bigint NOT NULL DEFAULT 0,
    DepartmentID bigint NOT NULL DEFAULT 0,
    SideID bigint NOT NULL DEFAULT 0,
    DiscountCash money NOT NULL DEFAULT 0,
    DiscountPer money NOT NULL DEFAULT 0,
    CashValue money NOT NULL DEFAULT 0,
    OtherTaxPer money NOT NULL DEFAULT 0,
    UserID bigint NOT NULL DEFAULT 0,
    LastUserID bigint NOT NULL DEFAULT 0,
    PostUserID bigint NOT NULL DEFAULT 0,
    UnPostUserID bigint NOT NULL DEFAULT 0,
    UnitID int NOT NULL DEFAULT 0,
    LastUnitID int NOT NULL DEFAULT 0,
    PostUnitID int NOT NULL DEFAULT 0,
    UnPostUnitID int NOT NULL DEFAULT 0,
    [DateTime] datetime NULL,
    LastDateTime datetime NULL,
    PostDateTime datetime NULL,
    UnPostDateTime datetime NULL,
    OtherInfo1 nvarchar(100) NOT NULL DEFAULT '',
    OtherInfo2 nvarchar(100) NOT NULL DEFAULT '',
    OtherInfo3 nvarchar(100) NOT NULL DEFAULT '',
    OtherInfo4 nvarchar(100) NOT NULL DEFAULT '',
    OtherInfo5 nvarchar(100) NOT NULL DEFAULT '',
    OtherInfo6 nvarchar(100) NOT NULL DEFAULT '',
    OtherInfo7 nvarchar(100) NOT NULL DEFAULT '',
    OtherInfo8 nvarchar(100) NOT NULL DEFAULT '',
    OtherInfo9 nvarchar(100) NOT NULL DEFAULT '',
    OtherInfo10 nvarchar(100) NOT NULL DEFAULT '',
    Notes nvarchar(250) NOT NULL DEFAULT ''
);

-- Invoice lines. ItemType 1: stock items (the only lines reported). Qty and FQty in main units.
CREATE TABLE InvDetail (
    ID bigint NOT NULL PRIMARY KEY,
    InvID bigint NOT NULL DEFAULT 0,
    ItemType int NOT NULL DEFAULT 1,
    StoreID bigint NOT NULL DEFAULT 0,
    StoreID2 bigint NOT NULL DEFAULT 0,
    ItemID bigint NOT NULL DEFAULT 0,
    Qty float NOT NULL DEFAULT 0,
    FQty float NOT NULL DEFAULT 0,
    Price money NOT NULL DEFAULT 0,
    DiscountCash money NOT NULL DEFAULT 0,
    DiscountPer money NOT NULL DEFAULT 0,
    SaleTaxPer money NOT NULL DEFAULT 0,
    AveragePrice money NOT NULL DEFAULT 0,
    OrderID bigint NOT NULL DEFAULT 0,
    InvCostPrice money NOT NULL DEFAULT 0,
    OverCost money NOT NULL DEFAULT 0,
    ItemDiscountCash money NOT NULL DEFAULT 0,
    PoID bigint NOT NULL DEFAULT 0,
    Vat money NOT NULL DEFAULT 0,
    PurInvID bigint NOT NULL DEFAULT 0,
    Mark int NOT NULL DEFAULT 0,
    Notes nvarchar(250) NOT NULL DEFAULT ''
);

CREATE TABLE FaClass (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT ''
);

-- AssetType: FixedGroupsItems of GroupID 21; AssetPlace: of GroupID 22. AssetState 1 in use, 2 depreciated,
-- 3 not followed, 4 sold. AssetLife in years.
CREATE TABLE FixedAssets (
    ID bigint NOT NULL PRIMARY KEY,
    FaSign nvarchar(50) NOT NULL DEFAULT '',
    Describtion nvarchar(250) NOT NULL DEFAULT '',
    AssetAccID bigint NOT NULL DEFAULT 0,
    DeprAccID bigint NOT NULL DEFAULT 0,
    SumDeprAccID bigint NOT NULL DEFAULT 0,
    PurDate smalldatetime NULL,
    FirstUseDate smalldatetime NULL,
    AssetLife float NOT NULL DEFAULT 0,
    OriginalValue money NOT NULL DEFAULT 0,
    OpenAccDepr money NOT NULL DEFAULT 0,
    Instrument int NOT NULL DEFAULT 0,
    FaClassID bigint NOT NULL DEFAULT 0,
    AssetType bigint NOT NULL DEFAULT 0,
    AssetPlace bigint NOT NULL DEFAULT 0,
    AssetState int NOT NULL DEFAULT 1
);

-- One depreciation of one asset, booked in the batch BatchID (its AccMoveBatch.[Date] dates it).
CREATE TABLE AssetsDep (
    ID bigint NOT NULL PRIMARY KEY,
    AssetID bigint NOT NULL DEFAULT 0,
    DepVal money NOT NULL DEFAULT 0,
    BatchID bigint NOT NULL DEFAULT 0
);

-- Group headers and fixed lists. GroupType: 1 customer groups, 2 vendor groups, 3 item groups, 4 store types,
-- 5 price lists (Cur, PriceListType, PriceListPercent), 11 item specs (Name, SpecUnit), 15 customer other-info
-- titles, 16 sales-invoice other-info, 17 purchase-invoice other-info, 23 and 24 further invoice captions.
-- FixedGroupsItems.GroupID also takes the fixed values 21 asset types, 22 asset places, 26 store groups,
-- 27 cost-centre groups, 46 sales-person groups, 47 departments, 101 invoice types: the slots below keep
-- clear of those IDs.
CREATE TABLE FixedGroups (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL DEFAULT '',
    GroupType int NOT NULL DEFAULT 0,
    SpecUnit nvarchar(50) NOT NULL DEFAULT '',
    Cur bigint NOT NULL DEFAULT 0,
    PriceListType int NOT NULL DEFAULT 0,
    PriceListPercent money NOT NULL DEFAULT 0
);

-- The values of a group. InvType, Sign ('C' customer side, 'V' vendor side), MoveType, MoveOrder and SumSign
-- (+1 into the store, -1 out of it) belong to the invoice types of GroupID 101; InvType stays 0 elsewhere.
CREATE TABLE FixedGroupsItems (
    ID bigint NOT NULL PRIMARY KEY,
    GroupID bigint NOT NULL DEFAULT 0,
    Name nvarchar(100) NOT NULL DEFAULT '',
    InvType int NOT NULL DEFAULT 0,
    Sign nvarchar(10) NOT NULL DEFAULT '',
    MoveType int NOT NULL DEFAULT 0,
    MoveOrder int NOT NULL DEFAULT 0,
    SumSign int NOT NULL DEFAULT 0
);

-- Reference rows the program cannot start or open its filter screens without.

-- MySysAccounts.Initialize reads currencies 1 to 5.
INSERT INTO Curency (ID, Name, Sign, Rate, CurFraction) VALUES
    (1, N'عملة 1', N'ع1', 1, N''),
    (2, N'عملة 2', N'ع2', 1, N''),
    (3, N'عملة 3', N'ع3', 1, N''),
    (4, N'عملة 4', N'ع4', 1, N''),
    (5, N'عملة 5', N'ع5', 1, N'');

-- The field lists and filter screens read these group types by position, in ID order: customer groups (1) and
-- item groups (3) 20 slots each, item specs (11) 10, customer other-info titles (15) 30, invoice other-info
-- captions (16, 17, 23, 24) 10 each. An empty Name leaves its slot unused. IDs: GroupType * 1000 + slot.
INSERT INTO FixedGroups (ID, Name, GroupType) VALUES
    (1001, N'', 1), (1002, N'', 1), (1003, N'', 1), (1004, N'', 1), (1005, N'', 1),
    (1006, N'', 1), (1007, N'', 1), (1008, N'', 1), (1009, N'', 1), (1010, N'', 1),
    (1011, N'', 1), (1012, N'', 1), (1013, N'', 1), (1014, N'', 1), (1015, N'', 1),
    (1016, N'', 1), (1017, N'', 1), (1018, N'', 1), (1019, N'', 1), (1020, N'', 1),
    (3001, N'', 3), (3002, N'', 3), (3003, N'', 3), (3004, N'', 3), (3005, N'', 3),
    (3006, N'', 3), (3007, N'', 3), (3008, N'', 3), (3009, N'', 3), (3010, N'', 3),
    (3011, N'', 3), (3012, N'', 3), (3013, N'', 3), (3014, N'', 3), (3015, N'', 3),
    (3016, N'', 3), (3017, N'', 3), (3018, N'', 3), (3019, N'', 3), (3020, N'', 3),
    (11001, N'', 11), (11002, N'', 11), (11003, N'', 11), (11004, N'', 11), (11005, N'', 11),
    (11006, N'', 11), (11007, N'', 11), (11008, N'', 11), (11009, N'', 11), (11010, N'', 11),
    (15001, N'', 15), (15002, N'', 15), (15003, N'', 15), (15004, N'', 15), (15005, N'', 15),
    (15006, N'', 15), (15007, N'', 15), (15008, N'', 15), (15009, N'', 15), (15010, N'', 15),
    (15011, N'', 15), (15012, N'', 15), (15013, N'', 15), (15014, N'', 15), (15015, N'', 15),
    (15016, N'', 15), (15017, N'', 15), (15018, N'', 15), (15019, N'', 15), (15020, N'', 15),
    (15021, N'', 15), (15022, N'', 15), (15023, N'', 15), (15024, N'', 15), (15025, N'', 15),
    (15026, N'', 15), (15027, N'', 15), (15028, N'', 15), (15029, N'', 15), (15030, N'', 15),
    (16001, N'', 16), (16002, N'', 16), (16003, N'', 16), (16004, N'', 16), (16005, N'', 16),
    (16006, N'', 16), (16007, N'', 16), (16008, N'', 16), (16009, N'', 16), (16010, N'', 16),
    (17001, N'', 17), (17002, N'', 17), (17003, N'', 17), (17004, N'', 17), (17005, N'', 17),
    (17006, N'', 17), (17007, N'', 17), (17008, N'', 17), (17009, N'', 17), (17010, N'', 17),
    (23001, N'', 23), (23002, N'', 23), (23003, N'', 23), (23004, N'', 23), (23005, N'', 23),
    (23006, N'', 23), (23007, N'', 23), (23008, N'', 23), (23009, N'', 23), (23010, N'', 23),
    (24001, N'', 24), (24002, N'', 24), (24003, N'', 24), (24004, N'', 24), (24005, N'', 24),
    (24006, N'', 24), (24007, N'', 24), (24008, N'', 24), (24009, N'', 24), (24010, N'', 24);

-- The invoice types (GroupID 101): purchases and purchase returns on the vendor side, sales and sales returns on
-- the customer side; SumSign moves the store's quantity.
INSERT INTO FixedGroupsItems (ID, GroupID, Name, InvType, Sign, MoveType, MoveOrder, SumSign) VALUES
    (101001, 101, N'مشتريات', 1, N'V', 1, 1, 1),
    (101002, 101, N'مبيعات', 2, N'C', 2, 2, -1),
    (101003, 101, N'مرتجع مشتريات', 3, N'V', 2, 3, -1),
    (101004, 101, N'مرتجع مبيعات', 4, N'C', 1, 4, 1);

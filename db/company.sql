-- Company database (prefix + company code): every table and column that the five programs name.
-- Text that the programs look up or keep unique ignores case (COLLATE NOCASE), as SQL Server's default collation does.
CREATE TABLE tblCompanyMaster (
    CompanyId INT NOT NULL PRIMARY KEY,
    CompanyCode NVARCHAR(20),
    CompanyName NVARCHAR(100),
    FyStartDate DATETIME,
    FyEndDate DATETIME,
    BatchCode BIT,
    MMRP BIT,
    Expiry BIT
);

CREATE TABLE tblCategories (
    CategoryID INT NOT NULL PRIMARY KEY,
    Category NVARCHAR(50) COLLATE NOCASE,
    Description NVARCHAR(200),
    Active BIT,
    ParentID INT,
    Parent NVARCHAR(50),
    lvl INT,
    SalesItem BIT
);

CREATE TABLE tblMnf (
    MnfId INT NOT NULL PRIMARY KEY,
    Mnf NVARCHAR(50) COLLATE NOCASE,
    Description NVARCHAR(200),
    Active BIT
);

CREATE TABLE tblHSN (
    HSNId INT NOT NULL PRIMARY KEY,
    HSNCode NVARCHAR(10) COLLATE NOCASE,
    GSTPer FLOAT,
    IGSTPer FLOAT,
    SGSTPer FLOAT,
    CGSTPer FLOAT,
    CessPer FLOAT,
    CCessPer FLOAT,
    Description NVARCHAR(200),
    Active BIT,
    Slab BIT
);

CREATE TABLE tblCostCenter (
    CostCenterId INT NOT NULL PRIMARY KEY,
    CostCenter NVARCHAR(50) COLLATE NOCASE,
    Description NVARCHAR(200),
    Active BIT
);

CREATE TABLE tblUnit (
    UnitId INT NOT NULL PRIMARY KEY,
    Unit NVARCHAR(50) COLLATE NOCASE
);

CREATE TABLE tblSize (
    SizeId INT NOT NULL PRIMARY KEY,
    Size NVARCHAR(20) COLLATE NOCASE,
    Active BIT
);

CREATE TABLE tblArea (
    AreaID INT NOT NULL PRIMARY KEY,
    Area NVARCHAR(50) COLLATE NOCASE,
    Description NVARCHAR(200),
    Active BIT
);

CREATE TABLE tblItemMaster (
    ItemID INT NOT NULL PRIMARY KEY,
    ItemCode NVARCHAR(50) COLLATE NOCASE NOT NULL UNIQUE,
    ItemName NVARCHAR(100),
    CategoryID INT,
    Category NVARCHAR(50),
    Description NVARCHAR(200),
    MRP FLOAT,
    SRate FLOAT,
    CRate FLOAT,
    PRate FLOAT,
    HSNId INT,
    HSNCode NVARCHAR(10),
    IGST FLOAT,
    CGST FLOAT,
    SGST FLOAT,
    Cess FLOAT,
    CCess FLOAT,
    VAT FLOAT,
    PVAT FLOAT,
    ItemType NVARCHAR(20),
    RawMaterial BIT,
    ROL FLOAT,
    Rack NVARCHAR(20),
    Unit NVARCHAR(50),
    MnfID INT,
    Mnf NVARCHAR(50),
    BarCodeType NVARCHAR(10),
    BatchCode NVARCHAR(30),
    PLUNo NVARCHAR(20),
    SIncl BIT,
    PIncl BIT,
    Active BIT,
    Expiry BIT,
    Slab BIT,
    SaleUnit NVARCHAR(50),
    CRatio FLOAT,
    SRate1 FLOAT,
    MRP1 FLOAT,
    blnSU BIT,
    PRS BIT,
    Composition NVARCHAR(50)
);

CREATE TABLE tblBatch (
    BatchId INT NOT NULL PRIMARY KEY,
    BatchType NVARCHAR(10) COLLATE NOCASE,
    AN INT,
    BatchCode NVARCHAR(30) COLLATE NOCASE,
    ItemID INT,
    PRate FLOAT,
    CRate FLOAT,
    SRate FLOAT,
    MRP FLOAT,
    Active BIT,
    ItemCode NVARCHAR(50),
    ItemName NVARCHAR(100),
    Rack NVARCHAR(20),
    iActive BIT,
    CRatio FLOAT,
    ExpDate NVARCHAR(20),
    Size NVARCHAR(20)
);

CREATE TABLE tblStockHistory (
    StockHisId INT NOT NULL PRIMARY KEY,
    ParentVoucher NVARCHAR(20),
    VchType NVARCHAR(20),
    VchDate DATETIME,
    RefId INT,
    ItemID INT,
    BatchId INT,
    BatchType NVARCHAR(10),
    BatchCode NVARCHAR(30),
    QtyIN FLOAT,
    QtyOut FLOAT,
    FreeQtyIn FLOAT,
    FreeQtyOut FLOAT,
    PRate FLOAT,
    SRate FLOAT,
    CRate FLOAT,
    MRP FLOAT,
    CostCenterId INT,
    VchTypeID INT,
    PValue FLOAT,
    ExpDate NVARCHAR(20),
    Size NVARCHAR(20)
);

CREATE TABLE tblAccountGroup (
    AccountGroupID INT NOT NULL PRIMARY KEY,
    AccountGroup NVARCHAR(50) COLLATE NOCASE NOT NULL UNIQUE,
    BaseGroup NVARCHAR(50),
    Active BIT
);

CREATE TABLE tblLedger (
    LedgerID INT NOT NULL PRIMARY KEY,
    LedgerName NVARCHAR(50) COLLATE NOCASE NOT NULL UNIQUE,
    AliasName NVARCHAR(100),
    AccountGroupID INT,
    AccountGroup NVARCHAR(50),
    Type NVARCHAR(2),
    OpBalance FLOAT,
    CreditLimit FLOAT,
    CreditDays INT,
    DiscountPer FLOAT,
    Address NVARCHAR(200),
    PhoneNo NVARCHAR(20),
    MobileNo NVARCHAR(20),
    EmailId NVARCHAR(30),
    GSTIN NVARCHAR(20),
    TRN NVARCHAR(20),
    TaxRegNo NVARCHAR(20),
    AreaID INT,
    Area NVARCHAR(50),
    Description NVARCHAR(200),
    Active BIT,
    Country NVARCHAR(50),
    State NVARCHAR(50),
    PriceListId INT,
    PriceList NVARCHAR(50),
    Points FLOAT,
    CS BIT,
    CostCenterIds NVARCHAR(200)
);

CREATE TABLE tblAccounts (
    AccountID INT NOT NULL PRIMARY KEY,
    VchNo NVARCHAR(20),
    TrType NVARCHAR(20),
    ParentVoucher NVARCHAR(20),
    TrDate DATETIME,
    DrLID INT,
    DrCr NVARCHAR(2),
    CrLID INT,
    Particulars NVARCHAR(100),
    Particulars1 NVARCHAR(100),
    Particulars2 NVARCHAR(100),
    AmountD FLOAT,
    AmountC FLOAT,
    VchId INT,
    [Set] INT,
    CostCenterId INT,
    VchTypeId INT,
    RefId INT,
    SalesManID INT,
    Narration NVARCHAR(200),
    BillNarration NVARCHAR(200)
);

-- Rows that the programs take as given.
INSERT INTO tblCategories (CategoryID, Category, Description, Active, ParentID, Parent, lvl, SalesItem) VALUES (1, '<NONE>', '', 1, 0, '<PARENT>', 0, 1);
INSERT INTO tblMnf (MnfId, Mnf, Description, Active) VALUES (1, '<NONE>', '', 1);
INSERT INTO tblHSN (HSNId, HSNCode, GSTPer, IGSTPer, SGSTPer, CGSTPer, CessPer, CCessPer, Description, Active, Slab) VALUES (1, '<NONE>', 0, 0, 0, 0, 0, 0, '', 1, 0);
INSERT INTO tblCostCenter (CostCenterId, CostCenter, Description, Active) VALUES (1, 'MAIN', '', 1);
INSERT INTO tblUnit (UnitId, Unit) VALUES (1, 'NOS');
INSERT INTO tblSize (SizeId, Size, Active) VALUES (1, '<NA>', 1);
INSERT INTO tblArea (AreaID, Area, Description, Active) VALUES (1, '<NONE>', '', 1);
INSERT INTO tblAccountGroup (AccountGroupID, AccountGroup, BaseGroup, Active) VALUES (10, 'CUSTOMER', 'Current Asset', 1);
INSERT INTO tblAccountGroup (AccountGroupID, AccountGroup, BaseGroup, Active) VALUES (11, 'SUPPLIER', 'Current Liability', 1);
INSERT INTO tblLedger (LedgerID, LedgerName, AliasName, Type, OpBalance, Active) VALUES (1, 'OPENING BALANCE', 'OPENING BALANCE', 'Dr', 0, 1);

-- Stand-in for the host ERP program's SQL Server database: the tables and columns that the
-- plug-ins' SQL and field names use, in their plainest form, and the stand-in's own settings
-- and log tables. SAFHost runs it when it creates a new database.
CREATE TABLE GRCompany (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT, LocationAddr TEXT);
CREATE TABLE CDReceipts (ID INTEGER PRIMARY KEY, DocDate DATETIME, DealDate DATETIME, IDPartner INTEGER, IDGRCompany INTEGER,
  PartnerName TEXT, PartnerAddr TEXT, CompanyName TEXT, CompanyAddr TEXT);
CREATE TABLE PDReceiptD (ID INTEGER PRIMARY KEY, DocDate DATETIME, DealDate DATETIME, IDPartner INTEGER, IDGRCompany INTEGER,
  PartnerName TEXT, PartnerAddr TEXT, CompanyName TEXT, CompanyAddr TEXT);
CREATE TABLE CADocRow (ID INTEGER PRIMARY KEY, IDCADocument INTEGER, DocName TEXT, IDCRCapitalAssets INTEGER, IDBRAccount INTEGER,
  IDGRCompany INTEGER, IDGRTax INTEGER, IDGRUnit INTEGER, IDReceiverCACat INTEGER, IDReceiverWorker INTEGER,
  IDReceiverProject INTEGER, IDReceiverDepartment INTEGER, IDReceiverStore INTEGER, IDReceiverArticle INTEGER,
  IDReceiverGARegister1 INTEGER, IDReceiverGARegister2 INTEGER, IDReceiverGARegister3 INTEGER, IDReceiverGARegister4 INTEGER,
  IDReceiverGARegister5 INTEGER, IDReceiverGBRegister1 INTEGER, IDReceiverGBRegister2 INTEGER, IDReceiverGBRegister3 INTEGER,
  IDReceiverGBRegister4 INTEGER, IDReceiverGBRegister5 INTEGER, ChargeTo DATETIME, DocDate DATETIME, Quantity REAL,
  BaseQuantity REAL, Amount REAL, DepreciatedCost REAL, DepreciationRate REAL, BasicCost REAL, Explanation TEXT,
  DepreciationBegin DATETIME);
CREATE TABLE CRCapitalAssets (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT, Description TEXT, IDAssetsAccount INTEGER,
  IDAmortAccount INTEGER, IDRealExpenseAccount INTEGER, IDExpenseAccount INTEGER, IDGRUnit INTEGER);
CREATE TABLE CRCapitalAssetsCat (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GRProject (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GRDepartment (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE DRStore (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GRUnit (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GRTax (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GARegister1 (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GARegister2 (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GARegister3 (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GARegister4 (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GARegister5 (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GBRegister1 (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GBRegister2 (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GBRegister3 (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GBRegister4 (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE GBRegister5 (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT);
CREATE TABLE BRAccount (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT, Type TEXT);
CREATE TABLE EREmployee (ID INTEGER PRIMARY KEY, Code TEXT, SurName TEXT);
CREATE TABLE GRArticle (ID INTEGER PRIMARY KEY, Code TEXT, Name TEXT, QuantityType TEXT, IDGRUnit INTEGER, ArticleType TEXT,
  IDStoreAccount INTEGER, IDRealAccount INTEGER, IDRealExpenseAccount INTEGER, IDExpenseAccount INTEGER);
CREATE TABLE CPReport (ID INTEGER PRIMARY KEY);
CREATE TABLE CPReportRow (ID INTEGER PRIMARY KEY, IDCPReport INTEGER, IDCADocRow INTEGER, IDCRCapitalAssets INTEGER,
  IDBRAccount INTEGER, IDGRCompany INTEGER, IDGRArticle INTEGER, IDGRProject INTEGER, IDGRDepartment INTEGER,
  IDDRStore INTEGER, IDEREmployee INTEGER, DepreciationRate REAL, ChargeTo DATETIME, DocDate DATETIME, Quantity REAL,
  BasicCost REAL, Amount REAL);
CREATE TABLE DPInventoryB (ID INTEGER PRIMARY KEY);
CREATE TABLE DPInventoryBRow (ID INTEGER PRIMARY KEY, IDDPInventoryB INTEGER, IDGRArticle INTEGER, IDDRStore INTEGER,
  TotalQuantity REAL, AmountBase REAL, AmountRef REAL);
CREATE TABLE DDStoreDRow (ID INTEGER PRIMARY KEY, IDGDocument INTEGER, IDGRArticle INTEGER, Name TEXT, IDGRUnit INTEGER,
  ArticleType TEXT, SortNo INTEGER, Quantity REAL, BaseQuantity REAL, AltQuantity REAL, Amount REAL, AmountBase REAL,
  AmountRef REAL, IDReceiverStore INTEGER);
CREATE TABLE DRStockReserve (ID INTEGER PRIMARY KEY, IDDDStoreDRow INTEGER, IDGRArticle INTEGER, IDDRStore INTEGER,
  SerialNo TEXT, DXCode TEXT, TS DATETIME, Quantity REAL, AltQuantity REAL);
CREATE TABLE DRStockReserveRel (ID INTEGER PRIMARY KEY, IDDDStoreDRow INTEGER, IDDRStockReserve INTEGER, Quantity REAL,
  AltQuantity REAL);
-- The options that GetOption, GetUserOption and GetAudit read: IDUser 0 is every user's.
CREATE TABLE SAFSettings (IDUser INTEGER, Section TEXT, Name TEXT, Value TEXT);
-- What WriteLog (Action 1: created) and Execute (Action: the method's name) record.
CREATE TABLE SAFLog (ID INTEGER PRIMARY KEY, Action TEXT, ObjectName TEXT, IDRecord INTEGER, Text TEXT);

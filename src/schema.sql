-- Schema of the stock-only sale reports (MariaDB, run with lower_case_table_names=1).
-- Safe to run again: it creates what is missing and keeps the rows already there.

CREATE TABLE IF NOT EXISTS ProductLevel (
  ProductLevelID INT NOT NULL PRIMARY KEY,
  ProductLevelCode VARCHAR(20) NOT NULL DEFAULT '',
  ProductLevelName VARCHAR(100) NOT NULL DEFAULT '',
  ShopType INT NOT NULL DEFAULT 0          -- 1: bar, its bills show the table
);

CREATE TABLE IF NOT EXISTS StaffRoleAccess (
  StaffRoleID INT NOT NULL,
  ProductLevelID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, ProductLevelID)
);

CREATE TABLE IF NOT EXISTS Staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffFirstName VARCHAR(50) NOT NULL DEFAULT '',
  StaffLastName VARCHAR(50) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS Members (
  MemberID INT NOT NULL PRIMARY KEY,
  MemberFirstName VARCHAR(50) NOT NULL DEFAULT '',
  MemberLastName VARCHAR(50) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS Products (
  ProductID INT NOT NULL PRIMARY KEY,
  ProductCode VARCHAR(30) NOT NULL DEFAULT '',
  ProductName VARCHAR(100) NULL
);

CREATE TABLE IF NOT EXISTS TableNo (
  TableID INT NOT NULL PRIMARY KEY,
  TableNumber INT NOT NULL DEFAULT 0,
  TableName VARCHAR(50) NULL
);

CREATE TABLE IF NOT EXISTS PayTypeGroup (
  PayTypeGroupID INT NOT NULL,
  LangID INT NOT NULL,
  PayTypeGroupName VARCHAR(100) NOT NULL DEFAULT '',
  PRIMARY KEY (PayTypeGroupID, LangID)
);

CREATE TABLE IF NOT EXISTS PayType (
  TypeID INT NOT NULL PRIMARY KEY,
  PayType VARCHAR(100) NOT NULL DEFAULT '',
  PayTypeGroupID INT NOT NULL DEFAULT 0,
  PayTypeOrdering INT NOT NULL DEFAULT 0,
  IsSale TINYINT NOT NULL DEFAULT 1,
  IsVAT TINYINT NOT NULL DEFAULT 0,
  IsOtherReceipt TINYINT NOT NULL DEFAULT 0,   -- 1: a stock-only pay type (staff meal, spoilage, ...)
  Deleted TINYINT NOT NULL DEFAULT 0
);

-- the document type that the bills of a stock-only pay type get
CREATE TABLE IF NOT EXISTS PaymentTypeMaterialDocument (
  PayTypeID INT NOT NULL PRIMARY KEY,
  SaleDocumentTypeID INT NOT NULL
);

CREATE TABLE IF NOT EXISTS DocumentType (
  DocumentTypeID INT NOT NULL,
  ShopID INT NOT NULL,
  LangID INT NOT NULL,
  ComputerID INT NOT NULL DEFAULT 0,
  DocumentTypeHeader VARCHAR(50) NOT NULL DEFAULT '',
  PRIMARY KEY (DocumentTypeID, ShopID, LangID)
);

CREATE TABLE IF NOT EXISTS OrderTransaction (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  ShopID INT NOT NULL,
  TransactionStatusID INT NOT NULL DEFAULT 11,  -- 11: paid; another (2): voided
  DocType INT NOT NULL DEFAULT 0,
  ReceiptID INT NOT NULL DEFAULT 0,
  ReceiptMonth INT NOT NULL DEFAULT 0,
  ReceiptYear INT NOT NULL DEFAULT 0,
  SaleDate DATE NOT NULL,
  PaidTime DATETIME NULL,
  PaidStaffID INT NOT NULL DEFAULT 0,
  MemberDiscountID INT NOT NULL DEFAULT 0,
  TableID INT NOT NULL DEFAULT 0,
  ReceiptTotalAmount DECIMAL(12,2) NOT NULL DEFAULT 0,        -- qty of the bill
  ReceiptProductRetailPrice DECIMAL(12,2) NOT NULL DEFAULT 0,
  ReceiptDiscount DECIMAL(12,2) NOT NULL DEFAULT 0,
  ReceiptSalePrice DECIMAL(12,2) NOT NULL DEFAULT 0,
  ReceiptPayPrice DECIMAL(12,2) NOT NULL DEFAULT 0,
  ServiceCharge DECIMAL(12,2) NOT NULL DEFAULT 0,
  ServiceChargeVAT DECIMAL(12,2) NOT NULL DEFAULT 0,
  TransactionExcludeVAT DECIMAL(12,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (TransactionID, ComputerID)
);

CREATE TABLE IF NOT EXISTS OrderDetail (
  OrderDetailID INT NOT NULL,
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  ProductID INT NOT NULL DEFAULT 0,
  OtherFoodName VARCHAR(100) NULL,
  OrderStatusID INT NOT NULL DEFAULT 1,   -- 3: voided line, 5: (P)
  ProductSetType INT NOT NULL DEFAULT 0,  -- below 0: item of a set
  VATType INT NOT NULL DEFAULT 1,         -- 0: N, 1: V, else E
  Amount DECIMAL(12,2) NOT NULL DEFAULT 1,
  Price DECIMAL(12,2) NOT NULL DEFAULT 0,
  RetailPrice DECIMAL(12,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (OrderDetailID, TransactionID, ComputerID)
);

CREATE TABLE IF NOT EXISTS OrderDiscountDetail (
  OrderDetailID INT NOT NULL,
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  TotalPrice DECIMAL(12,2) NOT NULL DEFAULT 0,
  TotalRetailPrice DECIMAL(12,2) NOT NULL DEFAULT 0,
  SalePrice DECIMAL(12,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (OrderDetailID, TransactionID, ComputerID)
);

CREATE TABLE IF NOT EXISTS PayDetail (
  PayDetailID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  PayTypeID INT NOT NULL,
  Amount DECIMAL(12,2) NOT NULL DEFAULT 0,
  PrepaidDiscountPercent DECIMAL(6,2) NOT NULL DEFAULT 0,
  PaymentVAT DECIMAL(12,2) NOT NULL DEFAULT 0,
  PaidByName VARCHAR(100) NULL
);

CREATE TABLE IF NOT EXISTS OrderTransactionFullTaxInvoice (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  DocType INT NOT NULL,
  ReceiptID INT NOT NULL,
  ReceiptMonth INT NOT NULL,
  ReceiptYear INT NOT NULL,
  PRIMARY KEY (TransactionID, ComputerID)
);

-- settings: preferences and the formats of each language
CREATE TABLE IF NOT EXISTS Property (
  PropertyID INT NOT NULL PRIMARY KEY,
  EnableNotInRevenue TINYINT NOT NULL DEFAULT 0
);
INSERT IGNORE INTO Property (PropertyID, EnableNotInRevenue) VALUES (1, 0);

CREATE TABLE IF NOT EXISTS LanguageFormat (
  LangID INT NOT NULL PRIMARY KEY,
  QtyFormat VARCHAR(30) NOT NULL,
  CurrencyFormat VARCHAR(30) NOT NULL,
  PercentFormat VARCHAR(30) NOT NULL,
  DateFormat VARCHAR(30) NOT NULL,
  TimeFormat VARCHAR(30) NOT NULL
);
INSERT IGNORE INTO LanguageFormat VALUES (1, '#,##0', '#,##0.00', '0.00%', 'dd/MM/yyyy', 'HH:mm');

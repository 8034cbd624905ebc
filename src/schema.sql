CREATE TABLE IF NOT EXISTS ProductLevel (ProductLevelID INT PRIMARY KEY, ProductLevelName VARCHAR(100));
CREATE TABLE IF NOT EXISTS StaffRoleInventory (StaffRoleID INT, ProductLevelID INT, PRIMARY KEY (StaffRoleID, ProductLevelID));
CREATE TABLE IF NOT EXISTS IPConnection (ShopID INT PRIMARY KEY, IPConnection VARCHAR(100), DatabaseName VARCHAR(100));
CREATE TABLE IF NOT EXISTS CompanyProfile (ProductLevelID INT PRIMARY KEY, CompanyName VARCHAR(200), CompanyAddress1 VARCHAR(200),
  CompanyAddress2 VARCHAR(200), CompanyProvinceName VARCHAR(100), CompanyZipCode VARCHAR(10), CompanyTelephone VARCHAR(50),
  CompanyFax VARCHAR(50), CompanyTaxID VARCHAR(20));
CREATE TABLE IF NOT EXISTS Staffs (StaffID INT PRIMARY KEY, StaffFirstName VARCHAR(100), StaffLastName VARCHAR(100));
-- VendorTermOfPayment: 1 cash, else credit
CREATE TABLE IF NOT EXISTS Vendors (VendorID INT PRIMARY KEY, VendorCode VARCHAR(20), VendorName VARCHAR(200), VendorAddress1 VARCHAR(200), VendorAddress2 VARCHAR(200),
  VendorCity VARCHAR(100), VendorProvinceName VARCHAR(100), VendorZipCode VARCHAR(10), VendorTelephone VARCHAR(50), VendorFax VARCHAR(50),
  VendorTermOfPayment INT, VendorCreditDay INT);
-- OnlineMode: 1 when documents of the type are read online from the head office
CREATE TABLE IF NOT EXISTS DocumentType (DocumentTypeID INT PRIMARY KEY, DocumentTypeName VARCHAR(100), OnlineMode INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS Department (departmentcode VARCHAR(20) PRIMARY KEY, departmentname VARCHAR(200));
CREATE TABLE IF NOT EXISTS Materials (MaterialID INT PRIMARY KEY, MaterialCode VARCHAR(20), MaterialName VARCHAR(200), UnitName VARCHAR(50));
CREATE TABLE IF NOT EXISTS Document (DocumentID INT, ShopID INT, DocumentTypeID INT, DocumentNumber VARCHAR(50), DocumentRefNumber VARCHAR(50),
  InvoiceRef VARCHAR(50), DocumentDate DATE, DueDate DATE, DocumentStatus INT, DocumentNote VARCHAR(500), VendorID INT,
  DocumentInventoryID INT, DocumentToInventoryID INT, DocumentFromInventoryID INT, InsertStaffID INT, UpdateStaffID INT,
  ApproveDocStaffID INT, CancelStaffID INT, InsertDate DATETIME, UpdateDate DATETIME, ApproveDate DATETIME, CancelDate DATETIME,
  PRIMARY KEY (DocumentID, ShopID));
CREATE TABLE IF NOT EXISTS DocDetail (DocDetailID INT AUTO_INCREMENT PRIMARY KEY, DocumentID INT, ShopID INT, MaterialID INT,
  Amount DECIMAL(18,2), PricePerUnit DECIMAL(18,2), MaterialDiscount DECIMAL(18,2), MaterialVAT DECIMAL(18,2));

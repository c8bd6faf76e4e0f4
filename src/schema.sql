-- Tables of one inventory database (this inventory's, and the head office's in branch mode).
CREATE TABLE shop_data (ShopID INT PRIMARY KEY, ShopName VARCHAR(100) NOT NULL,
  IPAddress VARCHAR(100) NOT NULL DEFAULT '', DatabaseName VARCHAR(64) NOT NULL DEFAULT '');
CREATE TABLE staffroleinventory (StaffRoleID INT NOT NULL, ShopID INT NOT NULL, PRIMARY KEY (StaffRoleID, ShopID));
CREATE TABLE programproperty (PropertyID INT PRIMARY KEY, PropertyValue INT NOT NULL);
CREATE TABLE documenttype (DocumentTypeID INT PRIMARY KEY, DocumentTypeName VARCHAR(100) NOT NULL,
  MovementInStock INT NOT NULL DEFAULT 0, HasOrderAmountDocumentForPrefinish BOOL NOT NULL DEFAULT 0);
-- An order-amount document points at its prefinish document through DocumentIDRef and DocumentIDRefShopID.
-- DocumentStatus 2 is approved: only approved documents count in the stock.
CREATE TABLE document (DocumentID INT NOT NULL, ShopID INT NOT NULL, DocumentTypeID INT NOT NULL, InventoryID INT NOT NULL,
  DocumentDate DATE NOT NULL, DocumentStatus INT NOT NULL DEFAULT 1,
  DocumentIDRef INT NOT NULL DEFAULT 0, DocumentIDRefShopID INT NOT NULL DEFAULT 0, PRIMARY KEY (DocumentID, ShopID));
-- ProductAmount is in the unit ProductUnit; UnitSmallAmount is the same amount in the material's smallest unit.
CREATE TABLE docdetail (DocumentID INT NOT NULL, ShopID INT NOT NULL, ProductID INT NOT NULL,
  ProductAmount DECIMAL(18,4) NOT NULL, ProductUnit INT NOT NULL, UnitSmallAmount DECIMAL(18,4) NOT NULL,
  PRIMARY KEY (DocumentID, ShopID, ProductID));
CREATE TABLE materialgroup (MaterialGroupID INT PRIMARY KEY, MaterialGroupName VARCHAR(100) NOT NULL);
CREATE TABLE materialdept (MaterialDeptID INT PRIMARY KEY, MaterialGroupID INT NOT NULL, MaterialDeptName VARCHAR(100) NOT NULL);
CREATE TABLE materials (MaterialID INT PRIMARY KEY, MaterialCode VARCHAR(30) NOT NULL, MaterialName VARCHAR(200) NOT NULL,
  MaterialDeptID INT NOT NULL, IsPrefinish BOOL NOT NULL DEFAULT 0);
CREATE TABLE unitlarge (UnitLargeID INT PRIMARY KEY, UnitLargeName VARCHAR(50) NOT NULL);
-- One unit of a material is UnitSmallRatio / UnitLargeRatio of its smallest unit.
CREATE TABLE materialunit (MaterialID INT NOT NULL, UnitLargeID INT NOT NULL, UnitLargeRatio DECIMAL(18,4) NOT NULL DEFAULT 1,
  UnitSmallRatio DECIMAL(18,4) NOT NULL DEFAULT 1, DefaultPrice DECIMAL(18,4) NOT NULL DEFAULT 0, IsDefault BOOL NOT NULL DEFAULT 0,
  PRIMARY KEY (MaterialID, UnitLargeID));

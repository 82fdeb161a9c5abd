-- Tables of the inventory module (MariaDB). Amounts are kept in a material's small unit;
-- UnitLargeRatio is the number of small units in one large unit.
CREATE TABLE IF NOT EXISTS inventory (
  InventoryID INT NOT NULL PRIMARY KEY,
  InventoryName VARCHAR(100) NOT NULL
);
CREATE TABLE IF NOT EXISTS staffroleinventory (
  StaffRoleID INT NOT NULL,
  InventoryID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, InventoryID)
);
CREATE TABLE IF NOT EXISTS materialgroup (
  MaterialGroupID INT NOT NULL PRIMARY KEY,
  MaterialGroupName VARCHAR(100) NOT NULL
);
CREATE TABLE IF NOT EXISTS materialdept (
  MaterialDeptID INT NOT NULL PRIMARY KEY,
  MaterialDeptName VARCHAR(100) NOT NULL
);
CREATE TABLE IF NOT EXISTS materials (
  MaterialID INT NOT NULL PRIMARY KEY,
  MaterialCode VARCHAR(50) NOT NULL,
  MaterialName VARCHAR(200) NOT NULL,
  MaterialGroupID INT NOT NULL,
  MaterialDeptID INT NOT NULL,
  UnitLargeName VARCHAR(50) NOT NULL,
  UnitLargeRatio DECIMAL(18,4) NOT NULL DEFAULT 1
);
CREATE TABLE IF NOT EXISTS document (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  InventoryID INT NOT NULL,
  PRIMARY KEY (DocumentID, ShopID)
);
CREATE TABLE IF NOT EXISTS docdetail (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  MaterialID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL
);
CREATE TABLE IF NOT EXISTS standardrecipe (
  ProductMaterialID INT NOT NULL,
  MaterialID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL,
  PRIMARY KEY (ProductMaterialID, MaterialID)
);

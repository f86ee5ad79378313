-- Tables of the add/reduce stock page, with its reference rows and a small sample.

CREATE TABLE productlevel (
  ProductLevelID INT NOT NULL PRIMARY KEY,
  ProductLevelName VARCHAR(100) NOT NULL
);

CREATE TABLE staffrole (
  StaffRoleID INT NOT NULL PRIMARY KEY,
  StaffRoleName VARCHAR(100) NOT NULL,
  CanPODocument TINYINT NOT NULL DEFAULT 0,
  CanApproveDocument TINYINT NOT NULL DEFAULT 0,
  CanCancelDocument TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffFirstName VARCHAR(100) NOT NULL,
  StaffLastName VARCHAR(100) NOT NULL,
  StaffRoleID INT NOT NULL
);

-- MovementInStock = 1 adds to stock, any other value takes from it
CREATE TABLE documenttype (
  DocumentTypeID INT NOT NULL PRIMARY KEY,
  DocumentTypeName VARCHAR(100) NOT NULL,
  DocumentTypeNameEN VARCHAR(100) NOT NULL,
  MovementInStock INT NOT NULL,
  HasTemplate TINYINT NOT NULL DEFAULT 0,
  NewDocumentOnlyFromTemplate TINYINT NOT NULL DEFAULT 0
);

-- DocumentStatus: 0 new, 1 saved, 2 approved, 99 cancelled
CREATE TABLE document (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  DocumentNumber VARCHAR(50) NOT NULL,
  DocumentDate DATE NOT NULL,
  DueDate DATE NULL,
  DocumentNote VARCHAR(500) NOT NULL DEFAULT '',
  InventoryID INT NOT NULL,
  ToInventoryID INT NOT NULL DEFAULT 0,
  InvoiceRef VARCHAR(50) NOT NULL DEFAULT '',
  DocumentStatus INT NOT NULL,
  InsertStaffID INT NOT NULL,
  InsertDate DATETIME NOT NULL,
  UpdateStaffID INT NOT NULL DEFAULT 0,
  UpdateDate DATETIME NULL,
  ApproveStaffID INT NOT NULL DEFAULT 0,
  ApproveDate DATETIME NULL,
  CancelStaffID INT NOT NULL DEFAULT 0,
  CancelDate DATETIME NULL,
  PRIMARY KEY (DocumentID, ShopID)
);

-- UnitSmallAmount: ProductAmount in the material's small unit
CREATE TABLE docdetail (
  DocDetailID INT NOT NULL,
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  ProductID INT NOT NULL,
  UnitLargeID INT NOT NULL,
  ProductAmount DECIMAL(18,4) NOT NULL,
  UnitSmallAmount DECIMAL(18,4) NOT NULL,
  ExtraText1 VARCHAR(500) NOT NULL DEFAULT '',
  PRIMARY KEY (DocumentID, ShopID, DocDetailID)
);

CREATE TABLE material (
  MaterialID INT NOT NULL PRIMARY KEY,
  MaterialCode VARCHAR(50) NOT NULL UNIQUE,
  MaterialName VARCHAR(100) NOT NULL
);

CREATE TABLE unitlarge (
  UnitLargeID INT NOT NULL PRIMARY KEY,
  UnitLargeName VARCHAR(100) NOT NULL
);

-- one large unit holds UnitSmallRatio / UnitLargeRatio small units
CREATE TABLE materialunitlarge (
  MaterialID INT NOT NULL,
  UnitLargeID INT NOT NULL,
  UnitLargeRatio DECIMAL(18,4) NOT NULL,
  UnitSmallRatio DECIMAL(18,4) NOT NULL,
  DefaultPrice DECIMAL(18,4) NOT NULL DEFAULT 0,
  IsDefault TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (MaterialID, UnitLargeID)
);

CREATE TABLE property (
  AllowTranferWhenNoMaterialInStock INT NOT NULL DEFAULT 0,
  MaterialQtyDecimal INT NOT NULL DEFAULT 2
);

CREATE TABLE ProgramPropertyValue (
  ProgramTypeID INT NOT NULL,
  PropertyID INT NOT NULL,
  KeyID INT NOT NULL,
  PropertyValue VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (ProgramTypeID, PropertyID, KeyID)
);

INSERT INTO documenttype VALUES
  (63, 'ใบปรับเพิ่มสต๊อก', 'Add Stock', 1, 1, 0),
  (64, 'ใบปรับลดสต๊อก', 'Reduce Stock', -1, 0, 0);
INSERT INTO property VALUES (0, 2);

INSERT INTO productlevel VALUES (1, 'Head Office'), (2, 'Branch 1');
INSERT INTO staffrole VALUES (1, 'Manager', 1, 1, 1), (2, 'Clerk', 1, 0, 0);
INSERT INTO staffs VALUES (1, 'Somchai', 'Jaidee', 1), (2, 'Suda', 'Rakdee', 2);
INSERT INTO material VALUES (1, 'M001', 'Flour'), (2, 'M002', 'Sugar'), (3, 'M003', 'Milk');
INSERT INTO unitlarge VALUES (1, 'Kilogram'), (2, 'Bag 25 kg'), (3, 'Bottle'), (4, 'Box 12 bottles');
INSERT INTO materialunitlarge VALUES
  (1, 1, 1, 1, 20, 1), (1, 2, 1, 25, 450, 0),
  (2, 1, 1, 1, 25, 1), (2, 2, 1, 25, 600, 0),
  (3, 3, 1, 1, 15, 1), (3, 4, 1, 12, 170, 0);

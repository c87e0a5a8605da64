-- The tables that the pages' SQL names, in lower case (the server runs with
-- lower_case_table_names=1). Link tables keep the column order that their
-- INSERT ... SELECT without a column list needs: the setting's id first.

CREATE TABLE rewardpointsetting (
  RewardSettingID INT NOT NULL PRIMARY KEY,
  RewardName VARCHAR(200),
  StartPointTime DATE,
  EndPointTime DATE,
  Activated TINYINT NOT NULL DEFAULT 1,
  CalculatePrice DECIMAL(18,2) NOT NULL DEFAULT 0,
  PerPoint DECIMAL(18,2) NOT NULL DEFAULT 0,
  PointBaseOn INT NOT NULL DEFAULT 1,
  StartPriceForCalculatePoint DECIMAL(18,2) NOT NULL DEFAULT 0,
  IsPointRoundingUp TINYINT NOT NULL DEFAULT 0,
  CalculateIncludeServiceCharge TINYINT NOT NULL DEFAULT 0,
  CalculateIncludeBonusProduct TINYINT NOT NULL DEFAULT 0,
  Description VARCHAR(500),
  UpdateBy INT,
  UpdateDate DATETIME,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE rewardpointbaseon (
  BaseOnID INT NOT NULL PRIMARY KEY,
  Description VARCHAR(200)
);
INSERT INTO rewardpointbaseon VALUES (1, 'Purchase amount'), (2, 'Number of items'), (3, 'Payment type');

CREATE TABLE rewardpointpaymentsetting (
  RewardSettingID INT NOT NULL,
  PayTypeID INT NOT NULL,
  PRIMARY KEY (RewardSettingID, PayTypeID)
);

CREATE TABLE rewardpointspecialdaysetting (
  RewardSettingID INT NOT NULL,
  SpecialSettingID INT NOT NULL,
  FromDate DATE,
  ToDate DATE,
  ForMemberBirthday TINYINT NOT NULL DEFAULT 0,
  DayBeforeBirthDay INT NOT NULL DEFAULT 0,
  DayAfterBirthDay INT NOT NULL DEFAULT 0,
  IsInMonthOfBirthDay TINYINT NOT NULL DEFAULT 0,
  CalculatePrice DECIMAL(18,2) NOT NULL DEFAULT 0,
  PerPoint DECIMAL(18,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (RewardSettingID, SpecialSettingID)
);

CREATE TABLE rewardpointmembergroupsetting (
  RewardSettingID INT NOT NULL,
  MemberGroupID INT NOT NULL,
  PRIMARY KEY (RewardSettingID, MemberGroupID)
);

CREATE TABLE rewardpointshoplink (
  RewardSettingID INT NOT NULL,
  ShopID INT NOT NULL,
  PRIMARY KEY (RewardSettingID, ShopID)
);

CREATE TABLE rewardpointproductsetting (
  RewardSettingID INT NOT NULL,
  ProductID INT NOT NULL,
  PRIMARY KEY (RewardSettingID, ProductID)
);

CREATE TABLE redeempointsetting (
  RedeemID INT NOT NULL PRIMARY KEY,
  RedeemTypeID INT NOT NULL,
  RedeemName VARCHAR(200),
  RedeemFromDate DATE,
  RedeemToDate DATE,
  RedeemPoint INT NOT NULL DEFAULT 0,
  PerPaymentAmount DECIMAL(18,2) NOT NULL DEFAULT 0,
  CouponVoucherTypeID INT NOT NULL DEFAULT 0,
  Activated TINYINT NOT NULL DEFAULT 1,
  Description VARCHAR(500),
  UpdateBy INT,
  UpdateDate DATETIME,
  InsertDate DATETIME,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE redeempointtype (
  RedeemTypeID INT NOT NULL PRIMARY KEY,
  Description VARCHAR(200)
);
INSERT INTO redeempointtype VALUES (1, 'Products'), (2, 'Coupon'), (3, 'Payment amount');

CREATE TABLE redeempointproduct (
  RedeemID INT NOT NULL,
  ProductID INT NOT NULL,
  PRIMARY KEY (RedeemID, ProductID)
);

CREATE TABLE redeempointshoplink (
  RedeemID INT NOT NULL,
  ShopID INT NOT NULL,
  PRIMARY KEY (RedeemID, ShopID)
);

CREATE TABLE voucherdetail (
  VoucherTypeID INT NOT NULL PRIMARY KEY,
  VoucherTypeName VARCHAR(200),
  VoucherHeader VARCHAR(200),
  TypeID INT NOT NULL DEFAULT 0,
  ReuseCoupon INT NOT NULL DEFAULT 0,
  Activated TINYINT NOT NULL DEFAULT 1,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE productprepaidsetting (
  ProductPrepaidID INT NOT NULL PRIMARY KEY,
  AddPrepaidAmount DECIMAL(18,2) NOT NULL DEFAULT 0,
  ExpireDate DATE,
  ExpireDateAfterCreate INT NOT NULL DEFAULT -1,
  UpdateDate DATETIME,
  ForSystemType INT NOT NULL DEFAULT 0
);

CREATE TABLE programpropertyvalue (
  ProgramTypeID INT NOT NULL,
  PropertyID INT NOT NULL,
  PropertyValue INT NOT NULL DEFAULT 0,
  PRIMARY KEY (ProgramTypeID, PropertyID)
);

CREATE TABLE linkothersystemfeature (
  SystemTypeID INT NOT NULL PRIMARY KEY,
  IsAvailable TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE membergroup (
  MemberGroupID INT NOT NULL PRIMARY KEY,
  MemberGroupName VARCHAR(200),
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE paytype (
  TypeID INT NOT NULL PRIMARY KEY,
  PayType VARCHAR(200),
  IsOtherReceipt TINYINT NOT NULL DEFAULT 0,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE productlevel (
  ProductLevelID INT NOT NULL PRIMARY KEY,
  ProductLevelCode VARCHAR(50),
  ProductLevelName VARCHAR(200),
  IsShop TINYINT NOT NULL DEFAULT 1,
  MasterShop INT NOT NULL DEFAULT 0,
  MasterShopLink INT NOT NULL DEFAULT 0,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE productgroup (
  ProductGroupID INT NOT NULL PRIMARY KEY,
  ProductGroupCode VARCHAR(50),
  ProductGroupName VARCHAR(200),
  ProductLevelID INT NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE productdept (
  ProductDeptID INT NOT NULL PRIMARY KEY,
  ProductDeptCode VARCHAR(50),
  ProductDeptName VARCHAR(200),
  ProductGroupID INT NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE products (
  ProductID INT NOT NULL PRIMARY KEY,
  ProductCode VARCHAR(50),
  ProductName VARCHAR(200),
  ProductDeptID INT NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
);

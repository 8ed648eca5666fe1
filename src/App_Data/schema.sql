-- GarbeTor schema for MariaDB 10.11 (loaded by scripts/start.sh into a new database; seed data in seed.sql).
-- The server must run with lower_case_table_names=1 (the SQL spells some tables several ways).
-- Flags and codes are INT (TINYINT(1) comes back as Boolean), GUID ids VARCHAR(50) (CHAR(36) comes back as Guid),
-- amounts DOUBLE (orders.GrandTotal keys the card-number cipher and must round-trip exactly).
-- Columns that loaders assign to String/Integer/Double/Date variables are NOT NULL. No enforced foreign keys:
-- the code deletes parents and children in separate statements.

SET SESSION sql_mode = 'MSSQL';
SET NAMES utf8mb4;

-- ---------------------------------------------------------------- users / security
CREATE TABLE UserAccount (
  ID          VARCHAR(50)  NOT NULL,            -- Guid.NewGuid().ToString() (BVUsers.vb:46)
  UserName    VARCHAR(255) NOT NULL DEFAULT '',  -- e-mail address, login name
  Password    VARCHAR(255) NOT NULL DEFAULT '',  -- MD5Encryptor.Encode(plain, ID) (BVUsers.vb:49)
  FirstName   VARCHAR(255) NOT NULL DEFAULT '',
  LastName    VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (ID),
  UNIQUE KEY UX_UserAccount_UserName (UserName)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE Security_Groups (
  ID          INT          NOT NULL AUTO_INCREMENT,
  Name        VARCHAR(255) NOT NULL DEFAULT '',
  PricingMode INT          NOT NULL DEFAULT 0,   -- 0 none, 1 % off price, 2 cost + % (Product.vb:785-797)
  Amount      DOUBLE       NOT NULL DEFAULT 0,
  PRIMARY KEY (ID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE Security_GroupPermissions (
  GroupID      INT NOT NULL,                     -- -> Security_Groups.ID
  PermissionID INT NOT NULL,                     -- task id checked by SecurityChecker.CheckThisPage
  PRIMARY KEY (GroupID, PermissionID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE Security_GroupUsers (
  GroupID INT         NOT NULL,                  -- -> Security_Groups.ID
  UserID  VARCHAR(50) NOT NULL,                  -- -> UserAccount.ID
  PRIMARY KEY (GroupID, UserID),
  KEY IX_Security_GroupUsers_UserID (UserID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE AddressBook (
  UserID      VARCHAR(50) NOT NULL,              -- -> UserAccount.ID (one row per user)
  addressData LONGTEXT    NOT NULL,              -- BV2Addresses.GetXml()
  PRIMARY KEY (UserID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE MailingList (
  id      INT          NOT NULL AUTO_INCREMENT,
  Name    VARCHAR(255) NOT NULL DEFAULT '',
  private INT          NOT NULL DEFAULT 0,       -- 0 public, 1 private
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE MailingListMembers (
  listID INT         NOT NULL,                   -- -> MailingList.id
  userID VARCHAR(50) NOT NULL,                   -- -> UserAccount.ID
  PRIMARY KEY (listID, userID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE EventLog (
  ID        INT      NOT NULL AUTO_INCREMENT,
  EventTime DATETIME NOT NULL,
  Source    TEXT     NOT NULL,                   -- sometimes ex.StackTrace (Order.vb:877, DP8:569)
  Message   TEXT     NOT NULL,
  PRIMARY KEY (ID),
  KEY IX_EventLog_EventTime (EventTime)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

-- ---------------------------------------------------------------- catalogue
CREATE TABLE Category (
  id          INT          NOT NULL AUTO_INCREMENT,
  name        VARCHAR(255) NOT NULL DEFAULT '',
  description TEXT         NOT NULL DEFAULT '',
  parentid    INT          NOT NULL DEFAULT 0,   -- 0 = top level (Category_GetAll(0))
  PRIMARY KEY (id),
  KEY IX_Category_parentid (parentid)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE Product (
  id                 INT          NOT NULL AUTO_INCREMENT,
  name               VARCHAR(255) NOT NULL DEFAULT '',
  description        MEDIUMTEXT   NOT NULL DEFAULT '',
  SKU                VARCHAR(255) NOT NULL DEFAULT '',
  price              DOUBLE       NOT NULL DEFAULT 0,
  status             INT          NOT NULL DEFAULT 1,   -- >0 = active in storefront queries
  weight             DOUBLE       NOT NULL DEFAULT 0,
  weighttype         INT          NOT NULL DEFAULT 1,   -- 1 pounds, 2 kilograms
  length             DOUBLE       NOT NULL DEFAULT 0,
  width              DOUBLE       NOT NULL DEFAULT 0,
  height             DOUBLE       NOT NULL DEFAULT 0,
  sizetype           INT          NOT NULL DEFAULT 1,
  availableqty       INT          NOT NULL DEFAULT 0,
  reserveqty         INT          NOT NULL DEFAULT 0,
  inventorystatus    INT          NOT NULL DEFAULT 1,   -- 0 not available,1 available,2 call for pricing,3 back ordered
  inventoryoffstatus INT          NOT NULL DEFAULT 0,   -- status used when out of stock (0..3)
  ShippingPrice      DOUBLE       NOT NULL DEFAULT 0,
  Manufacturer       VARCHAR(255) NOT NULL DEFAULT '',
  featuredProduct    INT          NOT NULL DEFAULT 0,
  bigFeaturedProduct INT          NOT NULL DEFAULT 0,
  sortOrder          INT          NOT NULL DEFAULT 0,
  cost               DOUBLE       NOT NULL DEFAULT 0,
  PRIMARY KEY (id),
  KEY IX_Product_name (name)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE ProductXCategory (
  ProductID       INT NOT NULL,                  -- -> Product.id
  CategoryID      INT NOT NULL,                  -- -> Category.id
  status          INT NULL,                      -- only read by DP6:485 (no caller); never written
  inventorystatus INT NULL,                      -- idem
  PRIMARY KEY (ProductID, CategoryID),
  KEY IX_ProductXCategory_CategoryID (CategoryID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE ProductXProduct (
  id1 INT NOT NULL,                              -- product
  id2 INT NOT NULL,                              -- related product (one-way link)
  PRIMARY KEY (id1, id2),
  KEY IX_ProductXProduct_id2 (id2)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE ProductAttribute (
  id        INT          NOT NULL AUTO_INCREMENT,
  productid INT          NOT NULL,               -- -> Product.id
  type      INT          NOT NULL DEFAULT 1,     -- 1 select list, 2 text box, 3 swatch list, 4 description area
  name      VARCHAR(255) NOT NULL DEFAULT '',
  inventory INT          NOT NULL DEFAULT 0,     -- 1 = inventory-tracked (max 2 per product)
  sortorder INT          NOT NULL DEFAULT 0,
  PRIMARY KEY (id),
  KEY IX_ProductAttribute_productid (productid)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE ProductAttributeItem (
  id               INT          NOT NULL AUTO_INCREMENT,
  attributeID      INT          NOT NULL,        -- -> ProductAttribute.id
  name             VARCHAR(255) NOT NULL DEFAULT '',
  priceadjustment  DOUBLE       NOT NULL DEFAULT 0,
  weightadjustment DOUBLE       NOT NULL DEFAULT 0,
  selected         INT          NOT NULL DEFAULT 0,
  sortorder        INT          NOT NULL DEFAULT 0,
  PRIMARY KEY (id),
  KEY IX_ProductAttributeItem_attributeID (attributeID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE ProductAttributeInfo (
  attributeID INT      NOT NULL,                 -- -> ProductAttribute.id
  Info        LONGTEXT NULL,                     -- ProductAttributeInfo.GetXml(); NULL tolerated (DP6:426)
  PRIMARY KEY (attributeID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE InventoryQuantity (
  code VARCHAR(50)  NOT NULL,                    -- "<attrItemId>-<attrItemId>" or "<attrItemId>-0"
  sku  VARCHAR(255) NOT NULL DEFAULT ' ',
  qty  INT          NOT NULL DEFAULT 0,
  PRIMARY KEY (code)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE ProductFiles (
  fileID           VARCHAR(50)  NOT NULL,        -- Guid string (BVFiles.vb:13)
  productID        INT          NOT NULL,        -- -> Product.id
  availableMinutes INT          NOT NULL DEFAULT 0,
  maxdownloads     INT          NOT NULL DEFAULT 0,
  filename         VARCHAR(255) NOT NULL DEFAULT '',
  title            VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (fileID),
  KEY IX_ProductFiles_productID (productID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE DownloadKeys (
  downloadKey  VARCHAR(50) NOT NULL,             -- = orders.DownloadKey (Guid)
  fileID       VARCHAR(50) NOT NULL,             -- -> ProductFiles.fileID
  downloads    INT         NOT NULL DEFAULT 0,
  purchaseDate DATETIME    NOT NULL,
  PRIMARY KEY (downloadKey, fileID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE Discounts (
  id             INT          NOT NULL AUTO_INCREMENT,
  name           VARCHAR(255) NOT NULL DEFAULT '',
  startdate      DATETIME     NOT NULL,
  enddate        DATETIME     NOT NULL,
  applyto        INT          NOT NULL DEFAULT 1,  -- 1 product/category, 2 shipping, 3 order total
  type           INT          NOT NULL DEFAULT 1,  -- 1 percent, 2 dollars
  amount         DOUBLE       NOT NULL DEFAULT 0,
  qualifyqty     INT          NOT NULL DEFAULT 0,
  qualifytotal   DOUBLE       NOT NULL DEFAULT 0,
  requirescoupon INT          NOT NULL DEFAULT 0,  -- 1 = coupon required
  couponcode     VARCHAR(100) NOT NULL DEFAULT '',
  PRIMARY KEY (id),
  KEY IX_Discounts_applyto_dates (applyto, startdate, enddate),
  KEY IX_Discounts_couponcode (couponcode)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE discountproducts (
  discountID INT NOT NULL,                       -- -> Discounts.id
  productID  INT NOT NULL,                       -- -> Product.id
  PRIMARY KEY (discountID, productID),
  KEY IX_discountproducts_productID (productID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE discountcategories (
  discountID INT NOT NULL,                       -- -> Discounts.id
  categoryID INT NOT NULL,                       -- -> Category.id
  PRIMARY KEY (discountID, categoryID),
  KEY IX_discountcategories_categoryID (categoryID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

-- ---------------------------------------------------------------- content
CREATE TABLE CustomPages (
  id               INT          NOT NULL AUTO_INCREMENT,
  name             VARCHAR(255) NOT NULL DEFAULT '',
  content          LONGTEXT     NOT NULL,
  menuname         VARCHAR(255) NOT NULL DEFAULT '',
  ShowInTopMenu    INT          NOT NULL DEFAULT 0,
  ShowInBottomMenu INT          NOT NULL DEFAULT 0,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE policies (
  id          INT          NOT NULL AUTO_INCREMENT,
  name        VARCHAR(255) NOT NULL DEFAULT '',
  description LONGTEXT     NOT NULL,
  type        INT          NOT NULL,             -- 1 privacy,2 help,3 shipping,4 returns,5 welcome,6 my account,7 terms,8 contact
  sortorder   INT          NOT NULL DEFAULT 0,
  PRIMARY KEY (id),
  KEY IX_policies_type (type, sortorder)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE Affiliates (
  id              INT          NOT NULL AUTO_INCREMENT,
  name            VARCHAR(255) NOT NULL DEFAULT '',
  startcategoryid INT          NOT NULL DEFAULT -1, -- -> Category.id (affiliate.vb:12 default -1)
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

-- ---------------------------------------------------------------- geography / tax / shipping
CREATE TABLE Country (
  id       INT          NOT NULL AUTO_INCREMENT,
  name     VARCHAR(50)  NOT NULL DEFAULT '',     -- short code, e.g. 'US' (used as carrier country code)
  longname VARCHAR(255) NOT NULL DEFAULT '',     -- display name
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE Region (
  id           INT          NOT NULL AUTO_INCREMENT,
  name         VARCHAR(255) NOT NULL DEFAULT '',
  abbreviation VARCHAR(50)  NOT NULL DEFAULT '',
  taxrate      DOUBLE       NOT NULL DEFAULT 0,  -- percent, e.g. 7.25 (ShoppingCart.vb:340 divides by 100)
  countryid    INT          NOT NULL,            -- -> Country.id
  PRIMARY KEY (id),
  KEY IX_Region_countryid (countryid)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE ShipMethodType (
  id   INT          NOT NULL,
  name VARCHAR(100) NOT NULL DEFAULT '',
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE ShipMethod (
  id    INT          NOT NULL AUTO_INCREMENT,
  name  VARCHAR(255) NOT NULL DEFAULT '',
  type  INT          NOT NULL DEFAULT 1,         -- -> ShipMethodType.id
  price DOUBLE       NOT NULL DEFAULT 0,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE ShipMethod_Tables (
  ID       INT    NOT NULL AUTO_INCREMENT,
  methodID INT    NOT NULL,                      -- -> ShipMethod.id (type 100 methods)
  total    DOUBLE NOT NULL DEFAULT 0,            -- order-total threshold
  charge   DOUBLE NOT NULL DEFAULT 0,            -- read with IDataReader.GetDouble(0) (DP7:718)
  PRIMARY KEY (ID),
  KEY IX_ShipMethod_Tables_method (methodID, total)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE ShipMethodXRegion (
  ShipMethodID INT NOT NULL,                     -- -> ShipMethod.id
  RegionID     INT NOT NULL,                     -- -> Region.id  (restriction = method NOT offered)
  PRIMARY KEY (ShipMethodID, RegionID),
  KEY IX_ShipMethodXRegion_RegionID (RegionID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE ShipMethodXCountry (
  ShipMethodID INT NOT NULL,                     -- -> ShipMethod.id
  CountryID    INT NOT NULL,                     -- -> Country.id (restriction)
  PRIMARY KEY (ShipMethodID, CountryID),
  KEY IX_ShipMethodXCountry_CountryID (CountryID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

-- ---------------------------------------------------------------- payment
CREATE TABLE PaymentProcessor (
  id            INT          NOT NULL AUTO_INCREMENT,
  name          VARCHAR(255) NOT NULL DEFAULT '',
  username      VARCHAR(255) NOT NULL DEFAULT '',
  password      VARCHAR(255) NOT NULL DEFAULT '',
  testserver    VARCHAR(255) NOT NULL DEFAULT '',
  liveserver    VARCHAR(255) NOT NULL DEFAULT '',
  mode          INT          NOT NULL DEFAULT 0, -- 0 test, 1 live
  usernamelabel VARCHAR(255) NOT NULL DEFAULT '', -- not written by PaymentProcessor_Save, so needs a default
  passwordlabel VARCHAR(255) NOT NULL DEFAULT '',
  url           VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE PaymentMethod (
  id          INT          NOT NULL AUTO_INCREMENT,
  name        VARCHAR(255) NOT NULL DEFAULT '',
  processorid INT          NOT NULL DEFAULT 0,   -- -> PaymentProcessor.id
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE PaymentCards (
  id     INT          NOT NULL AUTO_INCREMENT,
  active INT          NOT NULL DEFAULT 1,
  name   VARCHAR(100) NOT NULL DEFAULT '',
  code   VARCHAR(10)  NOT NULL DEFAULT '',       -- stored in orders.CCCardType
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

-- ---------------------------------------------------------------- cart
CREATE TABLE cart (
  id        INT          NOT NULL AUTO_INCREMENT,
  userid    VARCHAR(100) NOT NULL,               -- cart id (Session cartID) - not UserAccount.ID
  productid INT          NOT NULL,               -- -> Product.id
  qty       INT          NOT NULL DEFAULT 1,
  PRIMARY KEY (id),
  KEY IX_cart_userid (userid)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE cartattribute (
  id               INT      NOT NULL AUTO_INCREMENT,
  ItemID           INT      NOT NULL,            -- -> cart.id
  AttributeID      INT      NOT NULL,            -- -> ProductAttribute.id
  SelectedValue    TEXT     NOT NULL,            -- item id, "inv<id>-<id>" or free text
  DisplayValue     TEXT     NOT NULL,
  PriceAdjustment  DOUBLE   NOT NULL DEFAULT 0,
  WeightAdjustment DOUBLE   NOT NULL DEFAULT 0,
  PRIMARY KEY (id),
  KEY IX_cartattribute_ItemID (ItemID, AttributeID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE CartData (
  cartID      VARCHAR(100) NOT NULL,             -- = cart.userid
  addressData LONGTEXT     NOT NULL,
  legacyData  LONGTEXT     NOT NULL,
  PRIMARY KEY (cartID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

-- ---------------------------------------------------------------- orders
CREATE TABLE OrderStatus (
  id   INT          NOT NULL,
  Name VARCHAR(100) NOT NULL DEFAULT '',
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE OrderItemStatus (
  id   INT          NOT NULL,
  name VARCHAR(100) NOT NULL DEFAULT '',
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE Orders (
  id                     INT          NOT NULL AUTO_INCREMENT,
  UserID                 VARCHAR(100) NOT NULL DEFAULT '',  -- UserAccount.ID, or cart id for anonymous
  UserName               VARCHAR(255) NOT NULL DEFAULT '',  -- e-mail or 'Anonymous User <cartid>'
  ShipFirstName          VARCHAR(255) NOT NULL DEFAULT '',
  ShipLastName           VARCHAR(255) NOT NULL DEFAULT '',
  ShipAddress1           VARCHAR(255) NOT NULL DEFAULT '',
  ShipAddress2           VARCHAR(255) NOT NULL DEFAULT '',
  ShipCity               VARCHAR(255) NOT NULL DEFAULT '',
  ShipState              VARCHAR(255) NOT NULL DEFAULT '',
  ShipZip                VARCHAR(50)  NOT NULL DEFAULT '',
  ShipCountry            VARCHAR(255) NOT NULL DEFAULT '',
  BillFirstName          VARCHAR(255) NOT NULL DEFAULT '',
  BillLastName           VARCHAR(255) NOT NULL DEFAULT '',
  BillAddress1           VARCHAR(255) NOT NULL DEFAULT '',
  BillAddress2           VARCHAR(255) NOT NULL DEFAULT '',
  BillCity               VARCHAR(255) NOT NULL DEFAULT '',
  BillState              VARCHAR(255) NOT NULL DEFAULT '',
  BillZip                VARCHAR(50)  NOT NULL DEFAULT '',
  BillCountry            VARCHAR(255) NOT NULL DEFAULT '',
  BillPhone              VARCHAR(100) NOT NULL DEFAULT '',
  ShipMethodID           INT          NOT NULL DEFAULT 0,   -- -> ShipMethod.id (snapshot)
  ShipMethodName         VARCHAR(255) NOT NULL DEFAULT '',
  ShipMethodType         INT          NOT NULL DEFAULT 0,   -- -> ShipMethodType.id
  ShipMethodPrice        DOUBLE       NOT NULL DEFAULT 0,
  SubTotal               DOUBLE       NOT NULL DEFAULT 0,
  TaxTotal               DOUBLE       NOT NULL DEFAULT 0,
  ShippingTotal          DOUBLE       NOT NULL DEFAULT 0,
  OrderDiscountsTotal    DOUBLE       NOT NULL DEFAULT 0,
  ShippingDiscountsTotal DOUBLE       NOT NULL DEFAULT 0,
  HandlingTotal          DOUBLE       NOT NULL DEFAULT 0,
  GrandTotal             DOUBLE       NOT NULL DEFAULT 0,   -- part of the card-number DES key: keep DOUBLE
  PaymentMethodID        INT          NOT NULL DEFAULT 0,   -- 1 credit card, 2 PayPal, 3 telephone
  PaymentMethodName      VARCHAR(255) NOT NULL DEFAULT '',  -- "<name>[,<CVV>]" (Order.vb:628)
  TimeOfOrder            DATETIME     NOT NULL,
  Status                 INT          NOT NULL DEFAULT 1,   -- -> OrderStatus.id (INNER JOIN in Order_Load)
  CCNameOnCard           VARCHAR(255) NOT NULL DEFAULT '',
  CCCardNumber           VARCHAR(255) NOT NULL DEFAULT '',  -- DES-encrypted text
  CCExpMonth             INT          NOT NULL DEFAULT 0,
  CCExpYear              INT          NOT NULL DEFAULT 0,
  CCCardType             VARCHAR(10)  NOT NULL DEFAULT '',  -- PaymentCards.code
  CouponCode             VARCHAR(100) NOT NULL DEFAULT '',
  PaymentRefNum          VARCHAR(255) NOT NULL DEFAULT '',
  PaymentStatus          INT          NOT NULL DEFAULT 10,  -- 10 none, 20 authorized/unpaid, 30 charged/paid, 99 error
  PaymentOrderNumber     VARCHAR(255) NOT NULL DEFAULT '',
  AffiliateID            INT          NOT NULL DEFAULT 0,   -- -> Affiliates.id (0 = none)
  DownloadKey            VARCHAR(50)  NOT NULL DEFAULT '',  -- = DownloadKeys.downloadKey
  PRIMARY KEY (id),
  KEY IX_Orders_UserID (UserID),
  KEY IX_Orders_TimeOfOrder (TimeOfOrder),
  KEY IX_Orders_Affiliate (AffiliateID, TimeOfOrder),
  KEY IX_Orders_CouponCode (CouponCode),
  KEY IX_Orders_DownloadKey (DownloadKey)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;

CREATE TABLE OrderItems (
  id             INT          NOT NULL AUTO_INCREMENT,
  orderid        INT          NOT NULL,          -- -> Orders.id
  productid      INT          NOT NULL,          -- -> Product.id (snapshot, product may be deleted)
  SKU            VARCHAR(255) NOT NULL DEFAULT '',
  name           VARCHAR(255) NOT NULL DEFAULT '',
  price          DOUBLE       NOT NULL DEFAULT 0,
  qty            INT          NOT NULL DEFAULT 0,
  subtotal       DOUBLE       NOT NULL DEFAULT 0,
  attributes     TEXT         NOT NULL,          -- display text with <br>
  status         INT          NOT NULL DEFAULT 1, -- -> OrderItemStatus.id (INNER JOIN in Order_GetItems)
  trackingnumber VARCHAR(255) NOT NULL DEFAULT '',
  discounts      VARCHAR(255) NOT NULL DEFAULT '',
  trackwith      INT          NOT NULL DEFAULT 0, -- 0 none,1 postal,2 UPS,3 FedEx
  PRIMARY KEY (id),
  KEY IX_OrderItems_orderid (orderid),
  KEY IX_OrderItems_productid (productid)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;


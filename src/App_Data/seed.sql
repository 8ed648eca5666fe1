-- GarbeTor seed: the rows the code cannot run without (loaded after schema.sql by scripts/start.sh).
SET SESSION sql_mode = 'MSSQL';
SET NAMES utf8mb4;

-- Order status: Order_Save inserts Status=1 (DP4:149); GenerateStatus sets 2 when no item
-- has a status other than 2, else 1 (Order.vb:866-873). Order_Load INNER JOINs OrderStatus.
-- Names are not in the code; these are suggestions.
INSERT INTO OrderStatus (id, Name) VALUES
  (1, 'In Process'),
  (2, 'Complete');

-- Order item status: OrderItem.Save always writes 1 (PaymentObjects.vb:633); 2 = closed/shipped
-- (Order_GetStatusCount counts status <> 2, DP3:550). Order_GetItems INNER JOINs this table.
-- Names are suggestions; extra codes are allowed but count as "open".
INSERT INTO OrderItemStatus (id, name) VALUES
  (1, 'Pending'),
  (2, 'Shipped');

-- Payment processors: ids switched on in PaymentTerminal.vb:345-437; rows 5,6,7,32 are loaded
-- by fixed id (PaymentTerminal.vb:534,751,1018,1136) and must exist. LinkPoint and Authorize.Net post to
-- testserver/liveserver as given: both point at the local service stand-in (stubs/Services).
INSERT INTO PaymentProcessor (id, name, username, password, testserver, liveserver, mode, usernamelabel, passwordlabel, url) VALUES
  (2,  'PayPal',         '', '', '', '', 0, 'Username', 'Password', ''),
  (4,  'Manual',         '', '', '', '', 0, 'Username', 'Password', ''),
  (5,  'Linkpoint',      '', '', 'http://127.0.0.1:8081/linkpoint', 'http://127.0.0.1:8081/linkpoint', 0, 'Store Name', 'Password', ''),
  (6,  'Authorize.Net',  '', '', 'http://127.0.0.1:8081/authorizenet', 'http://127.0.0.1:8081/authorizenet', 0, 'Login ID', 'Transaction Key', ''),
  (7,  'Rich Payments',  '', '', '', '', 0, 'Username', 'Password', ''),
  (32, 'Concord EFSNet', '', '', '', '', 0, 'Store ID', 'Store Key', '');
ALTER TABLE PaymentProcessor AUTO_INCREMENT = 100;

-- Payment methods: id 1 is read/updated by configuration_payment_methods.aspx.vb:172,212 and
-- used by PaymentTerminal("1") at checkout (checkout_receipt.aspx.vb:98); 2/3 are the
-- PaymentMethodID values the cart writes (checkout_payment.aspx.vb:554-558, ShoppingCart.vb:893-901).
INSERT INTO PaymentMethod (id, name, processorid) VALUES
  (1, 'Credit Card', 4),
  (2, 'PayPal',      2),
  (3, 'Telephone',   4);
ALTER TABLE PaymentMethod AUTO_INCREMENT = 100;

-- Payment cards: codes decoded in Order.vb:711-724 and checkout_confirm.aspx.vb:79-95.
INSERT INTO PaymentCards (id, active, name, code) VALUES
  (1, 1, 'VISA',             'V'),
  (2, 1, 'MasterCard',       'M'),
  (3, 1, 'American Express', 'A'),
  (4, 1, 'Discover',         'D'),
  (5, 0, 'JCB',              'J'),
  (6, 0, 'Diner''s Club',    'C');

-- Ship method types: ShippingTerminal.vb:391-563 (Calculate) and 590-634 (ValidateType).
INSERT INTO ShipMethodType (id, name) VALUES
  (1,   'Flat Rate'),
  (2,   'Per Item'),
  (3,   'USPS Express Mail'),
  (4,   'USPS Priority Mail'),
  (5,   'USPS Parcel Post'),
  (6,   'USPS International'),
  (7,   'UPS Next Day Air'),              -- service code 01
  (8,   'UPS 2nd Day Air'),               -- 02
  (9,   'UPS Ground'),                    -- 03
  (10,  'UPS Worldwide Express'),         -- 07
  (11,  'UPS Worldwide Expedited'),       -- 08
  (12,  'UPS Standard'),                  -- 11
  (13,  'UPS 3 Day Select'),              -- 12
  (14,  'UPS Next Day Air Saver'),        -- 13
  (15,  'UPS Next Day Air Early A.M.'),   -- 14
  (16,  'UPS Worldwide Express Plus'),    -- 54
  (17,  'UPS 2nd Day Air A.M.'),          -- 59
  (18,  'UPS Saver'),                     -- 65
  (100, 'Order Total Range (rate table)');

-- Ship methods: one is seeded so that checkout offers shipping from the start.
INSERT INTO ShipMethod (id, name, type, price) VALUES
  (1, 'Standard Shipping', 1, 5.00);
ALTER TABLE ShipMethod AUTO_INCREMENT = 100;

-- Countries: id 1 must be the United States (checkout defaults SetCountry("1"),
-- checkout_shipping.aspx.vb:105; state required when CountryID = 1, ShoppingCart.vb:1235;
-- New Country(1) in configuration_shipping_UPS_Register.aspx.vb:125; ShipFrom country code 1/'US').
INSERT INTO Country (id, name, longname) VALUES
  (1, 'US', 'United States'),
  (2, 'CA', 'Canada'),
  (3, 'GB', 'United Kingdom'),
  (4, 'AU', 'Australia'),
  (5, 'DE', 'Germany'),
  (6, 'FR', 'France'),
  (7, 'MX', 'Mexico'),
  (8, 'JP', 'Japan');
ALTER TABLE Country AUTO_INCREMENT = 100;

INSERT INTO Region (name, abbreviation, taxrate, countryid) VALUES
  ('Alabama','AL',0,1),('Alaska','AK',0,1),('Arizona','AZ',0,1),('Arkansas','AR',0,1),
  ('California','CA',0,1),('Colorado','CO',0,1),('Connecticut','CT',0,1),('Delaware','DE',0,1),
  ('District of Columbia','DC',0,1),('Florida','FL',0,1),('Georgia','GA',0,1),('Hawaii','HI',0,1),
  ('Idaho','ID',0,1),('Illinois','IL',0,1),('Indiana','IN',0,1),('Iowa','IA',0,1),
  ('Kansas','KS',0,1),('Kentucky','KY',0,1),('Louisiana','LA',0,1),('Maine','ME',0,1),
  ('Maryland','MD',0,1),('Massachusetts','MA',0,1),('Michigan','MI',0,1),('Minnesota','MN',0,1),
  ('Mississippi','MS',0,1),('Missouri','MO',0,1),('Montana','MT',0,1),('Nebraska','NE',0,1),
  ('Nevada','NV',0,1),('New Hampshire','NH',0,1),('New Jersey','NJ',0,1),('New Mexico','NM',0,1),
  ('New York','NY',0,1),('North Carolina','NC',0,1),('North Dakota','ND',0,1),('Ohio','OH',0,1),
  ('Oklahoma','OK',0,1),('Oregon','OR',0,1),('Pennsylvania','PA',0,1),('Rhode Island','RI',0,1),
  ('South Carolina','SC',0,1),('South Dakota','SD',0,1),('Tennessee','TN',0,1),('Texas','TX',0,1),
  ('Utah','UT',0,1),('Vermont','VT',0,1),('Virginia','VA',0,1),('Washington','WA',0,1),
  ('West Virginia','WV',0,1),('Wisconsin','WI',0,1),('Wyoming','WY',0,1);

-- Policies: the admin editors for types 5, 6 and 7 only edit the first existing row and
-- redirect away when none exists (configuration_welcome.aspx.vb:50-57, myaccount.2.aspx.vb:36-44,
-- configuration_terms.aspx.vb:41-49); there is no "add" for these types.
INSERT INTO policies (name, description, type, sortorder) VALUES
  ('Privacy Policy',       'Your privacy policy goes here.', 1, 1),
  ('Help',                 'Help text goes here.',           2, 1),
  ('Welcome',              'Welcome to our store.',          5, 1),
  ('My Account',           'Manage your account here.',      6, 1),
  ('Terms and Conditions', 'Terms and conditions go here.',  7, 1);

-- Security: permission (task) ids used with numeric literals in CheckThisPage and offered by
-- Users_Groups_Edit.aspx.vb:123-146 / 204-267: 1, 1000, 2000, 3000, 4000, 5000, 6000.
INSERT INTO Security_Groups (ID, Name, PricingMode, Amount) VALUES (1, 'Administrators', 0, 0);
ALTER TABLE Security_Groups AUTO_INCREMENT = 100;
INSERT INTO Security_GroupPermissions (GroupID, PermissionID) VALUES
  (1,1),(1,1000),(1,2000),(1,3000),(1,4000),(1,5000),(1,6000);

-- Initial administrator: log in as admin@example.com / admin. Password = MD5Encryptor.Encode(plain, ID)
-- (BVUsers.vb:49, compared at BVUsers.vb:87-90); the stand-in in stubs/ gives lower-case hex MD5 of plain & ID.
INSERT INTO UserAccount (ID, UserName, Password, FirstName, LastName) VALUES
  ('00000000-0000-0000-0000-000000000001', 'admin@example.com', '93e786c570db6fec5354936deb868b41', 'Store', 'Administrator');
INSERT INTO Security_GroupUsers (GroupID, UserID) VALUES (1, '00000000-0000-0000-0000-000000000001');
-- No AddressBook row: BVUsers.GetAddressBook creates one on first use (BVUsers.vb:162-170); an
-- empty addressData would make BV2Addresses.ReadXml throw (DataProvider.vb:48).

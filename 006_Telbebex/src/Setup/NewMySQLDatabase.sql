-- Warehouse Pro new MySQL database: a String.Format template, split on semicolons and run statement by statement
CREATE DATABASE `{0}` CHARACTER SET {22};
USE `{0}`;
CREATE TABLE configuration (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, UserID INT DEFAULT 0,
  `Key` VARCHAR(255) DEFAULT '', `Value` TEXT) ENGINE={10};
CREATE TABLE users (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(255) DEFAULT '',
  Name VARCHAR(255) DEFAULT '', Name2 VARCHAR(255) DEFAULT '', Password VARCHAR(255) DEFAULT '',
  UserLevel INT DEFAULT 0, CardNumber VARCHAR(255) DEFAULT '', GroupID INT DEFAULT 0,
  IsVeryUsed INT DEFAULT 0, Deleted INT DEFAULT 0) ENGINE={10};
CREATE TABLE usersgroups (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(255) DEFAULT '',
  Name VARCHAR(255) DEFAULT '') ENGINE={10};
CREATE TABLE objects (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(255) DEFAULT '',
  Name VARCHAR(255) DEFAULT '', Name2 VARCHAR(255) DEFAULT '', PriceGroup INT DEFAULT 0,
  GroupID INT DEFAULT 0, IsVeryUsed INT DEFAULT 0, Deleted INT DEFAULT 0) ENGINE={10};
CREATE TABLE objectsgroups (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(255) DEFAULT '',
  Name VARCHAR(255) DEFAULT '') ENGINE={10};
CREATE TABLE partners (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(255) DEFAULT '',
  Company VARCHAR(255) DEFAULT '', Company2 VARCHAR(255) DEFAULT '', MOL VARCHAR(255) DEFAULT '',
  MOL2 VARCHAR(255) DEFAULT '', City VARCHAR(255) DEFAULT '', City2 VARCHAR(255) DEFAULT '',
  Address VARCHAR(255) DEFAULT '', Address2 VARCHAR(255) DEFAULT '', Phone VARCHAR(255) DEFAULT '',
  Phone2 VARCHAR(255) DEFAULT '', Fax VARCHAR(255) DEFAULT '', eMail VARCHAR(255) DEFAULT '',
  TaxNo VARCHAR(255) DEFAULT '', Bulstat VARCHAR(255) DEFAULT '', BankName VARCHAR(255) DEFAULT '',
  BankCode VARCHAR(255) DEFAULT '', BankAcct VARCHAR(255) DEFAULT '', BankVATName VARCHAR(255) DEFAULT '',
  BankVATCode VARCHAR(255) DEFAULT '', BankVATAcct VARCHAR(255) DEFAULT '',
  CardNumber VARCHAR(255) DEFAULT '', Note1 VARCHAR(255) DEFAULT '', Note2 VARCHAR(255) DEFAULT '',
  PriceGroup INT DEFAULT 0, Discount DOUBLE DEFAULT 0, PaymentDays INT DEFAULT 0, Type SMALLINT DEFAULT 0,
  IsVeryUsed SMALLINT DEFAULT 0, GroupID INT DEFAULT 0, UserID INT DEFAULT 0, UserRealTime DATETIME,
  Deleted INT DEFAULT 0) ENGINE={10};
CREATE TABLE partnersgroups (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(255) DEFAULT '',
  Name VARCHAR(255) DEFAULT '') ENGINE={10};
CREATE TABLE goods (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(255) DEFAULT '',
  Name VARCHAR(255) DEFAULT '', Name2 VARCHAR(255) DEFAULT '', Measure1 VARCHAR(255) DEFAULT '',
  Measure2 VARCHAR(255) DEFAULT '', Ratio DOUBLE DEFAULT 0, BarCode1 VARCHAR(255) DEFAULT '',
  BarCode2 VARCHAR(255) DEFAULT '', BarCode3 VARCHAR(255) DEFAULT '', Catalog1 VARCHAR(255) DEFAULT '',
  Catalog2 VARCHAR(255) DEFAULT '', Catalog3 VARCHAR(255) DEFAULT '', Description VARCHAR(255) DEFAULT '',
  PriceIn DOUBLE DEFAULT 0, PriceOut1 DOUBLE DEFAULT 0, PriceOut2 DOUBLE DEFAULT 0,
  PriceOut3 DOUBLE DEFAULT 0, PriceOut4 DOUBLE DEFAULT 0, PriceOut5 DOUBLE DEFAULT 0,
  PriceOut6 DOUBLE DEFAULT 0, PriceOut7 DOUBLE DEFAULT 0, PriceOut8 DOUBLE DEFAULT 0,
  PriceOut9 DOUBLE DEFAULT 0, PriceOut10 DOUBLE DEFAULT 0, MinQtty DOUBLE DEFAULT 0,
  NormalQtty DOUBLE DEFAULT 0, TaxGroup INT DEFAULT 0, GroupID INT DEFAULT 0, Type INT DEFAULT 0,
  IsRecipe INT DEFAULT 0, IsVeryUsed INT DEFAULT 0, Deleted INT DEFAULT 0) ENGINE={10};
CREATE TABLE goodsgroups (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(255) DEFAULT '',
  Name VARCHAR(255) DEFAULT '') ENGINE={10};
CREATE TABLE goodsaliases (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, GoodID INT DEFAULT 0,
  Alias VARCHAR(255) DEFAULT '') ENGINE={10};
CREATE TABLE lots (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Lot VARCHAR(255) DEFAULT '',
  SerialNo VARCHAR(255) DEFAULT '', EndDate DATETIME, ProductionDate DATETIME,
  Location VARCHAR(255) DEFAULT '', LotOrder INT DEFAULT 0) ENGINE={10};
CREATE TABLE store (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, ObjectID INT DEFAULT 0, GoodID INT DEFAULT 0,
  LotID INT DEFAULT 0, Qtty DOUBLE DEFAULT 0) ENGINE={10};
CREATE TABLE operations (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, OperType INT DEFAULT 0,
  Acct INT DEFAULT 0, GoodID INT DEFAULT 0, PartnerID INT DEFAULT 0, ObjectID INT DEFAULT 0,
  OperatorID INT DEFAULT 0, Qtty DOUBLE DEFAULT 0, Sign INT DEFAULT 0, PriceIn DOUBLE DEFAULT 0,
  PriceOut DOUBLE DEFAULT 0, VatIn DOUBLE DEFAULT 0, VatOut DOUBLE DEFAULT 0, Discount DOUBLE DEFAULT 0,
  CurrencyID INT DEFAULT 0, CurrencyRate DOUBLE DEFAULT 0, LotID INT DEFAULT 0, Lot VARCHAR(255) DEFAULT '',
  Note VARCHAR(255) DEFAULT '', SrcDocID INT DEFAULT 0, Date DATETIME, UserRealTime DATETIME) ENGINE={10};
CREATE TABLE payments (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, OperType INT DEFAULT 0, Acct INT DEFAULT 0,
  PartnerID INT DEFAULT 0, ObjectID INT DEFAULT 0, UserID INT DEFAULT 0, Qtty DOUBLE DEFAULT 0,
  Mode INT DEFAULT 0, Sign INT DEFAULT 0, Type INT DEFAULT 0, TransactionNumber VARCHAR(255) DEFAULT '',
  Date DATETIME, EndDate DATETIME, UserRealTime DATETIME) ENGINE={10};
CREATE TABLE paymenttypes (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(255) DEFAULT '',
  PaymentMethod INT DEFAULT 0) ENGINE={10};
CREATE TABLE vatgroups (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(255) DEFAULT '',
  Name VARCHAR(255) DEFAULT '', VATValue DOUBLE DEFAULT 0) ENGINE={10};
CREATE TABLE currencies (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Currency VARCHAR(255) DEFAULT '',
  Description VARCHAR(255) DEFAULT '', ExchangeRate DOUBLE DEFAULT 0, Deleted INT DEFAULT 0) ENGINE={10};
CREATE TABLE currencieshistory (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, CurrencyID INT DEFAULT 0,
  ExchangeRate DOUBLE DEFAULT 0, Date DATETIME, UserID INT DEFAULT 0) ENGINE={10};
CREATE TABLE operationtype (ID INT NOT NULL PRIMARY KEY, BG VARCHAR(255) DEFAULT '',
  EN VARCHAR(255) DEFAULT '', RU VARCHAR(255) DEFAULT '') ENGINE={10};
CREATE TABLE registration (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(255) DEFAULT '',
  Company VARCHAR(255) DEFAULT '', MOL VARCHAR(255) DEFAULT '', City VARCHAR(255) DEFAULT '',
  Address VARCHAR(255) DEFAULT '', Phone VARCHAR(255) DEFAULT '', Fax VARCHAR(255) DEFAULT '',
  eMail VARCHAR(255) DEFAULT '', TaxNo VARCHAR(255) DEFAULT '', Bulstat VARCHAR(255) DEFAULT '',
  BankName VARCHAR(255) DEFAULT '', BankCode VARCHAR(255) DEFAULT '', BankAcct VARCHAR(255) DEFAULT '',
  BankVATAcct VARCHAR(255) DEFAULT '', Note1 VARCHAR(255) DEFAULT '', Note2 VARCHAR(255) DEFAULT '',
  IsDefault INT DEFAULT 0, UserID INT DEFAULT 0, UserRealTime DATETIME, Deleted INT DEFAULT 0) ENGINE={10};
CREATE TABLE documents (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Acct INT DEFAULT 0,
  OperType INT DEFAULT 0, InvoiceNumber VARCHAR(255) DEFAULT '', InvoiceDate DATETIME,
  DocumentType INT DEFAULT 0, ExternalInvoiceNumber VARCHAR(255) DEFAULT '', ExternalInvoiceDate DATETIME,
  PaymentType INT DEFAULT 0, Recipient VARCHAR(255) DEFAULT '', EGN VARCHAR(255) DEFAULT '',
  Provider VARCHAR(255) DEFAULT '', TaxDate DATETIME, Reason VARCHAR(255) DEFAULT '',
  Description VARCHAR(255) DEFAULT '', Place VARCHAR(255) DEFAULT '') ENGINE={10};
CREATE TABLE `system` (ID INT NOT NULL PRIMARY KEY) ENGINE={10};
CREATE TABLE ecrreceipts (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, OperType INT DEFAULT 0,
  Acct INT DEFAULT 0, ReceiptID VARCHAR(255) DEFAULT '', ReceiptDate DATETIME, ReceiptType INT DEFAULT 0,
  ECRID VARCHAR(255) DEFAULT '', Description VARCHAR(255) DEFAULT '', Total DOUBLE DEFAULT 0,
  UserID INT DEFAULT 0, UserRealTime DATETIME) ENGINE={10};
CREATE TABLE internallog (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Message TEXT) ENGINE={10};
CREATE TABLE applicationlog (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, UserID INT DEFAULT 0,
  MessageDate DATETIME, Message TEXT, MessageSource VARCHAR(255) DEFAULT '') ENGINE={10};
CREATE TABLE invoicekzgoodsinfo (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, GoodID INT DEFAULT 0,
  Name VARCHAR(255) DEFAULT '', Category VARCHAR(255) DEFAULT '', ContainerCapacity DOUBLE DEFAULT 0,
  TnvedCode VARCHAR(255) DEFAULT '', KpvedCode VARCHAR(255) DEFAULT '', Gtin VARCHAR(255) DEFAULT '',
  MeasureUnitCode VARCHAR(255) DEFAULT '', ExciseRate DOUBLE DEFAULT 0, PinCode VARCHAR(255) DEFAULT '',
  TruOriginCode INT DEFAULT 0, TnvedName VARCHAR(255) DEFAULT '', SpiritPercent DOUBLE DEFAULT 0,
  ProductType VARCHAR(255) DEFAULT '', ContainerCountInPack DOUBLE DEFAULT 0, QuantityInPack DOUBLE DEFAULT 0,
  IsDefault INT DEFAULT 0, IsIgnored INT DEFAULT 0, IsDeleted INT DEFAULT 0,
  Datamatrix VARCHAR(255) DEFAULT '', IsVS INT DEFAULT 0) ENGINE={10};
CREATE TABLE invoicekzbalanceinfo (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, BalanceID INT DEFAULT 0,
  GoodID INT DEFAULT 0, Category VARCHAR(255) DEFAULT '', ContainerCapacity DOUBLE DEFAULT 0,
  ExciseRate DOUBLE DEFAULT 0, TruOriginCode INT DEFAULT 0, ProductType VARCHAR(255) DEFAULT '',
  ContainerCountInPack DOUBLE DEFAULT 0, QuantityInPack DOUBLE DEFAULT 0, Tin VARCHAR(255) DEFAULT '',
  Datamatrix VARCHAR(255) DEFAULT '') ENGINE={10};
CREATE TABLE invoicekzdeclarationsinfo (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, GoodID INT DEFAULT 0,
  DeclarationNumberForSnt VARCHAR(255) DEFAULT '', ProductNumberInDeclaration VARCHAR(255) DEFAULT '',
  Qtty DOUBLE DEFAULT 0) ENGINE={10};
CREATE TABLE invoicekzoperationsinfo (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, AcctID INT DEFAULT 0,
  SrcAcctID INT DEFAULT 0, OperType INT DEFAULT 0, Date DATETIME) ENGINE={10};
CREATE TABLE invoicekzmeasureunits (Code VARCHAR(255) DEFAULT '', NameRu VARCHAR(255) DEFAULT '') ENGINE={10};
CREATE TABLE invoicekzdocumentsinfo (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, OperType INT DEFAULT 0,
  WhNumber INT DEFAULT 0, DocumentID VARCHAR(255) DEFAULT '', RegistrationNumber VARCHAR(255) DEFAULT '',
  Number VARCHAR(255) DEFAULT '', IsFixed INT DEFAULT 0, IsCorrective INT DEFAULT 0, IsOnPaper INT DEFAULT 0,
  IsDeclaration INT DEFAULT 0, IsDeleted INT DEFAULT 0, Date DATETIME, Tin VARCHAR(255) DEFAULT '',
  IsOnSnt INT DEFAULT 0) ENGINE={10};
CREATE INDEX ix_operations ON operations (OperType, Acct);
CREATE INDEX ix_payments ON payments (OperType, Acct);
CREATE INDEX ix_store ON store (GoodID, ObjectID);
INSERT INTO usersgroups (Code, Name) VALUES ('-1', '{9}');
INSERT INTO objectsgroups (Code, Name) VALUES ('-1', '{9}');
INSERT INTO partnersgroups (Code, Name) VALUES ('-1', '{9}');
INSERT INTO goodsgroups (Code, Name) VALUES ('-1', '{9}');
INSERT INTO users (Name, Name2, UserLevel, GroupID) VALUES ('{8}', '{8}', 3, 1);
INSERT INTO objects (Name, Name2, GroupID) VALUES ('{5}', '{5}', 1);
INSERT INTO partners (Company, Company2, GroupID, UserID, UserRealTime) VALUES ('{6}', '{6}', 1, 1, NOW());
INSERT INTO registration (Company, IsDefault, UserID, UserRealTime) VALUES ('{7}', -1, 1, NOW());
INSERT INTO goods (Name, Name2, Measure1, TaxGroup, GroupID) VALUES ('{3}', '{3}', '{4}', 1, 1);
INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('1', '{11}', '{12}');
INSERT INTO currencies (Currency, Description, ExchangeRate) VALUES ('{1}', '{2}', 1);
INSERT INTO lots (Lot) VALUES ('');
INSERT INTO `system` (ID) VALUES (1);
INSERT INTO paymenttypes (Name, PaymentMethod) VALUES ('{13}', 0), ('{14}', 1), ('{15}', 2), ('{16}', 3), ('{17}', 4), ('{18}', 5), ('{19}', 6), ('{20}', 7), ('{21}', 8);
INSERT INTO operationtype (ID, BG, EN, RU) VALUES
  (1, 'Доставка', 'Delivery', 'Поставка'),
  (2, 'Продажба', 'Sale', 'Продажа'),
  (3, 'Брак', 'Write-off', 'Списание'),
  (4, 'Отпадък', 'Waste', 'Отходы'),
  (5, 'Преоценка', 'Revaluation', 'Переоценка'),
  (6, 'Трансфер', 'Transfer', 'Перемещение'),
  (7, 'Трансфер изпращане', 'Transfer out', 'Перемещение отправка'),
  (8, 'Връщане на доставка', 'Delivery return', 'Возврат поставщику'),
  (9, 'Производство', 'Production', 'Производство'),
  (10, 'Производство 2', 'Production 2', 'Производство 2'),
  (11, 'Доставка на консигнация', 'Consignment delivery', 'Поставка на консигнацию'),
  (12, 'Поръчка', 'Order', 'Заказ'),
  (13, 'Оферта', 'Offer', 'Предложение'),
  (14, 'Фактура', 'Invoice', 'Счёт-фактура'),
  (15, 'Връщане на консигнация', 'Consignment delivery return', 'Возврат консигнации'),
  (16, 'Производство от склад', 'Production from stock', 'Производство со склада'),
  (17, 'Отчет на консигнация', 'Consignment report', 'Отчёт по консигнации'),
  (18, 'Производство от консигнация', 'Consignment production', 'Производство с консигнации'),
  (19, 'Поръчка от клиент', 'Client order', 'Заказ клиента'),
  (20, 'Производство от консигнация 2', 'Consignment production 2', 'Производство с консигнации 2'),
  (21, 'Сложно производство', 'Complex production', 'Сложное производство'),
  (22, 'Сложно производство от консигнация', 'Complex consignment production', 'Сложное производство с консигнации'),
  (23, 'Даване на консигнация', 'Consignment giving', 'Передача на консигнацию'),
  (24, 'Връщане от консигнация', 'Consignment return', 'Возврат с консигнации'),
  (25, 'Авансово плащане', 'Advance payment', 'Авансовый платёж'),
  (26, 'Получено дебитно известие', 'Received debit note', 'Полученное дебетовое извещение'),
  (27, 'Получено кредитно известие', 'Received credit note', 'Полученное кредитовое извещение'),
  (28, 'Дебитно известие', 'Debit note', 'Дебетовое извещение'),
  (29, 'Кредитно известие', 'Credit note', 'Кредитовое извещение'),
  (34, 'Връщане', 'Return', 'Возврат');

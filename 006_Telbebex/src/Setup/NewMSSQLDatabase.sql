CREATE DATABASE [{0}] COLLATE {21};
-- Warehouse Pro new MS SQL Server database: a String.Format template, split on semicolons and run statement by statement
USE [{0}];
CREATE TABLE configuration ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, UserID INT DEFAULT 0,
  [Key] NVARCHAR(255) DEFAULT '', [Value] TEXT);
CREATE TABLE users ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Code NVARCHAR(255) DEFAULT '',
  Name NVARCHAR(255) DEFAULT '', Name2 NVARCHAR(255) DEFAULT '', Password NVARCHAR(255) DEFAULT '',
  UserLevel INT DEFAULT 0, CardNumber NVARCHAR(255) DEFAULT '', GroupID INT DEFAULT 0,
  IsVeryUsed INT DEFAULT 0, Deleted INT DEFAULT 0);
CREATE TABLE usersgroups ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Code NVARCHAR(255) DEFAULT '',
  Name NVARCHAR(255) DEFAULT '');
CREATE TABLE objects ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Code NVARCHAR(255) DEFAULT '',
  Name NVARCHAR(255) DEFAULT '', Name2 NVARCHAR(255) DEFAULT '', PriceGroup INT DEFAULT 0,
  GroupID INT DEFAULT 0, IsVeryUsed INT DEFAULT 0, Deleted INT DEFAULT 0);
CREATE TABLE objectsgroups ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Code NVARCHAR(255) DEFAULT '',
  Name NVARCHAR(255) DEFAULT '');
CREATE TABLE partners ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Code NVARCHAR(255) DEFAULT '',
  Company NVARCHAR(255) DEFAULT '', Company2 NVARCHAR(255) DEFAULT '', MOL NVARCHAR(255) DEFAULT '',
  MOL2 NVARCHAR(255) DEFAULT '', City NVARCHAR(255) DEFAULT '', City2 NVARCHAR(255) DEFAULT '',
  Address NVARCHAR(255) DEFAULT '', Address2 NVARCHAR(255) DEFAULT '', Phone NVARCHAR(255) DEFAULT '',
  Phone2 NVARCHAR(255) DEFAULT '', Fax NVARCHAR(255) DEFAULT '', eMail NVARCHAR(255) DEFAULT '',
  TaxNo NVARCHAR(255) DEFAULT '', Bulstat NVARCHAR(255) DEFAULT '', BankName NVARCHAR(255) DEFAULT '',
  BankCode NVARCHAR(255) DEFAULT '', BankAcct NVARCHAR(255) DEFAULT '', BankVATName NVARCHAR(255) DEFAULT '',
  BankVATCode NVARCHAR(255) DEFAULT '', BankVATAcct NVARCHAR(255) DEFAULT '',
  CardNumber NVARCHAR(255) DEFAULT '', Note1 NVARCHAR(255) DEFAULT '', Note2 NVARCHAR(255) DEFAULT '',
  PriceGroup INT DEFAULT 0, Discount FLOAT(53) DEFAULT 0, PaymentDays INT DEFAULT 0, Type SMALLINT DEFAULT 0,
  IsVeryUsed SMALLINT DEFAULT 0, GroupID INT DEFAULT 0, UserID INT DEFAULT 0, UserRealTime DATETIME,
  Deleted INT DEFAULT 0);
CREATE TABLE partnersgroups ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Code NVARCHAR(255) DEFAULT '',
  Name NVARCHAR(255) DEFAULT '');
CREATE TABLE goods ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Code NVARCHAR(255) DEFAULT '',
  Name NVARCHAR(255) DEFAULT '', Name2 NVARCHAR(255) DEFAULT '', Measure1 NVARCHAR(255) DEFAULT '',
  Measure2 NVARCHAR(255) DEFAULT '', Ratio FLOAT(53) DEFAULT 0, BarCode1 NVARCHAR(255) DEFAULT '',
  BarCode2 NVARCHAR(255) DEFAULT '', BarCode3 NVARCHAR(255) DEFAULT '', Catalog1 NVARCHAR(255) DEFAULT '',
  Catalog2 NVARCHAR(255) DEFAULT '', Catalog3 NVARCHAR(255) DEFAULT '', Description NVARCHAR(255) DEFAULT '',
  PriceIn FLOAT(53) DEFAULT 0, PriceOut1 FLOAT(53) DEFAULT 0, PriceOut2 FLOAT(53) DEFAULT 0,
  PriceOut3 FLOAT(53) DEFAULT 0, PriceOut4 FLOAT(53) DEFAULT 0, PriceOut5 FLOAT(53) DEFAULT 0,
  PriceOut6 FLOAT(53) DEFAULT 0, PriceOut7 FLOAT(53) DEFAULT 0, PriceOut8 FLOAT(53) DEFAULT 0,
  PriceOut9 FLOAT(53) DEFAULT 0, PriceOut10 FLOAT(53) DEFAULT 0, MinQtty FLOAT(53) DEFAULT 0,
  NormalQtty FLOAT(53) DEFAULT 0, TaxGroup INT DEFAULT 0, GroupID INT DEFAULT 0, Type INT DEFAULT 0,
  IsRecipe INT DEFAULT 0, IsVeryUsed INT DEFAULT 0, Deleted INT DEFAULT 0);
CREATE TABLE goodsgroups ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Code NVARCHAR(255) DEFAULT '',
  Name NVARCHAR(255) DEFAULT '');
CREATE TABLE goodsaliases ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GoodID INT DEFAULT 0,
  Alias NVARCHAR(255) DEFAULT '');
CREATE TABLE lots ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Lot NVARCHAR(255) DEFAULT '',
  SerialNo NVARCHAR(255) DEFAULT '', EndDate DATETIME, ProductionDate DATETIME,
  Location NVARCHAR(255) DEFAULT '', LotOrder INT DEFAULT 0);
CREATE TABLE store ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, ObjectID INT DEFAULT 0, GoodID INT DEFAULT 0,
  LotID INT DEFAULT 0, Qtty FLOAT(53) DEFAULT 0);
CREATE TABLE operations ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, OperType INT DEFAULT 0,
  Acct INT DEFAULT 0, GoodID INT DEFAULT 0, PartnerID INT DEFAULT 0, ObjectID INT DEFAULT 0,
  OperatorID INT DEFAULT 0, Qtty FLOAT(53) DEFAULT 0, Sign INT DEFAULT 0, PriceIn FLOAT(53) DEFAULT 0,
  PriceOut FLOAT(53) DEFAULT 0, VatIn FLOAT(53) DEFAULT 0, VatOut FLOAT(53) DEFAULT 0,
  Discount FLOAT(53) DEFAULT 0, CurrencyID INT DEFAULT 0, CurrencyRate FLOAT(53) DEFAULT 0,
  LotID INT DEFAULT 0, Lot NVARCHAR(255) DEFAULT '', Note NVARCHAR(255) DEFAULT '', SrcDocID INT DEFAULT 0,
  Date DATETIME, UserRealTime DATETIME);
CREATE TABLE payments ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, OperType INT DEFAULT 0,
  Acct INT DEFAULT 0, PartnerID INT DEFAULT 0, ObjectID INT DEFAULT 0, UserID INT DEFAULT 0,
  Qtty FLOAT(53) DEFAULT 0, Mode INT DEFAULT 0, Sign INT DEFAULT 0, Type INT DEFAULT 0,
  TransactionNumber NVARCHAR(255) DEFAULT '', Date DATETIME, EndDate DATETIME, UserRealTime DATETIME);
CREATE TABLE paymenttypes ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Name NVARCHAR(255) DEFAULT '',
  PaymentMethod INT DEFAULT 0);
CREATE TABLE vatgroups ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Code NVARCHAR(255) DEFAULT '',
  Name NVARCHAR(255) DEFAULT '', VATValue FLOAT(53) DEFAULT 0);
CREATE TABLE currencies ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Currency NVARCHAR(255) DEFAULT '',
  Description NVARCHAR(255) DEFAULT '', ExchangeRate FLOAT(53) DEFAULT 0, Deleted INT DEFAULT 0);
CREATE TABLE currencieshistory ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, CurrencyID INT DEFAULT 0,
  ExchangeRate FLOAT(53) DEFAULT 0, Date DATETIME, UserID INT DEFAULT 0);
CREATE TABLE operationtype (ID INT NOT NULL PRIMARY KEY, BG NVARCHAR(255) DEFAULT '',
  EN NVARCHAR(255) DEFAULT '', RU NVARCHAR(255) DEFAULT '');
CREATE TABLE registration ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Code NVARCHAR(255) DEFAULT '',
  Company NVARCHAR(255) DEFAULT '', MOL NVARCHAR(255) DEFAULT '', City NVARCHAR(255) DEFAULT '',
  Address NVARCHAR(255) DEFAULT '', Phone NVARCHAR(255) DEFAULT '', Fax NVARCHAR(255) DEFAULT '',
  eMail NVARCHAR(255) DEFAULT '', TaxNo NVARCHAR(255) DEFAULT '', Bulstat NVARCHAR(255) DEFAULT '',
  BankName NVARCHAR(255) DEFAULT '', BankCode NVARCHAR(255) DEFAULT '', BankAcct NVARCHAR(255) DEFAULT '',
  BankVATAcct NVARCHAR(255) DEFAULT '', Note1 NVARCHAR(255) DEFAULT '', Note2 NVARCHAR(255) DEFAULT '',
  IsDefault INT DEFAULT 0, UserID INT DEFAULT 0, UserRealTime DATETIME, Deleted INT DEFAULT 0);
CREATE TABLE documents ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Acct INT DEFAULT 0,
  OperType INT DEFAULT 0, InvoiceNumber NVARCHAR(255) DEFAULT '', InvoiceDate DATETIME,
  DocumentType INT DEFAULT 0, ExternalInvoiceNumber NVARCHAR(255) DEFAULT '', ExternalInvoiceDate DATETIME,
  PaymentType INT DEFAULT 0, Recipient NVARCHAR(255) DEFAULT '', EGN NVARCHAR(255) DEFAULT '',
  Provider NVARCHAR(255) DEFAULT '', TaxDate DATETIME, Reason NVARCHAR(255) DEFAULT '',
  Description NVARCHAR(255) DEFAULT '', Place NVARCHAR(255) DEFAULT '');
CREATE TABLE [system] (ID INT NOT NULL PRIMARY KEY);
CREATE TABLE ecrreceipts ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, OperType INT DEFAULT 0,
  Acct INT DEFAULT 0, ReceiptID NVARCHAR(255) DEFAULT '', ReceiptDate DATETIME, ReceiptType INT DEFAULT 0,
  ECRID NVARCHAR(255) DEFAULT '', Description NVARCHAR(255) DEFAULT '', Total FLOAT(53) DEFAULT 0,
  UserID INT DEFAULT 0, UserRealTime DATETIME);
CREATE TABLE internallog ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Message TEXT);
CREATE TABLE applicationlog ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, UserID INT DEFAULT 0,
  MessageDate DATETIME, Message TEXT, MessageSource NVARCHAR(255) DEFAULT '');
CREATE TABLE invoicekzgoodsinfo ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GoodID INT DEFAULT 0,
  Name NVARCHAR(255) DEFAULT '', Category NVARCHAR(255) DEFAULT '', ContainerCapacity FLOAT(53) DEFAULT 0,
  TnvedCode NVARCHAR(255) DEFAULT '', KpvedCode NVARCHAR(255) DEFAULT '', Gtin NVARCHAR(255) DEFAULT '',
  MeasureUnitCode NVARCHAR(255) DEFAULT '', ExciseRate FLOAT(53) DEFAULT 0, PinCode NVARCHAR(255) DEFAULT '',
  TruOriginCode INT DEFAULT 0, TnvedName NVARCHAR(255) DEFAULT '', SpiritPercent FLOAT(53) DEFAULT 0,
  ProductType NVARCHAR(255) DEFAULT '', ContainerCountInPack FLOAT(53) DEFAULT 0,
  QuantityInPack FLOAT(53) DEFAULT 0, IsDefault INT DEFAULT 0, IsIgnored INT DEFAULT 0,
  IsDeleted INT DEFAULT 0, Datamatrix NVARCHAR(255) DEFAULT '', IsVS INT DEFAULT 0);
CREATE TABLE invoicekzbalanceinfo ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, BalanceID INT DEFAULT 0,
  GoodID INT DEFAULT 0, Category NVARCHAR(255) DEFAULT '', ContainerCapacity FLOAT(53) DEFAULT 0,
  ExciseRate FLOAT(53) DEFAULT 0, TruOriginCode INT DEFAULT 0, ProductType NVARCHAR(255) DEFAULT '',
  ContainerCountInPack FLOAT(53) DEFAULT 0, QuantityInPack FLOAT(53) DEFAULT 0, Tin NVARCHAR(255) DEFAULT '',
  Datamatrix NVARCHAR(255) DEFAULT '');
CREATE TABLE invoicekzdeclarationsinfo ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GoodID INT DEFAULT 0,
  DeclarationNumberForSnt NVARCHAR(255) DEFAULT '', ProductNumberInDeclaration NVARCHAR(255) DEFAULT '',
  Qtty FLOAT(53) DEFAULT 0);
CREATE TABLE invoicekzoperationsinfo ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, AcctID INT DEFAULT 0,
  SrcAcctID INT DEFAULT 0, OperType INT DEFAULT 0, Date DATETIME);
CREATE TABLE invoicekzmeasureunits (Code NVARCHAR(255) DEFAULT '', NameRu NVARCHAR(255) DEFAULT '');
CREATE TABLE invoicekzdocumentsinfo ([ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY, OperType INT DEFAULT 0,
  WhNumber INT DEFAULT 0, DocumentID NVARCHAR(255) DEFAULT '', RegistrationNumber NVARCHAR(255) DEFAULT '',
  Number NVARCHAR(255) DEFAULT '', IsFixed INT DEFAULT 0, IsCorrective INT DEFAULT 0, IsOnPaper INT DEFAULT 0,
  IsDeclaration INT DEFAULT 0, IsDeleted INT DEFAULT 0, Date DATETIME, Tin NVARCHAR(255) DEFAULT '',
  IsOnSnt INT DEFAULT 0);
CREATE INDEX ix_operations ON operations (OperType, Acct);
CREATE INDEX ix_payments ON payments (OperType, Acct);
CREATE INDEX ix_store ON store (GoodID, ObjectID);
INSERT INTO usersgroups (Code, Name) VALUES ('-1', '{9}');
INSERT INTO objectsgroups (Code, Name) VALUES ('-1', '{9}');
INSERT INTO partnersgroups (Code, Name) VALUES ('-1', '{9}');
INSERT INTO goodsgroups (Code, Name) VALUES ('-1', '{9}');
INSERT INTO users (Name, Name2, UserLevel, GroupID) VALUES ('{8}', '{8}', 3, 1);
INSERT INTO objects (Name, Name2, GroupID) VALUES ('{5}', '{5}', 1);
INSERT INTO partners (Company, Company2, GroupID, UserID, UserRealTime) VALUES ('{6}', '{6}', 1, 1, GETDATE());
INSERT INTO registration (Company, IsDefault, UserID, UserRealTime) VALUES ('{7}', -1, 1, GETDATE());
INSERT INTO goods (Name, Name2, Measure1, TaxGroup, GroupID) VALUES ('{3}', '{3}', '{4}', 1, 1);
INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('1', '{10}', '{11}');
INSERT INTO currencies (Currency, Description, ExchangeRate) VALUES ('{1}', '{2}', 1);
INSERT INTO lots (Lot) VALUES ('');
INSERT INTO [system] (ID) VALUES (1);
INSERT INTO paymenttypes (Name, PaymentMethod) VALUES ('{12}', 0), ('{13}', 1), ('{14}', 2), ('{15}', 3), ('{16}', 4), ('{17}', 5), ('{18}', 6), ('{19}', 7), ('{20}', 8);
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

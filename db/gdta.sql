-- The DTA database of 003_GWSDTAService (GDta, GDta.GDTAPersist): partners and their contracts,
-- the catalogue and contractor data published for them, the orders they book and cancel, their
-- contacts and the audit of every call. Values are written by lib/GDta with parameters.

CREATE TABLE DBVersion (Version varchar(20) NOT NULL);
INSERT INTO DBVersion VALUES ('1.0');

-- One row per contractor company: which access control answers its partners (EControlType).
CREATE TABLE Config (
  CompanyCode varchar(20) PRIMARY KEY,
  ACType integer NOT NULL DEFAULT 0
);

CREATE TABLE Partner (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  Name varchar(100),
  Anonymous_ContactID varchar(40),
  CashDeskCode varchar(20),
  PRIMARY KEY (CompanyCode, Code)
);

-- The credentials a partner logs in with (the SOAP header), per contract.
CREATE TABLE PartnerContract (
  Contract_CompanyCode varchar(20) NOT NULL,
  Contract_Code varchar(20) NOT NULL,
  Partner_CompanyCode varchar(20) NOT NULL,
  Partner_Code varchar(20) NOT NULL,
  ClientId varchar(40) NOT NULL,
  UserName varchar(40) NOT NULL,
  Password varchar(100) NOT NULL,
  PRIMARY KEY (Contract_CompanyCode, Contract_Code)
);

-- A row while the catalogue of a contract is being published.
CREATE TABLE PartnerContractLock (
  Partner_CompanyCode varchar(20) NOT NULL,
  Partner_Code varchar(20) NOT NULL,
  Contract_CompanyCode varchar(20) NOT NULL,
  Contract_Code varchar(20) NOT NULL,
  StartDate timestamp NOT NULL DEFAULT now()
);

-- GWSDTACommon.Catalog as XML, per contract; GWSDTACommon.Contractor as XML, per company.
CREATE TABLE TicketCatalogue (
  Contract_CompanyCode varchar(20) NOT NULL,
  Contract_Code varchar(20) NOT NULL,
  Catalogue text NOT NULL,
  PRIMARY KEY (Contract_CompanyCode, Contract_Code)
);

CREATE TABLE Contractor (
  CompanyCode varchar(20) PRIMARY KEY,
  Contractor text NOT NULL
);

-- The tickets of the catalogue as the access control sells them.
CREATE TABLE PublishedTicket (
  Contract_CompanyCode varchar(20) NOT NULL,
  Contract_Code varchar(20) NOT NULL,
  ProductId varchar(40) NOT NULL,
  ConsumerCategoryId varchar(40) NOT NULL,
  PriceCategoryId varchar(40) NOT NULL,
  ACProductCode varchar(40),
  ValidityDays integer NOT NULL DEFAULT 1,
  PRIMARY KEY (Contract_CompanyCode, Contract_Code, ProductId, ConsumerCategoryId, PriceCategoryId)
);

CREATE TABLE AuditLog (
  Id serial PRIMARY KEY,
  LogDate timestamp NOT NULL DEFAULT now(),
  LogType integer NOT NULL,
  Service integer NOT NULL,
  State text,
  Partner_CompanyCode varchar(20),
  Partner_Code varchar(20),
  Contract_CompanyCode varchar(20),
  Contract_Code varchar(20)
);

-- Contacts of every kind (ContactType: 0 plain, 1 B2C, 2 B2B, 3 group).
CREATE SEQUENCE ContactNumber;
CREATE TABLE Contact (
  CompanyCode varchar(20) NOT NULL,
  ContactID varchar(40) NOT NULL,
  ContactType integer NOT NULL DEFAULT 0,
  DTAContactID varchar(40),
  Abbreviation varchar(40), Salutation varchar(40), Phone varchar(40), MobilePhone varchar(40),
  Fax varchar(40), EMail varchar(100), Website varchar(100), UpdateNeeded boolean,
  Title varchar(40), FirstName varchar(100), MiddleName varchar(100), LastName varchar(100),
  AdditionalFirstName varchar(100), AdditionalLastName varchar(100), Gender integer,
  Nationality varchar(10), AcceptsMailing boolean, BirthDate timestamp, Photo bytea, ClientCode varchar(40),
  Name varchar(100), Description varchar(255), AdditionalName varchar(100), Iban varchar(40), Unique_Id varchar(40),
  ContractCustomer_CompanyCode varchar(20), ContractCustomer_Code varchar(20),
  PRIMARY KEY (CompanyCode, ContactID)
);

CREATE TABLE Address (
  Contact_CompanyCode varchar(20) NOT NULL,
  Contact_ContactID varchar(40) NOT NULL,
  Position integer,
  FirstAddress varchar(100), SecondAddress varchar(100), ThirdAddress varchar(100), FourthAddress varchar(100),
  City varchar(100), PostalCode varchar(20), Region varchar(100), Country varchar(10)
);

CREATE TABLE ContactAttribute (
  Contact_CompanyCode varchar(20) NOT NULL,
  Contact_ContactID varchar(40) NOT NULL,
  AKey varchar(100) NOT NULL,
  StringValue text
);

-- Orders (GDTAPersist): an order, its items (ParentId: the main item of a sub item; ItemType O or
-- T), the ticket items of ticket order items, and the attributes of any of them (OwnerId).
CREATE TABLE DTAOrder (
  Partner_CompanyCode varchar(20) NOT NULL,
  Partner_Code varchar(20) NOT NULL,
  Id varchar(40) NOT NULL,
  Contract_CompanyCode varchar(20), Contract_Code varchar(20),
  CanceledId varchar(40), PaymentTransactionCode varchar(100), VoucherNumber varchar(100),
  ConfirmationNumber varchar(100), DeliveryMode integer, OrderDate timestamp, ContactId varchar(40),
  TicketSellerId varchar(100), TicketSellerName varchar(100),
  PRIMARY KEY (Partner_CompanyCode, Partner_Code, Id)
);

CREATE TABLE DTAOrderItem (
  Seq serial,
  Partner_CompanyCode varchar(20) NOT NULL,
  Partner_Code varchar(20) NOT NULL,
  Id varchar(40) NOT NULL,
  OrderId varchar(40) NOT NULL,
  ParentId varchar(40),
  ItemType char(1) NOT NULL,
  ProductId varchar(40), ContactId varchar(40), ConsumerCategoryId varchar(40), PriceCategoryId varchar(40),
  Quantity integer NOT NULL DEFAULT 0, CanceledQuantity integer NOT NULL DEFAULT 0,
  TicketPrice numeric(18,4) NOT NULL DEFAULT 0, CurrencyCode varchar(10),
  OrderType integer, OperationType integer, IntegrationStatus integer NOT NULL DEFAULT 0,
  ReservationNumber varchar(40), ErrorCode integer NOT NULL DEFAULT 0, ErrorMessage text,
  IsCanceled boolean NOT NULL DEFAULT false,
  ValidFrom timestamp, ValidFromSpecified boolean, IsDepotTicket boolean,
  PRIMARY KEY (Partner_CompanyCode, Partner_Code, Id)
);

CREATE TABLE DTATicketItem (
  Seq serial,
  Partner_CompanyCode varchar(20) NOT NULL,
  Partner_Code varchar(20) NOT NULL,
  Id varchar(40) NOT NULL,
  OrderId varchar(40) NOT NULL,
  OrderItemId varchar(40) NOT NULL,
  IdentificationType char(1), ChipId varchar(40), SerialNumber varchar(40), LuhnNumber varchar(10), Barcode varchar(100),
  PermissionSerialNumber varchar(40), ContactId varchar(40), Photo bytea,
  ReservationNumber varchar(40), ACReservationNumber varchar(40),
  ErrorCode integer NOT NULL DEFAULT 0, ErrorMessage text,
  IsCanceled boolean NOT NULL DEFAULT false, IntegrationStatus integer NOT NULL DEFAULT 0,
  MainTicketItemId varchar(40),
  PRIMARY KEY (Partner_CompanyCode, Partner_Code, Id)
);

CREATE TABLE DTAAttribute (
  Seq serial,
  Partner_CompanyCode varchar(20) NOT NULL,
  Partner_Code varchar(20) NOT NULL,
  OrderId varchar(40) NOT NULL,
  OwnerId varchar(40) NOT NULL,
  AKey varchar(100) NOT NULL,
  AType varchar(40) NOT NULL,
  TextValue text, BinaryValue bytea, AttributeTypeId varchar(40), Mimetype varchar(100)
);

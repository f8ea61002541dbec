-- The client database (lib/GGCLient, DSN GGCLient: the CRM), one for every company: each row
-- carries its CompanyCode. Clients, their families, the clients' sale and payment operations,
-- badge and mile histories, payment orders, orders, each company's CRM settings (CConfig), and the
-- card system: privilege cards, free-time management models with their price groups (lib/GCard,
-- lib/GBCard).

CREATE TABLE Client (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  ClientType varchar(20),
  Name varchar(100),
  Surname varchar(100),
  Sex varchar(1),
  BirthDate timestamp,
  Address1 varchar(100),
  Address2 varchar(100),
  Address3 varchar(100),
  Address4 varchar(100),
  PostCode varchar(20),
  Town varchar(100),
  Country_ListCode varchar(20),
  TelephonNumber varchar(30),
  MobilNumber varchar(30),
  FaxNumber varchar(30),
  Mail varchar(100),
  Comment varchar(255),
  CExternalRef varchar(100),
  ContractCustomer_Code varchar(20),
  Mailing boolean NOT NULL DEFAULT false,
  CommercialMailing boolean NOT NULL DEFAULT false,
  ThirdPartMailing boolean NOT NULL DEFAULT false,
  InsertDate timestamp,
  UpdateDate timestamp,
  PRIMARY KEY (CompanyCode, Code)
);

CREATE TABLE Family (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  FExternalRef varchar(100),
  PRIMARY KEY (CompanyCode, Code)
);

CREATE TABLE Member (
  CompanyCode varchar(20) NOT NULL,
  Client_Code varchar(20) NOT NULL,
  Family_Code varchar(20) NOT NULL,
  FamilyChef boolean NOT NULL DEFAULT false
);

-- The sales and payments of clients, as the sale points wrote them.
CREATE TABLE ClientSaleOperation (
  CompanyCode varchar(20) NOT NULL,
  CashState_InternalRef varchar(40) NOT NULL,
  InternalRef integer NOT NULL,
  MSaleOperation_InternalRef integer NOT NULL DEFAULT 0,
  OperationType integer NOT NULL,
  OperationDate timestamp,
  AccountingDate timestamp,
  TransactionCode integer NOT NULL DEFAULT 0,
  TicketCompanyCode varchar(20),
  TicketCode varchar(20),
  TicketLabel varchar(100),
  TicketMinUnit smallint NOT NULL DEFAULT 0,
  TicketUsage smallint NOT NULL DEFAULT 0,
  TicketQuantity integer NOT NULL DEFAULT 0,
  TicketPrice double precision NOT NULL DEFAULT 0,
  Amount double precision NOT NULL DEFAULT 0,
  RateTax double precision NOT NULL DEFAULT 0,
  TaxAmount double precision NOT NULL DEFAULT 0,
  PriceGroupCode varchar(20),
  StartValidityDate timestamp,
  EndValidityDate timestamp,
  Voucher varchar(50),
  ExternalRef varchar(100),
  ClientCompanyCode varchar(20),
  ClientCode varchar(20),
  ContractCustomerCode varchar(20),
  OrderCode varchar(50),
  PRIMARY KEY (CompanyCode, CashState_InternalRef, InternalRef)
);

CREATE TABLE ClientSaleMoreInfo (
  ClientSaleOperation_CompanyCode varchar(20) NOT NULL,
  ClientSaleOperation_CashStateRef varchar(40) NOT NULL,
  ClientSaleOperation_InternalRef integer NOT NULL,
  MoreInfoCode varchar(20) NOT NULL,
  NumOrder integer NOT NULL DEFAULT 0,
  Quantity integer NOT NULL DEFAULT 0,
  Info varchar(255)
);

CREATE TABLE ClientPaymentOperation (
  CompanyCode varchar(20) NOT NULL,
  CashState_InternalRef varchar(40) NOT NULL,
  InternalRef integer NOT NULL,
  OperationType integer NOT NULL,
  OperationDate timestamp,
  AccountingDate timestamp,
  TransactionCode integer NOT NULL DEFAULT 0,
  PaymentTypeCode varchar(20),
  Amount double precision NOT NULL DEFAULT 0,
  ClientCompanyCode varchar(20),
  ClientCode varchar(20),
  PRIMARY KEY (CompanyCode, CashState_InternalRef, InternalRef)
);

-- The cards (badges) a client was given, and the miles of loyalty cards.
CREATE TABLE BadgeHisto (
  CompanyCode varchar(20) NOT NULL,
  Client_Code varchar(20),
  NumBadge varchar(40) NOT NULL,
  CardSystemCode varchar(20),
  CardType integer NOT NULL DEFAULT 0,
  ContractCode varchar(20),
  Valid boolean NOT NULL DEFAULT true,
  CreationDate timestamp,
  DeliveryDate timestamp,
  EndValidityDate timestamp,
  CauseDate timestamp,
  Cause_ListCode varchar(20),
  MilesOwner_CompanyCode varchar(20),
  MilesOwner_Code varchar(20)
);

CREATE TABLE MileHisto (
  CompanyCode varchar(20) NOT NULL,
  ClientCode varchar(20) NOT NULL,
  OperationDate timestamp,
  Quantity double precision NOT NULL DEFAULT 0
);

-- Payment orders of contract customers (GGC.GetPaymentTableName).
CREATE TABLE PaymentOrder (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  Client_Code varchar(20),
  ContractCustomer_Code varchar(20),
  PaymentTypeCode varchar(20),
  Amount double precision NOT NULL DEFAULT 0,
  InsertDate timestamp,
  EncashDate timestamp,
  ExternalRef varchar(100),
  Comment varchar(255),
  PRIMARY KEY (CompanyCode, Code)
);

CREATE TABLE CConfig (
  CompanyCode varchar(20) NOT NULL PRIMARY KEY,
  InfoListCountry varchar(20),
  OrderCreditPaymentType varchar(20),
  OCreditPayment_CompanyCode varchar(20),
  OSourceForQueue varchar(20)
);

-- The clients' orders (web shop): the header, read and moved by GACDTA.GOrder; ExternalRef is the
-- reservation number the customer shows.
CREATE TABLE TOrder (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(40) NOT NULL,
  WorkTable integer NOT NULL DEFAULT 0,
  ExternalRef varchar(100),
  Voucher varchar(50),
  Client_Code varchar(20),
  ContractCustomer_CompanyCode varchar(20),
  ContractCustomer_Code varchar(20),
  OrderSource_ListCode varchar(20),
  OrderDate timestamp,
  PRIMARY KEY (CompanyCode, Code)
);

-- Parts of the clients' orders (WorkTable: GDeclaration.EOrderWorkTable) and their more-infos.
CREATE TABLE SOOrder (
  InternalRef double precision NOT NULL PRIMARY KEY,
  MainInternalRef double precision NOT NULL DEFAULT 0,
  CompanyCode varchar(20) NOT NULL,
  Order_Code varchar(40),
  WorkTable integer NOT NULL DEFAULT 0,
  ClientCompanyCode varchar(20),
  Client_Code varchar(20),
  PriceGroupCode varchar(20),
  TicketCode varchar(20),
  TicketUsage smallint NOT NULL DEFAULT 0,
  Quantity smallint NOT NULL DEFAULT 0,
  LinkQuantity smallint NOT NULL DEFAULT 0,
  RealNumberOfPrinted smallint NOT NULL DEFAULT 0,
  NumControlTicket integer NOT NULL DEFAULT 0,
  NumFirstTicket integer NOT NULL DEFAULT 0,
  TicketPrice double precision NOT NULL DEFAULT 0,
  Deposit boolean NOT NULL DEFAULT false,
  StartValidityDate timestamp,
  SCashState_InternalRef varchar(40)
);

CREATE TABLE SMIOrder (
  SOOrder_InternalRef double precision NOT NULL,
  CompanyCode varchar(20) NOT NULL,
  MoreInfoCompanyCode varchar(20),
  MoreInfoCode varchar(20) NOT NULL,
  NumOrder integer NOT NULL DEFAULT 0,
  Info varchar(255)
);

-- Privilege (monetic) cards, and the more-infos that store a card's data on a sale.
CREATE TABLE MoneticCard (
  OwnerCompanyCode varchar(20) NOT NULL,
  CardNumber varchar(40) NOT NULL,
  CardType integer NOT NULL DEFAULT 0,
  ContractCustomerCompanyCode varchar(20),
  ContractCustomerCode varchar(20),
  PriceGroupCompanyCode varchar(20),
  PriceGroupCode varchar(20),
  ClientCompanyCode varchar(20),
  ClientCode varchar(20),
  EndValidity timestamp,
  MinQuantity smallint NOT NULL DEFAULT 0,
  MaxQuantity smallint NOT NULL DEFAULT 0,
  TotQuantity smallint NOT NULL DEFAULT 0,
  DayQuantity smallint NOT NULL DEFAULT 0,
  LastUseDate timestamp,
  BddMaxQuantity smallint NOT NULL DEFAULT 0,
  BddMaxPerDay smallint NOT NULL DEFAULT 0,
  PRIMARY KEY (OwnerCompanyCode, CardNumber)
);

CREATE TABLE CardMoreInfo (
  CompanyCode varchar(20) NOT NULL,
  CardMoreInfo varchar(40) NOT NULL,
  MoreInfoCode varchar(20) NOT NULL,
  PRIMARY KEY (CompanyCode, CardMoreInfo)
);

-- Free-time management models and the price groups whose tickets their cards give.
CREATE TABLE ManagementModel (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  Label varchar(100),
  PRIMARY KEY (CompanyCode, Code)
);

CREATE TABLE ContractPriceGroup (
  CompanyCode varchar(20) NOT NULL,
  ManagementModel_Code varchar(20) NOT NULL,
  PriceGroup_Code varchar(20) NOT NULL
);

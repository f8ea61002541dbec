-- The accounting database (DSN GAccount), one for every company: each row carries its
-- CompanyCode. GAccount loads the sale cash states (shifts) of the sale database into it; the
-- accounting program and the export batches read it.

-- A loaded shift, under the internal reference of its sale cash state.
CREATE TABLE CashState (
  CompanyCode varchar(20) NOT NULL,
  InternalRef varchar(40) NOT NULL,
  UserCode varchar(20) NOT NULL,
  CashDeskCode varchar(20) NOT NULL,
  CashDeskModelCode varchar(20) NOT NULL,
  CreationDate timestamp,
  AccountingDate timestamp NOT NULL,
  PositionNumber integer NOT NULL DEFAULT 0,
  NumFirstTicket integer NOT NULL DEFAULT 0,
  NumLastTicket integer NOT NULL DEFAULT 0,
  Status integer NOT NULL DEFAULT 0,
  Signature varchar(100),
  PRIMARY KEY (CompanyCode, InternalRef)
);
CREATE INDEX CashState_AccountingDate ON CashState (CompanyCode, AccountingDate);

-- Sale, link and caution operations.
CREATE TABLE SaleOperation (
  CompanyCode varchar(20) NOT NULL,
  CashState_InternalRef varchar(40) NOT NULL,
  InternalRef integer NOT NULL,
  MSaleOperation_InternalRef integer NOT NULL DEFAULT 0,
  OperationType integer NOT NULL,
  OperationDate timestamp,
  TransactionCode integer NOT NULL DEFAULT 0,
  Label varchar(255),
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
  DiscountRate double precision NOT NULL DEFAULT 0,
  Deposit boolean NOT NULL DEFAULT false,
  CurrencyCode varchar(20),
  PriceGroupCode varchar(20),
  StartValidityDate timestamp,
  EndValidityDate timestamp,
  NumFirstTicket integer NOT NULL DEFAULT 0,
  NumControlTicket integer NOT NULL DEFAULT 0,
  Voucher varchar(50),
  ExternalRef varchar(100),
  ClientCompanyCode varchar(20),
  ClientCode varchar(20),
  ContractCustomerCode varchar(20),
  OrderCode varchar(50),
  PRIMARY KEY (CompanyCode, CashState_InternalRef, InternalRef)
);

-- Voucher (order entry) operations of contract customers: the same columns as a sale.
CREATE TABLE OrderOperation (LIKE SaleOperation INCLUDING ALL);

CREATE TABLE PaymentOperation (
  CompanyCode varchar(20) NOT NULL,
  CashState_InternalRef varchar(40) NOT NULL,
  InternalRef integer NOT NULL,
  OperationType integer NOT NULL,
  OperationDate timestamp,
  TransactionCode integer NOT NULL DEFAULT 0,
  PaymentTypeCode varchar(20),
  Amount double precision NOT NULL DEFAULT 0,
  Difference double precision NOT NULL DEFAULT 0,
  CurrencyCode varchar(20),
  CurrencyAmount double precision NOT NULL DEFAULT 0,
  Voucher varchar(50),
  ExternalRef varchar(100),
  ClientCompanyCode varchar(20),
  ClientCode varchar(20),
  ContractCustomerCode varchar(20),
  PRIMARY KEY (CompanyCode, CashState_InternalRef, InternalRef)
);

CREATE TABLE SaleMoreInfo (
  SaleOperation_CompanyCode varchar(20) NOT NULL,
  SaleOperation_CashStateRef varchar(40) NOT NULL,
  SaleOperation_InternalRef integer NOT NULL,
  MoreInfoCompanyCode varchar(20) NOT NULL,
  MoreInfoCode varchar(20) NOT NULL,
  NumOrder integer NOT NULL DEFAULT 0,
  Quantity integer NOT NULL DEFAULT 0,
  Info varchar(255)
);
CREATE INDEX SaleMoreInfo_Operation ON SaleMoreInfo (SaleOperation_CompanyCode, SaleOperation_CashStateRef);

CREATE TABLE OrderMoreInfo (
  OrderOperation_CompanyCode varchar(20) NOT NULL,
  OrderOperation_CashStateRef varchar(40) NOT NULL,
  OrderOperation_InternalRef integer NOT NULL,
  MoreInfoCompanyCode varchar(20) NOT NULL,
  MoreInfoCode varchar(20) NOT NULL,
  NumOrder integer NOT NULL DEFAULT 0,
  Quantity integer NOT NULL DEFAULT 0,
  Info varchar(255)
);
CREATE INDEX OrderMoreInfo_Operation ON OrderMoreInfo (OrderOperation_CompanyCode, OrderOperation_CashStateRef);

CREATE TABLE PaymentMoreInfo (
  PaymentOperation_CompanyCode varchar(20) NOT NULL,
  PaymentOperation_CashStateRef varchar(40) NOT NULL,
  PaymentOperation_InternalRef integer NOT NULL,
  MoreInfoCompanyCode varchar(20) NOT NULL,
  MoreInfoCode varchar(20) NOT NULL,
  Info varchar(255)
);
CREATE INDEX PaymentMoreInfo_Operation ON PaymentMoreInfo (PaymentOperation_CompanyCode, PaymentOperation_CashStateRef);

-- Day, month and season validations (RowType 1: a validation row).
CREATE TABLE ValidationJournal (
  CompanyCode varchar(20) NOT NULL,
  InternalRef serial PRIMARY KEY,
  RowType integer NOT NULL,
  ValidationType integer NOT NULL,
  StartDate timestamp NOT NULL,
  EndDate timestamp NOT NULL,
  CreationDate timestamp NOT NULL DEFAULT now(),
  UserCode varchar(20)
);

-- What a super administrator notes on a shift whose certification fails.
CREATE TABLE CashStateIncident (
  CompanyCode varchar(20) NOT NULL,
  SCashState_InternalRef varchar(40) NOT NULL,
  CreationDate timestamp NOT NULL,
  Label varchar(1000) NOT NULL,
  PRIMARY KEY (CompanyCode, SCashState_InternalRef)
);

-- The sale database (DSN GSale): what the cash desks and the sale automat write through GSale.
-- Each sale cash state (shift) was one database file; here each one is a schema holding the
-- tables below, copied from the empty schema model when the shift opens:
--   the open shift of a desk:  <Company>-<User>-<CashDeskModel>-<CashDesk>
--   a closed shift:            <yyyyMMdd>/<Company>-<User>-<CashDeskModel>-<CashDesk>-<Position>
-- GSale works in the shift it is connected to through the search path, so the tables are
-- named without a schema, as the callers' SQL names them.
CREATE SCHEMA model;

-- The shift itself: one row.
CREATE TABLE model.SCashState (
  CompanyCode varchar(20) NOT NULL,
  InternalRef varchar(40) NOT NULL PRIMARY KEY,
  UserCode varchar(20) NOT NULL,
  CashDeskCode varchar(20) NOT NULL,
  CashDeskModelCode varchar(20) NOT NULL,
  CreationDate timestamp,
  AccountingDate timestamp,
  PositionNumber integer NOT NULL DEFAULT 0,
  NumFirstTicket integer NOT NULL DEFAULT 0,
  NumLastTicket integer NOT NULL DEFAULT 0,
  Status integer NOT NULL DEFAULT 0,
  Signature varchar(100)
);

-- Sale, link, caution, voucher, payment and transaction operations of the shift.
CREATE TABLE model.SOperation (
  CompanyCode varchar(20) NOT NULL,
  InternalRef integer NOT NULL PRIMARY KEY,
  OperationType integer NOT NULL,
  TransactionCode integer NOT NULL DEFAULT 0,
  MainInternalRef integer NOT NULL DEFAULT 0,
  CautionInternalRef integer NOT NULL DEFAULT 0,
  OperationDate timestamp,
  Label varchar(255),
  Amountlabel varchar(50),
  TicketCompanyCode varchar(20),
  TicketCode varchar(20),
  TicketLabel varchar(100),
  TicketMinUnit smallint NOT NULL DEFAULT 0,
  Usage smallint NOT NULL DEFAULT 0,
  Quantity integer NOT NULL DEFAULT 0,
  LinkQuantity smallint NOT NULL DEFAULT 0,
  TicketPrice double precision NOT NULL DEFAULT 0,
  CurrencyTicketPrice double precision NOT NULL DEFAULT 0,
  Amount double precision NOT NULL DEFAULT 0,
  CurrencyAmount double precision NOT NULL DEFAULT 0,
  Difference double precision NOT NULL DEFAULT 0,
  DiscountRate double precision NOT NULL DEFAULT 0,
  TaxRate double precision NOT NULL DEFAULT 0,
  Deposit boolean NOT NULL DEFAULT false,
  MainCurrencyCode varchar(20),
  CurrencyCode varchar(20),
  PaymentTypeCode varchar(20),
  PriceGroupCode varchar(20),
  StartValidityDate timestamp,
  EndValidityDate timestamp,
  NumFirstTicket integer NOT NULL DEFAULT 0,
  NumControlTicket integer NOT NULL DEFAULT 0,
  NumberOfPrinted integer NOT NULL DEFAULT 0,
  NumberOfDuplicate integer NOT NULL DEFAULT 0,
  Voucher varchar(50),
  ExternalRef varchar(100),
  ClientCompanyCode varchar(20),
  ClientCode varchar(20),
  ContractCustomerCode varchar(20),
  OrderCompanyCode varchar(20),
  OrderCode varchar(50)
);

CREATE TABLE model.SSaleMoreInfo (
  SOperation_InternalRef integer NOT NULL,
  Code varchar(20) NOT NULL,
  NumOrder integer NOT NULL DEFAULT 0,
  Quantity integer NOT NULL DEFAULT 0,
  Info varchar(255),
  Store boolean NOT NULL DEFAULT true
);

CREATE TABLE model.SPaymentMoreInfo (
  SOperation_InternalRef integer NOT NULL,
  Code varchar(20) NOT NULL,
  Info varchar(255)
);

-- The printed supports of a sale operation.
CREATE TABLE model.SSaleSupport (
  SOperation_InternalRef integer NOT NULL,
  NumOrder integer NOT NULL DEFAULT 0,
  Quantity integer NOT NULL DEFAULT 0,
  RealQuantityUsed integer NOT NULL DEFAULT 0,
  SupportCode varchar(20),
  LocalPrinterCode varchar(20),
  DistantPrinterCode varchar(20),
  PrinterTypeCode integer NOT NULL DEFAULT 0,
  PaperSource integer NOT NULL DEFAULT 0,
  Duplicate boolean NOT NULL DEFAULT false
);

-- Opens a shift: a schema named after it, with the model's tables.
CREATE FUNCTION model.CreateSCashStateSchema(name text) RETURNS void LANGUAGE plpgsql AS $$
DECLARE t record;
BEGIN
  EXECUTE format('CREATE SCHEMA %I', name);
  FOR t IN SELECT tablename FROM pg_tables WHERE schemaname = 'model' LOOP
    EXECUTE format('CREATE TABLE %I.%I (LIKE model.%I INCLUDING ALL)', name, t.tablename, t.tablename);
  END LOOP;
END $$;

-- Closes a shift: its schema takes the closed name.
CREATE FUNCTION model.RenameSCashStateSchema(name text, newname text) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  EXECUTE format('ALTER SCHEMA %I RENAME TO %I', name, newname);
END $$;

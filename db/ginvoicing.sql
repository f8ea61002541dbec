-- The invoicing database (lib/GInvoicing, DSN GInvoicing), one for every company: each row
-- carries its CompanyCode. The contract customers' invoices (Status 2 = validated), their detail
-- and sale-payment lines, and the invoice payments; the export batches read it.

CREATE TABLE Invoice (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  IType integer NOT NULL DEFAULT 0,
  Status integer NOT NULL DEFAULT 0,
  ContractCustomer_Code varchar(20),
  Group_Code varchar(20),
  CreationDate timestamp,
  InvoiceDate timestamp,
  ValidationDate timestamp,
  PaymentDate timestamp,
  StartDate timestamp,
  EndDate timestamp,
  DetailAmount double precision NOT NULL DEFAULT 0,
  SalePayDetailAmount double precision NOT NULL DEFAULT 0,
  TermPayDetailAmount double precision NOT NULL DEFAULT 0,
  InvoiceAmount double precision NOT NULL DEFAULT 0,
  TaxAmount double precision NOT NULL DEFAULT 0,
  ExtraDiscount double precision NOT NULL DEFAULT 0,
  PartialPayment boolean NOT NULL DEFAULT false,
  PRIMARY KEY (CompanyCode, Code)
);

CREATE TABLE InvoiceDetail (
  CompanyCode varchar(20) NOT NULL,
  Invoice_Code varchar(20) NOT NULL,
  Num integer NOT NULL,
  Reference varchar(40),
  Label varchar(100),
  OperationDate timestamp,
  AccountingDate timestamp,
  Quantity double precision NOT NULL DEFAULT 0,
  UnitPrice double precision NOT NULL DEFAULT 0,
  Amount double precision NOT NULL DEFAULT 0,
  TaxRate double precision NOT NULL DEFAULT 0,
  Voucher varchar(50),
  PRIMARY KEY (CompanyCode, Invoice_Code, Num)
);

CREATE TABLE SalePaymentDetail (
  CompanyCode varchar(20) NOT NULL,
  Invoice_Code varchar(20) NOT NULL,
  Label varchar(100),
  OperationDate timestamp,
  AccountingDate timestamp,
  PaymentTypeCode varchar(20),
  Amount double precision NOT NULL DEFAULT 0,
  Voucher varchar(50)
);

CREATE TABLE Payment (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  PType integer NOT NULL DEFAULT 0,
  ContractCustomer_Code varchar(20),
  PaymentType_Code varchar(20),
  Amount double precision NOT NULL DEFAULT 0,
  PaymentDate timestamp,
  InsertDate timestamp,
  ExternalRef varchar(100),
  Comment varchar(255),
  PRIMARY KEY (CompanyCode, Code)
);

-- The letters that start the codes of invoices, credits and payments, and those of the
-- invoicing groups.
CREATE TABLE Config (
  IInvoiceCode varchar(20),
  ICreditCode varchar(20),
  IPaymentCode varchar(20)
);

CREATE TABLE GroupConfig (
  CompanyCode varchar(20),
  Group_Code varchar(20),
  InvoiceCode varchar(20)
);

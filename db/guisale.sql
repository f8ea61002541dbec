-- The sale automat's local database (LocalDB\<season>\GuiSale.mdb, opened as DSN GuiSale): the
-- ticket counter of its cash desk and the control record of each of its shifts, as
-- 001_GAutomat's GMSCashDesk and GMSCashStateControl write them.
CREATE TABLE SCashDesk (
  CompanyCode varchar(20) NOT NULL,
  CashDeskCode varchar(20) NOT NULL,
  NumTicket integer NOT NULL DEFAULT 0,
  NumInvoice integer,
  PRIMARY KEY (CompanyCode, CashDeskCode)
);

CREATE TABLE SCashStateControl (
  CompanyCode varchar(20) NOT NULL,
  InternalRef varchar(40) NOT NULL,
  UserCode varchar(20),
  CashDeskCode varchar(20),
  CashDeskModelCode varchar(20),
  CreationDate timestamp,
  PositionNumber integer NOT NULL DEFAULT 0,
  AccountingDate timestamp,
  NumFirstTicket integer NOT NULL DEFAULT 0,
  NumLastTicket integer NOT NULL DEFAULT 0,
  Status integer NOT NULL DEFAULT 0,
  TurnOver double precision NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, InternalRef)
);

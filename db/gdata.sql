-- The main database (DSN GData): the companies' reference data that the sale automat (001), the
-- exports (002), the catalogue import (004) and the accounting program (005) read, and that
-- lib/GData reads and writes. Each table of a data class has the class's fields as columns
-- (lib/GData/GDataObject.vb); the others are the links between them. Tables and columns are
-- spelled as the given SQL of the parts spells them. No rows: the reference data is entered by
-- its own program (tests and tries insert theirs).

-- GAccount
CREATE TABLE Account (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), Num varchar(255),
  BankName varchar(255), BankBIC varchar(255), BankAddress1 varchar(255), BankAddress2 varchar(255),
  BankPostCode varchar(255), BankTown varchar(255), BankCountry varchar(255),
  PRIMARY KEY (CompanyCode, Code));
-- GBarCodeField
CREATE TABLE BarCodeField (
  CompanyCode varchar(255), PrintingFormat_Code varchar(255), InternalRef double precision,
  Label varchar(255), Info text, InfoCode integer NOT NULL DEFAULT 0, Format integer NOT NULL DEFAULT 0,
  Style integer NOT NULL DEFAULT 0, WritingDirection integer NOT NULL DEFAULT 0,
  XPos smallint NOT NULL DEFAULT 0, YPos smallint NOT NULL DEFAULT 0, XDim smallint NOT NULL DEFAULT 0,
  YDim smallint NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, PrintingFormat_Code, InternalRef));
-- GCalendar
CREATE TABLE Calendar (
  Code varchar(255), CompanyCode varchar(255), Type integer NOT NULL DEFAULT 0, Label varchar(255),
  ExternalRef varchar(255),
  PRIMARY KEY (CompanyCode, Code, Type));
-- GCashDesk
CREATE TABLE CashDesk (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), LockKey varchar(255),
  TypeCode integer NOT NULL DEFAULT 0, Central boolean NOT NULL DEFAULT false, Master_Code varchar(255),
  AutomatType integer NOT NULL DEFAULT 0, AutomatUserCode varchar(255),
  AutomatCaskDeskModelCode varchar(255), AutomatPaymentType varchar(255),
  AutomatCashPaymentType varchar(255), AutomatChangeValidityHour timestamp,
  AutomatStopCashDeskHour timestamp, AutomatSendTransactionsHour timestamp,
  AutomatRestartHour timestamp, AutomatStartHour timestamp,
  AutomatDisplayMode integer NOT NULL DEFAULT 0, AutomatReceiptRequired boolean NOT NULL DEFAULT false,
  AutomatDisplayTermAmount boolean NOT NULL DEFAULT false,
  AutomatSendOnDisk boolean NOT NULL DEFAULT false, AutomatForceDeposit boolean NOT NULL DEFAULT false,
  AutoReceiveInventory boolean NOT NULL DEFAULT false, AutomatLanguage1 smallint NOT NULL DEFAULT 0,
  AutomatLanguage2 smallint NOT NULL DEFAULT 0, AutomatLanguage3 smallint NOT NULL DEFAULT 0,
  AutomatLanguage4 smallint NOT NULL DEFAULT 0, AutomatLanguage5 smallint NOT NULL DEFAULT 0,
  AutomatLanguage6 smallint NOT NULL DEFAULT 0, AReloadEnabled boolean NOT NULL DEFAULT false,
  AutomatReloadPriceGroupCode varchar(255), AReloadPGroup_CompanyCode varchar(255),
  AExtensionEnabled boolean NOT NULL DEFAULT false, AutomatExtensionPriceGroupCode varchar(255),
  AExtensionPGroup_CompanyCode varchar(255), APayLaterEnabled boolean NOT NULL DEFAULT false,
  APayLaterFilter_Code varchar(255), APayLaterFilter_CompanyCode varchar(255),
  APayLaterFilter_GroupType varchar(255), ConnectedUser_Code varchar(255),
  ConnectedModel_Code varchar(255), ConnectedSession integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GCashDeskModel
CREATE TABLE CashDeskModel (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), ExternalRef varchar(255),
  Geographic boolean NOT NULL DEFAULT false, LockContractCustomer boolean NOT NULL DEFAULT false,
  Valid boolean NOT NULL DEFAULT false, Calendar_Code varchar(255), Calendar_CompanyCode varchar(255),
  Calendar_Type integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GCashier
CREATE TABLE Cashier (
  Code varchar(255), CompanyCode varchar(255), Name varchar(255), Surname varchar(255),
  Password varchar(255), Mail varchar(255), Admin boolean NOT NULL DEFAULT false,
  SuperAdmin boolean NOT NULL DEFAULT false, ExportMailAlert integer NOT NULL DEFAULT 0,
  ComptaMailAlert integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GCompany
CREATE TABLE Company (
  Code varchar(255), Name varchar(255), WithDongle boolean NOT NULL DEFAULT false,
  AutomaticMoreInfoCancel boolean NOT NULL DEFAULT false, FreeBookInfo1_Code varchar(255),
  FreeBookInfo2_Code varchar(255), Mail varchar(255), MailServerName varchar(255),
  MailServerPort integer NOT NULL DEFAULT 0, MailServerLogin varchar(255), MailServerPwd varchar(255),
  MailSSL boolean NOT NULL DEFAULT false, PriceGroup_CompanyCode varchar(255),
  PriceGroup_Code varchar(255),
  PRIMARY KEY (Code));
-- GContract
CREATE TABLE Contract (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255),
  PRIMARY KEY (CompanyCode, Code));
-- GContractCustomer
CREATE TABLE ContractCustomer (
  Code varchar(255), CompanyCode varchar(255), Name varchar(255), TaxID varchar(255),
  Address1 varchar(255), Address2 varchar(255), Address3 varchar(255), PostCode varchar(255),
  Town varchar(255), Country varchar(255), TelephonNumber varchar(255), FaxNumber varchar(255),
  Mail varchar(255), Comment varchar(255), Contract_Code varchar(255),
  ContractType integer NOT NULL DEFAULT 0, CustomerType varchar(255), Nationality varchar(255),
  BillingPeriod integer NOT NULL DEFAULT 0, DateOfPayment integer NOT NULL DEFAULT 0,
  DateOfPaymentType integer NOT NULL DEFAULT 0, DefaultPayment varchar(255), UpdateDate timestamp,
  InsertDate timestamp, AccountCode varchar(255), LegalStatus varchar(255), ActivityCode varchar(255),
  BAddress1 varchar(255), BAddress2 varchar(255), BAddress3 varchar(255), BPostCode varchar(255),
  BTown varchar(255), BCountry varchar(255), ContactName varchar(255), ContactSurName varchar(255),
  ContactJob varchar(255), ExternRef varchar(255), BContactName varchar(255),
  BTelephonNumber varchar(255), BFaxNumber varchar(255), BMail varchar(255),
  OrderEntry boolean NOT NULL DEFAULT false, TermPaymentForInternet boolean NOT NULL DEFAULT false,
  PaymentGroup_Code varchar(255), PaymentGroup_CompanyCode varchar(255), PaymentGroup_Type varchar(255),
  PRIMARY KEY (CompanyCode, Code));
-- GCurrency
CREATE TABLE TCurrency (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), CodeAlpha varchar(255),
  CodeIso varchar(255), ExternalRef varchar(255), CFormat varchar(255),
  SymbolFirst boolean NOT NULL DEFAULT false, WithBlank boolean NOT NULL DEFAULT false,
  Rate double precision, CurrencyPrecision double precision, BusinessRound double precision,
  BusinessRoundRule integer NOT NULL DEFAULT 0, CashPrecision double precision,
  CashRoundRule integer NOT NULL DEFAULT 0, CurrencyType integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GCustomerType
CREATE TABLE CustomerType (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), ExternalRef varchar(255),
  SortOrder integer NOT NULL DEFAULT 0, AgeMin smallint NOT NULL DEFAULT 0,
  AgeMax smallint NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GDConfig
CREATE TABLE Config (
  Id integer NOT NULL DEFAULT 0, StartDate timestamp, EndDate timestamp,
  FrenchFiscalRule boolean NOT NULL DEFAULT false,
  UseControlTicketNumber boolean NOT NULL DEFAULT false, CashPayment_Code varchar(255),
  CashPayment_CompanyCode varchar(255), TermPayment_Code varchar(255),
  TermPayment_CompanyCode varchar(255), MainCurrency_Code varchar(255),
  MainCurrency_CompanyCode varchar(255), SecondCurrency_Code varchar(255),
  ReservedPriceGroup_Code varchar(255), DefaultLanguage integer NOT NULL DEFAULT 0,
  LongProductCode boolean NOT NULL DEFAULT false,
  PRIMARY KEY (Id));
-- GDataPresentation
CREATE TABLE DataPresentation (
  CompanyCode varchar(255), DataType integer NOT NULL DEFAULT 0, SortOrder integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, DataType));
-- GGroup
CREATE TABLE TGroup (
  Code varchar(255), CompanyCode varchar(255), GroupType_Code varchar(255), Label varchar(255),
  ExternalRef varchar(255),
  PRIMARY KEY (CompanyCode, GroupType_Code, Code));
-- GInfoList
CREATE TABLE InfoList (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), ExternalRef varchar(255),
  Type integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GInfoListItem
CREATE TABLE InfoListItem (
  Code varchar(255), CompanyCode varchar(255), InfoList_Code varchar(255), Label varchar(255),
  ExternalRef varchar(255),
  PRIMARY KEY (CompanyCode, InfoList_Code, Code));
-- GMoreInfo
CREATE TABLE MoreInfo (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), ExternalRef varchar(255),
  Type integer NOT NULL DEFAULT 0, InfoSys boolean NOT NULL DEFAULT false,
  Visible boolean NOT NULL DEFAULT false, PersonalData boolean NOT NULL DEFAULT false,
  FreeEdit boolean NOT NULL DEFAULT false, MultiLine boolean NOT NULL DEFAULT false,
  MaxLength integer NOT NULL DEFAULT 0, Format varchar(255), RegExp varchar(255),
  DefaultValue varchar(255), MinValue varchar(255), MaxValue varchar(255), InfoListCode varchar(255),
  InfoList_CompanyCode varchar(255), ProcessType integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GPaper
CREATE TABLE Paper (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255),
  CashDeskStock boolean NOT NULL DEFAULT false,
  PRIMARY KEY (CompanyCode, Code));
-- GParamTicket
CREATE TABLE ParamTicket (
  PriceGroup_Code varchar(255), PriceGroup_CompanyCode varchar(255), Ticket_Code varchar(255),
  Ticket_CompanyCode varchar(255), Ticket_MinUnit smallint NOT NULL DEFAULT 0, CompanyCode varchar(255),
  ExternalRef varchar(255), Support_Code varchar(255), Support_CompanyCode varchar(255),
  TaxCode varchar(255), Tax_CompanyCode varchar(255), Calendar_Code varchar(255),
  Calendar_CompanyCode varchar(255), Calendar_Type integer NOT NULL DEFAULT 0,
  DefaultPrice boolean NOT NULL DEFAULT false, Duplicate boolean NOT NULL DEFAULT false,
  CDuplicate boolean NOT NULL DEFAULT false, CRetraining boolean NOT NULL DEFAULT false,
  CRetrainingType integer NOT NULL DEFAULT 0, CSupport_Code varchar(255),
  CSupport_CompanyCode varchar(255), CVariableSupport boolean NOT NULL DEFAULT false,
  VariableSupport boolean NOT NULL DEFAULT false, DepositAllowed boolean NOT NULL DEFAULT false,
  Discount boolean NOT NULL DEFAULT false, DuplicatePrintingFormat_Code varchar(255),
  DuplicatePrintingFormat_CompanyCode varchar(255), Duration integer NOT NULL DEFAULT 0,
  DurationUnit integer NOT NULL DEFAULT 0, EndSeason boolean NOT NULL DEFAULT false,
  LinkedCancelable boolean NOT NULL DEFAULT false, OnePrinting boolean NOT NULL DEFAULT false,
  PaylaterContractOver_Code varchar(255), PaylaterContractOver_CompanyCode varchar(255),
  PaylaterContractOver_Type integer NOT NULL DEFAULT 0, PaylaterContractRefund_Code varchar(255),
  PaylaterContractRefund_CompanyCode varchar(255),
  PaylaterContractRefund_Type integer NOT NULL DEFAULT 0,
  PermissionNumberOfUnits integer NOT NULL DEFAULT 0, PermissionType integer NOT NULL DEFAULT 0,
  PriceMode integer NOT NULL DEFAULT 0, Printable boolean NOT NULL DEFAULT false,
  ProrataPrice boolean NOT NULL DEFAULT false, RefundTicket_Code varchar(255),
  RefundTicket_CompanyCode varchar(255), RefundTicket_MinUnit integer NOT NULL DEFAULT 0,
  ReloadGroupTicket_Code varchar(255), ReloadGroupTicket_CompanyCode varchar(255),
  SaleValidityRule integer NOT NULL DEFAULT 0, Status integer NOT NULL DEFAULT 0,
  B2CRequired boolean NOT NULL DEFAULT false, Valid boolean NOT NULL DEFAULT false,
  ValidityDate timestamp, ValidityDateType integer NOT NULL DEFAULT 0,
  WithoutUsage boolean NOT NULL DEFAULT false,
  PRIMARY KEY (PriceGroup_CompanyCode, PriceGroup_Code, Ticket_CompanyCode, Ticket_Code, Ticket_MinUnit));
-- GPaymentType
CREATE TABLE PaymentType (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255),
  PRIMARY KEY (CompanyCode, Code));
-- GPeriod
CREATE TABLE Period (
  CompanyCode varchar(255), Calendar_Code varchar(255), Calendar_Type integer NOT NULL DEFAULT 0,
  PeriodType_Code varchar(255), StartDate timestamp, EndDate timestamp,
  PRIMARY KEY (CompanyCode, Calendar_Code, Calendar_Type, StartDate));
-- GPeriodType
CREATE TABLE PeriodType (
  Code varchar(255), CompanyCode varchar(255), Calendar_Code varchar(255),
  Calendar_Type integer NOT NULL DEFAULT 0, Label varchar(255), ExternalRef varchar(255),
  PRIMARY KEY (CompanyCode, Calendar_Code, Calendar_Type, Code));
-- GPictureField
CREATE TABLE PictureField (
  CompanyCode varchar(255), PrintingFormat_Code varchar(255), InternalRef double precision,
  Label varchar(255), InfoCode varchar(255), Format integer NOT NULL DEFAULT 0,
  MoreInfo_Code varchar(255), MoreInfo_CompanyCode varchar(255), XPos smallint NOT NULL DEFAULT 0,
  YPos smallint NOT NULL DEFAULT 0, ZoomX smallint NOT NULL DEFAULT 0,
  ZoomY smallint NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, PrintingFormat_Code, InternalRef));
-- GPrice
CREATE TABLE Price (
  PriceGroup_Code varchar(255), PriceGroup_CompanyCode varchar(255), Ticket_Code varchar(255),
  Ticket_CompanyCode varchar(255), Ticket_MinUnit smallint NOT NULL DEFAULT 0,
  PeriodType_Code varchar(255), PeriodType_CompanyCode varchar(255), Calendar_Code varchar(255),
  Calendar_Type integer NOT NULL DEFAULT 0, Currency_Code varchar(255),
  Currency_CompanyCode varchar(255), Price double precision, DiscountPrice double precision,
  UNIQUE NULLS NOT DISTINCT (PriceGroup_CompanyCode, PriceGroup_Code, Ticket_CompanyCode, Ticket_Code, Ticket_MinUnit, PeriodType_CompanyCode, Calendar_Code, Calendar_Type, PeriodType_Code, Currency_CompanyCode, Currency_Code));
-- GPriceGroup
CREATE TABLE PriceGroup (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), ExternalRef varchar(255),
  Group_Code varchar(255), Group_CompanyCode varchar(255), Group_Type varchar(255),
  Calendar_Code varchar(255), Calendar_CompanyCode varchar(255),
  Calendar_Type integer NOT NULL DEFAULT 0, PGType integer NOT NULL DEFAULT 0,
  SortOrder integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GPrintingFormat
CREATE TABLE PrintingFormat (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), ExternalRef varchar(255),
  Support_Code varchar(255), Support_CompanyCode varchar(255),
  PrinterType_Code integer NOT NULL DEFAULT 0, OPOSUsage integer NOT NULL DEFAULT 0,
  XDim smallint NOT NULL DEFAULT 0, YDim smallint NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GProductType
CREATE TABLE ProductType (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), ExternalRef varchar(255),
  SortOrder integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GSupport
CREATE TABLE Support (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), ExternalRef varchar(255),
  Duplicate boolean NOT NULL DEFAULT false, SupportType_Code varchar(255),
  SupportType_CompanyCode varchar(255), Ticket_Code varchar(255), Ticket_CompanyCode varchar(255),
  Ticket_MinUnit integer NOT NULL DEFAULT 0, Paper_Code varchar(255), Paper_CompanyCode varchar(255),
  PRIMARY KEY (CompanyCode, Code));
-- GSupportType
CREATE TABLE SupportType (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), Kind integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GTax
CREATE TABLE Tax (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), FiscalId varchar(255),
  ExternalRef varchar(255),
  PRIMARY KEY (CompanyCode, Code));
-- GTextField
CREATE TABLE TextField (
  CompanyCode varchar(255), PrintingFormat_Code varchar(255), InternalRef double precision,
  Label varchar(255), Info text, InfoCode integer NOT NULL DEFAULT 0,
  InfoType integer NOT NULL DEFAULT 0, TicketInfoType integer NOT NULL DEFAULT 0,
  DisplayFormat integer NOT NULL DEFAULT 0, Ticket_Code varchar(255), Ticket_CompanyCode varchar(255),
  Ticket_MinUnit integer NOT NULL DEFAULT 0, MoreInfo_Code varchar(255),
  MoreInfo_CompanyCode varchar(255), Advert_Code varchar(255), Advert_CompanyCode varchar(255),
  XPos smallint NOT NULL DEFAULT 0, YPos smallint NOT NULL DEFAULT 0, XDim smallint NOT NULL DEFAULT 0,
  YDim smallint NOT NULL DEFAULT 0, FrameWidth double precision, FrameHeight double precision,
  Alignment integer NOT NULL DEFAULT 0, LineAlignment integer NOT NULL DEFAULT 0,
  WritingDirection integer NOT NULL DEFAULT 0, Font varchar(255), Style integer NOT NULL DEFAULT 0,
  TextColor integer NOT NULL DEFAULT 0, BackColor integer NOT NULL DEFAULT 0,
  ULCase integer NOT NULL DEFAULT 0, FirstChar smallint NOT NULL DEFAULT 0,
  NumberOfChar smallint NOT NULL DEFAULT 0, AutoIncr integer NOT NULL DEFAULT 0,
  Editable boolean NOT NULL DEFAULT false,
  PRIMARY KEY (CompanyCode, PrintingFormat_Code, InternalRef));
-- GTicket
CREATE TABLE Ticket (
  Code varchar(255), CompanyCode varchar(255), MinUnit smallint NOT NULL DEFAULT 0,
  MaxUnit smallint NOT NULL DEFAULT 0, SortOrder integer NOT NULL DEFAULT 0,
  TType integer NOT NULL DEFAULT 0, UsedForStock boolean NOT NULL DEFAULT false, Label varchar(255),
  CustomerType_Code varchar(255), CustomerType_CompanyCode varchar(255), ProductType_Code varchar(255),
  ProductType_CompanyCode varchar(255), Unit_Code varchar(255), Unit_CompanyCode varchar(255),
  TomorrowSaleAllowed boolean NOT NULL DEFAULT false, ExternalRef varchar(255),
  Support_Code varchar(255), Support_CompanyCode varchar(255), TaxCode varchar(255),
  Tax_CompanyCode varchar(255), Calendar_Code varchar(255), Calendar_CompanyCode varchar(255),
  Calendar_Type integer NOT NULL DEFAULT 0, DefaultPrice boolean NOT NULL DEFAULT false,
  Duplicate boolean NOT NULL DEFAULT false, CDuplicate boolean NOT NULL DEFAULT false,
  CRetraining boolean NOT NULL DEFAULT false, CRetrainingType integer NOT NULL DEFAULT 0,
  CSupport_Code varchar(255), CSupport_CompanyCode varchar(255),
  CVariableSupport boolean NOT NULL DEFAULT false, VariableSupport boolean NOT NULL DEFAULT false,
  DepositAllowed boolean NOT NULL DEFAULT false, Discount boolean NOT NULL DEFAULT false,
  DuplicatePrintingFormat_Code varchar(255), DuplicatePrintingFormat_CompanyCode varchar(255),
  Duration integer NOT NULL DEFAULT 0, DurationUnit integer NOT NULL DEFAULT 0,
  EndSeason boolean NOT NULL DEFAULT false, LinkedCancelable boolean NOT NULL DEFAULT false,
  OnePrinting boolean NOT NULL DEFAULT false, PaylaterContractOver_Code varchar(255),
  PaylaterContractOver_CompanyCode varchar(255), PaylaterContractOver_Type integer NOT NULL DEFAULT 0,
  PaylaterContractRefund_Code varchar(255), PaylaterContractRefund_CompanyCode varchar(255),
  PaylaterContractRefund_Type integer NOT NULL DEFAULT 0,
  PermissionNumberOfUnits integer NOT NULL DEFAULT 0, PermissionType integer NOT NULL DEFAULT 0,
  PriceMode integer NOT NULL DEFAULT 0, Printable boolean NOT NULL DEFAULT false,
  ProrataPrice boolean NOT NULL DEFAULT false, RefundTicket_Code varchar(255),
  RefundTicket_CompanyCode varchar(255), RefundTicket_MinUnit integer NOT NULL DEFAULT 0,
  ReloadGroupTicket_Code varchar(255), ReloadGroupTicket_CompanyCode varchar(255),
  SaleValidityRule integer NOT NULL DEFAULT 0, Status integer NOT NULL DEFAULT 0,
  B2CRequired boolean NOT NULL DEFAULT false, Valid boolean NOT NULL DEFAULT false,
  ValidityDate timestamp, ValidityDateType integer NOT NULL DEFAULT 0,
  WithoutUsage boolean NOT NULL DEFAULT false,
  PRIMARY KEY (CompanyCode, Code, MinUnit));
-- GUnit
CREATE TABLE Unit (
  Code varchar(255), CompanyCode varchar(255), Label varchar(255), ExternalRef varchar(255),
  RefUnit integer NOT NULL DEFAULT 0, NumberOfRefUnit integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code));
-- GValidity
CREATE TABLE Validity (
  Code varchar(255), CompanyCode varchar(255), Usage smallint NOT NULL DEFAULT 0, Label varchar(255),
  ExternalRef varchar(255), SortOrder integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code, Usage));

-- Options a company holds (GCompany.Allow) and rights a cashier holds (GCashier.Allow).
CREATE TABLE CompanyOption (CompanyCode varchar(255), Code varchar(255), PRIMARY KEY (CompanyCode, Code));
CREATE TABLE CashierRight (CompanyCode varchar(255), Cashier_Code varchar(255), RightCode varchar(255),
  PRIMARY KEY (CompanyCode, Cashier_Code, RightCode));
-- Companies a cash desk model (sale profile) serves, and price groups it sells.
CREATE TABLE CDMCompany (CashDeskModel_CompanyCode varchar(255), CashDeskModel_Code varchar(255),
  Company_Code varchar(255), IsDefault boolean NOT NULL DEFAULT false, PRIMARY KEY (CashDeskModel_CompanyCode, CashDeskModel_Code, Company_Code));
CREATE TABLE TmpCDMPriceGroup (CashDeskModel_CompanyCode varchar(255), CashDeskModel_Code varchar(255),
  PriceGroup_CompanyCode varchar(255), PriceGroup_Code varchar(255), PriceGroup_Sale boolean NOT NULL DEFAULT true,
  PRIMARY KEY (CashDeskModel_CompanyCode, CashDeskModel_Code, PriceGroup_CompanyCode, PriceGroup_Code));
-- The tickets a cash desk model sells (through its price groups), one row per usage (unit count) of each.
CREATE VIEW TmpCDMTicket AS
  SELECT DISTINCT M.CashDeskModel_CompanyCode, M.CashDeskModel_Code, P.Ticket_CompanyCode, P.Ticket_Code, P.Ticket_MinUnit, U.Ticket_Usage
  FROM TmpCDMPriceGroup M
  JOIN ParamTicket P ON P.PriceGroup_CompanyCode = M.PriceGroup_CompanyCode AND P.PriceGroup_Code = M.PriceGroup_Code
  JOIN Ticket T ON T.CompanyCode = P.Ticket_CompanyCode AND T.Code = P.Ticket_Code AND T.MinUnit = P.Ticket_MinUnit
  CROSS JOIN LATERAL generate_series(T.MinUnit::integer, GREATEST(T.MinUnit, T.MaxUnit)::integer) AS U(Ticket_Usage);
-- Tickets of a group (GGroup.LinkTicket).
CREATE TABLE GroupTicket (CompanyCode varchar(255), Group_Type varchar(255), Group_Code varchar(255),
  Ticket_Code varchar(255), Ticket_MinUnit smallint NOT NULL, PRIMARY KEY (CompanyCode, Group_Type, Group_Code, Ticket_Code, Ticket_MinUnit));
-- Rates of a tax from a date on.
CREATE TABLE TaxPeriod (CompanyCode varchar(255), Tax_Code varchar(255), StartDate timestamp NOT NULL,
  Rate double precision NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Tax_Code, StartDate));
-- Labels of the data objects in other languages (Kind = the object's table, ObjectKey = its key but the company).
CREATE TABLE LocalizedLabel (Kind varchar(255), CompanyCode varchar(255), ObjectKey varchar(255),
  Language integer NOT NULL, Label varchar(255) DEFAULT '', PRIMARY KEY (Kind, CompanyCode, ObjectKey, Language));
-- What is linked to a ticket, for its own settings (PriceGroup_* null) or in a price group
-- (GTicket/GParamTicket.LinkTicket, LinkSupport, LinkMoreInfo, LinkPrintingFormat); Id keeps the order.
CREATE TABLE LinkTicket (Id serial PRIMARY KEY, PriceGroup_CompanyCode varchar(255), PriceGroup_Code varchar(255),
  Ticket_CompanyCode varchar(255), Ticket_Code varchar(255), Ticket_MinUnit smallint NOT NULL DEFAULT 0,
  Link_CompanyCode varchar(255), Link_Code varchar(255), Link_MinUnit smallint NOT NULL DEFAULT 0, LinkType integer NOT NULL DEFAULT 0,
  OnMainTicket boolean NOT NULL DEFAULT false, FreeLink boolean NOT NULL DEFAULT false, BindToUnitUsage boolean NOT NULL DEFAULT false,
  Quantity smallint NOT NULL DEFAULT 1, PrintPhoto boolean NOT NULL DEFAULT false, Control boolean NOT NULL DEFAULT false);
CREATE TABLE TicketSupport (Id serial PRIMARY KEY, PriceGroup_CompanyCode varchar(255), PriceGroup_Code varchar(255),
  Ticket_CompanyCode varchar(255), Ticket_Code varchar(255), Ticket_MinUnit smallint NOT NULL DEFAULT 0,
  SupportType integer NOT NULL DEFAULT 0, Support_CompanyCode varchar(255), Support_Code varchar(255));
CREATE TABLE TicketMoreInfo (Id serial PRIMARY KEY, PriceGroup_CompanyCode varchar(255), PriceGroup_Code varchar(255),
  Ticket_CompanyCode varchar(255), Ticket_Code varchar(255), Ticket_MinUnit smallint NOT NULL DEFAULT 0,
  MoreInfo_CompanyCode varchar(255), MoreInfo_Code varchar(255), Prompt boolean NOT NULL DEFAULT false, Control boolean NOT NULL DEFAULT false,
  StartDate timestamp, EndDate timestamp, Usage smallint NOT NULL DEFAULT 0, Position smallint NOT NULL DEFAULT 0, Mips boolean NOT NULL DEFAULT false);
CREATE TABLE TicketPrintingFormat (Id serial PRIMARY KEY, PriceGroup_CompanyCode varchar(255), PriceGroup_Code varchar(255),
  Ticket_CompanyCode varchar(255), Ticket_Code varchar(255), Ticket_MinUnit smallint NOT NULL DEFAULT 0,
  PFType integer NOT NULL DEFAULT 0, PrintingFormat_CompanyCode varchar(255), PrintingFormat_Code varchar(255));
-- Stock movements of the papers (tickets stock): received into the central stock (CashDeskCode '') or
-- sent to a cash desk; written by the stock program (not part of the project), read by the stock reports.
CREATE TABLE PaperMovement (CompanyCode varchar(255), Paper_Code varchar(255), CashDeskCode varchar(255) NOT NULL DEFAULT '',
  MovementDate timestamp NOT NULL, Quantity integer NOT NULL, FirstNumber integer NOT NULL DEFAULT 0, LastNumber integer NOT NULL DEFAULT 0);

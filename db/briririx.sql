-- The export configuration database of 002_BririRix (DSN BririRix, ini [Database] BririRix):
-- batches of exports, their table exports, lines and columns, limits and criteria, translation
-- tables and number counters, every row under its CompanyCode. Enumerations are stored as their
-- numbers (GDeclaration), flags as booleans.

CREATE TABLE Batch (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  Label varchar(255),
  BatchPath varchar(255),
  BatchPathLine varchar(20),
  AppendFile boolean NOT NULL DEFAULT false,
  AllowAutomatic boolean NOT NULL DEFAULT false,
  TraceLevel integer NOT NULL DEFAULT 0,
  ArchivePath varchar(255),
  LastEndDate timestamp,
  DefaultStartDate integer NOT NULL DEFAULT 0,
  DefaultEndDate integer NOT NULL DEFAULT 0,
  DefaultStartDateOffset integer NOT NULL DEFAULT 0,
  DefaultEndDateOffset integer NOT NULL DEFAULT 0,
  ShellCmd varchar(255),
  CultureName varchar(20),
  EncodingMode integer NOT NULL DEFAULT 0,
  MailAlert boolean NOT NULL DEFAULT false,
  PRIMARY KEY (CompanyCode, Code)
);

CREATE TABLE Export (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  Label varchar(255),
  GroupTableExp boolean NOT NULL DEFAULT false,
  PRIMARY KEY (CompanyCode, Code)
);

-- The exports of a batch, in run order.
CREATE TABLE BatchExport (
  CompanyCode varchar(20) NOT NULL,
  Batch_Code varchar(20) NOT NULL,
  Export_Code varchar(20) NOT NULL,
  NumOrder integer NOT NULL
);

-- Who is mailed about a batch (ExportCode = the batch's code): MailUsage for the alert mail,
-- MailResult for the result mail (GData.GCashier.EMailAdvertType).
CREATE TABLE MailConfig (
  CompanyCode varchar(20) NOT NULL,
  ExportCode varchar(20) NOT NULL,
  UserCode varchar(20) NOT NULL,
  MailUsage integer NOT NULL DEFAULT 0,
  MailResult integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, ExportCode, UserCode)
);

-- A table export: what one export type writes through a line, filtered by a limit.
CREATE TABLE TableExp (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  Label varchar(255),
  TypeExp integer NOT NULL DEFAULT 0,
  WorkingDate integer NOT NULL DEFAULT 0,
  "offset" integer NOT NULL DEFAULT 0,
  Line_Code varchar(20),
  Limit_Code varchar(20),
  HeadLineType integer NOT NULL DEFAULT 0,
  StartSectionTag varchar(255),
  EndSectionTag varchar(255),
  PRIMARY KEY (CompanyCode, Code)
);

-- The table exports of an export, in run order.
CREATE TABLE ExportTableExp (
  CompanyCode varchar(20) NOT NULL,
  Export_Code varchar(20) NOT NULL,
  TableExp_Code varchar(20) NOT NULL,
  NumOrder integer NOT NULL
);

-- A line (the layout of the lines written) and its columns.
CREATE TABLE Line (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  Label varchar(255),
  TypeExp integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code)
);

CREATE TABLE ColExp (
  CompanyCode varchar(20) NOT NULL,
  Line_Code varchar(20) NOT NULL,
  NumOrder integer NOT NULL,
  RefInfo_Code integer NOT NULL,
  Translation_Code varchar(20),
  Operation integer NOT NULL DEFAULT 0,
  LateFunction integer NOT NULL DEFAULT 0,
  EarlyFunction integer NOT NULL DEFAULT 0,
  Sort integer NOT NULL DEFAULT 0,
  Visible boolean NOT NULL DEFAULT true,
  Val varchar(255),
  SizeMin integer NOT NULL DEFAULT 0,
  SizeMax integer NOT NULL DEFAULT 0,
  AllowEmpty boolean NOT NULL DEFAULT true,
  AllowZero boolean NOT NULL DEFAULT true,
  FormatCol varchar(255),
  Comment varchar(255),
  NumCounter_Code varchar(20),
  BalancingGroup boolean NOT NULL DEFAULT false,
  PRIMARY KEY (CompanyCode, Line_Code, NumOrder)
);

-- A limit (a filter) and its criteria (GDeclaration.ERefCriteria, EComparison).
CREATE TABLE "limit" (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  Label varchar(255),
  Comment varchar(255),
  PRIMARY KEY (CompanyCode, Code)
);

CREATE TABLE LimitCriteria (
  CompanyCode varchar(20) NOT NULL,
  Limit_Code varchar(20) NOT NULL,
  Criteria integer NOT NULL,
  Comparison integer NOT NULL,
  Val varchar(255)
);

-- A translation table of the values of one reference field.
CREATE TABLE Translation (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  Label varchar(255),
  RefInfo_Code integer NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code)
);

CREATE TABLE TranslationItem (
  CompanyCode varchar(20) NOT NULL,
  Translation_Code varchar(20) NOT NULL,
  Val varchar(255) NOT NULL,
  ValTrans varchar(255)
);

CREATE TABLE NumCounter (
  CompanyCode varchar(20) NOT NULL,
  Code varchar(20) NOT NULL,
  Label varchar(255),
  CurrentValue double precision NOT NULL DEFAULT 0,
  EndValue double precision NOT NULL DEFAULT 0,
  StepValue double precision NOT NULL DEFAULT 1,
  Comment varchar(255),
  PRIMARY KEY (CompanyCode, Code)
);

-- The work database of 002_BririRix (DSN GReportExport, ini [WorkDatabase] GReportExport). A
-- batch run makes its tables Tmp and Sort itself, each time; ReportLine holds the columns of the
-- line being printed.

-- The run's CREATE TABLE spells a date column Datetime.
CREATE DOMAIN Datetime AS timestamp;

CREATE TABLE ReportLine (
  NumOrder integer,
  RefInfo_Code integer,
  RefInfo_Label varchar(255),
  Translation_Code varchar(20),
  Operation_Label varchar(255),
  LateFunction_Label varchar(255),
  EarlyFunction_Label varchar(255),
  Sort_Label varchar(255),
  Val varchar(255),
  FormatCol varchar(255),
  SizeMin integer,
  SizeMax integer,
  Visible boolean,
  AllowZero boolean,
  AllowEmpty boolean,
  BalancingGroup boolean,
  Comment varchar(255)
);

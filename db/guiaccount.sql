-- The accounting program's report models (005_GUIAccount, DSN GUIAccount = [Database] GUIAccount
-- of ini\GUIAccount.ini): each saved model of a report book and its criteria (GMGUIAccount).
CREATE TABLE Report (
  CompanyCode varchar(10) NOT NULL,
  RType integer NOT NULL,
  Code varchar(20) NOT NULL,
  Label varchar(100),
  Detail boolean NOT NULL DEFAULT false,
  "check" boolean NOT NULL DEFAULT false,
  Check2 boolean NOT NULL DEFAULT false,
  CumulType integer NOT NULL DEFAULT 0,
  CumulType2 integer NOT NULL DEFAULT 0,
  CumulType3 integer NOT NULL DEFAULT 0,
  CalendarCode varchar(20),
  PRIMARY KEY (CompanyCode, RType, Code)
);

CREATE TABLE ReportCriteria (
  Report_CompanyCode varchar(10) NOT NULL,
  Report_Type integer NOT NULL,
  Report_Code varchar(20) NOT NULL,
  InternalRef varchar(40) NOT NULL,
  Criteria integer NOT NULL,
  Egality boolean NOT NULL DEFAULT true,
  CValue varchar(255),
  CriteriaType integer NOT NULL DEFAULT 0,
  StatCode varchar(40),
  Label varchar(255),
  PRIMARY KEY (Report_CompanyCode, Report_Type, Report_Code, InternalRef),
  FOREIGN KEY (Report_CompanyCode, Report_Type, Report_Code) REFERENCES Report (CompanyCode, RType, Code)
);

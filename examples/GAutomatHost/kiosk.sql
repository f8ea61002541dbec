-- Try data of the example kiosk (run.sh): company SKI with its automat cash desk K1 (model KIOSK,
-- automat user AUT), payment types, the euro, two price groups (STD, LOW) and three tickets: a
-- day pass DAY (sold with its insurance INS printed on it), the insurance INS alone, and NIGHT,
-- a night pass sold only in the periods of calendar NIGHTS (none now). Tickets are printed on
-- paper (support PAPER) with the printing format TK. Loaded anew at each run.
DELETE FROM Company WHERE Code = 'SKI';
DO $$ DECLARE t text; BEGIN
  FOREACH t IN ARRAY ARRAY['Cashier','CashDesk','CashDeskModel','PaymentType','TCurrency','CustomerType','ProductType',
      'Unit','Validity','Tax','TaxPeriod','Support','PriceGroup','Ticket','PrintingFormat','TextField','Calendar',
      'PeriodType','Period','GroupTicket','TGroup'] LOOP
    EXECUTE format('DELETE FROM %I WHERE CompanyCode = %L', lower(t), 'SKI');
  END LOOP;
END $$;
DELETE FROM ParamTicket WHERE PriceGroup_CompanyCode = 'SKI';
DELETE FROM Price WHERE PriceGroup_CompanyCode = 'SKI';
DELETE FROM TmpCDMPriceGroup WHERE CashDeskModel_CompanyCode = 'SKI';
DELETE FROM LinkTicket WHERE Ticket_CompanyCode = 'SKI';
DELETE FROM TicketPrintingFormat WHERE Ticket_CompanyCode = 'SKI';

INSERT INTO Company (Code, Name) VALUES ('SKI', 'Snow Peak Resort');
-- The configuration is the database's one row: the kiosk's season, payment types and currency.
INSERT INTO Config (Id, StartDate, EndDate, CashPayment_Code, CashPayment_CompanyCode, TermPayment_Code, TermPayment_CompanyCode,
    MainCurrency_Code, MainCurrency_CompanyCode, ReservedPriceGroup_Code)
  VALUES (1, now() - interval '60 days', now() + interval '180 days', 'CASH', 'SKI', 'TERM', 'SKI', 'EUR', 'SKI', 'FREE')
  ON CONFLICT (Id) DO UPDATE SET StartDate = EXCLUDED.StartDate, EndDate = EXCLUDED.EndDate, CashPayment_Code = EXCLUDED.CashPayment_Code,
    CashPayment_CompanyCode = EXCLUDED.CashPayment_CompanyCode, TermPayment_Code = EXCLUDED.TermPayment_Code,
    TermPayment_CompanyCode = EXCLUDED.TermPayment_CompanyCode, MainCurrency_Code = EXCLUDED.MainCurrency_Code,
    MainCurrency_CompanyCode = EXCLUDED.MainCurrency_CompanyCode, ReservedPriceGroup_Code = EXCLUDED.ReservedPriceGroup_Code;
INSERT INTO TCurrency (Code, CompanyCode, Label, CodeAlpha, CodeIso, CFormat, Rate, CurrencyPrecision, CashPrecision)
  VALUES ('EUR', 'SKI', 'Euro', 'EUR', 'EUR', '0.00', 1, 0.01, 0.01);
INSERT INTO PaymentType (Code, CompanyCode, Label) VALUES ('CB', 'SKI', 'Bank card'), ('CASH', 'SKI', 'Cash'), ('TERM', 'SKI', 'On account');
INSERT INTO Cashier (Code, CompanyCode, Name, Password) VALUES ('AUT', 'SKI', 'Kiosk', 'kiosk');
INSERT INTO CashDeskModel (Code, CompanyCode, Label, Valid) VALUES ('KIOSK', 'SKI', 'Kiosk', true);
INSERT INTO CashDesk (Code, CompanyCode, Label, TypeCode, AutomatType, AutomatUserCode, AutomatCaskDeskModelCode,
    AutomatPaymentType, AutomatCashPaymentType, AutomatLanguage1, AutomatLanguage2, AutomatLanguage3, AutomatLanguage4,
    AutomatLanguage5, AutomatLanguage6)
  VALUES ('K1', 'SKI', 'Kiosk 1', 32, 1, 'AUT', 'KIOSK', 'CB', 'CASH', 2, 0, -1, -1, -1, -1);
INSERT INTO CustomerType (Code, CompanyCode, Label, AgeMin, AgeMax) VALUES ('ADU', 'SKI', 'Adult', 16, 99);
INSERT INTO ProductType (Code, CompanyCode, Label) VALUES ('PASS', 'SKI', 'Lift pass'), ('SERV', 'SKI', 'Service');
INSERT INTO Unit (Code, CompanyCode, Label, RefUnit, NumberOfRefUnit) VALUES ('DAY', 'SKI', 'day', 2, 1);
INSERT INTO Validity (Code, CompanyCode, Usage, Label) VALUES ('DAY', 'SKI', 1, 'One day');
INSERT INTO Tax (Code, CompanyCode, Label, FiscalId) VALUES ('VAT', 'SKI', 'VAT 20%', 'A');
INSERT INTO TaxPeriod (CompanyCode, Tax_Code, StartDate, Rate) VALUES ('SKI', 'VAT', '2000-01-01', 20);
INSERT INTO Support (Code, CompanyCode, Label) VALUES ('PAPER', 'SKI', 'Paper ticket');
INSERT INTO PriceGroup (Code, CompanyCode, Label, SortOrder) VALUES ('STD', 'SKI', 'Standard', 1), ('LOW', 'SKI', 'Low season', 2);
INSERT INTO TmpCDMPriceGroup (CashDeskModel_CompanyCode, CashDeskModel_Code, PriceGroup_CompanyCode, PriceGroup_Code)
  VALUES ('SKI', 'KIOSK', 'SKI', 'STD'), ('SKI', 'KIOSK', 'SKI', 'LOW');
INSERT INTO Calendar (Code, CompanyCode, Type, Label) VALUES ('NIGHTS', 'SKI', 0, 'Night skiing evenings');
INSERT INTO PeriodType (Code, CompanyCode, Calendar_Code, Calendar_Type, Label) VALUES ('OPEN', 'SKI', 'NIGHTS', 0, 'Open');
INSERT INTO Period (CompanyCode, Calendar_Code, Calendar_Type, PeriodType_Code, StartDate, EndDate)
  VALUES ('SKI', 'NIGHTS', 0, 'OPEN', now() - interval '30 days', now() - interval '29 days');

INSERT INTO Ticket (Code, CompanyCode, MinUnit, MaxUnit, SortOrder, Label, CustomerType_Code, CustomerType_CompanyCode,
    ProductType_Code, ProductType_CompanyCode, Unit_Code, Unit_CompanyCode, Support_Code, Support_CompanyCode, TaxCode,
    Tax_CompanyCode, Duration, DurationUnit, ValidityDateType, Printable, Valid, PriceMode, SaleValidityRule,
    Calendar_Code, Calendar_CompanyCode, Calendar_Type)
  VALUES ('DAY', 'SKI', 1, 1, 1, 'Day pass', 'ADU', 'SKI', 'PASS', 'SKI', 'DAY', 'SKI', 'PAPER', 'SKI', 'VAT', 'SKI', 1, 2, 1, true, true, 0, 0, NULL, NULL, 0),
         ('INS', 'SKI', 1, 1, 2, 'Insurance', 'ADU', 'SKI', 'SERV', 'SKI', 'DAY', 'SKI', 'PAPER', 'SKI', 'VAT', 'SKI', 1, 2, 1, true, true, 0, 0, NULL, NULL, 0),
         ('NIGHT', 'SKI', 1, 1, 3, 'Night skiing', 'ADU', 'SKI', 'PASS', 'SKI', 'DAY', 'SKI', 'PAPER', 'SKI', 'VAT', 'SKI', 1, 2, 1, true, true, 0, 2, 'NIGHTS', 'SKI', 0);
-- Each price group sells the tickets with their own settings.
INSERT INTO ParamTicket (PriceGroup_Code, PriceGroup_CompanyCode, Ticket_Code, Ticket_CompanyCode, Ticket_MinUnit, CompanyCode,
    Support_Code, Support_CompanyCode, TaxCode, Tax_CompanyCode, Duration, DurationUnit, ValidityDateType, Printable, Valid,
    PriceMode, SaleValidityRule, Calendar_Code, Calendar_CompanyCode, Calendar_Type)
  SELECT G.Code, 'SKI', T.Code, 'SKI', T.MinUnit, 'SKI', T.Support_Code, T.Support_CompanyCode, T.TaxCode, T.Tax_CompanyCode,
    T.Duration, T.DurationUnit, T.ValidityDateType, T.Printable, T.Valid, T.PriceMode, T.SaleValidityRule, T.Calendar_Code,
    T.Calendar_CompanyCode, T.Calendar_Type
  FROM Ticket T, PriceGroup G WHERE T.CompanyCode = 'SKI' AND G.CompanyCode = 'SKI' AND NOT (G.Code = 'LOW' AND T.Code = 'NIGHT');
INSERT INTO Price (PriceGroup_Code, PriceGroup_CompanyCode, Ticket_Code, Ticket_CompanyCode, Ticket_MinUnit, Currency_Code, Currency_CompanyCode, Price)
  VALUES ('STD', 'SKI', 'DAY', 'SKI', 1, 'EUR', 'SKI', 45), ('STD', 'SKI', 'INS', 'SKI', 1, 'EUR', 'SKI', 3),
         ('STD', 'SKI', 'NIGHT', 'SKI', 1, 'EUR', 'SKI', 20), ('LOW', 'SKI', 'DAY', 'SKI', 1, 'EUR', 'SKI', 38),
         ('LOW', 'SKI', 'INS', 'SKI', 1, 'EUR', 'SKI', 3);
-- The day pass takes the insurance with it, printed on its ticket.
INSERT INTO LinkTicket (PriceGroup_CompanyCode, PriceGroup_Code, Ticket_CompanyCode, Ticket_Code, Ticket_MinUnit, Link_CompanyCode,
    Link_Code, Link_MinUnit, LinkType, OnMainTicket, Quantity)
  SELECT 'SKI', Code, 'SKI', 'DAY', 1, 'SKI', 'INS', 1, 0, true, 1 FROM PriceGroup WHERE CompanyCode = 'SKI';
INSERT INTO PrintingFormat (Code, CompanyCode, Label, Support_Code, Support_CompanyCode, PrinterType_Code)
  VALUES ('TK', 'SKI', 'Paper ticket', 'PAPER', 'SKI', 26);
INSERT INTO TicketPrintingFormat (PriceGroup_CompanyCode, PriceGroup_Code, Ticket_CompanyCode, Ticket_Code, Ticket_MinUnit, PFType,
    PrintingFormat_CompanyCode, PrintingFormat_Code)
  SELECT 'SKI', PriceGroup_Code, 'SKI', Ticket_Code, Ticket_MinUnit, 0, 'SKI', 'TK' FROM ParamTicket WHERE PriceGroup_CompanyCode = 'SKI';
-- The ticket: company, title, validity, price, ticket and control numbers (GData.GDeclaration.EInfoCode).
INSERT INTO TextField (CompanyCode, PrintingFormat_Code, InternalRef, Label, InfoCode, YPos)
  VALUES ('SKI', 'TK', 1, 'Company', 12, 1), ('SKI', 'TK', 2, 'Title', 45, 2), ('SKI', 'TK', 3, 'From', 42, 3),
         ('SKI', 'TK', 4, 'To', 20, 4), ('SKI', 'TK', 5, 'Price', 28, 5), ('SKI', 'TK', 6, 'Number', 8, 6);

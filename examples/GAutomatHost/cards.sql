-- Try data of the example kiosk's card sales (run.sh, after kiosk.sql): key card products sold
-- on the kiosk's external antenna: a key card day pass KDAY (in STD), its extension KEXT (a
-- second day, in the extension price group EXT, through KDAY's reload group RELOAD) and the
-- pay-later account ticket ACCT (5 units reloaded on KDAY's permission); cash desk K1 reloads
-- in STD, extends in EXT and reloads pay-later accounts.
INSERT INTO Support (Code, CompanyCode, Label) VALUES ('KEYCARD', 'SKI', 'Key card');
INSERT INTO PriceGroup (Code, CompanyCode, Label, SortOrder) VALUES ('EXT', 'SKI', 'Extensions', 3);
INSERT INTO TGroup (Code, CompanyCode, GroupType_Code, Label) VALUES ('RELOAD', 'SKI', 'RELOAD', 'Day pass extensions');
INSERT INTO Ticket (Code, CompanyCode, MinUnit, MaxUnit, SortOrder, Label, CustomerType_Code, CustomerType_CompanyCode,
    ProductType_Code, ProductType_CompanyCode, Unit_Code, Unit_CompanyCode, Support_Code, Support_CompanyCode, TaxCode,
    Tax_CompanyCode, Duration, DurationUnit, ValidityDateType, Printable, Valid, PriceMode, PermissionNumberOfUnits,
    ReloadGroupTicket_Code, ReloadGroupTicket_CompanyCode, PaylaterContractOver_Code, PaylaterContractOver_CompanyCode, PaylaterContractOver_Type)
  VALUES ('KDAY', 'SKI', 1, 1, 4, 'Key card day pass', 'ADU', 'SKI', 'PASS', 'SKI', 'DAY', 'SKI', 'KEYCARD', 'SKI', 'VAT', 'SKI', 1, 2, 1, true, true, 0, 0, 'RELOAD', 'SKI', 'ACCT', 'SKI', 1),
         ('KEXT', 'SKI', 1, 1, 5, 'Extra day', 'ADU', 'SKI', 'PASS', 'SKI', 'DAY', 'SKI', 'KEYCARD', 'SKI', 'VAT', 'SKI', 2, 2, 1, true, true, 0, 0, NULL, NULL, NULL, NULL, 0),
         ('ACCT', 'SKI', 1, 1, 6, 'Pay-later units', 'ADU', 'SKI', 'SERV', 'SKI', 'DAY', 'SKI', 'KEYCARD', 'SKI', 'VAT', 'SKI', 1, 2, 1, true, true, 0, 5, NULL, NULL, NULL, NULL, 0);
INSERT INTO GroupTicket (CompanyCode, Group_Type, Group_Code, Ticket_Code, Ticket_MinUnit) VALUES ('SKI', 'RELOAD', 'RELOAD', 'KEXT', 1);
INSERT INTO ParamTicket (PriceGroup_Code, PriceGroup_CompanyCode, Ticket_Code, Ticket_CompanyCode, Ticket_MinUnit, CompanyCode,
    Support_Code, Support_CompanyCode, TaxCode, Tax_CompanyCode, Duration, DurationUnit, ValidityDateType, Printable, Valid,
    PriceMode, PermissionNumberOfUnits, ReloadGroupTicket_Code, ReloadGroupTicket_CompanyCode, PaylaterContractOver_Code,
    PaylaterContractOver_CompanyCode, PaylaterContractOver_Type)
  SELECT G, 'SKI', T.Code, 'SKI', 1, 'SKI', T.Support_Code, T.Support_CompanyCode, T.TaxCode, T.Tax_CompanyCode, T.Duration,
    T.DurationUnit, T.ValidityDateType, T.Printable, T.Valid, T.PriceMode, T.PermissionNumberOfUnits, T.ReloadGroupTicket_Code,
    T.ReloadGroupTicket_CompanyCode, T.PaylaterContractOver_Code, T.PaylaterContractOver_CompanyCode, T.PaylaterContractOver_Type
  FROM Ticket T, unnest(ARRAY['STD', 'EXT']) G WHERE T.CompanyCode = 'SKI' AND T.Code IN ('KDAY', 'KEXT', 'ACCT');
INSERT INTO Price (PriceGroup_Code, PriceGroup_CompanyCode, Ticket_Code, Ticket_CompanyCode, Ticket_MinUnit, Currency_Code, Currency_CompanyCode, Price)
  VALUES ('STD', 'SKI', 'KDAY', 'SKI', 1, 'EUR', 'SKI', 47), ('STD', 'SKI', 'KEXT', 'SKI', 1, 'EUR', 'SKI', 40),
         ('STD', 'SKI', 'ACCT', 'SKI', 1, 'EUR', 'SKI', 25), ('EXT', 'SKI', 'KDAY', 'SKI', 1, 'EUR', 'SKI', 47),
         ('EXT', 'SKI', 'KEXT', 'SKI', 1, 'EUR', 'SKI', 35), ('EXT', 'SKI', 'ACCT', 'SKI', 1, 'EUR', 'SKI', 25);
-- Key cards are encoded by the kiosk's encoder (printer type 26) or on its antenna (type 17).
INSERT INTO PrintingFormat (Code, CompanyCode, Label, Support_Code, Support_CompanyCode, PrinterType_Code)
  VALUES ('KC26', 'SKI', 'Key card', 'KEYCARD', 'SKI', 26), ('KC17', 'SKI', 'Key card on the antenna', 'KEYCARD', 'SKI', 17);
INSERT INTO TicketPrintingFormat (PriceGroup_CompanyCode, PriceGroup_Code, Ticket_CompanyCode, Ticket_Code, Ticket_MinUnit, PFType,
    PrintingFormat_CompanyCode, PrintingFormat_Code)
  SELECT 'SKI', P.PriceGroup_Code, 'SKI', P.Ticket_Code, 1, 0, 'SKI', F
  FROM ParamTicket P, unnest(ARRAY['KC26', 'KC17']) F WHERE P.PriceGroup_CompanyCode = 'SKI' AND P.Ticket_Code IN ('KDAY', 'KEXT', 'ACCT');
INSERT INTO TextField (CompanyCode, PrintingFormat_Code, InternalRef, Label, InfoCode, YPos)
  SELECT 'SKI', F, N, L, C, N FROM unnest(ARRAY['KC26', 'KC17']) F,
    (VALUES (1, 'Title', 45), (2, 'From', 42), (3, 'To', 20), (4, 'Price', 28)) AS X(N, L, C);
UPDATE CashDesk SET AReloadEnabled = true, AutomatReloadPriceGroupCode = 'STD', AReloadPGroup_CompanyCode = 'SKI',
    AExtensionEnabled = true, AutomatExtensionPriceGroupCode = 'EXT', AExtensionPGroup_CompanyCode = 'SKI', APayLaterEnabled = true
  WHERE CompanyCode = 'SKI' AND Code = 'K1';
INSERT INTO PaymentType (Code, CompanyCode, Label) VALUES ('WEB', 'SKI', 'Web shop credit');

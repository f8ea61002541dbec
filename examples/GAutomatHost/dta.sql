-- Try data of the example kiosk's DTA run (run.sh, after kiosk.sql), in the main database: what
-- importing the contractor's catalogue CAT1 would have written (004_GDTAImport): its price
-- category PC-STD as price group DTA of the kiosk, consumer category C-ADULT as the adult type,
-- and its day pass P-DAY as ticket DDAY printed on paper; the kiosk sells the contractor's price
-- group only. Its prices are the contractor's.
UPDATE CustomerType SET ExternalRef = 'CAT1|C-ADULT' WHERE CompanyCode = 'SKI' AND Code = 'ADU';
INSERT INTO PriceGroup (Code, CompanyCode, Label, ExternalRef, SortOrder) VALUES ('DTA', 'SKI', 'Contractor prices', 'CAT1|PC-STD', 4);
DELETE FROM TmpCDMPriceGroup WHERE CashDeskModel_CompanyCode = 'SKI' AND CashDeskModel_Code = 'KIOSK';
INSERT INTO TmpCDMPriceGroup (CashDeskModel_CompanyCode, CashDeskModel_Code, PriceGroup_CompanyCode, PriceGroup_Code) VALUES ('SKI', 'KIOSK', 'SKI', 'DTA');
INSERT INTO Ticket (Code, CompanyCode, MinUnit, MaxUnit, SortOrder, Label, ExternalRef, CustomerType_Code, CustomerType_CompanyCode,
    ProductType_Code, ProductType_CompanyCode, Unit_Code, Unit_CompanyCode, Support_Code, Support_CompanyCode, TaxCode,
    Tax_CompanyCode, Duration, DurationUnit, ValidityDateType, Printable, Valid, PriceMode)
  VALUES ('DDAY', 'SKI', 1, 1, 7, 'Resort day pass', 'CAT1|P-DAY', 'ADU', 'SKI', 'PASS', 'SKI', 'DAY', 'SKI', 'PAPER', 'SKI', 'VAT', 'SKI', 1, 2, 1, true, true, 0);
INSERT INTO ParamTicket (PriceGroup_Code, PriceGroup_CompanyCode, Ticket_Code, Ticket_CompanyCode, Ticket_MinUnit, CompanyCode, ExternalRef,
    Support_Code, Support_CompanyCode, TaxCode, Tax_CompanyCode, Duration, DurationUnit, ValidityDateType, Printable, Valid, PriceMode)
  VALUES ('DTA', 'SKI', 'DDAY', 'SKI', 1, 'SKI', 'CAT1|P-DAY', 'PAPER', 'SKI', 'VAT', 'SKI', 1, 2, 1, true, true, 0);
INSERT INTO TicketPrintingFormat (PriceGroup_CompanyCode, PriceGroup_Code, Ticket_CompanyCode, Ticket_Code, Ticket_MinUnit, PFType,
    PrintingFormat_CompanyCode, PrintingFormat_Code) VALUES ('SKI', 'DTA', 'SKI', 'DDAY', 1, 0, 'SKI', 'TK');

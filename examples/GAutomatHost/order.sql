-- Try data of the example kiosk's card sales in the CRM database (run.sh, after crm.sql):
-- the web shop order WEB-1 of client CL1: one day pass (price group STD) to issue at the kiosk.
DELETE FROM SMIOrder WHERE CompanyCode = 'SKI';
DELETE FROM SOOrder WHERE CompanyCode = 'SKI';
DELETE FROM TOrder WHERE CompanyCode = 'SKI';
INSERT INTO TOrder (CompanyCode, Code, WorkTable, ExternalRef, Client_Code, OrderDate) VALUES ('SKI', 'ORD1', 0, 'WEB-1', 'CL1', now());
INSERT INTO SOOrder (InternalRef, MainInternalRef, CompanyCode, Order_Code, WorkTable, ClientCompanyCode, Client_Code, PriceGroupCode,
    TicketCode, TicketUsage, Quantity, TicketPrice, StartValidityDate)
  VALUES (1001, 0, 'SKI', 'ORD1', 0, 'SKI', 'CL1', 'STD', 'DAY', 1, 1, 45, now());

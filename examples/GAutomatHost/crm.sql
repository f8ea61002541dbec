-- Try data of the example kiosk's card sales in the CRM database (run.sh, with cards.sql): the
-- privilege card C100 of a club member (price group STD, 2 of 10 tickets taken), the more-infos
-- that keep a card's data on a sale, the CRM settings of company SKI (web orders are paid by
-- the credit payment type WEB), and the web shop order WEB-1 of client CL1: one day pass (price
-- group STD) to issue at the kiosk.
DELETE FROM SMIOrder WHERE CompanyCode = 'SKI';
DELETE FROM SOOrder WHERE CompanyCode = 'SKI';
DELETE FROM TOrder WHERE CompanyCode = 'SKI';
DELETE FROM MoneticCard WHERE OwnerCompanyCode = 'SKI';
DELETE FROM CardMoreInfo WHERE CompanyCode = 'SKI';
DELETE FROM CConfig WHERE CompanyCode = 'SKI';
DELETE FROM Client WHERE CompanyCode = 'SKI';
INSERT INTO Client (CompanyCode, Code, Name, Surname, Sex) VALUES ('SKI', 'CL1', 'Martin', 'Anna', 'F');
INSERT INTO MoneticCard (OwnerCompanyCode, CardNumber, CardType, PriceGroupCompanyCode, PriceGroupCode, ClientCompanyCode, ClientCode,
    EndValidity, MinQuantity, MaxQuantity, TotQuantity, BddMaxQuantity, BddMaxPerDay)
  VALUES ('SKI', 'C100', 3, 'SKI', 'STD', 'SKI', 'CL1', now() + interval '90 days', 1, 10, 2, 10, 2);
INSERT INTO CardMoreInfo (CompanyCode, CardMoreInfo, MoreInfoCode)
  VALUES ('SKI', 'OwnerCompanyCode', 'CARDOWN'), ('SKI', 'CardType', 'CARDTYPE'), ('SKI', 'CardNumber', 'CARDNUM');
INSERT INTO CConfig (CompanyCode, OrderCreditPaymentType, OCreditPayment_CompanyCode) VALUES ('SKI', 'WEB', 'SKI');
INSERT INTO TOrder (CompanyCode, Code, WorkTable, ExternalRef, Client_Code, OrderDate) VALUES ('SKI', 'ORD1', 0, 'WEB-1', 'CL1', now());
INSERT INTO SOOrder (InternalRef, MainInternalRef, CompanyCode, Order_Code, WorkTable, ClientCompanyCode, Client_Code, PriceGroupCode,
    TicketCode, TicketUsage, Quantity, TicketPrice, StartValidityDate)
  VALUES (1001, 0, 'SKI', 'ORD1', 0, 'SKI', 'CL1', 'STD', 'DAY', 1, 1, 45, now());

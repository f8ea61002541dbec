-- Try data of the example kiosk's card sales in the CRM database (run.sh, with cards.sql): the
-- privilege card C100 of a club member (price group STD, 2 of 10 tickets taken), the more-infos
-- that keep a card's data on a sale, and the CRM settings of company SKI (web orders are paid
-- by the credit payment type WEB; their orders: order.sql).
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

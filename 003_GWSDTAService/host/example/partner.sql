-- Try data for the example (demo.sh): contractor RES, its partner P1 with contract C1
-- (ClientId client1, UserName shop, Password secret), a catalogue and one published ticket.
DELETE FROM Config WHERE CompanyCode = 'RES';
DELETE FROM Partner WHERE CompanyCode = 'RES';
DELETE FROM PartnerContract WHERE Contract_CompanyCode = 'RES';
DELETE FROM TicketCatalogue WHERE Contract_CompanyCode = 'RES';
DELETE FROM Contractor WHERE CompanyCode = 'RES';
DELETE FROM PublishedTicket WHERE Contract_CompanyCode = 'RES';
INSERT INTO Config VALUES ('RES', 0);
INSERT INTO Partner VALUES ('RES', 'P1', 'Travel shop', 'P1-ANON', 'CD1');
INSERT INTO PartnerContract VALUES ('RES', 'C1', 'RES', 'P1', 'client1', 'shop', 'secret');
INSERT INTO TicketCatalogue VALUES ('RES', 'C1', '<Catalog><Id>CAT1</Id><Name>Winter</Name><Products><Product><Id>DAY</Id><Name>Day pass</Name></Product></Products><ConsumerCategories><Category><Id>ADULT</Id><Name>Adult</Name></Category></ConsumerCategories><PriceCategories><Category><Id>STD</Id><Name>Standard</Name></Category></PriceCategories></Catalog>');
INSERT INTO Contractor VALUES ('RES', '<Contractor><Id>RES</Id><Name>Ski resort</Name><DefaultCurrency>EUR</DefaultCurrency><DefaultLanguageCode>en</DefaultLanguageCode></Contractor>');
INSERT INTO PublishedTicket VALUES ('RES', 'C1', 'DAY', 'ADULT', 'STD', 'AC-DAY', 1);

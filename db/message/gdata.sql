-- GData's texts (GD.MMessage, DSN GMGData): domain 1 = language names (GD.GetLanguageString,
-- codes of GDeclaration.EListLanguage; -1 = the text used when a language has none);
-- domain 60 = the contract types of the contract customers (ContractCustomer.ContractType; the
-- criteria lists of the report books and the exports); domain 65 = the client card types
-- (CardType of the card sales: 0 countermark, 3 club, 4 shareholder, 8 multi-leisure, as the card
-- books number them; the exports' client card type criterion).
SELECT message_source('gmgdata');
INSERT INTO gmgdata.Message (Domain, Code, Message) VALUES
  (1, -1, 'Language'), (1, 0, 'Français'), (1, 1, 'Español'), (1, 2, 'English'), (1, 3, 'Deutsch'),
  (1, 4, 'Italiano'), (1, 5, 'Nederlands'), (1, 6, 'Português'), (1, 7, 'Dansk'),
  (60, 0, 'No contract type'), (60, 1, 'Contract type 1'), (60, 2, 'Contract type 2'), (60, 3, 'Contract type 3'),
  (65, 0, 'Countermark card'), (65, 3, 'Club card'), (65, 4, 'Shareholder card'), (65, 8, 'Multi-leisure card');

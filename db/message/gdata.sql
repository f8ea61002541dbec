-- GData's texts (GD.MMessage, DSN GMGData): domain 1 = language names (GD.GetLanguageString,
-- codes of GDeclaration.EListLanguage; -1 = the text used when a language has none).
SELECT message_source('gmgdata');
INSERT INTO gmgdata.Message (Domain, Code, Message) VALUES
  (1, -1, 'Language'), (1, 0, 'Français'), (1, 1, 'Español'), (1, 2, 'English'), (1, 3, 'Deutsch'),
  (1, 4, 'Italiano'), (1, 5, 'Nederlands'), (1, 6, 'Português'), (1, 7, 'Dansk');

-- Texts of 001_GAutomat (GGlobal.MMessage, DSN GMGAutomat from LocalIni\GAutomat.ini [Database]
-- Message): domain 2 = EAutomatDomain.DomMisc, code 0 = EDomMisc.EPayment, the word before the
-- payment type in a payment operation's label.
SELECT message_source('gmgautomat');
INSERT INTO gmgautomat.Message (Domain, Code, Message) VALUES
  (2, 0, 'Payment');

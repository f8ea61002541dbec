-- GInvoicing's texts (GI.MMessage, DSN GMGInvoicing): domain 12 = kinds of invoice payment (Payment.PType).
SELECT message_source('gmginvoicing');
INSERT INTO gmginvoicing.Message (Domain, Code, Message) VALUES
  (12, 0, 'Payment'), (12, 1, 'Credit'), (12, 2, 'Refund');

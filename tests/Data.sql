-- Test data, one day a test. Dates are written 'yyyy-MM-dd HH:mm:ss'.
INSERT INTO dbo.Article VALUES (1, '3012345678901'), (2, '12345678'), (3, NULL);
-- 2026-03-02: register 1 (code 001), two tickets
INSERT INTO dbo.Caisse VALUES (1, 1, '2026-03-02 00:00:00', 150.00, 1, '2026-03-02 19:00:00', NULL);
INSERT INTO dbo.Ticket VALUES (10, 1, '2026-03-02 14:30:05'), (11, 1, '2026-03-02 09:00:00');
INSERT INTO dbo.TicketLigne VALUES (100, 10, 1, 2, 18.00, 2.00), (101, 10, NULL, 1, -5.00, NULL), (102, 10, 2, 1, 3.50, -3.50), (110, 11, 1, 1, -12.00, 0.00), (111, 11, 2, 1, 3.50, NULL);
INSERT INTO dbo.TicketReglement VALUES (100, 10, 30.00), (101, 10, 20.00), (110, 11, -12.00);
-- 2026-03-03: a register missing from Caisses.txt
INSERT INTO dbo.Caisse VALUES (2, 99, '2026-03-03 00:00:00', 0, 0, NULL, NULL);
-- 2026-03-04: register 2 (code 002), exported twice
INSERT INTO dbo.Caisse VALUES (3, 2, '2026-03-04 00:00:00', 0, 1, NULL, NULL);
INSERT INTO dbo.Ticket VALUES (30, 3, '2026-03-04 10:00:00');
INSERT INTO dbo.TicketLigne VALUES (300, 30, 2, 1, 4.00, 0.00);
INSERT INTO dbo.TicketReglement VALUES (300, 30, 4.00);
-- 2026-03-05: an article with no EAN
INSERT INTO dbo.Caisse VALUES (4, 1, '2026-03-05 00:00:00', 0, 1, NULL, NULL);
INSERT INTO dbo.Ticket VALUES (40, 4, '2026-03-05 10:00:00');
INSERT INTO dbo.TicketLigne VALUES (400, 40, 3, 1, 4.00, 0.00);
-- 2026-03-06: a line with quantite 0
INSERT INTO dbo.Caisse VALUES (5, 1, '2026-03-06 00:00:00', 0, 1, NULL, NULL);
INSERT INTO dbo.Ticket VALUES (50, 5, '2026-03-06 10:00:00');
INSERT INTO dbo.TicketLigne VALUES (500, 50, 1, 0, 4.00, 0.00);
-- 2026-03-09 and 2026-03-10: exports sent by FTP
INSERT INTO dbo.Caisse VALUES (6, 2, '2026-03-09 00:00:00', 0, 1, NULL, NULL), (7, 1, '2026-03-10 00:00:00', 0, 1, NULL, NULL);
INSERT INTO dbo.Ticket VALUES (60, 6, '2026-03-09 10:00:00'), (70, 7, '2026-03-10 10:00:00');
INSERT INTO dbo.TicketLigne VALUES (600, 60, 1, 1, 4.00, 0.00), (700, 70, 1, 1, 4.00, 0.00);
INSERT INTO dbo.TicketReglement VALUES (600, 60, 4.00), (700, 70, 4.00);

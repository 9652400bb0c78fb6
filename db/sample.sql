-- Sample data for tries and tests: one hospital, two HoCodes (HO01 with portal settings, HO02
-- without) and receipts covering each payment mode, the refunds and an advance refund.
INSERT INTO hospital VALUES (1, 'City Care Hospital', '1 Hospital Road, Bengaluru 560001', '080 2222 3333', 2);

INSERT INTO users VALUES ('U01', 'anita'), ('PORTAL', 'Portal User');
INSERT INTO portal_settings VALUES ('HO01', 'PORTAL');

INSERT INTO salutation VALUES (1, 'Mr.'), (2, 'Mrs');
INSERT INTO patient VALUES
    ('P0001', 1, 'ramesh kumar', '45Y', 'M', '12, MG Road, ', 'Indiranagar, ', 'Bengaluru ', '560038', '9845012345', 'ABCDE1234F'),
    ('P0002', 2, 'LAKSHMI devi', '38Y', 'F', '7 Lake View, ', 'Mysuru', '', '', '9900011122', 'PQRSX6789K');
INSERT INTO doctor VALUES ('D01', 'suresh rao');
INSERT INTO ip_admission VALUES ('IP0001', 'P0001', 'D01'), ('IP0002', 'P0002', 'D01');
INSERT INTO counter VALUES ('C01', 'IP Counter 1');

INSERT INTO bill VALUES
    ('B0001', '2026-11-20 10:15:00', 'I'),
    ('B0002', '2026-11-22 16:40:00', 'I'),
    ('A0001', '2026-11-18 09:00:00', 'A');

INSERT INTO ip_receipt (ir_slno, ir_no, ird_date, ip_no, dm_no, cn_code, usc_code, irc_desc, irn_amount, irn_discount)
VALUES (1, 'IPR0001', '2026-11-25 14:30:00', 'IP0001', 'B0001', 'C01', 'U01', 'Pharmacy balance', 45, 5),
       (3, 'IPR0003', '2026-11-26 11:05:00', 'IP0001', 'B0001', 'C01', 'U01', 'Room charges', 850, 0);

-- Cheque, card and bank transfer on one receipt: rows numbered 1 to 3.
INSERT INTO ip_receipt (ir_slno, ir_no, ird_date, ip_no, dm_no, cn_code, usc_code, irc_desc, irn_cheque, irc_chqno, ird_chqdate, irc_bank,
                        irn_card, irc_cardno, ird_cardexpdt, irc_cardname, irn_neft, irc_neftrefno, ird_neftdate, irc_neftbank)
VALUES (2, 'IPR0002', '2026-11-27 12:00:00', 'IP0002', 'B0002', 'C01', 'U01', 'Part payment', 12000, 'CHQ556677', '2026-11-26', 'Canara Bank',
        2345.50, 'XXXX4321', '2029-08-31', 'VISA', 10000, 'NEFT99887766', '2026-11-27', 'State Bank');

INSERT INTO ip_receipt (ir_slno, ir_no, ird_date, ip_no, dm_no, cn_code, usc_code, irc_desc, irn_refcheq, irc_refchqno, ird_refchqdt, irc_refbank)
VALUES (4, 'IPR0004', '2026-11-28 15:20:00', 'IP0002', 'B0002', 'C01', 'U01', 'Excess paid', 345678.50, 'RCH112233', '2026-11-28', 'HDFC Bank');

INSERT INTO ip_receipt (ir_slno, ir_no, ird_date, ip_no, dm_no, cn_code, usc_code, irc_desc, irn_refcard, irc_refcardno, ird_refcardexpdt, irc_refcardname)
VALUES (5, 'IPR0005', '2026-11-29 10:10:00', 'IP0001', 'B0001', 'C01', 'U01', 'Card refund', 2500, 'XXXX9876', '2028-12-25', 'MASTER');

INSERT INTO ip_receipt (ir_slno, ir_no, ird_date, ip_no, dm_no, cn_code, usc_code, irc_desc, irn_balance)
VALUES (6, 'IPR0006', '2026-11-30 17:45:00', 'IP0001', 'A0001', 'C01', 'U01', 'Advance returned', 5000);

INSERT INTO ip_receipt (ir_slno, ir_no, ird_date, ip_no, dm_no, cn_code, usc_code, irc_desc, irn_neft, irc_neftrefno, ird_neftdate, irc_neftbank)
VALUES (7, 'IPR0007', '2026-12-01 13:00:00', 'IP0002', 'B0002', 'C01', 'U01', 'Final settlement', 23456789, 'NEFT11223344', '2026-12-01', 'Axis Bank');

-- Seed rows: job roles, users (password "welnono" for each), the bank, branches, menus with the
-- 17 report screens, rights, captions, messages, and the accounts the letters print.

INSERT INTO sam_jobrole VALUES
  ('BM',  'Branch Manager'),
  ('CLK', 'Loans Clerk'),
  ('AUD', 'Auditor');

INSERT INTO gen_bank VALUES (1, 'Sample Co-operative Bank Ltd', 'Sample Banking Group', 'Correspondence Reports');

INSERT INTO gen_branch VALUES
  ('101', 1, 'Main Branch', '12 Station Road', 'Fort', 'Mumbai', '400001', '2025-03-31', 'INR', 'en'),
  ('102', 1, 'Market Yard', '4 Market Yard Road', 'Gultekdi', 'Pune', '411037', '2025-03-31', 'INR', 'en');

INSERT INTO sam_user VALUES
  ('manager', encode(sha256(convert_to('welnono', 'UTF8')), 'hex'), 'Anil Deshpande', 'BM',  '101'),
  ('clerk',   encode(sha256(convert_to('welnono', 'UTF8')), 'hex'), 'Sunita Rao',     'CLK', '101'),
  ('auditor', encode(sha256(convert_to('welnono', 'UTF8')), 'hex'), 'Vikram Joshi',   'AUD', '102');

INSERT INTO gen_report VALUES
  ('IndBndIss',            'Indemnity Bond Issue',          '~/Correspondence/Xsl/Letter.xsl'),
  ('JLNotice1',            'Jewel Loan Notice 1',           '~/Correspondence/Xsl/Letter.xsl'),
  ('JLNotice2',            'Jewel Loan Notice 2',           '~/Correspondence/Xsl/Letter.xsl'),
  ('LON_ExpInt',           'Loan Expiry Intimation',        '~/Correspondence/Xsl/Letter.xsl'),
  ('LckCorrLckrRentRmndr', 'Locker Rent Reminder',          '~/Correspondence/Xsl/Letter.xsl'),
  ('LglOpn',               'Legal Opinion Covering Letter', '~/Correspondence/Xsl/Letter.xsl'),
  ('LoanClaimPetn',        'Loan Claim Petition',           '~/Correspondence/Xsl/Letter.xsl'),
  ('LonArcFilPerm',        'Loan ARC Filing Permission',    '~/Correspondence/Xsl/Letter.xsl'),
  ('LonCorrArbFiling',     'Arbitration Filing Notice',     '~/Correspondence/Xsl/Letter.xsl'),
  ('LonCorrEP',            'Execution Petition Filing',     '~/Correspondence/Xsl/Letter.xsl'),
  ('LonForeclosePerm',     'Loan Foreclosure Permission',   '~/Correspondence/Xsl/Letter.xsl'),
  ('LonRemndrNotice1',     'Loan Reminder Notice 1',        '~/Correspondence/Xsl/Letter.xsl'),
  ('LonRemndrNotice2',     'Loan Reminder Notice 2',        '~/Correspondence/Xsl/Letter.xsl'),
  ('LonRemndrNotice3',     'Loan Reminder Notice 3',        '~/Correspondence/Xsl/Letter.xsl'),
  ('LonSecurtReq',         'Securitisation Request',        '~/Correspondence/Xsl/Letter.xsl'),
  ('OTSProposal',          'One Time Settlement Proposal',  '~/Correspondence/Xsl/Letter.xsl'),
  ('RemitConfirm',         'Remit Confirm',                 '~/Correspondence/Xsl/Letter.xsl');

INSERT INTO sam_menu (mnu_id, parent_id, mnu_type, mnu_name, menu_path, link) VALUES
  ('M0000', NULL,    'M', 'Main Menu',      'Main Menu',                    '/UI_login.aspx'),
  ('M1000', 'M0000', 'M', 'Correspondence', 'Main Menu > Correspondence',   '/UI_login.aspx');

INSERT INTO sam_menu (mnu_id, parent_id, mnu_type, mnu_name, menu_path, scr_id, scr_acronym, link, report_id, sort_order)
SELECT m.mid, 'M1000', 'S', r.report_title, 'Correspondence > ' || r.report_title, m.scr, m.acr,
       '/WELNONO/' || m.page || '.aspx', r.report_id, m.ord
FROM (VALUES
  ('M1001', 'S1001', 'IBI',  'UL_IndBndIss_Rpt',            'IndBndIss',             1),
  ('M1002', 'S1002', 'JLN1', 'UL_JLNotice1_Rpt',            'JLNotice1',             2),
  ('M1003', 'S1003', 'JLN2', 'UL_JLNotice2_Rpt',            'JLNotice2',             3),
  ('M1004', 'S1004', 'LEI',  'UL_LON_ExpInt_Rpt',           'LON_ExpInt',            4),
  ('M1005', 'S1005', 'LRR',  'UL_LckCorrLckrRentRmndr_Rpt', 'LckCorrLckrRentRmndr',  5),
  ('M1006', 'S1006', 'LOC',  'UL_LglOpn_Rpt',               'LglOpn',                6),
  ('M1007', 'S1007', 'LCP',  'UL_LoanClaimPetn_Rpt',        'LoanClaimPetn',         7),
  ('M1008', 'S1008', 'ARC',  'UL_LonArcFilPerm_Rpt',        'LonArcFilPerm',         8),
  ('M1009', 'S1009', 'AFN',  'UL_LonCorrArbFiling_Rpt',     'LonCorrArbFiling',      9),
  ('M1010', 'S1010', 'EPF',  'UL_LonCorrEP_Rpt',            'LonCorrEP',            10),
  ('M1011', 'S1011', 'LFP',  'UL_LonForeclosePerm_Rpt',     'LonForeclosePerm',     11),
  ('M1012', 'S1012', 'RN1',  'UL_LonRemndrNotice1_Rpt',     'LonRemndrNotice1',     12),
  ('M1013', 'S1013', 'RN2',  'UL_LonRemndrNotice2',         'LonRemndrNotice2',     13),
  ('M1014', 'S1014', 'RN3',  'UL_LonRemndrNotice3_Rpt',     'LonRemndrNotice3',     14),
  ('M1015', 'S1015', 'SRQ',  'UL_LonSecurtReq_Rpt',         'LonSecurtReq',         15),
  ('M1016', 'S1016', 'OTS',  'UL_OTSProposal_Rpt',          'OTSProposal',          16),
  ('M1017', 'S1017', 'RMC',  'UL_RemitConfirm_Rpt',         'RemitConfirm',         17)
) AS m(mid, scr, acr, page, rpt, ord)
JOIN gen_report r ON r.report_id = m.rpt;

-- The manager may use every report; the clerk the reminders, notices and the locker letter;
-- the auditor none.
INSERT INTO sam_rights SELECT 'BM', mnu_id, 'LPE' FROM sam_menu WHERE mnu_type = 'S';
INSERT INTO sam_rights SELECT 'CLK', mnu_id, 'LP' FROM sam_menu
  WHERE mnu_id IN ('M1002', 'M1003', 'M1004', 'M1005', 'M1012', 'M1013', 'M1014');

-- Page titles by menu id
INSERT INTO gen_resource SELECT mnu_id || '_PGCaption', 'en', 'CAPTION', mnu_name FROM sam_menu WHERE mnu_type = 'S';

INSERT INTO gen_message VALUES
  ('S001', 'en', 'Process',     'Job role {0} has no rights for the screen {1}.'),
  ('V100', 'en', 'Validations', '{0} is to be entered.'),
  ('V101', 'en', 'Validations', '{0} {1} does not exist.'),
  ('V102', 'en', 'Validations', '{0} {1} does not exist in branch {2} for product {3}.'),
  ('P101', 'en', 'Process',     'No letter is defined for the report code {0}.');

INSERT INTO gen_product VALUES
  ('SB', 'Savings Bank Deposit'),
  ('HL', 'Housing Loan'),
  ('PL', 'Personal Loan'),
  ('JL', 'Jewel Loan'),
  ('LK', 'Safe Deposit Locker');

INSERT INTO gen_customer VALUES
  ('C001', 'Ravi Kumar',    '21 Lake View Apartments', 'Powai',        'Mumbai', '400076'),
  ('C002', 'Meena Iyer',    '7 Temple Street',         'Dadar',        'Mumbai', '400014'),
  ('C003', 'Arjun Nair',    '3 Hill Road',             'Bandra West',  'Mumbai', '400050'),
  ('C004', 'Fatima Sheikh', '15 Garden Lane',          'Camp',         'Pune',   '411001');

INSERT INTO gen_advocate VALUES
  ('A01', 'K. Srinivasan', '2 Court Chambers', 'Fort', 'Mumbai'),
  ('A02', 'Leela Menon',   '9 Law Lane',       'Camp', 'Pune');

INSERT INTO acc_account VALUES
  ('101', 'HL', '1001', 'C001', '2019-06-15', 1875000.00),
  ('101', 'PL', '1002', 'C002', '2022-01-10',  96500.00),
  ('101', 'JL', '2001', 'C003', '2024-03-01', 150000.00),
  ('101', 'LK', '3001', 'C004', '2020-01-01',      0.00),
  ('101', 'SB', '4001', 'C001', '2015-08-20', 125000.00),
  ('102', 'HL', '1501', 'C002', '2021-09-01', 2210000.00);

INSERT INTO lon_loan VALUES
  ('101', 'HL', '1001', '2019-06-15', 2500000.00,  8.75, 22000.00, '2034-06-15', 66000.00, '2024-12-10'),
  ('101', 'PL', '1002', '2022-01-10',  300000.00, 12.50, 10000.00, '2025-01-10', 30000.00, '2024-11-10'),
  ('102', 'HL', '1501', '2021-09-01', 2400000.00,  9.10, 21500.00, '2041-09-01',     0.00, NULL);

INSERT INTO lck_locker VALUES ('101', 'LK', '3001', 'L-17', 'Medium', 3500.00, '2025-01-01');

INSERT INTO jwl_loan VALUES ('101', 'JL', '2001', '2024-03-01', '2 gold bangles, 1 gold chain', 45.500, 42.000, 150000.00, '2025-03-01');

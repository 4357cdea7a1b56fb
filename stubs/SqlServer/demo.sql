-- Demo rows for a run with the SQL Server stand-in. Company FOCUSDEMO0000000001 answers URL 127.0.0.1.
-- Logins: admin / admin123 (999999, every module and branch); oneil / imp'123 (101, import on branch 2).
-- Passwords are stored as modMain.Encrypt gives them; the mail password through modMain.Crypt.
-- Both branches have the token's PIN as key password; branch 1 mails through the SMTP server on 127.0.0.1:2525.
INSERT INTO company VALUES ('FOCUSDEMO0000000001', 'Focus Demo Logistics', '127.0.0.1', '2023-2024');
INSERT INTO Master_FinancYear VALUES (1, '2023-2024'), (2, '2024-2025'), (3, '2025-2026');
INSERT INTO Branch_Master VALUES ('FOCUSDEMO0000000001', 1, 'Mumbai'), ('FOCUSDEMO0000000001', 2, 'Chennai');
INSERT INTO Employee_Master VALUES (999999, 'Administrator', 'admin', 'r3fIc/DvH/mxvDBcXV+4hQ=='), (101, 'Ann O''Neil', 'oneil', '8vifc3a+IIp5xvvy2HplNQ==');
INSERT INTO ADMIN_ACCESSRIGHT VALUES (101, 591, 2, 1), (101, 773, 1, 0);
INSERT INTO Config VALUES ('FOCUSDEMO0000000001', 1, 'Digital_Key_Password', '123456'), ('FOCUSDEMO0000000001', 2, 'Digital_Key_Password', '123456');
INSERT INTO config_email VALUES ('FOCUSDEMO0000000001', 1, '127.0.0.1', 'focus@example.com', '4.<>/12 ', 0, 2525);
INSERT INTO flat_files (co_Code, br_Code, yCode, Module, Job_No, FlatFileName, FlatFileText, ICEGATEID, POF, isSubmitted, SubmittedBy) VALUES
 ('FOCUSDEMO0000000001', 1, '2023-2024', 'Export', 10, 'SB0010.sb', 'HREC ZZ SB 0010', 'FOCUSICE', 'INNSA1', 'Y', 999999),
 ('FOCUSDEMO0000000001', 1, '2023-2024', 'Export', 11, 'SB0011.sb', 'HREC ZZ SB 0011', 'FOCUSICE', 'INNSA1', 'N', NULL),
 ('FOCUSDEMO0000000001', 1, '2023-2024', 'Export', 12, 'SB0012.sb', 'HREC ZZ SB 0012', 'FOCUSICE', 'INMAA1', 'N', NULL),
 ('FOCUSDEMO0000000001', 1, '2024-2025', 'Export', 13, 'SB0013.sb', 'HREC ZZ SB 0013', 'FOCUSICE', 'INNSA1', 'N', NULL),
 ('FOCUSDEMO0000000001', 1, '2023-2024', 'Import', 21, 'BE0021.be', 'HREC ZZ BE 0021', 'FOCUSICE', 'INNSA1', 'N', NULL),
 ('FOCUSDEMO0000000001', 1, '2023-2024', 'Import', 22, 'BE0022.be', 'HREC ZZ BE 0022', 'FOCUSICE', 'INBOM4', 'N', NULL),
 ('FOCUSDEMO0000000001', 2, '2023-2024', 'Import', 31, 'BE0031.be', 'HREC ZZ BE 0031', 'FOCUSICE', 'INMAA1', 'N', NULL);
INSERT INTO i_document_header VALUES
 ('FOCUSDEMO0000000001', 1, '2023-2024', 11, 'SB/11', 'IEC0000011', '0', 'Sagar Exports'),
 ('FOCUSDEMO0000000001', 1, '2023-2024', 12, 'SB/12', 'IEC0000012', '0', 'Coastal Traders'),
 ('FOCUSDEMO0000000001', 1, '2024-2025', 13, 'SB/13', 'IEC0000013', '0', 'Deccan Mills');
INSERT INTO b_header VALUES
 ('FOCUSDEMO0000000001', 1, '2023-2024', 21, 'BE/21', 'IEC0000021', '1', 'Harbour Imports'),
 ('FOCUSDEMO0000000001', 1, '2023-2024', 22, 'BE/22', 'IEC0000022', '1', 'Western Foods'),
 ('FOCUSDEMO0000000001', 2, '2023-2024', 31, 'BE/31', 'IEC0000031', '2', 'Southern Steel');

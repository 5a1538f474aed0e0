-- Test data, loaded afresh before each run.
TRUNCATE hospital, multihospital, op_printerhead, pharmacycounter, item, itembatch, bill, billdetail, medreturn, medreturndetail, prescription;

INSERT INTO hospital VALUES ('H1', 'City Hospital', 2), ('H2', 'Town Hospital', 2);
INSERT INTO multihospital VALUES ('H1', 'N', NULL, 'N'), ('H2', 'Y', '32ABCDE1234F1Z5', 'N');
INSERT INTO op_printerhead VALUES (1, 2);
INSERT INTO pharmacycounter VALUES
    ('C1', 'H1', 'OU1', 'TIN123', 'DL-1', 'N', 50),
    ('C2', 'H1', 'OU1', 'TIN123', 'DL-2', 'F', 100),
    ('C3', 'H1', 'OU1', 'TIN123', 'DL-3', 'B', 100);

INSERT INTO item (it_code, itc_desc, itc_mrptype, itn_pack, itn_strip, pbc_itc_breakable, pbn_itn_breakqty, txn_salper) VALUES
    ('PARA', 'Paracetamol 500mg', 'S', 1, 10, 'N', 0, 0),
    ('AMOX', 'Amoxicillin 250mg', 'N', 1, 1, 'N', 0, 0);
INSERT INTO itembatch VALUES ('PARA', 'P01', '2027-08-31', 25.00), ('AMOX', 'A01', '2028-01-31', 12.35);

-- B1: 20 Paracetamol at 25.00 a strip of 10 and 3 Amoxicillin at 12.35, 87.55 in all.
INSERT INTO bill (bmc_slno, bm_no, bmc_billtype, phc_code, bmc_cacr, pt_no, hoc_ptname, doc_name, bmd_date) VALUES
    ('B1', 'PB/001', 'OP', 'C1', 'C', 'PT100', 'ravi kumar', 'Dr. Nair', '2026-12-01 10:30');
INSERT INTO billdetail (bmc_slno, bdn_slno, it_code, itc_batchno, bdn_qty, bdn_retqty, bdn_amount) VALUES
    ('B1', 1, 'PARA', 'P01', 20, 5, 50.00),
    ('B1', 2, 'AMOX', 'A01', 3, 0, 37.55);

-- B2: a bill with GST; B3: a complimentary bill; B4: 7 Amoxicillin, 86.45, for the counters' rounding; B5: more lines than a page holds.
INSERT INTO bill (bmc_slno, bm_no, bmc_billtype, phc_code, bmc_cacr, pt_no, hoc_ptname, doc_name, bmd_date) VALUES
    ('B2', 'PB/002', 'OP', 'C1', 'C', 'PT200', 'asha menon', 'Dr. Rao', '2026-12-03 09:00'),
    ('B3', 'PB/003', 'OP', 'C1', 'M', 'PT300', 'john paul', 'Dr. Nair', '2026-12-03 11:00'),
    ('B4', 'PB/004', 'OP', 'C1', 'C', 'PT400', 'meera das', 'Dr. Rao', '2026-12-04 12:00'),
    ('B5', 'PB/005', 'OP', 'C1', 'C', 'PT500', 'sunil roy', 'Dr. Rao', '2026-12-05 15:00');
INSERT INTO billdetail (bmc_slno, bdn_slno, it_code, itc_batchno, bdn_qty, bdn_amount, bdn_cgstper, bdn_cgstamt, bdn_sgstper, bdn_sgstamt) VALUES
    ('B2', 1, 'AMOX', 'A01', 4, 49.40, 6, 2.96, 6, 2.96),
    ('B3', 1, 'AMOX', 'A01', 2, 24.70, 0, 0, 0, 0),
    ('B4', 1, 'AMOX', 'A01', 7, 86.45, 0, 0, 0, 0),
    ('B5', 1, 'AMOX', 'A01', 1, 12.35, 0, 0, 0, 0),
    ('B5', 2, 'AMOX', 'A01', 1, 12.35, 0, 0, 0, 0),
    ('B5', 3, 'AMOX', 'A01', 1, 12.35, 0, 0, 0, 0),
    ('B5', 4, 'PARA', 'P01', 10, 25.00, 0, 0, 0, 0);

-- R1: 5 of B1's Paracetamol come back.
INSERT INTO medreturn (mrc_slno, mr_no, bmc_slno, mrc_cacr, mrc_taxonnet, mrd_date) VALUES ('R1', 'MR/001', 'B1', 'C', 'N', '2026-12-02');
INSERT INTO medreturndetail (mrc_slno, mrn_slno, it_code, itc_batchno, detlqty, detlmrnamount) VALUES ('R1', 1, 'PARA', 'P01', 5, 12.50);
-- R2: a complimentary return of 1 of B2's Amoxicillin, its CGST and SGST amounts below zero.
INSERT INTO medreturn (mrc_slno, mr_no, bmc_slno, mrc_cacr, mrc_taxonnet, mrd_date) VALUES ('R2', 'MR/002', 'B2', 'M', 'N', '2026-12-04');
INSERT INTO medreturndetail (mrc_slno, mrn_slno, it_code, itc_batchno, detlqty, detlmrnamount, mrn_cgstper, mrn_cgstamt, mrn_sgstper, mrn_sgstamt) VALUES
    ('R2', 1, 'AMOX', 'A01', 1, 12.35, 6, -0.74, 6, -0.74);

-- B6: a line with no sales tax; B7: 10 Amoxicillin, of which R3 takes 2 back with a 2.5% discount.
INSERT INTO bill (bmc_slno, bm_no, bmc_billtype, phc_code, bmc_cacr, pt_no, hoc_ptname, doc_name, bmd_date) VALUES
    ('B6', 'PB/006', 'OP', 'C1', 'C', 'PT600', 'lata iyer', 'Dr. Nair', '2026-12-06 10:00'),
    ('B7', 'PB/007', 'OP', 'C1', 'C', 'PT700', 'gopal rao', 'Dr. Rao', '2026-12-07 10:00');
INSERT INTO billdetail (bmc_slno, bdn_slno, it_code, itc_batchno, bdn_qty, bdn_retqty, bdn_amount, bmn_saletax) VALUES
    ('B6', 1, 'AMOX', 'A01', 2, 0, 24.70, NULL),
    ('B7', 1, 'AMOX', 'A01', 10, 2, 123.50, 0);
INSERT INTO medreturn (mrc_slno, mr_no, bmc_slno, mrc_cacr, mrc_taxonnet, mrd_date) VALUES ('R3', 'MR/003', 'B7', 'C', 'N', '2026-12-08');
INSERT INTO medreturndetail (mrc_slno, mrn_slno, it_code, itc_batchno, detlqty, detlmrnamount, mrn_disper) VALUES ('R3', 1, 'AMOX', 'A01', 2, 24.70, 2.5);

INSERT INTO prescription VALUES
    ('B1', 1, '2026-12-01', '1-0-1', '5', 'After food', 1, '500', 'mg', 'Oral', 'सुबह-शाम', 'खाने के बाद'),
    ('B1', 2, '2026-12-01', '1-1-1', '7', 'Before food', 1, '250', 'mg', 'Oral', NULL, NULL);

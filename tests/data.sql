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

-- R1: 5 of B1's Paracetamol come back.
INSERT INTO medreturn (mrc_slno, mr_no, bmc_slno, mrc_cacr, mrc_taxonnet, mrd_date) VALUES ('R1', 'MR/001', 'B1', 'C', 'N', '2026-12-02');
INSERT INTO medreturndetail (mrc_slno, mrn_slno, it_code, itc_batchno, detlqty, detlmrnamount) VALUES ('R1', 1, 'PARA', 'P01', 5, 12.50);

INSERT INTO prescription VALUES
    ('B1', 1, '2026-12-01', '1-0-1', '5', 'After food', 1, '500', 'mg', 'Oral', 'सुबह-शाम', 'खाने के बाद'),
    ('B1', 2, '2026-12-01', '1-1-1', '7', 'Before food', 1, '250', 'mg', 'Oral', NULL, NULL);

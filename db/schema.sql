-- The tables that the print page reads, their columns named as the page reads them.
-- Flags are text: Y/N; BMC_CACR/MRC_CACR I marks an inpatient's bill, M a complimentary one; PHC_RNDTYPE is N (nearest), F (up) or B (down).

CREATE TABLE hospital (
    hoc_code text PRIMARY KEY,
    hoc_name text NOT NULL,
    hon_decimal integer NOT NULL DEFAULT 2
);

-- The hospital's GST settings.
CREATE TABLE multihospital (
    mhc_hocode text PRIMARY KEY REFERENCES hospital,
    mhc_gst text NOT NULL DEFAULT 'N',
    mhc_gstin text,
    mhc_phtaxcalcinpatientmode text
);

-- Blank lines the printer takes before and after a bill.
CREATE TABLE op_printerhead (
    opn_billbackward integer NOT NULL,
    opn_billforward integer NOT NULL
);

CREATE TABLE pharmacycounter (
    phc_code text PRIMARY KEY,
    phc_hocode text REFERENCES hospital,
    phc_oucode text,
    phc_tinnumber text,
    phc_druglicno text,
    phc_rndtype text,
    phn_round numeric
);

-- ITC_MRPTYPE: N, the MRP is a unit's; B, a box's of ITN_PACK packs of ITN_STRIP; else a pack's of ITN_STRIP.
CREATE TABLE item (
    it_code text PRIMARY KEY,
    itc_desc text NOT NULL,
    itc_mrptype text NOT NULL,
    itn_pack numeric NOT NULL DEFAULT 1,
    itn_strip numeric NOT NULL DEFAULT 1,
    pbc_itc_breakable text NOT NULL DEFAULT 'N',
    pbn_itn_breakqty numeric NOT NULL DEFAULT 0,
    txn_salper numeric
);

CREATE TABLE itembatch (
    it_code text REFERENCES item,
    itc_batchno text,
    itd_expdate date,
    itn_mrp numeric NOT NULL,
    PRIMARY KEY (it_code, itc_batchno)
);

CREATE TABLE bill (
    bmc_slno text PRIMARY KEY,
    bm_no text NOT NULL,
    bmc_billtype text,
    phc_code text REFERENCES pharmacycounter,
    bmc_cacr text NOT NULL DEFAULT 'C',
    pt_no text,
    hoc_ptname text,
    doc_name text,
    bmd_date timestamp NOT NULL DEFAULT now(),
    bmn_printcount integer NOT NULL DEFAULT 0
);

-- A bill's lines; BDN_RETQTY and BDN_RETLOS are what has been returned of them.
CREATE TABLE billdetail (
    bmc_slno text REFERENCES bill,
    bdn_slno integer,
    it_code text,
    itc_batchno text,
    bdn_qty numeric NOT NULL DEFAULT 0,
    bdn_loose numeric NOT NULL DEFAULT 0,
    bdn_retqty numeric NOT NULL DEFAULT 0,
    bdn_retlos numeric NOT NULL DEFAULT 0,
    bdn_amount numeric NOT NULL DEFAULT 0,
    detdisamt numeric NOT NULL DEFAULT 0,
    bmn_saletax numeric DEFAULT 0,
    bmn_cess numeric NOT NULL DEFAULT 0,
    bdn_cgstper numeric NOT NULL DEFAULT 0,
    bdn_cgstamt numeric NOT NULL DEFAULT 0,
    bdn_sgstper numeric NOT NULL DEFAULT 0,
    bdn_sgstamt numeric NOT NULL DEFAULT 0,
    bdc_taxonnet text NOT NULL DEFAULT 'N',
    PRIMARY KEY (bmc_slno, bdn_slno),
    FOREIGN KEY (it_code, itc_batchno) REFERENCES itembatch
);

CREATE TABLE medreturn (
    mrc_slno text PRIMARY KEY,
    mr_no text NOT NULL,
    bmc_slno text REFERENCES bill,
    mrc_cacr text NOT NULL DEFAULT 'C',
    mrc_taxonnet text,
    mrd_date timestamp NOT NULL DEFAULT now()
);

CREATE TABLE medreturndetail (
    mrc_slno text REFERENCES medreturn,
    mrn_slno integer,
    it_code text,
    itc_batchno text,
    detlqty numeric NOT NULL DEFAULT 0,
    detlloose numeric NOT NULL DEFAULT 0,
    detlmrnamount numeric NOT NULL DEFAULT 0,
    detldiscamt numeric NOT NULL DEFAULT 0,
    mrn_saletax numeric NOT NULL DEFAULT 0,
    mrn_cess numeric NOT NULL DEFAULT 0,
    mrn_cgstper numeric NOT NULL DEFAULT 0,
    mrn_cgstamt numeric NOT NULL DEFAULT 0,
    mrn_sgstper numeric NOT NULL DEFAULT 0,
    mrn_sgstamt numeric NOT NULL DEFAULT 0,
    mrn_disper numeric NOT NULL DEFAULT 0,
    PRIMARY KEY (mrc_slno, mrn_slno),
    FOREIGN KEY (it_code, itc_batchno) REFERENCES itembatch
);

-- The prescription of a bill's line; the *REGLANG columns hold its dosage and remark in the regional language.
CREATE TABLE prescription (
    bmc_slno text,
    bdn_slno integer,
    drd_date date NOT NULL,
    frequency text,
    days text,
    remarks text,
    dosage numeric,
    strength text,
    uom text,
    route text,
    dsc_dosagereglang text,
    rmc_remarkreglang text,
    PRIMARY KEY (bmc_slno, bdn_slno),
    FOREIGN KEY (bmc_slno, bdn_slno) REFERENCES billdetail
);

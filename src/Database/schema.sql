-- Schema of the tabular lab-result view: only the tables and columns its data layer reads and writes.

CREATE TABLE doctor (
    do_code       varchar(20) PRIMARY KEY,
    do_name       varchar(100) NOT NULL
);

CREATE TABLE procedure_master (
    pd_code       varchar(20) PRIMARY KEY,
    ho_code       varchar(20) NOT NULL,
    pdc_desc      varchar(200) NOT NULL,
    pdc_reptype   varchar(1)
);

CREATE TABLE sub_test (
    tsc_pdcodesub varchar(20) PRIMARY KEY,
    alias_name    varchar(200),
    pro_dr_order  integer,
    tsc_units     varchar(40)
);

-- One row per sub-test result of a request line (bmc_slno, bmc_cnt).
CREATE TABLE lab_result (
    bmc_slno      integer NOT NULL,
    bmc_cnt       integer NOT NULL,
    pt_no         varchar(20) NOT NULL,
    do_code       varchar(20),
    pd_code       varchar(20) NOT NULL,
    tsc_pdcodesub varchar(20) NOT NULL,
    bmd_coll      timestamp(0) NOT NULL,
    tsc_result    text,
    tsn_result    numeric,
    tsc_normal    text,
    tsn_from_norm numeric,
    tsn_to_norm   numeric,
    panic_from    numeric,
    panic_to      numeric,
    viewed_docode varchar(20),
    PRIMARY KEY (bmc_slno, bmc_cnt, tsc_pdcodesub)
);

-- Normal values of sub-tests whose procedure has report type I.
CREATE TABLE normal_value (
    tsc_pdcodesub    varchar(20) NOT NULL,
    imm_normval_desc text,
    nrcval           text,
    imm_normval_from numeric,
    imm_normval_to   numeric
);

CREATE TABLE app_user (
    usc_code      varchar(20) PRIMARY KEY,
    usc_name      varchar(100) NOT NULL
);

CREATE TABLE portal_settings (
    ho_code             varchar(20) PRIMARY KEY,
    psc_defportaluscode varchar(20) NOT NULL
);

CREATE TABLE hospital_settings (
    show_timewise_tabresult boolean NOT NULL
);

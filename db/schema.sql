-- The tables and columns the IP receipt page reads.
CREATE TABLE hospital (
    hs_code     integer PRIMARY KEY,
    hsc_name    varchar(100) NOT NULL,
    hsc_address varchar(200),
    hsc_phone   varchar(40),
    hsn_decimal integer NOT NULL
);

CREATE TABLE users (
    usc_code varchar(20) PRIMARY KEY,
    usc_name varchar(60) NOT NULL
);

CREATE TABLE portal_settings (
    psc_hocode          varchar(20) PRIMARY KEY,
    psc_defportaluscode varchar(20) NOT NULL REFERENCES users
);

CREATE TABLE salutation (
    sa_code   integer PRIMARY KEY,
    sac_alias varchar(10) NOT NULL
);

CREATE TABLE patient (
    pt_no      varchar(20) PRIMARY KEY,
    sa_code    integer REFERENCES salutation,
    ptc_ptname varchar(100) NOT NULL,
    ptc_age    varchar(10),
    ptc_sex    varchar(10),
    ptc_loadd1 varchar(100),
    ptc_loadd2 varchar(100),
    ptc_loadd3 varchar(100),
    ptc_loadd4 varchar(100),
    ptc_mobile varchar(20),
    ptc_panno  varchar(20)
);

CREATE TABLE doctor (
    doc_code varchar(20) PRIMARY KEY,
    doc_name varchar(100) NOT NULL
);

CREATE TABLE ip_admission (
    ip_no    varchar(20) PRIMARY KEY,
    pt_no    varchar(20) NOT NULL REFERENCES patient,
    doc_code varchar(20) REFERENCES doctor
);

CREATE TABLE counter (
    cn_code varchar(20) PRIMARY KEY,
    cnname  varchar(60) NOT NULL
);

-- Bills; dmc_type 'A' is an advance bill.
CREATE TABLE bill (
    dm_no    varchar(20) PRIMARY KEY,
    dmd_date timestamp NOT NULL,
    dmc_type varchar(2) NOT NULL
);

CREATE TABLE ip_receipt (
    ir_slno          integer PRIMARY KEY,
    ir_no            varchar(20) NOT NULL,
    ird_date         timestamp NOT NULL,
    ip_no            varchar(20) NOT NULL REFERENCES ip_admission,
    dm_no            varchar(20) REFERENCES bill,
    cn_code          varchar(20) REFERENCES counter,
    usc_code         varchar(20) REFERENCES users,
    irc_desc         varchar(200),
    irn_amount       numeric(15,2) NOT NULL DEFAULT 0,
    irn_cheque       numeric(15,2) NOT NULL DEFAULT 0,
    irn_card         numeric(15,2) NOT NULL DEFAULT 0,
    irn_neft         numeric(15,2) NOT NULL DEFAULT 0,
    irn_balance      numeric(15,2) NOT NULL DEFAULT 0,
    irn_discount     numeric(15,2) NOT NULL DEFAULT 0,
    irn_refcheq      numeric(15,2) NOT NULL DEFAULT 0,
    irn_refcard      numeric(15,2) NOT NULL DEFAULT 0,
    irc_chqno        varchar(20),
    ird_chqdate      timestamp,
    irc_bank         varchar(60),
    irc_refchqno     varchar(20),
    ird_refchqdt     timestamp,
    irc_refbank      varchar(60),
    irc_cardno       varchar(20),
    ird_cardexpdt    timestamp,
    irc_cardname     varchar(60),
    irc_refcardno    varchar(20),
    ird_refcardexpdt timestamp,
    irc_refcardname  varchar(60),
    irc_neftrefno    varchar(30),
    ird_neftdate     timestamp,
    irc_neftbank     varchar(60)
);

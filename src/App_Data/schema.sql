-- Care desk schema (PostgreSQL). Dates are read day first: the page compares A.PTD_DOB with 'dd/MM/yyyy'.
DO $$ BEGIN EXECUTE format('ALTER DATABASE %I SET datestyle TO ''ISO, DMY''', current_database()); END $$;

CREATE TABLE hospitalsettings (
    web_image_path  varchar(200),
    pt_no_prefix    varchar(10),
    pt_no_length    integer   -- digits after the prefix
);

CREATE TABLE salutation (
    sa_code    varchar(10) PRIMARY KEY,
    sac_alias  varchar(20)
);

CREATE TABLE patient (
    pt_no            varchar(20) PRIMARY KEY,
    sa_code          varchar(10) REFERENCES salutation,
    ptc_ptname       varchar(100),
    ptc_sex          char(1),
    ptd_dob          date,
    ptc_mobile       varchar(25),
    ptc_email        varchar(70),
    ptc_nationality  varchar(40),
    ptc_civilcardno  varchar(50),
    ptc_photo        varchar(200)
);

CREATE TABLE doctor (
    do_code   varchar(20) PRIMARY KEY,
    doc_name  varchar(100),
    ho_code   varchar(10)
);

CREATE TABLE visitdetl (
    vsc_slno  integer PRIMARY KEY,
    pt_no     varchar(20) REFERENCES patient,
    do_code   varchar(20) REFERENCES doctor,
    vsd_date  timestamp,
    cv_slno   integer
);

CREATE TABLE ipadmiss (
    ip_no          varchar(20) PRIMARY KEY,
    pt_no          varchar(20) REFERENCES patient,
    do_code        varchar(20) REFERENCES doctor,
    ipd_admitdate  timestamp,
    vsc_slno       integer,
    cv_slno        integer,
    tr_slno        integer
);

CREATE TABLE userdoctor (
    usr_code  varchar(20),
    do_code   varchar(20) REFERENCES doctor,
    PRIMARY KEY (usr_code, do_code)
);

CREATE TABLE usermenu (
    ho_code         varchar(10),
    usr_code        varchar(20),
    cmenu_module    varchar(10),
    cmenu_type      varchar(10),
    cmenu_uniqueid  varchar(50)
);

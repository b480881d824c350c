-- The tables that the pre-catheterization page reads and writes.

CREATE TABLE patient (
    pt_no        varchar(20) PRIMARY KEY,
    ptc_ptname   varchar(100) NOT NULL,
    gender       varchar(1) NOT NULL,
    ptn_yearage  integer,
    ptn_monthage integer,
    ptn_dayage   integer
);

CREATE TABLE admission (
    ip_no           varchar(20) PRIMARY KEY,
    pt_no           varchar(20) NOT NULL REFERENCES patient,
    nursing_station varchar(50) NOT NULL,
    room_type       varchar(50) NOT NULL,
    rmc_desc        varchar(50),
    bed_number      varchar(20) NOT NULL
);

-- Height (cm) and weight (kg) taken by the nurses.
CREATE TABLE op_nursing (
    pt_no      varchar(20) NOT NULL REFERENCES patient,
    entry_date timestamp NOT NULL,
    opn_height numeric,
    opn_weight numeric
);

CREATE TABLE lab_result (
    pt_no           varchar(20) NOT NULL REFERENCES patient,
    test_code       varchar(20) NOT NULL,
    result_date     timestamp NOT NULL,
    test_char_res   varchar(100),
    test_num_result numeric,
    test_unit       varchar(20)
);

-- The checklist's procedures: a single test (test_code = pd_code) or a group of parts.
CREATE TABLE cath_procedure (
    pd_code varchar(20) PRIMARY KEY,
    slno    integer NOT NULL UNIQUE,
    testdet varchar(100) NOT NULL
);

CREATE TABLE cath_procedure_part (
    pd_code varchar(20) NOT NULL REFERENCES cath_procedure,
    slno    integer NOT NULL,
    grpcode varchar(20) NOT NULL,
    grpdesc varchar(100) NOT NULL,
    PRIMARY KEY (pd_code, slno)
);

-- pcc_descvalue: options "a|b|c", or a free-type row "...-...-...-words-...-...-words";
-- pcc_ctrltype: C for a "Y" tick, T for a remarks box.
CREATE TABLE cath_instruction (
    pcn_slno      integer PRIMARY KEY,
    slno          integer NOT NULL UNIQUE,
    pcc_desc      varchar(200) NOT NULL,
    pcc_descvalue varchar(200),
    pcc_ctrltype  varchar(1)
);

CREATE TABLE precath_investigation (
    pin_slno   serial PRIMARY KEY,
    pt_no      varchar(20) NOT NULL REFERENCES patient,
    ip_no      varchar(20) NOT NULL REFERENCES admission,
    do_code    varchar(20),
    p_height   numeric,
    p_weight   numeric,
    ho_code    varchar(20),
    user_code  varchar(20),
    entry_date timestamp NOT NULL,
    edit_date  timestamp NOT NULL
);

-- A ticked procedure (pin_pdcode set, pc_slno its Sl.No) or an instruction (pin_pdcode NULL, pc_slno its pcn_slno).
CREATE TABLE precath_investigation_detail (
    pin_slno      integer NOT NULL REFERENCES precath_investigation,
    pc_slno       integer NOT NULL,
    pin_pdcode    varchar(20),
    pin_values    varchar(1000),
    pic_nporemark varchar(500),
    pin_verify    varchar(1)
);

-- The hospital records that the treatment board reads (PostgreSQL). Column names are the ones the
-- page reads. Applying the file again leaves existing tables and rows as they are.

CREATE TABLE IF NOT EXISTS doctors (
    do_code       text PRIMARY KEY,
    doc_name      text NOT NULL,
    docsalutalias text NOT NULL DEFAULT 'Dr',
    dp_code       text,                           -- department
    speciality    text,
    toothnoinvgst text NOT NULL DEFAULT 'N'       -- 'Y' shows the Tooth column of investigations
);

-- The hospital's single settings row, with the panic limits of the vital signs (0 = no limit).
CREATE TABLE IF NOT EXISTS hospital_settings (
    id                    integer PRIMARY KEY DEFAULT 1 CHECK (id = 1),
    defaultunitoftemp     text NOT NULL DEFAULT 'F',
    showuserlog           boolean NOT NULL DEFAULT false,
    webimagepath          text NOT NULL DEFAULT 'file:///var/lib/emr/images',
    assessmentenabled     text NOT NULL DEFAULT 'N',
    temp_panic_min        numeric NOT NULL DEFAULT 95,
    temp_panic_max        numeric NOT NULL DEFAULT 104,
    pulse_panic_min       numeric NOT NULL DEFAULT 50,
    pulse_panic_max       numeric NOT NULL DEFAULT 120,
    resp_panic_min        numeric NOT NULL DEFAULT 10,
    resp_panic_max        numeric NOT NULL DEFAULT 30,
    sbp_panic_min         numeric NOT NULL DEFAULT 90,
    sbp_panic_max         numeric NOT NULL DEFAULT 160,
    dbp_panic_min         numeric NOT NULL DEFAULT 50,
    dbp_panic_max         numeric NOT NULL DEFAULT 100,
    spo2_panic_min        numeric NOT NULL DEFAULT 90,
    spo2_panic_max        numeric NOT NULL DEFAULT 100,
    weight_panic_min      numeric NOT NULL DEFAULT 0,
    weight_panic_max      numeric NOT NULL DEFAULT 0,
    height_panic_min      numeric NOT NULL DEFAULT 0,
    height_panic_max      numeric NOT NULL DEFAULT 0,
    hr_panic_min          numeric NOT NULL DEFAULT 50,
    hr_panic_max          numeric NOT NULL DEFAULT 120,
    headc_panic_min       numeric NOT NULL DEFAULT 0,
    headc_panic_max       numeric NOT NULL DEFAULT 0,
    birthweight_panic_min numeric NOT NULL DEFAULT 0,
    birthweight_panic_max numeric NOT NULL DEFAULT 0,
    crt_panic_min         numeric NOT NULL DEFAULT 0,
    crt_panic_max         numeric NOT NULL DEFAULT 0,
    bloodglucose_panic_min numeric NOT NULL DEFAULT 70,
    bloodglucose_panic_max numeric NOT NULL DEFAULT 200
);
INSERT INTO hospital_settings (id) VALUES (1) ON CONFLICT DO NOTHING;

-- A visit ('OP') or an admission ('IP').
CREATE TABLE IF NOT EXISTS visits (
    opn_key     serial PRIMARY KEY,
    pt_no       text NOT NULL,
    visitno     text,
    do_code     text NOT NULL REFERENCES doctors,
    opip        text NOT NULL DEFAULT 'OP',
    visittime   timestamp NOT NULL,
    consulttime timestamp,
    opc_diagn   text,                             -- free-text other diagnosis
    otheradv    text                              -- other advice
);

CREATE TABLE IF NOT EXISTS diagnoses (
    id        serial PRIMARY KEY,
    opn_key   integer NOT NULL REFERENCES visits,
    icd_code  text NOT NULL,
    icc_desc  text,
    icd_type  integer,
    icd_level integer NOT NULL DEFAULT 1          -- 1 primary, 2 secondary
);

CREATE TABLE IF NOT EXISTS vitals (
    id          serial PRIMARY KEY,
    pt_no       text NOT NULL,
    do_code     text,
    ent_date    timestamp NOT NULL,
    temperature numeric, pulse numeric, respiration numeric, sbp numeric, dbp numeric, spo2 numeric,
    weight numeric, height numeric, bmi numeric, bsa numeric, hr numeric, headc numeric,
    birthweight numeric, crt numeric, bglevel numeric
);

CREATE TABLE IF NOT EXISTS prescriptions (
    id               serial PRIMARY KEY,
    opn_key          integer NOT NULL REFERENCES visits,
    medicinename     text NOT NULL,
    externalmedicine text NOT NULL DEFAULT 'N',
    frequency        text,
    multifrequency   text,
    flagmultifreq    text NOT NULL DEFAULT 'N',
    periodtypedesc   text,
    remarks          text,
    total_qty        numeric
);

CREATE TABLE IF NOT EXISTS investigations (
    id          serial PRIMARY KEY,
    opn_key     integer NOT NULL REFERENCES visits,
    pdc_desc    text NOT NULL,
    cpt         text,
    qty         numeric NOT NULL DEFAULT 1,
    tooth       text,
    remarks     text,
    futuredate  date,                             -- set when requested for a later date
    tsc_checked text,                             -- 'Y' once the result is done
    bmc_slno    text                              -- bill number
);

CREATE TABLE IF NOT EXISTS allergy_types (
    allergytype text PRIMARY KEY,
    algytype    text NOT NULL
);
INSERT INTO allergy_types VALUES ('E', 'Environmental'), ('F', 'Food'), ('P', 'Pollen'), ('S', 'STD'), ('O', 'Others')
    ON CONFLICT DO NOTHING;

-- category 'D' drug allergy, 'X' other allergy, '' the general statement (otherallergy 'NKA').
CREATE TABLE IF NOT EXISTS allergies (
    id               serial PRIMARY KEY,
    pt_no            text NOT NULL,
    category         text NOT NULL,
    genericname      text,
    genericcode      text,
    medicineitem     text,
    externalmedicine text NOT NULL DEFAULT 'N',
    allergytype      text REFERENCES allergy_types,
    otherallergy     text,
    startdate        date,
    enddate          date,
    remarks          text,
    pac_reason       text,
    username         text,
    entered          timestamp NOT NULL DEFAULT now()
);

-- Complaints and examinations of a visit: compexamtype 1 and 10 chief complaints, 2 history of
-- complaints, 3 past medical history, 4 past surgical history, 5 review of systems, 6 physical
-- examination, 7 social history, 8 reports and notes, others under their edc_repkey heading.
CREATE TABLE IF NOT EXISTS comp_exams (
    id           serial PRIMARY KEY,
    opn_key      integer NOT NULL REFERENCES visits,
    compexamtype integer NOT NULL,
    edc_repkey   text,
    orderslno    integer NOT NULL DEFAULT 0,
    description  text,
    remarks      text,
    period       numeric NOT NULL DEFAULT 0,
    periodtype   integer NOT NULL DEFAULT 0,      -- 1 days, 2 weeks, 3 months, 4 years
    useyes       text NOT NULL DEFAULT '0',
    username     text
);

CREATE TABLE IF NOT EXISTS clinical_problems (
    id            serial PRIMARY KEY,
    pt_no         text NOT NULL,
    cpc_clproblem text,
    entered       timestamp NOT NULL DEFAULT now()
);

CREATE TABLE IF NOT EXISTS surgery_requests (
    reqno                  serial PRIMARY KEY,
    pt_no                  text NOT NULL,
    doctorcode             text REFERENCES doctors,
    surgerydate            timestamp,
    requeststatus          text,
    assessmentstatus       text,
    remarks                text,
    surgeryfreetext        text,
    preoperativeinstruct   text,
    prc_anticoagmedication text,
    prc_medicines          text,
    prn_stopmedicinedays   text,
    surgerytype text, surgerytypecode text, priority text, anstype text, anstypecode text, saved text,
    removed text, rq_status text, woundlevel text, paymenttype text, surgeryduration text,
    surgerycptcode text, src_assesstatus text, surgeryaliasname text, reschedule text, medical text,
    surgical text, obs text, admsnothers text, admsnothersdetails text, src_accomodationtype text,
    site text, side text, surgicalassistant text, isolationroom text, preanaesthesiaapp text,
    bloodrequired text, noofunits text, type text, bloodinvestigation text, significantmedical text,
    ss_code text
);

CREATE TABLE IF NOT EXISTS surgery_request_items (
    id          serial PRIMARY KEY,
    reqno       integer NOT NULL REFERENCES surgery_requests,
    surgerycode text,
    surgeryname text NOT NULL
);

CREATE TABLE IF NOT EXISTS theatre_bookings (
    id          serial PRIMARY KEY,
    reqno       integer NOT NULL REFERENCES surgery_requests,
    bookingdate timestamp
);

CREATE TABLE IF NOT EXISTS operation_notes (
    otnote_code            serial PRIMARY KEY,
    pt_no                  text NOT NULL,
    opip                   text NOT NULL DEFAULT 'OP',
    ot_date                timestamp,
    otendtime              timestamp,
    oprprocedure           text,
    desc_proc              text,
    oper_findings          text,
    postoper               text,
    onc_postopinstructions text
);

CREATE TABLE IF NOT EXISTS operation_note_specialities (
    id          serial PRIMARY KEY,
    otnote_code integer NOT NULL REFERENCES operation_notes,
    sp_name     text NOT NULL
);

-- Images saved with a note, read from webimagepath/<pt_no>/<phy_desc>/<filename>.
CREATE TABLE IF NOT EXISTS operation_note_images (
    id          serial PRIMARY KEY,
    otnote_code integer NOT NULL REFERENCES operation_notes,
    phy_desc    text NOT NULL,
    filename    text NOT NULL
);

CREATE TABLE IF NOT EXISTS physiotherapy_results (
    id             serial PRIMARY KEY,
    pt_no          text NOT NULL,
    phy_resultdate timestamp NOT NULL,
    sessioncode    integer NOT NULL DEFAULT 0,
    pdc_desc       text,
    sresult        text,
    advice         text
);

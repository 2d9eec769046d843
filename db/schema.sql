-- The tables that the infusion / transfusion summary reads, and the hospital's own row.
CREATE TABLE hospital (
    hospitalname varchar(200) NOT NULL,
    hospitaladdress1 varchar(200),
    hospitaladdress2 varchar(200),
    hospitaladdress3 varchar(200),
    hospitaladdress4 varchar(200),
    hospitalphone varchar(50),
    hospitalemail varchar(100)
);

CREATE TABLE patient (
    pt_no varchar(20) PRIMARY KEY,
    patientname varchar(200) NOT NULL,
    sex char(1),
    ptd_dob date,
    address1 varchar(200),
    address2 varchar(200),
    address3 varchar(200)
);

CREATE TABLE admission (
    ip_no varchar(20) PRIMARY KEY,
    pt_no varchar(20) NOT NULL REFERENCES patient,
    admitdate timestamp NOT NULL,
    bedno varchar(20)
);

CREATE TABLE infusion_transfusion (
    id serial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    entrydate date NOT NULL,
    itemlist varchar(500),
    docname varchar(200),
    starttime time,
    endtime time,
    username varchar(200)
);

INSERT INTO hospital VALUES ('Demo Hospital', '1 Main Street', 'Central District', 'Demo City', NULL, '000 000 0000', 'info@hospital.example');

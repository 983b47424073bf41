-- Schema and seed data of the discharge-summary template master; start.sh loads it into a new database.
CREATE TABLE department (dp_code varchar(10) PRIMARY KEY, dpc_desc varchar(100) NOT NULL);
CREATE TABLE doctor (do_code varchar(10) PRIMARY KEY, dp_code varchar(10) NOT NULL REFERENCES department);
CREATE TABLE discharge_template (
    slno serial PRIMARY KEY, dp_code varchar(10) NOT NULL REFERENCES department,
    dtc_desc varchar(100), dtc_dbcolumnname varchar(50), dtc_displaydesc varchar(100), dtn_sortorder int,
    dtc_displaydescrpt varchar(100), dtn_sortorderrpt int, maintype char(1), dtc_sourcetype varchar(50),
    dtc_template char(1) DEFAULT 'N', dtc_deathsum char(1) DEFAULT 'N', dtc_custom char(1) DEFAULT 'N',
    dtc_status char(1) DEFAULT 'Y', dtc_uscode varchar(20), dtd_eddate timestamp DEFAULT now());
CREATE TABLE discharge_report (
    slno serial PRIMARY KEY, dp_code varchar(10) NOT NULL REFERENCES department,
    dtc_tslno int REFERENCES discharge_template ON DELETE CASCADE,
    dtc_desc varchar(100), dtc_dbcolumnname varchar(50), dtc_displaydesc varchar(100), dtn_sortorder int,
    dtc_custom char(1) DEFAULT 'N', dtc_status char(1) DEFAULT 'Y', dtc_uscode varchar(20), dtd_eddate timestamp DEFAULT now());

INSERT INTO department VALUES ('GEN', 'General Medicine'), ('CAR', 'Cardiology'), ('ORT', 'Orthopaedics');
INSERT INTO doctor VALUES ('DR01', 'GEN');
INSERT INTO discharge_template (dp_code, dtc_desc, dtc_dbcolumnname, dtc_displaydesc, dtn_sortorder, dtc_displaydescrpt, dtn_sortorderrpt, maintype, dtc_template) VALUES
    ('GEN', 'Diagnosis', 'DIAGNOSIS', 'Final Diagnosis', 1, 'Diagnosis', 1, 'E', 'Y'),
    ('GEN', 'Lab Results', 'LABRESULT', 'Lab Results', 2, 'Investigations', 2, 'R', 'N'),
    ('CAR', 'Echo Findings', 'ECHOFINDING', 'Echo Findings', 1, 'Echo', 1, 'E', 'N');
INSERT INTO discharge_report (dp_code, dtc_desc, dtc_displaydesc, dtn_sortorder) VALUES ('CAR', 'Follow Up', 'Follow Up Advice', 1);

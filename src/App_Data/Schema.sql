-- Tables that the bulk-sale print preview reads. Safe to run again on a loaded database.
CREATE TABLE IF NOT EXISTS hospital (HospitalId serial PRIMARY KEY, HospitalName text NOT NULL,
    HospitalAddress1 text, HospitalAddress2 text, HospitalAddress3 text, HospitalAddress4 text, HospitalPhone text, HospitalEmail text);
CREATE TABLE IF NOT EXISTS labtech (LTC_CODE text PRIMARY KEY, LTC_DESC text);
CREATE TABLE IF NOT EXISTS supplier (SUPPLIERID text PRIMARY KEY, SUPPLIERNAME text NOT NULL, ADDRESS text, MOBILENUM text);
CREATE TABLE IF NOT EXISTS bloodcomponent (BCC_CODE text PRIMARY KEY, BCC_COMPONENTNAME text NOT NULL);
CREATE TABLE IF NOT EXISTS bag (BAGNO text PRIMARY KEY, BCC_CODE text REFERENCES bloodcomponent, VOLUME integer,
    BLEEDDT timestamp, PROCESSDT timestamp, EXPDATE timestamp);
CREATE TABLE IF NOT EXISTS patient (PT_NO text PRIMARY KEY, PTC_NAME text NOT NULL, PTN_YEARAGE integer, PTC_SEX text);
CREATE TABLE IF NOT EXISTS bill (BMC_SLNO text PRIMARY KEY, BM_NO text NOT NULL, BMD_DATE date NOT NULL,
    PT_NO text NOT NULL REFERENCES patient, BMC_MOBILENO text, BMC_LOADD1 text);
-- HOCODE is the head office the sale was entered under. BMC_SLNO stays empty until the sale is billed.
CREATE TABLE IF NOT EXISTS bulksale (BSC_SLNO text PRIMARY KEY, BSD_SDATE date NOT NULL, HOCODE text NOT NULL,
    LTC_CODE text REFERENCES labtech, SUPPLIERID text REFERENCES supplier, BSC_REMARKS text, BMC_SLNO text REFERENCES bill);
CREATE TABLE IF NOT EXISTS bulksale_bag (BSC_SLNO text REFERENCES bulksale, BAGNO text REFERENCES bag, PRIMARY KEY (BSC_SLNO, BAGNO));

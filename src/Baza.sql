-- The tables DorteNex reads and writes; plain SQL that SQL Server and PostgreSQL both take.
CREATE TABLE dRabPozicija (rpoKluc int PRIMARY KEY, rpoIme varchar(100));
CREATE TABLE dVraboteni (vrabKluc int PRIMARY KEY, vrabIme varchar(50), vrabPrezime varchar(50),
    vrabDelEdinica int, vrabSektor int, vrabRabPozicija int);
CREATE TABLE dNacinPresmetka (nacKluc int PRIMARY KEY, nacOpis varchar(100), nacBoja varchar(20));
CREATE TABLE dNerabotni (nerKluc int PRIMARY KEY, nerData date);
-- One row per employee and day: an INSERT on a day already written fails, and the day is updated.
CREATE TABLE dKarnetka (karKluc int, karData date, karVidRabota1 int, karOpis1 varchar(100), karCasovi1 float,
    karDelEdinica int, karSektor int, karRabPozicija int, karBoja varchar(20), karDopolna varchar(250),
    PRIMARY KEY (karKluc, karData));
CREATE TABLE dPrintSQL (prtsPrintKluc int, prtsBrojac int, prtsTxt2 varchar(100), prtsTxt3 varchar(100),
    prtsTxt4 varchar(100), prtsBroj2 int, prtsData1 date, prtsData2 date, prtsData3 date);

-- STAND-IN: the part of the Comarch ERP Optima company database (SQL Server) that JK_WZ_PW and the
-- API stand-in use, on PostgreSQL. Names are unquoted, so T-SQL's mixed-case names find them.
DROP SCHEMA IF EXISTS cdn CASCADE;
CREATE SCHEMA cdn;

CREATE TABLE cdn.magazyny (mag_magid serial PRIMARY KEY, mag_symbol text NOT NULL);
CREATE TABLE cdn.kontrahenci (knt_kntid serial PRIMARY KEY, knt_kod text NOT NULL, knt_nazwa1 text NOT NULL);
CREATE TABLE cdn.towary (twr_twrid serial PRIMARY KEY, twr_kod text NOT NULL, twr_nazwa text NOT NULL, twr_jm text NOT NULL);
-- Attribute definitions: document attributes and delivery features (format 4: a date).
CREATE TABLE cdn.defatrybuty (dea_deaid serial PRIMARY KEY, dea_kod text NOT NULL, dea_format int NOT NULL);
CREATE TABLE cdn.tranag (trn_trnid serial PRIMARY KEY, trn_typdokumentu int NOT NULL, trn_rodzaj int NOT NULL,
  trn_numerpelny text NOT NULL, trn_datadok date, trn_datasprzedazy date, trn_datawys date,
  trn_magzrdid int REFERENCES cdn.magazyny, trn_podid int REFERENCES cdn.kontrahenci, trn_podnazwa1 text,
  trn_bufor int NOT NULL DEFAULT 0);
CREATE TABLE cdn.traelem (tre_treid serial PRIMARY KEY, tre_trnid int NOT NULL REFERENCES cdn.tranag, tre_lp int NOT NULL,
  tre_twrid int NOT NULL REFERENCES cdn.towary, tre_twrkod text, tre_twrnazwa text, tre_twropis text, tre_jm text,
  tre_iloscjm numeric(15,4) NOT NULL DEFAULT 0, tre_cenawwd numeric(15,2) NOT NULL DEFAULT 0);
-- One sub-element a delivery of the item.
CREATE TABLE cdn.traselem (trs_trsid serial PRIMARY KEY, trs_treid int NOT NULL REFERENCES cdn.traelem,
  trs_ilosc numeric(15,4) NOT NULL, trs_trsiddost int, trs_wybordostaw int NOT NULL DEFAULT 0);
CREATE TABLE cdn.traselemcechy (tsc_trsid int PRIMARY KEY REFERENCES cdn.traselem);
DO $$ BEGIN
  FOR n IN 1..10 LOOP
    EXECUTE format('ALTER TABLE cdn.traselemcechy ADD tsc_cecha%1$s_kod text, ADD tsc_cecha%1$s_wartosc text,
      ADD tsc_cecha%1$s_format int, ADD tsc_cecha%1$s_deaid int', n);
  END LOOP;
END $$;
CREATE TABLE cdn.dokatrybuty (dat_datid serial PRIMARY KEY, dat_trnid int NOT NULL REFERENCES cdn.tranag,
  dat_deaid int NOT NULL REFERENCES cdn.defatrybuty, dat_kod text, dat_wartosctxt text);

-- SQL Server's functions and operators that the program's T-SQL calls.
CREATE OR REPLACE FUNCTION isnull(anyelement, anyelement) RETURNS anyelement LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
DO $$ BEGIN
  CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
EXCEPTION WHEN duplicate_function THEN NULL;
END $$;
-- A date feature is kept as a whole day number (day 0: 1800-12-28); this gives the date as text.
CREATE FUNCTION cdn.AtrybutDateTimeValue(int) RETURNS text LANGUAGE sql IMMUTABLE
  AS $$SELECT to_char(date '1800-12-28' + $1, 'YYYY-MM-DD')$$;

-- STAND-IN: a small sample company for the Optima stand-in (loaded after schemat.sql).
INSERT INTO cdn.magazyny (mag_symbol) VALUES ('MAGAZYN'), ('MAG2');
INSERT INTO cdn.kontrahenci (knt_kod, knt_nazwa1) VALUES ('!NIEOKREŚLONY!', 'Nieokreślony'), ('ALFA', 'Alfa sp. z o.o.');
INSERT INTO cdn.towary (twr_kod, twr_nazwa, twr_jm) VALUES ('T1', 'Towar pierwszy', 'szt'), ('T2', 'Towar drugi', 'kg'), ('T3', 'Towar trzeci', 'szt');
INSERT INTO cdn.defatrybuty (dea_kod, dea_format) VALUES ('POWIAZANY', 1), ('PARTIA', 1), ('DATA_WAZNOSCI', 4);
INSERT INTO cdn.tranag (trn_typdokumentu, trn_rodzaj, trn_numerpelny, trn_datadok, trn_datasprzedazy, trn_datawys, trn_magzrdid, trn_podid, trn_podnazwa1) VALUES
  (306, 306000, 'WZ/1/2026', '2026-12-01', '2026-12-01', '2026-12-01', 1, 2, 'Alfa sp. z o.o.'),
  (306, 306000, 'WZ/2/2026', '2026-12-02', '2026-12-02', '2026-12-02', 2, 1, 'Nieokreślony'),
  (307, 307000, 'PZ/1/2026', '2026-11-30', '2026-11-30', '2026-11-30', 1, 2, 'Alfa sp. z o.o.');
INSERT INTO cdn.traelem (tre_trnid, tre_lp, tre_twrid, tre_twrkod, tre_twrnazwa, tre_twropis, tre_jm, tre_iloscjm, tre_cenawwd) VALUES
  (1, 1, 1, 'T1', 'Towar pierwszy', 'opis T1', 'szt', 5, 12.50),
  (1, 2, 2, 'T2', 'Towar drugi', '', 'kg', 2, 7.00),
  (2, 1, 3, 'T3', 'Towar trzeci', '', 'szt', 1, 3.00),
  (3, 1, 1, 'T1', 'Towar pierwszy', '', 'szt', 10, 10.00);
INSERT INTO cdn.traselem (trs_treid, trs_ilosc, trs_wybordostaw) VALUES (1, 3, 1), (1, 2, 1), (2, 2, 0), (3, 1, 0), (4, 10, 0);
-- Deliveries 1 and 2 (item T1 of WZ/1/2026) have their own lot and best-before date (day 82364: 2026-06-30).
INSERT INTO cdn.traselemcechy (tsc_trsid, tsc_cecha1_kod, tsc_cecha1_wartosc, tsc_cecha1_format, tsc_cecha1_deaid,
  tsc_cecha2_kod, tsc_cecha2_wartosc, tsc_cecha2_format, tsc_cecha2_deaid) VALUES
  (1, 'PARTIA', 'P-001', 1, 2, 'DATA_WAZNOSCI', '82364', 4, 3),
  (2, 'PARTIA', 'P-002', 1, 2, 'DATA_WAZNOSCI', '82456', 4, 3);

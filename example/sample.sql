-- The example's database rows: load after stubs/database.sql.
INSERT INTO dt_facility VALUES (1, 'SITE-A');
INSERT INTO dt_sample VALUES (1, 10, 'S-1', 'MW-1-0305', 'WG', 'N', 'Field', '2024-03-05', 'MW-1', 'T1', 'first round'),
    (1, 11, 'S-3', 'MW-2-0305', 'WG', 'N', 'Field', '2024-03-05', 'MW-2', 'T1', NULL);
INSERT INTO dt_field_sample VALUES (1, 10, 'J. Smith', 'ACME'), (1, 11, 'J. Smith', 'ACME');
INSERT INTO dt_test VALUES (1, 100, 10, '8260B', '2024-03-06 11:00:00', 'T', 'INITIAL'),
    (1, 101, 10, 'FIELD MEASURE', '2024-03-05 08:15:00', 'N', 'INITIAL');
INSERT INTO rt_analyte VALUES ('71-43-2', 'Benzene'), ('108-88-3', 'Toluene'), ('127-18-4', 'Tetrachloroethene');

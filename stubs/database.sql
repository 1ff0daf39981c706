-- Stand-in for the host's database, for SQLite: only the tables and columns that the handler and
-- the host's part read or write.
CREATE TABLE dt_facility (facility_id INTEGER PRIMARY KEY, facility_code TEXT);
CREATE TABLE dt_sample (facility_id INTEGER, sample_id INTEGER, sys_sample_code TEXT, sample_name TEXT,
    matrix_code TEXT, sample_type_code TEXT, sample_source TEXT, sample_date DATETIME, sys_loc_code TEXT,
    task_code TEXT, remark TEXT, PRIMARY KEY (facility_id, sample_id));
CREATE TABLE dt_field_sample (facility_id INTEGER, sample_id INTEGER, sampler TEXT, sampling_company_code TEXT,
    PRIMARY KEY (facility_id, sample_id));
CREATE TABLE dt_test (facility_id INTEGER, test_id INTEGER PRIMARY KEY, sample_id INTEGER, analytic_method TEXT,
    analysis_date DATETIME, fraction TEXT, test_type TEXT);
CREATE TABLE rt_analyte (cas_rn TEXT PRIMARY KEY, chemical_name TEXT);
CREATE TABLE dt_result (result_numeric TEXT, result_unit TEXT, method_detection_limit TEXT,
    reporting_detection_limit TEXT, detection_limit_unit TEXT);
CREATE TABLE dt_coordinate (observation_date DATETIME, source_scale TEXT, horz_accuracy_value TEXT,
    horz_accuracy_unit TEXT, horz_datum_code TEXT, horz_collect_method_code TEXT, elev_accuracy_value TEXT,
    elev_accuracy_unit TEXT, elev_datum_code TEXT, elev_collect_method_code TEXT, verification_code TEXT,
    reference_point TEXT, geometric_type_code TEXT, rank TEXT);
CREATE TABLE dt_equipment (EQUIP_SIZE TEXT);

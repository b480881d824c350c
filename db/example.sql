-- Example data: one patient with an admission, height and weight, and lab results: the group procedures
-- CBC and PT / APTT, the single tests Serum Creatinine and HBsAg, and none for HIV I & II.

INSERT INTO patient (pt_no, ptc_ptname, gender, ptn_yearage, ptn_monthage, ptn_dayage) VALUES
    ('PT1001', 'RAJESH KUMAR', 'M', 45, 2, 0);

INSERT INTO admission (ip_no, pt_no, nursing_station, room_type, rmc_desc, bed_number) VALUES
    ('IP5001', 'PT1001', 'Cardiac Ward', 'Semi Private', 'Room 204', 'B-12');

INSERT INTO op_nursing (pt_no, entry_date, opn_height, opn_weight) VALUES
    ('PT1001', '2026-11-02 09:00', 170, 71),
    ('PT1001', '2026-12-14 08:30', 170, 68);

INSERT INTO lab_result (pt_no, test_code, result_date, test_char_res, test_num_result, test_unit) VALUES
    ('PT1001', 'HB', '2026-11-02 10:00', NULL, 12.9, 'g/dL'),
    ('PT1001', 'HB', '2026-12-14 10:00', NULL, 13.5, 'g/dL'),
    ('PT1001', 'WBC', '2026-12-14 10:00', NULL, 7800, 'cells/cumm'),
    ('PT1001', 'PLT', '2026-12-14 10:00', NULL, 2.5, 'lakhs/cumm'),
    ('PT1001', 'CREAT', '2026-12-14 10:00', NULL, 1.1, 'mg/dL'),
    ('PT1001', 'HBSAG', '2026-12-14 10:00', 'Negative', NULL, NULL),
    ('PT1001', 'PT', '2026-12-14 10:00', NULL, 13, 'sec'),
    ('PT1001', 'APTT', '2026-12-14 10:00', NULL, 31, 'sec');

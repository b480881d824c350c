-- The pre-catheterization masters: the checklist's procedures with their parts, and the instructions.

INSERT INTO cath_procedure (pd_code, slno, testdet) VALUES
    ('CBC', 1, 'Complete Blood Count'),
    ('CREAT', 2, 'Serum Creatinine'),
    ('HBSAG', 3, 'HBsAg'),
    ('COAG', 4, 'PT / APTT'),
    ('HIV', 5, 'HIV I & II');

INSERT INTO cath_procedure_part (pd_code, slno, grpcode, grpdesc) VALUES
    ('CBC', 1, 'HB', 'Haemoglobin'),
    ('CBC', 2, 'WBC', 'Total WBC Count'),
    ('CBC', 3, 'PLT', 'Platelet Count'),
    ('COAG', 1, 'PT', 'Prothrombin Time'),
    ('COAG', 2, 'APTT', 'APTT');

-- PCN_SLNO 18 is the Pre-Medications row.
INSERT INTO cath_instruction (pcn_slno, slno, pcc_desc, pcc_descvalue, pcc_ctrltype) VALUES
    (11, 1, 'Skin preparation', 'Both groins|Right wrist|Left wrist', NULL),
    (12, 2, 'Consent taken', NULL, 'C'),
    (13, 3, 'IV fluids (NS)', 'X-IV-NS-ml/hr from-H-hrs-onwards', NULL),
    (14, 4, 'Anaesthologist to be informed', NULL, NULL),
    (15, 5, 'Nil by mouth 6 hours before the procedure', NULL, 'C'),
    (18, 6, 'Pre-Medications', 'Aspirin|Clopidogrel|Atorvastatin', NULL),
    (20, 7, 'Remarks', NULL, 'T');

-- The tests' own rows: patient T-PT1 with two admissions, T-IP1 (older) and T-IP2 (newest).
DELETE FROM infusion_transfusion WHERE ip_no LIKE 'T-IP%';
DELETE FROM admission WHERE ip_no LIKE 'T-IP%';
DELETE FROM patient WHERE pt_no LIKE 'T-PT%';
INSERT INTO patient VALUES ('T-PT1', 'mary o''brien <test>', 'F', current_date - interval '30 years', '5 Lake Road', 'North Side', 'Demo City');
INSERT INTO admission VALUES ('T-IP1', 'T-PT1', '2026-01-05 10:00', 'B-1'), ('T-IP2', 'T-PT1', '2026-11-20 09:05', 'C-7');
INSERT INTO infusion_transfusion (ip_no, entrydate, itemlist, docname, starttime, endtime, username) VALUES
    ('T-IP1', '2026-01-05', 'Old Saline', 'Old', '10:00', '11:00', 'Nurse Old'),
    ('T-IP2', '2026-11-21', 'Packed Red Cells', 'Rao', '14:30', NULL, 'Nurse Ann'),
    ('T-IP2', '2026-11-20', 'Normal Saline 500ml', 'Rao & Co', '09:15', '11:45', 'Nurse Bea');

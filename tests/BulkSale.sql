-- A billed bulk sale A1 with two bags and an unbilled sale A'1 with one, both on 02/12/2026 for HO H1.
TRUNCATE hospital, labtech, supplier, bloodcomponent, bag, patient, bill, bulksale, bulksale_bag;
INSERT INTO hospital (HospitalName, HospitalAddress1, HospitalAddress2, HospitalPhone, HospitalEmail)
    VALUES ('City Hospital', '1 Main Road', 'Kochi', '0484 111', 'info@city.test');
INSERT INTO labtech VALUES ('L1', 'Anna Lab');
INSERT INTO supplier VALUES ('S1', 'Red Cross', '5 Side Street', '98470');
INSERT INTO bloodcomponent VALUES ('C1', 'Plasma'), ('C2', 'Platelets');
INSERT INTO bag VALUES ('BG1', 'C1', 350, '2026-11-30 08:00', '2026-11-30 10:30', current_date + 10),
    ('BG2', 'C2', 250, '2026-11-30 09:00', NULL, current_date + 3), ('BG3', 'C1', 300, '2026-11-29 07:00', NULL, current_date + 5);
INSERT INTO patient VALUES ('P100', 'John Mathew', 45, 'M');
INSERT INTO bill VALUES ('BS9', 'B-77', '2026-12-01', 'P100', '99461', '7 Hill Road');
INSERT INTO bulksale VALUES ('A1', '2026-12-02', 'H1', 'L1', 'S1', 'Urgent', 'BS9'), ('A''1', '2026-12-02', 'H1', NULL, 'S1', NULL, NULL);
INSERT INTO bulksale_bag VALUES ('A1', 'BG1'), ('A1', 'BG2'), ('A''1', 'BG3');

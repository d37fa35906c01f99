-- Stand-in data: nurses and in-patients are kept by other parts of the hospital's system. Sign in as U1, U2 or U3 at NS1 of O1.
INSERT INTO Nurse VALUES ('N1', 'Anna Thomas', 'U1'), ('N2', 'Beena Joseph', 'U2'), ('N3', 'Chitra Menon', 'U3');
INSERT INTO InPatient VALUES
 ('P1001', 'Ravi Kumar', '2026-12-01', 'General Ward', 'G-01', 'Suresh Nair', 'NS1', 'O1'),
 ('P1002', 'Meera Pillai', '2026-12-03', 'General Ward', 'G-02', 'Suresh Nair', 'NS1', 'O1'),
 ('P1003', 'John Mathew', '2026-12-07', 'Semi Private', 'S-11', 'Latha Varma', 'NS1', 'O1'),
 ('P1004', 'Fathima Beevi', '2026-12-10', 'Private Room', 'P-21', 'Latha Varma', 'NS1', 'O1');

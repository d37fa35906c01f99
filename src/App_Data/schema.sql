-- The nursing handover database. Nurse and InPatient are kept by other parts of the hospital's system.
CREATE TABLE Nurse (NurseCode TEXT PRIMARY KEY, NurseName TEXT NOT NULL, UserCode TEXT UNIQUE);
CREATE TABLE InPatient (PT_NO TEXT PRIMARY KEY, PatientName TEXT, IPD_DATE DATETIME, RMC_DESC TEXT, BedNo TEXT, DoctorName TEXT, ns_Code TEXT, OutletCode TEXT);
CREATE TABLE NursingHandover (ndc_slno INTEGER PRIMARY KEY, ndc_nurseuscode TEXT NOT NULL, ndc_tonurseuscode TEXT NOT NULL, ndc_remarks TEXT, ndd_dutydate DATETIME);
CREATE TABLE NursingHandoverPatient (ndc_slno INTEGER NOT NULL REFERENCES NursingHandover, PT_NO TEXT NOT NULL, ns_Code TEXT,
    ApproveStatus TEXT NOT NULL DEFAULT 'N', CancelStatus TEXT NOT NULL DEFAULT 'N', CancelReason TEXT, PRIMARY KEY (ndc_slno, PT_NO));

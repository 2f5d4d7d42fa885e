-- The tables the patient-select page reads. Dates are stored as 'yyyy-MM-dd HH:mm:ss', the text
-- that Mono.Data.Sqlite binds a Date as. An admission with no DischargeDate is current.
CREATE TABLE Patient (PtNo TEXT PRIMARY KEY, PtFullName TEXT, PtMobile TEXT, PtGender TEXT, PtDOB DATETIME, PtEmail TEXT, PtNationality TEXT);
CREATE TABLE Admission (AdmissionID TEXT PRIMARY KEY, PtNo TEXT, HoCode TEXT, AdmitDate DATETIME, DoCode TEXT, DischargeDate DATETIME);
CREATE TABLE Visit (vsc_slno TEXT PRIMARY KEY, PtNo TEXT, HoCode TEXT, VisitDate DATETIME, Do_code TEXT);

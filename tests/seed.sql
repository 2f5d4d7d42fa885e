-- Patients of the tests: Anna is admitted at H1, Maria at H2, Omar was discharged, and Joanna has
-- a visit at H1 today.
INSERT INTO Patient VALUES ('000101', 'Anna Smith', '0501234567', 'F', '1980-05-01 00:00:00', 'anna@mail.test', 'Indian');
INSERT INTO Patient VALUES ('000102', 'Joanna Brown', '0559876543', 'F', '1975-02-10 00:00:00', 'jo.brown@post.test', 'British');
INSERT INTO Patient VALUES ('000103', 'Omar Ali', '0521112222', 'M', '1990-07-15 00:00:00', 'omar@mail.test', 'Emirati');
INSERT INTO Patient VALUES ('000104', 'Maria Lopez', '0563334444', 'F', '1985-11-20 00:00:00', 'maria@mail.test', 'Spanish');
INSERT INTO Admission VALUES ('IP1', '000101', 'H1', '2026-12-01 09:30:00', 'D10', NULL);
INSERT INTO Admission VALUES ('IP2', '000104', 'H2', '2026-12-02 10:00:00', 'D30', NULL);
INSERT INTO Admission VALUES ('IP3', '000103', 'H1', '2026-11-01 08:00:00', 'D10', '2026-11-05 12:00:00');
INSERT INTO Visit VALUES ('V55', '000102', 'H1', date('now', 'localtime') || ' 10:15:00', 'D20');
INSERT INTO Visit VALUES ('V56', '000103', 'H1', date('now', 'localtime', '-1 day') || ' 10:15:00', 'D20');

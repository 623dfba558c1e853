-- Stand-in for the modules of the larger hospital system that register hospitals' settings, users' rights,
-- doctors, patients, visits and admissions: a few of each, for trying the screen (loaded by bash run.sh start).
INSERT INTO hospitalsettings VALUES ('/Images', 'HN', 6);

INSERT INTO salutation VALUES ('MR', 'Mr.'), ('MRS', 'Mrs.'), ('MS', 'Ms.'), ('MST', 'Master');

INSERT INTO doctor VALUES
    ('D01', 'DR. AMAL KUMAR', 'H1'),
    ('D02', 'DR. BEENA THOMAS', 'H1'),
    ('D03', 'DR. CYRIL NAIR', 'H1');

-- NURSE1 may search visits and every doctor's patients; CLERK1 only the patients of DR. AMAL KUMAR.
INSERT INTO userdoctor VALUES ('NURSE1', 'D01'), ('NURSE1', 'D02'), ('NURSE1', 'D03'), ('CLERK1', 'D01');
INSERT INTO usermenu VALUES
    ('H1', 'NURSE1', 'CR', 'S', 'VISITSEARCH'),
    ('H1', 'NURSE1', 'CR', 'S', 'ALLDOCTORVISITSEARCH'),
    ('H1', 'CLERK1', 'CR', 'S', 'PATIENTSEARCH');

INSERT INTO patient VALUES
    ('HN000001', 'MR',  'JOHN MATHEW',     'M', '1980-03-15', '+96891234567', 'JOHN.MATHEW@MAIL.COM',  'INDIAN',  '784198012345', NULL),
    ('HN000002', 'MRS', 'MARY JOSEPH',     'F', '1975-11-02', '+96892345678', 'MARY.JOSEPH@MAIL.COM',  'INDIAN',  '784197598765', NULL),
    ('HN000003', 'MR',  'AHMED AL BALUSHI','M', '1990-07-21', '+96893456789', 'AHMED.B@MAIL.COM',      'OMANI',   '100234567',    NULL),
    ('HN000004', 'MS',  'FATIMA AL RAISI', 'F', '1995-01-09', '+96894567890', 'FATIMA.R@MAIL.COM',     'OMANI',   '100345678',    NULL),
    ('HN000005', 'MST', 'RAHUL MENON',     'M', '2015-05-30', '+96895678901', NULL,                    'INDIAN',  '784201511111', NULL),
    ('HN000006', 'MR',  'ALEX TAYLOR',     'O', '1985-12-12', '+96896789012', 'ALEX.T@MAIL.COM',       'BRITISH', 'GB8512120',    NULL),
    ('HN000007', 'MRS', 'SARA WILLIAMS',   'F', '1970-04-18', '+96897890123', 'SARA.W@MAIL.COM',       'BRITISH', 'GB7004180',    NULL),
    ('HN000008', 'MR',  'JOHN PETER',      'M', '1966-08-25', '+96898901234', 'JOHN.PETER@MAIL.COM',   'FILIPINO','PH6608250',    NULL);

-- Twelve more, so that a search for nationality KENYAN fills more than one page.
INSERT INTO patient
    SELECT 'HN0001' || lpad(n::text, 2, '0'), 'MR', 'WANJIKU KAMAU ' || n, 'M', '2001-02-03', '+9689900' || lpad(n::text, 4, '0'), NULL, 'KENYAN', 'KE200' || n, NULL
    FROM generate_series(1, 12) n;

INSERT INTO visitdetl VALUES
    (1001, 'HN000001', 'D01', '2026-11-02 09:30', 1),
    (1002, 'HN000001', 'D02', '2026-12-01 10:00', 2),
    (1003, 'HN000002', 'D01', '2026-11-20 11:15', 3),
    (1004, 'HN000003', 'D03', '2026-12-05 08:45', 4),
    (1005, 'HN000005', 'D02', '2026-12-10 16:20', 5),
    (1006, 'HN000006', 'D01', '2026-10-14 12:00', 6),
    (1007, 'HN000008', 'D03', '2026-12-11 09:10', 7);

INSERT INTO visitdetl SELECT 1100 + n, 'HN0001' || lpad(n::text, 2, '0'), 'D02', '2026-12-14 10:00', 100 + n FROM generate_series(1, 12) n;

INSERT INTO ipadmiss VALUES
    ('IP0001', 'HN000004', 'D02', '2026-12-03 14:00', NULL, 11, 21),
    ('IP0002', 'HN000007', 'D03', '2026-12-08 19:30', NULL, 12, 22),
    ('IP0003', 'HN000003', 'D01', '2026-09-01 07:00', NULL, 13, 23);

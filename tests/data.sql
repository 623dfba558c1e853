-- The tests' data (loaded by bash run.sh test after src/App_Data/schema.sql).
INSERT INTO hospitalsettings VALUES ('/Images', 'HN', 6);
INSERT INTO salutation VALUES ('MR', 'Mr.'), ('MRS', 'Mrs.');
INSERT INTO doctor VALUES ('D1', 'DR ONE', 'H1'), ('D2', 'DR TWO', 'H1'), ('D3', 'DR THREE', 'H2');
-- U1: doctors D1 (and D3 of another hospital), no visit search; U2: visit search and every doctor's patients.
INSERT INTO userdoctor VALUES ('U1', 'D1'), ('U1', 'D3'), ('U2', 'D1'), ('U2', 'D2');
INSERT INTO usermenu VALUES
    ('H1', 'U1', 'CR', 'S', 'EMERGENCYVISIT'),
    ('H2', 'U1', 'CR', 'S', 'VISITSEARCH'),
    ('H1', 'U2', 'CR', 'S', 'VISITSEARCH'),
    ('H1', 'U2', 'CR', 'S', 'ALLDOCTORVISITSEARCH');

INSERT INTO patient VALUES
    ('HN000001', 'MR',  'JOHN SMITH', 'M', '1980-03-15', '91111111', 'JOHN@MAIL.COM', 'INDIAN', 'ID1001', 'p1.jpg'),
    ('HN000002', 'MRS', 'MARY SMITH', 'F', '1985-06-20', '92222222', 'MARY@MAIL.COM', 'OMANI',  'ID2002', NULL),
    ('HN000003', 'MR',  'PETER PAN',  'M', '1980-03-15', '93333333', 'PETER@MAIL.COM', 'OMANI', 'ID3003', NULL),
    ('HN000004', 'MR',  'ALEX GRAY',  'T', '1990-01-01', '94444444', NULL,            'BRITISH', 'ID4004', NULL);
INSERT INTO patient
    SELECT 'HN0001' || lpad(n::text, 2, '0'), 'MR', 'PAGE PATIENT ' || n, 'M', '2000-01-01', '955' || n, NULL, 'KENYAN', 'KE' || n, NULL
    FROM generate_series(1, 12) n;

INSERT INTO visitdetl VALUES
    (1, 'HN000001', 'D1', '2026-01-10 09:00', 11),
    (2, 'HN000001', 'D2', '2026-02-10 09:00', 12),
    (3, 'HN000003', 'D1', '2026-03-05 10:00', 13);
INSERT INTO visitdetl SELECT 100 + n, 'HN0001' || lpad(n::text, 2, '0'), 'D2', '2026-04-01 09:00', 100 + n FROM generate_series(1, 12) n;
INSERT INTO ipadmiss VALUES ('IP1', 'HN000002', 'D2', '2026-03-01 15:00', NULL, 21, 31);

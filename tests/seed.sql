-- Test rows for cs2002, dated relative to today; snYYYY is the receipt table of yesterday's year.
-- Chart 1001 has two admissions and open misu of 1000 + 500 (ms_end NULL) beside a closed 700;
-- receipt 100 repeats its number and chart in a second row, which the export skips.
DELETE FROM setup; DELETE FROM wj; DELETE FROM it; DELETE FROM misu; DELETE FROM card;
DELETE FROM doctor; DELETE FROM kt; DELETE FROM bsh; DELETE FROM snYYYY;
SET @d1 = DATE_FORMAT(CURDATE() - INTERVAL 1 DAY, '%Y%m%d'), @d2 = DATE_FORMAT(CURDATE() - INTERVAL 2 DAY, '%Y%m%d'),
    @d5 = DATE_FORMAT(CURDATE() - INTERVAL 5 DAY, '%Y%m%d'), @d60 = DATE_FORMAT(CURDATE() - INTERVAL 60 DAY, '%Y%m%d'),
    @d80 = DATE_FORMAT(CURDATE() - INTERVAL 80 DAY, '%Y%m%d'), @d90 = DATE_FORMAT(CURDATE() - INTERVAL 90 DAY, '%Y%m%d');
INSERT INTO setup VALUES ('00', '171', 'N');
INSERT INTO wj VALUES ('1001', '홍길동', '1980-01-02', '010-1234-5678', '(02)123-4567'),
    ('1002', '김영희', '19750505', '011*222*3333', NULL);
INSERT INTO it VALUES (1, '1001', '2', '1234567890', 'M', '홍길동', @d90, @d90, @d80, 'D1'),
    (2, '1001', '0', '1234567890', 'M', '홍길동', @d1, @d1, '', 'D1'),
    (3, '1002', '0', '9876543210', 'F', '김영희', @d5, @d5, '', 'D1');
INSERT INTO misu VALUES ('1001', 1000, '0'), ('1001', 500, NULL), ('1001', 700, '1'), ('1002', 300, '1');
INSERT INTO doctor VALUES ('D1', '01', '', '이의사');
INSERT INTO kt VALUES ('1601', '내과');
INSERT INTO bsh VALUES (1, @d1);
INSERT INTO snYYYY VALUES ('100', '1001', '1', '1', '1', '01', '', @d1, @d1, @d1, 10000, 0, 0, '', 0, '1'),
    ('100', '1001', '1', '2', '1', '01', '', @d1, @d1, @d1, 2000, 0, 0, '', 0, '1'),
    ('101', '1002', '1', '1', '1', '01', '김영희', @d1, @d1, @d1, 0, 30000, 0, '', 0, '1'),
    ('102', '1002', '1', '1', '1', '01', '', @d2, @d2, @d2, 5000, 10000, 5000, '12345', 1000, '1'),
    ('103', '1001', '1', '1', '1', '01', '', @d60, @d60, @d60, 0, 0, 7000, '999', 0, '1');
INSERT INTO card VALUES ('01', '1', '1002', '1', '101', @d1), ('01', '1', '1002', '1', '102', @d2);

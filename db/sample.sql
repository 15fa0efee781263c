-- Sample data: staff 2 sees levels 1 and 2 but not 3. Moves are dated from the first of this month (@m).
INSERT INTO ProductLevel VALUES (1, 'คลังกลาง'), (2, 'ครัว'), (3, 'บาร์');
INSERT INTO StaffProductLevel VALUES (1, 1), (1, 2), (1, 3), (2, 1), (2, 2);
INSERT INTO MaterialGroup VALUES (1, 'อาหารสด'), (2, 'เครื่องดื่ม');
INSERT INTO MaterialDept VALUES (1, 1, 'เนื้อสัตว์'), (2, 1, 'ผัก'), (3, 2, 'น้ำ');
INSERT INTO Material VALUES (1, 1, 101, 'หมู', 'กก.'), (2, 1, 102, 'ไก่', 'กก.'),
  (3, 2, 'A201', 'กะหล่ำ', 'หัว'), (4, 3, 301, 'น้ำดื่ม', 'ขวด');
SET @m = DATE_FORMAT(CURDATE(), '%Y-%m-01');
INSERT INTO StockMove VALUES
  (1, 1, @m - INTERVAL 1 DAY, 10, 1000), (1, 1, @m, 5, 500), (1, 1, @m + INTERVAL 1 DAY, -3, -300),
  (1, 1, @m + INTERVAL 1 MONTH, -2, -200), (1, 2, @m + INTERVAL 2 DAY, 4, 400),
  (1, 3, @m + INTERVAL 3 DAY, 6, 120), (1, 4, @m - INTERVAL 10 DAY, 24, 240),
  (1, 4, @m + INTERVAL 2 DAY, -12, -120), (2, 2, @m, 100, 9999);

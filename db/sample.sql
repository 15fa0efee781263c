-- Sample data: staff 2 sees levels 1 and 2 but not 3.
DELETE FROM ProductLevel; DELETE FROM StaffProductLevel;
INSERT INTO ProductLevel VALUES (1, 'คลังกลาง'), (2, 'ครัว'), (3, 'บาร์');
INSERT INTO StaffProductLevel VALUES (1, 1), (1, 2), (1, 3), (2, 1), (2, 2);

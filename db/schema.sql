-- Stock card database (MariaDB standing in for MySQL).
CREATE TABLE IF NOT EXISTS ProductLevel (
  ProductLevelID INT PRIMARY KEY,
  ProductLevelName VARCHAR(100) NOT NULL
) CHARACTER SET utf8mb4;

-- Which staff may see which product level.
CREATE TABLE IF NOT EXISTS StaffProductLevel (
  StaffID INT NOT NULL,
  ProductLevelID INT NOT NULL,
  PRIMARY KEY (StaffID, ProductLevelID)
) CHARACTER SET utf8mb4;

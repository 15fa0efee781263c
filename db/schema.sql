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

CREATE TABLE IF NOT EXISTS MaterialGroup (
  MaterialGroupID INT PRIMARY KEY,
  MaterialGroupName VARCHAR(100) NOT NULL
) CHARACTER SET utf8mb4;

CREATE TABLE IF NOT EXISTS MaterialDept (
  MaterialDeptID INT PRIMARY KEY,
  MaterialGroupID INT NOT NULL,
  MaterialDeptName VARCHAR(100) NOT NULL
) CHARACTER SET utf8mb4;

CREATE TABLE IF NOT EXISTS Material (
  MaterialID INT PRIMARY KEY,
  MaterialDeptID INT NOT NULL,
  MaterialCode VARCHAR(20) NOT NULL UNIQUE,
  MaterialName VARCHAR(100) NOT NULL,
  UnitName VARCHAR(50) NOT NULL
) CHARACTER SET utf8mb4;

-- Qty and CostEx (ex VAT) are + when received and - when issued.
CREATE TABLE IF NOT EXISTS StockMove (
  ProductLevelID INT NOT NULL,
  MaterialID INT NOT NULL,
  MoveDate DATE NOT NULL,
  Qty DECIMAL(12,2) NOT NULL,
  CostEx DECIMAL(12,2) NOT NULL
) CHARACTER SET utf8mb4;

CREATE TABLE RewardPoint (RewardPointID int NOT NULL AUTO_INCREMENT PRIMARY KEY, RewardName varchar(100) NOT NULL,
  RewardType int NOT NULL, CalculateType int NOT NULL, EveryNType int NOT NULL, EveryNSame int NOT NULL,
  ProductAmount int NOT NULL, PriceAmount decimal(18,2) NOT NULL, RewardPoint decimal(18,2) NOT NULL,
  RewardFromDate date, RewardToDate date, RewardFromTime time, RewardToTime time,
  WeeklyString varchar(50), MonthlyString varchar(100), Activated int NOT NULL DEFAULT 0,
  InputBy int, UpdateBy int, InsertDate datetime, UpdateDate datetime, AutoExec int NOT NULL DEFAULT 0,
  Deleted int NOT NULL DEFAULT 0);
CREATE TABLE RewardProducts (RewardPointID int NOT NULL, ProductID int NOT NULL, ProductPoints decimal(18,2) NOT NULL,
  PRIMARY KEY (RewardPointID, ProductID));
CREATE TABLE ProductLevel (ProductLevelID int NOT NULL AUTO_INCREMENT PRIMARY KEY, Deleted int NOT NULL DEFAULT 0);
CREATE TABLE ProductGroup (ProductGroupID int NOT NULL AUTO_INCREMENT PRIMARY KEY, ProductLevelID int NOT NULL,
  ProductGroupCode varchar(20), Deleted int NOT NULL DEFAULT 0);
CREATE TABLE ProductDept (ProductDeptID int NOT NULL AUTO_INCREMENT PRIMARY KEY, ProductGroupID int NOT NULL,
  ProductDeptCode varchar(20), Deleted int NOT NULL DEFAULT 0);
CREATE TABLE Products (ProductID int NOT NULL AUTO_INCREMENT PRIMARY KEY, ProductDeptID int NOT NULL,
  ProductCode varchar(20), ProductSet int NOT NULL DEFAULT 0, Deleted int NOT NULL DEFAULT 0);

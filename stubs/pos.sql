-- Stand-in for the shop's database: the tables the stand-ins query, sample data, and the account
-- that POSMySQL.POSControl.CDBUtil connects with. Loading it starts afresh.
DROP DATABASE IF EXISTS pos;
CREATE DATABASE pos;
USE pos;
CREATE TABLE posproperty (DecimalDigit INT);
CREATE TABLE shop (ShopID INT PRIMARY KEY, ShopName VARCHAR(100), Address VARCHAR(255),
  TaxID VARCHAR(20), VATPercent DECIMAL(5,2));
CREATE TABLE computer (ComputerID INT PRIMARY KEY, ShopID INT, ComputerName VARCHAR(50));
CREATE TABLE rolepermission (RoleID INT, PermissionID INT, PRIMARY KEY (RoleID, PermissionID));
CREATE TABLE staff (StaffID INT PRIMARY KEY, StaffCode VARCHAR(20) UNIQUE, StaffPassword VARCHAR(50),
  StaffName VARCHAR(100), RoleID INT);
CREATE TABLE session (SessionID INT PRIMARY KEY, ShopID INT, SessionDate DATE, CloseTime DATETIME NULL);
CREATE TABLE receipt (ShopID INT, ReceiptNo VARCHAR(20), SaleDate DATE, Total DECIMAL(12,2),
  PRIMARY KEY (ShopID, ReceiptNo));
CREATE TABLE fulltaxinvoice (ShopID INT, FullTaxNo INT, ReceiptNo VARCHAR(20), CustomerName VARCHAR(200),
  CustomerAddress VARCHAR(255), CustomerTaxID VARCHAR(20), StaffID INT, ComputerID INT,
  InvoiceDate DATE, PRIMARY KEY (ShopID, FullTaxNo), UNIQUE (ShopID, ReceiptNo));

INSERT INTO posproperty VALUES (2);
INSERT INTO shop VALUES (1, 'Sample Shop', '1 Main Road, Bangkok 10100', '0105551234567', 7);
INSERT INTO computer VALUES (1, 1, 'POS-1');
INSERT INTO rolepermission VALUES (1, 90), (2, 1);
INSERT INTO staff VALUES (1, 'manager', '1234', 'Manager One', 1), (2, 'cashier', '1234', 'Cashier Two', 2);
INSERT INTO session VALUES (1, 1, CURDATE() - INTERVAL 1 DAY, NOW()), (2, 1, CURDATE(), NULL);
INSERT INTO receipt VALUES (1, 'R0001', CURDATE(), 107), (1, 'R0002', CURDATE(), 535.50), (1, 'R0003', CURDATE(), 20),
  (1, 'R0000', CURDATE() - INTERVAL 1 DAY, 99);

CREATE USER IF NOT EXISTS 'posuser'@'localhost' IDENTIFIED BY 'pospass';
GRANT SELECT, INSERT ON pos.* TO 'posuser'@'localhost';

-- The shop's database (pos_shop) and HQ's (pos_hq), with a small seed. Loaded anew by ./start.
DROP DATABASE IF EXISTS pos_shop;
DROP DATABASE IF EXISTS pos_hq;
CREATE DATABASE pos_shop CHARACTER SET utf8mb4;
CREATE DATABASE pos_hq CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'pos'@'localhost' IDENTIFIED BY 'pos';
CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pos';
GRANT ALL ON pos_shop.* TO 'pos'@'localhost', 'pos'@'127.0.0.1';
GRANT ALL ON pos_hq.* TO 'pos'@'localhost', 'pos'@'127.0.0.1';
USE pos_shop;

CREATE TABLE shop_data (ShopID INT PRIMARY KEY, ShopName VARCHAR(100) NOT NULL, IsInventory TINYINT NOT NULL DEFAULT 1);
-- The servers and databases through which a shop is reached; shop 1 is HQ.
CREATE TABLE shop_ipconnection (ShopID INT NOT NULL, IPConnection VARCHAR(100) NOT NULL, DatabaseName VARCHAR(64) NOT NULL);
CREATE TABLE documenttype (DocumentTypeID INT PRIMARY KEY, DocumentTypeName VARCHAR(100) NOT NULL, RequestOnlineMode TINYINT NOT NULL DEFAULT 0);
CREATE TABLE document (DocumentID INT NOT NULL, ShopID INT NOT NULL, PRIMARY KEY (DocumentID, ShopID));
CREATE TABLE document_template (TemplateID INT NOT NULL, ShopID INT NOT NULL, TemplateName VARCHAR(100) NOT NULL, PRIMARY KEY (TemplateID, ShopID));
CREATE TABLE materialgroup (MaterialGroupID INT PRIMARY KEY, MaterialGroupName VARCHAR(100) NOT NULL);
CREATE TABLE materialdept (MaterialDeptID INT PRIMARY KEY, MaterialGroupID INT NOT NULL, MaterialDeptName VARCHAR(100) NOT NULL);
-- MaterialTypeID: the material's VAT type; AddUnitLargeID: the unit in which it is added; IsPrefinish: made in the shop's kitchen (manufacturing).
CREATE TABLE materials (MaterialID INT PRIMARY KEY, MaterialCode VARCHAR(50) NOT NULL, MaterialName VARCHAR(200) NOT NULL, MaterialDeptID INT NOT NULL,
  MaterialTypeID INT NOT NULL DEFAULT 1, AddUnitLargeID INT NOT NULL DEFAULT 1, IsPrefinish TINYINT NOT NULL DEFAULT 0);

INSERT INTO shop_data VALUES (1, 'Head office', 1), (2, 'Branch', 1);
INSERT INTO shop_ipconnection VALUES (1, '127.0.0.1', 'pos_hq');
INSERT INTO documenttype VALUES (17, 'Request', 1);
INSERT INTO document VALUES (1, 1);
INSERT INTO document_template VALUES (1, 1, 'Daily order');
INSERT INTO materialgroup VALUES (1, 'Food'), (2, 'Beverage'), (3, 'Packaging');
INSERT INTO materialdept VALUES (1, 1, 'Meat'), (2, 1, 'Sauce'), (3, 2, 'Coffee'), (4, 2, 'Syrup');
INSERT INTO materials SELECT seq, CONCAT('M', LPAD(seq, 3, '0')), CONCAT('Meat cut ', seq), 1, 1 + seq MOD 2, 10 + seq MOD 3, 0 FROM seq_1_to_60;
INSERT INTO materials VALUES (61, 'S001', 'Fish sauce', 2, 1, 2, 0), (62, 'S002', 'Green curry paste', 2, 1, 3, 1),
  (63, 'S003', 'Red curry paste', 2, 1, 3, 1), (64, 'C001', 'Arabica beans', 3, 2, 4, 0), (65, 'Y001', 'Caramel syrup', 4, 2, 5, 1);

USE pos_hq;
CREATE TABLE document LIKE pos_shop.document;
CREATE TABLE document_template LIKE pos_shop.document_template;
CREATE TABLE materialgroup LIKE pos_shop.materialgroup;
CREATE TABLE materialdept LIKE pos_shop.materialdept;
CREATE TABLE materials LIKE pos_shop.materials;
INSERT INTO materialgroup VALUES (1, 'HQ stock'), (2, 'HQ packaging');
INSERT INTO materialdept VALUES (1, 1, 'Dry goods');
INSERT INTO materials VALUES (1, 'HQ001', 'Jasmine rice', 1, 1, 6, 0), (2, 'HQ002', 'Palm sugar', 1, 1, 7, 0);

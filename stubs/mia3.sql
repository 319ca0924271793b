-- Stand-in for the MIA3 database, which belongs to another product: the plainest schema that the
-- service's SELECT reads, with no rows.
CREATE DATABASE IF NOT EXISTS MIA3;
USE MIA3;
CREATE TABLE IF NOT EXISTS MLSPSag (SagsIdent INT, sagsnummer VARCHAR(50), firmaforholdID INT);
CREATE TABLE IF NOT EXISTS MFirmaForhold (ID INT, sagsansvarligID INT);
CREATE TABLE IF NOT EXISTS MLSPPersonale (ID INT, firmaID INT);
CREATE TABLE IF NOT EXISTS MLSPFirma (ID INT, firmanummer VARCHAR(50));
CREATE USER IF NOT EXISTS 'lima'@'localhost' IDENTIFIED BY 'lima';
GRANT ALL ON MIA3.* TO 'lima'@'localhost';

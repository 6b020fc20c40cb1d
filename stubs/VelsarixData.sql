-- Stand-in for the calling stable-management program, which owns VelsarixData.mdb and fills
-- tmpInvoice before it starts BrileVio: the tables and columns that BrileVio reads, with sample rows.
-- Dates are DATETIME, so that they come back as DateTime values, as Jet's Date/Time fields do.
CREATE TABLE tSystem (SystemIR INTEGER PRIMARY KEY, strInvoiceMessage TEXT);
CREATE TABLE tCompany (CompanyIR INTEGER PRIMARY KEY, strName TEXT, strLogoPath TEXT,
  strPostAddress1 TEXT, strPostAddress2 TEXT, strPostAddress3 TEXT, strPostAddress4 TEXT, strPostAddress5 TEXT,
  strPhone1 TEXT, strFax TEXT, strCell TEXT, strEmail TEXT, strVATNo TEXT);
CREATE TABLE tOwner (OwnerIR INTEGER PRIMARY KEY, strAccountsEmail TEXT);
CREATE TABLE tmpInvoice (InvoiceIR INTEGER PRIMARY KEY, refOwnerID INTEGER, lngInvoiceNo INTEGER, dteInvoiceDate DATETIME,
  strTitle TEXT, strInitials TEXT, strFName TEXT, strSurname TEXT,
  strPostAddress1 TEXT, strPostAddress2 TEXT, strPostAddress3 TEXT, strPostAddress4 TEXT, strPostAddress5 TEXT,
  strVATNoOwner TEXT, dblOpeningBalance REAL, dblClosingBalance REAL, dblNinety REAL, dblSixty REAL, dblThirty REAL,
  dblCurrent REAL, dblVExcl REAL, dblVVat REAL, dblNV REAL, dblTotal REAL);
CREATE TABLE tmpInvoiceItem (InvoiceItemIR INTEGER PRIMARY KEY, refInvoiceID INTEGER, strHorseName TEXT, dteDate DATETIME,
  strDescription TEXT, dblDebit REAL, dblCredit REAL, strVatIndicator TEXT);

INSERT INTO tSystem VALUES (1, 'Payment is due within 30 days.');
INSERT INTO tCompany VALUES (1, 'Meadow Stables', '', 'PO Box 12', 'Greenvale', 'Northshire', '', '4001',
  '031 555 0100', '031 555 0101', '082 555 0102', 'office@meadowstables.example', '4120101234');
INSERT INTO tOwner VALUES (1, 'anna@example.com'), (2, ''), (3, 'ben@example.com;accounts@example.com');
INSERT INTO tmpInvoice VALUES
  (1, 1, 1001, '2026-12-01', 'Mrs', 'A', 'Anna', 'Smith', '1 Oak Lane', 'Greenvale', '', '', '4002', '', 100, 250, 0, 0, 0, 150, 131.58, 18.42, 0, 150),
  (2, 2, 1002, '2026-12-01', 'Mr', 'C', 'Carl', 'Jones', '5 Elm Road', 'Hillside', '', '', '4003', '', 0, 80, 0, 0, 0, 80, 70.18, 9.82, 0, 80),
  (3, 3, 1003, '2026-12-01', 'Dr', 'B', 'Ben', 'Brown', '9 Ash Street', 'Riverton', '', '', '4004', '4220305678', 40, 40, 0, 0, 40, 0, 0, 0, 0, 0);
INSERT INTO tmpInvoiceItem VALUES
  (1, 1, 'Storm', '2026-11-03', 'Livery November', 120, 0, 'V'),
  (2, 1, 'Storm', '2026-11-20', 'Farrier', 30, 0, 'V'),
  (3, 2, 'Pebble', '2026-11-15', 'Grazing November', 80, 0, 'V');

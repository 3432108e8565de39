-- Visma Business, the ERP that Visma mode (a Visma command line with /U or /D) reads and updates:
-- a stand-in with the tables and columns that the code's SQL and readers use. Visma Business keeps
-- a system database (named on the command line, e.g. VBSYS) and one database per company, named
-- F and the four-digit company number (F0001); PelnoVik's own database beside them
-- (PelnoVik_<system database>) is made by the program itself (Visma_CreateBBDb).
-- The BB_ names are the views that PelnoVik lays over Visma's tables (Setup_Visma scripts, not
-- in the sources); here they are plain tables. See README, "Visma mode".

-- ---------------------------------------------------------------- system database
CREATE TABLE EftInf (
  PK INTEGER NOT NULL PRIMARY KEY,
  ActHst INTEGER DEFAULT 0,          -- days the export history (backups) is kept
  BankProc INTEGER DEFAULT 0,        -- bits: 8 overwrite the export file, 32 a report per account
  EftVer TEXT, EftDbNm TEXT,         -- PelnoVik database version and name
  EftKey TEXT,                       -- system user
  EftDtP TEXT                        -- program data folder (log, reports)
);
CREATE TABLE Frm (FrmNo INTEGER NOT NULL PRIMARY KEY, Nm TEXT);
CREATE TABLE BB_UserAccView (
  Usr TEXT NOT NULL, OnlyActiveFirm INTEGER DEFAULT 0, OnlyActivePayment INTEGER DEFAULT 0,
  UserRemittanceAccess TEXT,         -- name of the table below
  VbusVer TEXT
);
CREATE TABLE BB_UsrRmAcc (
  Usr TEXT NOT NULL, DatabaseName TEXT, FrmNo INTEGER,
  OnlyActiveFirm INTEGER DEFAULT 0, OnlyActivePayment INTEGER DEFAULT 0, Origin TEXT
);
CREATE TABLE BB_ETFInf (OnlyUserRmAcc INTEGER DEFAULT 0);

-- ---------------------------------------------------------------- company database (Fnnnn)
CREATE TABLE FrmData (Cur INTEGER);
CREATE TABLE BB_RemitDef (
  BPartNo INTEGER NOT NULL, StdBPartNo INTEGER, FirmAd1 TEXT, FirmAd2 TEXT, FirmAd3 TEXT,
  FirmPNo TEXT, FirmPArea TEXT, FirmOrg TEXT, ISOCurrency TEXT, FirmCurrency INTEGER,
  FirmCountry TEXT, OurBankCustNo TEXT, Division TEXT, BankAcc TEXT, FeeAcc TEXT
);
-- One row per open payment line; BB_BPmtLnBal holds the lines of accounts paid on net balance.
CREATE TABLE BB_BPmtLn (
  BPartNo INTEGER, OurPmtAcc TEXT, PaymentTypes TEXT, PmtLineNo INTEGER, "LineNo" INTEGER,
  NoDebitBalance INTEGER DEFAULT 0, BankName TEXT, CustNoBank TEXT, Division TEXT, LineType TEXT,
  OneInvoiceEachPayment INTEGER DEFAULT 0, PayISO TEXT, InvoISO TEXT, OurAccISO TEXT, Cur INTEGER,
  CyrrencyCode TEXT, AmountCurrency REAL, AmountDomestic REAL, CurrAmount REAL,
  CurrCashAmount REAL, AgreedExchRate REAL, AgreedWith TEXT, TermContract TEXT, TermExchRate REAL,
  CostDomestic TEXT, CostForeign TEXT, DebitDate TEXT, VoucherDate TEXT, CreditNoteDays INTEGER,
  AllowNegativValue INTEGER DEFAULT 0, BatchRemittance INTEGER DEFAULT 0, PmtMethod TEXT,
  EftFormType TEXT, InvoiceNo TEXT, CidCode TEXT, RecipReference TEXT, CustomerNo TEXT,
  SupNo INTEGER, Info4 TEXT, DeclCode TEXT, DeclText TEXT,
  ReceiptAcc TEXT, ReceiptNm TEXT, ReceiptAd1 TEXT, ReceiptAd2 TEXT, ReceiptAd3 TEXT,
  ReceiptPNo TEXT, ReceiptPArea TEXT, ReceiptCountry TEXT, ReceiptOrgNo TEXT,
  ReceiptPostgiro TEXT, ReceiptSwiftCode TEXT, ReceiptBankcode TEXT, ReceiptBankCountry TEXT,
  ReceiptSwiftAd1 TEXT, ReceiptSwiftAd2 TEXT, ReceiptSwiftAd3 TEXT, ReceiptSwiftAd4 TEXT
);
CREATE TABLE BB_BPmtLnBal AS SELECT * FROM BB_BPmtLn WHERE 0;
-- Visma's payments and payment lines, which the run marks (LnSt 2 sent, LckSt 0 unlocked).
CREATE TABLE BPmt (
  BPmtNo INTEGER NOT NULL PRIMARY KEY, PmtSt INTEGER DEFAULT 0, LckSt INTEGER DEFAULT 0,
  TrfDt INTEGER, ChDt INTEGER, ChTm INTEGER, ChUsr TEXT
);
CREATE TABLE BPmtLn (
  BPmtNo INTEGER NOT NULL, LnNo INTEGER NOT NULL, LnSt INTEGER DEFAULT 0, LckSt INTEGER DEFAULT 0,
  NtfTxt TEXT, TxtCd TEXT, TxtLn TEXT, RetCd TEXT, RecDt INTEGER, CAm REAL, JNo INTEGER, EntNo INTEGER, SupNo INTEGER DEFAULT 0,
  CustNo INTEGER DEFAULT 0, TrfDt INTEGER, ChDt INTEGER, ChTm INTEGER, ChUsr TEXT,
  PRIMARY KEY (BPmtNo, LnNo)
);
-- The open supplier and customer entries that a payment line pays; a rejected line frees its
-- entry for remittance again (ExcRmt, DebDir 0).
CREATE TABLE OpSupTr (JNo INTEGER NOT NULL, EntNo INTEGER NOT NULL, ExcRmt INTEGER DEFAULT 0);
CREATE TABLE OpCustTr (JNo INTEGER NOT NULL, EntNo INTEGER NOT NULL, DebDir INTEGER DEFAULT 0);

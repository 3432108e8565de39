-- Stand-in for the customer's ERP database (the customer's own system can't be had): the
-- customers and their open items that the matching queries, stored through the ERP query setup
-- (ERPQuery/ERPQueryLine, MatchType 1 automatic and 2 manual), read. An SQLite file made from this
-- script is reached through the DAL with the connection string of its DB_Profile row, as the
-- program's own database is (see README, "Matching").
-- Amounts are in the currency's major unit, as an ERP keeps them; the automatic queries return
-- them in hundredths (Amount*100 AS BBRET_Amount), the manual ones as they are.

CREATE TABLE [Customer] (
  [CustomerNo] TEXT COLLATE NOCASE NOT NULL,
  [Name] TEXT COLLATE NOCASE,
  [Address] TEXT COLLATE NOCASE,
  [Zip] TEXT COLLATE NOCASE,
  [BankAccount] TEXT COLLATE NOCASE
);

CREATE TABLE [OpenItem] (
  [ClientNo] TEXT COLLATE NOCASE,
  [CustomerNo] TEXT COLLATE NOCASE NOT NULL,
  [InvoiceNo] TEXT COLLATE NOCASE NOT NULL,
  [Amount] DOUBLE DEFAULT 0,
  [Currency] TEXT COLLATE NOCASE,
  [DueDate] DATETIME,
  [MatchID] TEXT COLLATE NOCASE
);

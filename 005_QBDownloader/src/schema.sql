-- The database SalesOutlookQB that QBDownloader (005) fills: sqlite3 $ADODB_DATA/SalesOutlookQB.db < 005_QBDownloader/src/schema.sql
CREATE TABLE QBAccounts (ListID TEXT, AccountNumber TEXT, FullName TEXT, BillAddressAddr1 TEXT, BillAddressAddr2 TEXT,
  BillAddressAddr3 TEXT, BillAddressAddrCity TEXT, BillAddressState TEXT, BillAddressPostalCode TEXT, Phone TEXT, Fax TEXT,
  [Account Name] TEXT, FirstName TEXT, LastName TEXT, [Account Manager] TEXT, Email TEXT);
CREATE TABLE QBInvoices (CustomerRefListID TEXT, CustomerRefFullName TEXT, TxnID TEXT, TxnDate TEXT, RefNumber TEXT,
  SubTotal MONEY, SalesTaxTotal MONEY, AppliedAmount MONEY, BalanceRemaining MONEY, TxnType TEXT, [Invoice Total] MONEY);
CREATE TABLE QBInvoiceLineitems (CustomerRefListID TEXT, RefNumber TEXT, CustomerRefFullName TEXT, TxnDate TEXT, TxnID TEXT,
  TxnLineID TEXT, LineTaxCode TEXT, InvoiceLineItemRefFullName TEXT, InvoiceLineDesc TEXT, InvoiceLineQuantity FLOAT,
  InvoiceLineRate FLOAT, InvoiceLineAmount MONEY, InvoiceLineSeqNo INTEGER);

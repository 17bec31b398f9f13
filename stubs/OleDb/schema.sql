-- Stand-in for the recording system's SQL Server database: the tables and columns that the
-- conversion writes and reads, created empty in each new SQLite database by the OleDb stand-in.
CREATE TABLE Departments (DepartmentID INTEGER PRIMARY KEY AUTOINCREMENT, DeptName TEXT);
CREATE TABLE Options (OptionKey TEXT, OptionValue TEXT);
CREATE TABLE Instruments (InstrumentID INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT, Code TEXT, BookTypeID INTEGER,
  Party1 TEXT, Party2 TEXT, IsDocumentType INTEGER, Active INTEGER, CanRelease INTEGER, Restricted INTEGER,
  ShowMainTab INTEGER, ShowFeeTab INTEGER, ShowRelatingTab INTEGER, ShowLegalsTab INTEGER);
CREATE TABLE Cities (CityID INTEGER PRIMARY KEY AUTOINCREMENT, CityName TEXT);
CREATE TABLE Subdivisions (SubdivisionID INTEGER PRIMARY KEY AUTOINCREMENT, CityID INTEGER, SubCode TEXT, SubdivisionName TEXT);
CREATE TABLE Customers (CustomerID INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT, Address1 TEXT, Address2 TEXT, City TEXT,
  State TEXT, Zip TEXT, Credit DECIMAL, Debit DECIMAL, Active INTEGER, PrintReturnLabels INTEGER, ExternalID TEXT);
CREATE TABLE PartyLookup (PartyLookupID INTEGER PRIMARY KEY AUTOINCREMENT, PartyName TEXT, Address1 TEXT, Address2 TEXT,
  City TEXT, State TEXT, Zip TEXT, PartyCode TEXT);
CREATE TABLE Users (UserID INTEGER PRIMARY KEY AUTOINCREMENT, UserName TEXT, FullName TEXT, Title TEXT, Password TEXT,
  Active INTEGER, CashDrawerID INTEGER);
CREATE TABLE Documents (DocID INTEGER PRIMARY KEY AUTOINCREMENT, DocNumber TEXT, DepartmentID INTEGER, Pages INTEGER,
  DocumentDate DATETIME, RecordDateTime DATETIME, CustomerID INTEGER, Notes TEXT, Consideration DECIMAL, UCCDesc TEXT,
  ReturnTo TEXT, ReturnAdd1 TEXT, ReturnAdd2 TEXT, ReturnCity TEXT, ReturnState TEXT, ReturnZip TEXT,
  DateReturned DATETIME, CreateDateTime DATETIME, CreatorID INTEGER, LastModDateTime DATETIME, LastModID INTEGER,
  PrintReturnLabel INTEGER, eRecorded INTEGER, ReceiptID INTEGER, FileNumber TEXT, OldDocNumber TEXT, Paid DECIMAL,
  eVendorID INTEGER, ReceivedFrom TEXT, TitleNumber TEXT, ReleasedBy TEXT, DateValidated DATETIME);
CREATE TABLE EventLog (EventLogID INTEGER PRIMARY KEY AUTOINCREMENT, Title TEXT, UserID INTEGER, EventDateTime DATETIME,
  Details TEXT, ItemType INTEGER, ItemID INTEGER, Workstation TEXT, WorkflowTaskID INTEGER);
CREATE TABLE DocInstruments (DocInstrumentID INTEGER PRIMARY KEY AUTOINCREMENT, DocID INTEGER, InstrumentID INTEGER,
  Book TEXT, Page TEXT, IsPrimary INTEGER);
CREATE TABLE Legals (LegalID INTEGER PRIMARY KEY AUTOINCREMENT, DocID INTEGER, CityID INTEGER, SubdivisionID INTEGER,
  Lot TEXT, Block TEXT, Twp TEXT, Rge TEXT, Sec TEXT, Legal TEXT, Notes TEXT, Custom1 TEXT, Custom2 TEXT, Custom3 TEXT,
  Sort INTEGER, SurveyName TEXT);
CREATE TABLE Parties (PartyID INTEGER PRIMARY KEY AUTOINCREMENT, DocID INTEGER, PartyName TEXT, PartyType INTEGER, SortOrder INTEGER);
CREATE TABLE PartyAddresses (PartyAddressID INTEGER PRIMARY KEY AUTOINCREMENT, PartyID INTEGER, Address1 TEXT, Address2 TEXT,
  City TEXT, State TEXT, Zip TEXT);
CREATE TABLE RelatedDocs (RelatedDocsID INTEGER PRIMARY KEY AUTOINCREMENT, RelatedDocID INTEGER, DocID INTEGER,
  RelatedDocNumber TEXT, PartialRelease INTEGER, FullRelease INTEGER, Released INTEGER);
CREATE TABLE AssessorNumbers (AssessorNumberID INTEGER PRIMARY KEY AUTOINCREMENT, DocID INTEGER, AssessorNumber TEXT, FromReceipt INTEGER);
CREATE TABLE Collateral (CollateralID INTEGER PRIMARY KEY AUTOINCREMENT, DocID INTEGER, Yr TEXT, Make TEXT, VIN TEXT, Notes TEXT);
CREATE TABLE Images (ImageID INTEGER PRIMARY KEY AUTOINCREMENT, DocID INTEGER, RelativePath TEXT, FileName TEXT, PageNumber INTEGER);
CREATE TABLE ZipCodes (Zip TEXT, City TEXT, State TEXT);
CREATE TABLE Receipts (ReceiptID INTEGER PRIMARY KEY AUTOINCREMENT, ReceiptNumber TEXT, ReceiptDateTime DATETIME,
  ReceivedFrom TEXT, ReturnedTo TEXT, FileNo TEXT, Grantor TEXT, Grantee TEXT);

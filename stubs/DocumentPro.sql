-- Stand-in for the Document Pro database (SQL Server) that AlteVan converts into, in SQLite, for the
-- OLE DB stand-in in stubs/OleDb: just the tables and columns that the program and the
-- ConversionStorage replacement read and write. Make a destination with
--   sqlite3 <folder>/<database>.db < stubs/DocumentPro.sql
-- Identity keys are INTEGER PRIMARY KEY AUTOINCREMENT, so that IDENT_CURRENT answers.

CREATE TABLE Departments (DeptID INTEGER PRIMARY KEY AUTOINCREMENT, DeptName varchar(50) NOT NULL);
CREATE TABLE Options (OptionKey varchar(50) NOT NULL PRIMARY KEY, OptionValue varchar(255));
CREATE TABLE Users (UserID INTEGER PRIMARY KEY AUTOINCREMENT, UserName varchar(20) NOT NULL, FullName varchar(50),
    Password varchar(50), CashdrawerID int, Active bit);
CREATE TABLE Documents (DocID INTEGER PRIMARY KEY AUTOINCREMENT, DocNumber varchar(50) NOT NULL, DocDate datetime,
    RecordDateTime datetime, DepartmentID int, Consideration money, Notes text, CreatorID int, DateCreated datetime,
    DateModified datetime, DateReturned datetime, DateValidated datetime, Pages int, CustomerID int, UCCDesc text,
    ReturnTo varchar(50), ReturnAddress1 varchar(50), ReturnAddress2 varchar(50), ReturnCity varchar(50),
    ReturnState varchar(2), ReturnZip varchar(10), FileNumber varchar(20), OldDocNumber varchar(50), Paid int,
    eVendorID int, ReceivedFrom varchar(50), TitleNumber varchar(50), ReleasedBy varchar(50), ReceiptID int);
CREATE TABLE Receipts (ReceiptID INTEGER PRIMARY KEY AUTOINCREMENT, ReceiptNumber varchar(20) NOT NULL,
    ReceiptDateTime datetime, Memo text, CustomerID int, CustomerName varchar(70), Amount money);
CREATE TABLE ReceiptItems (ReceiptItemID INTEGER PRIMARY KEY AUTOINCREMENT, ReceiptID int, DocID int,
    InstrumentID int, ChargeTotal money);
CREATE TABLE Transactions (TransactionID INTEGER PRIMARY KEY AUTOINCREMENT, ReceiptID int, ReceiptItemID int,
    DocID int, AccountID int, Amount money, PaymentType varchar(20));
CREATE TABLE EventLogs (EventLogID INTEGER PRIMARY KEY AUTOINCREMENT, Title varchar(50), Details text,
    ItemType int, EventDateTime datetime, UserID int, ItemID int, WorkStation varchar(50));
CREATE TABLE Instruments (InstrumentID INTEGER PRIMARY KEY AUTOINCREMENT, Name varchar(50), Code varchar(15),
    BookTypeID int, Party1 varchar(50), Party2 varchar(50));
CREATE TABLE DocInstruments (DocInstrumentID INTEGER PRIMARY KEY AUTOINCREMENT, DocID int, InstrumentID int,
    Book varchar(20), Page varchar(20));
CREATE TABLE Legals (LegalID INTEGER PRIMARY KEY AUTOINCREMENT, DocID int, CityID int, SubdivisionID int,
    Lot varchar(10), Block varchar(3), Twp varchar(7), Rge varchar(7), Sec varchar(2), Legal varchar(80), Notes text,
    Custom1 varchar(20), Custom2 varchar(20), Custom3 varchar(20), Sort int, SurveyName varchar(256),
    AbstractNumber int, Page int, LegalCompare bigint);
CREATE TABLE Subdivisions (SubdivisionID INTEGER PRIMARY KEY AUTOINCREMENT, SubdivisionName varchar(70),
    SubCode varchar(10), CityID int, Condo bit, Description text, JurisdictionID int, Rge varchar(7),
    Twp varchar(7), Sec varchar(2));
CREATE TABLE SubdivisionUnits (SubdivisionUnitID INTEGER PRIMARY KEY AUTOINCREMENT, SubdivisionID int,
    Block varchar(3), Lot varchar(10), Notes text);
CREATE TABLE Customers (CustomerID INTEGER PRIMARY KEY AUTOINCREMENT, Name varchar(70), Address1 varchar(50),
    Address2 varchar(50), City varchar(50), State varchar(2), Zip varchar(10), Phone varchar(20), Fax varchar(20),
    Email varchar(50), Contact varchar(50), Notes text, ExternalID varchar(20));
CREATE TABLE Parties (PartyID INTEGER PRIMARY KEY AUTOINCREMENT, DocID int, PartyName varchar(70), PartyType int,
    SortOrder int);
CREATE TABLE PartyAddresses (PartyAddressID INTEGER PRIMARY KEY AUTOINCREMENT, PartyID int, Address1 varchar(50),
    Address2 varchar(50), City varchar(50), State varchar(2), Zip varchar(10));
CREATE TABLE RelatedDocs (RelatedDocsID INTEGER PRIMARY KEY AUTOINCREMENT, RelatedDocID int, DocID int,
    RelatedDocNumber varchar(50), PartialRelease bit, FullRelease bit, Released bit);
CREATE TABLE AssessorNumbers (AssessorNumberID INTEGER PRIMARY KEY AUTOINCREMENT, DocID int,
    AssessorNumber varchar(50), FromReceipt bit);
CREATE TABLE Images (ImageID INTEGER PRIMARY KEY AUTOINCREMENT, DocID int, RelativePath varchar(255),
    FileName varchar(255), PageNumber int);
CREATE TABLE Cities (CityID INTEGER PRIMARY KEY AUTOINCREMENT, CityName varchar(50), CityCode varchar(10));
CREATE TABLE TRS (TRSID INTEGER PRIMARY KEY AUTOINCREMENT, township varchar(7), range varchar(7), section varchar(2));

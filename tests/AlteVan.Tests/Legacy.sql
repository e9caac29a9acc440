-- The legacy recording database that AlteVan converts from, in SQLite for the OLE DB stand-in: the
-- tables and columns that the conversions read. The tests add their rows to it.
CREATE TABLE DOC (doc_no int, user_doc_no varchar(20), doc_date datetime, recorded_date datetime,
    recorded_time varchar(12), doc_type varchar(10), refno varchar(30), consider_amt varchar(20), doc_pages int);
CREATE TABLE DELIVER (doc_no int, last_name varchar(60), address_1 varchar(60), address_2 varchar(60),
    city varchar(30), state varchar(20), zip_zone varchar(15), date_delivered datetime);
CREATE TABLE NOTES (doc_no int, notes text);
CREATE TABLE Location (doc_no int, book varchar(10), page varchar(10));
CREATE TABLE DOCFEES (doc_no int, fee money);
CREATE TABLE WorkhorseActivityLog (LogID int, ModuleID int, ActivityID int, UserName varchar(40), TimeDate datetime,
    StationName varchar(30), PrimaryKeyString varchar(20), DataObjectString1 varchar(50),
    DataObjectString2 varchar(50), Reason varchar(50));
CREATE TABLE WorkhorseActivity (ModuleID int, ActivityID int, ActivityDesc varchar(50));
CREATE TABLE TRACTIDX (doc_no int, seq_no int, section varchar(3), township varchar(5), township_dir varchar(1),
    range varchar(5), range_dir varchar(1), qqq varchar(2), qq varchar(2), q varchar(2), GovtLot varchar(40),
    notes varchar(100));
CREATE TABLE SUBDIDX (doc_no int, seq_no int, subd_code varchar(12), block varchar(6), lot varchar(12),
    outlot varchar(12), portion varchar(40), XtraInfo varchar(40), notes varchar(100));
CREATE TABLE COMNADDR (doc_no int, seq_no int, house_no varchar(10), house_fraction int, street_dir varchar(2),
    street varchar(40), apt_lot_box_no varchar(10), city varchar(30), state varchar(2), zip_zone varchar(10));
CREATE TABLE GOVTLOTIDX (township varchar(5), range varchar(5), section varchar(3), govtlot varchar(5),
    q varchar(2), qq varchar(2), qqq varchar(2));
CREATE TABLE SUBDCODE (subd_code varchar(12), subd_name varchar(80));
CREATE TABLE SUBDBLOCKS (subd_code varchar(12), block varchar(6), min_lot varchar(6), max_lot varchar(6),
    min_outlot varchar(6), max_outlot varchar(6));
CREATE TABLE CUSTOMER (cust_no int, last_name varchar(40), first_name varchar(30), middle_name varchar(30),
    name_suffix varchar(10), address_1 varchar(50), address_2 varchar(50), city varchar(30), state varchar(2),
    zip_zone varchar(10));
CREATE TABLE CONTACT_INFO (CUST_NO int, CONTACT varchar(50), TITLE varchar(50), PHONE varchar(20), FAX varchar(20),
    EMAIL varchar(50));
CREATE TABLE PARTY (doc_no int, section int, seq_no int, last_name varchar(60), first_name varchar(30),
    middle_name varchar(30), name_suffix varchar(10), attribute varchar(20));
CREATE TABLE ASSOCDOC (doc_no int, assoc_doc_no varchar(20));
CREATE TABLE PARCEL (doc_no int, seq_no int, parcel_no varchar(30));
CREATE TABLE FD_Documents (GUID varchar(40), FD_BEE5029A varchar(20), ActRevision int, CreatedOn datetime);
CREATE TABLE FD_Images (DocGUID varchar(40), RevNo int, StorageRevLocationSubID int, StorageRev int,
    SourceFileName varchar(100), PageNo int, CreatedOn datetime);

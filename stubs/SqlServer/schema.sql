-- The Globe database of the SQL Server stand-in: every table and column that the service's queries and the
-- SDK stand-in name, with no rows. Dates are stored as text 'yyyy-MM-dd HH:mm:ss'; debtor numbers right-aligned
-- in 6, order and invoice numbers in 8. Text that the service reads without a NULL check defaults to ''.
CREATE TABLE cicmpy (debnr TEXT, cmp_wwn TEXT, cmp_name TEXT DEFAULT '', cmp_fadd1 TEXT, cmp_fpc TEXT, cmp_fcity TEXT, cmp_fctry TEXT,
  StateCode TEXT, cmp_tel TEXT, cmp_e_mail TEXT, cnt_id TEXT, PriceList TEXT, TextField7 TEXT, textfield18 TEXT, textfield19 TEXT,
  numberfield1 FLOAT, DeliveryMethod TEXT, YesNofield1 INTEGER, YesNofield2 INTEGER, YesNofield3 INTEGER, YesNofield4 INTEGER,
  YesNofield5 INTEGER, ClassificationId TEXT, DefaultSelCode TEXT, cmp_acc_man INTEGER, CreditLine FLOAT, cmp_status TEXT,
  Currency TEXT, PaymentCondition TEXT, Category_01 TEXT, sysmodified DATETIME);
CREATE TABLE cicntp (cnt_id TEXT, cmp_wwn TEXT, FullName TEXT, cnt_f_name TEXT, cnt_m_name TEXT, cnt_l_name TEXT, cnt_f_tel TEXT,
  cnt_email TEXT, active_y INTEGER);
CREATE TABLE Addresses (Account TEXT, ContactPerson TEXT, Type TEXT, AddressLine1 TEXT, AddressLine2 TEXT, AddressLine3 TEXT,
  PostCode TEXT, City TEXT, StateCode TEXT, County TEXT, Country TEXT, Phone TEXT, Fax TEXT);
CREATE TABLE humres (res_id INTEGER, fullname TEXT DEFAULT '', sur_name TEXT, first_name TEXT, middle_name TEXT, initialen TEXT, mv1 TEXT,
  mail TEXT, telnr_werk TEXT, telnr_werk2 TEXT, BackOfficeBlocked INTEGER, job_title TEXT, emp_type TEXT, sysmodified DATETIME);
CREATE TABLE Items (ItemCode TEXT, Description TEXT DEFAULT '', Description_0 TEXT, Description_1 TEXT, Description_2 TEXT, Description_3 TEXT,
  Description_4 TEXT, LongDescription TEXT, TextDescription TEXT, Type TEXT, Condition TEXT, IsStockItem INTEGER, Assortment TEXT,
  Class_01 TEXT, Class_02 TEXT, Class_03 TEXT, Class_04 TEXT, Class_05 TEXT, Class_06 TEXT, Class_07 TEXT, Class_08 TEXT,
  Class_09 TEXT, Class_10 TEXT, aant_verp FLOAT, SalesPackagePrice FLOAT, PackageDescription TEXT DEFAULT '', SalesVatCode TEXT, WareHouse TEXT,
  UserField_01 TEXT, UserField_02 TEXT, UserField_03 TEXT, UserField_04 TEXT, UserField_05 TEXT, UserField_06 TEXT,
  UserField_07 TEXT, UserField_08 TEXT, UserField_09 TEXT, UserField_10 TEXT, UserDate_01 DATETIME, UserDate_02 DATETIME,
  UserDate_03 DATETIME, UserDate_04 DATETIME, UserDate_05 DATETIME, UserNumber_01 FLOAT, UserNumber_02 FLOAT, UserNumber_03 FLOAT,
  UserNumber_04 FLOAT, UserNumber_05 FLOAT, UserNumber_06 FLOAT, UserNumber_07 FLOAT, UserNumber_08 FLOAT, UserNumber_09 FLOAT,
  UserNumber_10 FLOAT, UserNumber_11 FLOAT, UserNumber_12 FLOAT, UserNumber_13 FLOAT, UserYesNo_01 INTEGER, UserYesNo_02 INTEGER,
  UserYesNo_03 INTEGER, UserYesNo_04 INTEGER, UserYesNo_05 INTEGER, Picture BLOB, PictureFilename TEXT, Sysmodified DATETIME);
CREATE TABLE btwtrs (btwtrans TEXT, btwper FLOAT, exclus TEXT);
CREATE TABLE ItemAssortment (Assortment TEXT, Code TEXT DEFAULT '', Description TEXT, Description_0 TEXT, Description_1 TEXT,
  Description_2 TEXT, Description_3 TEXT, Description_4 TEXT);
CREATE TABLE ItemClasses (ClassID INTEGER, ItemClassCode TEXT DEFAULT '', Description TEXT DEFAULT '');
CREATE TABLE artext (artcode TEXT, ex_artcode TEXT, tekst TEXT);
CREATE TABLE itemrelations (itemcode TEXT, itemcoderelated TEXT, Type INTEGER);
CREATE TABLE stfoms (prijslijst TEXT, oms30_0 TEXT);
CREATE TABLE staffl (prijslijst TEXT, artcode TEXT, linetype INTEGER, kort_pbn TEXT, aantal1 FLOAT, bedr1 FLOAT, aantal2 FLOAT,
  bedr2 FLOAT, aantal3 FLOAT, bedr3 FLOAT, aantal4 FLOAT, bedr4 FLOAT, aantal5 FLOAT, bedrag5 FLOAT, quantity6 FLOAT, price6 FLOAT,
  quantity7 FLOAT, price7 FLOAT, quantity8 FLOAT, price8 FLOAT, quantity9 FLOAT, price9 FLOAT, quantity10 FLOAT, price10 FLOAT,
  validfrom DATETIME, validto DATETIME);
CREATE TABLE StockBalances (ItemCode TEXT, Warehouse TEXT, Quantity FLOAT);
CREATE TABLE CSSDKSTOCK (Itemcode TEXT, Stock FLOAT, Plank FLOAT, InOrder FLOAT, InBestelling FLOAT);
CREATE TABLE ordlev (levwijze TEXT, oms40_0 TEXT);
CREATE TABLE orkrg (ordernr TEXT, debnr TEXT, docnumber TEXT, refer TEXT, levwijze TEXT, orddat DATETIME, afldat DATETIME,
  ord_soort TEXT, afgehandld INTEGER, fiattering TEXT, ordbv_afgd INTEGER, pakbon_afg INTEGER, notes TEXT);
CREATE TABLE orsrg (ordernr TEXT, regel INTEGER, artcode TEXT, oms45 TEXT, esr_aantal FLOAT, prijs_n FLOAT, bdr_ev_ed_val FLOAT,
  ar_soort TEXT, aant_gelev FLOAT, afldat DATETIME, instruction TEXT);
CREATE TABLE frhkrg (faknr TEXT, debnr TEXT, fakdebnr TEXT, ordernr TEXT, fakdat DATETIME, refer TEXT, docnumber TEXT,
  DocAttachmentID TEXT);
CREATE TABLE BankTransactions (Type TEXT, Status TEXT, EntryNumber TEXT, TransactionType TEXT, DebtorNumber TEXT,
  InvoiceNumber TEXT, AmountDC FLOAT, MatchID INTEGER, DueDate DATETIME);
CREATE TABLE BacoDiscussions (ID TEXT, Filename TEXT, Document BLOB);

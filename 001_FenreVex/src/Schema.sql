-- Assessee.mdb as a SQLite file (read by the OleDb stand-in in stubs/OleDb): the tables and
-- columns that FenreVex and TPReminder read and write. stubs/setup makes the file from this.
-- DATETIME columns hold 'yyyy-MM-dd' or 'yyyy-MM-dd HH:mm:ss' text and are read back as Dates.
-- SearchDate, ReceiptDate and ReturnDate stay TEXT: the programs write them as dd/MM/yyyy or
-- dd-MM-yyyy text and compare or show that text.

CREATE TABLE AssesseeInfo (
    AssesseeNo INTEGER PRIMARY KEY,
    PAN TEXT,
    Assessee_Name TEXT,
    Date_of_Birth DATETIME
);

CREATE TABLE DocumentSetting (
    ITRVSearchText TEXT,
    IntimationSearchText TEXT,
    ITRVReceipt TEXT,
    SearchDate TEXT,
    SettingFlag INTEGER,
    UseSSL INTEGER,
    UseIMAP INTEGER,
    Pop3Host TEXT,
    PortNumber TEXT,
    LoginID TEXT,
    UserPassword TEXT,
    AdditionalEmail TEXT
);

CREATE TABLE [Assessee Document Manager] (
    AssesseeNo INTEGER,
    PAN TEXT,
    Assessee_Name TEXT,
    ReceiptDate TEXT,
    MailType TEXT,
    MailSubject TEXT,
    Remark TEXT,
    AY TEXT,
    AckNo TEXT,
    ReturnDate TEXT
);

CREATE TABLE ReminderDetails (
    ReminderID INTEGER PRIMARY KEY AUTOINCREMENT,
    AssesseeNo INTEGER,
    AssesseeName TEXT,
    ReminderMessage TEXT,
    ReminderDate DATETIME,
    DaysBeforToRemind INTEGER
);

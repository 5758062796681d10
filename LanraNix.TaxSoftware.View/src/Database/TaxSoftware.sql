-- The program's own SQLite database, as it ships: the layout of version 21.1.0.0.
-- The program creates it from this script when the database file is missing; at startup the
-- QueryBuilder scripts bring it to the program's current version (TitleVersion, product keys,
-- OptionToEfile, filing deadlines, TopDomainList).
BEGIN TRANSACTION;

CREATE TABLE Setting (
    Id                         INTEGER       PRIMARY KEY NOT NULL,
    SoftwareId                 INT,
    SoftwareTitle              VARCHAR (50)  COLLATE NOCASE,
    PriorVersion_DirectoryName VARCHAR (300) COLLATE NOCASE,
    Status                     VARCHAR (20)  COLLATE NOCASE);

-- The edition (SoftwareId: 1 ACA, 2 LaserLink, 3 TaxRight) and whether the 2021 filing season is open.
INSERT INTO Setting (Id, SoftwareId, SoftwareTitle, PriorVersion_DirectoryName, Status)
    VALUES (1, 2, '2021 LaserLink Software by LanraNix', '', 'Active');

CREATE TABLE Preparer (
    Id                INTEGER       PRIMARY KEY AUTOINCREMENT NOT NULL,
    PreparerEntityId  INT,
    ProductKey        VARCHAR (14)  NOT NULL COLLATE NOCASE,
    SoftwareTitle     VARCHAR (50)  COLLATE NOCASE,
    ProductName       VARCHAR (4)   COLLATE NOCASE,
    PreparerFirstName VARCHAR (50)  COLLATE NOCASE,
    PreparerLastName  VARCHAR (50)  COLLATE NOCASE,
    PreparerName2     VARCHAR (50)  COLLATE NOCASE,
    PreparerAddress1  VARCHAR (50)  COLLATE NOCASE,
    PreparerAddress2  VARCHAR (50)  COLLATE NOCASE,
    PreparerCity      VARCHAR (50)  COLLATE NOCASE,
    PreparerState     VARCHAR (2)   COLLATE NOCASE,
    PreparerZipCode   VARCHAR (10)  COLLATE NOCASE,
    PreparerPhone     VARCHAR (15)  COLLATE NOCASE,
    PreparerPhoneExt  VARCHAR (10)  COLLATE NOCASE,
    PreparerFax       VARCHAR (15)  COLLATE NOCASE,
    PreparerEmail     VARCHAR (50)  COLLATE NOCASE,
    UserId            VARCHAR (40)  COLLATE NOCASE,
    PartnerWebsite    VARCHAR (200) COLLATE NOCASE,
    IsAccountCreated  BIT,
    hasTutorials      BIT,
    IsEfileGuide      BIT,
    IsTestPrint       BIT,
    showEFileMessage  BIT,
    isCorrectMessage  BIT,
    IsEfilePromoted   BIT,
    IsRegistered      BIT,
    InstallGuid       VARCHAR (50)  COLLATE NOCASE,
    IsUsed            BIT,
    ErrorLink         VARCHAR (200) COLLATE NOCASE,
    IsEfilePopUp      BIT);

-- The program's one preparer record: not registered, no e-file account, on-screen instructions on.
INSERT INTO Preparer (ProductKey, SoftwareTitle, PartnerWebsite, IsAccountCreated, hasTutorials, IsEfileGuide,
                      IsTestPrint, showEFileMessage, isCorrectMessage, IsEfilePromoted, IsRegistered, InstallGuid,
                      IsUsed, ErrorLink, IsEfilePopUp)
    VALUES ('', 'LSL', '', 0, 'TRUE', 0, 0, 0, 0, 0, 0, lower(hex(randomblob(16))), 0, '', 0);

CREATE TABLE SoftwareProductKey (
    Id            INTEGER      PRIMARY KEY AUTOINCREMENT NOT NULL,
    CodeNumber    VARCHAR (14) COLLATE NOCASE,
    PartnerName   VARCHAR (100) COLLATE NOCASE,
    PartnerSite   VARCHAR (100) COLLATE NOCASE,
    SoftwareTitle VARCHAR (10) COLLATE NOCASE);

CREATE TABLE FilingDeadlines (
    Id               INTEGER      PRIMARY KEY AUTOINCREMENT NOT NULL,
    FormType         VARCHAR (20) COLLATE NOCASE,
    RecipientCopy    VARCHAR (20) COLLATE NOCASE,
    PaperFiling      VARCHAR (20) COLLATE NOCASE,
    ElectronicFiling VARCHAR (20) COLLATE NOCASE,
    SoftwareVersion  VARCHAR (5)  COLLATE NOCASE);

-- Payers (filers). TaxId is stored encrypted.
CREATE TABLE Filer (
    Id                     INTEGER       PRIMARY KEY AUTOINCREMENT NOT NULL,
    TaxId                  VARCHAR (100) COLLATE NOCASE,
    IsTaxIdSSN             BIT,
    EntityName1            VARCHAR (80)  COLLATE NOCASE,
    EntityName2            VARCHAR (80)  COLLATE NOCASE,
    CompContactName        VARCHAR (80)  COLLATE NOCASE,
    CompContactEmail       VARCHAR (100) COLLATE NOCASE,
    AddressStreetLine1     VARCHAR (80)  COLLATE NOCASE,
    AddressStreetLine2     VARCHAR (80)  COLLATE NOCASE,
    AddressCity            VARCHAR (50)  COLLATE NOCASE,
    AddressStateOrProvince VARCHAR (50)  COLLATE NOCASE,
    AddressPostalCode      VARCHAR (15)  COLLATE NOCASE,
    AddressCountryCode     VARCHAR (2)   COLLATE NOCASE,
    Phone                  VARCHAR (20)  COLLATE NOCASE,
    Fax                    VARCHAR (20)  COLLATE NOCASE);

-- Recipients (payees) of a payer (FilerId is the payer's Filer.Id). TaxId is stored encrypted.
CREATE TABLE Recipient (
    Id                     INTEGER       PRIMARY KEY AUTOINCREMENT NOT NULL,
    FilerId                INT           NOT NULL,
    TaxId                  VARCHAR (100) COLLATE NOCASE,
    IsTaxIdSSN             BIT,
    EntityName1            VARCHAR (80)  COLLATE NOCASE,
    EntityName2            VARCHAR (80)  COLLATE NOCASE,
    AccountNumber          VARCHAR (30)  COLLATE NOCASE,
    AddressStreetLine1     VARCHAR (80)  COLLATE NOCASE,
    AddressStreetLine2     VARCHAR (80)  COLLATE NOCASE,
    AddressCity            VARCHAR (50)  COLLATE NOCASE,
    AddressStateOrProvince VARCHAR (50)  COLLATE NOCASE,
    AddressPostalCode      VARCHAR (15)  COLLATE NOCASE,
    AddressCountryCode     VARCHAR (2)   COLLATE NOCASE,
    Email                  VARCHAR (100) COLLATE NOCASE,
    Phone                  VARCHAR (20)  COLLATE NOCASE);

-- The rows the last Excel import rejected, with the reasons.
CREATE TABLE ImportError (
    Id            INTEGER       PRIMARY KEY AUTOINCREMENT NOT NULL,
    FileName      VARCHAR (260) COLLATE NOCASE,
    RowNumber     INT,
    PayerName     VARCHAR (80)  COLLATE NOCASE,
    RecipientName VARCHAR (80)  COLLATE NOCASE,
    Reason        VARCHAR (500) COLLATE NOCASE,
    ImportedOn    VARCHAR (20)  COLLATE NOCASE);

CREATE TABLE IrsFormData1099Misc (
    Id             INTEGER     PRIMARY KEY AUTOINCREMENT NOT NULL,
    FilerId        INT,
    RecipientId    INT,
    StateCode01    VARCHAR (2) COLLATE NOCASE,
    IsStateFiling1 BIT,
    StateCode02    VARCHAR (2) COLLATE NOCASE,
    IsStateFiling2 BIT);

CREATE TABLE IrsFormDataW2 (
    Id             INTEGER     PRIMARY KEY AUTOINCREMENT NOT NULL,
    FilerId        INT,
    RecipientId    INT,
    StateCode1     VARCHAR (2) COLLATE NOCASE,
    IsStateFiling1 BIT,
    StateCode2     VARCHAR (2) COLLATE NOCASE,
    IsStateFiling2 BIT);

-- Which form record (its Id in SQL Server, schema Forms2021) belongs to which payer, recipient and form type.
CREATE TABLE FormRecord (
    Id          INTEGER      PRIMARY KEY AUTOINCREMENT NOT NULL,
    FormType    VARCHAR (20) NOT NULL COLLATE NOCASE,
    FilerId     INTEGER      NOT NULL,
    RecipientId INTEGER      NOT NULL);

COMMIT;

/*
 * Builds SQLite script text for one-off schema and data changes to a local database. Each static
 * method only returns a string and never opens a connection, so the caller must run the text
 * itself. Every script that changes data or schema wraps its statements in BEGIN TRANSACTION and
 * COMMIT, so the change is meant to apply as one unit. Several methods come in pairs: a plain
 * SELECT of a column or table, which SQLite rejects when that column or table is absent, sits
 * beside a script that adds it. The additions use ALTER TABLE, or they copy the table aside,
 * recreate it with the new column and copy the rows back. Both seeding scripts empty their table
 * and clear its sqlite_sequence entry before inserting a fixed set of rows.
 */
using System.Data.SQLite;
using System.Linq;

namespace LanraNix.Utilities
{
    public partial class QueryBuilder
    {
        /// <summary>
        /// Holds no state. Every query method is static, so no instance is needed to get the SQL.
        /// </summary>
        public QueryBuilder()
        {

        }

        #region  Database AddColumn Into SoftwareProductKey  for ACA
        /// <summary>
        /// Adds IsAvailableQA to SoftwareProductKey, and the column default gives every existing
        /// row 'No'. SQLite rejects adding a column that already exists, so this script can succeed
        /// only once per database. InsertNewProductKeys names this column in each insert, so the
        /// column must exist before that script runs.
        /// </summary>
        public static string AddQaColumn()
        {
            var query = @"BEGIN TRANSACTION;
                ALTER TABLE SoftwareProductKey ADD COLUMN IsAvailableQA NCHAR(3) DEFAULT 'No';
                COMMIT;";
            return query;
        }
        #endregion

        #region  Database InsertNewProductKeys into SoftwareProductKey  for ACA
        /// <summary>
        /// Replaces the whole contents of SoftwareProductKey with a fixed list rather than merging
        /// into it, so any rows already there are removed first. Ids are given explicitly, from 1
        /// to 35, and are grouped by SoftwareTitle: 1 to 14 are LSL, 15 to 29 are TR and 30 to 35
        /// are ACA. Every row is marked 'Yes' for IsAvailableQA, which overrides the 'No' default
        /// set by AddQaColumn.
        /// </summary>
        public static string InsertNewProductKeys()
        {
            // Deleting the table's sqlite_sequence row resets its AUTOINCREMENT counter if the
            // table has one. Because every insert below supplies its own Id, SQLite then records
            // 35 as the largest value, and a later insert without an Id would get 36.
            var query = @"BEGIN TRANSACTION;
               DELETE FROM SoftwareProductKey;
               DELETE from sqlite_sequence where name='SoftwareProductKey';
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (1, '4982 3571 DM21', 'Partner Alpha', 'site01.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (2, '4982 3571 TX21', 'Partner Bravo/Partner Lima', 'site02.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (3, '4982 3571 DD21', 'Partner Bravo/Partner Lima Digital Download', 'site02.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (4, '4982 3571 DX21', 'Partner Charlie', 'site03.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (5, '4982 3571 EF21', 'Partner Delta', 'site04.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (6, '4982 3571 FB21', 'Partner Echo/Partner Papa', 'site05.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (7, '4982 3571 SG21', 'Partner Foxtrot', 'site06.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (8, '4982 3571 CD21', 'LanraNix/Partner Golf/Partner Oscar', 'site07.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (9, '4982 3571 SS21', 'Partner India Tax', 'site08.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (10, '4982 3571 TEST', 'Testsite LSL', 'site09.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (11, '9643 7562 AM21', 'Partner Juliet', 'site07.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (12, '9643 7562 DD21', 'Partner Bravo/Partner Lima Digital Download', 'site02.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (13, '9643 7562 SA21', 'LanraNix/TR/Partner Oscar/Partner Bravo', 'site07.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (14, '9643 7562 TEST', 'Testsite LLXL', 'site09.example', 'LSL', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (15, '5641 7493 DM21', 'Partner Alpha', 'site01.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (16, '5641 7493 TX21', 'Partner Bravo/Partner Lima', 'site02.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (17, '5641 7493 TV21', 'Partner Lima/Partner Kilo brand', 'site02.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (18, '5641 7493 DL21', 'Partner Lima Partner Kilo Download', 'site02.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (19, '5641 7493 DT21', 'Partner Bravo/Partner Lima Digital Download Partner Kilo', 'site02.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (20, '5641 7493 DD21', 'Partner Bravo/Partner Lima Digital Download', 'site02.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (21, '5641 7493 DX21', 'Partner Charlie', 'site03.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (22, '5641 7493 EF21', 'Partner Delta', 'site04.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (23, '5641 7493 FB21', 'Partner Echo/Partner Papa', 'site05.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (24, '5641 7493 SG21', 'Partner Foxtrot', 'site06.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (25, '5641 7493 CD21', 'LanraNix/Partner Golf/Partner Oscar', 'site07.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (26, '5641 7493 SS21', 'Partner India Tax', 'site08.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (27, '5641 7493 AM21', 'Partner Juliet', 'site07.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (28, '5641 7493 BS21', 'Partner Mike', 'site10.example', 'TR', 'Yes');     
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (29, '5641 7493 TEST', 'Testsite TR', 'site09.example', 'TR', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (30, '6729 8542 AC21', 'LanraNix/Partner Golf/Partner Oscar', 'site07.example', 'ACA', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (31, '6729 8542 CD21', 'Partner November', 'site07.example', 'ACA', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (32, '6729 8542 DM21', 'Partner Alpha', 'site01.example', 'ACA', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (33, '6729 8542 ST21', 'Partner India', 'site11.example', 'ACA', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (34, '6729 8542 AM21', 'Partner Juliet', 'site07.example', 'ACA', 'Yes');
               INSERT Into SoftwareProductKey (Id, CodeNumber, PartnerName, PartnerSite, SoftwareTitle, IsAvailableQA) values (35, '6729 8542 TEST', 'Testsite ACA', 'site09.example', 'ACA', 'Yes');
               COMMIT;";
            return query;
        }
        #endregion

        #region Query to Update PartnerSite
        /// <summary>
        /// Rewrites PartnerWebsite and ErrorLink on Preparer rows that contain either of two
        /// substrings anywhere in the value. The patterns have % on both sides, and SQLite's LIKE
        /// ignores ASCII case by default, so a value differing only in letter case still matches.
        /// The replacement values contain neither pattern, so running the script again changes
        /// nothing further.
        /// </summary>
        public static string UpdatePartnerSite()
        {
            var query = @"BEGIN TRANSACTION;
                    UPDATE Preparer SET PartnerWebsite = 'site07.example' WHERE PartnerWebsite LIKE '%lanranix%';
                    UPDATE Preparer SET PartnerWebsite = 'site07.example' WHERE PartnerWebsite LIKE '%fasttax%';
                    UPDATE Preparer SET ErrorLink = 'https://site07.example/forgot-password' WHERE ErrorLink LIKE '%lanranix%';
                    UPDATE Preparer SET ErrorLink = 'https://site07.example/forgot-password' WHERE ErrorLink LIKE '%fasttax%';
                    COMMIT;";
            return query;
        }
        #endregion

        #region Query to IsExisted TitleVersion
        /// <summary>
        /// Selecting a named column that Setting lacks makes SQLite fail to prepare the statement.
        /// Running this text therefore shows whether the TitleVersion column has been added yet,
        /// and CreateTitleVersionInSetting is the script that adds it.
        /// </summary>
        public static string IsExistedVersion()
        {
            return "Select TitleVersion from Setting;";
        }
        #endregion

        #region Query to AddColumn - TitleVersion in Setting
        /// <summary>
        /// Adds TitleVersion to Setting by rebuilding the table instead of using ALTER TABLE. Every
        /// existing row is copied back with the same fixed TitleVersion literal. Id stays INTEGER
        /// PRIMARY KEY without AUTOINCREMENT, and because the copy supplies the old Ids, existing
        /// rows keep their keys.
        /// </summary>
        public static string CreateTitleVersionInSetting()
        {
            // The steps depend on their order. The rows are copied into sqlitestudio_temp_table
            // before Setting is dropped, and the temp table is dropped only after the rows are
            // copied back. Unlike CreateOptionToEfilePreparer, this script does not drop the temp
            // table first, so it requires that no table by that name already exist. CREATE TABLE
            // AS SELECT copies data but not keys or collations, which is why the new Setting
            // definition restates them.
            var query = @"BEGIN TRANSACTION;
			PRAGMA foreign_keys = 0;
			CREATE TABLE sqlitestudio_temp_table AS SELECT * FROM Setting;
			DROP TABLE Setting;
			CREATE TABLE Setting (
				Id                         INTEGER       PRIMARY KEY NOT NULL,
				SoftwareId                 INT,
				SoftwareTitle              VARCHAR (50)  COLLATE NOCASE,
				PriorVersion_DirectoryName VARCHAR (300) COLLATE NOCASE,
				Status                     VARCHAR (20)  COLLATE NOCASE,
				TitleVersion               VARCHAR (10)  COLLATE NOCASE);
			INSERT INTO Setting (Id, SoftwareId, SoftwareTitle, PriorVersion_DirectoryName, Status, TitleVersion)
								SELECT Id, SoftwareId, SoftwareTitle, PriorVersion_DirectoryName, Status, '21.1.0.0'
								  FROM sqlitestudio_temp_table;
			DROP TABLE sqlitestudio_temp_table;
			PRAGMA foreign_keys = 1;
			COMMIT;";
            return query;
        }
        #endregion

        #region Query to Get TiTleVersion
        /// <summary>
        /// Returns the same SELECT text as IsExistedVersion. It yields one TitleVersion per Setting
        /// row, with no filter or ordering.
        /// </summary>
        public static string GetTitleVersion()
        {
            return "Select TitleVersion from Setting;";
        }
        #endregion

        #region Query to Remove DirectStateFiling 
        /// <summary>
        /// Clears the IsStateFiling1 and IsStateFiling2 flags on W-2 and 1099-MISC rows whose first
        /// or second state code equals one fixed code. The two tables spell their code columns
        /// differently, StateCode01 in one and StateCode1 in the other. Rows with other codes are
        /// not touched, and running the script again leaves the same flags at 0.
        /// </summary>
        public static string RemoveDirectStateFiling()
        {
            // The code is spliced into each WHERE clause between single quotes, so the first
            // statement ends as StateCode01 = 'DE'.
            var stateCode = "DE";
            var query = @"BEGIN TRANSACTION;
                    UPDATE IrsFormData1099Misc SET IsStateFiling1 = 0 WHERE StateCode01 = '" + stateCode + @"';
                    UPDATE IrsFormData1099Misc SET IsStateFiling2 = 0 WHERE StateCode02 = '" + stateCode + @"';
                    UPDATE IrsFormDataW2 SET IsStateFiling1 = 0 WHERE StateCode1 = '" + stateCode + @"';
                    UPDATE IrsFormDataW2 SET IsStateFiling2 = 0 WHERE StateCode2 = '" + stateCode + @"';
                    COMMIT;";

            return query;
        }
        #endregion

        #region Query to Update EFile4Biz
        /// <summary>
        /// Unlike UpdatePartnerSite, this matches PartnerWebsite by exact equality, so only rows
        /// whose value is exactly the old site change. A second run finds no such rows and does
        /// nothing.
        /// </summary>
        public static string UpdateEfile4Biz()
        {
            // Moves Preparer rows from one partner site to another in a single transaction. The
            // statements run in the order written, so the error links are cleared while the rows
            // still name the old site.
            var query = @"BEGIN TRANSACTION;
                UPDATE Preparer SET ErrorLink = '' WHERE PartnerWebsite = 'site12.example';
                UPDATE Preparer SET PartnerWebsite = 'site05.example' WHERE PartnerWebsite = 'site12.example';
                COMMIT;";
            return query;
        }
        #endregion


        #region Query to IsExisted OptionToEfile in Preparer
        /// <summary>
        /// Serves as the existence check for OptionToEfile. SQLite rejects the statement while
        /// Preparer lacks that column, and CreateOptionToEfilePreparer is the script that adds it.
        /// </summary>
        public static string IsExistedOptionToEfile()
        {
            return "Select OptionToEfile from Preparer;";
        }
        #endregion

        #region Query to Create OptionToEfile for Preparer 
        /// <summary>
        /// Adds OptionToEfile to Preparer by rebuilding the table, and every copied row gets the
        /// literal 'NotNow' in the new column. The INSERT lists 31 old columns by name plus
        /// OptionToEfile. This requires the current Preparer to have each of those 31 columns and
        /// no NULL ProductKey, because the new definition makes ProductKey NOT NULL.
        /// </summary>
        public static string CreateOptionToEfilePreparer() 
        {
			// Dropping any leftover sqlitestudio_temp_table first lets the CREATE TABLE AS SELECT
			// succeed even if an earlier rebuild left one behind. Id is AUTOINCREMENT, and since
			// the copied rows supply their own Ids, SQLite sets the table's counter to the largest
			// Id copied. New preparers therefore continue after the existing ones instead of
			// reusing their Ids.
			var query = @"BEGIN TRANSACTION;
				DROP TABLE IF EXISTS sqlitestudio_temp_table;
                PRAGMA foreign_keys = 0;
                CREATE TABLE sqlitestudio_temp_table AS SELECT * FROM Preparer;
                DROP TABLE Preparer;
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
                    IsEfilePopUp      BIT,
                    OptionToEfile     VARCHAR (10)  COLLATE NOCASE);

            INSERT INTO Preparer (Id, PreparerEntityId, ProductKey, SoftwareTitle, ProductName,
                         PreparerFirstName, PreparerLastName, PreparerName2, PreparerAddress1, PreparerAddress2,
                         PreparerCity, PreparerState, PreparerZipCode, PreparerPhone, PreparerPhoneExt, PreparerFax, PreparerEmail,
                         UserId, PartnerWebsite, IsAccountCreated, hasTutorials, IsEfileGuide, IsTestPrint, showEFileMessage,
                         isCorrectMessage, IsEfilePromoted, IsRegistered, InstallGuid, IsUsed, ErrorLink, IsEfilePopUp, OptionToEfile)
            SELECT Id, PreparerEntityId, ProductKey, SoftwareTitle, ProductName, PreparerFirstName, PreparerLastName, PreparerName2,
                            PreparerAddress1, PreparerAddress2, PreparerCity, PreparerState, PreparerZipCode, PreparerPhone,
                            PreparerPhoneExt, PreparerFax, PreparerEmail, UserId, PartnerWebsite, IsAccountCreated, hasTutorials,
                            IsEfileGuide, IsTestPrint, showEFileMessage, isCorrectMessage, IsEfilePromoted, IsRegistered,
                            InstallGuid, IsUsed, ErrorLink, IsEfilePopUp, 'NotNow' FROM sqlitestudio_temp_table;
            DROP TABLE IF EXISTS sqlitestudio_temp_table;
            PRAGMA foreign_keys = 1;
			COMMIT;";
			
			return query;
		}

		#endregion

		#region Query to Create FilingDeadlines in TitleUI Database, 7/6/2023
		/// <summary>
		/// SELECT * fails when FilingDeadlines does not exist, so running this text shows whether
		/// the table is present before FillUpDeadLines writes to it.
		/// </summary>
		public static string CheckDeadlineTable()
		{
			return @"Select * from FilingDeadlines;";
		}

		/// <summary>
		/// Fill FilingDeadlines in TitleUI Database
		/// </summary>
		public static string FillUpDeadLines()
        {
			// Empties FilingDeadlines and clears its sqlite_sequence entry, then inserts a fixed
			// list of rows without explicit Ids. If the table uses AUTOINCREMENT, the empty table
			// and the cleared counter make the new rows number from 1 in the order they are
			// written here. Every value, SoftwareVersion included, is stored as text exactly as
			// written. Running the script again produces the same contents.
			var query = @"BEGIN TRANSACTION;
               DELETE FROM FilingDeadlines;
               DELETE from sqlite_sequence where name='FilingDeadlines';
			   INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1094-B', 'N/A', 'February 28', 'March 31', '13');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1094-C', 'N/A', 'February 28', 'March 31', '13');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1095-B', 'March 2', 'February 28', 'March 31', '13');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1095-C', 'March 2', 'February 28', 'March 31', '13');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1095-C', 'January 31', 'February 28', 'March 31', '13');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1096', 'N/A', 'February 28', 'March 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1098', 'January 31', 'February 28', 'March 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1098-E', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1098-T', 'January 31', 'February 28', 'March 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-A', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-B', 'February 15', 'February 28', 'March 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-C', 'January 31', 'February 28', 'March 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-CAP', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-DIV', 'January 31', 'February 28', 'March 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-G', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-INT', 'January 31', 'February 28', 'March 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-LTC', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-MISC', 'January 31*', 'February 28', 'March 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-NEC', 'January 31', 'January 31', 'January 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-OID', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-PATR', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-Q', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-R', 'January 31', 'February 28', 'March 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-S', 'February 15*', 'February 28', 'March 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('1099-SA', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('3921', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('3922', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('5498', ' May 31**', ' May 31', ' May 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('5498-ESA', 'May 2', ' June 1', ' June 1', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('5498-SA', ' May 31', ' May 31', ' May 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('W-2G', 'January 31', 'February 28', 'March 31', '1');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('W-2', 'January 31', 'January 31', 'January 31', '12');
               INSERT into FilingDeadlines (FormType, RecipientCopy, PaperFiling, ElectronicFiling, SoftwareVersion) values ('W-3', 'N/A', 'January 31', 'January 31', '12');
			   COMMIT;";
			return query;
        }

		/// <summary>
		/// Check TopDomainList in TitleUI Database
		/// </summary>
		public static string ChecktopDomainTable()
		{
			// Serves as the existence check for TopDomainList, because SQLite rejects the SELECT
			// while the table is missing. CreateTopDomainListTable is the script that creates it.
			return @"Select * from TopDomainList;";
		}

        /// <summary>
		/// Create TopDomainList in TitleUI Database
		/// </summary>
		public static string CreateTopDomainListTable()
        {
            // Drops any existing TopDomainList and creates it again, so rows already in it are
            // discarded and the table is left empty. The first step also removes a
            // sqlitestudio_temp_table left over from a rebuild, which the rebuild in
            // CreateTitleVersionInSetting needs to be absent.
            var query = @"BEGIN TRANSACTION;
				DROP TABLE IF EXISTS sqlitestudio_temp_table;
                PRAGMA foreign_keys = 0;
                DROP TABLE IF EXISTS TopDomainList;
				CREATE TABLE TopDomainList (
					Id        INTEGER      PRIMARY KEY AUTOINCREMENT NOT NULL,
					Domain    VARCHAR (25),
					Other     VARCHAR (20));
				COMMIT;";
            return query;
        }
		#endregion
	}
}

-- The application's database in its plainest working form: the tables and columns that the pages use.
-- Text is compared without regard to case, as SQL Server's default collation does.
CREATE TABLE SystemSettings (InactivityTimeout INTEGER, ADSyncAutoAddUsers BIT, AddPrivatePasswordList BIT, AddSharedPasswordList BIT);
CREATE TABLE SecurityAdministrators (UserID TEXT COLLATE NOCASE, Role TEXT COLLATE NOCASE);
CREATE TABLE PrivilegedAccounts (PrivilegedAccountID INTEGER PRIMARY KEY, UserName TEXT COLLATE NOCASE, Password TEXT, Enabled BIT);
CREATE TABLE ADDomains (ADDomainID INTEGER PRIMARY KEY, FQDN TEXT COLLATE NOCASE, ADDomainNetBIOS TEXT COLLATE NOCASE, ADDomainLDAP TEXT COLLATE NOCASE, PAReadID INTEGER, SiteID TEXT, DefaultDomain BIT, Enabled BIT);
CREATE TABLE Users (UserID TEXT COLLATE NOCASE, FirstName TEXT, Surname TEXT, EmailAddress TEXT, DateAdded DATETIME, LastUpdated DATETIME, Enabled BIT, LastLoginDate DATETIME, ExpiryDate DATETIME, Department TEXT, Office TEXT, SiteID TEXT);
CREATE TABLE SecurityGroups (SecurityGroupID INTEGER PRIMARY KEY, SecurityGroupName TEXT COLLATE NOCASE, ObjectSID TEXT COLLATE NOCASE, Description TEXT, ADIntegrated BIT, ADDomainNetBIOS TEXT COLLATE NOCASE, DateAdded DATETIME, SiteID TEXT);
CREATE TABLE SecurityGroupMembers (SecurityGroupID INTEGER, SecurityGroupName TEXT COLLATE NOCASE, DisplayName TEXT, UserID TEXT COLLATE NOCASE);
CREATE TABLE PasswordLists (PasswordListID INTEGER PRIMARY KEY, PasswordList TEXT, PrivatePasswordList BIT, UserID TEXT COLLATE NOCASE);
CREATE TABLE Licenses (LicenseKey TEXT, NumberOfUsers INTEGER);

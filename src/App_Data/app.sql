-- The application's database, as the start command builds it, with a few sample rows.
CREATE TABLE Users (UserID TEXT PRIMARY KEY, FirstName TEXT, Surname TEXT);
CREATE TABLE SecurityAdminRoles (UserID TEXT, Role TEXT);
CREATE TABLE SecurityGroups (SecurityGroupID INTEGER PRIMARY KEY, SecurityGroupName TEXT);
CREATE TABLE SiteLocations (SiteID INTEGER PRIMARY KEY, SiteLocation TEXT);
CREATE TABLE PasswordLists (PasswordListID INTEGER PRIMARY KEY, PasswordList TEXT, Description TEXT, TreePath TEXT, Folder TEXT, ImageFileName TEXT);
CREATE TABLE Auditing (AuditID INTEGER PRIMARY KEY, UserID TEXT, AuditType TEXT, Description TEXT, PasswordListID INTEGER, PasswordID INTEGER, DateTime TEXT);
CREATE TABLE DebugInfo (DebugID INTEGER PRIMARY KEY, DebugType TEXT, Details TEXT, Severity TEXT, DateTime TEXT);
CREATE TABLE SystemSettings (BaseURL TEXT, ReportingAPIKey TEXT);

INSERT INTO Users VALUES ('admin', 'Alice', 'Admin'), ('jsmith', 'John', 'Smith'), ('mbrown', 'Mary', 'Brown');
INSERT INTO SecurityAdminRoles VALUES ('admin', 'PS Reporting');
INSERT INTO SecurityGroups VALUES (1, 'Domain Admins'), (2, 'Help Desk');
INSERT INTO SiteLocations VALUES (1, 'Sydney'), (2, 'London');
INSERT INTO PasswordLists VALUES
  (1, 'Infrastructure', 'Infrastructure lists', '\', 'True', ''),
  (2, 'Windows Servers', 'Server accounts', '\Infrastructure', 'False', ''),
  (3, 'Network Devices', 'Switches and routers', '\Infrastructure', 'False', ''),
  (4, 'Web Accounts', 'Web sites', '\', 'False', '');
INSERT INTO SystemSettings VALUES ('http://127.0.0.1:9100', 'sample-reporting-key');

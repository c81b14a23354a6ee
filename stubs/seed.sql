-- The seed that ./run loads into a new database (no licence is registered): the security admin
-- corp\secadmin with the role and corp\auditor without it, the two domains of stubs/directory.ldif with
-- their read accounts, and corp\ddale, whom the directory also holds.
INSERT INTO SystemSettings VALUES (20, 1, 1, 1);
INSERT INTO SecurityAdministrators VALUES ('corp\secadmin', 'PS Security Groups');
INSERT INTO PrivilegedAccounts VALUES (1, 'svc-read@corp.example.com', 'corp-read-pw', 1);
INSERT INTO PrivilegedAccounts VALUES (2, 'svc-read@lab.example.com', 'lab-read-pw', 1);
INSERT INTO ADDomains VALUES (1, 'corp.example.com', 'CORP', 'dc=corp,dc=example,dc=com', 1, '0', 1, 1);
INSERT INTO ADDomains VALUES (2, 'lab.example.com', 'LAB', 'dc=lab,dc=example,dc=com', 2, '1', 0, 1);
INSERT INTO Users (UserID, FirstName, Surname, Enabled) VALUES ('corp\secadmin', 'Sam', 'Admin', 1), ('corp\auditor', 'Ann', 'Auditor', 1), ('corp\ddale', 'Dan', 'Dale', 1);

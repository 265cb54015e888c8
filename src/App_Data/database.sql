-- Schema and seed rows, loaded by ./start into a new database.
CREATE TABLE EmailTemplates (EmailTemplateID serial PRIMARY KEY, Category text NOT NULL, EmailSubject text NOT NULL, EmailBody text NOT NULL, GenericMailboxes text NOT NULL DEFAULT '');
CREATE TABLE UserAccounts (UserID serial PRIMARY KEY, UserName text NOT NULL UNIQUE, FirstName text NOT NULL, Surname text NOT NULL, EmailAddress text NOT NULL);
CREATE TABLE SecurityAdminRoles (UserID int NOT NULL REFERENCES UserAccounts, Role text NOT NULL, PRIMARY KEY (UserID, Role));
CREATE TABLE SystemSettings (SiteURL text NOT NULL, MailServer text NOT NULL, MailServerPort int NOT NULL, MailTLS text NOT NULL, MB_SendViaMB text NOT NULL, MB_DomainName text NOT NULL, MB_UserName text NOT NULL, MB_Password text NOT NULL, PassiveNode boolean NOT NULL);
CREATE TABLE DebugInfo (DebugInfoID serial PRIMARY KEY, Logged timestamp NOT NULL DEFAULT now(), Category text NOT NULL, Details text NOT NULL, Severity text NOT NULL);

INSERT INTO UserAccounts (UserName, FirstName, Surname, EmailAddress) VALUES
  ('admin', 'Alice', 'Admin', 'alice@example.com'),
  ('user', 'Bob', 'User', 'bob@example.com');
INSERT INTO SecurityAdminRoles VALUES (1, 'PS Email Templates');
INSERT INTO SystemSettings VALUES ('http://localhost:8080/', '127.0.0.1', 2525, 'False', 'False', '', '', '', false);
INSERT INTO EmailTemplates (Category, EmailSubject, EmailBody, GenericMailboxes) VALUES
  ('Password Shared', 'A password has been shared with you', 'Hi [ToFirstName],<br />[FromFirstName] [FromSurname] has shared the password [SharedPassword] with you.<script>alert(1)</script><br />[SiteURL]', 'security@example.com'),
  ('Permalink - Password', 'A permalink to a password', 'Hi [ToFirstName],<br />Open the password [SharedPassword] at [SiteURL]', ''),
  ('Password List Shared', 'A password list has been shared with you', 'Hi [ToFirstName],<br />[FromFirstName] [FromSurname] has shared [SharedPasswordList] with you.', '');

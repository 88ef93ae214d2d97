CREATE TABLE IF NOT EXISTS SystemSettings (
    AlertExportedPasswords text NOT NULL DEFAULT '0',
    FIPSMode boolean NOT NULL DEFAULT false,
    CSSStyling text NOT NULL DEFAULT ''
);
INSERT INTO SystemSettings (AlertExportedPasswords) SELECT '0' WHERE NOT EXISTS (SELECT 1 FROM SystemSettings);

CREATE TABLE IF NOT EXISTS SecurityAdminRoles (
    UserID text NOT NULL,
    Role text NOT NULL
);

CREATE TABLE IF NOT EXISTS PasswordLists (
    PasswordListID serial PRIMARY KEY,
    PasswordList text NOT NULL,
    PrivatePasswordList boolean NOT NULL DEFAULT false
);

CREATE TABLE IF NOT EXISTS Passwords (
    PasswordID serial PRIMARY KEY,
    PasswordListID integer NOT NULL REFERENCES PasswordLists,
    Title text NOT NULL DEFAULT '',
    UserName text NOT NULL DEFAULT '',
    Password text NOT NULL DEFAULT '',
    URL text NOT NULL DEFAULT '',
    Notes text NOT NULL DEFAULT '',
    CustomField1 text NOT NULL DEFAULT '',
    CustomField2 text NOT NULL DEFAULT '',
    CustomField3 text NOT NULL DEFAULT '',
    CustomField4 text NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS Auditing (
    AuditID serial PRIMARY KEY,
    UserID text NOT NULL,
    PasswordListID integer,
    PasswordID integer,
    Activity text NOT NULL,
    Description text NOT NULL DEFAULT '',
    DateTime timestamp NOT NULL DEFAULT now()
);

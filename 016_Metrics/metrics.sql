-- The mailbox database the metrics window reads: one row an e-mail, with its recipients,
-- addresses, conversation (thread) and folder. Dates are Unix seconds (UTC), ages and reply
-- times minutes.
CREATE TABLE tblEmailAddresses (
    EmailAddressID INTEGER PRIMARY KEY,
    Name TEXT NOT NULL DEFAULT '',
    EmailAddress TEXT NOT NULL
);
CREATE TABLE tblFolders (
    FolderID INTEGER PRIMARY KEY,
    Path TEXT NOT NULL,
    StoreEntryID TEXT NOT NULL
);
CREATE TABLE tblThreads (
    ThreadID INTEGER PRIMARY KEY,
    StartDate INTEGER NOT NULL,
    EmailCount INTEGER NOT NULL,
    MinBeforeFirstReplySent INTEGER,
    MinBeforeFirstReplyReceived INTEGER
);
CREATE TABLE tblEmails (
    EmailID INTEGER PRIMARY KEY,
    EmailEntryID TEXT NOT NULL,
    FolderID INTEGER NOT NULL REFERENCES tblFolders(FolderID),
    ThreadID INTEGER REFERENCES tblThreads(ThreadID),
    EmailDate INTEGER NOT NULL,
    Subject TEXT NOT NULL DEFAULT '',
    SenderEmailAddressID INTEGER NOT NULL REFERENCES tblEmailAddresses(EmailAddressID),
    Type INTEGER NOT NULL DEFAULT 0,
    Received INTEGER NOT NULL,
    EmailAge INTEGER,
    WordCount INTEGER,
    Categories TEXT
);
CREATE TABLE tblRecipients (
    EmailID INTEGER NOT NULL REFERENCES tblEmails(EmailID),
    EmailAddressID INTEGER NOT NULL REFERENCES tblEmailAddresses(EmailAddressID)
);

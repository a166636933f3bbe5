-- A sample mailbox for trying the window, over the schema of metrics.sql:
-- sqlite3 mail.db < metrics.sql && sqlite3 mail.db < sample.sql
INSERT INTO tblEmailAddresses VALUES (1, 'Me', 'me@example.com'), (2, 'Anna Berg', 'anna@example.com'),
    (3, '', 'bob@example.com'), (4, 'Carla Diaz', 'carla@example.com'), (5, 'News', 'news@example.com');
INSERT INTO tblFolders VALUES (1, 'Inbox', 'STORE-1'), (2, 'Sent Items', 'STORE-1');
WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 120)
INSERT INTO tblThreads SELECT i, 1700000000 + i * 43200, 1 + i % 5,
    CASE WHEN i % 3 = 0 THEN i * 37 % 1500 END, CASE WHEN i % 4 = 0 THEN i * 53 % 3000 END FROM n;
WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 400)
INSERT INTO tblEmails SELECT i, 'ENTRY-' || i, CASE WHEN i % 3 = 0 THEN 2 ELSE 1 END, 1 + i % 120,
    1700000000 + i * 7919 % 5184000, 'Subject ' || i, CASE WHEN i % 3 = 0 THEN 1 ELSE 2 + i % 4 END,
    CASE WHEN i % 4 = 0 THEN 1 ELSE 0 END, CASE WHEN i % 3 = 0 THEN 0 ELSE 1 END,
    CASE WHEN i % 3 <> 0 THEN i * 97 % 20000 END, i * 31 % 600,
    CASE i % 5 WHEN 0 THEN 'Work' WHEN 1 THEN 'Work, Travel' WHEN 2 THEN 'Personal' END FROM n;
INSERT INTO tblRecipients SELECT EmailID, CASE WHEN Received = 1 THEN 1 ELSE 2 + EmailID % 4 END FROM tblEmails;
INSERT INTO tblRecipients SELECT EmailID, 3 FROM tblEmails WHERE Received = 0 AND EmailID % 2 = 0 AND EmailID % 4 <> 1;

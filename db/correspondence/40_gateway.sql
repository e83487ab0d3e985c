-- Saving, attaching and sending through the gateway: body templates, revision series, reply ageing and the working
-- calendar, the user's cache, file types that may not be attached, the mail queue, personal folders and replication.
-- (A +GROUP recipient of a correspondence becomes a CORRESPONDENCE_RECIPIENTS row per member, with GROUP_ID/GROUP_NAME.)

-- HTML body templates of correspondence (Document.DocumentTools.GetTemplatesInfoCorrespondence): the file is
-- EXT_FILE_ID of the file store; ORDER_ID NULL = for every project
CREATE TABLE CORR_TEMPLATE_MSTR (
  TEMPLATE_ID integer PRIMARY KEY,
  TEMPLATE_NAME varchar(100) NOT NULL,
  EXT_FILE_ID integer NOT NULL REFERENCES FILE_INDEX,
  GENO_KEY integer NOT NULL,
  ORDER_ID integer
);

-- days to the expected reply by reply priority (AGEING_DAYS_PRIORITY 1 high, 2 medium, 3 low); a row for a genealogy,
-- a project or a direction ('OUTGOING'/'INCOMING') is preferred to one that leaves them NULL (any)
CREATE TABLE CORR_AGEING_DAYS (
  GENO_KEY integer,
  ORDER_ID integer,
  MAIL_DIRECTION varchar(20),
  AGEING_DAYS_PRIORITY integer NOT NULL,
  AGEING_DAYS integer NOT NULL
);

-- the working calendar: ORDER_ID NULL = the company's, else a project's (preferred); a row without CAL_DATE gives the
-- usual end of the working day, a dated row a holiday or that day's own end time
CREATE TABLE WORK_CALENDAR (
  ORDER_ID integer,
  CAL_DATE date,
  IS_HOLIDAY integer NOT NULL DEFAULT 0,
  END_TIME time
);

-- what a user's programs keep between sessions (cUtilities.CreateCache), e.g. CACHE_TYPE 1 (user settings),
-- CACHE_ITEM_TYPE 1 (the genealogy last used for replies to the genealogy CACHE_ITEM_ID)
CREATE TABLE USER_CACHE (
  LOGIN_NAME varchar(32) NOT NULL,
  CACHE_TYPE integer NOT NULL,
  CACHE_ITEM_TYPE integer NOT NULL,
  CACHE_ITEM_ID varchar(100) NOT NULL DEFAULT '',
  CACHE_VALUE varchar(1000),
  MODIFIED_ON timestamp NOT NULL,
  PRIMARY KEY (LOGIN_NAME, CACHE_TYPE, CACHE_ITEM_TYPE, CACHE_ITEM_ID)
);

-- file types (upper-case extension with the dot) that may not be attached: everywhere, or only to an object type
-- (NucleusEnumerators.Document.Objects, 19 correspondence), its sub type and a genealogy when these are set
CREATE TABLE RESTRICTED_FILE_TYPES (
  FILE_TYPE varchar(20) NOT NULL,
  OBJECT_TYPE integer,
  OBJECT_SUB_TYPE integer,
  GENO_KEY integer
);

-- mails: queued by cMail (SEND_EMAIL_MAIN), the external recipients' copies sent by SMTP (SEND_MAIL); STATUS 0 queued,
-- 1 sent, 2 failed (ERROR_MESSAGE). Internal recipients (LOGIN_NAME) find the mail in their inbox (READ_STATUS 0 unread);
-- external ones (EXTERNAL_MAIL_ID) get it by e-mail (SENT_ON). MAIL_MODE 0 To, 1 Cc.
CREATE TABLE MAIL_QUEUE (
  MAIL_ID integer PRIMARY KEY,
  MAIL_FROM varchar(32) NOT NULL,
  SUBJECT varchar(1000),
  MESSAGE text,
  OBJECT_ID integer,
  OBJECT_TYPE integer,
  PRIORITY integer,
  OPERATION_ID integer,
  CREATED_ON timestamp NOT NULL,
  STATUS integer NOT NULL DEFAULT 0,
  SENT_ON timestamp,
  ERROR_MESSAGE varchar(1000)
);

CREATE TABLE MAIL_QUEUE_RECIPIENTS (
  MAIL_ID integer NOT NULL REFERENCES MAIL_QUEUE,
  LOGIN_NAME varchar(32),
  EXTERNAL_MAIL_ID varchar(255),
  MAIL_MODE integer NOT NULL DEFAULT 0,
  READ_STATUS integer NOT NULL DEFAULT 0,
  SENT_ON timestamp
);

-- files sent with a mail (from the file store)
CREATE TABLE MAIL_QUEUE_ATTACHMENTS (
  MAIL_ID integer NOT NULL REFERENCES MAIL_QUEUE,
  FILE_ID integer NOT NULL,
  FILE_NAME varchar(500)
);

-- subject and message of the notification mail of a genealogy (DP_LEVEL_DOC.CORR_MAIL_TEMPLATE_ID); {FIELD} stands
-- for the correspondence's value of FIELD (a DOC_INFO or DOC_CORRESPONDENCE column)
CREATE TABLE MAIL_TEMPLATE_MSTR (
  TEMPLATE_ID integer PRIMARY KEY,
  SUBJECT varchar(1000) NOT NULL,
  MESSAGE text NOT NULL
);

-- documents a user keeps in a personal folder of the suite's explorer
CREATE TABLE PERSONAL_FOLDER_DOCS (
  FOLDER_ID integer NOT NULL,
  IDOC_ID integer NOT NULL,
  LOGIN_NAME varchar(32) NOT NULL,
  PRIMARY KEY (FOLDER_ID, IDOC_ID)
);

-- a new or changed document to be copied to the suite's other servers (SERVER_MST); STATUS 0 requested
CREATE TABLE REPLICATION_REQUEST (
  IDOC_ID integer NOT NULL,
  SERVER_ID integer NOT NULL,
  REQUESTED_BY varchar(32) NOT NULL,
  REQUESTED_ON timestamp NOT NULL,
  STATUS integer NOT NULL DEFAULT 0
);

-- user revision numbers a document took in its life cycle
CREATE TABLE DOC_LCS_HISTORY (
  IDOC_ID integer NOT NULL,
  LCS_CODE varchar(50),
  USER_REV_SERIES_ID integer,
  USER_REV_NO_INDEX integer,
  USER_REV_NO_VALUE varchar(20),
  CHANGED_BY varchar(32) NOT NULL,
  CHANGED_ON timestamp NOT NULL
);

-- the default revision series (numbers 0 to 9), used where neither the project nor the genealogy names one
INSERT INTO REV_SERIES_DTL_MSTR (REV_SERIES_ID, INTERNAL_REV_NO, EXTERNAL_REV_NO)
SELECT 1, N, CAST(N AS varchar) FROM generate_series(0, 9) N;
-- attachments up to 25 MB; sender of the suite's mails; the SMTP server (App.config MailPickupDirectory, when set,
-- writes the mails to that folder instead)
UPDATE SYS_CONFIG SET DEFAULT_REV_SERIES_ID = 1, MAX_FILE_SIZE_MB = 25, SMTP_SENDER_ID = 'correspondence@localhost',
  SMTP_SERVER_NAME = 'localhost', SMTP_PORT = 25;
INSERT INTO CORR_AGEING_DAYS (AGEING_DAYS_PRIORITY, AGEING_DAYS) VALUES (1, 2), (2, 5), (3, 10);
-- the company's working day ends at 18:00
INSERT INTO WORK_CALENDAR (END_TIME) VALUES ('18:00');
INSERT INTO RESTRICTED_FILE_TYPES (FILE_TYPE) VALUES ('.EXE'), ('.BAT');

-- What the compose form (frmNewCorrespondence) reads to show a correspondence's properties: the property groups,
-- the correspondence's own properties (OBJECT_FIELD_MSTR, CUSTOMIZE_OBJECT 0; CORR_BASIC 1 = in the default
-- view "Correspondence- Default", VIEW_ID 2, which the form shows as an incoming mail's), and the genealogy
-- Correspondence, where new mails and the replies to them go, with its view of them (OBJECT_GENO_FIELDS, VIEW_ID 3:
-- an outgoing mail's).
INSERT INTO OBJECT_GENO_GROUP (GROUP_ID, GROUP_DESCRIPTION) VALUES (1, 'A.Basic Details'), (2, 'B.Reply'), (3, 'C.Dates');
INSERT INTO OBJECT_GENO_VIEWS (VIEW_ID, VIEW_NAME, IS_BASIC) VALUES (1, 'Document- Default', 1), (2, 'Correspondence- Default', 1), (3, 'Correspondence', 0);
-- DATA_TYPE 1 text, 2 number, 3 date
INSERT INTO OBJECT_FIELD_MSTR (FIELD_NAME, FIELD_DESCRIPTION, DATA_TYPE, IS_MANDATORY, IS_CORRESPONDENCE, DOC_BASIC, CORR_BASIC, GROUP_ID, CORR_SOURCE) VALUES
('GENO_KEY', 'Correspondence Genealogy', 1, 1, 1, 1, 1, 1, 1),
('ORDER_ID', 'Project', 1, 0, 1, 1, 1, 1, 1),
('DOC_NO', 'Document Number', 1, 1, 1, 1, 1, 1, 1),
('DOC_DESCRIPTION', 'Subject', 1, 1, 1, 1, 1, 1, 1),
('MAIL_DIRECTION', 'Mail Direction', 1, 0, 1, 0, 1, 1, 1),
('CORRESPONDENCE_REF_NO', 'Reference Number', 1, 0, 1, 0, 1, 1, 1),
('AGEING_DAYS_PRIORITY', 'Priority', 1, 0, 1, 0, 1, 1, 1),
('TRACK_MAIL', 'Track Mail', 1, 0, 1, 0, 1, 1, 1),
('CONFIDENTIAL_MAIL', 'Confidential', 1, 0, 1, 0, 1, 1, 1),
('REPLY_REQUIRED', 'Reply Required', 1, 0, 1, 0, 1, 2, 1),
('REPLAY_EXPECTED_FROM', 'Reply Expected From', 1, 0, 1, 0, 1, 2, 1),
('TO_BE_REPLIED_BY', 'To Be Replied By', 1, 0, 1, 0, 1, 2, 1),
('EXPECTED_REPLY_RECEIPT_DATE', 'Expected Reply Date', 3, 0, 1, 0, 1, 2, 1),
('LETTER_DATE', 'Letter Date', 3, 0, 1, 0, 1, 3, 1),
('CORR_ISSUE_DATE', 'Issue Date', 3, 0, 1, 0, 1, 3, 1),
('CORR_RECEIPT_DATE', 'Receipt Date', 3, 0, 1, 0, 1, 3, 1);
INSERT INTO GENEALOGY (GENO_KEY, GENEALOGY_STRING, LEVEL_CODE, PARENT_GENO_KEY) VALUES (1, 'Correspondence', 'DOC', NULL);
INSERT INTO DP_LEVEL_DOC (GENO_KEY, GENO_CORRES, CORR_SOURCE, CORRESPONDENCE_TYPE, CAN_CHANGE_NUM_LOGIC, CORRES_REPLY_GENO) VALUES (1, 1, 1, 1, 1, 1);
INSERT INTO OBJECT_GENO_VIEW_LINK (VIEW_ID, GENO_KEY, IS_SELECTED_VIEW) VALUES (3, 1, 1);
INSERT INTO OBJECT_GENO_FIELDS (GENO_KEY, VIEW_ID, FIELD_NAME, GROUP_ID, IS_MANDATORY, DEFAULT_VALUE, DEFAULT_VALUE_INTERNAL, IS_CORRESPONDENCE, IS_SELECTED_VIEW, SL_NO)
SELECT 1, 3, FIELD_NAME, GROUP_ID, IS_MANDATORY, '', '', 1, 1, ROW_NUMBER() OVER () FROM OBJECT_FIELD_MSTR WHERE CORR_SOURCE = 1;

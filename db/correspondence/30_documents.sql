-- Documents and correspondence as the preview and the gateway read them: the suite's message texts, rights on
-- objects, links between correspondences, workflow assignments.

-- message texts by id (WMsg.MsgManager); captions share the ids
CREATE TABLE MSG_MASTER (
  MSG_ID varchar(20) PRIMARY KEY,
  MSG_TEXT varchar(1000) NOT NULL
);

-- rights on objects (WSecurity.CSecurity): OBJECT_TYPE is a NucleusEnumerators.Nucleus_Objects value (1 document),
-- ACCESS_TYPE a CSecurity.SecurityAccess value (1 Read, 2 ReadOnly, 3 Send, 4 EditMode); an object without rows is
-- open to everyone
CREATE TABLE OBJECT_RIGHTS (
  OBJECT_TYPE integer NOT NULL,
  OBJECT_ID integer NOT NULL,
  GROUP_CODE integer NOT NULL REFERENCES USER_GROUP_MSTR,
  ACCESS_TYPE integer NOT NULL,
  PRIMARY KEY (OBJECT_TYPE, OBJECT_ID, GROUP_CODE, ACCESS_TYPE)
);

-- a reply or forward (REPLY_CORR_ID) and the correspondence it answers or passes on (PARENT_CORR_ID)
CREATE TABLE CORRESPONDENCE_LINK (
  PARENT_CORR_ID integer NOT NULL REFERENCES DOC_CORRESPONDENCE,
  REPLY_CORR_ID integer NOT NULL REFERENCES DOC_CORRESPONDENCE,
  PRIMARY KEY (PARENT_CORR_ID, REPLY_CORR_ID)
);

-- documents handed to a workflow team for review and approval (Document.DocumentTools.AssignWorkflow);
-- WF_STATUS 0 assigned, 1 started
CREATE TABLE DOC_WORKFLOW (
  IDOC_ID integer NOT NULL REFERENCES DOC_INFO,
  WF_TEAM_ID integer NOT NULL REFERENCES WF_TEAM_MST,
  ASSIGNED_BY varchar(32) NOT NULL,
  ASSIGNED_ON timestamp NOT NULL,
  WF_STATUS integer NOT NULL DEFAULT 0
);

INSERT INTO MSG_MASTER (MSG_ID, MSG_TEXT) VALUES
('M_1025', 'Failed to select the users for information (Cc).'),
('M_1540', 'The reply genealogy of the correspondence could not be read.'),
('M_1608', 'These Cc users are not valid: '),
('M_1613', 'These users or e-mail addresses are not valid: '),
('M_1614', 'These To users are not valid: '),
('M_17061', 'A group is listed more than once.'),
('M_1717', 'Failed to validate the users: '),
('M_17422', 'The attached revision/version of this document is not its latest one.'),
('M_17647', 'Files of this type may not be attached to correspondence.'),
('M_17649', 'Files of this type may not be attached.'),
('M_2015', 'Drop one item at a time.'),
('M_2452', 'Please fill in all mandatory properties.'),
('M_3610', 'The value of a mandatory property is not in its list of values.'),
('M_3896', 'The referenced document belongs to another project. Take over its project?'),
('M_4297', 'Failed to select the users for action (To).'),
('M_4926', 'Files and folders cannot be dropped together.'),
('M_6610', 'Copy out cancelled.'),
('M_7157', 'The referenced correspondence was not found.'),
('M_8509', 'Type User(s) for Action here.'),
('M_8510', 'Type User(s) for Information here.'),
('M_9012', 'Mandatory properties');

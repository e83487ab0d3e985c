-- Document numbering, the project's external resources and the custom property values of documents.

-- Numbering templates: NUM_PATTERN is text with {FIELD} (a value the caller maps to FIELD),
-- {DATE:format} (the server date) and {###} (the counter, as many digits as #). LAST_NO is the
-- counter: drawing a number counts it up. MODULE_ID is the object type that numbers with the
-- template (19 = correspondence), IS_DEFAULT marks the module's own; CAN_EDIT_NUMBER = 1 lets
-- the user type a number of their own.
CREATE TABLE NUM_TEMPLATE_MSTR (
  TEMPLATE_ID integer PRIMARY KEY,
  TEMPLATE_NAME varchar(100) NOT NULL,
  MODULE_ID integer NOT NULL,
  IS_DEFAULT integer NOT NULL DEFAULT 0,
  NUM_PATTERN varchar(200) NOT NULL,
  CAN_EDIT_NUMBER integer NOT NULL DEFAULT 0,
  LAST_NO integer NOT NULL DEFAULT 0
);

-- people outside the company who work on a project, addressed by e-mail
CREATE TABLE ORDER_RESOURCES_EXT (
  ORDER_ID integer NOT NULL REFERENCES ORDER_MASTER,
  RESOURCE_NAME varchar(100),
  EMAIL_ADDRESS varchar(255) NOT NULL
);

-- the custom property values a document holds: one row per value (per chosen value of a list)
CREATE TABLE CUSTOM_OBJECT_CHAR_DETAILS (
  OBJECT_ID integer NOT NULL,
  OBJECT_TYPE integer,
  CHAR_FIELD varchar(100) NOT NULL,
  CHAR_VALUE varchar(4000),
  LOV_ID integer
);

-- the correspondence module's numbering (SYS_CONFIG.CORR_NUM_TEMPLATE -1 = the module's default)
INSERT INTO NUM_TEMPLATE_MSTR (TEMPLATE_ID, TEMPLATE_NAME, MODULE_ID, IS_DEFAULT, NUM_PATTERN, CAN_EDIT_NUMBER)
VALUES (1, 'Correspondence', 19, 1, 'COR-{DATE:yyyy}-{#####}', 0);

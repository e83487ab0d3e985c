-- What the program needs to start: the signed-in user (App.config LoginName), the system settings,
-- the counters, the administrators' group and this server.
INSERT INTO USER_MSTR (LOGIN_NAME, LOGIN_ID, USER_NAME, USERDISABLED) VALUES ('demo', 1, 'Demo User', 0);
INSERT INTO SYS_CONFIG (CORR_NUM_TEMPLATE, IS_SMTP_AUTH_ENABLED) VALUES (-1, 0);
INSERT INTO SYS_COUNTERS (NEXT_SIGN_ID, NEXT_FILE_ID) VALUES (1, 1);
-- the administrators' group (Correspondence.ShowObj.UserInAdminGroup); demo is in it
INSERT INTO USER_GROUP_MSTR (GROUP_CODE, GROUP_DESC) VALUES (1, 'Administrators');
INSERT INTO USERS_IN_GROUP (LOGIN_NAME, GROUP_CODE) VALUES ('demo', 1);
INSERT INTO SERVER_MST (SERVER_ID, INTERNAL_ATOM_URL, SERVER_INTERNAL_IP, SERVER_EXTERNAL_IP, ATOM_HOST_URL)
VALUES (1, 'http://127.0.0.1:8080', '127.0.0.1', '127.0.0.1', 'http://127.0.0.1:8080');

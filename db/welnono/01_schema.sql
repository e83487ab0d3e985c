-- Schema of the web program's database: sign-in (users, job roles), menus and screens, rights,
-- captions, messages, the audit trail, the letters' reports, and the bank data the letters print.

-- Sign-in and security
CREATE TABLE sam_jobrole (
  jobrole_id    varchar(10) PRIMARY KEY,
  jobrole_name  varchar(60) NOT NULL
);

CREATE TABLE gen_bank (
  bnk_id        int PRIMARY KEY,
  bnk_name      varchar(100) NOT NULL,
  cmp_name      varchar(100) NOT NULL,
  prd_desc      varchar(100) NOT NULL
);

CREATE TABLE gen_branch (
  br_id         varchar(10) PRIMARY KEY,
  bnk_id        int NOT NULL REFERENCES gen_bank,
  br_name       varchar(60) NOT NULL,
  br_addr1      varchar(100) NOT NULL DEFAULT '',
  br_addr2      varchar(100) NOT NULL DEFAULT '',
  br_city       varchar(60) NOT NULL DEFAULT '',
  br_pin        varchar(10) NOT NULL DEFAULT '',
  busns_dt      date NOT NULL,
  cy_id         varchar(5) NOT NULL,
  def_lang_id   varchar(5) NOT NULL
);

-- usr_pwd: hex SHA-256 of the password
CREATE TABLE sam_user (
  usr_id        varchar(20) PRIMARY KEY,
  usr_pwd       varchar(64) NOT NULL,
  usr_name      varchar(60) NOT NULL,
  jobrole_id    varchar(10) NOT NULL REFERENCES sam_jobrole,
  br_id         varchar(10) NOT NULL REFERENCES gen_branch
);

-- Letters: title and XSL sheet of each report code (the ReportId of a screen)
CREATE TABLE gen_report (
  report_id     varchar(30) PRIMARY KEY,
  report_title  varchar(100) NOT NULL,
  xsl_path      varchar(200) NOT NULL
);

-- Menus (mnu_type 'M') and screens (mnu_type 'S'); link is the page a screen opens
CREATE TABLE sam_menu (
  mnu_id        varchar(10) PRIMARY KEY,
  parent_id     varchar(10) REFERENCES sam_menu,
  mnu_type      char(1) NOT NULL,
  mnu_name      varchar(100) NOT NULL,
  menu_path     varchar(200) NOT NULL,
  scr_id        varchar(10) NOT NULL DEFAULT '',
  scr_acronym   varchar(10) NOT NULL DEFAULT '',
  scr_type      varchar(5) NOT NULL DEFAULT 'N',
  link          varchar(200) NOT NULL,
  report_id     varchar(30) REFERENCES gen_report,
  sort_order    int NOT NULL DEFAULT 0
);

-- access_rights: the toolbar actions the role may use on the screen (L clear, P print, E execute)
CREATE TABLE sam_rights (
  jobrole_id    varchar(10) NOT NULL REFERENCES sam_jobrole,
  mnu_id        varchar(10) NOT NULL REFERENCES sam_menu,
  access_rights varchar(10) NOT NULL,
  PRIMARY KEY (jobrole_id, mnu_id)
);

-- Captions by "<MenuId>_<control>", language and kind
CREATE TABLE gen_resource (
  res_key       varchar(60) NOT NULL,
  lang_id       varchar(5) NOT NULL,
  res_type      varchar(10) NOT NULL,
  res_value     varchar(200) NOT NULL,
  PRIMARY KEY (res_key, lang_id, res_type)
);

-- Messages; msg_type names the ERRMSG element (Validations, Process); {0}, {1} take values
CREATE TABLE gen_message (
  msg_code      varchar(10) NOT NULL,
  lang_id       varchar(5) NOT NULL,
  msg_type      varchar(20) NOT NULL,
  msg_text      varchar(200) NOT NULL,
  PRIMARY KEY (msg_code, lang_id)
);

CREATE TABLE tapp_audit_trail (
  audit_id      serial PRIMARY KEY,
  unique_id     varchar(100),
  audit_type    varchar(20),
  usr_id        varchar(20),
  mnu_id        varchar(10),
  audit_date    varchar(20),
  action        varchar(20),
  logged_at     timestamp NOT NULL DEFAULT now()
);

-- Bank data the letters print
CREATE TABLE gen_product (
  prd_id        varchar(10) PRIMARY KEY,
  prd_desc      varchar(60) NOT NULL
);

CREATE TABLE gen_customer (
  cust_id       varchar(10) PRIMARY KEY,
  cust_name     varchar(100) NOT NULL,
  cust_addr1    varchar(100) NOT NULL DEFAULT '',
  cust_addr2    varchar(100) NOT NULL DEFAULT '',
  cust_city     varchar(60) NOT NULL DEFAULT '',
  cust_pin      varchar(10) NOT NULL DEFAULT ''
);

CREATE TABLE gen_advocate (
  adv_id        varchar(10) PRIMARY KEY,
  adv_name      varchar(100) NOT NULL,
  adv_addr1     varchar(100) NOT NULL DEFAULT '',
  adv_addr2     varchar(100) NOT NULL DEFAULT '',
  adv_city      varchar(60) NOT NULL DEFAULT ''
);

CREATE TABLE acc_account (
  br_id         varchar(10) NOT NULL REFERENCES gen_branch,
  prd_id        varchar(10) NOT NULL REFERENCES gen_product,
  acct_id       varchar(20) NOT NULL,
  cust_id       varchar(10) NOT NULL REFERENCES gen_customer,
  open_dt       date NOT NULL,
  balance       numeric(14,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (br_id, prd_id, acct_id)
);

CREATE TABLE lon_loan (
  br_id         varchar(10) NOT NULL,
  prd_id        varchar(10) NOT NULL,
  acct_id       varchar(20) NOT NULL,
  sanction_dt   date NOT NULL,
  sanction_amt  numeric(14,2) NOT NULL,
  roi           numeric(5,2) NOT NULL,
  emi_amt       numeric(14,2) NOT NULL DEFAULT 0,
  expiry_dt     date NOT NULL,
  overdue_amt   numeric(14,2) NOT NULL DEFAULT 0,
  overdue_since date,
  PRIMARY KEY (br_id, prd_id, acct_id),
  FOREIGN KEY (br_id, prd_id, acct_id) REFERENCES acc_account
);

CREATE TABLE lck_locker (
  br_id         varchar(10) NOT NULL,
  prd_id        varchar(10) NOT NULL,
  acct_id       varchar(20) NOT NULL,
  locker_no     varchar(10) NOT NULL,
  locker_size   varchar(10) NOT NULL,
  rent_amt      numeric(10,2) NOT NULL,
  rent_due_dt   date NOT NULL,
  PRIMARY KEY (br_id, prd_id, acct_id),
  FOREIGN KEY (br_id, prd_id, acct_id) REFERENCES acc_account
);

CREATE TABLE jwl_loan (
  br_id         varchar(10) NOT NULL,
  prd_id        varchar(10) NOT NULL,
  acct_id       varchar(20) NOT NULL,
  pledge_dt     date NOT NULL,
  items         varchar(200) NOT NULL,
  gross_wt      numeric(8,3) NOT NULL,
  net_wt        numeric(8,3) NOT NULL,
  loan_amt      numeric(14,2) NOT NULL,
  due_dt        date NOT NULL,
  PRIMARY KEY (br_id, prd_id, acct_id),
  FOREIGN KEY (br_id, prd_id, acct_id) REFERENCES acc_account
);

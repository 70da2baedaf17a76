-- Database zalnodor: every table and column the Fax Appliance Setup window and the fax service
-- read and write, with the single rows they read by id=1. settings.faxenabled is added by the
-- service itself at start. Load with: mariadb < zalnodor.sql
CREATE DATABASE IF NOT EXISTS zalnodor;
USE zalnodor;

CREATE TABLE IF NOT EXISTS firmdetails (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  documentdatingformat INT NOT NULL DEFAULT 1,
  serverbasedemailnotifications INT NOT NULL DEFAULT 1,
  sendattachmentwithnotifications INT NOT NULL DEFAULT 1,
  faxappliancehost VARCHAR(255) NOT NULL DEFAULT '',
  faxapplianceportconfiguration VARCHAR(50) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS settings (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  rootdocspath VARCHAR(255) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS hylafaxoutgoingports (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  port1 TINYINT(1) NOT NULL DEFAULT 1, port2 TINYINT(1) NOT NULL DEFAULT 0,
  port3 TINYINT(1) NOT NULL DEFAULT 0, port4 TINYINT(1) NOT NULL DEFAULT 0,
  port5 TINYINT(1) NOT NULL DEFAULT 0, port6 TINYINT(1) NOT NULL DEFAULT 0,
  port7 TINYINT(1) NOT NULL DEFAULT 0, port8 TINYINT(1) NOT NULL DEFAULT 0,
  port1priority INT NOT NULL DEFAULT 8, port2priority INT NOT NULL DEFAULT 7,
  port3priority INT NOT NULL DEFAULT 6, port4priority INT NOT NULL DEFAULT 5,
  port5priority INT NOT NULL DEFAULT 4, port6priority INT NOT NULL DEFAULT 3,
  port7priority INT NOT NULL DEFAULT 2, port8priority INT NOT NULL DEFAULT 1,
  senderid VARCHAR(50) NOT NULL DEFAULT '',
  uploaded INT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS hylafaxportcsids (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  port1 VARCHAR(50) NOT NULL DEFAULT '', port2 VARCHAR(50) NOT NULL DEFAULT '',
  port3 VARCHAR(50) NOT NULL DEFAULT '', port4 VARCHAR(50) NOT NULL DEFAULT '',
  port5 VARCHAR(50) NOT NULL DEFAULT '', port6 VARCHAR(50) NOT NULL DEFAULT '',
  port7 VARCHAR(50) NOT NULL DEFAULT '', port8 VARCHAR(50) NOT NULL DEFAULT '',
  uploaded INT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS hylafaxcommandqueue (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  faxcommand TEXT NOT NULL
);

CREATE TABLE IF NOT EXISTS faxoutbox (
  id BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  datetime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  userid VARCHAR(50) NOT NULL DEFAULT '',
  recipientnumber VARCHAR(50) NOT NULL DEFAULT '',
  recipientname VARCHAR(255) NOT NULL DEFAULT '',
  sendername VARCHAR(255) NOT NULL DEFAULT '',
  sendercompanyname VARCHAR(255) NOT NULL DEFAULT '',
  senderfaxnumber VARCHAR(50) NOT NULL DEFAULT '',
  subject VARCHAR(255) NOT NULL DEFAULT '',
  note TEXT,
  description VARCHAR(255) NOT NULL DEFAULT '',
  documentname VARCHAR(255) NOT NULL DEFAULT '',
  body TEXT,
  multibodies TEXT,
  coverpage VARCHAR(255) NOT NULL DEFAULT '',
  coverpagetype VARCHAR(50) NOT NULL DEFAULT '',
  clientid BIGINT NOT NULL DEFAULT 0,
  caseid BIGINT NOT NULL DEFAULT 0,
  casedocpath VARCHAR(255) NOT NULL DEFAULT '',
  filenumber VARCHAR(50) NOT NULL DEFAULT '',
  surname_companyname VARCHAR(255) NOT NULL DEFAULT '',
  responsiblelawyer VARCHAR(50) NOT NULL DEFAULT '',
  processing INT NOT NULL DEFAULT 0,
  converttotiftries INT NOT NULL DEFAULT 0,
  faxjobid VARCHAR(50) NOT NULL DEFAULT '',
  hylafaxjobid VARCHAR(50) NOT NULL DEFAULT '',
  status VARCHAR(255) NOT NULL DEFAULT '',
  numberofpages INT NOT NULL DEFAULT 0,
  size BIGINT NOT NULL DEFAULT 0,
  charge DECIMAL(10,2) NOT NULL DEFAULT 0,
  rate DECIMAL(10,2) NOT NULL DEFAULT 0,
  faxfinaltifpathfilename VARCHAR(255) NOT NULL DEFAULT '',
  sent INT NOT NULL DEFAULT 0,
  failed INT NOT NULL DEFAULT 0,
  sentnotification INT NOT NULL DEFAULT 0,
  troublenotification INT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS faxinbox (
  id VARCHAR(64) NOT NULL PRIMARY KEY,
  faxfinaltifpathfilename VARCHAR(255) NOT NULL DEFAULT '',
  deviceid VARCHAR(50) NOT NULL DEFAULT '',
  transmissionend DATETIME,
  tsid VARCHAR(50) NOT NULL DEFAULT '',
  csid VARCHAR(50) NOT NULL DEFAULT '',
  pages INT NOT NULL DEFAULT 0,
  size BIGINT NOT NULL DEFAULT 0,
  charge DECIMAL(10,2) NOT NULL DEFAULT 0,
  rate DECIMAL(10,2) NOT NULL DEFAULT 0,
  customuserid VARCHAR(50) NOT NULL DEFAULT '',
  lawyerid VARCHAR(50) NOT NULL DEFAULT '',
  inbox VARCHAR(50) NOT NULL DEFAULT '',
  caseid VARCHAR(50) NOT NULL DEFAULT '',
  filenumber VARCHAR(50) NOT NULL DEFAULT '',
  surname_companyname VARCHAR(255) NOT NULL DEFAULT '',
  givennames_contact VARCHAR(255) NOT NULL DEFAULT '',
  documentname VARCHAR(255) NOT NULL DEFAULT '',
  userid VARCHAR(50) NOT NULL DEFAULT '',
  clientid VARCHAR(50) NOT NULL DEFAULT '',
  casetifpathfilename VARCHAR(255) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS matters (
  matter_id BIGINT NOT NULL PRIMARY KEY,
  filenumber VARCHAR(50) NOT NULL DEFAULT '',
  responsiblelawyer VARCHAR(50) NOT NULL DEFAULT '',
  subbillingcode VARCHAR(50)
);

CREATE TABLE IF NOT EXISTS transactiontypes (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  autoposttype INT NOT NULL DEFAULT 0,
  description VARCHAR(255) NOT NULL DEFAULT '',
  rate DECIMAL(10,2) NOT NULL DEFAULT 0,
  type VARCHAR(50) NOT NULL DEFAULT '',
  billingcode VARCHAR(50),
  subbillingcode VARCHAR(50)
);

CREATE TABLE IF NOT EXISTS transactions (
  id BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eventtype INT, posted INT, exported INT,
  filenumber VARCHAR(50), billinguserid VARCHAR(50), postedusername VARCHAR(50),
  responsiblelawyer VARCHAR(50), client_id BIGINT, matter_id BIGINT, username VARCHAR(50),
  description VARCHAR(255), type VARCHAR(50), billingcode VARCHAR(50), subbillingcode VARCHAR(50),
  rate DECIMAL(10,2), qty DECIMAL(10,2), charge DECIMAL(10,2),
  applicabledatetime DATETIME, posteddatetime DATETIME,
  ratesource INT, ratesourcelawyer VARCHAR(50), explanation TEXT
);

CREATE TABLE IF NOT EXISTS users (
  username VARCHAR(50) NOT NULL PRIMARY KEY,
  emailaddress VARCHAR(255) NOT NULL DEFAULT '',
  billinguserid VARCHAR(50) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS smtpserver (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  smtpdisplayname VARCHAR(255) NOT NULL DEFAULT '',
  smtphost VARCHAR(255) NOT NULL DEFAULT '',
  smtpaddress VARCHAR(255) NOT NULL DEFAULT '',
  smtppassword VARCHAR(255) NOT NULL DEFAULT '',
  smtpport INT NOT NULL DEFAULT 25,
  smtpauthmethod VARCHAR(50) NOT NULL DEFAULT 'AUTO',
  pophost VARCHAR(255) NOT NULL DEFAULT '',
  popaddress VARCHAR(255) NOT NULL DEFAULT '',
  poppassword VARCHAR(255) NOT NULL DEFAULT '',
  popport INT NOT NULL DEFAULT 110,
  popbeforesend SMALLINT NOT NULL DEFAULT 0
);

INSERT IGNORE INTO firmdetails (id, faxappliancehost, faxapplianceportconfiguration) VALUES (1, '127.0.0.1', '4 Port');
INSERT IGNORE INTO settings (id, rootdocspath) VALUES (1, '/var/lib/zalnodorfax');
INSERT IGNORE INTO hylafaxoutgoingports (id) VALUES (1);
INSERT IGNORE INTO hylafaxportcsids (id) VALUES (1);
INSERT IGNORE INTO smtpserver (id, smtpdisplayname, smtphost, smtpaddress, smtpport) VALUES (1, 'Fax Server', '127.0.0.1', 'fax@localhost', 25);

CREATE USER IF NOT EXISTS 'sm'@'localhost' IDENTIFIED BY 'zalnodor';
CREATE USER IF NOT EXISTS 'sm'@'127.0.0.1' IDENTIFIED BY 'zalnodor';
GRANT ALL PRIVILEGES ON zalnodor.* TO 'sm'@'localhost', 'sm'@'127.0.0.1';

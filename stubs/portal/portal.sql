-- Portal stand-in database: the tables and columns FSCollector's SQL uses, text compared without
-- regard to case as SQL Server compares it, and the seed rows.
CREATE TABLE mdp_account (account_id TEXT COLLATE NOCASE PRIMARY KEY, account_owner TEXT COLLATE NOCASE,
  license_type TEXT COLLATE NOCASE, license_count INTEGER DEFAULT 0, expiration_date TEXT);
CREATE TABLE mdp_user_account (user_id TEXT COLLATE NOCASE PRIMARY KEY, password TEXT COLLATE NOCASE,
  account_id TEXT COLLATE NOCASE, first_name TEXT COLLATE NOCASE, last_name TEXT COLLATE NOCASE,
  permission_level TEXT COLLATE NOCASE);
CREATE TABLE mdp_site (site_id TEXT COLLATE NOCASE PRIMARY KEY, account_id TEXT COLLATE NOCASE, site_name TEXT COLLATE NOCASE);
CREATE VIEW v_mdp_site_user AS
  SELECT s.site_id, s.site_name, u.user_id, u.password, u.first_name, u.last_name, u.permission_level
  FROM mdp_site s INNER JOIN mdp_user_account u ON u.account_id = s.account_id;
CREATE TABLE mdp_client_folder (row_id INTEGER PRIMARY KEY AUTOINCREMENT, site_id TEXT COLLATE NOCASE,
  computer_id TEXT COLLATE NOCASE, security_id TEXT COLLATE NOCASE, folder TEXT COLLATE NOCASE,
  client_application TEXT COLLATE NOCASE, folder_type TEXT COLLATE NOCASE);
CREATE TABLE mdp_document (site_id TEXT COLLATE NOCASE, file_name TEXT COLLATE NOCASE, display TEXT COLLATE NOCASE,
  active TEXT COLLATE NOCASE, ready_to_delete TEXT COLLATE NOCASE DEFAULT 'N');
CREATE TABLE mdp_document_meta (site_id TEXT COLLATE NOCASE, file_name TEXT COLLATE NOCASE,
  column_name TEXT COLLATE NOCASE, value TEXT COLLATE NOCASE);
CREATE TABLE mdp_approval (site_id TEXT COLLATE NOCASE, file_name TEXT COLLATE NOCASE, approved TEXT COLLATE NOCASE,
  type TEXT COLLATE NOCASE, approval_email_address TEXT COLLATE NOCASE, category_name TEXT COLLATE NOCASE,
  date_time_stamp TEXT COLLATE NOCASE);
CREATE TABLE epe_email_messages (site_id TEXT COLLATE NOCASE, email_address TEXT COLLATE NOCASE, format TEXT COLLATE NOCASE,
  subject TEXT COLLATE NOCASE, content TEXT COLLATE NOCASE, cc TEXT COLLATE NOCASE, reply_to TEXT COLLATE NOCASE,
  edit_mode TEXT COLLATE NOCASE, character_set TEXT COLLATE NOCASE, send_from_user_machine TEXT COLLATE NOCASE,
  processed TEXT COLLATE NOCASE, date_created TEXT COLLATE NOCASE);
CREATE TABLE mdp_user_message (site_id TEXT COLLATE NOCASE, user_id TEXT COLLATE NOCASE, product_id TEXT COLLATE NOCASE DEFAULT '',
  message TEXT COLLATE NOCASE, user_lockout TEXT COLLATE NOCASE DEFAULT 'N', repeating TEXT COLLATE NOCASE DEFAULT 'N',
  active TEXT COLLATE NOCASE DEFAULT 'Y');
CREATE TABLE mdp_product (product_id TEXT COLLATE NOCASE PRIMARY KEY, product_name TEXT COLLATE NOCASE,
  version_major INTEGER, version_minor INTEGER, version_revision INTEGER, release_date TEXT,
  release_type TEXT COLLATE NOCASE, active TEXT COLLATE NOCASE);
CREATE TABLE mdp_license (account_id TEXT COLLATE NOCASE, computer_id TEXT COLLATE NOCASE,
  product_id TEXT COLLATE NOCASE, license_id TEXT COLLATE NOCASE);

INSERT INTO mdp_account VALUES ('A1000', 'admin@sample-site.example', 'STANDARD', 1, '2099-12-31');
INSERT INTO mdp_user_account VALUES ('admin@sample-site.example', 'Collect1', 'A1000', 'Pat', 'Sample', 'Administrator');
INSERT INTO mdp_site VALUES ('123456789', 'A1000', 'Sample Site');
INSERT INTO mdp_product VALUES ('FSC', 'File Share Collector', 1, 0, 0, '2026-12-01', 'RELEASE', 'Y');
-- The account's only licence is held by another computer.
INSERT INTO mdp_license VALUES ('A1000', 'OTHER-COMPUTER', 'FSC', 'other.user');

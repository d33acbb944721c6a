-- Main database (SQLite): every drarario_* table the code reads or writes, and the rows it needs.
-- Dates are text 'yyyy-MM-dd HH:mm:ss'; flags are INTEGER 0/1; new ids are taken with max().
BEGIN;

CREATE TABLE drarario_sys (need TEXT PRIMARY KEY, systemvalue TEXT DEFAULT '');
CREATE TABLE drarario_material_strings (object_name TEXT PRIMARY KEY, object_string TEXT);
CREATE TABLE drarario_sites (site_id INTEGER PRIMARY KEY, site_name TEXT, site_url TEXT);

CREATE TABLE drarario_manager (
  manager_id INTEGER PRIMARY KEY, email TEXT, password2 TEXT, ip_address TEXT DEFAULT '',
  group_id INTEGER DEFAULT 0, manager_name TEXT);
CREATE TABLE drarario_current_managers (manager_id INTEGER);

CREATE TABLE drarario_asp_templates (template_id INTEGER PRIMARY KEY, file_name TEXT);
-- The IDE's language list (MJapp.LanguageList); language_id is what drarario_info and drarario_info_type hold.
CREATE TABLE drarario_languages (language_id INTEGER PRIMARY KEY, language_name TEXT);

-- Column names matter: properties.aspx counts columns containing "image" and starting "text".
CREATE TABLE drarario_info (
  info_id INTEGER PRIMARY KEY, site_id INTEGER, language_id INTEGER DEFAULT 1,
  info_type INTEGER DEFAULT 0, sort INTEGER DEFAULT 0, asp_template INTEGER, form_id INTEGER DEFAULT 0,
  default_page INTEGER DEFAULT 0, publish INTEGER DEFAULT 0, main_page INTEGER DEFAULT 0,
  menu_view INTEGER DEFAULT 0, news_item INTEGER DEFAULT 0, main_page_list_item INTEGER DEFAULT 0,
  info_title TEXT DEFAULT '', info_link TEXT DEFAULT '', page_password TEXT DEFAULT '',
  page_keywords TEXT DEFAULT '', info_date DATETIME, date_entered DATETIME DEFAULT CURRENT_TIMESTAMP,
  image1 TEXT DEFAULT '', image2 TEXT DEFAULT '', image3 TEXT DEFAULT '', image4 TEXT DEFAULT '',
  image5 TEXT DEFAULT '',
  text1 TEXT DEFAULT '', text2 TEXT DEFAULT '', text3 TEXT DEFAULT '', text4 TEXT DEFAULT '',
  text5 TEXT DEFAULT '');

-- drarario_info's columns (info_id not a key) plus serial and date_changed.
CREATE TABLE drarario_info_recycle (
  serial INTEGER PRIMARY KEY, date_changed DATETIME DEFAULT CURRENT_TIMESTAMP,
  info_id INTEGER, site_id INTEGER, language_id INTEGER DEFAULT 1,
  info_type INTEGER DEFAULT 0, sort INTEGER DEFAULT 0, asp_template INTEGER, form_id INTEGER DEFAULT 0,
  default_page INTEGER DEFAULT 0, publish INTEGER DEFAULT 0, main_page INTEGER DEFAULT 0,
  menu_view INTEGER DEFAULT 0, news_item INTEGER DEFAULT 0, main_page_list_item INTEGER DEFAULT 0,
  info_title TEXT DEFAULT '', info_link TEXT DEFAULT '', page_password TEXT DEFAULT '',
  page_keywords TEXT DEFAULT '', info_date DATETIME, date_entered DATETIME DEFAULT CURRENT_TIMESTAMP,
  image1 TEXT DEFAULT '', image2 TEXT DEFAULT '', image3 TEXT DEFAULT '', image4 TEXT DEFAULT '',
  image5 TEXT DEFAULT '',
  text1 TEXT DEFAULT '', text2 TEXT DEFAULT '', text3 TEXT DEFAULT '', text4 TEXT DEFAULT '',
  text5 TEXT DEFAULT '');

-- parent_id holds the parent folder's type_id (0 = top level).
CREATE TABLE drarario_info_type (
  type_id INTEGER PRIMARY KEY, info_type INTEGER, parent_id INTEGER DEFAULT 0,
  info_type_name TEXT DEFAULT '', folder_name TEXT DEFAULT '', keywords TEXT DEFAULT '',
  sort INTEGER DEFAULT 0, site_id INTEGER, language_id INTEGER DEFAULT 1, asp_template INTEGER,
  image1 TEXT DEFAULT '', image2 TEXT DEFAULT '', image3 TEXT DEFAULT '',
  branch_id INTEGER DEFAULT 0, level INTEGER DEFAULT 0);
CREATE TABLE drarario_info_type_managers (info_type INTEGER, manager_id INTEGER);

CREATE TABLE drarario_meta (meta_id INTEGER PRIMARY KEY, meta_name TEXT, template TEXT);
CREATE TABLE drarario_info_meta (info_id INTEGER, meta_id INTEGER, meta_value TEXT DEFAULT '');

CREATE TABLE drarario_editor_materials (
  material_id INTEGER PRIMARY KEY, file_name TEXT, site_id INTEGER, owner_id INTEGER,
  folder_id INTEGER DEFAULT 0);
CREATE TABLE drarario_materials_folders (
  folder_id INTEGER PRIMARY KEY, folder_name TEXT, parent_id INTEGER DEFAULT 0, site_id INTEGER);
CREATE TABLE drarario_upload_folders (
  folder_id INTEGER PRIMARY KEY, folder_name TEXT, parent_id INTEGER DEFAULT 0, site_id INTEGER);
CREATE TABLE drarario_upload_manager (
  upload_id INTEGER PRIMARY KEY, file_name TEXT, file_title TEXT, passwordSTR TEXT DEFAULT '',
  folder_id INTEGER DEFAULT 0, owner_id INTEGER, site_id INTEGER,
  date_entered DATETIME DEFAULT CURRENT_TIMESTAMP);

CREATE TABLE drarario_colors_picker (
  color_id INTEGER PRIMARY KEY, sort INTEGER DEFAULT 0, color_hex TEXT, site_id INTEGER);

CREATE TABLE drarario_km_sites (site_id INTEGER PRIMARY KEY, domainName TEXT);
CREATE TABLE drarario_km_results (
  serial INTEGER PRIMARY KEY, url TEXT, content TEXT, keywords TEXT, site_id INTEGER);

CREATE TABLE drarario_mailing_lists (
  list_id INTEGER PRIMARY KEY, list_name TEXT, list_description TEXT, site_id INTEGER,
  date_entered DATETIME DEFAULT CURRENT_TIMESTAMP);
CREATE TABLE drarario_mail_subscriptions (
  subscription_id INTEGER PRIMARY KEY, email TEXT, name TEXT, list_id INTEGER, site_id INTEGER,
  active_date DATETIME DEFAULT CURRENT_TIMESTAMP, date_entered DATETIME DEFAULT CURRENT_TIMESTAMP,
  removal_id TEXT);
CREATE TABLE drarario_mail_attachments (
  attachment_id INTEGER PRIMARY KEY, file_name TEXT, file_path TEXT, site_id INTEGER);
CREATE TABLE drarario_mailing_lists_content (
  email_id INTEGER PRIMARY KEY, list_id INTEGER, subject TEXT, email_address TEXT, content TEXT,
  html INTEGER DEFAULT 0, content_base TEXT, page_url TEXT,
  date_entered DATETIME DEFAULT CURRENT_TIMESTAMP);
CREATE TABLE drarario_mail_log (
  log_id INTEGER PRIMARY KEY, site_id INTEGER, list_id INTEGER, email_id INTEGER,
  action_description TEXT, content TEXT, subject TEXT, email_address TEXT, html INTEGER DEFAULT 0,
  content_base TEXT, page_url TEXT, last_id INTEGER DEFAULT 0, action_count INTEGER DEFAULT 0,
  complete INTEGER DEFAULT 0, email_content TEXT DEFAULT '');

-- Seed rows. No activeDomain (web.config has it) and no licence values.
INSERT INTO drarario_sys (need, systemvalue) VALUES
  ('site_id', '1'),
  ('FolderSeperator', 'pages'),
  ('Encoding', 'utf-8'),
  ('site_name', 'Demo Site'),
  ('site_url', 'http://127.0.0.1:8080'),
  ('smtpserver', '127.0.0.1'),
  ('ftpserver', '127.0.0.1'), ('ftp_user', 'autoupdate'), ('ftp_passowrd', 'autoupdate');

-- Tag templates keyed by the last three characters of a file name (see MelvoLio/mediaClass.vb).
INSERT INTO drarario_material_strings (object_name, object_string) VALUES
  ('jpg', '<img src=''??file_name'' width=''??width'' height=''??height'' class=''??class'' id=''??ID'' alt=''??alt'' align=''??align'' vspace=''??vspace'' hspace=''??hspace'' border=''0''>'),
  ('gif', '<img src=''??file_name'' width=''??width'' height=''??height'' class=''??class'' id=''??ID'' alt=''??alt'' align=''??align'' vspace=''??vspace'' hspace=''??hspace'' border=''0''>'),
  ('png', '<img src=''??file_name'' width=''??width'' height=''??height'' class=''??class'' id=''??ID'' alt=''??alt'' align=''??align'' vspace=''??vspace'' hspace=''??hspace'' border=''0''>'),
  ('bmp', '<img src=''??file_name'' width=''??width'' height=''??height'' class=''??class'' id=''??ID'' alt=''??alt'' align=''??align'' vspace=''??vspace'' hspace=''??hspace'' border=''0''>'),
  ('swf', '<embed src=''??file_name'' width=''??width'' height=''??height'' class=''??class'' id=''??ID'' align=''??align'' vspace=''??vspace'' hspace=''??hspace'' type=''application/x-shockwave-flash''>');

INSERT INTO drarario_sites (site_id, site_name, site_url) VALUES
  (1, 'Demo Site', 'http://127.0.0.1:8080'),
  (2, 'Second Site', 'http://127.0.0.1:8080');

-- Login admin@example.com / admin (password2 = GateKeeper.encriptMe("admin")).
INSERT INTO drarario_manager (manager_id, email, password2, ip_address, group_id, manager_name) VALUES
  (1, 'admin@example.com', '21232F297A57A5A743894AE4A801FC3', '', 1, 'Administrator');

INSERT INTO drarario_languages (language_id, language_name) VALUES (1, 'English'), (2, 'Hebrew');

INSERT INTO drarario_asp_templates (template_id, file_name) VALUES
  (1, 'main.aspx'), (2, 'NoTemplate.aspx'), (3, 'SiteList.aspx'), (4, 'SiteMap.aspx');

-- info_type is numbered per site; site 2 starts at 101 to keep clear of site 1's numbers.
INSERT INTO drarario_info_type (type_id, info_type, parent_id, info_type_name, folder_name, keywords, sort, site_id, language_id, asp_template, branch_id, level) VALUES
  (1, 1, 0, 'Home', 'home', '', 1, 1, 1, 1, 1, 0),
  (2, 101, 0, 'Home', 'home', '', 1, 2, 1, 1, 2, 0);

INSERT INTO drarario_info (info_id, site_id, language_id, info_type, sort, asp_template, default_page, publish, main_page, menu_view, info_title, info_date, text1) VALUES
  (1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 'Home', '2024-01-01 00:00:00', '<p>Welcome to the demo site.</p>'),
  (2, 1, 1, 1, 2, 1, 0, 1, 0, 1, 'About us', '2024-01-01 00:00:00', '<p>About this site.</p>'),
  (3, 1, 1, 1, 3, 1, 0, 1, 0, 1, 'Contact', '2024-01-01 00:00:00', '<p>Write to admin@example.com.</p>'),
  (4, 2, 1, 101, 1, 1, 1, 1, 1, 1, 'Home', '2024-01-01 00:00:00', '<p>Welcome to the second site.</p>'),
  (5, 1, 1, 1, 4, 4, 0, 1, 0, 1, 'Site map', '2024-01-01 00:00:00', '');
-- Each public page of site 1 shows its own picture (SiteImages/pageN.gif).
UPDATE drarario_info SET image1 = 'page' || info_id || '.gif' WHERE info_id IN (1, 2, 3);

INSERT INTO drarario_meta (meta_id, meta_name, template) VALUES
  (1, 'title', '<title>??meta_value</title>'),
  (2, 'description', '<meta name="description" content="??meta_value">'),
  (3, 'keywords', '<meta name="keywords" content="??meta_value">');

COMMIT;

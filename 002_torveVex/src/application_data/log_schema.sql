-- Statistics LOG database (SQLite): hit tables read by MJLOG and the chart pages, and the country list.
BEGIN;

-- AUTOINCREMENT: serials are never reused (as Access AutoNumber), so archived rows keep distinct serials.
CREATE TABLE drarario_counterx (
  serial INTEGER PRIMARY KEY AUTOINCREMENT, site_id INTEGER, session_id TEXT, ip_address TEXT,
  date_entered DATETIME DEFAULT CURRENT_TIMESTAMP, thehour INTEGER, theday INTEGER, themonth INTEGER,
  theyear INTEGER, week_id INTEGER, mailer INTEGER DEFAULT 0, file_name TEXT, info_id INTEGER,
  info_title TEXT, referer TEXT, Browser_version TEXT, ColorDepth TEXT, ScreenSize TEXT,
  country_code TEXT);

-- Same columns; default2.aspx copies rows here one field at a time.
CREATE TABLE drarario_counterx_archive (
  serial INTEGER PRIMARY KEY, site_id INTEGER, session_id TEXT, ip_address TEXT,
  date_entered DATETIME DEFAULT CURRENT_TIMESTAMP, thehour INTEGER, theday INTEGER, themonth INTEGER,
  theyear INTEGER, week_id INTEGER, mailer INTEGER DEFAULT 0, file_name TEXT, info_id INTEGER,
  info_title TEXT, referer TEXT, Browser_version TEXT, ColorDepth TEXT, ScreenSize TEXT,
  country_code TEXT);

CREATE TABLE drarario_country (countrySHORT TEXT PRIMARY KEY, countryLONG TEXT);

INSERT INTO drarario_country (countrySHORT, countryLONG) VALUES
  ('AR', 'Argentina'), ('AT', 'Austria'), ('AU', 'Australia'), ('BE', 'Belgium'),
  ('BR', 'Brazil'), ('CA', 'Canada'), ('CH', 'Switzerland'), ('CN', 'China'),
  ('CZ', 'Czech Republic'), ('DE', 'Germany'), ('DK', 'Denmark'), ('EG', 'Egypt'),
  ('ES', 'Spain'), ('FI', 'Finland'), ('FR', 'France'), ('GB', 'United Kingdom'),
  ('GR', 'Greece'), ('HU', 'Hungary'), ('IE', 'Ireland'), ('IL', 'Israel'),
  ('IN', 'India'), ('IT', 'Italy'), ('JP', 'Japan'), ('KR', 'South Korea'),
  ('MX', 'Mexico'), ('NL', 'Netherlands'), ('NO', 'Norway'), ('NZ', 'New Zealand'),
  ('PL', 'Poland'), ('PT', 'Portugal'), ('RO', 'Romania'), ('RU', 'Russia'),
  ('SE', 'Sweden'), ('TR', 'Turkey'), ('UA', 'Ukraine'), ('US', 'United States'),
  ('ZA', 'South Africa');

COMMIT;

-- The message database: the texts that the programs show, by domain and code
-- (GMMessage.FindMessage(domain, code)). Each program or library has its own texts, in a schema
-- of its own: its DSN in odbc.ini sets search_path to that schema, then public (ConnSettings), so each reads
-- "Message" as its own table. Each owner's file makes its schema with message_source('<schema>')
-- and inserts its texts into <schema>.Message. A text without Language is the default one; a text
-- with a language code (GD.GetLanguageString) is that language's (FindMessageWithLanguage).
CREATE FUNCTION message_source(name text) RETURNS void AS $$
BEGIN
  EXECUTE format('CREATE SCHEMA IF NOT EXISTS %I', name);
  EXECUTE format('CREATE TABLE IF NOT EXISTS %I.Message (Domain integer NOT NULL, Code integer NOT NULL, Language varchar(10) NOT NULL DEFAULT '''', Message text NOT NULL, PRIMARY KEY (Domain, Code, Language))', name);
END $$ LANGUAGE plpgsql;

\ir message/gdata.sql
\ir message/gdtaimport.sql
\ir message/gui.sql
\ir message/guiaccount.sql
\ir message/greport.sql
\ir message/gautomat.sql

-- Tables of the job list that SelGyoumuFrm reads through the ODBC source list2011, in the
-- database named localhost. REGIST is read by position: id, note, bureau, office, year, name.
CREATE TABLE IF NOT EXISTS regist (
    id integer PRIMARY KEY, note text, seibi_id integer, office_id integer, nendo integer, name text
);

CREATE TABLE IF NOT EXISTS seibi (id integer PRIMARY KEY, name text);

CREATE TABLE IF NOT EXISTS office (id integer PRIMARY KEY, name text);

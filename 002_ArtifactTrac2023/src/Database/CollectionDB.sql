-- The collection database that DBManager reaches through the ODBC data source CollectionDB32
-- (SQLite). Text compares without regard to case, as the original data source did.
-- The program never adds artifacts; add them with SQL, e.g.
--   INSERT INTO Artifact (AccessionNumber, Title, Artist, Identity) VALUES ('1990.12', 'Sunset', 'J. Doe', '123');

CREATE TABLE Artifact (
  AccessionNumber TEXT NOT NULL PRIMARY KEY COLLATE NOCASE,
  Title           TEXT COLLATE NOCASE,
  Artist          TEXT COLLATE NOCASE,
  Identity        TEXT COLLATE NOCASE
);

-- Links between tags and accession numbers; either side may be empty.
CREATE TABLE Tags (
  ID              INTEGER PRIMARY KEY AUTOINCREMENT,
  AccessionNumber TEXT COLLATE NOCASE,
  TagID           TEXT COLLATE NOCASE
);

-- One row per move; no INSERT sets LocationDate, so it defaults to the local time.
CREATE TABLE Location (
  ID              INTEGER PRIMARY KEY AUTOINCREMENT,
  AccessionNumber TEXT NOT NULL COLLATE NOCASE,
  LocationID      TEXT COLLATE NOCASE,
  LocationDate    TIMESTAMP NOT NULL DEFAULT (datetime('now','localtime')),
  LocationArea    TEXT COLLATE NOCASE,
  Identity        TEXT COLLATE NOCASE,
  MediaType       TEXT COLLATE NOCASE,
  Artist          TEXT COLLATE NOCASE,
  Title           TEXT COLLATE NOCASE
);

-- Tags found by inventories.
CREATE TABLE Inventory (
  ID              INTEGER PRIMARY KEY AUTOINCREMENT,
  TagID           TEXT COLLATE NOCASE
);

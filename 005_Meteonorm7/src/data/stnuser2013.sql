-- User database (stnuser2013.sqlite), built with
--     sqlite3 stnuser2013.sqlite < stnuser2013.sql
-- Part 005 copies it into the user directory on first start and stores there the monthly global
-- radiation of user sites (W/m2) that the user releases for interpolation; it starts empty.
CREATE TABLE KS_USER (
    id INTEGER PRIMARY KEY,
    guid TEXT UNIQUE,
    SNamedb TEXT,
    lat REAL,
    lon REAL,
    alt REAL,
    gh_1 REAL,
    gh_2 REAL,
    gh_3 REAL,
    gh_4 REAL,
    gh_5 REAL,
    gh_6 REAL,
    gh_7 REAL,
    gh_8 REAL,
    gh_9 REAL,
    gh_10 REAL,
    gh_11 REAL,
    gh_12 REAL
);

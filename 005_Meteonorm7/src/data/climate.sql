-- Main database of the data directory (climate.sqlite), built with
--     sqlite3 climate.sqlite < climate.sql
-- Stations are real sites with their real coordinates; the numbers beside them are only the
-- metadata the program reads (measurement periods, flags), not climate data.

CREATE TABLE mn70_stations (
    ID INTEGER PRIMARY KEY,
    snamedb TEXT,
    lat REAL,
    lon REAL,
    alt REAL,
    Izzonedb REAL,
    wmonr REAL,
    Lokaldb INTEGER,
    Stypdb INTEGER,
    g1yearbeg INTEGER, g1yearend INTEGER, g2yearbeg INTEGER, g2yearend INTEGER,
    tyearbeg INTEGER, tyearend INTEGER,
    yn_gh1 INTEGER, yn_gh2 INTEGER, yn_ta1 INTEGER, yn_ta2 INTEGER, yn_ff1 INTEGER, yn_ff2 INTEGER,
    yn_dd INTEGER, yn_rr1 INTEGER, yn_rr2 INTEGER, yn_td1 INTEGER, yn_td2 INTEGER, yn_rd INTEGER, yn_sd INTEGER
);
INSERT INTO mn70_stations VALUES (1, 'Basel-Binningen', 47.541, 7.584, 316, -1, 6601, 0, 0, 1981, 1990, 1991, 2010, 2000, 2009, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1);
INSERT INTO mn70_stations VALUES (2, 'Bern/Zollikofen', 46.991, 7.464, 553, -1, 6631, 0, 0, 1981, 1990, 1991, 2010, 2000, 2009, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1);
INSERT INTO mn70_stations VALUES (3, 'Zuerich/Fluntern', 47.378, 8.566, 556, -1, 6660, 4, 0, 1981, 1990, 1991, 2010, 2000, 2009, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1);
INSERT INTO mn70_stations VALUES (4, 'Geneve-Cointrin', 46.248, 6.128, 411, -1, 6700, 0, 0, 1981, 1990, 1991, 2010, 2000, 2009, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1);
INSERT INTO mn70_stations VALUES (5, 'Denver Intl', 39.833, -104.65, 1640, 7, 72565, 0, 0, 1981, 1990, 1991, 2010, 2000, 2009, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1);
INSERT INTO mn70_stations VALUES (6, 'Singapore/Changi', 1.367, 103.983, 16, -8, 48698, 3, 0, 1981, 1990, 1991, 2010, 2000, 2009, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1);
INSERT INTO mn70_stations VALUES (7, 'Cape Town Intl', -33.965, 18.602, 42, -2, 68816, 0, 0, 1981, 1990, 1991, 2010, 2000, 2009, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1);
INSERT INTO mn70_stations VALUES (8, 'Sydney Observatory Hill', -33.861, 151.205, 39, -10, 94768, 4, 0, 1981, 1990, 1991, 2010, 2000, 2009, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1);
INSERT INTO mn70_stations VALUES (9, 'Buenos Aires Observatorio', -34.588, -58.484, 25, 3, 87585, 4, 0, 1981, 1990, 1991, 2010, 2000, 2009, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1);

CREATE TABLE radiation (
    wmonr REAL,
    y2 REAL,
    src INTEGER
);
INSERT INTO radiation VALUES (6601, 2010, 0);
INSERT INTO radiation VALUES (6631, 2010, 0);
INSERT INTO radiation VALUES (6660, 2010, 0);
INSERT INTO radiation VALUES (6700, 2010, 0);
INSERT INTO radiation VALUES (72565, 2010, 0);
INSERT INTO radiation VALUES (48698, 2010, 0);
INSERT INTO radiation VALUES (68816, 2010, 0);
INSERT INTO radiation VALUES (94768, 2010, 0);
INSERT INTO radiation VALUES (87585, 2010, 0);

CREATE TABLE mn50_cities (
    SIndexdb INTEGER PRIMARY KEY,
    snamedb TEXT,
    lat REAL,
    lon REAL,
    alt REAL,
    Izzonedb REAL,
    Lokaldb REAL
);
INSERT INTO mn50_cities VALUES (1, 'Luzern', 47.050, 8.310, 436, -1, 4);
INSERT INTO mn50_cities VALUES (2, 'Melbourne', -37.814, 144.963, 31, -10, 4);
-- the five cities that are favorites at the first start and whose output demo mode saves
INSERT INTO mn50_cities VALUES (400, 'Berlin', 52.520, 13.405, 34, -1, 4);
INSERT INTO mn50_cities VALUES (1288, 'London', 51.507, -0.128, 11, 0, 4);
INSERT INTO mn50_cities VALUES (1524, 'Madrid', 40.417, -3.704, 657, -1, 4);
INSERT INTO mn50_cities VALUES (2182, 'New York', 40.713, -74.006, 10, 5, 4);
INSERT INTO mn50_cities VALUES (2460, 'Tokyo', 35.690, 139.692, 40, -9, 4);

CREATE TABLE KS_TREG7 (
    SIndexdb INTEGER PRIMARY KEY,
    snamedb TEXT,
    lat REAL,
    lon REAL,
    alt REAL,
    Izzonedb REAL,
    Lokaldb REAL
);
INSERT INTO KS_TREG7 VALUES (1, 'Lugano', 46.004, 8.952, 273, -1, 0);

-- Design reference year stations: real sites, with the station abbreviation that names their
-- DRY file (<abbreviation>ry2.rdm) and the timezone of opposite sign to the tables above. The DRY
-- files are not shipped: the program downloads them before it calculates.
CREATE TABLE DRY_Stations (
    SIndexdb REAL,
    Skuerzeldb TEXT,
    STypdb REAL,
    snamedb TEXT,
    lat REAL,
    lon REAL,
    alt REAL,
    Izzonedb REAL,
    Lokaldb REAL,
    wmo REAL,
    MetBasdb TEXT
);
INSERT INTO DRY_Stations VALUES (1, 'BAS', 1, 'Basel-Binningen', 47.541, 7.584, 316, 1, 0, 6601, '1984-2003');
INSERT INTO DRY_Stations VALUES (2, 'BER', 1, 'Bern-Zollikofen', 46.991, 7.464, 553, 1, 0, 6631, '1984-2003');
INSERT INTO DRY_Stations VALUES (3, 'GVE', 1, 'Geneve-Cointrin', 46.248, 6.128, 411, 1, 0, 6700, '1984-2003');
INSERT INTO DRY_Stations VALUES (4, 'LUG', 1, 'Lugano', 46.004, 8.960, 273, 1, 0, 6770, '1984-2003');
INSERT INTO DRY_Stations VALUES (5, 'SMA', 1, 'Zuerich-Fluntern', 47.378, 8.566, 556, 1, 4, 6660, '1984-2003');

-- Tabulated values of Swiss design reference years (read by position: Kuerzel, then 6 blocks of
-- 13 monthly/annual values); empty, since DRY sites are not shipped.
CREATE TABLE sia_dry (
    id INTEGER PRIMARY KEY,
    Kuerzel TEXT,
    ta_1 REAL,
    ta_2 REAL,
    ta_3 REAL,
    ta_4 REAL,
    ta_5 REAL,
    ta_6 REAL,
    ta_7 REAL,
    ta_8 REAL,
    ta_9 REAL,
    ta_10 REAL,
    ta_11 REAL,
    ta_12 REAL,
    ta_13 REAL,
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
    gh_12 REAL,
    gh_13 REAL,
    gke_1 REAL,
    gke_2 REAL,
    gke_3 REAL,
    gke_4 REAL,
    gke_5 REAL,
    gke_6 REAL,
    gke_7 REAL,
    gke_8 REAL,
    gke_9 REAL,
    gke_10 REAL,
    gke_11 REAL,
    gke_12 REAL,
    gke_13 REAL,
    gks_1 REAL,
    gks_2 REAL,
    gks_3 REAL,
    gks_4 REAL,
    gks_5 REAL,
    gks_6 REAL,
    gks_7 REAL,
    gks_8 REAL,
    gks_9 REAL,
    gks_10 REAL,
    gks_11 REAL,
    gks_12 REAL,
    gks_13 REAL,
    gkw_1 REAL,
    gkw_2 REAL,
    gkw_3 REAL,
    gkw_4 REAL,
    gkw_5 REAL,
    gkw_6 REAL,
    gkw_7 REAL,
    gkw_8 REAL,
    gkw_9 REAL,
    gkw_10 REAL,
    gkw_11 REAL,
    gkw_12 REAL,
    gkw_13 REAL,
    gkn_1 REAL,
    gkn_2 REAL,
    gkn_3 REAL,
    gkn_4 REAL,
    gkn_5 REAL,
    gkn_6 REAL,
    gkn_7 REAL,
    gkn_8 REAL,
    gkn_9 REAL,
    gkn_10 REAL,
    gkn_11 REAL,
    gkn_12 REAL,
    gkn_13 REAL,
    ttmink REAL,
    ttmint REAL,
    gknk REAL,
    gknt REAL,
    gkek REAL,
    gket REAL,
    gksk REAL,
    gkst REAL,
    gkwk REAL,
    gkwt REAL,
    gkhk REAL,
    gkht REAL
);

-- The small szamladb schema used by the TDS stand-in (tds_stub.py) and one sample invoice.
-- SQLite; the database is created afresh from this file each time the stand-in starts.

CREATE TABLE szamla (
    id INTEGER PRIMARY KEY,
    csorszam TEXT,          -- invoice number
    cszlatit TEXT,          -- invoice title
    mkod TEXT,
    dkelt TEXT,             -- issue date, yyyy-MM-dd
    dteljes TEXT,           -- delivery date
    dfizhat TEXT,           -- payment deadline
    cfizmod TEXT,
    cmegjelenes TEXT,
    ckategoria TEXT,
    lteljes INTEGER,
    lmerged INTEGER,
    cvevostatus TEXT,
    cnev TEXT,              -- customer
    corszag TEXT,
    cirsz TEXT,
    cvaros TEXT,
    ccim TEXT,
    cadoszam TEXT,
    cdeviza TEXT,
    narfolyam REAL,
    osszeg REAL,            -- gross, HUF
    aossz REAL,             -- VAT, HUF
    deviza REAL,            -- gross in the invoice currency
    devizaafa REAL,         -- VAT in the invoice currency
    ceredeti TEXT,          -- original invoice number (modifications)
    lmodnomaster INTEGER,
    nmodindex INTEGER
);

CREATE TABLE sajat (        -- the own company, one row
    csnev TEXT,
    csorszag TEXT,
    csirsz TEXT,
    csvaros TEXT,
    cscim TEXT,
    csadoszam TEXT
);

CREATE TABLE tetel (
    id INTEGER PRIMARY KEY,
    csorszam TEXT,
    nsorszam INTEGER,       -- line number
    ccikksz TEXT,
    mtetelnev TEXT,
    nmenny REAL,
    cegyseg TEXT,
    negysar REAL,           -- unit price
    nertek REAL,            -- net
    nafa INTEGER,           -- VAT code, afakulcs.id
    nafaertek REAL,         -- VAT
    nfizet REAL             -- gross
);

CREATE TABLE afakulcs (
    id INTEGER PRIMARY KEY,
    navid INTEGER,
    kulcs REAL,
    megnevezes TEXT
);

CREATE TABLE egyseg (egyseg TEXT, nav_ertek TEXT);
CREATE TABLE nav_unit (ertek TEXT, navenum TEXT);

CREATE TABLE navxml (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    requestid TEXT,
    szamla_id INTEGER,
    dtu TEXT,
    operation TEXT,
    result TEXT,
    xmlstring TEXT,
    direction TEXT
);

INSERT INTO afakulcs (id, navid, kulcs, megnevezes) VALUES
    (1, 1, 27.0, '27%'),
    (2, 2, 5.0, '5%'),
    (3, 3, 18.0, '18%'),
    (4, 4, 0.0, 'AAM');

INSERT INTO egyseg (egyseg, nav_ertek) VALUES ('db', 'DB'), ('kg', 'KG'), ('óra', 'ORA');
INSERT INTO nav_unit (ertek, navenum) VALUES ('DB', 'PIECE'), ('KG', 'KILOGRAM'), ('ORA', 'HOUR');

INSERT INTO sajat (csnev, csorszag, csirsz, csvaros, cscim, csadoszam) VALUES
    ('Minta Kereskedő Kft.', 'HU', '1111', 'Budapest', 'Fő utca 1.', '12345678-2-41');

INSERT INTO szamla (id, csorszam, cszlatit, mkod, dkelt, dteljes, dfizhat, cfizmod, cmegjelenes,
    ckategoria, lteljes, lmerged, cvevostatus, cnev, corszag, cirsz, cvaros, ccim, cadoszam,
    cdeviza, narfolyam, osszeg, aossz, deviza, devizaafa, ceredeti, lmodnomaster, nmodindex)
VALUES (1, 'SZ-2026-0001', 'SZÁMLA', 'SZ', '2026-12-01', '2020-01-15', '2026-12-15', 'TRANSFER', 'PAPER',
    'NORMAL', 0, 0, 'DOMESTIC', 'Vevő Bt.', 'HU', '2000', 'Szentendre', 'Piac tér 2.', '87654321-2-13',
    'Ft', 1, 306500, 56500, 306500, 56500, NULL, 0, 0);

INSERT INTO tetel (id, csorszam, nsorszam, ccikksz, mtetelnev, nmenny, cegyseg, negysar, nertek,
    nafa, nafaertek, nfizet) VALUES
    (1, 'SZ-2026-0001', 1, 'IRSZ-01', 'Irodaszék', 2, 'db', 100000, 200000, 1, 54000, 254000),
    (2, 'SZ-2026-0001', 2, 'KONYV-01', 'Szakkönyv', 1, 'db', 50000, 50000, 2, 2500, 52500);

-- Tables that the program reads from the SaraFileName database at start (modSystem.INIFileRead).
CREATE TABLE MasterUserEntry (
    ID INTEGER PRIMARY KEY,
    PostalCode TEXT,
    Address1 TEXT,
    MountainTitle TEXT,
    Sect TEXT,
    Tel1 TEXT,
    Tel2 TEXT,
    Tel3 TEXT,
    Fax1 TEXT,
    Fax2 TEXT,
    Fax3 TEXT,
    BuddhistTemple TEXT
);
CREATE TABLE MasterAnnai (
    ID INTEGER PRIMARY KEY
);

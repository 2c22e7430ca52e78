-- 042 MapSearch: the branch addresses (Address: Load and BuildJSON read them by position, in this column order),
-- the six branch types whose names the address grid shows (fk_FilialeType0..5 point at types 1..6 with 1 = set),
-- and the coordinates of towns and post codes that SendCoordinates.aspx answers.
CREATE TABLE IF NOT EXISTS FILIALE_ADRESSE (
    ID_Adresse INTEGER PRIMARY KEY AUTOINCREMENT,
    Name NVARCHAR(50),
    Zusatz NVARCHAR(50),
    Strasse NVARCHAR(50),
    Plz INT,
    Ort NVARCHAR(50),
    Telefon NVARCHAR(50),
    Email NVARCHAR(50),
    Web NVARCHAR(50),
    Fax NVARCHAR(50),
    Zeiten NVARCHAR(500),
    Laengengrad FLOAT,
    Breitengrad FLOAT,
    fk_FilialeType0 INT NOT NULL DEFAULT 0,
    fk_FilialeType1 INT NOT NULL DEFAULT 0,
    fk_FilialeType2 INT NOT NULL DEFAULT 0,
    fk_FilialeType3 INT NOT NULL DEFAULT 0,
    fk_FilialeType4 INT NOT NULL DEFAULT 0,
    fk_FilialeType5 INT NOT NULL DEFAULT 0,
    ExtId NVARCHAR(50)
);
CREATE TABLE IF NOT EXISTS FILIALE_TYPE (
    id_filialetype INT NOT NULL PRIMARY KEY,
    description NVARCHAR(100)
);
CREATE TABLE IF NOT EXISTS FILIALE_ORT_KOORDINATEN (
    PLZ INT,
    Ort NVARCHAR(100) COLLATE NOCASE,
    Laengengrad FLOAT,
    Breitengrad FLOAT
);

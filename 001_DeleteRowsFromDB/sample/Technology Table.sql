-- Sample "Technology Table.mdb" in SQLite format: sqlite3 "Technology Table.mdb" < "Technology Table.sql"
-- Running it again puts the rows back.
DROP TABLE IF EXISTS TechnologyTable;
DROP TABLE IF EXISTS MachineFeatures;

CREATE TABLE TechnologyTable (
    ID INTEGER PRIMARY KEY,
    MachineManufacturer TEXT,
    PlasmaGenerator TEXT,
    Material INTEGER,
    Thickness REAL,
    InicialPierceHeight REAL,
    TorchWorkDistance REAL,
    Amperage INTEGER,
    CutSpeedBest INTEGER,
    VoltageBest INTEGER,
    CutSpeedProduction INTEGER,
    VoltageProduction INTEGER,
    PierceDelayTime REAL
);

CREATE TABLE MachineFeatures (
    ID INTEGER PRIMARY KEY,
    MachineManufacturer TEXT,
    TableLength REAL,
    TableWidth REAL
);

INSERT INTO TechnologyTable (MachineManufacturer, PlasmaGenerator, Material, Thickness, InicialPierceHeight, TorchWorkDistance, Amperage, CutSpeedBest, VoltageBest, CutSpeedProduction, VoltageProduction, PierceDelayTime) VALUES
    ('Acme Cutting', 'PG-45', 1, 3, 3.8, 1.5, 45, 2540, 128, 2160, 130, 0.4),
    ('Acme Cutting', 'PG-85', 2, 6, 3.8, 1.5, 85, 3100, 132, 2640, 134, 0.6),
    ('ACME CUTTING', 'PG-85', 3, 10, 4.5, 1.5, 85, 1320, 141, 1120, 143, 0.8),
    ('O''Neil Plasma', 'ON-65', 1, 3, 3.2, 1.2, 65, 4700, 121, 4000, 123, 0.3),
    ('Nordic Torch', 'NT-105', 2, 12, 5.0, 2.0, 105, 1600, 150, 1360, 152, 1.0);

INSERT INTO MachineFeatures (MachineManufacturer, TableLength, TableWidth) VALUES
    ('Acme Cutting', 3000, 1500),
    ('O''Neil Plasma', 6000, 2000),
    ('Nordic Torch', 4000, 2000);

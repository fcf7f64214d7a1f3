-- The InvertNomina database; each table is created when missing.
-- The import configuration of xINC100010.
CREATE TABLE IF NOT EXISTS InvertConfig (
    Id INTEGER PRIMARY KEY AUTOINCREMENT,
    Origin TEXT,
    TypeImport TEXT,
    MoveFile INTEGER NOT NULL DEFAULT 0,
    InputPath TEXT,
    OutputPath TEXT,
    IdProject INTEGER NOT NULL DEFAULT 0,
    ProcessAutomatic INTEGER NOT NULL DEFAULT 0,
    ProcessMonth INTEGER NOT NULL DEFAULT 0,
    ProcessYear INTEGER NOT NULL DEFAULT 0,
    ComprobantePath TEXT,
    TypeSummary TEXT,
    IdProyectoEspirit TEXT
);
-- Master data, entered outside this program: the projects and the satellite systems
-- (AUDITANET, GUARDATA, RECIBONET, ...) installed in each.
CREATE TABLE IF NOT EXISTS Proyecto (
    Id INTEGER PRIMARY KEY,
    Nombre TEXT NOT NULL
);
CREATE TABLE IF NOT EXISTS ProyectoSatelite (
    IdProyecto INTEGER NOT NULL REFERENCES Proyecto (Id),
    Satelite TEXT NOT NULL,
    PRIMARY KEY (IdProyecto, Satelite)
);

-- Table of the Scriba image database (.mdb) that Add2DB writes; Id is the document's new id.
CREATE TABLE Documentos (
    Id COUNTER PRIMARY KEY,
    NumeroDocumento TEXT(20) NOT NULL,
    TipoDocumento TEXT(30),
    Nombre TEXT(100),
    Apellido1 TEXT(100),
    Apellido2 TEXT(100),
    FechaAlta DATETIME
);

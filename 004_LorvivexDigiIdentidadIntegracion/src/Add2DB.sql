-- Table of the pawn-shop database (Empenos2016_Datos.accdb) that Add2DB writes.
CREATE TABLE Clientes (
    Id AUTOINCREMENT PRIMARY KEY,
    DNI TEXT(20) NOT NULL,
    TipoDocumento TEXT(30),
    Nombre TEXT(100),
    Apellido1 TEXT(100),
    Apellido2 TEXT(100),
    FechaNacimiento DATETIME,
    Sexo TEXT(1),
    Nacionalidad TEXT(50),
    Domicilio TEXT(255),
    Localidad TEXT(100),
    Provincia TEXT(100),
    FechaAlta DATETIME
);

-- SIST: directory, frequently asked questions, notes and invoice payments.
CREATE TABLE Agenda (
    IdContacto INT IDENTITY(1,1) PRIMARY KEY,
    Nombre NVARCHAR(100) NOT NULL,
    Empresa NVARCHAR(100) NULL,
    Telefono NVARCHAR(50) NULL,
    Email NVARCHAR(100) NULL,
    Direccion NVARCHAR(200) NULL
);
CREATE TABLE Preguntas (
    IdPregunta INT IDENTITY(1,1) PRIMARY KEY,
    Pregunta NVARCHAR(400) NOT NULL,
    Respuesta NVARCHAR(4000) NULL,
    Iniciales NVARCHAR(10) NULL,
    Autor NVARCHAR(100) NULL,
    Fecha DATETIME NULL
);
CREATE TABLE Notas (
    IdNota INT IDENTITY(1,1) PRIMARY KEY,
    IdUsuario INT NOT NULL,
    Forma NVARCHAR(100) NOT NULL,
    Control NVARCHAR(100) NOT NULL,
    Indice NVARCHAR(50) NOT NULL,
    Texto NVARCHAR(4000) NULL,
    Fecha DATETIME NULL
);
CREATE TABLE PagosFactura (
    IdPago INT IDENTITY(1,1) PRIMARY KEY,
    CveCtaContable NVARCHAR(50) NOT NULL,
    Referencia NVARCHAR(50) NOT NULL,
    Fecha DATETIME NOT NULL,
    Importe DECIMAL(18,2) NOT NULL,
    Concepto NVARCHAR(200) NULL
);

-- PASS: users, permissions, subsystems, groups, messages and banderas.
CREATE TABLE Usuarios (
    IdUsuario INT IDENTITY(1,1) PRIMARY KEY,
    Login NVARCHAR(50) NOT NULL,
    Password NVARCHAR(200) NOT NULL,
    Nombre NVARCHAR(100) NOT NULL,
    Iniciales NVARCHAR(10) NULL,
    Nivel INT NOT NULL DEFAULT 0
);
CREATE TABLE Sistemas (
    CmId INT NOT NULL PRIMARY KEY,
    Nombre NVARCHAR(100) NOT NULL
);
CREATE TABLE PaPerm (
    IDUSUARIO INT NOT NULL,
    CmIdSist INT NOT NULL,
    CmId INT NOT NULL
);
CREATE TABLE PaPerm_Pues (
    ID_PUES INT NOT NULL,
    CmIdSist INT NOT NULL,
    CmId INT NOT NULL
);
CREATE TABLE PaPermGroup (
    cmGroupId INT NOT NULL,
    CmIdSist INT NOT NULL,
    CmId INT NOT NULL
);
CREATE TABLE UsuarioGrupo (
    IdUsuario INT NOT NULL,
    cmGroupId INT NOT NULL
);
CREATE TABLE Mensajes (
    IdMensaje INT IDENTITY(1,1) PRIMARY KEY,
    IdRemitente INT NOT NULL,
    IdDestinatario INT NOT NULL,
    Fecha DATETIME NOT NULL,
    Asunto NVARCHAR(200) NULL,
    Texto NVARCHAR(4000) NULL,
    Leido BIT NOT NULL DEFAULT 0
);
CREATE TABLE Banderas (
    IdBandera INT IDENTITY(1,1) PRIMARY KEY,
    IdUsuario INT NOT NULL,
    IdRemitente INT NOT NULL,
    Fecha DATETIME NOT NULL,
    Texto NVARCHAR(4000) NULL
);

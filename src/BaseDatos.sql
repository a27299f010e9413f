-- Tables and stored procedures that CorreoDAO calls, for a real SQL Server (T-SQL).
-- Types and sizes are those CorreoDAO declares; a parameter sent without a value records NULL.

CREATE TABLE DatosContacto (
    Nombre VARCHAR(100) NULL,
    Email VARCHAR(150) NULL,
    Asunto VARCHAR(50) NULL,
    PaginaOrigen VARCHAR(30) NULL,
    Comentarios TEXT NULL,
    acepta VARCHAR(2) NULL
)
GO

CREATE PROCEDURE storedproceduredInsertaDatos
    @Nombre VARCHAR(100) = NULL,
    @Email VARCHAR(150) = NULL,
    @Asunto VARCHAR(50) = NULL,
    @PaginaOrigen VARCHAR(30) = NULL,
    @Comentarios TEXT = NULL,
    @acepta VARCHAR(2) = NULL
AS
    INSERT INTO DatosContacto (Nombre, Email, Asunto, PaginaOrigen, Comentarios, acepta)
    VALUES (@Nombre, @Email, @Asunto, @PaginaOrigen, @Comentarios, @acepta)
GO

CREATE TABLE DatosComunidadMedica (
    Nombre VARCHAR(100) NULL,
    ApellidoP VARCHAR(100) NULL,
    ApellidoM VARCHAR(100) NULL,
    Especialidad VARCHAR(100) NULL,
    CedProf VARCHAR(50) NULL,
    CedEspc VARCHAR(50) NULL,
    CedSubEspc VARCHAR(50) NULL,
    TpoDomicilio VARCHAR(50) NULL,
    Domicilio VARCHAR(150) NULL,
    Colonia VARCHAR(100) NULL,
    CP VARCHAR(10) NULL,
    Ciudad VARCHAR(100) NULL,
    Estado VARCHAR(100) NULL,
    pais VARCHAR(100) NULL,
    telefono VARCHAR(50) NULL,
    fax VARCHAR(50) NULL,
    email VARCHAR(150) NULL,
    informacion VARCHAR(1) NULL
)
GO

CREATE PROCEDURE SP_InsertaDatosCM
    @Nombre VARCHAR(100) = NULL,
    @ApellidoP VARCHAR(100) = NULL,
    @ApellidoM VARCHAR(100) = NULL,
    @Especialidad VARCHAR(100) = NULL,
    @CedProf VARCHAR(50) = NULL,
    @CedEspc VARCHAR(50) = NULL,
    @CedSubEspc VARCHAR(50) = NULL,
    @TpoDomicilio VARCHAR(50) = NULL,
    @Domicilio VARCHAR(150) = NULL,
    @Colonia VARCHAR(100) = NULL,
    @CP VARCHAR(10) = NULL,
    @Ciudad VARCHAR(100) = NULL,
    @Estado VARCHAR(100) = NULL,
    @pais VARCHAR(100) = NULL,
    @telefono VARCHAR(50) = NULL,
    @fax VARCHAR(50) = NULL,
    @email VARCHAR(150) = NULL,
    @informacion VARCHAR(1) = NULL
AS
    INSERT INTO DatosComunidadMedica (Nombre, ApellidoP, ApellidoM, Especialidad, CedProf, CedEspc, CedSubEspc, TpoDomicilio,
        Domicilio, Colonia, CP, Ciudad, Estado, pais, telefono, fax, email, informacion)
    VALUES (@Nombre, @ApellidoP, @ApellidoM, @Especialidad, @CedProf, @CedEspc, @CedSubEspc, @TpoDomicilio,
        @Domicilio, @Colonia, @CP, @Ciudad, @Estado, @pais, @telefono, @fax, @email, @informacion)
GO

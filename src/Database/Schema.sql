-- Tables the library reads and writes but does not create itself (SQL Server dialect).

-- Template fields: general (with their layout), extended and numeric.
CREATE TABLE DOC_GRL01 (
    Id_Dato01 int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Cve_Doc int NOT NULL,
    Tipo_Sec nchar(1) NULL,
    Nombre nvarchar(100) NOT NULL,
    Dato_Gen nvarchar(250) NULL,
    F_Obs nchar(1) NULL,
    Idx_Tab int NULL,
    Multiple nchar(1) NULL,
    Tipo_Campo nvarchar(50) NULL,
    Coord_X int NULL,
    Coord_Y int NULL,
    Longitud int NULL,
    Ancho int NULL,
    Letra nvarchar(10) NULL,
    Obligatorio bit NULL,
    Solo_Lectura bit NULL,
    Oculto bit NULL,
    Valor_Def nvarchar(250) NULL,
    Id_Ayuda int NULL,
    Tabla_Ayuda int NULL,
    Campo_Ayuda nvarchar(100) NULL,
    Campo_Llave bit NULL,
    Campo_Base int NULL,
    Es_Email bit NULL,
    Pagina int NULL,
    Documentacion nvarchar(max) NULL
);

CREATE TABLE DOC_CVE02 (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TemplateId int NOT NULL,
    SectionType nchar(1) NULL,
    FieldName nvarchar(100) NOT NULL,
    Description nvarchar(250) NULL,
    TabIndex int NULL
);

CREATE TABLE DOC_NUM03 (
    Id_Num int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Cve_Doc int NOT NULL,
    Tipo_Sec nchar(1) NULL,
    Nombre nvarchar(100) NOT NULL,
    Dato_Num nvarchar(250) NULL,
    Idx_Tab int NULL
);

-- Books: templates, book records, helps and the relation of each saved document. Each book's
-- header and detail tables are created by CLS_Book.CreateNormalBookTables.
CREATE TABLE TEMPLATES (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Description nvarchar(250) NULL,
    Version nvarchar(50) NULL,
    TemplateType int NOT NULL,
    LastPassword nvarchar(50) NULL
);

CREATE TABLE CONF_BLOQ (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL,
    Description nvarchar(250) NULL,
    TemplateId int NOT NULL,
    HeaderTableName nvarchar(100) NULL,
    DetailTableName nvarchar(100) NULL,
    Status int NOT NULL,
    LastUser nvarchar(50) NULL,
    InitialFolio int NULL,
    ActualFolio int NULL,
    IsInternalBook bit NULL,
    IsWorkSpace bit NULL,
    IsForModule bit NULL,
    ModuleName nvarchar(100) NULL,
    MandatoryProcess nvarchar(250) NULL,
    MandatoryParameters nvarchar(max) NULL
);

CREATE TABLE TAB_EST (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Description nvarchar(250) NULL,
    Code nvarchar(250) NULL,
    TableName nvarchar(100) NULL,
    Field1 nvarchar(100) NULL,
    Field2 nvarchar(100) NULL,
    Field3 nvarchar(100) NULL,
    Field4 nvarchar(100) NULL,
    Header1 nvarchar(100) NULL,
    Header2 nvarchar(100) NULL,
    Header3 nvarchar(100) NULL,
    Header4 nvarchar(100) NULL,
    Status int NOT NULL
);

CREATE TABLE IDRELACIONAL (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    cve_libro int NOT NULL,
    nu_doc_enc int NOT NULL,
    cve_doc int NULL
);

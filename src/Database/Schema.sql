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

-- Estuder: activity log (ST: sent as statistics; SCC: taken by the change control).
CREATE TABLE Bitacora (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CreationDate datetime NOT NULL,
    UserId int NULL,
    UsrNameBita nvarchar(50) NULL,
    LogType int NOT NULL,
    Message nvarchar(max) NULL,
    StationName nvarchar(100) NULL,
    ModuBita nvarchar(100) NULL,
    FormBita nvarchar(100) NULL,
    ElmtBita nvarchar(50) NULL,
    Version nvarchar(50) NULL,
    ST bit NOT NULL DEFAULT 0,
    SCC bit NOT NULL DEFAULT 0
);

-- Estuder: client configuration; SendingStatistics is held while an upload runs.
CREATE TABLE CONFIG99 (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserName nvarchar(50) NOT NULL DEFAULT '',
    Image varbinary(max) NULL,
    ImageName nvarchar(260) NULL,
    LogoFileData varbinary(max) NULL,
    LogoFileName nvarchar(260) NULL,
    SendStatistics bit NOT NULL DEFAULT 0,
    SendingStatistics bit NOT NULL DEFAULT 0,
    TrainingProjectId int NULL,
    OptionTypeId int NULL
);

-- Estuder: menu option types.
CREATE TABLE EXEC02 (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    OptionType nvarchar(10) NOT NULL,
    Description nvarchar(100) NULL
);

-- Corporate statistics log (Sent: taken by the statistics service).
CREATE TABLE BitacoraEstadisticas (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CreationDate datetime NOT NULL,
    LogType int NOT NULL,
    Message nvarchar(max) NULL,
    StationName nvarchar(100) NULL,
    ModuBita nvarchar(100) NULL,
    FormBita nvarchar(100) NULL,
    ElmtBita nvarchar(50) NULL,
    Version nvarchar(50) NULL,
    UsrNameBita nvarchar(50) NULL,
    ProjectId int NULL,
    License nvarchar(100) NULL,
    Sent bit NOT NULL DEFAULT 0
);

-- ABCP: users and their group memberships.
CREATE TABLE Users (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Initials nvarchar(10) NOT NULL,
    Login nvarchar(50) NOT NULL,
    Name nvarchar(100) NULL,
    Email nvarchar(100) NULL,
    Password nvarchar(100) NULL,
    Code nvarchar(20) NULL,
    Days nvarchar(100) NULL,
    ChiefId int NULL,
    Level int NULL,
    PositionId int NULL,
    InitialDay int NULL,
    FinalDay int NULL,
    InitialHour datetime NULL,
    FinalHour datetime NULL,
    UseMail bit NULL
);

CREATE TABLE RelGroupUser (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserId int NOT NULL,
    GroupId int NOT NULL,
    CreateUser int NULL,
    CreateDate datetime NULL,
    Status int NOT NULL
);

-- Satellites (add-on modules) registered in the system; without a date given, one expires when registered.
CREATE TABLE Satellite (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ProgramCode nvarchar(50) NOT NULL,
    Version nvarchar(50) NULL,
    ExpirationDate datetime NOT NULL DEFAULT (GETDATE()),
    VerificationDate datetime NULL,
    SerialKey nvarchar(100) NULL,
    LicenseEnabled bit NOT NULL DEFAULT (1)
);

-- Version record of the installed product.
CREATE TABLE ProductInfo (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    EstuderVersion nvarchar(50) NULL
);

-- Corporate database: projects (server, user and password of each database stored encrypted), users and groups.
CREATE TABLE t_Project (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientId int NULL,
    IdSerial int NULL,
    LicenseObjectId int NULL,
    LicenseSerial nvarchar(100) NULL,
    ProjectKey nvarchar(50) NULL,
    ConfigurationName nvarchar(100) NULL,
    Comment nvarchar(250) NULL,
    CreationDate datetime NULL,
    Exe_Version nvarchar(50) NULL,
    PasswordServer nvarchar(250) NULL,
    PasswordUser nvarchar(250) NULL,
    PasswordPassword nvarchar(250) NULL,
    PasswordDatabase nvarchar(100) NULL,
    EstuderServer nvarchar(250) NULL,
    EstuderUser nvarchar(250) NULL,
    EstuderPassword nvarchar(250) NULL,
    EstuderDatabase nvarchar(100) NULL,
    EbookServer nvarchar(250) NULL,
    EbookUser nvarchar(250) NULL,
    EbookPassword nvarchar(250) NULL,
    EbookDatabase nvarchar(100) NULL,
    LibraryCategory nvarchar(100) NULL,
    LibraryName nvarchar(100) NULL,
    LibraryPrice decimal(18,2) NULL
);

CREATE TABLE T_USER (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Login nvarchar(50) NOT NULL,
    Iniciales nvarchar(10) NULL,
    GroupCode nvarchar(20) NULL
);

CREATE TABLE T_GROUP (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code nvarchar(20) NOT NULL,
    Name nvarchar(100) NULL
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
    FilterId int NOT NULL DEFAULT 0,
    Status int NOT NULL
);

CREATE TABLE IDRELACIONAL (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    cve_libro int NOT NULL,
    nu_doc_enc int NOT NULL,
    cve_doc int NULL
);

-- eBook: files attached to records (ProgramSec: kind of record, IdSec: its key) and to single fields.
CREATE TABLE FileAttach (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ProgramSec nvarchar(50) NOT NULL,
    IdSec int NOT NULL,
    FileName nvarchar(260) NULL,
    ContentType nvarchar(50) NULL,
    FileSize bigint NOT NULL DEFAULT 0,
    FileData varbinary(max) NULL
);

CREATE TABLE FileFieldAttachment (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    BookId int NOT NULL,
    SectionType nvarchar(1) NOT NULL,
    RowId int NOT NULL,
    FieldName nvarchar(100) NOT NULL,
    FileName nvarchar(260) NOT NULL,
    ContentType nvarchar(50) NOT NULL,
    FileSize int NOT NULL,
    FileData varbinary(max) NOT NULL,
    UserInitials nvarchar(10) NOT NULL,
    UploadDate datetime NOT NULL
);

-- eBook: stored data of report queries.
CREATE TABLE Ef_TempCrystal (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FileData varbinary(max) NULL
);

-- eBook: notes on a field of a record, and a record's note.
CREATE TABLE NOTAS_CAMPO (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Cve_Bloq int NOT NULL,
    Num_Doc int NOT NULL,
    Campo nvarchar(100) NULL,
    Tipo_Sec nchar(1) NULL,
    Renglon int NULL,
    Nota nvarchar(max) NULL
);

CREATE TABLE NOTAS (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TabName nvarchar(100) NOT NULL,
    Num_Doc int NOT NULL,
    Nota nvarchar(max) NULL
);

-- eBook: session variables and the saved state of report workspaces.
CREATE TABLE SESSVARS_HDR (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Create_Date datetime NOT NULL,
    Create_User nvarchar(10) NULL,
    Session_Status int NOT NULL
);

CREATE TABLE SESSVARS_DET (
    Session_Id int NOT NULL,
    Var_Name nvarchar(100) NOT NULL,
    Var_Value nvarchar(max) NULL,
    PRIMARY KEY (Session_Id, Var_Name)
);

CREATE TABLE SessWorkSpace (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    WsReport_Id int NOT NULL,
    User_Ini nvarchar(10) NULL,
    Chain nvarchar(max) NULL,
    SqlStatement nvarchar(max) NULL,
    Actual_Prompts nvarchar(max) NULL,
    Filter_Selection nvarchar(max) NULL,
    Aditional_Info1 nvarchar(max) NULL,
    Aditional_Info2 nvarchar(max) NULL,
    Aditional_Info3 nvarchar(max) NULL
);

-- eBook: import settings of a book's virtual file (one row per column) and of its virtual transfer.
CREATE TABLE FILE_VIRTUAL_CNF (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    bookCode int NOT NULL,
    templateCode int NOT NULL,
    BookName nvarchar(100) NULL,
    WorkSheetName nvarchar(100) NULL,
    lastImportDate datetime NULL,
    lastFileImported nvarchar(260) NULL,
    IncludeColumn nvarchar(10) NULL,
    KeyColumn nvarchar(10) NULL,
    ColumnName nvarchar(100) NULL,
    ColumnType nvarchar(50) NULL,
    ColumnCode int NOT NULL,
    OriginalName nvarchar(100) NULL
);

CREATE TABLE CONF_TRANSFVIRTUAL (
    UId int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UseFile int NOT NULL DEFAULT 0,
    UCve_bloq int NOT NULL,
    UServidor nvarchar(100) NULL,
    UUsuario nvarchar(100) NULL,
    UPassword nvarchar(100) NULL,
    UDatabase nvarchar(100) NULL,
    UTableSchema nvarchar(100) NULL,
    UTable nvarchar(100) NULL,
    UKeyCol nvarchar(250) NULL,
    UTabEquiv nvarchar(100) NULL,
    UStoredProcedure nvarchar(100) NULL,
    UAvanceAct int NULL,
    FileName nvarchar(260) NULL,
    WorkSheet nvarchar(100) NULL,
    Protocolo nvarchar(20) NULL,
    Puerto int NULL,
    Service_Name nvarchar(100) NULL,
    ProveedorBD int NULL
);

-- Accounting module: general configuration (one record).
CREATE TABLE eConfigGral (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CtaBajaAldevia nvarchar(50) NULL
);

-- eBook: books installed by each add-on (satellite) assembly, with the code and documentation it declared.
CREATE TABLE AppExtAssemblyBookConfig (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    AssemblyName nvarchar(250) NOT NULL,
    BookId int NOT NULL,
    IdentificationCode nvarchar(100) NULL,
    BookDocumentation nvarchar(max) NULL
);

-- eBook: transaction log.
CREATE TABLE eBookBitacora (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CreationDate datetime NOT NULL,
    UserName nvarchar(50) NULL,
    BookId int NULL,
    Message nvarchar(max) NULL
);

-- Estuder: menu items (ProgramCode: the program or satellite an item belongs to).
CREATE TABLE MENU (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ParentId int NOT NULL DEFAULT 0,
    Code nvarchar(100) NULL,
    ProgramCode nvarchar(250) NULL,
    IsActive bit NOT NULL DEFAULT 1
);

-- Estuder: options of the menu items (ItemType: EXEC02; LongDescription: the object the option opens).
CREATE TABLE MENU_FILE (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    MenuId int NOT NULL,
    ItemType int NOT NULL,
    ShortDescription nvarchar(250) NULL,
    LongDescription nvarchar(max) NULL,
    Parameters nvarchar(max) NULL,
    FileFullPath nvarchar(260) NULL
);

-- Estuder: ribbon layout (ItemType 0 page, 1 group, 2 item; MenuOptionId: the menu item an item opens).
CREATE TABLE RibbonConfiguration (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ParentId int NOT NULL DEFAULT 0,
    [Order] int NOT NULL DEFAULT 0,
    ItemType int NOT NULL,
    Descripcion nvarchar(250) NOT NULL,
    ProgramCode nvarchar(250) NULL,
    MenuOptionId int NOT NULL DEFAULT 0
);

-- Estuder: task lists, their steps (in ItemOrder), and their execution log.
CREATE TABLE TASKLIST_HDR (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code nvarchar(50) NOT NULL,
    Name nvarchar(250) NOT NULL,
    Description nvarchar(max) NULL,
    CurrentStep int NOT NULL DEFAULT 0,
    IsSilenceMode bit NOT NULL DEFAULT 0,
    CreationUser nvarchar(10) NULL
);

CREATE TABLE TASKLIST_DET (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TaskListId int NOT NULL,
    ItemOrder int NOT NULL,
    ItemId int NOT NULL DEFAULT 0,
    ItemTypeId int NOT NULL DEFAULT 0,
    ItemDescription nvarchar(250) NULL,
    ItemParam nvarchar(max) NULL,
    InputVariables nvarchar(max) NULL,
    OutputVariables nvarchar(max) NULL,
    NextItemSucc int NOT NULL DEFAULT 0,
    NextItemFail int NOT NULL DEFAULT 0,
    ExecutionStatus int NOT NULL DEFAULT 0,
    LastExecution datetime NULL
);

CREATE TABLE TASKLIST_LOG (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TaskList_id int NOT NULL,
    TaskList_Name nvarchar(250) NULL,
    Item_Id int NOT NULL,
    Item_Desc nvarchar(250) NULL,
    Item_Order int NOT NULL,
    Event_Type int NOT NULL,
    Event_Date datetime NOT NULL,
    Event_User nvarchar(10) NULL,
    Event_Desc nvarchar(max) NULL,
    Event_Result int NOT NULL
);

-- Estuder: catalogue of the session variables of each module (Var_Mode: how the module uses it), offered to the task list steps.
CREATE TABLE SESS_VARS_CAT (
    Var_Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Module_Name nvarchar(100) NOT NULL,
    Var_Mode nvarchar(10) NOT NULL,
    Var_Name nvarchar(100) NOT NULL,
    Var_Desc nvarchar(250) NULL,
    Var_Type nvarchar(50) NULL,
    Create_Date datetime NOT NULL
);

-- eBook: reports (Tablero: workspace book; Tipo: CLS_ReportInfo.eReportType; Estatus A/E), their
-- questions, and views.
CREATE TABLE CONF_REPORTES (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Nombre nvarchar(100) NOT NULL,
    Descripcion nvarchar(250) NULL,
    SentenciaSql nvarchar(max) NULL,
    Tipo int NOT NULL,
    Tablero int NOT NULL DEFAULT 0,
    Estatus nchar(1) NOT NULL
);

CREATE TABLE ReportQuestions (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ReportId int NOT NULL,
    FilterName nvarchar(100) NULL,
    FilterPrompt nvarchar(250) NULL,
    CompareOperator nvarchar(20) NULL,
    FieldType nvarchar(50) NULL,
    HelpId int NOT NULL DEFAULT 0
);

CREATE TABLE VIEWS (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Description nvarchar(250) NULL,
    BookId int NOT NULL DEFAULT 0,
    ParentTemplate int NOT NULL DEFAULT 0
);

-- eBook: sub-sets and their process lists.
CREATE TABLE SUBSET (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code nvarchar(100) NOT NULL,
    Title nvarchar(250) NULL,
    SourceType int NOT NULL,
    SourceId int NOT NULL,
    SourceDetail bit NOT NULL DEFAULT 0,
    SourceTypeDetail int NOT NULL DEFAULT 0,
    SourceIdDetail int NOT NULL DEFAULT 0,
    FilterId int NOT NULL DEFAULT 0,
    EmailTemplate int NOT NULL DEFAULT 0,
    AllowEdit bit NULL,
    AllowNew bit NULL,
    DisplayEmailButton bit NULL,
    DisplayExcelButton bit NULL,
    DisplayPreviewButton bit NULL
);

CREATE TABLE SUBSET_PROCESS (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SubsetId int NOT NULL,
    ProcessId int NOT NULL
);

-- Dashboards (ForRep20 M/P, Estatus A/E) and their columns; CONSTXBL18 is their help list. Each
-- dashboard's operation list is the table its NomRep20 names.
CREATE TABLE EFCONF20 (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Nombre20 nvarchar(100) NULL,
    Prompt20 nvarchar(250) NULL,
    NomRep20 nvarchar(100) NULL,
    Menu20 int NULL,
    ForRep20 nchar(1) NULL,
    Estatus nchar(1) NULL,
    Cvebloq20 int NULL,
    Procedure20 nvarchar(100) NULL,
    BloqDet20 int NULL,
    VistaDet20 int NULL,
    ColNumDoc20 nvarchar(100) NULL,
    RutaXls20 nvarchar(260) NULL,
    XlsFormateado20 nvarchar(260) NULL,
    AttachFormateado20 bit NULL,
    crystalReports nvarchar(260) NULL,
    maximoDetalleCaroneERP bit NULL,
    idReportCaroneERP int NULL,
    AllowZeros bit NULL
);

CREATE TABLE CONF_NIVEL (
    IdTablero int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Tablero int NOT NULL,
    Columna nvarchar(100) NOT NULL,
    Tipo nvarchar(50) NULL,
    Col_Descri nvarchar(250) NULL,
    Ocultar bit NULL,
    Orden int NULL,
    ShowPercentage bit NULL,
    Estatus nchar(1) NULL
);

CREATE VIEW CONSTXBL18 AS SELECT Id, Nombre20, Prompt20, ForRep20, Menu20 FROM EFCONF20 WHERE (Estatus IS NULL OR Estatus <> 'E');

-- CRM: the list books with their master book and fields, and the companies, contacts,
-- activities and business lines the base reports read.
CREATE TABLE CRM_LISTCATALOG (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ListId int NOT NULL,
    MasterBookId int NOT NULL
);

CREATE TABLE CRM_LISTMASTERFIELDS (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ListId int NOT NULL,
    [key] nvarchar(100) NOT NULL,
    langvalue nvarchar(100) NULL
);

CREATE TABLE CRM_GIROS (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Clave nvarchar(20) NOT NULL,
    Descripcion nvarchar(250) NULL
);

CREATE TABLE CRM_EMPRESAS (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Nombre nvarchar(250) NOT NULL,
    Giro nvarchar(20) NULL,
    Iniciales nvarchar(10) NULL
);

CREATE TABLE CRM_CONTACTOS (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdEmpresa int NOT NULL,
    Nombre nvarchar(250) NOT NULL,
    Puesto nvarchar(100) NULL,
    Telefono nvarchar(50) NULL,
    Email nvarchar(250) NULL
);

CREATE TABLE CRM_ACTIVIDADES (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdEmpresa int NOT NULL,
    IdContacto int NULL,
    Iniciales nvarchar(10) NOT NULL,
    Descripcion nvarchar(max) NULL,
    Fecha datetime NULL,
    Terminada bit NOT NULL DEFAULT 0
);

-- ABCP: systems and their permissions (numbered within each system).
CREATE TABLE Systems (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code nvarchar(50) NOT NULL,
    Description nvarchar(250) NULL
);

CREATE TABLE Permissions (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SystemId int NOT NULL,
    PermissionIndex int NOT NULL,
    Description nvarchar(250) NULL,
    DefaultValue bit NOT NULL DEFAULT 0
);

-- Grants of the user administration, filled by the host: a permission's value for one user, position
-- (Puesto) or group; the other two columns stay NULL.
CREATE TABLE PermissionGrants (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SystemId int NOT NULL,
    PermissionIndex int NOT NULL,
    UserId int NULL,
    Puesto int NULL,
    GroupId int NULL,
    Value bit NOT NULL
);

-- Process buttons of the programs (the integrator configurations' among them).
CREATE TABLE Buttons (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ProgramName nvarchar(100) NOT NULL,
    ProgramSectionName nvarchar(100) NULL,
    IdConfiguracion int NULL,
    Code nvarchar(50) NULL,
    Prompt nvarchar(250) NULL
);

-- Header/detail imports and their field relations (HFR, DFR, SRC).
CREATE TABLE HEADERDETAIL_IMPORT (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    HeaderBook int NOT NULL,
    DetailBook int NOT NULL,
    ImportBook int NOT NULL,
    Deleted bit NOT NULL DEFAULT 0
);

CREATE TABLE HEADERDETAIL_IMPORT_FIELDCONFIG (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ConfigId int NOT NULL,
    ConfigType nvarchar(3) NOT NULL,
    SourceField nvarchar(100) NULL,
    TargetField nvarchar(100) NULL
);

-- Journal-policy configurations (a negative Id marks one deleted) and their linked fields.
CREATE TABLE PolicyConfig (
    Id int NOT NULL PRIMARY KEY,
    Code nvarchar(50) NOT NULL,
    Libro nvarchar(250) NULL,
    Descripcion nvarchar(250) NULL
);

CREATE TABLE PolicyFieldConfig (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ConfigurationId int NOT NULL,
    Campo nvarchar(100) NOT NULL,
    IsGroup bit NOT NULL DEFAULT 0,
    IsCharge bit NOT NULL DEFAULT 0,
    IsCredit bit NOT NULL DEFAULT 0,
    IsIdCaptura bit NOT NULL DEFAULT 0
);

-- Folio series: the next folio each gives.
CREATE TABLE Matriculas (
    Serie nvarchar(50) NOT NULL PRIMARY KEY,
    Descripcion nvarchar(250) NULL,
    NextFol int NOT NULL
);

CREATE TABLE EnvironmentVariables (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Variable nvarchar(50) NOT NULL,
    Value nvarchar(max) NULL
);

CREATE TABLE AlertasConfig (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Description nvarchar(250) NULL,
    SECTION_ID nvarchar(50) NULL,
    MesProceso int NULL,
    AnioProceso int NULL
);
-- Default books: integration screens and their tabs; the production and statistics a hotel
-- records per client (code CtaCliente of the client book).
CREATE TABLE IntegradorConfig (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Clave nvarchar(100) NOT NULL,
    Nombre nvarchar(250) NULL,
    Descripcion nvarchar(250) NULL,
    BookId int NOT NULL,
    ScheduleId int NULL,
    UsarAgenda bit NULL
);

CREATE TABLE IntegradorPestanas (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdConfiguracion int NOT NULL,
    BookId int NOT NULL,
    OrderIndex int NULL,
    PageName nvarchar(100) NULL,
    PageDescription nvarchar(250) NULL,
    RelationFieldName nvarchar(100) NULL,
    RelationType int NULL
);

CREATE TABLE ClientStatistics (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    HotelId int NOT NULL,
    CtaCliente nvarchar(100) NOT NULL,
    StatCode nvarchar(50) NOT NULL,
    StatDate datetime NOT NULL,
    Amount decimal(18, 4) NOT NULL
);

-- A general field's parent field and the column of its help filtered by the parent's value.
ALTER TABLE DOC_GRL01 ADD Campo_Padre nvarchar(100) NULL;
ALTER TABLE DOC_GRL01 ADD Campo_Filtro nvarchar(100) NULL;
-- eBook: what the library copier carries along with menus and reports: OLAP cubes (built on a
-- report), signature cycles (with their returns and batches reports), database procedures (their
-- parameters are program parameters) and e-mail templates (sent by sub-sets).
CREATE TABLE OLAPCube (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Name nvarchar(250) NOT NULL,
    ReportSourceId int NOT NULL DEFAULT 0
);

CREATE TABLE CicloDeFirmas (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Clave nvarchar(50) NOT NULL,
    ReporteDevolucion int NOT NULL DEFAULT 0,
    ReporteLotes int NOT NULL DEFAULT 0
);

CREATE TABLE ProceduresDb (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code nvarchar(50) NOT NULL,
    Name nvarchar(250) NULL
);

CREATE TABLE EmailTemplate (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Name nvarchar(250) NOT NULL
);

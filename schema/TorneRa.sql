-- TorneRa's local Access file (Jet SQL through OleDb): the tables and columns the programs' queries use.
-- Run statement by statement on a new file (the program reaches it through OleDb); statements end with ';' at the end of a line.
-- The local file has the same tables as the server's it copies, without their foreign keys.
-- Audit columns (Ultima_Modificacion_Usuario, Ultima_Modificacion_Fecha) go with the setting AuditColumnsPresent.

-- Counters (Generic.Databases.Sequences); the counter of row 0 is the last Id_Secuencia given out.
CREATE TABLE Secuencias (
    Id_Secuencia INTEGER NOT NULL PRIMARY KEY,
    Descripcion_Secuencia VARCHAR(100) NOT NULL UNIQUE,
    Cuenta_Actual INTEGER NOT NULL
);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (0, 'Secuencias', 100);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (100, 'WorkFlowComprobar', 0);

-- Members called by id (Generic.Databases.StoredMembersManager) and their parameters.
CREATE TABLE TIPOS_LLAMADAS_DINAMICAS_PARAMETROS_CODIGO_FUENTE (
    Id_Tipo_Parametro INTEGER NOT NULL PRIMARY KEY,
    Descripcion VARCHAR(100)
);
CREATE TABLE LLAMADAS_DINAMICAS_CODIGO_FUENTE (
    Id_Miembro INTEGER NOT NULL PRIMARY KEY,
    Ensamblado VARCHAR(255) NOT NULL,
    Clase VARCHAR(255) NOT NULL,
    Miembro VARCHAR(255) NOT NULL
);
CREATE TABLE LLAMADAS_DINAMICAS_PARAMETROS_CODIGO_FUENTE (
    Id_Metodo INTEGER NOT NULL,
    Id_Parametro INTEGER NOT NULL,
    Orden INTEGER NOT NULL,
    Id_Tipo_Parametro INTEGER,
    Valores VARCHAR(255),
    CONSTRAINT PK_LLAMADAS_DINAMICAS_PARAMETROS_CODIGO_FUENTE PRIMARY KEY (Id_Metodo, Id_Parametro)
);

-- Workflow (Generic.WorkFlow): processes, transitions between them, graphs of transitions.
CREATE TABLE WORKFLOW_Procesos (
    Id_Proceso INTEGER NOT NULL PRIMARY KEY,
    Nombre_Proceso VARCHAR(100) NOT NULL
);
CREATE TABLE WORKFLOW_Transiciones (
    Id_Transicion INTEGER NOT NULL PRIMARY KEY,
    Id_Proceso_Origen INTEGER NOT NULL,
    Id_Proceso_Destino INTEGER NOT NULL
);
CREATE TABLE WORKFLOW_Grafos (
    Id_Grafo INTEGER NOT NULL PRIMARY KEY,
    Nombre_Grafo VARCHAR(100) NOT NULL
);
CREATE TABLE WORKFLOW_Grafos_Transiciones (
    Id_Grafo INTEGER NOT NULL,
    Id_Transicion INTEGER NOT NULL,
    CONSTRAINT PK_WORKFLOW_Grafos_Transiciones PRIMARY KEY (Id_Grafo, Id_Transicion)
);
-- Conditions of a transition and actions of a process (Id_Tipo_Accion 1 In, 2 Out, 3 Rollback): stored members.
CREATE TABLE WORKFLOW_Condiciones (
    Id_Transicion INTEGER NOT NULL,
    Id_Metodo INTEGER NOT NULL,
    CONSTRAINT PK_WORKFLOW_Condiciones PRIMARY KEY (Id_Transicion, Id_Metodo)
);
CREATE TABLE WORKFLOW_Acciones (
    Id_Proceso INTEGER NOT NULL,
    Id_Metodo INTEGER NOT NULL,
    Id_Tipo_Accion INTEGER NOT NULL,
    Orden INTEGER NOT NULL,
    CONSTRAINT PK_WORKFLOW_Acciones PRIMARY KEY (Id_Proceso, Id_Metodo, Id_Tipo_Accion)
);
CREATE TABLE WORKFLOW_Valores_Parametros_Condiciones (
    Id_Transicion INTEGER NOT NULL,
    Id_Metodo INTEGER NOT NULL,
    Id_Parametro INTEGER NOT NULL,
    Valor VARCHAR(255),
    CONSTRAINT PK_WORKFLOW_Valores_Parametros_Condiciones PRIMARY KEY (Id_Transicion, Id_Metodo, Id_Parametro)
);
CREATE TABLE WORKFLOW_Valores_Parametros_Acciones (
    Id_Proceso INTEGER NOT NULL,
    Id_Metodo INTEGER NOT NULL,
    Id_Parametro INTEGER NOT NULL,
    Valor VARCHAR(255),
    CONSTRAINT PK_WORKFLOW_Valores_Parametros_Acciones PRIMARY KEY (Id_Proceso, Id_Metodo, Id_Parametro)
);
-- The stays of objects in processes: open while Fecha_Final is null; Procesar 0 keeps the engine off it.
CREATE TABLE WORKFLOW_Procesos_Objetos (
    Id_Objeto INTEGER NOT NULL,
    Id_Proceso INTEGER NOT NULL,
    Fecha_Inicial DATETIME NOT NULL,
    Fecha_Final DATETIME,
    Procesar SMALLINT NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- The queue of objects the engine's thread checks, in Id_Orden_Proceso order.
CREATE TABLE WORKFLOW_Objetos_A_Comprobar (
    Id_Orden_Proceso INTEGER NOT NULL PRIMARY KEY,
    Id_Objeto INTEGER NOT NULL,
    Id_Grafo INTEGER NOT NULL
);
-- Undo paths: transitions in Orden order whose processes' Rollback actions are run.
CREATE TABLE WORKFLOW_Caminos_Deshacer (
    Id_Camino INTEGER NOT NULL PRIMARY KEY,
    Descripcion VARCHAR(100)
);
CREATE TABLE WORKFLOW_Transiciones_Caminos_Deshacer (
    Id_Camino INTEGER NOT NULL,
    Id_Transicion INTEGER NOT NULL,
    Orden INTEGER NOT NULL,
    CONSTRAINT PK_WORKFLOW_Transiciones_Caminos_Deshacer PRIMARY KEY (Id_Camino, Orden)
);

-- Entities (SolteVan.ComponentesDeServidor.Entidad): persons and organisms, their NIF history, banks,
-- bank offices and accounts; counters 3 (entities) and Cuentas (bank accounts).
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (3, 'EntidadesExpedientes', 0);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (60, 'Cuentas', 0);
CREATE TABLE DATOS_ENTIDADES_Entidades (
    Id_Entidad INTEGER NOT NULL PRIMARY KEY,
    Id_Tipo_Entidad INTEGER NOT NULL,
    NIF VARCHAR(20),
    Observaciones VARCHAR(255),
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    Id_Propietario INTEGER,
    Id_Entidad_Colegial INTEGER
);
CREATE TABLE DATOS_ENTIDADES_Personas (
    Id_Entidad INTEGER NOT NULL PRIMARY KEY,
    Nombre VARCHAR(100),
    Apellido1 VARCHAR(100),
    Apellido2 VARCHAR(100),
    Fecha_Nacimiento DATETIME,
    Sexo VARCHAR(1),
    EsEmpleado BIT,
    EsArquitecto BIT,
    EsEncargante BIT,
    Id_Tipo_Persona INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE DATOS_ENTIDADES_Organismos (
    Id_Entidad INTEGER NOT NULL PRIMARY KEY,
    Nombre VARCHAR(200),
    Id_Tipo_Organismo INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- The college (entity 1, TiposEntidadesCertificadorasReconocidas.TORTAFEN): the owner's residence and delegation that
-- the first start gives her (ARQ_Colegiados.Id_Ultima_Residencia); the entities' counter starts after it.
INSERT INTO DATOS_ENTIDADES_Organismos (Id_Entidad, Nombre, Id_Tipo_Organismo) VALUES (1, 'Sede colegial', 4);
CREATE TABLE HISTO_NIF (
    Id_Entidad INTEGER NOT NULL,
    NIF VARCHAR(20),
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME,
    Fecha_Cambio DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE DATOS_ENTIDADES_Bancos (
    Id_Entidad_Banco INTEGER NOT NULL PRIMARY KEY,
    Numero_Entidad VARCHAR(4)
);
CREATE TABLE DATOS_ENTIDADES_Bancos_Oficinas (
    Id_Entidad_Oficina INTEGER NOT NULL PRIMARY KEY,
    Id_Entidad_Banco INTEGER NOT NULL,
    Numero_Oficina VARCHAR(4)
);
CREATE TABLE DATOS_ENTIDADES_Cuentas_Bancarias (
    Id_Cuenta INTEGER NOT NULL PRIMARY KEY,
    Id_Entidad_Oficina INTEGER NOT NULL,
    Numero_Dc VARCHAR(2),
    Numero_Cuenta VARCHAR(20),
    Cuenta_Completa VARCHAR(30),
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE DATOS_ENTIDADES_Entidades_Cuentas_Bancarias (
    Id_Entidad INTEGER NOT NULL,
    Id_Cuenta INTEGER NOT NULL,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    CONSTRAINT PK_DATOS_ENTIDADES_Entidades_Cuentas_Bancarias PRIMARY KEY (Id_Entidad, Id_Cuenta)
);
-- Settings by name (SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo): TorneRa's start reads them here.
CREATE TABLE Preferencias (
    Atributo VARCHAR(100) NOT NULL PRIMARY KEY,
    Valor VARCHAR(255)
);
-- How many recent case files the start panel's Últimos documentos lists (the value TorneRa's version updates set).
INSERT INTO Preferencias (Atributo, Valor) VALUES ('NumeroExpedientesRecientes', '5');
-- Predefined texts (SolteVan.ComponentesDeServidor.TextosPredefinidos), counter 5; written by position.
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (5, 'TextosPredefinidos', 0);
CREATE TABLE Textos_Predefinidos (
    Id_Texto INTEGER NOT NULL PRIMARY KEY,
    Descripcion VARCHAR(100),
    Texto MEMO,
    Id_Formato INTEGER,
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50)
);
CREATE TABLE Textos_Tipos_Textos (
    Id_Texto INTEGER NOT NULL,
    Id_Tipo_Texto INTEGER NOT NULL,
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50),
    CONSTRAINT PK_Textos_Tipos_Textos PRIMARY KEY (Id_Texto, Id_Tipo_Texto)
);
-- The log of synchronisations with the server (SolteVan.ComponentesDeServidor.LogSincronizacion).
CREATE TABLE LogSincronizacion (
    Id_Entidad INTEGER,
    Descripcion VARCHAR(255),
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Datos DOUBLE
);
-- Type tables with their names per language (closed once Fecha_Final is set), and the date each table
-- was last changed, which the caches compare (SolteVan.ComponentesDeServidor.CacheBDServidor).
CREATE TABLE Tipos_Ultimas_Modificaciones (
    Id_Nombre_Tabla VARCHAR(100) NOT NULL PRIMARY KEY,
    Ultima_Modificacion DATETIME NOT NULL
);
CREATE TABLE TIPOS_Mail (
    Id_Tipo_Mail INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE TIPOS_Mail_Idiomas (
    Id_Tipo_Mail INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_Mail_Idiomas PRIMARY KEY (Id_Tipo_Mail, Id_Idioma)
);
-- The kinds of mail the code names (SolteVan.ComponentesDeServidor.Constantes.TiposMail): Alta de encargante's mail types.
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (1, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (2, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (3, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (4, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (5, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (6, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (7, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (8, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (9, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (10, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (11, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (12, '2000-01-01');
INSERT INTO TIPOS_Mail (Id_Tipo_Mail, Fecha_Inicial) VALUES (13, '2000-01-01');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (1, 1, 'Tortafen');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (1, 2, 'Tortafen');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (2, 1, 'Novedades web Tortafen');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (2, 2, 'Novidades web Tortafen');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (3, 1, 'Visados Tortafen');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (3, 2, 'Visados Tortafen');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (4, 1, 'Concursos');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (4, 2, 'Concursos');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (5, 1, 'Estudio');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (5, 2, 'Estudo');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (6, 1, 'Particular');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (6, 2, 'Particular');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (7, 1, 'Sociedad');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (7, 2, 'Sociedade');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (8, 1, 'Trabajador');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (8, 2, 'Traballador');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (9, 1, 'Aviso');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (9, 2, 'Aviso');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (10, 1, 'Trabajo');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (10, 2, 'Traballo');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (11, 1, 'Profesionales');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (11, 2, 'Profesionais');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (12, 1, 'Trabajo profesional');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (12, 2, 'Traballo profesional');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (13, 1, 'General profesional');
INSERT INTO TIPOS_Mail_Idiomas (Id_Tipo_Mail, Id_Idioma, Nombre) VALUES (13, 2, 'Xeral profesional');
-- The searches users keep (SolteVan.ComponentesDeServidor.FiltrosPredefinidosServidor), counter 1.
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (1, 'FiltrosPredefinidos', 0);
CREATE TABLE Filtros_Predefinidos (
    Id_Entidad_A_Buscar INTEGER NOT NULL,
    Id_Filtro INTEGER NOT NULL PRIMARY KEY,
    Id_Usuario VARCHAR(50),
    Descripcion_Filtro VARCHAR(255),
    Consulta MEMO,
    Consulta_Vista_Usuario MEMO,
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50)
);

-- Entities' addresses (with their georeferences), phones and mails, the firms and bodies they belong to or
-- work with, their owners, professionals and clients (encargantes), and the type tables with their names per
-- language that SolteVan.ComponentesDeServidor's queries read (Entidad, Entidades, Consultas).
CREATE TABLE arq_autorizados (
    id_entidad INTEGER,
    id_colegiado INTEGER,
    esPropietario BIT,
    Fecha_Ultima_Sincronizacion DATETIME,
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Fecha_Ultima_Sincronizacion_Servidor DATETIME,
    Firma_Instalacion VARCHAR(255)
);
-- 014 FormArqAutorizados: the local expedientes and documents with the dates of their last update
-- from the server, and the local users; arq_autorizados' columns in the order the screen shows them.
CREATE TABLE Expedientes (
    Id_Expediente INTEGER NOT NULL PRIMARY KEY,
    Expediente_Codigo_Estudio VARCHAR(50),
    Expediente_Codigo VARCHAR(50),
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Documentos (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Fecha_Entrada DATETIME,
    Fecha_Visado DATETIME,
    EnvioCompleto INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- 032 FormDocumentacionFisica: the kinds of documentation each document type's groups hold, kept on the client.
CREATE TABLE TIPOS_Documentos_Grupos_Documentales (
    Id_Tipo_Documento INTEGER NOT NULL,
    Id_Grupo_Documental INTEGER NOT NULL
);
CREATE TABLE TIPOS_Documentacion_Idiomas (
    Id_Documentacion INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255)
);
-- 032 FormDocumentacionCopiaAutenticada: the kinds, processing steps and states of authenticated copies, kept on the client.
CREATE TABLE Tipos_Copia_Autenticada (
    Id_Tipo INTEGER NOT NULL PRIMARY KEY,
    Nombre VARCHAR(50)
);
CREATE TABLE Tipos_Copia_Autenticada_Tramitaciones (
    Id_Tipo_Tramitacion INTEGER NOT NULL PRIMARY KEY,
    Nombre VARCHAR(50)
);
CREATE TABLE Tipos_Copia_Autenticada_Estados (
    Id_Estado_Copia INTEGER NOT NULL PRIMARY KEY,
    Nombre VARCHAR(50)
);
-- 032 FormEstructuraDocumentalCompararVersiones: the names of the documents' branches, kept on the client.
CREATE TABLE TIPOS_TP_RAMAS_IDIOMAS (
    Id_Tipo_Rama INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100)
);
-- One row a case file and a document: a synchronisation's insert of one that is there fails as a broken unique key, which 037 lets pass.
CREATE TABLE Actualizaciones_Expedientes (
    Id_Expediente INTEGER NOT NULL PRIMARY KEY,
    Fecha_Ultima_Actualizacion DATETIME
);
CREATE TABLE Actualizaciones_Documentos (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Fecha_Ultima_Actualizacion DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
CREATE TABLE Usuarios (
    Id_Nombre_Usuario VARCHAR(50) NOT NULL PRIMARY KEY,
    Contrasena VARCHAR(255),
    Id_Entidad INTEGER,
    activado BIT,
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50)
);
CREATE TABLE ARQ_Colegiados (
    id_entidad INTEGER,
    id_colegiado INTEGER NOT NULL PRIMARY KEY,
    Id_Colegiado_Actual INTEGER,
    Id_Tipo_Colegiado INTEGER,
    Id_Ultima_Residencia INTEGER
);
CREATE TABLE ARQ_Estatus_Colegial (
    Id_Colegiado INTEGER NOT NULL,
    Fecha_Inicial DATETIME NOT NULL,
    Fecha_Final DATETIME,
    Id_Residencia INTEGER,
    Id_Tipo_Cambio INTEGER,
    Id_Estatus_Colegial INTEGER NOT NULL
);
CREATE TABLE ARQ_Estatus_Laboral (
    Id_Colegiado INTEGER NOT NULL,
    Fecha_Inicial DATETIME NOT NULL,
    Fecha_Final DATETIME,
    Id_Estatus_Laboral INTEGER NOT NULL
);
-- The architect's record (012's dbCmdSelectColegiados): his habilitado and payment states and the member's other columns.
CREATE TABLE ARQ_Estatus_Habilitado (
    Id_Colegiado INTEGER NOT NULL,
    Fecha_Inicial DATETIME NOT NULL,
    Fecha_Final DATETIME,
    Id_Estatus_Habilitado INTEGER NOT NULL,
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50)
);
-- The architect's card's "Estado de habilitación" list (026 ABMEstatusHabilitado) names the states of TiposHabilitados.
CREATE TABLE TIPOS_ARQ_Estatus_Habilitado (
    Id_Estatus_Habilitado INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_ARQ_Estatus_Habilitado_Idiomas (
    Id_Estatus_Habilitado INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_ARQ_Estatus_Habilitado_Idiomas PRIMARY KEY (Id_Estatus_Habilitado, Id_Idioma)
);
INSERT INTO TIPOS_ARQ_Estatus_Habilitado (Id_Estatus_Habilitado, Fecha_Inicial) VALUES (1, '2000-01-01');
INSERT INTO TIPOS_ARQ_Estatus_Habilitado (Id_Estatus_Habilitado, Fecha_Inicial) VALUES (2, '2000-01-01');
INSERT INTO TIPOS_ARQ_Estatus_Habilitado_Idiomas (Id_Estatus_Habilitado, Id_Idioma, Nombre) VALUES (1, 1, 'No habilitado');
INSERT INTO TIPOS_ARQ_Estatus_Habilitado_Idiomas (Id_Estatus_Habilitado, Id_Idioma, Nombre) VALUES (2, 1, 'Habilitado');
INSERT INTO TIPOS_ARQ_Estatus_Habilitado_Idiomas (Id_Estatus_Habilitado, Id_Idioma, Nombre) VALUES (1, 2, 'Non habilitado');
INSERT INTO TIPOS_ARQ_Estatus_Habilitado_Idiomas (Id_Estatus_Habilitado, Id_Idioma, Nombre) VALUES (2, 2, 'Habilitado');
CREATE TABLE ARQ_Estatus_Pagos (
    Id_Colegiado INTEGER NOT NULL,
    Fecha_Inicial DATETIME NOT NULL,
    Fecha_Final DATETIME,
    Id_Estatus_Pagos INTEGER NOT NULL
);
ALTER TABLE ARQ_Colegiados ADD NumConsejoSup VARCHAR(50);
ALTER TABLE ARQ_Colegiados ADD Id_Colegio_Origen INTEGER;
ALTER TABLE ARQ_Colegiados ADD Codigo_Origen VARCHAR(50);
ALTER TABLE ARQ_Colegiados ADD Id_Gestion_Cobro INTEGER;
ALTER TABLE ARQ_Colegiados ADD Extranjero BIT;
CREATE TABLE ARQ_Sociedades (
    Id_Colegiado_Sociedad INTEGER
);
-- The search of architects (FiltrosPredefinidosServidor): their first registration, their states' names per language
-- and their web pages.
ALTER TABLE ARQ_Colegiados ADD Fecha_Primera_Alta DATETIME;
CREATE TABLE TIPOS_ARQ_Estatus_Laboral_Idiomas (
    Id_Estatus_Laboral INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_ARQ_Estatus_Laboral_Idiomas PRIMARY KEY (Id_Estatus_Laboral, Id_Idioma)
);
CREATE TABLE TIPOS_ARQ_Estatus_Colegial_Idiomas (
    Id_Estatus_Colegial INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_ARQ_Estatus_Colegial_Idiomas PRIMARY KEY (Id_Estatus_Colegial, Id_Idioma)
);
-- The states the first start gives the owner (TiposEstatusColegial.Alta, TiposEstatusLaboral.Ejerciente), named.
INSERT INTO TIPOS_ARQ_Estatus_Colegial_Idiomas (Id_Estatus_Colegial, Id_Idioma, Nombre) VALUES (1, 1, 'Alta');
INSERT INTO TIPOS_ARQ_Estatus_Laboral_Idiomas (Id_Estatus_Laboral, Id_Idioma, Nombre) VALUES (5, 1, 'Ejerciente');
CREATE TABLE ARQ_Internet (
    Id_Colegiado INTEGER NOT NULL PRIMARY KEY
);
-- What the architect's card and the case file's form read of the architects' and the case files' states (a type table with
-- the caches keep a type while Fecha_Final is empty).
CREATE TABLE Tipos_Arq_Estatus_Laboral (
    Id_Estatus_Laboral INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE Tipos_Arq_Estatus_Colegial (
    Id_Estatus_Colegial INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
-- The states that TiposEstatusLaboral and TiposEstatusColegial name, in force, so the card's lists and the state grids
-- show their names (the type cache keeps a type from its Fecha_Inicial).
INSERT INTO Tipos_Arq_Estatus_Laboral (Id_Estatus_Laboral, Fecha_Inicial) VALUES (1, '2000-01-01');
INSERT INTO Tipos_Arq_Estatus_Laboral (Id_Estatus_Laboral, Fecha_Inicial) VALUES (2, '2000-01-01');
INSERT INTO Tipos_Arq_Estatus_Laboral (Id_Estatus_Laboral, Fecha_Inicial) VALUES (3, '2000-01-01');
INSERT INTO Tipos_Arq_Estatus_Laboral (Id_Estatus_Laboral, Fecha_Inicial) VALUES (4, '2000-01-01');
INSERT INTO Tipos_Arq_Estatus_Laboral (Id_Estatus_Laboral, Fecha_Inicial) VALUES (5, '2000-01-01');
INSERT INTO TIPOS_ARQ_Estatus_Laboral_Idiomas (Id_Estatus_Laboral, Id_Idioma, Nombre) VALUES (1, 1, 'Activo');
INSERT INTO TIPOS_ARQ_Estatus_Laboral_Idiomas (Id_Estatus_Laboral, Id_Idioma, Nombre) VALUES (2, 1, 'Jubilado');
INSERT INTO TIPOS_ARQ_Estatus_Laboral_Idiomas (Id_Estatus_Laboral, Id_Idioma, Nombre) VALUES (3, 1, 'Fallecido');
INSERT INTO TIPOS_ARQ_Estatus_Laboral_Idiomas (Id_Estatus_Laboral, Id_Idioma, Nombre) VALUES (4, 1, 'Activo no ejerciente');
INSERT INTO TIPOS_ARQ_Estatus_Laboral_Idiomas (Id_Estatus_Laboral, Id_Idioma, Nombre) VALUES (1, 2, 'Activo');
INSERT INTO TIPOS_ARQ_Estatus_Laboral_Idiomas (Id_Estatus_Laboral, Id_Idioma, Nombre) VALUES (2, 2, 'Xubilado');
INSERT INTO TIPOS_ARQ_Estatus_Laboral_Idiomas (Id_Estatus_Laboral, Id_Idioma, Nombre) VALUES (3, 2, 'Falecido');
INSERT INTO TIPOS_ARQ_Estatus_Laboral_Idiomas (Id_Estatus_Laboral, Id_Idioma, Nombre) VALUES (4, 2, 'Activo non exercente');
INSERT INTO TIPOS_ARQ_Estatus_Laboral_Idiomas (Id_Estatus_Laboral, Id_Idioma, Nombre) VALUES (5, 2, 'Exercente');
INSERT INTO Tipos_Arq_Estatus_Colegial (Id_Estatus_Colegial, Fecha_Inicial) VALUES (1, '2000-01-01');
INSERT INTO Tipos_Arq_Estatus_Colegial (Id_Estatus_Colegial, Fecha_Inicial) VALUES (2, '2000-01-01');
INSERT INTO Tipos_Arq_Estatus_Colegial (Id_Estatus_Colegial, Fecha_Inicial) VALUES (3, '2000-01-01');
INSERT INTO Tipos_Arq_Estatus_Colegial (Id_Estatus_Colegial, Fecha_Inicial) VALUES (4, '2000-01-01');
INSERT INTO TIPOS_ARQ_Estatus_Colegial_Idiomas (Id_Estatus_Colegial, Id_Idioma, Nombre) VALUES (2, 1, 'Baja');
INSERT INTO TIPOS_ARQ_Estatus_Colegial_Idiomas (Id_Estatus_Colegial, Id_Idioma, Nombre) VALUES (3, 1, 'Cambio de residencia');
INSERT INTO TIPOS_ARQ_Estatus_Colegial_Idiomas (Id_Estatus_Colegial, Id_Idioma, Nombre) VALUES (4, 1, 'Alta especial');
INSERT INTO TIPOS_ARQ_Estatus_Colegial_Idiomas (Id_Estatus_Colegial, Id_Idioma, Nombre) VALUES (1, 2, 'Alta');
INSERT INTO TIPOS_ARQ_Estatus_Colegial_Idiomas (Id_Estatus_Colegial, Id_Idioma, Nombre) VALUES (2, 2, 'Baixa');
INSERT INTO TIPOS_ARQ_Estatus_Colegial_Idiomas (Id_Estatus_Colegial, Id_Idioma, Nombre) VALUES (3, 2, 'Cambio de residencia');
INSERT INTO TIPOS_ARQ_Estatus_Colegial_Idiomas (Id_Estatus_Colegial, Id_Idioma, Nombre) VALUES (4, 2, 'Alta especial');
CREATE TABLE TIPOS_Expedientes_Clases_Encargo (
    Id_Clase_Encargo INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Expedientes_Clases_Encargo_Idiomas (
    Id_Clase_Encargo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_Expedientes_Clases_Encargo_Idiomas PRIMARY KEY (Id_Clase_Encargo, Id_Idioma)
);
CREATE TABLE Tipos_Arq_Colegiados_Idiomas (
    Id_Tipo_Colegiado INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_Tipos_Arq_Colegiados_Idiomas PRIMARY KEY (Id_Tipo_Colegiado, Id_Idioma)
);
CREATE TABLE TIPOS_Expedientes_Trabajos (
    Id_Trabajo INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Expedientes_Trabajos_Idiomas (
    Id_Trabajo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_Expedientes_Trabajos_Idiomas PRIMARY KEY (Id_Trabajo, Id_Idioma)
);
CREATE TABLE Tipos_Gestion_Cobro (
    Id_Gestion_Cobro INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE Tipos_Gestion_Cobro_Idiomas (
    Id_Gestion_Cobro INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_Tipos_Gestion_Cobro_Idiomas PRIMARY KEY (Id_Gestion_Cobro, Id_Idioma)
);
-- The members box (Alta de colegiado) requires a collection management and preselects 1.
INSERT INTO Tipos_Gestion_Cobro (Id_Gestion_Cobro, Fecha_Inicial) VALUES (1, '2000-01-01');
INSERT INTO Tipos_Gestion_Cobro_Idiomas (Id_Gestion_Cobro, Id_Idioma, Nombre) VALUES (1, 1, 'Colegio');
CREATE TABLE TIPOS_Expedientes_Tarifas (
    Id_Tarifa INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Expedientes_Tarifas_Idiomas (
    Id_Tarifa INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_Expedientes_Tarifas_Idiomas PRIMARY KEY (Id_Tarifa, Id_Idioma)
);
-- The local read of a case file gives it tariff 10 (Consultas.dbCmdSelectExpedientes): its form's tariff list holds it,
-- so that a reopened case file saves again.
INSERT INTO TIPOS_Expedientes_Tarifas (Id_Tarifa, Fecha_Inicial) VALUES (10, '2000-01-01');
INSERT INTO TIPOS_Expedientes_Tarifas_Idiomas (Id_Tarifa, Id_Idioma, Nombre) VALUES (10, 1, 'General');
CREATE TABLE TIPOS_Expedientes_Atributos (
    Id_Atributo INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
-- A case file's attributes are read with their description and value (Expediente.GetExpediente).
ALTER TABLE TIPOS_Expedientes_Atributos ADD Descripcion VARCHAR(255);
CREATE TABLE TIPOS_Expedientes_Atributos_Idiomas (
    Id_Atributo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_Expedientes_Atributos_Idiomas PRIMARY KEY (Id_Atributo, Id_Idioma)
);
CREATE TABLE TIPOS_ARQ_Bajas_Estatus_Colegial (
    Id_Tipo_Cambio INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_ARQ_Bajas_Estatus_Colegial_Idiomas (
    Id_Tipo_Cambio INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_ARQ_Bajas_Estatus_Colegial_Idiomas PRIMARY KEY (Id_Tipo_Cambio, Id_Idioma)
);
CREATE TABLE TIPOS_ARQ_Estatus_Pagos (
    Id_Estatus_Pagos INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_ARQ_Estatus_Pagos_Idiomas (
    Id_Estatus_Pagos INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_ARQ_Estatus_Pagos_Idiomas PRIMARY KEY (Id_Estatus_Pagos, Id_Idioma)
);
CREATE TABLE tipos_encargantes (
    id_tipo INTEGER NOT NULL PRIMARY KEY,
    nivel1 INTEGER,
    nivel2 INTEGER
);
CREATE TABLE tipos_encargantes_idiomas (
    id_tipo INTEGER NOT NULL,
    id_idioma INTEGER NOT NULL,
    nombre VARCHAR(100),
    CONSTRAINT PK_tipos_encargantes_idiomas PRIMARY KEY (id_tipo, id_idioma)
);
CREATE TABLE TIPOS_Expedientes_Estatus (
    Id_Estatus INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Expedientes_Estatus_Idiomas (
    Id_Estatus INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_Expedientes_Estatus_Idiomas PRIMARY KEY (Id_Estatus, Id_Idioma)
);
CREATE TABLE Configuracion_Servidor (
    Valor VARCHAR(255),
    id_clave INTEGER NOT NULL PRIMARY KEY
);
-- The counter of the addresses given on this machine (Constantes.Secuencias.Domicilios).
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (9, 'Domicilios', 0);
-- The counters of the phones and mails given on this machine (Constantes.Secuencias.Telefonos, Mails).
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (7, 'Telefonos', 0);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (8, 'Mails', 0);
CREATE TABLE DATOS_Domicilios (
    id_domicilio INTEGER NOT NULL PRIMARY KEY,
    id_localidad INTEGER,
    calle VARCHAR(255),
    numero VARCHAR(255),
    piso VARCHAR(255),
    id_municipio INTEGER,
    codigo_postal VARCHAR(255),
    Alias VARCHAR(255)
);
CREATE TABLE Datos_Domicilios_Georeferencias (
    Georeferencia VARCHAR(255),
    id_domicilio INTEGER,
    Fecha_Final DATETIME,
    longitud DOUBLE,
    latitud DOUBLE
);
CREATE TABLE DATOS_ENTIDADES_Ayuntamientos (
    id_entidad_ayuntamiento INTEGER,
    id_area INTEGER
);
CREATE TABLE DATOS_ENTIDADES_Colaboradoras (
    Id_Entidad_Colaboradora INTEGER,
    Id_Entidad INTEGER,
    Fecha_Inicio DATETIME,
    Fecha_Fin DATETIME,
    Confirmada BIT
);
CREATE TABLE datos_entidades_colegios (
    codigo_colegio VARCHAR(255),
    id_entidad_colegio INTEGER
);
CREATE TABLE datos_entidades_colegios_delegaciones (
    codigo_delegacion VARCHAR(255),
    id_entidad_delegacion INTEGER NOT NULL PRIMARY KEY
);
CREATE TABLE datos_entidades_delegadas (
    id_entidad INTEGER,
    id_entidad_padre INTEGER
);
CREATE TABLE datos_entidades_mail (
    id_mail INTEGER NOT NULL PRIMARY KEY,
    mail VARCHAR(255)
);
CREATE TABLE DATOS_ENTIDADES_ObraOficial (
    Id_Entidad INTEGER,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME,
    ultima_modificacion_fecha DATETIME,
    ultima_modificacion_usuario VARCHAR(255)
);
CREATE TABLE DATOS_ENTIDADES_Operaciones_Canales_Economicos (
    Fecha_Final DATETIME,
    Id_Entidad INTEGER,
    Id_cuenta INTEGER
);
CREATE TABLE datos_entidades_telefonos (
    id_telefono INTEGER NOT NULL PRIMARY KEY,
    telefono VARCHAR(255)
);
CREATE TABLE Documentos_Encargantes (
    Id_Encargante INTEGER
);
CREATE TABLE Encargantes (
    ultima_modificacion_usuario VARCHAR(255),
    ultima_modificacion_fecha DATETIME,
    id_encargante INTEGER NOT NULL PRIMARY KEY,
    id_tipo INTEGER
);
CREATE TABLE encargantes_representantes (
    id_representante INTEGER,
    Id_expediente INTEGER,
    Id_documento INTEGER
);
CREATE TABLE Entidades_Propietarios (
    id_entidad INTEGER,
    id_entidad_propietario INTEGER,
    id_entidad_actual INTEGER,
    fecha_inicial DATETIME,
    ultima_modificacion_fecha DATETIME,
    ultima_modificacion_usuario VARCHAR(255),
    fecha_final DATETIME,
    accion VARCHAR(255),
    contexto VARCHAR(255),
    fecha_consolidacion DATETIME
);
CREATE TABLE Profesionales (
    id_profesional INTEGER NOT NULL PRIMARY KEY,
    id_tipo_profesional INTEGER,
    id_colegiado INTEGER,
    ultima_modificacion_fecha DATETIME,
    ultima_modificacion_usuario VARCHAR(255)
);
CREATE TABLE Tipos_Areas_Geograficas (
    Id_Area INTEGER NOT NULL PRIMARY KEY,
    Id_Padre_Area INTEGER,
    Id_Ambito_Area INTEGER
);
CREATE TABLE TIPOS_Areas_Geograficas_Idiomas (
    Nombre VARCHAR(255),
    Id_Area INTEGER,
    id_idioma INTEGER
);
-- The places an address is given in (FormDirecciones: country, region, province, municipality, by Id_Ambito_Area 1-4, and
-- the town 50000 that every address gets, ID_LOCALIDAD_PREDEFINIDA): Spain, Galicia, its provinces and their capitals.
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (100, NULL, 1);
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (71, 100, 2);
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (15, 71, 3);
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (27, 71, 3);
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (32, 71, 3);
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (36, 71, 3);
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (15030, 15, 4);
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (27028, 27, 4);
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (32054, 32, 4);
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (36038, 36, 4);
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (36057, 36, 4);
INSERT INTO Tipos_Areas_Geograficas (Id_Area, Id_Padre_Area, Id_Ambito_Area) VALUES (50000, NULL, 5);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('España', 100, 1);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Galicia', 71, 1);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('A Coruña', 15, 1);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Lugo', 27, 1);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Ourense', 32, 1);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Pontevedra', 36, 1);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('A Coruña', 15030, 1);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Lugo', 27028, 1);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Ourense', 32054, 1);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Pontevedra', 36038, 1);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Vigo', 36057, 1);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Sin especificar', 50000, 1);
-- The places in Galician (language 2), in which the structure screen reads a case file's addresses (DameDatosExpediente).
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('España', 100, 2);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Galicia', 71, 2);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('A Coruña', 15, 2);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Lugo', 27, 2);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Ourense', 32, 2);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Pontevedra', 36, 2);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('A Coruña', 15030, 2);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Lugo', 27028, 2);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Ourense', 32054, 2);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Pontevedra', 36038, 2);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Vigo', 36057, 2);
INSERT INTO TIPOS_Areas_Geograficas_Idiomas (Nombre, Id_Area, id_idioma) VALUES ('Sen especificar', 50000, 2);
CREATE TABLE tipos_arq_colegiados (
    Id_Tipo_Colegiado INTEGER NOT NULL PRIMARY KEY
);
ALTER TABLE tipos_arq_colegiados ADD Fecha_Inicial DATETIME;
ALTER TABLE tipos_arq_colegiados ADD Fecha_Final DATETIME;
-- The kinds of member that TiposColegiados names (the card's "Tipo de colegiado"; its Sociedades item opens by it).
INSERT INTO tipos_arq_colegiados (Id_Tipo_Colegiado, Fecha_Inicial) VALUES (1, '2000-01-01');
INSERT INTO tipos_arq_colegiados (Id_Tipo_Colegiado, Fecha_Inicial) VALUES (2, '2000-01-01');
INSERT INTO tipos_arq_colegiados (Id_Tipo_Colegiado, Fecha_Inicial) VALUES (3, '2000-01-01');
INSERT INTO tipos_arq_colegiados (Id_Tipo_Colegiado, Fecha_Inicial) VALUES (4, '2000-01-01');
INSERT INTO Tipos_Arq_Colegiados_Idiomas (Id_Tipo_Colegiado, Id_Idioma, Nombre) VALUES (1, 1, 'Arquitecto');
INSERT INTO Tipos_Arq_Colegiados_Idiomas (Id_Tipo_Colegiado, Id_Idioma, Nombre) VALUES (2, 1, 'Sociedad');
INSERT INTO Tipos_Arq_Colegiados_Idiomas (Id_Tipo_Colegiado, Id_Idioma, Nombre) VALUES (3, 1, 'Sociedad profesional');
INSERT INTO Tipos_Arq_Colegiados_Idiomas (Id_Tipo_Colegiado, Id_Idioma, Nombre) VALUES (4, 1, 'Sociedad multidisciplinar');
INSERT INTO Tipos_Arq_Colegiados_Idiomas (Id_Tipo_Colegiado, Id_Idioma, Nombre) VALUES (1, 2, 'Arquitecto');
INSERT INTO Tipos_Arq_Colegiados_Idiomas (Id_Tipo_Colegiado, Id_Idioma, Nombre) VALUES (2, 2, 'Sociedade');
INSERT INTO Tipos_Arq_Colegiados_Idiomas (Id_Tipo_Colegiado, Id_Idioma, Nombre) VALUES (3, 2, 'Sociedade profesional');
INSERT INTO Tipos_Arq_Colegiados_Idiomas (Id_Tipo_Colegiado, Id_Idioma, Nombre) VALUES (4, 2, 'Sociedade multidisciplinar');
CREATE TABLE Tipos_Autorizacion_Municipal (
    Id_Tipo_Autorizacion_Municipal INTEGER NOT NULL PRIMARY KEY
);
CREATE TABLE Tipos_Autorizacion_Municipal_Idiomas (
    Nombre VARCHAR(255),
    Id_Tipo_Autorizacion_Municipal INTEGER,
    id_idioma INTEGER
);
-- The document form lists the municipal permits in force (CacheBDCliente.DameTablaEnIdioma).
ALTER TABLE Tipos_Autorizacion_Municipal ADD Fecha_Inicial DATETIME;
ALTER TABLE Tipos_Autorizacion_Municipal ADD Fecha_Final DATETIME;
CREATE TABLE Tipos_Documentos_Funciones_Colegiados (
    id_Funcion INTEGER NOT NULL PRIMARY KEY,
    Descripcion VARCHAR(255),
    Codigo VARCHAR(255),
    DescripicionLarga VARCHAR(255),
    Exclusivo_Arquitecto VARCHAR(255),
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Documentos_Funciones_Colegiados_Idiomas (
    Id_Idioma INTEGER,
    Nombre VARCHAR(255),
    Nombre_Corto VARCHAR(255),
    id_Funcion INTEGER
);
-- The architect's functions in a document (037's NuevasFuncionesDeColegiado): the members box offers those with default_arquitecto = 1.
ALTER TABLE Tipos_Documentos_Funciones_Colegiados ADD default_arquitecto BIT;
INSERT INTO Tipos_Documentos_Funciones_Colegiados (id_Funcion, Descripcion, Codigo, Exclusivo_Arquitecto, Fecha_Inicial, default_arquitecto) VALUES (30, 'Proyectista', 'PRO', '0', '2000-01-01', 1);
INSERT INTO Tipos_Documentos_Funciones_Colegiados (id_Funcion, Descripcion, Codigo, Exclusivo_Arquitecto, Fecha_Inicial, default_arquitecto) VALUES (31, 'Director de obra', 'DO', '0', '2000-01-01', 1);
INSERT INTO TIPOS_Documentos_Funciones_Colegiados_Idiomas (Id_Idioma, Nombre, Nombre_Corto, id_Funcion) VALUES (1, 'Proyectista', 'PRO', 30);
INSERT INTO TIPOS_Documentos_Funciones_Colegiados_Idiomas (Id_Idioma, Nombre, Nombre_Corto, id_Funcion) VALUES (1, 'Director de obra', 'DO', 31);
CREATE TABLE TIPOS_Documentos_Titulos (
    Id_Tipo_Documento_Titulo INTEGER NOT NULL PRIMARY KEY,
    Url_Tramite_Web VARCHAR(255),
    Solo_Modificados BIT,
    fecha_final DATETIME
);
-- The document's form reads the titles in force (from Fecha_Inicial).
ALTER TABLE TIPOS_Documentos_Titulos ADD Fecha_Inicial DATETIME;
CREATE TABLE TIPOS_Documentos_Titulos_Idiomas (
    Nombre VARCHAR(255),
    Id_Tipo_Documento_Titulo INTEGER,
    id_idioma INTEGER
);
CREATE TABLE TIPOS_Domicilios (
    Id_Tipo_Domicilio INTEGER NOT NULL PRIMARY KEY
);
CREATE TABLE TIPOS_Domicilios_Idiomas (
    Nombre VARCHAR(255),
    Id_Tipo_Domicilio INTEGER,
    id_idioma INTEGER
);
-- The types of professional (a professional's subtype: 032/023 FormAltaProfesional), with the flags of
-- the red prive and bitacora previa documents' types, and their grouping for the studio (AgrupadoresTipos).
CREATE TABLE TIPOS_Profesionales (
    Id_Tipo_Profesional INTEGER NOT NULL PRIMARY KEY,
    Red_Prive BIT,
    Bitacora_Previa BIT,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
-- The search of other technicians names each one's professional type.
ALTER TABLE TIPOS_Profesionales ADD Descripcion VARCHAR(255);
CREATE TABLE TIPOS_Profesionales_Idiomas (
    Nombre VARCHAR(255),
    Id_Tipo_Profesional INTEGER,
    id_idioma INTEGER
);
CREATE TABLE TIPOS_Profesionales_Agrupados (
    Id_Tipo_Profesional INTEGER,
    Id_Agrupador_De_tipos INTEGER
);
CREATE TABLE TIPOS_Organismos (
    descripcion VARCHAR(255),
    Id_Tipo_Organismo INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Organismos_Idiomas (
    Id_Tipo_Organismo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255),
    CONSTRAINT PK_TIPOS_Organismos_Idiomas PRIMARY KEY (Id_Tipo_Organismo, Id_Idioma)
);
-- The organisms' types (Constantes.TiposOrganismos) a new organism is given.
INSERT INTO TIPOS_Organismos (descripcion, Id_Tipo_Organismo, Fecha_Inicial) VALUES ('Sociedades limitadas', 2, '2000-01-01');
INSERT INTO TIPOS_Organismos (descripcion, Id_Tipo_Organismo, Fecha_Inicial) VALUES ('Comunidades de vecinos', 3, '2000-01-01');
INSERT INTO TIPOS_Organismos (descripcion, Id_Tipo_Organismo, Fecha_Inicial) VALUES ('Instituciones', 4, '2000-01-01');
INSERT INTO TIPOS_Organismos_Idiomas (Id_Tipo_Organismo, Id_Idioma, Nombre) VALUES (2, 1, 'Sociedad limitada');
INSERT INTO TIPOS_Organismos_Idiomas (Id_Tipo_Organismo, Id_Idioma, Nombre) VALUES (3, 1, 'Comunidad de vecinos');
INSERT INTO TIPOS_Organismos_Idiomas (Id_Tipo_Organismo, Id_Idioma, Nombre) VALUES (4, 1, 'Institución');
-- The kinds of files a document's structure holds, by extension, and the states of its files, with their names
-- (032 FormEstructuraDocumental).
CREATE TABLE TIPOS_Archivos (
    Id_Tipo_Archivo INTEGER NOT NULL PRIMARY KEY,
    Extension VARCHAR(10),
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Archivos_Idiomas (
    Id_Tipo_Archivo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255),
    CONSTRAINT PK_TIPOS_Archivos_Idiomas PRIMARY KEY (Id_Tipo_Archivo, Id_Idioma)
);
INSERT INTO TIPOS_Archivos (Id_Tipo_Archivo, Extension, Fecha_Inicial) VALUES (1, 'pdf', '2000-01-01');
INSERT INTO TIPOS_Archivos_Idiomas (Id_Tipo_Archivo, Id_Idioma, Nombre) VALUES (1, 1, 'PDF');
CREATE TABLE TIPOS_Grupos_Documentales_Documentacion_Funciones (
    Id_Grupo_Documental INTEGER NOT NULL,
    Id_Documentacion INTEGER NOT NULL,
    Id_Funcion INTEGER NOT NULL,
    Firma BIT
);
CREATE TABLE TIPOS_Grupos_Documentales_Documentacion_Idiomas (
    Id_Grupo_Documental INTEGER NOT NULL,
    Id_Documentacion INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255)
);
CREATE TABLE TIPOS_Estatus_Informatico (
    Id_Estado_Informatico INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Estatus_Informatico_Idiomas (
    Id_Estado_Informatico INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255),
    CONSTRAINT PK_TIPOS_Estatus_Informatico_Idiomas PRIMARY KEY (Id_Estado_Informatico, Id_Idioma)
);
CREATE TABLE TIPOS_Estatus_Verificado_Archivo (
    Id_Estatus_Verificado INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Estatus_Verificado_Archivo_Idiomas (
    Id_Estatus_Verificado INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255),
    CONSTRAINT PK_TIPOS_Estatus_Verificado_Archivo_Idiomas PRIMARY KEY (Id_Estatus_Verificado, Id_Idioma)
);
CREATE TABLE TIPOS_Entrada_Archivos (
    Id_Entrada_Archivo INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Entrada_Archivos_Idiomas (
    Id_Entrada_Archivo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255),
    CONSTRAINT PK_TIPOS_Entrada_Archivos_Idiomas PRIMARY KEY (Id_Entrada_Archivo, Id_Idioma)
);
CREATE TABLE TIPOS_Telefonos (
    id_tipo_telefono INTEGER NOT NULL PRIMARY KEY
);
CREATE TABLE tipos_telefonos_idiomas (
    nombre VARCHAR(255),
    id_tipo_telefono INTEGER,
    id_idioma INTEGER
);
-- The cache reads type tables open at the date (Alta de encargante's phone types).
ALTER TABLE TIPOS_Telefonos ADD Fecha_Inicial DATETIME;
ALTER TABLE TIPOS_Telefonos ADD Fecha_Final DATETIME;
-- The kinds of phone the code names (SolteVan.ComponentesDeServidor.Constantes.TiposTelefonos).
INSERT INTO TIPOS_Telefonos (id_tipo_telefono, Fecha_Inicial) VALUES (1, '2000-01-01');
INSERT INTO TIPOS_Telefonos (id_tipo_telefono, Fecha_Inicial) VALUES (2, '2000-01-01');
INSERT INTO TIPOS_Telefonos (id_tipo_telefono, Fecha_Inicial) VALUES (3, '2000-01-01');
INSERT INTO TIPOS_Telefonos (id_tipo_telefono, Fecha_Inicial) VALUES (4, '2000-01-01');
INSERT INTO TIPOS_Telefonos (id_tipo_telefono, Fecha_Inicial) VALUES (5, '2000-01-01');
INSERT INTO TIPOS_Telefonos (id_tipo_telefono, Fecha_Inicial) VALUES (6, '2000-01-01');
INSERT INTO TIPOS_Telefonos (id_tipo_telefono, Fecha_Inicial) VALUES (7, '2000-01-01');
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Particular fijo', 1, 1);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Particular fixo', 1, 2);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Particular móvil', 2, 1);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Particular móbil', 2, 2);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Estudio fijo', 3, 1);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Estudio fixo', 3, 2);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Estudio móvil', 4, 1);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Estudio móbil', 4, 2);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Fax estudio', 5, 1);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Fax estudio', 5, 2);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Contacto', 6, 1);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Contacto', 6, 2);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Fax', 7, 1);
INSERT INTO tipos_telefonos_idiomas (nombre, id_tipo_telefono, id_idioma) VALUES ('Fax', 7, 2);
CREATE TABLE Tipos_Trabajos_Usos (
    Id_Tipo_Trabajo_Uso INTEGER NOT NULL PRIMARY KEY,
    fecha_inicio_Aplicacion DATETIME,
    fecha_fin_aplicacion DATETIME
);
CREATE TABLE Tipos_Trabajos_Usos_Idiomas (
    ID INTEGER,
    Id_Tipo_Trabajo_Uso INTEGER,
    nombre VARCHAR(255),
    fu VARCHAR(255),
    orden INTEGER,
    Visible VARCHAR(255),
    Id_Idioma INTEGER
);
CREATE TABLE tipos_webce_acciones (
    Id_Accion INTEGER NOT NULL PRIMARY KEY,
    Nombre VARCHAR(255),
    mostrar_en_acciones_pendientes BIT
);
CREATE TABLE Tipos_Wizard_Documentos_Grupos_Tematicos (
    Id_Tipo_Grupo_Tematico INTEGER,
    Id_Tipo_Autorizacion_Municipal INTEGER,
    visado BIT,
    rexistro BIT,
    visado_obrigatorio BIT,
    rexistro_obrigatorio BIT,
    id_tipo_documento_titulo INTEGER,
    Id_Tipo_Fase INTEGER,
    orden INTEGER,
    Funciones_Permitidas VARCHAR(255),
    Id_Metodo_Calculo INTEGER
);
CREATE TABLE Tipos_Wizard_Fases (
    Id_Tipo_Fase INTEGER NOT NULL PRIMARY KEY,
    orden INTEGER
);
CREATE TABLE Tipos_Wizard_Fases_Idiomas (
    Nombre VARCHAR(255),
    Id_Tipo_Fase INTEGER,
    id_idioma INTEGER
);
-- The document form lists the phases in force (CacheBDCliente.DameTablaEnIdioma).
ALTER TABLE Tipos_Wizard_Fases ADD Fecha_Inicial DATETIME;
ALTER TABLE Tipos_Wizard_Fases ADD Fecha_Final DATETIME;
CREATE TABLE Tipos_Wizard_Grupos_Raiz_Idiomas (
    Id_Tipo_Grupo_Raiz INTEGER,
    Nombre VARCHAR(255),
    id_idioma INTEGER
);
CREATE TABLE Tipos_Wizard_Grupos_Raiz_Tematicos (
    Id_Tipo_Grupo_Raiz INTEGER,
    Id_Tipo_Grupo_Tematico INTEGER,
    Fecha_Final DATETIME,
    Observaciones VARCHAR(255),
    Advertencia VARCHAR(255)
);
CREATE TABLE Tipos_Wizard_Grupos_Tematicos (
    Id_Tipo_Grupo_Tematico INTEGER NOT NULL PRIMARY KEY
);
CREATE TABLE Tipos_Wizard_Grupos_Tematicos_Idiomas (
    Nombre VARCHAR(255),
    Id_Tipo_Grupo_Tematico INTEGER,
    Id_Idioma INTEGER
);
-- The document form lists the groups of works in force (CacheBDCliente.DameTablaEnIdioma).
ALTER TABLE Tipos_Wizard_Grupos_Tematicos ADD Fecha_Inicial DATETIME;
ALTER TABLE Tipos_Wizard_Grupos_Tematicos ADD Fecha_Final DATETIME;
CREATE TABLE Validacion_Usuarios (
    Id INTEGER,
    IdEntidad INTEGER,
    Usuario VARCHAR(255),
    Contrasinal VARCHAR(255),
    Consulta_datos_non_personalizados BIT,
    Consulta_datos_personalizados BIT,
    Consulta_cambio_datos_persoais BIT,
    Forzar_cambio_contrasinal BIT,
    Data_caducidade DATETIME,
    Observacions VARCHAR(255)
);
CREATE TABLE datos_entidades_entidades_mail (
    id_entidad INTEGER,
    ID_MAIL INTEGER,
    id_tipo_mail INTEGER,
    fecha_final DATETIME,
    mandar_aviso BIT,
    fecha_inicial DATETIME
);
CREATE TABLE datos_entidades_entidades_telefonos (
    id_entidad INTEGER,
    ID_TELEFONO INTEGER,
    id_tipo_telefono INTEGER,
    fecha_final DATETIME,
    fecha_inicial DATETIME,
    mandar_aviso BIT
);
CREATE TABLE DATOS_Objetos_Domicilios (
    id_objeto_con_domicilio INTEGER,
    id_domicilio INTEGER,
    Fecha_Final DATETIME,
    mandarfactura BIT,
    Id_Tipo_Domicilio INTEGER,
    Fecha_Inicial DATETIME
);

-- Certificate authorities the certificate checks recognize (ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas).
-- Its rows are those CertificadoTORTAFEN.CreaTablaTiposEntidadesCertificadoras writes: each Descripcion is what the
-- authority's issuer name holds.
CREATE TABLE TIPOS_Entidades_Certificadoras (
    Id_Entidad_Certificadora INTEGER NOT NULL PRIMARY KEY,
    Descripcion VARCHAR(100) NOT NULL,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME,
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50)
);
INSERT INTO TIPOS_Entidades_Certificadoras (Id_Entidad_Certificadora, Descripcion, Fecha_Inicial) VALUES (1, 'COLEXIO ARQUITECTOS GALICIA-CA', '2011-01-01');
INSERT INTO TIPOS_Entidades_Certificadoras (Id_Entidad_Certificadora, Descripcion, Fecha_Inicial) VALUES (2, 'ac dnie 00', '2011-01-01');
INSERT INTO TIPOS_Entidades_Certificadoras (Id_Entidad_Certificadora, Descripcion, Fecha_Inicial) VALUES (3, 'Camerfirma', '2011-01-01');
INSERT INTO TIPOS_Entidades_Certificadoras (Id_Entidad_Certificadora, Descripcion, Fecha_Inicial) VALUES (4, 'FNMT Clase 2 CA', '2011-01-01');
INSERT INTO TIPOS_Entidades_Certificadoras (Id_Entidad_Certificadora, Descripcion, Fecha_Inicial) VALUES (5, 'Firmaprofesional', '2011-01-01');
INSERT INTO TIPOS_Entidades_Certificadoras (Id_Entidad_Certificadora, Descripcion, Fecha_Inicial) VALUES (6, 'Entidad de certificacion generica', '2011-01-01');
INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('TIPOS_Entidades_Certificadoras', '2011-01-01');

-- The members' certificates, copied from the server's by the certificate sync.
CREATE TABLE Certificados (
    Id_Certificado INTEGER NOT NULL PRIMARY KEY,
    Id_Entidad INTEGER NOT NULL,
    NombreContenedor VARCHAR(255),
    Numero_Serie VARCHAR(100),
    Id_Autoridad_Certificacion INTEGER,
    Fecha_Inicio_Validez DATETIME,
    Fecha_Fin_Validez DATETIME,
    Id_Tipo_Uso_Certificado INTEGER,
    Ruta_Certificado VARCHAR(255),
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- Enviar/Recibir: the members of each document (what the synchronisation sends and takes goes by them).
CREATE TABLE Documentos_Colegiados (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Colegiado INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Colegiado)
);
-- A document's members with their share, who collects and whether they sign (037 Documento).
ALTER TABLE Documentos_Colegiados ADD Porcentaje FLOAT;
ALTER TABLE Documentos_Colegiados ADD Id_Gestion_Cobro INTEGER;
ALTER TABLE Documentos_Colegiados ADD Firma INTEGER;
-- The channel a document's member is paid through (037 Documento's members, ConceptosEconomicos.DameCanalPagoColegiadoEnDocumento)
-- and an architect's incompatibilities, whose open ones the document's members' form checks.
ALTER TABLE Documentos_Colegiados ADD Id_Canal INTEGER;
-- The withholding the member's fees carry (037 Documento.InsertarColegiadoDeDocumento, as on the server).
ALTER TABLE Documentos_Colegiados ADD Id_Irpf INTEGER;
-- The member's review text (reseña) that Valores de trabajo sets for new documents' members (037 Documento.InsertarColegiadoDeDocumento)
-- and the economic concepts screen shows and saves.
ALTER TABLE Documentos_Colegiados ADD Resena VARCHAR(255);
CREATE TABLE ARQ_Incompatibilidades (
    Num_Incompatibilidad INTEGER NOT NULL PRIMARY KEY,
    Id_Colegiado INTEGER NOT NULL,
    ID_Tipo_Incompatibilidad INTEGER,
    Descripcion VARCHAR(255),
    Num_Cargo INTEGER,
    Excedencia BIT,
    Observaciones VARCHAR(255),
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
-- The architect's personal discounts, which adding him to a document reads (037, his open ones),
CREATE TABLE ARQ_Descuentos_Personales (
    Id_Colegiado INTEGER NOT NULL,
    Identificador_Descuento INTEGER NOT NULL,
    Porcentaje_Descuento DOUBLE,
    Fecha_Inicial DATETIME NOT NULL,
    Fecha_Final DATETIME,
    PRIMARY KEY (Id_Colegiado, Identificador_Descuento, Fecha_Inicial)
);
-- and his sanctions, whose ones in force refuse him as a document's member.
CREATE TABLE ARQ_Sanciones (
    Num_Sancion INTEGER NOT NULL PRIMARY KEY,
    Id_Colegiado INTEGER NOT NULL,
    Descripcion VARCHAR(255),
    Inhabilita_IXMEVIO BIT,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
-- The case file's form reads the commission document each document came with (as the server's Documentos holds it).
ALTER TABLE Documentos ADD id_doc_encomenda INTEGER;
ALTER TABLE Documentos ADD Titulo VARCHAR(255);
-- Enviar/Recibir: the tables of a case file that the synchronisation sends and takes (their keys and last change).
CREATE TABLE CARPETAS (
    Id_Documento INTEGER,
    Id_Expediente INTEGER NOT NULL,
    Id_Carpeta INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Carpeta)
);
-- The case file's documents are listed with their folder's name (Expediente.GetDocumentosDeExpediente).
ALTER TABLE CARPETAS ADD Descripcion VARCHAR(255);
-- The document form (FormDocumentos, Documento.DameDatosBasicosDocumentoNuevo): a folder's date, a document's remarks and
-- phase, and the formats a document is handled in (ComponentesDeServidor.Constantes.TiposFormatos).
ALTER TABLE CARPETAS ADD Fecha DATETIME;
ALTER TABLE Documentos ADD Observaciones VARCHAR(255);
ALTER TABLE Documentos ADD Id_Tipo_Fase INTEGER;
CREATE TABLE TIPOS_Formatos (
    Id_Formato INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Formatos_Idiomas (
    Id_Formato INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_Formatos_Idiomas PRIMARY KEY (Id_Formato, Id_Idioma)
);
INSERT INTO TIPOS_Formatos (Id_Formato, Fecha_Inicial) VALUES (2, '2000-01-01');
INSERT INTO TIPOS_Formatos_Idiomas (Id_Formato, Id_Idioma, Nombre) VALUES (2, 1, 'Digital');
INSERT INTO TIPOS_Formatos (Id_Formato, Fecha_Inicial) VALUES (9, '2000-01-01');
INSERT INTO TIPOS_Formatos_Idiomas (Id_Formato, Id_Idioma, Nombre) VALUES (9, 1, 'Papel');
-- The works a document is of (ComponentesDeServidor.Constantes.TiposTrabajos) and the folders' names offered.
CREATE TABLE TIPOS_Documentos_Trabajos (
    Id_Tipo_Trabajo INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Documentos_Trabajos_Idiomas (
    Id_Tipo_Trabajo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_Documentos_Trabajos_Idiomas PRIMARY KEY (Id_Tipo_Trabajo, Id_Idioma)
);
-- The numbers of each case file's documents (Documento.GetIdDocumentoNuevo), as 021's update CreaTablaContadoresDocumento makes it.
CREATE TABLE Documentos_Contadores (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50),
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
-- A work's group (the document form's CambioTitulo) and the processing offices of each municipality (Documento's economic office).
ALTER TABLE TIPOS_Documentos_Trabajos ADD Id_Tipo_Trabajo_Grupo INTEGER;
CREATE TABLE TIPOS_Municipios_Delegaciones (
    Id_Municipio INTEGER NOT NULL,
    Id_Delegacion INTEGER NOT NULL,
    Id_Delegacion_Tramite INTEGER NOT NULL,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
INSERT INTO TIPOS_Documentos_Trabajos (Id_Tipo_Trabajo, Fecha_Inicial, Id_Tipo_Trabajo_Grupo) VALUES (1, '2000-01-01', 1);
INSERT INTO TIPOS_Documentos_Trabajos_Idiomas (Id_Tipo_Trabajo, Id_Idioma, Nombre) VALUES (1, 1, 'Edificación');
CREATE TABLE TIPOS_Carpetas_Idiomas (
    Id_Carpeta INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100)
);
INSERT INTO TIPOS_Carpetas_Idiomas (Id_Carpeta, Id_Idioma, Nombre) VALUES (1, 1, 'Proyecto');
CREATE TABLE DOCUMENTOS_ATRIBUTOS (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Atributo INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Atributo)
);
-- The documents' attributes (each kept for the titles listed, ',1,2,', or for all) and their values.
ALTER TABLE DOCUMENTOS_ATRIBUTOS ADD Valor VARCHAR(255);
CREATE TABLE TIPOS_Documentos_Atributos (
    Id_Atributo INTEGER NOT NULL PRIMARY KEY,
    Ids_Tipos_Titulos_Documentos_Afectados VARCHAR(255),
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Documentos_Atributos_Idiomas (
    Id_Atributo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_Documentos_Atributos_Idiomas PRIMARY KEY (Id_Atributo, Id_Idioma)
);
CREATE TABLE DOCUMENTOS_Fases_Edificacion (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Fase INTEGER NOT NULL,
    Grupo VARCHAR(50) NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Fase, Grupo)
);
-- A case file's building phases with their share and installation (Expediente.GetExpediente).
ALTER TABLE DOCUMENTOS_Fases_Edificacion ADD Porcentaje FLOAT;
ALTER TABLE DOCUMENTOS_Fases_Edificacion ADD Instalacion BIT;
CREATE TABLE DOCUMENTOS_DatosTecnicos (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
CREATE TABLE DOCUMENTOS_Superficies_Baremar (
    ct DOUBLE,
    cu DOUBLE,
    doc_ord INTEGER,
    id_coeficiente_uso_ct INTEGER,
    id_coeficiente_uso_cu INTEGER,
    id_fase INTEGER,
    id_tipo_planta INTEGER,
    numero_plantas INTEGER,
    planta INTEGER,
    superficie DOUBLE,
    superficie_asignada_estr DOUBLE,
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Superficie INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Superficie)
);
CREATE TABLE Baremacion (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Documento_Incluido INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Documento_Incluido)
);
-- The budget figures that the technical data screen reads with the document's surfaces (037 Consultas.dbCmdSelectBaremacionPresupuestos).
ALTER TABLE Baremacion ADD Mc_Positivo DOUBLE;
ALTER TABLE Baremacion ADD Mc_Negativo DOUBLE;
ALTER TABLE Baremacion ADD Mc_Anterior DOUBLE;
ALTER TABLE Baremacion ADD Id_Modulo INTEGER;
ALTER TABLE Baremacion ADD Ca DOUBLE;
ALTER TABLE Baremacion ADD Ca_Anual DOUBLE;
ALTER TABLE Baremacion ADD Pmb DOUBLE;
ALTER TABLE Baremacion ADD Pmb_Entrada DOUBLE;
ALTER TABLE Baremacion ADD Pmb_Aplicacion DOUBLE;
CREATE TABLE Baremacion_OtrosTrabajos (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
CREATE TABLE Baremacion_Parametros (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Parametro INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Parametro)
);
CREATE TABLE Honorarios (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
CREATE TABLE Honorarios_Edificacion (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Fase INTEGER NOT NULL,
    Grupo VARCHAR(50) NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Fase, Grupo)
);
CREATE TABLE Honorarios_OtrosTrabajos (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Trabajo INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Trabajo)
);
CREATE TABLE Incidencias_DOCUMENTOS (
    fecha_alta DATETIME,
    fecha_baja DATETIME,
    id_incidencia INTEGER,
    Texto VARCHAR(255),
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Num_Incidencia INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Num_Incidencia)
);
-- The kinds of a document's incidences and their titles per language (037 Documento.GetDocumentoObservaciones: a document's node opened).
CREATE TABLE Tipos_Incidencias_Incidencias (
    Id_Incidencia INTEGER NOT NULL PRIMARY KEY,
    Retiene INTEGER
);
CREATE TABLE Tipos_Incidencias_Incidencias_Idiomas (
    Id_Incidencia INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Titulo VARCHAR(255),
    PRIMARY KEY (Id_Incidencia, Id_Idioma)
);
-- The incidents screen of a document (032 FormIncidenciasDocumentoNuevo, TorneRa's side menu Situaciones incidencias and the
-- start panel's tree): the document's work group by name (037 Documento.GetTipoTrabajoTipoTituloDeDocumento), the catalogue's
-- groups, their links to works and titles, and each group's incidences (UCCatalogoIncidencias), with a few catalogue rows.
CREATE TABLE Tipos_Documentos_Trabajos_Grupos_Idiomas (
    Id_Tipo_Trabajo_Grupo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    PRIMARY KEY (Id_Tipo_Trabajo_Grupo, Id_Idioma)
);
INSERT INTO Tipos_Documentos_Trabajos_Grupos_Idiomas (Id_Tipo_Trabajo_Grupo, Id_Idioma, Nombre) VALUES (1, 1, 'Edificación');
INSERT INTO Tipos_Documentos_Trabajos_Grupos_Idiomas (Id_Tipo_Trabajo_Grupo, Id_Idioma, Nombre) VALUES (1, 2, 'Edificación');
CREATE TABLE Tipos_Incidencias_Grupos_Tmp (
    Id_Grupo INTEGER NOT NULL PRIMARY KEY,
    Id_Grupo_Padre INTEGER,
    Texto VARCHAR(255),
    Texto_Corto VARCHAR(50),
    Orden INTEGER,
    Fecha_Final DATETIME
);
CREATE TABLE Tipos_Incidencias_Grupos_Tmp_Idiomas (
    Id_Grupo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Texto VARCHAR(255),
    Texto_Corto VARCHAR(50),
    PRIMARY KEY (Id_Grupo, Id_Idioma)
);
CREATE TABLE Tipos_Incidencias_Relaciones (
    Id_Grupo INTEGER NOT NULL,
    Id_Tipo_Relacion INTEGER NOT NULL,
    Id_Tabla_Relacionada INTEGER NOT NULL,
    Nodo_Titulo INTEGER,
    PRIMARY KEY (Id_Grupo, Id_Tipo_Relacion, Id_Tabla_Relacionada)
);
CREATE TABLE Tipos_Incidencias_Grupos_Incidencias (
    Id_Grupo INTEGER NOT NULL,
    Id_Incidencia INTEGER NOT NULL,
    PRIMARY KEY (Id_Grupo, Id_Incidencia)
);
ALTER TABLE Tipos_Incidencias_Incidencias ADD Titulo VARCHAR(255);
ALTER TABLE Tipos_Incidencias_Incidencias ADD Shortcut VARCHAR(20);
ALTER TABLE Tipos_Incidencias_Incidencias ADD Formato INTEGER;
ALTER TABLE Tipos_Incidencias_Incidencias ADD OrdenalIncidencia INTEGER;
ALTER TABLE Tipos_Incidencias_Incidencias ADD Fecha_Final DATETIME;
ALTER TABLE Tipos_Incidencias_Incidencias_Idiomas ADD Texto VARCHAR(255);
INSERT INTO Tipos_Incidencias_Grupos_Tmp (Id_Grupo, Id_Grupo_Padre, Texto, Texto_Corto, Orden) VALUES (1, NULL, 'Edificación', 'EDIF', 1);
INSERT INTO Tipos_Incidencias_Grupos_Tmp (Id_Grupo, Id_Grupo_Padre, Texto, Texto_Corto, Orden) VALUES (11, 1, 'Documentación administrativa', 'ADM', 1);
INSERT INTO Tipos_Incidencias_Grupos_Tmp (Id_Grupo, Id_Grupo_Padre, Texto, Texto_Corto, Orden) VALUES (12, 1, 'Proyecto', 'PRO', 2);
INSERT INTO Tipos_Incidencias_Grupos_Tmp_Idiomas (Id_Grupo, Id_Idioma, Texto, Texto_Corto) VALUES (1, 1, 'Edificación', 'EDIF');
INSERT INTO Tipos_Incidencias_Grupos_Tmp_Idiomas (Id_Grupo, Id_Idioma, Texto, Texto_Corto) VALUES (1, 2, 'Edificación', 'EDIF');
INSERT INTO Tipos_Incidencias_Grupos_Tmp_Idiomas (Id_Grupo, Id_Idioma, Texto, Texto_Corto) VALUES (11, 1, 'Documentación administrativa', 'ADM');
INSERT INTO Tipos_Incidencias_Grupos_Tmp_Idiomas (Id_Grupo, Id_Idioma, Texto, Texto_Corto) VALUES (11, 2, 'Documentación administrativa', 'ADM');
INSERT INTO Tipos_Incidencias_Grupos_Tmp_Idiomas (Id_Grupo, Id_Idioma, Texto, Texto_Corto) VALUES (12, 1, 'Proyecto', 'PRO');
INSERT INTO Tipos_Incidencias_Grupos_Tmp_Idiomas (Id_Grupo, Id_Idioma, Texto, Texto_Corto) VALUES (12, 2, 'Proxecto', 'PRO');
INSERT INTO Tipos_Incidencias_Incidencias (Id_Incidencia, Retiene, Titulo, Formato, OrdenalIncidencia) VALUES (1, 1, 'Falta la hoja de encargo', 2, 1);
INSERT INTO Tipos_Incidencias_Incidencias (Id_Incidencia, Retiene, Titulo, Formato, OrdenalIncidencia) VALUES (2, 0, 'Falta la firma del promotor', 2, 2);
INSERT INTO Tipos_Incidencias_Incidencias (Id_Incidencia, Retiene, Titulo, Formato, OrdenalIncidencia) VALUES (3, 1, 'Falta la memoria constructiva', 2, 3);
INSERT INTO Tipos_Incidencias_Incidencias_Idiomas (Id_Incidencia, Id_Idioma, Titulo, Texto) VALUES (1, 1, 'Falta la hoja de encargo', 'Aporte la hoja de encargo firmada.');
INSERT INTO Tipos_Incidencias_Incidencias_Idiomas (Id_Incidencia, Id_Idioma, Titulo, Texto) VALUES (1, 2, 'Falta a folla de encarga', 'Achegue a folla de encarga asinada.');
INSERT INTO Tipos_Incidencias_Incidencias_Idiomas (Id_Incidencia, Id_Idioma, Titulo, Texto) VALUES (2, 1, 'Falta la firma del promotor', 'El promotor debe firmar el documento.');
INSERT INTO Tipos_Incidencias_Incidencias_Idiomas (Id_Incidencia, Id_Idioma, Titulo, Texto) VALUES (2, 2, 'Falta a sinatura do promotor', 'O promotor debe asinar o documento.');
INSERT INTO Tipos_Incidencias_Incidencias_Idiomas (Id_Incidencia, Id_Idioma, Titulo, Texto) VALUES (3, 1, 'Falta la memoria constructiva', 'Aporte la memoria constructiva.');
INSERT INTO Tipos_Incidencias_Incidencias_Idiomas (Id_Incidencia, Id_Idioma, Titulo, Texto) VALUES (3, 2, 'Falta a memoria construtiva', 'Achegue a memoria construtiva.');
INSERT INTO Tipos_Incidencias_Grupos_Incidencias (Id_Grupo, Id_Incidencia) VALUES (11, 1);
INSERT INTO Tipos_Incidencias_Grupos_Incidencias (Id_Grupo, Id_Incidencia) VALUES (11, 2);
INSERT INTO Tipos_Incidencias_Grupos_Incidencias (Id_Grupo, Id_Incidencia) VALUES (12, 3);
CREATE TABLE Estudios_Seguridad_Salud (
    Id_Documento INTEGER,
    Id_Expediente INTEGER NOT NULL,
    Id_Fase_SS INTEGER NOT NULL,
    ID_Orden INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Fase_SS, ID_Orden)
);
CREATE TABLE Conceptos_Economicos (
    Descripcion VARCHAR(255),
    Estatus_Concepto VARCHAR(1),
    Fecha DATETIME,
    Id_Concepto_Relacionado INTEGER,
    id_delegacion INTEGER,
    Id_Entidad_Destino INTEGER,
    Id_Entidad_Emisora INTEGER,
    Id_Tipo_Concepto INTEGER,
    Importe DOUBLE,
    Importe_IRPF DOUBLE,
    Iva DOUBLE,
    Id_Concepto INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Concepto)
);
CREATE TABLE Minutas (
    Id_Documento INTEGER,
    Id_Expediente INTEGER,
    id_Concepto INTEGER,
    Id_Minuta INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Minuta)
);
-- The withholding rate of a fee, its number, text, date and status (the economic concepts screen's fees, 037 Consultas.dbCmdSelectConceptosEconomicosInfoMinutas,
-- 011 Consultas.dbCmdInsertMinuta), and the economic delegation of a concept (011 ResumenesEconomicos.InsertaConceptoEconomico, as on the server).
ALTER TABLE Minutas ADD Id_Irpf INTEGER;
ALTER TABLE Minutas ADD Minuta_Num VARCHAR(20);
ALTER TABLE Minutas ADD Concepto VARCHAR(255);
ALTER TABLE Minutas ADD Fecha DATETIME;
ALTER TABLE Minutas ADD Status VARCHAR(1);
ALTER TABLE Conceptos_Economicos ADD Id_Delegacion_Economica INTEGER;
-- The counters of the concepts and fees given on this machine (011 ResumenesEconomicos.InsertaConceptoEconomico, InsertaMinuta, by description).
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (146, 'Conceptos_Economicos', 0);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (147, 'Minutas', 0);
CREATE TABLE Conceptos_Economicos_Visado (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Concepto INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Concepto)
);
CREATE TABLE DOCUMENTOS_Colegiados_Sociedades (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Colegiado INTEGER NOT NULL,
    Id_Colegiado_Sociedad INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Colegiado, Id_Colegiado_Sociedad)
);
-- Whether the society signs the document, as on the server (the document's members, 037 Documento).
ALTER TABLE DOCUMENTOS_Colegiados_Sociedades ADD Firma INTEGER;
CREATE TABLE Estructura_Documental (
    envio_completo INTEGER,
    fecha_final DATETIME,
    fecha_inicial DATETIME,
    id_documentacion INTEGER,
    id_tipo_estructura INTEGER,
    importada_version_procedencia INTEGER,
    titulo VARCHAR(255),
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Estructura INTEGER NOT NULL,
    Id_Estructura_Padre INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Estructura)
);
-- A node's documentary group and the node it was copied from (EstructuraDocumentalBBDD.InsertarUnaEstructura).
ALTER TABLE Estructura_Documental ADD Id_Grupo_Documental INTEGER;
ALTER TABLE Estructura_Documental ADD Id_Estructura_Original INTEGER;
-- A file's place in its folder and its phase (EstructuraDocumentalBBDD.ActualizarInformacionTrazaEstructura: a file added to a folder).
ALTER TABLE Estructura_Documental ADD Orden INTEGER;
ALTER TABLE Estructura_Documental ADD Id_Fase INTEGER;
-- A delivery closed by Envío completo waits for its stamp in the background (EstructuraDocumentalBBDD.ActualizarSelloBackGroundEstructura).
ALTER TABLE Estructura_Documental ADD Sello_Background INTEGER;
-- The counters of the structure's nodes and of its files (EstructuraDocumentalBBDD, by description).
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (110, 'Estructura_Documental', 0);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (111, 'Archivos', 0);
-- and of the signed elements a signature of a file gives (003 Constantes.SECUENCIA_ELEMENTOS_FIRMADOS).
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (112, 'Elementos_Firmados', 0);
CREATE TABLE Documentos_DatosTecnicos_ObraOficial (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
CREATE TABLE Estructura_Documental_Observaciones (
    fecha_alta DATETIME,
    fecha_revision DATETIME,
    observacion1 VARCHAR(255),
    observacion2 VARCHAR(255),
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Estructura INTEGER NOT NULL,
    Id_Observacion INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Estructura, Id_Observacion)
);
CREATE TABLE Estructura_Documental_Observaciones_Motivos (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Estructura INTEGER NOT NULL,
    Id_Observacion INTEGER NOT NULL,
    Id_Motivo INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Estructura, Id_Observacion, Id_Motivo)
);
CREATE TABLE DOCUMENTOS_TIPO_OBRA (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
-- The kind of work that the technical data screen takes (037 Consultas.dbCmdSelectDocumentosTipoObra).
ALTER TABLE DOCUMENTOS_TIPO_OBRA ADD Edificacion BIT;
ALTER TABLE DOCUMENTOS_TIPO_OBRA ADD Obra_Nueva BIT;
ALTER TABLE DOCUMENTOS_TIPO_OBRA ADD Reforma_Completa BIT;
ALTER TABLE DOCUMENTOS_TIPO_OBRA ADD Reforma_Parcial BIT;
ALTER TABLE DOCUMENTOS_TIPO_OBRA ADD Demolicion_Parcial BIT;
ALTER TABLE DOCUMENTOS_TIPO_OBRA ADD Cambio_Uso BIT;
CREATE TABLE DOCUMENTOS_TIPOS_MODIFICACIONES (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
-- The case file's documents with the kind of their changes and their group of works (Expediente.GetDocumentosDeExpediente).
ALTER TABLE DOCUMENTOS_TIPOS_MODIFICACIONES ADD Nuevo_Documento BYTE;
ALTER TABLE DOCUMENTOS_TIPOS_MODIFICACIONES ADD Modificaciones BYTE;
ALTER TABLE DOCUMENTOS_TIPOS_MODIFICACIONES ADD Afectan_Edificacion BYTE;
ALTER TABLE DOCUMENTOS_TIPOS_MODIFICACIONES ADD No_Afectan_Edificacion BYTE;
ALTER TABLE DOCUMENTOS_TIPOS_MODIFICACIONES ADD Documentacion_Adicional BYTE;
ALTER TABLE DOCUMENTOS_TIPOS_MODIFICACIONES ADD Sustancial BYTE;
-- The document form reads whether the administration required the changes.
ALTER TABLE DOCUMENTOS_TIPOS_MODIFICACIONES ADD Requerido_administracion BYTE;
ALTER TABLE Documentos ADD Id_Tipo_Autorizacion_Municipal INTEGER;
ALTER TABLE Documentos ADD Id_Tipo_Grupo_Obra INTEGER;
ALTER TABLE Documentos ADD Modalidad_Presentacion INTEGER DEFAULT 0;
CREATE TABLE DOCUMENTOS_REFORMAS_PARCIALES (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Reforma_Parcial INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Reforma_Parcial)
);
CREATE TABLE DOCUMENTOS_DOCUMENTACION_PARCIAL_VISADA (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Documentacion_Parcial INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Documentacion_Parcial)
);
-- The value the technical data screen gives each partial reform and partial documentation of the document.
ALTER TABLE DOCUMENTOS_REFORMAS_PARCIALES ADD Valor DOUBLE;
ALTER TABLE DOCUMENTOS_DOCUMENTACION_PARCIAL_VISADA ADD Valor DOUBLE;
CREATE TABLE DOCUMENTOS_ELEMENTOS_SINGULARES (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Elemento_Singular INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Elemento_Singular)
);
CREATE TABLE DOCUMENTOS_SUPERFICIES_SUPERVISION_TECNICA (
    Id_Fila_Transformacion INTEGER,
    Id_Tipo_Planta INTEGER,
    Id_Uso INTEGER,
    Nivel INTEGER,
    Numero_Plantas INTEGER,
    superficie DOUBLE,
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Superficie INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Superficie)
);
-- A document's surfaces as Envío completo's check reads them (DatosTecnicos.GetDocumentoSuperficies).
ALTER TABLE DOCUMENTOS_SUPERFICIES_SUPERVISION_TECNICA ADD Fecha_Eliminacion DATETIME;
ALTER TABLE DOCUMENTOS_SUPERFICIES_SUPERVISION_TECNICA ADD Es_Reforma BIT;
ALTER TABLE DOCUMENTOS_SUPERFICIES_SUPERVISION_TECNICA ADD Es_Sup_No_Requiere_Rev_Normativa BIT;
CREATE TABLE DOCUMENTOS_REFORMAS_PARCIALES_INSTALACIONES (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Reforma_Parcial INTEGER NOT NULL,
    Id_Reforma_Parcial_Instalacion INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Reforma_Parcial, Id_Reforma_Parcial_Instalacion)
);
ALTER TABLE DOCUMENTOS_REFORMAS_PARCIALES_INSTALACIONES ADD Valor DOUBLE;
CREATE TABLE DOCUMENTOS_Profesionales (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Profesional INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Profesional)
);
-- The other professionals of a document with their share and whether they sign (the document structure, 037 Documento).
ALTER TABLE DOCUMENTOS_Profesionales ADD Porcentaje FLOAT;
ALTER TABLE DOCUMENTOS_Profesionales ADD Firma INTEGER;
CREATE TABLE DOCUMENTOS_Profesionales_Funciones (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Profesional INTEGER NOT NULL,
    Id_funcion INTEGER NOT NULL,
    Fecha_Inicial DATETIME NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Profesional, Id_funcion, Fecha_Inicial)
);
CREATE TABLE DOCUMENTOS_Colegiados_Funciones (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Colegiado INTEGER NOT NULL,
    Id_Funcion INTEGER NOT NULL,
    Fecha_Inicial DATETIME NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Colegiado, Id_Funcion, Fecha_Inicial)
);
CREATE TABLE DOCUMENTOS_Colegiados_Sociedades_funciones (
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Colegiado INTEGER NOT NULL,
    Id_Colegiado_Sociedad INTEGER NOT NULL,
    Id_Funcion INTEGER NOT NULL,
    Fecha_Inicial DATETIME NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Colegiado, Id_Colegiado_Sociedad, Id_Funcion, Fecha_Inicial)
);
CREATE TABLE Libro_Ordenes (
    Id_Orden INTEGER NOT NULL,
    Id_Expediente INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Orden)
);
CREATE TABLE Libro_Incidencias (
    Id_Incidencia INTEGER NOT NULL,
    Id_Expediente INTEGER,
    Autoridad_Laboral_Receptora VARCHAR(250),
    Direccion_Facultativa VARCHAR(250),
    Constructor VARCHAR(250),
    Propietario VARCHAR(250),
    Colegio VARCHAR(250),
    Delegacion VARCHAR(250),
    Oficina_Supervision VARCHAR(250),
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Incidencia)
);
CREATE TABLE CALC_Expedientes_Datos (
    Id_Expediente INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente)
);
CREATE TABLE Expedientes_Tipologias (
    Id_Expediente INTEGER NOT NULL,
    Id_Tipologia INTEGER NOT NULL,
    Id_tipo_tipologia INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Tipologia, Id_tipo_tipologia)
);
CREATE TABLE Expedientes_Superficies (
    CT DOUBLE,
    CU DOUBLE,
    DOC_ORD INTEGER,
    ID_AGRUPACION INTEGER,
    ID_COEFICIENTE_USO_CT INTEGER,
    ID_COEFICIENTE_USO_CU INTEGER,
    ID_ESTRUCTURA INTEGER,
    ID_FASE INTEGER,
    ID_SUPERFICIE INTEGER,
    ID_TIPO_PLANTA INTEGER,
    ID_TIPO_SUPERFICIE INTEGER,
    NUMERO_PLANTAS INTEGER,
    PLANTA INTEGER,
    SUPERFICIE DOUBLE,
    Id_Expediente INTEGER NOT NULL,
    Id_Superficies INTEGER NOT NULL,
    Id_Historico INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Superficies, Id_Historico)
);
CREATE TABLE Expedientes_Tarifas (
    Id_Expediente INTEGER NOT NULL,
    Id_Tarifa INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_Tarifa)
);
CREATE TABLE Expedientes_Atributos (
    Id_Expediente INTEGER NOT NULL,
    Id_atributo INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Expediente, Id_atributo)
);
ALTER TABLE Expedientes_Atributos ADD Valor VARCHAR(255);
CREATE TABLE Estructura_Documental_Archivos (
    Id_Estructura INTEGER NOT NULL,
    Id_Archivo INTEGER NOT NULL,
    Fecha_Final DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME,
    PRIMARY KEY (Id_Estructura, Id_Archivo)
);
-- A document's files with the date each entered its folder (037 EstructuraDocumental, as the server has it: opening a document's node read it).
ALTER TABLE Estructura_Documental_Archivos ADD Fecha_Inicial DATETIME;
CREATE TABLE Archivos (
    fecha_validacion DATETIME,
    id_entrada_archivo INTEGER,
    id_estatus_verificado INTEGER,
    id_formato INTEGER,
    id_tipo_archivo INTEGER,
    usuario_validacion VARCHAR(255),
    Id_Archivo INTEGER NOT NULL PRIMARY KEY,
    Ruta VARCHAR(255),
    Id_Estado_Informatico INTEGER,
    Id_Elemento_Firmado INTEGER,
    Envio_Forzado INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
ALTER TABLE Actualizaciones_Expedientes ADD ESPERANDO_IMPORTACION INTEGER;
ALTER TABLE Actualizaciones_Expedientes ADD fecha_ultima_actualizacion_servidor DATETIME;
ALTER TABLE DATOS_Domicilios ADD ultima_modificacion_fecha DATETIME;
ALTER TABLE DATOS_Domicilios ADD ultima_modificacion_usuario VARCHAR(255);
ALTER TABLE datos_entidades_entidades_mail ADD ultima_modificacion_fecha DATETIME;
ALTER TABLE datos_entidades_entidades_mail ADD ultima_modificacion_usuario VARCHAR(255);
ALTER TABLE datos_entidades_entidades_telefonos ADD ultima_modificacion_fecha DATETIME;
ALTER TABLE datos_entidades_entidades_telefonos ADD ultima_modificacion_usuario VARCHAR(255);
ALTER TABLE datos_entidades_mail ADD ultima_modificacion_fecha DATETIME;
ALTER TABLE datos_entidades_mail ADD ultima_modificacion_usuario VARCHAR(255);
ALTER TABLE datos_entidades_telefonos ADD ultima_modificacion_fecha DATETIME;
ALTER TABLE datos_entidades_telefonos ADD ultima_modificacion_usuario VARCHAR(255);
ALTER TABLE DATOS_Objetos_Domicilios ADD ultima_modificacion_fecha DATETIME;
ALTER TABLE DATOS_Objetos_Domicilios ADD ultima_modificacion_usuario VARCHAR(255);
ALTER TABLE Documentos ADD envio_administracion INTEGER;
ALTER TABLE Documentos ADD Id_Carpeta INTEGER;
ALTER TABLE Documentos ADD Id_Delegacion_Economica INTEGER;
ALTER TABLE Documentos ADD Id_Delegacion_Tramite INTEGER;
ALTER TABLE Documentos ADD Id_Elemento_Firmado INTEGER;
ALTER TABLE Documentos ADD id_objeto_unico_avisable INTEGER;
ALTER TABLE Documentos ADD id_objeto_unico_workflow INTEGER;
ALTER TABLE Documentos ADD Id_Tipo_Documento_Titulo INTEGER;
ALTER TABLE Documentos ADD Id_Tipo_Trabajo INTEGER;
ALTER TABLE Documentos ADD Id_Tratamiento_Formato INTEGER;
ALTER TABLE Documentos ADD Id_Visado_Tramite INTEGER;
ALTER TABLE Documentos ADD Numero_Viviendas_Afectadas INTEGER;
ALTER TABLE Documentos ADD Titulo_Complementario VARCHAR(255);
ALTER TABLE Documentos_Encargantes ADD id_documento INTEGER;
ALTER TABLE Documentos_Encargantes ADD id_expediente INTEGER;
-- The clients of a case file's documents with their share (the document structure, 037 Documento).
ALTER TABLE Documentos_Encargantes ADD Porcentaje FLOAT;
-- Whether a client withholds on the fees (the economic concepts screen's clients, 037 Consultas.dbCmdSelectConceptosEconomicosInfoEncargantes).
ALTER TABLE Documentos_Encargantes ADD Irpf INTEGER;
ALTER TABLE encargantes_representantes ADD id_encargante INTEGER;
ALTER TABLE Expedientes ADD ANTECEDENTE VARCHAR(255);
ALTER TABLE Expedientes ADD CondConvenidas VARCHAR(255);
ALTER TABLE Expedientes ADD FECHA_CIERRE DATETIME;
ALTER TABLE Expedientes ADD Fecha_Entrada DATETIME;
ALTER TABLE Expedientes ADD Id_Clase_Encargo INTEGER;
ALTER TABLE Expedientes ADD Id_Delegacion_Almacen INTEGER;
ALTER TABLE Expedientes ADD Id_Estatus INTEGER;
ALTER TABLE Expedientes ADD ID_OBJETO_UNICO_AVISABLE INTEGER;
ALTER TABLE Expedientes ADD ID_TIPO_ENCARGANTE INTEGER;
ALTER TABLE Expedientes ADD Id_Trabajo INTEGER;
ALTER TABLE Expedientes ADD OBSERVACIONES VARCHAR(255);
ALTER TABLE Expedientes ADD TITULO VARCHAR(255);
CREATE TABLE Estados_Documentos (
    fecha_final DATETIME,
    id_estado_documento INTEGER,
    id_objeto_unico_workflow INTEGER,
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Instancias_Firmas (
    Firma VARCHAR(255),
    Id_Orden INTEGER,
    Id_Elemento_Firmado INTEGER NOT NULL,
    Id_Certificado INTEGER NOT NULL,
    Id_Elemento_Firmado_Forzar_Envio INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Instancias_Nuevas_Firmas (
    Nif_En_Archivo VARCHAR(20),
    Nombre_En_Archivo VARCHAR(255),
    NombreCA_En_Archivo VARCHAR(255),
    Id_Elemento_Firmado_Forzar_Envio INTEGER,
    Fecha_firma DATETIME,
    Id_entidad INTEGER,
    Id_entidad_certificadora INTEGER,
    numero_serie VARCHAR(100),
    Id_Elemento_Firmado INTEGER NOT NULL,
    Id_Certificado INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- A document's structure with its signatures (037 EstructuraDocumentalBBDD.DameEstructuraDocumental) reads these, as the server has them.
ALTER TABLE Instancias_Nuevas_Firmas ADD Fecha_Inicio_Validez_Certificado DATETIME;
ALTER TABLE Instancias_Nuevas_Firmas ADD Fecha_Fin_Validez_Certificado DATETIME;
ALTER TABLE Instancias_Nuevas_Firmas ADD Firma_Certificacion INTEGER;
ALTER TABLE Instancias_Nuevas_Firmas ADD Fecha_Final DATETIME;
CREATE TABLE Tp_Acciones_Estructura_Documental (
    Id_Version INTEGER,
    Id_Accion INTEGER NOT NULL PRIMARY KEY,
    Id_Estructura INTEGER,
    Id_Estructura_Anterior INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Tp_Fases (
    Id_Fase INTEGER NOT NULL PRIMARY KEY,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Tp_Fases_Estructura_Documental (
    Id_Fase INTEGER NOT NULL,
    Id_Estructura_Padre INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Tp_Ramas (
    Id_Rama INTEGER NOT NULL PRIMARY KEY,
    Id_Trabajo_Profesional INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Tp_Ramas_Documentos (
    Id_Rama INTEGER NOT NULL,
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Tp_Trabajos_Profesionales (
    Id_Trabajo_Profesional INTEGER NOT NULL PRIMARY KEY,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Tp_Trabajos_Profesionales_Expedientes (
    Id_Trabajo_Profesional INTEGER NOT NULL,
    Id_Expediente INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Tp_Versiones (
    Id_Rama INTEGER,
    Id_Trabajo_Profesional INTEGER NOT NULL,
    Id_Version INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
ALTER TABLE Documentos ADD Id_Visador INTEGER;
CREATE TABLE ARQ_SociedadesColegiados (
    Id_Colegiado_Sociedad INTEGER NOT NULL,
    Id_Colegiado INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- The member's firms (026 FormSociedades, 012's firm queries): each partner's share and dates.
ALTER TABLE ARQ_SociedadesColegiados ADD Porcentaje_Participacion DOUBLE;
ALTER TABLE ARQ_SociedadesColegiados ADD Fecha_Inicial DATETIME;
ALTER TABLE ARQ_SociedadesColegiados ADD Fecha_Final DATETIME;
ALTER TABLE ARQ_SociedadesColegiados ADD Fecha_Cambio DATETIME;
ALTER TABLE Documentos ADD Id_Tipo_Rama INTEGER;
ALTER TABLE Documentos_Encargantes ADD Ultima_Modificacion_Usuario VARCHAR(50);
ALTER TABLE Documentos_Encargantes ADD Ultima_Modificacion_Fecha DATETIME;
ALTER TABLE encargantes_representantes ADD Ultima_Modificacion_Usuario VARCHAR(50);
ALTER TABLE encargantes_representantes ADD Ultima_Modificacion_Fecha DATETIME;
ALTER TABLE Datos_Domicilios_Georeferencias ADD Ultima_Modificacion_Usuario VARCHAR(50);
ALTER TABLE Datos_Domicilios_Georeferencias ADD Ultima_Modificacion_Fecha DATETIME;
ALTER TABLE Actualizaciones_Documentos ADD Esperando_Importacion INTEGER;
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (15, 'ObjetoWorkflow', 0);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (25, 'ObjetoAvisable', 0);
CREATE TABLE Elementos_Firmados (
    Id_Elemento_Firmado INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- A file's new signature is stored with no transformation (003 Consultas.dbCmdInsertElementosFirmadosSinTransformacion), and with no certificate row (Instancias_Nuevas_Firmas.Id_Certificado is not written).
ALTER TABLE Elementos_Firmados ADD Id_Transformacion INTEGER;
CREATE TABLE Documentos_Relacionados (
    Id_Expediente INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Expedientes_Relacionados (
    Id_Expediente INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- A case file's related case files with the kind of relation, by language (Expediente.GetExpediente).
ALTER TABLE Expedientes_Relacionados ADD Id_Expediente_Rel INTEGER;
ALTER TABLE Expedientes_Relacionados ADD Id_Tipo_Relacion INTEGER;
ALTER TABLE Expedientes_Relacionados ADD Observaciones VARCHAR(255);
CREATE TABLE TIPOS_Expedientes_Relacion_Idiomas (
    Id_Tipo_Relacion INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255)
);
CREATE TABLE Estudios_Seguridad_Salud_Colegiados (
    Id_Expediente INTEGER,
    Id_Fase_SS INTEGER,
    Num_Orden INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Estudios_Seguridad_Salud_Autores (
    Id_Expediente INTEGER,
    Id_Fase_SS INTEGER,
    Num_Orden INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE HISTO_Encargantes_Expediente (
    Id_Encargante INTEGER,
    Id_Expediente INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE HISTO_Colegiados_Expediente (
    Id_Expediente INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- A document's delete (037 Documento.BorrarDocumento, as a resynchronisation runs it) clears these by document and structure.
ALTER TABLE Documentos_Relacionados ADD Id_Documento INTEGER;
ALTER TABLE Documentos_Relacionados ADD Id_Documento_Rel INTEGER;
ALTER TABLE HISTO_Encargantes_Expediente ADD Id_Documento INTEGER;
ALTER TABLE HISTO_Colegiados_Expediente ADD Id_Documento INTEGER;
-- A member added to a document is written here with its function and start date (037 Documento.InsertarDocumentosFuncionesColegiado).
ALTER TABLE HISTO_Colegiados_Expediente ADD Id_Colegiado INTEGER;
ALTER TABLE HISTO_Colegiados_Expediente ADD Id_Funcion INTEGER;
ALTER TABLE HISTO_Colegiados_Expediente ADD Fecha_Inicial DATETIME;
CREATE TABLE Superficies_Estructuras (
    Id_Estructura INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Trabajos_Superficies_Supervision_Tecnica (
    Id_Superficie INTEGER NOT NULL PRIMARY KEY,
    Id_Expediente INTEGER NOT NULL,
    Id_Documento INTEGER NOT NULL,
    Id_Fila_Transformacion INTEGER NOT NULL,
    Id_Tipo_Planta INTEGER NOT NULL,
    Nivel VARCHAR(50),
    Numero_Plantas INTEGER NOT NULL,
    Edificacion INTEGER,
    Mayor_Estructura INTEGER,
    Mayor_Envolvente INTEGER,
    Mayor_Reforma_Interior INTEGER,
    Instalaciones INTEGER,
    Acabados INTEGER,
    Id_Uso INTEGER,
    Superficie DOUBLE NOT NULL,
    Fecha_Eliminacion DATETIME,
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50)
);
ALTER TABLE Tp_Versiones ADD Id_Expediente_Genera_Version INTEGER;
ALTER TABLE Tp_Versiones ADD Id_Documento_Genera_Version INTEGER;
CREATE TABLE Tp_Versiones_Estructura_Documental (
    Id_Version INTEGER NOT NULL,
    Id_Estructura INTEGER NOT NULL,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Cola_Avisos_Pendientes (
    Id_entidad INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE ARQ_ObrasHabilitados (
    Id_Entidad_Encargante INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
CREATE TABLE Archivos_Historico_Envios (
    Id_Archivo INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- When each file was sent and left (037 EstructuraDocumentalBBDD.ActualizarArchivo/InsertarArchivo: a file added to a folder).
ALTER TABLE Archivos_Historico_Envios ADD Fecha_Envio DATETIME;
ALTER TABLE Archivos_Historico_Envios ADD Fecha_Baja DATETIME;
ALTER TABLE Archivos_Historico_Envios ADD Id_Archivo_Original INTEGER;
CREATE TABLE Archivos_Historico_Aperturas (
    Id_Archivo INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- The files a structure's save has still to copy to the documents folder (032 dbCmdInsertarArchivoPorSubir, on DBCache;
-- GestorArchivosPorSubir offers the rest at the next start).
CREATE TABLE Archivos_Por_Subir (
    Id_Estructura INTEGER,
    Ruta VARCHAR(255),
    Id_Tipo_Archivo INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
-- The external agents that hold an agreement for a municipality, the study's copy (037 Documento.InfoDocumento
-- bCompruebaDocumentoConvenioAdministracion through Consultas.AgenteExternoYAutorizaciones dbCmdSelectAgenteExternoEntidadCliente, at a document's save).
CREATE TABLE SEI_Agentes_Externos_cliente (
    Id_Agente INTEGER,
    Id_Entidad INTEGER,
    Descripcion VARCHAR(255),
    Entidades_Vinculadas VARCHAR(255),
    Activo INTEGER,
    Ultima_Modificacion_Usuario VARCHAR(50),
    Ultima_Modificacion_Fecha DATETIME
);
ALTER TABLE Minutas ADD Id_Entidad INTEGER;
ALTER TABLE Expedientes ADD Expediente_Codigo_Archivo VARCHAR(50);
-- The documents' states (the server's table) and their names per language, as the document form's list reads them
-- (CacheBDCliente.DameTablaEnIdioma) and FormVisado joins them.
CREATE TABLE TIPOS_Estados_Documento (
    Id_Estado_Documento INTEGER NOT NULL PRIMARY KEY,
    Id_Estado_Documento_Padre INTEGER,
    Descripcion VARCHAR(255),
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Estados_Documento_Idiomas (
    Id_Estado_Documento INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_Estados_Documento_Idiomas PRIMARY KEY (Id_Estado_Documento, Id_Idioma)
);
-- What the document's form reads when Buscar > Documento opens a document (037 Consultas: its open states in the
-- progress bar, its members' open functions, its technical data and fees; the sum of its visa charges by concept type).
ALTER TABLE TIPOS_Estados_Documento ADD Orden_Barra_Progreso INTEGER;
ALTER TABLE TIPOS_Estados_Documento_Idiomas ADD Nombre_Corto VARCHAR(50);
ALTER TABLE DOCUMENTOS_Colegiados_Funciones ADD Fecha_Final DATETIME;
-- and those of the members for their firms and of the other professionals, read with them when a document is signed (Documento.GetFuncionesAgenteDocumento).
ALTER TABLE DOCUMENTOS_Colegiados_Sociedades_funciones ADD Fecha_Final DATETIME;
ALTER TABLE DOCUMENTOS_Profesionales_Funciones ADD Fecha_Final DATETIME;
ALTER TABLE DOCUMENTOS_DatosTecnicos ADD PEM DOUBLE;
ALTER TABLE DOCUMENTOS_DatosTecnicos ADD Numero_Viviendas INTEGER;
ALTER TABLE DOCUMENTOS_DatosTecnicos ADD Numero_Viviendas_Afectadas INTEGER;
ALTER TABLE DOCUMENTOS_DatosTecnicos ADD Superficie DOUBLE;
ALTER TABLE Honorarios ADD Honorarios_Referencia DOUBLE;
ALTER TABLE Honorarios ADD Honorarios_Finales DOUBLE;
ALTER TABLE Honorarios ADD Honorarios_Reales DOUBLE;
ALTER TABLE Honorarios ADD Dificultad DOUBLE;
ALTER TABLE Honorarios ADD Precio DOUBLE;
ALTER TABLE Honorarios ADD Dificultad_Final DOUBLE;
ALTER TABLE Honorarios ADD Precio_Final DOUBLE;
ALTER TABLE Honorarios ADD Id_Motivo INTEGER;
CREATE TABLE Tipos_Conceptos_Economicos (
    Id_Tipo_Concepto INTEGER NOT NULL PRIMARY KEY,
    Descripcion VARCHAR(255),
    Identificador INTEGER
);
-- The economic concepts screen (032 FormDatosEconomicos, CargarTablasTipos): the concept types in force with their names, and the
-- withholding rates, of which the members' rows name one (Documentos_Colegiados.Id_Irpf: 0 while no setting gives the reduced one).
ALTER TABLE Tipos_Conceptos_Economicos ADD Fecha_Inicial DATETIME;
ALTER TABLE Tipos_Conceptos_Economicos ADD Fecha_Final DATETIME;
ALTER TABLE Tipos_Conceptos_Economicos ADD Editable BIT;
ALTER TABLE Tipos_Conceptos_Economicos ADD Id_Delegacion INTEGER;
ALTER TABLE Tipos_Conceptos_Economicos ADD Automatico INTEGER;
-- The year's fee concept that a member's fee takes its VAT and its text from (037 ConceptosEconomicos, dSetGetInfoDescuentoFromDb(5, year, delegation)),
-- for the economic delegation a new document takes: 9, the digital one, when TIPOS_Municipios_Delegaciones names none (037 Documento.FirmaDigital).
ALTER TABLE Tipos_Conceptos_Economicos ADD Ano INTEGER;
ALTER TABLE Tipos_Conceptos_Economicos ADD Signo INTEGER;
ALTER TABLE Tipos_Conceptos_Economicos ADD Porcentaje DOUBLE;
ALTER TABLE Tipos_Conceptos_Economicos ADD PorcentajeIva DOUBLE;
ALTER TABLE Tipos_Conceptos_Economicos ADD PorcentajeIrpf DOUBLE;
ALTER TABLE Tipos_Conceptos_Economicos ADD DescripcionMov VARCHAR(255);
-- Previsualizar aportaciones (037 Consultas.dbCmdSelectTiposConceptosEconomicos): a type may hold for one of the documents' formats only.
ALTER TABLE Tipos_Conceptos_Economicos ADD Id_Tratamiento_Formato INTEGER;
-- The summaries and settlements a concept may be in (037 Consultas.dbCmdSelectConceptosEconomicosDocumentoConResumenOleDB), as on the server.
CREATE TABLE Resumenes_Economicos (
    Id_Resumen INTEGER NOT NULL PRIMARY KEY
);
CREATE TABLE Resumenes_Conceptos_Economicos (
    Id_Resumen INTEGER NOT NULL,
    Id_Concepto INTEGER NOT NULL,
    PRIMARY KEY (Id_Resumen, Id_Concepto)
);
CREATE TABLE Resumenes_Tortafen_Liquidaciones (
    Id_Resumen_Tortafen INTEGER NOT NULL PRIMARY KEY,
    Liquidacion_Num VARCHAR(20)
);
CREATE TABLE Resumenes_Externos (
    Id_Resumen_Externo INTEGER NOT NULL PRIMARY KEY,
    Resumen_Num VARCHAR(20)
);
CREATE TABLE Tipos_Conceptos_Economicos_Idiomas (
    Id_Tipo_Concepto INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255)
);
CREATE TABLE TIPOS_Conceptos_Economicos_Irpf (
    Id_Irpf INTEGER NOT NULL PRIMARY KEY,
    Porcentaje DOUBLE,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
INSERT INTO Tipos_Conceptos_Economicos (Id_Tipo_Concepto, Descripcion, Identificador, Fecha_Inicial, Editable, Id_Delegacion, Automatico, Ano, Signo, Porcentaje, PorcentajeIva, PorcentajeIrpf, DescripcionMov) VALUES (5, 'Minuta de honorarios', 5, '2000-01-01', 1, 9, 0, Year(Now()), 1, 0, 21, 15, 'Minuta de honorarios ');
INSERT INTO Tipos_Conceptos_Economicos_Idiomas (Id_Tipo_Concepto, Id_Idioma, Nombre) VALUES (5, 1, 'Minuta de honorarios');
INSERT INTO Tipos_Conceptos_Economicos_Idiomas (Id_Tipo_Concepto, Id_Idioma, Nombre) VALUES (5, 2, 'Minuta de honorarios');
-- Previsualizar aportaciones (037 ConceptosEconomicos.GeneraPreciosFijos > AplicaPrecioColegiado): each member's contribution, his share
-- of the document's price, takes its type, VAT and text from the year's type of identifier 3 (TiposAyudaTramite.DescuentoRefundidoFijo;
-- 6 for oficio oficial) of his economic delegation (ObtenerDelEcoColegiadosDocumento): the document's, 9 as above, for a paper document
-- (format 1); else his residence, the college's 1 that the first start gives TorneRa's members. For every format (Id_Tratamiento_Formato NULL).
-- The rows it adds to the document's concepts (037 Consultas.dbCmdSelectConceptosEconomicosDocumentoOleDB) hold the status 'A' and Automatico
-- "1" (AñadirConceptoCalculado): Conceptos_Economicos.Estatus_Concepto is the one-letter status, as on the server, and Automatico the number
-- that the code compares with 1.
INSERT INTO Tipos_Conceptos_Economicos (Id_Tipo_Concepto, Descripcion, Identificador, Fecha_Inicial, Editable, Id_Delegacion, Automatico, Ano, Signo, Porcentaje, PorcentajeIva, PorcentajeIrpf, DescripcionMov) VALUES (6, 'Aportación colegial', 3, '2000-01-01', 0, 1, 1, Year(Now()), 1, 0, 21, 0, 'Aportación colegial');
INSERT INTO Tipos_Conceptos_Economicos_Idiomas (Id_Tipo_Concepto, Id_Idioma, Nombre) VALUES (6, 1, 'Aportación colegial');
INSERT INTO Tipos_Conceptos_Economicos_Idiomas (Id_Tipo_Concepto, Id_Idioma, Nombre) VALUES (6, 2, 'Achega colexial');
INSERT INTO Tipos_Conceptos_Economicos (Id_Tipo_Concepto, Descripcion, Identificador, Fecha_Inicial, Editable, Id_Delegacion, Automatico, Ano, Signo, Porcentaje, PorcentajeIva, PorcentajeIrpf, DescripcionMov) VALUES (7, 'Aportación colegial', 3, '2000-01-01', 0, 9, 1, Year(Now()), 1, 0, 21, 0, 'Aportación colegial');
INSERT INTO Tipos_Conceptos_Economicos_Idiomas (Id_Tipo_Concepto, Id_Idioma, Nombre) VALUES (7, 1, 'Aportación colegial');
INSERT INTO Tipos_Conceptos_Economicos_Idiomas (Id_Tipo_Concepto, Id_Idioma, Nombre) VALUES (7, 2, 'Achega colexial');
INSERT INTO Tipos_Conceptos_Economicos (Id_Tipo_Concepto, Descripcion, Identificador, Fecha_Inicial, Editable, Id_Delegacion, Automatico, Ano, Signo, Porcentaje, PorcentajeIva, PorcentajeIrpf, DescripcionMov) VALUES (8, 'Aportación colegial oficio oficial', 6, '2000-01-01', 0, 1, 1, Year(Now()), 1, 0, 21, 0, 'Aportación colegial oficio oficial');
INSERT INTO Tipos_Conceptos_Economicos_Idiomas (Id_Tipo_Concepto, Id_Idioma, Nombre) VALUES (8, 1, 'Aportación colegial oficio oficial');
INSERT INTO Tipos_Conceptos_Economicos_Idiomas (Id_Tipo_Concepto, Id_Idioma, Nombre) VALUES (8, 2, 'Achega colexial oficio oficial');
INSERT INTO Tipos_Conceptos_Economicos (Id_Tipo_Concepto, Descripcion, Identificador, Fecha_Inicial, Editable, Id_Delegacion, Automatico, Ano, Signo, Porcentaje, PorcentajeIva, PorcentajeIrpf, DescripcionMov) VALUES (9, 'Aportación colegial oficio oficial', 6, '2000-01-01', 0, 9, 1, Year(Now()), 1, 0, 21, 0, 'Aportación colegial oficio oficial');
INSERT INTO Tipos_Conceptos_Economicos_Idiomas (Id_Tipo_Concepto, Id_Idioma, Nombre) VALUES (9, 1, 'Aportación colegial oficio oficial');
INSERT INTO Tipos_Conceptos_Economicos_Idiomas (Id_Tipo_Concepto, Id_Idioma, Nombre) VALUES (9, 2, 'Achega colexial oficio oficial');
INSERT INTO TIPOS_Conceptos_Economicos_Irpf (Id_Irpf, Porcentaje, Fecha_Inicial) VALUES (0, 15, '2000-01-01');
INSERT INTO TIPOS_Conceptos_Economicos_Irpf (Id_Irpf, Porcentaje, Fecha_Inicial) VALUES (1, 7, '2000-01-01');

-- The search panel (SolteVan.EvlaRex.PanelBusquedaSencilla, FiltrosPredefinidosServidor): the criteria each searchable
-- entity (Constantes.TiposEntidadesBuscables) offers, in the order of their buttons (the panel handles some criteria by
-- position), the column or ';'-list of columns each one filters on, the default for text that starts with a letter (A)
-- or a digit (N), and the columns shown first in the results (a ';'-ended list).
CREATE TABLE tipos_criterios_entidades_buscables (
    id_criterio_busqueda INTEGER NOT NULL PRIMARY KEY,
    nombre_campo_real VARCHAR(255) NOT NULL,
    tabla_maestra_de_tipos VARCHAR(100),
    nombre_id_en_tabla_de_tipos VARCHAR(100),
    esnumerico BIT
);
CREATE TABLE tipos_entidades_criterios (
    id_entidad INTEGER NOT NULL,
    id_criterio_busqueda INTEGER NOT NULL,
    criterio_por_defecto VARCHAR(2),
    valido_en_busqueda_sencilla BIT,
    CONSTRAINT PK_tipos_entidades_criterios PRIMARY KEY (id_entidad, id_criterio_busqueda)
);
CREATE TABLE tipos_entidades_buscables_por_filtros_predefinidos (
    id_entidad INTEGER NOT NULL PRIMARY KEY,
    lista_campos_basicos_a_mostrar VARCHAR(255)
);
-- Arquitectos (0): member number, NIF, name.
INSERT INTO tipos_criterios_entidades_buscables VALUES (1, 'ARQ_Colegiados.Id_Colegiado_Actual', NULL, NULL, 1);
INSERT INTO tipos_criterios_entidades_buscables VALUES (2, 'DATOS_ENTIDADES_Entidades.NIF', NULL, NULL, 0);
INSERT INTO tipos_criterios_entidades_buscables VALUES (3, 'DATOS_ENTIDADES_Personas.Nombre;DATOS_ENTIDADES_Personas.Apellido1;DATOS_ENTIDADES_Personas.Apellido2', NULL, NULL, 0);
INSERT INTO tipos_entidades_criterios VALUES (0, 1, 'N', 1);
INSERT INTO tipos_entidades_criterios VALUES (0, 2, NULL, 1);
INSERT INTO tipos_entidades_criterios VALUES (0, 3, 'A', 1);
INSERT INTO tipos_entidades_buscables_por_filtros_predefinidos VALUES (0, 'Id_Colegiado_Actual;nombre;Apellidos;NIF;Delegacion;');
-- Expedientes (1): member number, title, NIF of the client, municipality, case-file code, archive code.
INSERT INTO tipos_criterios_entidades_buscables VALUES (11, 'arq_colegiados.id_colegiado_actual', NULL, NULL, 1);
INSERT INTO tipos_criterios_entidades_buscables VALUES (12, 'expedientes.titulo', NULL, NULL, 0);
INSERT INTO tipos_criterios_entidades_buscables VALUES (13, 'DEE.NIF', NULL, NULL, 0);
INSERT INTO tipos_criterios_entidades_buscables VALUES (14, 'tipos_areas_geograficas_idiomas.nombre', NULL, NULL, 0);
INSERT INTO tipos_criterios_entidades_buscables VALUES (15, 'expedientes.expediente_codigo', NULL, NULL, 0);
INSERT INTO tipos_criterios_entidades_buscables VALUES (16, 'Expedientes.Expediente_Codigo_Archivo', NULL, NULL, 0);
INSERT INTO tipos_entidades_criterios VALUES (1, 11, NULL, 1);
INSERT INTO tipos_entidades_criterios VALUES (1, 12, 'A', 1);
INSERT INTO tipos_entidades_criterios VALUES (1, 13, NULL, 1);
INSERT INTO tipos_entidades_criterios VALUES (1, 14, NULL, 1);
INSERT INTO tipos_entidades_criterios VALUES (1, 15, 'N', 1);
INSERT INTO tipos_entidades_criterios VALUES (1, 16, NULL, 1);
INSERT INTO tipos_entidades_buscables_por_filtros_predefinidos VALUES (1, 'Expediente_Codigo;Expediente_Codigo_Estudio;titulo;fecha_entrada;municipio;emplazamiento;');
-- Documentos (2): member number, title, NIF of the client, case-file code.
INSERT INTO tipos_criterios_entidades_buscables VALUES (21, 'Documentos_Colegiados.Id_Colegiado_Actual', NULL, NULL, 1);
INSERT INTO tipos_criterios_entidades_buscables VALUES (22, 'Documentos.Titulo', NULL, NULL, 0);
INSERT INTO tipos_criterios_entidades_buscables VALUES (23, 'documentos_encargantes.NIF', NULL, NULL, 0);
INSERT INTO tipos_criterios_entidades_buscables VALUES (24, 'Expedientes.Expediente_Codigo', NULL, NULL, 0);
INSERT INTO tipos_entidades_criterios VALUES (2, 21, NULL, 1);
INSERT INTO tipos_entidades_criterios VALUES (2, 22, 'A', 1);
INSERT INTO tipos_entidades_criterios VALUES (2, 23, NULL, 1);
INSERT INTO tipos_entidades_criterios VALUES (2, 24, 'N', 1);
INSERT INTO tipos_entidades_buscables_por_filtros_predefinidos VALUES (2, 'Expediente_Codigo;Titulo_Expediente;Titulo;Fecha_Entrada;Fecha_Visado;');
-- Encargantes (5): NIF, name (of the person or the organism).
INSERT INTO tipos_criterios_entidades_buscables VALUES (51, 'datos_entidades_entidades.nif', NULL, NULL, 0);
INSERT INTO tipos_criterios_entidades_buscables VALUES (52, 'nombre', NULL, NULL, 0);
INSERT INTO tipos_entidades_criterios VALUES (5, 51, 'N', 1);
INSERT INTO tipos_entidades_criterios VALUES (5, 52, 'A', 1);
INSERT INTO tipos_entidades_buscables_por_filtros_predefinidos VALUES (5, 'nombre;nif;');
-- Personas (10): NIF, name.
INSERT INTO tipos_criterios_entidades_buscables VALUES (101, 'DATOS_ENTIDADES_Entidades.NIF', NULL, NULL, 0);
INSERT INTO tipos_criterios_entidades_buscables VALUES (102, 'DATOS_ENTIDADES_Personas.Nombre;DATOS_ENTIDADES_Personas.Apellido1;DATOS_ENTIDADES_Personas.Apellido2', NULL, NULL, 0);
INSERT INTO tipos_entidades_criterios VALUES (10, 101, 'N', 1);
INSERT INTO tipos_entidades_criterios VALUES (10, 102, 'A', 1);
INSERT INTO tipos_entidades_buscables_por_filtros_predefinidos VALUES (10, 'Nombre;NIF;domicilio;Municipio;Telefono;');
-- Organismos (11): NIF, name.
INSERT INTO tipos_criterios_entidades_buscables VALUES (111, 'DATOS_ENTIDADES_Entidades.NIF', NULL, NULL, 0);
INSERT INTO tipos_criterios_entidades_buscables VALUES (112, 'DATOS_ENTIDADES_Organismos.Nombre', NULL, NULL, 0);
INSERT INTO tipos_entidades_criterios VALUES (11, 111, 'N', 1);
INSERT INTO tipos_entidades_criterios VALUES (11, 112, 'A', 1);
INSERT INTO tipos_entidades_buscables_por_filtros_predefinidos VALUES (11, 'Nombre;NIF;TipoOrganismo;');
-- Profesionales (15), the other technicians: NIF, name.
INSERT INTO tipos_criterios_entidades_buscables VALUES (151, 'datos_entidades_entidades.NIF', NULL, NULL, 0);
INSERT INTO tipos_criterios_entidades_buscables VALUES (152, 'nombre', NULL, NULL, 0);
INSERT INTO tipos_entidades_criterios VALUES (15, 151, 'N', 1);
INSERT INTO tipos_entidades_criterios VALUES (15, 152, 'A', 1);
INSERT INTO tipos_entidades_buscables_por_filtros_predefinidos VALUES (15, 'nombre;NIF;Tipo;Encargante;Arquitecto;Profesional;');

-- The start panel's recent documents leave out the cancelled ones (037 EstructuraDocumental.DameDocumentosRecientesParaInicioTorneRa).
ALTER TABLE Documentos ADD Anulado BIT;
-- and its lists of documents by state, with the date each state began (Documento.DameDocumentosCuyoEstado).
ALTER TABLE Estados_Documentos ADD Fecha_Inicial DATETIME;
-- The documentation each document group holds (read by the main window's cache at its start; 021 Actualizaciones adds
-- Permite_Anexar_Archivos and Permite_Anexar_Fases_Temporales when they are missing).
CREATE TABLE TIPOS_Grupos_Documentales_Documentacion (
    Id_Grupo_Documental INTEGER NOT NULL,
    Id_Documentacion INTEGER NOT NULL,
    Id_Documentacion_Padre INTEGER,
    Nivel_Documentacion INTEGER,
    Opcional BIT,
    Visible BIT,
    Orden INTEGER,
    Archivo_Requerido BIT,
    Carpeta_Contraida BIT,
    Firma_Homogenea BIT,
    Firma_Parametrizada BIT,
    Id_Tipo_Sello INTEGER,
    Mostrar_En_Certificado BIT,
    Numero_Maximo_Archivos_Permitidos INTEGER,
    Proporcion_Tamanho_Maximo_Archivos DOUBLE,
    Permitir_Archivos_No_Firmados BIT,
    Permitir_Archivos_Protegidos BIT,
    Requiere_Firma_Tortafen BIT,
    Permite_Anexar_Archivos BYTE,
    Permite_Anexar_Fases_Temporales BYTE,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME,
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50),
    CONSTRAINT PK_TIPOS_Grupos_Documentales_Documentacion PRIMARY KEY (Id_Grupo_Documental, Id_Documentacion)
);
-- The languages the user can pick as predefined (Valores de usuario), by the ids of Generic's LanguagesClass.
CREATE TABLE Tipos_idiomas (
    id_idioma INTEGER NOT NULL PRIMARY KEY,
    Nombre VARCHAR(50)
);
INSERT INTO Tipos_idiomas VALUES (1, 'Castellano');
INSERT INTO Tipos_idiomas VALUES (2, 'Galego');
-- The payment channels, by language (Valores de usuario: the predefined one).
CREATE TABLE Tipos_canales_operaciones (
    id_canal INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE Tipos_canales_operaciones_Idiomas (
    id_canal INTEGER NOT NULL,
    id_Idioma INTEGER NOT NULL,
    nombre VARCHAR(100),
    Descripcion VARCHAR(255),
    PRIMARY KEY (id_canal, id_Idioma)
);
-- The college's type tables that this file holds before the first synchronisation: the cache (CacheBDCliente)
-- updates them from the server's rows changed since this date.
INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('DATOS_ENTIDADES_Colegios_Delegaciones', '2000-01-01');
INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('TIPOS_Canales_Operaciones', '2000-01-01');
INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('TIPOS_Canales_Operaciones_Idiomas', '2000-01-01');
-- Certificados (Administración, for userwebcall): the renewal certificate waiting for each entity.
CREATE TABLE Certificados_Renovacion (
    Id_Entidad INTEGER NOT NULL,
    NombreContenedor VARCHAR(255),
    Numero_Serie VARCHAR(100),
    Id_Autoridad_Certificacion INTEGER,
    Fecha_Inicio_Validez DATETIME,
    Fecha_Fin_Validez DATETIME,
    Id_Tipo_Uso_Certificado INTEGER,
    Ruta_Certificado VARCHAR(255),
    Password VARCHAR(100),
    Ultima_Modificacion_Fecha DATETIME,
    Ultima_Modificacion_Usuario VARCHAR(50)
);
-- The type tables that the check before a new case file (032 Utilidades.ComprobarNuevasTablasTipos) reads, with the
-- plainest rows it asks for: group 205, a title with Solo_Modificados, singular element 14, a use in force.
CREATE TABLE Tipos_Usos_Supervision_Tecnica (
    Id_Uso INTEGER NOT NULL PRIMARY KEY,
    Esfuerzo_Minimo DOUBLE,
    MsMinimo DOUBLE,
    MsMaximo DOUBLE,
    Factor_Escala DOUBLE,
    Uso_Edificacion BIT,
    Seguridad BIT,
    Orden INTEGER,
    Visible BIT,
    Id_Version INTEGER,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE Tipos_Usos_Supervision_Tecnica_Idiomas (
    Id_Uso INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255),
    Nombre_Corto VARCHAR(50)
);
CREATE TABLE Tipos_Coeficientes_Calculo_Complejidad (
    Id_Coeficiente INTEGER NOT NULL PRIMARY KEY,
    Coeficiente DOUBLE
);
-- The rest of the types that the technical data screen's complexity calculation loads (032 CalculoComplejidad.CargaDataSetTipos);
-- the title's values (its fixed complexity, as TIPOS_Documentos_Titulos gives it); with no row for a coefficient, its values are 0.
CREATE TABLE Tipos_Baremacion_Motivos_Honorarios_Manuales (
    Id_Motivo INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE Tipos_Baremacion_Motivos_Honorarios_Manuales_Idiomas (
    Id_Motivo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255)
);
CREATE TABLE Tipos_Documentos_Titulos_Complejidad_Valores (
    Id_Tipo_Documento_Titulo INTEGER NOT NULL PRIMARY KEY,
    Dificultad_Fija BIT,
    Dificultad DOUBLE,
    Requiere_Superficies BIT,
    Permite_Documentacion_Previa_Visada BIT,
    Permite_Cambio_Uso BIT,
    Ocultar_Tipo_Obra BIT,
    Proporcion_PE DOUBLE,
    Coeficiente_Precio DOUBLE,
    Id_Multiplicador_Complejidad INTEGER
);
INSERT INTO Tipos_Documentos_Titulos_Complejidad_Valores VALUES (1, 1, 1, 0, 0, 0, 0, 0, 1, 1);
CREATE TABLE Tipos_Usos_Supervision_Tecnica_Intervalos (
    Id_Uso INTEGER NOT NULL
);
CREATE TABLE TIPOS_Baremacion_Plantas (
    Id_Tipo_Planta INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Baremacion_Plantas_Idiomas (
    Id_Tipo_Planta INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255)
);
CREATE TABLE Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores (
    Id_Multiplicador_Complejidad INTEGER NOT NULL,
    Multiplicador_Complejidad DOUBLE,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
-- The price per unit of complexity in force for the title's multiplier (032 CalculoComplejidad.Calcula_Complejidad_Documento; none gives a price of 0).
INSERT INTO Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores VALUES (1, 100, '2000-01-01', '2100-01-01');
CREATE TABLE Tipos_Elementos_Singulares (
    Id_Elemento_Singular INTEGER NOT NULL PRIMARY KEY,
    Ordinal INTEGER,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
-- What a singular element adds to the complexity (the technical data screen's elements, 037 DatosTecnicos.GetDocumentoSuperficies).
ALTER TABLE Tipos_Elementos_Singulares ADD Valor DOUBLE;
CREATE TABLE Tipos_Elementos_Singulares_Idiomas (
    Id_Elemento_Singular INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255)
);
CREATE TABLE Tipos_Documentacion_Parcial (
    Id_Documentacion_Parcial INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
-- Its share of the calculation and its ceiling, which the technical data screen reads (037 DatosTecnicos.GetTiposDocumentacionParcial).
ALTER TABLE Tipos_Documentacion_Parcial ADD Porcentaje DOUBLE;
ALTER TABLE Tipos_Documentacion_Parcial ADD Maximo DOUBLE;
CREATE TABLE Tipos_Documentacion_Parcial_Idiomas (
    Id_Documentacion_Parcial INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255)
);
CREATE TABLE Tipos_Reformas_Parciales (
    Id_Reforma_Parcial INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE Tipos_Reformas_Parciales_Idiomas (
    Id_Reforma_Parcial INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255)
);
CREATE TABLE Tipos_Reformas_Parciales_Instalaciones (
    Id_Reforma_Parcial_Instalacion INTEGER NOT NULL PRIMARY KEY,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE Tipos_Reformas_Parciales_Instalaciones_Idiomas (
    Id_Reforma_Parcial_Instalacion INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255)
);
CREATE TABLE Tipos_Documentos_Titulos_Baremacion (
    Id_Tipo_Documento_Titulo INTEGER NOT NULL PRIMARY KEY,
    Calcula_Precio BIT
);
-- A title's pricing method in force (032 Utilidades.ComprobarHayMetodoPlantillaParaCalculoPrecio, FormDatosTecnicosOtrosTrabajos).
ALTER TABLE Tipos_Documentos_Titulos_Baremacion ADD Id_Metodo_Baremacion INTEGER;
ALTER TABLE Tipos_Documentos_Titulos_Baremacion ADD Fecha_Inicial DATETIME;
ALTER TABLE Tipos_Documentos_Titulos_Baremacion ADD Fecha_Final DATETIME;
CREATE TABLE Tipos_Estructura_Documental_Observaciones_Motivos (
    Id_Motivo INTEGER NOT NULL PRIMARY KEY,
    Tipo INTEGER,
    Descripcion VARCHAR(255)
);
-- The motives of a visa communication (Tipo 1) and of an urgent visa (Tipo 2, motive 7, which 037 ConsultasEstructuras
-- dbCmdSelectDocumentoObservaciones tells urgent notes by) with their names per language, as the
-- communication box lists them (032 FormComunicacionesVisadoCode.CargarTiposMotivos, CacheBDCliente.DameTablaEnIdioma).
ALTER TABLE Tipos_Estructura_Documental_Observaciones_Motivos ADD Fecha_Inicial DATETIME;
ALTER TABLE Tipos_Estructura_Documental_Observaciones_Motivos ADD Fecha_Final DATETIME;
CREATE TABLE Tipos_Estructura_Documental_Observaciones_Motivos_Idiomas (
    Id_Motivo INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255),
    PRIMARY KEY (Id_Motivo, Id_Idioma)
);
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos (Id_Motivo, Tipo, Descripcion, Fecha_Inicial) VALUES (1, 1, 'Subsanación de deficiencias', '2000-01-01');
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos (Id_Motivo, Tipo, Descripcion, Fecha_Inicial) VALUES (2, 1, 'Modificación de documentación', '2000-01-01');
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos (Id_Motivo, Tipo, Descripcion, Fecha_Inicial) VALUES (3, 1, 'Aclaración técnica', '2000-01-01');
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos (Id_Motivo, Tipo, Descripcion, Fecha_Inicial) VALUES (7, 2, 'Visado urgente', '2000-01-01');
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos_Idiomas (Id_Motivo, Id_Idioma, Nombre) VALUES (1, 1, 'Subsanación de deficiencias');
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos_Idiomas (Id_Motivo, Id_Idioma, Nombre) VALUES (1, 2, 'Emenda de deficiencias');
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos_Idiomas (Id_Motivo, Id_Idioma, Nombre) VALUES (2, 1, 'Modificación de documentación');
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos_Idiomas (Id_Motivo, Id_Idioma, Nombre) VALUES (2, 2, 'Modificación de documentación');
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos_Idiomas (Id_Motivo, Id_Idioma, Nombre) VALUES (3, 1, 'Aclaración técnica');
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos_Idiomas (Id_Motivo, Id_Idioma, Nombre) VALUES (3, 2, 'Aclaración técnica');
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos_Idiomas (Id_Motivo, Id_Idioma, Nombre) VALUES (7, 1, 'Visado urgente');
INSERT INTO Tipos_Estructura_Documental_Observaciones_Motivos_Idiomas (Id_Motivo, Id_Idioma, Nombre) VALUES (7, 2, 'Visado urxente');
CREATE TABLE TIPOS_Documentacion (
    Id_Documentacion INTEGER NOT NULL PRIMARY KEY,
    Alias_Contenido_Nombre_Archivo VARCHAR(255),
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
ALTER TABLE TIPOS_Documentos_Titulos ADD Multiplicador_Complejidad DOUBLE;
ALTER TABLE TIPOS_Documentos_Titulos ADD Tramitacion_Exclusiva_Fisica BIT;
ALTER TABLE TIPOS_Documentos_Titulos ADD Dificultad_Fija DOUBLE;
ALTER TABLE TIPOS_Documentos_Titulos ADD Id_Multiplicador_Complejidad INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Requiere_Superficies BIT;
ALTER TABLE TIPOS_Documentos_Titulos ADD Permite_Cambio_Uso BIT;
ALTER TABLE TIPOS_Documentos_Titulos ADD Ocultar_Tipo_Obra BIT;
-- The document form's lists (FormDocumentos): the titles always offered, the procedures a document is visaed by
-- (ComponentesDeServidor.Constantes.tiposTramite).
ALTER TABLE TIPOS_Documentos_Titulos ADD Siempre_Activo_Estudio BIT;
CREATE TABLE TIPOS_Documentos_VisadoTramite (
    Id_Visado_Tramite INTEGER NOT NULL PRIMARY KEY,
    Descripcion VARCHAR(100),
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Documentos_VisadoTramite_Idiomas (
    Id_Visado_Tramite INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(100),
    CONSTRAINT PK_TIPOS_Documentos_VisadoTramite_Idiomas PRIMARY KEY (Id_Visado_Tramite, Id_Idioma)
);
INSERT INTO TIPOS_Documentos_VisadoTramite (Id_Visado_Tramite, Descripcion, Fecha_Inicial) VALUES (0, 'Visado', '2000-01-01');
INSERT INTO TIPOS_Documentos_VisadoTramite_Idiomas (Id_Visado_Tramite, Id_Idioma, Nombre) VALUES (0, 1, 'Visado');
ALTER TABLE Tipos_Wizard_Documentos_Grupos_Tematicos ADD Correcciones_Basicas_Es_Nuevo BIT;
ALTER TABLE Tipos_Documentos_Funciones_Colegiados ADD Equivalencia_Nuevas_Funciones INTEGER;
ALTER TABLE Tipos_Documentos_Funciones_Colegiados ADD Equivalencia_Nuevas_Funciones_Codigo VARCHAR(50);
-- A new function (30 and above) stands for itself (037's PreparaTablaConFuncionesDeColegiadoEnExpediente reads it).
UPDATE Tipos_Documentos_Funciones_Colegiados SET Equivalencia_Nuevas_Funciones = id_Funcion, Equivalencia_Nuevas_Funciones_Codigo = Codigo WHERE id_Funcion >= 30;
INSERT INTO Tipos_Usos_Supervision_Tecnica (Id_Uso, Orden, Visible, Id_Version, Fecha_Inicial) VALUES (1, 1, 1, 1, '2000-01-01');
INSERT INTO Tipos_Usos_Supervision_Tecnica_Idiomas (Id_Uso, Id_Idioma, Nombre, Nombre_Corto) VALUES (1, 1, 'Vivienda', 'VIV');
INSERT INTO Tipos_Elementos_Singulares (Id_Elemento_Singular, Ordinal, Fecha_Inicial) VALUES (14, 1, '2000-01-01');
INSERT INTO Tipos_Elementos_Singulares_Idiomas (Id_Elemento_Singular, Id_Idioma, Nombre) VALUES (14, 1, 'Ninguno');
INSERT INTO Tipos_Trabajos_Usos (Id_Tipo_Trabajo_Uso, fecha_inicio_Aplicacion, fecha_fin_aplicacion) VALUES (1, '2000-01-01', '2099-12-31');
INSERT INTO Tipos_Trabajos_Usos_Idiomas (ID, Id_Tipo_Trabajo_Uso, nombre, orden, Visible, Id_Idioma) VALUES (1, 1, 'Residencial', 1, '1', 1);
INSERT INTO TIPOS_Grupos_Documentales_Documentacion (Id_Grupo_Documental, Id_Documentacion, Nivel_Documentacion, Visible, Orden, Fecha_Inicial) VALUES (205, 1, 1, 1, 1, '2000-01-01');
INSERT INTO TIPOS_Documentacion (Id_Documentacion, Fecha_Inicial) VALUES (1, '2000-01-01');
INSERT INTO TIPOS_Documentacion_Idiomas (Id_Documentacion, Id_Idioma, Nombre) VALUES (1, 1, 'Memoria');
-- A new document's basic folders (EstructuraDocumentalBBDD.DameEstructuraSegunTipo, run when its node first opens): the
-- groups of each document type and what their folders allow; Memoria's group 205 for type 1.
ALTER TABLE TIPOS_Documentos_Grupos_Documentales ADD Modalidad_Presentacion INTEGER;
ALTER TABLE TIPOS_Documentos_Grupos_Documentales ADD Fecha_Inicial DATETIME;
ALTER TABLE TIPOS_Documentos_Grupos_Documentales ADD Fecha_Final DATETIME;
CREATE TABLE TIPOS_Grupos_Documentales (
    Id_Grupo_Documental INTEGER NOT NULL PRIMARY KEY,
    Observaciones VARCHAR(255),
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE TIPOS_Grupos_Documentales_Idiomas (
    Id_Grupo_Documental INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255)
);
ALTER TABLE TIPOS_Documentacion ADD Formato_Digital BIT;
ALTER TABLE TIPOS_Documentacion ADD Formato_Fisico BIT;
ALTER TABLE TIPOS_Grupos_Documentales_Documentacion ADD Firma_Arquitectos BIT;
ALTER TABLE TIPOS_Grupos_Documentales_Documentacion ADD Firma_Otros_Tecnicos BIT;
ALTER TABLE TIPOS_Grupos_Documentales_Documentacion ADD Descripcion_Contenido_Carpeta VARCHAR(255);
-- How a folder's files are stamped: Envío completo leaves out of the signature check the folders stamped never (0) or only without the member's signature (2) (037 EstructuraDocumentalv2.dTableCarpetasSinSello).
ALTER TABLE TIPOS_Grupos_Documentales_Documentacion ADD Modalidad_Sellado INTEGER;
ALTER TABLE TIPOS_Grupos_Documentales_Documentacion_Funciones ADD Fecha_Final DATETIME;
ALTER TABLE TIPOS_Grupos_Documentales_Documentacion_Funciones ADD Aplicacion_Modificados BIT;
INSERT INTO TIPOS_Documentos_Grupos_Documentales (Id_Tipo_Documento, Id_Grupo_Documental, Fecha_Inicial) VALUES (1, 205, '2000-01-01');
INSERT INTO TIPOS_Grupos_Documentales (Id_Grupo_Documental, Fecha_Inicial) VALUES (205, '2000-01-01');
INSERT INTO TIPOS_Grupos_Documentales_Idiomas (Id_Grupo_Documental, Id_Idioma, Nombre) VALUES (205, 1, 'Documentación');
INSERT INTO TIPOS_Grupos_Documentales_Documentacion_Idiomas (Id_Grupo_Documental, Id_Documentacion, Id_Idioma, Nombre) VALUES (205, 1, 1, 'Memoria');
-- A title's work (the document form's CambioTitulo) and the municipalities it is valid in (Documento.bCompruebaDocumentoValidoEnMunicipio).
ALTER TABLE TIPOS_Documentos_Titulos ADD Id_Tipo_Trabajo INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Valido_En_Municipios VARCHAR(255);
-- Whether a title is mandatory (the document's members' form, Documento.bDocumentoObligatorio) and has a fixed price.
ALTER TABLE TIPOS_Documentos_Titulos ADD Obligatorio INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Precio_Fijo INTEGER;
-- The rest of a title's row, as the document form reads it (Consultas.dbCmdSelectDocumentoTipoDocumento: tdt.*).
ALTER TABLE TIPOS_Documentos_Titulos ADD Descripcion VARCHAR(255);
ALTER TABLE TIPOS_Documentos_Titulos ADD Barema INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Visa INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Devenga INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Sella INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD VisaAdm INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Genera_Certificado INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Prioridad INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Genera_Copias INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Precio DOUBLE;
ALTER TABLE TIPOS_Documentos_Titulos ADD Dificultad DOUBLE;
ALTER TABLE TIPOS_Documentos_Titulos ADD Proporcion_PE DOUBLE;
ALTER TABLE TIPOS_Documentos_Titulos ADD Coeficiente_Precio DOUBLE;
ALTER TABLE TIPOS_Documentos_Titulos ADD Siempre_Activo_Gestion BIT;
ALTER TABLE TIPOS_Documentos_Titulos ADD Avisos_Registro INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Avisos_Economicos INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Custodia INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Visado INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Visible_Administracion INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Mostrar_En_Certificado_Obras_Tramitadas INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Necesita_Cumplir_Politica_Firma INTEGER;
ALTER TABLE TIPOS_Documentos_Titulos ADD Ordinal_Fase INTEGER;
INSERT INTO TIPOS_Documentos_Titulos (Id_Tipo_Documento_Titulo, Solo_Modificados, Dificultad_Fija, Fecha_Inicial, Id_Tipo_Trabajo, Barema) VALUES (1, 1, 1, '2000-01-01', 1, 0);
-- The Proyecto básico goes through visado: Envío completo asks for its files (Documento.ObtenerVisabilidadDelDocumento).
UPDATE TIPOS_Documentos_Titulos SET Visa = 1 WHERE Id_Tipo_Documento_Titulo = 1;
-- Its technical data (032 FormDatosTecnicosCode.ComprobarComplejidadYPrecioFijos, RellenarControles): no fixed price, its fixed complexity 1,
-- no share of the budget (so no surfaces required), the kind of work shown, no change of use.
UPDATE TIPOS_Documentos_Titulos SET Precio_Fijo = 0, Dificultad = 1, Proporcion_PE = 0, Coeficiente_Precio = 1, Requiere_Superficies = 0, Permite_Cambio_Uso = 0, Ocultar_Tipo_Obra = 0 WHERE Id_Tipo_Documento_Titulo = 1;
INSERT INTO TIPOS_Documentos_Titulos_Idiomas (Id_Tipo_Documento_Titulo, id_idioma, Nombre) VALUES (1, 1, 'Proyecto básico');
-- The new case file's form (032 FormExpediente): the building phases of its bar and the kinds of client of its tree.
CREATE TABLE Tipos_Fases_Edificacion (
    Id_Fase INTEGER NOT NULL PRIMARY KEY,
    Es_Fase BIT,
    Orden INTEGER,
    Fecha_Inicial DATETIME,
    Fecha_Final DATETIME
);
CREATE TABLE Tipos_Fases_Edificacion_Idiomas (
    Id_Fase INTEGER NOT NULL,
    Id_Idioma INTEGER NOT NULL,
    Nombre VARCHAR(255),
    Nombre_Corto VARCHAR(50)
);
-- The phases a new document of each title gets, through their groups (Documento.InsertarFasesSegunDocumentoTitulo).
CREATE TABLE Tipos_Fases_Edificacion_Grupos (
    Id_Grupo INTEGER NOT NULL,
    Id_Fase INTEGER NOT NULL,
    PRIMARY KEY (Id_Grupo, Id_Fase)
);
CREATE TABLE Tipos_Documentos_Titulos_Grupos_Fases_Edificacion (
    Id_Tipo_Documento_Titulo INTEGER NOT NULL,
    Id_Grupo INTEGER NOT NULL,
    PRIMARY KEY (Id_Tipo_Documento_Titulo, Id_Grupo)
);
INSERT INTO tipos_encargantes (id_tipo, nivel1, nivel2) VALUES (1, 1, NULL);
INSERT INTO tipos_encargantes (id_tipo, nivel1, nivel2) VALUES (2, 1, 1);
INSERT INTO tipos_encargantes_idiomas (id_tipo, id_idioma, nombre) VALUES (1, 1, 'Privado');
INSERT INTO tipos_encargantes_idiomas (id_tipo, id_idioma, nombre) VALUES (2, 1, 'Particular');
-- and the typologies of its tree (three levels: nivel1, nivel2, nivel3).
CREATE TABLE tipos_expedientes_tipologias (
    id_tipologia INTEGER NOT NULL PRIMARY KEY,
    nivel1 INTEGER,
    nivel2 INTEGER,
    nivel3 INTEGER
);
-- The typologies in force, which the technical data screen reads for the case file's (032 FormDatosTecnicosCode.sQueryTiposDeTipologia).
ALTER TABLE tipos_expedientes_tipologias ADD Fecha_Final DATETIME;
CREATE TABLE tipos_expedientes_tipologias_idiomas (
    id_tipologia INTEGER NOT NULL,
    id_idioma INTEGER NOT NULL,
    nombre VARCHAR(255)
);
INSERT INTO tipos_expedientes_tipologias (id_tipologia, nivel1, nivel2, nivel3) VALUES (1, 1, NULL, NULL);
INSERT INTO tipos_expedientes_tipologias (id_tipologia, nivel1, nivel2, nivel3) VALUES (2, 1, 1, NULL);
INSERT INTO tipos_expedientes_tipologias (id_tipologia, nivel1, nivel2, nivel3) VALUES (3, 1, 1, 1);
INSERT INTO tipos_expedientes_tipologias_idiomas (id_tipologia, id_idioma, nombre) VALUES (1, 1, 'Residencial');
INSERT INTO tipos_expedientes_tipologias_idiomas (id_tipologia, id_idioma, nombre) VALUES (2, 1, 'Vivienda');
INSERT INTO tipos_expedientes_tipologias_idiomas (id_tipologia, id_idioma, nombre) VALUES (3, 1, 'Unifamiliar');
-- The kinds of address of each kind of record (the case file's addresses: FormDirecciones).
ALTER TABLE TIPOS_Domicilios ADD Fecha_Inicial DATETIME;
ALTER TABLE TIPOS_Domicilios ADD Fecha_Final DATETIME;
CREATE TABLE TIPOS_Domicilios_Agrupados (
    Id_Tipo_Domicilio INTEGER NOT NULL,
    Id_Agrupador_De_Tipos INTEGER NOT NULL
);
INSERT INTO TIPOS_Domicilios (Id_Tipo_Domicilio, Fecha_Inicial) VALUES (3, '2000-01-01');
INSERT INTO TIPOS_Domicilios_Idiomas (Nombre, Id_Tipo_Domicilio, id_idioma) VALUES ('Emplazamiento', 3, 1);
INSERT INTO TIPOS_Domicilios_Idiomas (Nombre, Id_Tipo_Domicilio, id_idioma) VALUES ('Emprazamento', 3, 2);
INSERT INTO TIPOS_Domicilios_Agrupados (Id_Tipo_Domicilio, Id_Agrupador_De_Tipos) VALUES (3, 1);
-- An encargante's address is particular (SolteVan.ComponentesDeServidor.Constantes.TiposDomicilios, AgrupadoresTipos).
INSERT INTO TIPOS_Domicilios (Id_Tipo_Domicilio, Fecha_Inicial) VALUES (1, '2000-01-01');
INSERT INTO TIPOS_Domicilios_Idiomas (Nombre, Id_Tipo_Domicilio, id_idioma) VALUES ('Particular', 1, 1);
INSERT INTO TIPOS_Domicilios_Idiomas (Nombre, Id_Tipo_Domicilio, id_idioma) VALUES ('Particular', 1, 2);
INSERT INTO TIPOS_Domicilios_Agrupados (Id_Tipo_Domicilio, Id_Agrupador_De_Tipos) VALUES (1, 3);
-- The architect's card's addresses (026 MenuEditarDirecciones opens FormDirecciones with AgrupadoresTipos.Colegio): the
-- kinds the form names (ID_TIPO_DOMICILIO_PARTICULAR, its default, and ID_TIPO_DOMICILIO_ESTUDIO).
INSERT INTO TIPOS_Domicilios (Id_Tipo_Domicilio, Fecha_Inicial) VALUES (2, '2000-01-01');
INSERT INTO TIPOS_Domicilios_Idiomas (Nombre, Id_Tipo_Domicilio, id_idioma) VALUES ('Estudio', 2, 1);
INSERT INTO TIPOS_Domicilios_Idiomas (Nombre, Id_Tipo_Domicilio, id_idioma) VALUES ('Estudo', 2, 2);
INSERT INTO TIPOS_Domicilios_Agrupados (Id_Tipo_Domicilio, Id_Agrupador_De_Tipos) VALUES (1, 8);
INSERT INTO TIPOS_Domicilios_Agrupados (Id_Tipo_Domicilio, Id_Agrupador_De_Tipos) VALUES (2, 8);
-- A person's and an organism's addresses are particular too (their cards' Editar direcciones: AgrupadoresTipos Persona, Organismo).
INSERT INTO TIPOS_Domicilios_Agrupados (Id_Tipo_Domicilio, Id_Agrupador_De_Tipos) VALUES (1, 4);
INSERT INTO TIPOS_Domicilios_Agrupados (Id_Tipo_Domicilio, Id_Agrupador_De_Tipos) VALUES (1, 7);

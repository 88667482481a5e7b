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
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (0, 'Secuencias', 1);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (1, 'WorkFlowComprobar', 0);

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
    Ultima_Modificacion_Fecha DATETIME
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
-- The searches users keep (SolteVan.ComponentesDeServidor.FiltrosPredefinidosServidor), counter 1.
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

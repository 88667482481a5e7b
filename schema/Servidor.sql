-- The college's server database (SQL Server): the tables and columns the programs' queries use.
-- Run as it stands (sqlcmd -i Servidor.sql); statements end with ';' at the end of a line.
-- Audit columns (Ultima_Modificacion_Usuario, Ultima_Modificacion_Fecha) go with the setting AuditColumnsPresent.

-- Counters (Generic.Databases.Sequences); the counter of row 0 is the last Id_Secuencia given out.
CREATE TABLE Secuencias (
    Id_Secuencia int NOT NULL PRIMARY KEY,
    Descripcion_Secuencia nvarchar(100) NOT NULL UNIQUE,
    Cuenta_Actual int NOT NULL
);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (0, 'Secuencias', 1);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (1, 'WorkFlowComprobar', 0);

-- Members called by id (Generic.Databases.StoredMembersManager) and their parameters.
CREATE TABLE TIPOS_LLAMADAS_DINAMICAS_PARAMETROS_CODIGO_FUENTE (
    Id_Tipo_Parametro int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL
);
CREATE TABLE LLAMADAS_DINAMICAS_CODIGO_FUENTE (
    Id_Miembro int NOT NULL PRIMARY KEY,
    Ensamblado nvarchar(255) NOT NULL,
    Clase nvarchar(255) NOT NULL,
    Miembro nvarchar(255) NOT NULL
);
CREATE TABLE LLAMADAS_DINAMICAS_PARAMETROS_CODIGO_FUENTE (
    Id_Metodo int NOT NULL REFERENCES LLAMADAS_DINAMICAS_CODIGO_FUENTE (Id_Miembro),
    Id_Parametro int NOT NULL,
    Orden int NOT NULL,
    Id_Tipo_Parametro int NULL REFERENCES TIPOS_LLAMADAS_DINAMICAS_PARAMETROS_CODIGO_FUENTE (Id_Tipo_Parametro),
    Valores nvarchar(255) NULL,
    PRIMARY KEY (Id_Metodo, Id_Parametro)
);

-- Workflow (Generic.WorkFlow): processes, transitions between them, graphs of transitions.
CREATE TABLE WORKFLOW_Procesos (
    Id_Proceso int NOT NULL PRIMARY KEY,
    Nombre_Proceso nvarchar(100) NOT NULL
);
CREATE TABLE WORKFLOW_Transiciones (
    Id_Transicion int NOT NULL PRIMARY KEY,
    Id_Proceso_Origen int NOT NULL REFERENCES WORKFLOW_Procesos (Id_Proceso),
    Id_Proceso_Destino int NOT NULL REFERENCES WORKFLOW_Procesos (Id_Proceso)
);
CREATE TABLE WORKFLOW_Grafos (
    Id_Grafo int NOT NULL PRIMARY KEY,
    Nombre_Grafo nvarchar(100) NOT NULL
);
CREATE TABLE WORKFLOW_Grafos_Transiciones (
    Id_Grafo int NOT NULL REFERENCES WORKFLOW_Grafos (Id_Grafo),
    Id_Transicion int NOT NULL REFERENCES WORKFLOW_Transiciones (Id_Transicion),
    PRIMARY KEY (Id_Grafo, Id_Transicion)
);
-- Conditions of a transition and actions of a process (Id_Tipo_Accion 1 In, 2 Out, 3 Rollback): stored members.
CREATE TABLE WORKFLOW_Condiciones (
    Id_Transicion int NOT NULL REFERENCES WORKFLOW_Transiciones (Id_Transicion),
    Id_Metodo int NOT NULL REFERENCES LLAMADAS_DINAMICAS_CODIGO_FUENTE (Id_Miembro),
    PRIMARY KEY (Id_Transicion, Id_Metodo)
);
CREATE TABLE WORKFLOW_Acciones (
    Id_Proceso int NOT NULL REFERENCES WORKFLOW_Procesos (Id_Proceso),
    Id_Metodo int NOT NULL REFERENCES LLAMADAS_DINAMICAS_CODIGO_FUENTE (Id_Miembro),
    Id_Tipo_Accion int NOT NULL,
    Orden int NOT NULL,
    PRIMARY KEY (Id_Proceso, Id_Metodo, Id_Tipo_Accion)
);
CREATE TABLE WORKFLOW_Valores_Parametros_Condiciones (
    Id_Transicion int NOT NULL,
    Id_Metodo int NOT NULL,
    Id_Parametro int NOT NULL,
    Valor nvarchar(255) NULL,
    PRIMARY KEY (Id_Transicion, Id_Metodo, Id_Parametro)
);
CREATE TABLE WORKFLOW_Valores_Parametros_Acciones (
    Id_Proceso int NOT NULL,
    Id_Metodo int NOT NULL,
    Id_Parametro int NOT NULL,
    Valor nvarchar(255) NULL,
    PRIMARY KEY (Id_Proceso, Id_Metodo, Id_Parametro)
);
-- The stays of objects in processes: open while Fecha_Final is null; Procesar 0 keeps the engine off it.
CREATE TABLE WORKFLOW_Procesos_Objetos (
    Id_Objeto int NOT NULL,
    Id_Proceso int NOT NULL REFERENCES WORKFLOW_Procesos (Id_Proceso),
    Fecha_Inicial datetime NOT NULL,
    Fecha_Final datetime NULL,
    Procesar smallint NOT NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
-- The queue of objects the engine's thread checks, in Id_Orden_Proceso order.
CREATE TABLE WORKFLOW_Objetos_A_Comprobar (
    Id_Orden_Proceso int NOT NULL PRIMARY KEY,
    Id_Objeto int NOT NULL,
    Id_Grafo int NOT NULL
);
-- Undo paths: transitions in Orden order whose processes' Rollback actions are run.
CREATE TABLE WORKFLOW_Caminos_Deshacer (
    Id_Camino int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL
);
CREATE TABLE WORKFLOW_Transiciones_Caminos_Deshacer (
    Id_Camino int NOT NULL REFERENCES WORKFLOW_Caminos_Deshacer (Id_Camino),
    Id_Transicion int NOT NULL REFERENCES WORKFLOW_Transiciones (Id_Transicion),
    Orden int NOT NULL,
    PRIMARY KEY (Id_Camino, Orden)
);

-- Entities (SolteVan.ComponentesDeServidor.Entidad): persons and organisms, their NIF history, banks,
-- bank offices and accounts; counters 3 (entities) and Cuentas (bank accounts).
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (3, 'EntidadesExpedientes', 0);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (60, 'Cuentas', 0);
CREATE TABLE DATOS_ENTIDADES_Entidades (
    Id_Entidad int NOT NULL PRIMARY KEY,
    Id_Tipo_Entidad int NOT NULL,
    NIF nvarchar(20) NULL,
    Observaciones nvarchar(1000) NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE DATOS_ENTIDADES_Personas (
    Id_Entidad int NOT NULL PRIMARY KEY REFERENCES DATOS_ENTIDADES_Entidades (Id_Entidad),
    Nombre nvarchar(100) NULL,
    Apellido1 nvarchar(100) NULL,
    Apellido2 nvarchar(100) NULL,
    Fecha_Nacimiento datetime NULL,
    Sexo nvarchar(1) NULL,
    EsEmpleado bit NULL,
    EsArquitecto bit NULL,
    EsEncargante bit NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE DATOS_ENTIDADES_Organismos (
    Id_Entidad int NOT NULL PRIMARY KEY REFERENCES DATOS_ENTIDADES_Entidades (Id_Entidad),
    Nombre nvarchar(200) NULL,
    Id_Tipo_Organismo int NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE HISTO_NIF (
    Id_Entidad int NOT NULL REFERENCES DATOS_ENTIDADES_Entidades (Id_Entidad),
    NIF nvarchar(20) NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Fecha_Cambio datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE DATOS_ENTIDADES_Bancos (
    Id_Entidad_Banco int NOT NULL PRIMARY KEY REFERENCES DATOS_ENTIDADES_Organismos (Id_Entidad),
    Numero_Entidad nvarchar(4) NULL
);
CREATE TABLE DATOS_ENTIDADES_Bancos_Oficinas (
    Id_Entidad_Oficina int NOT NULL PRIMARY KEY REFERENCES DATOS_ENTIDADES_Organismos (Id_Entidad),
    Id_Entidad_Banco int NOT NULL REFERENCES DATOS_ENTIDADES_Bancos (Id_Entidad_Banco),
    Numero_Oficina nvarchar(4) NULL
);
CREATE TABLE DATOS_ENTIDADES_Cuentas_Bancarias (
    Id_Cuenta int NOT NULL PRIMARY KEY,
    Id_Entidad_Oficina int NOT NULL REFERENCES DATOS_ENTIDADES_Bancos_Oficinas (Id_Entidad_Oficina),
    Numero_Dc nvarchar(2) NULL,
    Numero_Cuenta nvarchar(20) NULL,
    Cuenta_Completa nvarchar(30) NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE DATOS_ENTIDADES_Entidades_Cuentas_Bancarias (
    Id_Entidad int NOT NULL REFERENCES DATOS_ENTIDADES_Entidades (Id_Entidad),
    Id_Cuenta int NOT NULL REFERENCES DATOS_ENTIDADES_Cuentas_Bancarias (Id_Cuenta),
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Entidad, Id_Cuenta)
);
-- Settings by name (SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo).
CREATE TABLE Preferencias (
    Atributo nvarchar(100) NOT NULL PRIMARY KEY,
    Valor nvarchar(255) NULL
);
-- Predefined texts (SolteVan.ComponentesDeServidor.TextosPredefinidos), counter 5; written by position.
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (5, 'TextosPredefinidos', 0);
CREATE TABLE Textos_Predefinidos (
    Id_Texto int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL,
    Texto ntext NULL,
    Id_Formato int NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);
CREATE TABLE Textos_Tipos_Textos (
    Id_Texto int NOT NULL REFERENCES Textos_Predefinidos (Id_Texto),
    Id_Tipo_Texto int NOT NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    PRIMARY KEY (Id_Texto, Id_Tipo_Texto)
);
-- The log of TorneRa's synchronisations with the server (SolteVan.ComponentesDeServidor.LogSincronizacion).
CREATE TABLE LogSincronizacion (
    Id_Entidad int NULL,
    Descripcion nvarchar(500) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Datos float NULL
);
-- Type tables with their names per language (closed once Fecha_Final is set), and the date each table
-- was last changed, which the clients' caches compare (SolteVan.ComponentesDeServidor.CacheBDServidor).
CREATE TABLE Tipos_Ultimas_Modificaciones (
    Id_Nombre_Tabla nvarchar(100) NOT NULL PRIMARY KEY,
    Ultima_Modificacion datetime NOT NULL
);
CREATE TABLE TIPOS_Mail (
    Id_Tipo_Mail int NOT NULL PRIMARY KEY,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TIPOS_Mail_Idiomas (
    Id_Tipo_Mail int NOT NULL REFERENCES TIPOS_Mail (Id_Tipo_Mail),
    Id_Idioma int NOT NULL,
    Nombre nvarchar(100) NULL,
    PRIMARY KEY (Id_Tipo_Mail, Id_Idioma)
);
-- The searches users keep (SolteVan.ComponentesDeServidor.FiltrosPredefinidosServidor), counter 1.
CREATE TABLE Filtros_Predefinidos (
    Id_Entidad_A_Buscar int NOT NULL,
    Id_Filtro int NOT NULL PRIMARY KEY,
    Id_Usuario nvarchar(50) NULL,
    Descripcion_Filtro nvarchar(255) NULL,
    Consulta ntext NULL,
    Consulta_Vista_Usuario ntext NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);

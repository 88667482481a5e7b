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

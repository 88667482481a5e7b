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

-- The college's server database (SQL Server): the tables and columns the programs' queries use.
-- Run as it stands (sqlcmd -i Servidor.sql); statements end with ';' at the end of a line.
-- Audit columns (Ultima_Modificacion_Usuario, Ultima_Modificacion_Fecha) go with the setting AuditColumnsPresent.

-- Counters (Generic.Databases.Sequences); the counter of row 0 is the last Id_Secuencia given out.
CREATE TABLE Secuencias (
    Id_Secuencia int NOT NULL PRIMARY KEY,
    Descripcion_Secuencia nvarchar(100) NOT NULL UNIQUE,
    Cuenta_Actual int NOT NULL
);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (0, 'Secuencias', 100);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (100, 'WorkFlowComprobar', 0);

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
    Ultima_Modificacion_Fecha datetime NULL,
    Id_Propietario int NULL,
    Id_Entidad_Colegial int NULL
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
    Id_Tipo_Persona int NULL,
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
    Numero_Oficina nvarchar(4) NULL,
    -- set when the bank's ficha closes the office (Banco.EliminarOficinaLogicamente)
    Fecha_Baja datetime NULL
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
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (1, 'FiltrosPredefinidos', 0);
-- The fields a search (predefined filters, FormFiltrosPredefinidos) can ask about, per searchable entity;
-- nombre_campo_real may name several columns separated by ';', searched together.
CREATE TABLE TIPOS_Criterios_Entidades_Buscables (
    Id_Criterio_Busqueda int NOT NULL PRIMARY KEY,
    Nombre_Campo_Real nvarchar(255) NOT NULL,
    Tabla_Maestra_De_Tipos nvarchar(100) NULL,
    Nombre_Id_En_Tabla_De_Tipos nvarchar(100) NULL,
    EsNumerico bit NOT NULL
);
CREATE TABLE TIPOS_Entidades_Criterios (
    Id_Entidad int NOT NULL,
    Id_Criterio_Busqueda int NOT NULL REFERENCES TIPOS_Criterios_Entidades_Buscables (Id_Criterio_Busqueda),
    Criterio_Por_Defecto bit NULL,
    Valido_En_Busqueda_Sencilla bit NULL,
    PRIMARY KEY (Id_Entidad, Id_Criterio_Busqueda)
);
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
-- A member's specialities, edited in the tables editor (Generic.DataManager.Client.TablesManager,
-- SolteVan.EvlaRex.Arquitectos.ConfiguracionABMsColegiado.ABMEspecialistas); Fecha_Baja set = deleted.
CREATE TABLE ARQ_Especialista (
    Id_Colegiado int NOT NULL,
    Num_Especialidad int NOT NULL,
    ID_Especialidad int NOT NULL,
    ID_Estatus_Especialista int NULL,
    Fecha_Alta datetime NOT NULL,
    Fecha_Baja datetime NULL,
    Fecha_Cambio_Estatus datetime NULL,
    PRIMARY KEY (Id_Colegiado, ID_Especialidad, Fecha_Alta)
);

-- Security (SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad): functionalities (each a power of two,
-- counter 4) with their names per language, users, the permissions users hold, the entities' certificates
-- (serial number, authority, validity, usage: 1 signing, 2 encryption, 4 authentication, summed), the studio's
-- authorised members and owners. The inserts without a column list follow these column orders.
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (4, 'TIPOSSEGFuncionalidades', 0);
CREATE TABLE TIPOS_SEG_Funcionalidades (
    Id_Funcionalidad int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(255) NULL,
    ClavePotenciaDeDos bigint NOT NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);
CREATE TABLE TIPOS_SEG_Funcionalidades_Idiomas (
    Id_Funcionalidad int NOT NULL REFERENCES TIPOS_SEG_Funcionalidades (Id_Funcionalidad),
    Id_Idioma int NOT NULL,
    Nombre nvarchar(255) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    PRIMARY KEY (Id_Funcionalidad, Id_Idioma)
);
CREATE TABLE SEG_Usuarios (
    Id_Nombre_Usuario nvarchar(50) NOT NULL PRIMARY KEY,
    Contrasena nvarchar(255) NULL,
    Id_Entidad int NULL,
    Activo bit NOT NULL,
    Id_Entidad_Delegacion int NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);
-- The delegations a user works for (Usuarios.ObtenerDatosUsuario).
CREATE TABLE SEG_Usuarios_Delegaciones (
    Id_Nombre_Usuario nvarchar(50) NOT NULL REFERENCES SEG_Usuarios (Id_Nombre_Usuario),
    Id_Entidad_Delegacion int NOT NULL,
    Activa bit NULL,
    PRIMARY KEY (Id_Nombre_Usuario, Id_Entidad_Delegacion)
);
CREATE TABLE SEG_Permisos (
    Id_Nombre_Usuario nvarchar(50) NOT NULL REFERENCES SEG_Usuarios (Id_Nombre_Usuario),
    Id_Funcionalidad int NOT NULL REFERENCES TIPOS_SEG_Funcionalidades (Id_Funcionalidad),
    Observaciones nvarchar(255) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    PRIMARY KEY (Id_Nombre_Usuario, Id_Funcionalidad)
);
CREATE TABLE Certificados (
    Id_Certificado int NOT NULL PRIMARY KEY,
    Id_Entidad int NOT NULL,
    NombreContenedor nvarchar(255) NULL,
    Numero_Serie nvarchar(100) NULL,
    Id_Autoridad_Certificacion int NULL,
    Fecha_Inicio_Validez datetime NULL,
    Fecha_Fin_Validez datetime NULL,
    Id_Tipo_Uso_Certificado int NULL,
    Ruta_Certificado nvarchar(255) NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
-- The certificate waiting to replace an entity's ones (FirmaDigital.DameCertificados/Renovar, the certificates screen).
CREATE TABLE Certificados_Renovacion (
    Id_Entidad int NOT NULL,
    NombreContenedor nvarchar(255) NULL,
    Numero_Serie nvarchar(100) NULL,
    Id_Autoridad_Certificacion int NULL,
    Fecha_Inicio_Validez datetime NULL,
    Fecha_Fin_Validez datetime NULL,
    Id_Tipo_Uso_Certificado int NULL,
    Ruta_Certificado nvarchar(255) NULL,
    Password nvarchar(100) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);
CREATE TABLE ARQ_Autorizados (
    Id_Colegiado int NULL,
    Id_Entidad int NOT NULL,
    EsPropietario bit NOT NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);

-- Members (SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto): the member row of an entity, its
-- statuses from a date on (habilitado, colegial, laboral, pagos), its attributes with the defaults of
-- TIPOS_ARQ_Atributos, the date of its last change, and the services it is subscribed to; counter 2.
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (2, 'ARQColegiados', 0);
CREATE TABLE ARQ_Colegiados (
    Id_Colegiado int NOT NULL PRIMARY KEY,
    Id_Entidad int NOT NULL REFERENCES DATOS_ENTIDADES_Entidades (Id_Entidad),
    Id_Colegiado_Actual int NULL,
    Id_Tipo_Colegiado int NOT NULL,
    Id_Ultima_Residencia int NULL,
    Fecha_Primera_Alta datetime NULL,
    Observaciones nvarchar(1000) NULL,
    NumConsejoSup nvarchar(50) NULL,
    Id_Colegio_Origen int NULL,
    Codigo_Origen nvarchar(50) NULL,
    Id_Gestion_Cobro int NULL,
    Extranjero bit NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);
CREATE TABLE ARQ_Estatus_Habilitado (
    Id_Colegiado int NOT NULL REFERENCES ARQ_Colegiados (Id_Colegiado),
    Fecha_Inicial datetime NOT NULL,
    Fecha_Final datetime NULL,
    Id_Estatus_Habilitado int NOT NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);
CREATE TABLE ARQ_Estatus_Colegial (
    Id_Colegiado int NOT NULL REFERENCES ARQ_Colegiados (Id_Colegiado),
    Fecha_Inicial datetime NOT NULL,
    Fecha_Final datetime NULL,
    Id_Residencia int NULL,
    Id_Tipo_Cambio int NULL,
    Id_Estatus_Colegial int NOT NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);
CREATE TABLE ARQ_Estatus_Laboral (
    Id_Colegiado int NOT NULL REFERENCES ARQ_Colegiados (Id_Colegiado),
    Fecha_Inicial datetime NOT NULL,
    Fecha_Final datetime NULL,
    Id_Estatus_Laboral int NOT NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);
CREATE TABLE ARQ_Estatus_Pagos (
    Id_Colegiado int NOT NULL REFERENCES ARQ_Colegiados (Id_Colegiado),
    Fecha_Inicial datetime NOT NULL,
    Fecha_Final datetime NULL,
    Id_Estatus_Pagos int NOT NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);
CREATE TABLE TIPOS_ARQ_Atributos (
    Id_Ambito int NOT NULL,
    Id_Atributo int NOT NULL,
    Valor_Defecto nvarchar(255) NULL,
    PRIMARY KEY (Id_Ambito, Id_Atributo)
);
CREATE TABLE ARQ_Atributos (
    Id_Colegiado int NOT NULL REFERENCES ARQ_Colegiados (Id_Colegiado),
    Id_Ambito int NOT NULL,
    Id_Atributo int NOT NULL,
    Valor nvarchar(255) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    PRIMARY KEY (Id_Colegiado, Id_Ambito, Id_Atributo)
);
CREATE TABLE ARQ_Colegiados_Ultima_Modificacion (
    Id_Colegiado int NOT NULL PRIMARY KEY,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Servicios (
    Id_Servicio int NOT NULL PRIMARY KEY,
    Grupo nvarchar(100) NULL,
    Servicio nvarchar(255) NULL
);
CREATE TABLE ARQ_Colegiados_Servicios (
    Id_Colegiado int NOT NULL REFERENCES ARQ_Colegiados (Id_Colegiado),
    Id_Servicio int NOT NULL REFERENCES Servicios (Id_Servicio),
    PRIMARY KEY (Id_Colegiado, Id_Servicio)
);

-- Economic management (011 SolteVan.ComponentesDeServidor.GestionEconomica): concepts, summaries, invoices.
CREATE TABLE Tipos_Conceptos_Economicos (
    Id_Tipo_Concepto int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(255) NULL,
    Identificador int NULL,
    Ano int NULL,
    Id_Delegacion int NULL,
    PorcentajeIva float NULL,
    Facturable_Tortafen bit NULL,
    Facturable_Externo bit NULL,
    Factura_EsSuplido bit NULL,
    Automatico bit NULL
);
CREATE TABLE Conceptos_Economicos (
    Id_Concepto int NOT NULL PRIMARY KEY,
    Id_Tipo_Concepto int NULL REFERENCES Tipos_Conceptos_Economicos (Id_Tipo_Concepto),
    Id_Entidad_Emisora int NULL,
    Id_Entidad_Destino int NULL,
    Descripcion nvarchar(255) NULL,
    Importe float NULL,
    Importe_Irpf float NULL,
    Iva float NULL,
    Estatus_Concepto nvarchar(1) NULL,
    Fecha datetime NULL,
    Id_Concepto_Relacionado int NULL,
    Id_Delegacion int NULL,
    Id_Delegacion_Economica int NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Conceptos_Economicos_Visado (
    Id_Concepto int NOT NULL PRIMARY KEY,
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL
);
CREATE TABLE Resumenes_Economicos (
    Id_Resumen int NOT NULL PRIMARY KEY,
    Importe float NULL,
    Fecha datetime NULL,
    Estatus_Resumen nvarchar(1) NULL,
    Id_Delegacion int NULL,
    Id_Canal int NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Resumenes_Externos (
    Id_Resumen_Externo int NOT NULL PRIMARY KEY REFERENCES Resumenes_Economicos (Id_Resumen),
    Id_Entidad_Colegiado int NULL,
    Id_Entidad_Encargante int NULL,
    Resumen_Num nvarchar(20) NULL
);
CREATE TABLE Resumenes_Tortafen_Liquidaciones (
    Id_Resumen_Tortafen int NOT NULL PRIMARY KEY REFERENCES Resumenes_Economicos (Id_Resumen),
    Id_Entidad_Colegiado int NULL,
    Liquidacion_Num nvarchar(20) NULL
);
CREATE TABLE Resumenes_Conceptos_Economicos (
    Id_Resumen int NOT NULL REFERENCES Resumenes_Economicos (Id_Resumen),
    Id_Concepto int NOT NULL REFERENCES Conceptos_Economicos (Id_Concepto),
    Id_Factura int NULL,
    PRIMARY KEY (Id_Resumen, Id_Concepto)
);
CREATE TABLE Facturas (
    Id_Factura int NOT NULL PRIMARY KEY,
    Id_Emisor int NULL,
    Id_Entidad int NULL,
    NIF_Emisor nvarchar(20) NULL,
    NIF_Entidad nvarchar(20) NULL,
    Fecha datetime NULL,
    Importe_Total float NULL,
    Importe_Total_Neto float NULL,
    Importe_Iva float NULL,
    Importe_Irpf float NULL,
    Estatus int NULL,
    Tipo_Tratamiento_Iva int NULL,
    Texto nvarchar(4000) NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Facturas_Externas (
    Id_Factura int NOT NULL PRIMARY KEY REFERENCES Facturas (Id_Factura),
    Num_Factura nvarchar(20) NULL,
    Serie nvarchar(10) NULL,
    Num_Iva nvarchar(20) NULL,
    Tipo_Iva int NULL,
    Num_Colexiado_IVA nvarchar(20) NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Eco_Contadores_Entidades_Externas (
    Id_Entidad int NOT NULL,
    Id_Delegacion nvarchar(10) NOT NULL,
    Ano nvarchar(4) NOT NULL,
    Ultimo_Numero_Iva int NOT NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Entidad, Id_Delegacion, Ano)
);
CREATE TABLE DATOS_ENTIDADES_Colegios_Delegaciones (
    Id_Entidad_Delegacion int NOT NULL PRIMARY KEY,
    Codigo_Delegacion nvarchar(5) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
-- The payment channels, by language. With the delegations, type tables that TorneRa's cache takes (CacheBDServidor:
-- a table named in Tipos_Ultimas_Modificaciones goes whole, or its rows changed since the client's date).
CREATE TABLE TIPOS_Canales_Operaciones (
    Id_Canal int NOT NULL PRIMARY KEY,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TIPOS_Canales_Operaciones_Idiomas (
    Id_Canal int NOT NULL,
    Id_Idioma int NOT NULL,
    Nombre nvarchar(100) NULL,
    Descripcion nvarchar(255) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Canal, Id_Idioma)
);
-- The secretariat's register (037 SecreRegistro, 032 FormRegistro and its ABM screens): entries by office, group and year,
-- with their revisions, and the type tables of groups, documents, senders/recipients and departments with their names.
CREATE TABLE TIPOS_SECRE_Registro_Grupos (
    Id_Registro_Grupo int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL,
    Entrada_Salida nvarchar(1) NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TIPOS_SECRE_Registro_Grupos_Idiomas (
    Id_Registro_Grupo int NOT NULL,
    Id_Idioma int NOT NULL,
    Nombre nvarchar(100) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    PRIMARY KEY (Id_Registro_Grupo, Id_Idioma)
);
CREATE TABLE TIPOS_SECRE_Documentos (
    Id_Tipo_Documento int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TIPOS_SECRE_Documentos_Idiomas (
    Id_Tipo_Documento int NOT NULL,
    Id_Idioma int NOT NULL,
    Nombre nvarchar(100) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    PRIMARY KEY (Id_Tipo_Documento, Id_Idioma)
);
CREATE TABLE TIPOS_SECRE_Remitentes_Destinos (
    Id int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TIPOS_SECRE_Remitentes_Destinos_Idiomas (
    Id int NOT NULL,
    Id_Idioma int NOT NULL,
    Nombre nvarchar(100) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    PRIMARY KEY (Id, Id_Idioma)
);
CREATE TABLE TIPOS_SECRE_Empleados_Departamentos (
    Id_Departamento int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TIPOS_SECRE_Empleados_Departamentos_Idiomas (
    Id_Departamento int NOT NULL,
    Id_Idioma int NOT NULL,
    Nombre nvarchar(100) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    PRIMARY KEY (Id_Departamento, Id_Idioma)
);
CREATE TABLE SECRE_Registro (
    Id_Registro int NOT NULL PRIMARY KEY,
    Codigo_Registro nvarchar(20) NOT NULL,
    Id_Registro_Grupo int NULL,
    Id_Departamento int NULL,
    Id_Tipo_Documento int NULL,
    Id_Delegacion int NULL,
    Fecha datetime NULL,
    Revision int NULL,
    Procedencia_Destino nvarchar(255) NULL,
    Remitente_Destinatario nvarchar(255) NULL,
    Extracto nvarchar(4000) NULL,
    Contesta nvarchar(255) NULL,
    EsUltimaRevision bit NULL,
    Remitente_Destinatario_Interno nvarchar(50) NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (72, 'SecreRegistro', 0);
CREATE TABLE Anticipos (
    Id_Anticipo int NOT NULL PRIMARY KEY,
    Id_Resumen int NOT NULL REFERENCES Resumenes_Economicos (Id_Resumen),
    Importe float NULL,
    Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);

-- Navision's customers (dynamicsnav..[TORTAFEN$Customer], through the logical database DBCentralNavision).
CREATE TABLE [TORTAFEN$Customer] (
    No_ nvarchar(20) NOT NULL PRIMARY KEY,
    NumColegiado int NULL,
    [VAT Registration No_] nvarchar(20) NULL,
    [Id Entidad] int NULL,
    [Pago Contado] int NOT NULL DEFAULT 0,
    [Cobro Aplazado] int NOT NULL DEFAULT 0,
    [Visado bloqueado] int NOT NULL DEFAULT 0,
    [Solicita domiciliacion] int NOT NULL DEFAULT 0,
    [Banco domiciliacion] nvarchar(20) NULL
);
-- Navision's economic concepts and their files (the history of registered documents, 011 Navision.DameHistorico).
CREATE TABLE [TORTAFEN$TORTAFEN Economic Concept] (
    [Nº documento TORTAFEN] nvarchar(20) NOT NULL,
    [Nº Documento Navision] nvarchar(20) NULL,
    [Nº Cliente] nvarchar(20) NULL,
    [Tipo documento] int NULL,
    [Fecha registro] datetime NULL,
    Importe decimal(15,2) NULL,
    [Expediente Código] nvarchar(20) NULL,
    [Id Documento] int NULL
);

-- Entities' addresses (with their georeferences), phones and mails, the firms and bodies they belong to or
-- work with, their owners, professionals and clients (encargantes), and the type tables with their names per
-- language that SolteVan.ComponentesDeServidor's queries read (Entidad, Entidades, Consultas).
CREATE TABLE ARQ_Sociedades (
    Id_Colegiado_Sociedad int NULL
);
CREATE TABLE Configuracion_Servidor (
    Valor nvarchar(255) NULL,
    id_clave int NOT NULL PRIMARY KEY
);
CREATE TABLE DATOS_Domicilios (
    id_domicilio int NOT NULL PRIMARY KEY,
    id_localidad int NULL,
    calle nvarchar(255) NULL,
    numero nvarchar(255) NULL,
    piso nvarchar(255) NULL,
    id_municipio int NULL,
    codigo_postal nvarchar(255) NULL,
    Alias nvarchar(255) NULL
);
CREATE TABLE Datos_Domicilios_Georeferencias (
    Georeferencia nvarchar(255) NULL,
    id_domicilio int NULL,
    Fecha_Final datetime NULL,
    longitud float NULL,
    latitud float NULL
);
CREATE TABLE DATOS_ENTIDADES_Ayuntamientos (
    id_entidad_ayuntamiento int NULL,
    id_area int NULL
);
CREATE TABLE DATOS_ENTIDADES_Colaboradoras (
    Id_Entidad_Colaboradora int NULL,
    Id_Entidad int NULL,
    Fecha_Inicio datetime NULL,
    Fecha_Fin datetime NULL,
    Confirmada bit NULL
);
CREATE TABLE datos_entidades_colegios (
    codigo_colegio nvarchar(255) NULL,
    id_entidad_colegio int NULL
);
CREATE TABLE datos_entidades_delegadas (
    id_entidad int NULL,
    id_entidad_padre int NULL
);
CREATE TABLE datos_entidades_mail (
    id_mail int NOT NULL PRIMARY KEY,
    mail nvarchar(255) NULL
);
CREATE TABLE DATOS_ENTIDADES_ObraOficial (
    Id_Entidad int NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    ultima_modificacion_fecha datetime NULL,
    ultima_modificacion_usuario nvarchar(255) NULL
);
CREATE TABLE DATOS_ENTIDADES_Operaciones_Canales_Economicos (
    Fecha_Final datetime NULL,
    Id_Entidad int NULL,
    Id_cuenta int NULL
);
CREATE TABLE datos_entidades_telefonos (
    id_telefono int NOT NULL PRIMARY KEY,
    telefono nvarchar(255) NULL
);
CREATE TABLE Documentos_Encargantes (
    Id_Encargante int NULL,
    Id_Expediente int NULL,
    Id_Documento int NULL,
    Porcentaje float NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Encargante)
);
CREATE TABLE Encargantes (
    ultima_modificacion_usuario nvarchar(255) NULL,
    ultima_modificacion_fecha datetime NULL,
    id_encargante int NOT NULL PRIMARY KEY,
    id_tipo int NULL
);
CREATE TABLE encargantes_representantes (
    id_representante int NULL,
    Id_expediente int NULL,
    Id_documento int NULL
);
CREATE TABLE Entidades_Propietarios (
    id_entidad int NULL,
    id_entidad_propietario int NULL,
    id_entidad_actual int NULL,
    fecha_inicial datetime NULL,
    ultima_modificacion_fecha datetime NULL,
    ultima_modificacion_usuario nvarchar(255) NULL,
    fecha_final datetime NULL,
    accion nvarchar(255) NULL,
    contexto nvarchar(255) NULL,
    fecha_consolidacion datetime NULL
);
CREATE TABLE Profesionales (
    id_profesional int NOT NULL PRIMARY KEY,
    id_tipo_profesional int NULL,
    id_colegiado int NULL,
    ultima_modificacion_fecha datetime NULL,
    ultima_modificacion_usuario nvarchar(255) NULL
);
CREATE TABLE Tipos_Areas_Geograficas (
    Id_Area int NOT NULL PRIMARY KEY,
    Id_Padre_Area int NULL,
    Id_Ambito_Area int NULL
);
CREATE TABLE TIPOS_Areas_Geograficas_Idiomas (
    Nombre nvarchar(255) NULL,
    Id_Area int NULL,
    id_idioma int NULL
);
-- The places, as TorneRa.sql gives them, to which the college's GetDatosCatastro (013 EntidadGenerica.GetDatosCatastro)
-- matches the land registry's names: Spain, Galicia, its provinces and their capitals (both languages).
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
    Id_Tipo_Colegiado int NOT NULL PRIMARY KEY
);
CREATE TABLE Tipos_Autorizacion_Municipal (
    Id_Tipo_Autorizacion_Municipal int NOT NULL PRIMARY KEY
);
CREATE TABLE Tipos_Autorizacion_Municipal_Idiomas (
    Nombre nvarchar(255) NULL,
    Id_Tipo_Autorizacion_Municipal int NULL,
    id_idioma int NULL
);
CREATE TABLE Tipos_Documentos_Funciones_Colegiados (
    id_Funcion int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(255) NULL,
    Codigo nvarchar(255) NULL,
    DescripicionLarga nvarchar(255) NULL,
    Exclusivo_Arquitecto nvarchar(255) NULL,
    Equivalencia_Nuevas_Funciones nvarchar(255) NULL,
    Equivalencia_Nuevas_Funciones_Codigo nvarchar(255) NULL,
    Fecha_Final datetime NULL
);
CREATE TABLE TIPOS_Documentos_Funciones_Colegiados_Idiomas (
    Id_Idioma int NULL,
    Nombre nvarchar(255) NULL,
    Nombre_Corto nvarchar(255) NULL,
    id_Funcion int NULL
);
CREATE TABLE TIPOS_Documentos_Titulos (
    Id_Tipo_Documento_Titulo int NOT NULL PRIMARY KEY,
    Url_Tramite_Web nvarchar(255) NULL,
    Solo_Modificados bit NULL,
    fecha_final datetime NULL
);
CREATE TABLE TIPOS_Documentos_Titulos_Idiomas (
    Nombre nvarchar(255) NULL,
    Id_Tipo_Documento_Titulo int NULL,
    id_idioma int NULL
);
CREATE TABLE TIPOS_Domicilios (
    Id_Tipo_Domicilio int NOT NULL PRIMARY KEY
);
CREATE TABLE TIPOS_Domicilios_Idiomas (
    Nombre nvarchar(255) NULL,
    Id_Tipo_Domicilio int NULL,
    id_idioma int NULL
);
CREATE TABLE TIPOS_Organismos (
    descripcion nvarchar(255) NULL,
    Id_Tipo_Organismo int NOT NULL PRIMARY KEY
);
CREATE TABLE TIPOS_Telefonos (
    id_tipo_telefono int NOT NULL PRIMARY KEY
);
CREATE TABLE tipos_telefonos_idiomas (
    nombre nvarchar(255) NULL,
    id_tipo_telefono int NULL,
    id_idioma int NULL
);
CREATE TABLE Tipos_Trabajos_Usos (
    Id_Tipo_Trabajo_Uso int NOT NULL PRIMARY KEY
);
CREATE TABLE Tipos_Trabajos_Usos_Idiomas (
    ID int NULL,
    Id_Tipo_Trabajo_Uso int NULL,
    nombre nvarchar(255) NULL,
    fu nvarchar(255) NULL,
    orden int NULL,
    Visible nvarchar(255) NULL,
    fecha_inicio_Aplicacion datetime NULL,
    fecha_fin_aplicacion datetime NULL,
    Id_Idioma int NULL
);
CREATE TABLE tipos_webce_acciones (
    Id_Accion int NOT NULL PRIMARY KEY,
    Nombre nvarchar(255) NULL,
    mostrar_en_acciones_pendientes bit NULL
);
CREATE TABLE Tipos_Wizard_Documentos_Grupos_Tematicos (
    Id_Tipo_Grupo_Tematico int NULL,
    Id_Tipo_Autorizacion_Municipal int NULL,
    visado bit NULL,
    rexistro bit NULL,
    visado_obrigatorio bit NULL,
    rexistro_obrigatorio bit NULL,
    id_tipo_documento_titulo int NULL,
    Id_Tipo_Fase int NULL,
    orden int NULL,
    Funciones_Permitidas nvarchar(255) NULL,
    Id_Metodo_Calculo int NULL
);
CREATE TABLE Tipos_Wizard_Fases (
    Id_Tipo_Fase int NOT NULL PRIMARY KEY,
    orden int NULL
);
CREATE TABLE Tipos_Wizard_Fases_Idiomas (
    Nombre nvarchar(255) NULL,
    Id_Tipo_Fase int NULL,
    id_idioma int NULL
);
CREATE TABLE Tipos_Wizard_Grupos_Raiz_Idiomas (
    Id_Tipo_Grupo_Raiz int NULL,
    Nombre nvarchar(255) NULL,
    id_idioma int NULL
);
CREATE TABLE Tipos_Wizard_Grupos_Raiz_Tematicos (
    Id_Tipo_Grupo_Raiz int NULL,
    Id_Tipo_Grupo_Tematico int NULL,
    Fecha_Final datetime NULL,
    Observaciones nvarchar(255) NULL,
    Advertencia nvarchar(255) NULL
);
CREATE TABLE Tipos_Wizard_Grupos_Tematicos (
    Id_Tipo_Grupo_Tematico int NOT NULL PRIMARY KEY
);
CREATE TABLE Tipos_Wizard_Grupos_Tematicos_Idiomas (
    Nombre nvarchar(255) NULL,
    Id_Tipo_Grupo_Tematico int NULL,
    Id_Idioma int NULL
);
CREATE TABLE Validacion_Usuarios (
    Id int NULL,
    IdEntidad int NULL,
    Usuario nvarchar(255) NULL,
    Contrasinal nvarchar(255) NULL,
    Consulta_datos_non_personalizados bit NULL,
    Consulta_datos_personalizados bit NULL,
    Consulta_cambio_datos_persoais bit NULL,
    Forzar_cambio_contrasinal bit NULL,
    Data_caducidade datetime NULL,
    Observacions nvarchar(255) NULL
);
CREATE TABLE datos_entidades_entidades_mail (
    id_entidad int NULL,
    ID_MAIL int NULL,
    id_tipo_mail int NULL,
    fecha_final datetime NULL,
    mandar_aviso bit NULL,
    fecha_inicial datetime NULL,
    PRIMARY KEY (id_entidad, ID_MAIL)
);
CREATE TABLE datos_entidades_entidades_telefonos (
    id_entidad int NULL,
    ID_TELEFONO int NULL,
    id_tipo_telefono int NULL,
    fecha_final datetime NULL,
    fecha_inicial datetime NULL,
    mandar_aviso bit NULL,
    PRIMARY KEY (id_entidad, ID_TELEFONO)
);
CREATE TABLE DATOS_Objetos_Domicilios (
    id_objeto_con_domicilio int NULL,
    id_domicilio int NULL REFERENCES DATOS_Domicilios (id_domicilio),
    Fecha_Final datetime NULL,
    mandarfactura bit NULL,
    Id_Tipo_Domicilio int NULL,
    Fecha_Inicial datetime NULL,
    PRIMARY KEY (id_objeto_con_domicilio, id_domicilio, Id_Tipo_Domicilio)
);

-- 037 RegistroDocumental: the documents (works) of an expediente, their professionals, their files, and the
-- signatures of signed elements (by certificate, and the newer ones by entity).
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (37, 'Elementos_Firmados', 0);
CREATE TABLE Expedientes (
    Id_Expediente int NOT NULL PRIMARY KEY,
    Expediente_Codigo nvarchar(50) NULL,
    Expediente_Codigo_Estudio nvarchar(50) NULL,
    Expediente_Codigo_Archivo nvarchar(50) NULL,
    Id_Tipo_Encargante int NULL,
    Titulo nvarchar(255) NULL,
    Fecha_Entrada datetime NULL
);
-- Enviar/Recibir's presynchronisation (004 DameDatosPreSincro): the documents the college marks for its clients to take again
-- (037 Documento, Id_Estado_Resincronizacion 0 pending until a client confirms) and the entities merged (013 Encargante).
CREATE TABLE Documentos_Resincronizar (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Id_Estado_Resincronizacion int NULL,
    Fecha_Marcado datetime NULL,
    Id_Colegiado int NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Entidades_Fusionadas (
    Id_Entidad_Origen int NOT NULL,
    Id_Entidad_Destino int NOT NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Documentos (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Id_Objeto_Unico_WorkFlow int NULL,
    Id_Tipo_Documento_Titulo int NULL,
    Id_Elemento_Firmado int NULL,
    Titulo nvarchar(255) NULL,
    Id_Delegacion_Tramite int NULL,
    Fecha_Visado datetime NULL,
    Fecha_Entrada datetime NULL,
    Id_Tratamiento_Formato int NULL,
    Id_Tipo_Trabajo int NULL,
    EnvioCompleto int NULL,
    Id_Carpeta int NULL,
    Nuevo_Documento bit NULL,
    Id_Tipo_Rama int NULL,
    Id_Tipo_Autorizacion_Municipal int NULL,
    Id_Tipo_Grupo_Obra int NULL,
    Id_Doc_Encomenda int NULL,
    Id_Visado_Tramite int NULL,
    Anulado datetime NULL,
    Modalidad_Presentacion int NULL,
    Presentado int NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
-- A document's structure (folders, files, deliveries) and its temporary phases (037 EstructuraDocumental).
CREATE TABLE Estructura_Documental (
    Id_Estructura int NOT NULL PRIMARY KEY,
    Id_Expediente int NULL,
    Id_Documento int NULL,
    Id_Estructura_Padre int NULL,
    Id_Documentacion int NULL,
    Id_Grupo_Documental int NULL,
    Id_Tipo_Estructura int NULL,
    Titulo nvarchar(255) NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Envio_Completo int NULL,
    Id_Estructura_Original int NULL,
    Id_Estructura_Original_en_entrega_actual int NULL,
    Importada_Version_Procedencia int NULL,
    Orden int NULL,
    Sello_Background int NULL,
    Id_Fase int NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Tp_Fases (
    Id_Fase int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL,
    Id_Ordinal nvarchar(10) NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Tp_Fases_Estructura_Documental (
    Id_Estructura_Padre int NOT NULL,
    Id_Fase int NOT NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (73, 'Trabajos_Profesionales_Fases_Estructura_Documental', 0);
-- What an expediente's structure screens read beside its documents: its typologies, its folders, the modifications a
-- document declares and its open incidences.
CREATE TABLE Expedientes_Tipologias (
    Id_Expediente int NOT NULL,
    Id_Tipologia int NOT NULL,
    Id_tipo_tipologia int NOT NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Tipologia, Id_tipo_tipologia)
);
CREATE TABLE Carpetas (
    Id_Carpeta int NOT NULL,
    Id_Expediente int NOT NULL,
    Descripcion nvarchar(255) NULL,
    PRIMARY KEY (Id_Expediente, Id_Carpeta)
);
-- A document's technical data and fees (Datos técnicos), as Enviar y recibir sends them (Modif_DOCUMENTOS_DatosTecnicos, Modif_Honorarios).
CREATE TABLE DOCUMENTOS_DatosTecnicos (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    PEM float NULL,
    Numero_Viviendas int NULL,
    Numero_Viviendas_Afectadas int NULL,
    Superficie float NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
CREATE TABLE Honorarios (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Honorarios_Referencia float NULL,
    Honorarios_Finales float NULL,
    Honorarios_Reales float NULL,
    Dificultad float NULL,
    Precio float NULL,
    Dificultad_Final float NULL,
    Precio_Final float NULL,
    Id_Motivo int NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
CREATE TABLE Documentos_Tipos_Modificaciones (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Modificaciones bit NULL,
    Afectan_Edificacion bit NULL,
    No_Afectan_Edificacion bit NULL,
    Documentacion_Adicional bit NULL,
    Sustancial bit NULL,
    En_Revision bit NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
CREATE TABLE Incidencias_Documentos (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Num_Incidencia int NOT NULL,
    Fecha_Baja datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento, Num_Incidencia)
);
-- The members who sign a document, on their own or for their firm (the signing certificates a document's structure shows).
CREATE TABLE Documentos_Colegiados (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Id_Colegiado int NOT NULL,
    Porcentaje float NULL,
    Id_Irpf int NULL,
    Id_Gestion_Cobro int NULL,
    Firma tinyint NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Colegiado)
);
-- The member's review text that TorneRa's new documents take from Valores de trabajo (037 Documento.InsertarColegiadoDeDocumento), which the sync carries.
ALTER TABLE Documentos_Colegiados ADD Resena nvarchar(255) NULL;
-- Professional works and their branches and versions (037 Expediente, EstructuraDocumental: the last version of a
-- document's branch that the structure screens compare with).
CREATE TABLE TP_Trabajos_Profesionales (
    Id_Trabajo_Profesional int NOT NULL PRIMARY KEY,
    Codigo_Trabajo_Profesional nvarchar(50) NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TP_Trabajos_Profesionales_Expedientes (
    Id_Trabajo_Profesional int NOT NULL,
    Id_Expediente int NOT NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TP_Ramas (
    Id_Rama int NOT NULL PRIMARY KEY,
    Id_Trabajo_Profesional int NULL,
    Id_Tipo_Rama int NULL,
    Numero_Rama int NULL,
    Descripcion_Corta nvarchar(50) NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TP_Ramas_Documentos (
    Id_Rama int NOT NULL,
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TP_Versiones (
    Id_Version int NOT NULL PRIMARY KEY,
    Id_Trabajo_Profesional int NULL,
    Id_Rama int NULL,
    Version nvarchar(50) NULL,
    Numero_Version int NULL,
    Alias nvarchar(100) NULL,
    Codigo_Envio nvarchar(50) NULL,
    Id_Version_Procedencia int NULL,
    Id_Expediente_Genera_Version int NULL,
    Id_Documento_Genera_Version int NULL,
    Sin_Efecto bit NULL,
    Fecha_Consolidacion datetime NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TP_Versiones_Estructura_Documental (
    Id_Version int NOT NULL,
    Id_Estructura int NOT NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TP_Acciones_Estructura_Documental (
    Id_Accion int NOT NULL PRIMARY KEY,
    Id_Estructura int NULL,
    Id_Estructura_Anterior int NULL,
    Id_Tipo_Accion int NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE TIPOS_TP_Ramas (
    Id_Tipo_Rama int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL
);
CREATE TABLE TIPOS_TP_Ramas_Idiomas (
    Id_Tipo_Rama int NOT NULL,
    Id_Idioma int NOT NULL,
    Nombre nvarchar(100) NULL
);
CREATE TABLE TIPOS_TP_Agrupaciones (
    Id_Tipo_Agrupacion int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL,
    Nivel_Concurrencia int NULL,
    Fecha_Final datetime NULL
);
CREATE TABLE TIPOS_TP_Agrupaciones_Idiomas (
    Id_Tipo_Agrupacion int NOT NULL,
    Id_Idioma int NOT NULL,
    Nombre nvarchar(100) NULL
);
CREATE TABLE TIPOS_TP_Secciones (
    Id_Tipo_Seccion int NOT NULL PRIMARY KEY,
    Nivel_Concurrencia int NULL,
    Fecha_Final datetime NULL
);
CREATE TABLE TIPOS_TP_Secciones_Idiomas (
    Id_Tipo_Seccion int NOT NULL,
    Id_Idioma int NOT NULL,
    Nombre nvarchar(100) NULL
);
CREATE TABLE TIPOS_TP_Secciones_Documentos (
    Id_Tipo_Seccion int NOT NULL,
    Id_Tipo_Documento_Titulo int NOT NULL,
    Fecha_Final datetime NULL
);
CREATE TABLE TIPOS_TP_Agrupaciones_Secciones (
    Id_Tipo_Agrupacion int NOT NULL,
    Id_Tipo_Seccion int NOT NULL,
    Fecha_Final datetime NULL
);
CREATE TABLE TIPOS_TP_Ramas_Agrupaciones (
    Id_Tipo_Rama int NOT NULL,
    Id_Tipo_Agrupacion int NOT NULL
);
CREATE TABLE TIPOS_Profesionales (
    Id_Tipo_Profesional int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL
);
CREATE TABLE Documentos_Colegiados_Funciones (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Id_Colegiado int NOT NULL,
    Id_Funcion int NOT NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Colegiado, Id_Funcion, Fecha_Inicial)
);
CREATE TABLE Documentos_Colegiados_Sociedades (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Id_Colegiado_Sociedad int NOT NULL,
    Id_Colegiado int NOT NULL,
    Firma tinyint NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Colegiado, Id_Colegiado_Sociedad)
);
-- The files of a document's structures, and the certification authorities their signatures name (032 FormFirmasDocumento).
CREATE TABLE Estructura_Documental_Archivos (
    Id_Estructura int NOT NULL,
    Id_Archivo int NOT NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Estructura, Id_Archivo)
);
CREATE TABLE Estructura_Documental_Observaciones (
    Id_Observacion int NOT NULL,
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Id_Estructura int NOT NULL,
    Observacion1 nvarchar(255) NULL,
    Observacion2 nvarchar(255) NULL,
    Fecha_Alta datetime NULL,
    Fecha_Revision datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Estructura, Id_Observacion)
);
CREATE TABLE Estructura_Documental_Observaciones_Motivos (
    Id_Observacion int NOT NULL,
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Id_Estructura int NOT NULL,
    Id_Motivo int NOT NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Estructura, Id_Observacion, Id_Motivo)
);
CREATE TABLE TIPOS_Entidades_Certificadoras (
    Id_Entidad_Certificadora int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NOT NULL
);
-- The kinds of documentation a document's groups hold (037 Documento, 032 FormDocumentacionFisica), and the
-- documentation handed in on paper with its scanned files.
CREATE TABLE TIPOS_Documentacion (
    Id_Documentacion int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(255) NULL,
    Recurso_Imagen nvarchar(100) NULL
);
CREATE TABLE TIPOS_Documentacion_Idiomas (
    Id_Documentacion int NOT NULL,
    Id_Idioma int NOT NULL,
    Nombre nvarchar(255) NULL,
    PRIMARY KEY (Id_Documentacion, Id_Idioma)
);
CREATE TABLE TIPOS_Grupos_Documentales_Documentacion (
    Id_Grupo_Documental int NOT NULL,
    Id_Documentacion int NOT NULL,
    Id_Documentacion_Padre int NULL,
    Orden nvarchar(10) NULL,
    Nivel_Documentacion int NULL,
    Permite_Anexar_Archivos bit NULL,
    Id_Tipo_Sello int NULL,
    Mostrar_En_Certificado bit NULL,
    Opcional bit NULL,
    Firma_Parametrizada bit NULL,
    Firma_Homogenea bit NULL,
    Permitir_Archivos_No_Firmados bit NULL,
    Requiere_Firma_Tortafen bit NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    PRIMARY KEY (Id_Grupo_Documental, Id_Documentacion)
);
CREATE TABLE TIPOS_Grupos_Documentales_Documentacion_Idiomas (
    Id_Grupo_Documental int NOT NULL,
    Id_Documentacion int NOT NULL,
    Id_Idioma int NOT NULL,
    Epigrafe nvarchar(255) NULL,
    Titulo_Certificado nvarchar(255) NULL,
    PRIMARY KEY (Id_Grupo_Documental, Id_Documentacion, Id_Idioma)
);
CREATE TABLE Documentos_Documentacion_Fisica (
    Id_Documentacion_Fisica int NOT NULL PRIMARY KEY,
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Id_Grupo_Documental int NULL,
    Id_Documentacion int NULL,
    Id_Delegacion int NULL,
    Fecha_Entrada datetime NULL,
    Observaciones nvarchar(1000) NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Archivos_Documentacion_Fisica (
    Id_Archivo int NOT NULL PRIMARY KEY,
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Id_Documentacion int NULL,
    Ruta nvarchar(500) NULL,
    Fecha_Entrada datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (90, 'Documentos_Documentacion_Fisica', 0);
-- Authenticated copies scanned at the offices (037 Documento, 032 FormDocumentacionCopiaAutenticada): each copy as read and as
-- verified, its state and the time it is to be processed.
CREATE TABLE Tipos_Copia_Autenticada (
    Id_Tipo int NOT NULL PRIMARY KEY,
    Nombre nvarchar(50) NULL
);
CREATE TABLE Tipos_Copia_Autenticada_Estados (
    Id_Estado_Copia int NOT NULL PRIMARY KEY,
    Nombre nvarchar(50) NULL
);
CREATE TABLE Documentacion_Copia_Autenticada (
    Id_Copia int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Id_Tipo int NULL,
    Id_Tipo_Registrado int NULL,
    Id_Tipo_Tramitacion int NULL,
    Id_Tipo_Tramitacion_Registrado int NULL,
    Expediente_Codigo nvarchar(50) NULL,
    Expediente_Codigo_Registrado nvarchar(50) NULL,
    Cod_Col nvarchar(20) NULL,
    Cod_Col_Registrado nvarchar(20) NULL,
    Nombre nvarchar(255) NULL,
    Nombre_Registrado nvarchar(255) NULL,
    Usuario_Centro nvarchar(50) NULL,
    Hash nvarchar(100) NULL,
    Verificado bit NULL,
    Fecha_Registro datetime NULL,
    Fecha_Procesado datetime NULL,
    Id_Expediente int NULL,
    Id_Documento int NULL,
    Numero_Serie_Maquina nvarchar(100) NULL,
    Id_Estado_Copia int NULL,
    Motivo_Modificaciones nvarchar(1000) NULL,
    Fecha_Fin datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Documentos_Profesionales (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Id_Profesional int NOT NULL,
    Porcentaje float NULL,
    Irpf int NULL,
    Firma tinyint NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Profesional)
);
CREATE TABLE Documentos_Profesionales_Funciones (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Id_Profesional int NOT NULL,
    Id_Funcion int NOT NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento, Id_Profesional, Id_Funcion, Fecha_Inicial)
);
CREATE TABLE Archivos (
    Id_Archivo int NOT NULL PRIMARY KEY,
    Ruta nvarchar(255) NULL,
    Id_Elemento_Firmado int NULL,
    Id_Estado_Informatico int NULL,
    Id_Tipo_Archivo int NULL,
    Id_Estatus_Verificado int NULL,
    Id_Entrada_Archivo int NULL,
    Id_Formato int NULL,
    Usuario_Validacion nvarchar(50) NULL,
    Fecha_Validacion datetime NULL
);
CREATE TABLE Elementos_Firmados (
    Id_Elemento_Firmado int NOT NULL PRIMARY KEY,
    Id_Transformacion int NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE Instancias_Firmas (
    Id_Elemento_Firmado int NOT NULL,
    Id_Certificado int NOT NULL,
    Id_Orden smallint NOT NULL,
    Firma ntext NULL,
    Id_Elemento_Firmado_Forzar_Envio tinyint NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Elemento_Firmado, Id_Certificado)
);
CREATE TABLE Instancias_Nuevas_Firmas (
    Id_Elemento_Firmado int NOT NULL,
    Id_Entidad int NOT NULL,
    Id_Entidad_Certificadora int NULL,
    Numero_Serie nvarchar(100) NULL,
    Nif_En_Archivo nvarchar(20) NULL,
    Nombre_En_Archivo nvarchar(255) NULL,
    NombreCa_En_Archivo nvarchar(255) NULL,
    Fecha_Firma datetime NOT NULL,
    Fecha_Inicio_Validez_Certificado datetime NULL,
    Fecha_Fin_Validez_Certificado datetime NULL,
    Firma_Certificacion int NULL,
    Firma ntext NULL,
    Retencion tinyint NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Elemento_Firmado, Id_Entidad, Fecha_Firma)
);

-- RTF reports (SolteVan.ComponentesDeservidor.InformesRtf): the XSL templates by report type, group and
-- language; Ruta is the file's name in the folder of the setting RutaPlantillasXslInformesRtf.
CREATE TABLE TIPOS_Plantillas_XSL_Grupos (
    Id_Tipo_Grupo_Plantilla_XSL int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(100) NULL
);
CREATE TABLE TIPOS_Plantillas_XSL (
    Id_Tipo_Plantilla_XSL int NOT NULL PRIMARY KEY,
    Id_Tipo_Grupo_Plantilla_XSL int NOT NULL REFERENCES TIPOS_Plantillas_XSL_Grupos (Id_Tipo_Grupo_Plantilla_XSL)
);
CREATE TABLE TIPOS_Plantillas_XSL_Idiomas (
    Id_Tipo_Plantilla_XSL int NOT NULL REFERENCES TIPOS_Plantillas_XSL (Id_Tipo_Plantilla_XSL),
    Id_Idioma int NOT NULL,
    Ruta nvarchar(255) NULL,
    PRIMARY KEY (Id_Tipo_Plantilla_XSL, Id_Idioma)
);

-- The states a document's workflow object goes through (SolteVan.ComponentesDeServidor.Workflow's actions record
-- them, its transitions check the open ones, Fecha_Final NULL) and the types of state, with their parent.
CREATE TABLE TIPOS_ESTADOS_DOCUMENTO (
    Id_Estado_Documento int NOT NULL PRIMARY KEY,
    Id_Estado_Documento_Padre int NULL,
    Descripcion nvarchar(255) NULL
);
CREATE TABLE ESTADOS_DOCUMENTOS (
    Id_Estado_Documento int NOT NULL REFERENCES TIPOS_ESTADOS_DOCUMENTO (Id_Estado_Documento),
    Id_Objeto_Unico_WorkFlow int NOT NULL,
    Fecha_Inicial datetime NOT NULL,
    Fecha_Final datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
-- The label sheets' layouts (SolteVan.ComponentesDeServidor.InformesEImpresion.Impresion), counter 38.
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (38, 'Configuraciones_Impresion', 0);
CREATE TABLE CONFIGURACIONES_IMPRESION (
    Id_Configuracion int NOT NULL PRIMARY KEY,
    Id_Tipo_Configuracion int NOT NULL,
    Id_Delegacion int NULL,
    Id_Entidad_Creador_Configuracion int NULL,
    Descripcion_Configuracion nvarchar(255) NULL,
    Desplazamiento_H int NULL,
    Desplazamiento_V int NULL,
    Dimension_H int NULL,
    Dimension_V int NULL,
    Numero_Elementos_H int NULL,
    Numero_Elementos_V int NULL,
    Localizacion_Primer_Elemento int NULL,
    Id_Fuente int NULL,
    Tamaño_Fuente int NULL,
    Estilo_Fuente nvarchar(50) NULL,
    Id_Tipo_Papel int NULL,
    Id_Orientacion int NULL,
    Margen_Superior int NULL,
    Margen_Izquierdo int NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
-- The avisos waiting to be sent and those already sent (SolteVan.ComponentesDeServidor.Avisos), with the files they attach.
CREATE TABLE COLA_AVISOS_PENDIENTES (
    Id_Aviso int NOT NULL PRIMARY KEY,
    Adjuntos nvarchar(1000) NULL,
    Acuse_Recibo int NULL,
    Id_Tipo_Serie int NULL,
    Id_Tipo_Canal int NULL,
    Id_Tipo_Formato_Aviso int NULL,
    Id_Entidad int NULL,
    Fecha_Generacion datetime NULL,
    Mensaje ntext NULL,
    En_Espera bit NULL,
    Id_Objeto_Unico_Avisable int NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE HISTO_AVISOS (
    Id_Aviso int NOT NULL PRIMARY KEY,
    Adjuntos nvarchar(1000) NULL,
    Acuse_Recibo int NULL,
    Id_Tipo_Serie int NULL,
    Id_Tipo_Canal int NULL,
    Id_Tipo_Formato_Aviso int NULL,
    Id_Entidad int NULL,
    Fecha_Generacion datetime NULL,
    Mensaje ntext NULL,
    Fecha_Aviso datetime NULL,
    Usuario_Registra nvarchar(50) NULL,
    Id_Objeto_Unico_Avisable int NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
-- The addresses (or telephones) each queued aviso is still to be sent to; the delegations' settings (MailAvisos: the sender).
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (35, 'Avisos', 0);
CREATE TABLE COLA_AVISOS_DESTINOS_PENDIENTES (
    Id_Aviso int NOT NULL,
    Destino nvarchar(255) NULL,
    Adjuntos nvarchar(1000) NULL
);
CREATE TABLE Configuracion_Delegacion (
    Id_Entidad_Delegacion int NOT NULL,
    Id_Idioma int NOT NULL,
    Clave nvarchar(100) NOT NULL,
    Valor nvarchar(255) NULL
);
-- The channels and formats each series of avisos may go by, with the group of its XSL templates, and those an entity chose.
CREATE TABLE Canales_Permitidos (
    Id_Tipo_Serie int NOT NULL,
    Id_Tipo_Canal int NOT NULL,
    Id_Tipo_Formato_Aviso int NOT NULL,
    Id_Tipo_Grupo_Plantilla_XSL int NULL
);
CREATE TABLE Canales_Seleccionados (
    Id_Entidad int NOT NULL,
    Id_Tipo_Serie int NOT NULL,
    Id_Tipo_Canal int NOT NULL,
    Id_Tipo_Formato_Aviso int NOT NULL,
    Id_Idioma int NULL
);
-- The users' settings by language (the avisos' data carry those of the user who makes them).
CREATE TABLE Configuracion_Usuarios (
    Id_Entidad_Usuario int NOT NULL,
    Id_Idioma int NOT NULL,
    Clave nvarchar(100) NOT NULL,
    Valor nvarchar(255) NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL
);
-- The document an aviso is about (its Id_Objeto_Unico_Avisable) and the date it was visado, from which reminders count.
ALTER TABLE Documentos ADD Id_Objeto_Unico_Avisable int NULL;
-- A document's encargantes (the reminders' recipients), and Navision's economic concepts of the documents
-- (dynamicsnav..[TORTAFEN$TORTAFEN File Concept], through DBCentralNavision): a reminder is due while the encargo is active.
CREATE TABLE [TORTAFEN$TORTAFEN File Concept] (
    [Id Concepto Económico] int NOT NULL PRIMARY KEY,
    [Delegación tramitación] int NULL,
    [Delegación ingreso] int NULL,
    [Id Tipo Concepto] int NULL,
    [Id Entidad Emisora] int NULL,
    [Id Entidad Destino] int NULL,
    [Descripción] nvarchar(250) NULL,
    Importe decimal(18,2) NULL,
    [Importe IRPF] decimal(18,2) NULL,
    [Importe IVA] decimal(18,2) NULL,
    [Estatus Concepto] nvarchar(1) NULL,
    [Fecha Concepto] datetime NULL,
    [Última modificación fecha] datetime NULL,
    [Última modificación usuario] nvarchar(50) NULL,
    [Id Expediente] int NULL,
    [Expediente Codigo] nvarchar(50) NULL,
    [Id Documento] int NULL,
    [Identificador Concepto] int NULL,
    Automatico tinyint NULL,
    [Importe a Registrar] decimal(18,2) NULL,
    Numero int NULL,
    Estado int NULL,
    [Nº Cliente] nvarchar(20) NULL,
    [ID Colegiado] nvarchar(20) NULL,
    [PDF File Path] nvarchar(250) NULL
);
-- The business states of the documents that each workflow process stands for (038's AdminWorflowEngine).
CREATE TABLE Configuracion_Procesos_Estados_De_Negocio (
    Id_Proceso int NOT NULL,
    Id_Estado_Unico int NOT NULL
);
-- The members' subscriptions to the college's mailings (WEB..Servicios_Subscripcion_Email), which SincroMailChimp sends to the list.
CREATE TABLE Servicios_Subscripcion_Email (
    id_colegiado int NOT NULL,
    email nvarchar(255) NOT NULL,
    nombre nvarchar(100) NULL,
    apellidos nvarchar(200) NULL,
    delegacion nvarchar(50) NULL,
    serv_Formacion nvarchar(2) NULL,
    serv_Asesoramiento_Concursos nvarchar(2) NULL,
    peritos_forenses nvarchar(2) NULL,
    serv_Publicaciones nvarchar(2) NULL,
    serv_Email_profesional nvarchar(2) NULL,
    serv_Catalogo_Normativa nvarchar(2) NULL,
    admite_publicidad nvarchar(2) NULL,
    acepta_envios_Boletin nvarchar(2) NULL,
    acepta_envios_HaiMulleres nvarchar(2) NULL,
    acepta_envios_DosierPrensa nvarchar(2) NULL
);
-- The files filed under a category of a document (the acuses de recibo of its avisos among them), by classifier.
CREATE TABLE Archivos_Categorias (
    Id_Archivo int NOT NULL PRIMARY KEY,
    Id_Expediente int NULL,
    Id_Documento int NULL,
    Id_Tipo_Archivo_Categoria int NULL,
    Clasificador nvarchar(100) NULL,
    Ruta nvarchar(500) NULL,
    Id_Tipo_Archivo int NULL,
    Fecha_Alta datetime NULL,
    Id_Almacen int NULL
);
-- The kinds of work of a document's complexity calculation (037 DatosTecnicos: a row means the document has one).
CREATE TABLE Documentos_tipo_obra (
    Id_Expediente int NOT NULL,
    Id_Documento int NOT NULL,
    Edificacion bit NULL,
    Obra_Nueva bit NULL,
    Reforma_Completa bit NULL,
    Reforma_Parcial bit NULL,
    Demolicion_Parcial bit NULL,
    Cambio_Uso bit NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    PRIMARY KEY (Id_Expediente, Id_Documento)
);
-- The quality system's incidences (SolteVan.ComponentesDeServidor.Entidades.Persona's SGC methods; FormGC, FormGCEdicion).
CREATE TABLE SGC_Incidencias (
    Id_Incidencia int NOT NULL PRIMARY KEY,
    Id_Usuario_Apertura int NULL,
    Id_Usuario_Actual int NULL,
    Id_Usuario_Cierre int NULL,
    Id_Usuario_Revisor int NULL,
    Fecha_Inicio datetime NULL,
    Fecha_Fin datetime NULL,
    Id_Colegiado int NULL,
    Id_Expediente int NULL,
    Id_Documento int NULL,
    Id_Tipo_Deteccion int NULL,
    Id_Ambito int NULL,
    Id_Proceso int NULL,
    Id_Estado int NULL,
    Id_Estado_Resolucion int NULL,
    Id_Prioridad int NULL,
    Id_Objeto_Unico_Avisable int NULL,
    Descripcion nvarchar(4000) NULL,
    Causas nvarchar(4000) NULL,
    Comunicado_Solucion nvarchar(4000) NULL,
    Observaciones nvarchar(4000) NULL,
    Eficaz tinyint NULL,
    Nc_Relacionada nvarchar(100) NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL,
    Ultima_Modificacion_Fecha datetime NULL
);
CREATE TABLE SGC_Incidencias_Acciones (
    Id_Incidencia int NOT NULL,
    Id_Accion int NOT NULL,
    Accion nvarchar(4000) NULL,
    Id_Usuario_Responsable int NULL,
    Fecha_Inicio datetime NULL,
    Fecha_Fin datetime NULL,
    Motivo_Baja nvarchar(500) NULL,
    Duracion int NULL,
    PRIMARY KEY (Id_Incidencia, Id_Accion)
);
CREATE TABLE SGC_Incidencias_Usuarios (
    Id_Incidencia int NOT NULL,
    Id_Usuario int NOT NULL,
    Fecha_Inicio datetime NULL,
    Fecha_Fin datetime NULL
);
-- The tasks of EvlaRex's tasks screen (028 FormTareas; 013 Consultas.dbCmdInsertTareas).
CREATE TABLE Tareas (
    Id_Tarea int NOT NULL PRIMARY KEY,
    Id_Entidad int NULL,
    Id_Colegiado int NULL,
    Id_Usuario int NULL,
    Asunto nvarchar(255) NULL,
    Descripcion nvarchar(4000) NULL,
    Fecha_Inicial datetime NULL,
    Fecha_Final datetime NULL,
    Id_Estado int NULL,
    Prioridad int NULL,
    Id_Tipo int NULL,
    Id_Ambito int NULL,
    Expediente_Codigo nvarchar(50) NULL,
    Id_Documento int NULL,
    Duracion int NULL,
    Ultima_Modificacion_Fecha datetime NULL,
    Ultima_Modificacion_Usuario nvarchar(50) NULL
);
CREATE TABLE Tipos_SGC_Estados (Id_Estado int NOT NULL, Id_Idioma int NOT NULL, Descripcion nvarchar(100) NULL, PRIMARY KEY (Id_Estado, Id_Idioma));
CREATE TABLE Tipos_SGC_Estados_Resolucion (Id_Estado_Resolucion int NOT NULL, Id_Idioma int NOT NULL, Descripcion nvarchar(100) NULL, PRIMARY KEY (Id_Estado_Resolucion, Id_Idioma));
CREATE TABLE Tipos_SGC_Deteccion (Id_Tipo_Deteccion int NOT NULL, Id_Idioma int NOT NULL, Descripcion nvarchar(100) NULL, PRIMARY KEY (Id_Tipo_Deteccion, Id_Idioma));
CREATE TABLE Tipos_SGC_Ambitos (Id_Ambito int NOT NULL, Id_Idioma int NOT NULL, Descripcion nvarchar(100) NULL, PRIMARY KEY (Id_Ambito, Id_Idioma));
CREATE TABLE Tipos_SGC_Prioridades (Id_Prioridad int NOT NULL, Id_Idioma int NOT NULL, Descripcion nvarchar(100) NULL, PRIMARY KEY (Id_Prioridad, Id_Idioma));
CREATE TABLE Tipos_SGC_Procesos (Id_Proceso int NOT NULL, Id_Idioma int NOT NULL, Descripcion nvarchar(100) NULL, PRIMARY KEY (Id_Proceso, Id_Idioma));
-- Enviar/Recibir: the members of each document (a synchronisation returns the case files of the client's members)
-- and what a case file the client sends holds.
ALTER TABLE Expedientes ADD Ultima_Modificacion_Usuario nvarchar(50) NULL;
ALTER TABLE Expedientes ADD Ultima_Modificacion_Fecha datetime NULL;
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (15, 'ObjetoWorkflow', 0);
INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES (25, 'ObjetoAvisable', 0);
-- The last document number given to TorneRa for each case file (Documento.GetNextSecuenciaDocumentoEnExpediente)
-- and the versions of the professional works whose synchronisation the college checks.
CREATE TABLE Expedientes_Documentos_Dados (
    Id_Expediente int NOT NULL PRIMARY KEY,
    Ultimo_Documento int NOT NULL
);

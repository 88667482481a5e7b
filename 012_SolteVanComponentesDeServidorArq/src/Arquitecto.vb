' Server-side data access for colegiados in the DBCentral database, covering both persons and
' organisms, along with their societies, insurances, registrations, notices, status histories and
' file-based synchronization data. Public methods build IDbCommand objects through Consultas and
' run them through Database("DBCentral"). They either return filled DataSets or DataTables, or run
' inserts and updates, some of them grouped into one transaction. Insert and update paths first
' resolve the entity id behind a colegiado id with GetIdEntidadFromIdColegiado, or take a new one
' from a sequence, because entity, person and organism rows are keyed by entity while colegiado
' rows are keyed by colegiado id. Failures are funnelled into LogSavedException: one already of
' that type is rethrown, and any other is written to the server log first and then replaced. When
' the TORNERA flag is true, NIF history, documentation counting and last-modification tracking are
' skipped.
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor


''' <summary>
''' Deriving from MarshalByRefObject lets remoting clients in another application domain call an
''' instance through a proxy instead of receiving a serialized copy of it.
''' </summary>
Public Class Arquitecto
    Inherits MarshalByRefObject

#Region " Constantes "

    ''' <summary>
    ''' Names given to the DataSet tables that GetColegiado and other methods fill; callers read the
    ''' results by these names, so renaming one changes the shape of what they receive.
    ''' </summary>
    Private Const TABLA_ENTIDADES As String = "Entidades"
    Private Const TABLA_COLEGIADOS As String = "Colegiados"
    Private Const TABLA_PERSONAS As String = "Personas"
    Private Const TABLA_ORGANISMOS As String = "Organismos"
    Private Const TABLA_NUM_COLEGIADOS As String = "NumeroColegiados"

    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"

    ''' <summary>
    ''' Decides person versus organism in GetColegiado and DameInfoParaAñadirColegiadoDocumento: a
    ''' value of 1 in the Entidades row loads the Personas table, and any other value loads the
    ''' Organismos table.
    ''' </summary>
    Private Const CAMPO_ID_TIPO_ENTIDAD As String = "Id_Tipo_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"

    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_APELLIDO1 As String = "Apellido1"
    Private Const CAMPO_APELLIDO2 As String = "Apellido2"
    Private Const CAMPO_NACIMIENTO As String = "Fecha_Nacimiento"
    Private Const CAMPO_SEXO As String = "Sexo"
    Private Const CAMPO_EMPLEADO As String = "EsEmpleado"
    Private Const CAMPO_ARQUITECTO As String = "EsArquitecto"
    Private Const CAMPO_ENCARGANTE As String = "EsEncargante"

    Private Const CAMPO_ID_COLEGIADO As String = "Id_Colegiado"
    Private Const CAMPO_ID_TIPO_COLEGIADO As String = "Id_Tipo_Colegiado"
    Private Const CAMPO_ID_RESIDENCIA As String = "Id_Ultima_Residencia"
    ''' <summary>
    ''' Read by GetColegiadoIdPorcentajeIrpfInicial to compare the first registration date against
    ''' the configured reduction period.
    ''' </summary>
    Private Const CAMPO_FECHA_PRIMERA_ALTA As String = "Fecha_Primera_Alta"
    Private Const CAMPO_NUMCONSEJOSUP As String = "NumConsejoSup"
    Private Const CAMPO_ID_COLEGIO_ORIGEN As String = "Id_Colegio_Origen"
    Private Const CAMPO_CODIGO_ORIGEN As String = "Codigo_Origen"
    Private Const CAMPO_GESTIO_COBRO As String = "Id_Gestion_Cobro"
    Private Const CAMPO_EXTRANJERO As String = "Extranjero"
    Private Const CAMPO_HABILITADO As String = "Id_Estatus_Habilitado"
    Private Const CAMPO_ID_ESTATUS_LABORAL As String = "Id_Estatus_Laboral"
    Private Const CAMPO_ID_ESTATUS_COLEGIAL As String = "Id_Estatus_Colegial"

    Private Const CAMPO_ID_TIPO_CAMBIO As String = "Id_Tipo_Cambio"

    Private Const CAMPO_ID_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"

    ''' <summary>
    ''' Code ranges searched by GetIdColegiadosSegunTipo: architects (TiposColegiados.Arquitectos)
    ''' take codes 1 to 8999 and TiposColegiados.Sociedades takes 9000 to 9999; on SQL Server these
    ''' first two ranges are searched as negative numbers instead.
    ''' </summary>
    Public Const CODIGO_COLEGIADO_SOCIEDAD_MIN As Integer = 9000
    Public Const CODIGO_COLEGIADO_SOCIEDAD_MAX As Integer = 9999
    Public Const CODIGO_COLEGIADO_MIN As Integer = 1
    Public Const CODIGO_COLEGIADO_MAX As Integer = 8999

    ' Nuevos rangos para sociedades
    Public Const CODIGO_COLEGIADO_HABILITADO_MIN As Integer = 10000
    Public Const CODIGO_COLEGIADO_HABILITADO_MAX As Integer = 19999
    Public Const CODIGO_COLEGIADO_SOCIEDAD_PROFESIONAL_MIN As Integer = 20000
    Public Const CODIGO_COLEGIADO_SOCIEDAD_PROFESIONAL_MAX As Integer = 29999
    ''' <summary>
    ''' The multidisciplinary range has a lower bound only, so GetIdColegiadosSegunTipo takes the
    ''' highest of all codes at or above this value.
    ''' </summary>
    Public Const CODIGO_COLEGIADO_SOCIEDAD_MULTIDISCIPLINAR_MIN As Integer = 30000
    Public Const FECHA_ENTRADA_VIGOR_NUEVAS_SOCIEDADES As String = "16/06/2008"

    Private Const AMBITO_PROTECCION_DATOS As Integer = 1
    Private Const AMBITO_NOVEDADES_Web As Integer = 2
    Private Const AMBITO_NOTIFICACION_VISADO As Integer = 3
    Private Const AMBITO_CONCURSOS_URGENTES As Integer = 4
    Private Const AMBITO_MICOAG As Integer = 5
    Private Const AMBITO_DATOS_PUBLICOS As Integer = 6
    Private Const AMBITO_USUARIOS_CONTRASEÑAS As Integer = 7

    ''' <summary>
    ''' Files inside each entity's synchronization folder: DameXmlColegiado reads the server XML,
    ''' unzipping it first when the zip exists, or falls back to the studio XML, and
    ''' AceptarXmlColegiado rewrites whichever of the two it finds.
    ''' </summary>
    Private Const FICHERODATOSSERVIDORZIP As String = "DatosRelacionalesServidor.zip"
    Private Const FICHERODATOSSERVIDOR As String = "DatosRelacionalesServidor.xml"
    Private Const FICHERODATOSESTUDIO As String = "DatosRelacionales.xml"

    ''' <summary>
    ''' Configuration key whose value IOUtils turns into the absolute root under which each entity
    ''' has a folder named by its id.
    ''' </summary>
    Private Const KEY_DIR_SINC_TEMP As String = "DirectorySincTemp"


#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Builds one DataSet for a colegiado: Entidades, Colegiados, then Personas or Organismos, then
    ''' NumeroColegiados, then the address, phone and mail tables added by GetDomTelMails, and last
    ''' a DocumentacionNumero column on the Colegiados row. Rows(0) of Entidades is read without a
    ''' count check, so an unknown id ends in an exception that is logged and surfaces as
    ''' LogSavedException.
    ''' </summary>
    Public Function GetColegiado(ByVal iIdColegiado As Integer, ByVal iIdIdioma As Integer) As DataSet

        Dim dBCmd As IDbCommand
        Dim dBCmdLocalidad As IDbCommand
        Dim dBCmdDireccion As IDbCommand
        Dim dBCmdEntidad As IDbCommand
        Dim dBCmdNumColegiados As IDbCommand

        Dim dSetColegiado As DataSet
        Dim iIdEntidad As Integer
        Dim oEntidad As Entidad
        Dim sql As String

        Try

            ' The entity id is resolved first because the Entidades, Personas and Organismos
            ' queries are keyed by entity, while Colegiados and NumeroColegiados use the colegiado
            ' id.
            iIdEntidad = GetIdEntidadFromIdColegiado(iIdColegiado)

            dBCmdEntidad = ComponentesDeServidor.Consultas.dbCmdSelectEntidades(iIdEntidad)

            'Obtenemos los datos básicos de la entidad.
            dSetColegiado = New System.Data.DataSet
            Database("DBCentral").GetDataSetFromQuery(dBCmdEntidad, dSetColegiado, TABLA_ENTIDADES)

            'Hacemos la búsqueda diferente según el tipo de entidad
            dBCmd = Consultas.dbCmdSelectColegiados(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSetColegiado, TABLA_COLEGIADOS)

            ' The type read back from the Entidades row picks the detail table, so the returned
            ' DataSet holds either Personas or Organismos, never both, and callers must check
            ' which one exists.
            If dSetColegiado.Tables(TABLA_ENTIDADES).Rows(0).Item(CAMPO_ID_TIPO_ENTIDAD) = 1 Then
                'Es una PERSONA
                dBCmdLocalidad = Consultas.dbCmdSelectPersonas(iIdEntidad)
                Database("DBCentral").GetDataSetFromQuery(dBCmdLocalidad, dSetColegiado, TABLA_PERSONAS)
            Else
                'Es un ORGANISMO
                dBCmdDireccion = Consultas.dbCmdSelectOrganismos(iIdEntidad)
                Database("DBCentral").GetDataSetFromQuery(dBCmdDireccion, dSetColegiado, TABLA_ORGANISMOS)
            End If

            dBCmdNumColegiados = Consultas.dbCmdSelectNumColegiados(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(dBCmdNumColegiados, dSetColegiado, TABLA_NUM_COLEGIADOS)

            'Cogemos los domicilios, teléfonos y mails.
            GetDomTelMails(iIdColegiado, dSetColegiado, iIdIdioma)

            'Sumamos el número de ficheros incluidos en la carpeta de documentación del Colegiado
            'En el estudio no lo comprobamos
            Try
                ' Counting is best effort: any failure here, such as a missing path setting, an
                ' inaccessible folder or a missing id_colegiado_actual column, is swallowed by the
                ' empty Catch, and the DataSet is still returned.
                If Not TORNERA Then
                    oEntidad = New Entidad
                    ' The column is added as String and preset to "0", so the row carries a value
                    ' even when the folder does not exist.
                    dSetColegiado.Tables(TABLA_COLEGIADOS).Columns.Add("DocumentacionNumero", GetType(String))
                    dSetColegiado.Tables(TABLA_COLEGIADOS).Rows(0)("DocumentacionNumero") = "0"
                    Dim sNumColegiadoActual As String = dSetColegiado.Tables(TABLA_COLEGIADOS).Rows(0)("id_colegiado_actual")
                    ' The folder is named after id_colegiado_actual, not the requested id; for a
                    ' configured root D:\Doc and current id 1234 the path is D:\Doc\1234, and a
                    ' folder holding 3 files gives "3". Only files directly inside it are counted,
                    ' not those in subfolders.
                    Dim sRutaDocColegiados As String = oEntidad.GetPathConfig("DocumentacionColegiados") & "\" & sNumColegiadoActual
                    If (System.IO.Directory.Exists(sRutaDocColegiados)) Then
                        dSetColegiado.Tables(TABLA_COLEGIADOS).Rows(0)("DocumentacionNumero") = _
                            System.IO.Directory.GetFiles(sRutaDocColegiados).GetLength(0)
                    End If
                End If
            Catch ex As Exception
                'No se ha encontrado el directorio o no tiene acceso a él
            End Try

            Return dSetColegiado

        Catch ex As LogSavedException

            ' An exception already of type LogSavedException has been logged further down, so it
            ' is passed on untouched; the generic Catch below logs anything else once and replaces
            ' it, so callers only see LogSavedException.
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Completes a colegiado created earlier. It updates the entity observations and NIF and the
    ''' Colegiados row, records the habilitado flag, and inserts rather than updates the Personas or
    ''' Organismos detail, adding a Sociedades row for organisms. Every command is queued first and
    ''' then handed to ExecuteTransaction as one batch.
    ''' </summary>
    Public Sub UpdateColegiadoPrimeraVez(ByVal iIdColegiado As Integer, _
                                       ByVal iTipoEntidad As Integer, _
                                       ByVal sNif As String, _
                                       ByVal sObservaciones As String, _
                                       ByVal iIdTipoColegiado As Integer, _
                                       ByVal iIdResidencia As Integer, _
                                       ByVal dtFechaPrimeraAlta As Date, _
                                       ByVal sNumConsejoSup As String, _
                                       ByVal iIdColegioOrigen As Number, _
                                       ByVal sCodigoOrigen As String, _
                                       ByVal iGestionCobro As Integer, _
                                       ByVal bExtranjero As Boolean, _
                                       ByVal bHabilitado As Boolean, _
                                       ByVal sNombre As String, _
                                       ByVal sApellido1 As String, _
                                       ByVal sApellido2 As String, _
                                       ByVal dtNacimiento As Date, _
                                       ByVal sSexo As String, _
                                       ByVal bEmpleado As Boolean, _
                                       ByVal bArquitecto As Boolean, _
                                       ByVal bEncargante As Boolean, _
                                       ByVal iIdTipoOrganismo As Integer, _
                                       ByVal sUsuario As String)

        Try

            Dim dBCmdColegiado As IDbCommand
            Dim dBCmdNumColegiado As IDbCommand

            Dim dBCmdEntidad As IDbCommand
            Dim dBCmdPersona As IDbCommand
            Dim dBCmdOrganismo As IDbCommand

            Dim dBCmd As IDbCommand

            Dim dBCmdHabilitados As IDbCommand
            Dim dBCmdSociedades As IDbCommand

            Dim dBCmdArray As IDbCommand()


            Dim iIdEntidad As Integer

            Dim sInsertSentence As String
            Dim sInsertValues As String
            Dim sUpdateValues As String

            Dim values() As Object = New Object(0) {sUsuario}

            sInsertSentence = ""
            sInsertValues = ""

            ' The audit helper gets the user as its only value, and the SQL fragments it returns
            ' are passed into the Consultas builders, so audit columns are written only when
            ' IsAuditColumnsPresent reports them; otherwise the insert fragments stay empty
            ' strings.
            If Audit.IsAuditColumnsPresent Then
                sInsertSentence = Audit.GetSqlInsertIntoStringForAuditColumns()
                sInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(values)
                sUpdateValues = Audit.GetSqlUpdateValuesStringForAuditColumns(values)
            End If

            ' Resolved before any command is built because the entity-keyed commands below need
            ' it; this read runs on its own, before the batch.
            iIdEntidad = GetIdEntidadFromIdColegiado(iIdColegiado)

            Dim alCmds As ArrayList
            alCmds = New ArrayList

            'ACTUALIZAR ENTIDAD
            dBCmd = Consultas.dbCmdUpdateEntidades(iIdEntidad, sObservaciones, sUsuario)
            alCmds.Add(dBCmd)

            ' The NIF change goes through its own command and receives the audit update fragment
            ' rather than the user.
            dBCmd = ComponentesDeServidor.Consultas.dbCmdUpdateNIFDatosEntidades(iIdEntidad, sNif, sUpdateValues)
            alCmds.Add(dBCmd)

            dBCmd = Consultas.dbCmdUpdateColegiados(iIdColegiado, iIdResidencia, dtFechaPrimeraAlta, _
                                                   sObservaciones, sNumConsejoSup, iIdColegioOrigen, _
                                                   sCodigoOrigen, iGestionCobro, bExtranjero, sUpdateValues)
            alCmds.Add(dBCmd)

            ' Stamped with Now, so each call adds a habilitado record with the current server time
            ' rather than dtFechaPrimeraAlta.
            dBCmdHabilitados = Consultas.dbCmdInsertHabilitados(iIdColegiado, Now, bHabilitado, sUsuario)
            alCmds.Add(dBCmdHabilitados)


            ' The branch follows iIdTipoColegiado = 1, not iTipoEntidad: 1 inserts a Personas row,
            ' and any other value inserts an Organismos row plus a Sociedades row whose two dates
            ' are both Now.
            If iIdTipoColegiado = 1 Then
                dBCmdPersona = Consultas.dbCmdInsertPersonas(iIdEntidad, sNombre, sApellido1, sApellido2, _
                                                             dtNacimiento, sSexo, bEmpleado, _
                                                             bArquitecto, bEncargante, sInsertSentence, sInsertValues)
                alCmds.Add(dBCmdPersona)

            Else
                dBCmdOrganismo = Consultas.dbCmdInsertOrganismos(iIdEntidad, sNombre, iIdTipoOrganismo, sUsuario)
                alCmds.Add(dBCmdOrganismo)

                'Insertamos las características de la Sociedad
                dBCmdSociedades = Consultas.dbCmdInsertSociedades(iIdColegiado, Now, Now, sUsuario)
                alCmds.Add(dBCmdSociedades)
            End If


            ' ExecuteTransaction takes an array, so the ArrayList is copied into one of exactly
            ' Count elements; with five queued commands for a person the indexes run 0 to 4, and
            ' with six for an organism they run 0 to 5.
            ReDim dBCmdArray(alCmds.Count - 1)
            alCmds.CopyTo(dBCmdArray)
            Database("DBCentral").ExecuteTransaction(dBCmdArray)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Updates an existing colegiado's entity observations, its Colegiados row and its Personas or
    ''' Organismos row as one ExecuteTransaction batch. Unlike UpdateColegiadoPrimeraVez it does not
    ''' touch the NIF or write habilitado or society rows, and afterwards it refreshes the
    ''' last-modification record outside that batch.
    ''' </summary>
    Public Sub UpdateColegiado(ByVal iIdColegiado As Integer, _
                    ByVal iTipoEntidad As Integer, _
                    ByVal sNif As String, _
                    ByVal sObservaciones As String, _
                    ByVal iIdTipoColegiado As Integer, _
                    ByVal iIdResidencia As Integer, _
                    ByVal dtFechaPrimeraAlta As Date, _
                    ByVal sNumConsejoSup As String, _
                    ByVal iIdColegioOrigen As Number, _
                    ByVal sCodigoOrigen As String, _
                    ByVal iGestionCobro As Integer, _
                    ByVal bExtranjero As Boolean, _
                    ByVal bHabilitado As Boolean, _
                    ByVal sNombre As String, _
                    ByVal sApellido1 As String, _
                    ByVal sApellido2 As String, _
                    ByVal dtNacimiento As Date, _
                    ByVal sSexo As String, _
                    ByVal bEmpleado As Boolean, _
                    ByVal bArquitecto As Boolean, _
                    ByVal bEncargante As Boolean, _
                    ByVal iIdTipoOrganismo As Integer, _
                    ByVal sUsuario As String)


        Try

            Dim dBCmdColegiado As IDbCommand
            Dim dBCmdNumColegiado As IDbCommand

            Dim dBCmdEntidad As IDbCommand
            Dim dBCmdPersona As IDbCommand
            Dim dBCmdOrganismo As IDbCommand

            Dim dBCmd As IDbCommand

            Dim dBCmdArray As IDbCommand()


            Dim iIdEntidad As Integer

            Dim sInsertSentence As String
            Dim sInsertValues As String
            Dim sUpdateValues As String

            Dim values() As Object = New Object(0) {sUsuario}

            sInsertSentence = ""
            sInsertValues = ""

            If Audit.IsAuditColumnsPresent Then
                sInsertSentence = Audit.GetSqlInsertIntoStringForAuditColumns()
                sInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(values)
                sUpdateValues = Audit.GetSqlUpdateValuesStringForAuditColumns(values)
            End If


            iIdEntidad = GetIdEntidadFromIdColegiado(iIdColegiado)

            Dim alCmds As ArrayList
            alCmds = New ArrayList

            'ACTUALIZAR ENTIDAD
            dBCmd = Consultas.dbCmdUpdateEntidades(iIdEntidad, sObservaciones, sUsuario)
            alCmds.Add(dBCmd)

            dBCmd = Consultas.dbCmdUpdateColegiados(iIdColegiado, iIdResidencia, dtFechaPrimeraAlta, _
                                                   sObservaciones, sNumConsejoSup, iIdColegioOrigen, _
                                                   sCodigoOrigen, iGestionCobro, bExtranjero, sUpdateValues)
            alCmds.Add(dBCmd)

            'ACTUALIZAR PERSONA
            If iIdTipoColegiado = 1 Then
                dBCmdPersona = Consultas.dbCmdUpdatePersonas(iIdEntidad, sNombre, sApellido1, sApellido2, _
                                                   dtNacimiento, sSexo, bEmpleado, _
                                                   bArquitecto, bEncargante, sUpdateValues)
                alCmds.Add(dBCmdPersona)
            Else
                dBCmdOrganismo = Consultas.dbCmdUpdateOrganismos(iIdEntidad, sNombre, iIdTipoOrganismo, sUpdateValues)
                alCmds.Add(dBCmdOrganismo)
            End If

            ReDim dBCmdArray(alCmds.Count - 1)
            alCmds.CopyTo(dBCmdArray)
            Database("DBCentral").ExecuteTransaction(dBCmdArray)

            ' Si el update no afectó a filas es que no existe el registro y hay que insertarlo
            If Not TORNERA Then
                ' Runs after the batch has executed and separately from it, so its failure never
                ' undoes the colegiado update; an exception from either the update or the insert
                ' is dropped by the empty Catch.
                Try
                    If Database("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateColegiadoUltimaModificacionFecha(iIdColegiado)) = 0 Then
                        Database("DBCentral").ExecuteQuery(Consultas.dbCmdInsertColegiadoUltimaModificacionFecha(iIdColegiado))
                    End If
                Catch exins As Exception
                    ' Si peta al intentar actualizarlo o insertarlo, no hay que hacer nada, que peta por la restricción
                    ' de clave primaria
                End Try
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new entity and colegiado. It takes the next entity id from the
    ''' EntidadesExpedientes sequence, inserts the Entidades row, delegates the colegiado, detail,
    ''' attribute and status rows to the private overload on the same transaction, commits, and
    ''' returns the new entity id. The optional flags pass through unchanged.
    ''' </summary>
    Public Function InsertColegiado(ByVal iIdColegiado As Integer, _
                    ByVal iTipoEntidad As Integer, _
                    ByVal sNif As String, _
                    ByVal sObservaciones As String, _
                    ByVal iIdTipoColegiado As Integer, _
                    ByVal iIdResidencia As Integer, _
                    ByVal dtFechaPrimeraAlta As Date, _
                    ByVal sNumConsejoSup As String, _
                    ByVal iIdColegioOrigen As Number, _
                    ByVal sCodigoOrigen As String, _
                    ByVal iGestionCobro As Integer, _
                    ByVal bExtranjero As Boolean, _
                    ByVal bHabilitado As Boolean, _
                    ByVal sNombre As String, _
                    ByVal sApellido1 As String, _
                    ByVal sApellido2 As String, _
                    ByVal dtNacimiento As Date, _
                    ByVal sSexo As String, _
                    ByVal bEmpleado As Boolean, _
                    ByVal bArquitecto As Boolean, _
                    ByVal bEncargante As Boolean, _
                    ByVal iIdTipoOrganismo As Integer, _
                    ByVal sUsuario As String, _
                    Optional ByVal bActualizarIdColegiadoActualByNif As Boolean = False, _
                    Optional ByVal bActualizarIdColegiado As Boolean = False, _
                    Optional ByVal iIdColegiadoAntiguo As Integer = -1) As Integer

        Dim dBCmd As IDbCommand
        Dim dbConn As IDbConnection = Nothing
        Dim dbTrans As IDbTransaction = Nothing

        Try
            Dim iIdEntidad As Integer

            Dim sInsertSentence As String
            Dim sInsertValues As String

            Dim values() As Object = New Object(0) {sUsuario}

            sInsertSentence = ""
            sInsertValues = ""

            If Audit.IsAuditColumnsPresent Then
                sInsertSentence = Audit.GetSqlInsertIntoStringForAuditColumns()
                sInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(values)
            End If

            ' The sequence is read before OpenTransaction, so this number is obtained apart from
            ' the transaction that the later steps share.
            iIdEntidad = GetNextIdEntidad()

            dbTrans = Database("DBCentral").OpenTransaction()

            ' The connection is kept so the Finally block can close it together with the
            ' transaction, whether the work commits or rolls back.
            dbConn = dbTrans.Connection

            dBCmd = ComponentesDeServidor.Consultas.dbCmdInsertEntidades(iIdEntidad, iTipoEntidad, sNif, sInsertSentence, sInsertValues, sObservaciones)
            ' Enlisting the command in dbTrans puts the entity insert in the same unit as the rows
            ' the private overload adds next.
            dBCmd.Transaction = dbTrans

            Database("DBCentral").ExecuteQuery(dBCmd)

            InsertColegiado(dbTrans, iIdEntidad, iIdColegiado, iTipoEntidad, sNif, sObservaciones, iIdTipoColegiado, iIdResidencia, dtFechaPrimeraAlta, _
                sNumConsejoSup, iIdColegioOrigen, sCodigoOrigen, iGestionCobro, bExtranjero, bHabilitado, sNombre, _
                sApellido1, sApellido2, dtNacimiento, sSexo, bEmpleado, bArquitecto, bEncargante, iIdTipoOrganismo, _
                sUsuario, bActualizarIdColegiadoActualByNif, bActualizarIdColegiado, iIdColegiadoAntiguo)

            ' Commit comes only after the private overload returns; any exception before this
            ' point reaches a Catch below and rolls everything back, the Entidades row included.
            dbTrans.Commit()

            ' Si el update no afectó a filas es que no existe el registro y hay que insertarlo
            If Not TORNERA Then
                ' Done after Commit as separate statements, so a failure here is swallowed and the
                ' committed colegiado stays in place.
                Try
                    If Database("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateColegiadoUltimaModificacionFecha(iIdColegiado)) = 0 Then
                        Database("DBCentral").ExecuteQuery(Consultas.dbCmdInsertColegiadoUltimaModificacionFecha(iIdColegiado))
                    End If
                Catch exins As Exception
                    ' Si peta al intentar actualizarlo o insertarlo, no hay que hacer nada, que peta por la restricción
                    ' de clave primaria
                End Try
            End If

            Return iIdEntidad

        Catch ex As LogSavedException

            ' The private overload logs its own errors and throws LogSavedException, which lands
            ' here and is rolled back before being rethrown.
            If Not dbTrans Is Nothing Then dbTrans.Rollback()

            Throw ex

        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Runs on success and failure alike, with whatever dbTrans and dbConn hold, including
            ' Nothing when OpenTransaction itself failed.
            Database("DBCentral").CloseTransaction(dbTrans)
            Database("DBCentral").CloseConnection(dbConn)
        End Try

    End Function

    ''' <summary>
    ''' Turns an existing entity into a colegiado. dbCmdUpdateCompletoEntidades overwrites the
    ''' Entidades row with the given type, NIF and observations, the private overload then adds the
    ''' colegiado rows in the same transaction, and the method returns the same entity id. Unlike
    ''' the other public overload it does not refresh the last-modification record after committing.
    ''' </summary>
    Public Function InsertColegiado(ByVal iId_Entidad As Integer, ByVal iIdColegiado As Integer, _
                    ByVal iTipoEntidad As Integer, _
                    ByVal sNif As String, _
                    ByVal sObservaciones As String, _
                    ByVal iIdTipoColegiado As Integer, _
                    ByVal iIdResidencia As Integer, _
                    ByVal dtFechaPrimeraAlta As Date, _
                    ByVal sNumConsejoSup As String, _
                    ByVal iIdColegioOrigen As Number, _
                    ByVal sCodigoOrigen As String, _
                    ByVal iGestionCobro As Integer, _
                    ByVal bExtranjero As Boolean, _
                    ByVal bHabilitado As Boolean, _
                    ByVal sNombre As String, _
                    ByVal sApellido1 As String, _
                    ByVal sApellido2 As String, _
                    ByVal dtNacimiento As Date, _
                    ByVal sSexo As String, _
                    ByVal bEmpleado As Boolean, _
                    ByVal bArquitecto As Boolean, _
                    ByVal bEncargante As Boolean, _
                    ByVal iIdTipoOrganismo As Integer, _
                    ByVal sUsuario As String, _
                    Optional ByVal bActualizarIdColegiadoActualByNif As Boolean = False, _
                    Optional ByVal bActualizarIdColegiado As Boolean = False, _
                    Optional ByVal iIdColegiadoAntiguo As Integer = -1) As Integer

        Dim dBCmd As IDbCommand
        Dim dbConn As IDbConnection = Nothing
        Dim dbTrans As IDbTransaction = Nothing

        Try

            Dim sUpdateValues As String

            Dim values() As Object = New Object(0) {sUsuario}

            sUpdateValues = ""

            ' Only the update fragment is prepared here because the one statement this method
            ' builds itself is an update; the private overload computes its own insert fragments.
            If Audit.IsAuditColumnsPresent Then sUpdateValues = Audit.GetSqlUpdateValuesStringForAuditColumns(values)


            dbTrans = Database("DBCentral").OpenTransaction()

            dbConn = dbTrans.Connection

            dBCmd = ComponentesDeServidor.Consultas.dbCmdUpdateCompletoEntidades(iId_Entidad, iTipoEntidad, sNif, sObservaciones, sUpdateValues)
            dBCmd.Transaction = dbTrans

            Database("DBCentral").ExecuteQuery(dBCmd)

            InsertColegiado(dbTrans, iId_Entidad, iIdColegiado, iTipoEntidad, sNif, sObservaciones, iIdTipoColegiado, iIdResidencia, dtFechaPrimeraAlta, _
                sNumConsejoSup, iIdColegioOrigen, sCodigoOrigen, iGestionCobro, bExtranjero, bHabilitado, sNombre, _
                sApellido1, sApellido2, dtNacimiento, sSexo, bEmpleado, bArquitecto, bEncargante, iIdTipoOrganismo, _
                sUsuario, bActualizarIdColegiadoActualByNif, bActualizarIdColegiado, iIdColegiadoAntiguo)

            dbTrans.Commit()

            Return iId_Entidad


        Catch ex As LogSavedException

            If Not dbTrans Is Nothing Then dbTrans.Rollback()

            Throw ex

        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            Database("DBCentral").CloseTransaction(dbTrans)
            Database("DBCentral").CloseConnection(dbConn)
        End Try

    End Function

    ''' <summary>
    ''' Inserts every row a new colegiado needs, inside the caller's transaction: NIF history when
    ''' TORNERA is false, Colegiados, habilitado, the person or organism detail with a Sociedades
    ''' row for organisms, optional renumbering, default attributes, and opening colegial, labour
    ''' and payment status rows. It neither commits nor rolls back; failures are logged and rethrown
    ''' as LogSavedException so the public caller can roll back.
    ''' </summary>
    Private Function InsertColegiado(ByVal dbTrans As IDbTransaction, ByVal iId_Entidad As Integer, ByVal iIdColegiado As Integer, _
                    ByVal iTipoEntidad As Integer, _
                    ByVal sNif As String, _
                    ByVal sObservaciones As String, _
                    ByVal iIdTipoColegiado As Integer, _
                    ByVal iIdResidencia As Integer, _
                    ByVal dtFechaPrimeraAlta As Date, _
                    ByVal sNumConsejoSup As String, _
                    ByVal iIdColegioOrigen As Number, _
                    ByVal sCodigoOrigen As String, _
                    ByVal iGestionCobro As Integer, _
                    ByVal bExtranjero As Boolean, _
                    ByVal bHabilitado As Boolean, _
                    ByVal sNombre As String, _
                    ByVal sApellido1 As String, _
                    ByVal sApellido2 As String, _
                    ByVal dtNacimiento As Date, _
                    ByVal sSexo As String, _
                    ByVal bEmpleado As Boolean, _
                    ByVal bArquitecto As Boolean, _
                    ByVal bEncargante As Boolean, _
                    ByVal iIdTipoOrganismo As Integer, _
                    ByVal sUsuario As String, _
                    Optional ByVal bActualizarIdColegiadoActualByNif As Boolean = False, _
                    Optional ByVal bActualizarIdColegiado As Boolean = False, _
                    Optional ByVal iIdColegiadoAntiguo As Integer = -1) As Integer

        Dim dBCmd As IDbCommand
        Dim dBCmdUpdateIdColegiado As IDbCommand
        Dim dBCmdUpdateIdColegiadoByNif As IDbCommand
        Dim dBCmdSelectAtributosArq As IDbCommand
        Dim dBCmdInsertEstatus As IDbCommand
        Dim dBCmdInsertEstatusLaboral As IDbCommand
        Dim dBCmdInsertEstatusPagos As IDbCommand
        Dim dSet As DataSet
        Dim dRow As DataRow

        Try

            Dim sInsertSentence As String
            Dim sInsertValues As String

            Dim iCont As Integer
            Dim Valores() As Integer

            Dim values() As Object = New Object(0) {sUsuario}

            sInsertSentence = ""
            sInsertValues = ""

            If Audit.IsAuditColumnsPresent Then
                sInsertSentence = Audit.GetSqlInsertIntoStringForAuditColumns()
                sInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(values)
            End If

            ' Hay que guardar el registro del nif si no estamos en el estudio
            If Not TORNERA Then

                ' Stamped with Now, so the NIF history entry starts at the moment of insertion.
                dBCmd = ComponentesDeServidor.Consultas.dbCmdInsertNuevoNIF(iId_Entidad, sNif, Now, sInsertSentence, sInsertValues)
                dBCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dBCmd)

            End If

            ' The colegiado row goes in before the habilitado, detail, attribute and status rows,
            ' which all take iIdColegiado.
            dBCmd = Consultas.dbCmdInsertColegiados(iIdColegiado, iId_Entidad, iIdTipoColegiado, _
                                              iIdResidencia, dtFechaPrimeraAlta, sObservaciones, _
                                              sNumConsejoSup, iIdColegioOrigen, sCodigoOrigen, _
                                              iGestionCobro, bExtranjero, sUsuario)
            dBCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dBCmd)

            dBCmd = Consultas.dbCmdInsertHabilitados(iIdColegiado, Now, bHabilitado, sUsuario)
            dBCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dBCmd)

            'Insertamos en alguna de las tablas secundarias.
            If iIdTipoColegiado = 1 Then
                dBCmd = Consultas.dbCmdInsertPersonas(iId_Entidad, sNombre, sApellido1, sApellido2, _
                                         dtNacimiento, sSexo, bEmpleado, bArquitecto, bEncargante, sInsertSentence, sInsertValues)
                dBCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dBCmd)

            Else
                dBCmd = Consultas.dbCmdInsertOrganismos(iId_Entidad, sNombre, iIdTipoOrganismo, sUsuario)
                dBCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dBCmd)
                'Insertamos las características de la Sociedad
                dBCmd = Consultas.dbCmdInsertSociedades(iIdColegiado, Now, Now, sUsuario)
                dBCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dBCmd)
            End If

            'Al dar de alta un nuevo colegiado...
            'Si estamos actualizando el id de colegiado actual, lo hacemos con el id colegiado antiguo asignado
            If bActualizarIdColegiado Then

                ' Receives iIdColegiadoAntiguo and the new id; if the caller sets the flag without
                ' giving an old id, the -1 default is passed on as is.
                dBCmdUpdateIdColegiado = Consultas.dbCmdUpdateIdColegiadoActual(iIdColegiadoAntiguo, iIdColegiado, sUsuario)
                dBCmdUpdateIdColegiado.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dBCmdUpdateIdColegiado)

            End If

            ' Independent of the previous flag; when both are set, the old-id update runs first
            ' and the NIF-based one second.
            If bActualizarIdColegiadoActualByNif Then

                dBCmdUpdateIdColegiadoByNif = Consultas.dbCmdUpdateIdColegiadoActualByNif(iIdColegiado, sNif, sUsuario)
                dBCmdUpdateIdColegiadoByNif.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dBCmdUpdateIdColegiadoByNif)

            End If

            ''Insertamos los atributos.
            Valores = New Integer() {1, 2, 3, 4, 6, 5, 7}
            ' The seven ids in Valores select the attribute rows, and this select is not given
            ' dbTrans; each returned row is then inserted for the colegiado with its
            ' valor_Defecto.
            dBCmdSelectAtributosArq = Consultas.dbCmdSelectAtributosArq(Valores)
            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dBCmdSelectAtributosArq, dSet, "Atributos")


            ' One insert per returned attribute, each enlisted in the transaction; when the select
            ' returns no rows the colegiado gets no attributes.
            For iCont = 0 To dSet.Tables(0).Rows.Count - 1
                dBCmd = Consultas.dbCmdInsertNuevoAtributoColegiado(iIdColegiado, _
                      dSet.Tables(0).Rows(iCont).Item("id_Ambito"), _
                      dSet.Tables(0).Rows(iCont).Item("id_Atributo"), _
                       dSet.Tables(0).Rows(iCont).Item("valor_Defecto"), sInsertSentence, sInsertValues)
                dBCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dBCmd)
            Next iCont

            ''Insertamos los EstatusColegial
            dBCmdInsertEstatus = Consultas.dbCmdInsertEstatusColegial(iIdColegiado, _
                         Now, Nothing, iIdResidencia, Nothing, 1, sInsertSentence, sInsertValues)
            ' Three opening status rows are written, each starting at Now with Nothing as the end
            ' date and the same trailing value 1; only the colegial one also records
            ' iIdResidencia.
            dBCmdInsertEstatus.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dBCmdInsertEstatus)

            ''Insertamos los EstatusLaboral
            dBCmdInsertEstatusLaboral = Consultas.dbCmdInsertEstatusLaboral(iIdColegiado, _
                         Now, Nothing, 1, sInsertSentence, sInsertValues)
            dBCmdInsertEstatusLaboral.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dBCmdInsertEstatusLaboral)

            ''Insertamos los EstatusPagos
            dBCmdInsertEstatusPagos = Consultas.dbCmdInsertEstatusPagos(iIdColegiado, _
                         Now, Nothing, 1, sInsertSentence, sInsertValues)
            dBCmdInsertEstatusPagos.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dBCmdInsertEstatusPagos)

            ' Returns the entity id it was given, so both public overloads can hand it straight
            ' back.
            Return iId_Entidad
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Function

#Region " Funciones de sequence "

    ''' <summary>
    ''' Returns the next value of the ARQColegiados sequence; it does not consult the code ranges
    ''' that GetIdColegiadosSegunTipo searches.
    ''' </summary>
    Public Function GetNextNumeroColegiado() As Integer

        Dim iRes As Integer

        Try

            iRes = Database("DBCentral").Sequences.GetNextSequence(Constantes.Secuencias.ARQColegiados)
            Return iRes

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Supplies new entity ids, from the EntidadesExpedientes sequence, to the public
    ''' InsertColegiado overload that creates an entity.
    ''' </summary>
    Public Function GetNextIdEntidad() As Integer

        Dim iRes As Integer

        Try

            iRes = Database("DBCentral").Sequences.GetNextSequence(Constantes.Secuencias.EntidadesExpedientes)
            Return iRes

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Resolves the entity behind a colegiado with one scalar query; most methods here call it
    ''' first, and GetColegiado reaches it twice, directly and through GetDomTelMails. The command
    ''' is disposed in Finally, and the result is returned after the Try.
    ''' </summary>
    Public Function GetIdEntidadFromIdColegiado(ByVal iIdColegiado As Integer) As Integer

        Dim iRes As Integer

        Dim cmd As IDbCommand = Nothing

        Try

            cmd = Consultas.dbCmdSelectEntidadFromColegiado(iIdColegiado)

            iRes = Database("DBCentral").GetScalarFromQuery(cmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not cmd Is Nothing Then

                cmd.Dispose()
                cmd = Nothing
            End If

        End Try


        Return iRes

    End Function


    ''' <summary>
    ''' Reads the first Colegiado row for the entity and returns its id_Colegiado; when the entity
    ''' has no colegiado row, iRes keeps its default and 0 is returned.
    ''' </summary>
    Public Function GetIdColegiadoFromIdEntidad(ByVal iIdEntidad As Integer) As Integer

        Dim iRes As Integer
        Dim dSet As DataSet
        Dim cmd As IDbCommand = Nothing

        Try

            dSet = New DataSet
            cmd = Consultas.dbCmdSelectColegiadoIdentidad(iIdEntidad)
            Database("DBCentral").GetDataSetFromQuery(cmd, dSet, "Colegiado")

            If dSet.Tables("Colegiado").Rows.Count > 0 Then iRes = CType(dSet.Tables("Colegiado").Rows(0).Item("id_Colegiado"), Integer)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not cmd Is Nothing Then

                cmd.Dispose()
                cmd = Nothing
            End If

        End Try


        Return iRes

    End Function


    ''' <summary>
    ''' Same query as GetIdColegiadoFromIdEntidad but returns id_Colegiado_actual, the column
    ''' GetColegiado uses to name the documentation folder; it also returns 0 when nothing matches.
    ''' </summary>
    Public Function GetIdColegiadoActualFromIdEntidad(ByVal iIdEntidad As Integer) As Integer

        Dim iRes As Integer
        Dim dSet As DataSet
        Dim cmd As IDbCommand = Nothing

        Try

            dSet = New DataSet
            cmd = Consultas.dbCmdSelectColegiadoIdentidad(iIdEntidad)
            Database("DBCentral").GetDataSetFromQuery(cmd, dSet, "Colegiado")

            If dSet.Tables("Colegiado").Rows.Count > 0 Then iRes = CType(dSet.Tables("Colegiado").Rows(0).Item("id_Colegiado_actual"), Integer)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not cmd Is Nothing Then

                cmd.Dispose()
                cmd = Nothing
            End If

        End Try


        Return iRes

    End Function

    ''' <summary>
    ''' Returns a DataSet with a single Domicilios table for the colegiado's entity in the given
    ''' language.
    ''' </summary>
    Public Function GetDomiciliosColegiado(ByVal iIdColegiado As Integer, ByVal iIdIdioma As Integer) As DataSet

        Dim dBCmd As IDbCommand
        Dim dSet As DataSet
        Dim iId_Entidad As Integer

        Try

            iId_Entidad = Me.GetIdEntidadFromIdColegiado(iIdColegiado)
            dBCmd = ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(iId_Entidad, iIdIdioma)
            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSet, "Domicilios")
            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not dBCmd Is Nothing Then

                dBCmd.Dispose()
                dBCmd = Nothing
            End If
        End Try


    End Function
    ''' <summary>
    ''' Same entity-based lookup as GetDomiciliosColegiado; the table is named Telefonos.
    ''' </summary>
    Public Function GetTelefonosColegiado(ByVal iIdColegiado As Integer, ByVal iIdIdioma As Integer) As DataSet

        Dim dBCmd As IDbCommand
        Dim dSet As DataSet
        Dim iId_Entidad As Integer

        Try

            iId_Entidad = Me.GetIdEntidadFromIdColegiado(iIdColegiado)
            dBCmd = ComponentesDeServidor.Consultas.dbCmdSelectTelefonos(iId_Entidad, iIdIdioma)
            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSet, "Telefonos")
            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not dBCmd Is Nothing Then

                dBCmd.Dispose()
                dBCmd = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Same entity-based lookup as GetDomiciliosColegiado; the table is named Mails.
    ''' </summary>
    Public Function GetMailsColegiado(ByVal iIdColegiado As Integer, ByVal iIdIdioma As Integer) As DataSet

        Dim dBCmd As IDbCommand
        Dim dSet As DataSet
        Dim iId_Entidad As Integer

        Try

            iId_Entidad = Me.GetIdEntidadFromIdColegiado(iIdColegiado)
            dBCmd = ComponentesDeServidor.Consultas.dbCmdSelectMails(iId_Entidad, iIdIdioma)
            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSet, "Mails")
            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not dBCmd Is Nothing Then

                dBCmd.Dispose()
                dBCmd = Nothing
            End If
        End Try

    End Function

    ''Funcionalidad para extraer los códigos máximos para cada tipo de colegiado
    Public Function GetIdColegiadosSegunTipo() As Array
        ' Returns five candidate codes, one per range: index 0 architects, 1 older societies, 2
        ' habilitados, 3 professional societies, 4 multidisciplinary societies. A slot holds the
        ' start of its range when the range has no code yet, otherwise one step past the extreme
        ' code found. Under OleDB every range counts upward; under SqlServer the first two count
        ' downward through negative codes, and with any other provider all five slots stay
        ' Nothing.
        Dim cmd1 As System.Data.IDbCommand = Nothing
        Dim cmd2 As System.Data.IDbCommand = Nothing

        Dim cmd3 As IDbCommand = Nothing
        Dim cmd4 As IDbCommand
        Dim cmd5 As IDbCommand

        Dim sqlQuery As String
        ' Declared with upper bound 4, giving five slots, indexes 0 to 4.
        Dim aColegiadoId(4) As Object
        Try

            ' Worked example: if the highest architect code between 1 and 8999 is 1234, slot 0
            ' becomes 1235; if no architect code exists yet, it becomes 1.
            If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
                sqlQuery = "Select Max(col.Id_Colegiado) " & _
                "from arq_colegiados as col " & _
                "where col.id_tipo_colegiado= " + CStr(TiposColegiados.Arquitectos) + _
                "and col.id_colegiado >= " & CStr(CODIGO_COLEGIADO_MIN) & _
                "and col.id_colegiado <= " & CStr(CODIGO_COLEGIADO_MAX)

                cmd1 = Database("DBCentral").NewCommand(sqlQuery)
                aColegiadoId(0) = Database("DBCentral").GetScalarFromQuery(cmd1)

                ' A Nothing or NULL maximum means the range holds no code yet.
                If aColegiadoId(0) Is Nothing OrElse IsDBNull(aColegiadoId(0)) Then
                    aColegiadoId(0) = CODIGO_COLEGIADO_MIN
                Else
                    aColegiadoId(0) = aColegiadoId(0) + 1
                End If

                '# SOCIEDAD
                sqlQuery = "Select Max(col.Id_Colegiado) " & _
                "from arq_colegiados as col " & _
                "where col.id_tipo_colegiado= " + CStr(TiposColegiados.Sociedades) + _
                "and col.id_colegiado >= " & CStr(CODIGO_COLEGIADO_SOCIEDAD_MIN) & _
                "and col.id_colegiado <= " & CStr(CODIGO_COLEGIADO_SOCIEDAD_MAX)

                ' Same rule for the 9000 to 9999 range filtered by TiposColegiados.Sociedades: a
                ' maximum of 9003 gives 9004, and an empty range gives 9000.
                cmd2 = Database("DBCentral").NewCommand(sqlQuery)
                aColegiadoId(1) = Database("DBCentral").GetScalarFromQuery(cmd2)

                If aColegiadoId(1) Is Nothing OrElse IsDBNull(aColegiadoId(1)) Then
                    aColegiadoId(1) = CODIGO_COLEGIADO_SOCIEDAD_MIN
                Else
                    aColegiadoId(1) = aColegiadoId(1) + 1
                End If

                '# HABILITADO
                sqlQuery = "Select Max(col.Id_Colegiado) " & _
                                "from arq_colegiados as col " & _
                                " where col.id_colegiado >= " & CStr(CODIGO_COLEGIADO_HABILITADO_MIN) & _
                                " and col.id_colegiado <= " & CStr(CODIGO_COLEGIADO_HABILITADO_MAX)
                ' The habilitado, professional society and multidisciplinary queries do not filter
                ' by colegiado type, so any code in the numeric range counts.
                cmd3 = Database("DBCentral").NewCommand(sqlQuery)
                aColegiadoId(2) = Database("DBCentral").GetScalarFromQuery(cmd3)

                If aColegiadoId(2) Is Nothing OrElse IsDBNull(aColegiadoId(2)) Then
                    aColegiadoId(2) = CODIGO_COLEGIADO_HABILITADO_MIN
                Else
                    aColegiadoId(2) = aColegiadoId(2) + 1
                End If


                '# SOCIEDAD_PROFESIONAL
                sqlQuery = "Select Max(col.Id_Colegiado) " & _
                                "from arq_colegiados as col " & _
                                " where col.id_colegiado >= " & CStr(CODIGO_COLEGIADO_SOCIEDAD_PROFESIONAL_MIN) & _
                                " and col.id_colegiado <= " & CStr(CODIGO_COLEGIADO_SOCIEDAD_PROFESIONAL_MAX)
                cmd4 = Database("DBCentral").NewCommand(sqlQuery)
                aColegiadoId(3) = Database("DBCentral").GetScalarFromQuery(cmd4)

                If aColegiadoId(3) Is Nothing OrElse IsDBNull(aColegiadoId(3)) Then
                    aColegiadoId(3) = CODIGO_COLEGIADO_SOCIEDAD_PROFESIONAL_MIN
                Else
                    aColegiadoId(3) = aColegiadoId(3) + 1
                End If


                '# SOCIEDAD_MULTIDISCIPLINAR
                sqlQuery = "Select Max(col.Id_Colegiado) " & _
                                "from arq_colegiados as col " & _
                                " where col.id_colegiado >= " & CStr(CODIGO_COLEGIADO_SOCIEDAD_MULTIDISCIPLINAR_MIN)
                ' With no upper bound, the highest code of 30000 or more is used; an empty range
                ' gives 30000.
                cmd5 = Database("DBCentral").NewCommand(sqlQuery)
                aColegiadoId(4) = Database("DBCentral").GetScalarFromQuery(cmd5)

                If aColegiadoId(4) Is Nothing OrElse IsDBNull(aColegiadoId(4)) Then
                    aColegiadoId(4) = CODIGO_COLEGIADO_SOCIEDAD_MULTIDISCIPLINAR_MIN
                Else
                    aColegiadoId(4) = aColegiadoId(4) + 1
                End If

            ElseIf Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then

                ' On SqlServer the architect range is searched among negative codes between -8999
                ' and -1, taking the minimum because these codes grow away from zero.
                sqlQuery = "Select Min(col.Id_Colegiado) " & _
               "from arq_colegiados as col " & _
               "where col.id_tipo_colegiado= " + CStr(TiposColegiados.Arquitectos) + _
               "and col.id_colegiado <= - " & CStr(CODIGO_COLEGIADO_MIN) & _
               "and col.id_colegiado >= - " & CStr(CODIGO_COLEGIADO_MAX)

                cmd1 = Database("DBCentral").NewCommand(sqlQuery)
                aColegiadoId(0) = Database("DBCentral").GetScalarFromQuery(cmd1)

                ' Example: if the lowest negative architect code is -57, slot 0 becomes -58; with
                ' none yet it starts at -1.
                If aColegiadoId(0) Is Nothing OrElse IsDBNull(aColegiadoId(0)) Then
                    aColegiadoId(0) = -1
                Else
                    aColegiadoId(0) = aColegiadoId(0) - 1
                End If

                '# SOCIEDAD
                sqlQuery = "Select Min(col.Id_Colegiado) " & _
                "from arq_colegiados as col " & _
                "where col.id_tipo_colegiado= " + CStr(TiposColegiados.Sociedades) + _
                "and col.id_colegiado <= - " & CStr(CODIGO_COLEGIADO_SOCIEDAD_MIN) & _
                "and col.id_colegiado >= - " & CStr(CODIGO_COLEGIADO_SOCIEDAD_MAX)

                cmd2 = Database("DBCentral").NewCommand(sqlQuery)
                aColegiadoId(1) = Database("DBCentral").GetScalarFromQuery(cmd2)

                If aColegiadoId(1) Is Nothing OrElse IsDBNull(aColegiadoId(1)) Then
                    ' An empty society range starts at -9000; a minimum of -9010 gives -9011.
                    aColegiadoId(1) = CODIGO_COLEGIADO_SOCIEDAD_MIN * (-1)
                Else
                    aColegiadoId(1) = aColegiadoId(1) - 1
                End If

                '# HABILITADO
                sqlQuery = "Select Max(col.Id_Colegiado) " & _
                                "from arq_colegiados as col " & _
                                " where col.id_colegiado >= " & CStr(CODIGO_COLEGIADO_HABILITADO_MIN) & _
                                " and col.id_colegiado <= " & CStr(CODIGO_COLEGIADO_HABILITADO_MAX)
                ' The remaining three ranges stay positive and use the same maximum plus one rule
                ' as the OleDB branch.
                cmd3 = Database("DBCentral").NewCommand(sqlQuery)
                aColegiadoId(2) = Database("DBCentral").GetScalarFromQuery(cmd3)

                If aColegiadoId(2) Is Nothing OrElse IsDBNull(aColegiadoId(2)) Then
                    aColegiadoId(2) = CODIGO_COLEGIADO_HABILITADO_MIN
                Else
                    aColegiadoId(2) = aColegiadoId(2) + 1
                End If

                '# SOCIEDAD_PROFESIONAL
                sqlQuery = "Select Max(col.Id_Colegiado) " & _
                                "from arq_colegiados as col " & _
                                " where col.id_colegiado >= " & CStr(CODIGO_COLEGIADO_SOCIEDAD_PROFESIONAL_MIN) & _
                                " and col.id_colegiado <= " & CStr(CODIGO_COLEGIADO_SOCIEDAD_PROFESIONAL_MAX)
                cmd4 = Database("DBCentral").NewCommand(sqlQuery)
                aColegiadoId(3) = Database("DBCentral").GetScalarFromQuery(cmd4)

                If aColegiadoId(3) Is Nothing OrElse IsDBNull(aColegiadoId(3)) Then
                    aColegiadoId(3) = CODIGO_COLEGIADO_SOCIEDAD_PROFESIONAL_MIN
                Else
                    aColegiadoId(3) = aColegiadoId(3) + 1
                End If

                '# SOCIEDAD_MULTIDISCIPLINAR
                sqlQuery = "Select Max(col.Id_Colegiado) " & _
                                "from arq_colegiados as col " & _
                                " where col.id_colegiado >= " & CStr(CODIGO_COLEGIADO_SOCIEDAD_MULTIDISCIPLINAR_MIN)
                cmd5 = Database("DBCentral").NewCommand(sqlQuery)
                aColegiadoId(4) = Database("DBCentral").GetScalarFromQuery(cmd5)

                If aColegiadoId(4) Is Nothing OrElse IsDBNull(aColegiadoId(4)) Then
                    aColegiadoId(4) = CODIGO_COLEGIADO_SOCIEDAD_MULTIDISCIPLINAR_MIN
                Else
                    aColegiadoId(4) = aColegiadoId(4) + 1
                End If

            End If

            ' Empty-range slots hold the Integer constants, and the others hold the scalar value
            ' plus or minus 1, all returned in an Array of Object.
            Return aColegiadoId

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

            If Not cmd1 Is Nothing Then
                cmd1.Dispose()
                cmd1 = Nothing
            End If

            If Not cmd2 Is Nothing Then
                cmd2.Dispose()
                cmd2 = Nothing
            End If

            If Not cmd3 Is Nothing Then
                cmd3.Dispose()
                cmd3 = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Adds the address, phone and mail tables for the colegiado's entity to the DataSet passed in,
    ''' through three Entidad calls; nothing is returned, so the caller's DataSet is the result,
    ''' which GetColegiado relies on.
    ''' </summary>
    Public Sub GetDomTelMails(ByVal iIdColegiado As Integer, ByVal dSet As DataSet, ByVal iIdIdioma As Integer)

        Dim iId_Entidad As Integer
        Dim ent As Entidad

        Try

            iId_Entidad = Me.GetIdEntidadFromIdColegiado(iIdColegiado)
            ent = New Entidad()
            ent.GetDomicilios(iId_Entidad, dSet, iIdIdioma)
            ent.GetTelefonos(iId_Entidad, dSet, iIdIdioma)
            ent.GetMails(iId_Entidad, dSet, iIdIdioma)


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ent = Nothing
        End Try


    End Sub

    ''Funciones para la sincronización y la extracción como sociedades.
    Public Function GetColegiadosDeSociedad(ByVal iIdColegiado As Integer) As DataTable

        ' Fills the society's members into a DatosPersonales table and returns a Copy; the copy
        ' belongs to no DataSet, so the caller can add it to its own, and it is independent of
        ' dSetSociedad, which Finally disposes.
        Dim dBCmd As IDbCommand
        Dim dSetSociedad As DataSet

        Try

            dSetSociedad = New DataSet
            dBCmd = Consultas.dbCmdSelectColegiadosSociedad(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSetSociedad, "DatosPersonales")
            Return dSetSociedad.Tables(0).Copy()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not dBCmd Is Nothing Then
                dBCmd.Dispose()
                dBCmd = Nothing
            End If

            If Not dSetSociedad Is Nothing Then
                dSetSociedad.Dispose()
                dSetSociedad = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Same copy-and-dispose pattern as GetColegiadosDeSociedad, using the names query.
    ''' </summary>
    Public Function GetNombreColegiadosDeSociedad(ByVal iIdColegiado As Integer) As DataTable

        Dim dBCmd As IDbCommand
        Dim dSetSociedad As DataSet

        Try

            dSetSociedad = New DataSet
            dBCmd = Consultas.dbCmdSelectNombreColegiadosSociedad(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSetSociedad, "DatosPersonales")
            Return dSetSociedad.Tables(0).Copy()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not dBCmd Is Nothing Then
                dBCmd.Dispose()
                dBCmd = Nothing
            End If

            If Not dSetSociedad Is Nothing Then
                dSetSociedad.Dispose()
                dSetSociedad = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Returns the societies a colegiado belongs to, copied out before the DataSet is disposed; the
    ''' table is also named DatosPersonales.
    ''' </summary>
    Public Function GetSociedadesDeColegiado(ByVal iIdColegiado As Integer) As DataTable

        Dim dBCmd As IDbCommand
        Dim dSet As DataSet

        Try

            dSet = New DataSet
            dBCmd = Consultas.dbCmdSelectsociedadesColegiado(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSet, "DatosPersonales")
            Return dSet.Tables(0).Copy()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not dBCmd Is Nothing Then
                dBCmd.Dispose()
                dBCmd = Nothing
            End If

            If Not dSet Is Nothing Then
                dSet.Dispose()
                dSet = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Uses the same query as GetIdColegiadoFromIdEntidad but only counts rows: one or more gives
    ''' True, zero gives False.
    ''' </summary>
    Public Function GetEsColegiado(ByVal iIdEntidad As Integer) As Boolean
        ''Este método nos determina si una entidad es colegiado en el sistema de información o no
        Dim dbCmd As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet
            dbCmd = Consultas.dbCmdSelectColegiadoIdentidad(iIdEntidad)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Arquitectos")
            If dSet.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            'Verificamos que los recordsets hayan sido cerrados (es por si se generó excepción antes de llegar a cerrarlos.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            If Not dSet Is Nothing Then
                dSet.Dispose()
                dSet = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    ''' Looks up by colegiado id rather than entity id; CompruebaColegiadoAnterior and
    ''' CompruebaColegiadoSiguiente reuse the same query.
    ''' </summary>
    Public Function ExisteColegiado(ByVal iIdColegiado As Integer) As Boolean
        ''Este método nos determina si existe ya un colegiado con estos datos.
        ''Debe de ser sociedad o persona

        Dim dbCmd As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet
            dbCmd = Consultas.dbCmdSelectColegiado(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Arquitectos")
            If dSet.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            'Verificamos que los recordsets hayan sido cerrados (es por si se generó excepción antes de llegar a cerrarlos.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            If Not dSet Is Nothing Then
                dSet.Dispose()
                dSet = Nothing
            End If

        End Try
    End Function

    'Devuelve verdadero si el colegiado tiene al menos un aviso.
    Public Function TieneAvisosPendientes(ByVal iIdColegiado As Integer) As Boolean

        Dim cmdCountAvisos As IDbCommand

        Try
            ' The function name serves as the result variable: it starts False and turns True only
            ' for a count above zero.
            TieneAvisosPendientes = False

            cmdCountAvisos = Consultas.dbCmdSelectCountAvisosColegiado(iIdColegiado)
            Dim iContAvisos As Integer = Database("DBCentral").GetScalarFromQuery(cmdCountAvisos)

            If iContAvisos > 0 Then TieneAvisosPendientes = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            'Verificamos que los recordsets hayan sido cerrados (es por si se generó excepción antes de llegar a cerrarlos.
            If Not cmdCountAvisos Is Nothing Then
                cmdCountAvisos.Dispose()
                cmdCountAvisos = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Returns a DataSet with one AvisosColegiado table for a single colegiado.
    ''' </summary>
    Public Function GetAvisosColegiado(ByVal iIdColegiado As Integer) As DataSet
        Dim cmdAviso As IDbCommand
        Dim dSet As DataSet

        Try

            dSet = New DataSet
            cmdAviso = Consultas.dbCmdSelectAvisosColegiado(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(cmdAviso, dSet, "AvisosColegiado")

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not cmdAviso Is Nothing Then
                cmdAviso.Dispose()
                cmdAviso = Nothing
            End If
            If Not dSet Is Nothing Then
                dSet.Dispose()
                dSet = Nothing
            End If

        End Try

    End Function
    ''' <summary>
    ''' The ids arrive as one string, passed unchanged to Consultas; the result table is named
    ''' AvisosColegiados.
    ''' </summary>
    Public Function GetAvisosColegiados(ByVal sIdsColegiados As String) As DataSet
        Dim cmdAviso As IDbCommand
        Dim dSet As DataSet

        Try

            dSet = New DataSet
            cmdAviso = Consultas.dbCmdSelectAvisosColegiados(sIdsColegiados)
            Database("DBCentral").GetDataSetFromQuery(cmdAviso, dSet, "AvisosColegiados")

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not cmdAviso Is Nothing Then
                cmdAviso.Dispose()
                cmdAviso = Nothing
            End If
            If Not dSet Is Nothing Then
                dSet.Dispose()
                dSet = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Casts the scalar straight to TiposHabilitados; a number with no matching member still
    ''' converts, because enum casts do not check membership.
    ''' </summary>
    Public Function DameTipoHabilitadoVigente(ByVal iIdColegiado As Integer) As TiposHabilitados
        Dim cmdTipoHab As IDbCommand

        Try

            cmdTipoHab = Consultas.dbCmdSelectTipoHabilitado(iIdColegiado)
            DameTipoHabilitadoVigente = CType(Database("DBCentral").GetScalarFromQuery(cmdTipoHab), TiposHabilitados)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' iIdColegiado has no declared type, so it arrives as Object and CType turns it into an
    ''' Integer before the query is built; "42" is accepted, while a non-numeric string raises an
    ''' InvalidCastException that is logged.
    ''' </summary>
    Public Function DameGestionCobro(ByVal iIdColegiado) As Integer
        Dim cmdGestion As IDbCommand

        Try
            cmdGestion = Consultas.dbCmdSelectGestionCobroArq(CType(iIdColegiado, Integer))
            DameGestionCobro = CType(Database("DBCentral").GetScalarFromQuery(cmdGestion), Integer)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same untyped parameter handling as DameGestionCobro; returns the colegiado type id as an
    ''' Integer.
    ''' </summary>
    Public Function DameTipoColegiado(ByVal iIdColegiado) As Integer
        Dim cmdTipoColegiado As IDbCommand

        Try
            cmdTipoColegiado = Consultas.dbCmdSelectTipoColegiado(CType(iIdColegiado, Integer))
            DameTipoColegiado = CType(Database("DBCentral").GetScalarFromQuery(cmdTipoColegiado), Integer)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns, after the Try block, a DataSet with one Estatus_Colegial table; DameEstatusLaboral
    ''' and DameEstatusPagos do the same for Estatus_Laboral and Estatus_Pagos.
    ''' </summary>
    Public Function DameEstatusColegial(ByVal iIdColegiado) As DataSet
        Dim cmdEstColeg As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet
            cmdEstColeg = Consultas.dbCmdSelectArqEstatusColegial(CType(iIdColegiado, Integer))
            Database("DBCentral").GetDataSetFromQuery(cmdEstColeg, dSet, "Estatus_Colegial")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return dSet
    End Function

    ''' <summary>
    ''' Same pattern as DameEstatusColegial with the labour status query.
    ''' </summary>
    Public Function DameEstatusLaboral(ByVal iIdColegiado) As DataSet
        Dim cmdEstLab As IDbCommand
        Dim dSet As DataSet

        Try

            dSet = New DataSet
            cmdEstLab = Consultas.dbCmdSelectArqEstatusLaboral(CType(iIdColegiado, Integer))
            Database("DBCentral").GetDataSetFromQuery(cmdEstLab, dSet, "Estatus_Laboral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return dSet
    End Function

    ''' <summary>
    ''' Same pattern as DameEstatusColegial with the payment status query.
    ''' </summary>
    Public Function DameEstatusPagos(ByVal iIdColegiado) As DataSet
        Dim cmdEstPag As IDbCommand
        Dim dSet As DataSet

        Try

            dSet = New DataSet
            cmdEstPag = Consultas.dbCmdSelectArqEstatusPagos(CType(iIdColegiado, Integer))
            Database("DBCentral").GetDataSetFromQuery(cmdEstPag, dSet, "Estatus_Pagos")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return dSet
    End Function

    ''' <summary>
    ''' Collects what is needed to attach a colegiado to a document entering on
    ''' dtFechaEntradaDocumento: entity, colegiado, person or organism detail, payment management,
    ''' economic status, incompatibilities, personal discounts, sanctions, members for society
    ''' types, and one mail row. Like GetColegiado, it reads Rows(0) of Entidades and Colegiados
    ''' without checking counts.
    ''' </summary>
    Public Function DameInfoParaAñadirColegiadoDocumento(ByVal iIdColegiado As Integer, ByVal dtFechaEntradaDocumento As DateTime) As DataSet
        Dim oEntidad1 As New Entidad
        Dim cmdColeg As IDbCommand
        Dim cmdEntidad As IDbCommand
        Dim cmdDireccion As IDbCommand
        Dim cmdGestCobro As IDbCommand
        Dim cmdEstEcon As IDbCommand
        Dim cmdIncompat As IDbCommand
        Dim cmdDirectores As IDbCommand
        Dim cmdDescPersonales As IDbCommand
        Dim cmdSanciones As IDbCommand
        Dim dSet As DataSet
        Dim iIdEntidad As Integer
        Dim dT As DataTable

        Try

            dSet = New DataSet

            iIdEntidad = GetIdEntidadFromIdColegiado(iIdColegiado)
            cmdEntidad = ComponentesDeServidor.Consultas.dbCmdSelectEntidades(iIdEntidad)
            Database("DBCentral").GetDataSetFromQuery(cmdEntidad, dSet, TABLA_ENTIDADES)

            ' cargamos los datos sobre colegiado
            cmdColeg = Consultas.dbCmdSelectColegiadoParaAltaDocumento(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(cmdColeg, dSet, TABLA_COLEGIADOS)

            If dSet.Tables(TABLA_ENTIDADES).Rows(0).Item(CAMPO_ID_TIPO_ENTIDAD) = 1 Then

                'Es una PERSONA
                cmdDireccion = Consultas.dbCmdSelectPersonas(iIdEntidad)
                Database("DBCentral").GetDataSetFromQuery(cmdDireccion, dSet, TABLA_PERSONAS)
            Else
                'Es un ORGANISMO
                cmdDireccion = Consultas.dbCmdSelectOrganismos(iIdEntidad)
                Database("DBCentral").GetDataSetFromQuery(cmdDireccion, dSet, TABLA_ORGANISMOS)
            End If

            cmdGestCobro = Consultas.dbCmdSelectGestionCobroArq(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(cmdGestCobro, dSet, "GestionCobro")

            cmdEstEcon = Consultas.dbCmdSelectEstatusEconomicoColegiado(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(cmdEstEcon, dSet, "InfoEstatusEconomico")

            cmdIncompat = Consultas.dbCmdSelectIncompatibilidadesArq(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(cmdIncompat, dSet, "InfoIncompatibilidades")

            cmdDescPersonales = Consultas.dbCmdSelectDescuentosPersonalesArq(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(cmdDescPersonales, dSet, "InfoDescuentosPersonales")


            ' Only sanctions and society members are filtered by the document date; the other
            ' tables ignore it.
            cmdSanciones = Consultas.dbCmdSelectSancionesArq(iIdColegiado, dtFechaEntradaDocumento)
            Database("DBCentral").GetDataSetFromQuery(cmdSanciones, dSet, "InfoSanciones")

            ' Cargamos condicionado a si el colegiado es sociedad/despacho colectivo
            If dSet.Tables(TABLA_COLEGIADOS).Rows(0)("id_tipo_colegiado") = TiposColegiados.Sociedades _
                            Or dSet.Tables(TABLA_COLEGIADOS).Rows(0)("id_tipo_colegiado") = TiposColegiados.SociedadMultidisciplinar _
                            Or dSet.Tables(TABLA_COLEGIADOS).Rows(0)("id_tipo_colegiado") = TiposColegiados.SociedadProfesional Then

                ' Reached for any of the three society types; persons get no ColegiadosSociedad
                ' table at all, so readers must check that it exists.
                cmdDirectores = Consultas.dbCmdSelectNombreColegiadosSociedad(iIdColegiado, dtFechaEntradaDocumento)
                Database("DBCentral").GetDataSetFromQuery(cmdDirectores, dSet, "ColegiadosSociedad")

            End If

            'Carga del mail de visados

            dT = New DataTable("MailVisadosTortafen")
            dT.Columns.Add("Mail") ' 1. mail alternativo
            ' The table has exactly one row, holding whatever GetMailVigente returns for the
            ' entity and this mail type, so readers can take Rows(0) without a count check.
            dT.Rows.Add(oEntidad1.GetMailVigente(iIdEntidad, TiposMail.VisadosTortafen))
            dSet.Tables.Add(dT)


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oEntidad1 = Nothing
        End Try

        Return dSet

    End Function

#End Region


    'Función que nos dice si el colegiado tiene anterior.
    Public Function CompruebaColegiadoAnterior(ByVal iIdColegiado As Integer) As Integer
        Dim cmdColegiado As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet

            Dim iContador As Integer
            ' Checks only the id just below: for 57 it looks for 56 and returns 56 if that
            ' colegiado exists, otherwise -1, even when 55 exists. An input of 1 gives 0, which
            ' returns -1 without a query.
            iContador = iIdColegiado - 1

            If iContador = 0 Then
                Return -1
            End If

            cmdColegiado = Consultas.dbCmdSelectColegiado(iContador)

            Database("DBCentral").GetDataSetFromQuery(cmdColegiado, dSet, "Colegiado")

            If dSet.Tables("Colegiado").Rows.Count > 0 Then Return (dSet.Tables("Colegiado").Rows(0).Item("id_Colegiado"))

            Return -1


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    'Función que nos dice si el colegiado que introducimos tiene posterior o no.
    Public Function CompruebaColegiadoSiguiente(ByVal iIdColegiado As Integer) As Integer
        Dim cmdColegiado As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet

            Dim iContador As Integer
            ' Checks only the next id: 57 gives 58 or -1. An input of -1 gives 0 and returns -1 at
            ' once; with the negative codes used on SQL Server, -58 looks for -57.
            iContador = iIdColegiado + 1

            If iContador = 0 Then
                Return -1
            End If

            cmdColegiado = Consultas.dbCmdSelectColegiado(iContador)

            Database("DBCentral").GetDataSetFromQuery(cmdColegiado, dSet, "Colegiado")

            If dSet.Tables("Colegiado").Rows.Count > 0 Then Return (dSet.Tables("Colegiado").Rows(0).Item("id_colegiado"))

            Return -1


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Picks one of two configured percentage ids from how long ago the colegiado first registered.
    ''' With PeriodoReduccionIrpfMinutasColegiado set to 2, a first registration 5 years ago is
    ''' earlier than Now.AddYears(-2), so the non-reduced id is returned; one from last year is
    ''' later, so the reduced id is returned. A missing or non-numeric period returns 0.
    ''' </summary>
    Public Function GetColegiadoIdPorcentajeIrpfInicial(ByVal iIdColegiado As Integer) As Integer

        Dim dBCmd As IDbCommand
        Dim dSet As DataSet
        Dim variable As String

        Try

            dSet = New DataSet
            dBCmd = Consultas.dbCmdSelectColegiados(iIdColegiado)
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSet, TABLA_COLEGIADOS)
            variable = System.Configuration.ConfigurationSettings.AppSettings("PeriodoReduccionIrpfMinutasColegiado")
            If IsNumeric(variable) Then
                ' Rows(0) is read without a count check, so an unknown colegiado surfaces as
                ' LogSavedException; the numeric setting string and the returned ids rely on
                ' implicit conversion.
                If Now.AddYears(variable * (-1)) > dSet.Tables(TABLA_COLEGIADOS).Rows(0).Item(CAMPO_FECHA_PRIMERA_ALTA) Then
                    GetColegiadoIdPorcentajeIrpfInicial = System.Configuration.ConfigurationSettings.AppSettings("IdPorcentajeNoReducidoIrpfMinutasColegiado")
                Else
                    GetColegiadoIdPorcentajeIrpfInicial = System.Configuration.ConfigurationSettings.AppSettings("IdPorcentajeReducidoIrpfMinutasColegiado")
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Runs the audit update for one colegiado on its own; on failure the log entry also records
    ''' iIdColegiado.
    ''' </summary>
    Public Sub ActualizaAuditoriaColegiado(ByVal iIdColegiado As Integer, ByVal sUsuario As String)

        Dim cmd As IDbCommand = Nothing

        Try

            Database("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateColegiadoAuditoria(iIdColegiado, sUsuario))

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex, iIdColegiado)
            Throw New LogSavedException()

        Finally

            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Same as ActualizaAuditoriaColegiado, but the update takes only the colegiado id and no user.
    ''' </summary>
    Public Sub ActualizaFechaAuditoriaColegiado(ByVal iIdColegiado As Integer)

        Dim cmd As IDbCommand = Nothing

        Try

            Database("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateColegiadoFechaAuditoria(iIdColegiado))

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex, iIdColegiado)
            Throw New LogSavedException()

        Finally

            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try

    End Sub
    ''' <summary>
    ''' For each row it reads num_col as a colegiado id, updates that colegiado's audit data, then
    ''' the entity, organism and person audit data of its entity. Each call runs on its own, so a
    ''' failure on row 3 leaves rows 0 to 2 updated; an empty table does nothing.
    ''' </summary>
    Public Sub ActualizaAuditoriaColegiadosEnSociedad(ByVal dTableColegiadosSociedad As DataTable, ByVal sUsuario As String)
        Dim j As Integer
        Dim idEnt As Integer
        Dim oEntidad As Entidad
        Try
            oEntidad = New Entidad()
            For j = 0 To dTableColegiadosSociedad.Rows.Count - 1
                Call ActualizaAuditoriaColegiado(dTableColegiadosSociedad.Rows(j).Item("num_col"), sUsuario)
                idEnt = GetIdEntidadFromIdColegiado(dTableColegiadosSociedad.Rows(j).Item("num_col"))
                oEntidad.ActualizaAuditoriaEntidad(idEnt, sUsuario)
                oEntidad.ActualizaAuditoriaEntidadOrganismo(idEnt, sUsuario)
                oEntidad.ActualizaAuditoriaEntidadPersona(idEnt, sUsuario)
            Next j
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

    ''Funcionalidad que determina si el colegiado está en la tabla de los autorizados sincronizados con 
    '' el origen
    Public Function EsColegiadoAutorizado(ByVal iIdColegiado As Integer) As Boolean
        ' Counts matching rows: a positive count sets True, and otherwise the function keeps its
        ' default False.
        Dim iRes As Integer

        Try

            Dim cmdCountAuto As IDbCommand = Consultas.dbCmdSelectCountARQAutorizados(iIdColegiado)
            iRes = Database("DBCentral").GetScalarFromQuery(cmdCountAuto)
            If iRes > 0 Then
                EsColegiadoAutorizado = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Writes back only rows in Modified state, one update each; Added, Deleted and unchanged rows
    ''' are ignored, so the table must reach here before AcceptChanges. DBNull sync dates are turned
    ''' into Nothing before the query builder receives them.
    ''' </summary>
    Public Sub ActualizaArqAutorizados(ByVal dTable As DataTable, ByVal oAuditValues As Object())
        Dim cmd As IDbCommand
        Dim i As Integer
        Dim sUltimaSincro As String
        Dim sUltimaSincroServer As String
        Try
            For i = 0 To dTable.Rows.Count() - 1
                If dTable.Rows(i).RowState = DataRowState.Modified Then
                    sUltimaSincro = IIf(dTable.Rows(i).Item("Fecha_ultima_sincronizacion") Is System.DBNull.Value, Nothing, dTable.Rows(i).Item("Fecha_ultima_sincronizacion"))
                    sUltimaSincroServer = IIf(dTable.Rows(i).Item("Fecha_ultima_sincronizacion_Servidor") Is System.DBNull.Value, Nothing, dTable.Rows(i).Item("Fecha_ultima_sincronizacion_Servidor"))
                    cmd = Consultas.dbCmdUpdateArqAutorizados(dTable.Rows(i).Item("id_colegiado"), dTable.Rows(i).Item("espropietario"), sUltimaSincro, sUltimaSincroServer, oAuditValues)
                    Database("DBCentral").ExecuteQuery(cmd)
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns every authorized row in a table named ArqAutorizados; GetActualizacionesExp runs the
    ''' same query into the same table name.
    ''' </summary>
    Public Function GetArqAutorizados() As DataSet
        Dim oDs As DataSet
        Dim oDBCmd As IDbCommand

        Try
            oDs = New DataSet
            oDBCmd = Consultas.dbCmdSelectArqAutorizados()
            Database("DBCentral").GetDataSetFromQuery(oDBCmd, oDs, "ArqAutorizados")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return oDs
    End Function

    ''' <summary>
    ''' Same command and table name as GetArqAutorizados.
    ''' </summary>
    Public Function GetActualizacionesExp() As DataSet
        Dim oDs As DataSet
        Dim oDBCmd As IDbCommand

        Try
            oDs = New DataSet
            oDBCmd = Consultas.dbCmdSelectArqAutorizados()
            Database("DBCentral").GetDataSetFromQuery(oDBCmd, oDs, "ArqAutorizados")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return oDs
    End Function

    ''' <summary>
    ''' Untyped parameter converted with CType as in DameGestionCobro; returns the last residence id
    ''' as an Integer.
    ''' </summary>
    Public Function DameUltimaResidencia(ByVal iIdColegiado) As Integer
        Dim cmdResid As IDbCommand

        Try
            cmdResid = Consultas.dbCmdSelectUltimaResidenciaColegiado(CType(iIdColegiado, Integer))
            DameUltimaResidencia = CType(Database("DBCentral").GetScalarFromQuery(cmdResid), Integer)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same untyped parameter handling; returns the id of the colegiado's last position as an
    ''' Integer.
    ''' </summary>
    Public Function DameIdUltimoCargoDeColegiado(ByVal iIdColegiado) As Integer
        Dim cmdCargo As IDbCommand

        Try
            cmdCargo = Consultas.dbCmdSelectIdUltimoCargoDeColegiado(CType(iIdColegiado, Integer))
            DameIdUltimoCargoDeColegiado = CType(Database("DBCentral").GetScalarFromQuery(cmdCargo), Integer)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    '''Actualiza la tabla Sociedades_Caracteristicas con los datos que nos pasan
    Public Function ActualizarSociedades(ByVal iIdColegiadoSociedad As Integer, _
                                                    ByVal dtFechaAlta As Date, ByVal dtFechaInicial As Date, _
                                                    ByVal dtFechaFinal As Date, ByVal dPatrimonio As Double, _
                                                    ByVal sActividad As String, ByVal iIdHistorico As String, _
                                                    ByVal sUsuario As String) As DataTable

        ' Replaces the current characteristics row in two separate statements: an update that
        ' receives dtFechaAlta and iIdHistorico, then an insert with the new dates, activity and
        ' patrimony. They are not in a transaction, so if the insert fails the update has already
        ' run. The returned table is read back afterwards.
        Dim cmdUpdateSociedadesCaracteristicas As IDbCommand
        Dim cmdInsertSociedadesCaracteristicas As IDbCommand
        Dim dSetSociedades As New DataSet
        Dim dTableSociedades As DataTable

        Try

            ''Actualizamos la fecha de baja  de la fila que estaba vigente
            cmdUpdateSociedadesCaracteristicas = Consultas.dbCmdUpdateSociedadesCaracteristicasFechaFinal(iIdColegiadoSociedad, dtFechaAlta, iIdHistorico, sUsuario)
            Database("DBCentral").ExecuteQuery(cmdUpdateSociedadesCaracteristicas)
            ''Insertamos una fila nueva
            cmdInsertSociedadesCaracteristicas = Consultas.dbCmdInsertSociedadesCaracteristicas(iIdColegiadoSociedad, dtFechaInicial, dtFechaFinal, sActividad, New Number(dPatrimonio), sUsuario)
            Database("DBCentral").ExecuteQuery(cmdInsertSociedadesCaracteristicas)
            Dim dbCmd As IDbCommand
            ''Hacemos la búsqueda de las características
            dbCmd = Consultas.dbCmdSelectSociedadCaracteristicas(CType(iIdColegiadoSociedad, String), True)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetSociedades, "Sociedades")
            dTableSociedades = dSetSociedades.Tables("Sociedades")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            'OJO NO CERRAMOS EL DATASET QUE ES EL QUE DEVOLVEMOS
        End Try

        Return dTableSociedades

    End Function

    ''' <summary>
    ''' Same select as the read-back in ActualizarSociedades, but passing False where that method
    ''' passes True.
    ''' </summary>
    Public Function dTableSociedadesCaracteristicasHistorico( _
                        ByVal iIdColegiadoSociedad As Integer) As DataTable

        Dim cmds As IDbCommand
        Dim dSet As New DataSet

        Dim dTableSociedades As DataTable

        Try

            cmds = Consultas.dbCmdSelectSociedadCaracteristicas(CType(iIdColegiadoSociedad, String), False)

            Database("DBCentral").GetDataSetFromQuery(cmds, dSet, "Sociedades")
            dTableSociedades = dSet.Tables("Sociedades")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

        ' Returns the table through dSet rather than dTableSociedades; both refer to the same
        ' table.
        Return dSet.Tables("Sociedades")
    End Function

    ''' <summary>
    ''' Date-filtered overload: it takes the members as of dtFecha and copies them out before
    ''' dSetSociedad is disposed.
    ''' </summary>
    Public Function GetColegiadosDeSociedad(ByVal iIdColegiado As Integer, ByVal dtFecha As Date) As DataTable

        Dim dBCmd As IDbCommand
        Dim dSetSociedad As DataSet

        Try

            dSetSociedad = New DataSet
            dBCmd = Consultas.dbCmdSelectNombreColegiadosSociedad(iIdColegiado, dtFecha)
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSetSociedad, "DatosPersonales")
            Return dSetSociedad.Tables(0).Copy()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not dBCmd Is Nothing Then
                dBCmd.Dispose()
                dBCmd = Nothing
            End If

            If Not dSetSociedad Is Nothing Then
                dSetSociedad.Dispose()
                dSetSociedad = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Same copy-and-dispose pattern; the table is named DatosPersonales.
    ''' </summary>
    Public Function GetSociedadesAntSociedad(ByVal iIdSociedad As Integer) As DataTable

        Dim dBCmd As IDbCommand
        Dim dSet As DataSet

        Try

            dSet = New DataSet
            dBCmd = Consultas.dbCmdSelectSociedadesAntSociedad(iIdSociedad)
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSet, "DatosPersonales")
            Return dSet.Tables(0).Copy()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not dBCmd Is Nothing Then
                dBCmd.Dispose()
                dBCmd = Nothing
            End If

            If Not dSet Is Nothing Then
                dSet.Dispose()
                dSet = Nothing
            End If

        End Try
    End Function

    ''Devuelve un DataSet con todos los colegiados que pertenecen a la sociedad profesional
    '' También realiza una sub consulta para pasar las fechas de inclusión y baja de la sociedad a la que pertenecen.
    Public Function GetSociedadesProfesionales(ByVal iIdSociedad As Integer) As DataSet

        ' Three tables in one DataSet: SociedadesProfesionales and Sociedades from queries called
        ' with True, and SociedadesProfesionalesHistorico from the members query called with
        ' False. ActualizarSociedadesProfesionales returns this DataSet after saving.
        Dim dBCmd As IDbCommand
        Dim dSet As DataSet

        Try

            dSet = New DataSet
            ''Hacemos la búsqueda de los colegiados vigentes
            dBCmd = Consultas.dbCmdSelectSociedadesColegiadosProfesionales(CType(iIdSociedad, String), True)
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSet, "SociedadesProfesionales")
            ''Hacemos la búsqueda de las características
            dBCmd = Consultas.dbCmdSelectSociedadCaracteristicas(CType(iIdSociedad, String), True)
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSet, "Sociedades")
            ''Hacemos la búsqueda del histórico de colegiados
            dBCmd = Consultas.dbCmdSelectSociedadesColegiadosProfesionales(CType(iIdSociedad, String), False)
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSet, "SociedadesProfesionalesHistorico")

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Clearing the locals in Finally does not affect the caller, because the return value
            ' was already taken.
            dBCmd = Nothing
            dSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Tables(0) itself, not a copy, so the table still belongs to its DataSet and cannot
    ''' join another DataSet unless copied or removed first.
    ''' </summary>
    Public Function GetSociedadesProfesionalesMiembrosHistorico(ByVal iIdSociedad As Integer) As DataTable

        Dim dBCmd As IDbCommand
        Dim dSet As DataSet

        Try

            dSet = New DataSet
            ''Hacemos la búsqueda del histórico de colegiados
            dBCmd = Consultas.dbCmdSelectSociedadesColegiadosProfesionales(CType(iIdSociedad, String), False)
            Database("DBCentral").GetDataSetFromQuery(dBCmd, dSet, "SociedadesProfesionales")

            Return dSet.Tables(0)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dBCmd = Nothing
            dSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the member rows of one professional society and returns the reloaded data from
    ''' GetSociedadesProfesionales. The society id comes from the first row only, so every row must
    ''' belong to the same society; an empty table leaves it 0 and reloads society 0. Modified rows
    ''' are updated, Added rows without fecha_final are inserted, and Deleted rows are not
    ''' processed.
    ''' </summary>
    Public Function ActualizarSociedadesProfesionales(ByVal dTable As DataTable, ByVal sUsuario As String) As DataSet

        Dim cmds As IDbCommand
        Dim dSet As DataSet
        Dim i As Integer
        Dim iIdColegiadoSociedad As Integer

        Try

            Dim dTableColegiados As DataTable = dTable
            If dTableColegiados.Rows.Count > 0 Then
                iIdColegiadoSociedad = dTableColegiados.Rows(0).Item("Id_Colegiado_Sociedad")
            End If
            For i = 0 To dTableColegiados.Rows.Count() - 1
                If dTableColegiados.Rows(i).RowState = DataRowState.Modified Then
                    ' A missing historico is written back as 0 into the row itself, before the
                    ' update reads it.
                    If dTableColegiados.Rows(i).Item("historico") Is System.DBNull.Value Then dTableColegiados.Rows(i).Item("historico") = 0
                    ''Dependiendo de si el tipo de Profesional a actualizar es persona o colegiado se realizan 2 tipos de actualización.
                    ''Esto es así porque Profesionales_Sociedades_Personas y Profesionales_Sociedades_Colegiados tienen diferente clave primaria.
                    If Not dTableColegiados.Rows(i).Item("id_colegiado") = -1 Then
                        ' An id_colegiado other than -1 means a colegiado member, keyed by society
                        ' and colegiado; -1 means a person who is not a colegiado, keyed by
                        ' society and Id_entidad.
                        cmds = _
                            Consultas.dbCmdUpdateSociedadesProfesionalesColegiados( _
                                        dTableColegiados.Rows(i).Item("Id_Colegiado_Sociedad"), _
                                        dTableColegiados.Rows(i).Item(CAMPO_ID_COLEGIADO), _
                                        dTableColegiados.Rows(i).Item("fecha_inicial"), _
                                        dTableColegiados.Rows(i).Item("fecha_final"), _
                                        dTableColegiados.Rows(i).Item("historico"), _
                                        sUsuario)
                        Database("DBCentral").ExecuteQuery(cmds)
                    Else
                        cmds = _
                            Consultas.dbCmdUpdateSociedadesProfesionalesPersonas( _
                                        dTableColegiados.Rows(i).Item("Id_Colegiado_Sociedad"), _
                                        dTableColegiados.Rows(i).Item("Id_entidad"), _
                                        dTableColegiados.Rows(i).Item("fecha_inicial"), _
                                        dTableColegiados.Rows(i).Item("fecha_final"), _
                                        dTableColegiados.Rows(i).Item("historico"), _
                                        sUsuario)
                        Database("DBCentral").ExecuteQuery(cmds)
                    End If
                ElseIf dTable.Rows(i).RowState = DataRowState.Added Then
                    ' Only open memberships are inserted; an Added row with a fecha_final is
                    ' passed over silently here.
                    If dTableColegiados.Rows(i).Item("fecha_final") Is System.DBNull.Value Then
                        ''Dependiendo de si el tipo de Profesional a insertar es persona o colegiado se realizan 2 tipos de actualización.
                        ''Esto es así porque Profesionales_Sociedades_Personas y Profesionales_Sociedades_Colegiados tienen diferente clave primaria.
                        If Not dTableColegiados.Rows(i).Item("id_colegiado") = "" _
                        AndAlso Not dTableColegiados.Rows(i).Item("id_colegiado") = "-1" Then


                            ' Example: id_colegiado 1234 is inserted into the colegiado members
                            ' with historico 0, while an empty or "-1" id falls to the person
                            ' insert below, which uses Id_entidad and the profession and college
                            ' fields.
                            cmds = Consultas.dbCmdInsertSociedadesProfesionalesColegiados( _
                                        dTableColegiados.Rows(i).Item("Id_Colegiado_Sociedad"), _
                                        dTableColegiados.Rows(i).Item(CAMPO_ID_COLEGIADO), _
                                        dTableColegiados.Rows(i).Item("fecha_inicial"), _
                                        dTableColegiados.Rows(i).Item("porcentaje"), _
                                        dTableColegiados.Rows(i).Item("administrador"), _
                                        IIf(dTableColegiados.Rows(i).Item("Fecha_Inicial_Representacion_Adm") Is System.DBNull.Value, Nothing, dTableColegiados.Rows(i).Item("Fecha_Inicial_Representacion_Adm")), _
                                        IIf(dTableColegiados.Rows(i).Item("Fecha_Final_Representacion_Adm") Is System.DBNull.Value, Nothing, dTableColegiados.Rows(i).Item("Fecha_Final_Representacion_Adm")), _
                                        0, sUsuario)
                            Database("DBCentral").ExecuteQuery(cmds)

                        Else

                            ''Como va a ser más frecuente la inserción de personas, se va a insertar por defecto en personas
                            '' y no se comprueba el valor de id_colegiado para esta parte. La comprobación se realizará en la validación.

                            cmds = Consultas.dbCmdInsertSociedadesProfesionalesPersonas( _
                                        dTableColegiados.Rows(i).Item("Id_Colegiado_Sociedad"), _
                                        dTableColegiados.Rows(i).Item("Id_entidad"), _
                                        dTableColegiados.Rows(i).Item("fecha_inicial"), dTableColegiados.Rows(i).Item("Profesion"), _
                                        dTableColegiados.Rows(i).Item("porcentaje"), _
                                        dTableColegiados.Rows(i).Item("administrador"), _
                                        dTableColegiados.Rows(i).Item("Es_profesional"), _
                                        dTableColegiados.Rows(i).Item("ES_arquitecto"), _
                                        dTableColegiados.Rows(i).Item("colegio"), _
                                        dTableColegiados.Rows(i).Item("num_colegiado"), _
                                         IIf(dTableColegiados.Rows(i).Item("Fecha_Inicial_Representacion_Adm") Is System.DBNull.Value, Nothing, dTableColegiados.Rows(i).Item("Fecha_Inicial_Representacion_Adm")), _
                                         IIf(dTableColegiados.Rows(i).Item("Fecha_Final_Representacion_Adm") Is System.DBNull.Value, Nothing, dTableColegiados.Rows(i).Item("Fecha_Final_Representacion_Adm")), _
                                         0, sUsuario)
                            Database("DBCentral").ExecuteQuery(cmds)

                        End If
                    Else
                        ''Error. 
                        ''No se puede insertar un profesional que tuviera fecha final de baja sin un histórico de antes
                        '' Esto se comprueba en la validación
                    End If
                End If
            Next
            dTableColegiados = Nothing
            ' The reload runs after every statement has executed, so the caller receives the
            ' database state rather than its own edited table.
            dSet = GetSociedadesProfesionales(iIdColegiadoSociedad)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

        Return dSet

    End Function

    ''' <summary>
    ''' Makes sure the entity has an insurance entry before the policy is added: when the existence
    ''' count is 0, the entity entry is inserted first and then the policy; otherwise only the
    ''' policy. The statements run separately, without a shared transaction.
    ''' </summary>
    Public Sub InsertSeguroSociedad(ByVal iIdSociedad As Integer, ByVal iIdEntidad As Integer, ByVal Suma As Double, _
    ByVal Fecha_Inicial As Date, ByVal Fecha_Final As Date, ByVal sUsuario As String)

        Try
            Dim cmdSeguros As IDbCommand

            cmdSeguros = Consultas.ExisteEntradaSeguro(iIdEntidad)
            Dim iResp As Integer = Database("DBCentral").GetScalarFromQuery(cmdSeguros)
            If iResp = 0 Then
                cmdSeguros = Consultas.dbCmdInsertSeguroEntidad(iIdEntidad, sUsuario)
                Database("DBCentral").ExecuteQuery(cmdSeguros)
                cmdSeguros = Consultas.dbCmdInsertSeguro(iIdSociedad, iIdEntidad, Suma, Fecha_Inicial, Fecha_Final, sUsuario)
                Database("DBCentral").ExecuteQuery(cmdSeguros)
            Else
                cmdSeguros = Consultas.dbCmdInsertSeguro(iIdSociedad, iIdEntidad, Suma, Fecha_Inicial, Fecha_Final, sUsuario)
                Database("DBCentral").ExecuteQuery(cmdSeguros)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Returns a DataSet with one Seguros table; the society id is passed to Consultas as a String.
    ''' </summary>
    Public Function GetSegurosSociedad(ByVal iIdSociedad As Integer) As DataSet
        Dim cmdSelSeguros As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet
            cmdSelSeguros = Consultas.dbCmdSelectSegurosSociedad(CType(iIdSociedad, String))
            Database("DBCentral").GetDataSetFromQuery(cmdSelSeguros, dSet, "Seguros")

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            cmdSelSeguros = Nothing
            dSet = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object, and with no Return it always returns
    ''' Nothing; its work is the single end-date update for the entity, society and start date.
    ''' </summary>
    Public Function UpdateFechaBajaSeguroSociedad(ByVal iIdEntidad As Integer, ByVal iIdSociedad As Integer, ByVal dtFechaInicial As Date, ByVal iTipoBorrado As Integer, ByVal sUsuario As String)
        'Cancelamos el seguro de una sociedad poniendo fecha fin
        Dim cmdSelSeguros As System.Data.IDbCommand
        Dim dSet As DataSet

        Try
            cmdSelSeguros = Consultas.dbCmdUpdateFechaBajaSeguro(iIdEntidad, iIdSociedad, dtFechaInicial, iTipoBorrado, sUsuario)
            Database("DBCentral").ExecuteQuery(cmdSelSeguros)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            cmdSelSeguros = Nothing
            dSet = Nothing
        End Try

    End Function

    ''' <summary>
    ''' The key comes from the RegistroSociedad sequence and is handed to the insert, so the new
    ''' row's key is fixed before the statement runs.
    ''' </summary>
    Public Sub InsertRegistroSociedad(ByVal iIdSociedad As Integer, ByVal sNotario As String, ByVal sLugar As String, ByVal Fecha_Inscripcion As Date, ByVal Fecha_Escrituras As Date, ByVal sNumeroProtocolo As String, ByVal sUsuario As String)
        Dim cmdRegistros As IDbCommand

        Dim iClave As Integer

        Try
            iClave = Database("DBCentral").Sequences.GetNextSequence(Constantes.Secuencias.RegistroSociedad)
            cmdRegistros = Consultas.dbCmdInsertRegistroSociedad(iIdSociedad, sNotario, sLugar, Fecha_Inscripcion, Fecha_Escrituras, sNumeroProtocolo, sUsuario, iClave)
            Database("DBCentral").ExecuteQuery(cmdRegistros)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Returns a DataSet with one Registros table for the society.
    ''' </summary>
    Public Function GetRegistrosSociedad(ByVal iIdSociedad As Integer) As DataSet
        Dim cmdSelSeguros As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet
            cmdSelSeguros = Consultas.dbCmdSelectRegistrosSociedad(CType(iIdSociedad, String))
            Database("DBCentral").GetDataSetFromQuery(cmdSelSeguros, dSet, "Registros")

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            cmdSelSeguros = Nothing
            dSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like UpdateFechaBajaSeguroSociedad it returns Nothing; it ends the registration identified
    ''' by iIdRegistro.
    ''' </summary>
    Public Function UpdateFechaBajaRegistroSociedad(ByVal iIdRegistro As Integer, ByVal iTipoBorrado As Integer, ByVal sUsuario As String)
        'Cancelamos el registro de una sociedad poniendo fecha fin
        Dim cmdRegSoc As System.Data.IDbCommand
        Dim dSet As DataSet

        Try
            cmdRegSoc = Consultas.dbCmdUpdateFechaBajaRegistroSociedad(iIdRegistro, iTipoBorrado, sUsuario)
            Database("DBCentral").ExecuteQuery(cmdRegSoc)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            cmdRegSoc = Nothing
            dSet = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the synchronization log rows between the two dates for the given colegiado id string
    ''' and filter, in a LogSincro table.
    ''' </summary>
    Public Function dSetGetLogSincronizacion( _
       ByVal dtFechaInicial As Date, _
       ByVal dtFechaFinal As Date, _
       ByVal sIdColegiado As String, _
       ByVal sFiltro As String) _
   As DataSet

        ' creamos el comando
        Dim dbcmd As IDbCommand
        Dim dsLog As DataSet

        Try

            dsLog = New DataSet

            dbcmd = Consultas.dbCmdLogSincronizacion( _
                dtFechaInicial, _
                dtFechaFinal, _
                sIdColegiado, _
                sFiltro _
                    )

            Database("DBCentral").GetDataSetFromQuery(dbcmd, dsLog, "LogSincro")

            Return dsLog

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

            ' Clearing dsLog does not affect the DataSet already returned.
            dsLog = Nothing

        End Try

    End Function

    ''' <summary>
    ''' sColegiadosIn is passed as is to dbCmdSelectColegiadosIn; the result table is named
    ''' LogDirSincTempEntidadesPendientes.
    ''' </summary>
    Public Function dSetGetLogDirSincTempEntidadesPendientes( _
      ByVal sColegiadosIn As Object _
      ) As DataSet

        ' creamos el comando
        Dim dbcmd As IDbCommand
        Dim dsLogEnt As DataSet

        Try

            dsLogEnt = New DataSet

            dbcmd = Consultas.dbCmdSelectColegiadosIn(sColegiadosIn)

            Database("DBCentral").GetDataSetFromQuery(dbcmd, dsLogEnt, "LogDirSincTempEntidadesPendientes")

            Return dsLogEnt

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

            dsLogEnt = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Reads an entity's pending synchronization data from its folder under the DirectorySincTemp
    ''' root, preferring the server XML, unzipped first when the zip exists, then the studio XML.
    ''' Example: for root C:\Sinc and entity 57, C:\Sinc\57\DatosRelacionalesServidor.zip is
    ''' unpacked into C:\Sinc\57, read, and the extracted XML deleted. With neither file present an
    ''' empty DataSet is returned.
    ''' </summary>
    Public Function DameXmlColegiado(ByVal iIdEntidadUsuario As Integer) As DataSet

        ' Control de sincronización
        Dim dsDatos As New DataSet()
        Dim oZm As New ZipManager()
        Dim sPathEntidad As String

        Try

            sPathEntidad = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_DIR_SINC_TEMP) & "\" & iIdEntidadUsuario.ToString()

            If System.IO.File.Exists(sPathEntidad & "\" & FICHERODATOSSERVIDORZIP) Then
                oZm.OpenZipFile(sPathEntidad & "\" & FICHERODATOSSERVIDORZIP)
                oZm.ExtractFileFromCurrentZip(FICHERODATOSSERVIDOR, sPathEntidad)
                oZm.CloseCurrentZipFile()
            End If
            ' The extracted server XML is deleted right after reading, leaving only the zip; the
            ' studio XML is read in place and kept.
            If System.IO.File.Exists(sPathEntidad & "\" & FICHERODATOSSERVIDOR) Then
                dsDatos.ReadXml(sPathEntidad & "\" & FICHERODATOSSERVIDOR)
                System.IO.File.Delete(sPathEntidad & "\" & FICHERODATOSSERVIDOR)
            ElseIf System.IO.File.Exists(sPathEntidad & "\" & FICHERODATOSESTUDIO) Then
                dsDatos.ReadXml(sPathEntidad & "\" & FICHERODATOSESTUDIO)
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oZm = Nothing
            ' Removes the extracted XML even when ReadXml failed, so the next call starts from the
            ' zip again.
            If System.IO.File.Exists(sPathEntidad & "\" & FICHERODATOSSERVIDOR) Then
                System.IO.File.Delete(sPathEntidad & "\" & FICHERODATOSSERVIDOR)
            End If
        End Try

        Return dsDatos

    End Function

    ''' <summary>
    ''' Replaces the entity's pending data with the accepted DataSet, written back in the same form
    ''' it was found: zipped server XML with schema, or the studio XML. A backup copy is made first
    ''' and copied back over the original if anything fails, and Finally removes the backups and the
    ''' unzipped XML.
    ''' </summary>
    Public Sub AceptarXmlColegiado(ByVal iIdEntidadUsuario As Integer, ByVal dset As DataSet)

        ' Hay que aceptar los cambios enviados y eliminar todos los ficheros asociados al colegiado que 
        ' aceptamos
        Dim oZm As New ZipManager()
        Dim sPathEntidad As String

        Try
            sPathEntidad = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_DIR_SINC_TEMP) & "\" & iIdEntidadUsuario.ToString()
            If System.IO.File.Exists(sPathEntidad & "\" & FICHERODATOSSERVIDORZIP) Then
                ' The backup is taken before the zip is recreated, so a failure in WriteXml or the
                ' zip calls can be undone from it.
                IO.File.Copy(sPathEntidad & "\" & FICHERODATOSSERVIDORZIP, sPathEntidad & "\" & "DatosRelacionalesServidorTemp.zip")
                dset.WriteXml(sPathEntidad & "\" & FICHERODATOSSERVIDOR, XmlWriteMode.WriteSchema)
                oZm.CreateZipFile(sPathEntidad & "\" & FICHERODATOSSERVIDORZIP)
                oZm.AddFileToCurrentZip(sPathEntidad & "\" & FICHERODATOSSERVIDOR)
                oZm.CloseCurrentZipFile()
            ElseIf IO.File.Exists(sPathEntidad & "\" & FICHERODATOSESTUDIO) Then
                IO.File.Copy(sPathEntidad & "\" & FICHERODATOSESTUDIO, sPathEntidad & "\" & "DatosRelacionalesTemp.xml")
                ' The studio file is written with data and schema together, in the same form that
                ' DameXmlColegiado reads with ReadXml.
                IOUtils.CreateFile(XmlUtils.GetXmlDataAndSchemaFromDataset(dset), sPathEntidad & "\" & FICHERODATOSESTUDIO)
            End If

        Catch ex As LogSavedException
            ' Restores with overwrite enabled, since the original may already be partly rewritten.
            If IO.File.Exists(sPathEntidad & "\" & "DatosRelacionalesServidorTemp.zip") Then
                IO.File.Copy(sPathEntidad & "\" & "DatosRelacionalesServidorTemp.zip", sPathEntidad & "\" & FICHERODATOSSERVIDORZIP, True)
            ElseIf IO.File.Exists(sPathEntidad & "\" & "DatosRelacionalesTemp.xml") Then
                IO.File.Copy(sPathEntidad & "\" & "DatosRelacionalesTemp.xml", sPathEntidad & "\" & FICHERODATOSESTUDIO, True)
            End If
            Throw ex
        Catch ex As Exception
            If IO.File.Exists(sPathEntidad & "\" & "DatosRelacionalesServidorTemp.zip") Then
                IO.File.Copy(sPathEntidad & "\" & "DatosRelacionalesServidorTemp.zip", sPathEntidad & "\" & FICHERODATOSSERVIDORZIP, True)
            ElseIf IO.File.Exists(sPathEntidad & "\" & "DatosRelacionalesTemp.xml") Then
                IO.File.Copy(sPathEntidad & "\" & "DatosRelacionalesTemp.xml", sPathEntidad & "\" & FICHERODATOSESTUDIO, True)
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oZm = Nothing
            ' File.Delete does nothing when a file is absent, so these three calls are harmless
            ' when no backup was made; Windows paths ignore case, so the lowercase t still matches
            ' the zip backup name.
            IO.File.Delete(sPathEntidad & "\" & "DatosRelacionalesServidortemp.zip")
            IO.File.Delete(sPathEntidad & "\" & FICHERODATOSSERVIDOR)
            IO.File.Delete(sPathEntidad & "\" & "DatosRelacionalesTemp.xml")
        End Try

    End Sub

#Region "Sincronización Navision"
    ' Xml de sincronización Navision
    Public Sub GeneraXmlSincrolCols(ByVal dtFechaUltimaSincro As DateTime, ByVal dtFechaTope As DateTime)
        ' Sends each colegiado changed between dtFechaUltimaSincro and dtFechaTope to an external
        ' web service, one message per current colegiado id. A first pass merges six change
        ' queries, called with -1 in place of an id, into one table only to collect distinct
        ' id_colegiado_actual values. A second pass builds a six-table DataSet per id, serializes
        ' and sends it; failures for one id are logged and the loop continues.
        Dim dbCmd As IDbCommand

        Dim oRow As DataRow
        Dim dsSincro As DataSet
        Dim dtTable As DataTable
        Dim oArqcon As New Arquitecto()
        Dim nav2009ws As TORTAFENWsNav2009.COAGWSNav2009
        Dim sCooMsg As String
        Dim iId As Integer

        Try

            dsSincro = New DataSet
            dbCmd = Consultas.dbCmdSelectXmlArqColegiados(dtFechaUltimaSincro, dtFechaTope, -1, False)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, TABLA_COLEGIADOS)
            dbCmd = Consultas.dbCmdSelectXmlArqColegiadosPersonasOrganismos(dtFechaUltimaSincro, dtFechaTope, -1, False)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, TABLA_COLEGIADOS)
            dbCmd = Consultas.dbCmdSelectXMLArqColegiadosDirecciones(dtFechaUltimaSincro, dtFechaTope, -1)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, TABLA_COLEGIADOS)
            dbCmd = Consultas.dbCmdSelectXmlArqColegiadosMails(dtFechaUltimaSincro, dtFechaTope, -1)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, TABLA_COLEGIADOS)
            dbCmd = Consultas.dbCmdSelectXmlArqColegiadosTelefonos(dtFechaUltimaSincro, dtFechaTope, -1)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, TABLA_COLEGIADOS)
            dbCmd = Consultas.dbCmdSelectXmlArqColegiadosPeritosForenses(dtFechaUltimaSincro, dtFechaTope, -1)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, TABLA_COLEGIADOS)

            ' dtTable acts as a de-duplication set: for change rows with ids 12, 12 and 40, the
            ' Select filter finds 12 the second time, so the table ends with 12 and 40.
            dtTable = New Data.DataTable(TABLA_COLEGIADOS)
            dtTable.Columns.Add("Id_Colegiado_Actual", Type.GetType("System.Int32"))
            ' Extraemos la lista de colegiados actuales cambiados, sin repetir
            For Each oRow In dsSincro.Tables(TABLA_COLEGIADOS).Rows
                If dtTable.Select("Id_Colegiado_actual= " & oRow.Item("id_colegiado_actual")).GetLength(0) = 0 Then
                    dtTable.Rows.Add(New Object() {oRow.Item("id_colegiado_actual")})
                End If
            Next
            For Each oRow In dtTable.Rows
                Dim sMsg As String = ""
                ' A fresh DataSet per id keeps one colegiado's rows out of the next message, and
                ' its name, DatosColegiado, becomes the XML root element.
                dsSincro = New DataSet("DatosColegiado")
                dbCmd = Consultas.dbCmdSelectXmlArqColegiados(dtFechaUltimaSincro, dtFechaTope, oRow.Item("id_colegiado_Actual"), False)
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, TABLA_COLEGIADOS)
                dbCmd = Consultas.dbCmdSelectXmlArqColegiadosPersonasOrganismos(dtFechaUltimaSincro, dtFechaTope, oRow.Item("id_colegiado_Actual"), False)
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, "Nombres")
                dbCmd = Consultas.dbCmdSelectXMLArqColegiadosDirecciones(dtFechaUltimaSincro, dtFechaTope, oRow.Item("id_colegiado_Actual"))
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, "Domicilios")
                dbCmd = Consultas.dbCmdSelectXmlArqColegiadosMails(dtFechaUltimaSincro, dtFechaTope, oRow.Item("id_colegiado_Actual"))
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, "Mails")
                dbCmd = Consultas.dbCmdSelectXmlArqColegiadosTelefonos(dtFechaUltimaSincro, dtFechaTope, oRow.Item("id_colegiado_Actual"))
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, "Telefonos")
                dbCmd = Consultas.dbCmdSelectXmlArqColegiadosPeritosForenses(dtFechaUltimaSincro, dtFechaTope, oRow.Item("id_colegiado_Actual"))
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsSincro, "Especialistas")

                ' GetXml returns no declaration, so one naming ISO-8859-1 is prepended by hand; é
                ' is then rewritten as #e before sending.
                sMsg = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "iso-8859-1" & Chr(34) & "?>" & vbCrLf
                sMsg += dsSincro.GetXml()
                sMsg = sMsg.Replace("é", "#e")
                nav2009ws = New TORTAFENWsNav2009.COAGWSNav2009
                sCooMsg = ""
                Try

                    ' sCooMsg collects the service's reply text, which is logged after the call.
                    ' Only a True result runs the two colegiado marker updates, the second of
                    ' which stores sMsg, and the two perito marker updates run only when the
                    ' Especialistas table has rows.
                    If nav2009ws.CX_SincronizarColegiados(sMsg, sCooMsg) Then
                        Database("DBCentral").ExecuteQuery( _
                        Consultas.dbCmdUpdateColegiadoUltimaModificacionPrimeraSincroNavision( _
                        oRow.Item("id_colegiado_Actual")))
                        Database("DBCentral").ExecuteQuery( _
                        Consultas.dbCmdUpdateColegiadoUltimaModificacionSincroNavision( _
                        oRow.Item("id_colegiado_Actual"), sMsg))
                        If CType(dsSincro.Tables("Especialistas").Rows.Count, Integer) > 0 Then
                            Database("DBCentral").ExecuteQuery( _
                              Consultas.dbCmdUpdateColegiadoUltimaModificacionPrimeraSincroNavisionPeritos( _
                              oRow.Item("id_colegiado_Actual")))
                            Database("DBCentral").ExecuteQuery( _
                              Consultas.dbCmdUpdateColegiadoUltimaModificacionSincroNavisionPeritos( _
                              oRow.Item("id_colegiado_Actual"), sMsg))
                        End If
                    End If
                    LogServer.SaveEventInLogFile("Sincro Navision Col.:" & oRow.Item("id_colegiado_actual") & " Mensaje Nav: " & sCooMsg)
                Catch ex As Exception
                    ' Failures for one id are written as events, not errors, and do not stop the
                    ' loop over the remaining ids.
                    LogServer.SaveEventInLogFile("Sincro Navision Col.:" & oRow.Item("id_colegiado_actual") & " Mensaje Nav: " & sCooMsg & " Excepcion: " & ex.Message)
                End Try
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, "Error sincro cols ")
            Throw New LogSavedException()
        Finally
            If Not nav2009ws Is Nothing Then
                nav2009ws.Dispose()
                nav2009ws = Nothing
            End If
        End Try

    End Sub
#End Region

#Region "CSAE"

    ''' <summary>
    ''' Calls the consolidated registry search with the identifier and discards the result, so True
    ''' only means the call returned without throwing; a failed search never yields False but is
    ''' logged and surfaces as LogSavedException.
    ''' </summary>
    Public Function CSAEDameDatosArquitecto(ByVal sIdentificador As String) As Boolean

        Dim oResultadoBusqueda As IXMEVIO.Busqueda_ArquitectosResponseBusqueda_ArquitectosResult
        Dim oRegConso As IXMEVIO.Registro_Consolidado

        Try

            oRegConso = New IXMEVIO.Registro_Consolidado()
            oResultadoBusqueda = oRegConso.Busqueda_Arquitectos(sIdentificador)
            Return True

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oRegConso = Nothing
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Looks up the entity by NIF and, if one is found, returns a new DataSet with a DatosColegiado
    ''' table for it. When no entity matches, the lookup DataSet itself is returned, with an empty
    ''' Entidad table and no DatosColegiado table, so callers must check which table is present.
    ''' </summary>
    Public Function GetColegiadoFromNif(ByVal sNif As String) As DataSet

        Dim dbCmd As IDbCommand = Nothing
        Dim oDs As DataSet = Nothing
        Dim iIdEntidad As Integer = -1

        Try

            dbCmd = ComponentesDeServidor.Consultas.dbCmdSelectEntidadesNif(sNif)
            oDs = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, oDs, "Entidad")
            If oDs.Tables("Entidad").Rows.Count > 0 Then

                ' Only the first matching entity row is used when several share the NIF.
                iIdEntidad = CType(oDs.Tables("Entidad").Rows(0).Item(CAMPO_ID_ENTIDAD), Integer)
                dbCmd = Consultas.dbCmdSelectDatosBasicosColegiado(iIdEntidad)
                oDs = New DataSet
                Database("DBCentral").GetDataSetFromQuery(dbCmd, oDs, "DatosColegiado")

            End If

            Return oDs

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not dbCmd Is Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            ' Clearing oDs here does not change the DataSet already handed back by Return.
            oDs = Nothing


        End Try

    End Function



End Class

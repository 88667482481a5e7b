' Reads and writes technical data (PMb, PEM, number of dwellings, surface) at expediente level and
' at document level, plus a document's obra oficial data, all in the "DBCentral" database. Each
' public method asks Consultas for an IDbCommand and runs it through Database.Item("DBCentral").
' Getters fill named tables in one new DataSet, while the other methods execute a single command.
' Every method disposes its commands in Finally, passes an already thrown LogSavedException on
' unchanged, and logs any other exception before replacing it with a new LogSavedException. The
' class holds no instance state. Its constants name the result tables and the columns that
' callers' DataTables must carry, and inheriting MarshalByRefObject lets instances be used across
' remoting boundaries.
Imports System
Imports System.Web
Imports System.Data

Imports Generic

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Runtime.Remoting.Lifetime

Imports Generic.Databases
Imports Generic.Log
Imports Generic.ServiceComponents
Imports Generic.Log.Server

Imports SolteVan.ComponentesDeServidor

Partial Public Class DatosTecnicos
    Inherits MarshalByRefObject

#Region "Declaraciones"
    '3/3/2014. Baremación con nuevos honorarios.
    Public Const VALOR_MINIMO_DOCUMENTOS_MODIFICADOS As Double = 600
    Public Const VALOR_MINIMO_DOCUMENTACION_COMPLEMENTARIA As Double = 300


    Public Const ID_TIPO_MOTIVO_CANTIDAD_MINIMA As Integer = 10

    ' 15/03/2019
    Public Const ID_OTROSTRABAJOS_DEMOLICIONES As Integer = 52
    Public Const ID_OTROSTRABAJOS_PLANEAMIENTO_URBANISMO As Integer = 53

    'Uf4529. Ticket  ISSS-20191014-003650  2020 06 10
    Public Const ID_DOCUMENTACION_PREVIAMENTE_VISADA_INCLUYE_PR_PARCIAL_INST As Integer = 8
    Public Const ID_ELEMENTO_SINGULAR_QUE_PERMITE_NO_INCLUIR_SUPERFICIES_1 As Integer = 14
    Public Const ID_ELEMENTO_SINGULAR_QUE_PERMITE_NO_INCLUIR_SUPERFICIES_2 As Integer = 15

    Private Const AN0_ENTRADA_GUIA_2019 As Integer = 2019

    ' 21/06/2018 
    '       Esta guía detalla el tratamiento en el programa de la nueva tarifa vigente a partir del 1 de enero de 2018.

    '        D)    Baremación. Conforme a la guía, los trabajos de actualizaciones de catastro disponen de 
    '        honorarios mínimos que el programa comprueba cuando se considera necesario, para ello 
    '        se han creado unos números de motivo para marcarse en la baremación cuando se detecta 
    '        honorario excesivo o honorarios por debajo del mínimo. No se produce baremación sobre 
    '        la cantidad.

    '	    El cálculo de los honorarios mínimos correspondiente a las distintas actualizaciones de catastro 
    '        (incluida la E.76) se realiza considerando los datos del presupuesto en fase de proyecto, 
    '        exceptuando el "número de viviendas" y la "superficie" que pueden modificarse en las actuaciones 
    '        posteriores sin necesidad de un nuevo presupuesto.
    '        Sólo se cuenta con una excepción. En aquellas obras en las que no se ha modificado el PEM, 
    '        los honorarios mínimos de comprobación del Registro y de la EO se calcularán sobre el presupuesto 
    '        emitido en la construcción bien por el acta parcial emitida o bien por la autoconstrucción.

    Public Const TABLA_DOCUMENTOS As String = "Documentos"
    ''' <summary>
    ''' Names the getters give to the tables they fill. Callers look tables up by these exact
    ''' strings, so changing a value changes what every caller must ask for. Calc_Expedientes_Datos
    ''' is used both by the expediente getter and by the document getter, and it is also the table
    ''' the expediente insert and update read their row from.
    ''' </summary>
    Public Const TABLA_EXPEDIENTE_DATOSTECNICOS As String = "Calc_Expedientes_Datos"
    Public Const TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS As String = "Baremacion_Parametros"
    Public Const TABLA_BAREMACION_OTROSTRABAJOS As String = "Baremacion_OtrosTrabajos"
    Public Const TABLA_HONORARIOS As String = "Honorarios"
    Public Const TABLA_HONORARIOS_OTROSTRABAJOS As String = "Honorarios_OtrosTrabajos"
    Private Const TABLA_DOCUMENTOS_SUPERFICIES As String = "Documentos_Superficies_Baremar"
    ''' <summary>
    ''' Although private, this string names the honorarios table inside the DataSet that the public
    ''' expediente getter returns, so callers need the literal "Expedientes_Honorarios" to reach it.
    ''' </summary>
    Private Const EXPEDIENTE_HONORARIOS As String = "Expedientes_Honorarios"

    Public Const BAREMACION_DOCUMENTOS As String = "Baremacion_Documentos"
    Public Const BAREMACION_FASES As String = "Baremacion_Fases"
    Public Const BAREMACION_PRESUPUESTOS As String = "BAREMACION_PRESUPUESTOS"
    Public Const BAREMACION_HONORARIOS As String = "Baremacion_Honorarios"
    Public Const BAREMACION_MCPOSITIVO As String = "BAREMACION_MCPOSITIVO"
    Public Const BAREMACION_MCNEGATIVO As String = "BAREMACION_MCNEGATIVO"
    Public Const BAREMACION_DOCUMENTOS_PRESUPUESTOS_ANTERIORES As String = "Baremacion_Documentos_Presupuestos_Anteriores"
    Public Const BAREMACION_FASES_ANTERIORES As String = "Baremacion_Fases_Anteriores"
    Public Const BAREMACION_DOCUMENTOS_RELACIONES As String = "Baremacion_Documentos_Relaciones"
    Public Const BAREMACION_CONFIRMACION As String = "Baremacion_Confirmacion"
    Public Const DOCUMENTO_TRAMITADO As String = "Documento_Tramitado"
    Public Const DOCUMENTO_ENTRAMITE As String = "Documento_EnTramite"
    Public Const DOCUMENTO_VISADO As String = "Documento_Visado"
    Public Const DOCUMENTO_DATOSECONOMICOS_INTRODUCIDOS As String = "Documento_DatosEconomicos_Introducidos"
    Public Const EXPEDIENTE_VPO As String = "Expediente_VPO"
    Public Const DOCUMENTOS_SUPERFICIES_ANTERIORES As String = "Documentos_Superficies_Anteriores"

    Public Const DOCUMENTOS_DATOS_TECNICOS As String = "Documentos_Datos_Tecnicos"
    Public Const DOCUMENTOS_DATOS_TECNICOS_ANTERIORES As String = "Documentos_Datos_Tecnicos_Anteriores"
    Public Const BAREMACION_DOCUMENTO_MCs As String = "Baremacion_Documento_Mcs"
    Public Const BAREMACION_DOCUMENTOS_ANTERIORES_MCs As String = "Baremacion_Documentos_Anteriores_Mcs"

    Public Const BAREMACION_CONCEPTOS_COBRADOS As String = "Baremacion_Conceptos_Cobrados"
    Public Const EXPEDIENTE_TIPOLOGIA As String = "Expediente_Tipologia"

    Public Const DOCUMENTO_PEM As String = "Documento_PEM"

    Public Const DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL As String = "Documentos_Datos_Tecnicos_ObraOficial"

    ''' <summary>
    ''' Column names read from the first row of the tables passed to the Insert and Update methods.
    ''' If a row lacks one of them, the DataRow indexer throws ArgumentException, and the caller
    ''' receives it as LogSavedException.
    ''' </summary>
    Public Const ID_EXPEDIENTE As String = "Id_Expediente"
    Public Const ID_DOCUMENTO As String = "Id_Documento"
    Public Const PMB As String = "PMb"
    Public Const PEM As String = "PEM"
    Public Const NUMERO_VIVIENDAS As String = "Numero_Viviendas"
    Public Const SUPERFICIE As String = "Superficie"
    Public Const NUMERO_VIVIENDAS_AFECTADAS As String = "Numero_Viviendas_Afectadas"

    '   obra oficial
    Public Const IDTIPO As String = "Id_Tipo"
    ''' <summary>
    ''' These columns, together with IDTIPO above, make up the obra oficial row. IDTIPO holds the
    ''' same "Id_Tipo" string as ID_TIPO below, so both constants point at one column.
    ''' </summary>
    Public Const PC As String = "Pc"
    Public Const HB As String = "Hb"
    Public Const FECHA As String = "FECHA"
    Public Const VIVIENDA_SOCIAL As String = "Vivienda_Social"
    Public Const EXPEDIENTE_ADMIN As String = "Expediente_Admin"
    Public Const PORCEN_VIVIENDA_SOCIAL As String = "Porcen_Vivienda_Social"
    Public Const PORCEN_EXPEDIENTE_ADMIN As String = "Porcen_Expediente_Admin"
    ''' <summary>
    ''' Cobrado through Recalculo are each wrapped in Number when sent. Anulado_Razon is sent as
    ''' text, or as Nothing when the row holds a null.
    ''' </summary>
    Public Const OO_COBRADO As String = "Cobrado"
    Public Const OO_ANULADO As String = "Anulado"
    Public Const OO_PENDIENTE_CONFIRMAR As String = "Pendiente_Confirmar"
    Public Const OO_ERROR_OBJETIVO As String = "Error_objetivo"
    Public Const OO_RECALCULO As String = "Recalculo"
    Public Const OO_ANULADO_RAZON As String = "Anulado_Razon"


    Public Const ID_TIPO As String = "Id_Tipo"
    Public Const ID_TRABAJO As String = "Id_Trabajo"
    Public Const ID_PARAMETRO As String = "Id_Parametro"
    Public Const VALOR As String = "Valor"

    Public Const HONORARIOS_REFERENCIA As String = "Honorarios_Referencia"
    Public Const HONORARIOS_FINALES As String = "Honorarios_Finales"
    Public Const HONORARIOS_REALES As String = "Honorarios_Reales"

    '####################################################################################
    '######################     MOTIVOS  #################################################
    '####################################################################################
    Public Const ID_MOTIVO As String = "Id_Motivo"
    Public Const PRECIO As String = "Precio"
    Public Const PRECIO_FINAL As String = "Precio_Final"

    Public Const DIFICULTAD As String = "Dificultad"
    Public Const DIFICULTAD_FINAL As String = "Dificultad_Final"

    Public Const FASE_EDIFICACION As String = "Fase_Edificacion"
    Public Const HONORARIOS As String = "Honorarios"

    Public Const CA As String = "Ca"
    Public Const CA_ANUAL As String = "Ca_Anual"
    Public Const PMB_ENTRADA As String = "PMb_Entrada"
    Public Const PMB_APLICACION As String = "PMb_Aplicacion"
    Public Const SIN_BASICO_VISADO As String = "Sin_Basico_Visado"
    Public Const MC_POSITIVO As String = "Mc_Positivo"
    Public Const MC_NEGATIVO As String = "Mc_Negativo"
    Public Const MC_ANTERIOR As String = "Mc_Anterior"
    Public Const SIGNO As String = "Signo"
    Public Const MC As String = "Mc"

    Public Const ID_MUNICIPIO As String = "Id_Municipio"
    Public Const FECHA_ENTRADA As String = "Fecha_Entrada"


    '#########################################################################################
    '######################  CONSTANTES  #####################################################
    '#########################################################################################
    Public Const PORCEN_ANTEPROYECTO As Double = 0.6
    Public Const PORCEN_FASE_DEFAULT As Double = 100

    '8/9/2014 Porcentaje sobre el que se deberá establecer un aviso si no se supera próxima al 10% en la relación PMB/PEM
    Public Const PORCENTAJE_RELACION_PMB_PEM_AVISO_SUPERIOR As Double = 10

    '06/06/2019 006194 ISSS-20190131-006089
    Public Const PORCENTAJE_RELACION_PMB_PEM_AVISO_INFERIOR As Double = 2

    '#########################################################################################
    '######################  IDs de la Tablas en la BBDD #####################################
    '#########################################################################################

    Public Const ID_TIPO_SUPERFICIE_DEFECTO As Byte = 1
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Builds a new DataSet from three queries, each filtered by the expediente id: the expediente
    ''' technical data, its honorarios, and the number and title of its documents. They land in
    ''' Calc_Expedientes_Datos, Expedientes_Honorarios and Documentos, so a caller reads, for
    ''' example, result.Tables("Documentos").
    ''' </summary>
    Public Function dSetGetExpedienteDatosTecnicos(ByVal iIdExpediente As Integer) As DataSet
        ' Every command starts as Nothing so the Finally block can tell which ones were created.
        ' If building the honorarios command throws, only the first command exists and only that
        ' one is disposed.
        Dim dbCommand As IDbCommand = Nothing

        Dim dbCommandHonorarios As IDbCommand = Nothing
        Dim dbCommandTitulosDocumento As IDbCommand = Nothing

        Try

            ' creación del DataSet
            dSetGetExpedienteDatosTecnicos = New DataSet

            dbCommand = Consultas.dbCmdSelectExpedienteDatosTecnicos(iIdExpediente)
            ' Each of the three calls receives the same DataSet and a different table name, so the
            ' three results sit side by side in one object returned to the caller.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetGetExpedienteDatosTecnicos, DatosTecnicos.TABLA_EXPEDIENTE_DATOSTECNICOS)

            '12/03/2019
            dbCommandHonorarios = Consultas.dbCmdSelectExpedienteHonorarios(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommandHonorarios, dSetGetExpedienteDatosTecnicos, DatosTecnicos.EXPEDIENTE_HONORARIOS)

            dbCommandTitulosDocumento = Consultas.dbCmdSelectNumeroYTituloDeDocumentosEnExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommandTitulosDocumento, dSetGetExpedienteDatosTecnicos, TABLA_DOCUMENTOS)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            If Not dbCommandHonorarios Is Nothing Then
                dbCommandHonorarios.Dispose()
                dbCommandHonorarios = Nothing
            End If
            If Not dbCommandTitulosDocumento Is Nothing Then
                dbCommandTitulosDocumento.Dispose()
                dbCommandTitulosDocumento = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Removes the expediente's technical data with a single delete command, using the same
    ''' log-and-rethrow and dispose pattern as the getter.
    ''' </summary>
    Public Sub DeleteExpedienteDatosTecnicos(ByVal iIdExpediente As Integer)
        Dim dbCommand As IDbCommand = Nothing

        Try
            dbCommand = Consultas.dbCmdDeleteExpedienteDatosTecnicos(iIdExpediente)
            Database.Item("DBCentral").ExecuteQuery(dbCommand)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Turns the scalar returned by the existence query into an Integer that the caller can test.
    ''' </summary>
    Public Function iExistExpedienteDatosTecnicos(ByVal idExpediente As Integer) As Integer
        Dim dbCommand As IDbCommand = Nothing

        Try

            dbCommand = Consultas.dbCmdExistenExpedienteDatosTecnicos(idExpediente)
            Dim oresultado As Object = Database.Item("DBCentral").GetScalarFromQuery(dbCommand)
            ' A Nothing scalar is mapped to 0 so that CInt below gets a number.
            If oresultado Is Nothing Then
                oresultado = 0
            End If
            ' Any non-zero scalar is returned as its own value, so 3 stays 3 rather than becoming
            ' 1. A DBNull scalar is not Nothing, so CInt throws InvalidCastException on it, which
            ' the generic Catch logs and turns into LogSavedException.
            Return CInt(oresultado)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Inserts expediente technical data taken from row 0 of Calc_Expedientes_Datos in the given
    ''' DataSet, and ignores any further rows. If that table is missing, Tables returns Nothing and
    ''' reading Rows throws. If the table is empty, Rows(0) throws. Both cases end as
    ''' LogSavedException.
    ''' </summary>
    Public Function InsertExpedienteDatosTecnicos(ByVal dSetExpedienteDatosTecnicos As DataSet, ByVal sUsuario As String) As Object

        Dim dbCommand As IDbCommand = Nothing
        Dim bTransaction As Boolean = False


        Try
            Dim iNumRegistros As Integer

            Dim dRowExpedienteDatosTecnicos As DataRow = dSetExpedienteDatosTecnicos.Tables(TABLA_EXPEDIENTE_DATOSTECNICOS).Rows(0)

            ' PMb, PEM, number of dwellings and surface are each wrapped in Number before going to
            ' Consultas. The expediente id and sUsuario are passed through unchanged.
            dbCommand = Consultas.dbCmdInsertExpedienteDatosTecnicos(dRowExpedienteDatosTecnicos(ID_EXPEDIENTE), New Number(dRowExpedienteDatosTecnicos(PMB)), New Number(dRowExpedienteDatosTecnicos(PEM)), New Number(dRowExpedienteDatosTecnicos(NUMERO_VIVIENDAS)), New Number(dRowExpedienteDatosTecnicos(SUPERFICIE)), sUsuario)
            iNumRegistros = Database.Item("DBCentral").ExecuteQuery(dbCommand)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Has the same input contract as the insert: row 0 of Calc_Expedientes_Datos with the same
    ''' five columns plus the user. The values go to the update command instead.
    ''' </summary>
    Public Function UpdateExpedienteDatosTecnicos(ByVal dSetExpedienteDatosTecnicos As DataSet, ByVal sUsuario As String) As Object

        Dim dbCommand As IDbCommand = Nothing
        Dim iNumRegistros As Integer
        Dim bTransaction As Boolean = False

        Try

            Dim dRowExpedienteDatosTecnicos As DataRow = dSetExpedienteDatosTecnicos.Tables(TABLA_EXPEDIENTE_DATOSTECNICOS).Rows(0)

            dbCommand = Consultas.dbCmdUpdateExpedienteDatosTecnicos(dRowExpedienteDatosTecnicos(ID_EXPEDIENTE), New Number(dRowExpedienteDatosTecnicos(PMB)), New Number(dRowExpedienteDatosTecnicos(PEM)), New Number(dRowExpedienteDatosTecnicos(NUMERO_VIVIENDAS)), New Number(dRowExpedienteDatosTecnicos(SUPERFICIE)), sUsuario)
            Database.Item("DBCentral").ExecuteQuery(dbCommand)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If

        End Try
    End Function
#End Region

    ''' <summary>
    ''' Gathers one document's data into a new DataSet: its technical data, its edificación
    ''' honorarios rows as Baremacion_Fases, its Baremado state rows as Baremacion_Confirmacion, and
    ''' the delegation table that Documento returns.
    ''' </summary>
    Public Function dSetGetDocumentoDatosTecnicos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCommand As IDbCommand = Nothing
        Dim dbCommandFases As IDbCommand = Nothing
        Dim dbCommandEstados As IDbCommand = Nothing
        Dim oDocumento As Documento = Nothing

        Try

            ' creación del DataSet
            dSetGetDocumentoDatosTecnicos = New DataSet

            dbCommand = Consultas.dbCmdSelectDocumentoDatosTecnicos(iIdExpediente, iIdDocumento)
            ' This table carries the same Calc_Expedientes_Datos name as in the expediente getter
            ' but is filled by the document query, so the table name alone does not tell which
            ' level the data comes from.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetGetDocumentoDatosTecnicos, DatosTecnicos.TABLA_EXPEDIENTE_DATOSTECNICOS)

            dbCommandFases = Consultas.dbCmdSelectBaremacionHonorariosEdificacion(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommandFases, dSetGetDocumentoDatosTecnicos, DatosTecnicos.BAREMACION_FASES)

            ' The state filter is an array with the single element Baremado, so only that state is
            ' loaded. An empty Baremacion_Confirmacion table means the query returned no Baremado
            ' row for this document.
            dbCommandEstados = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Baremado})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommandEstados, dSetGetDocumentoDatosTecnicos, DatosTecnicos.BAREMACION_CONFIRMACION)

            ' Obtenemos las delegaciones del expediente
            oDocumento = New Documento
            ' DataSet.Tables.Add throws if the returned table is Nothing, already belongs to
            ' another DataSet, or has the same name as one of the three tables loaded above. Each
            ' of these cases ends as LogSavedException.
            dSetGetDocumentoDatosTecnicos.Tables.Add(oDocumento.DameDelegacionTramite(iIdExpediente, iIdDocumento))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            If Not dbCommandFases Is Nothing Then
                dbCommandFases.Dispose()
                dbCommandFases = Nothing
            End If
            If Not dbCommandEstados Is Nothing Then
                dbCommandEstados.Dispose()
                dbCommandEstados = Nothing
            End If
            oDocumento = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes the technical data of one document, identified by both expediente id and document
    ''' id.
    ''' </summary>
    Public Sub DeleteDocumentoDatosTecnicos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim dbCommand As IDbCommand = Nothing

        Try

            dbCommand = Consultas.dbCmdDeleteDocumentoDatosTecnicos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").ExecuteQuery(dbCommand)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Inserts document-level technical data from row 0 of the given DataTable. Unlike the
    ''' expediente insert, it takes a table instead of a DataSet, reads no PMb, and adds
    ''' Id_Documento and the number of affected dwellings.
    ''' </summary>
    Public Function InsertDocumentoDatosTecnicos(ByVal dTableDocumentoDatosTecnicos As DataTable, ByVal sUsuario As String) As Object
        Dim dbCommand As IDbCommand = Nothing
        Dim bTransaction As Boolean = False

        Try
            Dim iNumRegistros As Integer
            Dim dRowDocumentoDatosTecnicos As DataRow = dTableDocumentoDatosTecnicos.Rows(0)
            dbCommand = Consultas.dbCmdInsertDocumentoDatosTecnicos(dRowDocumentoDatosTecnicos(ID_EXPEDIENTE), dRowDocumentoDatosTecnicos(ID_DOCUMENTO), _
                     New Number(dRowDocumentoDatosTecnicos(PEM)), New Number(dRowDocumentoDatosTecnicos(NUMERO_VIVIENDAS)), New Number(dRowDocumentoDatosTecnicos(NUMERO_VIVIENDAS_AFECTADAS)), _
                     New Number(dRowDocumentoDatosTecnicos(SUPERFICIE)), sUsuario)
            iNumRegistros = Database.Item("DBCentral").ExecuteQuery(dbCommand)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Mirrors InsertDocumentoDatosTecnicos: the same row and the same six columns plus the user,
    ''' sent through the update command.
    ''' </summary>
    Public Function UpdateDocumentoDatosTecnicos(ByVal dTableDocumentoDatosTecnicos As DataTable, ByVal sUsuario As String) As Object

        Dim dbCommand As IDbCommand = Nothing
        Dim iNumRegistros As Integer
        Dim bTransaction As Boolean = False

        Try
            Dim dRowDocumentoDatosTecnicos As DataRow = dTableDocumentoDatosTecnicos.Rows(0)
            dbCommand = Consultas.dbCmdUpdateDocumentoDatosTecnicos(dRowDocumentoDatosTecnicos(ID_EXPEDIENTE), dRowDocumentoDatosTecnicos(ID_DOCUMENTO), _
                             New Number(dRowDocumentoDatosTecnicos(PEM)), New Number(dRowDocumentoDatosTecnicos(NUMERO_VIVIENDAS)), New Number(dRowDocumentoDatosTecnicos(NUMERO_VIVIENDAS_AFECTADAS)), _
                             New Number(dRowDocumentoDatosTecnicos(SUPERFICIE)), sUsuario)
            Database.Item("DBCentral").ExecuteQuery(dbCommand)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
        End Try
    End Function

#Region "Datos de la Obra Oficial"
    ''' <summary>
    ''' Deletes only the obra oficial data of the document; the plain document technical data has
    ''' its own delete method and command.
    ''' </summary>
    Public Sub DeleteDocumentoDatosTecnicosObraOficial(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim dbCommand As IDbCommand = Nothing

        Try

            dbCommand = Consultas.dbCmdDeleteDocumentoDatosTecnicosObraOficial(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").ExecuteQuery(dbCommand)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Inserts a document's obra oficial data from row 0 of the given table, deciding at run time
    ''' whether to send the full set of fields or only the first ten.
    ''' </summary>
    Public Function InsertDocumentoDatosTecnicosObraOficial(ByVal dTableDocumentoDatosTecnicos As DataTable, ByVal sUsuario As String) As Object

        Dim dbCommand As IDbCommand = Nothing
        Dim bTransaction As Boolean = False

        Try
            Dim iNumRegistros As Integer
            Dim dRowDocumentoDatosTecnicos As DataRow = dTableDocumentoDatosTecnicos.Rows(0)
            ' The first attempt passes all sixteen row fields, a null Anulado_Razon as no text.
            ' If any of the six trailing status columns is missing from the table, or a value
            ' cannot be converted, the Catch rebuilds the command with only the first ten fields.
            Try
                ' campos de los datos de la obra oficial al final 
                dbCommand = Consultas.dbCmdInsertDocumentoDatosTecnicosObraOficial(dRowDocumentoDatosTecnicos(ID_EXPEDIENTE), dRowDocumentoDatosTecnicos(ID_DOCUMENTO), dRowDocumentoDatosTecnicos(IDTIPO), New Number(dRowDocumentoDatosTecnicos(PC)), New Number(dRowDocumentoDatosTecnicos(HB)), CDate(dRowDocumentoDatosTecnicos(FECHA)), New Number(dRowDocumentoDatosTecnicos(VIVIENDA_SOCIAL)), New Number(dRowDocumentoDatosTecnicos(EXPEDIENTE_ADMIN)), New Number(dRowDocumentoDatosTecnicos(PORCEN_VIVIENDA_SOCIAL)), New Number(dRowDocumentoDatosTecnicos(PORCEN_EXPEDIENTE_ADMIN)), New Number(dRowDocumentoDatosTecnicos(OO_COBRADO)), New Number(dRowDocumentoDatosTecnicos(OO_ANULADO)), New Number(dRowDocumentoDatosTecnicos(OO_PENDIENTE_CONFIRMAR)), New Number(dRowDocumentoDatosTecnicos(OO_ERROR_OBJETIVO)), New Number(dRowDocumentoDatosTecnicos(OO_RECALCULO)), If(dRowDocumentoDatosTecnicos.IsNull(OO_ANULADO_RAZON), Nothing, CStr(dRowDocumentoDatosTecnicos(OO_ANULADO_RAZON))), sUsuario)
            Catch ex As Exception
                ' This call reads the same first ten fields again, so a failure among them, such
                ' as a null FECHA that CDate cannot convert, throws here as well. The inner Try
                ' does not catch that exception; it reaches the outer Catch, which logs it and
                ' throws LogSavedException.
                dbCommand = Consultas.dbCmdInsertDocumentoDatosTecnicosObraOficial(dRowDocumentoDatosTecnicos(ID_EXPEDIENTE), dRowDocumentoDatosTecnicos(ID_DOCUMENTO), dRowDocumentoDatosTecnicos(IDTIPO), New Number(dRowDocumentoDatosTecnicos(PC)), New Number(dRowDocumentoDatosTecnicos(HB)), CDate(dRowDocumentoDatosTecnicos(FECHA)), New Number(dRowDocumentoDatosTecnicos(VIVIENDA_SOCIAL)), New Number(dRowDocumentoDatosTecnicos(EXPEDIENTE_ADMIN)), New Number(dRowDocumentoDatosTecnicos(PORCEN_VIVIENDA_SOCIAL)), New Number(dRowDocumentoDatosTecnicos(PORCEN_EXPEDIENTE_ADMIN)), sUsuario)
            End Try

            ' Executes whichever command the inner Try left in dbCommand. When the ten-field call
            ' was used, Cobrado, Anulado, Pendiente_Confirmar, Error_objetivo, Recalculo and
            ' Anulado_Razon are not sent at all.
            iNumRegistros = Database.Item("DBCentral").ExecuteQuery(dbCommand)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
        End Try
    End Function

#End Region


End Class

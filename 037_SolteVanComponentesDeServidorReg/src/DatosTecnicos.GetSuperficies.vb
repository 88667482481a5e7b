Imports Generic
Imports Generic.Log
Imports System.Data
Imports System.Data.SqlClient
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Databases.Database
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Configuration

Partial Public Class DatosTecnicos
    Inherits System.MarshalByRefObject

#Region "Constantes públicas y privadas"

#End Region

#Region "Métodos públicos"

    ''' <summary>
    ''' Gathers, in one DataSet, every table the fee calculation needs for one document, each
    ''' under a fixed name. Callers locate tables by these names, so renaming one breaks them.
    ''' On any failure the caller gets LogSavedException or the original BusinessException,
    ''' never a partial DataSet.
    ''' </summary>
    Public Function GetDocumentoSuperficies(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Integer, ByVal iIdVersionCalculo As Integer) As DataSet
        Dim cmdTransaccion As IDbCommand
        Dim dtsSuperficies As DataSet

        Try
            dtsSuperficies = New DataSet

            ' Seleccionar el documento
            cmdTransaccion = Consultas.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "Documento")
            cmdTransaccion.Dispose()

            ' Seleccionar las superficies del documento
            cmdTransaccion = Consultas.dbCmdSelectDocumentoSuperficies(iIdExpediente, iIdDocumento, iIdIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "DocumentoSuperficies")
            cmdTransaccion.Dispose()

            ' Seleccionar los datos técnicos del documento
            cmdTransaccion = Consultas.dbCmdSelectDatosTecnicos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "DocumentoDatosTecnicos")
            cmdTransaccion.Dispose()

            ' Seleccionar los elementos singulares del documento
            cmdTransaccion = Consultas.dbCmdSelectDocumentoElementosSingulares(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "ElementosSingulares")
            cmdTransaccion.Dispose()

            ' Seleccionar los tipos de modificaciones del documento
            cmdTransaccion = Consultas.dbCmdSelectDocumentoTiposModificaciones(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "TiposModificaciones")
            cmdTransaccion.Dispose()

            ' Seleccionar los tipos de obras del documento
            cmdTransaccion = Consultas.dbCmdSelectDocumentosTipoObra(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "TipoObra")
            cmdTransaccion.Dispose()

            ' Seleccionar la documentación parcial visada
            cmdTransaccion = Consultas.dbCmdSelectDocumentoDocumentacionParcialVisada(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "DocumentacionParcialVisada")
            cmdTransaccion.Dispose()

            ' Seleccionar las reformas parciales del documento
            cmdTransaccion = Consultas.dbCmdSelectDocumentosReformasParciales(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "ReformasParciales")
            cmdTransaccion.Dispose()

            ' Seleccionar las reformas parciales de instalaciones del documento
            cmdTransaccion = Consultas.dbCmdSelectDocumentosReformasParcialesInstalaciones(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "ReformasParcialesInstalaciones")
            cmdTransaccion.Dispose()

            ' Obtener las superficies para cada tipo de trabajo
            ' Seleccionar los tipos de documento del documento identificador en la versión de cálculo indicada
            If Not Constantes.TORNERA Then
                cmdTransaccion = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento, iIdVersionCalculo)
                ' iIdVersionCalculo is used only when TORNERA is False. The other
                ' branch calls the overload without a version, so the argument is then ignored
                ' for both title queries.
                Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "DocumentosTitulos")
            Else
                ' TORTAFEN: Selecciona todos los grupos que tengan alguna superficie declarada
                cmdTransaccion = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "DocumentosTitulos")
            End If
            cmdTransaccion.Dispose()

            ' Seleccionar los tipos de documento del documento identificador junto con su multiplicador de complejidad en la versión 
            ' de cálculo indicada. Para obtener el multiplicador de complejidad, sólo nos interesa la fecha de entrada del documento
            If Not Constantes.TORNERA Then
                ' The entry date is read from the first row of the "Documento" table loaded at
                ' the start of this method. That query must stay ahead of this one and must
                ' return a row. If it returns nothing, Rows(0) throws, and the general handler
                ' below logs the error and raises LogSavedException.
                cmdTransaccion = Consultas.dbCmdSelectDocumentoTipoDocumentoMultiplicadorComplejidad(iIdExpediente, iIdDocumento, dtsSuperficies.Tables("Documento").Rows(0).Item("fecha_entrada"), iIdVersionCalculo)
                Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "DocumentosTitulosMultiplicadorComplejidad")
            Else
                ' TORTAFEN: Selecciona todos los grupos que tengan alguna superficie declarada.
                ' Se elimina el multiplicador de complejidad así que no nos afecta pasarle el parámetro de la versión de cálculo 
                cmdTransaccion = Consultas.dbCmdSelectDocumentoTipoDocumentoMultiplicadorComplejidad(iIdExpediente, iIdDocumento, dtsSuperficies.Tables("Documento").Rows(0).Item("fecha_entrada"), -1)
                ' This branch passes -1 instead of iIdVersionCalculo, so the caller's version
                ' has no effect here. Only the entry date taken from "Documento" varies the
                ' query.
                Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "DocumentosTitulosMultiplicadorComplejidad")
            End If
            cmdTransaccion.Dispose()

            ' Seleccionar los honorarios del documento
            cmdTransaccion = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "honorarios")
            cmdTransaccion.Dispose()

            ' Traer la tipología del expediente. Esta información es necesaria para traer los tipos de tasas correspondientes a la
            ' tipología del expediente en el documento que se está visando
            cmdTransaccion = Consultas.dbCmdSelectTipologiaExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, EXPEDIENTE_TIPOLOGIA)
            cmdTransaccion.Dispose()

            ' No hay que olvidarse de traer la transición en la que entró en estado visado el documento identificador. Esta información
            ' es necesaria para saber si hay datos económicos introducidos para poder facturar o si hay que usar el código antiguo
            ' consistente en utilizar la función DameFechaConceptosCobrados de Facturacion.vb
            cmdTransaccion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.AprobadoTecnico})
            ' Each state transition is stored under its own table name, so transitions for
            ' different states never mix in one table. Callers tell them apart only by these
            ' names.
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, DOCUMENTO_VISADO)
            cmdTransaccion.Dispose()

            ' Traer la transición en la que entró en estado datos económicos introducidos el documento identificador
            cmdTransaccion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.DatosEconomicosIntroducidos})
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, DOCUMENTO_DATOSECONOMICOS_INTRODUCIDOS)
            cmdTransaccion.Dispose()

            ' Traer la transición en la que entró en estado baremado el documento identificador
            cmdTransaccion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Baremado})
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, BAREMACION_CONFIRMACION)
            cmdTransaccion.Dispose()

            ' Traer la transición en la que se creó el documento identificador o la transición en la que se creó su último complementario
            ' o rectificación
            cmdTransaccion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Tramitado})
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, DOCUMENTO_TRAMITADO)
            cmdTransaccion.Dispose()

            ' Traer la transición en la que se creó el documento identificador o la transición en la que se creó su último complementario
            ' o rectificación
            cmdTransaccion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.EnTramite})
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, DOCUMENTO_ENTRAMITE)
            cmdTransaccion.Dispose()

            ' Obtener los datos técnicos necesarios para si se trata de una modificación mayor
            cmdTransaccion = Consultas.dbCmdSelectDocumentoDatosTecnicosAnteriores(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, DOCUMENTOS_DATOS_TECNICOS_ANTERIORES)
            cmdTransaccion.Dispose()

            ' Traer si el documento tiene conceptos cobrados cuando no tiene datos económicos introducidos.
            ' No traer un dataset (que igual podría no ser muy grande) podemos pasarnos con esto, ya que y varía dependiendo de los 
            ' honorarios y de las acciones a facturar para el documento. Si la tortafen realiza más de 1 visado supervisado en el expediente
            ' podemos nos estaremos trayendo demasiados datos. Para solventar esto, se realiza un método que devuelve si hay conceptos
            ' cobrados y que sigue el siguiente proceso: para cada honorario del documento, se comprueba si su servicio es supervisado.
            ' Para los servicios supervisados se buscará la fecha del último grupo de trabajos que tenga la última superficie cobrada 
            ' para el mismo. Si no hay ninguna fecha (ningún grupo de trabajos aún cobrado), se buscará si tiene honorario de pago. Si 
            ' tiene honorario de pago se comprobará la fecha de sus tasas correspondientes al pago. Si no tiene se cogerá la fechaAlta del 
            ' honorario (es lo que sucede en el caso en que se está visando un supervisado directamente).
            Dim objConceptosEconomicos As New ConceptosEconomicos
            ' The yes/no answer is wrapped in a one-column, one-row table so callers read it
            ' from the DataSet like every other result. Exactly one row is always added, True
            ' or False.
            Dim dtConceptosCobradosEnDocumento As New DataTable
            dtConceptosCobradosEnDocumento.TableName = BAREMACION_CONCEPTOS_COBRADOS
            dtConceptosCobradosEnDocumento.Columns.Add("Conceptos_Confirmados", Type.GetType("System.Boolean"))
            ' The checks short-circuit. When TORNERA is True,
            ' bHayConceptosCobradosEnDocumentoNav is never called. When it returns True,
            ' bHayConceptosCobradosEnDocumento is skipped. Either check returning True marks
            ' the concepts as charged.
            If (Not Constantes.TORNERA AndAlso objConceptosEconomicos.bHayConceptosCobradosEnDocumentoNav(iIdExpediente, iIdDocumento, 0, -1, False, False, False)) OrElse objConceptosEconomicos.bHayConceptosCobradosEnDocumento(iIdExpediente, iIdDocumento, 0, -1) Then
                dtConceptosCobradosEnDocumento.Rows.Add(True)
            Else
                dtConceptosCobradosEnDocumento.Rows.Add(False)
            End If
            dtsSuperficies.Tables.Add(dtConceptosCobradosEnDocumento)

            ' Obtener los datos introducidos por AvT
            cmdTransaccion = Consultas.dbCmdSelectBaremacionPresupuestos(iIdExpediente, iIdDocumento)
            ' The budget data is loaded after the charged-concepts table. Its name is also a
            ' public constant callers rely on.
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, BAREMACION_PRESUPUESTOS)

            Return dtsSuperficies

        Catch ex As BusinessException
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch exLog As LogSavedException
            ' LogSavedException means the error is already in the log file, so it is rethrown
            ' as is. This clause must stay ahead of the general Exception clause, which would
            ' otherwise log the same error a second time.
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Any other error is logged here and replaced. Callers therefore receive only
            ' LogSavedException, not the original exception or its message.
            Throw New LogSavedException()
        Finally
            ' The check is needed because an error raised before the first query is built
            ' leaves cmdTransaccion as Nothing.
            If Not cmdTransaccion Is Nothing Then cmdTransaccion.Dispose()
            ' The Return expression is evaluated before Finally runs, so setting the local to
            ' Nothing does not take the DataSet away from the caller. It only drops this
            ' method's own reference.
            dtsSuperficies = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the DataSet for the new surface-based calculation. Surfaces are grouped by use
    ''' and floor type under "TrabajosSuperficies". It adds the "Otros trabajos" parameters and
    ''' all documents of the expediente, and it has no calculation-version argument. The
    ''' remaining tables and their names match GetDocumentoSuperficies.
    ''' </summary>
    Public Function GetTrabajosSuperficies(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Integer) As DataSet
        Dim cmdTransaccion As IDbCommand
        Dim dtsSuperficies As DataSet

        Try
            dtsSuperficies = New DataSet
            ' This is the only difference in setup from GetDocumentoSuperficies. With
            ' constraint checking off, loading rows that break any key or relation constraint
            ' on this DataSet does not raise ConstraintException.
            dtsSuperficies.EnforceConstraints = False

            ' Seleccionar el documento
            cmdTransaccion = Consultas.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "Documento")
            cmdTransaccion.Dispose()

            ' Seleccionar las superficies del documento agrupadas por tipo de uso y tipo de planta para su uso en el nuevo cálculo
            cmdTransaccion = Consultas.dbCmdSelectDocumentoSuperficiesNuevoCalculo(iIdExpediente, iIdDocumento, iIdIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "TrabajosSuperficies")
            cmdTransaccion.Dispose()

            ' Seleccionar los datos técnicos del documento
            cmdTransaccion = Consultas.dbCmdSelectDatosTecnicos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "DocumentoDatosTecnicos")
            cmdTransaccion.Dispose()

            ' Seleccionar los datos introducidos de un ancho para el cálculo de "Otros trabajos"
            cmdTransaccion = Consultas.dbCmdSelectDocumentoOtrosTrabajosParametros(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS)
            cmdTransaccion.Dispose()

            ' Seleccionar la documentación parcial visada
            cmdTransaccion = Consultas.dbCmdSelectDocumentoDocumentacionParcialVisada(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "DocumentacionParcialVisada")
            cmdTransaccion.Dispose()

            ' Seleccionar los elementos singulares del documento
            cmdTransaccion = Consultas.dbCmdSelectDocumentoElementosSingulares(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "ElementosSingulares")
            cmdTransaccion.Dispose()

            ' Seleccionar los tipos de modificaciones del documento
            cmdTransaccion = Consultas.dbCmdSelectDocumentoTiposModificaciones(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "TiposModificaciones")
            cmdTransaccion.Dispose()

            ' Obtener las superficies para cada tipo de trabajo
            ' Seleccionar los tipos de documento del documento identificador
            cmdTransaccion = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "DocumentosTitulos")
            cmdTransaccion.Dispose()

            ' Seleccionar los tipos de documento del documento identificador junto con su multiplicador de complejidad 
            ' Para obtener el multiplicador de complejidad, sólo nos interesa la fecha de entrada del documento
            cmdTransaccion = Consultas.dbCmdSelectDocumentoTipoDocumentoMultiplicadorComplejidad(iIdExpediente, iIdDocumento, dtsSuperficies.Tables("Documento").Rows(0).Item("fecha_entrada"), -1)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "DocumentosTitulosMultiplicadorComplejidad")
            cmdTransaccion.Dispose()

            ' Seleccionar los honorarios del documento
            cmdTransaccion = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, "honorarios")
            cmdTransaccion.Dispose()

            ' Traer la tipología del expediente. Esta información es necesaria para traer los tipos de tasas correspondientes a la
            ' tipología del expediente en el documento que se está visando
            cmdTransaccion = Consultas.dbCmdSelectTipologiaExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, EXPEDIENTE_TIPOLOGIA)
            cmdTransaccion.Dispose()

            ' No hay que olvidarse de traer la transición en la que entró en estado visado el documento identificador. Esta información
            ' es necesaria para saber si hay datos económicos introducidos para poder facturar o si hay que usar el código antiguo
            ' consistente en utilizar la función DameFechaConceptosCobrados de Facturacion.vb
            cmdTransaccion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.AprobadoTecnico})
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, DOCUMENTO_VISADO)
            cmdTransaccion.Dispose()

            ' Traer la transición en la que entró en estado datos económicos introducidos el documento identificador
            cmdTransaccion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.DatosEconomicosIntroducidos})
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, DOCUMENTO_DATOSECONOMICOS_INTRODUCIDOS)
            cmdTransaccion.Dispose()

            ' Traer la transición en la que entró en estado baremado el documento identificador
            cmdTransaccion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Baremado})
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, BAREMACION_CONFIRMACION)
            cmdTransaccion.Dispose()

            ' Traer la transición en la que se creó el documento identificador o la transición en la que se creó su último complementario
            ' o rectificación
            cmdTransaccion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Tramitado})
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, DOCUMENTO_TRAMITADO)
            cmdTransaccion.Dispose()

            ' Traer la transición en la que se creó el documento identificador o la transición en la que se creó su último complementario
            ' o rectificación
            cmdTransaccion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.EnTramite})
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, DOCUMENTO_ENTRAMITE)
            cmdTransaccion.Dispose()

            ' Obtener los datos técnicos necesarios para si se trata de una modificación mayor
            cmdTransaccion = Consultas.dbCmdSelectDocumentoDatosTecnicosAnteriores(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, DOCUMENTOS_DATOS_TECNICOS_ANTERIORES)
            cmdTransaccion.Dispose()

            ' Seleccionar los documentos anteriores.
            cmdTransaccion = Consultas.dbCmdSelectDocumentos(iIdExpediente)
            ' Unlike GetDocumentoSuperficies, this also returns every document of the
            ' expediente, under TABLA_DOCUMENTOS.
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, TABLA_DOCUMENTOS)
            cmdTransaccion.Dispose()

            ' Traer si el documento tiene conceptos cobrados cuando no tiene datos económicos introducidos.
            ' No traer un dataset (que igual podría no ser muy grande) podemos pasarnos con esto, ya que y varía dependiendo de los 
            ' honorarios y de las acciones a facturar para el documento. Si la tortafen realiza más de 1 visado supervisado en el expediente
            ' podemos nos estaremos trayendo demasiados datos. Para solventar esto, se realiza un método que devuelve si hay conceptos
            ' cobrados y que sigue el siguiente proceso: para cada honorario del documento, se comprueba si su servicio es supervisado.
            ' Para los servicios supervisados se buscará la fecha del último grupo de trabajos que tenga la última superficie cobrada 
            ' para el mismo. Si no hay ninguna fecha (ningún grupo de trabajos aún cobrado), se buscará si tiene honorario de pago. Si 
            ' tiene honorario de pago se comprobará la fecha de sus tasas correspondientes al pago. Si no tiene se cogerá la fechaAlta del 
            ' honorario (es lo que sucede en el caso en que se está visando un supervisado directamente).
            Dim objConceptosEconomicos As New ConceptosEconomicos
            Dim dtConceptosCobradosEnDocumento As New DataTable
            dtConceptosCobradosEnDocumento.TableName = BAREMACION_CONCEPTOS_COBRADOS
            dtConceptosCobradosEnDocumento.Columns.Add("Conceptos_Confirmados", Type.GetType("System.Boolean"))
            If (Not Constantes.TORNERA AndAlso objConceptosEconomicos.bHayConceptosCobradosEnDocumentoNav(iIdExpediente, iIdDocumento, 0, -1, False, False, False)) OrElse objConceptosEconomicos.bHayConceptosCobradosEnDocumento(iIdExpediente, iIdDocumento, 0, -1) Then
                dtConceptosCobradosEnDocumento.Rows.Add(True)
            Else
                dtConceptosCobradosEnDocumento.Rows.Add(False)
            End If
            dtsSuperficies.Tables.Add(dtConceptosCobradosEnDocumento)

            ' Obtener los datos introducidos por AvT
            cmdTransaccion = Consultas.dbCmdSelectBaremacionPresupuestos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsSuperficies, BAREMACION_PRESUPUESTOS)

            Return dtsSuperficies

        Catch ex As BusinessException
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdTransaccion Is Nothing Then cmdTransaccion.Dispose()
            dtsSuperficies = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Determina si se debe usar la versión actual de cálculo de multiplicador de complejidad para un determinado documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente. Integer. Obligatorio.</param>
    ''' <param name="iIdDocumento">Identificador del documento. Integer. Obligatorio.</param>
    ''' <returns>Byte</returns>
    Public Function DameVersionCalculoComplejidadDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Byte
        ' Looks up the document's entry date and applies the date rule of the overload below.
        ' The result is always 0 or 1.
        Dim objDatos As New Documento
        Dim dtFechaEntrada As Date

        Try
            dtFechaEntrada = objDatos.DameDocumentoFechaEntrada(iIdExpediente, iIdDocumento)
            Return DameVersionCalculoComplejidadDeDocumento(dtFechaEntrada)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Picks the complexity-calculation version from the entry date alone. Dates before the
    ''' configured threshold give 0; the threshold itself and later dates give 1. For example,
    ''' with a threshold at midnight of some day, an entry at 09:00 that same day gets 1 and an
    ''' entry one minute before midnight on the previous day gets 0.
    ''' </summary>
    Public Function DameVersionCalculoComplejidadDeDocumento(ByVal dtFechaEntrada As Date) As Byte
        Try
            Dim iFechaEntradaNuevoCalculoComplejidad As Date
            Dim bVersionCalculo As Byte
            Try
                ' CDate parses the setting with the current culture, so the configured text
                ' must be written in a date format that culture accepts.
                iFechaEntradaNuevoCalculoComplejidad = CDate(ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculoComplejidad"))
            Catch ex As Exception
                ' If the setting cannot be read or converted, a far-future threshold is used
                ' instead. Every realistic entry date then falls before it and gets version 0.
                iFechaEntradaNuevoCalculoComplejidad = CDate("01/01/2045")
            End Try

            ' The comparison is strict and includes the time of day. An entry date exactly
            ' equal to the threshold gets version 1.
            If dtFechaEntrada < iFechaEntradaNuevoCalculoComplejidad Then
                bVersionCalculo = 0
            Else
                bVersionCalculo = 1
            End If

            Return bVersionCalculo
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the supervision-use types in the given language under
    ''' "Tipos_Usos_Supervision_Tecnica". It uses the same logging and rethrow rules as the
    ''' other reads.
    ''' </summary>
    Public Function GetTiposSupervisionTecnica(ByVal iIdIdioma As Integer) As DataSet
        Dim cmdTransaccion As IDbCommand
        Dim dtsDT As DataSet

        Try
            dtsDT = New DataSet

            ' Seleccionar los tipos de usos de supervisión técnica
            cmdTransaccion = Consultas.dbCmdSelectTiposUsosSupervisionTecnica(iIdIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTransaccion, dtsDT, "Tipos_Usos_Supervision_Tecnica")

            Return dtsDT

        Catch ex As BusinessException
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdTransaccion Is Nothing Then cmdTransaccion.Dispose()
            dtsDT = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does not remove the row. It stamps a deletion date and user on the surface. The write
    ''' runs inside the caller's transaction, so it takes effect only when the caller commits,
    ''' and it is undone if the caller rolls back.
    ''' </summary>
    Public Function EliminarSuperficieSupervisionTecnica(ByVal iIdSuperficie As Integer, ByVal sUsuario As String, ByVal dbTrans As System.Data.IDbTransaction)
        Dim cmdTransaccion As IDbCommand

        Try
            cmdTransaccion = Consultas.dbCmdUpdateFechaEliminacionSuperficie(iIdSuperficie, New Object() {sUsuario})
            ' Attaching the caller's transaction makes this change commit or roll back
            ' together with the caller's other writes. It is not committed here.
            cmdTransaccion.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdTransaccion)

        Catch ex As BusinessException
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not cmdTransaccion Is Nothing Then cmdTransaccion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Adds one supervision surface to a document inside the caller's transaction. The key is
    ''' generated here, so callers never supply it.
    ''' </summary>
    Public Function InsertarSuperficieSupervisionTecnica(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sNivel As String, ByVal iEsReformaParcial As Byte, ByVal iEsSupNoRequiereRevisionNormativa As Byte, ByVal iIdTipoPlanta As Integer, ByVal iIdFilaTransformacion As Integer, ByVal iNumPlantas As Integer, ByVal iIdUso As Integer, ByVal dSuperficie As Double, ByVal sUsuario As String, ByVal dbTrans As System.Data.IDbTransaction)
        Dim cmdTransaccion As IDbCommand

        Try
            ' Obtener el identificador que le corresponde a la nueva superficie
            Dim iIdSuperficie As Integer = Database.Item("DBCentral").Sequences.GetNextSequence(ComponentesDeServidor.Constantes.Secuencias.Superficie.ToString)

            ' Insertar en base de datos la superficie tipo
            cmdTransaccion = Consultas.dbCmdInsertarSuperficieSupervisionTecnica(iIdSuperficie, iIdExpediente, iIdDocumento, sNivel, iEsReformaParcial, iEsSupNoRequiereRevisionNormativa, iIdTipoPlanta, iIdFilaTransformacion, iNumPlantas, iIdUso, dSuperficie, New Object() {sUsuario})
            ' Same transaction rule as the delete: the row exists for others only after the
            ' caller commits.
            cmdTransaccion.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdTransaccion)

        Catch ex As BusinessException
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not cmdTransaccion Is Nothing Then cmdTransaccion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Changes an existing surface inside the caller's transaction. The expediente, the
    ''' document and iIdFilaTransformacion are not parameters, so they keep the values set at
    ''' insert.
    ''' </summary>
    Public Function ActualizarSuperficieSupervisionTecnica(ByVal iIdSuperficie As Integer, ByVal sNivel As String, ByVal iEsReformaParcial As Byte, ByVal iEsSupNoRequiereRevisionNormativa As Byte, ByVal iIdTipoPlanta As Integer, ByVal iNumPlantas As Integer, ByVal iIdUso As Integer, ByVal dSuperficie As Double, ByVal sUsuario As String, ByVal dbTrans As System.Data.IDbTransaction)
        Dim cmdTransaccion As IDbCommand

        Try
            cmdTransaccion = Consultas.dbCmdUpdateSuperficieSupervisionTecnica(iIdSuperficie, sNivel, iEsReformaParcial, iEsSupNoRequiereRevisionNormativa, iIdTipoPlanta, iNumPlantas, iIdUso, dSuperficie, New Object() {sUsuario})
            cmdTransaccion.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdTransaccion)

        Catch ex As BusinessException
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdTransaccion Is Nothing Then cmdTransaccion.Dispose()
        End Try
    End Function

#End Region

End Class

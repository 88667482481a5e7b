' Serves web operations on one trabajo of an expediente: authorizing administration access,
' deleting it, reading its data, incidencias, economic data, agents and colegiados, updating
' economic data, marking it withdrawn, removing participants, and listing invoices. Each public
' method loads language resources, builds a message table, runs check routines that add rows and
' set a shared bError flag, acts only while bError stays False, and in Finally adds a copy of the
' message table to its DataSet. WebCeAutorizarTrabajoAccesoAdministracion and WebCeDeleteTrabajo
' keep errors as messages; every other public method logs and rethrows as LogSavedException.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports Generic
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Xml
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Métodos públicos"

    ''' <summary>
    ''' Checks that the trabajo exists for the owner entity, asks EstructuraDocumental to authorize
    ''' the administration-validation download for that entity's current colegiado, then reloads the
    ''' trabajo to choose the information message. The existence check is always run with True
    ''' rather than with bIgnorarObservaciones. The returned DataSet holds the trabajo tables that
    ''' WebCeDatosTrabajo adds plus the message table.
    ''' </summary>
    Public Function WebCeAutorizarTrabajoAccesoAdministracion(iIdExpediente As Integer, iIdTrabajo As Integer, iIdEntidadPropietario As Integer, IdIdioma As Byte, _
                                                              bIgnorarObservaciones As Boolean, sUsuario As String) As DataSet
        Dim dTableErrores As New DataTable
        Dim dSet As New DataSet
        Dim bError As Boolean

        Try
            ' Loaded before any check so the resources for IdIdioma are in place for the
            ' message-producing calls that follow.
            Utilidades.CargarRecursosEnIdioma(IdIdioma)
            ' Replaces the blank table declared above; if resource loading throws first, the Catch
            ' branches write into that blank table instead.
            dTableErrores = WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, True, IdIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            ' bError is set by the check above; when it is True the check has already written its
            ' reason into dTableErrores, so nothing further is done.
            If Not bError Then
                'La comprobación de existencia de acceso ya lo hace la propia función:
                Dim oArq As New Arquitecto
                Dim oEstructura As New EstructuraDocumental

                ' The colegiado id is resolved from the owner entity at call time, so the
                ' authorization goes to whichever colegiado is current for that entity.
                oEstructura.AutorizarDescargaDocumento(oArq.GetIdColegiadoActualFromIdEntidad(iIdEntidadPropietario), iIdExpediente, iIdTrabajo, TiposDocumentoValidacion.ParaAdministracion)

                'Obtenemos el documento
                WebCeDatosTrabajo(iIdExpediente, iIdTrabajo, IdIdioma, iIdEntidadPropietario, dSet, False, False, False)
                ' Reads the first row of the Trabajos table that WebCeDatosTrabajo just filled, so
                ' at least one row is assumed; an empty table raises an exception that ends in the
                ' generic Catch. The DBNull test comes first and AndAlso short-circuits, because
                ' comparing DBNull with 1 would throw. Example: Envio_Administracion = 1 gives the
                ' pending-send message; Null or 0 gives "Autorización realizada".
                If Not dSet.Tables("Trabajos").Rows(0).Item("Envio_Administracion") Is DBNull.Value _
                AndAlso dSet.Tables("Trabajos").Rows(0).Item("Envio_Administracion") = 1 Then
                    WebCeMensajesProcesadoNuevoRegistro(dTableErrores, TiposProcesadoMensajes.Información, Resources.ResourcesPool.GetStringServidor("TextMessageEnvioAdministracionPendiente", IdIdioma))
                Else
                    WebCeMensajesProcesadoNuevoRegistro(dTableErrores, TiposProcesadoMensajes.Información, "Autorización realizada")
                End If

            End If
        Catch eLogSaved As LogSavedException
            ' LogSavedException marks an error already written to the log, so only its message is
            ' recorded here.
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
        Catch ex As Exception
            ' Unlike the read methods below, this method does not rethrow: the exception is
            ' logged, an error message row is added, and the caller receives the messages
            ' gathered so far.
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
        Finally
            ' Runs on every path, so the message table is always part of the result; Copy gives
            ' this DataSet its own instance next to the trabajo tables.
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

    'Eliminar Trabajo
    Public Function WebCeDeleteTrabajo(iIdExpediente As Integer, iIdTrabajo As Integer, iIdEntidadPropietario As Integer, IdIdioma As Byte, _
                                       bIgnorarObservaciones As Boolean, sUsuario As String) As DataSet
        ' Deletes a trabajo after the existence and deletability checks; like the authorization
        ' method it never rethrows, so failures reach the caller only as rows in the message
        ' table.
        Dim dTableErrores As New DataTable
        Dim dSet As New DataSet
        Dim bError As Boolean
        Dim iResultadoBorrarTrabajo As Integer

        Try
            Utilidades.CargarRecursosEnIdioma(IdIdioma)
            dTableErrores = WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, bIgnorarObservaciones, IdIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            'Comprueba que se puede eliminar el trabajo
            WebCeComprobacionesDeleteTrabajo(dTableErrores, bError, bIgnorarObservaciones, IdIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            ' Both checks above run unconditionally and write to the same bError, so the delete
            ' proceeds only when neither of them flagged an error.
            If Not bError Then
                iResultadoBorrarTrabajo = BorrarDocumento(iIdExpediente, iIdTrabajo, False)

                ' Only a result of exactly 1 from BorrarDocumento counts as success; any other
                ' value, e.g. 0, adds the generic "no se permite" error row even though no
                ' exception occurred.
                If iResultadoBorrarTrabajo <> 1 Then
                    WebCeMensajesProcesadoNuevoRegistro(dTableErrores, TiposProcesadoMensajes.Error, "Debido a comprobaciones internas no se permite la eliminación del trabajo")
                End If
            End If
        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
        Finally
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

    'Get Trabajo
    Public Function WebCeGetTrabajo(iIdExpediente As Integer, _
                                    iIdTrabajo As Integer, _
                                    iIdioma As Byte, _
                                    iIdEntidadPropietario As Integer _
                                    ) As DataSet

        ' WebCeDatosTrabajo adds its tables into this same DataSet instance, so the message table
        ' attached in Finally ends up beside them.
        Dim dSet As New DataSet
        Dim dTableErrores As New DataTable
        Dim bError As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableErrores = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            If Not bError Then
                'Obtenemos el trabajo con sus colegiados y datos asociados
                WebCeDatosTrabajo(iIdExpediente, iIdTrabajo, iIdioma, iIdEntidadPropietario, dSet, False, False, False)
            End If
        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
            ' Rethrown without logging again, since this exception type already means the error
            ' was logged.
            Throw eLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            ' The original exception is logged here and replaced by a LogSavedException, so
            ' LogSavedException branches like the one above pass it on without writing a second
            ' log entry.
            Throw New LogSavedException
        Finally
            ' Runs before the exception leaves the method, so on the rethrow paths the messages
            ' are attached to a DataSet the caller never receives; only the successful path
            ' returns them.
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

    'Obtener Incidencias
    Public Function WebCeGetIncidencias(iIdExpediente As Integer, _
                                        iIdTrabajo As Integer, _
                                        iIdEntidadPropietario As Integer, _
                                        iIdioma As Byte) As DataSet

        Dim dSet As New DataSet
        Dim dTableErrores As New DataTable
        Dim bError As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableErrores = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            ' On a failed check the empty DataSet created above is kept, so the caller gets a set
            ' holding only the messages.
            If Not bError Then
                'Obtenemos las incidencias del trabajo 
                dSet = DameIncidenciasDocumento(iIdExpediente, iIdTrabajo, iIdioma)

                'Formateamos el dataset par el padre
                WebCeFormateardSetIncidencias(dSet)

            End If
        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
            Throw eLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

    ' Obtiene los datos Economicos del Trabajo
    Public Function WebCeGetDatosEconomicos(iIdExpediente As Integer, _
                                            iIdTrabajo As Integer, _
                                            iIdEntidadPropietario As Integer, _
                                            iIdioma As Byte, _
                                            sUsuario As String _
                                            ) As DataSet
        Dim dSet As New DataSet
        Dim dTableErrores As New DataTable
        Dim bError As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableErrores = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            If Not bError Then
                Dim oConceptosEconomicos As New ConceptosEconomicos

                ' Same replacement as in WebCeGetIncidencias: the DataSet from ConceptosEconomicos
                ' becomes the result, and on a check failure the caller gets an empty set with
                ' just the messages.
                dSet = oConceptosEconomicos.WebCedSetGetConceptosEconomicosInformacion(iIdExpediente, _
                                                                                       iIdTrabajo, _
                                                                                       iIdEntidadPropietario, _
                                                                                       iIdioma)
            End If
        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
            Throw eLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

    'Actualiza los datos economicos del trabajo
    Public Function WebCePutDatosEconomicos(iIdExpediente As Integer, _
                                            iIdTrabajo As Integer, _
                                            dTableColegiados As DataTable, _
                                            dTableMinutas As DataTable, _
                                            iIdEntidadPropietario As Integer, _
                                            iIdioma As Byte, _
                                            sUsuario As String _
                                            ) As DataSet

        Dim dSet As New DataSet
        Dim dTableErrores As New DataTable
        Dim bError As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableErrores = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            'Control de que se ha Cerrado el trabajo -> Trabajo Tramitado
            If Not bError Then WebCeComprobacionesTrabajoTramitado(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            'Control de si se puede editar 

            If Not bError Then WebCeComprobacionesTrabajoEditarDatosEconomicos(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, dTableColegiados)


            ' Each check after the first is guarded by If Not bError, so later checks are skipped
            ' once one fails; the editability check also receives dTableColegiados, and it runs
            ' before anything is written.
            If Not bError Then
                Dim oConceptosEco As New ConceptosEconomicos

                ' Stores the colegiados and minutas tables together with sUsuario.
                oConceptosEco.WebCeActualizarConceptosEconomicosInfo(iIdExpediente, iIdTrabajo, dTableColegiados, dTableMinutas, sUsuario)

                ' Rereads after the update so the returned DataSet reflects what was stored rather
                ' than echoing the input tables.
                dSet = oConceptosEco.WebCedSetGetConceptosEconomicosInformacion(iIdExpediente, _
                                                                                iIdTrabajo, _
                                                                                iIdEntidadPropietario, _
                                                                                iIdioma)
            End If
        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
            Throw eLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

    ' Proceso Retirar
    Public Function WebCePutTrabajoRetirado(iIdExpediente As Integer, _
                                             iIdTrabajo As Integer, _
                                             iIdEntidadPropietario As Integer, _
                                             iIdioma As Byte, _
                                             sUsuario As String _
                                        ) As DataSet

        Dim dSet As New DataSet
        Dim dTableErrores As New DataTable
        Dim bError As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableErrores = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            'Control de que el trabajo está preparado para retirar
            If Not bError Then WebCeComprobacionesTrabajoPreparadoParaRetirar(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            ' Withdrawal happens only if the trabajo exists and passes the ready-to-withdraw
            ' check, which is skipped when the existence check already failed; the Retirado state
            ' is then inserted with sUsuario.
            If Not bError Then
                'realizamos retirado -> insertar
                InsertarEstadoDocumento(iIdTrabajo, iIdExpediente, EstadosDocumento.Retirado, New Object() {sUsuario})

                ' This one-row table is the caller's success marker; it is absent whenever a check
                ' fails, leaving only the message table.
                Dim dTableRetirado As New DataTable("Retirado")

                ' The column is added without a type, so it is a String column and the stored
                ' value is the text "1".
                dTableRetirado.Columns.Add("Retirado")
                dTableRetirado.Rows.Add(New Object() {"1"})

                dSet.Tables.Add(dTableRetirado)
            End If
        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
            Throw eLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

    ' Obtiene el Listado de Facturas del Colegiado / s
    Public Function WebCeGetListadoFacturas(dtFechaIni As Date, _
                                            dtFechaFin As Date, _
                                            iIdEntidadPropietario As Integer, _
                                            iIdioma As Byte, _
                                            sUsuario As String _
                                            ) As DataSet

        ' Builds the invoice listing for every colegiado linked to the owner entity between
        ' dtFechaIni and dtFechaFin; no trabajo check applies, the scope comes only from
        ' iIdEntidadPropietario. The result holds a copy of the colegiados table, the merged
        ' Facturas table and the messages.
        Dim dSet As New DataSet
        Dim dTableErrores As New DataTable
        Dim bError As Boolean
        Dim oNavision As New Navision
        Dim sXMLFacturas As String = ""

        Dim oArq As New Arquitecto

        Dim dTableData As DataTable = Nothing
        Dim dTableFacturas As DataTable
        Dim dTableColegiados As DataTable
        Dim dRowActual As DataRow

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableErrores = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Control Implicito por el Usuario conectado

            'Control si debe sacar datos
            If Not bError Then
                'Obtenemos los Colegiados que tiene el usuario Access
                'Token a true no devolvera error en caso 0 registros
                dTableColegiados = oArq.GetIdsColegiadoFromIdEntidad(iIdEntidadPropietario, True)

                ' Each colegiado's table comes from a separate Navision query; the first table
                ' becomes the accumulator and later ones are appended to it. Example: two
                ' colegiados with 3 and 2 invoices yield one 5-row table. An exception for any
                ' colegiado aborts the whole listing.
                For Each dRowActual In dTableColegiados.Rows

                    dTableFacturas = GetdTableFacturas(dRowActual.Item("id_colegiado"), dtFechaIni, dtFechaFin)

                    If dTableData Is Nothing Then
                        dTableData = dTableFacturas
                    Else
                        Utilities.AppendRowsToDataTable(dTableData, dTableFacturas)
                    End If

                Next

                ' With no colegiados the loop never runs, so an empty table with the same name and
                ' columns that GetdTableFacturas builds is created; the caller always gets a
                ' Facturas table.
                If dTableData Is Nothing Then
                    dTableData = New DataTable("Facturas")
                    dTableData.Columns.Add("Id_Colegiado")
                    dTableData.Columns.Add("Factura")
                    dTableData.Columns.Add("Descripcion")
                    dTableData.Columns.Add("Fecha", Type.GetType("System.DateTime"))
                    dTableData.Columns.Add("Importe", Type.GetType("System.Double"))
                End If

                ' Copy is needed because a DataTable can belong to only one DataSet and the table
                ' from GetIdsColegiadoFromIdEntidad may already be in one; dTableData needs no
                ' copy because GetdTableFacturas creates it standalone.
                dSet.Tables.Add(dTableColegiados.Copy)
                dSet.Tables.Add(dTableData)

            End If

        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
            Throw eLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function
    ''' <summary>
    ''' Queries Navision for one colegiado's invoices in the date range, reading the XML that
    ''' ConsultarCliente supplies through its last argument, and turns each Factura element into a
    ''' row. Any failure is logged and surfaces as LogSavedException, so no partial table is
    ''' returned.
    ''' </summary>
    Private Function GetdTableFacturas(iIdCol As Integer, dtFechaIni As Date, dtFechaFin As Date) As DataTable
        Dim oNavision As New Navision
        Dim sXMLFacturas As String = ""

        Dim oFacturasxmlDoc As XmlDocument
        Dim oFacturasxmlElement As XmlElement

        Dim dTableData As New DataTable("Facturas")
        Dim dRowFactura As DataRow

        Try
            oNavision = New Navision
            oNavision.ConsultarCliente(iIdCol, dtFechaIni, dtFechaFin, sXMLFacturas)

            ' This column set must match the fallback table in WebCeGetListadoFacturas, because
            ' tables from several colegiados are merged and the empty result is built with the
            ' same columns.
            dTableData.Columns.Add("Id_Colegiado")
            dTableData.Columns.Add("Factura")
            dTableData.Columns.Add("Descripcion")
            dTableData.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            dTableData.Columns.Add("Importe", Type.GetType("System.Double"))

            oFacturasxmlDoc = New System.Xml.XmlDocument
            ' With no resolver, LoadXml does not fetch external DTDs or entities referenced by the
            ' returned XML.
            oFacturasxmlDoc.XmlResolver = Nothing
            ' Text that is not well-formed XML makes LoadXml throw XmlException, which is logged
            ' in the generic Catch below.
            oFacturasxmlDoc.LoadXml(sXMLFacturas)

            ' GetElementsByTagName matches Factura elements at any depth, and inside each one the
            ' first descendant of each name is taken. If a child such as Importe is missing,
            ' Item(0) is Nothing and reading InnerText throws, failing the whole colegiado.
            For Each oFacturasxmlElement In oFacturasxmlDoc.GetElementsByTagName("Factura")
                dRowFactura = dTableData.NewRow
                ' Lower-case names still reach the Id_Colegiado, Factura and other columns because
                ' DataRow name lookup is case-insensitive when no two columns differ only by case.
                dRowFactura("id_colegiado") = iIdCol
                dRowFactura("factura") = oFacturasxmlElement.GetElementsByTagName("Documento").Item(0).InnerText
                ' Text assigned to the DateTime and Double columns is converted on assignment;
                ' text that cannot be converted throws and goes to the generic Catch.
                dRowFactura("fecha") = oFacturasxmlElement.GetElementsByTagName("Fecha").Item(0).InnerText
                dRowFactura("descripcion") = oFacturasxmlElement.GetElementsByTagName("Descripcion").Item(0).InnerText
                dRowFactura("importe") = oFacturasxmlElement.GetElementsByTagName("Importe").Item(0).InnerText
                dTableData.Rows.Add(dRowFactura)
            Next

        Catch eLogSaved As LogSavedException
            ' Passed on unlogged since it is already in the log.
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

        Return dTableData
    End Function

    ' Obtiene los Agentes / Promotores del Trabajo
    Public Function WebCeGetTrabajoAgentes(iIdExpediente As Integer, _
                                            iIdTrabajo As Integer, _
                                            iIdioma As Byte, _
                                            iIdEntidadPropietario As Integer _
                                            ) As DataSet

        Dim dSet As New DataSet
        Dim dTableErrores As New DataTable
        Dim bError As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableErrores = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            ' WebCeDatosTrabajosAgentesProfesionales adds its tables to this DataSet instance; on
            ' a failed check only the message table is returned.
            If Not bError Then
                'Obtenemos los agentes Promotores del trabajo
                WebCeDatosTrabajosAgentesProfesionales(iIdExpediente, iIdTrabajo, iIdioma, iIdEntidadPropietario, dSet)
            End If
        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
            Throw eLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            'Añadimos dataset mensajes
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

    'Get Trabajo Colegiados
    Public Function WebCeGetTrabajoColegiados(iIdExpediente As Integer, _
                                            iIdTrabajo As Integer, _
                                            iIdColegiado As Integer, _
                                            iIdioma As Byte, _
                                            iIdEntidadPropietario As Integer _
                                            ) As DataSet

        Dim dSet As New DataSet
        Dim dTableErrores As New DataTable
        Dim bError As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableErrores = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            ' iIdColegiado is passed through unchanged to WebCeDatosTrabajosColegiados, which
            ' fills this DataSet instance.
            If Not bError Then
                'Obtenemos los colegiados del trabajo
                WebCeDatosTrabajosColegiados(iIdExpediente, iIdTrabajo, iIdColegiado, iIdioma, iIdEntidadPropietario, dSet)
            End If
        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
            Throw eLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            'Añadimos dataset mensajes
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

    'Eliminar Colegiado
    Public Function WebCeDeleteTrabajoColegiado(iIdExpediente As Integer, iIdTrabajo As Integer, iIdColegiado As Integer, bIgnorarObservaciones As Boolean, _
                                                iIdioma As Byte, iIdEntidadPropietario As Integer, sUsuario As String) As DataSet
        ' Removes a colegiado from the trabajo. The existence, in-elaboration and encomienda
        ' checks all run regardless of earlier failures and share bError; only the encomendante
        ' check and DarDeBajaColegiadoDeDocumento are skipped once an error is flagged.
        ' bIgnorarObservaciones reaches the existence and encomienda checks, while the
        ' in-elaboration check always gets True; the removal passes DocumentosInterinos.SinCambios
        ' and sUsuario.
        Dim dSet As New DataSet
        Dim dTableErrores As New DataTable
        Dim bError As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableErrores = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            'Control Formal trabajo En Elaboración
            WebCeComprobacionesActualizarTrabajo(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            'Control Adicion solo Encomendados
            WebCeComprobacionesInsertDeleteTrabajoColegiadosPromotoresSoloEncomenda(dTableErrores, bError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)


            'Control Eliminar Encomendante
            If Not bError Then WebCeComprobacionesDeleteTrabajoColegiadosEnEncomenda(dTableErrores, bError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdColegiado)

            'Editamos Colegiado
            If Not bError Then DarDeBajaColegiadoDeDocumento(iIdExpediente, iIdTrabajo, iIdColegiado, False, DocumentosInterinos.SinCambios, New Object() {sUsuario})

        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
            Throw eLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

    ''' <summary>
    ''' Removes a promotor entity from the trabajo with the colegiado-removal sequence minus the
    ''' encomendante check: the existence and in-elaboration checks get True, only the encomienda
    ''' check gets bIgnorarObservaciones, and DarDeBajaEncarganteDeDocumento runs only if no check
    ''' set bError.
    ''' </summary>
    Public Function WebCeDeleteTrabajoPromotor(iIdExpediente As Integer, iIdTrabajo As Integer, iIdEntidad As Integer, bIgnorarObservaciones As Boolean, _
                                               iIdioma As Byte, iIdEntidadPropietario As Integer, sUsuario As String) As DataSet
        Dim dSet As New DataSet
        Dim dTableErrores As New DataTable
        Dim bError As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableErrores = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            'Control Formal trabajo En Elaboración
            WebCeComprobacionesActualizarTrabajo(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            'Control Adicion solo Encomendados
            WebCeComprobacionesInsertDeleteTrabajoColegiadosPromotoresSoloEncomenda(dTableErrores, bError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            'Editamos Encargante
            If Not bError Then DarDeBajaEncarganteDeDocumento(iIdExpediente, iIdTrabajo, iIdEntidad, False, New Object() {sUsuario})

        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
            Throw eLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

    ''' <summary>
    ''' Removes a profesional entity. Only the existence check (with True) and the in-elaboration
    ''' check (with bIgnorarObservaciones) apply, with no encomienda checks, and
    ''' DarDeBajaProfesionalDeDocumento receives sUsuario in an object array.
    ''' </summary>
    Public Function WebCeDeleteTrabajoProfesional(iIdExpediente As Integer, iIdTrabajo As Integer, iIdEntidad As Integer, bIgnorarObservaciones As Boolean, _
                                               iIdioma As Byte, iIdEntidadPropietario As Integer, sUsuario As String) As DataSet
        Dim dSet As New DataSet
        Dim dTableErrores As New DataTable
        Dim bError As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableErrores = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Compueba que existe el Trabajo
            WebCeComprobacionesSelectTrabajo(dTableErrores, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            'Control Formal trabajo En Elaboración
            WebCeComprobacionesActualizarTrabajo(dTableErrores, bError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            'Editamos Profesional
            If Not bError Then DarDeBajaProfesionalDeDocumento(iIdExpediente, iIdTrabajo, iIdEntidad, New Object() {sUsuario})

        Catch eLogSaved As LogSavedException
            WebCeMensajesProcesadoError(dTableErrores, eLogSaved.Message)
            Throw eLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableErrores, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dTableErrores.Copy)
        End Try

        Return dSet
    End Function

#End Region

End Class

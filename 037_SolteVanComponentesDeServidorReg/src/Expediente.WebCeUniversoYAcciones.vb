#Region "Imports"

Imports System.Data
Imports System.Data.SqlClient
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.WorkFlow.Server
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Excepciones = Generic.Log.LogSavedException
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Definiciones
Imports SolteVan.ComponentesDeServidor.ServiciosComunes
Imports SolteVan.ComponentesDeServidor.Constantes.Constantes_Datos
Imports SolteVan.ComponentesDeServidor.Constantes.Constantes_Agentes
Imports SolteVan.ComponentesDeServidor.Constantes.Constantes_Documentos
Imports Generic.Xml
Imports Generic.Reports
Imports System.Drawing

#End Region

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Miembros y variables de la clase Expediente"

#End Region

#Region "Constantes privadas"
#End Region

#Region "WebCe"

#Region "Expedientes"

    Public Function WebCeGetUniversoDeExpedientes(pIdPropietario As Integer, sFiltro As String, iNumPag As Integer, iFilasPag As Integer, Optional iFlagAccion As Byte = Constantes.FiltroAccionWebCeBusquedaExpedientes.TODOS) As DataSet

        Dim dsExpedientes As New DataSet
        Dim dsConfiguraciones As New DataSet
        Dim dbCmd As IDbCommand
        Dim dTableMensajesProcesado As New DataTable
        Dim dArquitecto As New Arquitecto
        Dim dRow As DataRow
        Dim iIdExpedienteAux As Integer = 0
        Dim bIncluirCodigoEstudio As Boolean
        Dim componenteAdminSegurdad As New SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad

        Try
            If sFiltro Is Nothing Then sFiltro = ""


            'Reemplazamos los espacios dobles por uno sencillo para ajustarnos con el LIKE del SQL
            sFiltro = sFiltro.Replace("     ", " ")
            ' The passes run from longest to shortest run, so each pass shrinks what the
            ' previous one left. For example, six spaces become two after the five-space pass
            ' and one after the two-space pass.
            sFiltro = sFiltro.Replace("    ", " ")
            sFiltro = sFiltro.Replace("   ", " ")
            sFiltro = sFiltro.Replace("  ", " ")


            ''''''''''''''''''''''''
            'Mensajes con resultado
            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Configuraciones de la entidad Propietaria
            dsConfiguraciones = componenteAdminSegurdad.GetConfiguracionesIdEntidadPropietarioWebCe(pIdPropietario)

            ' The DBNull check has to come first, because comparing DBNull.Value with = under
            ' late binding throws. Rows(0) assumes the owner always has a configuration row.
            ' If it has none, the exception becomes Excepciones below.
            If Not dsConfiguraciones.Tables(0).Rows(0).Item("incluir_codigo_estudio_en_resultados") Is DBNull.Value AndAlso dsConfiguraciones.Tables(0).Rows(0).Item("incluir_codigo_estudio_en_resultados") = SolteVan.ComponentesDeServidor.Constantes.Constantes_Booleanos.BooleanByte.True Then
                bIncluirCodigoEstudio = SolteVan.ComponentesDeServidor.Constantes.Constantes_Booleanos.Boolean_True
            End If

            ' Both queries fill the same "Expedientes" table, so constraints stay off while
            ' rows from the two result sets are merged.
            dsExpedientes.EnforceConstraints = False
            ' 1a consulta de busqueda: Expedientes SIN trabajos
            dbCmd = Consultas.dbCmdSelectExpedientesDePropietarioUniversoWebCe(pIdPropietario, sFiltro, bIncluirCodigoEstudio)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsExpedientes, "Expedientes")

            'Hay que eliminar a mano la fila de los expedientes con trabajos de esta primera consulta, pues el SP no tuvo en cuenta
            'ningun workflow ni solicitante para ese campo, para buscar en procedimiento y demas... para optimizacion
            For Each dRow In dsExpedientes.Tables("Expedientes").Rows
                ' Delete only marks the row, which is what lets the For Each go on over Rows.
                ' A row in Added state would be removed from the collection instead, and the
                ' loop would fail, so the filled rows must be Unchanged here.
                If dRow("numero_trabajos") > 0 Then
                    dRow.Delete()
                End If
            Next
            'Quitamos la columna (Ya no servia pues solo hacia sentido para los que no tenían trabajos)
            dsExpedientes.Tables("Expedientes").Columns.Remove("numero_trabajos")
            ' AcceptChanges drops the rows marked above before the second query fills the same
            ' table. Otherwise they would stay in the collection during the merge and the
            ' de-duplication.
            dsExpedientes.Tables("Expedientes").AcceptChanges()

            ' 2a consulta de busqueda: Expedientes CON trabajos
            dbCmd = Consultas.dbCmdSelectExpedientesConTrabajosUniversoWebCe(pIdPropietario, sFiltro, False, bIncluirCodigoEstudio)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsExpedientes, "Expedientes")

            'Eliminamos los expedientes repetidos (Al ser ordenado por ID_EXPEDIENTE no hay problema)
            For Each dRow In dsExpedientes.Tables("Expedientes").Rows
                ' Only consecutive duplicates are removed, so all rows of one id_expediente
                ' must be adjacent. The first row of each run is kept. iIdExpedienteAux starts
                ' at 0, so ids are assumed to be positive.
                If dRow("id_expediente") = iIdExpedienteAux Then
                    dRow.Delete()
                End If
                ' Reading a column of a row that was just deleted throws, so the RowState
                ' check must come before the last id is stored.
                If dRow.RowState <> DataRowState.Deleted Then
                    iIdExpedienteAux = dRow("id_expediente")
                End If
            Next

            'Filtrar por Tipo Accion
            If iFlagAccion > Constantes.FiltroAccionWebCeBusquedaExpedientes.TODOS Then
                WebCeAplicarFiltroAccion(iFlagAccion, dsExpedientes.Tables("Expedientes"))
            End If

            'El codigo_estudio_delegacion no es necesario que llegue al front
            dsExpedientes.Tables("Expedientes").Columns.Remove("Expediente_Codigo_Delegacion")
            ' AcceptChanges removes the rows deleted during de-duplication and filtering, so
            ' paging counts only the surviving case files.
            dsExpedientes.Tables("Expedientes").AcceptChanges()

            ' Copy is needed because a DataTable can belong to only one DataSet, and the paged
            ' table comes from a table already in dsExpedientes.
            dsExpedientes.Tables.Add(Utilities.PaginaResultados(dsExpedientes.Tables("Expedientes"), iNumPag, iFilasPag).Copy)


        Catch ex As Excepciones
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            ' Unexpected exceptions are logged and replaced by Excepciones. An Excepciones
            ' already caught above is rethrown without being logged again.
            Throw New Excepciones
        Finally
            'SIEMPRE mensajes resultado
            dsExpedientes.Tables.Add(dTableMensajesProcesado.Copy)
        End Try

        Return (dsExpedientes)
    End Function

    Public Function WebCeGetUniversoDeExpedientes(pIdPropietario As Integer, sFiltro As String) As DataSet
        Try
            WebCeGetUniversoDeExpedientes = WebCeGetUniversoDeExpedientes(pIdPropietario, sFiltro, 0, 0)
        Catch ex As Excepciones
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Excepciones
        Finally

        End Try
    End Function

#End Region

#Region "Trabajos"

    Public Function WebCeGetUniversoDeTrabajos(pIdPropietario As Integer, sFiltro As String) As DataSet
        Try
            ' Page number and page size are passed as 0, and ENCOMENDA works are kept.
            WebCeGetUniversoDeTrabajos = WebCeGetUniversoDeTrabajos(pIdPropietario, sFiltro, 0, 0)
        Catch ex As Excepciones
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Excepciones
        Finally

        End Try
    End Function

    Public Function WebCeGetUniversoDeTrabajos(pIdPropietario As Integer, sFiltro As String, iNumPag As Integer, iFilasPag As Integer, Optional bNoEncomendas As Boolean = False) As DataSet

        Dim dsTrabajos As New DataSet
        Dim dbCmd As IDbCommand
        Dim dTableMensajesProcesado As New DataTable
        Dim dArquitecto As New Arquitecto
        Dim dRow As DataRow
        Dim iIdObjetoUnicoWorkflowAux As Integer
        Dim oDocumento As New Documento
        Dim documentacion As New EstructuraDocumental

        Try

            'Mensajes con resultado
            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            dsTrabajos.EnforceConstraints = False
            If sFiltro Is Nothing Then sFiltro = ""
            'Reemplazamos los espacios dobles por uno sencillo para ajustarnos con el LIKE del SQL
            sFiltro = sFiltro.Replace("     ", " ")
            sFiltro = sFiltro.Replace("    ", " ")
            sFiltro = sFiltro.Replace("   ", " ")
            sFiltro = sFiltro.Replace("  ", " ")

            ' 2a consulta de busqueda: Expedientes CON trabajos
            dbCmd = Consultas.dbCmdSelectExpedientesConTrabajosUniversoWebCe(pIdPropietario, sFiltro, True, False)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsTrabajos, "Trabajos")

            'Bug x_object_order_by : 5315.- Sólo se recoge la última antigüedad.
            For Each dRow In dsTrabajos.Tables("Trabajos").Rows

                ' With bNoEncomendas set, ENCOMENDA works are dropped before de-duplication.
                If bNoEncomendas Then
                    If dRow("id_tipo_trabajo") = Constantes_Tramitacion.TiposTrabajo.ENCOMENDA Then
                        dRow.Delete()
                    End If
                End If

                ' The row may have been deleted just above as an ENCOMENDA. Its columns cannot
                ' be read then, so the RowState check goes first.
                If dRow.RowState <> DataRowState.Deleted AndAlso dRow("id_objeto_unico_workflow") = iIdObjetoUnicoWorkflowAux Then
                    dRow.Delete()
                End If
                ' The first row of each id_objeto_unico_workflow run is kept and the following
                ' ones are deleted. This relies on the rows of one workflow object being
                ' adjacent.
                If dRow.RowState <> DataRowState.Deleted Then
                    iIdObjetoUnicoWorkflowAux = dRow("id_objeto_unico_workflow")
                End If
            Next

            ' The deleted rows are dropped here, so the state mapping and title formatting
            ' below see only the kept works.
            dsTrabajos.Tables("Trabajos").AcceptChanges()

            'Mapeo de estados
            oDocumento.WebCeMapearEstadosTrabajo(dsTrabajos.Tables("Trabajos"), Constantes_Front.TrabajoTareaFrontWebCe.TIPO_TRABAJOS_ESTADOS_WEBCE)

            'Formatea Titulo segun tipo_tramite
            oDocumento.WebCeFormateaTituloDocumentoSegunTipoTramite(dsTrabajos.Tables("Trabajos"))

            'Quitamos la columna que se obtiene de la obtención de documentos
            dsTrabajos.Tables("Trabajos").Columns.Remove("id_tipo_tramite")

            ' These columns are removed only after the mapping and title steps, which receive
            ' the table with them still present.
            dsTrabajos.Tables("Trabajos").Columns.Remove("id_tipo_trabajo")

            dsTrabajos.Tables("Trabajos").Columns.Remove("id_estado_interno")

            dsTrabajos.Tables("Trabajos").Columns.Remove("id_objeto_unico_workflow")

            dsTrabajos.Tables("Trabajos").Columns.Remove("fecha")

            'Bug x_object_order_by : 5315.- Se ordena esta consulta por num_expediente y id_objeto_unico_workflow DESC
            dsTrabajos.Tables.Add(Utilities.PaginaResultados(dsTrabajos.Tables("Trabajos"), iNumPag, iFilasPag).Copy)

        Catch ex As Excepciones
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New Excepciones
        Finally
            'SIEMPRE mensajes resultado
            dsTrabajos.Tables.Add(dTableMensajesProcesado.Copy)
        End Try
        Return (dsTrabajos)
    End Function

    Friend Function WebCeGetUniversoDeTrabajosBusquedaSoloNifAgente(dbtrans As IDbTransaction, pIdPropietario As Integer, sNif As String) As DataSet

        Dim dsTrabajos As New DataSet
        Dim dbCmd As IDbCommand
        Dim dRow As DataRow
        Dim oIdsObjetoUnicoWorkflowVistos As New System.Collections.Generic.HashSet(Of Integer)
        Dim oDocumento As New Documento
        Dim documentacion As New EstructuraDocumental

        Try
            dsTrabajos.EnforceConstraints = False

            ' 2a consulta de busqueda: Expedientes CON trabajos según NIF de Encargante
            dbCmd = Consultas.dbCmdSelectExpedientesConTrabajosUniversoWebCeConNifDeEncargante(pIdPropietario, sNif, True)
            ' The caller's transaction is attached to both commands. The caller owns it and
            ' must commit or close it, because this method does neither.
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsTrabajos, "Trabajos")

            ' 2a consulta de busqueda: Expedientes CON trabajos según NIF de Profesionales 
            dbCmd = Consultas.dbCmdSelectExpedientesConTrabajosUniversoWebCeConNifDeProfesional(pIdPropietario, sNif, True)
            dbCmd.Transaction = dbtrans
            ' The rows from both NIF queries are appended to one table. A workflow object
            ' returned by both queries is de-duplicated wherever its rows end up.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsTrabajos, "Trabajos")

            'Bug x_object_order_by : 5315.- Sólo se recoge la última antigüedad.
            For Each dRow In dsTrabajos.Tables("Trabajos").Rows
                If dRow.RowState <> DataRowState.Deleted AndAlso Not oIdsObjetoUnicoWorkflowVistos.Add(CInt(dRow("id_objeto_unico_workflow"))) Then
                    dRow.Delete()
                End If
            Next

            dsTrabajos.Tables("Trabajos").AcceptChanges()

        Catch ex As Excepciones
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Excepciones
        Finally

        End Try
        ' Unlike the public searches, this returns no processing messages table.
        Return (dsTrabajos)
    End Function

#End Region

#Region "Acciones"

    Public Function WebCeGetInfoExpedientesAcciones(iIdExpediente As Integer, iFlagAccion As Byte, bIgnorarObservaciones As Boolean, iIdEntidadPropietario As Integer, iIdioma As Integer, sUsuario As String) As DataSet

        Dim dsExpediente As New DataSet
        Dim dsExpedienteComunicciones As New DataSet
        Dim dTableMensajesProcesado As New DataTable
        Dim dRowMensajesProcesado As DataRow
        Dim dArquitecto As New Arquitecto
        Dim bOperacionNoPuedeRealizarse As Boolean


        Try

            'Mensajes con resultado
            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Comprobaciones generales
            WebCeComprobacionesSelectExpedienteParaOperar(dTableMensajesProcesado, bOperacionNoPuedeRealizarse, False, iIdioma, iIdEntidadPropietario, iIdExpediente)

            Select Case iFlagAccion
                Case 2
                    If Not bOperacionNoPuedeRealizarse Then
                        'Devolvemos la información suficiente si se puede realizar la Accion
                        dsExpediente.Tables.Add("InfoAccion")

                        'Creamos el Mensaje para obtener el ID del asistente
                        dsExpediente.Tables("InfoAccion").Columns.Add(ID_EXPEDIENTE)
                        dsExpediente.Tables("InfoAccion").Columns.Add(EXPEDIENTE_CODIGO)
                        dsExpediente.Tables("InfoAccion").Columns.Add("Id_Asistente")
                        dsExpediente.Tables("InfoAccion").Columns.Add("Descripcion")

                        'Tenemos que revisar si ya existe comunicaciones de ecnomenda
                        'controlamos el mensaje que se muestra en el asistente 
                        If ComprobarExisteComunicacionEncomenda(iIdExpediente) > 0 Then

                            dsExpediente.Tables("InfoAccion").Rows.Add(iIdExpediente, DameExpedienteCodigo(iIdExpediente), 1, ResourcesPool.GetStringServidor("TextNuevo_Documento", iIdioma))
                        Else
                            dsExpediente.Tables("InfoAccion").Rows.Add(iIdExpediente, DameExpedienteCodigo(iIdExpediente), 2, ResourcesPool.GetStringServidor("TextCambioEncargo", iIdioma))
                        End If
                    End If

                Case 3

                    ' Rows(0) assumes the check table always has one row.
                    dRowMensajesProcesado = Me.GetTablaComprobacionEncomendaEdificacion(iIdExpediente, True).Rows(0)

                    ' The four checks run in order, and each one runs only if the previous
                    ' ones passed, so at most one of these error messages is added.
                    If Not dRowMensajesProcesado("HayEncomenda") Then
                        'Para abrir el wizard de LO previo el expediente debe tener encomenda en estado tramitada
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Errores, "Para solicilar un LO debe existir encomenda en Expediente")
                        bOperacionNoPuedeRealizarse = True
                    End If

                    If Not bOperacionNoPuedeRealizarse AndAlso Not dRowMensajesProcesado("EsEncomendaEdificacion") Then
                        'Para abrir el wizard de LO previo el expediente debe tener encomenda de edificación (en estado tramitada)
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Errores, "Para solicilar un LO debe existir Encomenda de edificación en Expediente")
                        bOperacionNoPuedeRealizarse = True
                    End If

                    If Not bOperacionNoPuedeRealizarse AndAlso Not dRowMensajesProcesado("EsEncomendaEdificacionRegistrada") Then
                        'Para abrir el wizard de LO previo el expediente debe tener encomenda de edificación tramitada (En estados 3, 4 0 5 : registada, tramitada bajo supervision o rechazada bajo supervision)
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Errores, "Para solicilar un LO debe existir Encomenda de edificación tramitada en Expediente")
                        bOperacionNoPuedeRealizarse = True
                    End If

                    If Not bOperacionNoPuedeRealizarse AndAlso Not dRowMensajesProcesado("EsEncomendaconDO") Then
                        '12388: Para abrir el wizard de LO previo el expediente debe contener Direccion de Obra
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Errores, "Para solicilar un LO debe existir Encomenda de edificación tramitada, con función de dirección de obra informada, en Expediente")
                        bOperacionNoPuedeRealizarse = True
                    End If

                    If Not bOperacionNoPuedeRealizarse Then
                        'Devolvemos la información suficiente si se puede realizar la Accion
                        dsExpediente.Tables.Add("InfoAccion")

                        'Creamos el Mensaje para iniciar el asistente
                        dsExpediente.Tables("InfoAccion").Columns.Add(ID_EXPEDIENTE)
                        dsExpediente.Tables("InfoAccion").Columns.Add(EXPEDIENTE_CODIGO)
                        dsExpediente.Tables("InfoAccion").Columns.Add("Url")

                        Dim sUrl As String = "http://www.colegio.example/profesion/xestionscolexiais/visado/consultaloprevio.aspx"

                        dsExpediente.Tables("InfoAccion").Rows.Add(iIdExpediente, DameExpedienteCodigo(iIdExpediente), sUrl + "?id_expediente=" + iIdExpediente.ToString)


                    End If


                Case 4

                    'Comprobacion de encomenda existente de edificacion
                    Dim bEncomenda As Boolean = False
                    Dim bTramitada As Boolean = True

                    ' Both flags are passed as arguments to the encomenda lookup. The book can
                    ' be created only when the lookup returns a count above zero.
                    If Not ComprobarExisteComunicacionEncomenda(Nothing, iIdExpediente, bEncomenda, bTramitada, False, 0) > 0 Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Errores, "Para solicilar un LI debe existir Encomenda tramitada en Expediente")
                        bOperacionNoPuedeRealizarse = True
                    End If

                    If Not bOperacionNoPuedeRealizarse Then
                        If Not bIgnorarObservaciones Then
                            'Si se puede realizar, pedimos confirmación
                            Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observaciones, "Crear Libro Incidencias. ¿Está seguro?")
                            bOperacionNoPuedeRealizarse = True
                        End If
                    End If

                    'Si ya ha pasado las comprobaciones ejecutamos la acción
                    If Not bOperacionNoPuedeRealizarse Then

                        Dim oDocumento As New Documento
                        ' This Return leaves the method with the dataset built by
                        ' WebCeInsertTrabajo. The Finally block still runs, but it adds the
                        ' messages to dsExpediente, so this dataset never receives them.
                        Return oDocumento.WebCeInsertTrabajo(iIdExpediente, Now, 1, BooleanInteger.True, TipoTrabajoFront.LO, 2, SolteVan.ComponentesDeServidor.Constantes.Constantes_Tramitacion.TiposTrabajo.LIBRO_INCIDENCIAS, Nothing, BooleanInteger.True, 0, 0, 0, 0, Nothing, Nothing, Nothing, iIdEntidadPropietario, iIdioma, Constantes_Booleanos.Boolean_True, sUsuario)

                    End If


                ' No action and no InfoAccion table. Only the general check messages are
                ' returned.
                Case 5
                    'Actualmente está parado, aunque lo mantenemos para posteriormente marcar la categoría del EXpediente y demás

                Case 6
                    ' Resignation depends only on the general checks above.
                    If Not bOperacionNoPuedeRealizarse Then
                        'Devolvemos la información suficiente si se puede realizar la Accion
                        dsExpediente.Tables.Add("InfoAccion")

                        'Creamos el Mensaje para iniciar el asistente
                        dsExpediente.Tables("InfoAccion").Columns.Add(ID_EXPEDIENTE)
                        dsExpediente.Tables("InfoAccion").Columns.Add(EXPEDIENTE_CODIGO)
                        dsExpediente.Tables("InfoAccion").Columns.Add("Url")

                        Dim sUrlRenuncias As String = "http://www.colegio.example/soltevan/renunciasexpedientes.aspx"

                        dsExpediente.Tables("InfoAccion").Rows.Add(iIdExpediente, DameExpedienteCodigo(iIdExpediente), sUrlRenuncias + "?id_expediente=" + iIdExpediente.ToString)
                    End If


            End Select

        Catch ex As Excepciones
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New Excepciones
        Finally
            'Devuelve por error los mensajesProcesado, no si todo va bien que será directamente datos
            If dsExpediente.Tables.Contains("MensajesProcesado") = False Then
                dsExpediente.Tables.Add(dTableMensajesProcesado.Copy)
            End If

        End Try
        Return dsExpediente

    End Function

    Private Sub WebCeAplicarFiltroAccion(iFiltroAccion As Byte, ByRef dTableExpedientes As DataTable)

        ' Any error leaves the table unfiltered and is not reported.
        Try

            Select Case iFiltroAccion
                Case 2

                Case 5
                    'Actualmente reducimos los expedientes con criterio de tipo_grupo_tematico
                    Dim dRowExpediente As DataRow
                    ' Select returns an array, so deleting its rows does not disturb the
                    ' iteration. Only case files with no current thematic group type remain.
                    Dim dRows = dTableExpedientes.Select("id_tipo_grupo_tematico_Actual is not null")
                    For Each dRowExpediente In dRows
                        dRowExpediente.Delete()
                    Next
                    ' AcceptChanges here also removes the rows the caller deleted earlier but
                    ' had not yet accepted.
                    dTableExpedientes.AcceptChanges()

            End Select

        Catch ex As Exception
            'Ignoramos posible error.
        End Try

    End Sub

    Public Function WebCeInsertExpediente(sCodigoExpedienteEstudio As String, dtFechaEntrada As DateTime, sTitulo As String, sObservaciones As String, sCodigoAntecedente As String, dTableEmplazamientos As DataTable, iIdEntidadPropietario As Integer, idIdioma As Byte, bIgnorarObservaciones As Boolean, sUsuario As String) As DataSet

        Dim dTableMensajesProcesado As New DataTable
        Dim dsExpediente As New DataSet
        Dim iIdExpediente As Integer
        Dim bOperacionNoPuedeRealizarse As Boolean
        Dim dRow As DataRow
        Dim eEntidad As New Entidad
        Dim DbConnection As IDbConnection
        Dim dbTrans As IDbTransaction

        Try

            'Cargamos el idioma para poder mandar el error al cliente
            Utilidades.CargarRecursosEnIdioma(IdiomasPorDefecto.English)

            ''''''''''''''''''''''''
            'Mensajes con resultado
            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()


            If Not bOperacionNoPuedeRealizarse Then
                ' The id 0 marks a new case file. The checks run before any transaction is
                ' opened, so a failed check writes nothing.
                WebCeComprobacionesInsertaExpediente(dTableMensajesProcesado, bOperacionNoPuedeRealizarse, bIgnorarObservaciones, idIdioma, iIdEntidadPropietario, 0, sCodigoExpedienteEstudio, dtFechaEntrada, sTitulo, sObservaciones, sCodigoAntecedente, dTableEmplazamientos)

                WebCeComprobacionesInsertUpdateEmplazamiento(dTableMensajesProcesado, bOperacionNoPuedeRealizarse, bIgnorarObservaciones, idIdioma, iIdEntidadPropietario, 0, dTableEmplazamientos)


            End If


            If Not bOperacionNoPuedeRealizarse Then

                'Abrimos la transacción y la conexion
                dbTrans = Database.Item("DBCentral").OpenTransaction
                DbConnection = dbTrans.Connection

                iIdExpediente = WebCeInsertaExpediente(dbTrans, sCodigoExpedienteEstudio, dtFechaEntrada, sTitulo, sObservaciones, sCodigoAntecedente, New Object() {sUsuario})

                'Insertar el domicilio
                For Each dRow In dTableEmplazamientos.Rows
                    ' Every site gets ID_LOCALIDAD_DEFAULT as its locality, whatever
                    ' municipality the row gives.
                    eEntidad.InsertDomicilioConRefCatastral(dbTrans, iIdExpediente, TipoDomicilio.EMPLAZAMIENTO, False, Now, dRow("Calle"), IIf(dRow("numero") Is DBNull.Value, Nothing, dRow("numero")), IIf(dRow("piso") Is DBNull.Value, Nothing, dRow("piso")), IIf(dRow("codigo_postal") Is DBNull.Value, Nothing, dRow("codigo_postal")), dRow("id_municipio"), New Number(ID_LOCALIDAD_DEFAULT), New Object() {sUsuario}, IIf(dRow("georeferencia") Is DBNull.Value, Nothing, dRow("georeferencia")), IIf(dRow("alias") Is DBNull.Value, Nothing, dRow("alias")), IIf(dRow("longitud") Is DBNull.Value, Nothing, dRow("longitud")), IIf(dRow("latitud") Is DBNull.Value, Nothing, dRow("latitud")))
                Next


                'Insertar la Propiedad del Expediente
                InsertaExpedientePropietario(dbTrans, iIdExpediente, iIdEntidadPropietario, New Object() {sUsuario})

                'Aceptamos toda la transaccion
                dbTrans.Commit()

                'Nos quedamos aquí y a partir de aquí, se carguen los JsonDatos pues se pueden realizar las operaciones que deseen y si fallan o se han  quejado porque los mensajes de error no cumplen la estructura puesto que los ha validado con su lógica utilizando MensajesProcesado. Así que, ahora devolvemos todo a tablas propias.

                WebCeDatosExpediente(iIdExpediente, iIdEntidadPropietario, idIdioma, dsExpediente, sUsuario, False)



            End If

        Catch ex As Excepciones
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            ' After a successful Commit the transaction's Connection is Nothing, so this guard
            ' skips the rollback when the failure comes from WebCeDatosExpediente after the
            ' commit. The inserted data then stays and only the error message reports the
            ' failure.
            If Not dbTrans Is Nothing AndAlso Not dbTrans.Connection Is Nothing Then dbTrans.Rollback()
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            If Not dbTrans Is Nothing AndAlso Not dbTrans.Connection Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
        Finally

            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(DbConnection)

            'SIEMPRE añadimos los mensajes de resultado
            dsExpediente.Tables.Add(dTableMensajesProcesado.Copy)

        End Try

        Return dsExpediente

    End Function

    Public Function WebCeUpdateExpediente(iIdExpediente As Integer, sCodigoExpedienteEstudio As String, dtFechaEntrada As DateTime, sTitulo As String, sObservaciones As String, sCodigoAntecedente As String, dTableEmplazamientos As DataTable, iIdEntidadPropietario As Integer, idIdioma As Byte, bIgnorarObservaciones As Boolean, sUsuario As String) As DataSet

        Dim dTableMensajesProcesado As New DataTable
        Dim dsExpediente As New DataSet
        Dim iFilasAfectadas As Integer
        Dim bOperacionNoPuedeRealizarse As Boolean

        Try

            'Cargamos el idioma para poder mandar el error al cliente
            Utilidades.CargarRecursosEnIdioma(IdiomasPorDefecto.English)

            'Mensajes con resultado
            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Comprobaciones generales
            WebCeComprobacionesSelectExpedienteParaOperar(dTableMensajesProcesado, bOperacionNoPuedeRealizarse, bIgnorarObservaciones, idIdioma, iIdEntidadPropietario, iIdExpediente)

            If Not bOperacionNoPuedeRealizarse Then WebCeComprobacionesUpdateExpediente(dTableMensajesProcesado, bOperacionNoPuedeRealizarse, bIgnorarObservaciones, idIdioma, iIdEntidadPropietario, iIdExpediente, sCodigoExpedienteEstudio, dtFechaEntrada, sTitulo, sObservaciones, sCodigoAntecedente, dTableEmplazamientos)

            If Not bOperacionNoPuedeRealizarse Then WebCeComprobacionesInsertUpdateEmplazamiento(dTableMensajesProcesado, bOperacionNoPuedeRealizarse, bIgnorarObservaciones, idIdioma, iIdEntidadPropietario, iIdExpediente, dTableEmplazamientos)

            If Not bOperacionNoPuedeRealizarse Then
                'Cambiamos los valores del Expediente
                iFilasAfectadas = WebCeActualizaExpediente(iIdExpediente, sCodigoExpedienteEstudio, dtFechaEntrada, sTitulo, sObservaciones, sCodigoAntecedente, New Object() {sUsuario})

                'Insertar o Actualizamos el domicilio
                If Not dTableEmplazamientos Is Nothing Then WebCeInsertUpdateEmplazamientos(iIdExpediente, dTableEmplazamientos, iIdEntidadPropietario, idIdioma, bIgnorarObservaciones, sUsuario)

                'Nos quedamos aquí y a partir de aquí, se carguen los JsonDatos pues se pueden realizar las operaciones que deseen y si fallan o se han  quejado porque los mensajes de error no cumplen la estructura puesto que los ha validado con su lógica utilizando MensajesProcesado. Así que, ahora devolvemos todo a tablas propias.
                WebCeDatosExpediente(iIdExpediente, iIdEntidadPropietario, idIdioma, dsExpediente, sUsuario, False)
            End If

        Catch ex As Excepciones
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
        Finally

            dsExpediente.Tables.Add(dTableMensajesProcesado.Copy)

        End Try

        Return dsExpediente

    End Function

#End Region

#End Region

End Class

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Workflow
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports ZIPForge
Imports System.Web.HttpServerUtility
Imports System.IO

Imports SolteVan.Documentos
Imports SolteVan.ComponentesDeServidor.ServiciosVisado
Imports SolteVan.ComponentesDeServidor.Arquitectos


''' <summary>
'''     Clase que expone los métodos de acceso al repositorio documental y las
'''     acciones que le resultan afines.
''' </summary>
Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region "Metodos privados"

    Public Function BackupUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sEntrega As String) As String
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim sRutaBase As String
        Dim sRutaEntrega As String

        Try
            Dim sCodExpediente As String
            Dim sRutaParcialOrigenEntrega As String
            Dim sCarpetaRepositorioBackupEntrega As String

            ' Truco, vamos a pillar acá la ruta del repositorio para el Backup, hay path's, pero solo en producción.
            ' Entonces, como todos los documentos hay que chequearlos, en la máquina de desarrollo el path estará vacío y aquí no se llegará.
            sCarpetaRepositorioBackupEntrega = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPathBackupUltimaEntrega")
            If sCarpetaRepositorioBackupEntrega.Trim <> "" And sEntrega.Trim <> "" Then
                ' Modificación para el guardado del backup de la última entrega con la subestructura.
                oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
                sCodExpediente = oExpediente.DameExpedienteCodigo(iIdExpediente)
                sRutaEntrega = sCodExpediente & "\" & iIdDocumento.ToString & "\" & sEntrega

                ' Pillamos la ruta del repositorio documental, que es donde están los documentos, y concatenamos la ruta parcial del documento
                ' que pilla ese path del repositorio y el iddocumento (además del prefijo de la estructura).
                If sRutaEntrega.Trim <> "" Then
                    sRutaBase = Me.DameRutaBaseEstructuraDocumental & "\" & sRutaEntrega
                    sRutaParcialOrigenEntrega = sCarpetaRepositorioBackupEntrega & "\" & sRutaEntrega

                    ' Solo realizamos el backup si no existe la carpeta backup. 
                    ' Esto es importante y se usaba para el backup de la presentación pero hay ocasiones en que
                    ' en la presentación (una entrega vale) hay varias entregas (validation errors en el visado telemático, y eso no tiene rollback)
                    ' En ese caso no queremos sobreescribir el backup de la presentación aportada originalmente en la 100
                    ' con las resubsanaciones aportadas sin tal backup.
                    ' En el caso del Backup de la última entrega esto no debería lanzarse nunca si existiera la carpeta, pues de una entrega
                    ' a la siguiente el cliente entre norma general aporta toda la documentación.
                    If Not Directory.Exists(sRutaParcialOrigenEntrega) Then
                        Generic.ServiceComponents.IOUtils.CopyDirectories(sRutaBase, sRutaParcialOrigenEntrega)
                    End If
                End If

            End If
            ' The result is the partial path code\idDocumento\entrega. It is Nothing when the
            ' backup folder is not configured or sEntrega is blank.
            Return sRutaEntrega

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oExpediente = Nothing
        End Try

    End Function

    ''' <summary>
    '''     Rollback de última entrega en la 100 aceptada para esta, por actuaciones de trámite.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del docuemnto</param>
    ''' <param name="sEntrega">Ruta parcial de la entrega</param>
    ''' <param name="bSoloComprobarExiste">Si es verdadero, solo se comprueba que exista la copia de seguridad, sin restaurarla</param>
    ''' <returns>Verdadero o falso si se ha encontrado la entrega</returns>
    Public Function RollBackUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sEntrega As String, Optional ByVal bSoloComprobarExiste As Boolean = False) As Boolean
        Dim sRutaParcialDestino As String
        Dim sRutaCompletaDestino As String
        Dim sRutaCompletaEntregaBackup As String
        Dim bResultRollback As Boolean
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim sCodExpediente As String
        Dim sCarpetaRepositorioBackupEntrega As String

        Try

            sCarpetaRepositorioBackupEntrega = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPathBackupUltimaEntrega")
            If sCarpetaRepositorioBackupEntrega.Trim <> "" And sEntrega.Trim <> "" Then
                ' Modificación para el rollback de la última entrega con la subestructura.
                oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
                sCodExpediente = oExpediente.DameExpedienteCodigo(iIdExpediente)
                sRutaParcialDestino = sCodExpediente & "\" & iIdDocumento.ToString & "\" & sEntrega

                ' Pillamos la ruta del repositorio documental, que es donde están los documentos, y concatenamos la ruta parcial del documento
                ' que pilla ese path del repositorio y el iddocumento (además del prefijo de la estructura).
                If sRutaParcialDestino.Trim <> "" Then
                    sRutaCompletaDestino = Me.DameRutaBaseEstructuraDocumental & "\" & sRutaParcialDestino
                    sRutaCompletaEntregaBackup = Path.Combine(sCarpetaRepositorioBackupEntrega, sRutaParcialDestino)
                    ' True means a backup exists, also in check-only mode; the copy over the
                    ' live folder happens only when bSoloComprobarExiste is False.
                    If Directory.Exists(sRutaCompletaEntregaBackup) Then
                        ' Informamos que no tenemos que lanzar el proceso de structure.
                        bResultRollback = True
                        If Not bSoloComprobarExiste Then
                            Generic.ServiceComponents.IOUtils.CopyDirectories(sRutaCompletaEntregaBackup, sRutaCompletaDestino)
                        End If
                    Else
                        ' Si no hay copia de seguridad, no hay rollback posible.
                    End If
                End If

            End If
            ' False when no backup folder is configured, sEntrega is blank, or no backup
            ' exists for this delivery.
            Return bResultRollback

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oExpediente = Nothing
        End Try
    End Function

    Public Sub CopiarCarpetaParaFirmaTortafen(iIdVisador As Integer, sRutaParcialEntrega As String)
        Dim sRutaCompletaDestino As String
        Dim sRutaCompletaEntregaIn As String
        Dim sRutaCompletaOrigen As String
        Dim sRutaParcial As String
        Dim sCarpetasOrigen() As String
        Dim sCarpeta As String
        Dim bErrorCopia As Boolean
        Try
            Dim sCarpetaRepositorioBackupEntrega As String
            Dim sRutaBase As String

            sCarpetaRepositorioBackupEntrega = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaInFirmaTortafen")
            sRutaBase = Me.DameRutaBaseEstructuraDocumental

            ' Nothing is copied when the signing folder is not configured or the partial path
            ' is blank.
            If sCarpetaRepositorioBackupEntrega <> "" And sRutaParcialEntrega.Trim <> "" Then
                sRutaCompletaOrigen = sRutaBase & "\" & sRutaParcialEntrega
                sRutaCompletaEntregaIn = sCarpetaRepositorioBackupEntrega & "\" & iIdVisador.ToString & "\" & sRutaParcialEntrega
                sCarpetaRepositorioBackupEntrega = sCarpetaRepositorioBackupEntrega & "\" & iIdVisador.ToString

                If Directory.Exists(sRutaCompletaOrigen) Then
                    sCarpetasOrigen = Directory.GetDirectories(sRutaCompletaOrigen)
                    For Each sCarpeta In sCarpetasOrigen
                        ' The test runs on the full path, so any subfolder whose path contains
                        ' "anexos" in any case is skipped.
                        If sCarpeta.ToLower.IndexOf("anexos") = -1 Then
                            ' The repository base is swapped for the signing folder plus the
                            ' visador id. Base\EXP\5\E1\Planos with visador 7 becomes
                            ' In\7\EXP\5\E1\Planos.
                            sRutaParcial = sCarpeta.Replace(sRutaBase, sCarpetaRepositorioBackupEntrega)
                            ' A failed copy of one subfolder does not stop the others.
                            Try
                                Generic.ServiceComponents.IOUtils.CopyDirectories(sCarpeta, sRutaParcial)
                            Catch ex As Exception
                                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
                                bErrorCopia = True
                            End Try
                        End If
                    Next
                    If bErrorCopia Then
                        Throw New Generic.Log.LogSavedException
                    End If
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try

    End Sub

    Public Function DameDocumentosEstadosPesoCache(ByVal oDtFechaEntradainicial As Object, ByVal oDtFechaEntradaFinal As Object, ByVal iIdDelegacionTramite() As Integer, ByVal iEstadosWorkflowIn() As Constantes.EstadosWorkflow, ByVal bExcluirTramitacionFueraGalicia As Boolean, ByVal iIdEntidadVisador As Integer) As DataSet
        Dim dsResult As DataSet
        Dim oDbCmdSelect As IDbCommand
        Try

            dsResult = New DataSet
            ' Esta pequeña corrección, permite pasar fechas en este formato, para que incluya la ''jornada'' del dia 
            ' fin en curso, es decir, rango abierto por abajo.
            ' La fecha inicial se filtrará en la consulta como mayor o igual en rango cerrado por abajo.
            If Not oDtFechaEntradaFinal Is Nothing Then
                ' The end date becomes midnight of the following day, so the whole final day
                ' is included: 15/03 at 14:30 turns into 16/03 00:00. The short-date string is
                ' parsed back with CDate under the same culture.
                oDtFechaEntradaFinal = oDtFechaEntradaFinal.AddDays(1).ToShortDateString
            End If

            If Not oDtFechaEntradainicial Is Nothing Then
                oDtFechaEntradainicial = oDtFechaEntradainicial.ToShortDateString
            End If

            ' Constraints are off so the query can fill rows the table's constraints would
            ' reject.
            dsResult.EnforceConstraints = False
            ' CDate of Nothing yields Date's default value, so an omitted date reaches the
            ' query builder as that minimum date.
            oDbCmdSelect = Consultas.dbCmdSelectDocumentosEstadosPesoCache(CDate(oDtFechaEntradainicial), CDate(oDtFechaEntradaFinal), iIdDelegacionTramite, iEstadosWorkflowIn, iIdEntidadVisador)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oDbCmdSelect, dsResult, "Documentos")
            Dim dtDocumentos As DataTable = dsResult.Tables("Documentos")
            ' Titles are formatted before filtering, so removed rows are formatted too.
            FormateaTituloDocumentoSegunTipoTramite(dtDocumentos)

            ' When TORNERA is set, the list is returned with no filtering and no CFO
            ' columns.
            If Not Constantes.TORNERA Then
                ' Sólo quitamos los proyectos de colegiados bloqueados sin colegiar en tesorería
                If iEstadosWorkflowIn.Length > 0 Then
                    ' Only the first requested state is checked. A list starting with
                    ' AprobadoTecnico keeps blocked members' documents, whatever states
                    ' follow.
                    If iEstadosWorkflowIn(0) <> Constantes.EstadosWorkflow.AprobadoTecnico Then
                        ' solo quitamos los documentos de colegiados bloqueados si estamos en el circuito normal del tramitador
                        ' y no si estamos en el estado aprobado tecnico (presentacion telematica)
                        ExtraerDocumentosDeColegiadosBloqueadosEnTesoreria(dsResult)
                    End If
                End If

                ' Extraemos los trabajos no mostrables
                ExtraerTrabajosNoMostrables(dsResult)
                ' Siempre que la llamada a la función provenga de la lista de tramitación excluimos los fuera de Galicia.
                ' Cazamos el valor de iExcluirTramitacionFueraGalicia de la propia lista de condiciones del visado.
                If bExcluirTramitacionFueraGalicia Then
                    ExtraerDocumentosFueraGalicia(dsResult)
                End If
                ' Extraemos la info de la cola de visado cfo
                IntroducirInfoCfoColaVisado(dsResult, iIdEntidadVisador)

                ' FILTROS PARA EL VISOR DEL SUPERVISOR:
                ' Si viene vacío, significa que las peticiones vienen de la lista de tramitación por estados, con lo que ocultamos todos los proyectos admitidos a trámite (ya que no deberían poder coger el CGE ni finalizar la entrada).
                If iIdEntidadVisador = 0 Then ' Resignificamos este parámetro.
                    For Each drRow As DataRow In dsResult.Tables("Documentos").Rows
                        ' Delete only marks the row, so the For Each can go on; the
                        ' AcceptChanges below removes the marked rows.
                        If drRow("id_entidad_visador") Is DBNull.Value Then drRow.Delete()
                    Next
                    dsResult.Tables("Documentos").AcceptChanges()
                End If
            End If

            dsResult.AcceptChanges()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        Return dsResult
    End Function

    Private Sub IntroducirInfoCfoColaVisado(ByRef dSetResult As DataSet, ByVal iIdEntidadVisador As Integer)
        Try
            ' These two columns come back read-only from the query, so the flag is lifted
            ' before values are written into them.
            dSetResult.Tables(0).Columns("CFO_Rev").ReadOnly = False
            dSetResult.Tables(0).Columns("Dilix_Infor").ReadOnly = False
            'Recuperamos los ids de los documentos CFO
            Dim sCriterio As String
            ' Only documents whose title type is one of these ids are looked up in the CFO
            ' tables.
            sCriterio = "Id_Tipo_Documento_Titulo IN (" & 91 & "," & 96 & "," & 97 & "," & 95 & "," & 213 & "," & 215 & "," & 214 & ")"
            Dim drDocumentosCFO() As DataRow = dSetResult.Tables(0).Select(sCriterio)
            sCriterio = "("
            Dim blnPrimerRegistro As Boolean = True
            For Each drDoc As DataRow In drDocumentosCFO
                If Not blnPrimerRegistro Then sCriterio &= " OR " Else blnPrimerRegistro = False

                ' Two CFO rows (10,3) and (12,1) give "((Id_Expediente = 10 AND Id_Documento =
                ' 3) OR (Id_Expediente = 12 AND Id_Documento = 1))". The same criterion feeds
                ' both CFO queries.
                sCriterio &= "(" & "Id_Expediente" & " = " & drDoc.Item("Id_Expediente") & " AND " & "Id_Documento" & " = " & drDoc.Item("Id_Documento") & ")"
            Next
            sCriterio &= ")"
            'Compruebo si el resultado de los documentos CFO
            Dim dSetResultCfo As New DataSet
            Dim oDbCmdSelect As IDbCommand
            Dim drTramite() As DataRow
            Dim drDiligencias() As DataRow
            oDbCmdSelect = Consultas.dbCmdSelectCFOTramite(sCriterio)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oDbCmdSelect, dSetResultCfo, "CFO_Tramite")
            oDbCmdSelect = Consultas.dbCmdSelectCFODiligencia(sCriterio)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oDbCmdSelect, dSetResultCfo, "CFO_Diligencias")
            For Each dRowDoc As DataRow In dSetResult.Tables(0).Rows
                sCriterio = "Id_Expediente = " & dRowDoc.Item("Id_Expediente") & " AND " & "Id_Documento = " & dRowDoc.Item("Id_Documento")
                drTramite = dSetResultCfo.Tables("CFO_Tramite").Select(sCriterio)
                drDiligencias = dSetResultCfo.Tables("CFO_Diligencias").Select(sCriterio)
                'Añadimos la columna CFO_Rev con su valor.
                If Not drTramite Is Nothing Then
                    If drTramite.Length > 0 Then
                        'El OK_TORTAFEN es un flag que indica que el cfo ya ha sido revisado en el CIG. Se pone a 1 en el trámite CFO.
                        If Not drTramite(0).Item("OK_Tortafen") Is DBNull.Value AndAlso CInt(drTramite(0).Item("OK_Tortafen")) = 1 Then
                            dRowDoc.Item("CFO_Rev") = "Sí"
                        Else
                            dRowDoc.Item("CFO_Rev") = "No"
                        End If
                    End If
                End If
                'Añadimos la columna Dilix_Infor con su valor
                If Not drDiligencias Is Nothing Then
                    If drDiligencias.Length > 0 Then
                        ' Only the first diligence row is used. Statuses other than the three
                        ' below leave Dilix_Infor as the query returned it.
                        Select Case CInt(drDiligencias(0).Item("Id_Estatus_Diligencia"))
                            Case ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Emitida
                                dRowDoc.Item("Dilix_Infor") = "Emi."
                            Case ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Solicitada
                                dRowDoc.Item("Dilix_Infor") = "Sol."
                            Case ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Denegada
                                dRowDoc.Item("Dilix_Infor") = "Den."
                        End Select
                    End If
                End If
            Next
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub ExtraerDocumentosDeColegiadosBloqueadosEnTesoreria(ByRef dSetResult As DataSet)
        Dim oNavision As New GestionEconomica.Navision
        Dim dtColegiadosBloqueados As DataTable
        Dim dtEntidadesBloqueadas As DataTable
        Dim drRow As DataRow
        Dim strIdNumColegiado, strIdEntidad, strOIds As String
        Dim dsDocumentosColeBloqueados As New DataSet
        Try
            Try
                If dSetResult.Tables("Documentos").Rows.Count > 0 Then
                    ' Quitar bloqueos departamento tesoreria
                    dtColegiadosBloqueados = oNavision.dTableGetColegiadosVisadoBloqueadoTesoreria
                    For Each drRow In dtColegiadosBloqueados.Rows
                        strIdNumColegiado &= drRow.Item("NumColegiado") & ","
                    Next
                    If strIdNumColegiado <> "" Then
                        ' Strips the trailing comma, so "123,456," becomes "123,456".
                        strIdNumColegiado = strIdNumColegiado.Substring(0, strIdNumColegiado.Length - 1)
                    End If

                    dtEntidadesBloqueadas = oNavision.dTableGetEntidadesVisadoBloqueadoTesoreria
                    For Each drRow In dtEntidadesBloqueadas.Rows
                        ' An entity counts as blocked only when its numcolegiado is 0.
                        ' Entities tied to a member number are covered by the member list
                        ' above.
                        If drRow.Item("numcolegiado") = 0 Then
                            strIdEntidad &= drRow.Item("Id Entidad") & ","
                        End If
                    Next
                    If strIdEntidad <> "" Then
                        strIdEntidad = strIdEntidad.Substring(0, strIdEntidad.Length - 1)
                    End If

                    ' Obtenemos los idworkflow de la consulta mostrada, para pasárselos luego a la función de consulta que comprueba cuáles corresponden
                    ' a proyectos de colegiados bloqueados
                    For Each drRow In dSetResult.Tables("Documentos").Rows
                        strOIds &= drRow.Item("Id_objeto_unico_workflow") & ","
                    Next
                    If strOIds <> "" Then
                        strOIds = strOIds.Substring(0, strOIds.Length - 1)
                    End If

                    ' Both an id list and a workflow id list are needed; an empty list skips
                    ' this pass.
                    If strIdNumColegiado <> "" And strOIds <> "" Then
                        ' Obtenemos los documentos de colegiados bloqueados presentes en la consulta, según su Id Workflow
                        Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDocumentosDeIdWorkflowConColegiados(strOIds, strIdNumColegiado), dsDocumentosColeBloqueados, "DocumentosDeColsBloqueados")
                        For Each drRow In dSetResult.Tables("Documentos").Rows
                            ' Rows whose title type id is 44 are kept even when they belong to
                            ' a blocked member.
                            If dsDocumentosColeBloqueados.Tables("DocumentosDeColsBloqueados").Select("Id_Objeto_Unico_workflow = " & drRow.Item("id_objeto_unico_Workflow")).GetLength(0) > 0 And drRow.Item("id_tipo_documento_titulo") <> 44 Then
                                drRow.Delete()
                            End If
                        Next
                        ' Committing here drops the deleted rows, so the entity pass below
                        ' never reads a Deleted row; reading fields of a Deleted row throws.
                        dSetResult.Tables("Documentos").AcceptChanges()
                    End If

                    If strIdEntidad <> "" And strOIds <> "" Then
                        ' Obtenemos los documentos de entidades bloqueadas presentes en la consulta, según su Id Workflow
                        Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDocumentosDeIdWorkflowConProfesionales(strOIds, strIdEntidad), dsDocumentosColeBloqueados, "DocumentosDeEntidadesBloqueados")
                        For Each drRow In dSetResult.Tables("Documentos").Rows
                            If dsDocumentosColeBloqueados.Tables("DocumentosDeEntidadesBloqueados").Select("Id_Objeto_Unico_workflow = " & drRow.Item("id_objeto_unico_Workflow")).GetLength(0) > 0 And drRow.Item("id_tipo_documento_titulo") <> 44 Then
                                drRow.Delete()
                            End If
                        Next
                        dSetResult.Tables("Documentos").AcceptChanges()
                    End If
                End If
            Finally
                dtColegiadosBloqueados = Nothing
                dsDocumentosColeBloqueados = Nothing
                oNavision = Nothing
            End Try
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    Private Sub ExtraerTrabajosNoMostrables(ByRef dSetResult As DataSet)
        Try
            For Each drRow As DataRow In dSetResult.Tables("Documentos").Rows
                ' Select skips rows already marked Deleted, so once one duplicate with
                ' emplazamiento "-" is deleted the next has a lower count. Of two "-" rows
                ' sharing a workflow id, only the first is removed and one row always
                ' survives.
                If dSetResult.Tables("Documentos").Select("id_objeto_unico_workflow=" & drRow("id_objeto_unico_workflow")).Length > 1 Then
                    If drRow("emplazamiento") = "-" Then
                        drRow.Delete()
                    End If
                End If
            Next
            dSetResult.Tables("Documentos").AcceptChanges()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    Private Sub ExtraerDocumentosCFOSinDiligenciar(ByVal dSetResult As DataSet)
        Try
            Dim dbCmd As IDbCommand
            Dim dRow As DataRow
            Dim dsEstadosIniciales As New DataSet

            For Each dRow In dSetResult.Tables(0).Rows
                ' Rows of title type 7 go when they have no diligence record or the first one
                ' is Solicitada. This runs one query per such row.
                If dRow("Id_Tipo_Documento_Titulo") = 7 Then
                    dsEstadosIniciales = New DataSet
                    dbCmd = Consultas.dbCmdSelectCFODiligencia(CInt(dRow("id_Expediente")), CInt(dRow("id_documento")), False)
                    Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsEstadosIniciales, "DocumentosCFO")
                    If dsEstadosIniciales.Tables("DocumentosCFO").Rows.Count = 0 OrElse dsEstadosIniciales.Tables("DocumentosCFO").Rows(0).Item("Id_Estatus_Diligencia") = SolteVan.ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Solicitada Then
                        dRow.Delete()
                    End If
                End If
            Next
            dSetResult.AcceptChanges()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub ExtraerDocumentosFueraGalicia(ByVal dSetResult As DataSet)
        Try
            Dim dbCmd As IDbCommand
            Dim dRow As DataRow
            Dim dsEstadosIniciales As DataSet
            dsEstadosIniciales = New DataSet

            For Each dRow In dSetResult.Tables(0).Rows
                'Si el domicilio obra no es gallego y el trámite no es duplicado. Ver Secretaria.
                If (Not (dRow("id_domicilio").ToString.StartsWith(CInt(Constantes.DelegacionGalicia.Pontevedra)) Or
                            dRow("id_domicilio").ToString.StartsWith(CInt(Constantes.DelegacionGalicia.Coruña)) Or
                            dRow("id_domicilio").ToString.StartsWith(CInt(Constantes.DelegacionGalicia.Lugo)) Or
                            dRow("id_domicilio").ToString.StartsWith(CInt(Constantes.DelegacionGalicia.Ourense))) And
                        dRow("id_visado_tramite") = SolteVan.ComponentesDeServidor.Constantes.tiposTramite.Normal) Then
                    dRow.Delete()
                End If
            Next
            dSetResult.AcceptChanges()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' This overload takes a single delegation and returns the raw query result: no title
    ''' formatting, no filters and no CFO columns.
    ''' </summary>
    Public Function DameDocumentosEstadosPesoCache(ByVal oDtFechaEntradainicial As Object, ByVal oDtFechaEntradaFinal As Object, ByVal iIdDelegacionTramite As Integer, ByVal iEstadosWorkflowIn() As Constantes.EstadosWorkflow, ByVal bPendientesEnvio As Boolean, ByVal iIdEntidadVisador As Integer) As DataSet
        Dim dsResult As DataSet
        Dim oDbCmdSelect As IDbCommand
        Try
            dsResult = New DataSet
            ' Esta pequeña corrección, permite pasar fechas en este formato, para que incluya la ''jornada'' del dia 
            ' fin en curso, es decir, rango abierto por abajo.
            ' La fecha inicial se filtrará en la consulta como mayor o igual en rango cerrado por abajo.
            If Not oDtFechaEntradaFinal Is Nothing Then
                oDtFechaEntradaFinal = oDtFechaEntradaFinal.AddDays(1).ToShortDateString
            End If

            If Not oDtFechaEntradainicial Is Nothing Then
                oDtFechaEntradainicial = oDtFechaEntradainicial.ToShortDateString
            End If

            oDbCmdSelect = Consultas.dbCmdSelectDocumentosEstadosPesoCache(CDate(oDtFechaEntradainicial), CDate(oDtFechaEntradaFinal), iIdDelegacionTramite, iEstadosWorkflowIn, bPendientesEnvio, iIdEntidadVisador)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oDbCmdSelect, dsResult, "Documentos")

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        Return dsResult
    End Function

    ''' <summary>
    ''' Filters only by start date; titles are formatted, but none of the removal filters or CFO
    ''' columns apply.
    ''' </summary>
    Public Function DameDocumentosEstadosPesoCacheParaExplorador(ByVal oDtFechaEntradainicial As Object, ByVal iIdDelegacionTramite() As Integer, ByVal iEstadosWorkflowIn() As Constantes.EstadosWorkflow, ByVal iIdEntidadVisador As Integer) As DataSet
        Dim dsResult As DataSet
        Dim oDbCmdSelect As IDbCommand
        Try
            dsResult = New DataSet
            If Not oDtFechaEntradainicial Is Nothing Then
                oDtFechaEntradainicial = oDtFechaEntradainicial.ToShortDateString
            End If

            oDbCmdSelect = Consultas.dbCmdSelectDocumentosEstadosPesoCacheParaExplorador(CDate(oDtFechaEntradainicial), iIdDelegacionTramite, iEstadosWorkflowIn, iIdEntidadVisador)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oDbCmdSelect, dsResult, "Documentos")
            Dim dtDocumentos As DataTable = dsResult.Tables("Documentos")
            FormateaTituloDocumentoSegunTipoTramite(dtDocumentos)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        Return dsResult
    End Function
#End Region

End Class

' Part of Documento: checks whether operations on an expedient or one of its works may go ahead,
' and builds the HTML summaries shown by the wizard that modifies an expedient's works. The check
' methods share one message table and one ByRef blocking flag, bHayIncidenciasQueImpidenOperacion.
' In the public entry points, each later check runs only while earlier checks have left that flag
' False, and a copy of the table is returned inside a new DataSet. The message builders
' concatenate localized texts and lookups from type tables, keyed by id and language, into HTML
' fragments. Each method logs an unexpected exception once and rethrows it as
' Generic.Log.LogSavedException; a LogSavedException that is already logged propagates unchanged.
Imports System.Data.OleDb
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Serialization.Formatters
Imports System.Web
Imports Generic
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Constantes

Imports SolteVan.ComponentesDeServidor.Arquitectos.API


Imports SolteVan.ComponentesDeServidor.RegistroDocumental.TablasTrabajo
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable


#Region "Gestion del banco lista de plantillas"
    ''' <summary>
    ''' Returns one more than the highest id_documento below 200 in the expedient. For example,
    ''' existing ids 3, 7 and 250 give 8, because 250 is filtered out. iSiguienteIdDocumento starts
    ''' at 0, so whenever MAX+1 is positive it takes that value. The value is returned as Object
    ''' even though it holds an Integer.
    ''' </summary>
    Private Function WebCeGetIdDocumentoNuevo(ByVal iIdExpediente As Integer, _
          ByVal iIdTipoDocumentoTitulo As Integer) As Object

        Dim iSiguienteIdDocumento As Integer
        Try

            Dim cmd As IDbCommand
            Dim DSDocumentos As New DataSet
            cmd = dbCmdSelectTipoDocumentosTitulos(iIdTipoDocumentoTitulo)
            Database("DBCentral").GetDataSetFromQuery(cmd, DSDocumentos, "Tipo_Documento")

            Dim sSelect As String
            ' The id_documento < 200 condition restricts the maximum to the low id range, so ids
            ' of 200 and above never raise the result.
            sSelect = "Select MAX(id_documento) From documentos Where id_expediente = " & iIdExpediente & " And id_documento < " & 200

            cmd = Database("DBCentral").NewCommand(sSelect)

            ' GetScalarFromQuery runs the same command twice, once for the comparison and once for
            ' the assignment. Both calls read the same MAX value.
            If iSiguienteIdDocumento < Database("DBCentral").GetScalarFromQuery(cmd) + 1 Then
                iSiguienteIdDocumento = Database("DBCentral").GetScalarFromQuery(cmd) + 1

            End If
            Return iSiguienteIdDocumento
        Catch ex As Generic.Log.LogSavedException
            ' An exception that is already logged is passed up as it is, so it is not logged a
            ' second time.
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            ' The caller receives a fresh LogSavedException. The original message and exception
            ' survive only in the log file written on the line above.
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

#End Region


#Region "Asistente modificar trabajo"
    ''' <summary>
    ''' Reports whether any document of the expedient has presentado = 1. It returns True at the
    ''' first such row, and False when there are no rows or when every value is 0 or null.
    ''' </summary>
    Friend Function WebCeComprobarHayTrabajosPresentadosEnExpediente(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer) As Boolean

        Dim DSTrabajos As New DataSet
        Dim oDRTrabajo As DataRow
        Dim cmdSelectD As IDbCommand

        Try
            cmdSelectD = Consultas.dbCmdSelectDocumentos(iIdExpediente)
            Database("DBCentral").GetDataSetFromQuery(cmdSelectD, DSTrabajos, "Trabajos")

            cmdSelectD.Transaction = dbtrans
            For Each oDRTrabajo In DSTrabajos.Tables("Trabajos").Rows
                ' AndAlso short-circuits, so the comparison with 1 is never evaluated on a DBNull
                ' value, and rows with a null presentado are skipped.
                If (oDRTrabajo("presentado") IsNot System.DBNull.Value) AndAlso oDRTrabajo("presentado") = 1 Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Builds the wizard's confirmation HTML. When a new thematic group is given (value above
    ''' zero), a synthetic row for the new encargo is placed ahead of the expedient's existing
    ''' documents. Otherwise the existing encargo description and the documents are used unchanged.
    ''' The table summary from WebCeConstruirMensajeConfirmacion is then followed by the group
    ''' warning from WebCeConstruirMensajeAdvertenciasGrupo.
    ''' </summary>
    Private Function WebCeMensajeConfirmacionAsistenteNuevosTrabajos(ByVal iIdNuevoGrupoTematico As tiposGrupostematicos, _
            ByVal iIdNuevoTipoAutorizacionMunicipal As Byte, ByVal sTipoEncargoExistente As String, _
            ByVal dTableDocumentos As DataTable, ByVal idioma As Byte) As String

        Dim sDescripcionEncargo As String

        Dim sMensaje As String
        Dim sMensajeAdvertencias As String
        Dim sDataRowFases As String
        Dim sDataRowTrabajo As String
        Dim dTableDocumentosAProcesar As DataTable
        Dim CE As New Expediente

        Dim oDataRowDocumentoAnadidos As DataRow
        Dim oDataRowHistorial As DataRow

        Dim sDescripcionEncargoAux As String
        Dim oDataRowExpediente As DataRow

        Dim bEsUnaEncomendaViable As Boolean = True

        Dim DSDocumentos As DataSet
        Dim sTipoTramite As String
        Dim iIdTrabajo As Byte
        Dim oRsExpediente As DataSet
        Dim iIdExpediente As Integer
        Dim dCoeficeinte As Double
        Dim bExisteTrabajoRegistro As Boolean
        Dim dblIdDocumento As Double
        Dim iIdEncomenda As Integer
        Dim drFases As DataRow
        Dim iTodasFirmadas As Integer
        Try
            'Buscamos la descripción del encargo
            If iIdNuevoGrupoTematico > 0 Then
                ' The description comes from Expediente and depends on the group, the municipal
                ' authorization type and the language.
                sDescripcionEncargo = CE.GetDescripcionTipoEncomenda(iIdNuevoGrupoTematico, iIdNuevoTipoAutorizacionMunicipal, idioma)

                'Buscamos la fase de la encomenda actual
                dTableDocumentosAProcesar = dTableDocumentos.Clone

                ' The phase for the new encargo is derived only from the thematic group.
                Dim iIdFase As Byte = AsignarFaseAEncomendaSegunGrupoTematico(iIdNuevoGrupoTematico)
                ' Rows.Add assigns its values by position, so dTableDocumentos must have at least
                ' eight columns in the order these values expect. Clone copied only the schema, so
                ' this row is the first and only row before the existing rows are appended. The
                ' new encargo is therefore listed first in the summary.
                dTableDocumentosAProcesar.Rows.Add(219, iIdFase, tiposTramite.PresentadoSinProyecto, 1, 0, 0, 0, 0)

                'Incluimos los documentos que habia en el expediente que no son obligatorios
                Generic.ServiceComponents.Utilities.AppendRowsToDataTable(dTableDocumentosAProcesar, dTableDocumentos)

            Else
                sDescripcionEncargo = sTipoEncargoExistente
                ' Copy keeps both schema and rows, so in both branches the message builder
                ' receives a table separate from the caller's.
                dTableDocumentosAProcesar = dTableDocumentos.Copy
            End If

            ' Se construye el mensaje de confirmación resumiendo los cambios propuestos.
            sMensaje = WebCeConstruirMensajeConfirmacion(sDescripcionEncargo, dTableDocumentosAProcesar, idioma)

            ' Con el resumen se envía también un mensaje de advertencia sobre posibles problemas que se pueden producir.
            sMensajeAdvertencias = WebCeConstruirMensajeAdvertenciasGrupo(iIdNuevoGrupoTematico, idioma)

            ' The group warning is appended after the closing </div> of the summary, so it lies
            ' outside the styled block.
            sMensaje = sMensaje & sMensajeAdvertencias

            Return sMensaje

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Releases the reference to the Expediente instance on both the success path and the
            ' exception path.
            CE = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Construye un mensaje de salida con los trabajos que se van a crear
    ''' </summary>
    Private Function WebCeConstruirMensajeConfirmacion(ByVal sDescripcionEncomenda As String, _
            ByVal dTableDocumentos As DataTable, ByVal iidioma As Byte) As String

        Dim oDataRowDocumento As DataRow
        Dim sMensaje As String = ""
        Dim sDataRowFases As String = ""
        Dim sDataRowTrabajo As String = ""
        Dim ETablasTipos As New TablasTipos
        Dim dblIdDocumento As Double
        Dim sTipoTramite As String = ""

        Try

            ' The opening paragraph combines a localized lead-in text with the encargo description
            ' and a trailing colon. The table that follows is nested inside a <ul>.
            sMensaje = sMensaje & "<div style='font-family: sans-serif; font-size:9pt;'><p> " & Generic.Resources.ResourcesPool.GetStringServidor("TextMensajeAsistenteModificarEncargoTrabajosQueSeCrearan", iidioma) & " " & sDescripcionEncomenda & ":</p>"
            sMensaje = sMensaje & "<ul>"

            sMensaje = sMensaje & "<table style='border:1px solid gray; border-collapse: collapse;'>"

            sMensaje = sMensaje & "<tr style='background-color:#eee'>"
            ' The first header cell is left blank. Its column holds the phase name of each row.
            sMensaje = sMensaje & "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'></td>"
            sMensaje = sMensaje & "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'>" & Generic.Resources.ResourcesPool.GetStringServidor("TextTrabajo", iidioma) & "</td>"
            sMensaje = sMensaje & "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'>" & Generic.Resources.ResourcesPool.GetStringServidor("TextTipoTramite", iidioma) & "</td>"
            sMensaje = sMensaje & "</tr>"

            ' Each data row gets three cells: the phase name, the work title, and a procedure
            ' label assembled below.
            For Each oDataRowDocumento In dTableDocumentos.Rows

                sMensaje = sMensaje & "<tr>"

                sMensaje = sMensaje & "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'>" & _
                                    ETablasTipos.DameValorEnTablaDeTipos("Tipos_Wizard_Fases_idiomas", "Nombre", "id_tipo_fase=" & oDataRowDocumento("id_tipo_fase") & " and id_idioma= " & iidioma.ToString) & "</td>"

                sMensaje = sMensaje & "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'>" & _
                                    ETablasTipos.DameValorEnTablaDeTipos("Tipos_Documentos_titulos_Idiomas", "Nombre", "id_tipo_documento_titulo=" & oDataRowDocumento("id_tipo_trabajo") & " and id_idioma= " & iidioma.ToString) & "</td>"


                ' The label is reset on every row so that suffixes from one row do not carry over
                ' to the next.
                sTipoTramite = ""
                ' Only PresentadoSinProyecto (localized "Registro" text) and Visado (the fixed
                ' literal "Visado", whatever the language) get a base label. Any other procedure
                ' type leaves the base empty, so the label then starts with " - ".
                If oDataRowDocumento("Id_tipo_Tramite") = tiposTramite.PresentadoSinProyecto Then
                    sTipoTramite = Generic.Resources.ResourcesPool.GetStringServidor("TextRegistro", iidioma)  '"Registro"
                End If
                If oDataRowDocumento("id_tipo_Tramite") = tiposTramite.Visado Then
                    sTipoTramite = "Visado"
                End If

                ' The flags are compared with the string "1", and each set flag appends " - " plus
                ' its localized text. A row can therefore carry several suffixes; for example, a
                ' new, substantially modified Visado row reads "Visado - <nuevo> - <sustancial>".
                If oDataRowDocumento("Es_Trabajo_Nuevo") IsNot System.DBNull.Value AndAlso oDataRowDocumento("Es_Trabajo_Nuevo") = "1" Then
                    sTipoTramite = sTipoTramite & " - " & Generic.Resources.ResourcesPool.GetStringServidor("TextNuevo_Documento", iidioma)
                End If

                If oDataRowDocumento("Es_Trabajo_Modificado_Correcion_Basica") IsNot System.DBNull.Value AndAlso oDataRowDocumento("Es_Trabajo_Modificado_Correcion_Basica") = "1" Then
                    sTipoTramite = sTipoTramite & " - " & Generic.Resources.ResourcesPool.GetStringServidor("TextCorreccion_basica", iidioma)
                End If

                If oDataRowDocumento("Es_Trabajo_Modificado_sustancial") IsNot System.DBNull.Value AndAlso oDataRowDocumento("Es_Trabajo_Modificado_sustancial") = "1" Then
                    sTipoTramite = sTipoTramite & " - " & Generic.Resources.ResourcesPool.GetStringServidor("TextCorreccion_sustancial", iidioma)
                End If

                ' This column is optional, so Columns.Contains guards the lookup. The three flag
                ' columns above are read without a guard, so they must exist in the table or the
                ' indexer throws.
                If dTableDocumentos.Columns.Contains("Es_Trabajo_Modificado_requerido_administracion") AndAlso oDataRowDocumento("Es_Trabajo_Modificado_requerido_administracion") IsNot System.DBNull.Value AndAlso oDataRowDocumento("Es_Trabajo_Modificado_requerido_administracion") = "1" Then
                    sTipoTramite = sTipoTramite & " - " & Generic.Resources.ResourcesPool.GetStringServidor("TextRequeridoAyuntamiento", iidioma)
                End If

                sMensaje = sMensaje & "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'>" & sTipoTramite & "</td>"


                sMensaje = sMensaje & "</tr>"
            Next

            ' Closes the table, the list and the outer div, in the reverse of the order they were
            ' opened.
            sMensaje = sMensaje & "</table>     </ul></div>"

            Return sMensaje


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Returns "&lt;br&gt;", then the thematic group's Advertencia text in the given language, then
    ''' "&lt;/td&gt;". It returns an empty string when the group is zero or less, or when no warning
    ''' text is found.
    ''' </summary>
    Private Function WebCeConstruirMensajeAdvertenciasGrupo(ByVal iIdGrupoTematico As tiposGrupostematicos, ByVal idioma As Byte) As String


        Dim sReturn As String = ""
        Dim sMensajeAdvertencia As String = ""
        Dim sMensajeError As String = ""
        Dim sMensajeAdvertenciaGrupo As String = ""
        Dim ETablasTipos As New TablasTipos


        Try


            If iIdGrupoTematico > 0 Then

                sMensajeAdvertenciaGrupo = ETablasTipos.DameValorEnTablaDeTipos("tipos_Wizard_Grupos_Tematicos_idiomas", "Advertencia", "id_tipo_grupo_tematico=" & iIdGrupoTematico & " and id_idioma= " & idioma.ToString)
            End If

            ' For a group of zero or less no lookup is made, so the text stays empty and nothing
            ' is returned.
            If sMensajeAdvertenciaGrupo <> "" Then
                sReturn = sReturn & "<br>" & sMensajeAdvertenciaGrupo & "</td>"
            End If

            Return sReturn

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Shared, so it can be called without a Documento instance. For each document row it looks up
    ''' the non-null Advertencia of the row's work type in the given language and collects each
    ''' non-empty text as an &lt;li&gt;. For example, one row with warning X gives "&lt;br&gt; Nota:
    ''' &lt;br&gt;&lt;li&gt;X&lt;/li&gt;". With no warnings found, the result is an empty string.
    ''' </summary>
    Public Shared Function WEbCeConstruirMensajeAdvertenciasTrabajo(ByVal sTramite As String, ByVal dTableDocumentos As DataTable, ByVal idioma As Byte) As String

        Dim oDataRowDocumento As DataRow
        Dim sMensaje As String = ""
        Dim sDataRowFases As String = ""
        Dim sDataRowTrabajo As String = ""
        Dim sMensajeRecomendacionDefinicionTrabajo As String = ""
        Dim sMensajeAdvertenciaTrabajo As String = ""
        Dim ETablasTipos As New TablasTipos
        Dim fila() As DataRow
        Dim sMensajeAdvertencia As String = ""


        Try
            For Each oDataRowDocumento In dTableDocumentos.Rows
                'Aqui se mira si el tipo de documento tiene advertencia para el doc que esta dando de alta.

                sMensajeAdvertencia = ETablasTipos.DameValorEnTablaDeTipos("Tipos_documentos_titulos_idiomas", "Advertencia", "id_idioma=" & idioma.ToString & " and id_tipo_documento_titulo = " & oDataRowDocumento("id_tipo_trabajo") & " And Not advertencia Is null")

                If sMensajeAdvertencia <> "" Then
                    sMensajeAdvertenciaTrabajo = sMensajeAdvertenciaTrabajo & "<li>" & sMensajeAdvertencia & "</li>"
                End If
            Next

            ' The "Nota" prefix and the leading <br> are added only once, and only when at least
            ' one warning was collected.
            If sMensajeAdvertenciaTrabajo <> "" Then
                sMensajeAdvertenciaTrabajo = " Nota: <br>" & sMensajeAdvertenciaTrabajo

                sMensaje = sMensaje & "<br>" & sMensajeAdvertenciaTrabajo
            End If

            Return sMensaje

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Runs the general expedient checks first. When they raise no blocking incidence, it adds
    ''' checks for the operation named in sComprobacion, which is matched case-insensitively. Names
    ''' that match no case, and editarsolodatosestudio, get only the general checks.
    ''' </summary>
    Public Function WebCeGetComprobacionesExpediente(ByVal iIdExpediente As Integer, ByVal sComprobacion As String, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer) As DataSet

        Dim DSMensajesProcesado As New DataSet
        Dim dTableMensajesProcesado As New DataTable
        Dim bHayIncidenciasQueImpidenOperacion As Boolean

        Dim CE As New Expediente
        Dim bGeneraIncidencia As Boolean
        Try
            ' Resources are loaded in the system language. The messages themselves are fetched in
            ' iIdioma.
            Utilidades.CargarRecursosEnIdioma(Constantes.Idiomas.Sistema)

            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            CE.WebCeComprobacionesSelectExpedienteParaConsulta(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente)

            If Not bHayIncidenciasQueImpidenOperacion Then
                Select Case sComprobacion.ToLower
                    Case "editar"
                        ' For editar, a positive id of the last visado document adds a
                        ' non-blocking observation; it does not stop the operation.
                        If DameUltimoDocumentoVisadoDeExpediente(iIdExpediente) > 0 Then
                            Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Observación, Generic.Resources.ResourcesPool.GetStringServidor("TextExpedientesExisteTrabajoTramitado", iIdioma))
                        End If
                    Case "eliminar"
                        ' For eliminar, a presented work in the expedient also adds only an
                        ' observation. No transaction is passed.
                        If WebCeComprobarHayTrabajosPresentadosEnExpediente(Nothing, iIdExpediente) Then
                            Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Observación, Generic.Resources.ResourcesPool.GetStringServidor("TextExpedientesExisteTrabajoEntregado", iIdioma))
                        End If
                    Case "editarsolodatosestudio"
                    Case "creartrabajo"
                        ' For creartrabajo, the table produced by the general checks is replaced
                        ' by the one WebCeGetInfoCrearTrabajo returns. The result then holds
                        ' whatever that call returns.
                        dTableMensajesProcesado = CE.WebCeGetInfoCrearTrabajo(iIdExpediente, iIdEntidadPropietario, iIdioma, False, "sa")
                End Select
            End If
        Catch ex As Generic.Log.LogSavedException
            ' The error is written into the message table before rethrowing. However, a DataSet is
            ' returned only when no exception escapes.
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' A DataTable can belong to only one DataSet, and adding one that already belongs to
            ' another throws. Adding a Copy avoids that and gives the result its own table.
            DSMensajesProcesado.Tables.Add(dTableMensajesProcesado.Copy)
            CE = Nothing
        End Try

        Return DSMensajesProcesado


    End Function


    ''' <summary>
    ''' Runs the general checks for the work first. Each operation then runs its own chain, in which
    ''' a check runs only if the previous ones left the blocking flag False. Every step passes False
    ''' for ignoring observations, except the close-work checks of entregarconexito.
    ''' </summary>
    Public Function WebCeGetComprobacionesTrabajo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Byte, ByVal sComprobacion As String, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String) As DataSet

        Dim DSMensajesProcesado As New DataSet
        Dim dTableMensajesProcesado As New DataTable
        Dim bHayIncidenciasQueImpidenOperacion As Boolean

        Dim bGeneraIncidencia As Boolean
        Try
            Utilidades.CargarRecursosEnIdioma(Constantes.Idiomas.Sistema)

            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            WebCeComprobacionesSelectTrabajo(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            If Not bHayIncidenciasQueImpidenOperacion Then
                Select Case sComprobacion.ToLower
                    Case "editar"
                        ' Both editar and entregar require that the work is neither tramitado nor
                        ' en tramitación, checked in that order.
                        WebCeComprobacionesTrabajoTramitado(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

                        'Se comprueba que no está aceptado.
                        If Not bHayIncidenciasQueImpidenOperacion Then
                            WebCeComprobacionesTrabajoEnTramitacion(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
                        End If


                    ' Only the general checks apply to editarsolodatosestudio.
                    Case "editarsolodatosestudio"

                    Case "eliminar"
                        WebCeComprobacionesTrabajoTramitado(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
                        If Not bHayIncidenciasQueImpidenOperacion Then
                            ' For eliminar, the second check is at expedient level: it looks for
                            ' presented works in the expedient, not only in this work.
                            WebCeComprobacionesTrabajoPresentadoEnExpediente(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente)
                        End If

                    Case "entregar"
                        WebCeComprobacionesTrabajoTramitado(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

                        'Se comprueba que no está aceptado.
                        If Not bHayIncidenciasQueImpidenOperacion Then
                            WebCeComprobacionesTrabajoEnTramitacion(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
                        End If


                    Case "entregarconexito"
                        WebCeComprobacionesTrabajoTramitado(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

                        If Not bHayIncidenciasQueImpidenOperacion Then
                            WebCeComprobacionesTrabajoEnTramitacion(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
                        End If
                        If Not bHayIncidenciasQueImpidenOperacion Then
                            ' Si hay observaciones -> observaciones y se pueda entregar
                            WebCeComprobacionesCerrarTrabajo(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, sUsuario)
                        End If


                    Case "modificarentrega"
                        ' For modificarentrega, the chain is tramitado, then en revisión, then
                        ' abierto.
                        WebCeComprobacionesTrabajoTramitado(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

                        If Not bHayIncidenciasQueImpidenOperacion Then
                            WebCeComprobacionesTrabajoEnRevision(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
                        End If
                        If Not bHayIncidenciasQueImpidenOperacion Then
                            WebCeComprobacionesTrabajoAbierto(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
                        End If

                    Case "solicitarurgencia"
                        ' For solicitarurgencia, only the tramitado check runs.
                        WebCeComprobacionesTrabajoTramitado(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

                End Select
            End If

        Catch ex As Generic.Log.LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            DSMensajesProcesado.Tables.Add(dTableMensajesProcesado.Copy)
        End Try

        Return DSMensajesProcesado


    End Function

#Region "Cerrar Trabajo"

    ''' <summary>
    ''' Checks whether a work is ready to be closed. Unlike the callers, it runs every readiness
    ''' check one after another without stopping between them, so that all problems are collected.
    ''' The structures and files of the latest delivery version are loaded once and shared by the
    ''' EstructuraDocumental checks. Results are returned through the ByRef table and flag, and a
    ''' DataSet holding a copy of the table is also returned.
    ''' </summary>
    Private Function WebCeComprobacionesCerrarTrabajo(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal bIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal sUsuario As String) As DataSet
        'Descripción: Hace las comprobaciones de si el trabajo está listo para cerrarse:
        ' se tiene en cuenta que esto se usa tanto para entregar como para modificar entrega

        Dim DSMensajesProcesado As New DataSet

        Dim iIdDocumento As Integer
        Dim ES As New EstructuraDocumental
        Dim DSEstructurasDocumentales As New DataSet

        Dim iVersionUltimaEntrega As Integer

        Dim iLibradoMasReciente As Byte

        Try
            ' Resources are loaded in iIdioma here, whereas the public entry points load the
            ' system language.
            Utilidades.CargarRecursosEnIdioma(iIdioma)

            ' Si hay observaciones -> observaciones y se pueda entregar
            If dTableMensajesProcesado Is Nothing Then
                ' Because the table is passed ByRef, a table created here travels back to the
                ' caller.
                dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            End If


            ' Si hay observaciones -> observaciones y se pueda entregar
            WebCeComprobacionesCerrarTrabajoHayObservaciones(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)


            WebCeComprobacionesCerrarTrabajoHayColegiados(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, True, iIdioma, sUsuario, iIdExpediente, iIdTrabajo)

            WebCeComprobacionesCerrarTrabajoHayPromotores(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            ' The latest delivery version decides which structures and files the checks below
            ' examine.
            iVersionUltimaEntrega = ES.BuscarUltimaEntrega(Nothing, iIdExpediente, iIdTrabajo)

            DSEstructurasDocumentales = ES.WebCeDameEstructuras(iIdExpediente, iIdTrabajo, iVersionUltimaEntrega, iIdEntidadPropietario, iIdioma)

            ' DataSet table lookup by name ignores case when only one table matches, so "Archivos"
            ' here and "archivos" below resolve to the same table.
            ES.WebCeComprobacionesCerrarTrabajoHayArchivos(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, DSEstructurasDocumentales.Tables("EstructurasDocumentales"), DSEstructurasDocumentales.Tables("Archivos"))

            ES.WebCeComprobacionesCerrarTrabajoFirmasRequeridasCompletas(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, DSEstructurasDocumentales.Tables("archivos"))

            ES.WebCeComprobacionesCerrarTrabajoSiFicherosSellables(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, DSEstructurasDocumentales.Tables("archivos"))

            'Se revisa si el trabajo o alguno de los hijos tiene datos técnicos.
            WebCeComprobacionesCerrarTrabajoHayDatosTecnicos(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            ' The empty-folder message runs only when no blocking incidence was found and
            ' observations are not being ignored. With the True passed from the entregarconexito
            ' path, this step is skipped.
            If Not bHayIncidenciasQueImpidenOperacion And Not bIgnorarObservaciones Then

                ES.WebCeComprobarCerrarTrabajoMensajeCarpetaSinFicheros(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, DSEstructurasDocumentales.Tables("EstructurasDocumentales"), DSEstructurasDocumentales.Tables("archivos"))
            End If


        Catch ex As Generic.Log.LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            DSMensajesProcesado.Tables.Add(dTableMensajesProcesado.Copy)
        End Try

        Return DSMensajesProcesado


    End Function

#End Region

    ''' <summary>
    ''' Removes the work's last delivery through EstructuraDocumental and returns that call's
    ''' result. Only a positive result sets the document to PendienteAprobadoTecnico for the user
    ''' and then marks it for resynchronization; zero or a negative value skips both steps.
    ''' </summary>
    Public Function CerrarCandado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As Integer
        Dim ES As New EstructuraDocumental
        Try
            'Se hace un cambio para que el proceso de CerrarCandado funcione con cualquiera de los documentos.
            Dim iError As Integer
            iError = ES.BorrarUltimaEntrega(iIdExpediente, iIdDocumento, sUsuario)
            If iError > 0 Then
                Me.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, EstadosDocumento.PendienteAprobadoTecnico, New Object() {sUsuario})
                ' Blocks the calling thread for two seconds between recording the new state and
                ' marking the document for resynchronization.
                System.Threading.Thread.Sleep(2000)
                Me.MarcarDocumentoParaResincronizar(iIdExpediente, iIdDocumento, sUsuario)
            End If
            Return iError

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try

    End Function

#Region "Private enums"
    ''' <summary>
    ''' The values are implicit Integers: NoExiste = 0, Retenida = 1, Aprobada = 2, PendienteAprobar
    ''' = 3.
    ''' </summary>
    Private Enum EstadosDiligencia
        NoExiste
        Retenida
        Aprobada
        PendienteAprobar
    End Enum


#End Region

End Class

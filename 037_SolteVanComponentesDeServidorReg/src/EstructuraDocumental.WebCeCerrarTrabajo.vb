' Runs the checks made before a work (trabajo) is closed or delivered, and wraps the data-layer
' calls that close a delivery, rewrite archive paths and delete the last delivery. Each check
' takes the shared message table and a ByRef blocking flag. It appends rows through
' Utilidades.WebCeMensajesProcesadoNuevoRegistro and only ever sets the flag to True, never back
' to False, so a caller can run several checks in a row and read one combined result. Every method
' uses the same error pattern: a LogSavedException passes through unchanged, and any other
' exception is written to the server log and replaced by a new LogSavedException, so each failure
' is logged once.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.ToolsServer
Imports Generic.ExceptionHandler
Imports Generic.Resources
Imports Generic.Log
Imports System.Drawing.Printing
Imports SolteVan.ComponentesDeServidor.Sistema
Imports Generic.Databases.DatabasesAux
Imports Generic.Utilidades.WinUtils
Imports SolteVan.ComponentesDeServidor.Tools
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Services
Imports System.Xml.Serialization
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.ServiceComponents.web
Imports Generic.ServiceComponents.server
Imports System.Runtime.InteropServices


Partial Public Class EstructuraDocumental

    Inherits System.MarshalByRefObject

#Region "Operativa con el trabajo"

#Region "Entrega de trabajos"

    ''' <summary>
    ''' Comprobaciones del cierre de trabajos
    ''' </summary>
    ''' <param name="iIdEntidadPropietario">Id de la entidad propietaria del trabajo</param>        
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdTrabajo">Id del trabajo</param>
    ''' <param name="iIdEstructura">Id de estructura</param>
    ''' <param name="bHayMensajesQueImpidenOperacion">Nos indica si hay algun mensaje que nos impida operar con el trabajo</param>
    ''' <param name="bIgnorarObservaciones">Nos indica si el colegiado ha dado la orden de que ignore los trabajo con observaciones</param>    
    Friend Sub WebCeComprobacionesSelectEstructura(ByRef dTableMensajesProcesado As DataTable, _
                                                   ByRef bHayMensajesQueImpidenOperacion As Boolean, _
                                                   ByVal bIgnorarObservaciones As Boolean, _
                                                   ByVal iIdioma As Byte, _
                                                   ByVal iIdEntidadPropietario As Integer, _
                                                   ByVal iIdExpediente As Integer, _
                                                   ByVal iIdTrabajo As Integer, _
                                                   ByVal iIdEstructura As Integer, _
                                                   Optional ByVal bObservacionesPosterioressiNoExiste As Boolean = False)

        ' Used only to build the expediente header text for the "structure not found" message.
        Dim oExp As New Expediente

        Try        ' Sólo validamos los datos en BBDD

            ' A work id of -1 skips the check entirely, so no message is added and the flag keeps
            ' whatever value it had.
            If iIdTrabajo <> -1 Then
                ' Reads id_expediente and id_documento from the structure row, with no transaction
                ' (Nothing). Because Or is not short-circuit, both lookups always run. Example:
                ' structure 10 stored with expediente 5 and document 3, checked against expediente
                ' 5 and work 4, matches on the first field and fails on the second, so the message
                ' is added.
                If Not m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, iIdEstructura, "id_expediente") = iIdExpediente _
                Or Not m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, iIdEstructura, "id_documento") = iIdTrabajo Then    'deberiamos comprobar que la estructura es del propio expediente y del propio trabajo
                    ' The optional argument picks the message type: ObservacionesPosteriores when
                    ' the caller defers the problem, ErrorMensaje otherwise. The text includes the
                    ' structure id, the localized word for work, the expediente header and the
                    ' work id.
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro( _
                                        dTableMensajesProcesado, _
                                        IIf(bObservacionesPosterioressiNoExiste, TiposProcesadoMensajes.ObservacionesPosteriores, TiposProcesadoMensajes.ErrorMensaje), _
                                         "Estructura " & iIdEstructura.ToString & " inexistente en " & ResourcesPool.GetStringServidor("TextTrabajo", CType(iIdioma, LanguagesClass.Languages)) & " " & oExp.WebCeGeneraEncabezadoMensajeExpediente(iIdExpediente, "") & "," & iIdTrabajo.ToString)
                    ' Only the error-level variant blocks the operation; a deferred observation
                    ' leaves the flag unchanged.
                    If Not bObservacionesPosterioressiNoExiste Then bHayMensajesQueImpidenOperacion = True
                End If
            End If
        Catch ex As LogSavedException
            ' Already logged further down, so it is rethrown as is to avoid a second log entry.
            Throw ex
        Catch exc As Exception
            ' Unlike most checks here, this one also puts the exception text into the message
            ' table before logging, so the caller's message list shows the failure.
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, exc.Message)
            Server.LogServer.SaveErrorInLogFile(exc)
            ' The new LogSavedException tells upper layers the error has already been written to
            ' the log.
            Throw New LogSavedException()
        Finally
            oExp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Closing the delivery is done entirely by the data layer inside the caller's transaction, and
    ''' its string result is returned unchanged. Committing or rolling back dbTrans is left to the
    ''' caller.
    ''' </summary>
    Friend Function WebCeCerrarEntrega(ByVal dbTrans As IDbTransaction, _
                                        ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal iIdEstructuraEntrega As Integer, _
                                        ByVal dTableEstructuras As DataTable, _
                                         ByVal oAuditValues() As Object) As String

        Try
            Return m_oEstructuraDocBBDD.WebCeCerrarEntrega(dbTrans, iIdExpediente, iIdDocumento, iIdEstructuraEntrega, dTableEstructuras, oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Forwards the archive table, the path fragment to replace, its replacement and the copy flag
    ''' to the data layer, inside the caller's transaction.
    ''' </summary>
    Friend Function WebCeActualizarRutaEstructurasArchivo(ByVal dbTrans As IDbTransaction, _
                                                   ByVal dtableArchivos As DataTable, _
                                                   ByVal sParteAReemplazar As String, _
                                                   ByVal sParteQueReemplaza As String, _
                                                   ByVal bCopiarArchivo As Boolean, _
                                                   ByVal oAuditValues() As Object) As String


        Try
            m_oEstructuraDocBBDD.WebCeActualizarRutaEstructurasArchivo(dbTrans, _
                                                                       dtableArchivos, _
                                                                       sParteAReemplazar, _
                                                                       sParteQueReemplaza, _
                                                                       bCopiarArchivo, _
                                                                       oAuditValues)

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        End Try

    End Function

#Region "Comprobaciones al cerrar un Trabajo"

    ''' ******************************************************************************
    ''' <summary>
    ''' Comprobamos sobre la presentación de trabajos que 
    ''' exista al menos un archivo
    ''' </summary>
    ''' <param name="iIdioma">Idioma de la sesión del usuario</param>
    ''' ******************************************************************************
    Friend Sub WebCeComprobacionesCerrarTrabajoHayArchivos(ByRef dTableMensajesProcesado As DataTable, _
                                                      ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                                      ByVal bHayIgnorarObservaciones As Boolean, _
                                                      ByVal iIdioma As Byte, _
                                                      ByVal iIdEntidadPropietario As Integer, _
                                                      ByVal iIdExpediente As Integer, _
                                                      ByVal iIdTrabajo As Integer, _
                                                      ByVal dTableEstructuras As DataTable, _
                                                      ByVal dTableArchivos As DataTable)

        ' Stays empty when no mandatory folder lacks content; any other value is a list of HTML
        ' items.
        Dim strCarpetasSoloAnyadiraNuevoDocumento As String = ""
        ' Used only to read the document's title type.
        Dim oDocum As New Documento

        Try
            'Si no es un trabajo sin productos.
            If oDocum.iDameIdTituloDocumento(iIdExpediente, iIdTrabajo) <> TiposTiTulosDocumentos.TrabajoSinProducto Then
                ' Gets an HTML list of mandatory folders that have no child entries in the
                ' structure table.
                strCarpetasSoloAnyadiraNuevoDocumento = WebCeObtenerTextoCarpetasFicheroRequerido( _
                                                        dTableMensajesProcesado, _
                                                        bHayIncidenciasQueImpidenOperacion, _
                                                        True, _
                                                        iIdioma, _
                                                        iIdEntidadPropietario, _
                                                        dTableEstructuras)

                If strCarpetasSoloAnyadiraNuevoDocumento <> "" Then
                    ' The localized header is put in front of the folder list, so the list forms
                    ' one error message.
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro( _
                                         dTableMensajesProcesado, _
                                         TiposProcesadoMensajes.ErrorMensaje, _
                                         ResourcesPool.GetStringServidor("TextRequiereFicherosEnCarpeta", CType(iIdioma, LanguagesClass.Languages)) & strCarpetasSoloAnyadiraNuevoDocumento)
                    bHayIncidenciasQueImpidenOperacion = True
                End If

                'La siguiente condición sólo la debemos comprobar si no hay ya un mensaje de incumplimiento de requisitos.
                'Para evitar presentar mensajes excluyentes
                If strCarpetasSoloAnyadiraNuevoDocumento = "" Then
                    'Comprobamos que exista al menos un archivo
                    If dTableArchivos.Rows.Count = 0 Then
                        ' This is reached only when no mandatory folder was reported, so the two
                        ' messages never appear together. Example: zero files and one empty
                        ' mandatory folder gives only the folder message; zero files and no such
                        ' folder gives "TextDebenExistirFicheros".
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro( _
                                                                 dTableMensajesProcesado, _
                                                                 TiposProcesadoMensajes.ErrorMensaje, _
                                                                 ResourcesPool.GetStringServidor("TextDebenExistirFicheros", CType(iIdioma, LanguagesClass.Languages)))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            oDocum = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' A folder is listed when its id_tipo_estructura is DirectorioBasico, Permite_Anexar_Archivos
    ''' and Archivo_Requerido are both 1, and no row of the same structure table has it as
    ''' id_estructura_padre. The result is a string of "&lt;li&gt; title&lt;/li&gt;" items, empty
    ''' when nothing qualifies.
    ''' </summary>
    Private Function WebCeObtenerTextoCarpetasFicheroRequerido(ByRef dTableMensajesProcesado As DataTable, _
                                                      ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                                      ByVal bHayIgnorarObservaciones As Boolean, _
                                                      ByVal iIdioma As Byte, _
                                                      ByVal iIdEntidadPropietario As Integer, _
                                                      ByVal dTableEstructuras As DataTable) As String

        Dim bTieneEstructurasAportadas As Boolean = False
        Dim dRowEstructura As DataRow
        Dim strTituloCarpeta As String = ""

        Try
            ' An empty structure table skips the loop and returns "".
            For Each dRowEstructura In dTableEstructuras.Rows
                If dRowEstructura("id_tipo_estructura") = TiposEstructuras.DirectorioBasico _
                    AndAlso dRowEstructura("Permite_Anexar_Archivos") = 1 _
                   AndAlso dRowEstructura("Archivo_Requerido") = 1 Then

                    'Carpetas obligatorias que no presentan ficheros
                    If Not dTableEstructuras.Select("id_estructura_padre=" & dRowEstructura("id_estructura")).Length > 0 Then

                        ' Example: two qualifying folders titled A and B give "<li> A</li><li>
                        ' B</li>", in table order.
                        strTituloCarpeta = strTituloCarpeta & "<li> " & dRowEstructura("titulo") & "</li>"

                    End If
                End If
            Next

            If strTituloCarpeta <> "" Then strTituloCarpeta = strTituloCarpeta.Substring(0, strTituloCarpeta.Length)

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
        End Try

        ' Reached only on success; on any exception the catch blocks throw before this point.
        Return strTituloCarpeta

    End Function

    ''' ******************************************************************************
    ''' <summary>
    ''' Realizar una comprobación sobre los certificados asociados a los ficheros del trabajo.
    ''' Concretamente sobre el estado del certificado.
    ''' </summary>
    ''' <param name="sEntrega">Si se indica una entrega, es porque aún no 
    ''' está entregada, y puede ser que quien esté comprobando esto, sea el subdelegado
    ''' visando su entrega. Entonces usamos este parametro para saber el usuario que esta realizando la operacion.</param>
    ''' ******************************************************************************
    Friend Sub WebCeComprobacionesCerrarTrabajoCertificadosRevocados(ByRef dTableMensajesProcesado As DataTable, _
                                                          ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                                          ByVal bIgnorarObservaciones As Boolean, _
                                                          ByVal iIdioma As Byte, _
                                                          ByVal iIdEntidadPropietario As Integer, _
                                                          ByVal iIdExpediente As Integer, _
                                                          ByVal iIdTrabajo As Integer, _
                                                          ByVal sEntrega As String)
        Dim EstructuraDocumental As New EstructuraDocumental()
        Dim oDsetFirmas As DataSet
        Dim dRow As DataRow
        Dim certificadoTORTAFENServidor As New CertificadoTORTAFENServidor

        Try
            ' Loads the digital signatures of the work's presented documents, limited to the
            ' delivery sEntrega when one is given, without a transaction.
            oDsetFirmas = EstructuraDocumental.dSetFirmasDigitalesEnDocumentosPresentados(Nothing, iIdExpediente, iIdTrabajo, sEntrega)

            ' Given the session language. Afterwards, rows whose resultado is 0 are treated as
            ' failed certificate checks.
            certificadoTORTAFENServidor.ComprobarOCSP(oDsetFirmas, iIdioma)
            If oDsetFirmas.Tables(0).Select("resultado=0").Length > 0 Then
                ' Each failed signature becomes its own error message using that row's mensaje
                ' text, and each one sets the blocking flag.
                For Each dRow In oDsetFirmas.Tables(0).Select("resultado=0")
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorMensaje, CType(dRow("mensaje"), String))
                    bHayIncidenciasQueImpidenOperacion = True
                Next
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            ' The exception text is also added to the message table before logging, as in the
            ' structure check.
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, exc.Message)
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            EstructuraDocumental = Nothing
        End Try

    End Sub

    ''' ******************************************************************************
    ''' <summary>
    ''' Realizar una comprobación sobre los certificados asociados a los de los 
    ''' ficheros del trabajo. Concretamente sobre el estado del certificado.
    ''' </summary>        
    ''' <returns>Nos retorna una cadena con los errores producido en la comprobacion, sino hay
    ''' error nos retorna una cadena Empty</returns>
    ''' ******************************************************************************
    Friend Function ComprobacionesVisadoTrabajoCertificadosRevocados(ByVal iIdExpediente As Integer, _
                                                                     ByVal iIdTrabajo As Integer, _
                                                                     ByVal sEntrega As String) As String

        ' Runs the same certificate check as the WebCe variant but returns the text instead of
        ' writing to the message table.
        Dim EstructuraDocumental As New EstructuraDocumental()
        Dim oDsetFirmas As DataSet
        Dim dRow As DataRow
        Dim certificadoTORTAFENServidor As New CertificadoTORTAFENServidor
        Dim strMensajeDevolver As String = ""

        Try
            oDsetFirmas = EstructuraDocumental.dSetFirmasDigitalesEnDocumentosPresentados(Nothing, iIdExpediente, iIdTrabajo, sEntrega)
            ' Always uses Castellano and passes True as a third argument, unlike the WebCe
            ' variant, which passes the session language and no third argument.
            certificadoTORTAFENServidor.ComprobarOCSP(oDsetFirmas, TiposDeIdioma.Castellano, True)


            If oDsetFirmas.Tables(0).Select("resultado=0").Length > 0 Then
                For Each dRow In oDsetFirmas.Tables(0).Select("resultado=0")
                    ' Failure texts are joined with ". ". Example: failures "X" and "Y" give "X.
                    ' Y. "; no failures gives "".
                    strMensajeDevolver = strMensajeDevolver & dRow("mensaje") & ". "
                Next
            End If

            Return strMensajeDevolver

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            EstructuraDocumental = Nothing
        End Try

    End Function


    ''' ******************************************************************************
    ''' <summary>
    ''' Realizar una comprobación sobre la presentación de ficheros en estructura con
    ''' firma requerida las firmas informadas estan completas con las requeridas
    ''' </summary>
    ''' ******************************************************************************
    Friend Sub WebCeComprobacionesCerrarTrabajoFirmasRequeridasCompletas(ByRef dTableMensajesProcesado As DataTable, _
                                                      ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                                      ByVal bHayIgnorarObservaciones As Boolean, _
                                                      ByVal iIdioma As Byte, _
                                                      ByVal iIdEntidadPropietario As Integer, _
                                                      ByVal iIdExpediente As Integer, _
                                                      ByVal iIdTrabajo As Integer, _
                                                      ByVal dTableArchivos As DataTable)

        Dim strMensajeDevolver As String = ""

        Try
            ' Files whose Requisitos_Firma_Completos is 0 are the ones missing required
            ' signatures; dTableArchivos must have that column or Select throws.
            Dim oDrFicherosSinFirmasCompletas() As DataRow = dTableArchivos.Select("Requisitos_Firma_Completos=0")


            If oDrFicherosSinFirmasCompletas.Length > 0 Then
                Dim oDRow As DataRow
                Dim oEstructuraDoc As EstructuraDocumental = New EstructuraDocumental
                Dim strTituloCarpetaAcauxl As String = ""

                ' The singular or plural header depends on the number of unsigned files, not on
                ' the number of folders.
                If oDrFicherosSinFirmasCompletas.Length = 1 Then strMensajeDevolver = ResourcesPool.GetStringServidor("TextTextoArchivosCarpetaSinFirmar", CType(iIdioma, LanguagesClass.Languages))
                If oDrFicherosSinFirmasCompletas.Length > 1 Then strMensajeDevolver = ResourcesPool.GetStringServidor("TextTextoArchivosCarpetasSinFirmar", CType(iIdioma, LanguagesClass.Languages))


                For Each oDRow In oDrFicherosSinFirmasCompletas

                    ' Only compares against the previous row's folder, so a folder is listed once
                    ' per run of consecutive rows. Example: rows in folders A, A, B, A produce
                    ' items A, B, A.
                    If strTituloCarpetaAcauxl <> oDRow("carpeta") Then
                        strTituloCarpetaAcauxl = oDRow("carpeta")
                        ' Reads Firmas_Requeridas from the first row of the folder info for
                        ' id_estructura_padre and upper-cases it. An empty result makes Rows(0)
                        ' throw, which ends up as a logged LogSavedException.
                        strMensajeDevolver = strMensajeDevolver & "<li> " & oEstructuraDoc.WebCeDameInfoCarpetaDeEstructuraEnTrabajo( _
                                                    iIdExpediente, iIdTrabajo, CType(oDRow("id_estructura_padre"), Integer), _
                                                    iIdioma).Rows(0)("Firmas_Requeridas").ToString().ToUpper() & " en carpeta " & strTituloCarpetaAcauxl & "</li> "
                    End If

                Next

            End If

            ' The message is added only when at least one unsigned file was found, because the
            ' header is set only in that case.
            If strMensajeDevolver <> "" Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorMensaje, strMensajeDevolver)
                bHayIncidenciasQueImpidenOperacion = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
        End Try

    End Sub

    ''' ******************************************************************************
    ''' <summary>
    ''' Comprobar que todos los ficheros sellables tienen un último archivo con sello de control de presentacion ( Trabajo cerrado )
    ''' </summary>
    ''' ******************************************************************************
    Friend Function WebCeComprobacionesCerrarTrabajoSiFicherosSellables(ByRef dTableMensajesProcesado As DataTable, _
                                                   ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                                   ByVal bHayIgnorarObservaciones As Boolean, _
                                                   ByVal iIdioma As Byte, _
                                                   ByVal iIdEntidadPropietario As Integer, _
                                                   ByVal iIdExpediente As Integer, _
                                                   ByVal iIdTrabajo As Integer, _
                                                   ByVal dTableArchivos As DataTable) As Boolean

        Dim oEstructDoc As EstructuraDocumental = New EstructuraDocumental
        Dim oDrow As DataRow
        Dim strRutaControl, strDirectorio As String
        Dim oExped As New Expediente
        Dim strMensajeError As String = ""
        Dim strMensajeErrorFicheroNoEncontrado As String = ""
        Dim oDoc As New Documento
        Dim shIdEstadoTrabajo As Byte

        Try
            Dim strNombreExp As String = oExped.DameExpedienteCodigo(iIdExpediente)
            ' The presentado field of the document decides where its files live. A value of 1
            ' reads from the permanent structure base path; any other value reads from the
            ' temporary archive directory.
            shIdEstadoTrabajo = CType(oDoc.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "presentado"), Byte)

            If shIdEstadoTrabajo = 1 Then
                strDirectorio = oEstructDoc.DameRutaBaseEstructuraDocumental()
            Else

                strDirectorio = oEstructDoc.DameRutaBaseWebCeDirectorioArchivosTemporal()

            End If

            For Each oDrow In dTableArchivos.Rows()
                ' Files of type DocumentacionFisica or Documento are skipped; every other file is
                ' expected to exist on disk with a stamp. Both comparisons are evaluated because
                ' And is not short-circuit.
                If oDrow("id_documentacion") <> TiposDocumentacion.DocumentacionFisica And oDrow("id_documentacion") <> TiposDocumentacion.Documento Then
                    ' ruta is taken as relative to the chosen base. Path.Combine ignores the base
                    ' when ruta is already rooted.
                    strRutaControl = Path.Combine(strDirectorio, CType(oDrow("ruta"), String))

                    If File.Exists(strRutaControl) Then
                        ' A file whose stamp check fails adds its HTML-encoded file name to the
                        ' unstamped list.
                        If Not oEstructDoc.CompruebaStampFile(strRutaControl) Then
                            strMensajeError = strMensajeError & "<li> " & System.Web.HttpUtility.HtmlEncode(Generic.ServiceComponents.IOUtils.GetFileNameFromPath(strRutaControl)) & "</li> "
                            bHayIncidenciasQueImpidenOperacion = True
                        End If
                    Else
                        ' A missing file goes to a separate list, so missing and unstamped files
                        ' are reported apart.
                        bHayIncidenciasQueImpidenOperacion = True 'No encuentra el archivo sellado, no debería cerrar el trabajo.
                        strMensajeErrorFicheroNoEncontrado = strMensajeErrorFicheroNoEncontrado & "<li> " & System.Web.HttpUtility.HtmlEncode(Generic.ServiceComponents.IOUtils.GetFileNameFromPath(strRutaControl)) & "</li> "
                    End If
                End If
            Next

            If strMensajeError <> "" Then
                ' Example: one unstamped file and one missing file produce two separate error
                ' messages, the first with the localized stamp-error header.
                strMensajeError = ResourcesPool.GetStringServidor("TextMessagePdfSTampError", CType(iIdioma, LanguagesClass.Languages)) & " " & strMensajeError

                Utilidades.WebCeMensajesProcesadoNuevoRegistro( _
                                                     dTableMensajesProcesado, _
                                                     TiposProcesadoMensajes.ErrorMensaje, _
                                                     strMensajeError)
                bHayIncidenciasQueImpidenOperacion = True
            End If

            If strMensajeErrorFicheroNoEncontrado <> "" Then
                ' This header is a fixed Spanish literal, not a localized resource.
                strMensajeErrorFicheroNoEncontrado = "Pdfs inexistentes:  " & strMensajeErrorFicheroNoEncontrado

                Utilidades.WebCeMensajesProcesadoNuevoRegistro( _
                                                     dTableMensajesProcesado, _
                                                     TiposProcesadoMensajes.ErrorMensaje, _
                                                     strMensajeErrorFicheroNoEncontrado)
                bHayIncidenciasQueImpidenOperacion = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
        End Try

    End Function


    ''' ******************************************************************************
    ''' <summary>
    ''' Comprobar que todas las estructuras sin archivos, también deben estar vacías en BBDD.
    ''' Esta función, realiza este control cuando se realiza el cierre telemático.
    ''' Id. Interno de la incidencia:4255
    ''' </summary>
    ''' <param name="dTableEstructuras">Tabla de estructura documental del trabajo a cerrar
    ''' Contiene los campos titulo_estructura, id_estructura, titulo (carpeta),etc ...,nivel_documentacion,carpeta_aportada</param>
    ''' <param name="dTableArchivos">Tabla de ficheros referentes al trabajo a cerrar
    ''' Contiene los campos id_estructura, titulo_estructura, id_archivo, titulo_archivo, ruta, etc</param>
    ''' ******************************************************************************
    Friend Function WebCeComprobarCerrarTrabajoMensajeCarpetaSinFicheros(ByRef dTableMensajesProcesado As DataTable, _
                                                    ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                                    ByVal bHayIgnorarObservaciones As Boolean, _
                                                    ByVal iIdioma As Byte, _
                                                    ByVal iIdEntidadPropietario As Integer, _
                                                    ByVal iIdExpediente As Integer, _
                                                    ByVal iIdTrabajo As Integer, _
                                                    ByVal dTableEstructuras As DataTable, _
                                                    ByVal dTableArchivos As DataTable) As Boolean

        Dim bHayListadoCarpetasVacias As Boolean = True
        Dim strTextCarpetasVacias As String = ""

        Dim dTableCarpetas As DataTable
        Dim oEstDoc As EstructuraDocumental
        Dim strIdEstructuraPadre As String
        Dim strTituloCarpeta As String
        Dim strTituloCarpetaPadre As String
        Dim bHayArchivosNivel2 As Boolean
        Dim oDRowCarpeta As DataRow
        Dim oDoc As New Documento
        Dim bEsDocumentoModificado As Boolean

        Try
            ' Whether the work is a modification decides which of the two blocks below runs; they
            ' never both run.
            bEsDocumentoModificado = oDoc.bEsDocumentoModificado(Nothing, iIdExpediente, iIdTrabajo)

            ' For a modified work, the message is added only when its
            ' Documentos_Tipos_Modificaciones row has requerido_administracion equal to "1".
            ' strTextCarpetasVacias is still empty here, so the message is the resource text plus
            ' "<br></br> ".
            If bEsDocumentoModificado AndAlso Utilidades.DameValorCampoEnTabla("Documentos_Tipos_Modificaciones", "requerido_administracion", "id_expediente=" & iIdExpediente.ToString & " And id_documento=" & iIdTrabajo.ToString) = "1" Then
                strTextCarpetasVacias = ResourcesPool.GetStringServidor("TextMessageConfirmarcionRequeridoAdministracion", CType(iIdioma, LanguagesClass.Languages)) & "<br></br> " & strTextCarpetasVacias

                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Confirmacion, strTextCarpetasVacias)
                ' Confirmation messages set the blocking flag just as errors do.
                bHayIncidenciasQueImpidenOperacion = True
            End If

            ' The empty-folder listing applies only to works that are not modifications.
            If bEsDocumentoModificado = False Then
                oEstDoc = New EstructuraDocumental
                ' Gets the folders that accept files but have no file attached.
                dTableCarpetas = oEstDoc.WebCeDameCarpetasDeEstructurasinArchivos(dTableEstructuras, dTableArchivos)

                strIdEstructuraPadre = ""

                ' If any such folder is at nivel_documentacion 2, items use the "parent - child"
                ' form; otherwise they show only the folder title.
                If dTableCarpetas.Select("nivel_documentacion=2").Length > 0 Then bHayArchivosNivel2 = True

                If bHayArchivosNivel2 Then
                    For Each oDRowCarpeta In dTableCarpetas.Rows
                        ' Physical and optional documentation folders are left out of the list in
                        ' both formats.
                        If Not oDRowCarpeta("id_documentacion") = TiposDocumentacion.DocumentacionFisica And Not oDRowCarpeta("id_documentacion") = TiposDocumentacion.DocumentacionOpcional Then
                            strTituloCarpeta = oDRowCarpeta("titulo")
                            strTituloCarpetaPadre = oDRowCarpeta("titulo_padre")

                            If oDRowCarpeta("permite_anexar_archivos") = 1 Then
                                strTextCarpetasVacias = strTextCarpetasVacias & "<li>" & strTituloCarpetaPadre & " - " & strTituloCarpeta & "</li>"
                            End If
                        End If
                    Next
                Else
                    For Each oDRowCarpeta In dTableCarpetas.Rows()
                        If Not oDRowCarpeta("id_documentacion") = TiposDocumentacion.DocumentacionFisica And Not oDRowCarpeta("id_documentacion") = TiposDocumentacion.DocumentacionOpcional Then
                            strTituloCarpeta = oDRowCarpeta("titulo")
                            strTextCarpetasVacias = strTextCarpetasVacias & "<li>" & strTituloCarpeta & "</li>"
                        End If
                    Next
                End If

                ' For a non-modified work, exactly one confirmation is always added and the flag
                ' is always set: either the list of empty folders or the "sent complete" notice.
                If strTextCarpetasVacias <> "" Then
                    strTextCarpetasVacias = ResourcesPool.GetStringServidor("TextMessageConfirmacionEnviocompletoCarpetasVacias", CType(iIdioma, LanguagesClass.Languages)) & "<br></br> " & strTextCarpetasVacias

                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Confirmacion, strTextCarpetasVacias)
                    bHayIncidenciasQueImpidenOperacion = True
                Else
                    'Añado un mensaje aclarando que el expediente está enviado completo.
                    strTextCarpetasVacias = ResourcesPool.GetStringServidor("TextMessageConfirmacionEnviocompleto", CType(iIdioma, LanguagesClass.Languages))
                    ' Added even when nothing is missing, so the user confirms the complete
                    ' submission.
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Confirmacion, strTextCarpetasVacias)
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            oDoc = Nothing
        End Try

    End Function

    ''' ******************************************************************************
    ''' <summary>
    ''' Método que se encarga de obtener los títulos de las carpetas que no posean archivos.    
    ''' Recuperamos las carpetas que tienen el campo Permite Anexar Archivos a 1 (verdadero)
    ''' Y no poseen ningun archivo: => No se han aportado. (dTableCarpetasSinArchivos)
    ''' </summary>
    ''' <param name="dTableArchivos">Tabla de ficheros referentes al trabajo a cerrar
    ''' Contiene los campos id_estructura, titulo_estructura, id_archivo, titulo_archivo, ruta, etc</param>
    ''' <param name="dTableEstructuras">Tabla de estructura documental del trabajo a cerrar
    ''' Contiene los campos titulo_estructura, id_estructura, titulo (carpeta),etc ...,nivel_documentacion,carpeta_aportada</param>    
    ''' ******************************************************************************
    Private Function WebCeDameCarpetasDeEstructurasinArchivos(ByVal dTableEstructuras As DataTable, _
                                                             ByVal dTableArchivos As DataTable) As DataTable

        Dim dRowEstructura As DataRow
        Dim dTableCarpetasSinArchivos As DataTable

        Try

            ' Clone copies only the schema, so the result starts empty with the same columns. Each
            ' matching row is added as a new row built from its ItemArray values.
            dTableCarpetasSinArchivos = dTableEstructuras.Clone
            For Each dRowEstructura In dTableEstructuras.Rows
                ' A structure row qualifies when id_tipo_estructura is 1, permite_anexar_Archivos
                ' is 1 and no file row has it as id_estructura_padre. Example: folder 20 with no
                ' file whose id_estructura_padre is 20 is copied.
                If dRowEstructura("id_tipo_estructura") = 1 AndAlso dRowEstructura("permite_anexar_Archivos") = 1 AndAlso dTableArchivos.Select("id_estructura_padre=" & dRowEstructura("id_estructura")).Length = 0 Then
                    dTableCarpetasSinArchivos.Rows.Add(dRowEstructura.ItemArray)
                End If
            Next
            Return dTableCarpetasSinArchivos

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

        End Try

    End Function
#End Region

#Region "Funciones privadas"
    '''/// <summary>
    '''/// Borrado lógico de la ultima entrega de la BBDD
    '''/// </summary>
    Public Function BorrarUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As Integer

        Dim iResultado As Integer
        Dim iId As Integer

        Try
            'primero, buscamos el Id de la última entrega
            iId = BuscarIdUltimaEntrega(Nothing, iIdExpediente, iIdDocumento)

            'comprobamos que el título del elemento sea el de entrega
            If Utilidades.DameValorCampoEnTabla("Estructura_Documental", "Titulo", "id_estructura", iId.ToString).ToUpper = "ENTREGA" Then

                'llamamos a la funcion de borrado
                iResultado = BorrarEntrega(iIdExpediente, iIdDocumento, "ENTREGA", sUsuario)

            End If

            ' When the title did not match, iResultado was never assigned and the function returns
            ' the Integer default, 0.
            Return iResultado

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally

        End Try

    End Function
#End Region

#End Region

#End Region

End Class

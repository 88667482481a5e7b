' Drives the form for the CFO procedure of one document in a case file. It loads the procedure,
' diligence, file-type and uploaded-file data from the server, fills the form's lists, combos and
' menus from it, and turns menu and button actions into calls on a ComponentesDeServidor Documento
' object. The constructor only stores ids and the form reference, so FormCFOTramitacion_Load must
' run before anything else: CargarRutas builds the server and client folders, and Refrescar fills
' the cached DataTables that nearly every other method reads. After most changes (uploads,
' deletions, requests, denials) the code calls Refrescar, which queries the server again and
' rebuilds the controls instead of patching the cached tables. Errors follow one pattern
' throughout: a LogSavedException passes through unchanged, and any other exception is logged
' remotely and replaced by a new LogSavedException.
Imports System.IO
Imports Generic.Log.Client
Imports Gui.Forms
Imports SolteVan.EvlaRex.Seguridad.Permisos

Public Class FormCFOTramitacionCode

    ''' <summary>
    ''' Tabla de la clase con los Tipos de archivos de CFO
    ''' </summary>
    Const TABLA_TIPOS_ARCHIVOS As String = "Tipos_CFO_Archivos"

    ''' <summary>
    ''' Tabla con los estados posibles de las diligencias de CFO
    ''' </summary>
    Const TABLA_TIPOS_ESTADOS_DILIGENCIA As String = "Tipos_Estatus_Diligencia"

    ''' <summary>
    ''' Datos del trámite de cfo
    ''' </summary>
    Const TABLA_CFO_TRAMITE As String = "CFO_Tramite"

    ''' <summary>
    ''' Datos de las diligencias de cfo
    ''' </summary>
    Const TABLA_CFO_DILIGENCIAS As String = "CFO_Diligencias"

    ''' <summary>
    ''' Archivos subidos a cada CFO
    ''' </summary>
    Const TABLA_CFO_ARCHIVOS As String = "CFO_Archivos"

    ''' <summary>
    ''' Config key that MenuVerCompendio resolves with GetAbsoluteDirectoryFromRelativePathInConfig
    ''' to find the folder where it writes the compendium PDF. That folder is created when it is
    ''' missing.
    ''' </summary>
    Const KEY_CARPETA_TEMPORALES As String = "CarpetaTemporales"
    Const EXTENSION_FICHERO_PDF As String = ".pdf"

    ''' <summary>
    ''' Resource key for the message shown when UnSecureReceiveZipFile reports that a download
    ''' failed, in both double-click handlers.
    ''' </summary>
    Const KEY_ERROR_DESCARGA_FICHERO As String = "TextErrorDescargaFichero"
    ''' <summary>
    ''' Passed twice to GeneraAvisoCanal in MenuSolicitarDiligencia: once cast to ETipoSerie and
    ''' once as the template id. Changing it changes both arguments at once.
    ''' </summary>
    Const ID_PLANTILLA_AVISO_DILIGENCIA As Integer = 34
    ''' <summary>
    ''' Organism id that CargarCombos fetches with GetOrganismo and appends to the local organisms
    ''' list. The same value 0 is also what the procedure combo preselects when there is no
    ''' procedure row.
    ''' </summary>
    Const ID_ENTIDAD_TORTAFEN As Integer = 0
    ''' <summary>
    ''' Raised to ask the host to show a child form. Every raise in this class passes True as the
    ''' second argument.
    ''' </summary>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
    ''' <summary>
    ''' Set once by the constructor and used as the key of every server call. m_sCodExpediente is
    ''' also used to build folder paths and window titles.
    ''' </summary>
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private m_sCodExpediente As String
    Private m_iIdObjetoAvisable As Integer

    Private m_iIdTipoDocumentoTitulo As Integer
    Private m_iIdDelegacionTramite As Integer

    ''' <summary>
    ''' The form whose controls this class reads and writes. It is received ByRef, and every UI
    ''' change in this class goes through it.
    ''' </summary>
    Private m_frmFormCFOTramitacion As FormCFOTramitacion

    'DataTables con los datos referentes al CFO
    Private m_dSetTipos As DataSet

    ''' <summary>
    ''' Copies of tables from m_dSetDatosDocumento that CargarDatosCFO replaces on each refresh.
    ''' Their DefaultView RowFilter is reset by each method before it reads, because a filter left
    ''' on a shared view would otherwise persist.
    ''' </summary>
    Private m_dtTiposArchivos As DataTable
    Private m_dtTiposEstatusDiligencia As DataTable
    'Archivos existentes en el Cfo
    Private m_dtArchivos As DataTable

    'Datos referentes a la diligencia.
    Private m_dtDiligencia As DataTable

    'Datos referentes al Cfo A Aparejadores.
    Private m_dtTramite As DataTable

    ''' <summary>
    ''' The whole dataset returned by GetInfoCFODiligencia. Besides the copied tables, it is read
    ''' directly for the "Documento", "cfo_diligencias", "cfo_tramite" and
    ''' "NumIncidenciasAbiertasDocumento" tables, and RefrescarMenuIncidencias passes it to
    ''' DameDocumentoInfoIncidencias.
    ''' </summary>
    Private m_dSetDatosDocumento As DataSet

    Private m_bLanzarEvento As Boolean
    ''' <summary>
    ''' Together with m_bLenguajeCargado, records the language last applied, so that ChangeLanguage
    ''' can tell a first load or a real change from a repeat call.
    ''' </summary>
    Private m_iCurrentLanguage As Generic.Resources.LanguagesClass.Languages
    Private m_bLenguajeCargado As Boolean

    ''' <summary>
    ''' Built by CargarRutas, and each ends in "\". The first two are the server folders for the
    ''' document's CFO files (plain documentation and the store, "almacen"); the third is the local
    ''' download cache the double-click handlers reuse.
    ''' </summary>
    Private m_sRutaDocumentacionServidor As String
    Private m_sRutaDocumentacionServidorAlmacen As String
    Private m_sRutaDocumentacionCliente As String

    ''' <summary>
    ''' Only the Tramite value unlocks editing in InicializarControles. m_iTipoFormato gates
    ''' MenuEliminarArchivo, which runs only for Electronico.
    ''' </summary>
    Private m_iTipoTramitacion As FormCFOTramitacion.TiposTramitacionCFO
    Private m_iTipoFormato As ComponentesDeServidor.Constantes.TiposFormatos
    ''' <summary>
    ''' Touches neither the server nor the form's controls. Data appears only once
    ''' FormCFOTramitacion_Load runs.
    ''' </summary>
    Friend Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodExpediente As String,
                   ByVal iIdObjetoAvisable As Integer, ByVal iTipoTramitacion As FormCFOTramitacion.TiposTramitacionCFO,
                   ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer,
                   ByVal iTipoFormato As ComponentesDeServidor.Constantes.TiposFormatos, ByRef frm As FormCFOTramitacion)
        Try
            m_frmFormCFOTramitacion = frm
            ' Captured here so that ChangeLanguage can compare it with the language active when it
            ' is later called.
            m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_sCodExpediente = sCodExpediente
            m_iIdObjetoAvisable = iIdObjetoAvisable
            m_iTipoTramitacion = iTipoTramitacion
            m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
            m_iIdDelegacionTramite = iIdDelegacionTramite
            m_iTipoFormato = iTipoFormato
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Re-renders the procedure group box title from the resources, with the requested date
    ''' appended. The parameter is not read; the text comes from the static ResourcesPool.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try

            ' Runs on the first call (m_bLenguajeCargado False) or when the active language
            ' differs from the stored one, and records the new state. The title below is rebuilt
            ' on every call either way.
            If m_iCurrentLanguage <> Generic.Resources.ResourcesPool.ActualLanguage Or m_bLenguajeCargado = False Then
                m_bLenguajeCargado = True
                m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage
            End If
            Try
                ' The inner Try discards any error from this block. A bad value in the diligence
                ' row leaves the title as it was instead of failing the language change.
                If Not m_dtDiligencia Is Nothing AndAlso m_dtDiligencia.Rows.Count > 0 Then
                    If m_dtDiligencia.Rows(0)("Fecha_Solicitada") IsNot DBNull.Value Then
                        m_frmFormCFOTramitacion.dtpFechaSolicitud.Text = m_dtDiligencia.Rows(0)("Fecha_Solicitada")
                        ' Same format as in InicializarControles. With a translated
                        ' "TextTramiteCFO" of "Trámite CFO" and a request date of 10/03/2021, the
                        ' title becomes "Trámite CFO a 10/03/2021 0:00:00", using CStr of the
                        ' picker's Value.
                        m_frmFormCFOTramitacion.GroupBoxTramite.text = Generic.Resources.ResourcesPool.GetString("TextTramiteCFO") + " a " + CStr(m_frmFormCFOTramitacion.dtpFechaSolicitud.Value)
                    End If
                End If
            Catch ex As Exception

            End Try
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Carga inicial del formulario
    ''' </summary>
    Friend Sub FormCFOTramitacion_Load()
        Try
            ' CargarRutas must come first because the download and delete handlers rely on the
            ' path fields. Refrescar then loads the data and controls. MenuEliminarArchivo and
            ' MenuEliminarArchivoVisado call this method again to reload after a deletion.
            CargarRutas()
            Refrescar()
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Subir los archivos seleccionados a cada uno de los tipos seleccionados
    ''' </summary>
    Friend Sub btnSubrArchivo_Click()
        Try
            ' With no type checked, an error is shown and no file dialog opens.
            If m_frmFormCFOTramitacion.checkedListTiposArchivos.CheckedIndices.Count = 0 Then
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextSeleccionarTipoArchivo"))
            Else
                Dim openFile As New OpenFileDialog
                ' One PDF is chosen and read once, then uploaded once for each checked type. With
                ' two checked types, AsociarArchivoCategoria runs twice with the same bytes and
                ' the same file name, under two type ids.
                openFile.Multiselect = False
                openFile.RestoreDirectory = True
                openFile.Filter = "Ficheros pdf (*.pdf)|*.pdf"
                If openFile.ShowDialog = DialogResult.OK Then
                    m_frmFormCFOTramitacion.Cursor = Cursors.WaitCursor
                    ' GetBytesFromPdf returns Nothing when the path no longer exists. That Nothing
                    ' is passed on to the server call as is.
                    Dim arrbytPDF As Byte() = GetBytesFromPdf(openFile.FileName)
                    Dim doc As New ComponentesDeServidor.RegistroDocumental.Documento
                    Dim iIdTipoArchivoCFO As Integer
                    For iIndiceLista As Integer = 0 To m_frmFormCFOTramitacion.checkedListTiposArchivos.Items.Count - 1

                        ' IndexOf on CheckedIndices returns -1 for unchecked positions, so only
                        ' checked rows are uploaded.
                        If m_frmFormCFOTramitacion.checkedListTiposArchivos.CheckedIndices.IndexOf(iIndiceLista) > -1 Then

                            ' The list is bound to a DataTable in CargarCheckListArchivos, so each
                            ' item is a DataRowView and can be indexed by column name to get the
                            ' type id.
                            iIdTipoArchivoCFO = m_frmFormCFOTramitacion.checkedListTiposArchivos.Items(iIndiceLista)("Id_Tipo_Archivo_CFO")
                            doc.AsociarArchivoCategoria(Nothing, m_iIdExpediente, m_iIdDocumento,
                                                          ComponentesDeServidor.Constantes.TiposCategoriasArchivos.ArchivosCFO, iIdTipoArchivoCFO, arrbytPDF,
                                                          Generic.ServiceComponents.IOUtils.GetFileNameFromPath(openFile.FileName), EstadoDeUsuario.UsuarioConectado,
                                                          0, 0)
                        End If
                    Next
                    ' Refrescar reloads the file lists so the new upload shows. The cursor is
                    ' restored after it, and also in both Catch blocks, because an exception would
                    ' skip this line.
                    Refrescar()
                    m_frmFormCFOTramitacion.Cursor = Cursors.Default
                End If
            End If
        Catch exSaved As Generic.Log.LogSavedException
            m_frmFormCFOTramitacion.Cursor = Cursors.Default
            Throw exSaved
        Catch ex As Exception
            m_frmFormCFOTramitacion.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Obtener una ruta temporal para el fichero y procederlo a abrir en la intranet 
    ''' </summary>
    Friend Sub ListView_DoubleClick(ByVal iTipoTramite As Integer)
        ' A value of 0 for iTipoTramite opens from the files list; any other value opens from the
        ' diligence list. A row must be selected, because SelectedItems(0) is read directly.
        Dim sNombreFichero As String = ""
        Dim sRutaFicheroOrigen As String
        Dim sRutaFicheroDestino As String
        Dim estructuraDocumental As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Dim sRutaTemporal As String

        Try

            If iTipoTramite = 0 Then
                ' CargarListViewArchivos adds sub-items only when a file of that type exists: 1 is
                ' the file name, 2 is Fecha_Alta and 3 is id_almacen or "". A type row with no
                ' file has one sub-item, so nothing opens.
                If m_frmFormCFOTramitacion.ListViewArchivos.SelectedItems(0).SubItems.Count > 1 Then
                    sNombreFichero = m_frmFormCFOTramitacion.ListViewArchivos.SelectedItems(0).SubItems(1).Text
                    sRutaTemporal = m_frmFormCFOTramitacion.ListViewArchivos.SelectedItems(0).SubItems(3).Text
                End If
            Else
                If m_frmFormCFOTramitacion.ListViewDiligencia.SelectedItems(0).SubItems.Count > 1 Then
                    sNombreFichero = m_frmFormCFOTramitacion.ListViewDiligencia.SelectedItems(0).SubItems(1).Text
                    sRutaTemporal = m_frmFormCFOTramitacion.ListViewDiligencia.SelectedItems(0).SubItems(3).Text
                End If
            End If

            If sNombreFichero <> "" Then
                ' An empty id_almacen means the file is in the documentation folder, otherwise it
                ' is in the store folder. For example, "a.pdf" with id_almacen "" resolves to
                ' m_sRutaDocumentacionServidor + "a.pdf".
                If sRutaTemporal = "" Then
                    sRutaFicheroOrigen = Path.Combine(m_sRutaDocumentacionServidor, sNombreFichero)
                Else
                    sRutaFicheroOrigen = Path.Combine(m_sRutaDocumentacionServidorAlmacen, sNombreFichero)
                End If
                ' The local cache folder is created on demand, because it may have been deleted
                ' since CargarRutas ran.
                If Not System.IO.Directory.Exists(m_sRutaDocumentacionCliente) Then System.IO.Directory.CreateDirectory(m_sRutaDocumentacionCliente)
                sRutaFicheroDestino = Path.Combine(m_sRutaDocumentacionCliente, sNombreFichero)
                ' Path.Combine returns its second argument unchanged when that argument is rooted.
                ' So an absolute client path is kept, and a relative one is placed under the
                ' application's startup folder.
                sRutaFicheroDestino = Path.Combine(Application.StartupPath, sRutaFicheroDestino)
                estructuraDocumental = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                ' A local copy is reused without downloading when its size equals the server
                ' file's size. Otherwise, including when there is no local copy, the file is
                ' fetched again and overwrites the cache.
                If System.IO.File.Exists(sRutaFicheroDestino) _
                AndAlso Generic.ServiceComponents.IOUtils.GetSize(sRutaFicheroDestino) = estructuraDocumental.GetSizeFile(sRutaFicheroOrigen) Then

                    Generic.ServiceComponents.IOUtils.StartFile(sRutaFicheroDestino)

                Else

                    If UnSecureReceiveZipFile(sRutaFicheroDestino, sRutaFicheroOrigen) Then
                        Generic.ServiceComponents.IOUtils.StartFile(sRutaFicheroDestino)
                    Else 'Si hay un error, mostramos mensaje de alerta
                        WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(KEY_ERROR_DESCARGA_FICHERO))
                    End If
                End If
            End If


        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Obtener una ruta temporal para el fichero y procederlo a abrir en la intranet 
    ''' </summary>
    Friend Sub ListViewVisado_DoubleClick()
        ' Same flow as ListView_DoubleClick, but for the visado list. That list holds one row per
        ' visado file rather than one per type, and uses the same sub-item layout. A row must be
        ' selected.
        Dim sNombreFichero As String = ""
        Dim sRutaFicheroOrigen As String
        Dim sRutaFicheroDestino As String
        Dim estructuraDocumental As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Dim sRutaTemporal As String

        Try


            'Cuando so visto, si subimos uno nuevo, sustituimos ese....
            If m_frmFormCFOTramitacion.ListViewVisado.SelectedItems(0).SubItems.Count > 1 Then
                sNombreFichero = m_frmFormCFOTramitacion.ListViewVisado.SelectedItems(0).SubItems(1).Text
                sRutaTemporal = m_frmFormCFOTramitacion.ListViewVisado.SelectedItems(0).SubItems(3).Text
            End If

            If sNombreFichero <> "" Then

                ' The same folder rule as in ListView_DoubleClick: an empty id_almacen in sub-item
                ' 3 selects the documentation folder, anything else selects the store folder.
                If sRutaTemporal = "" Then
                    sRutaFicheroOrigen = Path.Combine(m_sRutaDocumentacionServidor, sNombreFichero)
                Else
                    sRutaFicheroOrigen = Path.Combine(m_sRutaDocumentacionServidorAlmacen, sNombreFichero)
                End If
                If Not System.IO.Directory.Exists(m_sRutaDocumentacionCliente) Then System.IO.Directory.CreateDirectory(m_sRutaDocumentacionCliente)
                sRutaFicheroDestino = Path.Combine(m_sRutaDocumentacionCliente, sNombreFichero)
                sRutaFicheroDestino = Path.Combine(Application.StartupPath, sRutaFicheroDestino)

                estructuraDocumental = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                ' The size comparison lets a file already downloaded open at once. A size mismatch
                ' forces a new download that overwrites the local copy.
                If System.IO.File.Exists(sRutaFicheroDestino) _
                AndAlso Generic.ServiceComponents.IOUtils.GetSize(sRutaFicheroDestino) = estructuraDocumental.GetSizeFile(sRutaFicheroOrigen) Then

                    Generic.ServiceComponents.IOUtils.StartFile(sRutaFicheroDestino)

                Else

                    If UnSecureReceiveZipFile(sRutaFicheroDestino, sRutaFicheroOrigen) Then
                        Generic.ServiceComponents.IOUtils.StartFile(sRutaFicheroDestino)
                    Else 'Si hay un error, mostramos mensaje de alerta
                        WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(KEY_ERROR_DESCARGA_FICHERO))
                    End If
                End If

            End If
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Almacenar el precio actualizado referente a un CFO A Aparejadores
    ''' </summary>
    Friend Sub btnGuardarPrecio_Click()
        Try
            Dim doc As New ComponentesDeServidor.RegistroDocumental.Documento
            ' A negative price is ignored without a message. The form is not refreshed, so the
            ' value typed stays on screen whether or not it was saved.
            If m_frmFormCFOTramitacion.txtPrecio.DecimalNumber >= 0 Then
                doc.ActualizarCFOTramite(Nothing, m_iIdExpediente, m_iIdDocumento, m_frmFormCFOTramitacion.txtPrecio.DecimalNumber, -1, EstadoDeUsuario.UsuarioConectado)
            End If

        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Indicar si el documento supera la revisón correspondiente de los servicios técnicos del TORTAFEN 
    ''' </summary>
    Friend Sub MenuRevisionTORTAFEN()
        Dim objDoc As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim iOK_TORTAFEN As Integer
        Try
            ' The current state is taken from the label's visibility, which
            ' ComprobarMenuRevisionTORTAFEN sets from OK_Tortafen. The screen changes before
            ' the server calls, so if a call fails it shows the new state until the next
            ' Refrescar.
            If m_frmFormCFOTramitacion.labelConfirmacion.Visible Then
                ' 0 is the value sent to the server as OK_Tortafen when a review is withdrawn; 1
                ' below marks it as reviewed. ComprobarMenuRevisionTORTAFEN treats only 1 as
                ' reviewed.
                iOK_TORTAFEN = 0
                m_frmFormCFOTramitacion.labelConfirmacion.Visible = False
                m_frmFormCFOTramitacion.pictureConfirmacion.Visible = False
                m_frmFormCFOTramitacion.WinMenuRevisionTortafen.Text = Generic.Resources.ResourcesPool.GetString("TextRevisionTORTAFEN")
                ' Withdrawing the review removes the AceptadoTecnico document state; marking it
                ' adds that state back in the other branch.
                objDoc.BorraEstadoDocumento(m_iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AceptadoTecnico, New Object() {EstadoDeUsuario.UsuarioConectado})
            Else
                iOK_TORTAFEN = 1
                m_frmFormCFOTramitacion.labelConfirmacion.Visible = True
                m_frmFormCFOTramitacion.pictureConfirmacion.Visible = True
                m_frmFormCFOTramitacion.WinMenuRevisionTortafen.Text = Generic.Resources.ResourcesPool.GetString("TextQuitarRevisionTORTAFEN")
                objDoc.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AceptadoTecnico, New Object() {EstadoDeUsuario.UsuarioConectado})
            End If
            ' Both the document state and the OK_Tortafen flag in the procedure (trámite) row
            ' are written, because each is read in a different place. Each caller of
            ' ActualizarCFOTramite passes -1 in the slot it does not set: the price here, and
            ' the check flag in btnGuardarPrecio_Click.
            objDoc.ActualizarCFOTramite(Nothing, m_iIdExpediente, m_iIdDocumento, -1, iOK_TORTAFEN, EstadoDeUsuario.UsuarioConectado)
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Dropping the reference here only releases the local object; nothing is disposed
            ' explicitly.
            objDoc = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Solicitar un dimligencia de CFO
    ''' </summary>
    Friend Sub MenuSolicitarDiligencia()
        ' The checks run in a fixed order (professionals, diligence entity, mandatory files), and
        ' the first one that fails exits with a message. Only after all pass are the files copied
        ' if needed, the diligence requested on the server, the notice sent and the form
        ' refreshed. Finally restores the cursor, and it also runs on each Exit Sub.
        Dim objAviso As ComponentesDeServidor.Avisos.GestorAvisos
        Dim doc As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim dv As DataView
        Dim iIdEntidad As Integer
        Dim dSetProfesionales As DataSet
        Dim row As DataRow
        Dim objEstructuraDocumental As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Try
            m_frmFormCFOTramitacion.Cursor = Cursors.WaitCursor
            'Si no hay aparejadores, mensaje de error.
            dSetProfesionales = doc.DameProfesionalesDeDocumento(m_iIdExpediente, m_iIdDocumento)
            ' The request needs at least one row in the "Profesionales" table returned for the
            ' document.
            If dSetProfesionales.Tables("Profesionales").Rows.Count = 0 Then
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextFaltanAparejadores"))
                Exit Sub
            End If

            'Si no hay entidad de diligencia, salir y dar mensaje de error.
            If m_frmFormCFOTramitacion.ComboBoxEntidadDiligencia.SelectedValue = Nothing Then
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextFaltanDatos"))
                Exit Sub
            End If

            'Si faltan archivos obligatorios, salimos con arror.....
            dv = m_dtArchivos.DefaultView
            ' Every file type with Obligatorio_TORTAFEN = 1 needs at least one row in
            ' m_dtArchivos. A null flag means the type is not mandatory. The first missing
            ' type stops the request with a single message.
            For Each row In m_dtTiposArchivos.Rows
                'Obligatorio..Ppjo será el valor del campo obligatorio_tortafen.nota: el formulario no está paremetrizado para que un tipo sea obligatorio
                'en la intranet, si no en la extranet , y sin embargo si es necesario para el proceso se parametriza así.
                If Not row("Obligatorio_TORTAFEN") Is DBNull.Value AndAlso row("Obligatorio_TORTAFEN") = 1 Then
                    ' The filter is built by concatenating the numeric type id. For type 3 it
                    ' reads "Id_Tipo_Archivo_CFO = 3", and a count of 0 means no file of that
                    ' mandatory type was uploaded.
                    dv.RowFilter = "Id_Tipo_Archivo_CFO = " & row("Id_Tipo_Archivo_CFO")
                    If dv.Count = 0 Then
                        WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextFaltanArchivos"))
                        Exit Sub
                    End If
                End If
            Next

            'Comprobar si existen los archivos en la estructura documental, estos deben almacenarse físicamente en DOCUMENTACIÓN
            'Indicado por el Usuario, pero  con un mensaje de error.....
            If Not doc.ComprobarTratamientoFisicoDocumento(m_iIdExpediente, m_iIdDocumento) Then
                If Not PermisosUsuario.TienePermisosPara(Funcionalidades.GestionYRegistroDeDocumentos) _
                OrElse WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageActualizarDocumentacionCFOdesdeEstructuraDocumental"), MessageBoxButtons.OKCancel) = DialogResult.OK Then
                    doc.CopiarArchivosDeCfoDeEstructuraDocumentalADocumentacion(m_iIdExpediente, m_iIdDocumento, True)
                End If

            End If
            ' The server request comes before the notice, so a failure here means no email is
            ' generated.
            doc.SolicitarDiligenciaCFO(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
            iIdEntidad = m_frmFormCFOTramitacion.ComboBoxEntidadDiligencia.SelectedValue ' normalmente será 0 o -1.
            objAviso = New ComponentesDeServidor.Avisos.GestorAvisos()
            ' Sends the notice as an HTML email to the entity chosen in the combo, for this case
            ' file and document.
            objAviso.GeneraAvisoCanal(iIdEntidad, m_iIdExpediente,
                                      m_iIdDocumento, ComponentesDeServidor.Constantes.ETipoCanal.CorreoElectronico, ComponentesDeServidor.Constantes.ETipoFormatoAviso.HTML, CType(ID_PLANTILLA_AVISO_DILIGENCIA, ComponentesDeServidor.Constantes.ETipoSerie),
                                      ID_PLANTILLA_AVISO_DILIGENCIA, False, EstadoDeUsuario.UsuarioConectado)
            Refrescar()

            ' Set after Refrescar on purpose. InicializarControles inside Refrescar may enable
            ' this menu again, and this line keeps it disabled once a request has been made.
            m_frmFormCFOTramitacion.WinMenuSolicitarDiligencia.Enabled = False
        Catch exBusiness As Generic.ServiceComponents.BusinessException
            Throw exBusiness
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_frmFormCFOTramitacion.Cursor = Cursors.Default
            If objAviso IsNot Nothing Then objAviso = Nothing
            If doc IsNot Nothing Then doc = Nothing
            objEstructuraDocumental = Nothing
            dSetProfesionales = Nothing

        End Try
    End Sub


    ''' <summary>
    ''' Asks with a fixed Yes/No question, not a resource string. It copies only when the document's
    ''' files are not yet physically handled, and passes False as the last argument where
    ''' MenuSolicitarDiligencia passes True. No refresh follows, so the lists keep their previous
    ''' contents.
    ''' </summary>
    Friend Sub CopiarArchivosDeCfoDeEstructuraDocumentalADocumentacion()
        Dim objCfoDoc As New ComponentesDeServidor.RegistroDocumental.Documento
        Try
            If WinMsgForm.ShowQuestion("Copiaranse os arquivos .pdf da Estr. Documental á documentación cfo do documento. ¿Continuar?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                If Not objCfoDoc.ComprobarTratamientoFisicoDocumento(m_iIdExpediente, m_iIdDocumento) Then
                    objCfoDoc.CopiarArchivosDeCfoDeEstructuraDocumentalADocumentacion(m_iIdExpediente, m_iIdDocumento, False)
                End If
            End If

        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If objCfoDoc IsNot Nothing Then objCfoDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Eliminar el archivo físico y el de la BD seleccionado en el ListView de archivos asociadoa a CFO A Aparejadores
    ''' </summary>
    Friend Sub MenuEliminarArchivo()
        Dim objDoc As ComponentesDeServidor.RegistroDocumental.Documento
        Try

            'Formaremos la ruta del archivo a borrar físicamente.
            If m_iTipoFormato = ComponentesDeServidor.Constantes.TiposFormatos.Electronico Then
                If m_frmFormCFOTramitacion.ListViewArchivos.SelectedItems.Count > 0 Then
                    If m_frmFormCFOTramitacion.ListViewArchivos.SelectedItems(0).SubItems.Count > 1 Then
                        Dim sNombreFichero As String = m_frmFormCFOTramitacion.ListViewArchivos.SelectedItems(0).SubItems(1).Text
                        ' This cache path is combined only with m_sRutaDocumentacionCliente,
                        ' without the startup-folder step the double-click handlers apply.
                        Dim sRutaFicheroCliente As String = Path.Combine(m_sRutaDocumentacionCliente, sNombreFichero)


                        Dim sMensaje1 As String = Generic.Resources.ResourcesPool.GetString("TextSeguroEliminarPdf")
                        sMensaje1 = sMensaje1 & sNombreFichero & "?"
                        If WinMsgForm.ShowQuestion(sMensaje1, MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                            Dim dView As DataView = m_dtTiposArchivos.DefaultView
                            ' Sub-item 0 holds the type name, which is mapped back to its id
                            ' through a filter on Nombre. For a row showing "Solicitud", the
                            ' filter is "Nombre = 'Solicitud'" and dView(0) gives that type's id.
                            dView.RowFilter = "Nombre = '" & m_frmFormCFOTramitacion.ListViewArchivos.SelectedItems(0).SubItems(0).Text & "'"
                            Dim iTipoArchivo As Integer = dView(0)("Id_Tipo_Archivo_CFO")
                            dView = m_dtArchivos.DefaultView
                            dView.RowFilter = "Id_Tipo_Archivo_CFO = " & iTipoArchivo
                            ' Takes the first file of the type in view order. That is the same row
                            ' CargarListViewArchivos shows for the type, so the file deleted is
                            ' the one displayed.
                            Dim iIdFichero As Integer = dView(0)("Id_Archivo")
                            objDoc = New ComponentesDeServidor.RegistroDocumental.Documento
                            ' The server record and file are deleted first. The local cached copy
                            ' is removed only after that call returns without an exception.
                            objDoc.EliminarArchivoCategoria(Nothing, iIdFichero, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.ArchivosCFO, EstadoDeUsuario.UsuarioConectado)

                            If System.IO.File.Exists(sRutaFicheroCliente) Then System.IO.File.Delete(sRutaFicheroCliente)
                            'Debemos de borrar el archivo seleccionado de la BD y del servidor  
                            FormCFOTramitacion_Load()
                        End If
                    End If
                End If
            Else
                WinMsgForm.ShowError("non se permite en Documento digital")
            End If
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If objDoc IsNot Nothing Then objDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing, and shows no message, unless Documento_CertificacionesRealizadas is true. When
    ''' the flag is true, the form reloads at the end even if nothing was selected or the user
    ''' cancelled.
    ''' </summary>
    Friend Sub MenuEliminarArchivoVisado()
        Dim objDoc As ComponentesDeServidor.RegistroDocumental.Documento
        Try
            'Si está visdo el documento, se permite subir un nuevo fichero
            If CBool(m_dSetDatosDocumento.Tables("Documento").Rows(0)("Documento_CertificacionesRealizadas")) Then
                'Formaremos la ruta del archivo a borrar físicamente.
                If m_frmFormCFOTramitacion.ListViewVisado.SelectedItems.Count > 0 Then
                    If m_frmFormCFOTramitacion.ListViewVisado.SelectedItems(0).SubItems.Count > 1 Then
                        Dim sNombreFichero As String = m_frmFormCFOTramitacion.ListViewVisado.SelectedItems(0).SubItems(1).Text
                        Dim sRutaFicheroCliente As String = Path.Combine(m_sRutaDocumentacionCliente, sNombreFichero)


                        Dim sMensaje1 As String = Generic.Resources.ResourcesPool.GetString("TextSeguroEliminarPdf")
                        sMensaje1 = sMensaje1 & sNombreFichero & "?"
                        If WinMsgForm.ShowQuestion(sMensaje1, MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                            Dim dView As DataView = m_dtTiposArchivos.DefaultView
                            dView.RowFilter = "Nombre = '" & m_frmFormCFOTramitacion.ListViewVisado.SelectedItems(0).SubItems(0).Text & "'"
                            Dim iTipoArchivo As Integer = dView(0)("Id_Tipo_Archivo_CFO")
                            dView = m_dtArchivos.DefaultView
                            dView.RowFilter = "Id_Tipo_Archivo_CFO = " & iTipoArchivo
                            ' The visado list has one row per file, built from the same filter in
                            ' the same order. So the selected row index n picks the nth file of
                            ' the visado type; for example, the second row selects dView(1).
                            Dim iIdFichero As Integer = dView(m_frmFormCFOTramitacion.ListViewVisado.SelectedIndices(0))("Id_Archivo")
                            objDoc = New ComponentesDeServidor.RegistroDocumental.Documento
                            ' Visado files are removed with EliminarCFOArchivo, not
                            ' EliminarArchivoCategoria as in the files list.
                            objDoc.EliminarCFOArchivo(iIdFichero, EstadoDeUsuario.UsuarioConectado)
                            If System.IO.File.Exists(sRutaFicheroCliente) Then System.IO.File.Delete(sRutaFicheroCliente)
                        End If
                    End If
                End If
                FormCFOTramitacion_Load()
            End If
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If objDoc IsNot Nothing Then objDoc = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Pasar al formulario que muestra las propiedades del Expediente al que pertenece el documento
    ''' </summary>
    Friend Sub MenuIrAExpediente()
        Try
            Dim frm As New FormExpediente(m_iIdExpediente)
            ' The host handling FormShow decides how the case-file form is opened; this class only
            ' creates it.
            RaiseEvent FormShow(frm, True)
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Ir al formulario de las propiedades del documento asociado al Código de Fin de Obra
    ''' </summary>
    Friend Sub MenuIrADocumento()
        Try
            Dim frm As New FormDocumentos(m_iIdExpediente, m_iIdDocumento)
            RaiseEvent FormShow(frm, True)
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The compendium is fetched from the server on every call and written to a new file in the
    ''' temporary folder, so an emptied temporary folder does not stop it opening.
    ''' </summary>
    Friend Sub MenuVerCompendio()
        'Llamar al método que crea el archivo compendio por si se borra la carpeta temporal vuelva a crearse.
        Dim doc As ComponentesDeServidor.RegistroDocumental.Documento
        Try
            m_frmFormCFOTramitacion.Cursor = Cursors.WaitCursor
            'RECUPERAMOS LA CARPETA TEMPORAL (SI NO EXISTE Y SE ABRE EL FICHERO NO SE DA UN ERROR CONTROLADO)
            Dim sRutaCarpeta As String = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_TEMPORALES)
            If Not System.IO.Directory.Exists(sRutaCarpeta) Then System.IO.Directory.CreateDirectory(sRutaCarpeta)

            ' The file name is the current tick count plus ".pdf", such as
            ' "638100000000000000.pdf", so each call writes a new file instead of reusing a
            ' possibly open one.
            sRutaCarpeta = Path.Combine(sRutaCarpeta, CStr(Now.Ticks) & EXTENSION_FICHERO_PDF)
            If System.IO.File.Exists(sRutaCarpeta) Then
                System.IO.File.Delete(sRutaCarpeta)
            End If
            doc = New ComponentesDeServidor.RegistroDocumental.Documento
            Dim arrbytCompendio As Byte() = doc.GetCompendioCFO(m_iIdExpediente, m_iIdDocumento)
            ' When the server returns Nothing, no file is written or opened and no message is
            ' shown.
            If arrbytCompendio IsNot Nothing Then

                Dim strWriter As New System.IO.FileStream(sRutaCarpeta, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                If arrbytCompendio IsNot Nothing Then
                    ' The whole array is written in one call and the stream is closed right away,
                    ' so the file is complete before StartFile opens it.
                    strWriter.Write(arrbytCompendio, 0, arrbytCompendio.Length)
                    strWriter.Close()
                End If
                If System.IO.File.Exists(sRutaCarpeta) Then Generic.ServiceComponents.IOUtils.StartFile(sRutaCarpeta)
            End If
            m_frmFormCFOTramitacion.Cursor = Cursors.Default
        Catch exSaved As Generic.Log.LogSavedException
            m_frmFormCFOTramitacion.Cursor = Cursors.Default
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            m_frmFormCFOTramitacion.Cursor = Cursors.Default
            Throw New Generic.Log.LogSavedException
        Finally
            If Not doc Is Nothing Then doc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Refrescar el formulario. Se llamará a estosmétodos:
    ''' 
    ''' CargarDatosCFO: Recuperar los datos referentes al CFO de la BD
    ''' InicializarControles: Dejar los controles desbloqueados segun los permisos existentes
    ''' ComprobarMenuVisado:Habilitar o no el menú para subir archivo visado al ListView de Visados.
    ''' CargarCheckListArchivos: Cargar los tipos de archivos correspondientes a CFO y marcarlos si estan seleccionados.
    ''' CargarListViewArchivos: Cargar los archivos de cada uno de los tipos de Archivos de CFO.
    ''' CargarCombos: Cargar los combos referentes a Entidad de Diligencia, sus estados y la entidad de trámite.
    ''' </summary>
    Friend Sub Refrescar()
        ' Order matters here. CargarDatosCFO fills the tables that every later step reads.
        ' InicializarControles empties the three file lists before CargarListViewArchivos fills
        ' them, and sets the combos to view mode before CargarCombos binds them.
        Try
            CargarDatosCFO()
            InicializarControles()
            ComprobarMenuVisado()
            CargarCheckListArchivos()
            CargarListViewArchivos()
            CargarCombos()
            ComprobarMenuRevisionTORTAFEN()
            ComprobarMenuIncidencias()
            ComprobarInfoModificados()
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Imprimir Pegatina (Solo si habia visado en el expediente, y era el CFO Urbanistico)
    ''' </summary>
    Friend Sub Pegatina()
        ' Prints only when the case file has an earlier CFO document (an id greater than 0).
        ' Otherwise it returns quietly.
        Dim opConfiguracion As InformesEImpresion.FormConfiguracionImpresion
        Dim opContenidoImprimible As InformesEImpresion.ContenidoImprimible
        Dim opImpresionUtilidades As InformesEImpresion.UtilidadesImpresion
        Dim objDoc As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim iIdDocAnterior As Integer

        Dim dtConsulta As New DataTable
        Try
            dtConsulta = New DataTable
            iIdDocAnterior = Utilidades.DameIdDocumentodeAnteriorCFOEnExpediente(m_iIdExpediente, m_iIdDocumento)
            If iIdDocAnterior > 0 Then
                opContenidoImprimible = New InformesEImpresion.ContenidoImprimible
                opImpresionUtilidades = New InformesEImpresion.UtilidadesImpresion

                ' One-row table carrying the case-file code, the earlier document's visado date
                ' and its id, which is handed to the printable-content builder.
                dtConsulta = New DataTable
                dtConsulta.Columns.Add("Expediente_Codigo")
                dtConsulta.Columns.Add("Fecha_Visado_Documento_Anterior")
                dtConsulta.Columns.Add("Id_Documento_Anterior")
                ' Needs at least one row from ComprobarVisado for the earlier document. An empty
                ' result raises an error that ends up logged and rethrown.
                Dim dFechaVisado As Date = objDoc.ComprobarVisado(m_iIdExpediente, iIdDocAnterior).Rows(0)("fecha_visado")
                dtConsulta.Rows.Add(m_sCodExpediente, dFechaVisado, iIdDocAnterior)


                opContenidoImprimible = opImpresionUtilidades.ConfigurarContenidoImprimibleCertificadoModificado(Nothing, opContenidoImprimible, m_iIdExpediente, m_iIdDocumento, dtConsulta.Rows(0))
                If opContenidoImprimible.dSetContenido IsNot Nothing Then
                    'Crear formulario para pegatina ( Parámetro, 1 hoja; 2 una pegatina)
                    opConfiguracion = New InformesEImpresion.FormConfiguracionImpresion(2, opContenidoImprimible, EstadoDeUsuario.IdEntidadUsuario, EstadoDeUsuario.CodigoDelegacion)
                    ' Shown through the form's OnFormShow, not through this class's FormShow
                    ' event.
                    m_frmFormCFOTramitacion.OnFormShow(opConfiguracion, True)
                End If

            End If
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Opens the documentation browser for this document. The title is the translated text plus
    ''' "code,id", and the subfolder is "code\id\cfo". For code "E12" and document 5, that gives
    ''' "E12\5\cfo".
    ''' </summary>
    Friend Sub MenuDocumentacion()
        Dim frm As FormDocumentacion
        Dim objEntidad As ComponentesDeServidor.Entidad
        Try
            objEntidad = New ComponentesDeServidor.Entidad
            Dim sRutaDocumentos As String = objEntidad.GetPathConfig("DocumentacionDocumentos")
            Dim sRutaDescargada As String = Configuration.ConfigurationSettings.AppSettings.Get("DocumentacionDescargadaDocumentos")
            frm = New FormDocumentacion(Generic.Resources.ResourcesPool.GetString("TextDocumentacionAsociada") + " " + m_sCodExpediente + "," + m_iIdDocumento.ToString, sRutaDocumentos, sRutaDescargada, m_sCodExpediente + "\" + m_iIdDocumento.ToString + "\cfo")
            RaiseEvent FormShow(frm, True)
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            objEntidad = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Opens the manual-notices form for this document with series -1, receivers Otros and the
    ''' Electronico format, passing the title type and delegation ids received by the constructor.
    ''' </summary>
    Friend Sub MenuAvisos()
        Try
            Dim frm As New Avisos.FormAvisosManuales(m_sCodExpediente + "," + m_iIdDocumento.ToString, m_iIdExpediente, m_iIdDocumento, CType(-1, ComponentesDeServidor.Constantes.ETipoSerie), ComponentesDeServidor.Constantes.EReceptoresAvisosManuales.Otros, ComponentesDeServidor.Constantes.TiposFormatos.Electronico, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
            RaiseEvent FormShow(frm, True)
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' When the document is not already in the enCorreccion state, adds that state and the
    ''' Entregado workflow step. In every case it then records a diligence with status Emitida,
    ''' entity 0 and a fixed observation, and refreshes.
    ''' </summary>
    Friend Sub PonerEnTramite()
        Dim objDoc As ComponentesDeServidor.RegistroDocumental.Documento
        Try
            objDoc = New ComponentesDeServidor.RegistroDocumental.Documento
            If Not objDoc.ComprobarEstados(m_iIdExpediente, m_iIdDocumento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.enCorreccion) Then
                objDoc.InsertarEstadoDocumento(Nothing, m_iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.enCorreccion, New Object() {EstadoDeUsuario.UsuarioConectado})
                objDoc.InsertarObjetoProceso(m_iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Entregado, New Object() {EstadoDeUsuario.UsuarioConectado})
            End If
            ' This observation text is what MenuVerObservaciones later shows for a diligence
            ' created this way.
            objDoc.InsertarCFODiligencia(Nothing, m_iIdExpediente, m_iIdDocumento, 0, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Emitida, "CFO tramitado con plataforma antigua", EstadoDeUsuario.UsuarioConectado)
            Refrescar()
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not objDoc Is Nothing Then objDoc = Nothing
        End Try
    End Sub

#Region " MenuIncidencias "

    ''' <summary>
    ''' Opens the incidences form for this document. When that form closes, RefrescarMenuIncidencias
    ''' runs, so the incidences link colour and icon reflect any changes made there.
    ''' </summary>
    Friend Sub MuestraIncidenciasNuevo()
        Dim frmIncidencias As FormIncidenciasDocumentoNuevo
        Try

            frmIncidencias = New FormIncidenciasDocumentoNuevo(m_iIdExpediente, m_iIdDocumento, ComponentesDeServidor.Constantes.TiposFormatos.Electronico, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
            frmIncidencias.CodigoDocumento = m_sCodExpediente
            AddHandler frmIncidencias.Closed, AddressOf RefrescarMenuIncidencias
            RaiseEvent FormShow(frmIncidencias, True)

        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Subir el archivo visado del documento (solo si tiene las certificaciones realizadas)
    ''' </summary>
    Friend Sub SubirArchivoVisado()
        ' The visado menu is enabled by Documento_AprobadoTecnico in ComprobarMenuVisado, but
        ' uploading also requires Documento_CertificacionesRealizadas, checked here.
        Try
            If CBool(m_dSetDatosDocumento.Tables("Documento").Rows(0)("Documento_CertificacionesRealizadas")) Then
                Dim openFile As New OpenFileDialog
                openFile.Multiselect = False
                openFile.RestoreDirectory = True
                ' PDF and ZIP files are both offered. GetBytesFromPdf reads any file's bytes, so
                ' either type is uploaded unchanged as a Visado file.
                openFile.Filter = "Ficheros pdf (*.pdf)|*.pdf|zip|*.zip"
                If openFile.ShowDialog = DialogResult.OK Then
                    m_frmFormCFOTramitacion.Cursor = Cursors.WaitCursor
                    Dim doc As ComponentesDeServidor.RegistroDocumental.Documento
                    Dim arrbytArchivo As Byte() = GetBytesFromPdf(openFile.FileName)
                    doc = New ComponentesDeServidor.RegistroDocumental.Documento
                    doc.AsociarArchivoCFOTramite(Nothing, m_iIdExpediente, m_iIdDocumento, ComponentesDeServidor.Constantes.TiposArchivosCFO.Visado, arrbytArchivo,
                                                 Generic.ServiceComponents.IOUtils.GetFileNameFromPath(openFile.FileName), EstadoDeUsuario.UsuarioConectado)
                    Refrescar()
                    m_frmFormCFOTramitacion.Cursor = Cursors.Default
                End If
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextDocumentoNoSellado"))
            End If
        Catch exSaved As Generic.Log.LogSavedException
            m_frmFormCFOTramitacion.Cursor = Cursors.Default
            Throw exSaved
        Catch ex As Exception
            m_frmFormCFOTramitacion.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Mostrar las observaciones de la diligencia emitida
    ''' </summary>
    Friend Sub MenuVerObservaciones()
        Try
            ' Reads the first row of the dataset's "cfo_diligencias" table. An empty observation
            ' shows a message instead of the window.
            If m_dSetDatosDocumento.Tables("cfo_diligencias").Rows(0)("Observaciones") <> "" Then
                Dim frmInformacion As New Generic.UtilityForms.FormInformacion("Observaciones sobre diligencia emitida", CStr(m_dSetDatosDocumento.Tables("cfo_diligencias").Rows(0)("Observaciones")))
                frmInformacion.ShowCheck = False
                frmInformacion.ShowIcon = True
                ' The information window is shown without modality, with a fixed height of 350 and
                ' only the accept button.
                frmInformacion.Height = 350
                frmInformacion.ShowCancel = False
                frmInformacion.ChangeColor()
                frmInformacion.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                frmInformacion.Show()
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextNoHayObservaciones"))
            End If
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Denegar la diligencia solicitada
    ''' </summary>
    Friend Sub MenuDenegarDiligencia()
        Dim objDoc As ComponentesDeServidor.RegistroDocumental.Documento
        Try
            objDoc = New ComponentesDeServidor.RegistroDocumental.Documento
            ' Denies the request on the server with no confirmation, then reloads so the menus
            ' follow the new diligence status.
            objDoc.DenegarDiligenciaAdministracion(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
            Refrescar()
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            objDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Eliminar la solicitud de diligencia
    ''' </summary>
    Friend Sub MenuEliminarSolicitud()
        Dim objDoc As ComponentesDeServidor.RegistroDocumental.Documento
        Try
            objDoc = New ComponentesDeServidor.RegistroDocumental.Documento
            ' Deletes the diligence request without asking. After the reload the diligence row is
            ' gone, so InicializarControles enables the request and upload controls again when the
            ' other conditions allow it.
            objDoc.EliminarSolicitudDiligenciaAdministracion(m_iIdExpediente, m_iIdDocumento)
            Refrescar()
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            objDoc = Nothing
        End Try
    End Sub

#Region " Private Functions "
    ''' <summary>
    ''' Carga los datos de las rutas temporales
    ''' </summary>
    Private Sub CargarRutas()
        Try
            ' Worked example: with the CFO folder setting "cfo", code "E12" and document 5, the
            ' relative part is "E12\5\cfo". The server folder becomes the documents root +
            ' "E12\5\cfo\", and the store folder is built the same way from the store root.
            Dim sCarpetaDocumentacionCFO As String = Configuration.ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionCFO")
            Dim objEntidad As New ComponentesDeServidor.Entidad
            Dim sRutaDocumentos As String = objEntidad.GetPathConfig("DocumentacionDocumentos")
            Dim sRutaAlmacen As String = objEntidad.GetPathConfig("DocumentacionalmacenDocumentos")
            Dim sRutaDescargada As String = Configuration.ConfigurationSettings.AppSettings.Get("DocumentacionDescargadaDocumentos")
            ' Path.Combine receives the document id converted to text, so the case-file code
            ' becomes the parent folder of the document folder.
            Dim sRutaFicheroExpDoc As String = Path.Combine(m_sCodExpediente, m_iIdDocumento)
            sRutaFicheroExpDoc = Path.Combine(sRutaFicheroExpDoc, sCarpetaDocumentacionCFO)

            'Obtenemos la ruta de la documentación
            m_sRutaDocumentacionServidor = Path.Combine(sRutaDocumentos, sRutaFicheroExpDoc) & "\"
            'Ruta con Almacen.
            m_sRutaDocumentacionServidorAlmacen = Path.Combine(sRutaAlmacen, sRutaFicheroExpDoc) & "\"
            'Obtenemos la ruta de la documentación descargada en el cliente
            m_sRutaDocumentacionCliente = Path.Combine(Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionDescargadaDocumentos"), sRutaFicheroExpDoc) & "\"
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Inizializar los controles para poder modificar o no segun los casos.
    ''' </summary>
    Private Sub InicializarControles()
        ' Resets the lists and then enables or disables controls from three inputs: the procedure
        ' type, the document's server states, and the status of the first diligence row. It also
        ' fills the date, price and flag controls from that diligence and from the procedure row.
        Try
            'Vaciar ListViews   
            m_frmFormCFOTramitacion.ListViewArchivos.Items.Clear()
            m_frmFormCFOTramitacion.ListViewDiligencia.Items.Clear()
            m_frmFormCFOTramitacion.ListViewVisado.Items.Clear()
            ' The three combos always start read-only; nothing in this class switches them to edit
            ' mode.
            m_frmFormCFOTramitacion.ComboBoxEntidadTramite.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmFormCFOTramitacion.ComboBoxEntidadDiligencia.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmFormCFOTramitacion.ComboBoxEstadoDiligencia.ChangeDisplayMode(Gui.DisplayModes.View)
            'SEGUN PERMISOS
            If PermisosUsuario.TienePermisosPara(Funcionalidades.GestionYRegistroDeDocumentos) Then
                m_frmFormCFOTramitacion.WinMenuDenegarDiligencia.Enabled = False
                m_frmFormCFOTramitacion.WinMenuEliminarSolicitud.Enabled = False
            End If

            If m_iTipoTramitacion = FormCFOTramitacion.TiposTramitacionCFO.Tramite Then
                Dim objDoc As New ComponentesDeServidor.RegistroDocumental.Documento
                ' Once the document reaches the Correcta state, the Else branch locks uploads, the
                ' request and put-in-procedure.
                If Not objDoc.ComprobarEstados(m_iIdExpediente, m_iIdDocumento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Correcta) Then 'Si se da el estado validado o superior ya no se pueden tocar.
                    If objDoc.ComprobarTratamientoFisicoDocumento(m_iIdExpediente, m_iIdDocumento) Then
                        ' Files already handled physically: editing is open when there is no
                        ' diligence or it was denied. For example, status Denegada re-enables
                        ' upload and request; any other status locks them.
                        If (m_dtDiligencia Is Nothing OrElse m_dtDiligencia.Rows.Count = 0 OrElse m_dtDiligencia.Rows(0)("Id_Estatus_Diligencia") = ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Denegada) Then
                            'Diligencia no iniciada o denegada.
                            m_frmFormCFOTramitacion.WinMenuSolicitarDiligencia.Enabled = True
                            m_frmFormCFOTramitacion.GroupBoxSubidaArchivos.enabled = True
                            m_frmFormCFOTramitacion.WinMenuEliminarArchivoTramite.Enabled = True
                            m_frmFormCFOTramitacion.checkedListTiposArchivos.Enabled = True
                            m_frmFormCFOTramitacion.btnSubirArchivos.Enabled = True
                        Else
                            m_frmFormCFOTramitacion.WinMenuSolicitarDiligencia.Enabled = False
                            m_frmFormCFOTramitacion.GroupBoxSubidaArchivos.enabled = False
                            m_frmFormCFOTramitacion.WinMenuEliminarArchivoTramite.Enabled = False
                            m_frmFormCFOTramitacion.checkedListTiposArchivos.Enabled = False
                            m_frmFormCFOTramitacion.btnSubirArchivos.Enabled = False
                        End If
                    Else
                        ' Files not handled physically: the same rule applies, but the document
                        ' must also be in the DocFirmadoEnConforme state.
                        If objDoc.ComprobarEstados(m_iIdExpediente, m_iIdDocumento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.DocFirmadoEnConforme) AndAlso (m_dtDiligencia Is Nothing OrElse m_dtDiligencia.Rows.Count = 0 OrElse m_dtDiligencia.Rows(0)("Id_Estatus_Diligencia") = ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Denegada) Then
                            'Diligencia no iniciada o denegada.
                            m_frmFormCFOTramitacion.WinMenuSolicitarDiligencia.Enabled = True
                            m_frmFormCFOTramitacion.GroupBoxSubidaArchivos.enabled = True
                            m_frmFormCFOTramitacion.WinMenuEliminarArchivoTramite.Enabled = True
                            m_frmFormCFOTramitacion.checkedListTiposArchivos.Enabled = True
                            m_frmFormCFOTramitacion.btnSubirArchivos.Enabled = True
                        Else
                            m_frmFormCFOTramitacion.WinMenuSolicitarDiligencia.Enabled = False
                            m_frmFormCFOTramitacion.GroupBoxSubidaArchivos.enabled = False
                            m_frmFormCFOTramitacion.WinMenuEliminarArchivoTramite.Enabled = False
                            m_frmFormCFOTramitacion.checkedListTiposArchivos.Enabled = False
                            m_frmFormCFOTramitacion.btnSubirArchivos.Enabled = False
                        End If
                    End If

                    ' With a diligence row, its request can be deleted and put-in-procedure is
                    ' off. Without one, put-in-procedure is offered so the CFO can be recorded as
                    ' already handled.
                    If m_dtDiligencia IsNot Nothing AndAlso m_dtDiligencia.Rows.Count > 0 Then
                        m_frmFormCFOTramitacion.WinMenuEliminarSolicitud.Enabled = True
                        m_frmFormCFOTramitacion.WinMenuPonerEnTramite.Enabled = False
                    Else
                        m_frmFormCFOTramitacion.WinMenuPonerEnTramite.Enabled = True
                    End If
                Else
                    m_frmFormCFOTramitacion.WinMenuSolicitarDiligencia.Enabled = False
                    m_frmFormCFOTramitacion.GroupBoxSubidaArchivos.enabled = False
                    m_frmFormCFOTramitacion.WinMenuEliminarArchivoTramite.Enabled = False
                    m_frmFormCFOTramitacion.checkedListTiposArchivos.Enabled = False
                    m_frmFormCFOTramitacion.btnSubirArchivos.Enabled = False
                    m_frmFormCFOTramitacion.WinMenuPonerEnTramite.Enabled = False

                End If
                ' Observations can be viewed only when the diligence status is Emitida.
                If m_dtDiligencia IsNot Nothing AndAlso m_dtDiligencia.Rows.Count > 0 AndAlso m_dtDiligencia.Rows(0)("Id_Estatus_Diligencia") = ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Emitida Then
                    m_frmFormCFOTramitacion.WinMenuVerObservaciones.Enabled = True
                Else
                    m_frmFormCFOTramitacion.WinMenuVerObservaciones.Enabled = False
                End If

                'gestion del precio
                m_frmFormCFOTramitacion.labelPrecio.Visible = False
                m_frmFormCFOTramitacion.txtPrecio.Visible = False
                m_frmFormCFOTramitacion.txtPrecio.DecimalNumber = 0
                m_frmFormCFOTramitacion.btnGuardarPrecio.Visible = False
                If m_dtDiligencia IsNot Nothing AndAlso m_dtDiligencia.Rows.Count > 0 Then
                    If m_dtDiligencia.Rows(0)("Id_Estatus_Diligencia") = ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.Emitida Then
                        If m_dtTramite IsNot Nothing AndAlso m_dtTramite.Rows.Count > 0 AndAlso m_dtTramite.Rows(0)("Precio") IsNot DBNull.Value Then
                            m_frmFormCFOTramitacion.labelPrecio.Visible = True
                            'SEGUN PERMISOS
                            If PermisosUsuario.TienePermisosPara(Funcionalidades.GestorEconomico) Then
                                m_frmFormCFOTramitacion.txtPrecio.ChangeDisplayMode(Gui.DisplayModes.Edit)
                                m_frmFormCFOTramitacion.btnGuardarPrecio.Visible = True
                            Else
                                m_frmFormCFOTramitacion.txtPrecio.ChangeDisplayMode(Gui.DisplayModes.View)
                            End If
                            m_frmFormCFOTramitacion.txtPrecio.Visible = True
                            m_frmFormCFOTramitacion.txtPrecio.DecimalNumber = m_dtTramite.Rows(0)("Precio")
                        End If
                    End If
                End If

            Else 'Cuando sea un C.F.O Planeamiento no tenemos opcion a ninguno de estos botones.
                m_frmFormCFOTramitacion.WinMenuSolicitarDiligencia.Enabled = False
                m_frmFormCFOTramitacion.GroupBoxSubidaArchivos.enabled = False
                m_frmFormCFOTramitacion.WinMenuEliminarArchivoTramite.Enabled = False
                m_frmFormCFOTramitacion.checkedListTiposArchivos.Enabled = False
                m_frmFormCFOTramitacion.btnSubirArchivos.Enabled = False
            End If


            'Se inicializan visibles o no si hay fecha Solicitud
            m_frmFormCFOTramitacion.labelFechaSolicitud.Visible = False
            m_frmFormCFOTramitacion.dtpFechaSolicitud.Visible = False
            m_frmFormCFOTramitacion.labelFechaEmision.Visible = False
            m_frmFormCFOTramitacion.dtpFechaEmision.Visible = False
            m_frmFormCFOTramitacion.chkUtilizada.Visible = False
            m_frmFormCFOTramitacion.chkDelegada.Visible = False


            ' The title is reset to the plain text first and gets the request date appended only
            ' when there is one, so an earlier date does not stay on it after a reload.
            m_frmFormCFOTramitacion.GroupBoxTramite.text = Generic.Resources.ResourcesPool.GetString("TextTramiteCFO")
            If Not m_dtDiligencia Is Nothing AndAlso m_dtDiligencia.Rows.Count > 0 Then
                If m_dtDiligencia.Rows(0)("Fecha_Solicitada") IsNot DBNull.Value Then
                    m_frmFormCFOTramitacion.labelFechaSolicitud.Visible = True
                    m_frmFormCFOTramitacion.dtpFechaSolicitud.Visible = True
                    m_frmFormCFOTramitacion.dtpFechaSolicitud.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmFormCFOTramitacion.dtpFechaSolicitud.Value = m_dtDiligencia.Rows(0)("Fecha_Solicitada")
                    m_frmFormCFOTramitacion.dtpFechaSolicitud.Text = m_dtDiligencia.Rows(0)("Fecha_Solicitada")
                    m_frmFormCFOTramitacion.GroupBoxTramite.text = Generic.Resources.ResourcesPool.GetString("TextTramiteCFO") + " a " + CStr(m_frmFormCFOTramitacion.dtpFechaSolicitud.Value)
                End If

                If m_dtDiligencia.Rows(0)("Fecha_Diligenciada") IsNot DBNull.Value Then
                    m_frmFormCFOTramitacion.labelFechaEmision.Visible = True
                    m_frmFormCFOTramitacion.dtpFechaEmision.Visible = True
                    m_frmFormCFOTramitacion.dtpFechaEmision.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmFormCFOTramitacion.dtpFechaEmision.Value = m_dtDiligencia.Rows(0)("Fecha_Diligenciada")
                    m_frmFormCFOTramitacion.dtpFechaEmision.Text = m_dtDiligencia.Rows(0)("Fecha_Diligenciada")
                End If
                m_frmFormCFOTramitacion.chkUtilizada.Visible = True
                m_frmFormCFOTramitacion.chkDelegada.Visible = True
                If m_dtDiligencia.Rows(0)("Utilizada") IsNot DBNull.Value Then
                    ' Only the value 1 checks the box; null or any other number leaves it
                    ' unchecked. Delegada below follows the same rule.
                    m_frmFormCFOTramitacion.chkUtilizada.Checked = CBool(m_dtDiligencia.Rows(0)("Utilizada") = 1)
                Else
                    m_frmFormCFOTramitacion.chkUtilizada.Checked = False
                End If
                If m_dtDiligencia.Rows(0)("Delegada") IsNot DBNull.Value Then
                    m_frmFormCFOTramitacion.chkDelegada.Checked = CBool(m_dtDiligencia.Rows(0)("Delegada") = 1)
                Else
                    m_frmFormCFOTramitacion.chkDelegada.Checked = False
                End If
            End If

        Catch exSaved As Generic.Log.LogSavedException

            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Carga los combos
    ''' </summary>
    Private Sub CargarCombos()
        Try
            Dim objEntidad As New ComponentesDeServidor.Entidad
            ' The list for both entity combos starts with the organisms of type
            ' ColegiosAparejadores; the TORTAFEN organism is then appended to it.
            Dim dSetOrganismos As DataSet = objEntidad.dSetGetOrganismosSegunTipo(ComponentesDeServidor.Constantes.TiposOrganismos.ColegiosAparejadores)

            'AÑADIMOS A TORTAFEN:
            Dim objOrganismo As New ComponentesDeServidor.Entidades.Organismo
            Dim dSetOrg As DataSet = objOrganismo.GetOrganismo(ID_ENTIDAD_TORTAFEN)
            ' The TORTAFEN organism is added to the local list only; it is not saved. Columns
            ' 3 and 4 are filled by position, so this depends on the column order the server
            ' returns.
            Dim l_DataRow As DataRow = dSetOrganismos.Tables(0).NewRow
            ' GetOrganismo must return at least one row for id 0, otherwise this line fails and
            ' the whole refresh is logged and rethrown.
            l_DataRow("Id_Entidad") = dSetOrg.Tables(0).Rows(0)("Id_Entidad")
            l_DataRow("Nombre") = dSetOrg.Tables(0).Rows(0)("Nombre")
            l_DataRow("id_tipo_organismo") = dSetOrg.Tables(0).Rows(0)("id_tipo_organismo")
            l_DataRow(3) = Now
            l_DataRow(4) = "sa"
            dSetOrganismos.Tables(0).Rows.Add(l_DataRow)

            'Cargar el Combo de Entidades Diligencia
            With m_frmFormCFOTramitacion.ComboBoxEntidadDiligencia
                ' The DataSource is cleared before Items.Clear, because a WinForms list cannot
                ' change its Items collection while it is data-bound.
                .DataSource = Nothing
                .Items.Clear()
                .DataSource = dSetOrganismos.Tables(0)

                ' Column 1 is shown and column 0 is the value, so this depends on the server
                ' returning the name second and the entity id first.
                .DisplayMember = dSetOrganismos.Tables(0).Columns(1).ColumnName
                .ValueMember = dSetOrganismos.Tables(0).Columns(0).ColumnName
                ' An existing diligence selects its entity. Otherwise the server supplies the case
                ' file's default association, so a new request starts with it preselected.
                If Not m_dtDiligencia Is Nothing AndAlso m_dtDiligencia.Rows.Count > 0 Then
                    'Valor del combo
                    .SelectedValue = m_dtDiligencia.Rows(0)("Id_Entidad_Diligencia")
                Else
                    Dim objDoc As New ComponentesDeServidor.RegistroDocumental.Documento
                    .SelectedValue = objDoc.GetColegioAparejadoresExpediente(m_iIdExpediente)
                End If
            End With

            'Cargar el Combo de Entidades Trámite
            With m_frmFormCFOTramitacion.ComboBoxEntidadTramite
                .DataSource = Nothing
                .Items.Clear()
                .DataSource = dSetOrganismos.Tables(0)

                .DisplayMember = dSetOrganismos.Tables(0).Columns(1).ColumnName
                .ValueMember = dSetOrganismos.Tables(0).Columns(0).ColumnName
                If Not m_dtTramite Is Nothing AndAlso m_dtTramite.Rows.Count > 0 Then
                    'Valor del combo
                    .SelectedValue = m_dtTramite.Rows(0)("Id_Entidad_Tramite")
                Else
                    ' With no procedure row, 0 is preselected, which is the same id as
                    ' ID_ENTIDAD_TORTAFEN.
                    .SelectedValue = 0
                End If
            End With

            'Cargar el Combo de Estados de diligencia.. porSeleccionado
            With m_frmFormCFOTramitacion.ComboBoxEstadoDiligencia
                .DataSource = Nothing
                .Items.Clear()
                ' Bound to the status types; with no diligence row, 0 is preselected.
                .DataSource = m_dtTiposEstatusDiligencia

                .DisplayMember = m_dtTiposEstatusDiligencia.Columns(1).ColumnName
                .ValueMember = m_dtTiposEstatusDiligencia.Columns(0).ColumnName
                If Not m_dtDiligencia Is Nothing AndAlso m_dtDiligencia.Rows.Count > 0 Then
                    'Valor por seleccionado.
                    .SelectedValue = m_dtDiligencia.Rows(0)("Id_Estatus_Diligencia")
                Else
                    .SelectedValue = 0
                End If
            End With
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Recuperar los datos referentes al CFO
    ''' </summary>
    Private Sub CargarDatosCFO()
        ' One server call loads everything for the document in the current language. The tables
        ' are then copied out, so later filtering of the fields does not touch
        ' m_dSetDatosDocumento.
        Dim dSet As DataSet
        Dim objDoc As ComponentesDeServidor.RegistroDocumental.Documento
        Dim objCache As New CacheBDCliente
        Try
            dSet = New DataSet
            objDoc = New ComponentesDeServidor.RegistroDocumental.Documento
            m_dSetDatosDocumento = New DataSet
            m_dSetDatosDocumento = objDoc.GetInfoCFODiligencia(m_iIdExpediente, m_iIdDocumento, True, Generic.Resources.ResourcesPool.ActualLanguage)

            m_dtTiposArchivos = m_dSetDatosDocumento.Tables(TABLA_TIPOS_ARCHIVOS).Copy
            m_dtTiposEstatusDiligencia = m_dSetDatosDocumento.Tables(TABLA_TIPOS_ESTADOS_DILIGENCIA).Copy
            ' The last three tables are optional. When one is absent, its field keeps whatever the
            ' previous load left in it, or stays Nothing on the first load.
            If Not m_dSetDatosDocumento.Tables(TABLA_CFO_TRAMITE) Is Nothing Then m_dtTramite = m_dSetDatosDocumento.Tables(TABLA_CFO_TRAMITE).Copy
            If Not m_dSetDatosDocumento.Tables(TABLA_CFO_DILIGENCIAS) Is Nothing Then m_dtDiligencia = m_dSetDatosDocumento.Tables(TABLA_CFO_DILIGENCIAS).Copy
            If Not m_dSetDatosDocumento.Tables(TABLA_CFO_ARCHIVOS) Is Nothing Then m_dtArchivos = m_dSetDatosDocumento.Tables(TABLA_CFO_ARCHIVOS).Copy


        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Pone el CheckListBox con los distintos tipos de archivos y marca aquellos que están seleccionados
    ''' </summary>
    Private Sub CargarCheckListArchivos()

        Try
            m_frmFormCFOTramitacion.checkedListTiposArchivos.DataSource = Nothing
            m_frmFormCFOTramitacion.checkedListTiposArchivos.Items.Clear()
            ' Clone copies only the schema, so dtMarcado starts empty and receives just the
            ' selected rows.
            Dim dtMarcado As DataTable = m_dtTiposArchivos.Clone
            ' Diligencia and Visado types are excluded and the rest are sorted by Orden. With
            ' types Solicitud (Orden 1), AnexoI (Orden 2), Diligencia and Visado, the list shows
            ' Solicitud then AnexoI.
            Dim drArray() As DataRow = m_dtTiposArchivos.Select("Id_Tipo_Archivo_CFO <> " & ComponentesDeServidor.Constantes.TiposArchivosCFO.Diligencia & " AND Id_Tipo_Archivo_CFO <> " & ComponentesDeServidor.Constantes.TiposArchivosCFO.Visado, "Orden ASC")
            For Each dr As DataRow In drArray
                dtMarcado.Rows.Add(dr.ItemArray)
            Next
            ' The binding is set before DisplayMember and ValueMember, which btnSubrArchivo_Click
            ' relies on when it reads the type id from each bound row.
            m_frmFormCFOTramitacion.checkedListTiposArchivos.DataSource = dtMarcado

            'each one config
            m_frmFormCFOTramitacion.checkedListTiposArchivos.DisplayMember = "Nombre"
            m_frmFormCFOTramitacion.checkedListTiposArchivos.ValueMember = "Id_Tipo_Archivo_CFO"
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Cargar los ListView en función de los tipos de archivos de la BD.
    ''' </summary>
    Private Sub CargarListViewArchivos()
        ' Builds the three file lists. The first loop makes one row per non-Visado type, showing
        ' that type's first file if it has one. The second loop makes one row per Visado file.
        ' Every row uses the layout: type name, file name, Fecha_Alta, id_almacen or "".
        Dim rowTipoArchivo, rowArchivo As DataRow
        Dim lstViewItem As ListViewItem
        Dim subItem As ListViewItem.ListViewSubItem
        Dim dView As DataView
        Dim sNombreFichero As String

        Try
            For Each rowTipoArchivo In m_dtTiposArchivos.Rows
                ' Visado types are skipped here and handled by the second loop, where they can
                ' have several rows.
                If rowTipoArchivo("Id_Tipo_Archivo_Cfo") <> ComponentesDeServidor.Constantes.TiposArchivosCFO.Visado Then
                    lstViewItem = New ListViewItem(rowTipoArchivo("Nombre").ToString)
                    lstViewItem.UseItemStyleForSubItems = False
                    lstViewItem.Font = New Font("Tahoma", 10, FontStyle.Bold)
                    If Not m_dtArchivos Is Nothing Then
                        dView = m_dtArchivos.DefaultView
                        ' The numeric type id is concatenated into the filter. For type 2 it reads
                        ' "Id_Tipo_Archivo_Cfo = 2", and dView(0) is the file shown for that type.
                        dView.RowFilter = "Id_Tipo_Archivo_Cfo = " & rowTipoArchivo("Id_Tipo_Archivo_Cfo")
                        If dView.Count > 0 Then
                            'Poner los datos en el List de archivos
                            sNombreFichero = Generic.ServiceComponents.IOUtils.GetFileNameFromPath(dView(0)("Ruta").ToString).Trim
                            subItem = New ListViewItem.ListViewSubItem(lstViewItem, sNombreFichero)
                            subItem.Text = sNombreFichero

                            lstViewItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {subItem})
                            subItem = New ListViewItem.ListViewSubItem(lstViewItem, CStr(dView(0)("Fecha_Alta")))
                            subItem.Text = CStr(dView(0)("Fecha_Alta"))
                            lstViewItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {subItem})

                            ' A null id_almacen becomes "", which the double-click handlers read
                            ' as "file in the documentation folder, not the store".
                            subItem = New ListViewItem.ListViewSubItem(lstViewItem, CStr(IIf(dView(0)("id_almacen") Is DBNull.Value, "", dView(0)("id_almacen"))))
                            subItem.Text = CStr(IIf(dView(0)("id_almacen") Is DBNull.Value, "", dView(0)("id_almacen")))
                            lstViewItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {subItem})
                        End If
                    End If
                    ' The row goes to the list for its type. A type not matched by any Case is
                    ' built but not added to any list.
                    Select Case rowTipoArchivo("Id_Tipo_Archivo_Cfo")
                        Case ComponentesDeServidor.Constantes.TiposArchivosCFO.AnexoIII, ComponentesDeServidor.Constantes.TiposArchivosCFO.AnexoI, ComponentesDeServidor.Constantes.TiposArchivosCFO.AnexoII, ComponentesDeServidor.Constantes.TiposArchivosCFO.AnexoIII, ComponentesDeServidor.Constantes.TiposArchivosCFO.AnexoII, ComponentesDeServidor.Constantes.TiposArchivosCFO.Solicitud

                            'ListView archivos

                            m_frmFormCFOTramitacion.ListViewArchivos.Items.Add(lstViewItem)
                        Case ComponentesDeServidor.Constantes.TiposArchivosCFO.Diligencia

                            m_frmFormCFOTramitacion.ListViewDiligencia.Items.Add(lstViewItem)
                        Case ComponentesDeServidor.Constantes.TiposArchivosCFO.Visado
                            'ListView Visado
                            m_frmFormCFOTramitacion.ListViewVisado.Items.Add(lstViewItem)

                    End Select
                End If
            Next
            ' The third column of the files list (index 2, the Fecha_Alta sub-item) is given zero
            ' width so it is hidden.
            m_frmFormCFOTramitacion.ListViewArchivos.Columns(2).Width = "0"
            For Each rowTipoArchivo In m_dtTiposArchivos.Rows
                If rowTipoArchivo("Id_Tipo_Archivo_Cfo") = ComponentesDeServidor.Constantes.TiposArchivosCFO.Visado Then
                    If Not m_dtArchivos Is Nothing Then
                        dView = m_dtArchivos.DefaultView
                        dView.RowFilter = "Id_Tipo_Archivo_Cfo = " & rowTipoArchivo("Id_Tipo_Archivo_Cfo")
                        If dView.Count > 0 Then
                            ' ToTable takes a snapshot of the filtered rows in view order;
                            ' MenuEliminarArchivoVisado depends on that order to map row indices
                            ' to files.
                            For Each rowArchivo In dView.ToTable.Rows
                                lstViewItem = New ListViewItem(rowTipoArchivo("Nombre").ToString)
                                lstViewItem.UseItemStyleForSubItems = False
                                lstViewItem.Font = New Font("Tahoma", 10, FontStyle.Bold)
                                sNombreFichero = Generic.ServiceComponents.IOUtils.GetFileNameFromPath(rowArchivo("Ruta").ToString).Trim
                                subItem = New ListViewItem.ListViewSubItem(lstViewItem, sNombreFichero)
                                subItem.Text = sNombreFichero

                                lstViewItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {subItem})
                                subItem = New ListViewItem.ListViewSubItem(lstViewItem, CStr(rowArchivo("Fecha_Alta")))
                                subItem.Text = CStr(rowArchivo("Fecha_Alta"))
                                lstViewItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {subItem})

                                subItem = New ListViewItem.ListViewSubItem(lstViewItem, CStr(IIf(rowArchivo("id_almacen") Is DBNull.Value, "", rowArchivo("id_almacen"))))
                                subItem.Text = CStr(IIf(rowArchivo("id_almacen") Is DBNull.Value, "", rowArchivo("id_almacen")))
                                lstViewItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {subItem})
                                m_frmFormCFOTramitacion.ListViewVisado.Items.Add(lstViewItem)
                            Next
                        End If
                    End If
                End If
            Next
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Crea el array de bytes a partir de la ruta de un documento PDF
    ''' </summary>
    ''' <param name="sRutaArchivo">Cadena con la ruta completa del archivo o directorio</param>
    ''' <returns>Array de Bytes obtenido de la lectura de un fichero</returns>
    Private Function GetBytesFromPdf(ByVal sRutaArchivo As String) As Byte()
        ' Reads the whole file into memory and returns Nothing when the path is missing. A file
        ' longer than Integer.MaxValue bytes fails in CInt and is logged and rethrown.
        Dim streamArchivo As IO.FileStream
        Dim arrBytPdf As Byte()
        Try
            If IO.File.Exists(sRutaArchivo) Then
                streamArchivo = New IO.FileStream(sRutaArchivo, IO.FileMode.Open, IO.FileAccess.Read)
                ' ReDim takes the upper bound, so Length - 1 gives exactly Length elements; a
                ' 1000-byte file gets indices 0 to 999.
                ReDim arrBytPdf(CInt(streamArchivo.Length - 1))
                streamArchivo.Read(arrBytPdf, 0, CInt(streamArchivo.Length))
                streamArchivo.Close()
                Return arrBytPdf
            Else
                Return Nothing
            End If
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Recibe del servidor un fichero comprimido y lo descomprime en la ruta local indicada
    ''' </summary>
    ''' <param name="sFullPathToWrite">Ruta local en la que se almacenará el fichero recibido</param>
    ''' <param name="sFullPathToRead">Ruta completa en servidor del fichero</param>
    Public Function UnSecureReceiveZipFile(ByVal sFullPathToWrite As String, ByVal sFullPathToRead As String) As Boolean
        ' Fetches a file from the server as a zip buffer, writes it to a uniquely named
        ' "Response.zip" in the compression folder, and unzips it to sFullPathToWrite. It returns
        ' True when every step succeeds, and any failure leaves as an exception.
        Dim streamFichero As IO.FileStream
        Dim byBuffer() As Byte
        Dim sFileName, sDirectorioCompressionPath As String, sFullNameDestino As String
        Try
            ' The target folder is the text before the last "\". For example
            ' "C:\cache\E12\5\cfo\a.pdf" gives "C:\cache\E12\5\cfo". A path with no "\" makes
            ' Substring fail, and that error is logged and rethrown.
            sFullNameDestino = sFullPathToWrite.Substring(0, sFullPathToWrite.LastIndexOf("\"))
            If Not IO.Directory.Exists(sFullNameDestino) Then IO.Directory.CreateDirectory(sFullNameDestino)
            Dim sv As New ComponentesDeServidor.Seguridad.ServidorFicherosSeguro

            byBuffer = CType(sv.GetBufferZipFromFile(sFullPathToRead), Byte())
            sDirectorioCompressionPath = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
            If Not IO.Directory.Exists(sDirectorioCompressionPath) Then IO.Directory.CreateDirectory(sDirectorioCompressionPath)
            sFileName = Generic.ServiceComponents.IOUtils.getUniqueFileName(sDirectorioCompressionPath, "Response.zip")
            ' CreateNew fails if the name already exists, so a fresh file name from
            ' getUniqueFileName is required.
            streamFichero = New IO.FileStream(sFileName, IO.FileMode.CreateNew, IO.FileAccess.Write)
            streamFichero.Write(byBuffer, 0, byBuffer.Length)
            ' The stream is closed and set to Nothing before unzipping, so the zip can be read,
            ' and so the Finally block does not close it a second time.
            If Not streamFichero Is Nothing Then
                streamFichero.Close()
                streamFichero = Nothing
            End If
            ComponentesDeServidor.Utilidades.UnzipResponse(sFileName, sFullPathToWrite)
            Return True
        Catch exBusiness As Generic.ServiceComponents.BusinessException
            Throw exBusiness
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not streamFichero Is Nothing Then
                streamFichero.Close()
                streamFichero = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Sets the review label, picture and menu text from OK_Tortafen in the procedure row. Defaults
    ''' are set first, so the unreviewed state shows whenever that row is missing or does not hold
    ''' 1.
    ''' </summary>
    Private Sub ComprobarMenuRevisionTORTAFEN()
        Try

            'Por defecto a invisible
            m_frmFormCFOTramitacion.labelConfirmacion.Visible = False
            m_frmFormCFOTramitacion.pictureConfirmacion.Visible = False
            m_frmFormCFOTramitacion.WinMenuRevisionTortafen.ResourceKeyForText = "TextRevisionTORTAFEN"

            ' Only OK_Tortafen = 1 counts as reviewed. Null or any other value shows the
            ' unreviewed state. MenuRevisionTORTAFEN reads this visibility as the current
            ' state.
            If Not m_dtTramite Is Nothing AndAlso m_dtTramite.Rows.Count > 0 AndAlso m_dtTramite.Rows(0)("OK_Tortafen") IsNot DBNull.Value AndAlso m_dtTramite.Rows(0)("OK_Tortafen") = 1 Then
                m_frmFormCFOTramitacion.labelConfirmacion.Visible = True
                m_frmFormCFOTramitacion.pictureConfirmacion.Visible = True
                m_frmFormCFOTramitacion.WinMenuRevisionTortafen.ResourceKeyForText = "TextQuitarRevisionTORTAFEN"
            End If
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Handler for the incidences form's Closed event. It reloads the incidence info into
    ''' m_dSetDatosDocumento and then refreshes everything. Being an event handler, it logs
    ''' unexpected errors but rethrows nothing, and layout is resumed in Finally in every case.
    ''' </summary>
    Private Sub RefrescarMenuIncidencias(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim docFACTURACION As New ComponentesDeServidor.RegistroDocumental.Documento
            docFACTURACION.DameDocumentoInfoIncidencias(m_iIdExpediente, m_iIdDocumento, m_dSetDatosDocumento)
            m_frmFormCFOTramitacion.SuspendLayout()
            Application.DoEvents()
            Refrescar()
        Catch exSaved As Generic.Log.LogSavedException

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
            m_frmFormCFOTramitacion.ResumeLayout(True)
        End Try
    End Sub
    ''' <summary>
    ''' Colours the incidences link red when the document has at least one open incidence, otherwise
    ''' uses the user's menu colour. It also shows the link's picture when
    ''' Documento_Pendiente_Modificacion is true. Nothing changes when the "Documento" table is
    ''' empty.
    ''' </summary>
    Private Sub ComprobarMenuIncidencias()
        Try
            If Not m_dSetDatosDocumento.Tables("Documento") Is Nothing AndAlso m_dSetDatosDocumento.Tables("Documento").Rows.Count > 0 Then

                If Not m_dSetDatosDocumento.Tables("NumIncidenciasAbiertasDocumento") Is Nothing AndAlso m_dSetDatosDocumento.Tables("NumIncidenciasAbiertasDocumento").Rows.Count > 0 Then
                    'Si hay abierta alguna incidencia, pondremos el rótulo en rojo. si no estará en negro.

                    If m_dSetDatosDocumento.Tables("NumIncidenciasAbiertasDocumento").Rows(0)("NumIncidenciasAbiertas") > 0 Then
                        m_frmFormCFOTramitacion.WinMenuIrAIncidencias.EnabledLinkColor = Color.FromArgb(255, 0, 0)
                    Else
                        m_frmFormCFOTramitacion.WinMenuIrAIncidencias.EnabledLinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                    End If
                Else
                    m_frmFormCFOTramitacion.WinMenuIrAIncidencias.EnabledLinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                End If

                If CBool(m_dSetDatosDocumento.Tables("Documento").Rows(0)("Documento_Pendiente_Modificacion")) Then
                    m_frmFormCFOTramitacion.WinMenuIrAIncidencias.PictureVisible = True
                Else
                    m_frmFormCFOTramitacion.WinMenuIrAIncidencias.PictureVisible = False
                End If
                m_frmFormCFOTramitacion.WinMenuIrAIncidencias.Enabled = True
                m_frmFormCFOTramitacion.WinMenuIrAIncidencias.Refresh()

            End If

        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Only for the title types 97 and 214 (the form's own fields). It shows a combo of the other
    ''' visado CFO documents in the case file and preselects the original document recorded in the
    ''' procedure row. Users without management permission cannot accept once the document is
    ''' FinalizadoTecnico.
    ''' </summary>
    Private Sub ComprobarInfoModificados()
        Dim dSet As New DataSet
        Dim objDoc As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim row As DataRow
        Dim iIdObjetoWF As Integer
        Try
            If m_frmFormCFOTramitacion.m_iIdTipoDocumentoTitulo = 97 Or m_frmFormCFOTramitacion.m_iIdTipoDocumentoTitulo = 214 Then
                m_frmFormCFOTramitacion.WinLabelModifica.Visible = True
                m_frmFormCFOTramitacion.WinComboBoxExp.Visible = True
                m_frmFormCFOTramitacion.buttonAceptar.Visible = True


                'SI NO TIENE PERMISO Y EL DOCUMENTO ESTÁ TITULADO, DESHABILITAMOS.
                If PermisosUsuario.TienePermisosPara(Funcionalidades.GestionYRegistroDeDocumentos) = False Then
                    If objDoc.ComprobarEstados(m_iIdExpediente, m_iIdDocumento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.FinalizadoTecnico) Then
                        m_frmFormCFOTramitacion.buttonAceptar.Enabled = False
                    End If
                End If

                dSet = objDoc.DameDocumentosCFOVisadosEnExpediente(m_frmFormCFOTramitacion.m_iIdExpediente)

                For Each row In dSet.Tables("DocumentosCFOEnExp").Rows
                    ' The current document is marked deleted rather than removed. The bound
                    ' table's default view hides deleted rows, so the combo lists only the other
                    ' documents.
                    If row("id_documento") = m_frmFormCFOTramitacion.m_iIdDocumento And row("id_expediente") = m_frmFormCFOTramitacion.m_iIdExpediente Then
                        row.Delete()
                    End If
                Next
                With m_frmFormCFOTramitacion.WinComboBoxExp
                    .DataSource = dSet.Tables(0)
                    .DisplayMember = dSet.Tables(0).Columns("Titulo").ColumnName
                    .ValueMember = dSet.Tables(0).Columns("id_objeto_unico_workflow").ColumnName

                    ' The original-document columns are used only when id_expediente_original is
                    ' not null and not -1. The workflow object id is then looked up so it can
                    ' match the combo's ValueMember.
                    If m_dSetDatosDocumento.Tables("cfo_tramite").Rows.Count > 0 AndAlso Not (m_dSetDatosDocumento.Tables("cfo_tramite").Rows(0)("id_expediente_original") Is DBNull.Value) AndAlso (m_dSetDatosDocumento.Tables("cfo_tramite").Rows(0)("id_expediente_original") <> -1) Then
                        iIdObjetoWF = objDoc.iGetObjetoWorkflow(Nothing, m_dSetDatosDocumento.Tables("cfo_tramite").Rows(0)("id_expediente_original"), m_dSetDatosDocumento.Tables("cfo_tramite").Rows(0)("id_documento_original"))
                        .SelectedValue = iIdObjetoWF
                    End If
                End With
            End If

        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the visado group whenever document data exists. Upload and delete of visado files are
    ''' enabled only when Documento_AprobadoTecnico is true.
    ''' </summary>
    Private Sub ComprobarMenuVisado()
        Try
            If Not m_dSetDatosDocumento.Tables("Documento") Is Nothing AndAlso m_dSetDatosDocumento.Tables("Documento").Rows.Count > 0 Then
                m_frmFormCFOTramitacion.GroupBoxVisado.Visible = True
                'Si está aprobado el Documento, se permite subir un nuevo fichero
                If CBool(m_dSetDatosDocumento.Tables("Documento").Rows(0)("Documento_AprobadoTecnico")) Then
                    m_frmFormCFOTramitacion.WinMenuSubirArchivoVisado.Enabled = True
                    m_frmFormCFOTramitacion.WinMenuEliminarArchivoVisado.Enabled = True
                    m_frmFormCFOTramitacion.WinMenuSubirArchivoVisado.Refresh()
                Else
                    m_frmFormCFOTramitacion.WinMenuSubirArchivoVisado.Enabled = False
                    m_frmFormCFOTramitacion.WinMenuEliminarArchivoVisado.Enabled = False

                    m_frmFormCFOTramitacion.WinMenuSubirArchivoVisado.Refresh()
                End If
            End If

        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Saves the workflow object chosen in the combo as this procedure's original document. The
    ''' other update slots get -1, -1 and "". A hidden combo or no selection shows the missing-data
    ''' message instead.
    ''' </summary>
    Friend Sub GuardarModificado()
        Dim doc As New ComponentesDeServidor.RegistroDocumental.Documento
        Try
            If m_frmFormCFOTramitacion.WinComboBoxExp.Visible AndAlso Not m_frmFormCFOTramitacion.WinComboBoxExp.SelectedValue Is Nothing Then
                Dim iIdObjetoWF As Integer = m_frmFormCFOTramitacion.WinComboBoxExp.SelectedValue
                doc = New ComponentesDeServidor.RegistroDocumental.Documento
                doc.ActualizarCFOTramite(Nothing, m_iIdExpediente, m_iIdDocumento, -1, -1, "", iIdObjetoWF, EstadoDeUsuario.UsuarioConectado)
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("Textfaltandatos"))
            End If
        Catch exSaved As Generic.Log.LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region
End Class

' Drives FormArchivosCategoriasTramitacion for one document of an expediente. It loads the
' processing data of the colegiado chosen in ComboBoxEntidadTramite and fills the file-type
' checklist, the renuncia/función checklist and the file ListView. It also handles saving,
' attaching, opening and deleting files, plus review and workflow-state actions. Load must run
' first: CargarRutas sets the folders that file actions use, and Refrescar fills the cached tables
' that every later step reads. The form's Tag is "refrescar" during rebinding and "load"
' afterwards, and the selection handlers act only in the "load" state. Forms opened from menus are
' handed to FormShow subscribers instead of being shown here.
Imports Generic
Imports Generic.Log
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Gui
Imports Gui.Forms
Imports Generic.Log.Client
Imports System.IO
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Avisos
Imports Constantes = SolteVan.ComponentesDeServidor.Constantes
Imports ConstantesRegistro = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes

Public Class FormArchivosCategoriasTramitacionCode

#Region "Atributos"

    ''' <summary>
    ''' Table names looked up in the dataset returned by GetInfoTramitacion. CargarDatos copies both
    ''' tables out into m_dtTiposArchivos and m_dtArchivos, and later code reads only those copies.
    ''' </summary>
    Private Const TABLA_TIPOS_ARCHIVOS As String = "Tipos_Archivos"
    Private Const TABLA_ARCHIVOS As String = "Archivos_Tramitacion_Colegiados"
    Private Const KEY_CARPETA_TEMPORALES As String = "CarpetaTemporales"
    Private Const KEY_CARPETA_DESCARGADOS As String = "CarpetaDocumentosDescargados"
    Private Const EXTENSION_FICHERO_PDF As String = ".pdf"
    ''' <summary>
    ''' Resource key for the message ListView_DoubleClick shows when a stored file cannot be
    ''' downloaded or read.
    ''' </summary>
    Private Const KEY_ERROR_DESCARGA_FICHERO As String = "TextErrorDescargaFichero"
    Private Const ID_PLANTILLA_AVISO_DILIGENCIA As Integer = 34
    ''' <summary>
    ''' Passed as the last argument of AsociarArchivoCategoria when a PDF is uploaded from disk. In
    ''' the document-structure branch, that same argument carries the selected node id instead.
    ''' </summary>
    Private Const ID_ENTIDAD_TORTAFEN As Integer = 0

    ''' <summary>
    ''' Sub-item indices of ListViewArchivos rows as built by CargarListViewArchivos: column 0 holds
    ''' the file type id (hidden by zero width), 1 the type name, 2 the file name and 3 the
    ''' registration date. That method also appends id_Estructura and Ruta at indices 4 and 5, which
    ''' have no member here.
    ''' </summary>
    Private Enum ListviewColumns
        iIdTipo = 0
        TipoArchivo = 1
        NombreArchivo = 2
        Fecha_Alta = 3

    End Enum

    'handlers
    Public Delegate Sub FormShowEventHandler(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
    ''' <summary>
    ''' Raised with a newly built child form and True instead of the form being shown here, so the
    ''' subscriber decides how it is displayed.
    ''' </summary>
    Public Event FormShow As FormShowEventHandler
    '
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    ''' <summary>
    ''' Category chosen by the caller. CargarRutas uses it to pick the server subfolder setting (CFO
    ''' or Renuncias), and ChangeLanguage uses it to blank the group caption.
    ''' </summary>
    Private m_iIdTipotramitacion As ComponentesDeServidor.Constantes.TiposCategoriasArchivos
    Friend m_sCodExpediente As String
    Private m_iIdObjetoAvisable As Integer
    Private m_iIdTipoDocumentoTitulo As Integer
    Private m_iIdDelegacionTramite As Integer
    ''' <summary>
    ''' The form whose controls this class reads and writes. Several methods also read ids straight
    ''' from its fields (m_iIdExpediente, m_iIdTipoTramitacion, m_iIdTipoFormato) rather than from
    ''' the copies kept in this class.
    ''' </summary>
    Private m_frmForm As FormArchivosCategoriasTramitacion
    Private m_dSetTipos As DataSet
    Private m_dtTiposArchivos As DataTable
    Private m_dtTiposEstatusDiligencia As DataTable
    Private m_dtArchivos As DataTable
    Private m_dtDiligencia As DataTable
    Private m_dtTramite As DataTable
    ''' <summary>
    ''' Dataset returned by GetInfoTramitacion for the selected colegiado. It is replaced on every
    ''' RefrescarDatosColegiado and read by the Cargar and Comprobar steps, including
    ''' ComprobarPrimeraAutoria each time the form is activated.
    ''' </summary>
    Private m_dSetDatosDocumento As DataSet
    Private m_iCurrentLanguage As Generic.Resources.LanguagesClass.Languages
    ''' <summary>
    ''' False until ChangeLanguage first runs, so that first call applies the language-dependent
    ''' settings even when the language has not changed since construction.
    ''' </summary>
    Private m_bLenguajeCargado As Boolean
    ''' <summary>
    ''' Filled by CargarRutas at load, each ending in a backslash: the server folder for this
    ''' expediente, document and category, and the matching local download folder.
    ''' ListView_DoubleClick and MenuEliminarArchivo build file paths from them.
    ''' </summary>
    Private m_sRutaDocumentacionServidor As String
    Private m_sRutaDocumentacionCliente As String

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Only stores the ids and the form; no data is loaded until
    ''' FormArchivosCategoriasTramitacion_Load. The current language is captured here so
    ''' ChangeLanguage can detect a later change.
    ''' </summary>
    Friend Sub New(ByVal iIdExpediente As Integer, _
                   ByVal iIdDocumento As Integer, _
                   ByVal sCodExpediente As String, _
                   ByVal iIdObjetoAvisable As Integer, _
                   ByVal iTipoTramitacion As ComponentesDeServidor.Constantes.TiposCategoriasArchivos, _
                   ByVal iIdTipoDocumentoTitulo As Integer, _
                   ByVal iIdDelegacionTramite As Integer, _
                   ByRef frm As FormArchivosCategoriasTramitacion)
        Try
            m_frmForm = frm
            m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage
            '
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_sCodExpediente = sCodExpediente
            m_iIdObjetoAvisable = iIdObjetoAvisable
            m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
            m_iIdDelegacionTramite = iIdDelegacionTramite
            m_iIdTipotramitacion = iTipoTramitacion

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Acts only when the active language differs from the one last applied, or on the first call.
    ''' For the Renuncias category it blanks the GroupBoxTramite caption.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try
            If Not m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage OrElse Not m_bLenguajeCargado Then
                m_bLenguajeCargado = True
                m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage
                '
                If m_iIdTipotramitacion = ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Renuncias Then
                    m_frmForm.GroupBoxTramite.Text = ""
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the selected colegiado's data only once the form is in the "load" state. While
    ''' Refrescar rebinds the combo the Tag is "refrescar", so selection changes raised by that
    ''' binding are ignored instead of triggering a reload partway through.
    ''' </summary>
    Friend Sub ComboBoxEntidadTramite_SelectedIndexChanged()

        Try
            If DirectCast(m_frmForm, Control).Tag = "load" Then
                RefrescarDatosColegiado()
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try


    End Sub

    ''' <summary>
    ''' Saves the renuncia/función choices for the selected colegiado through
    ''' ActualizaDocumentoRenunciasFuncionesDeColegiado and then locks the controls again. With no
    ''' colegiado selected it shows the missing-data message and puts focus on the combo instead.
    ''' </summary>
    Friend Sub buttonGuardar()

        Dim oDocumento As New Documento

        Try
            If m_frmForm.ComboBoxEntidadTramite.SelectedValue IsNot Nothing Then
                '
                If m_frmForm.CheckedListBoxTiposRenuncia.CheckedIndices.Count > 0 Then
                    Dim oListConOpcionesActivadas() As Integer
                    ' One slot per checked item, each receiving the first column of that checked
                    ' row. For example, three checked rows give a three-element array of their
                    ' first-column values in checked order.
                    ReDim oListConOpcionesActivadas(m_frmForm.CheckedListBoxTiposRenuncia.CheckedIndices.Count - 1)
                    For i As Integer = 0 To m_frmForm.CheckedListBoxTiposRenuncia.CheckedIndices.Count - 1
                        oListConOpcionesActivadas(i) = m_frmForm.CheckedListBoxTiposRenuncia.CheckedItems(i)(0)
                    Next

                    ' The delivered-documentation value sent is the combo's SelectedIndex itself,
                    ' the same number ComprobarTipoDocumentacionEntregadaRenuncias assigns back as
                    ' SelectedIndex when loading. For example, a stored 2 selects index 2 and is
                    ' saved again as 2. With no selection (-1) an empty Number is sent; IIf builds
                    ' both Number objects before choosing one.
                    oDocumento.ActualizaDocumentoRenunciasFuncionesDeColegiado(m_frmForm.m_iIdExpediente, _
                                                                                   m_frmForm.m_iIdDocumento, _
                                                                                   m_frmForm.ComboBoxEntidadTramite.SelectedValue, _
                                                                                   oListConOpcionesActivadas, _
                                                                                   m_frmForm.checkboxAviso.Checked, _
                                                                                   IIf(m_frmForm.ComboBoxTipoDocumentacionEntregada.SelectedIndex <> -1, New Number(m_frmForm.ComboBoxTipoDocumentacionEntregada.SelectedIndex), New Number(Nothing)), _
                                                                                   m_frmForm.WinTextBoxObservaciones.Text.Trim, New Object() {EstadoDeUsuario.UsuarioConectado})
                    '
                Else

                    ' Same call, with Nothing in place of the array when no renuncia/función is
                    ' checked.
                    oDocumento.ActualizaDocumentoRenunciasFuncionesDeColegiado(m_frmForm.m_iIdExpediente, _
                                                                                   m_frmForm.m_iIdDocumento, _
                                                                                   m_frmForm.ComboBoxEntidadTramite.SelectedValue, _
                                                                                   Nothing, _
                                                                                   m_frmForm.checkboxAviso.Checked, _
                                                                                   IIf(m_frmForm.ComboBoxTipoDocumentacionEntregada.SelectedIndex <> -1, New Number(m_frmForm.ComboBoxTipoDocumentacionEntregada.SelectedIndex), New Number(Nothing)), _
                                                                                   m_frmForm.WinTextBoxObservaciones.Text.Trim, New Object() {EstadoDeUsuario.UsuarioConectado})

                    '
                End If


                ' Returns the form to read-only after saving; editing has to be unlocked again
                ' through MenuEditar.
                HabilitarBotones(False)
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextFaltanDatos"))
                m_frmForm.ComboBoxEntidadTramite.Focus()
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Order matters: CargarRutas must fill the folder fields before anything can open or delete a
    ''' file, and Refrescar then loads the data. The final Tag assignment enables the selection
    ''' handlers.
    ''' </summary>
    Friend Sub FormArchivosCategoriasTramitacion_Load()

        Try

            CargarRutas()
            Refrescar()
            '
            DirectCast(m_frmForm, Control).Tag = "load"
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Re-evaluates the author label on every activation from the cached m_dSetDatosDocumento,
    ''' without querying the server again.
    ''' </summary>
    Friend Sub FormArchivosCategoriasTramitacion_Activated()

        Try

            ComprobarPrimeraAutoria()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Attaches a file to every checked file type of the document for the selected colegiado, then
    ''' reloads. With CheckBoxEstrDoc unchecked, the file is a PDF picked from disk and its bytes
    ''' are sent. When it is checked, a node from the document's electronic structure is chosen, and
    ''' only its path and node id are sent.
    ''' </summary>
    Friend Sub btnSubrArchivo_Click()

        Dim iIdTipoArchivo As Integer
        Dim bArchivoFisico() As Byte
        Dim oDocumento As Documento
        Dim AbrirFichero As OpenFileDialog

        Try

            ' At least one file type must be checked; otherwise nothing is attached and no reload
            ' happens.
            If m_frmForm.checkedListTiposArchivos.CheckedIndices.Count = 0 Then
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextSeleccionarTipoArchivo"))
            Else

                If Not DirectCast(m_frmForm.CheckBoxEstrDoc, CheckBox).Checked Then
                    'El archivo es físicamente un documento pdf 
                    AbrirFichero = New OpenFileDialog
                    AbrirFichero.Multiselect = False
                    AbrirFichero.RestoreDirectory = True
                    AbrirFichero.Filter = "Ficheros pdf (*.pdf)|*.pdf"
                    If (AbrirFichero.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                        m_frmForm.Cursor = Cursors.WaitCursor
                        ' The whole file is read into memory once, and the same byte array is sent
                        ' for each checked type.
                        bArchivoFisico = GetBytesFromPdf(AbrirFichero.FileName)
                        ' 
                        oDocumento = New Documento
                        ' One AsociarArchivoCategoria call per checked type. For example, types at
                        ' indices 0 and 2 checked out of four give two calls with identical
                        ' content. Items are DataRowView rows of the table bound by
                        ' CargarCheckListArchivos, hence the lookup by column name.
                        For i As Integer = 0 To m_frmForm.checkedListTiposArchivos.Items.Count - 1

                            If m_frmForm.checkedListTiposArchivos.CheckedIndices.IndexOf(i) > -1 Then
                                'Se inserta el archivo en el schema soltevan
                                iIdTipoArchivo = m_frmForm.checkedListTiposArchivos.Items(i)("Id_Tipo_Archivo")
                                oDocumento.AsociarArchivoCategoria(Nothing, _
                                                                   m_iIdExpediente, m_iIdDocumento, _
                                                                   m_iIdTipotramitacion, iIdTipoArchivo, _
                                                                   bArchivoFisico, IOUtils.GetFileNameFromPath(AbrirFichero.FileName), _
                                                                   EstadoDeUsuario.UsuarioConectado, m_frmForm.ComboBoxEntidadTramite.SelectedValue, _
                                                                   ID_ENTIDAD_TORTAFEN)

                            End If
                        Next
                    End If
                Else
                    'el archivo es un documento relacionado con un documento electrónico en la estructura documental, dependiendo 
                    'del recibido del expediente se coje la version final del documento o el archivado
                    oDocumento = New Documento
                    ' The structure can be used only when the document's Id_Tratamiento_formato is
                    ' Electronico and its enviocompleto value is Completo. Each value is fetched
                    ' with its own server call.
                    If oDocumento.DameValorCampoEnDocumento(m_iIdExpediente, m_iIdDocumento, "Id_Tratamiento_formato") = ComponentesDeServidor.Constantes.TiposFormatos.Electronico Then
                        If oDocumento.DameValorCampoEnDocumento(m_iIdExpediente, m_iIdDocumento, "enviocompleto") = ComponentesDeServidor.Constantes.TiposEnvio.Completo Then
                            Dim oFormEstructuraDocumental As FormEstructuraDocumentalSeleccionArbol
                            oFormEstructuraDocumental = New FormEstructuraDocumentalSeleccionArbol(m_iIdExpediente, m_iIdDocumento, 1)
                            If oFormEstructuraDocumental.ShowDialog = Windows.Forms.DialogResult.OK Then
                                ' An empty path from the selector leads to nothing being attached,
                                ' although the reload below still runs.
                                Dim sRuta As String = oFormEstructuraDocumental.RutaSelectedNode
                                Dim iIdNodo As Integer = oFormEstructuraDocumental.IdEstructuraSelectedNode
                                '
                                If sRuta <> "" Then
                                    ' se inserta el archivo en el schema soltevan
                                    For i As Integer = 0 To m_frmForm.checkedListTiposArchivos.Items.Count - 1

                                        If m_frmForm.checkedListTiposArchivos.CheckedIndices.IndexOf(i) > -1 Then
                                            'Se inserta el archivo en el schema soltevan
                                            iIdTipoArchivo = m_frmForm.checkedListTiposArchivos.Items(i)("Id_Tipo_Archivo")
                                            oDocumento.AsociarArchivoCategoria(Nothing, _
                                                                               m_iIdExpediente, m_iIdDocumento, _
                                                                               m_iIdTipotramitacion, iIdTipoArchivo, _
                                                                               Nothing, sRuta, _
                                                                               EstadoDeUsuario.UsuarioConectado, m_frmForm.ComboBoxEntidadTramite.SelectedValue, _
                                                                               iIdNodo)
                                        End If
                                    Next
                                End If

                            End If
                        Else
                            WinMsgForm.ShowError("Documento Pendente Modificación técnica")
                        End If
                    Else
                        ' For a non-electronic document the checkbox is also cleared, so the next
                        ' click takes the disk-upload path.
                        WinMsgForm.ShowError("Documento físico, estructura documental inexistente")
                        DirectCast(m_frmForm.CheckBoxEstrDoc, CheckBox).Checked = False
                    End If
                    '
                End If

                'Se cargan los datos 
                RefrescarDatosColegiado()
                ' The reload runs whenever at least one type is checked, even if a dialog was
                ' cancelled. The wait cursor set during a disk upload is restored here, and also
                ' in both exception handlers.
                m_frmForm.Cursor = Cursors.Default
            End If

        Catch ex As Generic.Log.LogSavedException
            m_frmForm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frmForm.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Opens the manual-notice form for the Renuncias category. It passes the expediente code
    ''' alone, plus the format, title type and delegation taken from the form's own fields.
    ''' </summary>
    Friend Sub GestionarAvisosRenuncias()

        Dim frmAM As FormAvisosManuales

        Try
            frmAM = New FormAvisosManuales(m_sCodExpediente, m_iIdExpediente, m_iIdDocumento, ComponentesDeServidor.Constantes.ETipoSerie.Ninguna, _
                                           ComponentesDeServidor.Constantes.EReceptoresAvisosManuales.Otros, _
                                           m_frmForm.m_iIdTipoFormato, m_frmForm.m_iIdTipoDocumentoTitulo, m_frmForm.m_iIdDelegacionTramite)
            RaiseEvent FormShow(frmAM, True)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Opens the stored file of the selected row. A null id_estructura (treated as 0) means the
    ''' file lives in the category folder on the server; otherwise it belongs to the document
    ''' structure. In both cases a local copy whose size equals the server copy is opened directly
    ''' instead of being fetched again.
    ''' </summary>
    Friend Sub ListView_DoubleClick()

        Dim sNombreArchivo As String = ""
        Dim iIdTipoArchivo As Integer
        Dim sFullPathToWrite As String = ""
        Dim sRutaArchivo As String

        'Archivos que antes se recuperaban de la documentación asociada del documento
        Dim iIdNodo As Integer
        Dim oEstructuradocumental As EstructuraDocumental
        Dim bytesPdf() As Byte
        Dim oDocessDoc As Documento
        '


        Try
            If (m_frmForm.ListViewArchivos.SelectedItems(0).SubItems.Count > 1 And m_frmForm.ComboBoxEntidadTramite.SelectedValue IsNot Nothing) Then
                sNombreArchivo = m_frmForm.ListViewArchivos.SelectedItems(0).SubItems(ListviewColumns.NombreArchivo).Text
                iIdTipoArchivo = (CType(m_frmForm.ListViewArchivos.SelectedItems(0).SubItems(ListviewColumns.iIdTipo).Text, Integer))
            End If

            If sNombreArchivo <> "" Then
                ' hay que saber si el archivo se trata o no de un archivo que se trataba como documentación adicional
                oEstructuradocumental = New EstructuraDocumental
                ' Takes the first archive row of that type, matching CargarListViewArchivos, which
                ' also shows only the first row per type.
                Dim aEstructura As DataRow() = m_dtArchivos.Select("id_tipo_archivo=" & iIdTipoArchivo)
                iIdNodo = IIf(aEstructura(0).Item("id_estructura") Is DBNull.Value, 0, aEstructura(0).Item("id_estructura"))

                If iIdNodo = 0 Then
                    ' se recupera el archivo físico de la tabla soltevan.archivos_tramitacion_colegiados
                    sRutaArchivo = Path.Combine(m_sRutaDocumentacionServidor, m_frmForm.ComboBoxEntidadTramite.SelectedValue)
                    sRutaArchivo = Path.Combine(sRutaArchivo, sNombreArchivo)
                    '
                    If Not Directory.Exists(m_sRutaDocumentacionCliente) Then
                        Directory.CreateDirectory(m_sRutaDocumentacionCliente)
                    End If

                    sFullPathToWrite = Path.Combine(m_sRutaDocumentacionCliente, sNombreArchivo)
                    ' When sFullPathToWrite is already rooted, Path.Combine returns it unchanged.
                    ' Only a relative client folder ends up under the application's startup
                    ' folder.
                    sFullPathToWrite = Path.Combine(Application.StartupPath, sFullPathToWrite)
                    '
                    If File.Exists(sFullPathToWrite) AndAlso IOUtils.GetSize(sFullPathToWrite) = oEstructuradocumental.GetSizeFile(sRutaArchivo) Then
                        IOUtils.StartFile(sFullPathToWrite)
                    Else
                        ' The server copy is fetched in compressed form and unpacked to the local
                        ' path by UnSecureReceiveZipFile.
                        If UnSecureReceiveZipFile(sFullPathToWrite, sRutaArchivo) Then
                            IOUtils.StartFile(sFullPathToWrite)
                        Else
                            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(KEY_ERROR_DESCARGA_FICHERO))
                        End If
                    End If
                Else
                    'archivo recuperado de la estructura documental 
                    oDocessDoc = New Documento
                    'Se obtiene el path del archivo en el file server
                    sRutaArchivo = oEstructuradocumental.DameRutaBaseEstructuraDocumental & "\" & aEstructura(0).Item("ruta")

                    'Se obtiene el path en el cliente temporal donde se va a generar el archivo
                    sFullPathToWrite = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_DESCARGADOS) & "\" & aEstructura(0).Item("ruta")

                    ' Both the server and local paths append the row's Ruta to a base folder, so
                    ' the local copy mirrors the structure's subfolders. The local parent
                    ' directory is created first so the file can be written there.
                    Directory.CreateDirectory(sFullPathToWrite.Substring(0, sFullPathToWrite.LastIndexOf("\")))
                    If File.Exists(sFullPathToWrite) AndAlso IOUtils.GetSize(sFullPathToWrite) = oEstructuradocumental.GetSizeFile(sRutaArchivo) Then
                        IOUtils.StartFile(sFullPathToWrite)
                    Else

                        'Se obtienen los bytes del pdf
                        bytesPdf = oDocessDoc.GetBytesFromPdf(sRutaArchivo)

                        ' The content comes from Documento.GetBytesFromPdf on the server path; a
                        ' Nothing result is reported as a download error and nothing is opened.
                        If bytesPdf IsNot Nothing Then
                            IOUtils.CreateFile(bytesPdf, sFullPathToWrite)
                            IOUtils.StartFile(sFullPathToWrite)
                        Else
                            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(KEY_ERROR_DESCARGA_FICHERO))
                            m_frmForm.Refresh()
                        End If
                    End If
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The cursor is reset on every exit, including the paths where nothing was opened.
            m_frmForm.Cursor = Cursors.Default
            oDocessDoc = Nothing
            oEstructuradocumental = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Edit-menu entry; delegates to ComprobarEdicion, which decides whether the controls may be
    ''' unlocked.
    ''' </summary>
    Friend Sub MenuEditar()

        Try
            ComprobarEdicion()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the selected row's archive for the selected colegiado after confirmation, then
    ''' removes the local downloaded copy with the same name. The reload at the end also runs when
    ''' nothing is selected or the user cancels.
    ''' </summary>
    Friend Sub MenuEliminarArchivo()

        Dim sNombreArchivo As String
        Dim sRutaArchivo As String
        Dim iIdArchivo As Integer

        Dim oDocumento As Documento

        Dim sPara As String

        Try
            'Se obtine el id_Tipo_Archivo y la ruta del archivo
            If m_frmForm.ListViewArchivos.SelectedItems.Count > 0 AndAlso m_frmForm.ListViewArchivos.SelectedItems(0).SubItems.Count > 1 Then
                sNombreArchivo = m_frmForm.ListViewArchivos.SelectedItems(0).SubItems(ListviewColumns.NombreArchivo).Text
                sRutaArchivo = Path.Combine(m_sRutaDocumentacionCliente, sNombreArchivo)

                'Se lista el mensaje de advertencia
                sPara = Generic.Resources.ResourcesPool.GetString("TextSeguroEliminarPdf")

                ' The prompt is the resource text with the file name and a question mark appended.
                sPara &= sNombreArchivo & "?"

                'Mensaje de advertencia
                If WinMsgForm.ShowQuestion(sPara, MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then

                    'Se obtiene el id_tipo_archivo plantilla
                    Dim dv As DataView
                    '
                    dv = m_dtTiposArchivos.DefaultView
                    ' Filters the DefaultView of m_dtTiposArchivos by the hidden id column. The
                    ' filter stays on that view afterwards. The loaders iterate Rows rather than
                    ' the view, and CargarDatos replaces the table with a fresh copy on each
                    ' reload.
                    dv.RowFilter = "Id_Tipo_Archivo = '" & m_frmForm.ListViewArchivos.SelectedItems(0).SubItems(ListviewColumns.iIdTipo).Text & "'"
                    Dim iIdTipoArchivo As Integer = dv(0)("Id_Tipo_Archivo")

                    'Se obtiene el id_archivo
                    dv = m_dtArchivos.DefaultView
                    ' Second lookup, on the archive table's DefaultView, whose filter
                    ' CargarListViewArchivos also rewrites before each use. The first matching
                    ' Id_Archivo is the one passed for deletion.
                    dv.RowFilter = "Id_Tipo_Archivo= " & iIdTipoArchivo
                    iIdArchivo = dv(0)("Id_Archivo")

                    oDocumento = New Documento
                    oDocumento.EliminarArchivoDeColegiado(Nothing, m_iIdExpediente, m_iIdDocumento, iIdArchivo, _
                                               m_iIdTipotramitacion, m_frmForm.ComboBoxEntidadTramite.SelectedValue, _
                                               EstadoDeUsuario.UsuarioConectado)
                    'Se elimina el pdf alojado en la ruta temporal del cliente
                    If File.Exists(sRutaArchivo) Then
                        File.Delete(sRutaArchivo)

                    End If

                End If
            End If

            'Carga Inicial
            RefrescarDatosColegiado()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the observations box in step with the checklist item at index 4: checked makes the box
    ''' editable, while unchecked clears and disables it, so its text is lost as soon as that item
    ''' is unchecked. The handler does nothing until the form is in the "load" state.
    ''' </summary>
    Friend Sub CheckedListBoxTiposRenuncia_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            If DirectCast(m_frmForm, Control).Tag = "load" Then
                If m_frmForm.CheckedListBoxTiposRenuncia.SelectedValue IsNot Nothing Then
                    If m_frmForm.CheckedListBoxTiposRenuncia.GetItemChecked(4) Then
                        '
                        m_frmForm.WinTextBoxObservaciones.ChangeDisplayMode(0)
                        DirectCast(m_frmForm.WinTextBoxObservaciones, Control).Enabled = True
                    Else
                        m_frmForm.WinTextBoxObservaciones.ChangeDisplayMode(1)
                        m_frmForm.WinTextBoxObservaciones.Text = ""
                        DirectCast(m_frmForm.WinTextBoxObservaciones, Control).Enabled = False
                    End If
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Confirms the administrative review based on the code from ComprobarAprobadoAdministrativo: 1
    ''' allows confirmation, 0 shows one error and -1 shows two errors. For -2 it shows an error and
    ''' then calls MenuEditar so the user can edit. Any other value does nothing.
    ''' </summary>
    Friend Sub ConfirmarRevAdm()

        Dim oDocumento As Documento
        Dim iConfirmGood As Integer
        Dim sDestinatariosNA As String
        Dim oArquitecto As Arquitecto

        Try
            oDocumento = New Documento

            iConfirmGood = oDocumento.ComprobarAprobadoAdministrativo(m_iIdExpediente, m_iIdDocumento)

            If iConfirmGood = 1 Then
                ' The visible picture on WinMenuRevisionAdm serves as the already-confirmed flag,
                ' so once it shows, a further confirmation is neither asked nor recorded.
                If Not m_frmForm.WinMenuRevisionAdm.PictureVisible _
                 AndAlso WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextConfirmarRevisionAdministrativa"), MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                    'DATOS DESTINATARIO: Nº Colegiado, nombre, tratamiento, 
                    oArquitecto = New Arquitecto

                    If m_frmForm.ComboBoxEntidadTramite.DataSource IsNot Nothing Then
                        ' Before the state is recorded, each colegiado listed in the combo is
                        ' checked for notices, and every notice row gets its own message box. For
                        ' example, two colegiados with three notices in total show three boxes,
                        ' each starting with "Col. " and the id_colegiado_actual value.
                        For Each oFilaDS As DataRow In m_frmForm.ComboBoxEntidadTramite.DataSource.Rows
                            Dim dsAvisos As New DataSet
                            dsAvisos = oArquitecto.GetAvisosColegiado(oFilaDS("id_colegiado_actual"))

                            If dsAvisos IsNot Nothing _
                             AndAlso dsAvisos.Tables(0).Rows.Count > 0 Then

                                For Each oFila As DataRow In dsAvisos.Tables(0).Rows()
                                    sDestinatariosNA = "Col. " & oFilaDS("id_colegiado_actual") & Generic.Resources.ResourcesPool.GetString("TextColObservacionesActivas") & vbCrLf & "- " & oFila("Descripcion")
                                    WinMsgForm.ShowMsg(sDestinatariosNA)
                                Next
                            End If
                        Next
                    End If

                    ' The state is inserted only after the user has acknowledged all messages. The
                    ' picture is then shown so the flag matches the stored state without a reload.
                    oDocumento.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, ConstantesRegistro.EstadosDocumento.PendienteAprobadoAdministrativo, New Object() {EstadoDeUsuario.UsuarioConectado})
                    m_frmForm.WinMenuRevisionAdm.PictureVisible = True
                End If
            Else
                If iConfirmGood = 0 Then
                    WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDatosTecnicosEconomicos"))
                ElseIf iConfirmGood = -1 Then
                    WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDocumentacionDeRenuncia"))
                    WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDatosTecnicosEconomicos"))
                ElseIf iConfirmGood = -2 Then
                    WinMsgForm.ShowError("Especificar funciones")
                    MenuEditar()
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors the Documento_Rev_Adm_confirmada value of the first Documento row onto the review
    ''' menu picture, the same flag ConfirmarRevAdm checks. Nothing changes when that table is
    ''' missing or empty.
    ''' </summary>
    Private Sub ComprobarMenuRevisionAdministrativa()

        Try
            Dim dSet As DataSet

            dSet = m_dSetDatosDocumento
            If dSet.Tables("Documento") IsNot Nothing AndAlso dSet.Tables("Documento").Rows.Count > 0 Then
                If CType(dSet.Tables("Documento").Rows(0)("Documento_Rev_Adm_confirmada"), Boolean) Then
                    m_frmForm.WinMenuRevisionAdm.PictureVisible = True
                    m_frmForm.WinMenuRevisionAdm.Refresh()
                Else
                    m_frmForm.WinMenuRevisionAdm.PictureVisible = False
                    m_frmForm.WinMenuRevisionAdm.Refresh()
                End If
            End If
            dSet = Nothing

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Shows who created the renuncia/función record, judged by the prefix of
    ''' ultima_modificacion_usuario_inicial. A value starting with "CE " or "WEB " shows the label
    ''' with that tag, and any other value hides it. The prefixes include the space, so "WEB" alone
    ''' hides the label. With no rows, the label keeps its previous state.
    ''' </summary>
    Private Sub ComprobarPrimeraAutoria()

        Try
            Dim dSet As DataSet
            Dim sUsuario As String

            dSet = m_dSetDatosDocumento

            If dSet.Tables("documentos_renuncias_funciones_colegiados") IsNot Nothing AndAlso dSet.Tables("documentos_renuncias_funciones_colegiados").Rows.Count > 0 Then
                sUsuario = dSet.Tables("documentos_renuncias_funciones_colegiados").Rows(0)("ultima_modificacion_usuario_inicial")

                If sUsuario.StartsWith("CE ") Then
                    m_frmForm.WinLabelDatosDeColegiadoPorWeb.Text = Generic.Resources.ResourcesPool.GetString("TextDocumentoCreadoPor") & " CE"
                    m_frmForm.WinLabelDatosDeColegiadoPorWeb.Visible = True
                    m_frmForm.WinLabelDatosDeColegiadoPorWeb.Refresh()
                ElseIf sUsuario.StartsWith("WEB ") Then
                    m_frmForm.WinLabelDatosDeColegiadoPorWeb.Text = Generic.Resources.ResourcesPool.GetString("TextDocumentoCreadoPor") & " WEB"
                    m_frmForm.WinLabelDatosDeColegiadoPorWeb.Visible = True
                    m_frmForm.WinLabelDatosDeColegiadoPorWeb.Refresh()
                Else
                    m_frmForm.WinLabelDatosDeColegiadoPorWeb.Visible = False
                    m_frmForm.WinLabelDatosDeColegiadoPorWeb.Refresh()
                End If
            End If
            dSet = Nothing

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Builds the expediente form and hands it to FormShow; the document form below follows the
    ''' same pattern.
    ''' </summary>
    Friend Sub MenuIrAExpediente()
        Try
            Dim frmAM As FormExpediente
            frmAM = New FormExpediente(m_iIdExpediente)
            RaiseEvent FormShow(frmAM, True)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuIrADocumento()
        Try
            Dim frmAM As FormDocumentos
            frmAM = New FormDocumentos(m_iIdExpediente, m_iIdDocumento)
            RaiseEvent FormShow(frmAM, True)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Full reload: the Tag is "refrescar" while the colegiado combo is rebound, so the
    ''' SelectedIndexChanged that binding raises is ignored. The selected colegiado's data is then
    ''' loaded once, and the Tag returns to "load".
    ''' </summary>
    Friend Sub Refrescar()

        Try
            m_frmForm.Tag = "refrescar"
            ' Se muestran los datos de los colegiados 
            CargarComboColegiados()
            RefrescarDatosColegiado()
            m_frmForm.Tag = "load"
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Reloads everything that depends on the selected colegiado. CargarDatos must come first
    ''' because every later step reads the tables it refreshes. InicializarControles empties the
    ''' ListView before CargarListViewArchivos adds one row per file type, so rows do not accumulate
    ''' across reloads.
    ''' </summary>
    Friend Sub RefrescarDatosColegiado()

        Try
            ' Se sacan los datos de la BBDD
            CargarDatos()
            'Se activan y desactivan los controles dependiendo de los datos cargados 
            InicializarControles()

            ' The author label is updated here only when the TORNERA constant is false.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                'solo se comprueba la primera autoria en tramitación
                ComprobarPrimeraAutoria()
            End If

            ' Se carga los documentos
            CargarCheckListArchivos()

            'Se cargan los tipos renuncia/funcion
            CargarCheckListTiposrenuncias()

            'Se cargan los archivos asociados en este documento en el listviewArchivo
            CargarListViewArchivos()

            ' Se comprueba los menus de incidencias y los documentos físicos 
            ComprobarMenuIncidencias()

            'Se comrpueba si ya se han mostrado las observaciones de RevisionAdministracion.
            ComprobarMenuRevisionAdministrativa()

            'Se activa el menú de la documentacion 
            ComprobarTipoDocumentacionEntregadaRenuncias()
            'Se activa el menú de la documentacion 
            ComprobarMenuDocumentacion()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' For categories other than Renuncias, the notice form gets the expediente code and the
    ''' document id joined by a comma, the Papel format, and this class's own title type and
    ''' delegation. Renuncias goes through GestionarAvisosRenuncias instead.
    ''' </summary>
    Friend Sub MenuAvisos()

        Dim frmAM As FormAvisosManuales

        Try

            If m_frmForm.m_iIdTipoTramitacion <> ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Renuncias Then
                frmAM = New FormAvisosManuales(m_sCodExpediente & "," & m_iIdDocumento.ToString, m_iIdExpediente, m_iIdDocumento, ComponentesDeServidor.Constantes.ETipoSerie.Ninguna, _
                                             ComponentesDeServidor.Constantes.EReceptoresAvisosManuales.Otros, ComponentesDeServidor.Constantes.TiposFormatos.Papel, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
                RaiseEvent FormShow(frmAM, True)
            Else
                GestionarAvisosRenuncias()
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Sets the document to Tramitado at most once: when ComprobarEstados reports that state
    ''' already present, nothing is inserted. Repeated calls therefore add no duplicate state or
    ''' workflow entry. The state and the PendienteModificacionTecnica workflow entry are written by
    ''' two separate calls.
    ''' </summary>
    Friend Sub PonerEnTramite()

        Dim oDocumento As Documento

        Try
            oDocumento = New Documento
            If Not oDocumento.ComprobarEstados(m_iIdExpediente, m_iIdDocumento, ConstantesRegistro.EstadosDocumento.Tramitado) Then
                oDocumento.InsertarEstadoDocumento(Nothing, m_iIdDocumento, m_iIdExpediente, ConstantesRegistro.EstadosDocumento.Tramitado, New Object() {EstadoDeUsuario.UsuarioConectado})
                oDocumento.InsertarObjetoProceso(m_iIdDocumento, m_iIdExpediente, ConstantesRegistro.EstadosWorkflow.PendienteModificacionTecnica, New Object() {EstadoDeUsuario.UsuarioConectado})

            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Opens the new-incidence form and wires its Closed event to RefrescarMenuIncidencias, so the
    ''' incidence data and the view reload once the user closes it.
    ''' </summary>
    Friend Sub MuestraIncidenciasNuevo()

        Dim oFormIncidenciaDocNuevo As FormIncidenciasDocumentoNuevo

        Try
            oFormIncidenciaDocNuevo = New FormIncidenciasDocumentoNuevo(m_iIdExpediente, m_iIdDocumento, ComponentesDeServidor.Constantes.TiposFormatos.Papel, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
            oFormIncidenciaDocNuevo.CodigoDocumento = m_sCodExpediente
            AddHandler oFormIncidenciaDocNuevo.Closed, AddressOf RefrescarMenuIncidencias
            RaiseEvent FormShow(oFormIncidenciaDocNuevo, True)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#Region "Metodos Privados"

    ''' <summary>
    ''' Builds the server and client folders for this expediente, document and category; the
    ''' subfolder name comes from AppSettings and is set only for CFO and Renuncias. The relative
    ''' part is code\document\subfolder: code E1, document 7 and subfolder F give E1\7\F. The server
    ''' folder prepends the entity's DocumentacionDocumentos path, and the client folder the
    ''' absolute DocumentacionDescargadaDocumentos folder, both with a trailing backslash.
    ''' </summary>
    Private Sub CargarRutas()

        Dim oEntidad As Entidad
        Dim sPathBase As String
        Dim sDirectorioDocumentosDescargados As String
        Dim sRutaArchivo As String
        Dim sConfig As String

        Try

            If m_iIdTipotramitacion = ComponentesDeServidor.Constantes.TiposCategoriasArchivos.CFO Then
                sConfig = System.Configuration.ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionCFO")
            ElseIf m_iIdTipotramitacion = ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Renuncias Then
                sConfig = System.Configuration.ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionRenuncias")
            End If


            oEntidad = New Entidad

            sPathBase = oEntidad.GetPathConfig("DocumentacionDocumentos")

            sDirectorioDocumentosDescargados = System.Configuration.ConfigurationSettings.AppSettings.Get("DocumentacionDescargadaDocumentos")

            sRutaArchivo = Path.Combine(m_sCodExpediente, m_iIdDocumento)
            sRutaArchivo = Path.Combine(sRutaArchivo, sConfig)

            m_sRutaDocumentacionServidor = Path.Combine(sPathBase, sRutaArchivo) & "\"
            m_sRutaDocumentacionCliente = Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionDescargadaDocumentos"), sRutaArchivo) & "\"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Resets the editing state before data is shown: the ListView is emptied, the editing controls
    ''' are locked and the group is put in View mode. The Edit menu is disabled once
    ''' DatosEconomicosIntroducidos is recorded, and the only place in this class that enables it is
    ''' the user-name check that follows.
    ''' </summary>
    Private Sub InicializarControles()

        Dim oDocumento As New Documento

        Try
            '
            m_frmForm.ListViewArchivos.Items.Clear()
            HabilitarBotones(False)

            If oDocumento.ComprobarEstados(m_iIdExpediente, m_iIdDocumento, ConstantesRegistro.EstadosDocumento.DatosEconomicosIntroducidos) Then
                m_frmForm.WinMenuEditar.Enabled = False
            End If

            ' A fixed connected-user name overrides the state check above and keeps the Edit menu
            ' enabled.
            If EstadoDeUsuario.UsuarioConectado = "usercoag" Then
                'entrada por web
                m_frmForm.WinMenuEditar.Enabled = True
            End If

            m_frmForm.GroupBoxTramite.ChangeDisplayMode(DisplayModes.View)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Unlocks the editing controls only while they are locked, which is judged by a disabled save
    ''' button. They unlock when DatosEconomicosIntroducidos is not yet recorded, or for the same
    ''' fixed user name as in InicializarControles; otherwise the form stays read-only.
    ''' </summary>
    Private Sub ComprobarEdicion()

        Dim oDocumento As New Documento

        Try

            If Not m_frmForm.buttonGuardar.Enabled Then

                'Se habilitan los botones
                If Not oDocumento.ComprobarEstados(m_iIdExpediente, m_iIdDocumento, ConstantesRegistro.EstadosDocumento.DatosEconomicosIntroducidos) Then
                    'el documento no ha sido tarificado se puede editar 
                    HabilitarBotones(True)
                Else

                    'Ya está documento ha sido tarificado

                End If

                If EstadoDeUsuario.UsuarioConectado = "usercoag" Then
                    'entrada por web
                    HabilitarBotones(True)
                End If

            Else

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Switches all editing controls together, which is why ComprobarEdicion can use
    ''' buttonGuardar's state as the edit-mode marker. The renuncia-dependent controls are touched
    ''' only when the checklist has a selected value. The observations box becomes editable only
    ''' when enabling with the item at index 4 checked.
    ''' </summary>
    Private Sub HabilitarBotones(ByVal bValueEnabled As Boolean)

        Try
            'Botones
            m_frmForm.buttonGuardar.Enabled = bValueEnabled
            m_frmForm.buttonCancelar.Enabled = bValueEnabled

            'ARCHIVOS 
            m_frmForm.GroupBoxSubidaArchivos.enabled = bValueEnabled
            m_frmForm.WinMenuEliminarArchivoTramite.Enabled = bValueEnabled
            m_frmForm.checkedListTiposArchivos.Enabled = bValueEnabled
            m_frmForm.btnSubirArchivos.Enabled = bValueEnabled

            'TIPOS RENUNCIAS 
            m_frmForm.CheckedListBoxTiposRenuncia.Enabled = bValueEnabled
            m_frmForm.checkboxAviso.Enabled = bValueEnabled

            ' Se hablita la tabla de archivos. especial tratamiento 
            m_frmForm.checkedListTiposArchivos.Enabled = bValueEnabled
            m_frmForm.btnSubirArchivos.Enabled = bValueEnabled
            m_frmForm.CheckBoxEstrDoc.Enabled = bValueEnabled

            If m_frmForm.CheckedListBoxTiposRenuncia.SelectedValue IsNot Nothing Then
                If bValueEnabled AndAlso m_frmForm.CheckedListBoxTiposRenuncia.GetItemChecked(4) Then
                    m_frmForm.WinTextBoxObservaciones.ChangeDisplayMode(0)
                Else
                    m_frmForm.WinTextBoxObservaciones.ChangeDisplayMode(1)
                End If

                ' Enabling makes the delivered-documentation combo visible for every category,
                ' while disabling changes only its display mode and leaves its visibility as it
                ' was.
                If bValueEnabled Then
                    m_frmForm.ComboBoxTipoDocumentacionEntregada.Visible = True
                    m_frmForm.ComboBoxTipoDocumentacionEntregada.ChangeDisplayMode(0)
                Else
                    m_frmForm.ComboBoxTipoDocumentacionEntregada.ChangeDisplayMode(1)
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Binds the document's colegiados to ComboBoxEntidadTramite: column 1 of the first returned
    ''' table is displayed, and column 0 is the value used everywhere as the selected colegiado. The
    ''' first row is selected when there is one. An empty result leaves SelectedValue as Nothing,
    ''' which buttonGuardar and ListView_DoubleClick check for.
    ''' </summary>
    Private Sub CargarComboColegiados()

        Dim oDocumento As Documento
        Dim oDSet As DataSet
        Dim dr As DataRow

        Try
            'Se van a recuperar el id_colegiado, numero_colegiado, nombre, primer apellido 
            oDocumento = New Documento
            oDSet = oDocumento.DameColegiadosDeDocumento(m_frmForm.m_iIdExpediente, m_frmForm.m_iIdDocumento)

            '
            With m_frmForm.ComboBoxEntidadTramite
                .Items.Clear()
                .DataSource = oDSet.Tables(0)
                .DisplayMember = oDSet.Tables(0).Columns(1).ColumnName
                .ValueMember = oDSet.Tables(0).Columns(0).ColumnName

                If oDSet.Tables(0).Rows.Count <> 0 Then .SelectedIndex = 0
            End With

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Fetches the processing data for the Renuncias category and the selected colegiado into
    ''' m_dSetDatosDocumento; SelectedValue may be Nothing. It then keeps copies of the file-type
    ''' and archive tables that belong to no dataset, so DefaultView filters set later act on the
    ''' copies and not on the dataset's own tables.
    ''' </summary>
    Private Sub CargarDatos()

        Dim oDSet As DataSet
        Dim oDocumento As Documento

        Dim oCache As New CacheBDCliente

        Try

            oDSet = New DataSet
            oDocumento = New Documento
            m_dSetDatosDocumento = New DataSet


            If m_frmForm.ComboBoxEntidadTramite.SelectedValue IsNot Nothing Then
                Dim iIdColegiado As Integer = CInt(m_frmForm.ComboBoxEntidadTramite.SelectedValue)
            End If


            m_dSetDatosDocumento = oDocumento.GetInfoTramitacion(m_iIdExpediente, m_iIdDocumento, ResourcesPool.ActualLanguage, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Renuncias, m_frmForm.ComboBoxEntidadTramite.SelectedValue)
            m_dtTiposArchivos = m_dSetDatosDocumento.Tables(TABLA_TIPOS_ARCHIVOS).Copy

            '
            If m_dSetDatosDocumento.Tables(TABLA_ARCHIVOS) IsNot Nothing Then
                m_dtArchivos = m_dSetDatosDocumento.Tables(TABLA_ARCHIVOS).Copy
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Binds the file-type checklist to a freshly built table with the same schema and rows as
    ''' m_dtTiposArchivos. Binding a DataTable goes through its DefaultView, so binding
    ''' m_dtTiposArchivos itself would let the RowFilter set in MenuEliminarArchivo hide entries.
    ''' The DataSource is cleared first because Items.Clear is not allowed while a data source is
    ''' set.
    ''' </summary>
    Private Sub CargarCheckListArchivos()

        Dim drTipoArchivo As DataRow
        Dim drAux As DataRow()
        Dim bCheck As Boolean
        Dim j As Integer
        Dim index As Integer
        Dim dt As DataTable

        Try

            m_frmForm.checkedListTiposArchivos.DataSource = Nothing
            m_frmForm.checkedListTiposArchivos.Items.Clear()

            dt = m_dtTiposArchivos.Clone
            For Each drTipoArchivo In m_dtTiposArchivos.Rows()
                dt.Rows.Add(drTipoArchivo.ItemArray)
            Next

            m_frmForm.checkedListTiposArchivos.DataSource = dt
            m_frmForm.checkedListTiposArchivos.DisplayMember = "Nombre"
            m_frmForm.checkedListTiposArchivos.ValueMember = "Id_Tipo_Archivo"

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Binds the renuncia/función types and checks each type that has a stored row in
    ''' Documentos_Renuncias_funciones_Colegiados with the same first-column value. For example,
    ''' types 1, 3 and 5 with stored rows for 3 and 5 check the second and third items. Observations
    ''' are loaded only from a matched row of type Otros. The notice checkbox is checked only when
    ''' Mandar_Aviso of the first stored row is 1; DBNull leaves it unchecked.
    ''' </summary>
    Private Sub CargarCheckListTiposrenuncias()

        '
        Dim drTiposRenuncias_Funciones() As DataRow

        Try
            m_frmForm.CheckedListBoxTiposRenuncia.DataSource = Nothing

            m_frmForm.CheckedListBoxTiposRenuncia.Items.Clear()
            m_frmForm.WinTextBoxObservaciones.Text = ""

            m_frmForm.CheckedListBoxTiposRenuncia.DataSource = m_dSetDatosDocumento.Tables("Tipos_Renuncias_Funciones")
            m_frmForm.CheckedListBoxTiposRenuncia.DisplayMember = "Nombre"
            m_frmForm.CheckedListBoxTiposRenuncia.ValueMember = "Id_Tipo_Renuncia_funcion"

            For i As Integer = 0 To m_frmForm.CheckedListBoxTiposRenuncia.Items.Count - 1
                drTiposRenuncias_Funciones = m_dSetDatosDocumento.Tables("Documentos_Renuncias_funciones_Colegiados").Select("id_tipo_renuncia_funcion=" & m_frmForm.CheckedListBoxTiposRenuncia.Items(i)(0))
                If drTiposRenuncias_Funciones.GetLength(0) > 0 Then
                    'las renuncias/funciones entregadas se visualizan mostrando el checked_box lleno 
                    m_frmForm.CheckedListBoxTiposRenuncia.SetItemCheckState(i, CheckState.Checked)
                    'Si columna "id_tipo_renuncia_funcion" del datarow es igual ComponentesDeServidor.Constantes.TiposRenunciasFunciones.Otros se rellena el campo observaciones  
                    If drTiposRenuncias_Funciones(0)("id_tipo_renuncia_funcion") = ComponentesDeServidor.Constantes.TiposRenunciasFunciones.Otros Then
                        ' on hi ha opcions
                        m_frmForm.WinTextBoxObservaciones.Text = CType(drTiposRenuncias_Funciones(0)("observaciones"), String)
                    End If
                End If
            Next
            If m_dSetDatosDocumento.Tables("Documentos_Renuncias_funciones_Colegiados").Rows.Count > 0 AndAlso
               m_dSetDatosDocumento.Tables("Documentos_Renuncias_funciones_Colegiados").Rows(0).Item("Mandar_Aviso") IsNot DBNull.Value AndAlso
               m_dSetDatosDocumento.Tables("Documentos_Renuncias_funciones_Colegiados").Rows(0).Item("Mandar_Aviso") = 1 Then
                m_frmForm.checkboxAviso.Checked = True
            Else
                m_frmForm.checkboxAviso.Checked = False
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' For Renuncias the delivered-documentation combo is shown, with SelectedIndex set to the
    ''' stored id_tipo_documentacion_entregada of the first stored row, so stored values map
    ''' directly to combo positions. With no row or a null value, nothing is selected (-1). Other
    ''' categories hide the combo.
    ''' </summary>
    Private Sub ComprobarTipoDocumentacionEntregadaRenuncias()

        Try
            If m_frmForm.m_iIdTipoTramitacion = ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Renuncias Then
                'se muestra el combo de la documentación entregada
                m_frmForm.ComboBoxTipoDocumentacionEntregada.Visible = True

                'se selecciona la documentación entregada para el documento de renuncias funciones correspondiente al colegiado seleccionado 
                If m_dSetDatosDocumento.Tables("Documentos_Renuncias_funciones_Colegiados").Rows.Count > 0 AndAlso
                    Not m_dSetDatosDocumento.Tables("Documentos_Renuncias_funciones_Colegiados").Rows(0).Item("id_tipo_documentacion_entregada") Is DBNull.Value Then
                    m_frmForm.ComboBoxTipoDocumentacionEntregada.SelectedIndex = CType(m_dSetDatosDocumento.Tables("Documentos_Renuncias_funciones_Colegiados").Rows(0).Item("id_tipo_documentacion_entregada"), Integer)
                Else
                    m_frmForm.ComboBoxTipoDocumentacionEntregada.SelectedIndex = -1
                End If
            Else
                m_frmForm.ComboBoxTipoDocumentacionEntregada.Visible = False
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Marks the documentation menu from the DocumentacionNumero flag of the first Documento row.
    ''' True shows the picture with a red link, while false restores the user's context-menu colour.
    ''' A null or missing value leaves both unchanged. The menu is enabled in every case.
    ''' </summary>
    Private Sub ComprobarMenuDocumentacion()

        Try
            If m_dSetDatosDocumento.Tables("Documento") IsNot Nothing AndAlso m_dSetDatosDocumento.Tables("Documento").Rows.Count > 0 _
             AndAlso Not m_dSetDatosDocumento.Tables("Documento").Rows(0).Item("DocumentacionNumero") Is DBNull.Value Then
                If CType(m_dSetDatosDocumento.Tables("Documento").Rows(0).Item("DocumentacionNumero"), Boolean) Then
                    m_frmForm.WinMenuDocumentacion.PictureVisible = True
                    m_frmForm.WinMenuDocumentacion.EnabledLinkColor = Color.FromArgb(255, 0, 0)
                    m_frmForm.WinMenuDocumentacion.Refresh()
                Else
                    m_frmForm.WinMenuDocumentacion.PictureVisible = False
                    m_frmForm.WinMenuDocumentacion.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                    m_frmForm.WinMenuDocumentacion.Refresh()
                End If
            End If

            m_frmForm.WinMenuDocumentacion.Enabled = True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Adds one ListView row per file type, whether or not a file is stored for it: the row text is
    ''' the type id, followed by the type name. When m_dtArchivos has a row of that type, the first
    ''' such row adds file name, registration date, id_Estructura (empty text when null) and Ruta.
    ''' Types without a file get only two cells.
    ''' </summary>
    Private Sub CargarListViewArchivos()

        Dim lItem As ListViewItem
        Dim lSubItem As ListViewItem.ListViewSubItem


        Dim drTipoArchivo As DataRow
        Dim dv As DataView
        Dim sNombreArchivo As String
        Dim iIdNodoRecuperado As String

        Try

            For Each drTipoArchivo In m_dtTiposArchivos.Rows()

                lItem = New ListViewItem(drTipoArchivo("id_tipo_archivo").ToString)
                'ITEM----------------------------
                lItem.UseItemStyleForSubItems = False
                ' Item styles are kept separate from the sub-items, so the bold font applies only
                ' to the first cell, whose column is given zero width below.
                lItem.Font = New Font("Tahoma", 10, FontStyle.Bold)

                'TIPO ARCHIVO------------------------------
                lSubItem = New ListViewItem.ListViewSubItem(lItem, drTipoArchivo("Nombre").ToString)
                lItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {lSubItem})

                If Not m_dtArchivos Is Nothing Then

                    'NOMBRE ARCHIVO
                    dv = m_dtArchivos.DefaultView
                    ' The shared DefaultView filter is rewritten for each type, so a filter left
                    ' by MenuEliminarArchivo has no effect on the result.
                    dv.RowFilter = "Id_Tipo_Archivo= " & drTipoArchivo("Id_Tipo_Archivo")

                    If dv.Count > 0 Then
                        ' Only the file-name part of Ruta is displayed, and ListView_DoubleClick
                        ' and MenuEliminarArchivo build local and server paths from this displayed
                        ' name.
                        sNombreArchivo = IOUtils.GetFileNameFromPath(dv(0)("Ruta").ToString).Trim
                        lSubItem = New ListViewItem.ListViewSubItem(lItem, sNombreArchivo)
                        lSubItem.Text = sNombreArchivo
                        lItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {lSubItem})

                        'FECHA ALTA

                        lSubItem = New ListViewItem.ListViewSubItem(lItem, dv(0)("Fecha_Alta"))
                        lSubItem.Text = dv(0)("Fecha_Alta")
                        lItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {lSubItem})

                        'Id_estructura (referencia a la estructura documental)
                        iIdNodoRecuperado = IIf(dv(0)("id_Estructura") Is DBNull.Value, "", dv(0)("id_Estructura"))
                        lSubItem = New ListViewItem.ListViewSubItem(lItem, iIdNodoRecuperado)
                        lSubItem.Text = iIdNodoRecuperado
                        lItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {lSubItem})

                        'Ruta de archivo en el servidor donde esta alojado elarchivo
                        lSubItem = New ListViewItem.ListViewSubItem(lItem, dv(0)("Ruta"))
                        lSubItem.Text = dv(0)("Ruta")
                        lItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {lSubItem})

                    End If
                End If
                '
                m_frmForm.ListViewArchivos.Items.Add(lItem)

                'Escondo la primera columna 
                m_frmForm.ListViewArchivos.Columns(0).Width = 0

            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Reads a local file into a new array sized to the stream length: a 50,000-byte file gives a
    ''' 50,000-element array, and an empty file gives an empty array. A missing path returns Nothing
    ''' instead of throwing.
    ''' </summary>
    Private Function GetBytesFromPdf(ByVal sRutaArchivo As String) As Byte()

        Try
            If File.Exists(sRutaArchivo) Then
                Dim abyBuffer As Byte()
                Dim fsBuffer As New FileStream(sRutaArchivo, System.IO.FileMode.Open)

                ReDim abyBuffer(fsBuffer.Length - 1)
                fsBuffer.Read(abyBuffer, 0, fsBuffer.Length)
                fsBuffer.Close()

                Return abyBuffer
            Else
                Return Nothing
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Downloads a server file in compressed form through ServidorFicherosSeguro, writes the zip
    ''' under the configured CompressionPath and unpacks it to sFullPathToWrite. It returns True
    ''' once unpacking returns. Failures surface as exceptions rather than a False result, with
    ''' BusinessException passed through unchanged.
    ''' </summary>
    Public Function UnSecureReceiveZipFile(ByVal sFullPathToWrite As String, _
                                           ByVal sFullPathToRead As String) As Boolean
        Dim fStream As System.IO.FileStream
        Dim bytesZip() As Byte
        Dim sPath As String
        Dim sPathToZip As String
        Dim bResult As Boolean
        Dim sAbsoluteDirectory As String

        Try

            'crear ruta temporal para desccomprimir el archivo
            sPath = sFullPathToWrite.Substring(0, sFullPathToWrite.LastIndexOf("\"))
            'Si no existe el path, se crea 
            If Not Directory.Exists(sPath) Then Directory.CreateDirectory(sPath)
            '
            'download fichero comprimido procedente del path en el file server
            Dim ficherosSeguro As New SolteVan.ComponentesDeServidor.Seguridad.ServidorFicherosSeguro
            ' The target's parent folder is created first so the unpacked file has somewhere to
            ' go; the compressed content is then fetched whole into memory.
            bytesZip = ficherosSeguro.GetBufferZipFromFile(sFullPathToRead)

            'guarda archivo zip en una ruta temporal: path donde se van a descomprimir los bytes del zip
            sAbsoluteDirectory = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
            'Si no existe el path, se crea 
            If Not Directory.Exists(sAbsoluteDirectory) Then Directory.CreateDirectory(sAbsoluteDirectory)

            'Se crea un archivo con el nombre especificado, lo abre para leer/escribir y devuelve un objeto de transmisión Stream
            sPathToZip = IOUtils.getUniqueFileName(sAbsoluteDirectory, "Response.zip")
            ' getUniqueFileName supplies a not-yet-existing name based on Response.zip, which
            ' FileMode.CreateNew needs because it fails when the file is already present.
            fStream = New System.IO.FileStream(sPathToZip, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write)
            fStream.Write(bytesZip, 0, bytesZip.Length)

            'limpiar filestream abierto
            If Not (fStream Is Nothing) Then
                ' The stream is closed before unzipping so the archive is no longer held open for
                ' writing. The Finally block also closes it when an exception occurred earlier.
                fStream.Close()
                fStream = Nothing
            End If

            'Descomprime archivo zip. se obtiene el archivo de la ruta donde se descomprimen los bytes del zip 
            ComponentesDeServidor.Utilidades.UnzipResponse(sPathToZip, sFullPathToWrite)

            bResult = True

        Catch ex As BusinessException
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not fStream Is Nothing Then
                fStream.Close()
                fStream = Nothing
            End If
        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' Handler for the Closed event of the new-incidence form; it reloads the incidence info and
    ''' then the whole view with layout suspended. Unlike the other methods, it logs and swallows
    ''' exceptions instead of rethrowing, so a failure is not raised back into the form being
    ''' closed.
    ''' </summary>
    Private Sub RefrescarMenuIncidencias(ByVal sender As Object, ByVal e As EventArgs)

        Try
            'Se backea el dataSet
            Dim oDocumento As Documento
            oDocumento = New Documento
            oDocumento.DameDocumentoInfoIncidencias(m_iIdExpediente, m_iIdDocumento, m_dSetDatosDocumento)

            'Se controlan las incidencias para mostrarlas por el menu
            m_frmForm.SuspendLayout()
            ' Processes pending window messages before the reload starts.
            Application.DoEvents()

            Refrescar()

            m_frmForm.ResumeLayout(True)
        Catch ex As Generic.Log.LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Colours the incidence menu red when the first NumIncidenciasAbiertasDocumento row counts
    ''' more than zero open incidences. Otherwise it uses the user's colour, including when that
    ''' table is missing or empty. The picture follows Documento_Pendiente_Modificacion. Nothing
    ''' changes while the Documento table is missing or empty.
    ''' </summary>
    Private Sub ComprobarMenuIncidencias()

        Try
            If m_dSetDatosDocumento.Tables("Documento") IsNot Nothing AndAlso m_dSetDatosDocumento.Tables("Documento").Rows.Count > 0 Then

                If m_dSetDatosDocumento.Tables("NumIncidenciasAbiertasDocumento") IsNot Nothing AndAlso m_dSetDatosDocumento.Tables("NumIncidenciasAbiertasDocumento").Rows.Count > 0 Then
                    If m_dSetDatosDocumento.Tables("NumIncidenciasAbiertasDocumento").Rows(0).Item("NumIncidenciasAbiertas") > 0 Then
                        m_frmForm.WinMenuIrAIncidencias.EnabledLinkColor = Color.FromArgb(255, 0, 0)
                    Else
                        m_frmForm.WinMenuIrAIncidencias.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                    End If
                Else
                    m_frmForm.WinMenuIrAIncidencias.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                End If

                'Si el documento necesita incidencia, se activa la imagen
                If CType(m_dSetDatosDocumento.Tables("Documento").Rows(0).Item("Documento_Pendiente_Modificacion"), Boolean) Then
                    m_frmForm.WinMenuIrAIncidencias.PictureVisible = True
                Else
                    m_frmForm.WinMenuIrAIncidencias.PictureVisible = False
                End If

                m_frmForm.WinMenuIrAIncidencias.Enabled = True
                m_frmForm.WinMenuIrAIncidencias.Refresh()

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Opens the associated-documentation form with a title built from the resource text and the
    ''' trimmed expediente code. It also passes the entity's DocumentacionDocumentos path, the
    ''' configured download folder, and the relative path code\document, for example E1\7.
    ''' </summary>
    Friend Sub MenuDocumentacion()

        Dim oEntidad As Entidad
        Dim oFormDocumentacion As FormDocumentacion
        Dim sConfig As String
        Dim sDirDestino As String

        Try
            oEntidad = New Entidad

            sConfig = oEntidad.GetPathConfig("DocumentacionDocumentos")

            sDirDestino = System.Configuration.ConfigurationSettings.AppSettings.Get("DocumentacionDescargadaDocumentos")

            oFormDocumentacion = New FormDocumentacion(ResourcesPool.GetString("TextDocumentacionAsociada") & " " & m_sCodExpediente.Trim, _
                               sConfig, sDirDestino, m_sCodExpediente & "\" & m_iIdDocumento.ToString)

            RaiseEvent FormShow(oFormDocumentacion, True)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

#End Region

End Class

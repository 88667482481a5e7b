' Handles the clicks, double-clicks and menu actions of the expediente form. Grid and list clicks
' read the selected row from m_dSetExpediente or from the form's list views, then open the related
' colegiado, encargante, document or map. Menu actions open dialogs for addresses, incidences,
' document resynchronisation, advisory consultations and new documents. Refrescar reloads the
' dataset from scratch and then re-applies it to the controls and menu states in a fixed order.
' Each handler uses the same error pattern: a LogSavedException is rethrown as is, and any other
' exception is written to the remote log and replaced by a new LogSavedException, so each failure
' is logged once.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.GestionEconomica
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex.Entidades
Imports Syncfusion.Drawing
Imports Syncfusion.Grid
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Gui.Forms
Imports SolteVan.EvlaRex.Seguridad
Imports System.Environment
Imports System.Configuration
Imports Generic
Imports Generic.Log
Imports Generic.ServiceComponents

Partial Public Class FormExpedienteCode

#Region " Declaraciones y constantes "

#Region " Referidas a Colegiados y Encargantes"

    ''' <summary>
    ''' Opens the colegiado behind a clicked grid row. Clicks on header rows, and clicks made while
    ''' the dataset is missing or the Colegiados table is empty, are ignored.
    ''' </summary>
    Friend Sub dataGridColegiados_CellClick(ByVal sender As System.Object, _
                              ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try
            If (Not m_dSetExpediente Is Nothing AndAlso _
                m_dSetExpediente.Tables("Colegiados").Rows.Count > 0 AndAlso _
                CType(e, GridCellCancelEventArgs).RowIndex > sender.Model.Rows.HeaderCount) Then
                ' The check above rejects rows that are not above the grid's header count. The
                ' remaining grid row index is shifted down by one to address the DataTable, so a
                ' click on grid row 3 reads Colegiados row 2.
                Dim iCodigoColegiado As Integer = m_dSetExpediente.Tables("Colegiados").Rows(CType(e, GridCellCancelEventArgs).RowIndex - 1)(ID_COLEGIADO)
                Dim iCodigoEntidad As Integer = m_dSetExpediente.Tables("Colegiados").Rows(CType(e, GridCellCancelEventArgs).RowIndex - 1)(ID_ENTIDAD)

                ' When TORNERA is False, column 1 is reserved: clicking it only shows a resource
                ' message. Any other column opens the colegiado. When TORNERA is True, every
                ' column opens it.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    'Puedo pinchar por sí es un colegiado o un integrante
                    If CType(e, GridCellCancelEventArgs).ColIndex = 1 Then
                        WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextOperacionNavision"))
                    Else
                        Me.MostrarColegiado(iCodigoColegiado)
                    End If
                Else
                    Me.MostrarColegiado(iCodigoColegiado)
                End If
            End If
        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region
#End Region

#Region " Usuarios "
#End Region

#Region " Documentos "
    ''' -----------------------------------------------------------------------------
    ''' 
    ''' <summary>
    ''' Muestra el documento seleccionado
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Friend Sub WinListViewDocumentos_ItemDblClick()
        Try
            ' An empty list does nothing. Otherwise the first selected item supplies the document
            ' code from its first sub-item.
            If m_frmMeFormExpediente.WinListViewDocumentos.Items.Count > 0 Then
                ' Only numeric text is parsed as a document code. Any other text in that column
                ' makes the double-click do nothing.
                If IsNumeric(Me.m_frmMeFormExpediente.WinListViewDocumentos.Items(m_frmMeFormExpediente.WinListViewDocumentos.SelectedItems(0).Index).SubItems(0).Text) Then
                    Dim iCodDoc As Integer = CType(Me.m_frmMeFormExpediente.WinListViewDocumentos.Items(m_frmMeFormExpediente.WinListViewDocumentos.SelectedItems(0).Index).SubItems(0).Text, Integer)
                    m_frmMeFormExpediente.MostrarDocumento(iCodDoc)
                End If
            End If
        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region " Direcciones "
    ''' <summary>
    ''' Cuando pinchan sobre una dirección, se abre la localización en google maps.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub WinListViewDirecciones_ItemDblClick()
        Dim sMapa As String = ""
        Try
            If m_frmMeFormExpediente.WinListViewDirecciones.Items.Count > 0 Then

                m_frmMeFormExpediente.WinListViewDirecciones.ShowHandCursor = True
                ' Sub-item 6 of the selected address holds the cadastral reference. When it is
                ' present, the map URL comes from EntidadGenerica for the Google Maps map type.
                Dim sReferenciaCatastral As String = m_frmMeFormExpediente.WinListViewDirecciones.Items(m_frmMeFormExpediente.WinListViewDirecciones.SelectedItems(0).Index).SubItems(6).Text
                If sReferenciaCatastral <> "" Then
                    Dim entidadgenerica As New EntidadGenerica
                    sMapa = entidadgenerica.GetUrlMapaReferenciaCatastral(sReferenciaCatastral, ComponentesDeServidor.Constantes.TiposMapasReferenciaCatastral.GoogleMaps)
                Else
                    ' Without a cadastral reference, a Google Maps text query is built from a
                    ' fixed prefix, sub-item 2 and then sub-item 0. For example, "Lugo" and "Rúa
                    ' Nova 5" give the query "España Galicia Lugo Rúa Nova 5".
                    Dim sProvincia As String = "España Galicia"
                    sProvincia += " " & m_frmMeFormExpediente.WinListViewDirecciones.Items(m_frmMeFormExpediente.WinListViewDirecciones.SelectedItems(0).Index).SubItems(2).Text
                    sProvincia += " " & m_frmMeFormExpediente.WinListViewDirecciones.Items(m_frmMeFormExpediente.WinListViewDirecciones.SelectedItems(0).Index).SubItems(0).Text
                    sMapa = "http://maps.google.es/maps?hl=es&q=" & sProvincia
                End If

                ' sMapa stays empty only when the cadastral lookup returns an empty URL, and then
                ' nothing is opened.
                If sMapa <> "" Then
                    ' A failure to launch the URL is swallowed here, so it never reaches the outer
                    ' handler and is neither logged nor shown.
                    Try
                        IOUtils.StartFile(sMapa)
                    Catch ex As Exception

                    End Try

                End If

            End If
        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Encargantes"
    Friend Sub WinListViewEncargantes_ItemDblClick()
        Try
        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Muestra la información del colegiado que se ha pinchado
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub dataGridEncargantes_CellClick(ByVal sender As System.Object, _
                              ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try
            ' Same row mapping as the colegiados grid: grid row n reads Encargantes row n - 1.
            ' Clicks while the dataset is missing, the table is empty, or on header rows are
            ' ignored.
            If (Not m_dSetExpediente Is Nothing AndAlso _
               m_dSetExpediente.Tables("Encargantes").Rows.Count > 0 AndAlso _
               CType(e, GridCellCancelEventArgs).RowIndex > sender.Model.Rows.HeaderCount) Then

                Dim iCodigoEntidad As Integer = m_dSetExpediente.Tables("Encargantes").Rows(CType(e, GridCellCancelEventArgs).RowIndex - 1)(ID_ENTIDAD)
                Dim iTipoOrganismo As Integer = m_dSetExpediente.Tables("Encargantes").Rows(CType(e, GridCellCancelEventArgs).RowIndex - 1)(ID_TIPO_ORGANISMO)
                ' Column 1 is reserved only when TORNERA is False. Otherwise the entity code and
                ' organism type of the row are passed to MostrarEncargante.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    ' Puedo pinchar por sí es un colegiado o un integrante
                    If CType(e, GridCellCancelEventArgs).ColIndex = 1 Then
                        WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextOperacionNavision"))
                    Else
                        Me.MostrarEncargante(iCodigoEntidad, iTipoOrganismo)
                    End If
                Else
                    Me.MostrarEncargante(iCodigoEntidad, iTipoOrganismo)
                End If
            End If
        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

#Region " Refresco de la pantalla "
    Friend Sub Refrescar()
        Try 'Prefiero cargar desde cero, porque el documento se sincronice 
            ' The dataset must be reloaded first, because every later step reads m_dSetExpediente.
            ' For example, ComprobarConsultasVinculadas reads its "consulta" table.
            Me.CargarDataSetExpediente()

            ' Dataset con la información de los controles
            Me.CargarDataSetExpedienteEnControles()
            ' The antecedent icon and the menu permissions are re-evaluated against the freshly
            ' loaded data.
            Me.ComprobarMostrarIconoAntecedente()
            'Comprobar si tiene permisos para realizar acciones, si el expediente está de baja
            Me.ComprobarHabilitacionPermisosMenu()

            ' Por si se ha creado alguna consulta de asesoria se lee de la consulta.
            Me.ComprobarConsultasVinculadas()

            ' Shows or hides the work-type controls for the data just loaded.
            Me.MostrarOcultarTipoTrabajoSegunnuevomodelo()

            ' Documentos
            Me.MostrarDatosDeDocumentos(True)

            ' Runs last, after the document list has been refreshed.
            Me.ComprobarExpurgo()

        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Menús"

    ''' <summary>
    ''' Looks up the advisory consultations linked to the expediente for the connected user. When
    ''' more than one exists, it lets the user pick one in a selection dialog.
    ''' </summary>
    Friend Sub m_MenuAsesoria_Click()
        Dim expedienteBr As New Expediente
        Dim sMensaje As String
        Dim dSetConsultasAsesoria As DataSet
        Dim formSeleccion As FormSeleccionElementos
        Try
            Try
                ' Any failure of this query is swallowed, for instance when the user has no
                ' access. dSetConsultasAsesoria then stays Nothing and the method takes no further
                ' action.
                dSetConsultasAsesoria = expedienteBr.dSetConsultasAsesoriaExpediente(m_frmMeFormExpediente.CodigoExpediente, EstadoDeUsuario.UsuarioConectado, EstadoDeUsuario.UsuarioConectadoClave)
            Catch ex As Exception
                'Es posible que el usuario no tenga acceso a la consulta
                'Que ossé, que pilla el dset vacío
            End Try

            ' Nothing, or a first table with zero rows, ends the method with no visible effect.
            If (dSetConsultasAsesoria Is Nothing OrElse dSetConsultasAsesoria.Tables(0).Rows.Count <= 0) Then
            Else
                If (dSetConsultasAsesoria.Tables(0).Rows.Count > 1) Then
                    ' A selection dialog appears only when there are two or more rows, and only
                    ' codigoConsulta, ambitoXestion and asunto are shown as columns.
                    formSeleccion = New FormSeleccionElementos(dSetConsultasAsesoria.Tables(0), False,
                                       Resources.ResourcesPool.GetString("TextConsultasRelacionadasSeleccion"), New String() {" "})
                    formSeleccion.ChangeColor()
                    formSeleccion.ChangeLanguage(Resources.ResourcesPool.Manager)
                    formSeleccion.ColumnasVisibles = New String() {"codigoConsulta", "ambitoXestion", "asunto"}


                    If (formSeleccion.ShowDialog = DialogResult.OK) Then
                        Dim dTableSeleccion As DataTable
                        dTableSeleccion = formSeleccion.dTableSeleccion
                        If (dTableSeleccion.Rows.Count > 0) Then
                            ' Consulta and subconsulta are read from the first selected row, so
                            ' only one selection is used even if the dialog returns more.
                            Dim nConsulta As String = dTableSeleccion.Rows(0).Item("consulta")
                            Dim nSubconsulta As String = dTableSeleccion.Rows(0).Item("subconsulta")
                            Try
                            Catch ex As Exception
                                WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextMessageUsuarioNoTienePermisos"))
                            End Try
                        End If
                    End If
                Else
                End If

                ' When message text exists, it is shown in a non-modal, resizable 1050×800
                ' information window with scrolling and without image, check box or cancel button.
                If sMensaje <> "" Then
                    Dim formInformacion As New UtilityForms.FormInformacion(Resources.ResourcesPool.GetString("TextConsultasRelacionadas"), sMensaje)
                    formInformacion.ChangeColor()
                    formInformacion.ChangeLanguage(Resources.ResourcesPool.Manager)
                    formInformacion.ShowImage = False
                    formInformacion.Width = 1050
                    formInformacion.Height = 800
                    formInformacion.ShowScrollBar = True
                    formInformacion.FormBorderStyle = FormBorderStyle.Sizable
                    formInformacion.ShowCheck = False
                    formInformacion.ShowCancel = False
                    formInformacion.Show()
                End If

            End If

        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
            ' The selection dialog is disposed here whether it was shown, cancelled or interrupted
            ' by an exception.
            If formSeleccion IsNot Nothing Then
                formSeleccion.Dispose()
            End If
            expedienteBr = Nothing
            dSetConsultasAsesoria = Nothing
        End Try
    End Sub

#Region " Habilitar Menú Principal "
    ''' <summary>
    ''' Sets the documentation menu's look from the DocumentacionNumero flag of the first Expediente
    ''' row. True shows the picture with a red link, and False hides it and restores the user's menu
    ''' colour.
    ''' </summary>
    Private Sub ComprobarMenuDocumentacion()
        Try
            ' No Expediente row, or a DBNull flag, leaves the menu's appearance unchanged, but it
            ' is still enabled below.
            If Not m_dSetExpediente.Tables("Expediente") Is Nothing AndAlso m_dSetExpediente.Tables("Expediente").Rows.Count > 0 AndAlso _
               Not m_dSetExpediente.Tables("Expediente").Rows(0).Item("DocumentacionNumero") Is DBNull.Value Then
                ' The flag is converted with VB rules, so a numeric 0 gives False and any other
                ' number gives True.
                If CType(m_dSetExpediente.Tables("Expediente").Rows(0).Item("DocumentacionNumero"), Boolean) = True Then
                    m_frmMeFormExpediente.WinMenuDocumentacion.PictureVisible = True
                    m_frmMeFormExpediente.WinMenuDocumentacion.EnabledLinkColor = Color.FromArgb(255, 0, 0)
                    m_frmMeFormExpediente.WinMenuDocumentacion.Refresh()
                Else
                    m_frmMeFormExpediente.WinMenuDocumentacion.PictureVisible = False
                    m_frmMeFormExpediente.WinMenuDocumentacion.EnabledLinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                    m_frmMeFormExpediente.WinMenuDocumentacion.Refresh()
                End If
            End If
            'Siempre habilitamos el menu, si realmente es un presupuesto nuevo la documentaciópn no existira, por o tanto
            'no es relevante
            m_frmMeFormExpediente.WinMenuDocumentacion.Enabled = True
        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Colours the advisory menu red when the dataset's "consulta" table has rows, and uses the
    ''' user's menu colour otherwise. Both branches enable the menu.
    ''' </summary>
    Private Sub ComprobarConsultasVinculadas()
        Dim expedienteBr As New Expediente
        Try


            'Dos posibles colores para la letra.
            '   Negro: significa que no hay ninguna consulta de asesoría vinculada hasta el momento
            '   Rojo: significaque ya hay consultas de asesoríavinculadas
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                If (Not m_dSetExpediente Is Nothing AndAlso
                    Not m_dSetExpediente.Tables("consulta") Is Nothing AndAlso
                     m_dSetExpediente.Tables("consulta").Rows.Count > 0) Then
                    m_frmMeFormExpediente.WinMenuAsesoria.EnabledLinkColor = Color.Red
                    m_frmMeFormExpediente.WinMenuAsesoria.Enabled = True
                Else
                    m_frmMeFormExpediente.WinMenuAsesoria.EnabledLinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                    m_frmMeFormExpediente.WinMenuAsesoria.Enabled = True
                End If
            End If

        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

#Region " Documentos "

    ''' <summary>
    ''' Handles the documents form's EliminarDocumento event without using its arguments.
    ''' </summary>
    Private Sub OnEliminarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodExp As String) Handles frmDocumentos.EliminarDocumento
        Dim dtDocumentos As DataTable
        Try
            ' The document list is refilled from dTableGetDocumentosDeExpediente only when the
            ' form's Tag is empty. Otherwise the list is left as it was.
            If m_frmMeFormExpediente.Tag = "" Then
                dtDocumentos = dTableGetDocumentosDeExpediente()
                RellenarListViewDocumentos(dtDocumentos)
            End If

        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
            dtDocumentos = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Opens the resynchronisation dialog modally for the current expediente id and code.
    ''' </summary>
    Friend Sub DocumentosReSincronizar()
        Dim frm As FormDocumentosReSincronizar
        Try
            frm = New FormDocumentosReSincronizar(m_frmMeFormExpediente.IdExpediente, m_frmMeFormExpediente.CodigoExpediente)
            frm.ChangeLanguage(Resources.ResourcesPool.Manager)
            frm.ShowDialog()
        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
            ' The dialog is disposed even when opening or showing it throws.
            If frm IsNot Nothing Then
                frm.Dispose()
            End If
            frm = Nothing
        End Try
    End Sub

#End Region



#End Region
#Region " Botón de menú Documentación "

#End Region

#Region "Menú Editar"
    Friend Sub MenuEditarDatos()
        Try
            ' Layout is suspended while the form switches to edit mode, so its controls are laid
            ' out once, on ResumeLayout.
            m_frmMeFormExpediente.SuspendLayout()
            m_frmMeFormExpediente.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_frmMeFormExpediente.ResumeLayout()
        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    Friend Sub MenuEditarDirecciones()
        Try
            ' An IdExpediente of -1 is refused with an error message, and no address dialog is
            ' opened.
            If m_frmMeFormExpediente.IdExpediente = -1 Then
                WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextCondicionEditar"))
            Else
                ' The address dialog is modal. After it closes, the addresses dataset is reloaded
                ' before it is pushed into the controls, so the list shows the edits just made.
                Dim frm As FormDirecciones = New FormDirecciones(m_frmMeFormExpediente.IdExpediente, ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente, False)
                frm.ChangeLanguage(Resources.ResourcesPool.Manager)
                frm.ChangeColor()
                frm.ShowDialog()
                frm.Close()
                m_frmMeFormExpediente.Refresh()
                Me.CargarDataSetDirecciones()
                Me.CargarDataSetDireccionesEnControles()
                m_frmMeFormExpediente.WinLabelDomicilios.Visible = True
            End If
        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens the incidence book for the expediente, labelled with the title text and the first
    ''' address.
    ''' </summary>
    Friend Sub MenuVerEditarIncidencias()
        Dim frm As FormLibroDeIncidenciasNuevo
        Dim sDireccion As String
        Dim sLocalidad As String
        Dim dSetColegiados As DataSet
        Dim expedienteBr As New Expediente
        Try
            ' The address is sub-item 0 and sub-item 2 of the first list row joined by a space, so
            ' "Rúa Nova 5" and "Lugo" give "Rúa Nova 5 Lugo". An empty list gives a single space.
            If m_frmMeFormExpediente.WinListViewDirecciones.Items.Count > 0 Then
                sDireccion = m_frmMeFormExpediente.WinListViewDirecciones.Items(0).SubItems(0).Text
                sLocalidad = m_frmMeFormExpediente.WinListViewDirecciones.Items(0).SubItems(2).Text
                sDireccion = sDireccion & " " & sLocalidad
            Else
                sDireccion = " "
                sLocalidad = ""
            End If

            If m_frmMeFormExpediente.IdExpediente = -1 Then
                WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextCondicionEditar"))
            Else
                dSetColegiados = expedienteBr.GetColegiadosExpedienteParaLibrosOrdenesIncidencias(m_frmMeFormExpediente.IdExpediente)
                ' The form receives the current Colegiados and Encargantes tables of
                ' m_dSetExpediente. Showing it is left to the FormShow event's handler.
                frm = New FormLibroDeIncidenciasNuevo(m_frmMeFormExpediente.IdExpediente, m_frmMeFormExpediente.CodigoExpediente, m_frmMeFormExpediente.CodigoArchivoExpediente, m_dSetExpediente.Tables("Colegiados"), m_dSetExpediente.Tables("Encargantes"), m_frmMeFormExpediente.WinTextBoxTitulo.Text, sDireccion)
                RaiseEvent FormShow(frm, True, -1)
            End If
        Catch oExc As LogSavedException
            Throw oExc
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region " Documento "

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' <summary>
    ''' crea un documento asociado al expediente
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Friend Sub MostrarDocumentoNuevo()
        Try

            ' A new document needs at least one address. Without one, only the requirements
            ' message is shown.
            If m_frmMeFormExpediente.WinListViewDirecciones.Items.Count > 0 Then

                ' Creation continues when TORNERA is True, or when the configured
                ' CodDelegacionDigital differs from the user's delegation code. Otherwise a
                ' message says digital documents cannot be created here.
                If ComponentesDeServidor.Constantes.TORNERA OrElse ConfigurationSettings.AppSettings.Item("CodDelegacionDigital") <> EstadoDeUsuario.CodigoDelegacion Then
                    ' When this check returns False, nothing further happens and no message is
                    ' shown.
                    If Utilidades.ComprobarNuevasTablasTipos() Then
                        If m_frmMeFormExpediente.bNuevoModeloTrabajos Then
                            ' Fills m_dSetDatosAsistente and m_dSetTiposAsistente, which the
                            ' checks below and the wizard rely on.
                            Utilidades.GetDatosAsistenteDocumentoNuevo(m_frmMeFormExpediente.IdExpediente, m_dSetDatosAsistente, m_dSetTiposAsistente)

                            ' With no documents yet, the first one must carry the commission, so
                            ' the wizard is launched with its first flag set.
                            If m_dSetDatosAsistente.Tables("Documentos_Expediente").Rows.Count = 0 Then
                                Utilidades.MensajeInicialRequerirEncomendaPrimerDocumentoEnExpedienteNuevoModelo()
                                LanzarAsistenteDocumentoNuevo(True, False)
                            Else
                                ' A result of 0 from the commission check on an expediente that
                                ' already has documents launches the wizard with its second flag
                                ' set instead.
                                If Utilidades.ComprobarComunicacionEncomenda(m_dSetDatosAsistente) = 0 Then
                                    Utilidades.MensajeRequerirEncomendaEnExpedienteExistente()
                                    LanzarAsistenteDocumentoNuevo(False, True)
                                Else
                                    Dim expedientebr As New Expediente

                                    ' With documents and commission communication present, the
                                    ' wizard is launched without either flag only if the business
                                    ' layer allows new works. Otherwise a message is shown.
                                    If expedientebr.ComprobarSiEsPosibleCrearNuevosTraballos(m_frmMeFormExpediente.IdExpediente, False) Then
                                        LanzarAsistenteDocumentoNuevo(False, False)
                                    Else
                                        WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextultimaComunicacionEncargoNoVisada"))
                                    End If
                                End If
                            End If
                        Else
                            ' Without the new work model, the older documents form is handed to
                            ' the FormShow event's handler.
                            Dim frm As New FormDocumentos(m_frmMeFormExpediente.IdExpediente)
                            RaiseEvent FormShow(frm, True, -1)
                        End If
                        ' The cursor is reset to the default after either model's path.
                        m_frmMeFormExpediente.Cursor = System.Windows.Forms.Cursors.Default

                    End If
                Else
                    WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageNoEsPosibleCreardocumentosdigitales"))
                End If
            Else
                WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextNuevoDocumentoRequisitos"))
            End If
        Catch oExc As LogSavedException
            ' Both catch branches reset the cursor first, so a failure never leaves it in a
            ' different state.
            m_frmMeFormExpediente.Cursor = System.Windows.Forms.Cursors.Default
            Throw oExc
        Catch exception As Exception
            m_frmMeFormExpediente.Cursor = System.Windows.Forms.Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

End Class

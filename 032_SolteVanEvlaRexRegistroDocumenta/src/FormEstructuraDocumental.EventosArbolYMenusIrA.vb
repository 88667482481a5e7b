' Handles keyboard, selection and label-edit events of the structure tree, the "go to" and
' new-item menu clicks, and node-attribute helpers, passing almost all real work to m_oFrmCode.
' Every wrapper follows one error pattern: a LogSavedException shows its own message, while any
' other exception is first written to the remote log and then shown as the default error. Most
' tree work waits until m_oFrmCode.m_bFormLoad is set, and m_bIgnorarEvento suppresses
' context-menu updates, file info and the cursor reset. The TORNERA constant splits AfterSelect
' between the info-panel path and the menu and insertion-mode path.
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic.Log
Imports Generic.Security
Imports Generic.Resources
Imports SolteVan.EvlaRex.Seguridad
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports MRG.Controls.UI
Imports SolteVan.ComponentesDeServidor.Entidades

Partial Public Class FormEstructuraDocumental
    Inherits Gui.Forms.WinForm

#Region "Miembros y Eventos"

#End Region


#Region "Métodos para el manejo de eventos de controles"
    ''' <summary>
    ''' The Boolean result is returned as Object and is True only when a Delete press ran one of the
    ''' two delete actions. It stays False for other keys or when an exception is caught.
    ''' </summary>
    Public Overridable Function treeEstructura_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) As Object Handles treeEstructura.KeyDown
        Dim bRet As Boolean
        Try
            ' Si es la tecla borrar
            ' Comprobar si se abre el menu o borramos el fichero.
            If (e.KeyCode = Keys.Delete AndAlso Not chkHistorico.Checked) And (Not Me.m_MenuBorrarFichero Is Nothing) AndAlso Me.m_MenuBorrarFichero.Enabled Then
                ' Only runs when the file-delete menu exists and is enabled and the history
                ' checkbox is off, so the key follows the same rules as the menu item.
                m_oFrmCode.m_MenuBorrarExcluirFichero_Click()
                bRet = True
            End If
            ' Independent of the branch above, so one Delete press can run both. It applies only
            ' to directory nodes whose EnvioCompleto attribute is not "1" and only while the
            ' folder's delete-files button is enabled.
            If e.KeyCode = Keys.Delete AndAlso Not chkHistorico.Checked AndAlso buttonInfoDirectorioBorrarArchivos.Enabled AndAlso ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Directorio AndAlso Not ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto) = "1" Then
                m_oFrmCode.BorrarArchivosCarpeta()
                bRet = True
            End If
            ' Runs after every key, not only Delete, so keyboard moves keep the multi-selection
            ' state and highlighting in step with the tree.
            m_oFrmCode.ComprobarMultiSeleccion()
            m_oFrmCode.RepintaSeleccionados()
            ' Enter first runs the double-click action and then toggles expand or collapse,
            ' passing Nothing as sender and args.
            If e.KeyCode = Keys.Enter Then m_oFrmCode.treeEstructura_DoubleClick()
            If e.KeyCode = Keys.Enter Then m_MenuExpandirContraer_Click(Nothing, Nothing)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
        Return (bRet)
    End Function

    ''' <summary>
    ''' Forwards the same sender and event args to m_oFrmCode, so the edit is handled entirely
    ''' there.
    ''' </summary>
    Public Sub treeEstructura_BeforeLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles treeEstructura.BeforeLabelEdit
        Try
            m_oFrmCode.treeEstructura_BeforeLabelEdit(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Returns whatever DescargaDocSiNecesario reported. It returns False when the guard below
    ''' fails, and on an error the Function ends without a value, which is also False.
    ''' </summary>
    Protected Overridable Function treeEstructura_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) As Boolean Handles treeEstructura.AfterSelect
        'En el Tortafen Estudio no queremos mostrar el panel gestión de archivos al modo insercion archivos porque no queremos que nos permita añadir nuevos archivos,
        'en su lugar queremos que se pueda cambiar la información de estado y encargos:
        Dim bDescarga As Boolean
        Try
            ' Work starts only once the form has loaded or when the form's Tag holds a number.
            ' Before that, selection changes made while filling the tree do nothing here.
            If Not m_oFrmCode Is Nothing AndAlso (m_oFrmCode.m_bFormLoad Or IsNumeric(Tag)) Then
                bDescarga = m_oFrmCode.DescargaDocSiNecesario()
                ' The context menu is left unchanged while events are being ignored, for example
                ' during programmatic selection.
                If Not m_bIgnorarEvento Then m_oFrmCode.m_oContextMenu_Update()
                ' The multi-selection check is needed only when more than one node is selected. A
                ' single selection is handled by the panels further down.
                If m_oFrmCode.m_bFormLoad AndAlso treeEstructura.SelectedNodes.Count > 1 Then
                    m_oFrmCode.ComprobarMultiSeleccion()
                    m_oFrmCode.RepintaSeleccionados()
                End If
                ' Skips the list-view refresh only when all three hold: thematic view mode is on,
                ' the root node (Nodes(0)) is selected, and a refresh is in progress. Any other
                ' combination refreshes the list.
                If Not bModoVistatematica OrElse (Not treeEstructura.SelectedNode.Equals(treeEstructura.Nodes(0)) OrElse Not m_bRefrescando) Then m_oFrmCode.ActualizarListView()
                ' Outside TORNERA mode, the file info and the status and actions panel are shown
                ' for the new selection.
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    DesplegarInfoDeFichero(True)
                    ' Both panels describe a single item, so they are redrawn only when exactly
                    ' one node is selected.
                    If m_oFrmCode.m_bFormLoad AndAlso Not treeEstructura.SelectedNodes Is Nothing AndAlso treeEstructura.SelectedNodes.Count = 1 Then
                        'Aniadido para que si esta en modo inserccion y se sale y se vuelve al mismo directorio que siga en modo inserction
                        m_oFrmCode.DesplegarInfoEstadoyAccionesDeDocumentoODirectorioOFichero(True)
                        ' Como se inhibe el treeEstructura_AfterSelect del classManager desde formEstructuraDocumentalManager para el tema se que se quede en modo insercion, aquí también aunque el sender sea Me treeEstructura, hay que dejar que haga lo que hace
                        picturedownToolTip_Click(sender, e)
                    End If
                End If
            End If
            ' In Tortafen Estudio the info panels above are skipped. The menu items and
            ' insertion-mode state are recomputed for every selection instead, even before the
            ' form has loaded.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' In TORNERA mode this block runs even when the guard above was false, so the menu
                ' items stay current during loading.
                m_oFrmCode.ActualizarItemsMenuCtxt()
                ComprobarQueDebemosMostrarEnModoInsercionArchivosAlCambiarTrabajo()
            End If
            ' Reached only when no exception was thrown. Both catch blocks fall through to
            ' OperacionesSiError and leave the result False.
            Return bDescarga
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            ' After the message, OperacionesSiError runs so the form can recover from the failed
            ' selection.
            OperacionesSiError()
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            OperacionesSiError()
        Finally
            ' Runs even after an error. The cursor is left alone in Tortafen Estudio mode and
            ' while events are being ignored.
            If (Not SolteVan.ComponentesDeServidor.Constantes.TORNERA) And Not m_bIgnorarEvento Then Cursor = Cursors.Default
        End Try
    End Function
    ''' <summary>
    ''' For the selected node, decides whether the new-folio button (buttonAsimilar) is enabled and
    ''' whether an open file-insertion panel must close. It is called from AfterSelect only in
    ''' TORNERA mode.
    ''' </summary>
    Private Sub ComprobarQueDebemosMostrarEnModoInsercionArchivosAlCambiarTrabajo()
        Try
            If m_oFrmCode.m_bFormLoad Then
                Dim bMostrarBotonNuevoFolio As Boolean ' si es un trabajo de duplicidad en el que se puede insertar folios
                'A estos hay que mostrarle el modo insercion de archivo que le permita añadir folios
                'Lo teatro de forma específica porque con tener una modalidad presentación ponía el modo insercion, pero al abrir el expediente cargaba el panel y ahora no queremos que lo cargue, sino que lo cargue solo si se ha marcado getInsercionFicheroOdocumento
                If Not ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto) = "1" Then
                    ' The flag is set only when the node has a title-document type and no
                    ' presentation modality (DBNull), and the types table has exactly two open
                    ' rows (fecha_final null) for that type id. For example, type 7 with two open
                    ' group rows enables the button, while three rows or a set modality leave it
                    ' disabled.
                    If Not ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento) Is Nothing AndAlso m_dSetTipos.Tables("Tipos_Documentos_Grupos_Documentales").Select("fecha_final is null and id_tipo_documento=" & ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento)).Length = 2 AndAlso ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.ModadalidadPresentacion) Is DBNull.Value Then
                        bMostrarBotonNuevoFolio = True
                    End If
                End If
                ' A visible insertion panel closes when the node's send is complete. It also
                ' closes when a presentation modality is set, and in that case the status and
                ' actions panel is shown in its place.
                If PanelGestorArchivos.Visible Then
                    If ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto) = "1" Then
                        FinalizarModoInsercionArchivos()
                    ElseIf Not ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto) = "1" AndAlso Not ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.ModadalidadPresentacion) Is DBNull.Value Then
                        FinalizarModoInsercionArchivos()
                        m_oFrmCode.DesplegarInfoEstadoyAccionesDeDocumentoODirectorioOFichero(True)
                    End If
                End If
                ' The button is only changed after the form has loaded, so before that its
                ' previous enabled state stays as it was.
                If bMostrarBotonNuevoFolio Then
                    buttonAsimilar.Enabled = True
                Else
                    buttonAsimilar.Enabled = False
                End If
            End If

            ' Runs whether or not the form has loaded, so the insertion-mode title label always
            ' matches the current node.
            m_oFrmCode.ActualizarLabelTituloModoInsercionArchivosTrabajo()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            OperacionesSiError()
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            OperacionesSiError()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Shows the status and actions panel only after the form has loaded and when exactly one node
    ''' is selected. Otherwise it does nothing.
    ''' </summary>
    Public Sub DesplegarInfoDeDocumentoODirectorioOFichero(ByVal bDesplegarInfo As Boolean)
        Try
            If m_oFrmCode.m_bFormLoad Then
                If Not treeEstructura.SelectedNodes Is Nothing AndAlso treeEstructura.SelectedNodes.Count = 1 Then

                    m_oFrmCode.DesplegarInfoEstadoyAccionesDeDocumentoODirectorioOFichero(True)
                End If
            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            OperacionesSiError()
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            OperacionesSiError()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' The plain And evaluates m_bIgnorarEvento as well. File info is shown for the single selected
    ''' node only when the form has loaded and events are not being ignored.
    ''' </summary>
    Public Sub DesplegarInfoDeFichero(ByVal bDesplegarInfo As Boolean)
        Try
            If (m_oFrmCode.m_bFormLoad AndAlso Not treeEstructura.SelectedNodes Is Nothing AndAlso treeEstructura.SelectedNodes.Count = 1) _
                And Not m_bIgnorarEvento Then m_oFrmCode.MostrarInfoDeFichero(treeEstructura.SelectedNode, True)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            OperacionesSiError()
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            OperacionesSiError()
        Finally

        End Try
    End Sub

#End Region

#Region "Métodos para el manejo de eventos de la ventana"

    ''' <summary>
    ''' Each "go to" handler ignores its sender and args and opens the matching view through
    ''' m_oFrmCode.
    ''' </summary>
    Public Overridable Sub m_MenuIrAExpediente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.m_MenuIrAExpediente_Click()

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Public Overridable Sub m_MenuIrAIncidencias_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Opens the incident list filtered to administrative incidents.
            m_oFrmCode.MuestraIncidencias(TiposIncidencias.IncidenciasAdministrativas)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Public Overridable Sub m_MenuIrADatosTecnicos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.MuestraDatosTecnicos()

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overridable Sub m_MenuIrADatosEconomicos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.MuestraDatosEconomicos()

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Raises FormEstructuraDocumentalAExplorador with the current expediente and document ids,
    ''' both expediente text boxes and m_oFrmCode's expediente dataset. Creating the document is
    ''' left to whatever handles that event.
    ''' </summary>
    Protected Friend Overridable Sub m_MenuNuevoDocumento_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            RaiseEvent FormEstructuraDocumentalAExplorador(m_iIdExpediente, m_iIdDocumento, textBoxExpediente.Text, textBoxExpedienteArchivo.Text, m_oFrmCode.m_dSetExpediente)

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Friend Overridable Sub m_MenuNuevoEncargo_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region


#Region "Otros métodos"
    ''' <summary>
    ''' Both AsignarAtributoANodo overloads forward their arguments unchanged and report errors
    ''' instead of throwing, so a failed assignment leaves the caller running.
    ''' </summary>
    Public Sub AsignarAtributoANodo(ByVal oAtributo As AtributoEstructuraDocumental, ByVal oNodo As TreeNode)
        Try
            m_oFrmCode.AsignarAtributoANodo(oAtributo, oNodo)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Sub AsignarAtributoANodo(ByVal oNodo As TreeNode, ByVal sNombreAtributo As String, ByVal iTipoAtributo As TipoAtributos, ByVal bHeredable As Boolean, ByVal oTipoValor As Type, ByVal oValor As Object)
        Try
            m_oFrmCode.AsignarAtributoANodo(oNodo, sNombreAtributo, iTipoAtributo, bHeredable, oTipoValor, oValor)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The fourth argument is always False here. On an error the function returns Nothing, so
    ''' callers must accept Nothing as meaning not found.
    ''' </summary>
    Public Function BuscarNodoPorAtributo(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo As TipoAtributos, ByVal oValor As Object) As TreeNode
        Try
            Return (m_oFrmCode.BuscarNodoPorAtributo(tNodeRaiz, iTipoAtributo, oValor, False))
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when m_oFrmCode is not yet set or the lookup fails. Callers in this class
    ''' compare the result with "1" or test it with Is Nothing / Is DBNull.Value, so Nothing is
    ''' never treated as a match.
    ''' </summary>
    Public Function ObtenerValorAtributoEnNodo(ByVal oNodo As TreeNode, ByVal iTipoAtributo As TipoAtributos) As Object
        Try
            If Not m_oFrmCode Is Nothing Then
                Return (m_oFrmCode.ObtenerValorAtributoEnNodo(oNodo, iTipoAtributo))
            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Same as the tree lookup, but for list-view items. An error yields Nothing.
    ''' </summary>
    Public Function ObtenerValorAtributoEnListView(ByVal oItem As ListViewItem, ByVal iTipoAtributo As TipoAtributos) As Object
        Try
            Return (m_oFrmCode.ObtenerValorAtributoEnListView(oItem, iTipoAtributo))
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived form can build a different menu. By default it asks m_oFrmCode to
    ''' build the context menu.
    ''' </summary>
    Public Overridable Sub InicializarMenuContextual()
        Try
            m_oFrmCode.BuildContextMenu()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Pisa Directo"

    ''' <summary>
    ''' Both accessors pass straight through to m_oFrmCode.ContadorNodos. If the getter fails it
    ''' shows the error and returns 0, and a failed setter leaves the count unchanged.
    ''' </summary>
    Public Property ContadorNodos() As Integer
        Get
            Try
                Return (m_oFrmCode.ContadorNodos)
            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch ex As System.Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Try
                m_oFrmCode.ContadorNodos = Value
            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch ex As System.Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Exposes m_oFrmCode's types dataset. It returns Nothing if reading it throws.
    ''' </summary>
    Public ReadOnly Property DataSetTipos As DataSet
        Get
            Try
                Return (m_oFrmCode.DataSetTipos)
            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch ex As System.Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

#End Region

End Class

Imports System.Configuration
Imports Generic
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class FormDocumentosCode


#Region "Variables"

#End Region

#Region "Métodos"


    ''' <summary>
    ''' Elimina un documento.
    ''' </summary>
    ''' <returns>Retorna el resultado del borrado: 1 si se ha eliminado, un valor negativo si no se puede eliminar, 0 si se cancela.</returns>
    ''' <remarks></remarks>
    Friend Function MenuDocumentoEliminar() As Int32
        Try

            Dim sMsg As String
            Dim iRes As Int32
            sMsg = ResourcesPool.GetString("TextMessageEliminarDocumento")
            ' Encargos get their own confirmation text. Every other title uses the generic
            ' one.
            If m_frm.IdTituloDocumento = ComponentesDeServidor.Constantes.TiposDeDocumento.Encargo Then
                sMsg = ResourcesPool.GetString("TextMessageEliminarEncargo")
            End If

            If WinMsgForm.ShowQuestion(sMsg, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

                oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

                ' Refresh repaints now so the wait cursor shows before the server calls block
                ' the thread.
                m_frm.Cursor = Cursors.WaitCursor
                m_frm.Refresh()

                ' The file paths are read before the delete call, while the document's records
                ' still exist. They are used only when the delete returns 1, to remove the
                ' physical files and folders.
                Dim dRutasImagenes As New DataSet
                dRutasImagenes = oDoc.ObtenerRutasFicherosFisicos(Me.IdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.TiposBorrado.BorradoDeDocumento, Me.IdDocumento)


                ' The override path exists only for the user "userwebcall" in the study build,
                ' or for users with AccesoSeparatasEIPS in the other build. Passing True to
                ' BorrarDocumento skips the server checks. Answering No to the second question
                ' does not cancel: the normal checked delete still runs.
                If (ComponentesDeServidor.Constantes.TORNERA And EstadoDeUsuario.UsuarioConectado.ToLower = "userwebcall") Or (Not ComponentesDeServidor.Constantes.TORNERA AndAlso SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara(SolteVan.EvlaRex.Seguridad.Permisos.Funcionalidades.GestorDocumental)) Then
                    If WinMsgForm.ShowQuestion("¿Estás seguro de borrar el documento sin hacer comprobaciones haciendo uso de tu condición de administrador?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                        'se borra el documento sin comprobraciones (Gestión especial para el Administrador)
                        iRes = oDoc.BorrarDocumento(Me.IdExpediente, Me.IdDocumento, True)
                    Else
                        'se intenta borrar el documento
                        iRes = oDoc.BorrarDocumento(Me.IdExpediente, Me.IdDocumento, False)
                    End If
                Else
                    'se intenta borrar el documento
                    iRes = oDoc.BorrarDocumento(Me.IdExpediente, Me.IdDocumento, False)
                End If

                ' Each known refusal code gets its own message. The cursor is reset before the
                ' modal error so the wait cursor does not stay up behind it. Any other value
                ' besides 1 shows nothing and is simply returned.
                If iRes = BorraDocumentoResult.NoSePuedeEliminarPoseeHijos Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoSePuedeEliminarDocumento1"))
                ElseIf iRes = BorraDocumentoResult.NoSePuedeEliminarPoseeTramitaciones Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoSePuedeEliminarDocumento2"))
                ElseIf iRes = BorraDocumentoResult.NoSePuedeEliminarPoseeVisados Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoSePuedeEliminarDocumento3"))
                ElseIf iRes = BorraDocumentoResult.NoSePuedeEliminarDocumentoEnServidor Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextDocumentoExistenteEnServidor"))
                ElseIf iRes = BorraDocumentoResult.NoSePuedeElimiarPoseeConjunto Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoSePuedeEliminarDocumento6"))
                ElseIf iRes = BorraDocumentoResult.NoSePuedeEliminarHayTrabajosHijos Then
                    m_frm.Cursor = Cursors.Default
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextHayTrabajosCreadosapartirEncargo"))
                ElseIf iRes = 1 Then
                    'desde la BBDD hay que borrar el directorio físico del documento
                    oDoc.BorrarDocumentosYCarpetasFisicos(dRutasImagenes, m_frm.textBoxExpediente.Text.Trim, ComponentesDeServidor.RegistroDocumental.Constantes.TiposBorrado.BorradoDeDocumento, Me.IdDocumento, False)
                    m_frm.Cursor = Cursors.Default
                    ' On success the form is closed and disposed here, so callers must not
                    ' touch the form after a result of 1.
                    m_frm.Close()
                    m_frm.Dispose()
                End If

            End If

            ' If the user declines the first question, iRes keeps its default, so the result
            ' is 0 and nothing is deleted.
            Return iRes

        Catch ex As Log.LogSavedException
            m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Exceptions not yet logged are written once to the remote log and rethrown as
            ' LogSavedException. Outer handlers then only rethrow and do not log the same
            ' error again. Every method in this class follows this pattern.
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Elimina el documento de las colas de WorkFlow.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function MenuDocumentoEliminarDeColas() As Int32
        ' These are declared outside the Try so the Finally block can clear them on every exit
        ' path.
        Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim oCGE As ResumenesEconomicos
        Try

            ' Removal from the queues is only offered while fecha_visado is still DBNull. The
            ' Documento table must then have at least one row. When the dataset is Nothing,
            ' the visado message below is shown as well.
            If Not m_dSetDocumento Is Nothing AndAlso m_dSetDocumento.Tables("Documento").Rows(0).Item("fecha_visado") Is DBNull.Value Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageEliminarDocumentoDeColas"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                    oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                    m_frm.Cursor = Cursors.WaitCursor
                    m_frm.Refresh()

                    oDoc.BorrarDocumentoDeWorkflow(Me.IdExpediente, Me.IdDocumento, New Object() {EstadoDeUsuario.UsuarioConectado})
                    ' Provisional economic concepts are removed only outside the study build.
                    ' In the study build only the workflow entry is deleted.
                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                        oCGE = New ResumenesEconomicos
                        oCGE.EliminaConceptosEconomicosProvisionalesEnDocumentoNav(Me.IdExpediente, Me.IdDocumento, "", Nothing, Nothing, EstadoDeUsuario.UsuarioConectado)
                    End If

                    ' Reloads the form so it reflects the document's removal from the queues.
                    Refrescar()
                    m_frm.Cursor = Cursors.Default

                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageEliminarDocumentoDeColasDocumentoVisado"))
            End If

        Catch ex As Log.LogSavedException
            m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        Finally
            oDoc = Nothing
            oCGE = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Refresca los datos de un documento.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub MenuRefrescar(ByVal sender As Object, ByVal e As EventArgs)
        Try

            Refrescar()

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' Carga los datos de un TreeView textual. TreeView que contiene las tipologías.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargarTreeViewTipologias()
        Try

            ' The typology XML is cached in EstadoDeUsuario and built only when nothing has
            ' been cached yet. Later forms reuse it without reloading the table.
            If EstadoDeUsuario.XMLTipologias = "" Then
                m_dSetTipologias = New DataSet
                'Caragmos las tipologías
                Utilidades.CargaTablaTipologias(m_dSetTipologias, "Tipos_Tipologias")

                EstadoDeUsuario.XMLTipologias = Utilidades.GeneraXMLTipologias(m_dSetTipologias, "Tipos_Tipologias")
            End If

            AsignarXMLToTreeViewTipologias(EstadoDeUsuario.XMLTipologias)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        Finally
            ' The dataset is only needed to generate the XML, so it is disposed whether or not
            ' it was filled in this call.
            If Not Me.m_dSetTipologias Is Nothing Then
                Me.m_dSetTipologias.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Carga las tipologías en el TreeView textual
    ''' </summary>
    ''' <param name="sXML">XML con la estructura jerárquica a cargar</param>
    ''' <remarks></remarks>
    Private Sub AsignarXMLToTreeViewTipologias(ByVal sXML As String)
        Try
            m_frm.treeTipologia.ShowXMLRootNode = False
            m_frm.treeTipologia.XMLHierarchyText = sXML
            m_frm.treeTipologia.XMLValueAttribute = "Id"
            ' Rendering comes last so the tree is built with the XML and value attribute
            ' already set.
            m_frm.treeTipologia.RenderTree(False)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' Seleccionar un Nodo del TreeView Tipologías
    ''' </summary>
    ''' <param name="iIdTipologia">ID tipología a seleccionar</param>
    ''' <remarks></remarks>
    Private Sub SeleccionarNodoTipologias(ByVal iIdTipologia As Int32)
        Try
            Dim i As Int32
            Dim j As Int32
            Dim k As Int32
            ' Only third-level nodes are searched, so ids on the first two levels never match.
            ' There is no early exit, so the last matching node wins. With no match, the
            ' selection is left as it was.
            For i = 0 To m_frm.treeTipologia.Nodes.Count - 1
                For j = 0 To m_frm.treeTipologia.Nodes(i).Nodes.Count - 1
                    For k = 0 To m_frm.treeTipologia.Nodes(i).Nodes(j).Nodes.Count - 1
                        If iIdTipologia = CInt(m_frm.treeTipologia.Nodes(i).Nodes(j).Nodes(k).Tag) Then
                            m_frm.treeTipologia.SelectedNode = m_frm.treeTipologia.Nodes(i).Nodes(j).Nodes(k)
                        End If
                    Next
                Next
            Next

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' Activar o inactiva la celda a editar. Esto sucede cuando se pasan a modo sólo lectura los atributos de un trabajo como encargo
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub Grid_CurrentCellActivating(ByVal sender As Object, ByVal e As GridCurrentCellActivatingEventArgs)
        Try
            'Ejecutamos cuando se activa una celda
            If m_frm.dataGridColegiadosDocumento.Model.ReadOnly Then
                ' Forcing activation to column 0 keeps every data cell from entering edit mode
                ' while the grid model is read-only.
                e.ColIndex = 0
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' Keys typed in the participants' grids: the percentage cell (bound to "porcentaje") takes
    ''' digits and one decimal comma, a typed '.' becoming the comma; a second separator and any other
    ''' character are swallowed. Other cells take every key.
    ''' </summary>
    Friend Sub Grid_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim oGrid As WinDataGrid
        Dim oRenderer As Object
        Dim sTexto As String
        Dim iCampo As Integer
        Dim iPosicion As Integer

        Try
            oGrid = CType(sender, WinDataGrid)
            iCampo = oGrid.Binder.ColIndexToField(oGrid.CurrentCell.ColIndex)
            If iCampo < 0 OrElse iCampo >= oGrid.Binder.InternalColumns.Count Then Return
            If String.Compare(oGrid.Binder.InternalColumns(iCampo).MappingName, "porcentaje", True) <> 0 Then Return
            If Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) Then Return

            e.Handled = True
            If e.KeyChar = "."c OrElse e.KeyChar = ","c Then
                ' The renderer is used late-bound: only the text box renderers have TextBox.
                oRenderer = oGrid.CurrentCell.Renderer
                sTexto = oRenderer.ControlText
                If sTexto.IndexOf(",") = -1 Then
                    iPosicion = oRenderer.TextBox.SelectionStart
                    oRenderer.ControlText = sTexto.Substring(0, iPosicion) & "," & sTexto.Substring(iPosicion)
                    oRenderer.TextBox.SelectionStart = iPosicion + 1
                End If
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Método llamado cuando cambia la visibilidad de la interfaz del usuario; si es visible y está en edición actualiza los datos.
    ''' </summary>
    Friend Sub OnVisibleChanged()
        Try
            If m_frm.Visible Then
                If m_frm.DisplayMode = DisplayModes.Edit Then
                    'Reaquitectos
                    ComprobarPorcentajesEncargantes()

                    'Colegiados
                    ComprobarPorcentajesColegiados()
                    m_frm.panelbotones.Enabled = True
                    m_frm.ButtonCancelar.Enabled = True
                    m_frm.ButtonGuardar.Enabled = True
                End If
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' Carga el siguiente documento. Comprueba si es un ITE, memoria, Proyecto o ninguno de ellos.
    ''' </summary>
    Friend Sub NextDocumento()
        Try

            Dim oDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Dim iDoc As Int32

            ' The study build gets the id directly. Otherwise the candidate rows first go
            ' through CompruebaSiMostrarDocumentosAnulados, and the first remaining row is
            ' taken. -1 means there is no next document, and the form stays on the current
            ' one.
            If ComponentesDeServidor.Constantes.TORNERA Then
                iDoc = oDoc.CompruebaDocumentoSiguiente(m_frm.IdExpediente, m_frm.IdDocumento)
            Else
                Dim dt As DataTable = oDoc.CompruebaDocumentoSiguienteDatos(m_frm.IdExpediente, m_frm.IdDocumento)
                Utilidades.CompruebaSiMostrarDocumentosAnulados(dt)
                iDoc = -1
                If dt.Rows.Count > 0 Then
                    iDoc = CInt(dt.Rows(0)("id_documento"))
                End If
            End If

            If iDoc <> -1 Then
                ' IdDocumento is set before Refrescar so the refresh loads the new document.
                ' The titles are built afterwards so they read the refreshed text boxes.
                m_frm.IdDocumento = iDoc

                Refrescar()

                ' For example, expediente 120 and document 45 give the id "Doc. 120,45".
                m_frm.FormId = "Doc. " & m_frm.IdExpediente & "," & iDoc
                m_frm.Text = ResourcesPool.GetString("TextDoc") & m_frm.textBoxExpediente.Text
                m_frm.EstablecerTitulo("Trab.: " & m_frm.textBoxExpediente.Text & " """ & m_frm.comboTitulo.Text & """")
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' Carga el anterior documento. Comprueba si es un ITE, memoria, Proyecto o ninguno de ellos.
    ''' </summary>
    Friend Sub PreviousDocumento()
        Try
            Dim oDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Dim iDoc As Int32

            ' Same lookup as NextDocumento but in the other direction. -1 leaves the current
            ' document shown.
            If ComponentesDeServidor.Constantes.TORNERA Then
                iDoc = oDoc.CompruebaDocumentoAnterior(m_frm.IdExpediente, m_frm.IdDocumento)
            Else
                Dim dt As DataTable = oDoc.CompruebaDocumentoAnteriorDatos(m_frm.IdExpediente, m_frm.IdDocumento)
                Utilidades.CompruebaSiMostrarDocumentosAnulados(dt)
                iDoc = -1
                If dt.Rows.Count > 0 Then
                    iDoc = CInt(dt.Rows(0)("id_documento"))
                End If
            End If

            If iDoc <> -1 Then
                m_frm.IdDocumento = iDoc

                Refrescar()

                m_frm.FormId = "Doc. " & m_frm.IdExpediente & "," & iDoc
                m_frm.Text = ResourcesPool.GetString("TextDoc") & m_frm.textBoxExpediente.Text
                m_frm.EstablecerTitulo("Trab.: " & m_frm.textBoxExpediente.Text & " """ & m_frm.comboTitulo.Text & """")
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' Activa el menú de ESS
    ''' </summary>
    Friend Sub ActivarMenuESS()
        Try

            Dim iIdTipoTrabajo As Int32
            ' The work type comes from the combo first, then from the loaded document. If
            ' neither supplies it, it stays 0 and the menu's visibility is left unchanged.
            If Not m_frm.comboTrabajoDe.SelectedValue Is Nothing Then
                iIdTipoTrabajo = CType(m_frm.comboTrabajoDe.SelectedValue, Int32)
            ElseIf m_dSetDocumento.Tables("Documento").Rows.Count <> 0 Then
                iIdTipoTrabajo = CType(m_dSetDocumento.Tables("Documento").Rows(0).Item("Id_Tipo_Trabajo"), Int32)
            End If

            If iIdTipoTrabajo > 0 Then
                Select Case iIdTipoTrabajo
                    Case ComponentesDeServidor.Constantes.TiposTrabajos.ESTUDIOSEGURIDADYSALUD
                        m_frm.WinMenuESS.Visible = True

                        ' The menu is placed 10 pixels below the fourth entry of the context
                        ' menu group, so that group must hold at least four items.
                        m_frm.WinMenuESS.Top = m_frm.m_WXPContextMenuGroup.Item(3).Top + m_frm.m_WXPContextMenuGroup.Item(3).Height + 10
                        m_frm.WinMenuESS.Left = m_frm.m_WXPContextMenuGroup.Item(3).Left
                    Case Else
                        m_frm.WinMenuESS.Visible = False
                End Select
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' Activa el menú desplegable (name="WinMenuRenuncias") de renuncias.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ActivarMenuRenuncias()
        Try

            Dim sTituloRenuncia As String
            ' The setting named by KEY_TIPOS_DOCUMENTOS_RENUNCIA must convert to a number. It
            ' is compared with the document title id.
            sTituloRenuncia = System.Configuration.ConfigurationSettings.AppSettings(KEY_TIPOS_DOCUMENTOS_RENUNCIA)

            If CType(sTituloRenuncia, Double) = m_frm.IdTituloDocumento Then
                m_frm.WinMenuRenuncias.Visible = True

                m_frm.WinMenuRenunciasTramitacion.Enabled = True

                m_frm.WinMenuRenuncias.Top = m_frm.m_WXPContextMenuGroup.Item(3).Top + m_frm.m_WXPContextMenuGroup.Item(3).Height + 10
                m_frm.WinMenuRenuncias.Left = m_frm.m_WXPContextMenuGroup.Item(3).Left

                m_frm.WinMenuRenuncias.ChangeLanguage(ResourcesPool.Manager)
            Else
                m_frm.WinMenuRenuncias.Visible = False
            End If

            ' The group is refreshed so the new visibility and position are drawn.
            m_frm.m_WXPContextMenuGroup.Refresh()

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' Pasa el foco a la pantalla de documentación
    ''' </summary>
    Friend Sub MenuDocumentacion()
        Try

            Dim frmDocumentacion As FormDocumentacion

            Dim o As New SolteVan.ComponentesDeServidor.Entidad
            Dim sPathConfig As String
            Dim sDocumentacionDescargada As String

            'Obtengo los valores del app.config
            sPathConfig = o.GetPathConfig("DocumentacionDocumentos")
            sDocumentacionDescargada = ConfigurationSettings.AppSettings.Get("DocumentacionDescargadaDocumentos")

            ' The folder is the expediente text up to its first comma, then a backslash and
            ' the document id. For example, "1234,7" with document 55 gives "1234\55". Without
            ' a comma, Substring throws and the error goes through the log path.
            frmDocumentacion = New FormDocumentacion(ResourcesPool.GetString("TextDocumentacionAsociada") + " " + m_frm.textBoxExpediente.Text.Trim(), sPathConfig, sDocumentacionDescargada, m_frm.textBoxExpediente.Text.Trim.Substring(0, m_frm.textBoxExpediente.Text.Trim.IndexOf(",")) + "\" + m_frm.IdDocumento.ToString)

            RaiseEvent FormShow(frmDocumentacion, True)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' Tramitar un documento con gestión CFO.
    ''' </summary>
    ''' <remarks>Este método es llamado desde el menú CFO</remarks>
    Friend Sub MenuTramitacionCFO()
        Try

            Dim iIdTipoDoc As Int32
            Dim iIdUnicoAvisable As Int32
            Dim sExp As String
            Dim oForm As FormCFOTramitacion
            Dim typeTram As FormCFOTramitacion.TiposTramitacionCFO

            ' This requires a loaded Documento row with a non-null Id_Tipo_Documento_Titulo,
            ' otherwise the cast throws.
            iIdTipoDoc = CType(m_dSetDocumento.Tables("Documento").Rows(0).Item("Id_Tipo_Documento_Titulo"), Int32)
            'Si es igual a cuadro de mandos, tipo tramitación visado colegiados
            If iIdTipoDoc = 95 Then
                typeTram = FormCFOTramitacion.TiposTramitacionCFO.Diligencia
            Else
                typeTram = FormCFOTramitacion.TiposTramitacionCFO.Tramite
            End If

            iIdUnicoAvisable = CType(m_dSetDocumento.Tables("Documento").Rows(0).Item("Id_Objeto_Unico_Avisable"), Int32)
            ' Everything before the last comma is kept. For example, "1234,7,2" gives
            ' "1234,7".
            sExp = m_frm.textBoxExpediente.Text.Trim.Substring(0, m_frm.textBoxExpediente.Text.Trim.LastIndexOf(","))

            oForm = New FormCFOTramitacion(m_frm.IdExpediente, m_frm.IdDocumento, sExp, iIdUnicoAvisable, typeTram, iIdTipoDoc, m_frm.IdDelegacionTramite, m_frm.TipoFormato)

            RaiseEvent FormShow(oForm, True)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' MENÚ TRAMITAR RENUNCIA
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub MenuTramitacionRenuncias()
        Try

            Dim iIdTipoDoc As Int32
            Dim iIdUnicoAvisable As Int32
            Dim sExp As String
            Dim typeTram As ComponentesDeServidor.Constantes.TiposCategoriasArchivos
            Dim frmJustificante As FormArchivosCategoriasTramitacion

            iIdTipoDoc = CType(m_dSetDocumento.Tables("Documento").Rows(0).Item("Id_Tipo_Documento_Titulo"), Int32)
            typeTram = ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Renuncias

            iIdUnicoAvisable = CType(m_dSetDocumento.Tables("Documento").Rows(0).Item("Id_Objeto_Unico_Avisable"), Int32)
            ' Trimmed the same way as in MenuTramitacionCFO. The category is always Renuncia.
            sExp = m_frm.textBoxExpediente.Text.Trim.Substring(0, m_frm.textBoxExpediente.Text.Trim.LastIndexOf(","))

            frmJustificante = New FormArchivosCategoriasTramitacion(m_frm.IdExpediente, m_frm.IdDocumento, sExp, iIdUnicoAvisable, typeTram, iIdTipoDoc, m_frm.IdDelegacionTramite, m_frm.TipoFormato)

            RaiseEvent FormShow(frmJustificante, True)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    ''' <summary>
    ''' Imprime las etiquetas de visado.
    ''' </summary>
    Friend Sub MenuImprimirPegatinasVisado()
        Dim frmEtiquetasVisado As FormEtiquetasDeVisado
        Dim dtFechaLimiteImpresionVisado As Date
        Dim oExpediente As New Expediente
        Dim dSet As New DataSet

        Try
            If Not m_dSetDocumento.Tables("Documento").Rows(0).Item("fecha_visado") Is DBNull.Value Then

                Try
                    ' A missing or unparseable setting makes the conversion throw. The code
                    ' then falls back to 01/01/1900, which the check below treats as no limit.
                    dtFechaLimiteImpresionVisado = ConfigurationSettings.AppSettings.Get("FechaLimiteImpresionPegatinasVisado")
                Catch ex As Exception
                    dtFechaLimiteImpresionVisado = "01/01/1900"
                End Try

                ' The visado date is compared late-bound with the configured limit, which
                ' relies on Option Strict being off. Stickers can be printed when there is no
                ' limit or when the visado date is strictly earlier than the limit.
                If dtFechaLimiteImpresionVisado = "01/01/1900" OrElse m_dSetDocumento.Tables("Documento").Rows(0).Item("fecha_visado") < dtFechaLimiteImpresionVisado Then

                    oExpediente.GetDireccionesExpediente(m_iIdExpediente, dSet, ResourcesPool.ActualLanguage)

                    ' An id of -1 means no expediente or document is loaded. Both ids must be
                    ' set before the sticker form opens.
                    If Not m_iIdExpediente = -1 And Not m_iIdDocumento = -1 Then

                        'Visualización del formulario de las etiquetas
                        frmEtiquetasVisado = New FormEtiquetasDeVisado(m_iIdExpediente, m_iIdDocumento, m_sCodigoDocumento, m_dSetDocumento, dSet)

                        ' The sticker form receives the loaded document dataset and the
                        ' expediente addresses read just above.
                        RaiseEvent FormShow(frmEtiquetasVisado, True)
                    Else
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
                    End If
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoSepuedeImprimirPegatinasVisado") & " " & dtFechaLimiteImpresionVisado.ToShortDateString.ToString)
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageDocNoVisado"))
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

    Friend Sub checkboxITE_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try

            Dim indice As Integer

            'Se comprueba que el valor actual de aplicar_desviacion es igual en BBDD que en Atributos. Para que sea así, hay que buscar el atributo
            'e igualar los valores de la grid con el checkbox.

            'Para que se modifique el valor del ITE en el datagrid, se tiene que lanzar el evento OnElementChanged. Se necesita controlar este
            'evento ya que se produce cuando seleccionamos el documento en el arbol con lo que al cargar el formulario, se modifican los datos ITE 
            'y hay miedo que cuando marcas el ITE en false, al seleccionar el documento, el ITE vuelve a estar en true. Por eso se ha modificado este
            'evento para que se lance únicamente si el usuario toco el check de ITE. Por eso se da valor a la variable m_bLanzarEvento cuando
            'el usuario toca el check de ITE. 
            If m_bLanzarEvento And m_frm.CheckBoxITE.Visible And m_frm.DisplayMode = DisplayModes.Edit Then

                ' Grid rows are read from 1 to RecordCount. The row whose column 3 reads "4"
                ' gets "1" or "0" in column 5 to match the checkbox. Only the first such row
                ' is changed.
                For indice = 1 To CType(m_frm.gridAtributos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.RecordCount
                    If CType(m_frm.gridAtributos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(indice, 3).Text = "4" Then
                        If CType(m_frm.CheckBoxITE, CheckBox).Checked = True Then
                            CType(m_frm.gridAtributos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(indice, 5).Text = "1"
                        Else
                            CType(m_frm.gridAtributos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(indice, 5).Text = "0"
                        End If
                        Exit For
                    End If
                Next

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException    'ANULADO PARA QUE NO SE VEA VISORTEMPORAL DE SISTEMA
        End Try
    End Sub

#End Region


End Class

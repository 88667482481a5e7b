' Menu actions for the case-file form. Each Friend method reads the current file's ID, code and
' archive code from the owning form held in m_frmMeFormExpediente. It then builds a child window
' or calls a server component, and either shows the window modally itself or passes it to the host
' through the FormShow event. Almost every method wraps its work in the same handler: a
' Log.LogSavedException is rethrown unchanged, and any other exception is written to the remote
' log and then replaced by a new LogSavedException, so each failure is logged once however deep it
' starts. The private helpers at the end check whether a typed code already exists, preload the
' user's working date, and enable or disable the editing menus as one group.
Imports System.Configuration

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Workflow
Imports RDConstantes = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports TortafenPermisos = SolteVan.EvlaRex.Seguridad.Permisos
Imports TortafenConstantes = SolteVan.ComponentesDeServidor.Constantes
Imports Generic
Imports Generic.Security

Imports Generic.Log.Client
Imports Generic.Resources

Imports Gui.Forms
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Avisos


Partial Public Class FormExpedienteCode


    ''' <summary>
    ''' Starts a new document for the file. It requires at least one row in the address list.
    ''' Without the new work model it opens the classic documents window. Under the new model it
    ''' first needs Utilidades.ComprobarNuevasTablasTipos to return True, then loads the wizard data
    ''' into m_dSetDatosAsistente and m_dSetTiposAsistente before launching the wizard, which relies
    ''' on those two datasets being filled.
    ''' </summary>
    Friend Sub MostrarComunicacionEncomendaNuevo()
        Try
            ' The delegation check and the permission check use Or, not OrElse, so both run
            ' whenever TORNERA is false. A non-numeric CodDelegacionDigital setting
            ' then throws, and it is logged like any other error.
            If TortafenConstantes.TORNERA OrElse (CDbl(System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital")) <> EstadoDeUsuario.CodigoDelegacion Or TortafenPermisos.PermisosUsuario.TienePermisosPara(TortafenPermisos.Funcionalidades.GestionYRegistroDeDocumentos)) Then

                If m_frmMeFormExpediente.WinListViewDirecciones.Items.Count > 0 Then
                    If Not m_frmMeFormExpediente.bNuevoModeloTrabajos Then
                        Dim winDocumentos As FormDocumentos = New FormDocumentos(m_frmMeFormExpediente.IDExpediente)
                        m_frmMeFormExpediente.OnFormShow(winDocumentos, True)
                    Else
                        If Utilidades.ComprobarNuevasTablasTipos() Then
                            Utilidades.GetDatosAsistenteDocumentoNuevo(m_frmMeFormExpediente.IDExpediente, m_dSetDatosAsistente, m_dSetTiposAsistente)
                            LanzarAsistenteDocumentoNuevo(True, False)
                        End If
                    End If
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNuevoDocumentoRequisitos"))
                End If

            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoEsPosibleCreardocumentosdigitales"))
            End If
        Catch ex1 As Log.LogSavedException
            Throw ex1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            ' Restores the default cursor on every exit, including the logged-error paths.
            m_frmMeFormExpediente.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Hands the document-structure window for the current file to the host through FormShow
    ''' instead of showing it here, so the host decides how it is displayed.
    ''' </summary>
    Friend Sub MostrarEstructuraDocumental()
        Try
            Dim newForm As FormEstructuraDocumental = New FormEstructuraDocumental(m_frmMeFormExpediente.IDExpediente)
            RaiseEvent FormShow(newForm, True, -1)

        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the FormShow-based actions, this shows the holders' documents window modally after
    ''' applying the current resource language, and disposes it once the dialog returns.
    ''' </summary>
    Friend Sub MostrarDocumentosTitulares()
        Try
            Dim frmDocumentosTitulares As New FormDocumentosTitulares(m_frmMeFormExpediente.IDExpediente, m_frmMeFormExpediente.CodigoExpediente)
            frmDocumentosTitulares.ChangeLanguage(ResourcesPool.Manager)
            frmDocumentosTitulares.ShowDialog()
            frmDocumentosTitulares.Dispose()

        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub MenuVerExpedientesRelacionados()
        Try
            ' The related-files window gets the archive code as well as the ID and code, unlike
            ' the surfaces window below.
            Dim newForm As FormExpedientesRelacionados = New FormExpedientesRelacionados(m_frmMeFormExpediente.IDExpediente, _
                                                                        m_frmMeFormExpediente.CodigoExpediente, _
                                                                        m_frmMeFormExpediente.CodigoArchivoExpediente)

            RaiseEvent FormShow(newForm, True, -1)
        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub


    Friend Sub MenuVerExpedientesSuperficies()
        Try
            Dim newForm As FormExpedientesSuperficies = New FormExpedientesSuperficies(m_frmMeFormExpediente.IDExpediente, _
                                                                       m_frmMeFormExpediente.CodigoExpediente)

            ' This is the only FormShow call in this file that passes False as the second
            ' argument; the others pass True.
            RaiseEvent FormShow(newForm, False, -1)
        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub MenuVerEditarOrdenes()
        Dim objExpediente As New Expediente
        Try

            Dim lista As String

            ' lista is the first address row's first and third sub-items joined with no separator,
            ' for example "A" and "B" give "AB". When the list is empty it is a single space.
            If m_frmMeFormExpediente.WinListViewDirecciones.Items.Count > 0 AndAlso Not m_frmMeFormExpediente.WinListViewDirecciones.Items(0) Is Nothing Then
                lista = m_frmMeFormExpediente.WinListViewDirecciones.Items(0).SubItems(0).Text & m_frmMeFormExpediente.WinListViewDirecciones.Items(0).SubItems(2).Text

            Else
                lista = " "

            End If


            ' An ID of 0 blocks the order-book window and shows the TextCondicionEditar error
            ' instead.
            If m_frmMeFormExpediente.IDExpediente <> 0 Then
                Dim colDataSet As System.Data.DataSet = objExpediente.GetColegiadosExpedienteParaLibrosOrdenesIncidencias(m_frmMeFormExpediente.IDExpediente)


                ' Colleagues come from the "Colegiados" table of the server dataset, and the
                ' commissioners come from m_dSetExpediente. That dataset must already be loaded,
                ' or this line throws and the error is logged.
                Dim newForm As FormLibroDeOrdenesNuevo = New FormLibroDeOrdenesNuevo(m_frmMeFormExpediente.IDExpediente, _
                                                                       m_frmMeFormExpediente.CodigoExpediente, _
                                                                       m_frmMeFormExpediente.CodigoArchivoExpediente, colDataSet.Tables("Colegiados"), m_dSetExpediente.Tables("Encargantes"), m_frmMeFormExpediente.WinTextBoxTitulo.Text, lista)
                RaiseEvent FormShow(newForm, True, -1)

            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))

            End If

        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the commissioners' history modally. The file code is set on the window before the
    ''' language is applied and the dialog opens.
    ''' </summary>
    Friend Sub MenuHistorialEncargantes()

        Try
            Dim historial As New FormHistorialEncargantes(m_frmMeFormExpediente.IDExpediente)

            historial.CodigoExpediente = m_frmMeFormExpediente.CodigoExpediente
            historial.ChangeLanguage(ResourcesPool.Manager)
            historial.ShowDialog()

        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Shows the technical-data summary for the current file as a modal dialog in the current
    ''' resource language.
    ''' </summary>
    Friend Sub MenuResumenDatosTecnicos()
        Try
            Dim resumenTecnicos As New FormExpedienteResumenDatosTecnicos(m_frmMeFormExpediente.IDExpediente,
                                                                          m_frmMeFormExpediente.CodigoExpediente)
            resumenTecnicos.ChangeLanguage(ResourcesPool.Manager)
            resumenTecnicos.ShowDialog()

        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the server's deletion result. It is 0 when nothing was attempted: no dataset,
    ''' documents present, the user answered No, or the user is not allowed. It is 1 on success,
    ''' after this form has been closed and disposed. Values -1 to -4 are refusals, and each shows
    ''' its own message.
    ''' </summary>
    Friend Function MenuExpedienteEliminar() As Integer
        Try
            Dim expediente As New ComponentesDeServidor.RegistroDocumental.Expediente
            Dim retorno As Integer
            If Not m_dSetExpediente Is Nothing Then
                ' Deletion is only offered for a file with no documents. The cloning query, called
                ' with 1 as its second argument, serves here only to count the rows of its
                ' Documentos table.
                Dim dSetDocs As DataSet = expediente.GetExpedienteParaClonado(m_frmMeFormExpediente.IDExpediente, 1)
                Dim numDocumentos As Integer = dSetDocs.Tables("Documentos").Rows.Count
                If numDocumentos = 0 Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageEliminarExpediente"), _
                    MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        ' Repaints the form before the blocking server call so it is drawn with
                        ' the wait cursor while the deletion runs.
                        m_frmMeFormExpediente.Refresh()
                        m_frmMeFormExpediente.Cursor = Cursors.WaitCursor

                        ' BorrarExpediente is called only when TORNERA is set or the connected
                        ' user is one fixed account. Otherwise retorno stays 0, no message appears
                        ' and the form stays open.
                        If TortafenConstantes.TORNERA Or EstadoDeUsuario.UsuarioConectado = "usercoag" Then
                            retorno = expediente.BorrarExpediente(m_frmMeFormExpediente.IDExpediente)
                        End If
                        m_frmMeFormExpediente.Cursor = Cursors.Default

                        If retorno = -1 Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoSePuedeEliminarExpediente1"))
                        ElseIf retorno = -2 Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoSePuedeEliminarExpediente2"))
                        ElseIf retorno = -3 Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoSePuedeEliminarExpediente3"))
                        ElseIf retorno = -4 Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoSePuedeEliminarExpediente4"))
                        ElseIf retorno = 1 Then
                            ' On success the form is closed and disposed here, so a caller that
                            ' receives 1 must not use it again.
                            m_frmMeFormExpediente.Close()
                            m_frmMeFormExpediente.Dispose()
                        End If

                    End If
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageEliminarExpedienteHayDocumentos"))
                End If
            End If

            Return retorno
        Catch e1 As Log.LogSavedException
            ' Both error paths reset the cursor themselves, because the normal reset after
            ' BorrarExpediente is skipped when that call throws.
            m_frmMeFormExpediente.Cursor = Cursors.Default
            Throw e1
        Catch ex As System.Exception
            m_frmMeFormExpediente.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function


    Friend Sub MenuHistorialColegiados()
        Try
            Dim historial As New FormHistorialColegiados(m_frmMeFormExpediente.IDExpediente)

            historial.CodigoExpediente = m_frmMeFormExpediente.CodigoExpediente
            historial.ChangeLanguage(ResourcesPool.Manager)
            historial.ShowDialog()

        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    Friend Sub MenuDocumentacion()
        Try
            Dim frm As FormDocumentacion
            Dim objEntidad As New Entidad
            ' The documentation folder comes from the server configuration key
            ' "DocumentacionDocumentos". The downloaded-copy folder comes from the local app
            ' setting "DocumentacionDescargadaDocumentos".
            Dim dir As String = CType(objEntidad.GetPathConfig("DocumentacionDocumentos"), String)
            Dim dirDescargada As String = ConfigurationSettings.AppSettings.Get("DocumentacionDescargadaDocumentos")
            ' The window title is the localized caption followed by the trimmed file code, and the
            ' same trimmed code is passed again as the last argument.
            frm = New FormDocumentacion(ResourcesPool.GetString("TextDocumentacionAsociada") & " " & Me.m_frmMeFormExpediente.WinTextBoxCodigo.Text.Trim() _
                                        , dir, dirDescargada, Me.m_frmMeFormExpediente.WinTextBoxCodigo.Text.Trim())

            RaiseEvent FormShow(frm, True, -1)

        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub MenuMostrarAvisos()
        Try

            ' The delegation ID comes from the first two characters of the archive code. A code
            ' shorter than two characters makes Substring throw, and that error is logged and
            ' rethrown as LogSavedException.
            Dim intCodDelegacion As Integer = DameIdDelegacionDeCodigo(m_frmMeFormExpediente.CodigoArchivoExpediente.Substring(0, 2))
            Dim intTipoFormato As TortafenConstantes.TiposFormatos
            ' The notice format is Digital only when that ID equals the CodDelegacionDigital
            ' setting, and Paper otherwise. For example, a prefix that maps to 15 with a setting
            ' of "15" selects Digital.
            If intCodDelegacion = CDbl(ConfigurationSettings.AppSettings.Get("CodDelegacionDigital")) Then
                intTipoFormato = TortafenConstantes.TiposFormatos.Digital
            Else
                intTipoFormato = TortafenConstantes.TiposFormatos.Papel
            End If


            ' Opens the manual-notice window in NUEVO mode for all series, with Otros as the
            ' receiver type, -1 as the sixth argument and the delegation found above.
            Dim avisosNew As New FormAvisosManuales(m_frmMeFormExpediente.CodigoExpediente,
                                                    m_frmMeFormExpediente.IDExpediente,
                                                    EAccionesAvisosManuales.NUEVO,
                                                    TortafenConstantes.ETipoSerie.Todas,
                                                    TortafenConstantes.EReceptoresAvisosManuales.Otros,
                                                    intTipoFormato, -1, intCodDelegacion)


            RaiseEvent FormShow(avisosNew, True, -1)

        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub MenuMostrarObrasEncarganteMunicipio()
        Try

            Dim encargante As New ComponentesDeServidor.Entidades.Encargante
            ' Reads the m_iIdExpediente field directly rather than the IDExpediente property used
            ' elsewhere, and passes the current language as an integer.
            Dim dset As DataSet = encargante.GetNumeroExpedientesEncarganteEnMunicipio(m_frmMeFormExpediente.m_iIdExpediente, CInt(ResourcesPool.ActualLanguage))
            Dim sMensaje As String
            Dim iNumObras As Integer
            ' A missing ObrasEncarganteMunicipio table or an empty one shows nothing at all.
            If Not dset.Tables("ObrasEncarganteMunicipio") Is Nothing AndAlso dset.Tables("ObrasEncarganteMunicipio").Rows.Count > 0 Then
                ' Shows one message box per commissioner row, headed by the commissioner's NIF. A
                ' count of 0 uses the no-works text. A count of 3 gives "3 " followed by the works
                ' text.
                For i As Integer = 0 To dset.Tables("ObrasEncarganteMunicipio").Rows.Count - 1
                    sMensaje = ResourcesPool.GetString("TextEncargante") & " " & dset.Tables("ObrasEncarganteMunicipio").Rows(i)("Nif_encargante") & ":" & vbCrLf
                    iNumObras = CInt(dset.Tables("ObrasEncarganteMunicipio").Rows(i)("Num_Obras"))
                    If iNumObras = 0 Then
                        sMensaje += ResourcesPool.GetString("TextNoObrasEncarganteMunicipio")
                    Else
                        sMensaje &= "" & dset.Tables("ObrasEncarganteMunicipio").Rows(i)("Num_Obras") & " "
                        sMensaje += ResourcesPool.GetString("TextObrasEncarganteMunicipio")
                    End If
                    WinMsgForm.ShowMsg(sMensaje)
                Next
            End If
        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick documents of this file and mark each one for retrieval from the archive.
    ''' The query is called with Renunciado and EsperandoARecuperarAlmacen as its state arguments,
    ''' and an empty result only shows a message.
    ''' </summary>
    Friend Sub MenuMarcarparaRecuperarArquivo()

        Dim doc As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim frm As FormSeleccionElementos
        Dim teks As String
        Dim respuesta As DialogResult
        Dim dTableDocSel As DataTable
        Dim dSetDocs As DataSet
        Try
            dSetDocs = doc.DameDocumentosCuyoEstado(m_frmMeFormExpediente.IDExpediente, RDConstantes.EstadosDocumento.Renunciado, Nothing, {RDConstantes.EstadosDocumento.EsperandoARecuperarAlmacen}, "", "")
            If dSetDocs.Tables("Documentos").Rows.Count > 0 Then
                teks = ResourcesPool.GetString("TextDocumentosDeExpedienteAlmacenadosEnArchivo")
                ' The selection window gets one False flag and one blank header text. The ID,
                ' file, description and start-date columns are hidden, and the width is fixed at
                ' 850.
                frm = New FormSeleccionElementos(dSetDocs.Tables("Documentos"), New Boolean() {False}, teks, New String() {" "})
                frm.ColumnasOcultas = New String() {"id_expediente", ID_DOCUMENTO, "Descripcion", "Fecha_Inicial"}
                frm.Width = 850
                frm.ChangeLanguage(ResourcesPool.Manager)
                If dSetDocs.Tables("Documentos").Rows.Count >= 0 Then
                    If frm.ShowDialog() = DialogResult.OK Then
                        ' dTableDocSel keeps the selection only when the dialog returns OK. On
                        ' cancel it stays Nothing, and the loop below is skipped.
                        dTableDocSel = frm.dTableSeleccion
                    Else
                        'No hay nada o se ha cancelado
                    End If
                Else
                    frm.AceptarCambios()
                    dTableDocSel = frm.dTableSeleccion
                End If
                If Not dTableDocSel Is Nothing Then
                    ' Each selected document is confirmed on its own, so answering No skips only
                    ' that document.
                    For i As Integer = 0 To dTableDocSel.Rows.Count - 1
                        respuesta = WinMsgForm.ShowQuestion("Doc. " &
                                    dTableDocSel.Rows(i)(ID_DOCUMENTO) & " " &
                                    ResourcesPool.GetString("TextMessageDeseaRecuperarArchivo"),
                                    MessageBoxButtons.YesNo)
                        If respuesta = DialogResult.Yes Then
                            m_frmMeFormExpediente.Refresh()
                            ' The wait cursor set here stays on through later questions and is
                            ' cleared only in the Finally block.
                            m_frmMeFormExpediente.Cursor = Cursors.WaitCursor

                            ' On Yes, three calls run in this order for the chosen document:
                            ' record the EsperandoARecuperarAlmacen state, remove the Retirado
                            ' workflow object, then add an Entregado workflow object. Each call is
                            ' tagged with the connected user.
                            doc.InsertarEstadoDocumento(dTableDocSel.Rows(i)(ID_DOCUMENTO),
                                                        dTableDocSel.Rows(i)("id_expediente"),
                                                        RDConstantes.EstadosDocumento.EsperandoARecuperarAlmacen,
                                                        New Object() {EstadoDeUsuario.UsuarioConectado})
                            doc.BorrarObjetoProceso(dTableDocSel.Rows(i)(ID_DOCUMENTO),
                                                    dTableDocSel.Rows(i)("id_expediente"),
                                                    RDConstantes.EstadosWorkflow.Retirado,
                                                    New Object() {EstadoDeUsuario.UsuarioConectado})
                            doc.InsertarObjetoProceso(dTableDocSel.Rows(i)(ID_DOCUMENTO),
                                                        dTableDocSel.Rows(i)("id_expediente"),
                                                        RDConstantes.EstadosWorkflow.Entregado,
                                                        New Object() {EstadoDeUsuario.UsuarioConectado})
                        End If
                    Next
                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoHayDocumentosAlmacenadosEnExpediente"))
                m_frmMeFormExpediente.Refresh()
            End If
        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            doc = Nothing
            ' Disposes the selection window only if it was created, because the no-documents path
            ' never builds it.
            If Not frm Is Nothing Then frm.Dispose()
            Me.m_frmMeFormExpediente.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when TORNERA is set and the server finds a file for the trimmed code,
    ''' which it signals with any value other than -1. Without TORNERA it returns False without
    ''' calling the server.
    ''' </summary>
    Private Function ExisteCodigoExpediente() As Boolean
        Try
            If TortafenConstantes.TORNERA Then

                Dim expediente As New ComponentesDeServidor.RegistroDocumental.Expediente
                Dim idExpediente As Integer = expediente.ExisteExpedienteFromCodigo(m_frmMeFormExpediente.WinTextBoxCodigo.Text.Trim())
                If idExpediente <> -1 Then
                    Return True
                Else
                    Return False
                End If

            End If


            Return False

        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Copies the user's working date for new entries into the entry-date picker. A failure is
    ''' logged but not rethrown, so the caller carries on with the picker's previous value.
    ''' </summary>
    Private Sub SeleccionarValoresTrabajoUsuario()
        Try
            m_frmMeFormExpediente.WinDateTimePickerEntrada.Value = ValoresTrabajoUsuario.FechaTrabajoAltas
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One flag switches the editing menus together. The edit-data, edit-addresses, delete and
    ''' holders-documents items are always set. The new-document, new-commission, clone and
    ''' recover-from-archive items are set only when the form has created them.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion(ByVal bEnabled As Boolean)
        Try
            m_frmMeFormExpediente.WinMenuEditarDatos.Enabled = bEnabled
            m_frmMeFormExpediente.WinMenuEditarDirecciones.Enabled = bEnabled

            If Not m_frmMeFormExpediente.WinMenuNuevoDocumento Is Nothing Then
                m_frmMeFormExpediente.WinMenuNuevoDocumento.Enabled = bEnabled
            End If

            If Not m_frmMeFormExpediente.WinMenuNuevaComunicacionEncargo Is Nothing Then
                m_frmMeFormExpediente.WinMenuNuevaComunicacionEncargo.Enabled = bEnabled
            End If

            m_frmMeFormExpediente.WinMenuExpedienteEliminar.Enabled = bEnabled
            m_frmMeFormExpediente.WinMenuDocumentosTitulares.Enabled = bEnabled

            If Not m_frmMeFormExpediente.WinMenuClonarExpediente Is Nothing Then
                m_frmMeFormExpediente.WinMenuClonarExpediente.Enabled = bEnabled
            End If

            If Not m_frmMeFormExpediente.WinMenuRecuperarArchivo Is Nothing Then
                m_frmMeFormExpediente.WinMenuRecuperarArchivo.Enabled = bEnabled
            End If

        Catch e1 As Log.LogSavedException
            Throw e1
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

End Class

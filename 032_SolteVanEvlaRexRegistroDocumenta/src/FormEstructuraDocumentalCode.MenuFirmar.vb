' Handles the popup-menu commands of the document-structure tree: showing advisory reports,
' toggling a document's review flag, renaming a folder and signing documents with a client
' certificate. Each handler reads values stored as attributes on the tree nodes of `m_frm`, calls
' the server components with the connected user's credentials and shows dialogs through
' `WinMsgForm` and helper forms. Signing runs in a fixed order: check the selection, prepare the
' agent data, size the progress bar, resolve which folder functions may sign, pick a certificate,
' confirm the PIN and run the OCSP check, then sign and show the results. Every handler lets
' `Log.LogSavedException` pass through unchanged. Any other exception is logged remotely and
' replaced by a new `LogSavedException`, so callers receive one exception type whose error has
' already been logged.
Imports System.Collections.Generic
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports System.Windows.Forms
Imports System.Security
Imports Gui.Forms
Imports Gui.FormsC
Imports Generic
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor

Partial Public Class FormEstructuraDocumentalCode
    Inherits System.Object

#Region "Constantes"

#End Region


#Region "Eventos Popup Menu Estructura"

    ''' <summary>
    ''' Shows the advisory consultations linked to the file. It fetches the consultations keyed by
    ''' the root node's text. When there are several, the user picks one in a selection dialog; when
    ''' there is exactly one, it is used directly. That consultation's HTML is then shown in an
    ''' information window, and nothing is shown when the tree is empty or no consultation exists.
    ''' </summary>
    Friend Sub m_MenuAsesoria_Click()

        Dim oExp As New ComponentesDeServidor.RegistroDocumental.Expediente
        Dim sHTMLAsesoria As String
        Dim dSetConsultasAsesoria As DataSet
        Dim formSeleccionElementos As FormSeleccionElementos
        Try

            ' The root node is required because its text is the key sent to the server.
            If m_frm.treeEstructura.Nodes.Count > 0 Then

                'Sacar los id_consultas Asociadas
                Try
                    ' A failure here is swallowed, leaving the dataset unset, so the check below
                    ' skips the rest without an error.
                    dSetConsultasAsesoria = oExp.dSetConsultasAsesoriaExpediente(m_frm.treeEstructura.Nodes(0).Text, EstadoDeUsuario.UsuarioConectado, EstadoDeUsuario.UsuarioConectadoClave)
                Catch ex As Exception
                End Try


                If Not dSetConsultasAsesoria Is Nothing AndAlso dSetConsultasAsesoria.Tables.Count > 0 Then

                    'Probamos a buscar los ficheros asociados
                    If dSetConsultasAsesoria.Tables(0).Rows.Count > 1 Then

                        ' Only reached with two or more rows; the dialog is built over the first
                        ' table of the server result.
                        formSeleccionElementos = New FormSeleccionElementos(dSetConsultasAsesoria.Tables(0), False, _
                            ResourcesPool.GetString("TextConsultasRelacionadasSeleccion"), New String() {" "})

                        formSeleccionElementos.ChangeColor()
                        formSeleccionElementos.ChangeLanguage(ResourcesPool.Manager)

                        ' Limits the grid to these three columns; the hidden "uuid" column is
                        ' still read from the selection afterwards.
                        formSeleccionElementos.ColumnasVisibles = New String() {"codigoConsulta", "ambitoXestion", "asunto"}

                        If formSeleccionElementos.ShowDialog() = DialogResult.OK Then
                            'Obtenemos la tabla seleccionada
                            Dim dTable As DataTable = formSeleccionElementos.dTableSeleccion

                            ' Only the first selected row is used, even if the dialog returns
                            ' more.
                            If dTable.Rows.Count > 0 Then
                                'Presentar Informe
                                Dim uuid_consuAsesoria As String = CStr(dTable.Rows(0).Item("uuid"))

                                ' A failing call is reported as missing permissions, and the
                                ' report window then stays closed because no HTML was obtained.
                                Try
                                    sHTMLAsesoria = oExp.DameHtmlConsultaAsesoria(uuid_consuAsesoria, _
                                                                                  EstadoDeUsuario.UsuarioConectado, _
                                                                                  EstadoDeUsuario.UsuarioConectadoClave)
                                Catch ex As Exception
                                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageUsuarioNoTienePermisos"))
                                End Try

                            End If

                        End If
                    ElseIf dSetConsultasAsesoria.Tables(0).Rows.Count = 1 Then
                        'solo hay un fichero
                        Dim uuid_consuAsesoria As String = CStr(dSetConsultasAsesoria.Tables(0).Rows(0).Item("uuid"))

                        ' Same request as in the multi-row branch, without asking the user to
                        ' choose.
                        Try
                            sHTMLAsesoria = oExp.DameHtmlConsultaAsesoria(uuid_consuAsesoria, _
                                                                          EstadoDeUsuario.UsuarioConectado, _
                                                                          EstadoDeUsuario.UsuarioConectadoClave)
                        Catch ex As Exception
                            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageUsuarioNoTienePermisos"))
                        End Try
                    End If


                    ' The window opens only when one of the calls above returned HTML; with zero
                    ' rows, or after a failed call, this is skipped.
                    If sHTMLAsesoria <> "" Then
                        Dim dForm As New UtilityForms.FormInformacion(ResourcesPool.GetString("TextConsultasRelacionadas"), sHTMLAsesoria)
                        dForm.ChangeColor()
                        dForm.ChangeLanguage(ResourcesPool.Manager)
                        dForm.ShowImage = False
                        dForm.Width = 1050
                        dForm.Height = 800
                        dForm.ShowScrollBar = True
                        dForm.FormBorderStyle = FormBorderStyle.Sizable
                        dForm.ShowCheck = False
                        dForm.ShowCancel = False
                        ' `Show` is modeless, so the handler returns while the report stays open;
                        ' this form is not disposed here, unlike the selection dialog.
                        dForm.Show()
                    End If

                End If

            End If
        Catch ex1 As Log.LogSavedException

            ' Already logged, so it is passed on as is rather than logged a second time.
            Throw ex1

        Catch ex As Exception

            'Guardar Log y Notificar
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' Always runs, so the selection dialog is released even when the report call throws.
            If Not formSeleccionElementos Is Nothing Then
                formSeleccionElementos.Dispose()
            End If
            oExp = Nothing
            dSetConsultasAsesoria = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the "En_Revision" flag of the selected document. It stores the new value in the
    ''' database, reflects it in the menu's picture and copies it onto the enclosing folder node.
    ''' </summary>
    Friend Sub m_MenuEnRevision_Click()

        Dim oDoc As New Documento : Dim id_documento As Integer
        Try
            ' The document id comes from the selected node's attributes, so the selection must be
            ' a node that carries `IdDocumento`.
            id_documento = CInt(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento))

            'Actualizar BD
            Dim bEnRevision As Boolean = Not (m_frm.m_MenuEnRevision.PictureVisible)

            ' The toggled picture state is the value stored ("1" or "0"), and once stored it is
            ' also shown on the menu and copied to the node, which keeps the menu, the database
            ' and the tree in step.
            oDoc.UpdateValorCampoEnDocumento(m_frm.m_iIdExpediente, id_documento, "En_Revision", _
                                                   CStr(IIf(bEnRevision, "1", "0")), EstadoDeUsuario.UsuarioConectado)
            m_frm.m_MenuEnRevision.PictureVisible = bEnRevision

            'Actualizar Nodo y todos los de su Path
            Dim nodeAux As TreeNode = m_frm.treeEstructura.SelectedNode
            ' Walks up from the selection until it reaches a node whose type is Directorio; that
            ' node, or the selection itself if it is one, receives the flag.
            While CInt(ObtenerValorAtributoEnNodo(nodeAux, TipoAtributos.TipoNodo)) <> TipoNodo.Directorio
                nodeAux = nodeAux.Parent
            End While
            ' The value written is the menu picture state just set, so node and menu agree even
            ' though the database call came first.
            AsignarAtributoANodo(nodeAux, "EnRevision", TipoAtributos.EnRevision, True, GetType(Boolean), m_frm.m_MenuEnRevision.PictureVisible)

        Catch ex1 As Log.LogSavedException

            Throw ex1

        Catch ex As Exception

            'Guardar Log y Notificar
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try

    End Sub
#End Region

#Region "Eventos Popup Menu Documento"


    ''' <summary>
    ''' Puts the selected node into label-edit mode so the user can type a new folder name.
    ''' </summary>
    Friend Sub m_MenuRenombrarDirectorio_Click()
        Try

            Dim node As TreeNode = m_frm.treeEstructura.SelectedNode
            If Not node Is Nothing Then

                node.BeginEdit()

                ' The change flag is raised as soon as editing starts, before the user confirms or
                ' cancels the new name.
                m_frm.m_bCambiosEstructuraDocumental = True

            End If

        Catch ex1 As Log.LogSavedException

            Throw ex1

        Catch ex As Exception

            'Guardar Log y Notificar
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Signs the files under the single selected node and returns True only when `FirmarEstructura`
    ''' ran. Every early exit returns False, and because they all happen inside the Try, the Finally
    ''' block still hides the working panel and disposes the certificate form.
    ''' </summary>
    Friend Function m_MenuFirmar_Click() As Boolean
        Dim dSetCol As DataSet
        Dim bDone As Boolean = False
        Dim bContinuarFirma As Boolean = False
        Dim id_clase_tipo_colegiado As Integer
        Dim nodeAux As TreeNode
        Dim oCert As System.Security.Cryptography.X509Certificates.X509Certificate2
        Dim dSetObjetosAFirmar As DataSet
        Dim nFilasTotales As Integer
        Dim oDocumento As Documento
        Dim bHayDocEnCFO As Boolean = False
        Dim dTableFuncionesCarpetasAFirmar As DataTable
        Dim arIdEstructuras As ArrayList
        Dim id_expediente As Integer
        Dim id_documento As Integer
        Dim id_estructuras As ArrayList
        Dim formCertCliente As Seguridad.FormCertificadosCliente
        Dim id_entidad_certificado As Integer
        Dim bEstaEnToken As Boolean
        Dim bEsTipoFicheroFirmadoPorTodos As Boolean = False
        Dim oEstructura As EstructuraDocumental
        Dim nProgresBarValue As Double
        Dim sStringProgressBar As String
        Dim dSetArchivos As DataSet
        Dim bNodoEnUso As Boolean
        Dim sNifEnCertificado As String = ""

        Try
            'Firmaremos los Documentos a partir de una seleccion de nodos.
            If Not m_frm.treeEstructura.SelectedNodes Is Nothing Then

                ' A multi-node selection is refused with a message further down; every step that
                ' follows assumes exactly one node.
                If m_frm.treeEstructura.SelectedNodes.Count = 1 Then

                    'Comprobar si es documento de Estructura Nueva o del Modelo Viejo
                    Dim bDocNuevoModelo As Boolean
                    ' The "new model" attribute decides two things later: whether signing uses
                    ' folder functions (`dTableFuncionesCarpetasAFirmar`) or the raw agent
                    ' dataset, and whether the per-folder removal of agent tables applies.
                    bDocNuevoModelo = CBool(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.DocumentoNuevoModelo))

                    Dim tipoNodoSelec As Integer = CInt(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo))
                    id_expediente = CInt(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdExpediente))
                    id_documento = CInt(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento))
                    Dim id_tipo_doc_seleccionado As Integer = CInt(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento))
                    Dim nodeSearchDoc As TreeNode = m_frm.treeEstructura.SelectedNode
                    ' Climbs to the Documento ancestor, which holds the agent signing information
                    ' refreshed below.
                    While ObtenerValorAtributoEnNodo(nodeSearchDoc, TipoAtributos.TipoNodo) <> TipoNodo.Documento
                        nodeSearchDoc = nodeSearchDoc.Parent
                    End While


                    m_frm.Cursor = Cursors.WaitCursor : m_frm.Refresh()

                    'Mostrar los Arquitectos que tienen acceso al Documento actual para que el usuario pueda o editarlos o darles acceso de Edición
                    oDocumento = New Documento
                    ' Loads the document's agents into a fresh dataset, then syncs them into the
                    ' file data and onto the document node before any decision is made on them.
                    dSetCol = New DataSet : oDocumento.DameAgentesDocumento(Nothing, dSetCol, id_expediente, id_documento)
                    ActualizarColegiadosDeDocumentoEnDatasetExpedientes(dSetCol, id_documento)
                    AnadirInformacionDeFirmaANodoDocumentoSobreAgentes(nodeSearchDoc, id_expediente, id_documento, id_tipo_doc_seleccionado)

                    ' For this document type an empty "Colegiados" table means nobody can sign.
                    ' The user is sent to add architects, and the same two sync calls are repeated
                    ' so the node reflects the new list.
                    If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento) = 219 Then
                        If dSetCol.Tables("Colegiados").Rows.Count = 0 Then

                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoHayColegiadosEnDocumento"))

                            m_frm.Refresh()
                            MostrarAltaarquitectos(id_expediente, id_documento, dSetCol)

                            ActualizarColegiadosDeDocumentoEnDatasetExpedientes(dSetCol, id_documento)
                            AnadirInformacionDeFirmaANodoDocumentoSobreAgentes(nodeSearchDoc, id_expediente, id_documento, id_tipo_doc_seleccionado)

                            m_frm.Refresh()

                        End If
                    End If

                    Try
                        'Buscamos colegiados de más de 2 tipo (Director técnico, jefe de oficina, etc...)
                        Dim drCol As DataRow
                        ' Drops every colegiado whose `id_tipo_colegiado` is 2 or more, leaving
                        ' only lower types as candidate signers.
                        Dim arColegiadosDer() As DataRow = dSetCol.Tables("Colegiados").Select("id_tipo_colegiado>=2")

                        For Each drCol In arColegiadosDer
                            drCol.Delete()
                        Next
                        ' `Delete` only marks the rows; `AcceptChanges` removes them from the
                        ' table so later readers of the dataset no longer see them. Any error in
                        ' this block is ignored and the dataset is left as it was.
                        dSetCol.Tables("Colegiados").AcceptChanges()
                    Catch ex1 As Exception
                    End Try


                    'Nuevo profesionales
                    bEsTipoFicheroFirmadoPorTodos = SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(CInt(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento)))

                    ' The "Encargantes" table is removed before the dataset reaches the
                    ' certificate form, so clients never appear as signers.
                    If Not dSetCol.Tables("Encargantes") Is Nothing Then
                        dSetCol.Tables.Remove("Encargantes")
                    End If


                    oEstructura = New EstructuraDocumental
                    ' Loads the file's archives; the Documento branch uses their row count to size
                    ' the progress bar.
                    dSetArchivos = oEstructura.DameArchivosExpediente(id_expediente)

                    Dim bCarpetaAEnviarTortafen As Boolean = False
                    Dim bFirmasDeCliente As Boolean = False

                    'Lo de debajo es para las carpetas de firma
                    Select Case tipoNodoSelec

                        Case TipoNodo.Documento
                            ' For a whole document the bar counts every archive in the file, for
                            ' example 120 rows gives 120 steps.
                            nFilasTotales = dSetArchivos.Tables(0).Rows.Count

                            sStringProgressBar = ResourcesPool.GetString("TextFirmando")
                            InicializaLaBarra(nFilasTotales, sStringProgressBar, True)

                        Case TipoNodo.Directorio
                            nFilasTotales = 0

                            'Solo si el documento seleccionado no es de nuevo modelo
                            If bEsTipoFicheroFirmadoPorTodos And Not bDocNuevoModelo Then

                                ' Setting this flag makes the function stop after the checks
                                ' further down, so a folder of this type is never signed from
                                ' here; the user only sees the messages and, if needed, the agent
                                ' registration.
                                bHayDocEnCFO = True
                                'Mostrar mensaje de que las firmas en carpeta a carpeta no son colaborac·ivas
                                'Por tanto, si la carpeta contiene archivos , sólo podrá firmar quien lo esté haciendo aquí

                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFirmarCarpetaaCarpetaCfo"))
                                m_frm.Refresh()


                                ' With no professionals the user is sent straight to register them
                                ' before continuing.
                                If dSetCol.Tables("Profesionales").Rows.Count = 0 Then

                                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoHayAgentes"))
                                    MostrarAltaProfesionales(id_expediente, id_documento, dSetCol)
                                    m_frm.Refresh()

                                End If
                            End If

                            ' Directory, Item and Carpeta nodes size the progress bar by the files
                            ' counted under the selected node instead of the whole file.
                            DameFicherosEnNodo(m_frm.treeEstructura.SelectedNode, nFilasTotales)


                            sStringProgressBar = ResourcesPool.GetString("TextFirmando")
                            InicializaLaBarra(nFilasTotales, sStringProgressBar, True)

                        Case TipoNodo.Item
                            'Vamos a firmar todos los ficheros de un item
                            If bEsTipoFicheroFirmadoPorTodos And Not bDocNuevoModelo Then

                                'Quitar acceso a lista de profesionales y ver quien debe firmar realmente
                                Select Case ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdDocumentacion)

                                    ' For old-model documents of the "signed by all" kind, the
                                    ' folder's documentation id decides which agent group may
                                    ' sign: 27 drops the professionals and 35 drops the
                                    ' colegiados. 113, 19 and 79 keep both tables, because VB
                                    ' `Case` branches do not fall through.
                                    Case CType(113, SolteVan.ComponentesDeServidor.Constantes.ID_TIPO_CARPETAS_CERTIFICADO_FO_NUEVO)
                                        'Ficheros Firmados por todos - NUEVO CERTIFICADO
                                    Case CType(19, SolteVan.ComponentesDeServidor.Constantes.ID_TIPO_CARPETAS_CERTIFICADO_FO_NUEVO)
                                    Case CType(27, SolteVan.ComponentesDeServidor.Constantes.ID_TIPO_CARPETAS_CERTIFICADO_FO_NUEVO)
                                        dSetCol.Tables.Remove("profesionales")
                                    Case CType(35, SolteVan.ComponentesDeServidor.Constantes.ID_TIPO_CARPETAS_CERTIFICADO_FO_NUEVO)
                                        dSetCol.Tables.Remove("colegiados")
                                    Case CType(79, SolteVan.ComponentesDeServidor.Constantes.ID_TIPO_CARPETAS_CERTIFICADO_FO_NUEVO)

                                End Select
                            End If
                            nFilasTotales = 0
                            DameFicherosEnNodo(m_frm.treeEstructura.SelectedNode, nFilasTotales)
                            sStringProgressBar = ResourcesPool.GetString("TextFirmando")
                            InicializaLaBarra(nFilasTotales, sStringProgressBar, True)
                            ' Only the Item branch shows the working panel here; the Finally block
                            ' hides it again on every exit.
                            m_frm.WinPanelWorking.Visible = True
                        Case TipoNodo.Carpeta

                            If bEsTipoFicheroFirmadoPorTodos And Not bDocNuevoModelo Then

                                Select Case ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdDocumentacion)
                                    Case CType(113, SolteVan.ComponentesDeServidor.Constantes.ID_TIPO_CARPETAS_CERTIFICADO_FO_NUEVO)
                                        'Ficheros Firmados por todos - NUEVO CERTIFICADO
                                    Case CType(19, SolteVan.ComponentesDeServidor.Constantes.ID_TIPO_CARPETAS_CERTIFICADO_FO_NUEVO)
                                    Case CType(27, SolteVan.ComponentesDeServidor.Constantes.ID_TIPO_CARPETAS_CERTIFICADO_FO_NUEVO)
                                        dSetCol.Tables.Remove("profesionales")
                                    Case CType(35, SolteVan.ComponentesDeServidor.Constantes.ID_TIPO_CARPETAS_CERTIFICADO_FO_NUEVO)
                                        dSetCol.Tables.Remove("colegiados")
                                    Case CType(79, SolteVan.ComponentesDeServidor.Constantes.ID_TIPO_CARPETAS_CERTIFICADO_FO_NUEVO)

                                End Select
                            End If

                            ' For new-model documents whose parent is a Directorio, the allowed
                            ' signing functions come from the parent folder, first from its
                            ' regular rules and then from its exceptions, both filling the same
                            ' table.
                            If bDocNuevoModelo Then
                                If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then

                                    '1º metodo
                                    GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirma(m_frm.treeEstructura.SelectedNode.Parent, dSetCol, dTableFuncionesCarpetasAFirmar, bCarpetaAEnviarTortafen, bFirmasDeCliente)

                                    '2º método
                                    GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirmaExcepciones(m_frm.treeEstructura.SelectedNode.Parent, dSetCol, dTableFuncionesCarpetasAFirmar)

                                End If
                            Else
                                'No es un documento nuevo modelo
                                bFirmasDeCliente = True
                            End If

                        Case Else

                    End Select
                    m_frm.ProgressBarWorking.BorderStyle = BorderStyle.None
                    m_frm.ProgressBarWorking.WorkingMode = CType(1, Gui.Forms.WinProgressBar.ProgressWorkingMode)
                    m_frm.Refresh()

                    If bDocNuevoModelo Then
                        If dTableFuncionesCarpetasAFirmar Is Nothing Then
                            ' Any new-model case not resolved above, including other node types,
                            ' gets its functions from the selected node itself.
                            GetFuncionesCarpetasAFirmar(m_frm.treeEstructura.SelectedNode, dSetCol, dTableFuncionesCarpetasAFirmar, bCarpetaAEnviarTortafen, bFirmasDeCliente)
                        End If
                    End If

                    arIdEstructuras = New ArrayList
                    id_estructuras = New ArrayList
                    bNodoEnUso = False

                    ' Collects the structure ids of the files under the node and reports whether
                    ' any of them is in use.
                    GetIdsEstructurasNodo(m_frm.treeEstructura.SelectedNode, id_estructuras, arIdEstructuras, bNodoEnUso)

                    If bNodoEnUso Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageArchivosEnUso"))

                        m_frm.Cursor = Cursors.Default
                        ' Files in use stop the whole operation, before any certificate is asked
                        ' for.
                        Exit Function
                    End If

                    'Comprobar que es un documento de funciones de cliente
                    If bDocNuevoModelo Then
                        ' A new-model document needs at least one signing function. If the only
                        ' function is 36, the folder belongs to other technicians and the user
                        ' cannot sign it here.
                        If dTableFuncionesCarpetasAFirmar Is Nothing OrElse dTableFuncionesCarpetasAFirmar.Rows.Count = 0 Then

                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCarpetasSinInfoFunciones"))

                            m_frm.Cursor = Cursors.Default
                            Exit Function

                        ElseIf bDocNuevoModelo AndAlso dTableFuncionesCarpetasAFirmar IsNot Nothing AndAlso _
                            dTableFuncionesCarpetasAFirmar.Rows.Count = 1 AndAlso _
                            CBool(dTableFuncionesCarpetasAFirmar.Rows(0)("id_funcion") = CType(36, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado)) Then
                            'Contratante o Organismo

                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCarpetasExclusivaOtrosTecnicos"))

                            m_frm.Cursor = Cursors.Default
                            Exit Function
                        End If
                    End If

                    ' With no file structures collected there is nothing to sign.
                    If arIdEstructuras Is Nothing OrElse arIdEstructuras.Count = 0 Then

                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoArchivosAFirmar"))
                        m_frm.Cursor = Cursors.Default
                        Exit Function
                    ElseIf bHayDocEnCFO Then

                        'Si hay documentos firmados en carpeta a carpeta y además hay que acabar de firmar por
                        'todos entonces
                        m_frm.Cursor = Cursors.Default
                        ' Ends the flow started in the Directorio branch when `bHayDocEnCFO` was
                        ' set; that case returns False without opening the certificate form.
                        Exit Function
                    End If

                    If bDocNuevoModelo Then
                        ' New-model documents offer certificates by folder function, while
                        ' old-model documents pass the agent dataset as filtered above.
                        formCertCliente = New Seguridad.FormCertificadosCliente(id_expediente, id_documento, dTableFuncionesCarpetasAFirmar, bCarpetaAEnviarTortafen, bFirmasDeCliente)

                    Else
                        formCertCliente = New Seguridad.FormCertificadosCliente(id_expediente, id_documento, dSetCol)
                    End If

                    formCertCliente.ChangeLanguage(ResourcesPool.Manager)
                    formCertCliente.ChangeColor()

                    If bEsTipoFicheroFirmadoPorTodos Then
                        ' The group-box title names agents for "signed by all" documents and
                        ' architects otherwise.
                        formCertCliente.TextoTituloGroupBoxCertificados = ResourcesPool.GetString("TextSeleccionDeCertificados") & " de " & ResourcesPool.GetString("TextAgentes").Replace(": ", "").Trim & " en Documento"
                    Else
                        formCertCliente.TextoTituloGroupBoxCertificados = ResourcesPool.GetString("TextSeleccionDeCertificados") & " de Arquitectos en Documento"
                    End If

                    ' Cancelling the dialog skips signing and the function returns False.
                    If (formCertCliente.ShowDialog = DialogResult.OK) Then

                        Me.m_frm.Cursor = Cursors.WaitCursor : Me.m_frm.Refresh() : Me.m_frm.BringToFront()

                        oCert = formCertCliente.Certificado
                        id_clase_tipo_colegiado = formCertCliente.EntidadCertificadora
                        id_entidad_certificado = formCertCliente.IdEntidad
                        bEstaEnToken = formCertCliente.CertificadoEstaEnToken
                        sNifEnCertificado = formCertCliente.NifEnCertificado 'comprobaciones ocsp

                        m_frm.Refresh()

                        ' Only a certificate on a token needs the PIN confirmed; a certificate in
                        ' the local store proceeds directly.
                        If bEstaEnToken Then
                            bContinuarFirma = ConfirmarPin()
                        Else
                            'Si no ha puesto Certificado y faltan pulsar Botones tenemos Problemas.
                            'Volver a pulsar sobre el Botón de Firmar.
                            bContinuarFirma = True
                        End If

                        ' Starts at 1 and is passed to the OCSP check along with a dataset holding
                        ' the chosen certificate and its NIF. An exception from that check sets it
                        ' to 0, which blocks signing in the test below.
                        Dim lErrorMsg As Byte = 1
                        Try
                            m_frm.LanzarComprobarOCSP(CrearDatasetConCertificadoSeleccionado(oCert, sNifEnCertificado), lErrorMsg) 'comprobaciones ocsp
                        Catch ex As Exception
                            lErrorMsg = 0
                        End Try

                        ' Signing needs a certificate, bContinuarFirma set and lErrorMsg still
                        ' 1. bContinuarFirma is set for a certificate that is not on a token,
                        ' and for a token certificate once its PIN is confirmed.
                        If If(oCert Is Nothing, False, bContinuarFirma) And lErrorMsg = 1 Then

                            Me.m_frm.Cursor = Cursors.WaitCursor : Me.m_frm.Refresh()

                            nodeAux = m_frm.treeEstructura.SelectedNode
                            If Not nodeAux Is Nothing Then

                                'Pasamos a PresentaArchivosParaFirma los DataSets de Arquitectos y Ficheros a Firmar
                                Dim dTableObjetos As DataTable
                                ' Reads the functions this certificate's agent has in the
                                ' document; together with the node they build the table of objects
                                ' that will be signed.
                                dSetObjetosAFirmar = oDocumento.GetFuncionesAgenteDocumento(id_expediente, id_documento, id_entidad_certificado)

                                dTableObjetos = PresentaArchivosParaFirma(nodeAux, id_entidad_certificado, dSetObjetosAFirmar)

                                ' Step size for the progress bar; for example 80 files gives 2.0.
                                nProgresBarValue = nFilasTotales / 40

                                ' Signing starts at the selected node, and the same table of
                                ' objects is then used to show the per-file results.
                                FirmarEstructura(nodeAux, oCert, id_entidad_certificado, id_clase_tipo_colegiado, dTableObjetos, 0, nProgresBarValue)

                                PresentaResultadosFirma(dTableObjetos)

                                ' Marks the form as changed and signed, so the caller sees the
                                ' structure as modified.
                                m_frm.m_bSeHaFirmadoConExito = True
                                m_frm.m_bCambiosEstructuraDocumental = True
                                bDone = True

                            End If

                            m_frm.Refresh()
                            m_frm.BringToFront()


                        End If
                    End If

                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageProhibidoMultiSeleccionEnOperacion"))
                End If

            End If
        Catch ex1 As Log.LogSavedException
            m_frm.WinPanelWorking.Visible = False
            Throw ex1

        Catch ex As Exception

            'Guardar Log y Notificar
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            m_frm.WinPanelWorking.Visible = False
            Throw New Log.LogSavedException
        Finally
            ' Runs after every exit, including the early returns, so the panel is hidden and the
            ' certificate form disposed in every case.
            m_frm.WinPanelWorking.Visible = False
            m_frm.Refresh()

            arIdEstructuras = Nothing
            id_estructuras = Nothing

            oEstructura = Nothing

            'Liberar...
            oDocumento = Nothing

            If Not formCertCliente Is Nothing Then
                formCertCliente.Dispose()
                formCertCliente = Nothing
            End If

        End Try


        ' Still False unless the signing block above completed.
        Return bDone

    End Function

    ''' <summary>
    ''' Builds a one-table dataset describing the selected certificate, stamped with the current
    ''' time and the given NIF, in the shape the OCSP check started by `m_MenuFirmar_Click`
    ''' receives.
    ''' </summary>
    Private Function CrearDatasetConCertificadoSeleccionado(ByVal oCert As System.Security.Cryptography.X509Certificates.X509Certificate2, sDni As String) As DataSet

        'FUNCION PARA COMPROBACIONES OCSP, MONTA UN DS CON UN CERTIFICADO PARA LUEGO LLAMAR A LA FUNCION QUE LO COMPRUEBA
        ' creo un ds para devolver meteindo una tabla , la que devuelve la clase de tortafen certificados. la unica llamada al metodo
        ' la hace comprobar ocsp si hay que hacer mas asi.

        Dim ds As DataSet
        Dim dt As DataTable

        ' `dt` is passed in unassigned, and the table added to the dataset is whatever
        ' `AnadirInfoFirma` leaves in that variable after the call.
        Dim oFirmasTortafen As New Seguridad.CertificadoTORTAFEN

        Try
            oFirmasTortafen.AnadirInfoFirma(dt, oCert, Now, sDni)
            ds = New DataSet
            ds.Tables.Add(dt)
            ' The new dataset is returned only on success; any failure leaves through the logging
            ' catch blocks, so the caller gets an exception instead of a partial dataset.
            Return ds

        Catch ex1 As Log.LogSavedException

            Throw ex1

        Catch ex As Exception

            'Guardar Log y Notificar
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function


#End Region


End Class

' Drives the actions of the document-structure tree held in m_frm: the info link, the visado menu,
' opening a delivery's compendium PDF, the tooltip arrows and the colour of the advisory menu.
' Each handler reads the selected TreeNode through ObtenerValorAtributoEnNodo, then either shows a
' dialog or form or calls server-side RegistroDocumental objects. Two helpers append rows to an
' actions DataTable; one takes parallel arrays and the other takes single values. Errors follow
' one pattern throughout: a LogSavedException is rethrown untouched, and any other exception is
' logged remotely and replaced by a new LogSavedException, so each error is logged only once up
' the call chain.
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Log
Imports Generic.Log.Client
Imports System.Text
Imports Syncfusion.Windows.Forms.Grid
Imports Gui
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Security
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos
Imports SolteVan.EvlaRex.UpdateInfoUsuario

Partial Public Class FormEstructuraDocumentalCode


#Region " Miembros "

    'Claves de las resoruces
#End Region

#Region " Métodos "

    ''' <summary>
    ''' Branches on the selected node's type. Expediente and Documento nodes show the
    ''' "observaciones" text of their thematic group's wizard type, taken from the client cache.
    ''' Directorio nodes show the folder-content description for the node's documentary group and
    ''' documentation in the current language. In every branch the dialog opens only when the text
    ''' found is non-empty.
    ''' </summary>
    Friend Sub WinLinkLabeInfo_LinkClicked()
        Dim sReturn As String
        Dim frmInformation As Generic.UtilityForms.FormInformacion
        Dim oCache As New CacheBDCliente
        Dim oDTypeDocGrupoTematico As New DataSet
        Dim rTiposWizardGrupoTematico() As DataRow

        Try
            If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Expediente Then
                If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoGrupoTematico) IsNot Nothing Then
                    ' The filter is built by concatenating the node's group id, and the first
                    ' matching row is read directly; if no row matches, indexing (0) throws and
                    ' the error ends up as a LogSavedException.
                    sReturn = oCache.DameTabla(oDTypeDocGrupoTematico, "Tipos_Wizard_Grupos_Tematicos").Select("Tipos_Wizard_Grupos_Tematicos.id_tipo_grupo_tematico=" & ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoGrupoTematico))(0)("observaciones")
                    If sReturn <> "" Then
                        ' The dialog is titled with the node's work typology, has only an accept
                        ' button and a fixed height of 500, and uses an icon chosen from the
                        ' thematic group id.
                        frmInformation = New Generic.UtilityForms.FormInformacion(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipologiaTrabajo), sReturn)
                        frmInformation.ShowCancel = False
                        frmInformation.ShowCheck = False
                        frmInformation.Height = 500
                        frmInformation.IconImage = CargarImagenSegunGrupoTematico(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoGrupoTematico))
                        frmInformation.ColorLabel = Color.Black
                        frmInformation.ShowDialog()
                    End If
                End If
            ElseIf ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoGrupoTematico) IsNot Nothing Then
                    ' Same lookup and dialog as the Expediente branch, keyed by the Documento
                    ' node's own thematic group id.
                    sReturn = oCache.DameTabla(oDTypeDocGrupoTematico, "Tipos_Wizard_Grupos_Tematicos").Select("Tipos_Wizard_Grupos_Tematicos.id_tipo_grupo_tematico=" & ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoGrupoTematico))(0)("observaciones")
                    If sReturn <> "" Then
                        frmInformation = New Generic.UtilityForms.FormInformacion(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipologiaTrabajo), sReturn)
                        frmInformation.ShowCancel = False
                        frmInformation.ShowCheck = False
                        frmInformation.Height = 500
                        frmInformation.IconImage = CargarImagenSegunGrupoTematico(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoGrupoTematico))
                        frmInformation.ColorLabel = Color.Black
                        frmInformation.ShowDialog()
                    End If
                End If
            ElseIf ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdGrupoDocumental) IsNot Nothing Then
                    Dim expresionFiltro As String

                    ' The filter combines the node's documentary group, its documentation id and
                    ' the active language; the clause added below drops rows without a
                    ' description.
                    expresionFiltro = "TIPOS_Grupos_Documentales_Documentacion.id_grupo_Documental=" & ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdGrupoDocumental).value
                    expresionFiltro = expresionFiltro & " and TIPOS_Grupos_Documentales_Documentacion.id_documentacion=" & ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdDocumentacion)
                    expresionFiltro = expresionFiltro & " and id_idioma = " & Generic.Resources.ResourcesPool.ActualLanguage
                    'No tener en cuenta los grupos documentales 1:1
                    expresionFiltro = expresionFiltro & " and  Descripcion_Contenido_Carpeta is not null"
                    rTiposWizardGrupoTematico = m_frm.m_dSetTipos.Tables("TIPOS_Grupos_Documentales_Documentacion_idiomas").Select(expresionFiltro)
                    ' When no row matches, sReturn stays Nothing, and in VB Nothing <> "" is
                    ' False, so no dialog opens.
                    If rTiposWizardGrupoTematico.GetLength(0) > 0 Then
                        sReturn = rTiposWizardGrupoTematico(0)("Descripcion_Contenido_Carpeta")
                    End If
                    If sReturn <> "" Then
                        ' CRLF is replaced first so that it becomes one break instead of two; lone
                        ' CR and LF are then replaced too.
                        sReturn = Replace(sReturn, Chr(13) & Chr(10), "<br>")
                        sReturn = Replace(sReturn, Chr(13), "<br>")
                        sReturn = Replace(sReturn, Chr(10), "<br>")
                        ' A single pass collapses only non-overlapping pairs: "a\r\n\r\nb" becomes
                        ' "a<br><br>b" and then "a<br>b", while three breaks in a row still leave
                        ' "<br><br>".
                        sReturn = Replace(sReturn, "<br><br>", "<br>")

                        ' Unlike the other branches, the title is the node's visible text, the
                        ' icon comes from the node itself, and a scrollbar is shown for long
                        ' descriptions.
                        frmInformation = New Generic.UtilityForms.FormInformacion(m_frm.treeEstructura.SelectedNode.Text, sReturn)
                        frmInformation.ShowCheck = False
                        frmInformation.IconImage = DameImageDeNode()
                        frmInformation.ShowIcon = True
                        frmInformation.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                        frmInformation.ChangeColor()
                        frmInformation.ShowScrollBar = True
                        frmInformation.ColorLabel = Color.Black
                        frmInformation.ShowDialog()
                    End If
                End If
            End If
        Catch lsex As LogSavedException
            m_frm.Cursor = Cursors.Default
            Throw lsex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCache = Nothing
            oDTypeDocGrupoTematico = Nothing
            ' The cursor is reset here as well, so it returns to default on every exit path.
            m_frm.Cursor = Cursors.Default
            frmInformation = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Maps a thematic group to the resource key of its wizard image. Construccion, GT_EDIFICACION
    ''' and any unlisted group share one key. Urbanizacion and planeamiento share another key, so
    ''' adding a group needs no change unless it needs its own image.
    ''' </summary>
    Private Function CargarImagenSegunGrupoTematico(ByVal iIdGrupoTematico As SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos) As String
        Dim sRef As String

        Try
            Select Case iIdGrupoTematico
                Case SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos.Construccion
                    sRef = "imgasistenteconstruccion"
                Case demoliciones
                    sRef = "imgAsistenteDemolicion"
                Case SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos.GT_EDIFICACION
                    sRef = "imgasistenteconstruccion"
                Case otrosTrabajos
                    sRef = "imgAsistenteotrostrabajos"
                Case SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos.Urbanizacion
                    sRef = "imgAsistenteurbanismo"
                Case planeamiento
                    sRef = "imgAsistenteurbanismo"
                Case Else
                    sRef = "imgasistenteconstruccion"
            End Select
            Return sRef
        Catch lsex As LogSavedException
            Throw lsex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    Private Overloads Function Isnull(ByVal oObject As Object) As String
        Try
            Return Isnull(oObject, "")
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns oObject when it is not DBNull and sValue otherwise; the result is converted to
    ''' String by the return type.
    ''' </summary>
    Private Overloads Function Isnull(ByVal oObject As Object, ByVal sValue As String) As String
        Try
            If oObject IsNot System.DBNull.Value Then
                Return oObject
            Else
                oObject = sValue
                Return (sValue)
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Adds one row per entry of sEstructurasAnterioresDeEstructura. sTituloAnterior,
    ''' iIdEstructuraOriginal and sRutaOriginal are read at the same index, so they must be at least
    ''' as long; a shorter array throws IndexOutOfRange, which is logged and rethrown as
    ''' LogSavedException after the rows already added stay in dtAux. An empty array adds nothing.
    ''' </summary>
    Private Function AniadirdRowDatosAccionesEstructura(ByRef dtAux As DataTable, ByVal iIdEstructura As Integer, ByVal sTitulo As String, ByVal sTituloAnterior() As String, ByVal iIdTipoAccion As Byte, ByVal sEstructurasAnterioresDeEstructura() As String, ByVal iIdEstructuraOriginal() As Integer, ByVal dtFechaFinal As DateTime, ByVal sRutaOriginal() As String)
        Dim dtrowAux As DataRow
        Dim i As Integer

        Try
            For i = 0 To sEstructurasAnterioresDeEstructura.GetLength(0) - 1
                dtrowAux = dtAux.NewRow
                dtrowAux("Id_Estructura") = iIdEstructura
                dtrowAux("Id_Estructura_anterior") = sEstructurasAnterioresDeEstructura(i)
                dtrowAux("Id_tipo_accion") = iIdTipoAccion
                dtrowAux("titulo") = sTitulo
                dtrowAux("titulo_anterior") = sTituloAnterior(i)
                ' The switch reads the value already stored in the row, so it sees iIdTipoAccion
                ' after conversion to the column type; any other action type leaves "Accion"
                ' unset.
                Select Case dtrowAux.Item("Id_tipo_accion")
                    Case ComponentesDeServidor.Constantes.TiposAcciones.Restaurar
                        dtrowAux("Accion") = "   " + ResourcesPool.GetString("TextSustituyeA")
                    Case ComponentesDeServidor.Constantes.TiposAcciones.Excluir
                        dtrowAux("Accion") = "   Excluír"
                        ' DataRow column names resolve case-insensitively, so this clears the
                        ' "titulo" value set a few lines above; excluded rows keep only
                        ' titulo_anterior.
                        dtrowAux("Titulo") = ""
                End Select

                ' DateTime.MinValue marks "no final date" and is stored as DBNull; for example,
                ' passing a default DateTime yields a null Fecha_Final.
                dtrowAux("Fecha_Final") = IIf(dtFechaFinal.Equals(DateTime.MinValue), System.DBNull.Value, dtFechaFinal)

                dtrowAux("Id_Estructura_Original") = iIdEstructuraOriginal(i)
                dtrowAux("Ruta_anterior") = sRutaOriginal(i)
                dtAux.Rows.Add(dtrowAux)
            Next i
        Catch lsex As LogSavedException
            m_frm.Cursor = Cursors.Default
            Throw lsex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs after success and failure alike, so the working panel is hidden even when no
            ' rows were added or an error was raised.
            m_frm.Cursor = Cursors.Default
            m_frm.WinPanelWorking.Visible = False
        End Try
    End Function


    ''' <summary>
    ''' Does nothing when TORNERA is set. Otherwise the menu is enabled either way, and
    ''' the colour shows whether the "consulta" table has rows: red if it does, the user's menu
    ''' colour if not. m_dSetExpediente must already be loaded.
    ''' </summary>
    Private Sub ComprobarConsultasVinculadas()
        Dim objExpediente As New ComponentesDeServidor.RegistroDocumental.Expediente
        Dim dsAvisosConsulta As DataSet
        Try
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' The table is checked for Nothing first, so a dataset without a "consulta" table
                ' falls to the default colour instead of throwing.
                If Not m_dSetExpediente.Tables("consulta") Is Nothing AndAlso m_dSetExpediente.Tables("consulta").Rows.Count > 0 Then
                    m_frm.m_MenuAsesoria.EnabledLinkColor = Color.Red
                    m_frm.m_MenuAsesoria.Enabled = True
                Else
                    m_frm.m_MenuAsesoria.EnabledLinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorMenuContextualLabel)
                    m_frm.m_MenuAsesoria.Enabled = True
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Single-row counterpart of AniadirdRowDatosAccionesEstructura, with the same column rules.
    ''' The action text is prefixed with one space instead of three, and this version leaves the
    ''' cursor and the working panel untouched.
    ''' </summary>
    Private Function AniadirFilaEnTablaDatosAccionesEstructura(ByRef dtAux As DataTable, ByVal iIdEstructura As Integer, ByVal sTitulo As String, ByVal sTituloAnterior As String, ByVal iIdTipoAccion As Byte, ByVal sEstructuraAnterior As String, ByVal iIdEstructuraOriginal As Integer, ByVal dtFechaFinal As DateTime, ByVal sRutaAnterior As String)
        Dim dtrowAux As DataRow
        Dim i As Integer

        Try
            dtrowAux = dtAux.NewRow
            dtrowAux("Id_Estructura") = iIdEstructura
            dtrowAux("Id_Estructura_anterior") = sEstructuraAnterior
            dtrowAux("Id_tipo_accion") = iIdTipoAccion
            dtrowAux("titulo") = sTitulo
            dtrowAux("titulo_anterior") = sTituloAnterior
            Select Case dtrowAux.Item("Id_tipo_accion")
                Case ComponentesDeServidor.Constantes.TiposAcciones.Restaurar
                    dtrowAux("Accion") = " " + ResourcesPool.GetString("TextSustituyeA")
                Case ComponentesDeServidor.Constantes.TiposAcciones.Excluir
                    dtrowAux("Accion") = " Excluír"
                    dtrowAux("Titulo") = ""
            End Select
            ' As in the array version, DateTime.MinValue is stored as DBNull.
            dtrowAux("Fecha_Final") = IIf(dtFechaFinal.Equals(DateTime.MinValue), System.DBNull.Value, dtFechaFinal)
            dtrowAux("Id_Estructura_Original") = iIdEstructuraOriginal
            dtrowAux("Ruta_anterior") = sRutaAnterior
            dtAux.Rows.Add(dtrowAux)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Opens FormVisado for the selected document, but only after the server confirms that its
    ''' files have been verified; otherwise a message is shown. When no node is selected, nothing
    ''' happens.
    ''' </summary>
    Friend Sub m_MenuVisar_Click()

        Dim node As TreeNode
        Dim objDocumento As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Try
            Dim sTituloExpediente As String
            Dim sTituloFormulario As String


            node = m_frm.treeEstructura.SelectedNode()
            If node IsNot Nothing Then
                objDocumento = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                ' The check uses the expediente and document ids stored on the node; a False
                ' result skips both visado cases and leads to the message below.
                If objDocumento.bCompruebaDocumentoArchivosVerificados(ObtenerValorAtributoEnNodo(node, TipoAtributos.IdExpediente), ObtenerValorAtributoEnNodo(node, TipoAtributos.IdDocumento)) Then

                    '2 casos:
                    'El documento no esta visado
                    If Not ObtenerValorAtributoEnNodo(node, TipoAtributos.Visado) Then

                        Dim objDocumentoBBDD As New ComponentesDeServidor.RegistroDocumental.Documento

                        ' For a document not yet visado, MostrarPantallaVisado decides from the
                        ' expediente, document and title type whether the form may open at all;
                        ' when it returns False, nothing is shown.
                        If MostrarPantallaVisado(ObtenerValorAtributoEnNodo(node, TipoAtributos.IdExpediente), ObtenerValorAtributoEnNodo(node, TipoAtributos.IdDocumento), ObtenerValorAtributoEnNodo(node, TipoAtributos.IdTipoTituloDocumento)) Then

                            ' The form title joins the expediente text box and the document id,
                            ' for example "EXP-1, 7".
                            sTituloFormulario = m_frm.textBoxExpediente.Text & ", " & ObtenerValorAtributoEnNodo(node, TipoAtributos.IdDocumento)
                            Dim formVisado As New FormVisado(ObtenerValorAtributoEnNodo(node, TipoAtributos.IdExpediente), ObtenerValorAtributoEnNodo(node, TipoAtributos.IdDocumento), sTituloFormulario, True, ObtenerValorAtributoEnNodo(node, TipoAtributos.Formato), ObtenerValorAtributoEnNodo(node, TipoAtributos.IdTipoTituloDocumento), ObtenerValorAtributoEnNodo(node, TipoAtributos.IdDelegacionTramite))

                            'Multiidioma
                            formVisado.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

                            ' The handler is attached before the form is shown, so the tree is
                            ' refreshed via RefrescarTrasVisado once the form closes.
                            AddHandler formVisado.Closed, AddressOf m_frm.RefrescarTrasVisado
                            m_frm.OnFormShow(formVisado, True)
                        Else

                        End If
                    Else
                        ' A document already visado opens the same form with the same arguments,
                        ' with no MostrarPantallaVisado check.
                        sTituloFormulario = m_frm.textBoxExpediente.Text & ", " & ObtenerValorAtributoEnNodo(node, TipoAtributos.IdDocumento)
                        Dim formVisado As New FormVisado(ObtenerValorAtributoEnNodo(node, TipoAtributos.IdExpediente), ObtenerValorAtributoEnNodo(node, TipoAtributos.IdDocumento), sTituloFormulario, True, ObtenerValorAtributoEnNodo(node, TipoAtributos.Formato), ObtenerValorAtributoEnNodo(node, TipoAtributos.IdTipoTituloDocumento), ObtenerValorAtributoEnNodo(node, TipoAtributos.IdDelegacionTramite))

                        'Multiidioma
                        formVisado.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

                        AddHandler formVisado.Closed, AddressOf m_frm.RefrescarTrasVisado
                        m_frm.OnFormShow(formVisado, True)
                    End If
                Else
                    ' The message text comes from the resource key for unverified files; Refresh
                    ' repaints the form after the modal message.
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(KEY_NO_VISAR_ARCHIVOS_NO_REVISADOS))
                    m_frm.Refresh()
                End If
            End If
        Catch lsex As LogSavedException
            Throw lsex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            objDocumento = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' The up and down arrow pictures swap visibility so that only one shows at a time; the down
    ''' arrow passes True to the info panel routine.
    ''' </summary>
    Friend Sub picturedownToolTip_Click()
        Try
            m_frm.pictureUpToolTip.Visible = True
            m_frm.picturedownTooltip.Visible = False
            DesplegarInfoEstadoyAccionesDeDocumentoODirectorioOFichero(True)

        Catch lsex As LogSavedException
            Throw lsex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the down-arrow handler: restores the down arrow and passes False.
    ''' </summary>
    Friend Sub pictureupToolTip_Click()
        Try
            m_frm.pictureUpToolTip.Visible = False
            m_frm.picturedownTooltip.Visible = True
            DesplegarInfoEstadoyAccionesDeDocumentoODirectorioOFichero(False)

        Catch lsex As LogSavedException
            Throw lsex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Finds the compendium PDF of the selected document and opens it with the associated
    ''' application, after showing the files deleted in the last delivery. Each opening is recorded
    ''' in the visado control log and, when applicable, the document is marked for revision. Title
    ''' type 95 gets its PDF bytes from the server; other types use the path from DameRutaCompendio.
    ''' </summary>
    Friend Sub m_MenuAbrirCompendio_Click()
        Dim sFichero As String
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim sUsuarioNumColegiadoNombreCompleto As String
        Dim objDocumento As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Dim dEntrega As Integer
        ' Two slots, indices 0 and 1, filled by BuscarUltimaEntrega with the data of the last
        ' delivery.
        Dim oData() As Object = New Object(1) {}
        Dim sTituloEntrega As String

        Try
            ' The wait cursor is cleared in Finally on every exit path.
            m_frm.Cursor = Cursors.WaitCursor
            iIdExpediente = m_frm.m_iIdExpediente
            iIdDocumento = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento)
            Dim m_oDoc As New ComponentesDeServidor.RegistroDocumental.Documento

            Dim lngTipoTituloDocumento As Integer

            lngTipoTituloDocumento = ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento)
            If lngTipoTituloDocumento = 95 Then
                Dim bytes As Byte()
                Dim fs As System.IO.FileStream
                'Obtenemos el pdf del Compendio de una entrega
                sFichero = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_TEMPORALES)
                If Not System.IO.Directory.Exists(sFichero) Then
                    System.IO.Directory.CreateDirectory(sFichero)
                End If

                ' The file is named after the node's workflow object id plus the PDF extension;
                ' any previous copy is deleted so the new bytes replace it.
                sFichero = System.IO.Path.Combine(sFichero, ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdObjetoUnicoWorkflow) & EXTENSION_FICHERO_PDF)

                If (System.IO.File.Exists(sFichero)) Then
                    System.IO.File.Delete(sFichero)
                End If
                bytes = m_oDoc.GetCompendioCFO(iIdExpediente, iIdDocumento)

                fs = New System.IO.FileStream(sFichero, IO.FileMode.Create, IO.FileAccess.Write)
                ' The inner Finally closes the stream even if the write fails, releasing the file
                ' before the outer handler logs the error.
                Try
                    If Not (bytes Is Nothing) Then
                        fs.Write(bytes, 0, bytes.Length)
                    End If
                Finally
                    fs.Close()
                End Try
            Else
                sFichero = DameRutaCompendio()
            End If


            'Comprobamos que exista el archivo pdf, ya que en una ficha comunicada y firmada telemáticamente 
            'el compendio no esta cacheado y en esos casos se despliega el mensaje pertinente
            If IO.File.Exists(sFichero) Then
                objDocumento = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                objDocumento.BuscarUltimaEntrega(iIdExpediente, iIdDocumento, oData)
                ' oData(0) is read through a late-bound .value, and oData(1) is passed as is.
                MostrarArchivosEliminadosEnEntrega(oData(0).value, oData(1))
                Generic.ServiceComponents.IOUtils.StartFile(sFichero)

                'El acceso al documento debe quedar registrado
                'Añadido nuevo LogControlVisado (el acceso al documento debe quedar registrado) Guardar en el fichero de log del 
                'expediente los siguientes datos: Nombre de la actuación (expediente docuemnto), Id_Documento, Id_Expediente,fecha y hora 
                'evento y apellido1, apellido2 y Nombre del Usuario conectado.
                'Si exus_marcado_revision no se ha marcado en rci_resultados se actualizará al marcar. Al actualizar se debe marcar el campo Id_Documento
                MarcarSiProcedeEnRevision(iIdExpediente, iIdDocumento)
                ' Log entry format: expediente text, a comma and the document id, then
                ' tab-separated expediente id, document id, current date and time, and the
                ' connected user.
                sUsuarioNumColegiadoNombreCompleto = m_frm.textBoxExpediente.Text & "," & iIdDocumento.ToString & vbTab & iIdExpediente.ToString & vbTab & iIdDocumento.ToString & vbTab & Now() & vbTab & EstadoDeUsuario.UsuarioConectado
                objDocumento.SaveLogControlVisado(sUsuarioNumColegiadoNombreCompleto)

            Else
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageCompendioNoCacheado"))
                m_frm.Refresh()
            End If

        Catch lsex As LogSavedException
            Throw lsex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            objDocumento = Nothing
            m_frm.Cursor = Cursors.Default
            ' This clears the m_oDocumento member; the local m_oDoc declared above is a different
            ' variable.
            m_oDocumento = Nothing
        End Try
    End Sub

#End Region

End Class

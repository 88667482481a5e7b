' Builds the start panel held in m_pnl at run time and handles its clicks. It adds link labels,
' icons and text for the recent expedientes, a legend of document-state icons, and help links, and
' it binds and decorates the recent-documents list view. The constructor fills the list view's
' image list first, so the icon positions that ColoreaDocumentosConIncidencias sets by number
' exist once InicializarDatosListView binds data. Click, hover and key handlers read control Tags
' or hidden list-view columns to open the expediente form, the new-expediente form, the documents
' queue, the quick-guide URL or a legend explanation. EliminarControlesWinLinkLabelWinPictureBox
' strips the generated link labels and pictures so the panel can be rebuilt.
Option Explicit On

Imports Gui
Imports Gui.Forms
Imports Generic
Imports Generic.Resources
Imports Generic.Log.Client

Public Class PanelInicioCode

    ''' <summary>
    ''' Panel passed to the constructor; every method reads its named children
    ''' (WinListViewDocumentos, ImageListDocumentos, LabelExplicacion, labelTexto, Labeliconos,
    ''' labelNota, imgFondo) and adds the generated controls to its Controls collection.
    ''' </summary>
    Private m_pnl As PanelInicio
    ''' <summary>
    ''' appSettings key read by LanzarGuiaRapida to find the quick-guide address to open.
    ''' </summary>
    Private Const KEY_URL_GUIARAPIDA As String = "UrlGuiaRapida"

    ''' <summary>
    ''' Positions of the bitmaps in ImageListDocumentos, in the order InicializaImagenesListView
    ''' adds them; ColoreaDocumentosConIncidencias writes the same positions as literal numbers, so
    ''' reordering the Adds changes which icon each state shows.
    ''' </summary>
    Private Const INDEX_imgIconoDocumentoNoEditable As Integer = 0
    Private Const INDEX_imgIconoDocumentoEditable As Integer = 1
    Private Const INDEX_imgIconoDocumentoRetenido As Integer = 2
    Private Const INDEX_imgIconoDocumentoRetenidoEnvioAbierto As Integer = 3
    Private Const INDEX_imgIconoDocumentoRetenidoEnvioCerrado As Integer = 4
    Private Const INDEX_imgIconoDocumentoVisado As Integer = 5
    Private Const INDEX_imgIconoDocumentoPreparadoParaRetirar As Integer = 6
    Private Const INDEX_imgIconoDocumentoRetirado As Integer = 7
    Private Const INDEX_imgIconoDocumentoCorregidoEnvioCerradoBmp As Integer = 8

    ''' <summary>
    ''' Column and sub-item positions in WinListViewDocumentos; Configura_Columnas and
    ''' ColoreaDocumentosConIncidencias and the open handlers index Columns and SubItems by these
    ''' values, so they must follow the order in which the bound "documentos" table appears in the
    ''' list view.
    ''' </summary>
    Private Enum Columnas
        Documento_Codigo = 0
        Antecedente = 1
        Expediente_Codigo_Estudio = 2
        Fecha_Entrada = 3
        Fecha_visado = 4
        Titulo_Documento = 5
        Titulo_Expediente = 6
        Ubicacion = 7
        Encargante = 8
        id_expediente = 9
        id_documento = 10
        Id_Objeto_Unico_WorkFlow = 11
        enviocompleto = 12 'para saber si esta retenido por envio completo 
        Incidencias = 13 'para que los colore en rojo sino han sido ddocumentadas
        EstadoTecnico = 14
        preparado = 15
        Ultima_Modificacion_Fecha = 16
    End Enum


    ''' <summary>
    ''' Stores the panel and loads the icon list before any data is bound, because list items only
    ''' get an ImageIndex into that list later.
    ''' </summary>
    Public Sub New(ByVal pnl As PanelInicio)
        Try
            m_pnl = pnl
            ' Must run before InicializarDatosListView, or the image indices 0 to 8 set on items
            ' point at missing images.
            InicializaImagenesListView()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Removes every WinLinkLabel and WinPictureBox from the panel, which covers the expediente
    ''' links, document icons, legend rows and help links added by the Cargar methods; WinLabel
    ''' controls and the designer labels are left in place.
    ''' </summary>
    Friend Sub EliminarControlesWinLinkLabelWinPictureBox()
        Dim i As Integer, cont As Integer
        ' Upper bound is taken before any removal, so on an empty panel it is -1 and the loop body
        ' never runs.
        cont = m_pnl.Controls.Count - 1
        Dim obj As IEnumerator = m_pnl.Controls.GetEnumerator
        ' Places the enumerator on the first control; afterwards it is advanced only when a
        ' control is kept, so obj.Current is meant to stay on the control at index i.
        obj.MoveNext()
        For i = 0 To cont
            ' Exits once i passes the current end, since removals shrink the collection while the
            ' fixed bound cont does not.
            If i > m_pnl.Controls.Count - 1 Then Exit For
            Dim c As System.Windows.Forms.Control
            c = CType(obj.Current, System.Windows.Forms.Control)
            If TypeOf (c) Is WinLinkLabel Or TypeOf (c) Is WinPictureBox Then
                ' Removing at i shifts later controls down by one; decrementing i makes Next
                ' return to the same index so the control that moved into it is checked too.
                m_pnl.Controls.Remove(m_pnl.Controls(i))
                i = i - 1
            Else
                obj.MoveNext()
            End If
        Next
    End Sub


    ''' <summary>
    ''' Click handler of the expediente code, title and document links built in CargarExpedientes;
    ''' each of those links carries the expediente's Id_Expediente in its Tag.
    ''' </summary>
    Private Sub MostrarExpediente(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            ' CInt on the Tag throws if it is not numeric, which goes to the logging catch below.
            Dim idExpediente As Integer = CInt(CType(sender, Gui.Forms.WinLinkLabel).Tag)
            Dim Form As TorneRa.RegistroDocumental.FormEstructuraDocumental
            Form = New TorneRa.RegistroDocumental.FormEstructuraDocumental(idExpediente)
            ' Hands the new form to the panel to display; the form is built with only the
            ' expediente id, so document links also open the whole expediente.
            m_pnl.OnFormShow(Form, True)


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Click handler of the "latest documents" link; opens the visado management queue through the
    ''' panel with no parameters.
    ''' </summary>
    Private Sub MostrarUltimosDocumentos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim Form As TorneRa.ColasTrabajo.FormGestionVisado
            Form = New TorneRa.ColasTrabajo.FormGestionVisado()
            m_pnl.OnFormShow(Form, True)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Click handler of the new-expediente link; opens FormExpediente only for a user who has
    ''' synchronised at least once and whose entity id qualifies, otherwise shows the
    ''' not-yet-synchronised message.
    ''' </summary>
    Private Sub NuevoExpediente(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' True when the last-synchronisation date string is not empty.
            Dim FechaUltimaSincro As Boolean = EvlaRex.EstadoDeUsuario.FechaUltimaSincro <> ""
            ' Positive ids always qualify; negative ids qualify only when the connected user is
            ' not an architect; zero never does. Example: id "-3" with a non-architect user gives
            ' True, id "0" gives False. A non-numeric id makes CDbl throw into the logging catch.
            Dim UsuarioConectadoEsUsuario As Boolean = (CDbl(EvlaRex.EstadoDeUsuario.IdEntidadUsuario) > 0 OrElse (CDbl(EvlaRex.EstadoDeUsuario.IdEntidadUsuario) < 0 And Not EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto))

            ' Both conditions must hold; either one failing falls through to the message.
            If FechaUltimaSincro And UsuarioConectadoEsUsuario Then
                Dim Form2 As New TorneRa.RegistroDocumental.FormExpediente

                m_pnl.OnFormShow(Form2, True)

            Else
                'si no tiene entidad usuario mostramos mensaje
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextAunNoSeHaSincronizadosinPreguntar"))

            End If

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' MouseHover handler of the legend rows from CargarLeyenda; picks the explanation text from
    ''' the row's Tag and shows LabelExplicacion, which OcultaExplicacion hides again on MouseLeave.
    ''' </summary>
    Private Sub MuestraExplicacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_pnl.SuspendLayout()
            ' Tag is read late-bound and lowercased, and each literal is lowercased too, so the
            ' match ignores case; the seven tags set in CargarLeyenda each have a branch.
            Dim cadTag As String = sender.tag.ToString.ToLower
            If cadTag = "EnvioAbierto".ToLower Then
                m_pnl.LabelExplicacion.Text = ResourcesPool.GetString("TextInfoEnvioAbierto")
            ElseIf cadTag = "EnvioCompleto".ToLower Then
                m_pnl.LabelExplicacion.Text = ResourcesPool.GetString("TextInfoEnvioCompleto")
            ElseIf cadTag = "DocumentoEnviado".ToLower Then
                m_pnl.LabelExplicacion.Text = ResourcesPool.GetString("TextInfoEnviado")
            ElseIf cadTag = "PendienteModificacionTecnica".ToLower Then
                m_pnl.LabelExplicacion.Text = ResourcesPool.GetString("TextInfoPendienteModificacionTecnica")
            ElseIf cadTag = "PendienteModificacionTecnicaEnvioCompleto".ToLower Then
                m_pnl.LabelExplicacion.Text = ResourcesPool.GetString("TextInfoPendienteModificacionTecnicaEnvioCompleto")
            ElseIf cadTag = "AprobadoTecnico".ToLower Then
                m_pnl.LabelExplicacion.Text = ResourcesPool.GetString("TextInfoAprobadoTecnico")
            ElseIf cadTag = "Retirado".ToLower Then
                m_pnl.LabelExplicacion.Text = ResourcesPool.GetString("TextInfoRetirado")
            End If
            ' The label is made visible even when no branch matched, in which case it keeps
            ' whatever text it had.
            m_pnl.LabelExplicacion.Visible = True
            m_pnl.ResumeLayout()
        Catch ex As Generic.Log.LogSavedException
            ' Already-logged exceptions are passed on unchanged; anything else is logged once and
            ' wrapped, as in the other handlers.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' MouseLeave counterpart of MuestraExplicacion; hides the explanation and clears its text so
    ''' the next hover starts empty.
    ''' </summary>
    Private Sub OcultaExplicacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_pnl.LabelExplicacion.Visible = False
            m_pnl.LabelExplicacion.Text = ""
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Click handler of the quick-guide link added by CargarLinkLabelManual; opens the configured
    ''' URL through the generic file launcher.
    ''' </summary>
    Private Sub LanzarGuiaRapida(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Try

                ' Reads the address from the application's appSettings under KEY_URL_GUIARAPIDA; a
                ' missing key gives Nothing, which is passed on to StartFile as it is.
                Dim url As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_URL_GUIARAPIDA)

                Generic.ServiceComponents.IOUtils.StartFile(url)

            Catch ex As Exception
                ' Any failure reading the setting or starting the URL ends here with a user
                ' message and is not logged, so the outer catch only sees errors raised by this
                ' message call.
                Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorAbriendoUrl"))
            End Try


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Fills the panel with the recent expedientes: a new-expediente link, a latest-documents link,
    ''' then for each expediente its code and title links, first address, first encargante and one
    ''' icon plus link per document, stacked downward from a running vertical position.
    ''' </summary>
    Friend Sub CargarExpedientes()
        Dim DataSetExpediente As DataSet
        Dim dtDirecciones, dtEncargantes, dtDocumentos As DataTable
        Dim i As Integer, j As Integer, docsRecientesTotal As Integer, totalDocumentos As Integer
        Dim NumExp As Integer
        Dim NumExpRecientes As Integer
        Dim oExpediente As ComponentesDeServidor.RegistroDocumental.Expediente
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim lnkLabel As WinLinkLabel
        Dim wLabel As WinLabel
        Dim strLinkLabel As String
        Dim wPicture As WinPictureBox
        Try
            Try
                ' The new-expediente link is only built for a positive entity id.
                If CDbl(EvlaRex.EstadoDeUsuario.IdEntidadUsuario) > 0 Then
                    lnkLabel = New WinLinkLabel
                    lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                    lnkLabel = New WinLinkLabel
                    lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                    strLinkLabel = ResourcesPool.GetString("TextNuevoExpediente") & "..."
                    lnkLabel.ResourceKeyForText = "TextVacio"
                    lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                    lnkLabel.Text = strLinkLabel
                    lnkLabel.Left = 36
                    lnkLabel.Top = 25
                    lnkLabel.Width = 250
                    lnkLabel.Height = 26
                End If

                ' When the id is not positive lnkLabel is still Nothing here, this access throws
                ' and the empty Catch skips adding the link; a CDbl failure on the id is skipped
                ' the same way, and the rest of the method still runs.
                lnkLabel.Cursor = System.Windows.Forms.Cursors.Hand
                AddHandler lnkLabel.Click, AddressOf NuevoExpediente
                m_pnl.Controls.Add(lnkLabel)


            Catch ex As Exception
            End Try

            ' Latest-documents link, added for every user, below the new-expediente link at top
            ' 50.
            lnkLabel = New WinLinkLabel
            lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
            strLinkLabel = ResourcesPool.GetString("TextIraUltimosDocumentos")
            lnkLabel.ResourceKeyForText = "TextVacio"

            lnkLabel.TextAlign = ContentAlignment.MiddleLeft
            lnkLabel.Text = strLinkLabel
            lnkLabel.Left = 24
            lnkLabel.Top = 50
            lnkLabel.Width = 250
            lnkLabel.Height = 26
            lnkLabel.Cursor = System.Windows.Forms.Cursors.Hand
            AddHandler lnkLabel.Click, AddressOf MostrarUltimosDocumentos
            m_pnl.Controls.Add(lnkLabel)


            ' Moves the designer's labelTexto into place under the two fixed links before the
            ' expediente rows are added.
            m_pnl.labelTexto.Left = 24
            m_pnl.labelTexto.Top = 60
            m_pnl.labelTexto.Visible = True
            m_pnl.Refresh()
            m_pnl.Refresh()
            ' Layout is suspended while the many row controls are added and resumed after the
            ' loop.
            m_pnl.SuspendLayout()



            ' Maximum number of expedientes to show, read from a server-side attribute; CInt
            ' throws on a non-numeric value, which reaches the logging catch.
            NumExpRecientes = CInt(ComponentesDeServidor.Utilidades.DameValorDeAtributo("NumeroExpedientesRecientes"))

            oExpediente = New ComponentesDeServidor.RegistroDocumental.Expediente
            oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento
            ' The same limit is passed to the server call and also enforced below, so extra rows
            ' returned are never drawn.
            DataSetExpediente = oExpediente.DameExpedientesRecientes(NumExpRecientes)
            NumExp = DataSetExpediente.Tables(0).Rows.Count
            If NumExp > 0 Then
                ' docsRecientesTotal is the smaller of the rows returned and the limit; with 12
                ' rows and a limit of 10 it is 10.
                If NumExp > NumExpRecientes Then
                    docsRecientesTotal = NumExpRecientes
                Else
                    docsRecientesTotal = NumExp
                End If
                Dim j0 As Integer = 115
                For i = 0 To docsRecientesTotal - 1

                    ' A row index below Rows.Count always returns a row, so this test passes for
                    ' every index the loop visits.
                    If Not DataSetExpediente.Tables(0).Rows(i) Is Nothing Then

                        lnkLabel = New WinLinkLabel
                        lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                        ' Link text is the study code followed by the code in brackets; the Tag
                        ' below keeps the id that MostrarExpediente opens.
                        strLinkLabel = CStr(DataSetExpediente.Tables(0).Rows(i).Item("Expediente_Codigo_Estudio") & " [" & DataSetExpediente.Tables(0).Rows(i)("Expediente_Codigo") & "]")
                        ' Texts longer than 20 characters keep their first 20 plus " ...", so a
                        ' 26-character text becomes 24 characters; shorter texts pass unchanged.
                        ' The title, address, encargante and document texts use the same rule with
                        ' 75 or 60.
                        If strLinkLabel.Length > 20 Then
                            strLinkLabel = strLinkLabel.Substring(0, 20) & " ..."
                        Else
                            strLinkLabel = strLinkLabel
                        End If
                        lnkLabel.ResourceKeyForText = "TextVacio"


                        lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                        lnkLabel.Text = strLinkLabel
                        ' Both the code link and the title link carry the same Id_Expediente so
                        ' either opens the expediente.
                        lnkLabel.Tag = DataSetExpediente.Tables(0).Rows(i).Item("Id_Expediente")
                        lnkLabel.Left = 24
                        lnkLabel.Top = j0
                        lnkLabel.Width = 150
                        lnkLabel.Height = 30
                        lnkLabel.Cursor = System.Windows.Forms.Cursors.Hand
                        AddHandler lnkLabel.Click, AddressOf MostrarExpediente
                        m_pnl.Controls.Add(lnkLabel)

                        lnkLabel = New WinLinkLabel
                        lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                        ' The title link shares the row of the code link (same top) and sits to
                        ' its right at left 179.
                        strLinkLabel = CStr(DataSetExpediente.Tables(0).Rows(i).Item("Titulo"))
                        If strLinkLabel.Length > 75 Then
                            strLinkLabel = strLinkLabel.Substring(0, 75) & " ..."
                        Else
                            strLinkLabel = strLinkLabel

                        End If
                        lnkLabel.ResourceKeyForText = "TextVacio"


                        lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                        lnkLabel.Text = strLinkLabel
                        lnkLabel.Tag = DataSetExpediente.Tables(0).Rows(i).Item("Id_Expediente")
                        lnkLabel.Left = 179
                        lnkLabel.Top = j0
                        lnkLabel.Width = 800

                        lnkLabel.Height = 30
                        ' Only the title link advances the cursor, because code and title occupy
                        ' one 30-pixel row.
                        j0 += 30
                        AddHandler lnkLabel.Click, AddressOf MostrarExpediente
                        m_pnl.Controls.Add(lnkLabel)

                        dtDirecciones = New DataTable
                        ' The server call takes DataSetExpediente and the UI language; the
                        ' addresses are then read back from its "Direcciones" table.
                        oExpediente.GetDireccionesExpediente(CInt(DataSetExpediente.Tables(0).Rows(i).Item("Id_Expediente")), DataSetExpediente, ResourcesPool.ActualLanguage)

                        ' A copy is taken so the rows used here do not depend on later calls that
                        ' fill the same DataSet.
                        dtDirecciones = DataSetExpediente.Tables("Direcciones").Copy

                        If dtDirecciones.Rows.Count > 0 Then

                            wLabel = New WinLabel

                            ' Only the first address is shown; when its street is blank after
                            ' trimming the line shows the municipality alone.
                            If dtDirecciones.Rows(0)("Calle").trim <> "" Then
                                strLinkLabel = CStr("En " & dtDirecciones.Rows(0)("Calle") & " " & dtDirecciones.Rows(0)("Municipio"))
                            Else
                                strLinkLabel = CStr("En " & dtDirecciones.Rows(0)("Municipio"))
                            End If

                            ' The address line is a plain WinLabel, not a link, indented to 189
                            ' under the title.
                            If strLinkLabel.Length > 60 Then
                                strLinkLabel = strLinkLabel.Substring(0, 60) & " ..."
                            Else
                                strLinkLabel = strLinkLabel
                            End If

                            wLabel.ResourceKeyForText = "TextVacio"
                            wLabel.Text = strLinkLabel
                            wLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))

                            wLabel.Left = 189
                            wLabel.Top = j0
                            wLabel.Width = 550
                            wLabel.Height = 25
                            j0 += 25
                            m_pnl.Controls.Add(wLabel)


                        End If

                        dtEncargantes = New DataTable
                        ' Only the first encargante of the expediente is shown, as "Para" plus its
                        ' name, on its own 25-pixel line.
                        dtEncargantes = CType(oExpediente.GetExpedienteEncargantes(CInt(DataSetExpediente.Tables(0).Rows(i).Item("Id_Expediente"))).Tables(0), DataTable)
                        If dtEncargantes.Rows.Count > 0 Then

                            wLabel = New WinLabel

                            strLinkLabel = CStr("Para " & dtEncargantes.Rows(0)("Nombre"))
                            If strLinkLabel.Length > 60 Then
                                strLinkLabel = strLinkLabel.Substring(0, 60) & " ..."
                            Else
                                strLinkLabel = strLinkLabel
                            End If
                            wLabel.ResourceKeyForText = "TextVacio"
                            wLabel.Text = strLinkLabel
                            wLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                            wLabel.Left = 189
                            wLabel.Top = j0
                            wLabel.Width = 550
                            wLabel.Height = 25
                            j0 += 25
                            m_pnl.Controls.Add(wLabel)
                        End If
                        dtDocumentos = New DataTable
                        ' Each expediente costs three extra server calls here (addresses,
                        ' encargantes, documents), so the drawing time grows with the limit read
                        ' above.
                        dtDocumentos = oExpediente.GetDocumentosDeExpediente(CInt(DataSetExpediente.Tables(0).Rows(i).Item("Id_Expediente")))

                        'listar documentos asociados  al expediente 
                        For j = 0 To dtDocumentos.Rows.Count - 1
                            lnkLabel = New WinLinkLabel
                            wPicture = New WinPictureBox

                            strLinkLabel = CStr(dtDocumentos.Rows(j).Item("Titulo"))
                            If strLinkLabel.Length > 60 Then
                                strLinkLabel = strLinkLabel.Substring(0, 60) & " ..."
                            Else
                                strLinkLabel = strLinkLabel
                            End If
                            lnkLabel.ResourceKeyForText = "TextVacio"
                            lnkLabel.Text = strLinkLabel
                            ' Document links carry the expediente id, not a document id, so a
                            ' click opens the expediente through MostrarExpediente.
                            lnkLabel.Tag = DataSetExpediente.Tables(0).Rows(i).Item("Id_Expediente")
                            lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                            lnkLabel.Left = 219
                            lnkLabel.Top = j0
                            lnkLabel.Width = 550
                            lnkLabel.Height = 25
                            j0 += 25


                            wPicture.ResourceKeyForTooltip = "TexVacio"


                            wPicture.Font = New System.Drawing.Font("Tahoma", 10.0!)

                            ' The icon sits at x 196 just left of the document link and takes the
                            ' link's top, which was read before j0 was advanced.
                            wPicture.Location = New System.Drawing.Point(196, lnkLabel.Top)
                            wPicture.Name = "picture"
                            wPicture.Size = New System.Drawing.Size(24, 24)
                            wPicture.TabStop = False

                            ' Icon choice: a visado date shows visado or, when preparado is set,
                            ' prepared-for-withdrawal; otherwise retained or
                            ' pending-technical-approval documents get the retained or corrected
                            ' icons; everything else is editable or not depending on
                            ' enviocompleto.
                            If Not dtDocumentos.Rows(j).Item("fecha_visado") Is System.DBNull.Value Then
                                'tiene fecha visado
                                If Not dtDocumentos.Rows(j).Item("preparado") Then
                                    wPicture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoVisado")
                                Else
                                    wPicture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoPreparadoParaRetirarBmp")
                                End If

                            ElseIf dtDocumentos.Rows(j).Item("pendienteaprobadotecnico") Or dtDocumentos.Rows(j).Item("retenido") Then
                                ' A retained document shows the open-delivery icon unless
                                ' enviocompleto equals 1, in which case it shows the
                                ' closed-delivery icon.
                                If CType(dtDocumentos.Rows(j).Item("retenido"), Boolean) Then
                                    If Not dtDocumentos.Rows(j).Item("enviocompleto") = 1 Then
                                        'retenido y envio abierto
                                        wPicture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioAbiertoBmp")
                                    Else
                                        'pendiente   modificaciones documento
                                        'retenido y envio cerrado
                                        wPicture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioCerradoBmp")
                                    End If
                                Else
                                    ' Reached when the document is not retained, so
                                    ' pendienteaprobadotecnico was what made the ElseIf true.
                                    If CType(dtDocumentos.Rows(j).Item("pendienteaprobadotecnico"), Boolean) Then
                                        wPicture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoEnvioCerradoBmp")
                                    Else
                                        If Not dtDocumentos.Rows(j).Item("enviocompleto") = 1 Then
                                            wPicture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoEditable")
                                        Else
                                            wPicture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoNoEditable")
                                        End If
                                    End If
                                End If
                            Else
                                ' With neither flag set, enviocompleto other than 1 means
                                ' editable; with 1, a positive workflow object id shows the
                                ' corrected icon and any other value the not-editable icon.
                                If Not dtDocumentos.Rows(j).Item("enviocompleto") = 1 Then
                                    wPicture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoEditable")
                                Else
                                    'si es modificacion no visada pero es editable por tecnico
                                    If dtDocumentos.Rows(j).Item("id_objeto_unico_workflow") > 0 Then
                                        wPicture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoEnvioCerradoBmp")

                                    Else
                                        wPicture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoNoEditable")

                                    End If
                                End If
                            End If

                            ' The document link gets the same handler as the expediente links, so
                            ' the Tag set above decides what opens.
                            AddHandler lnkLabel.Click, AddressOf MostrarExpediente

                            ' Picture and link are added as a pair;
                            ' EliminarControlesWinLinkLabelWinPictureBox removes both kinds.
                            m_pnl.Controls.Add(wPicture)
                            m_pnl.Controls.Add(lnkLabel)

                        Next j
                        ' Running count of documents drawn across all expedientes.
                        totalDocumentos = totalDocumentos + dtDocumentos.Rows.Count
                    End If


                    ' Repaints after each expediente so rows appear progressively while the
                    ' remaining server calls run.
                    m_pnl.Refresh()


                Next i


                ' The background image is hidden in both branches; with no rows it is also sent
                ' behind the other controls.
                m_pnl.imgFondo.Visible = False ' no se muestrar esta im

            Else
                m_pnl.imgFondo.Visible = False
                m_pnl.imgFondo.SendToBack()
            End If
            ' Balances the SuspendLayout taken before the loop on the normal path.
            m_pnl.ResumeLayout()


            'aquí tenemos que hacer que aparezcan por encima de la inagen
            m_pnl.Refresh()


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Releases the references and disposes the DataSet whether or not the loading failed.
            If Not oExpediente Is Nothing Then oExpediente = Nothing
            If Not oDocumento Is Nothing Then oDocumento = Nothing
            If Not DataSetExpediente Is Nothing Then DataSetExpediente.Dispose() : DataSetExpediente = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Adds the new-expediente icon and link at the top left; unlike CargarExpedientes it does this
    ''' for every user, with the access check left to NuevoExpediente when clicked.
    ''' </summary>
    Friend Sub CargarLinkLabels()

        Dim picture As WinPictureBox
        Dim wLabel As WinLabel
        'Accedemos y escribimos los textos de ayuda 
        Dim lnkLabel As WinLinkLabel
        Dim strLinkLabel As String

        Try
            Try

                '--texto, nuevo expediente
                picture = New WinPictureBox
                picture.ResourceKeyForTooltip = "TexVacio"
                picture.ResourceKeyForImage = "TexVacio"

                picture.Font = New System.Drawing.Font("Tahoma", 10.0!)

                ' Icon at (14,25) and link starting at x 35 put the 22-pixel icon just left of the
                ' link text.
                picture.Location = New System.Drawing.Point(14, 25)
                picture.Name = "picture"
                picture.Size = New System.Drawing.Size(22, 22)
                picture.TabStop = False
                picture.Image = Resources.ResourcesPool.GetBitmap("imgIconoExpedienteNuevo")
                picture.Visible = True
                picture.TabStop = False

                lnkLabel = New WinLinkLabel

                lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                strLinkLabel = ResourcesPool.GetString("TextNuevoExpediente") & "..."
                lnkLabel.ResourceKeyForText = "TextVacio"
                lnkLabel.LinkBehavior = System.Windows.Forms.LinkBehavior.SystemDefault
                lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                lnkLabel.Text = strLinkLabel
                lnkLabel.Left = 35
                lnkLabel.Top = 20
                lnkLabel.Width = 250
                lnkLabel.Height = 26
                ' Keeping the disabled colour equal to the normal fore colour makes the link look
                ' the same if it is disabled.
                lnkLabel.DisabledLinkColor = lnkLabel.ForeColor
                lnkLabel.TabIndex = 0
                lnkLabel.Cursor = System.Windows.Forms.Cursors.Hand

                m_pnl.Controls.Add(picture)
                AddHandler lnkLabel.Click, AddressOf NuevoExpediente
                m_pnl.Controls.Add(lnkLabel)


            Catch ex As Exception
            End Try
            ' Returns with the panel's layout suspended, as CargarLinkLabelManual and
            ' CargarLeyenda also do; any failure in the method is silently dropped by the empty
            ' catches.
            m_pnl.Refresh()
            m_pnl.SuspendLayout()

        Catch ex As Exception
        End Try
    End Sub

    'vamos a poner el link labela manual sabiendo la posición del winlistview 
    Friend Sub CargarLinkLabelManual()

        ' Adds the quick-guide icon and link directly below WinListViewDocumentos, so it must run
        ' after the list view has its final position and height.
        Dim picture As WinPictureBox
        Dim wLabel As WinLabel
        'Accedemos y escribimos los textos de ayuda 
        Dim lnkLabel As WinLinkLabel

        Try

            '--texto, guia rapida
            picture = New WinPictureBox
            picture.ResourceKeyForTooltip = "TexVacio"
            picture.ResourceKeyForImage = "TexVacio"

            picture.Font = New System.Drawing.Font("Tahoma", 10.0!)

            picture.Location = New System.Drawing.Point(18, 24)
            picture.Name = "picture"
            picture.Size = New System.Drawing.Size(24, 24)
            picture.TabStop = False
            ' The Location set above fixes only the x of 18; the top is recalculated from the list
            ' view. Example: list view top 80 and height 200 place the icon at 295 and the link at
            ' 290.
            picture.Top = m_pnl.WinListViewDocumentos.Top + m_pnl.WinListViewDocumentos.Height + 15
            picture.Image = Resources.ResourcesPool.GetBitmap("imgIconoFichero")
            picture.Visible = True


            lnkLabel = New WinLinkLabel

            lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))

            lnkLabel.ResourceKeyForText = "TextVacio"

            lnkLabel.LinkBehavior = System.Windows.Forms.LinkBehavior.SystemDefault
            lnkLabel.TextAlign = ContentAlignment.MiddleLeft
            lnkLabel.Text = ResourcesPool.GetString("TextGuiaRapida") & "..."
            lnkLabel.Left = 40
            lnkLabel.Top = m_pnl.WinListViewDocumentos.Top + m_pnl.WinListViewDocumentos.Height + 10
            lnkLabel.DisabledLinkColor = lnkLabel.ForeColor
            lnkLabel.Width = 250
            lnkLabel.Height = 26
            lnkLabel.Cursor = System.Windows.Forms.Cursors.Hand


            m_pnl.Controls.Add(picture)
            AddHandler lnkLabel.Click, AddressOf LanzarGuiaRapida
            m_pnl.Controls.Add(lnkLabel)
            ' Tab order puts this link after the list view (TabIndex 1) and the new-expediente
            ' link (TabIndex 0).
            lnkLabel.TabIndex = 2

            m_pnl.Refresh()
            m_pnl.SuspendLayout()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws the legend: a caption, then seven rows each with a state icon and a text link whose
    ''' Tag feeds MuestraExplicacion on hover, then places LabelExplicacion and labelNota below.
    ''' </summary>
    Friend Sub CargarLeyenda()
        Dim picture As WinPictureBox
        Dim wLabelExplicacion As WinLabel
        Dim posX, posY As Integer
        Dim texto As String
        Dim lnkLabel As WinLinkLabel
        Try
            ' Rows start 25 below the caption's y of 350, so their icons sit at 375, 400, 425,
            ' 450, 475, 500 and 525, with each text 5 pixels higher.
            posY = 350
            posX = 20
            Try

                texto = ResourcesPool.GetString("TextIconosDeDocumento") & ":"
                m_pnl.Labeliconos.Text = texto
                m_pnl.Labeliconos.Left = posX
                m_pnl.Labeliconos.Top = posY - 5
                m_pnl.Labeliconos.Width = 720
                m_pnl.Labeliconos.Height = 26
                m_pnl.Labeliconos.Visible = True
                m_pnl.Labeliconos.ForeColor = ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)

            Catch ex As Exception
            End Try


            ' Each row is built in its own Try, so a failing row is skipped and the following rows
            ' still appear at their fixed positions.
            posY = posY + 25
            Try

                picture = New WinPictureBox
                picture.ResourceKeyForImage = "TexVacio"
                picture.ResourceKeyForTooltip = "TexVacio"
                picture.Font = New System.Drawing.Font("Tahoma", 10.0!)

                picture.Location = New System.Drawing.Point(posX, posY)
                picture.Name = "picture"
                picture.Size = New System.Drawing.Size(24, 24)
                picture.TabStop = False
                picture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoEditable")
                picture.Visible = True

                lnkLabel = New WinLinkLabel
                lnkLabel.ResourceKeyForText = "TextVacio"

                lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                texto = ResourcesPool.GetString("TextEnvioAbierto")

                lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                lnkLabel.Text = texto
                lnkLabel.Left = posX + 30
                lnkLabel.Top = posY - 5
                lnkLabel.Width = 450
                lnkLabel.Height = 26
                ' The Tag is the key MuestraExplicacion lowercases and matches to choose the
                ' explanation text; it must stay in step with the literals there.
                lnkLabel.Tag = "EnvioAbierto"

                lnkLabel.DisabledLinkColor = lnkLabel.ForeColor
                lnkLabel.Cursor = System.Windows.Forms.Cursors.Default
                m_pnl.Controls.Add(picture)
                ' Hover shows and leave hides the explanation; these links get no Click handler.
                AddHandler lnkLabel.MouseHover, AddressOf MuestraExplicacion
                AddHandler lnkLabel.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(lnkLabel)


            Catch ex As Exception
            End Try



            posY = posY + 25
            Try

                picture = New WinPictureBox
                picture.ResourceKeyForTooltip = "TexVacio"
                picture.ResourceKeyForImage = "TexVacio"
                picture.Font = New System.Drawing.Font("Tahoma", 10.0!)

                picture.Location = New System.Drawing.Point(posX, posY)
                picture.Name = "picture"
                picture.Size = New System.Drawing.Size(24, 24)
                picture.TabStop = False
                ' The icons reuse the list view's bitmaps: editable, not editable, corrected,
                ' retained with open or closed delivery, visado and withdrawn; retained-only and
                ' prepared-for-withdrawal have no legend row.
                picture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoNoEditable")
                picture.Visible = True


                lnkLabel = New WinLinkLabel
                lnkLabel.ResourceKeyForText = "TextVacio"

                lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                texto = ResourcesPool.GetString("TextEnvioCompletoSincronizar")

                lnkLabel.Font = New System.Drawing.Font("Tahoma", 9)
                lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                lnkLabel.Text = texto
                lnkLabel.Tag = "EnvioCompleto"
                lnkLabel.Left = posX + 30
                lnkLabel.Top = posY - 5
                lnkLabel.Width = 620
                lnkLabel.Height = 26
                lnkLabel.DisabledLinkColor = lnkLabel.ForeColor
                m_pnl.Controls.Add(picture)
                AddHandler lnkLabel.MouseHover, AddressOf MuestraExplicacion
                AddHandler lnkLabel.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(lnkLabel)


            Catch ex As Exception
            End Try

            posY = posY + 25
            Try

                picture = New WinPictureBox
                picture.ResourceKeyForTooltip = "TexVacio"
                picture.ResourceKeyForImage = "TexVacio"
                picture.Font = New System.Drawing.Font("Tahoma", 10.0!)

                picture.Location = New System.Drawing.Point(posX, posY)
                picture.Name = "picture"
                picture.Size = New System.Drawing.Size(24, 24)
                picture.TabStop = False
                picture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoEnvioCerradoBmp")
                picture.Visible = True


                lnkLabel = New WinLinkLabel
                lnkLabel.ResourceKeyForText = "TextVacio"

                lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                ' Overwritten below by the fore colour, so the later assignment is what applies.
                lnkLabel.DisabledLinkColor = lnkLabel.BackColor

                texto = ResourcesPool.GetString("TextPendienteAprobadoTecnico") & ". " & ResourcesPool.GetString("TextEnTramiteTortafen")

                lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                lnkLabel.Tag = "DocumentoEnviado"
                lnkLabel.Text = texto
                lnkLabel.Left = posX + 30
                lnkLabel.Top = posY - 5
                lnkLabel.Width = 620
                lnkLabel.Height = 26
                lnkLabel.Cursor = System.Windows.Forms.Cursors.Default

                lnkLabel.DisabledLinkColor = lnkLabel.ForeColor


                m_pnl.Controls.Add(picture)
                AddHandler lnkLabel.MouseHover, AddressOf MuestraExplicacion
                AddHandler lnkLabel.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(lnkLabel)

            Catch ex As Exception
            End Try

            posY = posY + 25
            Try

                picture = New WinPictureBox
                picture.ResourceKeyForTooltip = "TexVacio"
                picture.ResourceKeyForImage = "TexVacio"
                picture.Font = New System.Drawing.Font("Tahoma", 10.0!)

                picture.Location = New System.Drawing.Point(posX, posY)
                picture.Name = "picture"
                picture.Size = New System.Drawing.Size(24, 24)
                picture.TabStop = False
                picture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioAbiertoBmp")
                picture.Visible = True


                lnkLabel = New WinLinkLabel
                lnkLabel.ResourceKeyForText = "TextVacio"
                lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                texto = ResourcesPool.GetString("TextPendienteModificacionesTecnicas") & ". " & ResourcesPool.GetString("TextEnvioAbierto")
                lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                lnkLabel.Text = texto
                lnkLabel.Tag = "PendienteModificacionTecnica"

                lnkLabel.Left = posX + 30
                lnkLabel.Top = posY - 5
                lnkLabel.Width = 620
                lnkLabel.Height = 26
                lnkLabel.Cursor = System.Windows.Forms.Cursors.Default

                lnkLabel.DisabledLinkColor = lnkLabel.ForeColor
                m_pnl.Controls.Add(picture)
                AddHandler lnkLabel.MouseHover, AddressOf MuestraExplicacion
                AddHandler lnkLabel.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(lnkLabel)

            Catch ex As Exception
            End Try


            posY = posY + 25
            Try

                picture = New WinPictureBox
                picture.ResourceKeyForTooltip = "TexVacio"
                picture.ResourceKeyForImage = "TexVacio"
                picture.Font = New System.Drawing.Font("Tahoma", 10.0!)

                picture.Location = New System.Drawing.Point(posX, posY)
                picture.Name = "picture"
                picture.Size = New System.Drawing.Size(24, 24)
                picture.TabStop = False
                picture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioCerradoBmp")

                picture.Visible = True

                lnkLabel = New WinLinkLabel
                lnkLabel.ResourceKeyForText = "TextVacio"
                lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                texto = ResourcesPool.GetString("TextPendienteModificacionesTecnicas") & ". " & ResourcesPool.GetString("TextEnvioCompletoSincronizar")

                lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                lnkLabel.Text = texto
                lnkLabel.Tag = "PendienteModificacionTecnicaEnvioCompleto"
                lnkLabel.Left = posX + 30
                lnkLabel.Top = posY - 5
                lnkLabel.Width = 780
                ' Wider than the other rows to fit the combined pending-modifications and
                ' complete-delivery text.
                lnkLabel.Height = 26
                lnkLabel.Cursor = System.Windows.Forms.Cursors.Default
                lnkLabel.DisabledLinkColor = lnkLabel.ForeColor
                m_pnl.Controls.Add(picture)
                AddHandler lnkLabel.MouseHover, AddressOf MuestraExplicacion
                AddHandler lnkLabel.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(lnkLabel)


            Catch ex As Exception
            End Try


            posY = posY + 25
            Try

                picture = New WinPictureBox

                picture.ResourceKeyForTooltip = "TexVacio"
                picture.ResourceKeyForImage = "TexVacio"

                picture.Font = New System.Drawing.Font("Tahoma", 10.0!)

                picture.Location = New System.Drawing.Point(posX, posY)
                picture.Name = "picture"
                picture.Size = New System.Drawing.Size(24, 24)
                picture.TabStop = False
                picture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoVisadoBmp")

                picture.Visible = True

                lnkLabel = New WinLinkLabel
                lnkLabel.ResourceKeyForText = "TextVacio"
                lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                texto = ResourcesPool.GetString("TextAprobadoTecnico") & ". " & ResourcesPool.GetString("TextPendientePrepararParaRetirar")

                lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                lnkLabel.Tag = "AprobadoTecnico"
                lnkLabel.Text = texto
                lnkLabel.Left = posX + 30
                lnkLabel.Top = posY - 5
                lnkLabel.Width = 620
                lnkLabel.Height = 26
                lnkLabel.Cursor = System.Windows.Forms.Cursors.Default
                lnkLabel.DisabledLinkColor = lnkLabel.ForeColor
                m_pnl.Controls.Add(picture)
                AddHandler lnkLabel.MouseHover, AddressOf MuestraExplicacion
                AddHandler lnkLabel.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(lnkLabel)
            Catch ex As Exception
            End Try
            posY = posY + 25
            Try

                picture = New WinPictureBox
                picture.ResourceKeyForTooltip = "TexVacio"
                picture.ResourceKeyForImage = "TexVacio"
                picture.Font = New System.Drawing.Font("Tahoma", 10.0!)

                picture.Location = New System.Drawing.Point(posX, posY)
                picture.Name = "picture"
                picture.Size = New System.Drawing.Size(24, 24)
                picture.TabStop = False
                picture.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetiradoBmp")
                picture.Visible = True

                lnkLabel = New WinLinkLabel
                lnkLabel.ResourceKeyForText = "TextVacio"
                lnkLabel.BackColor = Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(254, Byte))
                texto = ResourcesPool.GetString("TextRetirado")

                lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                lnkLabel.Text = texto
                lnkLabel.Left = posX + 30
                lnkLabel.Top = posY - 5
                lnkLabel.Width = 220
                lnkLabel.Tag = "Retirado"

                lnkLabel.Height = 26
                lnkLabel.Cursor = System.Windows.Forms.Cursors.Default
                lnkLabel.DisabledLinkColor = lnkLabel.ForeColor
                m_pnl.Controls.Add(picture)
                AddHandler lnkLabel.MouseHover, AddressOf MuestraExplicacion
                AddHandler lnkLabel.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(lnkLabel)


            Catch ex As Exception
            End Try

            ' The explanation label starts hidden and sits at 550, just below the last row whose
            ' 24-pixel icon ends at 549.
            m_pnl.LabelExplicacion.Visible = False
            m_pnl.LabelExplicacion.Left = 10
            m_pnl.LabelExplicacion.Top = 550
            m_pnl.labelNota.Left = 20
            m_pnl.labelNota.Top = 605

            m_pnl.LabelExplicacion.ForeColor = ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorLabel)
            m_pnl.LabelExplicacion.BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Info)
            m_pnl.labelNota.ForeColor = ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorLabel)
            m_pnl.labelNota.Visible = True

            m_pnl.Refresh()
            ' Returns with layout suspended after a repaint, like the other loaders.
            m_pnl.SuspendLayout()

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Prepares the recent-documents list view: attaches the icon list, optionally rebinds fresh
    ''' data, then sizes the columns and sets date formats, colours and icons. With bRecargarDatos
    ''' False only the decoration steps run over the items already present.
    ''' </summary>
    Friend Sub InicializarDatosListView(ByVal bRecargarDatos As Boolean)

        Dim i As Integer, NumExpRecientes As Integer
        Dim lstImagenes As System.Collections.ArrayList
        Dim cDoc As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Dim estadosDeseados() As ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow
        Try


            Try
                ' Attaches the image list that the constructor filled, so ImageIndex values 0 to 8
                ' resolve to icons.
                m_pnl.WinListViewDocumentos.SmallImageList = m_pnl.ImageListDocumentos
                ' BeginUpdate stops repainting while rows are bound and decorated; both the normal
                ' path and the inner catch call EndUpdate.
                m_pnl.WinListViewDocumentos.BeginUpdate()
                cDoc = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                'QUEREMOS DAR ORDEN NO DIRECTAMENTE INTRODUCIENDO LOS ESTADOS, SINO INTRODUCIENDO EL NOMBRE DEL TEXTO QUE COMO CLAVE QUEREMOS.EVITAMOS ERRORES COMO LOS SONADOS.
                lstImagenes = New System.Collections.ArrayList

                lstImagenes.Add(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Incoado) ' id 6
                lstImagenes.Add(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PendienteModificacionesTecnicas) ' id 9

                ' The list always has two entries, so the array is always built with two states.
                If lstImagenes.Count > 0 Then
                    ReDim estadosDeseados(lstImagenes.Count - 1)
                    For i = 0 To lstImagenes.Count - 1
                        ' Each document state is converted to Short and stored in the
                        ' workflow-state array the server call expects.
                        estadosDeseados(i) = CShort(lstImagenes(i)) 'tenemos que ponerlo a mano
                    Next
                End If
                NumExpRecientes = CInt(ComponentesDeServidor.Utilidades.DameValorDeAtributo("NumeroExpedientesRecientes"))
                'se añade estadosDeseados para arreglar los colores del listview
                If bRecargarDatos Then m_pnl.WinListViewDocumentos.Bind(cDoc.DameDocumentosRecientesParaInicioTorneRa(NumExpRecientes, EvlaRex.EstadoDeUsuario.CodigoDelegacion, estadosDeseados).Tables.Item("documentos"))
                ' Columns are sized before decoration; both steps index by Columnas, so they
                ' assume the bound table's column order.
                Configura_Columnas()
                ColoreaDocumentosConIncidencias()
                m_pnl.WinListViewDocumentos.TabIndex = 1
                m_pnl.WinListViewDocumentos.Visible = True
                m_pnl.WinListViewDocumentos.EndUpdate()

            Catch ex As Exception
                ' Errors here are logged but not rethrown, and EndUpdate is still called so the
                ' list view resumes painting.
                LogClient.SaveErrorInRemoteLogFile(ex)
                m_pnl.WinListViewDocumentos.EndUpdate()
            End Try
        Catch ex As Exception
        Finally
            ' Drops the server component reference on every exit.
            If Not cDoc Is Nothing Then cDoc = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Sets visible widths for the displayed columns and zero for the id and state columns; hidden
    ''' columns stay readable through SubItems for the colouring and open handlers.
    ''' </summary>
    Private Sub Configura_Columnas()
        Try
            With m_pnl.WinListViewDocumentos
                .Columns.Item(Columnas.Fecha_Entrada).Width = 70
                .Columns.Item(Columnas.Fecha_visado).Width = 60
                .Columns.Item(Columnas.Documento_Codigo).Width = 105
                .Columns.Item(Columnas.Titulo_Expediente).Width = 153
                .Columns.Item(Columnas.Titulo_Documento).Width = 153
                .Columns.Item(Columnas.Encargante).Width = 118
                .Columns.Item(Columnas.Ubicacion).Width = 78

                ' Width zero hides the column while keeping its value in each item's SubItems.
                .Columns.Item(Columnas.id_expediente).Width = 0 'id_expediente
                .Columns.Item(Columnas.id_documento).Width = 0 'id_documento
                .Columns.Item(Columnas.Id_Objeto_Unico_WorkFlow).Width = 0 'Id_Objeto_Unico_WorkFlow
                .Columns.Item(Columnas.enviocompleto).Width = 0 'enviocompleto

                .Columns.Item(Columnas.preparado).Width = 0 'preparado
                .Columns.Item(Columnas.Ultima_Modificacion_Fecha).Width = 0 'ultima_modificacion_fecha
                .Columns.Item(Columnas.Incidencias).Width = 0 'Incidencias
                .Columns.Item(Columnas.EstadoTecnico).Width = 0 'estado_tecnico_actual

                .Columns.Item(Columnas.enviocompleto).Width = 0 'enviocompleto
                ' The study code stays visible at 60 while the antecedent is hidden.
                .Columns.Item(Columnas.Expediente_Codigo_Estudio).Width = 60
                .Columns.Item(Columnas.Antecedente).Width = 0


            End With
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Walks every item to shorten both dates to dd/MM/yy, paint items with incidences red, and
    ''' choose each item's icon from its visado date, technical state, delivery flag and preparado
    ''' value.
    ''' </summary>
    Private Sub ColoreaDocumentosConIncidencias()
        Dim colorIncidencia As System.Drawing.Color = Drawing.Color.FromArgb(CType(255, Byte), CType(0, Byte), CType(0, Byte))
        Dim i As Integer
        Try
            If Not m_pnl.WinListViewDocumentos Is Nothing Then

                With m_pnl.WinListViewDocumentos
                    For i = 0 To .Items.Count - 1
                        Dim chnFecha() As String, estadotecnico As Short
                        If .Items(i).SubItems(Columnas.Fecha_Entrada).Text <> "" Then
                            With .Items(i).SubItems(Columnas.Fecha_Entrada)

                                ' Day and month are padded to two digits and the year keeps its
                                ' last two digits, so a year of 1999 shows as 99; CDate throws on
                                ' text it cannot parse, which goes to the logging catch and stops
                                ' the loop.
                                chnFecha = New String() {CDate(.Text).Day.ToString("00"), "/", CDate(.Text).Month.ToString("00"), "/", CDate(.Text).Year.ToString.Substring(2)}

                                .Text = String.Concat(chnFecha)
                            End With
                        End If
                        If .Items(i).SubItems(Columnas.Fecha_visado).Text <> "" Then
                            With .Items(i).SubItems(Columnas.Fecha_visado)

                                chnFecha = New String() {CDate(.Text).Day.ToString("00"), "/", CDate(.Text).Month.ToString("00"), "/", CDate(.Text).Year.ToString.Substring(2)}

                                .Text = String.Concat(chnFecha)
                            End With
                        End If
                        ' Any incidence value other than the text "0", an empty cell included,
                        ' turns the whole item red.
                        If .Items(i).SubItems(Columnas.Incidencias).Text <> "0" Then
                            .Items(i).ForeColor = colorIncidencia
                        End If

                        ' Icon choice is wrapped separately, so a non-numeric enviocompleto only
                        ' leaves that item with its current icon and the loop goes on.
                        Try


                            ' Empty visado dates stay empty after the reformat above, so this test
                            ' still sees them.
                            If .Items(i).SubItems(Columnas.Fecha_visado).Text = "" Then
                                Select Case .Items(i).SubItems(Columnas.EstadoTecnico).Text
                                    ' Technical state text "7" gives image 4 when enviocompleto is
                                    ' 1 and image 3 otherwise, the retained closed and open
                                    ' delivery icons.
                                    Case CType(7, String)

                                        If CDbl(.Items(i).SubItems(Columnas.enviocompleto).Text) = 1 Then
                                            .Items(i).ImageIndex = 4
                                        Else
                                            .Items(i).ImageIndex = 3
                                        End If

                                    ' State "6" gives image 8, the corrected icon, when
                                    ' enviocompleto is 1, and image 1, editable, otherwise.
                                    Case CType(6, String)

                                        If CDbl(.Items(i).SubItems(Columnas.enviocompleto).Text) = 1 Then
                                            .Items(i).ImageIndex = 8
                                        Else
                                            .Items(i).ImageIndex = 1
                                        End If

                                    ' Any other state gives image 0, not editable, for a complete
                                    ' delivery and image 1, editable, otherwise.
                                    Case Else
                                        If CDbl(.Items(i).SubItems(Columnas.enviocompleto).Text) = 1 Then
                                            .Items(i).ImageIndex = 0
                                        Else
                                            .Items(i).ImageIndex = 1
                                        End If
                                End Select

                            Else

                                ' Visado items: preparado "20" gives image 6, "22" gives image 7,
                                ' empty gives image 5; any other value leaves the icon unchanged.
                                Select Case .Items(i).SubItems(Columnas.preparado).Text 'if the doc is  preparado mantains its state, otherwise change status to  visado
                                    Case CType(20, String)
                                        .Items(i).ImageIndex = 6 'visado preparado

                                    Case CType(22, String)
                                        .Items(i).ImageIndex = 7 'retirado

                                    Case ""
                                        .Items(i).ImageIndex = 5 'visado

                                End Select
                            End If

                        Catch ex As Exception
                        End Try
                    Next i
                End With
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


    End Sub
    ''' <summary>
    ''' Adds the nine document bitmaps in the order the image indices expect: 0 not editable, 1
    ''' editable, 2 retained, 3 and 4 retained with open or closed delivery, 5 visado, 6 prepared, 7
    ''' withdrawn, 8 corrected.
    ''' </summary>
    Private Sub InicializaImagenesListView()
        ' A failing Add is swallowed, which stops the remaining Adds and leaves fewer images than
        ' the indices used later.
        Try
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoNoEditable"))
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoEditable"))

            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoBmp"))
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioAbiertoBmp"))
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioCerradoBmp"))

            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoVisadoBmp"))
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoPreparadoParaRetirarBmp"))
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetiradoBmp"))

            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoEnvioCerradoBmp"))

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected document's expediente form positioned on that document, when the list has
    ''' items, a selection and a numeric id_expediente in the hidden column.
    ''' </summary>
    Friend Sub WinListViewDocumentos_ItemDblClick()
        Dim Form As TorneRa.RegistroDocumental.FormEstructuraDocumental
        Try
            ' Only the first selected item is used; looking it up again through Items by its Index
            ' yields the same item.
            If m_pnl.WinListViewDocumentos.Items.Count > 0 AndAlso m_pnl.WinListViewDocumentos.SelectedItems.Count > 0 AndAlso IsNumeric(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_expediente).Text) Then
                Dim idExpediente As Integer = CInt(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_expediente).Text)
                ' id_documento is not checked like id_expediente, so a non-numeric value makes
                ' CInt throw into the logging catch.
                Dim iddocumento As Integer = CInt(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_documento).Text)

                Form = New TorneRa.RegistroDocumental.FormEstructuraDocumental(idExpediente, iddocumento)
                m_pnl.OnFormShow(Form, True)

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Keyboard counterpart of the double-click handler: Enter on a selected row opens the same
    ''' form with the same checks.
    ''' </summary>
    Friend Sub WinListViewDocumentos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim Form As TorneRa.RegistroDocumental.FormEstructuraDocumental

        Try
            ' Every other key is ignored here and left to the list view's default handling.
            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                If m_pnl.WinListViewDocumentos.Items.Count > 0 AndAlso m_pnl.WinListViewDocumentos.SelectedItems.Count > 0 AndAlso IsNumeric(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_expediente).Text) Then
                    Dim idExpediente As Integer = CInt(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_expediente).Text)
                    Dim iddocumento As Integer = CInt(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_documento).Text)

                    Form = New TorneRa.RegistroDocumental.FormEstructuraDocumental(idExpediente, iddocumento)
                    m_pnl.OnFormShow(Form, True)


                End If

            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

End Class

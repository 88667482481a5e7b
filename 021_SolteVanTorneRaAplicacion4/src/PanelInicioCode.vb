' Builds and drives a start panel whose controls are mostly created at run time: link labels,
' picture boxes and labels are added to the panel passed to the constructor, and their Click,
' MouseHover and MouseLeave events are wired to private handlers that open forms through the
' panel's OnFormShow or show and hide a shared explanation label. The constructor loads the
' panel's image list in the fixed order the INDEX_ constants mirror, and
' ColoreaDocumentosConIncidencias picks list view icons by those indexes, so the two must change
' together. InicializarDatosListView binds recent documents to the list view, then sizes columns
' and sets dates, colours and icons. Errors that are not LogSavedException are logged remotely and
' rethrown as LogSavedException, and the outermost handlers show only DefaultError for it.
Imports Generic
Imports Generic.Resources
Imports Generic.ServiceComponents.Utilities
Imports Gui.Forms

''' <summary>
''' Keeps no state of its own beyond the panel reference; everything it builds lives in the panel's
''' Controls collection, ImageListDocumentos and WinListViewDocumentos.
''' </summary>
Public Class PanelInicioCode

    ''' <summary>
    ''' Panel received by the constructor and never reassigned; every method reads or changes its
    ''' controls, so it must be set before any other member runs.
    ''' </summary>
    Private m_pnl As PanelInicio

    ''' <summary>
    ''' Members are used as positions in the list view's Columns and each item's SubItems, counting
    ''' from Documento_Codigo = 0, so id_expediente is 9, id_documento 10, enviocompleto 12,
    ''' Incidencias 13, EstadoTecnico 14 and preparado 15; inserting or reordering a member shifts
    ''' every later position and must match the column order of the bound data.
    ''' </summary>
    Private Enum Columnas
        Documento_Codigo = 0
        Antecedente
        Expediente_Codigo_Estudio
        Fecha_Entrada
        Fecha_visado
        Titulo_Documento
        Titulo_Expediente
        Ubicacion
        Encargante
        id_expediente
        id_documento
        Id_Objeto_Unico_WorkFlow
        enviocompleto
        Incidencias
        EstadoTecnico
        preparado
        Ultima_Modificacion_Fecha
    End Enum

#Region " PANEL INICIO "

    ''' <summary>
    ''' AppSettings key that LanzarGuiaRapida reads to get the path it starts.
    ''' </summary>
    Private Const KEY_URL_GUIARAPIDA As String = "UrlGuiaRapida"

    ''' <summary>
    ''' Positions in ImageListDocumentos; they hold only because InicializaImagenesListView adds the
    ''' nine bitmaps in exactly this order, 0 through 8, and ColoreaDocumentosConIncidencias assigns
    ''' them as ImageIndex values.
    ''' </summary>
    Private Const INDEX_imgIconoDocumentoNoEditable As Integer = 0
    Private Const INDEX_imgIconoDocumentoEditable As Integer = 1
    Private Const INDEX_imgIconoDocumentoRetenido As Integer = 2
    Private Const INDEX_imgIconoDocumentoRetenidoEnvioAbierto As Integer = 3
    Private Const INDEX_imgIconoDocumentoRetenidoEnvioCerrado As Integer = 4
    Private Const INDEX_imgIconoDocumentoVisado As Integer = 5
    Private Const INDEX_imgIconoDocumentoPreparadoParaRetirar As Integer = 6
    Private Const INDEX_imgIconoDocumentoRetirado As Integer = 7

    ''' <summary>
    ''' Added last by InicializaImagenesListView, so it is index 8 even though its name groups it
    ''' with the other retained or corrected states.
    ''' </summary>
    Private Const INDEX_imgIconoDocumentoCorregidoEnvioCerradoBmp As Integer = 8

    ''' <summary>
    ''' The panel is stored first because InicializaImagenesListView reads it through m_pnl; that
    ''' method swallows its own exceptions, so image loading failures do not reach these handlers.
    ''' </summary>
    Public Sub New(ByVal pnl As PanelInicio)
        Try
            m_pnl = pnl
            InicializaImagenesListView()
        Catch ex As Log.LogSavedException
            ' A LogSavedException is already in the remote log, so only the generic message is
            ' shown here.
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Catch ex As Exception 'Para cualquier otro caso
            ' Any other exception is logged once here and then wrapped, so handlers further up
            ' recognise it as already logged and do not save it again.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try
    End Sub

#Region " Mostrar documentos del usuario "

    'EliminarControles
    Friend Sub EliminarControlesWinLinkLabelWinPictureBox()

        ' Removes every WinLinkLabel, WinPictureBox and WinLabel created by the loaders while
        ' keeping the panel's four named labels, which CargarExpedientes and CargarLeyenda
        ' reposition and reuse. Removal targets Controls(i), and i is stepped back so the control
        ' that shifts into that index is looked at next; the enumerator moves on only when nothing
        ' is removed. UltimoControl is fixed before the loop, and any exception ends the loop
        ' silently, leaving the controls removed so far off the panel.
        Dim i As Integer
        Dim myControl As Control
        Dim UltimoControl As Integer = m_pnl.Controls.Count() - 1

        Dim enumerator As System.Collections.IEnumerator = m_pnl.Controls.GetEnumerator
        enumerator.MoveNext()
        Try
            For i = 0 To UltimoControl
                myControl = enumerator.Current
                ' Only these three control types are candidates; any other control on the panel
                ' stays whatever its name.
                If TypeOf myControl Is WinLinkLabel Or TypeOf myControl Is WinPictureBox Or TypeOf myControl Is WinLabel Then
                    ' Names are lowered before comparing, so the check for the kept labels ignores
                    ' case.
                    If myControl.Name.ToLower <> "labeltexto" And myControl.Name.ToLower <> "labelnota" And myControl.Name.ToLower <> "labelexplicacion" And myControl.Name.ToLower <> "labeliconos" Then

                        m_pnl.Controls.Remove(m_pnl.Controls(i))
                        i = i - 1
                    Else
                        enumerator.MoveNext()
                    End If

                Else
                    enumerator.MoveNext()
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    'MostrarExpediente
    Private Sub MostrarExpediente(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Click handler for the code, title and document links made by CargarExpedientes; each of
        ' those links carries Id_Expediente in its Tag, so a document link also opens the whole
        ' expediente with no document preselected.
        Try
            Dim form As TorneRa.RegistroDocumental.FormEstructuraDocumental

            Dim nIdExpediente As Integer

            ' Tag holds the row value stored by CargarExpedientes; a value that cannot convert to
            ' Integer throws, is logged below and rethrown as LogSavedException.
            nIdExpediente = CType(CType(sender, WinLinkLabel).Tag, Integer)
            form = New TorneRa.RegistroDocumental.FormEstructuraDocumental(nIdExpediente)

            m_pnl.OnFormShow(form, True)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try
    End Sub

    'MostrarUltimosDocumentos
    Private Sub MostrarUltimosDocumentos(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Click handler for the link labelled with TextIraUltimosDocumentos; it needs no data from
        ' the sender and always opens a new FormGestionVisado.
        Try
            Dim form As TorneRa.ColasTrabajo.FormGestionVisado = New TorneRa.ColasTrabajo.FormGestionVisado
            m_pnl.OnFormShow(form, True)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

    End Sub

    'NuevoExpediente
    Private Sub NuevoExpediente(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Opens the new expediente form only when FechaUltimaSincro is not empty and the entity id
        ' is positive, or negative for a user who is not an architect. For example, id 5 after a
        ' sync opens the form; id -3 for an architect, id 0, or no recorded sync all show
        ' TextAunNoSeHaSincronizadosinPreguntar instead.
        Try
            'comprobamos que no se ha sincronizado mas estado del sistema nunca
            If EvlaRex.EstadoDeUsuario.FechaUltimaSincro <> "" And (EvlaRex.EstadoDeUsuario.IdEntidadUsuario > 0 OrElse (EvlaRex.EstadoDeUsuario.IdEntidadUsuario < 0 And Not EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto)) Then

                Dim form As TorneRa.RegistroDocumental.FormExpediente
                form = New TorneRa.RegistroDocumental.FormExpediente()

                m_pnl.OnFormShow(form, True)
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextAunNoSeHaSincronizadosinPreguntar"))
            End If

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

    End Sub

    'MuestraExplicacion

    Private Sub MuestraExplicacion(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Shared MouseHover handler for all seven legend labels built by CargarLeyenda. It picks
        ' the explanation text by the label's Tag, lowered on both sides so case does not matter;
        ' a Tag that matches none of the seven keeps whatever text the label already had, which is
        ' empty after OcultaExplicacion. sender.tag and sender.cursor are late bound, so the
        ' sender must expose Tag and Cursor.
        Try
            m_pnl.SuspendLayout()

            Dim senderControl As String = sender.tag.ToString.ToLower

            If senderControl = "EnvioAbierto".ToLower Then
                m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoEnvioAbierto")
            ElseIf senderControl = "EnvioCompleto".ToLower Then
                m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoEnvioCompleto")
            ElseIf senderControl = "DocumentoEnviado".ToLower Then
                m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoEnviado")
            ElseIf senderControl = "PendienteModificacionTecnica".ToLower Then
                m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoPendienteModificacionTecnica")
            ElseIf senderControl = "PendienteModificacionTecnicaEnvioCompleto".ToLower Then
                m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoPendienteModificacionTecnicaEnvioCompleto")
            ElseIf senderControl = "AprobadoTecnico".ToLower Then
                m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoAprobadoTecnico")
            ElseIf senderControl = "Retirado".ToLower Then
                m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoRetirado")
            End If

            ' Sets the help cursor on the hovered control itself, not on the panel.
            sender.cursor = Cursors.Help

            ' Hover background; CargarLeyenda starts the label with KnownColor.Info and the first
            ' hover replaces it with this colour.
            m_pnl.LabelExplicacion.BackColor = ColorStringToRGB("237,243,245")
            m_pnl.LabelExplicacion.Visible = True

            m_pnl.ResumeLayout()
        Catch ex As Log.LogSavedException
            ' Passed on as is so an exception that is already logged is not saved a second time.
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try
    End Sub

    'MuestraExplicacionImagen1
    Private Sub MuestraExplicacionImagen1(ByVal sender As Object, ByVal e As System.EventArgs)
        ' MouseHover handler for the first legend picture. Picture boxes in the legend carry no
        ' Tag, so each one gets its own handler that writes a fixed text; it uses the same
        ' resource key that MuestraExplicacion maps from the EnvioAbierto label, so icon and label
        ' in a row explain the same thing.
        Try

            m_pnl.SuspendLayout()

            m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoEnvioAbierto")
            sender.cursor = Cursors.Help

            m_pnl.LabelExplicacion.BackColor = ColorStringToRGB("237,243,245")
            m_pnl.LabelExplicacion.Visible = True

            m_pnl.ResumeLayout()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

        Dim nColor As Color

    End Sub

    'MuestraExplicacionImagen2
    Private Sub MuestraExplicacionImagen2(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Second legend picture, the no-editable icon; same text as the EnvioCompleto label.
        Try

            m_pnl.SuspendLayout()

            m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoEnvioCompleto")
            sender.cursor = Cursors.Help
            m_pnl.LabelExplicacion.BackColor = ColorStringToRGB("237,243,245")
            m_pnl.LabelExplicacion.Visible = True

            m_pnl.ResumeLayout()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

        Dim nColor As Color

    End Sub

    'MuestraExplicacionImagen3
    Private Sub MuestraExplicacionImagen3(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Third legend picture, the corrected and closed icon; same text as the DocumentoEnviado
        ' label.
        Try

            m_pnl.SuspendLayout()

            m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoEnviado")
            sender.cursor = Cursors.Help
            m_pnl.LabelExplicacion.BackColor = ColorStringToRGB("237,243,245")
            m_pnl.LabelExplicacion.Visible = True

            m_pnl.ResumeLayout()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

        Dim nColor As Color

    End Sub

    'MuestraExplicacionImagen4
    Private Sub MuestraExplicacionImagen4(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Fourth legend picture, retained with open submission; same text as the
        ' PendienteModificacionTecnica label.
        Try

            m_pnl.SuspendLayout()

            m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoPendienteModificacionTecnica")
            sender.cursor = Cursors.Help
            m_pnl.LabelExplicacion.BackColor = ColorStringToRGB("237,243,245")
            m_pnl.LabelExplicacion.Visible = True

            m_pnl.ResumeLayout()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

        Dim nColor As Color

    End Sub

    'MuestraExplicacionImagen5
    Private Sub MuestraExplicacionImagen5(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Fifth legend picture, retained with closed submission; same text as the
        ' PendienteModificacionTecnicaEnvioCompleto label.
        Try

            m_pnl.SuspendLayout()

            m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoPendienteModificacionTecnicaEnvioCompleto")
            sender.cursor = Cursors.Help
            m_pnl.LabelExplicacion.BackColor = ColorStringToRGB("237,243,245")
            m_pnl.LabelExplicacion.Visible = True

            m_pnl.ResumeLayout()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

        Dim nColor As Color

    End Sub

    'MuestraExplicacionImagen6
    Private Sub MuestraExplicacionImagen6(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Sixth legend picture, the approved icon; same text as the AprobadoTecnico label.
        Try

            m_pnl.SuspendLayout()

            m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoAprobadoTecnico")
            sender.cursor = Cursors.Help
            m_pnl.LabelExplicacion.BackColor = ColorStringToRGB("237,243,245")
            m_pnl.LabelExplicacion.Visible = True

            m_pnl.ResumeLayout()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

        Dim nColor As Color

    End Sub

    'MuestraExplicacionImagen7
    Private Sub MuestraExplicacionImagen7(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Seventh legend picture, the withdrawn icon; same text as the Retirado label.
        Try

            m_pnl.SuspendLayout()

            m_pnl.LabelExplicacion.Text = Resources.ResourcesPool.GetString("TextInfoRetirado")
            sender.cursor = Cursors.Help
            m_pnl.LabelExplicacion.BackColor = ColorStringToRGB("237,243,245")
            m_pnl.LabelExplicacion.Visible = True

            m_pnl.ResumeLayout()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

        Dim nColor As Color

    End Sub

    'OcultaExplicacion
    Private Sub OcultaExplicacion(ByVal sender As Object, ByVal e As System.EventArgs)

        ' MouseLeave handler for every legend picture and label; clearing the text as well as
        ' hiding the label means a later hover on a label with an unmatched Tag shows an empty box
        ' rather than stale text.
        Try
            m_pnl.LabelExplicacion.Visible = False
            m_pnl.LabelExplicacion.Text = ""
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try
    End Sub


    'LanzarGuiaRapida
    Private Sub LanzarGuiaRapida(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Failures while reading the setting or starting it are shown to the user by the inner
        ' handler with TextMessageErrorAbriendoUrl and do not reach the outer handlers, so
        ' clicking the guide link does not raise a logged exception for a bad or missing path.
        Try
            Try
                Dim UrlGuiaRapida As String
                ' AppSettings.Get returns Nothing when the key is absent, and that value is passed
                ' straight to StartFile.
                UrlGuiaRapida = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_URL_GUIARAPIDA)

                Generic.ServiceComponents.IOUtils.StartFile(UrlGuiaRapida)
            Catch ex As Exception
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorAbriendoUrl"))
            End Try

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

    End Sub

    'CargarExpedientes
    Friend Sub CargarExpedientes()
        ' Declared outside the Try so the Finally block can release them whichever way the method
        ' ends.
        Dim dset As DataSet
        Dim expBD As ComponentesDeServidor.RegistroDocumental.Expediente
        Dim docBD As ComponentesDeServidor.RegistroDocumental.Documento
        Try

            ' Draws one block per recent expediente, top to bottom from y = 115: code and title
            ' links on one row (+30), then an optional address label (+25), an optional client
            ' label (+25) and one icon and link row per document (+25 each). For example, an
            ' expediente with address, client and two documents uses rows at 115, 145, 170, 195
            ' and 220, and the next expediente starts at 245.
            Dim nPosicionTop As Integer
            Dim nNumeroDocumentos As Integer
            Dim i As Integer

            Dim titulo As String

            Dim lnkLabel As WinLinkLabel
            Dim lblTitulo As WinLabel

            Dim nExpedientesAMostrar As Integer

            Try

                ' The new expediente link is created only for a positive entity id. Otherwise
                ' lnkLabel is still Nothing at the Cursor line, the access throws, and the empty
                ' Catch below skips adding the link without any message.
                If EvlaRex.EstadoDeUsuario.IdEntidadUsuario > 0 Then

                    lnkLabel = New WinLinkLabel
                    lnkLabel.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)

                    lnkLabel = New WinLinkLabel
                    lnkLabel.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)
                    titulo = ResourcesPool.GetString("TextNuevoExpediente") & "..."
                    lnkLabel.ResourceKeyForText = "TextVacio"
                    lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                    lnkLabel.Text = titulo

                    lnkLabel.Left = 36
                    lnkLabel.Top = 25
                    lnkLabel.Width = 250
                    lnkLabel.Height = 26

                End If

                lnkLabel.Cursor = Cursors.Hand

                AddHandler lnkLabel.Click, AddressOf NuevoExpediente

                m_pnl.Controls.Add(lnkLabel)

            Catch ex As Exception

            End Try

            ' Link that opens FormGestionVisado; it is built outside the id check, so every user
            ' gets it.
            lnkLabel = New WinLinkLabel
            lnkLabel.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)
            titulo = ResourcesPool.GetString("TextIraUltimosDocumentos")
            lnkLabel.ResourceKeyForText = "TextVacio"
            lnkLabel.TextAlign = ContentAlignment.MiddleLeft
            lnkLabel.Text = titulo

            lnkLabel.Left = 24
            lnkLabel.Top = 50
            lnkLabel.Width = 250
            lnkLabel.Height = 26

            lnkLabel.Cursor = Cursors.Hand

            AddHandler lnkLabel.Click, AddressOf MostrarUltimosDocumentos

            m_pnl.Controls.Add(lnkLabel)

            ' labelTexto is one of the labels EliminarControlesWinLinkLabelWinPictureBox keeps, so
            ' it is moved here rather than created.
            m_pnl.labelTexto.Left = 24
            m_pnl.labelTexto.Top = 60
            m_pnl.labelTexto.Visible = True

            m_pnl.Refresh()

            m_pnl.Refresh()

            ' Layout stays suspended until the ResumeLayout after the loop; an exception in
            ' between leaves it suspended and goes to the handlers below.
            m_pnl.SuspendLayout()

            Dim nNumeroUltimosExpedientes As Integer
            ' Same setting InicializarDatosListView uses; a value that does not convert to Integer
            ' throws and is logged and rethrown as LogSavedException.
            nNumeroUltimosExpedientes = CType(ComponentesDeServidor.Utilidades.DameValorDeAtributo("NumeroExpedientesRecientes"), Integer)

            expBD = New ComponentesDeServidor.RegistroDocumental.Expediente
            docBD = New ComponentesDeServidor.RegistroDocumental.Documento

            dset = expBD.DameExpedientesRecientes(nNumeroUltimosExpedientes)

            Dim nNumeroExpedientesEncontrados As Integer

            nNumeroExpedientesEncontrados = dset.Tables(0).Rows.Count

            If nNumeroExpedientesEncontrados > 0 Then

                ' Caps the rows shown at the configured number even if the query returns more:
                ' with a limit of 5, eight rows show 5 and three rows show 3.
                If nNumeroExpedientesEncontrados > nNumeroUltimosExpedientes Then
                    nExpedientesAMostrar = nNumeroUltimosExpedientes
                Else
                    nExpedientesAMostrar = nNumeroExpedientesEncontrados
                End If

                nPosicionTop = 115

                For i = 0 To nExpedientesAMostrar - 1

                    If Not dset.Tables(0).Rows(i) Is Nothing Then

                        'CodigoDelEstudio y NumeroExpediente 
                        lnkLabel = New WinLinkLabel
                        lnkLabel.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)

                        'codigo de estudio
                        titulo = dset.Tables(0).Rows(i)("Expediente_Codigo_Estudio") & " [" & dset.Tables(0).Rows(i)("Expediente_Codigo") & "]"
                        ' Code and number are joined as "code [number]" and cut to 20 characters
                        ' plus " ...", so a 25-character result becomes 24 characters on screen.
                        If titulo.Length > 20 Then
                            titulo = titulo.Substring(0, 20) & " ..."
                        Else
                            titulo = titulo
                        End If
                        lnkLabel.ResourceKeyForText = "TextVacio"
                        lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                        lnkLabel.Text = titulo
                        ' Read back by MostrarExpediente when the link is clicked.
                        lnkLabel.Tag = dset.Tables(0).Rows(i)("Id_Expediente")

                        lnkLabel.Left = 24
                        lnkLabel.Top = nPosicionTop
                        lnkLabel.Width = 150
                        lnkLabel.Height = 30

                        lnkLabel.Cursor = Cursors.Hand

                        AddHandler lnkLabel.Click, AddressOf MostrarExpediente

                        m_pnl.Controls.Add(lnkLabel)

                        'titulo del expediente
                        lnkLabel = New WinLinkLabel
                        lnkLabel.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)

                        titulo = dset.Tables(0).Rows(i)("Titulo")
                        ' Titles longer than 75 characters keep their first 75 followed by " ...".
                        If titulo.Length > 75 Then
                            titulo = titulo.Substring(0, 75) & " ..."
                        Else
                            titulo = titulo
                        End If
                        lnkLabel.ResourceKeyForText = "TextVacio"
                        lnkLabel.TextAlign = ContentAlignment.MiddleLeft
                        lnkLabel.Text = titulo
                        lnkLabel.Tag = dset.Tables(0).Rows(i)("Id_Expediente")

                        lnkLabel.Left = 179
                        lnkLabel.Top = nPosicionTop
                        lnkLabel.Width = 800
                        lnkLabel.Height = 30

                        ' Only the title row moves the cursor; the code link above shares the same
                        ' Top and sits to its left at x = 24.
                        nPosicionTop = nPosicionTop + 30

                        AddHandler lnkLabel.Click, AddressOf MostrarExpediente

                        m_pnl.Controls.Add(lnkLabel)

                        'CARPETA
                        Dim dtdirecciones As New DataTable
                        ' The address lookup is given dset, the DataSet that also holds the
                        ' expediente list, and the code then reads a table named Direcciones from
                        ' it; Copy gives a standalone table for this expediente's address.
                        expBD.GetDireccionesExpediente(dset.Tables(0).Rows(i)("Id_Expediente"), dset, ResourcesPool.ActualLanguage)
                        dtdirecciones = dset.Tables("Direcciones").Copy
                        If (dtdirecciones.Rows.Count > 0) Then
                            lblTitulo = New WinLabel
                            ' Only the first address row is used; a blank street (after trimming)
                            ' leaves just the municipality after the literal "En ".
                            If dtdirecciones.Rows(0).Item("Calle").trim <> "" Then
                                titulo = "En " & dtdirecciones.Rows(0).Item("Calle") & " " & dtdirecciones.Rows(0).Item("Municipio")
                            Else
                                titulo = "En " & dtdirecciones.Rows(0).Item("Municipio")
                            End If
                            ' Address and client lines are cut at 60 characters plus " ...".
                            If titulo.Length > 60 Then
                                titulo = titulo.Substring(0, 60) & " ..."
                            Else
                                titulo = titulo
                            End If
                            lblTitulo.ResourceKeyForText = "TextVacio"
                            lblTitulo.Text = titulo
                            lblTitulo.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)

                            lblTitulo.Left = 189
                            lblTitulo.Top = nPosicionTop
                            lblTitulo.Width = 550
                            lblTitulo.Height = 25

                            nPosicionTop = nPosicionTop + 25

                            m_pnl.Controls.Add(lblTitulo)
                        End If

                        Dim dtEncargantes As New DataTable
                        ' Only the first client row's Nombre is shown, after the literal "Para ".
                        dtEncargantes = expBD.GetExpedienteEncargantes(dset.Tables(0).Rows(i)("Id_Expediente")).Tables(0)

                        'encargante
                        If dtEncargantes.Rows.Count > 0 Then

                            lblTitulo = New WinLabel
                            titulo = "Para " & dtEncargantes.Rows(0)("Nombre")
                            If titulo.Length > 60 Then
                                titulo = titulo.Substring(0, 60) & " ..."
                            Else
                                titulo = titulo
                            End If
                            lblTitulo.ResourceKeyForText = "TextVacio"
                            lblTitulo.Text = titulo
                            lblTitulo.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)

                            lblTitulo.Left = 189
                            lblTitulo.Top = nPosicionTop
                            lblTitulo.Width = 550
                            lblTitulo.Height = 25

                            nPosicionTop = nPosicionTop + 25

                            m_pnl.Controls.Add(lblTitulo)

                        End If

                        '****Documentos del expediente
                        Dim dtDocumentos As New DataTable

                        dtDocumentos = expBD.GetDocumentosDeExpediente(dset.Tables(0).Rows(i)("Id_Expediente"))

                        'para cada expediente poner los documentos y sus iconos
                        For j As Integer = 0 To dtDocumentos.Rows.Count - 1

                            lnkLabel = New WinLinkLabel

                            Dim figur As WinPictureBox
                            figur = New WinPictureBox

                            ' Document titles are cut at 60 characters plus " ...", like the
                            ' address lines.
                            titulo = dtDocumentos.Rows(j)("Titulo")

                            If titulo.Length > 60 Then
                                titulo = titulo.Substring(0, 60) & " ..."
                            Else
                                titulo = titulo
                            End If

                            lnkLabel.ResourceKeyForText = "TextVacio"
                            lnkLabel.Text = titulo
                            ' Stores the expediente id, not the document id, so this link opens
                            ' the expediente through MostrarExpediente.
                            lnkLabel.Tag = dset.Tables(0).Rows(i)("Id_Expediente")
                            lnkLabel.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)

                            lnkLabel.Left = 219
                            lnkLabel.Top = nPosicionTop
                            lnkLabel.Width = 550
                            lnkLabel.Height = 25

                            nPosicionTop = nPosicionTop + 25

                            figur.ResourceKeyForTooltip = "TexVacio"

                            figur.Font = New Font("Tahoma", 10)

                            ' The icon sits at x = 196 with the link's Top, just left of the link
                            ' at x = 219.
                            figur.Location = New System.Drawing.Point(196, lnkLabel.Top)
                            ' Every dynamic picture box gets the same name;
                            ' EliminarControlesWinLinkLabelWinPictureBox removes them by type, so
                            ' the duplicate names do not affect cleanup.
                            figur.Name = "picture"
                            figur.Size = New System.Drawing.Size(24, 24)
                            figur.TabStop = False

                            ' Icon choice: a visa date shows Visado, or PreparadoParaRetirar when
                            ' preparado is true. Without a visa date, retenido shows
                            ' RetenidoEnvioAbierto or, with enviocompleto = 1,
                            ' RetenidoEnvioCerrado; otherwise pendienteaprobadotecnico shows
                            ' CorregidoEnvioCerrado. With neither flag, an open submission is
                            ' Editable, and a complete one is CorregidoEnvioCerrado when
                            ' id_objeto_unico_workflow > 0, else NoEditable. For example, no visa,
                            ' retenido false, pendiente true gives CorregidoEnvioCerrado whatever
                            ' enviocompleto holds.
                            If Not dtDocumentos.Rows(j).Item("fecha_visado") Is DBNull.Value Then

                                If Not dtDocumentos.Rows(j).Item("preparado") Then
                                    figur.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoVisado")
                                Else
                                    figur.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoPreparadoParaRetirarBmp")
                                End If
                            Else

                                If dtDocumentos.Rows(j).Item("pendienteaprobadotecnico") Or dtDocumentos.Rows(j).Item("retenido") Then

                                    If dtDocumentos.Rows(j).Item("retenido") Then
                                        If Not dtDocumentos.Rows(j).Item("enviocompleto") = 1 Then
                                            figur.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioAbiertoBmp")
                                        Else
                                            figur.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioCerradoBmp")
                                        End If
                                    ElseIf dtDocumentos.Rows(j).Item("pendienteaprobadotecnico") Then
                                        figur.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoEnvioCerradoBmp")
                                    Else 'Si es aprobado tecnico
                                        If Not dtDocumentos.Rows(j).Item("enviocompleto") = 1 Then
                                            figur.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoEditable")
                                        Else
                                            figur.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoNoEditable")
                                        End If

                                    End If

                                Else
                                    If Not dtDocumentos.Rows(j).Item("enviocompleto") = 1 Then
                                        figur.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoEditable")

                                    Else 'Si no ha sido nunca aprobadotecnico esta corregido
                                        If dtDocumentos.Rows(j).Item("id_objeto_unico_workflow") > 0 Then
                                            figur.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoEnvioCerradoBmp")
                                        Else
                                            figur.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoNoEditable")
                                        End If

                                    End If
                                End If

                            End If

                            AddHandler lnkLabel.Click, AddressOf MostrarExpediente

                            ' The picture is added before its link, and both are removed by type
                            ' when the panel is cleared.
                            m_pnl.Controls.Add(figur)
                            m_pnl.Controls.Add(lnkLabel)

                        Next

                        nNumeroDocumentos = nNumeroDocumentos + dtDocumentos.Rows.Count

                    End If

                    ' Repaints after each expediente block even though layout is still suspended.
                    m_pnl.Refresh()

                Next

                ' The background image is hidden whether or not any expediente was found; only the
                ' empty case also sends it to the back.
                m_pnl.imgFondo.Visible = False

            Else
                m_pnl.imgFondo.Visible = False
                m_pnl.imgFondo.SendToBack()
            End If

            m_pnl.ResumeLayout()

            m_pnl.Refresh()    'Sin esta l굈ea, en ciertas ocasiones no se veian los pictureBox con la X

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        Finally

            ' The two component references are only dropped; the DataSet, which may still be
            ' Nothing if loading failed early, is disposed when it exists.
            If Not expBD Is Nothing Then
                expBD = Nothing
            End If
            If Not docBD Is Nothing Then
                docBD = Nothing
            End If

            If Not dset Is Nothing Then
                dset.Dispose()
                dset = Nothing
            End If
        End Try

    End Sub

    'CargarLinkLabels
    Friend Sub CargarLinkLabels()

        ' Adds the new expediente icon at (14, 25) and its link at (35, 20), wired to
        ' NuevoExpediente. Unlike CargarExpedientes it makes no entity id check here;
        ' NuevoExpediente checks sync state and user when clicked. Both Catch blocks are empty, so
        ' any failure leaves the panel as it was with no message and no log entry.
        Try

            Dim figu As WinPictureBox
            Dim pres_lblTitulo As WinLabel

            Dim pres_Link As WinLinkLabel
            Dim titulo As String

            Try


                figu = New WinPictureBox
                figu.ResourceKeyForTooltip = "TexVacio"
                figu.ResourceKeyForImage = "TexVacio"

                figu.Font = New Font("Tahoma", 10)

                figu.Location = New System.Drawing.Point(14, 25)
                figu.Name = "picture"
                figu.Size = New System.Drawing.Size(22, 22)
                figu.TabStop = False
                figu.Image = Resources.ResourcesPool.GetBitmap("imgIconoExpedienteNuevo")

                figu.Visible = True
                figu.TabStop = False

                pres_Link = New WinLinkLabel
                pres_Link.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)
                titulo = ResourcesPool.GetString("TextNuevoExpediente") & "..."
                pres_Link.ResourceKeyForText = "TextVacio"
                ' SystemDefault link behaviour plus a disabled colour equal to ForeColor, so a
                ' disabled link looks like plain text.
                pres_Link.LinkBehavior = LinkBehavior.SystemDefault
                pres_Link.TextAlign = ContentAlignment.MiddleLeft
                pres_Link.Text = titulo

                pres_Link.Left = 35
                pres_Link.Top = 20
                pres_Link.Width = 250
                pres_Link.Height = 26

                pres_Link.DisabledLinkColor = pres_Link.ForeColor
                ' First in tab order; the list view gets 1 and the guide link 2.
                pres_Link.TabIndex = 0
                pres_Link.Cursor = Cursors.Hand

                m_pnl.Controls.Add(figu)
                AddHandler pres_Link.Click, AddressOf NuevoExpediente

                m_pnl.Controls.Add(pres_Link)

            Catch ez As Exception

            End Try

            m_pnl.Refresh()

            ' The panel is refreshed first, and only then is layout suspended and resumed.
            m_pnl.SuspendLayout()
            m_pnl.ResumeLayout()

        Catch ex As Exception

        End Try

    End Sub

    'CargarLinkLabel
    Friend Sub CargarLinkLabelManual()

        ' Adds the quick guide icon and link just below WinListViewDocumentos, so the list view
        ' must already have its final Top and Height when this runs. For example, Top 100 and
        ' Height 200 put the icon at y = 315 and the link at y = 310. Any failure is swallowed
        ' silently.
        Try

            Dim figu As WinPictureBox
            Dim pres_Link As WinLinkLabel


            figu = New WinPictureBox
            figu.ResourceKeyForTooltip = "TexVacio"
            figu.ResourceKeyForImage = "TexVacio"

            figu.Font = New Font("Tahoma", 10)

            ' Only the x of 20 from this location stays; the Top set a few lines below replaces
            ' the y of 24.
            figu.Location = New System.Drawing.Point(20, 24)
            figu.Name = "picture"
            figu.Size = New System.Drawing.Size(22, 22)
            figu.TabStop = False

            figu.Top = m_pnl.WinListViewDocumentos.Top + m_pnl.WinListViewDocumentos.Height + 15
            figu.Image = Resources.ResourcesPool.GetBitmap("imgiconofichero")
            figu.Visible = True

            pres_Link = New WinLinkLabel
            pres_Link.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)
            pres_Link.ResourceKeyForText = "TextVacio"
            pres_Link.LinkBehavior = LinkBehavior.SystemDefault
            pres_Link.TextAlign = ContentAlignment.MiddleLeft
            pres_Link.Text = ResourcesPool.GetString("TextGuiaRapida") & "..."

            pres_Link.Left = 40
            pres_Link.Top = m_pnl.WinListViewDocumentos.Top + m_pnl.WinListViewDocumentos.Height + 10
            pres_Link.DisabledLinkColor = pres_Link.ForeColor
            pres_Link.Width = 270
            pres_Link.Height = 26
            pres_Link.Cursor = Cursors.Hand

            m_pnl.Controls.Add(figu)
            AddHandler pres_Link.Click, AddressOf LanzarGuiaRapida
            m_pnl.Controls.Add(pres_Link)
            ' Tab order comes after the new expediente link (0) and the list view (1).
            pres_Link.TabIndex = 2
            m_pnl.Refresh()
            ' Layout is suspended and resumed after the final refresh.
            m_pnl.SuspendLayout()
            m_pnl.ResumeLayout()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds a seven-row legend of document icons with hover explanations. The header label goes
    ''' at y = 345, and rows start at y = 380 and step by 25 (380, 405, 430, 455, 480, 505, 530),
    ''' with each picture 4 pixels and each label 5 pixels above its row value. The explanation
    ''' label sits below at y = 550 and the note at y = 605. Each row has its own Try, and the y
    ''' step is outside it, so a failing row leaves a gap instead of shifting later rows.
    ''' </summary>
    Friend Sub CargarLeyenda()
        Dim nPosicionX As Integer
        Dim nPosicionY As Integer
        Dim figura As WinPictureBox
        Dim etiqueta As WinLabel
        Dim titulo As String

        Try

            nPosicionY = 350
            nPosicionX = 20

            Try

                titulo = ResourcesPool.GetString("TextIconosDeDocumento") & ":"
                ' Labeliconos is one of the kept designer labels, so it is repositioned and filled
                ' rather than created.
                m_pnl.Labeliconos.Text = titulo
                m_pnl.Labeliconos.Left = nPosicionX
                m_pnl.Labeliconos.Top = nPosicionY - 5
                m_pnl.Labeliconos.Width = 720
                m_pnl.Labeliconos.Height = 26
                m_pnl.Labeliconos.Visible = True
                m_pnl.Labeliconos.ForeColor = ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorLabel)

            Catch ex As Exception

            End Try

            nPosicionY = nPosicionY + 30


            '**EnvioAbierto
            Try
                figura = New WinPictureBox
                figura.ResourceKeyForImage = "TexVacio"
                figura.ResourceKeyForTooltip = "TexVacio"

                figura.Font = New Font("Tahoma", 10)

                figura.Location = New System.Drawing.Point(nPosicionX + 2, nPosicionY - 4)
                figura.Name = "picture"
                figura.Cursor = Cursors.Help
                figura.Size = New System.Drawing.Size(24, 24)
                figura.TabStop = False
                ' The icons in these rows are the same bitmaps CargarExpedientes chooses for
                ' document states, so changing an icon choice there calls for the matching change
                ' here.
                figura.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoEditable")
                figura.Visible = True

                etiqueta = New WinLabel
                etiqueta.ResourceKeyForText = "TextVacio"
                etiqueta.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)
                titulo = ResourcesPool.GetString("TextEnvioAbierto")
                etiqueta.Text = titulo
                etiqueta.Left = nPosicionX + 30
                etiqueta.Top = nPosicionY - 5
                etiqueta.Width = 450
                etiqueta.Height = 26
                ' Tag values must match one of the seven strings MuestraExplicacion compares (case
                ' ignored); an unknown Tag leaves the explanation box without new text.
                etiqueta.Tag = "EnvioAbierto"
                etiqueta.Cursor = Cursors.Help

                m_pnl.Controls.Add(figura)
                ' The picture gets its own fixed-text handler because it has no Tag, while the
                ' label goes through the shared MuestraExplicacion; both use OcultaExplicacion on
                ' leave.
                AddHandler figura.MouseHover, AddressOf MuestraExplicacionImagen1
                AddHandler figura.MouseLeave, AddressOf OcultaExplicacion
                AddHandler etiqueta.MouseHover, AddressOf MuestraExplicacion
                AddHandler etiqueta.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(etiqueta)

            Catch ex As Exception

            End Try

            nPosicionY = nPosicionY + 25

            '**EnvioCompleto
            Try
                figura = New WinPictureBox
                figura.ResourceKeyForTooltip = "TexVacio"
                figura.ResourceKeyForImage = "TexVacio"

                figura.Font = New Font("Tahoma", 10)

                figura.Location = New System.Drawing.Point(nPosicionX + 2, nPosicionY - 4)
                figura.Name = "picture"
                figura.Cursor = Cursors.Help
                figura.Size = New System.Drawing.Size(24, 24)
                figura.TabStop = False
                figura.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoNoEditable")
                figura.Visible = True

                etiqueta = New WinLabel
                etiqueta.ResourceKeyForText = "TextVacio"
                etiqueta.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)
                titulo = ResourcesPool.GetString("TextEnvioCompletoSincronizar")
                etiqueta.Font = New Font("Tahoma", 9)
                etiqueta.Text = titulo
                etiqueta.Tag = "EnvioCompleto"
                etiqueta.Left = nPosicionX + 30
                etiqueta.Top = nPosicionY - 5
                etiqueta.Width = 620
                etiqueta.Height = 26
                etiqueta.Cursor = Cursors.Help

                m_pnl.Controls.Add(figura)
                figura.Refresh()
                AddHandler figura.MouseHover, AddressOf MuestraExplicacionImagen2
                AddHandler figura.MouseLeave, AddressOf OcultaExplicacion
                AddHandler etiqueta.MouseHover, AddressOf MuestraExplicacion
                AddHandler etiqueta.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(etiqueta)

            Catch ex As Exception

            End Try

            nPosicionY = nPosicionY + 25

            '**PendientePorAprobacionTecnicoMasEnvioCompleto
            Try
                figura = New WinPictureBox
                figura.ResourceKeyForTooltip = "TexVacio"
                figura.ResourceKeyForImage = "TexVacio"

                figura.Font = New Font("Tahoma", 10)

                figura.Location = New System.Drawing.Point(nPosicionX + 2, nPosicionY - 4)
                figura.Name = "picture"
                figura.Cursor = Cursors.Help
                figura.Size = New System.Drawing.Size(24, 24)
                figura.TabStop = False
                figura.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoEnvioCerradoBmp")
                figura.Visible = True

                etiqueta = New WinLabel
                etiqueta.ResourceKeyForText = "TextVacio"
                etiqueta.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)
                titulo = ResourcesPool.GetString("TextPendienteAprobadoTecnico") & ". " & ResourcesPool.GetString("TextEnTramiteTortafen")
                ' This row's Tag selects TextInfoEnviado in MuestraExplicacion, the same text
                ' MuestraExplicacionImagen3 shows for its picture.
                etiqueta.Tag = "DocumentoEnviado"
                etiqueta.Text = titulo
                etiqueta.Cursor = Cursors.Help
                etiqueta.Left = nPosicionX + 30
                etiqueta.Top = nPosicionY - 5
                etiqueta.Width = 620
                etiqueta.Height = 26
                etiqueta.Cursor = Cursors.Help

                m_pnl.Controls.Add(figura)
                figura.Refresh()
                AddHandler figura.MouseHover, AddressOf MuestraExplicacionImagen3
                AddHandler figura.MouseLeave, AddressOf OcultaExplicacion
                AddHandler etiqueta.MouseHover, AddressOf MuestraExplicacion
                AddHandler etiqueta.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(etiqueta)

            Catch ex As Exception

            End Try

            nPosicionY = nPosicionY + 25

            '**PendienteModTecnicas
            Try
                figura = New WinPictureBox
                figura.ResourceKeyForTooltip = "TexVacio"
                figura.ResourceKeyForImage = "TexVacio"
                figura.Font = New Font("Tahoma", 10)

                figura.Location = New System.Drawing.Point(nPosicionX + 2, nPosicionY - 4)
                figura.Name = "picture"
                figura.Cursor = Cursors.Help
                figura.Size = New System.Drawing.Size(24, 24)
                figura.TabStop = False
                figura.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioAbiertoBmp")
                figura.Visible = True

                etiqueta = New WinLabel
                etiqueta.ResourceKeyForText = "TextVacio"
                etiqueta.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)
                titulo = ResourcesPool.GetString("TextPendienteModificacionesTecnicas") & ". " & ResourcesPool.GetString("TextEnvioAbierto")
                etiqueta.Text = titulo
                ' Paired with MuestraExplicacionImagen4, which shows the same resource text for
                ' the picture.
                etiqueta.Tag = "PendienteModificacionTecnica"

                etiqueta.Left = nPosicionX + 30
                etiqueta.Top = nPosicionY - 5
                etiqueta.Width = 620
                etiqueta.Height = 26
                etiqueta.Cursor = Cursors.Help

                m_pnl.Controls.Add(figura)
                figura.Refresh()
                AddHandler figura.MouseHover, AddressOf MuestraExplicacionImagen4
                AddHandler figura.MouseLeave, AddressOf OcultaExplicacion
                AddHandler etiqueta.MouseHover, AddressOf MuestraExplicacion
                AddHandler etiqueta.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(etiqueta)

            Catch ex As Exception

            End Try

            nPosicionY = nPosicionY + 25

            '**PendienteModTecnicasEnvioCerrado
            Try
                figura = New WinPictureBox
                figura.ResourceKeyForTooltip = "TexVacio"
                figura.ResourceKeyForImage = "TexVacio"
                figura.Font = New Font("Tahoma", 10)

                figura.Location = New System.Drawing.Point(nPosicionX + 2, nPosicionY - 4)
                figura.Name = "picture"
                figura.Cursor = Cursors.Help
                figura.Size = New System.Drawing.Size(24, 24)
                figura.TabStop = False
                figura.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioCerradoBmp")
                figura.Visible = True

                etiqueta = New WinLabel
                etiqueta.ResourceKeyForText = "TextVacio"
                etiqueta.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)
                titulo = ResourcesPool.GetString("TextPendienteModificacionesTecnicas") & ". " & ResourcesPool.GetString("TextEnvioCompletoSincronizar")
                etiqueta.Text = titulo
                ' Paired with MuestraExplicacionImagen5; the label is wider (780) to fit the
                ' joined text.
                etiqueta.Tag = "PendienteModificacionTecnicaEnvioCompleto"

                etiqueta.Left = nPosicionX + 30
                etiqueta.Top = nPosicionY - 5
                etiqueta.Width = 780
                etiqueta.Height = 26
                etiqueta.Cursor = Cursors.Help

                m_pnl.Controls.Add(figura)
                figura.Refresh()
                AddHandler figura.MouseHover, AddressOf MuestraExplicacionImagen5
                AddHandler figura.MouseLeave, AddressOf OcultaExplicacion
                AddHandler etiqueta.MouseHover, AddressOf MuestraExplicacion
                AddHandler etiqueta.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(etiqueta)

            Catch ex As Exception

            End Try

            nPosicionY = nPosicionY + 25

            '**Aprobado Tecnico
            Try
                figura = New WinPictureBox
                figura.ResourceKeyForTooltip = "TexVacio"
                figura.ResourceKeyForImage = "TexVacio"
                figura.Font = New Font("Tahoma", 10)

                figura.Location = New System.Drawing.Point(nPosicionX + 2, nPosicionY - 4)
                figura.Name = "picture"
                figura.Cursor = Cursors.Help
                figura.Size = New System.Drawing.Size(24, 24)
                figura.TabStop = False
                figura.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoVisadoBmp")
                figura.Visible = True

                etiqueta = New WinLabel
                etiqueta.ResourceKeyForText = "TextVacio"
                etiqueta.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)
                titulo = ResourcesPool.GetString("TextAprobadoTecnico") & ". " & ResourcesPool.GetString("TextPendientePrepararParaRetirar")
                ' Paired with MuestraExplicacionImagen6.
                etiqueta.Tag = "AprobadoTecnico"
                etiqueta.Text = titulo

                etiqueta.Left = nPosicionX + 30
                etiqueta.Top = nPosicionY - 5
                etiqueta.Width = 620
                etiqueta.Height = 26
                etiqueta.Cursor = Cursors.Help

                m_pnl.Controls.Add(figura)
                figura.Refresh()
                AddHandler figura.MouseHover, AddressOf MuestraExplicacionImagen6
                AddHandler figura.MouseLeave, AddressOf OcultaExplicacion
                AddHandler etiqueta.MouseHover, AddressOf MuestraExplicacion
                AddHandler etiqueta.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(etiqueta)

            Catch ex As Exception

            End Try

            nPosicionY = nPosicionY + 25

            '**Retirado
            Try
                figura = New WinPictureBox
                figura.ResourceKeyForTooltip = "TexVacio"
                figura.ResourceKeyForImage = "TexVacio"

                figura.Font = New Font("Tahoma", 10)

                figura.Location = New System.Drawing.Point(nPosicionX + 2, nPosicionY - 4)
                figura.Name = "picture"
                figura.Cursor = Cursors.Help
                figura.Size = New System.Drawing.Size(24, 24)
                figura.TabStop = False
                figura.Image = Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetiradoBmp")
                figura.Visible = True

                etiqueta = New WinLabel
                etiqueta.ResourceKeyForText = "TextVacio"
                etiqueta.BackColor = System.Drawing.Color.FromArgb(252, 252, 254)
                titulo = ResourcesPool.GetString("TextRetirado")
                etiqueta.Text = titulo
                etiqueta.Left = nPosicionX + 30
                etiqueta.Top = nPosicionY - 5
                etiqueta.Width = 220
                ' Paired with MuestraExplicacionImagen7.
                etiqueta.Tag = "Retirado"
                etiqueta.Height = 26
                etiqueta.Cursor = Cursors.Help

                m_pnl.Controls.Add(figura)
                figura.Refresh()
                AddHandler figura.MouseHover, AddressOf MuestraExplicacionImagen7
                AddHandler figura.MouseLeave, AddressOf OcultaExplicacion
                AddHandler etiqueta.MouseHover, AddressOf MuestraExplicacion
                AddHandler etiqueta.MouseLeave, AddressOf OcultaExplicacion

                m_pnl.Controls.Add(etiqueta)

            Catch ex As Exception

            End Try

            ' The explanation label starts hidden and is shown only while a legend row is hovered.
            m_pnl.LabelExplicacion.Visible = False

            m_pnl.LabelExplicacion.Left = 10
            m_pnl.LabelExplicacion.Top = 550
            m_pnl.labelNota.Left = 20
            m_pnl.labelNota.Top = 605

            m_pnl.LabelExplicacion.ForeColor = ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorLabel)
            ' Initial background; the first hover replaces it with the fixed colour set by the
            ' MuestraExplicacion handlers, and it is not set back here until CargarLeyenda runs
            ' again.
            m_pnl.LabelExplicacion.BackColor = Color.FromKnownColor(KnownColor.Info)
            m_pnl.labelNota.ForeColor = ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorLabel)
            m_pnl.labelNota.Visible = True
            m_pnl.Refresh()
            ' Layout is suspended and resumed after the final refresh.
            m_pnl.SuspendLayout()
            m_pnl.ResumeLayout()

        Catch ex As Exception

        End Try

    End Sub

#End Region


#Region " Cargar ListView "

    ''' <summary>
    ''' Fills and formats the document list view. The image list is attached before binding so the
    ''' ImageIndex values set later resolve to the nine bitmaps loaded by the constructor. With
    ''' bRecargarDatos False the rows stay as they are and only column widths, date text, colours
    ''' and icons are applied again.
    ''' </summary>
    Friend Sub InicializarDatosListView(ByVal bRecargarDatos As Boolean)

        Dim mDocEstructura As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Try

            Dim filtro As Integer

            Dim Estado_workflow() As ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow

            Try

                ' Must be assigned before ColoreaDocumentosConIncidencias sets ImageIndex, or the
                ' indexes point at no images.
                m_pnl.WinListViewDocumentos.SmallImageList = m_pnl.ImageListDocumentos
                ' BeginUpdate is paired with the EndUpdate below. Any exception between them is
                ' handled by the inner handlers, which also call EndUpdate.
                m_pnl.WinListViewDocumentos.BeginUpdate()


                ' Released in the outer Finally.
                mDocEstructura = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental

                Dim colectionEstados As New ArrayList

                colectionEstados.Add(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PendienteAprobadoTecnico)
                colectionEstados.Add(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AprobadoPeroConIncidenciasYRegistro)

                Dim num As Integer
                If colectionEstados.Count > 0 Then

                    ReDim Estado_workflow(colectionEstados.Count - 1)

                    For num = 0 To colectionEstados.Count - 1
                        Estado_workflow(num) = CType(colectionEstados.Item(num), Short)
                    Next
                End If

                Dim nNumeroUltimosExpedientes As Integer
                nNumeroUltimosExpedientes = CType(ComponentesDeServidor.Utilidades.DameValorDeAtributo("NumeroExpedientesRecientes"), Integer)

                If bRecargarDatos Then
                    ' Loads up to NumeroExpedientesRecientes documents for the user's delegation
                    ' code and binds the table named documentos; Columnas must match the columns
                    ' it produces.
                    m_pnl.WinListViewDocumentos.Bind(mDocEstructura.DameDocumentosRecientesParaInicioTorneRa(nNumeroUltimosExpedientes, EvlaRex.EstadoDeUsuario.CodigoDelegacion).Tables("documentos"))
                End If

                ' Widths must be applied before colouring, since both index columns by Columnas
                ' and the hidden columns must exist.
                Configura_Columnas()

                ColoreaDocumentosConIncidencias()

                m_pnl.WinListViewDocumentos.TabIndex = 1
                m_pnl.WinListViewDocumentos.Visible = True

                m_pnl.WinListViewDocumentos.EndUpdate()

            Catch ex As Log.LogSavedException
                m_pnl.WinListViewDocumentos.EndUpdate()
                WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
            Catch ex As Exception
                m_pnl.WinListViewDocumentos.EndUpdate()
                ' Only exceptions raised directly in this block, such as from the data call or
                ' Bind, are logged here before the message.
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
            End Try

        Catch ex As Exception

        Finally
            mDocEstructura = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Configura la cabecera del listview principal  que contiene los documentos.
    ''' </summary>
    Private Sub Configura_Columnas()
        ' Width 0 hides the columns that carry ids and flags read elsewhere: id_expediente and
        ' id_documento for opening a document, enviocompleto, preparado, Incidencias and
        ' EstadoTecnico for icons and colour. The eight visible widths add up to 797 pixels (70 +
        ' 60 + 105 + 153 + 153 + 118 + 78 + 60). A list with fewer than 17 columns throws on the
        ' first missing index, which is logged and rethrown.
        Try
            With m_pnl.WinListViewDocumentos
                .Columns(Columnas.Fecha_Entrada).Width = 70
                .Columns(Columnas.Fecha_visado).Width = 60
                .Columns(Columnas.Documento_Codigo).Width = 105
                .Columns(Columnas.Titulo_Expediente).Width = 153
                .Columns(Columnas.Titulo_Documento).Width = 153
                .Columns(Columnas.Encargante).Width = 118
                .Columns(Columnas.Ubicacion).Width = 78
                .Columns(Columnas.id_expediente).Width = 0
                .Columns(Columnas.id_documento).Width = 0
                .Columns(Columnas.Id_Objeto_Unico_WorkFlow).Width = 0
                .Columns(Columnas.enviocompleto).Width = 0
                .Columns(Columnas.preparado).Width = 0
                .Columns(Columnas.Ultima_Modificacion_Fecha).Width = 0
                .Columns(Columnas.Incidencias).Width = 0
                .Columns(Columnas.EstadoTecnico).Width = 0
                .Columns(Columnas.enviocompleto).Width = 0

                .Columns(Columnas.Expediente_Codigo_Estudio).Width = 60
                .Columns(Columnas.Antecedente).Width = 0
            End With
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

    End Sub

    ''' <summary>
    ''' For each item it rewrites both date cells as dd/MM/yy, turns the item red when it has
    ''' incidents, and sets its icon from the workflow state. The date rewrite and the colour are
    ''' outside the inner Try, so a date text that CDate cannot parse aborts the whole loop, is
    ''' logged and rethrown, and later items keep their raw text.
    ''' </summary>
    Private Sub ColoreaDocumentosConIncidencias()
        Dim pRojo As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 0, 0)
        Try
            If Not m_pnl.WinListViewDocumentos Is Nothing Then

                With m_pnl.WinListViewDocumentos

                    Dim L As Integer
                    For L = 0 To .Items.Count - 1

                        If .Items(L).SubItems(Columnas.Fecha_Entrada).Text <> "" Then
                            ' CDate parses the cell text with the current culture; day 5 and month
                            ' 3 become "05/03/" followed by the last two digits of the four-digit
                            ' year.
                            .Items(L).SubItems(Columnas.Fecha_Entrada).Text = CDate(.Items(L).SubItems(Columnas.Fecha_Entrada).Text).Day.ToString("00") & "/" & CDate(.Items(L).SubItems(Columnas.Fecha_Entrada).Text).Month.ToString("00") & "/" & CDate(.Items(L).SubItems(Columnas.Fecha_Entrada).Text).Year.ToString.Substring(2)
                        End If

                        If .Items(L).SubItems(Columnas.Fecha_visado).Text <> "" Then
                            .Items(L).SubItems(Columnas.Fecha_visado).Text = CDate(.Items(L).SubItems(Columnas.Fecha_visado).Text).Day.ToString("00") & "/" & CDate(.Items(L).SubItems(Columnas.Fecha_visado).Text).Month.ToString("00") & "/" & CDate(.Items(L).SubItems(Columnas.Fecha_visado).Text).Year.ToString.Substring(2)
                        End If

                        ' Any text other than "0", including an empty cell, turns the whole row
                        ' red.
                        If .Items(L).SubItems(Columnas.Incidencias).Text <> "0" Then .Items(L).ForeColor = pRojo

                        ' Icon selection for one item is guarded on its own, so a failure leaves
                        ' that item's previous icon and the loop goes on with the next item.
                        Try
                            'iconos del listview
                            If .Items(L).SubItems(Columnas.Fecha_visado).Text = "" Then 'no esta visado 
                                ' The cell text is compared with the numeric workflow state
                                ' values, so it must hold the state number. For an item without a
                                ' visa date: PendienteModificacionTecnica gives index 4 when
                                ' enviocompleto is 1, else 3; AprobadoTecnico gives 8 or 1; any
                                ' other state gives 0 or 1.
                                Select Case .Items(L).SubItems(Columnas.EstadoTecnico).Text
                                    Case ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.PendienteModificacionTecnica
                                        If .Items(L).SubItems(Columnas.enviocompleto).Text = 1 Then
                                            .Items(L).ImageIndex = INDEX_imgIconoDocumentoRetenidoEnvioCerrado
                                        Else
                                            .Items(L).ImageIndex = INDEX_imgIconoDocumentoRetenidoEnvioAbierto
                                        End If

                                    Case ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.AprobadoTecnico
                                        If .Items(L).SubItems(Columnas.enviocompleto).Text = 1 Then
                                            .Items(L).ImageIndex = INDEX_imgIconoDocumentoCorregidoEnvioCerradoBmp
                                        Else
                                            .Items(L).ImageIndex = INDEX_imgIconoDocumentoEditable
                                        End If

                                    Case Else
                                        If .Items(L).SubItems(Columnas.enviocompleto).Text = 1 Then
                                            .Items(L).ImageIndex = INDEX_imgIconoDocumentoNoEditable
                                        Else
                                            .Items(L).ImageIndex = INDEX_imgIconoDocumentoEditable
                                        End If

                                End Select
                            Else
                                ' For an item with a visa date, PreparadoParaRetirar in the
                                ' preparado column gives index 6 and Retirado gives index 7; a
                                ' value matching no Case leaves the item's image index unchanged.
                                Select Case .Items(L).SubItems(Columnas.preparado).Text
                                    Case ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.PreparadoParaRetirar
                                        .Items(L).ImageIndex = INDEX_imgIconoDocumentoPreparadoParaRetirar
                                    Case ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Retirado
                                        .Items(L).ImageIndex = INDEX_imgIconoDocumentoRetirado
                                    Case ""
                                        .Items(L).ImageIndex = INDEX_imgIconoDocumentoVisado
                                End Select
                            End If

                        Catch ex As Exception

                        End Try
                    Next
                End With

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        End Try

    End Sub

    ''' <summary>
    ''' Loads the nine list view icons in the order the INDEX_ constants expect (the trailing
    ''' comments give each position). A failure stops at that point and is swallowed, so indexes
    ''' from there on have no image. Calling it again would append copies at 9 to 17 and leave 0 to
    ''' 8 as they are.
    ''' </summary>
    Private Sub InicializaImagenesListView()

        Try

            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoNoEditable"))  ' 0
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoEditable"))  ' 1
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoBmp"))  ' 2
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioAbiertoBmp"))  ' 3
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioCerradoBmp"))  ' 4
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoVisadoBmp"))  ' 5
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoPreparadoParaRetirarBmp"))  ' 6
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetiradoBmp"))  ' 7
            m_pnl.ImageListDocumentos.Images.Add(Resources.ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoEnvioCerradoBmp"))  ' 8

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Opens the selected document inside its expediente: both ids come from the hidden columns of
    ''' the first selected item. Only id_expediente is checked with IsNumeric; an id_documento that
    ''' does not convert throws and is logged and rethrown as LogSavedException. With no items, no
    ''' selection or a non-numeric expediente id, the panel is only repainted.
    ''' </summary>
    Friend Sub WinListViewDocumentos_ItemDblClick()
        Try

            If m_pnl.WinListViewDocumentos.Items.Count > 0 AndAlso _
                         m_pnl.WinListViewDocumentos.SelectedItems.Count > 0 AndAlso _
                        IsNumeric(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_expediente).Text) Then

                Dim nIdExpediente As Integer
                Dim nIdDocumento As Integer


                nIdExpediente = CType(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_expediente).Text, Integer)
                nIdDocumento = CType(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_documento).Text, Integer)

                m_pnl.Cursor = Cursors.WaitCursor

                Dim form As TorneRa.RegistroDocumental.FormEstructuraDocumental
                form = New TorneRa.RegistroDocumental.FormEstructuraDocumental(nIdExpediente, nIdDocumento)

                ' The wait cursor set above stays until OnFormShow returns, and the Finally puts
                ' back the default cursor on every path.
                m_pnl.OnFormShow(form, True)

            Else
                m_pnl.Refresh()
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        Finally
            m_pnl.Cursor = Cursors.Default


        End Try

    End Sub

    ''' <summary>
    ''' Same behaviour as WinListViewDocumentos_ItemDblClick, but it opens the document only on
    ''' Enter; every other key, and Enter without a valid selection, just repaints the panel.
    ''' </summary>
    Friend Sub WinListViewDocumentos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try

            If e.KeyCode = Windows.Forms.Keys.Enter AndAlso _
               m_pnl.WinListViewDocumentos.Items.Count > 0 AndAlso _
               m_pnl.WinListViewDocumentos.SelectedItems.Count > 0 AndAlso _
               IsNumeric(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_expediente).Text) Then

                Dim nIdExpediente As Integer
                Dim nIdDocumento As Integer


                nIdExpediente = CType(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_expediente).Text, Integer)
                m_pnl.Cursor = Cursors.WaitCursor

                nIdDocumento = CType(m_pnl.WinListViewDocumentos.Items(m_pnl.WinListViewDocumentos.SelectedItems(0).Index).SubItems(Columnas.id_documento).Text, Integer)


                Dim form As TorneRa.RegistroDocumental.FormEstructuraDocumental
                form = New TorneRa.RegistroDocumental.FormEstructuraDocumental(nIdExpediente, nIdDocumento)

                m_pnl.OnFormShow(form, True)


            Else
                m_pnl.Refresh()
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception 'Para cualquier otro caso
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException() 'No se qu그ere guardar m꼀 si no se va a devolver un control con el nombre del error que s퀀 se ha guardado en el log
        Finally

            ' Runs on every path, including after a form was opened and after an exception.
            m_pnl.Cursor = Cursors.Default

        End Try
    End Sub

#End Region

#End Region '"PanelInicio"


End Class

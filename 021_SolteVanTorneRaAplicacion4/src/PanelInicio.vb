' Shows a start panel with a list of recent documents, link labels, a manual link and a legend,
' and hands most of the filling work to a PanelInicioCode helper that it builds in its
' constructor. A reload clears the dynamic controls first and rebuilds them only when
' bDatosPropietarioIntroducidos is set; the list view is created on the first such rebuild and
' kept afterwards. HabilitarExpedientesRecientes enables or disables the other child controls and
' stores a flag that gates the list view's double-click and KeyDown forwarding. Public entry
' points log unexpected exceptions and show the default error, while the Friend helpers log and
' rethrow LogSavedException for their callers to report.
Option Strict On
Option Explicit On
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.Log

Imports Gui.Forms

Partial Public Class PanelInicio
    Inherits WinPanel
    Implements IResourceKeys

    '*****************************************************************************************************************************
    '* Objeto asociado al panel
    '***************************************************************************************************************************

    Dim m_pnlCode As PanelInicioCode

    '*****************************************************************************************************************************
    '* Controles del Formulario
    '***************************************************************************************************************************
    Friend WithEvents WinListViewDocumentos As Gui.Forms.WinListView
    ''' <summary>
    ''' Set from outside this class; while it is False, a reload only removes the dynamic controls
    ''' and hides the background image, so the panel shows no document list.
    ''' </summary>
    Friend bDatosPropietarioIntroducidos As Boolean

    ''' <summary>
    ''' Holds the last value given to HabilitarExpedientesRecientes and starts as False, so list
    ''' view double-clicks and key presses are ignored until enabling is called with True.
    ''' </summary>
    Private m_bTipoDeHabilitacion As Boolean

    '*****************************************************************************************************************************
    '* Eventos
    '***************************************************************************************************************************

    ' Evento que es emitido para indicar que el formulario ha sido mostrado
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    Public Sub New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        ' The helper is given this panel, so it is built after InitializeComponent has created the
        ' designer controls.
        m_pnlCode = New PanelInicioCode(Me)
        SetResourceKeys()
    End Sub

    '////////////////////////////////////////////////////////////////////////////////////
    ' Nombre del Metodo: SetResourceKeys
    ' Fecha de Creacion: 15/07/07
    '////////////////////////////////////////////////////////////////////////////////////
    '   DESCRIPCION:
    '   Asigna las ResourceKeys a los controles.
    '////////////////////////////////////////////////////////////////////////////////////
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        'Carga de las ResourcesKeys
        labelTexto.ResourceKeyForText = "TextUltimosDocumentos"

        'Carga de las ResourcesKeys para las imagenes
        imgFondo.ResourceKeyForImage = "imgRellenoDerechaEstudio"
        ' LabelExplicacion and Labeliconos use the same key, so both show the same resource text.
        LabelExplicacion.ResourceKeyForText = "TextVacio"
        labelNota.ResourceKeyForText = "TextNotasPanelInicio"
        Labeliconos.ResourceKeyForText = "TextVacio"

    End Sub

    '////////////////////////////////////////////////////////////////////////////////////
    ' Nombre del Metodo: RecargarExpedientesRecientes
    ' Fecha de Creacion: 10/10/06
    '////////////////////////////////////////////////////////////////////////////////////
    Public Sub RecargarExpedientesRecientes()
        Try
            ' Plain reload: bChangeLanguage is False, so the data step below receives True.
            RecargarExpedientesRecientes(False)
        Catch le As LogSavedException
            ' LogSavedException means the error was already logged, so only the message is shown;
            ' any other exception is logged remotely first.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try

    End Sub

    '////////////////////////////////////////////////////////////////////////////////////
    ' Nombre del Metodo: RecargarExpedientesRecientes
    ' Fecha de Creacion: 10/10/06
    '////////////////////////////////////////////////////////////////////////////////////
    Public Sub RecargarExpedientesRecientes(ByVal bChangeLanguage As Boolean)
        Try
            'Ocultamos el listado mientras carga para evitar parpadeos.
            Me.SuspendLayout()
            imgFondo.Visible = False
            ' Removal runs before the flag check, so a reload with the flag unset still empties
            ' the panel of its dynamic link labels and pictures.
            m_pnlCode.EliminarControlesWinLinkLabelWinPictureBox()
            If bDatosPropietarioIntroducidos Then
                m_pnlCode.CargarLinkLabels()
                ' Creates the list view on the first reload so that it exists before the data step
                ' that follows.
                Me.InicializarListaDocumentosRecientes()
                ' The flag is inverted: a language-change reload passes True and the helper gets
                ' False, while a plain reload gives the helper True.
                m_pnlCode.InicializarDatosListView(Not bChangeLanguage)
                m_pnlCode.CargarLinkLabelManual()
                m_pnlCode.CargarLeyenda()
            End If
            Me.ResumeLayout()

        Catch ls As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try

    End Sub

    '////////////////////////////////////////////////////////////////////////////////////
    ' Nombre del Metodo: OnFormShow
    ' Fecha de Creacion: 04/10/06
    '////////////////////////////////////////////////////////////////////////////////////
    '   Descripcion:
    '   Metodo que se ejecuta una vez que carga un formulario de la aplicacion.
    '////////////////////////////////////////////////////////////////////////////////////

    Friend Sub OnFormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
        Try
            ' Any exception thrown by a FormShow handler is caught here and reported instead of
            ' reaching the caller.
            RaiseEvent FormShow(frm, bTieneHijos)
        Catch le As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try

    End Sub

    '////////////////////////////////////////////////////////////////////////////////////
    ' Nombre del Metodo: HabilitarExpedientesRecientes
    ' Fecha de Creacion: 03/10/06
    '////////////////////////////////////////////////////////////////////////////////////
    '   Descripcion: Ese metodo sirve para activar/desactivar todos los elementos de un 
    '   Bloque de Informaciopn. Idealmente, para una mejor reutilizacion, el nombre
    '   podria ser 'HabilitarControlesBloqueInformacion'
    '////////////////////////////////////////////////////////////////////////////////////
    Friend Sub HabilitarExpedientesRecientes(ByVal bTipoDeHabilitacion As Boolean)

        Try
            ' The flag is stored before the loop, so the list view handlers follow the new state
            ' even if changing a control fails.
            m_bTipoDeHabilitacion = bTipoDeHabilitacion
            ' The loop starts at index 1, so the control at index 0 is never changed; with five
            ' child controls only indexes 1 to 4 are toggled.
            For nIndice As Integer = 1 To Me.Controls.Count - 1
                ' The list view is matched by name and left enabled; its double-click and KeyDown
                ' are gated by m_bTipoDeHabilitacion instead.
                If Me.Controls.Item(nIndice).Name <> "WinListViewDocumentos" Then
                    Me.Controls.Item(nIndice).Enabled = bTipoDeHabilitacion
                End If
            Next
        Catch le As LogSavedException
            Throw le
        Catch ex As Exception
            ' Rethrowing as LogSavedException tells callers the error is already logged, so they
            ' only show a message.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub EliminarLinkLabels()

        Try
            ' Runs backwards because disposing a control removes it from Controls and shifts later
            ' indexes; going forwards would skip the control after each removed one.
            For nIndice As Integer = Me.Controls.Count - 1 To 1 Step -1
                ' Matches the exact runtime type name, so a class derived from WinLinkLabel under
                ' another name is not removed.
                If Me.Controls.Item(nIndice).GetType.Name = "WinLinkLabel" Then
                    Me.Controls.Item(nIndice).Dispose()
                End If

            Next

        Catch le As LogSavedException
            Throw le
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#Region " INICIALIZAR LISTA DOCUMENTOS RECIENTES "

    '//////////////////////////////////////////////////////////////////////////
    ' Nombre del Metodo: InicializarListaDocumentosRecientes
    ' Fecha de Creacion: 18/10/2006
    '--------------------------------------------------------------------------
    ' Fecha de Modificacion: 05/10/2007
    ' Motivo de la modificacion: Nuevo comportamiento
    '//////////////////////////////////////////////////////////////////////////
    '   DESCRIPCION: 
    ' Realiza el diseño e inicialización de los documentos recientes del usuario
    '//////////////////////////////////////////////////////////////////////////
    Friend Sub InicializarListaDocumentosRecientes()

        Dim dException As Exception

        ' Any exception here is caught and kept in dException and not rethrown, so the reload
        ' carries on with the helper steps.
        Try
            'labelTexto
            labelTexto.Left = 14
            labelTexto.Top = 70
            labelTexto.Visible = True
            ' The user's label colour is kept as a string and converted to a Color here.
            labelTexto.ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)

            '--ListaDocumentosRecientes (WinListView1)
            If WinListViewDocumentos Is Nothing Then

                WinListViewDocumentos = New Gui.Forms.WinListView
                WinListViewDocumentos.AllowColumnReorder = True
                WinListViewDocumentos.AutoArrange = False
                WinListViewDocumentos.BackColor = System.Drawing.Color.White
                WinListViewDocumentos.Cursor = System.Windows.Forms.Cursors.Default

                WinListViewDocumentos.FullRowSelect = True
                WinListViewDocumentos.HoverSelection = True
                WinListViewDocumentos.Location = New System.Drawing.Point(10, 90)
                WinListViewDocumentos.Name = "WinListViewDocumentos"
                WinListViewDocumentos.ResourceKeyForToolTip = Nothing
                WinListViewDocumentos.ShowHandCursor = True
                WinListViewDocumentos.Size = New System.Drawing.Size(805, 200)
                WinListViewDocumentos.View = System.Windows.Forms.View.Details

                WinListViewDocumentos.Font = New System.Drawing.Font("Tahoma", 8.0!)

                WinListViewDocumentos.UseCompatibleStateImageBehavior = False
                WinListViewDocumentos.TabIndex = 0

                WinListViewDocumentos.View = System.Windows.Forms.View.Details
                ' The control is added hidden, and this method never makes it visible.
                WinListViewDocumentos.Visible = False

                Me.Controls.Add(WinListViewDocumentos)

                ' ItemDblClick is attached by hand here, while KeyDown uses Handles, which
                ' WithEvents hooks up as soon as the field is assigned above.
                AddHandler WinListViewDocumentos.ItemDblClick, AddressOf WinListViewDocumentos_ItemDblClick

            End If
        Catch ex As Exception
            dException = ex
        Finally
        End Try

    End Sub

#End Region

    Private Sub WinListViewDocumentos_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList)
        Try
            ' If this check fails, the double-click does nothing, whatever the enabling flag says.
            If Not SolteVan.EvlaRex.RegistroDocumental.Utilidades.ComprobarNuevasTablasTipos() Then
                Return
            End If

            If m_bTipoDeHabilitacion Then
                m_pnlCode.WinListViewDocumentos_ItemDblClick()
            End If
        Catch le As LogSavedException
            ' Unlike the reload methods, this shows the exception message along with the default
            ' error.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, le.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    '////////////////////////////////////////////////////////////////////////////////////
    ' Nombre del Metodo: WinListViewDocumentos_KeyDown
    ' Fecha de Creacion: 23/10/2006
    '////////////////////////////////////////////////////////////////////////////////////
    '   DESCRIPCION:
    '   Llamada al método asociado al evento KeyDown
    '////////////////////////////////////////////////////////////////////////////////////
    Private Sub WinListViewDocumentos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles WinListViewDocumentos.KeyDown
        Try
            ' Key presses are forwarded to the helper only while the panel is enabled through
            ' HabilitarExpedientesRecientes.
            If m_bTipoDeHabilitacion Then
                m_pnlCode.WinListViewDocumentos_KeyDown(sender, e)
            End If
        Catch le As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, le.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

End Class

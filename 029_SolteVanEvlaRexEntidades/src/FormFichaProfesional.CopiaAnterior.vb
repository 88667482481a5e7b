' Code-behind for the professional record form, kept deliberately thin: almost every event,
' property and lifecycle hook forwards to a FormFichaProfesionalCode helper that CommonInit builds
' around this form. Construction must run InitializeComponent, then CommonInit, so the controls
' exist before the helper is handed the form and before the title, context menu and resource keys
' are set up through it. Each entry point uses the same error handling: a LogSavedException shows
' its own message, and any other exception is sent to the remote log before a generic error is
' shown. Search selections leave through the IBuscador event, and on close the helper is told to
' close while the child controls are disposed.
#Region "Imports"
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log

#End Region

Partial Public Class FormFichaProfesional
    Implements IResourceKeys
    Implements IContextMenuProvider
    Implements IBuscador

#Region "Evento Elementos Seleccionados"
    ''' <summary>
    ''' Raised only from LevantarElementosSeleccionados, passing through the searched entity type
    ''' and the ArrayList of chosen rows unchanged.
    ''' </summary>
    Public Event ElementosSelecionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Implements IBuscador.ElementosSelecionados
#End Region

#Region "Ctor"

    ''' <summary>
    ''' Uses -1 for both ids and an empty text for the file; what those values mean is decided by
    ''' the helper, not by this form.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Try
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call
            CommonInit(-1, -1, "")

        Catch ex As LogSavedException
            ' A LogSavedException is only displayed, with its own message; the remote-log call is
            ' kept for every other exception type.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as the parameterless constructor, but with caller-supplied file id, document
    ''' id and file text passed straight through to the helper.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, _
                   ByVal iIdDocumento As Integer, _
                   ByVal sExpediente As String)
        MyBase.New()

        Try
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call
            CommonInit(iIdExpediente, iIdDocumento, sExpediente)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Parameterless callbacks a caller can attach through the two properties below; nothing in
    ''' this class invokes them.
    ''' </summary>
    Public Delegate Sub FinalizingAction()
    Public Delegate Sub BeforeCloseAction()

#End Region

#Region "Atributos"

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Simple get/set over the stored delegate; it may be Nothing if no caller assigns it.
    ''' </summary>
    Public Property FinalizingDelegate() As FinalizingAction
        Get
            Return m_dlgFinalizingAction
        End Get
        Set(ByVal value As FinalizingAction)
            m_dlgFinalizingAction = value
        End Set
    End Property

    Public Property BeforeCloseActionDelegate() As BeforeCloseAction
        Get
            Return m_dlgBeforeCloseAction
        End Get
        Set(ByVal value As BeforeCloseAction)
            m_dlgBeforeCloseAction = value
        End Set
    End Property

#End Region

#Region "Metodos"

    ''' <summary>
    ''' The order matters: the helper must exist before EstablecerTituloSolapa and
    ''' InitWXPContextMenu, since both act through it. If helper construction throws, the later
    ''' steps are skipped and the generic error is shown.
    ''' </summary>
    Private Sub CommonInit(ByVal iIdExpediente As Integer, _
                           ByVal iIdDocumento As Integer, _
                           ByVal sExpediente As String)
        Try
            ' The helper is handed this form, so it can reach the controls built by
            ' InitializeComponent, which is why construction must not come earlier.
            m_frmfichaprofesionalCode = New FormFichaProfesionalCode(Me, iIdExpediente, iIdDocumento, sExpediente)
            m_frmfichaprofesionalCode.EstablecerTituloSolapa()

            ' Inicializamos el menu contextual
            InitWXPContextMenu()

            ' Añadimos las claves del stringtable para idioma
            SetResourceKeys()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' All load-time work, such as filling data, lives in the helper; this handler only routes the
    ''' event and reports failures.
    ''' </summary>
    Private Sub Formfichaprofesional_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_frmfichaprofesionalCode.Formfichaprofesional_Load()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Only binds each control to a string-table key; no text is assigned here. Being Public, it
    ''' can be called again, and it simply reassigns the same keys.
    ''' </summary>
    Public Sub SetResourceKeys()
        Try
            Me.WinRadioPersona.ResourceKeyForText = "TextPersona"
            Me.WinRadioOrganismo.ResourceKeyForText = "TextOrganismo"
            'Caracteristicas Profesional
            Me.WinGroupCaracteristicasEncargante.ResourceKeyForText = "TextCaracteristicasProfesional"
            Me.WinLabelTipoProfesional.ResourceKeyForText = "TextTipoProfesional"
            Me.WinLabelNumCol.ResourceKeyForText = "TextNumColegiado"
            Me.WinLabelPorcentaje.ResourceKeyForText = "TextPorcentaje"
            Me.WinCheckBoxPorcentajeEquitativo.ResourceKeyForText = "TextPorcentajeEquitativoProfesionales"

            'Datos Contacto
            Me.WinGroupDireccionTelefonoMail.ResourceKeyForText = "TextDireccionTelefonoMail"
            Me.WinLabelCalle.ResourceKeyForText = "TextColumnCalle"
            Me.WinLabelNumero.ResourceKeyForText = "TextColumnNumero"
            Me.WinLabelPiso.ResourceKeyForText = "TextColumnPiso"
            Me.WinLabelProvincia.ResourceKeyForText = "TextColumnProvincia"
            Me.WinLabelMunicipio.ResourceKeyForText = "TextColumnMunicipio"
            Me.WinLabelCodPostal.ResourceKeyForText = "TextColumnCodigo_Postal"
            Me.WinLabelTipoDomicilio.ResourceKeyForText = "TextColumnTD"
            Me.WinLabelRegion.ResourceKeyForText = "TextColumnId_Region"
            Me.WinLabelPais.ResourceKeyForText = "TextColumnPais"
            Me.WinLabelTelefono.ResourceKeyForText = "TextColumnTelefono"
            Me.WinLabelMail.ResourceKeyForText = "TextCorreoElectronico"

            'Los botones Anadir y Cancelar
            Me.WinButtonAceptar.ResourceKeyForText = "TextAnadir"
            Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' The base class handles the language change first, then the helper applies its own changes,
    ''' so the helper's work runs after the base has finished.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            m_frmfichaprofesionalCode.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the helper's TituloSolapa, set during CommonInit. If the read throws, the error is
    ''' shown and the property returns Nothing, the default of the implicit return variable.
    ''' </summary>
    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Try
                FormTitle = m_frmfichaprofesionalCode.TituloSolapa
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Exposes the WXPcontextMenuGroup panel through IContextMenuProvider, so the context menu is
    ''' built on that panel.
    ''' </summary>
    ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Try
                WinContextMenu = Me.WXPcontextMenuGroup
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Overridable, so a derived form can replace the menu setup; CommonInit calls it through
    ''' normal virtual dispatch.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()
        Try
            m_frmfichaprofesionalCode.InitWXPContextMenu()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Both radio buttons call the same helper method with no arguments, so the helper must work
    ''' out the Persona/Organismo choice from the controls themselves, not from which button raised
    ''' the event.
    ''' </summary>
    Private Sub WinRadioPersona_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinRadioPersona.CheckedChanged
        Try
            m_frmfichaprofesionalCode.WinRadiosCheckedChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub WinRadioOrganismo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinRadioOrganismo.CheckedChanged
        Try
            m_frmfichaprofesionalCode.WinRadiosCheckedChanged()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            m_frmfichaprofesionalCode.WinButtonAceptar_Click()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the helper's FormShow event, so the helper can ask for another form to be shown
    ''' through this form's OnFormShow, passing the form and the child flag unchanged.
    ''' </summary>
    Private Sub m_frmfichaprofesionalCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmfichaprofesionalCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

	''' <summary>
	''' Forwards every argument of the quick search result unchanged: the result table, the result
	''' count, the basic columns, the filter text and the ordering column and direction.
	''' </summary>
	Private Sub PanelBusquedaSencillaProfesionales_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, _
                                                                         ByVal iCuentaResultados As Integer, _
                                                                         ByVal dColumnasBasicas As System.Collections.ArrayList, _
                                                                         ByVal sFiltro As String, _
                                                                         ByVal iOrderingColumn As Integer, _
                                                                         ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering) Handles PanelBusquedaSencillaProfesionales.ResultadosDisponibles
		Try
            m_frmfichaprofesionalCode.PanelBusquedaSencillaProfesionales_ResultadosDisponibles(dTablaResultados, iCuentaResultados, dColumnasBasicas, sFiltro, iOrderingColumn, iOrderingDirection)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
	End Sub

	''' <summary>
	''' The sender and event args are passed through, so the helper can read which combo changed and
	''' its new value.
	''' </summary>
	Private Sub WinComboPais_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinComboPais.SelectedIndexChanged
		Try
            m_frmfichaprofesionalCode.WinComboPais_SelectedIndexChanged(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
	End Sub


	Private Sub WinComboRegion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinComboRegion.SelectedIndexChanged
		Try
            m_frmfichaprofesionalCode.WinComboRegion_SelectedIndexChanged(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
	End Sub


	''' <summary>
	''' Unlike the other combo handlers, this one adds sender and e as text to the remote log entry
	''' for extra context.
	''' </summary>
	Private Sub WinComboProvincia_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinComboProvincia.SelectedIndexChanged
		Try
            m_frmfichaprofesionalCode.WinComboProvincia_SelectedIndexChanged(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, e.ToString)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
	End Sub


	''' <summary>
	''' Passes the entity code requested by the quick search panel, so the helper can open the
	''' matching advanced search.
	''' </summary>
	Private Sub PanelBusquedaSencillaProfesionales_MostrarBusquedaAvanzada(ByVal iEntidad As Integer) Handles PanelBusquedaSencillaProfesionales.MostrarBusquedaAvanzada
		Try
			m_frmfichaprofesionalCode.PanelBusquedaSencillaProfesionales_MostrarBusquedaAvanzada(iEntidad)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
	End Sub

	Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
		Try
            m_frmfichaprofesionalCode.WinButtonCancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

	''' <summary>
	''' The key event args are not forwarded; the helper is called on every key release in the phone
	''' box and works from the control's current content.
	''' </summary>
	Private Sub WinTextBoxTelefono_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles WinTextBoxTelefono.KeyUp
		Try
            m_frmfichaprofesionalCode.WinTextBoxTelefono_KeyUp()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
	End Sub

	''' <summary>
	''' Same pattern as the phone box: called on every key release, with no key information passed
	''' on.
	''' </summary>
	Private Sub WinTextBoxMail_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles WinTextBoxMail.KeyUp
		Try
            m_frmfichaprofesionalCode.WinTextBoxMail_KeyUp()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

	''' <summary>
	''' Routes the photo click from the person data control to the helper.
	''' </summary>
	Private Sub ucDatosPersona_FotoClick() Handles ucDatosPersona.FotoClick
		Try
            m_frmfichaprofesionalCode.ucdatospersona_FotoClick()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


	''' <summary>
	''' Checks for the helper first, because CheckedChanged can fire during InitializeComponent,
	''' before CommonInit has created the helper.
	''' </summary>
	Private Sub WinCheckBoxPorcentajeEquitativo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinCheckBoxPorcentajeEquitativo.CheckedChanged
		Try
			If Not m_frmfichaprofesionalCode Is Nothing Then
				m_frmfichaprofesionalCode.WinCheckBoxPorcentajeCheckedChanged()
			End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
	End Sub
#End Region

#Region "Cargar Elementos Seleccionados"
    ''' <summary>
    ''' Friend access with the IBuscador implementation lets search code hand back selected rows.
    ''' RaiseEvent runs subscribers synchronously, so an exception in a subscriber is caught and
    ''' reported here.
    ''' </summary>
    Friend Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, _
                                              ByVal DataRowsCollection As System.Collections.ArrayList) Implements IBuscador.LevantarElementosSeleccionados
        Try
            RaiseEvent ElementosSelecionados(iEntidadBuscada, DataRowsCollection)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

	''' <summary>
	''' Passes sender and link event args to the helper's menu action for viewing the files related
	''' to the municipality.
	''' </summary>
	Private Sub LabelNumeroExpedientesMunicipio_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
		Try
			m_frmfichaprofesionalCode.MenuVerExpedientesEncarganteMunicipio(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
	End Sub


	''' <summary>
	''' On close, the helper is told to release its own state through CerrarForm.
	''' </summary>
	Private Sub Formfichaprofesional_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
		Try
			m_frmfichaprofesionalCode.CerrarForm()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
	End Sub

    ''' <summary>
    ''' Disposes the child controls of both data user controls and then the form's own controls.
    ''' Failures are logged without a message box, and a LogSavedException is swallowed silently.
    ''' </summary>
    Private Sub FormFicha_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        Try
            Dim _ctrl As Control, _it As IEnumerator

            ' The loop runs over an ArrayList copy because disposing a control removes it from its
            ' parent's Controls collection, which would break enumeration of the live collection.
            For Each _ctrl In New System.Collections.ArrayList(Me.ucDatosOrganismo.Controls)
                If Not _ctrl Is Nothing Then
                    _ctrl.Dispose()
                    ' Clearing the loop variable only drops this local reference; the disposal
                    ' itself is done by Dispose.
                    _ctrl = Nothing
                End If
            Next

            For Each _ctrl In New System.Collections.ArrayList(Me.ucDatosPersona.Controls)
                If Not _ctrl Is Nothing Then
                    _ctrl.Dispose()
                    _ctrl = Nothing
                End If
            Next


            ' Same snapshot approach as the loops above, using an explicit enumerator over a copy
            ' of the form's Controls.
            _it = New System.Collections.ArrayList(Me.Controls).GetEnumerator
            While _it.MoveNext
                _ctrl = _it.Current
                If Not _ctrl Is Nothing Then
                    _ctrl.Dispose()
                    _ctrl = Nothing
                End If
            End While

        Catch LogEx As LogSavedException

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A null selection leaves the fields as they are. Procurador switches street, postcode and
    ''' mail to Seleccion mode and shows the registration number; any other type switches those
    ''' fields to Rejilla and hides the number.
    ''' </summary>
    Private Sub WinComboTipoProfesional_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinComboTipoProfesional.SelectedIndexChanged
        Try
            If Not Me.WinComboTipoProfesional.SelectedValue Is Nothing Then
                If Me.WinComboTipoProfesional.SelectedValue = ComponentesDeServidor.Constantes.TiposProfesionales.Procurador Then
                    Me.WinTextBoxCalle.CurrentEditionMode = Gui.EditionModes.Seleccion
                    Me.WinTextBoxCodPostal.CurrentEditionMode = Gui.EditionModes.Seleccion
                    Me.WinTextBoxMail.CurrentEditionMode = Gui.EditionModes.Seleccion
                    Me.WinTextBoxNumCol.Visible = True
                    Me.WinLabelNumCol.Visible = True
                Else
                    Me.WinTextBoxCalle.CurrentEditionMode = Gui.EditionModes.Rejilla
                    Me.WinTextBoxCodPostal.CurrentEditionMode = Gui.EditionModes.Rejilla
                    Me.WinTextBoxMail.CurrentEditionMode = Gui.EditionModes.Rejilla
                    Me.WinLabelNumCol.Visible = False
                    Me.WinTextBoxNumCol.Visible = False

                End If
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class

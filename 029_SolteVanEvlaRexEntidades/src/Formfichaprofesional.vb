' Drives the window for a professional's record, either new or tied to an expediente and document,
' with almost all behaviour handed to a FormFichaProfesionalCode helper. The order is fixed:
' InitializeComponent builds the designer controls, then CommonInit creates the helper, sets the
' tab title, builds the context menu and assigns the resource keys. From then on, each event
' handler forwards to the matching helper method, except the professional-type combo, whose
' handler does its own work. Every handler uses the same two catches: a LogSavedException shows
' its own message, and any other exception is logged remotely before a generic error is shown. The
' helper's FormShow event is passed on to OnFormShow, and selected rows go back to the caller
' through LevantarElementosSeleccionados and the ElementosSelecionados event.
Imports Generic.Resources
Imports System.ComponentModel

#Region " Imports de la Aplicación "
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad

Imports Generic.Log
Imports Generic.Log.Client
Imports Gui
Imports Gui.Forms

Imports Generic.ServiceComponents
#End Region

''' <summary>
''' The form implements IBuscador so that a caller that opened it to pick professionals can
''' subscribe to ElementosSelecionados and receive the chosen rows.
''' </summary>
Public Class Formfichaprofesional
    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider
    Implements IBuscador


#Region " Atributos "

    ''' <summary>
    ''' Declared WithEvents so m_frmfichaprofesionalCode_FormShow can handle the helper's FormShow
    ''' event. It is Nothing until CommonInit assigns it, and stays Nothing if the helper's
    ''' constructor throws, because the catch blocks there do not rethrow.
    ''' </summary>
    Private WithEvents m_frmfichaprofesionalCode As FormFichaProfesionalCode

    ' Eventos
    ''' <summary>Evento lanzado cuando se han de devolver los elementos seleccionados cuando este form ha sido llamado para seleccionar
    ''' profesionales desde la FichaEncargante.</summary>
    Public Event ElementosSelecionados(ByVal iEntidadBuscada As TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList) Implements IBuscador.ElementosSelecionados

    ' Delegados predeterminados
    Friend m_dlgFinalizingAction As FinalizingAction
    ''' <summary>
    ''' Both delegate fields are Friend, so other code in the assembly can read them. This form only
    ''' stores what the two public properties set and does not invoke them itself.
    ''' </summary>
    Friend m_dlgBeforeCloseAction As BeforeCloseAction

#End Region

#Region " Propiedades "

    ''' <summary>
    ''' Protected Friend, so code in the same assembly can assign the group. WinContextMenu returns
    ''' this field as it is, so it stays Nothing until something sets it.
    ''' </summary>
    Protected Friend WXPcontextMenuGroup As WinXPContextMenuGroup
    Protected Friend WithEvents WinMenuLimpiarForm As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuExpedientesEncarganteMunicipio As Gui.Forms.WinXPContextMenuItem
#End Region

#Region " Constructor "

    ''' <summary>
    ''' The parameterless constructor passes -1 for both ids and an empty string for the expediente
    ''' text to CommonInit. The helper therefore receives these values instead of real expediente
    ''' and document identifiers.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Exceptions are shown to the user and not rethrown, so the caller always receives a form
        ' object. If the helper could not be built, that form is only partly initialised.
        Try
            'Esta llamada es exigida por el Diseñador de Windows Forms.
            InitializeComponent()

            'Añada cualquier inicialización después de la llamada a InitializeComponent()
            CommonInit(-1, -1, "")

        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The identifiers and the expediente text go to the helper unchanged. This form keeps no copy
    ''' of them.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpediente As String)
        MyBase.New()

        Try
            'Esta llamada es exigida por el Diseñador de Windows Forms.
            InitializeComponent()

            'Añada cualquier inicialización después de la llamada a InitializeComponent()
            CommonInit(iIdExpediente, iIdDocumento, sExpediente)
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region " Delegates públicos para control externo "

    ''' <summary>
    ''' A plain get/set over m_dlgFinalizingAction. Setting Nothing clears it, and the setter
    ''' performs no checks.
    ''' </summary>
    Public Property FinalizingDelegate() As FinalizingAction
        Get
            Return Me.m_dlgFinalizingAction
        End Get
        Set(ByVal Value As FinalizingAction)
            Me.m_dlgFinalizingAction = Value
        End Set
    End Property

    ''' <summary>
    ''' A plain get/set over m_dlgBeforeCloseAction, with the same behaviour as FinalizingDelegate.
    ''' </summary>
    Public Property BeforeCloseActionDelegate() As BeforeCloseAction
        Get
            Return Me.m_dlgBeforeCloseAction
        End Get
        Set(ByVal Value As BeforeCloseAction)
            Me.m_dlgBeforeCloseAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Both delegate types take no arguments and return nothing. Any data they need has to be
    ''' captured by the target method.
    ''' </summary>
    Public Delegate Sub FinalizingAction()
    Public Delegate Sub BeforeCloseAction()

#End Region

#Region " Métodos "

#Region " Inicialización de los controles "

    ''' <summary>
    ''' The order matters: the helper must exist before EstablecerTituloSolapa and
    ''' InitWXPContextMenu are called on it. SetResourceKeys runs last, after the menu is built. If
    ''' any step throws, the remaining steps are skipped and the error is shown.
    ''' </summary>
    Private Sub CommonInit(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpediente As String)
        Try

            m_frmfichaprofesionalCode = New FormFichaProfesionalCode(Me, iIdExpediente, iIdDocumento, sExpediente)

            '*************************
            ' Establecer el texto de este formulario en la solapa or la ventana padre
            Me.m_frmfichaprofesionalCode.EstablecerTituloSolapa()
            '*************************

            'Inicialización del menú contextual (y su population)
            InitWXPContextMenu()

            ' Establecer las ResourceKeys de los controles del diseñador
            SetResourceKeys()

        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The Load work lives entirely in the helper. If the helper is Nothing, the call raises an
    ''' exception, which the generic catch logs and reports.
    ''' </summary>
    Private Sub Formfichaprofesional_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.m_frmfichaprofesionalCode.Formfichaprofesional_Load()

        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Each line pairs a designer control with the resource key used to look up its text. The
    ''' accept button uses the "TextAnadir" key, not an accept text. The method is public through
    ''' IResourceKeys, so it can also be called again from outside.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try

            Me.WinRadioPersona.ResourceKeyForText = "TextPersona"
            Me.WinRadioOrganismo.ResourceKeyForText = "TextOrganismo"

            Me.WinGroupCaracteristicasEncargante.ResourceKeyForText = "TextCaracteristicasProfesional"
            Me.WinLabelTipoProfesional.ResourceKeyForText = "TextTipoProfesional"
            Me.WinLabelNumCol.ResourceKeyForText = "TextNumColegiado"
            Me.WinLabelPorcentaje.ResourceKeyForText = "TextPorcentaje"
            Me.WinCheckBoxPorcentajeEquitativo.ResourceKeyForText = "TextPorcentajeEquitativoProfesionales"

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

            Me.WinButtonAceptar.ResourceKeyForText = "TextAnadir"
            Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"

        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base class handles the language change first, then the helper receives the same
    ''' ResourcesPool for the controls it manages.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_frmfichaprofesionalCode.ChangeLanguage(oMultiLanguage)
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " Controlar el cambio de Form.Text "
    ''' <summary>
    ''' Used as the window or tab title. If reading TituloSolapa throws, the error is shown and
    ''' sTitulo is returned still unset, so the title comes back as Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Dim sTitulo As String
            Try
                sTitulo = Me.m_frmfichaprofesionalCode.TituloSolapa
            Catch elSavedException As LogSavedException
                gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
            Return sTitulo
        End Get
    End Property
#End Region

#Region " Métodos y variables para implementar el interface IContextMenuProvider "

    ''' <summary>
    ''' Returns the WXPcontextMenuGroup field for IContextMenuProvider. If the catch blocks are ever
    ''' reached, the getter ends without a Return and yields Nothing.
    ''' </summary>
    ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Try
                Return Me.WXPcontextMenuGroup
            Catch elSavedException As LogSavedException
                gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Inicialización del menú contextual (y su population)
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub InitWXPContextMenu()
        Try
            ' The method is Overridable, so a derived form can replace how the menu is built. By
            ' default, building and filling the menu is left to the helper.
            Me.m_frmfichaprofesionalCode.InitWXPContextMenu()
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Both radio buttons route to the same helper method, WinRadiosCheckedChanged. The helper
    ''' therefore works out the current choice itself instead of relying on which button raised the
    ''' event.
    ''' </summary>
    Private Sub WinRadioPersona_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles WinRadioPersona.CheckedChanged
        Try
            Me.m_frmfichaprofesionalCode.WinRadiosCheckedChanged()
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same target as the Persona radio's handler. The helper gets no sender, so it cannot tell
    ''' which button fired.
    ''' </summary>
    Private Sub WinRadioOrganismo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles WinRadioOrganismo.CheckedChanged
        Try
            Me.m_frmfichaprofesionalCode.WinRadiosCheckedChanged()
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' The accept logic lives entirely in the helper, WinButtonAceptar_Click. Its caption comes
    ''' from the "TextAnadir" resource key.
    ''' </summary>
    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            Me.m_frmfichaprofesionalCode.WinButtonAceptar_Click()
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Relays the helper's request to show another form to the base OnFormShow, with the child form
    ''' and the bTieneHijos flag passed unchanged.
    ''' </summary>
    Private Sub m_frmfichaprofesionalCode_FormShow(ByVal frm As WinForm, _
                                        ByVal bTieneHijos As Boolean) _
            Handles m_frmfichaprofesionalCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The search panel's results are forwarded unchanged: the table, the count, the basic columns,
    ''' the filter and the ordering column and direction.
    ''' </summary>
    Private Sub PanelBusquedaSencillaProfesionales_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, _
                                ByVal iCuentaResultados As Integer, _
                                ByVal dColumnasBasicas As System.Collections.ArrayList, _
                                ByVal sFiltro As String, _
                                ByVal iOrderingColumn As Integer, _
                                ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering) _
                                Handles PanelBusquedaSencillaProfesionales.ResultadosDisponibles
        Try
            Me.m_frmfichaprofesionalCode.PanelBusquedaSencillaProfesionales_ResultadosDisponibles(dTablaResultados, iCuentaResultados, _
                                                        dColumnasBasicas, sFiltro, iOrderingColumn, iOrderingDirection)
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The country combo forwards its sender and event arguments, so the helper can read the
    ''' control that changed.
    ''' </summary>
    Private Sub WinComboPais_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles WinComboPais.SelectedIndexChanged
        Try
            m_frmfichaprofesionalCode.WinComboPais_SelectedIndexChanged(sender, e)
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The region selection is forwarded the same way as the country and province combos.
    ''' </summary>
    Private Sub WinComboRegion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles WinComboRegion.SelectedIndexChanged
        Try
            Me.m_frmfichaprofesionalCode.WinComboRegion_SelectedIndexChanged(sender, e)
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The province selection is forwarded with its sender and event arguments.
    ''' </summary>
    Private Sub WinComboProvincia_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles WinComboProvincia.SelectedIndexChanged
        Try
            Me.m_frmfichaprofesionalCode.WinComboProvincia_SelectedIndexChanged(sender, e)
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            ' Unlike the other handlers, this one also passes the sender's and the event
            ' arguments' text to the remote log along with the exception.
            LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString(), e.ToString)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The panel reports the entity as an Integer, and CType turns it into TiposEntidadesBuscables.
    ''' An enum conversion does not check the range, so a value with no matching member is passed on
    ''' as it is.
    ''' </summary>
    Private Sub PanelBusquedaSencillaProfesionales_MostrarBusquedaAvanzada(ByVal iEntidad As Integer) _
            Handles PanelBusquedaSencillaProfesionales.MostrarBusquedaAvanzada
        Try
            Me.m_frmfichaprofesionalCode.PanelBusquedaSencillaProfesionales_MostrarBusquedaAvanzada(CType(iEntidad, TiposEntidadesBuscables))
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles WinButtonCancelar.Click

        Try
            Me.m_frmfichaprofesionalCode.WinButtonCancelar_Click()
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every key release in the phone box, so the helper's WinTextBoxTelefono_KeyUp is
    ''' called once per keystroke, not only when editing ends.
    ''' </summary>
    Private Sub WinTextBoxTelefono_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles WinTextBoxTelefono.KeyUp
        Try
            Me.m_frmfichaprofesionalCode.WinTextBoxTelefono_KeyUp()
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Like the phone box, this calls the helper once per key release in the mail box.
    ''' </summary>
    Private Sub WinTextBoxMail_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles WinTextBoxMail.KeyUp
        Try
            Me.m_frmfichaprofesionalCode.WinTextBoxMail_KeyUp()
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' The photo click inside the person user control is handled by the helper's
    ''' ucdatospersona_FotoClick.
    ''' </summary>
    Private Sub ucDatosPersona_FotoClick() Handles ucDatosPersona.FotoClick

        Try
            Me.m_frmfichaprofesionalCode.ucdatospersona_FotoClick()
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinCheckBoxPorcentajeEquitativo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinCheckBoxPorcentajeEquitativo.CheckedChanged
        Try
            ' This guard is needed because InitializeComponent runs before CommonInit creates the
            ' helper. If the designer sets the checkbox state, CheckedChanged fires while
            ' m_frmfichaprofesionalCode is still Nothing.
            If Me.m_frmfichaprofesionalCode Is Nothing = False Then
                Me.m_frmfichaprofesionalCode.WinCheckBoxPorcentajeCheckedChanged()
            End If
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>Método para devolver a la FichaEncargante los elementos selecionados por el usuario en el caso de que esta ficha
    ''' profesional hubiese sido invocada para seleccionar a un profesional.</summary>
    Friend Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As TiposEntidadesBuscables, _
                                            ByVal DataRowsCollection As ArrayList) Implements IBuscador.LevantarElementosSeleccionados
        Try
            ' If no caller has subscribed to ElementosSelecionados, RaiseEvent does nothing and
            ' the rows are dropped.
            RaiseEvent ElementosSelecionados(iEntidadBuscada, DataRowsCollection)
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards sender and the link event arguments to the helper's
    ''' MenuVerExpedientesEncarganteMunicipio. This is the same helper method name used for the
    ''' municipio expedientes action.
    ''' </summary>
    Private Sub LabelNumeroExpedientesMunicipio_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            Me.m_frmfichaprofesionalCode.MenuVerExpedientesEncarganteMunicipio(sender, e)
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Lets the helper run its CerrarForm step when the form closes.
    ''' </summary>
    Private Sub Formfichaprofesional_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            Me.m_frmfichaprofesionalCode.CerrarForm()
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This handles the same Closed event as Formfichaprofesional_Closed, so both run when the form
    ''' closes.
    ''' </summary>
    Private Sub FormFicha_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Each Controls collection is copied into a new ArrayList before disposing. Disposing a
        ' control removes it from its parent's collection, and enumerating the live collection at
        ' the same time would fail.
        Try
            'Liberamos los controles de usuario que tengamos u objetos complejos, con 
            'la finalidad que no se queden residentes en memoria.
            For Each ctr As Control In New ArrayList(Me.ucDatosOrganismo.Controls)
                If Not ctr Is Nothing Then
                    ctr.Dispose()
                    ctr = Nothing
                End If
            Next
            ' The person user control's children are disposed the same way as the organisation
            ' control's.
            For Each ctr As Control In New ArrayList(Me.ucDatosPersona.Controls)
                If Not ctr Is Nothing Then
                    ctr.Dispose()
                    ctr = Nothing
                End If
            Next

            ' Finally, the form's own top-level controls, including both user controls, are
            ' disposed from a snapshot copy.
            For Each ctr As Control In New ArrayList(Me.Controls)
                If Not ctr Is Nothing Then
                    ctr.Dispose()
                    ctr = Nothing
                End If
            Next

        Catch elSavedException As LogSavedException

        Catch ex As Exception
            ' Errors during disposal are logged but never shown, unlike in the other handlers, and
            ' a LogSavedException is ignored entirely.
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub


    ''' <summary>
    ''' The combo's handler does its own work instead of forwarding to the helper: it switches the
    ''' address fields between two edition modes and shows or hides the colegiado number.
    ''' </summary>
    Private Sub WinComboTipoProfesional_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinComboTipoProfesional.SelectedIndexChanged
        Try
            ' SelectedValue can be Nothing, for example while the combo has no selection or is
            ' being filled. In that case the fields keep their current modes.
            If Me.WinComboTipoProfesional.SelectedValue Is Nothing = False Then
                ' This is a late-bound comparison of SelectedValue with the enum member. When the
                ' selected value equals TiposProfesionales.Colegiado, street, postcode and mail
                ' get EditionModes.None and the number label and box become visible. Any other
                ' value sets those fields to NotMandatory and hides both.
                If Me.WinComboTipoProfesional.SelectedValue = TiposProfesionales.Colegiado Then
                    Me.WinTextBoxCalle.CurrentEditionMode = EditionModes.None
                    Me.WinTextBoxCodPostal.CurrentEditionMode = EditionModes.None
                    Me.WinTextBoxMail.CurrentEditionMode = EditionModes.None

                    Me.WinTextBoxNumCol.Visible = True
                    Me.WinLabelNumCol.Visible = True
                Else
                    Me.WinTextBoxCalle.CurrentEditionMode = EditionModes.NotMandatory
                    Me.WinTextBoxCodPostal.CurrentEditionMode = EditionModes.NotMandatory
                    Me.WinTextBoxMail.CurrentEditionMode = EditionModes.NotMandatory

                    Me.WinLabelNumCol.Visible = False
                    Me.WinTextBoxNumCol.Visible = False
                End If
            End If
        Catch elSavedException As LogSavedException
            gui.forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, elSavedException.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


End Class

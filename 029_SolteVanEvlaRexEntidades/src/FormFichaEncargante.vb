' Windows form for creating or editing an encargante (a person or an organism) linked to an
' expediente and a document. Almost all of its behavior lives in a FormFichaEncarganteCode helper,
' which CommonInit builds with this form and the ids. Control events, load, language changes and
' closing are passed on to that helper. Each handler uses the same two catches: a
' LogSavedException shows its own message, and any other exception is logged remotely and then a
' generic error is shown. Search selections are re-raised through ElementosSelecionados, and on
' close every child control is disposed.
Option Explicit On

Imports Gui
Imports Gui.Forms
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.DataManager
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.Constantes

#Region "Clase FormFichaEncargante"

''' <summary>
''' Clase que representa el núcleo de modificación de la entidad Encargante
''' </summary>
''' <remarks>IBuscador es la interface que obliga a definir un objeto ElementosSeleccionados 
''' para controlar la llegada de elementos desde formularios externos cuando se obtiene el elemento
''' buscado.</remarks>
Partial Public Class FormFichaEncargante
    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider
    Implements IBuscador

#Region "Constructores"

    ''' <summary>
    ''' Declared WithEvents, so the FormShow handler below is connected only when CommonInit assigns
    ''' this field. Any FormShow raised while the helper's constructor is still running never
    ''' reaches this form.
    ''' </summary>
    Private WithEvents m_frmFichaEncarganteCode As FormFichaEncarganteCode

    ''' <summary>
    ''' coonstructor de clase.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Because of these catches, the constructor never throws and the caller always gets an
        ' instance. CommonInit has its own catches, so errors that reach here come from
        ' InitializeComponent.
        Try
            Me.InitializeComponent()
            Me.CommonInit(-1, -1, "")
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' iIdExpediente and iIdDocumento are passed unchanged to the helper. The parameterless
    ''' constructor passes -1, -1 and an empty string through the same CommonInit path.
    ''' </summary>
    Public Sub New(iIdExpediente As Integer, iIdDocumento As Integer, sExpediente As String)
        MyBase.New()
        Try
            'InitializeComponent() llamada obligatoria en Windows Form Designer para inicializar los componentes WinLib
            Me.InitializeComponent()
            ' Must follow InitializeComponent, because CommonInit's SetResourceKeys sets
            ' properties on controls that only exist once the designer code has run.
            Me.CommonInit(iIdExpediente, iIdDocumento, sExpediente)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Eventos"
    ''' <summary>
    ''' Raised only by LevantarElementosSeleccionados, which passes the searched entity type and the
    ''' selected rows straight to subscribers.
    ''' </summary>
    Public Event ElementosSelecionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Implements IBuscador.ElementosSelecionados
#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Neither delegate type is invoked in this class. The two properties below only store and
    ''' return the assigned delegate, and setting Nothing clears it.
    ''' </summary>
    Public Delegate Sub FinalizingAction()
    Public Delegate Sub BeforeCloseAction()

    ''' <summary>
    ''' Se trata de un processor para codificar el evento que ocurre antes de comenzar el cierre de la form.
    ''' </summary>
    ''' <remarks>Para poder asignar un evento en la ventana contendora sin tener que heredar la form, hay que dar un slot 
    ''' a través de un puntero a función, que en VB es AddressOf, como si de un puntero a una función C se tratara. Ese 
    ''' puntero hay que salvarlo porque más adelante, la form tendrá que darnos un handle a la instancia, 
    ''' lo que nos permite, acto seguido, invocar al método de la instancia con el que quira indicar estoy a punto de
    ''' aceptar la solicitud de cierre. a Partir de esto nos permite hacer actuaciones condicionales
    ''' </remarks>
    Friend m_dlgFinalizingAction As FinalizingAction

    ''' <summary>
    ''' Backed by a Friend field, so code elsewhere in the assembly can read the delegate without
    ''' going through this property.
    ''' </summary>
    Public Property FinalizingDelegate() As FinalizingAction
        Get
            Return m_dlgFinalizingAction
        End Get
        Set(ByVal Value As FinalizingAction)
            m_dlgFinalizingAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the delegate exposed by BeforeCloseActionDelegate. Nothing until a caller assigns one.
    ''' </summary>
    Friend m_dlgBeforeCloseAction As BeforeCloseAction

    ''' <summary>
    ''' propiedad que da acceso a codificar justo antes de que cierre la venta para dejarla como estaba
    ''' </summary>
    Public Property BeforeCloseActionDelegate() As BeforeCloseAction
        Get
            Return m_dlgBeforeCloseAction
        End Get
        Set(ByVal Value As BeforeCloseAction)
            m_dlgBeforeCloseAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Returned by WinContextMenu. This class never assigns it, so it holds Nothing until something
    ''' else does.
    ''' </summary>
    Protected Friend WXPcontextMenuGroup As WinXPContextMenuGroup

    ''' <summary>
    ''' Returns the current value of WXPcontextMenuGroup. If an exception is caught, the getter ends
    ''' without a Return, so the property yields Nothing.
    ''' </summary>
    Public Overloads ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Try
                Return WXPcontextMenuGroup
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Finally
            End Try
        End Get
    End Property

    Protected Friend WithEvents WinMenuLimpiarForm As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuExpedientesEncarganteMunicipio As WinXPContextMenuItem

#End Region

#Region "Métodos privados"

    ''' <summary>
    ''' Setup order: the helper is created first, then the tab title is set and the context menu is
    ''' built through the helper, and finally resource keys are applied. If creating the helper
    ''' throws, the catches below run and the field stays Nothing, so later steps that use it are
    ''' skipped.
    ''' </summary>
    Private Sub CommonInit(iIdExpediente As Integer, iIdDocumento As Integer, sExpediente As String)
        Try
            ' Inicializar crach de la form 
            m_frmFichaEncarganteCode = New FormFichaEncarganteCode(Me, iIdExpediente, iIdDocumento, sExpediente)

            'Dar titulo a la solapa de la form contenedora
            m_frmFichaEncarganteCode.EstablecerTituloSolapa()

            'Crear objetos del menu contextual de la form
            Me.InitWXPContextMenu()

            'dar colores e imagenes a los controles de la form
            Me.SetResourceKeys()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Load logic is left entirely to the helper, which already holds the ids given at
    ''' construction.
    ''' </summary>
    Private Sub FormFichaEncargante_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_frmFichaEncarganteCode.FormFichaEncargante_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Métodos públicos"

    ''' <summary>
    ''' Assigns resource keys, not literal text, so each control's text comes from the active
    ''' resource pool. ChangeLanguage can then re-translate the form.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            Me.WinRadioPersona.ResourceKeyForText = "TextPersona"
            Me.WinRadioOrganismo.ResourceKeyForText = "TextOrganismo"
            Me.WinGroupCaracteristicasEncargante.ResourceKeyForText = "TextCaracteristicasEncargante"
            Me.WinLabelTipoEncargante.ResourceKeyForText = "TextTipoEncargante"
            Me.WinLabelPorcentaje.ResourceKeyForText = "TextPorcentaje"
            Me.WinCheckBoxPorcentajeEquitativo.ResourceKeyForText = "TextPorcentajeEquitativoEncargantes"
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
            ' The accept button's text resource is TextAnadir, even though the same button serves
            ' the form's accept action.
            Me.WinButtonAceptar.ResourceKeyForText = "TextAnadir"
            Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"
            Me.CheckBoxRepresentante.ResourceKeyForText = "TextRepresentando"
            ' The expedientes-per-municipality link label starts with the TextVacio key. Clicking
            ' it runs MenuVerExpedientesEncarganteMunicipio in the helper.
            Me.LabelNumeroExpedientesMunicipio.ResourceKeyForText = "TextVacio"
            Me.checkboxAvisoLPO.ResourceKeyForText = "TextAvisoLPOEncargantes"
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Atraém a form un objeto de tratameiento multilinguie
    ''' </summary>
    ''' <param name="oMultiLanguage">Objeto de tratameinto multilinguie</param>
    ''' <remarks>
    ''' Se interceptan los posibles errores
    ''' </remarks>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        ' The base form is translated first, then the helper is given the same pool for whatever
        ' it manages itself.
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_frmFichaEncarganteCode.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' The title comes from the helper's TituloSolapa. If that throws, the getter shows the error
    ''' and yields Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property FormTitle As String
        Get
            Try
                Return Me.m_frmFichaEncarganteCode.TituloSolapa
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Finally
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Overridable so a derived form can build a different menu. The default delegates menu
    ''' construction to the helper.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()
        Try
            Me.m_frmFichaEncarganteCode.InitWXPContextMenu()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Both radio handlers call the same helper method. If the two radios share a group, one switch
    ''' fires both CheckedChanged events, and the helper runs twice.
    ''' </summary>
    Private Sub WinRadioPersona_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinRadioPersona.CheckedChanged
        Try
            Me.m_frmFichaEncarganteCode.WinRadiosCheckedChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    Private Sub WinRadioOrganismo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinRadioOrganismo.CheckedChanged
        Try
            Me.m_frmFichaEncarganteCode.WinRadiosCheckedChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Accepting is handled entirely by the helper. This button is only enabled while
    ''' checkboxAvisoLPO is checked (see its handler below).
    ''' </summary>
    Private Sub WinButtonAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            Me.m_frmFichaEncarganteCode.WinButtonAceptar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Receives the helper's FormShow event and re-raises it through the base class's OnFormShow.
    ''' This is how the helper opens another form, with bTieneHijos passed through unchanged.
    ''' </summary>
    Private Sub m_frmFichaEncarganteCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_frmFichaEncarganteCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Passes the simple search panel's results, count, basic columns, filter and ordering to the
    ''' helper unchanged.
    ''' </summary>
    Private Sub PanelBusquedaSencillaEncargantes_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering) Handles PanelBusquedaSencillaEncargantes.ResultadosDisponibles
        Try
            Me.m_frmFichaEncarganteCode.PanelBusquedaSencillaEncargantes_ResultadosDisponibles(dTablaResultados, iCuentaResultados, dColumnasBasicas, sFiltro, iOrderingColumn, iOrderingDirection)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Country, region and province changes are each passed to their own helper method, along with
    ''' the original sender and event arguments.
    ''' </summary>
    Private Sub WinComboPais_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboPais.SelectedIndexChanged
        Try
            Me.m_frmFichaEncarganteCode.WinComboPais_SelectedIndexChanged(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    Private Sub WinComboRegion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboRegion.SelectedIndexChanged
        Try
            Me.m_frmFichaEncarganteCode.WinComboRegion_SelectedIndexChanged(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    Private Sub WinComboProvincia_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboProvincia.SelectedIndexChanged
        Try
            Me.m_frmFichaEncarganteCode.WinComboProvincia_SelectedIndexChanged(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Unlike the other handlers, this one adds the text forms of sender and e to the
            ' remote log entry for extra context.
            LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, e.ToString)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The panel reports the entity as a plain Integer.
    ''' </summary>
    Private Sub PanelBusquedaSencillaEncargantes_MostrarBusquedaAvanzada(ByVal iEntidad As Integer) Handles PanelBusquedaSencillaEncargantes.MostrarBusquedaAvanzada
        Try
            ' CType converts the integer to TiposEntidadesBuscables without a range check, so any
            ' integer reaches the helper as an enum value.
            Me.m_frmFichaEncarganteCode.PanelBusquedaSencillaEncargantes_MostrarBusquedaAvanzada(CType(iEntidad, SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables))
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling is left to the helper. Closing the form itself still runs the Closed handlers
    ''' below.
    ''' </summary>
    Private Sub WinButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            Me.m_frmFichaEncarganteCode.WinButtonCancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every key release in the telephone box, including navigation keys, because the key
    ''' arguments are not passed to the helper.
    ''' </summary>
    Private Sub WinTextBoxTelefono_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles WinTextBoxTelefono.KeyUp
        Try
            Me.m_frmFichaEncarganteCode.WinTextBoxTelefono_KeyUp()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub


    Private Sub WinTextBoxMail_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles WinTextBoxMail.KeyUp
        Try
            Me.m_frmFichaEncarganteCode.WinTextBoxMail_KeyUp()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' The persona user control raises FotoClick with no arguments, and this handler forwards it as
    ''' is.
    ''' </summary>
    Private Sub ucDatosPersona_FotoClick() Handles ucDatosPersona.FotoClick
        Try
            Me.m_frmFichaEncarganteCode.ucdatospersona_FotoClick()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged can fire while InitializeComponent sets the initial Checked state, before
    ''' CommonInit has created the helper.
    ''' </summary>
    Private Sub WinCheckBoxPorcentajeEquitativo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinCheckBoxPorcentajeEquitativo.CheckedChanged
        Try
            ' This check skips that early event instead of throwing a NullReferenceException.
            If Me.m_frmFichaEncarganteCode IsNot Nothing Then
                Me.m_frmFichaEncarganteCode.WinCheckBoxPorcentajeCheckedChanged()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    Private Sub CheckBoxRepresentante_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxRepresentante.CheckedChanged
        Try
            Me.m_frmFichaEncarganteCode.CheckBoxRepresentanteCheckedChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Implements IBuscador, so a search form that holds this form as its IBuscador can hand back
    ''' the chosen rows. They are re-raised unchanged to this form's subscribers.
    ''' </summary>
    Friend Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Implements IBuscador.LevantarElementosSeleccionados
        Try
            RaiseEvent ElementosSelecionados(iEntidadBuscada, DataRowsCollection)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The link label's click goes to the same helper method the context menu uses to list the
    ''' encargante's expedientes in the municipality.
    ''' </summary>
    Private Sub LabelNumeroExpedientesMunicipio_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LabelNumeroExpedientesMunicipio.LinkClicked
        Try
            Me.m_frmFichaEncarganteCode.MenuVerExpedientesEncarganteMunicipio(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' One of two handlers on MyBase.Closed. This one lets the helper release its own state, while
    ''' FormFicha_Closed disposes the controls. Each has its own catches, so a failure in one does
    ''' not stop the other.
    ''' </summary>
    Private Sub FormFichaEncargante_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            Me.m_frmFichaEncarganteCode.CerrarForm()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the accept button enabled exactly when the notice checkbox is checked. For example,
    ''' unchecking it disables Aceptar at once, and checking it again re-enables it.
    ''' </summary>
    Private Sub checkboxAvisoLPO_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkboxAvisoLPO.CheckedChanged
        Try
            WinButtonAceptar.Enabled = checkboxAvisoLPO.Checked
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Destruye los huérfanos
    ''' </summary>
    ''' <remarks>
    ''' Se interceptan los posibles errores
    ''' </remarks>
    Private Sub FormFicha_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Disposes the controls of both data user controls, then every control of the form. An
        ' exception stops the remaining disposals but shows no message, since the form is already
        ' closing.
        Dim enumerator2 As IEnumerator
        Try
            Dim child As Control
            ' Disposing a control removes it from its parent's Controls collection. Iterating over
            ' an ArrayList copy avoids changing the collection that is being walked, which would
            ' skip items or throw.
            For Each child In New System.Collections.ArrayList(Me.ucDatosOrganismo.Controls)
                If Not child Is Nothing Then
                    child.Dispose()
                    ' Only clears the loop variable. The disposed control is not otherwise
                    ' affected.
                    child = Nothing
                End If
            Next
            For Each child In New System.Collections.ArrayList(Me.ucDatosPersona.Controls)
                If Not child Is Nothing Then
                    child.Dispose()
                    child = Nothing
                End If
            Next
            ' Same snapshot technique, written with an explicit enumerator. The copy is taken
            ' after the two user controls' children have already been disposed.
            enumerator2 = New System.Collections.ArrayList(Me.Controls).GetEnumerator
            Do While enumerator2.MoveNext
                child = CType(enumerator2.Current, Control)
                If Not child Is Nothing Then
                    child.Dispose()
                    child = Nothing
                End If
            Loop
        Catch ex As LogSavedException

        Catch ex As Exception
            ' Other exceptions are logged remotely only. A LogSavedException is ignored entirely
            ' here.
            LogClient.SaveErrorInRemoteLogFile(ex)
        Finally

        End Try
    End Sub

#End Region

End Class

#End Region

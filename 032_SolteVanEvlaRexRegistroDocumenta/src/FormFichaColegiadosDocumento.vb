' Shell form for the colegiado document record. All of its logic lives in a companion
' FormFichaColegiadosDocumentoCode object. Each constructor first builds the controls, then
' CommonInit creates the companion, sets its tab title, builds the context menu and assigns
' resource keys. Most handlers only forward to the companion, wrapped in the same two-level catch:
' a LogSavedException shows its own message, and any other exception is sent to the remote log
' before a generic error is shown. The form also implements IBuscador by re-raising the selection
' event, and on close it calls the companion's CerrarForm and disposes its child controls.
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic
Imports Generic.Resources
Imports Generic.ServiceComponents.Services
Imports Generic.ServiceComponents.Utilities
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Security.Caller
Imports Gui
Imports Gui.Forms

Public Class FormFichaColegiadosDocumento
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider
    Implements IBuscador

    Private m_bFormLoad As Boolean ' Variable que indica si el formulario esta cargado

    ''' <summary>
    ''' Parameterless callback types. The form only stores instances of them; nothing in this class
    ''' invokes them.
    ''' </summary>
    Public Delegate Sub BeforeCloseAction()
    Public Delegate Sub FinalizingAction()

#Region "Propiedades"
    ''' <summary>
    ''' Raised only from LevantarElementosSeleccionados, with the searched entity type and the rows
    ''' selected in the finder.
    ''' </summary>
    Public Event ElementosSelecionados(ByVal iEntidadBuscada As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList) Implements IBuscador.ElementosSelecionados

    ''' <summary>
    ''' Friend fields behind the two properties below, so code in the same assembly can read or
    ''' replace the callbacks directly.
    ''' </summary>
    Friend m_dlgFinalizingAction As FinalizingAction
    Friend m_dlgBeforeCloseAction As BeforeCloseAction

    Public Property FinalizingDelegate() As FinalizingAction
        Get
            Return m_dlgFinalizingAction
        End Get
        Set(ByVal Value As FinalizingAction)
            m_dlgFinalizingAction = Value
        End Set
    End Property

    Public Property BeforeCloseActionDelegate() As BeforeCloseAction
        Get
            Return m_dlgBeforeCloseAction
        End Get
        Set(ByVal Value As BeforeCloseAction)
            m_dlgBeforeCloseAction = Value
        End Set
    End Property


    ''' <summary>
    ''' WithEvents lets m_frmCode_FormShow receive the companion's FormShow. It stays Nothing until
    ''' CommonInit runs, so any handler that can fire earlier must check for Nothing first.
    ''' </summary>
    Private WithEvents m_frmCode As FormFichaColegiadosDocumentoCode

    ''' <summary>
    ''' Not assigned in this class; WinContextMenu hands out whatever it holds, or Nothing if it was
    ''' never set.
    ''' </summary>
    Protected Friend WXPcontextMenuGroup As Gui.Forms.WinXPContextMenuGroup
    Protected Friend WithEvents WinMenuLimpiarForm As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuExpedientesColegiadoMunicipio As Gui.Forms.WinXPContextMenuItem

#End Region

#Region "Constructores"

    ''' <summary>
    ''' Passes -1 for both ids and an empty expediente. CommonInit forwards these to the companion
    ''' unchanged.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Try
            ' Must run before CommonInit, because the companion and SetResourceKeys both work on
            ' the controls created here.
            Me.InitializeComponent()

            CommonInit(-1, -1, "")

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the default constructor, but with a real expediente id, document id and
    ''' expediente text for the companion.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpediente As String)
        MyBase.New()

        Try
            Me.InitializeComponent()

            CommonInit(iIdExpediente, iIdDocumento, sExpediente)

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The companion is created first because the next two calls go through it. Failures are caught
    ''' here, so the constructors' own catch blocks only see errors from InitializeComponent. If the
    ''' companion constructor throws, m_frmCode stays Nothing.
    ''' </summary>
    Private Sub CommonInit(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpediente As String)
        Try
            m_frmCode = New FormFichaColegiadosDocumentoCode(Me, iIdExpediente, iIdDocumento, sExpediente)
            m_frmCode.EstablecerTituloSolapa()
            ' Called through Me, so an override in a derived form runs here, after the tab title
            ' is set and before the resource keys are assigned.
            Me.InitWXPContextMenu()

            Me.SetResourceKeys()

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Loading is handed entirely to the companion, which by now has the ids given to the
    ''' constructor.
    ''' </summary>
    Private Sub FormFichaColegiado_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_frmCode.FormFichaColegiadosDocumento_Load()

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Stores only the key names on each control. The displayed text is looked up from these keys
    ''' when languages are applied.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            ' Panel Ficha Colegiado

            Me.WinGroupCaracteristicasColegiado.ResourceKeyForText = "TextCaracteristicasColegiado"
            Me.labelFuncion.ResourceKeyForText = "TextFuncion"
            Me.labelPorcentaje.ResourceKeyForText = "TextPorcentaje"
            Me.WinCheckBoxPorcentajeEquitativo.ResourceKeyForText = "TextPorcentajeEquitativo"
            Me.labelGestionCobro.ResourceKeyForText = "TextGestionCobro"

            ' The accept button takes its caption from the TextAnadir key.
            Me.WinButtonAceptar.ResourceKeyForText = "TextAnadir"
            Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"
            Me.WinCheckBoxColegiadosFirmantes.ResourceKeyForText = "TextTodosColegiadosSociedadFirman"
            Me.WinCheckBoxCompatibilidad.ResourceKeyForText = "TextDeclaracionCompatibilidad"
            Me.WinCheckBoxDocVoluntario.ResourceKeyForText = "TextAceptacionEncarganteVisadoNuevoDecreto"

            ' Both controls share the TextVacio key.
            Me.buttonFuncionesold.ResourceKeyForText = "TextVacio"
            Me.labelfunciones.ResourceKeyForText = "TextVacio"
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base form's controls are relabelled before the companion gets the same resource pool, so
    ''' the companion sees the base texts already updated.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' Primero llamas al form base:
            MyBase.ChangeLanguage(oMultiLanguage)

            ' Llamas al form code
            Me.m_frmCode.ChangeLanguage(oMultiLanguage)

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Try
                ' Reads the title the companion built in EstablecerTituloSolapa during CommonInit.
                ' If this throws, the error is shown and the getter falls through, returning
                ' Nothing.
                Return Me.m_frmCode.TituloSolapa
            Catch ex As Log.LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Try
                ' On failure the getter shows the error and returns Nothing, as with FormTitle.
                Return Me.WXPcontextMenuGroup

            Catch ex As Log.LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Delegates menu construction to the companion. Derived forms can override this to change the
    ''' menu.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()
        Try
            Me.m_frmCode.InitWXPContextMenu()

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            ' Accepting is decided entirely by the companion; this form adds only error reporting.
            m_frmCode.WinButtonAceptar_Click()

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The companion asks for a form to be shown. OnFormShow of the base form gets the form and
    ''' whether it has children.
    ''' </summary>
    Private Sub m_frmCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub PanelBusquedaSencillaColegiados_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering) Handles PanelBusquedaSencillaColegiados.ResultadosDisponibles
        Try

            ' The results table, total count, basic columns, filter and ordering column and
            ' direction all pass through unchanged.
            m_frmCode.PanelBusquedaSencillaColegiados_ResultadosDisponibles(dTablaResultados, iCuentaResultados, dColumnasBasicas, sFiltro, iOrderingColumn, iOrderingDirection)

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub PanelBusquedaSencillaColegiados_MostrarBusquedaAvanzada(ByVal iEntidad As Integer) Handles PanelBusquedaSencillaColegiados.MostrarBusquedaAvanzada
        Try
            ' Forwards the entity code for which the search panel wants the advanced search.
            m_frmCode.PanelBusquedaSencillaColegiados_MostrarBusquedaAvanzada(iEntidad)

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            ' Cancelling is handled by the companion, like accepting.
            m_frmCode.WinButtonCancelar_Click()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub UcDatosPersona1_FotoClick() Handles UcDatosPersona1.FotoClick
        Try
            ' A click on the person photo is handled by the companion.
            m_frmCode.UcDatosPersona1_FotoClick()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinCheckBoxPorcentajeEquitativo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinCheckBoxPorcentajeEquitativo.CheckedChanged
        Try
            ' CheckedChanged can fire while InitializeComponent sets the initial check state,
            ' before CommonInit has created the companion. The Nothing test skips that case.
            If m_frmCode IsNot Nothing Then
                m_frmCode.WinCheckBoxPorcentajeCheckedChanged()
            End If
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Proceso encargado de avisar de que se ha realizado una selección múltiple en el buscador. Se levantará en el reporte llamante en cada entidad
    ''' </summary>
    ''' <param name="iEntidadBuscada">Código de entidad del buscador. En esta habra el tipo de entidad buscada</param>
    ''' <param name="DataRowsCollection">Lista con los seleccionados en el buscador</param>
    Friend Overloads Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList) Implements IBuscador.LevantarElementosSeleccionados
        ' RaiseEvent runs every subscriber before returning, so an exception from a subscriber
        ' ends up in the catches below.
        Try
            RaiseEvent ElementosSelecionados(iEntidadBuscada, DataRowsCollection)

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only if attached with AddHandler. It forwards sender and
    ''' arguments to the companion's municipality expedientes menu action.
    ''' </summary>
    Private Sub LabelNumeroExpedientesMunicipio_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            m_frmCode.MenuVerExpedientesColegiadoMunicipio(sender, e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Both this handler and FormFicha_Closed handle the same Closed event. The companion's cleanup
    ''' is triggered here.
    ''' </summary>
    Private Sub FormFichaColegiadosDocumento_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            m_frmCode.CerrarForm()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinCheckBoxCompatibilidad_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinCheckBoxCompatibilidad.CheckedChanged
        Try
            ' Same guard as the equitable percentage box, against CheckedChanged firing during
            ' InitializeComponent.
            If m_frmCode IsNot Nothing Then
                m_frmCode.WinCheckBoxCompatibilidad_CheckedChanged()
            End If
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormFicha_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            Dim ctrl As Control
            ' Each collection is copied into an ArrayList before iterating. Disposing a control
            ' removes it from its parent's Controls, and walking the live collection while it
            ' shrinks would skip items or throw.
            For Each ctrl In New ArrayList(UcDatosOrganismo1.Controls)
                If ctrl IsNot Nothing Then
                    ctrl.Dispose()
                    ' Clears only the loop variable; the disposed control itself is not affected.
                    ctrl = Nothing
                End If
            Next

            ' The person data control's children are disposed by the same copy-then-dispose
            ' pattern.
            For Each ctrl In New ArrayList(UcDatosPersona1.Controls)
                If ctrl IsNot Nothing Then
                    ctrl.Dispose()
                    ctrl = Nothing
                End If
            Next

            ' Last, the form's own top-level controls are disposed the same way.
            For Each ctrl In New ArrayList(Me.Controls)
                If ctrl IsNot Nothing Then
                    ctrl.Dispose()
                    ctrl = Nothing
                End If
            Next

        Catch ex As Log.LogSavedException

        Catch ex As Exception
            ' During closing, errors are only logged remotely and no message is shown; a
            ' LogSavedException is dropped without any action.
            LogClient.SaveErrorInRemoteLogFile(ex)

        End Try
    End Sub

    Private Sub WinCheckBoxDocVoluntario_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinCheckBoxDocVoluntario.CheckedChanged
        Try
            ' Guarded for the same reason as the other check boxes, since the companion may not
            ' exist yet.
            If m_frmCode IsNot Nothing Then
                m_frmCode.WinCheckBoxDocVoluntario_CheckedChanged()
            End If
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonFunciones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonFunciones.Click
        Try
            ' Guarded so that a click arriving before the companion exists does nothing instead of
            ' throwing.
            If m_frmCode IsNot Nothing Then
                m_frmCode.buttonFunciones_Click()
            End If
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
End Class

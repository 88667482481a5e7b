' A window that takes a context from whichever constructor is used (a member id, a name, a summary
' id and an optional DataTable), builds its controls and hands nearly all behaviour to a
' FormCobroCode helper created with a reference to the form. The helper reads the context back
' through the Friend properties, and every form or grid event is forwarded to a matching helper
' method. Each forwarded call is wrapped in the same two catches: a LogSavedException shows its
' own message, and any other exception is first saved to the remote log and then reported with the
' default error text.
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.UtilityForms
Imports Generic.UtilityForms.FormLineasGrid
Imports Generic.Resources
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.ComponentesSoporteBD
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Syncfusion.Data
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Public Class FormCobro
	Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider


    ''' <summary>
    ''' Declared WithEvents so that m_oFormCode_FormShow can handle the helper's FormShow event. It
    ''' is assigned once, in Init, and the Load, grid, key, context-menu and language members all
    ''' depend on it.
    ''' </summary>
    Friend WithEvents m_oFormCode As FormCobroCode
    ''' <summary>
    ''' The constructors fill every context value they do not receive with -1, an empty name or
    ''' Nothing, so code that reads these fields must treat -1 as "not supplied".
    ''' </summary>
    Dim m_iIdcolegiado As Integer
    Dim m_sNombreColegiado As String
    Dim m_iIdResumen As Integer
    Dim m_dTableLiquidaciones As DataTable
    Dim m_iIdEntidad As Integer
    Dim m_WinXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

#Region "Propiedades Publicas"
    Friend Property IdColegiado() As Integer
        Get
            Return m_iIdcolegiado
        End Get
        Set(ByVal Value As Integer)
            m_iIdcolegiado = Value
        End Set
    End Property
    Friend ReadOnly Property NombreColegiado() As String
        Get
            Return m_sNombreColegiado
        End Get
    End Property

    Friend ReadOnly Property idResumen() As Integer
        Get
            Return m_iIdResumen
        End Get
    End Property
    ''' <summary>
    ''' Returns the same DataTable reference given to the constructor, with no copy made, so changes
    ''' made through it are visible to the caller that built the table.
    ''' </summary>
    Friend ReadOnly Property dTableLiquidaciones As DataTable
        Get
            Return m_dTableLiquidaciones
        End Get
    End Property
    ''' <summary>
    ''' No constructor shown passes anything other than -1 here, so this value is -1 on every path
    ''' through this class.
    ''' </summary>
    Friend ReadOnly Property IdEntidad As Integer
        Get
            Return m_iIdEntidad
        End Get
    End Property
#End Region

#Region "Propiedades Privadas"
    ''' <summary>
    ''' Shared setup for all constructors. The fields are stored before FormCobroCode is built so
    ''' the helper can already read them through the properties. InitializeComponent runs before the
    ''' helper and before SetResourceKeys because both use the controls it creates.
    ''' </summary>
    Private Sub Init(ByVal iIdEntidad As Integer, ByVal iIdColegiado As Integer, ByVal sNombreColegiado As String, ByVal iidResumen As Integer, ByVal dTableliquidaciones As DataTable)
        Try
            m_iIdcolegiado = iIdColegiado
            m_sNombreColegiado = sNombreColegiado
            m_iIdResumen = iidResumen
            m_dTableLiquidaciones = dTableliquidaciones
            m_iIdEntidad = iIdEntidad

            InitializeComponent()
            m_oFormCode = New FormCobroCode(Me)
            SetResourceKeys()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Propiedades Publicas"
    ''' <summary>
    ''' Context with only a member id: no name, no summary and no table.
    ''' </summary>
    Public Sub New(ByVal iIdColegiado As Integer)
        MyBase.New()
        Try
            Me.Init(-1, iIdColegiado, "", -1, Nothing)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the form with no context at all, so every id is -1.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try
            Me.Init(-1, -1, "", -1, Nothing)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Context for a single summary of a given member; no DataTable is passed.
    ''' </summary>
    Public Sub New(ByVal idResumen As Integer, ByVal iIdColegiado As Integer, ByVal sNombreColegiado As String)
        MyBase.New()
        Try
            Me.Init(-1, iIdColegiado, sNombreColegiado, idResumen, Nothing)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The table is stored by reference. The ByRef parameter is never reassigned, so the caller's
    ''' variable still points to the same table afterwards.
    ''' </summary>
    Public Sub New(ByVal iIdColegiado As Integer, ByVal sNombreColegiado As String, ByRef dTableLiquidaciones As DataTable)
        MyBase.New()
        Try
            Me.Init(-1, iIdColegiado, sNombreColegiado, -1, dTableLiquidaciones)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' A table of summaries to be collected is stored in the same field as the settlements table,
    ''' with no member id or name, so the helper must tell these cases apart from the ids, which are
    ''' all -1.
    ''' </summary>
    Public Sub New(ByVal dTableResumenesCobrar As DataTable)
        MyBase.New()
        Try
            Me.Init(-1, -1, "", -1, dTableResumenesCobrar)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Eventos Formulario"
    ''' <summary>
    ''' Loading data and filling the grids is left entirely to the helper once the form is loaded.
    ''' </summary>
    Private Sub FormCobro_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oFormCode.FormCobro_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The grid raises this for cells as it draws them, so the helper's styling code runs
    ''' repeatedly during painting.
    ''' </summary>
    Friend Sub GridLineasCobro_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridLineasCobro.PrepareViewStyleInfo
        Try
            Me.m_oFormCode.gridLineasCobro_PrepareViewStyleInfo(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Moving the current cell in the summaries grid lets the helper react to the newly selected
    ''' row.
    ''' </summary>
    Friend Sub Gridresumenes_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridResumenes.CurrentCellChanged
        Try
            Me.m_oFormCode.GridResumenes_CurrentCellChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes both sender and KeyEventArgs so the helper can inspect the key and, if needed, mark
    ''' it handled.
    ''' </summary>
    Friend Sub textboxEntidad_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxEntidad.KeyDown
        Try
            Me.m_oFormCode.textboxEntidad_KeyDown(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The GridRowEventArgs is passed through, so the helper can act on the row before it is
    ''' inserted into the collection-lines grid.
    ''' </summary>
    Private Sub GridLineasCobro_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridLineasCobro.RowInserting
        Try
            Me.m_oFormCode.GridLineasCobro_RowInserting(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Relays the helper's request to show another form to the base class OnFormShow, passing along
    ''' the flag telling whether that form has children.
    ''' </summary>
    Private Sub m_oFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormCode.FormShow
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
    ''' The context-menu panel belongs to the helper, so this property has a value only once Init
    ''' has created m_oFormCode.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_oFormCode.WinContextMenu
        End Get
    End Property

    ''' <summary>
    ''' Adds only the shared error handling around the base display-mode change.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        Try
            MyBase.ChangeDisplayMode(iMode)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns resource keys to the controls; their texts are looked up from these keys when the
    ''' language is applied. The form caption and the pending-summaries group box share one key.
    ''' Unlike the other members, this method has no error handling of its own.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        MyBase.ResourceKeyForText = "TextMenuGestionEconomicaCobro"

        labelEntidad.ResourceKeyForText = "TextNumColegiado"
        groupboxResumenesPendientes.ResourceKeyForText = "TextMenuGestionEconomicaCobro"
        groupboxDomiciliaciones.ResourceKeyForText = "TextDomiciliaciones"
        WinLabelLineasCobro.ResourceKeyForText = "TextLineasCobro"
        LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        labelImporteCobro.ResourceKeyForText = "TextImporteCobro"
        labelImportePendiente.ResourceKeyForText = "TextImportePendiente"
        LabelImporteResumenesSeleccionados.ResourceKeyForText = "TextImporteResumenesSeleccionados"
        labelNombre.ResourceKeyForText = "TextNombre"
        labelImporteAnticipos.ResourceKeyForText = "TextImporteAnticipos"
        LabelFechaFactura.ResourceKeyForText = "TextFechaConfirmacion"
        LabelLiq.ResourceKeyForText = "TextResumen"
    End Sub
    ''' <summary>
    ''' The base class applies its resource texts first, and the helper updates its own texts
    ''' afterwards.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            m_oFormCode.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class

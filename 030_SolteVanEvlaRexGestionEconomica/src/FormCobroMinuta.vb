' Windows form for entering a collection (cobro) against pending summaries, with grids for
' summaries and collection lines and labels for amounts, name and date. Each constructor passes
' its own arguments to Init, which fills the fields and then builds a FormCobroMinutaCode around
' the form. The form forwards every grid, textbox and load event to that object and relays its
' FormShow event back to the base form. Each handler uses the same error pattern: a
' LogSavedException shows its own message, and any other exception is sent to the remote log
' before a generic error is shown.
Imports Gui.Forms
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Resources
Imports Generic.Log.Client
Imports System.Data.SqlClient
Imports Generic.Databases
Imports Syncfusion

Partial Public Class FormCobroMinuta
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

#Region "Constantes"
#End Region

#Region "Atributos"
    ''' <summary>
    ''' Created in Init after InitializeComponent and declared WithEvents so its FormShow event
    ''' reaches m_oFormCode_FormShow. If Init fails before this assignment, it stays Nothing and
    ''' later handlers fail on it.
    ''' </summary>
    Friend WithEvents m_oFormCode As FormCobroMinutaCode


    ''' <summary>
    ''' Constructors that take no NIF pass an empty string here. NifEncargante is the only property
    ''' that can change this value after construction.
    ''' </summary>
    Private m_sNifEncargante As String
    Private m_sNombreEncargante As String
    ''' <summary>
    ''' Holds -1 unless the external-summary constructor supplied an id, so -1 means no summary was
    ''' given.
    ''' </summary>
    Private m_iIdResumen As Integer
    ''' <summary>
    ''' Holds the table reference passed by one of two constructors, either minutas or summaries to
    ''' collect, and Nothing otherwise.
    ''' </summary>
    Private m_dTableMinutas As DataTable

    ''' <summary>
    ''' Only the entity-id constructor sets this. Every other constructor passes -1.
    ''' </summary>
    Private m_iIdEntidad As Integer

    Private m_WinXPcontextMenu As WinXPContextMenuGroup
 

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' The only writable property. It lets the NIF change after the form is built.
    ''' </summary>
    Friend Property NifEncargante() As String
        Get
            Return m_sNifEncargante
        End Get
        Set(ByVal Value As String)
            m_sNifEncargante = Value
        End Set
    End Property

    Friend ReadOnly Property NombreEncargante() As String
        Get
            Return m_sNombreEncargante
        End Get

    End Property

    Friend ReadOnly Property idResumen() As Integer
        Get
            Return m_iIdResumen
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored table reference itself, so changes made through it reach the caller's
    ''' table.
    ''' </summary>
    Friend ReadOnly Property dTableMinutas() As DataTable
        Get
            Return m_dTableMinutas
        End Get
    End Property

    Friend ReadOnly Property IdEntidad() As Integer
        Get
            Return m_iIdEntidad
        End Get
    End Property

#End Region

#Region "Metodos Públicos"

    ''' <summary>
    ''' Fields are assigned before the code object is built, so FormCobroMinutaCode(Me) can already
    ''' read them through the Friend properties. SetResourceKeys must follow InitializeComponent
    ''' because it writes to controls that InitializeComponent creates.
    ''' </summary>
    Private Sub Init(ByVal iIdEntidad As Integer, ByVal sNifEncargante As String, ByVal sNombreEncargante As String, ByVal iidResumen As Integer, ByVal dTableMinutas As DataTable)
        Try
            m_sNifEncargante = sNifEncargante
            m_sNombreEncargante = sNombreEncargante
            m_iIdResumen = iidResumen
            m_dTableMinutas = dTableMinutas
            m_iIdEntidad = iIdEntidad

            InitializeComponent()

            m_oFormCode = New FormCobroMinutaCode(Me)
            SetResourceKeys()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Contructores"

    ''' <summary>
    ''' Opens for an entity id, with an empty NIF and name, a summary id of -1 and no table.
    ''' </summary>
    Public Sub New(ByVal iIdEntidad As Integer)
        Try
            Init(iIdEntidad, "", "", -1, Nothing)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Opens for an encargante NIF only. The entity and summary ids stay at -1.
    ''' </summary>
    Public Sub New(ByVal sNifEncargante As String)

        Try
            Init(-1, sNifEncargante, "", -1, Nothing)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The external summary id goes into m_iIdResumen. For example, New(42, nif, name) makes
    ''' idResumen return 42 and IdEntidad return -1.
    ''' </summary>
    Public Sub New(ByVal idResumenExterno As Integer, ByVal sNifEncargante As String, ByVal sNombreEncargante As String)

        Try
            Init(-1, sNifEncargante, sNombreEncargante, idResumenExterno, Nothing)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The table is received ByRef but stored in m_dTableMinutas as a plain reference. The entity
    ''' and summary ids stay at -1.
    ''' </summary>
    Public Sub New(ByVal sNifEncargante As String, ByVal sNombreEncargante As String, ByRef dTableMinutas As DataTable)

        Try
            Init(-1, sNifEncargante, sNombreEncargante, -1, dTableMinutas)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Summaries to collect are stored in the same field as minutas, so dTableMinutas returns this
    ''' table too.
    ''' </summary>
    Public Sub New(ByVal dTableResumenesCobrar As DataTable)
        Try
            Init(-1, "", "", -1, dTableResumenesCobrar)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' All load-time work happens in the code object, which by now holds the construction values.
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
    ''' Passes sender and e through so the code object can change the style of each grid cell as it
    ''' is prepared for display.
    ''' </summary>
    Friend Sub GridLineasCobro_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridLineasCobro.PrepareViewStyleInfo
        Try
            m_oFormCode.gridLineasCobro_PrepareViewStyleInfo(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Called when the current cell moves in the summaries grid. No event arguments are forwarded.
    ''' </summary>
    Friend Sub Gridresumenes_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridResumenes.CurrentCellChanged
        Try
            m_oFormCode.GridResumenes_CurrentCellChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the key event so the code object can read the key pressed in the entity textbox.
    ''' </summary>
    Friend Sub textboxEntidad_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxEntidad.KeyDown
        Try
            m_oFormCode.textboxEntidad_KeyDown(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the row-insert arguments for the collection-lines grid to the code object.
    ''' </summary>
    Private Sub GridLineasCobro_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridLineasCobro.RowInserting
        Try
            m_oFormCode.GridLineasCobro_RowInserting(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Eventos"

    ''' <summary>
    ''' Lets the code object open another form through the base OnFormShow, passing along its flag
    ''' for whether that form has children.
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

#End Region

#Region "IContextMenuProvider"

    ''' <summary>
    ''' The context menu panel comes from the code object, not from m_WinXPcontextMenu.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_oFormCode.WinContextMenu
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Only calls the base implementation inside the common error handling.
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

#End Region

#Region "Metodos Privados"

#Region "IResourceKeys"

    ''' <summary>
    ''' The form title and the pending-summaries group box share one key. The date label takes its
    ''' text from the confirmation-date key.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextMenuGestionEconomicaCobro"


        labelEntidad.ResourceKeyForText = "TextNifEncargante"


        groupboxResumenesPendientes.ResourceKeyForText = "TextMenuGestionEconomicaCobro"


        WinLabelLineasCobro.ResourceKeyForText = "TextLineasCobro"
        labelImporteCobro.ResourceKeyForText = "TextImporteCobro"

        labelImportePendiente.ResourceKeyForText = "TextImportePendiente"

        LabelImporteResumenesSeleccionados.ResourceKeyForText = "TextImporteResumenesSeleccionados"

        labelNombre.ResourceKeyForText = "TextNombre"
        labelImporteAnticipos.ResourceKeyForText = "TextImporteAnticipos"


        LabelFechaFactura.ResourceKeyForText = "TextFechaConfirmacion"

    End Sub

    ''' <summary>
    ''' The base translation runs first, then the code object updates the texts it manages.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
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



#End Region

End Class

' Builds the architect record form, either blank for a new colegiado or titled for an existing one
' by its number. Both constructors start the global stopwatch, set the title and FormId, and then
' call DoInit. DoInit runs InitializeComponent, SetResourceKeys, the FormFichaArquitectoCode
' helper built around this form, CargarPermisos and InitWXPContextMenu, in that order, timing each
' step separately. Any exception stops the remaining steps and shows an error box, but the form is
' still constructed.
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.DataManager
Imports Generic.Log

Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad


Partial Public Class FormFichaArquitecto
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider
    Implements IBuscador
    Implements ISolapa

    Protected Friend WithEvents WinMenuImprimirEtiquetas As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuColegiadoSiguiente As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuColegiadoAnterior As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuCrearUsuario As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuCertificados As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuCertificadoColegiación As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuDocumentacion As Gui.Forms.WinXPContextMenuItem


    ''' <summary>
    ''' Stores its value in m_iIdColegiado, which the numbered constructor sets directly; the
    ''' parameterless constructor sets it to 0 for a new record.
    ''' </summary>
    Protected Friend Property IdColegiado As Integer
        Get
            Return m_iIdColegiado
        End Get

        Set(value As Integer)
            m_iIdColegiado = value
        End Set
    End Property

    Protected Friend Property IdEntidad As Integer
        Get
            Return m_iIdEntidad
        End Get

        Set(value As Integer)
            m_iIdEntidad = value
        End Set
    End Property

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        Generic.ServiceComponents.Stopwatch.StartGlobal()
        IdColegiado = 0
        FormId = ResourcesPool.GetString("TextNuevoColegiado")
        EstablecerTitulo(ResourcesPool.GetString("TextNuevoColegiado"))
        Me.Text = ResourcesPool.GetString("TextNuevoColegiado")
        DoInit()
    End Sub

    Public Sub New(ByVal iIdColegiado As Integer)
        MyBase.New()
        Generic.ServiceComponents.Stopwatch.StartGlobal()
        m_iIdColegiado = iIdColegiado
        ' Text and FormId get the same value; for id 57 this is the TextCol resource string
        ' followed by "57".
        Me.Text = ResourcesPool.GetString("TextCol") & m_iIdColegiado
        FormId = ResourcesPool.GetString("TextCol") & m_iIdColegiado
        DoInit()
    End Sub

    Private Sub DoInit()
        Try
            ' One stopwatch is reused, and each Start/Stop pair measures a single step under the
            ' label passed to Stop.
            Dim stopWatchInit As New Generic.ServiceComponents.Stopwatch
            stopWatchInit.Start()
            InitializeComponent()
            stopWatchInit.Stop("FICHA ARQUITECTO: initializecomponent")

            stopWatchInit.Start()
            SetResourceKeys()
            stopWatchInit.Stop("FICHA ARQUITECTO: setResourceKeys")

            ' The helper receives this form only after the controls and resource keys exist, and
            ' before permissions and the context menu are loaded.
            m_oMeFormFichaArquitectoCode = New FormFichaArquitectoCode(Me)

            stopWatchInit.Start()
            CargarPermisos()
            stopWatchInit.Stop("FICHA ARQUITECTO: cargar permisos")

            stopWatchInit.Start()
            InitWXPContextMenu()
            stopWatchInit.Stop("FICHA ARQUITECTO: initWinXpContextMenu")
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit dispose, while the base class is always
        ' called.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Friend WithEvents WinRoundPanel1 As PanelRedondo
    Protected Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Protected Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Protected Friend WithEvents UcDirecciones1 As UCDirecciones
    Protected Friend WithEvents UcDatosPersona1 As EvlaRex.Entidades.UCDatosPersona
    Protected Friend WithEvents WinGroupBoxDColegiales As Gui.Forms.WinGroupBox
    Protected Friend WithEvents WinTextBoxNumColegiado As Gui.Forms.WinTextBox
    Protected Friend WithEvents UcDatosOrganismo1 As EvlaRex.Entidades.UCDatosOrganismo
    Protected Friend WithEvents TablesManager1 As Generic.DataManager.Client.TablesManager
#End Region

End Class

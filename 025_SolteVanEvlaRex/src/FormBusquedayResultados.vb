' Partial half of a Windows Forms search screen that pairs a search panel with a paginated results
' grid. The constructor builds the designer controls, then enables printing and reflows the
' layout, and last creates a FormBusquedayResultadosCode helper bound to this form. The search
' panel's ResultadosDisponibles event passes the total count and the result table to the grid, and
' the EntidadABuscar property forwards to the panel. Every member catches its own exceptions and
' shows an error message instead of rethrowing.
Option Strict On
Option Explicit On 

Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.ServiceComponents

Partial Public Class FormBusquedayResultados

    Public Sub New()
        MyBase.New()

        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()

            ' PostInit reads and resizes designer controls, so it must run after
            ' InitializeComponent. If either call throws, the helper below is never created and
            ' m_frmCode stays Nothing.
            PostInit()

            m_frmCode = New FormBusquedayResultadosCode(Me)

        Catch GenEx As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged, so its message is only shown here. Any
            ' other exception is logged first and then shown with the default text.
            Gui.Forms.WinMsgForm.ShowError( _
            Generic.Resources.ResourcesPool.DefaultError, _
            GenEx.Message)
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private m_frmCode As FormBusquedayResultadosCode

    Private Sub PostInit()

        ' The print and preview buttons are enabled only when the utilities report an available
        ' printer.
        If Generic.ServiceComponents.Utilities.PrintersAvailable Then
            Me.buttonPrint.Enabled = True
            Me.buttonPrintPreview.Enabled = True
        Else
            Me.buttonPrint.Enabled = False
            Me.buttonPrintPreview.Enabled = False
        End If

        ' Preparamos los controles angranados en el cliente para la
        ' auto-expansion
        Me.panelFill.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left

        ' Temporalmente nos quitamos de arriba-derecha-abajo-izquierda,
        ' para evitar "problemas" con la reducción del ancho del formulario
        Me.panelBusqueda.Anchor = Me.panelBusqueda.Anchor And (Not System.Windows.Forms.AnchorStyles.Right)
        ' Reduciendo el ancho del formulario en tanto como requiera el formulario de propertybag
        Me.Width = Me.Width - Me.RightPanelWidth
        ' Volviendo a anhaderle a nuestro anchor la posibilidad de redimensionarse
        Me.panelBusqueda.Anchor = Me.panelBusqueda.Anchor Or System.Windows.Forms.AnchorStyles.Right
        ' Redimensionado el resto de controles
        Me.panelFill.Top = Me.panelBusqueda.Bottom
        ' The fill height is the client height minus the search panel's height. With a 600-pixel
        ' client area and a 150-pixel search panel, the grid area is 450 pixels high and starts at
        ' the panel's bottom.
        Me.panelFill.Height = Me.ClientRectangle.Height - Me.panelBusqueda.Height
        ' Volviendo a anhaderle a nuestro anchor la posibilidad de redimensionarse
        Me.panelFill.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right

    End Sub

    ''' <summary>
    ''' Shadows hides any base member of the same name, and this property passes straight through to
    ''' the search panel. When the getter catches an error, it shows the error and returns the
    ''' enum's default value.
    ''' </summary>
    Public Shadows Property EntidadABuscar() As ComponentesDeServidor.Constantes.TiposEntidadesBuscables
        Get
            Try
                Return Me.panelBusqueda.EntidadABuscar
            Catch GenEx As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, _
                GenEx.Message)
            Catch Ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
            Try
                Me.panelBusqueda.EntidadABuscar = Value
            Catch GenEx As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, _
                GenEx.Message)
            Catch Ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    Private Sub panelBusqueda_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal OrderingColumn As Integer, ByVal OrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering) Handles panelBusqueda.ResultadosDisponibles
        Try
            Me.oWinPaginationDataGrid.RegisterCount = iCuentaResultados
            Bind(dTablaResultados)

        Catch GenEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
            Generic.Resources.ResourcesPool.DefaultError, _
            GenEx.Message)
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class

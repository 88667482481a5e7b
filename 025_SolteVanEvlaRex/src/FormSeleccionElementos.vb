' Shows a dialog for choosing elements from a DataTable, with one or more selection columns. This
' partial class holds the dialog's settings and hands all real work to a
' FormSeleccionElementosCode helper, which receives the form itself. Both constructors end in
' Init, which stores the table, caption and selection column names, builds the controls, and
' creates the helper last. Load, Accept, Cancel and current-cell events all go through that
' helper. Every handler catches errors the same way: a LogSavedException shows its message, and
' any other exception is logged remotely and then shown as a generic error.
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports System.Data
Imports Generic.DataManager
Imports SolteVan.ComponentesDeServidor
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Gui.Grids
Imports Gui
Imports Syncfusion.Grid
Imports System.Collections
Imports Generic.Security
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class FormSeleccionElementos
    Inherits WinForm
    Implements IResourceKeys

    '   ''miembro de clase''
    Friend m_dTableOriginal As DataTable
    ''' <summary>
    ''' Set only through dTableSeleccion in this class; Init leaves it untouched, so it stays
    ''' Nothing until a caller assigns it.
    ''' </summary>
    Friend m_dTableSeleccionados As DataTable
    Friend m_sLeyenda As String
    ''' <summary>
    ''' Holds one initial Boolean per entry in m_sNombresColumnasSeleccion, in the same order; the
    ''' first constructor fills it from a single value.
    ''' </summary>
    Friend m_bValoresInicialesElementosSeleccionados() As Boolean
    Friend m_sNombresColumnasSeleccion() As String 'Aquí se supone que aparecerá la columna que indique si el elemento aparece seleccionado o no, de ahí los nombres que hay debajo
    Private m_sNombresColumnasOcultas() As String
    Private m_sNombresColumnasVisibles() As String
    ''' <summary>
    ''' Init resets this to Nothing; after that it changes only through ItemsSeleccionados.
    ''' </summary>
    Private m_ioArrayItemsSeleccionados As ArrayList
    Private m_bDisabledButtonCancelar As Boolean
    Private m_bDisabledButtonAceptar As Boolean
    Private m_bRequerirAlmenosUnElementoSeleccionado As Boolean
    Private m_bModoCheckExclusivo As Boolean
    Private m_iFormWidth As Integer
    Private m_iFormHeight As Integer

    Friend m_bSeleccionElementosPorTabla As Boolean = False
    Friend m_sNombresColumnasValoresSeleccion() As String
    Friend m_sNombreColumnaParaSeleccionSolidaria As String
    Friend m_bModoRetencion As Boolean

    Private m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' Created at the end of Init with Me as its argument; every event handler and AceptarCambios
    ''' call into it, so construction must finish before the form loads.
    ''' </summary>
    Friend m_oMeFormSeleccionElementosCode As FormSeleccionElementosCode

    ''Public, visible por todos
    Public ReadOnly Property dTableOriginal() As DataTable
        Get
            ' Read-only because the table is set only by the constructor through Init.
            Return Me.m_dTableOriginal
        End Get
    End Property

    Public Property dTableSeleccion() As DataTable
        Get
            Return Me.m_dTableSeleccionados
        End Get
        Set(ByVal value As DataTable)
            Me.m_dTableSeleccionados = value
        End Set
    End Property

    Public Property ColumnasOcultas() As String()
        Get
            Return Me.m_sNombresColumnasOcultas
        End Get
        Set(ByVal value As String())
            Me.m_sNombresColumnasOcultas = value
        End Set
    End Property

    Public Property ColumnasVisibles() As String()
        Get
            Return Me.m_sNombresColumnasVisibles
        End Get
        Set(ByVal value As String())
            Me.m_sNombresColumnasVisibles = value
        End Set
    End Property

    Public Property ItemsSeleccionados() As ArrayList
        Get
            Return Me.m_ioArrayItemsSeleccionados
        End Get
        Set(ByVal value As ArrayList)
            Me.m_ioArrayItemsSeleccionados = value
        End Set
    End Property

    Public Property RequerirAlmenosUnElementoSeleccionado() As Boolean
        Get
            Return Me.m_bRequerirAlmenosUnElementoSeleccionado
        End Get
        Set(ByVal value As Boolean)
            Me.m_bRequerirAlmenosUnElementoSeleccionado = value
        End Set
    End Property

    Public Property ModoCheckExclusivo() As Boolean
        Get
            Return Me.m_bModoCheckExclusivo
        End Get
        Set(ByVal value As Boolean)
            Me.m_bModoCheckExclusivo = value
        End Set
    End Property

    Public Property DisabledButtonCancelar() As Boolean
        Get
            Return Me.m_bDisabledButtonCancelar
        End Get
        Set(ByVal value As Boolean)
            Me.m_bDisabledButtonCancelar = value
        End Set
    End Property

    Public Property DisabledButtonAceptar() As Boolean
        Get
            Return Me.m_bDisabledButtonAceptar
        End Get
        Set(ByVal value As Boolean)
            Me.m_bDisabledButtonAceptar = value
        End Set
    End Property

    Public Property FormWidth() As Integer
        Get
            Return Me.m_iFormWidth
        End Get
        Set(ByVal value As Integer)
            Me.m_iFormWidth = value
        End Set
    End Property

    Public Property FormHeight() As Integer
        Get
            Return Me.m_iFormHeight
        End Get
        Set(ByVal value As Integer)
            Me.m_iFormHeight = value
        End Set
    End Property

    Public Property SeleccionElementosPorTabla() As Boolean
        Get
            Return Me.m_bSeleccionElementosPorTabla
        End Get
        Set(ByVal value As Boolean)
            Me.m_bSeleccionElementosPorTabla = value
        End Set
    End Property

    Public Property NombresColumnasValoresSeleccion() As String()
        Get
            Return Me.m_sNombresColumnasValoresSeleccion
        End Get
        Set(ByVal value As String())
            Me.m_sNombresColumnasValoresSeleccion = value
        End Set
    End Property

    Public Property ModoRetencion() As Boolean
        Get
            Return Me.m_bModoRetencion
        End Get
        Set(ByVal value As Boolean)
            Me.m_bModoRetencion = value
        End Set
    End Property
    'Constructor normal (dtableOriginal, bValoresInicialesElementosSeleccionados)
    Public Sub New(ByVal dtableOriginal As DataTable, ByVal bValorInicialElementosSeleccionados As Boolean, ByVal sLeyenda As String, ByVal sColumnasSeleccion() As String)
        MyBase.New()

        Try
            ' For example, three columns and False give {False, False, False}. An empty array
            ' leaves the field as Nothing, and Init receives Nothing. A Nothing array throws here
            ' and lands in the Catch.
            If sColumnasSeleccion.Length > 0 Then
                ReDim Me.m_bValoresInicialesElementosSeleccionados(sColumnasSeleccion.Length - 1)
                Dim cont As Byte
                For cont = 0 To sColumnasSeleccion.Length - 1
                    Me.m_bValoresInicialesElementosSeleccionados(cont) = bValorInicialElementosSeleccionados
                Next
            End If
        Catch ex As Exception
            ' The fallback is a single True, whatever bValorInicialElementosSeleccionados was.
            ReDim Me.m_bValoresInicialesElementosSeleccionados(0)
            Me.m_bValoresInicialesElementosSeleccionados(0) = True
        End Try

        ' Passes the field it just filled, so Init reassigns it to the same array.
        Init(dtableOriginal, Me.m_bValoresInicialesElementosSeleccionados, sLeyenda, sColumnasSeleccion)

    End Sub

    'Constructor con el array de bValoresInicialesElementosSeleccionados
    Public Sub New(ByVal dtableOriginal As DataTable, ByVal bValoresInicialesElementosSeleccionados() As Boolean, ByVal sLeyenda As String, ByVal sColumnasSeleccion() As String)
        MyBase.New()
        ' The caller's array is stored as given; its length is not compared with
        ' sColumnasSeleccion here.
        Init(dtableOriginal, bValoresInicialesElementosSeleccionados, sLeyenda, sColumnasSeleccion)
    End Sub

    Private Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        ' Sets the keys for the caption, both buttons and the label; ChangeLanguage in the base
        ' form can use these keys to refresh texts.
        MyBase.ResourceKeyForText = "TextSeleccion"
        buttonAceptar.ResourceKeyForText = "TextAceptar"
        buttonCancelar.ResourceKeyForText = "TextCancelar"
        labelTexto.ResourceKeyForText = "TextStringVacio"
    End Sub

    ''' <summary>
    ''' Fields are stored before InitializeComponent, and resource keys are set after it, because
    ''' the buttons and label must already exist. The helper is built last so it finds every field
    ''' already filled.
    ''' </summary>
    Private Sub Init(ByVal dtableOriginal As DataTable, ByVal bValoresInicialesElementosSeleccionados() As Boolean, ByVal sLeyenda As String, ByVal sColumnasSeleccion() As String)
        Try
            ' ----------------------------
            ' Inicialización de atributos
            ' ----------------------------
            Me.m_dTableOriginal = dtableOriginal
            Me.m_bValoresInicialesElementosSeleccionados = bValoresInicialesElementosSeleccionados

            Me.m_sLeyenda = sLeyenda
            Me.m_sNombresColumnasSeleccion = sColumnasSeleccion

            InitializeComponent()

            SetResourceKeys()
            ' Gives this dialog a fixed identifier in the base form, shared by every instance.
            FormId = "SeleccionElementos"


            ' Assigns the caption directly from the resource pool, after the base key from
            ' SetResourceKeys has been set.
            Me.Text = ResourcesPool.GetString("TextSeleccionElementos")
            ' Clears these fields, so any values from ColumnasOcultas, ColumnasVisibles or
            ' ItemsSeleccionados must be set after construction.
            Me.m_sNombresColumnasOcultas = Nothing
            Me.m_sNombresColumnasVisibles = Nothing
            Me.m_ioArrayItemsSeleccionados = Nothing

            Me.m_oMeFormSeleccionElementosCode = New FormSeleccionElementosCode(Me)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub FormSeleccionElementos_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Loading is handled entirely by the helper; errors are shown to the user rather than
            ' thrown, so the form still opens.
            Me.m_oMeFormSeleccionElementosCode.FormSeleccionElementos_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Aceptar(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            ' Moves the current cell to row 0, column 0 and repaints the grid before the helper
            ' accepts. Unless the cell was already there, this also raises CurrentCellChanged and
            ' runs WinDataGrid_CellClick first. AceptarCambios skips these two grid steps.
            GridElementos.CurrentCell.MoveTo(0, 0)
            GridElementos.Refresh()
            Me.m_oMeFormSeleccionElementosCode.Aceptar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Cancelar(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' Cancel only asks the helper to close; unlike Aceptar, it does nothing to the grid
            ' first.
            Me.m_oMeFormSeleccionElementosCode.Cerrar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Public way to run the same acceptance as the Accept button without the grid steps; failures
    ''' are shown in a message box, not passed to the caller.
    ''' </summary>
    Public Sub AceptarCambios()
        Try
            Me.m_oMeFormSeleccionElementosCode.Aceptar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overloads wraps the base call so a failure while switching language is shown to the user
    ''' instead of propagating.
    ''' </summary>
    Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same wrapping as ChangeLanguage, here for the base colour refresh.
    ''' </summary>
    Public Overloads Sub ChangeColor()
        Try
            MyBase.ChangeColor()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this handles CurrentCellChanged, so it runs on every change of current
    ''' cell by mouse, keyboard or code, including the MoveTo in Aceptar; the plain EventArgs goes
    ''' straight to the helper.
    ''' </summary>
    Private Sub WinDataGrid_CellClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridElementos.CurrentCellChanged
        Try
            Me.m_oMeFormSeleccionElementosCode.WinDataGrid_CellClick(e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class

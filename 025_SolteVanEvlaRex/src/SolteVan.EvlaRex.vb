' Wraps a generic search-results form so that search state (entity type, query text,
' advanced-search flag and an entity string) lives in a FormResultadosCode helper created in the
' constructor and is read through delegating properties. The form builds a grouped context menu.
' Its items either press the base form's own buttons or raise ImprimirSobres and ImprimirEtiquetas
' with the helper's entity string. The base form's selection and column-view events are handled
' here: selections are re-raised with the current entity type, and the view menu's check marks are
' kept in step. Most members catch errors themselves: LogSavedException shows its message, and
' anything else is logged remotely and then reported with the default error text.
Imports SolteVan.EvlaRex.FormResultadosCode
Imports Generic.UtilityForms.FormResults
Imports Gui.Forms

''' <summary>
''' Clase FormResultados.
''' Implementa un interface de resultados simplificada respecto a su clase base.
''' Se recoge la funcionalidad para facilitar la vista o no de todas las columnas
''' de la tabla de resultados.
''' </summary>
Partial Public Class FormResultados
    Inherits Generic.UtilityForms.FormResults
    Implements Gui.Forms.IContextMenuProvider

#Region "miembros privados"
    ''' <summary>
    ''' Holds the search state for this form. It is created in the constructor with the form itself
    ''' as argument, and every delegating property, the DataSelected handler and both print handlers
    ''' read from it, so it stays Nothing if InitializeComponent throws first.
    ''' </summary>
    Private m_oFormResultadosCode As FormResultadosCode
    ''' <summary>
    ''' Returned by WinContextMenu and filled only by InitWXPContextMenu.
    ''' </summary>
    Protected Friend m_WXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' This item and m_WXPMenuItemVerColumnasBasicas are always set as a pair, one checked and one
    ''' unchecked, by the view handlers below.
    ''' </summary>
    Protected m_WXPMenuItemVerTodasColumnas As WinXPContextMenuItem
    Protected m_WXPMenuItemVerColumnasBasicas As WinXPContextMenuItem
    ''' <summary>
    ''' Assigned only inside the printing branch of InitWXPContextMenu.
    ''' </summary>
    Protected Friend m_WXPMenuItemImprimirSobres As WinXPContextMenuItem
    Protected Friend m_WXPMenuItemImprimirEtiquetas As WinXPContextMenuItem
    ''' <summary>
    ''' Read only by the KeyDown handler. The constructor sets it to False, so Escape does nothing
    ''' until a caller turns it on.
    ''' </summary>
    Private m_bCerrarPulsandoEscape As Boolean

#End Region

#Region "declaraciones de eventos"
    ''' Delegado evento datos seleccionados y aceptados
    Public Shadows Delegate Sub DataSelectedEventHandler(ByVal iEntidad As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList)
    ''' <summary>
    ''' Shadows hides the base DataSelected so that subscribers receive the searched entity type
    ''' along with the selected rows.
    ''' </summary>
    Public Shadows Event DataSelected As DataSelectedEventHandler
    Public Delegate Sub ImprimirSobresEventHandler(ByVal sIEntidades As String)
    Public Event ImprimirSobres As ImprimirSobresEventHandler
    Public Delegate Sub ImprimirEtiquetasEventHandler(ByVal sIEntidades As String)
    Public Event ImprimirEtiquetas As ImprimirEtiquetasEventHandler

#End Region

#Region "constructor"
    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        ' Failures here are shown and logged but not rethrown, so the caller still receives a form
        ' whose helper or menu may be unset.
        Try
            InitializeComponent()

            ' Must run before any property, event handler or menu action uses the helper, which is
            ' why it comes straight after InitializeComponent.
            m_oFormResultadosCode = New FormResultadosCode(Me)
            m_bCerrarPulsandoEscape = False

            ' Runs after the helper exists and after the designer controls exist, since the menu
            ' handlers call into both.
            InitWXPContextMenu()
            ' Must follow InitializeComponent because it sets Enabled on the base form's print
            ' buttons.
            CompruebaImpresora()

            Me.Focus()
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region


#Region "propiedades"
    ''' <summary>
    ''' Propiedad para almacenar la columna por la que se está ordenando.
    ''' </summary>
    Public Shadows Property OrderingColumn() As Object
        Get
            ' Reads the ordering column straight from the base form's paging grid rather than from
            ' a field of this class.
            Return oWinPaginationDataGrid.OrderingColumn()
        End Get
        Set(ByVal value As Object)

        End Set
    End Property
    ''' <summary>
    ''' Propiedad para almacenar la dirección de ordenación.
    ''' </summary>
    Public Shadows Property OrderingDirection() As Object
        Get

        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Public Shadows Property DesdeBusquedaAvanzada() As Boolean
        Get
            Try
                ' If the helper throws, the error is shown and the property returns False, because
                ' the function-name variable is never assigned.
                DesdeBusquedaAvanzada = m_oFormResultadosCode.DesdeBusquedaAvanzada
            Catch expLogSaved As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                m_oFormResultadosCode.DesdeBusquedaAvanzada = Value
            Catch expLogSaved As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    Public Shadows Property EntidadABuscar() As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables
        Get
            Try
                ' On failure the getter returns the enum's zero value, since EntidadABuscar is
                ' left unassigned.
                EntidadABuscar = m_oFormResultadosCode.EntidadABuscar
            Catch expLogSaved As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal value As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
            Try
                m_oFormResultadosCode.EntidadABuscar() = value
            Catch expLogSaved As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Propiedad que almacena la consulta de base de datos que da lugar a los resultados que se están mostrando
    ''' </summary>
    Public Shadows Property Consulta() As String
        Get
            Try
                ' On failure this returns Nothing, as Consulta is never assigned.
                Consulta = m_oFormResultadosCode.Consulta
            Catch expLogSaved As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_oFormResultadosCode.Consulta() = value
            Catch expLogSaved As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property


    ''' <summary>
    ''' A plain field wrapper with no error handling, so it works even if the helper was never
    ''' created.
    ''' </summary>
    Public Property CerrarPulsandoEscape() As Boolean
        Get
            Return m_bCerrarPulsandoEscape
        End Get
        Set(ByVal Value As Boolean)
            m_bCerrarPulsandoEscape = Value
        End Set
    End Property

    Public ReadOnly Property Entidades() As String
        Get
            Try
                ' The same string the two print handlers pass to ImprimirSobres and
                ' ImprimirEtiquetas.
                Entidades = m_oFormResultadosCode.sIEntidades
            Catch expLogSaved As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
    End Property


#End Region

#Region "funciones publicas"

    Public Sub ActualizarMenuContextualParaEntidad(ByVal EntidadBuscable As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
        Try
            ' The helper received this form in its constructor, so the menu update is applied
            ' through that reference.
            m_oFormResultadosCode.ActualizaMenuContextual(EntidadBuscable)
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Método que devuelve las columnas básicas por cada entidad buscable.
    ''' </summary>
    ''' <returns>System.Collections.ArrayList</returns>
    Public Function DameColumnasBasicas(ByVal dTable As System.Data.DataTable, ByVal iEntidad As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables) As System.Collections.ArrayList
        Try
            ' A new server-side filter object is created on every call, and nothing is cached
            ' between calls.
            Dim lFiltroPredS As New SolteVan.ComponentesDeServidor.FiltrosPredefinidosServidor
            Dim oListadoColumnasBasicas As ArrayList = lFiltroPredS.ObtenerColumnasBasicas(iEntidad)
            ' When the server returns Nothing, execution leaves the Try without a Return, so the
            ' function returns Nothing and callers must handle that case.
            If Not IsNothing(oListadoColumnasBasicas) Then
                Dim aColumnas As New ArrayList
                For i As Integer = 0 To oListadoColumnasBasicas.Count - 1
                    Dim cadenaColumna As String = oListadoColumnasBasicas(i).ToString
                    'Si la EntidadBuscable es de tipo "SOLICITANTE_EXPEDIENTE", todas las columnas vienen con la entidad
                    'en la cadena. Ej.: SOLICITANTE_EXPEDIENTE.IDENTIFICADOR_SOLICITANTE  
                    'Hay que eliminar esa parte del nombre para poder añadir la columna al datagrid
                    'de resultados.
                    Dim ultimoPunto As Integer = cadenaColumna.LastIndexOf(".")
                    ' For SOLICITANTE_EXPEDIENTE.IDENTIFICADOR_SOLICITANTE, the last dot is at
                    ' index 22, so Substring(23) yields IDENTIFICADOR_SOLICITANTE. A name with no
                    ' dot gives -1 + 1 = 0 and is kept whole.
                    Dim cadenaColumnaBuena As String = cadenaColumna.Substring(ultimoPunto + 1)
                    ' The DataColumnCollection name indexer returns Nothing for a column the table
                    ' lacks, so the result can hold Nothing entries. Entries keep the server's
                    ' order.
                    aColumnas.Add(dTable.Columns(cadenaColumnaBuena))
                Next
                ' The returned list always has one entry per server column name, whether or not
                ' the table had that column.
                Return aColumnas
            End If
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Function
#End Region

#Region "funciones privadas"
    ''' <summary>
    ''' Función manejadora del evento datos seleccionados del user control
    ''' Junto con los datos se envían la EntidadBuscable para cual se realiza
    ''' la búsqueda y qué se está mostrando actualmente, para evitar que se
    ''' operen los  datos incorrectos.
    ''' </summary>
    Private Sub FormResultados_DataSelected(ByVal DataRowsCollection As System.Collections.ArrayList) Handles MyBase.DataSelected
        Try
            ' The entity type is read from the helper at the moment the rows are selected, so it
            ' reflects the latest EntidadABuscar value.
            RaiseEvent DataSelected(m_oFormResultadosCode.EntidadABuscar, DataRowsCollection)
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Opción del menú contextual para ver todas las columnas
    ''' </summary>
    Protected Sub VerTodasLasColumnas(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Runs the base form's own button logic, then sets the checks the same way
            ' ChangeColumnsView does, so either path leaves exactly one view item checked.
            MyBase.buttonViewAllColumns.PerformClick()
            m_WXPMenuItemVerColumnasBasicas.Checked = False
            m_WXPMenuItemVerTodasColumnas.Checked = True
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Opción del menú contextual para ver solo las columnas básicas
    ''' </summary>
    Protected Sub VerColumnasBasicas(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Mirror of VerTodasLasColumnas, pressing the basic-columns button and checking the
            ' basic item.
            MyBase.buttonViewBasicColumns.PerformClick()
            m_WXPMenuItemVerColumnasBasicas.Checked = True
            m_WXPMenuItemVerTodasColumnas.Checked = False
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Evento manejador asociado al cambio de vista del datagrid
    ''' </summary>
    Private Sub FormResultados_ChangeColumnsView(ByVal View As Generic.UtilityForms.FormResults.ColumnsView) Handles MyBase.ChangeColumnsView
        Try
            ' Any view value other than All is treated as the basic view.
            If View = Generic.UtilityForms.FormResults.ColumnsView.All Then
                m_WXPMenuItemVerColumnasBasicas.Checked = False
                m_WXPMenuItemVerTodasColumnas.Checked = True
            Else
                m_WXPMenuItemVerColumnasBasicas.Checked = True
                m_WXPMenuItemVerTodasColumnas.Checked = False
            End If
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuPrintPreview(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Pressing the base button keeps the menu and the toolbar on one code path. The menu
            ' item for this is disabled at build time when no printer is available.
            MyBase.buttonPrintPreview.PerformClick()
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuPrintClipboard(ByVal sender As Object, ByVal e As EventArgs)
        Try

            ' Unlike preview, the clipboard item is never disabled by the printer check, so this
            ' can run with no printer installed.
            MyBase.buttonPrintClipboard.PerformClick()

        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuImprimirSobres(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The helper's entity string is passed unchanged. This handler is wired only through
            ' the printing submenu, which is built only when TORNERA is False.
            RaiseEvent ImprimirSobres(m_oFormResultadosCode.sIEntidades)
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuImprimirEtiquetas(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Same as MenuImprimirSobres, but raises ImprimirEtiquetas.
            RaiseEvent ImprimirEtiquetas(m_oFormResultadosCode.sIEntidades)
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub CompruebaImpresora()
        Try
            ' The printer check runs once, from the constructor, and nothing else in this class
            ' re-evaluates it afterwards.
            If Generic.ServiceComponents.Utilities.PrintersAvailable Then
                Me.buttonPrint.Enabled = True
                Me.buttonPrintPreview.Enabled = True
            Else
                Me.buttonPrint.Enabled = False
                Me.buttonPrintPreview.Enabled = False
            End If
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Sub CerrarPulsandoEscapeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            ' Both conditions must hold, so Escape is ignored while CerrarPulsandoEscape is False,
            ' and other keys never close the form.
            If m_bCerrarPulsandoEscape AndAlso e.KeyCode = Keys.Escape Then
                ' Hide, Close and Dispose run in that order. After this the form must not be used
                ' again.
                Me.Hide()
                Me.Close()
                Me.Dispose()
            End If
        Catch expLogSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, expLogSaved.Message)
        Catch ex As Exception
            ' The log entry adds context: the sender's text and the key as a number, for example
            ' 27 for Escape.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, New String() {sender.ToString, CStr(CInt(e.KeyCode))})
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "implementación IContextMenu"

    ''' <summary>
    ''' Almacena una referencia a su menu contextual asociado
    ''' </summary>
    ''' <remarks>
    ''' Almacena una referencia a su menu contextual asociado
    ''' </remarks>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            ' The group is exposed as a WinPanel. It is Nothing only if construction failed before
            ' InitWXPContextMenu ran.
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Inicializacion del menú contextual utilizado.
    ''' </summary>
    ''' <remarks>
    ''' Inicializacion del menú contextual utilizado.
    ''' </remarks>
    Protected Overridable Sub InitWXPContextMenu()
        ' Creamos el group context menu
        m_WXPcontextMenu = New WinXPContextMenuGroup()

        ' Context menu de vistas
        Dim Contextmenu_vistas As New WinXPContextMenu
        ' Menu captions are given as resource keys, not literal text, here and in every
        ' AddMenuItem call below.
        Contextmenu_vistas.ResourceKeyForText = "TextVistas"

        ' - Opción "ver todas las columnas"
        m_WXPMenuItemVerTodasColumnas = Contextmenu_vistas.AddMenuItem("TextVerTodasLasColumnas", AddressOf VerTodasLasColumnas)
        m_WXPMenuItemVerTodasColumnas.Checkable = True
        ' The initial check state marks the basic-columns view as active. ChangeColumnsView or the
        ' menu handlers correct it later.
        m_WXPMenuItemVerTodasColumnas.Checked = False

        ' - Opción "ver solo columnas básicas"
        m_WXPMenuItemVerColumnasBasicas = Contextmenu_vistas.AddMenuItem("TextVerColumnasBasicas", AddressOf VerColumnasBasicas)
        m_WXPMenuItemVerColumnasBasicas.Checkable = True
        m_WXPMenuItemVerColumnasBasicas.Checked = True

        ' Añadimos el context menu al group context menu
        m_WXPcontextMenu.AddContextMenu(Contextmenu_vistas)

        ' Context menu de opciones
        Dim ContextMenu_opciones As New WinXPContextMenu
        ContextMenu_opciones.ResourceKeyForText = "TextOpciones"

        ' Preview is enabled only when printers exist, read once when the menu is built.
        ContextMenu_opciones.AddMenuItem("TextPrintPreview", AddressOf MenuPrintPreview).Enabled =
            Generic.ServiceComponents.Utilities.PrintersAvailable

        ' No Enabled assignment, so the clipboard item stays enabled whatever the printer state.
        ContextMenu_opciones.AddMenuItem("TextPrintClipboard", AddressOf MenuPrintClipboard)

        ' Añadimos el context menu al group context menu
        m_WXPcontextMenu.AddContextMenu(ContextMenu_opciones)

        ' When TORNERA is True the printing submenu is never built, and
        ' m_WXPMenuItemImprimirSobres and m_WXPMenuItemImprimirEtiquetas stay Nothing. Code that
        ' touches them must allow for that.
        If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
            'Context menu de Impresion
            Dim Contextmenu_impresion As New WinXPContextMenu
            Contextmenu_impresion.ResourceKeyForText = "TextImpresion"
            ' The only assignment of this field, so it stays Nothing whenever this branch is
            ' skipped.
            m_WXPMenuItemImprimirSobres = Contextmenu_impresion.AddMenuItem("TextImprimirSobres", AddressOf MenuImprimirSobres)
            m_WXPMenuItemImprimirSobres.Enabled = Generic.ServiceComponents.Utilities.PrintersAvailable
            m_WXPMenuItemImprimirEtiquetas = Contextmenu_impresion.AddMenuItem("TextImprimirEtiquetas", AddressOf MenuImprimirEtiquetas)
            m_WXPMenuItemImprimirEtiquetas.Enabled = Generic.ServiceComponents.Utilities.PrintersAvailable
            ' Added third, after the view and options menus.
            m_WXPcontextMenu.AddContextMenu(Contextmenu_impresion)
        End If

    End Sub

#End Region

#End Region

End Class

' Builds the window of a history viewer for documents and passes all of its work to a
' FormVisorNavHistoricoCode instance, which the constructor creates. The form sets the resource
' keys for its texts and builds a context menu with two groups. It then routes the Load event,
' Enter key presses, combo box changes, grid clicks and menu actions to that instance. Handlers
' for form events report errors to the user. Menu and grid handlers instead rethrow them as
' LogSavedException. Any LogSavedException is treated as already logged; any other exception is
' first saved to the remote log.
Imports System.Windows.Forms
Imports Gui
Imports Gui.Forms
Imports Gui.Forms.WinMsgForm
Imports Gui.Tools
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Resources.ResourcesPool
Imports Generic.DataTypes
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class FormVisorNavHistorico
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

#Region " Constructores "
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' The menu runs before m_oformcode is assigned, but the handlers passed with AddressOf
        ' reach m_oformcode only when they are invoked, so this order is fine.
        InitWXPContextMenu()
        SetResourceKeys()

        ' Inicializar FormCode
        m_oformcode = New FormVisorNavHistoricoCode(Me)

    End Sub
#End Region

#Region " Miembros "
    ''' <summary>
    ''' Assigned at the end of the constructor and used by every handler in this form, so it must
    ''' not be reassigned or left as Nothing once events can fire.
    ''' </summary>
    Friend m_oformcode As FormVisorNavHistoricoCode
    ''' <summary>
    ''' Built by InitWXPContextMenu and exposed through WinContextMenu; it stays Nothing if building
    ''' the menu failed.
    ''' </summary>
    Friend m_WXPcontextMenu As WinXPContextMenuGroup
#End Region

#Region " IResourceKeys "
    'Establecer los ResourceKeys
    Friend Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try

            ' El título del formulario 
            Me.ResourceKeyForText = "TextHistorico"

            ' Las etiquetas
            Me.labelEntidad.ResourceKeyForText = "TextColegiado"
            Me.LabelLiquidacionNum.ResourceKeyForText = "TextDocumentoNavision"
            Me.labelFechaFinal.ResourceKeyForText = "TextFechaFinal"
            Me.labelFechaInicial.ResourceKeyForText = "TextFechaInicial"
            Me.labelregistros.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
            Me.labeltipo.ResourceKeyForText = "TextTipoDocumento"
            Me.labelExp.ResourceKeyForText = "CAMPO.Expedientes.Expediente_Codigo + ',' + Convert(varchar,Documentos.Id_Documento)"

        Catch ex As LogSavedException
            ' A LogSavedException means the error has already been logged, so only its message is
            ' shown; any other exception is logged remotely first and then shown as the default
            ' error.
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub
#End Region

#Region " Overrides "

    'Cambio de valores de las constantes en caso de cambiar el idioma
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        ' The base class updates the inherited controls first, then the form code updates its own
        ' language-dependent values.
        Try
            ' Lo heredado
            MyBase.ChangeLanguage(oMultiLanguage)
            ' Ejecutar el code del formulario
            m_oformcode.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub

    'Carga el menú contextual
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            ' This returns the group as a WinPanel, so WinXPContextMenuGroup must derive from it.
            Return m_WXPcontextMenu
        End Get
    End Property

    Protected Overridable Sub InitWXPContextMenu()
        Try
            'Definición del menú contextual
            m_WXPcontextMenu = New WinXPContextMenuGroup

            'MENÚ 1
            Dim oMenu As New WinXPContextMenu
            ' Both menu groups use the same "TextVacio" key as their caption.
            oMenu.ResourceKeyForText = "TextVacio"
            ' Search runs the same validate-then-refresh sequence as pressing Enter in the filter
            ' text boxes.
            oMenu.AddMenuItem("TextBuscar", AddressOf Buscardoc)
            m_WXPcontextMenu.AddContextMenu(oMenu)

            'MENÚ 2
            oMenu = New WinXPContextMenu
            oMenu.ResourceKeyForText = "TextVacio"
            ' Both Ver and Imprimir call m_oformcode.Imprimir; they differ only in the Boolean
            ' argument.
            oMenu.AddMenuItem("TextMenuGestionEconomicaVer", AddressOf Ver)
            oMenu.AddMenuItem("TextImprimir", AddressOf Imprimir)

            m_WXPcontextMenu.AddContextMenu(oMenu)
        Catch ex As LogSavedException
            ' Unlike the other handlers here, this one does not show the message of the logged
            ' exception.
            ShowError(DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Adds no behaviour of its own; it only wraps the base call in the usual error handling.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        Try
            'Mostrar el modo del formulario heredado
            MyBase.ChangeDisplayMode(iMode)

        Catch ex As LogSavedException
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try

    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Menu handlers rethrow instead of showing an error, so whatever invokes the menu delegate
    ''' must handle the LogSavedException.
    ''' </summary>
    Private Sub Imprimir(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oformcode.Imprimir(True)
        Catch ex As LogSavedException
            ' Throw ex rethrows the same object, but its stack trace now starts at this line.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub Ver(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oformcode.Imprimir(False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' All loading is delegated, so every control must already exist, which InitializeComponent in
    ''' the constructor ensures.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oformcode.Form_Load()
        Catch ex As LogSavedException
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs first; if ValidarDelegacion throws, Refrescar is skipped and the grid keeps
    ''' its previous contents.
    ''' </summary>
    Private Sub Buscardoc(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oformcode.ValidarDelegacion()
            m_oformcode.Refrescar()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '.22.- INICIO INC Colegiado + Documento Navision
    Friend Sub textboxColegiado_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxColegiado.KeyDown
        Try
            ' Only Enter starts a search; other keys are left to the text box unchanged.
            If e.KeyCode = Keys.Enter Then
                m_oformcode.ValidarDelegacion()
                m_oformcode.Refrescar()
            End If
        Catch ex As LogSavedException
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub
    '.22.- FIN

    Friend Sub textboxLiq_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxNumLiquidacion.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                m_oformcode.ValidarDelegacion()
                m_oformcode.Refrescar()
            End If
        Catch ex As LogSavedException
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub

    Friend Sub textboxexpediente_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxExpediente.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                m_oformcode.ValidarDelegacion()
                m_oformcode.Refrescar()
            End If
        Catch ex As LogSavedException
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub

    Friend Sub textboxdocumento_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxDocumento.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                m_oformcode.ValidarDelegacion()
                m_oformcode.Refrescar()
            End If
        Catch ex As LogSavedException
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Every change of the selected document type is forwarded, including changes that happen while
    ''' the combo box is being filled.
    ''' </summary>
    Private Sub combotipo_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles combotipo.SelectedValueChanged
        Try
            m_oformcode.combotipo_SelectedValueChanged()
        Catch ex As LogSavedException
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub

    Private Sub Grid_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles gridHistorico.CellClick
        Try
            ' Column 0 is excluded, so clicking it does nothing. A click on column 2 opens the
            ' view. RowIndex is not checked, so a header cell with ColIndex 1 also calls
            ' Imprimir(False).
            If e.ColIndex > 0 Then
                m_oformcode.Imprimir(False)
            End If
        Catch ex As LogSavedException
            ' Rethrowing from a grid event handler sends the error back into the grid's event
            ' dispatch, not to ShowError.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
#End Region

End Class

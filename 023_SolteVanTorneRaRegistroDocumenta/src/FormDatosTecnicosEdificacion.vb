' Extends the EvlaRex technical building data form with a four-group context menu and sends three
' of its actions through a helper object. The constructor creates a
' FormDatosTecnicosEdificacionCode and passes it this form. Each navigation or economic concepts
' click goes from a form handler to the matching Friend method of that helper. The helper reads
' the form's identifiers, builds the target form and hands it back to the form's OnFormShow.
' Unexpected errors are logged where they arise and rethrown as LogSavedException, so the form's
' handlers only display them.
Option Strict On
Option Explicit On

Imports Generic
Imports Generic.Log


Imports Gui
Imports Gui.Forms

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.RegistroDocumental

Namespace SolteVan.TorneRa.RegistroDocumental

''' <summary>
''' Specialises the EvlaRex form of the same name. It rebuilds the context menu and hands
''' the navigation and economic concepts actions to FormDatosTecnicosEdificacionCode.
''' </summary>
Public Class FormDatosTecnicosEdificacion
    Inherits EvlaRex.RegistroDocumental.FormDatosTecnicosEdificacion


#Region " Private properties "

    ''' <summary>
    ''' Helper that runs the navigation and economic concepts actions. It stays Nothing until the
    ''' constructor reaches the line that creates it.
    ''' </summary>
    Private ofrmCode As FormDatosTecnicosEdificacionCode

#End Region


#Region " Constructor "

    ''' <summary>
    ''' Takes the same eight values as the base form and passes them on unchanged; the helper later
    ''' reads the form's IdExpediente, IdDocumento and related properties to open other forms.
    ''' </summary>
    Public Sub New(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal sExpediente As String, ByVal iTipoTrabajo As Integer, ByVal FormatoDocumento As Constantes.TiposFormatos, ByVal iEnvioCompleto As Integer, ByVal iIdTituloDocumento As Integer, ByVal iIdDelegacionTramite As Integer)
        ' MyBase.New runs before the Try block, so an exception from the base constructor reaches
        ' the caller instead of being shown in a message box.
        MyBase.New(IdExpediente, IdDocumento, sExpediente, iTipoTrabajo, FormatoDocumento, iEnvioCompleto, iIdTituloDocumento, iIdDelegacionTramite)
        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Created after InitializeComponent and given this form, so the helper can read its
            ' properties and call its OnFormShow.
            ofrmCode = New FormDatosTecnicosEdificacionCode(Me)

        Catch ex As Log.LogSavedException
            ' The helper throws LogSavedException after it has logged the error, so here the
            ' message is only shown.
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception has not been logged yet, so it is written to the remote log
            ' before the message is shown.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try
    End Sub

#End Region


#Region " Métodos heredados de Winform "

    ''' <summary>
    ''' Método heretado de winform
    ''' </summary>
    Protected Overrides Sub InitWinXPContextMenu()

        ' Assigns a fresh WinXPContextMenuGroup to m_WinXPcontextMenu, so whatever the field held
        ' before is replaced by the four menus built here, added in this order.
        Try
            'creamos el menú contextual sobre el formulario
            m_WinXPcontextMenu = New WinXPContextMenuGroup

            ' One variable is reused for all four menus; each instance is handed to AddContextMenu
            ' before the variable is pointed at the next New WinXPContextMenu.
            Dim oWXPcontextMenu As WinXPContextMenu
            oWXPcontextMenu = New WinXPContextMenu
            ' Text values here are resource keys, not literal captions.
            oWXPcontextMenu.ResourceKeyForText = "TextVacio"

            ' The returned items are kept in fields so their picture properties can be set after
            ' creation; both are bound to this class's CE handlers, which go through the helper.
            m_oWCMExpediente = oWXPcontextMenu.AddMenuItem("TextIraExpediente", AddressOf MenuIraExpedienteCE)
            m_oWCMDocumento = oWXPcontextMenu.AddMenuItem("TextIraDocumento", AddressOf MenuIradocumentoCE)
            m_oWCMExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            m_oWCMExpediente.PictureVisible = True
            m_oWCMDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            m_oWCMDocumento.PictureVisible = True

            m_WinXPcontextMenu.AddContextMenu(oWXPcontextMenu)

            oWXPcontextMenu = New WinXPContextMenu
            oWXPcontextMenu.ResourceKeyForText = "TextDatosTecnicos"

            ' Surface import, export, column, line deletion and clipboard items are bound to
            ' handlers that do not go through the helper.
            m_oWCMImportar = oWXPcontextMenu.AddMenuItem("TextImportarSuperficies", AddressOf MenuImportarSuperficies)
            m_oWCMExportar = oWXPcontextMenu.AddMenuItem("TextExportarSuperficiesExpediente", AddressOf MenuExportarSuperficies)
            m_oWCMAnadirColumnaCu = oWXPcontextMenu.AddMenuItem("TextAnadirColumnaCu", AddressOf MenuAnadirColumnaCu)
            m_oWCMEliminarSuperficies = oWXPcontextMenu.AddMenuItem("TextEliminarLineasSuperficies", AddressOf MenuEliminarLineasSuperficies)
            m_oWCMCopiarSuperficiesPortapapeles = oWXPcontextMenu.AddMenuItem("TextCopiarSuperficiesPortapales", AddressOf CopiarSuperficiesPortapales)

            m_WinXPcontextMenu.AddContextMenu(oWXPcontextMenu)

            oWXPcontextMenu = New WinXPContextMenu
            oWXPcontextMenu.ResourceKeyForText = "TextBaremacion"

            ' The fee scale group's edit, manual fees and delete items also bypass the helper.
            m_oWCMModificarBaremacion = oWXPcontextMenu.AddMenuItem("TextMenuEditarDatosTecnicosEdificacion", AddressOf EditarDatosTecnicosEdificacion)
            m_oWCMHonorariosManuales = oWXPcontextMenu.AddMenuItem("TextMenuHonorariosManuales", AddressOf EditarHonorariosManuales)
            m_oWCMEliminarBaremacion = oWXPcontextMenu.AddMenuItem("TextMenuEliminarDatosTecnicosEdificacion", AddressOf EliminarDatosTecnicosEdificacion)

            m_WinXPcontextMenu.AddContextMenu(oWXPcontextMenu)

            oWXPcontextMenu = New WinXPContextMenu
            oWXPcontextMenu.ResourceKeyForText = "TextMenuTramitacion"

            ' In this group only the economic concepts item reaches the helper, through the
            ' overridden MenuMuestraConceptosEconomicos; the phases item uses MenuMuestraFases as
            ' it stands.
            m_oWCMFases = oWXPcontextMenu.AddMenuItem("TextFases", AddressOf MenuMuestraFases)
            m_oWCMDatosEconomicos = oWXPcontextMenu.AddMenuItem("TextConceptosEconomicos", AddressOf MenuMuestraConceptosEconomicos)

            m_WinXPcontextMenu.AddContextMenu(oWXPcontextMenu)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Menú muestra los conceptos económicos
    ''' </summary>
    Protected Overrides Sub MenuMuestraConceptosEconomicos(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ' The helper opens the TorneRa economic concepts form for this form's record.
            ofrmCode.MuestraConceptosEconomicos()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Menú ir a expediente
    ''' </summary>
    Protected Sub MenuIraExpedienteCE(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ' The helper opens FormExpediente using IdExpediente only.
            ofrmCode.MenuIraExpedienteCE()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' menu ir a documento
    ''' </summary>
    Protected Sub MenuIradocumentoCE(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ' The helper opens FormDocumento with both IdExpediente and IdDocumento.
            ofrmCode.MenuIraDocumentoCE()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try

    End Sub

#End Region


End Class


''' <summary>
''' Holds one FormDatosTecnicosEdificacion and builds the forms its menu actions open. Each method
''' logs unexpected errors and rethrows them as LogSavedException, which the form displays.
''' </summary>
Public Class FormDatosTecnicosEdificacionCode

#Region " Private members "
    ''' <summary>
    ''' Form instance reference
    ''' </summary>
    Private m_frm As FormDatosTecnicosEdificacion
#End Region


#Region " Constructor "

    ''' <summary>
    ''' Only stores the form; the Try block follows the same log-and-rethrow pattern as the other
    ''' methods.
    ''' </summary>
    Public Sub New(ByVal frm As FormDatosTecnicosEdificacion)
        Try
            'Set the form that this object works for
            m_frm = frm
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' The original exception is logged here and replaced by a LogSavedException built
            ' without arguments, so callers receive no inner exception, only the sign that logging
            ' is done.
            Throw New LogSavedException
        End Try
    End Sub

#End Region


#Region " Métodos para heredar "

    ''' <summary>
    ''' Muestra los conceptos económicos
    ''' </summary>
    Friend Sub MuestraConceptosEconomicos()
        Try
            ' Passes the form's eight properties in the order its own constructor takes them. The
            ' namespace-qualified name selects the TorneRa form rather than one brought in by the
            ' EvlaRex import.
            Dim frmConceptosEconomicos As New TorneRa.RegistroDocumental.FormConceptosEconomicos(m_frm.IdExpediente, m_frm.IdDocumento, m_frm.ExpedienteCodigo, m_frm.IdTipoTrabajo, m_frm.TipoFormato, m_frm.EnvioCompleto, m_frm.IdTituloDocumento, m_frm.DelegacionTramite)

            ' Displaying the new form is left to the host form's OnFormShow.
            m_frm.OnFormShow(frmConceptosEconomicos, True)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Muestra el expediente
    ''' </summary>
    Friend Sub MenuIraExpedienteCE()

        Try

            Dim frmExpediente As New FormExpediente(m_frm.IdExpediente)

            m_frm.OnFormShow(frmExpediente, True)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' muestra el documento
    ''' </summary>
    Friend Sub MenuIraDocumentoCE()

        Try

            ' The document form needs both identifiers, while the expedient form above needs only
            ' IdExpediente.
            Dim frmDoc As New FormDocumento(m_frm.IdExpediente, m_frm.IdDocumento)
            m_frm.OnFormShow(frmDoc, True)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

End Class
End Namespace

' Extends the EvlaRex 2016 calculation technical data form with a four-group context menu and
' sends navigation and economic concepts clicks through FormDatosTecnicosNuevoCalculo2016Code. The
' constructor passes its nine arguments to the base form and then builds the helper with a
' reference to itself. Each routed handler calls a Friend method of the helper. That method builds
' the target form from the host's properties and shows it through the host's OnFormShow.
' Unexpected errors are logged where they arise and rethrown as LogSavedException, which the
' form's handlers display without logging again.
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
''' Specialises the EvlaRex form of the same name for the 2016 fee scheme. It rebuilds the
''' context menu and hands the navigation and economic concepts actions to
''' FormDatosTecnicosNuevoCalculo2016Code.
''' </summary>
Public Class FormDatosTecnicosNuevoCalculo2016
    Inherits EvlaRex.RegistroDocumental.FormDatosTecnicosNuevoCalculo2016


#Region " Private properties "

    ''' <summary>
    ''' Set in the constructor after InitializeComponent; the three routed handlers below call
    ''' through it.
    ''' </summary>
    Private ofrmCode As FormDatosTecnicosNuevoCalculo2016Code

#End Region


#Region " Constructor "

    ''' <summary>
    ''' Same arguments as the building form plus dtFechaEntrada, which goes only to the base
    ''' constructor; the helper never reads it.
    ''' </summary>
    Public Sub New(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, _
                   ByVal sExpediente As String, ByVal iTipoTrabajo As Integer, _
                   ByVal FormatoDocumento As Constantes.TiposFormatos, _
                   ByVal iEnvioCompleto As Integer, ByVal iIdTituloDocumento As Integer, _
                   ByVal iIdDelegacionTramite As Integer, ByVal dtFechaEntrada As DateTime)

        ' MyBase.New runs outside the Try block, so a failure in the base constructor propagates
        ' to the caller instead of being shown here.
        MyBase.New(IdExpediente, IdDocumento, sExpediente, iTipoTrabajo, FormatoDocumento, iEnvioCompleto, iIdTituloDocumento, iIdDelegacionTramite, dtFechaEntrada)

        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()

            ' The helper gets this form so it can read its identifiers and call its OnFormShow.
            ofrmCode = New FormDatosTecnicosNuevoCalculo2016Code(Me)

        Catch ex As Log.LogSavedException
            ' Already logged by the helper before being thrown, so only the message is shown.
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Other exceptions are logged first and then shown.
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

        ' Replaces whatever m_WinXPcontextMenu held with a new group holding four menus, added in
        ' the order below.
        Try
            'creamos el menú contextual sobre el formulario
            m_WinXPcontextMenu = New WinXPContextMenuGroup

            ' One variable is reused for each menu, and each instance is passed to AddContextMenu
            ' before the next New.
            Dim oWXPcontextMenu As WinXPContextMenu
            oWXPcontextMenu = New WinXPContextMenu
            oWXPcontextMenu.ResourceKeyForText = "TextVacio"

            m_oWCMExpediente = oWXPcontextMenu.AddMenuItem("TextIraExpediente", AddressOf MenuIraExpedienteCE)
            m_oWCMExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            m_oWCMExpediente.PictureVisible = True

            ' Title 219 only changes the caption key, because both branches bind the same
            ' MenuIradocumentoCE handler. With IdTituloDocumento = 219 the item uses
            ' "TextIraEncargo", and any other value uses "TextIraDocumento". Either click opens
            ' the same FormDocumento.
            If IdTituloDocumento = 219 Then
                m_oWCMDocumento = oWXPcontextMenu.AddMenuItem("TextIraEncargo", AddressOf MenuIradocumentoCE)
            Else
                m_oWCMDocumento = oWXPcontextMenu.AddMenuItem("TextIraDocumento", AddressOf MenuIradocumentoCE)
            End If

            ' Picture settings come after the If, so both captions get the same icon.
            m_oWCMDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            m_oWCMDocumento.PictureVisible = True

            m_WinXPcontextMenu.AddContextMenu(oWXPcontextMenu)

            oWXPcontextMenu = New WinXPContextMenu
            oWXPcontextMenu.ResourceKeyForText = "TextDatosTecnicos"

            ' The edit, use column and deletion items use handlers that do not go through the
            ' helper; "TextAnadirColumnaCu" is the same key the building form uses, but here it is
            ' bound to MenuAnadirUsos.
            m_oWCMEditarSuperficies = oWXPcontextMenu.AddMenuItem("TextEditarCalcular", AddressOf MenuEditar)
            m_oWCMAnadirUsos = oWXPcontextMenu.AddMenuItem("TextAnadirColumnaCu", AddressOf MenuAnadirUsos)
            m_oWCMEliminarSuperficies = oWXPcontextMenu.AddMenuItem("TextEliminarLineasSuperficies", AddressOf MenuEliminarLineasSuperficies)
            m_oWCMEliminarBaremacion = oWXPcontextMenu.AddMenuItem("TextMenuEliminarDatosTecnicosEdificacion", AddressOf MenuEliminarDatosTecnicosEdificacion)

            m_WinXPcontextMenu.AddContextMenu(oWXPcontextMenu)

            oWXPcontextMenu = New WinXPContextMenu
            oWXPcontextMenu.ResourceKeyForText = "TextMenuTramitacion"

            ' Bound to this form's overridden MuestraConceptosEconomicos(sender, e), not to the
            ' helper's parameterless method of the same name.
            m_oWCMDatosEconomicos = oWXPcontextMenu.AddMenuItem("TextConceptosEconomicos", AddressOf MuestraConceptosEconomicos)
            m_oWCMDatosEconomicos.ResourceKeyForPicture = "ImgConfirmado"

            m_WinXPcontextMenu.AddContextMenu(oWXPcontextMenu)

            oWXPcontextMenu = New WinXPContextMenu
            oWXPcontextMenu.ResourceKeyForText = "TextVacio"

            ' A fourth group, also keyed "TextVacio", holds only the refresh item, bound to
            ' RefrescarPantalla.
            m_oWCMrefrescar = oWXPcontextMenu.AddMenuItem("TextRefrescar", AddressOf RefrescarPantalla)
            m_oWCMrefrescar.ResourceKeyForPicture = "imgRefrescar"
            m_oWCMrefrescar.PictureVisible = True

            m_WinXPcontextMenu.AddContextMenu(oWXPcontextMenu)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Unlike the other handlers, this one shows only the default error text, without the
            ' exception message.
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Menú muestra los conceptos económicos
    ''' </summary>
    Protected Overrides Sub MuestraConceptosEconomicos(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The helper opens the TorneRa economic concepts form for this record.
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
            ' The helper opens FormDocumento whatever caption the item was given.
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
''' Holds one FormDatosTecnicosNuevoCalculo2016 and builds the forms its routed menu actions open.
''' Each method logs unexpected errors and rethrows them as LogSavedException for the form to
''' display.
''' </summary>
Public Class FormDatosTecnicosNuevoCalculo2016Code

#Region " Private members "
    ''' <summary>
    ''' Form instance reference
    ''' </summary>
    Private m_frm As FormDatosTecnicosNuevoCalculo2016
#End Region

#Region " Constructor "

    ''' <summary>
    ''' Only stores the form; the Try block keeps the log-and-rethrow pattern of the other methods.
    ''' </summary>
    Public Sub New(ByVal frm As FormDatosTecnicosNuevoCalculo2016)
        Try
            'Set the form that this object works for
            m_frm = frm
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' The original exception is logged and replaced by a LogSavedException built without
            ' arguments, so callers get no inner exception.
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
            ' Passes eight form properties in the same order as the building form's helper. The
            ' entry date the form was built with is not among them. The qualified name selects the
            ' TorneRa economic concepts form.
            Dim frmConceptosEconomicos As New TorneRa.RegistroDocumental.FormConceptosEconomicos(m_frm.IdExpediente, _
                                                                                                     m_frm.IdDocumento, _
                                                                                                     m_frm.ExpedienteCodigo, _
                                                                                                     m_frm.IdTipoTrabajo, _
                                                                                                     m_frm.TipoFormato, _
                                                                                                     m_frm.EnvioCompleto, _
                                                                                                     m_frm.IdTituloDocumento, _
                                                                                                     m_frm.DelegacionTramite)
            ' The host form's OnFormShow does the actual display.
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
            ' Only IdExpediente is needed to open the expedient.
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
            ' Both identifiers are needed, and the item's caption does not affect which form
            ' opens.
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

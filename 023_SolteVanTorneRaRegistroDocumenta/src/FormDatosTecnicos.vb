' Wraps the technical-data document window. FormDatosTecnicos extends the base technical-data
' form, builds its side menu and passes navigation and the economic-concepts action to a
' FormDatosTecnicosCode created in its constructor. The code-behind keeps a back-reference, reads
' the form's identifiers and opens the target windows through OnFormShow. From here,
' FormConceptosEconomicos is opened with the same expediente, work type, format, delivery, title
' and delegation values. Errors follow one scheme: the code-behind logs unexpected exceptions
' remotely and rethrows a LogSavedException, which the form handlers show without logging it
' again.
Imports SolteVan.EvlaRex.Entidades
Imports Gui.Forms

Imports Generic.Log

Namespace SolteVan.TorneRa.RegistroDocumental
#Region "Formulario"


Public Class FormDatosTecnicos
    Inherits EvlaRex.RegistroDocumental.FormDatosTecnicos

    ''' <summary>
    ''' Set only after InitializeComponent succeeds. If the designer setup or the code-behind
    ''' constructor throws, it stays Nothing, and every handler that uses it ends in the general
    ''' Exception branch.
    ''' </summary>
    Private ofrmCode As FormDatosTecnicosCode

    Public Sub New(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal sExpediente As String, ByVal iTipoTrabajo As Integer, ByVal FormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos, ByVal iEnvioCompleto As Integer, ByVal iIdTituloDocumento As Integer, ByVal iIdDelegacionTramite As Integer)

        MyBase.New(IdExpediente, IdDocumento, sExpediente, iTipoTrabajo, FormatoDocumento, iEnvioCompleto, iIdTituloDocumento, iIdDelegacionTramite)

        ' The designer call sits inside the Try, so a failure in it is logged and shown as an
        ' error dialog and the constructor still returns.
        Try

            'This call is required by the Windows Form Designer.
            InitializeComponent()
            ofrmCode = New FormDatosTecnicosCode(Me)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        End Try

    End Sub


#Region "Menu Principal"

    ''' <summary>
    ''' Builds four groups in order: untitled navigation, the technical-data editing actions, the
    ''' tramitación group with the economic-concepts entry, and a last untitled group holding
    ''' Refrescar. Both navigation labels are fixed here. In the general Exception branch, only the
    ''' default message is shown.
    ''' </summary>
    Protected Overrides Sub InitWinXPContextMenu()

        Try
            m_WinXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
            Dim oWinXPContextMenu As New Gui.Forms.WinXPContextMenu

            oWinXPContextMenu.ResourceKeyForText = "TextVacio"
            m_oWCMExpediente = oWinXPContextMenu.AddMenuItem("TextIraExpediente", _
                                                            AddressOf MenuIraExpedienteCE)
            m_oWCMExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            m_oWCMExpediente.PictureVisible = True

            m_oWCMDocumento = oWinXPContextMenu.AddMenuItem("TextIraDocumento", _
                                                  AddressOf MenuIradocumentoCE)
            m_oWCMDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            m_oWCMDocumento.PictureVisible = True

            m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)


            oWinXPContextMenu = New Gui.Forms.WinXPContextMenu
            oWinXPContextMenu.ResourceKeyForText = "TextDatosTecnicos"

            m_oWCMEditarSuperficies = oWinXPContextMenu.AddMenuItem("TextEditarCalcular", AddressOf MenuEditar)
            m_oWCMImportar = oWinXPContextMenu.AddMenuItem("TextImportarSuperficies", AddressOf MenuImportarSuperficies)
            m_oWCMAnadirUsos = oWinXPContextMenu.AddMenuItem("TextAnadirColumnaCu", AddressOf MenuAnadirUsos)
            m_oWCMEliminarSuperficies = oWinXPContextMenu.AddMenuItem("TextEliminarLineasSuperficies", AddressOf MenuEliminarLineasSuperficies)

            m_oWCMEliminarBaremacion = oWinXPContextMenu.AddMenuItem("TextMenuEliminarDatosTecnicosEdificacion", AddressOf MenuEliminarDatosTecnicosEdificacion)

            m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)

            oWinXPContextMenu = New Gui.Forms.WinXPContextMenu
            oWinXPContextMenu.ResourceKeyForText = "TextMenuTramitacion"

            m_oWCMDatosEconomicos = oWinXPContextMenu.AddMenuItem("TextConceptosEconomicos", AddressOf MuestraConceptosEconomicos)
            m_oWCMDatosEconomicos.ResourceKeyForPicture = "ImgConfirmado"

            m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)


            oWinXPContextMenu = New Gui.Forms.WinXPContextMenu
            oWinXPContextMenu.ResourceKeyForText = "TextVacio"

            m_oWCMrefrescar = oWinXPContextMenu.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)
            m_oWCMrefrescar.ResourceKeyForPicture = "imgRefrescar"
            m_oWCMrefrescar.PictureVisible = True

            m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' Overrides the base action so that the economic-concepts window opens through the
    ''' code-behind.
    ''' </summary>
    Protected Overrides Sub MuestraConceptosEconomicos(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ofrmCode.MuestraConceptosEconomicos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Bound by AddressOf in InitWinXPContextMenu. The catch pair shows a LogSavedException's
    ''' message and logs only other exceptions before showing them.
    ''' </summary>
    Protected Sub MenuIraExpedienteCE(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ofrmCode.MenuIraExpedienteCE()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        End Try

    End Sub


    Protected Sub MenuIradocumentoCE(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ofrmCode.MenuIraDocumentoCE()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        End Try

    End Sub

#End Region

End Class

#End Region

#Region "Code Behind"

Public Class FormDatosTecnicosCode

#Region "Atributos"

    ' Las diferentes capas que componen el formulario
    Private m_frm As FormDatosTecnicos

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Only stores the back-reference; unlike the economic-concepts code-behind, it sets no FormId.
    ''' </summary>
    Public Sub New(ByVal frm As FormDatosTecnicos)


        Try

            Me.m_frm = frm

        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown untouched; anything
            ' else is logged once here and replaced.
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Submits"

    ''' <summary>
    ''' Builds the economic-concepts window from this form's values and shows it. ExpedienteCodigo
    ''' goes in the sDocumentoCodigo position, so the new window receives the expediente code where
    ''' it expects a document code.
    ''' </summary>
    Friend Sub MuestraConceptosEconomicos()

        Try

            Dim ofrmDatosEconomicos As New FormConceptosEconomicos(Me.m_frm.IdExpediente, _
                    Me.m_frm.IdDocumento, Me.m_frm.ExpedienteCodigo, Me.m_frm.IdTipoTrabajo, Me.m_frm.TipoFormato, Me.m_frm.EnvioCompleto, Me.m_frm.IdTituloDocumento, Me.m_frm.DelegacionTramite)
            Me.m_frm.OnFormShow(ofrmDatosEconomicos, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Opens the expediente window for the form's IdExpediente. A failure while building or showing
    ''' it reaches the form handler as a LogSavedException.
    ''' </summary>
    Friend Sub MenuIraExpedienteCE()

        Try

            Dim ofrmExpediente As New FormExpediente(Me.m_frm.IdExpediente)
            Me.m_frm.OnFormShow(ofrmExpediente, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Opens the document window for the form's expediente and document ids, with the same log-once
    ''' error handling.
    ''' </summary>
    Friend Sub MenuIraDocumentoCE()

        Try

            Dim ofrmDocumento As New FormDocumento(Me.m_frm.IdExpediente, Me.m_frm.IdDocumento)
            Me.m_frm.OnFormShow(ofrmDocumento, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

End Class

#End Region

End Namespace

' Wraps an economic-concepts document window. FormConceptosEconomicos extends the base
' economic-data form, builds its side menu and forwards its navigation and technical-data clicks
' to a FormConceptosEconomicosCode. It creates that object in its constructor, and the object
' keeps a back-reference to the form. The code-behind reads identifiers from the form, opens the
' target windows through OnFormShow and never shows errors itself. It logs any unexpected
' exception remotely and replaces it with a LogSavedException. The form's handlers then show a
' LogSavedException's message without logging it again, and log only exceptions that arrive
' unlogged.
Imports SolteVan.EvlaRex.Entidades
Imports Gui.Forms

Imports Generic.Log

Namespace SolteVan.TorneRa.RegistroDocumental
#Region "Formulario"


Public Class FormConceptosEconomicos
    Inherits EvlaRex.RegistroDocumental.FormDatosEconomicos

    ''' <summary>
    ''' Created once in the constructor. If that creation throws, this field stays Nothing, and
    ''' every later menu handler that uses it ends in its general Exception branch, which logs the
    ''' error and shows the default message.
    ''' </summary>
    Private ofrmCode As FormConceptosEconomicosCode

    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sDocumentoCodigo As String, ByVal iTipoTrabajoDocumento As Integer, ByVal FormatoDocumento _
                   As ComponentesDeServidor.Constantes.TiposFormatos, ByVal iEnvioCompleto As Integer, ByVal iIdTituloDocumento As Integer, ByVal iIdDelegacionTramite As Integer)

        MyBase.New(iIdExpediente, iIdDocumento, sDocumentoCodigo, iTipoTrabajoDocumento, FormatoDocumento, iEnvioCompleto, iIdTituloDocumento, iIdDelegacionTramite)

        ' MyBase.New has already run here, so the code-behind reads DocumentoCodigo for FormId
        ' only after the base constructor has finished.
        Try
            ofrmCode = New FormConceptosEconomicosCode(Me)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        End Try

    End Sub

#Region " Menu principal"

    ''' <summary>
    ''' Builds three groups in order: an untitled navigation group, the economic-concepts actions,
    ''' and the tramitación group with the technical-data entry. Each item is made from a resource
    ''' key for its label and the handler to call. In the general Exception branch here, the dialog
    ''' shows only the default message, without ex.Message.
    ''' </summary>
    Protected Overrides Sub InitWinXPContextMenu()

        Try


            m_WinXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
            Dim oWinXPContextMenu As New Gui.Forms.WinXPContextMenu

            oWinXPContextMenu.ResourceKeyForText = "TextVacio"

            WinMenuExpediente = oWinXPContextMenu.AddMenuItem("TextIraExpediente", _
                                                            AddressOf MenuIraExpedienteCE)

            ' Both branches bind the same handler, and only the label key changes: TextIraEncargo
            ' when IdTituloDocumento is 219, and TextIraDocumento for any other value.
            If Me.IdTituloDocumento = 219 Then
                WinMenuDocumento = oWinXPContextMenu.AddMenuItem("TextIraEncargo", _
                    AddressOf MenuIradocumentoCE)
            Else
                WinMenuDocumento = oWinXPContextMenu.AddMenuItem("TextIraDocumento", _
                                        AddressOf MenuIradocumentoCE)
            End If


            ' Icons are set after the If so they apply to whichever label was chosen.
            WinMenuExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            WinMenuExpediente.PictureVisible = True
            WinMenuDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            WinMenuDocumento.PictureVisible = True


            m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)


            oWinXPContextMenu = New Gui.Forms.WinXPContextMenu

            oWinXPContextMenu.ResourceKeyForText = "TextConceptosEconomicos"

            WinMenuEditarInfo = oWinXPContextMenu.AddMenuItem("TextMenuConceptosEconomicosEditarInfo", AddressOf EditarConceptosEconomicosInfoColegiados)

            WinMenuPorcentajesColegiadosEquitativos = oWinXPContextMenu.AddMenuItem("TextMenuConceptosEconomicosPorcentajesColegiadosEquitativos", AddressOf PorcentajesColegiadosEquitativos)


            WinMenuEliminarMinuta = oWinXPContextMenu.AddMenuItem("TextEliminarMinuta", AddressOf MenuEliminarMinuta)

            WinMenuEditarResena = oWinXPContextMenu.AddMenuItem("TextEditarResena", AddressOf MenuEditarResena)

            WinMenuPrevisualizarConceptos = oWinXPContextMenu.AddMenuItem("TextMenuConceptosEconomicosPrevisualizarAportaciones", AddressOf ConceptosEconomicosPrevisualizar)


            m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)


            oWinXPContextMenu = New Gui.Forms.WinXPContextMenu
            oWinXPContextMenu.ResourceKeyForText = "TextMenuTramitacion"
            WinMenuBaremacion = oWinXPContextMenu.AddMenuItem("TextDatosTecnicos", AddressOf MuestraBaremacion)

            m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' Overrides the base menu action so that the technical-data window opens through the
    ''' code-behind, which trims the document code and picks the window to show.
    ''' </summary>
    Protected Overrides Sub MuestraBaremacion(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ofrmCode.MostrarDatosTecnicos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' Bound by AddressOf in InitWinXPContextMenu. It only forwards to the code-behind and turns
    ''' any exception into an error dialog.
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

Public Class FormConceptosEconomicosCode

#Region "Atributos"

    ' Las diferentes capas que componen el formulario
    Private m_frm As FormConceptosEconomicos

    Private KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL As String = "TiposDocumentosObraOficial"
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Stores the back-reference and builds FormId from a fixed prefix; for example, document code
    ''' A12 gives "DocEco. A12".
    ''' </summary>
    Public Sub New(ByVal frm As FormConceptosEconomicos)

        Try
            Me.m_frm = frm

            Me.m_frm.FormId = "DocEco. " + Me.m_frm.DocumentoCodigo

        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown untouched. Any other
            ' exception is logged once here and replaced, so the form does not log it again.
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Public Sub New(ByVal frm As FormConceptosEconomicos, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpedienteCodigo As String)

        Try

            Me.m_frm = frm

            Me.m_frm.FormId = "DocEco. " + Me.m_frm.DocumentoCodigo


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Submits"

    ''' <summary>
    ''' Opens the technical-data window for this document. It passes the trimmed code, the form's
    ''' identifiers and a final 0 to UtilidadesCE.IrADatosTecnicos, and shows nothing if that
    ''' returns Nothing. The wait cursor is restored in Finally whether or not the call throws.
    ''' </summary>
    Friend Sub MostrarDatosTecnicos()
        Dim oDatosTecnicosComponent As New ComponentesDeServidor.RegistroDocumental.DatosTecnicos
        Try
            Me.m_frm.Cursor = Cursors.WaitCursor
            ' Refresh repaints at once so the wait cursor shows before IrADatosTecnicos runs.
            Me.m_frm.Refresh()

            Dim sCodigoDocumento As String = Me.m_frm.DocumentoCodigo
            ' Only a comma after the first character cuts the code: "A12,B3" becomes "A12", while
            ' ",B3" (index 0) and "A12" (index -1) pass unchanged.
            If Me.m_frm.DocumentoCodigo.IndexOf(",") > 0 Then
                sCodigoDocumento = Me.m_frm.DocumentoCodigo.Substring(0, Me.m_frm.DocumentoCodigo.IndexOf(","))
            End If

            Dim oFrm As Gui.Forms.WinForm = UtilidadesCE.IrADatosTecnicos(Me.m_frm.FechaEntradaDocumento, Me.m_frm.IdExpediente, _
                       Me.m_frm.IdDocumento, sCodigoDocumento, Me.m_frm.IdTipoTrabajo, Me.m_frm.TipoFormato, Me.m_frm.EnvioCompleto, Me.m_frm.IdTituloDocumento, Me.m_frm.DelegacionTramite, 0)

            If Not (oFrm Is Nothing) Then
                Me.m_frm.OnFormShow(oFrm, True)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_frm.Cursor = Cursors.Default
            oDatosTecnicosComponent = Nothing
        End Try
    End Sub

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
    ''' Opens the document window for the form's expediente and document ids. Errors follow the same
    ''' log-once rule as the other code-behind methods.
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

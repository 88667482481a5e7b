' Builds the technical-data form for one document and hands almost all of its work to a
' FormDatosTecnicosCode instance, created in the constructor from the form itself and the
' expediente, document, title, format, complete-submission, delegation and work-type values. Grid,
' form and menu events do little more than call the matching method on that object inside one
' shared error pattern. Construction runs in a fixed order: code object, designer controls,
' resource keys, then the context menu. The context menu is built as five groups whose items also
' forward to the code object, and it is exposed through IContextMenuProvider. Closing disposes the
' top-level controls and marks the form's Tag so the forced collection runs once.
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Log.Client
Imports Generic.Log
Imports Gui.Forms


Partial Public Class FormDatosTecnicos
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' Any exception in the steps below is reported and swallowed, so the form is still returned
    ''' but may be partly initialised; a failure in InitializeComponent, for example, leaves the
    ''' resource keys and the context menu unset.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpedienteCodigo As String, ByVal iIdTipoTrabajoDocumento As Integer, ByVal iFormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos, ByVal iEnvioCompleto As Integer, ByVal iIdTituloDocumento As Integer, ByVal iIdDelegacionTramite As Integer)
        Try
            ' All spaces are removed from the code, so "AB 12 3" is stored as "AB123".
            m_sExpedienteCodigo = Replace(sExpedienteCodigo, " ", "")
            ' The code object receives Me before InitializeComponent runs, so the designer
            ' controls do not exist yet while it is being constructed.
            m_oFrmCode = New FormDatosTecnicosCode(Me, iIdExpediente, iIdDocumento, iIdTituloDocumento, iFormatoDocumento, iEnvioCompleto, iIdDelegacionTramite, iIdTipoTrabajoDocumento)
            m_iIdTipoDocumentoTitulo = iIdTituloDocumento
            InitializeComponent()
            ' Keys are set on the designer's control fields, which are only created by
            ' InitializeComponent, so this call must follow it.
            SetResourceKeys()
            ' The menu is built last because its items are wired to handlers that reach
            ' m_oFrmCode, which must already exist.
            InitWinXPContextMenu()
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Declaraciones de Eventos
#Region " Eventos "

    ''' <summary>
    ''' The grid handlers in this region pass the event to the method of the same name on
    ''' m_oFrmCode, which holds the grid logic; the form only adds the error handling.
    ''' </summary>
    Private Sub GridSuperficies_CurrentCellControlLostFocus(sender As System.Object, e As System.Windows.Forms.ControlEventArgs) Handles GridSuperficies.CurrentCellControlLostFocus
        Try
            m_oFrmCode.GridSuperficies_CurrentCellControlLostFocus(sender, e)

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub GridSuperficies_RowInserting(sender As Object, e As GridRowEventArgs) Handles GridSuperficies.RowInserting
        Try
            ' Only the row arguments are passed on, not the sender.
            m_oFrmCode.GridSuperficies_RowInserting(e)

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_RowsDeleted(sender As Object, e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles GridSuperficies.RowsDeleted
        Try
            ' Like RowInserting, only the range arguments are forwarded.
            m_oFrmCode.GridSuperficies_RowsDeleted(e)

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub


    ''' <summary>
    ''' Handles key presses in GridSuperficies' current cell and passes both sender and arguments to
    ''' the code object.
    ''' </summary>
    Private Sub GridSuperficiesPlanta_CurrentCellKeyDown(sender As Object, e As KeyEventArgs) Handles GridSuperficies.CurrentCellKeyDown
        Try
            m_oFrmCode.GridSuperficies_CurrentCellKeyDown(sender, e)
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_CellClick(sender As Object, e As GridCellClickEventArgs) Handles GridSuperficies.CheckBoxClick
        Try
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_CurrentCellChanged(sender As Object, e As EventArgs) Handles GridSuperficies.CurrentCellChanged
        Try
            ' Sender and arguments are both forwarded, so the code object can tell which grid
            ' raised the change.
            m_oFrmCode.GridSuperficies_CurrentCellChanged(sender, e)

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_CellMouseHover(sender As Object, e As GridCellMouseEventArgs) Handles GridSuperficies.CellMouseHover
        Try
            ' Hovering over a grid cell is forwarded with its mouse arguments.
            m_oFrmCode.GridSuperficies_CellMouseHover(sender, e)
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Load runs after the constructor has finished, so by the time the code object fills the form
    ''' the controls, resource keys and menu items already exist.
    ''' </summary>
    Private Sub FormDatosTecnicos_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Try
            m_oFrmCode.FormDatosTecnicos_Load()

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Closing never shows a message: a LogSavedException is ignored and any other exception is
    ''' only logged remotely.
    ''' </summary>
    Private Sub FormDatosTecnicos_Closed(sender As System.Object, e As System.EventArgs) Handles Me.Closed
        Try

            ' The controls are copied to an array first because disposing a control removes it
            ' from its parent's Controls, which would change the collection while it is being
            ' enumerated; with no controls the upper bound is -1 and the array is empty.
            Dim aControls(Me.Controls.Count - 1) As Windows.Forms.Control
            Me.Controls.CopyTo(aControls, 0)
            For Each oControl As Windows.Forms.Control In aControls
                If oControl IsNot Nothing Then
                    oControl.Dispose()
                    oControl = Nothing
                End If
            Next
            ' Tag is marked Closed after the first pass, so a later pass through this handler does
            ' not force another garbage collection.
            If Me.Tag = "" Then GC.Collect()
            Me.Tag = "Closed"
        Catch ex As LogSavedException

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

        End Try
    End Sub

    Private Sub buttonFinalizar_Click(sender As System.Object, e As System.EventArgs) Handles buttonFinalizar.Click
        Try
            ' Finishing is left entirely to the code object.
            m_oFrmCode.FormDatosTecnicos_Finalizar()

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region


    

#Region "Código añadido por el diseñador"
    ''' <summary>
    ''' The menu handlers below are bound with AddressOf in InitWinXPContextMenu, so their (sender,
    ''' e) signature has to stay compatible with what AddMenuItem accepts.
    ''' </summary>
    Protected Sub MenuIraExpediente(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.MenuIrAExpediente()
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Overridable, so a derived form can replace the navigation to the document.
    ''' </summary>
    Protected Overridable Sub MenuIraDocumento(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.MenuIrADocumento()
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Protected Sub MenuAnadirUsos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.MenuAnadirUsos()
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuEditar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.MenuEditar()
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuImportarSuperficies(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.ImportarSuperficies()
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Public, so it can be called from outside the form as well as from the menu; if Refrescar
    ''' throws, ModoConsulta and HabilitacionForm are skipped for that call.
    ''' </summary>
    Public Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.Refrescar()
            m_oFrmCode.ModoConsulta()
            m_oFrmCode.HabilitacionForm()

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only attaches resource keys to controls; the text itself is looked up from these keys
    ''' outside this method. It runs from the constructor and again through IResourceKeys.
    ''' </summary>
    Friend Sub SetResourceKeys()
        Try
            buttonGuardar.ResourceKeyForText = "TextGuardar"
            buttonCancelar.ResourceKeyForText = "TextCancelar"
            buttonFinalizar.ResourceKeyForText = "TextFinalizar"
            LabelNumeroViviendas.ResourceKeyForText = "TextNumeroViviendasNuevas"
            labelNumeroViviendasAfectadas.ResourceKeyForText = "TextNumeroViviendasAfectadasIncremento"
            labelPem.ResourceKeyForText = "TextPEM"
            LabelSuperficie.ResourceKeyForText = "TextSuperficie"
            labelPrecioVisado.ResourceKeyForText = "TextPrecioVisado"
            labelPrecioFinal.ResourceKeyForText = "TextPrecioFinal"

            labelComplejidad.ResourceKeyForText = "textComplejidad"
            LabelComplejidadFinal.ResourceKeyForText = "textComplejidadFinal"
            labelMotivo.ResourceKeyForText = "TextMotivo"

            LabelSuperficie.ResourceKeyForText = "TextSuperficie2"
            labelConfirmacion.ResourceKeyForText = "TextBaremacionConfirmada"
            pictureConfirmacion.ResourceKeyForImage = "imgDatosTecnicosConfirmados"
            GroupBoxTiposModificaciones.ResourceKeyForText = "TextTipoDocumentoReg"
            GroupBoxDocumentacionParcial.ResourceKeyForText = "TextDocumentacionParcialVisada"
            GroupBoxTipoObra.ResourceKeyForText = "TextTipoObra"
            groupboxsuperfcies.ResourceKeyForText = "TextUsosSuperficies"
            groupDatos.ResourceKeyForText = "TextDatosEstadisticos"

            GroupBoxComplejidad.ResourceKeyForText = "TextComplejidadSupervision"

            chkDemolicionParcial.ResourceKeyForText = "TextDemolicionParcial"
            chkReformaParcial.ResourceKeyForText = "TextReformaParcial"
            chkReformaCompleta.ResourceKeyForText = "TextReformaCompleta"
            chkObraNueva.ResourceKeyForText = "TextObraNueva"
            chkEdificacion.ResourceKeyForText = "TextEdificacion"
            chkElementosSingulares.ResourceKeyForText = "TextElementosSingulares"
            chkCambioUso.ResourceKeyForText = "TextCambioUso"
            chkDireccionVisada.ResourceKeyForText = "TextDireccionVisada"

            rbtModificacionesSustanciales.ResourceKeyForText = "TextSustanciales"
            rbtModificacionesNoSustanciales.ResourceKeyForText = "TextNoSustanciales"
            GroupBoxSustanciales.ResourceKeyForText = "TextVacio"

            CheckBoxAdicional.ResourceKeyForText = "TextDocumentacionAdicional"
            CheckBoxCambiosEdif.ResourceKeyForText = "TextModificacionesAfectanEdificacion"
            CheckBoxCambiosNonEdif.ResourceKeyForText = "TextModificacionesNoAfectanEdificacion"
            CheckBoxNuevoDocumento.ResourceKeyForText = "TextTipoNuevoDocumento"
            CheckBoxModificacions.ResourceKeyForText = "TextModificacionesDocumentacionVisada"
            chkDireccionVisada.ResourceKeyForText = "TextDireccionVisadaEfectosFacturados"

            LabeltipoInstalaciones.ResourceKeyForText = "TextTipoInstalaciones"
            LabelTipoReformaParcial.ResourceKeyForText = "TextTipoReformaParcial"

            ChkSuperficiesNoRequierenRevisionNormativa.ResourceKeyForText = "TextHaySuperficiesNoRequierenRevisionDeNormativa"

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Interface entry point; it shares the same key assignments as the constructor by calling the
    ''' Friend method.
    ''' </summary>
    Private Sub IResourceKeys_SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        SetResourceKeys()
    End Sub

    ''' <summary>
    ''' Rebuilds the texts for a new language, then the title, then lets the code object update its
    ''' own language-dependent parts.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(oMultiLanguage As ResourcesPool)
        Try


            ' The Finalizar button shows the Continuar key while m_dlgFinalizingAction is set and
            ' the Finalizar key otherwise; the choice is made before the base call.
            If m_dlgFinalizingAction IsNot Nothing Then
                buttonFinalizar.ResourceKeyForText = "TextContinuar"
            Else
                buttonFinalizar.ResourceKeyForText = "TextFinalizar"
            End If

            MyBase.ChangeLanguage(oMultiLanguage)
            ' The title is the resource text, a space, then ExpedienteCodigo.
            Me.Text = ResourcesPool.GetString("TextDocDatosTecnicos") & " " & ExpedienteCodigo
            m_oFrmCode.ChangeLanguage(oMultiLanguage)
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Holds every context-menu group of this form; it is Nothing until InitWinXPContextMenu
    ''' creates it and is returned by WinContextMenu.
    ''' </summary>
    Protected m_WinXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Builds five menu groups, each a WinXPContextMenu added to m_WinXPcontextMenu in order:
    ''' navigation, surface editing, calculation, processing, and document navigation with refresh.
    ''' Items are kept in fields so other code can enable, disable or relabel them.
    ''' </summary>
    Protected Overridable Sub InitWinXPContextMenu()
        Dim oMnu As WinXPContextMenu
        Try
            ' A new group is created on each call, replacing any earlier one.
            m_WinXPcontextMenu = New WinXPContextMenuGroup

            'Menu Ir aExpediente
            oMnu = New WinXPContextMenu
            oMnu.ResourceKeyForText = "TextVacio"
            ' AddMenuItem takes the text key and the handler and returns the created item, which
            ' is stored so it can be given a picture here and changed later.
            m_oWCMExpediente = oMnu.AddMenuItem("TextIraExpediente", AddressOf MenuIraExpediente)
            m_oWCMExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            m_oWCMExpediente.PictureVisible = True

            m_oWCMDocumento = oMnu.AddMenuItem("TextIraDocumento", AddressOf MenuIraDocumento)
            m_oWCMDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            m_oWCMDocumento.PictureVisible = True

            ' The group only receives the menu after its items have been added.
            m_WinXPcontextMenu.AddContextMenu(oMnu)

            'Menu Editar Superficies
            oMnu = New WinXPContextMenu
            oMnu.ResourceKeyForText = "TextDatosTecnicos"

            ' The four surface items share the header key TextDatosTecnicos.
            m_oWCMEditarSuperficies = oMnu.AddMenuItem("TextEditarCalcular", AddressOf MenuEditar)

            m_oWCMImportar = oMnu.AddMenuItem("TextImportarSuperficies", AddressOf MenuImportarSuperficies)

            m_oWCMAnadirUsos = oMnu.AddMenuItem("TextAnadirColumnaCu", AddressOf MenuAnadirUsos)

            m_oWCMEliminarSuperficies = oMnu.AddMenuItem("TextEliminarLineasSuperficies", AddressOf MenuEliminarLineasSuperficies)

            m_WinXPcontextMenu.AddContextMenu(oMnu)

            'Menu Baremacion
            oMnu = New WinXPContextMenu
            oMnu.ResourceKeyForText = "TextVacio"

            ' When TORNERA is True, these items are never created: confirm, unconfirm
            ' and edit calculation, Visado, and next and previous document. Their fields stay
            ' Nothing, so any code that touches them must check first.
            If TORNERA = False Then
                m_oWCMConfirmarBaremacion = oMnu.AddMenuItem("TextMenuConfirmarCalculoComplejidad", AddressOf ConfirmarCalculo)
                m_oWCMDesconfirmarBaremacion = oMnu.AddMenuItem("TextMenuDesConfirmarCalculoComplejidad", AddressOf DesConfirmarCalculo)
                ' The unconfirm item starts disabled, while confirm and edit stay enabled.
                Me.m_oWCMDesconfirmarBaremacion.Enabled = False
                m_oWCMEditarCalculo = oMnu.AddMenuItem("TextMenuEditarCalculoComplejidad", AddressOf MenuEditarCalculo)
            End If
            ' This delete item is added whatever TORNERA is, so this group always has at least one
            ' item.
            m_oWCMEliminarBaremacion = oMnu.AddMenuItem("TextMenuEliminarDatosTecnicosEdificacion", AddressOf MenuEliminarDatosTecnicosEdificacion)

            m_WinXPcontextMenu.AddContextMenu(oMnu)
            'Menu Conceptos economicos
            oMnu = New WinXPContextMenu
            oMnu.ResourceKeyForText = "TextMenuTramitacion"
            m_oWCMDatosEconomicos = oMnu.AddMenuItem("TextConceptosEconomicos", AddressOf MuestraConceptosEconomicos)
            m_oWCMDatosEconomicos.ResourceKeyForPicture = "Imgcorrectomenu"
            ' As in the previous group, the Visado item exists only when TORNERA is False, while
            ' the economic-concepts item is always present.
            If TORNERA = False Then
                m_oWCMVisar = oMnu.AddMenuItem("TextVisado", AddressOf MenuMuestraVisar)
                m_oWCMVisar.ResourceKeyForPicture = "imgcorrectomenu"
            End If
            m_WinXPcontextMenu.AddContextMenu(oMnu)

            oMnu = New WinXPContextMenu
            oMnu.ResourceKeyForText = "TextVacio"
            If TORNERA = False Then
                m_oWCMSiguiente = oMnu.AddMenuItem("TextDocumentoSiguiente", AddressOf Menusiguiente)
                m_oWCMAnterior = oMnu.AddMenuItem("TextDocumentoAnterior", AddressOf Menuanterior)
            End If
            ' Refresh is added in every case, so the last group is never empty.
            m_oWCMrefrescar = oMnu.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)
            m_oWCMrefrescar.ResourceKeyForPicture = "imgRefrescar"
            m_oWCMrefrescar.PictureVisible = True
            m_WinXPcontextMenu.AddContextMenu(oMnu)

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public ReadOnly Property WinContextMenu As WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WinXPcontextMenu
        End Get
    End Property

End Class

' Sets up the localized text and the context menu for the building technical-data form, and
' handles its activation and refresh. Two methods give the controls of the baremación and
' superficies layouts resource keys instead of literal text. InitWinXPContextMenu builds five
' grouped menus, keeps each item in an m_oWCM field, and adds or leaves out several items
' depending on ComponentesDeServidor.Constantes.TORNERA. WinContextMenu hands that group to the
' IContextMenuProvider caller. Most methods share one error pattern: an already logged
' LogSavedException only shows its message, and any other exception is logged remotely and then
' shown as a generic error.
#Region "Imports"

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor

#End Region ' Imports

Partial Public Class FormDatosTecnicosEdificacion
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

#Region "Delegados"

    Public Delegate Sub BeforeCloseAction()
    Public Delegate Sub FinalizingAction()
    ''' <summary>
    ''' The parameters match the three values the Activated handler passes when it raises
    ''' FormFocoDatosTecnicosAExplorador: the expediente id, the document id and the form's Name.
    ''' </summary>
    Public Delegate Sub FormFocoDatosTecnicosAExploradorEventHandler(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFormName As String)

#End Region

#Region "Variables"

#End Region

#Region "Menús"

#End Region

#Region "Controles"

#End Region

#Region "Formulário de baremacion"
    ''' <summary>
    ''' Assigns resource keys to the baremación layout, including the form's own title key.
    ''' SetResourceKeysSuperficies does not set that title key. Both methods give buttonCancelar the
    ''' same key, so calling either one, or both in any order, leaves that button the same.
    ''' </summary>
    Private Sub SetResourceKeysBaremacion()
        Try
            'Labels
            Me.ResourceKeyForText = "TextDocDatosTecnicos"
            Me.labelTipoBaremacion.ResourceKeyForText = "TextBaremacionTipo"
            Me.LabelHonorariosRec.ResourceKeyForText = "TextHonorariosRecomendados"
            Me.labelHonorariosFinales.ResourceKeyForText = "TextHonorariosFinales"
            Me.labelHonorariosReales.ResourceKeyForText = "TextHonorariosReales"

            Me.labelPmbActual.ResourceKeyForText = "TextPmbActual"
            Me.labelPmbEntrada.ResourceKeyForText = "TextPmbEntrada"
            Me.labelPmbAplicacion.ResourceKeyForText = "TextPmbAplicacion"

            'Buttons
            Me.buttonGuardar.ResourceKeyForText = "TextAceptar"
            Me.buttonCancelar.ResourceKeyForText = "TextCancelar"

            'GroupBoxs
            Me.groupPresupuestos.ResourceKeyForText = "TextPresupuestos"
            Me.groupHonorarios.ResourceKeyForText = "TextBases"
            Me.groupboxBaremacion.ResourceKeyForText = "TextBaremacion"
            Me.groupfases.ResourceKeyForText = "TextFases"
            Me.groupCoeficientes.ResourceKeyForText = "TextCoeficientesActualizacion"
            Me.GroupMcModulo.ResourceKeyForText = "TextMcyModulo"

            Me.labelMotivo.ResourceKeyForText = "TextMotivo"
            Me.labelCa.ResourceKeyForText = "TextCa"
            Me.LabelCaAnual.ResourceKeyForText = "TextCaAnual"
            Me.LabelMcNegativo.ResourceKeyForText = "TextMcNegativo"
            Me.LabelMcPositivo.ResourceKeyForText = "TextMcPositivo"
            Me.LabelMcAnterior.ResourceKeyForText = "TextMcAnterior"
            Me.labelModulo.ResourceKeyForText = "TextModulo"
            Me.labelConfirmacion.ResourceKeyForText = "TextBaremacionConfirmada"

            'Label y PictureBox Confirmacion
            Me.pictureConfirmacion.ResourceKeyForImage = "imgdatostecnicosconfirmados"

            'detalle
            Me.WinLabelDetalle.ResourceKeyForText = "TextVacio"

            'boton basico+visado
            Me.CheckBoxBasico.ResourceKeyForText = "TextBaremacionEjecucionConBasicoVisado"

            'buttonFinalizar
            Me.buttonFinalizar.ResourceKeyForText = "TextFinalizar"

        Catch ex1 As LogSavedException
            ' A LogSavedException has already been recorded, so only its message is shown. Any
            ' other exception falls through to the next Catch, which logs it remotely before
            ' showing the generic error.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex2 As Exception
            LogClient.SaveErrorInRemoteLogFile(ex2)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Formulário de Superficies"
    ''' <summary>
    ''' Assigns resource keys to the superficies layout. Its accept button is
    ''' ButtonGuardarDatosTecnicos rather than buttonGuardar. LabelMcPos and LabelMcNeg reuse the
    ''' keys that the baremación layout gives LabelMcPositivo and LabelMcNegativo, so both layouts
    ''' show the same text for those labels.
    ''' </summary>
    Private Sub SetResourceKeysSuperficies()
        Try
            Me.ButtonGuardarDatosTecnicos.ResourceKeyForText = "TextAceptar"
            Me.buttonCancelar.ResourceKeyForText = "TextCancelar"

            Me.GroupSuperficies.ResourceKeyForText = "TextDatosTecnicos"
            Me.LabelNumeroViviendas.ResourceKeyForText = "TextNumeroViviendas"
            Me.labelNumeroViviendasAfectadas.ResourceKeyForText = "TextNumeroViviendasAfectadas"
            Me.labelPem.ResourceKeyForText = "TextPEM"
            Me.LabelSuperficie.ResourceKeyForText = "TextSuperficie"
            Me.LabelMcPos.ResourceKeyForText = "TextMcPositivo"
            Me.LabelMcNeg.ResourceKeyForText = "TextMcNegativo"

        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex2 As Exception
            LogClient.SaveErrorInRemoteLogFile(ex2)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Menú Contextual"

    ''' <summary>
    ''' Inicialización de Menus contextuales
    ''' </summary>
    Protected Overridable Sub InitWinXPContextMenu()
        Try
            ' A new group is created on every call and replaces the one held before. The m_oWCM
            ' fields are reassigned in the same way, so after a second call they point to the new
            ' items, not to the ones already on screen.
            m_WinXPcontextMenu = New WinXPContextMenuGroup

            ' One variable is reused for all five groups. Each instance is added to
            ' m_WinXPcontextMenu before the next New replaces it, so moving an AddContextMenu call
            ' below the following New would drop a group.
            Dim oContextMenu As WinXPContextMenu = Nothing

#Region "Documentos Asociados"

            oContextMenu = New WinXPContextMenu

            ' TextVacio is used as the header key for the groups that have no title, both this one
            ' and the bottom group.
            oContextMenu.ResourceKeyForText = "TextVacio"

            ' AddMenuItem returns the item it creates. Keeping it in a field lets the rest of the
            ' form set its picture, Enabled state and so on later. The handler is wired once,
            ' through AddressOf.
            m_oWCMExpediente = oContextMenu.AddMenuItem("TextIraExpediente", AddressOf Me.MenuIraExpediente)
            m_oWCMDocumento = oContextMenu.AddMenuItem("TextIraDocumento", AddressOf Me.MenuIraDocumento)

            m_oWCMExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            m_oWCMExpediente.PictureVisible = True
            m_oWCMDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            m_oWCMDocumento.PictureVisible = True

            m_WinXPcontextMenu.AddContextMenu(oContextMenu)

#End Region

#Region "Datos Técnicos"

            oContextMenu = New WinXPContextMenu

            oContextMenu.ResourceKeyForText = "TextDatosTecnicos"

            m_oWCMImportar = oContextMenu.AddMenuItem("TextImportarSuperficies", AddressOf Me.MenuImportarSuperficies)
            m_oWCMExportar = oContextMenu.AddMenuItem("TextExportarSuperficiesExpediente", AddressOf Me.MenuExportarSuperficies)
            ' When TORNERA is set, m_oWCMDesagregar and m_oWCMCambiarVista are never
            ' created and stay Nothing, so any code that touches them must check for Nothing.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                m_oWCMDesagregar = oContextMenu.AddMenuItem("TextDesagregarSuperficies", AddressOf Me.MenuDesagregarSuperficies)
                m_oWCMCambiarVista = oContextMenu.AddMenuItem("TextCambiarVistaSuperficies", AddressOf Me.MenuTransformar)
            End If

            ' This item is always added, but it is only enabled when TORNERA is set.
            m_oWCMAnadirColumnaCu = oContextMenu.AddMenuItem("TextAnadirColumnaCu", AddressOf Me.MenuAnadirColumnaCu)
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                m_oWCMAnadirColumnaCu.Enabled = False
            End If

            ' Both items are added whatever the value of TORNERA, so they come after the
            ' conditional items in the menu order.
            m_oWCMEliminarSuperficies = oContextMenu.AddMenuItem("TextEliminarLineasSuperficies", AddressOf Me.MenuEliminarLineasSuperficies)
            m_oWCMCopiarSuperficiesPortapapeles = oContextMenu.AddMenuItem("TextCopiarSuperficiesPortapales", AddressOf Me.CopiarSuperficiesPortapales)
            m_WinXPcontextMenu.AddContextMenu(oContextMenu)

#End Region

#Region "Baremacion"

            oContextMenu = New WinXPContextMenu

            oContextMenu.ResourceKeyForText = "TextBaremacion"

            ' All three of these items are always present. Only the confirm item depends on
            ' TORNERA.
            m_oWCMModificarBaremacion = oContextMenu.AddMenuItem("TextMenuEditarDatosTecnicosEdificacion", AddressOf Me.EditarDatosTecnicosEdificacion)
            m_oWCMHonorariosManuales = oContextMenu.AddMenuItem("TextMenuHonorariosManuales", AddressOf Me.EditarHonorariosManuales)
            m_oWCMEliminarBaremacion = oContextMenu.AddMenuItem("TextMenuEliminarDatosTecnicosEdificacion", AddressOf Me.EliminarDatosTecnicosEdificacion)
            ' m_oWCMConfirmarBaremacion stays Nothing when TORNERA is set.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                m_oWCMConfirmarBaremacion = oContextMenu.AddMenuItem("TextMenuConfirmarBaremacion", AddressOf ConfirmarBaremacion)
            End If

            m_WinXPcontextMenu.AddContextMenu(oContextMenu)

#End Region

#Region "Tramitación"
            oContextMenu = New WinXPContextMenu

            oContextMenu.ResourceKeyForText = "TextMenuTramitacion"

            m_oWCMFases = oContextMenu.AddMenuItem("TextFases", AddressOf Me.MenuMuestraFases)
            m_oWCMDatosEconomicos = oContextMenu.AddMenuItem("TextConceptosEconomicos", AddressOf Me.MuestraConceptosEconomicos)
            ' The picture key is set here, but PictureVisible is not touched for this item, unlike
            ' the items in the first and last groups.
            m_oWCMDatosEconomicos.ResourceKeyForPicture = "Imgcorrectomenu"
            ' m_oWCMVisar is created, and given its picture, only when TORNERA is not
            ' set.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                m_oWCMVisar = oContextMenu.AddMenuItem("TextVisado", AddressOf Me.MenuMuestraVisar)
                m_oWCMVisar.ResourceKeyForPicture = "Imgcorrectomenu"

            End If

            m_WinXPcontextMenu.AddContextMenu(oContextMenu)

#End Region

#Region "Parte inferior"

            oContextMenu = New WinXPContextMenu

            oContextMenu.ResourceKeyForText = "TextVacio"

            ' Definimos los subMenus y les asignamos un evento
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' The order of AddMenuItem calls sets the display order: Siguiente, then Anterior,
                ' then Refrescar.
                m_oWCMSiguiente = oContextMenu.AddMenuItem("TextDocumentoSiguiente", AddressOf Me.MenuSiguiente)
                m_oWCMAnterior = oContextMenu.AddMenuItem("TextDocumentoAnterior", AddressOf Me.Menuanterior)
            End If
            ' Refrescar is created in both modes, so m_oWCMRefrescar is never Nothing after this
            ' method succeeds.
            m_oWCMRefrescar = oContextMenu.AddMenuItem("TextRefrescar", AddressOf Me.Menurefrescar)

            m_oWCMRefrescar.ResourceKeyForPicture = "imgRefrescar"

            ' This condition must stay the same as the one above. The lines inside dereference
            ' m_oWCMAnterior and m_oWCMSiguiente, which only exist when TORNERA is not set; a
            ' mismatch would throw inside the Try and end in the generic error.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                m_oWCMAnterior.ResourceKeyForPicture = "imgFlechaDerechaPeque"
                m_oWCMAnterior.PictureVisible = True
                m_oWCMSiguiente.ResourceKeyForPicture = "imgFlechaIzquierdaPeque"
                m_oWCMSiguiente.PictureVisible = True
            End If
            m_oWCMRefrescar.PictureVisible = True
            m_WinXPcontextMenu.AddContextMenu(oContextMenu)
#End Region
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex2 As Exception
            LogClient.SaveErrorInRemoteLogFile(ex2)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Metodos para ocultar o mostrar menús"

    ''' <summary>
    ''' Devuelve el menú contextual del formulario
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            ' Returns whatever InitWinXPContextMenu last stored. This part of the class never
            ' assigns the field anywhere else, so its value before the first call comes only from
            ' code outside this file.
            Return m_WinXPcontextMenu
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Adds nothing to the base behaviour except the shared error handling around it.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        Try
            MyBase.ChangeDisplayMode(iMode)
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex2 As Exception
            ' The display mode is logged as its integer value, converted to a string, so the
            ' remote log records which mode failed.
            LogClient.SaveErrorInRemoteLogFile(ex2, CStr(CInt(iMode)))
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every activation, including returning to the application. Only the cell selection is
    ''' limited to the first run; the event at the end is raised every time.
    ''' </summary>
    Private Sub FormDatosTecnicos_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Try

#Region "Seleccionar celda en función de si estan en modo edición o no , y si tienen planta o no"

            'Comprobamos que la pantalla no ha sido cargada, y a la vez si se ha sufrido un Activated
            'Para evitar iniciar el comando cada vez que se cambie de aplicación y se vuelva a ella
            'Y estamos editando
            If m_bFormLoad = False And (GridSuperficies.EnableEdit = True Or GridSuperficiesPlanta.EnableEdit = True) Then
                'Comprobación tiene planta
                If GridSuperficiesPlanta.Visible = True Then
                    GridSuperficiesPlanta.Focus()
                    ' The planta grid takes priority whenever it is visible. Each grid gets its
                    ' own fixed starting cell, (1, 1) here and (1, 3) in GridSuperficies.
                    GridSuperficiesPlanta.CurrentCell.MoveTo(1, 1)
                Else
                    GridSuperficies.Focus()
                    GridSuperficies.CurrentCell.MoveTo(1, 3)
                End If
            End If
            'Indicamos que en pantalla ya se ha seleccionado la celda del grid, que no es necesario hacerlo en cada Activated
            m_bFormLoad = True

#End Region

            ' Passes the current IdExpediente, IdDocumento and form Name to whoever handles the
            ' event.
            RaiseEvent FormFocoDatosTecnicosAExplorador(Me.IdExpediente, Me.IdDocumento, Me.Name)
        Catch ex1 As LogSavedException
        Catch ex2 As Exception
            LogClient.SaveErrorInRemoteLogFile(ex2)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes only while groupboxBaremacion is in View mode. In any other display mode the call
    ''' does nothing apart from resetting the cursor.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Try
                If Me.groupboxBaremacion.DisplayMode = Gui.DisplayModes.View Then
                    Me.Cursor = Windows.Forms.Cursors.WaitCursor

                    ' Reuses the handler of the Refrescar menu item and passes the caller's sender
                    ' and e through unchanged.
                    Me.Menurefrescar(sender, e)
                End If
            Catch ex1 As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
            Catch ex2 As Exception
                LogClient.SaveErrorInRemoteLogFile(ex2)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        Finally
            ' The outer Finally sets the Default cursor on every path: after a successful refresh,
            ' after the inner Catch has shown an error, and when the View-mode check skipped the
            ' refresh entirely. The wait cursor therefore never stays on.
            Me.Cursor = Windows.Forms.Cursors.Default
        End Try
    End Sub

End Class

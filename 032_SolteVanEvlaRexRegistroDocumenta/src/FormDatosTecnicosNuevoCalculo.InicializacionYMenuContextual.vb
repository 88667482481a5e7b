' Wires this data-entry form to a companion FormDatosTecnicosNuevoCalculoCode object, which the
' constructor creates and stores in m_oFrmCode, then sets up the designer controls, their resource
' keys and a five-group right-click menu. Every grid event, load, finish-button and menu callback
' here forwards to m_oFrmCode inside the same error wrapper. That wrapper shows only the message
' of a LogSavedException; any other exception is first sent to the remote log and then shown as
' the default error. ChangeLanguage reads m_dlgFinalizingAction to pick the finish button's label,
' and the menu item fields stay available to the rest of the class after construction.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Seguridad

Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Imports Gui.Forms
Imports Gui.FormsC

Partial Public Class FormDatosTecnicosNuevoCalculo
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

#Region "Inicializaciones de la clase"
    ''' <summary>
    ''' The code object receives the same values in a different order: the title id comes before the
    ''' format, and the processing-office id comes before the work-type id. Keep that order in step
    ''' with FormDatosTecnicosNuevoCalculoCode's constructor.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer,
                    ByVal iIdDocumento As Integer,
                    ByVal sExpedienteCodigo As String,
                    ByVal iIdTipoTrabajoDocumento As Integer,
                    ByVal iFormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos,
                    ByVal iEnvioCompleto As Integer,
                    ByVal iIdTituloDocumento As Integer,
                    ByVal iIdDelegacionTramite As Integer)
        ' If any step below throws, the remaining steps are skipped, but the form object is still
        ' created after the error message is shown.
        Try


            ' Guardamos el código del expediente
            m_sExpedienteCodigo = Replace(sExpedienteCodigo, " ", "")

            ' m_oFrmCode is created before InitializeComponent, so grid or form events raised
            ' while the designer builds the controls already have a target to forward to.
            m_oFrmCode = New FormDatosTecnicosNuevoCalculoCode(Me, iIdExpediente, iIdDocumento, iIdTituloDocumento, iFormatoDocumento, iEnvioCompleto, iIdDelegacionTramite, iIdTipoTrabajoDocumento)
            m_iIdTipoDocumentoTitulo = iIdTituloDocumento
            ' Esta llamada es exigida por el Diseñador.
            InitializeComponent()

            ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
            SetResourceKeys()
            ' The menu is built last, after the controls and their keys exist; WinContextMenu
            ' returns the group created here.
            InitWinXPContextMenu()

        Catch exc As LogSavedException
            ' A LogSavedException only has its message shown and is not logged again here; every
            ' other exception is logged remotely and then shown with the generic default text.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only assigns resource keys; the visible text or image for each key is resolved by the
    ''' language machinery when ChangeLanguage runs.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            'Asociamos los botones del fondo con las claves correspondientes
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
            ' LabelSuperficie already received a key a few lines above; this second assignment is
            ' the one that remains, so the label uses "TextSuperficie2".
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
            ' chkDireccionVisada was already given "TextDireccionVisada" above; this later key
            ' overwrites it and is the one displayed.
            chkDireccionVisada.ResourceKeyForText = "TextDireccionVisadaEfectosFacturados"
            LabeltipoInstalaciones.ResourceKeyForText = "TextTipoInstalaciones"
            LabelTipoReformaParcial.ResourceKeyForText = "TextTipoReformaParcial"
            ChkSuperficiesNoRequierenRevisionNormativa.ResourceKeyForText = "TextHaySuperficiesNoRequierenRevisionDeNormativaNuevoCalculo"

        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the finish button's key first, then calls the base implementation, then rebuilds the
    ''' title, and finally lets the code object translate its own parts.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' When a finalizing action is pending, the finish button reads as "continue" instead
            ' of "finish", and this choice is re-made on every language change.
            If Not m_dlgFinalizingAction Is Nothing Then
                buttonFinalizar.ResourceKeyForText = "TextContinuar"
            Else
                buttonFinalizar.ResourceKeyForText = "TextFinalizar"
            End If
            MyBase.ChangeLanguage(oMultiLanguage)
            ' The title is the translated caption, a space, and the space-free file code, for
            ' example caption "Datos técnicos" with code "AB123" gives "Datos técnicos AB123".
            Me.Text = ResourcesPool.GetString("TextDocDatosTecnicos") + " " + Me.ExpedienteCodigo
            Me.m_oFrmCode.ChangeLanguage(oMultiLanguage)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ' Creamos el menú contextual de la forma WinXP somvra
    Protected Overridable Sub InitWinXPContextMenu()
        ' Builds five menu groups in a fixed order: navigation to file and document, surface
        ' editing, calculation, processing, and document navigation. Each created item is kept in
        ' a field so the rest of the class can reach it later.
        Try

            ' A new group is created on each call, replacing any group already held in
            ' m_WinXPcontextMenu.
            m_WinXPcontextMenu = New WinXPContextMenuGroup

            ' ************* Primera opción del menú contextual *******************
            Dim oWCM As WinXPContextMenu
            oWCM = New WinXPContextMenu
            oWCM.ResourceKeyForText = "TextVacio"


            ' Opciones para la ruta del expediente
            m_oWCMExpediente = oWCM.AddMenuItem("TextIraExpediente", AddressOf MenuIraExpediente)
            ' Only the file, document and refresh items are given a picture and made visible with
            ' PictureVisible; the economic and visado items set a picture key without it.
            m_oWCMExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            m_oWCMExpediente.PictureVisible = True

            ' Opciones para la ruta del documento
            m_oWCMDocumento = oWCM.AddMenuItem("TextIraDocumento", AddressOf MenuIraDocumento)
            m_oWCMDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            m_oWCMDocumento.PictureVisible = True

            ' A group becomes part of the menu only when AddContextMenu is called; items added to
            ' oWCM after this call would not be in an added group.
            m_WinXPcontextMenu.AddContextMenu(oWCM)


            ' ************* Segunda opción del menú contextual *******************

            oWCM = New WinXPContextMenu
            oWCM.ResourceKeyForText = "TextDatosTecnicos"


            ' Opcion para editar superficies y calcular
            m_oWCMEditarSuperficies = oWCM.AddMenuItem("TextEditarCalcular", AddressOf MenuEditar)

            ' Opcion para importar superficies
            m_oWCMImportar = oWCM.AddMenuItem("TextImportarSuperficies", AddressOf MenuImportarSuperficies)

            ' Opcion para anadir usos
            m_oWCMAnadirUsos = oWCM.AddMenuItem("TextAnadirColumnaCu", AddressOf MenuAnadirUsos)

            ' Opcion para eliminar lineas de superficies
            m_oWCMEliminarSuperficies = oWCM.AddMenuItem("TextEliminarLineasSuperficies", AddressOf MenuEliminarLineasSuperficies)

            m_WinXPcontextMenu.AddContextMenu(oWCM)


            ' ************* Tercera opción del menú contextual *******************

            oWCM = New WinXPContextMenu
            oWCM.ResourceKeyForText = "TextVacio"

            ' Opcion para confirmar la baremacion

            If Not ComponentesDeServidor.Constantes.TORNERA Then

                ' Under TORNERA neither the confirm item nor the edit-calculation item is added,
                ' and their fields are not assigned here; the delete item below is added in both
                ' cases.
                m_oWCMConfirmarBaremacion = oWCM.AddMenuItem("TextMenuConfirmarCalculoComplejidad", AddressOf ConfirmarCalculo)

                ' Opcion para editar calculo de la baremacion
                m_oWCMEditarCalculo = oWCM.AddMenuItem("TextMenuEditarCalculoComplejidad", AddressOf MenuEditarCalculo)

            End If


            ' Opcion para eliminar la baremacion
            m_oWCMEliminarBaremacion = oWCM.AddMenuItem("TextMenuEliminarDatosTecnicosEdificacion", AddressOf MenuEliminarDatosTecnicosEdificacion)

            ' The third group is added even under TORNERA, where it then holds only the delete
            ' item.
            m_WinXPcontextMenu.AddContextMenu(oWCM)

            '************* Cuarta opción del menú contextual tramitación ****************
            oWCM = New WinXPContextMenu
            oWCM.ResourceKeyForText = "TextMenuTramitacion"

            ' Opción para lanzar el formulario de datos económicos
            m_oWCMDatosEconomicos = oWCM.AddMenuItem("TextConceptosEconomicos", AddressOf MuestraConceptosEconomicos)
            ' The picture key here is written "Imgcorrectomenu" while the visado item uses
            ' "imgcorrectomenu"; both are passed to the resource lookup exactly as written.
            m_oWCMDatosEconomicos.ResourceKeyForPicture = "Imgcorrectomenu"

            ' Under TORNERA, m_oWCMVisar is never created and stays Nothing, while
            ' m_oWCMDatosEconomicos always exists.
            If Not ComponentesDeServidor.Constantes.TORNERA Then


                ' Opción para visar un documento
                m_oWCMVisar = oWCM.AddMenuItem("TextVisado", AddressOf MenuMuestraVisar)
                m_oWCMVisar.ResourceKeyForPicture = "imgcorrectomenu"



            End If
            ' Under TORNERA this processing group holds only the economic-concepts item.
            m_WinXPcontextMenu.AddContextMenu(oWCM)
            '************* Quinta opción del menú contextual Navegacion ****************
            oWCM = New WinXPContextMenu
            oWCM.ResourceKeyForText = "TextVacio"

            ' The previous and next document items share one group with refresh; only refresh gets
            ' a picture.
            m_oWCMSiguiente = oWCM.AddMenuItem("TextDocumentoSiguiente", AddressOf Menusiguiente)

            m_oWCMAnterior = oWCM.AddMenuItem("TextDocumentoAnterior", AddressOf Menuanterior)

            m_oWCMrefrescar = oWCM.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)
            m_oWCMrefrescar.ResourceKeyForPicture = "imgRefrescar"
            m_oWCMrefrescar.PictureVisible = True
            m_WinXPcontextMenu.AddContextMenu(oWCM)

        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Exposes the group built by InitWinXPContextMenu as a WinPanel; it is the same instance until
    ''' that method runs again.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WinXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Each grid handler passes the event straight to the code object; only the error handling
    ''' stays in the form.
    ''' </summary>
    Private Sub GridSuperficies_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles GridSuperficies.CurrentCellControlLostFocus
        Try
            m_oFrmCode.GridSuperficies_CurrentCellControlLostFocus(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_RowInserting(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridSuperficies.RowInserting
        Try
            ' Only the event arguments are passed on, not the sender, unlike the cell focus, key
            ' and hover handlers.
            m_oFrmCode.GridSuperficies_RowInserting(e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_RowsDeleted(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles GridSuperficies.RowsDeleted
        Try
            m_oFrmCode.GridSuperficies_RowsDeleted(e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is attached to GridSuperficies' CurrentCellKeyDown event.
    ''' </summary>
    Private Sub GridSuperficiesPlanta_CurrentCellKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridSuperficies.CurrentCellKeyDown
        Try
            m_oFrmCode.GridSuperficies_CurrentCellKeyDown(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Attached to the grid's CheckBoxClick event, not to a cell click; nothing is forwarded to the
    ''' code object.
    ''' </summary>
    Private Sub GridSuperficies_CellClick(sender As Object, e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridSuperficies.CheckBoxClick
        Try

        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_CurrentCellChanged(sender As Object, e As System.EventArgs) Handles GridSuperficies.CurrentCellChanged
        Try
            m_oFrmCode.GridSuperficies_CurrentCellChanged(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_CellMouseHover(sender As System.Object, e As Syncfusion.Windows.Forms.Grid.GridCellMouseEventArgs) Handles GridSuperficies.CellMouseHover
        Try
            m_oFrmCode.GridSuperficies_CellMouseHover(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormDatosTecnicos_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            ' All loading of data into the form is done by the code object; the form only supplies
            ' the error handling.
            m_oFrmCode.FormDatosTecnicos_Load()

        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the form's top-level controls when the window closes, then may force a garbage
    ''' collection and marks the form as closed in Tag.
    ''' </summary>
    Private Sub FormDatosTecnicos_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        'Destruye correctamente los datos localizados en la forma
        '-----------------------------------------------------------

        Try
            'Libera todos los objetos contenidos en los distintos paneles
            Dim aControles(Me.Controls.Count - 1) As Control
            ' The controls are copied into an array first because disposing a child control
            ' removes it from Me.Controls, which would change the collection while a For Each over
            ' it is running.
            Me.Controls.CopyTo(aControles, 0)
            For Each ctl As Control In aControles
                If Not ctl Is Nothing Then
                    ctl.Dispose()
                    ' Setting ctl to Nothing only clears the loop variable; the array entry and
                    ' any other references are unchanged.
                    ctl = Nothing
                End If
            Next

            ' On the first close Tag is still empty or Nothing, and VB treats Nothing = "" as
            ' True, so the collection runs. Once Tag is "Closed", a later Closed event skips it.
            If Me.Tag = "" Then GC.Collect()
            Me.Tag = "Closed"

        Catch exc As LogSavedException
        Catch exc As Exception
            ' While closing, no message box is shown: other exceptions are only written to the
            ' remote log, and a LogSavedException is ignored.
            LogClient.SaveErrorInRemoteLogFile(exc)
        End Try
    End Sub

    Private Sub buttonFinalizar_Click(sender As Object, e As EventArgs) Handles buttonFinalizar.Click
        Try

            ' The finish or continue action, whichever the button shows, is decided entirely
            ' inside the code object.
            m_oFrmCode.FormDatosTecnicos_Finalizar()

        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

#Region "Funciones del botón derecho"

    ''' <summary>
    ''' The menu callbacks have the (sender, e) signature needed by the AddressOf delegates passed
    ''' to AddMenuItem, and they ignore both arguments.
    ''' </summary>
    Protected Sub MenuIraExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_oFrmCode.MenuIrAExpediente()

        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overridable, unlike most of the other callbacks, so a derived form can change how it
    ''' navigates to the document.
    ''' </summary>
    Protected Overridable Sub MenuIraDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_oFrmCode.MenuIrADocumento()

        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuAnadirUsos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_oFrmCode.MenuAnadirUsos()

        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuEditar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_oFrmCode.MenuEditar()

        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Protected Sub MenuImportarSuperficies(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' The menu text speaks of importing surfaces, and the callback calls the code object's
            ' ImportarSuperficies.
            m_oFrmCode.ImportarSuperficies()

        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Public, like Menusiguiente, so it can be called from outside the form as well as from the
    ''' menu.
    ''' </summary>
    Public Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            m_oFrmCode.Refrescar()
            ' ModoConsulta runs after Refrescar, so the mode is set on the freshly reloaded data;
            ' if Refrescar throws, ModoConsulta is not called.
            m_oFrmCode.ModoConsulta()


        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Sub Menusiguiente(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Moving to the next document is handled by the code object; this form instance stays
            ' open.
            m_oFrmCode.NextDocumento()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region


End Class

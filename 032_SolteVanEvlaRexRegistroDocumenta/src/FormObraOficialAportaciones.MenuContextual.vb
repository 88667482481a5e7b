' Connects the form's controls and context menu to the separate logic object m_oFormCode, which
' does the actual work. SetResourceKeys and ChangeLanguage attach resource keys to the controls,
' and InitWinXPContextMenu builds the menu groups that the WinContextMenu property hands out. Each
' Load, button, menu and number-validation handler forwards to a matching m_oFormCode member.
' Control also flows the other way: m_oFormCode raises FormShow, which comes back here and goes on
' to OnFormShow. The constant ComponentesDeServidor.Constantes.TORNERA decides whether the
' confirm, stamping and documentation entries are created. The handlers share one error pattern: a
' LogSavedException shows its own message, and any other exception is logged remotely and shown as
' the default error, instead of being rethrown.
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Drawing
Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Entidades

Partial Public Class FormObraOficialAportaciones
    Inherits Gui.Forms.WinForm

    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

#Region "Methods"

    ''' <summary>
    ''' Sets the resource keys to the components of the form
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        ' The form's own caption key is set first and then one key per control. A control left out
        ' of this list keeps whatever key or text it already had, since nothing here clears it.
        Me.ResourceKeyForText = "TextDocDatosTecnicos"
        Me.LabelHonorariosRec.ResourceKeyForText = "TextHonorariosRecomendados"
        Me.labelHonorariosFinales.ResourceKeyForText = "TextHonorariosFinales"
        Me.labelHonorariosReales.ResourceKeyForText = "TextHonorariosReales"
        Me.labelPmbActual.ResourceKeyForText = "TextPmbActual"
        Me.labelPmbEntrada.ResourceKeyForText = "TextPmbEntrada"
        Me.labelPmbAplicacion.ResourceKeyForText = "TextPmbAplicacion"


        ' These are button and group captions. buttonFinalizar is not in this list because
        ' ChangeLanguage picks its key from the form's state each time.
        Me.buttonGuardar.ResourceKeyForText = "TextAceptar"
        Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
        Me.groupPresupuestos.ResourceKeyForText = "TextPresupuestos"
        Me.groupHonorarios.ResourceKeyForText = "TextBases"
        Me.groupfases.ResourceKeyForText = "TextFases"
        Me.groupCoeficientes.ResourceKeyForText = "TextCoeficientesActualizacion"
        Me.labelMotivo.ResourceKeyForText = "TextMotivo"
        Me.labelCa.ResourceKeyForText = "TextCa"
        Me.LabelCaAnual.ResourceKeyForText = "TextCaAnual"
        Me.labelConfirmacion.ResourceKeyForText = "TextBaremacionConfirmada"
        ' The confirmation picture is the only entry here that takes an image key rather than a
        ' text key.
        Me.pictureConfirmacion.ResourceKeyForImage = "ImgConfirmado"
        Me.labelHb.ResourceKeyForText = "TextHb"
        Me.LabelPc.ResourceKeyForText = "TextPc"
        Me.labelHb.ResourceKeyForText = "TextHb"
        Me.labelHr.ResourceKeyForText = "TextHr"
        Me.labelPmb.ResourceKeyForText = "TextPmb"
        ' Only the captions of the obra oficial type radios and the vivienda social percentage
        ' radios are set here; which ones are checked or enabled is not decided in this method.
        Me.radioA.ResourceKeyForText = "TextObraOficialTipoA"
        Me.radioC.ResourceKeyForText = "TextObraOficialTipoC"
        Me.radioB.ResourceKeyForText = "TextObraOficialTipoB"
        Me.radio4.ResourceKeyForText = "TextViviendaSocialPorcen4"
        Me.radio7.ResourceKeyForText = "TextViviendaSocialPorcen7"
        Me.labelFecha.ResourceKeyForText = "TextFecha"
        Me.labelPorcenAplicadoHr.ResourceKeyForText = "TextInfoPorcenAplicadoObraOficialHr"
        Me.labelPorcenAplicadoPc.ResourceKeyForText = "TextInfoPorcenAplicadoObraOficialPc"
        Me.checkboxVivSocial.ResourceKeyForText = "TextViviendaSocial"
        Me.checkBoxAdmin.ResourceKeyForText = "TextExpedienteAdmin"
        ' groupPc and WinbuttonOO share the key TextVacio, which InitWinXPContextMenu also uses as
        ' the title key of the last context-menu group.
        Me.groupPc.ResourceKeyForText = "TextVacio"
        Me.buttonCalcHr.ResourceKeyForText = "TextCalcularHr"
        Me.buttonCalcPMb.ResourceKeyForText = "TextCalcularPmb"
        Me.LabelNumeroViviendas.ResourceKeyForText = "TextNumeroViviendas"
        Me.labelNumeroViviendasAfectadas.ResourceKeyForText = "TextNumeroViviendasAfectadas"
        Me.labelPem.ResourceKeyForText = "TextPEM"
        Me.WinbuttonOO.ResourceKeyForText = "TextVacio"
        Me.CheckBoxCobrado.ResourceKeyForText = "TextCobrado"
        Me.checkBoxConfirmar.ResourceKeyForText = "TextConfirmarDatosCuantiaReclamada"
        Me.checkboxRecalculo.ResourceKeyForText = "TextRecalculo"
        Me.checkBoxError.ResourceKeyForText = "TextErrorObjetivo"
        Me.checkboxAnulado.ResourceKeyForText = "TextAnulado"
        Me.LabelRazon.ResourceKeyForText = "TextRazon"
        Me.groupBoxEstado.ResourceKeyForText = "TextEstado"
    End Sub

    ''' <summary>
    ''' Reapplies localized texts in three steps: it chooses the key for buttonFinalizar from the
    ''' current state, then lets the base form handle the pool, then passes the same pool to
    ''' m_oFormCode.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' When m_dlgFinalizingAction is set, the button gets TextContinuar instead of
            ' TextFinalizar. The choice is remade on every language change, so it follows whatever
            ' that field holds at that moment.
            If m_dlgFinalizingAction IsNot Nothing Then
                Me.buttonFinalizar.ResourceKeyForText = "TextContinuar"
            Else
                Me.buttonFinalizar.ResourceKeyForText = "TextFinalizar"

            End If

            ' The button key is chosen before this call so that the base form already sees the key
            ' that matches the current state.
            MyBase.ChangeLanguage(oMultiLanguage)

            ' Called last, so m_oFormCode runs after the base form has processed the pool. An
            ' exception in the base call skips this one.
            Me.m_oFormCode.ChangeLanguage(oMultiLanguage)

        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException is shown with its own message and is not sent to the remote log
            ' here, unlike the other exceptions below.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Any other exception is first written to the remote log, and the user sees only the
            ' default error text, without the exception's message.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the group built by InitWinXPContextMenu to the host of the context menu through
    ''' IContextMenuProvider. It returns the field as it stands, so the result reflects the last run
    ''' of InitWinXPContextMenu.
    ''' </summary>
    Public ReadOnly Property WinContextMenu As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WinXPcontextMenu
        End Get

    End Property

    ''' <summary>
    ''' Builds a new context-menu group and keeps handles to most of its items in fields. Each call
    ''' replaces m_WinXPcontextMenu and the item fields with new objects. Because the method is
    ''' Overridable, a derived form can build a different menu, but then the item fields hold only
    ''' what its override assigns.
    ''' </summary>
    Protected Overridable Sub InitWinXPContextMenu()


        Try
            Dim oContextMenu As Gui.Forms.WinXPContextMenu

            ' If building fails part way, this field keeps the partly filled container. Item
            ' fields for the steps not yet reached keep their earlier values.
            m_WinXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup()

            oContextMenu = New Gui.Forms.WinXPContextMenu()
            ' The first group, titled by TextBaremacion, holds edit, manual honorarios, delete
            ' and, outside TORNERA, confirm. Each AddMenuItem call returns the new item, and that
            ' item is kept in a field.
            oContextMenu.ResourceKeyForText = "TextBaremacion"
            m_oWCMModificarBaremacion = oContextMenu.AddMenuItem("TextEditar", AddressOf Me.EditarDatosTecnicosEdificacion)
            m_oWCMHonorariosManuales = oContextMenu.AddMenuItem("TextMenuHonorariosManuales", AddressOf Me.EditarHonorariosManuales)
            m_oWCMEliminarBaremacion = oContextMenu.AddMenuItem("TextMenuEliminarDatosTecnicosEdificacion", AddressOf Me.EliminarDatosTecnicosEdificacion)
            ' When TORNERA is True this item is never created and
            ' m_oWCMConfirmarBaremacion stays Nothing. Any code that enables or hides it has to
            ' allow for that.
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                m_oWCMConfirmarBaremacion = oContextMenu.AddMenuItem("TextMenuConfirmarBaremacion", AddressOf Me.ConfirmarBaremacion)
            End If
            ' A group is added only after all its items are in, so a failure while adding items
            ' leaves this group out of the container.
            m_WinXPcontextMenu.AddContextMenu(oContextMenu)


            oContextMenu = New Gui.Forms.WinXPContextMenu()
            oContextMenu.ResourceKeyForText = "TextMenuTramitacion"
            ' The second group, titled by TextMenuTramitacion, holds phases and economic concepts,
            ' plus stamping outside TORNERA.
            m_oWCMFases = oContextMenu.AddMenuItem("TextFases", AddressOf Me.MenuMuestraFases)
            ' This item is wired to MuestraConceptosEconomicos, not to
            ' MenuMuestraConceptosEconomicos. Both forward to the same m_oFormCode call, but a
            ' derived form that overrides only the latter does not change what this item does.
            m_oWCMDatosEconomicos = oContextMenu.AddMenuItem("TextConceptosEconomicos", AddressOf Me.MuestraConceptosEconomicos)
            ' Both pictured items of this group use Imgcorrectomenu, and PictureVisible is not set
            ' for them here, unlike the three items of the last group.
            m_oWCMDatosEconomicos.ResourceKeyForPicture = "Imgcorrectomenu"
            ' Under TORNERA the stamping item is not created either, so m_oWCMVisar can
            ' be Nothing.
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                m_oWCMVisar = oContextMenu.AddMenuItem("TextVisado", AddressOf Me.MenuMuestraVisar)
                m_oWCMVisar.ResourceKeyForPicture = "Imgcorrectomenu"
            End If

            m_WinXPcontextMenu.AddContextMenu(oContextMenu)

            ' The documentation group exists only outside TORNERA. It is the only group
            ' given a Name, and its item is not kept in a field, so it can only be reached through
            ' the group.
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                oContextMenu = New Gui.Forms.WinXPContextMenu()
                oContextMenu.Name = "WXPCtxtMenuDocumentacion"
                oContextMenu.ResourceKeyForText = "TextDocumentacion"
                oContextMenu.AddMenuItem("TextDocumentacion", AddressOf Me.MenuDocumentacion)
                m_WinXPcontextMenu.AddContextMenu(oContextMenu)
            End If

            ' The last group, titled with the TextVacio key, holds navigation to the expediente,
            ' navigation to the documento, and refresh. These three items switch PictureVisible on
            ' explicitly.
            oContextMenu = New Gui.Forms.WinXPContextMenu()
            oContextMenu.ResourceKeyForText = "TextVacio"
            m_oWCMExpediente = oContextMenu.AddMenuItem("TextIraExpediente", AddressOf Me.MenuIraExpediente)
            m_oWCMDocumento = oContextMenu.AddMenuItem("TextIraDocumento", AddressOf Me.MenuIraDocumento)
            m_oWCMExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            m_oWCMExpediente.PictureVisible = True
            m_oWCMDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            m_oWCMDocumento.PictureVisible = True
            m_oWCMRefrescar = oContextMenu.AddMenuItem("TextRefrescar", AddressOf Me.Menurefrescar)
            m_oWCMRefrescar.ResourceKeyForPicture = "imgRefrescar"
            m_oWCMRefrescar.PictureVisible = True
            m_WinXPcontextMenu.AddContextMenu(oContextMenu)


        Catch ex As Generic.Log.LogSavedException
            ' A failure while building the menu is shown and swallowed. Callers therefore do not
            ' see it and cannot assume every item field was assigned.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Only the base form reacts to the new display mode; this override adds the shared error
    ''' handling. On an unexpected failure, the mode value is logged together with the exception.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)

        Try

            MyBase.ChangeDisplayMode(iMode)


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(iMode))
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region "Internal Methods to call FormCode"

    ''' <summary>
    ''' Handles the form's own Load event, because Handles MyBase.Load binds it regardless of the
    ''' method name, and leaves all loading to m_oFormCode.Form_Load.
    ''' </summary>
    Private Sub FormConceptosResumenes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_oFormCode.Form_Load()


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for the TextEditar item. Like Menuanterior and MenuSiguiente, and unlike the other
    ''' menu handlers, it passes sender and e on to m_oFormCode.
    ''' </summary>
    Protected Sub EditarDatosTecnicosEdificacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormCode.MenuEditarDatosTecnicosEdificacion(sender, e)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Because the item is created with AddressOf Me.EditarHonorariosManuales, an override in a
    ''' derived form is the method that runs when the manual honorarios item is chosen.
    ''' </summary>
    Protected Overridable Sub EditarHonorariosManuales(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormCode.MenuHonorariosManuales()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the delete item. No confirmation is asked in this method, so any prompt has to come
    ''' from m_oFormCode.
    ''' </summary>
    Protected Sub EliminarDatosTecnicosEdificacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oFormCode.MenuEliminarDatosTecnicosEdificacion()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Wired to the confirm item, which exists only when TORNERA is False.
    ''' </summary>
    Private Sub ConfirmarBaremacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormCode.ConfirmarBaremacion()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Forwards the recalculation request to m_oFormCode, with the same error handling as the menu
    ''' handlers.
    ''' </summary>
    Protected Sub RecalcularDatosTecnicosEdificacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormCode.MenuReCalcularDatosTecnicosEdificacion()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by TextBoxPem when its text is not a number. The control is passed along with the
    ''' message, so one m_oFormCode routine serves every numeric box on the form.
    ''' </summary>
    Private Sub textboxPem_TextIsNotNumberException(ByVal sMessage As String) Handles TextBoxPem.TextIsNotNumberException
        Try
            Me.m_oFormCode.TextIsNotNumberException(Me.TextBoxPem, sMessage)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This is the same pattern as for TextBoxPem, applied to the number of viviendas box.
    ''' </summary>
    Private Sub textboxNumeroViviendas_TextIsNotNumberException(ByVal sMessage As String) Handles textboxNumeroViviendas.TextIsNotNumberException
        Try
            Me.m_oFormCode.TextIsNotNumberException(Me.textboxNumeroViviendas, sMessage)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' This is the same pattern again, applied to the box for the number of affected viviendas.
    ''' </summary>
    Private Sub textboxNumeroViviendasAfectadas_TextIsNotNumberException(ByVal sMessage As String) Handles textboxNumeroViviendasAfectadas.TextIsNotNumberException
        Try
            Me.m_oFormCode.TextIsNotNumberException(Me.textboxNumeroViviendasAfectadas, sMessage)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Saving is left entirely to m_oFormCode. Nothing here closes the form, and if the call
    ''' throws, the error is shown and the form stays as m_oFormCode left it.
    ''' </summary>
    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            Me.m_oFormCode.buttonGuardar_Click()


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' This is the same numeric check as the other boxes, applied to the recommended honorarios
    ''' box.
    ''' </summary>
    Private Sub textboxHonorariosRec_TextIsNotNumberException(ByVal sMessage As String) Handles textboxHonorariosRec.TextIsNotNumberException
        Try
            Me.m_oFormCode.TextIsNotNumberException(Me.textboxHonorariosRec, sMessage)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Handler for the phases item of the second group. m_oFormCode.MuestraFases receives no menu
    ''' arguments.
    ''' </summary>
    Protected Sub MenuMuestraFases(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormCode.MuestraFases()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Wired to the stamping item, which exists only when TORNERA is False.
    ''' </summary>
    Protected Sub MenuMuestraVisar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oFormCode.MenuVisar()


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Makes the same call as MuestraConceptosEconomicos below. This Overridable variant is not the
    ''' one the economic concepts menu item is wired to.
    ''' </summary>
    Protected Overridable Sub MenuMuestraConceptosEconomicos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormCode.MuestraConceptosEconomicos()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for the refresh item of the last group. Reloading is left to m_oFormCode.Refrescar.
    ''' </summary>
    Protected Sub Menurefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormCode.Refrescar()



        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Forwards a request to go back, with sender and e, to m_oFormCode.MenuAnterior.
    ''' </summary>
    Protected Sub Menuanterior(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oFormCode.MenuAnterior(sender, e)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Forwards a request to go forward, with sender and e, to m_oFormCode.MenuSiguiente.
    ''' </summary>
    Protected Sub MenuSiguiente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormCode.MenuSiguiente(sender, e)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This is the reverse direction of the other handlers. m_oFormCode raises FormShow with a form
    ''' and the bTieneHijos flag, and this relays both unchanged to this form's OnFormShow.
    ''' </summary>
    Private Sub m_oFrmCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel also goes entirely through m_oFormCode, and this form does not close itself here.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.m_oFormCode.buttonCancelar_Click()


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The economic concepts item in InitWinXPContextMenu is wired to this method. A change to that
    ''' item's behaviour belongs here or in m_oFormCode, not in MenuMuestraConceptosEconomicos.
    ''' </summary>
    Protected Overridable Sub MuestraConceptosEconomicos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormCode.MuestraConceptosEconomicos()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            'Si ha habido cualquier otra excepcion
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

End Class

' Lets the user choose the colours of interface elements and store them. On load, each colour
' string held in ColoresDeUsuario is converted into the BackColor of a matching swatch label. A
' picker button such as ButtonColorlabel changes a swatch, so the swatches are the only state
' carried between loading and accepting. Accepting reads every swatch back into a string, writes
' it under an uppercase attribute key to the store chosen by Constantes.TORNERA, copies it into
' ColoresDeUsuario and raises Aceptar. Cancelling only closes the form, and every handler turns
' exceptions into an error message instead of letting them propagate.
Imports Gui.Forms
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Utilities
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Utilidades
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor

''' <summary>
''' Formulario para configurar los colores de trabajo del usuario.
''' </summary>
Partial Public Class FormColoresUsuario
    Inherits WinForm
    Implements IResourceKeys

    ''' <summary>
    ''' Define los codigos de los recursos que se usaran
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        ' Only resource keys are assigned here, not text. A label or button added for a new colour
        ' needs its key here as well as its line in the Load handler and in both branches of the
        ' accept handler.
        Me.ResourceKeyForText = "TextColoresTrabajoUsuario"
        Me.labelLabel.ResourceKeyForText = "TextColorLabel"
        Me.labelForm.ResourceKeyForText = "TextColorForm"
        Me.labeltextboxMandatory.ResourceKeyForText = "TextColorTextBoxMandatory"
        Me.labeltextboxNotMandatory.ResourceKeyForText = "TextColorTextBoxNotMandatory"
        Me.labelTextboxView.ResourceKeyForText = "TextColorTextBoxView"
        Me.labelPanelIzquierda.ResourceKeyForText = "TextColorPanelIzquierda"
        Me.LabelPanelesBordes.ResourceKeyForText = "TextColorPanelRedondoBorde"
        Me.labelPanelRedondo.ResourceKeyForText = "TextColorPanelRedondo"
        Me.labelMenuContextual.ResourceKeyForText = "TextColorMenuContextualLabels"
        Me.labelMenuContextualBordes.ResourceKeyForText = "TextColorMenuContextualBordes"
        Me.labelMenuFondo.ResourceKeyForText = "TextColorMenuContextualFondo"
        Me.labelTituloGroupBox.ResourceKeyForText = "TextColorTituloGroupBox"
        Me.LabelPanelPestanas.ResourceKeyForText = "TextColorPanelPestanas"
        Me.labelPanelToolbar.ResourceKeyForText = "TextColorToolBar"
        Me.LabelPanelSeparador.ResourceKeyForText = "TextColorPanelSeparador"
        Me.labelProgressBar.ResourceKeyForText = "TextColorProgressBar"
        Me.LabelPanelExplorador.ResourceKeyForText = "TextColorPanelExplorador"
        Me.LabelPanelSeparadorToolbarSolapas.ResourceKeyForText = "TextColorSeparadorToolBar"
        Me.labelMenu.ResourceKeyForText = "TextColorMenu"
        Me.labelPanelIzquierdaDegradado.ResourceKeyForText = "TextColorpanelizquierdadegradado"
        Me.buttonValoresIniciales.ResourceKeyForText = "TextColorRestaurarColoresIniciales"
        ' Swatch labels and picker buttons share the single key TextVacio rather than a caption of
        ' their own. A swatch carries its value in BackColor, which Load sets and the accept
        ' handler reads back.
        Me.labelColorlabel.ResourceKeyForText = "TextVacio"
        Me.labelColorForm.ResourceKeyForText = "TextVacio"
        Me.labelColorTextboxMan.ResourceKeyForText = "TextVacio"
        Me.labelColorTextboxNotMan.ResourceKeyForText = "TextVacio"
        Me.labelColorTextboxView.ResourceKeyForText = "TextVacio"
        Me.labelColorPanelIzq.ResourceKeyForText = "TextVacio"
        Me.labelColorPanelesBordes.ResourceKeyForText = "TextVacio"
        Me.labelColorPanelRedondo.ResourceKeyForText = "TextVacio"
        Me.labelColorMenuContext.ResourceKeyForText = "TextVacio"
        Me.labelColorMenuContextBordes.ResourceKeyForText = "TextVacio"
        Me.labelColorLabelMenuContext.ResourceKeyForText = "TextVacio"
        Me.labelColorTituloGroupBox.ResourceKeyForText = "TextVacio"
        Me.LabelColorPanelPestanas.ResourceKeyForText = "TextVacio"
        Me.labelColorPanelToolbar.ResourceKeyForText = "TextVacio"
        Me.LabelColorPanelSeparador.ResourceKeyForText = "TextVacio"
        Me.labelColorProgressBar.ResourceKeyForText = "TextVacio"
        Me.LabelColorPanelExplorador.ResourceKeyForText = "TextVacio"
        Me.LabelColorPanelSeparador.ResourceKeyForText = "TextVacio"
        Me.LabelColorPanelSeparadorToolbarSolapas.ResourceKeyForText = "TextVacio"
        Me.labelColorMenu.ResourceKeyForText = "TextVacio"
        Me.labelColorPanelIzquierdaDegradado.ResourceKeyForText = "TextVacio"
        Me.ButtonColorlabel.ResourceKeyForText = "TextVacio"
        Me.ButtonColorForm.ResourceKeyForText = "TextVacio"
        Me.buttonColorTextboxView.ResourceKeyForText = "TextVacio"
        Me.buttonColorTextboxMan.ResourceKeyForText = "TextVacio"
        Me.buttonColorTextboxNotMan.ResourceKeyForText = "TextVacio"
        Me.buttonColorLabelMenuContext.ResourceKeyForText = "TextVacio"
        Me.buttonColorPanelRedondo.ResourceKeyForText = "TextVacio"
        Me.buttonColorPanelesBordes.ResourceKeyForText = "TextVacio"
        Me.buttonColorPanelPestanas.ResourceKeyForText = "TextVacio"
        Me.buttonColorMenuContextBordes.ResourceKeyForText = "TextVacio"
        Me.buttonColorPanelToolbar.ResourceKeyForText = "TextVacio"
        Me.buttonColorProgressBar.ResourceKeyForText = "TextVacio"
        Me.buttonColorPanelSeparador.ResourceKeyForText = "TextVacio"
        Me.buttonColorMenuContext.ResourceKeyForText = "TextVacio"
        Me.buttonColorMenuContextBordes.ResourceKeyForText = "TextVacio"
        Me.buttonColorTituloGroupBox.ResourceKeyForText = "TextVacio"
        Me.buttonColorPanelIzq.ResourceKeyForText = "TextVacio"
        Me.buttonColorPanelExplorador.ResourceKeyForText = "TextVacio"
        Me.buttonColorPanelSeparador.ResourceKeyForText = "TextVacio"
        Me.buttonColorPanelSeparadorToolbarSolap.ResourceKeyForText = "TextVacio"
        Me.buttonColorMenu.ResourceKeyForText = "TextVacio"
        Me.buttonColorPanelIzquierdaDegradado.ResourceKeyForText = "TextVacio"
        ' These are the two buttons whose handlers decide the outcome: Aceptar persists the
        ' swatches and Cancelar discards them.
        Me.buttonAceptar.ResourceKeyForText = "TextAceptar"
        Me.buttonCancelar.ResourceKeyForText = "TextCancelar"

    End Sub

    ''' <summary>
    ''' Mostramos los colores de usuario actuales
    ''' </summary>
    Private Sub FormColoresUsuario_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If a conversion throws, the remaining assignments are skipped. Later swatches then keep
        ' whatever BackColor they already had, and accepting would store those values.
        Try


            ' ColorStringToRGB turns each stored string into a Color for its swatch. These
            ' swatch/property pairs must match the pairs read back in buttonAceptar_Click;
            ' otherwise accepting would store one element's colour under another element's
            ' property.
            labelColorlabel.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorLabel)
            labelColorForm.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorForm)
            labelColorTextboxMan.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorTextboxMandatory)
            labelColorTextboxNotMan.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorTextboxNotMandatory)
            labelColorTextboxView.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
            labelColorPanelIzq.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)
            labelColorPanelIzquierdaDegradado.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierdaDegradado)
            labelColorPanelesBordes.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
            labelColorPanelRedondo.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
            labelColorMenuContext.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualFondo)
            labelColorLabelMenuContext.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
            labelColorMenuContextBordes.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualBordes)
            labelColorTituloGroupBox.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorTituloGroupBox)
            LabelColorPanelPestanas.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelPestanas)
            labelColorPanelToolbar.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelToolBar)
            LabelColorPanelSeparador.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelSeparador)
            labelColorProgressBar.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorProgressBar)
            LabelColorPanelSeparadorToolbarSolapas.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorSeparadorToolBarSolapas)
            LabelColorPanelExplorador.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelExplorador)
            ' labelColorMenu is paired with ColorMenuItem, and the accept handler writes it under
            ' the key COLORMENUITEM.
            labelColorMenu.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorMenuItem)

        Catch ex As LogSavedException
            ' A LogSavedException is shown with its own message and, unlike other exceptions, is
            ' not sent to the remote log here. It must stay before the general Catch, because
            ' clauses are tried in order and the general one would take it.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is written to the remote log first, and the user then sees only
            ' the generic default error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Guardamos en cache del cliente los colores para cada propiedad
    ''' </summary>
    ''' <remarks>En el caso de BBDD, se guarda el valor en la propia Bbdd</remarks>
    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        ' Each colour goes through three steps: RGBToColorString turns the swatch BackColor into a
        ' string, the string is written under its key, and only then is it copied into
        ' ColoresDeUsuario. An exception stops the sequence. The colours before it stay saved and
        ' updated, the rest stay untouched, and Aceptar is not raised.
        Try
            ' Reused for every colour; it holds the string form of the current swatch between the
            ' write and the in-memory update.
            Dim ColorDeUsuario As String
            ' Assigned only in the non-TORNERA branch, once per accept.
            Dim CacheCliente As CacheBDCliente

            ' When Constantes.TORNERA is set, each colour goes through this form's
            ' ActualizaValorDeAtributo; otherwise it goes through a CacheBDCliente. Both branches
            ' must write the same keys from the same swatches, so a new colour has to be added to
            ' both, to the Load handler and to SetResourceKeys.
            If ComponentesDeServidor.Constantes.TORNERA Then

                ' For example, the value stored under COLORLABEL is RGBToColorString of
                ' labelColorlabel's BackColor. That same string is then assigned to
                ' ColoresDeUsuario.ColorLabel, so the store and memory agree once the write
                ' succeeds.
                ColorDeUsuario = RGBToColorString(labelColorlabel.BackColor)
                ActualizaValorDeAtributo("COLORLABEL", ColorDeUsuario)
                ColoresDeUsuario.ColorLabel = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorTextboxMan.BackColor)
                ActualizaValorDeAtributo("COLORTEXTBOXMANDATORY ", ColorDeUsuario)
                ColoresDeUsuario.ColorTextboxMandatory = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorTextboxNotMan.BackColor)
                ActualizaValorDeAtributo("COLORTEXTBOXNOTMANDATORY", ColorDeUsuario)
                ColoresDeUsuario.ColorTextboxNotMandatory = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorTextboxView.BackColor)
                ActualizaValorDeAtributo("COLORTEXTBOXVIEW", ColorDeUsuario)
                ColoresDeUsuario.ColorTextboxView = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorForm.BackColor)
                ActualizaValorDeAtributo("COLORFORM", ColorDeUsuario)
                ColoresDeUsuario.ColorForm = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorMenuContext.BackColor)
                ActualizaValorDeAtributo("COLORMENUCONTEXTUALFONDO", ColorDeUsuario)
                ColoresDeUsuario.ColorMenuContextualFondo = ColorDeUsuario


                ' The key COLORPANELBORDE differs from the property name ColorPanelRedondoBorde.
                ' Keys are written exactly as literal strings, so renaming a property changes
                ' nothing in the store.
                ColorDeUsuario = RGBToColorString(labelColorPanelesBordes.BackColor)
                ActualizaValorDeAtributo("COLORPANELBORDE", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelRedondoBorde = ColorDeUsuario


                ColorDeUsuario = RGBToColorString(labelColorPanelIzq.BackColor)
                ActualizaValorDeAtributo("COLORPANELIZQUIERDA", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelIzquierda = ColorDeUsuario


                ColorDeUsuario = RGBToColorString(labelColorPanelIzquierdaDegradado.BackColor)
                ActualizaValorDeAtributo("COLORPANELIZQUIERDADEGRADADO", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelIzquierdaDegradado = ColorDeUsuario


                ColorDeUsuario = RGBToColorString(labelColorPanelRedondo.BackColor)
                ActualizaValorDeAtributo("COLORPANELREDONDO", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelRedondo = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorLabelMenuContext.BackColor)
                ActualizaValorDeAtributo("COLORMENUCONTEXTUALLABELS", ColorDeUsuario)
                ColoresDeUsuario.ColorMenuContextualLabel = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorMenuContextBordes.BackColor)
                ActualizaValorDeAtributo("COLORMENUCONTEXTUALBORDES", ColorDeUsuario)
                ColoresDeUsuario.ColorMenuContextualBordes = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorTituloGroupBox.BackColor)
                ActualizaValorDeAtributo("COLORTITULOGROUPBOX", ColorDeUsuario)
                ColoresDeUsuario.ColorTituloGroupBox = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(LabelColorPanelPestanas.BackColor)
                ActualizaValorDeAtributo("COLORPANELPESTANAS", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelPestanas = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorPanelToolbar.BackColor)
                ActualizaValorDeAtributo("COLORPANELTOOLBAR", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelToolBar = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(LabelColorPanelSeparador.BackColor)
                ActualizaValorDeAtributo("COLORPANELSEPARADOR", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelSeparador = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorProgressBar.BackColor)
                ActualizaValorDeAtributo("COLORPROGRESSBAR", ColorDeUsuario)
                ColoresDeUsuario.ColorProgressBar = ColorDeUsuario

                ' The swatch LabelColorPanelSeparadorToolbarSolapas feeds both the key
                ' COLORPANELSEPARADORTOOLBARSOLAPAS and the property ColorSeparadorToolBarSolapas,
                ' which are named differently.
                ColorDeUsuario = RGBToColorString(LabelColorPanelSeparadorToolbarSolapas.BackColor)
                ActualizaValorDeAtributo("COLORPANELSEPARADORTOOLBARSOLAPAS", ColorDeUsuario)
                ColoresDeUsuario.ColorSeparadorToolBarSolapas = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(LabelColorPanelExplorador.BackColor)
                ActualizaValorDeAtributo("COLORPANELEXPLORADOR", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelExplorador = ColorDeUsuario


                ColorDeUsuario = RGBToColorString(labelColorMenu.BackColor)
                ActualizaValorDeAtributo("COLORMENUITEM", ColorDeUsuario)
                ColoresDeUsuario.ColorMenuItem = ColorDeUsuario

            Else

                ' A new CacheBDCliente is created for each accept, and every write in this branch
                ' goes through this one instance.
                CacheCliente = New CacheBDCliente()

                ' Here each write goes to CacheCliente instead of the form's own
                ' ActualizaValorDeAtributo. The in-memory update after it is identical to the
                ' other branch.
                ColorDeUsuario = RGBToColorString(labelColorlabel.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORLABEL", ColorDeUsuario)
                ColoresDeUsuario.ColorLabel = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorTextboxMan.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORTEXTBOXMANDATORY ", ColorDeUsuario)
                ColoresDeUsuario.ColorTextboxMandatory = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorTextboxNotMan.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORTEXTBOXNOTMANDATORY", ColorDeUsuario)
                ColoresDeUsuario.ColorTextboxNotMandatory = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorTextboxView.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORTEXTBOXVIEW", ColorDeUsuario)
                ColoresDeUsuario.ColorTextboxView = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorForm.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORFORM", ColorDeUsuario)
                ColoresDeUsuario.ColorForm = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorMenuContext.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORMENUCONTEXTUALFONDO", ColorDeUsuario)
                ColoresDeUsuario.ColorMenuContextualFondo = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorPanelesBordes.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORPANELBORDE", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelRedondoBorde = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorPanelIzq.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORPANELIZQUIERDA", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelIzquierda = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorPanelIzquierdaDegradado.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORPANELIZQUIERDADEGRADADO", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelIzquierdaDegradado = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorPanelRedondo.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORPANELREDONDO", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelRedondo = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorLabelMenuContext.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORMENUCONTEXTUALLABELS", ColorDeUsuario)
                ColoresDeUsuario.ColorMenuContextualLabel = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorMenuContextBordes.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORMENUCONTEXTUALBORDES", ColorDeUsuario)
                ColoresDeUsuario.ColorMenuContextualBordes = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorTituloGroupBox.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORTITULOGROUPBOX", ColorDeUsuario)
                ColoresDeUsuario.ColorTituloGroupBox = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(LabelColorPanelPestanas.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORPANELPESTANAS", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelPestanas = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorPanelToolbar.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORPANELTOOLBAR", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelToolBar = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(LabelColorPanelSeparador.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORPANELSEPARADOR", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelSeparador = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(labelColorProgressBar.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORPROGRESSBAR", ColorDeUsuario)
                ColoresDeUsuario.ColorProgressBar = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(LabelColorPanelSeparadorToolbarSolapas.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORPANELSEPARADORTOOLBARSOLAPAS", ColorDeUsuario)
                ColoresDeUsuario.ColorSeparadorToolBarSolapas = ColorDeUsuario

                ColorDeUsuario = RGBToColorString(LabelColorPanelExplorador.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORPANELEXPLORADOR", ColorDeUsuario)
                ColoresDeUsuario.ColorPanelExplorador = ColorDeUsuario


                ColorDeUsuario = RGBToColorString(labelColorMenu.BackColor)
                CacheCliente.ActualizaValorDeAtributo("COLORMENUITEM", ColorDeUsuario)
                ColoresDeUsuario.ColorMenuItem = ColorDeUsuario

            End If

            ' Raised only after every colour has been written and copied, so handlers see the
            ' complete new ColoresDeUsuario. The form does not close itself here.
            RaiseEvent Aceptar()

        Catch ex As LogSavedException
            ' Same reporting as Load. The form stays open, and colours written before the failure
            ' remain written and copied into ColoresDeUsuario.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Cerramos el formulario
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        ' Close runs the form's closing events, and an exception from them is caught here like any
        ' other.
        Try
            ' Nothing is written, so swatch edits made in this session are lost and
            ' ColoresDeUsuario keeps its current values.
            Me.Close()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cambiamos recursos
    ''' </summary>
    Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' Declared Overloads, not Overrides, so only callers holding a FormColoresUsuario
            ' reach this wrapper. A call through a WinForm reference goes straight to the base
            ' method without this error handling.
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cambiamos color
    ''' </summary>
    Public Overloads Sub ChangeColor()
        Try
            ' Same wrapping as ChangeLanguage: base behaviour is unchanged, and only exceptions
            ' are turned into an error message.
            MyBase.ChangeColor()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Abrimos dialogo para cambio de color
    ''' </summary>
    Private Sub ButtonColorlabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonColorlabel.Click
        ' Declared before Try so the Finally block can dispose it however the handler exits.
        Dim DialogoColor As New ColorDialog()
        Try

            ' FullOpen shows the custom-colour section from the start, so any RGB value can be
            ' chosen, not only the basic palette.
            DialogoColor.FullOpen = True
            ' Preselects the current swatch, so opening the dialog and confirming without a change
            ' leaves the colour the same.
            DialogoColor.Color = labelColorlabel.BackColor
            ' Only OK updates the swatch; cancelling the dialog keeps the old colour. Nothing is
            ' stored until buttonAceptar_Click reads the swatch.
            If DialogoColor.ShowDialog() = DialogResult.OK Then
                labelColorlabel.BackColor = DialogoColor.Color
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' ColorDialog is a component, so it is disposed on every path, including after an
            ' error was reported.
            DialogoColor.Dispose()
        End Try
    End Sub

End Class

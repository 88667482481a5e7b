' Windows form that sets up how stickers, labels, envelopes or reports are laid out and printed,
' while holding almost no logic itself. Each constructor stores the printable kind, the optional
' PrintDocument, the content, the user id and the branch id. It then builds a
' FormConfiguracionImpresionCode helper around this form, and nearly every event handler forwards
' to a method of that helper. The forwarding handlers share one error pattern: a LogSavedException
' is shown with its own message under the default error title, while any other exception is first
' saved to the remote log and then shown as the bare default error. The printable kind also picks
' the resource keys for the title and count labels, and is passed to the helper again whenever the
' language changes.
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.Log.Client
Imports Gui
Imports System.Drawing.Printing
Imports SolteVan.EvlaRex


''' <summary>
''' Formulario ppal de configuración de impresion
''' </summary>
Public Class FormConfiguracionImpresion
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' Kinds of printable content, numbered from 1: Pegatinas=1, Etiquetas=2, Sobres=3, Informes=4.
    ''' These are the values compared against the Integer iTipoImprimible.
    ''' </summary>
    Friend Enum TiposImprimibles As Integer
        Pegatinas = 1
        Etiquetas
        Sobres
        ''' <summary>Reports, printed on both sides and so shown one at a time.</summary>
        Informes
    End Enum

    ''' <summary>
    ''' Context menu groups built by InitWXPContextMenu and handed out through WinContextMenu;
    ''' Friend, so code in the same assembly can reach it.
    ''' </summary>
    Friend m_WXPcontextMenu As WinXPContextMenuGroup

#Region "Declaraciones "
    ''' <summary>
    ''' Helper that holds the form's logic. Both constructors create it after the fields are set,
    ''' and nearly every handler below calls into it.
    ''' </summary>
    Private m_frmPegatinasCode As FormConfiguracionImpresionCode


    Private iPegatinaInicial As Integer
    Private iDesplazamientoHorz As Integer
    Private iDesplazamientoVert As Integer
    Private iTamañoVert As Integer
    Private iTamañoHorz As Integer
    Private iPegatinasPorPagina As Integer
    Private iFilasporPagina As Integer
    Private iColumnasPorPagina As Integer
    Private iTamañoLetras As Integer
    Private sTipoLetra As Integer

    ''' <summary>
    ''' Document to print through; the constructor that takes no document leaves it as Nothing.
    ''' </summary>
    Friend m_oDocumento As PrintDocument
    Friend m_oContenidoImprimible As ContenidoImprimible

    ''' <summary>
    ''' Ids of the branch and the connected user, copied from the constructor and not used elsewhere
    ''' in this class.
    ''' </summary>
    Friend m_iIdDelegacion As Integer
    Friend m_iIdUsuarioConectado As Integer
    ''' <summary>
    ''' Printable kind as an Integer, holding one of the TiposImprimibles values. It drives
    ''' SetResourceKeys and the tables reloaded by ChangeLanguage.
    ''' </summary>
    Friend iTipoImprimible As Integer

    ''' <summary>
    ''' Set to True only once the helper exists. ChangeLanguage checks it, so a language change
    ''' before that point skips the helper call.
    ''' </summary>
    Private bCodeDefinido As Boolean

#End Region

#Region " Constructores "

    ''' <summary>
    ''' Builds the form with a document to print. oDocumento is never reassigned here, so passing it
    ''' ByRef leaves the caller's variable unchanged; only the reference is kept in m_oDocumento.
    ''' </summary>
    Sub New(ByVal iTipoImprimible As Integer, ByRef oDocumento As PrintDocument, ByVal oContenido As ContenidoImprimible, ByVal iIdUsuario As Integer, ByVal iIdDelegacion As Integer)
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        ' Fields are set before the helper is built because the helper receives Me, and
        ' SetResourceKeys reads iTipoImprimible further down.
        Me.iTipoImprimible = iTipoImprimible
        m_oDocumento = oDocumento
        Me.m_oContenidoImprimible = oContenido
        m_iIdUsuarioConectado = iIdUsuario
        m_iIdDelegacion = iIdDelegacion

        ' The flag follows the helper's creation, so it is True only when m_frmPegatinasCode can
        ' be used.
        Me.m_frmPegatinasCode = New FormConfiguracionImpresionCode(Me)
        Me.bCodeDefinido = True
        'Agregado en el constructor, despues del InitializeComponent.
        InitWXPContextMenu()

        ' Runs last, after InitializeComponent has created the labels and buttons it assigns keys
        ' to.
        SetResourceKeys()
    End Sub

    ''' <summary>
    ''' Same sequence as the other constructor but with no PrintDocument, so m_oDocumento is
    ''' Nothing.
    ''' </summary>
    Sub New(ByVal iTipoImprimible As Integer, ByVal oContenido As ContenidoImprimible, ByVal iIdUsuario As Integer, ByVal iIdDelegacion As Integer)
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        Me.iTipoImprimible = iTipoImprimible
        m_oDocumento = Nothing
        Me.m_oContenidoImprimible = oContenido
        m_iIdUsuarioConectado = iIdUsuario
        m_iIdDelegacion = iIdDelegacion

        Me.m_frmPegatinasCode = New FormConfiguracionImpresionCode(Me)
        Me.bCodeDefinido = True
        'Agregado en el constructor, despues del InitializeComponent.
        InitWXPContextMenu()

        SetResourceKeys()
    End Sub
#End Region

#Region " Menu Contextual "

    ''' <summary>
    ''' Establece los menús personalizados
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            ' Exposes the groups built in InitWXPContextMenu; Nothing until the constructor has
            ' run that method.
            Return Me.m_WXPcontextMenu
        End Get
    End Property


    ''' <summary>
    ''' Establece los menús personalizados
    ''' </summary>
    Private Sub InitWXPContextMenu()
        'Definimos el menu contextual...
        Me.m_WXPcontextMenu = New WinXPContextMenuGroup

        'Agregamos los grupos y etiquetas de menus
        Dim oWinXPContextMenu As WinXPContextMenu

        ' First group, titled by the TextImpresion key: preview, print and advanced options, each
        ' bound to a private wrapper below that forwards to the helper.
        oWinXPContextMenu = New WinXPContextMenu
        oWinXPContextMenu.ResourceKeyForText = "TextImpresion"
        oWinXPContextMenu.AddMenuItem("TextPrevisualizar", AddressOf ImpresionPrevia)
        oWinXPContextMenu.AddMenuItem("TextImprimir", AddressOf Imprimir)
        oWinXPContextMenu.AddMenuItem("TextOpcionesAvanzadas", AddressOf OpcionesAvanzadas)
        Me.m_WXPcontextMenu.AddContextMenu(oWinXPContextMenu)

        'menu predeterminado cuando no hay ninguna item seleccionado 
        oWinXPContextMenu = New WinXPContextMenu
        ' Second group, for when nothing is selected: create or delete a print configuration.
        oWinXPContextMenu.ResourceKeyForText = "TextVacio"

        oWinXPContextMenu.AddMenuItem("TextNuevaConfiguracion", AddressOf NuevaConfiguracionImpresion)
        oWinXPContextMenu.AddMenuItem("TextEliminarConfiguracion", AddressOf EliminaConfiguracionImpresion)

        ' Added hidden, so only the printing group shows until something makes this one visible.
        oWinXPContextMenu.Visible = False
        Me.m_WXPcontextMenu.AddContextMenu(oWinXPContextMenu)
    End Sub

#End Region


#Region " Metodos generados por esta pantalla "

#Region "Boton Previsualizar"
    ''' <summary>
    ''' Wrapper with no Handles clause; the value-change handlers below call the helper's preview
    ''' method directly rather than going through it.
    ''' </summary>
    Private Sub butonPrevisualizar_Click()

        Try

            m_frmPegatinasCode.butonPrevisualizar_Click()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region "Valores Cambiados"

    ''' <summary>
    ''' Hooked to TextChanged rather than ValueChanged. The preview is therefore rebuilt on every
    ''' edit of the box's text, including each typed digit, not only when the value is committed.
    ''' </summary>
    Private Sub NUpDownDesplazamientoH_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUpDownDesplazamientoH.TextChanged
        Try

            m_frmPegatinasCode.butonPrevisualizar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Vertical offset gets the same preview refresh as the horizontal one.
    ''' </summary>
    Private Sub NUpDownDesplazamientoV_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUpDownDesplazamientoV.TextChanged
        Try

            m_frmPegatinasCode.butonPrevisualizar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Size changes first repaint panelFuentes, which raises panelFuentes_Paint and so runs the
    ''' helper's drawing, and then rebuild the preview.
    ''' </summary>
    Private Sub NUpDownTamanhoH_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUpDownTamanhoH.TextChanged
        Try
            Me.panelFuentes.Refresh()
            m_frmPegatinasCode.butonPrevisualizar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Same as the horizontal size handler, for the vertical size.
    ''' </summary>
    Private Sub NUpDownTamanhoV_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUpDownTamanhoV.TextChanged
        Try
            Me.panelFuentes.Refresh()
            m_frmPegatinasCode.butonPrevisualizar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' A change to the total count refreshes the preview, again on each text edit.
    ''' </summary>
    Private Sub NUpDownNumeroTotalPegatinas_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUpDownNumeroTotalPegatinas.TextChanged
        Try

            m_frmPegatinasCode.butonPrevisualizar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' The per-page counts along X and Y both rebuild the preview on each text edit.
    ''' </summary>
    Private Sub NUpDownXPegPorPag_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUpDownXPegPorPag.TextChanged
        Try

            m_frmPegatinasCode.butonPrevisualizar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub NUpDownYPegPorPag_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUpDownYPegPorPag.TextChanged
        Try

            m_frmPegatinasCode.butonPrevisualizar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Impresion"
    ''' <summary>
    ''' Target of the Previsualizar context menu item; the helper's btImpresionPrevia_Click does the
    ''' work.
    ''' </summary>
    Private Sub ImpresionPrevia(ByVal sender As Object, ByVal e As EventArgs)
        Try

            m_frmPegatinasCode.btImpresionPrevia_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Lanzar el informe contra el papel
    Private Sub Imprimir(ByVal sender As Object, ByVal e As EventArgs)
        Try

            m_frmPegatinasCode.btImprimir_Click()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Load"

    ''' <summary>
    ''' Load work lives in the helper, and sender and e are passed on unchanged. An error here is
    ''' caught and reported, so Load still completes and the form opens.
    ''' </summary>
    Private Sub FormConfiguracionPegatinas_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            m_frmPegatinasCode.FormConfiguracionPegatinas_Load(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "ComboConfiguraciones"
    ''' <summary>
    ''' Selecting a saved configuration is handled entirely by the helper.
    ''' </summary>
    Private Sub comboConfiguraciones_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboConfiguraciones.SelectedIndexChanged
        Try

            m_frmPegatinasCode.comboConfiguraciones_SelectedIndexChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Cambios en Fuentes"
    ''' <summary>
    ''' Font type only affects the sample, so the panel is repainted without rebuilding the preview.
    ''' </summary>
    Private Sub comboTipoLetra_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboTipoLetra.SelectedValueChanged
        Try
            Me.panelFuentes.Refresh()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Paper type changes are forwarded to the helper, unlike the font controls, which only
    ''' repaint.
    ''' </summary>
    Private Sub comboTipoPapel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboTipoPapel.SelectedIndexChanged
        Try

            m_frmPegatinasCode.comboTipoPapel_SelectedIndexChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Font size likewise only repaints the sample panel. This handler listens to ValueChanged, so
    ''' it fires on committed values rather than on each keystroke.
    ''' </summary>
    Private Sub NupDownTamLetra_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NupDownTamLetra.ValueChanged
        Try
            Me.panelFuentes.Refresh()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Botones ConfigureInterfaz "

    Private Sub radioOrientacionV_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioOrientacionV.CheckedChanged
        Try

            ' CheckedChanged can fire while InitializeComponent applies the designer's Checked
            ' value, before the constructor has built the helper. The Nothing check avoids a
            ' NullReferenceException at that point.
            If Not Me.m_frmPegatinasCode Is Nothing Then
                Me.m_frmPegatinasCode.radioOrientacion_CheckedChanged()
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex1 As Exception
            LogClient.SaveErrorInRemoteLogFile(ex1)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


#End Region

#Region "Opciones Avanzadas"
    ''' <summary>
    ''' Opciones avanzadas ( posibilidad de cambio de diseño
    ''' </summary>
    Private Sub OpcionesAvanzadas(ByVal sender As Object, ByVal e As EventArgs)
        ' Advanced options, reached from the context menu, are handled entirely by the helper.
        Try

            Me.m_frmPegatinasCode.OpcionesAvanzadas_Click()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Acciones"

    ''' <summary>
    ''' Elimina una configuracion de impresion
    ''' </summary>
    Private Sub EliminaConfiguracionImpresion(ByVal sender As Object, ByVal e As EventArgs)
        ' Both configuration actions come from the hidden TextVacio menu group and forward to the
        ' helper.
        Try

            Me.m_frmPegatinasCode.EliminaConfiguracionImpresion()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Crea una nueva configuracion de impresion
    ''' </summary>
    Private Sub NuevaConfiguracionImpresion(ByVal sender As Object, ByVal e As EventArgs)
        Try

            Me.m_frmPegatinasCode.NuevaConfiguracionImpresion()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

#Region "ButtonClick"
    Private Sub btSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btSalir.Click
        Try
            ' Exit is left to the helper; nothing in this handler closes the form itself.
            Me.m_frmPegatinasCode.btSalir_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex2 As Exception
            LogClient.SaveErrorInRemoteLogFile(ex2)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub panelFuentes_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles panelFuentes.Paint
        Try
            ' Passes the PaintEventArgs so the helper can draw the font sample during the panel's
            ' paint. The Refresh calls in this class end up here.
            Me.m_frmPegatinasCode.panelFuentes_Paint(e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex1 As Exception
            LogClient.SaveErrorInRemoteLogFile(ex1)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btGuardarConfiguracion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btGuardarConfiguracion.Click
        Try
            ' Saving forwards sender and e, as Load does.
            Me.m_frmPegatinasCode.btGuardarConfiguracion_Click(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex2 As Exception
            LogClient.SaveErrorInRemoteLogFile(ex2)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


#End Region

#Region " Metodos generados "
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys


        Try

            ' The count label's key is the same for every kind, so it is set before the
            ' kind-specific ones.
            Me.labelNumPorPag.ResourceKeyForText = "TextNumeroElementos"
            ' iTipoImprimible is an Integer compared with enum members. For example, 3 matches
            ' Sobres and sets TextConfiguracionSobres, TextNumeroSobres and
            ' TextConfiguracionesDeImpresionSobres. A value of 4 (Informes), or any other value,
            ' matches no case and leaves the title, labelNTotal and labelConfiguraciones with the
            ' keys they already had.
            Select Case iTipoImprimible


                Case FormConfiguracionImpresion.TiposImprimibles.Etiquetas
                    Me.ResourceKeyForText = "TextConfiguracionEtiquetas"
                    Me.labelNTotal.ResourceKeyForText = "TextNumeroEtiquetas"
                    Me.labelConfiguraciones.ResourceKeyForText = "TextConfiguracionesDeImpresionEtiquetas"

                Case FormConfiguracionImpresion.TiposImprimibles.Pegatinas
                    Me.ResourceKeyForText = "TextConfiguracionPegatinas"
                    Me.labelNTotal.ResourceKeyForText = "TextNumeroPegatinas"
                    Me.labelConfiguraciones.ResourceKeyForText = "TextConfiguracionesDeImpresionPegatinas"


                Case FormConfiguracionImpresion.TiposImprimibles.Sobres
                    Me.ResourceKeyForText = "TextConfiguracionSobres"
                    Me.labelNTotal.ResourceKeyForText = "TextNumeroSobres"
                    Me.labelConfiguraciones.ResourceKeyForText = "TextConfiguracionesDeImpresionSobres"
            End Select

            ' The remaining keys are fixed whatever the kind.
            Me.btGuardarConfiguracion.ResourceKeyForText = "TextAceptar"
            Me.btSalir.ResourceKeyForText = "TextSalir"

            Me.labelDespHorizontal.ResourceKeyForText = "TextDesplazamientoHorizontal"
            Me.labelDespVertical.ResourceKeyForText = "TextDesplazamientoVertical"
            Me.labelTamañoLetra.ResourceKeyForText = "TextTamañoFuente"
            Me.labelTipoLetra.ResourceKeyForText = "TextTipoFuente"
            ' labelPor takes x as its resource key, not a Text-prefixed key like the rest.
            Me.labelPor.ResourceKeyForText = "x"
            Me.groupColocacion.ResourceKeyForText = "TextDistanciasColocación"
            Me.groupFuentes.ResourceKeyForText = "TextFuentes"
            Me.groupVisualizacion.ResourceKeyForText = "TextVisualizacion"
            Me.radioOrientacionH.ResourceKeyForText = "TextApaisado"
            Me.radioOrientacionV.ResourceKeyForText = "TextVertical"

            Me.labelTipoPapel.ResourceKeyForText = "TextTipoPapel"
            Me.labelTamHorizontal.ResourceKeyForText = "TextTamañoX"
            Me.labelTamVertical.ResourceKeyForText = "TextTamañoY"
            ' All six unit labels share the Textmm key.
            Me.labelmm.ResourceKeyForText = "Textmm"
            Me.labelmm1.ResourceKeyForText = "Textmm"
            Me.labelmm2.ResourceKeyForText = "Textmm"
            Me.labelmm3.ResourceKeyForText = "Textmm"
            Me.Labelmm4.ResourceKeyForText = "Textmm"
            Me.labelmm5.ResourceKeyForText = "Textmm"
            Me.labelMargenIzquierdo.ResourceKeyForText = "TextMargenIzquierdo"
            Me.labelMargenSuperior.ResourceKeyForText = "TextMargenSuperior"

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overloads the base ChangeLanguage. The base applies the new language first, and then, if the
    ''' helper exists, it reloads its type tables for the current printable kind.
    ''' </summary>
    Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

            ' bCodeDefinido stays False until the constructor has built the helper, so a call that
            ' arrives earlier skips the reload instead of calling through Nothing.
            If Me.bCodeDefinido = True Then
                Me.m_frmPegatinasCode.CargarTablasDeTipos(iTipoImprimible)
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#End Region

End Class

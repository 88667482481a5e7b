Imports Generic.Log

''' <summary>
''' The user's colours as the application starts with them (ModuloPrincipal calls
''' LeeColoresDeUsuario before the first screen opens). The colours themselves are the shared fields
''' of Gui.Forms.ColoresDeUsuario, which every control reads; this class fills them from the
''' attributes FormColoresUsuario stores (the ATRIBUTO_COLOR_* keys), on the same store the form
''' writes to. No file of the project declares it; written from those callers.
''' </summary>
Public Class ColoresDeUsuario
    Inherits Gui.Forms.ColoresDeUsuario

    ''' <summary>
    ''' Starts from the defaults and takes each colour that has a stored value. A colour never
    ''' stored keeps its default.
    ''' </summary>
    Public Shared Sub LeeColoresDeUsuario()
        Try
            InicializaVariablesColoresControlesDefault()
            If ComponentesDeServidor.Constantes.TORNERA Then
                ColorPanelIzquierda = COLOR_PANELIZQUIERDA_TORNERA_DEFAULT
                ColorPanelIzquierdaDegradado = COLOR_PANELIZQUIERDA_TORNERA_DEGRADADO_DEFAULT
                ColorPanelRedondo = COLOR_PANELREDONDO_TORNERA_DEFAULT
                ColorPanelRedondoBorde = COLOR_PANELREDONDOBORDE_TORNERA_DEFAULT
                ColorMenuContextualFondo = COLOR_MENUCONTEXTUAL_TORNERA_DEFAULT
                ColorMenuContextualBordes = COLOR_MENUCONTEXTUALBORDES_TORNERA_DEFAULT
            Else
                ColorPanelIzquierda = COLOR_PANELIZQUIERDA_DEFAULT
                ColorPanelIzquierdaDegradado = COLOR_PANELIZQUIERDA_DEGRADADO_DEFAULT
                ColorPanelRedondo = COLOR_PANELREDONDO_DEFAULT
                ColorPanelRedondoBorde = COLOR_PANELREDONDOBORDE_DEFAULT
            End If

            ColorLabel = LeeColor(ATRIBUTO_COLOR_LABEL, ColorLabel)
            ColorTextboxMandatory = LeeColor(ATRIBUTO_COLOR_TEXTBOX_MANDATORY, ColorTextboxMandatory)
            ColorTextboxNotMandatory = LeeColor(ATRIBUTO_COLOR_TEXTBOX_NOTMANDATORY, ColorTextboxNotMandatory)
            ColorTextboxView = LeeColor(ATRIBUTO_COLOR_TEXTBOX_VIEW, ColorTextboxView)
            ColorForm = LeeColor(ATRIBUTO_COLOR_FORM, ColorForm)
            ColorMenuContextualFondo = LeeColor(ATRIBUTO_COLOR_MENUCONTEXTUALFONDO, ColorMenuContextualFondo)
            ColorPanelRedondoBorde = LeeColor(ATRIBUTO_COLOR_BORDEPANEL, ColorPanelRedondoBorde)
            ColorPanelIzquierda = LeeColor(ATRIBUTO_COLOR_PANELIZQUIERDA, ColorPanelIzquierda)
            ColorPanelIzquierdaDegradado = LeeColor(ATRIBUTO_COLOR_PANELIZQUIERDA_DEGRADADO, ColorPanelIzquierdaDegradado)
            ColorPanelRedondo = LeeColor(ATRIBUTO_COLOR_PANELREDONDO, ColorPanelRedondo)
            ColorMenuContextualLabel = LeeColor(ATRIBUTO_COLOR_MENUCONTEXTUALLABELS, ColorMenuContextualLabel)
            ColorMenuContextualBordes = LeeColor(ATRIBUTO_COLOR_MENUCONTEXTUALBORDES, ColorMenuContextualBordes)
            ColorTituloGroupBox = LeeColor(ATRIBUTO_COLOR_TITULOGROUPBOX, ColorTituloGroupBox)
            ColorPanelPestanas = LeeColor(ATRIBUTO_COLOR_PANELPESTANAS, ColorPanelPestanas)
            ColorPanelToolBar = LeeColor(ATRIBUTO_COLOR_PANELTOOLBAR, ColorPanelToolBar)
            ColorPanelSeparador = LeeColor(ATRIBUTO_COLOR_PANELSEPARADOR, ColorPanelSeparador)
            ColorProgressBar = LeeColor(ATRIBUTO_COLOR_PROGRESSBAR, ColorProgressBar)
            ColorSeparadorToolBarSolapas = LeeColor(ATRIBUTO_COLOR_PANELSEPARADORTOOLBARSOLAPAS, ColorSeparadorToolBarSolapas)
            ColorPanelExplorador = LeeColor(ATRIBUTO_COLOR_PANELEXPLORADOR, ColorPanelExplorador)
            ColorMenuItem = LeeColor(ATRIBUTO_COLOR_MENUITEM, ColorMenuItem)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>The stored value of one colour attribute, or sDefecto when none is stored.</summary>
    Private Shared Function LeeColor(ByVal sAtributo As String, ByVal sDefecto As String) As String
        Dim sValor As String
        If ComponentesDeServidor.Constantes.TORNERA Then
            sValor = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo(sAtributo)
        Else
            sValor = New CacheBDCliente().DameValorDeAtributo(sAtributo)
        End If
        If String.IsNullOrEmpty(sValor) Then
            Return sDefecto
        End If
        Return sValor
    End Function

End Class

' Holds one shared, process-wide set of control colours as text "R,G,B" triples, together with the
' built-in default for each. InicializaVariablesColoresControlesDefault fills the fields from the
' defaults, and LeeColoresDeConfig then lets appSettings replace some of them through LeeColor.
' That order matters: if the defaults are not loaded first, a colour with no key in the config
' stays Nothing. Both methods swallow every exception, so callers never see a failure and a
' partial load is possible.
Imports System.Configuration

Public Class ColoresDeUsuario

#Region "COLORES"
    ''' <summary>
    ''' Shared fields hold one value for the whole process, so a change here affects every form that
    ''' reads it afterwards. Each value is a comma-separated red, green, blue text triple, not a
    ''' Color.
    ''' </summary>
    Public Shared ColorLabel As String
    Public Shared ColorTextboxMandatory As String
    Public Shared ColorTextboxNotMandatory As String
    Public Shared ColorTextboxView As String

    Public Shared ColorForm As String
    Public Shared ColorMenuContextualFondo As String
    Public Shared ColorMenuContextualBordes As String
    Public Shared ColorMenuContextualLabel As String
    Public Shared ColorTituloGroupBox As String
    Public Shared ColorPanelToolBar As String
    Public Shared ColorProgressBar As String
    Public Shared ColorMenuItem As String
    ''' <summary>
    ''' Neither method in this class assigns ColorPanelIzquierda, ColorPanelIzquierdaDegradado,
    ''' ColorPanelRedondo or ColorPanelRedondoBorde, so they hold Nothing until something sets them.
    ''' </summary>
    Public Shared ColorPanelIzquierda As String
    Public Shared ColorPanelIzquierdaDegradado As String
    Public Shared ColorPanelRedondo As String
    Public Shared ColorPanelRedondoBorde As String
    Public Shared ColorPanelSeparador As String
    Public Shared ColorPanelPestanas As String
    Public Shared ColorSeparadorToolBarSolapas As String
    Public Shared ColorPanelExplorador As String

    ''' <summary>
    ''' Default colours are written as "R,G,B" with components from 0 to 255, and the spacing varies
    ''' between constants. For example, "150, 171, 188" has spaces and "121,148,172" does not, so
    ''' whatever reads these strings must accept both forms.
    ''' </summary>
    Public Const COLOR_PANELIZQUIERDA_DEFAULT_ORIGINAL As String = "162,183,201"
    Public Const COLOR_PANELIZQUIERDA_DEFAULT As String = "121,148,172"
    Public Const COLOR_PANELIZQUIERDA_DEGRADADO_DEFAULT As String = "223,231,236"
    Public Const COLOR_PANELREDONDO_DEFAULT As String = "121,148,172"
    Public Const COLOR_PANELREDONDOBORDE_DEFAULT As String = "150, 171, 188"
    Public Const COLOR_PANELPESTANAS_DEFAULT As String = "230,230, 230"
    Public Const COLOR_PANELSEPARADOR_DEFAULT As String = "230,230, 230"

    'COLOR CON CONCEPTO
    Public Const COLOR_PANELIZQUIERDA_TORNERA_DEFAULT As String = "121,148,172"
    Public Const COLOR_PANELIZQUIERDA_TORNERA_DEGRADADO_DEFAULT As String = "223,231,236"

    Public Const COLOR_PANELREDONDO_TORNERA_DEFAULT As String = "121,148,172"

    Public Const COLOR_PANELREDONDOBORDE_TORNERA_DEFAULT As String = "137,157,171"


    Public Const COLOR_SEPARADOR_TOOLBAR_SOLAPAS_DEFAULT As String = "230,230,230"
    Public Const COLOR_PANELEXPLORADOR_DEFAULT As String = "230,230,230"

    'menu item seleccionado
    Public Const COLOR_MENUITEM_SELECCIONADO_DEFAULT As String = "206,218,225"
    Public Const COLOR_MENUITEM_SELECCIONADO_BORDE_DEFAULT As String = "121, 147, 169"

    Public Const COLOR_MENUITEM_TEXTO_DEFAULT As String = "63,84,105"

    'Form
    Public Const COLOR_FORM_DEFAULT As String = "252, 253, 253"

    'fuente letras
    Public Const COLOR_LABEL_DEFAULT As String = "77,103,130"

    'fondo textbox
    Public Const COLOR_TEXTBOX_MANDATORY_DEFAULT As String = "252, 221, 180"
    Public Const COLOR_TEXTBOX_NOTMANDATORY_DEFAULT As String = "255, 255, 255"

    'fondo textbox
    Public Const COLOR_TEXTBOX_VIEW_DEFAULT As String = "0, 0, 0"

    'menu contextual
    Public Const COLOR_MENUCONTEXTUAL_IMAGEN_ENCABEZADO As String = "219,233,242"
    Public Const COLOR_MENUCONTEXTUAL_DEFAULT As String = "240,247,250"
    Public Const COLOR_MENUCONTEXTUAL_TORNERA_DEFAULT As String = "237,243,245"
    Public Const COLOR_MENUCONTEXTUALLABELS_DEFAULT As String = "77,103,130"
    Public Const COLOR_MENUCONTEXTUALBORDES_DEFAULT As String = "235,243,250"

    'groupbox
    Public Const COLOR_TITULOGROUPBOX_DEFAULT As String = "0, 0, 255"

    'Toolbar
    Public Const COLOR_PANELTOOLBAR_DEFAULT As String = "230,230, 230"

    'progressbar
    Public Const COLOR_PROGRESSBAR_DEFAULT As String = "129,158,182"


    Public Const COLOR_MENUCONTEXTUALBORDES_TORNERA_DEFAULT As String = "250,252,254"

    'explorador labels
    Public Const COLOR_EXPLORADOR_LABEL_DEFAULT As String = "73,98,122"

#End Region

#Region "METODOS"
    ''' <summary>
    ''' Copies the defaults into most of the shared fields, overwriting any values read before. It
    ''' should run before LeeColoresDeConfig, so that keys missing from the config fall back to
    ''' these defaults.
    ''' </summary>
    Public Shared Sub InicializaVariablesColoresControlesDefault()
        Try

            ColorForm = COLOR_FORM_DEFAULT

            ColorLabel = COLOR_LABEL_DEFAULT

            ColorTextboxMandatory = COLOR_TEXTBOX_MANDATORY_DEFAULT
            ColorTextboxNotMandatory = COLOR_TEXTBOX_NOTMANDATORY_DEFAULT
            ColorTextboxView = COLOR_TEXTBOX_VIEW_DEFAULT

            ColorMenuContextualLabel = COLOR_MENUCONTEXTUALLABELS_DEFAULT
            ColorMenuContextualFondo = COLOR_MENUCONTEXTUAL_DEFAULT

            ColorMenuContextualBordes = COLOR_MENUCONTEXTUALBORDES_DEFAULT

            'color titulo groupbox
            ColorTituloGroupBox = COLOR_TITULOGROUPBOX_DEFAULT

            'color del toolbar
            ColorPanelToolBar = COLOR_PANELTOOLBAR_DEFAULT

            'colores progressbar
            ColorProgressBar = COLOR_PROGRESSBAR_DEFAULT

            ' The "selected" menu-item default is the value that is stored, not
            ' COLOR_MENUITEM_TEXTO_DEFAULT.
            ColorMenuItem = COLOR_MENUITEM_SELECCIONADO_DEFAULT

            ColorPanelPestanas = COLOR_PANELPESTANAS_DEFAULT
            ColorPanelSeparador = COLOR_PANELSEPARADOR_DEFAULT

            '*******colores toolbar y solapas estandar de tortafen 1-0-5
            ColorSeparadorToolBarSolapas = COLOR_SEPARADOR_TOOLBAR_SOLAPAS_DEFAULT

            'color panel explorador
            ColorPanelExplorador = COLOR_PANELEXPLORADOR_DEFAULT


        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Overwrites the fields from appSettings. AppSettings.Get returns Nothing for a key that is
    ''' absent, and a field whose key is missing keeps its current value.
    ''' Only the first nine colours are read; the others keep their current values. If
    ''' an exception occurs, the fields read before it stay updated.
    ''' </summary>
    Public Shared Sub LeeColoresDeConfig()

        Try


            ' Each field is passed its own current value as the fallback. If there is no
            ' "ColorForm" key, ColorForm keeps the default set above.
            ColorForm = LeeColor("ColorForm", ColorForm)

            ColorLabel = LeeColor("ColorLabel", ColorLabel)

            ColorTextboxMandatory = LeeColor("ColorTextboxMandatory", ColorTextboxMandatory)
            ColorTextboxNotMandatory = LeeColor("ColorTextboxNotMandatory", ColorTextboxNotMandatory)
            ColorTextboxView = LeeColor("ColorTextboxView", ColorTextboxView)

            ' The config keys for the context menus use the plural "ColorMenusContextuales…"
            ' prefix and do not match the field names, so the appSettings file must use these
            ' exact spellings.
            ColorMenuContextualLabel = LeeColor("ColorMenusContextualesLabels", ColorMenuContextualLabel)
            ColorMenuContextualFondo = LeeColor("ColorMenusContextualesFondo", ColorMenuContextualFondo)
            ColorMenuContextualBordes = LeeColor("ColorMenusContextualesBordes", ColorMenuContextualBordes)
            'color titulo groupbox
            ColorTituloGroupBox = LeeColor("ColorTituloGroupBox", ColorTituloGroupBox)

            'colores toolbar
            ColorPanelToolBar = LeeColor("ColorPanelToolBar", ColorPanelToolBar)

            'progress bar
            ColorProgressBar = LeeColor("ColorProgressBar", ColorProgressBar)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the appSettings value for clave, or actual when the key is absent. A key that is
    ''' present but empty returns "", which replaces the current colour, because only Nothing
    ''' triggers the fallback.
    ''' </summary>
    Private Shared Function LeeColor(ByVal clave As String, ByVal actual As String) As String
        Dim valor As String = ConfigurationSettings.AppSettings.Get(clave)
        If valor Is Nothing Then Return actual
        Return valor
    End Function
#End Region

End Class

''' <summary>
''' Holds application-wide constants plus one shared mutable field, grouped by use: a marker for a
''' missing id, the names of a table and its two columns, the levels of geographical areas, the page
''' size, the keys of the colour settings, and fixed HTML help texts in Spanish and Galician. Being
''' a module, its members are reached without qualification from the whole project. The only state
''' is oEstilo, which has no initializer, so it holds Nothing until some code assigns it and is then
''' shared by every reader.
''' </summary>
Public Module Constantes
    ''' <summary>
    ''' Shared by every caller and never set here, so reading it before assignment yields Nothing.
    ''' </summary>
    Public oEstilo As Gui.Forms.WinStyle
    ''' <summary>
    ''' This is the smallest value an Integer can hold, used as the marker for a missing id;
    ''' negating it, or subtracting 1 from it, overflows and throws under VB's default checked
    ''' arithmetic.
    ''' </summary>
    Public Const ID_INEXISTENTE As Integer = -2147483648

#Region " ObjetosNegocio "
    ''' <summary>
    ''' A table name and two of its column names, kept side by side so every query spells them the
    ''' same way.
    ''' </summary>
    Public Const NOMBRE_TABLA_TIPOS As String = "Tipos_Ultimas_Modificaciones"
    Public Const COLUMNA_NOMBRE_TABLA As String = "Id_Nombre_Tabla"
    Public Const COLUMNA_ULTIMA_ACTUALIZACION As String = "Ultima_Modificacion"
#End Region

#Region " Areas geograficas "
    ''' <summary>
    ''' The level of a geographical area (Id_Ambito_Area of TIPOS_Areas_Geograficas), from the
    ''' widest down: the address screen fills its country, region, province and town lists by it.
    ''' </summary>
    Public Enum TipoAreaGeografica
        ''' <summary>
        ''' The values are explicit, so the stored numbers stay 1 to 5 even if members are
        ''' reordered; a lower number is always a wider level.
        ''' </summary>
        Pais = 1
        Region = 2
        Provincia = 3
        Municipio = 4
        ''' <summary>The town (id_localidad of an address), below its municipality.</summary>
        Localidad = 5
    End Enum
#End Region

#Region " Paginacion "

    ''' <summary>
    ''' A page size of 25 means 60 records fill two full pages and a third of 10.
    ''' </summary>
    Public Const NUMERO_REGISTROS_POR_PAGINA As Integer = 25

#End Region

#Region " Atributos de Configuracion "
    ''' <summary>
    ''' Each value is the key of a colour setting, and lookups match the exact text of the key.
    ''' </summary>
    Public Const ATRIBUTO_COLOR_FORM As String = "COLORFORM"
    Public Const ATRIBUTO_COLOR_LABEL As String = "COLORLABEL"
    ''' <summary>
    ''' This key ends in a space, and that space is part of the text any exact comparison must
    ''' match.
    ''' </summary>
    Public Const ATRIBUTO_COLOR_TEXTBOX_MANDATORY As String = "COLORTEXTBOXMANDATORY "
    Public Const ATRIBUTO_COLOR_TEXTBOX_NOTMANDATORY As String = "COLORTEXTBOXNOTMANDATORY"
    Public Const ATRIBUTO_COLOR_TEXTBOX_VIEW As String = "COLORTEXTBOXVIEW"
    Public Const ATRIBUTO_COLOR_MENUCONTEXTUALFONDO As String = "COLORMENUCONTEXTUALFONDO"
    Public Const ATRIBUTO_COLOR_PANELIZQUIERDA As String = "COLORPANELIZQUIERDA"
    Public Const ATRIBUTO_COLOR_PANELIZQUIERDA_DEGRADADO As String = "COLORPANELIZQUIERDADEGRADADO"
    Public Const ATRIBUTO_COLOR_PANELREDONDO As String = "COLORPANELREDONDO"
    Public Const ATRIBUTO_COLOR_BORDEPANEL As String = "COLORPANELBORDE"
    Public Const ATRIBUTO_COLOR_MENUCONTEXTUALLABELS As String = "COLORMENUCONTEXTUALLABELS"
    Public Const ATRIBUTO_COLOR_MENUCONTEXTUALBORDES As String = "COLORMENUCONTEXTUALBORDES"
    Public Const ATRIBUTO_COLOR_TITULOGROUPBOX As String = "COLORTITULOGROUPBOX"

    ''' <summary>
    ''' Colour keys for the toolbar, progress bar, tabs panel and separator panel.
    ''' </summary>
    Public Const ATRIBUTO_COLOR_PANELTOOLBAR As String = "COLORPANELTOOLBAR"
    Public Const ATRIBUTO_COLOR_PROGRESSBAR As String = "COLORPROGRESSBAR"
    Public Const ATRIBUTO_COLOR_PANELPESTANAS As String = "COLORPANELPESTANAS"
    Public Const ATRIBUTO_COLOR_PANELSEPARADOR As String = "COLORPANELSEPARADOR"


    ''' <summary>
    ''' These keys cannot be derived by appending TORNERA to the base keys: the border key here
    ''' reads BORDERPANEL, whereas the base key above reads PANELBORDE.
    ''' </summary>
    Public Const ATRIBUTO_COLOR_PANELIZQUIERDA_TORNERA As String = "COLORPANELIZQUIERDATORNERA"
    Public Const ATRIBUTO_COLOR_PANELREDONDO_TORNERA As String = "COLORPANELREDONDOTORNERA"
    Public Const ATRIBUTO_COLOR_BORDERPANEL_TORNERA As String = "COLORBORDERPANELTORNERA"
    Public Const ATRIBUTO_COLOR_MENUCONTEXTUALBORDES_TORNERA As String = "COLORMENUCONTEXTUALBORDESTORNERA"

    Public Const ATRIBUTO_COLOR_PANELSEPARADORTOOLBARSOLAPAS As String = "COLORPANELSEPARADORTOOLBARSOLAPAS"
    Public Const ATRIBUTO_COLOR_PANELEXPLORADOR As String = "COLORPANELEXPLORADOR"
    Public Const ATRIBUTO_COLOR_MENUITEM As String = "COLORMENUITEM"

#End Region

#Region "MessagesHTMLINFO"
    ''' <summary>
    ''' Because this is a Const, the concatenation happens at compile time. Every HTML attribute
    ''' uses single quotes and the font name is written as &amp;quot;, so no doubled VB quotes are
    ''' needed. The text has three numbered paragraphs, one for each file option.
    ''' </summary>
    Public Const MESSAGE_HTML_INFO_TRAZA_NUEVO_DOCUMENTO_ESPAÑOL As String = "<p>Se ha generado la estructura documental correspondiente al trabajo seleccionado. Además, sobre ésta, se han incorporado los archivos que conforman el estado <span style=''>&nbsp;</span>actual de este trabajo.</p>" & _
                                          "<p><span style=''><span style=''>1.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>Utilice la opción de <b style=''>'Añadir archivo'</b> " & _
                                          "para presentar archivos que se incorporan por primera vez a la tramitación.</p>" & _
                                          "<p style=''><span style=''> <span style=''>2.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>Utilice la opción <b style=''>'Substituir archivo'</b> para presentar archivos que substituyen a otros ya tramitados.</p>" & _
                                          "<p  style=''><span style=''><span style=''>3.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>" & _
                                          "Solamente si alguno de los archivos incorporados a la estructura documental debe ser eliminado de la documentación en trámite utilice la opción <b style=''>'Excluir archivo'</b>.</p>" & _
                                          "<p>En cualquier caso, y siempre con carácter previo al visado, podrá utilizarse la opción de 'Restaurar archivo' para recuperar la versión previa a la modificación o exclusión de archivos.</p>"

    ''' <summary>
    ''' The second paragraph is wrapped in b tags, so the warning that a removed file stops being
    ''' part of the work's documentation renders in bold.
    ''' </summary>
    Public Const MESSAGE_HTML_INFO_TRAZA_ELIMINAR_ARCHIVO_TRAMITADO_ESPAÑOL As String = "<p>La eliminación de archivos debe utilizarse sólo en los casos en que la información eliminada tiene entidad suficiente para constituir un archivo independiente. <span style=''>&nbsp;</span></p>" & _
                                                                                         "<p><b> Si utiliza, para un archivo ya tramitado, la opción de 'Eliminar Archivo',  " & _
                                                                                         "se entenderá que el contenido de dicho archivo deja de formar parte de la documentación del trabajo.</b></p>"


    ''' <summary>
    ''' This Galician text mirrors the Spanish one paragraph for paragraph, so a caller picks one of
    ''' the pair by language.
    ''' </summary>
    Public Const MESSAGE_HTML_INFO_TRAZA_NUEVO_DOCUMENTO_GALLEGO As String = "<p>Xerouse a Estructura Documental correspondente ó traballo seleccionado. Ademáis, sobre ésta, incorporáronse os arquivos que conforman o estado <span style=''>&nbsp;</span>actual deste traballo.</p>" & _
                                          "<p><span style=''><span style=''>1.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>Utilice a opción de <b style=''>'Engadir Arquivo'</b> para presentar arquivos que se incorporan por primeira vez á tramitación.</p>" & _
                                          "<p style=''><span style=''> <span style=''>2.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>Utilice a opción <b style=''>'Substituir Arquivo'</b> para presentar arqiivos que substituen a outros xa tramitados.</p>" & _
                                          "<p  style=''><span style=''><span style=''>3.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>" & _
                                          "Soamente se algún dos arquivos incorporados á Estructura Documental debe ser eliminado da documentación en trámite utilice a opción <b style=''>'Eliminar Arquivo'</b>.</p>" & _
                                          "<p>En calquer caso, e sempre con carácter previo ó visado, poderá utilizarse a opción de 'Restaurar Arquivo' para recuperar a versión previa da modificación ou exclusión de arquivos.</p>"

    ''' <summary>
    ''' This is the Galician counterpart of the Spanish warning about removing an already processed
    ''' file.
    ''' </summary>
    Public Const MESSAGE_HTML_INFO_TRAZA_ELIMINAR_ARCHIVO_TRAMITADO_GALLEGO As String = "<p>A eliminación de arquivos debe de utilizarse só nos casos nos que a información eliminada ten entidad suficiente para constituir un arquivo independiente. <span style=''>&nbsp;</span></p>" & _
                                                                                         "<p><b> Se utiliza, para un arquivo xa tramitado, a opción de 'Eliminar Arquivo',  " & _
                                                                                         "entenderase que o contido do arquivo deixa de formar parte da documentación do traballo.</b></p>"

#End Region

End Module

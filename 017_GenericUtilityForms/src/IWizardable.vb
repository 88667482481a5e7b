''' <summary>
''' Contract between a wizard host and each step panel. Panels identify other panels by Integer, and
''' they raise the events below so the host can switch its navigation buttons. Members declared
''' without a type return Object.
''' </summary>
Public Interface IWizardable
    ''' <summary>
    ''' Obtiene el nuevo panel a mostrar tras el actual según sus respuestas
    ''' </summary>
    ''' <param name="hChoices">Diccionario con las respuestas del usuario</param>
    Function GetNextPanel(hChoices As Hashtable) As Integer

    ''' <summary>
    ''' Objtiene el panel anterior del panel actual
    ''' </summary>
    Function GetPreviousPanel() As Integer
    ''' <summary>
    ''' Devuelve el nombre del pael que representa
    ''' </summary>
    Function GetName() As String
    ''' <summary>
    ''' Si el panel estableció algún valor de dato para recuperar al navegar al panel anterior
    ''' en el reordner con el panel.
    ''' Cada panel devuelve lo que quiera en esta función, pero de forma que casde con lo que SetUserChoice espere para ser
    ''' reestablecido
    ''' </summary>
    ''' <param name="hChoices">Tabla hash de eleciones del usuario</param>
    Function GetUserChoice(hChoices As Hashtable)
    ''' <summary>
    ''' Interfaz para reestablecer el estado del usuario al volver a este panel en el Wizard.
    ''' </summary>
    ''' <param name="hChoices">Tabla hash de elecciones</param>
    Function SetUserChoice(hChoices As Hashtable)
    ''' <summary>
    ''' El control padre llama a este método para que el panel muestre sus contraores y elementos de diálogo, cuando lo acivala
    ''' el llamador, este método se debe encargar de ponerlo visible, ejecutar alguna acción de contenido de datos o determinar
    ''' conrtroles que estén disponibles para interacción mdiante el usuario
    ''' </summary>
    Function ChangeVisibility(bVisible As Boolean)


    '<summary>
    ' EVENTS USED TO CHANGE PANELS AND PROGRESSBAR
    '</summary>
    Event DisableNext()
    Event DisablePrevious()
    Event EnableNext()
    Event EnablePrevious()
    Event EnableFinish()
    Event DisableFinish()
    ''' <summary>
    ''' iPanel uses the same Integer panel numbering that GetNextPanel and GetPreviousPanel return.
    ''' </summary>
    Event GoToPanel(iPanel As Integer)
    Event LaunchMDIAccion()
    Event CancelWizard()
    Function ComprobarDatos() As Boolean
End Interface

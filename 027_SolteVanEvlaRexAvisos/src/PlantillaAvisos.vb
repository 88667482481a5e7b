''' <summary>
''' The template a notice's detail window opens with; the history list shows a sent notice's
''' own text, with no template.
''' </summary>
Public Enum PlantillaAvisos
    SinPlantilla = 0
End Enum

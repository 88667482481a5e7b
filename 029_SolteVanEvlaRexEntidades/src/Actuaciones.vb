''' <summary>
''' The college's proceedings (actuaciones) as TorneRa's version updates name them: the kinds of documentation of its
''' inventory, by their id in tipos_Documentacion.
''' </summary>
Public Class Actuaciones

    ''' <summary>Ids of tipos_Documentacion that the program adds itself (Actualizacion_2: the college's mailbox).</summary>
    Public Enum InventarioDocumentacion
        BuzonTortafen
    End Enum

End Class

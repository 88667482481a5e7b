' Written for 021 (TorneRa's MDI): the new-document wizard of that version hands its choices over whole.
Partial Public Class Documento

    ''' <summary>
    ''' Saves the documents chosen in the new-document wizard (hChoice) in the expediente and returns the id of the
    ''' first one. bNecesitaLibreriaCBC tells the caller whether to show the guidance about the incorporated files;
    ''' nothing here incorporates files, so it comes back False.
    ''' </summary>
    Public Function CrearDocumentoAsistenteCEWeb(ByVal iIdExpediente As Integer, ByVal hChoice As Hashtable, ByRef bNecesitaLibreriaCBC As Boolean, _
                                                 ByVal iIdioma As Integer, ByVal oUsuario As Object) As Integer
        bNecesitaLibreriaCBC = False
        Return GuardarDocumentoTrabajoNuevoAsistente(iIdExpediente, hChoice("DOCUMENTONUEVODATOS"), hChoice("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO"), _
                                                     hChoice("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL"), 0, iIdioma, _
                                                     hChoice("DOCUMENTONUEVOCOPIARCOLEGIADOS") = 1, New Object() {oUsuario})
    End Function

End Class

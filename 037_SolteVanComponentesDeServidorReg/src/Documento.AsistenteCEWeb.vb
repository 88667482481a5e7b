' Written for 021 (TorneRa's MDI): the new-document wizard of that version hands its choices over whole.
Partial Public Class Documento

    ''' <summary>
    ''' Saves the documents chosen in the new-document wizard (hChoice) in the expediente and returns the id of the
    ''' first one. They go to the administration when one of them is required by it (requerido_administracion).
    ''' bNecesitaLibreriaCBC tells the caller whether to show the guidance about the incorporated files: True when
    ''' the new document's structure came with files.
    ''' </summary>
    Public Function CrearDocumentoAsistenteCEWeb(ByVal iIdExpediente As Integer, ByVal hChoice As Hashtable, ByRef bNecesitaLibreriaCBC As Boolean, _
                                                 ByVal iIdioma As Integer, ByVal oUsuario As Object) As Integer
        Dim dtDocumentos As DataTable = CType(hChoice("DOCUMENTONUEVODATOS"), DataSet).Tables("DocumentosCrear")
        Dim iEnvioAdministracion As Byte = 0
        For Each dRow As DataRow In dtDocumentos.Rows
            If dtDocumentos.Columns.Contains("requerido_administracion") AndAlso Not IsDBNull(dRow("requerido_administracion")) AndAlso CInt(dRow("requerido_administracion")) = 1 Then iEnvioAdministracion = 1
        Next
        Dim iIdDocumento As Integer = GuardarDocumentoTrabajoNuevoAsistente(iIdExpediente, hChoice("DOCUMENTONUEVODATOS"), hChoice("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO"), _
                                                     hChoice("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL"), iEnvioAdministracion, iIdioma, _
                                                     hChoice("DOCUMENTONUEVOCOPIARCOLEGIADOS") = 1, New Object() {oUsuario})
        Dim dSetArchivos As New DataSet
        Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectRutaArchivos(iIdExpediente, iIdDocumento, False), dSetArchivos, "Rutas")
        bNecesitaLibreriaCBC = dSetArchivos.Tables("Rutas").Rows.Count > 0
        Return iIdDocumento
    End Function

End Class

Imports System.Xml
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

''' <summary>
''' The address of a property from the land registry, as the address screen (FormDirecciones)
''' fills itself from a cadastral reference. No file of the project declares it; written from that
''' caller, on the registry's service behind WS_Catastro (its address is in the configuration).
''' </summary>
Partial Public Class EntidadGenerica

    ''' <summary>Id_Ambito_Area of the provinces and the towns in TIPOS_Areas_Geograficas.</summary>
    Private Const AMBITO_PROVINCIA As Integer = SolteVan.ComponentesDeServidor.Constantes.AmbitosAreasGeograficas.Provincia
    Private Const AMBITO_MUNICIPIO As Integer = SolteVan.ComponentesDeServidor.Constantes.AmbitosAreasGeograficas.Municipio

    ''' <summary>
    ''' Address of a map placed on a cadastral reference (the explorer and the expediente screen open it
    ''' in the browser). The address pattern of each map type is the setting
    ''' "UrlMapaReferenciaCatastral" followed by the type name (GoogleMaps, GoolZoom), with {0} for the
    ''' reference; without that setting the result is "", and the callers then search by address.
    ''' </summary>
    Public Function GetUrlMapaReferenciaCatastral(ByVal sReferenciaCatastral As String, ByVal iTipoMapa As SolteVan.ComponentesDeServidor.Constantes.TiposMapasReferenciaCatastral) As String
        Dim sPatron As String = System.Configuration.ConfigurationManager.AppSettings("UrlMapaReferenciaCatastral" & iTipoMapa.ToString())
        If String.IsNullOrEmpty(sPatron) Then Return ""
        Return String.Format(sPatron, Uri.EscapeDataString(sReferenciaCatastral.Trim()))
    End Function

    ''' <summary>
    ''' One row (table "DatosCatastro") with the area ids (Id_Pais, Id_Region, Id_Provincia,
    ''' Id_Municipio), Calle, Numero, Planta and Codigo_Postal of the property. When the registry
    ''' answers with an error, sError gets its text and Nothing is returned; Nothing too when the
    ''' reference names no single property.
    ''' </summary>
    Public Function GetDatosCatastro(ByVal sReferenciaCatastral As String, ByVal iIdIdioma As Integer, ByRef sError As String) As DataSet
        Dim oCliente As WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoapClient = Nothing
        Try
            oCliente = New WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoapClient()
            Dim oRespuesta As XmlNode = oCliente.Consulta_DNPRC("", "", sReferenciaCatastral)

            Dim oError As XmlNode = oRespuesta.SelectSingleNode("//*[local-name()='err']/*[local-name()='des']")
            If oError IsNot Nothing Then
                sError = oError.InnerText
                Return Nothing
            End If
            Dim oDatos As XmlNode = oRespuesta.SelectSingleNode("//*[local-name()='bico']/*[local-name()='bi']/*[local-name()='dt']")
            If oDatos Is Nothing Then
                Return Nothing
            End If

            Dim dTable As New DataTable("DatosCatastro")
            dTable.Columns.Add("Id_Pais", GetType(Integer))
            dTable.Columns.Add("Id_Region", GetType(Integer))
            dTable.Columns.Add("Id_Provincia", GetType(Integer))
            dTable.Columns.Add("Id_Municipio", GetType(Integer))
            dTable.Columns.Add("Calle", GetType(String))
            dTable.Columns.Add("Numero", GetType(String))
            dTable.Columns.Add("Planta", GetType(String))
            dTable.Columns.Add("Codigo_Postal", GetType(String))

            Dim iProvincia As Integer = DameArea(AMBITO_PROVINCIA, Texto(oDatos, "np"), iIdIdioma, -1)
            Dim iMunicipio As Integer = DameArea(AMBITO_MUNICIPIO, Texto(oDatos, "nm"), iIdIdioma, iProvincia)
            Dim iRegion As Integer = DamePadre(iProvincia)
            Dim sCalle As String = (Texto(oDatos, "tv") & " " & Texto(oDatos, "nv")).Trim()
            dTable.Rows.Add(DamePadre(iRegion), iRegion, iProvincia, iMunicipio, sCalle, Texto(oDatos, "pnp"), Texto(oDatos, "pt"), Texto(oDatos, "dp"))

            Dim dSet As New DataSet
            dSet.Tables.Add(dTable)
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If oCliente IsNot Nothing Then
                oCliente.Abort()
            End If
        End Try
    End Function

    ''' <summary>The text of the first element of that name under oNodo, or "" when there is none.</summary>
    Private Shared Function Texto(ByVal oNodo As XmlNode, ByVal sElemento As String) As String
        Dim oHijo As XmlNode = oNodo.SelectSingleNode(".//*[local-name()='" & sElemento & "']")
        If oHijo Is Nothing Then
            Return ""
        End If
        Return oHijo.InnerText.Trim()
    End Function

    ''' <summary>
    ''' The id of the area of that level whose name (in the language) is sNombre, ignoring case;
    ''' under iIdPadre when it is not -1. 0 when there is none.
    ''' </summary>
    Private Shared Function DameArea(ByVal iAmbito As Integer, ByVal sNombre As String, ByVal iIdIdioma As Integer, ByVal iIdPadre As Integer) As Integer
        Dim sQuery As String = "SELECT TIPOS_Areas_Geograficas.Id_Area FROM TIPOS_Areas_Geograficas " &
            "INNER JOIN TIPOS_Areas_Geograficas_Idiomas ON TIPOS_Areas_Geograficas.Id_Area = TIPOS_Areas_Geograficas_Idiomas.Id_Area " &
            "WHERE TIPOS_Areas_Geograficas.Id_Ambito_Area = @Ambito AND TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = @Idioma " &
            "AND UPPER(TIPOS_Areas_Geograficas_Idiomas.Nombre) = UPPER(@Nombre)"
        If iIdPadre <> -1 Then
            sQuery &= " AND TIPOS_Areas_Geograficas.ID_Padre_area = @Padre"
        End If
        Dim dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand(sQuery)
        Parametro(dbCmd, "@Ambito", iAmbito)
        Parametro(dbCmd, "@Idioma", iIdIdioma)
        Parametro(dbCmd, "@Nombre", sNombre)
        If iIdPadre <> -1 Then
            Parametro(dbCmd, "@Padre", iIdPadre)
        End If
        Dim oId As Object = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        If oId Is Nothing OrElse IsDBNull(oId) Then
            Return 0
        End If
        Return CInt(oId)
    End Function

    ''' <summary>The area that holds iIdArea (its ID_Padre_area), or 0.</summary>
    Private Shared Function DamePadre(ByVal iIdArea As Integer) As Integer
        Dim dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT ID_Padre_area FROM TIPOS_Areas_Geograficas WHERE Id_Area = @Area")
        Parametro(dbCmd, "@Area", iIdArea)
        Dim oId As Object = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        If oId Is Nothing OrElse IsDBNull(oId) Then
            Return 0
        End If
        Return CInt(oId)
    End Function

    Private Shared Sub Parametro(ByVal dbCmd As IDbCommand, ByVal sNombre As String, ByVal oValor As Object)
        Dim dbParam As IDbDataParameter = dbCmd.CreateParameter()
        dbParam.ParameterName = sNombre
        dbParam.Value = oValor
        dbCmd.Parameters.Add(dbParam)
    End Sub

End Class

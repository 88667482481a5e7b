' Creates the DBCentral database with StandInDatabase and writes a text-output XSL file to a fixed
' folder. The database holds a document bound to workflow object 77 and two template types in
' group 16. GestorInformesRtf renders type 30 with the file registered for language 2; language 1
' points at a different file. Type 31's path is NULL, so InformeRtf must return the data XML
' unrendered.
Imports Generic.Databases
Imports SolteVan.ComponentesDeservidor.InformesRtf

''' <summary>
''' 007 SolteVan.ComponentesDeservidor.InformesRtf on the database stand-in: GestorInformesRtf finds the
''' document's workflow object and renders its report with the XSL template its type has for Galician and
''' the reports' group; a type without a template path gives the report's data XML unrendered.
''' </summary>
Public Class Part007Tests

    Private Const CARPETA As String = "/tmp/TorneRa.Tests/Part007Plantillas"

    Private Shared Function NuevaBase() As DBProvider
        Directory.CreateDirectory(CARPETA)
        ' The template outputs only the root element's name inside an RTF frame, so the expected
        ' text shows the data set's root, NewDataSet, and no data values.
        File.WriteAllText(Path.Combine(CARPETA, "informe.xsl"),
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""><xsl:output method=""text""/>" &
            "<xsl:template match=""/"">{\rtf1\ansi Informe <xsl:value-of select=""name(/*)""/>\par}</xsl:template></xsl:stylesheet>")
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow) VALUES (40, 1, 77);" & vbLf &
            "INSERT INTO TIPOS_Plantillas_XSL_Grupos (Id_Tipo_Grupo_Plantilla_XSL) VALUES (16);" & vbLf &
            "INSERT INTO TIPOS_Plantillas_XSL (Id_Tipo_Plantilla_XSL, Id_Tipo_Grupo_Plantilla_XSL) VALUES (30, 16);" & vbLf &
            "INSERT INTO TIPOS_Plantillas_XSL_Idiomas (Id_Tipo_Plantilla_XSL, Id_Idioma, Ruta) VALUES (30, 2, 'informe.xsl');" & vbLf &
            "INSERT INTO TIPOS_Plantillas_XSL_Idiomas (Id_Tipo_Plantilla_XSL, Id_Idioma, Ruta) VALUES (30, 1, 'otro.xsl');" & vbLf &
            "INSERT INTO TIPOS_Plantillas_XSL (Id_Tipo_Plantilla_XSL, Id_Tipo_Grupo_Plantilla_XSL) VALUES (31, 16);" & vbLf &
            "INSERT INTO TIPOS_Plantillas_XSL_Idiomas (Id_Tipo_Plantilla_XSL, Id_Idioma, Ruta) VALUES (31, 2, NULL);" & vbLf)
        Return oDatabase
    End Function

    <Test>
    Public Sub InformeDelDocumentoSeComponeConSuPlantilla()
        NuevaBase()

        Dim sRtf As String = New GestorInformesRtf().GeneraInformeRtf(40, 1, 30)

        Check.AreEqual("{\rtf1\ansi Informe NewDataSet\par}", sRtf, "RTF of the Galician template")
    End Sub

    <Test>
    Public Sub SinRutaDePlantillaQuedanLosDatos()
        NuevaBase()

        ' The expected text is the XML of an empty DataSet, and TextoRtf must match it exactly
        ' when the path is NULL.
        Check.AreEqual(New DataSet().GetXml(), New InformeRtf(31, 77).TextoRtf, "data XML")
    End Sub

End Class

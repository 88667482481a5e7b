Imports System.Drawing.Printing
Imports Gui.Forms
Imports SolteVan.EvlaRex.InformesEImpresion

''' <summary>
''' 031 SolteVan.EvlaRex.InformesEImpresion: labels laid out on sheets (Imprimible, with the lines
''' of a ContenidoImprimible) and the list of the reports downloaded to the user's folder
''' (FormInformesDescargados).
''' </summary>
Public Class Part031Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>
    ''' Prints the labels on A4 bitmaps, one page after another as a preview does (Mono's
    ''' PrintDocument.Print wants an installed printer first); Imprimir gives the number of pages.
    ''' </summary>
    Private Class ImprimibleEnMemoria
        Inherits Imprimible

        Public Sub New(ByVal iPegatinas As Integer, ByVal iPosicionInicial As Integer, ByVal oContenido As ContenidoImprimible)
            ' 2 columns by 3 rows: 6 labels a sheet.
            MyBase.New(2, 2, 90, 40, iPegatinas, iPosicionInicial, 2, 3, False, 5, 5, 10, "Arial", oContenido)
        End Sub

        Public Function Imprimir() As Integer
            Dim iPaginas As Integer = 0
            Dim e As PrintPageEventArgs
            OnBeginPrint(New PrintEventArgs())
            Do
                Using oPagina As New System.Drawing.Bitmap(827, 1169), g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(oPagina)
                    e = New PrintPageEventArgs(g, New System.Drawing.Rectangle(40, 40, 747, 1089), New System.Drawing.Rectangle(0, 0, 827, 1169), New PageSettings())
                    OnPrintPage(e)
                    iPaginas += 1
                End Using
            Loop While e.HasMorePages
            OnEndPrint(New PrintEventArgs())
            Return iPaginas
        End Function
    End Class

    Private Shared Function Paginas(ByVal iPegatinas As Integer, ByVal iPosicionInicial As Integer) As Integer
        Dim oContenido As New ContenidoImprimible
        oContenido.dInterlineado = 2.6
        oContenido.AñadirLinea("0", 0, "Expediente: ", "2024/0007", 0)
        oContenido.AñadirLineaSinTitulo("0", 1, "Rua do Vilar 12", 0)
        Return New ImprimibleEnMemoria(iPegatinas, iPosicionInicial, oContenido).Imprimir()
    End Function

    ''' <summary>
    ''' Ten labels starting at slot 4 of a six-slot sheet fill slots 4-5, a whole sheet and two
    ''' slots of a third; six from slot 0 fill exactly one sheet, with no blank page after it.
    ''' </summary>
    <Test>
    Public Sub LabelsFillTheSheetsFromTheStartingSlot()
        Check.AreEqual(3, Paginas(10, 4), "10 labels from slot 4")
        Check.AreEqual(1, Paginas(6, 0), "6 labels from slot 0")
    End Sub

    ''' <summary>The downloaded reports screen lists the files of the report folder, the newest first.</summary>
    <Test>
    Public Sub DownloadedReportsAreListedNewestFirst()
        Dim sCarpeta As String = Configuration.ConfigurationManager.AppSettings("CarpetaInformes")
        If Directory.Exists(sCarpeta) Then Directory.Delete(sCarpeta, True)
        Directory.CreateDirectory(sCarpeta)
        File.WriteAllText(Path.Combine(sCarpeta, "Antiguo.pdf"), "%PDF")
        File.SetLastWriteTime(Path.Combine(sCarpeta, "Antiguo.pdf"), New Date(2024, 1, 10, 9, 0, 0))
        File.WriteAllText(Path.Combine(sCarpeta, "Nuevo.pdf"), "%PDF")
        File.SetLastWriteTime(Path.Combine(sCarpeta, "Nuevo.pdf"), New Date(2024, 3, 5, 12, 30, 0))

        Using frm As New FormInformesDescargados
            frm.Show()
            GuiColores.Esperar()
            Dim oGrid As WinDataGrid = DirectCast(frm.Controls.Find("WinDataGridInformes", True)(0), WinDataGrid)
            Dim dTable As DataTable = DirectCast(oGrid.DataSource, DataSet).Tables(oGrid.DataMember)
            Check.AreEqual(2, dTable.Rows.Count, "reports listed")
            Check.AreEqual("Nuevo.pdf", dTable.Rows(0)("Nombre"), "newest first")
            Check.AreEqual("Antiguo.pdf", dTable.Rows(1)("Nombre"), "then the older")
        End Using
    End Sub

    ''' <summary>
    ''' Envelopes for three entities (UtilidadesImpresion, on the server's database stand-in): each
    ''' address gets one of its own, also the two without a postal code and the one without a street.
    ''' </summary>
    <Test>
    Public Sub EachAddressGetsAnEnvelopeOfItsOwn()
        Dim oDatabase As Generic.Databases.DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO DATOS_Domicilios (id_domicilio, calle, numero, id_municipio) VALUES (1, 'Rua do Principe', '3', 36057);" & vbLf &
            "INSERT INTO DATOS_Domicilios (id_domicilio, calle, numero, id_municipio) VALUES (2, 'Rua Uruguai', '8', 36057);" & vbLf &
            "INSERT INTO DATOS_Domicilios (id_domicilio, numero, id_municipio, codigo_postal) VALUES (3, '1', 36057, '36201');" & vbLf)
        For i As Integer = 1 To 3
            StandInDatabase.Run(oDatabase,
                "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad) VALUES (" & i & ", 1);" & vbLf &
                "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, Sexo) VALUES (" & i & ", 'Persona " & i & "', 'Lois', 'Mato', 'M');" & vbLf &
                "INSERT INTO DATOS_Objetos_Domicilios (id_objeto_con_domicilio, id_domicilio, Id_Tipo_Domicilio) VALUES (" & i & ", " & i & ", 2);" & vbLf)
        Next
        Dim oContenido As ContenidoImprimible = New UtilidadesImpresion().LeerContenidoImprimibleSobre(Nothing, New ContenidoImprimible, "1,2,3", SolteVan.ComponentesDeServidor.Constantes.TiposDomicilios.Estudio)
        Check.AreEqual(3, oContenido.NumeroTablas, "an envelope an address")
        For Each dTable As DataTable In oContenido.dSetContenido.Tables
            Check.AreEqual(3, dTable.Rows.Count, "name, street and town of one address")
        Next
    End Sub

End Class

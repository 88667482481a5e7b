Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Constantes

''' <summary>
''' 025 SolteVan.EvlaRex: the user's colours read at start (ColoresDeUsuario, from the client's
''' cache that FormColoresUsuario writes) and a predefined filter built, saved and applied in
''' FormFiltrosPredefinidos, on the database stand-in.
''' </summary>
Public Class Part025Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>A colour the user stored is the one the controls get; one never stored keeps its default.</summary>
    <Test>
    Public Sub LeeColoresDeUsuarioReadsTheStoredColours()
        StandInDatabase.Create("DBCache")
        Try
            Call New SolteVan.EvlaRex.CacheBDCliente().ActualizaValorDeAtributo("COLORFORM", "10,20,30")

            SolteVan.EvlaRex.ColoresDeUsuario.LeeColoresDeUsuario()

            Check.AreEqual("10,20,30", Gui.Forms.ColoresDeUsuario.ColorForm, "stored colour")
            Check.AreEqual(Gui.Forms.ColoresDeUsuario.COLOR_LABEL_DEFAULT, Gui.Forms.ColoresDeUsuario.ColorLabel, "colour never stored")
        Finally
            GuiColores.Cargar()
        End Try
    End Sub

    ''' <summary>A cache without the preferences table gets it, with its first values, on the first read.</summary>
    <Test>
    Public Sub CacheWithoutPreferenciasCreatesItOnFirstRead()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCache")
        StandInDatabase.Run(oDatabase, "DROP TABLE Preferencias;" & vbLf)
        Dim oCache As New SolteVan.EvlaRex.CacheBDCliente

        Check.IsTrue(String.IsNullOrEmpty(oCache.DameValorDeAtributo("COLORFORM")), "nothing stored yet")
        Check.AreEqual("0", oCache.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento"), "first values")
    End Sub

    ''' <summary>
    ''' A sync whose new table is created and committed, and whose later table then fails, reports the logged failure
    ''' (LogSavedException); the new table stays.
    ''' </summary>
    <Test>
    Public Sub CacheSyncFailingAfterANewTableReportsTheLoggedFailure()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCache")
        StandInDatabase.Run(oDatabase, "INSERT INTO Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla, Ultima_Modificacion) VALUES ('TablaPerdida', '2000-01-01');" & vbLf)
        Dim dsServidor As New DataSet
        Dim dtNueva As DataTable = dsServidor.Tables.Add("TablaNueva")
        dtNueva.Columns.Add("Id", GetType(Integer))
        dtNueva.PrimaryKey = New DataColumn() {dtNueva.Columns("Id")}
        dtNueva.Rows.Add(1)
        ' Known to the cache's dates, missing from the cache: its update fails.
        Dim dtPerdida As DataTable = dsServidor.Tables.Add("TablaPerdida")
        dtPerdida.Columns.Add("Id", GetType(Integer))
        dtPerdida.Rows.Add(1)

        Check.Throws(Of Generic.Log.LogSavedException)(Sub() Call New CacheConRespuesta(dsServidor).CompruebaTablas())
        Check.AreEqual(1, CInt(oDatabase.GetScalarFromQuery(oDatabase.NewCommand("SELECT COUNT(*) FROM TablaNueva"))), "new table kept")
    End Sub

    ''' <summary>The cache of a client whose server answers with the tables given.</summary>
    Private Class CacheConRespuesta
        Inherits SolteVan.EvlaRex.CacheBDCliente
        Private ReadOnly m_dsServidor As DataSet
        Public Sub New(ByVal dsServidor As DataSet)
            m_dsServidor = dsServidor
        End Sub
        Protected Overrides Function LlamadaServidor(ByVal dSet As DataSet) As DataSet
            Return m_dsServidor
        End Function
    End Class

    ''' <summary>
    ''' A filter on the members' number is built from the field list, saved under a name, and, once
    ''' picked from the list of saved filters, searched with: the search gets the saved query.
    ''' </summary>
    <Test>
    Public Sub PredefinedFilterIsSavedAndApplied()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO TIPOS_Criterios_Entidades_Buscables (Id_Criterio_Busqueda, Nombre_Campo_Real, EsNumerico) VALUES (1, 'Numero_Colegiado;Numero_Anterior', 1);" & vbLf &
            "INSERT INTO TIPOS_Entidades_Criterios (Id_Entidad, Id_Criterio_Busqueda) VALUES (0, 1);" & vbLf)
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "ana"
        Dim sBuscada As String = Nothing

        Using frm As New SolteVan.EvlaRex.FormFiltrosPredefinidos(TiposEntidadesBuscables.Arquitectos, "ana")
            AddHandler frm.Busqueda, Sub(sReal As String, sVista As String) sBuscada = sReal
            frm.Show()
            Pulsar(frm, "buttonNuevoFiltro")
            Control(Of ListBox)(frm, "listBoxCampos").SelectedIndex = 0
            Control(Of TextBox)(frm, "textBoxValor").Text = "7"
            Pulsar(frm, "buttonAniadir")
            Control(Of TextBox)(frm, "textBoxNombreNuevoFiltro").Text = "Colegiado 7"
            Pulsar(frm, "buttonGuardarFiltro")

            Dim dTable As New DataSet
            oDatabase.GetDataSetFromQuery(oDatabase.NewCommand("SELECT Descripcion_Filtro, Consulta, Id_Usuario FROM Filtros_Predefinidos WHERE Id_Entidad_A_Buscar = 0"), dTable, "Filtros")
            Check.AreEqual(1, dTable.Tables("Filtros").Rows.Count, "filters saved")
            Dim sGuardada As String = CStr(dTable.Tables("Filtros").Rows(0)("Consulta"))
            Check.AreEqual("Colegiado 7", dTable.Tables("Filtros").Rows(0)("Descripcion_Filtro"))
            Check.AreEqual("ana", dTable.Tables("Filtros").Rows(0)("Id_Usuario"))
            Check.IsTrue(sGuardada.Contains("(Numero_Colegiado = 7)") AndAlso sGuardada.Contains(" OR  (Numero_Anterior = 7)"), "one clause per column: " & sGuardada)

            Dim oLista As ListView = Control(Of ListView)(frm, "oWinDataGridFiltros")
            Check.AreEqual(1, oLista.Items.Count, "saved filters listed")
            oLista.Items(0).Selected = True
            Pulsar(frm, "buttonAceptar")
            Check.AreEqual(sGuardada, sBuscada, "query searched")
        End Using
    End Sub

    ''' <summary>
    ''' A new predefined text saved, then saved again from its editor, is updated; so is one moved to another type
    ''' and saved again. No message comes and the text is stored once, under its last type.
    ''' </summary>
    <Test>
    Public Sub TextoPredefinidoNuevoGuardadoDosVecesSeActualiza()
        ' Both databases in one folder: the cache's, and the server's beside it.
        Dim oCache As DBProvider = StandInDatabase.Create("DBCache")
        Dim oCentral As DBProvider = Database.Item("DBCentral")
        StandInDatabase.Run(oCentral, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "Servidor.sql")))
        StandInDatabase.Run(oCache, "CREATE TABLE TIPOS_Textos_Predefinidos (Id_Tipo_Texto INTEGER, Fecha_Inicial DATETIME, Fecha_Final DATETIME);" & vbLf &
            "CREATE TABLE TIPOS_Textos_Predefinidos_Idiomas (Id_Tipo_Texto INTEGER, Id_Idioma INTEGER, Nombre VARCHAR(100));" & vbLf &
            "INSERT INTO TIPOS_Textos_Predefinidos VALUES (1, '2000-01-01 00:00:00', NULL);" & vbLf &
            "INSERT INTO TIPOS_Textos_Predefinidos VALUES (2, '2000-01-01 00:00:00', NULL);" & vbLf &
            "INSERT INTO TIPOS_Textos_Predefinidos_Idiomas VALUES (1, " & CInt(Generic.Resources.ResourcesPool.ActualLanguage) & ", 'Avisos');" & vbLf &
            "INSERT INTO TIPOS_Textos_Predefinidos_Idiomas VALUES (2, " & CInt(Generic.Resources.ResourcesPool.ActualLanguage) & ", 'Cartas');" & vbLf)
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "ana"
        Dim oGuardar As Reflection.MethodInfo = GetType(SolteVan.EvlaRex.FormEditorTextosPredefinidos).GetMethod("GuardarTexto", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim iMensajes As Integer
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is Gui.Forms.WinMsgForm Then iMensajes += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            Using frm As New SolteVan.EvlaRex.FormEditorTextosPredefinidos
                frm.Show()
                Control(Of TextBox)(frm, "WinTextBoxNombre").Text = "Aviso de visado"
                Control(Of Gui.Forms.WinComboBox)(frm, "WinComboBoxTipos").SelectedValue = 1
                frm.SetHTML("<html><body>Listo.</body></html>")
                oGuardar.Invoke(frm, New Object() {frm, EventArgs.Empty})
                frm.SetHTML("<html><body>Su visado ya puede recogerse.</body></html>")
                oGuardar.Invoke(frm, New Object() {frm, EventArgs.Empty})
                Control(Of Gui.Forms.WinComboBox)(frm, "WinComboBoxTipos").SelectedValue = 2
                oGuardar.Invoke(frm, New Object() {frm, EventArgs.Empty})
                oGuardar.Invoke(frm, New Object() {frm, EventArgs.Empty})
            End Using
        End Using
        Check.AreEqual(0, iMensajes, "messages")
        Check.AreEqual(1, CInt(oCentral.GetScalarFromQuery(oCentral.NewCommand("SELECT COUNT(*) FROM Textos_Predefinidos"))), "texts")
        Check.AreEqual(1, CInt(oCentral.GetScalarFromQuery(oCentral.NewCommand("SELECT COUNT(*) FROM Textos_Tipos_Textos"))), "type links")
        Check.AreEqual("Su visado ya puede recogerse.", CStr(oCentral.GetScalarFromQuery(oCentral.NewCommand("SELECT Texto FROM Textos_Predefinidos"))), "the one text, updated")
        Check.AreEqual(2, CInt(oCentral.GetScalarFromQuery(oCentral.NewCommand("SELECT Id_Tipo_Texto FROM Textos_Tipos_Textos"))), "the one type link, the last type")
    End Sub

    ''' <summary>A new NIF of blanks is a missing NIF: the box says so and the entity keeps its NIF.</summary>
    <Test>
    Public Sub CambioNifEnBlancoNoSeGuarda()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase, "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (7, 1, '00000000T');" & vbLf)
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is Gui.Forms.WinMsgForm Then frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            Using frm As New SolteVan.EvlaRex.FormCambioNif(7, "00000000T")
                frm.Show()
                Control(Of TextBox)(frm, "WinTextBoxNuevoNif").Text = "   "
                Pulsar(frm, "WinButtonAceptar")
            End Using
        End Using
        Check.AreEqual("00000000T", oDatabase.GetScalarFromQuery(oDatabase.NewCommand("SELECT NIF FROM DATOS_ENTIDADES_Entidades WHERE Id_Entidad = 7")), "NIF kept")
    End Sub

    ''' <summary>
    ''' A user of the digital delegation searches a case file's archive code with an additional filter set: a case
    ''' file with that code is found only within the additional filter.
    ''' </summary>
    <Test>
    Public Sub CodigoArchivoDelegacionDigitalKeepsTheAdditionalFilter()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        Dim iDelegacion As Integer = SolteVan.EvlaRex.EstadoDeUsuario.CodigoDelegacion
        Dim sDelegacion As String = SolteVan.EvlaRex.EstadoDeUsuario.DelegacionCodigo
        SolteVan.EvlaRex.EstadoDeUsuario.CodigoDelegacion = CInt(System.Configuration.ConfigurationManager.AppSettings("CodDelegacionDigital"))
        SolteVan.EvlaRex.EstadoDeUsuario.DelegacionCodigo = "DD"
        Dim sCodigo As String = "DD" & Now.Year.ToString("0000").Substring(2) & "00037"
        StandInDatabase.Run(oDatabase, "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo_Archivo, Id_Tipo_Encargante) VALUES (1, '" & sCodigo & "', 2);" & vbLf &
                                       "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo_Archivo, Id_Tipo_Encargante) VALUES (2, '" & sCodigo & "', 1);" & vbLf)
        Try
            Using oPanel As New SolteVan.EvlaRex.PanelBusquedaSencilla
                oPanel.FiltroAdicional = "Id_Tipo_Encargante = 1"
                Dim sFiltro As String = CStr(GetType(SolteVan.EvlaRex.PanelBusquedaSencilla).GetMethod("ConstruyeWhereCodigoArchivoExpediente", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oPanel, New Object() {"Expediente_Codigo_Archivo", "37"}))
                Check.AreEqual(1, CInt(oDatabase.GetScalarFromQuery(oDatabase.NewCommand("SELECT COUNT(*) FROM Expedientes WHERE " & sFiltro))), "found by: " & sFiltro)
            End Using
        Finally
            SolteVan.EvlaRex.EstadoDeUsuario.CodigoDelegacion = iDelegacion
            SolteVan.EvlaRex.EstadoDeUsuario.DelegacionCodigo = sDelegacion
        End Try
    End Sub

    ''' <summary>
    ''' Case files whose criteria have no numeric default: a first character that picks no criterion, typed in
    ''' the search box, is taken like any other.
    ''' </summary>
    <Test>
    Public Sub ExpedienteSinCriterioNumericoPorDefectoAdmitePrimerCaracter()
        StandInDatabase.Run(StandInDatabase.Create("DBCentral"),
            "INSERT INTO TIPOS_Criterios_Entidades_Buscables (Id_Criterio_Busqueda, Nombre_Campo_Real, EsNumerico) VALUES (1, 'Expediente_Codigo', 0);" & vbLf &
            "INSERT INTO TIPOS_Entidades_Criterios (Id_Entidad, Id_Criterio_Busqueda, Valido_En_Busqueda_Sencilla) VALUES (1, 1, 1);" & vbLf)
        Using oPanel As New SolteVan.EvlaRex.PanelBusquedaSencilla
            oPanel.EntidadABuscar = TiposEntidadesBuscables.Expedientes
            Dim oTexto As Control = oPanel.Controls.Find("textBoxBusqueda", True)(0)
            oTexto.Text = "-"
            Check.AreEqual("-", oTexto.Text, "typed")
        End Using
    End Sub

    ''' <summary>A token put in while the token check runs is reported: the inserted event comes and the state says so.</summary>
    <Test>
    Public Sub GestorTokenReportsTheInsertedToken()
        Dim oGestor As New SolteVan.EvlaRex.GestorToken
        Dim bIntroducido As Boolean
        AddHandler oGestor.TokenIntroducido, Sub() bIntroducido = True
        oGestor.IniciarComprobacion()
        Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "TorneRa.Tests"))
        Dim oCert As Security.Cryptography.X509Certificates.X509Certificate2 = Part021MenusTests.EnAlmacen(bEnToken:=True)
        Try
            Dim dtLimite As Date = Date.Now.AddSeconds(5)
            Do Until bIntroducido OrElse Date.Now > dtLimite
                Threading.Thread.Sleep(100)
            Loop
            Check.IsTrue(bIntroducido, "inserted event")
            Check.AreEqual(SolteVan.EvlaRex.GestorToken.EstadoToken.Introducido, oGestor.EstadoDelToken, "state")
        Finally
            oGestor.TerminarComprobacion()
            Part021MenusTests.FueraDelAlmacen(oCert)
        End Try
    End Sub

    Private Shared Function Control(Of T As Control)(ByVal frm As Form, ByVal sNombre As String) As T
        Return DirectCast(frm.Controls.Find(sNombre, True)(0), T)
    End Function

    Private Shared Sub Pulsar(ByVal frm As Form, ByVal sBoton As String)
        Dim oBoton As Button = Control(Of Button)(frm, sBoton)
        Check.IsTrue(oBoton.Enabled, sBoton & " enabled")
        oBoton.PerformClick()
        Application.DoEvents()
    End Sub

End Class

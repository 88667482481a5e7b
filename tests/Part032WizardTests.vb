Imports System.Reflection
Imports Generic.UtilityForms
Imports Gui.Forms
Imports SolteVan.EvlaRex.RegistroDocumental

''' <summary>
''' 032's steps of the earlier wizards (the new-document steps WizardDocumentoNuevo1-4, the templates'
''' and the document-architect's), each opened as the wizard host opens a step (FormWizard: its initial
''' values, ChangeVisibility and SetUserChoice), showing the data handed to it, and handing on its choices
''' (GetUserChoice) as the host does on leaving it.
''' </summary>
Public Class Part032WizardTests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    Private Shared Function Control(Of T As Control)(ByVal oPaso As Control, ByVal sNombre As String) As T
        Return DirectCast(oPaso.Controls.Find(sNombre, True)(0), T)
    End Function

    ''' <summary>The wizard with the step and the initial values, shown.</summary>
    Private Shared Function Asistente(ByVal oPaso As IWizardable, ByVal ParamArray aoValores() As Object) As FormWizard
        Dim frm As New FormWizard
        For i As Integer = 0 To aoValores.Length - 1 Step 2
            frm.AddInitialValue(aoValores(i), aoValores(i + 1))
        Next
        frm.AddWizardable(1, oPaso)
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>The wizard's choices once the step has handed on its own, as on leaving it.</summary>
    Private Shared Function Elecciones(ByVal frm As FormWizard, ByVal oPaso As IWizardable) As Hashtable
        Dim hChoices As Hashtable = CType(GetType(FormWizard).GetField("hChoices", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), Hashtable)
        oPaso.GetUserChoice(hChoices)
        Return hChoices
    End Function

    Private Shared Function Tabla(ByVal dSet As DataSet, ByVal sNombre As String, ByVal ParamArray asColumnas() As String) As DataTable
        Dim dTable As DataTable = dSet.Tables.Add(sNombre)
        For Each sColumna As String In asColumnas
            dTable.Columns.Add(sColumna)
        Next
        Return dTable
    End Function

    ''' <summary>The expediente's data as the program hands them to the new-document wizard (no document yet).</summary>
    Private Shared Function DatosExpediente() As DataSet
        Dim dSet As New DataSet
        Tabla(dSet, "Expediente", "Id_Expediente", "Expediente_Codigo", "Titulo").Rows.Add("40", "E40", "Vivienda unifamiliar")
        Tabla(dSet, "Direcciones", "Emplazamiento").Rows.Add("Rúa Nova 1, Lugo")
        Return dSet
    End Function

    ''' <summary>Step 1 shows the expediente and its place, and hands on the group chosen as the first document's.</summary>
    <Test>
    Public Sub DocumentoNuevo1ShowsTheExpedienteAndHandsOnTheGroup()
        Dim oPaso As New WizardDocumentoNuevo1
        Using frm As FormWizard = Asistente(oPaso, "DOCUMENTONUEVOEXPEDIENTE", 40, "DOCUMENTONUEVODATOS", DatosExpediente(), "DOCUMENTONUEVOTIPOS", New DataSet)
            Check.AreEqual("E40 - Vivienda unifamiliar", Control(Of Control)(oPaso, "labelObraValor").Text, "the expediente")
            Check.AreEqual("Rúa Nova 1, Lugo", Control(Of Control)(oPaso, "labelSituacionValor").Text, "its place")
            Control(Of RadioButton)(oPaso, "rbtDemolicion").Checked = True
            Dim hChoices As Hashtable = Elecciones(frm, oPaso)
            Check.AreEqual(2, CInt(hChoices("DOCUMENTONUEVOTIPOGRUPOTEMATICO")), "demolition")
            Check.AreEqual(1, CInt(hChoices("DOCUMENTONUEVOPRIMERDOCUMENTO")), "the first document")
        End Using
    End Sub

    ''' <summary>
    ''' Step 2 (and its .wuc part), coming from step 1 with a building group and no document to modify,
    ''' asks first for the phase, hiding the new and modified documentation, and hands on that it was
    ''' left with no phase and no reset restriction.
    ''' </summary>
    <Test>
    Public Sub DocumentoNuevo2AsksForThePhaseFirst()
        Dim oPaso As New WizardDocumentoNuevo2
        Using frm As FormWizard = Asistente(oPaso, "DOCUMENTONUEVOPANELPREVIO", 1, "DOCUMENTONUEVODATOS", DatosExpediente(), "DOCUMENTONUEVOTIPOS", New DataSet, "DOCUMENTONUEVOEXPEDIENTE", 40,
                                            "DOCUMENTONUEVOTIPOGRUPOTEMATICO", 1, "DOCUMENTONUEVOPRIMERDOCUMENTO", 1, "DOCUMENTONUEVONUEVADOC", 1, "DOCUMENTONUEVOTIENETRAZABILIDAD", 0, "DOCUMENTONUEVOIDTITULOACAMBIAR", 0)
            Check.IsTrue(Control(Of Control)(oPaso, "grpDocumentacion").Visible, "the phases offered")
            Check.IsTrue(Not Control(Of Control)(oPaso, "grpNuevaDocumentacion").Visible AndAlso Not Control(Of Control)(oPaso, "grpModificaciones").Visible, "no documentation before the phase")
            Check.IsTrue(Not Control(Of RadioButton)(oPaso, "rbtProyecto").Checked, "no phase chosen")
            Dim hChoices As Hashtable = Elecciones(frm, oPaso)
            Check.AreEqual(2, CInt(hChoices("DOCUMENTONUEVOPANELPREVIO")), "left from step 2")
            Check.AreEqual(0, CInt(hChoices("DOCUMENTONUEVOTIPOFASE")), "no phase")
            Check.AreEqual(CInt(SolteVan.ComponentesDeServidor.Constantes.tiposRestriccionesReset.NOAPLICARESTRICCION), CInt(hChoices("DOCUMENTONUEVOTIPORESET")), "no reset restriction")
        End Using
    End Sub

    ''' <summary>
    ''' Step 3 draws the folders of the chosen type, each under its parent and with its own name where
    ''' the group gives one, shows the type's definition, and hands on the type, its branch and that the
    ''' first document clones nobody.
    ''' </summary>
    <Test>
    Public Sub DocumentoNuevo3DrawsTheTypesFoldersAndHandsOnTheType()
        Dim dTipos As New DataSet
        Tabla(dTipos, "Tipos_Documentos_Titulos", "Tipos_Documentos_Titulos.Id_Tipo_Documento_Titulo", "definicion", "Referencia_Legal", "Articulo", "Requiere_superficies").Rows.Add("25", "Proyecto básico", "", "", "0")
        Tabla(dTipos, "Tipos_Documentos_Grupos_Documentales", "Id_Tipo_Documento", "Id_Grupo_Documental", "Fecha_Final").Rows.Add("25", "7", DBNull.Value)
        Dim dCarpetas As DataTable = Tabla(dTipos, "TIPOS_Grupos_documentales_Documentacion", "Id_Grupo_Documental", "Id_Documentacion", "Orden", "Recurso_Imagen", "Id_Documentacion_Padre")
        dCarpetas.Rows.Add("7", "1", "1", DBNull.Value, DBNull.Value)
        dCarpetas.Rows.Add("7", "2", "2", DBNull.Value, "1")
        Tabla(dTipos, "Tipos_Grupos_Documentales_Documentacion_Idiomas", "Tipos_Grupos_Documentales_Documentacion.Id_documentacion", "Tipos_Grupos_Documentales_Documentacion.id_grupo_documental",
              "Nombre_Documentacion_SobreEscrito", "Descripcion_Contenido_Carpeta").Rows.Add("2", "7", "Planos de obra", "Los planos")
        Dim dDocumentacion As DataTable = Tabla(dTipos, "Tipos_Documentacion", "Tipos_Documentacion.Id_Documentacion", "Nombre")
        dDocumentacion.Rows.Add("1", "Memoria")
        dDocumentacion.Rows.Add("2", "Planos")
        Tabla(dTipos, "Tipos_Wizard_Documentos_Grupos_Tematicos", "Id_Tipo_Grupo_Tematico", "Id_Tipo_Documento_Titulo", "Id_Tipo_Rama").Rows.Add("1", "25", "1")

        ' TorneRa's shared images (the step's folder and document icons), registered as the program does.
        Dim oRecursos As New Generic.Resources.ResourceItem With {.ResourceName = "SolteVan.TorneRa.Recursos"}
        oRecursos.AddImagesResource("imagenestraza")
        Generic.Resources.ResourcesPool.AddResourceItem(1, oRecursos)

        Dim oPaso As New WizardDocumentoNuevo3
        Using frm As FormWizard = Asistente(oPaso, "DOCUMENTONUEVODATOS", DatosExpediente(), "DOCUMENTONUEVOTIPOS", dTipos, "DOCUMENTONUEVOTIPOGRUPOTEMATICO", 1,
                                            "DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO", 25, "DOCUMENTONUEVOPRIMERDOCUMENTO", 1, "DOCUMENTONUEVOIDTITULOACAMBIAR", 0)
            Dim oArbol As TreeView = Control(Of TreeView)(oPaso, "treeCarpetas")
            Check.AreEqual(1, oArbol.Nodes.Count, "one root folder")
            Check.AreEqual("Memoria", oArbol.Nodes(0).Text, "the documentation's name")
            Check.AreEqual("Planos de obra", oArbol.Nodes(0).Nodes(0).Text, "under its parent, with the group's name")
            Check.IsTrue(Control(Of Control)(oPaso, "txtDescripcionDocumento").Text.Contains("Proyecto básico"), "the definition")
            Dim hChoices As Hashtable = Elecciones(frm, oPaso)
            Check.AreEqual(25, CInt(hChoices("DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO")), "the type")
            Check.AreEqual(1, CInt(hChoices("DOCUMENTONUEVOTIPORAMA")), "its branch")
            Check.AreEqual(0, CInt(hChoices("DOCUMENTONUEVOCOPIARCOLEGIADOS")), "the first document clones nobody")
        End Using
    End Sub

    ''' <summary>
    ''' Step 3 of a later document, left with the last surfaces to be cloned for a type that asks for them
    ''' and entered again for a type that asks for none, clones no surfaces.
    ''' </summary>
    <Test>
    Public Sub DocumentoNuevo3ClonesNoSurfacesForATypeWithoutThem()
        Dim dTipos As New DataSet
        Dim dTitulos As DataTable = Tabla(dTipos, "Tipos_Documentos_Titulos", "Tipos_Documentos_Titulos.Id_Tipo_Documento_Titulo", "definicion", "Referencia_Legal", "Articulo", "Requiere_superficies")
        dTitulos.Rows.Add("25", "Proyecto básico", "", "", "1")
        dTitulos.Rows.Add("26", "Estudio geotécnico", "", "", "0")
        Tabla(dTipos, "Tipos_Documentos_Grupos_Documentales", "Id_Tipo_Documento", "Id_Grupo_Documental", "Fecha_Final")
        Tabla(dTipos, "TIPOS_Grupos_documentales_Documentacion", "Id_Grupo_Documental", "Id_Documentacion", "Orden", "Recurso_Imagen", "Id_Documentacion_Padre")
        Tabla(dTipos, "Tipos_Wizard_Documentos_Grupos_Tematicos", "Id_Tipo_Grupo_Tematico", "Id_Tipo_Documento_Titulo", "Id_Tipo_Rama")
        Dim oRecursos As New Generic.Resources.ResourceItem With {.ResourceName = "SolteVan.TorneRa.Recursos"}
        oRecursos.AddImagesResource("imagenestraza")
        Generic.Resources.ResourcesPool.AddResourceItem(1, oRecursos)

        Dim oPaso As New WizardDocumentoNuevo3
        Using frm As FormWizard = Asistente(oPaso, "DOCUMENTONUEVODATOS", DatosExpediente(), "DOCUMENTONUEVOTIPOS", dTipos, "DOCUMENTONUEVOTIPOGRUPOTEMATICO", 1,
                                            "DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO", 25, "DOCUMENTONUEVOPRIMERDOCUMENTO", 0, "DOCUMENTONUEVOIDTITULOACAMBIAR", 0)
            Control(Of CheckBox)(oPaso, "chkSuperficies").Checked = True
            Dim hChoices As Hashtable = Elecciones(frm, oPaso)
            Check.AreEqual(1, CInt(hChoices("DOCUMENTONUEVOCOPIARULTIMASUPERFICIES")), "the surfaces cloned")
            hChoices("DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO") = 26
            oPaso.SetUserChoice(hChoices)
            Check.AreEqual(0, CInt(Elecciones(frm, oPaso)("DOCUMENTONUEVOCOPIARULTIMASUPERFICIES")), "no surfaces for the other type")
        End Using
    End Sub

    ''' <summary>
    ''' The other author's step (Fase de seguridad y salud) lets the wizard finish only once the author's
    ''' name and type are given.
    ''' </summary>
    <Test>
    Public Sub AutorESSFinishesOnlyWithNameAndType()
        StandInDatabase.Run(StandInDatabase.Create("DBCache"), String.Join(vbLf, New String() {
            "CREATE TABLE Tipos_Estudios_Seguridad_Salud_Autores (Id_Tipo_Autor INTEGER NOT NULL PRIMARY KEY, Fecha_Inicial DATETIME, Fecha_Final DATETIME);",
            "CREATE TABLE Tipos_Estudios_Seguridad_Salud_Autores_Idiomas (Id_Tipo_Autor INTEGER NOT NULL, Id_Idioma INTEGER NOT NULL, Nombre VARCHAR(100));",
            "INSERT INTO Tipos_Estudios_Seguridad_Salud_Autores (Id_Tipo_Autor, Fecha_Inicial) VALUES (1, '2000-01-01');",
            "INSERT INTO Tipos_Estudios_Seguridad_Salud_Autores_Idiomas (Id_Tipo_Autor, Id_Idioma, Nombre) VALUES (1, 1, 'Ingeniero');"}))
        Dim oPaso As New wizardAutorESS(New DataTable)
        Using frm As FormWizard = Asistente(oPaso)
            Dim btFinish As Control = frm.Controls.Find("btFinish", True)(0)
            Check.IsTrue(Not btFinish.Enabled, "no name yet")
            Control(Of Control)(oPaso, "textNombreAutor").Text = "Xoán Vilar"
            Control(Of WinComboBox)(oPaso, "comboTipoAutor").SelectedIndex = 0
            Application.DoEvents()
            Check.IsTrue(btFinish.Enabled, "name and type given")
        End Using
    End Sub

    ''' <summary>Step 4 offers to go on with the professional work's last version, and hands that version on.</summary>
    <Test>
    Public Sub DocumentoNuevo4HandsOnTheLastVersion()
        Dim dDatos As DataSet = DatosExpediente()
        Tabla(dDatos, "Trabajo_Profesional_Expediente", "Codigo_Trabajo_Profesional").Rows.Add("TP-7")
        Tabla(dDatos, "Ramas_Tipos_Documentos", "Id_Tipo_Documento_Titulo", "Id_Tipo_Rama").Rows.Add("25", "1")
        Dim dVersiones As DataTable = Tabla(dDatos, "Versiones_Trabajo_Profesional", "Id_Version", "Id_Tipo_Rama", "Sin_Efecto", "Fecha_Consolidacion", "Id_Expediente_Genera_Version", "Id_Documento_Genera_Version")
        dVersiones.Rows.Add("12", "1", "0", "01/02/2024", "40", "1")
        dVersiones.Rows.Add("11", "1", "1", "01/01/2024", "40", "1")
        Tabla(dDatos, "Documentos_Expediente", "Id_Expediente", "Id_Documento", "Titulo").Rows.Add("40", "1", "Proyecto básico")

        Dim oPaso As New WizardDocumentoNuevo4
        Using frm As FormWizard = Asistente(oPaso, "DOCUMENTONUEVODATOS", dDatos, "DOCUMENTONUEVOTIPOS", New DataSet, "DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO", 25, "DOCUMENTONUEVOTIPOGRUPOTEMATICO", 1)
            Check.IsTrue(Control(Of RadioButton)(oPaso, "rbtUltimaVersion").Checked, "the last version offered")
            Check.IsTrue(Control(Of RadioButton)(oPaso, "rbtOtrasVersiones").Enabled, "the others can be chosen")
            Check.AreEqual("12", CStr(Elecciones(frm, oPaso)("DOCUMENTONUEVOVERSION")), "the last version handed on")
        End Using
    End Sub

    ''' <summary>
    ''' The assessment's last step, for tipo de baremación 2, offers only the documents with a basic or execution
    ''' phase, and hands on those of them ticked, not a document ticked before that it does not offer.
    ''' </summary>
    <Test>
    Public Sub Baremacion3HandsOnOnlyTheOfferedDocumentsTicked()
        Dim dDatos As New DataSet
        Tabla(dDatos, "Baremacion_Fases_Anteriores", "id_expediente", "id_documento", "id_Fase", "id_Grupo", "instalacion", "porcen", "c", "honorarios", "seleccion").Rows.Add("40", "5", "3", "1", "0", "0", "0", "0", "0")
        Dim dDocumentos As DataTable = Tabla(dDatos, "Baremacion_Documentos_Presupuestos_Anteriores", "id_expediente", "Expediente_codigo", "id_documento", "fecha_entrada", "fecha_visado", "id_tipo_baremacion",
                                             "mc_positivo", "mc_negativo", "mc_aplicacion", "id_modulo", "Modulo", "ca", "ca_anual", "PMb", "Pmb_Entrada", "Pmb_Aplicacion", "C", "seleccion")
        dDocumentos.Rows.Add("40", "E40", "5", "01/01/2024", "01/02/2024", "2", "100", "0", "0", "1", "1", "1", "1", "0", "0", "0", "0", "1")
        dDocumentos.Rows.Add("40", "E40", "6", "01/01/2024", "01/02/2024", "1", "250", "0", "0", "1", "1", "1", "1", "0", "0", "0", "0", "1")

        Dim oPaso As New wizardbaremacion3
        Using frm As FormWizard = Asistente(oPaso, "DATOSTECNICOS", dDatos, "TIPO_BAREMACION", 2)
            Dim hChoices As Hashtable = Elecciones(frm, oPaso)
            Check.AreEqual("5", String.Join(",", CType(hChoices("DOCUMENTO_MODIFICAR"), ArrayList).ToArray()), "the basic phase's document")
            Check.AreEqual(100.0, CDbl(hChoices("SUMA_MC")), "its mc")
        End Using
    End Sub

    ''' <summary>The templates' last step shows the format, file name and folder chosen, and hands on those changed.</summary>
    <Test>
    Public Sub Plantillas3HandsOnFormatNameAndFolder()
        Dim oPaso As New wizardPlantillas3
        Using frm As FormWizard = Asistente(oPaso, "FORMATO_PDF", True, "NOMBRE_FICHERO", "memoria", "RUTA_CARPETA", "/tmp/informes")
            Check.IsTrue(Control(Of RadioButton)(oPaso, "radioPDF").Checked, "PDF")
            Check.AreEqual("memoria", Control(Of Control)(oPaso, "textBoxNombreFichero").Text, "the name")
            Control(Of RadioButton)(oPaso, "radioRTF").Checked = True
            Control(Of Control)(oPaso, "textBoxNombreFichero").Text = "anexo"
            Dim hChoices As Hashtable = Elecciones(frm, oPaso)
            Check.IsTrue(Not CBool(hChoices("FORMATO_PDF")), "RTF")
            Check.AreEqual("anexo", CStr(hChoices("NOMBRE_FICHERO")), "the new name")
            Check.AreEqual("/tmp/informes", CStr(hChoices("RUTA_CARPETA")), "the folder")
        End Using
    End Sub

    ''' <summary>Raises an event of the control through its delegate, as the control raises it.</summary>
    Private Shared Sub Disparar(ByVal oFuente As Object, ByVal sEvento As String, ByVal ParamArray aoArgumentos() As Object)
        Dim oDelegado As [Delegate] = CType(oFuente.GetType().GetField(sEvento & "Event", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(oFuente), [Delegate])
        If oDelegado IsNot Nothing Then oDelegado.DynamicInvoke(aoArgumentos)
    End Sub

    ''' <summary>
    ''' The document-architect wizard goes from its first step to the search (step 2), which hides the
    ''' members already on the document from each page of results and hands on the member chosen.
    ''' </summary>
    <Test>
    Public Sub ArquitectoDeDocumento2HidesThoseOnTheDocumentAndHandsOnTheChosen()
        ' The search's criteria are the server's (TIPOS_Entidades_Criterios).
        StandInDatabase.Create("DBCentral")
        Dim dYaEnDocumento As New DataTable
        dYaEnDocumento.Columns.Add("Id_Colegiado_Actual", GetType(Integer))
        dYaEnDocumento.Rows.Add(5)
        Dim oPaso0 As New wizardArquitectoDeDocumento0
        Dim oPaso2 As New wizardArquitectoDeDocumento2
        Using frm As New FormWizard
            frm.AddInitialValue("DATOS_ARQUITECTOS", dYaEnDocumento)
            frm.AddWizardable(0, oPaso0)
            frm.AddWizardable(2, oPaso2)
            frm.Show()
            Application.DoEvents()
            DirectCast(frm.Controls.Find("btNext", True)(0), Button).PerformClick()
            Application.DoEvents()
            Check.IsTrue(oPaso2.Visible AndAlso Not oPaso0.Visible, "on to the search")

            Dim oBusqueda As SolteVan.EvlaRex.UCBusquedayResultados = Control(Of SolteVan.EvlaRex.UCBusquedayResultados)(oPaso2, "controlBusqueda")
            Dim dPagina As New DataTable
            dPagina.Columns.Add("Id_Colegiado_Actual", GetType(Integer))
            dPagina.Columns.Add("Nombre")
            dPagina.Rows.Add(5, "Ana Pazos")
            dPagina.Rows.Add(6, "Luis Otero")
            oBusqueda.gridResultados.Grid.Bind(dPagina)
            Disparar(oBusqueda, "CambioDePagina", dPagina)
            Check.IsTrue(oBusqueda.gridResultados.Grid.Model.HideRows.Item(1), "member 5 is on the document already")
            Check.IsTrue(Not oBusqueda.gridResultados.Grid.Model.HideRows.Item(2), "member 6 offered")

            Disparar(oBusqueda, "SelectedRow", New ArrayList(New Object() {dPagina.Rows(1)}))
            Dim aElegidos As ArrayList = CType(Elecciones(frm, oPaso2)("ARQUITECTO_SELECCIONADO"), ArrayList)
            Check.AreEqual(6, CInt(CType(aElegidos(0), DataRow)("Id_Colegiado_Actual")), "the member chosen")
        End Using
    End Sub

    ''' <summary>
    ''' The document-architect wizard's last step, entered again after a function was chosen, shows that
    ''' function and the member's collection management (from the local cache's TIPOS_Gestion_Cobro).
    ''' </summary>
    <Test>
    Public Sub ArquitectoDeDocumento4KeepsTheFunctionChosen()
        ' The cache's file goes beside the server's, in one folder (|DataDirectory|).
        StandInDatabase.Create("DBCache")
        Dim sCache As String = Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb")
        Dim oDatabase As Generic.Databases.DBProvider = StandInDatabase.Create("DBCentral")
        File.Copy(sCache, Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb"))
        StandInDatabase.Run(oDatabase, String.Join(vbLf, New String() {
            "CREATE TABLE ARQ_Incompatibilidades (Id_Colegiado int NOT NULL, Descripcion nvarchar(255) NULL, Fecha_Final datetime NULL);",
            "CREATE TABLE ARQ_Sanciones (Id_Colegiado int NOT NULL, Fecha_Inicial datetime NOT NULL, Fecha_Final datetime NULL);",
            "CREATE TABLE ARQ_Descuentos_Personales (Id_Colegiado int NOT NULL, Identificador_Descuento int NULL, Porcentaje_Descuento float NULL, Fecha_Final datetime NULL);",
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');",
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, EsArquitecto) VALUES (8, 'Ana', 'Pazos', 'Rey', 1);",
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Colegiado_Actual, Id_Tipo_Colegiado, Id_Gestion_Cobro) VALUES (1234, 8, 1234, 1, 1);",
            "INSERT INTO TIPOS_Documentos_Funciones_Colegiados_Idiomas (Id_Idioma, Nombre, id_Funcion) VALUES (1, 'Autor', 1);",
            "INSERT INTO TIPOS_Documentos_Funciones_Colegiados_Idiomas (Id_Idioma, Nombre, id_Funcion) VALUES (1, 'Coautor', 2);"}))
        Dim dColegiado As New DataTable
        dColegiado.Columns.Add("Id_Colegiado_Actual", GetType(Integer))
        dColegiado.Rows.Add(1234)
        ' A failing step shows its error in a modal message; it is closed so the check below tells.
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub() Application.OpenForms.OfType(Of WinMsgForm)().FirstOrDefault()?.Close()
            oCierre.Start()
            Dim oPaso As New wizardArquitectoDeDocumento4
            Using frm As FormWizard = Asistente(oPaso, "ARQUITECTO_SELECCIONADO", New ArrayList(New Object() {dColegiado.Rows(0)}))
                Dim cboFuncion As WinComboBox = Control(Of WinComboBox)(oPaso, "comboFuncion")
                cboFuncion.SelectedValue = 1
                oPaso.SetUserChoice(Elecciones(frm, oPaso))
                Check.AreEqual("Autor", cboFuncion.Text, "the function chosen")
                Check.AreEqual("Colegio", Control(Of WinComboBox)(oPaso, "comboGestionCobro").Text, "the member's collection management")
            End Using
        End Using
    End Sub

End Class

' Drives the register, document-structure, paper-documentation, signature and authenticated-copy
' screens end to end. Each test fills one or two databases through StandInDatabase.Run, sets
' shared user state in EstadoDeUsuario or Permisos, opens a screen, acts on it and reads the
' outcome back with Escalar or from the screen's controls. Disparar raises control events, Campo
' reads private controls and fields, and CerrandoMensajes runs an action while a timer closes each
' WinMsgForm it opens, returning their texts to count. Other tests skip constructors with
' GetUninitializedObject and call private FormEstructuraDocumentalCode methods on TreeNodes built
' by NodoConAtributos.
Imports System.Reflection
Imports Generic.Databases
Imports Gui.Forms
Imports SolteVan.EvlaRex.RegistroDocumental

''' <summary>
''' 032's secretariat register and the screens around the document structure: each opens through
''' its own code on the database stand-in, shows the stored data and saves through the server's members.
''' </summary>
Public Class Part032RegistroTests

    ''' <summary>
    ''' The shared constructor runs once, before the first test of this class touches a shared
    ''' member. So the colors are loaded and the image resource is registered before any screen is
    ''' built.
    ''' </summary>
    Shared Sub New()
        GuiColores.Cargar()
        ' The program's images (its resource assembly's imagenestraza), which the physical documentation's file list shows.
        Dim oImagenes As New Generic.Resources.ResourceItem With {.ResourceName = "SolteVan.TorneRa.Recursos"}
        ' The images must be registered before any screen that lists physical documentation is
        ' opened. Registering them in the shared constructor does it once for the whole class
        ' rather than in each test.
        oImagenes.AddImagesResource("imagenestraza")
        ' The item is registered in ResourcesPool under the number 32. A screen that looks its
        ' images up under that key then finds this ResourceItem.
        Generic.Resources.ResourcesPool.AddResourceItem(32, oImagenes)
    End Sub

    ''' <summary>Raises an event as its control does (its On-method), or through the event's delegate.</summary>
    Private Shared Sub Disparar(ByVal oFuente As Object, ByVal sEvento As String, ByVal e As EventArgs)
        ' Walks from the object's own type up through its base types. Each lookup uses
        ' DeclaredOnly, so each level is searched only for what it declares itself, and the first
        ' declaration met from the most derived type upward wins. At each level it first tries a
        ' method named "On" plus the event that takes the type of e. Only if there is none does it
        ' try the event's backing field. If no level has either, the ArgumentException carries the
        ' event name.
        Dim oTipo As Type = oFuente.GetType()
        Do While oTipo IsNot Nothing
            ' The parameter-type array comes from e's runtime type. So passing a
            ' CurrentRecordEventArgs or a GridRowEventArgs picks the On-method overload for that
            ' argument type, not one taking plain EventArgs.
            Dim oMetodo As MethodInfo = oTipo.GetMethod("On" & sEvento, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly, Nothing, New Type() {e.GetType()}, Nothing)
            If oMetodo IsNot Nothing Then
                ' The On-method is invoked on the control itself, with e as its only argument, so
                ' the handlers run as they would when the control raises the event.
                oMetodo.Invoke(oFuente, New Object() {e})
                Return
            End If
            ' In Visual Basic an event's delegate is held in a private field named after the event
            ' with "Event" appended. That is the name tried here, for events that have no
            ' On-method.
            Dim oCampo As FieldInfo = oTipo.GetField(sEvento & "Event", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If oCampo IsNot Nothing Then
                Dim oDelegado As [Delegate] = TryCast(oCampo.GetValue(oFuente), [Delegate])
                ' When the field holds Nothing no handler is attached, and the method returns
                ' without raising anything. It does not move on to the base type. The delegate is
                ' invoked with sender and e, matching the usual event signature.
                If oDelegado IsNot Nothing Then oDelegado.DynamicInvoke(oFuente, e)
                Return
            End If
            oTipo = oTipo.BaseType
        Loop
        ' Reached only when no type in the chain, down to Object, declares either form for this
        ' event name.
        Throw New ArgumentException(sEvento)
    End Sub

    ''' <summary>A control or field of the screen by its name (the designers declare them Friend).</summary>
    Private Shared Function Campo(Of T)(ByVal oObjeto As Object, ByVal sNombre As String) As T
        ' Like Disparar, this climbs the type chain one declared level at a time. At each level
        ' the name with a leading underscore is tried first (non-public only), then the plain name
        ' (public or non-public), and the first field found is returned. CType converts the value
        ' to T, so asking for a type the field's value does not have fails at that cast rather
        ' than returning Nothing. A name found at no level raises ArgumentException with that
        ' name.
        Dim oTipo As Type = oObjeto.GetType()
        Do While oTipo IsNot Nothing
            Dim oCampo As FieldInfo = oTipo.GetField("_" & sNombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If oCampo Is Nothing Then oCampo = oTipo.GetField(sNombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If oCampo IsNot Nothing Then Return CType(oCampo.GetValue(oObjeto), T)
            oTipo = oTipo.BaseType
        Loop
        Throw New ArgumentException(sNombre)
    End Function

    ''' <summary>Runs the action closing every message box it opens; returns their texts.</summary>
    Private Shared Function CerrandoMensajes(ByVal oAccion As Action) As List(Of String)
        ' The timer ticks every 100 ms while the action and GuiColores.Esperar run. Each tick
        ' closes at most one open WinMsgForm. Its text is first built from every Label and
        ' TextBoxBase among all its nested controls, each followed by a space. So two boxes opened
        ' together take two ticks. The returned list has one entry per box closed, which the tests
        ' use as the count of messages the action raised.
        Dim asMensajes As New List(Of String)
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is WinMsgForm Then
                                                 Dim sTexto As String = ""
                                                 For Each oControl As Control In Todos(frmAbierto)
                                                     If TypeOf oControl Is Label OrElse TypeOf oControl Is TextBoxBase Then sTexto &= oControl.Text & " "
                                                 Next
                                                 asMensajes.Add(sTexto)
                                                 ' Exit For follows the Close because closing a form
                                                 ' changes Application.OpenForms while it is being
                                                 ' enumerated. Stopping at once also keeps the
                                                 ' one-box-per-tick rule.
                                                 frmAbierto.Close()
                                                 Exit For
                                             End If
                                         Next
                                     End Sub
            ' The timer starts before the action, so a modal box that the action opens, and that
            ' blocks it until closed, is still reached by the ticks and closed.
            oCierre.Start()
            oAccion()
            ' The Using block disposes the timer only after Esperar returns. Until then ticks keep
            ' closing boxes, and none are closed after the method returns.
            GuiColores.Esperar()
        End Using
        Return asMensajes
    End Function

    ''' <summary>
    ''' Yields every descendant of oPadre, depth first, each control before its own children. The
    ''' parent itself is not yielded. A control with no children yields nothing.
    ''' </summary>
    Private Shared Iterator Function Todos(ByVal oPadre As Control) As IEnumerable(Of Control)
        For Each oControl As Control In oPadre.Controls
            Yield oControl
            For Each oHijo As Control In Todos(oControl)
                Yield oHijo
            Next
        Next
    End Function

    ''' <summary>
    ''' The setting ActivarTraza for this process: Mono's configuration keeps the settings it has read, so the edited
    ''' configuration (not saved) takes the place of the one it holds; once System.Web has put its own in its place,
    ''' the settings that one keeps are written.
    ''' </summary>
    Friend Shared Sub Traza(ByVal sValor As String)
        ' Reads ConfigurationManager's private static field configSystem. The branch is chosen by
        ' whether that object's type declares a private instance field cfg. If it does, a freshly
        ' opened exe configuration, with ActivarTraza set to sValor and never saved, replaces the
        ' one held there. If not, the AppSettings collection returned by ConfigurationSettings is
        ' edited in place. The Check afterwards reads the value back through
        ' ConfigurationSettings.AppSettings, so either path must leave sValor visible there.
        Dim oSistema As Object = GetType(System.Configuration.ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim oCampo As FieldInfo = oSistema.GetType().GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance)
        If oCampo IsNot Nothing Then
            ' OpenExeConfiguration reads the configuration file again. Any other settings already
            ' changed in memory are therefore not in the object that takes the held one's place.
            Dim oConfiguracion As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
            ' Settings("ActivarTraza") is Nothing when the file has no such key, and setting Value
            ' would then throw. The configuration file must declare the key.
            oConfiguracion.AppSettings.Settings("ActivarTraza").Value = sValor
            oCampo.SetValue(oSistema, oConfiguracion)
        Else
            Dim oAjustes As Specialized.NameValueCollection = System.Configuration.ConfigurationSettings.AppSettings
            ' NameValueCollection inherits IsReadOnly from NameObjectCollectionBase, where its
            ' setter is not public. So the property is fetched from the base type with NonPublic
            ' and cleared, or the indexer assignment below would throw NotSupportedException.
            GetType(Specialized.NameObjectCollectionBase).GetProperty("IsReadOnly", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(oAjustes, False, Nothing)
            oAjustes("ActivarTraza") = sValor
        End If
        Check.AreEqual(sValor, System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza"), "ActivarTraza")
    End Sub

    ''' <summary>
    ''' Runs one scalar query on the given provider and disposes the command afterwards. It returns
    ''' whatever GetScalarFromQuery gives; the callers turn it to a String with CStr.
    ''' </summary>
    Private Shared Function Escalar(ByVal oDatabase As DBProvider, ByVal sSql As String) As Object
        Using dbCmd As IDbCommand = oDatabase.NewCommand(sSql)
            Return oDatabase.GetScalarFromQuery(dbCmd)
        End Using
    End Function

    ''' <summary>
    ''' A server database holding the register's types (one of each, named in both languages), an employee, the
    ''' office 3 ('LU') and the year's entry LU{yy}000041 of group 1.
    ''' </summary>
    Private Shared Function BaseRegistro() As DBProvider
        ' Seeds the server database with one register group, document type, sender type and
        ' department, each with names for languages 1 and 2, plus an employee person (entity 7)
        ' and office 3. It also stores entry 500 dated today. Its code is "LU", the two-digit year
        ' and 000041; in a year ending 26 that gives LU26000041. The test expects the next code,
        ' LU26000042. The connected user and office code are shared static state, and no test here
        ' resets them.
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        ' The entry's year is taken from today, as the expected code in the register test is, so
        ' both agree whatever year the test runs in.
        Dim sAno As String = Date.Today.ToString("yy")
        StandInDatabase.Run(oDatabase, String.Join(vbLf, New String() {
            "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion) VALUES (3, 'LU');",
            "INSERT INTO TIPOS_SECRE_Registro_Grupos (Id_Registro_Grupo, Descripcion, Entrada_Salida, Fecha_Inicial) VALUES (1, 'Entradas', 'E', '2020-01-01');",
            "INSERT INTO TIPOS_SECRE_Registro_Grupos_Idiomas (Id_Registro_Grupo, Id_Idioma, Nombre) VALUES (1, 1, 'Entradas generales');",
            "INSERT INTO TIPOS_SECRE_Registro_Grupos_Idiomas (Id_Registro_Grupo, Id_Idioma, Nombre) VALUES (1, 2, 'Entradas xerais');",
            "INSERT INTO TIPOS_SECRE_Documentos (Id_Tipo_Documento, Descripcion, Fecha_Inicial) VALUES (1, 'Carta', '2020-01-01');",
            "INSERT INTO TIPOS_SECRE_Documentos_Idiomas (Id_Tipo_Documento, Id_Idioma, Nombre) VALUES (1, 1, 'Carta');",
            "INSERT INTO TIPOS_SECRE_Documentos_Idiomas (Id_Tipo_Documento, Id_Idioma, Nombre) VALUES (1, 2, 'Carta galega');",
            "INSERT INTO TIPOS_SECRE_Remitentes_Destinos (Id, Descripcion, Fecha_Inicial) VALUES (1, 'Concello', '2020-01-01');",
            "INSERT INTO TIPOS_SECRE_Remitentes_Destinos_Idiomas (Id, Id_Idioma, Nombre) VALUES (1, 1, 'Ayuntamiento');",
            "INSERT INTO TIPOS_SECRE_Remitentes_Destinos_Idiomas (Id, Id_Idioma, Nombre) VALUES (1, 2, 'Concello');",
            "INSERT INTO TIPOS_SECRE_Empleados_Departamentos (Id_Departamento, Descripcion, Fecha_Inicial) VALUES (1, 'Secretaria', '2020-01-01');",
            "INSERT INTO TIPOS_SECRE_Empleados_Departamentos_Idiomas (Id_Departamento, Id_Idioma, Nombre) VALUES (1, 1, 'Secretaría');",
            "INSERT INTO TIPOS_SECRE_Empleados_Departamentos_Idiomas (Id_Departamento, Id_Idioma, Nombre) VALUES (1, 2, 'Secretaría xeral');",
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad) VALUES (7, 1);",
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, EsEmpleado) VALUES (7, 'Ana', 'Pena', 'Rios', 1);",
            "INSERT INTO SECRE_Registro (Id_Registro, Codigo_Registro, Id_Registro_Grupo, Id_Delegacion, Fecha, Revision, EsUltimaRevision) VALUES (500, 'LU" & sAno & "000041', 1, 3, '" & Date.Today.ToString("yyyy-MM-dd") & "', 0, 1);"}))
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "ana"
        ' Office 3 matches the Colegios_Delegaciones row inserted above with code LU, so codes are
        ' built for that office.
        SolteVan.EvlaRex.EstadoDeUsuario.CodigoDelegacion = 3
        Return oDatabase
    End Function

    ''' <summary>
    ''' FormRegistro, a new entry: Load fills the combos from the type tables and the employees; Aceptar stores
    ''' the entry under the office's next code of the year.
    ''' </summary>
    <Test>
    Public Sub RegistroStoresANewEntryUnderTheNextCode()
        ' The register screen reads its combos from the type and employee rows that BaseRegistro
        ' stores.
        Dim oDatabase As DBProvider = BaseRegistro()
        Using frm As New FormRegistro()
            ' Show runs inside CerrandoMensajes, so any error box raised while loading is closed
            ' and counted. Zero means the screen loaded silently.
            Check.AreEqual(0, CerrandoMensajes(Sub() frm.Show()).Count, "loaded without errors")
            Dim cboGrupo As WinComboBox = Campo(Of WinComboBox)(frm, "comboGrupoReg")
            Dim cboEmpleado As WinComboBox = Campo(Of WinComboBox)(frm, "comboEmpleado")
            ' Selecting by value 1 picks group 1. The expected text is its language-1 name, so the
            ' combo shows the name for the user's language. The employee combo holds only one row
            ' here, the person flagged EsEmpleado.
            cboGrupo.SelectedValue = 1
            cboEmpleado.SelectedIndex = 0
            Check.AreEqual("Entradas generales", cboGrupo.Text, "group in the user's language")
            Check.AreEqual("Ana Pena Rios", cboEmpleado.Text, "employee")
            Campo(Of Control)(frm, "textExtracto").Text = "Solicitud de copia"
            Campo(Of Control)(frm, "textProcDest").Text = "Lugo"
            ' Aceptar's Click is raised through Disparar inside CerrandoMensajes. Exactly one box
            ' is expected, the save confirmation. An extra box, such as a validation error, would
            ' fail the count.
            Dim asMensajes As List(Of String) = CerrandoMensajes(Sub() Disparar(Campo(Of WinButton)(frm, "WinButtonAceptar"), "Click", EventArgs.Empty))
            Check.AreEqual(1, asMensajes.Count, "one message: saved")
        End Using
        ' The new row is found by its extract, origin and group. Its code must be the stored one
        ' plus one, in the same office and year: 000041 becomes 000042.
        Check.AreEqual("LU" & Date.Today.ToString("yy") & "000042", CStr(Escalar(oDatabase, "SELECT Codigo_Registro FROM SECRE_Registro WHERE Extracto = 'Solicitud de copia' AND Procedencia_Destino = 'Lugo' AND Id_Registro_Grupo = 1")))
    End Sub

    ''' <summary>
    ''' An ABM screen of the register's types: Load shows the stored type with its two names; a name changed in
    ''' the grid's table is saved by Aceptar. Returns the name stored afterwards in sTablaIdiomas.
    ''' </summary>
    Private Shared Function EditarTipo(ByVal frm As Gui.Forms.WinForm, ByVal sGrid As String, ByVal sTablaIdiomas As String, ByVal sColumnaId As String) As String
        ' Uses the provider already registered under DBCentral, the one BaseRegistro filled before
        ' the caller made the form. Load is raised directly, without Show, so the grid's DataView
        ' comes only from the Load handler.
        Dim oDatabase As DBProvider = Database.Item("DBCentral")
        Check.AreEqual(0, CerrandoMensajes(Sub() Disparar(frm, "Load", EventArgs.Empty)).Count, frm.Name & " loaded without errors")
        Dim oVista As DataView = CType(Campo(Of WinDataGrid)(frm, sGrid).DataSource, DataView)
        ' BaseRegistro stores one row in each type table, so the view must hold exactly one, with
        ' both language names filled.
        Check.AreEqual(1, oVista.Count, "the type in force")
        Check.IsTrue(CStr(oVista(0)("Nombre_Gallego")) <> "" AndAlso CStr(oVista(0)("Nombre_Castellano")) <> "", "its two names")
        ' The edit goes through the grid's DataView, so Aceptar sees a modified row, as if typed
        ' in the grid.
        oVista(0)("Nombre_Castellano") = "Renombrado"
        ' Messages from Aceptar are closed but not counted. The test judges the save only by what
        ' the database holds afterwards.
        CerrandoMensajes(Sub() Disparar(Campo(Of WinButton)(frm, "btAceptar"), "Click", EventArgs.Empty))
        ' Reads the language-1 name of type 1. The callers expect "Renombrado" here after
        ' Nombre_Castellano was changed, so that column is saved to the Id_Idioma 1 row.
        Return CStr(Escalar(oDatabase, "SELECT Nombre FROM " & sTablaIdiomas & " WHERE " & sColumnaId & " = 1 AND Id_Idioma = 1"))
    End Function

    ''' <summary>
    ''' Each of the four ABM tests runs BaseRegistro and then EditarTipo with its own grid, language
    ''' table and id column. Only the sender table's id column is named plain Id.
    ''' </summary>
    <Test>
    Public Sub ABMGruposSavesARenamedGroup()
        BaseRegistro()
        Using frm As New FormABMGruposSecreRegistro()
            Check.AreEqual("Renombrado", EditarTipo(frm, "GridGrupos", "TIPOS_SECRE_Registro_Grupos_Idiomas", "Id_Registro_Grupo"))
        End Using
    End Sub

    <Test>
    Public Sub ABMDocumentosSavesARenamedDocumentType()
        BaseRegistro()
        Using frm As New FormABMDocumentosSecre()
            Check.AreEqual("Renombrado", EditarTipo(frm, "GridDocumentos", "TIPOS_SECRE_Documentos_Idiomas", "Id_Tipo_Documento"))
        End Using
    End Sub

    <Test>
    Public Sub ABMRemitDestSavesARenamedSender()
        BaseRegistro()
        Using frm As New FormABMRemitDestSecre()
            Check.AreEqual("Renombrado", EditarTipo(frm, "GridRemitDest", "TIPOS_SECRE_Remitentes_Destinos_Idiomas", "Id"))
        End Using
    End Sub

    <Test>
    Public Sub ABMDepartamentosSavesARenamedDepartment()
        BaseRegistro()
        Using frm As New FormABMDepartamentosSecre()
            Check.AreEqual("Renombrado", EditarTipo(frm, "GridDepartamento", "TIPOS_SECRE_Empleados_Departamentos_Idiomas", "Id_Departamento"))
        End Using
    End Sub

    ''' <summary>
    ''' A server database with expediente 1's document 1: its folders 10 (Memoria) and 11 (Planos), a file under 10,
    ''' and the open phase 50 ('Fase 1') holding folder 10.
    ''' </summary>
    Private Shared Function BaseEstructura() As DBProvider
        ' Expediente 1 and its document 1 get two top-level folders (parent NULL, type 2): 10 and
        ' 11. A file, type 4, hangs under 10. Phase 50 has description 'Fase' and ordinal '1', and
        ' is tied to folder 10 through Tp_Fases_Estructura_Documental. Unlike BaseRegistro, it
        ' sets only the connected user, not the office code.
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase, String.Join(vbLf, New String() {
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (1, '2026/0001');",
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo) VALUES (1, 1, 'Proyecto básico');",
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Fecha_Inicial) VALUES (10, 1, 1, NULL, 2, 'Memoria', '2026-01-01');",
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Fecha_Inicial) VALUES (11, 1, 1, NULL, 2, 'Planos', '2026-01-01');",
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Fecha_Inicial) VALUES (12, 1, 1, 10, 4, 'memoria.pdf', '2026-01-01');",
            "INSERT INTO Tp_Fases (Id_Fase, Descripcion, Id_Ordinal, Fecha_Inicial) VALUES (50, 'Fase', '1', '2026-01-01');",
            "INSERT INTO Tp_Fases_Estructura_Documental (Id_Estructura_Padre, Id_Fase, Fecha_Inicial) VALUES (10, 50, '2026-01-01');"}))
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "ana"
        Return oDatabase
    End Function

    ''' <summary>
    ''' FormEstructuraDocumentalFasesTemporales: Load lists the document's folders and its open phase;
    ''' Nueva fase and Guardar store the new phase 2 holding the folder ticked.
    ''' </summary>
    <Test>
    Public Sub FasesTemporalesStoresANewPhaseWithItsFolder()
        Dim oDatabase As DBProvider = BaseEstructura()
        ' The constructor's two arguments are the expediente and the document, both 1 in
        ' BaseEstructura.
        Using frm As New FormEstructuraDocumentalFasesTemporales(1, 1)
            Check.AreEqual(0, CerrandoMensajes(Sub() frm.Show()).Count, "loaded without errors")
            Dim lstCarpetas As CheckedListBox = Campo(Of CheckedListBox)(frm, "checkedListCarpetas")
            Dim cboFases As WinComboBox = Campo(Of WinComboBox)(frm, "comboFases")
            ' Only the two folders are listed, in this order. The file under folder 10 is not an
            ' item, so index 1 below is folder 11.
            Check.AreEqual("Memoria|Planos", String.Join("|", lstCarpetas.Items.Cast(Of Object).Select(Function(o) lstCarpetas.GetItemText(o))), "the document's folders")
            Check.IsTrue(cboFases.Items.Cast(Of Object).Any(Function(o) cboFases.GetItemText(o) = "Fase 1"), "its open phase")
            ' Nueva fase is clicked before the ordinal is typed and the folder ticked. The new
            ' phase is saved with the values entered after that click.
            Disparar(Campo(Of WinButton)(frm, "buttonNuevaFase"), "Click", EventArgs.Empty)
            Campo(Of Control)(frm, "TextBoxOrdinal").Text = "2"
            ' Item 1 is folder 11, the one not already in phase 50. The stored phase must point at
            ' 11.
            lstCarpetas.SetItemChecked(1, True)
            Check.AreEqual(0, CerrandoMensajes(Sub() Disparar(Campo(Of WinButton)(frm, "buttonGuardar"), "Click", EventArgs.Empty)).Count, "saved without messages")
            Check.IsTrue(cboFases.Items.Cast(Of Object).Any(Function(o) cboFases.GetItemText(o) = "Fase 2"), "the new phase listed")
        End Using
        ' The query excludes phase 50, so it reads only the new phase. The + concatenation with
        ' CONVERT is SQL Server syntax. The expected value is description, ordinal and the folder
        ' id joined by spaces: "Fase 2 11".
        Check.AreEqual("Fase 2 11", CStr(Escalar(oDatabase, "SELECT f.Descripcion + ' ' + f.Id_Ordinal + ' ' + CONVERT(varchar(10), fed.Id_Estructura_Padre) FROM Tp_Fases f INNER JOIN Tp_Fases_Estructura_Documental fed ON f.Id_Fase = fed.Id_Fase WHERE f.Id_Fase <> 50")))
    End Sub

    ''' <summary>
    ''' FormEtiquetasDeVisado on a visaed document whose case file has no title, with no label yet: moving past the last
    ''' label opens a new one filled from the document (its title), the work left blank, with no message.
    ''' </summary>
    <Test>
    Public Sub EtiquetasDeVisadoOpensANewLabelOfACaseFileWithoutTitle()
        ' This test creates the cache database before the server database that gets the labels
        ' table. The screen's data comes from the datasets built below, not from stored rows.
        StandInDatabase.Create("DBCache")
        Dim sCache As String = Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb")
        ' The labels' book that the screen reads (schema/Servidor.sql does not hold it).
        StandInDatabase.Run(StandInDatabase.Create("DBCentral"), "CREATE TABLE Documento_Etiquetas_Visado (Id_Expediente int, Id_Documento int, Id_Etiqueta int, Expediente_Codigo nvarchar(50), " &
                            "Documento_Codigo nvarchar(50), Fecha_Visado datetime, Num_Pegatinas int, Expediente_Titulo nvarchar(255), Situacion nvarchar(255), Municipio nvarchar(255), " &
                            "Documento_Titulo nvarchar(255), Superficie nvarchar(50), PEM nvarchar(50), Colegiados nvarchar(255), Encargantes nvarchar(255), Fecha_Alta datetime);")
        File.Copy(sCache, Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb"))
        ' The document dataset is built by hand in the shape the screen reads. Expediente_Titulo
        ' is DBNull, the document has a title, Encargantes and Colegiados have no rows, and the
        ' technical summary has one all-null row. This is the untitled case file, with no
        ' promoters or members, that the test is about.
        Dim dSetDocumento As New DataSet()
        Dim dtDocumento As DataTable = dSetDocumento.Tables.Add("Documento")
        For Each sColumna As String In New String() {"Expediente_Codigo", "Expediente_Titulo", "Titulo", "Titulo_Complementario"}
            dtDocumento.Columns.Add(sColumna)
        Next
        dtDocumento.Columns.Add("fecha_visado", GetType(Date))
        dtDocumento.Rows.Add("2026/0001", DBNull.Value, "Proyecto básico", DBNull.Value, New Date(2026, 3, 2))
        dSetDocumento.Tables.Add("Encargantes").Columns.Add("nombre")
        Dim dtColegiados As DataTable = dSetDocumento.Tables.Add("Colegiados")
        For Each sColumna As String In New String() {"firma", "id_sociedad", "id_colegiado_actual"}
            dtColegiados.Columns.Add(sColumna, GetType(Integer))
        Next
        Dim dtDatos As DataTable = dSetDocumento.Tables.Add("ResumenDatosTecnicos")
        dtDatos.Columns.Add("PEM")
        dtDatos.Columns.Add("Superficie")
        dtDatos.Rows.Add(DBNull.Value, DBNull.Value)
        ' One address row with street and town both DBNull, so the label's address fields have
        ' nothing to copy.
        Dim dSetDirecciones As New DataSet()
        dSetDirecciones.Tables.Add("Direcciones").Columns.Add("Calle")
        dSetDirecciones.Tables(0).Columns.Add("Municipio")
        dSetDirecciones.Tables(0).Rows.Add(DBNull.Value, DBNull.Value)
        ' As in TorneRa, where the screen runs.
        Dim bTornera As Boolean = SolteVan.ComponentesDeServidor.Constantes.TORNERA
        ' TORNERA is a shared flag. It is saved first and put back in the Finally, so later tests
        ' see the value they started with even if this one fails.
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        Try
            Using frm As New FormEtiquetasDeVisado(1, 1, "2026/0001,1", dSetDocumento, dSetDirecciones)
                Check.AreEqual(0, CerrandoMensajes(Sub() frm.Show()).Count, "loaded without errors")
                ' Record 1 is raised as the current record of the navigation control, as moving
                ' past the last label does. Disparar finds the control's OnCurrentRecordChanged
                ' for CurrentRecordEventArgs, or its event field.
                Dim asMensajes As List(Of String) = CerrandoMensajes(Sub() Disparar(Campo(Of Control)(frm, "RecordNavigationControlEtiquetas"), "CurrentRecordChanged", New Syncfusion.Windows.Forms.CurrentRecordEventArgs(1)))
                Check.AreEqual(0, asMensajes.Count, "no message: " & String.Join("|", asMensajes))
                ' The new label's document title must come from the Titulo column, since the case
                ' file title is DBNull.
                Check.AreEqual("Proyecto básico", Campo(Of Control)(frm, "WinTextBoxTituloDocumento").Text, "the document's title")
            End Using
        Finally
            SolteVan.ComponentesDeServidor.Constantes.TORNERA = bTornera
        End Try
    End Sub

    ''' <summary>
    ''' FormDocumentacionFisica on a document: Load lists its paper documentation (kind, office); Editar, another kind
    ''' ticked and Aceptar store the entry under the new kind with its scanned file.
    ''' </summary>
    <Test>
    Public Sub DocumentacionFisicaMovesAnEntryToAnotherKind()
        ' The cache gets office 27 (code LU), the mapping from document type 5 to group 7, and
        ' group 7's two kinds, 100 and 101, with orders 1 and 2 and their language-1 names. The
        ' server gets matching rows. It also gets one paper entry of kind 100 for office 27 and
        ' one scanned file row for kind 100.
        Dim oCache As DBProvider = StandInDatabase.Create("DBCache")
        StandInDatabase.Run(oCache, String.Join(vbLf, New String() {
            "INSERT INTO datos_entidades_colegios_delegaciones (codigo_delegacion, id_entidad_delegacion) VALUES ('LU', 27);",
            "INSERT INTO DATOS_ENTIDADES_Organismos (Id_Entidad, Nombre) VALUES (27, 'DELEGACION DE LUGO');",
            "INSERT INTO TIPOS_Documentos_Grupos_Documentales (Id_Tipo_Documento, Id_Grupo_Documental) VALUES (5, 7);",
            "INSERT INTO TIPOS_Grupos_Documentales_Documentacion (Id_Grupo_Documental, Id_Documentacion, Orden, Permite_Anexar_Archivos) VALUES (7, 100, '1', 1);",
            "INSERT INTO TIPOS_Grupos_Documentales_Documentacion (Id_Grupo_Documental, Id_Documentacion, Orden, Permite_Anexar_Archivos) VALUES (7, 101, '2', 1);",
            "INSERT INTO TIPOS_Documentacion_Idiomas (Id_Documentacion, Id_Idioma, Nombre) VALUES (100, 1, 'Planos en papel');",
            "INSERT INTO TIPOS_Documentacion_Idiomas (Id_Documentacion, Id_Idioma, Nombre) VALUES (101, 1, 'Memoria en papel');"}))
        ' Both databases in one folder (|DataDirectory|): the cache's file goes beside the server's made next.
        Dim sCache As String = Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb")
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        File.Copy(sCache, Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb"))
        StandInDatabase.Run(oDatabase, String.Join(vbLf, New String() {
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad) VALUES (27, 2);",
            "INSERT INTO DATOS_ENTIDADES_Organismos (Id_Entidad, Nombre) VALUES (27, 'DELEGACION DE LUGO');",
            "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion) VALUES (27, 'LU');",
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (1, '2026/0001');",
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Tipo_Documento_Titulo, Titulo) VALUES (1, 1, 5, 'Proyecto básico');",
            "INSERT INTO TIPOS_Documentacion (Id_Documentacion) VALUES (100);",
            "INSERT INTO TIPOS_Documentacion (Id_Documentacion) VALUES (101);",
            "INSERT INTO TIPOS_Documentacion_Idiomas (Id_Documentacion, Id_Idioma, Nombre) VALUES (100, 1, 'Planos en papel');",
            "INSERT INTO TIPOS_Documentacion_Idiomas (Id_Documentacion, Id_Idioma, Nombre) VALUES (101, 1, 'Memoria en papel');",
            "INSERT INTO TIPOS_Grupos_Documentales_Documentacion (Id_Grupo_Documental, Id_Documentacion, Orden, Permite_Anexar_Archivos) VALUES (7, 100, '1', 1);",
            "INSERT INTO TIPOS_Grupos_Documentales_Documentacion (Id_Grupo_Documental, Id_Documentacion, Orden, Permite_Anexar_Archivos) VALUES (7, 101, '2', 1);",
            "INSERT INTO TIPOS_Grupos_Documentales_Documentacion_Idiomas (Id_Grupo_Documental, Id_Documentacion, Id_Idioma, Epigrafe) VALUES (7, 100, 1, 'Planos');",
            "INSERT INTO TIPOS_Grupos_Documentales_Documentacion_Idiomas (Id_Grupo_Documental, Id_Documentacion, Id_Idioma, Epigrafe) VALUES (7, 101, 1, 'Memoria');",
            "INSERT INTO Documentos_Documentacion_Fisica (Id_Documentacion_Fisica, Id_Expediente, Id_Documento, Id_Grupo_Documental, Id_Documentacion, Id_Delegacion, Fecha_Entrada, Observaciones) VALUES (1, 1, 1, 7, 100, 27, '2026-03-01', 'En mano');",
            "INSERT INTO Archivos_Documentacion_Fisica (Id_Archivo, Id_Expediente, Id_Documento, Id_Documentacion, Ruta, Fecha_Entrada) VALUES (1, 1, 1, 100, '2026/0001/1/Fisica/100/planos.pdf', '2026-03-01');"}))
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "ana"
        ' Its arguments are the expediente, the document, document type 5 and the expediente code.
        ' Type 5 maps to group 7 through the cache row, so the kinds offered are 100 and 101, in
        ' that order.
        Using frm As New FormDocumentacionFisica(1, 1, 5, "2026/0001")
            Check.AreEqual(0, CerrandoMensajes(Sub() frm.Show()).Count, "loaded without errors")
            Dim oGrid As DataGridView = Campo(Of DataGridView)(frm, "GridDocumentacion")
            ' Reads the kind and office cells of the only row as one string. A different name or
            ' office fails in a single message.
            Check.AreEqual("Planos en papel LUGO", CStr(oGrid.Rows(0).Cells("Documentacion").Value) & " " & CStr(oGrid.Rows(0).Cells("Delegacion").Value), "the entry")
            ' The row is selected before Editar, which acts on the selected entry.
            oGrid.Rows(0).Selected = True
            Check.AreEqual(0, CerrandoMensajes(Sub() Disparar(Campo(Of WinButton)(frm, "btnEditar"), "Click", EventArgs.Empty)).Count, "edited without errors")
            Dim lstTipos As CheckedListBox = Campo(Of CheckedListBox)(frm, "chkListTiposDocumentacion")
            ' After Editar the entry's current kind, 100, must be the only one ticked, at item 0.
            Check.AreEqual("Planos en papel", lstTipos.GetItemText(lstTipos.CheckedItems(0)), "its kind ticked")
            ' The ticks are changed inside CerrandoMensajes so that any box they raise is counted
            ' and closed; none is expected. Item 0 is kind 100 and item 1 is kind 101.
            Check.AreEqual(0, CerrandoMensajes(Sub()
                                                   lstTipos.SetItemChecked(0, False)
                                                   lstTipos.SetItemChecked(1, True)
                                               End Sub).Count, "the other kind ticked")
            Campo(Of Control)(frm, "txtObservaciones").Text = "Cambiado"
            Check.AreEqual(0, CerrandoMensajes(Sub() Disparar(Campo(Of WinButton)(frm, "btnAceptar"), "Click", EventArgs.Empty)).Count, "saved without errors")
        End Using
        ' Reads entry 1 and file 1 together. Both must now be kind 101, and the entry must have
        ' the new observations: "101 Cambiado 101".
        Check.AreEqual("101 Cambiado 101", CStr(Escalar(oDatabase, "SELECT CONVERT(varchar(10), d.Id_Documentacion) + ' ' + d.Observaciones + ' ' + CONVERT(varchar(10), a.Id_Documentacion) FROM Documentos_Documentacion_Fisica d, Archivos_Documentacion_Fisica a WHERE d.Id_Documentacion_Fisica = 1 AND a.Id_Archivo = 1")))
    End Sub

    ''' <summary>
    ''' FormFirmasDocumento: Load lists, for a folder of one-signature-for-all (homogeneous) documentation of the
    ''' last delivery, the member who signed its file, with the certificate's authority and NIF.
    ''' </summary>
    <Test>
    Public Sub FirmasDocumentoListsTheSignersOfAHomogeneousFolder()
        ' Builds delivery 20 (type 5) holding folder 21 (type 2, documentation 100 of group 7,
        ' whose Firma_Homogenea is 1) and file 22 (type 4). File 22 is tied to Archivos row 30,
        ' signed element 40. Element 40 has one signature by entity 7 with certificate authority
        ' 4. Entity 7 is member 123. The person's first name and surname are stored with trailing
        ' spaces, yet the expected text has single spaces between parts.
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase, String.Join(vbLf, New String() {
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (1, '2026/0001');",
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo) VALUES (1, 1, 'Proyecto básico');",
            "INSERT INTO TIPOS_Documentacion (Id_Documentacion, Recurso_Imagen) VALUES (100, 'imgIconoFichero');",
            "INSERT INTO TIPOS_Grupos_Documentales_Documentacion (Id_Grupo_Documental, Id_Documentacion, Orden, Nivel_Documentacion, Firma_Homogenea) VALUES (7, 100, '1', 1, 1);",
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Fecha_Inicial) VALUES (20, 1, 1, 0, 5, 'ENTREGA 1', '2026-01-01');",
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Estructura_Padre, Id_Documentacion, Id_Grupo_Documental, Id_Tipo_Estructura, Titulo, Orden, Fecha_Inicial) VALUES (21, 1, 1, 20, 100, 7, 2, 'Planos', 1, '2026-01-01');",
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Orden, Fecha_Inicial) VALUES (22, 1, 1, 21, 4, 'planos.pdf', 1, '2026-01-01');",
            "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo, Fecha_Inicial) VALUES (22, 30, '2026-01-01');",
            "INSERT INTO Archivos (Id_Archivo, Ruta, Id_Elemento_Firmado) VALUES (30, '2026/0001/1/planos.pdf', 40);",
            "INSERT INTO TIPOS_Entidades_Certificadoras (Id_Entidad_Certificadora, Descripcion) VALUES (4, 'FNMT');",
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (7, 1, '12345678Z');",
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2) VALUES (7, 'Ana ', 'Pena ', 'Rios');",
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Colegiado_Actual, Id_Tipo_Colegiado) VALUES (1, 7, 123, 1);",
            "INSERT INTO Instancias_Nuevas_Firmas (Id_Elemento_Firmado, Id_Entidad, Id_Entidad_Certificadora, Numero_Serie, Fecha_Firma) VALUES (40, 7, 4, 'ABC', '2026-01-01');"}))
        Using frm As New FormFirmasDocumento(1, 1)
            ' Mono's DataGridView makes no column for a Byte[] one, as Windows Forms does for the certificate: one stands in for it.
            Campo(Of DataGridView)(frm, "GridFirmasGenerico").Columns.Add(New DataGridViewImageColumn With {.Name = "Certificado", .DataPropertyName = "Certificado"})
            Check.AreEqual(0, CerrandoMensajes(Sub() frm.Show()).Count, "loaded without errors")
            Dim oFila As DataGridViewRow = Campo(Of DataGridView)(frm, "gridFirmasColegiados").Rows(0)
            ' The row must hold the folder title, the member's current number, " - " and the
            ' joined name, the authority's description, and the entity's NIF, in that order.
            Check.AreEqual("Planos|123 - Ana Pena Rios|FNMT|12345678Z", String.Join("|", New String() {CStr(oFila.Cells("Carpeta").Value), CStr(oFila.Cells("Col.-Nombre").Value), CStr(oFila.Cells("CA").Value), CStr(oFila.Cells("DNI").Value)}))
        End Using
    End Sub

    ''' <summary>
    ''' FormDocumentacionCopiaAutenticada: Load reads the offices' folder (empty here) and lists the pending copy; Verificar
    ''' on it checks its expediente and stores it verified, to be processed, with the time it is to be processed.
    ''' </summary>
    <Test>
    Public Sub CopiaAutenticadaVerifiesAPendingCopy()
        ' The folder named by CopiaAutenticadaPath is deleted with its contents and recreated
        ' empty, so Load finds no files there and lists only the stored copy.
        Dim sCarpeta As String = System.Configuration.ConfigurationManager.AppSettings("CopiaAutenticadaPath")
        If Directory.Exists(sCarpeta) Then Directory.Delete(sCarpeta, True)
        Directory.CreateDirectory(sCarpeta)
        Dim oCache As DBProvider = StandInDatabase.Create("DBCache")
        ' The cache holds type 1, tramitación 2 and state 1. The server holds the same type,
        ' states 1 and 2, and user 'ana' with entity 10, who is member 123, and functionality 1.
        ' It also holds pending copy 5: expediente code '2026/0001', member code '123', not
        ' verified, state 1. Its Id_Expediente is left empty, and Verificar must fill it.
        StandInDatabase.Run(oCache, String.Join(vbLf, New String() {
            "INSERT INTO Tipos_Copia_Autenticada (Id_Tipo, Nombre) VALUES (1, 'LO');",
            "INSERT INTO Tipos_Copia_Autenticada_Tramitaciones (Id_Tipo_Tramitacion, Nombre) VALUES (2, 'Tramitación');",
            "INSERT INTO Tipos_Copia_Autenticada_Estados (Id_Estado_Copia, Nombre) VALUES (1, 'Pendiente');"}))
        Dim sCache As String = Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb")
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        File.Copy(sCache, Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb"))
        StandInDatabase.Run(oDatabase, String.Join(vbLf, New String() {
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (1, '2026/0001');",
            "INSERT INTO Tipos_Copia_Autenticada (Id_Tipo, Nombre) VALUES (1, 'LO');",
            "INSERT INTO Tipos_Copia_Autenticada_Estados (Id_Estado_Copia, Nombre) VALUES (1, 'Pendiente');",
            "INSERT INTO Tipos_Copia_Autenticada_Estados (Id_Estado_Copia, Nombre) VALUES (2, 'A procesar');",
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad) VALUES (10, 1);",
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Colegiado_Actual, Id_Tipo_Colegiado) VALUES (123, 10, 123, 1);",
            "INSERT INTO TIPOS_SEG_Funcionalidades (Id_Funcionalidad, Descripcion, ClavePotenciaDeDos) VALUES (1, 'Arquitectos', 2);",
            "INSERT INTO SEG_Usuarios (Id_Nombre_Usuario, Contrasena, Activo, Id_Entidad) VALUES ('ana', '', 1, 10);",
            "INSERT INTO SEG_Permisos (Id_Nombre_Usuario, Id_Funcionalidad) VALUES ('ana', 1);",
            "INSERT INTO Documentacion_Copia_Autenticada (Id_Copia, Id_Tipo, Id_Tipo_Tramitacion, Expediente_Codigo, Cod_Col, Nombre, Usuario_Centro, Hash, Verificado, Fecha_Registro, Id_Estado_Copia) VALUES (5, 1, 2, '2026/0001', '123', 'copia.pdf', 'lugo', 'H1', 0, '2026-03-01', 1);"}))
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "ana"
        ' The user's permissions object is set after the SEG_ rows for that user name are stored.
        SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario = New SolteVan.EvlaRex.Seguridad.Permisos("ana")
        Using frm As New FormDocumentacionCopiaAutenticada()
            Check.AreEqual(0, CerrandoMensajes(Sub() frm.Show()).Count, "loaded without errors")
            Dim oGrid As WinDataGrid = Campo(Of WinDataGrid)(frm, "GridPendientes")
            ' Reads grid row 1, columns 1, 5, 7 and 8: copy id, expediente code, member code and
            ' type name. They must read "5 2026/0001 123 LO".
            Check.AreEqual("5 2026/0001 123 LO", oGrid(1, 1).Text & " " & oGrid(1, 5).Text & " " & oGrid(1, 7).Text & " " & oGrid(1, 8).Text, "the pending copy")
            ' The current cell moves to row 1 before the menu handler runs, since the handler
            ' works on the current row.
            oGrid.CurrentCell.MoveTo(1, 2)
            ' The private menu handler is found by its exact name, case included, and invoked with
            ' a Nothing sender. Exactly one box is expected: the one telling when the copy is to
            ' be processed.
            Dim oVerificar As MethodInfo = GetType(FormDocumentacionCopiaAutenticada).GetMethod("Menuverificar", BindingFlags.Instance Or BindingFlags.NonPublic)
            Check.AreEqual(1, CerrandoMensajes(Sub() oVerificar.Invoke(frm, New Object() {Nothing, EventArgs.Empty})).Count, "one message: the time it is to be processed")
        End Using
        ' The row must have Verificado 1, state 2 and Id_Expediente 1, found from the code
        ' '2026/0001'. Fecha_Procesado must be set, or the query returns Nothing and the
        ' comparison fails.
        Check.AreEqual("1 2 1", CStr(Escalar(oDatabase, "SELECT CONVERT(varchar(5), Verificado) + ' ' + CONVERT(varchar(5), Id_Estado_Copia) + ' ' + CONVERT(varchar(5), Id_Expediente) FROM Documentacion_Copia_Autenticada WHERE Id_Copia = 5 AND Fecha_Procesado IS NOT NULL")))
    End Sub

    ''' <summary>
    ''' FormDocumentacionCopiaAutenticada: Procesar on the row of a verified copy whose next step is the sending to the AEAT takes
    ''' that row's expediente and gives the copy's file its final name (type, expediente code, time), with no message.
    ''' </summary>
    <Test>
    Public Sub CopiaAutenticadaProcessesAVerifiedCopy()
        ' The copy folder is deleted and not recreated. The file to process sits in the folder of
        ' read PDFs as lo.pdf, the name stored in Nombre and Nombre_Registrado.
        Dim sCarpeta As String = System.Configuration.ConfigurationManager.AppSettings("CopiaAutenticadaPath")
        If Directory.Exists(sCarpeta) Then Directory.Delete(sCarpeta, True)
        Dim sLeidos As String = System.Configuration.ConfigurationManager.AppSettings("CopiaAutenticadaPdfsLeidosPath")
        Directory.CreateDirectory(sLeidos)
        File.WriteAllText(Path.Combine(sLeidos, "lo.pdf"), "%PDF-1.4")
        Dim oCache As DBProvider = StandInDatabase.Create("DBCache")
        ' Copy 5 is already verified, in state 2, with tramitación 4 and its Id_Expediente set to
        ' 1, whose code is '2600001'.
        StandInDatabase.Run(oCache, String.Join(vbLf, New String() {
            "INSERT INTO Tipos_Copia_Autenticada (Id_Tipo, Nombre) VALUES (1, 'LO');",
            "INSERT INTO Tipos_Copia_Autenticada_Tramitaciones (Id_Tipo_Tramitacion, Nombre) VALUES (4, 'Envío AEAT');",
            "INSERT INTO Tipos_Copia_Autenticada_Estados (Id_Estado_Copia, Nombre) VALUES (2, 'A procesar');"}))
        Dim sCache As String = Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb")
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        File.Copy(sCache, Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb"))
        StandInDatabase.Run(oDatabase, String.Join(vbLf, New String() {
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (1, '2600001');",
            "INSERT INTO Tipos_Copia_Autenticada (Id_Tipo, Nombre) VALUES (1, 'LO');",
            "INSERT INTO Tipos_Copia_Autenticada_Estados (Id_Estado_Copia, Nombre) VALUES (2, 'A procesar');",
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad) VALUES (10, 1);",
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Colegiado_Actual, Id_Tipo_Colegiado) VALUES (123, 10, 123, 1);",
            "INSERT INTO TIPOS_SEG_Funcionalidades (Id_Funcionalidad, Descripcion, ClavePotenciaDeDos) VALUES (1, 'Arquitectos', 2);",
            "INSERT INTO SEG_Usuarios (Id_Nombre_Usuario, Contrasena, Activo, Id_Entidad) VALUES ('ana', '', 1, 10);",
            "INSERT INTO SEG_Permisos (Id_Nombre_Usuario, Id_Funcionalidad) VALUES ('ana', 1);",
            "INSERT INTO Documentacion_Copia_Autenticada (Id_Copia, Id_Tipo, Id_Tipo_Tramitacion, Id_Expediente, Expediente_Codigo, Cod_Col, Nombre, Nombre_Registrado, Usuario_Centro, Hash, Verificado, Fecha_Registro, Id_Estado_Copia) VALUES (5, 1, 4, 1, '2600001', '123', 'lo.pdf', 'lo.pdf', 'lugo', 'H1', 1, '2026-03-01', 2);"}))
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "ana"
        SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario = New SolteVan.EvlaRex.Seguridad.Permisos("ana")
        Using frm As New FormDocumentacionCopiaAutenticada()
            Check.AreEqual(0, CerrandoMensajes(Sub() frm.Show()).Count, "loaded without errors")
            Campo(Of WinDataGrid)(frm, "GridPendientes").CurrentCell.MoveTo(1, 2)
            Dim oProcesar As MethodInfo = GetType(FormDocumentacionCopiaAutenticada).GetMethod("MenuProcesar", BindingFlags.Instance Or BindingFlags.NonPublic)
            ' The joined texts of every box closed must be empty, so any message at all fails, and
            ' the failure shows its text.
            Check.AreEqual("", String.Join("|", CerrandoMensajes(Sub() oProcesar.Invoke(frm, New Object() {Nothing, EventArgs.Empty}))), "processed without a message")
        End Using
        ' The pattern needs the type name, an underscore, the expediente code and a space, then
        ' anything, then .pdf. Exactly one file in the read folder must match.
        Check.AreEqual(1, Directory.GetFiles(sLeidos, "LO_2600001 *.pdf").Length, "the copy's file under its final name")
    End Sub

    ''' <summary>
    ''' FormEstructuraDocumentalCompararVersiones: Load shows the document's structure (its delivery's folder and file) beside the
    ''' last version of its branch.
    ''' </summary>
    <Test>
    Public Sub CompararVersionesShowsTheDocumentsStructure()
        ' Adds branch type 4's name to the cache. The server gets delivery 30 with folder 31 and
        ' file 32, member 123 as a signing author with function 1, and work TP1 with branch 1 of
        ' type 4 holding the document. Version 1 of that branch contains structures 31 and 32.
        Dim oCache As DBProvider = StandInDatabase.Create("DBCache")
        StandInDatabase.Run(oCache, String.Join(vbLf, New String() {
            "INSERT INTO TIPOS_TP_RAMAS_IDIOMAS (Id_Tipo_Rama, Id_Idioma, Nombre) VALUES (4, 1, 'Arquitectura');"}))
        Dim sCache As String = Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb")
        Dim oDatabase As DBProvider = BaseEstructura()
        File.Copy(sCache, Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb"))
        StandInDatabase.Run(oDatabase, String.Join(vbLf, New String() {
            "UPDATE Documentos SET Id_Tipo_Rama = 4, Id_Tipo_Documento_Titulo = 5, Id_Visado_Tramite = 1, EnvioCompleto = 0 WHERE Id_Expediente = 1 AND Id_Documento = 1;",
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Orden, Envio_Completo, Importada_Version_Procedencia, Id_Estructura_Original, Fecha_Inicial) VALUES (30, 1, 1, NULL, 5, 'ENTREGA', 1, 0, 0, 30, '2026-02-01');",
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Estructura_Padre, Id_Documentacion, Id_Grupo_Documental, Id_Tipo_Estructura, Titulo, Orden, Envio_Completo, Importada_Version_Procedencia, Id_Estructura_Original, Fecha_Inicial) VALUES (31, 1, 1, 30, 100, 7, 2, 'Anexos', 1, 0, 0, 31, '2026-02-01');",
            "INSERT INTO Estructura_Documental (Id_Estructura, Id_Expediente, Id_Documento, Id_Estructura_Padre, Id_Documentacion, Id_Grupo_Documental, Id_Tipo_Estructura, Titulo, Orden, Envio_Completo, Importada_Version_Procedencia, Id_Estructura_Original, Fecha_Inicial) VALUES (32, 1, 1, 31, 100, 7, 4, 'anexo.pdf', 1, 0, 0, 32, '2026-02-01');",
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (10, 1, '12345678Z');",
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2) VALUES (10, 'Ana', 'Pena', 'Rios');",
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Colegiado_Actual, Id_Tipo_Colegiado) VALUES (123, 10, 123, 1);",
            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado, Porcentaje, Firma) VALUES (1, 1, 123, 100, 1);",
            "INSERT INTO Tipos_Documentos_Funciones_Colegiados (id_Funcion, Descripcion, Codigo) VALUES (1, 'Redactor', 'RED');",
            "INSERT INTO Documentos_Colegiados_Funciones (Id_Expediente, Id_Documento, Id_Colegiado, Id_Funcion, Fecha_Inicial) VALUES (1, 1, 123, 1, '2026-01-01');",
            "INSERT INTO TP_Trabajos_Profesionales (Id_Trabajo_Profesional, Codigo_Trabajo_Profesional) VALUES (1, 'TP1');",
            "INSERT INTO TP_Trabajos_Profesionales_Expedientes (Id_Trabajo_Profesional, Id_Expediente, Fecha_Inicial) VALUES (1, 1, '2026-01-01');",
            "INSERT INTO TP_Ramas (Id_Rama, Id_Trabajo_Profesional, Id_Tipo_Rama, Numero_Rama, Fecha_Inicial) VALUES (1, 1, 4, 1, '2026-01-01');",
            "INSERT INTO TP_Ramas_Documentos (Id_Rama, Id_Expediente, Id_Documento, Fecha_Inicial) VALUES (1, 1, 1, '2026-01-01');",
            "INSERT INTO TP_Versiones (Id_Trabajo_Profesional, Id_Version, Id_Rama, Version, Numero_Version, Sin_Efecto, Fecha_Inicial) VALUES (1, 1, 1, '1', 1, 0, '2026-01-01');",
            "INSERT INTO TP_Versiones_Estructura_Documental (Id_Version, Id_Estructura) VALUES (1, 31);",
            "INSERT INTO TP_Versiones_Estructura_Documental (Id_Version, Id_Estructura) VALUES (1, 32);"}))
        ' The screen reads the structure's traced columns (phases, original structures): the college's server traces them.
        Traza("1")
        ' The setting is switched on before the form is built and switched off in a Finally around
        ' Show. It is back to "0" even when loading fails, and before the tree is inspected.
        Using frm As New FormEstructuraDocumentalCompararVersiones(1, 1)
            Try
                Check.AreEqual(0, CerrandoMensajes(Sub() frm.Show()).Count, "loaded without errors")
            Finally
                Traza("0")
            End Try
            Dim oArbol As TreeView = Campo(Of TreeView)(frm, "TreeEstructura")
            Dim asNodos As New List(Of String)
            ' The recursive lambda is declared as Nothing first, so its body can call itself. Node
            ' texts are collected depth first, parent before children, over the whole tree.
            Dim oRecorrer As Action(Of TreeNodeCollection) = Nothing
            oRecorrer = Sub(oNodos)
                            For Each oNodo As TreeNode In oNodos
                                asNodos.Add(oNodo.Text)
                                oRecorrer(oNodo.Nodes)
                            Next
                        End Sub
            oRecorrer(oArbol.Nodes)
            ' The check looks only for the folder and file of the version's delivery. The message
            ' lists every node text, to show what the tree held when it fails.
            Check.IsTrue(asNodos.Contains("Anexos") AndAlso asNodos.Contains("anexo.pdf"), String.Join("|", asNodos))
        End Using
    End Sub

    ''' <summary>
    ''' FormABMDepartamentosSecre with stored ids that have a gap (departments 1 and 3): the new row that the grid's
    ''' RowInserting numbers takes the id after the highest, 4, not the row count plus one (3, department 3's).
    ''' </summary>
    <Test>
    Public Sub ABMDepartamentosNumbersANewRowAfterTheHighestId()
        ' BaseRegistro already stores department 1. Adding department 3, with both language names,
        ' leaves a gap at 2.
        StandInDatabase.Run(BaseRegistro(), String.Join(vbLf, New String() {
            "INSERT INTO TIPOS_SECRE_Empleados_Departamentos (Id_Departamento, Descripcion, Fecha_Inicial) VALUES (3, 'Archivo', '2020-01-01');",
            "INSERT INTO TIPOS_SECRE_Empleados_Departamentos_Idiomas (Id_Departamento, Id_Idioma, Nombre) VALUES (3, 1, 'Archivo');",
            "INSERT INTO TIPOS_SECRE_Empleados_Departamentos_Idiomas (Id_Departamento, Id_Idioma, Nombre) VALUES (3, 2, 'Arquivo');"}))
        Using frm As New FormABMDepartamentosSecre()
            Check.AreEqual(0, CerrandoMensajes(Sub() Disparar(frm, "Load", EventArgs.Empty)).Count, "loaded without errors")
            Dim oGrid As WinDataGrid = Campo(Of WinDataGrid)(frm, "GridDepartamento")
            Check.AreEqual(2, oGrid.Binder.RecordCount, "the two departments")
            ' With two records, the new row is number 3, which is also department 3's id. A row
            ' numbered by count plus one would clash.
            Dim iNueva As Integer = oGrid.Binder.RecordCount + 1
            ' RowInserting is raised on the grid with the new row's index, as the grid raises it
            ' when a row is added. The handler fills the id cell.
            CerrandoMensajes(Sub() Disparar(oGrid, "RowInserting", New Syncfusion.Windows.Forms.Grid.GridRowEventArgs(iNueva)))
            ' Column 1 of the new row must read 4, the highest stored id, 3, plus one.
            Check.AreEqual("4", oGrid(iNueva, 1).Text, "the new department's id")
        End Using
    End Sub

    ''' <summary>
    ''' FormDocumentacionFisica, Nuevo: a file queued while no kind is ticked yet (a new entry needs one only at Aceptar) is
    ''' taken off the list and the queue by Eliminar archivo, its question answered OK, with no other message.
    ''' </summary>
    <Test>
    Public Sub DocumentacionFisicaDropsAQueuedFileOfANewEntry()
        ' The cache as DocumentacionFisicaMovesAnEntryToAnotherKind has it (the client keeps what it read, test to test).
        Dim oCache As DBProvider = StandInDatabase.Create("DBCache")
        ' The cache rows are the same as in DocumentacionFisicaMovesAnEntryToAnotherKind: office
        ' 27, type 5 mapped to group 7, and kinds 100 and 101. The server gets only the expediente
        ' and its document, so the screen has no stored entries.
        StandInDatabase.Run(oCache, String.Join(vbLf, New String() {
            "INSERT INTO datos_entidades_colegios_delegaciones (codigo_delegacion, id_entidad_delegacion) VALUES ('LU', 27);",
            "INSERT INTO DATOS_ENTIDADES_Organismos (Id_Entidad, Nombre) VALUES (27, 'DELEGACION DE LUGO');",
            "INSERT INTO TIPOS_Documentos_Grupos_Documentales (Id_Tipo_Documento, Id_Grupo_Documental) VALUES (5, 7);",
            "INSERT INTO TIPOS_Grupos_Documentales_Documentacion (Id_Grupo_Documental, Id_Documentacion, Orden, Permite_Anexar_Archivos) VALUES (7, 100, '1', 1);",
            "INSERT INTO TIPOS_Grupos_Documentales_Documentacion (Id_Grupo_Documental, Id_Documentacion, Orden, Permite_Anexar_Archivos) VALUES (7, 101, '2', 1);",
            "INSERT INTO TIPOS_Documentacion_Idiomas (Id_Documentacion, Id_Idioma, Nombre) VALUES (100, 1, 'Planos en papel');",
            "INSERT INTO TIPOS_Documentacion_Idiomas (Id_Documentacion, Id_Idioma, Nombre) VALUES (101, 1, 'Memoria en papel');"}))
        Dim sCarpeta As String = CStr(AppDomain.CurrentDomain.GetData("DataDirectory"))
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        File.Copy(Path.Combine(sCarpeta, "Cache.mdb"), Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "Cache.mdb"))
        StandInDatabase.Run(oDatabase, String.Join(vbLf, New String() {
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (1, '2026/0001');",
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Tipo_Documento_Titulo, Titulo) VALUES (1, 1, 5, 'Proyecto básico');"}))
        ' A real file is written, so the queued path points at something that exists when the list
        ' is drawn.
        Dim sPlanos As String = Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), "planos.pdf")
        File.WriteAllText(sPlanos, "%PDF-1.4")
        Using frm As New FormDocumentacionFisica(1, 1, 5, "2026/0001")
            ' Messages from Show and Nuevo are closed but not counted. This test judges only the
            ' answer to Eliminar archivo.
            CerrandoMensajes(Sub() frm.Show())
            CerrandoMensajes(Sub() Disparar(Campo(Of WinButton)(frm, "btnNuevo"), "Click", EventArgs.Empty))
            ' The file as Archivo queues it (its dialog picks it): the queue and the list drawn from it.
            Dim oCodigo As Object = Campo(Of Object)(frm, "m_oMeFormCode")
            Dim oCola As New ArrayList From {sPlanos}
            ' The same ArrayList is kept in oCola. If the screen removes the path from the queue
            ' it was given, oCola shows it.
            oCodigo.GetType().GetField("m_oRutasArchivosSubir", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(oCodigo, oCola)
            ' The list is drawn from the queue with -1 and False. The ListView then has the one
            ' queued file at item 0, which is selected next.
            oCodigo.GetType().GetMethod("CargarListArchivos", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, New Object() {-1, False})
            Dim lvArchivos As ListView = Campo(Of ListView)(frm, "listViewArchivos")
            lvArchivos.Items(0).Selected = True
            Dim asMensajes As New List(Of String)
            Using oRespuesta As New Timer With {.Interval = 100}
                AddHandler oRespuesta.Tick, Sub()
                                                For Each frmAbierto As Form In Application.OpenForms
                                                    ' Only visible message forms are answered. Setting
                                                    ' DialogResult on a modal form closes it with that
                                                    ' result. The caption is recorded, not the body
                                                    ' text, and exactly one box is expected.
                                                    If TypeOf frmAbierto Is WinMsgForm AndAlso frmAbierto.Visible Then
                                                        asMensajes.Add(frmAbierto.Text)
                                                        frmAbierto.DialogResult = DialogResult.OK
                                                        Exit For
                                                    End If
                                                Next
                                            End Sub
                oRespuesta.Start()
                Disparar(Campo(Of WinButton)(frm, "btnEliminarArchivo"), "Click", EventArgs.Empty)
                GuiColores.Esperar()
            End Using
            Check.AreEqual(1, asMensajes.Count, "only the question: " & String.Join("|", asMensajes))
            ' Both counts must be zero: the list item is gone and the path is out of the shared
            ' queue.
            Check.AreEqual("0 0", Campo(Of ListView)(frm, "listViewArchivos").Items.Count & " " & oCola.Count, "the file off the list and the queue")
        End Using
    End Sub

    ''' <summary>A node of the document structure holding the given attributes (pairs of TipoAtributos and value), as its screen keeps them.</summary>
    Private Shared Function NodoConAtributos(ByVal sTexto As String, ByVal ParamArray aoAtributos() As Object) As TreeNode
        ' The arguments come in pairs: a TipoAtributos value, then its value. The Hashtable key is
        ' the boxed TipoAtributos itself, so lookups by the enum value find it. An odd count makes
        ' the last i+1 index past the array and throws. With no pairs the node gets an empty
        ' Hashtable as its Tag.
        Dim htAtributos As New Hashtable
        For i As Integer = 0 To aoAtributos.Length - 1 Step 2
            htAtributos(aoAtributos(i)) = New AtributoEstructuraDocumental With {.TipoDeAtributo = CType(aoAtributos(i), TipoAtributos), .Valor = aoAtributos(i + 1)}
        Next
        Return New TreeNode(sTexto) With {.Tag = htAtributos}
    End Function

    ''' <summary>
    ''' FormEstructuraDocumental: the XML sent for a file signed inside (TIPOFIRMA 2) whose signatures are known is well formed, with
    ''' its signed element once and a signer's name holding an ampersand.
    ''' </summary>
    <Test>
    Public Sub EstructuraDocumentalWritesTheXmlOfASignedFile()
        ' Every signature column holds text. The signer's name contains '&', which must be escaped
        ' in the XML for it to parse.
        Dim dtFirmas As New DataTable
        For Each sColumna As String In New String() {"IdEntidad", "CA", "NumeroSerie", "FechaFirma", "NifEnArchivo", "NombreEnArchivo", "NombreCaEnArchivo", "FechaInicioValidezCertificado", "FechaFinValidezCertificado"}
            dtFirmas.Columns.Add(sColumna)
        Next
        dtFirmas.Rows.Add("7", "4", "ABC", "2026-01-01", "12345678Z", "Pena & Rios SL", "FNMT", "2025-01-01", "2028-01-01")
        ' The node has signatures flagged "1", signed element 40, TipoFirma 2 and the signature
        ' table built above.
        Dim oNodo As TreeNode = NodoConAtributos("planos.pdf", TipoAtributos.FirmasDigitales, "1", TipoAtributos.ArchivoIdElementoFirmado, 40,
                                                 TipoAtributos.TipoFirma, 2, TipoAtributos.DatosFirmasArchivo, dtFirmas)
        ' GetUninitializedObject makes the screen code without running any constructor, so all its
        ' fields are Nothing or zero. GenerarXMLFichero must build the XML from the node alone.
        Dim oCodigo As Object = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FormEstructuraDocumentalCode))
        Dim sXml As String = CStr(GetType(FormEstructuraDocumentalCode).GetMethod("GenerarXMLFichero", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oCodigo, New Object() {oNodo}))
        Dim oXml As New System.Xml.XmlDocument
        ' LoadXml throws on text that is not well formed, so parsing is itself the check of the
        ' escaping.
        oXml.LoadXml(sXml)
        ' The expected value is the element id, then the row's nine values in column order joined
        ' by '$'. The ampersand reads back unescaped once parsed.
        Check.AreEqual("40 7$4$ABC$2026-01-01$12345678Z$Pena & Rios SL$FNMT$2025-01-01$2028-01-01", oXml.DocumentElement.GetAttribute("IDELEMENTOFIRMADO") & " " & oXml.DocumentElement.GetAttribute("FIRMASNUEVAS"))
    End Sub

    ''' <summary>
    ''' FormEstructuraDocumental: a file of a document that two members must sign, signed only by the second, is not signed by all.
    ''' </summary>
    <Test>
    Public Sub EstructuraDocumentalFindsAFileNotSignedByAllMembers()
        Dim dtFirmas As New DataTable
        dtFirmas.Columns.Add("IdEntidad", GetType(Integer))
        dtFirmas.Columns.Add("FechaFinValidezCertificado", GetType(Date))
        dtFirmas.Rows.Add(2, Date.Today.AddYears(2))
        ' The document node says entities 1 and 2 must sign. The only signature row is entity 2's,
        ' with a certificate valid for two more years, so member 1's signature is missing.
        Dim oDocumento As TreeNode = NodoConAtributos("Proyecto básico", TipoAtributos.TipoNodo, TipoNodo.Documento, TipoAtributos.EntidadesColegiadosFirmantes, New ArrayList From {1, 2})
        Dim oCarpeta As TreeNode = NodoConAtributos("Planos", TipoAtributos.TipoNodo, TipoNodo.Directorio)
        Dim oFichero As TreeNode = NodoConAtributos("planos.pdf", TipoAtributos.IdTipoTituloDocumento, 5, TipoAtributos.IdObjetoUnicoWorkflow, -1, TipoAtributos.DatosFirmasArchivo, dtFirmas)
        ' The file sits under a folder under the document, the nesting in which the file node is
        ' found below its document node.
        oDocumento.Nodes.Add(oCarpeta)
        oCarpeta.Nodes.Add(oFichero)
        Dim oCodigo As Object = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FormEstructuraDocumentalCode))
        ' The method is called with the file node and False, and must return False because entity
        ' 1 never signed.
        Dim bFirmado As Boolean = CBool(GetType(FormEstructuraDocumentalCode).GetMethod("bFicheroFirmadoPorTodosPorDentro", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oCodigo, New Object() {oFichero, False}))
        Check.AreEqual(False, bFirmado, "member 1 has not signed")
    End Sub

    ''' <summary>
    ''' FormEstructuraDocumental: a file whose signed element has a stored certificate, while the new certificates read are
    ''' another element's, keeps its stored signature (signed outside, with its data).
    ''' </summary>
    <Test>
    Public Sub EstructuraDocumentalKeepsTheStoredSignatureOfAFile()
        Dim dtActuales As New DataTable
        Dim dtNuevos As New DataTable
        For Each dtFirmas As DataTable In New DataTable() {dtActuales, dtNuevos}
            ' Both tables get the same twelve text columns. The rows below fill only the first
            ' three: element id, certificate id and name. The rest are DBNull.
            For Each sColumna As String In New String() {"idelementofirmado", "id_Certificado", "Nombre", "NombreCa", "NumeroSerie", "IdEntidad", "CA", "Nif", "FechaFirma", "NifEnArchivo", "NombreEnArchivo", "NombreCaEnArchivo"}
                dtFirmas.Columns.Add(sColumna)
            Next
        Next
        dtActuales.Rows.Add(40, 7, "Ana Pena Rios")
        dtNuevos.Rows.Add(41, 8, "Luis Sanz")
        Dim dtArchivo As New DataTable
        dtArchivo.Columns.Add("id_elemento_firmado", GetType(Integer))
        ' The file's signed element, 40, matches the current-signature row, not the new row, which
        ' is element 41.
        dtArchivo.Rows.Add(40)
        ' The node starts with no Tag. The method must create the attribute Hashtable, or the cast
        ' below yields Nothing and throws on indexing.
        Dim oNodo As New TreeNode("planos.pdf")
        Dim oCodigo As Object = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FormEstructuraDocumentalCode))
        GetType(FormEstructuraDocumentalCode).GetMethod("AnadirInformacionDeFirmaANodoArchivoDesdeBd", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oCodigo, New Object() {oNodo, dtArchivo.DefaultView(0), dtActuales, dtNuevos})
        Dim htAtributos As Hashtable = CType(oNodo.Tag, Hashtable)
        Dim dtDatos As DataTable = CType(CType(htAtributos(TipoAtributos.DatosFirmasArchivo), AtributoEstructuraDocumental).Valor, DataTable)
        ' TipoFirma must be 1, and the file's signature data must hold only the stored row's name.
        ' The expected string has no 'no data' and no second name joined by '|'.
        Check.AreEqual("1 Ana Pena Rios", CStr(CType(htAtributos(TipoAtributos.TipoFirma), AtributoEstructuraDocumental).Valor) & " " & If(dtDatos Is Nothing, "no data", String.Join("|", dtDatos.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Nombre"))))))
    End Sub

    ''' <summary>
    ''' FormEstructuraDocumental: outside TorneRa a user with no rights gets neither the undo-retention nor the delete-delivery item;
    ''' in TorneRa, with no rights loaded, the menu is built with its file items.
    ''' </summary>
    <Test>
    Public Sub EstructuraDocumentalMenuOffersTheDeliveryItemsOnlyWithTheirRights()
        ' A Permisos made without its constructor gets a private flag list with one False entry.
        ' It is installed outside TorneRa. In TorneRa, PermisosUsuario is Nothing, so the menu is
        ' built with no permissions object at all.
        Dim oPermisos As Object = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(SolteVan.EvlaRex.Seguridad.Permisos))
        GetType(SolteVan.EvlaRex.Seguridad.Permisos).GetField("m_bPermisos", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(oPermisos, New ArrayList From {False})
        Dim bTornera As Boolean = SolteVan.ComponentesDeServidor.Constantes.TORNERA
        Dim oGuardados As SolteVan.EvlaRex.Seguridad.Permisos = SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario
        Try
            For Each bEnTornera As Boolean In New Boolean() {False, True}
                SolteVan.ComponentesDeServidor.Constantes.TORNERA = bEnTornera
                SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario = If(bEnTornera, Nothing, CType(oPermisos, SolteVan.EvlaRex.Seguridad.Permisos))
                ' Form and code are both made without constructors, and the code's m_frm points at
                ' the form. BuildContextMenu must create its menu items with nothing else
                ' initialised.
                Dim frm As FormEstructuraDocumental = CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FormEstructuraDocumental)), FormEstructuraDocumental)
                Dim oCodigo As Object = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FormEstructuraDocumentalCode))
                GetType(FormEstructuraDocumentalCode).GetField("m_frm", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(oCodigo, frm)
                GetType(FormEstructuraDocumentalCode).GetMethod("BuildContextMenu", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oCodigo, Nothing)
                ' For each mode the add-file item exists exactly when TORNERA is on, while
                ' undo-retention and delete-delivery are absent both times.
                Check.AreEqual(bEnTornera & " False False", (frm.m_MenuAniadirFichero IsNot Nothing) & " " & (frm.m_MenuDeshacerRetencion IsNot Nothing) & " " & (frm.m_MenuBorrarEntrega IsNot Nothing), "TorneRa " & bEnTornera)
            Next
        Finally
            ' Both shared values are put back even if a Check fails, so later tests see the
            ' original TORNERA and permissions.
            SolteVan.ComponentesDeServidor.Constantes.TORNERA = bTornera
            SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario = oGuardados
        End Try
    End Sub

    ''' <summary>
    ''' FormEstructuraDocumental: listed with invalid paths painted, a file whose path is invalid shows in red in the
    ''' detail list, over the color its node keeps.
    ''' </summary>
    <Test>
    Public Sub EstructuraDocumentalListsAFileOfAnInvalidPathInRed()
        ' The form is made without its constructor, so both list views are supplied by hand. The
        ' detail list is given three columns before items are added.
        Dim frm As FormEstructuraDocumental = CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FormEstructuraDocumental)), FormEstructuraDocumental)
        frm.listViewDetalles = New WinListView
        ' ListViewModoArchivos is set through reflection, public or not, with its own WinListView,
        ' separate from the detail list.
        GetType(FormEstructuraDocumental).GetProperty("ListViewModoArchivos", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(frm, New WinListView, Nothing)
        For i As Integer = 1 To 3
            frm.listViewDetalles.Columns.Add("Columna " & i)
        Next
        Dim oCodigo As Object = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FormEstructuraDocumentalCode))
        GetType(FormEstructuraDocumentalCode).GetField("m_frm", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(oCodigo, frm)
        ' The node is a file with an invalid path and a stored black fore color. The item must
        ' still come out red, so the invalid-path color takes precedence.
        Dim oNodo As TreeNode = NodoConAtributos("planos.pdf", TipoAtributos.TipoNodo, TipoNodo.Fichero, TipoAtributos.ArchivoRutaInvalida, True, TipoAtributos.ForeColor, System.Drawing.Color.Black)
        ' GetMethod is given the (TreeNode, Boolean) parameter types, so that overload is invoked,
        ' with the file node and True for painting invalid paths.
        GetType(FormEstructuraDocumentalCode).GetMethod("MostrarHijosEnListView", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(TreeNode), GetType(Boolean)}, Nothing).Invoke(oCodigo, New Object() {oNodo, True})
        Check.AreEqual(System.Drawing.Color.Red, frm.listViewDetalles.Items(0).ForeColor, "the file of an invalid path")
    End Sub

    ''' <summary>The types of a folder (group 7, documentation 100) whose files must be signed, with the functions' signing rows.</summary>
    Private Shared Function TiposDeCarpeta(ByVal ParamArray aiFuncionFirma() As Integer) As DataSet
        ' Builds the three type tables a folder of group 7 and documentation 100 needs, with
        ' unsigned files not allowed and no signature policy. The arguments come in pairs,
        ' function id then its Firma value. Each pair adds one function row and one name row. For
        ' example, (30, NoPuede) gives function row (7, 100, 30, NoPuede, 0) with Fecha_final
        ' DBNull, and name row (30, "Funcion 30", "F30"). An odd count reads past the array and
        ' throws.
        Dim dSetTipos As New DataSet
        Dim dtDocumentacion As DataTable = dSetTipos.Tables.Add("Tipos_Grupos_Documentales_Documentacion")
        For Each sColumna As String In New String() {"Id_Grupo_Documental", "Id_Documentacion", "Permitir_Archivos_No_Firmados", "Necesita_Cumplir_Politica_Firma"}
            dtDocumentacion.Columns.Add(sColumna, GetType(Integer))
        Next
        dtDocumentacion.Rows.Add(7, 100, 0, 0)
        Dim dtFunciones As DataTable = dSetTipos.Tables.Add("Tipos_Grupos_Documentales_Documentacion_Funciones")
        For Each sColumna As String In New String() {"Id_Grupo_Documental", "Id_Documentacion", "Id_Funcion", "Firma", "aplicacion_modificados"}
            dtFunciones.Columns.Add(sColumna, GetType(Integer))
        Next
        dtFunciones.Columns.Add("Fecha_final", GetType(Date))
        Dim dtNombres As DataTable = dSetTipos.Tables.Add("Tipos_Documentos_Funciones_Colegiados")
        ' The name table's id column is named with the table prefix and a dot, as a single column
        ' name, so code reading that qualified name finds it.
        dtNombres.Columns.Add("Tipos_Documentos_Funciones_Colegiados.Id_Funcion", GetType(Integer))
        dtNombres.Columns.Add("Nombre")
        dtNombres.Columns.Add("Codigo")
        For i As Integer = 0 To aiFuncionFirma.Length - 1 Step 2
            dtFunciones.Rows.Add(7, 100, aiFuncionFirma(i), aiFuncionFirma(i + 1), 0)
            dtNombres.Rows.Add(aiFuncionFirma(i), "Funcion " & aiFuncionFirma(i), "F" & aiFuncionFirma(i))
        Next
        Return dSetTipos
    End Function

    ''' <summary>The structure's screen code over a screen holding only the types given.</summary>
    Private Shared Function CodigoConTipos(ByVal dSetTipos As DataSet) As Object
        ' The form is made without its constructor and holds only the given types in m_dSetTipos.
        ' The returned code object reaches them through m_frm.
        Dim frm As FormEstructuraDocumental = CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FormEstructuraDocumental)), FormEstructuraDocumental)
        frm.m_dSetTipos = dSetTipos
        Dim oCodigo As Object = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FormEstructuraDocumentalCode))
        GetType(FormEstructuraDocumentalCode).GetField("m_frm", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(oCodigo, frm)
        Return oCodigo
    End Function

    ''' <summary>
    ''' FormEstructuraDocumental, Firmar: a file of a new-model folder whose function the signing agent holds, where the
    ''' function's row says it may not sign, is listed unsigned as the agent lacking the required function.
    ''' </summary>
    <Test>
    Public Sub EstructuraDocumentalGivesAFileItsAgentMayNotSignTheReason()
        ' The agent holds function 30, and folder 7/100's row for function 30 says NoPuede. The
        ' folder is a new-model one of group 7, with file 40 of documentation 100.
        StandInDatabase.Create("DBCentral")
        Dim oCodigo As Object = CodigoConTipos(TiposDeCarpeta(30, SolteVan.ComponentesDeServidor.Constantes.TiposRequerimientosFirmaAchivosFuncion.NoPuede))
        Dim oCarpeta As TreeNode = NodoConAtributos("Planos", TipoAtributos.TipoNodo, TipoNodo.Directorio, TipoAtributos.EstructuraIdGrupoDocumental, New Generic.ServiceComponents.Number(7), TipoAtributos.DocumentoNuevoModelo, True)
        Dim oFichero As TreeNode = NodoConAtributos("planos.pdf", TipoAtributos.TipoNodo, TipoNodo.Archivo, TipoAtributos.EstructuraIdDocumentacion, 100, TipoAtributos.ArchivoIdArchivo, 40)
        oCarpeta.Nodes.Add(oFichero)
        Dim dSetFunciones As New DataSet
        dSetFunciones.Tables.Add("FuncionesColegiado").Columns.Add("Id_Funcion", GetType(Integer))
        dSetFunciones.Tables("FuncionesColegiado").Rows.Add(30)
        Dim dtArchivos As New DataTable
        dtArchivos.Columns.Add("Id_Archivo", GetType(Integer))
        For Each sColumna As String In New String() {"Ruta", "Carpeta", "Archivo", "Valor_Firmar", "Valor_Firmar_Mostrar"}
            dtArchivos.Columns.Add(sColumna)
        Next
        dtArchivos.Columns.Add("Resultado_firma", GetType(Integer))
        Dim aoArgumentos() As Object = {oFichero, 7, dSetFunciones, dtArchivos}
        ' Reflection copies ByRef results back into the argument array. So the table is read from
        ' aoArgumentos(3) afterwards, in case the method hands back a different one.
        GetType(FormEstructuraDocumentalCode).GetMethod("GetArchivosAFirmar", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oCodigo, aoArgumentos)
        dtArchivos = CType(aoArgumentos(3), DataTable)
        ' The file's row must have Valor_Firmar "0" and the result code AgenteSinFuncionRequerida,
        ' as an integer.
        Check.AreEqual("0 " & CInt(SolteVan.ComponentesDeServidor.Constantes.TiposResultadosFirma.AgenteSinFuncionRequerida), dtArchivos.Rows(0)("Valor_Firmar") & " " & dtArchivos.Rows(0)("Resultado_firma"))
    End Sub

    ''' <summary>
    ''' FormEstructuraDocumental, Envío completo's check of the functions' signatures: a file that lacks the signature of a
    ''' mandatory function fails, though an optional function is signed, whichever of the two rows comes first.
    ''' </summary>
    <Test>
    Public Sub EstructuraDocumentalFailsAFileWithoutItsMandatorySignature()
        Dim iObligatoria As Integer = SolteVan.ComponentesDeServidor.Constantes.TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria
        Dim iOpcional As Integer = SolteVan.ComponentesDeServidor.Constantes.TiposRequerimientosFirmaAchivosFuncion.Puede
        ' Both orders of the same two function rows are tried: function 1 mandatory and function 2
        ' optional, first one way and then the other. The result must not depend on which row the
        ' check meets first.
        For Each aiFilas As Integer() In New Integer()() {New Integer() {1, iObligatoria, 2, iOpcional}, New Integer() {2, iOpcional, 1, iObligatoria}}
            Dim oCodigo As Object = CodigoConTipos(TiposDeCarpeta(aiFilas))
            Dim dSet As New DataSet
            Dim dtFirmas As DataTable = dSet.Tables.Add("Firmas")
            For Each sColumna As String In New String() {"Id_Tipo_Estructura", "Id_Estructura", "Id_Estructura_Padre", "Id_Grupo_Documental", "Id_Documentacion", "Permitir_Archivos_No_Firmados", "Id_Archivo", "Id_Entidad", "Id_Entidad_Certificadora", "Id_Funcion", "Firma", "aplicacion_modificados"}
                dtFirmas.Columns.Add(sColumna, GetType(Integer))
            Next
            dtFirmas.Columns.Add("nif_en_archivo")
            dtFirmas.Columns.Add("Fecha_Fin_Validez_Certificado", GetType(Date))
            dtFirmas.Columns.Add("Titulo")
            ' The folder's rows, one per function in the order given, and its file, signed by the optional function's member.
            For i As Integer = 0 To aiFilas.Length - 1 Step 2
                ' One folder row (type 2, id 10, group 7, documentation 100, unsigned files not
                ' allowed) per function pair, each with that function and its Firma value.
                dtFirmas.Rows.Add(2, 10, DBNull.Value, 7, 100, 0, DBNull.Value, DBNull.Value, DBNull.Value, aiFilas(i), aiFilas(i + 1), 0, DBNull.Value, DBNull.Value, "Planos")
            Next
            ' The file row (id 20 under folder 10, file 40) is signed only by entity 8, with a
            ' certificate valid for two more years. Its NIF matches entity 8's row in Colegiados.
            dtFirmas.Rows.Add(5, 20, 10, DBNull.Value, DBNull.Value, DBNull.Value, 40, 8, 2, DBNull.Value, DBNull.Value, DBNull.Value, "22222222B", Date.Today.AddYears(2), "planos.pdf")
            For Each sTabla As String In New String() {"Colegiados", "Profesionales", "Encargantes"}
                Dim dtAgentes As DataTable = dSet.Tables.Add(sTabla)
                dtAgentes.Columns.Add("firma", GetType(Integer))
                dtAgentes.Columns.Add("Id_Entidad", GetType(Integer))
                dtAgentes.Columns.Add("Ids_Funciones")
                dtAgentes.Columns.Add("nif")
            Next
            ' Entity 7 holds function 1, the mandatory one, and entity 8 holds function 2. Only
            ' entity 8 has signed, so the mandatory signature is missing.
            dSet.Tables("Colegiados").Rows.Add(1, 7, "1", "11111111A")
            dSet.Tables("Colegiados").Rows.Add(1, 8, "2", "22222222B")
            ' The arguments are the dataset, the folder ids to check ({10}), a ByRef slot for the
            ' failures table (Nothing going in), False, the Registro procedure type and now.
            Dim aoArgumentos() As Object = {dSet, New ArrayList From {10}, Nothing, False, SolteVan.ComponentesDeServidor.Constantes.tiposTramite.Registro, Date.Now}
            Dim bFirmado As Boolean = CBool(GetType(FormEstructuraDocumentalCode).GetMethod("ComprobarCondicionesFirmaFunciones", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oCodigo, aoArgumentos))
            ' For both orders the check must fail, and the failures table written back into slot 2
            ' must hold exactly one row: the file lacking function 1.
            Check.AreEqual("False 1", bFirmado & " " & CType(aoArgumentos(2), DataTable).Rows.Count, "rows " & String.Join(",", aiFilas))
        Next
    End Sub

    ''' <summary>
    ''' FormEstructuraDocumental, Firmar on a folder of TorneRa's structure with the member's certificate on the token: the
    ''' token's PIN (TokenPIN) asked and given, the folder's file is signed.
    ''' </summary>
    <Test>
    Public Sub EstructuraDocumentalSignsWithTheTokensCertificateOnceItsPinIsGiven()
        ' Part021ArchivoTests.EnTorneRa is handed the test body as a delegate and runs it, so the
        ' body is a public shared method that other test classes can hand over too.
        Part021ArchivoTests.EnTorneRa(AddressOf FirmaConElToken)
    End Sub

    Public Shared Sub FirmaConElToken()
        ' The whole test runs inside the Using of the window Part021ArchivoTests.Ventana returns,
        ' so that window is disposed at the end whether the checks pass or not.
        Using frm As SolteVan.TorneRa.Aplicacion4.MDI = Part021ArchivoTests.Ventana()
            Part021ArchivoTests.ArquitectoEncarganteYExpediente()
            Dim oDb As DBProvider = Database.Item("DBCentral")
            ' The member's entity is read back by member id 1234, which the setup call above
            ' stored, so the owner and certificate rows can refer to it.
            Dim iArquitecta As Integer = CInt(oDb.GetScalarFromQuery(oDb.NewCommand("SELECT id_entidad FROM ARQ_Colegiados WHERE id_colegiado = 1234")))
            ' The member's certificate (the college's authority) in the user's store and on the token.
            Dim oCert As Security.Cryptography.X509Certificates.X509Certificate2 = Part021MenusTests.EnAlmacen("CN=BERTA LOIS MATO, SERIALNUMBER=32000222T", 7302, "CN=COLEXIO ARQUITECTOS GALICIA-CA, O=COLEXIO ARQUITECTOS GALICIA", True)
            ' The owner, the digital document's delivery, its folder and its PDF, as saving leaves them.
            StandInDatabase.Run(oDb, "INSERT INTO ARQ_Autorizados (id_entidad, id_colegiado, EsPropietario) VALUES (" & iArquitecta & ", 1234, 1);" & vbLf &
                "INSERT INTO CARPETAS (Id_Expediente, Id_Carpeta) VALUES (5, 1);" & vbLf &
                "UPDATE Documentos SET Id_Carpeta = 1, EnvioCompleto = 0, Id_Tipo_Trabajo = 1, Id_Tratamiento_Formato = 2 WHERE Id_Expediente = 5;" & vbLf &
                "UPDATE Documentos_Colegiados SET Firma = 1, Porcentaje = 100 WHERE Id_Expediente = 5;" & vbLf &
                "INSERT INTO Documentos_Colegiados_Funciones (Id_Expediente, Id_Documento, Id_Colegiado, Id_Funcion, Fecha_Inicial) VALUES (5, 1, 1234, 30, '2024-03-01 09:00:00');" & vbLf &
                "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Tipo_Estructura, Titulo, Envio_Completo) VALUES (5, 1, 1, 5, 'ENTREGA', 0);" & vbLf &
                "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Envio_Completo, Id_Documentacion, Id_Grupo_Documental) VALUES (5, 1, 2, 1, 2, 'Memoria', 0, 1, 205);" & vbLf &
                "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Envio_Completo, Id_Documentacion, Id_Grupo_Documental) VALUES (5, 1, 3, 2, 4, 'memoria.pdf', 0, 1, 205);" & vbLf &
                "INSERT INTO Archivos (Id_Archivo, Ruta, Id_Estado_Informatico, Id_Tipo_Archivo) VALUES (1, '2400005\1\memoria.pdf', 0, 1);" & vbLf &
                "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo) VALUES (3, 1);" & vbLf &
                "INSERT INTO Certificados (Id_Certificado, Id_Entidad, Numero_Serie, Id_Autoridad_Certificacion) VALUES (1, " & iArquitecta & ", '" & oCert.SerialNumber & "', 1);" & vbLf)
            ' The PDF goes under RemoteDocStructPath at 2400005\1\memoria.pdf, the relative Ruta
            ' of Archivos row 1, so the screen finds the file it signs.
            Dim sFichero As String = Path.Combine(Configuration.ConfigurationManager.AppSettings("RemoteDocStructPath"), "2400005", "1", "memoria.pdf")
            Directory.CreateDirectory(Path.GetDirectoryName(sFichero))
            ' iTextSharp writes a one-page A4 PDF with one paragraph. The FileStream stays open
            ' until the document is closed, then the Using disposes it.
            Using fs As New FileStream(sFichero, FileMode.Create)
                Dim oPdf As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4)
                iTextSharp.text.pdf.PdfWriter.GetInstance(oPdf, fs)
                oPdf.Open()
                oPdf.Add(New iTextSharp.text.Paragraph("Memoria"))
                oPdf.Close()
            End Using
            Dim oConfiguracionCE2 As New Part001Tests()   ' CE2's configuration, which signing reads
            ' The start panel's recent document opens the case file's structure.
            Dim oMDI As Object = GetType(SolteVan.TorneRa.Aplicacion4.MDI).GetField("m_oMDI", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
            oMDI.GetType().GetMethod("MuestraPanelInicioExploradorTrasEnviarRecibir", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oMDI, Nothing)
            GuiColores.Esperar()
            ' Single throws unless exactly one PanelInicio is among the window's controls. Its
            ' first recent document is selected and Control.OnClick is invoked to open it.
            Dim oLista As ListView = Campo(Of ListView)(frm.Controls.OfType(Of SolteVan.TorneRa.Aplicacion4.PanelInicio)().Single(), "WinListViewDocumentos")
            oLista.Items(0).Selected = True
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oLista, New Object() {EventArgs.Empty})
            GuiColores.Esperar()
            ' Single also demands exactly one tab, which must be the structure screen opened by
            ' that click.
            Dim frmEstructura As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental = DirectCast(Part021ArchivoTests.Pestanias(frm).Single(), SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental)
            ' The root is selected and then its first child, the document, with GuiColores.Esperar
            ' after each selection, before any folder is looked for.
            frmEstructura.treeEstructura.SelectedNode = frmEstructura.treeEstructura.Nodes(0)
            GuiColores.Esperar()
            Dim oDocumento As TreeNode = frmEstructura.treeEstructura.Nodes(0).Nodes(0)
            frmEstructura.treeEstructura.SelectedNode = oDocumento
            GuiColores.Esperar()
            ' Firmar on the folder Memoria, the member's certificate chosen and the token's PIN given.
            oDocumento.ExpandAll()
            Dim oMemoria As TreeNode = oDocumento
            ' The walk goes to a node's first child if it has any, otherwise to its next sibling,
            ' and never back up. So Memoria must lie on that path. Otherwise NextNode becomes
            ' Nothing and reading its Text throws.
            While oMemoria.Text <> "Memoria"
                oMemoria = If(oMemoria.Nodes.Count > 0, oMemoria.Nodes(0), oMemoria.NextNode)
            End While
            frmEstructura.treeEstructura.SelectedNode = oMemoria
            GuiColores.Esperar()
            Dim frmCertificados As Form = Nothing
            Dim bPin As Boolean = False
            Try
                Using oFirma As New Timer With {.Interval = 200}
                    AddHandler oFirma.Tick, Sub()
                                                ' Each 200 ms tick takes the last open modal form
                                                ' that is not a message box. The certificate chooser
                                                ' gets the member's certificate picked, the first
                                                ' input box gets the PIN, and any other modal form
                                                ' is closed.
                                                Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) o.Modal AndAlso Not TypeOf o Is WinMsgForm)
                                                If TypeOf f Is SolteVan.EvlaRex.Seguridad.FormCertificadosCliente Then
                                                    frmCertificados = f
                                                    Part021MenusTests.Elegir(f, oCert)
                                                ElseIf TypeOf f Is SolteVan.EvlaRex.FormInputBox Then
                                                    If Not bPin Then
                                                        bPin = True
                                                        f.Controls.Find("TextBoxRespuesta", True)(0).Text = "0000"
                                                        Dim oAceptar As Button = DirectCast(f.Controls.Find("WinButtonAceptar", True)(0), Button)
                                                        ' BeginInvoke queues the click, so Aceptar runs
                                                        ' after this tick handler returns and not inside it.
                                                        ' bPin keeps a second input box from being answered.
                                                        oAceptar.BeginInvoke(New MethodInvoker(AddressOf oAceptar.PerformClick))
                                                    End If
                                                ElseIf f IsNot Nothing Then
                                                    f.Close()
                                                End If
                                            End Sub
                    oFirma.Start()
                    ' The Firmar handler is called directly while the timer answers its dialogs.
                    ' The Using stops the timer once the handler returns.
                    frmEstructura.m_MenuFirmar_Click(Nothing, EventArgs.Empty)
                End Using
            Finally
                ' Runs even when signing fails. frmCertificados is Nothing if the chooser never
                ' opened. The certificate leaves the user's store in every case.
                Part021MenusTests.SinRefresco(frmCertificados)
                Part021MenusTests.FueraDelAlmacen(oCert)
            End Try
            ' bPin shows the PIN box was reached. Each failure message includes the messages
            ' Part021ArchivoTests gathered, for diagnosis.
            Check.IsTrue(bPin, "the token's PIN asked: " & Part021ArchivoTests.s_sMensajes)
            ' The written PDF must carry exactly one certificate, read back by CE2's
            ' ObtenerCertificadosDocumento with False as its second argument.
            Check.AreEqual(1, New AldeVex.CEv2.CE2().ObtenerCertificadosDocumento(sFichero, False).Count, "the file signed: " & Part021ArchivoTests.s_sMensajes)
        End Using
    End Sub

End Class

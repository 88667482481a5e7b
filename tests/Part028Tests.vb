' Tests of the ColasTrabajo screens, each run against a fresh DBCentral database that NuevaBase
' builds and seeds. The database holds the SGC type tables, one delegation and the user ana with
' entity 7. Each form is driven through its named controls, found with Campo, or by invoking its
' non-public handlers through reflection. Any step that can raise a WinMsgForm runs inside
' Mensajes, whose timer answers each box Yes and counts it, so a test can assert how many messages
' appeared. Results are then read back from the same database with Valor.
Imports System.Reflection
Imports Generic.Databases
Imports Gui.Forms
Imports SolteVan.EvlaRex.ColasTrabajo

''' <summary>
''' 028 SolteVan.EvlaRex.ColasTrabajo: a quality-system incidence (FormGCEdicion) saved, refused without its
''' required data, and closed, on the server's database stand-in.
''' </summary>
Public Class Part028Tests

    ''' <summary>
    ''' GuiColores.Cargar runs once, before the first instance of the class is created, so every
    ''' test finds it already done.
    ''' </summary>
    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>
    ''' Controls.Find searches the whole control tree because its second argument is True, and the
    ''' first match is taken. An unknown name leaves an empty array, so the index throws; a control
    ''' of another type makes DirectCast throw.
    ''' </summary>
    Private Shared Function Campo(Of T As Control)(ByVal frm As Form, ByVal sNombre As String) As T
        Return DirectCast(frm.Controls.Find(sNombre, True)(0), T)
    End Function

    Private Shared Function NuevaBase() As DBProvider
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        Dim sTipos As New Text.StringBuilder
        ' Each of the six Tipos_SGC_ tables gets rows 1 to 3 with the value 1 in the second
        ' column. For example, Tipos_SGC_Estados gets (3, 1, 'Estados 3'). These ids are the ones
        ' that Alta's combo values (2, 1, 3) and the later state checks (1 and 3) point at.
        For Each sTabla As String In {"Estados", "Estados_Resolucion", "Deteccion", "Ambitos", "Prioridades", "Procesos"}
            For i As Integer = 1 To 3
                ' No column list is given, so the values fill the table's columns in their
                ' declared order.
                sTipos.Append("INSERT INTO Tipos_SGC_" & sTabla & " VALUES (" & i & ", 1, '" & sTabla & " " & i & "');" & vbLf)
            Next
        Next
        ' The type rows, delegation 1 and user ana all go in one batch. Ana is linked to entity 7
        ' and to that delegation.
        StandInDatabase.Run(oDatabase, sTipos.ToString() &
            "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion) VALUES (1, 'D1');" & vbLf &
            "INSERT INTO SEG_Usuarios (Id_Nombre_Usuario, Id_Entidad, Activo, Id_Entidad_Delegacion) VALUES ('ana', 7, 1, 1);" & vbLf)
        ' The connected user and its entity id "7" are set for the forms to read. The tests later
        ' expect 7 as the responsible user of an incidence and as the creator of a task.
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "ana"
        SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario = "7"
        Return oDatabase
    End Function

    ''' <summary>
    ''' The scalar comes back as Object, so callers convert it with CInt or CStr, or test it with
    ''' IsDBNull.
    ''' </summary>
    Private Shared Function Valor(ByVal oDatabase As DBProvider, ByVal sQuery As String) As Object
        Using dbCmd As IDbCommand = oDatabase.NewCommand(sQuery)
            Return oDatabase.GetScalarFromQuery(dbCmd)
        End Using
    End Function

    ''' <summary>Runs the action with the form shown; every message box is answered Yes and counted.</summary>
    Private Shared Function Mensajes(ByVal frm As Form, ByVal oAccion As Action) As Integer
        Dim iMensajes As Integer
        ' The timer checks the open forms every 100 ms while the action and GuiColores.Esperar
        ' run. Disposing it at the end of the Using stops it from firing into later tests.
        Using oRespuesta As New Timer With {.Interval = 100}
            AddHandler oRespuesta.Tick, Sub()
                                            For Each frmAbierto As Form In Application.OpenForms
                                                ' Each tick handles at most one message box because
                                                ' of Exit For, so several boxes take several ticks.
                                                If TypeOf frmAbierto Is WinMsgForm Then
                                                    iMensajes += 1
                                                    ' The box is given Yes as its DialogResult, which is
                                                    ' how questions such as Cerrar's confirmation are
                                                    ' accepted.
                                                    frmAbierto.DialogResult = DialogResult.Yes
                                                    Exit For
                                                End If
                                            Next
                                        End Sub
            oRespuesta.Start()
            ' The action runs first, then Esperar, so boxes raised while the action runs are seen
            ' by the timer.
            oAccion()
            GuiColores.Esperar()
        End Using
        ' The count is what the tests assert: 0 means nothing was shown.
        Return iMensajes
    End Function

    ''' <summary>Opens a new incidence, gives it detection type, scope and a description (blank: none) and accepts.</summary>
    Private Shared Function Alta(ByVal frm As FormGCEdicion, ByVal sDescripcion As String, Optional ByVal sCodigo As String = Nothing) As Integer
        ' The form is shown and allowed to finish loading before its fields are set, so the form's
        ' own load does not overwrite the values typed below.
        frm.Show()
        GuiColores.Esperar()
        ' The code is typed only when one is given; otherwise the box keeps whatever the form put
        ' there.
        If sCodigo IsNot Nothing Then Campo(Of WinTextBox)(frm, "TextBoxCodigoIncidencia").Text = sCodigo
        ' Detection 2, scope 1 and process 3 are rows that NuevaBase seeded in
        ' Tipos_SGC_Deteccion, Tipos_SGC_Ambitos and Tipos_SGC_Procesos.
        Campo(Of WinComboBox)(frm, "comboTipoDeteccion").SelectedValue = 2
        Campo(Of WinComboBox)(frm, "comboAmbito").SelectedValue = 1
        Campo(Of WinComboBox)(frm, "comboProcesos").SelectedValue = 3
        Campo(Of WinTextBox)(frm, "textboxDescripcion").Text = sDescripcion
        ' Accepting runs inside Mensajes, so the return value is the number of boxes that
        ' appeared. A full incidence gives 0; a blank description gives 1.
        Return Mensajes(frm, Sub() Campo(Of WinButton)(frm, "WinButtonAceptar").PerformClick())
    End Function

    ''' <summary>A new incidence is saved under the code typed in, with the defaults, its opening user among the responsible ones, and then closed.</summary>
    <Test>
    Public Sub IncidenciaIsSavedAndClosed()
        Dim oDatabase As DBProvider = NuevaBase()
        Using frm As New FormGCEdicion()
            Check.AreEqual(0, Alta(frm, "Plano sin firmar", "25"), "no message")
            Check.AreEqual(25, frm.IdGC, "the code typed in")
            Check.AreEqual("Plano sin firmar", CStr(Valor(oDatabase, "SELECT Descripcion FROM SGC_Incidencias WHERE Id_Incidencia = 25")))
            ' State 1 is the first seeded row of Tipos_SGC_Estados.
            Check.AreEqual(1, CInt(Valor(oDatabase, "SELECT Id_Estado FROM SGC_Incidencias WHERE Id_Incidencia = 25")), "default state")
            Check.AreEqual(7, CInt(Valor(oDatabase, "SELECT Id_Usuario FROM SGC_Incidencias_Usuarios WHERE Id_Incidencia = 25")), "responsible")
            ' The context menu's Cerrar, answered Yes.
            Dim oCerrar As MethodInfo = GetType(FormGCEdicion).GetMethod("Cerrar", BindingFlags.Instance Or BindingFlags.NonPublic)
            ' Cerrar is an event handler, so it is invoked with a sender and EventArgs.Empty. Its
            ' single question is answered Yes.
            Check.AreEqual(1, Mensajes(frm, Sub() oCerrar.Invoke(frm, New Object() {frm, EventArgs.Empty})), "asked")
            frm.Close()
        End Using
        ' After Cerrar the stored state is 3, the last seeded state, and Fecha_Fin is filled in.
        Check.AreEqual(3, CInt(Valor(oDatabase, "SELECT Id_Estado FROM SGC_Incidencias WHERE Id_Incidencia = 25")), "closed")
        Check.IsTrue(Not IsDBNull(Valor(oDatabase, "SELECT Fecha_Fin FROM SGC_Incidencias WHERE Id_Incidencia = 25")), "end date set")
    End Sub

    ''' <summary>The states queue lists the documents whose open state is the one picked.</summary>
    <Test>
    Public Sub ColaEstadosListsTheDocumentsInTheState()
        Dim oDatabase As DBProvider = NuevaBase()
        ' Today at 10:00, written as yyyy-MM-dd text for the SQL literals below.
        Dim sHoy As String = Date.Today.ToString("yyyy-MM-dd") & " 10:00:00"
        ' Document 71 is open in state 4. Document 72 has left state 4 because Fecha_Final is set,
        ' and is open in state 5. Document 73 is open in state 5. So state 5 should list 2
        ' documents and state 4 should list 1.
        StandInDatabase.Run(oDatabase,
            "INSERT INTO TIPOS_ESTADOS_DOCUMENTO (Id_Estado_Documento, Descripcion) VALUES (4, 'Sellado');" & vbLf &
            "INSERT INTO TIPOS_ESTADOS_DOCUMENTO (Id_Estado_Documento, Descripcion) VALUES (5, 'Retirado');" & vbLf &
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (40, 'E40');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow, Titulo) VALUES (40, 1, 71, 'Proyecto');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow, Titulo) VALUES (40, 2, 72, 'Anexo');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow, Titulo) VALUES (40, 3, 73, 'Final');" & vbLf &
            "INSERT INTO ESTADOS_DOCUMENTOS (Id_Estado_Documento, Id_Objeto_Unico_WorkFlow, Fecha_Inicial) VALUES (4, 71, '" & sHoy & "');" & vbLf &
            "INSERT INTO ESTADOS_DOCUMENTOS (Id_Estado_Documento, Id_Objeto_Unico_WorkFlow, Fecha_Inicial, Fecha_Final) VALUES (4, 72, '" & sHoy & "', '" & sHoy & "');" & vbLf &
            "INSERT INTO ESTADOS_DOCUMENTOS (Id_Estado_Documento, Id_Objeto_Unico_WorkFlow, Fecha_Inicial) VALUES (5, 72, '" & sHoy & "');" & vbLf &
            "INSERT INTO ESTADOS_DOCUMENTOS (Id_Estado_Documento, Id_Objeto_Unico_WorkFlow, Fecha_Inicial) VALUES (5, 73, '" & sHoy & "');" & vbLf)
        Using frm As New FormColaTrabajoEstados()
            Check.AreEqual(0, Mensajes(frm, Sub() frm.Show()), "no message")
            ' Passing Type.EmptyTypes picks the parameterless Refrescar, so an overloaded method
            ' name cannot make GetMethod ambiguous.
            Dim oRefrescar As MethodInfo = GetType(FormColaTrabajoEstados).GetMethod("Refrescar", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, Type.EmptyTypes, Nothing)
            Campo(Of WinComboBox)(frm, "comboEstadosDocumento").SelectedValue = 5
            ' The method takes no parameters, so it is invoked with Nothing as its arguments after
            ' the combo value is changed.
            oRefrescar.Invoke(frm, Nothing)
            Check.AreEqual("2", Campo(Of Control)(frm, "TextoBoxRegistros").Text, "documents 2 and 3 retirados")
            Campo(Of WinComboBox)(frm, "comboEstadosDocumento").SelectedValue = 4
            oRefrescar.Invoke(frm, Nothing)
            Check.AreEqual("1", Campo(Of Control)(frm, "TextoBoxRegistros").Text, "document 1 only: 2 left the state")
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The tasks screen lists today's tasks, registers a new one from its fields (context menu's Nueva
    ''' tarea) as the connected user, and deletes the task of the current row (Eliminar).
    ''' </summary>
    <Test>
    Public Sub TareasAreListedRegisteredAndDeleted()
        Dim oDatabase As DBProvider = NuevaBase()
        ' One task for entity and user 7, dated today at 09:00, so it falls inside the list the
        ' screen opens with.
        StandInDatabase.Run(oDatabase, "INSERT INTO Tareas (Id_Tarea, Id_Entidad, Id_Usuario, Asunto, Fecha_Inicial, Id_Estado) VALUES (1, 7, 7, 'Revisar planos', '" &
                                       Date.Today.ToString("yyyy-MM-dd") & " 09:00:00', 1);" & vbLf)
        Using frm As New FormTareas()
            Check.AreEqual(0, Mensajes(frm, Sub() frm.Show()), "no message")
            Check.AreEqual("1", Campo(Of Control)(frm, "TextoBoxRegistros").Text, "today's task listed")
            Campo(Of WinTextBox)(frm, "textboxAsunto").Text = "Llamar al colegiado"
            Campo(Of WinTextBox)(frm, "txtCodExpediente").Text = "E40"
            ' Nuevo is the handler behind the context menu's Nueva tarea. It reads the subject and
            ' file code typed into the boxes just above.
            Dim oMenu As MethodInfo = GetType(FormTareas).GetMethod("Nuevo", BindingFlags.Instance Or BindingFlags.NonPublic)
            Check.AreEqual(0, Mensajes(frm, Sub() oMenu.Invoke(frm, New Object() {frm, EventArgs.Empty})), "no message")
            Check.AreEqual(2, CInt(Valor(oDatabase, "SELECT COUNT(*) FROM Tareas")), "registered")
            Check.AreEqual("E40", CStr(Valor(oDatabase, "SELECT Expediente_Codigo FROM Tareas WHERE Asunto = 'Llamar al colegiado'")))
            ' The new task is stored with Id_Tarea 2, after the seeded task 1.
            Check.AreEqual(7, CInt(Valor(oDatabase, "SELECT Id_Usuario FROM Tareas WHERE Id_Tarea = 2")), "created by the connected user")
            Check.AreEqual("1", Campo(Of Control)(frm, "TextoBoxRegistros").Text, "the list follows the subject")
            Dim oGrid As WinDataGrid = Campo(Of WinDataGrid)(frm, "GridTareas")
            ' Eliminar acts on the grid's current row, so the grid is allowed to settle before its
            ' current cell is moved. The move must report success before the delete.
            GuiColores.Esperar()
            Check.IsTrue(oGrid.CurrentCell.MoveTo(1, 2), "on the new task")
            oMenu = GetType(FormTareas).GetMethod("Eliminar", BindingFlags.Instance Or BindingFlags.NonPublic)
            Check.AreEqual(0, Mensajes(frm, Sub() oMenu.Invoke(frm, New Object() {frm, EventArgs.Empty})), "no message")
            frm.Close()
        End Using
        ' One task remains, and the second check shows it is the seeded one.
        Check.AreEqual(1, CInt(Valor(oDatabase, "SELECT COUNT(*) FROM Tareas")), "deleted")
        Check.AreEqual("Revisar planos", CStr(Valor(oDatabase, "SELECT Asunto FROM Tareas")), "the other task stays")
    End Sub

    ''' <summary>The technical modifications queue counts a document in revision, also one back in revision a second time.</summary>
    <Test>
    Public Sub ModificacionesTecnicasCountsADocumentBackInRevision()
        Dim oDatabase As DBProvider = NuevaBase()
        ' Object 71 runs process 42 twice: first from 2 to 3 January with an end date, then again
        ' from 5 January with no end date. Procesar is 0 both times.
        StandInDatabase.Run(oDatabase,
            "CREATE TABLE WORKFLOW_Titularidad_Objetos (Id_Objeto_Unico_Workflow int, Id_Entidad_Visador int);" & vbLf &
            "INSERT INTO WORKFLOW_Procesos (Id_Proceso, Nombre_Proceso) VALUES (42, 'Revision');" & vbLf &
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (40, 'E40');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow, Titulo) VALUES (40, 1, 71, 'Proyecto');" & vbLf &
            "INSERT INTO WORKFLOW_Procesos_Objetos (Id_Objeto, Id_Proceso, Fecha_Inicial, Fecha_Final, Procesar) VALUES (71, 42, '2024-01-02', '2024-01-03', 0);" & vbLf &
            "INSERT INTO WORKFLOW_Procesos_Objetos (Id_Objeto, Id_Proceso, Fecha_Inicial, Procesar) VALUES (71, 42, '2024-01-05', 0);" & vbLf)
        ' With an empty Number, two empty strings and 0, the count is 1, so the document is
        ' counted once although it has two process rows.
        Check.AreEqual(1, New ConfiguracionColaTrabajo().CountPendienteModificacionesTecnicas(New Generic.ServiceComponents.Number(), "", "", 0), "counted")
    End Sub

    ''' <summary>
    ''' Documents dragged from the in-process queue onto the technical-approval or the grading queue get that
    ''' queue's state (pending technical approval, pending grading).
    ''' </summary>
    <Test>
    Public Sub DocumentoArrastradoTomaElEstadoDeLaColaDestino()
        Dim oDatabase As DBProvider = NuevaBase()
        StandInDatabase.Run(oDatabase,
            "INSERT INTO TIPOS_ESTADOS_DOCUMENTO (Id_Estado_Documento, Descripcion) VALUES (6, 'Pendiente aprobado tecnico');" & vbLf &
            "INSERT INTO TIPOS_ESTADOS_DOCUMENTO (Id_Estado_Documento, Descripcion) VALUES (10, 'Pendiente baremacion');" & vbLf &
            "INSERT INTO TIPOS_ESTADOS_DOCUMENTO (Id_Estado_Documento, Descripcion) VALUES (68, 'Pendiente datos economicos');" & vbLf &
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo) VALUES (40, 'E40');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow, Titulo) VALUES (40, 1, 71, 'Proyecto');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Objeto_Unico_WorkFlow, Titulo) VALUES (40, 2, 72, 'Anexo');" & vbLf)
        ' The workflow engine is pointed at the database named DBCentral, the one NuevaBase
        ' created.
        Generic.WorkFlow.WorkFlowEngine.dbProvider = "DBCentral"
        Using frm As New FormColasTrabajo(New ColaTrabajo() {}, New ColaTrabajo() {})
            ' MoverDocumento sits on the object held in the form's private field
            ' m_oMeFormColasTrabajoCode, so the field is read first and the method is looked up on
            ' that object's type.
            Dim oCodigo As Object = GetType(FormColasTrabajo).GetField("m_oMeFormColasTrabajoCode", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm)
            Dim oMover As MethodInfo = oCodigo.GetType().GetMethod("MoverDocumento", BindingFlags.Instance Or BindingFlags.NonPublic)
            ' The arguments are the file (40), the document number, the source queue and the
            ' target queue.
            oMover.Invoke(oCodigo, New Object() {40, 1, ColasDeTrabajo.PendienteEnTramite, ColasDeTrabajo.PendienteAprobadoTecnico})
            oMover.Invoke(oCodigo, New Object() {40, 2, ColasDeTrabajo.PendienteEnTramite, ColasDeTrabajo.PendienteBaremar})
        End Using
        ' Only states 6 and 10 are expected. State 68, although seeded, must not be the one given.
        Check.AreEqual(6, CInt(Valor(oDatabase, "SELECT Id_Estado_Documento FROM ESTADOS_DOCUMENTOS WHERE Id_Objeto_Unico_WorkFlow = 71")), "pending technical approval")
        Check.AreEqual(10, CInt(Valor(oDatabase, "SELECT Id_Estado_Documento FROM ESTADOS_DOCUMENTOS WHERE Id_Objeto_Unico_WorkFlow = 72")), "pending grading")
    End Sub

    ''' <summary>The synchronisations' follow-up screen opens without a message where the installation holds no warm-up data file.</summary>
    <Test>
    Public Sub SeguimientoSincroOpensWithoutTheWarmUpFile()
        ' NuevaBase is called for its seeding and for the connected user it sets; the database it
        ' returns is not needed here.
        NuevaBase()
        ' The test checks for the missing file itself, so its result does not depend on what the
        ' installation folder holds.
        Check.IsTrue(Not File.Exists(Path.Combine(Application.StartupPath, "datosrelacionales.xml")), "no warm-up file")
        ' The screen reads its dates as day/month/year, in the college's culture.
        Dim oCultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The previous culture is saved and restored in Finally, so a failing check does not leave
        ' es-ES set for later tests.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            Using frm As New FormSeguimientoSincro()
                Check.AreEqual(0, Mensajes(frm, Sub() frm.Show()), "no message")
                frm.Close()
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCultura
        End Try
    End Sub

    ''' <summary>Without a description the incidence is not saved.</summary>
    <Test>
    Public Sub IncidenciaWithoutDescripcionIsNotSaved()
        Dim oDatabase As DBProvider = NuevaBase()
        Using frm As New FormGCEdicion()
            ' A blank description raises exactly one message, and IdGC stays at -1, the value of
            ' an unsaved incidence.
            Check.AreEqual(1, Alta(frm, ""), "a message")
            Check.AreEqual(-1, frm.IdGC, "still new")
            frm.Close()
        End Using
        ' No row at all reaches SGC_Incidencias.
        Check.AreEqual(0, CInt(Valor(oDatabase, "SELECT COUNT(*) FROM SGC_Incidencias")), "nothing saved")
    End Sub

    ''' <summary>
    ''' Nuevo after an incidence is saved and shown starts a blank one: the related non-conformity and
    ''' Eficaz of the one shown are not saved with the new incidence.
    ''' </summary>
    <Test>
    Public Sub NuevaIncidenciaDoesNotTakeTheRelatedNCAndEficazOfTheOneShown()
        Dim oDatabase As DBProvider = NuevaBase()
        Using frm As New FormGCEdicion()
            frm.Show()
            GuiColores.Esperar()
            ' The related non-conformity and Eficaz are set before the first save, so incidence 25
            ' is stored with them.
            Campo(Of WinTextBox)(frm, "textboxNCRelacionada").Text = "NC 7"
            Campo(Of CheckBox)(frm, "CheckBoxEficaz").Checked = True
            Check.AreEqual(0, Alta(frm, "Plano sin firmar", "25"), "no message")
            Dim oNuevo As MethodInfo = GetType(FormGCEdicion).GetMethod("Nuevo", BindingFlags.Instance Or BindingFlags.NonPublic)
            ' Nuevo is invoked as an event handler and must show no message before the second
            ' incidence is typed in.
            Check.AreEqual(0, Mensajes(frm, Sub() oNuevo.Invoke(frm, New Object() {frm, EventArgs.Empty})), "no message")
            Check.AreEqual(0, Alta(frm, "Falta la hoja de encargo", "26"), "no message")
            frm.Close()
        End Using
        Check.AreEqual(1, CInt(Valor(oDatabase, "SELECT COUNT(*) FROM SGC_Incidencias WHERE Id_Incidencia = 25 AND Nc_Relacionada = 'NC 7' AND Eficaz = 1")), "the first as given")
        Check.AreEqual(1, CInt(Valor(oDatabase, "SELECT COUNT(*) FROM SGC_Incidencias WHERE Id_Incidencia = 26")), "the new one saved")
        ' Incidence 26 must have neither the value 'NC 7' nor Eficaz set to 1.
        Check.AreEqual(0, CInt(Valor(oDatabase, "SELECT COUNT(*) FROM SGC_Incidencias WHERE Id_Incidencia = 26 AND (Nc_Relacionada = 'NC 7' OR Eficaz = 1)")), "nothing taken from the first")
    End Sub

End Class

' Gathers and interprets the data behind a wizard that adds a new document to a case file
' (expediente) held in the DBCentral database. GetDatosAsistenteNuevoDocumentoExpediente builds
' one DataSet holding the file, its antecedent file, the documents of both, the first address, the
' eligible members and an agreement flag. GetPropiedadesDocumento and
' GetDocumentosGrupoTematicoSeleccionado read a DataSet shaped like that one, by table name,
' together with a DataSet of type tables, so the table names must match between producer and
' readers. The selection functions merge current and antecedent documents into a working copy and
' filter it with DataTable.Select strings built from comma-joined id lists. Each method logs
' unexpected exceptions and rethrows them as LogSavedException, passing an existing
' LogSavedException on untouched, so callers only ever see that one type.
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

    ''' <summary>
    ''' Builds the wizard's data set in a fixed order: the file, its antecedent, the documents of
    ''' both, addresses, members filtered by eligibility, then the agreement flag. The document id
    ''' found in the two document loops decides which members DameColegiadosDeDocumento returns.
    ''' </summary>
    Public Function GetDatosAsistenteNuevoDocumentoExpediente(ByVal iIdExpediente As Integer, ByVal iIdioma As Integer) As DataSet

        Dim dSet As DataSet
        Dim cmSelect As IDbCommand
        Dim iIdExpedienteAntecedente As Integer = 0
        Dim oExp As Expediente
        Dim i As Integer
        Dim sEmplazamiento As String
        Dim iIdDocumento As Integer
        Dim iIdVisado As Integer
        Dim dSet_Visados As DataSet

        Dim dr As DataRow
        Dim oArquitecto As Arquitecto = New Arquitecto
        Dim oNavision As Navision = New Navision
        Try
            dSet = New DataSet

            cmSelect = Consultas.dbCmdSelectExpediente(iIdExpediente)
            ' Row 0 of "Expediente" is read unconditionally below, so the file id must exist;
            ' otherwise the indexing throws and surfaces as LogSavedException.
            Database.item("DBCentral").GetDataSetFromQuery(cmSelect, dSet, "Expediente")
            oExp = New Expediente
            ' Antecedente holds a file code, not an id, so a non-empty value is resolved through
            ' GetIdExpedienteCodigo; DBNull and "" both mean no antecedent and give id 0.
            If dSet.Tables("Expediente").Rows(0).Item("Antecedente") Is DBNull.Value OrElse dSet.Tables("Expediente").Rows(0).Item("Antecedente") = "" Then
                iIdExpedienteAntecedente = 0
            Else
                iIdExpedienteAntecedente = oExp.GetIdExpedienteCodigo(CType(dSet.Tables("Expediente").Rows(0).Item("Antecedente"), String))
            End If
            ' These two antecedent queries run even when the id is 0, so they happen on every
            ' call.
            cmSelect = Consultas.dbCmdSelectExpediente(iIdExpedienteAntecedente)
            Database.item("DBCentral").GetDataSetFromQuery(cmSelect, dSet, "Expediente_Antecedente")

            cmSelect = Consultas.dbCmdSelectDocumentos(iIdExpedienteAntecedente)
            Database.item("DBCentral").GetDataSetFromQuery(cmSelect, dSet, "Documentos_Expediente_Antecedente")

            ' iIdDocumento ends as the id of the last row whose anulado is DBNull; for rows (5,
            ' annulled), (8, not), (9, annulled) it ends as 8.
            For i = 0 To dSet.Tables("Documentos_Expediente_Antecedente").Rows.Count - 1
                If dSet.Tables("Documentos_Expediente_Antecedente").Rows(i).Item("anulado") Is DBNull.Value Then
                    iIdDocumento = CType(dSet.Tables("Documentos_Expediente_Antecedente").Rows(i).Item("id_documento"), Integer)
                End If
            Next

            ' A non-annulled document of the current file overrides the antecedent's value; if the
            ' current file has none, the antecedent's id stays, and if neither file has one the
            ' value passed on is 0.
            cmSelect = Consultas.dbCmdSelectDocumentos(iIdExpediente)
            Database.item("DBCentral").GetDataSetFromQuery(cmSelect, dSet, "Documentos_Expediente")
            ' DataSet table lookup falls back to a case-insensitive match when only one table
            ' fits, so this lower-case name reaches the table filled just above.
            For i = 0 To dSet.Tables("documentos_expediente").Rows.Count - 1
                If dSet.Tables("documentos_expediente").Rows(i).Item("anulado") Is DBNull.Value Then
                    iIdDocumento = CType(dSet.Tables("documentos_expediente").Rows(i).Item("id_documento"), Integer)
                End If
            Next

            ' Only the first address row is used to build the location text.
            Call oExp.GetDireccionesExpediente(iIdExpediente, dSet, iIdioma)
            If (dSet.Tables("Direcciones") IsNot Nothing) AndAlso (dSet.Tables("Direcciones").Rows.Count > 0) Then
                dSet.Tables("Direcciones").Columns.Add("Emplazamiento")
                ' For Calle C, Cp P, Municipio M, Georeferencia G and iIdioma 2 the result is "C
                ' CP: P, Concello de M - Ref. Cat: G"; an empty Cp or Georeferencia drops its
                ' part, and iIdioma 1 uses "Ayuntamiento de" instead.
                sEmplazamiento = CType(dSet.Tables("Direcciones").Rows(0).Item("Calle"), String)
                If ((dSet.Tables("Direcciones").Rows(0).Item("Cp")) IsNot DBNull.Value AndAlso dSet.Tables("Direcciones").Rows(0).Item("Cp").ToString.Trim <> "") Then sEmplazamiento &= " CP: " & dSet.Tables("Direcciones").Rows(0).Item("Cp")


                If iIdioma = 1 Then
                    sEmplazamiento &= ", Ayuntamiento de " & dSet.Tables("Direcciones").Rows(0).Item("Municipio")
                Else

                    sEmplazamiento &= ", Concello de " & dSet.Tables("Direcciones").Rows(0).Item("Municipio")
                End If


                If ((dSet.Tables("Direcciones").Rows(0).Item("Georeferencia")) IsNot DBNull.Value AndAlso dSet.Tables("Direcciones").Rows(0).Item("Georeferencia") <> "") Then sEmplazamiento &= " - Ref. Cat: " & dSet.Tables("Direcciones").Rows(0).Item("Georeferencia")
                dSet.Tables("Direcciones").Rows(0).Item("Emplazamiento") = sEmplazamiento
            End If

            ' A DataTable can belong to only one DataSet, so the table returned by
            ' DameColegiadosDeDocumento is copied before being added here.
            dSet.Tables.Add(DameColegiadosDeDocumento(Nothing, iIdExpediente, CInt(iIdDocumento), True).Tables("Colegiados").Copy)

            'si sólo hay uno lo autoseleccionaremos
            'no puede estar incompatibilizado ni inhabilitado ni dado de baja (colegial o laboral)
            For Each dr In dSet.Tables("colegiados").Rows
                ' Eligibility is checked against the current date for each member still in the
                ' table.
                dSet_Visados = oArquitecto.DameInfoParaAñadirColegiadoDocumento(CInt(dr.Item("id_colegiado_actual")), Now)
                ' The treasury block table exists only outside TORNERA.
                If Not Constantes.TORNERA Then
                    ' Copied for the same one-owner rule as the Colegiados table above.
                    dSet_Visados.Tables.Add(oNavision.dTableGetColegiadosVisadoBloqueadoTesoreria(dr.Item("id_colegiado_actual")).Copy)
                End If
                ' Any exception inside the check, such as a missing table or an empty Colegiados
                ' table, is swallowed and the member is kept.
                Try
                    ' A member stays only with no incompatibilities, no sanctions, a
                    ' collegiate status other than Baja, a labour status of Activo or
                    ' Eventual, and, outside TORNERA, no treasury block. The OrElse
                    ' reads the treasury table only when it was added.
                    If (dSet_Visados.Tables("InfoIncompatibilidades").Rows.Count = 0) AndAlso
                       (dSet_Visados.Tables("InfoSanciones").Rows.Count = 0) AndAlso
                       (dSet_Visados.Tables("Colegiados").Rows(0).Item("id_Estatus_colegial") <> ComponentesDeServidor.Constantes.TiposEstatusColegial.Baja) AndAlso
                        ((dSet_Visados.Tables("Colegiados").Rows(0).Item("id_Estatus_laboral") = ComponentesDeServidor.Constantes.TiposEstatusLaboral.Activo) Or
                         (dSet_Visados.Tables("Colegiados").Rows(0).Item("id_Estatus_laboral") = ComponentesDeServidor.Constantes.TiposEstatusLaboral.Eventual)) AndAlso
                      (Constantes.TORNERA OrElse (Not Constantes.TORNERA AndAlso (dSet_Visados.Tables("VisadoBloqueadoTesoreria").Rows.Count = 0))) Then
                        'no borramos
                    Else
                        ' Delete only marks a loaded row as Deleted, so the For Each over the same
                        ' collection can continue; AcceptChanges below removes the marked rows.
                        dr.Delete()
                    End If
                Catch ex As Exception
                    'no existe tabla de InfoIncompatibilidades no e inhabilitacions no borramos
                End Try
            Next
            ' After this the table holds only eligible members, with no pending row states left
            ' for the caller.
            dSet.Tables("colegiados").AcceptChanges()

            ' A one-row, one-column Boolean table carries the agreement check to the caller
            ' alongside the other tables.
            dSet.Tables.Add(New DataTable("ConvenioAdministracion"))
            dSet.Tables("ConvenioAdministracion").Columns.Add("ConvenioAdministracion", Type.GetType("System.Boolean"))
            dr = dSet.Tables("ConvenioAdministracion").NewRow
            dr.Item(0) = bCompruebaDocumentoConvenioAdministracion(iIdExpediente)
            dSet.Tables("ConvenioAdministracion").Rows.Add(dr)

            ' The Finally block runs after this value is taken, so clearing dSet there does not
            ' affect the DataSet the caller receives.
            Return dSet

        Catch ex As Generic.Log.LogSavedException
            ' Already logged lower down, so it is rethrown without logging it again.
            Throw ex
        Catch ex As Exception
            ' Any other error is logged once and replaced by LogSavedException, so the original
            ' exception does not reach the caller.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet = Nothing

            If oExp IsNot Nothing Then
                oExp = Nothing
            End If
            oArquitecto = Nothing
            oNavision = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fills three 0/1 flags in hChoices from the documents and professional-work tables of
    ''' dSetDatos; hChoices must not be Nothing, since only its items are set.
    ''' </summary>
    Public Sub GetPropiedadesDocumento(ByVal dSetDatos As DataSet, ByVal dSetTipos As DataSet, _
                                       ByVal iIdGrupoTematico As Integer, ByRef hChoices As Hashtable, ByVal iIdioma As Integer)

        Dim drDocumento As DataRow = Nothing


        Try

            ' Defaults: first document yes, new documentation no, traceability no; the branches
            ' below only change the flags that differ.
            hChoices.Item(KEY_DOCUMENTONUEVO_PRIMER_DOCUMENTO) = 1
            hChoices.Item(KEY_DOCUMENTONUEVO_NUEVA_DOC) = 0
            hChoices.Item(KEY_DOCUMENTONUEVO_TIENE_TRAZABILIDAD) = 0

            ' A missing or empty Documentos_Expediente table means the file has no documents yet;
            ' the antecedent then decides the flags.
            If ((dSetDatos.Tables("Documentos_Expediente") Is Nothing) OrElse (dSetDatos.Tables("Documentos_Expediente").Rows.Count = 0)) Then
                'es el primer documento
                If ((dSetDatos.Tables("Expediente_Antecedente") Is Nothing) OrElse (dSetDatos.Tables("Expediente_Antecedente").Rows.Count = 0)) Then
                    'el expediente no tiene antecedente
                    hChoices.Item(KEY_DOCUMENTONUEVO_NUEVA_DOC) = 1
                Else
                    'el expediente tiene antecedente
                    If Not ((dSetDatos.Tables("Trabajo_Profesional_Expediente_Antecedente") Is Nothing) _
                    OrElse (dSetDatos.Tables("Trabajo_Profesional_Expediente_Antecedente").Rows.Count = 0)) Then
                        'el expediente antecedente tiene trabajo profesional
                        hChoices.Item(KEY_DOCUMENTONUEVO_TIENE_TRAZABILIDAD) = 1
                        ' With antecedent professional work the document stops counting as the
                        ' first one, and NUEVA_DOC depends on whether visado documents of the
                        ' thematic group already exist.
                        hChoices.Item(KEY_DOCUMENTONUEVO_PRIMER_DOCUMENTO) = 0
                        ' Phase -1 is ignored here because bMismaFase is False; only documents
                        ' with a Fecha_Visado are returned.
                        Dim diResult() As DataRow = GetDocumentosGrupoTematicoSeleccionado(dSetDatos, dSetTipos, iIdGrupoTematico, -1, True, False, False, iIdioma)
                        ' Nothing and an empty array are both read as no earlier visado document,
                        ' which sets NUEVA_DOC to 1.
                        If diResult Is Nothing OrElse diResult.Length <= 0 Then
                            hChoices.Item(KEY_DOCUMENTONUEVO_NUEVA_DOC) = 1
                        Else
                            hChoices.Item(KEY_DOCUMENTONUEVO_NUEVA_DOC) = 0
                        End If
                    Else
                        'No tiene trabajo profesional
                    End If
                End If
            Else
                'no es el primer documento
                hChoices.Item(KEY_DOCUMENTONUEVO_PRIMER_DOCUMENTO) = 0
                ' A file that already has documents but no Trabajo_Profesional_Expediente rows
                ' ends with all three flags at 0.
                If (dSetDatos.Tables("Trabajo_Profesional_Expediente") Is Nothing) _
                OrElse (dSetDatos.Tables("Trabajo_Profesional_Expediente").Rows.Count = 0) Then
                    'no hay trabajo profesional
                Else
                    'el exp tiene al menos 1 documento
                    hChoices.Item(KEY_DOCUMENTONUEVO_TIENE_TRAZABILIDAD) = 1
                    Dim diResult() As DataRow = GetDocumentosGrupoTematicoSeleccionado(dSetDatos, dSetTipos, iIdGrupoTematico, -1, True, False, False, iIdioma)
                    If diResult Is Nothing OrElse diResult.Length <= 0 Then
                        hChoices.Item(KEY_DOCUMENTONUEVO_NUEVA_DOC) = 1
                    Else
                        hChoices.Item(KEY_DOCUMENTONUEVO_NUEVA_DOC) = 0
                    End If
                End If


            End If

        Catch ex2nd As Generic.Log.LogSavedException
            Throw ex2nd
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Returns the document rows of the file and its antecedent whose title type belongs to the
    ''' thematic group (and phase, when bMismaFase), optionally limited to visado or non-visado
    ''' rows.
    ''' </summary>
    Public Function GetDocumentosGrupoTematicoSeleccionado(ByVal dSetDatos As DataSet, ByVal dSetTipos As DataSet, _
                                                ByVal iIdGrupoTematico As Integer, ByVal iIdFase As Integer, _
                                                ByVal bSoloVisados As Boolean, ByVal bSoloNoVisados As Boolean, ByVal bMismaFase As Boolean, ByVal iIdioma As Integer) As DataRow()
        Dim drElement As DataRow
        Dim drElementAntecedente As DataRow
        Dim drElementAGuardar As DataRow
        Dim drResult() As DataRow
        Dim sValores As String = "("
        Dim diResult() As DataRow = Nothing
        Dim dt As DataTable
        Dim dcNivelEjecucion As Double
        Dim sWhere As String = ""
        Dim sFase As String = ""

        Try
            ' For group 4 and bMismaFase with phase 2 this gives "Id_Tipo_Grupo_Tematico = 4 AND
            ' Id_Tipo_Fase = 2".
            sWhere = "Id_Tipo_Grupo_Tematico = " & iIdGrupoTematico
            If bMismaFase Then
                sWhere &= " AND Id_Tipo_Fase = " & iIdFase
            End If
            drResult = dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sWhere)

            If ((drResult IsNot Nothing) AndAlso (drResult.Length > 0)) Then
                'pasamos valores del dataset a la cadena

                For Each drElement In drResult
                    ' Wizard rows with title types 3 and 7 build "(3,7," here, and the trim below
                    ' makes it "(3,7)".
                    sValores &= drElement.Item("Id_Tipo_Documento_Titulo") & ","
                Next

                ' The Length check above guarantees at least one comma, so LastIndexOf never
                ' returns -1 here.
                sValores = sValores.Substring(0, sValores.LastIndexOf(",")) + ")"

                'revisamos si se trata del primer documento o no
                'y escogemos entre tabla Documentos_Expediente o Documentos_Expediente_Antecedente
                If (dSetDatos.Tables("Documentos_Expediente") IsNot Nothing) Then
                    'seleccionamos la tabla Documentos_Expediente
                    'si hay antecedente, metemos los docs de este en la tabla de trabajo
                    dt = dSetDatos.Tables("Documentos_Expediente").Copy
                    ' Antecedent rows are appended by ItemArray, which maps values by position, so
                    ' both document tables need the same column order.
                    If (dSetDatos.Tables("Documentos_Expediente_Antecedente") IsNot Nothing) Then
                        For Each drElementAntecedente In dSetDatos.Tables("Documentos_Expediente_Antecedente").Rows
                            dt.Rows.Add(drElementAntecedente.ItemArray)
                        Next
                    End If

                    'creamos columna para meter el nivel de ejecucion
                    dt.Columns.Add("NivelConcurrencia")
                    ' The new column has no type, so it holds strings; rows with a null
                    ' Id_Tipo_Rama keep a null level. GetNivelConcurrencia is called once per row
                    ' of the merged copy.
                    For Each drElementAGuardar In dt.Rows
                        If (drElementAGuardar.Item("Id_Tipo_Rama") IsNot DBNull.Value) Then
                            drElementAGuardar.Item("NivelConcurrencia") = GetNivelConcurrencia(drElementAGuardar.Item("Id_Tipo_Documento_Titulo"), sFase, drElementAGuardar.Item("Id_Tipo_Rama"), iIdioma)
                        End If
                    Next


                    'montamos la cadena Where del select
                    sWhere = ""
                    ' bSoloVisados wins when both flags are set; with both False no date condition
                    ' is added.
                    If bSoloVisados Then
                        sWhere &= "Fecha_Visado NOT IS NULL AND "
                    ElseIf bSoloNoVisados Then
                        sWhere &= "Fecha_Visado IS NULL AND "
                    End If

                    sWhere &= "Id_Tipo_Documento_Titulo IN " & sValores
                    ' The returned rows belong to the working copy, so changes to them do not
                    ' reach dSetDatos.
                    diResult = dt.Select(sWhere)
                End If
            End If

            ' Nothing is returned when no wizard row matches or Documentos_Expediente is absent;
            ' an empty array is returned when the filter matches no document.
            Return diResult

        Catch ex2nd As Generic.Log.LogSavedException
            Throw ex2nd
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Finds the version created by the latest visado document of the group and phase that precedes
    ''' the earliest visado execution-phase document, and returns -1 when there is none.
    ''' </summary>
    Public Function GetVersionAntesVisadoPrimerDocumentoConEjecucion(ByVal dSetDatos As DataSet, _
    ByVal iIdGrupoTematico As ComponentesDeServidor.Constantes.tiposGrupostematicos, ByVal iIdFase As ComponentesDeServidor.Constantes.tiposFases) As Integer

        Dim oWizDoc As TablasTipos
        Dim dSet As DataSet
        Dim dt As DataTable
        Dim dr As DataRow
        Dim drTemp As DataRow
        Dim drDocsTT() As DataRow
        Dim drDocsVis() As DataRow
        Dim drDocsVisEj() As DataRow
        Dim sValores As String = "("
        Dim sWhere As String = ""
        Dim asTipos() As String
        Dim iIdVersionTP As Integer = -1
        Dim asT() As String

        Try

            dSet = New DataSet
            oWizDoc = New TablasTipos
            ' The wizard type table is loaded here into a new DataSet instead of being taken from
            ' the caller.
            oWizDoc.DameTabla(dSet, "Tipos_Wizard_Documentos_Grupos_Tematicos")

            sWhere = "Id_Tipo_Grupo_Tematico = " & iIdGrupoTematico & " AND Id_Tipo_Fase = " & iIdFase
            drDocsTT = dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sWhere)

            If ((drDocsTT IsNot Nothing) AndAlso (drDocsTT.Length > 0)) Then
                'pasamos valores del dataset a la cadena
                For Each dr In drDocsTT
                    sValores &= dr.Item("Id_Tipo_Documento_Titulo") & ","
                Next

                sValores = sValores.Substring(0, sValores.LastIndexOf(",")) + ")"
                'revisamos si se trata del primer documento o no
                'y escogemos entre tabla Documentos_Expediente o Documentos_Expediente_Antecedente
                If (dSetDatos.Tables("Documentos_Expediente") IsNot Nothing) Then
                    'seleccionamos la tabla Documentos_Expediente
                    'si hay antecedente, metemos los docs de este en la tabla de trabajo
                    dt = dSetDatos.Tables("Documentos_Expediente").Copy
                    If (dSetDatos.Tables("Documentos_Expediente_Antecedente") IsNot Nothing) Then
                        For Each drTemp In dSetDatos.Tables("Documentos_Expediente_Antecedente").Rows
                            dt.Rows.Add(drTemp.ItemArray)
                        Next
                    End If

                    ' The configuration value is appended verbatim after IN, so it must already be
                    ' a parenthesised id list such as "(4,5)".
                    sWhere = "Id_Tipo_Documento_Titulo IN " & ConfigurationSettings.AppSettings.Get("TIPOS_DOCUMENTOS_CON_FASE_EJECUCION")

                    ' Añadimos la condicion de que tenga fecha de visado.
                    sWhere = sWhere & " AND Fecha_Visado NOT IS NULL"

                    ' Sorted ascending, so element 0 is the earliest visado execution-phase
                    ' document; it sets the cutoff below.
                    drDocsVisEj = dt.Select(sWhere, "Fecha_Visado")


                    'montamos la cadena Where del select para la consulta que nos busca el documento
                    sWhere = "Id_Tipo_Documento_Titulo IN " & sValores

                    ' Execution-phase types are excluded, so the cutoff document itself can never
                    ' be chosen.
                    sWhere = sWhere & " AND Id_Tipo_Documento_Titulo NOT IN " & ConfigurationSettings.AppSettings.Get("TIPOS_DOCUMENTOS_CON_FASE_EJECUCION")

                    If drDocsVisEj.Length > 0 Then
                        ' With execution documents visado on D1 and later D2, only non-execution
                        ' documents visado strictly before D1 qualify; without any, every visado
                        ' candidate qualifies.
                        sWhere &= " AND Fecha_Visado NOT IS NULL AND Fecha_Visado < '" & drDocsVisEj(0).Item("Fecha_Visado") & "'"
                    Else
                        sWhere = sWhere & " AND Fecha_Visado NOT IS NULL"
                    End If

                    ' Descending order makes element 0 the most recent qualifying document.
                    drDocsVis = dt.Select(sWhere, "Fecha_Visado DESC")

                    If drDocsVis.Length > 0 Then
                        ' The version row is the one whose generating file and document are the
                        ' chosen document; Versiones_Trabajo_Profesional must hold a match, or
                        ' indexing (0) throws and surfaces as LogSavedException.
                        sWhere = "Id_Expediente_Genera_Version = " & drDocsVis(0).Item("Id_Expediente") & " AND Id_Documento_Genera_Version = " & drDocsVis(0).Item("Id_Documento")
                        iIdVersionTP = CInt(dSetDatos.Tables("Versiones_Trabajo_Profesional").Select(sWhere)(0).Item("Id_Version"))
                    Else
                        iIdVersionTP = -1
                    End If

                End If
            End If

            ' -1 also results when no wizard row matches the group and phase or
            ' Documentos_Expediente is absent.
            Return iIdVersionTP

        Catch ex2nd As Generic.Log.LogSavedException
            Throw ex2nd
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Loads the document types for the given id string into a table named "Tipos_Documentos".
    ''' </summary>
    Public Function GetTiposDocumentos(ByVal sIdsTiposDocumentos As String) As DataSet

        Dim oSelectCmd As IDbCommand
        Dim dSet As New DataSet

        Try

            oSelectCmd = Consultas.dbCmdSelectTiposDocs(sIdsTiposDocumentos)
            Database.item("DBCentral").GetDataSetFromQuery(oSelectCmd, dSet, "Tipos_Documentos")

            Return dSet

        Catch oLSE As LogSavedException
            Throw oLSE
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Returns the distinct documentation ids of the active documentary group linked to a document
    ''' type.
    ''' </summary>
    Private Function GetIdsDocumentacion(ByVal dSetTipos As DataSet, ByVal iIdTipoDocumento As Integer) As ArrayList

        Dim hashtableDocs As ArrayList
        Dim sWhere As String
        Dim iIdGrupoDocumental As Integer
        Dim diTipos() As DataRow
        Dim drDocumentacionAgrupacion As DataRow

        Try
            hashtableDocs = New ArrayList

            sWhere = "Fecha_Final IS NULL AND Id_Tipo_Documento = " & iIdTipoDocumento
            ' Only the first active mapping is used; with none, indexing (0) throws and surfaces
            ' as LogSavedException.
            iIdGrupoDocumental = dSetTipos.Tables("Tipos_Documentos_Grupos_Documentales").Select(sWhere)(0).Item("Id_Grupo_Documental")

            ' sacamos los documentos del dataset cargado antes
            sWhere = "Fecha_Final IS NULL AND Id_Grupo_Documental = " & iIdGrupoDocumental
            diTipos = dSetTipos.Tables("Tipos_Grupos_Documentales_Documentacion").Select(sWhere)

            ' Duplicates are skipped through Contains, so each id appears once, in first-seen
            ' order.
            For Each drDocumentacionAgrupacion In diTipos
                If hashtableDocs.Contains(drDocumentacionAgrupacion.Item("Id_Documentacion")) = False Then
                    hashtableDocs.Add(drDocumentacionAgrupacion.Item("Id_Documentacion"))
                End If
            Next

            Return hashtableDocs

        Catch oLSE As LogSavedException
            Throw oLSE
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Collects the optional documentation ids that the technical document types bring into the
    ''' selected title's documentary group.
    ''' </summary>
    Public Function GetIdsEstructurasAInsertar(ByVal dSetTipos As DataSet, ByVal iIdTipoDocumentoTituloSeleccionado As Integer, ByVal iIdTipoDocumentoTecnicoSeleccionado As ArrayList) As ArrayList

        Try
            Dim sWhere As String

            Dim sValores As String
            Dim iIdTipoDocumentoTecnico As Integer
            Dim iIdGrupoDocumental As Integer
            Dim diResult() As DataRow
            Dim drTiposDocumentos As DataRow
            Dim alDocumentacion As ArrayList
            Dim iIdDocumentacion As Integer

            Dim alResult As New ArrayList

            ' A title id of -1 or a Nothing list returns an empty list, not Nothing.
            If ((iIdTipoDocumentoTituloSeleccionado = -1) OrElse (iIdTipoDocumentoTecnicoSeleccionado Is Nothing)) Then
                ' No hacemos nada
            Else
                sWhere = "Fecha_Final IS NULL AND Id_Tipo_Documento = " & iIdTipoDocumentoTituloSeleccionado
                If (dSetTipos.Tables("Tipos_Documentos_Grupos_Documentales").Select(sWhere).Length > 0) Then
                    ' Only the first active mapping of the title type gives the group; with none,
                    ' the jump to SALIR returns Nothing.
                    iIdGrupoDocumental = CInt(dSetTipos.Tables("Tipos_Documentos_Grupos_Documentales").Select(sWhere)(0).Item("Id_Grupo_Documental"))
                Else
                    ' KO
                    GoTo SALIR
                End If

                ' The list must hold at least one id, since with none LastIndexOf gives -1 and the
                ' Substring call fails.
                sValores = "("
                For Each iIdTipoDocumentoTecnico In iIdTipoDocumentoTecnicoSeleccionado
                    sValores &= iIdTipoDocumentoTecnico & ","
                Next

                sValores = sValores.Substring(0, sValores.LastIndexOf(",")) + ")"

                sWhere = "Id_Tipo_Documento_Titulo IN " & sValores
                ' Each wizard row whose title type is one of the selected technical types is
                ' processed, so a type listed in several rows is handled more than once.
                diResult = dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sWhere)

                ' Para cada uno de los TT cuya tabla intermedia tenga un WTD seleccionado
                ' metemos los WTD en la columna TT.IdWTD
                For Each drTiposDocumentos In diResult
                    alDocumentacion = New ArrayList
                    ' The documentation ids come from the technical type's own documentary group.
                    alDocumentacion = GetIdsDocumentacion(dSetTipos, drTiposDocumentos("Id_Tipo_Documento_Titulo"))

                    For Each iIdDocumentacion In alDocumentacion
                        sWhere = "Fecha_Final IS NULL AND Opcional = 1" & _
                        " AND Id_Grupo_Documental = " & iIdGrupoDocumental & _
                        " AND Id_documentacion = " & iIdDocumentacion

                        ' An id is kept only if it is active and marked Opcional = 1 in the
                        ' selected title's group; for technical ids {10, 11} where only 10 is
                        ' optional there, the result is [10], and Contains removes repeats.
                        If dSetTipos.Tables("Tipos_Grupos_Documentales_Documentacion").Select(sWhere).Length > 0 Then
                            If alResult.Contains(iIdDocumentacion) = False Then
                                alResult.Add(iIdDocumentacion)
                            End If
                        End If
                    Next

                Next
            End If

            Return (alResult)

' Reached only through the GoTo; Exit Function then returns Nothing, since no return value was
' set.
SALIR:
            Exit Function

        Catch ex2nd As Generic.Log.LogSavedException
            Throw ex2nd
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try


    End Function

End Class

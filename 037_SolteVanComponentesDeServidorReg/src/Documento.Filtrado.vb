' Filters an expediente's document rows by document type, phase and workflow relation, and builds
' the documentation folder structure for a document type, using DataTable.Select expressions built
' as strings. The three getters share one pattern: they restrict Id_Tipo_Documento_Titulo to an IN
' list or a single type, add a relation condition (none, pending, needing modification, historic),
' then select newest first. They differ in where rows come from, either a caller's table or the
' central database merged with the antecedent expediente's documents, and in which relations check
' each row with ComprobarEstados. Unexpected errors are logged once and rethrown as
' LogSavedException.
#Region " Imports "

Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.WorkFlow
Imports SolteVan.ComponentesDeServidor.Expedientes.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad

#End Region

Partial Public Class Documento
    Inherits MarshalByRefObject

#Region "Public Functions & properties"

    ''' <summary>
    ''' Devuelve los documentos de un expediente
    ''' </summary>
    Public Function GetDocumentosFiltradoRelacion(ByVal dtDocumentos As DataTable,
                                                  ByVal iIdRelacion As ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones,
                                                  Optional ByVal iIdTipoDocumento As Integer = CType(-1, Integer)) As DataRow()
        Dim oDocumento As DataRow
        ' Each list starts as "(" and gathers workflow ids, each followed by a comma, and is
        ' closed after the loop.
        Dim sPendientesVisadoTecnico As String = "("
        Dim sPendientesModificacionTecnica As String = "("
        Dim aDocumentos As DataRow() = Nothing
        Dim sFiltroSelect As String = ""
        Dim sOrden As String = ""

        Try
            ' Newest entries come first by default; only the Historicos case switches the order to
            ' the visa date.
            sOrden = "Fecha_Entrada DESC"
            Select Case iIdRelacion
                Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.Ninguno
                    'no se muestra ningún documento
                    sFiltroSelect = "Id_Objeto_Unico_Workflow < 0"
                Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.Pendientes
                    'se muestra los documentos que no han sido visados y no están en ciertos estados
                    If iIdTipoDocumento <> -1 Then
                        sFiltroSelect = "Id_Tipo_Documento_Titulo = " & iIdTipoDocumento
                    Else
                        ' 1=1 is an always-true condition, so the AND in the pre-filter stays
                        ' valid when no type was given.
                        sFiltroSelect = "1=1"
                    End If
                    ' Only rows with a positive workflow id and no visa date are candidates, so
                    ' ComprobarEstados runs once per candidate with its expediente and document
                    ' ids.
                    For Each oDocumento In dtDocumentos.Select(sFiltroSelect & " AND " & "Id_Objeto_Unico_Workflow > 0 AND Fecha_Visado IS NULL")
                        'PendienteAprobadoTecnico
                        If ComprobarEstados(oDocumento.Item("Id_Expediente"), oDocumento.Item("Id_Documento"),
                                            Constantes.EstadosDocumento.PendienteAprobadoTecnico) Then
                            ' Ids are appended with a trailing comma: ids 12 then 15 give
                            ' "(12,15,".
                            sPendientesVisadoTecnico &= oDocumento.Item("Id_Objeto_Unico_Workflow") & ","
                        End If
                    Next
                    ' With no qualifying row the list becomes "(0)", so the IN expression stays
                    ' valid; collected ids are all above 0, so only rows whose workflow id is 0
                    ' can then match.
                    If sPendientesVisadoTecnico = "(" Then
                        sPendientesVisadoTecnico += "0)"
                    Else
                        ' Cutting at the last comma closes the list: "(12,15," becomes "(12,15)".
                        sPendientesVisadoTecnico = sPendientesVisadoTecnico.Substring(0, sPendientesVisadoTecnico.LastIndexOf(",")) & ")"
                    End If
                    sFiltroSelect = "Id_Objeto_Unico_Workflow IN " & sPendientesVisadoTecnico
                ' Same steps as Pendientes, but the state checked is PendienteModificacionTecnica.
                Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.NecesitanModificacion
                    If iIdTipoDocumento <> -1 Then
                        sFiltroSelect = "Id_Tipo_Documento_Titulo = " & iIdTipoDocumento
                    Else
                        sFiltroSelect = "1=1"
                    End If
                    'se muestra los documentos que estan devueltos en avalista o rechazados
                    For Each oDocumento In dtDocumentos.Select(sFiltroSelect & " AND " & "Id_Objeto_Unico_Workflow > 0 AND Fecha_Visado IS NULL")
                        'PendienteModificacionTecnica
                        If ComprobarEstados(oDocumento.Item("Id_Expediente"), oDocumento.Item("Id_Documento"), Constantes.EstadosDocumento.PendienteModificacionTecnica) Then
                            sPendientesModificacionTecnica &= oDocumento.Item("Id_Objeto_Unico_Workflow") & ","
                        End If
                    Next
                    If sPendientesModificacionTecnica = "(" Then
                        sPendientesModificacionTecnica += "0)"
                    Else
                        sPendientesModificacionTecnica = sPendientesModificacionTecnica.Substring(0, sPendientesModificacionTecnica.LastIndexOf(",")) & ")"
                    End If
                    sFiltroSelect = "Id_Objeto_Unico_Workflow IN " & sPendientesModificacionTecnica
                Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.Historicos
                    'se muestra los documentos que estan visados
                    sFiltroSelect = "Fecha_Visado NOT IS NULL"
                    ' Historic rows are listed by most recent visa first instead of entry date.
                    sOrden = "Fecha_Visado DESC"
            End Select

            ' Applies to every relation, so the checked relations regain the type condition that
            ' the IN filter dropped; for example, type 7 with Historicos gives "Fecha_Visado NOT
            ' IS NULL AND Id_Tipo_Documento_Titulo = 7".
            If iIdTipoDocumento <> -1 Then sFiltroSelect = sFiltroSelect & " AND " & "Id_Tipo_Documento_Titulo = " & iIdTipoDocumento
            ' Returns the matching rows of the caller's table in sOrden order, or an empty array
            ' when none match.
            aDocumentos = dtDocumentos.Select(sFiltroSelect, sOrden)

            Return aDocumentos

        Catch ex As LogSavedException
            ' An error that was already logged is passed on unchanged, so it is not logged twice.
            Throw ex
        Catch ex As Exception
            ' Any other error is written to the log file once and replaced by LogSavedException,
            ' which tells callers that logging is done.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Devuelve los documentos de un expediente
    ''' </summary>
    Public Function GetDocumentosFiltrado(ByVal dtDocumentos As DataTable,
                                          ByVal dSetTipos As DataSet,
                                          ByVal iIdGrupoTematico As ComponentesDeServidor.Constantes.tiposGrupostematicos,
                                          ByVal iIdFase As ComponentesDeServidor.Constantes.tiposFases,
                                          ByVal iIdRelacion As ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones,
                                          iIdioma As Integer,
                                          Optional ByVal iIdTipoDocumento As Integer = CType(-1, Integer)) As DataRow()
        Dim sTiposDocumentosTitulos As String = "("
        Dim oTipoDocumentoTitulo As DataRow()
        Dim oDocumento As DataRow
        Dim sPendientesModificacionTecnica As String = "("
        Dim aDocumentos As DataRow() = Nothing
        Dim sFiltroSelect As String = ""
        Dim sOrden As String = ""
        ' Stays empty in this method and is passed as is to each GetNivelConcurrencia call.
        Dim nivelConcurrencia As String = ""
        Try
            'se saca la lista de los tipos de documentos que hay en la fase indicada
            sFiltroSelect = "Id_Tipo_Grupo_Tematico = " & iIdGrupoTematico & " AND " &
                            "Id_Tipo_Fase = " & iIdFase
            ' Rows of this table tie a thematic group and a phase to the document types allowed in
            ' it; the caller's dSetTipos must contain the table.
            oTipoDocumentoTitulo = dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroSelect)
            ' With no allowed types, no filtering happens and the method returns Nothing rather
            ' than an empty array.
            If oTipoDocumentoTitulo IsNot Nothing AndAlso oTipoDocumentoTitulo.Length > 0 Then
                If iIdTipoDocumento = -1 Then
                    For Each oDocumento In oTipoDocumentoTitulo
                        ' The phase's types build "(3,5,9,", which is trimmed to "(3,5,9)" below;
                        ' a repeated id does no harm inside IN.
                        sTiposDocumentosTitulos = sTiposDocumentosTitulos & oDocumento.Item("Id_Tipo_Documento_Titulo") & ","
                    Next
                    sTiposDocumentosTitulos = sTiposDocumentosTitulos.Substring(0, sTiposDocumentosTitulos.LastIndexOf(",")) & ")"
                Else
                    ' A given type replaces the phase list outright and is not checked against the
                    ' types of the phase.
                    sTiposDocumentosTitulos = "(" & iIdTipoDocumento.ToString & ")"
                End If

                ' The column is added to the caller's own table when it is missing, so this call
                ' changes the DataTable passed in; it gets the default string type.
                If Not dtDocumentos.Columns.Contains("NivelConcurrencia") Then dtDocumentos.Columns.Add("NivelConcurrencia")
                ' Every row is filled, not only those that pass the filter below, and the returned
                ' rows carry this value.
                For Each oDocumento In dtDocumentos.Rows
                    oDocumento.Item("NivelConcurrencia") = GetNivelConcurrencia(oDocumento.Item("Id_Tipo_Documento_Titulo"), nivelConcurrencia, oDocumento.Item("Id_Tipo_Rama"), iIdioma)
                Next

                sOrden = "Fecha_Entrada DESC"
                ' Each relation below adds to this type restriction with AND.
                sFiltroSelect = "Id_Tipo_Documento_Titulo IN " & sTiposDocumentosTitulos

                Select Case iIdRelacion
                    Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.Ninguno
                        'no se muestra ningún documento
                        sFiltroSelect = sFiltroSelect & " AND " & "Id_Objeto_Unico_Workflow < 0"
                    Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.Pendientes
                        'se muestra los documentos que no han sido visados y no están en ciertos estados
                        sFiltroSelect = sFiltroSelect & " AND " & "Id_Objeto_Unico_Workflow > 0 AND Fecha_Visado IS NULL"
                    Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.NecesitanModificacion
                        'se muestra los documentos que estan devueltos en avalista o rechazados
                        For Each oDocumento In dtDocumentos.Select(sFiltroSelect & " AND " & "Id_Objeto_Unico_Workflow > 0 AND Fecha_Visado IS NULL")
                            'PendienteModificacionTecnica
                            If ComprobarEstados(oDocumento.Item("Id_Expediente"), oDocumento.Item("Id_Documento"), Constantes.EstadosDocumento.PendienteModificacionTecnica) Then
                                sPendientesModificacionTecnica &= oDocumento.Item("Id_Objeto_Unico_Workflow") & ","
                            End If
                        Next
                        If sPendientesModificacionTecnica = "(" Then
                            ' With no match the list becomes "(0)", as in
                            ' GetDocumentosFiltradoRelacion.
                            sPendientesModificacionTecnica += "0)"
                        Else
                            sPendientesModificacionTecnica = sPendientesModificacionTecnica.Substring(0, sPendientesModificacionTecnica.LastIndexOf(",")) & ")"
                        End If
                        ' Appended rather than replaced, so the type IN list stays in force
                        ' together with the workflow ids.
                        sFiltroSelect = sFiltroSelect & " AND " & "Id_Objeto_Unico_Workflow IN " & sPendientesModificacionTecnica
                    Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.Historicos
                        'se muestra los documentos que estan visados
                        sFiltroSelect = sFiltroSelect & " AND " & "Fecha_Visado NOT IS NULL"
                        sOrden = "Fecha_Visado DESC"
                End Select
                ' Relation values with no case here keep only the type restriction, ordered by
                ' Fecha_Entrada.
                aDocumentos = dtDocumentos.Select(sFiltroSelect, sOrden)
            End If

            Return aDocumentos

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Devuelve los documentos de un expediente
    ''' </summary>
    Public Function GetDocumentos(ByVal iIdExpediente As Integer,
                                  ByVal iIdGrupoTematico As ComponentesDeServidor.Constantes.tiposGrupostematicos,
                                  ByVal iIdFase As ComponentesDeServidor.Constantes.tiposFases,
                                  ByVal iIdRelacion As ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones,
                                  Optional ByVal iIdTipoDocumento As Integer = CType(-1, Integer)) As DataRow()
        Dim oTablas_Tipos As TablasTipos
        Dim sqlComando As IDbCommand
        Dim dSet As DataSet
        Dim dSetAuxiliar As DataSet
        Dim oTipoDocumentoTitulo As DataRow()
        Dim sTiposDocumentosTitulos As String = "("
        Dim oDocumento As DataRow
        Dim aDocumentos As DataRow() = Nothing
        Dim oDocumentos As DataTable
        Dim sFiltroSelect As String = ""
        Dim sOrden As String = ""
        Dim iIdExpedienteAntecedente As Integer

        Try
            dSet = New DataSet
            oTablas_Tipos = New TablasTipos
            ' The type table is loaded into a fresh DataSet on every call, not taken from the
            ' caller.
            oTablas_Tipos.DameTabla(dSet, "Tipos_Wizard_Documentos_Grupos_Tematicos")

            'se saca la lista de los tipos de documentos que hay en la fase indicada
            sFiltroSelect = "Id_Tipo_Grupo_Tematico = " & iIdGrupoTematico & " AND " &
                            "Id_Tipo_Fase = " & iIdFase
            oTipoDocumentoTitulo = dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltroSelect)
            If oTipoDocumentoTitulo IsNot Nothing AndAlso oTipoDocumentoTitulo.Length > 0 Then
                ' Same type list rule as GetDocumentosFiltrado: all types of the phase, or only
                ' the one given.
                If iIdTipoDocumento = -1 Then
                    For Each oDocumento In oTipoDocumentoTitulo
                        sTiposDocumentosTitulos = sTiposDocumentosTitulos & oDocumento.Item("Id_Tipo_Documento_Titulo") & ","
                    Next
                    sTiposDocumentosTitulos = sTiposDocumentosTitulos.Substring(0, sTiposDocumentosTitulos.LastIndexOf(",")) & ")"
                Else
                    sTiposDocumentosTitulos = "(" & iIdTipoDocumento.ToString & ")"
                End If
                dSetAuxiliar = New DataSet
                'COGER EXPEDIENTE ANTECENDETE SI LO HAY
                sqlComando = Consultas.dbCmdSelectExpediente(iIdExpediente)
                ' Rows(0) below expects the query to return the expediente; an empty result
                ' throws, which is logged and surfaces as LogSavedException.
                Database.Item("DBCentral").GetDataSetFromQuery(sqlComando, dSetAuxiliar, "Expediente")
                ' The antecedent is held as a code; a null or empty code means there is none, and
                ' id 0 is used.
                If dSetAuxiliar.Tables("Expediente").Rows(0).Item("Antecedente") Is DBNull.Value OrElse dSetAuxiliar.Tables("Expediente").Rows(0).Item("Antecedente") = "" Then
                    iIdExpedienteAntecedente = 0
                Else
                    Dim expediente As New Expediente
                    ' A non-empty code is turned into an expediente id through
                    ' GetIdExpedienteCodigo.
                    iIdExpedienteAntecedente = expediente.GetIdExpedienteCodigo(dSetAuxiliar.Tables("Expediente").Rows(0).Item("Antecedente"))
                End If
                sqlComando = Consultas.dbCmdSelectDocumentos(iIdExpediente)
                Database.Item("DBCentral").GetDataSetFromQuery(sqlComando, dSetAuxiliar, "Documentos_Expediente")
                ' This query runs even when there is no antecedent, with id 0.
                sqlComando = Consultas.dbCmdSelectDocumentos(iIdExpedienteAntecedente)
                Database.Item("DBCentral").GetDataSetFromQuery(sqlComando, dSetAuxiliar, "Documentos_Expediente_Antecedente")

                ' Exit Function returns the function's default value, Nothing, when the documents
                ' table was not created.
                If dSetAuxiliar.Tables("Documentos_Expediente") Is Nothing Then
                    aDocumentos = Nothing
                    Exit Function
                End If
                ' A copy is taken so antecedent rows can be appended without altering the table in
                ' dSetAuxiliar.
                oDocumentos = dSetAuxiliar.Tables("Documentos_Expediente").Copy()

                If Not dSetAuxiliar.Tables("Documentos_Expediente_Antecedente") Is Nothing Then
                    For Each oDocumento In dSetAuxiliar.Tables("Documentos_Expediente_Antecedente").Rows
                        ' ItemArray adds values by position, so both queries must return the same
                        ' columns in the same order; antecedent documents then go through the same
                        ' filter and sort as the expediente's own.
                        oDocumentos.Rows.Add(oDocumento.ItemArray)
                    Next
                End If

                sOrden = "Fecha_Entrada DESC"
                sFiltroSelect = "Id_Tipo_Documento_Titulo IN " & sTiposDocumentosTitulos

                ' This method has no NecesitanModificacion case and no ComprobarEstados call, so
                ' that value keeps only the type filter.
                Select Case iIdRelacion
                    Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.Ninguno
                        'no se muestra ningún documento
                        sFiltroSelect = sFiltroSelect & " AND Id_Objeto_Unico_Workflow < 0"
                    Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.Pendientes
                        'se muestra los documentos que no han sido visados y no están en ciertos estados
                        sFiltroSelect = sFiltroSelect & " AND Id_Objeto_Unico_Workflow > 0 AND Fecha_Visado IS NULL"
                    Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.Historicos
                        'se muestra los documentos que estan visados
                        sFiltroSelect = sFiltroSelect & " AND Fecha_Visado NOT IS NULL"
                        sOrden = "Fecha_Visado DESC"
                End Select
                ' Sorting covers the merged rows, so documents from both expedientes are
                ' interleaved by date.
                aDocumentos = oDocumentos.Select(sFiltroSelect, sOrden)
            End If

            Return aDocumentos

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve los ids de documentación para insertar el modelo de documentación
    ''' </summary>
    ''' <param name="iIdTipoDocumentoTituloSeleccionado">Id de tipo de documento titulo</param>
    ''' <param name="iIdTipoDocumentoTituloACambiar">Id de tipo de documento titulo</param>
    Public Function GetIdsEstructuraDocumentalTipoDocumento(ByVal iIdTipoDocumentoTituloSeleccionado As Integer,
                                                            ByVal iIdTipoDocumentoTituloACambiar As Integer,
                                                            ByVal oIdsEstructurasAInsertar As ArrayList,
                                                            ByVal iIdioma As Integer) As DataSet
        Dim oTablas_Tipos As TablasTipos
        Dim dSetRes As DataSet
        Dim dSet As DataSet
        Dim dtEstructura As DataTable
        Dim oDataRowPrimero As DataRow
        Dim oDataRow As DataRow
        Dim oDataRowInsert As DataRow
        Dim aoDataRow As DataRow()
        Dim dtFila As DataRow()
        Dim sFiltroSelect As String
        Dim iIdGrupoDocumental As Integer
        Dim iOrden As Integer

        Try
            dSetRes = New DataSet
            ' One row is produced per structure entry; Id_Documentacion_Padre is null for
            ' top-level entries.
            dtEstructura = New DataTable("Estructuras")
            dtEstructura.Columns.Add("Id_Documentacion", System.Type.GetType("System.Int32"))
            dtEstructura.Columns.Add("Id_Documentacion_Padre", System.Type.GetType("System.Int32"))
            dtEstructura.Columns.Add("Orden", System.Type.GetType("System.Int32"))
            dtEstructura.Columns.Add("Nombre")
            dtEstructura.Columns.Add("Descripcion")
            dtEstructura.Columns.Add("Imagen")

            dSet = New DataSet
            oTablas_Tipos = New TablasTipos

            ' All six type tables are loaded into one DataSet for the lookups below.
            oTablas_Tipos.DameTabla(dSet, "Tipos_Documentos_Titulos")
            oTablas_Tipos.DameTabla(dSet, "Tipos_Documentos_Grupos_Documentales")
            oTablas_Tipos.DameTabla(dSet, "Tipos_Documentacion")
            oTablas_Tipos.DameTabla(dSet, "Tipos_Documentacion_Idiomas")
            oTablas_Tipos.DameTabla(dSet, "Tipos_Grupos_Documentales_Documentacion")
            oTablas_Tipos.DameTabla(dSet, "Tipos_Grupos_Documentales_Documentacion_Idiomas")

            sFiltroSelect = "Fecha_Final IS NULL AND " &
                            "Id_Tipo_Documento = " & iIdTipoDocumentoTituloSeleccionado
            ' The first open row for the selected type gives the documental group; if there is
            ' none, iIdGrupoDocumental stays 0 and the filters below look for group 0.
            If dSet.Tables("Tipos_Documentos_Grupos_Documentales").Select(sFiltroSelect).Length > 0 Then
                iIdGrupoDocumental = dSet.Tables("Tipos_Documentos_Grupos_Documentales").Select(sFiltroSelect)(0).Item("Id_Grupo_Documental")
            End If

            ' OrdenInt is an Int32 copy of Orden, so sorting is numeric whatever Orden's column
            ' type; as text, "10" would sort before "2". The check stops the column from being
            ' added twice.
            If dSet.Tables("Tipos_Grupos_Documentales_Documentacion").Columns("OrdenInt") Is Nothing Then
                dSet.Tables("Tipos_Grupos_Documentales_Documentacion").Columns.Add("OrdenInt", System.Type.GetType("System.Int32"))
                For Each oDataRowPrimero In dSet.Tables("Tipos_Grupos_Documentales_Documentacion").Rows
                    oDataRowPrimero.Item("OrdenInt") = CInt(oDataRowPrimero.Item("Orden"))
                Next
            End If

            sFiltroSelect = "Fecha_Final IS NULL AND " &
                            "Id_Documentacion_Padre IS NULL AND " &
                            "Id_Grupo_Documental = " & iIdGrupoDocumental
            ' Top-level entries are the open rows with no parent in this group, in numeric order.
            aoDataRow = dSet.Tables("Tipos_Grupos_Documentales_Documentacion").Select(sFiltroSelect, "OrdenInt")
            ' Highest top-level OrdenInt, used to place the extra entry after all the others.
            ' For example, top-level orders 1, 2 and 7 give 7, and the extra entry gets 8.
            ' When the group has no open top-level rows, iOrden stays 0.
            If aoDataRow.Length > 0 Then iOrden = CInt(dSet.Tables("Tipos_Grupos_Documentales_Documentacion").Select(sFiltroSelect, "OrdenInt DESC")(0).Item("OrdenInt"))

            ' Each top-level entry is followed directly by its own children, so the result lists a
            ' parent, then its subentries; only one level of children is read.
            For Each oDataRowPrimero In aoDataRow
                sFiltroSelect = "Id_Documentacion = " & oDataRowPrimero.Item("Id_Documentacion")
                'buscar el nombre del documento en documentacion, si no está y no es opcional insertar
                If dSet.Tables("Tipos_Documentacion").Select(sFiltroSelect).Length > 0 Then
                    ' Opcional 1 is kept only when the caller listed its id, values above 1 are
                    ' never kept, and values below 1 are always kept.
                    If oDataRowPrimero.Item("Opcional") >= 1 Then
                        'Es opcional y se ha añadido al modelo, lo metemos
                        If oDataRowPrimero.Item("Opcional") = 1 AndAlso oIdsEstructurasAInsertar.Contains(CInt(oDataRowPrimero.Item("Id_Documentacion"))) Then
                            oDataRowInsert = dtEstructura.NewRow
                            oDataRowInsert.Item("Id_Documentacion") = oDataRowPrimero.Item("Id_Documentacion")
                            oDataRowInsert.Item("Id_Documentacion_Padre") = oDataRowPrimero.Item("Id_Documentacion_Padre")
                            oDataRowInsert.Item("Orden") = oDataRowPrimero.Item("OrdenInt")
                            ' The name comes from DameNombreDocumentacion, which prefers the
                            ' group's overwritten name for the language.
                            oDataRowInsert.Item("Nombre") = DameNombreDocumentacion(CInt(oDataRowPrimero.Item("Id_Documentacion")), iIdGrupoDocumental, iIdioma)
                            sFiltroSelect = "Id_Documentacion = " & oDataRowPrimero.Item("Id_Documentacion")
                            ' Descripcion is taken from the first row for this Id_Documentacion,
                            ' with no language or group condition; if no row exists, (0) throws
                            ' and the call ends with LogSavedException.
                            oDataRowInsert.Item("Descripcion") = dSet.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(sFiltroSelect)(0).Item("Descripcion_Contenido_Carpeta")
                            oDataRowInsert.Item("Imagen") = dSet.Tables("Tipos_Documentacion").Select(sFiltroSelect)(0).Item("Recurso_Imagen")
                            dtEstructura.Rows.Add(oDataRowInsert)
                        End If
                    Else
                        'No es opcional, lo metemos
                        oDataRowInsert = dtEstructura.NewRow
                        oDataRowInsert.Item("Id_Documentacion") = oDataRowPrimero.Item("Id_Documentacion")
                        oDataRowInsert.Item("Id_Documentacion_Padre") = oDataRowPrimero.Item("Id_Documentacion_Padre")
                        oDataRowInsert.Item("Orden") = oDataRowPrimero.Item("OrdenInt")
                        oDataRowInsert.Item("Nombre") = DameNombreDocumentacion(CInt(oDataRowPrimero.Item("Id_Documentacion")), iIdGrupoDocumental, iIdioma)
                        sFiltroSelect = "Id_Documentacion = " & oDataRowPrimero.Item("Id_Documentacion")
                        oDataRowInsert.Item("Descripcion") = dSet.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(sFiltroSelect)(0).Item("Descripcion_Contenido_Carpeta")
                        oDataRowInsert.Item("Imagen") = dSet.Tables("Tipos_Documentacion").Select(sFiltroSelect)(0).Item("Recurso_Imagen")
                        dtEstructura.Rows.Add(oDataRowInsert)
                    End If
                Else
                    Continue For
                End If
                'hay subnivel
                sFiltroSelect = "Fecha_Final IS NULL AND " &
                                "Id_Documentacion_Padre = " & oDataRowPrimero.Item("Id_Documentacion") & " AND " &
                                "Id_Grupo_Documental = " & iIdGrupoDocumental
                ' An optional top-level entry that was not kept still reaches this point, so its
                ' children can be added without it.
                dtFila = dSet.Tables("Tipos_Grupos_Documentales_Documentacion").Select(sFiltroSelect, "OrdenInt")
                For Each oDataRow In dtFila
                    sFiltroSelect = "Id_Documentacion = " & oDataRow.Item("Id_Documentacion")
                    'buscar el nombre del documento en documentacion, si no está y no es opcional insertar
                    If dSet.Tables("Tipos_Documentacion").Select(sFiltroSelect).Length > 0 Then
                        ' Children follow the same Opcional rule as top-level entries.
                        If oDataRow.Item("Opcional") >= 1 Then
                            'Es opcional y se ha añadido al modelo, lo metemos
                            If oDataRow.Item("Opcional") = 1 AndAlso oIdsEstructurasAInsertar.Contains(CInt(oDataRow.Item("Id_Documentacion"))) Then
                                oDataRowInsert = dtEstructura.NewRow
                                oDataRowInsert.Item("Id_Documentacion") = oDataRow.Item("Id_Documentacion")
                                oDataRowInsert.Item("Id_Documentacion_Padre") = oDataRow.Item("Id_Documentacion_Padre")
                                oDataRowInsert.Item("Orden") = oDataRow.Item("OrdenInt")
                                oDataRowInsert.Item("Nombre") = DameNombreDocumentacion(CInt(oDataRow.Item("Id_Documentacion")), iIdGrupoDocumental, iIdioma)
                                sFiltroSelect = "Id_Documentacion = " & oDataRow.Item("Id_Documentacion")
                                oDataRowInsert.Item("Descripcion") = dSet.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(sFiltroSelect)(0).Item("Descripcion_Contenido_Carpeta")
                                oDataRowInsert.Item("Imagen") = dSet.Tables("Tipos_Documentacion").Select(sFiltroSelect)(0).Item("Recurso_Imagen")
                                dtEstructura.Rows.Add(oDataRowInsert)
                            End If
                        Else
                            'No es opcional, lo metemos
                            oDataRowInsert = dtEstructura.NewRow
                            oDataRowInsert.Item("Id_Documentacion") = oDataRow.Item("Id_Documentacion")
                            oDataRowInsert.Item("Id_Documentacion_Padre") = oDataRow.Item("Id_Documentacion_Padre")
                            oDataRowInsert.Item("Orden") = oDataRow.Item("OrdenInt")
                            oDataRowInsert.Item("Nombre") = DameNombreDocumentacion(CInt(oDataRow.Item("Id_Documentacion")), iIdGrupoDocumental, iIdioma)
                            sFiltroSelect = "Id_Documentacion = " & oDataRow.Item("Id_Documentacion")
                            oDataRowInsert.Item("Descripcion") = dSet.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(sFiltroSelect)(0).Item("Descripcion_Contenido_Carpeta")
                            oDataRowInsert.Item("Imagen") = dSet.Tables("Tipos_Documentacion").Select(sFiltroSelect)(0).Item("Recurso_Imagen")
                            dtEstructura.Rows.Add(oDataRowInsert)
                        End If
                    Else
                        Continue For
                    End If
                Next
            Next
            ' New Integer is 0, so the extra entry is added whenever a nonzero target type id is
            ' passed.
            If Not iIdTipoDocumentoTituloACambiar = New Integer Then
                'añadir "Aportación de documentación" siempre y cuando el tipo de documento titulo al que se cambia tenga algún documento
                oDataRowInsert = dtEstructura.NewRow
                ' The entry sits at top level (null parent) after the highest top-level order; for
                ' a group with no top-level rows, iOrden 0 gives Orden 1.
                oDataRowInsert.Item("Id_Documentacion") = 100
                oDataRowInsert.Item("Id_Documentacion_Padre") = DBNull.Value
                oDataRowInsert.Item("Orden") = iOrden + 1
                ' Group 0 is passed, so an overwritten name is looked up only under group 0 before
                ' the plain language name is used.
                oDataRowInsert.Item("Nombre") = DameNombreDocumentacion(100, 0, iIdioma)
                sFiltroSelect = "Id_Documentacion = " & 100
                ' Here Descripcion comes from Tipos_Documentacion_Idiomas, from the first row for
                ' this id whatever its language.
                oDataRowInsert.Item("Descripcion") = dSet.Tables("Tipos_Documentacion_Idiomas").Select(sFiltroSelect)(0).Item("Descripcion")
                oDataRowInsert.Item("Imagen") = dSet.Tables("Tipos_Documentacion").Select(sFiltroSelect)(0).Item("Recurso_Imagen")
                dtEstructura.Rows.Add(oDataRowInsert)
            End If

            ' The returned DataSet holds only the Estructuras table.
            dSetRes.Tables.Add(dtEstructura)

            Return dSetRes
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Return has already captured dSetRes, so clearing these locals does not affect the
            ' DataSet given to the caller.
            dSet = Nothing
            dSetRes = Nothing
            oTablas_Tipos = Nothing
            dtEstructura = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el nombre de una documentación, el sobrescrito del grupo documental o el del idioma indicado
    ''' </summary>
    Public Function DameNombreDocumentacion(ByVal iIdDocumentacion As Integer, ByVal iIdGrupoDocumental As Integer, ByVal iIdioma As Byte) As String
        ' iIdioma is a Byte, so Integer arguments outside 0–255 fail when converted at the
        ' call. The group's overwritten name for the requested language is used when it
        ' exists. Otherwise the name for the language is used, and Nothing is returned
        ' if neither exists.
        Dim oTablas_Tipos As TablasTipos
        Dim dSet As DataSet
        Dim sFiltroSelect As String
        Dim aDataRow As DataRow()
        Dim sNombreDocumentacion As String

        Try
            ' Both tables are loaded into a new DataSet on every call, and the structure builder
            ' calls this once for each entry it adds.
            dSet = New DataSet
            oTablas_Tipos = New TablasTipos

            oTablas_Tipos.DameTabla(dSet, "Tipos_Documentacion_Idiomas")
            oTablas_Tipos.DameTabla(dSet, "Tipos_Grupos_Documentales_Documentacion_Idiomas")

            sFiltroSelect = "Id_documentacion=" & iIdDocumentacion.ToString & " And " &
                            "id_grupo_documental=" & iIdGrupoDocumental.ToString & " AND " &
                            "Id_Idioma = " & iIdioma
            ' Only the first matching row is read.
            aDataRow = dSet.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(sFiltroSelect)
            If aDataRow.Length > 0 Then
                If Not aDataRow(0).Item("Nombre_Documentacion_SobreEscrito") Is DBNull.Value Then
                    sNombreDocumentacion = aDataRow(0).Item("Nombre_Documentacion_SobreEscrito")
                End If
            End If

            ' sNombreDocumentacion starts as Nothing, and VB string equality treats Nothing as
            ' equal to "", so the fallback runs when no overwritten name was found and also when
            ' that name is an empty string.
            If sNombreDocumentacion = "" Then
                sFiltroSelect = "Id_Documentacion = " & iIdDocumentacion.ToString & " AND " &
                                "Id_Idioma = " & iIdioma
                aDataRow = dSet.Tables("Tipos_Documentacion_Idiomas").Select(sFiltroSelect)
                If aDataRow.Length > 0 Then
                    ' The fallback filters by documentation and language only, with no group
                    ' condition.
                    sNombreDocumentacion = aDataRow(0).Item("Nombre")
                End If
            End If

            Return sNombreDocumentacion

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad.Constantes
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Comunicaciones
Imports Generic.Log.Server
Imports Generic.Log
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.WorkFlow
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor.Referencias.Constantes

Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject
#Region "Constantes"

#End Region


    ''' <summary>
    ''' Returns True when at least one economic concept, of any status, exists for the document in
    ''' either the standard or the Nav query of ResumenesEconomicos; with no rows the Boolean return
    ''' value keeps its default False.
    ''' </summary>
    Public Function bHayConceptosGeneradosEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim oResumenes As ResumenesEconomicos
        Try

            oResumenes = New ResumenesEconomicos

            ' An empty filter applies no status restriction, so every concept row of the document
            ' counts.
            Dim sFiltro As String = ""

            Dim dTable As DataTable = oResumenes.dTableGetConceptosEconomicosDocumentoFiltro(iIdExpediente, iIdDocumento, sFiltro)
            ' Rows of the Nav query are appended onto the first table, so the count below covers
            ' both sources and a concept found in only one of them is enough for True.
            Utilities.AppendRowsToDataTable(dTable, oResumenes.dTableGetConceptosEconomicosDocumentoFiltroNav(iIdExpediente, iIdDocumento, sFiltro))

            If dTable.Rows.Count > 0 Then
                bHayConceptosGeneradosEnDocumento = True
            End If
        Catch exLog As LogSavedException
            ' A LogSavedException has already been logged where it arose, so it passes through
            ' unchanged; any other exception is written to the log once and replaced by a new
            ' LogSavedException, the pattern every method in this class follows.
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oResumenes = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the same combined standard and Nav lookup as the two-argument overload and decides True
    ''' or False in the same way.
    ''' </summary>
    Public Function bHayConceptosGeneradosEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bComprobarEfectosAnulados As Boolean) As Boolean
        Dim oResumenes As ResumenesEconomicos
        Try

            oResumenes = New ResumenesEconomicos

            Dim sFiltro As String = ""

            Dim dTable As DataTable = oResumenes.dTableGetConceptosEconomicosDocumentoFiltro(iIdExpediente, iIdDocumento, sFiltro)
            Utilities.AppendRowsToDataTable(dTable, oResumenes.dTableGetConceptosEconomicosDocumentoFiltroNav(iIdExpediente, iIdDocumento, sFiltro))


            If dTable.Rows.Count > 0 Then
                bHayConceptosGeneradosEnDocumento = True
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oResumenes = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Turns a workflow object id into its expediente and documento through a DBCentral query, then
    ''' delegates to the two-argument overload.
    ''' </summary>
    Public Function bHayConceptosGeneradosEnDocumento(ByVal iIdObjetoWorkflow As Integer) As Boolean
        Dim dSet As DataSet
        Try

            Dim dbCmd As IDbCommand
            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer

            dSet = New DataSet
            dbCmd = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "InfoFromWorkflow")

            ' When the workflow id matches no row, both ids keep their default 0 and the lookup
            ' still runs, for expediente 0 and documento 0.
            If dSet.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                ' Tables(0) is the InfoFromWorkflow table just filled, the only table in this new
                ' DataSet; only the first matching row is read.
                iIdExpediente = dSet.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = dSet.Tables(0).Rows(0).Item("id_documento")
            End If

            Return bHayConceptosGeneradosEnDocumento(iIdExpediente, iIdDocumento)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet = Nothing
        End Try
    End Function

    ''' <summary> 
    ''' Indica si hay algun concepto cobrado para el documento 
    ''' </summary> 
    ''' <param name="iIdExpediente">Id del Expediente</param> 
    ''' <param name="iidDocumento">Id del Documento</param> 
    ''' <returns>Boolean</returns> 
    ''' <remarks> 
    ''' </remarks> 


    Public Function bHayConceptosCobradosEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Try
            ' Passing -1 for both entities turns off both entity filters, and because -1 is not 0
            ' the confirmed-billable-effects test in the four-argument overload never runs from
            ' this call.
            Return bHayConceptosCobradosEnDocumento(iIdExpediente, iIdDocumento, -1, -1)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary> 
    ''' Indica si hay algun concepto cobrado para el documento 
    ''' </summary> 
    ''' <param name="iIdExpediente">Id del Expediente</param> 
    ''' <param name="iidDocumento">Id del Documento</param> 
    ''' <returns>Boolean</returns> 
    ''' <remarks> 
    ''' </remarks> 


    Public Function bHayConceptosCobradosEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadEmisora As Integer, ByVal iIdEntidadDestino As Integer) As Boolean
        ' Decides whether any collected concept exists for the document, optionally limited to one
        ' issuing and one destination entity, by querying the standard ResumenesEconomicos source
        ' with a status filter.
        Dim oResumenes As ResumenesEconomicos
        Try

            oResumenes = New ResumenesEconomicos

            ' The filter is a text expression built by concatenation; for example emisora 15 and
            ' destino -1 produce Estatus_Concepto in ('C','Z','T') And  id_entidad_emisora= 15 And
            ' identificador<> 6, keeping only concepts with one of those three status codes.
            Dim sFiltro As String = "Estatus_Concepto in ("
            sFiltro &= "'C','Z','T')"
            'Filtro para la minuta
            If iIdEntidadEmisora <> -1 Then
                sFiltro += " And  id_entidad_emisora= " & iIdEntidadEmisora.ToString
            End If
            ' -1 is the value meaning no restriction on that entity; any other value, 0 included,
            ' adds an equality condition on the column.
            If iIdEntidadDestino <> -1 Then
                sFiltro += " And  id_entidad_destino= " & iIdEntidadDestino.ToString
            End If

            ' This exclusion is appended unconditionally, so it applies to every call whatever the
            ' entity arguments are.
            sFiltro += " And identificador<> " & 6

            Dim m_Table As DataTable
            ' Only the standard query is consulted here, not the Nav counterpart that the
            ' generated-concepts checks add.
            m_Table = oResumenes.dTableGetConceptosEconomicosDocumentoFiltro(iIdExpediente, iIdDocumento, sFiltro)
            If m_Table.Rows.Count > 0 Then
                ' Matching rows give True, but when iIdEntidadEmisora is exactly 0 the next test
                ' can reverse it: if the confirmed billable effects in the document total 0, the
                ' result becomes False. AndAlso keeps that amount query from running for any other
                ' emisora.
                bHayConceptosCobradosEnDocumento = True
                'Miramos si tiene efectos facturables confirmados

                    If iIdEntidadEmisora = 0 AndAlso oResumenes.dGetImporteEfectosFacturablesEntidadConfirmadosEnDocumento(iIdExpediente, iIdDocumento) = 0 Then
                        bHayConceptosCobradosEnDocumento = False
                    End If

            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oResumenes = Nothing
        End Try
    End Function


#Region "Funciones de comprobacion de las cantidades economicas satisfechas"
    ''' <summary>
    ''' Gathers into one DataSet the colegiados, encargantes and profesionales of the document from
    ''' DBCentral and two concept lists from DBCentralNavision, each under its own table-name
    ''' constant; it returns the raw tables without checking any rows.
    ''' </summary>
    Public Function dSetGetConceptosEconomicosInfoParaAvisosAutomaticos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet

        Dim dSet As DataSet
        Dim dbCmdSelectColegiados As IDbCommand
        Dim dbCmdSelectEncargantes As IDbCommand
        Dim dbCmdSelectEstado As IDbCommand
        Dim dbCmdSelectProfesionales As IDbCommand

        Try

            dSet = New DataSet

            dbCmdSelectColegiados = Consultas.dbCmdSelectConceptosEconomicosInfoColegiadosNombre(iIdExpediente, iIdDocumento)
            ' Each GetDataSetFromQuery call fills the shared DataSet under the table name passed,
            ' so one DataSet collects every result.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectColegiados, dSet, CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS)

            dbCmdSelectEncargantes = Consultas.dbCmdSelectConceptosEconomicosInfoEncargantesNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEncargantes, dSet, CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES)

            'automaticos creados
            dbCmdSelectEstado = Consultas.dbCmdSelectConceptosEconomicosDocumento(iIdExpediente, iIdDocumento, True, False)
            ' The same command variable is reused for both concept queries; they differ only in
            ' the first flag, True here and False next, and their results go to separate tables,
            ' CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS and CONCEPTOS_ECONOMICOS_INFO_MINUTAS.
            Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectEstado, dSet, CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS)

            'automaticos creados minutas
            dbCmdSelectEstado = Consultas.dbCmdSelectConceptosEconomicosDocumento(iIdExpediente, iIdDocumento, False, False)
            Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectEstado, dSet, CONCEPTOS_ECONOMICOS_INFO_MINUTAS)

            dbCmdSelectProfesionales = Consultas.dbCmdSelectConceptosEconomicosInfoProfesionalesNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectProfesionales, dSet, CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES)

            Return dSet

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Setting the references to Nothing only drops these local variables; the returned
            ' DataSet is unaffected.
            dbCmdSelectColegiados = Nothing
            dbCmdSelectEncargantes = Nothing
            dbCmdSelectEstado = Nothing
            dbCmdSelectProfesionales = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Comprueba si las cantidades economicas estan satisfechas para todos los documentos implicados en una lista de resumenes economicos
    ''' </summary>
    ''' <param name="dTableResumenes">DataTable con la lista de resumenes a comprobar</param>
    ''' <returns>DataSet con las cantidades economicas satisfechas:
    ''' - Tabla Documentos_Cantidades_Satisfechas: Tabla de documentos->ID_Expediente,ID_Documento,Este_Documento,ID_Entidad_registral,Entidad_Presentadora,Numero_Registro</returns>
    ''' <remarks></remarks>
    Public Function dSetResumenDocumentosCantidadesEconomicasSatisfechasSinRetirar(ByVal dTableResumenes As DataTable) As DataSet

        ' Expands each resumen row into its implicated documents and returns a DataSet whose
        ' Documentos_Cantidades_Satisfechas table holds one row per distinct document whose
        ' economic amounts are satisfied and which is not in the Retirado state. When no document
        ' qualifies, that table is never created and the returned DataSet has no tables.
        Dim dsCantidadesEconomicas As DataSet
        Dim dsDocsImplicadosEnResumen As DataSet
        Dim drDocResumen As DataRow
        Dim dbCmdSelectDocImpl As IDbCommand
        Dim iIndice As Integer
        Dim iIndexDocs As Integer
        Dim bYaIncluido As Boolean
        Dim Documento As Documento
        Dim oResumenes As ResumenesEconomicos

        Try


            dsCantidadesEconomicas = New DataSet
            Documento = New Documento
            oResumenes = New ResumenesEconomicos


            ' dTableResumenes must have an id_resumen column; each value goes to
            ' dSetGetResumenDocumentosImplicados, whose RESUMEN_DOCUMENTOS table lists the
            ' documents of that resumen.
            For iIndice = 0 To dTableResumenes.Rows.Count - 1
                'Por cada resumen
                'Cargamos tabla de docs imlicados
                dsDocsImplicadosEnResumen = oResumenes.dSetGetResumenDocumentosImplicados(dTableResumenes.Rows(iIndice).Item("id_resumen"))
                ' The same document can be listed under several resumenes, which is why each one
                ' is checked against the output before any work is done.
                For iIndexDocs = 0 To dsDocsImplicadosEnResumen.Tables(RESUMEN_DOCUMENTOS).Rows.Count - 1
                    'Por cada documento implicado
                    drDocResumen = dsDocsImplicadosEnResumen.Tables(RESUMEN_DOCUMENTOS).Rows(iIndexDocs)
                    'Comprobamos que no esta ya incluido en la tabla de documentos satisfechos
                    bYaIncluido = False
                    ' The output table only comes into existence with the first
                    ' GetDataSetFromQuery call below, so Tables returns Nothing until then and the
                    ' duplicate search is skipped.
                    If Not dsCantidadesEconomicas.Tables("Documentos_Cantidades_Satisfechas") Is Nothing Then
                        ' The Select expression concatenates the raw ids, for example
                        ' id_expediente=120 And id_documento=3; a document already present is
                        ' neither checked nor loaded again. Documents that failed the check are
                        ' not recorded, so each later occurrence of them is checked again.
                        If dsCantidadesEconomicas.Tables("Documentos_Cantidades_Satisfechas").Select("id_expediente=" & drDocResumen.Item(ID_EXPEDIENTE) & " And id_documento=" & drDocResumen.Item(ID_DOCUMENTO)).GetLength(0) > 0 Then
                            bYaIncluido = True
                        End If
                    End If

                    ' AndAlso looks up the Retirado state only for documents whose amounts are
                    ' satisfied; both conditions must hold for inclusion.
                    If Not bYaIncluido Then
                        'Comprobamos si sus cantidades economicas estan satisfechas
                        If bCantidadesEconomicasSatisfechasDocumento(drDocResumen.Item(ID_EXPEDIENTE), drDocResumen.Item(ID_DOCUMENTO)) AndAlso Not Documento.ComprobarEstados(CInt(drDocResumen.Item(ID_EXPEDIENTE)), CInt(drDocResumen.Item(ID_DOCUMENTO)), Constantes.EstadosDocumento.Retirado) Then
                            'Cargamos los datos del docmento en la tabla
                            dbCmdSelectDocImpl = Consultas.dbCmdSelectDocumentoEnExpediente(drDocResumen.Item(ID_EXPEDIENTE), drDocResumen.Item(ID_DOCUMENTO))
                            ' Each accepted document's row is fetched into the same table name
                            ' that the duplicate search reads.
                            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocImpl, dsCantidadesEconomicas, "Documentos_Cantidades_Satisfechas")
                        End If
                    End If
                Next
            Next

            Return dsCantidadesEconomicas

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oResumenes = Nothing
            Documento = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Variant for an input table whose rows are already documents: it reads the Id Expediente and
    ''' Id Documento columns straight from each row instead of expanding resumenes, then applies the
    ''' same duplicate search and the same satisfied and not-Retirado test.
    ''' </summary>
    Public Function dSetResumenDocumentosCantidadesEconomicasSatisfechasSinRetirarNav(ByVal dTableResumenes As DataTable) As DataSet

        Dim dsCantidadesEconomicas As DataSet
        Dim drDocResumen As DataRow
        Dim dbCmdSelectDocImpl As IDbCommand
        Dim iIndice As Integer
        Dim bYaIncluido As Boolean
        Dim Documento As Documento
        Dim oResumenes As ResumenesEconomicos

        Try


            dsCantidadesEconomicas = New DataSet
            Documento = New Documento
            oResumenes = New ResumenesEconomicos

            ' One input row is one document; an empty input table yields a DataSet with no tables.
            For iIndice = 0 To dTableResumenes.Rows.Count - 1

                drDocResumen = dTableResumenes.Rows(iIndice)
                'Por cada documento implicado
                'Comprobamos que no esta ya incluido en la tabla de documentos satisfechos
                bYaIncluido = False
                If Not dsCantidadesEconomicas.Tables("Documentos_Cantidades_Satisfechas") Is Nothing Then
                    ' Column names differ between the two sides: the input uses Id Expediente and
                    ' Id Documento, with a space, while the output table is searched by
                    ' id_expediente and id_documento.
                    If dsCantidadesEconomicas.Tables("Documentos_Cantidades_Satisfechas").Select("id_expediente=" & drDocResumen.Item("Id Expediente") & " And id_documento=" & drDocResumen.Item("Id Documento")).GetLength(0) > 0 Then
                        bYaIncluido = True
                    End If
                End If

                If Not bYaIncluido Then
                    'Comprobamos si sus cantidades economicas estan satisfechas
                    If bCantidadesEconomicasSatisfechasDocumento(drDocResumen.Item("Id Expediente"), drDocResumen.Item("Id Documento")) AndAlso Not Documento.ComprobarEstados(CInt(drDocResumen.Item("Id Expediente")), CInt(drDocResumen.Item("Id Documento")), Constantes.EstadosDocumento.Retirado) Then
                        'Cargamos los datos del docmento en la tabla
                        dbCmdSelectDocImpl = Consultas.dbCmdSelectDocumentoEnExpediente(drDocResumen.Item("Id Expediente"), drDocResumen.Item("Id Documento"))
                        ' Rows go to the same Documentos_Cantidades_Satisfechas table as in the
                        ' resumen-based variant, so callers read both results the same way.
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocImpl, dsCantidadesEconomicas, "Documentos_Cantidades_Satisfechas")
                    End If
                End If

            Next

            Return dsCantidadesEconomicas

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oResumenes = Nothing
            Documento = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Obtiene los datos necesarios para comprobar si las cantidades económicas relacionadas con un documento han sido satisfechas
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente del documento a comprobar las cantidades económicas</param>
    ''' <param name="iIdDocumento">Id del documento a comprobar las cantidades económicas</param>
    ''' <returns>DataSet con los datos necesarios para comprobar si las cantidades económicas relacionadas con un documento han sido satisfechas
    ''' - Tabla Conceptos_Economicos_Info_Colegiados: Table de colegiados: ID_Entidad,ID_Colegiado,Porcentaje,Nombre
    ''' - Tabla Conceptos_Economicos_Info_Encargantes: Tabla de encargantes: ID_Encargante
    ''' - Tabla Conceptos_Economicos_Documento_Automaticos: Tabla de conceptos automaticos: ID_Entidad_Destino
    ''' - Tabla Conceptos_Economicos_Info_Profesionales: Tabla de profesionales: ID_PROFESIONAL, PORCENTAJE
    ''' </returns>
    ''' <remarks></remarks>
    Public Function dSetGetComprobarCantidadesEconomicasSatisfechasDocumentoInfo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet


        ' Loads every table that bCantidadesEconomicasSatisfechasDocumento reads: colegiados,
        ' encargantes and profesionales of the document, the state table and the automatic
        ' concepts.
        Dim dsInfo As DataSet
        Dim dbCmdSelectColegiados As IDbCommand
        Dim dbCmdSelectEncargantes As IDbCommand
        Dim dbCmdSelectProfesionales As IDbCommand
        Dim dbCmdSelectEstado As IDbCommand

        Try

            dsInfo = New DataSet

            dbCmdSelectColegiados = Consultas.dbCmdSelectConceptosEconomicosInfoColegiadosNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectColegiados, dsInfo, CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS)

            dbCmdSelectEncargantes = Consultas.dbCmdSelectConceptosEconomicosInfoEncargantesNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEncargantes, dsInfo, CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES)

            dbCmdSelectProfesionales = Consultas.dbCmdSelectConceptosEconomicosInfoProfesionalesNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectProfesionales, dsInfo, CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES)

            'Comprobamos el estado del concepto economico
            dbCmdSelectEstado = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.DatosEconomicosIntroducidos})
            ' The state query is limited to DatosEconomicosIntroducidos; the consumer reads only
            ' the first cell of the first row and treats 0 as not satisfied.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEstado, dsInfo, CONCEPTOS_ECONOMICOS_INFO_ESTADO)

            'automaticos creados, no anulados
            dbCmdSelectEstado = Consultas.dbCmdSelectDocumentoConceptosEconomicos(iIdExpediente, iIdDocumento, True, False)
            ' The four automatic-concept queries, two on DBCentral and two on DBCentralNavision,
            ' all name the same CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS table, the one the
            ' consumer tests for rows and searches by Id_Entidad_Destino.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEstado, dsInfo, CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS)
            'automaticos creados, no anulados, obtenidos a traves del workflow
            dbCmdSelectEstado = Consultas.dbCmdSelectDocumentoConceptosEconomicos(iIdExpediente, iIdDocumento, False, False, 5)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEstado, dsInfo, CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS)

            'automaticos creados, no anulados Navision
            dbCmdSelectEstado = Consultas.dbCmdSelectDocumentoConceptosEconomicosNav(iIdExpediente, iIdDocumento, True, False)
            ' The Nav pair repeats the DBCentral pair with the same arguments, using the Nav
            ' command builder and the DBCentralNavision connection.
            Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectEstado, dsInfo, CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS)
            'automaticos creados, no anulados, obtenidos a traves del workflow Navision
            dbCmdSelectEstado = Consultas.dbCmdSelectDocumentoConceptosEconomicosNav(iIdExpediente, iIdDocumento, False, False, 5)
            Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectEstado, dsInfo, CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS)

            Return dsInfo

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmdSelectColegiados = Nothing
            dbCmdSelectEncargantes = Nothing
            dbCmdSelectProfesionales = Nothing
            dbCmdSelectEstado = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Obtiene los datos necesarios para comprobar si las cantidades económicas relacionadas con un documento han sido satisfechas
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente del documento a comprobar las cantidades económicas</param>
    ''' <param name="iIdDocumento">Id del documento a comprobar las cantidades económicas</param>
    ''' <returns>DataSet con los datos necesarios para comprobar si las cantidades económicas relacionadas con un documento han sido satisfechas
    ''' - Tabla Conceptos_Economicos_Info_Profesionales: Tabla de profesionales: ID_PROFESIONAL, PORCENTAJE
    ''' - Tabla Conceptos_Economicos_Info_Estado: Estado tramitado del documento
    ''' - Tabla Conceptos_Economicos_Documento_Automaticos: Tabla de conceptos automaticos: ID_Entidad_Destino
    ''' </returns>
    ''' <remarks></remarks>
    Public Function dSetGetComprobarCantidadesEconomicasSatisfechasDocumentoInfoAparejadores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet


        ' Reduced variant: it loads only profesionales, a state table limited to Tramitado instead
        ' of DatosEconomicosIntroducidos, and the first of the two DBCentralNavision
        ' automatic-concept queries; no colegiados or encargantes tables are created.
        Dim dsInfo As DataSet
        Dim dbCmdSelectColegiados As IDbCommand
        Dim dbCmdSelectEncargantes As IDbCommand
        Dim dbCmdSelectProfesionales As IDbCommand
        Dim dbCmdSelectEstado As IDbCommand

        Try

            dsInfo = New DataSet

            dbCmdSelectProfesionales = Consultas.dbCmdSelectConceptosEconomicosInfoProfesionalesNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectProfesionales, dsInfo, CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES)

            'Comprobamos el estado del concepto economico
            dbCmdSelectEstado = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Tramitado})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEstado, dsInfo, CONCEPTOS_ECONOMICOS_INFO_ESTADO)

            'automaticos creados, no anulados Navision
            dbCmdSelectEstado = Consultas.dbCmdSelectDocumentoConceptosEconomicosNav(iIdExpediente, iIdDocumento, True, False)
            Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectEstado, dsInfo, CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS)

            Return dsInfo

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmdSelectColegiados = Nothing
            dbCmdSelectEncargantes = Nothing
            dbCmdSelectProfesionales = Nothing
            dbCmdSelectEstado = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Indica si las cantidades economicas relativas a un documento estan satisfechas
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Id del workflow del documento</param>
    ''' <returns>Estan o no satisfechas las cantidades economicas del documento</returns>
    ''' <remarks></remarks>
    Public Function bCantidadesEconomicasSatisfechasDocumento(ByVal iIdObjetoWorkflow As Integer)

        ' Workflow overload: turns the workflow object id into expediente and documento through
        ' DBCentral and runs the main check on the first matching row. No return type is declared,
        ' so the function returns Object, and when the id matches nothing the return value is
        ' never assigned and the caller receives Nothing.
        Try
            Dim dSet As DataSet
            Dim dbCmd As IDbCommand
            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer

            dSet = New DataSet
            dbCmd = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "InfoFromWorkflow")

            If dSet.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = dSet.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = dSet.Tables(0).Rows(0).Item("id_documento")

                ' Only two arguments are passed, so bComprobarSoloColegiados keeps its default
                ' False and encargantes are checked too.
                bCantidadesEconomicasSatisfechasDocumento = bCantidadesEconomicasSatisfechasDocumento(iIdExpediente, iIdDocumento)
            End If

        Catch exLog As LogSavedException
            bCantidadesEconomicasSatisfechasDocumento = False
            Throw exLog
        Catch ex As Exception
            bCantidadesEconomicasSatisfechasDocumento = False
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Indica si las cantidades económicas relativas a un documento estan satisfechas
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente del documento a comprobar las cantidades económicas</param>
    ''' <param name="iIdDocumento">Id del documento a comprobar las cantidades económicas</param>
    ''' <returns>Estan o no satisfechas las cantidades economicas del documento</returns>
    ''' <remarks></remarks>
    Public Function bCantidadesEconomicasSatisfechasDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, Optional ByVal bComprobarSoloColegiados As Boolean = False)
        ' Starts from satisfied and lets each failing check set the result to False; nothing sets
        ' it back to True, so one failure decides the outcome, though the remaining loops still
        ' run their queries. bComprobarSoloColegiados sends every colegiado into the first branch
        ' whatever its gestion-cobro value, and turns off the encargante branch.
        Dim j As Integer

        Dim dSetInfo As DataSet
        Dim i As Integer
        Dim j1 As Integer
        Dim iIdEntidadColegio As Integer
        Dim iIdColegiado As Integer
        Dim bCantidadesEconomicasSatisfechas As Boolean

        Dim Arquitecto As Arquitecto
        Dim Entidad As Entidad
        Dim Navision As Navision
        Dim Documento As Documento
        Dim bHayNavisionHabilitadoEnAlgunExpedientePrincipal As Boolean
        Dim bHayConceptoConPagoContado As Boolean


        Arquitecto = New Arquitecto
        Entidad = New Entidad
        Navision = New Navision
        Documento = New Documento


        Try

            Arquitecto = New Arquitecto

            ' The returned DataSet supplies the state, automatic-concept, colegiados, encargantes
            ' and profesionales tables that every step below indexes by name.
            dSetInfo = dSetGetComprobarCantidadesEconomicasSatisfechasDocumentoInfo(iIdExpediente, iIdDocumento)
            bCantidadesEconomicasSatisfechas = True
            ' An empty state table makes Rows(0) throw, which the Catch below turns into a
            ' LogSavedException; a first cell of 0 means not satisfied and skips every other
            ' check.
            If dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_ESTADO).Rows(0).Item(0) = 0 Then
                bCantidadesEconomicasSatisfechas = False
            Else
                ' With no automatic concepts at all, nothing further is checked and the result
                ' stays True once the state test has passed.
                If dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS).Rows.Count > 0 Then

                    For i = 0 To dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows.Count - 1
                        'Por cada colegiado
                        iIdEntidadColegio = dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i).Item("Id_entidad")
                        iIdColegiado = dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i).Item("Id_colegiado")
                        'Miramos por cada "Gestion de Cobro"
                        If dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i).Item(Me.ID_GESTION_COBRO) = 1 Or bComprobarSoloColegiados = True Then
                            'Tipo de colegiado propios
                            If Utilities.Round(dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i).Item("porcentaje"), 2) > 0 Then
                                'Si el porcentaje es mayor que 0 comprobamos que se han cobrado los pagos AUTOMATICOS

                                bHayNavisionHabilitadoEnAlgunExpedientePrincipal = IIf(Arquitecto.DameTipoHabilitadoVigente(iIdColegiado) = SolteVan.ComponentesDeServidor.Constantes.TiposHabilitados.Laboral, True, False)
                                ' Two triggers decide whether collection must be proven: the
                                ' colegiado's current habilitado type being Laboral, or
                                ' bCompruebaEntidadConPagoContado returning True for the entity's
                                ' NIF. With neither, this colegiado imposes no condition.
                                bHayConceptoConPagoContado = Navision.bCompruebaEntidadConPagoContado(Entidad.GetNifDeEntidad(iIdEntidadColegio))

                                If bHayConceptoConPagoContado Or bHayNavisionHabilitadoEnAlgunExpedientePrincipal Then
                                    ' Here emisora 0 and destino the colegio entity id are passed,
                                    ' together with both trigger flags.
                                    If Not bHayConceptosCobradosEnDocumentoNav(iIdExpediente, iIdDocumento, 0, iIdEntidadColegio, True, bHayNavisionHabilitadoEnAlgunExpedientePrincipal, bHayConceptoConPagoContado) Then
                                        bCantidadesEconomicasSatisfechas = False
                                    End If
                                End If

                            End If
                        ElseIf dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i).Item(Me.ID_GESTION_COBRO) = 2 And bComprobarSoloColegiados = False Then
                            'Tipo de colegiados solicitantes y visado y se comprueban para cada encargante
                            For j = 0 To dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES).Rows.Count - 1
                                'Por cada encargante
                                j1 = dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES).Rows(j).Item("Id_encargante")

                                'Si es el iId que estamos buscando
                                If dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS).Select("Id_Entidad_Destino=" & j1).GetLength(0) > 0 Then

                                    'Buscamos signar o visado colegiado en pagos

                                    If Not bHayConceptosCobradosEnDocumentoNav(iIdExpediente, iIdDocumento, iIdEntidadColegio, j1, True, False, False) Then
                                        ' Reached for gestion-cobro 2: for each encargante that
                                        ' appears as Id_Entidad_Destino among the automatic
                                        ' concepts, as encargante 42 is matched by
                                        ' Id_Entidad_Destino=42, a collected concept from the
                                        ' colegio entity to that encargante is required;
                                        ' encargantes without such a concept are not checked.
                                        bCantidadesEconomicasSatisfechas = False
                                    End If

                                End If
                            Next
                        End If
                    Next
                    'Comprobamos los profesionales en los certificados de final de obra
                    If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(Documento.iDameIdTituloDocumento(Nothing, iIdExpediente, iIdDocumento)) Then
                        ' The profesionales pass runs only when
                        ' Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra accepts the
                        ' document's title id, and it runs after the colegiados pass whatever that
                        ' pass found.
                        For i = 0 To dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows.Count - 1
                            'Por cada profesional
                            iIdEntidadColegio = dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(i).Item("Id_profesional")
                            ' iIdEntidadColegio is reused here for the profesional's entity id;
                            ' only profesionales whose rounded percentage is above 0 are
                            ' considered.
                            If Utilities.Round(dSetInfo.Tables(Me.CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(i).Item("porcentaje"), 2) > 0 Then
                                'Tipo de profesionales propios
                                If Arquitecto.GetIdColegiadoFromIdEntidad(iIdEntidadColegio) = 0 OrElse Navision.bCompruebaEntidadConPagoContado(Entidad.GetNifDeEntidad(iIdEntidadColegio)) Then
                                    ' Proof of collection is needed when the entity maps to no
                                    ' colegiado id (GetIdColegiadoFromIdEntidad returns 0) or
                                    ' bCompruebaEntidadConPagoContado accepts its NIF; OrElse
                                    ' skips the NIF lookup when the first condition already holds.
                                    If Not bHayConceptosCobradosEnDocumentoNav(iIdExpediente, iIdDocumento, 0, iIdEntidadColegio, True, False, False) Then
                                        bCantidadesEconomicasSatisfechas = False
                                    End If
                                End If

                            End If
                        Next
                    End If
                End If
            End If

            Return bCantidadesEconomicasSatisfechas

        Catch exLog As LogSavedException
            bCantidadesEconomicasSatisfechas = False
            Throw exLog
        Catch ex As Exception
            bCantidadesEconomicasSatisfechas = False
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The helper objects are created before the Try, so these references are already set
            ' when this block runs, even if loading the info failed.
            Arquitecto = Nothing
            Entidad = Nothing
            Navision = Nothing
            Documento = Nothing

        End Try

    End Function

#End Region

End Class

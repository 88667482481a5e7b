' Builds the DataSets that the document approval (visado) screens and work queues read, and
' records document states and representatives. The main builder starts from a visado check and the
' expediente's pending documents. It then walks each colegiado of the document, gathering
' sanctions, notices, registration validity and treasury blocks into named tables of one DataSet.
' It finishes with official-work flags, attributes, CFO lookups chosen by document title and an
' encomienda marker. Callers find results by table name, and adding a second table with a name
' already in the DataSet throws. The state insertion comes in two forms: one joins the caller's
' transaction, the other opens, commits or rolls back, and closes its own.
Imports Generic.Databases
Imports System.Web.HttpContext
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports System.Configuration

Imports Generic.xmlDataElement

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable



#Region "Métodos generador"

    ''' <summary>
    ''' Any failure in the main flow aborts the whole build and is rethrown as LogSavedException.
    ''' The treasury lookups and the external registration call have their own handlers, so their
    ''' failures only leave tables or values missing from the result.
    ''' </summary>
    Public Function dSetInfoVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet

        ' dsetInfoVisado is not declared in this method, so it lives beyond the call, and each
        ' call replaces it with a new DataSet.
        dsetInfoVisado = New DataSet
        Dim cmdSanciones As IDbCommand
        Dim x As Integer
        Dim id_colegiado As Integer
        Dim Arquitecto As Arquitectos.Arquitecto
        Dim cmdSancionesArquitecto As IDbCommand
        Dim cmdAvisosArquitecto As IDbCommand
        Dim dFechaEntrada As DateTime
        Dim drowSelectionDocumentoPendiente As DataRow()
        Dim nIdMunicipioExpediente As Integer = -1
        Dim Expediente As Expediente
        Dim esObraOficial As Boolean
        Dim comprobarObraOficial As Boolean = False
        Dim dtColegiadosBloqueadosTesoreria As DataTable = Nothing
        Dim dtEntidadesBloqueadasTesoreria As DataTable = Nothing
        Dim drRowColegiados As DataRow
        Dim Navision As New GestionEconomica.Navision
        Dim strcadenaIdColegiados As String
        Dim dstAvisos As DataSet
        Dim bErrorWsRegConsolidado As Boolean = False
        Dim sFechaValidezRegConsolidado As String
        Dim drRow As DataRow

        Try

            ' The table is copied because a DataTable that already belongs to another DataSet
            ' cannot be added to this one.
            dsetInfoVisado.Tables.Add(ComprobarVisado(iIdExpediente, iIdDocumento).Copy)

            cmdSanciones = Consultas.dbCmdSelectExpedienteDocumentosPendientesVisado(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdSanciones, dsetInfoVisado, "DocumentosPendientesVisar")

            ' The entry date of this document bounds the sanctions query below. If this document
            ' is not among the pending ones, the current time is used instead.
            drowSelectionDocumentoPendiente = dsetInfoVisado.Tables("DocumentosPendientesVisar").Select("id_documento=" + iIdDocumento.ToString)
            If drowSelectionDocumentoPendiente.GetLength(0) > 0 Then
                dFechaEntrada = drowSelectionDocumentoPendiente(0).Item("fecha_entrada")
            Else
                dFechaEntrada = Now
            End If

            ' Both calls return a table named "Colegiados", so each copy is renamed right after it
            ' is added. That lets the second copy, and the later fill into "Colegiados", be added
            ' without a duplicate-name error.
            dsetInfoVisado.Tables.Add(DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento, True).Tables(0).Copy)
            dsetInfoVisado.Tables("Colegiados").TableName = "DocumentoColegiados"

            dsetInfoVisado.Tables.Add(DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento, True).Tables(0).Copy)
            dsetInfoVisado.Tables("Colegiados").TableName = "DocumentoColegiadosTodos"


            ' nIdMunicipioExpediente starts at -1, so this block always runs. If the address table
            ' is missing or empty, -1 is what the outside-territory check below receives.
            If (nIdMunicipioExpediente = -1) Then
                Expediente = New Expediente
                Expediente.GetDireccionesExpediente(iIdExpediente, dsetInfoVisado, 2)
                If Not dsetInfoVisado.Tables("Direcciones") Is Nothing AndAlso dsetInfoVisado.Tables("Direcciones").Rows.Count > 0 Then
                    nIdMunicipioExpediente = dsetInfoVisado.Tables("Direcciones").Rows(0).Item("id_municipio")
                End If
            End If


            ' A pending document gets interterritorial = 1 only when the municipality check is
            ' true and its procedure type is interColegial. Every other row gets 0.
            For x = 0 To dsetInfoVisado.Tables("DocumentosPendientesVisar").Rows.Count - 1
                If ComprobarTramitacionFueradeGalicia(nIdMunicipioExpediente) And dsetInfoVisado.Tables("DocumentosPendientesVisar").Rows(x).Item("id_visado_tramite") = SolteVan.ComponentesDeServidor.Constantes.tiposTramite.interColegial Then
                    dsetInfoVisado.Tables("DocumentosPendientesVisar").Rows(x).Item("interterritorial") = 1
                Else
                    dsetInfoVisado.Tables("DocumentosPendientesVisar").Rows(x).Item("interterritorial") = 0
                End If
            Next

            ' Sanctions, bounded by the entry date, and notices are appended per colegiado into
            ' the shared InfoSanciones and InfoAvisos tables, so these tables hold rows for all
            ' colegiados of the document.
            For x = 0 To dsetInfoVisado.Tables("DocumentoColegiados").Rows.Count - 1

                id_colegiado = dsetInfoVisado.Tables("DocumentoColegiados").Rows(x).Item("id_colegiado_actual")

                cmdSancionesArquitecto = Arquitectos.Consultas.dbCmdSelectSancionesArq(id_colegiado, dFechaEntrada)

                Database.Item("DBCentral").GetDataSetFromQuery(cmdSancionesArquitecto, dsetInfoVisado, "InfoSanciones")

                cmdAvisosArquitecto = Arquitectos.Consultas.dbCmdSelectAvisosColegiado(id_colegiado)
                Database.Item("DBCentral").GetDataSetFromQuery(cmdAvisosArquitecto, dsetInfoVisado, "InfoAvisos")

                ' Only rows with id_sociedad = 0 get colegiado details and the registration
                ' validity check; society rows skip this block.
                If dsetInfoVisado.Tables("DocumentoColegiados").Rows(x).Item("id_sociedad") = 0 Then

                    ' "Colegiado" is emptied first so that Rows(0), read below, comes from this
                    ' colegiado's query. If that query returns no row, Rows(0) throws and the
                    ' whole build fails through the outer catch.
                    If Not (dsetInfoVisado.Tables("Colegiado")) Is Nothing Then
                        dsetInfoVisado.Tables("Colegiado").Rows.Clear()
                    End If

                    cmdSanciones = Arquitectos.Consultas.dbCmdSelectColegiados(id_colegiado)
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdSanciones, dsetInfoVisado, "Colegiado")

                    cmdSanciones = Arquitectos.Consultas.dbCmdSelectColegiados(id_colegiado)
                    ' "Colegiados" is never emptied, so it collects the rows of every individual
                    ' colegiado. For title 44 the loop below overwrites the status of all of them,
                    ' including the rows of earlier iterations.
                    Database.Item("DBCentral").GetDataSetFromQuery(cmdSanciones, dsetInfoVisado, "Colegiados")
                    If iDameIdTituloDocumento(iIdExpediente, iIdDocumento) = 44 Then
                        'para el caso de las convalidaciones en las que la habilitacion no es necesaria
                        For Each drRowColegiados In dsetInfoVisado.Tables("Colegiados").Rows
                            drRowColegiados("id_estatus_colegial") = SolteVan.ComponentesDeServidor.Constantes.TiposEstatusColegial.Ejerciente      '1
                        Next
                    End If
                    ' Only colegiados whose habilitation status is Habilitado get a row in
                    ' ValidacionCSAE.
                    If dsetInfoVisado.Tables("Colegiado").Rows(0).Item("id_estatus_habilitado") = SolteVan.ComponentesDeServidor.Constantes.TiposHabilitados.Habilitado Then

                        'buscamos si el colegiado es arquitecto, y esta habilitado, y comprobamos la fecha de actualizacion de su habilitacion IXMEVIO

                        Arquitecto = New Arquitectos.Arquitecto
                        ' These are reset for each colegiado so that a previous iteration's date
                        ' or service error cannot carry over.
                        sFechaValidezRegConsolidado = ""
                        bErrorWsRegConsolidado = False
                        ' Only colegiado type 1 queries the registry. Other types keep an empty
                        ' date, so their row ends as "-1" unless the override below applies.
                        If Arquitecto.DameTipoColegiado(id_colegiado) = 1 Then
                            Try
                                sFechaValidezRegConsolidado = Arquitecto.sDameFechaDeActualizacionRegistroDeArquitectoHabilitado((Arquitecto.GetNifFromIdColegiado(id_colegiado)))
                            Catch ex As Exception

                                ' The service failure is logged with the colegiado id and
                                ' swallowed. The flag makes the row "-2" instead of failing the
                                ' build.
                                LogServer.SaveErrorInLogFile("Error en llamada servicio web Registro Consolidado IXMEVIO " & id_colegiado.ToString)

                                sFechaValidezRegConsolidado = ""
                                bErrorWsRegConsolidado = True
                            End Try

                        End If

                        ' The table is created when the first habilitado colegiado is reached, and
                        ' later ones append to it. If no colegiado qualifies, the result has no
                        ' ValidacionCSAE table at all.
                        If dsetInfoVisado.Tables("ValidacionCSAE") Is Nothing Then
                            dsetInfoVisado.Tables.Add("ValidacionCSAE")
                            dsetInfoVisado.Tables("ValidacionCSAE").Columns.Add("OK")
                            dsetInfoVisado.Tables("ValidacionCSAE").Columns.Add("Id_Colegiado")
                        End If

                        'introducimos el estado de la validez del webservice

                        drRow = dsetInfoVisado.Tables("ValidacionCSAE").NewRow
                        ' Status codes: "1" valid, "0" date older than the configured period, "-1"
                        ' no date, "-2" service error. Each later check overrides the earlier
                        ' ones, so an error ends as "-2" even though its date is empty.
                        drRow(0) = "1"
                        drRow(1) = id_colegiado.ToString
                        ' Example: with PeriodoValidezComprobacionHabilitacionCSAE at 30, a
                        ' returned date 40 days old is earlier than now minus 30 days, giving "0",
                        ' while a date 10 days old stays "1". Text that cannot convert to a Date
                        ' throws and ends the build through the outer catch.
                        If sFechaValidezRegConsolidado <> "" AndAlso CType(sFechaValidezRegConsolidado, Date) < Now.AddDays(-(ConfigurationSettings.AppSettings.Get("PeriodoValidezComprobacionHabilitacionCSAE"))) Then
                            drRow.Item(0) = "0"
                        End If

                        If sFechaValidezRegConsolidado = "" Then
                            drRow.Item(0) = "-1"
                        End If


                        If bErrorWsRegConsolidado Then
                            drRow.Item(0) = "-2"
                        End If

                        If (drRow.Item(0) = "-1" Or drRow.Item(0) = "0") AndAlso Arquitecto.DameHabilitacionColegiado(id_colegiado) Then
                            'si el estado es caducado antiguo o inexistente , pero fue comprobado durante la generacion del registro de colegiado , habilitale
                            'el periodo de validez
                            'excepcion -2
                            drRow.Item(0) = "1"
                        End If

                        dsetInfoVisado.Tables("ValidacionCSAE").Rows.Add(drRow)


                    End If

                End If

                ' Treasury blocks are only checked for colegiados whose firma value is 1.
                If dsetInfoVisado.Tables("DocumentoColegiados").Rows(x).Item("firma") = 1 Then
                    Try

                        ' The lookup repeats only while no blocked rows have been found. After the
                        ' first non-empty result, its copy is added once and later signers are not
                        ' queried, so no second table with the same name is added. Any exception
                        ' is ignored and leaves the table out.
                        If (dtColegiadosBloqueadosTesoreria Is Nothing) OrElse (Not dtColegiadosBloqueadosTesoreria Is Nothing AndAlso dtColegiadosBloqueadosTesoreria.Rows.Count = 0) Then

                            dtColegiadosBloqueadosTesoreria = Navision.dTableGetColegiadosVisadoBloqueadoTesoreria(id_colegiado)
                            If dtColegiadosBloqueadosTesoreria.Rows.Count > 0 Then
                                dsetInfoVisado.Tables.Add(dtColegiadosBloqueadosTesoreria.Copy)
                            End If

                        End If


                    Catch ex As Exception
                    Finally

                    End Try
                End If

            Next

            ' Expediente is always created by the address block above, so this only guards the
            ' call.
            If Expediente Is Nothing Then
                Expediente = New Expediente
            End If
            ' comprobarObraOficial becomes True only for an expediente that is not official work
            ' but whose document has official-work encargantes. For an official expediente it
            ' stays False.
            esObraOficial = Expediente.bEsExpedienteObraOficial(iIdExpediente)
            If esObraOficial = False Then
                If bCompruebaEncargantesObraOficialEnDocumento(iIdExpediente, iIdDocumento) Then
                    comprobarObraOficial = True
                End If
            End If
            ' Each flag is published as a one-column, one-row table; Rows.Add builds the row from
            ' the single value.
            dsetInfoVisado.Tables.Add("ComprobarObraOficial")
            dsetInfoVisado.Tables("ComprobarObraOficial").Columns.Add("ComprobarObraOficial", System.Type.GetType("System.Boolean"))
            dsetInfoVisado.Tables("ComprobarObraOficial").NewRow()
            dsetInfoVisado.Tables("ComprobarObraOficial").Rows.Add(comprobarObraOficial)
            dsetInfoVisado.Tables.Add("EsObraOficial")
            dsetInfoVisado.Tables("EsObraOficial").Columns.Add("EsObraOficial", System.Type.GetType("System.Boolean"))
            dsetInfoVisado.Tables("EsObraOficial").NewRow()
            dsetInfoVisado.Tables("EsObraOficial").Rows.Add(esObraOficial)

            cmdSanciones = Consultas.dbCmdSelectAtributosDocumento(2, iIdDocumento, iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdSanciones, dsetInfoVisado, "DocumentoAtributos")

            ' Builds a parenthesised id list from all colegiados, societies included. Example: ids
            ' 12 and 7 give "(12,7," and then, cut at the last comma, "(12,7)".
            If dsetInfoVisado.Tables("DocumentoColegiadosTodos") IsNot Nothing And dsetInfoVisado.Tables("DocumentoColegiadosTodos").Rows.Count > 0 Then
                strcadenaIdColegiados = "("

                For Each drRowColegiados In dsetInfoVisado.Tables("DocumentoColegiadosTodos").Rows

                    strcadenaIdColegiados &= drRowColegiados("id_colegiado_actual") & ","

                Next
                strcadenaIdColegiados = strcadenaIdColegiados.Substring(0, strcadenaIdColegiados.LastIndexOf(",")) + ")"
                dstAvisos = New DataSet
                Arquitecto = New Arquitecto
                dstAvisos = Arquitecto.GetAvisosColegiados(strcadenaIdColegiados)

                ' Copied because the table belongs to dstAvisos.
                dsetInfoVisado.Tables.Add(dstAvisos.Tables("AvisosColegiados").Copy)


            End If

            cmdSanciones = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdSanciones, dsetInfoVisado, "CFO_Diligencia")

            cmdSanciones = Consultas.dbCmdSelectProfesionalesDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdSanciones, dsetInfoVisado, "DocumentoProfesionales")

            ' Same single-table rule as for colegiados, keyed by each professional's nif. The
            ' first non-empty result stops further lookups, and errors are swallowed.
            For Each drRowColegiados In dsetInfoVisado.Tables("DocumentoProfesionales").Rows
                Try

                    If (dtEntidadesBloqueadasTesoreria Is Nothing) OrElse (Not dtEntidadesBloqueadasTesoreria Is Nothing AndAlso dtEntidadesBloqueadasTesoreria.Rows.Count = 0) Then

                        dtEntidadesBloqueadasTesoreria = Navision.dTableGetEntidadesVisadoBloqueadoTesoreria(drRowColegiados("nif"))
                        If dtEntidadesBloqueadasTesoreria.Rows.Count > 0 Then
                            dsetInfoVisado.Tables.Add(dtEntidadesBloqueadasTesoreria.Copy)
                        End If

                    End If


                Catch ex As Exception
                Finally

                End Try
            Next
            ' Titles 97 and 214 load CFO_Modificado_tramite, and titles 91 and 213 load
            ' CFO_tramite. Each check asks for the title again.
            If iDameIdTituloDocumento(iIdExpediente, iIdDocumento) = 97 Then
                cmdSanciones = Consultas.dbCmdSelectCFOTramite(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(cmdSanciones, dsetInfoVisado, "CFO_Modificado_tramite")
            End If

            'Comprobacion de diligenciado en CFO asociado
            If iDameIdTituloDocumento(iIdExpediente, iIdDocumento) = 91 Then
                cmdSanciones = Consultas.dbCmdSelectCFOTramite(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(cmdSanciones, dsetInfoVisado, "CFO_tramite")
                ' CFO_tramite is emptied when the expediente has a non-annulled document (anulado
                ' is DBNull) of title type 7 with a lower id than this one.
                For Each dRow As DataRow In Expediente.GetDocumentosDeExpediente(iIdExpediente).Rows
                    If dRow("id_tipo_documento_titulo") = 7 AndAlso dRow("id_documento") < iIdDocumento AndAlso dRow("anulado") Is DBNull.Value Then
                        dsetInfoVisado.Tables("CFO_tramite").Clear()
                    End If
                Next
            End If

            If iDameIdTituloDocumento(iIdExpediente, iIdDocumento) = 214 Then
                cmdSanciones = Consultas.dbCmdSelectCFOTramite(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(cmdSanciones, dsetInfoVisado, "CFO_Modificado_tramite")
            End If

            'Comprobacion de diligenciado en CFO asociado
            If iDameIdTituloDocumento(iIdExpediente, iIdDocumento) = 213 Then
                cmdSanciones = Consultas.dbCmdSelectCFOTramite(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(cmdSanciones, dsetInfoVisado, "CFO_tramite")
                For Each dRow As DataRow In Expediente.GetDocumentosDeExpediente(iIdExpediente).Rows
                    If dRow("id_tipo_documento_titulo") = 7 AndAlso dRow("id_documento") < iIdDocumento AndAlso dRow("anulado") Is DBNull.Value Then
                        dsetInfoVisado.Tables("CFO_tramite").Clear()
                    End If
                Next
            End If

            ''Si es una encomienda
            If Me.DameValorCampoEnDocumento(Nothing, iIdExpediente, iIdDocumento, "Id_tipo_grupo_obra") >= SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos.encomiendas Then
                dsetInfoVisado.Tables.Add("IdDocEncomendaVisada")
                dsetInfoVisado.Tables("IdDocEncomendaVisada").Columns.Add("Id_documento", System.Type.GetType("System.Int32"))
                dsetInfoVisado.Tables("IdDocEncomendaVisada").NewRow()
                dsetInfoVisado.Tables("IdDocEncomendaVisada").Rows.Add(Me.DameIdDocEncomendaVisadaDeDocumento(Nothing, iIdExpediente, iIdDocumento))
            End If

            Return dsetInfoVisado

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            Expediente = Nothing
            Navision = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the expediente's pending documents with an added Calculo_Confirmado column. The column
    ''' is "Si" when the document has reached the Baremado state and "No" otherwise, checked per row
    ''' with that row's own expediente and document ids.
    ''' </summary>
    Public Function dSetDocumentosSinVisarParaRetencion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dsetInfoVisado As New DataSet
        Dim dRow As DataRow
        Dim Documento As New Documento
        Try
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectExpedienteDocumentosPendientesVisado(iIdExpediente), dsetInfoVisado, "DocumentosPendientesVisar")

            dsetInfoVisado.Tables("DocumentosPendientesVisar").Columns.Add("Calculo_Confirmado", System.Type.GetType("System.String"))
            For Each dRow In dsetInfoVisado.Tables("DocumentosPendientesVisar").Rows
                If Documento.ComprobarEstados(dRow("id_expediente"), dRow("id_documento"), Constantes.EstadosDocumento.Baremado) Then
                    dRow("Calculo_Confirmado") = "Si"
                Else
                    dRow("Calculo_Confirmado") = "No"
                End If
            Next
            Return dsetInfoVisado
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsetInfoVisado = Nothing
            Documento = Nothing
        End Try
    End Function

    Public Function dSetDameVisadosPendientesCola(ByVal iIdDelegacionTramite As Number, ByVal dtEntradaInicio As Date, ByVal dtEntradaFinal As Date) As DataSet
        Try
            Dim dsDocumentosParaColas As DataSet = New DataSet
            Dim cmdDocumentosPendientesVisarCola As IDbCommand

            ' A missing DocumentosVisablesEnColas setting is turned into an empty string before
            ' being passed as the list of document types for the query.
            Dim strVisablesEnColas As String = ConfigurationSettings.AppSettings("DocumentosVisablesEnColas")
            If strVisablesEnColas Is Nothing Then strVisablesEnColas = ""
            cmdDocumentosPendientesVisarCola = Consultas.dbCmdSelectExpedienteDocumentosVisablesEnCola(iIdDelegacionTramite, dtEntradaInicio, dtEntradaFinal, strVisablesEnColas)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosPendientesVisarCola, dsDocumentosParaColas, "DocumentosPendientesVisar")
            Return dsDocumentosParaColas

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function dSetDameTramitacionCFOPendientesCola(ByVal iIdDelegacionTramite As Number, ByVal dtEntradaInicio As Date, ByVal dtEntradaFinal As Date) As DataSet
        Try
            Dim dsDocumentosParaColas As DataSet = New DataSet
            Dim cmdDocumentosPendientesVisarCola As IDbCommand
            ' Passes "91,213" as the type list, the same two titles that load CFO_tramite in
            ' dSetInfoVisado.
            cmdDocumentosPendientesVisarCola = Consultas.dbCmdSelectExpedienteDocumentosTipoParaCola(iIdDelegacionTramite, dtEntradaInicio, dtEntradaFinal, CStr(91) & "," & CStr(213))
            Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosPendientesVisarCola, dsDocumentosParaColas, "DocumentosPendientesVisar")
            Return dsDocumentosParaColas

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Collects what a renuncia needs: the documents after the given one, the expediente's location
    ''' address (type 2), the list of ColegiosAparejadores organisms, and the id of the entity that
    ''' the location's municipality belongs to.
    ''' </summary>
    Public Function dSetInfoParaRenuncias(ByVal IdExpediente As Integer, ByVal IdDocumento As String) As DataSet
        Dim dSetInfo As DataSet
        Dim cmdColegiosAparejadores As IDbCommand
        Dim cmdOficinasComarcales As IDbCommand
        Dim cmdDirRemitente As IDbCommand
        Dim iIdMunicipio As Integer

        Try
            dSetInfo = New DataSet
            ' Copied because the returned table still belongs to the DataSet built inside
            ' dTableDocumentosPosteriores.
            dSetInfo.Tables.Add(dTableDocumentosPosteriores(IdExpediente, IdDocumento).Copy)

            ' Buscar direccion del expediente
            cmdDirRemitente = ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(IdExpediente, 2)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdDirRemitente, dSetInfo, "SituacionExpediente")

            cmdColegiosAparejadores = ComponentesDeServidor.Consultas.dbCmdSelectOrganismosSegunTipo(ComponentesDeServidor.Constantes.TiposOrganismos.ColegiosAparejadores)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdColegiosAparejadores, dSetInfo, "ColegiosAparejadores")

            ' With no address row, no Id_entidad column is added. Otherwise only the first
            ' address's municipality is used.
            If dSetInfo.Tables("SituacionExpediente").Rows.Count > 0 Then
                iIdMunicipio = dSetInfo.Tables("SituacionExpediente").Rows(0).Item("id_municipio")

                'Buscamos si es una entidad local menor
                cmdOficinasComarcales = ComponentesDeServidor.Consultas.dbCmdSelectIdEntidadFromIdAreaDeMunicipio(iIdMunicipio)
                ' The column is created as "Id_entidad" and written as "id_entidad", which works
                ' because DataTable column lookup ignores case when there is a single match.
                dSetInfo.Tables("SituacionExpediente").Columns.Add("Id_entidad")
                ' -1 stays as the value whenever the scalar query fails, because that exception is
                ' swallowed.
                dSetInfo.Tables("SituacionExpediente").Rows(0).Item("id_entidad") = -1
                Try
                    ' Buscar si es el municipio al que pertenece la Oficina Comarcal
                    dSetInfo.Tables("SituacionExpediente").Rows(0).Item("id_entidad") = Database.Item("DBCentral").GetScalarFromQuery(cmdOficinasComarcales)
                Catch ex As Exception
                End Try
            End If

            Return dSetInfo

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' The table returned is still owned by its DataSet, so callers must copy it before adding it
    ''' to another DataSet.
    ''' </summary>
    Public Function dTableDocumentosPosteriores(ByVal IdExpediente As Integer, ByVal IdDocumento As String) As DataTable
        Dim dSetInfo As DataSet
        Dim cmdSelect As IDbCommand

        Try
            dSetInfo = New DataSet
            cmdSelect = Consultas.dbCmdSelectDocumentosPosteriores(IdExpediente, IdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdSelect, dSetInfo, "DocumentosPosteriores")
            Return dSetInfo.Tables("DocumentosPosteriores")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "Métodos insercion"

    ''' <summary>
    ''' Runs on the caller's transaction, which the caller commits or rolls back. The command is
    ''' disposed in Finally on success and failure alike.
    ''' </summary>
    Public Sub InsertarRepresentanteDeDocumento(ByRef dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEncargante As Integer, ByVal iIdRepresentante As Integer, ByVal oAuditValues() As Object)
        Dim cmdInsert As IDbCommand
        Try
            cmdInsert = Consultas.dbCmdInsertRepresentante(iIdExpediente, iIdDocumento, iIdEncargante, iIdRepresentante, oAuditValues)
            cmdInsert.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(cmdInsert)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not (cmdInsert Is Nothing) Then cmdInsert.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Inserts the state only if the document's workflow does not have it yet, so repeated calls
    ''' add no duplicate. Every command runs on the caller's transaction, which the caller commits
    ''' or rolls back. The workflow queue entry is skipped when TORNERA is set. Returns the
    ''' last command used, either the select or the insert.
    ''' </summary>
    Public Function InsertarEstadoDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer, ByVal iIdEstadoDocumento As Constantes.EstadosDocumento, ByVal oAuditValues() As Object) As IDbCommand
        Dim cmdInsert As IDbCommand

        Try
            Dim WorkFlow As Generic.WorkFlow.WorkFlowEngine

            cmdInsert = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
            cmdInsert.Transaction = dbTrans

            ' The workflow id keys the state lookup, the insert and the queue entry, and every
            ' command runs on dbTrans.
            Dim IdWorkFlow As Integer = Database.Item("DBCentral").GetScalarFromQuery(cmdInsert)
            ' The command variable is disposed and reused for each query. Only the last command
            ' stays alive, because it is returned to the caller.
            cmdInsert.Dispose()

            cmdInsert = Consultas.dbCmdSelectEstadosDocumentos(IdWorkFlow, New Constantes.EstadosDocumento() {iIdEstadoDocumento})
            cmdInsert.Transaction = dbTrans
            Dim IdEstadoDocumentoExistente As Integer = Database.Item("DBCentral").GetScalarFromQuery(cmdInsert)

            'Si no existe el estado, se inserta
            If IdEstadoDocumentoExistente = 0 Then
                cmdInsert.Dispose()
                cmdInsert = Consultas.dbCmdInsertEstadoDocumento(iIdEstadoDocumento, IdWorkFlow, oAuditValues)
                cmdInsert.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(cmdInsert)

                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    WorkFlow = New Generic.WorkFlow.WorkFlowEngine
                    WorkFlow.InsertObjectInTestedQueue(IdWorkFlow, GRAFO_DOCUMENTO, dbTrans)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
        Return cmdInsert
    End Function

    ''' <summary>
    ''' Wraps the transactional overload in a transaction of its own, committing on success and
    ''' rolling back on any exception before rethrowing.
    ''' </summary>
    Public Function InsertarEstadoDocumento(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer, ByVal iIdEstadoDocumento As Constantes.EstadosDocumento, ByVal oAuditValues() As Object) As Object
        Dim dbtrans As IDbTransaction
        Dim cmdInsert As IDbCommand
        Dim dbCon As IDbConnection
        Dim Result As Object
        Try
            dbtrans = Database.Item("DBCentral").OpenTransaction
            ' The connection is kept so that it can be closed after the transaction is closed in
            ' Finally.
            dbCon = dbtrans.Connection
            cmdInsert = InsertarEstadoDocumento(dbtrans, iIdDocumento, iIdExpediente, iIdEstadoDocumento, oAuditValues)
            dbtrans.Commit()
        Catch ex As LogSavedException
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on both paths: the transaction and connection are closed, and the command
            ' handed back by the inner overload is disposed here.
            Database.Item("DBCentral").CloseTransaction(dbtrans)
            Database.Item("DBCentral").CloseConnection(dbCon)
            If Not (cmdInsert Is Nothing) Then cmdInsert.Dispose()
        End Try
        Return Result
    End Function

#End Region

End Class

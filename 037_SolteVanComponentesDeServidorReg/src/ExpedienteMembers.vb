' Lists an expediente's documents with extra per-document columns (status flags, open incidence
' counts, pending amounts and attachment counts). It also decides, from the documents whose title
' type is 219, whether an encomenda exists and whether new work or a new encargo may be created.
' All public methods share one error policy: a LogSavedException passes through untouched, and any
' other exception is written with Server.LogServer.SaveErrorInLogFile and replaced by a new
' LogSavedException. The one- and two-argument ComprobarExisteComunicacionEncomenda overloads
' delegate to the full overload with both flags False. Constantes.TORNERA switches behaviour: when
' False the listing adds money and attachment columns and both creation checks return True without
' reading anything.
Imports SolteVan.ComponentesDeServidor.Comunicaciones.Encomendas
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Comunicaciones
Imports SolteVan.ComponentesDeServidor.Estructuras.Colegiado
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.WorkFlow
Imports Generic.ServiceComponents


Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

    'Constantes tablas

    Public Function GetDocumentosDeExpediente(ByVal iIdExpediente As Integer, ByVal dtFechaModificacion As Date) As DataTable

        ' dbCmd is reused for every query below, including the per-row incidence count inside the
        ' loop.
        Dim dbCmd As IDbCommand
        Dim ds As DataSet
        Dim i As Integer
        Dim iNumberIncidences As Integer

        ' One Documento instance serves every row's status lookup and is released in Finally.
        Dim docs As New Documento
        Dim d As DataTable

        'Para los presupuestos mediante LSI
        Dim objResumenesEconomicos As GestionEconomica.ResumenesEconomicos
        Dim dtConceptosDocumento As DataTable

        ' Declared outside the Try so Finally can clear it even when the query fails first.
        Dim dNumerosDocumentos As EstructuraDocumental

        Try
            ds = New DataSet

            ' Si es la primera llamada vacia
            If DateTime.Equals(dtFechaModificacion, Nothing) Then
                ' A Date parameter equal to Nothing holds the default Date value, so callers that
                ' pass no date get the full list and any other date gets only recent documents.
                dbCmd = Consultas.dbCmdSelectDocumentosDeExpediente(iIdExpediente)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, TABLA_DOCUMENTOS)
            Else
                dbCmd = Consultas.dbCmdSelectDocumentosDeExpedienteRecientes(iIdExpediente, dtFechaModificacion)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, TABLA_DOCUMENTOS)
            End If

            'Aniadimos columnas al DataTable
            ds.Tables(TABLA_DOCUMENTOS).Columns.Add("Retenido", Type.GetType("System.Boolean"))
            ds.Tables(TABLA_DOCUMENTOS).Columns.Add("Preparado", Type.GetType("System.Boolean"))
            ds.Tables(TABLA_DOCUMENTOS).Columns.Add("Retirado", Type.GetType("System.Boolean"))
            ds.Tables(TABLA_DOCUMENTOS).Columns.Add("PendienteAprobadoTecnico", Type.GetType("System.Boolean"))
            ds.Tables(TABLA_DOCUMENTOS).Columns.Add("Baremado", Type.GetType("System.Boolean"))
            ds.Tables(TABLA_DOCUMENTOS).Columns.Add("DatosEconomicosIntroducidos", Type.GetType("System.Boolean"))
            ' These columns are added after the query, so they start as DBNull on every row until
            ' the loop fills them. On an empty result the table is still returned with these
            ' columns.
            ds.Tables(TABLA_DOCUMENTOS).Columns.Add("Incidencias", Type.GetType("System.Int16"))
            ' PendienteCols and PendienteEncs exist only when TORNERA is False.
            If Constantes.TORNERA = False Then
                ' Under TORNERA these two columns never exist, so the loop must also skip writing
                ' them.
                ds.Tables(TABLA_DOCUMENTOS).Columns.Add("PendienteCols", Type.GetType("System.String"))
                ds.Tables(TABLA_DOCUMENTOS).Columns.Add("PendienteEncs", Type.GetType("System.String"))
            End If

            ''Formateamos el tipo de encargo y grupos tematicos
            dNumerosDocumentos = New EstructuraDocumental
            ' Titles are reformatted in place on the whole table before the per-row loop reads it.
            dNumerosDocumentos.FormateaTituloDocumentoSegunTipoTramite(ds.Tables(TABLA_DOCUMENTOS))

            'Rellenamos las estructuras
            For i = 0 To ds.Tables(TABLA_DOCUMENTOS).Rows.Count - 1

                'Comprobamos el numero de incidencias
                dbCmd = Consultas.dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente, ds.Tables(TABLA_DOCUMENTOS).Rows(i)("id_documento"))
                ' The scalar is converted to Integer and stored in an Int16 column, so the count
                ' must fit that range.
                iNumberIncidences = CType(Database.Item("DBCentral").GetScalarFromQuery(dbCmd), Integer)
                ds.Tables(TABLA_DOCUMENTOS).Rows(i)("Incidencias") = iNumberIncidences

                'Rellenamos los campos de las colegas
                If Constantes.TORNERA = False Then
                    ' A fresh calculator and table are made per row, so a failure on one row
                    ' leaves nothing from the previous row behind.
                    objResumenesEconomicos = New GestionEconomica.ResumenesEconomicos
                    dtConceptosDocumento = New DataTable
                    Try
                        ' If this throws, the Catch below swallows it and PendienteCols and
                        ' PendienteEncs stay DBNull for this row only. The loop then continues
                        ' with the status checks.
                        dtConceptosDocumento = objResumenesEconomicos.dTableGetConceptosEconomicosProvisionalesDocumentoNav(iIdExpediente, ds.Tables(TABLA_DOCUMENTOS).Rows(i)("id_documento"), False, Nothing)

                        ' Both totals restart at zero for each document.
                        Dim dbPendienteColSinIva As Double = 0
                        Dim dbPendienteEncSinIva As Double = 0

                        Dim intContConceptos As Integer
                        For intContConceptos = 0 To dtConceptosDocumento.Rows.Count - 1
                            ' Concepts are split by issuer: id_entidad_emisora 0 goes to the Cols
                            ' total and any other value goes to the Encs total.
                            If dtConceptosDocumento.Rows(intContConceptos)("id_entidad_emisora") = 0 Then 'Es colegio
                                ' Each concept adds Importe minus Importe_Irpf plus Iva. For
                                ' example, Importe 100, Importe_Irpf 15 and Iva 21 add 106 to the
                                ' total.
                                dbPendienteColSinIva += (dtConceptosDocumento.Rows(intContConceptos)("Importe") - dtConceptosDocumento.Rows(intContConceptos)("Importe_Irpf") + dtConceptosDocumento.Rows(intContConceptos)("Iva"))
                            Else
                                'Es una encargada
                                dbPendienteEncSinIva += (dtConceptosDocumento.Rows(intContConceptos)("Importe") - dtConceptosDocumento.Rows(intContConceptos)("Importe_Irpf") + dtConceptosDocumento.Rows(intContConceptos)("Iva"))
                            End If
                        Next intContConceptos

                        ' Totals are rounded to two decimals with the "C" option and stored in
                        ' String columns.
                        ds.Tables(TABLA_DOCUMENTOS).Rows(i)("PendienteCols") = Utilities.Round(dbPendienteColSinIva, 2, "C")
                        ds.Tables(TABLA_DOCUMENTOS).Rows(i)("PendienteEncs") = Utilities.Round(dbPendienteEncSinIva, 2, "C")
                    Catch ex As Exception

                        'Hay alguna documentacion que no tiene ni siquiera su estructura economica (normalmente suele ser un UR de un derecho de visado)
                    End Try
                End If

                'Comprobamos Estados
                d = docs.ComprobarEstadosParaListaDeDocumentos(iIdExpediente, ds.Tables(TABLA_DOCUMENTOS).Rows(i)("id_documento"))
                ' Only the first row of the status table is read, so that call must return at
                ' least one row per document.
                ds.Tables(TABLA_DOCUMENTOS).Rows(i)("Retenido") = d.Rows(0)("Retenido")
                ds.Tables(TABLA_DOCUMENTOS).Rows(i)("Preparado") = d.Rows(0)("Preparado")
                ds.Tables(TABLA_DOCUMENTOS).Rows(i)("Retirado") = d.Rows(0)("Retirado")
                ds.Tables(TABLA_DOCUMENTOS).Rows(i)("PendienteAprobadoTecnico") = d.Rows(0)("PendienteAprobadoTecnico")
                ' DataTable column lookup falls back to a case-insensitive match, so "baremado"
                ' and "datoseconomicosintroducidos" reach the Baremado and
                ' DatosEconomicosIntroducidos columns added above.
                ds.Tables(TABLA_DOCUMENTOS).Rows(i)("baremado") = d.Rows(0)("baremado")
                ds.Tables(TABLA_DOCUMENTOS).Rows(i)("datoseconomicosintroducidos") = d.Rows(0)("datoseconomicosintroducidos")

                'Guardamos el numero de ficheros adjuntos
                Try
                    If (Not Constantes.TORNERA) Then
                        ' The DocumentacionNumero column is added lazily on the first row that
                        ' gets here. An empty result therefore comes back without it.
                        Dim entidad As New Entidad
                        'Aniadimos la columna al DataTable
                        If Not ds.Tables(TABLA_DOCUMENTOS).Columns.Contains("DocumentacionNumero") Then
                            ' After the column exists, the row is set to "0" before any path work.
                            ' Any failure in this block then leaves "0" rather than DBNull.
                            ds.Tables(TABLA_DOCUMENTOS).Columns.Add("DocumentacionNumero", Type.GetType("System.String"))
                        End If
                        'Inicializamos el valor a 0
                        ds.Tables(TABLA_DOCUMENTOS).Rows(i)("DocumentacionNumero") = "0"

                        'Tengo que sacar las rutas
                        Dim strNumeroExpedienteCodigo As String
                        ' The expediente code is looked up again on every iteration even though
                        ' iIdExpediente never changes.
                        strNumeroExpedienteCodigo = Me.DameExpedienteCodigo(iIdExpediente)
                        ' Both paths take the form base\expedienteCode\id_documento. The bases
                        ' come from the DocumentacionDocumentos and DocumentacionAlmacenDocumentos
                        ' path settings.
                        Dim strRutaFicheros As String = entidad.GetPathConfig("DocumentacionDocumentos") & "\" & strNumeroExpedienteCodigo & "\" & ds.Tables(TABLA_DOCUMENTOS).Rows(i)("id_documento").ToString()
                        Dim strRutaAlmacenDocumentos As String = entidad.GetPathConfig("DocumentacionAlmacenDocumentos") & "\" & strNumeroExpedienteCodigo & "\" & ds.Tables(TABLA_DOCUMENTOS).Rows(i)("id_documento").ToString()

                        'Si el expediente esta visado, debe devolver el numero de ficheros de la subcarpeta "Visados"
                        ds.Tables(TABLA_DOCUMENTOS).Rows(i)("DocumentacionNumero") = entidad.GetDocumentacionNumeroFicheros(strRutaFicheros, strRutaAlmacenDocumentos)
                    End If
                Catch ex As Exception
                    'No Hacemos nada, se mantiene el numero, ya que es un atributo opcional
                End Try
            Next

            ' The returned table belongs to the local DataSet. Setting ds to Nothing in Finally
            ' only drops this method's reference to it.
            Return ds.Tables(TABLA_DOCUMENTOS)
        Catch ex As LogSavedException
            ' An already logged exception is rethrown without being logged a second time.
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged here and replaced, so callers only ever see a
            ' LogSavedException.
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ds = Nothing
            docs = Nothing
            dNumerosDocumentos = Nothing
            objResumenesEconomicos = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the id_documento of the last non-annulled type-219 document found, or 0 if none is
    ''' found. When bComprobarAntecedente is set, the antecedent's visado documents are searched
    ''' first, and any match in the expediente itself then overrides them. The ByRef outputs change
    ''' only on a match, so otherwise they keep the caller's values. All reads join dbtrans, which
    ''' may be Nothing.
    ''' </summary>
    Public Function ComprobarExisteComunicacionEncomenda(ByVal dbtrans As IDbTransaction, ByRef iIdExpediente As Integer, Optional ByVal bComprobarAntecedente As Boolean = False, Optional ByVal bVisada As Boolean = False, Optional ByRef bEncomendaEnAntecedente As Boolean = False, Optional ByRef iIdUltimoExpedienteConEncomenda As Integer = 0) As Integer
        Dim dbCmd As IDbCommand
        Dim ds As New DataSet
        Dim dr As DataRow
        Dim iIdExpedienteEncomenda As Integer

        Try

            'Comprobamos si el expediente tiene una comunicacion para Encomenda
            dbCmd = Consultas.dbCmdSelectExpediente(iIdExpediente)
            ' The command is bound to the caller's transaction so it can see uncommitted rows
            ' written in that transaction.
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, TABLA_EXPEDIENTE)

            ' Without this flag the expediente row is loaded but only the document query below
            ' decides the result.
            If bComprobarAntecedente Then

                'Miramos en el antecedente
                Dim objExpediente As New RegistroDocumental.Expediente
                Dim iIdExpedienteAntecedente As Integer

                ' Rows(0) assumes the expediente exists; if it does not, the resulting exception
                ' becomes a LogSavedException. A DBNull or blank Antecedente gives antecedent id
                ' 0, which is still queried.
                If (ds.Tables(TABLA_EXPEDIENTE).Rows(0)("Antecedente") Is DBNull.Value OrElse ds.Tables(TABLA_EXPEDIENTE).Rows(0)("Antecedente") = "") Then
                    iIdExpedienteAntecedente = 0
                Else
                    iIdExpedienteAntecedente = objExpediente.GetIdExpedienteCodigo(ds.Tables(TABLA_EXPEDIENTE).Rows(0)("Antecedente"))
                End If
                dbCmd = Consultas.dbCmdSelectDocumentos(iIdExpedienteAntecedente)
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Documentos_Expediente_Antecedente")

                For Each dr In ds.Tables("Documentos_Expediente_Antecedente").Rows
                    ' In the antecedent only visado, non-annulled type-219 documents count. The
                    ' last matching row in query order wins and marks the encomenda as found in
                    ' the antecedent.
                    If dr("id_tipo_documento_titulo") IsNot DBNull.Value AndAlso dr("id_tipo_documento_titulo") = 219 And Not dr("fecha_visado") Is DBNull.Value AndAlso dr("Anulado") Is DBNull.Value Then
                        iIdExpedienteEncomenda = dr("id_documento")
                        bEncomendaEnAntecedente = True
                        iIdUltimoExpedienteConEncomenda = iIdExpedienteAntecedente

                    End If
                Next dr
            End If


            ' The expediente's own documents are read after the antecedent, so any match here
            ' replaces the antecedent result and resets bEncomendaEnAntecedente to False.
            dbCmd = Consultas.dbCmdSelectDocumentosDeExpediente(iIdExpediente)
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Documentos_Expediente")

            For Each dr In ds.Tables("Documentos_Expediente").Rows
                If dr("id_tipo_documento_titulo") IsNot DBNull.Value AndAlso dr("id_tipo_documento_titulo") = 219 AndAlso dr("Anulado") Is DBNull.Value Then
                    ' With bVisada, only documents that have a fecha_visado qualify. Without it,
                    ' any non-annulled type-219 document does.
                    If bVisada Then
                        If Not dr("fecha_visado") Is DBNull.Value Then
                            iIdExpedienteEncomenda = dr("id_documento")
                            iIdUltimoExpedienteConEncomenda = iIdExpediente
                            bEncomendaEnAntecedente = False
                        End If
                    Else
                        iIdExpedienteEncomenda = dr("id_documento")
                        iIdUltimoExpedienteConEncomenda = iIdExpediente
                        bEncomendaEnAntecedente = False
                    End If
                End If


            Next dr

            ' The value returned is a document id despite the variable name.
            Return iIdExpedienteEncomenda


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Uses no transaction and turns both the antecedent and visado checks off.
    ''' </summary>
    Public Function ComprobarExisteComunicacionEncomenda(ByRef iIdExpediente As Integer) As Integer

        Try
            Return Me.ComprobarExisteComunicacionEncomenda(Nothing, iIdExpediente, False, False)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Builds a label from the localized group name, adding "&gt;" and the municipal authorisation
    ''' name when that id is positive. For example, group "A" with authorisation "B" gives "A&gt;B".
    ''' A group id of 0 or less returns an empty string even when an authorisation id is given.
    ''' </summary>
    Public Function GetDescripcionTipoEncomenda(ByVal iIdTipoGrupoObra As ComponentesDeServidor.Constantes.tiposGrupostematicos, ByVal iIdTipoAutorizacionMunicipal As ComponentesDeServidor.Constantes.tiposAutorizacionMunicipal, ByVal iIdioma As Byte) As String

        Dim strGrupoTematico As [String] = ""
        Dim strAutorizacionMunicipal As [String] = ""
        Dim objTablas As New TablasTipos
        Dim strTextoEncomenda As String = ""

        Try

            If iIdTipoGrupoObra > 0 Then
                strGrupoTematico = objTablas.DameNombreEnTablaDeIdioma("Tipos_Wizard_Grupos_Tematicos", iIdTipoGrupoObra, iIdioma)

                If iIdTipoAutorizacionMunicipal > 0 Then
                    strAutorizacionMunicipal = ">" + objTablas.DameNombreEnTablaDeIdioma("Tipos_Autorizacion_municipal", iIdTipoAutorizacionMunicipal, iIdioma)
                End If

                strTextoEncomenda = strGrupoTematico & strAutorizacionMunicipal
            End If


            Return strTextoEncomenda

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            objTablas = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Same as the one-argument overload, but the reads join the given transaction.
    ''' </summary>
    Public Function ComprobarExisteComunicacionEncomenda(ByVal dbtrans As IDbTransaction, ByRef iIdExpediente As Integer) As Integer

        Try
            Return Me.ComprobarExisteComunicacionEncomenda(dbtrans, iIdExpediente, False, False)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function


    ''' <summary>
    ''' Returns False only under TORNERA, when the expediente has more than one non-annulled
    ''' type-219 document and the rules below block it. With zero or one such document the answer
    ''' stays True.
    ''' </summary>
    Public Function ComprobarSiEsPosibleCrearNuevosTraballos(ByRef iIdExpediente As Integer, Optional ByVal bComprobarAntecedente As Boolean = False) As Boolean

        Dim dbCmd As IDbCommand
        Dim ds As New DataSet
        Dim dr As DataRow
        Dim iIdExpedienteEncomenda As Integer
        Dim iNumeroEncomendas As Integer
        Dim iNumeroEncomendasVisadas As Integer
        Dim iIdEncomendaVisadaEnviada As Integer
        Dim iIdEncomendaEnviada As Integer
        Dim iIdUltimaEncomenda As Integer

        ' The result defaults to True, and only the branches below can turn it False.
        Dim bCrearNuevoTrabjo As Boolean = True
        Dim objDocumento As Documento

        Try

            ' When TORNERA is False nothing is read and the answer is always True.
            If Constantes.TORNERA = True Then

                'Comprobamos si el expediente tiene una comunicacion para Encomenda
                dbCmd = Consultas.dbCmdSelectExpediente(iIdExpediente)
                ' No transaction is used here, unlike ComprobarExisteComunicacionEncomenda.
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, TABLA_EXPEDIENTE)

                ' The antecedent loop only sets iIdExpedienteEncomenda, and any match in the
                ' expediente's own documents overwrites it below.
                If bComprobarAntecedente Then

                    'Miramos en el antecedente
                    Dim objExpediente As New RegistroDocumental.Expediente
                    Dim iIdExpedienteAntecedente As Integer

                    If (ds.Tables(TABLA_EXPEDIENTE).Rows(0)("Antecedente") Is DBNull.Value OrElse ds.Tables(TABLA_EXPEDIENTE).Rows(0)("Antecedente") = "") Then
                        iIdExpedienteAntecedente = 0
                    Else
                        iIdExpedienteAntecedente = objExpediente.GetIdExpedienteCodigo(ds.Tables(TABLA_EXPEDIENTE).Rows(0)("Antecedente"))
                    End If
                    dbCmd = Consultas.dbCmdSelectDocumentos(iIdExpedienteAntecedente)
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Documentos_Expediente_Antecedente")

                    For Each dr In ds.Tables("Documentos_Expediente_Antecedente").Rows
                        ' Unlike the transactional overload, this line does not check
                        ' id_tipo_documento_titulo for DBNull before comparing it.
                        If dr("id_tipo_documento_titulo") = 219 And Not dr("fecha_visado") Is DBNull.Value AndAlso dr("Anulado") Is DBNull.Value Then
                            iIdExpedienteEncomenda = dr("id_documento")
                        End If
                    Next dr
                End If

                dbCmd = Consultas.dbCmdSelectDocumentosDeExpediente(iIdExpediente)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Documentos_Expediente")

                For Each dr In ds.Tables("Documentos_Expediente").Rows
                    ' Each counter and id below keeps the last matching row in query order.
                    If dr("id_tipo_documento_titulo") = 219 AndAlso dr("Anulado") Is DBNull.Value Then
                        If Not dr("fecha_visado") Is DBNull.Value Then
                            iNumeroEncomendasVisadas += 1
                            ' Holds the last visado encomenda.
                            iIdEncomendaVisadaEnviada = dr("id_documento")
                        End If
                        ' Holds the last encomenda that has a workflow object and enviocompleto
                        ' equal to 0.
                        If dr("enviocompleto") = 0 And dr("id_objeto_unico_workflow") > 0 Then
                            iIdEncomendaEnviada = dr("id_documento")
                        End If
                        ' Holds the last encomenda that has a workflow object, whether or not its
                        ' sending is complete.
                        If dr("id_objeto_unico_workflow") > 0 Then
                            iIdUltimaEncomenda = dr("id_documento")
                        End If
                        ' Holds the last encomenda of any kind; the visado check below uses it.
                        iIdExpedienteEncomenda = dr("id_documento")
                        iNumeroEncomendas += 1

                    End If

                Next dr

                ' Example: A is visado with a workflow object and enviocompleto 1, B has a
                ' workflow object and enviocompleto 0, and C is a draft. Then the sent one is B,
                ' the last workflow one is B and the last visado is A. The Else branch runs, B
                ' equals B, and the result is True.
                If iNumeroEncomendas > 1 Then
                    'Hay mas de una encargada

                    'si hay una enviada y pendiente de visar o si la ultima le toca visarla a el
                    If iIdEncomendaEnviada = 0 Or iIdEncomendaVisadaEnviada = iIdUltimaEncomenda Then
                        ' This branch runs when no encomenda is sent with incomplete sending, or
                        ' when the last visado one is also the last with a workflow object.
                        objDocumento = New Documento

                        'Comprobamos que la ultima este visada
                        If objDocumento.DameValorCampoEnDocumento(Nothing, iIdExpediente, iIdExpedienteEncomenda, "fecha_visado") Is Nothing Then
                            ' If reading fecha_visado of the last encomenda returns Nothing, new
                            ' work is refused.
                            bCrearNuevoTrabjo = False
                        End If


                    Else
                        'Si la enviada me toca a mi, no puedo crear un trabajo, a mi me queda visarla
                        If iIdEncomendaEnviada = iIdUltimaEncomenda Then
                            ' The result is True when the sent, incomplete encomenda is also the
                            ' last one with a workflow object. Otherwise it becomes False.
                            bCrearNuevoTrabjo = True
                        Else
                            'Si la encargada esta en otro sitio, no puedo crear trabajos
                            bCrearNuevoTrabjo = False
                        End If

                    End If

                End If
            End If

            Return bCrearNuevoTrabjo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            objDocumento = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Under TORNERA, returns False only when the last non-annulled type-219 document in the
    ''' expediente has no workflow object. When TORNERA is False it always returns True.
    ''' </summary>
    Public Function ComprobarSiEsPosibleCrearNuevaEncargo(ByRef iIdExpediente As Integer, Optional ByVal bComprobarAntecedente As Boolean = False) As Boolean

        Dim dbCmd As IDbCommand
        Dim ds As New DataSet
        Dim dr As DataRow
        Dim iIdExpedienteEncomenda As Integer
        Dim iNumeroEncomendas As Integer
        Dim iNumeroEncomendasVisadas As Integer
        Dim iIdEncomendaEnviada As Integer
        Dim iIdUltimaEncomenda As Integer
        Dim iIdEncomendaBorrador As Integer
        ' The result defaults to True and is changed in a single place below.
        Dim bCrearNuevoTrabjo As Boolean = True
        Dim objDocumento As Documento

        Try


            ' When TORNERA is False nothing is read and the answer is always True.
            If Constantes.TORNERA Then

                'Comprobamos si el expediente tiene una comunicacion para Encomenda
                dbCmd = Consultas.dbCmdSelectExpediente(iIdExpediente)
                ' The expediente row is needed only for its Antecedente value.
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, TABLA_EXPEDIENTE)

                If bComprobarAntecedente Then

                    'Miramos en el antecedente
                    Dim objExpediente As New RegistroDocumental.Expediente
                    Dim iIdExpedienteAntecedente As Integer

                    If (ds.Tables(TABLA_EXPEDIENTE).Rows(0)("Antecedente") Is DBNull.Value OrElse ds.Tables(TABLA_EXPEDIENTE).Rows(0)("Antecedente") = "") Then
                        iIdExpedienteAntecedente = 0
                    Else
                        iIdExpedienteAntecedente = objExpediente.GetIdExpedienteCodigo(ds.Tables(TABLA_EXPEDIENTE).Rows(0)("Antecedente"))
                    End If
                    dbCmd = Consultas.dbCmdSelectDocumentos(iIdExpedienteAntecedente)
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Documentos_Expediente_Antecedente")

                    For Each dr In ds.Tables("Documentos_Expediente_Antecedente").Rows
                        If dr("id_tipo_documento_titulo") = 219 And Not dr("fecha_visado") Is DBNull.Value AndAlso dr("Anulado") Is DBNull.Value Then
                            iIdExpedienteEncomenda = dr("id_documento")
                        End If
                    Next dr
                End If

                dbCmd = Consultas.dbCmdSelectDocumentosDeExpediente(iIdExpediente)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Documentos_Expediente")

                For Each dr In ds.Tables("Documentos_Expediente").Rows
                    ' The counters and the sent and last-workflow ids are filled in here but do
                    ' not affect the result. Only the draft and last-encomenda ids do.
                    If dr("id_tipo_documento_titulo") = 219 AndAlso dr("Anulado") Is DBNull.Value Then
                        If Not dr("fecha_visado") Is DBNull.Value Then
                            iNumeroEncomendasVisadas += 1
                        End If
                        If dr("enviocompleto") = 0 And dr("id_objeto_unico_workflow") > 0 Then
                            iIdEncomendaEnviada = dr("id_documento")
                        End If
                        ' A row counts as a draft when id_objeto_unico_workflow is not greater
                        ' than 0.
                        If dr("id_objeto_unico_workflow") > 0 Then
                            iIdUltimaEncomenda = dr("id_documento")
                        Else
                            iIdEncomendaBorrador = dr("id_documento")
                        End If
                        iIdExpedienteEncomenda = dr("id_documento")
                        iNumeroEncomendas += 1

                    End If

                Next dr

                'Si la borrador es la primera y posterior a la iniciada, no dejamos crear otra
                If iIdEncomendaBorrador <> 0 AndAlso iIdEncomendaBorrador = iIdExpedienteEncomenda Then
                    ' Example: rows A with a workflow object, then B with none. B is both the
                    ' draft and the last one, so the result is False. In the order B then A, the
                    ' result stays True.
                    bCrearNuevoTrabjo = False
                End If
            End If

            Return bCrearNuevoTrabjo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            ' objDocumento is never assigned in this method, so clearing it has no effect.
            objDocumento = Nothing
        End Try

    End Function

End Class

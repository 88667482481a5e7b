Imports System.Exception
Imports SolteVan.ComponentesDeServidor.Constantes.Fases
Imports SolteVan.ComponentesDeServidor.Constantes.Roles
Imports SolteVan.ComponentesDeServidor.Constantes.EPermisosFases
Imports SolteVan.ComponentesDeServidor.Constantes.ETipoSerie
Imports SolteVan.ComponentesDeServidor.Constantes.EEstadosBPMN
Imports SolteVan.ComponentesDeServidor.Constantes.EstadosDocumento
Imports SolteVan.ComponentesDeServidor.Constantes.EstadosExpediente
Imports SolteVan.ComponentesDeServidor.Constantes.ETipoParametroGeneral
Imports SolteVan.ComponentesDeServidor.Constantes.ETipoPago
Imports System.Web
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ReturnedValue
Imports Generic.WorkFlow
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Arquitectos.Entidad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Databases
Imports System.Data

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Métodos Privados"

#Region "XML de Avisos"

    ''' <summary>Permite obtener la informacion a cargar en el XML con la confirmación de recepción de documentación</summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <returns>Datasets con la informacion necesaria para el XML</returns>
    Private Function ObtenDataSetXMLAcepta(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCmdDocumento, dbCmd, dbCmdEncargantes, dbCmdSituacion As IDbCommand
        Try
            Dim dsDocumento As New DataSet(), dTableEncargantes As DataTable, dRow As DataRow

            'Documento
            dbCmdDocumento = Consultas.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)
            'Encargantes
            dbCmdEncargantes = Consultas.dbCmdSelectEncargantesDocumento(iIdExpediente, iIdDocumento, True)
            'Expediente
            dbCmdSituacion = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdExpediente, 2, -1, False)

            ' The table names "Documento", "Encargantes" and "Situacion" are read by name in the
            ' batch overload, so renaming any of them breaks it. The Colegiados table is copied
            ' because a DataTable can belong to only one DataSet. The batch overload reads that
            ' copy as "Colegiados".
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDocumento, dsDocumento, "Documento")
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEncargantes, dsDocumento, "Encargantes")
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSituacion, dsDocumento, "Situacion")

            'Colegiados Participantes
            dsDocumento.Tables.Add(Me.DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento).Tables(0).Copy())

            'Información Adicional
            dTableEncargantes = New DataTable("InfoAdicional")
            dTableEncargantes.Columns.Add("Fecha_Aviso", System.Type.GetType("System.String"))
            dTableEncargantes.Columns.Add("Fecha_Aviso_Plazo_Primero", System.Type.GetType("System.String"))

            dRow = dTableEncargantes.NewRow()
            ' Built by hand as day/month/year without zero padding, so day 5 renders as "5", not
            ' "05". The text is the same whatever the server culture.
            dRow("Fecha_Aviso") = Now.Day.ToString() & "/" & Now.Month.ToString() & "/" & Now.Year.ToString()
            ' Adds the configured day count to today. With 15 days on the 20th of a 30-day month,
            ' the deadline is 5 of the next month, shown as "5/<month>/<year>". The setting must
            ' convert with CInt, or the call fails and is logged. The setting is read three times
            ' and Now is taken three times.
            dRow("Fecha_Aviso_Plazo_Primero") = Now.AddDays(CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Day.ToString() & "/" & Now.AddDays(CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Month.ToString() & "/" & Now.AddDays(CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Year.ToString()
            dTableEncargantes.Rows.Add(dRow)

            dsDocumento.Tables.Add(dTableEncargantes)

            Return dsDocumento

        Catch ex As LogSavedException
            ' An exception of this type has already been logged further down, so it is passed on
            ' unchanged. Any other exception is logged here and replaced by LogSavedException, so
            ' callers only ever see that type.
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdEncargantes = Nothing
            dbCmdDocumento = Nothing
            dbCmd = Nothing
            dbCmdSituacion = Nothing
        End Try
    End Function

    ''' <summary>Permite obtener la informacion a cargar en el XML con la confirmación de recepción de documentación</summary>
    ''' <param name="dTableDocumentos">DataTable con los Documentos que se estan aceptando</param>
    ''' <returns>Datasets con la informacion necesaria para el XML</returns>
    Private Function ObtenDataSetXMLAcepta(ByVal dTableDocumentos As DataTable) As DataSet
        Dim dbCmdDocumento, dbCmd, dbCmdEncargantes, dbCmdSituacion As IDbCommand
        Try
            Dim datasetDocumentos As DataSet, dTableDocumentosAcepta, dTableColegiadosAcepta As DataTable, dRow, dRowAux, dRowAux1 As DataRow, datasetAceptaPimero As DataSet
            Dim sRuta As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("rutaplantillasxsl") & "\" & "Acepta.xml"

            datasetDocumentos = New DataSet()

            'DataTable Documentos Acepta
            dTableDocumentosAcepta = New DataTable("Documentos")
            dTableDocumentosAcepta.Columns.Add("Id_Documento", System.Type.GetType("System.String"))
            dTableDocumentosAcepta.Columns.Add("Expediente_Codigo", System.Type.GetType("System.String"))
            dTableDocumentosAcepta.Columns.Add("Expediente_Titulo", System.Type.GetType("System.String"))
            dTableDocumentosAcepta.Columns.Add("Documento_Titulo", System.Type.GetType("System.String"))
            dTableDocumentosAcepta.Columns.Add("Situacion", System.Type.GetType("System.String"))
            dTableDocumentosAcepta.Columns.Add("Encargantes", System.Type.GetType("System.String"))

            'Datatable con Colegiados Participantes
            dTableColegiadosAcepta = New DataTable("Colegiados")
            dTableColegiadosAcepta.Columns.Add("Id_Colegiado", System.Type.GetType("System.Int16"))
            dTableColegiadosAcepta.Columns.Add("Nombre", System.Type.GetType("System.String"))

            ' An empty input table is not guarded. The loop never runs, datasetAceptaPimero stays
            ' Nothing, and reading InfoAdicional after the loop fails. That error is logged and
            ' surfaces as LogSavedException.
            For Each dRow In dTableDocumentos.Rows
                ' Each input row must carry id_expediente and id_documento. The single-document
                ' overload runs for every row, so a batch of N documents issues N sets of queries.
                datasetAceptaPimero = ObtenDataSetXMLAcepta(dRow("id_expediente"), dRow("id_documento"))

                dRowAux = dTableDocumentosAcepta.NewRow()
                'Información del Expediente
                If datasetAceptaPimero.Tables("Documento").Rows.Count > 0 Then
                    dRowAux("Expediente_Codigo") = datasetAceptaPimero.Tables("Documento").Rows(0).Item("Expediente_Codigo")
                    dRowAux("Expediente_Titulo") = datasetAceptaPimero.Tables("Documento").Rows(0).Item("Expediente_Titulo")
                    dRowAux("Documento_Titulo") = datasetAceptaPimero.Tables("Documento").Rows(0).Item("Titulo")
                    dRowAux("Id_Documento") = datasetAceptaPimero.Tables("Documento").Rows(0).Item("Id_Doc")
                End If

                'Situación
                If datasetAceptaPimero.Tables("Situacion").Rows.Count > 0 Then
                    dRowAux("Situacion") = datasetAceptaPimero.Tables("Situacion").Rows(0).Item("Calle") & " " & datasetAceptaPimero.Tables("Situacion").Rows(0).Item("Cp") & " " & datasetAceptaPimero.Tables("Situacion").Rows(0).Item("Municipio")
                End If

                'Encargantes
                For Each dRowAux1 In datasetAceptaPimero.Tables("Encargantes").Rows
                    dRowAux("encargantes") &= dRowAux1("Nombre") & ","
                Next

                ' Names are joined with a trailing comma, which this strips, e.g. "A,B," becomes
                ' "A,B". The row-count guard means a document with no encargantes keeps the column
                ' empty, and Substring is never called on an empty value.
                If datasetAceptaPimero.Tables("Encargantes").Rows.Count > 0 Then dRowAux("encargantes") = dRowAux("encargantes").ToString.Substring(0, dRowAux("encargantes").ToString.Length - 1)

                dTableDocumentosAcepta.Rows.Add(dRowAux)

                'Colegiados Participantes
                For Each dRowAux1 In datasetAceptaPimero.Tables("Colegiados").Rows
                    ' The same colegiado can take part in several documents of the batch. This
                    ' lookup keeps one row per Id_colegiado_Actual, so each colegiado is listed
                    ' once. The first name seen is the one kept.
                    If dTableColegiadosAcepta.Select("id_colegiado=" & dRowAux1("Id_colegiado_Actual").ToString()).GetLength(0) = 0 Then
                        ' dRowAux is reused here only after the document row was added above, so
                        ' overwriting the variable does not lose that row.
                        dRowAux = dTableColegiadosAcepta.NewRow()
                        dRowAux("Id_Colegiado") = dRowAux1("Id_colegiado_Actual")
                        dRowAux("Nombre") = dRowAux1("Nombre")
                        dTableColegiadosAcepta.Rows.Add(dRowAux)
                    End If
                Next

            Next

            ' Only the last document's InfoAdicional is kept. Its notice dates come from Now at
            ' that document's call, so every document in the batch shares one set of dates.
            datasetDocumentos.Tables.Add(dTableDocumentosAcepta)
            datasetDocumentos.Tables.Add(dTableColegiadosAcepta)

            'Información Adicional
            datasetDocumentos.Tables.Add(datasetAceptaPimero.Tables("InfoAdicional").Copy)

            Return datasetDocumentos

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdEncargantes = Nothing
            dbCmdDocumento = Nothing
            dbCmd = Nothing
            dbCmdSituacion = Nothing
        End Try
    End Function
#End Region

#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' This builds the data for a notice series. Most series load the avisable document into a
    ''' "Documento" table. The others delegate to helpers that fill dsAvisable themselves. A series
    ''' with no Case returns an empty DataSet.
    ''' </summary>
    Function DameDatosParaAviso(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number, ByVal Values() As Object) As DataSet Implements IAvisable.DameDatosParaAviso
        Dim dbCmd As IDbCommand
        Try
            Dim dsAvisable As New DataSet()
            Select Case iIdSerie.Value
                Case 3 '// Retención de documentación
                    ObtenDataSetXMLRetencion(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 14 '// Aviso de baja por retención de documentación (por no retirar toda la documentación requerida)
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    ' The transaction is attached only when one is supplied. Otherwise the query
                    ' runs on its own.
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 11
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 15
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 12
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 8 '// Recepción de documentación con carencias / Recepción de documentación con defectos baja calidad
                    ObtenDataSetXMLNotificacionAportaciones(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 19 '// Recepción de documentación por defectos baja calidad
                    ObtenDataSetXMLNotificacionAportaciones(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 20 '// Recepción de documentación por carencias
                    ObtenDataSetXMLNotificacionAportaciones(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 9 '// Aprobación del documento
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 10 '// Devengo de Honorarios
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 13 '// Aviso de registro de documento en el Archivo y terminación del proceso de liquidación
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 4 '// Cambio de estado porque se ha iniciado la Revisión Técnica
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 6 '// Cambio de fase por recepción del recibo de honorarios del cliente
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 5 '// Petición de confirmación de aportación de documentación mediante correo electrónico
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 7 '// Cambio de fase por recepción masiva de documentación
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 2 '// Recepción de documentación masiva
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 3 '// Recepción de documentación
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 1 '// Recepción de documentación anual
                    dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAvisable, "Documento")
                Case 16 '// Actualización de situación / homologación bis del encargante en la factura
                    ObtenDataSetXMLNotificacionEncargante(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 17 '// Información del importe facturado - Facturación parcializada por pasos del encargo
                    ObtenDataSetXMLNotificacionEncargante(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 18 '// Aviso del importe total del encargo a la fecha * Facturación parcializada por pasos del encargo
                    ObtenDataSetXMLNotificacionEncargante(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 21 '// Aviso de documentación preparada para retirar.
                    ObtenDataSetXMLNotificacionPreparadoParaRetirar(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 27 '// Baja por renuncia por impago
                    ' Series 22 to 27 need at least two entries in Values, both convertible with
                    ' CInt. The overloads without Values pass Nothing, so these series fail when
                    ' called through them.
                    ObtenDataSetXMLRenuncia(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, CInt(Values(0)), CInt(Values(1)))
                Case 26 '// Aviso al arquitecto por avisos previos a la baja por renuncia por impago.
                    ObtenDataSetXMLRenuncia(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, CInt(Values(0)), CInt(Values(1)))
                Case 22 '// Primer aviso por renuncia por impago.
                    ObtenDataSetXMLRenuncia(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, CInt(Values(0)), CInt(Values(1)))
                Case 23 '// Segundo aviso por renuncia por impago.
                    ObtenDataSetXMLRenuncia(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, CInt(Values(0)), CInt(Values(1)))
                Case 24 '// Tercer aviso por renuncia por impago.
                    ObtenDataSetXMLRenuncia(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, CInt(Values(0)), CInt(Values(1)))
                Case 25 '// Cuarto aviso por renuncia por impago.
                    ObtenDataSetXMLRenuncia(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, CInt(Values(0)), CInt(Values(1)))
                Case 28 '// Confirmación a RIAT de la recepción de una Paralización de Obra.
                    ObtenDataSetXMLRevisionObraOficial(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 29 '// Confirmación a RIAT de la recepción de un Levantamiento de Paralización de Obra.
                    ObtenDataSetXMLRevisionObraOficial(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 32 '// Notificación a REVITA de que no procede la paralización.
                    ObtenDataSetXMLRevisionObraOficial(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 30 '// Aviso de Soporte de Aportaciones Presenciales: Número de Peticiones de Aportación Realizadas por el Arquitecto.
                    ObtenDataSetXMLAvisosVarios(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, "", "")
                Case 33 '// Aviso de Soporte de Aportaciones Presenciales: Documentación Descargada de la Aplicación de Administración.
                    ' Series 33 reads the first two entries of Values as strings.
                    ObtenDataSetXMLDocumentoDescargadoAdministracion(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, CStr(Values(0)), CStr(Values(1)))
                Case 34 '// Confirmación del cambio de Estado. Envío de documentación al TortaFen.
                    ObtenDataSetXMLDiligenciaTortafen(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 35 '// Confirmación del Envío de documentación al TortaFen en aras del cumplimiento de la Servidumbre Administrativa
                    ObtenDataSetXMLDiligenciaTortafen(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 36 '// Confirmación del Envío de documentación al TortaFen en aras del Dressing.
                    ObtenDataSetXMLDiligenciaTortafen(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 37 '// Solicitud de documentación para la Baja por carencia de Proyecto o Memoria.
                    ObtenDataSetXMLAvisosVarios(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, "", "")
                Case 38 '// Solicitud de Acuse de Recibo al TortaFen
                    ' Series 38 reads the first entry of Values as an integer.
                    ObtenDataSetXMLAcuseRecibo(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, CInt(Values(0)))
                Case 39 '// Plantilla genérica de Reenvíos de Avisos "Caídos".
                    ObtenDataSetXMLAvisosVarios(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, "", "")
                Case 40 '//Plantilla genérica de Ventanilla única "Caídos"
                    ObtenDataSetXMLAvisosVarios(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, "", "")
                Case 41 '//Plantilla Recuperación de documentación - FALTA DE DOCUMENTACIÓN
                    ObtenDataSetXMLDiligenciaTortafen(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable)
                Case 42 '//Plantilla Recuperación de documentación - PARALIZACIÓN DE OBRAS
                    ObtenDataSetXMLAvisosVarios(dbTrans, iIdEntidad, dsAvisable, iIdObjetoUnicoAvisable, "", "")
            End Select

            Return dsAvisable

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' dbCmd is set only by the branches that query here. Branches that delegate to helpers
            ' leave it as Nothing, which is why it is checked before disposing.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' This runs without a transaction. oValues is passed through for the series that read it.
    ''' </summary>
    Function DameDatosParaAviso(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number, ByVal oValues() As Object) As DataSet Implements IAvisable.DameDatosParaAviso
        Try
            Return DameDatosParaAviso(Nothing, iIdObjetoUnicoAvisable, iIdSerie, iIdEntidad, oValues)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' This runs without a transaction and without Values, so it only suits series that do not read
    ''' Values.
    ''' </summary>
    Function DameDatosParaAviso(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number) As DataSet Implements IAvisable.DameDatosParaAviso
        Try
            Return DameDatosParaAviso(Nothing, iIdObjetoUnicoAvisable, iIdSerie, iIdEntidad, Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Function DameDatosParaAviso(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number) As DataSet Implements IAvisable.DameDatosParaAviso
        Try
            Return DameDatosParaAviso(dbTrans, iIdObjetoUnicoAvisable, iIdSerie, iIdEntidad, Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>Permite obtener el usuario que hay que mandar para el aviso</summary>
    ''' <param name="iIdObjetoUnicoAvisable">Identificador del documento</param>
    ''' <param name="iIdSerie">Identificador de la serie que se está avisando</param>
    ''' <param name="sUsuario">Identifica al usuario que se trato de mandar originalmente el aviso.</param>
    ''' <returns>Datasets con la informacion necesaria para el XML</returns>
    Public Function DameUsuarioParaAviso(ByVal dbtrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As ComponentesDeServidor.Constantes.ETipoSerie, ByVal sUsuario As String) As String Implements IAvisable.DameUsuarioParaAviso
        ' This returns the user to name in the notice. It is sUsuario unchanged, unless the series
        ' is one of the three below and the looked-up state has a row. In that case it is the user
        ' who last modified that state.
        Try
            Dim sUsuarioSalida As String = sUsuario
            Dim dbCmd As IDbCommand
            Dim dsDocumento As New DataSet()

            dbCmd = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumento, "Documento")

            Dim iIdExpediente, iIdDocumento As Integer
            ' If the avisable object has no document row, both ids stay 0, and the state queries
            ' below run with those zeros.
            If dsDocumento.Tables("Documento").Rows.Count > 0 Then
                iIdExpediente = dsDocumento.Tables("Documento").Rows(0).Item("id_expediente")
                iIdDocumento = dsDocumento.Tables("Documento").Rows(0).Item("id_documento")
            End If

            ' The two notification series look up the AprobadoTecnico state. Retention looks up
            ' the last PendienteModificacionTecnica state. Every other series keeps the incoming
            ' user.
            Select Case iIdSerie
                Case ComponentesDeServidor.Constantes.ETipoSerie.NotificacionPeticionContinuarConRevisionTecnica
                    dbCmd = Consultas.dbCmdSelectEstadoDocumento(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoTecnico)
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumento, "AprobadoTecnico")

                    If dsDocumento.Tables("AprobadoTecnico").Rows.Count > 0 Then
                        ' Only the first row is used, and it must hold a value convertible to
                        ' String.
                        sUsuario = dsDocumento.Tables("AprobadoTecnico").Rows(0).Item("ultima_modificacion_usuario")
                    End If

                Case ComponentesDeServidor.Constantes.ETipoSerie.NotificacionPeticionConfirmacionDocumentacion
                    dbCmd = Consultas.dbCmdSelectEstadoDocumento(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoTecnico)
                    dbCmd.Transaction = dbtrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumento, "AprobadoTecnico")

                    If dsDocumento.Tables("AprobadoTecnico").Rows.Count > 0 Then
                        sUsuario = dsDocumento.Tables("AprobadoTecnico").Rows(0).Item("ultima_modificacion_usuario")
                    End If

                Case ComponentesDeServidor.Constantes.ETipoSerie.RetencionDocumentacion
                    dbCmd = Consultas.dbCmdSelectInfoUltimoEstado(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.PendienteModificacionTecnica)
                    dbCmd.Transaction = dbtrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumento, "PendienteModificacionTecnica")
                    If dsDocumento.Tables("PendienteModificacionTecnica").Rows.Count > 0 Then
                        sUsuario = dsDocumento.Tables("PendienteModificacionTecnica").Rows(0).Item("ultima_modificacion_usuario")
                    End If

            End Select

            Return sUsuario

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
#End Region
End Class

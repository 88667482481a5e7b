' Loads detail data for one document of a file into a DataSet that the caller owns and passes
' ByRef, reading each table from the "DBCentral" database by string name. The caller must first
' supply a "Documento" table. DameDocumentoInfoAdicional, or DameDocumentoNuevoInfoAdicional for a
' document with no history, then adds six Boolean flag columns to that table's first row. The
' other refresh methods drop their child tables, reload them and recompute single flags on that
' same row, so they rely on those columns already existing. Two public checks compare the file's
' sites against municipality data, and every method reports errors as
' Generic.Log.LogSavedException once they are logged.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Web.Caching
Imports Generic
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad

#End Region

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable


#Region " Métodos Privados "

    ''' <summary>
    ''' Reloads the "EstadosDocumento" and "Visador" tables for the document; iIdioma goes only to
    ''' the states query.
    ''' </summary>
    Private Sub DameDocumentoInfoEstados(ByVal iIdioma As Integer, _
                                        ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByRef dSetResultados As DataSet)

        Dim dbCmd As System.Data.IDbCommand

        Try

            ' Both tables are dropped before loading, so each call starts from fresh tables rather
            ' than ones left by an earlier call.
            If dSetResultados.Tables.Contains("EstadosDocumento") Then dSetResultados.Tables.Remove("EstadosDocumento")
            If dSetResultados.Tables.Contains("Visador") Then dSetResultados.Tables.Remove("Visador")

            dbCmd = Consultas.dbCmdSelectEstadosDocumentoBarraProgreso(iIdExpediente, iIdDocumento, iIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "EstadosDocumento")
            ' Making id_estado_documento the primary key lets callers use Rows.Find by state id,
            ' and a row with a repeated id would be rejected.
            dSetResultados.Tables("EstadosDocumento").PrimaryKey = New DataColumn() {dSetResultados.Tables("EstadosDocumento").Columns("id_estado_documento")}

            dbCmd = Consultas.dbCmdSelectVisador(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "Visador")

        Catch ex As Log.LogSavedException
            ' An exception that is already logged is rethrown as is, so it is not written to the
            ' log twice; any other exception is logged and then replaced by LogSavedException, so
            ' callers only ever get that one type.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Disposes whichever command dbCmd referenced last, whether the loads succeeded or
            ' failed.
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Builds the full state of an existing document: the technical summary, the open-incident
    ''' count, six Boolean flags on the first "Documento" row and, outside the TORNERA setup, the
    ''' documentation count and physical documentation. The six Columns.Add calls throw if the
    ''' columns already exist, so this method, or DameDocumentoNuevoInfoAdicional, can run only once
    ''' per DataSet.
    ''' </summary>
    Private Sub DameDocumentoInfoAdicional(ByVal iIdExpediente As Integer, _
                                           ByVal iIdDocumento As Integer, _
                                           ByRef dSetResultados As DataSet)

        Dim dbCmd As IDbCommand
        Dim sObraCodigo As String
        Dim oEntidad As Entidad
        Dim sBaseNetworkPath As String


        Try

            'Datos del Resumen de los datos técnicos 
            dSetResultados.Tables.Add(dTableGetResumenDatosTecnicosAportacionesMinutasEnDocumento(iIdExpediente, iIdDocumento))

            If dSetResultados.Tables.Contains("NumIncidenciasAbiertasDocumento") Then
                dSetResultados.Tables.Remove("NumIncidenciasAbiertasDocumento")
            End If
            dbCmd = Consultas.dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "NumIncidenciasAbiertasDocumento")

            'Añadir Columnas Para Botones 
            dbCmd = Consultas.dbCmdSelectEstadosDocumento(iIdDocumento, iIdExpediente, 1, _
                                                          {Constantes.EstadosDocumento.AprobadoTecnico, _
                                                          Constantes.EstadosDocumento.PendienteModificacionTecnica, _
                                                          Constantes.EstadosDocumento.DatosEconomicosIntroducidos, _
                                                          Constantes.EstadosDocumento.Baremado, _
                                                          Constantes.EstadosDocumento.AprobadoAdministrativo})
            ' The states query only returns rows for the five listed states, so each flag below
            ' only needs to count rows for its own state.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "DocumentoEstadosComprobar")

            dSetResultados.Tables("Documento").Columns.Add("Documento_Visado", Type.GetType("System.Boolean"))
            dSetResultados.Tables("Documento").Columns.Add("Documento_Baremado", Type.GetType("System.Boolean"))
            dSetResultados.Tables("Documento").Columns.Add("Documento_Pendiente_Modificacion", Type.GetType("System.Boolean"))
            dSetResultados.Tables("Documento").Columns.Add("Documento_Baremacion_Confirmada", Type.GetType("System.Boolean"))
            dSetResultados.Tables("Documento").Columns.Add("Documento_Datos_Economicos_Confirmados", Type.GetType("System.Boolean"))
            dSetResultados.Tables("Documento").Columns.Add("Documento_Rev_Adm_Confirmada", Type.GetType("System.Boolean"))

            ' If "Documento" has no rows, the flag columns are still added but stay empty, and the
            ' documentation step is skipped.
            If dSetResultados.Tables("Documento").Rows.Count > 0 Then
                ' The number of matching state rows goes into a Boolean column, so zero matches
                ' gives False and one or more gives True.
                dSetResultados.Tables("Documento").Rows(0)("Documento_Visado") = (dSetResultados.Tables("DocumentoEstadosComprobar").Select("Id_Estado_Documento=" & Constantes.EstadosDocumento.AprobadoTecnico & "").GetLength(0))
                dSetResultados.Tables("Documento").Rows(0)("Documento_Pendiente_Modificacion") = (dSetResultados.Tables("DocumentoEstadosComprobar").Select("Id_Estado_Documento=" & Constantes.EstadosDocumento.PendienteModificacionTecnica & "").GetLength(0))
                dSetResultados.Tables("Documento").Rows(0)("Documento_Baremacion_Confirmada") = (dSetResultados.Tables("DocumentoEstadosComprobar").Select("Id_Estado_Documento=" & Constantes.EstadosDocumento.Baremado & "").GetLength(0))
                dSetResultados.Tables("Documento").Rows(0)("Documento_Datos_Economicos_Confirmados") = (dSetResultados.Tables("DocumentoEstadosComprobar").Select("Id_Estado_Documento=" & Constantes.EstadosDocumento.DatosEconomicosIntroducidos & "").GetLength(0))
                dSetResultados.Tables("Documento").Rows(0)("Documento_Rev_Adm_Confirmada") = (dSetResultados.Tables("DocumentoEstadosComprobar").Select("Id_Estado_Documento=" & Constantes.EstadosDocumento.AprobadoAdministrativo & "").GetLength(0))

                ' Only the first summary row is read. For example, with Honorarios_Finales null
                ' and Precio_Final 1200, the document counts as baremado; only when both are null
                ' is it False.
                If dSetResultados.Tables("ResumenDatosTecnicos").Rows(0)("Honorarios_Finales") IsNot DBNull.Value OrElse _
                Not (dSetResultados.Tables("ResumenDatosTecnicos").Rows(0)("Precio_Final") Is DBNull.Value) Then
                    dSetResultados.Tables("Documento").Rows(0)("Documento_Baremado") = True
                Else
                    dSetResultados.Tables("Documento").Rows(0)("Documento_Baremado") = False
                End If

                'Obtener el Estado de la Documentacion y Generar la columna para los botones
                Try
                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then 'SE DESACTIVA ESTE PROCESO EN EL ENTORNO DE ESTUDIO: solo se hace todo el proceso en el servidor principal
                        ' The documentation column is added and set to "0" before anything that
                        ' can fail, so a later failure leaves "0" in place.
                        oEntidad = New Entidad
                        dSetResultados.Tables("Documento").Columns.Add("DocumentacionNumero", Type.GetType("System.String"))
                        dSetResultados.Tables("Documento").Rows(0)("DocumentacionNumero") = "0"
                        ' A null expediente_codigo makes CStr throw here, and that throw is caught
                        ' by the inner handler, so the count stays "0".
                        sObraCodigo = CStr(dSetResultados.Tables("Documento").Rows(0)("expediente_codigo"))
                        ' The path is the configured base followed by the file code and the
                        ' document id; with code "A1" and document 57 it ends in "\A1\57".
                        sBaseNetworkPath = oEntidad.GetPathConfig("DocumentacionDocumentos") & "\" & sObraCodigo & "\" & iIdDocumento.ToString

                        Dim sBaseNetworkPathCorreos As String = oEntidad.GetPathConfig("DocumentacionAlmacenDocumentos") & "\" & sObraCodigo & "\" & iIdDocumento.ToString
                        ' Both folders, the documents folder and the store folder, are built the
                        ' same way and passed together, and the returned value replaces the
                        ' default "0".
                        dSetResultados.Tables("Documento").Rows(0)("DocumentacionNumero") = oEntidad.GetDocumentacionNumeroFicheros(sBaseNetworkPath, sBaseNetworkPathCorreos)
                        dbCmd = Consultas.dbCmdSelectDatosDocumentacionFisica(iIdExpediente, iIdDocumento, 2)
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "DocumentacionFisica")
                    End If
                Catch ex As Exception
                    ' si falla el método de Obtener el Estado de la Documentacion dejamos el estado por defecto 0
                    LogServer.SaveErrorInLogFile(ex)
                End Try
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' dbCmd is only released here, not disposed.
            dbCmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Prepares a document that has no stored states: the six flag columns are added and all set to
    ''' False, and no state or summary queries run.
    ''' </summary>
    Private Sub DameDocumentoNuevoInfoAdicional(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByRef dSetResultados As DataSet)

        Dim dbCmd As IDbCommand
        Dim dSetresp As DataSet

        Try

            ' These Columns.Add calls throw if the columns already exist, so this method and
            ' DameDocumentoInfoAdicional must not both run on the same DataSet.
            dSetResultados.Tables("Documento").Columns.Add("Documento_Visado", Type.GetType("System.Boolean"))
            dSetResultados.Tables("Documento").Columns.Add("Documento_Baremado", Type.GetType("System.Boolean"))
            dSetResultados.Tables("Documento").Columns.Add("Documento_Pendiente_Modificacion", Type.GetType("System.Boolean"))
            dSetResultados.Tables("Documento").Columns.Add("Documento_Baremacion_Confirmada", Type.GetType("System.Boolean"))
            dSetResultados.Tables("Documento").Columns.Add("Documento_Datos_Economicos_Confirmados", Type.GetType("System.Boolean"))
            dSetResultados.Tables("Documento").Columns.Add("Documento_Rev_Adm_Confirmada", Type.GetType("System.Boolean"))

            If dSetResultados.Tables("Documento").Rows.Count > 0 Then

                dSetResultados.Tables("Documento").Rows(0)("Documento_Visado") = False
                dSetResultados.Tables("Documento").Rows(0)("Documento_Pendiente_Modificacion") = False
                dSetResultados.Tables("Documento").Rows(0)("Documento_Baremacion_Confirmada") = False
                dSetResultados.Tables("Documento").Rows(0)("Documento_Datos_Economicos_Confirmados") = False
                dSetResultados.Tables("Documento").Rows(0)("Documento_Baremado") = False
                dSetResultados.Tables("Documento").Rows(0)("Documento_Rev_Adm_Confirmada") = False

                'Obtener el Estado de la Documentacion y Generar la columna para los botones
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then 'SE DESACTIVA ESTE PROCESO EN EL ENTORNO DE ESTUDIO: solo se hace todo el proceso en el servidor principal
                    ' The documentation column is still created with "0", but no files are counted
                    ' for a new document.
                    dSetResultados.Tables("Documento").Columns.Add("DocumentacionNumero", Type.GetType("System.String"))
                    dSetResultados.Tables("Documento").Rows(0)("DocumentacionNumero") = "0"
                End If

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            dSetresp = Nothing
            dbCmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when a query run for any site of the file returns at least one row. The site
    ''' list and each site's result go into a local DataSet.
    ''' </summary>
    Private Function bCompruebaDocumentoConvenioAdministracion(ByVal iIdExpediente As Integer) As Boolean
        Dim dSetresp As New DataSet
        Dim dbCmd As IDbCommand
        Dim bExisteConvenio As Boolean
        Dim drEmplazamiento As DataRow

        Try
            ' This loads the file's sites; each row supplies the id_municipio used below.
            dbCmd = SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(iIdExpediente, 2)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetresp, "Emplazamiento")
            Try
                ' Any failure while walking the sites is logged here, and the result
                ' reflects only the sites checked before the failure.
                For Each drEmplazamiento In dSetresp.Tables("Emplazamiento").Rows
                    ' Which lookup runs for each municipality depends on the TORNERA setting.
                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                        dbCmd = Consultas.dbCmdSelectAgenteExternoEntidad(drEmplazamiento("id_municipio"))
                    Else
                        dbCmd = Consultas.dbCmdSelectAgenteExternoEntidadCliente(drEmplazamiento("id_municipio"))
                    End If
                    Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetresp, "Convenio")
                    ' The flag is only ever set, never cleared, so a single site with a match is
                    ' enough for True.
                    If dSetresp.Tables("Convenio").Rows.Count > 0 Then bExisteConvenio = True
                Next
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex)
            End Try
            ' This return runs even after a logged failure in the loop, so the result reflects
            ' only the sites checked before that failure.
            Return bExisteConvenio
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            dSetresp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Tells whether a document title type may be used at every site of the file, based on the
    ''' comma-separated Valido_En_Municipios list of that title type.
    ''' </summary>
    Public Function bCompruebaDocumentoValidoEnMunicipio(ByVal iIdExpediente As Integer, _
                                                            ByVal iIdTipoDocumentoTitulo As Integer) As Boolean
        Dim dSetresp As New DataSet
        Dim dbCmd As IDbCommand
        Dim drEmplazamiento As DataRow
        ' Starts as True, so a file with no sites, an unknown title type, or a null or empty
        ' municipality list counts as valid.
        Dim bEsValido As Boolean = True

        Try
            dbCmd = SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(iIdExpediente, 2)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetresp, "Emplazamiento")

            dbCmd = Consultas.dbCmdSelectTipoDocumentosTitulos(iIdTipoDocumentoTitulo)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetresp, "Tipos_Documentos_Titulos")

            For Each drEmplazamiento In dSetresp.Tables("Emplazamiento").Rows
                ' The list and the id are both wrapped in commas so that only whole ids match.
                ' With list "12,34" and municipality 3, ",12,34," does not contain ",3,", so the
                ' site fails; municipality 34 finds ",34," and passes.
                If dSetresp.Tables("Tipos_Documentos_Titulos").Rows.Count > 0 AndAlso _
                    dSetresp.Tables("Tipos_Documentos_Titulos").Rows(0)("Valido_En_Municipios") IsNot DBNull.Value AndAlso _
                    Not (dSetresp.Tables("Tipos_Documentos_Titulos").Rows(0)("Valido_En_Municipios") = "") AndAlso _
                    ("," & dSetresp.Tables("Tipos_Documentos_Titulos").Rows(0)("Valido_En_Municipios").ToString & ",").IndexOf("," & drEmplazamiento("id_municipio") & ",") = -1 _
                    Then
                    ' A single site outside the list is enough to make the result False; later
                    ' sites cannot set it back.
                    bEsValido = False
                End If
            Next
            Return bEsValido
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            dSetresp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the technical part of a loaded document. It reloads the summary and
    ''' "Tipos_Modificaciones" and recomputes the baremado flags, and it needs the flag columns from
    ''' one of the InfoAdicional methods.
    ''' </summary>
    Public Sub DameDocumentoInfoDatosTecnicos(ByVal iIdExpediente As Integer, _
                                      ByVal iIdDocumento As Integer, _
                                      ByRef dSetResultados As DataSet)

        Dim dbCmd As IDbCommand
        Dim dset As DataSet

        Try

            ' If there is no document row, nothing is changed and no query runs.
            If dSetResultados.Tables("Documento").Rows.Count > 0 Then

                ' The summary table is dropped before a new one is added, because a DataSet cannot
                ' hold two tables with the same name.
                If dSetResultados.Tables.Contains("ResumenDatosTecnicos") Then dSetResultados.Tables.Remove("ResumenDatosTecnicos")

                'Datos del Resumen de los datos tecnicos 
                dSetResultados.Tables.Add(dTableGetResumenDatosTecnicosAportacionesMinutasEnDocumento(iIdExpediente, iIdDocumento))

                'Documento_Baremacion_Confirmada
                dSetResultados.Tables("Documento").Rows(0)("Documento_Baremacion_Confirmada") = ComprobarEstados(iIdExpediente, _
                                                         iIdDocumento, _
                                                         Constantes.EstadosDocumento.Baremado)

                ' Uses the same rule as in DameDocumentoInfoAdicional: a non-null final fee or a
                ' non-null final price marks the document as baremado.
                If dSetResultados.Tables("ResumenDatosTecnicos").Rows(0)("Honorarios_Finales") IsNot DBNull.Value OrElse _
                Not (dSetResultados.Tables("ResumenDatosTecnicos").Rows(0)("Precio_Final") Is DBNull.Value) Then
                    dSetResultados.Tables("Documento").Rows(0)("Documento_Baremado") = True
                Else
                    dSetResultados.Tables("Documento").Rows(0)("Documento_Baremado") = False
                End If

                ' The modification types are reloaded from scratch, so the table never mixes old
                ' and new rows.
                If dSetResultados.Tables.Contains("Tipos_Modificaciones") Then dSetResultados.Tables.Remove("Tipos_Modificaciones")

                dbCmd = Consultas.dbCmdSelectDocumentoTiposModificaciones(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "Tipos_Modificaciones")

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Returns a new DataSet with the "Tipos_Modificaciones" and "Honorarios" tables; it does not
    ''' touch any DataSet of the caller.
    ''' </summary>
    Public Function DameDocumentoInfoDatosTecnicosTiposModificaciones(ByVal iIdExpediente As Integer, _
                                           ByVal iIdDocumento As Integer) As DataSet

        Dim dbCmd As IDbCommand
        Dim dSetResultados As New DataSet

        Try

            dbCmd = Consultas.dbCmdSelectDocumentoTiposModificaciones(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "Tipos_Modificaciones")

            dbCmd = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "Honorarios")

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

        ' Only reached when both loads succeeded; on failure the exception propagates and the
        ' caller gets no partial DataSet.
        Return dSetResultados

    End Function

    ''' <summary>
    ''' Refreshes the summary table and sets Documento_Datos_Economicos_Confirmados from
    ''' ComprobarEstados for the DatosEconomicosIntroducidos state. The flag column must already
    ''' exist.
    ''' </summary>
    Public Sub DameDocumentoInfoDatosEconomicos(ByVal iIdExpediente As Integer, _
                                     ByVal iIdDocumento As Integer, _
                                      ByRef dSetResultados As DataSet)

        Dim dbCmd As IDbCommand
        Dim dset As DataSet

        Try

            If dSetResultados.Tables("Documento").Rows.Count > 0 Then

                ' The old summary is removed first, so the Tables.Add below does not fail on a
                ' duplicate name.
                If dSetResultados.Tables.Contains("ResumenDatosTecnicos") Then dSetResultados.Tables.Remove("ResumenDatosTecnicos")

                'Datos del Resumen de los datos tecnicos 
                dSetResultados.Tables.Add(dTableGetResumenDatosTecnicosAportacionesMinutasEnDocumento(iIdExpediente, iIdDocumento))

                'Documento_Datos_Economicos_Confirmados
                dSetResultados.Tables("Documento").Rows(0)("Documento_Datos_Economicos_Confirmados") = _
                           ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.DatosEconomicosIntroducidos)

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Sets only the Documento_Rev_Adm_Confirmada flag, from ComprobarEstados for the
    ''' AprobadoAdministrativo state, and reloads no table.
    ''' </summary>
    Public Sub DameDocumentoInfoRevsionAdm(ByVal iIdExpediente As Integer, _
                             ByVal iIdDocumento As Integer, _
                              ByRef dSetResultados As DataSet)

        Dim dbCmd As IDbCommand
        Dim dset As DataSet

        Try

            ' With an empty "Documento" table, the call does nothing.
            If dSetResultados.Tables("Documento").Rows.Count > 0 Then
                'Documento_Rev_Adm_Confirmada
                dSetResultados.Tables("Documento").Rows(0)("Documento_Rev_Adm_Confirmada") = _
                           ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoAdministrativo)
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Reloads "Visador" and the open-incident count, then recomputes
    ''' Documento_Pendiente_Modificacion, which must already be a column of "Documento".
    ''' </summary>
    Public Sub DameDocumentoInfoIncidencias(ByVal iIdExpediente As Integer, _
                             ByVal iIdDocumento As Integer, _
                              ByRef dSetResultados As DataSet)

        Dim dbCmd As IDbCommand
        Dim dset As DataSet

        Try

            If dSetResultados.Tables("Documento").Rows.Count > 0 Then

                ' Both tables are removed before they are queried again, so a repeated call
                ' replaces them instead of adding to them.
                If dSetResultados.Tables.Contains("NumIncidenciasAbiertasDocumento") Then
                    dSetResultados.Tables.Remove("NumIncidenciasAbiertasDocumento")
                End If

                If dSetResultados.Tables.Contains("Visador") Then
                    dSetResultados.Tables.Remove("Visador")
                End If

                dbCmd = Consultas.dbCmdSelectVisador(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "Visador")

                dbCmd = Consultas.dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "NumIncidenciasAbiertasDocumento")

                ' The pending-modification flag is refreshed together with the incidents, because
                ' the two are shown in the same place.
                dSetResultados.Tables("Documento").Rows(0)("Documento_Pendiente_Modificacion") = ComprobarEstados(iIdExpediente, _
                                                                                                                 iIdDocumento, _
                                                                                                                 Constantes.EstadosDocumento.PendienteModificacionTecnica)

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            dset = Nothing
            dbCmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the signing data for a document that is already loaded. It copies Fecha_Visado
    ''' from a fresh query, reloads "Visador" and the incident count, and recomputes the signed and
    ''' pending-modification flags.
    ''' </summary>
    Public Sub DameDocumentoInfoVisado(ByVal iIdExpediente As Integer, _
                             ByVal iIdDocumento As Integer, _
                             ByRef dSetResultados As DataSet)

        Dim dbCmd As IDbCommand

        Try

            If dSetResultados.Tables("Documento").Rows.Count > 0 Then

                ' The fresh document row goes into a separate DataSet, so only Fecha_Visado is
                ' copied into the caller's row and the other columns keep their values.
                Dim dsetVisado As New DataSet

                dbCmd = Consultas.dbCmdSelectDocumentos(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsetVisado, "Documento")

                ' If the query finds no document, the caller's Fecha_Visado stays unchanged; the
                ' caller's "Documento" table must already have that column.
                If dsetVisado.Tables("Documento").Rows.Count > 0 Then
                    dSetResultados.Tables("Documento").Rows(0)("Fecha_Visado") = dsetVisado.Tables("Documento").Rows(0)("Fecha_Visado")
                End If

                If dSetResultados.Tables.Contains("Visador") Then
                    dSetResultados.Tables.Remove("Visador")
                End If

                dbCmd = Consultas.dbCmdSelectVisador(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "Visador")

                If dSetResultados.Tables.Contains("NumIncidenciasAbiertasDocumento") Then
                    dSetResultados.Tables.Remove("NumIncidenciasAbiertasDocumento")
                End If

                dbCmd = Consultas.dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "NumIncidenciasAbiertasDocumento")

                'Documento_Visado
                If Not dSetResultados.Tables("Documento").Columns.Contains("Documento_Visado") Then
                    ' Unlike the other refresh methods, this one creates missing flag columns, so
                    ' it also works on a "Documento" table that no InfoAdicional method has
                    ' prepared.
                    dSetResultados.Tables("Documento").Columns.Add("Documento_Visado", Type.GetType("System.Boolean"))
                End If
                'Documento_Pendiente_Modificacion
                If Not dSetResultados.Tables("Documento").Columns.Contains("Documento_Pendiente_Modificacion") Then
                    dSetResultados.Tables("Documento").Columns.Add("Documento_Pendiente_Modificacion", Type.GetType("System.Boolean"))
                End If
                ' Both flags come from ComprobarEstados instead of the state table that
                ' DameDocumentoInfoAdicional uses.
                dSetResultados.Tables("Documento").Rows(0)("Documento_Visado") = ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoTecnico)
                dSetResultados.Tables("Documento").Rows(0)("Documento_Pendiente_Modificacion") = ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.PendienteModificacionTecnica)
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            dbCmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Puts a copy of the first table returned by DameColegiadosDeDocumento into the DataSet,
    ''' replacing any earlier "Colegiados" table.
    ''' </summary>
    Public Sub DameDocumentoInfoColegiados(ByVal iIdExpediente As Integer, _
                                      ByVal iIdDocumento As Integer, _
                                      ByRef dSetResultados As DataSet)
        Dim dbCmd As IDbCommand

        Try


            ' Because the parameter is ByRef, a caller that passes Nothing gets back a new DataSet
            ' that holds only the colegiados table.
            If dSetResultados IsNot Nothing Then
                If dSetResultados.Tables.Contains("Colegiados") Then dSetResultados.Tables.Remove("Colegiados")
            Else
                dSetResultados = New DataSet
            End If
            ' The table is copied because a DataTable that already belongs to one DataSet cannot
            ' be added to another.
            dSetResultados.Tables.Add(DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento, True).Tables(0).Copy)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the "Encargantes" table for the document, replacing any earlier one.
    ''' </summary>
    Public Sub DameDocumentoInfoEncargantes(ByVal iIdExpediente As Integer, _
                                      ByVal iIdDocumento As Integer, _
                                      ByRef dSetResultados As DataSet)

        Dim dbCmd As IDbCommand

        Try

            If dSetResultados.Tables.Contains("Encargantes") Then dSetResultados.Tables.Remove("Encargantes")

            dbCmd = Consultas.dbCmdSelectEncargantesDocumento(iIdExpediente, iIdDocumento, False)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "Encargantes")
            ' Porcentaje is made writable after loading, so that callers can change percentages in
            ' the returned rows.
            dSetResultados.Tables("Encargantes").Columns("Porcentaje").ReadOnly = False
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Replaces "Profesionales" with a copy of that table taken from the DataSet that
    ''' DameProfesionalesDeDocumento returns. The copy is needed because a table cannot belong to
    ''' two DataSets, and any other tables in that result are left out.
    ''' </summary>
    Public Sub DameDocumentoInfoProfesionales(ByVal iIdExpediente As Integer, _
                              ByVal iIdDocumento As Integer, _
                              ByRef dSetResultados As DataSet)
        Try

            If dSetResultados.Tables.Contains("Profesionales") Then dSetResultados.Tables.Remove("Profesionales")
            dSetResultados.Tables.Add(DameProfesionalesDeDocumento(iIdExpediente, iIdDocumento).Tables("Profesionales").Copy)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub

#End Region

End Class

' Builds the DataSet behind a notice about an expediente that has documents in the EnTramite state
' inside a given check window. It pulls the expediente, its documents, the colegiado in charge,
' encargantes, situation, contact data and the delegation's data from DBCentral. The single
' private method either joins a transaction the caller already holds, or opens, commits and closes
' its own; both branches run the same query sequence. Order matters: the expediente row yields the
' expediente and delegation ids, and the range of document ids then scopes the encargantes query.
' A computed InfoAdicional table and colegiado data from navision calls are appended afterwards,
' and when no document qualifies the DataSet is emptied instead.
Imports System.Data
Imports Generic.Databases
Imports Generic.Log
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable
#Region "Constantes"

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Fills dSetResult by appending one named table per query. When dbTrans is set it reuses the
    ''' caller's transaction and never commits or rolls it back; otherwise it owns a local one. The
    ''' two date strings bound the window passed to the documents query, and iObjetoUnico selects
    ''' both the expediente and its situation. Failures are logged once and surfaced as
    ''' LogSavedException.
    ''' </summary>
    Private Sub ObtenDataSetXMLDocumentosEnExpedienteEnTramite _
            (ByRef dbTrans As IDbTransaction, _
            ByVal iIdEntidad As Number, _
            ByRef dSetResult As DataSet, _
            ByVal iObjetoUnico As Integer, _
            ByVal sdtFechaInicialUltimaComprobacionEnvio As String, _
            ByVal sdtFechaFinalUltimaComprobacionEnvio As String)

        Dim dbCmdSelectXMLExpediente As IDbCommand
        Dim dbCmdSelectXMLDocumentosEnExpedienteEnTramite As IDbCommand
        Dim dbCmdSelectXMLEncargantesEnExpediente As IDbCommand
        Dim dbCmdSelectXmlColegiado As IDbCommand
        Dim dbCmdSelectXmlDireccionesColegiado As IDbCommand
        Dim dbCmdSelectXMLSituacionExpediente As IDbCommand
        Dim dbCmdSelectDatosXMLTelefonoEntidad As IDbCommand
        Dim dbCmdSelectDatosXMLFaxEntidad As IDbCommand

        Dim dbCmdSelectXMLNifEntidad As IDbCommand
        Dim dbCmdSelectXMLDomiciliosDelegacion As IDbCommand
        Dim dbCmdSelectXMLTelefonosEntidadDelegacion As IDbCommand

        Dim dbCmdSelectXMLConfiguracionDelegacion As IDbCommand

        ' These exist only when no caller transaction is given. bTransLocalConfirmada stops the
        ' catch blocks from rolling back a transaction that was already committed.
        Dim dbTransLocal As IDbTransaction = Nothing
        Dim dbConnLocal As IDbConnection = Nothing
        Dim bTransLocalConfirmada As Boolean = False

        Dim dtInfoAdicional As DataTable

        Dim iIdColegiadoEncargado As Integer

        Dim rOtroInfo As DataRow

        ' Defaults to False and is set True when the documents query returns no rows. That skips
        ' the remaining queries and later empties the DataSet.
        Dim bNoExisteDocumentoEnTramite As Boolean

        ' Keeps 0 when the expediente query finds no row, and that 0 is then passed on to the
        ' documents query.
        Dim iIdExpediente As Integer

        ' Lower and upper document ids that scope the encargantes query to the documents found in
        ' the window.
        Dim iIdDocumentoEnTramiteMinID As Integer
        Dim iIdDocumentoEnTramiteMaxID As Integer

        Dim iIdDelegacion As Integer

        ' Helper objects used for the colegiado id and, at the end, for the navision and NIF
        ' lookups that feed InfoAdicional.
        Dim arquitecto As New Arquitecto
        Dim navision As New Navision
        Dim entidad As New Entidad

        Try
            '' recuperamos id_colegiado
            iIdColegiadoEncargado = arquitecto.GetIdColegiadoFromIdEntidad(CInt(iIdEntidad.Value))

            ' Caller-transaction branch: the commands given a Transaction below run inside
            ' dbTrans, which this method leaves open for the caller to finish.
            If Not dbTrans Is Nothing Then

                dbCmdSelectXMLExpediente = Consultas.dbCmdSelectXMLExpediente(iObjetoUnico)

                dbCmdSelectXMLExpediente.Transaction = dbTrans

                ' Each GetDataSetFromQuery call adds its rows to dSetResult under the given table
                ' name, and later steps read them back by that name.
                Database.Item("DBCentral").GetDataSetFromQuery _
                    (dbCmdSelectXMLExpediente, _
                     dSetResult, _
                     TABLA_EXPEDIENTE)

                ' The ids are read only when the expediente exists. The delegation id comes from a
                ' scalar lookup keyed on the first two characters of expediente_codigo_archivo, so
                ' a code shorter than two characters throws and ends in the generic catch.
                If dSetResult.Tables(TABLA_EXPEDIENTE).Rows.Count > 0 Then

                    iIdExpediente = CInt(dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("id_expediente"))

                    iIdDelegacion = Database.Item("DBCentral").GetScalarFromQuery _
                            (Consultas.dbCmdSelectCodigoDelegacion _
                                (dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("expediente_codigo_archivo").Substring(0, 2)))
                End If

                dbCmdSelectXMLDocumentosEnExpedienteEnTramite = Consultas.dbCmdSelectDocumentosDeExpedientesConDocumentosEnEstadoParaAvisoRegistro _
                    (Constantes.EstadosDocumento.EnTramite, sdtFechaInicialUltimaComprobacionEnvio, sdtFechaFinalUltimaComprobacionEnvio, iIdExpediente, 0)

                Database.Item("DBCentral").GetDataSetFromQuery _
                    (dbCmdSelectXMLDocumentosEnExpedienteEnTramite, _
                     dSetResult, _
                     TABLA_DOCUMENTOS)

                ' The first and last rows are taken as the lowest and highest document ids, which
                ' holds only when the rows arrive ordered by id_documento. For example, rows 15,
                ' 18 and 23 give a minimum of 15 and a maximum of 23.
                If dSetResult.Tables("documentos").Rows.Count > 0 Then
                    iIdDocumentoEnTramiteMinID = CInt(dSetResult.Tables(TABLA_DOCUMENTOS).Rows(0).Item("id_documento"))
                    iIdDocumentoEnTramiteMaxID = CInt(dSetResult.Tables(TABLA_DOCUMENTOS).Rows(dSetResult.Tables("documentos").Rows.Count - 1).Item("id_documento"))
                Else
                    bNoExisteDocumentoEnTramite = True
                End If

                ' Everything below depends on at least one document in process; without one, no
                ' further queries are issued.
                If Not bNoExisteDocumentoEnTramite Then

                    dbCmdSelectXmlColegiado = Consultas.dbCmdSelectXmlColegiado(iIdColegiadoEncargado)

                    dbCmdSelectXMLSituacionExpediente = Consultas.dbCmdSelectXMLSituacionExpedienteDeObjetoUnicoAvisableEnExpediente(iObjetoUnico)

                    dbCmdSelectDatosXMLTelefonoEntidad = Consultas.dbCmdSelectDatosXMLTelefonos(iIdEntidad)

                    dbCmdSelectDatosXMLFaxEntidad = Consultas.dbCmdSelectDatosXMLFaxes(iIdEntidad)

                    ' The colegiado's addresses are fetched with the same arguments 2, -1 and
                    ' False that the delegation addresses use further on.
                    dbCmdSelectXmlDireccionesColegiado = Consultas.dbCmdSelectXMLDomiciliosEntidad(CInt(iIdEntidad.Value), 2, -1, False)

                    ' Depends on the id range computed above, so it must be built after the
                    ' documents query has run.
                    dbCmdSelectXMLEncargantesEnExpediente = Consultas.dbCmdSelectXMLEncargantesEnExpedienteDeDocumentos _
                        (iIdExpediente, iIdDocumentoEnTramiteMinID, iIdDocumentoEnTramiteMaxID)

                    dbCmdSelectXmlColegiado.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXmlColegiado, _
                              dSetResult, _
                              "Colegiado")

                    dbCmdSelectXmlDireccionesColegiado.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXmlDireccionesColegiado, _
                              dSetResult, _
                              "DireccionColegiado")

                    dbCmdSelectXMLEncargantesEnExpediente.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLEncargantesEnExpediente, _
                              dSetResult, _
                              TABLA_ENCARGANTES)

                    dbCmdSelectXMLSituacionExpediente.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLSituacionExpediente, _
                              dSetResult, _
                              "Situacion")

                    dbCmdSelectDatosXMLTelefonoEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectDatosXMLTelefonoEntidad, _
                              dSetResult, _
                              "Telefonos")

                    dbCmdSelectDatosXMLFaxEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectDatosXMLFaxEntidad, _
                              dSetResult, _
                              "Faxes")

                    'buscamos la delegación del expediente
                    dbCmdSelectXMLNifEntidad = Consultas.dbCmdSelectXMLNifEntidad _
                        (iIdDelegacion)

                    ' The delegation id found from the archive code drives this query and the
                    ' three delegation queries that follow.
                    dbCmdSelectXMLNifEntidad.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLNifEntidad, _
                              dSetResult, _
                              "Delegacion")

                    dbCmdSelectXMLDomiciliosDelegacion = Consultas.dbCmdSelectXMLDomiciliosEntidad _
                        (iIdDelegacion, 2, -1, False)

                    dbCmdSelectXMLDomiciliosDelegacion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLDomiciliosDelegacion, _
                              dSetResult, _
                              "DireccionDelegacion")

                    dbCmdSelectXMLTelefonosEntidadDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacion)

                    dbCmdSelectXMLTelefonosEntidadDelegacion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLTelefonosEntidadDelegacion, _
                              dSetResult, _
                              "TelefonoDelegacion")


                    dbCmdSelectXMLConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, 2)

                    dbCmdSelectXMLConfiguracionDelegacion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLConfiguracionDelegacion, _
                              dSetResult, _
                              "ConfiguracionDelegacion")

                End If
            Else
                ' Own-transaction branch: opens a transaction on DBCentral and keeps its
                ' connection so both can be closed in Finally. The query sequence mirrors the
                ' branch above.
                dbTransLocal = Database.Item("DBCentral").OpenTransaction
                dbConnLocal = dbTransLocal.Connection

                dbCmdSelectXMLExpediente = Consultas.dbCmdSelectXMLExpediente(iObjetoUnico)

                dbCmdSelectXMLExpediente.Transaction = dbTransLocal

                Database.Item("DBCentral").GetDataSetFromQuery _
                    (dbCmdSelectXMLExpediente, _
                     dSetResult, _
                     TABLA_EXPEDIENTE)

                If dSetResult.Tables(TABLA_EXPEDIENTE).Rows.Count > 0 Then

                    iIdExpediente = CInt(dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("id_expediente"))

                    iIdDelegacion = Database.Item("DBCentral").GetScalarFromQuery _
                            (Consultas.dbCmdSelectCodigoDelegacion _
                                (dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("expediente_codigo_archivo").Substring(0, 2)))
                End If

                ' Same EnTramite query and date window as in the branch above.
                dbCmdSelectXMLDocumentosEnExpedienteEnTramite = Consultas.dbCmdSelectDocumentosDeExpedientesConDocumentosEnEstadoParaAvisoRegistro _
                    (Constantes.EstadosDocumento.EnTramite, sdtFechaInicialUltimaComprobacionEnvio, sdtFechaFinalUltimaComprobacionEnvio, iIdExpediente, 0)

                dbCmdSelectXMLDocumentosEnExpedienteEnTramite.Transaction = dbTransLocal

                Database.Item("DBCentral").GetDataSetFromQuery _
                    (dbCmdSelectXMLDocumentosEnExpedienteEnTramite, _
                     dSetResult, _
                     TABLA_DOCUMENTOS)

                If dSetResult.Tables("documentos").Rows.Count > 0 Then
                    iIdDocumentoEnTramiteMinID = CInt(dSetResult.Tables(TABLA_DOCUMENTOS).Rows(0).Item("id_documento"))
                    iIdDocumentoEnTramiteMaxID = CInt(dSetResult.Tables(TABLA_DOCUMENTOS).Rows(dSetResult.Tables("documentos").Rows.Count - 1).Item("id_documento"))
                Else
                    bNoExisteDocumentoEnTramite = True
                End If

                ' As above, the delegation and contact queries run only when documents were found.
                If Not bNoExisteDocumentoEnTramite Then

                    dbCmdSelectXmlColegiado = Consultas.dbCmdSelectXmlColegiado(iIdColegiadoEncargado)

                    dbCmdSelectXMLSituacionExpediente = Consultas.dbCmdSelectXMLSituacionExpedienteDeObjetoUnicoAvisableEnExpediente(iObjetoUnico)

                    dbCmdSelectDatosXMLTelefonoEntidad = Consultas.dbCmdSelectDatosXMLTelefonos(iIdEntidad)

                    dbCmdSelectDatosXMLFaxEntidad = Consultas.dbCmdSelectDatosXMLFaxes(iIdEntidad)

                    dbCmdSelectXmlDireccionesColegiado = Consultas.dbCmdSelectXMLDomiciliosEntidad(CInt(iIdEntidad.Value), 2, -1, False)


                    dbCmdSelectXMLEncargantesEnExpediente = Consultas.dbCmdSelectXMLEncargantesEnExpedienteDeDocumentos _
                        (iIdExpediente, iIdDocumentoEnTramiteMinID, iIdDocumentoEnTramiteMaxID)


                    dbCmdSelectXmlColegiado.Transaction = dbTransLocal
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXmlColegiado, _
                              dSetResult, _
                              "Colegiado")

                    dbCmdSelectXmlDireccionesColegiado.Transaction = dbTransLocal
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXmlDireccionesColegiado, _
                              dSetResult, _
                              "DireccionColegiado")

                    dbCmdSelectXMLEncargantesEnExpediente.Transaction = dbTransLocal
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLEncargantesEnExpediente, _
                              dSetResult, _
                              TABLA_ENCARGANTES)

                    dbCmdSelectXMLSituacionExpediente.Transaction = dbTransLocal
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLSituacionExpediente, _
                              dSetResult, _
                              "Situacion")

                    dbCmdSelectDatosXMLTelefonoEntidad.Transaction = dbTransLocal
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectDatosXMLTelefonoEntidad, _
                              dSetResult, _
                              "Telefonos")

                    dbCmdSelectDatosXMLFaxEntidad.Transaction = dbTransLocal
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectDatosXMLFaxEntidad, _
                              dSetResult, _
                              "Faxes")

                    'buscamos la delegación del expediente
                    dbCmdSelectXMLNifEntidad = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacion)

                    dbCmdSelectXMLNifEntidad.Transaction = dbTransLocal
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLNifEntidad, _
                              dSetResult, _
                              "Delegacion")

                    dbCmdSelectXMLDomiciliosDelegacion = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacion, 2, -1, False)

                    dbCmdSelectXMLDomiciliosDelegacion.Transaction = dbTransLocal
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLDomiciliosDelegacion, _
                              dSetResult, _
                              "DireccionDelegacion")

                    dbCmdSelectXMLTelefonosEntidadDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacion)

                    dbCmdSelectXMLTelefonosEntidadDelegacion.Transaction = dbTransLocal
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLTelefonosEntidadDelegacion, _
                              dSetResult, _
                              "TelefonoDelegacion")


                    dbCmdSelectXMLConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, 2)

                    dbCmdSelectXMLConfiguracionDelegacion.Transaction = dbTransLocal
                    Database.Item("DBCentral").GetDataSetFromQuery _
                             (dbCmdSelectXMLConfiguracionDelegacion, _
                              dSetResult, _
                              "ConfiguracionDelegacion")
                End If

                ' Committed as soon as the reads finish, before the computed table and navision
                ' calls. A failure in those later steps therefore finds bTransLocalConfirmada True
                ' and skips the rollback.
                dbTransLocal.Commit()
                bTransLocalConfirmada = True
            End If

            ' InfoAdicional holds values computed outside the database, one row only, added as its
            ' own table in dSetResult.
            If Not bNoExisteDocumentoEnTramite Then
                dtInfoAdicional = New DataTable("InfoAdicional")

                ' All five columns are strings, so dates and flags are stored as text.
                dtInfoAdicional.Columns.Add("Fecha_Aviso", System.Type.GetType("System.String"))
                dtInfoAdicional.Columns.Add("Fecha_Aviso_Plazo_Primero", System.Type.GetType("System.String"))
                dtInfoAdicional.Columns.Add("Descuento_Cuota_Por_No_Supervision_Tecnica", System.Type.GetType("System.String"))
                dtInfoAdicional.Columns.Add("Pago_Contado", System.Type.GetType("System.String"))
                dtInfoAdicional.Columns.Add("Suspendido", System.Type.GetType("System.String"))

                rOtroInfo = dtInfoAdicional.NewRow()
                ' Built from day, month and year without zero padding, so day 5 of month 3 becomes
                ' 5/3/ followed by the year.
                rOtroInfo("Fecha_Aviso") = Now.Day.ToString & "/" & Now.Month.ToString & "/" & Now.Year.ToString
                ' Adds the PlazoDiasPagosAvisosDevengo_Primero app setting, in days, to today and
                ' formats the result the same way; with a setting of 30 the date falls thirty days
                ' ahead. The setting is read and Now is evaluated once per date part. A missing or
                ' non-numeric setting makes CInt throw, which lands in the generic catch.
                rOtroInfo("Fecha_Aviso_Plazo_Primero") = Now.AddDays(CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Day.ToString _
                                                        & "/" & Now.AddDays(CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Month.ToString _
                                                        & "/" & Now.AddDays(CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Year.ToString

                ' Stores what navision returns for the colegiado with configuration type 4; the
                ' colegiado id is looked up again from the entity here.
                rOtroInfo("Descuento_Cuota_Por_No_Supervision_Tecnica") = navision.DameValorTipoConfiguracionColegiado(arquitecto.GetIdColegiadoFromIdEntidad(CInt(iIdEntidad.Value)), 4)

                ' The entity NIF is looked up and passed to navision; a True result becomes "1"
                ' and anything else becomes "0".
                rOtroInfo("Pago_Contado") = IIf(navision.bCompruebaEntidadConPagoContado(entidad.GetNifDeEntidad(CInt(iIdEntidad.Value))), "1", "0")
                ' "1" whenever navision returns at least one row for that NIF, "0" when the
                ' returned table is empty.
                rOtroInfo("Suspendido") = IIf(navision.dTableGetEntidadesVisadoBloqueadoTesoreria(entidad.GetNifDeEntidad(CInt(iIdEntidad.Value))).Rows.Count > 0, "1", "0")
                dtInfoAdicional.Rows.Add(rOtroInfo)
                dSetResult.Tables.Add(dtInfoAdicional)
                '
                'La función dTableGetColegiadosVisadoBloqueadoTesoreria no tiene manejo de errores y en caso de no confir
                'con la función de integración entre los sistemas dsitribuidos, emite la siguiente excepción no tratada:
                'Excepción no controlada de tipo requestException:
                'ADODB.Connection.Open --->Microsoft.Dynamics.Nav.Runtime.ServiceOperationException: Operation 'GetApprovedVisados' could not be completed. Please contact your system administrator.
                ' --->System.Web.Services.Protocols.SoapException: Operation 'GetApprovedVisados' could not be completed. Please contact your system administrator.
                'at Microsoft.Dynamics.Nav.Runtime.NavNTService.Invoke(MethodInfo method, Object[] args, Boolean lockNAS, Boolean isOnNTMgt)
                'at Microsoft.Dynamics.Nav.Runtime.SoapMethod.Pages[Arguments,TResult](Pages[NavNTService] client, Pages[TArguments] arguments, Pages[TResult] result)
                '--- Fin del seguimiento de la pila de la excepción interna ---
                '
                'Cuando la integración con navision no funciona, manejamos este comportamiento en esta parte con un bloque try catch al no ser fatal,
                'simplemente por no perder información de otras recuperaciones y poder completar el xml a tratar en los informes.
                '
                Try
                    Dim dtable As DataTable = navision.dTableGetColegiadosVisadoBloqueadoTesoreria(iIdColegiadoEncargado)

                    ' A copy is added because a DataTable can belong to only one DataSet at a
                    ' time, and the returned table may already have an owner.
                    dSetResult.Tables.Add(dtable.Copy)
                Catch ex As Exception

                End Try
            Else
                ' No qualifying document: all tables, including the expediente and documents
                ' tables already loaded, are removed so the caller receives an empty DataSet.
                dSetResult.Tables.Clear()
                dSetResult.AcceptChanges()
            End If

        Catch ex As LogSavedException

            ' This exception has already been logged, so it is only rethrown after any uncommitted
            ' local transaction is rolled back.
            If Not dbTransLocal Is Nothing AndAlso Not bTransLocalConfirmada Then dbTransLocal.Rollback()

            Throw ex

        Catch ex As Exception

            ' Any other error is rolled back the same way, written to the log file and replaced by
            ' LogSavedException. Callers therefore see a single exception type, and the error is
            ' logged once.
            If Not dbTransLocal Is Nothing AndAlso Not bTransLocalConfirmada Then dbTransLocal.Rollback()

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            ' Runs on every path. In the caller-transaction branch both locals are still Nothing,
            ' and the caller's dbTrans is left open.
            Database.Item("DBCentral").CloseTransaction(dbTransLocal)
            Database.Item("DBCentral").CloseConnection(dbConnLocal)

            dbCmdSelectXMLEncargantesEnExpediente = Nothing
            dbCmdSelectXMLDocumentosEnExpedienteEnTramite = Nothing
            dbCmdSelectXmlColegiado = Nothing
            dbCmdSelectXMLSituacionExpediente = Nothing

            dbCmdSelectXMLNifEntidad = Nothing
            dbCmdSelectXMLDomiciliosDelegacion = Nothing
            dbCmdSelectXMLTelefonosEntidadDelegacion = Nothing


            arquitecto = Nothing
            navision = Nothing
        End Try

    End Sub

#End Region

End Class

Imports System.Data.SqlClient
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Databases
Imports Generic.Utils
Imports solido = SolteVan.ComponentesDeServidor.Constantes

Partial Friend Class EstructuraDocumentalBBDD

#Region "Declaraciones"

#End Region

#Region "Declaraciones para el registro de la actividad y limpiar el DataSet"
    ''' <summary>
    ''' Devuelve los archivos de las estructuras indicadas, calculando si tienen completos los requisitos de firma.
    ''' Si se piden los detalles de un único fichero se devuelven también sus firmas digitales.
    ''' </summary>
    ''' <param name="dTableEstructuras">Estructuras de las que se obtienen los archivos</param>
    Friend Function WebCeGetArchivosDeEstructuras(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, _
        ByRef dTableEstructuras As DataTable, Optional ByVal bAnexarDetallesArchivo As Boolean = False, _
        Optional ByVal iIdidioma As Byte = 2, _
        Optional ByVal bIncluirRutaCarpetaCompleta As Boolean = False) As DataSet

        Dim dcmCmd As IDbCommand

        Dim dsEstComArchivos As New DataSet
        Dim dsCertificadosFirmaEnArchivos As New DataSet

        Dim doc As New Documento

        'detalles de estructura
        Dim sFirmasRequeridas As String
        Dim iIdGrupoDocumental As Integer
        Dim iIdDocumentacion As Integer
        Dim bFirmaRequerida As Integer

        Dim Tipos As New TablasTipos
        Dim dsTemp As New DataSet
        Dim ItemEstructura As New EstructuraDocumental

        ' Both query results are loaded into this one DataSet and columns are later added and
        ' removed, so constraint checking is switched off to keep those loads and changes from
        ' being rejected by keys or unique constraints.
        dsEstComArchivos.EnforceConstraints = False

        Try
            'archivos de dt (carpetas o ficheros) sin los certificados
            dcmCmd = ConsultasEstructuras.dbCmdSelectWebCeArchivosDeEstructuras(iIdExpediente, iIdTrabajo, dTableEstructuras, bIncluirRutaCarpetaCompleta)
            ' The rows land in the "Archivos" table, which every later step reads by that name.
            Database.Item("DBCentral").GetDataSetFromQuery(dcmCmd, dsEstComArchivos, "Archivos")

            'los certificados que firmaron los archivos anteriores
            If dsEstComArchivos.Tables.Contains("Archivos") AndAlso dsEstComArchivos.Tables("Archivos").Rows.Count > 0 Then
                ' The certificate query is built from the rows just loaded, so it only runs when
                ' there is at least one file; with no files it is skipped entirely.
                dcmCmd = ConsultasEstructuras.dbCmdSelectWebCeCertificadosDeFirmaEnArchivo(iIdExpediente, iIdTrabajo, dsEstComArchivos.Tables("Archivos"))
                Database.Item("DBCentral").GetDataSetFromQuery(dcmCmd, dsEstComArchivos, "CertificadosDeFirma")
            Else
                ' The empty table gets exactly the two columns configured below, because those
                ' lines look the columns up by name and would fail on a missing column.
                dsEstComArchivos.Tables.Add("CertificadosDeFirma").Columns.Add("Id_Entidad_Certificadora")
                dsEstComArchivos.Tables("CertificadosDeFirma").Columns.Add("Autoridad_Certificadora")
            End If

            ' The certificates table is loaded when at least one file was found, and added empty
            ' otherwise, so it exists from here on.
            dsEstComArchivos.Tables("CertificadosDeFirma").Columns("Id_Entidad_Certificadora").AllowDBNull = True

            ' Any later value longer than 250 characters assigned to Autoridad_Certificadora is
            ' rejected by the column.
            dsEstComArchivos.Tables("CertificadosDeFirma").Columns("Autoridad_Certificadora").MaxLength = 250

            'GIE-1788: Se calcula si llegan las firmas completas
            dsEstComArchivos.Tables("Archivos").Columns.Add("Requisitos_Firma_Completos", Type.GetType("System.Byte"))
            ' The byte column must exist before this call because the check writes 1 or 0 into it
            ' for every file row. dTableEstructuras is passed as the folders table; the check also
            ' adds the same column to it and copies each file's result to the structure row with
            ' the matching id_estructura.
            ComprobarFirmaRequeridaArchivosYCarpetas(iIdExpediente, iIdTrabajo, dsEstComArchivos.Tables("Archivos"), _
                                                     dsEstComArchivos.Tables("CertificadosDeFirma"), dTableEstructuras)

            'GIE-2955. Los archivos de carpeta no se traen con detalles
            If bAnexarDetallesArchivo AndAlso dTableEstructuras.Rows.Count = 1 AndAlso _
                                              dTableEstructuras.Columns.Contains("id_tipo_estructura") AndAlso dTableEstructuras.Rows(0).Item("id_tipo_estructura") = TiposEstructuras.Fichero Then

                ' Details are attached only when asked for, when exactly one structure is given
                ' and it is of type Fichero; in that case the certificates are returned to the
                ' caller under the name FirmasDigitales instead of being dropped.
                dsEstComArchivos.Tables("CertificadosDeFirma").TableName = "FirmasDigitales"

                'buscamos los requisitos de firma de los archivos
                iIdGrupoDocumental = IIf(dsEstComArchivos.Tables("Archivos").Rows(0).Item("id_grupo_documental") Is DBNull.Value, -1, dsEstComArchivos.Tables("Archivos").Rows(0).Item("id_grupo_documental"))
                ' Only the first file row is read, because a single file structure is expected
                ' here. A DBNull id_grupo_documental becomes -1, while a DBNull id_documentacion,
                ' or an empty Archivos table, raises an exception that ends as a
                ' LogSavedException.
                iIdDocumentacion = dsEstComArchivos.Tables("Archivos").Rows(0).Item("id_documentacion")
                ' The flag is 1 when the document is modified and 0 otherwise, and it selects
                ' which signature requirements GetFirmasRequeridasCarpeta returns.
                bFirmaRequerida = IIf(doc.bEsDocumentoModificado(Nothing, iIdExpediente, iIdTrabajo), 1, 0)

                'obtenemos los requisitos firma
                sFirmasRequeridas = Tipos.GetFirmasRequeridasCarpeta(iIdGrupoDocumental, iIdDocumentacion, bFirmaRequerida, iIdidioma, Nothing)

                ' The required-signature text obtained above is passed with the files table so the
                ' details can be added to its rows.
                Call WebCeAnexarDetallesArchivo(dsEstComArchivos.Tables("Archivos"), sFirmasRequeridas)
            Else
                'GIE-2955 los archivos de carpeta no se retornan con las firmas
                dsEstComArchivos.Tables.Remove("CertificadosDeFirma")
            End If

            'Eliminamos columnas dbnull de los archivos que vuelven en la raiz
            dsEstComArchivos.Tables("Archivos").Columns.Remove("permitir_archivos_no_firmados")
            ' These columns are inputs of the signature check and of the grupo lookup above, so
            ' they can only be dropped here, after both have read them.
            dsEstComArchivos.Tables("Archivos").Columns.Remove("requiere_firma_tortafen")
            dsEstComArchivos.Tables("Archivos").Columns.Remove("id_grupo_documental")
            dsEstComArchivos.Tables("Archivos").AcceptChanges()

            ' Accepting changes leaves every row Unchanged, so the flags written by the signature
            ' check and the column changes do not reach the caller as pending edits.
            dsEstComArchivos.AcceptChanges()

            Return dsEstComArchivos
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ItemEstructura = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Wraps one structure id in a one-column table and calls the full overload with its defaults:
    ''' no details, language 2 and no full folder path. With bAnexarDetallesArchivo left False the
    ''' details branch never runs, so the result never holds the certificates table.
    ''' </summary>
    Friend Function WebCeGetArchivosDeEstructuras(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructura As Integer) As DataSet
        Try
            Dim dTable As New DataTable
            'solo vamos a almacenar los id de las estructuras de Ficheros en este esquema.
            dTable.Columns.Add("id_estructura", Type.GetType("System.Int32"))
            ' The single row carries the requested id; the signature check later adds
            ' Requisitos_Firma_Completos to this local table as well.
            dTable.Rows.Add(iIdEstructura)
            Return Me.WebCeGetArchivosDeEstructuras(iIdExpediente, iIdTrabajo, dTable)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Devuelve las comunicaciones del visado del trabajo
    ''' </summary>
    Friend Function WebCeGetComunicacionesVisado(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, _
        ByVal iIdUltimaEntrega As Integer, ByVal bModoTramitacionUrgente As Boolean) As DataSet

        Dim dTableRefresco As DataTable
        Dim dsComunicaciones As New DataSet

        Try
            dTableRefresco = New DataTable
            ' The kept table is always addressed as Tables(0) after one observations table is
            ' removed, so the renames and removals below assume that first table carries the
            ' listed columns.
            dsComunicaciones = DameComunicacionesVisado(Nothing, iIdExpediente, iIdTrabajo, iIdUltimaEntrega)

            'GIE-3996. Se deja un nombre más adecuado para la tabla
            If bModoTramitacionUrgente Then
                ' In urgent mode the regular observations table is dropped and the remaining one
                ' is renamed ComunicacionTramitacionUrgente.
                dsComunicaciones.Tables.Remove("ObservacionesDocumento")
                dsComunicaciones.AcceptChanges()
                dsComunicaciones.Tables(0).TableName = "ComunicacionTramitacionUrgente"
            Else
                dsComunicaciones.Tables.Remove("ObservacionesDocumentoVisadoUrgente")
                dsComunicaciones.AcceptChanges()
                dsComunicaciones.Tables(0).TableName = "ComunicacionTramitacion"
                ' id_motivo is removed only for regular processing; in urgent mode the reason
                ' column stays in the result.
                dsComunicaciones.Tables(0).Columns.Remove("id_motivo")
            End If


            ' Clearing the primary key first keeps Columns.Remove from failing when a removed or
            ' renamed column belongs to that key.
            dsComunicaciones.Tables(0).PrimaryKey = Nothing
            dsComunicaciones.Tables(0).Columns.Remove("observacion2")
            dsComunicaciones.Tables(0).Columns.Remove("fecha_revision")
            dsComunicaciones.Tables(0).Columns.Remove("fecha_alta")
            dsComunicaciones.Tables(0).Columns.Remove("Ultima_Modificacion_Fecha")
            dsComunicaciones.Tables(0).Columns.Remove("Ultima_Modificacion_usuario")


            ' Callers read the observation text as Comunicacion and the document id as Id_Trabajo.
            dsComunicaciones.Tables(0).Columns("observacion1").ColumnName = "Comunicacion"
            dsComunicaciones.Tables(0).Columns("id_documento").ColumnName = "Id_Trabajo"

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

        ' Only reached when no exception was raised; failures leave the method as a
        ' LogSavedException instead.
        Return dsComunicaciones
    End Function

    Friend Function WebCeInsertarDocumentoObservacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
              ByVal iIdEstructura As Integer, ByVal sObservacion1 As String, ByVal sObservacion2 As String, _
              ByVal dTableMotivos As DataTable, ByVal oAuditValues() As Object) As Integer

        Dim iIdObservacion As Integer
        Dim dcmCmd As IDbCommand = Nothing
        Dim oExc As Exception

        Try
            Try
                ' The observation id comes from the DocumentoObservacion sequence. If reading it
                ' fails, the sequence is initialized and read once more; a second failure reaches
                ' the outer handlers.
                iIdObservacion = Database.Item("DBCentral").Sequences.GetNextSequence(CInt(Secuencias.DocumentoObservacion).ToString)
            Catch ex As Exception
                oExc = ex
                Database.Item("DBCentral").Sequences.InitializeSequence(CInt(Secuencias.DocumentoObservacion).ToString)
                iIdObservacion = Database.Item("DBCentral").Sequences.GetNextSequence(CInt(Secuencias.DocumentoObservacion).ToString)
            End Try

            ' The observation row is written before its reasons because each reason row refers to
            ' iIdObservacion.
            dcmCmd = ConsultasEstructuras.dbCmdInsertDocumentoObservacion(iIdObservacion, iIdExpediente, iIdDocumento, iIdEstructura, sObservacion1, sObservacion2, oAuditValues)
            Database.Item("DBCentral").ExecuteQuery(dcmCmd)

            ' Only reasons whose Valor column reads as True get a row. Valor is converted to
            ' Boolean at run time, so a DBNull there raises an exception that ends as a
            ' LogSavedException.
            For Each dRowMotivo As DataRow In dTableMotivos.Rows
                If dRowMotivo("Valor") Then
                    dcmCmd = ConsultasEstructuras.dbCmdInsertDocumentoObservacionMotivos(iIdObservacion, CInt(dRowMotivo("id_motivo")), iIdExpediente, iIdDocumento, iIdEstructura, oAuditValues)
                    Database.Item("DBCentral").ExecuteQuery(dcmCmd)
                End If
            Next

        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dcmCmd IsNot Nothing Then dcmCmd.Dispose()
        End Try

        ' The id from the sequence is returned so the caller can later update or delete this
        ' observation.
        Return iIdObservacion

    End Function

    ''' <summary>
    ''' Updates the observation text and its revised flag, then brings each reason in dTableMotivos
    ''' in line with its Valor. A selected reason is updated, and when the update touches no row it
    ''' is inserted. An unselected reason is deleted. For example, with reasons 3 (selected,
    ''' stored), 5 (selected, not stored) and 7 (not selected), 3 is updated, 5 gets an update
    ''' affecting 0 rows followed by an insert, and 7 is deleted whether or not it was stored.
    ''' </summary>
    Friend Sub WebCeActualizarDocumentoObservacion(ByVal iIdObservacion As Integer, ByVal iIdExpediente As Integer,
              ByVal iIdDocumento As Integer, ByVal iIdEstructura As Integer, ByVal sObservacion1 As String,
              ByVal sObservacion2 As String, ByVal dTableMotivos As DataTable, ByVal bRevisada As Boolean,
              ByVal oAuditValues() As Object)

        Dim dcmCmd As IDbCommand = Nothing

        Try

            dcmCmd = ConsultasEstructuras.dbCmdUpdateDocumentoObservacion(iIdObservacion, sObservacion1, sObservacion2, bRevisada, oAuditValues)
            Database.Item("DBCentral").ExecuteQuery(dcmCmd)

            For Each dRowMotivo As DataRow In dTableMotivos.Rows
                If dRowMotivo("Valor") Then
                    dcmCmd = ConsultasEstructuras.dbCmdUpdateDocumentoObservacionMotivos(iIdObservacion, dRowMotivo("id_motivo"), oAuditValues)
                    ' A count of 0 affected rows is what marks the reason as new for this
                    ' observation.
                    If Database.Item("DBCentral").ExecuteQuery(dcmCmd) = 0 Then
                        dcmCmd = ConsultasEstructuras.dbCmdInsertDocumentoObservacionMotivos(iIdObservacion, CInt(dRowMotivo("id_motivo")), iIdExpediente, iIdDocumento, iIdEstructura, oAuditValues)
                        Database.Item("DBCentral").ExecuteQuery(dcmCmd)
                    End If
                Else
                    dcmCmd = ConsultasEstructuras.dbCmdDeleteDocumentoObservacionesMotivos(iIdObservacion, CInt(dRowMotivo("id_motivo")))
                    Database.Item("DBCentral").ExecuteQuery(dcmCmd)
                End If
            Next

        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dcmCmd IsNot Nothing Then dcmCmd.Dispose()
        End Try

    End Sub

    Friend Sub WebCeEliminarDocumentoObservacion(ByVal iIdObservacion As Integer, ByVal oAuditValues() As Object)

        Dim dcmCmd As IDbCommand = Nothing

        Try
            ' The reasons are deleted before the observation row itself, here with -1 in place of
            ' a single reason id; the observation row is then removed on its own.
            dcmCmd = ConsultasEstructuras.dbCmdDeleteDocumentoObservacionesMotivos(iIdObservacion, -1)
            Database.Item("DBCentral").ExecuteQuery(dcmCmd)

            dcmCmd = ConsultasEstructuras.dbCmdDeleteDocumentoObservaciones(iIdObservacion)
            Database.Item("DBCentral").ExecuteQuery(dcmCmd)

        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dcmCmd IsNot Nothing Then dcmCmd.Dispose()
        End Try

    End Sub

    Friend Function WebCeCerrarEntrega(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer,
                           ByVal iIdDocumento As Integer, ByVal iIdEstructuraEntrega As Integer,
                           ByVal dTableEstructuras As DataTable, ByVal oAuditValues() As Object) As String

        Dim dcmCmd As IDbCommand
        Dim sWhereAudit As String

        Dim dFechaCierreEntrega As Date
        Dim sFechaCierreEntrega As String

        Try
            sWhereAudit = ""
            ' The audit fragment stays an empty string when the audit columns are absent, and the
            ' same text is reused by every update below.
            If Audit.IsAuditColumnsPresent() Then sWhereAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)

            dFechaCierreEntrega = Now
            ' The close moment becomes a fixed-width 17-digit string: four year digits, then two
            ' each for month, day, hour, minute and second, then three for milliseconds. A time of
            ' 9:05:03.007 adds 090503007 after the eight date digits.
            sFechaCierreEntrega = dFechaCierreEntrega.Year.ToString("D4") & dFechaCierreEntrega.Month.ToString("D2") & dFechaCierreEntrega.Day.ToString("D2") & dFechaCierreEntrega.Hour.ToString("D2") & dFechaCierreEntrega.Minute.ToString("D2") & dFechaCierreEntrega.Second.ToString("D2") & dFechaCierreEntrega.Millisecond.ToString("D3")

            ' Every command in this method is attached to dbTrans, so the delivery, the structures
            ' and the document change together or not at all, depending on how the caller ends the
            ' transaction.
            dcmCmd = ConsultasEstructuras.dbCmdUpdateEntregaCerrada(iIdEstructuraEntrega, sFechaCierreEntrega, sWhereAudit)
            dcmCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dcmCmd)

            ' The same timestamp string is written to the delivery structure, so it matches the
            ' value this method returns.
            Me.ActualizarEnvioCompletoEstructura(dbTrans, iIdEstructuraEntrega, solido.CosasGuapas.Cierto, sFechaCierreEntrega, sWhereAudit)
            ' Each structure in dTableEstructuras is marked with CosasGuapas.Cierto, without a
            ' closing time.
            Me.ActualizarEnvioCompletoEstructuras(dbTrans, dTableEstructuras, solido.CosasGuapas.Cierto, sWhereAudit)

            ' The document itself is flagged last, once its delivery and structures are updated.
            dcmCmd = ConsultasEstructuras.dbCmdUpdateDocumentoEnvioCompleto(iIdExpediente, iIdDocumento, sWhereAudit)
            dcmCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dcmCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        ' The caller receives the exact string stored as the closing time; on failure a
        ' LogSavedException is thrown instead.
        Return sFechaCierreEntrega

    End Function

    Friend Function WebCeObtenerEstructuraConInfoCarpetaYPadre(ByVal iIdFiltroEstructura As Integer) As DataTable
        Dim dTableChivatoHQ As New DataTable
        Dim dcmcMD As IDbCommand
        Dim dsChivatoHQ As New DataSet

        Try
            ' Returns the "Estructura" table produced by this query for the given structure id;
            ' the method below differs only in the query it builds.
            dcmcMD = ConsultasEstructuras.dbCmdSelectEstructuraDocumentalconInfoCarpetaYPadre(iIdFiltroEstructura)
            Database.Item("DBCentral").GetDataSetFromQuery(dcmcMD, dsChivatoHQ, "Estructura")
            dTableChivatoHQ = dsChivatoHQ.Tables("Estructura")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
        Return dTableChivatoHQ
    End Function


    Friend Function WebCeObtenerEstructuraConInfoCarpetaDe(ByVal iIdFiltroEstructura As Integer) As DataTable
        Dim dTableChivatoHQ As New DataTable
        Dim dcmcMD As IDbCommand
        Dim dsChivatoHQ As New DataSet

        Try
            ' Same as the method above, with the query that does not include the parent
            ' information.
            dcmcMD = ConsultasEstructuras.dbCmdSelectEstructuraDocumentalconInfoCarpeta(iIdFiltroEstructura)
            Database.Item("DBCentral").GetDataSetFromQuery(dcmcMD, dsChivatoHQ, "Estructura")
            dTableChivatoHQ = dsChivatoHQ.Tables("Estructura")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
        Return dTableChivatoHQ
    End Function

    ''' <summary>
    ''' For each file row, rewrites its stored path in the database inside dbTrans and, when
    ''' bCopiarArchivo is set, raises CopiarArchivo with the old and new paths.
    ''' </summary>
    Friend Sub WebCeActualizarRutaEstructurasArchivo(ByVal dbTrans As IDbTransaction, ByVal dTableArchivos As DataTable,
              ByVal sParteAReemplazar As String, ByVal sParteQueReemplaza As String, ByVal bCopiarArchivo As Boolean,
              ByVal oAuditValues() As Object)

        Dim dcmCmd As IDbCommand
        Dim sRuta As String
        Dim sRutaAReemplazar As String

        Dim iIdArchivo As Integer

        Dim drArchivo As DataRow

        Try
            For Each drArchivo In dTableArchivos.Rows
                iIdArchivo = drArchivo!id_archivo
                sRuta = drArchivo!ruta
                ' String.Replace changes every occurrence, not just a prefix: with "A\B" replaced
                ' by "A\C", "A\B\x.pdf" becomes "A\C\x.pdf", and a repeated segment would change
                ' each time it appears. An empty or Nothing sParteAReemplazar makes Replace throw,
                ' which ends as a LogSavedException.
                sRutaAReemplazar = sRuta.Replace(sParteAReemplazar, sParteQueReemplaza)
                dcmCmd = ConsultasEstructuras.dbCmdUpdateRutaArchivo(iIdArchivo, sRutaAReemplazar)
                dcmCmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dcmCmd)
                If bCopiarArchivo Then
                    ' The event is raised after the database update for that row, and its handlers
                    ' run before the next row is processed; an exception from a handler stops the
                    ' loop.
                    RaiseEvent CopiarArchivo(sRuta, sRutaAReemplazar)
                End If
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Devuelve el valor de una columna de la estructura documental
    ''' </summary>
    ''' <param name="dbtrans">Transacción con la que se quiere ejecutar la consulta</param>
    ''' <param name="iIdEstructura">Identificador de la estructura documental</param>
    ''' <param name="sCampo">Columna de la que se quiere obtener el valor</param>
    ''' <returns>Valor de la columna</returns>
    Public Function DameValorCampoEnEstructuraDocumental(dbtrans As IDbTransaction,
                                                      iIdEstructura As Integer,
                                                      sCampo As String) As Object

        Dim cmdConsulta As IDbCommand
        Dim ds As New DataSet
        Try
            ' The select returns the requested column of the structure with this id, run inside
            ' dbtrans, and the scalar is returned as Object without conversion.
            cmdConsulta = ConsultasEstructuras.dbCmdSelectCampoTablaEstructuraDocumental(iIdEstructura, sCampo)
            cmdConsulta.Transaction = dbtrans
            Return Database.Item("DBCentral").GetScalarFromQuery(cmdConsulta)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el valor de una columna de la estructura documental filtrada
    ''' </summary>
    ''' <param name="dbtrans">Transacción con la que se quiere ejecutar la consulta</param>
    ''' <param name="sFiltro">Fitro en formato SQL (seguido de WHERE) de las columnas a recuperar de la tabla de estructura</param>
    ''' <param name="sCampo">Columna de la que se quiere obtener el valor</param>
    ''' <returns>Valor de la columna</returns>
    Friend Function DameValorCampoEnEstructuraDocumental(dbtrans As IDbTransaction,
                                                      sFiltro As String,
                                                      sCampo As String) As Object

        Dim cmdConsulta As IDbCommand
        Dim ds As New DataSet
        Try
            ' Same lookup as the overload above, but the rows are chosen by the SQL filter text
            ' instead of by an id.
            cmdConsulta = ConsultasEstructuras.dbCmdSelectCampoTablaEstructuraDocumental(sFiltro, sCampo)
            cmdConsulta.Transaction = dbtrans
            Return Database.Item("DBCentral").GetScalarFromQuery(cmdConsulta)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "Funciones Privadas"


    ''' <summary>
    ''' Devuelve el valor del campo requisitos_firma_completos de los archivos y carpetas enviados si tienen hechas las firmas necesarias
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador de expediente</param>
    ''' <param name="iIdTrabajo">Identificador de trabajo</param>
    ''' <param name="dTableArchivos">Datatable con los archivos obtenidos</param>
    ''' <param name="dTableCertificadosArchivos">Datatable con los certificados de los archivos</param>
    ''' <param name="dTableCarpetas">Datatable con las carpetas obtenidas</param>
    Private Sub ComprobarFirmaRequeridaArchivosYCarpetas(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer,
                                                         ByRef dTableArchivos As DataTable,
                                                         ByVal dTableCertificadosArchivos As DataTable,
                                                         ByRef dTableCarpetas As DataTable)
        Dim Documento As New Documento
        Dim Tipos As New TablasTipos
        Dim dsTablasTemp As New DataSet
        Dim dtFuncionesRequeridas As DataTable
        Dim drArchivo As DataRow
        Dim tipo As ComponentesDeServidor.Constantes.tiposTramite
        Dim dsAgentes As New DataSet
        Dim bEsModificado As Boolean
        Dim iRequisitosCompletos As Boolean
        Dim sFechaVisado As String
        Try

            ' The column is added only when missing, because WebCeGetArchivosDeEstructuras may
            ' pass a table that already has it.
            If dTableCarpetas IsNot Nothing AndAlso Not dTableCarpetas.Columns.Contains("Requisitos_Firma_Completos") Then
                dTableCarpetas.Columns.Add("Requisitos_Firma_Completos", Type.GetType("System.Byte"))
            End If

            ' With no file rows nothing is loaded and the new column stays empty.
            If dTableArchivos.Rows.Count > 0 Then
                ' The document's agents and both type tables are loaded once per call and shared
                ' by every file in the loop.
                Documento.DameAgentesDocumento(Nothing, dsAgentes, iIdExpediente, iIdTrabajo)
                Tipos.DameTabla(dsTablasTemp, "TIPOS_Grupos_documentales_documentacion_funciones")
                ' The functions table is loaded in language 2. The lookup below spells its name
                ' with different casing, which DataTableCollection resolves without regard to case
                ' when only one table matches.
                Tipos.DameTablaEnIdioma(dsTablasTemp, "TIPOS_Documentos_Funciones_Colegiados", "id_funcion", 2, "")

                'GIE-1788 Obtenemos el tipo de trámite, si el documento es modificado y la fecha de visado
                tipo = CInt(Documento.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "id_visado_tramite"))
                bEsModificado = Documento.bEsDocumentoModificado(Nothing, iIdExpediente, iIdTrabajo)
                ' A non-empty fecha_visado makes every file count as complete, whatever its
                ' certificates.
                sFechaVisado = CStr(Documento.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "fecha_visado"))

                For Each drArchivo In dTableArchivos.Rows
                    If drArchivo("id_grupo_documental") IsNot DBNull.Value Then
                        'obtenemos el datatable que contiene todas las funciones y los colegiados que tienen que firmar
                        dtFuncionesRequeridas = GetFuncionesCarpeta(dsTablasTemp.Tables("TIPOS_Grupos_documentales_documentacion_funciones"),
                                                        dsTablasTemp.Tables("Tipos_Documentos_Funciones_Colegiados"),
                                                        CInt(drArchivo("id_grupo_documental")),
                                                        CInt(drArchivo("id_documentacion")),
                                                        bEsModificado)

                        ' When TORNERA is on, the required functions are adjusted with
                        ' the document's colegiados and the procedure type before the check runs.
                        If Constantes.TORNERA Then GetFuncionesCarpetaExcepciones(dtFuncionesRequeridas, dsAgentes.Tables("colegiados"), tipo)

                        ' The full check runs only while fecha_visado is empty. For example, a
                        ' file with a grupo, an empty fecha_visado and a True result from the
                        ' check gets 1 in its own row and in its folder row.
                        If sFechaVisado = "" Then
                            ' Only this file's certificates are passed, selected by id_archivo and
                            ' copied into a separate table. A DBNull requiere_firma_tortafen is
                            ' passed as False.
                            iRequisitosCompletos = ComprobarFirmaRequeridaCompletaArchivo(dtFuncionesRequeridas, dsAgentes, _
                                                                                          New DataView(dTableCertificadosArchivos, _
                                                                                                       "id_archivo=" & drArchivo("id_archivo"), _
                                                                                                       "", DataViewRowState.CurrentRows).ToTable, _
                                                                                          CInt(drArchivo("id_documentacion")), _
                                                                                          CInt(drArchivo("id_grupo_documental")), _
                                                                                          tipo, _
                                                                                          bEsModificado, _
                                                                                          drArchivo("permitir_archivos_no_firmados"), _
                                                                                          IIf(drArchivo("requiere_firma_tortafen") Is DBNull.Value, False, drArchivo("requiere_firma_tortafen")))
                        Else
                            iRequisitosCompletos = True
                        End If
                        ' The Boolean result is stored as 1 or 0 because the column is of type
                        ' Byte.
                        drArchivo("Requisitos_Firma_Completos") = IIf(iRequisitosCompletos, 1, 0)
                        If dTableArchivos.Columns.Contains("Requisitos_Firma_Completos") Then
                            drArchivo("Requisitos_Firma_Completos") = IIf(iRequisitosCompletos, 1, 0)
                        End If

                        ' The folder row is found by the file's id_estructura. When several files
                        ' share a structure, the last file processed decides its value, and a file
                        ' without a matching structure row raises an exception that ends as a
                        ' LogSavedException.
                        If dTableCarpetas IsNot Nothing AndAlso dTableCarpetas.Columns.Contains("Requisitos_Firma_Completos") Then
                            'como es un archivo, tendremos una sola carpeta
                            dTableCarpetas.Select("id_estructura=" & drArchivo("id_estructura").ToString)(0).Item("Requisitos_Firma_Completos") = IIf(iRequisitosCompletos, 1, 0)
                        End If
                    Else
                        ' Files without a documentary group are complete only when fecha_visado is
                        ' set, and in this branch their folder row is left unchanged.
                        iRequisitosCompletos = False
                        If sFechaVisado <> "" Then
                            iRequisitosCompletos = True
                        End If
                        drArchivo("Requisitos_Firma_Completos") = IIf(iRequisitosCompletos, 1, 0)
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class

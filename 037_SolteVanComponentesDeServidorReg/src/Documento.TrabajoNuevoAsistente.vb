' Server-side document routines for an expediente: listing the work types offered to a wizard,
' updating a document's typology fields, deleting the documents created from an encomenda, and
' creating a new work document with its folder, delivery, phases, professionals and commissioning
' parties. Each routine uses the same error pattern: a LogSavedException is rethrown as is, and
' any other exception is written to the server log and replaced by a new LogSavedException, so
' callers only ever receive that one type. Routines that take an IDbTransaction either join the
' caller's transaction or, when given Nothing, open, commit and close their own on the DBCentral
' database. GuardarDocumentoTrabajoNuevo runs all its inserts in one transaction and commits it.
' Only after that commit does it register the workflow process and the counters.
Imports System.Data.OleDb
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports System.Web
Imports Generic.Resources


Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "RegistroDocumental.Documento"

#Region "Miembros de RegistroDocumental.Documento"

    ''' <summary>
    ''' Builds the query from group, municipal authorization and language, and fills a new DataSet
    ''' under the table name "Trabajos". That table is returned, and it has zero rows when nothing
    ''' matches.
    ''' </summary>
    Public Function GetTrabajosParaAsistente(ByVal iIdGrupoTematico As Integer, _
                                 ByVal iIdAutorizacionMunicipal As Integer, _
                                 ByVal iIdioma As Integer) As DataTable

        Dim ds As DataSet
        Dim dbCmd As IDbCommand
        ds = New DataSet


        Try

            dbCmd = Consultas.sQueryTiposAutorizacionMunicipalGruposTematicosDocumentos(iIdGrupoTematico, iIdAutorizacionMunicipal, iIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Trabajos")

            Return ds.Tables("Trabajos")

        Catch exl As LogSavedException
            ' The exception is rethrown unchanged because it has already been logged; wrapping it
            ' here would log it a second time.
            Throw exl
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Passes Nothing as the transaction, so the transactional overload opens, commits and closes
    ''' its own transaction for this call.
    ''' </summary>
    Public Sub ActualizarTipologiaEncargo(ByVal iIdExpediente As Integer, _
                                          ByVal iIdDocumento As Integer, _
                                          ByVal iIdGrupoTematico As Integer, _
                                          ByVal iIdAutorizacionMunicipal As Integer, _
                                          ByVal iIdtipofase As Integer, _
                                          ByVal sUsuario As String)

       
        Try
            ActualizarTipologiaEncargo(Nothing, iIdExpediente, iIdDocumento, iIdGrupoTematico, iIdAutorizacionMunicipal, iIdtipofase, sUsuario)
            
        Catch exl As LogSavedException
            Throw exl
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    Public Sub ActualizarTipologiaEncargo(ByVal dbtransGlobal As IDbTransaction, _
                                          ByVal iIdExpediente As Integer, _
                                          ByVal iIdDocumento As Integer, _
                                          ByVal iIdGrupoTematico As Integer, _
                                          ByVal iIdAutorizacionMunicipal As Integer, _
                                          ByVal iIdtipofase As Integer, _
                                          ByVal sUsuario As String)

        Dim dbTrans As IDbTransaction
        Dim dbCon As IDbConnection

        Try

            ' This method owns the transaction only when dbtransGlobal is Nothing. Commit,
            ' rollback and close are all guarded by that same test, so a caller's transaction
            ' stays open for the caller to finish.
            If dbtransGlobal Is Nothing Then

                dbTrans = Database.Item("DBCentral").OpenTransaction()
                dbCon = dbTrans.Connection

            Else

                dbTrans = dbtransGlobal
                dbCon = dbtransGlobal.Connection

            End If
            ' The phase passed in is overwritten for groups 1 to 6: group 3 gives phase 1, group 5
            ' gives 6 and group 6 gives 7. For a group above 6, for example 7, the caller's
            ' iIdtipofase is kept.
            If iIdGrupoTematico < 5 Then iIdtipofase = 1 'Proyectos y Direcciones
            If iIdGrupoTematico = 5 Then iIdtipofase = 6 'Estudios y Estudios Basicos
            If iIdGrupoTematico = 6 Then iIdtipofase = 7 'Seguridad y Salud 

            ' All three field updates share dbTrans, so they are committed or rolled back
            ' together. The values are converted to text because UpdateValorCampoEnDocumento takes
            ' the new value as a String.
            UpdateValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumento, "Id_tipo_grupo_obra", CStr(iIdGrupoTematico), sUsuario)
            UpdateValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumento, "Id_tipo_autorizacion_municipal", CStr(iIdAutorizacionMunicipal), sUsuario)
            UpdateValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumento, "Id_tipo_fase", CStr(iIdtipofase), sUsuario)

            If dbtransGlobal Is Nothing Then dbTrans.Commit()
        Catch exl As LogSavedException
            ' Rolls back only a transaction this method opened, and only if that transaction still
            ' has a connection.
            If dbtransGlobal Is Nothing Then If Not dbTrans Is Nothing Then If Not dbTrans.Connection Is Nothing Then dbTrans.Rollback()
            Throw exl
        Catch ex As Exception
            If dbtransGlobal Is Nothing Then If Not dbTrans Is Nothing Then If Not dbTrans.Connection Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs after either commit or rollback and releases only the transaction and
            ' connection that this method opened.
            If dbtransGlobal Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbCon)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns 1 once every document derived from the encomenda has been deleted. It returns -1 as
    ''' soon as one deletion reports a failure code, and documents deleted before that point are not
    ''' restored by this method.
    ''' </summary>
    Public Function BorrarDocumentosDeEncomenda(ByVal iIdExpediente As Integer, ByVal iIdDocEncomenda As Integer, ByVal sExpediente As String) As Integer
        Dim nResultado As Integer
        Try

            Dim dsDdocumentosAsociadosDoc As DataSet
            dsDdocumentosAsociadosDoc = DameDocumentosCreadosAPartirEncomenda(Nothing, iIdExpediente, iIdDocEncomenda)

            For Each Fila As DataRow In dsDdocumentosAsociadosDoc.Tables("ExpedienteDocumentos").Rows

                ' The encomenda document itself is skipped, so only the documents created from it
                ' are removed.
                If Fila("ID_DOCUMENTO") <> iIdDocEncomenda Then

                    Dim dsRutasFicherosFisicos As DataSet
                    dsRutasFicherosFisicos = New DataSet()
                    ' The file paths are read before BorrarDocumento runs, so they are captured
                    ' while the document record still exists.
                    dsRutasFicherosFisicos = ObtenerRutasFicherosFisicos(iIdExpediente, 1, CInt(Fila("id_documento")))
                    nResultado = BorrarDocumento(iIdExpediente, CInt(Fila("id_Documento")), False)

                    ' Any result other than -1, -2, -3, -4, -6 or -9 counts as success. For
                    ' example, 0 or -5 goes on to remove the physical files.
                    If Not nResultado = -1 And Not nResultado = -2 And Not nResultado = -3 And _
                    Not nResultado = -4 And Not nResultado = -6 And Not nResultado = -9 Then

                        Try
                            ' Errors while deleting files are ignored, so a file problem neither
                            ' changes the result nor stops the loop.
                            BorrarDocumentosYCarpetasFisicos(dsRutasFicherosFisicos, sExpediente, 1, CInt(Fila("id_Documento")), False)
                        Catch ex As Exception

                        End Try

                    Else
                        ' Every listed failure code is reduced to -1, and the remaining rows are
                        ' not processed.
                        nResultado = -1
                        Return nResultado
                    End If

                End If

            Next

            Return 1

        Catch exl As LogSavedException
            Throw exl
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Returns the new document id. The id is computed before the transaction opens. The document
    ''' row, folder, attributes, delivery, phases and professionals are then inserted under one
    ''' transaction.
    ''' </summary>
    Private Function GuardarDocumentoTrabajoNuevo(ByVal iIdExpediente As Integer, _
                                               ByVal iIdTipoDocumentoTitulo As Integer, _
                                               ByVal dtTiposModificaciones As DataTable, _
                                               ByVal iIdTipoObra As Integer, _
                                               ByVal iIdTipotramitacionMunicipal As Integer, _
                                               ByVal iTipoFase As Integer, _
                                               ByVal iIdTipoTramite As Integer, _
                                               ByVal iEnvioAdministracion As Byte, _
                                               ByVal iIdioma As Integer, _
                                               ByVal bClonarColegiadosEncargantes As Boolean, _
                                               ByVal dtColegiados As DataTable, _
                                               ByVal oAuditValues As Object()) _
                                                  As Integer
        Dim iBloqueInsertarDocumento As Integer
        Dim iIdDocumento, iIdCarpeta, iIdDocumentoProcesoWF As Integer
        Dim dbInsCmd As IDbCommand
        Dim dbTrans As IDbTransaction
        Dim dbCon As IDbConnection
        Dim iIdEntregaDoc As Integer

        Try

            Dim sCodExpediente As String
            Dim iDelegacion As Integer
            Dim iIdTrabajosPorPedirBorrador As Integer

            ' When TORNERA is False, the delegation comes from the first two characters of the
            ' expediente code, which therefore must be at least two characters long. When it is
            ' True, the delegation is fixed at 9 and iIdTrabajosPorPedirBorrador starts at 2.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                sCodExpediente = sCodigoArchivoExpedienteFromIdExpediente(iIdExpediente)
                iDelegacion = CInt(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectCodigoDelegacion(sCodExpediente.Substring(0, 2))))
                iIdTrabajosPorPedirBorrador = 1
            Else
                iDelegacion = 9
                iIdTrabajosPorPedirBorrador = 2
            End If

            Dim iIdTipoTramiteOriginal As Integer = iIdTipoTramite

            Dim iIdDelegacionEco As Integer = DameDelegacionEconomicaDeDocumento(iIdExpediente, iDelegacion)

            ' A single timestamp feeds both the folder name and the entry date, so the two always
            ' match.
            Dim dtFechaEntrada As DateTime = Now

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                iIdDocumento = GetIdDocumentoNuevo(iIdExpediente, iIdTipoDocumentoTitulo, iDelegacion)
            Else
                iIdDocumento = GetIdDocumentoNuevo(iIdExpediente, iIdTipoDocumentoTitulo, iDelegacion)
                ' In TORNERA mode with a positive expediente, the locally computed id is sent to a
                ' remote service, and the sequence it returns becomes the document id. A reply of
                ' "0" aborts the call. The transaction has not been opened yet, so there is
                ' nothing to roll back.
                If iIdExpediente > 0 Then
                    Dim MejoraServicio As New MejoraServicioWebTortafenRF.MejoraServicioWebTortafen
                    Dim sSecuenciaObtenida As String = MejoraServicio.Ejecutar(GetType(Documento).Name, "GetNextSecuenciaDocumentoEnExpediente", -1, -1, New Object() {iIdExpediente.ToString(), iIdDocumento.ToString()})
                    If sSecuenciaObtenida = "0" Then Throw New Exception("Numero de trabajo incorrecto. Contacte con el Colegio")
                    iIdDocumento = CInt(sSecuenciaObtenida)
                End If
            End If

            ' Every database write from here until Commit is enlisted in this transaction.
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbCon = dbTrans.Connection

            ' Two sequence values are drawn. The first identifies the block later passed to
            ' InsertObjectInitialProcess, and the second is stored with the document insert.
            iBloqueInsertarDocumento = Database.Item("DBCentral").Sequences.GetNextSequence(15)

            Dim dsBloqueTiposDocumentos As DataSet
            Dim dbBloqueTiposDocumentos As IDbCommand
            iIdDocumentoProcesoWF = Database.Item("DBCentral").Sequences.GetNextSequence(25)
            dsBloqueTiposDocumentos = New DataSet
            dbBloqueTiposDocumentos = Consultas.dbCmdSelectTipoDocumentosTitulos(iIdTipoDocumentoTitulo)

            Database.Item("DBCentral").GetDataSetFromQuery(dbBloqueTiposDocumentos, _
                                                             dsBloqueTiposDocumentos, _
                                                             "Tipo_Documento")

            Dim bTramitacionExclusivamenteFisica As Boolean
            ' A missing row, or a flag that cannot be converted, is treated as False so that
            ' document creation continues.
            Try
                bTramitacionExclusivamenteFisica = CInt(dsBloqueTiposDocumentos.Tables("Tipo_Documento").Rows(0)("Tramitacion_Exclusiva_Fisica")) = 1
            Catch ex As Exception
                bTramitacionExclusivamenteFisica = False
            End Try

            ' Documents flagged for exclusively physical processing are set to 1 outside esTorneRa
            ' mode, even when TORNERA had set 2.
            If bTramitacionExclusivamenteFisica And Not Utilidades.esTorneRa Then
                iIdTrabajosPorPedirBorrador = 1
            End If

            Dim sNombreCarpeta As String
            If sNombreCarpeta <> Nothing And sNombreCarpeta <> "" Then
                iIdCarpeta = InsertarCarpeta(dbTrans, iIdExpediente, sNombreCarpeta, oAuditValues)
            Else
                ' In TORNERA mode the folder is named "Provisional". Otherwise it is named
                ' "Entrega " followed by the entry date in dd/MM/yyyy form.
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    sNombreCarpeta = "Provisional"
                Else
                    sNombreCarpeta = "Entrega " + dtFechaEntrada.ToString("dd/MM/yyyy")
                End If

                iIdCarpeta = InsertarCarpeta(dbTrans, iIdExpediente, sNombreCarpeta, oAuditValues)
            End If


            Dim iMundetramite As Integer
            ' iMundetramite is 0 in esTorneRa mode or when the value is 2, and 1 in every other
            ' case.
            If Utilidades.esTorneRa Or iIdTrabajosPorPedirBorrador = 2 Then
                iMundetramite = 0
            Else
                iMundetramite = 1 ' soy mundetramite por defecto
            End If
            Dim sNombreDocumento As String
            sNombreDocumento = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectTiposDocumentosTitulosNombre(iIdTipoDocumentoTitulo, iIdioma))
            Dim sSinaturanomedre As String = " "
            Dim iIdentregaasoc As Integer = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectTiposDocumentosTitulosIdTrabajo(iIdTipoDocumentoTitulo))
            ' The entry date passes through its short date string before being converted back to
            ' Date, so only the day part is stored.
            dbInsCmd = Consultas.dbCmdInsertDocumento(iIdExpediente, _
                                                     iIdTipoDocumentoTitulo, _
                                                     sNombreDocumento, _
                                                     sSinaturanomedre, _
                                                     iIdTrabajosPorPedirBorrador, _
                                                     iIdentregaasoc, _
                                                     "", _
                                                     iBloqueInsertarDocumento, _
                                                     iIdDocumentoProcesoWF, _
                                                     iIdTipoTramiteOriginal, _
                                                     CType(dtFechaEntrada.ToShortDateString(), Date), _
                                                     iIdCarpeta, _
                                                     iMundetramite, _
                                                     iIdDocumento, iDelegacion, iIdDelegacionEco, iIdTipoObra, iIdTipotramitacionMunicipal, iTipoFase, oAuditValues)

            ' The command must be enlisted in dbTrans. Otherwise it would run outside the
            ' transaction and would not be undone on rollback.
            dbInsCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbInsCmd)


            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' The initial audit user is recorded from oAuditValues(0), and only when TORNERA
                ' is False.
                dbInsCmd = Consultas.dbCmdUpdateDocumentoAuditoriaUsuarioInicial(iIdExpediente, iIdDocumento, CStr(oAuditValues(0)), TiposAplicacionesOrigen.Tramitador, 0)
                dbInsCmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbInsCmd)
            End If

            InicializaAtributosDocumento(iIdExpediente, iIdDocumento, iIdTipoDocumentoTitulo, dbTrans, oAuditValues)

            ActualizarDocumentoTiposModificaciones(dbTrans, iIdExpediente, iIdDocumento, dtTiposModificaciones, oAuditValues)

            If Not Utilidades.esTorneRa Then 'Llamada PSS-487
                ' Documents with exclusively physical processing are marked as not downloadable
                ' (value 0).
                If bTramitacionExclusivamenteFisica Then

                    dbInsCmd = Consultas.dbCmdUpdateDocumentoDescargable(iIdExpediente, iIdDocumento, 0, oAuditValues)
                    dbInsCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbInsCmd)

                End If
            End If

            Dim oCrearEstructuraEntrega As SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental = New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            ' The delivery structure is created inside the same transaction, so a later failure
            ' also removes it.
            iIdEntregaDoc = oCrearEstructuraEntrega.CrearEntrega(dbTrans, iIdExpediente, iIdDocumento, oAuditValues)

            InsertarFasesSegunDocumentoTitulo(dbTrans, iIdExpediente, iIdDocumento, iIdTipoDocumentoTitulo, oAuditValues)
            'Proyectos sin tramitacion PSS-45
            'envío a administración
            If iIdTrabajosPorPedirBorrador = 2 Then
                'y el usuario tiene permisos en el expediente
                If iEnvioAdministracion = 1 Then
                    'y si es un documento que necesita convenio con Admon
                    If bCompruebaDocumentoConvenioAdministracion(iIdExpediente) Then
                        ' Sending to the administration requires all three nested conditions:
                        ' iIdTrabajosPorPedirBorrador is 2, iEnvioAdministracion is 1, and the
                        ' convenio check on the expediente passes.
                        ActualizarDocumentoEnvioAdministracion(dbTrans, iIdExpediente, iIdDocumento, iEnvioAdministracion, oAuditValues)
                    End If
                End If
            End If

            Dim iIdDocumentoConvenioEncomenda As Integer

            ' For title type 219 the new document is associated with itself as the encomenda
            ' convenio. For any other type the value stays 0.
            If iIdTipoDocumentoTitulo = 219 Then 'Nueva encomenda
                iIdDocumentoConvenioEncomenda = iIdDocumento
            End If

            AsociarEncomendaTrabajo(dbTrans, iIdExpediente, iIdDocumento, oAuditValues, iIdDocumentoConvenioEncomenda)

            If bClonarColegiadosEncargantes Then
                Dim oExpediente As Expediente = New Expediente
                Dim bComunicacionEncomendasActiva As Integer = 0
                ' For a new encomenda the communication check is skipped, so the flag passed to
                ' the cloning routines stays 0.
                If Not iIdTipoDocumentoTitulo = 219 Then 'Nueva encomenda
                    bComunicacionEncomendasActiva = oExpediente.ComprobarExisteComunicacionEncomenda(dbTrans, iIdExpediente)
                End If

                ClonarColegiados(dbTrans, iIdExpediente, iIdDocumento, iIdioma, oAuditValues, bComunicacionEncomendasActiva, TiposAplicacionesOrigen.Tramitador)
                If Not dtColegiados Is Nothing Then
                    For Each drColegiadosPedirDoc As DataRow In dtColegiados.Rows
                        ' A row whose id_tipo_colegiado is -1 is stored as a member of a society
                        ' and uses id_sociedad. Every other row is stored as an individual
                        ' professional.
                        If Not drColegiadosPedirDoc("id_tipo_colegiado") = -1 Then
                            ActualizarColegiadoDeDocumento(dbTrans, iIdExpediente, iIdDocumento, CInt(drColegiadosPedirDoc("id_colegiado_Actual")), CStr(drColegiadosPedirDoc("ids_funciones")), CType(drColegiadosPedirDoc("porcentaje"), Single), CInt(drColegiadosPedirDoc("firma")), CType(oAuditValues(0), String))
                        Else
                            ActualizarColegiadoSociedadDeDocumento(dbTrans, iIdExpediente, iIdDocumento, CInt(drColegiadosPedirDoc("id_sociedad")), CInt(drColegiadosPedirDoc("id_colegiado_Actual")), CStr(drColegiadosPedirDoc("ids_funciones")), CType(drColegiadosPedirDoc("porcentaje"), Single), CInt(drColegiadosPedirDoc("firma")), CType(oAuditValues(0), String))

                        End If
                    Next
                End If
                ClonarEncargantes(dbTrans, iIdExpediente, iIdDocumento, iIdioma, oAuditValues, bComunicacionEncomendasActiva)
            End If

            ' Commit comes before the workflow and counter steps, so those steps run outside the
            ' transaction. If the workflow call fails, the error is still reported even though the
            ' document rows are already committed.
            dbTrans.Commit()

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                Dim dbfWorkFlow As Generic.WorkFlow.WorkFlowEngine
                dbfWorkFlow = New Generic.WorkFlow.WorkFlowEngine
                dbfWorkFlow.InsertObjectInitialProcess(iBloqueInsertarDocumento, 3, 2)
            End If

            Try
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    ' The counter insert runs without a transaction, and any error from it is
                    ' ignored, so the new id is still returned.
                    Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdInsertDocumentoContadores(iIdExpediente, iIdDocumento, oAuditValues))
                End If
            Catch ex As Exception
            End Try

            Return iIdDocumento

        Catch exl As LogSavedException
            If Not dbTrans Is Nothing Then If Not dbTrans.Connection Is Nothing Then dbTrans.Rollback()
            Throw exl
        Catch ex As Exception
            If Not dbTrans Is Nothing Then If Not dbTrans.Connection Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on every path, after either commit or rollback, and releases the transaction
            ' and connection opened above.
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbCon)
        End Try

    End Function

    ''' <summary>
    ''' Copies the commissioning parties of an earlier document in the expediente onto iIdDocumento.
    ''' It uses the caller's transaction, so both the reads and the inserts see uncommitted rows
    ''' from that transaction.
    ''' </summary>
    Public Sub ClonarEncargantes(ByVal dbTrans As IDbTransaction, _
                                 ByVal iIdExpediente As Integer, _
                                 ByVal iIdDocumento As Integer, _
                                 ByVal iIdioma As Integer, _
                                 ByVal oAuditValues() As Object, Optional ByVal iIdDocumentoFuente As Integer = 0)

        Try

            Dim dsDatosDocBasicos As DataSet
            Dim dbDocAnteriores As IDbCommand
            Dim dsDocAnteriores As DataSet
            Dim iIdDocumentoAnterior As Integer

            dsDocAnteriores = New DataSet

            dbDocAnteriores = Consultas.dbCmdSelectDocumentosAnteriores(iIdExpediente, CStr(iIdDocumento))
            dbDocAnteriores.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbDocAnteriores, dsDocAnteriores, "Documentos_Anteriores")


            If Not dsDocAnteriores Is Nothing Then
                If dsDocAnteriores.Tables.Count > 0 Then
                    If dsDocAnteriores.Tables(0).Rows.Count > 0 Then
                        ' The last row returned for Documentos_Anteriores is taken as the source,
                        ' so the query's row order decides which document is copied.
                        iIdDocumentoAnterior = CInt(dsDocAnteriores.Tables(0).Rows(dsDocAnteriores.Tables(0).Rows.Count - 1)("Id_Documento"))

                        ' A positive iIdDocumentoFuente replaces that choice. The replacement only
                        ' applies when at least one earlier document exists, because the whole
                        ' block is skipped when no rows come back.
                        If iIdDocumentoFuente > 0 Then
                            iIdDocumentoAnterior = iIdDocumentoFuente
                        End If

                        dsDatosDocBasicos = DameDatosBasicosDocumentoParaClonado(dbTrans, iIdioma, iIdExpediente, iIdDocumentoAnterior)

                        If dsDatosDocBasicos.Tables("Encargantes").Rows.Count > 0 Then
                            Dim i As Integer
                            Dim iIdEncargante, iTipoRepresentante As Integer
                            Dim porcentaje As Single
                            For i = 0 To dsDatosDocBasicos.Tables("Encargantes").Rows.Count - 1
                                iIdEncargante = CInt(dsDatosDocBasicos.Tables("Encargantes").Rows(i)("Id_Encargante"))
                                porcentaje = CType(dsDatosDocBasicos.Tables("Encargantes").Rows(i)("porcentaje"), Single)
                                ' An Id_Representante of 0 means a plain commissioning party,
                                ' inserted with its percentage. Any other value is inserted as a
                                ' representative of that type, and the percentage is not used.
                                If dsDatosDocBasicos.Tables("Encargantes").Rows(i)("Id_Representante") = 0 Then
                                    InsertarEncarganteDeDocumento(dbTrans, iIdExpediente, iIdDocumento, iIdEncargante, porcentaje, oAuditValues)
                                Else
                                    iTipoRepresentante = CInt(dsDatosDocBasicos.Tables("Encargantes").Rows(i)("Id_Representante"))
                                    InsertarRepresentanteDeDocumento(dbTrans, iIdExpediente, iIdDocumento, iIdEncargante, iTipoRepresentante, oAuditValues)
                                End If

                            Next
                        End If

                    End If
                End If
            End If


        Catch exl As LogSavedException
            Throw exl
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

#End Region

End Class

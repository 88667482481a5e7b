Imports System.Drawing
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Web
Imports System.Security.Cryptography
Imports System.Web.HttpServerUtility
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports iTextSharp.text.xml
Imports Generic.Reports
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.Log.Server
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.XmlFiles
Imports SolteVan.ComponentesDeServidor.WorkFlow
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Data.OleDb
Imports ZipForge
Imports System.Data.OleDb.OleDbCommand
Imports System.Data.SqlClient.SqlConnection
Imports Generic.Querys
Imports Generic.ServiceComponents
Imports System.Configuration
Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Borrado del Documento"
    ''' <summary>
    ''' Función que borra un Documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente al que pertenece el Documento</param>
    ''' <param name="iIdDocumento">Identificador del Documento que se quiere borrar</param>
    ''' <returns>Devuelve distinto de cero si el borrado del Documento es correcto</returns>
    ''' <remarks></remarks>
    Public Function BorrarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, Optional ByVal bBorrarSinComprobar As Boolean = False) As Integer
        Dim dbTrans As IDbTransaction = Nothing
        Dim bTransConfirmada As Boolean = False
        Dim dbCnx As IDbConnection = Nothing
        Dim dbCmd As System.Data.IDbCommand
        Dim iDo As Integer
        Dim dsDocs As DataSet
        Dim shtTipoFormato As Constantes.TratamientoFormatoDocumento

        Try

            If bBorrarSinComprobar = False Then
                'Comprobamos si es posible borrar el Documento
                iDo = CompruebaSiPodemosBorrarDocumento(iIdExpediente, iIdDocumento)

            End If

            Dim bActivarTraza As Boolean
            Dim iIdDocTexto As Integer

            ' The trace checks run even when bBorrarSinComprobar is True, so they can still
            ' refuse a deletion that skipped CompruebaSiPodemosBorrarDocumento.
            bActivarTraza = (ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1)

            If bActivarTraza = True Then

                ' Only documents numbered at or below this one are checked for consolidated
                ' files or later documents in the branch; later documents pass without these
                ' checks.
                iIdDocTexto = DameUltimoDocumentoVisadoDeExpediente(iIdExpediente)

                'si el documento visu o desvisdo en la rama ppal o tiene alguno posterior a el rechazamos el borrado
                If iIdDocumento <= iIdDocTexto Then


                    'Comprobamos si hay documentos a partir de este que cuelguen de un documento consolidado. y tb hay que rechazarlo
                    If bComprobarHayArchivosConsolidadosEnDocumentosPosteriores(iIdExpediente, iIdDocumento) Then
                        'Hay documentos consolidados en docs posteriores, por lo tanto no se puede borrar el documento
                        iDo = -7
                    End If

                    ' This is assigned after the -7 check, so when both conditions hold the
                    ' caller gets -9.
                    If bComprobarHayDocumentosPosterioresEnRama(iIdExpediente, iIdDocumento) Then
                        iDo = -9
                    End If
                End If
            End If

            'Si es posible 
            If iDo = 0 Then

                'miramos si es un doc multiformato. esto solo si no esta activado el tortafen estudio
                If TORNERA = False Then
                    ' The format is read before the transaction opens because
                    ' BorrarDocumentoTablas removes the Documentos row, after which it could
                    ' no longer be looked up.
                    dsDocs = New DataSet
                    dbCmd = Consultas.dbCmdSelectDocumentos(iIdExpediente, iIdDocumento)
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocs, "Documento")

                    ' With no matching row, shtTipoFormato keeps its default of 0, so the
                    ' resynchronisation step below is skipped.
                    If dsDocs.Tables(0).Rows.Count > 0 Then
                        shtTipoFormato = CType(dsDocs.Tables(0).Rows(0).Item("id_tratamiento_Formato"), Constantes.TratamientoFormatoDocumento)

                    End If
                End If


                'Abrimos la Transacción
                dbTrans = Database.Item("DBCentral").OpenTransaction()
                ' The connection is kept so the Finally block can close it after the
                ' transaction ends.
                dbCnx = dbTrans.Connection



                iDo = Me.BorrarDocumentoTablas(iIdExpediente, iIdDocumento, dbTrans)

                'CAMBIOS EN SECUENCIA28 para resincronización de documentos con sinergia. en el caso de borrado fisico con oficina abierta
                If TORNERA = False And shtTipoFormato = Constantes.TratamientoFormatoDocumento.Digital Then
                    ' This works as an upsert. The update runs first, and the insert below
                    ' runs only when no resynchronisation row matched.
                    dbCmd = Consultas.dbCmdUpdateDocumentosResincronizar(iIdExpediente, iIdDocumento, iIdExpediente, iIdDocumento, 0, Now, Nothing, New Object() {"sa"})
                    dbCmd.Transaction = dbTrans

                    If Database.Item("DBCentral").ExecuteQuery(dbCmd) = 0 Then
                        'no existia el doc en la tabla. insertamos
                        dbCmd = Consultas.dbCmdInsertDocumentosResincronizar(iIdExpediente, iIdDocumento, 0, Now, Nothing, New Object() {"sa"})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    End If
                End If


                ' The commit is reached only if every step succeeded; otherwise the Catch
                ' blocks roll back.
                dbTrans.Commit()
                bTransConfirmada = True
            End If

            'version asincrona
            If TORNERA = False Then
                ' This runs after the commit and whether or not the deletion went ahead. Only
                ' documents numbered below 200 are traced.
                If iIdDocumento < 200 Then
                    'sobre las traza, lo hacemos en el documentos en expediente.
                    'esto es de seq21, vigente solo mientras se permita copiar/borrar casos al tiempo en ambas versiones
                    GetPreviousSequenceDocumentoEnExpediente(iIdExpediente, iIdDocumento, "Borrando " & iIdDocumento.ToString, "sa")
                End If
            End If

        Catch exLog As LogSavedException
            ' The rollback comes first so the connection is not left in an open transaction
            ' when Finally closes it.
            If Not dbTrans Is Nothing AndAlso Not bTransConfirmada Then
                dbTrans.Rollback()
            End If

            ' The exception has already been logged, so it is rethrown as is to avoid a second
            ' log entry.
            Throw exLog
        Catch ex As Exception

            If Not dbTrans Is Nothing AndAlso Not bTransConfirmada Then
                dbTrans.Rollback()
            End If

            LogServer.SaveErrorInLogFile(ex)
            ' The error is logged once here and then wrapped in LogSavedException, so handlers
            ' further up rethrow it without logging again.
            Throw New LogSavedException()

        Finally
            dsDocs = Nothing
            ' This runs after a commit, a rollback, or when no transaction was opened (dbTrans
            ' still Nothing after a refusal).
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbCnx)

        End Try

        ' Success returns 1, the value from BorrarDocumentoTablas. A refusal returns the
        ' nonzero code from the checks unchanged, with nothing deleted.
        Return iDo
    End Function

    ''' <summary>
    ''' This overload works inside the caller's transaction. It never commits, rolls back or
    ''' closes, so the caller owns all three. It also skips the trace checks.
    ''' </summary>
    Public Function BorrarDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef dbTrans As IDbTransaction, Optional ByVal bBorrarSinComprobar As Boolean = False) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Dim iDo As Integer
        Dim iRows As Integer
        Dim dsDocs As DataSet
        Dim shtTipoFormato As Integer

        Try

            If bBorrarSinComprobar = False Then
                'Comprobamos si es posible borrar el Documento
                iDo = Me.CompruebaSiPodemosBorrarDocumento(iIdExpediente, iIdDocumento)

            End If

            If iDo = 0 Then

                'miramos si es un doc multiformato. esto solo si no esta activado el tortafen estudio
                If TORNERA = False Then
                    dsDocs = New DataSet
                    dbCmd = Consultas.dbCmdSelectDocumentos(iIdExpediente, iIdDocumento)
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsDocs, "Documento")

                    If dsDocs.Tables(0).Rows.Count > 0 Then
                        ' The format is kept as a plain integer here, while the other overload
                        ' compares it against the Constantes enum.
                        shtTipoFormato = CType(dsDocs.Tables(0).Rows(0).Item("id_tratamiento_Formato"), Integer)

                    End If
                End If

                ' Unlike the overload above, a refusal from the checks stops everything,
                ' including the format lookup.
                iDo = BorrarDocumentoTablas(iIdExpediente, iIdDocumento, dbTrans)

                'CAMBIOS EN SECUENCIA28 para resincronización de documentos con sinergia. en el caso de borrado fisico con oficina abierta
                'si la secuencia 29 esta activa no tiene sentido este control de resincronizacion
                If TORNERA = False And shtTipoFormato = Constantes.TratamientoFormatoDocumento.Digital Then
                    ' This is the same update-then-insert resync as in the other overload,
                    ' with the row count kept in iRows.
                    dbCmd = Consultas.dbCmdUpdateDocumentosResincronizar(iIdExpediente, iIdDocumento, iIdExpediente, iIdDocumento, 0, Now, Nothing, New Object() {"sa"})
                    dbCmd.Transaction = dbTrans
                    iRows = Database.Item("DBCentral").ExecuteQuery(dbCmd)

                    If iRows = 0 Then
                        'no existia el doc en la tabla. insertamos
                        dbCmd = Consultas.dbCmdInsertDocumentosResincronizar(iIdExpediente, iIdDocumento, 0, Now, Nothing, New Object() {"sa"})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    End If
                End If


            End If



        Catch exLog As LogSavedException

            ' The exception was already logged, so it is rethrown unchanged.
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            ' Only the DataSet is released here. The transaction belongs to the caller.
            dsDocs = Nothing

        End Try

        Return iDo
    End Function

    ''' <summary>
    ''' Función que borra un Documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente al que pertenece el Documento</param>
    ''' <param name="iIdDocumento">Identificador del Documento que se va a borrar</param>
    ''' <returns>Devuelve uno si el borrado se realiza correctamente</returns>
    ''' <remarks></remarks>
    Public Function BorrarDocumentoTablas(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dbTrans As IDbTransaction) As Integer
        Dim dbCmd As IDbCommand
        Dim iDo As Integer
        Dim iIdCarpetaAEliminar As Integer
        Dim DsTemp As DataSet


        ' The folder lookup must run first, while the Documentos row still exists; after that
        ' row is gone the count in iDameIdCarpetaDocSiNoTieneMasDocs would not include this
        ' document. Related tables are cleared before Documentos itself.
        Try
            'Borra el documento de todas las tablas y los borra fisicamente de los directorios
            'Comprobamos si tiene que borrar la carpeta
            iIdCarpetaAEliminar = iDameIdCarpetaDocSiNoTieneMasDocs(iIdExpediente, iIdDocumento, dbTrans)
            'Borramos incidencias
            EjecutaDelete(iIdExpediente, iIdDocumento, "Incidencias_Documentos", dbTrans)
            'Borramos la tabla Honorarios_Edificacion
            EjecutaDelete(iIdExpediente, iIdDocumento, "Honorarios_Edificacion", dbTrans)
            'Borramos la tabla Honorarios_OtrosTrabajos
            EjecutaDelete(iIdExpediente, iIdDocumento, "Honorarios_OtrosTrabajos", dbTrans)
            'Borramos la tabla Documentos_Fases_Edificacion
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Fases_Edificacion", dbTrans)
            'Borramos la tabla Honorarios
            EjecutaDelete(iIdExpediente, iIdDocumento, "Honorarios", dbTrans)
            'Borramos la tabla Documentos_Atributos
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Atributos", dbTrans)
            'Borramos la tabla Documentos_Relacionados
            dbCmd = Consultas.dbCmdDeleteDocumentosRelacionados(iIdExpediente, iIdDocumento)
            ' The related-documents delete uses its own query builder, so it must be tied to
            ' the transaction explicitly, as EjecutaDelete does.
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
            'Borramos la tabla Baremacion
            EjecutaDelete(iIdExpediente, iIdDocumento, "Baremacion", dbTrans)
            'Borramos las observaciones y motivos de observación
            EjecutaDelete(iIdExpediente, iIdDocumento, "Estructura_Documental_Observaciones_Motivos", dbTrans)
            ' The observations are deleted after their motives, following the same order as
            ' the rest of the method: related tables first, Documentos last.
            EjecutaDelete(iIdExpediente, iIdDocumento, "Estructura_Documental_Observaciones", dbTrans)
            'Borramos la tabla Estructura_Documental
            BorrarEstructuraDocumental(iIdExpediente, iIdDocumento, dbTrans)
            'Borramos la tabla Documentos_Superficies_Baremar
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Superficies_Baremar", dbTrans)
            'Borramos la tabla Histo_Encargantes_Expediente
            EjecutaDelete(iIdExpediente, iIdDocumento, "Histo_Encargantes_Expediente", dbTrans)
            'Borramos la tabla Histo_Colegiados_Expediente
            EjecutaDelete(iIdExpediente, iIdDocumento, "Histo_Colegiados_Expediente", dbTrans)
            'Borramos la tabla Conceptos_Economicos_Visado
            EjecutaDelete(iIdExpediente, iIdDocumento, "Conceptos_Economicos_Visado", dbTrans)
            'Borramos la tabla Baremacion_Parametros

            EjecutaDelete(iIdExpediente, iIdDocumento, "Baremacion_Parametros", dbTrans)
            'Borramos la tabla Baremacion_OtrosTrabajos
            EjecutaDelete(iIdExpediente, iIdDocumento, "Baremacion_OtrosTrabajos", dbTrans)


            'Borrar Encargante
            EjecutaDelete(iIdExpediente, iIdDocumento, "Encargantes_Representantes", dbTrans)
            ' Obtener Ids de Encargante
            DsTemp = DameIdsEncargantesABorrar(iIdExpediente, iIdDocumento)

            'Borrar Encargante
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Encargantes", dbTrans)

            'NO Borrar Contacto
            Try
                ' Any exception in this block is swallowed. A failure stops the rest of the
                ' block, including the Documentos_Profesionales deletes, but the deletion
                ' carries on.
                If TORNERA = False Then

                    ' Failures on the CFO_Archivos tables are ignored on their own, so the
                    ' category and order-book deletes still run.
                    Try
                        'borramos archivos historicos
                        EjecutaDelete(iIdExpediente, iIdDocumento, "CFO_Archivos_Historico", dbTrans)
                        'borramos archivos
                        EjecutaDelete(iIdExpediente, iIdDocumento, "CFO_Archivos", dbTrans)
                    Catch ex As Exception

                    End Try

                    'borramos archivos de categorias historicos
                    EjecutaDelete(iIdExpediente, iIdDocumento, "Archivos_Categorias_Historico", dbTrans)
                    'borramos archivos de categorias
                    EjecutaDelete(iIdExpediente, iIdDocumento, "Archivos_Categorias", dbTrans)

                    'Borramos la tabla libro de ordenes
                    EjecutaDelete(iIdExpediente, iIdDocumento, "Libro_Ordenes", dbTrans)

                    ''Borramos la tabla Documento de diligencias Historicas
                    EjecutaDelete(iIdExpediente, iIdDocumento, "CFO_Diligencias_Historico", dbTrans)

                    ''Borramos la tabla Documento de diligencias
                    EjecutaDelete(iIdExpediente, iIdDocumento, "CFO_Diligencias", dbTrans)


                    'Borramos la tabla Tramite
                    EjecutaDelete(iIdExpediente, iIdDocumento, "CFO_Tramite", dbTrans)

                    'Borramos la tabla Documentos_Colegiados_Renuncias_Funciones
                    EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Colegiados_Renuncias_Funciones", dbTrans)


                    'Borramos la tabla Autorizaciones de servicios colegiales
                    EjecutaDelete(iIdExpediente, iIdDocumento, "SEI_Autorizaciones", dbTrans)
                End If

                'Borramos la tabla Documentos_Profesionales_Funciones
                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Profesionales_Funciones", dbTrans)
                'Borramos la tabla Documentos_Profesionales
                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Profesionales", dbTrans)
            Catch ex As Exception

            End Try

            'Borramos la tabla Documentos_Colegiados_Funciones
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Colegiados_Funciones", dbTrans)
            'Borramos la tabla Documentos_Colegiados_Sociedades_funciones
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Colegiados_Sociedades_funciones", dbTrans)
            'Borramos la tabla Documentos_Colegiados_Sociedades
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Colegiados_Sociedades", dbTrans)
            'Borramos los colegiados que identifican al documento
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Colegiados", dbTrans)
            'Borramos los estudios de seguridad y salud y sus anejos
            ' These two tables have no Id_Documento: their rows are matched to this document's
            ' studies, so they must be deleted before Estudios_Seguridad_Salud below.
            EjecutaDeleteAnejoEstudioSeguridadSalud(iIdExpediente, iIdDocumento, "Estudios_Seguridad_Salud_Autores", dbTrans)
            EjecutaDeleteAnejoEstudioSeguridadSalud(iIdExpediente, iIdDocumento, "Estudios_Seguridad_Salud_Colegiados", dbTrans)
            EjecutaDelete(iIdExpediente, iIdDocumento, "Estudios_Seguridad_Salud", dbTrans)
            'Varios tipos de modificaciones de documentos. Tabla
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Tipos_Modificaciones", dbTrans)
            'Borramos la tabla Documentos_Tipo_Obra
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Tipo_Obra", dbTrans)

            'Borramos la tabla Documentos_Elementos_Singulares
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Elementos_Singulares", dbTrans)
            'Borramos la tabla Documentos_Documentacion_Parcial_Visada
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Documentacion_Parcial_Visada", dbTrans)
            'Borramos la tabla Documentos_Reformas_Parciales_Instalaciones
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Reformas_Parciales_Instalaciones", dbTrans)
            'Borramos la tabla Documentos_Reformas_Parciales
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Reformas_Parciales", dbTrans)

            'Borramos la tabla Documentos_Superficies_Supervision_Tecnica
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Superficies_Supervision_Tecnica", dbTrans)
            'Borramos la tabla Trabajos_Superficies_Supervision_Tecnica
            EjecutaDelete(iIdExpediente, iIdDocumento, "Trabajos_Superficies_Supervision_Tecnica", dbTrans)

            If TORNERA = False Then
                Try
                    'Borramos la tabla Documentos_Observaciones_estudio
                    EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Observaciones_estudio", dbTrans)
                Catch ex As Exception

                End Try

            End If

            ' This uses the same ActivarTraza setting as BorrarDocumento, so branch rows are
            ' removed only when tracing is on.
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                'borramos tp_rama_documentos
                EjecutaDelete(iIdExpediente, iIdDocumento, "Tp_Ramas_Documentos", dbTrans)

            End If

            'borramos datos del peso
            If TORNERA = False Then
                Try
                    EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_PESO", dbTrans)
                Catch exlog As Exception

                End Try

            End If

            'Borramos los datos tecnicos del documento
            Try
                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_DatosTecnicos", dbTrans)
            Catch exlog As Exception

            End Try

            'BORRAMOS LOS ESTADOS Y EL WORKFLOW, NORMAL EN BORRADOS DE OFICINA
            Try
                ' States and workflow share one swallowing Try. If the state delete fails, the
                ' workflow delete is skipped as well.
                BorrarEstadosDocumento(iIdExpediente, iIdDocumento, dbTrans)
                If TORNERA = False Then
                    BorrarWorkFlowProcesos(iIdExpediente, iIdDocumento, dbTrans)
                End If
            Catch exlog As Exception
            End Try

            ' This is outside any swallowing Try, so a failure here aborts the whole deletion
            ' and the caller rolls back.
            If TORNERA = False Then
                'Borramos avisos pendientes
                DeleteDocumentoAvisosPendientes(iIdExpediente, iIdDocumento, dbTrans)
            End If

            'Esta tabla va ligada con el Id del Documento por eso no nos la cepillamos
            'Borramos los datos tecnicos del documento de obra oficial
            If TORNERA = False Then
                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_DatosTecnicos_ObraOficial", dbTrans)
            End If

            'Borramos la tabla Actualizaciones_Documentos con los datos del documento
            If TORNERA = True Then
                ' Actualizaciones_Documentos is cleared only in TORNERA mode, unlike
                ' the tables deleted in the opposite case.
                EjecutaDelete(iIdExpediente, iIdDocumento, "Actualizaciones_Documentos", dbTrans)
            End If
            'Borramos la tabla Libro_Ordenes
            If TORNERA = False Then
                ' This runs outside the swallowing Try above, so an error on Libro_Ordenes
                ' here is not ignored.
                EjecutaDelete(iIdExpediente, iIdDocumento, "Libro_Ordenes", dbTrans)
            End If

            'borramos la tabla libro de incidencias 'esto solo para proyectos digitales
            If TORNERA = False Then
                EjecutaDelete(iIdExpediente, iIdDocumento, "Libro_incidencias", dbTrans)
            End If


            'Borramos la tabla documento
            EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos", dbTrans)

            'Borramos los archivos
            'Comprobamos si tiene que borrar la carpeta
            Try
                ' iIdCarpetaAEliminar is 0 when the folder still holds other documents. Errors
                ' while removing the folder are ignored.
                BorrarCarpeta(iIdExpediente, iIdCarpetaAEliminar, dbTrans)
            Catch exLog As Exception

            End Try

            ' DsTemp was filled before Documentos_Encargantes was cleared; once those link
            ' rows are gone the ids could not be found.
            If TORNERA = False Then
                'Borrar Encargante
                Me.BorrarEncargantes(DsTemp, dbTrans)
            End If

            'Borrado de contadores
            Try
                If TORNERA = True Then

                    ' Counters are removed only in TORNERA mode, and errors are
                    ' ignored.
                    dbCmd = Consultas.dbCmdDeleteDocumentoContadores(iIdExpediente, iIdDocumento)
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If

            Catch ex As Exception

            End Try



            ' 1 is set only when every non-swallowed step succeeded. Any other failure throws,
            ' so callers never get 0 back from here.
            iDo = 1

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

        Return iDo
    End Function


    ''' <summary>
    ''' borrado Oficial
    ''' en este procedimiento tomamos el borrado oficial.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BorrarDocumentoDeWorkflow(ByVal iidexpediente As Integer, ByVal iiddocumento As Integer, ByVal oAuditValues() As Object)

        Dim dbtrans As IDbTransaction = Nothing
        Dim dbCnx As IDbConnection = Nothing
        Dim dbCmd As System.Data.IDbCommand
        Dim saudittext As String = ""

        Try

            ' Without audit columns, saudittext stays empty and the update sets no audit
            ' values.
            If Audit.IsAuditColumnsPresent() Then
                saudittext = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            ''Abrimos la Transacción
            dbtrans = Database.Item("DBCentral").OpenTransaction()
            dbCnx = dbtrans.Connection

            'borramos workflow
            If TORNERA = False Then
                ' The workflow is removed in the same transaction as the two updates below, so
                ' either all three apply or none does.
                BorrarWorkFlowProcesos(iidexpediente, iiddocumento, dbtrans)
            End If

            'poner a nulo el titulo complementario y el id modelo y el id titulo

            dbCmd = Consultas.dbCmdUpdateDocumentoAnuladoTituloComplementario(iidexpediente, iiddocumento, "[Anulado]", saudittext)
            dbCmd.Transaction = dbtrans

            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '' borrar de libro de ordenes poniendolo en estado 1: Traballo anulado
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            dbCmd = Consultas.dbCmdUpdateEstadolibroOrdenes(iidexpediente, iiddocumento, SolteVan.ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Trabajo_Anulado, "Traballo anulado", oAuditValues)
            dbCmd.Transaction = dbtrans

            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            ' The document row and the order-book entry become cancelled together, or neither
            ' does.
            dbtrans.Commit()

        Catch ex As Exception


            If Not dbtrans Is Nothing Then
                dbtrans.Rollback()
            End If


            LogServer.SaveErrorInLogFile(ex)
            ' The exception is logged here and wrapped, so callers do not log it again.
            Throw New LogSavedException
        Finally
            Database.Item("DBCentral").CloseTransaction(dbtrans)
            Database.Item("DBCentral").CloseConnection(dbCnx)

        End Try
    End Sub

    ''' <summary>
    ''' Comprueba si un documento es padre de algún documento relacionado
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente al que pertenece el Documento</param>
    ''' <param name="iIdDocumento">Identificador del Documento que se quiere comprobar</param>
    ''' <returns>Devuelve cierto si el Documento es padre de algún documento relacionado</returns>
    ''' <remarks></remarks>
    Private Function bEsPadreDeAlgunDocumentoRelacionado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        '
        ' Date a veces es posible borrar un documento aunque tenga documentos 
        ' relacionados hijo, mientras sea posible borrar el relacionado hijo.
        '

        Dim cmd As System.Data.IDbCommand
        Dim iRecords As Integer = 0

        Try
            'Buscamos si este documento es padre de algún DR
            cmd = Consultas.dbCmdSelectCountDocumentosRelacionados(iIdExpediente, iIdDocumento)
            ' This counts the related documents that have this document as parent; any count
            ' above zero means True.
            iRecords = Database.Item("DBCentral").GetScalarFromQuery(cmd)

            Return (iRecords > 0)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' cmd stays Nothing if the query builder threw, so the check avoids disposing a
            ' missing command.
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try

    End Function
#End Region

#Region "Otras funciones"

    Private Function bComprobarHayDocumentosCreadosAPartirEncomenda(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        'en el caso de que el documento sea una encomenda. comprobamos si hay documentos que hayan sido creado a partir de ella
        Dim ds As DataSet
        Dim iTituloDoc As Integer


        Try
            ' False is the result for every title except 219, and for a 219 document with
            ' nothing created from it.
            bComprobarHayDocumentosCreadosAPartirEncomenda = False

            iTituloDoc = iDameIdTituloDocumento(iIdExpediente, iIdDocumento)
            If iTituloDoc = 219 Then

                ' The lookup runs with no transaction.
                ds = DameDocumentosCreadosAPartirEncomenda(Nothing, iIdExpediente, iIdDocumento)
                If ds.Tables(0).Rows.Count > 0 Then
                    bComprobarHayDocumentosCreadosAPartirEncomenda = True
                End If
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

    End Function

    Function DameDocumentosCreadosAPartirEncomenda(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim cmd As System.Data.IDbCommand
        Dim ds As DataSet = New DataSet()

        Try
            cmd = Consultas.dbCmdSelectDocumentosPosterioresDeEncomenda(iIdExpediente, iIdDocumento)
            cmd.Transaction = dbtrans

            Database.Item("DBCentral").GetDataSetFromQuery(cmd, ds, "ExpedienteDocumentos")
            Return ds

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try

    End Function

    Function DameDocumentoEncomendaDeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim cmd As System.Data.IDbCommand
        Dim ds As DataSet = New DataSet()
        Dim icodigo As Integer

        Try
            cmd = Consultas.dbCmdSelectDocumentosEncomendaDeDocumento(iIdExpediente, iIdDocumento)
            cmd.Transaction = dbtrans

            ' The first query yields the id of the encomenda; the second reads that document's
            ' full row under the same dbtrans.
            icodigo = Database.Item("DBCentral").GetScalarFromQuery(cmd)

            cmd = Consultas.dbCmdSelectDocumentos(iIdExpediente, icodigo)
            cmd.Transaction = dbtrans

            Database.Item("DBCentral").GetDataSetFromQuery(cmd, ds, "ExpedienteDocumentos")
            Return ds

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try

    End Function

    Private Function DameIdDocEncomendaVisadaDeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Dim cmd As System.Data.IDbCommand
        Dim ds As DataSet = New DataSet()
        Dim icodigo As Integer

        Try
            cmd = Consultas.dbCmdSelectDocumentosEncomendaDeDocumento(iIdExpediente, iIdDocumento)
            cmd.Transaction = dbtrans

            icodigo = Database.Item("DBCentral").GetScalarFromQuery(cmd)
            ' This returns -1 when there is no encomenda or it is not earlier than this
            ' document. It returns 0 when the encomenda is earlier but has no Fecha_visado.
            ' Example: document 5 with encomenda 3 already visado returns 3; unvisado returns
            ' 0; document 2 with encomenda 3 returns -1.
            If icodigo > 0 And iIdDocumento > icodigo Then
                If DameValorCampoEnDocumento(dbtrans, iIdExpediente, icodigo, "Fecha_visado") IsNot Nothing Then
                    DameIdDocEncomendaVisadaDeDocumento = icodigo
                End If
            Else
                DameIdDocEncomendaVisadaDeDocumento = -1
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try

    End Function

#Region "Borrado de carpeta"
    ''' <summary>
    ''' Función que devuelve el identificador de la Caperta Documental si esta no contiene Documentos al borrar el
    ''' identificador pasado por parámetro.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente al que pertenece el identificador del Documento</param>
    ''' <param name="iIdDocumento">Identificador del Documento que se va a borrar</param>
    ''' <returns>Devuelve distinto de cero si la Carpeta Documental debe ser borrada</returns>
    ''' <remarks></remarks>
    Private Function iDameIdCarpetaDocSiNoTieneMasDocs(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, Optional ByVal dbtrans As IDbTransaction = Nothing) As Integer
        Dim cmd As System.Data.IDbCommand
        Dim DsTemp As DataSet
        Dim iIdCarpeta As Integer
        Dim iReturn As Integer
        Try
            DsTemp = New DataSet
            cmd = Consultas.dbCmdSelectDocumentos(iIdExpediente, iIdDocumento)
            cmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, DsTemp, "Documentos")

            If DsTemp.Tables("Documentos").Rows.Count > 0 Then
                ' id_carpeta is taken from the first row only; one row is expected per case
                ' file and document pair.
                iIdCarpeta = DsTemp.Tables("Documentos").Rows(0).Item("id_carpeta")
                cmd = Consultas.dbCmdSelectDocumentosDeExpediente(iIdExpediente)
                cmd.Transaction = dbtrans
                ' The case file's documents go into the same DataSet as a second table, named
                ' ExpedienteDocumentos.
                Database.Item("DBCentral").GetDataSetFromQuery(cmd, DsTemp, "ExpedienteDocumentos")

                ' The folder is removed only if this document is its sole member. Example:
                ' folder 12 holding documents 4 and 7 gives a count of 2 and returns 0;
                ' holding only document 4 it returns 12.
                If DsTemp.Tables("ExpedienteDocumentos").Select("id_carpeta=" & iIdCarpeta.ToString).GetLength(0) = 1 Then
                    iReturn = iIdCarpeta
                End If
            End If

            ' This returns 0 when the document is not found or the folder holds other
            ' documents.
            iDameIdCarpetaDocSiNoTieneMasDocs = iReturn

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
#End Region

#End Region


#Region "Funciones Privadas"
    ''' <summary>
    ''' Función que ejecuta sentencias Delete genéricas sobre un documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente al que pertenece el Documento</param>
    ''' <param name="iIdDocumento">Identificador del Documento que se va a borrar</param>
    ''' <param name="sNombreTabla">Nombre de la Tabla sobre la que se realiza la sentencia</param>
    ''' <remarks></remarks>
    Private Sub EjecutaDelete(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sNombreTabla As String, ByRef dbTrans As IDbTransaction)
        Dim cmd As System.Data.IDbCommand
        Dim iRecordaffected As Integer

        Try
            ' Each call deletes the rows of one table that match the case file and document.
            ' Zero rows matched is not an error.
            cmd = Consultas.dbCmdDeleteGenericoDocumento(iIdExpediente, iIdDocumento, sNombreTabla)
            cmd.Transaction = dbTrans
            iRecordaffected = Database.Item("DBCentral").ExecuteQuery(cmd)

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            ' The case file, document and table name are logged so the failing step of a long
            ' delete sequence can be identified.
            LogServer.SaveErrorInLogFile(ex, CStr(iIdExpediente), CStr(iIdDocumento), sNombreTabla)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the author or member rows (sNombreTabla) of the document's health-and-safety studies. Those
    ''' tables carry no Id_Documento, so a row is matched to its study by case file, phase and order number.
    ''' </summary>
    Private Sub EjecutaDeleteAnejoEstudioSeguridadSalud(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sNombreTabla As String, ByRef dbTrans As IDbTransaction)
        Dim cmd As System.Data.IDbCommand

        Try
            cmd = Database.Item("DBCentral").NewCommand("DELETE FROM " & sNombreTabla & " WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & _
                " AND EXISTS (SELECT * FROM Estudios_Seguridad_Salud WHERE Estudios_Seguridad_Salud.Id_Expediente = " & sNombreTabla & ".Id_Expediente" & _
                " AND Estudios_Seguridad_Salud.Id_Fase_SS = " & sNombreTabla & ".Id_Fase_SS AND Estudios_Seguridad_Salud.ID_Orden = " & sNombreTabla & ".Num_Orden" & _
                " AND Estudios_Seguridad_Salud.Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & ")")
            cmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmd)

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, CStr(iIdExpediente), CStr(iIdDocumento), sNombreTabla)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Función que ejecuta sentencias Update genéricas sobre un documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente al que pertenece el Documento</param>
    ''' <param name="iIdDocumento">Identificador del Documento sobre el que se va a realizar la sentencia</param>
    ''' <param name="iIdDocumentoNuevo">Identificador del Documento que queda asociada al Documento actual</param>
    ''' <param name="sNombreTabla">Nombre de la Tabla sobre la que se realiza la sentencia</param>
    ''' <remarks></remarks>
    Private Function EjecutaUpdateEnTablaDocumentoDeIdDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocumentoNuevo As Integer, ByVal sNombreTabla As String, ByRef dbTrans As IDbTransaction) As Integer
        Dim cmd As System.Data.IDbCommand

        Try
            ' This returns the affected row count, so callers can tell whether any row
            ' referenced the old document id.
            cmd = Consultas.dbCmUpdateGenericoEnTablaDocumentoDeIdDocumento(iIdExpediente, iIdDocumento, iIdDocumentoNuevo, sNombreTabla)
            cmd.Transaction = dbTrans
            Return Database.Item("DBCentral").ExecuteQuery(cmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, CStr(iIdExpediente), CStr(iIdDocumento), sNombreTabla)
            Throw New LogSavedException()
        End Try
    End Function

#End Region

End Class

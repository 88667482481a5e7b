' Creates, updates and validates the work documents of an expediente, and reshapes data sets of
' promoters and other agents for output. WebCeComprobacionesCompletasInsertTrabajo runs the checks
' first and fills a shared message table and ByRef flags. WebCeGuardarTrabajoNuevo then builds the
' modifications table and hands everything to GuardarTrabajoNuevo, which inserts the document, its
' folder, delivery structure, agents and administration flag inside one DBCentral transaction.
' Existing work goes through WebCeGuardarTrabajoExistente and WebCeActualizarTrabajo, or through
' WebCeActualizarTrabajoDatosEstudio when only observations and the administration flag change.
' Each method logs an unexpected error once through LogServer and rethrows it as
' LogSavedException, and passes on an already logged LogSavedException untouched.
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes

Imports System.Data.sqlclient

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes


Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Metodos privados"
    ''' <summary>
    ''' Strips the internal columns from the "encargantes" table, lower-cases the remaining column
    ''' names and renames the table to "Promotores", changing the caller's data set in place. Each
    ''' Columns.Remove throws if its column is absent; that failure ends here as a logged
    ''' LogSavedException, and any columns removed before it stay removed.
    ''' </summary>
    Private Sub ConcellosFormatearTablaPromotores(ByRef dsetResult As DataSet, _
                                            ByVal iIdioma As Byte, _
                                            Optional ByVal bModoExpediente As Boolean = False)
        Try
            dsetResult.Tables("encargantes").Columns.Remove("id_representante")
            dsetResult.Tables("encargantes").Columns.Remove("id_entidad")
            dsetResult.Tables("encargantes").Columns.Remove("ids_funciones")
            dsetResult.Tables("encargantes").Columns.Remove("firma")
            dsetResult.Tables("encargantes").Columns.Remove("TipoOrganismo")
            dsetResult.Tables("encargantes").Columns.Remove("nombre_completo")
            dsetResult.Tables("encargantes").Columns.Remove("id_documento")
            dsetResult.Tables("encargantes").Columns.Remove("id_encargante")
            dsetResult.Tables("encargantes").Columns.Remove("porcentaje")

            ' Only names change inside this loop; no column is added or removed. A column called
            ' "Nombre" becomes "nombre".
            For Each oColumn As DataColumn In dsetResult.Tables("encargantes").Columns()
                oColumn.ColumnName = oColumn.ColumnName.ToLower
            Next


            ' After this rename the table is reachable only as "Promotores", so the next line and
            ' any caller must use the new name.
            dsetResult.Tables("encargantes").TableName = "Promotores"

            ' AcceptChanges marks every row as unchanged, so the reshaped table carries no pending
            ' row states.
            dsetResult.Tables("Promotores").AcceptChanges()
        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch Ex As Exception
            LogServer.SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Reshapes the "profesionales" table into "OtrosAgentes". It trims each funcion value, drops
    ''' the internal columns and renames the kept ones to mixed-case names such as Id_Entidad and
    ''' Numero_Colegiado. When bModoExpediente is True the finished table is removed from the data
    ''' set, and the caller gets no agents table.
    ''' </summary>
    Private Sub WebCeFormatearTablaProfesionales(ByRef dsetResult As DataSet, _
                                           ByVal iIdioma As Byte, _
                                           Optional ByVal bModoExpediente As Boolean = False)
        Dim oTipos As New TablasTipos
        Try

            ' Leading and trailing spaces are removed from every funcion value before any column
            ' is renamed or removed.
            For Each oRow As DataRow In dsetResult.Tables("profesionales").Rows()
                oRow("funcion") = oRow("funcion").ToString.Trim
            Next


            dsetResult.Tables("profesionales").Columns.Remove("funciones")
            dsetResult.Tables("profesionales").Columns.Remove("id_entidad")
            ' A DataTable refuses to remove a column that belongs to its primary key, so the key
            ' is cleared before the remaining removals. The two removals above run while the key
            ' still exists.
            dsetResult.Tables("profesionales").PrimaryKey = Nothing
            dsetResult.Tables("profesionales").Columns.Remove("id_expediente")
            dsetResult.Tables("profesionales").Columns.Remove("id_documento")
            dsetResult.Tables("profesionales").Columns.Remove("TipoOrganismo")
            dsetResult.Tables("profesionales").Columns.Remove("firma")

            dsetResult.Tables("profesionales").Columns.Item("funcion").ColumnName = "Funcion"
            dsetResult.Tables("profesionales").Columns.Item("Tipo").ColumnName = "Tipo_Agente"
            dsetResult.Tables("profesionales").Columns.Item("id_Tipo_profesional").ColumnName = "Id_Tipo_Agente"
            ' The original id_entidad column has already been removed above, so renaming
            ' id_profesional to Id_Entidad cannot clash with it.
            dsetResult.Tables("profesionales").Columns.Item("id_profesional").ColumnName = "Id_Entidad"
            dsetResult.Tables("profesionales").Columns.Item("id_colegiado").ColumnName = "Numero_Colegiado"
            dsetResult.Tables("profesionales").Columns.Item("ids_funciones").ColumnName = "Ids_Funciones"
            dsetResult.Tables("profesionales").TableName = "OtrosAgentes"

            dsetResult.Tables("OtrosAgentes").AcceptChanges()
            If bModoExpediente Then
                ' In expediente mode the data set comes back with no OtrosAgentes table at all.
                dsetResult.Tables.Remove("OtrosAgentes")
            End If

        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch Ex As Exception
            LogServer.SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
            oTipos = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Reshapes "profesionales" into "OtrosAgentes". It removes more columns than
    ''' WebCeFormatearTablaProfesionales, including id_profesional, porcentaje and id_Colegiado. It
    ''' renames four columns and then lower-cases every name. Unlike the WebCe variant, it keeps the
    ''' table in every case.
    ''' </summary>
    Private Sub ConcellosFormatearTablaProfesionales(ByRef dsetResult As DataSet, _
                                           ByVal iIdioma As Byte, _
                                           Optional ByVal bModoExpediente As Boolean = False)
        Dim m_oNewRow As DataRow
        Try

            dsetResult.Tables("profesionales").Columns.Remove("funciones")
            dsetResult.Tables("profesionales").Columns.Remove("id_entidad")
            dsetResult.Tables("profesionales").PrimaryKey = Nothing
            dsetResult.Tables("profesionales").Columns.Remove("id_expediente")
            dsetResult.Tables("profesionales").Columns.Remove("id_documento")
            dsetResult.Tables("profesionales").Columns.Remove("TipoOrganismo")
            dsetResult.Tables("profesionales").Columns.Remove("nombre_completo")

            ' The lower-casing loop below turns these mixed-case names into funcion, tipo_agente,
            ' ids_funciones and id_tipo_agente in the returned table.
            dsetResult.Tables("profesionales").Columns.Item("funcion").ColumnName = "Funcion"
            dsetResult.Tables("profesionales").Columns.Item("Tipo").ColumnName = "Tipo_Agente"

            dsetResult.Tables("profesionales").Columns.Remove("id_profesional")
            dsetResult.Tables("profesionales").Columns.Remove("porcentaje")
            ' This call writes id_Colegiado, while the WebCe variant writes id_colegiado.
            ' DataColumnCollection looks names up without regard to case when only one column
            ' matches, so both calls find the same column.
            dsetResult.Tables("profesionales").Columns.Remove("id_Colegiado")

            dsetResult.Tables("profesionales").Columns.Item("ids_funciones").ColumnName = "Ids_Funciones"
            dsetResult.Tables("profesionales").Columns.Item("id_tipo_profesional").ColumnName = "Id_Tipo_Agente"


            For Each oColumn As DataColumn In dsetResult.Tables("profesionales").Columns()
                oColumn.ColumnName = oColumn.ColumnName.ToLower
            Next


            dsetResult.Tables("profesionales").TableName = "OtrosAgentes"

            dsetResult.Tables("OtrosAgentes").AcceptChanges()
        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch Ex As Exception
            LogServer.SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Saves a new work for WebCe and returns the document number from GuardarTrabajoNuevo. The
    ''' modifications table is built from the four flags first. For any work type other than
    ''' EstudiosTecnicosyProyectos, the supplied agent and promoter tables are discarded, and
    ''' GuardarTrabajoNuevo is told to clone the existing agents instead. Observations are stored
    ''' last, after the document has been committed.
    ''' </summary>
    Private Function WebCeGuardarTrabajoNuevo(ByVal iIdExpediente As Integer, _
                                                   ByVal IdTipoGrupoObra As Integer, _
                                                   ByVal IdTipoTramiteMunicipal As Integer, _
                                                   ByVal IdTipoFase As Integer, _
                                                   ByVal IdTipoTramite As SolteVan.ComponentesDeServidor.Constantes.tiposTramite, _
                                                   ByVal iIdTipoTrabajo As Integer, _
                                                   ByVal sObservaciones As String, _
                                                   ByVal EsNuevo As Byte, _
                                                   ByVal EsCorrecionBasica As Byte, _
                                                   ByVal EsCorrecionSustancial As Byte, _
                                                   ByVal EsRequeridoAdministracion As Byte, _
                                                   ByVal iEnvioAdministracion As Byte, _
                                                   ByVal IdIdioma As Integer, _
                                                   ByVal dTableColegiados As DataTable, _
                                                   ByVal dTablePromotores As DataTable, _
                                                   ByVal iIdEntidadPropietario As Integer, _
                                                   ByVal oAuditValues() As Object) As Integer

        Dim dTableModificaciones As DataTable
        Dim iIdDocumento As Integer
        Dim oExpediente As New Expediente
        Dim bLimpiaColegiadosYPromotores As Boolean

        Try
            dTableModificaciones = ActualizarInfoTiposDocumentoModificaciones(iIdExpediente, EsNuevo, EsCorrecionSustancial, EsCorrecionBasica, EsRequeridoAdministracion)

            ' Worked case: a work type other than EstudiosTecnicosyProyectos sets
            ' bLimpiaColegiadosYPromotores to True. GuardarTrabajoNuevo receives it as
            ' bClonarColegiadosEncargantes, so ClonarColegiados and ClonarEncargantes run there
            ' and the nulled tables are never read.
            If Not iIdTipoTrabajo = Constantes.TiposDocumentosTiposImpresos.EstudiosTecnicosyProyectos Then
                bLimpiaColegiadosYPromotores = True
                dTableColegiados = Nothing
                dTablePromotores = Nothing
            End If

            ' The origin is fixed as WebCe. In GuardarTrabajoNuevo this leaves the presentation
            ' date at DateTime.MinValue and writes 0 as the presented flag. When
            ' Constantes.TORNERA is False, it also takes the document number from the expediente
            ' sequence.
            iIdDocumento = GuardarTrabajoNuevo(iIdExpediente, _
                                        iIdTipoTrabajo, dTableModificaciones, _
                                        IdTipoGrupoObra, _
                                        IdTipoTramiteMunicipal, _
                                        IdTipoFase, _
                                        IdTipoTramite,
                                        iEnvioAdministracion, _
                                        IdIdioma, _
                                        bLimpiaColegiadosYPromotores, _
                                        dTableColegiados, _
                                        dTablePromotores, _
                                        ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.WebCe, _
                                        iIdEntidadPropietario, _
                                        oAuditValues)

            ' No transaction is passed here, and GuardarTrabajoNuevo has already committed. A
            ' failure while storing observations is logged and rethrown, but the new document
            ' stays saved.
            InsertarDocumentoObservacionesEstudio(Nothing, iIdExpediente, iIdDocumento, sObservaciones, oAuditValues)

            Return iIdDocumento

        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch Ex As Exception
            LogServer.SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Updates an existing work. The modifications table is built from the flags the same way as
    ''' for a new work. WebCeActualizarTrabajo then writes the document, modifications, observations
    ''' and administration flag together. The tramite type reaches it as iIdVisadoTramite.
    ''' </summary>
    Private Sub WebCeGuardarTrabajoExistente(ByVal iIdExpediente As Integer, _
                                         ByVal iIdTrabajo As Integer, _
                                         ByVal sTituloComplementario As String, _
                                         ByVal sObservaciones As String, _
                                         ByVal IdTipoTramite As SolteVan.ComponentesDeServidor.Constantes.tiposTramite, _
                                         ByVal EsNuevo As Byte, _
                                         ByVal EsCorrecionBasica As Byte, _
                                         ByVal EsCorrecionSustancial As Byte, _
                                         ByVal EsRequeridoAdministracion As Byte, _
                                         ByVal iEnvioAdministracion As Byte, _
                                         ByVal iIdioma As Integer, _
                                         ByVal iIdEntidadPropietario As Integer, _
                                         ByVal oAuditValues() As Object)

        Dim dTableModificaciones As DataTable
        Dim oExpediente As New Expediente

        Try
            dTableModificaciones = ActualizarInfoTiposDocumentoModificaciones(iIdExpediente, EsNuevo, EsCorrecionSustancial, EsCorrecionBasica, EsRequeridoAdministracion)

            WebCeActualizarTrabajo(iIdExpediente, iIdTrabajo, sTituloComplementario, sObservaciones, IdTipoTramite, dTableModificaciones, iEnvioAdministracion, iIdioma, iIdEntidadPropietario, oAuditValues)

        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch Ex As Exception
            LogServer.SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Rewrites an existing work document in one DBCentral transaction. The document row, its
    ''' modification types, its observations and its administration flag are committed together or
    ''' rolled back together. iEnvioAdministracion is written exactly as given.
    ''' </summary>
    Private Sub WebCeActualizarTrabajo(ByVal iIdExpediente As Integer, _
                                          ByVal iIdTrabajo As Integer, _
                                          ByVal sTituloComplementario As String, _
                                          ByVal sObservaciones As String, _
                                          ByVal iIdVisadoTramite As Integer, _
                                          ByVal dTableModificaciones As DataTable, _
                                          ByVal iEnvioAdministracion As Byte, _
                                          ByVal iIdioma As Integer, _
                                          ByVal iIdEntidadPropietario As Integer, _
                                          ByVal oAuditValues() As Object)

        Dim m_cmd As IDbCommand
        Dim m_trans As IDbTransaction = Nothing
        Dim m_cnn As IDbConnection = Nothing
        Dim iIdTituloDocumento As Integer

        Try

            ' This read runs with no transaction, before one is opened. Its result decides below
            ' whether the work counts as a final works certificate.
            iIdTituloDocumento = iDameIdTituloDocumento(Nothing, iIdExpediente, iIdTrabajo)

            m_trans = Database.Item("DBCentral").OpenTransaction
            m_cnn = m_trans.Connection



            ' EstadosDocumento.Pendiente is passed as the state, so updating a work returns it to
            ' pending.
            m_cmd = Consultas.dbCmdUpdateDocumento(iIdExpediente, -1, "", sTituloComplementario, 2, 1, Nothing, iIdVisadoTramite, System.DateTime.MinValue, _
                                                   -1, iIdTrabajo, Constantes.EstadosDocumento.Pendiente, oAuditValues)

            ' The command must be bound to the open transaction so that it commits or rolls back
            ' with the writes that follow.
            m_cmd.Transaction = m_trans
            Database.Item("DBCentral").ExecuteQuery(m_cmd)

            If Not dTableModificaciones Is Nothing Then
                ' For a final works certificate, the flags sent by the caller are overwritten in
                ' the first row only. That row becomes a new document with every modification flag
                ' at 0, whatever EsNuevo or the correction flags said. An empty table skips this
                ' and is passed on unchanged.
                If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTituloDocumento) AndAlso dTableModificaciones.Rows.Count > 0 Then
                    dTableModificaciones.Rows(0).Item("nuevo_documento") = 1
                    dTableModificaciones.Rows(0).Item("Modificaciones") = 0
                    dTableModificaciones.Rows(0).Item("Afectan_Edificacion") = 0
                    dTableModificaciones.Rows(0).Item("Documentacion_Adicional") = 0
                    dTableModificaciones.Rows(0).Item("No_Afectan_Edificacion") = 0
                    dTableModificaciones.Rows(0).Item("requerido_administracion") = 0
                End If

                ' This is only called when a modifications table exists. With Nothing, the stored
                ' modification types are left as they were.
                ActualizarDocumentoTiposModificaciones(m_trans, iIdExpediente, iIdTrabajo, dTableModificaciones, oAuditValues)

            End If

            ActualizarDocumentoObservacionesEstudio(m_trans, iIdExpediente, iIdTrabajo, sObservaciones, oAuditValues)
            ActualizarDocumentoEnvioAdministracion(m_trans, iIdExpediente, iIdTrabajo, iEnvioAdministracion, oAuditValues)

            ' Commit is the last step, so an exception from any write above reaches a handler
            ' first and the whole update is rolled back.
            m_trans.Commit()

        Catch oLogSaved As LogSavedException
            ' m_trans is still Nothing when OpenTransaction itself failed, and then there is
            ' nothing to roll back.
            If Not m_trans Is Nothing Then
                m_trans.Rollback()
            End If
            Throw oLogSaved
        Catch Ex As Exception
            If Not m_trans Is Nothing Then
                m_trans.Rollback()
            End If
            LogServer.SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
            ' This runs on success and failure alike. Both close calls receive Nothing when the
            ' transaction was never opened.
            Database.Item("DBCentral").CloseTransaction(m_trans)
            Database.Item("DBCentral").CloseConnection(m_cnn)
        End Try

    End Sub

    ''' <summary>
    ''' Updates only the observations and the administration flag of an existing work, inside one
    ''' transaction so both change together or not at all. Unlike WebCeActualizarTrabajo, it leaves
    ''' the document row and the modification types untouched.
    ''' </summary>
    Private Sub WebCeActualizarTrabajoDatosEstudio(ByVal iIdExpediente As Integer, _
                                                   ByVal iIdTrabajo As Integer, _
                                                   ByVal sObservaciones As String, _
                                                   ByVal iEnvioAdministracion As Byte, _
                                                   ByVal iIdioma As Integer, _
                                                   ByVal iIdEntidadPropietario As Integer, _
                                                   ByVal oAuditValues() As Object)
        Dim m_trans As IDbTransaction = Nothing
        Dim m_cnn As IDbConnection = Nothing

        Try
            m_trans = Database.Item("DBCentral").OpenTransaction
            m_cnn = m_trans.Connection

            ActualizarDocumentoObservacionesEstudio(m_trans, iIdExpediente, iIdTrabajo, sObservaciones, oAuditValues)
            ActualizarDocumentoEnvioAdministracion(m_trans, iIdExpediente, iIdTrabajo, iEnvioAdministracion, oAuditValues)

            ' Commit comes after both writes, so an exception in either one leads to the rollback
            ' in the handlers below.
            m_trans.Commit()

        Catch oLogSaved As LogSavedException
            If Not m_trans Is Nothing Then
                m_trans.Rollback()
            End If
            Throw oLogSaved
        Catch Ex As Exception
            If Not m_trans Is Nothing Then
                m_trans.Rollback()
            End If
            LogServer.SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
            Database.Item("DBCentral").CloseTransaction(m_trans)
            Database.Item("DBCentral").CloseConnection(m_cnn)
        End Try

    End Sub

#End Region

#Region "Metodos públicos"
    ''' <summary>
    ''' Creates a new work document in an expediente and returns its number. It reads the title type
    ''' and decides the format and the document number. Then, in one transaction, it inserts a
    ''' folder, the document row, its presented flag, the initial audit data, attributes,
    ''' modification types, delivery structure, agents and administration flag. After commit it
    ''' passes iIdSeqCarpeta to the workflow engine. On failure it rolls back and gives the document
    ''' number back to the expediente sequence.
    ''' </summary>
    Public Function GuardarTrabajoNuevo(ByVal iIdExpediente As Integer, _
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
                                      ByVal dtPromotores As DataTable, _
                                      ByVal iAplicacionOrigen As ComponentesDeServidor.Constantes.TiposAplicacionesOrigen, _
                                      ByVal iIdEntidadPropietario As Integer, _
                                      ByVal oAuditValues() As Object) As Integer

        Dim iIdDocumento, iTituloDocumento, iIdSeqCarpeta, iEntregaCarpeta As Integer
        Dim m_cmd, oCmd As IDbCommand
        Dim m_trans As IDbTransaction = Nothing
        Dim m_cnn As IDbConnection = Nothing
        Dim iRow As Integer
        Dim sNombreCarpeta As String
        Dim oDsetTipoDocumentoTitulo As DataSet
        Dim oCmdSelectTiposDocumentoTitulo As IDbCommand
        Dim bTramitacionExclusivaFisica As Boolean
        Dim iIdDocumentoClonar As Integer
        Dim iIdCarpeta As Integer
        Dim iFormatoOrigen As Integer
        Dim iIdEstadoDocumento As Constantes.EstadosDocumento
        Dim iTipoTramite As Integer
        Dim dFechaPresentacionDestino As DateTime
        Dim iEnvioAdministracionAdvertencia As Integer


        Try

            Dim oFormatoOrigen As ComponentesDeServidor.Constantes.TiposFormatos
            Dim iIdEstadoOrigen As Byte

            ' These defaults can be changed only by the licence cases below. The format starts as
            ' Electronico, and the origin state is Pendiente on every path.
            oFormatoOrigen = ComponentesDeServidor.Constantes.TiposFormatos.Electronico
            iIdEstadoOrigen = Constantes.EstadosDocumento.Pendiente


            oDsetTipoDocumentoTitulo = New DataSet

            oCmdSelectTiposDocumentoTitulo = Consultas.dbCmdSelectTipoDocumentosTitulos(iIdTipoDocumentoTitulo)
            ' The Tipo_Documento table is filled for every title type.
            Database.Item("DBCentral").GetDataSetFromQuery(oCmdSelectTiposDocumentoTitulo, oDsetTipoDocumentoTitulo, "Tipo_Documento")
            iTipoTramite = iIdTipoTramite

            iIdEstadoDocumento = Constantes.EstadosDocumento.Pendiente


            ' Worked case: for WebCe the date stays at DateTime.MinValue, while any other origin
            ' uses Now. The insert below keeps only the date part, so a call at 14:35 stores
            ' midnight of that day.
            dFechaPresentacionDestino = DateTime.MinValue
            If Not iAplicacionOrigen = ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.WebCe Then
                'Si el documento se a creado desde webce  su fecha de presentacion debe ser null , hasta que se den de alta los datos del trabajo nuevo
                dFechaPresentacionDestino = Now
            End If

            ' Both values are drawn before the transaction opens. The error handlers give back
            ' only the document number, not these two.
            iIdSeqCarpeta = Database.Item("DBCentral").Sequences.GetNextSequence(15)
            iEntregaCarpeta = Database.Item("DBCentral").Sequences.GetNextSequence(25)

            ' Only the two licence title types get a number from GetIdDocumentoNuevo here. For any
            ' other type, iIdDocumento stays 0 unless the block after the Select assigns it.
            Select Case iIdTipoDocumentoTitulo
                Case Constantes.TiposDocumentosTiposImpresos.licenciasObras
                    'Para obtener el idsequence para el nuevo documento vamos a copiar el formulario de licencia
                    iIdDocumento = GetIdDocumentoNuevo(iIdExpediente, iIdTipoDocumentoTitulo, iIdEstadoOrigen)

                    ' Rows(0) throws when the title type has no Tipo_Documento row. Only the two
                    ' licence cases read it, and only they can switch the format to Papel, and
                    ' only when Utilidades.esTorneRa is false.
                    bTramitacionExclusivaFisica = CInt(oDsetTipoDocumentoTitulo.Tables("Tipo_Documento").Rows(0)("Tramitacion_Exclusiva_Fisica")) = 1
                    'En el caso de TORTAFEN para licencias los dejamos como documentación electrónica
                    If bTramitacionExclusivaFisica And Not Utilidades.esTorneRa Then
                        ' With this change the licence is treated as paper. For CanalDocumentalWeb
                        ' the sequence block below is skipped, the warning flag becomes 1, and the
                        ' agreement check that can raise iEnvioAdministracion is skipped.
                        oFormatoOrigen = ComponentesDeServidor.Constantes.TiposFormatos.Papel
                    End If
                Case Constantes.TiposDocumentosTiposImpresos.autorizacionLicenciasObras
                    'Para obtener el idsequence para el nuevo documento vamos a copiar el formulario de licencia
                    iIdDocumento = GetIdDocumentoNuevo(iIdExpediente, iIdTipoDocumentoTitulo, iIdEstadoOrigen)

                    bTramitacionExclusivaFisica = CInt(oDsetTipoDocumentoTitulo.Tables("Tipo_Documento").Rows(0)("Tramitacion_Exclusiva_Fisica")) = 1
                    'En el caso de TORTAFEN para licencias los dejamos como documentación electrónica
                    If bTramitacionExclusivaFisica And Not Utilidades.esTorneRa Then
                        oFormatoOrigen = ComponentesDeServidor.Constantes.TiposFormatos.Papel
                    End If
            End Select

#Region "sadf"
            'Si es TORTAFEN estudio el formulario de licencias no tiene formulario papel
            If Not Constantes.TORNERA Then
                'Si la licencia de obras es exclusivamente táctil la insertamos como documento electrónco sin papel
                If (iAplicacionOrigen = ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.WebCe) Or _
                    (iAplicacionOrigen = ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.CanalDocumentalWeb And _
                    iIdEstadoOrigen = Constantes.EstadosDocumento.Pendiente And _
                    oFormatoOrigen = ComponentesDeServidor.Constantes.TiposFormatos.Electronico) Then

                    ' When this runs, it overwrites any number taken from GetIdDocumentoNuevo
                    ' above. So for WebCe, when Constantes.TORNERA is False, the number comes from
                    ' the expediente sequence. oAuditValues(0) is passed along here, as it is in
                    ' the rollback handlers.
                    iIdDocumento = GetNextSequenceDocumentoEnExpediente(iIdExpediente, Nothing, "insertando ", oAuditValues(0))

                Else
                    ' la licencia de obras es exclusivamente física no se inserta
                End If
            End If
#End Region


            ' Everything from here to Commit shares this transaction. All the reads above ran
            ' outside it.
            m_trans = Database.Item("DBCentral").OpenTransaction
            m_cnn = m_trans.Connection


#Region "Se crean las sequences para las carpetas"
            ' Any error from InsertarCarpeta is passed on to the outer handlers, which roll the
            ' transaction back.
            Try
                ' sNombreCarpeta has no value yet at this point, so the folder is always created
                ' under the name Provisional. The variable is reused below for the title type's
                ' name.
                If sNombreCarpeta <> Nothing And sNombreCarpeta <> "" Then
                    iIdCarpeta = InsertarCarpeta(m_trans, iIdExpediente, sNombreCarpeta, oAuditValues)
                Else
                    'Insertamos la carpeta para albergar al nuevo documento
                    sNombreCarpeta = "Provisional"
                    iIdCarpeta = InsertarCarpeta(m_trans, iIdExpediente, sNombreCarpeta, oAuditValues)
                End If
            Catch ex As Exception
                Throw
            End Try
#End Region

#Region "Estado"

            If Utilidades.esTorneRa Or oFormatoOrigen = ComponentesDeServidor.Constantes.TiposFormatos.Electronico Then
                ' Under Utilidades.esTorneRa, or for electronic documents, the warning
                ' flag is always 0. Only paper documents outside that mode get 1.
                iEnvioAdministracionAdvertencia = 0
            Else
                iEnvioAdministracionAdvertencia = 1
            End If

            ' The document's name is the title type's name in the requested language, read outside
            ' the transaction.
            sNombreCarpeta = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectTiposDocumentosTitulosNombre(iIdTipoDocumentoTitulo, iIdioma)), String)
            Dim sCodTipo As String = " "

#Region "Si por lo que sea el documento al que apunta el trabajo no tuviera cod_tipo, le obtenemos el trabajo por defecto de los tipos de documento  || MODIFICACION por la pista se deja vacío para el estado en producción"
            iTituloDocumento = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectTiposDocumentosTitulosIdTrabajo(iIdTipoDocumentoTitulo))
#End Region
            ' The insert takes every value decided so far: format, sequences, folder, warning
            ' flag, document number, states, works group, municipal procedure and phase.
            oCmd = Consultas.dbCmdInsertDocumento(iIdExpediente, iIdTipoDocumentoTitulo, sNombreCarpeta, sCodTipo, oFormatoOrigen, iTituloDocumento, String.Empty, iIdSeqCarpeta, iEntregaCarpeta, iTipoTramite, CDate(dFechaPresentacionDestino.ToShortDateString), iIdCarpeta, iEnvioAdministracionAdvertencia, iIdDocumento, iIdEstadoOrigen, iIdEstadoDocumento, iIdTipoObra, iIdTipotramitacionMunicipal, iTipoFase, oAuditValues)
#End Region

            oCmd.Transaction = m_trans
            ' This runs on the open transaction like every later write, so the document row
            ' disappears again if any following step fails.
            Database.Item("DBCentral").ExecuteQuery(oCmd)

            ' Worked case: origin WebCe stores 0 as the presented flag, and any other origin
            ' stores 1. This matches the empty presentation date kept for WebCe above.
            oCmd = Consultas.dbCmdUpdateDocumentoPresentado(iIdExpediente, iIdDocumento, IIf(iAplicacionOrigen = TiposAplicacionesOrigen.WebCe, 0, 1))
            oCmd.Transaction = m_trans
            Database.Item("DBCentral").ExecuteQuery(oCmd)


            ' oAuditValues(0) and the application origin are passed to the initial audit update.
            oCmd = Consultas.dbCmdUpdateDocumentoAuditoriaUsuarioInicial(iIdExpediente, iIdDocumento, oAuditValues(0), iAplicacionOrigen, 0)
            oCmd.Transaction = m_trans
            Database.Item("DBCentral").ExecuteQuery(oCmd)


            'Asociamos el documentos de datos para los que sean electrónicos


            InicializaAtributosDocumento(iIdExpediente, iIdDocumento, iIdTipoDocumentoTitulo, m_trans, oAuditValues)

            ' dtTiposModificaciones is written as passed. WebCeGuardarTrabajoNuevo supplies the
            ' table built by ActualizarInfoTiposDocumentoModificaciones.
            ActualizarDocumentoTiposModificaciones(m_trans, iIdExpediente, iIdDocumento, dtTiposModificaciones, oAuditValues)


            'Por si acaso, ya que para los que son tácticos tenemos que hacerlo descargable
            If Utilidades.esTorneRa Then
                'Si quieren cambiarlo, no se puede, nunca se qitará el descargable de los que sean tácticos
            Else

                ' bTramitacionExclusivaFisica can only be True for the two licence types, since
                ' only they read it.
                If bTramitacionExclusivaFisica Then
                    'Hacemos que sea descargable para que aparezca
                    oCmd = Consultas.dbCmdUpdateDocumentoDescargable(iIdExpediente, iIdDocumento, 0, oAuditValues)
                    oCmd.Transaction = m_trans
                    Database.Item("DBCentral").ExecuteQuery(oCmd)
                End If
            End If

            Dim oEstructuraDoc As New EstructuraDocumental

            ' The value returned by CrearEntrega is passed to CreaEstructuraBasica, so the entrega
            ' must be created first.
            iRow = oEstructuraDoc.CrearEntrega(m_trans, iIdExpediente, iIdDocumento, oAuditValues)
            oEstructuraDoc.CreaEstructuraBasica(m_trans, iIdExpediente, iIdDocumento, iRow, iIdioma, oAuditValues)


            Dim oAdm As AdminSeguridad
            ' Only electronic documents of an expediente with an administration agreement reach
            ' the write below. For WebCe, the owner's configuration can raise iEnvioAdministracion
            ' to 1 but never lower it to 0.
            If oFormatoOrigen = ComponentesDeServidor.Constantes.TiposFormatos.Electronico Then
                'Para guardarlo en auditoría comprobamos que tenga que ir
                If bCompruebaDocumentoConvenioAdministracion(iIdExpediente) Then
                    oAdm = New AdminSeguridad()
                    'Lo guardamos si está parametrizado
                    If iAplicacionOrigen = ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.WebCe Then

                        ' Rows(0) throws when the owner has no configuration row. The value is
                        ' compared with 1 as an Object.
                        If oAdm.GetConfiguracionesIdEntidadPropietarioWebCe(iIdEntidadPropietario).Tables(0).Rows(0).Item("Envio_administracion") = 1 Then
                            iEnvioAdministracion = 1
                        End If

                    End If

                    'Lo guardamos como aparece porque puede que no esté parametrizado y no se quiera guardar en auditoría
                    ActualizarDocumentoEnvioAdministracion(m_trans, iIdExpediente, iIdDocumento, iEnvioAdministracion, oAuditValues)
                End If
            End If


            ' For any other title type, iIdDocumentoClonar stays 0 when it reaches the encomenda
            ' and cloning calls.
            If iIdTipoDocumentoTitulo = Constantes.TiposDocumentosTiposImpresos.EstudiosTecnicosyProyectos Then
                iIdDocumentoClonar = iIdDocumento
            End If


#Region "encomenda"
            ' Every new document is linked to the encomenda, whatever its title type.
            AsociarEncomendaTrabajo(m_trans, iIdExpediente, iIdDocumento, oAuditValues, iIdDocumentoClonar)

            ' From WebCeGuardarTrabajoNuevo, this flag is True exactly when the work type is not
            ' EstudiosTecnicosyProyectos, and the tables are then Nothing. Otherwise the supplied
            ' dtColegiados and dtPromotores are inserted. ClonarColegiados always receives
            ' CanalDocumentalWeb as origin, whatever iAplicacionOrigen is.
            If bClonarColegiadosEncargantes Then
                Dim oExpediente As New Expediente
                ClonarColegiados(m_trans, iIdExpediente, iIdDocumento, iIdioma, oAuditValues, iIdDocumentoClonar, TiposAplicacionesOrigen.CanalDocumentalWeb)
                ClonarEncargantes(m_trans, iIdExpediente, iIdDocumento, iIdioma, oAuditValues, iIdDocumentoClonar)
            Else
                'Metemos los interesados
                WebCeDarDeAltaColegiadosEnDocumento(m_trans, iIdExpediente, iIdDocumento, dtColegiados, iIdEntidadPropietario, oAuditValues)

                ' dtColegiados is passed to the promoter insert as well as to the agent insert.
                WebCeDarDeAltaPromotoresEnDocumento(m_trans, iIdExpediente, iIdDocumento, dtPromotores, dtColegiados, iIdEntidadPropietario, oAuditValues)

            End If
#End Region

            ' This runs for every document, electronic or paper, with the value that may have been
            ' raised above. For electronic documents under an agreement, the same value is written
            ' twice.
            ActualizarDocumentoEnvioAdministracion(m_trans, iIdExpediente, iIdDocumento, iEnvioAdministracion, oAuditValues)

            ' Commit comes before the workflow call, so the workflow registration runs outside the
            ' transaction, with the document already saved.
            m_trans.Commit()
            Dim oWorkFlow As New Generic.WorkFlow.WorkFlowEngine
            oWorkFlow.InsertObjectInitialProcess(iIdSeqCarpeta, 3, 2)

            Return iIdDocumento

        Catch oLogSaved As LogSavedException
            ' Rollback is attempted only while the transaction still holds a connection. The
            ' document number is returned only when one was assigned.
            If Not m_trans Is Nothing Then
                If Not m_trans.Connection Is Nothing Then
                    m_trans.Rollback()

                    If iIdDocumento > 0 Then
                        'Devolvemos la sequence porque no ha llegado a usarse
                        GetPreviousSequenceDocumentoEnExpediente(iIdExpediente, iIdDocumento, "Rolllback " & iIdDocumento.ToString, oAuditValues(0))
                    End If
                End If
            End If
            Throw oLogSaved
        Catch Ex As Exception
            If Not m_trans Is Nothing Then
                If Not m_trans.Connection Is Nothing Then
                    m_trans.Rollback()

                    If iIdDocumento > 0 Then
                        'Devolvemos la sequence porque no ha llegado a usarse
                        GetPreviousSequenceDocumentoEnExpediente(iIdExpediente, iIdDocumento, "Rolllback " & iIdDocumento.ToString, oAuditValues(0))
                    End If
                End If
            End If

            LogServer.SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
            ' This runs on every path. m_trans and m_cnn are Nothing when the failure happened
            ' before the transaction was opened.
            Database.Item("DBCentral").CloseTransaction(m_trans)
            Database.Item("DBCentral").CloseConnection(m_cnn)

        End Try
    End Function

    ''' <summary>
    ''' Runs the validations needed before inserting a new work. Messages are collected in
    ''' dTableMensajesProcesado, and bHayIncidenciasQueImpidenOperacion is raised when the operation
    ''' must stop. The expediente check runs first and gates everything else. For
    ''' EstudiosTecnicosyProyectos the guide values, agents, promoters and optional professionals
    ''' are then checked; other types check only the guide values.
    ''' </summary>
    Private Sub WebCeComprobacionesCompletasInsertTrabajo(ByRef dTableMensajesProcesado As DataTable, _
                                                ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                                ByRef bHayObservacionesQueImpidenOperacion As Boolean, _
                                                ByVal bIgnorarObservaciones As Boolean, _
                                                ByVal IdIdioma As Byte, _
                                                ByVal iIdEntidadPropietario As Integer, _
                                                ByVal iIdExpediente As Integer, _
                                                ByVal dtFechaEntrada As Date, _
                                                ByVal IdTipoGrupoObra As Integer, _
                                                ByVal IdTipoTramiteMunicipal As Integer, _
                                                ByVal IdTipoFase As Integer, _
                                                ByVal IdTipoTramite As Byte, _
                                                ByVal iIdTipoTrabajo As Integer, _
                                                ByVal dTableColegiados As DataTable, _
                                                ByVal dTablePromotores As DataTable, _
                                                ByVal dTableProfesionales As DataTable)

        Dim oExpediente As New Expediente
        Dim iIdDocumentoLicencia As Integer '' Nuevas encomendas

        Try


            ' The result it leaves in bHayIncidenciasQueImpidenOperacion decides whether any
            ' further check runs.
            oExpediente.WebCeComprobacionesSelectExpedienteParaOperar(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, bIgnorarObservaciones, IdIdioma, iIdEntidadPropietario, iIdExpediente)

            If Not bHayIncidenciasQueImpidenOperacion Then
                WebCeComprobacionesInsertaTrabajo(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, bIgnorarObservaciones, _
                                               IdIdioma, iIdEntidadPropietario, iIdExpediente, dtFechaEntrada, iIdTipoTrabajo, _
                                                dTableColegiados, dTablePromotores, 0, 0, 255)

                ' Worked case: IdTipoGrupoObra 3 gives ObraMayorNueva, 5 gives ObraMenor and 6
                ' gives Actividad. Any value above 6 keeps the phase the caller sent. The tramite
                ' type is forced to Encomenda either way. Since the parameters are ByVal, these
                ' changes affect only the checks made here.
                If iIdTipoTrabajo = Constantes.TiposDocumentosTiposImpresos.EstudiosTecnicosyProyectos Then
                    'Compruebo y guardo las cosas de la Encomenda
                    IdTipoTramite = ComponentesDeServidor.Constantes.tiposTramite.Encomenda
                    'En el caso de una encomenda los valores fase y grupo son fijos
                    If IdTipoGrupoObra < 5 Then
                        IdTipoFase = Fases.ObraMayorNueva
                    End If

                    If IdTipoGrupoObra = 5 Then
                        IdTipoFase = Fases.ObraMenor
                    End If

                    If IdTipoGrupoObra = 6 Then
                        IdTipoFase = Fases.Actividad
                    End If

                    WebCeComprobacionesInsertarTrabajoValoresGuia(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, IdIdioma, _
                                                   IdTipoGrupoObra, IdTipoTramiteMunicipal, IdTipoFase, iIdTipoTrabajo, IdTipoTramite)

                    ' These checks run one after another without testing
                    ' bHayIncidenciasQueImpidenOperacion in between, so their messages accumulate
                    ' in the same table.
                    WebCeComprobacionesInsertaTrabajoColegiados(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, False, _
                                                                bIgnorarObservaciones, IdIdioma, iIdEntidadPropietario, iIdExpediente, _
                                                                0, Now, dTableColegiados)

                    ' Only this check receives bHayObservacionesQueImpidenOperacion.
                    WebCeComprobacionesInsertaTrabajoPromotores(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, _
                                                                        bHayObservacionesQueImpidenOperacion, bIgnorarObservaciones, _
                                                                        IdIdioma, iIdEntidadPropietario, iIdExpediente, 0, _
                                                                        dTablePromotores)
                    ' Professionals are checked only when a table was supplied. Nothing skips the
                    ' check rather than failing.
                    If Not dTableProfesionales Is Nothing Then

                        WebCeComprobacionesInsertaTrabajoProfesionales(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, _
                                                                   bIgnorarObservaciones, IdIdioma, iIdEntidadPropietario, _
                                                                   iIdExpediente, 0, dTableProfesionales)

                    End If
                Else

                    ''AÑADIDO NUREVAS ENCOMENDAS    e resto es similar el metodo de insertar trabajo 


                    iIdDocumentoLicencia = oExpediente.ComprobarExisteComunicacionEncomenda(iIdExpediente)

                    ' Worked case: the expediente has a communication document (number above 0)
                    ' and the caller sent group 0. The works group and municipal procedure are
                    ' then read from that document before validation. A group other than 0 is kept
                    ' as sent.
                    If iIdDocumentoLicencia > 0 And IdTipoGrupoObra = 0 Then
                        IdTipoGrupoObra = DameValorCampoEnDocumento(iIdExpediente, iIdDocumentoLicencia, "id_Tipo_grupo_obra")
                        IdTipoTramiteMunicipal = DameValorCampoEnDocumento(iIdExpediente, iIdDocumentoLicencia, "Id_Tipo_autorizacion_Municipal")
                    End If

                    ' Unlike the other branch, the guide values are checked only while no blocking
                    ' incident has been found.
                    If Not bHayIncidenciasQueImpidenOperacion Then
                        WebCeComprobacionesInsertarTrabajoValoresGuia(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, IdIdioma, _
                                                       IdTipoGrupoObra, IdTipoTramiteMunicipal, IdTipoFase, iIdTipoTrabajo, IdTipoTramite)
                    End If

                End If
            End If
        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch Ex As Exception
            ' Before logging, the error text is added to the message table, so the caller's table
            ' also reports the failure.
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, Ex.Message)
            LogServer.SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub


#End Region

End Class

' Deletes, saves and reads the fee-scale (baremación) and complexity-calculation data of one
' document, identified by expediente and documento ids, in the DBCentral database. The deletion
' methods gather commands built by Consultas and run them as one transaction. Then, unless TORNERA
' is set, they clear the document's Baremado state through Documento; EliminaBaremacion chains the
' separate deletions. ActualizaHonorarios and ActualizaComplejidad write the fees row, the latter
' inside a transaction the caller supplies. The read methods load query results into DataSets, and
' unexpected errors are logged and rethrown as LogSavedException.
Imports Generic.ServiceComponents.Utilities
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports System.Data
Imports System.Collections
Imports System.Configuration
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Class DatosTecnicos
    Inherits MarshalByRefObject

#Region "CONSTANTES"
#Region " TABLAS "
#End Region
#Region " CAMPOS "

#End Region
#End Region
#Region "ELIMINA"
    ''' <summary>
    ''' Removes the building fee-scale data of a document: building fees, general fees, fee-scale
    ''' documents and official-works technical data. These are deleted together, so either all four
    ''' deletions apply or none do.
    ''' </summary>
    Public Function EliminaBaremacionEdificacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        Dim oDoc As Documento
        Try
            Dim alComandos As ArrayList
            Dim dbCmdDeleteDocumentosBaremacion As IDbCommand
            Dim dbCmdDeleteHonorariosEdificacion As IDbCommand, dbCmdDeleteHonorarios As IDbCommand
            Dim dbcmdDeleteDatosTecnicosObraOficial As IDbCommand
            Dim dbCommands() As IDbCommand

            alComandos = New ArrayList
            oDoc = New Documento

            ' Only building the commands here touches nothing; the deletes take effect when
            ' ExecuteTransaction runs them.
            dbCmdDeleteHonorariosEdificacion = Consultas.dbCmdDeleteDocumentoHonorariosEdificacion(iIdExpediente, iIdDocumento)
            dbCmdDeleteHonorarios = Consultas.dbCmdDeleteDocumentoHonorarios(iIdExpediente, iIdDocumento)
            dbCmdDeleteDocumentosBaremacion = Consultas.dbCmdDeleteDocumentoBaremacion(iIdExpediente, iIdDocumento)

            ' The order in which commands are added to alComandos is the order in which the
            ' transaction executes them, so building fees go before general fees and fee-scale
            ' rows.
            alComandos.Add(dbCmdDeleteHonorariosEdificacion)
            alComandos.Add(dbCmdDeleteHonorarios)
            alComandos.Add(dbCmdDeleteDocumentosBaremacion)
            dbcmdDeleteDatosTecnicosObraOficial = Consultas.dbCmdDeleteDocumentoDatosTecnicosObraOficial(iIdExpediente, iIdDocumento)
            alComandos.Add(dbcmdDeleteDatosTecnicosObraOficial)

            ' ReDim takes the upper bound, so Count - 1 gives an array of exactly Count slots;
            ' with four commands that is bounds 0..3. ExecuteTransaction needs an IDbCommand
            ' array, which is why the ArrayList is copied into one.
            ReDim dbCommands(alComandos.Count - 1)
            alComandos.CopyTo(dbCommands)

            ' The state change below runs outside this transaction. If BorraEstadoDocumento fails,
            ' the deletions stay committed and the caller still receives a LogSavedException.
            Database.Item("DBCentral").ExecuteTransaction(dbCommands)

            ' When TORNERA is set, the Baremado state is left untouched.
            If Not TORNERA Then
                ' The user is passed wrapped in an Object array, the same shape the other
                ' Documento calls in this file use.
                oDoc.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.Baremado, New Object() {sUsuario})
            End If

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDoc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes the complexity calculation of a document in one transaction: singular elements, work
    ''' type, partially approved documentation, partial reforms and their installations. It also
    ''' updates surfaces and runs the surfaces command from
    ''' dbCmdWebCeDeleteLogicoTrabajosSuperficies, and deletes the official-works technical data.
    ''' Afterwards it clears the Baremado state under the same TORNERA rule as
    ''' EliminaBaremacionEdificacion.
    ''' </summary>
    Public Function EliminaCalculoComplejidad(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        Dim oDoc As Documento
        Try
            Dim alComandos As ArrayList
            Dim dbCmddeleteDocumentoElementosSingulares As IDbCommand, dbCmdDeleteDocumentoTipoObra As IDbCommand
            Dim dbCmdDeleteDocumentoVisadoParcial As IDbCommand
            Dim dbCmdDeleteDocumentoReformasParciales As IDbCommand, dbCmdDeleteDocumentoReformasParcialesInstalaciones As IDbCommand, dbcmdUpdateDocumentoTrasEliminarCalculo As IDbCommand, dbcmdDeleteDocumentosSuperficiesDocumento As IDbCommand
            Dim dbcmdDeleteDatosTecnicosObraOficial As IDbCommand
            Dim dbCommands() As IDbCommand

            alComandos = New ArrayList
            oDoc = New Documento

            dbCmddeleteDocumentoElementosSingulares = Consultas.dbCmdDeleteDocumentosElementosSingulares(iIdExpediente, iIdDocumento)
            dbCmdDeleteDocumentoTipoObra = Consultas.dbCmdDeleteDocumentosTipoObra(iIdExpediente, iIdDocumento)
            dbCmdDeleteDocumentoVisadoParcial = Consultas.dbCmdDeleteDocumentosDocumentacionParcialVisada(iIdExpediente, iIdDocumento)
            dbCmdDeleteDocumentoReformasParciales = Consultas.dbCmdDeleteDocumentosReformasParciales(iIdExpediente, iIdDocumento)
            dbCmdDeleteDocumentoReformasParcialesInstalaciones = Consultas.dbCmdDeleteDocumentosReformasParcialesInstalaciones(iIdExpediente, iIdDocumento)
            ' The two surface commands are the only ones in this method that receive sUsuario, so
            ' the user is recorded on those rows.
            dbcmdUpdateDocumentoTrasEliminarCalculo = Consultas.dbCmdUpdateDocumentosSuperficiesSupervisionTecnicaTrasEliminarCalculo(iIdExpediente, iIdDocumento, New Object() {sUsuario})
            dbcmdDeleteDocumentosSuperficiesDocumento = Consultas.dbCmdWebCeDeleteLogicoTrabajosSuperficies(iIdExpediente, iIdDocumento, sUsuario)
            alComandos.Add(dbCmddeleteDocumentoElementosSingulares)
            alComandos.Add(dbCmdDeleteDocumentoTipoObra)
            alComandos.Add(dbCmdDeleteDocumentoVisadoParcial)
            ' Installation partial reforms are added, and therefore executed, before partial
            ' reforms, even though they are built in the opposite order above.
            alComandos.Add(dbCmdDeleteDocumentoReformasParcialesInstalaciones)
            alComandos.Add(dbCmdDeleteDocumentoReformasParciales)
            alComandos.Add(dbcmdUpdateDocumentoTrasEliminarCalculo)
            alComandos.Add(dbcmdDeleteDocumentosSuperficiesDocumento)

            ' The official-works technical data is deleted here as well as in
            ' EliminaBaremacionEdificacion, so either method alone clears it.
            dbcmdDeleteDatosTecnicosObraOficial = Consultas.dbCmdDeleteDocumentoDatosTecnicosObraOficial(iIdExpediente, iIdDocumento)
            alComandos.Add(dbcmdDeleteDatosTecnicosObraOficial)

            ReDim dbCommands(alComandos.Count - 1)
            alComandos.CopyTo(dbCommands)

            Database.Item("DBCentral").ExecuteTransaction(dbCommands)

            If Not TORNERA Then
                oDoc.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.Baremado, New Object() {sUsuario})
            End If

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDoc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs the building, other-works and complexity deletions one after another. Each one commits
    ''' its own transaction, so if a later step throws, the earlier steps stay deleted and the
    ''' remaining steps are skipped.
    ''' </summary>
    Public Function EliminaBaremacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        Dim oDoc As Documento
        Try
            oDoc = New Documento

            ' Each called method already clears the Baremado state when TORNERA is not set; the
            ' call below repeats it after all three have finished.
            EliminaBaremacionEdificacion(iIdExpediente, iIdDocumento, sUsuario)
            EliminaBaremacionOtrosTrabajos(iIdExpediente, iIdDocumento, sUsuario)
            EliminaCalculoComplejidad(iIdExpediente, iIdDocumento, sUsuario)

            If Not TORNERA Then
                oDoc.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.Baremado, New Object() {sUsuario})
                ' Resynchronization is requested only after all three deletions have
                ' succeeded, and only when TORNERA is not set.
                oDoc.MarcarDocumentoParaResincronizar(iIdExpediente, iIdDocumento, New Object() {sUsuario})
            End If



        Catch ex1 As LogSavedException

            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDoc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the document's surfaces-to-scale rows with a single command outside any transaction.
    ''' ExecuteQuery's result is ignored, so having no rows to delete is not an error.
    ''' </summary>
    Public Sub EliminarSuperficiesBaremarDocumentoConDelete(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdDeleteDocumentosSupBaremar(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

#End Region
#Region "ACTUALIZA"
    ''' <summary>
    ''' Saves the fees row of a document from a DataTable according to the row state. Only row 0 is
    ''' read: Added inserts it, Modified updates it. Any other state, such as Unchanged or Deleted,
    ''' and an empty table, writes nothing.
    ''' </summary>
    Public Function ActualizaHonorarios(ByVal dTableHonorarios As DataTable, ByVal sUsuario As String)
        Dim dRowHonorarios As DataRow
        Dim dbCmd As IDbCommand
        Try
            'En principio solo va a venir una fila a modificar pues estamos utilizando la estructura de conflictividad
            If dTableHonorarios.Rows.Count > 0 Then

                ' Each column value is wrapped in Number before being handed to Consultas, and the
                ' two ids are converted with CInt, so a DBNull id makes CInt throw and the error
                ' ends up as a LogSavedException.
                dRowHonorarios = dTableHonorarios.Rows(0)
                If dRowHonorarios.RowState = DataRowState.Added Then
                    dbCmd = Consultas.dbCmdInsertDocumentoHonorarios(CInt(dRowHonorarios(ID_EXPEDIENTE)), CInt(dRowHonorarios(ID_DOCUMENTO)), _
                    New Number(dRowHonorarios(HONORARIOS_REFERENCIA)), _
                    New Number(dRowHonorarios(HONORARIOS_FINALES)), _
                    New Number(dRowHonorarios(HONORARIOS_REALES)), _
                    New Number(dRowHonorarios(DIFICULTAD)), _
                    New Number(dRowHonorarios(PRECIO)), _
                    New Number(dRowHonorarios(DIFICULTAD_FINAL)), _
                    New Number(dRowHonorarios(PRECIO_FINAL)), New Number(dRowHonorarios(ID_MOTIVO)), _
                    sUsuario)
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                ElseIf dRowHonorarios.RowState = DataRowState.Modified Then
                    dbCmd = Consultas.dbCmdUpdateDocumentoHonorarios(CInt(dRowHonorarios(ID_EXPEDIENTE)), CInt(dRowHonorarios(ID_DOCUMENTO)), _
                     New Number(dRowHonorarios(HONORARIOS_REFERENCIA)), _
                     New Number(dRowHonorarios(HONORARIOS_FINALES)), _
                     New Number(dRowHonorarios(HONORARIOS_REALES)), _
                     New Number(dRowHonorarios(DIFICULTAD)), _
                     New Number(dRowHonorarios(PRECIO)), _
                     New Number(dRowHonorarios(DIFICULTAD_FINAL)), _
                     New Number(dRowHonorarios(PRECIO_FINAL)), New Number(dRowHonorarios(ID_MOTIVO)), _
                     sUsuario)
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dRowHonorarios = Nothing
            dbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the complexity and price figures of a document inside the caller's transaction as an
    ''' upsert. It tries an update first and inserts only when no row was affected. The three fee
    ''' columns are sent as DBNull, and the four figures are passed through Round to two decimals,
    ''' so 12.3456 is stored as 12.35.
    ''' </summary>
    Public Sub ActualizaComplejidad(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dComplejidad As Double, ByVal dPrecio As Double, ByVal dComplejidadFinal As Double, ByVal dPrecioFinal As Double, ByVal iTipoMotivo As Number, ByVal sUsuario As String)
        Dim dRowHonorarios As DataRow
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdUpdateDocumentoHonorarios(iIdExpediente, iIdDocumento, _
             New Number(DBNull.Value), _
             New Number(DBNull.Value), _
             New Number(DBNull.Value), _
             New Number(Round(dComplejidad, 2)), _
             New Number(Round(dPrecio, 2)), _
             New Number(Round(dComplejidadFinal, 2)), _
             New Number(Round(dPrecioFinal, 2)), iTipoMotivo, _
             sUsuario)
            ' Attaching dbtrans makes the write part of the caller's unit of work; committing or
            ' rolling back is left to the caller.
            dbCmd.Transaction = dbtrans
            ' Zero affected rows means the document has no fees row yet. For example, the first
            ' call for a document inserts, and later calls update that same row.
            If Database.Item("DBCentral").ExecuteQuery(dbCmd) = 0 Then
                dbCmd = Consultas.dbCmdInsertDocumentoHonorarios(iIdExpediente, iIdDocumento, _
                     New Number(DBNull.Value), _
                     New Number(DBNull.Value), _
                     New Number(DBNull.Value), _
                     New Number(Round(dComplejidad, 2)), _
                     New Number(Round(dPrecio, 2)), _
                     New Number(Round(dComplejidadFinal, 2)), _
                     New Number(Round(dPrecioFinal, 2)), iTipoMotivo, _
                     sUsuario)
                ' The insert command is new, so it must be bound to the transaction again, or it
                ' would run outside it.
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dRowHonorarios = Nothing
            dbCmd = Nothing
        End Try
    End Sub

#End Region
#Region "EXCEPCIONES"
    ''' <summary>
    ''' Returns 0 when a project-modification document falls under the complexity exception, and -1
    ''' in every other case. That includes any document whose title type is not a project
    ''' modification in execution.
    ''' </summary>
    Public Function ExcepcionesCalculoPrecio(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Double
        Dim oDoc As New Documento
        Dim objDataSet As New DataSet
        Dim SQLCommand As IDbCommand
        Dim dRowDocumento As DataRow
        Dim bHayModiErrataAntCambioMcuadrados As Boolean, bHayModiErrataPosCambioMcuadrados As Boolean
        Dim bExisteExcepcion As Boolean = False
        Dim dResultado As Double = -1
        Try
            If oDoc.iDameIdTituloDocumento(dbtrans, iIdExpediente, iIdDocumento) = SolteVan.ComponentesDeServidor.Constantes.iTipoDocumentoTitulo.ModificacionProyectoEnEjecucion Then
                'documentaciones de modificaciones de proyectos en ejecucion registradas antes (documento menor) del cambio de calculo de caudrados
                SQLCommand = Consultas.dbCmdSelectDocumentos(iIdExpediente)
                SQLCommand.Transaction = dbtrans
                Database.Item("DBCentral").GetDataSetFromQuery(SQLCommand, objDataSet, TABLA_DOCUMENTOS)
                If objDataSet.Tables("documentos").Rows.Count > 0 Then
                    'viene Febrero-2011, todo lo anterior tiene que ser cero
                    For Each dRowDocumento In objDataSet.Tables("documentos").Rows
                        ' Earlier non-modification documents with an entry date before the
                        ' configured FechaEntradaNuevoCalculoComplejidad set the first flag.
                        ' Earlier modification documents that are approved and not annulled set
                        ' the second flag.
                        If dRowDocumento("id_documento") < iIdDocumento Then
                            If dRowDocumento("id_tipo_documento_titulo") <> SolteVan.ComponentesDeServidor.Constantes.iTipoDocumentoTitulo.ModificacionProyectoEnEjecucion Then
                                'si es un documento menor que la modificacion
                                If dRowDocumento("fecha_entrada") < ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculoComplejidad") Then
                                    'si la modificacion es anterior al cambio de calculo de la complejidad
                                    bHayModiErrataAntCambioMcuadrados = True
                                End If
                            Else
                                'documento de modificación (id_documento < iIdDocumento)
                                'Cuando ya haya modificación que está visada o haya sido emitida la factura(anulado is null),
                                '  no se puede considerar documentación base/inicial
                                'de lo contrario hay que añadir esta modificación a la real municipal,
                                '  haciendo que el mefc sea diferente de 0 y cambiando el tipo de baremación a otra
                                If Not (dRowDocumento("fecha_visado") Is DBNull.Value) And dRowDocumento(OO_ANULADO) Is DBNull.Value Then bHayModiErrataPosCambioMcuadrados = True

                            End If
                        End If
                    Next
                End If
                ' Example: for modification 5, base document 3 entered before the configured date
                ' sets the first flag, so the result is 0. If modification 4 is also approved and
                ' not annulled, the second flag is set too and the result stays -1.
                If bHayModiErrataAntCambioMcuadrados And Not bHayModiErrataPosCambioMcuadrados Then
                    bExisteExcepcion = True
                End If
                If bExisteExcepcion Then
                    dResultado = 0
                End If
            End If
            Return dResultado
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
#End Region

#Region "GETS"
    ''' <summary>
    ''' Builds one DataSet with three tables: the building fee-scale phases, the document's Baremado
    ''' state rows as confirmation, and Conceptos_Cobrados. Conceptos_Cobrados has a single row
    ''' whose single Boolean column tells whether the document has charged economic concepts.
    ''' </summary>
    Public Function dSetGetBaremacionEdificacionFases(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dSet As DataSet
        Dim dbcmdSelectBaremacionFases As IDbCommand, dbCmdConfirmacion As IDbCommand
        Try
            dSet = New DataSet
            dbcmdSelectBaremacionFases = Consultas.dbCmdSelectBaremacionHonorariosEdificacion(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectBaremacionFases, dSet, BAREMACION_FASES)
            ' The confirmation table is filtered to the Baremado state only, so if it has no rows,
            ' the document is not marked as scaled.
            dbCmdConfirmacion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Baremado})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConfirmacion, dSet, BAREMACION_CONFIRMACION)

            'si el documento tiene conceptos cobrados en el getModo=editar indicaremos que se puede cambiar el estado del documento a "Ver baremación honorarios pendiente"
            Dim oConceptosEc As New ConceptosEconomicos

            ' The table is built in memory rather than queried, so a caller always finds exactly
            ' one row in it, True or False.
            Dim dTableConceptos As New DataTable
            dTableConceptos.TableName = "Conceptos_Cobrados"
            dTableConceptos.Columns.Add("Conceptos_Cobrados", Type.GetType("System.Boolean"))

            If oConceptosEc.bHayConceptosCobradosEnDocumento(iIdExpediente, iIdDocumento, 0, -1) Then
                dTableConceptos.Rows.Add(New Object() {True})
            Else
                dTableConceptos.Rows.Add(New Object() {False})
            End If
            dSet.Tables.Add(dTableConceptos)

            Return dSet
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Both the phases command and the confirmation command are disposed here.
            If Not dbcmdSelectBaremacionFases Is Nothing Then
                dbcmdSelectBaremacionFases.Dispose()
                dbcmdSelectBaremacionFases = Nothing
            End If
            If Not dbCmdConfirmacion Is Nothing Then
                dbCmdConfirmacion.Dispose()
            End If
            dbCmdConfirmacion = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the first column of the first row of the positive-mc query. An empty result or a
    ''' DBNull value makes Rows(0) or CDbl throw, which reaches the caller as LogSavedException.
    ''' </summary>
    Public Function dGetBaremacionEdificacionMcPositivo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Double
        Dim dSet As DataSet
        Dim dbcmdSelectBaremacionFasesMcPositivo As IDbCommand
        Try
            dSet = New DataSet
            dbcmdSelectBaremacionFasesMcPositivo = Consultas.dbCmdSelectBaremacionEdificacionMcPositivo(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectBaremacionFasesMcPositivo, dSet, "MCPOSITIVO")
            Return CDbl(dSet.Tables("MCPOSITIVO").Rows(0).Item(0))
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbcmdSelectBaremacionFasesMcPositivo Is Nothing Then
                dbcmdSelectBaremacionFasesMcPositivo.Dispose()
                dbcmdSelectBaremacionFasesMcPositivo = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Reports whether the document has work-type rows, which is taken as a complexity calculation
    ''' existing. The Boolean is returned as Double, so VB converts True to -1 and False to 0;
    ''' callers must compare against 0, not 1.
    ''' </summary>
    Public Function bExisteCalculoComplejidad(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Double
        Dim dSet As DataSet
        Dim dbcmdSelectDocumentosTipoObra As IDbCommand
        Dim bCalculoComplejidad As Boolean
        Try
            dSet = New DataSet
            dbcmdSelectDocumentosTipoObra = Consultas.dbCmdSelectDocumentosTipoObra(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectDocumentosTipoObra, dSet, "Tipo_Obra")

            If dSet.Tables("Tipo_Obra").Rows.Count > 0 Then bCalculoComplejidad = True

            Return bCalculoComplejidad
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbcmdSelectDocumentosTipoObra Is Nothing Then
                dbcmdSelectDocumentosTipoObra.Dispose()
                dbcmdSelectDocumentosTipoObra = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' True only when the document entered on or after the new-calculation cut-over date and has no
    ''' base calculation. The entry date is taken from the argument, or looked up through Documento
    ''' when Date.MinValue is passed as the "unknown" value.
    ''' </summary>
    Public Function bDocumentoModoCalculoPrecioYNoBases(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dtFechaEntrada As DateTime) As Boolean
        Dim oDoc As Documento
        Try
            Dim dtFEntradaCambioMc As Date

            'Si recibimos la fecha de entrada en la llamada, no nos hace falta hacer esto
            If dtFechaEntrada.Equals(Date.MinValue) Then
                oDoc = New Documento()
                dtFechaEntrada = oDoc.DameDocumentoFechaEntrada(iIdExpediente, iIdDocumento)
            End If


            'Es documento sobre el que se aplica el nuevo cálculo de precios
            Try
                ' The cut-over date comes from the FechaEntradaNuevoCalculo setting. If the
                ' setting is missing or cannot be converted, the catch supplies a fixed fallback
                ' date instead of failing.
                dtFEntradaCambioMc = CType(ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculo"), DateTime)
            Catch ex As Exception
                dtFEntradaCambioMc = "01/03/2011"
            End Try

            'Si la fecha de entrada es a partir de la fecha del cambio
            If CType(dtFechaEntrada.ToShortDateString, DateTime) >= dtFEntradaCambioMc Then
                'Existe la base
                If bExisteCalculoBase(iIdExpediente, iIdDocumento) = 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDoc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Mirror of dGetBaremacionEdificacionMcPositivo for the negative-mc query, with the same
    ''' failure on an empty result or DBNull.
    ''' </summary>
    Public Function dGetBaremacionEdificacionMcNegativo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Double
        Dim dSet As DataSet
        Dim dbcmdSelectBaremacionFasesMcNegativo As IDbCommand
        Try
            dSet = New DataSet
            dbcmdSelectBaremacionFasesMcNegativo = Consultas.dbCmdSelectBaremacionEdificacionMcNegativo(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectBaremacionFasesMcNegativo, dSet, "MCNEGATIVO")
            Return CDbl(dSet.Tables("MCNEGATIVO").Rows(0).Item(0))
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbcmdSelectBaremacionFasesMcNegativo Is Nothing Then
                dbcmdSelectBaremacionFasesMcNegativo.Dispose()
                dbcmdSelectBaremacionFasesMcNegativo = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' A base calculation exists when the document has a fees row whose HONORARIOS_REFERENCIA is
    ''' not DBNull. Only row 0 is checked. The result is a Double, so it comes out as -1 when a base
    ''' exists and 0 otherwise, including when there is no fees row.
    ''' </summary>
    Public Function bExisteCalculoBase(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Double
        Dim dSet As DataSet
        Dim dbcmdSelectHonorarios As IDbCommand
        Dim bCalculoBase As Boolean
        Try
            dSet = New DataSet
            dbcmdSelectHonorarios = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectHonorarios, dSet, "Honorarios")

            If dSet.Tables("Honorarios").Rows.Count > 0 Then
                ' ActualizaComplejidad writes HONORARIOS_REFERENCIA as DBNull, so a row created
                ' only by that method does not count as a base.
                If Not (dSet.Tables("Honorarios").Rows(0).Item(HONORARIOS_REFERENCIA) Is DBNull.Value) Then bCalculoBase = True
            End If

            Return bCalculoBase
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbcmdSelectHonorarios Is Nothing Then
                dbcmdSelectHonorarios.Dispose()
                dbcmdSelectHonorarios = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Convenience overload that passes -1 as the fourth argument of the four-argument overload.
    ''' Every exception is caught here, logged and replaced by a new LogSavedException.
    ''' </summary>
    Public Function GetDocumentoSuperficies(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Integer) As DataSet
        Try
            Return GetDocumentoSuperficies(iIdExpediente, iIdDocumento, iIdIdioma, -1)

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function
#End Region

End Class

Imports System.Data.OleDb
Imports Generic.Databases
Imports Generic.Validations
Imports system.IO
Imports BinariosComprimidos = System.Collections.Generic.Dictionary(Of String, System.Object)
Imports Generic.Log
Imports Generic.Log.Server.LogServer
Imports SolteVan.ComponentesDeServidor.Configuracion
Imports DBNull = System.DBNull
Imports SolteVan.ComponentesDeServidor.Arquitectos


Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable


#Region " Métodos Públicos "

#Region " Insert "
    Public Sub InsertarExpedienteTrabajoProfesional(ByVal dbTrans As System.Data.IDbTransaction, _
                                       ByVal iIdTrabajoProfesional As Integer, _
                                       ByVal iIdExpediente As Integer, _
                                       ByVal oAuditValues() As Object)
        Try
            ' ** inserta la relación entre trabajo profesional y expediente
            Dim oDbCommand As System.Data.IDbCommand = Consultas.dbCmdInsertarTrabajoProfesionalExpediente(iIdTrabajoProfesional, iIdExpediente, oAuditValues)
            ' Bound to the caller's transaction, so the link between work and case file
            ' commits or rolls back with the caller's other steps.
            oDbCommand.Transaction = dbTrans
            Database.Item(ConstantesConfiguracion.DATABASE_CENTRAL).ExecuteQuery(oDbCommand)
        Catch exLog As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown unchanged to
            ' avoid a second log entry.
            Throw exLog
        Catch ex As Exception
            ' Any other error is written to the log first and then replaced, so callers only
            ' ever receive LogSavedException. The original detail is only in the log.
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    Public Sub InsertarTrabajoProfesional(ByVal dbTrans As System.Data.IDbTransaction, _
                                       ByVal iIdTrabajoProfesional As Integer, _
                                       ByVal oAuditValues() As Object)
        Try
            ' ** inserta el trabajo profesional
            Dim oDbCommand As System.Data.IDbCommand = Consultas.dbCmdInsertarTrabajoProfesional(iIdTrabajoProfesional, oAuditValues)
            ' Bound to the caller's transaction. Nothing is committed here.
            oDbCommand.Transaction = dbTrans
            Database.Item(ConstantesConfiguracion.DATABASE_CENTRAL).ExecuteQuery(oDbCommand)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Crea una nueva rama para un trabajo profesional
    ''' </summary>
    Public Function CrearRamaTrabajoProfesional(ByVal dbTrans As System.Data.IDbTransaction, _
                                       ByVal iIdTrabajoProfesional As Integer, _
                                       ByVal iIdTipoRama As Integer, _
                                       ByVal oAuditValues() As Object) As Integer
        Try
            ' obtenemos las ramas activas del trabajo profesional
            ' en base a ellas, obtendremos el numero de rama 
            Dim dsRamas As System.Data.DataSet = Me.GetRamasTrabajoProfesional(dbTrans, iIdTrabajoProfesional, False)
            Dim sNumeroRama As String
            If (Not (dsRamas) Is Nothing AndAlso dsRamas.Tables.Count > 0 AndAlso dsRamas.Tables("Ramas").Rows.Count > 0) Then
                ' Only the first row is read, so the new number rests on the row order the
                ' query returns. For example, "07" in that row gives 8, stored as "08".
                ' PadLeft never cuts, so 99 gives "100".
                Dim iNumeroRama As Integer = CType(dsRamas.Tables("Ramas").Rows(0)("Numero_Rama"), Integer)
                sNumeroRama = (iNumeroRama + 1).ToString.PadLeft(2, "0"c)
            Else
                ' "01" is used whenever the query returns no rows, including when no table was
                ' filled.
                sNumeroRama = "01"
            End If
            ' The id comes from the sequence and does not use dbTrans. It is returned so the
            ' caller can refer to the new branch.
            Dim iIdTrabajoProfesionalRama As Integer = Database.Item(ConstantesConfiguracion.DATABASE_CENTRAL).Sequences.GetNextSequence(ComponentesDeServidor.Constantes.Secuencias.Trabajos_Profesionales_Ramas)
            ' ** inserta la rama del trabajo profesional
            Dim oDbCommand As System.Data.IDbCommand = Consultas.dbCmdInsertarTrabajoProfesionalRama(iIdTrabajoProfesionalRama, iIdTrabajoProfesional, sNumeroRama, iIdTipoRama, oAuditValues)
            ' The insert joins the caller's transaction. The caller owns the commit or
            ' rollback, so the branch is only kept if the caller commits.
            oDbCommand.Transaction = dbTrans
            Database.Item(ConstantesConfiguracion.DATABASE_CENTRAL).ExecuteQuery(oDbCommand)

            Return iIdTrabajoProfesionalRama
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

#End Region


#Region " TrabajosProfesionales "


    ''' <summary>
    ''' Obtenemos las ramas activas de un trabajo profesional
    ''' </summary>
    ''' <param name="dbTrans">Transaccion</param>
    ''' <param name="iIdTrabajoProfesional">identificador del trabajo profesional</param>
    ''' <returns>Un dataset con la información obtenida.</returns>
    Public Function GetRamasTrabajoProfesional(ByVal dbTrans As System.Data.IDbTransaction, _
                                               ByVal iIdTrabajoProfesional As Integer, _
                                               Optional ByVal bMostrarTodas As Boolean = False) As DataSet
        Try
            Dim oDbCommand As System.Data.IDbCommand = Consultas.dbCmdSelectRamasTrabajoProfesional(iIdTrabajoProfesional, bMostrarTodas)
            oDbCommand.Transaction = dbTrans
            Dim oDataSet As New DataSet
            ' The table name "Ramas" is read by CrearRamaTrabajoProfesional, so both must
            ' change together.
            Database.Item(ConstantesConfiguracion.DATABASE_CENTRAL).GetDataSetFromQuery(oDbCommand, oDataSet, "Ramas")
            Return oDataSet
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function



    ''' <summary>
    ''' Devuelve las versiones de un expediente de trabajo profesional.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente.</param>
    Public Function DameExpedienteTrabajoProfesionalVersiones(ByVal iIdExpediente As Integer) As System.Data.DataTable
        Dim oDS As New System.Data.DataSet
        Dim iId As Integer

        Try

            ' Obtenemos el identificador del trabajo profesional
            iId = CType(Database.Item(ConstantesConfiguracion.DATABASE_CENTRAL).GetScalarFromQuery(Consultas.dbCmdSelectTrabajoProfesionalExpediente(iIdExpediente)), Integer)

            ' obtención de las versiones y sus últimos estados.
            Dim oDbCommand As System.Data.IDbCommand = Consultas.dbCmdSelectVersionesTrabajoProfesional(iId)
            Database.Item(ConstantesConfiguracion.DATABASE_CENTRAL).GetDataSetFromQuery(oDbCommand, oDS, "VersionesTrabajoProfesional")
            Return oDS.Tables("VersionesTrabajoProfesional")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Información de un trabajo profesional
    ''' </summary>
    ''' <param name="sCodigo">Codigo de búsqueda</param>
    ''' <param name="bResumen">Determina si se tratará de un resumen o no, en cuyo caso saldrán todos los datos</param>
    ''' <param name="iTipoCodigo">Nos informa de que tipo de código estamos buscando, Identificador oficial o codigo de eje</param>
    ''' <param name="sResultado">Estado o resultado</param>
    ''' <returns>Texto en formato XML con la información requerida,</returns>
    Public Function GetInfoTrabajoProfesional(ByVal sCodigo As String, _
                                               ByVal bResumen As Boolean, _
                                               ByVal iTipoCodigo As TiposCodigos, _
                                               ByRef sResultado As String) As String
        Try
            ' Delegates to the overload with -1 as the second argument. sResultado is ByRef,
            ' so whatever the overload sets reaches the caller.
            Return GetInfoTrabajoProfesional(sCodigo, -1, bResumen, iTipoCodigo, sResultado)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

#End Region



#End Region


End Class

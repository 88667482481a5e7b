Imports System.Transactions
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources
Imports Generic.Security
Imports Generic.Security.Constants
Imports Generic.Security.Principal
Imports Generic.ServiceComponents
Imports Generic.Reports
Imports System.Web
Imports System.Web.HttpContext
Imports System.Math
Imports System.Drawing

Imports Genericas = Generic.Constants

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable


#Region "Código referente a Estructura Documental"

#Region "Métodos Globales"

#Region "Privados"

    ''' <summary>
    ''' Marca las estructuras como que pueden verse en la última entrega de un expediente
    ''' </summary>
    ''' <param name="dbtrans">Transacción en curso</param>
    ''' <param name="iIdExpediente">Expediente</param>
    ''' <param name="iIdDocumento">Documento</param>
    ''' <param name="dtFechaVisado">Fecha de visado</param>
    ''' <param name="iIdUltimaEntrega">Identificador de la última entrega</param>
    ''' <param name="dSetEstructura">Cojunto de datos con estructura y archivos a marcar</param>
    ''' <param name="sUsuario">Funcionario en curso</param>
    ''' <remarks>Método creado para un requerimiento con urgencia</remarks>
    ''' <history>
    ''' 07/05/2009  TAREA paquete visado
    ''' 15/02/2010  MODIFICADO GERARQ. DOCUMENTAL
    ''' </history>
    Private Sub MarcarEstructurasDeUltimaEntrega(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                 ByVal dtFechaVisado As Date, ByVal iIdUltimaEntrega As Integer, ByVal dSetEstructura As DataSet, _
                                                 ByVal sUsuario As String)

        Dim i As Integer
        Dim estructuraDocumental As New EstructuraDocumental
        Dim dbcmd As IDbCommand
        Dim dsetEstructura2 As New DataSet

        Try
            ' All writes in this method are bound to dbtrans. The first insert, the update of
            ' the last delivery and the updates of its folders and files therefore commit or
            ' roll back together.
            dbcmd = ConsultasEstructuras.dbCmdInsertMarcadoDeEstructurasEnUltimaEntrega(iIdExpediente, iIdDocumento, dtFechaVisado, sUsuario)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

            dbcmd = ConsultasEstructuras.dbCmdUpdateMarcadoDeEstructurasEnUltimaEntrega(iIdUltimaEntrega, 1, sUsuario)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

            'Buscamos los archivos y carpetas de la estructura con idUltimaEntrega = 0, y actualizamos a 1
            dbcmd = ConsultasEstructuras.dbCmdSelectEstructurasHijas(iIdUltimaEntrega, True)
            ' Binding the read to dbtrans keeps it on the same transaction as the writes
            ' above.
            If dbtrans IsNot Nothing Then dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsetEstructura2, "Carpetas")
            ' Each child structure returned gets its own update. An empty result leaves only
            ' the delivery itself marked.
            For i = 0 To dsetEstructura2.Tables("Carpetas").Rows.Count - 1
                dbcmd = ConsultasEstructuras.dbCmdUpdateMarcadoDeEstructurasEnUltimaEntrega(dsetEstructura2.Tables("Carpetas").Rows(i)("id_estructura"), 1, sUsuario)
                dbcmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbcmd)
            Next

            'Faltaba marcar los archivos (Referidos en dSetEstructura)
            For i = 0 To dSetEstructura.Tables("Archivos").Rows.Count - 1
                ' Files come from the caller's dataset rather than from the query.
                ' dSetEstructura must therefore contain an "Archivos" table with an
                ' id_estructura column.
                dbcmd = ConsultasEstructuras.dbCmdUpdateMarcadoDeEstructurasEnUltimaEntrega(dSetEstructura.Tables("Archivos").Rows(i)("id_estructura"), 1, sUsuario)
                dbcmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbcmd)
            Next

        Catch ex As BusinessException
            ' This error pattern is used throughout. A BusinessException is logged and
            ' rethrown, and a LogSavedException passes through unlogged. Any other exception
            ' is logged and replaced by a new LogSavedException, so callers only see these two
            ' types.
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            estructuraDocumental = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Elimina el marcado de ultima entrega para las estructuras del documento 
    ''' </summary>
    ''' <param name="dbtrans">Transacción en curso</param>
    ''' <param name="iIdExpediente">Expediente</param>
    ''' <param name="iIdDocumento">Documento</param>
    ''' <remarks>Método creado para un requerimiento con urgencia</remarks>
    ''' <history>
    ''' 07/05/2009  TAREA paquete visado
    ''' 15/02/2010  MODIFICADO GERARQ. DOCUMENTAL
    ''' </history>
    Private Sub EliminarMarcadoDeEstructurasEnUltimaEntrega(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        Dim i As Integer
        Dim estructuraDocumental As New EstructuraDocumental
        Dim dbcmd As IDbCommand
        Dim dsetEstructura2 As New DataSet

        Try
            ' Removes the marking for the whole document in one statement inside dbtrans.
            dbcmd = ConsultasEstructuras.dbCmdDeleteMarcadoDeEstructurasEnUltimaEntrega(iIdExpediente, iIdDocumento)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmd)
        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            estructuraDocumental = Nothing
        End Try
    End Sub

#End Region

#End Region

#End Region

#Region "Código referente a proteccion logica y CVE"

#Region "Métodos privados"

    ''' <summary>
    ''' Almacena el cve de los archivos protegidos lógicamente
    ''' </summary>
    ''' <param name="dbtrans">transacción en curso (activa)</param>
    ''' <param name="dSetEstructura">Set de datos con la estructura cuyos archivos protegidos se van a persistir</param>
    ''' <param name="oAuditValues">valores de auditoría</param>
    ''' <remarks></remarks>
    ''' <history>
    '''     07/10/2014      Creado
    ''' </history>
    Private Sub GuardarCVEEstructura(ByVal dbtrans As IDbTransaction, ByRef dSetEstructura As DataSet, oAuditValues() As Object)

        Dim oEstruc As New EstructuraDocumental
        Dim dbCmd As IDbCommand
        Try
            ' One insert runs per row of "Archivos", and each row must carry Id_Archivo, CVE
            ' and FechaCVE. An empty table inserts nothing. A failure on any row ends the loop
            ' and leaves rollback of earlier inserts to whoever owns dbtrans.
            For Each dtrwArchivo As DataRow In dSetEstructura.Tables("Archivos").Rows
                dbCmd = ConsultasEstructuras.dbCmdInsertArchivosCVE(dtrwArchivo("Id_Archivo"), dtrwArchivo("CVE"), dtrwArchivo("FechaCVE"), oAuditValues)
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Next

        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oEstruc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Almacena la proteccion logica y cve del archivo
    ''' </summary>
    ''' <param name="dbtrans">transacción en curso (activa)</param>
    ''' <param name="dSetEstructura">Set de datos con la estructura cuyos archivos protegidos se van a persistir</param>
    ''' <param name="oAuditValues">valores de auditoría</param>
    ''' <remarks> </remarks>
    ''' <history>
    '''     07/10/2014      Creado
    ''' </history>
    Private Sub GuardarProteccionYCVEEstructura(ByVal dbtrans As IDbTransaction, ByRef dSetEstructura As DataSet, oAuditValues() As Object)

        Dim oEstruc As New EstructuraDocumental
        Dim dbCmd As IDbCommand

        Try
            For Each dtrwArchivo As DataRow In dSetEstructura.Tables("Archivos").Rows
                ' Same as GuardarCVEEstructura, plus the hashproteccion column, which every
                ' row must carry.
                dbCmd = ConsultasEstructuras.dbCmdInsertArchivosCVEyProteccion(dtrwArchivo("Id_Archivo"), dtrwArchivo("CVE"), dtrwArchivo("FechaCVE"), dtrwArchivo("hashproteccion"), oAuditValues)
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Next

        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oEstruc = Nothing
        End Try
    End Sub

#End Region

#Region "Métodos públicos"

    ''' <summary>
    ''' Genera los códigos de verificación única de los archivos a visar y los inserta
    ''' </summary>
    ''' <param name="dbTrans">transacción en curso</param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="oAuditValues"></param>
    ''' <remarks></remarks>
    ''' <history>
    '''     19/12/2014      Creado
    ''' </history>
    Public Sub GenerarYPersistirCveArchivosAVisar(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                    ByVal iIdDocumento As Integer, ByVal oAuditValues() As Object)
        Dim oSetEstruc As DataSet
        Dim oEstruc As EstructuraDocumental
        Dim oPdf As PdfManager

        Try
            oEstruc = New EstructuraDocumental
            oSetEstruc = oEstruc.DameEstructuraAVisar(dbTrans, iIdExpediente, iIdDocumento)

            ' DataSet table lookup by name is case-insensitive when no two tables differ only
            ' by case, so "archivos" finds the "Archivos" table used later. Nothing is
            ' generated or stored when the structure is missing, has no tables or has no file
            ' rows.
            If Not oSetEstruc Is Nothing AndAlso oSetEstruc.Tables.Count > 0 AndAlso Not oSetEstruc.Tables("archivos") Is Nothing AndAlso oSetEstruc.Tables("archivos").Rows.Count > 0 Then
                oPdf = New PdfManager()
                'ponemos el flag a 2 para generar el CVE de los archivos a guardar
                oPdf.InsertarCVE(oSetEstruc, 2, oAuditValues)
                ' GuardarCVEEstructura reads CVE and FechaCVE from these rows, so it must run
                ' after InsertarCVE. Its inserts join dbTrans, which the caller commits or
                ' rolls back.
                GuardarCVEEstructura(dbTrans, oSetEstruc, oAuditValues)
            End If
        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oEstruc = Nothing
            oPdf = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Genera los códigos de verificación única de los archivos a visar y los inserta
    ''' </summary>
    ''' <param name="dbTrans">transacción en curso</param>
    ''' <param name="iIdArchivo">Archivo para el que se persisten el CVE</param>
    ''' <param name="oAuditValues"></param>
    ''' <remarks></remarks>
    ''' <history>
    '''     19/12/2014      Creado
    ''' </history>
    Public Sub GenerarYPersistirCveArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer, ByVal oAuditValues() As Object)
        Dim oSetEstruc As DataSet
        Dim oPdf As PdfManager

        Try
            oSetEstruc = New DataSet()
            oSetEstruc.Tables.Add("Archivos")
            ' Columns added by name only are of type String, so an id of 42 is held as "42".
            ' The table name "Archivos" and the Id_Archivo column match what
            ' GuardarCVEEstructura reads.
            oSetEstruc.Tables(0).Columns.Add("Id_Archivo")
            oSetEstruc.Tables(0).Columns.Add("Fecha_Final")

            Dim dtRow As DataRow = oSetEstruc.Tables(0).NewRow
            dtRow("Id_Archivo") = iIdArchivo
            ' Fecha_Final is left null for this single file.
            dtRow("Fecha_Final") = DBNull.Value
            oSetEstruc.Tables(0).Rows.Add(dtRow)

            oPdf = New PdfManager
            'ponemos el flag a 2 para generar el CVE de los archivos a guardar
            oPdf.InsertarCVE(oSetEstruc, 2, oAuditValues)
            ' Same order as in GenerarYPersistirCveArchivosAVisar: the code is generated into
            ' the row first, then persisted.
            GuardarCVEEstructura(dbTrans, oSetEstruc, oAuditValues)
        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oPdf = Nothing
        End Try
    End Sub

#End Region


    Public Function DameInfoColaRetirado(ByVal iIdDelegacion As Number, ByVal sdtFechaEntradaInicial As String, ByVal sdtFechaEntradaFinal As String)

        Dim oDsetCola As DataSet
        Try
            oDsetCola = New DataSet()
            ' Copy is required because a DataTable can belong to only one DataSet. Adding the
            ' table while the source DataSet still owns it throws ArgumentException. Only the
            ' first table of the result is returned.
            Dim DTableResultado As DataTable = DameDocumentosPendientesRetirar(iIdDelegacion, sdtFechaEntradaInicial, sdtFechaEntradaFinal).Tables(0).Copy
            oDsetCola.Tables.Add(DTableResultado)
            Return oDsetCola
        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oDsetCola = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Anula los archivos CVE del documento
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="sMotivoRevocacion"></param>
    ''' <param name="iTipoAnulacion"></param>
    ''' <param name="iIdArchivoAsociado"></param>
    ''' <param name="oAuditValues"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 18/12/2014     CREADO LANZADERAS
    ''' </history>
    Private Sub AnularArchivosCVE(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                 ByVal sMotivoRevocacion As String, ByVal iTipoAnulacion As ComponentesDeServidor.Constantes.TiposAnulacionArchivoCVE, _
                                 ByVal iIdArchivoAsociado As Integer, ByVal oAuditValues As Object)
        Dim oDbCmd As IDbCommand
        Dim oDset As DataSet
        Dim dtrwArchivoOriginal As DataRow
        Try
            oDset = New DataSet

            ' No transaction is set on these commands, so each insert and the delete commit on
            ' their own.
            oDbCmd = ConsultasEstructuras.dbCmdSelectArchivosCVE(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(oDbCmd, oDset, "Archivos")

            If oDset IsNot Nothing AndAlso oDset.Tables.Count > 0 Then
                For Each dtrwArchivoOriginal In oDset.Tables("Archivos").Rows
                    ' OrElse stops evaluation when the value is DBNull, so the "= 0"
                    ' comparison never runs on a null. Rows with a non-zero value are not
                    ' copied to the annex table.
                    If dtrwArchivoOriginal("importada_version_procedencia") Is DBNull.Value OrElse dtrwArchivoOriginal("importada_version_procedencia") = 0 Then
                        oDbCmd = ConsultasEstructuras.dbCmdInsertArchivosCVEEnTablaAnexa(dtrwArchivoOriginal("Id_Archivo"), _
                                                                                     IIf(dtrwArchivoOriginal("Proteccion") Is DBNull.Value, "", dtrwArchivoOriginal("Proteccion")), _
                                                                                     dtrwArchivoOriginal("CVE"), dtrwArchivoOriginal("Fecha_CVE"), Now, sMotivoRevocacion, iTipoAnulacion, iIdArchivoAsociado, oAuditValues)
                        Database.Item("DBCentral").ExecuteQuery(oDbCmd)
                    End If
                Next

                ' Only Retirada removes the live CVE rows here. Other annulment types leave
                ' them in place after copying them to the annex table.
                If iTipoAnulacion = ComponentesDeServidor.Constantes.TiposAnulacionArchivoCVE.Retirada Then
                    ' With no rows there is nothing to delete.
                    If oDset.Tables("Archivos").Rows.Count > 0 Then
                        ' Only the rows copied to the annex table above (those not imported)
                        ' are deleted.
                        Dim dtArchivosNoImportados As DataTable = oDset.Tables("Archivos").Clone()
                        For Each dtrwArchivo As DataRow In oDset.Tables("Archivos").Rows
                            If dtrwArchivo("importada_version_procedencia") Is DBNull.Value OrElse dtrwArchivo("importada_version_procedencia") = 0 Then
                                dtArchivosNoImportados.ImportRow(dtrwArchivo)
                            End If
                        Next
                        If dtArchivosNoImportados.Rows.Count > 0 Then
                            oDbCmd = ConsultasEstructuras.dbCmdDeleteArchivosCVE(dtArchivosNoImportados)
                            Database.Item("DBCentral").ExecuteQuery(oDbCmd)
                        End If
                    End If
                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' Anula el archivo
    ''' </summary>
    ''' <param name="iIdArchivo"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 18/12/2014     CREADO LANZADERAS
    ''' </history>
    Public Sub AnularArchivoCVE(ByVal iIdArchivo As Integer, ByVal sMotivoRevocacion As String, _
                                ByVal iTipoAnulacion As ComponentesDeServidor.Constantes.TiposAnulacionArchivoCVE, ByVal iIdArchivoAsociado As Integer, _
                                ByVal sCVENuevo As String, ByVal dFechaCVENuevo As Date, ByVal oAuditValues As Object)
        Try
            ' Passes Nothing as the transaction, so the archive insert and the delete each run
            ' without an enclosing transaction.
            AnularArchivoCVE(Nothing, iIdArchivo, sMotivoRevocacion, iTipoAnulacion, iIdArchivoAsociado, sCVENuevo, dFechaCVENuevo, oAuditValues)

        Catch lse As LogSavedException
            Throw lse

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

    ''' <summary>
    ''' Anula el archivo en transacción
    ''' </summary>
    ''' <param name="dbTrans"></param>
    ''' <param name="iIdArchivo"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 18/12/2014     CREADO LANZADERAS
    ''' </history>
    Public Sub AnularArchivoCVE(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer, ByVal sMotivoRevocacion As String, _
                                ByVal iTipoAnulacion As ComponentesDeServidor.Constantes.TiposAnulacionArchivoCVE, ByVal iIdArchivoAsociado As Integer, _
                                ByVal sCVENuevo As String, ByVal dFechaCVENuevo As Date, ByVal oAuditValues As Object)
        Dim oDbCmd As IDbCommand
        Dim oDset As DataSet
        Dim dtrwArchivoOriginal As DataRow
        Try
            oDset = New DataSet

            oDbCmd = ConsultasEstructuras.dbCmdSelectArchivoCVE(iIdArchivo)
            Database.Item("DBCentral").GetDataSetFromQuery(oDbCmd, oDset, "Archivos")

            ' Only the first returned row is used. When the file has no CVE row, nothing is
            ' archived or deleted and the call returns without error.
            If Not oDset Is Nothing AndAlso oDset.Tables("Archivos").Rows.Count > 0 Then
                dtrwArchivoOriginal = oDset.Tables("Archivos").Rows(0)

                ' Null Proteccion, CVE and Fecha_CVE are replaced by fixed fallbacks so the
                ' annex insert always receives values. This insert must come before the delete
                ' below, because it copies the row being removed.
                oDbCmd = ConsultasEstructuras.dbCmdInsertArchivosCVEEnTablaAnexa(dtrwArchivoOriginal("Id_Archivo"), _
                                                                                 IIf(dtrwArchivoOriginal("Proteccion") Is DBNull.Value, "", dtrwArchivoOriginal("Proteccion")), _
                                                                                 IIf(dtrwArchivoOriginal("CVE") Is DBNull.Value, "", dtrwArchivoOriginal("CVE")), _
                                                                                 IIf(dtrwArchivoOriginal("Fecha_CVE") Is DBNull.Value, "01/01/1900", dtrwArchivoOriginal("Fecha_CVE")), _
                                                                                 Now, sMotivoRevocacion, iTipoAnulacion, iIdArchivoAsociado, oAuditValues)
                oDbCmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(oDbCmd)

                ' Retirada, Reemplazada and Rectificada remove the live CVE row after it was
                ' copied to the annex table above. Any other type keeps it, so the file keeps
                ' its current code.
                Select Case iTipoAnulacion
                    Case ComponentesDeServidor.Constantes.TiposAnulacionArchivoCVE.Retirada, ComponentesDeServidor.Constantes.TiposAnulacionArchivoCVE.Reemplazada, ComponentesDeServidor.Constantes.TiposAnulacionArchivoCVE.Rectificada
                        oDbCmd = ConsultasEstructuras.dbCmdDeleteArchivosCVE(oDset.Tables("Archivos"))
                        oDbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(oDbCmd)
                End Select

            End If

        Catch lse As LogSavedException
            Throw lse

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

#End Region

#Region "Código referente a Observaciones de Documentos"

    ''' <summary>
    ''' Devuelve las observaciones de documentos que tienen fecha de inicio y fin menor que la pasada como 
    ''' parametro
    ''' </summary>
    ''' <param name="dtFechaInicio"></param>
    ''' <param name="dtFechaFin"></param>
    ''' <returns> </returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 5/07/2011               Creado para tarea nueva relacionada con Ticket 30522
    ''' </history>
    Public Function GetDocumentosObservacionesPendientesRevisar(ByVal dtFechaInicio As Date, ByVal dtFechaFin As Date) As DataSet

        Dim dbcmd As IDbCommand = Nothing
        Dim dset As DataSet
        Try
            dset = New DataSet
            dbcmd = ConsultasEstructuras.dbCmdSelectDocumentosObservacionesPendientesRevisar(dtFechaInicio, dtFechaFin)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dset, "ObservacionesPendientes")

            Return dset
        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            ' Disposing the command does not affect the DataSet already filled from it.
            If dbcmd IsNot Nothing Then dbcmd.Dispose()
            ' Return has already evaluated dset, so clearing the variable here does not affect
            ' the DataSet handed to the caller.
            dset = Nothing
        End Try
    End Function

    Public Function GetDocumentoObservaciones(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructura As Integer) As DataSet
        Try
            ' Defaults bModoVisadoUrgente to False.
            Return GetDocumentoObservaciones(iIdExpediente, iIdDocumento, iIdEstructura, False)
        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Devuelve las observaciones de un documento en un expediente concreto
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="iIdEstructura"></param>
    ''' <returns>Dataset con información de observaciones (con campos: Id_observacion, Observacion, etc.) </returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 4/07/2011               Creado para tarea nueva relacionada con Ticket 30522
    ''' 23/09/2013              Añado modo visado urgente
    ''' </history>
    Public Function GetDocumentoObservaciones(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructura As Integer, ByVal bModoVisadoUrgente As Boolean) As DataSet

        Dim dbcmd As IDbCommand = Nothing
        Dim dset As DataSet
        Try
            dset = New DataSet

            ' Devuelve las observaciones vivas en el documento/estructura dados, ordenadas por fecha (la última primero)
            dbcmd = ConsultasEstructuras.dbCmdSelectDocumentoObservaciones(iIdExpediente, iIdDocumento, iIdEstructura, bModoVisadoUrgente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dset, "ObservacionesDocumento")
            ' Añadimos las incidencias relativas al documento, referidas no a una estructura del documento concreta...
            ' (tal como se hace en GetInfoAvisoDevolverDoc y DameInformacionDocumento en el módulo:
            ' SolteVan.ComponentesDeServidor.Avisos.ControlAvisos
            dbcmd = Consultas.dbCmdSelectIncidenciasDocumento(iIdExpediente, iIdDocumento, 2) ' Tipo Devolución de incidencia
            ' Incidencias of type 2 are added to the same DataSet under their own table name.
            ' They refer to the document as a whole, not to one structure.
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dset, "Incidencias")

            ' Si existe observación, obtenemos su id_observacion para pasarselo a la select de motivos
            If dset.Tables("ObservacionesDocumento").Rows.Count > 0 Then
                ' Añadimos los motivos de la ultima observacion obtenida
                dbcmd = ConsultasEstructuras.dbCmdSelectDocumentoObservacionesMotivos(dset.Tables("ObservacionesDocumento").Rows(0)("id_observacion"), bModoVisadoUrgente)
                ' Row 0 is the most recent observation given the query order, so only its
                ' motives are loaded.
                Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dset, "ObservacionesDocumentoMotivos")
            Else
                ' With no observations, id 0 is queried so the "ObservacionesDocumentoMotivos"
                ' table still exists in the result. Callers can rely on all three tables being
                ' present.
                dbcmd = ConsultasEstructuras.dbCmdSelectDocumentoObservacionesMotivos(0, bModoVisadoUrgente)
                Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dset, "ObservacionesDocumentoMotivos")
            End If

            Return dset
        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            If dbcmd IsNot Nothing Then dbcmd.Dispose()
            dset = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserta una observacion de documento
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="iIdEstructura"></param>
    ''' <param name="sObservacion1"></param>
    ''' <param name="sObservacion2"></param>
    ''' <param name="dTableMotivos"></param>
    ''' <param name="oAuditValues"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 4/07/2011               Creado para tarea nueva relacionada con Ticket 30522
    ''' </history>
    Public Function InsertarDocumentoObservacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructura As Integer, ByVal sObservacion1 As String, _
                                                 ByVal sObservacion2 As String, ByVal dTableMotivos As DataTable, ByVal oAuditValues() As Object) As Integer

        Dim dbcmd As IDbCommand = Nothing
        Dim IdObservacion As Integer

        Try

            Try
                IdObservacion = Database.Item("DBCentral").Sequences.GetNextSequence(ComponentesDeServidor.Constantes.Secuencias.Id_DocumentoObservacion.ToString)
            Catch ex As Exception
                ' Si falla (porque no está inicializada la secuencia) la inicializamos
                Database.Item("DBCentral").Sequences.InitializeSequence(ComponentesDeServidor.Constantes.Secuencias.Id_DocumentoObservacion.ToString)
                ' If the retry also fails, the outer handler logs the error and throws
                ' LogSavedException.
                IdObservacion = Database.Item("DBCentral").Sequences.GetNextSequence(ComponentesDeServidor.Constantes.Secuencias.Id_DocumentoObservacion.ToString)
            End Try

            ' These inserts run without a transaction. A failure while inserting motives
            ' leaves the observation and any earlier motives stored.
            dbcmd = ConsultasEstructuras.dbCmdInsertDocumentoObservacion(IdObservacion, iIdExpediente, iIdDocumento, iIdEstructura, _
                                                                         sObservacion1, sObservacion2, oAuditValues)
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

            'Añadimos los motivos marcados de la observacion
            For Each motivos As DataRow In dTableMotivos.Rows
                ' Only rows whose Valor converts to True are stored. A DBNull Valor makes
                ' CBool throw, which ends as LogSavedException.
                If CBool(motivos("Valor")) Then
                    dbcmd = ConsultasEstructuras.dbCmdInsertDocumentoObservacionMotivos(IdObservacion, motivos("id_motivo"), _
                                                                                        iIdExpediente, iIdDocumento, iIdEstructura, oAuditValues)
                    Database.Item("DBCentral").ExecuteQuery(dbcmd)
                End If

            Next

        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            If dbcmd IsNot Nothing Then dbcmd.Dispose()
        End Try
        ' Reached only when no exception was thrown; returns the new observation id.
        Return IdObservacion
    End Function

#End Region

End Class

' Gives callers one set of operations on a document structure. It resolves the structure's base
' directories, copies files between that base and a configured web temporary directory, inserts
' file records, and manages temporary phase folders. Most public methods forward to
' m_oEstructuraDocBBDD (database side) or m_oEstructuraDocFich (file side). Some build commands
' from ConsultasEstructuras or Consultas and run them directly on the "DBCentral" database. Every
' relative path is joined through CombinaRutaEnBase, which rejects results that land outside the
' base. The class also handles copy events raised by m_oEstructuraDocBBDD and turns them into file
' copies.
Imports System.IO
Imports Generic.Databases
Imports System.Web
Imports Generic.Log
Imports Log = Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.IOUtils
Imports Generic.Resources.LanguagesClass


Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject


    'Datos BBDD


#Region ""

#End Region

#Region "ESTRUCTURA DIRECTORIOS FICHEROS"

    ''' <summary>
    ''' Returns the file side's DirectorioBase as is; every structure-relative copy and existence
    ''' check in this class joins its relative paths onto this value.
    ''' </summary>
    Public Function DameRutaBaseEstructuraDocumental() As String
        Try

            Return m_oEstructuraDocFich.DirectorioBase

        Catch ex As LogSavedException
            ' A LogSavedException means the error is already in the log, so it passes up without
            ' being logged a second time; every method here repeats this pattern.
            Throw ex
        Catch ex As Exception
            ' Any other exception is written to the log file here and replaced by a bare
            ' LogSavedException, so callers only ever catch that type and the details live only in
            ' the log.
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function DameRutaBaseEstructuraDocumentalAlmacenActual() As String
        Try

            Dim sRutaBase As String = m_oEstructuraDocFich.DirectorioBase

            ' The value returned is the one from DameRutaAbsolutaAlmacenActual; the DirectorioBase
            ' read above is replaced before the Return.
            sRutaBase = DameRutaAbsolutaAlmacenActual()

            Return sRutaBase
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Inserts the file record without a caller transaction and returns the Integer produced by the
    ''' database layer.
    ''' </summary>
    Public Function InsertarArchivo(ByVal iIdEstructura As Integer, ByVal sRuta As String, ByVal iEstadoInformatico As Integer, ByVal iIdTipoArchivo As Number, ByVal iIdEstatusVerificado As Number, ByVal iIdEntradaArchivo As Number, ByVal iIdFormato As Number, ByVal sUsuarioValidacion As String, ByVal oFechaValidacion As Object, ByVal iIdElementoFirmado As Number, ByVal oAuditValues As Object()) As Integer
        Try

            Return m_oEstructuraDocBBDD.InsertarArchivo(iIdEstructura, sRuta, iEstadoInformatico, iIdTipoArchivo, iIdEstatusVerificado, iIdEntradaArchivo, iIdFormato, sUsuarioValidacion, oFechaValidacion, iIdElementoFirmado, oAuditValues)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same insert, but inside the caller's transaction; this method never commits or rolls back,
    ''' so the caller owns the outcome of dbtrans.
    ''' </summary>
    Public Function InsertarArchivo(ByVal dbtrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal sRuta As String, ByVal iEstadoInformatico As Integer, ByVal iIdTipoArchivo As Number, ByVal iIdEstatusVerificado As Number, ByVal iIdEntradaArchivo As Number, ByVal iIdFormato As Number, ByVal sUsuarioValidacion As String, ByVal oFechaValidacion As Object, ByVal iIdElementoFirmado As Number, ByVal oAuditValues As Object()) As Integer
        Try

            Return m_oEstructuraDocBBDD.InsertarArchivo(dbtrans, iIdEstructura, sRuta, iEstadoInformatico, iIdTipoArchivo, iIdEstatusVerificado, iIdEntradaArchivo, iIdFormato, sUsuarioValidacion, oFechaValidacion, iIdElementoFirmado, oAuditValues)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Variant where the caller supplies the file id and passes the transaction last; commit and
    ''' rollback stay with the caller.
    ''' </summary>
    Public Function InsertarArchivoEnTransaccion(ByVal iIdArchivo As Integer, ByVal iIdEstructura As Integer, ByVal sRuta As String, ByVal iEstadoInformatico As Integer, ByVal iIdTipoArchivo As Number, _
                                      ByVal iIdEstatusVerificado As Number, ByVal iIdEntradaArchivo As Number, _
                                      ByVal iIdFormato As Number, ByVal sUsuarioValidacion As String, _
                                      ByVal oFechaValidacion As Object, ByVal iIdElementoFirmado As Number, _
                                      ByVal oAuditValues As Object(), ByVal dbTrans As IDbTransaction) As Integer
        Try

            Return m_oEstructuraDocBBDD.InsertarArchivoEnTransaccion(iIdArchivo, iIdEstructura, sRuta, iEstadoInformatico, iIdTipoArchivo, iIdEstatusVerificado, iIdEntradaArchivo, iIdFormato, sUsuarioValidacion, oFechaValidacion, iIdElementoFirmado, oAuditValues, dbTrans)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Sub EliminarArchivo(ByVal sRutaArchivo As String)
        Try

            ' The path goes to the file side exactly as given, without CombinaRutaEnBase, so no
            ' base-directory check applies here.
            m_oEstructuraDocFich.EliminarArchivo(sRutaArchivo)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Moves a file from the web temporary directory into the structure, keeping the same relative
    ''' path on both sides.
    ''' </summary>
    Public Sub CopiarArchivoDeCEWebDirectorioTemporalAEstructuraDocumental(ByVal sRutaRelativa As String)
        Try

            Dim sRutaBaseEstructuraDocumental As String
            Dim sRutaBaseWebCeDirectorioTemp As String

            sRutaBaseEstructuraDocumental = DameRutaBaseEstructuraDocumental()

            ' The temporary base is resolved from the configuration entry named by
            ' KEY_DIRECTORIO_CE_WEB_TEMP.
            sRutaBaseWebCeDirectorioTemp = GetAbsoluteDirectoryFromRelativePathInConfig(KEY_DIRECTORIO_CE_WEB_TEMP)

            ' Example: base "D:\ED", temporary base "D:\Web\Temp" and relative path "exp1\doc.pdf"
            ' copy "D:\Web\Temp\exp1\doc.pdf" to "D:\ED\exp1\doc.pdf".
            m_oEstructuraDocFich.CopiarArchivo(CombinaRutaEnBase(sRutaBaseWebCeDirectorioTemp, sRutaRelativa), CombinaRutaEnBase(sRutaBaseEstructuraDocumental, sRutaRelativa))

            ' Deletion runs only after the copy returned; if the copy throws, the temporary file
            ' is left in place.
            m_oEstructuraDocFich.EliminarArchivo(CombinaRutaEnBase(sRutaBaseWebCeDirectorioTemp, sRutaRelativa))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reverse direction of the method above: the structure file is copied into the temporary
    ''' directory and the original is kept.
    ''' </summary>
    Public Sub CopiarArchivoDeEstructuraDocumentalACEWebDirectorioTemporal(ByVal sRutaRelativa As String)
        Try

            Dim sRutaBaseEstructuraDocumental As String
            Dim sRutaBaseWebCeDirectorioTemp As String

            'Estructura Documental
            sRutaBaseEstructuraDocumental = DameRutaBaseEstructuraDocumental()

            'CE Web, Temporal
            sRutaBaseWebCeDirectorioTemp = GetAbsoluteDirectoryFromRelativePathInConfig(KEY_DIRECTORIO_CE_WEB_TEMP)

            m_oEstructuraDocFich.CopiarArchivo(CombinaRutaEnBase(sRutaBaseEstructuraDocumental, sRutaRelativa), CombinaRutaEnBase(sRutaBaseWebCeDirectorioTemp, sRutaRelativa))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Handles the CopiarArchivo event of m_oEstructuraDocBBDD; both paths arrive relative and are
    ''' joined to the structure base. Event handlers run inside the raising call, so an exception
    ''' here reaches the database-side code that raised the event.
    ''' </summary>
    Private Sub m_oEstructuraDocBBDD_CopiarArchivo(ByVal sRutaAntigua As String, ByVal sRutaNueva As String) Handles m_oEstructuraDocBBDD.CopiarArchivo
        Try

            Dim sRutaBase As String

            sRutaBase = DameRutaBaseEstructuraDocumental()


            ' Old and new paths share one base, so this copies within the structure; either path
            ' escaping the base throws before any copy.
            m_oEstructuraDocFich.CopiarArchivo(CombinaRutaEnBase(sRutaBase, sRutaAntigua), CombinaRutaEnBase(sRutaBase, sRutaNueva))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same as the handler above, but both paths are resolved against the base returned by
    ''' DameRutaBaseWebCeDirectorioArchivosTemporal.
    ''' </summary>
    Private Sub m_oEstructuraDocBBDD_CopiarArchivoDirectorioTemporalWebCE(ByVal sRutaAntigua As String, ByVal sRutaNueva As String) Handles m_oEstructuraDocBBDD.CopiarArchivoDirectorioTemporalWebCE
        Try

            Dim sRutaBase As String

            sRutaBase = DameRutaBaseWebCeDirectorioArchivosTemporal()


            m_oEstructuraDocFich.CopiarArchivo(CombinaRutaEnBase(sRutaBase, sRutaAntigua), CombinaRutaEnBase(sRutaBase, sRutaNueva))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' A relative path that climbs out of the base makes CombinaRutaEnBase throw
    ''' UnauthorizedAccessException; the catch below logs it and raises LogSavedException instead of
    ''' returning False.
    ''' </summary>
    Public Function ExisteArchivoEnEstructuraDocumental(ByVal sRutaRelativa As String) As Boolean
        Try

            Dim sRutaBaseEstructuraDocumental As String

            sRutaBaseEstructuraDocumental = DameRutaBaseEstructuraDocumental()

            ' File.Exists gives False both for a missing file and for one the process cannot
            ' access.
            Return File.Exists(CombinaRutaEnBase(sRutaBaseEstructuraDocumental, sRutaRelativa))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Copies one relative path to another under a single base: the structure base by default, or
    ''' the web temporary base when bDirectorioTemporalCeWeb is True.
    ''' </summary>
    Public Sub CopiarArchivoEnEstructuraDocumental(ByVal sRutaRelativaAntigua As String, ByVal sRutaRelativaNueva As String, Optional ByVal bDirectorioTemporalCeWeb As Boolean = False)
        Try

            Dim sRutaBaseEstructuraDocumental As String

            sRutaBaseEstructuraDocumental = DameRutaBaseEstructuraDocumental()

            If bDirectorioTemporalCeWeb Then

                ' When the flag is set, the structure base is replaced, so both the source and the
                ' target are read from the temporary base.
                sRutaBaseEstructuraDocumental = DameRutaBaseWebCeDirectorioArchivosTemporal()

            Else

            End If

            m_oEstructuraDocFich.CopiarArchivo(CombinaRutaEnBase(sRutaBaseEstructuraDocumental, sRutaRelativaAntigua), CombinaRutaEnBase(sRutaBaseEstructuraDocumental, sRutaRelativaNueva))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Joins base and relative path with a backslash, then normalises both with Path.GetFullPath so
    ''' that ".." segments are resolved before the containment test.
    ''' </summary>
    Private Function CombinaRutaEnBase(ByVal sRutaBase As String, ByVal sRutaRelativa As String) As String
        Dim sRuta As String = sRutaBase & "\" & sRutaRelativa
        ' The trailing backslash makes "D:\ED" not match "D:\ED2\a.pdf"; without it the prefix
        ' test would accept a sibling directory.
        Dim sBaseCompleta As String = Path.GetFullPath(sRutaBase & "\")
        Dim sRutaCompleta As String = Path.GetFullPath(sRuta)

        ' Example: base "D:\ED" and relative "..\Otro\a.pdf" normalise to "D:\Otro\a.pdf", which
        ' does not start with "D:\ED\", so the call throws. An empty relative path normalises to
        ' the base itself and passes.
        If Not sRutaCompleta.StartsWith(sBaseCompleta, StringComparison.OrdinalIgnoreCase) Then
            Throw New UnauthorizedAccessException("La ruta queda fuera del directorio base: " & sRutaRelativa)
        End If

        ' Returns the joined path, not the normalised one; the check above only decides whether it
        ' may be used.
        Return sRuta
    End Function
#End Region

#Region "ESTRUCTURA DOCUMENTAL POR FASES"

    Public Sub InsertarCarpetaFaseTemporalEnTransaccion(ByVal iIdfase As Integer, ByVal iIdEstructura As Integer, ByVal iIdEstructuraPadre As Integer, ByVal sDescripcion As String, ByVal iOrdinal As Integer, ByVal oAuditValues As Object(), ByVal dbTrans As IDbTransaction)
        Try

            ' Forwards with the caller's transaction and ids; nothing is committed here.
            m_oEstructuraDocBBDD.InsertarCarpetaFaseTemporalEnTransaccion(iIdfase, iIdEstructura, iIdEstructuraPadre, sDescripcion, iOrdinal, oAuditValues, dbTrans)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    Public Function InsertarCarpetaFaseTemporal(ByVal dbTrans As IDbTransaction, ByVal sDescripcion As String, ByVal sordinal As String, ByVal oAuditValues As Object()) As Integer
        Try

            ' The ordinal is passed as a String on this overload, while
            ' InsertarCarpetaFaseTemporalApartirdeEstructuraPadre passes an Integer.
            Return m_oEstructuraDocBBDD.InsertarCarpetaFaseTemporal(dbTrans, sDescripcion, sordinal, oAuditValues)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <returns>El estructural insertado</returns>
    Public Function InsertarCarpetaFaseTemporalEstructuraDocumental(ByVal dbTrans As IDbTransaction, ByVal iIdFase As Integer, ByVal iIdEstructuraPadre As Integer, ByVal oAuditValues As Object()) As Integer
        Try

            ' Returns the structure id produced by the database layer, inside the caller's
            ' transaction.
            Return m_oEstructuraDocBBDD.InsertarCarpetaFaseTemporalEstructuraDocumental(dbTrans, iIdFase, iIdEstructuraPadre, oAuditValues)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Owns its own transaction. It creates a phase folder, links it to the children of
    ''' iIdEstructuraPadre and commits. Either both writes persist or neither does.
    ''' </summary>
    Public Function InsertarCarpetaFaseTemporalApartirdeEstructuraPadre(ByVal iIdEstructuraPadre As Integer, ByVal sDescripcion As String, ByVal iordinal As Integer, ByVal oAuditValues As Object()) As Integer
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbConn As IDbConnection = Nothing

        Dim iIdEstructura As Integer
        Try
            'Estructura Documental
            dbTrans = m_oEstructuraDocBBDD.AbreTransaccion
            dbConn = dbTrans.Connection

            'Inserta estructura de FASES
            iIdEstructura = m_oEstructuraDocBBDD.InsertarCarpetaFaseTemporal(dbTrans, sDescripcion, iordinal, oAuditValues)

            'Inserta en la estructura temporal de fase
            m_oEstructuraDocBBDD.InsertarEnFaseTemporalEstructurasHijas(dbTrans, iIdEstructura, iIdEstructuraPadre, oAuditValues)


            'Commit
            m_oEstructuraDocBBDD.CommitTransaccion(dbTrans)

            Return iIdEstructura
        Catch ex As LogSavedException
            ' Rolls back before rethrowing; if AbreTransaccion itself failed, dbTrans is still
            ' Nothing and there is nothing to undo.
            If Not dbTrans Is Nothing Then Me.m_oEstructuraDocBBDD.RollbackTransaccion(dbTrans)

            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then Me.m_oEstructuraDocBBDD.RollbackTransaccion(dbTrans)

            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            ' Runs on success and failure alike; closing is skipped only when the transaction or
            ' its connection was never obtained.
            If Not dbTrans Is Nothing AndAlso Not dbConn Is Nothing Then Me.m_oEstructuraDocBBDD.CerrarTransaccion(dbTrans, dbConn)

        End Try

    End Function
    ''' <returns>El numero de estructura documental actualizada.</returns>
    Public Function ActualizarCarpetaFaseTemporal(ByVal dbTrans As IDbTransaction, ByVal iIdFase As Integer, ByVal sDescripcion As String, ByVal sOrdinal As String, ByVal dtFechaFinal As Date, ByVal oAuditValues As Object()) As Integer
        Try

            ' Forwards inside the caller's transaction; the returned Integer is whatever the
            ' database layer reports for the updated structure.
            Return m_oEstructuraDocBBDD.ActualizarCarpetaFaseTemporal(dbTrans, iIdFase, sDescripcion, sOrdinal, dtFechaFinal, oAuditValues)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Sub ActualizarOrdenEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal iOrden As Integer, ByVal oAuditValues As Object())
        Try

            ' Changes only the ordering value of one structure inside the caller's transaction.
            m_oEstructuraDocBBDD.ActualizarOrdenEstructura(dbTrans, iIdEstructura, iOrden, oAuditValues)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Function ActualizarIdFaseEnEstructuraDocumental(ByVal dbTrans As IDbTransaction, ByVal iIdFase As Number, ByVal iIdEstructura As Integer, ByVal oAuditValues As Object()) As Integer
        Try

            ' Takes the phase id as Number and forwards it unchanged with the structure id.
            Return m_oEstructuraDocBBDD.ActualizarIdFaseEnEstructuraDocumental(dbTrans, iIdFase, iIdEstructura, oAuditValues)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Chooses between activating and deleting by the sign of iIdFase: 12 goes to
    ''' ActualizarCarpetaFaseTemporal, while 0 or -3 go to BorrarCarpetaFaseTemporal.
    ''' </summary>
    Public Function BorrarCarpetaFaseTemporal(ByVal dbTrans As IDbTransaction, ByVal iIdFase As Integer, ByVal sDescripcion As String, ByVal sOrdinal As String, ByVal dtFechaFinal As Date, ByVal oAuditValues As Object()) As Integer
        Try
            Dim iIdEstructura As Integer

            If iIdFase > 0 Then
                '(Si iIdFase tiene un numero positivo, 
                'significa que es la estructura por defecto para una nueva fase y hay que activarla)
                'La actualiza para activar el ambito temporal y nombre personalizado
                iIdEstructura = m_oEstructuraDocBBDD.ActualizarCarpetaFaseTemporal(dbTrans, iIdFase, sDescripcion, sOrdinal, dtFechaFinal, oAuditValues)
            Else
                'La borra
                iIdEstructura = m_oEstructuraDocBBDD.BorrarCarpetaFaseTemporal(dbTrans, iIdFase, dtFechaFinal, oAuditValues)
            End If

            Return iIdEstructura
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Sets the end date on signature instances of the signed element linked to a file and serial
    ''' number, and returns the ExecuteQuery result from DBCentral.
    ''' </summary>
    Public Function ActualizarFechaFinalInstanciasNuevasFirmas(ByVal iIdArchivo As Integer, ByVal sNumeroSerie As String, ByVal oAuditvalues As Object()) As Integer
        Try
            Dim dbCmd As IDbCommand

            Dim sUpdateAuditValues As String = ""
            ' The audit SQL fragment is built only when audit columns exist; otherwise an empty
            ' string goes into the command.
            If Audit.IsAuditColumnsPresent Then
                'Translates from Array of strings to a sql string
                sUpdateAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditvalues)
            End If

            ' The signed element is looked up from the file id with Nothing as the transaction, so
            ' this lookup and the update below run outside any caller transaction.
            Dim iIdElementoFirmado As Integer = DameIdElementoFirmadoDeArchivo(Nothing, iIdArchivo)

            dbCmd = ConsultasEstructuras.dbCmdUpdateFechaFinalInstanciasNuevasFirmas(iIdElementoFirmado, sNumeroSerie, sUpdateAuditValues)

            'Ejecuta la query
            Return Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Reads one scalar for the signed element of the file and serial number. A Nothing scalar
    ''' gives Nothing, while a DBNull value fails the String conversion and ends as
    ''' LogSavedException.
    ''' </summary>
    Public Function DameFechaFinalInstanciasNuevasFirmas(ByVal iIdArchivo As Integer, ByVal sNumeroSerie As String) As String
        Try
            Dim dbCmd As IDbCommand

            Dim iIdElementoFirmado As Integer = DameIdElementoFirmadoDeArchivo(Nothing, iIdArchivo)

            dbCmd = ConsultasEstructuras.dbCmdSelectFechaFinalInstanciasNuevasFirmas(iIdElementoFirmado, sNumeroSerie)

            'Ejecuta la query
            Return CType(Database.Item("DBCentral").GetScalarFromQuery(dbCmd), String)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same lookup path as the end-date query, with the audit query instead.
    ''' </summary>
    Public Function DameAuditoriaInstanciasNuevasFirmas(ByVal iIdArchivo As Integer, ByVal sNumeroSerie As String) As String
        Try
            Dim dbCmd As IDbCommand

            Dim iIdElementoFirmado As Integer = DameIdElementoFirmadoDeArchivo(Nothing, iIdArchivo)

            dbCmd = ConsultasEstructuras.dbCmdSelectAuditoriaInstanciasNuevasFirmas(iIdElementoFirmado, sNumeroSerie)

            'Ejecuta la query
            Return CType(Database.Item("DBCentral").GetScalarFromQuery(dbCmd), String)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Overload that identifies rows by case file, document, delivery and serial number instead of
    ''' resolving a signed element from a file id.
    ''' </summary>
    Public Function ActualizarFechaFinalInstanciasNuevasFirmas(ByVal sExpediente As String, ByVal iIdDocumento As Integer, ByVal sEntrega As String, ByVal sNumeroSerie As String, ByVal oAuditvalues As Object()) As Integer
        Try
            Dim dbCmd As IDbCommand

            Dim sUpdateAuditValues As String = ""
            If Audit.IsAuditColumnsPresent Then
                'Translates from Array of strings to a sql string
                sUpdateAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditvalues)
            End If

            ' The same audit fragment rule applies: it is empty when no audit columns are present.
            dbCmd = ConsultasEstructuras.dbCmdUpdateFechaFinalInstanciasNuevasFirmas(sExpediente, iIdDocumento, sEntrega, sNumeroSerie, sUpdateAuditValues)

            'Ejecuta la query
            Return Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function ActualizarCarpetaFaseTemporalEstructuraDocumental(ByVal dbTrans As IDbTransaction, ByVal iIdFase As Integer, ByVal iIdEstructura As Integer, ByVal dtFechaFinal As Date, ByVal oAuditValues As Object()) As Integer
        Try

            ' Forwards the phase, structure and end date within the caller's transaction.
            Return m_oEstructuraDocBBDD.ActualizarCarpetaFaseTemporalEstructuraDocumental(dbTrans, iIdFase, iIdEstructura, dtFechaFinal, oAuditValues)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

    'Fin - Datos BBDD

#Region "DataSets"

#Region "Estado de tramitación (Sólo datos de Documento)"

    Public Function DameDatosExpediente(ByVal iIdExpediente As Integer, ByVal iIdioma As Generic.Resources.LanguagesClass.Languages) As DataSet
        Dim oDocumentoBTPlusWeb As Documento = New Documento
        Try

            ' Loads the case-file data set in the requested language.
            Dim ds As DataSet = m_oEstructuraDocBBDD.DameDatosExpediente(iIdExpediente, iIdioma)

            'Adaptación tipo de tramite anarquico

            'Se recupera la tabla de documentos
            Dim dtDocumentos As DataTable = ds.Tables.Item("Documentos")

            'Se le pasa la tabla de documentos directamente, ya que los documentos no se recuperan de proc, sino por replicación
            FormateaTituloDocumentoSegunTipoTramite(dtDocumentos)

            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumentoBTPlusWeb = Nothing
        End Try
    End Function

#Region "Minimos"

    Public Function DameDatosExpedienteMinimos(iIdExpediente As Integer, iIdioma As Generic.Resources.LanguagesClass.Languages) As DataSet
        Dim oDocumentoBTPlusWeb As Documento = New Documento

        Try

            ' Returns the minimal data set as loaded, with no title formatting.
            Dim ds As DataSet = m_oEstructuraDocBBDD.DameDatosExpedienteMinimos(iIdExpediente, iIdioma)

            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumentoBTPlusWeb = Nothing
        End Try

    End Function

#End Region

    Public Function DameDatosExpediente(ByVal iIdExpediente As Integer) As DataSet
        Dim oDocumentoBTPlusWeb As Documento = New Documento
        Try

            ' Overload without a language; unlike the language overload, it applies no title
            ' formatting.
            Dim ds As DataSet = m_oEstructuraDocBBDD.DameDatosExpediente(iIdExpediente)

            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumentoBTPlusWeb = Nothing
        End Try
    End Function

#End Region

    Public Function DameDatosDocumentosEnEstructuraDocumental(ByVal iIdExpediente As Integer) As DataSet
        Try

            ' Returns the database layer's data set for the case file unchanged.
            Dim ds As DataSet = m_oEstructuraDocBBDD.DameDatosDocumentosEnEstructuraDocumental(iIdExpediente)

            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Sub BorrarCarpeta(ByVal iIdExpediente As Integer, ByVal iIdCarpeta As Integer)
        Try

            Dim dbCmd As IDbCommand

            ' Builds the delete from Consultas and runs it straight on DBCentral with no
            ' transaction, so it commits on its own.
            dbCmd = Consultas.dbCmdDeleteCarpeta(iIdExpediente, iIdCarpeta)

            Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Recorre los documentos de la carpeta IdCarpeta, y revisa si cada uno declara compatibilidad en las declaraciones de sus colegiados firmantes.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificativo del expediente</param>
    ''' <param name="iIdDocumento">Identificativo del documento</param>                
    ''' <returns>Boolean de si el documento declara compatibilidad o no.</returns>
    Private Function CompruebaDeclaracionesCompatibilidadColegiadosFirmantesEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        ' The result comes from the first failing signer: it is True only if every row with Firma
        ' = 1 has a count above zero. No signer at all leaves the default False.
        Try

            Dim dbCom As IDbCommand
            Dim DsColegiados As DataSet
            Dim iCont As Integer
            Dim bDeclaraCompatibilidad As Boolean


            DsColegiados = New DataSet
            'Obtenemos los colegiados que son firmantes del documento
            dbCom = Consultas.dbCmdSelectColegiadosDeDocumento(iIdExpediente, iIdDocumento, True)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCom, DsColegiados, "Colegiados")
            ' The table is read as "colegiados"; DataSet table lookup falls back to a
            ' case-insensitive match, so this finds the table filled above.
            For iCont = 0 To DsColegiados.Tables("colegiados").Rows.Count - 1
                If DsColegiados.Tables("colegiados").Rows(iCont)("Firma") = 1 Then
                    ' Calls the three-argument overload for each signer; a positive count counts
                    ' as a declaration.
                    If CompruebaDeclaracionesCompatibilidadColegiadosFirmantesEnDocumento(iIdExpediente, iIdDocumento, CType(DsColegiados.Tables("colegiados").Rows(iCont)("id_colegiado"), Integer)) > 0 Then
                        bDeclaraCompatibilidad = True
                    Else
                        bDeclaraCompatibilidad = False
                        ' Example: signers with counts 2 then 0 set True, then False, and stop, so
                        ' a later signer cannot turn the result back to True.
                        Exit For
                    End If
                End If
            Next

            Return bDeclaraCompatibilidad

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class

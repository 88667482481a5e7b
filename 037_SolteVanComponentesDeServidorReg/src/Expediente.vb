' Builds codes for new case files and keeps each case file's update-tracking record in the
' "DBCentral" database. Most public methods are thin overloads that supply the entry date (Now),
' the transaction (Nothing) or the sequence flag, then hand off to one core method. Methods that
' take an IDbTransaction attach it to their command and leave commit and rollback to the caller.
' The overloads without one open a transaction on "DBCentral", commit it, roll it back on any
' error, and close the transaction and connection in Finally. Every method rethrows a
' LogSavedException untouched and turns any other exception into one after writing it to the log
' file, so a failure is logged once as it passes up through nested calls.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas
Imports SolteVan.ComponentesDeServidor
Imports System.Configuration
Imports Generic.WorkFlow
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Constantes"
    ''' <summary>
    ''' The code builders below pad with literal widths of 4 and 5 and read none of these constants,
    ''' so changing a constant alone does not change the codes they produce.
    ''' </summary>
    Public Const DIGITOS_DELANO_EN_EXP_CODIGO_ARCHIVO As Integer = 4
    Public Const DIGITOS_CONTADOR_EN_EXP_CODIGO_ARCHIVO As Integer = 5
    Public Const DIGITOS_CONTADOR_EN_EXP_CODIGO_ARCHIVO_FISICO As Integer = 4
    Public Const DIGITOS_DEL_EN_EXP_CODIGO_ARCHIVO As Integer = 2
    Public Const DIGITOS_ANO_EN_EXP_CODIGO_GENERAL As Integer = 2
    Public Const DIGITOS_CONTADOR_EN_EXP_CODIGO_GENERAL As Integer = 5

    Public Const VALOR_POR_DEFECTO_CLASE_ENCARGO As Integer = 1
    Public Const VALOR_POR_DEFECTO_TIPO_TRABAJO As Integer = 1
    Public Const VALOR_POR_DEFECTO_TARIFAS As Integer = 10
    Public Const VALOR_POR_DEFECTO_ESTADO As Integer = 1

    Private Const SECUENCIA_ENTIDADES_EXPEDIENTES As Integer = 3
    Private Const SECUENCIA_LIBRO_INCIDENCIAS As Integer = 17

    Private Const TIPOLOGIA_PRINCIPAL As Integer = 1

    Private Const ID_EXPEDIENTE_NUEVO As Integer = -1
    Private Const TextExpedienteBorrado As String = "Todos los ficheros y carpetas del expediente fueron borrados"

    Private Const TextErrorExpedienteBorrado As String = "Se produjo algún error en el borrado de ficheros y carpetas"

#Region "Constantes: Tablas"
    Public Const TABLA_EXPEDIENTE As String = "Expediente"
    Public Const TABLA_COLEGIADOS As String = "Colegiados"
    Public Const TABLA_ENCARGANTES As String = "Encargantes"
    Public Const TABLA_COLEGIADOS_ANTECEDENTE As String = "Colegiados_Antecedente"
    Public Const TABLA_ENCARGANTES_ANTECEDENTE As String = "Encargantes_Antecedente"
    Public Const TABLA_DOCUMENTOS As String = "Documentos"
    Public Const TABLA_ATRIBUTOS As String = "Atributos"
    Public Const TABLA_DIRECCIONES As String = "Direcciones"
    Public Const TABLA_CARPETAS As String = "Carpetas"
    Public Const TABLA_EXPEDIENTES_RELACIONADOS As String = "Expedientes_Relacionados"
    Public Const TABLA_FASES As String = "Fases"
#End Region

#Region "Constantes: Columnas Tabla Expedientes"
    Private Const NOMBRE As String = "Nombre"
    Private Const ID_ESTATUS As String = "Id_Estatus"
    Private Const ID_CLASE_ENCARGO As String = "Id_Clase_Encargo"
    Private Const ID_TRABAJO As String = "Id_Trabajo"
    Private Const ID_TARIFA As String = "Id_Tarifa"
    Private Const ID_EXPEDIENTE As String = "Id_Expediente"
    Private Const EXPEDIENTE_CODIGO As String = "Expediente_Codigo"
    Private Const FECHA_ENTRADA As String = "Fecha_Entrada"
    Private Const FECHA_CIERRE As String = "Fecha_Cierre"
    Private Const TITULO As String = "Titulo"
    Private Const OBSERVACIONES As String = "Observaciones"
    Private Const ID_TIPO_ENCARGANTE As String = "Id_Tipo_Encargante"
    Private Const ID_TIPOLOGIA As String = "Id_Tipologia"
    Private Const SECUENCIA_LIBRO_ORDENES As String = "Libro_Ordenes"
    Private Const TABLA_HISTORIAL_ENCARGANTES As String = "HISTO_Encargantes_Expediente"
    Private Const TABLA_HISTORIAL_COLEGIADOS As String = "HISTO_Colegiados_Expediente"
    Private Const ID_TIPO_DOMICILIO_UBICACION As Integer = 3

    Private Const ID_LOCALIDAD_DEFAULT As Integer = 50000
#End Region

#End Region
    Private TiposDocumentosOrdenadosFase() As Integer = New Integer() {23, 89, 19, 35, 39, 58, 59, 60, 61, 62, 77, 83, 84, 85}

    ''' <summary>
    ''' Gives an office code for an entry dated now, outside any transaction. It uses the last
    ''' stored code rather than a sequence, so no counter is advanced.
    ''' </summary>
    Public Function GetCodigoNuevoExpediente(ByVal iIdDelegacion As Integer) As String
        Try
            Dim sCodigo As String = GetCodigoArchivoNuevoExpediente(Nothing, Now, iIdDelegacion, False)
            Return sCodigo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same as above but inside the caller's transaction. bSecuencia chooses between advancing the
    ''' named sequence (True) and reading the last stored code (False).
    ''' </summary>
    Public Function GetCodigoNuevoExpediente(ByVal dbTrans As IDbTransaction, ByVal iIdDelegacion As Integer, ByVal bSecuencia As Boolean) As String
        Try
            Dim sCodigo As String = GetCodigoArchivoNuevoExpediente(dbTrans, Now, iIdDelegacion, bSecuencia)
            Return sCodigo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Always takes the sequence path, so each call advances the counter for that office and
    ''' two-digit year.
    ''' </summary>
    Public Function GetCodigoNuevoExpediente(ByVal dbTrans As IDbTransaction, ByVal iIdDelegacion As Integer) As String
        Try
            Return GetCodigoArchivoNuevoExpediente(dbTrans, Now, iIdDelegacion, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Gives an office code for a given entry date with no transaction and no sequence. The
    ''' general-code builder falls back to this overload for years before the configured threshold.
    ''' </summary>
    Public Function GetCodigoArchivoNuevoExpediente(ByVal dtFechaEntrada As Date, ByVal iIdDelegacionTramite As Integer) As String
        Try
            Dim sCodigo As String = GetCodigoArchivoNuevoExpediente(Nothing, dtFechaEntrada, iIdDelegacionTramite, False)
            Return sCodigo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Gives a general code for a date without advancing anything. With the flag False, the year
    ''' sequence is only read.
    ''' </summary>
    Public Function GetCodigoGeneralNuevoExpediente(ByVal dtFechaEntrada As Date, ByVal iIdDelegacionTramite As Integer) As String
        Try
            Dim sCodigo As String = GetCodigoGeneralNuevoExpediente(Nothing, dtFechaEntrada, iIdDelegacionTramite, False)
            Return sCodigo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Lets the caller choose whether the year sequence advances. No transaction is passed.
    ''' </summary>
    Public Function GetCodigoGeneralNuevoExpediente(ByVal dtFechaEntrada As Date, ByVal iIdDelegacionTramite As Integer, ByVal bSecuencia As Boolean) As String
        Try
            Dim sCodigo As String = GetCodigoGeneralNuevoExpediente(Nothing, dtFechaEntrada, iIdDelegacionTramite, bSecuencia)
            Return sCodigo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The result is the office code, then the last two digits of the entry year, then a
    ''' zero-padded counter. Only SQL Server builds a code. Under Oracle an empty string is
    ''' returned, and under any other provider the result stays Nothing.
    ''' </summary>
    Public Function GetCodigoArchivoNuevoExpediente(ByVal dbTrans As IDbTransaction, ByVal dtFechaEntrada As Date, ByVal iIdDelegacion As Integer, ByVal bSecuencia As Boolean) As String
        Dim sCodigo As String = Nothing
        Dim dbCmdDelegacion As IDbCommand = Nothing, dbCmdUltimoCodigo As IDbCommand = Nothing
        Dim sCodigoDelegacion, sPrefijo As String
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                dbCmdDelegacion = Consultas.dbCmdSelectCodigoDelegacion(iIdDelegacion)
                dbCmdDelegacion.Transaction = dbTrans
                sCodigoDelegacion = CStr(Database.Item("DBCentral").GetScalarFromQuery(dbCmdDelegacion))
                ' Example: office code "07" and an entry date in 2024 give the prefix "0724",
                ' because Substring(2) keeps the last two digits of the four-digit year.
                sPrefijo = sCodigoDelegacion & dtFechaEntrada.Date.Year.ToString().Substring(2)
                Dim sUltimoCodigo As String
                Dim iContador As Integer
                Dim sContador As String
                If bSecuencia Then
                    Try
                        ' The sequence is named by the prefix, so each office and two-digit year
                        ' pair has its own counter. If reading fails, the sequence is created at
                        ' 0 and advanced once more, so the first code ends in 1, and a second
                        ' failure goes to the outer handler.
                        iContador = Database.Item("DBCentral").Sequences.GetNextSequence(sPrefijo)
                    Catch exSecuencia As Exception
                        Database.Item("DBCentral").Sequences.InitializeSequence(sPrefijo, 0)
                        iContador = Database.Item("DBCentral").Sequences.GetNextSequence(sPrefijo)
                    End Try
                Else
                    ' In query mode, the scalar for this prefix goes through CStr and then CInt
                    ' and is incremented by one, so the query must return a value that converts to
                    ' an integer. Otherwise the conversion throws and the outer handler logs it.
                    dbCmdUltimoCodigo = Consultas.dbCmdSelectUltimoCodigoDelegacion(sPrefijo)
                    dbCmdUltimoCodigo.Transaction = dbTrans
                    sUltimoCodigo = CStr(Database.Item("DBCentral").GetScalarFromQuery(dbCmdUltimoCodigo))
                    iContador = CInt(sUltimoCodigo)
                    iContador = iContador + 1
                End If
                sContador = iContador.ToString()
                ' Both AnoEntradaNuevoCodigoExpediente and CodDelegacionDigital must be present
                ' and numeric, or the conversions throw. For entry years at or after the
                ' threshold, the office whose id equals CodDelegacionDigital gets a five-digit
                ' counter and every other office gets four. Earlier years always get four.
                If Not dtFechaEntrada.Date.Year < CInt(ConfigurationSettings.AppSettings.Get("AnoEntradaNuevoCodigoExpediente")) Then
                    If iIdDelegacion = CDbl(ConfigurationSettings.AppSettings.Get("CodDelegacionDigital")) Then
                        ' Example: counter 37 becomes "00037" here and "0037" in the four-digit
                        ' branches, giving "072400037" or "07240037". Padding only adds zeros, so
                        ' a counter already wider than the width is kept whole.
                        Do While sContador.Length < 5
                            sContador = "0" & sContador
                        Loop
                    Else
                        Do While sContador.Length < 4
                            sContador = "0" & sContador
                        Loop
                    End If
                Else
                    Do While sContador.Length < 4
                        sContador = "0" & sContador
                    Loop
                End If
                sCodigo = sPrefijo & sContador
            ElseIf Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.Oracle Then
                sCodigo = ""
            End If
            Return sCodigo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Disposes whichever commands were created. In sequence mode only the office-code
            ' command exists.
            If Not dbCmdDelegacion Is Nothing Then
                dbCmdDelegacion.Dispose()
                dbCmdDelegacion = Nothing
            End If
            If Not dbCmdUltimoCodigo Is Nothing Then
                dbCmdUltimoCodigo.Dispose()
                dbCmdUltimoCodigo = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' For dates at or after the threshold year, the code is the last two digits of the year
    ''' followed by a five-digit counter. The counter comes from a sequence named by the full
    ''' four-digit year, such as "2024", which all offices share. Example: 2024 with counter 42
    ''' gives "24" &amp; "00042" = "2400042". Earlier dates get an office code instead.
    ''' </summary>
    Public Function GetCodigoGeneralNuevoExpediente(ByVal dbTrans As IDbTransaction, ByVal dtFechaEntrada As Date, ByVal iIdDelegacionTramite As Integer, ByVal bActualizarSecuencia As Boolean) As String
        Dim sCodigo As String = Nothing
        Dim dbCmdPrimero As IDbCommand = Nothing, dbCmdSegundo As IDbCommand = Nothing
        Dim sAno As String
        Dim iContador As Integer
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                ' sAno is computed before the threshold check but is only used by the
                ' sequence-based branch.
                sAno = dtFechaEntrada.Date.Year.ToString().Substring(2)
                Dim sContador As String
                If Not dtFechaEntrada.Date.Year < CInt(ConfigurationSettings.AppSettings.Get("AnoEntradaNuevoCodigoExpediente")) Then
                    If bActualizarSecuencia Then
                        Try
                            ' This is the advancing path. If the sequence cannot be read, it is
                            ' created at 1 before advancing, whereas the office path creates its
                            ' sequence at 0.
                            iContador = Database.Item("DBCentral").Sequences.GetNextSequence(dtFechaEntrada.Date.Year.ToString())
                        Catch exSecuencia As Exception
                            Database.Item("DBCentral").Sequences.InitializeSequence(dtFechaEntrada.Date.Year.ToString(), 1)
                            iContador = Database.Item("DBCentral").Sequences.GetNextSequence(dtFechaEntrada.Date.Year.ToString())
                        End Try
                    Else
                        Try
                            ' This is the preview path. The current value is read without
                            ' advancing and one is added locally, so repeated previews return the
                            ' same code until the sequence moves.
                            iContador = Database.Item("DBCentral").Sequences.GetSequence(dtFechaEntrada.Date.Year.ToString())
                        Catch exSecuencia As Exception
                            Database.Item("DBCentral").Sequences.InitializeSequence(dtFechaEntrada.Date.Year.ToString(), 1)
                            iContador = Database.Item("DBCentral").Sequences.GetSequence(dtFechaEntrada.Date.Year.ToString())
                        End Try
                        iContador = iContador + 1
                    End If
                    sContador = iContador.ToString()
                    ' The width is always five here, whatever the office. A wider counter is kept
                    ' whole, so 123456 gives "24123456".
                    Do While sContador.Length < 5
                        sContador = "0" & sContador
                    Loop
                    sCodigo = sAno & sContador
                Else
                    ' Older dates go to the office-code overload with no transaction and no
                    ' sequence, so dbTrans and bActualizarSecuencia play no part for them.
                    sCodigo = GetCodigoArchivoNuevoExpediente(dtFechaEntrada, iIdDelegacionTramite)
                End If
            ElseIf Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.Oracle Then
                sCodigo = ""
            End If
            Return sCodigo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dbCmdPrimero Is Nothing Then
                dbCmdPrimero.Dispose()
                dbCmdPrimero = Nothing
            End If
            If Not dbCmdSegundo Is Nothing Then
                dbCmdSegundo.Dispose()
                dbCmdSegundo = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads a case file's last update date from the first row of the first result table. A
    ''' database NULL is returned as Date.MinValue, which callers must read as "no date". An empty
    ''' result makes Rows(0) throw, and that surfaces as a LogSavedException.
    ''' </summary>
    Public Function DameFechaActualizacionExpediente(ByVal iIdExpediente As Integer) As Date
        Dim dbCmd As IDbCommand = Nothing
        Dim dsActualizaciones As DataSet = Nothing
        Dim dtFecha As Date
        Try
            dsActualizaciones = New DataSet()
            dbCmd = Consultas.dbCmdSelectFechaActualizaciones(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsActualizaciones, "Actuaizaciones")
            If Not dsActualizaciones.Tables(0).Rows(0)("Fecha_Ultima_Actualizacion") Is DBNull.Value Then
                dtFecha = CDate(dsActualizaciones.Tables(0).Rows(0)("Fecha_Ultima_Actualizacion"))
            Else
                dtFecha = Date.MinValue
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dsActualizaciones Is Nothing Then
                dsActualizaciones.Dispose()
                dsActualizaciones = Nothing
            End If
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
        ' The Return comes after Finally, so the DataSet and command are already disposed. dtFecha
        ' is always set when this line is reached, because every error leaves through a Throw.
        Return dtFecha
    End Function

    ''' <summary>
    ''' Updates the tracking row inside the caller's transaction and returns the integer from
    ''' ExecuteQuery unchanged.
    ''' </summary>
    Public Function UpdateActualizacionExpediente(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal dFechaActualizacion As Date, ByVal bEsperandoImportacion As Boolean) As Integer
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = Consultas.dbCmdUpdateActualizacionesExpedientes(iIdExpediente, bEsperandoImportacion, dFechaActualizacion)
            dbCmd.Transaction = dbTrans
            Return Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same as UpdateActualizacionExpediente except that the command comes from
    ''' dbCmdUpdateActualizacionesExpedientesServidor.
    ''' </summary>
    Public Function UpdateActualizacionExpedienteServidor(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal dFechaActualizacion As Date, ByVal bEsperandoImportacion As Boolean) As Integer
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = Consultas.dbCmdUpdateActualizacionesExpedientesServidor(iIdExpediente, bEsperandoImportacion, dFechaActualizacion)
            dbCmd.Transaction = dbTrans
            Return Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Opens its own transaction, so this single update commits or rolls back on its own.
    ''' </summary>
    Public Function UpdateActualizacionExpediente(ByVal iIdExpediente As Integer, ByVal dFechaActualizacion As Date, ByVal bEsperandoImportacion As Boolean) As Integer
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbConn As IDbConnection = Nothing
        Try
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            ' The connection is captured before Commit because an ADO.NET transaction no longer
            ' exposes its connection after commit or rollback, and Finally still has to close it.
            dbConn = dbTrans.Connection
            Dim iResultado As Integer = UpdateActualizacionExpediente(dbTrans, iIdExpediente, dFechaActualizacion, bEsperandoImportacion)
            dbTrans.Commit()
            Return iResultado
        Catch ex As LogSavedException
            ' If OpenTransaction itself failed, dbTrans is Nothing and there is nothing to roll
            ' back.
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbConn)
        End Try
    End Function

    ''' <summary>
    ''' Writes a new archive code for the case file, passing oAuditUpdate to the command builder
    ''' with the id and code. It runs only inside the caller's transaction.
    ''' </summary>
    Public Function UpdateExpedienteCodigoArchivo(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal sCodigoArchivo As String, ByVal oAuditUpdate() As Object) As Integer
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = Consultas.dbCmdUpdateExpedienteCodigoArchivo(iIdExpediente, sCodigoArchivo, oAuditUpdate)
            dbCmd.Transaction = dbtrans
            Return Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Changes the entry date inside the caller's transaction. The archive code is not rebuilt
    ''' here, so a caller that changes the year must update the code separately.
    ''' </summary>
    Public Function UpdateExpedienteFechaEntrada(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal dtFechaEntrada As Date, ByVal oAuditUpdate() As Object) As Integer
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = Consultas.dbCmdUpdateExpedienteFechaEntrada(iIdExpediente, dtFechaEntrada, oAuditUpdate)
            dbCmd.Transaction = dbtrans
            Return Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes the general code inside the caller's transaction, on the same pattern as
    ''' UpdateExpedienteCodigoArchivo.
    ''' </summary>
    Public Function UpdateExpedienteCodigo(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal sCodigo As String, ByVal oAuditUpdate() As Object) As Integer
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = Consultas.dbCmdUpdateExpedienteCodigo(iIdExpediente, sCodigo, oAuditUpdate)
            dbCmd.Transaction = dbtrans
            Return Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Transaction-owning wrapper for the server-side update, with the same open, commit, rollback
    ''' and close steps as the wrapper above.
    ''' </summary>
    Public Function UpdateActualizacionExpedienteServidor(ByVal iIdExpediente As Integer, ByVal dFechaActualizacion As Date, ByVal bEsperandoImportacion As Boolean) As Integer
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbConn As IDbConnection = Nothing
        Try
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbConn = dbTrans.Connection
            Dim iResultado As Integer = UpdateActualizacionExpedienteServidor(dbTrans, iIdExpediente, dFechaActualizacion, bEsperandoImportacion)
            dbTrans.Commit()
            Return iResultado
        Catch ex As LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbConn)
        End Try
    End Function

    ''' <summary>
    ''' Inserts a tracking row for the case file. A unique-key violation is swallowed, so nothing is
    ''' rethrown and the function returns its default value of 0. Any other insert error goes to the
    ''' outer handler and is logged.
    ''' </summary>
    Public Function InsertarActualizacionExpediente(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal dFechaActualizacion As Date, ByVal bEsperandoImportacion As Boolean, ByVal dFechaActualizacionServidor As Date) As Integer
        Dim dbCmd As IDbCommand = Nothing
        Try
            Try
                dbCmd = Consultas.dbCmdInsertActualizacionesExpedientes(iIdExpediente, bEsperandoImportacion, dFechaActualizacion, dFechaActualizacionServidor)
                dbCmd.Transaction = dbTrans
                Dim iResultado As Integer = Database.Item("DBCentral").ExecuteQuery(dbCmd)
                InsertarActualizacionExpediente = iResultado
            Catch exInsercion As Exception
                ' CheckErrorNumber decides whether the failure is the duplicate-key case. If it is
                ' not, the original exception is rethrown to the outer Catch.
                If Not Database.Item("DBCentral").CheckErrorNumber(exInsercion, DBProvider.ErrorTypes.UniqueKeyViolated) Then Throw exInsercion
            End Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' When dbTrans is given, the insert runs inside it and the caller commits or rolls back. When it
    ''' is Nothing, a new transaction is opened here, so this insert commits or rolls back on its own.
    ''' The server date is passed as Date.MinValue.
    ''' </summary>
    Public Function InsertarActualizacionExpediente(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal dFechaActualizacion As Date, ByVal bEsperandoImportacion As Boolean) As Integer
        Dim dbConn As IDbConnection = Nothing
        ' Returns before the Try, so with a caller's transaction nothing is rolled back or closed
        ' here, and the inner call has already logged and wrapped any error.
        If Not dbTrans Is Nothing Then Return InsertarActualizacionExpediente(dbTrans, iIdExpediente, dFechaActualizacion, bEsperandoImportacion, Date.MinValue)
        Try
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbConn = dbTrans.Connection
            Dim iResultado As Integer = InsertarActualizacionExpediente(dbTrans, iIdExpediente, dFechaActualizacion, bEsperandoImportacion, Date.MinValue)
            dbTrans.Commit()
            Return iResultado
        Catch ex As LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbConn)
        End Try
    End Function

    ''' <summary>
    ''' Lets the caller supply the server date while this method owns the transaction.
    ''' </summary>
    Public Function InsertarActualizacionExpediente(ByVal iIdExpediente As Integer, ByVal dFechaActualizacion As Date, ByVal bEsperandoImportacion As Boolean, ByVal dFechaActualizacionServidor As Date) As Integer
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbConn As IDbConnection = Nothing
        Try
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbConn = dbTrans.Connection
            Dim iResultado As Integer = InsertarActualizacionExpediente(dbTrans, iIdExpediente, dFechaActualizacion, bEsperandoImportacion, dFechaActualizacionServidor)
            dbTrans.Commit()
            Return iResultado
        Catch ex As LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbConn)
        End Try
    End Function

    ''' <summary>
    ''' Uses the update date as the server date too, whereas the dbTrans overload without a server
    ''' date passes Date.MinValue.
    ''' </summary>
    Public Function InsertarActualizacionExpediente(ByVal iIdExpediente As Integer, ByVal dFechaActualizacion As Date, ByVal bEsperandoImportacion As Boolean) As Integer
        Return InsertarActualizacionExpediente(iIdExpediente, dFechaActualizacion, bEsperandoImportacion, dFechaActualizacion)
    End Function

    ''' <summary>
    ''' Runs without a transaction. Only a scalar equal to 1, compared by late binding, counts as
    ''' waiting. Nothing, or any other value such as 0, gives False.
    ''' </summary>
    Public Function ExpedienteEsperandoImportacion(ByVal iIdExpediente As Integer) As Boolean
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = Consultas.dbCmdSelectEsperandoImportacionExpediente(iIdExpediente)
            Dim oResultado As Object = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            Dim bEsperando As Boolean = False
            If Not oResultado Is Nothing AndAlso oResultado = 1 Then bEsperando = True
            Return bEsperando
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function
End Class

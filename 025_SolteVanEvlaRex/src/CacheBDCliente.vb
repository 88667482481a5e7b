' Keeps a local cache database, reached through Database.Item("DBCache"), in step with a server
' and serves its tables through an in-memory layer. The read methods build a key from the table
' name, filter and similar arguments. On a hit they hand the caller a copy of the table held in
' the shared Hashtable oHashResultados. On a miss they run a SELECT from the dbCmdSelect builders
' against the local database and store a copy of what was loaded. CompruebaTablas drives
' synchronisation: it sends the local Tipos_Ultimas_Modificaciones table to the server; for each
' table returned it either creates and fills that table or updates it row by row, falling back to
' dropping and rebuilding it, and then records the refresh time. A separate group reads and writes
' attribute/value pairs in a Preferencias table and creates that table after a first failed
' statement.
Option Strict Off
Option Explicit On
Imports Generic.Databases
Imports System.Text
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor
''' <summary>
''' Instances hold no fields of their own. Every instance reads and writes the same shared
''' oHashResultados, so a table cached through one instance is returned through any other until
''' LimpiarCache empties the map.
''' </summary>
Public Class CacheBDCliente


    ''' <summary>
    ''' Maps a cache key to a DataTable copy. DameTablaSelect keys by the raw SQL text; the other
    ''' readers join names with SEPARADOR_CLAVE. For example, DameTabla("Paises", "Id_Pais = 3")
    ''' stores its table under "Paises###Id_Pais = 3".
    ''' </summary>
    Private Shared oHashResultados As Hashtable
    ''' <summary>
    ''' Separates the parts of a cache key. With an empty filter the key for table Paises is
    ''' "Paises###", which is distinct from every filtered key for the same table.
    ''' </summary>
    Private Const SEPARADOR_CLAVE As String = "###"

    ''' <summary>
    ''' Runs once, before the class is first used, and creates the shared map. It follows the same
    ''' error pattern as every other member here.
    ''' </summary>
    Shared Sub New()
        Try
            oHashResultados = New Hashtable
        Catch ex As LogSavedException
            ' An exception that has already been logged is rethrown unchanged, so it is not logged
            ' twice. Any other exception is sent to the remote log and replaced by a new
            ' LogSavedException.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Disposes each cached DataTable and then empties the map. Tables already handed to callers
    ''' are not affected, because the read methods always give out copies, never the stored
    ''' instance.
    ''' </summary>
    Public Shared Sub LimpiarCache()
        Dim dtTable As DataTable

        Try
            ' The loop only reads entries. Clear runs after the loop because changing the
            ' Hashtable while it is being enumerated would invalidate the enumerator.
            Dim oEnumerador As IDictionaryEnumerator = oHashResultados.GetEnumerator()
            While oEnumerador.MoveNext()
                dtTable = CType(oEnumerador.Value, DataTable)
                dtTable.Dispose()
            End While
            oHashResultados.Clear()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the entry by its exact cache key, for example "Paises###" for an unfiltered
    ''' DameTabla call or the SQL text for DameTablaSelect. Under Option Strict Off, Clear is
    ''' resolved at run time on the stored DataTable. It removes the rows but keeps the entry, so
    ''' later cached reads with that key return the emptied table without querying. A key with no
    ''' entry yields Nothing, the call throws, and the caller receives a LogSavedException.
    ''' </summary>
    Public Shared Sub LimpiarTablaDeCache(ByVal sTablaALimpiar As String)

        Try
            oHashResultados(sTablaALimpiar).Clear()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Caches by the whole SQL text, so two statements that differ only in spacing or letter case
    ''' get separate entries. On a hit, a copy of the cached table is added to dSet. On a miss, the
    ''' query fills dSet under sNombreTabla and a copy of the result is stored. Either way the table
    ''' returned belongs to dSet, so the caller may change it freely. On a hit, dSet must not
    ''' already contain a table with that name, or Tables.Add rejects the duplicate.
    ''' </summary>
    Public Function DameTablaSelect(ByVal dSet As DataSet, ByVal sNombreTabla As String, _
                              ByVal sSQL As String) As DataTable
        Dim dbCmdSelect As IDbCommand

        Try
            ' The inner Nothing test covers a key that is present with no table. The methods here
            ' always store a copy, never Nothing, so that branch only re-runs the query for such
            ' an entry.
            If oHashResultados.ContainsKey(sSQL) Then
                If Not oHashResultados.Item(sSQL) Is Nothing Then
                    dSet.Tables.Add(DirectCast(oHashResultados.Item(sSQL), DataTable).Copy)
                Else
                    ' The command text is the caller's SQL exactly as given. Nothing is added to
                    ' it or escaped.
                    dbCmdSelect = Database.Item("DBCache").NewCommand(sSQL)
                    Database.Item("DBCache").GetDataSetFromQuery(dbCmdSelect, dSet, sNombreTabla)
                    oHashResultados.Item(sSQL) = dSet.Tables(sNombreTabla).Copy
                End If
            Else
                dbCmdSelect = Database.Item("DBCache").NewCommand(sSQL)
                Database.Item("DBCache").GetDataSetFromQuery(dbCmdSelect, dSet, sNombreTabla)
                ' The key is checked again because Hashtable.Add throws on an existing key. In
                ' this branch the key was just found missing, so Add is the path normally taken.
                If oHashResultados.ContainsKey(sSQL) Then
                    oHashResultados(sSQL) = dSet.Tables(sNombreTabla).Copy
                Else
                    oHashResultados.Add(sSQL, dSet.Tables(sNombreTabla).Copy)
                End If
            End If
            ' Looked up by name in dSet. On a hit, the copy keeps the name it had when first
            ' cached. For example, caching a query as "A" and then asking for the same SQL as "B"
            ' returns Nothing.
            Return dSet.Tables(sNombreTabla)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' On a cache hit no command was created, dbCmdSelect is still Nothing, and nothing is
            ' disposed.
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Shortcut for an unfiltered, cached read. The overload chain passes an empty filter, so the
    ''' cache key becomes the table name followed by "###".
    ''' </summary>
    Public Function DameTabla(ByVal dSet As DataSet, ByVal sNombreTabla As String) As DataTable

        Try
            Return Me.DameTabla(dSet, sNombreTabla, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Forwards an empty filter to the four-argument overload. With bUsarCache False, the table is
    ''' reread from the local database and its cache entry replaced.
    ''' </summary>
    Public Function DameTabla(ByVal dSet As DataSet, ByVal sNombreTabla As String, _
                              ByVal bUsarCache As Boolean) As DataTable
        Dim dbCmdSelect As IDbCommand

        Try

            Return Me.DameTabla(dSet, sNombreTabla, "", bUsarCache)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Cached read with a filter. sFiltro is a raw SQL condition that dbCmdSelectTabla appends
    ''' after WHERE, such as "Id_Pais = 3".
    ''' </summary>
    Public Function DameTabla(ByVal dSet As DataSet, ByVal sNombreTabla As String, _
                                                ByVal sFiltro As String) As DataTable

        Try
            Return Me.DameTabla(dSet, sNombreTabla, sFiltro, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Example key: table "Paises" with filter "Id_Pais = 3" gives "Paises###Id_Pais = 3". When
    ''' bUsarCache is True and the key holds a table, a copy goes into dSet without touching the
    ''' database. Otherwise the table is read into dSet, and a copy replaces or creates the entry. A
    ''' call with bUsarCache False therefore also refreshes what later cached calls will see.
    ''' </summary>
    Public Function DameTabla(ByVal dSet As DataSet, ByVal sNombreTabla As String, _
                           ByVal sFiltro As String, ByVal bUsarCache As Boolean) As DataTable
        Dim dbCmdSelect As IDbCommand

        Try
            Dim sClave As String = sNombreTabla & SEPARADOR_CLAVE & sFiltro

            If (oHashResultados.ContainsKey(sClave) AndAlso bUsarCache) Then
                If Not oHashResultados.Item(sClave) Is Nothing Then
                    ' La tabla ya existe en la CACHE
                    dSet.Tables.Add(DirectCast(oHashResultados.Item(sClave), DataTable).Copy)
                Else
                    ' Reached only for a key present with no table. The query is the same one the
                    ' miss branch runs.
                    dbCmdSelect = dbCmdSelectTabla(sNombreTabla, sFiltro)
                    Database.Item("DBCache").GetDataSetFromQuery(dbCmdSelect, dSet, sNombreTabla)
                    oHashResultados.Item(sClave) = dSet.Tables(sNombreTabla).Copy
                End If
            Else

                dbCmdSelect = dbCmdSelectTabla(sNombreTabla, sFiltro)
                Database.Item("DBCache").GetDataSetFromQuery(dbCmdSelect, dSet, sNombreTabla)

                ' Needed because the else branch is also taken on a hit with bUsarCache False;
                ' there the key already exists, and Add would throw.
                If oHashResultados.ContainsKey(sClave) Then
                    oHashResultados(sClave) = dSet.Tables(sNombreTabla).Copy
                Else
                    oHashResultados.Add(sClave, dSet.Tables(sNombreTabla).Copy)
                End If
            End If
            ' The returned table is the one in dSet, never the cached instance. Changes made to it
            ' by the caller do not reach the cache.
            Return dSet.Tables(sNombreTabla)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Caches joined, grouped rows built by dbCmdSelectTablaAgrupadaEnIdioma. The key joins the
    ''' table name, the join column and the grouping value converted with CStr, for example
    ''' "Tipos###Id_Tipo###" followed by that value. It follows the same hit/miss steps as
    ''' DameTabla, with the cache always used.
    ''' </summary>
    Public Function DameTablaAgrupadaEnIdioma(ByVal dSet As DataSet, ByVal sNombreTabla As String, _
                            ByVal sNombreColumnaJoin As String, _
                            ByVal iIdioma As Integer, ByVal iIdEntidadAgrupadora As ComponentesDeServidor.Constantes.AgrupadoresTipos) As DataTable
        Dim dbCmdSelect As IDbCommand

        Try
            ' CStr on the enum yields its underlying number, the same text the query builder puts
            ' into Id_Agrupador_De_tipos.
            Dim sClave As String = sNombreTabla & SEPARADOR_CLAVE & _
                                        sNombreColumnaJoin & SEPARADOR_CLAVE & CStr(iIdEntidadAgrupadora)
            If oHashResultados.ContainsKey(sClave) Then
                If Not oHashResultados.Item(sClave) Is Nothing Then

                    dSet.Tables.Add(DirectCast(oHashResultados.Item(sClave), DataTable).Copy)
                Else
                    dbCmdSelect = dbCmdSelectTablaAgrupadaEnIdioma(sNombreTabla, sNombreColumnaJoin, iIdioma, iIdEntidadAgrupadora)
                    Database.Item("DBCache").GetDataSetFromQuery(dbCmdSelect, dSet, sNombreTabla)
                    oHashResultados.Item(sClave) = dSet.Tables(sNombreTabla).Copy
                End If
            Else
                dbCmdSelect = dbCmdSelectTablaAgrupadaEnIdioma(sNombreTabla, sNombreColumnaJoin, iIdioma, iIdEntidadAgrupadora)
                Database.Item("DBCache").GetDataSetFromQuery(dbCmdSelect, dSet, sNombreTabla)
                If oHashResultados.ContainsKey(sClave) Then
                    oHashResultados(sClave) = dSet.Tables(sNombreTabla).Copy
                Else
                    oHashResultados.Add(sClave, dSet.Tables(sNombreTabla).Copy)
                End If
            End If
            Return dSet.Tables(sNombreTabla)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Forwards an empty filter to the five-argument overload, so its key is "&lt;table&gt;###".
    ''' That is the same key an unfiltered DameTabla call uses for that table.
    ''' </summary>
    Public Function DameTablaEnIdioma(ByVal dSet As DataSet, ByVal sNombreTabla As String, _
                                      ByVal sNombreColumnaJoin As String, _
                                      ByVal iIdioma As Integer) As DataTable
        Dim dbCmdSelect As IDbCommand

        Try
            Return Me.DameTablaEnIdioma(dSet, sNombreTabla, sNombreColumnaJoin, iIdioma, "")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads a table joined with its _Idiomas table for one language. The key holds only the table
    ''' name and the filter, the same form DameTabla uses. Both methods therefore read and write one
    ''' shared entry per table and filter, whatever sNombreColumnaJoin or iIdioma is passed.
    ''' </summary>
    Public Function DameTablaEnIdioma(ByVal dSet As DataSet, ByVal sNombreTabla As String, _
                                      ByVal sNombreColumnaJoin As String, _
                                      ByVal iIdioma As Integer, ByVal sFiltro As String) As DataTable
        Dim dbCmdSelect As IDbCommand

        Try

            Dim sClave As String = sNombreTabla & SEPARADOR_CLAVE & sFiltro

            If (oHashResultados.ContainsKey(sClave)) Then
                If Not oHashResultados.Item(sClave) Is Nothing Then

                    dSet.Tables.Add(DirectCast(oHashResultados.Item(sClave), DataTable).Copy)
                Else
                    ' Builds the join query with the language and the validity-date conditions;
                    ' the filter is appended with AND.
                    dbCmdSelect = dbCmdSelectTablaEnIdioma(sNombreTabla, sNombreColumnaJoin, iIdioma, sFiltro)
                    Database.Item("DBCache").GetDataSetFromQuery(dbCmdSelect, dSet, sNombreTabla)
                    oHashResultados.Item(sClave) = dSet.Tables(sNombreTabla).Copy
                End If
            Else
                dbCmdSelect = dbCmdSelectTablaEnIdioma(sNombreTabla, sNombreColumnaJoin, iIdioma, sFiltro)
                Database.Item("DBCache").GetDataSetFromQuery(dbCmdSelect, dSet, sNombreTabla)
                If oHashResultados.ContainsKey(sClave) Then
                    oHashResultados(sClave) = dSet.Tables(sNombreTabla).Copy
                Else
                    oHashResultados.Add(sClave, dSet.Tables(sNombreTabla).Copy)
                End If
            End If
            Return dSet.Tables(sNombreTabla)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same caching as the five-argument overload, with the same key. sColumnOrderBy only shapes
    ''' the query run on a miss. A hit returns the rows in whatever order they had when the entry
    ''' was stored.
    ''' </summary>
    Public Function DameTablaEnIdioma(ByVal dSet As DataSet, ByVal sNombreTabla As String, _
                                 ByVal sNombreColumnaJoin As String, _
                                 ByVal iIdioma As Integer, ByVal sFiltro As String, _
                                 ByVal sColumnOrderBy As String) As DataTable
        Dim dbCmdSelect As IDbCommand

        Try
            Dim sClave As String = sNombreTabla & SEPARADOR_CLAVE & sFiltro

            If (oHashResultados.ContainsKey(sClave)) Then
                If Not oHashResultados.Item(sClave) Is Nothing Then

                    dSet.Tables.Add(DirectCast(oHashResultados.Item(sClave), DataTable).Copy)
                Else
                    ' A non-empty sColumnOrderBy replaces the default ORDER BY nombre in the built
                    ' query.
                    dbCmdSelect = dbCmdSelectTablaEnIdioma(sNombreTabla, sNombreColumnaJoin, iIdioma, sFiltro, sColumnOrderBy)
                    Database.Item("DBCache").GetDataSetFromQuery(dbCmdSelect, dSet, sNombreTabla)
                    oHashResultados.Item(sClave) = dSet.Tables(sNombreTabla).Copy
                End If
            Else
                dbCmdSelect = dbCmdSelectTablaEnIdioma(sNombreTabla, sNombreColumnaJoin, iIdioma, sFiltro, sColumnOrderBy)
                Database.Item("DBCache").GetDataSetFromQuery(dbCmdSelect, dSet, sNombreTabla)
                If oHashResultados.ContainsKey(sClave) Then
                    oHashResultados(sClave) = dSet.Tables(sNombreTabla).Copy
                Else
                    oHashResultados.Add(sClave, dSet.Tables(sNombreTabla).Copy)
                End If
            End If
            Return dSet.Tables(sNombreTabla)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Synchronises the local cache database with the server. It reads the local table of refresh
    ''' times, sends it to LlamadaServidor, and handles each returned table in turn. A table with no
    ''' row in that list is created and filled; any other is updated by ActualizaTabla. After each
    ''' table, ActualizaTablasTipos records the new refresh time.
    ''' </summary>
    Public Sub CompruebaTablas()
        Dim dbCmdSelect As IDbCommand = Nothing
        Dim dbTran As IDbTransaction = Nothing
        ' Records whether the current server table already existed locally. It is declared as
        ' Object and converted with CBool when passed on.
        Dim bExisteTabla As Object = True
        Dim dSetLocal As DataSet
        Dim dsServidor As DataSet
        Dim dTableServidor As DataTable
        Dim dRowLocal As DataRow
        Dim dbConnect As IDbConnection
        Try

            dsServidor = New DataSet
            dSetLocal = New DataSet
            ' Tipos_Ultimas_Modificaciones has one row per cached table, keyed by Id_Nombre_Tabla
            ' and holding Ultima_Modificacion. These are the columns dbCmdInsertTablaTipos writes.
            dbCmdSelect = dbCmdSelectTabla("Tipos_Ultimas_Modificaciones")
            Database.Item("DBCache").GetDataSetFromQuery(dbCmdSelect, dSetLocal, "Tipos_Ultimas_Modificaciones", True, 0)
            ' Lets pending window messages run, so the user interface keeps responding while the
            ' synchronisation runs on the calling thread.
            Application.DoEvents()
            ' The server's reply is a DataSet of tables, each named after the local table it
            ' stands for. A reply with no tables leaves the local database unchanged.
            dsServidor = LlamadaServidor(dSetLocal)

            If dsServidor.Tables.Count > 0 Then
                For Each dTableServidor In dsServidor.Tables
                    Application.DoEvents()
                    ' The local table was loaded with its primary key (Id_Nombre_Tabla), which
                    ' Rows.Find looks up by the server table's name.
                    dRowLocal = dSetLocal.Tables(0).Rows.Find(dTableServidor.TableName)
                    ' No refresh record exists, so the table is treated as absent. CREATE and all
                    ' its inserts share one transaction, and it is committed only after every row
                    ' has been written.
                    If dRowLocal Is Nothing Then
                        dbTran = Database.Item("DBCache").OpenTransaction
                        dbConnect = dbTran.Connection
                        CreateTable(dTableServidor, dbTran)
                        InsertaValoresEnTablaVacia(dTableServidor, dbTran)
                        dbTran.Commit()
                        Database.Item("DBCache").CloseTransaction(dbTran)
                        ' Closing the transaction does not close its connection, so the connection
                        ' taken from dbTran before work began is closed separately.
                        Database.Item("DBCache").CloseConnection(dbConnect)
                        ' Committed and closed: a later failure has nothing of this table to roll back.
                        dbTran = Nothing
                        ' False makes ActualizaTablasTipos insert a new refresh record instead of
                        ' updating one.
                        bExisteTabla = False
                    Else
                        bExisteTabla = True
                        ' ActualizaTabla opens and closes its own transactions. dbTran stays
                        ' Nothing on this path.
                        ActualizaTabla(dTableServidor)
                    End If
                    ' Runs in its own committed transaction after each table. If a later table
                    ' fails, the refresh times already written for earlier tables remain.
                    ActualizaTablasTipos(dTableServidor.TableName, CBool(bExisteTabla))
                Next
            End If

        Catch ex As LogSavedException
            ' A transaction is rolled back only if one is still open. dbTran is Nothing once the
            ' create/fill transaction has been committed.
            If Not dbTran Is Nothing Then dbTran.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTran Is Nothing Then dbTran.Rollback()
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Reached with a non-Nothing dbTran only when an error left the create/fill
            ' transaction open. It is closed together with its connection.
            If Not dbTran Is Nothing Then
                Database.Item("DBCache").CloseTransaction(dbTran)
                Database.Item("DBCache").CloseConnection(dbConnect)
            End If

            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try
    End Sub
    '----------------------------------------------------------------------------------------------------
    '   Nombre:            LlamadaServidor
    '   Descripcion:       Esta es la clase que se usa en la maquina cliente. Es la que se encarga de
    '                      hacer de interface con el servidor. La implementación se pasará del servidor subiéndola
    '                      en el Momento que se implemente en el cliente.
    '   Returns:           Dataset con la información.
    '                      Type                DescripcionParamtro
    '   Parámetros         Dataset             Solicitud de estado de cache.
    '
    '----------------------------------------------------------------------------------------------------

    Protected Overridable Function LlamadaServidor(ByVal dSet As DataSet) As DataSet
        ' Because the method is Overridable, a subclass can reach the server another way. This
        ' version creates a CacheBDServidor with New and returns what its CompruebaTablas gives
        ' back for the local status DataSet.
        Dim objComp As CacheBDServidor
        Try
            objComp = New CacheBDServidor

            Return objComp.CompruebaTablas(dSet)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            objComp = Nothing
        End Try
    End Function


    '----------------------------------------------------------------------------------------------------
    '   Nombre:            CreateTable
    '   Descripcion:       Esta Routina es la que crea una tabla de Cache link.
    '   Returns:
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------
    Private Sub CreateTable(ByVal dTable As DataTable, ByVal dbTrans As IDbTransaction)
        ' Builds CREATE TABLE from the DataTable's columns and primary key and runs it inside the
        ' caller's transaction. The caller decides whether to commit or roll back.
        Dim dbCmdcreate As IDbCommand

        Try
            dbCmdcreate = dbCmdCreateTabla(dTable)
            dbCmdcreate.Transaction = dbTrans
            Database.Item("DBCache").ExecuteQuery(dbCmdcreate)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, dTable.TableName)
            Throw New LogSavedException
        Finally
            If dbCmdcreate IsNot Nothing Then dbCmdcreate.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same DDL without a transaction. ActualizaTabla calls it after DropTable, once its
    ''' update transaction has already been rolled back and closed.
    ''' </summary>
    Private Sub CreateTable(ByVal dTable As DataTable)
        Dim dbCmdcreate As IDbCommand

        Try
            dbCmdcreate = dbCmdCreateTabla(dTable)
            Database.Item("DBCache").ExecuteQuery(dbCmdcreate)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, dTable.TableName)
            Throw New LogSavedException
        Finally
            If dbCmdcreate IsNot Nothing Then dbCmdcreate.Dispose()
        End Try
    End Sub

    '----------------------------------------------------------------------------------------------------
    '   Nombre:            InsertaValoresEnTablaVacia
    '   Descripcion:       Esta Routina es la que inserta informacion en una tabla acabada de crear.
    '   Returns:
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------

    Private Sub InsertaValoresEnTablaVacia(ByVal dTable As DataTable, ByVal dbTrans As IDbTransaction)

        ' The INSERT header with its column list is built once and reused for every row. Each row
        ' gets its own command, joined to dbTrans, so all inserts stand or fall with the caller's
        ' commit. A table with no rows creates no command.
        Dim dbCmdInsert As IDbCommand
        Dim dRow As DataRow
        Dim sQueryInsert As String
        Try
            sQueryInsert = sQueryInsertDataSet(dTable)

            For Each dRow In dTable.Rows
                dbCmdInsert = dbCmdInsertElementoTablaVacia(dTable, dRow, sQueryInsert)
                dbCmdInsert.Transaction = dbTrans
                Database.Item("DBCache").ExecuteQuery(dbCmdInsert)
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, dTable.TableName)
            Throw New LogSavedException
        Finally
            If dbCmdInsert IsNot Nothing Then dbCmdInsert.Dispose()
        End Try
    End Sub

    '----------------------------------------------------------------------------------------------------
    '   Nombre:            dbCmdInsertElementoTablaVacia
    '   Descripcion:       Esta Routina es la que crea el insert para una fila de datos concreta.
    '   Returns:
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------

    Private Function dbCmdInsertElementoTablaVacia(ByVal dTable As DataTable, ByVal dRow As DataRow, _
                                   ByVal sQueryInsert As String) As IDbCommand
        ' Builds the VALUES list for one row in column order, matching the column list from
        ' sQueryInsertDataSet. For example, a row holding 3 and DBNull becomes ( '3' , null ),
        ' which is appended to the header and closed with ")".
        Dim dbCmd As IDbCommand
        Dim sbSQL As StringBuilder
        Dim iIterador As Integer
        Dim bPrimeraColumna As Boolean = True

        Try
            sbSQL = New StringBuilder
            sbSQL.Append(" ( ")
            For iIterador = 0 To dTable.Columns.Count - 1
                If bPrimeraColumna Then
                    bPrimeraColumna = False
                Else
                    sbSQL.Append(" , ")
                End If
                ' Branches on the runtime type of each value, not on the column's DataType. A
                ' DBNull in any column therefore becomes null.
                Select Case dRow(iIterador).GetType().ToString()
                    Case "System.String"
                        ' String values pass through QueryLiteral.FromString, which produces the
                        ' literal form used by the cache database.
                        sbSQL.Append(" " & Database.Item("DBCache").QueryLiteral.FromString(CStr(dRow(iIterador))) & " ")
                    Case "System.DateTime", "System.TimeSpam"
                        ' DateTime values pass through QueryLiteral.FromDateTime for the cache
                        ' database's date literal.
                        sbSQL.Append(" " & Database.Item("DBCache").QueryLiteral.FromDateTime(CDate(dRow(iIterador))) & " ")
                    Case "System.DBNull"
                        sbSQL.Append(" null ")
                    Case Else
                        ' Numbers, booleans and every other type are concatenated through their
                        ' string form inside single quotes. With Option Strict Off, the & operator
                        ' converts the value.
                        sbSQL.Append(" '" & dRow(iIterador) & "' ")
                End Select
            Next

            dbCmd = Database.Item("DBCache").NewCommand(sQueryInsert & sbSQL.ToString & " ) ")

        Catch ex As Exception
            ' The catch takes any Exception. The partly built command is disposed before the error
            ' is logged and rethrown.
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Finds the local copy of a server row. The key values are read from the server row by column
    ''' name and passed to Rows.Find on the local table, which needs a primary key with the same
    ''' number of columns. An empty key array leaves dRowLocal as Nothing, so the row is treated as
    ''' new.
    ''' </summary>
    Private Function EncontrarFilaEnTablaLocal(ByVal dColumnaClaves As DataColumn(), ByVal dTableLocal As DataTable, _
                                            ByVal dRow As DataRow) As DataRow
        Dim dRowLocal As DataRow
        Dim iIterador As Integer

        Try
            If dColumnaClaves.Length > 1 Then
                ' For composite keys, Rows.Find takes an Object array whose values are in the same
                ' order as the key columns.
                Dim oParams(dColumnaClaves.Length - 1) As Object
                For iIterador = 0 To dColumnaClaves.Length - 1
                    oParams(iIterador) = dRow.Item(dColumnaClaves(iIterador).ColumnName)
                Next
                dRowLocal = dTableLocal.Rows.Find(oParams)
            ElseIf dColumnaClaves.Length = 1 Then
                ' iIterador is still 0 here, so this reads the single key column.
                dRowLocal = dTableLocal.Rows.Find(dRow.Item(dColumnaClaves(iIterador).ColumnName))
            End If
            Return dRowLocal

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, "TableName:" & dTableLocal.TableName)
            Throw New LogSavedException
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Nombre:            bTablaHaCambiadoDeDefinicion
    '   Descripcion:       Esta Routina es la que vuelve a crear una tabla las columnas de la cual han cambiado de nombre.
    '   Returns:
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------

    Private Function bTablaHaCambiadoDeDefinicion(ByVal dTableServidor As DataTable, ByVal dTableLocal As DataTable) As Boolean
        ' Compares column counts, then column names position by position, and stops at the first
        ' mismatch. For example, server (Id, Nombre) against local (Id, Name) returns True at
        ' index 1. The same names in a different order also count as a change; column types are
        ' not compared.
        Dim bResultado As Boolean
        Dim iIterador As Integer
        Dim dColumn As DataColumn
        Dim bSeguirComparando As Boolean = True

        Try

            ' Different counts answer the question at once. Otherwise bResultado starts False and
            ' is set True only on a name mismatch.
            If dTableServidor.Columns.Count <> dTableLocal.Columns.Count Then
                Return True
            Else
                'Las hemos insertado en orden mágicamente y desde el enterprise queda la misma información en ambas tablas. No hace falta comprobar más.
                Do While iIterador < dTableServidor.Columns.Count And bSeguirComparando
                    If dTableServidor.Columns(iIterador).ColumnName <> dTableLocal.Columns(iIterador).ColumnName Then
                        bResultado = True
                        bSeguirComparando = False
                    End If
                    iIterador += 1
                Loop
            End If
            Return bResultado

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Nombre:            DropTable
    '   Descripcion:       Esta Routina es la que borra una tabla de Cache link.
    '   Returns:
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------
    Private Sub DropTable(ByVal dTable As DataTable)
        ' Drops the local table named after dTable, outside any transaction. ActualizaTabla calls
        ' it before rebuilding a table whose row statements failed.
        Dim dbCmdcreate As IDbCommand

        Try
            dbCmdcreate = dbCmdDropTabla(dTable.TableName)
            Database.Item("DBCache").ExecuteQuery(dbCmdcreate)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, dTable.TableName)
            Throw New LogSavedException
        Finally
            If dbCmdcreate IsNot Nothing Then dbCmdcreate.Dispose()
        End Try
    End Sub
    '----------------------------------------------------------------------------------------------------
    '   Nombre:            ActualizaTablasTipos
    '   Descripcion:       Esta Routina es la que actualiza la tabla de tipos de
    '                      Cache link para codificar el dia de actualización.
    '   Returns:
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------
    Private Sub ActualizaTablasTipos(ByVal sTableName As String, ByVal bExisteTabla As Boolean)

        ' Records that sTableName has just been refreshed, in a transaction of its own.
        ' bExisteTabla True updates the table's row in Tipos_Ultimas_Modificaciones; False inserts
        ' one. The time written is the client's Now, taken inside the command builders.
        Dim dbCmdUpdate As IDbCommand
        Dim dbTran As IDbTransaction
        Dim dbConnect As IDbConnection
        Try
            dbTran = Database.Item("DBCache").OpenTransaction()
            dbConnect = dbTran.Connection

            If bExisteTabla Then
                dbCmdUpdate = dbCmdUpdateTablaTipos(sTableName)
            Else
                dbCmdUpdate = dbCmdInsertTablaTipos(sTableName)
            End If
            ' The command must be bound to the transaction explicitly; otherwise ExecuteQuery
            ' would run it outside dbTran.
            dbCmdUpdate.Transaction = dbTran

            Database.Item("DBCache").ExecuteQuery(dbCmdUpdate)
            dbTran.Commit()

        Catch ex As LogSavedException
            If Not dbTran Is Nothing Then dbTran.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTran Is Nothing Then dbTran.Rollback()
            LogClient.SaveErrorInRemoteLogFile(ex, sTableName)
            Throw New LogSavedException
        Finally
            dbCmdUpdate.Dispose()
            If Not dbTran Is Nothing Then
                Database.Item("DBCache").CloseTransaction(dbTran)
                Database.Item("DBCache").CloseConnection(dbConnect)
            End If
        End Try
    End Sub

    '----------------------------------------------------------------------------------------------------
    '   Nombre:            ActualizaTabla
    '   Descripcion:       Esta Routina es la que actualiza una tabla cuya fecha de ultima modificacion sea posterior 
    '                      a la ultima modificación del cache local.
    '   Returns:
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------

    Private Sub ActualizaTabla(ByVal dTable As DataTable)
        ' Brings one existing local table in line with the server copy in dTable. Each server row
        ' is looked up locally by primary key and turned into an UPDATE (found) or an INSERT (not
        ' found), all inside one update transaction. If any statement fails, that transaction is
        ' rolled back, and the table is dropped, recreated from dTable's schema and refilled with
        ' every server row in a new transaction. On the row-by-row path, local rows absent from
        ' the server copy are kept.
        Dim dbCmd As IDbCommand = Nothing
        Dim dbTransUpdate As IDbTransaction = Nothing
        Dim dbConnectUpdate As IDbConnection = Nothing
        Dim dbTransInsert As IDbTransaction = Nothing
        Dim dbConnectInsert As IDbConnection = Nothing

        Dim bDesconocido As Boolean
        Dim bBuscarFilasPorPk As Boolean
        Dim dRow As DataRow
        Dim dRowLocal As DataRow

        'Obtener los criterios de búsqueda

        Dim iIterador As Integer
        Dim iPKIterador As Integer
        Dim sQueryInsert As String
        Dim sQueryUpdate As String
        Dim sSQLEnBruto As String

        Dim sbSQL As StringBuilder
        Dim bPrimeraColumna As Boolean = True
        Dim dsLocal As DataSet
        Dim dtLocal As DataTable
        Dim dColumns() As DataColumn
        Try

            ' The update transaction is opened before the local rows are read and is reused for
            ' every row statement.
            dbTransUpdate = Database.Item("DBCache").OpenTransaction()
            dbConnectUpdate = dbTransUpdate.Connection
            dsLocal = New DataSet
            ' The local rows are read with their primary key (Rows.Find looks them up by it).
            dbCmd = dbCmdSelectTabla(dTable.TableName)
            Database.Item("DBCache").GetDataSetFromQuery(dbCmd, dsLocal, dTable.TableName, True, 0)
            dbCmd.Dispose()
            dtLocal = dsLocal.Tables(dTable.TableName)
            ' The server table's primary key drives both the local lookup and the WHERE clause. An
            ' empty key sends every row down the INSERT path.
            dColumns = dTable.PrimaryKey

            ' A server table with no rows changes nothing locally. The open update transaction is
            ' simply closed in Finally without a commit.
            If dTable.Rows.Count > 0 Then
                sQueryInsert = sQueryInsertDataSet(dTable)
                sQueryUpdate = sQueryUpdateDataSet(dTable)
                sbSQL = New StringBuilder
                bBuscarFilasPorPk = True
                ' The loop continues while rows remain and no rebuild has happened. After a
                ' rebuild every row has already been written, so searching by key must stop.
                Do While iPKIterador < dTable.Rows.Count And bBuscarFilasPorPk
                    bPrimeraColumna = True
                    dRow = dTable.Rows(iPKIterador)
                    ' Any exception from the lookup counts as not found, so the row is written
                    ' with INSERT. One example is Rows.Find on a local table without a primary
                    ' key.
                    Try
                        dRowLocal = EncontrarFilaEnTablaLocal(dColumns, dtLocal, dRow)
                    Catch ex As Exception
                        dRowLocal = Nothing
                    End Try

                    If Not dRowLocal Is Nothing Then
                        'El diseño de la tabla está igual por eso entra.
                        For iIterador = 0 To dTable.Columns.Count - 1
                            If bPrimeraColumna Then
                                bPrimeraColumna = False
                            Else
                                sbSQL.Append(", ")
                            End If

                            sbSQL.Append(dTable.Columns(iIterador).ColumnName & "=")
                            Select Case dRow(iIterador).GetType().ToString()
                                Case "System.String"
                                    sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromString(CStr(dRow(iIterador))))
                                Case "System.DateTime", "System.TimeSpam"
                                    sbSQL.Append(" " & Database.Item("DBCache").QueryLiteral.FromDateTime(CDate(dRow(iIterador))))
                                Case "System.DBNull"
                                    sbSQL.Append(" null ")
                                Case Else
                                    sbSQL.Append(" '" & dRow(iIterador) & "' ")
                            End Select
                        Next

                        'Buscamos el del where.
                        iIterador = 0
                        ' iIterador is set back to 0 because the SET loop left it at
                        ' Columns.Count. In the WHERE clause only strings and dates pass through
                        ' QueryLiteral; other values are appended unquoted, so key Id = 3 gives
                        ' WHERE Id= 3.
                        sbSQL.Append(" " & "WHERE " & dColumns(iIterador).ColumnName & "= ")
                        Select Case dRow(dColumns(iIterador).ColumnName).GetType().ToString()
                            Case "System.String"
                                sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromString(CStr(dRow(dColumns(iIterador).ColumnName))))
                            Case "System.DateTime", "System.TimeSpam"
                                sbSQL.Append(" " & Database.Item("DBCache").QueryLiteral.FromDateTime(CDate(dRow(dColumns(iIterador).ColumnName))))
                            Case Else
                                sbSQL.Append(dRow(dColumns(iIterador).ColumnName))
                        End Select

                        ' Each further key column is added with AND. For example, key (Id_Pais,
                        ' Id_Idioma) with values (3, 2) gives WHERE Id_Pais= 3 AND Id_Idioma= 2.
                        If dColumns.Length > 1 Then
                            For iIterador = 1 To dColumns.Length - 1
                                sbSQL.Append(" AND " & dColumns(iIterador).ColumnName & "= ")
                                Select Case dRow(dColumns(iIterador).ColumnName).GetType().ToString()
                                    Case "System.String"
                                        sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromString(CStr(dRow(dColumns(iIterador).ColumnName))))
                                    Case "System.DateTime", "System.TimeSpam"
                                        sbSQL.Append(" " & Database.Item("DBCache").QueryLiteral.FromDateTime(CDate(dRow(dColumns(iIterador).ColumnName))))
                                    Case Else
                                        sbSQL.Append(dRow(dColumns(iIterador).ColumnName))
                                End Select

                            Next iIterador
                        End If
                        sSQLEnBruto = sQueryUpdate & sbSQL.ToString
                    Else
                        ' The INSERT values follow the same type rules as
                        ' dbCmdInsertElementoTablaVacia, in the same column order as the header
                        ' from sQueryInsertDataSet.
                        sbSQL.Append(" ( ")
                        For iIterador = 0 To dTable.Columns.Count - 1
                            If bPrimeraColumna Then
                                bPrimeraColumna = False
                            Else
                                sbSQL.Append(", ")
                            End If

                            Select Case dRow(iIterador).GetType().ToString()
                                Case "System.String"
                                    sbSQL.Append(" " & Database.Item("DBCache").QueryLiteral.FromString(CStr(dRow(iIterador))) & " ")
                                Case "System.DateTime", "System.TimeSpam"
                                    sbSQL.Append(" " & Database.Item("DBCache").QueryLiteral.FromDateTime(CDate(dRow(iIterador))) & " ")
                                Case "System.DBNull"
                                    sbSQL.Append(" null ")
                                Case Else
                                    sbSQL.Append(" '" & dRow(iIterador) & "' ")

                            End Select
                        Next
                        sSQLEnBruto = sQueryInsert & sbSQL.ToString & " ) "
                    End If

                    Try
                        'Tenemos el sql a bote pronto. Vamos a provar.
                        dbCmd = Database.Item("DBCache").NewCommand(sSQLEnBruto)
                        ' Each statement is bound to the update transaction, so every row change
                        ' becomes visible only through the single commit after the loop.
                        dbCmd.Transaction = dbTransUpdate
                        Database.Item("DBCache").ExecuteQuery(dbCmd)
                        bDesconocido = False

                    Catch ex As Exception
                        ' The rollback discards the UPDATEs and INSERTs already run for earlier
                        ' rows of this table. The transaction is then closed and cleared, so the
                        ' outer handlers and Finally skip it.
                        If Not dbTransUpdate Is Nothing Then
                            dbTransUpdate.Rollback()
                            Database.Item("DBCache").CloseTransaction(dbTransUpdate)
                            Database.Item("DBCache").CloseConnection(dbConnectUpdate)
                            dbTransUpdate = Nothing
                        End If
                        ' If CheckExceptionType throws, the drop and rebuild below do not run, and
                        ' the error reaches the outer handlers.
                        Database.Item("DBCache").CheckExceptionType(ex)

                        'Eliminamos la tabla antigua y la reinsertamos.
                        DropTable(dTable)
                        CreateTable(dTable)
                        ' Only the refill runs in this transaction. DropTable and CreateTable have
                        ' already run without one.
                        dbTransInsert = Database.Item("DBCache").OpenTransaction()
                        dbConnectInsert = dbTransInsert.Connection
                        InsertaValoresEnTablaVacia(dTable, dbTransInsert)
                        ' Stops the row loop, because InsertaValoresEnTablaVacia has written every
                        ' server row.
                        bBuscarFilasPorPk = False

                        dbTransInsert.Commit()
                    Finally
                        ' Closes the rebuild transaction and its connection once the commit has
                        ' run, or once the refill has failed.
                        If Not dbTransInsert Is Nothing Then
                            Database.Item("DBCache").CloseTransaction(dbTransInsert)
                            Database.Item("DBCache").CloseConnection(dbConnectInsert)
                        End If
                    End Try
                    'Ha ido bien. Sino entraríamos en el catch.
                    sbSQL.Length = 0
                    ' Moves to the next server row. After a rebuild, the loop condition ends the
                    ' loop anyway.
                    iPKIterador += 1
                Loop

                ' Commits all row statements together. dbTransUpdate is Nothing after a rebuild,
                ' whose rows were committed in their own transaction.
                If Not dbTransUpdate Is Nothing Then dbTransUpdate.Commit()
            End If

        Catch ex As LogSavedException
            ' Either transaction may still be open depending on where the failure happened. Each
            ' one that is not Nothing is rolled back.
            If Not dbTransUpdate Is Nothing Then dbTransUpdate.Rollback()
            If Not dbTransInsert Is Nothing Then dbTransInsert.Rollback()

            Throw ex
        Catch ex As Exception
            If Not dbTransUpdate Is Nothing Then dbTransUpdate.Rollback()
            If Not dbTransInsert Is Nothing Then dbTransInsert.Rollback()

            LogClient.SaveErrorInRemoteLogFile(ex, dTable.TableName)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            If Not dbTransUpdate Is Nothing Then
                Database.Item("DBCache").CloseTransaction(dbTransUpdate)
                Database.Item("DBCache").CloseConnection(dbConnectUpdate)
            End If
            If Not dbTransInsert Is Nothing Then
                Database.Item("DBCache").CloseTransaction(dbTransInsert)
                Database.Item("DBCache").CloseConnection(dbConnectInsert)
            End If

            sbSQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Produces the INSERT header with the column list in dTable's column order. For example, table
    ''' Paises with columns Id and Nombre gives INSERT INTO Paises ( Id , Nombre ) VALUES. Callers
    ''' append a parenthesised value list in the same order.
    ''' </summary>
    Private Function sQueryInsertDataSet(ByVal dTable As DataTable) As String
        Dim sbSQL As StringBuilder
        Dim dColumn As DataColumn
        Dim bPrimeraColumna As Boolean = True
        Dim sbColumnas As StringBuilder

        Try

            sbSQL = New StringBuilder
            sbColumnas = New StringBuilder
            sbSQL.Append(" INSERT INTO  " & dTable.TableName & " ")

            For Each dColumn In dTable.Columns
                If bPrimeraColumna Then
                    sbColumnas.Append(" ( " & dColumn.ColumnName & " ")
                    bPrimeraColumna = False
                Else
                    sbColumnas.Append(" , " & dColumn.ColumnName & " ")
                End If
            Next
            sbColumnas.Append(" ) ")
            sbSQL.Append(sbColumnas)
            sbSQL.Append(" VALUES ")

            Return sbSQL.ToString

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns "UPDATE &lt;table&gt; SET ". ActualizaTabla appends the column assignments and the
    ''' WHERE clause to it.
    ''' </summary>
    Private Function sQueryUpdateDataSet(ByVal dTable As DataTable) As String
        Dim sbHeader As StringBuilder
        Try

            sbHeader = New StringBuilder
            sbHeader.Append("UPDATE " & dTable.TableName & " SET ")

            Return sbHeader.ToString

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Nombre:            dbCmdInsertTablaTipos
    '   Descripcion:       Esta Routina es la que inserta en la tabla de tipos la fecha de la ultima
    '                      modificación realizada en la base de datos de servidor de una tabla
    '   Returns:           Un DBCommand construido que, una vez ejecutado, actualizará la fecha
    '                      en la base de datos local.
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------
    Public Function dbCmdInsertTablaTipos(ByVal sNombreTabla As String) As IDbCommand
        ' Builds an INSERT of the table name and the client's current time into
        ' Tipos_Ultimas_Modificaciones. The name is written as a string literal through
        ' FromString.
        Dim sbHeader As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sbHeader = New StringBuilder

            sbHeader.Append("Insert into Tipos_Ultimas_Modificaciones (Id_Nombre_Tabla ,Ultima_Modificacion) " & "VALUES  ")
            ' Now() is read when the command is built, not when it is executed.
            sbHeader.Append(" ( " & Database.Item("DBCache").QueryLiteral.FromString(sNombreTabla) & " , " & Database.Item("DBCache").QueryLiteral.FromDateTime(Now()) & " ) ")

            dbCmd = Database.Item("DBCache").NewCommand(sbHeader.ToString)


        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbHeader = Nothing
        End Try
        Return dbCmd

    End Function
    '----------------------------------------------------------------------------------------------------
    '   Nombre:            dbCmdCreateTabla
    '   Descripcion:       Esta Routina es la que crea una tabla de la base de datos cache local.
    '   Returns:           Un DBCommand construido que, cuando sea ejecutado, creará una tabla en la
    '                      base de datos cache local con el mismo nombre que el DTable que recibe como
    '                      entrada.
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------
    Public Function dbCmdCreateTabla(ByVal dTable As DataTable) As IDbCommand
        ' Maps each column's DataType to a column type. String becomes varchar(MaxLength), or memo
        ' when MaxLength is above 255; DateTime becomes datetime; every other type becomes number.
        ' For example, Id (Int32) and Nombre (String, MaxLength 50) with key Id give Create table
        ' Paises ( Id number , Nombre varchar ( 50) , PRIMARY KEY ( Id ) ). A string column whose
        ' MaxLength was never set reports -1, which is written as varchar ( -1).
        Dim sbHeader As New StringBuilder
        Dim dbCmd As IDbCommand
        Dim dColumn As DataColumn
        Dim bPrimeraColumna As Boolean = True

        Dim sbColumnas As New StringBuilder
        Dim sbPKs As New StringBuilder

        Try
            'Cabecera del sql.
            sbHeader.Append(" Create table  " & dTable.TableName & "  ( ")

            'Insertamos las columnas
            For Each dColumn In dTable.Columns

                If bPrimeraColumna Then
                    bPrimeraColumna = False
                Else
                    sbColumnas.Append(" , ")
                End If
                sbColumnas.Append(dColumn.ColumnName & "  ")

                Select Case dColumn.DataType.ToString
                    Case "System.String"
                        If dColumn.MaxLength > 255 Then
                            sbColumnas.Append(" memo ")
                        Else
                            sbColumnas.Append(" varchar ( " & dColumn.MaxLength & ") ")
                        End If
                    Case "System.DateTime", "System.TimeSpam"
                        sbColumnas.Append(" datetime ")
                    Case Else
                        sbColumnas.Append(" number ")

                End Select
            Next

            bPrimeraColumna = True
            ' Key columns are listed in the order of dTable.PrimaryKey. The first one opens the
            ' PRIMARY KEY clause.
            For Each dColumn In dTable.PrimaryKey

                If bPrimeraColumna Then
                    sbPKs.Append(" , PRIMARY KEY ( ")
                    bPrimeraColumna = False
                Else
                    sbPKs.Append(" , ")
                End If

                sbPKs.Append(dColumn.ColumnName & " ")
            Next

            ' sbPKs is non-empty only when the table has a primary key. Tables without one get no
            ' PRIMARY KEY clause.
            If sbPKs.Length > 1 Then
                sbColumnas.Append(sbPKs.ToString & " )")
            End If

            sbColumnas.Append(" )")

            sbHeader.Append(sbColumnas)
            dbCmd = Database.Item("DBCache").NewCommand(sbHeader.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbHeader = Nothing
        End Try
        Return dbCmd

    End Function
    '----------------------------------------------------------------------------------------------------
    '   Nombre:            dbCmdUpdateTablaTipos
    '   Descripcion:       Esta Routina es la que actualiza en la tabla de tipos la fecha de la ultima
    '                      modificación realizada en la base de datos de servidor de una tabla
    '   Returns:           Un DBCommand construido que, una vez ejecutado, actualizará la fecha
    '                      en la base de datos local.
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------
    Public Function dbCmdUpdateTablaTipos(ByVal sNombreTabla As String) As IDbCommand
        ' Sets Ultima_Modificacion to the client's current time on the row for sNombreTabla. If no
        ' row matches, the statement changes nothing rather than failing.
        Dim sbHeader As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbHeader = New StringBuilder

            sbHeader.Append("UPDATE Tipos_Ultimas_Modificaciones SET Ultima_Modificacion = " & Database.Item("DBCache").QueryLiteral.FromDateTime(Now()) & " ")
            sbHeader.Append("WHERE Id_Nombre_Tabla = " & Database.Item("DBCache").QueryLiteral.FromString(sNombreTabla) & " ")

            dbCmd = Database.Item("DBCache").NewCommand(sbHeader.ToString)


        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbHeader = Nothing
        End Try
        Return dbCmd

    End Function
    '----------------------------------------------------------------------------------------------------
    '   Nombre:            dbCmdSelectTabla
    '   Descripcion:       Esta Routina es la que crea un Select para una si mas tabla.
    '   Returns:           Un DBCommand construido que, cuando sea ejecutado, creará un DataSet global
    '                      rellenando en DataTables con el contenido de las tablas pasadas por parámetro.
    '                      Sólamente tendrá un DataTable si solo hay un nombre.
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------
    Public Function dbCmdSelectTabla(ByVal sNombreTabla As String) As IDbCommand

        ' Unfiltered form: passes an empty filter, so no WHERE clause is written.
        Try
            Return dbCmdSelectTabla(sNombreTabla, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds SELECT * FROM &lt;table&gt;, with WHERE &lt;filter&gt; added when a filter is given.
    ''' The filter is raw SQL, so ("Paises", "Id_Pais = 3") gives SELECT * FROM Paises WHERE Id_Pais
    ''' = 3.
    ''' </summary>
    Public Function dbCmdSelectTabla(ByVal sNombreTabla As String, ByVal sFiltro As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder

            sbSQL.Append("SELECT  * ")
            sbSQL.Append("FROM " & sNombreTabla & " ")
            ' VB string comparison treats Nothing as equal to "", so a Nothing filter also
            ' produces no WHERE clause.
            If sFiltro <> "" Then
                sbSQL.Append("WHERE ")
                sbSQL.Append(sFiltro)
            End If

            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' The call below, with an Integer as its second argument, matches the (table, language,
    ''' filter) overload. The result is a plain id_Idioma filter with no join.
    ''' </summary>
    Public Function dbCmdSelectTablaEnIdioma(ByVal sNombreTabla As String, ByVal iIdioma As Integer) As IDbCommand
        Try

            Return dbCmdSelectTablaEnIdioma(sNombreTabla, iIdioma, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Builds SELECT * FROM &lt;table&gt; WHERE id_Idioma = n, with AND &lt;filter&gt; added when a
    ''' filter is given. For example, ("Paises", 2, "Activo = 1") gives ... WHERE id_Idioma = 2 AND
    ''' Activo = 1.
    ''' </summary>
    Public Function dbCmdSelectTablaEnIdioma(ByVal sNombreTabla As String, ByVal iIdioma As Integer, _
                                                ByVal sFiltro As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmdSelect As IDbCommand

        Try
            sbSQL = New StringBuilder

            sbSQL.Append("SELECT * ")
            sbSQL.Append("FROM " & sNombreTabla & " ")
            sbSQL.Append("WHERE id_Idioma = " & iIdioma & "  ")
            If sFiltro <> "" Then
                sbSQL.Append("AND ")
                sbSQL.Append(sFiltro)
            End If

            dbCmdSelect = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
            dbCmdSelect = Nothing

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmdSelect

    End Function

    ''' <summary>
    ''' The String second argument selects the join overload, and an empty filter is passed on.
    ''' </summary>
    Public Function dbCmdSelectTablaEnIdioma(ByVal sNombreTabla As String, ByVal sNombreColumnaJoin As String, _
                                              ByVal iIdioma As Integer) As IDbCommand
        '-- OJO el filtro del idioma está a cargo del que llama a esta funcion
        '   ya que puede hacer un join con una tabla en la que donde idioma = 2 o en la que 
        '   where idioma = 100

        Try

            Return dbCmdSelectTablaEnIdioma(sNombreTabla, sNombreColumnaJoin, iIdioma, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Joins &lt;table&gt; with &lt;table&gt;_Idiomas on the join column. It keeps rows for one
    ''' language whose validity window contains the client's current time: Fecha_Inicial earlier
    ''' than Now, and Fecha_Final empty or later than Now. For example, ("Paises", "Id_Pais", 2)
    ''' gives SELECT * FROM Paises INNER JOIN Paises_Idiomas ON Paises.Id_Pais =
    ''' Paises_Idiomas.Id_Pais WHERE id_Idioma = 2 ... ORDER BY nombre.
    ''' </summary>
    Public Function dbCmdSelectTablaEnIdioma(ByVal sNombreTabla As String, ByVal sNombreColumnaJoin As String, _
                                              ByVal iIdioma As Integer, ByVal sFiltro As String) As IDbCommand
        '-- OJO el filtro del idioma está a cargo del que llama a esta funcion
        '   ya que puede hacer un join con una tabla en la que donde idioma = 2 o en la que 
        '   where idioma = 100
        Dim sbSQL As StringBuilder
        Dim dbCmdSelect As IDbCommand

        Try
            sbSQL = New StringBuilder

            sbSQL.Append("SELECT * ")
            sbSQL.Append("FROM " & sNombreTabla & " ")
            sbSQL.Append("INNER JOIN " & sNombreTabla & "_Idiomas ")
            sbSQL.Append("ON " & sNombreTabla & "." & sNombreColumnaJoin)
            sbSQL.Append(" = " & sNombreTabla & "_Idiomas." & sNombreColumnaJoin & " ")
            sbSQL.Append(" WHERE id_Idioma = " & iIdioma & " ")
            ' Both comparisons are strict, so a row whose Fecha_Inicial or Fecha_Final equals the
            ' current instant exactly is left out.
            sbSQL.Append(" AND( Fecha_Inicial < " & Database.Item("DBCache").QueryLiteral.FromDateTime(Now()) & " )")
            sbSQL.Append(" AND( Fecha_Final is NULL ")
            sbSQL.Append(" OR Fecha_Final > " & Database.Item("DBCache").QueryLiteral.FromDateTime(Now()) & " )")

            If sFiltro <> "" Then
                sbSQL.Append("AND ")
                sbSQL.Append(sFiltro)
            End If

            ' The ordering is fixed, so the joined result must contain a column named nombre, or
            ' the query fails when run.
            sbSQL.Append(" ORDER BY nombre")

            dbCmdSelect = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
            dbCmdSelect = Nothing

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmdSelect

    End Function

    ''' <summary>
    ''' Same query as the four-argument overload, except that a non-empty sOrderBy replaces the
    ''' default ORDER BY nombre.
    ''' </summary>
    Public Function dbCmdSelectTablaEnIdioma(ByVal sNombreTabla As String, ByVal sNombreColumnaJoin As String, _
                                              ByVal iIdioma As Integer, ByVal sFiltro As String, _
                                              ByVal sOrderBy As String) As IDbCommand
        '-- OJO el filtro del idioma está a cargo del que llama a esta funcion
        '   ya que puede hacer un join con una tabla en la que donde idioma = 2 o en la que 
        '   where idioma = 100

        Dim sbSQL As StringBuilder
        Dim dbCmdSelect As IDbCommand

        Try
            sbSQL = New StringBuilder

            sbSQL.Append("SELECT * ")
            sbSQL.Append("FROM " & sNombreTabla & " ")
            sbSQL.Append("INNER JOIN " & sNombreTabla & "_Idiomas ")
            sbSQL.Append("ON " & sNombreTabla & "." & sNombreColumnaJoin)
            sbSQL.Append(" = " & sNombreTabla & "_Idiomas." & sNombreColumnaJoin & " ")
            sbSQL.Append(" WHERE id_Idioma = " & iIdioma & " ")
            sbSQL.Append(" AND( Fecha_Inicial < " & Database.Item("DBCache").QueryLiteral.FromDateTime(Now()) & " )")
            sbSQL.Append(" AND( Fecha_Final is NULL ")
            sbSQL.Append(" OR Fecha_Final > " & Database.Item("DBCache").QueryLiteral.FromDateTime(Now()) & " )")

            If sFiltro <> "" Then
                sbSQL.Append("AND ")
                sbSQL.Append(sFiltro)
            End If
            If sOrderBy <> "" Then
                sbSQL.Append(" ORDER BY ")
                sbSQL.Append(sOrderBy)
            Else
                sbSQL.Append(" ORDER BY nombre")
            End If

            dbCmdSelect = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
            dbCmdSelect = Nothing

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmdSelect

    End Function

    ''' <summary>
    ''' Adds a second join, with &lt;table&gt;_Agrupados on the same column, and keeps only rows
    ''' whose Id_Agrupador_De_tipos equals the grouping value's number. Unlike the other join
    ''' builders, it writes no ORDER BY.
    ''' </summary>
    Public Function dbCmdSelectTablaAgrupadaEnIdioma(ByVal sNombreTabla As String, ByVal sNombreColumnaJoin As String, _
                                              ByVal iIdioma As Integer, ByVal iIdEntidadAgrupadora As ComponentesDeServidor.Constantes.AgrupadoresTipos) As IDbCommand
        '-- OJO el filtro del idioma está a cargo del que llama a esta funcion
        '   ya que puede hacer un join con una tabla en la que donde idioma = 2 o en la que 
        '   where idioma = 100
        Dim sbSQL As StringBuilder
        Dim dbCmdSelect As IDbCommand

        Try
            sbSQL = New StringBuilder

            sbSQL.Append("SELECT * ")
            ' The parentheses group the first join, so the second INNER JOIN applies to its
            ' result.
            sbSQL.Append("FROM (" & sNombreTabla & " ")
            sbSQL.Append("INNER JOIN " & sNombreTabla & "_Idiomas ")
            sbSQL.Append("ON " & sNombreTabla & "." & sNombreColumnaJoin)
            sbSQL.Append(" = " & sNombreTabla & "_Idiomas." & sNombreColumnaJoin & ") ")
            sbSQL.Append("INNER JOIN " & sNombreTabla & "_Agrupados ")
            sbSQL.Append("ON " & sNombreTabla & "." & sNombreColumnaJoin)
            sbSQL.Append(" = " & sNombreTabla & "_Agrupados." & sNombreColumnaJoin & " ")

            sbSQL.Append(" WHERE id_Idioma = " & iIdioma & " ")
            ' CStr on the enum yields its numeric value, which is written into the SQL unquoted.
            sbSQL.Append(" AND Id_Agrupador_De_tipos  = " & CStr(iIdEntidadAgrupadora) & " ")
            sbSQL.Append(" AND( Fecha_Inicial < " & Database.Item("DBCache").QueryLiteral.FromDateTime(Now()) & " )")
            sbSQL.Append(" AND( Fecha_Final is NULL ")
            sbSQL.Append(" OR Fecha_Final > " & Database.Item("DBCache").QueryLiteral.FromDateTime(Now()) & " )")
            dbCmdSelect = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
            dbCmdSelect = Nothing

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmdSelect

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Nombre:            dbCmdDeleteTabla
    '   Descripcion:       Esta Routina es la que crea un Delete para una si mas tablas.
    '   Returns:           Un DBCommand construido que, cuando sea ejecutado, actualizará los
    '                      datos almacenados en BD de cache local
    '   Parámetros: 
    '   Notas:
    '----------------------------------------------------------------------------------------------------
    Public Function dbCmdDeleteTabla(ByVal sNombreTabla As String) As IDbCommand
        ' Builds a statement that removes every row of the named table, with no WHERE clause.
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder

            sbSQL.Append("DELETE * ")
            sbSQL.Append("FROM " & sNombreTabla)

            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Builds DROP TABLE &lt;name&gt;, with the name concatenated exactly as given.
    ''' </summary>
    Public Function dbCmdDropTabla(ByVal sNombreTabla As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder

            sbSQL.Append("DROP TABLE  ")
            sbSQL.Append(sNombreTabla)

            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Reads the valor of one preference with a scalar query. If the first attempt throws,
    ''' CrearPreferenciasEnCache tries to create and seed the Preferencias table, and the same
    ''' command runs once more; a second failure is logged and raised. For a missing attribute, the
    ''' result is whatever GetScalarFromQuery returns when there is no row, converted to String
    ''' under Option Strict Off.
    ''' </summary>
    Public Function DameValorDeAtributo(ByVal sAtributo As String) As String

        Dim dbCmd As IDbCommand

        Try

            'Construimos la consulta
            dbCmd = dbCmdSelectValorPreferencias(sAtributo)
            Try
                DameValorDeAtributo = Database.Item("DBCache").GetScalarFromQuery(dbCmd)
            Catch ex As Exception
                CrearPreferenciasEnCache()
                DameValorDeAtributo = Database.Item("DBCache").GetScalarFromQuery(dbCmd)
            End Try

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works as an upsert. It runs the UPDATE and, when ExecuteQuery reports zero rows, inserts the
    ''' attribute instead. The return value is the count from whichever statement ran last. For
    ''' example, the first call for a new attribute updates 0 rows, then inserts and returns 1.
    ''' </summary>
    Public Function ActualizaValorDeAtributo(ByVal sAtributo As String, ByVal sValor As String) As Integer

        Dim dbCmd As IDbCommand

        Try

            'Construimos la consulta
            dbCmd = dbCmdUpdateValorPreferencias(sAtributo, sValor)
            Try
                ActualizaValorDeAtributo = Database.Item("DBCache").ExecuteQuery(dbCmd)
            Catch ex As Exception
                ' If CREATE fails inside CrearPreferenciasEnCache, its seeding calls are skipped,
                ' so no further recursion happens. The retry here then fails and is logged.
                CrearPreferenciasEnCache()
                ActualizaValorDeAtributo = Database.Item("DBCache").ExecuteQuery(dbCmd)
            End Try

            ' Zero rows updated means the attribute does not exist yet, so an INSERT is built and
            ' run. It runs outside the retry, so a failure goes straight to the handler below.
            If ActualizaValorDeAtributo = 0 Then
                dbCmd = dbCmdInsertAtributoPreferencias(sAtributo, sValor)
                ActualizaValorDeAtributo = Database.Item("DBCache").ExecuteQuery(dbCmd)
            End If
        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates to ActualizaValorDeAtributo, which already inserts when nothing was updated. The
    ''' extra insert here runs only when that call returns zero or less.
    ''' </summary>
    Public Function InsertarAtributoPreferencias(ByVal sAtributo As String, ByVal sValor As String) As Integer
        Dim dbCmd As IDbCommand

        Try
            InsertarAtributoPreferencias = ActualizaValorDeAtributo(sAtributo, sValor)

            If InsertarAtributoPreferencias <= 0 Then
                dbCmd = dbCmdInsertAtributoPreferencias(sAtributo, sValor)
                InsertarAtributoPreferencias = Database.Item("DBCache").ExecuteQuery(dbCmd)
            End If
        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the row count that ExecuteQuery reports for the delete, zero when the attribute was
    ''' absent. If the first attempt throws, the table is created and seeded, and the delete is
    ''' tried once more.
    ''' </summary>
    Public Function BorraAtributoPreferencias(ByVal sAtributo As String) As Integer
        Dim dbCmd As IDbCommand

        Try
            dbCmd = dbCmdDeleteAtributoPreferencias(sAtributo)
            Try
                BorraAtributoPreferencias = Database.Item("DBCache").ExecuteQuery(dbCmd)
            Catch ex As Exception
                'Está preparado para BD local. Si no es remoto.
                CrearPreferenciasEnCache()
                BorraAtributoPreferencias = Database.Item("DBCache").ExecuteQuery(dbCmd)
            End Try

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmd = Nothing
        End Try
    End Function
    '-----------------------------------------------
    '-- Preferencias clientes

    Public Function dbCmdSelectValorPreferencias(ByVal sAtributo As String) As IDbCommand

        ' Selects valor for one atributo. The attribute passes through QueryLiteral.FromString, so
        ' callers pass plain text without quotes.
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder(331)

            sbSQL.Append("SELECT valor ")
            sbSQL.Append("FROM preferencias ")
            sbSQL.Append("WHERE atributo = " & Database.Item("DBCache").QueryLiteral.FromString(sAtributo) & " ")

            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Builds UPDATE preferencias SET valor = &lt;literal&gt; WHERE atributo = &lt;literal&gt;.
    ''' Both values are turned into literals by FromString.
    ''' </summary>
    Public Function dbCmdUpdateValorPreferencias(ByVal sAtributo As String, ByVal sValor As String) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder(331)

            sbSQL.Append("Update preferencias ")
            sbSQL.Append("SET valor =" & Database.Item("DBCache").QueryLiteral.FromString(sValor) & "")
            sbSQL.Append(" WHERE atributo = " & Database.Item("DBCache").QueryLiteral.FromString(sAtributo) & " ")
            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Deletes the single row for the attribute, whose name is turned into a literal by FromString.
    ''' </summary>
    Public Function dbCmdDeleteAtributoPreferencias(ByVal sAtributo As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder

            sbSQL.Append("DELETE FROM preferencias ")
            sbSQL.Append("WHERE atributo = " & Database.Item("DBCache").QueryLiteral.FromString(sAtributo) & " ")
            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)


        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd

    End Function
    ''' <summary>
    ''' Inserts a new (Atributo, Valor) pair. Atributo is the table's primary key in
    ''' CrearPreferenciasEnCache, so inserting an existing attribute fails.
    ''' </summary>
    Public Function dbCmdInsertAtributoPreferencias(ByVal sNombreAtributo As String, ByVal sValue As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder(218)

            sbSQL.Append("INSERT INTO Preferencias(Atributo,Valor")
            sbSQL.Append(") VALUES (")
            sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromString(sNombreAtributo) & "," & Database.Item("DBCache").QueryLiteral.FromString(sValue) & " ) ")
            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Creates Preferencias with Atributo as its primary key and both columns as varchar(50). It
    ''' then seeds two attributes with "0" through a new instance. Every error, including the table
    ''' already existing, is swallowed, so the calling method simply retries its own statement.
    ''' </summary>
    Private Sub CrearPreferenciasEnCache()
        Dim dbCmd As IDbCommand
        Dim sSQL As String
        Dim objCache As CacheBDCliente

        Try
            sSQL = " Create table Preferencias ( Atributo varchar (50) , Valor varchar (50),  PRIMARY KEY(Atributo))"
            dbCmd = Database.Item("DBCache").NewCommand()
            dbCmd.CommandText = sSQL

            Database.Item("DBCache").ExecuteQuery(dbCmd)
            objCache = New CacheBDCliente
            ' The seeding goes through the upsert path: the UPDATE finds no row in the new table,
            ' so each attribute is inserted.
            objCache.ActualizaValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento", "0")
            objCache.ActualizaValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento", "0")

        Catch
            'No se crea la tabla de preferencias
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            objCache = Nothing
        End Try

    End Sub

End Class

' Serves saved search filters and runs entity searches against the database reached through
' Database("DBCentral"). Saved filters are read, inserted, updated and deleted by entity type
' through private builders that return ready IDbCommand objects. A search call first fills the
' default ordering through ObtenerParametrosOrdenacion. It then dispatches on the entity type to a
' GeneraConsulta builder that appends SQL text to a shared StringBuilder, adds an ordinal Order
' by, runs the text and, when TORNERA is set, trims rows in ExclusionDeDatos. Counts wrap the same
' builder output in SELECT COUNT(*), several builders choose between SQL Server and OleDB
' dialects, and errors are logged before callers see LogSavedException.
Imports Generic.ServiceComponents.Utilities
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports System.Configuration


''' <summary>
''' Derives from MarshalByRefObject, so a remoting client works through a proxy and each call runs
''' in the server's process. The class keeps no fields. Each call builds its own commands and
''' reaches the database only through Database("DBCentral"), so calls share no state of their own.
''' </summary>
Public Class FiltrosPredefinidosServidor
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Returns the filtros_predefinidos rows for one entity type: id, owner, description, both
    ''' query texts and the last-modification pair. The table is read back under the name
    ''' "Filtros_Predefinidos", the same name handed to GetDataSetFromQuery. Renaming one without
    ''' the other makes the Tables lookup return Nothing.
    ''' </summary>
    Public Function ObtenerFiltros( _
            ByVal iEntidad As TiposEntidadesBuscables _
        ) As DataTable
        Dim dbCmdQuery As IDbCommand
        Dim dsResultados As DataSet
        Dim dtResultados As DataTable

        Try
            dsResultados = New DataSet
            dbCmdQuery = dbCmdSelectFiltrosPredefinidos(iEntidad)
            Database("DBCentral").GetDataSetFromQuery(dbCmdQuery, dsResultados, "Filtros_Predefinidos")
            dtResultados = dsResultados.Tables("Filtros_Predefinidos")
        Catch m_ex As LogSavedException
            ' A LogSavedException means the error was already logged deeper down, so it is
            ' rethrown untouched. The next branch logs any other exception and swaps it for a new
            ' LogSavedException. Callers therefore only ever see that type, and no error is logged
            ' twice. Every public method below uses this pair of catches.
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dtResultados
    End Function
    ''' <summary>
    ''' Deletes one saved filter. The WHERE clause built by dbCmdDeleteFiltrosPredefinidos requires
    ''' both the entity type and the filter id to match, so an id stored under a different entity
    ''' type is left in place.
    ''' </summary>
    Public Sub EliminarFiltro( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal iIdFiltro As Integer _
        )
        Dim dbCmdExec As IDbCommand

        Try
            dbCmdExec = dbCmdDeleteFiltrosPredefinidos(iEntidad, iIdFiltro)
            Database("DBCentral").ExecuteQuery(dbCmdExec)
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Lists the search criteria configured for one entity: criterion id, real column name, master
    ''' table of allowed values, the id column in that table and the esnumerico flag. Rows come from
    ''' an inner join, so only criteria defined in both criteria tables appear.
    ''' </summary>
    Public Function ObtenerCamposBusqueda( _
            ByVal iEntidad As TiposEntidadesBuscables _
        ) As DataTable
        Dim dbCmdQuery As IDbCommand
        Dim dsResultados As DataSet
        Dim dtResultados As DataTable

        Try
            dsResultados = New DataSet
            dbCmdQuery = dbCmdSelectTiposEntidadesBuscablesCriterios(iEntidad)
            Database("DBCentral").GetDataSetFromQuery(dbCmdQuery, dsResultados, "Entidades_Buscables")
            dtResultados = dsResultados.Tables("Entidades_Buscables")
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dtResultados
    End Function

    ''' <summary>
    ''' Same join as ObtenerCamposBusqueda, narrowed to criteria flagged for the simple search, and
    ''' returning criterio_por_defecto instead of esnumerico. Both methods name their result table
    ''' "Entidades_Buscables".
    ''' </summary>
    Public Function ObtenerCamposBusquedaSencilla( _
            ByVal iEntidad As TiposEntidadesBuscables _
        ) As DataTable
        Dim dbCmdQuery As IDbCommand
        Dim dsResultados As DataSet
        Dim dtResultados As DataTable

        Try
            dsResultados = New DataSet
            dbCmdQuery = dbCmdSelectTiposEntidadesBuscablesCriteriosSencilla(iEntidad)
            Database("DBCentral").GetDataSetFromQuery(dbCmdQuery, dsResultados, "Entidades_Buscables")
            dtResultados = dsResultados.Tables("Entidades_Buscables")
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dtResultados
    End Function

    ''' <summary>
    ''' Returns value/name pairs for a lookup table: the given column as valor, plus nombre from the
    ''' matching translation rows for one language. The language arrives as a string and CInt
    ''' converts it below, so non-numeric text raises InvalidCastException, which the catch logs and
    ''' turns into LogSavedException. Table and column names are checked inside
    ''' dbCmdSelectValoresPredefinidos before they reach the SQL.
    ''' </summary>
    Public Function ObtenerValoresPredefinidos( _
            ByVal sNombreTabla As String, _
            ByVal sCampo As String, _
            ByVal iIdIdioma As String _
    ) As DataTable

        Dim dbCmdQuery As IDbCommand
        Dim dsResultados As DataSet
        Dim dtResultados As DataTable

        Try

            dsResultados = New DataSet
            dbCmdQuery = dbCmdSelectValoresPredefinidos(sNombreTabla, sCampo, CInt(iIdIdioma))
            Database("DBCentral").GetDataSetFromQuery(dbCmdQuery, dsResultados, "Valores_Predefinidos")
            dtResultados = dsResultados.Tables("Valores_Predefinidos")
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dtResultados
    End Function
    ''' <summary>
    ''' Inserts a new saved filter inside a transaction. The filter id is drawn from a sequence, the
    ''' INSERT runs and the transaction is committed. Unlike the other public methods, a failure
    ''' here is rolled back and logged but not rethrown, so the caller gets no signal that nothing
    ''' was stored.
    ''' </summary>
    Public Sub GuardarFiltro( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal sIdUsuario As String, _
            ByVal sDescripcion As String, _
            ByVal sConsulta As String, _
            ByVal sConsultaVistaUsuario As String _
        )
        Dim dbCmdExec As IDbCommand
        Dim dbTrn As IDbTransaction
        Dim dbConn As IDbConnection
        Dim lNextIdFiltro As Long
        ' Identifier handed to Sequences.GetNextSequence; the value it returns becomes id_filtro
        ' of the new row.
        Const iIdSeqFiltrosPredefinidos As Integer = 1

        Try
            ' The transaction is opened before the sequence is read, so the Finally block has a
            ' transaction and its connection to close. dbConn is taken from the transaction so the
            ' connection can be closed explicitly as well.
            dbTrn = Database("DBCentral").OpenTransaction()
            dbConn = dbTrn.Connection
            lNextIdFiltro = Database("DBCentral").Sequences.GetNextSequence(iIdSeqFiltrosPredefinidos)
            ' lNextIdFiltro is a Long but the builder's parameter is an Integer, so a sequence
            ' value above Integer.MaxValue raises OverflowException during the implicit conversion
            ' and lands in the catch. Now becomes ultima_modificacion_fecha, and sIdUsuario is
            ' written both as owner and as last modifier.
            dbCmdExec = dbCmdInsertNuevoFiltro(iEntidad, sIdUsuario, sDescripcion, sConsulta, sConsultaVistaUsuario, lNextIdFiltro, Now)
            Database("DBCentral").ExecuteQuery(dbCmdExec)
            dbTrn.Commit()
        Catch ex As Exception
            ' If OpenTransaction itself failed, dbTrn is still Nothing and there is nothing to
            ' roll back.
            If Not dbTrn Is Nothing Then dbTrn.Rollback()
            'Lo registramos, pero no mostramos nada, ya que este error no es importante.
            LogServer.SaveErrorInLogFile(ex)
        Finally
            ' Runs on success and failure alike, so the transaction and the connection taken from
            ' it are released on every path. When OpenTransaction failed, both variables are still
            ' Nothing when they reach these calls.
            Database("DBCentral").CloseTransaction(dbTrn)
            Database("DBCentral").CloseConnection(dbConn)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites the description, both query texts, the modification date and the modifying user of
    ''' the filter that matches the entity type and id. id_usuario, the owner written at insert
    ''' time, is not in the SET list, so editing changes only ultima_modificacion_usuario. An UPDATE
    ''' that matches no row is not an error in SQL, so a wrong id raises no exception.
    ''' </summary>
    Public Sub ActualizarFiltro( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal iIdFiltro As Integer, _
            ByVal sIdUsuario As String, _
            ByVal sDescripcion As String, _
            ByVal sConsulta As String, _
            ByVal sConsultaVistaUsuario As String _
        )
        Dim dbCmdExec As IDbCommand

        Try
            dbCmdExec = dbCmdUpdateFiltrosPredefinidos(iEntidad, iIdFiltro, sIdUsuario, sDescripcion, sConsulta, sConsultaVistaUsuario, Now)
            Database("DBCentral").ExecuteQuery(dbCmdExec)
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Combines counting and fetching in one remote call. With both flags set, a COUNT(*) runs
    ''' first; a zero count skips the fetch, and otherwise all rows are fetched and the count is
    ''' replaced by their number. With only rows requested, the count stays 0. With only the count
    ''' requested, an empty DataTable comes back. The ordering parameters are ByRef, so defaults
    ''' chosen during the fetch travel back to the caller.
    ''' </summary>
    Public Function ObtenerCuentaYResultadosYParametrosOrdenacion(ByRef iCuentaResultados As Integer, ByVal iEntidad As TiposEntidadesBuscables, ByVal sConsulta As String, ByVal iIdioma As Integer, ByRef iColumnaOrdenacion As Integer, ByRef iTipoOrdenacion As DataOrdering, ByVal Id_delegacion As Integer, ByVal bDevolverCuenta As Boolean, ByVal bDevolverResultados As Boolean) As DataTable
        Try

            Dim dTableResultados As New DataTable()
            ' Reset first so every path, including "count not requested", leaves a defined value
            ' in the ByRef parameter.
            iCuentaResultados = 0
            If bDevolverCuenta Then
                iCuentaResultados = ObtenerCuentaResultados(iEntidad, sConsulta, iIdioma, Id_delegacion)

            End If
            ' AndAlso binds tighter than OrElse, so this reads: rows requested and (count
            ' requested and non-zero, or count not requested). A zero count therefore saves the
            ' second query.
            If (bDevolverResultados) AndAlso _
                ((bDevolverCuenta) AndAlso (iCuentaResultados <> 0) OrElse Not bDevolverCuenta) Then
                dTableResultados = ObtenerResultados(iEntidad, sConsulta, iIdioma, iColumnaOrdenacion, iTipoOrdenacion, Id_delegacion)
            End If
            If (bDevolverCuenta) AndAlso (bDevolverResultados) AndAlso Not dTableResultados Is Nothing Then
                ' The row count replaces the COUNT(*) value because ExclusionDeDatos may drop rows
                ' after the fetch. For example, COUNT(*) gives 12, exclusion removes 3 rows, and
                ' the caller sees 9, which matches the rows it receives.
                iCuentaResultados = dTableResultados.Rows.Count()
            End If
            ObtenerCuentaYResultadosYParametrosOrdenacion = dTableResultados
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Paged counterpart of ObtenerCuentaYResultadosYParametrosOrdenacion. The count is the total
    ''' over all pages and is not overwritten by the size of the returned page. With TORNERA set,
    ''' the total comes from fetching every row through ObtenerResultados, so rows removed by
    ''' ExclusionDeDatos are not counted. The page itself is then fetched separately.
    ''' </summary>
    Public Function ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion(ByRef iCuentaResultados As Integer, ByVal iEntidad As TiposEntidadesBuscables, ByVal sConsulta As String, ByVal iTamanioPagina As Integer, ByVal iPaginaActual As Integer, ByVal iIdioma As Integer, ByRef iColumnaOrdenacion As Integer, ByRef iTipoOrdenacion As DataOrdering, ByVal Id_Delegacion As Integer, ByVal bDevolverCuenta As Boolean, ByVal bDevolverResultados As Boolean) As DataTable
        Try
            Dim dTableResultados As New DataTable()
            iCuentaResultados = 0
            If bDevolverCuenta Then
                If (Not TORNERA) Then
                    'Implementación ORIGINAL
                    iCuentaResultados = ObtenerCuentaResultados(iEntidad, sConsulta, iIdioma, Id_Delegacion)
                Else
                    'Para estudio tenemos que hacer la exclusión de personas en el listado de resultados para luego contabilizarlos para las paginas
                    'esto solo en el caso de los profesionales
                    dTableResultados = ObtenerResultados(iEntidad, sConsulta, iIdioma, iColumnaOrdenacion, iTipoOrdenacion, Id_Delegacion)
                    ' The total is the row count left after ExclusionDeDatos instead of the raw
                    ' COUNT(*). If rows are not requested, this full unpaged table is what the
                    ' method returns.
                    iCuentaResultados = dTableResultados.Rows.Count()

                End If

            End If
            ' Same gate as the unpaged method. A zero total skips the page query, leaving either
            ' the empty new table or, under TORNERA, the empty full result.
            If (bDevolverResultados) AndAlso _
                ((bDevolverCuenta) AndAlso (iCuentaResultados <> 0) OrElse Not bDevolverCuenta) Then
                dTableResultados = ObtenerResultadosPaginados(iEntidad, sConsulta, iTamanioPagina, iPaginaActual, iIdioma, iColumnaOrdenacion, iTipoOrdenacion, Id_Delegacion)
            End If
            ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion = dTableResultados

        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Overload without delegation; it forwards -1. Builders read the delegation differently:
    ''' Expedientes and Documentos filter only when it is greater than 0, Registros when it is 0 or
    ''' more. So -1 disables the filter everywhere, while 0 would still filter Registros.
    ''' </summary>
    Public Function ObtenerResultados( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal sConsulta As String, _
            ByVal iIdioma As Integer, _
            ByRef iColumnaOrdenacion As Integer, _
            ByRef iTipoOrdenacion As DataOrdering _
        ) As DataTable
        Try
            Return ObtenerResultados( _
                iEntidad, sConsulta, iIdioma, _
                iColumnaOrdenacion, iTipoOrdenacion, -1)
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Runs a full, unpaged search. It fills the default ordering when the caller gave none, lets
    ''' the entity's builder append the SELECT with sConsulta spliced in, appends an ordinal Order
    ''' by, executes, and applies ExclusionDeDatos when TORNERA is set. sConsulta must already be a
    ''' SQL condition valid for the current provider, because builders paste it as text into their
    ''' WHERE clauses.
    ''' </summary>
    Public Function ObtenerResultados( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal sConsulta As String, _
            ByVal iIdioma As Integer, _
            ByRef iColumnaOrdenacion As Integer, _
            ByRef iTipoOrdenacion As DataOrdering, ByVal Id_Delegacion As Integer _
        ) As DataTable
        Dim dbCmdQuery As IDbCommand
        Dim dsResultados As DataSet
        Dim dtResultados As DataTable
        Dim sbConsulta As New Text.StringBuilder(2048)
        Dim sQueryAEjecutar As String

        Try

            ' Only a column of 0 or below is replaced. A positive column supplied by the caller is
            ' kept together with its direction. Profesionales gets no default, so its column stays
            ' as given.
            If iColumnaOrdenacion <= 0 Then
                ObtenerParametrosOrdenacion(iEntidad, _
                                iColumnaOrdenacion, iTipoOrdenacion)
            End If

            ' True only when no ordinal ordering will be appended below. It is handed to the
            ' builder as bOrdenar, so the builder writes its own ORDER BY only in that case and
            ' the statement never ends with two ORDER BY clauses.
            Dim bSinParametrosOrdenacion As Boolean
            If iColumnaOrdenacion > 0 Then
                bSinParametrosOrdenacion = False
            Else
                bSinParametrosOrdenacion = True
            End If

            ' Each entity type maps to one builder. Expedientes, Documentos and Registros also
            ' receive the delegation. Minutas, Liquidaciones and Dietas have no builder and append
            ' nothing.
            Select Case iEntidad
                Case TiposEntidadesBuscables.Arquitectos
                    GeneraConsultaArquitectos(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Expedientes
                    GeneraConsultaExpedientes(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion, Id_Delegacion)
                Case TiposEntidadesBuscables.Documentos
                    GeneraConsultaDocumentos(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion, Id_Delegacion)
                Case TiposEntidadesBuscables.Minutas
                Case TiposEntidadesBuscables.Liquidaciones
                Case TiposEntidadesBuscables.Encargantes
                    GeneraConsultaEncargantes(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Registros
                    GeneraConsultaRegistro(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion, Id_Delegacion)
                Case TiposEntidadesBuscables.Dietas
                Case TiposEntidadesBuscables.Bancos
                    GeneraConsultaBancos(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Oficinas
                    GeneraConsultaOficinas(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Personas
                    GeneraConsultaPersonas(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Organismos
                    GeneraConsultaOrganismos(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Colegios
                    GeneraConsultaColegios(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Sociedades
                    GeneraConsultaSociedades(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.PersonasYOrganismos
                    GeneraConsultaPersonasYOrganismos(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)

                Case TiposEntidadesBuscables.Profesionales
                    GeneraConsultaProfesionales(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)


            End Select

            sQueryAEjecutar = sbConsulta.ToString()

            ' Ordering is by position in the select list, so the number depends on each builder's
            ' column order. Example: Expedientes defaults to 4 Descending, giving " Order by 4
            ' Desc", and the fourth column is Titulo in both provider variants.
            If iColumnaOrdenacion > 0 Then
                sQueryAEjecutar &= " Order by " _
                        & iColumnaOrdenacion.ToString() & " " _
                        & IIf(iTipoOrdenacion = DataOrdering.Descending, "Desc", "Asc")
            End If
            dbCmdQuery = Database("DBCentral").NewCommand(sQueryAEjecutar)
            dsResultados = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmdQuery, dsResultados, "Resultados")
            dtResultados = dsResultados.Tables("Resultados")
            ' ExclusionDeDatos edits dtResultados in place, so the table returned below is the
            ' trimmed one.
            If TORNERA Then
                ExclusionDeDatos(iEntidad, dtResultados)
            End If
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try


        Return dtResultados
    End Function
    ''' <summary>
    ''' Post-filters a fetched table. For Profesionales it deletes rows whose tipo column contains
    ''' "banco" in any letter case, then keeps one row per Nif. Encargantes and PersonasYOrganismos
    ''' get only the one-row-per-Nif step, and other entity types pass through unchanged. The table
    ''' needs Nif and Ultima_Modificacion_Fecha columns, plus tipo for Profesionales, which the
    ''' TORNERA variants of those builders select.
    ''' </summary>
    Private Sub ExclusionDeDatos(ByVal iEntidad As TiposEntidadesBuscables, ByRef dTableResultados As DataTable)
        ' Regla 1: PARA PROFESIONALES NO SE MUESTRAN LOS CLIENTES DEL TORTAFEN
        ' Regla 2: PROFESIONALES un solo profesional ( el m'as moderno, el más alto en listado)
        '          LO MISMO PARA ENCARGANTES ( este solo para ceo-ce
        ' Regla 3: PERSONAC PARA PERSONAS Y ORGANISMOS un solo nombre repetido( el más moderno)
        Try


            'Regla 1
            Select Case iEntidad

                Case TiposEntidadesBuscables.Profesionales
                    Dim dRow As DataRow
                    ' For rows in the Unchanged state, Delete only marks them as Deleted instead
                    ' of removing them, so the For Each keeps its place. AcceptChanges then drops
                    ' the marked rows.
                    For Each dRow In dTableResultados.Rows
                        If dRow("tipo").tolower().indexof("banco") <> -1 Then
                            dRow.Delete()

                        End If

                    Next
                    dTableResultados.AcceptChanges()

                    'Regla 2 para ceo-ce solamente
                    If TORNERA Then
                        ' The view sorts by Nif and, within one Nif, puts the newest
                        ' Ultima_Modificacion_Fecha first. ToTable copies that order, the original
                        ' is cleared and refilled with only the first row seen per Nif. Example:
                        ' two rows share a Nif and one was modified later; it sorts first and is
                        ' kept. The table comes out sorted by Nif whatever the SQL Order by was,
                        ' and paged calls remove duplicates only within the page.
                        Dim dvVista As New DataView(dTableResultados)
                        ' Ordenamos por nif fecha ultima modificación desc 
                        dvVista.Sort = "Nif,Ultima_Modificacion_Fecha desc"
                        Dim dtTable As DataTable = dvVista.ToTable()
                        dTableResultados.Clear()
                        For Each dRow In dtTable.Rows
                            ' verificamos si no existe en 'dTableResultados si  existe lo comparamos su fecha de modificación
                            ' si es menor entonces lo omitimos 
                            If dTableResultados.Select("nif='" & dRow("nif") & "'").Length = 0 Then
                                ' ItemArray copies the values into a new row, because a DataRow
                                ' that belongs to one table cannot be added to another.
                                dTableResultados.Rows.Add(dRow.ItemArray())
                            End If
                        Next
                        ' Marks the re-added rows Unchanged so the returned table carries no
                        ' pending changes.
                        dTableResultados.AcceptChanges()
                    End If
                ' Same one-row-per-Nif step as for Profesionales, without the "banco" deletion.
                Case TiposEntidadesBuscables.Encargantes
                    'Regla 2
                    If TORNERA Then
                        Dim dvVista As New DataView(dTableResultados)
                        Dim dRow As DataRow
                        ' Ordenamos por nif fecha ultima modificación desc 
                        dvVista.Sort = "Nif,Ultima_Modificacion_Fecha desc"
                        Dim dtTable As DataTable = dvVista.ToTable()
                        dTableResultados.Clear()
                        For Each dRow In dtTable.Rows
                            ' verificamos si no existe en 'dTableResultados si  existe lo comparamos su fecha de modificación
                            ' si es menor entonces lo omitimos 
                            If dTableResultados.Select("nif='" & dRow("nif") & "'").Length = 0 Then
                                dTableResultados.Rows.Add(dRow.ItemArray())
                            End If
                        Next
                        dTableResultados.AcceptChanges()
                    End If
                ' Same step again. These rows come from GeneraConsultaPersonasYOrganismos, whose
                ' two UNION branches both select Nif and Ultima_Modificacion_Fecha.
                Case TiposEntidadesBuscables.PersonasYOrganismos
                    'Regla 2
                    If TORNERA Then
                        Dim dvVista As New DataView(dTableResultados)
                        Dim dRow As DataRow
                        ' Ordenamos por nif fecha ultima modificación desc 
                        dvVista.Sort = "Nif,Ultima_Modificacion_Fecha desc"
                        Dim dtTable As DataTable = dvVista.ToTable()
                        dTableResultados.Clear()
                        For Each dRow In dtTable.Rows
                            ' verificamos si no existe en 'dTableResultados si  existe lo comparamos su fecha de modificación
                            ' si es menor entonces lo omitimos 
                            If dTableResultados.Select("nif='" & dRow("nif") & "'").Length = 0 Then
                                dTableResultados.Rows.Add(dRow.ItemArray())
                            End If
                        Next
                        dTableResultados.AcceptChanges()
                    End If
            End Select

        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub
    ''' <summary>
    ''' Paged overload without delegation; it forwards -1, which disables the delegation filters of
    ''' every builder, as in ObtenerResultados.
    ''' </summary>
    Public Function ObtenerResultadosPaginados( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal sConsulta As String, _
            ByVal iTamanioPagina As Integer, _
            ByVal iPaginaActual As Integer, _
            ByVal iIdioma As Integer, _
            ByRef iColumnaOrdenacion As Integer, _
            ByRef iTipoOrdenacion As DataOrdering _
        ) As DataTable
        Try
            Return ObtenerResultadosPaginados( _
                iEntidad, sConsulta, iTamanioPagina, iPaginaActual, iIdioma, _
                iColumnaOrdenacion, iTipoOrdenacion, -1)

        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Same pipeline as the unpaged ObtenerResultados, except that the execution call also receives
    ''' iPaginaActual and iTamanioPagina, so the returned table holds only what that call yields for
    ''' the requested page. ExclusionDeDatos then runs on that page alone.
    ''' </summary>
    Public Function ObtenerResultadosPaginados( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal sConsulta As String, _
            ByVal iTamanioPagina As Integer, _
            ByVal iPaginaActual As Integer, _
            ByVal iIdioma As Integer, _
            ByRef iColumnaOrdenacion As Integer, _
            ByRef iTipoOrdenacion As DataOrdering, _
            ByVal Id_Delegacion As Integer _
        ) As DataTable
        Dim dbCmdQuery As IDbCommand
        Dim dsResultados As DataSet
        Dim dtResultados As DataTable
        Dim sbConsulta As New Text.StringBuilder(2048)
        Dim sQueryAEjecutar As String


        Try

            If iColumnaOrdenacion <= 0 Then
                ObtenerParametrosOrdenacion(iEntidad, iColumnaOrdenacion, iTipoOrdenacion)
            End If
            ' Declared without a type, so with Option Strict Off it is an Object holding a
            ' Boolean. It plays the same role as in the unpaged method.
            Dim bSinParametrosOrdenacion

            If iColumnaOrdenacion > 0 Then
                bSinParametrosOrdenacion = False
            Else
                bSinParametrosOrdenacion = True
            End If

            ' Branch order differs from ObtenerResultados, with Bancos before Registros, but each
            ' entity type maps to the same builder with the same arguments.
            Select Case iEntidad
                Case TiposEntidadesBuscables.Arquitectos
                    GeneraConsultaArquitectos(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Expedientes
                    GeneraConsultaExpedientes(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion, Id_Delegacion)
                Case TiposEntidadesBuscables.Documentos
                    GeneraConsultaDocumentos(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion, Id_Delegacion)
                Case TiposEntidadesBuscables.Minutas
                Case TiposEntidadesBuscables.Liquidaciones
                Case TiposEntidadesBuscables.Encargantes
                    GeneraConsultaEncargantes(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Dietas
                Case TiposEntidadesBuscables.Bancos
                    GeneraConsultaBancos(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Registros
                    GeneraConsultaRegistro(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion, Id_Delegacion)
                Case TiposEntidadesBuscables.Oficinas
                    GeneraConsultaOficinas(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Personas
                    GeneraConsultaPersonas(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Organismos
                    GeneraConsultaOrganismos(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Colegios
                    GeneraConsultaColegios(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Sociedades
                    GeneraConsultaSociedades(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.PersonasYOrganismos
                    GeneraConsultaPersonasYOrganismos(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
                Case TiposEntidadesBuscables.Profesionales
                    GeneraConsultaProfesionales(sConsulta, iIdioma, sbConsulta, bSinParametrosOrdenacion)
            End Select

            sQueryAEjecutar = sbConsulta.ToString()

            If iColumnaOrdenacion > 0 Then
                sQueryAEjecutar &= " Order by " _
                        & iColumnaOrdenacion.ToString() & " " _
                        & IIf(iTipoOrdenacion = DataOrdering.Descending, "Desc", "Asc")
            End If

            ' The page parameters go to the helper overload that takes the page index and size.
            ' When an ordinal Order by was appended above, it gives the page a defined row order.
            dbCmdQuery = Database("DBCentral").NewCommand(sQueryAEjecutar)
            dsResultados = New DataSet
            Database("DBCentral").GetDataSetFromQuery( _
                dbCmdQuery, iPaginaActual, iTamanioPagina, dsResultados, "Resultados")
            dtResultados = dsResultados.Tables("Resultados")
            If TORNERA Then
                ExclusionDeDatos(iEntidad, dtResultados)
            End If


        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dtResultados
    End Function
    ''' <summary>
    ''' Count overload without delegation; it forwards -1.
    ''' </summary>
    Public Function ObtenerCuentaResultados( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal sConsulta As String, _
            ByVal iIdioma As Integer _
        ) As Integer
        Try
            Return ObtenerCuentaResultados(iEntidad, sConsulta, iIdioma, -1)

        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Counts matches by wrapping the builder's SELECT in SELECT COUNT(*) FROM ( ... ) SELECCION,
    ''' so the count sees the same joins, DISTINCTs and UNIONs as the fetch. Example for Bancos:
    ''' SELECT COUNT(*) FROM ( Select ... And &lt;filter&gt; ) SELECCION. The count is taken before
    ''' ExclusionDeDatos can run, which is why callers under TORNERA count fetched rows instead.
    ''' </summary>
    Public Function ObtenerCuentaResultados( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal sConsulta As String, _
            ByVal iIdioma As Integer, _
            ByVal id_delegacion As Integer _
        ) As Integer
        Dim dbCmdQuery As IDbCommand
        Dim dsResultados As DataSet
        Dim dtResultados As DataTable
        Dim sbConsulta As New Text.StringBuilder(2048)
        Dim sQueryAEjecutar As String
        Dim iCuentaResultados As Integer
        Try

            sbConsulta.Append("SELECT COUNT(*) ")
            sbConsulta.Append("FROM ")
            sbConsulta.Append("( ")

            ' Builders get bOrdenar False because SQL Server rejects ORDER BY inside a derived
            ' table unless TOP or a similar clause is present. Sociedades is passed True, but its
            ' builder never writes ORDER BY, so the result is the same.
            Select Case iEntidad
                Case TiposEntidadesBuscables.Arquitectos
                    GeneraConsultaArquitectos(sConsulta, _
                                              iIdioma, sbConsulta, False)
                Case TiposEntidadesBuscables.Expedientes
                    GeneraConsultaExpedientes(sConsulta, _
                                              iIdioma, sbConsulta, False, id_delegacion)
                Case TiposEntidadesBuscables.Documentos
                    GeneraConsultaDocumentos(sConsulta, _
                                              iIdioma, sbConsulta, False, id_delegacion)
                Case TiposEntidadesBuscables.Minutas
                Case TiposEntidadesBuscables.Liquidaciones
                Case TiposEntidadesBuscables.Encargantes
                    GeneraConsultaEncargantes(sConsulta, _
                                              iIdioma, sbConsulta, False)
                Case TiposEntidadesBuscables.Dietas
                Case TiposEntidadesBuscables.Bancos
                    GeneraConsultaBancos(sConsulta, _
                                         iIdioma, sbConsulta, False)
                Case TiposEntidadesBuscables.Oficinas
                    GeneraConsultaOficinas(sConsulta, _
                                         iIdioma, sbConsulta, False)
                Case TiposEntidadesBuscables.Personas
                    GeneraConsultaPersonas(sConsulta, _
                                          iIdioma, sbConsulta, False)
                Case TiposEntidadesBuscables.Organismos
                    GeneraConsultaOrganismos(sConsulta, _
                                         iIdioma, sbConsulta, False)
                Case TiposEntidadesBuscables.Colegios
                    GeneraConsultaColegios(sConsulta, _
                                         iIdioma, sbConsulta, False)

                Case TiposEntidadesBuscables.Sociedades
                    GeneraConsultaSociedades(sConsulta, _
                                         iIdioma, sbConsulta, True)

                Case TiposEntidadesBuscables.Registros
                    GeneraConsultaRegistro(sConsulta, iIdioma, sbConsulta, False, id_delegacion)
                Case TiposEntidadesBuscables.PersonasYOrganismos
                    GeneraConsultaPersonasYOrganismos(sConsulta, iIdioma, sbConsulta, False)
                Case TiposEntidadesBuscables.Profesionales
                    GeneraConsultaProfesionales(sConsulta, iIdioma, sbConsulta, False)




            End Select

            ' The alias is required because SQL Server needs every derived table in a FROM clause
            ' to be named.
            sbConsulta.Append(") SELECCION  ")

            sQueryAEjecutar = sbConsulta.ToString()

            dbCmdQuery = Database("DBCentral").NewCommand(sQueryAEjecutar)
            ' The scalar result is converted implicitly to Integer when it is assigned.
            iCuentaResultados = Database("DBCentral").GetScalarFromQuery(dbCmdQuery)
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return iCuentaResultados
    End Function


    ''' <summary>
    ''' Splits the entity's lista_campos_basicos_a_mostrar text into column names. Only pieces
    ''' followed by a ";" are added, and splitting stops at the first empty piece.
    ''' "Nif;Nombre;Apellidos" gives Nif and Nombre; "Nif;Nombre;" gives the same two;
    ''' "Nif;;Nombre;" gives only Nif. When the query returns no row at all, Rows(0) throws, and the
    ''' error ends as LogSavedException.
    ''' </summary>
    Public Function ObtenerColumnasBasicas( _
            ByVal iEntidad As TiposEntidadesBuscables _
        ) As ArrayList
        Dim dbCmdQuery As IDbCommand
        Dim dsResultados As DataSet
        Dim arListaCamposBasicosAMostrar As ArrayList
        Dim sCadenConCamposSeparados As String
        Dim sTextoOriginal As String
        Dim iPosicionPuntoComa As Integer

        Try
            dbCmdQuery = dbCmdSelectCamposBasicos(iEntidad)
            dsResultados = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmdQuery, dsResultados, "Columnas_Basicas")

            ' DBNull cannot be cast to String, so it is mapped to an empty string, which then
            ' yields an empty list.
            If TypeOf (dsResultados.Tables("Columnas_Basicas").Rows(0).Item(0)) Is System.DBNull Then
                sCadenConCamposSeparados = ""
            Else
                sCadenConCamposSeparados = CType(dsResultados.Tables("Columnas_Basicas").Rows(0).Item(0), String)
            End If

            'para poder modificar el valor de iPosicionPunto y coma, le asignamos un valor inicial
            iPosicionPuntoComa = 0
            iPosicionPuntoComa = sCadenConCamposSeparados.IndexOf(";")
            arListaCamposBasicosAMostrar = New ArrayList

            ' The test is > 0, not >= 0. A ";" at position 0 means an empty piece and ends the
            ' loop, and a missing ";" (-1) ends it too, dropping any text after the last
            ' separator.
            Do While iPosicionPuntoComa > 0
                arListaCamposBasicosAMostrar.Add(sCadenConCamposSeparados.Substring(0, iPosicionPuntoComa))
                sTextoOriginal = sCadenConCamposSeparados.Substring(iPosicionPuntoComa + 1)
                sCadenConCamposSeparados = sTextoOriginal
                iPosicionPuntoComa = sCadenConCamposSeparados.IndexOf(";")
            Loop
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return arListaCamposBasicosAMostrar
    End Function
    ''' <summary>
    ''' Sets the default ordering for an entity as a select-list position plus a direction, later
    ''' written as " Order by n Asc" or "Desc". With the SQL Server builders: Arquitectos 5 is
    ''' Apellidos, Expedientes 4 Desc is Titulo, Documentos 3 is the composed Expediente_Codigo,
    ''' Encargantes and PersonasYOrganismos 2 is nombre, Bancos 3 is Nombre, Sociedades 3 is
    ''' Nombre_Sociedad. Profesionales and any unlisted value leave both parameters as they came in.
    ''' </summary>
    Public Sub ObtenerParametrosOrdenacion( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByRef iOrderingColumn As Integer, _
            ByRef iOrderingDirection As DataOrdering _
        )
        Try


            Select Case iEntidad
                ' For the OleDB Arquitectos query the fifth column is NIF, because that query has
                ' no leading Id_Entidad column.
                Case TiposEntidadesBuscables.Arquitectos
                    iOrderingColumn = 5
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Expedientes
                    iOrderingColumn = 4
                    iOrderingDirection = DataOrdering.Descending
                Case TiposEntidadesBuscables.Documentos
                    iOrderingColumn = 3
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Minutas
                    iOrderingColumn = 1
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Liquidaciones
                    iOrderingColumn = 1
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Encargantes
                    iOrderingColumn = 2
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Dietas
                    iOrderingColumn = 1
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Bancos
                    iOrderingColumn = 3
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Oficinas
                    iOrderingColumn = 1
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Personas
                    iOrderingColumn = 1
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Organismos
                    iOrderingColumn = 1
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Colegios
                    iOrderingColumn = 1
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Sociedades
                    iOrderingColumn = 3
                    iOrderingDirection = DataOrdering.Ascending

                Case TiposEntidadesBuscables.Registros
                    iOrderingColumn = 1
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.PersonasYOrganismos
                    iOrderingColumn = 2
                    iOrderingDirection = DataOrdering.Ascending
                Case TiposEntidadesBuscables.Profesionales
            End Select

        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Looks up a delegation's code through Consultas.dbCmdSelectCodigoDelegacion and returns it as
    ''' a string. GeneraConsultaExpedientesSqlServer calls it once for each UNION branch it writes,
    ''' to filter Expediente_Codigo with LIKE '%code%'.
    ''' </summary>
    Public Function ObtenerCodigoDelegacion( _
            ByVal iIdEntidadDelegacion As Integer _
        ) As String
        Dim dbCmdQuery As IDbCommand
        Dim sCodigo As String
        Try

            dbCmdQuery = Consultas.dbCmdSelectCodigoDelegacion(iIdEntidadDelegacion)
            sCodigo = CStr(Database("DBCentral").GetScalarFromQuery(dbCmdQuery))
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return sCodigo
    End Function

    ''' <summary>
    ''' Runs a SQL text supplied by the caller, wrapped by Consultas.dbCmdSelectGenerico, and
    ''' returns the whole DataSet with its rows under the table name the caller chose.
    ''' </summary>
    Public Function dSetGetConsulta(ByVal sconsulta As String, ByVal sTableName As String) As DataSet
        Dim dbCmdQuery As IDbCommand
        Dim dsResultados As DataSet

        Try
            dsResultados = New DataSet
            dbCmdQuery = Consultas.dbCmdSelectGenerico(sconsulta)
            Database("DBCentral").GetDataSetFromQuery(dbCmdQuery, dsResultados, sTableName)
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dsResultados
    End Function

#Region " Funciones Privadas "

#Region " Funciones para la Generación de SQLs "

    ''' <summary>
    ''' The command builders in this region share one shape: compose the text, wrap it with
    ''' NewCommand, and on failure dispose any command already created, log, and throw
    ''' LogSavedException themselves. Callers' first Catch then passes that exception on without
    ''' logging again. Here the entity enum is appended as its Integer value.
    ''' </summary>
    Private Function dbCmdSelectFiltrosPredefinidos( _
            ByVal iEntidad As TiposEntidadesBuscables _
        ) As IDbCommand
        Dim sbQuery As Text.StringBuilder
        Dim dbCmdQuery As IDbCommand

        Try
            sbQuery = New Text.StringBuilder(252)

            sbQuery.Append("SELECT id_filtro , id_usuario , ")
            sbQuery.Append("descripcion_filtro, consulta, consulta_vista_usuario, ultima_modificacion_fecha, ")
            sbQuery.Append("ultima_modificacion_usuario ")
            sbQuery.Append("FROM filtros_predefinidos ")
            sbQuery.Append("WHERE id_entidad_a_buscar = ")
            sbQuery.Append(CType(iEntidad, Integer))

            dbCmdQuery = Database("DBCentral").NewCommand(sbQuery.ToString())

        Catch ex As Exception
            If Not dbCmdQuery Is Nothing Then dbCmdQuery.Dispose()
            dbCmdQuery = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbQuery = Nothing
        End Try

        Return dbCmdQuery
    End Function
    ''' <summary>
    ''' Entity and filter id are appended as plain integers, so the WHERE clause matches only rows
    ''' carrying that exact pair.
    ''' </summary>
    Private Function dbCmdDeleteFiltrosPredefinidos( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal iIdFiltro As Integer _
        ) As IDbCommand
        Dim sbQuery As Text.StringBuilder
        Dim dbCmdQuery As IDbCommand

        Try
            sbQuery = New Text.StringBuilder(224)

            sbQuery.Append("DELETE ")
            sbQuery.Append("FROM filtros_predefinidos ")
            sbQuery.Append("WHERE id_entidad_a_buscar = ")
            sbQuery.Append(CType(iEntidad, Integer))
            sbQuery.Append(" AND id_filtro = ")
            sbQuery.Append(iIdFiltro)

            dbCmdQuery = Database("DBCentral").NewCommand(sbQuery.ToString())

        Catch ex As Exception
            If Not dbCmdQuery Is Nothing Then dbCmdQuery.Dispose()
            dbCmdQuery = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbQuery = Nothing
        End Try

        Return dbCmdQuery
    End Function

    ''' <summary>
    ''' Inner join: criteria in tipos_entidades_criterios without a matching row in
    ''' tipos_criterios_entidades_buscables are not returned.
    ''' </summary>
    Private Function dbCmdSelectTiposEntidadesBuscablesCriterios( _
            ByVal iEntidad As TiposEntidadesBuscables _
        ) As IDbCommand
        Dim sbQuery As Text.StringBuilder
        Dim dbCmdQuery As IDbCommand

        Try
            sbQuery = New Text.StringBuilder(390)

            sbQuery.Append("SELECT tipos_entidades_criterios.id_criterio_busqueda , nombre_campo_real, tabla_maestra_de_tipos ")
            sbQuery.Append(", tipos_criterios_entidades_buscables.nombre_id_en_tabla_de_tipos, tipos_criterios_entidades_buscables.esnumerico ")
            sbQuery.Append("FROM tipos_entidades_criterios ")
            sbQuery.Append("INNER JOIN tipos_criterios_entidades_buscables ON tipos_entidades_criterios.id_criterio_busqueda ")
            sbQuery.Append("= tipos_criterios_entidades_buscables.id_criterio_busqueda ")
            sbQuery.Append("WHERE tipos_entidades_criterios.id_entidad = ")
            sbQuery.Append(CType(iEntidad, Integer))

            dbCmdQuery = Database("DBCentral").NewCommand(sbQuery.ToString())

        Catch ex As Exception
            If Not dbCmdQuery Is Nothing Then dbCmdQuery.Dispose()
            dbCmdQuery = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbQuery = Nothing
        End Try

        Return dbCmdQuery
    End Function

    ''' <summary>
    ''' Same join as the full criteria list; the extra valido_en_busqueda_sencilla = 1 condition
    ''' keeps only criteria allowed in the simple search.
    ''' </summary>
    Private Function dbCmdSelectTiposEntidadesBuscablesCriteriosSencilla( _
            ByVal iEntidad As TiposEntidadesBuscables _
        ) As IDbCommand
        Dim sbQuery As Text.StringBuilder
        Dim dbCmdQuery As IDbCommand

        Try
            sbQuery = New Text.StringBuilder(420)

            sbQuery.Append("SELECT tipos_entidades_criterios.id_criterio_busqueda , nombre_campo_real, tabla_maestra_de_tipos, ")
            sbQuery.Append("criterio_por_defecto, tipos_criterios_entidades_buscables.nombre_id_en_tabla_de_tipos ")
            sbQuery.Append("FROM tipos_entidades_criterios ")
            sbQuery.Append("INNER JOIN tipos_criterios_entidades_buscables ON tipos_entidades_criterios.id_criterio_busqueda ")
            sbQuery.Append("= tipos_criterios_entidades_buscables.id_criterio_busqueda ")
            sbQuery.Append("WHERE tipos_entidades_criterios.id_entidad = ")
            sbQuery.Append(CType(iEntidad, Integer))
            sbQuery.Append(" AND tipos_entidades_criterios.valido_en_busqueda_sencilla = 1")

            dbCmdQuery = Database("DBCentral").NewCommand(sbQuery.ToString())

        Catch ex As Exception
            If Not dbCmdQuery Is Nothing Then dbCmdQuery.Dispose()
            dbCmdQuery = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbQuery = Nothing
        End Try

        Return dbCmdQuery
    End Function

    ''' <summary>
    ''' Builds the lookup from a naming convention: the translation table is the given table name
    ''' plus "_Idiomas" and shares the key column. Example: table Tipos_Ejemplo, column Id_Ejemplo
    ''' and language 2 give SELECT Tipos_Ejemplo.Id_Ejemplo AS valor, nombre FROM Tipos_Ejemplo
    ''' INNER JOIN Tipos_Ejemplo_Idiomas ON
    ''' Tipos_Ejemplo.Id_Ejemplo=Tipos_Ejemplo_Idiomas.Id_Ejemplo WHERE id_idioma=2.
    ''' </summary>
    Private Function dbCmdSelectValoresPredefinidos( _
            ByVal sNombreTabla As String, _
            ByVal sCampo As String, _
            ByVal iIdIdioma As Integer _
    ) As IDbCommand

        Dim sbQuery As Text.StringBuilder
        Dim dbCmdQuery As IDbCommand

        Try
            ' Both names go into the SQL as identifiers, so they are checked with
            ' EsIdentificadorValido first. A failure throws ArgumentException, which the catch
            ' below logs like any other error before throwing LogSavedException.
            If Not EsIdentificadorValido(sNombreTabla) OrElse Not EsIdentificadorValido(sCampo) Then
                Throw New ArgumentException("Identificador no válido")
            End If

            sbQuery = New Text.StringBuilder(153)

            sbQuery.Append("SELECT ")
            sbQuery.Append(sNombreTabla & "." & sCampo & " AS valor, nombre ")
            sbQuery.Append(" ")
            sbQuery.Append("FROM ")
            sbQuery.Append(sNombreTabla & " INNER JOIN " & sNombreTabla & "_Idiomas ")
            sbQuery.Append("ON " & sNombreTabla & "." & sCampo & "=")
            sbQuery.Append(sNombreTabla & "_Idiomas." & sCampo & " ")
            sbQuery.Append("WHERE id_idioma=" & iIdIdioma)

            dbCmdQuery = Database("DBCentral").NewCommand(sbQuery.ToString())

        Catch ex As Exception
            If Not dbCmdQuery Is Nothing Then dbCmdQuery.Dispose()
            dbCmdQuery = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbQuery = Nothing
        End Try

        Return dbCmdQuery

    End Function

    ''' <summary>
    ''' Unlike the SELECT builders above, every value here passes through the QueryLiteral helpers
    ''' (FromNumber, FromString, FromDate) before being concatenated. The query texts being saved go
    ''' through FromString as well.
    ''' </summary>
    Private Function dbCmdInsertNuevoFiltro( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal sIdUsuario As String, _
            ByVal sDescripcion As String, _
            ByVal sConsulta As String, _
            ByVal sConsultaVistaUsuario As String, _
            ByVal iIdFiltro As Integer, _
            ByVal dtFechaHora As Date _
        ) As IDbCommand

        Dim sbQuery As Text.StringBuilder
        Dim dbCmdQuery As IDbCommand

        Try
            sbQuery = New Text.StringBuilder(697)

            sbQuery.Append("INSERT INTO filtros_predefinidos ( id_entidad_a_buscar , id_filtro ")
            sbQuery.Append(", id_usuario , descripcion_filtro , consulta , consulta_vista_usuario ")
            sbQuery.Append(", ultima_modificacion_fecha , ultima_modificacion_usuario ) VALUES ")
            sbQuery.Append("( " & Database("DBCentral").QueryLiteral.FromNumber(CType(iEntidad, Integer)) & " , " & Database("DBCentral").QueryLiteral.FromNumber(iIdFiltro) & " ")
            sbQuery.Append(", " & Database("DBCentral").QueryLiteral.FromString(sIdUsuario) & " , " & Database("DBCentral").QueryLiteral.FromString(sDescripcion) & " ")
            sbQuery.Append(", " & Database("DBCentral").QueryLiteral.FromString(sConsulta) & " , " & Database("DBCentral").QueryLiteral.FromString(sConsultaVistaUsuario) & " ")
            ' sIdUsuario is written twice: once as the owner and once as the last modifier.
            sbQuery.Append(", " & Database("DBCentral").QueryLiteral.FromDate(dtFechaHora) & " , " & Database("DBCentral").QueryLiteral.FromString(sIdUsuario) & " ")
            sbQuery.Append(") ")

            dbCmdQuery = Database("DBCentral").NewCommand(sbQuery.ToString())

        Catch ex As Exception
            If Not dbCmdQuery Is Nothing Then dbCmdQuery.Dispose()
            dbCmdQuery = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbQuery = Nothing
        End Try

        Return dbCmdQuery

    End Function

    ''' <summary>
    ''' Matches on entity type and filter id. id_usuario is not in the SET list, so the original
    ''' owner is preserved.
    ''' </summary>
    Private Function dbCmdUpdateFiltrosPredefinidos( _
            ByVal iEntidad As TiposEntidadesBuscables, _
            ByVal iIdFiltro As Integer, _
            ByVal sIdUsuario As String, _
            ByVal sDescripcion As String, _
            ByVal sConsulta As String, _
            ByVal sConsultaVistaUsuario As String, _
            ByVal dtFechaHora As Date _
        ) As IDbCommand

        Dim sbQuery As Text.StringBuilder
        Dim dbCmdQuery As IDbCommand

        Try
            sbQuery = New Text.StringBuilder(661)

            sbQuery.Append("UPDATE filtros_predefinidos SET descripcion_filtro = " & Database("DBCentral").QueryLiteral.FromString(sDescripcion) & " ")
            sbQuery.Append(", consulta = " & Database("DBCentral").QueryLiteral.FromString(sConsulta) & " , consulta_vista_usuario ")
            sbQuery.Append("= " & Database("DBCentral").QueryLiteral.FromString(sConsultaVistaUsuario) & " , ultima_modificacion_fecha ")
            sbQuery.Append("= " & Database("DBCentral").QueryLiteral.FromDate(dtFechaHora) & " , ultima_modificacion_usuario ")
            sbQuery.Append("= " & Database("DBCentral").QueryLiteral.FromString(sIdUsuario) & " ")
            sbQuery.Append("WHERE id_entidad_a_buscar = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iEntidad, Integer)) & " ")
            sbQuery.Append("AND id_filtro = " & Database("DBCentral").QueryLiteral.FromNumber(iIdFiltro) & " ")

            dbCmdQuery = Database("DBCentral").NewCommand(sbQuery.ToString())

        Catch ex As Exception
            If Not dbCmdQuery Is Nothing Then dbCmdQuery.Dispose()
            dbCmdQuery = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbQuery = Nothing
        End Try

        Return dbCmdQuery

    End Function
    ''' <summary>
    ''' Reads the semicolon-separated column list that ObtenerColumnasBasicas splits.
    ''' </summary>
    Private Function dbCmdSelectCamposBasicos( _
            ByVal iEntidad As TiposEntidadesBuscables _
        ) As IDbCommand
        Dim sbQuery As Text.StringBuilder
        Dim dbCmdQuery As IDbCommand

        Try
            sbQuery = New Text.StringBuilder(197)

            sbQuery.Append("SELECT lista_campos_basicos_a_mostrar ")
            sbQuery.Append("FROM tipos_entidades_buscables_por_filtros_predefinidos ")
            sbQuery.Append("WHERE id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iEntidad, Integer)) & " ")

            dbCmdQuery = Database("DBCentral").NewCommand(sbQuery.ToString())

        Catch ex As Exception
            If Not dbCmdQuery Is Nothing Then dbCmdQuery.Dispose()
            dbCmdQuery = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbQuery = Nothing
        End Try

        Return dbCmdQuery
    End Function

    ''' <summary>
    ''' Dispatches on CurrentDBProvider. A provider other than SqlServer or OleDB appends nothing.
    ''' The Expedientes, Organismos, Personas, Documentos and PersonasYOrganismos dispatchers below
    ''' follow the same pattern.
    ''' </summary>
    Private Sub GeneraConsultaArquitectos(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Try

            If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                GeneraConsultaArquitectosSqlServer(sConsulta, iIdioma, sbConsulta, bOrdenar)
            ElseIf Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
                GeneraConsultaArquitectosOleDB(sConsulta, iIdioma, sbConsulta, bOrdenar)

            End If
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Builds the SQL Server architect search. Two rewrites run on sConsulta before the main
    ''' SELECT. A filter that starts with "nombre like" becomes a list of current colegiado ids
    ''' found among persons and organismos with that name. A filter that starts with
    ''' arq_colegiados.id_colegiado_actual is widened to also match the current id of the given
    ''' colegiado. The main query then keeps only open statuses and an open domicile of type
    ''' Estudio.
    ''' </summary>
    Private Sub GeneraConsultaArquitectosSqlServer(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Dim sordenar As String
        Dim sSql As String
        Dim sCodigosDeColegiados As String

        Try

            '-- Tratamos el caso en el que la consulta se hace por nombre
            If (sConsulta.ToLower().IndexOf("nombre like")) = 0 Then

                ' The IndexOf = 0 test above means the filter must begin with the phrase. Example:
                ' "nombre like 'gar%'" yields "'gar" from ObtenStringEntre, and "'gar%'" once the
                ' suffix is put back.
                Dim sNombre As String = ObtenStringEntre(sConsulta.ToLower, "nombre like ", "%'")
                sNombre = sNombre + "%'"
                '-- Obtenemos los Ids de Colegiado con ese nombre
                Dim dsIdsColegiado As New DataSet
                ' Persons and organismos are searched separately. Both fills target the same
                ' "IdsColegiado" table, which is read only after the second query.
                sSql = " Select  Id_Colegiado_Actual "
                sSql += " FROM DATOS_ENTIDADES_PERSONAS, ARQ_COLEGIADOS "
                sSql += " WHERE DATOS_ENTIDADES_Personas.ID_ENTIDAD=ARQ_COLEGIADOS.ID_ENTIDAD  "
                sSql += " AND DATOS_ENTIDADES_Personas.NOMBRE  LIKE " & sNombre

                Dim dbComm As IDbCommand = Database("DBCentral").NewCommand(sSql)

                Database("DBCentral").GetDataSetFromQuery(dbComm, dsIdsColegiado, "IdsColegiado")


                '-- INICIO: Tambien buscamos si el nombre coincide con un Organismo y si es asi, obtener el Id de Colegiado
                sSql = ""
                sSql = " Select  Id_Colegiado_Actual  "
                sSql += " FROM DATOS_ENTIDADES_Organismos, ARQ_COLEGIADOS "
                sSql += " WHERE DATOS_ENTIDADES_Organismos.ID_ENTIDAD=ARQ_COLEGIADOS.ID_ENTIDAD  "
                sSql += " AND DATOS_ENTIDADES_Organismos.NOMBRE  LIKE " & sNombre
                dbComm = Database("DBCentral").NewCommand(sSql)
                Database("DBCentral").GetDataSetFromQuery(dbComm, dsIdsColegiado, "IdsColegiado")

                ' Builds a comma list without a trailing comma; for example, ids 12 and 57 give
                ' "12,57". With no match the list is "0", so the IN clause written later is never
                ' empty.
                If dsIdsColegiado.Tables("IdsColegiado").Rows.Count > 0 Then
                    Dim i As Integer
                    For i = 0 To dsIdsColegiado.Tables("IdsColegiado").Rows.Count - 1

                        If i = dsIdsColegiado.Tables("IdsColegiado").Rows.Count - 1 Then
                            sCodigosDeColegiados &= dsIdsColegiado.Tables("IdsColegiado").Rows(i).Item("id_Colegiado_actual").ToString()
                        Else
                            sCodigosDeColegiados &= dsIdsColegiado.Tables("IdsColegiado").Rows(i).Item("id_Colegiado_actual").ToString() + ","
                        End If

                    Next
                Else
                    sCodigosDeColegiados = "0"
                End If

                ' Removes the name phrase from the lower-cased filter. If the phrase was the whole
                ' filter, sConsulta becomes empty and the id list is used below instead; any
                ' remaining text stays lower-cased from here on.
                sConsulta = sConsulta.ToLower().Replace("nombre like " & sNombre, "")
                '-- FIN BUSQUEDA NOMBRE
            End If

            ' Solucion provisional para atender a la exclusion en el estudio de los numeros de colegiado desaparecidos
            If sConsulta.ToLower().IndexOf("arq_colegiados.id_colegiado_actual") = 0 Then
                ' Looks up Id_Colegiado_Actual for rows whose id_colegiado satisfies the same
                ' condition, then ORs that value into the filter. Example:
                ' "arq_colegiados.id_colegiado_actual = 345" queries WHERE
                ' arq_colegiados.id_colegiado = 345; if that returns 400, the filter matches
                ' current id 345 or 400. This also overwrites sCodigosDeColegiados, which is only
                ' used when sConsulta is empty.
                sSql = ""
                sSql = " Select  Id_Colegiado_Actual "
                sSql += " FROM ARQ_COLEGIADOS "
                sSql += " WHERE " & sConsulta.ToLower().Replace("arq_colegiados.id_colegiado_actual", "arq_colegiados.id_colegiado")

                sCodigosDeColegiados = CStr(Database("DBCentral").GetScalarFromQuery(Database("DBCentral").NewCommand(sSql)))

                If sCodigosDeColegiados <> "" Then
                    sConsulta = "(" & sConsulta & "OR Arq_Colegiados.Id_Colegiado_Actual=" & sCodigosDeColegiados & ")"
                End If


            End If

            ' FIN SOLUCION PROVISIONAL

            '-- Trabajamos la consulta principal

            sbConsulta.Append(" SELECT  DISTINCT ARQ_Colegiados.Id_Entidad, ARQ_Colegiados.Id_Colegiado_Actual, ARQ_Colegiados.Id_Colegiado ," _
            & " COALESCE(DATOS_ENTIDADES_Personas.Nombre,DATOS_ENTIDADES_Organismos.Nombre) Nombre," _
            & " DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 AS Apellidos, DATOS_ENTIDADES_Entidades.NIF, ")

            ' Turns id_ultima_residencia into a fixed two-letter label through a literal mapping;
            ' any value not listed gets the same label as 0. The delegation text is not read from
            ' a table here, unlike the OleDB variant, which joins Delegaciones.
            sbConsulta.Append(" CASE convert(varchar,id_ultima_residencia) when '0' then 'SE'  ")
            sbConsulta.Append(" when '1' then 'CO' ")
            sbConsulta.Append(" when '2' then 'LU' ")
            sbConsulta.Append(" when '3' then 'OU' ")
            sbConsulta.Append(" when '4' then 'PO' ")
            sbConsulta.Append(" when '5' then 'VI' ")
            sbConsulta.Append(" when '6' then 'SA' ")
            sbConsulta.Append(" when '7' then 'FE' ")
            sbConsulta.Append(" when '10' then 'NR' ")
            sbConsulta.Append(" else 'SE' end as Delegacion, ")

            sbConsulta.Append(" ARQ_Colegiados.Fecha_Primera_Alta, TIPOS_ARQ_Estatus_Laboral.Descripcion AS Estatus_Laboral, TIPOS_ARQ_Estatus_Colegial.Descripcion AS Estatus_Colegial " _
                                 & ", Codigo_Postal,datos_domicilios.Id_Domicilio, " _
                                 & " ARQ_Estatus_Colegial.Fecha_Inicial  as Fecha_Inicial_Estatus_Colegial," _
                                  & " ARQ_Estatus_Laboral.Fecha_Inicial as Fecha_Inicial_Estatus_Laboral ")
            ' SQL Server nested join syntax: the two RIGHT OUTER JOINs opened first are closed by
            ' ON clauses that come later, after ARQ_Estatus_Laboral and after DATOS_Domicilios. So
            ' the status descriptions attach to status rows rather than directly to
            ' ARQ_Colegiados.
            sbConsulta.Append(" FROM    TIPOS_ARQ_Estatus_Colegial RIGHT OUTER JOIN ")
            sbConsulta.Append(" TIPOS_ARQ_Estatus_Laboral RIGHT OUTER JOIN ")
            sbConsulta.Append(" ARQ_Colegiados LEFT OUTER JOIN ")
            sbConsulta.Append(" ARQ_Atributos ON ARQ_Atributos.Id_Colegiado = ARQ_Colegiados.Id_Colegiado LEFT OUTER JOIN ")
            sbConsulta.Append(" DATOS_ENTIDADES_Personas ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER JOIN ")
            sbConsulta.Append(" DATOS_ENTIDADES_Organismos ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad INNER JOIN ")
            sbConsulta.Append(" DATOS_ENTIDADES_Entidades ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
            sbConsulta.Append(" ARQ_Estatus_Colegial ON ARQ_Colegiados.Id_Colegiado = ARQ_Estatus_Colegial.Id_Colegiado LEFT OUTER JOIN ")
            sbConsulta.Append(" ARQ_Estatus_Laboral ON ARQ_Colegiados.Id_Colegiado = ARQ_Estatus_Laboral.Id_Colegiado ON  ")
            sbConsulta.Append(" TIPOS_ARQ_Estatus_Laboral.Id_Estatus_Laboral = ARQ_Estatus_Laboral.Id_Estatus_Laboral LEFT OUTER JOIN ")
            sbConsulta.Append(" ARQ_Estatus_Pagos ON ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Estatus_Pagos.Id_Colegiado LEFT OUTER JOIN ")
            sbConsulta.Append(" DATOS_Objetos_Domicilios ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio LEFT OUTER JOIN ")
            sbConsulta.Append(" ARQ_Internet ON ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Internet.Id_Colegiado LEFT OUTER JOIN ")
            sbConsulta.Append(" DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ON  ")
            sbConsulta.Append(" TIPOS_ARQ_Estatus_Colegial.Id_Estatus_Colegial = ARQ_Estatus_Colegial.Id_Estatus_Colegial ")


            ' A "$" after the first character marks an attribute placeholder, which
            ' ReemplazoArquitectos turns into an IN subquery before the filter is appended. The id
            ' list built from the name lookup applies only when no other filter text remains.
            If sConsulta <> "" Then
                If sConsulta.LastIndexOf("$") > 0 Then
                    sConsulta = ReemplazoArquitectos(sConsulta)
                End If

                sordenar = "AND " & sConsulta
            ElseIf sCodigosDeColegiados <> "" Then
                ' Example: the name lookup found 12 and 57 and the name phrase was the whole
                ' filter, so this becomes " AND arq_colegiados.id_colegiado_actual in (12,57)".
                sordenar = " AND arq_colegiados.id_colegiado_actual in (" & sCodigosDeColegiados & ")"
            End If

            ' These conditions sit in WHERE, not in the outer-join ON clauses. A NULL from a
            ' missing joined row fails the id_tipo_domicilio comparison, so architects without an
            ' open domicile of type Estudio are not returned, while missing status rows still pass
            ' the IS NULL tests.
            sbConsulta.Append("WHERE ( arq_estatus_laboral.fecha_final IS NULL ) AND ( arq_estatus_colegial.fecha_final IS NULL ) AND ( arq_estatus_pagos.fecha_final IS NULL ) ")
            ' Soloar los domicilios de ejercicio 
            sbConsulta.Append(" AND  (DATOS_Objetos_Domicilios.Fecha_Final IS NULL) ")
            sbConsulta.Append(" AND  (DATOS_Objetos_Domicilios.id_tipo_domicilio) =" & CType(TiposDomicilios.Estudio, String) & "")

            ' sordenar is appended after the fixed conditions whether or not it was set; an unset
            ' String concatenates as nothing.
            sbConsulta.Append(" " & sordenar & " ")

            If bOrdenar Then
                sbConsulta.Append(" ORDER BY Apellidos")
            End If
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' OleDB (Access-style) version of the architect search. Each join is wrapped in parentheses
    ''' because that dialect accepts several joins only when nested that way, and IIf(IsNull())
    ''' replaces COALESCE. It has no name or id_colegiado_actual rewrite. The INNER JOIN on
    ''' Delegaciones drops architects whose Id_Ultima_Residencia matches no organismo.
    ''' </summary>
    Private Sub GeneraConsultaArquitectosOleDB(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)

        Dim sordenar As String

        Try


            sbConsulta.Append("SELECT distinct ARQ_Colegiados.Id_Colegiado_Actual , ARQ_Colegiados.Id_Colegiado , ")
            sbConsulta.Append("IIf(IsNull(DATOS_ENTIDADES_Personas.Nombre),DATOS_ENTIDADES_Organismos.Nombre,DATOS_ENTIDADES_Personas.Nombre) as nombre ")
            sbConsulta.Append(", DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 AS Apellidos, ")
            sbConsulta.Append("DATOS_ENTIDADES_Entidades.NIF, Delegaciones.Nombre AS Delegacion, ")
            sbConsulta.Append("ARQ_Colegiados.Fecha_Primera_Alta, TIPOS_ARQ_Estatus_Laboral_Idiomas.Nombre AS Estatus_Laboral, ")
            sbConsulta.Append("TIPOS_ARQ_Estatus_Colegial_Idiomas.Nombre AS Estatus_Colegial ")

            sbConsulta.Append("FROM ")
            sbConsulta.Append("((((((((ARQ_Colegiados LEFT JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            sbConsulta.Append(")LEFT JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Organismos ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            sbConsulta.Append(")INNER JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Entidades ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad ")
            sbConsulta.Append(")LEFT JOIN ")
            sbConsulta.Append("ARQ_Estatus_Laboral ON ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Estatus_Laboral.Id_Colegiado ")
            sbConsulta.Append(")LEFT JOIN ")
            sbConsulta.Append("ARQ_Estatus_Colegial ON ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Estatus_Colegial.Id_Colegiado ")
            sbConsulta.Append(")LEFT JOIN ")
            sbConsulta.Append("TIPOS_ARQ_Estatus_Laboral_Idiomas ON ")
            sbConsulta.Append("ARQ_Estatus_Laboral.Id_Estatus_Laboral = TIPOS_ARQ_Estatus_Laboral_Idiomas.Id_Estatus_Laboral ")
            sbConsulta.Append(")LEFT JOIN ")
            sbConsulta.Append("TIPOS_ARQ_Estatus_Colegial_Idiomas ON ")
            sbConsulta.Append("ARQ_Estatus_Colegial.Id_Estatus_Colegial = TIPOS_ARQ_Estatus_Colegial_Idiomas.Id_Estatus_Colegial ")
            sbConsulta.Append(")INNER JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Organismos Delegaciones ON ARQ_Colegiados.Id_Ultima_Residencia = Delegaciones.Id_Entidad ")
            sbConsulta.Append(")LEFT OUTER JOIN ")
            sbConsulta.Append("ARQ_Internet ON ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Internet.Id_Colegiado ")

            If sConsulta <> "" Then
                If sConsulta.LastIndexOf("$") > 0 Then
                    sConsulta = ReemplazoArquitectos(sConsulta)
                End If

                sordenar = "AND " & sConsulta
            End If

            ' The WHERE is four alternatives joined by OR: both statuses open; laboral open with
            ' no colegial status; colegial open with no laboral status; neither status present.
            ' AND binds tighter than OR, so the caller's filter in sordenar is repeated inside
            ' each alternative to constrain all of them.
            sbConsulta.Append("WHERE ( arq_estatus_laboral.fecha_final IS NULL ) AND ( arq_estatus_colegial.fecha_final ")
            sbConsulta.Append("IS NULL ) AND ( tipos_arq_estatus_laboral_idiomas.id_idioma ")
            sbConsulta.Append("= " & CType(iIdioma, String) & "  ) AND ( tipos_arq_estatus_colegial_idiomas.id_idioma = " & CType(iIdioma, String) & " ) ")
            sbConsulta.Append(" " & sordenar & " ")
            sbConsulta.Append(" OR ( arq_estatus_laboral.fecha_final IS ")
            sbConsulta.Append("NULL ) AND ( tipos_arq_estatus_laboral_idiomas.id_idioma = " & CType(iIdioma, String) & " ) AND ")
            sbConsulta.Append("( arq_estatus_colegial.id_estatus_colegial IS ")
            sbConsulta.Append("NULL ) " & sordenar & " OR ")
            sbConsulta.Append("( arq_estatus_colegial.fecha_final IS NULL ) AND ")
            sbConsulta.Append("( tipos_arq_estatus_colegial_idiomas.id_idioma = " & CType(iIdioma, String) & " ) AND ")
            sbConsulta.Append("( arq_estatus_laboral.id_estatus_laboral IS NULL )  ")
            sbConsulta.Append(" " & sordenar & " OR ")
            sbConsulta.Append("( arq_estatus_laboral.id_estatus_laboral IS NULL ) AND ( arq_estatus_colegial.id_estatus_colegial ")
            sbConsulta.Append("IS NULL ) " & sordenar & " ")
            If bOrdenar Then
                sbConsulta.Append(" ORDER BY DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2")
            End If
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' The OleDB variant receives no delegation, so Id_Delegacion filters Expedientes only under
    ''' SQL Server.
    ''' </summary>
    Private Sub GeneraConsultaExpedientes(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean, ByVal Id_Delegacion As Integer)
        Try

            If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                GeneraConsultaExpedientesSqlServer(sConsulta, iIdioma, sbConsulta, bOrdenar, Id_Delegacion)
            ElseIf Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
                GeneraConsultaExpedientesOleDB(sConsulta, iIdioma, sbConsulta, bOrdenar)

            End If
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' OleDB expediente search, written as a UNION of two SELECTs that differ only in the role
    ''' joined as DEE: encargantes in the first, profesionales in the second. The same sConsulta
    ''' goes into both, so a condition on DEE matches an expediente through either role, and UNION
    ''' drops the duplicates. The trailing ORDER BY applies to the combined result.
    ''' </summary>
    Private Sub GeneraConsultaExpedientesOleDB(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Try


            sbConsulta.Append("SELECT DISTINCT expedientes.id_expediente , expedientes.expediente_codigo, Expedientes.Expediente_Codigo_Estudio ")
            sbConsulta.Append(", expedientes.titulo , expedientes.fecha_entrada , tipos_areas_geograficas_idiomas.nombre ")
            sbConsulta.Append("AS municipio , iif ( isnull ( [datos_domicilios].[calle] ) , ' ' , [datos_domicilios].[calle] ")
            sbConsulta.Append(") +' '+IIF ( isnull ( [datos_domicilios].[calle] ) , ' ' , [datos_domicilios].[numero] ")
            sbConsulta.Append(") +' '+IIF ( isnull ( [datos_domicilios].[calle] ) , ' ' , [datos_domicilios].[piso] ")
            sbConsulta.Append(") AS emplazamiento ")
            sbConsulta.Append(" ,Expedientes.Expediente_Codigo_Archivo ")
            sbConsulta.Append("FROM ( datos_domicilios right JOIN ( ( ( ( ( ( expedientes ")
            sbConsulta.Append("LEFT JOIN datos_objetos_domicilios ON expedientes.id_expediente = datos_objetos_domicilios.id_objeto_con_domicilio ")
            sbConsulta.Append(") ")
            sbConsulta.Append("LEFT JOIN documentos_colegiados ON expedientes.id_expediente = documentos_colegiados.id_expediente ")
            sbConsulta.Append(") ")
            sbConsulta.Append("LEFT JOIN arq_colegiados ON documentos_colegiados.id_colegiado = arq_colegiados.id_colegiado ")
            sbConsulta.Append(") ")
            sbConsulta.Append("LEFT JOIN documentos_encargantes ON expedientes.id_expediente = documentos_encargantes.id_expediente ")
            sbConsulta.Append(") ")
            sbConsulta.Append("LEFT JOIN datos_entidades_entidades DEE ON documentos_encargantes.id_encargante ")
            sbConsulta.Append("= DEE.id_entidad ) ")
            sbConsulta.Append("LEFT JOIN expedientes_atributos ON expedientes.id_expediente = expedientes_atributos.id_expediente ")
            sbConsulta.Append(") ON datos_domicilios.id_domicilio = datos_objetos_domicilios.id_domicilio ")
            sbConsulta.Append(") ")
            sbConsulta.Append("LEFT JOIN ( tipos_areas_geograficas ")
            sbConsulta.Append("LEFT JOIN tipos_areas_geograficas_idiomas ON tipos_areas_geograficas.id_area ")
            sbConsulta.Append("= tipos_areas_geograficas_idiomas.id_area ) ON datos_domicilios.id_municipio ")
            sbConsulta.Append("= tipos_areas_geograficas.id_area ")

            If sConsulta <> "" Then
                sbConsulta.Append("WHERE " & sConsulta)

            End If

            ' The language condition is always written, as WHERE or AND depending on whether a
            ' filter came first. Because it is a WHERE condition on an outer-joined table, it also
            ' drops expedientes that have no translated municipio.
            If sConsulta <> "" Then
                sbConsulta.Append(" AND Tipos_Areas_Geograficas_Idiomas.id_idioma= " & Database("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
            Else
                sbConsulta.Append(" WHERE Tipos_Areas_Geograficas_Idiomas.id_idioma= " & Database("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
            End If

            sbConsulta.Append(" UNION ")
            sbConsulta.Append("SELECT DISTINCT expedientes.id_expediente , expedientes.expediente_codigo, Expedientes.Expediente_Codigo_Estudio ")
            sbConsulta.Append(", expedientes.titulo , expedientes.fecha_entrada , tipos_areas_geograficas_idiomas.nombre ")
            sbConsulta.Append("AS municipio , iif ( isnull ( [datos_domicilios].[calle] ) , ' ' , [datos_domicilios].[calle] ")
            sbConsulta.Append(") +' '+IIF ( isnull ( [datos_domicilios].[calle] ) , ' ' , [datos_domicilios].[numero] ")
            sbConsulta.Append(") +' '+IIF ( isnull ( [datos_domicilios].[calle] ) , ' ' , [datos_domicilios].[piso] ")
            sbConsulta.Append(") AS emplazamiento ")
            sbConsulta.Append(" ,Expedientes.Expediente_Codigo_Archivo ")
            sbConsulta.Append("FROM ( datos_domicilios right JOIN ( ( (  ( ( ( expedientes ")
            sbConsulta.Append("LEFT JOIN datos_objetos_domicilios ON expedientes.id_expediente = datos_objetos_domicilios.id_objeto_con_domicilio ")
            sbConsulta.Append(") ")
            sbConsulta.Append("LEFT JOIN documentos_colegiados ON expedientes.id_expediente = documentos_colegiados.id_expediente ")
            sbConsulta.Append(") ")
            sbConsulta.Append("LEFT JOIN arq_colegiados ON documentos_colegiados.id_colegiado = arq_colegiados.id_colegiado ")
            sbConsulta.Append(") ")
            sbConsulta.Append("LEFT JOIN documentos_profesionales ON expedientes.id_expediente = documentos_profesionales.id_expediente ")
            sbConsulta.Append(") ")
            sbConsulta.Append("LEFT JOIN datos_entidades_entidades DEE ON documentos_profesionales.id_profesional ")
            sbConsulta.Append("= DEE.id_entidad ) ")
            sbConsulta.Append("LEFT JOIN expedientes_atributos ON expedientes.id_expediente = expedientes_atributos.id_expediente ")
            sbConsulta.Append(") ON datos_domicilios.id_domicilio = datos_objetos_domicilios.id_domicilio ")
            sbConsulta.Append(") ")
            sbConsulta.Append("LEFT JOIN ( tipos_areas_geograficas ")
            sbConsulta.Append("LEFT JOIN tipos_areas_geograficas_idiomas ON tipos_areas_geograficas.id_area ")
            sbConsulta.Append("= tipos_areas_geograficas_idiomas.id_area ) ON datos_domicilios.id_municipio ")
            sbConsulta.Append("= tipos_areas_geograficas.id_area ")
            If sConsulta <> "" Then
                sbConsulta.Append("WHERE " & sConsulta)
            End If
            If sConsulta <> "" Then
                sbConsulta.Append(" AND Tipos_Areas_Geograficas_Idiomas.id_idioma= " & Database("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
            Else
                sbConsulta.Append(" WHERE Tipos_Areas_Geograficas_Idiomas.id_idioma= " & Database("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
            End If

            If bOrdenar Then
                sbConsulta.Append(" ORDER BY Expedientes.Fecha_Entrada DESC ")
            End If
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' SQL Server expediente search. The base SELECT joins encargantes as DEE, plus colegiados.
    ''' When the filter mentions NIF, two more UNION branches reach DEE through
    ''' Encargantes_Representantes and Documentos_Profesionales, so a NIF can match an encargante, a
    ''' representative or a professional. Each branch repeats the filter, the language condition,
    ''' the optional delegation LIKE and the test that the code is not null.
    ''' </summary>
    Private Sub GeneraConsultaExpedientesSqlServer(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean, ByVal Id_Delegacion As Integer)
        Try

            sbConsulta.Append(" Select DISTINCT ")
            sbConsulta.Append(" Expedientes.Id_Expediente,Expedientes.Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio,Expedientes.Titulo, Expedientes.Fecha_Entrada,  ")
            sbConsulta.Append(" TIPOS_Areas_Geograficas_Idiomas.Nombre AS Municipio, ")
            sbConsulta.Append(" isnull(DATOS_Domicilios.Calle,'') + '  ' + isnull(DATOS_Domicilios.Numero,'') + ' ' + isnull(DATOS_Domicilios.Piso,'') AS Emplazamiento, ")
            sbConsulta.Append(" Expedientes.Expediente_Codigo_Archivo,DATOS_Domicilios.Id_Domicilio ")
            ' Nested join: the RIGHT OUTER JOIN onto Expedientes is closed by the ON on the last
            ' line, so expedientes are kept even without a domicile. Inside the left part, inner
            ' joins mean a domicile counts only when its municipio has a translation. Expedientes
            ' INNER JOIN Expedientes_Atributos keeps only expedientes that have attribute rows.
            sbConsulta.Append(" FROM Tipos_Areas_Geograficas INNER JOIN ")
            sbConsulta.Append(" TIPOS_Areas_Geograficas_Idiomas ON Tipos_Areas_Geograficas.Id_Area = TIPOS_Areas_Geograficas_Idiomas.Id_Area INNER JOIN ")
            sbConsulta.Append(" DATOS_Objetos_Domicilios INNER JOIN ")
            sbConsulta.Append(" DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ON ")
            sbConsulta.Append(" Tipos_Areas_Geograficas.Id_Area = DATOS_Domicilios.Id_Municipio RIGHT OUTER JOIN ")
            sbConsulta.Append(" Expedientes INNER JOIN Expedientes_Atributos ON Expedientes.Id_Expediente = ")
            sbConsulta.Append(" Expedientes_Atributos.Id_Expediente LEFT OUTER JOIN ")
            sbConsulta.Append(" Documentos_Encargantes ON Expedientes.Id_Expediente = Documentos_Encargantes.Id_Expediente LEFT OUTER JOIN ")
            sbConsulta.Append(" Documentos_Colegiados ON Expedientes.Id_Expediente = Documentos_Colegiados.Id_Expediente LEFT OUTER JOIN ")
            sbConsulta.Append(" DATOS_ENTIDADES_Entidades DEE ON Documentos_Encargantes.id_Encargante = DEE.Id_Entidad LEFT OUTER JOIN ")
            sbConsulta.Append(" ARQ_Colegiados ON Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado ON ")

            sbConsulta.Append(" DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ")
            ' The widening runs only when the lower-cased filter contains no "and" and no "or"
            ' substring anywhere, that is, a single condition. Here the column may appear at any
            ' position (<> -1), whereas the architect builder requires it at the start.
            If sConsulta.ToLower().IndexOf("arq_colegiados.id_colegiado_actual") <> -1 And sConsulta.ToLower().IndexOf("and") = -1 And sConsulta.ToLower().IndexOf("or") = -1 Then
                Dim sSql As String
                Dim sIdColegiadoActual As String = ""
                sSql = ""
                sSql = " Select  Id_Colegiado_actual"
                sSql += " FROM ARQ_COLEGIADOS "
                sSql += " WHERE " & sConsulta.ToLower().Replace("arq_colegiados.id_colegiado_actual", "arq_colegiados.id_colegiado")
                sIdColegiadoActual = CStr(Database("DBCentral").GetScalarFromQuery(Database("dbcentral").newcommand(sSql)))

                If sIdColegiadoActual <> "" Then
                    ' Example: "arq_colegiados.id_colegiado_actual = 345" looks up the row with
                    ' id_colegiado 345; if its current id is 400, the filter becomes
                    ' "(arq_colegiados.id_colegiado_actual = 345 OR
                    ' (Arq_colegiados.Id_Colegiado_actual=400) )".
                    sConsulta = "(" & sConsulta & " OR (Arq_colegiados.Id_Colegiado_actual=" & sIdColegiadoActual & ") )"
                End If
            End If

            If sConsulta <> "" Then
                If sConsulta.LastIndexOf("$") > 0 Then
                    sConsulta = ReemplazoExpedientes(sConsulta)
                End If

                sbConsulta.Append("WHERE " & sConsulta)

            End If
            ' The language condition always writes either WHERE or AND, so the AND conditions
            ' appended afterwards always follow an existing WHERE.
            If sConsulta <> "" Then
                sbConsulta.Append(" AND Tipos_Areas_Geograficas_Idiomas.id_idioma= " & Database("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
            Else
                sbConsulta.Append(" WHERE Tipos_Areas_Geograficas_Idiomas.id_idioma= " & Database("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
            End If
            ' A positive delegation restricts Expediente_Codigo to codes that contain the
            ' delegation's code anywhere, looked up through ObtenerCodigoDelegacion; 0 and -1 skip
            ' the restriction.
            If (Id_Delegacion > 0) Then
                If (sConsulta <> "") Then
                    sbConsulta.Append(" AND Expedientes.Expediente_Codigo like '%")
                    sbConsulta.Append(ObtenerCodigoDelegacion(Id_Delegacion))
                    sbConsulta.Append("%'")
                Else
                    sbConsulta.Append(" WHERE Expedientes.Expediente_Codigo like '%")
                    sbConsulta.Append(ObtenerCodigoDelegacion(Id_Delegacion))
                    sbConsulta.Append("%'")
                End If
            End If
            sbConsulta.Append(" AND expediente_codigo is not null ")

            ' ToUpper makes this test case-insensitive, and any occurrence of the letters NIF, in
            ' a column name or in a value, adds the two extra branches.
            If sConsulta.ToUpper.IndexOf("NIF") <> -1 Then


                ' Second branch: DEE is the representative, joined through
                ' Encargantes_Representantes.
                sbConsulta.Append(" UNION ")
                sbConsulta.Append(" Select DISTINCT ")
                sbConsulta.Append(" Expedientes.Id_Expediente,Expedientes.Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio,Expedientes.Titulo, Expedientes.Fecha_Entrada,  ")
                sbConsulta.Append(" TIPOS_Areas_Geograficas_Idiomas.Nombre AS Municipio, ")
                sbConsulta.Append(" isnull(DATOS_Domicilios.Calle,'') + '  ' + isnull(DATOS_Domicilios.Numero,'') + ' ' + isnull(DATOS_Domicilios.Piso,'') AS Emplazamiento ")
                sbConsulta.Append(" ,Expedientes.Expediente_Codigo_Archivo, DATOS_Domicilios.Id_Domicilio ")
                sbConsulta.Append(" FROM         DATOS_ENTIDADES_Entidades DEE RIGHT OUTER JOIN ")
                sbConsulta.Append(" Tipos_Areas_Geograficas INNER JOIN ")
                sbConsulta.Append(" TIPOS_Areas_Geograficas_Idiomas ON Tipos_Areas_Geograficas.Id_Area = TIPOS_Areas_Geograficas_Idiomas.Id_Area INNER JOIN ")
                sbConsulta.Append(" DATOS_Objetos_Domicilios INNER JOIN ")
                sbConsulta.Append(" DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ON  ")
                sbConsulta.Append(" Tipos_Areas_Geograficas.Id_Area = DATOS_Domicilios.Id_Municipio RIGHT OUTER JOIN ")
                sbConsulta.Append(" ARQ_Colegiados RIGHT OUTER JOIN ")
                sbConsulta.Append(" Documentos_Colegiados RIGHT OUTER JOIN ")
                sbConsulta.Append(" Encargantes_Representantes INNER JOIN ")
                sbConsulta.Append(" Expedientes INNER JOIN ")
                sbConsulta.Append(" Expedientes_Atributos ON Expedientes.Id_Expediente = Expedientes_Atributos.Id_Expediente ON  ")
                sbConsulta.Append(" Encargantes_Representantes.Id_Expediente = Expedientes.Id_Expediente ON  ")
                sbConsulta.Append(" Documentos_Colegiados.Id_Expediente = Expedientes.Id_Expediente ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado ON  ")
                sbConsulta.Append(" DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ON  ")
                sbConsulta.Append(" DEE.Id_Entidad = Encargantes_Representantes.Id_Representante ")
                ' If the first rewrite removed every placeholder, this call finds none and the
                ' filter stays identical across branches.
                If sConsulta <> "" Then
                    If sConsulta.LastIndexOf("$") > 0 Then
                        sConsulta = ReemplazoExpedientes(sConsulta)
                    End If

                    sbConsulta.Append("WHERE " & sConsulta)

                End If
                If sConsulta <> "" Then
                    sbConsulta.Append(" AND Tipos_Areas_Geograficas_Idiomas.id_idioma= " & Database("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
                Else
                    sbConsulta.Append(" WHERE Tipos_Areas_Geograficas_Idiomas.id_idioma= " & Database("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
                End If
                If (Id_Delegacion > 0) Then
                    If (sConsulta <> "") Then
                        sbConsulta.Append(" AND Expedientes.Expediente_Codigo like '%")
                        sbConsulta.Append(ObtenerCodigoDelegacion(Id_Delegacion))
                        sbConsulta.Append("%'")
                    Else
                        sbConsulta.Append(" WHERE Expedientes.Expediente_Codigo like '%")
                        sbConsulta.Append(ObtenerCodigoDelegacion(Id_Delegacion))
                        sbConsulta.Append("%'")
                    End If
                End If
                sbConsulta.Append(" AND expediente_codigo is not null ")

                ' Third branch: DEE is the professional, joined through Documentos_Profesionales.
                sbConsulta.Append(" UNION ")
                sbConsulta.Append(" Select DISTINCT ")
                sbConsulta.Append(" Expedientes.Id_Expediente, Expedientes.Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio, Expedientes.Titulo, Expedientes.Fecha_Entrada, ")
                sbConsulta.Append(" TIPOS_Areas_Geograficas_Idiomas.Nombre As Municipio, ")
                sbConsulta.Append(" isnull(DATOS_Domicilios.Calle,'') + '  ' + isnull(DATOS_Domicilios.Numero,'') + ' ' + isnull(DATOS_Domicilios.Piso,'') AS Emplazamiento ")
                sbConsulta.Append(" ,Expedientes.Expediente_Codigo_Archivo, DATOS_Domicilios.Id_Domicilio ")
                sbConsulta.Append(" FROM         DATOS_ENTIDADES_Entidades DEE RIGHT OUTER JOIN ")
                sbConsulta.Append(" Tipos_Areas_Geograficas INNER JOIN ")
                sbConsulta.Append(" TIPOS_Areas_Geograficas_Idiomas ON Tipos_Areas_Geograficas.Id_Area = TIPOS_Areas_Geograficas_Idiomas.Id_Area INNER JOIN ")
                sbConsulta.Append(" DATOS_Objetos_Domicilios INNER JOIN ")
                sbConsulta.Append(" DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ON  ")
                sbConsulta.Append(" Tipos_Areas_Geograficas.Id_Area = DATOS_Domicilios.Id_Municipio RIGHT OUTER JOIN ")
                sbConsulta.Append(" ARQ_Colegiados RIGHT OUTER JOIN ")
                sbConsulta.Append(" Documentos_Colegiados RIGHT OUTER JOIN ")
                sbConsulta.Append(" Documentos_Profesionales INNER JOIN ")
                sbConsulta.Append(" Expedientes INNER JOIN ")
                sbConsulta.Append(" Expedientes_Atributos ON Expedientes.Id_Expediente = Expedientes_Atributos.Id_Expediente ON  ")
                sbConsulta.Append(" Documentos_Profesionales.Id_Expediente = Expedientes.Id_Expediente ON  ")
                sbConsulta.Append(" Documentos_Colegiados.Id_Expediente = Expedientes.Id_Expediente ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado ON  ")
                sbConsulta.Append(" DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ON  ")
                sbConsulta.Append(" DEE.Id_Entidad = Documentos_Profesionales.Id_Profesional ")

                If sConsulta <> "" Then
                    If sConsulta.LastIndexOf("$") > 0 Then
                        sConsulta = ReemplazoExpedientes(sConsulta)
                    End If

                    sbConsulta.Append("WHERE " & sConsulta)

                End If
                If sConsulta <> "" Then
                    sbConsulta.Append(" AND Tipos_Areas_Geograficas_Idiomas.id_idioma= " & Database("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
                Else
                    sbConsulta.Append(" WHERE Tipos_Areas_Geograficas_Idiomas.id_idioma= " & Database("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")
                End If
                If (Id_Delegacion > 0) Then
                    If (sConsulta <> "") Then
                        sbConsulta.Append(" AND Expedientes.Expediente_Codigo like '%")
                        sbConsulta.Append(ObtenerCodigoDelegacion(Id_Delegacion))
                        sbConsulta.Append("%'")
                    Else
                        sbConsulta.Append(" WHERE Expedientes.Expediente_Codigo like '%")
                        sbConsulta.Append(ObtenerCodigoDelegacion(Id_Delegacion))
                        sbConsulta.Append("%'")
                    End If
                End If
                sbConsulta.Append(" AND expediente_codigo is not null ")

            End If

            ' The ORDER BY after the last branch sorts the whole UNION.
            If bOrdenar Then
                sbConsulta.Append(" ORDER BY Expedientes.Fecha_Entrada DESC ")
            End If
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Encargante search. Without TORNERA it is a UNION of persons and organismos that are
    ''' encargantes, filtered on Entidades_Propietarios.fecha_final IS NULL; because that table is
    ''' outer-joined, encargantes with no propietario row also pass. With TORNERA, a single
    ''' Access-style query joins both kinds and shows either the organismo's name or the person's
    ''' full name.
    ''' </summary>
    Private Sub GeneraConsultaEncargantes( _
            ByVal sConsulta As String, _
            ByVal iIdioma As Integer, _
            ByVal sbConsulta As System.Text.StringBuilder, _
            ByVal bOrdenar As Boolean _
        )
        Try
            Dim sBusqueda As String

            If TORNERA = False Then

                ' Person encargantes show "Apellido1 Apellido2, Nombre" as nombre and -1 as
                ' TipoOrganismo, so both UNION branches have matching columns.
                sbConsulta.Append("SELECT ENCARGANTES.Id_Encargante, DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre as nombre, DATOS_ENTIDADES_ENTIDADES.Nif, ")
                sbConsulta.Append(" -1 as TipoOrganismo, DATOS_ENTIDADES_ENTIDADES.Ultima_Modificacion_Fecha, Entidades_Propietarios.Id_Entidad_Propietario, Entidades_Propietarios.Id_Entidad_Actual,Entidades_Propietarios.Fecha_Final  ")
                sbConsulta.Append("From DATOS_ENTIDADES_Entidades INNER Join ")
                sbConsulta.Append("DATOS_ENTIDADES_Personas On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad INNER Join ")
                sbConsulta.Append("Encargantes On DATOS_ENTIDADES_Entidades.Id_Entidad = Encargantes.id_Encargante LEFT OUTER Join ")
                sbConsulta.Append("Entidades_Propietarios On Encargantes.id_Encargante = Entidades_Propietarios.Id_Entidad LEFT OUTER Join ")
                sbConsulta.Append("ARQ_Colegiados On Entidades_Propietarios.Id_Entidad = ARQ_Colegiados.Id_Entidad ")
                sbConsulta.Append(" WHERE 1=1 and Entidades_Propietarios.fecha_final is null ")
                If sConsulta <> "" Then
                    ' A filter mentioning "nombre" is rewritten to test the person's composed
                    ' name. With LIKE, everything after the word like is reused. Otherwise the
                    ' text from two characters before the first quote is taken as operator and
                    ' value; for example, "nombre = 'Ana'" gives "= 'Ana'". The appended fragment
                    ' opens two parentheses, so the reused tail must close both.
                    If sConsulta.ToLower().IndexOf("nombre") > -1 Then
                        If sConsulta.ToLower().IndexOf("like") > -1 Then
                            sbConsulta.Append("And ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre LIKE " + sConsulta.Substring(sConsulta.ToLower().IndexOf("like") + 4))
                        Else
                            sBusqueda = sConsulta.Substring(sConsulta.IndexOf("'") - 2)
                            sbConsulta.Append("AND ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre " + sBusqueda)
                        End If
                    Else
                        ' Filters that do not mention "nombre" are appended unchanged.
                        sbConsulta.Append(" AND " + sConsulta)
                    End If

                    If Not TORNERA Then
                        ' With the ModoWebCe app setting equal to "1", only encargantes that
                        ' appear in Entidades_Propietarios with Id_Entidad equal to
                        ' Id_Entidad_Actual are kept. In the person branch this applies only when
                        ' a filter is present; in the organismo branch below it applies always.
                        If System.Configuration.ConfigurationSettings.AppSettings.Get("ModoWebCe") = "1" Then
                            sbConsulta.Append("  And id_Encargante in ( Select Id_Entidad from Entidades_Propietarios where Id_Entidad=Id_Entidad_Actual ) ")
                        End If
                    End If
                End If
                sbConsulta.Append(" UNION ")
                sbConsulta.Append("SELECT ENCARGANTES.Id_Encargante, DATOS_ENTIDADES_ORGANISMOS.Nombre, DATOS_ENTIDADES_ENTIDADES.Nif, ")
                sbConsulta.Append("DATOS_ENTIDADES_ORGANISMOS.id_tipo_organismo as TipoOrganismo,DATOS_ENTIDADES_ENTIDADES.Ultima_Modificacion_Fecha, Entidades_Propietarios.Id_Entidad_Propietario, Entidades_Propietarios.Id_Entidad_Actual, Entidades_Propietarios.Fecha_Final ")
                sbConsulta.Append("From DATOS_ENTIDADES_Entidades INNER Join ")
                sbConsulta.Append("DATOS_ENTIDADES_organismos On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_organismos.Id_Entidad INNER Join ")
                sbConsulta.Append("Encargantes On DATOS_ENTIDADES_Entidades.Id_Entidad = Encargantes.id_Encargante LEFT OUTER Join ")
                sbConsulta.Append("Entidades_Propietarios On Encargantes.id_Encargante = Entidades_Propietarios.Id_Entidad LEFT OUTER Join ")
                sbConsulta.Append("ARQ_Colegiados On Entidades_Propietarios.Id_Entidad = ARQ_Colegiados.Id_Entidad ")
                sbConsulta.Append(" WHERE 1=1 and Entidades_Propietarios.fecha_final is null ")

                ' The organismo branch receives the filter unchanged, without the person-name
                ' rewrite.
                If sConsulta <> "" Then sbConsulta.Append(" And " + sConsulta)
                If Not TORNERA Then
                    If System.Configuration.ConfigurationSettings.AppSettings.Get("ModoWebCe") = "1" Then
                        sbConsulta.Append("  And id_Encargante in ( Select Id_Entidad from Entidades_Propietarios where Id_Entidad=Id_Entidad_Actual ) ")
                    End If
                End If
            Else

                ' TORNERA variant: one query over encargantes, outer-joined to both person and
                ' organismo data. nombre is the organismo name when present and the person's
                ' composed name otherwise, and tipoorganismo is -1 for persons. It also selects
                ' nif and Ultima_Modificacion_Fecha, which ExclusionDeDatos uses to keep one row
                ' per NIF.
                sbConsulta.Append("Select encargantes.id_encargante , iif ( isnull ( [datos_entidades_organismos].[nombre] ")
                sbConsulta.Append(") , [DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' '+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2]+' ")
                sbConsulta.Append(", '+[DATOS_ENTIDADES_PERSONAS].[NOMBRE] , [datos_entidades_organismos].[nombre] ")
                sbConsulta.Append(") AS nombre , datos_entidades_entidades.nif , iif ( isnull ( [datos_entidades_organismos].[id_tipo_organismo] ")
                sbConsulta.Append(") , -1 , [datos_entidades_organismos].[id_tipo_organismo] ) AS tipoorganismo,DATOS_ENTIDADES_ENTIDADES.Ultima_Modificacion_Fecha ")
                sbConsulta.Append("FROM ( ( encargantes ")
                sbConsulta.Append("LEFT JOIN datos_entidades_entidades ON encargantes.id_encargante = datos_entidades_entidades.id_entidad ")
                sbConsulta.Append(") ")
                sbConsulta.Append("LEFT JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
                sbConsulta.Append("= datos_entidades_organismos.id_entidad ) ")
                sbConsulta.Append("LEFT JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
                sbConsulta.Append("= datos_entidades_personas.id_entidad ")
                If sConsulta <> "" Then
                    If sConsulta.ToLower().IndexOf("nombre") > -1 Then
                        If sConsulta.ToLower().IndexOf("like") > -1 Then
                            ' Here the name rewrite tests both the person's composed name and the
                            ' organismo name, joined with OR.
                            sbConsulta.Append("WHERE ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre LIKE " + sConsulta.Substring(sConsulta.ToLower().IndexOf("like") + 4))
                            sbConsulta.Append(" OR (( Datos_Entidades_Organismos.Nombre LIKE " + sConsulta.Substring(sConsulta.ToLower().IndexOf("like") + 4))
                        Else
                            sBusqueda = sConsulta.Substring(sConsulta.IndexOf("'") - 2)
                            sbConsulta.Append("WHERE ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre " + sBusqueda)
                            sbConsulta.Append(" OR (( Datos_Entidades_Organismos.Nombre " + sBusqueda)
                        End If
                    Else
                        sbConsulta.Append(" WHERE " + sConsulta)
                    End If
                End If

            End If

            ' In the non-TORNERA path this ORDER BY follows the UNION and sorts the combined rows.
            If bOrdenar Then
                sbConsulta.Append(" ORDER BY nombre, nif, id_entidad ")
            End If
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Bank search with comma joins: a bank is an entity that also has an organismo row, and the
    ''' caller's filter is appended with And.
    ''' </summary>
    Private Sub GeneraConsultaBancos( _
            ByVal sConsulta As String, _
            ByVal iIdioma As Integer, _
            ByVal sbConsulta As System.Text.StringBuilder, _
            ByVal bOrdenar As Boolean _
        )
        sbConsulta.Append("Select ")
        sbConsulta.Append("DATOS_ENTIDADES_Entidades.Id_Entidad, ")
        sbConsulta.Append("DATOS_ENTIDADES_Bancos.Numero_Entidad, DATOS_ENTIDADES_Organismos.Nombre, DATOS_ENTIDADES_Entidades.NIF, ")
        sbConsulta.Append("DATOS_ENTIDADES_Entidades.Observaciones ")
        sbConsulta.Append("FROM ")
        sbConsulta.Append("DATOS_ENTIDADES_Bancos, DATOS_ENTIDADES_Entidades, DATOS_ENTIDADES_Organismos ")
        sbConsulta.Append("WHERE DATOS_ENTIDADES_Bancos.Id_Entidad_Banco = DATOS_ENTIDADES_Entidades.Id_Entidad ")
        sbConsulta.Append("And DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")
        If sConsulta <> "" Then sbConsulta.Append(" And " + sConsulta)
        If bOrdenar Then sbConsulta.Append(" ORDER BY Nombre")
    End Sub
    ''' <summary>
    ''' The organismo table appears twice: unaliased for the office's own name, and as
    ''' DATOS_ENTIDADES_Organismos_1 for the parent bank's name.
    ''' </summary>
    Private Sub GeneraConsultaOficinas( _
            ByVal sConsulta As String, _
            ByVal iIdioma As Integer, _
            ByVal sbConsulta As System.Text.StringBuilder, _
            ByVal bOrdenar As Boolean _
        )
        sbConsulta.Append("Select ")
        sbConsulta.Append("DATOS_ENTIDADES_Bancos_Oficinas.id_Entidad_Oficina, DATOS_ENTIDADES_Bancos_Oficinas.Numero_Oficina, ")
        sbConsulta.Append("DATOS_ENTIDADES_Organismos.Nombre As NombreOficina, DATOS_ENTIDADES_Entidades.NIF, DATOS_ENTIDADES_Entidades.Observaciones, ")
        sbConsulta.Append("DATOS_ENTIDADES_Bancos.Id_Entidad_Banco As IdBanco, DATOS_ENTIDADES_Organismos_1.Nombre As NombreBanco ")
        sbConsulta.Append("FROM ")
        sbConsulta.Append("DATOS_ENTIDADES_Bancos_Oficinas, DATOS_ENTIDADES_Bancos, DATOS_ENTIDADES_Organismos, ")
        sbConsulta.Append(" DATOS_ENTIDADES_Entidades, DATOS_ENTIDADES_Organismos DATOS_ENTIDADES_Organismos_1 ")
        sbConsulta.Append(" WHERE DATOS_ENTIDADES_Bancos_Oficinas.Id_Entidad_Banco = DATOS_ENTIDADES_Bancos.Id_Entidad_Banco ")
        sbConsulta.Append(" And DATOS_ENTIDADES_Organismos.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad ")
        sbConsulta.Append(" And DATOS_ENTIDADES_Bancos_Oficinas.id_Entidad_Oficina = DATOS_ENTIDADES_Entidades.Id_Entidad ")
        sbConsulta.Append(" And DATOS_ENTIDADES_Bancos.Id_Entidad_Banco = DATOS_ENTIDADES_Organismos_1.Id_Entidad ")
        If sConsulta <> "" Then sbConsulta.Append(" And " + sConsulta)
        If bOrdenar Then sbConsulta.Append(" ORDER BY DATOS_ENTIDADES_Bancos_Oficinas.id_Entidad_Oficina")
    End Sub
    ''' <summary>
    ''' Colegio search: entities that appear both in DATOS_ENTIDADES_Colegios and in
    ''' DATOS_ENTIDADES_Organismos.
    ''' </summary>
    Private Sub GeneraConsultaColegios( _
            ByVal sConsulta As String, _
            ByVal iIdioma As Integer, _
            ByVal sbConsulta As System.Text.StringBuilder, _
            ByVal bOrdenar As Boolean _
        )
        sbConsulta.Append("Select ")
        sbConsulta.Append("DATOS_ENTIDADES_Entidades.Id_Entidad, DATOS_ENTIDADES_Organismos.Nombre, DATOS_ENTIDADES_Colegios.Codigo_Colegio, ")
        sbConsulta.Append("DATOS_ENTIDADES_Entidades.NIF, DATOS_ENTIDADES_Entidades.Observaciones ")
        sbConsulta.Append("FROM DATOS_ENTIDADES_Entidades, DATOS_ENTIDADES_Colegios, DATOS_ENTIDADES_Organismos ")
        sbConsulta.Append("WHERE DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Colegios.Id_Entidad_Colegio ")
        sbConsulta.Append("And DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")
        If sConsulta <> "" Then sbConsulta.Append("And " + sConsulta)
        If bOrdenar Then sbConsulta.Append(" ORDER BY DATOS_ENTIDADES_Entidades.Id_Entidad")
    End Sub

    Private Sub GeneraConsultaOrganismos(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Try
            If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                GeneraConsultaOrganismosSqlServer(sConsulta, iIdioma, sbConsulta, bOrdenar)
            ElseIf Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
                GeneraConsultaOrganismosOleDB(sConsulta, iIdioma, sbConsulta, bOrdenar)
            End If

        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' SQL Server organismo search with a validity window on the type, based on Now. A type row
    ''' passes when Fecha_Inicial &lt;= now &lt;= Fecha_Final, or when Fecha_Final is null (with no
    ''' Fecha_Inicial check), in both cases for the requested language. DISTINCT keeps one row per
    ''' combination of the selected columns.
    ''' </summary>
    Private Sub GeneraConsultaOrganismosSqlServer(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Try


            sbConsulta.Append("Select ")
            sbConsulta.Append("distinct (DATOS_ENTIDADES_Entidades.Id_Entidad), DATOS_ENTIDADES_Organismos.Nombre, DATOS_ENTIDADES_Entidades.NIF, ")
            sbConsulta.Append("TIPOS_Organismos_Idiomas.Nombre As TipoOrganismo, DATOS_ENTIDADES_Entidades.Observaciones ")
            sbConsulta.Append("FROM ")

            sbConsulta.Append("DATOS_ENTIDADES_Organismos ")

            sbConsulta.Append("INNER JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Entidades On DATOS_ENTIDADES_Organismos.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad ")

            sbConsulta.Append("INNER JOIN ")
            sbConsulta.Append("TIPOS_Organismos On DATOS_ENTIDADES_Organismos.Id_Tipo_Organismo = TIPOS_Organismos.Id_Tipo_Organismo ")

            sbConsulta.Append("INNER JOIN ")
            sbConsulta.Append("TIPOS_Organismos_Idiomas On TIPOS_Organismos.Id_Tipo_Organismo = TIPOS_Organismos_Idiomas.Id_Tipo_Organismo ")


            sbConsulta.Append("WHERE ")
            ' CONVERT style 102 reads dates as yyyy.mm.dd, so the literal produced by
            ' QueryLiteral.FromDate must be in a form SQL Server accepts with that style.
            sbConsulta.Append("(TIPOS_Organismos.Fecha_Inicial <= CONVERT(DATETIME, " & Database("DBCentral").QueryLiteral.FromDate(Now) & ", 102)) And ")
            sbConsulta.Append("(TIPOS_Organismos.Fecha_Final >= CONVERT(DATETIME, " & Database("DBCentral").QueryLiteral.FromDate(Now) & ", 102)) And (TIPOS_Organismos_Idiomas.Id_Idioma = " & CType(iIdioma, String) & ") Or ")
            sbConsulta.Append("(TIPOS_Organismos.Fecha_Final Is NULL) And (TIPOS_Organismos_Idiomas.Id_Idioma = " & CType(iIdioma, String) & ") ")

            If sConsulta <> "" Then sbConsulta.Append("And " + sConsulta)
            If bOrdenar Then sbConsulta.Append(" ORDER BY DATOS_ENTIDADES_Entidades.Id_Entidad")
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' OleDB version with comma joins. The Fecha_Final alternatives are grouped in parentheses, so
    ''' the Fecha_Inicial test and the language test apply to every row.
    ''' </summary>
    Private Sub GeneraConsultaOrganismosOleDB(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Try
            sbConsulta.Append("Select ")
            sbConsulta.Append("distinct(DATOS_ENTIDADES_Entidades.Id_Entidad), DATOS_ENTIDADES_Organismos.Nombre, DATOS_ENTIDADES_Entidades.NIF, ")
            sbConsulta.Append("TIPOS_Organismos_Idiomas.Nombre As TipoOrganismo, DATOS_ENTIDADES_Entidades.Observaciones ")
            sbConsulta.Append("FROM DATOS_ENTIDADES_Organismos, DATOS_ENTIDADES_Entidades, TIPOS_Organismos, TIPOS_Organismos_Idiomas ")
            sbConsulta.Append("WHERE DATOS_ENTIDADES_Organismos.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad ")
            sbConsulta.Append("And DATOS_ENTIDADES_Organismos.Id_Tipo_Organismo = TIPOS_Organismos.Id_Tipo_Organismo ")
            sbConsulta.Append("And TIPOS_Organismos.Id_Tipo_Organismo = TIPOS_Organismos_Idiomas.Id_Tipo_Organismo ")
            sbConsulta.Append("And (TIPOS_Organismos.Fecha_Inicial <= " & Database("DBCentral").QueryLiteral.FromDate(Now) & ") ")
            sbConsulta.Append("And ((TIPOS_Organismos.Fecha_Final >= " & Database("DBCentral").QueryLiteral.FromDate(Now) & ") Or (TIPOS_Organismos.Fecha_Final Is NULL)) ")
            sbConsulta.Append(" And (TIPOS_Organismos_Idiomas.Id_Idioma = " & CType(iIdioma, String) & ") ")
            If sConsulta <> "" Then sbConsulta.Append("And " + sConsulta)
            If bOrdenar Then sbConsulta.Append(" ORDER BY DATOS_ENTIDADES_Entidades.Id_Entidad")
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub GeneraConsultaPersonas(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Try


            If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                GeneraConsultaPersonasSqlServer(sConsulta, iIdioma, sbConsulta, bOrdenar)
            ElseIf Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
                GeneraConsultaPersonasOleDB(sConsulta, iIdioma, sbConsulta, bOrdenar)
            End If
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' SQL Server person search: every person entity, outer-joined to domicilios with the municipio
    ''' name and to phones. DISTINCT (Id_Entidad) still applies to the whole select list, so a
    ''' person with two phones or two domicilios yields one row per combination.
    ''' </summary>
    Private Sub GeneraConsultaPersonasSqlServer(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Try

            sbConsulta.Append("Select ")
            sbConsulta.Append("DISTINCT (DATOS_ENTIDADES_Entidades.Id_Entidad), ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre AS Nombre, ")
            sbConsulta.Append("DATOS_ENTIDADES_Entidades.NIF, ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas.EsEmpleado, ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas.EsArquitecto, ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas.EsEncargante, ")
            ' Under SQL Server's default setting, concatenation with any NULL part yields NULL, so
            ' a domicile missing its number or floor shows as an empty string rather than a
            ' partial address.
            sbConsulta.Append("ISNULL(DATOS_DOMICILIOS.Calle + ',' + DATOS_DOMICILIOS.Numero + '.' + DATOS_DOMICILIOS.Piso, '') AS Domicilio, ")
            sbConsulta.Append("ISNULL(TIPOS_Areas_Geograficas_Gallego.Nombre, '') AS Municipio, ")
            sbConsulta.Append(" ISNULL(DATOS_ENTIDADES_Telefonos.Telefono, '') AS Telefono , DATOS_DOMICILIOS.Id_Domicilio, DATOS_ENTIDADES_Telefonos.Id_Telefono ")

            sbConsulta.Append(" FROM DATOS_Objetos_Domicilios LEFT OUTER JOIN ")
            sbConsulta.Append(" DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio LEFT OUTER JOIN ")
            sbConsulta.Append(" TIPOS_Areas_Geograficas_Gallego ON DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Gallego.Id_Area RIGHT OUTER JOIN ")
            sbConsulta.Append(" DATOS_ENTIDADES_Entidades INNER JOIN ")
            sbConsulta.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ON  ")
            sbConsulta.Append(" DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
            sbConsulta.Append(" DATOS_ENTIDADES_Telefonos INNER JOIN ")
            sbConsulta.Append(" DATOS_ENTIDADES_Entidades_Telefonos ON DATOS_ENTIDADES_Telefonos.Id_Telefono = DATOS_ENTIDADES_Entidades_Telefonos.Id_Telefono ON  ")
            sbConsulta.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Entidades_Telefonos.Id_Entidad ")
            If sConsulta <> "" Then
                sbConsulta.Append("WHERE " + sConsulta)
            Else

            End If
            If bOrdenar Then sbConsulta.Append(" ORDER BY DATOS_ENTIDADES_Entidades.Id_Entidad")
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' OleDB person search. Phones and domicilios are joined as derived tables, and the domicile
    ''' one is already restricted to the requested language for both municipio and localidad, so a
    ''' domicile without both translations contributes no address.
    ''' </summary>
    Private Sub GeneraConsultaPersonasOleDB(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Try

            sbConsulta.Append("SELECT DISTINCT DATOS_ENTIDADES_Entidades.Id_Entidad, ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre AS Nombre, ")
            sbConsulta.Append("DATOS_ENTIDADES_Entidades.NIF, DATOS_ENTIDADES_Personas.EsEmpleado, DATOS_ENTIDADES_Personas.EsArquitecto, ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas.EsEncargante, ")
            sbConsulta.Append("iif(isnull(DATOS_DOMICILIOS.Calle + ',' + DATOS_DOMICILIOS.Numero + '.' + DATOS_DOMICILIOS.Piso),'',DATOS_DOMICILIOS.Calle + ',' + DATOS_DOMICILIOS.Numero + '.' + DATOS_DOMICILIOS.Piso) as domicilio, ")
            sbConsulta.Append("iif(isnull(TIPOS_Areas_Geograficas_Idiomas.Nombre), '',TIPOS_Areas_Geograficas_Idiomas.Nombre) AS Municipio, ")
            sbConsulta.Append("iif(isnull(TIPOS_Areas_Geograficas_Idiomas_1.Nombre), '',TIPOS_Areas_Geograficas_Idiomas_1.Nombre) AS Localidad, ")
            sbConsulta.Append("iif(isnull(DATOS_ENTIDADES_Telefonos.Telefono),'',DATOS_ENTIDADES_Telefonos.Telefono) AS Telefono, ")
            sbConsulta.Append("DATOS_DOMICILIOS.id_Objeto_Con_Domicilio ")
            sbConsulta.Append("FROM ((Datos_entidades_entidades INNER JOIN Datos_entidades_Personas ON Datos_entidades_entidades.Id_entidad =  Datos_entidades_Personas.Id_Entidad) ")
            sbConsulta.Append("LEFT JOIN ")
            sbConsulta.Append("(Select * from DATOS_ENTIDADES_Entidades_Telefonos, DATOS_ENTIDADES_Telefonos ")
            sbConsulta.Append("where  DATOS_ENTIDADES_Entidades_Telefonos.Id_Telefono = DATOS_ENTIDADES_Telefonos.Id_Telefono) DATOS_ENTIDADES_Telefonos ")
            sbConsulta.Append("ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Telefonos.Id_Entidad) ")
            sbConsulta.Append("LEFT JOIN ")
            sbConsulta.Append("(Select * from DATOS_Objetos_Domicilios, DATOS_Domicilios, TIPOS_Areas_Geograficas_Idiomas, TIPOS_Areas_Geograficas_Idiomas AS TIPOS_Areas_Geograficas_Idiomas_1 ")
            sbConsulta.Append("where  DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ")
            sbConsulta.Append("AND DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area ")
            sbConsulta.Append("AND DATOS_Domicilios.Id_Localidad = TIPOS_Areas_Geograficas_Idiomas_1.Id_Area ")
            sbConsulta.Append("AND TIPOS_Areas_Geograficas_Idiomas.ID_Idioma = " & CType(iIdioma, String) & " ")
            sbConsulta.Append("AND TIPOS_Areas_Geograficas_Idiomas_1.Id_Idioma= " & CType(iIdioma, String) & " ) DATOS_DOMICILIOS ")
            sbConsulta.Append("ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_DOMICILIOS.id_Objeto_Con_Domicilio ")
            If sConsulta <> "" Then
                sbConsulta.Append(" WHERE " + sConsulta)
            End If
            If bOrdenar Then sbConsulta.Append(" ORDER BY DATOS_ENTIDADES_Entidades.Id_Entidad")
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Private Sub GeneraConsultaDocumentos(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean, ByVal Id_Delegacion As Integer)
        Try

            If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                GeneraConsultaDocumentosSqlServer(sConsulta, iIdioma, sbConsulta, bOrdenar, Id_Delegacion)
            ElseIf Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
                GeneraConsultaDocumentosOleDB(sConsulta, iIdioma, sbConsulta, bOrdenar)

            End If
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' SQL Server document search. Expediente_Codigo is composed as the expediente code, a comma
    ''' and the document id, and a title gets " (Re)" when id_visado_tramite equals
    ''' Visados.VisadoDeReentrada. Only non-annulled documents with an entry date are returned. When
    ''' the filter contains dee.nif, a UNION branch repeats the search through
    ''' Documentos_Profesionales, so the NIF can match a professional as well as an encargante.
    ''' </summary>
    Private Sub GeneraConsultaDocumentosSqlServer(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean, ByVal Id_Delegacion As Integer)
        Try


            sbConsulta.Append("SELECT DISTINCT ")
            sbConsulta.Append("Documentos.Id_Expediente, Documentos.Id_Documento, Expedientes.Expediente_Codigo + ',' + convert(varchar,Documentos.Id_Documento) as Expediente_Codigo, Expedientes.Titulo as Titulo_Expediente, ")
            sbConsulta.Append(" case id_visado_tramite when " & CType(Visados.VisadoDeReentrada, String) & " then Documentos.Titulo + ' (Re)' else  + Documentos.Titulo 	end as Titulo, ")
            sbConsulta.Append("Documentos.Fecha_Entrada, DATOS_ENTIDADES_Organismos.Nombre As Delegacion_Tramite, Documentos.Fecha_Visado, DATOS_ENTIDADES_Organismos_1.Nombre As Delegacion_Economica, ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre AS Nombre_Visador  ")
            sbConsulta.Append("FROM ")
            sbConsulta.Append("DATOS_ENTIDADES_Entidades DEE INNER JOIN ")
            sbConsulta.Append("Documentos_Encargantes ON DEE.Id_Entidad = Documentos_Encargantes.id_Encargante RIGHT OUTER JOIN ")
            sbConsulta.Append("ARQ_Colegiados INNER JOIN ")
            sbConsulta.Append("Documentos_Colegiados ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado RIGHT OUTER JOIN ")
            sbConsulta.Append("Documentos INNER JOIN ")
            sbConsulta.Append("Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente LEFT OUTER JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Organismos ON Documentos.Id_Delegacion_Tramite = DATOS_ENTIDADES_Organismos.Id_Entidad LEFT OUTER JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Organismos DATOS_ENTIDADES_Organismos_1 ON ")
            sbConsulta.Append("Documentos.Id_Delegacion_Economica = DATOS_ENTIDADES_Organismos_1.Id_Entidad ON ")
            sbConsulta.Append("Documentos_Colegiados.Id_Expediente = Documentos.Id_Expediente AND ")
            sbConsulta.Append("Documentos_Colegiados.Id_Documento = Documentos.Id_Documento LEFT OUTER JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas ON Documentos.Id_Visador = DATOS_ENTIDADES_Personas.Id_Entidad ON ")
            sbConsulta.Append("Documentos_Encargantes.Id_Expediente = Documentos.Id_Expediente AND ")
            sbConsulta.Append("Documentos_Encargantes.Id_Documento = Documentos.Id_Documento LEFT OUTER JOIN ")

            sbConsulta.Append("DATOS_Objetos_Domicilios INNER JOIN ")
            sbConsulta.Append("DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ON ")
            sbConsulta.Append("DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ")

            ' The widening here needs the column after the first character (> 0), for example
            ' inside parentheses. Any error from the lookup is swallowed by the inner Try, so the
            ' filter is simply left as it was.
            If sConsulta.ToLower().IndexOf("arq_colegiados.id_colegiado_actual") > 0 Then
                Dim sSql As String
                Dim sIdColegiadoActual As String = ""
                sSql = ""
                sSql = " Select  Id_Colegiado_actual"
                sSql += " FROM ARQ_COLEGIADOS "
                sSql += " WHERE " & sConsulta.ToLower().Replace("arq_colegiados.id_colegiado_actual", "arq_colegiados.id_colegiado")
                Try
                    sIdColegiadoActual = CStr(Database("DBCentral").GetScalarFromQuery(Database("dbcentral").newcommand(sSql)))

                    If sIdColegiadoActual <> "" Then
                        sConsulta = "(" & sConsulta & " OR (Arq_colegiados.Id_Colegiado_actual=" & sIdColegiadoActual & ") )"
                    End If

                Catch ex As Exception

                End Try
            End If


            sbConsulta.Append(" WHERE Documentos.anulado Is null ")
            ' ModoWebCe = "1" adds the FILTRO_EXCLUIR_BORRADORES_WEBCE condition; the UNION branch
            ' below does the same.
            If Not TORNERA Then
                If System.Configuration.ConfigurationSettings.AppSettings.Get("ModoWebCe") = "1" Then
                    sbConsulta.Append(" And " & FILTRO_EXCLUIR_BORRADORES_WEBCE & "")
                End If
            End If
            sbConsulta.Append(" And documentos.fecha_entrada is not null ")
            If sConsulta <> "" Then sbConsulta.Append("And " + sConsulta)

            ' Eleccion de delegacion desde login
            If (Id_Delegacion > 0) Then
                ' Only a positive delegation restricts Id_Delegacion_tramite; both -1 from the
                ' overloads and 0 skip it.
                sbConsulta.Append(" And Documentos.Id_Delegacion_tramite = ")
                sbConsulta.Append(Id_Delegacion)
            End If

            ' IndexOf > 0 means dee.nif appears anywhere after the first character; ToLower makes
            ' the test case-insensitive.
            If sConsulta.ToLower().IndexOf("dee.nif") > 0 Then


                ' The UNION branch repeats the filter, the ModoWebCe condition and the delegation
                ' with DEE bound to professionals, so both branches are restricted alike.
                sbConsulta.Append(" UNION ")
                sbConsulta.Append("Select DISTINCT ")
                sbConsulta.Append("Documentos.Id_Expediente, Documentos.Id_Documento, Expedientes.Expediente_Codigo + ',' + convert(varchar,Documentos.Id_Documento) as Expediente_Codigo,Expedientes.Titulo as Titulo_Expediente, ")
                sbConsulta.Append(" case id_visado_tramite when " & CType(Visados.VisadoDeReentrada, String) & " then Documentos.Titulo + ' (Re)' else  + Documentos.Titulo 	end as Titulo, ")
                sbConsulta.Append("Documentos.Fecha_Entrada, DATOS_ENTIDADES_Organismos.Nombre As Delegacion_Tramite, Documentos.Fecha_Visado, DATOS_ENTIDADES_Organismos_1.Nombre As Delegacion_Economica, ")
                sbConsulta.Append("DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre AS Nombre_Visador ")
                sbConsulta.Append(" FROM         DATOS_ENTIDADES_Entidades AS DEE INNER JOIN ")
                sbConsulta.Append(" Documentos_Profesionales ON DEE.Id_Entidad = Documentos_Profesionales.Id_Profesional RIGHT OUTER JOIN ")
                sbConsulta.Append("  Documentos INNER JOIN ")
                sbConsulta.Append(" Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente LEFT OUTER JOIN ")
                sbConsulta.Append(" DATOS_ENTIDADES_Organismos ON Documentos.Id_Delegacion_Tramite = DATOS_ENTIDADES_Organismos.Id_Entidad LEFT OUTER JOIN ")
                sbConsulta.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_1 ON  ")
                sbConsulta.Append(" Documentos.Id_Delegacion_Economica = DATOS_ENTIDADES_Organismos_1.Id_Entidad LEFT OUTER JOIN ")
                sbConsulta.Append(" DATOS_ENTIDADES_Personas ON Documentos.Id_Visador = DATOS_ENTIDADES_Personas.Id_Entidad ON  ")
                sbConsulta.Append(" Documentos_Profesionales.Id_Expediente = Documentos.Id_Expediente AND  ")
                sbConsulta.Append(" Documentos_Profesionales.Id_Documento = Documentos.Id_Documento LEFT OUTER JOIN ")
                sbConsulta.Append(" DATOS_Objetos_Domicilios INNER JOIN ")
                sbConsulta.Append(" DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ON ")
                sbConsulta.Append(" DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ")
                sbConsulta.Append(" WHERE Documentos.anulado Is null ")
                sbConsulta.Append(" And documentos.fecha_entrada is not null ")
                If Not TORNERA Then
                    If System.Configuration.ConfigurationSettings.AppSettings.Get("ModoWebCe") = "1" Then
                        sbConsulta.Append(" And " & FILTRO_EXCLUIR_BORRADORES_WEBCE & "")
                    End If
                End If
                sbConsulta.Append(" And documentos.fecha_entrada is not null ")
                If sConsulta <> "" Then sbConsulta.Append("And " + sConsulta)

                ' Eleccion de delegacion desde login
                If (Id_Delegacion > 0) Then
                    sbConsulta.Append(" AND Documentos.Id_Delegacion_tramite = ")
                    sbConsulta.Append(Id_Delegacion)
                End If
            End If
            ' Expediente_Codigo here is the composed alias, and an ORDER BY after a UNION sorts
            ' the combined rows.
            If bOrdenar Then sbConsulta.Append(" ORDER BY Expediente_Codigo,Documentos.Id_Documento")

        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' OleDB document search. Access joins are nested in parentheses, several joins go through
    ''' derived tables, and Expediente_Codigo is composed with &amp;. The same UNION through
    ''' professionals is added when the filter contains dee.nif.
    ''' </summary>
    Private Sub GeneraConsultaDocumentosOleDB(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Try


            sbConsulta.Append("SELECT DISTINCT ")
            sbConsulta.Append("Expedientes.Id_Expediente, Documentos.Id_Documento, Expedientes.Expediente_Codigo & ',' & Documentos.Id_Documento as Expediente_Codigo,Expedientes.Titulo as Titulo_Expediente, ")
            sbConsulta.Append(" IIF (documentos.id_visado_tramite= " & CType(Visados.VisadoDeReentrada, String) & ", Documentos.Titulo + ' (Re)', Documentos.Titulo) As Titulo, ")
            sbConsulta.Append("Documentos.Fecha_Entrada, DATOS_ENTIDADES_Organismos.Nombre As Delegacion_Tramite, Documentos.Fecha_Visado, DATOS_ENTIDADES_Organismos_1.Nombre As Delegacion_Economica, ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre AS Nombre_Visador  ")
            sbConsulta.Append("FROM ")
            sbConsulta.Append("((((((Documentos INNER JOIN Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente) LEFT JOIN ")
            sbConsulta.Append("(Select * from DATOS_Objetos_Domicilios, DATOS_DOmicilios where DATOS_Objetos_Domicilios.id_domicilio = DATOS_Domicilios.id_Domicilio) Datos_Objetos_Domicilios ")
            sbConsulta.Append("ON Expedientes.Id_Expediente = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio) LEFT JOIN ")
            sbConsulta.Append("(select * from Documentos, datos_entidades_personas where Documentos.Id_Visador =  datos_entidades_personas.id_entidad)  Documentos_Visador ")
            sbConsulta.Append("ON (Documentos.Id_Documento = Documentos_Visador.Id_Documento) AND (Documentos.Id_Expediente = Documentos_Visador.Id_Expediente)) LEFT JOIN ")
            sbConsulta.Append("(select * from documentos_encargantes, datos_entidades_entidades dee  where documentos_encargantes.id_encargante= dee.id_entidad ) as documentos_encargantes ")
            sbConsulta.Append("ON (Documentos.Id_Expediente = documentos_encargantes.Id_Expediente) AND (Documentos.Id_Documento = documentos_encargantes.Id_Documento)) ")
            sbConsulta.Append("LEFT JOIN (Select * from  Documentos_Colegiados INNER JOIN Arq_Colegiados on Documentos_Colegiados.id_Colegiado = Arq_Colegiados.id_colegiado) Documentos_Colegiados ")
            sbConsulta.Append("ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) LEFT JOIN Datos_Entidades_Organismos AS ")
            sbConsulta.Append("Datos_Entidades_Organismos_1 ON Documentos.Id_Delegacion_Tramite = Datos_Entidades_Organismos_1.Id_Entidad) LEFT JOIN Datos_Entidades_Organismos ")
            sbConsulta.Append("ON Documentos.Id_Delegacion_Economica = Datos_Entidades_Organismos.Id_Entidad ")
            ' Convert(varchar, is rewritten to Cstr( so conditions written for SQL Server also run
            ' here. String.Replace is case-sensitive, so only that exact spelling is rewritten.
            If sConsulta <> "" Then sbConsulta.Append("WHERE Documentos.Anulado is null And " + sConsulta.Replace("Convert(varchar,", "Cstr("))

            If sConsulta.ToLower().IndexOf("dee.nif") > 0 Then


                sbConsulta.Append(" UNION ")
                sbConsulta.Append("SELECT DISTINCT ")
                sbConsulta.Append("Expedientes.Id_Expediente, Documentos.Id_Documento, Expedientes.Expediente_Codigo & ',' & Documentos.Id_Documento as Expediente_Codigo, Expedientes.Titulo as Titulo_Expediente,")
                sbConsulta.Append(" IIF (documentos.id_visado_tramite= " & CType(Visados.VisadoDeReentrada, String) & ", Documentos.Titulo + ' (Re)', Documentos.Titulo) As Titulo, ")
                sbConsulta.Append("Documentos.Fecha_Entrada, DATOS_ENTIDADES_Organismos.Nombre As Delegacion_Tramite, Documentos.Fecha_Visado, DATOS_ENTIDADES_Organismos_1.Nombre As Delegacion_Economica, ")
                sbConsulta.Append("DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre AS Nombre_Visador ")

                sbConsulta.Append("FROM ")
                sbConsulta.Append(" ((((((Documentos INNER JOIN Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente) ")
                sbConsulta.Append(" LEFT JOIN (Select * from DATOS_Objetos_Domicilios, DATOS_DOmicilios where DATOS_Objetos_Domicilios.id_domicilio = DATOS_Domicilios.id_Domicilio) ")
                sbConsulta.Append(" Datos_Objetos_Domicilios ON Expedientes.Id_Expediente = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio) LEFT JOIN ")
                sbConsulta.Append(" (select * from Documentos, datos_entidades_personas where Documentos.Id_Visador =  datos_entidades_personas.id_entidad)  ")
                sbConsulta.Append(" Documentos_Visador ON (Documentos.Id_Documento = Documentos_Visador.Id_Documento) AND (Documentos.Id_Expediente = Documentos_Visador.Id_Expediente)) ")
                sbConsulta.Append(" LEFT JOIN (select * from documentos_profesionales, datos_entidades_entidades dee  where documentos_profesionales.id_profesional= dee.id_entidad ) ")
                sbConsulta.Append(" as documentos_profesionales ON (Documentos.Id_Expediente = documentos_profesionales.Id_Expediente) AND (Documentos.Id_Documento = documentos_profesionales.Id_Documento)) ")
                sbConsulta.Append(" LEFT JOIN (Select * from  Documentos_Colegiados INNER JOIN Arq_Colegiados on Documentos_Colegiados.id_Colegiado = Arq_Colegiados.id_colegiado) Documentos_Colegiados ")
                sbConsulta.Append(" ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) ")
                sbConsulta.Append(" LEFT JOIN Datos_Entidades_Organismos AS Datos_Entidades_Organismos_1 ON Documentos.Id_Delegacion_Tramite = Datos_Entidades_Organismos_1.Id_Entidad) ")
                sbConsulta.Append(" LEFT JOIN Datos_Entidades_Organismos ON Documentos.Id_Delegacion_Economica = Datos_Entidades_Organismos.Id_Entidad ")
                If sConsulta <> "" Then sbConsulta.Append("WHERE Documentos.Anulado is null And " + sConsulta.Replace("Convert(varchar,", "Cstr("))
            End If
            If bOrdenar Then sbConsulta.Append(" ORDER BY Expedientes.Expediente_Codigo & ',' & Documentos.Id_Documento")

        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Private Sub GeneraConsultaPersonasYOrganismos(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Try

            If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                GeneraConsultaPersonasYOrganismosSQLServer(sConsulta, iIdioma, sbConsulta, bOrdenar)
            ElseIf Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
                GeneraConsultaPersonasYOrganismosOleDb(sConsulta, iIdioma, sbConsulta, bOrdenar)
            End If
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' SQL Server search over persons and organismos as a UNION with matching columns: id, display
    ''' name, NIF, TipoOrganismo (-1 for persons) and Ultima_Modificacion_Fecha. NIF and
    ''' Ultima_Modificacion_Fecha are what ExclusionDeDatos uses to keep one row per NIF.
    ''' </summary>
    Private Sub GeneraConsultaPersonasYOrganismosSQLServer(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Dim sBusqueda As String
        Try


            sbConsulta.Append("SELECT DATOS_ENTIDADES_Personas.Id_Entidad,  ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre AS nombre, ")
            sbConsulta.Append("DATOS_ENTIDADES_Entidades.NIF, - 1 AS TipoOrganismo, DATOS_ENTIDADES_Entidades.Ultima_Modificacion_Fecha ")
            sbConsulta.Append("FROM DATOS_ENTIDADES_Entidades INNER JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")

            sbConsulta.Append("WHERE(DATOS_ENTIDADES_ENTIDADES.Id_Entidad = DATOS_ENTIDADES_PERSONAS.Id_Entidad) ")
            ' Same name rewrite as for encargantes: person rows test the composed "Apellido1
            ' Apellido2, Nombre" text, while the organismo branch receives the filter unchanged.
            If sConsulta <> "" Then
                If sConsulta.ToLower().IndexOf("nombre") > -1 Then
                    If sConsulta.ToLower().IndexOf("like") > -1 Then
                        sbConsulta.Append("AND ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre LIKE " + sConsulta.Substring(sConsulta.ToLower().IndexOf("like") + 4))
                    Else
                        sBusqueda = sConsulta.Substring(sConsulta.IndexOf("'") - 2)
                        sbConsulta.Append("AND ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre " + sBusqueda)
                    End If
                Else
                    sbConsulta.Append(" AND " + sConsulta)
                End If
            End If
            sbConsulta.Append(" UNION ")
            sbConsulta.Append("SELECT DATOS_ENTIDADES_Organismos.Id_Entidad, DATOS_ENTIDADES_Organismos.Nombre, DATOS_ENTIDADES_Entidades.NIF, ")
            sbConsulta.Append("DATOS_ENTIDADES_Organismos.Id_Tipo_Organismo AS TipoOrganismo, DATOS_ENTIDADES_Entidades.Ultima_Modificacion_Fecha ")
            sbConsulta.Append("FROM DATOS_ENTIDADES_Entidades INNER JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")

            sbConsulta.Append("WHERE(DATOS_ENTIDADES_ENTIDADES.Id_Entidad = DATOS_ENTIDADES_ORGANISMOS.Id_Entidad) ")
            If sConsulta <> "" Then sbConsulta.Append(" AND " + sConsulta)
            If bOrdenar Then sbConsulta.Append(" ORDER BY nombre, nif,id_entidad ")
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' OleDB twin of the SQL Server version, with one addition: the organismo branch excludes four
    ''' organismo types of TiposOrganismos (TORTAFEN, Notaria, Europrofesionales and
    ''' ColegioArquitectosOtraProvincia).
    ''' </summary>
    Private Sub GeneraConsultaPersonasYOrganismosOleDb(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Dim sBusqueda As String
        Try
            sbConsulta.Append("SELECT DATOS_ENTIDADES_Personas.Id_Entidad,  ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre AS nombre, ")
            sbConsulta.Append("DATOS_ENTIDADES_Entidades.NIF, - 1 AS TipoOrganismo, DATOS_ENTIDADES_Entidades.Ultima_Modificacion_Fecha ")
            sbConsulta.Append("FROM DATOS_ENTIDADES_Entidades INNER JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")

            sbConsulta.Append("WHERE(DATOS_ENTIDADES_ENTIDADES.Id_Entidad = DATOS_ENTIDADES_PERSONAS.Id_Entidad) ")
            If sConsulta <> "" Then
                If sConsulta.ToLower().IndexOf("nombre") > -1 Then
                    If sConsulta.ToLower().IndexOf("like") > -1 Then
                        sbConsulta.Append("AND ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre LIKE " + sConsulta.Substring(sConsulta.ToLower().IndexOf("like") + 4))
                    Else
                        sBusqueda = sConsulta.Substring(sConsulta.IndexOf("'") - 2)
                        sbConsulta.Append("AND ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre " + sBusqueda)
                    End If
                Else
                    sbConsulta.Append(" AND " + sConsulta)
                End If
            End If
            sbConsulta.Append(" UNION ")
            sbConsulta.Append("SELECT DATOS_ENTIDADES_Organismos.Id_Entidad, DATOS_ENTIDADES_Organismos.Nombre, DATOS_ENTIDADES_Entidades.NIF, ")
            sbConsulta.Append("DATOS_ENTIDADES_Organismos.Id_Tipo_Organismo AS TipoOrganismo, DATOS_ENTIDADES_Entidades.Ultima_Modificacion_Fecha ")
            sbConsulta.Append("FROM DATOS_ENTIDADES_Entidades INNER JOIN ")
            sbConsulta.Append("DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")

            sbConsulta.Append("WHERE(DATOS_ENTIDADES_ENTIDADES.Id_Entidad = DATOS_ENTIDADES_ORGANISMOS.Id_Entidad) ")
            If sConsulta <> "" Then sbConsulta.Append(" AND " + sConsulta)
            ' CInt turns each enum member into its number for the NOT IN list. This condition is
            ' added whether or not a filter was given.
            sbConsulta.Append(" AND id_tipo_organismo not in ( " & CInt(TiposOrganismos.TORTAFEN) & "," & CInt(TiposOrganismos.Notaria) & "," & CInt(TiposOrganismos.Europrofesionales) & "," & CInt(TiposOrganismos.ColegioArquitectosOtraProvincia) & ")")
            If bOrdenar Then sbConsulta.Append(" ORDER BY nombre, nif,  Id_Entidad")
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Professional search. Without TORNERA it is a UNION of person and organismo professionals,
    ''' joined through Profesionales and TIPOS_Profesionales. With TORNERA it is one Access-style
    ''' query over every entity, outer-joined to professional, architect, organismo and encargante
    ''' data. That query adds labels for type, encargante and architect number and excludes colegio
    ''' entities and entity id 10.
    ''' </summary>
    Private Sub GeneraConsultaProfesionales(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Dim sBusqueda As String
        Try

            If TORNERA = False Then


                sbConsulta.Append("SELECT DATOS_ENTIDADES_ENTIDADES.Id_Entidad as Id_Profesional, DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre as nombre, DATOS_ENTIDADES_ENTIDADES.Nif,  TIPOS_Profesionales.Descripcion as Tipo,Profesionales.Id_Colegiado,")
                sbConsulta.Append(" -1 as TipoOrganismo, DATOS_ENTIDADES_ENTIDADES.Id_Entidad, DATOS_ENTIDADES_ENTIDADES.Ultima_Modificacion_Fecha ")
                sbConsulta.Append("FROM  DATOS_ENTIDADES_ENTIDADES, DATOS_ENTIDADES_PERSONAS, TIPOS_Profesionales, ")
                sbConsulta.Append("Profesionales ")
                sbConsulta.Append("WHERE(DATOS_ENTIDADES_ENTIDADES.Id_Entidad = DATOS_ENTIDADES_PERSONAS.Id_Entidad) ")
                sbConsulta.Append("AND DATOS_ENTIDADES_ENTIDADES.Id_Entidad=Profesionales.Id_Profesional ")
                sbConsulta.Append("AND Profesionales.Id_Tipo_Profesional=TIPOS_Profesionales.Id_Tipo_Profesional ")

                If sConsulta <> "" Then
                    If sConsulta.ToLower().IndexOf("nombre") > -1 Then
                        If sConsulta.ToLower().IndexOf("like") > -1 Then
                            sbConsulta.Append("AND ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre LIKE " + sConsulta.Substring(sConsulta.ToLower().IndexOf("like") + 4))
                        Else
                            sBusqueda = sConsulta.Substring(sConsulta.IndexOf("'") - 2)
                            sbConsulta.Append("AND ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre " + sBusqueda)
                        End If
                    Else
                        sbConsulta.Append(" AND " + sConsulta)
                    End If
                End If
                sbConsulta.Append(" UNION ")
                ' In a UNION the result column names come from the first SELECT, so the alias
                ' [Tipo Agente] here surfaces as Tipo.
                sbConsulta.Append("SELECT Profesionales.Id_Profesional, DATOS_ENTIDADES_ORGANISMOS.Nombre, DATOS_ENTIDADES_ENTIDADES.Nif,  TIPOS_Profesionales.Descripcion as [Tipo Agente],Profesionales.Id_Colegiado,")
                sbConsulta.Append("DATOS_ENTIDADES_ORGANISMOS.id_tipo_organismo as TipoOrganismo, DATOS_ENTIDADES_ENTIDADES.Id_Entidad as Id_Profesional, DATOS_ENTIDADES_ENTIDADES.Ultima_Modificacion_Fecha ")
                sbConsulta.Append("FROM  DATOS_ENTIDADES_ENTIDADES, DATOS_ENTIDADES_ORGANISMOS,TIPOS_Profesionales, ")
                sbConsulta.Append("Profesionales ")
                sbConsulta.Append("WHERE(DATOS_ENTIDADES_ENTIDADES.Id_Entidad = DATOS_ENTIDADES_ORGANISMOS.Id_Entidad) ")
                sbConsulta.Append("AND DATOS_ENTIDADES_ENTIDADES.Id_Entidad=Profesionales.Id_Profesional ")
                sbConsulta.Append("AND Profesionales.Id_Tipo_Profesional=TIPOS_Profesionales.Id_Tipo_Profesional ")

                If sConsulta <> "" Then sbConsulta.Append(" AND " + sConsulta)
            Else

                ' Tipo is 'Persona' when there is no organismo name, and the organismo type
                ' description otherwise. ExclusionDeDatos reads this column to drop rows whose
                ' type mentions "banco".
                sbConsulta.Append(" SELECT datos_entidades_entidades.Id_Entidad, IIf(IsNull([datos_entidades_organismos].[nombre]),[DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' '+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2]+' , '+[DATOS_ENTIDADES_PERSONAS].[NOMBRE],[datos_entidades_organismos].[nombre]) AS nombre, datos_entidades_entidades.NIF, IIf(IsNull([datos_entidades_organismos].[nombre]),'Persona',[TIPOS_Organismos].[descripcion]) AS Tipo ")

                ' Encargante is 'Si' when the entity is an encargante. Arquitecto is 'Col .'
                ' followed by the current colegiado id when the entity is an architect. Both are
                ' empty strings otherwise.
                sbConsulta.Append(" ,IIf(IsNull(id_encargante),'','Si') AS Encargante, IIf(IsNull( ARQ_Colegiados.Id_Colegiado_Actual),'','Col .' +cstr( id_colegiado_actual)) AS Arquitecto,TIPOS_Profesionales.Descripcion as Profesional, DATOS_ENTIDADES_ENTIDADES.Ultima_Modificacion_Fecha ")
                sbConsulta.Append(" FROM ((((TIPOS_Profesionales RIGHT JOIN (Profesionales RIGHT JOIN datos_entidades_entidades ON Profesionales.Id_Profesional = datos_entidades_entidades.Id_Entidad) ON TIPOS_Profesionales.Id_Tipo_Profesional = Profesionales.Id_Tipo_Profesional) LEFT JOIN ARQ_Colegiados ON datos_entidades_entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) LEFT JOIN (datos_entidades_organismos LEFT JOIN TIPOS_Organismos ON datos_entidades_organismos.Id_Tipo_Organismo = TIPOS_Organismos.Id_Tipo_Organismo) ON datos_entidades_entidades.Id_Entidad = datos_entidades_organismos.Id_Entidad) LEFT JOIN datos_entidades_personas ON datos_entidades_entidades.Id_Entidad = datos_entidades_personas.Id_Entidad) LEFT JOIN Encargantes ON datos_entidades_entidades.Id_Entidad = Encargantes.id_Encargante ")

                If sConsulta <> "" Then
                    If sConsulta.ToLower().IndexOf("nombre") > -1 Then
                        If sConsulta.ToLower().IndexOf("like") > -1 Then
                            sbConsulta.Append("WHERE ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre LIKE " + sConsulta.Substring(sConsulta.ToLower().IndexOf("like") + 4))
                            sbConsulta.Append(" OR (( Datos_Entidades_Organismos.Nombre LIKE " + sConsulta.Substring(sConsulta.ToLower().IndexOf("like") + 4))
                        Else
                            sBusqueda = sConsulta.Substring(sConsulta.IndexOf("'") - 2)
                            sbConsulta.Append("WHERE ( (DATOS_ENTIDADES_PERSONAS.Apellido1 + ' ' + DATOS_ENTIDADES_PERSONAS.Apellido2 + ', ' +  DATOS_ENTIDADES_PERSONAS.Nombre " + sBusqueda)
                            sbConsulta.Append(" OR (( Datos_Entidades_Organismos.Nombre " + sBusqueda)
                        End If
                    Else
                        sbConsulta.Append(" WHERE " + sConsulta)
                    End If
                End If

                ' Appends the colegio exclusion as WHERE when no filter was written and as And
                ' otherwise, then excludes entity id 10.
                If TORNERA Then
                    If sConsulta <> "" Then
                        sbConsulta.Append(" And datos_entidades_entidades.id_entidad not in (select id_entidad_colegio from datos_entidades_colegios where id_entidad_colegio<>0) ")
                    Else
                        sbConsulta.Append(" where datos_entidades_entidades.id_entidad not in (select id_entidad_colegio from datos_entidades_colegios where id_entidad_colegio<>0) ")
                    End If
                    sbConsulta.Append(" And datos_entidades_entidades.id_entidad<>10 ")
                End If


            End If

            ' Profesionales has no default ordinal ordering, so when the caller gives none, this
            ' ORDER BY is what sorts the fetch; counts pass False and skip it.
            If bOrdenar Then sbConsulta.Append(" ORDER BY nif,id_profesional ")
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Sociedades search: colegiados whose entity has an organismo row, shown with NIF, name and
    ''' first registration date. It never writes ORDER BY, whatever bOrdenar is, and as a Shared
    ''' method it uses only its arguments.
    ''' </summary>
    Private Shared Sub GeneraConsultaSociedades(ByVal sConsulta As String, ByVal iIdioma As Integer, ByVal sbConsulta As System.Text.StringBuilder, ByVal bOrdenar As Boolean)
        Try
            sbConsulta.Append("SELECT arq_colegiados.id_colegiado_actual , datos_entidades_entidades.nif , datos_entidades_organismos.nombre as Nombre_Sociedad, ")
            sbConsulta.Append("arq_colegiados.fecha_primera_alta ")
            sbConsulta.Append("FROM arq_colegiados , datos_entidades_entidades")
            sbConsulta.Append(", datos_entidades_organismos ")
            sbConsulta.Append("")
            sbConsulta.Append("WHERE arq_colegiados.id_entidad = datos_entidades_entidades.id_entidad ")
            sbConsulta.Append("AND arq_colegiados.id_entidad = datos_entidades_organismos.id_entidad ")
            If sConsulta <> "" Then sbConsulta.Append("AND " + sConsulta)
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Registro search: only the latest revision of each record (EsUltimaRevision=1), with group
    ''' names in the requested language and the document type outer-joined, so records without a
    ''' type still appear.
    ''' </summary>
    Private Sub GeneraConsultaRegistro( _
            ByVal sConsulta As String, _
            ByVal iIdioma As Integer, _
            ByVal sbConsulta As System.Text.StringBuilder, _
            ByVal bOrdenar As Boolean, ByVal iIdDelegacion As Integer)
        Try
            sbConsulta.Append("SELECT ")
            sbConsulta.Append("Id_Registro,TIPOS_SECRE_Registro_Grupos_Idiomas.Nombre AS Grupo_Registro,Codigo_Registro,Revision,Fecha,TIPOS_SECRE_Documentos.Descripcion as Tipo_Documento,Procedencia_Destino,Remitente_Destinatario,Extracto,Contesta,Remitente_Destinatario_Interno ")
            sbConsulta.Append("FROM ")
            sbConsulta.Append(" TIPOS_SECRE_Registro_Grupos_Idiomas INNER JOIN ")
            sbConsulta.Append(" SECRE_registro ON TIPOS_SECRE_Registro_Grupos_Idiomas.Id_Registro_Grupo = SECRE_registro.Id_Registro_Grupo LEFT OUTER JOIN ")
            sbConsulta.Append(" TIPOS_SECRE_Documentos ON SECRE_registro.Id_Tipo_Documento = TIPOS_SECRE_Documentos.Id_Tipo_Documento ")
            sbConsulta.Append(" WHERE ")
            sbConsulta.Append(" TIPOS_SECRE_Registro_Grupos_Idiomas.id_idioma= " & iIdioma.ToString & " ")
            sbConsulta.Append(" And EsUltimaRevision=1 ")

            If sConsulta <> "" Then sbConsulta.Append(" AND " + sConsulta)
            ' The delegation filter applies to any value of 0 or more, so the -1 passed by the
            ' overloads is the only value that skips it.
            If iIdDelegacion >= 0 Then
                sbConsulta.Append(" AND id_delegacion = ")
                sbConsulta.Append(iIdDelegacion)
                sbConsulta.Append("")
            End If

            If bOrdenar Then sbConsulta.Append(" ORDER BY Codigo_Registro")
        Catch m_ex As LogSavedException
            Throw m_ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Expands placeholders of the form Expedientes_Atributos_$&lt;tipo&gt; &lt;condition&gt;) into
    ''' IN subqueries over Expedientes_Atributos. Example: "(Expedientes_Atributos_$7 = 'S')" gives
    ''' sTipo "7" and sValor "= 'S'", and the placeholder becomes " Expedientes.Id_Expediente IN (
    ''' Select ... Id_Atributo=&lt;ObraOficial&gt; AND Expedientes_Atributos.Valor = 'S' )". sTipo
    ''' only locates the text; the attribute id written is always ObraOficial.
    ''' </summary>
    Private Function ReemplazoExpedientes(ByVal sConsulta As String) As String
        Dim sbExpedientes_Atributos As Text.StringBuilder
        Dim sValor As String
        Dim sTipo As String

        Try
            sbExpedientes_Atributos = New Text.StringBuilder(200)
            Dim iNumeroIteraciones As Integer
            iNumeroIteraciones = 0

            ' Loops while a "$" remains after the first character. If Replace changes nothing, for
            ' instance because the "$" is not preceded by Expedientes_Atributos_, the loop exits
            ' instead of repeating forever. sValor stops at the first ")", so a condition
            ' containing ")" is cut there.
            Do While sConsulta.IndexOf("$") > 0
                sTipo = ObtenStringEntre(sConsulta, "$", " ")

                sValor = ObtenStringEntre(sConsulta.Substring(sConsulta.IndexOf("$")), " ", ")")
                iNumeroIteraciones += 1

                ' The builder is emptied on each pass so only the current placeholder's subquery
                ' is used.
                sbExpedientes_Atributos.Remove(0, sbExpedientes_Atributos.Length)
                sbExpedientes_Atributos.Append(CreaConsultaReemplazoExpedientes_Atributos(ETiposExpedientesAtributos.ObraOficial, sValor))
                Dim sAnteriorExp As String = sConsulta
                ' The text to replace is rebuilt from the prefix, the trimmed tipo, one space and
                ' the condition. A placeholder written with two spaces before the condition
                ' therefore does not match, and the loop ends.
                sConsulta = sConsulta.Replace("Expedientes_Atributos_$" & Trim(sTipo) & " " & sValor, sbExpedientes_Atributos.ToString)
                If sConsulta = sAnteriorExp Then Exit Do

            Loop

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbExpedientes_Atributos = Nothing
        End Try

        Return sConsulta
    End Function

    ''' <summary>
    ''' Builds the IN subquery for one attribute id, with the condition text appended as given right
    ''' after Valor.
    ''' </summary>
    Private Function CreaConsultaReemplazoExpedientes_Atributos(ByVal ETipo As ETiposExpedientesAtributos, ByVal sValor As String) As String
        Dim sbConsulta As Text.StringBuilder
        Try
            sbConsulta = New Text.StringBuilder(200)
            sbConsulta.Remove(0, sbConsulta.Length)
            sbConsulta.Append(" Expedientes.Id_Expediente IN ( Select ")
            sbConsulta.Append(" Expedientes.Id_Expediente FROM Expedientes INNER JOIN")
            sbConsulta.Append(" Expedientes_Atributos ON Expedientes.Id_Expediente = Expedientes_Atributos.Id_Expediente")
            sbConsulta.Append("  where Expedientes_Atributos.Id_Atributo=")
            sbConsulta.Append(CType(ETipo, Integer))
            sbConsulta.Append(" AND Expedientes_Atributos.Valor ")
            sbConsulta.Append(sValor)
            sbConsulta.Append(" )")
            Return sbConsulta.ToString()

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbConsulta = Nothing
        End Try

    End Function
    ''' <summary>
    ''' ARQ counterpart: matches current colegiado ids that have an attribute of the given ambito
    ''' and subtype whose Valor satisfies the condition text.
    ''' </summary>
    Private Function CreaConsultaReemplazoARQ_Atributos(ByVal ETipoAmbito As AmbitosAtributosColegiados, ByVal ESubTipo As Integer, ByVal sValor As String) As String
        Dim sbConsulta As Text.StringBuilder
        Try
            sbConsulta = New Text.StringBuilder(300)

            sbConsulta.Append(" ARQ_Colegiados.Id_Colegiado_Actual IN ( Select ")
            sbConsulta.Append(" ARQ_Colegiados.Id_Colegiado_Actual FROM ARQ_Colegiados INNER JOIN")
            sbConsulta.Append(" ARQ_Atributos ON ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Atributos.Id_Colegiado")
            sbConsulta.Append(" WHERE ARQ_Atributos.Id_Ambito = ")
            sbConsulta.Append(CType(ETipoAmbito, Integer))
            sbConsulta.Append(" AND ARQ_Atributos.Id_Atributo= ")
            sbConsulta.Append(ESubTipo)
            sbConsulta.Append(" AND ARQ_Atributos.Valor ")
            sbConsulta.Append(sValor)
            sbConsulta.Append(" )")

            Return sbConsulta.ToString()

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbConsulta = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Same placeholder expansion for architects, using the prefix ARQ_Atributos_$. Every
    ''' placeholder becomes a test on the CorreoElectronico attribute of the DatosPublicosWeb
    ''' ambito, whatever tipo it names; the loop exits on the same two conditions as
    ''' ReemplazoExpedientes.
    ''' </summary>
    Private Function ReemplazoArquitectos(ByVal sConsulta As String) As String
        Dim sbArquitectos_Atributos As Text.StringBuilder
        Dim sValor As String
        Dim sTipo As String


        Try
            sbArquitectos_Atributos = New Text.StringBuilder(300)
            Dim iNumeroIteraciones As Integer
            iNumeroIteraciones = 0

            Do While sConsulta.IndexOf("$") > 0
                sTipo = ObtenStringEntre(sConsulta, "$", " ")

                sValor = ObtenStringEntre(sConsulta.Substring(sConsulta.IndexOf("$")), " ", ")")
                iNumeroIteraciones += 1

                sbArquitectos_Atributos.Remove(0, sbArquitectos_Atributos.Length)
                sbArquitectos_Atributos.Append(CreaConsultaReemplazoARQ_Atributos(AmbitosAtributosColegiados.DatosPublicosWeb, CType(TiposDatosPublicosWeb.CorreoElectronico, Integer), sValor))
                Dim sAnteriorArq As String = sConsulta
                sConsulta = sConsulta.Replace("ARQ_Atributos_$" & Trim(sTipo) & " " & sValor, sbArquitectos_Atributos.ToString)
                If sConsulta = sAnteriorArq Then Exit Do

            Loop

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbArquitectos_Atributos = Nothing
        End Try

        Return sConsulta
    End Function

    ''' <summary>
    ''' Returns the text after the first occurrence of sCharInicial up to the next sCharFinal, or to
    ''' the end when sCharFinal is absent. Example: ("nombre like 'gar%' and x", "nombre like ",
    ''' "%'") starts at 0+12, leaving "'gar%' and x", then cuts at index 4 to "'gar". If
    ''' sCharInicial is missing, IndexOf gives -1 and the scan starts at its length minus one; a
    ''' shorter string makes Substring throw.
    ''' </summary>
    Private Function ObtenStringEntre(ByVal sConsulta As String, ByVal sCharInicial As String, ByVal sCharFinal As String) As String
        Dim sbArrayStrings() As Text.StringBuilder
        Dim sResultado As String
        Dim iPosIni As Integer
        Dim iPosFin As Integer

        Try
            iPosIni = sConsulta.IndexOf(sCharInicial) + sCharInicial.Length()
            sResultado = sConsulta.Substring(iPosIni)
            iPosFin = sResultado.IndexOf(sCharFinal)
            If Not iPosFin = -1 Then
                sResultado = sResultado.Substring(0, iPosFin)
            End If

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

        Return sResultado
    End Function

    ''' <summary>
    ''' True only for a non-Nothing name made entirely of word characters (letters, digits,
    ''' underscore), so dots, spaces, brackets and quotes are rejected. Example: "Tipos_Ejemplo"
    ''' passes, while "Tipos.Ejemplo" and "dbo.Tipos" fail.
    ''' </summary>
    Private Function EsIdentificadorValido(ByVal sNombre As String) As Boolean
        Return Not sNombre Is Nothing AndAlso System.Text.RegularExpressions.Regex.IsMatch(sNombre, "^\w+$")
    End Function

#End Region
#End Region

End Class

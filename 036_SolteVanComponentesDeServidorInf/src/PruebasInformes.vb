' Query methods over DBCentral that each return a DataSet: permissions, functionalities for a
' language, documents, entities, colegiados by delegation or status, their minutas, economic
' concepts and projects, and per-delegation entry documents and payment summaries. Each method
' gets a command, either from literal SQL or from a dbCmdSelect builder, fills a new DataSet under
' a fixed table name, and disposes the command in Finally. DameColegiadoProyectos and
' DameColegiadoProyectosITEs run two commands in turn into the same DataSet. Errors follow the
' same rule everywhere: LogSavedException passes through, and anything else is logged and replaced
' by a new LogSavedException.
#Region "Imports"

Imports System.Text
Imports System.Data.SqlClient

Imports Generic.DatosParaSQL
Imports Generic.Databases
Imports Generic.Log

#End Region

''' <summary>
''' Unlike Informes, this class does not derive from MarshalByRefObject, so it cannot be reached
''' through a remoting proxy.
''' </summary>
Public Class PruebasInformes

    Public Function GetPermisos() As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' Reads every row and column of SEG_Permisos with no filter into table Permisos.
            dbCmd = Database.Item("DBCentral").NewCommand("Select * from SEG_Permisos")
            GetPermisos = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, GetPermisos, "Permisos")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The check covers the case where NewCommand threw and dbCmd was never assigned.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function

    Public Function GetFuncionalidades(ByVal iId_Idioma As Integer) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' The language id is appended as text, so iId_Idioma = 3 gives "... where
            ' Id_Idioma=3"; being an Integer, it always renders as a plain number.
            dbCmd = Database.Item("DBCentral").NewCommand("Select * from TIPOS_SEG_Funcionalidades_Idiomas where Id_Idioma=" & iId_Idioma)
            GetFuncionalidades = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, GetFuncionalidades, "Funcionalidades")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try        
    End Function

    Public Function GetDocumentos(ByVal iTopQuery As Integer) As DataSet
        Dim dbCmd As IDbCommand = Nothing
        Dim sSQL As String

        Try
            ' With iTopQuery = 50 the text is "Select top 50 * from documentos". Zero returns an
            ' empty table, and a negative value makes the SQL invalid, which ends as a
            ' LogSavedException.
            sSQL = "Select top " & iTopQuery & " * from documentos"
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL)
            GetDocumentos = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, GetDocumentos, "Documentos")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function

    Public Function GetEntidades() As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' No filter: every row of datos_entidades_entidades goes into table Entidades.
            dbCmd = Database.Item("DBCentral").NewCommand("Select * from datos_entidades_entidades")
            GetEntidades = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, GetEntidades, "Entidades")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function

    Public Function DameArquitectosPorDelegacion() As DataSet
        Dim dbCmd As IDbCommand = Nothing
        
        Try
            ' The builder hands over ownership of the command; this method disposes it in Finally.
            dbCmd = dbCmdSelectColegiadosConDelegacionesTipoYGestionCobro()
            DameArquitectosPorDelegacion = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameArquitectosPorDelegacion, "Colegiados")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function

    Public Function DameArquitectosActivos() As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' The result table is named Colegiados, the same name DameArquitectosPorDelegacion
            ' uses.
            dbCmd = dbCmdSelectColegiadosActivos()
            DameArquitectosActivos = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameArquitectosActivos, "Colegiados")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function

    Public Function DameMinutasColegiado(ByVal iIdColegiado As Integer) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            dbCmd = dbCmdSelectMinutasColegiado(iIdColegiado)
            DameMinutasColegiado = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameMinutasColegiado, "Minutas")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function

    Public Function DameMinutasCobradas(ByVal dtFechaIni As Date, ByVal dtFechaFin As Date, ByVal iIdDelegacion As Integer) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' The delegation id goes to the builder first, ahead of the dates, unlike this
            ' method's parameter order.
            dbCmd = dbCmdSelectMinutasCobradas(iIdDelegacion, dtFechaIni, dtFechaFin)
            DameMinutasCobradas = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameMinutasCobradas, "MinutasCobradas")


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function

    Public Function DameConceptosColegiado(ByVal iIdColegiado As Integer, ByVal dtfechadesde As Date, ByVal dtfechahasta As Date) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' The colegiado id and both dates go to the builder unchanged; the result table is
            ' DatosEconomicosColegiado.
            dbCmd = dbCmdSelectConceptosColegiado(iIdColegiado, dtfechadesde, dtfechahasta)
            DameConceptosColegiado = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameConceptosColegiado, "DatosEconomicosColegiado")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function

    Public Function DameColegiadosActivosDelegacion(ByVal sDelegacionCod As String) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' Delegation is identified here by its code string, not by a numeric id as in the
            ' minutas methods.
            dbCmd = dbCmdSelectColegiadosActivosDelegacion(sDelegacionCod)
            DameColegiadosActivosDelegacion = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameColegiadosActivosDelegacion, "ColegiadosDelegacion")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function

    Public Function DameColegiadoProyectos(ByVal iIdColegiado As Integer, _
                                           ByVal dtFechaEntradaIni As Date, _
                                           ByVal dtFechaFinalFin As Date) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' Fills ColegiadoProyectos first; the Colegiado table is then added to the same
            ' DataSet, so callers get both tables from one call.
            dbCmd = dbCmdSelectColegiadoProyectos(iIdColegiado, dtFechaEntradaIni, dtFechaFinalFin)
            DameColegiadoProyectos = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameColegiadoProyectos, "ColegiadoProyectos")
            ' The first command is disposed here; dbCmd then points to the second command, which
            ' is disposed in Finally.
            dbCmd.Dispose()
            dbCmd = dbCmdSelectColegiado(iIdColegiado)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameColegiadoProyectos, "Colegiado")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function
    Public Function DameColegiadoProyectosITEs(ByVal iIdColegiado As Integer, _
                                                  ByVal dtFechaEntradaIni As Date, _
                                                  ByVal dtFechaFinalFin As Date) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' Same flow as DameColegiadoProyectos, except that the builder also receives the title
            ' list "71,101" as one comma-separated string.
            dbCmd = dbCmdSelectColegiadoProyectosSegunTitulo(iIdColegiado, dtFechaEntradaIni, dtFechaFinalFin, "71,101")
            DameColegiadoProyectosITEs = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameColegiadoProyectosITEs, "ColegiadoProyectos")
            ' The first command is disposed before dbCmd is reassigned, otherwise it would never
            ' be disposed; the second is left for Finally.
            dbCmd.Dispose()
            dbCmd = dbCmdSelectColegiado(iIdColegiado)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameColegiadoProyectosITEs, "Colegiado")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function
    Public Function DameMinutasEntreFechas(ByVal iIdDelegacion As Integer, _
                                           ByVal dtFechaDesde As Date, _
                                           ByVal dtFechaHasta As Date) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' The result table is MinutasCobradasEntreFechas, distinct from DameMinutasCobradas's
            ' MinutasCobradas even though both take a delegation and two dates.
            dbCmd = dbCmdSelectMinutasCobradasEntreFechas(iIdDelegacion, dtFechaDesde, dtFechaHasta)
            DameMinutasEntreFechas = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameMinutasEntreFechas, "MinutasCobradasEntreFechas")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function

    Public Function DameDocumentosEntradaDelegacion(ByVal sCodigoDel As String, _
                                                    ByVal dtFechaDesde As Date, _
                                                    ByVal dtFechaHasta As Date) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' The delegation code and date range pass straight to the builder; the rows land in
            ' table DocumentosdeEntrada.
            dbCmd = dbCmdSelectDocumentosdeEntrada(sCodigoDel, dtFechaDesde, dtFechaHasta)
            DameDocumentosEntradaDelegacion = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameDocumentosEntradaDelegacion, "DocumentosdeEntrada")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try        
    End Function

    Public Function DameResumenTemporaldeCobros(ByVal iIdDelegacion As Integer, _
                                                ByVal dtFechaDesde As Date, _
                                                ByVal dtFechaHasta As Date) As DataSet
        Dim dbCmd As IDbCommand = Nothing

        Try
            ' The summary comes from the builder for the daily payment journal; its rows fill
            ' table DiarioCobros.
            dbCmd = dbCmdSelectDiarioDeCobros(iIdDelegacion, dtFechaDesde, dtFechaHasta)
            DameResumenTemporaldeCobros = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DameResumenTemporaldeCobros, "DiarioCobros")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            dbCmd = Nothing
        End Try
    End Function

#Region "Funciones privadas"

    ''' <summary>
    ''' Builds, but does not run, a query listing colegiados with their type, payment management,
    ''' delegation name and delegation code. The caller owns the returned command and must dispose
    ''' it.
    ''' </summary>
    Private Function dbCmdSelectColegiadosConDelegacionesTipoYGestionCobro() As IDbCommand
        Dim dbCmdSelect As IDbCommand = Nothing
        Dim sbSelect As StringBuilder

        Try
            ' 1034 is only the starting capacity; StringBuilder grows if the text is longer.
            sbSelect = New StringBuilder(1034)
            sbSelect.Append("SELECT arq_colegiados.id_colegiado_actual AS codigocolegiado , tipos_arq_colegiados.descripcion ")
            sbSelect.Append("AS tipodecolegiado , datos_entidades_organismos.nombre ")
            sbSelect.Append("AS delegacion , tipos_gestion_cobro.descripcion AS gestioncobro , ")
            sbSelect.Append("datos_entidades_colegios_delegaciones.codigo_delegacion ")
            sbSelect.Append("AS codigodelegacion ")
            ' There is no WHERE clause, so every colegiado that survives all four inner joins is
            ' returned. One missing type, payment management, delegation or organism row drops
            ' that colegiado from the result.
            sbSelect.Append("FROM arq_colegiados ")
            sbSelect.Append("INNER JOIN tipos_arq_colegiados ON arq_colegiados.id_tipo_colegiado ")
            sbSelect.Append("= tipos_arq_colegiados.id_tipo_colegiado ")
            sbSelect.Append("INNER JOIN tipos_gestion_cobro ON arq_colegiados.id_gestion_cobro ")
            sbSelect.Append("= tipos_gestion_cobro.id_gestion_cobro ")
            sbSelect.Append("INNER JOIN datos_entidades_colegios_delegaciones ")
            ' The delegation comes from the colegiado's last residence, id_ultima_residencia, not
            ' from any other delegation field.
            sbSelect.Append("ON arq_colegiados.id_ultima_residencia = datos_entidades_colegios_delegaciones.id_entidad_delegacion ")
            ' The delegation's name comes from datos_entidades_organismos, matched on the
            ' delegation's entity id.
            sbSelect.Append("INNER JOIN datos_entidades_organismos ON ")
            sbSelect.Append("datos_entidades_colegios_delegaciones.id_entidad_delegacion ")
            sbSelect.Append("= datos_entidades_organismos.id_entidad ")

            ' Each Append ends with a space so the concatenated fragments stay separate SQL
            ' tokens.
            dbCmdSelect = Database.Item("DBCentral").NewCommand(sbSelect.ToString)

            Return dbCmdSelect

        Catch ex As Exception
            ' The command is released before logging so a failure after its creation does not
            ' leave it undisposed.
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Only the builder reference is cleared; the command itself has already been returned
            ' to the caller.
            sbSelect = Nothing
        End Try
    End Function

#End Region
End Class

Option Explicit On

Imports System.Data.SqlClient
Imports Generic
Imports Generic.Databases
Imports Generic.Log.Server
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad.AutorizacionDatos
Imports SolteVan.EvlaRex.Seguridad.Usuarios
Imports SolteVan.EvlaRex.Validacion
Imports SolteVan.EvlaRex.Proxy.TortafenDBCentral
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.TortafenUtils
Imports System.Text
Imports SolteVan.EvlaRex.Gestor
Imports Generic.UtilityForms
Imports Generic.DataManager
Imports Generic.TableType
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Data.OleDb
Imports SolteVan.EvlaRex.Enumeraciones
Imports SolteVan.EvlaRex.Validacion.Objetos_Relacionados

Public Partial Class EnviarRecibir
    Implements IDisposable

#Region " Autorizaciones "

    ''' <summary>
    ''' Función que coge las tablas de los nuevos encargantes añadidos al arquitecto por la sincronización de Areas
    ''' y las añade a las tablas que hay que pasarla por el servidor
    ''' </summary>
    Private Sub CogerDatosEncargantesNuevos(ByVal dSetDatosGestion As DataSet, ByVal dSetActualizado As DataSet)
        Dim iDataRow As IDbCommand = Nothing
        Try

            Dim sWhere As StringBuilder = New StringBuilder()
            Dim drEntidad As DataRow
            For Each drEntidad In dSetActualizado.Tables("DATOS_ENTIDADES_Entidades").Rows()
                If sWhere.Length > 0 Then
                    sWhere.Append(",")
                End If
                ' Gives a comma list such as "12,15,20" of the new entity ids.
                sWhere.Append(drEntidad("id_nuevo"))
            Next

            ' "-1" replaces an empty id list, so the query always receives at least one id. Each
            ' data table is loaded first, then its link table, which is requested with an empty
            ' data table and key.
            iDataRow = Consultas.dbCmdSelectDatosEncargantesNuevos("DATOS_ENTIDADES_MAIL", "DATOS_ENTIDADES_ENTIDADES_MAIL", "ID_MAIL", IIf(sWhere.ToString() = "", "-1", sWhere.ToString()))
            Database("DBCentral").GetDataSetFromQuery(iDataRow, dSetDatosGestion, "DATOS_ENTIDADES_MAIL")

            iDataRow.Dispose()
            iDataRow = Consultas.dbCmdSelectDatosEncargantesNuevos("", "DATOS_ENTIDADES_ENTIDADES_MAIL", "", IIf(sWhere.ToString() = "", "-1", sWhere.ToString()))
            Database("DBCentral").GetDataSetFromQuery(iDataRow, dSetDatosGestion, "DATOS_ENTIDADES_ENTIDADES_MAIL")


            iDataRow.Dispose()
            iDataRow = Consultas.dbCmdSelectDatosEncargantesNuevos("DATOS_ENTIDADES_TELEFONOS", "DATOS_ENTIDADES_ENTIDADES_TELEFONOS", "ID_TELEFONO", IIf(sWhere.ToString() = "", "-1", sWhere.ToString()))
            Database("DBCentral").GetDataSetFromQuery(iDataRow, dSetDatosGestion, "DATOS_ENTIDADES_TELEFONOS")

            iDataRow.Dispose()
            iDataRow = Consultas.dbCmdSelectDatosEncargantesNuevos("", "DATOS_ENTIDADES_ENTIDADES_TELEFONOS", "", IIf(sWhere.ToString() = "", "-1", sWhere.ToString()))
            Database("DBCentral").GetDataSetFromQuery(iDataRow, dSetDatosGestion, "DATOS_ENTIDADES_ENTIDADES_TELEFONOS")


            iDataRow.Dispose()
            iDataRow = Consultas.dbCmdSelectDatosEncargantesNuevos("DATOS_DOMICILIOS", "DATOS_OBJETOS_DOMICILIOS", "ID_DOMICILIO", IIf(sWhere.ToString() = "", "-1", sWhere.ToString()))
            Database("DBCentral").GetDataSetFromQuery(iDataRow, dSetDatosGestion, "DATOS_DOMICILIOS")

            iDataRow.Dispose()
            iDataRow = Consultas.dbCmdSelectDatosEncargantesNuevos("", "DATOS_OBJETOS_DOMICILIOS", "", IIf(sWhere.ToString() = "", "-1", sWhere.ToString()))
            Database("DBCentral").GetDataSetFromQuery(iDataRow, dSetDatosGestion, "DATOS_OBJETOS_DOMICILIOS")

        Catch exLog As Log.LogSavedException
            ' An exception that is already logged is passed on unchanged, so it is not written to
            ' the log twice.
            Throw exLog
        Catch exc As Exception
            ' Any other exception is logged here and replaced by LogSavedException, so callers
            ' only need to handle that type.
            SaveErrorInLogFile(exc)
            Throw New Log.LogSavedException()
        Finally
            If iDataRow IsNot Nothing Then iDataRow.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Añade a los dataset de sociedades, las sociedades de los autorizados y 
    ''' elimina las sociedades de los autorizados que no tengan permiso.
    ''' Metemos las sociedades de los autorizados por que los arquitectos del sistema 
    ''' anterior permitían meter documentos en los expedientes de sus sociedades y los 
    ''' arquitectos del sistema anterior a veces no sabían que documentos eran los de sus 
    ''' sociedades por este motivo les enviamos todos los documentos a todos los arquitectos
    ''' que tienen de autorizados a un color o a una sociedad, ellos deciden si quieren entrar
    ''' en el documento de la sociedad, pero como les han rellenado sus autorizados les bajamos 
    ''' siempre todos los documentos.
    ''' </summary>
    Private Function ComprobarArqAutorizados(ByVal dSetAutorizados As DataSet, ByVal dSetDatosGestion As DataSet) As DateTime
        Try
            ' Built as OR'ed blocks, e.g. autorizados 5 and 7 give "( $COLUMNA_PK = 5 )  OR (
            ' $COLUMNA_PK = 7 ) ". With no rows in Autorizados it stays an empty string.
            Dim sWhere As New StringBuilder
            Dim oArquitecto As New Arquitecto()
            Dim drAutorizado As DataRow
            ' This is never reassigned, so it stays DateTime.MinValue. AniadirFiltroWhere
            ' therefore adds no date condition, and the function returns DateTime.MinValue.
            Dim dtFecha As DateTime = New DateTime
            Dim iIdColegiado As Integer

            'Coge todos los autorizados mirando los arquitectos y almacena en el dataset las diferentes tablas a rellenar
            For Each drAutorizado In dSetAutorizados.Tables("Autorizados").Rows()
                'por agilidad y para reducir las querys del where, se saca una sola consulta con un bloque entero
                If sWhere.Length <> 0 Then
                    sWhere.Append(" OR ")
                End If
                ' CInt throws on DBNull. That exception is logged and surfaces as
                ' LogSavedException.
                iIdColegiado = CInt(drAutorizado("Id_Colegiado"))

                Call AniadirFiltroWhere(sWhere, iIdColegiado, TABLA_PEDIDA, dtFecha)

                'Cogemos las sociedades del arquitecto
                Dim dtSociedades As DataTable = oArquitecto.GetSociedadesDeColegiado(iIdColegiado)
                If dtSociedades.Rows.Count > 0 Then
                    Dim drSociedad As DataRow
                    For Each drSociedad In dtSociedades.Rows()
                        'Recorremos las sociedades del arquitecto y rellenamos esas tablas sin comprobar si el autorizado tiene permiso a la sociedad
                        If sWhere.Length <> 0 Then
                            sWhere.Append(" OR ")
                        End If
                        ' The column name carries the table prefix exactly as
                        ' GetSociedadesDeColegiado returns it. A firm shared by several
                        ' autorizados is added once per autorizado, so OR blocks can repeat.
                        iIdColegiado = CInt(drSociedad("arq_colegiados.Id_Colegiado"))
                        Call AniadirFiltroWhere(sWhere, iIdColegiado, TABLA_PEDIDA, dtFecha)
                    Next
                End If
            Next

            ' Both table arrays must be filled before this call. A Nothing array fails on Length
            ' and ends up as a logged LogSavedException.
            For i As Integer = 0 To m_oTablasArqAutorizadosDocumentosExpediente.Length - 1
                Call ComprobarUnaTablaExpedienteDocumento(m_oTablasArqAutorizadosDocumentosExpediente(i), sWhere.ToString(), dSetDatosGestion, True)
            Next

            For i As Integer = 0 To m_oTablasArqAutorizadosExpediente.Length - 1
                Call ComprobarUnaTablaExpedienteDocumento(m_oTablasArqAutorizadosExpediente(i), sWhere.ToString(), dSetDatosGestion, False)
            Next

            'Coge los archivos de los documentos
            Call ComprobarTablaArchivos(sWhere.ToString, dSetDatosGestion)
            Return dtFecha
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Esta función coge el ID de la entidad de un colegiado.
    ''' </summary>
    ''' <returns>Integer</returns>
    Private Function ObtenerIdEntidadDeColegiado(ByVal iIdColegiado As Integer) As Integer
        Dim dbComando As IDbCommand = Nothing

        Try
            dbComando = ComponentesDeServidor.Consultas.dbCmdSelectIdEntidadDeColegiado(iIdColegiado)
            ' CInt turns a Nothing scalar into 0, but throws on DBNull.
            Return CInt(Database("DBCentral").GetScalarFromQuery(dbComando))
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            SaveErrorInLogFile(exc)
            Throw New Log.LogSavedException()
        Finally
            If dbComando IsNot Nothing Then dbComando.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Añade el filtro al where a pasar a la query del select
    ''' </summary>
    Private Sub AniadirFiltroWhere(ByVal sWhere As StringBuilder, ByVal iId As Integer, ByVal sTableName As String, ByVal dtFecha As DateTime)
        Try
            ' The table name stays as the TABLA_PEDIDA placeholder, so the date column is resolved
            ' per table later. Example: "( $COLUMNA_PK = 42 AND
            ' $TABLA_PEDIDA.Ultima_Modificacion_Fecha > <literal> ) ".
            sWhere.Append("( " & COLUMNA_PK & " = " & iId)

            If dtFecha <> DateTime.MinValue Then
                ' The literal comes from DBCentral's QueryLiteral, so the date format matches the
                ' database being queried.
                sWhere.Append(" AND " & sTableName & ".Ultima_Modificacion_Fecha > " & Database("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            End If

            sWhere.Append(" ) ")

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            SaveErrorInLogFile(exc)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Esta función se encarga de traer de la central la tabla de Archivos
    ''' </summary>
    ''' <param name="sWhere">Contiene las restricciones de fecha y de colegiados de la consulta que hay que realizar</param>
    ''' <param name="dSetDatosGestion">Contiene los valores extraidos de las consultas</param>
    Private Sub ComprobarTablaArchivos(ByVal sWhere As String, ByVal dSetDatosGestion As DataSet)
        Dim dbComando As IDbCommand = Nothing

        Try
            sWhere = sWhere.Replace(COLUMNA_PK, "Dc.Id_Colegiado")
            sWhere = sWhere.Replace(TABLA_PEDIDA, "Archivos")
            dbComando = Consultas.dbCmdSelectArchivosDocumentoFechaModificacion(sWhere)
            Database("DBCentral").GetDataSetFromQuery(dbComando, dSetDatosGestion, "Archivos")
            ' The key is set after the fill. Duplicate Id_Archivo values make this assignment
            ' throw, which is logged.
            dSetDatosGestion.Tables("Archivos").PrimaryKey = New DataColumn() {dSetDatosGestion.Tables("Archivos").Columns("Id_Archivo")}
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            SaveErrorInLogFile(exc)
            Throw New Log.LogSavedException
        Finally
            If Not dbComando Is Nothing Then dbComando.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Esta función se encarga de traer de la central la tabla de documentos. También hay que traerse la tabla
    ''' de los archivos relacionados con los documentos.
    ''' </summary>
    ''' <param name="sWhere">Contiene las restricciones de fecha y de colegiados de la consulta que hay que realizar</param>
    ''' <param name="dSetDatosGestion">Contiene los valores extraidos de las consultas</param>
    Private Sub ComprobarUnaTablaExpedienteDocumento(ByVal oTabla As ComponentesDeServidor.Sincronizacion.TablaSincronizar, ByVal sWhere As String, ByVal dSetDatosGestion As DataSet, ByVal bTablasDocumentos As Boolean)
        Dim dbComando As IDbCommand = Nothing

        Try
            Dim sWhereTabla As String = sWhere.Replace(COLUMNA_PK, "Dc.Id_Colegiado")
            sWhereTabla = sWhereTabla.Replace(TABLA_PEDIDA, oTabla.TableName)

            ' Names are compared in lower case, so the casing in TablaSincronizar does not matter.
            ' The specific names are checked before bTablasDocumentos, so "carpetas" always uses
            ' dbCmdSelectDatosExpedientes, whichever list it comes from.
            If oTabla.TableName.ToLower() = "datos_objetos_domicilios" Then
                dbComando = MejoraConsultas.m_dbCmdSelectDomiciliosPorExpedientes(oTabla.TableName, "Id_Objeto_Con_Domicilio", sWhereTabla)
            ElseIf oTabla.TableName.ToLower() = "expedientes" Then
                dbComando = MejoraConsultas.m_dbCmdSelectExpedientesConDocumentosColegiados(sWhereTabla)
            ElseIf oTabla.TableName.ToLower() = "incidencias_documentos" Then
                dbComando = MejoraConsultas.m_dbCmdSelectIncidenciasDocumentos(sWhereTabla)
            ElseIf oTabla.TableName.ToLower() = "carpetas" Then
                dbComando = Consultas.dbCmdSelectDatosExpedientes(oTabla.TableName, sWhereTabla)
            ElseIf oTabla.TableName.ToLower() = "conceptos_economicos" OrElse oTabla.TableName.ToLower() = "conceptos_economicos_visado" Then
                dbComando = MejoraConsultas.m_dbCmdSelectDocumentosConceptosEconomicos(oTabla.TableName, sWhereTabla)
            ElseIf oTabla.TableName.ToLower() = "minutas" Then
                dbComando = MejoraConsultas.m_dbCmdSelectDocumentosMinutas(oTabla.TableName, sWhereTabla)
            ElseIf oTabla.TableName.ToLower() = "documentos_colegiados_sociedades" Then
                ' Built from the raw sWhere rather than sWhereTabla, so the colegiado ids are
                ' matched against this table's Id_Colegiado_Sociedad and not Dc.Id_Colegiado.
                dbComando = MejoraConsultas.m_dbCmdSelectDocumentosColegiadosSociedades(sWhere.Replace(COLUMNA_PK, oTabla.TableName.ToLower() & ".Id_Colegiado_Sociedad"))
            ElseIf bTablasDocumentos = True Then ' Tabla Documentos o derivadas
                dbComando = Consultas.dbCmdSelectDocumentosExpedientes(oTabla.TableName, sWhereTabla)
            Else
                dbComando = Consultas.dbCmdSelectDatosExpedientes(oTabla.TableName, sWhereTabla)
            End If

            ' If no command was built, the table is neither filled nor keyed.
            If Not dbComando Is Nothing Then
                Database("DBCentral").GetDataSetFromQuery(dbComando, dSetDatosGestion, oTabla.TableName)

                ' Key columns follow the order of oTabla.ColumnPK. The key is set after the fill,
                ' so rows that repeat a key make the assignment throw.
                Dim oColumnsPK(oTabla.ColumnPK.Length - 1) As DataColumn
                For i As Integer = 0 To oTabla.ColumnPK.Length - 1
                    oColumnsPK(i) = dSetDatosGestion.Tables(oTabla.TableName).Columns(oTabla.ColumnPK(i))
                Next
                dSetDatosGestion.Tables(oTabla.TableName).PrimaryKey = oColumnsPK
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            SaveErrorInLogFile(exc)
            Throw New Log.LogSavedException
        Finally
            If Not dbComando Is Nothing Then dbComando.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Esta función se encarga de traer de la central la tabla de Expedientes_Documentos
    ''' </summary>
    ''' <param name="sWhere">Contiene las restricciones de fecha y de colegiados de la consulta que hay que realizar</param>
    ''' <param name="dSetDatosGestion">Contiene los valores extraidos de las consultas</param>
    Private Sub ComprobarTablaEstadosDocumentos(ByVal sWhere As String, ByVal dSetDatosGestion As DataSet)
        Dim dbComando As IDbCommand = Nothing

        Try
            sWhere = sWhere.Replace(COLUMNA_PK, "Dc.Id_Colegiado")
            sWhere = sWhere.Replace(TABLA_PEDIDA, "Estados_Documentos")
            dbComando = MejoraConsultas.m_dbCmdSelectEstadoDocumentoFechaModificacionCS(sWhere)
            Database("DBCentral").GetDataSetFromQuery(dbComando, dSetDatosGestion, "Estados_Documentos")
            ' A row is unique only on these three columns together. A repeated triple makes this
            ' assignment throw, and the error is logged.
            dSetDatosGestion.Tables("Estados_Documentos").PrimaryKey = _
                New DataColumn() {dSetDatosGestion.Tables("Estados_Documentos").Columns("Id_Estado_Documento"), _
                                  dSetDatosGestion.Tables("Estados_Documentos").Columns("Id_Objeto_Unico_WorkFlow"), _
                                  dSetDatosGestion.Tables("Estados_Documentos").Columns("Fecha_Inicial")}
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch exc As Exception
            SaveErrorInLogFile(exc)
            Throw New Log.LogSavedException
        Finally
            If Not dbComando Is Nothing Then dbComando.Dispose()
        End Try
    End Sub

End Class

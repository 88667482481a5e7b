' Builds IDbCommand objects against the DBCentral database for several tables: Libro_Ordenes,
' Libro_Incidencias, the Archivos_Categorias_Libro_Incidencias rows that attach files to
' incidences, and the expediente's Histo_Encargantes_Expediente history. Each builder concatenates
' SQL text in a StringBuilder, turning most arguments into literals through DBCentral's
' QueryLiteral helpers. When audit columns exist, each builder splices in an audit fragment made
' from the caller's audit values. The command is returned without being executed, so the caller
' runs and disposes it. Any failure during building is written to the log file and surfaced as
' LogSavedException. The history selects pick a SQL Server or an OleDB (Access-style) query from
' the current provider.
Option Strict On
Option Explicit On

Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Comunes
Imports Generic.Databases.Database
Imports Generic.Databases.Filters
Imports QuerySearch = Generic.Databases.Search

Partial Public Module Consultas

#Region " Building SQL Commands "

#Region " Libro de Incidencias "
    ''' <summary>
    ''' Builds a partial UPDATE of one Libro_Ordenes row keyed by expediente and order. Impresion is
    ''' always set, and the other columns only when their argument differs from its "no value"
    ''' marker. Example: with audit columns off, iEstado = -1, dFechaRecepcion = Date.MinValue and
    ''' sMotivoAnulacion = "", the text is "UPDATE Libro_Ordenes SET  Impresion = &lt;literal&gt;
    ''' WHERE id_expediente = &lt;literal&gt; AND id_Orden = &lt;literal&gt;".
    ''' </summary>
    Friend Function dbCmdUpdateDatoslibroOrdenes(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdOrden As Integer, _
                                                        ByVal iImpresion As Integer, _
                                                        ByVal iEstado As TiposEstadosLibroOrdenes, _
                                                        ByVal dFechaRecepcion As Date, _
                                                        ByVal sMotivoAnulacion As String, _
                                                        ByVal oAuditUpdate As Object()) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSQL = New System.Text.StringBuilder(153)
            Dim sValuesAudit As String = ""
            ' The audit fragment is computed first and stays empty when the database has no audit
            ' columns, so appending it later adds nothing in that case.
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sValuesAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sbSQL.Append("UPDATE Libro_Ordenes SET ")
            ' Impresion is unconditional, which is why it opens the SET list without a comma.
            ' Every optional column after it starts with ", " so the list stays valid whichever
            ' ones are included.
            sbSQL.Append(" Impresion = " & _
                         Database.Item("DBCentral").QueryLiteral.FromNumber(iImpresion) & " ")
            ' -1 is the "leave Estado unchanged" marker: the column is omitted from SET, so the
            ' stored state is kept. Any other enum value is written as its number.
            If Not iEstado = -1 Then
                sbSQL.Append(", Estado = " & _
                             Database.Item("DBCentral").QueryLiteral.FromNumber(iEstado) & " ")
            End If
            If Not dFechaRecepcion = Date.MinValue Then
                ' In Libro_Ordenes the reception date goes to Fecha_Recepcion_TORTAFEN. The
                ' incidence book version writes it to Fecha instead.
                sbSQL.Append(", Fecha_Recepcion_TORTAFEN = " & _
                             Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaRecepcion) & " ")
            End If
            ' VB's string "=" treats Nothing as equal to "", so both a Nothing and an empty motive
            ' leave Motivo_Anulacion untouched.
            If Not sMotivoAnulacion = "" Then
                sbSQL.Append(", Motivo_Anulacion = " & _
                             Database.Item("DBCentral").QueryLiteral.FromString(sMotivoAnulacion) & " ")
            End If

            ' No separator is added before the audit fragment, so any comma it needs must come
            ' from the fragment itself. Each SET term above already ends with a space, which keeps
            ' the following WHERE apart when the fragment is empty.
            sbSQL.Append(sValuesAudit)

            ' The row is identified by the pair expediente id plus order id; the update touches
            ' every row matching both.
            sbSQL.Append("WHERE id_expediente = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            sbSQL.Append(" AND id_Orden = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdOrden))

            ' Only builds the command on the DBCentral connection; nothing is executed here.
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            ' The original exception goes to the log file and is replaced by a new
            ' LogSavedException with no inner exception, so callers see only that type.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Unlike dbCmdUpdateDatoslibroOrdenes, this builder checks no markers: every listed column is
    ''' overwritten with whatever is passed, including a Date.MinValue date or an empty string. The
    ''' row is keyed the same way, by expediente and order id.
    ''' </summary>
    Friend Function dbCmdUpdatelibroOrdenes(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdOrden As Integer, _
                                                        ByVal dFechaInicioObra As Date, _
                                                        ByVal dFechaLicencia As Date, _
                                                        ByVal sAparejador As String, _
                                                        ByVal sConstructor As String, _
                                                        ByVal sArquitecto As String, _
                                                        ByVal sPropietario As String, _
                                                        ByVal sCoordinadorSS As String, _
                                                        ByVal sProyectista As String, _
                                                        ByVal sMotivoSolicitud As String, _
                                                        ByVal oAuditUpdate As Object()) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSQL = New System.Text.StringBuilder(153)
            Dim sValuesAudit As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sValuesAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sbSQL.Append("UPDATE Libro_Ordenes SET ")
            ' Both dates are turned into literals unconditionally, so callers must pass the real
            ' values they want stored.
            sbSQL.Append(" Fecha_Inicio_Obra = " & _
                            Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaInicioObra) & " ")
            sbSQL.Append(", Fecha_Licencia = " & _
                            Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaLicencia) & " ")
            sbSQL.Append(", Aparejador = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sAparejador) & " ")
            sbSQL.Append(", Constructor = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sConstructor) & " ")
            sbSQL.Append(", Arquitecto = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sArquitecto) & " ")
            sbSQL.Append(", Propietario = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sPropietario) & " ")
            sbSQL.Append(", Coordinador_SS = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sCoordinadorSS) & " ")
            sbSQL.Append(", Proyectista = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sProyectista) & " ")
            sbSQL.Append(", Motivo_Solicitud = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sMotivoSolicitud) & " ")

            ' The audit fragment sits between the last SET term and WHERE, the same placement used
            ' by the other update builders in this module.
            sbSQL.Append(sValuesAudit)

            sbSQL.Append("WHERE id_expediente = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            sbSQL.Append(" AND id_Orden = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdOrden))

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

#End Region

#Region " Libro de Incidencias "
    ''' <summary>
    ''' Overwrites the participant names and request motive of one Libro_Incidencias row. Some
    ''' parameters land in columns with different names: sAparejador goes to Director_Ejecucion and
    ''' sArquitecto to Direccion_Facultativa. Every column is written unconditionally.
    ''' </summary>
    Friend Function dbCmdUpdatelibroIncidencias(ByVal iIdExpediente As Integer, _
                                                       ByVal iIdOrden As Integer, _
                                                       ByVal sAparejador As String, _
                                                       ByVal sConstructor As String, _
                                                       ByVal sArquitecto As String, _
                                                       ByVal sPropietario As String, _
                                                       ByVal sCoordinadorSS As String, _
                                                       ByVal sProyectista As String, _
                                                       ByVal sCoordinadorSSProyecto As String, _
                                                       ByVal sAutorSSProyecto As String, _
                                                       ByVal sMotivoSolicitud As String, _
                                                       ByVal oAuditUpdate As Object()) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSQL = New System.Text.StringBuilder(153)
            Dim sValuesAudit As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sValuesAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sbSQL.Append("UPDATE Libro_Incidencias SET ")
            ' Director_Ejecucion receives sAparejador; the order-book builder writes the same
            ' argument to a column named Aparejador.
            sbSQL.Append(" Director_Ejecucion = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sAparejador) & " ")
            sbSQL.Append(", Constructor = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sConstructor) & " ")
            ' Direccion_Facultativa receives sArquitecto; a caller swapping the two building-role
            ' arguments would swap these columns.
            sbSQL.Append(", Direccion_Facultativa = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sArquitecto) & " ")
            sbSQL.Append(", Propietario = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sPropietario) & " ")
            sbSQL.Append(", CoordinadorSS = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sCoordinadorSS) & " ")
            ' Two project-phase columns exist only in Libro_Incidencias. They are set here in
            ' addition to CoordinadorSS, which dbCmdUpdatelibroOrdenes has as Coordinador_SS.
            sbSQL.Append(", CoordinadorSS_proyecto = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sCoordinadorSSProyecto) & " ")
            sbSQL.Append(", autorSS_proyecto = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sAutorSSProyecto) & " ")
            sbSQL.Append(", Proyectista = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sProyectista) & " ")
            sbSQL.Append(", Motivo_Solicitud = " & _
                            Database.Item("DBCentral").QueryLiteral.FromString(sMotivoSolicitud) & " ")
            sbSQL.Append(sValuesAudit)

            sbSQL.Append("WHERE id_expediente = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            sbSQL.Append(" AND id_incidencia = ")
            ' The iIdOrden argument is matched against id_incidencia, so callers pass the
            ' incidence id under the order-id parameter name.
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdOrden))

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Marks a file attached to an incidence as downloaded. It pairs with
    ''' dbCmdInsertArchivosCategoriasLibroIncidencias, which inserts Descargado as 0.
    ''' </summary>
    Friend Function dbCmdUpdateDescargadoArchivoLibroIncidencias(ByVal iIdArchivo As Integer, ByVal oAuditUpdate As Object()) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSQL = New System.Text.StringBuilder(153)
            Dim sValuesAudit As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sValuesAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If
            sbSQL.Append("UPDATE Archivos_Categorias_Libro_Incidencias SET ")
            ' Descargado is set to the constant 1 regardless of its current value, so running the
            ' command twice has the same effect as once.
            sbSQL.Append(" Descargado = 1 ")
            sbSQL.Append(sValuesAudit)

            ' The filter uses only id_Archivo, so every attachment row with that file id is
            ' flagged, whichever incidence it belongs to.
            sbSQL.Append("WHERE id_Archivo = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo))

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Closes an incidence book entry by stamping Fecha_Final, forcing Estado to 1 and recording
    ''' the motive, filtered by incidence id alone.
    ''' </summary>
    Friend Function dbCmdUpdateFechaFinalLibroIncidencias(ByVal iIdOrden As Integer, ByVal sMotivo As String, ByVal oAuditValues As Object()) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            ' No initial capacity is given here, so the builder grows from its default size.
            sbSQL = New System.Text.StringBuilder()
            Dim sValuesAudit As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sValuesAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If
            sbSQL.Append("UPDATE Libro_incidencias SET ")
            ' Now is read when the command is built, on the clock of the machine running this
            ' code, not when the database executes it. A command built and run later records the
            ' earlier build time.
            sbSQL.Append("Fecha_Final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            ' Estado is set to the literal number 1 on every call, without taking a state argument
            ' or using an enum member.
            sbSQL.Append(",Estado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(1))
            ' Unlike dbCmdUpdateDatoslibroIncidencias, the motive is written even when empty,
            ' overwriting any previous Motivo_Anulacion.
            sbSQL.Append(",Motivo_Anulacion = " & Database.Item("DBCentral").QueryLiteral.FromString(sMotivo))
            ' No space or separator is added around the audit fragment. The WHERE below starts
            ' with its own space, so the statement stays well formed when the fragment is empty.
            sbSQL.Append(sValuesAudit)
            ' Only Id_Incidencia is used as the key here; the expediente id is not part of the
            ' filter.
            sbSQL.Append(" WHERE Id_Incidencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdOrden))
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Volcado de datos del libro de incidencias, estado, fecha y motivo
    ''' de anulación del libro
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdOrden">Id de la incidencia</param>
    ''' <param name="iImpresion"> Número de impresión</param>
    ''' <param name="iEstado"> Estado del libro</param>
    ''' <param name="dFechaRecepcion"> Fecha de recepción</param>
    ''' <param name="sMotivoAnulacion"> Motivo de anulación</param>
    ''' <param name="oAuditUpdate">Información de quién y cuándo guarda datos</param>
    Friend Function dbCmdUpdateDatoslibroIncidencias(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdOrden As Integer, _
                                                        ByVal iImpresion As Integer, _
                                                        ByVal iEstado As TiposEstadosLibroOrdenes, _
                                                        ByVal dFechaRecepcion As Date, _
                                                        ByVal sMotivoAnulacion As String, _
                                                        ByVal oAuditUpdate As Object()) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSQL = New System.Text.StringBuilder(153)
            Dim sValuesAudit As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sValuesAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sbSQL.Append("UPDATE Libro_Incidencias SET ")
            ' Impresion is always updated and opens the SET list. The optional terms that follow
            ' each carry a leading comma, as in the order-book version.
            sbSQL.Append(" Impresion = " & _
                         Database.Item("DBCentral").QueryLiteral.FromNumber(iImpresion) & " ")
            ' iEstado is typed with TiposEstadosLibroOrdenes, and -1 again means "keep the stored
            ' Estado".
            If Not iEstado = -1 Then
                sbSQL.Append(", Estado = " & _
                             Database.Item("DBCentral").QueryLiteral.FromNumber(iEstado) & " ")
            End If
            If Not dFechaRecepcion = Date.MinValue Then
                sbSQL.Append(", Fecha = " & _
                             Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaRecepcion) & " ")
            End If
            ' An empty or Nothing motive leaves Motivo_Anulacion as it is, because VB string
            ' comparison treats both the same.
            If Not sMotivoAnulacion = "" Then
                sbSQL.Append(", Motivo_Anulacion = " & _
                             Database.Item("DBCentral").QueryLiteral.FromString(sMotivoAnulacion) & " ")
            End If

            sbSQL.Append(sValuesAudit)

            sbSQL.Append("WHERE id_expediente = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            ' iIdOrden is compared with id_incidencia, as in dbCmdUpdatelibroIncidencias.
            sbSQL.Append(" AND id_incidencia = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdOrden))

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Inserta un registro en el Libro de incidencias
    ''' </summary>
    Public Function dbCmdInsertLibroIncidencias(ByVal iIdExpediente As Integer, _
                                      ByVal iIdDocumento As Integer, _
                                      ByVal iIdIncidencia As Integer, _
                                      ByVal iNumOrdenAnual As Integer, _
                                      ByVal iNumOrdenLI As Integer, _
                                      ByVal iNumOrdenLiActivos As Integer, _
                                      ByVal sCodigoBase As String, _
                                      ByVal sTitulo As String, _
                                      ByVal dtFecha As Date, _
                                      ByVal dtFechaPresentacion As Date, _
                                      ByVal sAparejador As String, _
                                      ByVal sConstructor As String, _
                                      ByVal sArquitecto As String, _
                                      ByVal sPropietario As String, _
                                      ByVal sCoordinadorSS As String, _
                                      ByVal sProyectista As String, _
                                      ByVal sCoordinadorSSProyecto As String, _
                                      ByVal sAutorSSProyecto As String, _
                                      ByVal iImpresion As Integer, _
                                      ByVal iEstado As TiposEstadosLibroIncidencias, _
                                      ByVal iIdTipoFormato As Integer, _
                                      ByVal sMotivoSolicitud As String, _
                                      ByVal oAuditValues As Object()) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            ' An INSERT needs two audit pieces: the extra column names for the column list and the
            ' matching values for VALUES. Both stay empty together when audit columns are absent,
            ' which keeps the column and value counts equal.
            Dim sColumnsAudit As String = ""
            Dim sValuesAudit As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sColumnsAudit = Audit.GetSqlInsertIntoStringForAuditColumns()
                sValuesAudit = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            ' The capacity 935 is only an initial size hint; the StringBuilder grows if the text
            ' is longer.
            sbSQL = New System.Text.StringBuilder(935)
            ' The 23 base columns are listed here, and the values below must follow exactly this
            ' order, since the INSERT matches them by position.
            sbSQL.Append("INSERT INTO Libro_Incidencias (Id_Incidencia, id_expediente, id_documento, Num_Ord_Anual, Orden, Orden_Activos, Id_Tipo_Formato, Titulo," & _
                         "Fecha, Fecha_presentacion, director_ejecucion, Constructor, ")
            ' The audit column names follow Fecha_final with no comma added here, so the fragment
            ' supplies its own leading separator.
            sbSQL.Append("Direccion_facultativa, Propietario, CoordinadorSS, Proyectista, CoordinadorSS_Proyecto, AutorSS_Proyecto, Impresion, Codigo_Base, " & _
                         " Estado, Motivo_Solicitud, Fecha_final " & sColumnsAudit)
            sbSQL.Append(") VALUES (")
            ' Values follow the column order, not the parameter order: iIdIncidencia comes first
            ' although it is the third parameter. Iid_expediente and id_documento come next, then
            ' the three counters Num_Ord_Anual, Orden and Orden_Activos.
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIncidencia))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumOrdenAnual))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumOrdenLI))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumOrdenLiActivos))
            sbSQL.Append(", ")
            ' Id_Tipo_Formato comes before Titulo, matching its position in the column list rather
            ' than its place near the end of the parameters.
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoFormato))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTitulo))
            sbSQL.Append(", ")
            ' The Fecha column is filled from Now at build time.
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaPresentacion))
            sbSQL.Append(", ")
            ' As in the update builders, sAparejador fills director_ejecucion and sArquitecto
            ' fills Direccion_facultativa.
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sAparejador))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sConstructor))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sArquitecto))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sPropietario))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sCoordinadorSS))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sProyectista))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sCoordinadorSSProyecto))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sAutorSSProyecto))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iImpresion))
            sbSQL.Append(", ")
            ' Codigo_Base comes after Impresion here, which is why sCodigoBase, an early
            ' parameter, is appended this late.
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sCodigoBase))
            sbSQL.Append(", ")
            ' iEstado is a TiposEstadosLibroIncidencias value and is written as its underlying
            ' number.
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iEstado))
            sbSQL.Append(", ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sMotivoSolicitud))
            ' Fecha_final starts as SQL NULL; dbCmdUpdateFechaFinalLibroIncidencias later fills it
            ' when the entry is closed.
            sbSQL.Append(", NULL ")
            ' The audit values go right after the NULL, in the same relative position as the audit
            ' column names.
            sbSQL.Append(sValuesAudit)
            sbSQL.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Inserts one file attachment for an incidence: file id, incidence id, position, page range, a
    ''' creation timestamp and a Descargado flag starting at 0.
    ''' </summary>
    Friend Function dbCmdInsertArchivosCategoriasLibroIncidencias(ByVal iIdArchivo As Integer, ByVal iIdOrden As Integer, ByVal iNumOrden As Integer, ByVal iPagInicial As Integer, ByVal iPagFinal As Integer, ByVal oAuditValues As Object()) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSQL = New System.Text.StringBuilder()
            Dim sColumnsAudit As String = ""
            Dim sValuesAudit As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sColumnsAudit = Audit.GetSqlInsertIntoStringForAuditColumns()
                sValuesAudit = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            ' Seven fixed columns are inserted; the seven values below follow the same order, with
            ' Fecha_Inicial taken from Now and Descargado fixed.
            sbSQL.Append("INSERT INTO Archivos_Categorias_Libro_Incidencias (Id_Archivo,Id_incidencia,Orden,Fecha_Inicial,Pagina_Inicial,Pagina_Final, Descargado ")
            sbSQL.Append(sColumnsAudit & " ) VALUES ")
            sbSQL.Append("( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo))
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdOrden))
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumOrden))
            ' Fecha_Inicial is the build-time Now, not a caller-supplied date.
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iPagInicial))
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iPagFinal))
            ' Descargado starts at 0; dbCmdUpdateDescargadoArchivoLibroIncidencias is the builder
            ' that sets it to 1.
            sbSQL.Append(", 0 ")
            ' The audit values are appended directly before the closing parenthesis, matching
            ' where the audit column names were appended in the column list.
            sbSQL.Append(sValuesAudit & ")")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function
#End Region

    ''' <summary>
    ''' Chooses the query text by DBCentral's current provider: SQL Server gets the ANSI-join
    ''' version and every other provider gets the Access-style OleDB version. The two return columns
    ''' with the same aliases.
    ''' </summary>
    Public Function dbCmdSelectHist_Encargantes_Expediente( _
                         ByVal iIdExpediente As Integer) As IDbCommand
        Try
            ' The provider is read on each call, so switching DBCentral's provider changes which
            ' query text is produced without any change here.
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectHist_Encargantes_ExpedienteSqlServer(iIdExpediente)
            Else
                Return dbCmdSelectHist_Encargantes_ExpedienteOleDB(iIdExpediente)
            End If
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function
    ''' <summary>
    ''' Lists every commissioning-party change recorded for an expediente. It returns the entity id,
    ''' a display name, the linked document title, NIF, the history dates and the entity type.
    ''' </summary>
    Public Function dbCmdSelectHist_Encargantes_ExpedienteSqlServer( _
                         ByVal iIdExpediente As Integer) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSQL = New System.Text.StringBuilder(802)

            sbSQL.Append("SELECT dee.Id_Entidad as id_entidad,  ")
            ' Under SQL Server's default null-concatenation behaviour, a missing persons row or
            ' any NULL name part makes the concatenated name NULL, and COALESCE then falls back to
            ' the organism name. Example: apellido1 'A', apellido2 NULL, nombre 'B' gives NULL, so
            ' deo.nombre is returned, which may itself be NULL.
            sbSQL.Append(" CoalEsce( ")
            ' Person names come out as "apellido1 apellido2, nombre", a different order and
            ' punctuation from the OleDB version.
            sbSQL.Append(" dep.apellido1 + ' ' + dep.apellido2 + ', ' + dep.nombre , ")
            sbSQL.Append(" deo.nombre) as nombre , ")
            sbSQL.Append(" doc.titulo as titulo, dee.nif as nif,")
            sbSQL.Append(" hee.fecha_inicial as fecha_inicial , hee.fecha_final as fecha_final, hee.fecha_cambio as fecha_cambio, dee.Id_tipo_entidad as tipo_entidad ")
            ' The inner joins from hee to dee, enc and doc form one group that is then
            ' right-outer-joined to the persons table. History rows are therefore kept whether or
            ' not the entity has a persons row.
            sbSQL.Append(" From DATOS_ENTIDADES_Personas As dep RIGHT OUTER Join ")
            sbSQL.Append(" Histo_Encargantes_Expediente As hee INNER Join ")
            sbSQL.Append(" DATOS_ENTIDADES_Entidades As dee On hee.Id_Encargante = dee.Id_Entidad INNER Join ")
            ' The inner join with Encargantes drops any history row whose entity has no
            ' Encargantes record.
            sbSQL.Append(" Encargantes As enc On dee.Id_Entidad = enc.id_Encargante INNER Join ")
            sbSQL.Append(" Documentos As doc On hee.Id_Expediente = doc.Id_Expediente And hee.Id_Documento = doc.Id_Documento ON dep.Id_Entidad = dee.Id_Entidad LEFT OUTER Join ")
            sbSQL.Append(" DATOS_ENTIDADES_Organismos As deo On dee.Id_Entidad = deo.Id_Entidad ")
            ' Filtering on hee.id_expediente keeps only history rows for the requested expediente;
            ' the doc join already requires the document to belong to that same expediente.
            sbSQL.Append(" WHERE hee.id_expediente = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Access-style version of the encargantes history query, using IIf and isnull in place of
    ''' COALESCE, with only outer joins.
    ''' </summary>
    Public Function dbCmdSelectHist_Encargantes_ExpedienteOleDB(ByVal iIdExpediente As Integer) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSQL = New System.Text.StringBuilder(1393)

            ' When id_tipo_entidad is 1, the name is built from the persons row as "nombre
            ' apellido1 apellido2", with each NULL part replaced by a single space. Otherwise the
            ' organism name is used, so the format differs from the SQL Server version.
            sbSQL.Append("Select datos_entidades_entidades.id_entidad , IIf([datos_entidades_entidades].[id_tipo_entidad] ")
            sbSQL.Append("= 1 , IIf(isnull([datos_entidades_personas].[nombre]), ' ' , [datos_entidades_personas].[nombre] ")
            sbSQL.Append(") +' '+IIF ( isnull ( [datos_entidades_personas].[apellido1] ) , ' ' ")
            sbSQL.Append(", [datos_entidades_personas].[apellido1] ) +' '+IIF ( isnull ( [datos_entidades_personas].[apellido2] ")
            sbSQL.Append(") , ' ' , [datos_entidades_personas].[apellido2] ) , ( [datos_entidades_organismos].[nombre] ")
            sbSQL.Append(") ) AS nombre ,  documentos.titulo as titulo, datos_entidades_entidades.nif as nif ")
            sbSQL.Append(", histo_encargantes_expediente.fecha_inicial , histo_encargantes_expediente.fecha_final ")
            sbSQL.Append(", histo_encargantes_expediente.fecha_cambio, datos_entidades_entidades.id_tipo_entidad as tipo_entidad ")
            ' The nested parentheses around each join follow the Access SQL rule that a query with
            ' several joins must group them in pairs.
            sbSQL.Append("FROM ( ( ( ( histo_encargantes_expediente ")
            sbSQL.Append("LEFT JOIN documentos ON ( histo_encargantes_expediente.id_expediente ")
            sbSQL.Append("= documentos.id_expediente ) AND ( histo_encargantes_expediente.id_documento ")
            sbSQL.Append("= documentos.id_documento ) ) ")
            ' Here every table is LEFT JOINed, so history rows are kept even without a matching
            ' entity or Encargantes record, unlike the inner joins in the SQL Server version.
            sbSQL.Append("LEFT JOIN datos_entidades_entidades ON histo_encargantes_expediente.id_encargante ")
            sbSQL.Append("= datos_entidades_entidades.id_entidad ) ")
            sbSQL.Append("LEFT JOIN encargantes ON datos_entidades_entidades.id_entidad = encargantes.id_encargante ")
            sbSQL.Append(") ")
            sbSQL.Append("LEFT JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
            sbSQL.Append("= datos_entidades_organismos.id_entidad ) ")
            sbSQL.Append("LEFT JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
            sbSQL.Append("= datos_entidades_personas.id_entidad ")
            ' The filter is on documentos.id_expediente rather than the history table, so history
            ' rows with no matching document produce NULL there and are excluded.
            sbSQL.Append("WHERE ( ( ( documentos.id_expediente ) = ")
            ' The integer is appended as plain decimal text rather than through QueryLiteral, and
            ' the statement ends with a semicolon.
            sbSQL.Append(iIdExpediente)
            sbSQL.Append(" ) ) ; ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Same provider dispatch as the encargantes history. iIdIdioma is forwarded only to the OleDB
    ''' builder; the SQL Server builder receives just the expediente id.
    ''' </summary>
    Public Function dbCmdSelectHist_Colegiados_Expediente(ByVal iIdExpediente As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectHist_Colegiados_ExpedienteSqlServer(iIdExpediente)
            Else
                Return dbCmdSelectHist_Colegiados_ExpedienteOleDB(iIdExpediente, iIdIdioma)
            End If
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region

End Module

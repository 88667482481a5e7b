' Builds SQL commands without running them: they read and write economic concepts, their
' Information rows, satisfied economic requirements and a few document and expediente lookups,
' spread over the DBCentral and DBCentralNavision connections. Each function assembles its
' statement in a StringBuilder, turns values into SQL text through the connection's QueryLiteral
' helpers or plain ToString, and passes the text to NewCommand. The caller gets back an unexecuted
' IDbCommand, which it must run and dispose. Each function that builds SQL handles errors the same
' way: it disposes any command already assigned, writes the exception with
' LogServer.SaveErrorInLogFile and throws a LogSavedException instead. The module holds no fields,
' so calls share no state, and values taken from Now or from the line sequence are fixed when the
' command is built, not when it runs.
Option Strict Off
Option Explicit On
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports System.Text
Imports System.Data


Partial Public Module Consultas


#Region " Tabla TORTAFEN$TORTAFEN File Concept "


#Region " Consulta de Estatus y Tipo O.Comun "


    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona un comando de consulta del estatus de un concepto económico por Id de Concepto.
    '
    ' <param name="IIdConcepto">Identificador del concepto del que se buscará el estatus.</param>
    '
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    Public Function dbCmdSelectConceptoEconomicoEstatusNav(ByVal iIdConcepto As Integer) As IDbCommand

        ' Returns a single column, estatus_concepto, with one row per concept carrying the given
        ' id, so an unknown id gives an empty result rather than an error. Both the literal and
        ' the command come from DBCentral.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(222)

            sSQL.Append("SELECT [Estatus Concepto] as estatus_concepto ")

            ' The dynamicsnav.. prefix names another database with the schema left out, so the
            ' connection's default schema resolves the table.
            sSQL.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept] ")

            sSQL.Append(" WHERE [Id Concepto Económico] = " _
                                      & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto) & " ")

            ' The return value is assigned only by this last call, so until it succeeds the Catch
            ' block below sees Nothing and has nothing to dispose.
            dbCmdSelectConceptoEconomicoEstatusNav = Database.Item("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception

            ' On failure the caller never receives a command: any command already assigned is
            ' disposed and cleared, the original exception goes to the log file, and a new
            ' LogSavedException is thrown in its place.
            If dbCmdSelectConceptoEconomicoEstatusNav IsNot Nothing Then
                dbCmdSelectConceptoEconomicoEstatusNav.Dispose()
                dbCmdSelectConceptoEconomicoEstatusNav = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            ' Finally runs on success and on failure; it only drops the local builder reference
            ' and leaves the returned command untouched.
            sSQL = Nothing
        End Try

    End Function

    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona un comando de consulta de los datos de un concepto económico por Id de Concepto.
    '
    ' <param name="IIdConcepto">Identificador del concepto del que se buscarán los datos.</param>
    '
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    Public Function dbCmdSelectConceptoEconomicoMinutaNav(ByVal iIdConcepto As Integer) As IDbCommand

        ' Reads every descriptive field of one concept under snake-case aliases, one row per
        ' matching concept. The literal comes from DBCentral's QueryLiteral, and the command
        ' itself is created on DBCentralNavision.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(222)

            sSQL.Append("SELECT  c.[Id Concepto Económico] as id_concepto, c.[Delegación tramitación] as id_Delegacion, c.[Id Tipo Concepto] as id_tipo_concepto, c.[Id Entidad Emisora] as Id_Entidad_Emisora    ")
            sSQL.Append(" ,c.[Id Entidad Destino] as Id_Entidad_destino,c.Descripción,c.Importe, c.[Importe IRPF] as importe_irpf, c.[Importe IVA] as iva ")
            ' The constant NULL column makes every row carry an id_concepto_relacionado column,
            ' which is always NULL in this query.
            sSQL.Append(" ,c.[Estatus Concepto] as estatus_concepto, c.[Minuta Num_] as Minuta_Num,c.[Fecha Concepto] as fecha,null as id_concepto_relacionado ")
            sSQL.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept] c ")

            sSQL.Append(" WHERE c.[Id Concepto Económico]= " _
                                      & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto) & " ")

            dbCmdSelectConceptoEconomicoMinutaNav = Database.Item("DBCentralNavision").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdSelectConceptoEconomicoMinutaNav IsNot Nothing Then
                dbCmdSelectConceptoEconomicoMinutaNav.Dispose()
                dbCmdSelectConceptoEconomicoMinutaNav = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function

    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona un comando de insercion de Información(Id) para conceptos económicos.
    '
    ' <param name="iIdTipo">Tipo de la información.</param>
    ' <param name="iIdInformativo">Identificador informativo.</param>
    ' <param name="sDescripcion">Descripción de la información.</param>
    ' <param name="sUsuario">Usuario que realiza la modificación.</param>
    '
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    Public Function dbCmdInsertConceptoEconomicoInfoId(ByVal iIdTipo As Integer, ByVal iIdInformativo As Integer, ByVal sDescripcion As String, ByVal sUsuario As String) As IDbCommand

        ' Inserts one Information row. The line number is fetched from the DBCentral sequence
        ' "Conceptos_Economicos_Informacion_Linea" while the command is being built, and the
        ' modification date is Now at that same moment, so a command built now and executed later
        ' still carries those earlier values.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(991)

            sSQL.Append("INSERT INTO dynamicsnav..[TORTAFEN$TORTAFEN Information] ([N Linea], Tipo, [Id Informativo], ")
            sSQL.Append(" Descripción,[Última modificación usuario],[Última modificación fecha]  )   ")
            ' CStr turns the sequence value into text with no quoting, so it lands in VALUES as it
            ' is: a sequence value of 57 gives "VALUES ( 57".
            sSQL.Append(" VALUES ( " & CStr(Database.Item("DBCentral").Sequences.GetNextSequence("Conceptos_Economicos_Informacion_Linea")) & "")
            sSQL.Append("," & Database.item("DBCentralNavision").QueryLiteral.FromNumber(iIdTipo))
            sSQL.Append("," & Database.item("DBCentralNavision").QueryLiteral.FromNumber(iIdInformativo))
            sSQL.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sDescripcion))
            sSQL.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sUsuario))
            ' The closing parenthesis is appended together with the last value; the six values
            ' follow the order of the six columns listed in the INSERT.
            sSQL.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromDateTime(Now()) & ")")

            ' The command runs on DBCentralNavision, while the line number came from a sequence
            ' held by DBCentral.
            dbCmdInsertConceptoEconomicoInfoId = Database.Item("DBCentralNavision").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdInsertConceptoEconomicoInfoId IsNot Nothing Then
                dbCmdInsertConceptoEconomicoInfoId.Dispose()
                dbCmdInsertConceptoEconomicoInfoId = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function


    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona un comando de actualizacion de Información(Id) para conceptos económicos.
    '
    ' <param name="iIdTipo">Tipo de la información.</param>
    ' <param name="iIdInformativo">Identificador informativo.</param>
    ' <param name="sDescripcion">Descripción de la información.</param>
    ' <param name="sUsuario">Usuario que realiza la modificación.</param>
    '
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    Public Function dbCmdUpdateConceptoEconomicoInfoId(ByVal iIdTipo As Integer, ByVal iIdInformativo As Integer, ByVal sDescripcion As String, ByVal sUsuario As String) As IDbCommand

        ' Rewrites Descripción and the modifying user on Information rows that match both Id
        ' Informativo and Tipo. Rows that share the Id Informativo under another Tipo are left
        ' untouched, and nothing is inserted when no row matches, so a new entry needs
        ' dbCmdInsertConceptoEconomicoInfoId.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(991)


            sSQL.Append("UPDATE dynamicsnav..[TORTAFEN$TORTAFEN Information] SET Descripción= " & Database.item("DBCentralNavision").QueryLiteral.FromString(sDescripcion))
            sSQL.Append(" , [Última modificación usuario] = " & Database.item("DBCentralNavision").QueryLiteral.FromString(sUsuario))

            ' The WHERE clause follows both SET assignments, and the trailing space keeps it apart
            ' from the AND that comes next.
            sSQL.Append(" WHERE [Id Informativo]= " _
                        & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdInformativo) & " ")
            sSQL.Append(" AND Tipo= " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdTipo))

            dbCmdUpdateConceptoEconomicoInfoId = Database.Item("DBCentralNavision").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdUpdateConceptoEconomicoInfoId IsNot Nothing Then
                dbCmdUpdateConceptoEconomicoInfoId.Dispose()
                dbCmdUpdateConceptoEconomicoInfoId = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function

    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona un comando de consulta del identificador informativo de los conceptos económicos de un documento.
    '
    ' <param name="iIdExpediente">Identificador del expediente.</param>
    ' <param name="iIdDocumento">Identificador del documento.</param>
    '
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    Public Function dbCmdSelectDocumentoConceptoEconomicoInfoId(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        ' Returns the Id Informativo of each concept in one expediente and documento, one row per
        ' concept, so the same id repeats when several concepts share it.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(991)
            sSQL.Append(" SELECT  [Id Informativo]  ")
            sSQL.Append(" FROM  ")
            sSQL.Append(" dynamicsnav..[TORTAFEN$TORTAFEN File Concept]")
            sSQL.Append(" WHERE ")

            ' Both integer ids go through CStr and then FromString rather than FromNumber, so the
            ' columns are compared with the text literal that FromString builds from, for example,
            ' "42" rather than the number 42.
            sSQL.Append(" [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromString(CStr(iIdExpediente)))
            sSQL.Append(" AND [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromString(CStr(iIdDocumento)))
            dbCmdSelectDocumentoConceptoEconomicoInfoId = Database.Item("DBCentralNavision").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdSelectDocumentoConceptoEconomicoInfoId IsNot Nothing Then
                dbCmdSelectDocumentoConceptoEconomicoInfoId.Dispose()
                dbCmdSelectDocumentoConceptoEconomicoInfoId = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function

    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona un comando que cuenta los conceptos económicos con un identificador informativo.
    '
    ' <param name="iIdInfo">Identificador informativo.</param>
    '
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    Public Function dbCmdSelectCountConceptosConInfoIds(ByVal iIdInfo As Integer) As IDbCommand

        ' COUNT always yields exactly one row, holding 0 when no concept carries the id, so the
        ' result can be read as a scalar without checking for an empty set.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(991)
            sSQL.Append(" SELECT  count([Id Concepto Económico])  ")
            sSQL.Append(" FROM  ")
            sSQL.Append(" dynamicsnav..[TORTAFEN$TORTAFEN File Concept]")
            sSQL.Append(" WHERE [Id Informativo]  = " _
                                    & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdInfo) _
                        & "")

            dbCmdSelectCountConceptosConInfoIds = Database.Item("DBCentralNavision").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdSelectCountConceptosConInfoIds IsNot Nothing Then
                dbCmdSelectCountConceptosConInfoIds.Dispose()
                dbCmdSelectCountConceptosConInfoIds = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes every Information row with the given Id Informativo whatever its Tipo, unlike
    ''' dbCmdUpdateConceptoEconomicoInfoId, which also matches Tipo. The id goes through CStr and
    ''' FromString as in the documento query. Concepts whose [Id Informativo] still holds the
    ''' deleted id are not changed by this command.
    ''' </summary>
    Public Function dbCmdDeleteInfoId(ByVal iIdInfo As Integer) As IDbCommand

        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(991)
            sSQL.Append(" Delete    ")
            sSQL.Append(" FROM  ")
            sSQL.Append(" dynamicsnav..[TORTAFEN$TORTAFEN Information] ")
            sSQL.Append(" WHERE ")
            sSQL.Append(" dynamicsnav..[TORTAFEN$TORTAFEN Information].[Id Informativo]= " & Database.Item("DBCentralNavision").QueryLiteral.FromString(CStr(iIdInfo)))


            dbCmdDeleteInfoId = Database.Item("DBCentralNavision").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdDeleteInfoId IsNot Nothing Then
                dbCmdDeleteInfoId.Dispose()
                dbCmdDeleteInfoId = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function

#End Region


    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona un comando de consulta del importe de conceptos facturables.
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    Public Function dbCmdSelectImporteEfectosFacturablesEntidadConfirmadasEnDocumentoNav(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bExcluirAsemas As Boolean, ByVal iIdEntidadDestino As Integer) As IDbCommand

        ' Sums Importe over the concepts of one expediente and documento that pass the filters
        ' below. SUM returns one row holding NULL, not zero, when no concept qualifies. For
        ' example, expediente 10, documento 3, bExcluirAsemas False and destination -1 give the
        ' expediente and documento tests, Identificador Concepto other than 5, and the status
        ' test.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(322)

            sSQL.Append("SELECT sum(Importe) ")
            sSQL.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept]  c ")
            sSQL.Append(" WHERE ")
            sSQL.Append("  [Id Expediente] = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" AND [Id Documento]  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            ' -1 means no destination filter; any other value, including 0, limits the sum to that
            ' destination entity.
            If iIdEntidadDestino <> -1 Then

                sSQL.Append(" AND c.[Id Entidad Destino]=  " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadDestino))

            End If

            ' When bExcluirAsemas is True, concepts with Identificador Concepto 6 are also left
            ' out; the exclusion of 5 that follows applies on every call.
            If bExcluirAsemas Then

                sSQL.Append(" AND [Identificador Concepto]<> " & Database.Item("DBCentral").QueryLiteral.FromNumber(6))
            End If

            sSQL.Append(" AND [Identificador Concepto]<> " & Database.Item("DBCentral").QueryLiteral.FromNumber(5))

            ' The parentheses keep the OR inside this one condition: without them AND would bind
            ' first, and any row with Facturado=1 from any expediente would enter the sum. With
            ' them, a concept counts when its status is neither "P" nor "A", or when Facturado=1
            ' whatever its status. A NULL status fails NOT IN, so such a row counts only when
            ' Facturado=1.
            sSQL.Append(" AND ( c.[Estatus Concepto] not in ")
            sSQL.Append(" ( ")
            sSQL.Append(Database.item("DBCentralNavision").QueryLiteral.FromString("P"))
            sSQL.Append("," & Database.item("DBCentralNavision").QueryLiteral.FromString("A"))
            sSQL.Append(" ) ")
            sSQL.Append(" or c.Facturado=1 ) ")

            dbCmdSelectImporteEfectosFacturablesEntidadConfirmadasEnDocumentoNav = Database.Item("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdSelectImporteEfectosFacturablesEntidadConfirmadasEnDocumentoNav IsNot Nothing _
            Then
                dbCmdSelectImporteEfectosFacturablesEntidadConfirmadasEnDocumentoNav.Dispose()
                dbCmdSelectImporteEfectosFacturablesEntidadConfirmadasEnDocumentoNav = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function

    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona un comando para obtener los conceptos económicos con un identificador determinado.
    '
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    Public Function dbCmdSelectConceptoEconomicosDocumentoIdentificadorNav(ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer, _
                                              ByVal iIdentificador As Integer, _
                                              ByVal sStatus As String) As IDbCommand

        ' Lists the concepts of one expediente and documento whose type carries the given
        ' identificador and whose status equals sStatus, adding readable issuer and receiver
        ' names. Expediente and documento are taken from conceptos_Economicos_visado, so a concept
        ' with no visado row never appears.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(222)

            sSQL.Append(" SELECT ")
            sSQL.Append("  c.[Id Concepto Económico] as Id_Concepto, [Id Entidad Emisora], [Id Entidad Destino],  ")
            ' Emite and Recibe depend on id_tipo_entidad: 1 builds "apellido1 apellido2, Nombre"
            ' from the person table, so parts "A", "B" and "C" give "A B, C"; 2 takes the
            ' organismo name; any other type gives NULL. With + concatenation, one NULL part makes
            ' the whole name NULL under SQL Server's default setting.
            sSQL.Append(" Emite=Case de1.id_tipo_entidad When  1 then p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre ")
            sSQL.Append("                                  When  2 then o1.nombre")
            sSQL.Append("        End, ")

            sSQL.Append(" Recibe=Case de2.id_tipo_entidad When  1 then p2.apellido1+' '+p2.apellido2+', '+ p2.Nombre ")
            sSQL.Append("                                  When  2 then o2.nombre")
            sSQL.Append("        End, ")

            sSQL.Append(" Importe,[Importe IRPF] as Irpf, [Importe IVA] as Iva, T.Id_Tipo_Concepto,[Fecha Concepto] as Fecha,t.identificador,c.[Delegación tramitación] as id_delegacion,c.[Id Expediente] as Id_Expediente,c.[Id Documento] as Id_Documento")

            sSQL.Append(" FROM ")
            sSQL.Append(" dynamicsnav..[TORTAFEN$TORTAFEN File Concept]  c, Tipos_Conceptos_Economicos T ,conceptos_Economicos_visado v,")
            sSQL.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1 , ")
            sSQL.Append(" datos_Entidades_personas p2, datos_entidades_organismos o2, datos_entidades_entidades de2  ")
            sSQL.Append(" WHERE ")
            sSQL.Append(" c.[Id Concepto Económico]=v.id_concepto ")
            sSQL.Append(" AND c.[Id Tipo Concepto]= t.id_tipo_concepto ")

            sSQL.Append(" AND c.[Id Entidad Emisora] = de1.id_entidad ")
            ' *= is the older outer-join syntax: an entity keeps its row when it has no person or
            ' no organismo record, and those columns come back NULL. The plain equality joins on
            ' de1 and de2 still require both entities to exist in datos_entidades_entidades.
            sSQL.Append(" AND de1.id_entidad*=p1.id_entidad ")
            sSQL.Append(" AND de1.id_entidad*=o1.id_entidad ")

            sSQL.Append(" AND c.[Id Entidad Destino] = de2.id_entidad ")
            sSQL.Append(" AND de2.id_entidad*=p2.id_entidad ")
            sSQL.Append(" AND de2.id_entidad*=o2.id_entidad ")

            sSQL.Append(" AND v.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sSQL.Append(" AND v.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sSQL.Append(" AND t.identificador = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentificador) & " ")
            ' Status is compared with =, so only exact matches are listed, and none of the four
            ' arguments has a -1 value that skips its filter.
            sSQL.Append(" AND c.[Estatus Concepto] = " & Database.Item("DBCentral").QueryLiteral.FromString(sStatus) & " ")

            dbCmdSelectConceptoEconomicosDocumentoIdentificadorNav = Database.Item("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdSelectConceptoEconomicosDocumentoIdentificadorNav IsNot Nothing Then
                dbCmdSelectConceptoEconomicosDocumentoIdentificadorNav.Dispose()
                dbCmdSelectConceptoEconomicosDocumentoIdentificadorNav = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sets the minuta code of one concept and stamps the modification date and user. The date is
    ''' Now, converted with FromDate when the command is built, and only the row with that concept
    ''' id is touched.
    ''' </summary>
    Function dbCmdUpdateCodigoMinutaConceptoEconomicoNav(ByVal iIdConcepto As Integer, ByVal sCodigoMinuta As String, ByVal sUsuario As String) As IDbCommand
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(200)

            sSQL.Append(" update dynamicsnav..[TORTAFEN$TORTAFEN File Concept]")

            sSQL.Append(" set [Minuta Num_]=" & Database.item("DBCentralNavision").QueryLiteral.FromString(sCodigoMinuta))
            sSQL.Append(",[Última modificación fecha]=" & Database.item("DBCentralNavision").QueryLiteral.FromDate(Now))
            sSQL.Append(",[Última modificación usuario]=" & Database.item("DBCentralNavision").QueryLiteral.FromString(sUsuario))
            sSQL.Append(" WHERE [Id Concepto Económico]=" & Database.item("DBCentralNavision").QueryLiteral.FromNumber(iIdConcepto))

            dbCmdUpdateCodigoMinutaConceptoEconomicoNav = Database.Item("DBCentralNavision").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdUpdateCodigoMinutaConceptoEconomicoNav IsNot Nothing Then
                dbCmdUpdateCodigoMinutaConceptoEconomicoNav.Dispose()
                dbCmdUpdateCodigoMinutaConceptoEconomicoNav = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Links one concept to an Information entry by writing its Id Informativo. Only that column
    ''' changes, so the modification date and user keep their previous values.
    ''' </summary>
    Function dbCmdUpdateInfoIdConceptoEconomicoNav(ByVal iIdConcepto As Integer, ByVal iIdInfo As Integer, ByVal sUsuario As String) As IDbCommand
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(200)

            sSQL.Append(" update dynamicsnav..[TORTAFEN$TORTAFEN File Concept]")

            sSQL.Append(" set [Id Informativo]=" & Database.item("DBCentralNavision").QueryLiteral.FromNumber(iIdInfo))
            sSQL.Append(" WHERE [Id Concepto Económico]=" & Database.item("DBCentralNavision").QueryLiteral.FromNumber(iIdConcepto))

            dbCmdUpdateInfoIdConceptoEconomicoNav = Database.Item("DBCentralNavision").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdUpdateInfoIdConceptoEconomicoNav IsNot Nothing Then
                dbCmdUpdateInfoIdConceptoEconomicoNav.Dispose()
                dbCmdUpdateInfoIdConceptoEconomicoNav = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try
    End Function

#End Region


#Region " Tabla Documentos_Colegiados "


    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Devuelve un comando de consulta que devuelve la reseña de un colegiado que está relacionado con un documento
    ' </summary>
    '
    ' ----------------------------------------------------------------------------

    Public Function dbCmdSelectResenaColegiadoDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer) As IDbCommand
        ' Returns the reseña of one colegiado on one documento. isnull turns a stored NULL into an
        ' empty string, while a colegiado not linked to the documento gives no row at all.
        Dim sSQL As StringBuilder
        Try

            sSQL = New StringBuilder(991)

            sSQL.Append(" select isnull(resena,'') As Resena ")
            sSQL.Append(" FROM  ")
            sSQL.Append("  Documentos_Colegiados  ")
            sSQL.Append(" WHERE ")
            sSQL.Append(" id_Expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" AND id_documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sSQL.Append(" AND id_colegiado= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            dbCmdSelectResenaColegiadoDocumento = Database.Item("DBCentral").NewCommand(sSQL.ToString())
        Catch ex As Exception

            If dbCmdSelectResenaColegiadoDocumento IsNot Nothing Then

                dbCmdSelectResenaColegiadoDocumento.Dispose()
                dbCmdSelectResenaColegiadoDocumento = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            sSQL = Nothing

        End Try

    End Function


#End Region


#Region " Tabla Documentos "


    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona el comando de consulta del código de un expediente.
    '
    ' <param name="iIdExpediente">Identificador del expediente.</param>
    '
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    '
    Public Function dbCmdSelectExpediente_Codigo(ByVal iIdExpediente As String) As IDbCommand

        ' The id arrives as a String and CDbl converts it before FromNumber, so "15" becomes 15.
        ' Text that is not a number makes CDbl throw, and that error is logged and replaced with
        ' LogSavedException like any other failure here.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(149)

            sSQL.Append("SELECT ")
            sSQL.Append("EXPEDIENTE_CODIGO ")
            sSQL.Append("FROM ")
            sSQL.Append("EXPEDIENTES ")
            sSQL.Append("WHERE ")
            sSQL.Append("ID_EXPEDIENTE ")
            sSQL.Append("= ")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)))

            dbCmdSelectExpediente_Codigo = Database.Item("DBCentral").NewCommand(sSQL.ToString())


        Catch ex As Exception

            If dbCmdSelectExpediente_Codigo IsNot Nothing Then

                dbCmdSelectExpediente_Codigo.Dispose()
                dbCmdSelectExpediente_Codigo = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            sSQL = Nothing

        End Try

    End Function

#End Region


#Region " CFO_Tramite "

    ''' <summary>
    ''' Builds a query for the Codigo_BELLAREX of one expediente and document. No row comes back
    ''' when the pair has no CFO_Tramite entry.
    ''' </summary>
    Public Function dbCmdSelectCFOTramiteCodigoBELLAREX(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        ' Both ids go through FromNumber on DBCentral. With no DISTINCT or TOP, the query returns
        ' several rows when CFO_Tramite holds several entries for the pair.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder()
            sSQL.Append("SELECT Codigo_BELLAREX ")
            sSQL.Append("FROM CFO_Tramite ")
            sSQL.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            dbCmdSelectCFOTramiteCodigoBELLAREX = Database.Item("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdSelectCFOTramiteCodigoBELLAREX IsNot Nothing Then
                dbCmdSelectCFOTramiteCodigoBELLAREX.Dispose()
                dbCmdSelectCFOTramiteCodigoBELLAREX = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function


#End Region


#Region " Tabla Documentos "


    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona el comando de consulta del identificador del tipo de documento en función del documento y expediente.
    '
    ' <param name="iIdDocumento">Identificador del documento para el que se quiere obtener el tipo de documento.</param>
    ' <param name="iIdExpediente">Identificador del expediente.</param>
    '
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    '
    Public Function dbCmdSelectIdTituloDocumento(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer) As IDbCommand

        ' The parameters come documento first and expediente second, the reverse of most
        ' neighbouring functions. The ids are appended straight into the text without
        ' QueryLiteral, and Append(Integer) writes their digits, so documento 7 and expediente 42
        ' give "WHERE ( id_documento = 7 ) AND ( id_expediente = 42 )".
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(259)

            sSQL.Append("SELECT Id_Tipo_Documento_Titulo ")
            sSQL.Append("FROM documentos ")
            sSQL.Append("WHERE ( id_documento = ")
            sSQL.Append(iIdDocumento)
            sSQL.Append(" ) AND ( id_expediente = ")
            ' Appending an empty string adds nothing to the text.
            sSQL.Append("")
            sSQL.Append(iIdExpediente)
            sSQL.Append(" ) ")

            dbCmdSelectIdTituloDocumento = Database.Item("DBCentral").NewCommand(sSQL.ToString())


        Catch ex As Exception

            If dbCmdSelectIdTituloDocumento IsNot Nothing Then

                dbCmdSelectIdTituloDocumento.Dispose()
                dbCmdSelectIdTituloDocumento = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            sSQL = Nothing

        End Try

    End Function

#End Region


#Region " Tabla TORTAFEN$TORTAFEN Satisfied Economic Req_ "


    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona un comando de consulta de la retirada aceptada de los conceptos económicos.
    '
    ' <param name="iIdExpediente">Identificador del expediente del que se quieren obtener los conceptos económicos.</param>
    ' <param name="iIdDocumento">Identificador del documento del que se quieren obtener los conceptos económicos.</param>
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    Public Function dbCmdSelectConceptoEconomicosDocumentoRetiradaAceptada(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        ' Reads [Retirada aceptada] with one row per concept; passing -1 for either id drops that
        ' filter.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(222)

            sSQL.Append("SELECT [Retirada aceptada] ")
            sSQL.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept]   ")
            ' This fixed condition lets each optional filter start with AND, and it keeps rows
            ' whose Id Expediente is 0 or below out of every result. For example, (-1, -1) returns
            ' every concept with a positive expediente, and (42, -1) returns all concepts of
            ' expediente 42.
            sSQL.Append(" WHERE [Id Expediente]>0")

            If iIdExpediente <> -1 Then

                sSQL.Append(" AND [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))

            End If

            If iIdDocumento <> -1 Then

                sSQL.Append(" AND [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))

            End If

            dbCmdSelectConceptoEconomicosDocumentoRetiradaAceptada = Database.Item("DBCentralNavision").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdSelectConceptoEconomicosDocumentoRetiradaAceptada IsNot Nothing Then

                dbCmdSelectConceptoEconomicosDocumentoRetiradaAceptada.Dispose()
                dbCmdSelectConceptoEconomicosDocumentoRetiradaAceptada = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            sSQL = Nothing

        End Try

    End Function


    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Proporciona un comando de consulta del los datos de la tabla de los requisitos satisfechos con 
    ' la relación entre los datos de la tabla de requisitos y los de la tabla de conceptos.
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    Public Function dbCmdSelectDocumentosRequisitosEconomicosSatisfechos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bSinRegistrarEnGestion As Boolean) As IDbCommand

        ' Returns each expediente and documento pair once, through DISTINCT, from rows flagged
        ' with requirements satisfied. Both ids are converted to int and named Id_Expediente and
        ' Id_Documento.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(149)

            sSQL.Append("SELECT DISTINCT convert(int,[Id Expediente]) as Id_Expediente, convert(int,[Id Documento])  as Id_Documento ")
            sSQL.Append("FROM ")
            sSQL.Append(" dynamicsnav..[TORTAFEN$TORTAFEN Satisfied Economic Req_] ")
            sSQL.Append("WHERE ")
            sSQL.Append("  [Req_ Eq_ Satisfechos]=1 ")

            ' Rows still holding the literal date written here are the ones not yet registered.
            ' Once dbCmdUpdateFechaRegistroDocumentosSatisfechosEc writes Now into [Fecha Registro
            ' Gestión], the pair no longer matches.
            If bSinRegistrarEnGestion Then

                sSQL.Append(" AND [Fecha Registro Gestión]='01/01/1753'")

            End If

            ' As with the document filter below, -1 leaves the result unrestricted on this column.
            If Not iIdExpediente = -1 Then

                sSQL.Append(" AND [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente) & " ")

            End If

            If Not iIdDocumento = -1 Then

                sSQL.Append(" AND [Id Documento]=" & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento) & " ")

            End If

            ' Ordering on the int conversions sorts the ids numerically, so 9 comes before 10.
            sSQL.Append(" Order by convert(int,[Id Expediente]),convert(int,[Id Documento]) ")

            dbCmdSelectDocumentosRequisitosEconomicosSatisfechos = Database.Item("DBCentralNavision").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdSelectDocumentosRequisitosEconomicosSatisfechos IsNot Nothing Then

                dbCmdSelectDocumentosRequisitosEconomicosSatisfechos.Dispose()
                dbCmdSelectDocumentosRequisitosEconomicosSatisfechos = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            sSQL = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Runs the same query without the pending-registration test, so satisfied pairs are returned
    ''' whether or not they have been registered. A LogSavedException raised by the three-argument
    ''' version is caught here too, logged again and replaced with a new one.
    ''' </summary>
    Public Function dbCmdSelectDocumentosRequisitosEconomicosSatisfechos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Try

            Return dbCmdSelectDocumentosRequisitosEconomicosSatisfechos(iIdExpediente, iIdDocumento, False)

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns every satisfied pair still waiting for registration across all expedientes and
    ''' documentos, by passing -1 for both ids and True for the pending test.
    ''' </summary>
    Public Function dbCmdSelectDocumentosRequisitosEconomicosSatisfechos(ByVal bSinRegistrarEnGestion As Integer) As IDbCommand

        Try

            Return dbCmdSelectDocumentosRequisitosEconomicosSatisfechos(-1, -1, True)

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Function


    ' ----------------------------------------------------------------------------
    '
    ' <summary>
    ' Actualiza la fecha de registro de los documentos satisfechos que se van a entrar en gestion.
    ' 
    ' A esta fecha se le pone un valor inicial y cuando se entra en gestion se actualiza con la fecha que se
    ' entra ya que este registro ya no esta en la lista de elementos a entrar en gestión.
    ' 
    ' A la entrada en gestión no se le pasa la fecha del dia porque nos podemos encontrar casos en los que
    ' tengamos que pasar la fecha de entrada.
    ' </summary>
    '
    ' ----------------------------------------------------------------------------
    Function dbCmdUpdateFechaRegistroDocumentosSatisfechosEc(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As IDbCommand
        ' Both dates take Now as captured when the command is built, and every row for the pair
        ' changes in one statement, so the pair leaves the pending list of
        ' dbCmdSelectDocumentosRequisitosEconomicosSatisfechos at once.
        Dim sSQL As StringBuilder

        Try

            sSQL = New StringBuilder(200)

            sSQL.Append(" update dynamicsnav..[TORTAFEN$TORTAFEN Satisfied Economic Req_]")

            sSQL.Append(" set [Fecha Registro Gestión]=" & Database.item("DBCentralNavision").QueryLiteral.FromDate(Now))
            sSQL.Append(",[Última modificación fecha]=" & Database.item("DBCentralNavision").QueryLiteral.FromDate(Now))
            sSQL.Append(",[Última modificación usuario]=" & Database.item("DBCentralNavision").QueryLiteral.FromString(sUsuario))
            ' The ids are written with ToString and no QueryLiteral, so 42 and 3 give "where [Id
            ' Expediente]=42 and [Id Documento]=3".
            sSQL.Append(" where [Id Expediente]=" & iIdExpediente.ToString & "")
            sSQL.Append(" and [Id Documento]=" & iIdDocumento.ToString & "")

            dbCmdUpdateFechaRegistroDocumentosSatisfechosEc = Database.Item("DBCentralNavision").NewCommand(sSQL.ToString())

        Catch ex As Exception

            If dbCmdUpdateFechaRegistroDocumentosSatisfechosEc IsNot Nothing Then
                dbCmdUpdateFechaRegistroDocumentosSatisfechosEc.Dispose()
                dbCmdUpdateFechaRegistroDocumentosSatisfechosEc = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSQL = Nothing
        End Try

    End Function


#End Region

End Module

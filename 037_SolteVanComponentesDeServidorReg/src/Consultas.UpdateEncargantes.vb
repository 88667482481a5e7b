' Builds SQL commands against the "DBCentral" database that read or change the parties attached to
' a document of an expediente: encargantes and their representantes, profesionales, colegiados,
' colegiado sociedades and their funciones, plus the envio flag on documentos. Each function
' assembles one statement in a StringBuilder and hands the text to NewCommand. Values go through
' the QueryLiteral helpers or, for most integer keys, are appended as raw numbers. Nothing is
' executed here and no state is shared, so callers run the returned commands themselves, in
' whatever order and transaction they choose. Every audit or history timestamp comes from Now at
' the moment the command is built.
Imports System.Text
Imports System.Web.UI.Page
Imports Generic.Databases
Imports Generic.Databases.Database.QueryLiteral
Imports Generic.Databases.Database
Imports Generic.Log.Server
Imports ZipForge
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Sellos
Imports SolteVan.ComponentesDeServidor.Trazabilidad
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor.Comunicaciones
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Data
Imports SolteVan.ComponentesDeServidor.GestorDocumental
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionInspeccion


Partial Public Module Consultas


#Region "Update"

    ''' <summary>
    ''' Builds an UPDATE of Documentos_Colegiados that sets id_gestion_cobro to iIdTipoGestionCobro
    ''' and stamps the modification date and user, for the single row keyed by expediente, documento
    ''' and colegiado. Unlike the sibling builders in this module, the colegiado id is the first
    ''' argument, ahead of expediente and documento, so check the argument order at call sites when
    ''' editing.
    ''' </summary>
    Friend Function dbCmdUpdateGestionCobroColegiadoEnDocumento(ByVal iIdColegiado As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As String, ByVal iIdTipoGestionCobro As Integer, ByVal sUsuario As String) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(200)
            sbCmd.Append("update Documentos_Colegiados ")
            ' Every value in this statement, keys included, is formatted through the DBCentral
            ' QueryLiteral helpers rather than appended raw. The later builders in this module
            ' instead append integer keys directly.
            sbCmd.Append(" set id_gestion_cobro =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoGestionCobro))
            ' Now is read while the text is built, so the stored modification date is the build
            ' time, not the time the caller finally executes the command.
            sbCmd.Append(",ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbCmd.Append(",ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sbCmd.Append(" WHERE Id_expediente=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbCmd.Append(" AND Id_documento=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbCmd.Append(" AND Id_colegiado=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If (Not (oDBCmd Is Nothing)) Then
                oDBCmd.Dispose()
                oDBCmd = Nothing
            End If

            Dim oEx As Exception = ex
            ' The original exception is written to the log file and then replaced by a
            ' LogSavedException. Callers therefore never see the underlying error type or message
            ' and must look in the log. Every builder below follows the same pattern.
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        ' The command comes back unexecuted. Ownership passes to the caller, who must execute it,
        ' typically alongside other commands from this module, and dispose it.
        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds an UPDATE of documentos_colegiados_sociedades for one colegiado inside one sociedad
    ''' on a document. It sets porcentaje, and optionally Firma, and refreshes the modification date
    ''' and user.
    ''' </summary>
    Friend Function dbCmdUpdateColegiadosSociedadDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdSociedad As Integer, ByVal iIdColegiado As Integer, ByVal fPorcentaje As Single, ByVal iFirma As Integer, ByVal sUsuario As String) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(509)

            sbCmd.Append("UPDATE documentos_colegiados_sociedades SET ")
            ' fPorcentaje is a Single formatted by FromNumber. The exact text written, such as the
            ' decimal separator, depends on that helper.
            sbCmd.Append(" porcentaje= " & Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje))

            ' -1 is a sentinel meaning "leave Firma unchanged". With iFirma = 1 the SET list gets
            ' ",Firma= 1"; with iFirma = -1 no Firma clause is emitted and the stored value is
            ' kept. Any other value, including 0, is written.
            If iFirma <> -1 Then
                sbCmd.Append(" ,Firma= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iFirma))
            End If
            sbCmd.Append(" ,ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbCmd.Append(" ,ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))

            ' The four key columns are appended as raw integers. For expediente 15, documento 3,
            ' colegiado 7 and sociedad 9 the tail reads "WHERE id_expediente = 15 AND id_documento
            ' = 3  AND id_colegiado = 7  AND id_colegiado_sociedad = 9".
            sbCmd.Append(" WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" AND id_documento = ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" ")
            sbCmd.Append(" AND id_colegiado = ")
            sbCmd.Append(iIdColegiado)
            sbCmd.Append(" ")
            sbCmd.Append(" AND id_colegiado_sociedad = ")
            sbCmd.Append(iIdSociedad)
            sbCmd.Append(" ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds an UPDATE that sets id_funcion on documentos_colegiados_funciones and stamps the
    ''' modification user and date. The WHERE clause filters only on expediente, documento and
    ''' colegiado, with no id_funcion or Fecha_Final condition. Every funcion row that colegiado has
    ''' on the document therefore receives the same iIdFuncion.
    ''' </summary>
    Friend Function dbCmdUpdateFuncionesColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdFuncion As Integer, ByVal sUsuario As String) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(517)

            sbCmd.Append("UPDATE documentos_colegiados_funciones SET id_funcion = ")
            ' iIdFuncion is appended as a raw integer, followed by a space so the next clause
            ' stays separated.
            sbCmd.Append(iIdFuncion)
            sbCmd.Append(" ")
            sbCmd.Append(", ultima_modificacion_usuario = ")
            sbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sbCmd.Append(" , ultima_modificacion_fecha ")
            sbCmd.Append("= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" AND id_documento = ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" ")
            sbCmd.Append("AND id_colegiado = ")
            sbCmd.Append(iIdColegiado)
            sbCmd.Append(" ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds a SELECT of the active funciones of one colegiado in an expediente. Each
    ''' Documentos_Colegiados_Funciones row is joined to tipos_documentos_funciones_colegiados to
    ''' bring back codigo, aliased as funcion, and the two equivalencia_nuevas_funciones columns.
    ''' Rows with a Fecha_Final are excluded. DISTINCT removes exact duplicate rows, and the result
    ''' is ordered by id_funcion.
    ''' </summary>
    Friend Function dbCmdSelectFuncionesColegiadoEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(517)

            sbCmd.Append("SELECT distinct id_Expediente,id_documento,id_colegiado,Documentos_Colegiados_Funciones.id_funcion, codigo as funcion, equivalencia_nuevas_funciones,equivalencia_nuevas_funciones_codigo,Documentos_Colegiados_Funciones.fecha_inicial ")
            sbCmd.Append(" From Documentos_Colegiados_Funciones inner join tipos_documentos_funciones_colegiados on Documentos_Colegiados_Funciones.id_funcion=tipos_documentos_funciones_colegiados.id_funcion ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            ' A documento id of 0 or less drops the document filter, widening the search to the
            ' whole expediente. With expediente 15, documento 0 and colegiado 7 the WHERE reads
            ' "id_expediente = 15  AND id_colegiado = 7", so the same funcion can appear once per
            ' document, with a different id_documento on each row.
            If iIdDocumento > 0 Then
                sbCmd.Append(" AND id_documento = ")
                sbCmd.Append(iIdDocumento)
            End If
            sbCmd.Append(" ")
            sbCmd.Append(" AND id_colegiado = ")
            sbCmd.Append(iIdColegiado)
            sbCmd.Append(" ")
            ' Only rows whose Fecha_Final is null are returned, so closed funciones never appear
            ' here.
            sbCmd.Append(" AND Documentos_Colegiados_Funciones.Fecha_Final is null ")
            sbCmd.Append(" order by Documentos_Colegiados_Funciones.id_funcion ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Same lookup as the colegiado version but against Documentos_Profesionales_Funciones keyed by
    ''' id_profesional. It returns only ids and the codigo alias funcion, with no equivalencia or
    ''' fecha_inicial columns. It has no DISTINCT and no ORDER BY, so duplicate rows are kept and
    ''' row order is left to the database.
    ''' </summary>
    Friend Function dbCmdSelectFuncionesProfesionalesEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdProfesional As Integer) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(517)

            sbCmd.Append("Select  id_Expediente, id_documento, id_profesional, Documentos_Profesionales_Funciones.id_funcion, codigo As funcion ")
            sbCmd.Append(" From Documentos_Profesionales_Funciones inner join tipos_documentos_funciones_colegiados On Documentos_Profesionales_Funciones.id_funcion=tipos_documentos_funciones_colegiados.id_funcion ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            ' As in the colegiado query, iIdDocumento of 0 or less omits the document filter and
            ' returns the profesional's active funciones across the whole expediente.
            If iIdDocumento > 0 Then
                sbCmd.Append(" And id_documento = ")
                sbCmd.Append(iIdDocumento)
            End If
            sbCmd.Append(" ")
            sbCmd.Append("And id_profesional = ")
            sbCmd.Append(iIdProfesional)
            sbCmd.Append(" ")
            sbCmd.Append(" And Documentos_Profesionales_Funciones.Fecha_Final Is null ")


            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds a SELECT of the active funciones a colegiado sociedad holds in an expediente, joined
    ''' to the funcion types for codigo and the equivalencia columns and ordered by id_funcion.
    ''' Documento and colegiado narrow the result only when they are positive.
    ''' </summary>
    Friend Function dbCmdSelectFuncionesColegiadoSociedadesEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiadoSociedad As Integer, ByVal iIdColegiado As Integer) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(517)

            sbCmd.Append("Select  id_Expediente, id_documento, id_colegiado_sociedad, Documentos_Colegiados_Sociedades_Funciones.id_funcion, codigo As funcion,equivalencia_nuevas_funciones,equivalencia_nuevas_funciones_codigo ")
            ' iIdColegiado > 0 changes both the column list and the filter. Callers that read
            ' id_colegiado from the result must pass a positive id, because otherwise that column
            ' is absent from the rows.
            If iIdColegiado > 0 Then
                sbCmd.Append(", id_colegiado ")
            End If
            sbCmd.Append(" ,Documentos_Colegiados_Sociedades_Funciones.fecha_inicial ")
            sbCmd.Append(" From Documentos_Colegiados_Sociedades_Funciones inner join tipos_documentos_funciones_colegiados On Documentos_Colegiados_Sociedades_Funciones.id_funcion=tipos_documentos_funciones_colegiados.id_funcion ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            If iIdDocumento > 0 Then
                sbCmd.Append(" And id_documento = ")
                sbCmd.Append(iIdDocumento)
            End If
            ' With expediente 15, documento 3, colegiado 7 and sociedad 9 the WHERE reads
            ' "id_expediente = 15 And id_documento = 3 And id_colegiado = 7 And
            ' id_colegiado_sociedad = 9 And ...Fecha_Final Is null".
            If iIdColegiado > 0 Then
                sbCmd.Append(" And id_colegiado = ")
                sbCmd.Append(iIdColegiado)
                sbCmd.Append(" ")
            End If
            ' The sociedad filter is always emitted, so this query is always limited to a single
            ' sociedad.
            sbCmd.Append("And id_colegiado_sociedad = ")
            sbCmd.Append(iIdColegiadoSociedad)
            sbCmd.Append(" And Documentos_Colegiados_Sociedades_Funciones.Fecha_Final Is null ")
            sbCmd.Append(" order by Documentos_Colegiados_Sociedades_Funciones.id_funcion ")
            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds an INSERT of one encargante into documentos_encargantes with porcentaje and irpf.
    ''' Extra audit columns and their values are supplied by the caller as ready-made SQL fragments.
    ''' </summary>
    Friend Function dbCmdInsertEncarganteDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEncargante As Integer, ByVal fPorcentaje As Single, ByVal iIrpf As Integer, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(436)

            sbCmd.Append("INSERT INTO documentos_encargantes ( id_expediente , id_documento, ")
            sbCmd.Append("id_encargante , porcentaje, irpf ")
            ' sAuditInsertInto is spliced in right after "irpf " and before the closing
            ' parenthesis. It must therefore begin with a comma, and it must list the same number
            ' of columns, in the same order, as sAuditInsertValues supplies values at the end of
            ' the VALUES list.
            sbCmd.Append(sAuditInsertInto)
            sbCmd.Append(") VALUES ( ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" , ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" , ")
            sbCmd.Append(iIdEncargante)
            sbCmd.Append(" , ")
            ' Only porcentaje goes through FromNumber. The ids and iIrpf are appended as raw
            ' integers. For example, iIrpf = 15 becomes the literal 15.
            sbCmd.Append(" " & Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje) & "")
            sbCmd.Append(" , ")
            sbCmd.Append(iIrpf)
            sbCmd.Append(" ")
            sbCmd.Append(sAuditInsertValues)
            sbCmd.Append(" ) ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds the profesional counterpart of the encargante insert into documentos_profesionales,
    ''' adding a firma column after irpf. The caller supplies the same kind of audit column and
    ''' value fragments.
    ''' </summary>
    Friend Function dbCmdInsertProfesionalDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdProfesional As Integer, ByVal fPorcentaje As Single, ByVal iIrpf As Integer, ByVal ifirma As Integer, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(436)

            sbCmd.Append("INSERT INTO documentos_profesionales ( id_expediente , id_documento , ")
            sbCmd.Append("id_profesional , porcentaje,irpf, firma ")
            sbCmd.Append(sAuditInsertInto)
            sbCmd.Append(") VALUES ( ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" , ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" , ")
            sbCmd.Append(iIdProfesional)
            sbCmd.Append(" , ")
            sbCmd.Append(" " & Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje) & "")
            sbCmd.Append(" , ")
            sbCmd.Append(iIrpf)
            sbCmd.Append(" ")
            sbCmd.Append(" , ")
            ' firma is the last built-in value. sAuditInsertValues follows it with no separator of
            ' its own, so the fragment must carry its own leading comma and spacing to match the
            ' columns in sAuditInsertInto.
            sbCmd.Append(" " & Database.Item("DBCentral").QueryLiteral.FromNumber(ifirma) & "")
            sbCmd.Append(sAuditInsertValues)
            sbCmd.Append(" ) ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds an INSERT into histo_encargantes_expediente that records an encargante against a
    ''' document, with fecha_inicial set to the build-time Now. sInsertInto and sInsertValues extend
    ''' the column and value lists in the same way the audit fragments do in the inserts above.
    ''' </summary>
    Friend Function dbCmdInsertEncarganteEnHistorico(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEncargante As Integer, ByVal sInsertInto As String, ByVal sInsertValues As String) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(500)

            sbCmd.Append("INSERT INTO histo_encargantes_expediente ( id_expediente , id_documento , ")
            sbCmd.Append("id_encargante , fecha_inicial ")
            sbCmd.Append(sInsertInto)
            sbCmd.Append(") VALUES ( ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" , ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" , ")
            sbCmd.Append(iIdEncargante)
            sbCmd.Append(" , ")
            ' fecha_inicial is produced here rather than by the caller, so the history start date
            ' is when this command was created, not when it runs.
            sbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sbCmd.Append(sInsertValues)
            sbCmd.Append(" ) ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds an UPDATE that changes only porcentaje on one documentos_encargantes row and stamps
    ''' the modification date and user. Identity data such as nif or nombre is handled by the
    ''' DatosEntidad builder below.
    ''' </summary>
    Friend Function dbCmdUpdateEncarganteDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEncargante As Integer, ByVal fPorcentaje As Single, ByVal sUsuario As String) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(514)

            sbCmd.Append("UPDATE documentos_encargantes Set porcentaje = ")
            ' fPorcentaje is formatted by FromNumber, while the three keys in the WHERE clause are
            ' appended as raw integers.
            sbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje))
            sbCmd.Append(" , ultima_modificacion_fecha ")
            sbCmd.Append("= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ", ultima_modificacion_usuario = ")
            sbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sbCmd.Append(" ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" AND id_documento = ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" ")
            sbCmd.Append("AND id_encargante = ")
            sbCmd.Append(iIdEncargante)
            sbCmd.Append(" ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds an UPDATE that overwrites the stored identity and contact fields of one encargante on
    ''' a document: nif, nombre, both apellidos, domicilio, mail and telefono. All seven columns are
    ''' always written, so a caller changing only one of them must still pass the current values of
    ''' the others.
    ''' </summary>
    Friend Function dbCmdUpdateEncarganteDocumentoDatosEntidad(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEncargante As Integer, ByVal sNif As String, ByVal sNombre As String, ByVal sApellido1 As String, ByVal sApellido2 As String, ByVal sDomicilio As String, ByVal sMail As String, ByVal sTelefono As String, ByVal sUsuario As String) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(514)

            sbCmd.Append("UPDATE documentos_encargantes Set  ")
            ' Each text field goes through FromString, the same helper used for the modification
            ' user.
            sbCmd.Append(" nif = " & Database.Item("DBCentral").QueryLiteral.FromString(sNif))
            sbCmd.Append(" , nombre = " & Database.Item("DBCentral").QueryLiteral.FromString(sNombre))
            sbCmd.Append(" , apellido1 = " & Database.Item("DBCentral").QueryLiteral.FromString(sApellido1))
            sbCmd.Append(" , apellido2 = " & Database.Item("DBCentral").QueryLiteral.FromString(sApellido2))
            sbCmd.Append(" , domicilio = " & Database.Item("DBCentral").QueryLiteral.FromString(sDomicilio))
            sbCmd.Append(" , mail = " & Database.Item("DBCentral").QueryLiteral.FromString(sMail))
            sbCmd.Append(" , telefono = " & Database.Item("DBCentral").QueryLiteral.FromString(sTelefono))
            sbCmd.Append(" , ultima_modificacion_fecha ")
            sbCmd.Append("= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ", ultima_modificacion_usuario = ")
            sbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sbCmd.Append(" ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" AND id_documento = ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" ")
            sbCmd.Append("AND id_encargante = ")
            sbCmd.Append(iIdEncargante)
            sbCmd.Append(" ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Same identity and contact overwrite as the encargante version, applied to
    ''' documentos_profesionales and keyed by id_profesional. Again, all seven columns are written
    ''' on every call.
    ''' </summary>
    Friend Function dbCmdUpdateProfesionalDocumentoDatosEntidad(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdProfesional As Integer, ByVal sNif As String, ByVal sNombre As String, ByVal sApellido1 As String, ByVal sApellido2 As String, ByVal sDomicilio As String, ByVal sMail As String, ByVal sTelefono As String, ByVal sUsuario As String) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(514)

            sbCmd.Append("UPDATE documentos_profesionales Set  ")
            sbCmd.Append(" nif = " & Database.Item("DBCentral").QueryLiteral.FromString(sNif))
            sbCmd.Append(" , nombre = " & Database.Item("DBCentral").QueryLiteral.FromString(sNombre))
            sbCmd.Append(" , apellido1 = " & Database.Item("DBCentral").QueryLiteral.FromString(sApellido1))
            sbCmd.Append(" , apellido2 = " & Database.Item("DBCentral").QueryLiteral.FromString(sApellido2))
            sbCmd.Append(" , domicilio = " & Database.Item("DBCentral").QueryLiteral.FromString(sDomicilio))
            sbCmd.Append(" , mail = " & Database.Item("DBCentral").QueryLiteral.FromString(sMail))
            sbCmd.Append(" , telefono = " & Database.Item("DBCentral").QueryLiteral.FromString(sTelefono))
            sbCmd.Append(" , ultima_modificacion_fecha ")
            sbCmd.Append("= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ", ultima_modificacion_usuario = ")
            sbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sbCmd.Append(" ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" AND id_documento = ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" ")
            sbCmd.Append("AND id_profesional = ")
            sbCmd.Append(iIdProfesional)
            sbCmd.Append(" ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds an UPDATE of one documentos_profesionales row that sets porcentaje and firma together
    ''' and stamps the modification date and user. Unlike the sociedad update, firma has no skip
    ''' sentinel. iFirma is a Byte, so it ranges from 0 to 255 and is always written.
    ''' </summary>
    Friend Function dbCmdUpdateProfesionalDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdProfesional As Integer, ByVal fPorcentaje As Single, ByVal iFirma As Byte, ByVal sUsuario As String) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(514)

            sbCmd.Append("UPDATE documentos_profesionales SET porcentaje = ")
            sbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje))
            sbCmd.Append(" , firma ")
            ' FromNumber receives the Byte iFirma. For example, iFirma = 1 yields "firma = 1" in
            ' the SET list.
            sbCmd.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iFirma) & " ")
            sbCmd.Append(" , ultima_modificacion_fecha ")
            sbCmd.Append("= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ", ultima_modificacion_usuario = ")
            sbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sbCmd.Append(" ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" AND id_documento = ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" ")
            sbCmd.Append("AND id_profesional = ")
            sbCmd.Append(iIdProfesional)
            sbCmd.Append(" ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds a DELETE of one encargante's row from documentos_encargantes for a document. It
    ''' touches only that table, while representantes in encargantes_representantes are removed by
    ''' their own builders below.
    ''' </summary>
    Friend Function dbCmdDeleteEncarganteDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEncargante As Integer) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(307)

            sbCmd.Append("DELETE ")
            sbCmd.Append("FROM documentos_encargantes ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" AND id_documento = ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" ")
            sbCmd.Append("AND id_encargante = ")
            sbCmd.Append(iIdEncargante)
            sbCmd.Append(" ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds a DELETE of one profesional's row from documentos_profesionales for a document, keyed
    ''' exactly like the profesional inserts and updates above.
    ''' </summary>
    Friend Function dbCmdDeleteProfesionalDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdProfesional As Integer) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(307)

            sbCmd.Append("DELETE ")
            sbCmd.Append("FROM documentos_profesionales ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" AND id_documento = ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" ")
            sbCmd.Append("AND id_profesional = ")
            sbCmd.Append(iIdProfesional)
            sbCmd.Append(" ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds a DELETE that removes, from encargantes_representantes, every representante linked to
    ''' one encargante on a document. The filter is expediente, documento and encargante, with no
    ''' representante condition.
    ''' </summary>
    Friend Function dbCmdDeleteRepresentantesEncarganteDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEncargante As Integer) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(307)

            sbCmd.Append("DELETE  ")
            sbCmd.Append("FROM encargantes_representantes ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" AND id_documento = ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" ")
            sbCmd.Append("AND id_encargante = ")
            sbCmd.Append(iIdEncargante)
            sbCmd.Append(" ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds a DELETE on the same encargantes_representantes table but filtered by
    ''' id_representante instead of id_encargante. It removes that representante from the document
    ''' for every encargante it is linked to.
    ''' </summary>
    Friend Function dbCmdDeleteRepresentanteDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdRepresentante As Integer) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(307)

            sbCmd.Append("DELETE ")
            sbCmd.Append("FROM encargantes_representantes ")
            sbCmd.Append("WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" AND id_documento = ")
            sbCmd.Append(iIdDocumento)
            sbCmd.Append(" ")
            sbCmd.Append("AND id_representante = ")
            sbCmd.Append(iIdRepresentante)
            sbCmd.Append(" ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then oDBCmd.Dispose()
            oDBCmd = Nothing
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

    ''' <summary>
    ''' Builds an UPDATE of the documentos row for one expediente and document that sets
    ''' enviocompleto to 1 or 0. The caller supplies an audit SET fragment that is appended before
    ''' the WHERE clause.
    ''' </summary>
    Friend Function dbCmdUpdateEnvioCompleto(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bCompleto As Boolean, ByVal sAuditUpdate As String) As IDbCommand
        Dim sbCmd As StringBuilder
        Dim oDBCmd As IDbCommand
        Try
            sbCmd = New StringBuilder(295)

            ' IIf picks the literal text, so True produces "enviocompleto = 1" and False produces
            ' "enviocompleto = 0". No QueryLiteral helper is involved.
            sbCmd.Append("UPDATE documentos SET enviocompleto = " & IIf(bCompleto, "1", "0") & " ")
            ' sAuditUpdate lands between the enviocompleto assignment and WHERE. Any assignments
            ' it carries must continue the SET list, so they must begin with a comma.
            sbCmd.Append(" " & sAuditUpdate)
            sbCmd.Append(" WHERE id_expediente = ")
            sbCmd.Append(iIdExpediente)
            sbCmd.Append(" AND id_documento = ")
            sbCmd.Append(iIdDocumento)
            ' The ids are raw integers. Expediente 15 and documento 3 give "WHERE id_expediente =
            ' 15 AND id_documento = 3".
            sbCmd.Append(" ")

            oDBCmd = Database.Item("DBCentral").NewCommand(sbCmd.ToString)
        Catch ex As Exception
            If Not oDBCmd Is Nothing Then
                oDBCmd.Dispose()
                oDBCmd = Nothing
            End If
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Generic.Log.LogSavedException

        Finally
            sbCmd = Nothing
        End Try

        Return oDBCmd
    End Function

#End Region

End Module

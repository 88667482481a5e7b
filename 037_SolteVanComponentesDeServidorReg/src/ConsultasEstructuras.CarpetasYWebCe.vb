' Builds the SQL commands that read document structures, their folders, attached files and signer
' certificates from the "DBCentral" database. Each function writes its SQL text into a
' StringBuilder, embeds numeric arguments through QueryLiteral.FromNumber, and returns an
' IDbCommand that has not been run, so the caller must execute and dispose it. Several queries can
' be chained: the DataTable parameters read an id_estructura or id_archivo column, so rows from
' one query can narrow the next. Every function handles errors the same way: it logs the original
' exception through LogServer and throws Generic.Log.LogSavedException, so callers never see the
' underlying exception type.
Imports System.Text
Imports Generic.Log.Server
Imports Generic.Databases

Partial Friend Module ConsultasEstructuras

#Region "Consultas SELECT"
    ''' <summary>
    ''' Takes no parameters and returns a command for the distinct Id_Documentacion values from
    ''' TIPOS_Grupos_Documentales_documentacion that match the filter below.
    ''' </summary>
    Friend Function dbCmdSelectCarpetasDocumentacionSinSelloSiNoFirmaColegiado() As IDbCommand
        Try
            Dim oSQL As New StringBuilder(500)

            oSQL.Append(" Select distinct Id_Documentacion ")
            ' A row qualifies if its modalidad_sellado is 2 or its Id_Documentacion is -1, so the
            ' Id_Documentacion -1 row is returned whatever its modalidad_sellado.
            oSQL.Append(" From TIPOS_Grupos_Documentales_documentacion where (modalidad_sellado=2 Or (Id_Documentacion = -1 )) ")

            ' The command is returned straight from NewCommand, so there is no local command to
            ' dispose if an error occurs.
            Return Database.Item("DBCentral").NewCommand(oSQL.ToString)
        Catch excepcion As Exception
            'registrar el error
            LogServer.SaveErrorInLogFile(excepcion)
            ' The original exception is already in the log file, so callers get a
            ' LogSavedException and should not log the error again.
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the child structures of iIdEstructuraPadre, each joined to its documentation-type
    ''' settings and to its parent's title and type order. bModoHistorico widens the parent filter
    ''' and removes the filter on currently open rows.
    ''' </summary>
    Friend Function dbCmdSelectEstructurasDocumentalesHijasconInfoCarpetaPadre(ByVal iIdEstructuraPadre As Integer, ByVal bModoHistorico As Boolean) As IDbCommand
        Dim oComando As IDbCommand
        Dim oSQL As StringBuilder
        Try
            oSQL = New StringBuilder(313)


            ' The column aliases (Id_Trabajo for id_documento, Entrega_Cerrada for envio_completo)
            ' are the names readers of the result depend on, so renaming one changes the result's
            ' schema.
            oSQL.Append("Select distinct estructura_documental.id_expediente As Id_Expediente, estructura_documental.id_documento As Id_Trabajo, estructura_documental.id_estructura  As Id_Estructura, estructura_documental.id_estructura_padre As Id_Estructura_Padre, estructura_documental.id_tipo_estructura As Id_Tipo_Estructura")
            ' When the child has no id_documentacion of its own, coalesce takes the parent's
            ' value, so children inherit their folder's documentation type.
            oSQL.Append(", estructura_documental.titulo  As Titulo, Estructura_Documental_Padre.Titulo As Titulo_Padre, estructura_documental.envio_completo As Entrega_Cerrada, estructura_documental.fecha_inicial As Fecha_Inicial, estructura_documental.fecha_final As Fecha_Final, estructura_documental.id_grupo_documental As Id_Grupo_Documental, coalesce(estructura_documental.id_documentacion, Estructura_Documental_Padre.Id_Documentacion) As Id_Documentacion  ")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Permite_Anexar_Archivos, TIPOS_Grupos_Documentales_Documentacion.Nivel_Documentacion ")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Permitir_Archivos_No_Firmados, TIPOS_Grupos_Documentales_Documentacion.Archivo_Requerido ")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Numero_Maximo_Archivos_Permitidos, TIPOS_Grupos_Documentales_Documentacion.Carpeta_Contraida")
            ' Orden_Documentacion falls back to the parent's documentation-type order when the
            ' child has no type row. Orden is the structure's own position within its parent.
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Proporcion_Tamanho_Maximo_Archivos, coalesce(TIPOS_Grupos_Documentales_Documentacion.orden, TIPOS_Grupos_Documentales_Documentacion_Padre.orden) As Orden_Documentacion, estructura_documental.Orden As Orden   ")
            oSQL.Append(" From Estructura_Documental ")
            ' The joins are LEFT OUTER, so a structure with no matching type row or no parent is
            ' still returned, and the joined columns come back null.
            oSQL.Append(" LEFT OUTER Join TIPOS_Grupos_Documentales_Documentacion On Estructura_Documental.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental  ")
            oSQL.Append(" And Estructura_Documental.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion LEFT OUTER Join  Estructura_Documental As Estructura_Documental_Padre  ")
            oSQL.Append(" On Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_Padre.Id_Estructura  ")
            ' The second copy of the type table is aliased _Padre and matched on the parent's
            ' group and documentation ids. It supplies only the fallback order used in the
            ' coalesce above.
            oSQL.Append(" LEFT OUTER Join TIPOS_Grupos_Documentales_Documentacion As TIPOS_Grupos_Documentales_Documentacion_Padre  ")
            oSQL.Append("  On Estructura_Documental_Padre.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion_Padre.Id_Grupo_Documental  ")
            oSQL.Append(" And  Estructura_Documental_Padre.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion_Padre.Id_Documentacion ")
            ' The opening parenthesis is closed at the " ) " below, so the optional OR stays
            ' grouped with the parent filter and is not split off by the AND that may follow.
            oSQL.Append("WHERE (estructura_documental.id_estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre) & " ")
            ' In historic mode, the structure whose own id equals the argument is also returned if
            ' it has no parent. For example, with 10 as the argument you get the children of 10,
            ' plus structure 10 itself if its id_estructura_padre is null.
            If bModoHistorico = True Then
                oSQL.Append(" Or (estructura_documental.id_estructura_padre Is null And estructura_documental.id_estructura= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre) & ") ")

            End If
            oSQL.Append(" ) ")
            ' Outside historic mode, only rows with a null fecha_final are kept, so closed
            ' structures are left out.
            If bModoHistorico = False Then
                oSQL.Append(" And estructura_documental.fecha_final Is null ")
            End If

            ' Sorts by orden and then by title. This SELECT has both Orden and Orden_Documentacion
            ' columns, so check which one orden resolves to before changing either alias.
            oSQL.Append(" order by orden, estructura_documental.titulo ")

            oComando = Database.Item("DBCentral").NewCommand(oSQL.ToString())


            Return oComando
        Catch excepcion As Exception
            ' Disposes any command already created, so a failure does not leave it open. The
            ' caller never receives a command when an exception is raised.
            If Not oComando Is Nothing Then
                oComando.Dispose()
                oComando = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException()
        Finally
            ' This only drops the builder reference. The command returned above does not depend on
            ' it.
            oSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Has the same columns and joins as the child-structure query, but selects every structure of
    ''' one document within one expediente, not the children of a single parent.
    ''' </summary>
    Friend Function dbCmdSelectEstructurasDocumentalesDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, Optional ByVal bIncluirSoloVigentes As Boolean = True) As IDbCommand
        Dim oComando As IDbCommand
        Dim oSQL As StringBuilder
        Try
            oSQL = New StringBuilder(313)


            oSQL.Append("Select distinct estructura_documental.id_expediente As Id_Expediente, estructura_documental.id_documento As Id_Trabajo, estructura_documental.id_estructura  As Id_Estructura, estructura_documental.id_estructura_padre As Id_Estructura_Padre, estructura_documental.id_tipo_estructura As Id_Tipo_Estructura")
            oSQL.Append(", estructura_documental.titulo  As Titulo,  Estructura_Documental_Padre.Titulo As Titulo_Padre,estructura_documental.envio_completo As Entrega_Cerrada, estructura_documental.fecha_inicial As Fecha_Inicial, estructura_documental.fecha_final As Fecha_Final,estructura_documental.id_grupo_documental As Id_Grupo_Documental, coalesce(estructura_documental.id_documentacion ,Estructura_Documental_Padre.Id_Documentacion) As Id_Documentacion  ")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Permite_Anexar_Archivos, TIPOS_Grupos_Documentales_Documentacion.Nivel_Documentacion ")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Permitir_Archivos_No_Firmados, TIPOS_Grupos_Documentales_Documentacion.Archivo_Requerido ")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Numero_Maximo_Archivos_Permitidos, TIPOS_Grupos_Documentales_Documentacion.Carpeta_Contraida")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Proporcion_Tamanho_Maximo_Archivos, coalesce(TIPOS_Grupos_Documentales_Documentacion.orden, TIPOS_Grupos_Documentales_Documentacion_Padre.orden) As Orden_Documentacion, estructura_documental.Orden As Orden   ")
            oSQL.Append(" From Estructura_Documental ")
            oSQL.Append(" LEFT OUTER Join TIPOS_Grupos_Documentales_Documentacion On Estructura_Documental.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental  ")
            oSQL.Append(" And Estructura_Documental.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion LEFT OUTER Join  Estructura_Documental As Estructura_Documental_Padre  ")
            oSQL.Append(" On Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_Padre.Id_Estructura  ")
            oSQL.Append(" LEFT OUTER Join TIPOS_Grupos_Documentales_Documentacion As TIPOS_Grupos_Documentales_Documentacion_Padre  ")
            oSQL.Append("  On Estructura_Documental_Padre.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion_Padre.Id_Grupo_Documental  ")
            oSQL.Append(" And  Estructura_Documental_Padre.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion_Padre.Id_Documentacion ")
            ' Both ids go into the SQL as literals produced by FromNumber, and the two filters are
            ' joined with AND.
            oSQL.Append("WHERE estructura_documental.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

            oSQL.Append(" And estructura_documental.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")


            ' By default, only structures with a null fecha_final are returned. Passing False also
            ' returns structures that have a closing date.
            If bIncluirSoloVigentes = True Then
                oSQL.Append(" And estructura_documental.fecha_final Is null ")
            End If
            oSQL.Append(" order by orden, estructura_documental.titulo ")

            oComando = Database.Item("DBCentral").NewCommand(oSQL.ToString())


            Return oComando
        Catch excepcion As Exception
            If Not oComando Is Nothing Then
                oComando.Dispose()
                oComando = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException()
        Finally
            oSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a single structure by id, with the same column set as the child and document
    ''' queries, including the parent title and the inherited id_documentacion and order.
    ''' </summary>
    Friend Function dbCmdSelectEstructuraDocumentalconInfoCarpetaYPadre(ByVal iIdEstructura As Integer) As IDbCommand
        Dim oComando As IDbCommand
        Dim oSQL As StringBuilder
        Try
            oSQL = New StringBuilder(313)


            oSQL.Append("Select distinct estructura_documental.id_expediente As Id_Expediente, estructura_documental.id_documento As Id_Trabajo, estructura_documental.id_estructura  As Id_Estructura, estructura_documental.id_estructura_padre As Id_Estructura_Padre, estructura_documental.id_tipo_estructura As Id_Tipo_Estructura")
            oSQL.Append(", estructura_documental.titulo  As Titulo,  Estructura_Documental_Padre.Titulo As Titulo_Padre,estructura_documental.envio_completo As Entrega_Cerrada, estructura_documental.fecha_inicial As Fecha_Inicial, estructura_documental.fecha_final As Fecha_Final,estructura_documental.id_grupo_documental As Id_Grupo_Documental,coalesce(estructura_documental.id_documentacion ,Estructura_Documental_Padre.Id_Documentacion) As Id_Documentacion  ")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Permite_Anexar_Archivos, TIPOS_Grupos_Documentales_Documentacion.Nivel_Documentacion ")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Permitir_Archivos_No_Firmados, TIPOS_Grupos_Documentales_Documentacion.Archivo_Requerido ")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Numero_Maximo_Archivos_Permitidos, TIPOS_Grupos_Documentales_Documentacion.Carpeta_Contraida")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Proporcion_Tamanho_Maximo_Archivos, coalesce(TIPOS_Grupos_Documentales_Documentacion.orden, TIPOS_Grupos_Documentales_Documentacion_Padre.orden) As Orden_Documentacion , estructura_documental.orden As Orden ")
            oSQL.Append(" From Estructura_Documental ")
            oSQL.Append(" LEFT OUTER Join TIPOS_Grupos_Documentales_Documentacion On Estructura_Documental.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental  ")
            oSQL.Append(" And Estructura_Documental.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion LEFT OUTER Join  Estructura_Documental As Estructura_Documental_Padre  ")
            oSQL.Append(" On Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_Padre.Id_Estructura  ")
            oSQL.Append(" LEFT OUTER Join TIPOS_Grupos_Documentales_Documentacion As TIPOS_Grupos_Documentales_Documentacion_Padre  ")
            oSQL.Append("  On Estructura_Documental_Padre.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion_Padre.Id_Grupo_Documental  ")
            oSQL.Append(" And  Estructura_Documental_Padre.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion_Padre.Id_Documentacion ")
            ' The parentheses hold only the id test here, but they keep the WHERE shape the child
            ' query uses.
            oSQL.Append("WHERE (estructura_documental.id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

            oSQL.Append(" ) ")
            ' Unlike dbCmdSelectEstructuraDocumentalconInfoCarpeta, this query applies the
            ' open-row filter, so a structure that has a fecha_final is not returned at all.
            oSQL.Append(" And estructura_documental.fecha_final Is null ")

            oSQL.Append(" order by orden, estructura_documental.titulo ")

            oComando = Database.Item("DBCentral").NewCommand(oSQL.ToString())


            Return oComando
        Catch excepcion As Exception
            If Not oComando Is Nothing Then
                oComando.Dispose()
                oComando = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException()
        Finally
            oSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a single structure by id with its folder settings, whether or not it has a
    ''' fecha_final, because this query has no date filter.
    ''' </summary>
    Friend Function dbCmdSelectEstructuraDocumentalconInfoCarpeta(ByVal iIdEstructura As Integer) As IDbCommand
        Dim oComando As IDbCommand
        Dim oSQL As StringBuilder
        Try
            oSQL = New StringBuilder(313)
            oSQL.Append("Select distinct estructura_documental.id_expediente As Id_Expediente, estructura_documental.id_documento As Id_Trabajo, estructura_documental.id_estructura  As Id_Estructura, estructura_documental.id_estructura_padre As Id_Estructura_Padre, estructura_documental.id_tipo_estructura As Id_Tipo_Estructura")
            ' This result differs from the sibling queries: envio_completo is aliased
            ' Envio_Completo, there is no Titulo_Padre, and id_documentacion is the structure's
            ' own value with no parent fallback.
            oSQL.Append(", estructura_documental.titulo  As Titulo,  estructura_documental.envio_completo As Envio_Completo, estructura_documental.fecha_inicial As Fecha_Inicial, estructura_documental.fecha_final As Fecha_Final,estructura_documental.id_grupo_documental As Id_Grupo_Documental, estructura_documental.id_documentacion As Id_Documentacion ")
            ' Here the column named orden holds the documentation-type order, with the parent's
            ' type order as fallback, not the structure's own Orden. This query also adds
            ' Permitir_Archivos_protegidos.
            oSQL.Append(", coalesce(TIPOS_Grupos_Documentales_Documentacion.orden, TIPOS_Grupos_Documentales_Documentacion_Padre.orden) As orden, TIPOS_Grupos_Documentales_Documentacion.Nivel_Documentacion, TIPOS_Grupos_Documentales_Documentacion.Carpeta_Contraida, TIPOS_Grupos_Documentales_Documentacion.Permite_Anexar_Archivos ")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Archivo_Requerido,   TIPOS_Grupos_Documentales_Documentacion.Permitir_Archivos_protegidos ")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Permitir_Archivos_No_Firmados,  TIPOS_Grupos_Documentales_Documentacion.Numero_Maximo_Archivos_Permitidos")
            oSQL.Append(", TIPOS_Grupos_Documentales_Documentacion.Proporcion_Tamanho_Maximo_Archivos  ")

            oSQL.Append(" From Estructura_Documental ")
            oSQL.Append(" LEFT OUTER Join TIPOS_Grupos_Documentales_Documentacion On Estructura_Documental.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental  ")
            oSQL.Append(" And Estructura_Documental.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion LEFT OUTER Join  Estructura_Documental As Estructura_Documental_Padre  ")
            oSQL.Append(" On Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_Padre.Id_Estructura  ")
            oSQL.Append(" LEFT OUTER Join TIPOS_Grupos_Documentales_Documentacion As TIPOS_Grupos_Documentales_Documentacion_Padre  ")
            oSQL.Append("  On Estructura_Documental_Padre.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion_Padre.Id_Grupo_Documental  ")
            oSQL.Append(" And  Estructura_Documental_Padre.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion_Padre.Id_Documentacion ")
            ' There is no ORDER BY because the id filter targets a single structure.
            oSQL.Append("WHERE estructura_documental.id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
            oComando = Database.Item("DBCentral").NewCommand(oSQL.ToString())


            Return oComando
        Catch excepcion As Exception
            If Not oComando Is Nothing Then
                oComando.Dispose()
                oComando = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException()
        Finally
            oSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the files attached under a document's structures. Each file row carries its folder
    ''' title, path, verification status, signed-element id, its parent's documentation settings and
    ''' any protection data in ap.cve. dTableEstructuras limits the results to the id_estructura
    ''' values it lists.
    ''' </summary>
    Friend Function dbCmdSelectWebCeArchivosDeEstructuras(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dTableEstructuras As DataTable, Optional ByVal bIncluirRutaCarpetaCompleta As Boolean = False) As IDbCommand
        Dim oComando As IDbCommand
        Dim oSql As StringBuilder
        Try
            oSql = New StringBuilder(313)
            ' With bIncluirRutaCarpetaCompleta, the Carpeta column can include the grandparent
            ' folder's title in front of the parent's title.
            If bIncluirRutaCarpetaCompleta = True Then
                ' If the grandparent's id_tipo_estructura is 5, Carpeta is just the parent title.
                ' Otherwise the two titles are joined, so a grandparent "A" and a parent "B" give
                ' "A - B".
                oSql.Append(" Select        eda.Id_Archivo, ed.Id_Estructura, ed.Id_Estructura_Padre, (Case edPadrePadre.id_tipo_estructura When 5 Then edPadre.Titulo Else edPadrePadre.Titulo + ' - ' + edPadre.Titulo end) AS Carpeta, ed.Titulo as Archivo, a.Ruta, a.Id_Estatus_Verificado, a.Id_Elemento_Firmado  ")
                oSql.Append(", edpadre.id_documentacion,edpadre.id_grupo_documental,TIPOS_Grupos_Documentales_Documentacion.permitir_archivos_no_firmados, TIPOS_Grupos_Documentales_Documentacion.requiere_firma_tortafen, ed.Orden,ap.cve ")
            Else
                ' By default, Carpeta is the title of the folder that directly holds the file.
                oSql.Append(" SELECT        eda.Id_Archivo, ed.Id_Estructura, ed.Id_Estructura_Padre,  edPadre.Titulo AS Carpeta, ed.Titulo as Archivo, a.Ruta, a.Id_Estatus_Verificado, a.Id_Elemento_Firmado  ")
                oSql.Append(", edpadre.id_documentacion,edpadre.id_grupo_documental,TIPOS_Grupos_Documentales_Documentacion.permitir_archivos_no_firmados, TIPOS_Grupos_Documentales_Documentacion.requiere_firma_tortafen ,ed.Orden, ap.cve")
            End If
            oSql.Append(" From Estructura_Documental As ed INNER Join ")
            oSql.Append(" Estructura_Documental_Archivos As eda On ed.Id_Estructura = eda.Id_Estructura INNER Join  ")
            oSql.Append(" Archivos As a On eda.Id_Archivo = a.Id_Archivo INNER Join  ")
            ' The parent join is INNER, so a structure with no parent row is excluded. The type
            ' settings are taken from the parent folder, not from the file's own structure.
            oSql.Append(" Estructura_Documental As edPadre On ed.Id_Estructura_Padre = edPadre.Id_Estructura LEFT OUTER Join  ")
            ' The protection join is LEFT OUTER, so files without a protection row still appear,
            ' with a null cve.
            oSql.Append(" Archivos_Proteccion As ap On a.Id_Archivo = ap.Id_Archivo LEFT OUTER Join  ")
            ' The grandparent join is LEFT OUTER so that structures only two levels deep still
            ' come back. Only the Carpeta expression uses it.
            oSql.Append(" Estructura_Documental As edPadrePadre On edPadre.Id_Estructura_Padre = edPadrePadre.Id_Estructura LEFT OUTER Join  ")
            oSql.Append(" TIPOS_Grupos_Documentales_Documentacion On edPadre.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion And  ")
            oSql.Append(" edPadre.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental ")
            oSql.Append("WHERE ed.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " And ")
            oSql.Append("ed.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            ' If the table is Nothing, no structure filter is added and every open file of the
            ' document is returned.
            If dTableEstructuras Is Nothing = False Then
                If dTableEstructuras.Rows.Count > 0 Then
                    ' Builds a parenthesised chain of OR comparisons, one for each row, which is
                    ' then appended after the document filter.
                    Dim sWhere As String = "And ( "
                    For Each oRow As DataRow In dTableEstructuras.Rows
                        ' Each row's id_estructura value is converted with CDbl before FromNumber.
                        ' A null or non-numeric value raises an error here, which is logged and
                        ' rethrown as LogSavedException.
                        sWhere = sWhere & " ed.id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(oRow("id_estructura"))) & " OR "
                    Next
                    ' The final comparison against -1 gives the trailing " OR " a right-hand side,
                    ' so one row produces "( ed.id_estructura = x OR ed.id_estructura = -1 )".
                    sWhere = sWhere & "  ed.id_estructura = -1 )"
                    oSql.Append(sWhere)
                Else
                    ' An empty table does not remove the filter. It restricts the query to
                    ' structure id 0, which is different from passing Nothing.
                    oSql.Append("And ed.id_estructura= 0 ")
                End If
            End If
            ' Only file structures with a null fecha_final are returned, whatever the other
            ' options are.
            oSql.Append(" And  ed.fecha_final Is null ")
            ' Sorts by the parent folder's documentation-type order and then by file title. Files
            ' whose parent has no type row have a null order.
            oSql.Append(" order by TIPOS_Grupos_Documentales_Documentacion.orden, ed.titulo")

            oComando = Database.Item("DBCentral").NewCommand(oSql.ToString())

        Catch excepcion As Exception
            If Not oComando Is Nothing Then
                oComando.Dispose()
                oComando = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException()
        Finally
            oSql = Nothing
        End Try
        ' The return is outside the Try, so any failure leaves the function through the Throw in
        ' the Catch, and a caller never receives Nothing.
        Return oComando
    End Function
    ''' <summary>
    ''' Returns the distinct parent-folder ids of the given file structures, limited to parents
    ''' whose id_tipo_estructura is 1 or 2 and to structures that actually have a row in Archivos.
    ''' </summary>
    Friend Function dbCmdSelectWebCeCarpetasDeEstructurasArchivo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dTableEstructuras As DataTable) As IDbCommand
        Dim oComando As IDbCommand
        Dim oSql As StringBuilder
        Try
            oSql = New StringBuilder(313)

            ' Only the parent id is selected, so the joins serve purely as filters. The TIPOS join
            ' is LEFT OUTER and, since none of its columns are selected or filtered, it does not
            ' narrow the result.
            oSql.Append(" Select  distinct ed.Id_Estructura_Padre ")
            oSql.Append(" From Estructura_Documental As ed INNER Join  ")
            oSql.Append(" Estructura_Documental_Archivos As eda On ed.Id_Estructura = eda.Id_Estructura INNER Join  ")
            oSql.Append(" Archivos As a On eda.Id_Archivo = a.Id_Archivo INNER Join  ")
            oSql.Append(" Estructura_Documental As edPadre On ed.Id_Estructura_Padre = edPadre.Id_Estructura left outer Join  ")
            oSql.Append(" TIPOS_Grupos_Documentales_Documentacion On edPadre.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion And  ")
            oSql.Append(" edPadre.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental ")
            oSql.Append("WHERE ed.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " And ")
            oSql.Append("ed.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' The parent's type filter applies in every case, including when dTableEstructuras is
            ' Nothing.
            oSql.Append(" And edpadre.id_tipo_estructura In (1,2) ")
            If dTableEstructuras Is Nothing = False Then
                If dTableEstructuras.Rows.Count > 0 Then
                    ' Builds an IN list instead of the OR chain used by
                    ' dbCmdSelectWebCeArchivosDeEstructuras. A trailing comma is added after each
                    ' value and removed after the loop.
                    Dim sWhere As String = "And ed.id_estructura In ("
                    For Each oRow As DataRow In dTableEstructuras.Rows
                        sWhere = sWhere & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(oRow("id_estructura"))) & ","
                    Next
                    ' Removes the last comma, so two rows give "In (a,b)". The empty-table case
                    ' goes to the other branch, so the list always holds at least one value here.
                    sWhere = sWhere.Substring(0, sWhere.Length - 1)
                    sWhere = sWhere & ")"
                    oSql.Append(sWhere)
                Else
                    ' As in the file query, an empty table narrows the result to structure id 0
                    ' instead of dropping the filter.
                    oSql.Append("And ed.id_estructura= 0")
                End If
            End If
            ' Keeps only child structures with a null fecha_final. The parent's own fecha_final is
            ' not checked.
            oSql.Append(" And  ed.fecha_final Is null ")

            oComando = Database.Item("DBCentral").NewCommand(oSql.ToString())

        Catch excepcion As Exception
            If Not oComando Is Nothing Then
                oComando.Dispose()
                oComando = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException()
        Finally
            oSql = Nothing
        End Try
        Return oComando
    End Function
    ''' <summary>
    ''' Overload that takes a single structure id. It wraps the id in a one-row table and reuses the
    ''' DataTable version with the short folder title.
    ''' </summary>
    Friend Function dbCmdSelectWebCeArchivosDeEstructuras(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructura As Integer) As IDbCommand
        Dim oSql As StringBuilder
        Dim oComando As IDbCommand
        Dim odataTableEstructuras As New DataTable
        Try
            ' The column must be named id_estructura, because the DataTable overload reads each
            ' row by that name.
            odataTableEstructuras.Columns.Add("id_estructura", Type.GetType("System.Int32"))
            ' Rows.Add with a single value fills the only column, so the table holds exactly this
            ' one id.
            odataTableEstructuras.Rows.Add(iIdEstructura)
            ' bIncluirRutaCarpetaCompleta is not passed, so it keeps its default of False and
            ' Carpeta is the direct parent's title.
            Return dbCmdSelectWebCeArchivosDeEstructuras(iIdExpediente, iIdDocumento, odataTableEstructuras)
        Catch excepcion As Exception
            If Not oComando Is Nothing Then
                oComando.Dispose()
                oComando = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException()
        Finally
            oSql = Nothing
        End Try
    End Function
    'Obtiene datos de firmantes de certificados TORTAFEN
    Friend Function dbCmdSelectWebCeCertificadosDeFirmaTORTAFEN(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dTableArchivos As DataTable) As IDbCommand
        ' Starts at Nothing so the Catch block can test it before disposing.
        Dim oComando As IDbCommand = Nothing
        Dim oSQL As StringBuilder
        Try
            oSQL = New StringBuilder(882)

            ' Returns one row for each distinct combination of file, signed element, signer entity
            ' and signature instance. The signer's name is built from Nombre and both surnames,
            ' the Autoridad_Certificadora column is a fixed text literal, Fecha_Firma is the
            ' instance's last-modified date, and the two trailing nulls are unnamed placeholder
            ' columns.
            oSQL.Append(" SELECT DISTINCT Archivos.Id_Archivo,instancias_firmas.Id_Elemento_Firmado,certificados.Id_Entidad,(Nombre+ ' ' + Apellido1+ ' ' +Apellido2) as Nombre,  Nif,  'ENTIDAD CERTIFICADORA EJEMPLO' as Autoridad_Certificadora, certificados.Numero_Serie,instancias_firmas.ultima_modificacion_Fecha as Fecha_Firma,null ,null ")
            ' The nested INNER JOINs link structure, structure-file, file, signed element,
            ' signature instance, certificate and entity, so a file without a signed element,
            ' signature instance or certificate entity does not appear.
            oSQL.Append(" FROM (DATOS_ENTIDADES_Entidades INNER JOIN (Certificados INNER JOIN ((Elementos_Firmados INNER JOIN ")
            oSQL.Append(" (Archivos INNER JOIN (Estructura_Documental INNER JOIN Estructura_Documental_Archivos ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura) ")
            oSQL.Append(" ON Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) ON Elementos_Firmados.Id_Elemento_Firmado = Archivos.Id_Elemento_Firmado) ")
            oSQL.Append(" INNER JOIN Instancias_Firmas ON Elementos_Firmados.Id_Elemento_Firmado = Instancias_Firmas.Id_Elemento_Firmado) ")
            oSQL.Append(" ON Certificados.Id_Certificado = Instancias_Firmas.Id_Certificado) ON DATOS_ENTIDADES_Entidades.Id_Entidad = Certificados.Id_Entidad) ")
            ' The person join is INNER as well, so only certificates whose entity has a row in
            ' DATOS_ENTIDADES_Personas are returned.
            oSQL.Append(" INNER JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")

            ' The expediente and document filters are each in their own parentheses and joined
            ' with AND. They apply to the structure that holds each file.
            oSQL.Append("WHERE ( estructura_documental.id_expediente = ")
            oSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSQL.Append(" ) ")
            oSQL.Append("AND ( estructura_documental.id_documento = ")
            oSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSQL.Append(" ) ")

            ' If the table is Nothing, signers are returned for every signed file of the document.
            ' An empty table narrows the query to file id 0.
            If dTableArchivos Is Nothing = False Then
                If dTableArchivos.Rows.Count > 0 Then
                    Dim sWhere As String = "And archivos.id_archivo in ("
                    For Each oRow As DataRow In dTableArchivos.Rows
                        ' Reads the id_archivo column, not id_estructura, so the caller must pass
                        ' file rows, such as the Id_Archivo values from the file query after the
                        ' column lookup matches.
                        sWhere = sWhere & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(oRow("id_archivo"))) & ","
                    Next
                    ' Removes the trailing comma, so three rows give "in (a,b,c)".
                    sWhere = sWhere.Substring(0, sWhere.Length - 1)
                    sWhere = sWhere & ")"
                    oSQL.Append(sWhere)
                Else
                    oSQL.Append("And archivos.id_archivo =0")
                End If
            End If

            ' The command is built only after the full text is assembled. If building the filter
            ' fails, there is no command yet, and the Catch just logs and rethrows.
            oComando = Database.Item("DBCentral").NewCommand(oSQL.ToString())

            Return oComando
        Catch excepcion As Exception
            If oComando Is Nothing = False Then
                oComando.Dispose()
                oComando = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException()
        Finally
            oSQL = Nothing
        End Try
    End Function

#End Region

End Module

' Builds, without running, SQL commands against the "DBCentral" database for document structures,
' file stores and the serial numbers of signatures on submitted files. Each function assembles SQL
' text in a StringBuilder and embeds every argument as a literal formatted by that database's
' QueryLiteral helpers. It then returns the unexecuted command from NewCommand, leaving execution
' to the caller. On failure the exception is written through LogServer.SaveErrorInLogFile and a
' LogSavedException is thrown in its place. Three short overloads of the presented-documents
' serial-number query delegate to its full version, using Date.MinValue, -1 and "" to mean "no
' filter".
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports System.Text
Imports SolteVan.ComponentesDeServidor
Partial Friend Module ConsultasEstructuras

    ''' <summary>
    ''' Lists the documentation folders of a version's document structure. The version row leads to
    ''' its structure, and the structure leads to the group/documentation pair and then to the
    ''' documentation type. The query returns the version id (aliased Expr1), documentation id,
    ''' Opcional, Orden and the type's Descripcion.
    ''' </summary>
    Friend Function dbCmdSelectEstructurasCarpetasDeVersion(ByVal iIdVersion As Integer) As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder
            sb.Append("SELECT TP_Versiones_Estructura_Documental.Id_Version AS Expr1, TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion, ")
            sb.Append(" TIPOS_Grupos_Documentales_Documentacion.Opcional, TIPOS_Grupos_Documentales_Documentacion.Orden, TIPOS_Documentacion.Descripcion ")
            sb.Append(" FROM (Tp_Versiones_Estructura_Documental INNER JOIN Estructura_Documental ON Tp_Versiones_Estructura_Documental.Id_Estructura = Estructura_Documental.Id_Estructura) ")
            sb.Append(" INNER JOIN (TIPOS_Grupos_Documentales_Documentacion INNER JOIN TIPOS_Documentacion ON TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion = TIPOS_Documentacion.Id_Documentacion) ")
            ' The structure row must match the group-documentation row on both group and
            ' documentation id, so a documentation type that belongs to another group is not
            ' picked up.
            sb.Append(" ON (Estructura_Documental.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental) AND (Estructura_Documental.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion) ")
            ' The WHERE has no leading space of its own and relies on the previous fragment ending
            ' in one; keep that trailing space if the fragments are edited.
            sb.Append("WHERE TP_Versiones_Estructura_Documental.Id_Version = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdVersion))

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            ' Every function in this module uses the same catch pattern: the real exception goes
            ' only to the log file, and the caller sees just LogSavedException, so the details
            ' have to be read from the log.
            If dbCmdSelectEstructurasCarpetasDeVersion IsNot Nothing Then
                dbCmdSelectEstructurasCarpetasDeVersion.Dispose()
                dbCmdSelectEstructurasCarpetasDeVersion = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Clearing the builder reference in Finally has no effect on the returned command,
            ' which already holds its own copy of the SQL text.
            sb = Nothing
        End Try

    End Function

#Region "EVOLUTIVO 2"
    ''' <summary>
    ''' Sets the Orden of one structure row by its id; an id that matches no row produces an update
    ''' of zero rows, not an error.
    ''' </summary>
    Friend Function dbCmdUpdateOrdenEstructura(ByVal iIdEstructura As Integer, ByVal iOrden As Integer) As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder
            sb.Append("UPDATE Estructura_Documental ")
            sb.Append("SET Orden = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iOrden))
            sb.Append(" WHERE Id_Estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdUpdateOrdenEstructura IsNot Nothing Then
                dbCmdUpdateOrdenEstructura.Dispose()
                dbCmdUpdateOrdenEstructura = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Changes a structure's title and stamps the modification columns. The title is quoted by
    ''' FromString, the date is Now at the moment the command is built rather than when it runs, and
    ''' the user column receives a fixed text literal.
    ''' </summary>
    Friend Function dbCmdUpdateTituloEstructura(ByVal iIdEstructura As Integer, ByVal sTitulo As String) As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder
            sb.Append("UPDATE Estructura_Documental ")
            sb.Append("SET titulo = " & Database.Item("DBCentral").QueryLiteral.FromString(sTitulo))
            sb.Append(", ultima_modificacion_fecha= " & Database.Item("DBCentral").QueryLiteral.FromDate(Now))
            sb.Append(", ultima_modificacion_usuario= 'sa update título'")
            sb.Append(" WHERE Id_Estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdUpdateTituloEstructura IsNot Nothing Then
                dbCmdUpdateTituloEstructura.Dispose()
                dbCmdUpdateTituloEstructura = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try

    End Function

#End Region

#Region "Arquitectos - Ramas de documentos"
    ''' <summary>
    ''' Selects branch documentation types for one branch type. Passing -1 for section or grouping
    ''' drops that condition. For example, section -1, grouping 7 and bSoloEstructurasActivas True
    ''' give "WHERE id_tipo_rama = n and id_tipo_agrupacion = 7 And Fecha_final is null".
    ''' </summary>
    Friend Function dbCmdSelectTpTiposDocumentacionDeTipoRama(ByVal iTipoRama As ComponentesDeServidor.Constantes.TiposRamas,
                                                              ByVal iTipoSeccion As Integer, ByVal iTipoAgrupacion As Integer,
                                                              ByVal bSoloEstructurasActivas As Boolean) As IDbCommand
        Dim sb As StringBuilder

        Try
            ' The capacity 313 only sizes the builder's first buffer; longer text just makes it
            ' grow.
            sb = New StringBuilder(313)

            sb.Append("SELECT * ")
            sb.Append("FROM tipos_tp_ramas_documentacion ")
            ' The enum argument is passed to FromNumber, so the SQL compares against its
            ' underlying numeric value.
            sb.Append(" WHERE id_tipo_rama = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iTipoRama) & "  ")
            If iTipoSeccion <> -1 Then sb.Append(" and id_tipo_seccion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iTipoSeccion) & "  ")
            If iTipoAgrupacion <> -1 Then sb.Append(" and id_tipo_agrupacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iTipoAgrupacion) & "  ")
            ' Rows with a null Fecha_final are treated as active, so True limits the result to
            ' rows without an end date.
            If bSoloEstructurasActivas Then sb.Append(" And Fecha_final is null ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdSelectTpTiposDocumentacionDeTipoRama IsNot Nothing Then
                dbCmdSelectTpTiposDocumentacionDeTipoRama.Dispose()
                dbCmdSelectTpTiposDocumentacionDeTipoRama = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the Ruta of the store that holds one file. The inner join means a file whose
    ''' id_almacen is null gives no row at all.
    ''' </summary>
    Friend Function dbCmdSelectRutaAlmacenArchivo(ByVal iIdArchivo As Integer) As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(326)


            sb.Append("SELECT almacenes.Ruta ")
            sb.Append("FROM almacenes  ")
            sb.Append(" INNER JOIN archivos  ON almacenes.id_almacen = archivos.id_almacen ")
            sb.Append(" WHERE ( ( id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ) ) ")
            sb.Append("  ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdSelectRutaAlmacenArchivo IsNot Nothing Then
                dbCmdSelectRutaAlmacenArchivo.Dispose()
                dbCmdSelectRutaAlmacenArchivo = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function
    Friend Function dbCmdSelectRutaAbsolutaAlmacenArchivo(ByVal iIdArchivo As Integer) As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(326)


            sb.Append("SELECT almacenes.RutaAbsoluta ")
            sb.Append("FROM almacenes  ")
            ' Unlike the Ruta query above, a null id_almacen is turned into 0, so such a file is
            ' matched to the store with id 0 if that row exists.
            sb.Append(" INNER JOIN archivos  ON almacenes.id_almacen = isnull(archivos.id_almacen,0) ")
            sb.Append(" WHERE ( ( id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ) ) ")
            sb.Append("  ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdSelectRutaAbsolutaAlmacenArchivo IsNot Nothing Then
                dbCmdSelectRutaAbsolutaAlmacenArchivo.Dispose()
                dbCmdSelectRutaAbsolutaAlmacenArchivo = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The current store is any store with Activo=1 and no fecha_final; nothing here limits the
    ''' result to one row, so if several stores qualify each is returned.
    ''' </summary>
    Friend Function dbCmdSelectRutaAbsolutaAlmacenActual() As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(326)


            sb.Append("SELECT RutaAbsoluta ")
            sb.Append("FROM almacenes  ")
            sb.Append(" WHERE Activo=1 and fecha_final is null")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdSelectRutaAbsolutaAlmacenActual IsNot Nothing Then
                dbCmdSelectRutaAbsolutaAlmacenActual.Dispose()
                dbCmdSelectRutaAbsolutaAlmacenActual = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same Activo/fecha_final condition as the absolute-path and id queries, so all three
    ''' agree on which store counts as current.
    ''' </summary>
    Friend Function dbCmdSelectRutaAlmacenActual() As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(326)


            sb.Append("SELECT Ruta ")
            sb.Append("FROM almacenes  ")
            sb.Append(" WHERE Activo=1 and fecha_final is null")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdSelectRutaAlmacenActual IsNot Nothing Then
                dbCmdSelectRutaAlmacenActual.Dispose()
                dbCmdSelectRutaAlmacenActual = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same filter as the two path queries, returning the store id instead of a path.
    ''' </summary>
    Friend Function dbCmdSelectIdAlmacenActual() As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(326)


            sb.Append("SELECT Id_Almacen ")
            sb.Append("FROM almacenes  ")
            sb.Append(" WHERE Activo=1 and fecha_final is null")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdSelectIdAlmacenActual IsNot Nothing Then
                dbCmdSelectIdAlmacenActual.Dispose()
                dbCmdSelectIdAlmacenActual = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Moves every file of an expediente to the given store by rewriting Archivos.ID_ALMACEN with
    ''' UPDATE ... FROM. The nested ONs join structures to their file links first, then to Archivos,
    ''' and then right-outer-join Almacenes. Because of that outer join, files whose current store
    ''' is null or missing are still updated. The expediente filter on Estructura_Documental decides
    ''' which files are touched.
    ''' </summary>
    Friend Function dbCmdUpdateIdAlmacenEnArchivosDeExpediente(ByVal iIdExpediente As Integer, ByVal iIdAlmacen As Integer) As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(173)
            sb.Append(" UPDATE ARCHIVOS SET ID_ALMACEN= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAlmacen) & " ")
            sb.Append(" FROM         Almacenes RIGHT OUTER JOIN ")
            sb.Append(" Archivos INNER JOIN ")
            sb.Append(" Estructura_Documental INNER JOIN ")
            sb.Append(" Estructura_Documental_Archivos ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ON  ")
            sb.Append(" Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo ON Almacenes.Id_Almacen = Archivos.Id_Almacen ")
            sb.Append(" WHERE     Estructura_Documental.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdUpdateIdAlmacenEnArchivosDeExpediente IsNot Nothing Then
                dbCmdUpdateIdAlmacenEnArchivosDeExpediente.Dispose()
                dbCmdUpdateIdAlmacenEnArchivosDeExpediente = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same update as the expediente version, narrowed by one more condition to the files of a
    ''' single document within that expediente.
    ''' </summary>
    Friend Function dbCmdUpdateIdAlmacenEnArchivosDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdAlmacen As Integer) As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(173)
            sb.Append(" UPDATE ARCHIVOS SET ID_ALMACEN= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAlmacen) & " ")
            sb.Append(" FROM         Almacenes RIGHT OUTER JOIN ")
            sb.Append(" Archivos INNER JOIN ")
            sb.Append(" Estructura_Documental INNER JOIN ")
            sb.Append(" Estructura_Documental_Archivos ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ON  ")
            sb.Append(" Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo ON Almacenes.Id_Almacen = Archivos.Id_Almacen ")
            sb.Append(" WHERE     Estructura_Documental.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            ' The extra id_documento condition is the only difference from the expediente-wide
            ' update; without it every document of the expediente would be moved.
            sb.Append(" AND     Estructura_Documental.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdUpdateIdAlmacenEnArchivosDeDocumento IsNot Nothing Then
                dbCmdUpdateIdAlmacenEnArchivosDeDocumento.Dispose()
                dbCmdUpdateIdAlmacenEnArchivosDeDocumento = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Looks up file ids by exact equality on the stored Ruta text. A path written differently from
    ''' the stored one finds nothing, and duplicate paths return several ids.
    ''' </summary>
    Public Function dbCmdSelectIdArchivoDeRuta(ByVal sRutaRelativa As String) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(500)

            sb.Append("SELECT Id_archivo ")
            sb.Append(" FROM Archivos  ")
            sb.Append(" WHERE Ruta = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sRutaRelativa))
            sb.Append(" ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch e As Exception
            If dbCmdSelectIdArchivoDeRuta IsNot Nothing Then
                dbCmdSelectIdArchivoDeRuta.Dispose()
                dbCmdSelectIdArchivoDeRuta = Nothing
            End If
            LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists distinct structures whose documents were visado in the given year within months 1 to
    ''' 6, with a visado date set, Id_Tratamiento_Formato 2 and Id_Tipo_Estructura 5. Only
    ''' structures that appear in Estructura_Documental_UltimaEntrega with en_ultima_entrega 0 or
    ''' null are kept.
    ''' </summary>
    Public Function dbCmdSelectEntregasnoUltimasVisadasenAno(ByVal iAno As Integer) As IDbCommand
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(500)

            sb.Append("Select  DISTINCT Estructura_Documental.Id_Estructura, Estructura_Documental.Titulo, Expedientes.Expediente_Codigo, Estructura_Documental.Id_Expediente,Estructura_Documental.Id_Documento ")
            sb.Append("From Estructura_Documental INNER Join  ")
            sb.Append("Documentos On Estructura_Documental.Id_Expediente = Documentos.Id_Expediente And  ")
            sb.Append("Estructura_Documental.Id_Documento = Documentos.Id_Documento INNER Join  ")
            sb.Append("Expedientes On Documentos.Id_Expediente = Expedientes.Id_Expediente  ")
            ' The year argument is written into the SQL as its plain digits and compared with
            ' DatePart(yy, ...) of Fecha_Visado.
            sb.Append(" Where (Documentos.Id_Tratamiento_Formato = 2) And (Documentos.Fecha_Visado Is Not NULL) And (Estructura_Documental.Id_Tipo_Estructura = 5) And (DatePart(yy,Documentos.Fecha_Visado) = " & iAno.ToString & ") ")
            sb.Append("  And (Estructura_Documental.Id_Estructura  in  ")
            sb.Append("(SELECT     Id_Estructura  ")
            ' A structure with no row in Estructura_Documental_UltimaEntrega is excluded by the
            ' IN, and so is one whose only rows have en_ultima_entrega other than 0; a null value
            ' counts as 0 here.
            sb.Append(" From Estructura_Documental_UltimaEntrega where (en_ultima_entrega=0 or en_ultima_entrega is null )))  ")
            ' Keeps only the first half of the year: a visado in month 6 passes and one in month 7
            ' is dropped.
            sb.Append(" And (DatePart(mm,Documentos.Fecha_Visado) < = 6) ")
            sb.Append(" Order By Estructura_Documental.Id_Estructura  ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch e As Exception
            If dbCmdSelectEntregasnoUltimasVisadasenAno IsNot Nothing Then
                dbCmdSelectEntregasnoUltimasVisadasenAno.Dispose()
                dbCmdSelectEntregasnoUltimasVisadasenAno = Nothing
            End If
            LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try

    End Function

#End Region

#Region "Clasificación de licencias de obras"

    ''' <summary>
    ''' Lists the active signatures on files of documents that are not yet visado, together with
    ''' expediente, document, certificate data and the parent structure's Id_Documentacion.
    ''' Date.MinValue, -1, "" and the default "" serial each disable their filter. Example:
    ''' MinValue, 12, -1, "" returns the pending signatures of every document in expediente 12.
    ''' </summary>
    Friend Function dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados(ByVal dtFechaInicialComprobacion As Date,
                                                                                       ByVal iIdExpediente As Integer,
                                                                                       ByVal iIdDocumento As Integer, ByVal sEntrega As String,
                                                                                       Optional ByVal sNumeroSerie As String = "") As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(500)

            sb.Append(" Select  Instancias_Nuevas_Firmas.Id_Elemento_Firmado, Instancias_Nuevas_Firmas.Id_Entidad, Instancias_Nuevas_Firmas.Fecha_Firma, Expedientes.Id_Expediente, Expedientes.Expediente_Codigo, Documentos.Id_Documento,  ")
            sb.Append(" Documentos.Fecha_Entrada AS FechaComprobacion, Documentos.Id_Objeto_Unico_WorkFlow, Instancias_Nuevas_Firmas.Id_Entidad_Certificadora As Ca, Instancias_Nuevas_Firmas.Numero_Serie As NumeroSerie,  ")
            sb.Append(" Instancias_Nuevas_Firmas.NombreCa_En_Archivo As NombreCA, Instancias_Nuevas_Firmas.Nif_En_Archivo As Nif, Instancias_Nuevas_Firmas.Fecha_Fin_Validez_Certificado As FechaFinValidezCertificado,  ")
            sb.Append(" Instancias_Nuevas_Firmas.Id_Entidad_Certificadora, Estructura_Documental_Padre.Id_Documentacion, Estructura_Documental.Titulo ")
            '' Tablas normales
            sb.Append(" FROM(((Expedientes INNER JOIN Estructura_Documental ON Expedientes.Id_Expediente = Estructura_Documental.Id_Expediente) ")
            ' The parent self-join is an inner join, so a structure with no parent row never
            ' appears in the result.
            sb.Append(" INNER Join Estructura_Documental As Estructura_Documental_Padre On Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_Padre.Id_Estructura) ")
            sb.Append(" INNER Join Documentos On (Documentos.Id_Documento = Estructura_Documental.Id_Documento) And (Documentos.Id_Expediente = Estructura_Documental.Id_Expediente) ")
            ' Files reach signatures through Id_Elemento_Firmado, so a file without a matching
            ' Instancias_Nuevas_Firmas row is left out, and a file with several signatures yields
            ' one row per signature.
            sb.Append(" And (Expedientes.Id_Expediente = Documentos.Id_Expediente)) INNER JOIN ((Archivos INNER JOIN Instancias_Nuevas_Firmas On Archivos.Id_Elemento_Firmado = Instancias_Nuevas_Firmas.Id_Elemento_Firmado) ")
            sb.Append(" INNER Join Estructura_Documental_Archivos On Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) On Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ")
            sb.Append("  WHERE (Estructura_Documental.Fecha_Final Is  NULL) ")
            sb.Append("  And (Documentos.Fecha_Visado Is NULL)  ")
            ' A real start date does two things: it keeps signatures modified on or after that
            ' instant, and it also requires Documentos.EnvioCompleto = 1, so incomplete
            ' submissions appear only in the undated form.
            If Not dtFechaInicialComprobacion.Equals(Date.MinValue) Then
                sb.Append(" And Instancias_Nuevas_Firmas.Ultima_Modificacion_Fecha >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicialComprobacion))
                sb.Append(" And Documentos.EnvioCompleto = 1 ")
            End If
            sb.Append(" And Instancias_Nuevas_Firmas.fecha_final Is null ")


            If Constantes.TORNERA Then
                sb.Append(" And Instancias_Nuevas_Firmas.id_entidad_certificadora In (2,4,3,5) ")
            Else
                sb.Append(" And Instancias_Nuevas_Firmas.id_entidad_certificadora In (2,4,3,5) ")
            End If
            ' -1 is the "any" value for both ids, so the value -1 itself can never be used as a
            ' filter.
            If iIdExpediente <> -1 Then sb.Append(" And documentos.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            If iIdDocumento <> -1 Then sb.Append(" And documentos.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' An empty delivery string skips the path filter; otherwise Archivos.ruta is matched
            ' with LIKE against sEntrega, with wildcards placed as QueryLiteral.WildCard.After
            ' specifies.
            If sEntrega <> "" Then sb.Append(" And Archivos.ruta Like " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sEntrega, QueryLiteral.WildCard.After))
            If sNumeroSerie <> "" Then sb.Append(" And numero_serie = " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie))
            ' Rows with id_entidad 0 are always excluded, whatever filters are given.
            sb.Append(" And id_entidad<>0  ")
            ' Sorting by expediente code and then serial number keeps every expediente's
            ' signatures together and groups repeated serial numbers next to each other.
            sb.Append(" ORDER BY  Expedientes.Expediente_Codigo, Numero_Serie ")
            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados IsNot Nothing Then
                dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados.Dispose()
                dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists active signatures on files of documents entered within a date range, with the same
    ''' certificate columns as the presented-documents query but without Id_Elemento_Firmado or
    ''' Titulo. No condition is placed on Documentos.Fecha_Visado.
    ''' </summary>
    Friend Function dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosVisados(ByVal dtFechaInicialEntrada As Date, ByVal dtFechafinalEntrada As Date, Optional ByVal sNumeroSerie As String = "") As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(500)

            sb.Append(" Select   Instancias_Nuevas_Firmas.Id_Entidad, Instancias_Nuevas_Firmas.Fecha_Firma, Expedientes.Id_Expediente, Expedientes.Expediente_Codigo, Documentos.Id_Documento,  ")
            sb.Append(" Documentos.Fecha_Entrada AS FechaComprobacion, Documentos.Id_Objeto_Unico_WorkFlow, Instancias_Nuevas_Firmas.Id_Entidad_Certificadora As Ca, Instancias_Nuevas_Firmas.Numero_Serie As NumeroSerie,  ")
            sb.Append(" Instancias_Nuevas_Firmas.NombreCa_En_Archivo As NombreCA, Instancias_Nuevas_Firmas.Nif_En_Archivo As Nif, Instancias_Nuevas_Firmas.Fecha_Fin_Validez_Certificado As FechaFinValidezCertificado,  ")
            sb.Append(" Instancias_Nuevas_Firmas.Id_Entidad_Certificadora, Estructura_Documental_Padre.Id_Documentacion ")
            sb.Append(" From Expedientes INNER Join ")
            sb.Append(" Documentos INNER Join ")
            sb.Append(" Estructura_Documental On Documentos.Id_Documento = Estructura_Documental.Id_Documento And Documentos.Id_Expediente = Estructura_Documental.Id_Expediente INNER Join ")
            sb.Append(" Archivos INNER Join ")
            sb.Append(" Estructura_Documental_Archivos On Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ON  ")
            sb.Append(" Expedientes.Id_Expediente = Documentos.Id_Expediente INNER JOIN ")
            sb.Append(" Instancias_Nuevas_Firmas ON Archivos.Id_Elemento_Firmado = Instancias_Nuevas_Firmas.Id_Elemento_Firmado INNER JOIN ")
            sb.Append(" Estructura_Documental AS Estructura_Documental_Padre ON Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_Padre.Id_Estructura ")

            sb.Append("  WHERE (Estructura_Documental.Fecha_Final Is NULL) ")
            ' The end date is read only when a start date is given. The range is inclusive at the
            ' start and exclusive at the end, so two ranges that share a boundary never both count
            ' the same document. A start of Date.MinValue drops the range and the EnvioCompleto
            ' condition together.
            If Not dtFechaInicialEntrada.Equals(Date.MinValue) Then
                sb.Append(" And documentos.fecha_entrada >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicialEntrada))
                sb.Append(" And documentos.fecha_entrada  < " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechafinalEntrada))
                sb.Append(" And Documentos.EnvioCompleto = 1 ")
            End If
            sb.Append(" And Instancias_Nuevas_Firmas.fecha_final Is null ")
            ' This entity list is 2, 4 and 3, without the 5 used by the presented-documents query.
            sb.Append(" And Instancias_Nuevas_Firmas.id_entidad_certificadora In (2,4,3) ")
            If sNumeroSerie <> "" Then sb.Append(" And Instancias_Nuevas_Firmas.numero_serie =" & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie))
            sb.Append(" And id_entidad<>0  ")
            ' Rows come out in entry order, with signatures of one document ordered by serial
            ' number.
            sb.Append(" ORDER BY documentos.Fecha_Entrada,Instancias_Nuevas_Firmas.numero_serie ")

            Return Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosVisados IsNot Nothing Then
                dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosVisados.Dispose()
                dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosVisados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sb = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Delegates with Date.MinValue and no serial number, so neither the modification-date nor the
    ''' EnvioCompleto condition is applied. A LogSavedException thrown by the full version is caught
    ''' here as well, logged again and replaced by a new one.
    ''' </summary>
    Friend Function dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sEntrega As String) As IDbCommand
        Try
            Return dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados(Date.MinValue, iIdExpediente, iIdDocumento, sEntrega)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same as the three-argument overload, but passes a serial number; an empty string still means
    ''' any serial.
    ''' </summary>
    Friend Function dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados(ByVal iIdExpediente As Integer,
                                                                                       ByVal iIdDocumento As Integer, ByVal sEntrega As String,
                                                                                       ByVal sNumeroSerie As String) As IDbCommand
        Try
            Return dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados(Date.MinValue, iIdExpediente, iIdDocumento, sEntrega, sNumeroSerie)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Applies only the modification-date condition (plus EnvioCompleto when the date is not
    ''' MinValue), with -1 and "" so every expediente, document and delivery is included.
    ''' </summary>
    Friend Function dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados(ByVal dtFechaInicialComprobacion As Date) As IDbCommand
        Try
            Return dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados(dtFechaInicialComprobacion, -1, -1, "")
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the distinct documentation ids whose modalidad_sellado is 0, plus -1 if any group
    ''' row carries that id. Here the builder and the command are locals declared inside Try, so the
    ''' catch has no command of its own to dispose.
    ''' </summary>
    Friend Function dbCmdSelectCarpetasDocumentacionSinSello() As IDbCommand

        Try
            Dim sb As StringBuilder = New StringBuilder(500)
            sb.Append(" Select distinct Id_Documentacion ")
            sb.Append(" From TIPOS_Grupos_Documentales_documentacion where (modalidad_sellado=0 Or (Id_Documentacion = -1 )) ")
            Dim cmd As IDbCommand = Database.Item("DBCentral").NewCommand(sb.ToString)
            Return cmd

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function
#End Region

End Module

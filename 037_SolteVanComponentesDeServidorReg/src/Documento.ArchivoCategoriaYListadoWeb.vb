' Stores category files for expediente documents on disk and records them in the database, lists a
' colegiado's documents for the web, and offers helpers that change document state or query
' authenticated copies. AsociarArchivoCategoria builds a storage folder under a configured root
' and checks that the folder stays inside that root. It then removes earlier files of the same
' type through EliminarArchivosDocumentacionDeDocumento, writes the bytes and inserts the
' category, colegiado and state rows. Every database step in that path shares the caller's
' transaction. GetListadoDocumentosTramitacionParaWeb fills a single DataSet table by table and,
' for title type 44, adds file bytes read back from disk through the stored relative paths. Each
' method logs any error that is not already a LogSavedException and rethrows it as one, so a
' failure logged deeper is passed up without being logged again.
Imports Generic.WorkFlow

Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Arquitectos


Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Public Methods"

#Region "SET DOCUMENTO"

#Region "Insert"

    ' Llamar a la función que crea el directorio
    ' Colocar los archivos en su correspondiente directorio

    Public Function AsociarArchivoCategoria(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                            ByVal iIdTipoArchivoCategoria As TiposCategoriasArchivos, ByVal iIdTipoArchivo As Integer, ByVal sClasificador As String, _
                                            ByVal oArchivo As Byte(), ByVal sNombreArchivo As String, ByVal sUsuario As String, Optional ByVal iIdColegiado As Integer = 0, Optional ByVal iIdEstructura As Integer = 0) As Integer
        ' Returns the new file id, or 0 when oArchivo is Nothing. When iIdEstructura is nonzero,
        ' no file is written and only database rows are added. Example: category
        ' DocumentacionDocumento, expediente code E, document 12, colegiado 5, classifier C and
        ' file f.pdf give the folder root\E\12\<DirectorioDocumentacionCFO>\5\C, and the stored
        ' relative path E\12\<DirectorioDocumentacionCFO>\5\C\f.pdf.
        Try
            Dim sRutaAlmacen As String
            Dim sRutaAlmacenof As String
            Dim sRutaDocumentacion As String
            Dim sRutaRelativa As String
            Dim sExpedienteCodigo As String
            Dim sDirectorioDocumentacion As String

            Dim oExpediente As Expediente
            Dim oArchivoStream As System.IO.FileStream
            Dim iIdArchivo As Integer


            ' Zero selects the disk-backed path; any other value only records the file against
            ' that structure.
            If iIdEstructura = 0 Then

                ' This configured root is the base of every stored path and also the boundary that
                ' the containment checks below enforce.
                sRutaDocumentacion = ConfigurationSettings.AppSettings.Get("DocumentacionDocumentos")
                oExpediente = New Expediente()

                ' Each category reads its own subfolder from configuration. Document, renunciation
                ' and acknowledgement files nest under the document id, while LibroOrdenes and
                ' LibroIncidencias sit directly under the expediente code.
                Select Case iIdTipoArchivoCategoria
                    Case TiposCategoriasArchivos.DocumentacionDocumento
                        sDirectorioDocumentacion = ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionCFO")
                        sExpedienteCodigo = System.IO.Path.Combine(oExpediente.DameExpedienteCodigo(iIdExpediente), iIdDocumento)

                    Case TiposCategoriasArchivos.DocumentacionRenuncia
                        sDirectorioDocumentacion = ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionRenuncias")
                        sExpedienteCodigo = System.IO.Path.Combine(oExpediente.DameExpedienteCodigo(iIdExpediente), iIdDocumento)

                    Case TiposCategoriasArchivos.DocumentacionAcusesRecibo
                        sDirectorioDocumentacion = ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionAcusesRecibo")
                        sExpedienteCodigo = System.IO.Path.Combine(oExpediente.DameExpedienteCodigo(iIdExpediente), iIdDocumento)

                    Case TiposCategoriasArchivos.DocumentacionLibroOrdenes
                        sDirectorioDocumentacion = ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionLibroOrdenes")
                        sExpedienteCodigo = oExpediente.DameExpedienteCodigo(iIdExpediente)

                    Case TiposCategoriasArchivos.LibroIncidencias
                        sDirectorioDocumentacion = ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionLibroIncidencias")
                        sExpedienteCodigo = oExpediente.DameExpedienteCodigo(iIdExpediente)

                    ' Unlisted categories get no category subfolder, and they nest under the
                    ' document id only when a positive id is given.
                    Case Else
                        sDirectorioDocumentacion = ""
                        If iIdDocumento > 0 Then
                            sExpedienteCodigo = System.IO.Path.Combine(oExpediente.DameExpedienteCodigo(iIdExpediente), iIdDocumento)
                        Else
                            sExpedienteCodigo = oExpediente.DameExpedienteCodigo(iIdExpediente)
                        End If
                End Select

                ' The layout is built in this order: root, expediente code, category folder; the
                ' colegiado and classifier levels are appended below.
                sRutaAlmacen = System.IO.Path.Combine(sRutaDocumentacion, sExpedienteCodigo)
                sRutaAlmacen = System.IO.Path.Combine(sRutaAlmacen, sDirectorioDocumentacion)


                ' Renunciation files are not split by colegiado, and the next check also leaves
                ' out their classifier level.
                If iIdColegiado <> 0 Then
                    If iIdTipoArchivoCategoria <> TiposCategoriasArchivos.DocumentacionRenuncia Then
                        sRutaAlmacen = System.IO.Path.Combine(sRutaAlmacen, iIdColegiado.ToString())

                    End If
                End If

                If sClasificador <> "" And iIdTipoArchivoCategoria <> TiposCategoriasArchivos.DocumentacionRenuncia Then
                    sRutaAlmacen = System.IO.Path.Combine(sRutaAlmacen, sClasificador)

                End If

                ' The classifier comes from the caller, so the combined folder is resolved and
                ' rejected when it leaves the root, for example a classifier of ..\..\x.
                If Not EstaDentroDeCarpeta(sRutaDocumentacion, sRutaAlmacen) Then
                    Throw New ArgumentException("La ruta de almacenamiento no es válida.", "sClasificador")
                End If


                ' The folder is created only after the containment check has passed, so no folder
                ' is made outside the root.
                If Not System.IO.Directory.Exists(sRutaAlmacen) Then
                    System.IO.Directory.CreateDirectory(sRutaAlmacen)

                End If

                sRutaAlmacenof = System.IO.Path.Combine(sRutaAlmacen, sNombreArchivo)

                ' The file name is checked against the final folder on its own, so a name
                ' containing separators or .. cannot place the file in another folder.
                If Not EstaDentroDeCarpeta(sRutaAlmacen, sRutaAlmacenof) Then
                    Throw New ArgumentException("El nombre de archivo no es válido.", "sNombreArchivo")
                End If

                ' The relative path repeats the folder layout without the root, and this is the
                ' value stored in the database. Readers such as
                ' GetListadoDocumentosTramitacionParaWeb combine it with a configured root to find
                ' the file again.
                If iIdColegiado = 0 Then
                    sRutaRelativa = System.IO.Path.Combine(System.IO.Path.Combine(sExpedienteCodigo, System.IO.Path.Combine(sDirectorioDocumentacion, sClasificador)), sNombreArchivo)
                Else
                    If iIdTipoArchivoCategoria <> TiposCategoriasArchivos.DocumentacionRenuncia Then
                        sRutaRelativa = System.IO.Path.Combine(System.IO.Path.Combine(sExpedienteCodigo, sDirectorioDocumentacion), System.IO.Path.Combine(System.IO.Path.Combine(iIdColegiado.ToString(), If(sClasificador, "")), sNombreArchivo))
                    Else

                        sRutaRelativa = System.IO.Path.Combine(System.IO.Path.Combine(sExpedienteCodigo, sDirectorioDocumentacion), sNombreArchivo)

                    End If
                End If


                ' Earlier files of the same type and category are removed before the new one is
                ' recorded. LibroOrdenes is the exception, so its entries build up instead of
                ' being replaced.
                If iIdTipoArchivoCategoria <> TiposCategoriasArchivos.DocumentacionLibroOrdenes Then
                    EliminarArchivosDocumentacionDeDocumento(dbTrans, iIdExpediente, iIdDocumento, iIdTipoArchivoCategoria, iIdTipoArchivo, sClasificador, sUsuario, iIdColegiado)
                End If

                ' With no bytes, nothing is written or inserted and 0 is returned. The earlier
                ' files of the type have already been removed by the step above.
                If Not oArchivo Is Nothing Then
                    ' FileMode.Create replaces any existing file with the same name in this
                    ' folder.
                    oArchivoStream = New System.IO.FileStream(sRutaAlmacenof, IO.FileMode.Create, IO.FileAccess.Write)
                    oArchivoStream.Write(oArchivo, 0, oArchivo.Length)
                    oArchivoStream.Close()


                    ' When the category is -1, iIdArchivo stays 0, and that 0 is what the
                    ' colegiado link below receives.
                    If iIdTipoArchivoCategoria <> -1 Then
                        iIdArchivo = InsertarArchivosCategorias(dbTrans, iIdExpediente, iIdDocumento, iIdTipoArchivoCategoria, iIdTipoArchivo, sClasificador, sRutaRelativa, sUsuario)
                    End If

                    If iIdColegiado <> 0 Then
                        InsertarColegiadosArchivos(dbTrans, iIdExpediente, iIdDocumento, iIdColegiado, iIdArchivo, sUsuario)
                    End If

                    ' Only this category together with file type 7 moves the document to the
                    ' Almacenado state, and this call is made without dbTrans.
                    If iIdTipoArchivoCategoria = TiposCategoriasArchivos.DocumentacionDocumento AndAlso iIdTipoArchivo = 7 Then
                        InsertarEstadoDocumento(iIdDocumento, iIdExpediente, EstadosDocumento.Almacenado, New Object() {sUsuario})
                    End If


                Else
                    iIdArchivo = 0
                End If

            Else
                ' Here sNombreArchivo is stored as given, and the structure id is wrapped in
                ' Number for the overload that accepts it.
                iIdArchivo = InsertarArchivosCategorias(dbTrans, iIdExpediente, iIdDocumento, New Number(iIdEstructura), iIdTipoArchivoCategoria, iIdTipoArchivo, sClasificador, sNombreArchivo, sUsuario)
                If iIdColegiado <> 0 Then
                    InsertarColegiadosArchivos(dbTrans, iIdExpediente, iIdDocumento, iIdColegiado, iIdArchivo, sUsuario)
                End If

            End If

            Return iIdArchivo
        Catch ex As LogSavedException
            ' This exception was already logged deeper, so it is rethrown without logging it
            ' again.
            Throw ex
        Catch ex As Exception
            ' Any other error is logged once here and replaced by LogSavedException, so callers
            ' only ever catch that type.
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Both paths are made absolute against the current directory, and an empty base stands for
    ''' that directory. The comparison ignores case, so C:\Docs\a passes for the base c:\docs.
    ''' </summary>
    Private Shared Function EstaDentroDeCarpeta(ByVal sCarpetaBase As String, ByVal sRuta As String) As Boolean
        Dim sBase As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(sCarpetaBase), ".", sCarpetaBase))
        ' Forcing a trailing separator stops the base C:\docs from accepting C:\docs2\x through a
        ' plain prefix match.
        If Not sBase.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            sBase &= System.IO.Path.DirectorySeparatorChar
        End If
        Dim sCompleta As String = System.IO.Path.GetFullPath(sRuta)
        Return sCompleta.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ' Antes de insertar en la tabla de archivos_categorias desvincula la tabla archivos_categorias de la de colegiados_archivos
    Private Sub EliminarArchivosDocumentacionDeDocumento(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoArchivoCategoria As TiposCategoriasArchivos, _
    ByVal iIdTipoArchivo As Integer, ByVal sClasificador As String, ByVal sUsuario As String, Optional ByVal iIdColegiado As Integer = 0)
        ' Finds the document's existing category rows, keeps those of the given file type, and
        ' removes each one inside dbTrans.
        Try
            Dim dsArchivos As DataSet
            Dim dvVer As DataView
            Dim index As Byte

            ' The filter argument is the classifier when there is no colegiado, the colegiado id
            ' when there is one, and empty for renunciations. This mirrors how
            ' AsociarArchivoCategoria nests those folders.
            If iIdColegiado = 0 Then
                dsArchivos = GetArchivosCategoria(dbTrans, iIdExpediente, iIdDocumento, iIdTipoArchivoCategoria, sClasificador, 0)
            Else
                If iIdTipoArchivoCategoria <> TiposCategoriasArchivos.DocumentacionRenuncia Then
                    dsArchivos = GetArchivosCategoria(dbTrans, iIdExpediente, iIdDocumento, iIdTipoArchivoCategoria, iIdColegiado, 0)
                Else
                    dsArchivos = GetArchivosCategoria(dbTrans, iIdExpediente, iIdDocumento, iIdTipoArchivoCategoria, "", 0)
                End If
            End If

            ' Nothing is deleted when no DataSet, no table or no rows come back; the table name
            ' must match the one GetArchivosCategoria fills.
            If Not dsArchivos Is Nothing AndAlso dsArchivos.Tables.Count > 0 AndAlso dsArchivos.Tables("Archivos_Categorias").Rows.Count > 0 Then
                dvVer = dsArchivos.Tables("Archivos_Categorias").DefaultView
                ' The filter is built by concatenating the integer, for example Id_Tipo_Archivo =
                ' 3.
                dvVer.RowFilter = "Id_Tipo_Archivo = " & iIdTipoArchivo

                If dvVer.Count > 0 Then
                    For index = 0 To dvVer.Count - 1
                        If iIdColegiado <> 0 Then
                            ' The colegiado link is removed before the category row it refers to.
                            EliminarColegiadoArchivos(dbTrans, iIdExpediente, iIdDocumento, iIdColegiado, dvVer(index)("Id_Archivo"))
                        End If
                        EliminarArchivoCategoria(dbTrans, dvVer(index)("Id_Archivo"), iIdTipoArchivoCategoria, sClasificador, sUsuario)
                    Next
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Function AsociarArchivoCategoria(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                            ByVal iIdTipoArchivoCategoria As TiposCategoriasArchivos, ByVal iIdTipoArchivo As Integer, _
                                            ByVal oArchivo As Byte(), ByVal sNombreArchivo As String, ByVal sUsuario As String, Optional ByVal iIdColegiado As Integer = 0, Optional ByVal iIdEstructura As Integer = 0) As Integer
        Try

            ' Passes an empty classifier, so no classifier folder level is added and renunciation
            ' handling stays the same.
            Return AsociarArchivoCategoria(dbTrans, iIdExpediente, iIdDocumento, iIdTipoArchivoCategoria, iIdTipoArchivo, "", oArchivo, sNombreArchivo, sUsuario, iIdColegiado, iIdEstructura)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


#End Region

#End Region

#Region "GET DOCUMENTO"


    Public Function GetListadoDocumentosTramitacionParaWeb(ByVal iIdColegiado As Integer, ByVal sExpedienteCodigo As String, _
    ByVal iIdDocumento As Integer, ByVal iIdTipoDocumentoTitulo As Integer, _
     ByVal dtFechaInicial As DateTime, ByVal dtFechaFinal As DateTime, ByVal iIdioma As Integer, ByVal iIdTipoEstado As Integer) As DataSet
        ' Builds one DataSet for the web. It holds a Documentos table for one colegiado or for all
        ' colegiados of the same entity. For title type 44 it adds renunciation types, file types,
        ' per-document renunciations, file links, and a Documentos_colegiados_Archivos table that
        ' carries the file bytes.
        Dim dbCmdSelectDocumentosParaWeb As System.Data.IDbCommand
        Dim dsDocumentos As DataSet
        Dim dtrDocumentosDeTituloEnTramitacion As DataRow
        Dim iIdColegiadoActual As Integer
        Dim oArquitecto As New Arquitectos.Arquitecto
        Dim oEntidad As New Entidad
        Dim iIdEntidad As Integer
        Try
            dsDocumentos = New DataSet


            ' Zero runs one query with colegiado 0. Any other value looks up the colegiado's
            ' entity and gathers the documents of every colegiado in it.
            If iIdColegiado = 0 Then
                dbCmdSelectDocumentosParaWeb = Consultas.dbCmdSelectDocumentosDeColegiadoSegunTipo(iIdColegiado, sExpedienteCodigo, iIdDocumento, iIdTipoDocumentoTitulo, dtFechaInicial, dtFechaFinal, iIdTipoEstado)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentosParaWeb, dsDocumentos, "Documentos")

            Else
                iIdEntidad = oArquitecto.GetIdEntidadFromIdColegiado(iIdColegiado)

                ' The returned DataSet replaces the empty one, so its Colegiado table is part of
                ' the result and Documentos is filled into it.
                dsDocumentos = oArquitecto.GetIdColegiadosFromIdEntidad(iIdEntidad)


                For Each dtrDocumentosDeTituloEnTramitacion In dsDocumentos.Tables("Colegiado").Rows
                    ' A row is skipped when its id equals the one just queried; iIdColegiadoActual
                    ' starts at 0. Each query fills the same Documentos table name.
                    If iIdColegiadoActual <> dtrDocumentosDeTituloEnTramitacion("id_colegiado") Then
                        dbCmdSelectDocumentosParaWeb = Consultas.dbCmdSelectDocumentosDeColegiadoSegunTipo(dtrDocumentosDeTituloEnTramitacion("id_colegiado"), sExpedienteCodigo, iIdDocumento, iIdTipoDocumentoTitulo, dtFechaInicial, dtFechaFinal, iIdTipoEstado)
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentosParaWeb, dsDocumentos, "Documentos")
                        iIdColegiadoActual = dtrDocumentosDeTituloEnTramitacion("id_colegiado")
                    End If
                Next


            End If

            ' Only title type 44 adds further tables; any other value returns just the documents
            ' gathered above.
            Select Case iIdTipoDocumentoTitulo

                Case 44
                    dbCmdSelectDocumentosParaWeb = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Renuncias_Funciones", "Id_Tipo_Renuncia_Funcion", iIdioma, True)
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentosParaWeb, dsDocumentos, "Tipos_Renuncias_funciones")
                    dbCmdSelectDocumentosParaWeb = Consultas.dbCmdSelectTiposArchivosCategorias(iIdioma, TiposCategoriasArchivos.DocumentacionRenuncia)

                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentosParaWeb, dsDocumentos, "Tipos_Archivos")
                    ' The per-document queries use the caller's iIdColegiado, not the entity
                    ' members, and fill the same two table names for every document.
                    For Each dtrDocumentosDeTituloEnTramitacion In dsDocumentos.Tables("Documentos").Rows

                        dbCmdSelectDocumentosParaWeb = Consultas.dbCmdSelectRenunciasFuncionesDeColegiado(dtrDocumentosDeTituloEnTramitacion("Id_Expediente"), dtrDocumentosDeTituloEnTramitacion("id_Documento"), iIdColegiado)
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentosParaWeb, dsDocumentos, "Documentos_Renuncias_funciones_Colegiados")

                        dbCmdSelectDocumentosParaWeb = Consultas.dbCmdSelectColegiadosArchivosCategorias(dtrDocumentosDeTituloEnTramitacion("Id_Expediente"), dtrDocumentosDeTituloEnTramitacion("id_Documento"), iIdColegiado, TiposCategoriasArchivos.DocumentacionRenuncia)
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentosParaWeb, dsDocumentos, "Archivos_Tramitacion_Colegiados")
                    Next

                    ' This is checked because, with no documents, the query never ran. When the
                    ' table is present, its Nombre column is renamed to Tipo_Renuncia for the web.
                    If Not dsDocumentos.Tables("Documentos_Renuncias_funciones_Colegiados") Is Nothing Then
                        dsDocumentos.Tables("Documentos_Renuncias_funciones_Colegiados").Columns("Nombre").ColumnName = "Tipo_Renuncia"
                        dsDocumentos.Tables("Documentos_Renuncias_funciones_Colegiados").AcceptChanges()

                    End If

                    Dim oDtArchivos As New DataTable
                    Dim oDrArchivos As DataRow
                    Dim sRutaAEmplear As String
                    Dim iIndexArchivos As Byte = 0




                    ' This default is replaced on every row below, depending on id_almacen.
                    sRutaAEmplear = CType(oEntidad.GetPathConfig("DocumentacionDocumentos"), String)


                    With oDtArchivos
                        .TableName = "Documentos_colegiados_Archivos"

                        .Columns.Add(New DataColumn("id_archivo", GetType(String)))
                        .Columns.Add(New DataColumn("ruta_archivo", GetType(String)))
                        .Columns.Add(New DataColumn("nombre_archivo", GetType(String)))
                        .Columns.Add(New DataColumn("estatus_edicion", GetType(String)))
                        .Columns.Add(New DataColumn("tipo_archivo", GetType(String)))
                        .Columns.Add(New DataColumn("Id_Expediente", GetType(String)))
                        .Columns.Add(New DataColumn("Id_documento", GetType(String)))
                        .Columns.Add(New DataColumn("obytesarchivo", Type.GetType("System.Byte[]")))

                    End With
                    ' Each file link becomes one output row. Its id is sequential from 1, its name
                    ' is taken from the stored path, and its bytes are read from disk.
                    If Not dsDocumentos.Tables("Archivos_Tramitacion_Colegiados") Is Nothing Then
                        For Each dtrDocumentosDeTituloEnTramitacion In dsDocumentos.Tables("Archivos_Tramitacion_Colegiados").Rows
                            oDrArchivos = oDtArchivos.NewRow
                            iIndexArchivos = iIndexArchivos + 1
                            oDrArchivos("id_archivo") = iIndexArchivos

                            oDrArchivos("ruta_archivo") = dtrDocumentosDeTituloEnTramitacion("ruta")
                            oDrArchivos("nombre_Archivo") = IOUtils.GetFileNameFromPath(dtrDocumentosDeTituloEnTramitacion("ruta"))
                            oDrArchivos("tipo_archivo") = dtrDocumentosDeTituloEnTramitacion("Id_Tipo_Archivo")

                            oDrArchivos("id_expediente") = dtrDocumentosDeTituloEnTramitacion("id_expediente")
                            oDrArchivos("id_documento") = dtrDocumentosDeTituloEnTramitacion("id_documento")

                            ' A null id_almacen or the value 200 selects the
                            ' DocumentacionDocumentos root, and any other value selects
                            ' DocumentacionalmacenDocumentos. The stored relative path is then
                            ' combined with the chosen root.
                            If dtrDocumentosDeTituloEnTramitacion("id_almacen") Is DBNull.Value OrElse dtrDocumentosDeTituloEnTramitacion("id_almacen") = 200 Then
                                sRutaAEmplear = CType(oEntidad.GetPathConfig("DocumentacionDocumentos"), String)
                            Else
                                sRutaAEmplear = CType(oEntidad.GetPathConfig("DocumentacionalmacenDocumentos"), String)
                            End If

                            oDrArchivos("obytesarchivo") = GetBytesFromPdf(System.IO.Path.Combine(sRutaAEmplear, dtrDocumentosDeTituloEnTramitacion("ruta")))

                            oDtArchivos.Rows.Add(oDrArchivos)
                        Next

                    End If

                    ' A copy of the built table is added. AcceptChanges then marks every row as
                    ' unchanged, so consumers see no pending edits.
                    dsDocumentos.Tables.Add(oDtArchivos.Copy)

                    dsDocumentos.AcceptChanges()


            End Select

            Return dsDocumentos
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oEntidad = Nothing
            oArquitecto = Nothing
        End Try
    End Function

    Public Sub AutoRetener(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        Try
            ' Moves the document straight to PendienteModificacionTecnica, with the user as the
            ' only trace argument.
            InsertarEstadoDocumento(iIdDocumento, iIdExpediente, EstadosDocumento.PendienteModificacionTecnica, New String() {sUsuario})
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Public Sub AutoVisar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Try

            ' Only the expediente and document vary. Every other argument to Visar is fixed,
            ' including the text Visado para pruebas, the approved and finished states, the
            ' current time and the trace user PruebasTraza.
            Visar(iIdExpediente, iIdDocumento, 1, "Visado para pruebas", Constantes.EstadosDocumento.AprobadoTecnico, Constantes.EstadosDocumento.FinalizadoTecnico, Now, "", 2, 9776, 11, New Object() {"PruebasTraza"})
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub AutoEliminar(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Try
            Dim dsColegiado As DataSet
            ' The colegiados are read before the document is deleted, because the first row's
            ' Id_Colegiado_Actual is needed to schedule resynchronisation sixty seconds later. An
            ' empty result makes Rows(0) throw, and that error is logged like any other.
            dsColegiado = DameColegiadosDeDocumento(dbTrans, iIdExpediente, iIdDocumento, False)
            BorrarDocumento(iIdExpediente, iIdDocumento, True)
            MarcarDocumentoParaResincronizar(iIdExpediente, iIdDocumento, dsColegiado.Tables(0).Rows(0)("Id_Colegiado_Actual"), Now.AddSeconds(60), New Object() {"PruebasTraza"})
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    'DataSet con todas las copias autenticadas del estado indicado en iIdEstado
    Public Function GetCopiasAutenticadas(ByVal iIdCopia As Integer, ByVal iIdEstado As Byte, ByVal sUsuarioCentro As String) As DataSet
        Dim dbCmdGet As System.Data.IDbCommand
        Dim dsGet As New DataSet

        Try
            ' The results are placed in a table named Documentacion, and the same name is used by
            ' the filtered overload below.
            dbCmdGet = Consultas.dbCmdSelectDocumentacionCopiaAutenticada(iIdCopia, iIdEstado, sUsuarioCentro)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGet, dsGet, "Documentacion")
            Return dsGet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    Public Function GetCopiasAutenticadas(ByVal iIdEstado As Byte, ByVal sCodExp As String, ByVal sCodCol As String, _
    ByVal dtFechaInicial As DateTime, ByVal dtFechaFinal As DateTime) As DataSet

        Try
            ' Delegates with an empty centre user; otherwise the filters are the same.
            Return GetCopiasAutenticadas(iIdEstado, sCodExp, sCodCol, dtFechaInicial, dtFechaFinal, "")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function GetCopiasAutenticadas(ByVal iIdEstado As Byte, ByVal sCodExp As String, ByVal sCodCol As String, _
     ByVal dtFechaInicial As DateTime, ByVal dtFechaFinal As DateTime, ByVal sUsuarioCentro As String) As DataSet
        Dim dbCmdGet As System.Data.IDbCommand
        Dim dsGet As New DataSet
        Try
            ' Passes -1 for the copy id and for the eighth argument, and an empty string for the
            ' third, so only the state, codes, dates and centre user come from the caller.
            dbCmdGet = Consultas.dbCmdSelectDocumentacionCopiaAutenticada(-1, iIdEstado, "", sCodExp, sCodCol, dtFechaInicial, dtFechaFinal, -1, sUsuarioCentro)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGet, dsGet, "Documentacion")
            Return dsGet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Normalises two short codes in place. Nothing becomes empty text, then each code is mapped
    ''' without regard to case to a TiposDocumento or TiposTramite value, with SinTipo as the
    ''' fallback.
    ''' </summary>
    Public Sub ComprobarValores(ByRef sTipoLoLi As String, ByRef sTipoTramiteTtTa As String)
        Try
            If sTipoLoLi Is Nothing Then sTipoLoLi = ""
            If sTipoTramiteTtTa Is Nothing Then sTipoTramiteTtTa = ""
            Select Case sTipoLoLi.ToLower
                Case "lo"
                    sTipoLoLi = TiposDocumento.LiquidacionOrdinaria
                Case "li"
                    sTipoLoLi = TiposDocumento.LiquidacionInicial
                Case "cp"
                    sTipoLoLi = TiposDocumento.ConvalidacionParcial
                Case "ra"
                    sTipoLoLi = TiposDocumento.RenunciaAntesVisado
                Case Else
                    sTipoLoLi = TiposDocumento.SinTipo
            End Select
            ' For partial validation or renunciation before approval, the procedure code is forced
            ' before the second switch runs. The forced value is therefore re-mapped by that
            ' switch, which accepts the digits 1 to 3 as well as the letter codes.
            If sTipoLoLi = TiposDocumento.ConvalidacionParcial Or sTipoLoLi = TiposDocumento.RenunciaAntesVisado Then
                sTipoTramiteTtTa = TiposTramite.TrabajoTradicional
            End If
            Select Case sTipoTramiteTtTa.ToLower
                Case "en"
                    sTipoTramiteTtTa = TiposTramite.Encomienda
                Case "ta"
                    sTipoTramiteTtTa = TiposTramite.TrabajoAmplicion
                Case "tt"
                    sTipoTramiteTtTa = TiposTramite.TrabajoTradicional
                Case "1"
                    sTipoTramiteTtTa = TiposTramite.Encomienda
                Case "2"
                    sTipoTramiteTtTa = TiposTramite.TrabajoAmplicion
                Case "3"
                    sTipoTramiteTtTa = TiposTramite.TrabajoTradicional
                Case Else
                    sTipoTramiteTtTa = TiposTramite.SinTipo
            End Select
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region


End Class

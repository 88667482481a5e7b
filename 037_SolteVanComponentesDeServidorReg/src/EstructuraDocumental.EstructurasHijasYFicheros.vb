Imports System.IO
Imports Generic.Resources.Recursos
Imports System.Security.Permissions
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Tramitacion
Imports SolteVan.ComponentesDeServidor.Persistence
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server


Partial Friend Class EstructuraDocumentalBBDD

    '*-*-*-*-*-*---> ANEXAR RESULTADOS EXPEDIENTE (OPERACIONES WEB DE SALIDA DE ARCHIVOS DE WEB CALIFICACIÓN) <---*-*-*-*-*-*

    ''' <summary>
    ''' 1º. RECIBE UN DATATABLE PARA ENVIAR AL WEBSERVICE Y ACABAR DE RELLENAR VALORES QUE FALTARAN
    ''' 2º. Si no se encuentra el archivo devuelve valores por defecto 0
    ''' 3º. DEVUELVE UNA SOLA FILA ANEXADAS COLUMNAS
    ''' </summary>
    ''' <returns>copia con columnas añadidas</returns>
    Private Sub WebCeAnexarDetallesArchivo(ByRef dTableArchivos As DataTable, ByVal sFirmasRequeridas As String)
        Dim oESDoc As New EstructuraDocumental
        Dim sRutaCompleta As String = ""
        Dim oTipos As New TablasTipos

        Try
            'DEFAULT VALUES
            dTableArchivos.Columns.Add("Longitud", GetType(System.Int32))
            ' Adding a column fails if the table already has it, so this runs only once on a given
            ' table. Only Rows(0) is filled; any other rows keep DBNull in the new columns, and an
            ' empty table makes Rows(0) fail.
            dTableArchivos.Columns.Add("Fecha", GetType(System.String))
            dTableArchivos.Columns.Add("Firmas_Requeridas", GetType(System.String))

            'BUSCO EN TMP
            Dim bArchivoEncontrado As Boolean

            ' The temporary directory is checked first. If the same relative path exists both
            ' there and in the store, the temporary file's size and date are used. An absolute
            ' "ruta" makes Path.Combine ignore the base directory.
            If File.Exists(System.IO.Path.Combine(oESDoc.DameRutaBaseWebCeDirectorioArchivosTemporal, dTableArchivos.Rows(0)("ruta"))) Then

                sRutaCompleta = System.IO.Path.Combine(oESDoc.DameRutaBaseWebCeDirectorioArchivosTemporal, dTableArchivos.Rows(0)("ruta"))
                bArchivoEncontrado = True
            End If

            'BUSCO EN ESTRUCTURAS DOCUMENTALES SI NO LO HA ENCONTRADO: ORIGINAL O VERSION CALIFICADOR
            If Not bArchivoEncontrado Then

                If File.Exists(System.IO.Path.Combine(oESDoc.DamerutaAbsolutaAlmacenArchivo(dTableArchivos.Rows(0)("id_archivo")), dTableArchivos.Rows(0)("ruta"))) Then

                    sRutaCompleta = System.IO.Path.Combine(oESDoc.DamerutaAbsolutaAlmacenArchivo(dTableArchivos.Rows(0)("id_archivo")), dTableArchivos.Rows(0)("ruta"))
                    bArchivoEncontrado = True
                End If
            End If

            'SI HA ENCONTRADO EL ARCHIVO, OBTENGO LONGITUDES
            If bArchivoEncontrado Then
                ' When neither location has the file, Longitud and Fecha stay DBNull.
                ' Firmas_Requeridas is set either way.
                Dim oInfoFile As New FileInfo(sRutaCompleta)

                ' FileInfo.Length is a Long but the column is Int32. A file over 2,147,483,647
                ' bytes cannot be stored, and the method ends in LogSavedException.
                dTableArchivos.Rows(0)("Longitud") = oInfoFile.Length
                ' Fecha is a String column, so the DateTime is stored as text in the server's
                ' current culture, not as a date value.
                dTableArchivos.Rows(0)("Fecha") = oInfoFile.LastWriteTime
            End If

            'SETEO LAS FIRMAS REQUERIDAS
            dTableArchivos.Rows(0)("Firmas_Requeridas") = sFirmasRequeridas
        Catch ex As LogSavedException
            ' Errors already logged pass through untouched. Anything else is logged here and
            ' replaced by LogSavedException, so each error reaches the log a single time however
            ' many layers it crosses.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oESDoc = Nothing
            oTipos = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Devuelve las estructuras hijas del filtro pasado hasta 3 niveles de profundidad con datos del envio más reciente
    ''' de cada carpeta de nivel 2 y 3.
    ''' 1º Devuelve los datos de dos niveles del filtro pasado
    ''' 2º Devuelve solo los datos del envío más reciente de los datos de tercernivel
    ''' </summary>
    Private Function WebCeObtenerEstructurasHijasConInfoCarpetaDe(ByVal iIdFiltroEstructuraPadre As Integer, _
                                                          ByVal bModoHistorico As Boolean) As DataTable
        ' Runs one query for level 1, then one per level-1 row and one per level-2 row, each
        ' reusing a single table name per level. The result lists level 1, then level 2, then
        ' level 3.
        Dim dbcmdEstructuras As IDbCommand
        Dim dsEstructuras As New DataSet
        Dim dTableFiltroNivel1 As DataTable
        Dim dTableFiltroNivel2 As DataTable = Nothing
        Dim dTableFiltroNivel3 As DataTable = Nothing
        Dim dTableEstructuras As DataTable
        Dim drEstructura As DataRow

        Try
            'PRIMER NIVEL
            dbcmdEstructuras = ConsultasEstructuras.dbCmdSelectEstructurasDocumentalesHijasconInfoCarpetaPadre(iIdFiltroEstructuraPadre, bModoHistorico)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdEstructuras, dsEstructuras, "EstructurasPrimerNivel")
            dTableFiltroNivel1 = dsEstructuras.Tables("EstructurasPrimerNivel")

            'SEGUNDO NIVEL
            For Each drEstructura In dTableFiltroNivel1.Rows
                ' A level-1 row is marked required when any of its direct children is required.
                ' The filter on this parent's id keeps other parents' children out of the check.
                ' Only level 1 is marked this way; level-2 rows keep their stored
                ' archivo_requerido.
                dbcmdEstructuras = ConsultasEstructuras.dbCmdSelectEstructurasDocumentalesHijasconInfoCarpetaPadre(drEstructura.Item("id_Estructura"), _
                                                                                                bModoHistorico)

                'Pido los datos
                Database.Item("DBCentral").GetDataSetFromQuery(dbcmdEstructuras, dsEstructuras, "EstructurasSegundoNivel")

                'bucle para marcar carpetas que sean requeridas para que se generen en la mochila
                'LAS MARCAMOS COMO REQUERIDAS SI TIENE ALGUNA CARPETA DEL SIGUIENTE NIVEL MARCADA COMO REQUERIDA
                If dsEstructuras.Tables("EstructurasSegundoNivel").Select("id_estructura_padre=" & drEstructura.Item("id_estructura") & " and archivo_requerido=1").Length > 0 Then drEstructura.Item("archivo_requerido") = 1

                ' Only a null level is filled, so a level stored in the database is kept. Files at
                ' level 1 stay null.
                If drEstructura.Item("nivel_documentacion") Is DBNull.Value _
                And drEstructura.Item("id_tipo_estructura") <> TiposEstructuras.Fichero Then
                    drEstructura.Item("nivel_documentacion") = 1
                End If

            Next

            'TERCER NIVEL: Nunca captura archivos
            If Not dsEstructuras.Tables("EstructurasSegundoNivel") Is Nothing _
            AndAlso dsEstructuras.Tables("EstructurasSegundoNivel").Rows.Count > 0 Then

                'RECORRO SEGUNDO NIVEL PARA OBTENER SUS HIJOS
                dTableFiltroNivel2 = dsEstructuras.Tables("EstructurasSegundoNivel")

                'BUSCO CARPETAS DE TERCER NIVEL
                For Each drEstructura In dTableFiltroNivel2.Rows

                    dbcmdEstructuras = ConsultasEstructuras.dbCmdSelectEstructurasDocumentalesHijasconInfoCarpetaPadre(drEstructura.Item("id_Estructura"), _
                                                                                                    bModoHistorico)
                    Database.Item("DBCentral").GetDataSetFromQuery(dbcmdEstructuras, dsEstructuras, "EstructurasTercerNivel")

                    'hay carpeta de tercer nivel?
                    If drEstructura.Item("nivel_documentacion") Is DBNull.Value _
                    And drEstructura.Item("id_tipo_estructura") <> TiposEstructuras.Fichero Then
                        drEstructura.Item("nivel_documentacion") = 2
                    End If

                    'habria expediente con filicheros en tercer nivel???
                    If drEstructura.Item("nivel_documentacion") Is DBNull.Value _
                    And drEstructura.Item("id_tipo_estructura") = TiposEstructuras.Fichero Then
                        ' A second-level file keeps this 3 only briefly. The unconditional line
                        ' below sets every second-level file to 2, including one with a stored
                        ' level.
                        drEstructura.Item("nivel_documentacion") = 3
                    End If

                    'para los documentos con ficheros de segundo nivel
                    If drEstructura.Item("id_tipo_estructura") = TiposEstructuras.Fichero Then drEstructura.Item("nivel_documentacion") = 2

                Next

                'tengo carpetas de tercer nivel ??
                dTableFiltroNivel3 = dsEstructuras.Tables("EstructurasTercerNivel")
                ' Only files get 3 at the third level. Third-level folders keep their stored
                ' level, which may be null.
                For Each drEstructura In dTableFiltroNivel3.Rows
                    If drEstructura.Item("id_tipo_estructura") = TiposEstructuras.Fichero Then drEstructura.Item("nivel_documentacion") = 3
                Next
            End If

            ' The copy is taken after all marks are made, so they are included. Appending levels 2
            ' and 3 to the copy leaves the dataset's level-1 table unchanged.
            dTableEstructuras = dTableFiltroNivel1.Copy

            'ME QUEDO CON LAS CARPETAS DE SEGUNDO NIVEL
            If Not dTableFiltroNivel2 Is Nothing Then Utilities.AppendRowsToDataTable(dTableEstructuras, dTableFiltroNivel2)
            If Not dTableFiltroNivel3 Is Nothing Then Utilities.AppendRowsToDataTable(dTableEstructuras, dTableFiltroNivel3)

            dTableEstructuras.TableName = "Estructuras"

            Return dTableEstructuras

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Devuelve las estructuras hijas del filtro pasado hasta 3 niveles de profundidad con datos del envio más reciente
    ''' de cada carpeta de nivel 2 y 3.
    ''' 1º Devuelve los datos de dos niveles del filtro pasado
    ''' 2º Devuelve solo los datos del envío más reciente de los datos de tercernivel
    ''' </summary>
    Private Function WebCeObtenerEstructurasHijasConInfoCarpetaDe(ByVal iIdExpediente As Integer, _
                                                          ByVal iIdTrabajo As Integer, _
                                                          ByVal iIdFiltroEstructuraPadre As Integer, _
                                                          Optional ByVal bIncluirSoloVigentes As Boolean = True) As DataTable
        ' Reads the whole structure of the case file and job with one query. Each level is then
        ' built in memory with DataViews filtered by parent id and sorted by orden_documentacion.
        Dim dbcmdEstructuras As IDbCommand
        Dim dTableFiltroNivel1 As DataTable
        Dim dTableFiltroNivel2 As DataTable
        Dim dTableFiltroNivel3 As DataTable
        Dim dTableEstructuras As DataTable
        Dim dTableHijosNivel1 As DataTable
        Dim dTableHijosNivel2 As DataTable
        Dim drEstructura As DataRow
        Dim dsEstructurasTotal As New DataSet
        Dim oDataView As DataView

        Try
            'La consulta devuelve carpetas con y sin envio, usamos la info de sin envio para marcar si tiene ficheros o no
            dbcmdEstructuras = ConsultasEstructuras.dbCmdSelectEstructurasDocumentalesDeDocumento(iIdExpediente, iIdTrabajo, _
                                                                                                  bIncluirSoloVigentes)

            'Pido los datos
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdEstructuras, dsEstructurasTotal, "Estructuras")

            'Primer nivel
            oDataView = New DataView(dsEstructurasTotal.Tables("Estructuras"), "id_estructura_padre=" & iIdFiltroEstructuraPadre, _
                                     "orden_documentacion", DataViewRowState.CurrentRows)

            dTableFiltroNivel1 = oDataView.ToTable()

            ' dTableFiltroNivel3 is built at the end as a copy of level 1 followed by every other
            ' level, and is the returned table. The two clones start empty with the same columns.
            ' Children are appended parent by parent. With level-1 rows A and B, A's children A1
            ' and A2, B's child B1 and A1's child A1a, the rows come out as A, B, A1, A2, B1, A1a.
            dTableFiltroNivel2 = dTableFiltroNivel1.Clone()
            dTableEstructuras = dTableFiltroNivel1.Clone()


            'PRIMER NIVEL
            For Each drEstructura In dTableFiltroNivel1.Rows
                oDataView = New DataView(dsEstructurasTotal.Tables("Estructuras"), "id_estructura_padre=" & _
                                                                drEstructura.Item("id_estructura"), _
                                         "orden_documentacion", DataViewRowState.CurrentRows)

                ' The view already holds only this parent's children, so the Select below only
                ' checks whether any child is required.
                dTableHijosNivel1 = oDataView.ToTable()

                'bucle para marcar carpetas que sean requeridas para que se generen en la mochila
                'LAS MARCAMOS COMO REQUERIDAS SI TIENE ALGUNA CARPETA DEL SIGUIENTE NIVEL MARCADA COMO REQUERIDA
                If dTableHijosNivel1.Select("id_estructura_padre=" & drEstructura.Item("id_estructura") & " and archivo_requerido=1").Length > 0 Then drEstructura.Item("archivo_requerido") = 1

                If drEstructura.Item("nivel_documentacion") Is DBNull.Value _
                And drEstructura.Item("id_tipo_estructura") <> TiposEstructuras.Fichero Then
                    drEstructura.Item("nivel_documentacion") = 1
                End If

                If dTableFiltroNivel2 IsNot Nothing Then
                    Utilities.AppendRowsToDataTable(dTableFiltroNivel2, dTableHijosNivel1)
                End If

            Next

            'TERCER NIVEL: Nunca captura archivos
            If dTableFiltroNivel2 IsNot Nothing _
            AndAlso dTableFiltroNivel2.Rows.Count > 0 Then

                'BUSCO CARPETAS DE TERCER NIVEL
                For Each drEstructura In dTableFiltroNivel2.Rows

                    oDataView = New DataView(dsEstructurasTotal.Tables("Estructuras"), "id_estructura_padre=" & _
                                                                drEstructura.Item("id_estructura"), _
                                         "orden_documentacion", DataViewRowState.CurrentRows)

                    dTableHijosNivel2 = oDataView.ToTable()

                    'hay carpeta de tercer nivel?
                    If drEstructura.Item("nivel_documentacion") Is DBNull.Value _
                    And drEstructura.Item("id_tipo_estructura") <> TiposEstructuras.Fichero Then
                        drEstructura.Item("nivel_documentacion") = 2
                    End If

                    'habria expediente con filicheros en tercer nivel???
                    If drEstructura.Item("nivel_documentacion") Is DBNull.Value _
                    And drEstructura.Item("id_tipo_estructura") = TiposEstructuras.Fichero Then
                        drEstructura.Item("nivel_documentacion") = 3
                    End If

                    'para los documentos con ficheros de segundo nivel
                    If drEstructura.Item("id_tipo_estructura") = TiposEstructuras.Fichero Then drEstructura.Item("nivel_documentacion") = 2

                    If dTableEstructuras IsNot Nothing Then
                        ' dTableEstructuras collects only third-level rows here. The loop after
                        ' this one uses it to give level 3 to files.
                        Utilities.AppendRowsToDataTable(dTableEstructuras, dTableHijosNivel2)
                    End If

                Next

                'ficheros de nivel 3 en carpetas primer nivel
                For Each drEstructura In dTableEstructuras.Rows
                    ' Third-level folders keep their stored level; only files are set.
                    If drEstructura.Item("id_tipo_estructura") = TiposEstructuras.Fichero Then drEstructura.Item("nivel_documentacion") = 3
                Next


            End If

            dTableFiltroNivel3 = dTableFiltroNivel1.Copy
            Utilities.AppendRowsToDataTable(dTableFiltroNivel3, dTableFiltroNivel2)
            Utilities.AppendRowsToDataTable(dTableFiltroNivel3, dTableEstructuras)

            dTableFiltroNivel3.TableName = "Estructuras"

            Return dTableFiltroNivel3

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Update estado
    ''' </summary>
    Private Sub ActualizarEnvioCompletoEstructuras(ByVal dbTrans As IDbTransaction, _
                                                    ByVal dTableestructuras As DataTable, _
                                                    ByVal iEnvioCompleto As Integer, _
                                                    ByVal sAuditUpdate As String)
        Dim dbcmdUpdate As IDbCommand

        Try
            dbcmdUpdate = ConsultasEstructuras.dbCmdUpdateEnvioCompletoEstructuras(dTableestructuras, iEnvioCompleto, sAuditUpdate)
            ' The update runs inside the caller's transaction. Commit or rollback belongs to the
            ' caller, and nothing stays written if it rolls back.
            dbcmdUpdate.Transaction = dbTrans

            'UPDATE
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Delegate Sub CopiarArchivoDirectorioTemporalWebCEEventHandler(ByVal sRutaAntigua As String, ByVal sRutaNueva As String)
    Friend Delegate Sub CopiarArchivoEventHandler(ByVal sRutaAntigua As String, ByVal sRutaNueva As String)

End Class

''' <summary>
''' Implementa el control de alto nivel de operaciones con ficheros para la
''' estructura documental
''' Lo hace a través de la conexión con al implementación de la interfaz IEstructuraDocumentalFicheros
''' que es la que interactua con los servicios del so
''' </summary>
Friend Class EstructuraDocumentalFicheros
    Private m_oEstructuraFicheros As IEstructuraDocumentalFicheros

    Public Sub New()
        Try
            ' The implementation is always the Win32 one and every member forwards to it. That
            ' class already logs and throws LogSavedException, which passes through here without a
            ' second log entry.
            m_oEstructuraFicheros = New EstructuraDocumentalFicherosWin32
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#Region " Propiedades "

    Public ReadOnly Property SeparadorDirectorio() As String
        Get
            Try
                Return m_oEstructuraFicheros.SeparadorDirectorio
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property

    Public ReadOnly Property DirectorioBase() As String
        Get
            Try
                Return m_oEstructuraFicheros.DirectorioBase
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property

#End Region


    Public Sub CrearDirectorio(ByVal sDirectorio As String)
        Try
            m_oEstructuraFicheros.CrearDirectorio(sDirectorio)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub EliminarArchivo(ByVal sRutaArchivoAEliminar As String)
        Try
            m_oEstructuraFicheros.EliminarArchivo(sRutaArchivoAEliminar)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub MoverArchivo(ByVal sRutaAntigua As String, ByVal sRutaNueva As String)
        Try
            m_oEstructuraFicheros.MoverArchivo(sRutaAntigua, sRutaNueva)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub CopiarArchivo(ByVal sRutaAntigua As String, ByVal sRutaNueva As String)
        Try
            m_oEstructuraFicheros.CopiarArchivo(sRutaAntigua, sRutaNueva)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Function DameFechaUltimaModificacionFichero(ByVal sRutaFichero As String) As DateTime
        Try
            Return m_oEstructuraFicheros.DameFechaUltimaModificacionFichero(sRutaFichero)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

End Class

Friend Class EstructuraDocumentalFicherosWin32
    Implements IEstructuraDocumentalFicheros
    Private Const KEY_SEPARADOR_DIRECTORIO As String = "RemoteDirectorySeparator"
    Private Const KEY_DIRECTORIO_BASE As String = "RemoteDocStructPath"

    Public ReadOnly Property SeparadorDirectorio() As String Implements SolteVan.ComponentesDeServidor.RegistroDocumental.IEstructuraDocumentalFicheros.SeparadorDirectorio
        Get
            Try
                ' Returns Nothing when the key is absent from appSettings.
                Return System.Configuration.ConfigurationSettings.AppSettings.Item(KEY_SEPARADOR_DIRECTORIO)
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property

    Public ReadOnly Property DirectorioBase() As String Implements SolteVan.ComponentesDeServidor.RegistroDocumental.IEstructuraDocumentalFicheros.DirectorioBase
        Get
            Try
                ' The base path is resolved from configuration on every call; nothing is cached.
                Return IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_DIRECTORIO_BASE)
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property


    Public Sub CrearDirectorio(ByVal sDirectorio As String) Implements SolteVan.ComponentesDeServidor.RegistroDocumental.IEstructuraDocumentalFicheros.CrearDirectorio
        Try
            ' Creates every missing parent folder and does nothing if the folder already exists.
            System.IO.Directory.CreateDirectory((sDirectorio))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    Public Sub MoverArchivo(ByVal sRutaAntigua As String, ByVal sRutaNueva As String) Implements SolteVan.ComponentesDeServidor.RegistroDocumental.IEstructuraDocumentalFicheros.MoverArchivo
        ' sRutaNueva must contain a backslash. The folder is taken as its text up to the last one,
        ' and a path without one makes Substring fail. File.Move on .NET Framework 4.5 throws if
        ' the destination exists, so the old destination is deleted first. Source and destination
        ' must differ: with the same path the file is deleted and Move then finds no source. If
        ' Move fails for any reason, the file that was at the destination is already gone.
        Try
            'Creo el path por si no estaba creado
            'ahora pasamos la ruta nueva
            CrearDirectorio(sRutaNueva.Substring(0, sRutaNueva.LastIndexOf("\")))

            'elimino el archivo antiguo
            If IO.File.Exists(sRutaNueva) Then File.Delete(sRutaNueva)

            'movemos el archivo
            System.IO.File.Move(sRutaAntigua, sRutaNueva)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Function DameFechaUltimaModificacionFichero(ByVal sRutaFichero As String) As DateTime Implements SolteVan.ComponentesDeServidor.RegistroDocumental.IEstructuraDocumentalFicheros.DameFechaUltimaModificacionFichero
        Try
            ' sRutaFichero is relative to RemoteDocStructPath and joined with a backslash. For
            ' example, "<base>" and "12\a.pdf" give "<base>\12\a.pdf".
            Return IOUtils.GetLastModifyDateTime(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_DIRECTORIO_BASE) & "\" & sRutaFichero)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Sub CopiarArchivo(ByVal sRutaAntigua As String, ByVal sRutaNueva As String) Implements SolteVan.ComponentesDeServidor.RegistroDocumental.IEstructuraDocumentalFicheros.CopiarArchivo
        ' The same backslash rule as MoverArchivo applies. Copy overwrites an existing
        ' destination, so no delete is needed, and the source is kept.
        Try
            'Creo el path por si no estaba creado
            CrearDirectorio(sRutaNueva.Substring(0, sRutaNueva.LastIndexOf("\")))

            'movemos el archivo
            System.IO.File.Copy(sRutaAntigua, sRutaNueva, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Both paths go to the log with the error, each written directly after its label.
            LogServer.SaveErrorInLogFile(ex, {"RutaAntigua" & sRutaAntigua, "RutaNueva" & sRutaNueva})
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub EliminarArchivo(ByVal sRutaArchivo As String) Implements SolteVan.ComponentesDeServidor.RegistroDocumental.IEstructuraDocumentalFicheros.EliminarArchivo
        Try
            ' A missing file is not an error; the call then does nothing.
            If System.IO.File.Exists(sRutaArchivo) Then System.IO.File.Delete(sRutaArchivo)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class

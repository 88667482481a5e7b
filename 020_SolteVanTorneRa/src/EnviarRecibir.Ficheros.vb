' Moves document files between this client's document folder and the server in both directions,
' while keeping the local records and the progress display current. For sending, EnviarFicheros
' builds a list of local paths and hashes and gets upload flags and server paths back from a web
' service. It then uploads each flagged file, registers every file remotely to get a new id, and
' remaps the old local id to the new one inside the caller's transaction. For receiving,
' RecibirArchivos first tries to reuse a matching copy that already exists locally, and only the
' rows left over go to DescargarArchivosNoExistentesEnCliente for download. Every method wraps
' unexpected errors the same way: BusinessException and LogSavedException pass through unchanged,
' and anything else is logged and replaced by a new LogSavedException.
Imports System.Data.SqlClient
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports System.IO
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources
Imports System.Configuration
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Class EnviarRecibir

#Region "Constantes"
#End Region


#Region "Envio de Ficheros"
    ''' <summary>
    ''' Sends the files selected by oArrayDocs, then replaces each file's local id with the id
    ''' returned by the remote InsertarArchivo call. The first file with a null or drive-rooted path
    ''' throws and stops the whole run, so files before it are already uploaded and remapped.
    ''' </summary>
    Private Sub EnviarFicheros(ByVal dbTrans As IDbTransaction, ByVal oArrayDocs As ArrayList)
        Dim iIdNuevo As Integer
        Dim iIdAntiguo As Integer
        Try
            Dim dSetFicheros As New DataSet
            Dim estructuradocumental As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            ' Reads the rows to send from the DBCentral database into the FicherosEnviar table;
            ' later steps address this table by row index.
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectFicherosAEnviar(oArrayDocs)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetFicheros, "FicherosEnviar")

            Dim o_ws_fileClt As New WebServiceFileClient
            Dim sRutaBase As String = estructuradocumental.DameRutaBaseEstructuraDocumental

            Dim iNumeroArchivos As Integer = 0
            Dim dMediaKb As Double
            ' Throws a BusinessException before any upload if a listed file is missing on disk.
            Dim dTableFicheros As DataTable = dTableObtenerFicherosEnviar(dSetFicheros.Tables("FicherosEnviar"))

            ''lista ficheros enviados
            Dim dSetXMLFicherosEnviar_Hashes As New DataSet
            dSetXMLFicherosEnviar_Hashes.Tables.Add(dTableFicheros)

            ' Sends the schema along with the data so the server can rebuild the typed DataSet
            ' from the XML string.
            Dim sXMLFicherosEnviar_Hashes As String = Generic.ServiceComponents.XmlUtils.GetXmlDataAndSchemaFromDataset(dSetXMLFicherosEnviar_Hashes)

            Dim sXMLResultado As String
            Dim dSetRutas As DataSet

            ' The reply holds one row per file with id_archivo, ruta_local, PATH and the SUBIR
            ' flag. It is read row by row at the same index as FicherosEnviar.
            sXMLResultado = AccesoWebService.Ejecutar(GetType(EnviarRecibirServidor).Name, "DameRutasHashes", _
                                       New Object() {sXMLFicherosEnviar_Hashes, EstadoDeUsuario.IdEntidadUsuario})
            dSetRutas = XmlUtils.GetDataSetFromXmlString(sXMLResultado)

            'Tabla con las rutas de los ficheros a enviar

            Dim filas_estado As Integer = dSetRutas.Tables(0).Rows.Count
            Dim estructura As Integer
            Dim id_estado_informatico As Integer
            Dim id_tipo_archivo As String
            Dim id_estatus_verificado As String
            Dim id_entrada_archivo As String
            Dim usuario_validacion As String
            Dim fecha_validacion
            Dim id_formato As String
            Dim id_elemento_firmado As String
            Dim tipo_archivo As String
            Dim ruta_local As String
            Dim ruta As String
            Dim iMediaKbPorFichero As Double
            Dim iNumeroArchivosSubidosHastaAquí As Long = 0
            Dim iKbSubidos As Long
            Dim sMensajeProgresoEnvío As String
            Dim bSuscesfull As Boolean
            Dim sTiempoEstimadoRestante As String
            Dim drPreRow As DataRow
            Dim iNumeroTotalFicheros As Integer = 0

            ' Stores each file's byte length so the second loop can add up progress without
            ' touching the disk again.
            dSetFicheros.Tables("FicherosEnviar").Columns.Add(New DataColumn("Tamano_Ficheros"))

            ' First pass totals the bytes and the count of files flagged for upload, so the
            ' progress message can show "x of total". Despite its name, iKbSubidos holds bytes.
            For index = 0 To filas_estado - 1
                bSuscesfull = dSetRutas.Tables(0).Rows(index).Item("SUBIR")
                If bSuscesfull Then
                    Dim fich = New FileInfo(sRutaBase & "\" & dSetFicheros.Tables("FicherosEnviar").Rows.Item(index).Item("ruta"))
                    dSetFicheros.Tables("FicherosEnviar").Rows.Item(index).Item("Tamano_Ficheros") = fich.Length
                    iKbSubidos += fich.Length
                    iNumeroTotalFicheros += 1
                End If
            Next

            For index = 0 To filas_estado - 1
                drPreRow = dSetRutas.Tables(0).Rows(index)
                iIdAntiguo = drPreRow.Item("id_archivo")
                ruta_local = drPreRow("ruta_local")
                ruta = sRutaBase & "\" & ruta_local
                ' A relative path must not carry a drive prefix; for example, in "C:\x",
                ' Substring(1, 2) is ":\". A null or rooted path falls to the Else branch and
                ' throws.
                If (Not drPreRow.Item("ruta_local") Is DBNull.Value) And Not drPreRow.Item("ruta_local").SubsTring(1, 2) = ":\" Then
                    If CBool(drPreRow("SUBIR")) Then ''Hay que subirlo
                        Dim tiempo As New Generic.ServiceComponents.Stopwatch
                        tiempo.Start()
                        iNumeroArchivos += 1

                        ruta_local = drPreRow.Item("ruta_local")
                        ruta = sRutaBase & "\" & ruta_local
                        o_ws_fileClt.BufferSize = 4096
                        ' Keeps PATH up to and including its last backslash. For example,
                        ' "A\B\f.doc" gives the server folder "A\B\".
                        o_ws_fileClt.ServerFolderPath = drPreRow.Item("PATH").ToString.Substring(0, drPreRow.Item("PATH").ToString.LastIndexOf("\") + 1)

                        Dim sNombreFicheroEnviar As String
                        sNombreFicheroEnviar = Generic.ServiceComponents.IOUtils.GetFileNameFromPath(ruta)
                        ' Long file names are cut to 20 characters so the progress line stays
                        ' short. The Kb figures are byte counts divided by 1024 and rounded up.
                        If sNombreFicheroEnviar.Length > 20 Then
                            sMensajeProgresoEnvío = ResourcesPool.GetString("TextSubidos") & " " & Math.Ceiling(iNumeroArchivosSubidosHastaAquí / 1024) & " de " & Math.Ceiling(iKbSubidos / 1024) & " Kb.  (" & iNumeroArchivos & " de " & iNumeroTotalFicheros & " )  -  " & sNombreFicheroEnviar.Substring(0, 20)
                            Util_EnviarRecibir.ActualizaInfoProgreso(sMensajeProgresoEnvío, True, False)
                        Else
                            sMensajeProgresoEnvío = ResourcesPool.GetString("TextSubidos") & " " & Math.Ceiling(iNumeroArchivosSubidosHastaAquí / 1024) & " de " & Math.Ceiling(iKbSubidos / 1024) & " Kb.  (" & iNumeroArchivos & " de " & iNumeroTotalFicheros & " )  -  " & sNombreFicheroEnviar
                            Util_EnviarRecibir.ActualizaInfoProgreso(sMensajeProgresoEnvío, True, False)
                        End If

                        Application.DoEvents()
                        ' Adds this file's size before the upload, so the next message includes it
                        ' in the uploaded total.
                        iNumeroArchivosSubidosHastaAquí += dSetFicheros.Tables("FicherosEnviar").Rows.Item(index).Item("Tamano_Ficheros")
                        ''Subimos el fichero
                        o_ws_fileClt.SendFileAbsoluteDirectory(ruta, iIdAntiguo)
                        ' Elapsed time of this single upload, which is passed to the time estimate
                        ' below.
                        dMediaKb = tiempo.Stop
                        ' Before any registration step has been timed, the per-file registration
                        ' time starts at 1.
                        If index = 0 Then
                            iMediaKbPorFichero = 1
                        End If

                        Dim sTemp As String = ""
                        ' Estimates the remaining time only after files larger than 100000 bytes,
                        ' and not after the last row. It passes the remaining bytes and the last
                        ' measured registration time multiplied by the rows still to go.
                        If index < (filas_estado - 1) AndAlso Not dSetFicheros.Tables("FicherosEnviar").Rows.Item(index).Item("Tamano_Ficheros") Is DBNull.Value AndAlso dSetFicheros.Tables("FicherosEnviar").Rows.Item(index).Item("Tamano_Ficheros") > 100000 Then
                            sTemp = sEstimacionTemporal(dMediaKb, dSetFicheros.Tables("FicherosEnviar").Rows.Item(index).Item("Tamano_Ficheros"), iKbSubidos - iNumeroArchivosSubidosHastaAquí, iMediaKbPorFichero * (filas_estado - 1 - index))
                        End If
                        If Not sTemp = "" Then
                            sTiempoEstimadoRestante = sMensajeProgresoEnvío & vbCrLf & ResourcesPool.GetString("TextTiempoEstimadoRestanteSubida") & " " & sTemp
                            Util_EnviarRecibir.ActualizaInfoProgreso(sTiempoEstimadoRestante, True, False)
                        End If
                    End If
                Else
                    ruta_local = "null"
                    ' Raising here skips registration for this row and ends the loop; the
                    ' LogSavedException catch below rethrows it unchanged.
                    Throw New LogSavedException(ResourcesPool.GetString("RutasAbsolutas"))
                End If

                Dim drRow As DataRow

                Dim tiempo1 As New Generic.ServiceComponents.Stopwatch
                tiempo1.Start()

                drRow = dSetFicheros.Tables("FicherosEnviar").Rows.Item(index)
                estructura = drRow("id_estructura")
                tipo_archivo = ruta_local
                id_estado_informatico = drRow("id_estado_informatico")
                ' Null columns become the literal text "null" (or "" or Nothing for the validation
                ' fields) before they are passed to the web service.
                id_tipo_archivo = IIf(drRow("id_tipo_archivo") Is DBNull.Value, "null", drRow("id_tipo_archivo"))
                id_estatus_verificado = IIf(drRow("id_estatus_verificado") Is DBNull.Value, "null", drRow("id_estatus_verificado"))
                id_entrada_archivo = IIf(drRow("id_entrada_archivo") Is DBNull.Value, "null", drRow("id_entrada_archivo"))
                id_formato = IIf(drRow("id_formato") Is DBNull.Value, "null", drRow("id_formato"))
                usuario_validacion = IIf(drRow("usuario_validacion") Is DBNull.Value, "", drRow("usuario_validacion"))
                fecha_validacion = IIf(drRow("fecha_validacion") Is DBNull.Value, Nothing, drRow("fecha_validacion"))
                id_elemento_firmado = IIf(drRow("id_elemento_firmado") Is DBNull.Value, "null", drRow("id_elemento_firmado"))

                Application.DoEvents()
                ' This repeats the guard above; rows that fail it have already thrown, so it is
                ' always true at this point.
                If (Not drPreRow.Item("ruta_local") Is DBNull.Value) And Not drPreRow.Item("ruta_local").SubsTring(1, 2) = ":\" Then
                    ' Registration runs for every row that reaches this point, whether or not it
                    ' was uploaded in this pass. The retry count comes from the NumerodeIntentos
                    ' app setting, and the local relative path is passed in the tipo_archivo
                    ' position.
                    iIdNuevo = AccesoWebService.EjecutarVariosIntentos(GetType(EstructuraDocumental).Name, "InsertarArchivo", _
                                                    New Object() {estructura, tipo_archivo, id_estado_informatico, id_tipo_archivo, id_estatus_verificado, id_entrada_archivo, id_formato, _
                                                    usuario_validacion, fecha_validacion, id_elemento_firmado, "TorneRa: " & EstadoDeUsuario.UsuarioConectado, EstadoDeUsuario.IdEntidadUsuario}, _
                                                    CInt(ConfigurationSettings.AppSettings.Get("NumerodeIntentos")))
                End If

                ' Builds a one-row old-to-new id map. The insert, the three updates and the delete
                ' below all receive dbTrans, so they belong to the caller's transaction.
                Dim AllaMaquina As New DataTable("IdsArchivos")
                AllaMaquina.Columns.Add("Id_Antiguo", GetType(Integer))
                AllaMaquina.Columns.Add("Id_Nuevo", GetType(Integer))
                Dim nuevafila As DataRow = AllaMaquina.NewRow
                nuevafila("Id_Antiguo") = iIdAntiguo
                nuevafila("Id_Nuevo") = iIdNuevo
                AllaMaquina.Rows.Add(nuevafila)

                ''Se inserta el nuevo id en la base de datos CONSULTASVINCULADASAIDs/Archivos/ELIMINAR HISTORICO ENVIOS Y CONCURRENCIAS EN ESTA MAQUINA PAra q no se produzcan errores y/o peticiones de actualización de mis archivos ya eliminados
                InsertarNuevosIds(dbTrans, "Archivos", "Id_Archivo", AllaMaquina)

                'Y propagamos el UPDATE que indica que es del archivo.
                ActualizarIdsEnTabla(dbTrans, "Archivos_Historico_Envios", "Id_Archivo", AllaMaquina)
                ActualizarIdsEnTabla(dbTrans, "Archivos_Historico_Aperturas", "Id_Archivo", AllaMaquina)
                ActualizarIdsEnTabla(dbTrans, "Estructura_Documental_Archivos", "Id_Archivo", AllaMaquina)
                'Por fin borramos el viejo.
                BorrarIdsAntiguos(dbTrans, "Archivos", "Id_Archivo", AllaMaquina)

                ' The time taken by registration and remapping feeds the next file's
                ' remaining-time estimate.
                iMediaKbPorFichero = tiempo1.Stop
                Application.DoEvents()
            Next

        Catch bEx As BusinessException
            Throw bEx

        Catch lEx As LogSavedException
            Throw lEx

        Catch ex As Exception
            ' Unexpected errors are logged here and replaced by an empty LogSavedException, so
            ' callers see only the two known exception types.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try
    End Sub
#End Region


#Region "Recibo de Ficheros"


    ''' <summary>
    ''' Handles the incoming file rows: rows not marked for download are dropped, matching files
    ''' already on disk are copied into place, and the rows that remain are downloaded. Row
    ''' deletions happen on a copy, so the input DataSet is left unchanged.
    ''' </summary>
    Private Sub RecibirArchivos(ByVal dSetDatosGestion As DataSet)

        Try
            Dim EstructuraDocumental As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            Dim dTableNoActualizable As New DataTable()

            ''RECIBIR LA RUTA BASE PARA LOS ENVIOS
            Dim sRutaBasePorDefecto As String = EstructuraDocumental.DameRutaBaseEstructuraDocumental
            Dim CantidadFilas As Integer

            CantidadFilas = dSetDatosGestion.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Rows.Count

            ' AcceptChanges marks every copied row Unchanged, so Delete only flags a row as
            ' Deleted instead of removing it. This keeps index i aligned between the original
            ' table and the copy.
            dTableNoActualizable = dSetDatosGestion.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Copy
            dTableNoActualizable.AcceptChanges()


            For i As Integer = 0 To CantidadFilas - 1
                Dim sRutaDS As String
                Dim sRuta As String
                Dim sRutaBaseServidor As String
                Dim sRutaBase As String
                Dim iTamanoFichero As Integer
                Dim dtFechaModificacion As Date
                Dim arraylistRutas As ArrayList
                Dim bFichExistente As Boolean
                Application.DoEvents()

                ' Only rows whose download flag equals 1 are considered; the rest are dropped from
                ' the download list.
                If CInt(dSetDatosGestion.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Rows(i).Item(CAMPO_BAJAR_ARCHIVOS)) = 1 Then
                    sRutaDS = dSetDatosGestion.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Rows(i).Item("Ruta")
                    sRuta = sRutaBasePorDefecto.ToString & "\" & sRutaDS
                    sRutaBaseServidor = dSetDatosGestion.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Rows(i).Item("Ruta_Base_Servidor")
                    sRutaBase = sRutaBaseServidor.ToString & "\" & sRutaDS
                    iTamanoFichero = dSetDatosGestion.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Rows(i).Item("Tamano_Fichero")
                    dtFechaModificacion = dSetDatosGestion.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Rows(i).Item("Fecha_Modificacion")
                    arraylistRutas = New ArrayList
                    ' Paths that resolve outside the document base (for example through "..") are
                    ' logged and dropped, never copied.
                    If Not sRutaDS.Trim = "" AndAlso Not bRutaDentroDeBase(sRutaBasePorDefecto, sRutaDS) Then
                        LogServer.SaveErrorInLogFile("Ruta de archivo fuera de la estructura documental: " & sRutaDS)
                        dTableNoActualizable.Rows(i).Delete()
                    ElseIf Not sRutaDS.Trim = "" Then
                        Dim sSinBarraBaseEstDocumental() As String = sRutaDS.Split("\")
                        ' Looks in the first two folder levels under the base for a file with the
                        ' same name, size and modification date, and collects any matches in
                        ' arraylistRutas. A path without a backslash has no second segment and
                        ' ends in the generic error handler.
                        bFichExistente = IOUtils.bFileExistsInDir(EstructuraDocumental.DameRutaBaseEstructuraDocumental & "\" & sSinBarraBaseEstDocumental(0) & "\" & sSinBarraBaseEstDocumental(1) & "\", sRutaDS.Substring(sRutaDS.LastIndexOf("\") + 1), iTamanoFichero, dtFechaModificacion, arraylistRutas)
                        If bFichExistente Then
                            Dim sMensajeActualizandoHistorico As String
                            sMensajeActualizandoHistorico = ResourcesPool.GetString("TextActualizandoHistorico") & " " & (i + 1).ToString & "/" & CantidadFilas.ToString & " - " & Generic.ServiceComponents.IOUtils.GetFileNameFromPath(sRuta)
                            Util_EnviarRecibir.ActualizaInfoProgreso(sMensajeActualizandoHistorico, False, False)
                            ' A local match is copied to the expected path and the row is dropped,
                            ' so only rows with no match remain for download.
                            bCopiaFicheroANuevaRutaCliente(sRuta, arraylistRutas)
                            dTableNoActualizable.Rows(i).Delete()
                        End If
                    Else
                        ' A row with an empty path stays in the list, and the download step logs
                        ' it again.
                        LogServer.SaveErrorInLogFile("Para algunos archivos se están tratando de bajar Rutas vacías...")
                    End If
                Else
                    dTableNoActualizable.Rows(i).Delete()
                End If

                Application.DoEvents()
            Next

            ' Rows.Count includes rows flagged Deleted, so this call happens whenever the table
            ' had any rows; the callee skips the deleted ones.
            If dTableNoActualizable.Rows.Count > 0 Then
                Application.DoEvents()
                DescargarArchivosNoExistentesEnCliente(dTableNoActualizable)
            End If

        Catch bEx As BusinessException
            Throw bEx

        Catch lEx As LogSavedException
            Throw lEx

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Downloads each non-deleted row's file from the server base folder to the same relative path
    ''' under the local document base, and shows running byte and file counts.
    ''' </summary>
    Private Sub DescargarArchivosNoExistentesEnCliente(ByVal dTableArchivos As DataTable)
        Try
            Dim o_ws_fileClt As New WebServiceFileClient
            Dim dataEstructuraDocumental As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            Dim dRowFila As DataRow
            Dim iTamanoTotal As Integer
            Dim iTamanoRecibidoHastaAhora As Integer
            Dim iNumeroArchivos As Integer
            Dim iTotalArchivos As Integer
            Dim iTamanoFichero As Integer
            Dim sRutaBaseClociente As String
            Dim sRuta As String
            Dim sRutaBaseServidor As String
            Dim sRutaLocal As String
            Dim sRutaAPreparar As String
            Dim sMensajeProgresoRecibo As String

            sRutaBaseClociente = dataEstructuraDocumental.DameRutaBaseEstructuraDocumental


            o_ws_fileClt.BufferSize = 4096


            ' The totals count every non-deleted row, including those later skipped for an empty
            ' or outside path, so the final count can exceed the files actually received.
            For Each dRowFila In dTableArchivos.Rows
                If Not dRowFila.RowState = DataRowState.Deleted Then
                    iTamanoTotal += CInt(dRowFila("Tamano_Fichero"))
                    iTotalArchivos += 1
                End If
            Next

            iNumeroArchivos = 0

            For Each dRowFila In dTableArchivos.Rows

                Application.DoEvents()
                If Not dRowFila.RowState = DataRowState.Deleted Then
                    sRutaLocal = dRowFila("Ruta")
                    sRutaAPreparar = sRutaBaseClociente & "\" & sRutaLocal

                    ' The containment check is repeated because this method walks rows
                    ' independently of the caller's checks.
                    If Not sRutaLocal.Trim = "" AndAlso Not bRutaDentroDeBase(sRutaBaseClociente, sRutaLocal) Then
                        LogServer.SaveErrorInLogFile("Ruta de archivo fuera de la estructura documental: " & sRutaLocal)
                    ElseIf Not sRutaLocal.Trim = "" Then

                        iNumeroArchivos += 1

                        sRutaBaseServidor = dRowFila("Ruta_Base_Servidor")
                        sRuta = sRutaBaseServidor & "\" & sRutaLocal
                        iTamanoFichero = dRowFila("Tamano_Fichero")
                        Dim sNombreFicheroEnviar As String = Generic.ServiceComponents.IOUtils.GetFileNameFromPath(sRutaAPreparar)
                        ' Names longer than 15 characters are shown cut to 14. The receive side
                        ' divides by 1000 for Kb, while the send side divides by 1024.
                        If sNombreFicheroEnviar.Length > 15 Then
                            sMensajeProgresoRecibo = ResourcesPool.GetString("TextRecibidos") & " " & Math.Ceiling(iTamanoRecibidoHastaAhora / 1000) & " de " & Math.Ceiling(iTamanoTotal / 1000) & " Kb.  (" & iNumeroArchivos & " de " & iTotalArchivos & " )  -  " & sNombreFicheroEnviar.Substring(0, 14)
                            Util_EnviarRecibir.ActualizaInfoProgreso(sMensajeProgresoRecibo, False, False)
                        Else
                            sMensajeProgresoRecibo = ResourcesPool.GetString("TextRecibidos") & " " & Math.Ceiling(iTamanoRecibidoHastaAhora / 1000) & " de " & Math.Ceiling(iTamanoTotal / 1000) & " Kb.  (" & iNumeroArchivos & " de " & iTotalArchivos & " )  -  " & sNombreFicheroEnviar
                            Util_EnviarRecibir.ActualizaInfoProgreso(sMensajeProgresoRecibo, False, False)
                        End If

                        Application.DoEvents()

                        ' The size is added before the transfer, so the message shown for a file
                        ' excludes that file.
                        iTamanoRecibidoHastaAhora += iTamanoFichero
                        o_ws_fileClt.ServerFolderPath = sRutaBaseServidor


                        ' The first argument is the local target and the second is the server-side
                        ' path, built as Ruta_Base_Servidor & "\" & Ruta.
                        o_ws_fileClt.UnSecureReceiveFile(sRutaAPreparar, sRuta)
                        Application.DoEvents()
                    Else
                        LogServer.SaveErrorInLogFile("Para algunos archivos se están tratando de bajar Rutas vacías...")
                    End If

                End If
            Next

        Catch bEx As BusinessException
            Throw bEx

        Catch lEx As LogSavedException
            Throw lEx

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds the request table for DameRutasHashes, with one row per input row kept in input
    ''' order. Each row gets the relative path as both ruta_local and PATH, SUBIR set to True and
    ''' the hash of the local file.
    ''' </summary>
    Private Function dTableObtenerFicherosEnviar(ByVal dTableFicheros As DataTable) As DataTable
        Try
            Dim estructuradocumental As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            Dim dTableBaseEnvio As New DataTable
            dTableBaseEnvio.Columns.Add(New DataColumn("id_archivo"))
            dTableBaseEnvio.Columns.Add(New DataColumn("ruta_local"))
            dTableBaseEnvio.Columns.Add(New DataColumn("PATH"))
            dTableBaseEnvio.Columns.Add(New DataColumn("HASH"))
            dTableBaseEnvio.Columns.Add(New DataColumn("SUBIR"))

            For Each drRow As DataRow In dTableFicheros.Rows
                Dim dRowFicheroActual As DataRow = dTableBaseEnvio.NewRow
                dRowFicheroActual("ruta_local") = CStr(drRow("ruta"))
                dRowFicheroActual("id_archivo") = CStr(drRow("id_archivo"))
                dRowFicheroActual("PATH") = CStr(drRow("ruta"))
                dRowFicheroActual("SUBIR") = True
                ' A single missing file throws a BusinessException and cancels the whole list; no
                ' partial table is returned.
                If File.Exists(estructuradocumental.DameRutaBaseEstructuraDocumental & "\" & CStr(drRow("ruta"))) Then
                    dRowFicheroActual("HASH") = IOUtils.sHashFromFile(estructuradocumental.DameRutaBaseEstructuraDocumental & "\" & CStr(drRow("ruta")))
                    dTableBaseEnvio.Rows.Add(dRowFicheroActual)
                Else
                    Throw New BusinessException(ResourcesPool.GetString("TextArchivosCorruptos"), "Rutas vacías ó absolutas")
                End If
            Next

            Return dTableBaseEnvio

        Catch bEx As BusinessException
            Throw bEx
        Catch lEx As LogSavedException
            Throw lEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Resolves both paths with GetFullPath so that ".." segments are collapsed, then checks the
    ''' prefix case-insensitively. The trailing backslash on the base prevents a sibling such as
    ''' "C:\Docs2\a" from matching "C:\Docs\"; for example, base "C:\Docs" with "..\Win\x" resolves
    ''' to "C:\Win\x" and returns False.
    ''' </summary>
    Private Function bRutaDentroDeBase(ByVal sRutaBase As String, ByVal sRutaRelativa As String) As Boolean
        Dim sBaseCompleta As String = Path.GetFullPath(sRutaBase & "\")
        Dim sRutaCompleta As String = Path.GetFullPath(sRutaBase & "\" & sRutaRelativa)
        Return sRutaCompleta.StartsWith(sBaseCompleta, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' If the target is missing, copies into it the candidate with the latest CreationTime,
    ''' creating the parent folder first. If the target already exists, nothing is copied.
    ''' </summary>
    Private Function bCopiaFicheroANuevaRutaCliente(ByVal sRutaFichero As String, ByVal arraylistfiles As ArrayList) As Boolean
        Try
            Dim ultimafecha As DateTime
            ultimafecha = New DateTime(1, 1, 1)
            Dim fileinfoFile As FileInfo
            fileinfoFile = New FileInfo(sRutaFichero)
            Dim fileinfoUltimoFichero As FileInfo
            Dim dirinfoDirectory As DirectoryInfo
            ' An existing target is never overwritten, and File.Copy below is called without
            ' overwrite.
            If Not fileinfoFile.Exists Then
                For Each fileinfoFich As FileInfo In arraylistfiles
                    Application.DoEvents()
                    ' The comparison is strict, so with equal creation times the earlier candidate
                    ' in the list is kept. An empty list leaves no candidate, and the copy fails
                    ' into the generic handler.
                    If fileinfoFich.CreationTime > ultimafecha Then
                        fileinfoUltimoFichero = fileinfoFich
                        ultimafecha = fileinfoFich.CreationTime
                    End If
                Next
                Application.DoEvents()
                ' The parent folder is everything before the last backslash of the target path.
                If Not Directory.Exists(sRutaFichero.Substring(0, sRutaFichero.LastIndexOf("\"))) Then
                    dirinfoDirectory = Directory.CreateDirectory(sRutaFichero.Substring(0, sRutaFichero.LastIndexOf("\")))
                End If
                File.Copy(fileinfoUltimoFichero.FullName, sRutaFichero)
            End If

        Catch lEx As LogSavedException
            Throw lEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class

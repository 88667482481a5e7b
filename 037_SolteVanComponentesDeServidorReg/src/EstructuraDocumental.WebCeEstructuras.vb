' Serves web requests over the document structures of a work item: listing them, reading one
' structure or folder, adding a file, and deleting one, several, or all structures under a folder.
' Each public method follows the same sequence. It loads language resources, builds a messages
' table, and runs a chain of check calls. After each check, the shared iErrores flag decides
' whether the next check and the database call through m_oEstructuraDocBBDD are reached. In
' Finally, a copy of the messages table is appended to oDs, so a successful call returns its data
' together with any warnings. A call stopped by a failed check returns an otherwise empty DataSet.
' Exceptions not already logged are written with SaveErrorInLogFile and replaced by a
' LogSavedException, while a LogSavedException is rethrown as is.
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Databases
Imports ZipForge
Imports Generic.Log
Imports Generic.Log.Server
Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region "Publicos"
    ''' <summary>
    ''' Returns every structure of the work item, starting from structure id 0, once the work
    ''' selection check passes. bIncluirHistoricoEntregas is forwarded so the database layer can
    ''' include the delivery history.
    ''' </summary>
    Public Function WebCeDameEstructuras(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal bIncluirHistoricoEntregas As Boolean, _
                                          ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte) As DataSet
        Dim oDs As New DataSet
        Dim oDt As New DataTable
        ' Read after each check call to decide whether to go on; nothing in this method sets it
        ' directly.
        Dim iErrores As Boolean
        Dim oDocumento As New Documento

        Try
            CargarRecursosEnIdioma(iIdioma)
            oDt = WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not iErrores Then
                oDs = m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, 0, True, bIncluirHistoricoEntregas, False, False, 2, True)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' When the check fails, oDs is still the empty DataSet created at declaration, so the
            ' caller receives only the messages table. A copy is added so the table returned to
            ' the caller is independent of oDt.
            oDs.Tables.Add(oDt.Copy)
        End Try

        Return oDs

    End Function
    ''' <summary>
    ''' Returns only the folder-type structures, in a table named Carpetas. It reads the full
    ''' structure set, drops the file and digital-signature tables, and filters out structures of
    ''' type 4.
    ''' </summary>
    Public Function WebCeDameEstructurasCarpetas(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte) As DataSet
        Dim oDs As New DataSet
        Dim oDt As New DataTable
        Dim iErrores As Boolean
        Dim oDocumento As New Documento
        Dim oDv As DataView
        Dim oDtCarpetas As DataTable

        Try
            CargarRecursosEnIdioma(iIdioma)
            oDt = WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not iErrores Then
                oDs = m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, 0, True, False, False, False, 2, True)
                ' The Contains guards stop Remove from throwing when the database layer did not
                ' produce one of these tables.
                If oDs.Tables.Contains("Archivos") Then oDs.Tables.Remove("Archivos")
                If oDs.Tables.Contains("Firmasdigitales") Then oDs.Tables.Remove("Firmasdigitales")
                oDv = New DataView(oDs.Tables("EstructurasDocumentales"))
                ' Example: structure rows of types 1, 4 and 2 leave only the rows of types 1 and 2
                ' in the filtered view.
                oDv.RowFilter = "id_tipo_estructura<>4"
                ' ToTable builds a new table, detached from oDs, so it can be renamed and added
                ' after the original EstructurasDocumentales table is removed.
                oDtCarpetas = oDv.ToTable.Copy
                oDtCarpetas.TableName = "Carpetas"
                oDs.Tables.Remove("EstructurasDocumentales")
                oDs.Tables.Add(oDtCarpetas)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDs.Tables.Add(oDt.Copy)
        End Try

        Return oDs

    End Function

    ''' <summary>
    ''' Reads a single structure. Unlike the listing methods, it runs the structure check even when
    ''' the work check has already set iErrores. The caller's language and the file-detail flag are
    ''' passed through to the query.
    ''' </summary>
    Public Function WebCeDameEstructura(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructura As Integer, _
                                          ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal bMostrarDetalleArchivo As Boolean) As DataSet
        Dim oDs As New DataSet
        Dim oDt As New DataTable
        Dim iErrores As Boolean
        Dim oDocumento As New Documento

        Try
            CargarRecursosEnIdioma(iIdioma)
            oDt = WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            WebCeComprobacionesSelectEstructura(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructura, False)
            If Not iErrores Then
                oDs = m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, iIdEstructura, False, False, False, bMostrarDetalleArchivo, iIdioma, True)
            End If
        Catch ex As LogSavedException
            ' Records the exception text in the messages table before the exception is passed on.
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            Throw ex
        Catch ex As Exception
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDs.Tables.Add(oDt.Copy)
        End Try

        Return oDs

    End Function
    ''' <summary>
    ''' Convenience overload that reads the structure without file detail. It adds its own logging
    ''' wrapper around the full overload.
    ''' </summary>
    Public Function WebCeDameEstructura(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructura As Integer, _
                                          ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte) As DataSet
        Try
            Return WebCeDameEstructura(iIdExpediente, iIdTrabajo, iIdEstructura, iIdEntidadPropietario, iIdioma, False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Returns the general information of a folder together with its structures. Entrega-type
    ''' structures are rejected with a warning instead of data.
    ''' </summary>
    Public Function WebCeDameInformacionEstructuraCarpeta(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructura As Integer, _
                                          ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte) As DataSet
        Dim oDs As New DataSet
        Dim oDt As New DataTable
        Dim iErrores As Boolean
        Dim oDocumento As New Documento
        Dim iTipoEstructura As TiposEstructuras

        'La informacion se dara en español
        Try
            ' Only the resources use the fixed value; iIdioma is still what the checks and the
            ' folder-info query receive.
            CargarRecursosEnIdioma(4)
            oDt = WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not iErrores Then
                WebCeComprobacionesSelectEstructura(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructura, False)
            End If
            ' The type is read even when the checks above flagged an error, so an Entrega
            ' structure also adds its warning in that case.
            iTipoEstructura = DameValorCampoEnTabla("Estructura_Documental", "Id_Tipo_Estructura", "Id_Estructura", iIdEstructura)
            If iTipoEstructura = TiposEstructuras.Entrega Then
                WebCeMensajesProcesadoNuevoRegistro(oDt, TiposProcesadoMensajes.Warning, "Debe indicarse Estructura de Tipo carpeta")
                iErrores = True
            End If
            ' Two tables are added: the folder information, then the structure table. The
            ' structure table is renamed to Carpeta after it is added, while oDs still finds it by
            ' its original name.
            If Not iErrores Then
                'Anexamos la info general de la carpeta en el trabajo
                oDs.Tables.Add(WebCeDameInfoCarpetaDeEstructuraEnTrabajo(iIdExpediente, iIdTrabajo, iIdEstructura, iIdioma).Copy)
                'Tambien las estructuras de la carpeta
                oDs.Tables.Add(m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, iIdEstructura, False, False, False, False, 2, True).Tables("EstructurasDocumentales").Copy)
                'Lo renombramos para que no de problema y no importa que use la misma tabla estructuras o que tengamos las dos
                oDs.Tables("EstructurasDocumentales").TableName = "Carpeta"
            End If

        Catch ex As LogSavedException
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            Throw ex
        Catch ex As Exception
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDs.Tables.Add(oDt.Copy)
        End Try

        Return oDs

    End Function

    ''' <summary>
    ''' Adds a file under a parent structure after three checks: the work selection, the parent
    ''' structure, and the file itself (name, bytes, location). It then returns the refreshed
    ''' structure set of that parent.
    ''' </summary>
    Public Function WebCeInsertarArchivo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraPadre As Integer, _
                                        ByVal sNombreArchivo As String, ByVal oBytesArchivo As Byte(), ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim oDs As New DataSet
        Dim oDt As New DataTable
        Dim iErrores As Boolean
        Dim oDocumento As New Documento
        Dim iId_Archivo As Integer
        Dim dsNewEstructuras As DataSet

        Try
            CargarRecursosEnIdioma(iIdioma)
            oDt = WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not iErrores Then WebCeComprobacionesSelectEstructura(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructuraPadre, False)
            If Not iErrores Then WebCeComprobacionesPostArchivo(oDt, iErrores, True, iIdioma, iIdEstructuraPadre, sNombreArchivo, iIdExpediente, iIdTrabajo, oBytesArchivo)
            If Not iErrores Then
                ' The user name is wrapped in an object array, the same form the delete calls in
                ' this class use for the user.
                iId_Archivo = InsertarArchivoDesdeOrigen(Nothing, iIdExpediente, iIdTrabajo, iIdEstructuraPadre, "", sNombreArchivo, _
                                                           oBytesArchivo, iIdioma, New Object() {sUsuario})
                ' Passing Nothing for the folders table means only the parent's view is rebuilt.
                ' The resulting DataSet becomes oDs, so the messages table is appended to it in
                ' Finally.
                dsNewEstructuras = WebCePreparadSetEstructurasArchivos(iIdExpediente, iIdTrabajo, iIdEstructuraPadre, Nothing)
                oDs = dsNewEstructuras
            End If
        Catch ex As LogSavedException
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            Throw ex
        Catch ex As Exception
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDs.Tables.Add(oDt.Copy)
            dsNewEstructuras = Nothing
            oDocumento = Nothing
        End Try

        Return oDs

    End Function

    ''' <summary>
    ''' Deletes one structure after the select-work, update-work, select-structure and delete
    ''' checks. The result holds only the messages table.
    ''' </summary>
    Public Function WebCeDeleteEstructuraArchivo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructura As Integer, _
                                                               ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim oDs As New DataSet
        Dim oDt As New DataTable
        Dim iErrores As Boolean
        Dim oDocumento As New Documento

        Try
            CargarRecursosEnIdioma(iIdioma)
            oDt = WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not iErrores Then oDocumento.WebCeComprobacionesActualizarTrabajo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not iErrores Then WebCeComprobacionesSelectEstructura(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructura, False)
            If Not iErrores Then WebCeComprobacionesDeleteArchivo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdEstructura)
            If Not iErrores Then
                ' Wraps the single id in a one-row table so the batch deletion routine can be
                ' reused. Example: iIdEstructura 57 gives one row with Id_Estructura = 57.
                Dim dtEstructuras As New DataTable
                dtEstructuras.Columns.Add("Id_Estructura", Type.GetType("System.Int32"))
                dtEstructuras.Rows.Add(iIdEstructura)
                m_oEstructuraDocBBDD.WebCeBorrarEstructuras(iIdExpediente, iIdTrabajo, dtEstructuras, New Object() {sUsuario})
            End If
        Catch ex As LogSavedException
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            Throw ex
        Catch ex As Exception
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDs.Tables.Add(oDt.Copy)
        End Try

        Return oDs

    End Function
    ''' <summary>
    ''' Overload that passes 1 as the structure whose files are shown in the refreshed result.
    ''' </summary>
    Public Function WebCeDeleteEstructurasArchivo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal dTableEstructuras As DataTable, _
                                                               ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Try
            Return WebCeDeleteEstructurasArchivo(iIdExpediente, iIdTrabajo, dTableEstructuras, 1, iIdEntidadPropietario, iIdioma, sUsuario)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Deletes a batch of structures listed by id_estructura in dTableEstructuras. It then returns
    ''' the refreshed view of iIdEstructuraPadreMostrarArchivos and of the folders that contained
    ''' the deleted structures.
    ''' </summary>
    Public Function WebCeDeleteEstructurasArchivo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal dTableEstructuras As DataTable, _
                                                               ByVal iIdEstructuraPadreMostrarArchivos As Integer, _
                                                               ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim oDs As New DataSet
        Dim oDt As New DataTable
        Dim iErrores As Boolean
        Dim oDocumento As New Documento
        Dim dRow As DataRow
        Dim dtCarpetasEstructuras As DataTable
        Dim dsNewEstructuras As DataSet

        Try
            CargarRecursosEnIdioma(iIdioma)
            oDt = WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not iErrores Then oDocumento.WebCeComprobacionesActualizarTrabajo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            ' Every row is checked before anything is deleted. Once one row fails, the remaining
            ' rows are skipped and nothing is deleted. A Nothing table, or a row without
            ' id_estructura, throws and ends in a LogSavedException.
            For Each dRow In dTableEstructuras.Rows
                If Not iErrores Then
                    WebCeComprobacionesSelectEstructura(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, CInt(dRow("id_estructura")), False)
                End If
                If Not iErrores Then
                    WebCeComprobacionesDeleteArchivo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, CInt(dRow("id_estructura")))
                End If
            Next

            ' The containing folders are looked up before WebCeBorrarEstructuras runs, while the
            ' structures being removed can still be found.
            If Not iErrores Then
                'Nos guardamos las carpetas contenedoras
                dtCarpetasEstructuras = WebCeDameCarpetasDeArchivos(iIdExpediente, iIdTrabajo, dTableEstructuras)
                m_oEstructuraDocBBDD.WebCeBorrarEstructuras(iIdExpediente, iIdTrabajo, dTableEstructuras, New Object() {sUsuario})

                ' The folders found earlier are passed along so their contents are refreshed
                ' together with the display parent.
                dsNewEstructuras = WebCePreparadSetEstructurasArchivos(iIdExpediente, iIdTrabajo, iIdEstructuraPadreMostrarArchivos, dtCarpetasEstructuras)
                oDs = dsNewEstructuras

            End If
        Catch ex As LogSavedException
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            Throw ex
        Catch ex As Exception
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDs.Tables.Add(oDt.Copy)
        End Try

        Return oDs

    End Function
    ''' <summary>
    ''' Finds the folders that hold the given file structures. It builds a query from the ids
    ''' through ConsultasEstructuras and runs it on the DBCentral connection. The returned table
    ''' stays owned by the local DataSet, so callers that want to attach it elsewhere need a copy.
    ''' </summary>
    Private Function WebCeDameCarpetasDeArchivos(ByVal iIdExpediente As Integer, iIdTrabajo As Integer, ByVal dTableArchivos As DataTable) As DataTable
        Dim oDsCarpetasAfectadas As New DataSet
        Dim sSql As String

        Try
            sSql = ConsultasEstructuras.dbCmdSelectWebCeCarpetasDeEstructurasArchivo(iIdExpediente, iIdTrabajo, dTableArchivos)
            DataBase("DBCentral").GetDataSetFromQuery(sSql, oDsCarpetasAfectadas, "CarpetasAfectadas")

            Return oDsCarpetasAfectadas.Tables("CarpetasAfectadas")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Removes everything inside a folder. The extra folder check rejects structures that are not
    ''' folders. The result holds only the messages table.
    ''' </summary>
    Public Function WebCeDeleteEstructuraArchivosDeCarpeta(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructura As Integer, _
                                                           ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim oDs As New DataSet
        Dim oDt As New DataTable
        Dim iErrores As Boolean
        Dim oDocumento As New Documento

        Try
            CargarRecursosEnIdioma(iIdioma)
            oDt = WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not iErrores Then oDocumento.WebCeComprobacionesActualizarTrabajo(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            If Not iErrores Then WebCeComprobacionesSelectEstructura(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructura, False)
            If Not iErrores Then WebCeComprobacionesSelectEstructuraCarpeta(oDt, iErrores, True, iIdioma, iIdEntidadPropietario, iIdEstructura)
            If Not iErrores Then m_oEstructuraDocBBDD.WebCeBorrarEstructurasDeCarpeta(iIdExpediente, iIdTrabajo, iIdEstructura, New Object() {sUsuario})

        Catch ex As LogSavedException
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            Throw ex
        Catch ex As Exception
            Call WebCeMensajesProcesadoError(oDt, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDs.Tables.Add(oDt.Copy)
        End Try

        Return oDs

    End Function

    ''' <summary>
    ''' Builds the folder information for a structure. The lookup keys are the document title, the
    ''' procedure type, whether the document was modified, and the folder's documentation and group
    ''' ids. Two columns are added: whether files may be attached now, and whether the folder may be
    ''' edited.
    ''' </summary>
    Private Function WebCeDameInfoCarpetaDeEstructuraEnTrabajo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructura As Integer, ByVal iIdioma As Byte) As DataTable
        Dim oDocumento As New Documento
        Dim iIdTituloDocumento As Integer
        Dim iTipoTramite As SolteVan.ComponentesDeServidor.Constantes.tiposTramite
        Dim iModificado As Byte
        Dim oTablasTipos As New TablasTipos
        Dim dtInfoCarpetaTipo As DataTable
        Dim idDocumentacionActual As Integer
        Dim idGrupoActual As Integer
        Dim iEnvioCompleto As Byte

        Try
            iIdTituloDocumento = oDocumento.iDameIdTituloDocumento(iIdExpediente, iIdTrabajo)
            iTipoTramite = oDocumento.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "Id_Visado_Tramite")
            ' The boolean result is mapped to 1 or 0 for the type-table query.
            iModificado = IIf(oDocumento.bEsDocumentoModificado(Nothing, iIdExpediente, iIdTrabajo), 1, 0)

            ' A structure of type 4 is replaced by its parent, so the information describes the
            ' containing folder. Example: structure 90 of type 4 with parent 12 gives the
            ' information of structure 12.
            If DameValorCampoEnTabla("Estructura_Documental", "Id_Tipo_Estructura", "Id_Estructura", iIdEstructura) = 4 Then
                iIdEstructura = DameValorCampoEnTabla("Estructura_Documental", "Id_Estructura_Padre", "Id_Estructura", iIdEstructura)
            End If

            idDocumentacionActual = DameValorCampoEnTabla("Estructura_Documental", "Id_Documentacion", "Id_Estructura", iIdEstructura)
            idGrupoActual = DameValorCampoEnTabla("Estructura_Documental", "Id_Grupo_Documental", "Id_Estructura", iIdEstructura)
            ' A group id of 0 is passed to the query as -1.
            If idGrupoActual = 0 Then idGrupoActual = -1

            'Necesitamos:
            '1- Info de la carpeta
            '2- Si se pueden adjuntar documentos
            '3- Sii la documentacion esta entregada
            'Para ello miramos si las estructuras se han entregado o no
            dtInfoCarpetaTipo = oTablasTipos.GetTablaTiposEspecial("infocarpeta", iIdTituloDocumento, iTipoTramite, iModificado, iIdioma, idDocumentacionActual, idGrupoActual).Tables(0)
            ' The added columns start as DBNull in every row; only the first row is filled below.
            dtInfoCarpetaTipo.Columns.Add("Permite_Anexar_Archivos_En_Estado_Actual", Type.GetType("System.Byte"))

            iEnvioCompleto = oDocumento.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "enviocompleto")

            dtInfoCarpetaTipo.Columns.Add("SePuede_Editar", Type.GetType("System.Byte"))
            ' With no rows returned, the table is returned with the two new columns left empty.
            If dtInfoCarpetaTipo.Rows.Count > 0 Then
                dtInfoCarpetaTipo.Rows(0).Item("Permite_Anexar_Archivos_En_Estado_Actual") = dtInfoCarpetaTipo.Rows(0).Item("Permite_Anexar_Archivos")
                ' Example: with Permite_Anexar_Archivos = 1, enviocompleto 1 gives 0 for attaching
                ' and 0 for editing, while enviocompleto 0 gives 1 and 1. A value of 2 keeps the
                ' copied attach value but gives 0 for editing, because that line tests <> 0.
                If iEnvioCompleto = 1 Then
                    dtInfoCarpetaTipo.Rows(0).Item("Permite_Anexar_Archivos_En_Estado_Actual") = 0
                End If
                dtInfoCarpetaTipo.Rows(0).Item("SePuede_Editar") = IIf(iEnvioCompleto <> 0, 0, 1)
            End If

            Return dtInfoCarpetaTipo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function



#End Region


End Class

Imports Generic
Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.IO

Partial Public Class EstructuraDocumental
Inherits MarshalByRefObject


#Region "Tablas de registro de archivos"
    Friend Function DameIdArchivoDeEstructuraDocumental(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdEstructura As Integer) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Dim oRes As Object

        Try

            dbCmd = Consultas.dbCmdSelectIdArchivoDeEstructuraDocumental(iIdEstructura)
            dbCmd.Transaction = dbtrans
            oRes = Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

            ' The Object result is converted to Integer on return, and a Nothing result becomes 0.
            ' A failed conversion is logged and rethrown like any other error.
            Return oRes
        Catch slEx As Log.LogSavedException
            ' LogSavedException has already been logged, so it is passed on as is. Any other
            ' exception is logged once and replaced by a LogSavedException.
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Dado el identificador de archivo retorna el idElemento de Firma que lo firma, si existe
    ''' </summary>
    ''' <param name="dbtrans"></param>
    ''' <param name="iIdArchivo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function DameIdElementoFirmadoDeArchivo(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdArchivo As Integer) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Dim oRes As Object

        Try

            dbCmd = Consultas.dbCmdSelectIdElementoFirmadoDeArchivo(iIdArchivo)
            dbCmd.Transaction = dbtrans
            oRes = Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

            ' A Nothing result becomes 0, so 0 here is read as no signing element.
            Return oRes
        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    Private Function DameIdEstructuraDeArchivo(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdArchivo As Integer) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Dim oRes As Object

        Try

            dbCmd = Consultas.dbCmdSelectIdEstructuraDeArchivo(iIdArchivo)
            dbCmd.Transaction = dbtrans
            oRes = Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

            ' The same conversion rule applies: a Nothing result becomes 0.
            Return oRes
        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    Public Function InsertarEstructuraDocumentalArchivo(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdArchivo As Integer, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object) As Integer

        Try

            m_oEstructuraDocBBDD.InsertarEstructuraDocumentalArchivo(dbTrans, iIdArchivo, iIdEstructura, oAuditValues)

        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
#End Region


    Public Function InsertarVersionesEstructuraDocumental(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdVersion As Integer, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object) As Integer
        Dim dbCmd As System.Data.IDbCommand

        Try
            'Solo la insertamos si no está ya incluida en la versión
            dbCmd = Databases.Database.Item("DBCentral").NewCommand("Select Count(*) from tp_versiones_estructura_documental where id_version=" & iIdVersion.ToString() & " And id_estructura=" & iIdEstructura.ToString())
            dbCmd.Transaction = dbTrans
            If Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd) = 0 Then
                dbCmd = Consultas.dbCmdInsertVersionesEstructuraDocumental(iIdVersion, iIdEstructura, oAuditValues)
                dbCmd.Transaction = dbTrans
                Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Else
                ' A repeated insert is only written to the log file and no exception is raised, so
                ' consolidation goes on.
                Log.Server.LogServer.SaveErrorInLogFile("Id_estructura ya incluída en versión se intento incluír de nuevo al consolidar. Id_Version " & iIdVersion.ToString() & " Id_estructura=" & iIdEstructura.ToString)
            End If

        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    Public Function ActualizarAccionesDeEstructuraSinVersion(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdNuevaVersion As Integer, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object) As Integer
        Dim dbCmd As System.Data.IDbCommand

        Try
            dbCmd = Consultas.dbCmdUpdateAccionesEstructuraDocumentalSinVersion(iIdNuevaVersion, iIdEstructura, oAuditValues)
            dbCmd.Transaction = dbTrans
            Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    Public Function InsertarAccionesDeEstructura(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdTipoAccion As Integer, ByVal iIdEstructura As Integer, ByVal siIdsEstructurasAnteriores() As String, ByVal oAuditValues() As Object) As Integer
        Dim dbCmd As System.Data.IDbCommand

        Try
            If Not siIdsEstructurasAnteriores Is Nothing Then
                Dim i As Integer = 0
                ' An empty entry is skipped. A value that is not a number makes CInt fail, and
                ' that error is logged and rethrown.
                While Not i > siIdsEstructurasAnteriores.GetLength(0) - 1
                    If siIdsEstructurasAnteriores(i) <> "" Then
                        ' Each previous structure gets its own action row with the same action
                        ' type.
                        InsertarAccionesDeEstructura(dbTrans, iIdTipoAccion, iIdEstructura, CInt(siIdsEstructurasAnteriores(i)), oAuditValues)
                    End If
                    i += 1
                End While
            End If
        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    Public Function InsertarAccionesDeEstructura(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdTipoAccion As Integer, ByVal iIdEstructura As Integer, ByVal iIdEstructurasAnterior As Integer, ByVal oAuditValues() As Object) As Integer
        Dim dbCmd As System.Data.IDbCommand

        Try
            Dim iIdAccion As Integer
            ' Each action row takes a new id from the tp_acciones_por_estructura sequence before
            ' the insert.
            iIdAccion = Databases.Database.Item("DBCentral").Sequences.GetNextSequence(ComponentesDeServidor.Constantes.Secuencias.tp_acciones_por_estructura.ToString())
            dbCmd = Consultas.dbCmdInsertarAccionesEstructuraDocumental(iIdAccion, iIdEstructura, iIdEstructurasAnterior, iIdTipoAccion, oAuditValues)
            dbCmd.Transaction = dbTrans
            Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    Public Function CreaEstructuraBasica(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntrega As Integer, ByVal idIdioma As Byte, ByVal oAuditValues() As Object) As System.Data.DataTable
        Dim dbCmd As System.Data.IDbCommand
        Dim dtCarpetas As System.Data.DataTable
        Dim ds As System.Data.DataSet
        Dim dsEst As New System.Data.DataSet

        'Crea las estructuras básicas de directorios para un documento de un expedienteq
        Dim iIdEstructura As Integer
        Dim drFila As DataRow

        Try
            'Recuperamos la estructura documental del documento con sus carpetas
            'y deberemos completar con sub directorios aquellas que sean necesarias
            'pero no existan, tendra que venir con integridad referencial
            'Es la primera estructura que creamos
            ds = DameEstructuraBasica(dbtrans, iIdExpediente, iIdDocumento, idIdioma)
            'Esta la primera que cargamos que es la base de las carpetas que hay que crear
            dtCarpetas = ds.Tables("CarpetasBasicas")
            ' This column only carries the new ids inside this table; it is never written back as
            ' a table.
            dtCarpetas.Columns.Add("id_estructura")

            'Primeras carpetas de nivel 1
            For Each drFila In dtCarpetas.Rows
                ' A null nivel_documentacion is treated as level 1, so the folder hangs directly
                ' from the delivery structure iIdEntrega.
                If drFila("nivel_documentacion") Is System.DBNull.Value OrElse drFila("nivel_documentacion") = 1 Then
                    iIdEstructura = m_oEstructuraDocBBDD.InsertarUnaEstructura(dbtrans, iIdExpediente, iIdDocumento, iIdEntrega, drFila("id_Documentacion"), drFila("id_grupo_documental"), 1, CompruebaNombreDirectorioSobreEscrito(drFila), 0, oAuditValues)
                    drFila("id_estructura") = iIdEstructura
                    m_oEstructuraDocBBDD.ActualizarOrdenEstructura(dbtrans, iIdEstructura, drFila("Orden"))
                End If
            Next drFila

            'Restantes carpetas de nivel 2
            For Each drFila In dtCarpetas.Rows
                If Not drFila("nivel_documentacion") Is System.DBNull.Value AndAlso drFila("nivel_documentacion") = 2 Then
                    Dim drPadres() As DataRow
                    drPadres = dtCarpetas.Select("id_documentacion=" & drFila("id_documentacion_padre"))
                    ' A level-2 row whose parent is not in the table is skipped without error.
                    If drPadres.GetLength(0) > 0 Then
                        iIdEstructura = m_oEstructuraDocBBDD.InsertarUnaEstructura(dbtrans, iIdExpediente, iIdDocumento, drPadres(0)("id_estructura"), drFila("id_Documentacion"), drFila("id_grupo_documental"), 1, CompruebaNombreDirectorioSobreEscrito(drFila), 0, oAuditValues)
                        ' The id of a level-2 folder is not stored, and rows with any level other
                        ' than 1, 2 or null are never inserted, so at most two levels are built.
                        m_oEstructuraDocBBDD.ActualizarOrdenEstructura(dbtrans, iIdEstructura, drFila("Orden"))
                    End If
                End If
            Next drFila


            'Recuperamos las carpetas asociadas al documento de bbdd, las actuales
            dbCmd = ConsultasEstructuras.dbCmdSelectEstructuraDocumental(iIdExpediente, iIdDocumento)
            ' The transaction is attached only when one is given, so this read also works without
            ' a transaction.
            If Not dbtrans Is Nothing Then
                dbCmd.Transaction = dbtrans
            End If
            Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsEst, "EstructuraDocumental")

            ' This returns every current structure of the document, including ones that existed
            ' before this call, not just the folders created here.
            Return dsEst.Tables("EstructuraDocumental")
        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    Public Function CreaEstructuraBasicaTrasCambioTituloDocumento(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntrega As Integer, ByVal sTextoEntrega As String, ByVal oIdsEstructurasInsertar As ArrayList, ByVal oAuditValues() As Object) As System.Data.DataTable
        Dim dtEstructura As System.Data.DataTable
        Dim ds As New System.Data.DataSet
        Dim dtCarpetas, dtEstructuraAux As DataTable
        Dim dvCarpetasAsociadasFicheros As DataView
        Dim drCarpetaEstructura As DataRow
        Dim filtro() As DataRow
        Dim iIdTipoDocumentoConEstructura As Integer
        Dim iIdEstructuraCarpeta As Integer
        Dim iRet As Integer
        Dim dbCmd As System.Data.IDbCommand
        Dim iIdEstructuraPadre As Integer
        Dim siNombreNuevaCarpetaPadre As String
        Dim dtTipoDocumentacion As DataTable
        Dim oEstrBBDD As New EstructuraDocumentalBBDD
        Dim oExp As New Expediente
        Dim sExpedienteCodigo As String
        Dim sValoresActualizacionAuditoria As String

        Try
            sExpedienteCodigo = oExp.DameExpedienteCodigo(iIdExpediente)

            'Estrutura
            DameEstructurasDeDocumentoSegunFiltro(dbtrans, iIdExpediente, iIdDocumento, iIdEntrega, "(id_tipo_estructura=" & 1 & " Or id_tipo_estructura=" & 2 & " ) And id_documentacion<>" & TiposDocumentacion._100_CARPETA_ESCOBA, True, ds)
            dtEstructura = ds.Tables("Estructuras")
            Dim iIdGrupoDocumentalEstructura As Integer
            If dtEstructura.Rows.Count > 0 AndAlso Not dtEstructura.Rows(0)("id_grupo_documental") Is System.DBNull.Value Then
                iIdGrupoDocumentalEstructura = CType(dtEstructura.Rows(0)("id_grupo_documental"), Integer)
            End If

            'Carpetas
            dtCarpetas = DameEstructuraCompleta(dbtrans, iIdExpediente, iIdDocumento, 1).Tables("CarpetasBasicas")

            'Estrutura basica
            dtEstructuraAux = Me.CreaEstructuraBasica(dbtrans, iIdExpediente, iIdDocumento, iIdEntrega, 2, oAuditValues)
            'De la estructura básica eliminamos los que sobran:
            'Dejamos únicamente los del grupo de la entrega inicial
            'que no estén entre las estructuras debajo de 100 de la entrega inicial
            'Si estan ellos, habra que borrar el 100 en la entrega inicial
            For Each drCarpetaEstructura In dtEstructuraAux.Rows
                ' Only directory rows whose group and documentation pair is also in dtCarpetas are
                ' kept. A row with a null group or null documentation is always dropped.
                If drCarpetaEstructura("id_tipo_estructura") = TiposEstructuras.DirectorioBasico Or drCarpetaEstructura("id_tipo_estructura") = TiposEstructuras.Directorio Then
                    If Not drCarpetaEstructura("id_grupo_documental") Is System.DBNull.Value And Not drCarpetaEstructura("id_documentacion") Is System.DBNull.Value Then
                        If dtCarpetas.Select("id_grupo_documental=" & drCarpetaEstructura("id_grupo_documental") & " And id_documentacion=" & drCarpetaEstructura("id_documentacion")).GetLength(0) = 0 Then
                            drCarpetaEstructura.Delete()
                        End If
                    Else
                        drCarpetaEstructura.Delete()
                    End If
                Else
                    drCarpetaEstructura.Delete()
                End If
            Next
            ' AcceptChanges removes the rows marked as deleted, so the Select below only matches
            ' the kept folders.
            dtEstructuraAux.AcceptChanges()

            'Obtenemos el nombre del direcorio destino apartir de la entidad CARPETA_ESCOBA
            dtTipoDocumentacion = DameTipoDocumentacion(TiposDocumentacion._100_CARPETA_ESCOBA, 2).Tables(0)
            ' This fallback name is used only when the catalogue has no language-2 row for the
            ' catch-all type.
            siNombreNuevaCarpetaPadre = "CARPETA_ESCOBA"
            If dtTipoDocumentacion.Rows.Count > 0 Then
                siNombreNuevaCarpetaPadre = dtTipoDocumentacion.Rows(0)("nombre")
            End If

            'Comprueba si existe la carpeta 100 en la entrega inicial
            'y las estructuras debajo del 100
            iIdEstructuraPadre = m_oEstructuraDocBBDD.BuscarIdDeTipoDocumentacionEnEstructuraPadre(dbtrans, iIdEntrega, TiposDocumentacion._100_CARPETA_ESCOBA)
            If iIdEstructuraPadre = 0 Then
                'No existe, la insertamos y actualizamos el id_estructura_padre
                iIdEstructuraPadre = m_oEstructuraDocBBDD.InsertarUnaEstructura(dbtrans, iIdExpediente, iIdDocumento, iIdEntrega, TiposDocumentacion._100_CARPETA_ESCOBA, Nothing, 2, siNombreNuevaCarpetaPadre, 0, oAuditValues)
            Else
                'Obtenemos el titulo
                dbCmd = ConsultasEstructuras.dbCmdSelectUnaEstructura(iIdEstructuraPadre)
                dbCmd.Transaction = dbtrans
                Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "EstructuraCarpeta")
                ' An existing catch-all folder keeps its own title instead of the catalogue name,
                ' so the rebuilt file paths match the folder it actually has. Rows(0) fails if the
                ' structure cannot be read, and that error is logged and rethrown.
                siNombreNuevaCarpetaPadre = CType(ds.Tables("EstructuraCarpeta").Rows(0)("titulo"), String)
            End If

            'Actualizamos las estructuras que de verdad han cambiado y ya existan seleccionandolas
            'Ejemplo: La estructura original de la entrega inicial esta en 100\a\x y la nueva en 100\a\y
            'Por tanto id_estartura_padre debe ser el id_estructura de a\y en vez de repetir 100\a en cada carpeta
            'Esto se repite con cada carpeta en la estructura inicial
            For Each drCarpetaEstructura In dtEstructura.Rows
                ' Old and new folders are matched by id_documentacion alone, and only the first
                ' match is used.
                filtro = dtEstructuraAux.Select(" id_documentacion=" & drCarpetaEstructura("id_documentacion"))
                If filtro.GetLength(0) > 0 Then
                    ' The old folder's id and the matching new folder's id are passed together, so
                    ' the entries re-pointed here follow the new base folder instead of a repeated
                    ' copy under the catch-all folder.
                    dbCmd = ConsultasEstructuras.dbCmdUpdateEstructuraDocumentalIdEstructuraPadre(drCarpetaEstructura("id_estructura"), filtro(0)("id_estructura"), oAuditValues)
                    dbCmd.Transaction = dbtrans
                    iRet = Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

                    ' The same pair of ids is applied to the phase table so it agrees with the
                    ' structure table.
                    dbCmd = ConsultasEstructuras.dbCmdUpdateTpFasesEstructuraDocumentalIdEstructuraPadre(drCarpetaEstructura("id_estructura"), filtro(0)("id_estructura"), oAuditValues)
                    dbCmd.Transaction = dbtrans
                    iRet = Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If
            Next

            For Each drCarpetaEstructura In dtEstructura.Rows
                ' This runs after the re-parenting loop above and passes TiposEstructuras.Fichero,
                ' so only file entries still under each old folder are moved to the catch-all
                ' folder.
                dbCmd = ConsultasEstructuras.dbCmdUpdateEstructuraDocumentalIdEstructuraPadre(drCarpetaEstructura("id_estructura"), iIdEstructuraPadre, TiposEstructuras.Fichero, oAuditValues)
                dbCmd.Transaction = dbtrans
                iRet = Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

                'Cuando existan las estructuras de otra entrega debemos actualizar las de fase para que
                'repuntue al id_estructura relacionado anteriormente. No podemos confiar del identificador
                'devuelto por dbCmdUpdateEstructuraDocumentalIdEstructuraPadre
                'Solo actualizamos las necesarias
                dbCmd = ConsultasEstructuras.dbCmdSelectTpFasesEnIdEstructura(drCarpetaEstructura("id_estructura"))
                dbCmd.Transaction = dbtrans
                ' A Nothing result converts to 0, which means there is no phase folder to clear.
                Dim iIdEstructuraPadreNuevo As Integer = CType(Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd), Integer)
                If iIdEstructuraPadreNuevo <> 0 Then
                    BorrarCarpetaFaseTemporal(dbtrans, iIdEstructuraPadreNuevo, "", "", Now, oAuditValues)
                End If
            Next

            'Renombrado de rutas en fichero
            ActualizarRutaEstructurasArchivoAnhadidasConIdEstructuraPadreEnCambioDeTitulo(dbtrans, sExpedienteCodigo, iIdDocumento, iIdEstructuraPadre, siNombreNuevaCarpetaPadre, sTextoEntrega, oAuditValues)

            'Borrado de directorios de entrega inicial con sobrantes
            For Each drCarpetaEstructura In dtEstructura.Rows
                ' A negative id marks a folder held only in memory with no real database row yet,
                ' so its descendants are removed first and then the folder itself. Its files are
                ' not touched here because the earlier steps already moved them in the database.
                If drCarpetaEstructura("id_estructura") < 0 Then
                    'Esta creada en memoria y no tiene todavia un identificador real en bbdd
                    'Debemos borrar el directorio de la estructura así como sus descendientes
                    'No borramos los ficheros pues ya han sido movidos en bd

                    'Baja logica de descendientes
                    dbCmd = ConsultasEstructuras.dbCmdDeleteEstructuraDocumentalConIdEstructuraPadre(drCarpetaEstructura("id_estructura"))
                    dbCmd.Transaction = dbtrans
                    iRet = Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

                    'Baja logica de directorio
                    dbCmd = ConsultasEstructuras.dbCmdDeleteEstructuraDocumental(drCarpetaEstructura("id_estructura"))
                    dbCmd.Transaction = dbtrans
                    iRet = Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)
                Else
                    'Ya existe y de verdad es una carpeta sobrante que se debe borrar
                    sValoresActualizacionAuditoria = ""
                    ' Audit values are appended only when the audit columns exist. Otherwise an
                    ' empty string is passed.
                    If Databases.Audit.IsAuditColumnsPresent() Then
                        'Traemos los valores de auditoria para actualizar
                        sValoresActualizacionAuditoria = Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
                    End If

                    ' This is a logical removal dated with the current time; the row stays in the
                    ' table.
                    dbCmd = ConsultasEstructuras.dbCmdUpdateBajaEstructura(drCarpetaEstructura("id_estructura"), Now(), sValoresActualizacionAuditoria)
                    dbCmd.Transaction = dbtrans
                    Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

                End If
            Next

            'Si se ha quedado vacio borramos la carpeta 100 de la nueva entrega
            'Con baja fisica
            dbCmd = Consultas.dbCmdSelectEstructuraDocumentalDeIdEstructuraPadre(iIdEstructuraPadre)
            dbCmd.Transaction = dbtrans
            Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "EstructuraCarpetaEscoba")
            If ds.Tables("EstructuraCarpetaEscoba").Rows.Count = 0 Then
                BorrarEstructuraPorId(dbtrans, iIdEstructuraPadre, oAuditValues)
            End If

        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oEstrBBDD = Nothing
        End Try
    End Function

    'Renombrado de rutas en fichero
    Public Sub ActualizarRutaEstructurasArchivoAnhadidasConIdEstructuraPadreEnCambioDeTitulo(ByVal dbTrans As System.Data.IDbTransaction, ByVal sExpedienteCodigo As String, ByVal iIdDocumento As Integer, ByVal iIdEstructuraPadre As Integer, ByVal sNuevaCarpeta As String, ByVal sTextoEntregaInicial As String, ByVal oAuditValues() As Object)
        Dim dbCmd As System.Data.IDbCommand
        Dim dsRutaActualNueva, dsEstrutValidadasPrevia As DataSet
        Dim iIdArchivoAsociado As Integer
        Dim sNuevaRutaArchivo As String
        Dim drArchivo As DataRow

        Dim oEstrBBDD As New EstructuraDocumentalBBDD

        Try
            'Recuperamos los archivos que cuelgan de carpetas que ya pertenecen a nuestra nueva entrega 
            'e insertamos estos archivos ya que se han dado de baja
            dsEstrutValidadasPrevia = New DataSet
            dbCmd = ConsultasEstructuras.dbCmdSelectDatosArchivoDeEstructuraPadre(iIdEstructuraPadre)
            dbCmd.Transaction = dbTrans
            Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsEstrutValidadasPrevia, "Archivos")
            For Each drArchivo In dsEstrutValidadasPrevia.Tables("Archivos").Rows
                'Insertamos las estructuras en las carpetas dadas de alta originalmente en esta entrega
                If drArchivo("importada_version_procedencia") Is System.DBNull.Value OrElse drArchivo("importada_version_procedencia") = 0 Then
                    'Insertamos la estructura antigua anexionando los 1os módulos
                    iIdArchivoAsociado = drArchivo("id_archivo")
                    ' This path is relative to the base folder. Example: code "EXP1", document 25,
                    ' delivery "Inicial", folder "Escoba" and file "a.pdf" give
                    ' "EXP1\25\Inicial\Escoba\a.pdf".
                    sNuevaRutaArchivo = sExpedienteCodigo & "\" & iIdDocumento.ToString() & "\" & sTextoEntregaInicial & "\" & sNuevaCarpeta & "\" & ServiceComponents.IOUtils.GetFileNameFromPath(drArchivo("ruta"))

                    'renombra el archivo
                    dsRutaActualNueva = New DataSet
                    dbCmd = ConsultasEstructuras.dbCmdSelectArchivoConRuta(sNuevaRutaArchivo, iIdEstructuraPadre)
                    dbCmd.Transaction = dbTrans
                    Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsRutaActualNueva, "RutaArchivo")
                    ' If a file already has the new path under the catch-all folder, that one is
                    ' kept. The old record is left unchanged and nothing is copied on disk.
                    If dsRutaActualNueva.Tables("RutaArchivo").Rows.Count = 0 Then
                        'No existe el archivo nuevo, podemos modificar el archivo antiguo
                        'que no estaba validado e insertarlo en la estructura que cuelga de la
                        'nueva carpeta raiz
                        dbCmd = ConsultasEstructuras.dbCmdUpdateRutaArchivo(iIdArchivoAsociado, sNuevaRutaArchivo)
                        dbCmd.Transaction = dbTrans
                        Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

                        'Copia el físico siempre y cuando no esté ya creado, esto siempre
                        'va a ocurrir en esta carpeta al ejecutarse despues la cta escoba
                        'Por tanto vamos a evitar movimientos indeseados chequeando según ruta
                        'cuando la ruta no es coincidente si que se copia
                        If DameRutaBaseEstructuraDocumental() & "\" & drArchivo("ruta") <> DameRutaBaseEstructuraDocumental() & "\" & sNuevaRutaArchivo Then
                            ' A missing source file is skipped silently, while the database path
                            ' has already been updated.
                            If File.Exists(DameRutaBaseEstructuraDocumental() & "\" & drArchivo("ruta")) Then
                                m_oEstructuraDocFich.CopiarArchivo(DameRutaBaseEstructuraDocumental() & "\" & drArchivo("ruta"), DameRutaBaseEstructuraDocumental() & "\" & sNuevaRutaArchivo)
                            End If
                        Else
                            'Se comparte el mismo archivo físico y es renombrado en lugar de movido, por tanto
                            'No hay que hacer nada con el archivo en disco
                        End If
                    Else
                        'Ya existe el archivo nuevo, así que no movemos nada, pues el que hay
                        'dentro de la estructura nueva ya es el que debemos usar y no este por tanto
                        'No hay que hacer nada con el archivo en disco
                    End If
                Else
                    oEstrBBDD.BorrarEstructura(dbTrans, drArchivo("id_estructura"), True, oAuditValues)
                End If
                'Fin:Insertamos las estructuras en las carpetas dadas de alta originalmente en esta entrega
            Next
        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oEstrBBDD = Nothing
            dsRutaActualNueva = Nothing
            dsEstrutValidadasPrevia = Nothing
        End Try
    End Sub

    Public Function GetEstructurasCarpetasVersion(ByVal iIdVersion As Integer) As System.Collections.ArrayList
        Dim dbCmd As System.Data.IDbCommand
        Dim ds As DataSet
        Dim drCarpeta As DataRow
        Dim oIdsCarpetas As System.Collections.ArrayList

        Try
            ' This query runs without a transaction, so it does not see uncommitted changes made
            ' by the caller.
            dbCmd = ConsultasEstructuras.dbCmdSelectEstructurasCarpetasDeVersion(iIdVersion)
            ds = New DataSet
            Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "CarpetasVersion")
            oIdsCarpetas = New System.Collections.ArrayList()
            ' With no rows the method returns an empty list, never Nothing.
            If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
                If ds.Tables("CarpetasVersion").Rows.Count > 0 Then
                    For Each drCarpeta In ds.Tables("CarpetasVersion").Rows
                        ' ArrayList.Contains compares the boxed values by Equals, so each
                        ' id_documentacion is listed once, in the order it first appears.
                        If Not oIdsCarpetas.Contains(CType(drCarpeta("Id_Documentacion"), Integer)) Then
                            oIdsCarpetas.Add(CType(drCarpeta("Id_Documentacion"), Integer))
                        End If
                    Next
                End If
            End If
            Return oIdsCarpetas
        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    Private Function DameTipoDocumentacion(ByVal iIdDocumentacion As Integer, ByVal iIdioma As Integer) As System.Data.DataSet
        Dim dbCmd As System.Data.IDbCommand
        Dim ds As New System.Data.DataSet

        Try

            ' This catalogue read runs outside the caller's transaction.
            dbCmd = ConsultasEstructuras.dbCmdSelectTipoDocumentacion(iIdDocumentacion, iIdioma)
            Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "TipoDocumentacion")

            Return ds
        Catch slEx As Log.LogSavedException
            Throw slEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function


End Class

' Server-side data access for a document structure kept in the DBCentral database: deliveries,
' their child folders and files, file history rows and signatures. Each query is built by
' ConsultasEstructuras or Consultas and run through Database.Item("DBCentral"). Many methods take
' an IDbTransaction that they attach to their commands, so a caller can chain several of them
' between AbreTransaccion and CommitTransaccion or RollbackTransaccion, followed by
' CerrarTransaccion. A delivery starts with CrearEntrega, which clones the live subtree of the
' previous delivery and raises CopiarArchivo for each rewritten file path. It ends with
' CerrarEntrega, which titles it with a fixed-width timestamp that BuscarUltimaEntrega later
' orders by. Read methods fill named tables of a DataSet and return it, and unexpected exceptions
' are logged and rethrown as LogSavedException.
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.IO
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.WorkFlow
Imports Generic.Log.Server

''' <summary>
''' Holds no instance state apart from its constants and the CopiarArchivo event, so instances can
''' be created per call; all data lives in DBCentral and, for file contents, on disk.
''' </summary>
Friend Class EstructuraDocumentalBBDDSqlServer
    ''' <summary>
    ''' Work-type id compared with the result of ObtenerTipoTrabajo; only documents of this work
    ''' type have their phase-group code looked up before the document type is resolved.
    ''' </summary>
    Private Const ID_TRABAJO_EDIFICACION As Integer = 1
    ''' <summary>
    ''' Table names under which DameDatosExpediente and DameDatosDocumentosEnEstructuraDocumental
    ''' store their results; callers read the returned DataSet by these names, so renaming one
    ''' changes the contract.
    ''' </summary>
    Private Const TABLA_EXPEDIENTE As String = "Expediente"
    Private Const TABLA_DOCUMENTOS As String = "Documentos"
    Private Const TABLA_CARPETAS As String = "Carpetas"
    Private Const TABLA_ESTADOS As String = "Estados_Documentos"

    ''' <summary>
    ''' Raised by ActualizarRutaEstructura after a copied file's stored path has been rewritten,
    ''' with the old and the new path; handlers run synchronously inside the transaction of
    ''' CrearEntrega, so an exception from a handler aborts the copy.
    ''' </summary>
    Friend Event CopiarArchivo(ByVal sRutaAntigua As String, ByVal sRutaNueva As String)


    '==================================================
    ' Funcion para obtener los identificadores de las carpetas hijas del objeto pasado por parametro y las
    '     carpetas hijas de estas a dos niveles, filtrando por las carpetas de tipo directorio o directorio basico
    ' Parametros: iidEstructuraPadreInicial
    '==================================================
    Private Function dTableDameIdsCarpetasHijasDosNiveles(ByVal dbTrans As IDbTransaction, ByVal iidEstructuraPadreInicial As Integer) As DataTable
        Try
            Dim dbcmdSelect As IDbCommand
            Dim dsAAux As New DataSet
            Dim dTAAux As DataTable
            Dim i As Integer
            Dim iidEstructuraPadre As Integer

            ' Every query of this method targets the same "Hijas" table of dsAAux, and that table
            ' is what gets returned, so callers read first-level children and the expanded
            ' second-level children from one table; first-level children of any type are kept, but
            ' only those of type Directorio, DirectorioBasico or Entrega are expanded.
            iidEstructuraPadre = iidEstructuraPadreInicial
            'Obtenemos los hijos de la estructura padre
            dbcmdSelect = ConsultasEstructuras.dbCmdSelectEstructurasHijas(iidEstructuraPadre, True)
            ' The transaction is attached only when one is given, so the same code serves both the
            ' transactional overload and the overload without a transaction.
            If Not dbTrans Is Nothing Then dbcmdSelect.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Hijas")

            ' Copy takes a snapshot of the first-level rows; the loop walks this snapshot while
            ' the later queries keep writing into the "Hijas" table of dsAAux, so rows added there
            ' are never expanded and the depth stops at two levels.
            dTAAux = dsAAux.Tables("Hijas").Copy()

            If dTAAux.Rows.Count > 0 Then
                For i = 0 To dTAAux.Rows.Count - 1
                    ' The parent variable is reused as the id of the current child; the starting
                    ' id is no longer needed once the first query has run.
                    iidEstructuraPadre = CInt(dTAAux.Rows(i)("id_Estructura"))
                    'Establecemos los tipos de estructura documental que podrian tener documentación, y por tanto
                    'documentacion firmada
                    If dTAAux.Rows(i)("id_tipo_Estructura") = TiposEstructuras.Directorio Or _
                            dTAAux.Rows(i)("id_tipo_Estructura") = TiposEstructuras.DirectorioBasico Or _
                            dTAAux.Rows(i)("id_tipo_Estructura") = TiposEstructuras.Entrega Then

                        'Obtenemos los hijos de la estructura padre
                        dbcmdSelect = ConsultasEstructuras.dbCmdSelectEstructurasHijas(iidEstructuraPadre, True)
                        If Not dbTrans Is Nothing Then dbcmdSelect.Transaction = dbTrans
                        ' Second-level rows are written into the same "Hijas" table as the
                        ' first-level rows, not into a table of their own.
                        Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Hijas")

                    End If
                Next
            End If
            ' Returns the table held in dsAAux, not the snapshot dTAAux, because the snapshot
            ' never receives the second-level rows.
            Return dsAAux.Tables("Hijas")

        Catch exLog As Generic.Log.LogSavedException
            ' An exception that has already been logged passes through unchanged; any other
            ' exception is written to the log once and replaced by an empty LogSavedException, so
            ' callers only ever see that type and the details live in the log file. The methods
            ' below follow the same pattern.
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Runs the same two-level read with no transaction attached.
    ''' </summary>
    Private Function dTableDameIdsCarpetasHijasDosNiveles(ByVal iidEstructuraPadreInicial As Integer) As DataTable
        Try
            Return dTableDameIdsCarpetasHijasDosNiveles(Nothing, iidEstructuraPadreInicial)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload with no transaction; through the three-argument overload it passes the
    ''' -1 sentinel, so the last delivery to visar is looked up from the expediente and the
    ''' document.
    ''' </summary>
    Public Function DameEstructuraDocumentalAVisar(ByVal iIdExpediente As Integer, _
            ByVal iIdDocumento As Integer) As DataSet
        Try
            Return DameEstructuraDocumentalAVisar(Nothing, iIdExpediente, iIdDocumento)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    'Funcion que devuelve los archivos a visar de la ultima entrega
    '<param name="iIdExpediente">Identificador del expediente</param>
    '<param name="iIdDocumento">Identificador del documento</param>
    Public Function DameEstructuraDocumentalAVisar(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
           ByVal iIdDocumento As Integer, ByVal iIdEstructuraUltimaEntrega As Integer) As DataSet
        ' Commands are declared outside Try so that the Finally block can reach and dispose them.
        Dim dbCmd, dbCmdSelect As IDbCommand
        Try
            Dim dsAAux As New DataSet
            Dim dTAAux As DataTable
            Dim i As Integer
            Dim iIdEstructuraPadre As Integer
            Dim sTiposDocNoVisibles_Array As String()
            Dim sTiposDocumentoNoVisible As String
            Dim iIdDocumentacionCarpetas As String
            Dim sNombrePdfIndice As String

            ' Three settings are read on every call: a comma-separated list of documentation ids
            ' to hide, the documentation id of the index folder, and the file name of the index
            ' PDF.
            sTiposDocumentoNoVisible = System.Configuration.ConfigurationSettings.AppSettings.Get("TiposDocumentacionNoVisable")
            iIdDocumentacionCarpetas = System.Configuration.ConfigurationSettings.AppSettings.Get("IdDocumentacionDeCarpetaDeIndice")
            sNombrePdfIndice = System.Configuration.ConfigurationSettings.AppSettings.Get("NombrePdfIndice")

            ' A missing setting (Get returns Nothing, which VB compares equal to "") or an empty
            ' one gives a one-element array holding an empty string, so an id would have to render
            ' as an empty string to be hidden. Entries are matched by exact text: "5,9" hides ids
            ' 5 and 9, but "5, 9" yields " 9", which matches no id.
            If sTiposDocumentoNoVisible <> "" Then
                sTiposDocNoVisibles_Array = sTiposDocumentoNoVisible.Split(",")
            Else
                sTiposDocNoVisibles_Array = New String() {""}
            End If

            ' -1 is the sentinel for "not supplied". The id of the last delivery to visar is then
            ' read as a scalar for this expediente and document, and CInt turns a Nothing scalar
            ' into 0, which then becomes the parent of the child lookup.
            If iIdEstructuraUltimaEntrega = -1 Then
                dbCmdSelect = ConsultasEstructuras.dbCmdSelectIdEstructuraUltimaEntregaAVisar(iIdExpediente, iIdDocumento)
                If Not dbTrans Is Nothing Then dbCmdSelect.Transaction = dbTrans
                iIdEstructuraPadre = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect))
            Else
                iIdEstructuraPadre = iIdEstructuraUltimaEntrega
            End If

            'Damos la opcion de que nos lleguen las carpetas a visar pasadas por parametro
            dTAAux = dTableDameIdsCarpetasHijasDosNiveles(dbTrans, iIdEstructuraPadre)

            ' Each folder row decides what it adds to "Archivos". A visible folder adds all its
            ' files. A hidden folder adds only the index PDF, and only when its documentation id
            ' equals the configured index-folder id; any other hidden folder adds nothing. For
            ' example, with hidden list "5,9" and index-folder id "9", a row with id 2 adds all
            ' its files, id 9 adds only NombrePdfIndice and id 5 adds nothing.
            If dTAAux.Rows.Count > 0 Then
                For i = 0 To dTAAux.Rows.Count - 1
                    ' Rows whose id_documentacion is DBNull count as visible and take the Else
                    ' branch.
                    If (Not dTAAux.Rows(i).Item("id_documentacion") Is DBNull.Value) AndAlso Array.IndexOf(sTiposDocNoVisibles_Array, dTAAux.Rows(i).Item("id_documentacion").ToString()) >= 0 Then
                        'Si no es visible solo se obtiene el pdf del indice de su estructura padre
                        If (Not (dTAAux.Rows(i).Item("id_documentacion") Is DBNull.Value)) And iIdDocumentacionCarpetas = dTAAux.Rows(i).Item("id_documentacion") And Array.IndexOf(sTiposDocNoVisibles_Array, dTAAux.Rows(i).Item("id_documentacion").ToString()) >= 0 Then
                            ' The overload that takes sNombrePdfIndice restricts the file query to
                            ' the file with that name under the folder.
                            dbCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(dTAAux.Rows(i).Item("id_Estructura"), sNombrePdfIndice)
                            If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAAux, "Archivos")
                        End If
                    Else
                        ' Every branch writes into the same "Archivos" table name of dsAAux, which
                        ' is the table callers read.
                        dbCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(dTAAux.Rows(i).Item("id_Estructura"))
                        If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAAux, "Archivos")
                    End If
                Next
            Else
                ' With no child folders the file query still runs, with parent id 0, so "Archivos"
                ' is requested in this case too.
                dbCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(0)
                If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAAux, "Archivos")
            End If

            'Caso del pdf del indice
            If iIdExpediente = -1 And iIdDocumento = -1 Then
                ' Applies when both ids are -1, which is meaningful when the caller supplies a
                ' delivery id explicitly: the index PDF stored directly under that delivery is
                ' then added to "Archivos" as well.
                dbCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(iIdEstructuraPadre, sNombrePdfIndice)
                If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAAux, "Archivos")
            End If
            Return dsAAux
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            ' Finally runs on success and on failure alike; a variable that is still Nothing is
            ' skipped.
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Keeps the caller's transaction but leaves the delivery to be looked up, by passing the -1
    ''' sentinel.
    ''' </summary>
    Public Function DameEstructuraDocumentalAVisar(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
           ByVal iIdDocumento As Integer) As DataSet
        Try
            Return DameEstructuraDocumentalAVisar(dbTrans, iIdExpediente, iIdDocumento, -1)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Collects the files to sign for a delivery given explicitly; unlike the visado variant, no
    ''' documentation type is hidden and the index PDF gets no special handling.
    ''' </summary>
    Public Function DameEstructuraDocumentalAFirmar(ByVal dbTrans As IDbTransaction, ByVal iIdEstructuraUltimaEntrega As Integer) As DataSet
        Dim dbCmd, dbCmdSelect As IDbCommand
        Try
            Dim dsAAux As New DataSet
            Dim dTAAux As DataTable
            Dim i As Integer
            Dim iIdEstructuraPadre As Integer


            iIdEstructuraPadre = iIdEstructuraUltimaEntrega

            'Damos la opcion de que nos lleguen las carpetas a firmar pasadas por parametro
            dTAAux = dTableDameIdsCarpetasHijasDosNiveles(dbTrans, iIdEstructuraPadre)
            ' Every first- and second-level row has its files requested into "Archivos", whatever
            ' its id_documentacion holds.
            If dTAAux.Rows.Count > 0 Then
                For i = 0 To dTAAux.Rows.Count - 1
                    If dTAAux.Rows(i)("id_documentacion") IsNot DBNull.Value OrElse _
                        dTAAux.Rows(i)("id_documentacion") Is DBNull.Value Then
                        dbCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(dTAAux.Rows(i).Item("id_Estructura"))
                        If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAAux, "Archivos")
                    End If
                Next
            Else
                ' Without children the query still runs with parent 0 into "Archivos", as in the
                ' visado variant.
                dbCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(0)
                If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAAux, "Archivos")
            End If
            Return dsAAux
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same two-level walk as DameEstructuraDocumentalAFirmar, but it requests the deleted files of
    ''' each folder instead of the current ones and also names the table "Archivos", so only the
    ''' method called tells the two results apart.
    ''' </summary>
    Public Function DameEstructuraDocumentalArchivosEliminados(ByVal dbTrans As IDbTransaction, ByVal iIdEstructuraUltimaEntrega As Integer) As DataSet
        Dim dbCmd, dbCmdSelect As IDbCommand
        Try
            Dim dsAAux As New DataSet
            Dim dTAAux As DataTable
            Dim i As Integer
            Dim iIdEstructuraPadre As Integer


            iIdEstructuraPadre = iIdEstructuraUltimaEntrega

            'Damos la opcion de que nos lleguen las carpetas pasadas por parametro
            dTAAux = dTableDameIdsCarpetasHijasDosNiveles(dbTrans, iIdEstructuraPadre)
            If dTAAux.Rows.Count > 0 Then
                For i = 0 To dTAAux.Rows.Count - 1
                    If dTAAux.Rows(i)("id_documentacion") IsNot DBNull.Value OrElse _
                        dTAAux.Rows(i)("id_documentacion") Is DBNull.Value Then
                        dbCmd = ConsultasEstructuras.dbCmdSelectArchivosEliminadosDeEstructuraPadre(dTAAux.Rows(i).Item("id_Estructura"))
                        If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAAux, "Archivos")
                    End If
                Next
            Else
                dbCmd = ConsultasEstructuras.dbCmdSelectArchivosEliminadosDeEstructuraPadre(0)
                If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAAux, "Archivos")
            End If
            Return dsAAux
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Answers whether the last delivery to visar has at least one visible file, and stops at the
    ''' first folder that yields one.
    ''' </summary>
    Public Function bDimeSiHayEstructuraDocumentalAVisar(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
           ByVal iIdDocumento As Integer) As Boolean
        Dim dbCmd, dbCmdSelect As IDbCommand
        Try

            Dim dsAAux As New DataSet
            Dim dTAAux As DataTable
            Dim i As Integer
            Dim iIdEstructuraPadre As Integer
            Dim sTiposDocNoVisibles_Array As String()
            Dim sTiposDocumentoNoVisible As String
            Dim iIdDocumentacionCarpetas As String
            Dim sNombrePdfIndice As String

            ' Same comma-separated hidden list as in DameEstructuraDocumentalAVisar, with the same
            ' rule for a missing or empty setting.
            sTiposDocumentoNoVisible = System.Configuration.ConfigurationSettings.AppSettings.Get("TiposDocumentacionNoVisable")
            iIdDocumentacionCarpetas = System.Configuration.ConfigurationSettings.AppSettings.Get("IdDocumentacionDeCarpetaDeIndice")
            sNombrePdfIndice = System.Configuration.ConfigurationSettings.AppSettings.Get("NombrePdfIndice")

            If sTiposDocumentoNoVisible <> "" Then
                sTiposDocNoVisibles_Array = sTiposDocumentoNoVisible.Split(",")
            Else
                sTiposDocNoVisibles_Array = New String() {""}
            End If

            ' Here the delivery is always looked up from the expediente and the document; no
            ' overload takes it directly.
            dbCmdSelect = ConsultasEstructuras.dbCmdSelectIdEstructuraUltimaEntregaAVisar(iIdExpediente, iIdDocumento)
            If Not dbTrans Is Nothing Then dbCmdSelect.Transaction = dbTrans
            iIdEstructuraPadre = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect))

            dTAAux = dTableDameIdsCarpetasHijasDosNiveles(dbTrans, iIdEstructuraPadre)
            If dTAAux.Rows.Count > 0 Then
                For i = 0 To dTAAux.Rows.Count - 1
                    ' Hidden folders are skipped entirely, including the index folder whose PDF
                    ' the listing method would still include, so a delivery whose only files sit
                    ' in hidden folders answers False.
                    If (Not dTAAux.Rows(i).Item("id_documentacion") Is DBNull.Value) AndAlso Array.IndexOf(sTiposDocNoVisibles_Array, dTAAux.Rows(i).Item("id_documentacion").ToString()) >= 0 Then
                        Continue For
                    End If

                    dbCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(dTAAux.Rows(i).Item("id_Estructura"))
                    If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAAux, "Archivos")
                    ' The count covers everything written to "Archivos" so far; because the loop
                    ' exits at the first non-empty result, the first folder with any file decides
                    ' True.
                    If dsAAux.Tables("Archivos").Rows.Count > 0 Then
                        ' Assigning to the function name sets the return value; it starts as
                        ' False, so finishing the loop without a hit returns False.
                        bDimeSiHayEstructuraDocumentalAVisar = True
                        Exit For
                    End If
                Next
            Else
                ' With no child folders the method returns False, whatever this query writes into
                ' "Archivos".
                dbCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(0)
                If Not dbTrans Is Nothing Then dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAAux, "Archivos")

            End If
            Return bDimeSiHayEstructuraDocumentalAVisar
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs DameEstructuraDocumental with no transaction attached.
    ''' </summary>
    Public Function DameEstructuraDocumental( _
            ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Return DameEstructuraDocumental(Nothing, iIdExpediente, iIdDocumento)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fills up to four tables for one expediente and document: the structure tree, its files, the
    ''' current signing certificates and, outside TORNERA mode, the new certificates.
    ''' </summary>
    Public Function DameEstructuraDocumental(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, _
            ByVal iIdDocumento As Integer) As DataSet
        ' All four commands live outside Try so Finally can dispose the ones that were created; in
        ' TORNERA mode the fourth stays Nothing and is skipped.
        Dim dbcmdSelect, dbcmdSelectArchivos, dbcmdSelectFirmantes_Act, dbcmdSelectFirmantes_Nuevo As IDbCommand
        Try

            Dim dsAAux As New DataSet

            dbcmdSelect = ConsultasEstructuras.dbCmdSelectEstructuraDocumental( _
                iIdExpediente, iIdDocumento)
            If Not dbtrans Is Nothing Then dbcmdSelect.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "EstructuraDocumental")

            dbcmdSelectArchivos = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuras( _
                iIdExpediente, iIdDocumento)
            If Not dbtrans Is Nothing Then dbcmdSelectArchivos.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectArchivos, dsAAux, "Archivos")

            dbcmdSelectFirmantes_Act = ConsultasEstructuras.dbCmdSelectCertificadosDeFirmaActuales( _
                  iIdExpediente, iIdDocumento)
            If Not dbtrans Is Nothing Then dbcmdSelectFirmantes_Act.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectFirmantes_Act, dsAAux, "CertificadosDeFirmaActuales")

            ' In TORNERA mode the "CertificadosDeFirmaNuevos" table is absent from
            ' the result, so callers must check for it before reading it.
            If Not Constantes.TORNERA Then
                dbcmdSelectFirmantes_Nuevo = ConsultasEstructuras.dbCmdSelectCertificadosDeFirmaNuevos( _
               iIdExpediente, iIdDocumento)
                If Not dbtrans Is Nothing Then dbcmdSelectFirmantes_Nuevo.Transaction = dbtrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectFirmantes_Nuevo, dsAAux, "CertificadosDeFirmaNuevos")
            End If

            Return dsAAux
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbcmdSelect Is Nothing Then
                dbcmdSelect.Dispose()
                dbcmdSelect = Nothing
            End If
            If Not dbcmdSelectArchivos Is Nothing Then
                dbcmdSelectArchivos.Dispose()
                dbcmdSelectArchivos = Nothing
            End If
            If Not dbcmdSelectFirmantes_Act Is Nothing Then
                dbcmdSelectFirmantes_Act.Dispose()
                dbcmdSelectFirmantes_Act = Nothing
            End If
            If Not dbcmdSelectFirmantes_Nuevo Is Nothing Then
                dbcmdSelectFirmantes_Nuevo.Dispose()
                dbcmdSelectFirmantes_Nuevo = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads signer data into "Firmantes"; the string argument goes unchanged to
    ''' dbCmdSelectDatosFirmantes, and no transaction is attached.
    ''' </summary>
    Public Function DameDatosFirmantesArchivo(ByVal sIdCertificadosDeFirmaTotales As String) As DataSet
        Dim dbcmdSelect As IDbCommand
        Try
            Dim dsAAux As New DataSet

            dbcmdSelect = ConsultasEstructuras.dbCmdSelectDatosFirmantes(sIdCertificadosDeFirmaTotales)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Firmantes")

            Return dsAAux
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbcmdSelect Is Nothing Then
                dbcmdSelect.Dispose()
                dbcmdSelect = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Certificates relevant to one document, read into "CertificadosDeFirmaParaDocumento" with no
    ''' transaction.
    ''' </summary>
    Public Function DameCertificadosDeFirmaParaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbcmdSelect As IDbCommand
        Try
            Dim dsAAux As DataSet
            Dim dtFechaFirma As Date
            Dim oEstructuraDocumental As New EstructuraDocumental
            ' The signing date of the document's files, obtained through EstructuraDocumental,
            ' becomes a filter of the certificate query, so the result depends on that date as
            ' well as on the two ids.
            dtFechaFirma = oEstructuraDocumental.DameFechaFirmaFicherosEnDocumento(iIdExpediente, iIdDocumento)

            dsAAux = New DataSet
            dbcmdSelect = ConsultasEstructuras.dbCmdSelectCertificadosDeFirmaTotales( _
                  iIdExpediente, iIdDocumento, dtFechaFirma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "CertificadosDeFirmaParaDocumento")

            Return dsAAux
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbcmdSelect Is Nothing Then
                dbcmdSelect.Dispose()
                dbcmdSelect = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Resolves the document type in up to two steps and returns its basic folder groups in the
    ''' requested language; when no type can be resolved the function returns Nothing.
    ''' </summary>
    Public Function DameEstructuraBasica(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdiomaActual As Integer) As DataSet
        Try
            Dim iIdRelacion As Integer
            Dim iIdTipoTrabajo As Integer
            Dim iTipoDocumento As Integer
            Dim iTipologia As Integer
            Dim sCodigoGrupoFases As String

            ' Relation, work type and typology each come back as -1 when their lookup finds no
            ' row, and these -1 values are passed on to the type lookup as they are.
            iIdRelacion = ObtenerIdRelacion(iIdExpediente, iIdDocumento)
            iIdTipoTrabajo = ObtenerTipoTrabajo(iIdExpediente, iIdDocumento)
            iTipologia = ObtenerTipologia(iIdExpediente)

            ' The phase-group code matters only for the building work type; other work types pass
            ' an empty string, while a building document without a code passes the string "-1".
            If iIdTipoTrabajo = ID_TRABAJO_EDIFICACION Then
                sCodigoGrupoFases = ObtenerCodigoGrupoFases(iIdExpediente, iIdDocumento)
            Else
                sCodigoGrupoFases = ""
            End If
            iTipoDocumento = ObtenerTipoDocumento(iIdRelacion, iIdTipoTrabajo, iTipologia, sCodigoGrupoFases)
            ' Fallback when no type matches: the document's title id is tried, and 0 or a negative
            ' value is normalised to -1. For example, if the type lookup finds nothing and
            ' DameIdTituloDocumento yields 0 (CType of a Nothing scalar), iTipoDocumento ends as
            ' -1 and no DataSet is built.
            If iTipoDocumento = -1 Then
                iTipoDocumento = DameIdTituloDocumento(iIdExpediente, iIdDocumento)
                If iTipoDocumento <= 0 Then
                    iTipoDocumento = -1
                End If
            End If

            ' If the type is still -1, the function ends without a Return and gives back Nothing,
            ' so callers must test the result before reading tables from it.
            If iTipoDocumento <> -1 Then
                Return DameEstructuraSegunTipo(iIdExpediente, iIdDocumento, iTipoDocumento, iIdIdiomaActual)
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Opens a transaction on DBCentral for callers that chain several transactional methods; they
    ''' must later call CommitTransaccion or RollbackTransaccion and then CerrarTransaccion.
    ''' </summary>
    Public Function AbreTransaccion() As IDbTransaction
        Try
            Return Database.Item("DBCentral").OpenTransaction
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    'Funcion comun que inserta en la tabla estructura_documental.
    '<param name="iIdExpediente">Identificador del expediente</param>
    '<param name="iIdDocumento">Identificador del documento</param>
    '<param name="sIdPadre">Identificador de la estructura documental padre (puede ser un expediente, un documento, una carpeta o un fichero)</param>
    '<param name="sIdDocumentacion">Identificador de la documentación, en caso de que tenga.</param>
    '<param name="iIdTipoEstructura">Identificador del tipo de estructura</param>
    Public Function InsertarUnaEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
            ByVal sIdPadre As String, ByVal sIdDocumentacion As String, ByVal iIdTipoEstructura As Integer, ByVal sTitulo As String, _
                  ByVal iEnvioCompleto As Integer, ByVal oAuditValues() As Object) As Integer
        Dim dbcmdInsert As IDbCommand
        Try
            Dim iIdNuevaEstructura As Integer
            Dim sAuditColumnNames As String = ""
            Dim sAuditColumnValues As String = ""
            'Obtención de la cadena con los nombres de las columnas de auditoria
            If Audit.IsAuditColumnsPresent Then
                ' Audit fragments stay empty strings unless the schema has audit columns; in that
                ' case the column list and the values built from oAuditValues are spliced into the
                ' insert.
                sAuditColumnNames = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' The new id is taken from the "Estructura_Documental" sequence before the insert, so
            ' the method can return it without reading the row back.
            iIdNuevaEstructura = Database.Item("DBCentral").Sequences.GetNextSequence("Estructura_Documental")
            dbcmdInsert = Consultas.dbCmdInsertEstructuraDocumental(iIdNuevaEstructura, iIdExpediente, _
                   iIdDocumento, sIdPadre, sIdDocumentacion, iIdTipoEstructura, sTitulo, iEnvioCompleto, sAuditColumnNames, sAuditColumnValues)

            ' Attached unconditionally, unlike in the read methods; the caller owns the
            ' transaction and decides when to commit it.
            dbcmdInsert.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsert)

            ' CrearEntrega and CopiarEstructurasHijas use the returned id as the parent of the
            ' structures they insert next.
            Return iIdNuevaEstructura

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbcmdInsert Is Nothing Then
                dbcmdInsert.Dispose()
                dbcmdInsert = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same insert with no transaction: it executes on its own, so a later failure in the caller
    ''' cannot undo it.
    ''' </summary>
    Public Function InsertarUnaEstructura(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
            ByVal sIdPadre As String, ByVal sIdDocumentacion As String, ByVal iIdTipoEstructura As Integer, ByVal sTitulo As String, _
                  ByVal iEnvioCompleto As Integer, ByVal oAuditValues() As Object) As Integer
        Dim dbcmdInsert As IDbCommand
        Try
            Dim iIdNuevaEstructura As Integer
            Dim sAuditColumnNames As String = ""
            Dim sAuditColumnValues As String = ""
            'Obtención de la cadena con los nombres de las columnas de auditoria
            If Audit.IsAuditColumnsPresent Then
                sAuditColumnNames = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            iIdNuevaEstructura = Database.Item("DBCentral").Sequences.GetNextSequence("Estructura_Documental")
            dbcmdInsert = Consultas.dbCmdInsertEstructuraDocumental(iIdNuevaEstructura, iIdExpediente, _
                   iIdDocumento, sIdPadre, sIdDocumentacion, iIdTipoEstructura, sTitulo, iEnvioCompleto, sAuditColumnNames, sAuditColumnValues)
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsert)

            Return iIdNuevaEstructura

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbcmdInsert Is Nothing Then
                dbcmdInsert.Dispose()
                dbcmdInsert = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies the file record of iIdEstructuraAnterior under a new file id and links it to
    ''' iIdEstructura inside dbTrans; the physical file is not touched here.
    ''' </summary>
    Public Sub CopiarArchivosDeEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal iIdEstructuraAnterior As Integer, ByVal oAuditValues() As Object)

        Try
            Dim dbcmdSelect, dbcmdInsert As IDbCommand
            Dim dsAAux As New DataSet
            Dim iIdArchivo As Integer
            Dim drArchivo As DataRow

            'Establecemos la consulta y la ejecutamos
            dbcmdSelect = ConsultasEstructuras.dbCmdSelectDatosArchivo(iIdEstructuraAnterior)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Archivo")

            iIdArchivo = Database.Item("DBCentral").Sequences.GetNextSequence("Archivos")

            ' Rows(0) is required: a source structure with no file row makes this throw, which is
            ' logged and rethrown.
            drArchivo = dsAAux.Tables("Archivo").Rows(0)

            ' Path, IT state, type, verified status, entry, format and validation data are carried
            ' over. A DBNull validation user becomes an empty string and a DBNull date becomes
            ' Nothing. The signed-element argument is Nothing, so the copy starts without a
            ' signature link.
            dbcmdInsert = ConsultasEstructuras.dbCmdInsertArchivo(iIdArchivo, CStr(drArchivo.Item("ruta")), CInt(drArchivo.Item("id_estado_informatico")), _
                    New Number(drArchivo("id_tipo_archivo")), New Number(drArchivo("id_estatus_verificado")), _
                    New Number(drArchivo("id_entrada_archivo")), New Number(drArchivo("id_formato")), IIf(drArchivo.Item("usuario_Validacion") Is DBNull.Value, "", drArchivo.Item("usuario_Validacion")), _
                    IIf(drArchivo.Item("fecha_validacion") Is DBNull.Value, Nothing, drArchivo.Item("fecha_validacion")), Nothing, oAuditValues)
            ' Order matters: the file row is inserted first, then its history row and the
            ' structure link, both of which carry the new file id.
            dbcmdInsert.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsert)

            dbcmdInsert = ConsultasEstructuras.dbCmdInsertHistoricoEnvios(iIdArchivo, oAuditValues)
            dbcmdInsert.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsert)

            dbcmdInsert = ConsultasEstructuras.dbCmdInsertEstructuraDocArchivos(iIdEstructura, iIdArchivo, oAuditValues)
            dbcmdInsert.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsert)


        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Opens a new delivery and, when a previous delivery exists, fills it with a copy of that
    ''' delivery's live subtree, all inside dbTrans; returns the id of the new delivery.
    ''' </summary>
    Public Function CrearEntrega(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditValues() As Object) As Integer
        Try

            Dim dbcmdSelect As IDbCommand
            Dim dsAAux As DataSet
            Dim sTituloUltimaEntrega As String
            Dim iIdNuevaEntrega, iIdUltimaEntrega As Integer
            Dim sIden As Number

            'Busquemos la ultima entrega abierta
            sIden = BuscarUltimaEntrega(dbTrans, iIdExpediente, iIdDocumento)

            ' The previous delivery is looked up before this insert, because afterwards the new
            ' row, titled "ENTREGA", would itself be among the candidates seen in the same
            ' transaction. Parent and documentation are Nothing and the completeness flag is 0.
            iIdNuevaEntrega = InsertarUnaEstructura(dbTrans, iIdExpediente, iIdDocumento, Nothing, Nothing, TiposEstructuras.Entrega, "ENTREGA", 0, oAuditValues)

            'Si hay ultima entrega, hay que cargar las carpetas hijas de la ultima entrega en la nueva entrega
            If Not sIden.IsNothing Then

                'IDENTIFICAMOS LA ULTIMA ENTREGA
                iIdUltimaEntrega = sIden.Value
                ' The previous delivery's row is read to get its title, because the paths of
                ' copied files contain that title and have it replaced by "ENTREGA".
                dbcmdSelect = ConsultasEstructuras.dbCmdSelectUnaEstructura(iIdUltimaEntrega)

                dsAAux = New DataSet()
                dbcmdSelect.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Estructura")

                ' Rows(0) is expected to exist because the id came from BuscarUltimaEntrega in the
                ' same transaction.
                sTituloUltimaEntrega = dsAAux.Tables("Estructura").Rows(0).Item("titulo")

                ' Only children without fecha_final are copied, recursively, under the new
                ' delivery.
                CopiarEstructurasHijas(dbTrans, iIdNuevaEntrega, iIdUltimaEntrega, sTituloUltimaEntrega, oAuditValues)
            End If
            Return iIdNuevaEntrega

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Overload without a transaction and without cloning: it only inserts the empty "ENTREGA"
    ''' structure.
    ''' </summary>
    Public Function CrearEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditValues() As Object) As Integer
        Try

            Dim iIdNuevaEntrega As Integer
            iIdNuevaEntrega = InsertarUnaEstructura(iIdExpediente, iIdDocumento, Nothing, Nothing, TiposEstructuras.Entrega, "ENTREGA", 0, oAuditValues)
            Return iIdNuevaEntrega

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    '<summary>
    '   Si existe una entrega abierta, devuelve su id sino devuelve un number nulo.
    '</summary>
    '<param name="dbTrans">Transaccion actual.</param>
    '<param name="iIdExpediente">Identificador del expediente.</param>
    '<param name="iIdDocumento">Identificador del documento.</param>
    '<history>
    '   18/04/2011  Tarea #6134: [Construccion] Tarea #6130: [Construccion] Correcion validaciones firmadigital_ENLACES_SB
    '</history>
    Public Function BuscarEntregaAbierta(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Generic.ServiceComponents.Number
        Try
            Dim dbcmdSelect As IDbCommand
            Dim oIdentificadorEntrega As Object

            dbcmdSelect = ConsultasEstructuras.dbCmdSelectEntrega(iIdExpediente, iIdDocumento)
            dbcmdSelect.Transaction = dbTrans
            ' The raw scalar is wrapped in a Number; callers such as CrearEntrega test the Number
            ' with IsNothing to tell "no delivery" apart from an id.
            oIdentificadorEntrega = Database.Item("DBCentral").GetScalarFromQuery(dbcmdSelect)

            Return New Number(oIdentificadorEntrega)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns the id of the child of IdEstructuraPadre that has the given documentation id; when
    ''' none exists, the function ends without a Return and yields 0, the Integer default.
    ''' </summary>
    Public Function BuscarIdDeTipoDocumentacionEnEstructuraPadre(ByVal dbtrans As IDbTransaction, ByVal IdEstructuraPadre As Integer, ByVal iIdDocumentacion As Integer) As Integer
        Try
            Dim dbcmdSelect As IDbCommand
            Dim dsAAux As DataSet
            dsAAux = New DataSet()

            dbcmdSelect = ConsultasEstructuras.dbCmdSelectIdDeTipoDocumentacionEnEstructuraPadre(IdEstructuraPadre, iIdDocumentacion)

            If Not dbtrans Is Nothing Then dbcmdSelect.Transaction = dbtrans

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "EstruDoctal")

            If dsAAux.Tables("EstruDoctal").Rows.Count > 0 Then
                Return dsAAux.Tables("EstruDoctal").Rows(0).Item("id_estructura")
            End If

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Finds a child file by name under IdEstructuraPadre, using the same query that the visado
    ''' listing uses for the index PDF; it returns 0 when nothing is found.
    ''' </summary>
    Public Function BuscarIdEstructuraDeNombreArchivoEnEstructuraPadre(ByVal dbtrans As IDbTransaction, ByVal IdEstructuraPadre As Integer, ByVal sNombreArchivo As String) As Integer
        Try
            Dim dbcmdSelect As IDbCommand
            Dim dsAAux As DataSet
            dsAAux = New DataSet()

            dbcmdSelect = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(IdEstructuraPadre, sNombreArchivo)

            If Not dbtrans Is Nothing Then dbcmdSelect.Transaction = dbtrans

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Archivos")

            If dsAAux.Tables("Archivos").Rows.Count > 0 Then
                Return dsAAux.Tables("Archivos").Rows(0).Item("id_estructura")
            End If

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Resolves the current delivery. If the open-delivery query returns rows, the first one wins.
    ''' Otherwise the delivery with the greatest title among all deliveries wins. With no deliveries
    ''' at all, the result is a Number built from Nothing.
    ''' </summary>
    Public Function BuscarUltimaEntrega(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Generic.ServiceComponents.Number
        Try
            Dim dbcmdSelect As IDbCommand
            Dim dsAAux As DataSet
            Dim i As Integer
            Dim sEntrega As String
            Dim sIden As Generic.ServiceComponents.Number
            Dim sTitulo As String

            dsAAux = New DataSet()
            dbcmdSelect = ConsultasEstructuras.dbCmdSelectEntrega(iIdExpediente, iIdDocumento)
            dbcmdSelect.Transaction = dbTrans

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Entregas")

            If dsAAux.Tables("Entregas").Rows.Count > 0 Then
                ' Tables("entregas") still finds "Entregas" because DataTableCollection falls back
                ' to a case-insensitive match when only one table matches.
                sIden = New Number(dsAAux.Tables("entregas").Rows(0).Item("id_estructura"))
            Else
                ' Reached only when no open delivery was found, so the table is empty here and the
                ' all-deliveries query supplies every candidate.
                dbcmdSelect = ConsultasEstructuras.dbCmdSelectTodasEntregas(iIdExpediente, iIdDocumento)
                dbcmdSelect.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Entregas")

                If dsAAux.Tables("Entregas").Rows.Count > 0 Then
                    sEntrega = dsAAux.Tables("entregas").Rows(0).Item("titulo")
                    sIden = New Number(dsAAux.Tables("entregas").Rows(0).Item("id_estructura"))
                    For i = 0 To dsAAux.Tables("Entregas").Rows.Count - 1
                        sTitulo = dsAAux.Tables("entregas").Rows(i).Item("titulo")
                        ' String > compares the titles as text; for the fixed-width digit stamps
                        ' written by CerrarEntrega, text order equals numeric order. For example,
                        ' "…0859" and "…0900" of the same length first differ at "8" versus "9",
                        ' so "…0900" wins and its id is kept.
                        If sTitulo > sEntrega Then
                            sEntrega = dsAAux.Tables("entregas").Rows(i).Item("titulo")
                            sIden = New Number(dsAAux.Tables("entregas").Rows(i).Item("id_estructura"))
                        End If
                    Next

                Else
                    sIden = New Number(Nothing)
                End If
            End If

            Return sIden

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns only the title, with no transaction. Both queries write into "Entregas". Row 0 seeds
    ''' the maximum whatever its title, and only rows not titled exactly "ENTREGA" (case-sensitive
    ''' String.Compare) can replace it. With no rows, the returned title is Nothing.
    ''' </summary>
    Public Function BuscarUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String
        Try
            Dim dbcmdSelect As IDbCommand
            Dim dsAAux As DataSet
            Dim i As Integer
            Dim sTituloUltimaEntrega As String
            Dim sIden As Number
            Dim sTitulo As String

            dsAAux = New DataSet()
            ' Both queries run outside any transaction.
            dbcmdSelect = ConsultasEstructuras.dbCmdSelectEntrega(iIdExpediente, iIdDocumento)

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Entregas")

            dbcmdSelect = ConsultasEstructuras.dbCmdSelectTodasEntregas(iIdExpediente, iIdDocumento)

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Entregas")

            If dsAAux.Tables("Entregas").Rows.Count > 0 Then
                sTituloUltimaEntrega = dsAAux.Tables("entregas").Rows(0).Item("titulo")
                sIden = New Number(dsAAux.Tables("entregas").Rows(0).Item("id_estructura"))
                For i = 0 To dsAAux.Tables("Entregas").Rows.Count - 1
                    sTitulo = dsAAux.Tables("entregas").Rows(i).Item("titulo")
                    If String.Compare(sTitulo, "ENTREGA") <> 0 Then
                        If sTitulo > sTituloUltimaEntrega Then
                            sTituloUltimaEntrega = dsAAux.Tables("entregas").Rows(i).Item("titulo")
                            sIden = New Number(dsAAux.Tables("entregas").Rows(i).Item("id_estructura"))
                        End If
                    End If
                Next
            Else
                sIden = New Number(Nothing)
            End If
            Return sTituloUltimaEntrega
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    '<summary>
    '   Devuelve el numero y el titulo de la ultima entrega.
    '</summary>
    '<param name="iIdExpediente">Identificador de expediente.</param>
    '<param name="iIdDocumento">Identificador de documento.</param>
    '<param name="sIdentificadorNombreUltimaEntrega">Array de objetos.</param>
    '<remarks>
    '   (Opcional)Identificador de entrega (de la primera ).
    '   (Obligatorio)Titulo de la entrega de mayor orden alfanumerico.
    '</remarks>
    '<history>
    '   18/04/2011  Tarea #6134: [Construccion] Tarea #6130: [Construccion] Correcion validaciones firmadigital_ENLACES_SB
    '</history>
    Public Sub BuscarUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef sIdentificadorNombreUltimaEntrega() As Object)
        ' ByRef result: the caller's array is replaced by a new two-element array holding the
        ' Number id and the title; with no deliveries it holds a Number built from Nothing and a
        ' Nothing title.
        Try
            Dim dbcmdSelect As IDbCommand
            Dim dsAAux As DataSet
            Dim i As Integer
            Dim sTituloUltimaEntrega As String
            Dim sIden As Number
            Dim sTitulo As String


            dsAAux = New DataSet
            dbcmdSelect = ConsultasEstructuras.dbCmdSelectEntrega(iIdExpediente, iIdDocumento)

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Entregas")

            dbcmdSelect = ConsultasEstructuras.dbCmdSelectTodasEntregas(iIdExpediente, iIdDocumento)

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Entregas")

            ' Same selection as the String overload, but it also keeps the id of the winning row.
            If dsAAux.Tables("Entregas").Rows.Count > 0 Then
                sTituloUltimaEntrega = dsAAux.Tables("entregas").Rows(0).Item("titulo")
                sIden = New Number(dsAAux.Tables("entregas").Rows(0).Item("id_estructura"))
                For i = 0 To dsAAux.Tables("Entregas").Rows.Count - 1
                    sTitulo = dsAAux.Tables("entregas").Rows(i).Item("titulo")
                    If String.Compare(sTitulo, "ENTREGA") <> 0 Then
                        If sTitulo > sTituloUltimaEntrega Then
                            sTituloUltimaEntrega = dsAAux.Tables("entregas").Rows(i).Item("titulo")
                            sIden = New Number(dsAAux.Tables("entregas").Rows(i).Item("id_estructura"))
                        End If
                    End If
                Next
            Else
                sIden = New Number(Nothing)
            End If
            ' The array is built only after the search succeeds, so on an exception the caller's
            ' array is left as it was.
            sIdentificadorNombreUltimaEntrega = New Object() {sIden, sTituloUltimaEntrega}
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Like the array overload of BuscarUltimaEntrega, but it first removes the open delivery from
    ''' the candidates so that the answer is the most recently closed delivery.
    ''' </summary>
    Public Sub BuscarUltimaEntregaCerrada(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef sIdentificadorNombreUltimaEntrega() As Object)
        Try
            Dim dbcmdSelect As IDbCommand
            Dim dsAAux As DataSet
            Dim i As Integer
            Dim sTituloUltimaEntrega As String
            Dim sIden As Number
            Dim dataRowArray As DataRow()
            Dim sTitulo As String


            dsAAux = New DataSet
            dbcmdSelect = ConsultasEstructuras.dbCmdSelectEntrega(iIdExpediente, iIdDocumento)

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Entregas")

            dbcmdSelect = ConsultasEstructuras.dbCmdSelectTodasEntregas(iIdExpediente, iIdDocumento)

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Entregas")
            ' DataTable.Select compares strings case-insensitively by default, so "entrega"
            ' matches rows titled "ENTREGA"; only the first match is deleted.
            dataRowArray = dsAAux.Tables("Entregas").Select("titulo='entrega'")
            If dataRowArray.GetLength(0) > 0 Then
                dataRowArray(0).Delete()
            End If

            ' AcceptChanges turns the Deleted row into a removed one; without it the row would
            ' stay in Rows, and reading its titulo below would throw
            ' DeletedRowInaccessibleException.
            dsAAux.Tables("Entregas").AcceptChanges()

            ' For example, rows titled "ENTREGA", "…0859" and "…0900" become "…0859" and "…0900"
            ' after the removal; "…0859" seeds the search, "…0900" replaces it, and its id and
            ' title are returned.
            If dsAAux.Tables("Entregas").Rows.Count > 0 Then
                sTituloUltimaEntrega = dsAAux.Tables("entregas").Rows(0).Item("titulo")
                sIden = New Number(dsAAux.Tables("entregas").Rows(0).Item("id_estructura"))
                For i = 0 To dsAAux.Tables("Entregas").Rows.Count - 1
                    sTitulo = dsAAux.Tables("entregas").Rows(i).Item("titulo")
                    If String.Compare(sTitulo, "ENTREGA") <> 0 Then
                        If sTitulo > sTituloUltimaEntrega Then
                            sTituloUltimaEntrega = dsAAux.Tables("entregas").Rows(i).Item("titulo")
                            sIden = New Number(dsAAux.Tables("entregas").Rows(i).Item("id_estructura"))
                        End If
                    End If
                Next
            Else
                sIden = New Number(Nothing)
            End If
            sIdentificadorNombreUltimaEntrega = New Object() {sIden, sTituloUltimaEntrega}
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' True when the stored verified state of the file at sPath is numerically at or below
    ''' TiposEstadoVerificado.Verificado, so the check relies on the ordering of that enum; no
    ''' transaction is used.
    ''' </summary>
    Public Function bCompruebaEstadoVerificadoArchivo(ByVal sPath As String) As Boolean
        Dim iEstadoVerificado As Integer

        Try
            Dim dbCmdSelect As IDbCommand = Consultas.dbCmdSelectEstadoVerificadoArchivo(sPath)
            ' CInt maps a Nothing scalar (no matching file) to 0, which is then compared like any
            ' other state.
            iEstadoVerificado = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect))

            If iEstadoVerificado <= CInt(TiposEstadoVerificado.Verificado) Then
                Return True
            Else
                Return False
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    '<summary>
    '   Versión sobrecargada: Devuelve el estado de validación de algún elementos
    '</summary>
    Public Function bCompruebaEstadoVerificadoArchivo(ByVal iIdArchivo As Integer) As Boolean
        ' Same check keyed by file id instead of path.
        Dim iEstadoVerificado As Integer

        Try
            Dim dbCmdSelect As IDbCommand = Consultas.dbCmdSelectEstadoVerificadoArchivo(iIdArchivo)
            iEstadoVerificado = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect))

            If iEstadoVerificado <= CInt(TiposEstadoVerificado.Verificado) Then
                Return True
            Else
                Return False
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Commits a transaction opened with AbreTransaccion; the connection is released only by
    ''' CerrarTransaccion.
    ''' </summary>
    Public Sub CommitTransaccion(ByVal dbTrans As IDbTransaction)
        Try
            dbTrans.Commit()
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Rolls back a transaction opened with AbreTransaccion; CerrarTransaccion must still be called
    ''' afterwards.
    ''' </summary>
    Public Sub RollbackTransaccion(ByVal dbTrans As IDbTransaction)
        Try
            dbTrans.Rollback()
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the transaction and then the connection. The connection is passed separately
    ''' because a SqlClient transaction no longer exposes its Connection after Commit or Rollback,
    ''' so callers capture it beforehand.
    ''' </summary>
    Public Sub CerrarTransaccion(ByVal dbTrans As IDbTransaction, ByVal dbCon As IDbConnection)
        Try
            dbTrans.Dispose()
            dbCon.Dispose()
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    '<summary>
    '   Devuelve el identificador de relación del documento.
    '</summary>
    '<param name="iIdExpediente">Identificador de expediente.</param>
    '<param name="iIdDocumento">Identificador de documento.</param>
    'Devuelve el identificador de la relación para el documento indicado.
    Private Function ObtenerIdRelacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Try
            Dim dbCmd As IDbCommand
            Dim dsAux As DataSet

            dsAux = New DataSet
            'Establecemos la consulta
            dbCmd = ConsultasEstructuras.dbCmdSelectIdRelacion(iIdExpediente, iIdDocumento)
            'Ejecutamos la consulta
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAux, "Relaciones")

            ' -1 is the sentinel for no row; DameEstructuraBasica and DamePlantillas pass it on
            ' unchanged. Tables(0) is "Relaciones", the only table of the fresh DataSet.
            If dsAux.Tables(0).Rows.Count > 0 Then
                ObtenerIdRelacion = CInt(dsAux.Tables(0).Rows(0).Item(0))
            Else
                ObtenerIdRelacion = -1
            End If

            dsAux.Dispose()

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Work type of the document, or -1 when no row is found; callers compare it with
    ''' ID_TRABAJO_EDIFICACION.
    ''' </summary>
    Private Function ObtenerTipoTrabajo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Try
            Dim dbCmd As IDbCommand
            Dim dsAux As DataSet

            dsAux = New DataSet
            'Establecemos la consulta
            dbCmd = ConsultasEstructuras.dbCmdSelectTipoTrabajo(iIdExpediente, iIdDocumento)
            'Ejecutamos la consulta
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAux, "TipoTrabajo")

            If dsAux.Tables(0).Rows.Count > 0 Then
                ObtenerTipoTrabajo = CInt(dsAux.Tables(0).Rows(0).Item(0))
            Else
                ObtenerTipoTrabajo = -1
            End If

            dsAux.Dispose()

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Typology of the expediente, or -1 when no row is found; it feeds the document-type lookup.
    ''' </summary>
    Private Function ObtenerTipologia(ByVal iIdExpediente As Integer) As Integer
        Try
            Dim dbCmd As IDbCommand
            Dim dsAux As DataSet

            dsAux = New DataSet

            'Establecemos la consulta
            dbCmd = ConsultasEstructuras.dbCmdSelectTipologia(iIdExpediente)
            'Ejecutamos la consulta
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAux, "Tipologia")

            If dsAux.Tables(0).Rows.Count > 0 Then
                ObtenerTipologia = CInt(dsAux.Tables(0).Rows(0).Item(0))
            Else
                ObtenerTipologia = -1
            End If
            dsAux.Dispose()

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' The scalar is converted with CType, so a Nothing result gives 0, which callers map to -1.
    ''' The query builder receives the document id first and the expediente id second.
    ''' </summary>
    Private Function DameIdTituloDocumento(ByVal iIdExpediente As Integer, ByVal iDocumento As Integer) As Integer
        Try
            Dim dbcmb As IDbCommand
            dbcmb = Consultas.dbCmdSelectIdTituloDocumento(iDocumento, iIdExpediente)
            Return CType(Database.Item("DBCentral").GetScalarFromQuery(dbcmb), Integer)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try
    End Function

    ''' <summary>
    ''' Returns the trimmed phase-group code, or the string "-1" when no row is found, as distinct
    ''' from the empty string callers pass for non-building work.
    ''' </summary>
    Private Function ObtenerCodigoGrupoFases(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String
        Try
            Dim dbCmd As IDbCommand
            Dim dsAux As DataSet

            dsAux = New DataSet
            'Establecemos la consulta
            dbCmd = ConsultasEstructuras.dbCmdSelectCodigoGrupoFases(iIdExpediente, iIdDocumento)
            'Ejecutamos la consulta
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAux, "CodigoFases")

            If dsAux.Tables(0).Rows.Count > 0 Then
                ObtenerCodigoGrupoFases = Trim(dsAux.Tables(0).Rows(0).Item("codigo_grupo_fases"))
            Else
                ObtenerCodigoGrupoFases = "-1"
            End If
            dsAux.Dispose()

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Maps relation, work type, typology and phase-group code to a document type id; it returns -1
    ''' when nothing matches, which makes the callers fall back to the title id.
    ''' </summary>
    Private Function ObtenerTipoDocumento(ByVal iIdRelacion As Integer, ByVal iIdTipoTrabajo As Integer, _
           ByVal iIdTipologia As Integer, ByVal sCodigoGrupoFases As String) As Integer
        Try
            Dim dbCmd As IDbCommand
            Dim dsAux As DataSet

            dsAux = New DataSet
            'Establecemos la consulta
            dbCmd = ConsultasEstructuras.dbCmdSelectTipoDocumento(iIdTipologia, iIdTipoTrabajo, _
                    iIdRelacion, sCodigoGrupoFases)
            'Ejecutamos la consulta
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAux, "TipoDocumento")

            If dsAux.Tables(0).Rows.Count > 0 Then
                ObtenerTipoDocumento = CInt(dsAux.Tables(0).Rows(0).Item(0))
            Else
                ObtenerTipoDocumento = -1
            End If
            dsAux.Dispose()

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns the basic folder groups of a document type in the given language as table
    ''' "CarpetasBasicas"; the DataSet is declared outside Try so it can be returned after the Try
    ''' block.
    ''' </summary>
    Private Function DameEstructuraSegunTipo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoDocumento As Integer, ByVal iIdIdiomaActual As Integer) As DataSet
        Dim dsAux As DataSet
        Try
            Dim dbCmd As IDbCommand

            dsAux = New DataSet
            'Establecemos la consulta select de las carpetas basicas
            dbCmd = ConsultasEstructuras.dbCmdSelectGruposDocumentales(iIdTipoDocumento, iIdIdiomaActual)
            'Ejecutamos la consulta
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAux, "CarpetasBasicas")

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return dsAux
    End Function

    'Funcion que actualiza un archivo dado el id de la estructura
    '<param name="iIdEstructura">Identificador de la estructura.</param>
    Public Function ActualizarArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object) As Integer
        ' Replaces the file of a structure with a new blank one. The history and link rows of the
        ' current file are updated first. Then a new file is inserted and linked, and its history
        ' row records the old file as its original. Returns the new file id.
        Try
            Dim iIdArchivo, iIdArchivoNuevo As Integer
            Dim dbCmdUpdate As IDbCommand

            ' Read before any insert, so the file found is the existing one and not the one about
            ' to be added.
            iIdArchivo = ObtenerIdArchivo(dbTrans, iIdEstructura)

            dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateArchivosHistorico(iIdArchivo, oAuditValues)
            dbCmdUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)

            dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateEstructuraDocumentalArchivos(iIdArchivo, oAuditValues)
            dbCmdUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)

            ' The four-argument InsertarArchivo inserts the blank file with its link and history,
            ' then points that history row at iIdArchivo.
            iIdArchivoNuevo = InsertarArchivo(dbTrans, iIdEstructura, iIdArchivo, oAuditValues)

            Return iIdArchivoNuevo

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Inserts a file holding only its id and audit data, links it to the structure and adds its
    ''' history row, all inside dbTrans.
    ''' </summary>
    Public Function InsertarArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object) As Integer
        Try
            Dim dbcmdInsert As IDbCommand
            Dim dbcmdInsertDocArchivos As IDbCommand
            Dim dbcmdInsertHistorico As IDbCommand
            Dim iIdNuevoArchivo As Integer
            'Obtenemos el id del nuevo archivo


            iIdNuevoArchivo = Database.Item("DBCentral").Sequences.GetNextSequence("Archivos")
            dbcmdInsert = ConsultasEstructuras.dbCmdInsertArchivo(iIdNuevoArchivo, oAuditValues)
            dbcmdInsert.Transaction = dbTrans
            dbcmdInsertDocArchivos = ConsultasEstructuras.dbCmdInsertEstructuraDocArchivos(iIdEstructura, iIdNuevoArchivo, oAuditValues)
            dbcmdInsertDocArchivos.Transaction = dbTrans
            dbcmdInsertHistorico = ConsultasEstructuras.dbCmdInsertHistoricoEnvios(iIdNuevoArchivo, oAuditValues)
            dbcmdInsertHistorico.Transaction = dbTrans

            ' The file row goes first because the link row and the history row carry its id.
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsert)
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsertDocArchivos)
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsertHistorico)

            Return iIdNuevoArchivo

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' The caller supplies both the file id (no sequence call here) and the transaction; the same
    ''' id is returned.
    ''' </summary>
    Public Function InsertarArchivoEnTransaccion(ByVal iIdArchivo As Integer, ByVal iIdEstructura As Integer, _
        ByVal sRuta As String, ByVal iEstadoInformatico As Integer, ByVal iIdTipoArchivo As Number, ByVal iIdEstatusVerificado As Number, ByVal iIdEntradaArchivo As Number, _
        ByVal iIdFormato As Number, ByVal sUsuarioValidacion As String, _
        ByVal oFechaValidacion As Object, ByVal iIdElementoFirmado As Number, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction) As Integer
        Try
            Dim dbcmdInsert As IDbCommand
            Dim dbcmdInsertDocArchivos As IDbCommand
            Dim dbcmdInsertHistorico As IDbCommand

            dbcmdInsert = ConsultasEstructuras.dbCmdInsertArchivo(iIdArchivo, sRuta, iEstadoInformatico, iIdTipoArchivo, iIdEstatusVerificado, iIdEntradaArchivo, iIdFormato, sUsuarioValidacion, oFechaValidacion, iIdElementoFirmado, oAuditValues)
            dbcmdInsert.Transaction = dbTrans

            dbcmdInsertDocArchivos = ConsultasEstructuras.dbCmdInsertEstructuraDocArchivos(iIdEstructura, iIdArchivo, oAuditValues)
            dbcmdInsertDocArchivos.Transaction = dbTrans

            dbcmdInsertHistorico = ConsultasEstructuras.dbCmdInsertHistoricoEnvios(iIdArchivo, oAuditValues)
            dbcmdInsertHistorico.Transaction = dbTrans

            Database.Item("DBCentral").ExecuteQuery(dbcmdInsert)
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsertDocArchivos)
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsertHistorico)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        Return iIdArchivo
    End Function

    ''' <summary>
    ''' Self-contained variant: it opens its own transaction, commits on success, rolls back on
    ''' failure, and always closes both the transaction and the connection.
    ''' </summary>
    Public Function InsertarArchivo(ByVal iIdEstructura As Integer, ByVal sRuta As String, ByVal iEstadoInformatico As Integer, ByVal iIdTipoArchivo As Number, ByVal iIdEstatusVerificado As Number, ByVal iIdEntradaArchivo As Number, _
            ByVal iIdFormato As Number, ByVal sUsuarioValidacion As String, _
            ByVal oFechaValidacion As Object, ByVal iIdElementoFirmado As Number, ByVal oAuditValues() As Object) As Integer
        Dim dbTrans As IDbTransaction
        Dim dbCon As IDbConnection
        Dim iIdNuevoArchivo As Integer
        Try
            Dim dbcmdInsert As IDbCommand
            Dim dbcmdInsertDocArchivos As IDbCommand
            Dim dbcmdInsertHistorico As IDbCommand

            dbTrans = Database.Item("DBCentral").OpenTransaction
            ' The connection is captured right after opening because the transaction stops
            ' exposing it after Commit or Rollback, yet the Finally block still has to close it.
            dbCon = dbTrans.Connection

            iIdNuevoArchivo = Database.Item("DBCentral").Sequences.GetNextSequence("Archivos")
            dbcmdInsert = ConsultasEstructuras.dbCmdInsertArchivo(iIdNuevoArchivo, sRuta, iEstadoInformatico, iIdTipoArchivo, iIdEstatusVerificado, iIdEntradaArchivo, iIdFormato, sUsuarioValidacion, oFechaValidacion, iIdElementoFirmado, oAuditValues)
            dbcmdInsert.Transaction = dbTrans
            dbcmdInsertDocArchivos = ConsultasEstructuras.dbCmdInsertEstructuraDocArchivos(iIdEstructura, iIdNuevoArchivo, oAuditValues)
            dbcmdInsertDocArchivos.Transaction = dbTrans
            dbcmdInsertHistorico = ConsultasEstructuras.dbCmdInsertHistoricoEnvios(iIdNuevoArchivo, oAuditValues)
            dbcmdInsertHistorico.Transaction = dbTrans

            Database.Item("DBCentral").ExecuteQuery(dbcmdInsert)
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsertDocArchivos)
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsertHistorico)

            dbTrans.Commit()

        Catch exLog As Generic.Log.LogSavedException
            ' dbTrans is Nothing only if OpenTransaction itself failed, in which case there is
            ' nothing to roll back.
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw exLog
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbCon)
        End Try
        ' Reached only on success, since both Catch blocks throw.
        Return iIdNuevoArchivo
    End Function

    ''' <summary>
    ''' Same three inserts inside the caller's transaction; nothing is committed here.
    ''' </summary>
    Public Function InsertarArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal sRuta As String, ByVal iEstadoInformatico As Integer, ByVal iIdTipoArchivo As Number, ByVal iIdEstatusVerificado As Number, ByVal iIdEntradaArchivo As Number, ByVal iIdFormato As Number, ByVal sUsuarioValidacion As String, ByVal oFechaValidacion As Object, ByVal iIdElementoFirmado As Number, ByVal oAuditValues() As Object) As Integer
        Dim iIdNuevoArchivo As Integer
        Try
            Dim dbcmdInsert As IDbCommand
            Dim dbcmdInsertDocArchivos As IDbCommand
            Dim dbcmdInsertHistorico As IDbCommand

            iIdNuevoArchivo = Database.Item("DBCentral").Sequences.GetNextSequence("Archivos")

            dbcmdInsert = ConsultasEstructuras.dbCmdInsertArchivo(iIdNuevoArchivo, sRuta, iEstadoInformatico, iIdTipoArchivo, iIdEstatusVerificado, iIdEntradaArchivo, iIdFormato, sUsuarioValidacion, oFechaValidacion, iIdElementoFirmado, oAuditValues)
            dbcmdInsert.Transaction = dbTrans
            dbcmdInsertDocArchivos = ConsultasEstructuras.dbCmdInsertEstructuraDocArchivos(iIdEstructura, iIdNuevoArchivo, oAuditValues)
            dbcmdInsertDocArchivos.Transaction = dbTrans
            dbcmdInsertHistorico = ConsultasEstructuras.dbCmdInsertHistoricoEnvios(iIdNuevoArchivo, oAuditValues)
            dbcmdInsertHistorico.Transaction = dbTrans

            Database.Item("DBCentral").ExecuteQuery(dbcmdInsert)
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsertDocArchivos)
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsertHistorico)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return iIdNuevoArchivo
    End Function

    'Funcion que inserta un nuevo archivo en la bd y actualiza el id del archivo original
    'Llama a la funcion InsertarArchivo
    Public Function InsertarArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal iIdArchivoAntiguo As Integer, ByVal oAuditValues() As Object) As Integer
        ' Adds a blank file through the three-argument InsertarArchivo, then sets the
        ' original-file reference of its history row to iIdArchivoAntiguo, chaining the versions
        ' of the same file.
        Try
            Dim iIdNuevoArchivo As Integer
            Dim dbcmdUpdate As IDbCommand

            iIdNuevoArchivo = InsertarArchivo(dbTrans, iIdEstructura, oAuditValues)
            dbcmdUpdate = ConsultasEstructuras.dbCmdUpdateArchivoOriginalHistoricoEnvios(iIdNuevoArchivo, iIdArchivoAntiguo)
            dbcmdUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)

            Return iIdNuevoArchivo
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Current file id of a structure, read inside dbTrans; CInt gives 0 when the scalar is
    ''' Nothing.
    ''' </summary>
    Private Function ObtenerIdArchivo( _
            ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer) As Integer
        Try
            Dim dbcmdSelect As IDbCommand

            dbcmdSelect = ConsultasEstructuras.dbCmdSelectIdArchivo(iIdEstructura)
            dbcmdSelect.Transaction = dbTrans
            Return CInt(Database.Item("DBCentral").GetScalarFromQuery(dbcmdSelect))

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is an Object holding the Integer; callers convert
    ''' it when they assign it.
    ''' </summary>
    Private Function BuscarArchivoDeEstructura(ByVal iIdEstructura As Integer)

        Try
            Return BuscarArchivoDeEstructura(iIdEstructura, Nothing)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' The transaction is optional; reads the id of the structure's current file.
    ''' </summary>
    Private Function BuscarArchivoDeEstructura(ByVal iIdEstructura As Integer, ByVal dbtrans As IDbTransaction)
        Try
            Dim dbcmdSelect As IDbCommand
            Dim iIdArchivo As Integer
            'Buscamos el id del archivo actual de la estructura

            dbcmdSelect = ConsultasEstructuras.dbCmdSelectArchivoActualDeEstructura(iIdEstructura)
            If Not dbtrans Is Nothing Then dbcmdSelect.Transaction = dbtrans
            iIdArchivo = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbcmdSelect))
            Return iIdArchivo
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Runs the state update with no transaction.
    ''' </summary>
    Public Function ActualizarEstadoArchivo(ByVal iIdEstructura As Integer, ByVal sRutaCompletaArchivo As String, ByVal iEstadoInformatico As TiposEstadosInformaticos, ByVal iIdTipoArchivo As Integer) As Integer
        Try
            Return ActualizarEstadoArchivo(Nothing, iIdEstructura, sRutaCompletaArchivo, iEstadoInformatico, iIdTipoArchivo)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try


    End Function

    'Funcion que actualiza el estado de un archivo
    Public Function ActualizarEstadoArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal sRutaCompletaArchivo As String, ByVal iEstadoInformatico As TiposEstadosInformaticos, ByVal iIdTipoArchivo As Integer) As Integer
        ' Updates the path, IT state and file type of the structure's current file and returns
        ' that file's id; with a Nothing dbTrans both the lookup and the update run outside any
        ' transaction.
        Try
            Dim dbCmdUpdate As IDbCommand
            Dim iIdArchivo As Integer

            iIdArchivo = BuscarArchivoDeEstructura(iIdEstructura, dbTrans)

            dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateArchivo(iIdArchivo, sRutaCompletaArchivo, iEstadoInformatico, iIdTipoArchivo)
            If Not dbTrans Is Nothing Then dbCmdUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
            Return iIdArchivo
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    'Funcion que devuelve los archivos de tipo plantilla que coinciden con su id relacion de trabajo, tipología, id tipo documentación
    'a partir del id tipo estructura
    Public Function DamePlantillas(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Integer) As DataSet
        ' Same document-type resolution as DameEstructuraBasica, followed by the templates of that
        ' type and language; returns Nothing when no type can be resolved.
        Try
            Dim iIdRelacion As Integer
            Dim iIdTipoTrabajo As Integer
            Dim iTipoDocumento As Integer
            Dim iTipologia As Integer
            Dim sCodigoGrupoFases As String

            iIdRelacion = ObtenerIdRelacion(iIdExpediente, iIdDocumento)
            iIdTipoTrabajo = ObtenerTipoTrabajo(iIdExpediente, iIdDocumento)
            iTipologia = ObtenerTipologia(iIdExpediente)

            If iIdTipoTrabajo = ID_TRABAJO_EDIFICACION Then
                sCodigoGrupoFases = ObtenerCodigoGrupoFases(iIdExpediente, iIdDocumento)
            Else
                sCodigoGrupoFases = ""
            End If

            iTipoDocumento = ObtenerTipoDocumento(iIdRelacion, iIdTipoTrabajo, iTipologia, sCodigoGrupoFases)

            If iTipoDocumento = -1 Then
                iTipoDocumento = DameIdTituloDocumento(iIdExpediente, iIdDocumento)
                If iTipoDocumento <= 0 Then
                    iTipoDocumento = -1
                End If
            End If

            If iTipoDocumento <> -1 Then
                Return DamePlantillaSegunTipo(iTipoDocumento, iIdIdioma)
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Templates of one document type and language, read into table "Plantillas" with no
    ''' transaction.
    ''' </summary>
    Private Function DamePlantillaSegunTipo(ByVal iIdTipoDocumento As Integer, ByVal iIdIdioma As Integer) As DataSet
        Dim dsAux As DataSet
        Try

            Dim dbCmd As IDbCommand
            dsAux = New DataSet
            'Establecemos la consulta select
            dbCmd = ConsultasEstructuras.dbCmdSelectPlantillas(iIdTipoDocumento, iIdIdioma)

            'Ejecutamos la consulta
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsAux, "Plantillas")

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        Return dsAux
    End Function

    ''' <summary>
    ''' Self-contained delete: opens a transaction, delegates to the transactional overload, then
    ''' commits, or rolls back and rethrows.
    ''' </summary>
    Public Sub BorrarEstructura(ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object)
        Dim dbTrans As IDbTransaction
        Dim dbCon As IDbConnection
        Dim dtFechaBaja As DateTime
        Try

            dtFechaBaja = Now

            dbTrans = Database.Item("DBCentral").OpenTransaction
            ' Captured now for the Finally block, since the transaction stops exposing its
            ' connection after Commit or Rollback.
            dbCon = dbTrans.Connection

            BorrarEstructura(dbTrans, iIdEstructura, oAuditValues)


            dbTrans.Commit()

        Catch exLog As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw exLog
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbCon)
        End Try
    End Sub

    ''' <summary>
    ''' Positive ids are soft-deleted by stamping a baja date on the structure and on the history of
    ''' its current file. Zero or negative ids take the hard-delete path, which removes the physical
    ''' file and all related rows.
    ''' </summary>
    Public Sub BorrarEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object)
        Try

            Dim dbCmd, dbcmdDeleteArchivos As IDbCommand
            Dim dbCmdDelete, dbcmdUpdate As IDbCommand
            Dim iIdArchivo As Integer
            Dim dtFechaBaja As DateTime
            Dim sAuditUpdate As String
            Dim dsAAux As DataSet

            sAuditUpdate = ""
            ' The audit update fragment is built only when the schema has audit columns and goes
            ' into the structure's baja update.
            If Audit.IsAuditColumnsPresent Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            If iIdEstructura > 0 Then
                ' One timestamp is used for both updates, so the structure and the file history
                ' carry the same baja date.
                dtFechaBaja = Now


                dbCmdDelete = ConsultasEstructuras.dbCmdUpdateBajaEstructura(iIdEstructura, dtFechaBaja, sAuditUpdate)
                dbCmdDelete.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdDelete)

                dbCmd = ConsultasEstructuras.dbCmdSelectArchivoActualDeEstructura(iIdEstructura)
                dbCmd.Transaction = dbTrans
                iIdArchivo = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))

                dbcmdUpdate = ConsultasEstructuras.dbCmdUpdateBajaArchivosHistorico(iIdArchivo, dtFechaBaja)
                dbcmdUpdate.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)
            Else
                ' Hard delete: every file row linked to the structure is read, but only the first
                ' row is handled below.
                dbcmdDeleteArchivos = ConsultasEstructuras.dbCmdSelectArchivoDeEstructura(iIdEstructura)
                dsAAux = New DataSet
                dbcmdDeleteArchivos.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbcmdDeleteArchivos, dsAAux, "Archivos")


                'Antes de borrar nada borramos el archivo físico
                'si existe
                'Borramos el archivo original de entrega
                If dsAAux.Tables("Archivos").Rows.Count > 0 Then
                    iIdArchivo = dsAAux.Tables("Archivos").Rows(0).Item("id_archivo")

                    ' A DBNull or blank ruta skips the disk step; the row deletions below still
                    ' run.
                    If Not dsAAux.Tables("Archivos").Rows(0).Item("ruta") Is DBNull.Value AndAlso _
                        dsAAux.Tables("Archivos").Rows(0).Item("ruta").ToString().Trim() <> String.Empty Then
                        Dim sRutaArchivo As String = dsAAux.Tables("Archivos").Rows(0).Item("ruta")

                        Dim objetoEstructura As New EstructuraDocumental
                        ' The physical path is the base path of the document structure, a
                        ' backslash and the stored ruta.
                        Dim rutaAEstructura As String = objetoEstructura.DameRutaBaseEstructuraDocumental()
                        'Borramos el archivo físico
                        If File.Exists(rutaAEstructura + "\" + sRutaArchivo) Then
                            ' File.Delete acts on disk at once and is not part of dbTrans, so it
                            ' stays done whatever later happens to the transaction.
                            File.Delete(rutaAEstructura + "\" + sRutaArchivo)
                        End If

                    End If
                Else
                    ' 0 marks "no file row" and skips the history and file deletions further down.
                    iIdArchivo = 0
                End If

                'Ahora borramos las dependencias
                dbCmd = ConsultasEstructuras.dbCmdDeleteEstructuraDocumentalArchivos(iIdEstructura)
                ' Deletion order is link rows, then the structure, then the file's history and the
                ' file itself, so no remaining row refers to one that is already gone.
                dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)

                dbCmd = ConsultasEstructuras.dbCmdDeleteEstructuraDocumental(iIdEstructura)
                dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)

                If iIdArchivo <> 0 Then
                    dbCmd = ConsultasEstructuras.dbCmdDeleteArchivosHistoricoEnvios(iIdArchivo)
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)

                    dbCmd = ConsultasEstructuras.dbCmdDeleteArchivos(iIdArchivo)
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If
            End If


        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    'Función que actualiza el estado verificado de un archivo
    Public Sub ActualizarEstadoVerificadoArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer, ByVal iEstadoVerificado As TiposEstadoVerificado, ByVal sAuditUpdate As String)

        ' sAuditUpdate arrives ready-made from the caller, unlike in the methods that build it
        ' from oAuditValues.
        Try
            Dim dbCmdUpdate As IDbCommand

            dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateEstadoVerificadoArchivo(iIdArchivo, iEstadoVerificado, sAuditUpdate)
            dbCmdUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup as BuscarArchivoDeEstructura, but public, typed as Integer and always bound to
    ''' dbTrans.
    ''' </summary>
    Public Function BuscarArchivoPorEstructura(ByVal dbTrans As IDbTransaction, ByVal iEstructura As Integer) As Integer
        Try
            Dim dbCmd As IDbCommand
            Dim iIdArchivo As Integer

            'Buscamos el archivo en cuestion
            dbCmd = ConsultasEstructuras.dbCmdSelectArchivoActualDeEstructura(iEstructura)
            dbCmd.Transaction = dbTrans
            iIdArchivo = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))

            Return iIdArchivo
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Closes a delivery by titling it with a timestamp, marking it complete and flagging the
    ''' document. It then queues a workflow review or, in TORNERA mode, records expediente and
    ''' document updates. Returns the timestamp title.
    ''' </summary>
    Public Function CerrarEntrega(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructuraEntrega As Integer, ByVal oAuditValues() As Object) As String

        Try

            Dim dbcmdUpdate, dbCmd As IDbCommand
            Dim dtFechaEnvioCompleto As DateTime
            Dim sAuditUpdate As String
            Dim iIdWorkFlowDocumento As Integer
            Dim docWorkFlow As WorkFlowEngine
            Dim oDocumento As Documento
            Dim oExpediente As Expediente

            sAuditUpdate = ""
            If Audit.IsAuditColumnsPresent Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            dtFechaEnvioCompleto = Now
            Dim sNombre As String
            ' Builds a fixed-width yyyyMMddHHmmssfff stamp part by part: 4+2+2+2+2+2+3 = 17
            ' characters, so month 3 becomes "03" and millisecond 45 becomes "045". The zero
            ' padding keeps all titles the same length, which lets BuscarUltimaEntrega find the
            ' latest one by plain string comparison.
            sNombre = dtFechaEnvioCompleto.Year.ToString("D4") & dtFechaEnvioCompleto.Month.ToString("D2") & dtFechaEnvioCompleto.Day.ToString("D2") & dtFechaEnvioCompleto.Hour.ToString("D2") & dtFechaEnvioCompleto.Minute.ToString("D2") & dtFechaEnvioCompleto.Second.ToString("D2") & dtFechaEnvioCompleto.Millisecond.ToString("D3")

            ' The same stamp is written twice: by this closing update and, together with
            ' completeness flag 1, as the title set by ActualizarEnvioCompletoEstructura.
            dbcmdUpdate = ConsultasEstructuras.dbCmdUpdateEntregaCerrada(iIdEstructuraEntrega, sNombre, sAuditUpdate)
            dbcmdUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)

            ActualizarEnvioCompletoEstructura(dbTrans, iIdEstructuraEntrega, 1, sNombre, sAuditUpdate)

            dbCmd = ConsultasEstructuras.dbCmdUpdateDocumentoEnvioCompleto(iIdExpediente, iIdDocumento, sAuditUpdate)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            ' In TORNERA mode the workflow queue is skipped, and update records for
            ' the expediente and the document are written instead. Both branches run inside
            ' the caller's transaction.
            If Not Constantes.TORNERA Then
                'Insertamos una actualización en el workflow para que revise 
                dbCmd = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
                dbCmd.Transaction = dbTrans
                ' The document's workflow id is read inside dbTrans, and dbTrans is also passed to
                ' the call that queues the document under GRAFO_DOCUMENTO.
                iIdWorkFlowDocumento = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))
                docWorkFlow = New WorkFlowEngine
                docWorkFlow.InsertObjectInTestedQueue(iIdWorkFlowDocumento, GRAFO_DOCUMENTO, dbTrans)
            End If

            If Constantes.TORNERA Then
                oExpediente = New Expediente()
                oExpediente.InsertarActualizacionExpediente(dbTrans, iIdExpediente, Nothing, False)

                oDocumento = New Documento()
                oDocumento.InsertarActualizacionDocumento(dbTrans, iIdExpediente, iIdDocumento, Nothing, False)

            End If
            ' Returned so the caller knows the new title of the closed delivery.
            Return sNombre
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Links a file to a signed element; the update receives the insert-style audit column names
    ''' and values.
    ''' </summary>
    Public Sub FirmarArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer, ByVal iIdElementoFirmado As Integer, ByVal oAuditValues() As Object)
        Try
            Dim dbCmd As IDbCommand
            Dim sAuditColumnNames As String = ""
            Dim sAuditColumnValues As String = ""
            'Obtención de la cadena con los nombres de las columnas de auditoria
            If Audit.IsAuditColumnsPresent Then
                sAuditColumnNames = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            dbCmd = Consultas.dbCmdUpdateIdElementoFirmadoArchivo(iIdArchivo, iIdElementoFirmado, sAuditColumnNames, sAuditColumnValues)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a signed element holding this first signature and returns its new id, which
    ''' FirmarArchivo can then store on a file.
    ''' </summary>
    Public Function GuardarFirmaArchivo(ByVal dbTrans As IDbTransaction, ByVal sFirma As String, ByVal iIdCertificado As Integer, ByVal oAuditValues() As Object) As Integer
        Dim iIdElementoFirmado As Integer
        Try
            'Insertamos la firma en elemento firmado
            Dim oFirmaDigital As New Seguridad.FirmaDigital()
            iIdElementoFirmado = oFirmaDigital.GuardaFirmaDeElementoAunNoFirmado(iIdCertificado, sFirma, oAuditValues, dbTrans)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return iIdElementoFirmado
    End Function

    ''' <summary>
    ''' Adds or replaces the signature of one certificate on an existing element, so signing again
    ''' with the same certificate replaces the earlier signature instead of adding a second one;
    ''' returns the element id it was given.
    ''' </summary>
    Public Function GuardarFirmaArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdElementoFirmado As Integer, ByVal sFirma As String, ByVal iIdCertificado As Integer, ByVal oAuditValues() As Object) As Integer
        Try
            Dim oFirmaDigital As New Seguridad.FirmaDigital()

            If oFirmaDigital.ElementoYaFirmadoPorCertificado(iIdElementoFirmado, iIdCertificado, dbTrans) Then
                Call oFirmaDigital.ReemplazaFirmaDeElementoFirmado(iIdElementoFirmado, iIdCertificado, sFirma, oAuditValues, dbTrans)
            Else
                Call oFirmaDigital.GuardaFirmaDigital(iIdElementoFirmado, iIdCertificado, 1, sFirma, oAuditValues, dbTrans)
            End If

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return iIdElementoFirmado
    End Function

    ''' <summary>
    ''' Variant keyed by entity, certifying entity and serial number instead of a certificate id; it
    ''' creates the element and returns its id.
    ''' </summary>
    Public Function GuardarFirmaNuevaArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdEntidadCertificadora As Integer, ByVal sNumeroSerie As String, ByVal oAuditValues As Object) As Integer
        Dim iIdElementoFirmado As Integer
        Try
            'Insertamos la firma en elemento firmado
            Dim oFirmaDigital As New Seguridad.FirmaDigital()
            iIdElementoFirmado = oFirmaDigital.GuardaNuevaFirmaDeElementoAunNoFirmado(iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, oAuditValues, dbTrans)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return iIdElementoFirmado
    End Function

    ''' <summary>
    ''' Replace-or-add keyed by entity, mirroring the certificate overload above; returns the
    ''' element id it was given.
    ''' </summary>
    Public Function GuardarFirmaNuevaArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdElementoFirmado As Integer, ByVal iIdEntidad As Integer, ByVal iIdEntidadCertificadora As Integer, ByVal sNumeroSerie As String, ByVal oAuditValues() As Object) As Integer
        Try
            Dim oFirmaDigital As New Seguridad.FirmaDigital()

            If oFirmaDigital.ElementoYaFirmadoPorEntidad(iIdElementoFirmado, iIdEntidad) Then
                Call oFirmaDigital.ReemplazaNuevaFirmaDeElementoFirmado(iIdElementoFirmado, iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, oAuditValues, dbTrans)
            Else
                Call oFirmaDigital.GuardaNuevaFirmaDigital(iIdElementoFirmado, iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, oAuditValues, dbTrans)
            End If

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return iIdElementoFirmado
    End Function

    ''' <summary>
    ''' Changes only the stored ruta of the file, outside any transaction; the file on disk is not
    ''' moved here.
    ''' </summary>
    Public Sub MoverArchivo(ByVal iIdArchivo As Integer, ByVal sRutaNueva As String)
        Try
            Dim dbCmd As IDbCommand

            dbCmd = ConsultasEstructuras.dbCmdUpdateRutaArchivo(iIdArchivo, sRutaNueva)
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored path for iIdSello as a string, with no transaction.
    ''' </summary>
    Public Function DameRutaSello(ByVal iIdSello As Integer) As String
        Try
            Dim dbCmd As IDbCommand

            dbCmd = ConsultasEstructuras.dbCmdSelectRutaSello(iIdSello)

            Return CStr(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' The parameter is an Object converted with CInt; a value that cannot be converted throws and
    ''' ends up logged and rethrown.
    ''' </summary>
    Public Function DameArchivosExpediente(ByVal iIdExpediente As Object) As DataSet
        Dim ds As DataSet
        Try
            Dim dbcmd As IDbCommand

            dbcmd = ConsultasEstructuras.dbCmdSelectArchivosDeExpediente(CInt(iIdExpediente))
            ds = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, ds, "Archivos")

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return ds
    End Function


    ''' <summary>
    ''' Sets the completeness flag and the title of a structure inside dbTrans; CerrarEntrega calls
    ''' it with flag 1 and the timestamp title.
    ''' </summary>
    Public Sub ActualizarEnvioCompletoEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal iEnvioCompleto As Integer, ByVal sTitulo As String, ByVal sAuditUpdate As String)

        Try
            Dim dbCmdUpdate As IDbCommand

            dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateEnvioCompletoEstructura(iIdEstructura, iEnvioCompleto, sTitulo, sAuditUpdate)
            dbCmdUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Workflow entry point: it maps the workflow object to its expediente and document, then opens
    ''' a new delivery with audit values {"Workflow"} through the cloning overload.
    ''' </summary>
    Public Sub CrearEntrega(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer)
        Try
            'Buscamos el id del expediente a partir del objeto workflow
            Dim dbcmd As IDbCommand = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            dbcmd.Transaction = dbTrans
            Dim dtsAux As New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dtsAux, "Documento")

            ' Rows(0) must exist, so an unknown workflow object makes this throw.
            Dim iIdExpediente As Integer = dtsAux.Tables("Documento").Rows(0).Item("id_expediente")
            Dim iIdDocumento As Integer = dtsAux.Tables("Documento").Rows(0).Item("id_documento")

            Me.CrearEntrega(dbTrans, iIdExpediente, iIdDocumento, New Object() {"Workflow"})

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Reads one structure into "Estructura_Documental" with no transaction.
    ''' </summary>
    Public Function DameInfoEstructura(ByVal iIdEstructura As Integer) As DataSet
        Dim ds As New DataSet
        Try
            Dim dbcmd As IDbCommand = ConsultasEstructuras.dbCmdSelectInfoEstructura(iIdEstructura)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, ds, "Estructura_Documental")

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Pass-through to DameEstructuraDocumentalArchivosEliminados with the same transaction and
    ''' delivery.
    ''' </summary>
    Public Function DameEstructuraDocumentalArchivosEliminadosEnEntrega(ByVal dbtrans As IDbTransaction, ByVal iIdEstructuraUltimaEntrega As Integer) As Data.DataSet
        Try
            Dim ds As Data.DataSet
            ds = DameEstructuraDocumentalArchivosEliminados(dbtrans, iIdEstructuraUltimaEntrega)
            Return ds
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Depth-first copy of the live subtree of iIdEstructuraOrigen under iIdEstructuraDestino. Each
    ''' child without fecha_final is inserted again with the same expediente, document,
    ''' documentation, type and title, completeness 0 and the new parent. File children also get a
    ''' copy of their file record with a rewritten path.
    ''' </summary>
    Private Sub CopiarEstructurasHijas(ByVal dbTrans As IDbTransaction, ByVal iIdEstructuraDestino As Integer, ByVal iIdEstructuraOrigen As Integer, ByVal sNombreEntregaAnterior As String, ByVal oAuditValues() As Object)
        Try
            Dim dbcmdSelect As IDbCommand
            Dim i, iIdNuevaEstructura As Integer
            Dim dsAAux As DataSet
            Dim dRAAux As DataRow
            Dim sAuditColumnNames, sAuditColumnValues As String

            If Audit.IsAuditColumnsPresent Then
                sAuditColumnNames = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnValues = Audit.GetSqlInsertValuesStringForAuditColumns(New Object() {"Workflow"})
            End If

            dsAAux = New DataSet
            ' The children are read inside dbTrans, so structures inserted earlier in the same
            ' copy are visible to this read.
            dbcmdSelect = ConsultasEstructuras.dbCmdSelectEstructurasHijas(iIdEstructuraOrigen, False)
            dbcmdSelect.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Estructuras")

            'Buscamos las estructuras hijas de la estructura del que clonamos la entrega
            For i = 0 To dsAAux.Tables("Estructuras").Rows.Count - 1

                dRAAux = dsAAux.Tables("Estructuras").Rows(i)
                Dim iIdEstructura As Integer = CInt(dRAAux.Item("id_estructura"))

                ' Children with fecha_final set are skipped together with their whole subtree.
                If dRAAux.Item("fecha_final") Is DBNull.Value Then
                    ' The parent id is passed as a string to match the sIdPadre parameter, and a
                    ' DBNull documentation value becomes Nothing.
                    iIdNuevaEstructura = InsertarUnaEstructura(dbTrans, CInt(dRAAux.Item("id_expediente")), CInt(dRAAux.Item("id_documento")), _
                            CStr(iIdEstructuraDestino), _
                            IIf(dRAAux.Item("id_documentacion") Is DBNull.Value, Nothing, dRAAux.Item("id_documentacion")), _
                            CInt(dRAAux.Item("id_tipo_estructura")), CStr(dRAAux.Item("titulo")), 0, oAuditValues)

                    'Si es un archivo, copiamos su archivo y actualizamos la ruta
                    If (dRAAux.Item("id_tipo_estructura") = TiposEstructuras.Fichero) Then

                        ' The file record is copied first, then the path is rewritten, since the
                        ' rewrite reads the record just copied. For example, with previous title
                        ' T, a ruta of "x\T\a.pdf" becomes "x\ENTREGA\a.pdf".
                        CopiarArchivosDeEstructura(dbTrans, iIdNuevaEstructura, iIdEstructura, oAuditValues)
                        ActualizarRutaEstructura(dbTrans, iIdNuevaEstructura, sNombreEntregaAnterior)
                    End If

                    'Lanzamos la recursividad
                    CopiarEstructurasHijas(dbTrans, iIdNuevaEstructura, iIdEstructura, sNombreEntregaAnterior, oAuditValues)
                End If

            Next
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Rewrites the path of the file under a freshly copied structure and notifies listeners so
    ''' they can copy the physical file.
    ''' </summary>
    Private Sub ActualizarRutaEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal sParteAReemplazar As String)
        Try
            Dim dbcmdUpdate, dbcmdSelect As IDbCommand
            Dim iIdArchivo As Integer
            Dim sRutaActual, sRutaNueva As String

            dbcmdSelect = ConsultasEstructuras.dbCmdSelectDatosArchivo(iIdEstructura)
            dbcmdSelect.Transaction = dbTrans
            Dim dsAAux As New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dsAAux, "Archivo")

            ' Rows(0) must exist; CopiarArchivosDeEstructura has just created it.
            iIdArchivo = dsAAux.Tables("Archivo").Rows(0).Item("id_archivo")
            sRutaActual = dsAAux.Tables("Archivo").Rows(0).Item("ruta")
            ' String.Replace swaps every occurrence of the previous title, not only the first; a
            ' Nothing or empty title makes Replace throw, which ends up in the log.
            sRutaNueva = sRutaActual.Replace(sParteAReemplazar, "ENTREGA")

            dbcmdUpdate = ConsultasEstructuras.dbCmdUpdateRutaArchivo(iIdArchivo, sRutaNueva)
            dbcmdUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)

            ' Raised after the database update; handlers run synchronously, so an exception from a
            ' handler surfaces here and is logged and rethrown.
            RaiseEvent CopiarArchivo(sRutaActual, sRutaNueva)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the expediente code as a string, with no transaction.
    ''' </summary>
    Public Function DameCodigoExpediente(ByVal iIdExpediente As Integer) As String
        '''Cargamos el identificador del expediente
        Try
            Dim dbCmd As IDbCommand
            dbCmd = Consultas.dbCmdSelectCodigoExpediente(iIdExpediente)
            Return CStr(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fills five tables: Expediente, Documentos, Carpetas, Estados_Documentos and Incidencias.
    ''' Outside TORNERA mode, Documentos also gets a DocumentacionNumero column.
    ''' </summary>
    Public Function DameDatosExpediente(ByVal iIdExpediente As Integer) As DataSet
        Try
            Dim dbcmdSelectExpediente As IDbCommand
            Dim dbcmdSelectDocumentos As IDbCommand
            Dim dbcmdSelectCarpetas As IDbCommand
            Dim dbcmdSelectEstados As IDbCommand
            Dim dsAAux As New DataSet

            dbcmdSelectExpediente = ConsultasEstructuras.dbCmdSelectExpedienteEstructuraDocumental(iIdExpediente)
            dbcmdSelectDocumentos = ConsultasEstructuras.dbCmdSelectDocumentosEstructuraDocumental(iIdExpediente)
            dbcmdSelectCarpetas = ConsultasEstructuras.dbCmdSelectCarpetasEstructuraDocumental(iIdExpediente)
            dbcmdSelectEstados = ConsultasEstructuras.dbCmdSelectEstadosDocumentosEstructuraDocumental(iIdExpediente)


            ' Each query fills its own named table, none of them inside a transaction; the counts
            ' of open incidences go into "Incidencias".
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectExpediente, dsAAux, TABLA_EXPEDIENTE)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectDocumentos, dsAAux, TABLA_DOCUMENTOS)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectCarpetas, dsAAux, TABLA_CARPETAS)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectEstados, dsAAux, TABLA_ESTADOS)


            'Obtenemos el numero de incidencias abiertas de los documentos
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente), dsAAux, "Incidencias")

            ' The inner Try swallows any failure of the file counting, so problems with
            ' configuration, the expediente row or the file system never fail the whole call. Rows
            ' processed before a failure keep their counts, and rows not reached get none.
            Try

                If Not Constantes.TORNERA Then

                    Dim oEntidad As New Entidad()


                    ' The column is added only when the documents query did not already return it.
                    If Not dsAAux.Tables(TABLA_DOCUMENTOS).Columns.Contains("DocumentacionNumero") Then
                        dsAAux.Tables(TABLA_DOCUMENTOS).Columns.Add("DocumentacionNumero", Type.GetType("System.String"))
                    End If

                    ' Rows(0) of the expediente table must exist; if it does not, the inner Try
                    ' swallows the exception and no counts are set.
                    Dim sCodigoExpediente As String = CStr(dsAAux.Tables(TABLA_EXPEDIENTE).Rows(0).Item("expediente_codigo"))

                    Dim sRutaBase As String = oEntidad.GetPathConfig("DocumentacionDocumentos")
                    For Each drRecorrido As DataRow In dsAAux.Tables(TABLA_DOCUMENTOS).Rows()

                        ' Defaults to "0" for documents that have no folder on disk.
                        drRecorrido.Item("DocumentacionNumero") = "0"

                        ' The folder is the configured DocumentacionDocumentos path, then the
                        ' expediente code, then the id_documento, joined by backslashes; for
                        ' example, code E1 and document 12 give base\E1\12.
                        Dim sCarpetaAComprobar As String = sRutaBase & "\" & sCodigoExpediente & "\" & drRecorrido.Item("id_documento").ToString()

                        If Directory.Exists(sCarpetaAComprobar) Then
                            Dim sRutaAFicheros As String = sRutaBase & "\" & sCodigoExpediente & "\" & drRecorrido.Item("id_documento").ToString()
                            ' Only files directly inside the folder are counted, not subfolders or
                            ' their contents; the Integer count is stored as text in the String
                            ' column.
                            drRecorrido.Item("DocumentacionNumero") = Directory.GetFiles(sRutaAFicheros).GetLength(0)
                        End If
                    Next

                End If
            Catch ex As Exception

            End Try


            Return dsAAux
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns only the documents and their states, the same two tables that DameDatosExpediente
    ''' fills, without the file counts and with no transaction.
    ''' </summary>
    Public Function DameDatosDocumentosEnEstructuraDocumental(ByVal iIdExpediente As Integer) As System.Data.DataSet
        Try
            Dim dbcmdSelectDocumentos As System.Data.IDbCommand
            Dim dbcmdSelectEstados As System.Data.IDbCommand
            Dim dsAAux As New System.Data.DataSet

            dbcmdSelectDocumentos = ConsultasEstructuras.dbCmdSelectDocumentosEstructuraDocumental(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectDocumentos, dsAAux, TABLA_DOCUMENTOS)

            dbcmdSelectEstados = ConsultasEstructuras.dbCmdSelectEstadosDocumentosEstructuraDocumental(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectEstados, dsAAux, TABLA_ESTADOS)

            Return dsAAux
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function


End Class

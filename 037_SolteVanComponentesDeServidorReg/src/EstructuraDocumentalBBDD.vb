' Builds DataSets describing the folders and files of a delivery's document structure in the
' central database, for visa, for signing, and for listing deleted files. Each public method
' settles on a delivery structure id, calls a private helper that gathers descendant folder rows
' up to three levels below it, and then loads each qualifying folder's files into one "Archivos"
' table. The visa methods filter folders by documentation types read from application settings,
' with a special case for the index folder, and the full visa overload adds a stamp background
' value. Many overloads only supply Nothing for the transaction, or -1 as a "look it up" marker,
' and forward to a fuller version. Every method logs unexpected exceptions and rethrows them as
' LogSavedException, while an incoming LogSavedException passes through untouched so it is logged
' only once.
Imports SolteVan.ComponentesDeServidor
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

Partial Friend Class EstructuraDocumentalBBDD

    Private Const ID_TRABAJO_EDIFICACION As Integer = 1
    Private Const TABLA_EXPEDIENTE As String = "Expediente"
    Private Const TABLA_DOCUMENTOS As String = "Documentos"
    Private Const TABLA_CARPETAS As String = "Carpetas"
    Private Const TABLA_ESTADOS As String = "Estados_Documentos"
    Private Const TABLA_DIRECCIONES As String = "Direcciones"

#Region " Eventos "

#End Region 'Eventos

#Region " Constructores "

    ''' <summary>
    ''' The constructor does no work of its own, but its handlers show the pattern used throughout:
    ''' a LogSavedException is rethrown unchanged because it was already logged, and any other
    ''' exception is written to the log file and replaced by a new LogSavedException, so callers see
    ''' only that type and the original detail lives only in the log.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try

        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        End Try
    End Sub

#End Region 'Constructores

#Region " Propiedades "

#End Region

#Region " Funciones "

    ''' <summary>
    ''' Starts from a known delivery structure. Passing -1 for expediente and documento together
    ''' with a real structure id skips the last-delivery lookup and the final index block in the
    ''' full overload. DameNombreIndice is still called, with -1 and -1.
    ''' </summary>
    Public Function DameEstructuraDocumentalAVisar(ByVal dbTrans As IDbTransaction, ByVal iIdEstructuraCarpetaInicial As Integer) As DataSet
        Try
            Return DameEstructuraDocumentalAVisar(dbTrans, -1, -1, iIdEstructuraCarpetaInicial)
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the four-argument overload, always passing False for its Boolean argument.
    ''' </summary>
    Public Sub BorrarEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object)
        Try
            BorrarEstructura(dbTrans, iIdEstructura, False, oAuditValues)
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Forwards with Nothing as the first argument.
    ''' </summary>
    Public Function DameEstructuraDocumentalArchivosEliminadosEnEntrega(ByVal iIdEstructuraEntrega As Integer) As DataSet
        Try
            Return DameEstructuraDocumentalArchivosEliminadosEnEntrega(Nothing, iIdEstructuraEntrega)
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Collects the structure rows beneath a starting structure: its direct children, the children
    ''' of each child of an expandable type, and the children of each such grandchild of an
    ''' expandable type. Everything is loaded into the single "Hijas" table, which is returned as
    ''' one flat list. Example: start 10 has children 11 (Directorio) and 12 (another type); 11 has
    ''' 13 (Entrega) and 14; 13 has 15. The result holds 11, 12, 13, 14 and 15, and 15's children
    ''' are not read.
    ''' </summary>
    Private Function dTableDameIdsCarpetasHijasDosNiveles(ByVal dbTrans As IDbTransaction, ByVal iidEstructuraPadreInicial As Integer) As DataTable
        Try
            Dim dsEstructura As New DataSet
            'Recupera la estructura documental hija con dos niveles.
            Dim iIdEstructuraPadre As Integer = iidEstructuraPadreInicial
            Dim cmdEstructuraHijas As IDbCommand = ConsultasEstructuras.dbCmdSelectEstructurasHijas(iIdEstructuraPadre, True)
            ' The transaction is attached only when one is given, so the same code serves both
            ' transactional and standalone callers.
            If Not dbTrans Is Nothing Then cmdEstructuraHijas.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(cmdEstructuraHijas, dsEstructura, "Hijas")
            ' The level-0 loop walks a copy because "Hijas" keeps growing as deeper rows are
            ' loaded into it; the copy limits this loop to the direct children.
            Dim dTableHijasNivel0 As DataTable = dsEstructura.Tables("Hijas").Copy
            ' Hijas con dos niveles.
            If dTableHijasNivel0.Rows.Count > 0 Then
                Dim iIndNiv0 As Integer
                For iIndNiv0 = 0 To dTableHijasNivel0.Rows.Count - 1
                    iIdEstructuraPadre = CType(dTableHijasNivel0.Rows(iIndNiv0)("id_Estructura"), Integer)
                    ' Only Directorio, DirectorioBasico and Entrega rows are expanded. Rows of
                    ' other types stay in the list, but their children are not read.
                    If dTableHijasNivel0.Rows(iIndNiv0)("id_tipo_Estructura") = TiposEstructuras.Directorio _
                        Or dTableHijasNivel0.Rows(iIndNiv0)("id_tipo_Estructura") = TiposEstructuras.DirectorioBasico _
                        Or dTableHijasNivel0.Rows(iIndNiv0)("id_tipo_Estructura") = TiposEstructuras.Entrega Then
                        cmdEstructuraHijas = ConsultasEstructuras.dbCmdSelectEstructurasHijas(iIdEstructuraPadre, True)
                        If Not dbTrans Is Nothing Then cmdEstructuraHijas.Transaction = dbTrans
                        ' The same query is loaded twice: into "Hijas" so the grandchildren join
                        ' the returned list, and into a table named "Hijas" plus the parent id so
                        ' the next loop sees only this parent's children, not everything gathered
                        ' so far.
                        Database.Item("DBCentral").GetDataSetFromQuery(cmdEstructuraHijas, dsEstructura, "Hijas")
                        Database.Item("DBCentral").GetDataSetFromQuery(cmdEstructuraHijas, dsEstructura, "Hijas" + iIdEstructuraPadre.ToString)
                        Dim dTableHijasNivel1 As DataTable = dsEstructura.Tables("Hijas" + iIdEstructuraPadre.ToString).Copy
                        If dTableHijasNivel1.Rows.Count > 0 Then
                            Dim iIndNiv1 As Integer
                            For iIndNiv1 = 0 To dTableHijasNivel1.Rows.Count - 1
                                iIdEstructuraPadre = CType(dTableHijasNivel1.Rows(iIndNiv1)("id_Estructura"), Integer)
                                If dTableHijasNivel1.Rows(iIndNiv1)("id_tipo_Estructura") = TiposEstructuras.Directorio _
                                   Or dTableHijasNivel1.Rows(iIndNiv1)("id_tipo_Estructura") = TiposEstructuras.DirectorioBasico _
                                   Or dTableHijasNivel1.Rows(iIndNiv1)("id_tipo_Estructura") = TiposEstructuras.Entrega Then
                                    ' Third level: these children are added to "Hijas" only and
                                    ' are not expanded further.
                                    cmdEstructuraHijas = ConsultasEstructuras.dbCmdSelectEstructurasHijas(iIdEstructuraPadre, True)
                                    If Not dbTrans Is Nothing Then cmdEstructuraHijas.Transaction = dbTrans
                                    Database.Item("DBCentral").GetDataSetFromQuery(cmdEstructuraHijas, dsEstructura, "Hijas")
                                End If
                            Next
                        End If
                    End If
                Next
            End If
            ' If the start has no children, this is just the result of the first query.
            Return dsEstructura.Tables("Hijas")
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same collection, with Nothing as the transaction.
    ''' </summary>
    Private Function dTableDameIdsCarpetasHijasDosNiveles(ByVal iidEstructuraPadreInicial As Integer) As DataTable
        Try
            Return dTableDameIdsCarpetasHijasDosNiveles(Nothing, iidEstructuraPadreInicial)
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' No transaction. Forwards through the three-argument overload, which adds -1 so the last
    ''' delivery awaiting visa is looked up from expediente and documento.
    ''' </summary>
    Public Function DameEstructuraDocumentalAVisar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Return DameEstructuraDocumentalAVisar(Nothing, iIdExpediente, iIdDocumento)
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Builds the visa DataSet. It resolves the delivery, collects its descendant folders, loads
    ''' the files of each visible folder into "Archivos", may add the delivery's own index files,
    ''' and ends with a one-row "SelloBackGround" table. A delivery id of -1 means the delivery is
    ''' looked up; any other value is used as given.
    ''' </summary>
    Public Function DameEstructuraDocumentalAVisar(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                                   ByVal iIdDocumento As Integer, ByVal iIdEstructuraUltimaEntrega As Integer) As DataSet
        Dim cmdEstructuraVisada As IDbCommand
        Dim cmdDocumentosVisibles As IDbCommand
        ' Used here only to obtain the index name for the expediente and documento.
        Dim oEstruct As New EstructuraDocumental
        Try
            'Recupera la estructura documental para los visados.
            Dim dsEstructura As New DataSet
            'Recupera el id de la última entrega visada.
            Dim idEstructuraUltimaEntregaVisada As Integer
            Dim iIndNiv0 As Integer
            Dim sTiposDocumentacionNoVisable As String
            Dim sIdDocDeCarpetaIndice As String
            Dim sArrTiposDocumentacionNoVisable() As String
            Dim sNombreIndice As String

            ' Niveles de protección para documentación no visible.

            sTiposDocumentacionNoVisable = System.Configuration.ConfigurationSettings.AppSettings.Get("TiposDocumentacionNoVisable")
            sIdDocDeCarpetaIndice = System.Configuration.ConfigurationSettings.AppSettings.Get("IdDocumentacionDeCarpetaDeIndice")
            sNombreIndice = oEstruct.DameNombreIndice(iIdExpediente, iIdDocumento)

            ' A missing key comes back as Nothing, which VB string comparison treats like an empty
            ' string, so both cases take the Else branch. Entries are matched as exact strings
            ' without trimming: with "5, 7" the second entry is " 7" and does not match id 7.
            If sTiposDocumentacionNoVisable <> "" Then
                sArrTiposDocumentacionNoVisable = sTiposDocumentacionNoVisable.Split(",")
            Else
                ' Keeps the array non-null so the later Array.IndexOf calls never receive Nothing.
                sArrTiposDocumentacionNoVisable = New String() {""}
            End If

            ' -1 is the "look it up" marker: the scalar query finds the last delivery awaiting
            ' visa for this expediente and documento.
            If iIdEstructuraUltimaEntrega = -1 Then
                cmdEstructuraVisada = ConsultasEstructuras.dbCmdSelectIdEstructuraUltimaEntregaAVisar(iIdExpediente, iIdDocumento)
                If Not dbTrans Is Nothing Then cmdEstructuraVisada.Transaction = dbTrans
                idEstructuraUltimaEntregaVisada = CType(Database.Item("DBCentral").GetScalarFromQuery(cmdEstructuraVisada), Integer)
            Else
                idEstructuraUltimaEntregaVisada = iIdEstructuraUltimaEntrega
            End If

            Dim dTableHijas As DataTable = dTableDameIdsCarpetasHijasDosNiveles(dbTrans, idEstructuraUltimaEntregaVisada)
            If dTableHijas.Rows.Count > 0 Then
                For iIndNiv0 = 0 To dTableHijas.Rows.Count - 1
                    'recuperamos los archivos que son hijos.
                    If Not (dTableHijas.Rows(iIndNiv0).Item("id_documentacion") Is DBNull.Value OrElse Array.IndexOf(sArrTiposDocumentacionNoVisable, dTableHijas.Rows(iIndNiv0).Item("id_documentacion").ToString) >= 0) OrElse dTableHijas.Rows(iIndNiv0).Item("id_documentacion") Is DBNull.Value Then
                        cmdDocumentosVisibles = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(CType(dTableHijas.Rows(iIndNiv0).Item("id_Estructura"), Integer), True)
                        If Not dbTrans Is Nothing Then cmdDocumentosVisibles.Transaction = dbTrans
                        ' Every call fills the same "Archivos" table, so it ends up holding the
                        ' files of all visible folders together.
                        Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosVisibles, dsEstructura, "Archivos")
                    ElseIf Not dTableHijas.Rows(iIndNiv0).Item("id_documentacion") Is DBNull.Value And _
                                  sIdDocDeCarpetaIndice = dTableHijas.Rows(iIndNiv0).Item("id_documentacion") And _
                                  Array.IndexOf(sArrTiposDocumentacionNoVisable, dTableHijas.Rows(iIndNiv0).Item("id_documentacion").ToString) >= 0 Then
                        ' Reached only for a non-null id that is in the hidden list, so the
                        ' non-short-circuit And never compares DBNull. When that id equals the
                        ' index folder id, only files matching sNombreIndice are loaded; other
                        ' hidden folders load nothing.
                        cmdDocumentosVisibles = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(CType(dTableHijas.Rows(iIndNiv0).Item("id_Estructura"), Integer), sNombreIndice)
                        If Not dbTrans Is Nothing Then cmdDocumentosVisibles.Transaction = dbTrans
                        Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosVisibles, dsEstructura, "Archivos")
                    End If
                Next
            Else
                ' With no descendants, the file query runs for parent id 0 instead.
                cmdDocumentosVisibles = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(0)
                If Not dbTrans Is Nothing Then cmdDocumentosVisibles.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosVisibles, dsEstructura, "Archivos")
            End If

            'anyadimos el indice total de la última entrega si le hemos pasado IdExp y IdDoc
            If iIdExpediente <> -1 And iIdDocumento <> -1 And iIdEstructuraUltimaEntrega <> -1 Then
                ' Runs only when expediente, documento and an explicit delivery id are all given.
                ' The overloads in this file always pass -1 for at least one of them, so only a
                ' direct call reaches this. It adds the delivery's own files that match the index
                ' name.
                cmdDocumentosVisibles = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(idEstructuraUltimaEntregaVisada, sNombreIndice)
                If Not dbTrans Is Nothing Then cmdDocumentosVisibles.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosVisibles, dsEstructura, "Archivos")
            End If


            ' The stamp background is a single scalar for the delivery, stored as the one row of a
            ' one-column table so it travels in the same DataSet.
            dsEstructura.Tables.Add("SelloBackGround")
            dsEstructura.Tables("SelloBackGround").Columns.Add("SelloBackGround")
            Dim cmdSelloBackGround As IDbCommand = ConsultasEstructuras.dbCmdSelectSelloBackGroundDeEstructura(idEstructuraUltimaEntregaVisada)
            ' The inner Finally disposes this command even when the query fails, and the error
            ' still reaches the outer handlers.
            Try
                If Not dbTrans Is Nothing Then cmdSelloBackGround.Transaction = dbTrans
                dsEstructura.Tables("SelloBackGround").Rows.Add(New Object() {Database.Item("DBCentral").GetScalarFromQuery(cmdSelloBackGround)})
            Finally
                cmdSelloBackGround.Dispose()
            End Try

            Return dsEstructura
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        Finally
            ' Disposes the commands held by the two variables, whether the method returned or
            ' threw.
            oEstruct = Nothing

            If Not cmdEstructuraVisada Is Nothing Then
                cmdEstructuraVisada.Dispose()
                cmdEstructuraVisada = Nothing
            End If

            If Not cmdDocumentosVisibles Is Nothing Then
                cmdDocumentosVisibles.Dispose()
                cmdDocumentosVisibles = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Passes -1 as the delivery so the full overload looks up the last delivery awaiting visa.
    ''' </summary>
    Public Function DameEstructuraDocumentalAVisar(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Return DameEstructuraDocumentalAVisar(dbTrans, iIdExpediente, iIdDocumento, -1)
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Signing variant. The delivery id is used as given, with no lookup, no hidden-type filter, no
    ''' index handling and no stamp table.
    ''' </summary>
    Public Function DameEstructuraDocumentalAFirmar(ByVal dbTrans As IDbTransaction, ByVal iIdEstructuraUltimaEntrega As Integer) As DataSet
        Dim cmdEstructuraFirmada As IDbCommand
        Dim cmdDocumentosAFirmar As IDbCommand
        Try
            'Recupera la estructura documental para los firmas.
            Dim dsEstructura As New DataSet
            'Recupera el id de la última entrega firmada.
            Dim idEstructuraUltimaEntregaFirmada As Integer
            Dim iIndNiv0 As Integer

            idEstructuraUltimaEntregaFirmada = iIdEstructuraUltimaEntrega
            Dim dTableHijas As DataTable = dTableDameIdsCarpetasHijasDosNiveles(dbTrans, idEstructuraUltimaEntregaFirmada)
            If dTableHijas.Rows.Count > 0 Then

                For iIndNiv0 = 0 To dTableHijas.Rows.Count - 1
                    'recuperamos los archivos que son hijos.
                    If Not dTableHijas.Rows(iIndNiv0).Item("id_documentacion") Is DBNull.Value OrElse dTableHijas.Rows(iIndNiv0).Item("id_documentacion") Is DBNull.Value Then
                        ' The check above is true for both null and non-null ids, so the files of
                        ' every descendant are loaded with the single-argument file query.
                        cmdDocumentosAFirmar = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(CType(dTableHijas.Rows(iIndNiv0)("id_Estructura"), Integer))
                        If Not dbTrans Is Nothing Then cmdDocumentosAFirmar.Transaction = dbTrans
                        Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosAFirmar, dsEstructura, "Archivos")
                    End If
                Next
            Else
                ' With no descendants, the file query runs for parent id 0, as in the visa method.
                cmdDocumentosAFirmar = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(0)
                If Not dbTrans Is Nothing Then cmdDocumentosAFirmar.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosAFirmar, dsEstructura, "Archivos")
            End If

            Return dsEstructura
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        Finally
            If Not cmdEstructuraFirmada Is Nothing Then
                cmdEstructuraFirmada.Dispose()
                cmdEstructuraFirmada = Nothing
            End If

            If Not cmdDocumentosAFirmar Is Nothing Then
                cmdDocumentosAFirmar.Dispose()
                cmdDocumentosAFirmar = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same walk as the signing variant, but each folder is queried for its deleted files, all
    ''' loaded into "Archivos".
    ''' </summary>
    Public Function DameEstructuraDocumentalArchivosEliminados(ByVal dbTrans As IDbTransaction, ByVal iIdEstructuraUltimaEntrega As Integer) As DataSet
        Dim cmdEstructuraVisada As IDbCommand
        Dim cmdDocumentosVisibles As IDbCommand
        Try
            'Recupera la estructura documental para los visados.
            Dim dsEstructura As New DataSet
            'Recupera el id de la última entrega visada.
            Dim idEstructuraUltimaEntregaVisada As Integer

            Dim iIndNiv0 As Integer

            idEstructuraUltimaEntregaVisada = iIdEstructuraUltimaEntrega
            Dim dTableHijas As DataTable = dTableDameIdsCarpetasHijasDosNiveles(dbTrans, idEstructuraUltimaEntregaVisada)
            If dTableHijas.Rows.Count > 0 Then

                For iIndNiv0 = 0 To dTableHijas.Rows.Count - 1
                    'recuperamos los archivos que son hijos.
                    If Not dTableHijas.Rows(iIndNiv0).Item("id_documentacion") Is DBNull.Value OrElse dTableHijas.Rows(iIndNiv0).Item("id_documentacion") Is DBNull.Value Then

                        ' The check above passes every row, so deleted files are read for each
                        ' descendant.
                        cmdDocumentosVisibles = ConsultasEstructuras.dbCmdSelectArchivosEliminadosDeEstructuraPadre(CType(dTableHijas.Rows(iIndNiv0)("id_Estructura"), Integer))
                        If Not dbTrans Is Nothing Then cmdDocumentosVisibles.Transaction = dbTrans
                        Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosVisibles, dsEstructura, "Archivos")

                    End If
                Next
            Else

                ' With no descendants, the deleted-file query runs for parent id 0.
                cmdDocumentosVisibles = ConsultasEstructuras.dbCmdSelectArchivosEliminadosDeEstructuraPadre(0)
                If Not dbTrans Is Nothing Then cmdDocumentosVisibles.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosVisibles, dsEstructura, "Archivos")

            End If

            Return dsEstructura
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        Finally
            If Not cmdEstructuraVisada Is Nothing Then
                cmdEstructuraVisada.Dispose()
                cmdEstructuraVisada = Nothing
            End If
            If Not cmdDocumentosVisibles Is Nothing Then
                cmdDocumentosVisibles.Dispose()
                cmdDocumentosVisibles = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Answers whether the last delivery awaiting visa has at least one file in a visible folder.
    ''' It uses the same hidden-type list as the visa method but has no index-folder branch, so
    ''' hidden folders, the index folder included, never count.
    ''' </summary>
    Public Function bDimeSiHayEstructuraDocumentalAVisar(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim cmdEstructuraVisada As IDbCommand
        Dim cmdDocumentosVisibles As IDbCommand
        Try
            'Recupera la estructura documental para los visados.
            Dim dsEstructura As New DataSet
            'Recupera el id de la última entrega visada.
            Dim idEstructuraUltimaEntregaVisada As Integer
            Dim iIndNiv0 As Integer
            Dim sTiposDocumentacionNoVisable As String
            Dim sIdDocDeCarpetaIndice As String
            Dim sArrTiposDocumentacionNoVisable() As String
            Dim bResultado As Boolean
            ' Niveles de protección para documentación no visible.

            sTiposDocumentacionNoVisable = System.Configuration.ConfigurationSettings.AppSettings.Get("TiposDocumentacionNoVisable")
            sIdDocDeCarpetaIndice = System.Configuration.ConfigurationSettings.AppSettings.Get("IdDocumentacionDeCarpetaDeIndice")


            If sTiposDocumentacionNoVisable <> "" Then
                sArrTiposDocumentacionNoVisable = sTiposDocumentacionNoVisable.Split(",")
            Else
                sArrTiposDocumentacionNoVisable = New String() {""}
            End If

            ' The delivery is always looked up here; this method takes no delivery id.
            cmdEstructuraVisada = ConsultasEstructuras.dbCmdSelectIdEstructuraUltimaEntregaAVisar(iIdExpediente, iIdDocumento)
            If Not dbTrans Is Nothing Then cmdEstructuraVisada.Transaction = dbTrans
            idEstructuraUltimaEntregaVisada = CType(Database.Item("DBCentral").GetScalarFromQuery(cmdEstructuraVisada), Integer)

            'realizamos consulta anterior que recupera el padre inicial para recuperar los archivos.
            Dim dTableHijas As DataTable = dTableDameIdsCarpetasHijasDosNiveles(dbTrans, idEstructuraUltimaEntregaVisada)
            If dTableHijas.Rows.Count > 0 Then

                For iIndNiv0 = 0 To dTableHijas.Rows.Count - 1
                    'recuperamos los archivos que son hijos.
                    If Not (dTableHijas.Rows(iIndNiv0).Item("id_documentacion") Is DBNull.Value OrElse Array.IndexOf(sArrTiposDocumentacionNoVisable, dTableHijas.Rows(iIndNiv0).Item("id_documentacion").ToString) >= 0) OrElse dTableHijas.Rows(iIndNiv0).Item("id_documentacion") Is DBNull.Value Then
                        ' Uses the single-argument file query, not the overload with True used by
                        ' the visa method.
                        cmdDocumentosVisibles = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(CType(dTableHijas.Rows(iIndNiv0)("id_Estructura"), Integer))
                        If Not dbTrans Is Nothing Then cmdDocumentosVisibles.Transaction = dbTrans
                        Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosVisibles, dsEstructura, "Archivos")

                        ' "Archivos" grows across iterations, so this becomes true once any folder
                        ' checked so far has files, and Exit For skips the remaining queries.
                        ' Example: if the first two visible folders are empty and the third has a
                        ' file, three queries run and the result is True.
                        If dsEstructura.Tables("Archivos").Rows.Count > 0 Then
                            bResultado = True
                            Exit For
                        End If
                    End If
                Next
            Else
                ' With no descendants, the query still runs, but bResultado stays False whatever
                ' it loads.
                cmdDocumentosVisibles = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuraPadre(0)
                If Not dbTrans Is Nothing Then cmdDocumentosVisibles.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosVisibles, dsEstructura, "Archivos")
            End If


            ' False unless a visible folder with files was found, since bResultado starts as
            ' False.
            Return bResultado

        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        Finally
            If Not cmdEstructuraVisada Is Nothing Then
                cmdEstructuraVisada.Dispose()
                cmdEstructuraVisada = Nothing
            End If

            If Not cmdDocumentosVisibles Is Nothing Then
                cmdDocumentosVisibles.Dispose()
                cmdDocumentosVisibles = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Forwards with Nothing as the first argument and True as the last.
    ''' </summary>
    Public Function DameEstructuraDocumental(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Return DameEstructuraDocumental(Nothing, iIdExpediente, iIdDocumento, True)
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            'Se salva el error en el fichero log.
            LogServer.SaveErrorInLogFile(ex)
            'Se lanza excepcion.
            Throw New LogSavedException
        Finally

        End Try
    End Function

#End Region

End Class

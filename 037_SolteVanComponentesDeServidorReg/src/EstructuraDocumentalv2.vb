' Reads the digitally signed files of presented and visado documents, repairs stored file names
' and titles, and builds the folder-and-file DataSets returned to web callers. The signature
' lookups share one pattern. A ConsultasEstructuras query fills a table named
' DocsConCertificadosParaComprobar. Rows that repeat the last kept serial number within one
' expediente are dropped, as are rows whose id_documentacion is in the folders-without-seal table,
' and then the table is accepted and keyed. Every method logs unexpected exceptions through
' SaveErrorInLogFile and throws a new LogSavedException, while an incoming LogSavedException is
' rethrown without logging again. Database work goes through the DBCentral connection, and
' structure reads go through m_oEstructuraDocBBDD.
#Region " Imports "

Imports System.Data.OleDb
Imports IoC = System.IO
Imports Generic
Imports Generic.Log.Server
Imports Generic.FileUtilities
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Utilities
Imports Generic.Resources
Imports Generic.Reports
Imports Generic.Databases

Imports ZipForge
Imports iTextSharp.text.pdf
Imports System.IO
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.BackOffice
Imports Generic.Log
Imports Generic.Log.Common

#End Region

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region "Atributos privados"
#End Region

    ''' <summary>
    ''' Works in one of two modes chosen by its arguments. When both ids differ from -1 it queries
    ''' one expediente and document for a delivery; otherwise, when the date is not Date.MinValue,
    ''' it queries from that date onward. The rows come back in table
    ''' DocsConCertificadosParaComprobar, keyed on id_objeto_unico_workflow plus numeroserie.
    ''' </summary>
    Public Function dSetFirmasDigitalesEnDocumentosPresentados(ByVal dtFechaInicialComprobacion As Date, _
                                                               ByVal iIdExpediente As Integer, _
                                                               ByVal iIdDocumento As Integer, _
                                                               ByVal sEntrega As String) As DataSet
        Dim values() As Object = Nothing
        Dim cmd As IDbCommand = Nothing
        Dim dSetNumeroSerie As New DataSet
        Dim sNSerieAnterior As String
        Dim iIdentObjUnicoWorkflowAnterior As Integer
        Dim dRowAnterior As DataRow
        Dim dtCarpetasSinSello As DataTable
        Try

            ' Comparamos si nos han pasado los parámetros necesarios, iIdExpediente e iIdDocumento.
            If (iIdExpediente <> -1) And _
               (iIdDocumento <> -1) Then
                ' An empty delivery means the latest one: BuscarUltimaEntrega fills values and
                ' element 1 is taken as the delivery, so that call must leave at least two
                ' elements in the array.
                If sEntrega = "" Then
                    BuscarUltimaEntrega(iIdExpediente, iIdDocumento, values)
                    sEntrega = values(1)
                End If

                ' Se deberá crear una consulta que seleccione todos aquellos documentos que han 
                ' sido presentados (entrada) que han sido procesados y  cuya firma no haya sido 
                ' comprobada todavia, tanto por el procedimiento automático como por el manual.
                ' Esto muy seguramente podria llegar a ser una consulta muy costosa si hubiera
                ' muchos documentos en estas circunstancias.
                cmd = ConsultasEstructuras.dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados(iIdExpediente, _
                                                                                                              iIdDocumento, _
                                                                                                              sEntrega)

                Database.Item("DBCentral").GetDataSetFromQuery(cmd, dSetNumeroSerie, "DocsConCertificadosParaComprobar")
                ' Setting the date to Nothing gives Date.MinValue, which makes the date test below
                ' false, so the ids mode wins when both kinds of argument are supplied and only
                ' one query ever runs.
                dtFechaInicialComprobacion = Nothing
            End If

            ' Compruebo si me han pasado la fecha por la cual deben de buscar documentos 
            ' presentados que  tengan firma digital y que no hayan sido comprobados.
            If Not dtFechaInicialComprobacion.Equals(Date.MinValue) Then
                cmd = ConsultasEstructuras.dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados(dtFechaInicialComprobacion)

                ' Esta llamada añade al dataset de los documentos con firma digital las firmas de 
                ' los documentos que anteriormente no habían sido añadidos y que ya deberian de 
                ' poder verificarse.
                Database.Item("DBCentral").GetDataSetFromQuery(cmd, dSetNumeroSerie, "DocsConCertificadosParaComprobar")
                ' The duplicate test below compares against iIdExpediente, so in date mode it
                ' starts from 0 instead of the -1 passed in, while in ids mode it starts from the
                ' requested expediente.
                iIdExpediente = 0
            End If

            ' Every row leaves this loop with a FechaComprobacion. Rows with a negative
            ' id_objeto_unico_workflow are overwritten with the current time even when they
            ' already had a date, and the other rows get it only when the column is null.
            For Each dRowAnterior In dSetNumeroSerie.Tables("DocsConCertificadosParaComprobar").Rows
                If dRowAnterior("id_objeto_unico_workflow") < 0 Then
                    dRowAnterior("FechaComprobacion") = Now
                End If

                If dRowAnterior("FechaComprobacion") Is DBNull.Value Then dRowAnterior("FechaComprobacion") = Now
            Next

            ' Lo necesito para verificar si se ha procesado de forma manual o no.
            iIdentObjUnicoWorkflowAnterior = 0
            sNSerieAnterior = ""
            ' This table is the exclusion list: any row whose id_documentacion appears in it is
            ' dropped in the loop below.
            dtCarpetasSinSello = dTableCarpetasSinSello()

            ' When TORNERA is true, the rows of the second folders query are appended, widening
            ' the exclusion list.
            If TORNERA Then
                AppendRowsToDataTable(dtCarpetasSinSello, dTableCarpetasSinSelloSiNoFirmaColegiado())
            End If

            ' Duplicates are detected only against the last kept row, so the query's ordering
            ' matters. With serials A, A, B, A in the same expediente, the second row is dropped
            ' but the fourth is kept, because by then the last kept serial is B.
            For Each dRowAnterior In dSetNumeroSerie.Tables("DocsConCertificadosParaComprobar").Rows
                If (dRowAnterior("numeroserie") = sNSerieAnterior And iIdExpediente = dRowAnterior("id_expediente")) Or _
                   (dtCarpetasSinSello.Select("id_documentacion = " & dRowAnterior("id_documentacion")).Length > 0) Then
                    dRowAnterior.Delete()
                End If
                ' Reading a deleted row's current values throws, so the tracking variables are
                ' updated only from surviving rows, and a dropped row never becomes the comparison
                ' baseline.
                If dRowAnterior.RowState <> DataRowState.Deleted Then
                    iIdentObjUnicoWorkflowAnterior = dRowAnterior("id_objeto_unico_workflow")
                    iIdExpediente = dRowAnterior("id_expediente")
                    sNSerieAnterior = dRowAnterior("numeroserie")
                End If
            Next

            ' AcceptChanges physically removes the rows marked deleted before the key is set.
            ' Assigning the key throws if two remaining rows still share both
            ' id_objeto_unico_workflow and numeroserie.
            dSetNumeroSerie.Tables("DocsConCertificadosParaComprobar").AcceptChanges()
            dSetNumeroSerie.Tables("DocsConCertificadosParaComprobar").PrimaryKey = New DataColumn() {dSetNumeroSerie.Tables("DocsConCertificadosParaComprobar").Columns("id_objeto_unico_workflow"), _
                                                                                                      dSetNumeroSerie.Tables("DocsConCertificadosParaComprobar").Columns("numeroserie")}

            dSetNumeroSerie.AcceptChanges()
            Return dSetNumeroSerie

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            ' Return has already captured the reference, so clearing the local here does not
            ' affect what the caller receives.
            dSetNumeroSerie = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same ids mode as the lookup above, narrowed to one serial number, but the rows come back
    ''' exactly as queried. There is no date mode, no FechaComprobacion fill-in, no exclusion or
    ''' duplicate removal and no primary key. When either id is -1 no query runs, and the returned
    ''' DataSet has no tables.
    ''' </summary>
    Public Function dSetArchivosFirmasDigitalesEnDocumentosPresentadosConNumerodeSerie(ByVal iIdExpediente As Integer, _
                                                                       ByVal iIdDocumento As Integer, _
                                                                       ByVal sEntrega As String, _
                                                                       ByVal sNumeroSerie As String) As DataSet
        Dim values() As Object = Nothing
        Dim cmd As IDbCommand = Nothing
        Dim dSetNumeroSerie As New DataSet
        Dim iIdentObjUnicoWorkflowAnterior As Integer
        Dim dRowAnterior As DataRow
        Dim dTableCarpetasSinSello As DataTable
        Try

            ' Comparamos si nos han pasado los parámetros necesarios, iIdExpediente e iIdDocumento.
            If (iIdExpediente <> -1) And _
               (iIdDocumento <> -1) Then
                If sEntrega = "" Then
                    BuscarUltimaEntrega(iIdExpediente, iIdDocumento, values)
                    sEntrega = values(1)
                End If

                ' Se deberá crear una consulta que seleccione todos aquellos documentos que han 
                ' sido presentados (entrada) que han sido procesados y  cuya firma no haya sido 
                ' comprobada todavia, tanto por el procedimiento automático como por el manual.
                ' Esto muy seguramente podria llegar a ser una consulta muy costosa si hubiera
                ' muchos documentos en estas circunstancias.
                cmd = ConsultasEstructuras.dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosPresentados(iIdExpediente, _
                                                                                                              iIdDocumento, _
                                                                                                              sEntrega, _
                                                                                                              sNumeroSerie)

                Database.Item("DBCentral").GetDataSetFromQuery(cmd, dSetNumeroSerie, "DocsConCertificadosParaComprobar")

            End If

            Return dSetNumeroSerie

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            dSetNumeroSerie = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Visado counterpart with two exclusive modes. A start date other than Date.MinValue queries
    ''' between the two dates with an empty serial filter; otherwise a non-empty sFiltroNumeroSerie
    ''' queries by serial with both dates passed as Nothing. Callers must supply one of them,
    ''' because the processing after the queries expects the table to exist.
    ''' </summary>
    Public Function dSetFirmasDigitalesEnDocumentosVisados(ByVal dtFechaInicialEntrada As Date, _
                                                           ByVal dtFechafinalEntrada As Date, _
                                                           Optional ByVal sFiltroNumeroSerie As String = "") As DataSet
        Dim cmd As IDbCommand = Nothing
        Dim dSetNumeroSerie As New DataSet
        Dim sNSerieAnterior As String
        Dim iIdentObjUnicoWorkflowAnterior As Integer
        Dim dRowAnterior As DataRow
        Dim dtCarpetasSinSello As DataTable
        Dim iIdExpedienteAnterior As Integer
        Try
            If Not dtFechaInicialEntrada.Equals(Date.MinValue) Then
                ' Se deberá crear una consulta que seleccione todos aquellos documentos que han sido
                ' Visados entre esa fecha y el presente y cuya firma electrónica sea Positiva, osea
                ' los Válidos
                ' Esto muy seguramente podra llegar a ser una consulta muy costosa si hubiera
                ' muchos documentos en estas circunstancias.
                cmd = ConsultasEstructuras.dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosVisados(dtFechaInicialEntrada, _
                                                                                                           dtFechafinalEntrada, _
                                                                                                           "")
                Database.Item("DBCentral").GetDataSetFromQuery(cmd, dSetNumeroSerie, "DocsConCertificadosParaComprobar")
                ' Nothing compares equal to an empty string in Visual Basic, so clearing the
                ' filter makes the serial branch below skip and the date mode wins.
                sFiltroNumeroSerie = Nothing
            End If

            If sFiltroNumeroSerie <> "" Then
                cmd = ConsultasEstructuras.dbCmdSelectNumerosDeSerieEnFirmasDeArchivosDeDocumentosVisados(Nothing, _
                                                                                                           Nothing, _
                                                                                                           sFiltroNumeroSerie)
                Database.Item("DBCentral").GetDataSetFromQuery(cmd, dSetNumeroSerie, "DocsConCertificadosParaComprobar")
            End If

            ' Lo necesito para verificar si se ha procesado de forma manual o no.
            iIdentObjUnicoWorkflowAnterior = 0
            sNSerieAnterior = ""
            ' TORNERA is not consulted in this variant, so only the basic folders-without-seal
            ' list excludes rows.
            dtCarpetasSinSello = dTableCarpetasSinSello()

            For Each dRowAnterior In dSetNumeroSerie.Tables("DocsConCertificadosParaComprobar").Rows
                ' Same consecutive-duplicate rule as for presented documents, tracked in
                ' iIdExpedienteAnterior. That variable starts at its default of 0, so the first
                ' row is compared against expediente 0 and an empty serial.
                If (dRowAnterior("numeroserie") = sNSerieAnterior And iIdExpedienteAnterior = dRowAnterior("id_expediente")) Or _
                   (dtCarpetasSinSello.Select("id_documentacion = " & dRowAnterior("id_documentacion")).Length > 0) Then
                    dRowAnterior.Delete()
                End If
                If dRowAnterior.RowState <> DataRowState.Deleted Then
                    iIdentObjUnicoWorkflowAnterior = dRowAnterior("id_objeto_unico_workflow")
                    iIdExpedienteAnterior = dRowAnterior("id_expediente")
                    sNSerieAnterior = dRowAnterior("numeroserie")
                End If
            Next

            dSetNumeroSerie.Tables("DocsConCertificadosParaComprobar").AcceptChanges()
            dSetNumeroSerie.Tables("DocsConCertificadosParaComprobar").PrimaryKey = New DataColumn() {dSetNumeroSerie.Tables("DocsConCertificadosParaComprobar").Columns("id_objeto_unico_workflow"), _
                                                                                                      dSetNumeroSerie.Tables("DocsConCertificadosParaComprobar").Columns("numeroserie")}

            dSetNumeroSerie.AcceptChanges()
            Return dSetNumeroSerie

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            dSetNumeroSerie = Nothing
        End Try
    End Function


    '''' <summary>
    '''' Función que devuelve un DataSet con los documentos que ha sido presentados, han sido 
    '''' procesados y no han sido verificados, por lo tanto a los parámetros de entrada se le debe de pasar:
    '''' - Identificador de expediente, Identificador de documento que no debe de ser un 0 luego
    ''''   de revisar los tipos documentales que se puedan presentar.
    '''' </summary>
    '''' <param name="iIdExpediente">Identificador de Expediente.</param>
    '''' <param name="iIdDocumento">Identificador de Documento.</param>
    '''' <returns></returns>
    '''' <remarks></remarks>
    Public Function dSetFirmasDigitalesEnDocumentosPresentados(ByVal iIdExpediente As Integer, _
                                                               ByVal iIdDocumento As Integer) As DataSet
        Try
            ' Passing Nothing as the date gives Date.MinValue, so only the ids mode of the main
            ' overload runs, and the empty delivery makes it look up the latest one.
            dSetFirmasDigitalesEnDocumentosPresentados = dSetFirmasDigitalesEnDocumentosPresentados(Nothing, _
                                                                                                     iIdExpediente, _
                                                                                                     iIdDocumento, _
                                                                                                     "")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Date-only entry point: -1 for both ids skips the ids mode, so rows are read from the given
    ''' date onward.
    ''' </summary>
    Public Function dSetFirmasDigitalesEnDocumentosPresentados(ByVal dtFechaInicialComprobacion As Date) As DataSet
        Try
            dSetFirmasDigitalesEnDocumentosPresentados = dSetFirmasDigitalesEnDocumentosPresentados(dtFechaInicialComprobacion, _
                                                                                                     -1, _
                                                                                                     -1, _
                                                                                                     "")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the CarpetasSinSello table that the signature lookups use as their exclusion list.
    ''' They filter it on id_documentacion, so the query must yield that column.
    ''' </summary>
    Private Function dTableCarpetasSinSello() As DataTable
        Dim cmd As IDbCommand
        Dim dSet As New DataSet

        Try
            cmd = ConsultasEstructuras.dbCmdSelectCarpetasDocumentacionSinSello()
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, dSet, "CarpetasSinSello")

            Return dSet.Tables("CarpetasSinSello")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same shape as dTableCarpetasSinSello but built from the second query. The
    ''' presented-documents lookup appends its rows to the first list when TORNERA is true.
    ''' </summary>
    Private Function dTableCarpetasSinSelloSiNoFirmaColegiado() As DataTable
        Dim cmd As IDbCommand
        Dim dSet As New DataSet

        Try
            cmd = ConsultasEstructuras.dbCmdSelectCarpetasDocumentacionSinSelloSiNoFirmaColegiado()
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, dSet, "CarpetasSinSello")

            Return dSet.Tables("CarpetasSinSello")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Formatea el título del documento, si éste proviene de un trámite de rexistro
    ''' </summary>
    ''' <param name="dTableDocumentos">Tabla con los documentos</param>
    ''' <remarks>
    ''' Llamada desde: DamePresentacionesCarpeta
    ''' </remarks>
    Friend Sub FormateaTituloDocumentoSegunTipoTramite(ByRef dTableDocumentos As DataTable)
        Dim drDocumento As DataRow

        Try
            For Each drDocumento In dTableDocumentos.Rows
                ' Only rows of the rexistro tramite type get the suffix. Each of the columns
                ' documento, titulo_documento and titulo that exists is extended, so a title Plano
                ' becomes Plano (Rex). Calling this twice on the same table appends the suffix
                ' twice.
                If (drDocumento("id_visado_tramite") = tiposTramite.rexistro) Then
                    If dTableDocumentos.Columns.Contains("documento") Then drDocumento("documento") = drDocumento("documento") & " (Rex)"
                    If dTableDocumentos.Columns.Contains("titulo_documento") Then drDocumento("titulo_documento") = drDocumento("titulo_documento") & " (Rex)"
                    If dTableDocumentos.Columns.Contains("titulo") Then
                        ' The titulo column may arrive read-only, so the flag is cleared before
                        ' writing, and the column stays writable after the method returns.
                        dTableDocumentos.Columns("titulo").ReadOnly = False
                        drDocumento("titulo") = drDocumento("titulo") & " (Rex)"
                    End If
                End If
            Next
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Metodo para comprobar el titulo de la tabla estructuras
    ''' e intentar modificarlo para que se pueda visualizar
    ''' </summary>
    ''' <param name="dbtrans"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    Public Function CompruebaTituloRutasEstructuras(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Try
            Dim MyDataRow As DataRow
            Dim sRuta As String
            Dim sRutaNew As String
            Dim sRutaEstructura, sRutaEstructuraNueva As String
            Dim cmd As IDbCommand
            Dim sTituloEstructura As String
            Dim iID As Integer
            Dim IDataReader As System.Data.IDataReader = Nothing
            Dim ssCadena, sCadenaNueva As String
            Dim dsRutas As New DataSet
            Dim nNumCadena As Integer
            Dim sCadenaFinal As String
            Dim bCadenaEncontrada As Boolean
            Dim iNumeroDocumentosReparados As Integer

            iNumeroDocumentosReparados = 0

            Dim sEntrega As String
            ' The latest delivery id selects which structures are read. The files come back in
            ' table archivos, whose ruta, Id_Archivo and titulo columns are used below.
            sEntrega = BuscarIdUltimaEntrega(Nothing, iIdExpediente, iIdDocumento)

            dsRutas = Me.m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdDocumento, sEntrega, True, False, False, False, 2, True)

            For Each MyDataRow In dsRutas.Tables("archivos").Rows
                sTituloEstructura = IoC.Path.GetFileName(MyDataRow("ruta"))
                bCadenaEncontrada = False
                ' A file name needs repair when its upper-cased form contains one of the vowels A,
                ' E, I, O or U followed by ´.
                If sTituloEstructura.ToString.ToUpper.Contains("O´") Or sTituloEstructura.ToString.ToUpper.Contains("I´") Or sTituloEstructura.ToString.ToUpper.Contains("A´") Or sTituloEstructura.ToString.ToUpper.Contains("E´") Or sTituloEstructura.ToString.ToUpper.Contains("U´") Then
                    ' sRutaEstructura is the stored relative path with the file name removed, and
                    ' sRuta is that same folder under the base returned by
                    ' DameRutaBaseEstructuraDocumental.
                    sRutaEstructura = MyDataRow("ruta").Replace(IoC.Path.GetFileName(sTituloEstructura), "")
                    sRuta = IoC.Path.Combine(DameRutaBaseEstructuraDocumental, sRutaEstructura)
                    ' The repaired name is the whole file name upper-cased, with ´ dropped after
                    ' each vowel, so Plano_A´rea.pdf becomes PLANO_AREA.PDF.
                    sRutaEstructuraNueva = sTituloEstructura.ToUpper.Replace("O´", "O")
                    sRutaEstructuraNueva = sRutaEstructuraNueva.ToUpper.Replace("I´", "I")
                    sRutaEstructuraNueva = sRutaEstructuraNueva.ToUpper.Replace("A´", "A")
                    sRutaEstructuraNueva = sRutaEstructuraNueva.ToUpper.Replace("E´", "E")
                    sRutaEstructuraNueva = sRutaEstructuraNueva.ToUpper.Replace("U´", "U")
                    sRutaNew = IoC.Path.Combine(sRutaEstructura, sRutaEstructuraNueva)

                    ' Nothing is renamed if a file with the repaired name already exists under the
                    ' base path.
                    If Not IoC.File.Exists(IoC.Path.Combine(DameRutaBaseEstructuraDocumental, sRutaNew)) Then

                        ' Each file in the folder has its characters with Asc code 180 removed. A
                        ' file is renamed only when that stripped name equals the repaired name
                        ' ignoring case and no file with the stripped name already exists.
                        For Each sTitulo As String In IoC.Directory.GetFiles(sRuta)
                            ssCadena = sTitulo.Replace(sRuta, "")
                            sCadenaFinal = ""
                            For nNumCadena = 0 To ssCadena.Length - 1
                                sCadenaNueva = ssCadena.Substring(nNumCadena, 1)
                                If Asc(sCadenaNueva) = 180 Then
                                    sCadenaNueva = ""
                                    bCadenaEncontrada = True
                                End If
                                sCadenaFinal = sCadenaFinal & sCadenaNueva
                            Next
                            If bCadenaEncontrada AndAlso Not IoC.File.Exists(IoC.Path.Combine(sRuta, sCadenaFinal)) AndAlso sCadenaFinal.ToUpper = sRutaEstructuraNueva.ToUpper Then
                                ' The file is renamed on disk before the database updates. Those
                                ' updates run on dbtrans, but rolling that transaction back leaves
                                ' the file under its new name.
                                Rename(sTitulo, IoC.Path.Combine(sRuta, sRutaEstructuraNueva))

                                ' The archive's stored path is set to the relative repaired path.
                                ' The owning structure, found through DameIdEstructuraDeArchivo,
                                ' gets the repaired name as its title.
                                cmd = ConsultasEstructuras.dbCmdUpdateRutaArchivo(MyDataRow("Id_Archivo"), sRutaNew)
                                cmd.Transaction = dbtrans
                                Database.Item("DBCentral").ExecuteQuery(cmd)

                                cmd = ConsultasEstructuras.dbCmdUpdateTituloEstructura(DameIdEstructuraDeArchivo(Nothing, MyDataRow("Id_Archivo")), sRutaEstructuraNueva)
                                cmd.Transaction = dbtrans
                                Database.Item("DBCentral").ExecuteQuery(cmd)

                                ' Only the first matching file per archive row is renamed and
                                ' counted, so the returned number is how many rows had a file
                                ' renamed. Title-only repairs below are not counted.
                                iNumeroDocumentosReparados = iNumeroDocumentosReparados + 1
                                Exit For
                            End If

                        Next
                    End If
                End If

                ' Any failure in this title repair is swallowed, so one bad row does not stop the
                ' remaining rows or lose the rename count.
                Try
                    ' The titulo value is the one loaded before any rename in this pass. When both
                    ' repairs apply to a row, this update writes the old title, with &amp;
                    ' replaced, over the title set at 433.
                    If MyDataRow("titulo").ToString.Contains("&amp;") Then
                        ' Each &amp; becomes a single space, so A &amp; B is stored as A   B with
                        ' three spaces.
                        cmd = ConsultasEstructuras.dbCmdUpdateTituloEstructura(DameIdEstructuraDeArchivo(Nothing, MyDataRow("Id_Archivo")), MyDataRow("titulo").ToString.Replace("&amp;", " "))
                        cmd.Transaction = dbtrans
                        Database.Item("DBCentral").ExecuteQuery(cmd)
                    End If
                Catch ex As Exception
                End Try
            Next

            Return iNumeroDocumentosReparados
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' C2 Devuelve un DataSet con la estructura de carpetas/archivos y los archivos 
    ''' que hay bajo la carpeta raíz indicada
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function WebCeDameEstructuras(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraPadre As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte) As DataSet
        Dim dsEstructura As New DataSet
        Dim dtDatos As New DataTable
        Dim bError As Boolean = Nothing
        Dim oDoc As New Documento
        Dim dsAux As DataSet
        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)

            dtDatos = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            ' The structure check runs only when bError is still False after the trabajo check.
            ' The same flag then gates the structure read, so a failed check yields a DataSet
            ' holding only the message table.
            oDoc.WebCeComprobacionesSelectTrabajo(dtDatos, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If bError = False Then
                WebCeComprobacionesSelectEstructura(dtDatos, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructuraPadre, False)
            End If

            If bError = False Then
                '-Obtenemos la estructura de carpetas y la lista de archivos-
                dsEstructura = Me.m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, iIdEstructuraPadre, True, False, False, False, 2, True)
            End If
        Catch exLog As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dtDatos, exLog.Message)
            Throw exLog
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dtDatos, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            '-Devolvemos el mensaje de error-
            dsEstructura.Tables.Add(dtDatos.Copy())
            '-lo liberamos de memoria-
            dsAux = Nothing
        End Try
        Return dsEstructura
    End Function

    Public Function WebCeDameEstructurasArchivos(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraPadre As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte) As DataSet
        Dim dsEstructura As New DataSet
        Dim dtDatos As New DataTable
        Dim bError As Boolean = Nothing
        Dim oDoc As New Documento
        Dim dsAux As DataSet
        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)

            dtDatos = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            oDoc.WebCeComprobacionesSelectTrabajo(dtDatos, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            ' The structure check runs even after a failed trabajo check; only the final bError
            ' decides whether the files are read.
            WebCeComprobacionesSelectEstructura(dtDatos, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructuraPadre, False)

            If Not bError Then
                ' Passing Nothing for the affected-folders table makes the preparation read the
                ' folders under the requested parent.
                dsEstructura = WebCePreparadSetEstructurasArchivos(iIdExpediente, iIdTrabajo, iIdEstructuraPadre, Nothing)
            End If
        Catch exLog As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dtDatos, exLog.Message)
            Throw exLog
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dtDatos, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            '-Devolvemos el mensaje de error-
            dsEstructura.Tables.Add(dtDatos.Copy())
            '-lo liberamos de memoria-
            dsAux = Nothing
        End Try
        Return dsEstructura
    End Function

    Friend Function WebCeCompruebaSiHayArchivos(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer) As Boolean
        Try
            Return Me.m_oEstructuraDocBBDD.WebCeCompruebaHayArchivos(iIdExpediente, iIdTrabajo, "", Nothing)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the file read with its EstructurasDocumentales table replaced by a Carpetas table.
    ''' The source of the folders depends on dTableEstructurasCarpetasAfectadas. Nothing reads the
    ''' folders under the given parent. A non-empty table reads the folders under each row's
    ''' id_estructura_Padre and merges them. An empty table rereads from parent 0 and keeps rows
    ''' whose id_tipo_estructura is not 4.
    ''' </summary>
    Private Function WebCePreparadSetEstructurasArchivos(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraPadreMostrarArchivos As Integer, ByVal dTableEstructurasCarpetasAfectadas As DataTable) As DataSet
        Dim dTable As DataTable = Nothing
        Dim dsEstructura As New DataSet
        Dim dsAux As New DataSet
        Dim drEstructura As DataRow
        Try
            ' This read differs from the folder reads below in its fourth and seventh arguments.
            ' Its EstructurasDocumentales table is dropped at the end, so only its other tables
            ' reach the caller.
            dsEstructura = Me.m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, iIdEstructuraPadreMostrarArchivos, True, False, False, True, 2, True)

            If dTableEstructurasCarpetasAfectadas Is Nothing Then
                dsAux = Me.m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, iIdEstructuraPadreMostrarArchivos, False, False, False, False, 2, True)
                ' Renaming the table lets it be fetched as Carpetas, and Copy detaches it from
                ' dsAux so it can be added to the result later.
                dsAux.Tables("EstructurasDocumentales").TableName = "Carpetas"
                dTable = dsAux.Tables("Carpetas").Copy
            Else
                'Recorro todas las carpetas afectadas, para añadir las carpetas de cada estructura padre
                If dTableEstructurasCarpetasAfectadas.Rows.Count > 0 Then
                    ' A parent listed twice in the affected table is read twice, and its folders
                    ' are appended twice.
                    For Each drEstructura In dTableEstructurasCarpetasAfectadas.Rows
                        dsAux = Me.m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, drEstructura("id_estructura_Padre"), False, False, False, False, 2, True)
                        dsAux.Tables("EstructurasDocumentales").TableName = "Carpetas"
                        ' The first result is kept by reference rather than copied; the Copy
                        ' before the final Add detaches it from dsAux.
                        If dTable Is Nothing Then
                            'En la primera llamada a WebCeGetEstructurasDocumentales
                            dTable = dsAux.Tables("Carpetas")
                        Else
                            'A partir de la segunda llamada a WebCeGetEstructurasDocumentales
                            AppendRowsToDataTable(dTable, dsAux.Tables("Carpetas"))
                        End If
                    Next
                Else
                    ' This reread replaces the DataSet from the first query, so the result's other
                    ' tables come from the read at parent 0.
                    dsEstructura = Me.m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, 0, True, False, False, False, 2, True)
                    Dim dvCarpetas As DataView

                    dvCarpetas = New DataView(dsEstructura.Tables("EstructurasDocumentales"))
                    dvCarpetas.RowFilter = "id_tipo_estructura<>4"
                    dTable = New DataTable
                    dTable = dvCarpetas.ToTable.Copy
                    dTable.TableName = "Carpetas"
                End If
            End If

            ' Remove throws if EstructurasDocumentales is absent, so every branch relies on the
            ' structure reader returning that table name in dsEstructura.
            dsEstructura.Tables.Remove("EstructurasDocumentales")
            dsEstructura.Tables.Add(dTable.Copy)
            dsEstructura.AcceptChanges()

            Return dsEstructura
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dsAux = Nothing
        End Try
    End Function

End Class

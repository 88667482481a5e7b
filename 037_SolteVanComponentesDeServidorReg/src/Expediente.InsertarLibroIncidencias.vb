' Keeps the incidence-book record of an expediente in step with its participants, and renders that
' book as a PDF. InsertarLibroIncidencias and ActualizarLibroIncidencias read the same named
' tables of the given DataSet. Each table becomes one " | "-joined string of its NOMBRE values.
' These strings, plus the request motive, go to a Consultas command that runs on "DBCentral"
' inside the caller's transaction. GenerarArchivoLibroIncidencias writes the report XML to a
' temporary file, renders it through a configured template with OfficeReport and deletes the file
' again. All three share the error pattern: a LogSavedException passes through, and any other
' exception is logged once and replaced by a new LogSavedException.
#Region "Imports"

Imports System.Xml
Imports Generic
Imports Generic.Databases

#End Region 'Imports

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Constantes privadas."

#End Region 'Constantes privadas.

#Region "Métodos privados"

    ''' <summary>
    ''' Rewrites the participant lists and request motive of the existing book row identified by
    ''' iIdExpediente and iIdOrden. It runs in the caller's transaction and returns nothing.
    ''' </summary>
    Private Sub ActualizarLibroIncidencias(ByVal dbTrans As IDbTransaction, _
                                           ByVal iIdExpediente As Integer, _
                                           ByVal iIdOrden As Integer, _
                                           ByVal dSetDatos As DataSet, _
                                           ByVal sUsuario As String)

        Dim dbCmd As IDbCommand = Nothing
        Dim dRow As DataRow
        Dim sDirectoresEjecucion As String
        Dim sDirectoresObra As String
        Dim sConstructores As String
        Dim sPromotores As String
        Dim sCoordinadoresSS As String
        Dim sProyectistas As String
        Dim sMotivoSol As String
        Dim sCoordinadoresProyecto As String
        Dim sAutores As String

        Try

            ' With no DataSet the method does nothing: no command is built or executed and no
            ' error is raised.
            If Not dSetDatos Is Nothing Then

                ' These six lists start empty, so a missing or empty table yields "" for its
                ' column rather than an unassigned string.
                sPromotores = ""
                sDirectoresObra = ""
                sDirectoresEjecucion = ""
                sConstructores = ""
                sCoordinadoresSS = ""
                sProyectistas = ""

                ' Each participant table is folded into one string: rows named "A", "B" and "C"
                ' give "A | B | C", a single row gives just "A", and a missing or empty table
                ' skips the loop entirely.
                If Not dSetDatos.Tables("Promotores") Is Nothing AndAlso dSetDatos.Tables("Promotores").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("Promotores").Rows
                        ' The first-row flag puts the separator only between names, never before
                        ' the first or after the last.
                        If bPrimeraIt Then
                            sPromotores = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sPromotores = sPromotores & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If
                If Not dSetDatos.Tables("DirectoresObra") Is Nothing AndAlso dSetDatos.Tables("DirectoresObra").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("DirectoresObra").Rows
                        If bPrimeraIt Then
                            sDirectoresObra = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sDirectoresObra = sDirectoresObra & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If
                If Not dSetDatos.Tables("DirectoresEjecucion") Is Nothing AndAlso dSetDatos.Tables("DirectoresEjecucion").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("DirectoresEjecucion").Rows
                        If bPrimeraIt Then
                            sDirectoresEjecucion = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sDirectoresEjecucion = sDirectoresEjecucion & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If
                If Not dSetDatos.Tables("Constructores") Is Nothing AndAlso dSetDatos.Tables("Constructores").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("Constructores").Rows
                        If bPrimeraIt Then
                            sConstructores = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sConstructores = sConstructores & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If
                If Not dSetDatos.Tables("CoordinadoresSS") Is Nothing AndAlso dSetDatos.Tables("CoordinadoresSS").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("CoordinadoresSS").Rows
                        If bPrimeraIt Then
                            sCoordinadoresSS = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sCoordinadoresSS = sCoordinadoresSS & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If
                If Not dSetDatos.Tables("Proyectistas") Is Nothing AndAlso dSetDatos.Tables("Proyectistas").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("Proyectistas").Rows
                        If bPrimeraIt Then
                            sProyectistas = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sProyectistas = sProyectistas & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If

                ' Coordinators come from table "CoordinadoresSSProyecto" and authors from
                ' "AutoresSSProyecto", so the table names do not match the variable names.
                If Not dSetDatos.Tables("CoordinadoresSSProyecto") Is Nothing AndAlso dSetDatos.Tables("CoordinadoresSSProyecto").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("CoordinadoresSSProyecto").Rows
                        If bPrimeraIt Then
                            sCoordinadoresProyecto = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sCoordinadoresProyecto = sCoordinadoresProyecto & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If

                If Not dSetDatos.Tables("AutoresSSProyecto") Is Nothing AndAlso dSetDatos.Tables("AutoresSSProyecto").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("AutoresSSProyecto").Rows
                        If bPrimeraIt Then
                            sAutores = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sAutores = sAutores & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If

                ' A missing "DatosObra" table gives an empty motive. When the table exists it must
                ' hold at least one row, because Rows(0) throws otherwise, and the Catch below
                ' turns that into a LogSavedException.
                If dSetDatos.Tables("DatosObra") Is Nothing Then
                    sMotivoSol = ""
                Else
                    ' IIf evaluates both branches before choosing. A DBNull motive becomes "", and
                    ' any other value is converted to String on assignment.
                    sMotivoSol = IIf(dSetDatos.Tables("DatosObra").Rows(0).Item("Motivo_Solicitud") Is DBNull.Value, "", dSetDatos.Tables("DatosObra").Rows(0).Item("Motivo_Solicitud"))
                End If

                ' The argument order here (execution directors, constructors, works directors,
                ' promoters, ...) differs from the declaration order above. Because every list is
                ' a String, a swap would compile and silently store names in the wrong column, so
                ' the order must follow the Consultas signature.
                dbCmd = Consultas.dbCmdUpdatelibroIncidencias(iIdExpediente, iIdOrden, sDirectoresEjecucion, sConstructores, _
                                                              sDirectoresObra, sPromotores, sCoordinadoresSS, sProyectistas, sCoordinadoresProyecto, sAutores, sMotivoSol, New Object() {sUsuario})

                ' Binding the command to dbTrans makes the update commit or roll back together
                ' with the caller's other work; this method never commits.
                dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)

            End If

        Catch eEx As Log.LogSavedException
            ' An exception that was already logged further down is passed on unchanged, so it is
            ' not written to the log a second time.
            Throw eEx
        Catch ex As Exception
            ' Any other failure is logged here and replaced by LogSavedException, telling outer
            ' layers that logging has already happened.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' Only clears the local reference; the command is not used after this point.
            dbCmd = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Builds the report XML for the book, saves it to a uniquely named temporary file and renders
    ''' it with the configured template. It returns the resulting bytes, which may be Nothing or
    ''' empty; that case is logged, not raised.
    ''' </summary>
    Private Function GenerarArchivoLibroIncidencias(ByVal iIdExpediente As Integer, _
                                                    ByVal iIdDocumento As Integer, _
                                                    ByVal iIdOrden As Integer, _
                                                    ByVal dSetDatos As DataSet, _
                                                    ByVal bBorrador As Boolean) As Byte()

        ' The report generator is created before the Try, so the Finally can always release it.
        Dim oOfficeReport As New Generic.Reports.OfficeReport()
        Dim xDocDatos As XmlDocument
        Dim sPathXML As String = Nothing

        Try

            ' bBorrador is only forwarded to GetXmlDatosLibroIncidencias, which produces the XML
            ' text.
            Dim sXml As String = GetXmlDatosLibroIncidencias(iIdExpediente, iIdDocumento, iIdOrden, dSetDatos, bBorrador)
            ' The name combines the expediente id with the current tick count, so expediente 42
            ' gives "LibroIncidencias_42_<ticks>.xml" in the configured temporary directory.
            ' Repeated generations therefore do not reuse one file name.
            sPathXML = ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectorioTemporalGeneracionInformes") & _
                                            "\LibroIncidencias_" & iIdExpediente.ToString & "_" & DateTime.Now.Ticks.ToString & ".xml"

            xDocDatos = New XmlDocument
            ' Parsing first means malformed XML throws before any file is written. Save then
            ' writes the parsed document to the temporary path.
            xDocDatos.LoadXml(sXml)
            xDocDatos.Save(sPathXML)

            Dim sPathPlantilla As String = ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaPlantillaLibroIncidencias")
            ' The renderer reads the XML from disk, which is why the temporary file must exist
            ' before this call and can only be removed afterwards.
            Dim arBytesPdf As Byte() = oOfficeReport.oGetBytesInformeXslFo(sPathXML, sPathPlantilla)

            ' An empty result is logged with the file path, but the method still returns it, so
            ' callers must handle Nothing or a zero-length array themselves.
            If arBytesPdf Is Nothing OrElse arBytesPdf.Length = 0 Then
                Log.Server.LogServer.SaveErrorInLogFile("No se creó " & sPathXML & ". Contenido vacío o longitud cero tras generar pdf")
            End If

            Return arBytesPdf
        Catch eEx As Log.LogSavedException
            Throw eEx
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oOfficeReport = Nothing
            xDocDatos = Nothing
            ' Cleanup has its own Try so that a failed delete is only logged. It never replaces
            ' the returned bytes or the exception already in flight. sPathXML stays Nothing if
            ' building the XML failed, and then nothing is deleted.
            Try
                If Not sPathXML Is Nothing AndAlso System.IO.File.Exists(sPathXML) Then
                    System.IO.File.Delete(sPathXML)
                End If
            Catch exDel As Exception
                Log.Server.LogServer.SaveErrorInLogFile(exDel)
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Creates a new book row for the expediente and returns its sequence number, or -1 when no
    ''' DataSet is given. The participant lists are built exactly as in ActualizarLibroIncidencias,
    ''' and the insert runs in the caller's transaction.
    ''' </summary>
    Private Function InsertarLibroIncidencias(ByVal dbTrans As IDbTransaction, _
                                              ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer, _
                                              ByVal iNumOrdenLO As Integer, _
                                              ByVal iNumOrdenLOActivos As Integer, _
                                              ByVal sCodigoBase As String, _
                                              ByVal dSetDatos As DataSet, _
                                              ByVal iEstado As ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias, _
                                              ByVal iIdTipoFormato As Integer, _
                                              ByVal sUsuario As String) As Integer

        Dim dbCmd As IDbCommand = Nothing
        Dim dRow As DataRow
        Dim sDirectoresEjecucion As String
        Dim sDirectoresObra As String
        Dim sConstructores As String
        Dim sPromotores As String
        Dim sCoordinadoresSS As String
        Dim sProyectistas As String
        Dim sCoordinadoresProyecto As String
        Dim sAutores As String
        Dim sMotivoSol As String
        Dim iNumseq As Integer
        Dim iNumOrdenAnual As Integer

        Try

            ' Without a DataSet no sequence is taken and no row is written; the -1 below signals
            ' that to the caller.
            If Not dSetDatos Is Nothing Then

                sPromotores = ""
                sDirectoresObra = ""
                sDirectoresEjecucion = ""
                sConstructores = ""
                sCoordinadoresSS = ""
                sProyectistas = ""

                If Not dSetDatos.Tables("Promotores") Is Nothing AndAlso dSetDatos.Tables("Promotores").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("Promotores").Rows
                        If bPrimeraIt Then
                            sPromotores = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sPromotores = sPromotores & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If
                If Not dSetDatos.Tables("DirectoresObra") Is Nothing AndAlso dSetDatos.Tables("DirectoresObra").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("DirectoresObra").Rows
                        If bPrimeraIt Then
                            sDirectoresObra = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sDirectoresObra = sDirectoresObra & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If
                If Not dSetDatos.Tables("DirectoresEjecucion") Is Nothing AndAlso dSetDatos.Tables("DirectoresEjecucion").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("DirectoresEjecucion").Rows
                        If bPrimeraIt Then
                            sDirectoresEjecucion = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sDirectoresEjecucion = sDirectoresEjecucion & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If
                If Not dSetDatos.Tables("Constructores") Is Nothing AndAlso dSetDatos.Tables("Constructores").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("Constructores").Rows
                        If bPrimeraIt Then
                            sConstructores = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sConstructores = sConstructores & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If
                If Not dSetDatos.Tables("CoordinadoresSS") Is Nothing AndAlso dSetDatos.Tables("CoordinadoresSS").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("CoordinadoresSS").Rows
                        If bPrimeraIt Then
                            sCoordinadoresSS = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sCoordinadoresSS = sCoordinadoresSS & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If
                If Not dSetDatos.Tables("Proyectistas") Is Nothing AndAlso dSetDatos.Tables("Proyectistas").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("Proyectistas").Rows
                        If bPrimeraIt Then
                            sProyectistas = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sProyectistas = sProyectistas & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If

                If Not dSetDatos.Tables("CoordinadoresSSProyecto") Is Nothing AndAlso dSetDatos.Tables("CoordinadoresSSProyecto").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("CoordinadoresSSProyecto").Rows
                        If bPrimeraIt Then
                            sCoordinadoresProyecto = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sCoordinadoresProyecto = sCoordinadoresProyecto & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If

                If Not dSetDatos.Tables("AutoresSSProyecto") Is Nothing AndAlso dSetDatos.Tables("AutoresSSProyecto").Rows.Count > 0 Then
                    Dim bPrimeraIt As Boolean = True
                    For Each dRow In dSetDatos.Tables("AutoresSSProyecto").Rows
                        If bPrimeraIt Then
                            sAutores = dRow(NOMBRE)
                            bPrimeraIt = False
                        Else
                            sAutores = sAutores & " | " & dRow(NOMBRE)
                        End If
                    Next 'dRow
                End If

                ' The row key comes from the "DBCentral" sequence and is also the value this
                ' function returns.
                iNumseq = Database.Item("DBCentral").Sequences.GetNextSequence(SECUENCIA_LIBRO_INCIDENCIAS)
                ' The annual order number is read through dbTrans, so it sees rows the same
                ' transaction has already written.
                iNumOrdenAnual = ObtenerNumOrdAnualLincidencias(dbTrans)

                If dSetDatos.Tables("DatosObra") Is Nothing Then
                    sMotivoSol = ""
                Else
                    sMotivoSol = IIf(dSetDatos.Tables("DatosObra").Rows(0).Item("Motivo_Solicitud") Is DBNull.Value, "", dSetDatos.Tables("DatosObra").Rows(0).Item("Motivo_Solicitud"))
                End If
                ' Unlike the motive above, this call reads Descripcion and Fecha from "DatosObra"
                ' with no check. The insert therefore needs that table to exist and to hold at
                ' least one row, or it fails into the Catch below. Both values are passed as the
                ' raw column objects.
                dbCmd = Consultas.dbCmdInsertLibroIncidencias(iIdExpediente, iIdDocumento, iNumseq, iNumOrdenAnual, _
                                                              iNumOrdenLO, iNumOrdenLOActivos, sCodigoBase, _
                                                              dSetDatos.Tables("DatosObra").Rows(0).Item("Descripcion"), _
                                                              dSetDatos.Tables("DatosObra").Rows(0).Item("Fecha"), _
                                                              "01/01/1900", sDirectoresEjecucion, sConstructores, sDirectoresObra, _
                                                              sPromotores, sCoordinadoresSS, sProyectistas, sCoordinadoresProyecto, sAutores, 0, iEstado, iIdTipoFormato, sMotivoSol, New Object() {sUsuario})

                ' The insert joins the caller's transaction, so the caller decides whether the new
                ' row is committed.
                dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)

            Else
                ' -1 never comes from the sequence path above, so callers can use it to tell that
                ' no row was inserted.
                iNumseq = -1
            End If

            ' The same value serves as the new row's identifier for the caller.
            Return iNumseq

        Catch eEx As Log.LogSavedException
            ' An exception that was already logged is passed on unchanged, which keeps the log
            ' free of duplicates.
            Throw eEx
        Catch ex As Exception
            ' Any other failure is logged here and replaced by LogSavedException, matching the
            ' other two methods.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            dbCmd = Nothing

        End Try

    End Function

#End Region '"Métodos privados"

End Class

' Assembles the data behind an expediente's incidence book and issues book entries.
' GetDatosLibrosIncidencias loads raw tables through GetDatosLibroIncidenciasBBDD. It reshapes
' them into a report DataSet of named tables: site data, promoters, site management, project
' authors, plus empty placeholder tables. GetDatosNuevoLibroIncidencias works out the next
' ordinals for a new entry. EmitirLibroIncidencias generates and stamps a final PDF, then records
' the entry, the file and its verification code in one transaction. ModificarDatosLibroIncidencias
' changes an entry's state and can delegate to annulment or to a data update. Each method logs
' unexpected exceptions and rethrows them as LogSavedException, passing already-logged ones
' through untouched.
Imports System.Web.HttpContext

Imports Generic
Imports Generic.Log.Server.LogServer
Imports Generic.Reports
Imports Generic.Exceptions.Server
Imports Generic.Collections.Server
Imports Generic.Security.Server
Imports Generic.ServiceComponents.Server
Imports Generic.Databases
Imports Generic.Databases.Database
Imports Generic.WorkFlow.Server

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad.Server

Imports Generic.Resources

Imports System.Data
Imports System.Data.Common
Imports ZipForge


Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.TortafenWSEstampadorSelloNuevo
Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.Web

Imports Generic.FileManagers


Imports Generic.Reports.pdf



Partial Public Class Expediente
    Inherits MarshalByRefObject

    Implements IAvisable


#Region "LIBRO DE INCIDENCIAS"


    ''' <summary>
    ''' La funcion devuelve los datos del libro de incidencias
    ''' </summary>
    ''' <returns>dataset</returns>
    Function GetDatosLibrosIncidencias(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer) As System.Data.DataSet

        ' Holds the raw source tables; only selected parts of it are copied into the DataSet that
        ' is returned.
        Dim oDataSet As System.Data.DataSet

        Try

            ' Brings back the expediente title, the existing book entries, the addresses, the
            ' signing colegiados with their functions and the encargantes per document.
            oDataSet = GetDatosLibroIncidenciasBBDD(iIdExpediente, iIdioma)

            Dim oDS As New DataSet

            ' The table is copied because an ADO.NET DataTable can belong to only one DataSet, and
            ' Tables.Add throws when it already has one.
            If Not oDataSet.Tables("LibrosIncidencias") Is Nothing Then
                oDS.Tables.Add(oDataSet.Tables("LibrosIncidencias").Copy)

            End If

            ' Columns added by name only are typed String, so the date columns here hold dates as
            ' text or DBNull.
            Dim odt As New DataTable("DatosObra")
            odt.Columns.Add("Codigo_Expediente")
            odt.Columns.Add("Descripcion")
            odt.Columns.Add("Emplazamiento")
            odt.Columns.Add("Emplazamiento_sin_municipio")
            odt.Columns.Add("Municipio")
            odt.Columns.Add("Fecha")
            odt.Columns.Add("Fecha_Presentacion")
            odt.Columns.Add("Fecha_Aprobacion")
            odt.Columns.Add("Motivo_Solicitud")
            odt.Columns.Add("Autoridad_Laboral_Receptora")

            odt.Columns.Add("Colegio")
            odt.Columns.Add("Delegacion")
            odt.Columns.Add("Oficina_Supervision")
            odt.Columns.Add("Fecha_Visado_Ultimo_Proyecto_Ejecucion")

            Dim oRowOrigen As DataRow
            Dim odr As DataRow

            odr = odt.NewRow
            odr("Codigo_Expediente") = DameExpedienteCodigo(iIdExpediente)
            ' Assumes the title table has at least one row; an empty table makes Rows(0) throw,
            ' which is logged and rethrown as LogSavedException.
            odr("Descripcion") = oDataSet.Tables(TABLA_EXPEDIENTE).Rows(0).Item(TITULO)

            ' Only the first address row is used. With Calle "A", Cp "B", Municipio "M" and
            ' Georeferencia "G", the site without municipality is "A, B". The full site is "A, B,
            ' Ayuntamiento de M - Ref. Cat: G".
            Dim sDireccion As String = oDataSet.Tables(TABLA_DIRECCIONES).Rows(0).Item("Calle")
            If Not oDataSet.Tables(TABLA_DIRECCIONES).Rows(0).Item("Cp") Is System.DBNull.Value AndAlso oDataSet.Tables(TABLA_DIRECCIONES).Rows(0).Item("Cp") <> "" Then
                sDireccion &= ", " & oDataSet.Tables(TABLA_DIRECCIONES).Rows(0).Item("Cp")
            End If
            odr("Emplazamiento_sin_municipio") = sDireccion

            sDireccion &= ", Ayuntamiento de " & oDataSet.Tables(TABLA_DIRECCIONES).Rows(0).Item("Municipio")

            If oDataSet.Tables(TABLA_DIRECCIONES).Rows(0).Item("Georeferencia") <> "" Then
                sDireccion &= " - Ref. Cat: " & oDataSet.Tables(TABLA_DIRECCIONES).Rows(0).Item("Georeferencia")
            End If

            odr("Emplazamiento") = sDireccion
            odr("Municipio") = oDataSet.Tables(TABLA_DIRECCIONES).Rows(0).Item("Municipio")
            ' These fields are not taken from the database here; they are always left as DBNull or
            ' empty text.
            odr("Fecha") = System.DBNull.Value

            odr("Fecha_Presentacion") = System.DBNull.Value
            odr("Fecha_Aprobacion") = System.DBNull.Value
            odr("Motivo_Solicitud") = ""

            odr("Autoridad_Laboral_Receptora") = ""
            odr("Colegio") = ""
            odr("Delegacion") = ""
            odr("Oficina_Supervision") = ""

            ' The existence check guards the (0) index below, which takes the phase-3 colegiado
            ' row with the latest Fecha_Visado.
            If oDataSet.Tables(TABLA_COLEGIADOS).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & 3).Length > 0 Then
                odr("Fecha_Visado_Ultimo_Proyecto_Ejecucion") = oDataSet.Tables(TABLA_COLEGIADOS).Select("Ordinal_Fase = " & 3, "Fecha_Visado DESC")(0)("Fecha_Visado")
            Else
                odr("Fecha_Visado_Ultimo_Proyecto_Ejecucion") = System.DBNull.Value
            End If

            odt.Rows.Add(odr)
            oDS.Tables.Add(odt)

            odt = New DataTable("Promotores")
            odt.Columns.Add(NOMBRE)
            odt.Columns.Add("Nif")
            odt.Columns.Add("Id_Entidad")

            ' Identifies the document whose people are listed; -1 stays if nothing is found, and
            ' then the Id_Documento filter below matches no row with a real id.
            Dim iIdVersionActiva As Integer = -1

            ' An iIdDocumento of -1 asks for automatic choice. Only phases 0 and 3 are checked, in
            ' that order, so a visado phase 3 overrides phase 0. Example: phase 0 visado in
            ' document 10 and phase 3 in document 20 gives 20.
            If iIdDocumento = -1 Then


                For iOrdinal As Integer = 0 To 3

                    If iOrdinal = 2 Or iOrdinal = 1 Then
                        Continue For
                    End If

                    If oDataSet.Tables(TABLA_ENCARGANTES).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & iOrdinal).Length > 0 Then
                        iIdVersionActiva = oDataSet.Tables(TABLA_ENCARGANTES).Select("Ordinal_Fase = " & iOrdinal, "Fecha_Visado DESC")(0)("Id_Documento")
                    End If

                Next

            Else
                iIdVersionActiva = iIdDocumento
            End If

            For Each oRowOrigen In oDataSet.Tables(TABLA_ENCARGANTES).Select("Id_Documento = " & iIdVersionActiva)

                ' Removes duplicates by name. Single quotes are doubled so a name such as O'Neil
                ' stays a valid DataTable filter literal.
                If odt.Select("Nombre = '" & oRowOrigen(NOMBRE).ToString.Replace("'", "''") & "'").Length = 0 Then

                    odr = odt.NewRow
                    odr(NOMBRE) = oRowOrigen(NOMBRE)
                    odr("Nif") = oRowOrigen("Nif")
                    odr("Id_Entidad") = oRowOrigen("Id_Entidad")
                    odt.Rows.Add(odr)

                End If
            Next
            ' One row per distinct encargante name of the chosen document, keeping the first row
            ' met for each name.
            oDS.Tables.Add(odt)

            odt = New DataTable("DireccionFacultativa")
            odt.Columns.Add(NOMBRE)
            odt.Columns.Add("Id_Colegiado")

            iIdVersionActiva = -1

            If iIdDocumento = -1 Then


                ' Unlike promoters, this loop only skips phase 2, so phases 0, 1 and 3 compete and
                ' the last one with a visado wins.
                For iOrdinal As Integer = 0 To 3

                    If iOrdinal = 2 Then
                        Continue For
                    End If

                    If oDataSet.Tables(TABLA_COLEGIADOS).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & iOrdinal).Length > 0 Then
                        iIdVersionActiva = oDataSet.Tables(TABLA_COLEGIADOS).Select("Ordinal_Fase = " & iOrdinal, "Fecha_Visado DESC")(0)("Id_Documento")
                    End If

                Next

            Else
                iIdVersionActiva = iIdDocumento
            End If

            Dim sCodigos As String()
            Dim sCod As String
            Dim bDf As Boolean

            For Each oRowOrigen In oDataSet.Tables(TABLA_COLEGIADOS).Select("Id_Documento = " & iIdVersionActiva)
                bDf = False

                If odt.Select("Nombre = '" & oRowOrigen(NOMBRE).ToString.Replace("'", "''") & "'").Length = 0 Then

                    ' A colegiado counts as site management either by function or by a "D" in its
                    ' comma-separated Codigo list. Example: "A, D" splits to "A" and " D", and the
                    ' trimmed " D" matches.
                    If oRowOrigen("Id_Funcion") = Constantes.NuevasFuncionesDeColegiado.DirectorObra Then
                        bDf = True
                    Else
                        If Not oRowOrigen("Codigo") Is System.DBNull.Value Then
                            sCodigos = oRowOrigen("Codigo").ToString.Split(","c)
                            For Each sCod In sCodigos
                                If sCod.Trim = "D" Then
                                    bDf = True
                                End If
                            Next
                        End If
                    End If

                    If bDf Then
                        odr = odt.NewRow
                        odr(NOMBRE) = oRowOrigen(NOMBRE)
                        odr("Id_Colegiado") = oRowOrigen("Id_Colegiado")
                        odt.Rows.Add(odr)
                    End If

                End If
            Next
            oDS.Tables.Add(odt)

            ' These five tables are added with only a name column and no rows, so the returned set
            ' always contains them.
            odt = New DataTable("AutoresPlanSeguridad")
            odt.Columns.Add(NOMBRE)
            oDS.Tables.Add(odt)

            odt = New DataTable("Constructores")
            odt.Columns.Add(NOMBRE)
            oDS.Tables.Add(odt)

            odt = New DataTable("CoordinadoresSS")
            odt.Columns.Add(NOMBRE)
            oDS.Tables.Add(odt)

            odt = New DataTable("CoordinadoresSSProyecto")
            odt.Columns.Add(NOMBRE)
            oDS.Tables.Add(odt)

            odt = New DataTable("AutorSSProyecto")
            odt.Columns.Add(NOMBRE)
            oDS.Tables.Add(odt)

            ' Project authors use the same phase choice as promoters (0 then 3) but read
            ' colegiados. They match the Proyectista function or a code "A".
            odt = New DataTable("proyectistas")
            odt.Columns.Add(NOMBRE)
            odt.Columns.Add("Id_Colegiado")

            iIdVersionActiva = -1

            If iIdDocumento = -1 Then


                For iOrdinal As Integer = 0 To 3

                    If iOrdinal = 2 Or iOrdinal = 1 Then
                        Continue For
                    End If

                    If oDataSet.Tables(TABLA_COLEGIADOS).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & iOrdinal).Length > 0 Then
                        iIdVersionActiva = oDataSet.Tables(TABLA_COLEGIADOS).Select("Ordinal_Fase = " & iOrdinal, "Fecha_Visado DESC")(0)("Id_Documento")
                    End If

                Next

            Else
                iIdVersionActiva = iIdDocumento
            End If


            For Each oRowOrigen In oDataSet.Tables(TABLA_COLEGIADOS).Select("Id_Documento = " & iIdVersionActiva)
                bDf = False

                If odt.Select("Nombre = '" & oRowOrigen(NOMBRE).ToString.Replace("'", "''") & "'").Length = 0 Then

                    If oRowOrigen("Id_Funcion") = Constantes.NuevasFuncionesDeColegiado.Proyectista Then
                        bDf = True
                    Else
                        If Not oRowOrigen("Codigo") Is System.DBNull.Value Then
                            sCodigos = oRowOrigen("Codigo").ToString.Split(","c)
                            For Each sCod In sCodigos
                                If sCod.Trim = "A" Then
                                    bDf = True
                                End If
                            Next
                        End If
                    End If

                    If bDf Then
                        odr = odt.NewRow
                        odr(NOMBRE) = oRowOrigen(NOMBRE)
                        odr("Id_Colegiado") = oRowOrigen("Id_Colegiado")
                        odt.Rows.Add(odr)
                    End If

                End If
            Next
            oDS.Tables.Add(odt)


            ' The returned set holds LibrosIncidencias when the query produced it, then DatosObra,
            ' Promotores, DireccionFacultativa, the five empty tables and proyectistas.
            Return oDS

        Catch ex As Generic.Log.LogSavedException

            ' An exception already written to the log is passed on without logging it a second
            ' time.
            Throw ex

        Catch ex As Exception

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oDataSet = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Fills one DataSet from several queries. The caller reads the address, colegiado and
    ''' encargante tables by TABLA_DIRECCIONES, TABLA_COLEGIADOS and TABLA_ENCARGANTES, so the
    ''' tables these calls produce must carry those names.
    ''' </summary>
    Private Function GetDatosLibroIncidenciasBBDD(ByVal iIdExpediente As Integer, ByVal iIdioma As Integer) As System.Data.DataSet

        Dim oCmd As IDbCommand

        Try


            Dim oDS As New System.Data.DataSet


            oCmd = Consultas.dbCmdSelectExpediente_Titulo(iIdExpediente)
            Database("DBCentral").GetDataSetFromQuery(oCmd, oDS, TABLA_EXPEDIENTE)

            oCmd = Consultas.dbCmdSelectLibroIncidencias(iIdExpediente)
            Database("DBCentral").GetDataSetFromQuery(oCmd, oDS, "LibrosIncidencias")

            ' Adds the address tables straight into oDS, whereas the next two calls return their
            ' own DataSets whose first table is copied in.
            GetDireccionesExpediente(iIdExpediente, oDS, iIdioma)
            oDS.Tables.Add(GetExpedienteColegiadosFirmantesFunciones(iIdExpediente).Tables(0).Copy)
            oDS.Tables.Add(GetExpedienteEncargantesPorDocumento(iIdExpediente).Tables(0).Copy)


            Return oDS

        Catch ex As Generic.Log.LogSavedException

            Throw ex

        Catch ex As Exception

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oCmd = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Results travel through the ByRef arguments; of these, only iNumOrdenAnual and iNumOrdenLi
    ''' are assigned here.
    ''' </summary>
    Function GetDatosNuevoLibroIncidencias(ByVal iIdExpediente As Integer, ByRef iNumOrdenAnual As Integer, _
    ByRef iNumOrdenLi As Integer, ByRef iNumOrdenLOActivos As Integer, ByRef sCodigoBase As String) As Integer

        Dim oCmd As IDbCommand
        Dim oDS As System.Data.DataSet
        Dim oPdf As New PdfManager

        Try


            oDS = New System.Data.DataSet

            oCmd = Consultas.dbCmdSelectLibroIncidencias(iIdExpediente)
            Database("DBCentral").GetDataSetFromQuery(oCmd, oDS, "LibrosIncidencias")


            ' The annual ordinal comes from ObtenerNumOrdAnualLincidencias and is independent of
            ' this expediente's entries.
            iNumOrdenAnual = ObtenerNumOrdAnualLincidencias(Nothing)

            ' The next book ordinal is the highest OrdenLi plus one. Existing ordinals 1, 2 and 5
            ' give 6. With no rows, or a null top value, the ordinal is 1.
            If Not oDS.Tables("LibrosIncidencias") Is Nothing AndAlso oDS.Tables("LibrosIncidencias").Rows.Count > 0 Then

                If Not oDS.Tables("LibrosIncidencias").Select("", "OrdenLi DESC")(0)("OrdenLi") Is System.DBNull.Value Then
                    iNumOrdenLi = oDS.Tables("LibrosIncidencias").Select("", "OrdenLi DESC")(0)("OrdenLi") + 1
                Else
                    iNumOrdenLi = 1
                End If


            Else
                iNumOrdenLi = 1
            End If

        Catch ex As Generic.Log.LogSavedException

            Throw ex

        Catch ex As Exception

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oCmd = Nothing
            oPdf = Nothing
            oDS = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Permite sacar el documento pdf del libro de incidencias
    ''' </summary>
    Function EmitirLibroIncidencias(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIncidencia As Integer, _
    ByVal iIdFormato As ComponentesDeServidor.Constantes.TiposFormatos, _
    ByVal dSetDatos As DataSet, _
    ByVal bBorrador As Boolean, _
    ByVal sUsuario As String, Optional ByRef iIdArchivoCreado As Integer = -1) As Byte()

        Dim oTrans As IDbTransaction
        Dim oCmd As IDbCommand
        Dim oDoc As Documento

        Dim oWSEstampador As New TortafenWSEstampadorSelloNuevo.Service

        Dim oPdf As New PdfManager

        Dim yPdf() As Byte = Nothing

        Dim sCodigoBase As String, oRow As DataRow

        Dim sCodigo As String, sNombreArchivo As String = Nothing
        Dim dFechaEstampacion As Date

        Dim sUrl As String

        Dim sExpCodigo As String
        Dim sExpCodigoTP As String

        Dim sCodigoSerie As String

        Try

            ' Only a final PDF, not a draft, is generated up front; a Nothing result ends the call
            ' before anything is written to the database.
            If iIdFormato = ComponentesDeServidor.Constantes.TiposFormatos.archivoPDF AndAlso Not bBorrador Then

                yPdf = GenerarArchivoLibroIncidencias(iIdExpediente, iIdDocumento, iIdIncidencia, dSetDatos, False)

                If yPdf Is Nothing Then
                    Return yPdf
                End If

            End If

            Dim iOrdenLi As Integer, iOrdenActivos As Integer

            ' Entries already in the book keep their series code from the first row. OrdenLi
            ' becomes the maximum plus one, and Orden_Activos the maximum among open entries (null
            ' Fecha_Final) plus one. Example: OrdenLi 1 and 2 with one open entry at Orden_Activos
            ' 2 give 3 and 3.
            If Not dSetDatos.Tables("LibrosIncidencias") Is Nothing AndAlso dSetDatos.Tables("LibrosIncidencias").Rows.Count > 0 Then

                If Not dSetDatos.Tables("LibrosIncidencias").Rows(0)("Codigo_Base") Is System.DBNull.Value Then

                    sCodigoSerie = dSetDatos.Tables("LibrosIncidencias").Rows(0)("Codigo_Base")

                    iOrdenLi = dSetDatos.Tables("LibrosIncidencias").Select("", "OrdenLi DESC")(0)("OrdenLi") + 1

                    If dSetDatos.Tables("LibrosIncidencias").Select("Fecha_Final IS NULL").Length > 0 Then
                        iOrdenActivos = dSetDatos.Tables("LibrosIncidencias").Select("Fecha_Final IS NULL", "Orden_Activos DESC")(0)("Orden_Activos") + 1
                    Else
                        iOrdenActivos = 1
                    End If

                Else

                    ' An existing book without a Codigo_Base, like an empty book, takes a new
                    ' series from the PDF manager and starts both ordinals at 1.
                    sCodigoSerie = oPdf.GetCodigoSerie(Constantes.TiposCVESeries.LibroIncidencias)
                    iOrdenLi = 1
                    iOrdenActivos = 1

                End If

            Else

                sCodigoSerie = oPdf.GetCodigoSerie(Constantes.TiposCVESeries.LibroIncidencias)
                iOrdenLi = 1
                iOrdenActivos = 1

            End If

            If iIdFormato = ComponentesDeServidor.Constantes.TiposFormatos.archivoPDF AndAlso Not bBorrador Then

                ' Reissuing an existing entry reuses that entry's own OrdenLi, so its code does
                ' not move to the next free number.
                If Not iIdIncidencia = -1 Then
                    iOrdenLi = dSetDatos.Tables("LibrosIncidencias").Select("Id_incidencia = " & iIdIncidencia)(0)("OrdenLi")
                End If

                ' The code is the series plus the ordinal padded to three digits: ordinal 7 gives
                ' series & "007". Ordinal 1234 stays "1234", since PadLeft never truncates.
                sCodigo = sCodigoSerie & iOrdenLi.ToString.PadLeft(3, "0"c)

                dFechaEstampacion = Now

                sExpCodigo = DameExpedienteCodigo(iIdExpediente)
                sExpCodigoTP = DameExpedienteCodigoTrabajoProfesional(iIdExpediente)
                ' The stamp date is URL-encoded because a short date string can contain separators
                ' such as slashes.
                sUrl = "verificacion.example/cve?cve=" & sCodigo & "&fecha=" & HttpUtility.UrlEncode(dFechaEstampacion.ToShortDateString)

                ' The stamping service receives the expediente codes, the generated code, the
                ' stamp time and the verification URL together with the PDF bytes.
                oWSEstampador.FirmarEstamparBytesArchivoSelloSoporteOriginal(yPdf, sExpCodigo, sCodigo, dFechaEstampacion, sExpCodigoTP, sUrl, True, TiposVisibilidadSello.Anexos, 1)

                sNombreArchivo = "LibroIncidencias_" & sCodigo & ".pdf"

            End If


            ' A missing document is created before the transaction opens, so that creation is not
            ' undone by a later rollback.
            If iIdDocumento = -1 Then
                iIdDocumento = CrearDocumentoLI(iIdExpediente, dSetDatos, bBorrador, sUsuario)
            End If

            ' Every database write from here to Commit shares this transaction; any exception
            ' rolls it back and the Finally block closes it.
            oTrans = Database("DBCentral").OpenTransaction

            Dim iIdGrupo As Integer, iIdOrden As Integer, iNumLinea As Integer


            ' An existing entry is reset to SinDefinir through ModificarDatosLibroIncidencias.
            ' That call does not receive oTrans, so the reset runs outside this transaction.
            If Not iIdIncidencia = -1 Then

                ModificarDatosLibroIncidencias(iIdExpediente, iIdIncidencia, Date.MinValue, ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias.SinDefinir, ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias.NoDefinido, False, "", Nothing, New Object() {sUsuario})

                iIdGrupo = 1
                iIdOrden = 1
                iNumLinea = 50

            Else

                ' Drafts are inserted as NoDefinido and final issues as SinDefinir; the new
                ' entry's id replaces the -1 passed in.
                Dim iEstado As ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias
                If bBorrador Then
                    iEstado = ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias.NoDefinido
                Else
                    iEstado = ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias.SinDefinir
                End If

                iIdIncidencia = InsertarLibroIncidencias(oTrans, iIdExpediente, iIdDocumento, iOrdenLi, _
                iOrdenActivos, sCodigoSerie, dSetDatos, iEstado, iIdFormato, sUsuario)

                iIdGrupo = 1
                iIdOrden = 1
                iNumLinea = 50

            End If


            If iIdFormato = ComponentesDeServidor.Constantes.TiposFormatos.archivoPDF AndAlso Not bBorrador Then

                oDoc = New Documento

                ' Final PDFs are stored as a file of the incidence-book category. The file is
                ' linked to the entry and recorded with its code and stamp date, all inside the
                ' transaction.
                iIdArchivoCreado = oDoc.AsociarArchivoCategoria(oTrans, iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.LibroIncidencias1, 1, yPdf, sNombreArchivo, sUsuario, 0, 0)

                oCmd = Consultas.dbCmdInsertArchivosCategoriasLibroIncidencias(iIdArchivoCreado, iIdIncidencia, iIdGrupo, iIdOrden, iNumLinea, New Object() {sUsuario})
                oCmd.Transaction = oTrans
                Database("DBCentral").ExecuteQuery(oCmd)

                oCmd = ConsultasEstructuras.dbCmdInsertArchivosCVE(iIdArchivoCreado, sCodigo, dFechaEstampacion, New Object() {sUsuario})
                oCmd.Transaction = oTrans
                Database("DBCentral").ExecuteQuery(oCmd)

            End If


            ' Drafts and non-PDF formats reach here with yPdf still Nothing, which is what they
            ' return.
            oTrans.Commit()

            Return yPdf

        Catch ex As Generic.Log.LogSavedException

            ' Rolls back before rethrowing, so no entry or file link survives a failure after the
            ' transaction opened.
            If Not oTrans Is Nothing Then
                oTrans.Rollback()
            End If

            Throw ex

        Catch ex As Exception

            If Not oTrans Is Nothing Then
                oTrans.Rollback()
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            ' Closes the transaction after either a commit or a rollback.
            If Not oTrans Is Nothing Then
                Database("DBCentral").CloseTransaction(oTrans)
                oTrans = Nothing
            End If

            oCmd = Nothing
            oDoc = Nothing
            oPdf = Nothing
            oWSEstampador = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Normalizes the inputs by the new state before a single update. Pendientefirmar and
    ''' SinDefinir clear both the reception date and the annulment reason. Anulado clears the date,
    ''' and SOE clears only the reason. oAuditValues(0) is used as the user, so the array must have
    ''' at least one element.
    ''' </summary>
    Function ModificarDatosLibroIncidencias(ByVal iIdExpediente As Integer, _
    ByVal iIdOrden As Integer, _
    ByVal dFechaRecepcion As Date, _
    ByVal iEstadoNuevo As ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias, _
    ByVal iEstadoAnterior As ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias, _
    ByVal bImpreso As Boolean, _
    ByVal sMotivoAnulacion As String, _
    ByVal dSetDatos As DataSet, _
    ByVal oAuditValues() As Object) As Boolean

        Dim oCmd As IDbCommand

        Dim bOk As Boolean = True

        Try

            Select Case iEstadoNuevo
                Case ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias.Pendientefirmar
                    dFechaRecepcion = Date.MinValue
                    sMotivoAnulacion = ""
                Case ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias.SinDefinir
                    dFechaRecepcion = Date.MinValue
                    sMotivoAnulacion = ""
                Case ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias.Anulado
                    dFechaRecepcion = Date.MinValue

                    ' A first annulment is handed entirely to AnularLibroIncidencias and returns
                    ' without running the update below. Annulling an already annulled entry falls
                    ' through to the ordinary update.
                    If Not iEstadoAnterior = ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias.Anulado Then
                        AnularLibroIncidencias(iIdExpediente, iIdOrden, sMotivoAnulacion, oAuditValues(0))
                        Return True
                    End If


                Case ComponentesDeServidor.Constantes.TiposEstadosLibroIncidencias.SOE
                    sMotivoAnulacion = ""
            End Select

            ' The printed flag is stored as 1 or 0. The iIdOrden argument is the entry id, as
            ' EmitirLibroIncidencias passes its incidence id here.
            oCmd = Consultas.dbCmdUpdateDatoslibroIncidencias(iIdExpediente, iIdOrden, IIf(bImpreso, 1, 0), _
            iEstadoNuevo, dFechaRecepcion, sMotivoAnulacion, oAuditValues)
            Database("DBCentral").ExecuteQuery(oCmd)

            ' Entry data is updated only when a DataSet is supplied, after the state update and
            ' outside any transaction.
            If Not dSetDatos Is Nothing Then
                ActualizarLibroIncidencias(Nothing, iIdExpediente, iIdOrden, dSetDatos, oAuditValues(0))
            End If



            Return bOk

        Catch ex As Generic.Log.LogSavedException

            Throw ex

        Catch ex As Exception

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oCmd = Nothing


        End Try

    End Function


#End Region

End Class

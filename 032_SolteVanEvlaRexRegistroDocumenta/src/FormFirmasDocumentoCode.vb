' Shows the signatures of one document, chosen by the expediente and document ids, in two grids
' and can check the second grid's signatures against the server. FormFirmasDocumentoCode_Load must
' run first. It fetches a data set and a base path into fields, and the grid loaders read those
' fields to build tables with CrearTablaFirmas. Folders flagged Firma_Homogenea=1 take their
' signer data straight from the data set rows, while the other folders read certificates out of
' each file on disk. ValidarFirmas then marks each row of the second grid, and btnValidar_Click
' reruns it. The two CellFormatting handlers draw icons and band rows by file or folder, and the
' TORNERA constant changes the sort column, the validate button and the validity icons.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports Generic.Resources
Imports Generic

''' <summary>
''' Holds no controls of its own; every method works on the FormFirmasDocumento passed to the
''' constructor, and the Friend handlers take that form's grid event arguments.
''' </summary>
Public Class FormFirmasDocumentoCode

#Region "Atributos"

    'Enumerados
    Private Enum ColumnasGridArchivos
        ''' <summary>
        ''' Positions of GridFirmasGenerico's columns: two image columns come before the ten columns
        ''' of the table built by CrearTablaFirmas(False, True, True), so ValidarFirmas's numeric
        ''' indexes 5, 9, 10 and 11 land on IdCA, RutaArchivo, Certificado and FechaFirma.
        ''' </summary>
        ImgValido
        ImgCarpeta
        Carpeta
        Archivo
        Nombre
        IdCA
        CA
        DNI
        RecursoImagen
        RutaArchivo
        Certificado
        FechaFirma
    End Enum

    ''' <summary>
    ''' Only ImgValido and ImgCarpeta, positions 0 and 1, are read, by
    ''' GridFirmasColegiados_CellFormatting; no other member is used for indexing.
    ''' </summary>
    Private Enum ColumnasGridCarpetasHomogeneas
        ImgValido
        ImgCarpeta
        Carpeta
        ColNombre
        CA
        DNI
        RecursoImagen
        RutaArchivo
        Certificado
    End Enum

    'COLORES UTILIZADOS
    Private m_COLOR_PRINCIPAL As Color = Color.White
    ''' <summary>
    ''' Colour of every other band in both grids, taken from the user's context-menu background
    ''' colour; m_COLOR_PRINCIPAL above is the other band.
    ''' </summary>
    Private m_COLOR_ALTERNADO As Color = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorMenuContextualFondo)

    'OBJETO FORM
    Private m_frmFormFirmasDocumento As FormFirmasDocumento

    'DATOS EXPEDIENTE
    Private m_iIdExpediente As Integer
    ''' <summary>
    ''' Both ids are only stored by the constructor and passed to GetFirmasDocumento when the form
    ''' loads.
    ''' </summary>
    Private m_iIdDocumento As Integer

    'DATASET
    Private m_dSetDatos As DataSet

    ' Ruta de la estructura de documentaciòn
    Private m_sRutaEstructuraDocumental As String

    ''' <summary>
    ''' Scratch colour shared by both CellFormatting handlers; each handler sets it from ColorBanda
    ''' before reading it, so events on one grid carry no colour over to the other.
    ''' </summary>
    Private m_oColorActual As Color

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    ''' <param name="frmFormFirmasDocumento">Formulario con la interfaz</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef frmFormFirmasDocumento As FormFirmasDocumento, _
                   ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        ' Only stores the form and ids; nothing is fetched until FormFirmasDocumentoCode_Load
        ' runs, so m_dSetDatos stays Nothing until then.
        Try
            m_frmFormFirmasDocumento = frmFormFirmasDocumento
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento

        Catch exLog As Log.LogSavedException
            ' A LogSavedException was already logged where it was raised, so it passes up
            ' unchanged and is logged only once.
            Throw exLog
        Catch ex As Exception
            ' Any other exception is written to the remote log first and then replaced by a fresh
            ' LogSavedException, so callers see only that type while the original message stays in
            ' the log.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Carga los controles del formulario
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargarControles()

        ' Fills the Firma_Homogenea=1 grid first, then the other; both read m_dSetDatos and
        ' m_sRutaEstructuraDocumental, which FormFirmasDocumentoCode_Load sets before calling
        ' this.
        Try
            CargarListViewCarpetasHomogeneas()
            CargarListViewArchivos()

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Carga el listview de carpetas homogeneas
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargarListViewCarpetasHomogeneas()

        Try

            ' Seven string columns: Carpeta, Col.-Nombre, IdCA, CA, DNI, RecursoImagen,
            ' RutaArchivo; there are no certificate or date columns, because these rows are not
            ' validated.
            Dim dTblFirmasColegiados As DataTable = CrearTablaFirmas(True)

            Dim sFieldSort As String

            ' The sort column's name depends on the TORNERA constant; both loaders choose it the
            ' same way, and Select sorts the folder rows by it.
            If ComponentesDeServidor.Constantes.TORNERA Then
                sFieldSort = "Estructura_Documental.Orden"
            Else
                sFieldSort = "Orden"
            End If

            ' Cargamos las firmas homogeneas
            Dim drCarpetasDocumento As DataRow
            ' Top-level folders (Nivel_Documentacion=1) flagged Firma_Homogenea=1; their direct
            ' child folders are handled in the inner loop below, one level deep only.
            Dim drCarpetasFirmaHomogenea() As DataRow = m_dSetDatos.Tables("CarpetasDocumento").Select("Firma_Homogenea=1 AND Nivel_Documentacion=1", sFieldSort)
            For Each drCarpetasDocumento In drCarpetasFirmaHomogenea

                ' Cargamos las firmas de los archivos de la carpeta
                If Not m_dSetDatos.Tables("ArchivosDocumento").Select("Id_Estructura_Padre = " & drCarpetasDocumento("Id_Estructura")).Length = 0 Then
                    Dim drArchivosDocumento As DataRow
                    ' Only the first file row of the folder is used: its Id_Archivo picks the rows
                    ' to show, and the folder's other files add no rows.
                    Dim iIdArchivo As Integer = CType(m_dSetDatos.Tables("ArchivosDocumento").Select("Id_Estructura_Padre = " & drCarpetasDocumento("Id_Estructura"))(0)("Id_Archivo"), Integer)
                    Dim drFirmasColegiados As DataRow
                    ' Every ArchivosDocumento row with that Id_Archivo becomes one grid row
                    ' carrying one signer's Id_Colegiado_Actual, name, Id_Entidad_Certificadora,
                    ' Descripcion and NIF; for example, file 5 with rows for two signers gives two
                    ' rows under the same folder title.
                    Dim drFirmasColegiadoRepeticion() As DataRow = m_dSetDatos.Tables("ArchivosDocumento").Select("Id_Archivo = " & iIdArchivo)
                    For Each drFirmasColegiados In drFirmasColegiadoRepeticion

                        drArchivosDocumento = dTblFirmasColegiados.NewRow()
                        drArchivosDocumento("Carpeta") = drCarpetasDocumento("Titulo")
                        ' Shown as the member id, " - ", then name and both surnames, one space apart.
                        drArchivosDocumento("Col.-Nombre") = drFirmasColegiados("Id_Colegiado_Actual") & " - " & RTrim(drFirmasColegiados("Nombre") & "") & " " & RTrim(drFirmasColegiados("Apellido1") & "") & " " & drFirmasColegiados("Apellido2")
                        drArchivosDocumento("IdCA") = drFirmasColegiados("Id_Entidad_Certificadora")
                        drArchivosDocumento("CA") = drFirmasColegiados("Descripcion")
                        drArchivosDocumento("DNI") = drFirmasColegiados("NIF")
                        drArchivosDocumento("RecursoImagen") = drCarpetasDocumento("Recurso_Imagen")
                        ' Joins the base path from DameRutaBaseEstructuraDocumental with the row's
                        ' relative Ruta; CType throws on a DBNull Ruta, which ends as a logged
                        ' LogSavedException.
                        drArchivosDocumento("RutaArchivo") = IO.Path.Combine(m_sRutaEstructuraDocumental, CType(drFirmasColegiados("Ruta"), String))

                        dTblFirmasColegiados.Rows.Add(drArchivosDocumento)

                    Next

                End If

                Dim drCarpetasDocumentoRepeticion() As DataRow
                ' Direct children of this folder that are also Firma_Homogenea=1, in the same sort
                ' order; their rows follow the parent's rows, so each parent sits next to its
                ' children in the grid.
                drCarpetasDocumentoRepeticion = m_dSetDatos.Tables("CarpetasDocumento").Select("Firma_Homogenea=1 AND Id_Estructura_Padre = " & drCarpetasDocumento("Id_Estructura"), sFieldSort)
                For Each drCarpetasHomogeneasRepeticion As DataRow In drCarpetasDocumentoRepeticion
                    If Not m_dSetDatos.Tables("ArchivosDocumento").Select("Id_Estructura_Padre = " & drCarpetasHomogeneasRepeticion("Id_Estructura")).Length = 0 Then
                        Dim drArchivosDocumento As DataRow
                        Dim iIdArchivo As Integer = CType(m_dSetDatos.Tables("ArchivosDocumento").Select("Id_Estructura_Padre = " & drCarpetasHomogeneasRepeticion("Id_Estructura"))(0)("Id_Archivo"), Integer)
                        Dim drFirmasColegiados As DataRow
                        Dim drFirmasColegiadoRepeticion() As DataRow = m_dSetDatos.Tables("ArchivosDocumento").Select("Id_Archivo = " & iIdArchivo)
                        For Each drFirmasColegiados In drFirmasColegiadoRepeticion
                            drArchivosDocumento = dTblFirmasColegiados.NewRow()
                            drArchivosDocumento("Carpeta") = drCarpetasHomogeneasRepeticion("Titulo")
                            ' Same label as for top-level folders; the & "" turns a DBNull Nombre
                            ' or Apellido1 into an empty string before RTrim, so id 123, Nombre
                            ' "Ana   ", Apellido1 "Ruiz", Apellido2 "Gil" gives "123 - Ana Ruiz
                            ' Gil".
                            drArchivosDocumento("Col.-Nombre") = drFirmasColegiados("Id_Colegiado_Actual") & " - " & RTrim(drFirmasColegiados("Nombre") & "") & " " & RTrim(drFirmasColegiados("Apellido1") & "") & " " & drFirmasColegiados("Apellido2")
                            drArchivosDocumento("IdCA") = drFirmasColegiados("Id_Entidad_Certificadora")
                            drArchivosDocumento("CA") = drFirmasColegiados("Descripcion")
                            drArchivosDocumento("DNI") = drFirmasColegiados("NIF")
                            drArchivosDocumento("RecursoImagen") = drCarpetasDocumento("Recurso_Imagen")
                            drArchivosDocumento("RutaArchivo") = IO.Path.Combine(m_sRutaEstructuraDocumental, CType(drFirmasColegiados("Ruta"), String))

                            dTblFirmasColegiados.Rows.Add(drArchivosDocumento)
                        Next
                    End If
                Next

            Next

            m_frmFormFirmasDocumento.gridFirmasColegiados.DataSource = dTblFirmasColegiados

            ' RecursoImagen stays in the bound table because GridFirmasColegiados_CellFormatting
            ' reads it to pick the folder icon; it and the two columns after it are hidden from
            ' the user.
            m_frmFormFirmasDocumento.gridFirmasColegiados.Columns("RecursoImagen").Visible = False
            m_frmFormFirmasDocumento.gridFirmasColegiados.Columns("RutaArchivo").Visible = False
            m_frmFormFirmasDocumento.gridFirmasColegiados.Columns("IdCA").Visible = False

            'Para formatear las filas
            m_frmFormFirmasDocumento.gridFirmasColegiados.RowsDefaultCellStyle.BackColor = Color.Silver
            ' A row's own DefaultCellStyle, which GridFirmasColegiados_CellFormatting sets for
            ' every row from index 0 up, takes precedence over these two grid-wide colours in the
            ' DataGridView style order.
            m_frmFormFirmasDocumento.gridFirmasColegiados.AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Carga el listview de archivos
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargarListViewArchivos()

        ' Id_Archivo values already read within the current folder; it is cleared for each folder,
        ' so a file listed under two folders is read once for each.
        Dim arFirmasRepetidas As ArrayList

        Try

            arFirmasRepetidas = New ArrayList

            ' One certificate component serves every file read in this call.
            Dim certificadosDocumental As New ComponentesDeServidor.Seguridad.CertificadoTORTAFENServidor

            'Inicializamos la tabla
            Dim dTblFirmasGenerico As DataTable = CrearTablaFirmas(False, True, True)

            Dim sFieldSort As String

            If ComponentesDeServidor.Constantes.TORNERA Then
                sFieldSort = "Estructura_Documental.Orden"
            Else
                sFieldSort = "Orden"
            End If

            Dim bIsCertificadoNoEvaluableIntegridad As Boolean = False
            Dim drCarpetasDocumento As DataRow
            ' Top-level folders with Firma_Homogenea=0; unlike the other grid, every distinct file
            ' of the folder is read here, not only the first.
            Dim drCarpetasHomogeneas() As DataRow = m_dSetDatos.Tables("CarpetasDocumento").Select("Firma_Homogenea=0 AND Nivel_Documentacion=1", sFieldSort)
            For Each drCarpetasDocumento In drCarpetasHomogeneas

                Dim drArchivosDocumento As DataRow
                ' Primer nivel
                If m_dSetDatos.Tables("ArchivosDocumento").Select("Id_Estructura_Padre = " & drCarpetasDocumento("Id_Estructura")).Length > 0 Then
                    arFirmasRepetidas.Clear()
                    For Each drArchivosDocumentoRepeticion As DataRow In m_dSetDatos.Tables("ArchivosDocumento").Select("Id_Estructura_Padre = " & drCarpetasDocumento("Id_Estructura"))
                        ' ArchivosDocumento can hold several rows with one Id_Archivo, and this
                        ' check reads each file's certificates once per folder; for example, rows
                        ' for files 7, 7, 8 give two reads, one for 7 and one for 8.
                        If Not arFirmasRepetidas.Contains(drArchivosDocumentoRepeticion("Id_Archivo")) Then


                            arFirmasRepetidas.Add(drArchivosDocumentoRepeticion("Id_Archivo"))
                            ' Reset before every read and tested right after it, so the
                            ' placeholder row below depends only on the current file.
                            bIsCertificadoNoEvaluableIntegridad = False
                            ' Reads the signatures of the file at base path plus Ruta; each
                            ' returned row (Nombre, CA, NombreCA, NIF, Certificado, FechaFirma)
                            ' becomes one grid row, and a Nothing result adds no certificate rows.
                            Dim dTblCertificados As DataTable = certificadosDocumental.GetCertificadosArchivoGenerico(IO.Path.Combine(m_sRutaEstructuraDocumental, CType(drArchivosDocumentoRepeticion("Ruta"), String)), bIsCertificadoNoEvaluableIntegridad, True, True)

                            If Not dTblCertificados Is Nothing Then

                                Dim drCertificados As DataRow
                                For Each drCertificados In dTblCertificados.Rows

                                    drArchivosDocumento = dTblFirmasGenerico.NewRow

                                    drArchivosDocumento("Carpeta") = drCarpetasDocumento("Titulo")
                                    drArchivosDocumento("Archivo") = drArchivosDocumentoRepeticion("Titulo")

                                    drArchivosDocumento("Nombre") = drCertificados("Nombre")
                                    drArchivosDocumento("IdCA") = drCertificados("CA")
                                    drArchivosDocumento("CA") = drCertificados("NombreCA")
                                    drArchivosDocumento("DNI") = drCertificados("NIF")
                                    drArchivosDocumento("RecursoImagen") = drCarpetasDocumento("Recurso_Imagen")
                                    drArchivosDocumento("RutaArchivo") = IO.Path.Combine(m_sRutaEstructuraDocumental, CType(drArchivosDocumentoRepeticion("Ruta"), String))
                                    drArchivosDocumento("Certificado") = drCertificados("Certificado")
                                    drArchivosDocumento("FechaFirma") = drCertificados("FechaFirma")

                                    dTblFirmasGenerico.Rows.Add(drArchivosDocumento)

                                Next
                            End If

                            ' Inclusión de la fila para el pdf con certificados no evaluables
                            If bIsCertificadoNoEvaluableIntegridad Then
                                ' A file flagged not evaluable gets one extra row after any
                                ' certificate rows; its CA is left empty, and ValidarFirmas tests
                                ' that to give it the incorrect icon without a server check.
                                drArchivosDocumento = dTblFirmasGenerico.NewRow

                                drArchivosDocumento("Carpeta") = drCarpetasDocumento("Titulo")
                                drArchivosDocumento("Archivo") = drArchivosDocumentoRepeticion("Titulo")

                                drArchivosDocumento("Nombre") = ResourcesPool.GetString("TextFirmaNoEvaluable")
                                ' IdCA -1, an empty DNI, Certificado Nothing and the current time
                                ' fill columns that ValidarFirmas never reads for a row whose CA
                                ' is empty.
                                drArchivosDocumento("IdCA") = -1
                                drArchivosDocumento("CA") = ""
                                drArchivosDocumento("DNI") = ""
                                drArchivosDocumento("RecursoImagen") = drCarpetasDocumento("Recurso_Imagen")
                                drArchivosDocumento("RutaArchivo") = IO.Path.Combine(m_sRutaEstructuraDocumental, CType(drArchivosDocumentoRepeticion("Ruta"), String))
                                drArchivosDocumento("Certificado") = Nothing
                                drArchivosDocumento("FechaFirma") = Now

                                dTblFirmasGenerico.Rows.Add(drArchivosDocumento)
                            End If
                        End If
                    Next

                End If

                ' Repeticiones
                Dim drCarpetasDocumentoRepeticionRecordsets() As DataRow = m_dSetDatos.Tables("CarpetasDocumento").Select("Firma_Homogenea=0 AND Id_Estructura_Padre = " & drCarpetasDocumento("Id_Estructura"), sFieldSort)
                ' Child folders one level down with Firma_Homogenea=0, handled exactly like the
                ' top-level folder above except that Carpeta and RecursoImagen come from the
                ' child.
                For Each drCarpetasDocumentoRepeticion As DataRow In drCarpetasDocumentoRepeticionRecordsets

                    If m_dSetDatos.Tables("ArchivosDocumento").Select("Id_Estructura_Padre = " & drCarpetasDocumentoRepeticion("Id_Estructura")).Length > 0 Then
                        ' Cleared again, so files are counted once per child folder.
                        arFirmasRepetidas.Clear()
                        For Each drArchivosDocumentoRepeticion As DataRow In m_dSetDatos.Tables("ArchivosDocumento").Select("Id_Estructura_Padre = " & drCarpetasDocumentoRepeticion("Id_Estructura"))
                            If Not arFirmasRepetidas.Contains(drArchivosDocumentoRepeticion("Id_Archivo")) Then


                                arFirmasRepetidas.Add(drArchivosDocumentoRepeticion("Id_Archivo"))
                                bIsCertificadoNoEvaluableIntegridad = False
                                Dim dTblCertificados As DataTable = certificadosDocumental.GetCertificadosArchivoGenerico(IO.Path.Combine(m_sRutaEstructuraDocumental, CType(drArchivosDocumentoRepeticion("Ruta"), String)), bIsCertificadoNoEvaluableIntegridad, True, True)

                                If Not dTblCertificados Is Nothing Then


                                    Dim drCertificados As DataRow
                                    For Each drCertificados In dTblCertificados.Rows
                                        drArchivosDocumento = dTblFirmasGenerico.NewRow

                                        drArchivosDocumento("Carpeta") = drCarpetasDocumentoRepeticion("Titulo")
                                        drArchivosDocumento("Archivo") = drArchivosDocumentoRepeticion("Titulo")

                                        drArchivosDocumento("Nombre") = drCertificados("Nombre")
                                        drArchivosDocumento("IdCA") = drCertificados("CA")
                                        drArchivosDocumento("CA") = drCertificados("NombreCA")
                                        drArchivosDocumento("DNI") = drCertificados("NIF")
                                        drArchivosDocumento("RecursoImagen") = drCarpetasDocumentoRepeticion("Recurso_Imagen")
                                        drArchivosDocumento("RutaArchivo") = IO.Path.Combine(m_sRutaEstructuraDocumental, CType(drArchivosDocumentoRepeticion("Ruta"), String))
                                        drArchivosDocumento("Certificado") = drCertificados("Certificado")
                                        drArchivosDocumento("FechaFirma") = drCertificados("FechaFirma")

                                        dTblFirmasGenerico.Rows.Add(drArchivosDocumento)
                                    Next
                                End If

                                ' Inclusión de la fila para el pdf con certificados no evaluables
                                If bIsCertificadoNoEvaluableIntegridad Then
                                    drArchivosDocumento = dTblFirmasGenerico.NewRow

                                    drArchivosDocumento("Carpeta") = drCarpetasDocumentoRepeticion("Titulo")
                                    drArchivosDocumento("Archivo") = drArchivosDocumentoRepeticion("Titulo")

                                    drArchivosDocumento("Nombre") = ResourcesPool.GetString("TextFirmaNoEvaluable")
                                    drArchivosDocumento("IdCA") = -1
                                    drArchivosDocumento("CA") = ""
                                    drArchivosDocumento("DNI") = ""
                                    drArchivosDocumento("RecursoImagen") = drCarpetasDocumentoRepeticion("Recurso_Imagen")
                                    drArchivosDocumento("RutaArchivo") = IO.Path.Combine(m_sRutaEstructuraDocumental, CType(drArchivosDocumentoRepeticion("Ruta"), String))
                                    drArchivosDocumento("Certificado") = Nothing
                                    drArchivosDocumento("FechaFirma") = Now

                                    dTblFirmasGenerico.Rows.Add(drArchivosDocumento)
                                End If

                            End If
                        Next

                    End If

                Next

            Next

            ' Rows come in folder order, then file order within a folder, then certificate order;
            ' GridFirmasGenerico_CellFormatting bands them by comparing Archivo with the row
            ' above, so one file's rows share a band.
            m_frmFormFirmasDocumento.GridFirmasGenerico.DataSource = dTblFirmasGenerico

            m_frmFormFirmasDocumento.GridFirmasGenerico.Columns("RecursoImagen").Visible = False
            m_frmFormFirmasDocumento.GridFirmasGenerico.Columns("RutaArchivo").Visible = False
            ' Certificado and FechaFirma are hidden but ValidarFirmas still reads them through
            ' cell indexes 10 and 11.
            m_frmFormFirmasDocumento.GridFirmasGenerico.Columns("Certificado").Visible = False
            m_frmFormFirmasDocumento.GridFirmasGenerico.Columns("FechaFirma").Visible = False
            m_frmFormFirmasDocumento.GridFirmasGenerico.Columns("IdCA").Visible = False

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            ' Drops the list whatever the outcome; it is used only within this call.
            arFirmasRepetidas = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Crea una tabla para firmas
    ''' </summary>
    ''' <param name="bCarpetas">De carpetas (true) o de archivos (false)</param>
    ''' <param name="bIncluirCertificado">Si incluir el campo del certificado</param>
    ''' <param name="bIncluirFechaFirma">Si incluir el campo de fecha de firma</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CrearTablaFirmas(ByVal bCarpetas As Boolean, Optional ByVal bIncluirCertificado As Boolean = False, Optional ByVal bIncluirFechaFirma As Boolean = False)

        Try

            ' Columns added without a type are String, so IdCA holds text such as "-1", and
            ' ValidarFirmas's Integer cast converts it back.
            Dim dTblFirmas As New DataTable

            ' The order here fixes the table's positions: with bCarpetas False and both options
            ' on, Carpeta, Archivo, Nombre, IdCA, CA, DNI, RecursoImagen, RutaArchivo,
            ' Certificado, FechaFirma are positions 0 to 9.
            dTblFirmas.Columns.Add("Carpeta")
            If bCarpetas Then
                dTblFirmas.Columns.Add("Col.-Nombre")
            Else
                dTblFirmas.Columns.Add("Archivo")
                dTblFirmas.Columns.Add("Nombre")
            End If
            dTblFirmas.Columns.Add("IdCA")
            dTblFirmas.Columns.Add("CA")
            dTblFirmas.Columns.Add("DNI")
            dTblFirmas.Columns.Add("RecursoImagen")
            dTblFirmas.Columns.Add("RutaArchivo")
            If bIncluirCertificado Then
                ' Type.GetType with the full type name gives Byte() here and DateTime below; these
                ' are the only typed columns.
                dTblFirmas.Columns.Add("Certificado", Type.GetType("System.Byte[]"))
            End If
            If bIncluirFechaFirma Then
                dTblFirmas.Columns.Add("FechaFirma", Type.GetType("System.DateTime"))
            End If

            Return dTblFirmas

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Obtiene un array de bytes de una imagen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetBytesImagen(ByVal sImagen As String) As Byte()

        Try

            ' Saves the named resource bitmap into a memory stream as BMP; GetBuffer returns the
            ' stream's internal array, which can be longer than the image written into it.
            Dim ms As New IO.MemoryStream
            Dim bit As Bitmap = ResourcesPool.GetBitmap(sImagen)
            bit.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp)
            Return ms.GetBuffer()

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Band colour of a row, counting the value changes in the given column from row 0.
    ''' </summary>
    Private Function ColorBanda(ByVal grid As DataGridView, ByVal sColumna As String, ByVal iFila As Integer) As Color
        ' Each change of value between neighbouring rows flips the flag, so an odd number of
        ' changes up to iFila gives the alternate colour; for example, Carpeta values X, X, Y, Y,
        ' Z at iFila 4 change at rows 2 and 4, an even count, giving the main colour.
        Dim bAlternado As Boolean = False
        ' An iFila of 0 or less runs no loop and gives the main colour; each call walks every
        ' earlier row, so row n costs n comparisons, and Object.Equals counts two DBNull cells as
        ' equal.
        For i As Integer = 1 To iFila
            If Not Object.Equals(grid.Rows(i - 1).Cells(sColumna).Value, grid.Rows(i).Cells(sColumna).Value) Then
                bAlternado = Not bAlternado
            End If
        Next
        If bAlternado Then Return m_COLOR_ALTERNADO
        Return m_COLOR_PRINCIPAL
    End Function

    ''' <summary>
    ''' Valida las firmas del grid
    ''' </summary>
    Private Function ValidarFirmas()

        Try

            ' Works only on GridFirmasGenerico and writes the result icon and tooltip into cell 0
            ' of each row.
            Dim row As DataGridViewRow

            Dim rta As ComponentesDeServidor.Constantes.TiposErroresValidacionFirmas
            Dim bmp As Bitmap
            Dim strErr As String

            ' Creamo el componente de certificados
            Dim certificadosDocumental As New ComponentesDeServidor.Seguridad.CertificadoTORTAFENServidor

            ' Recorremos el grid
            For Each row In m_frmFormFirmasDocumento.GridFirmasGenerico.Rows

                ' Every row with an empty CA, placeholder or not, is marked not evaluable; only
                ' the other rows are checked against the server component.
                If row.Cells("CA").Value = "" Then
                    row.Cells(0).Value = ResourcesPool.GetBitmap("imgIncorrecto")
                    row.Cells(0).ToolTipText = ResourcesPool.GetString("TextFirmaNoEvaluable")

                Else

                    ' Passes path, certificate bytes, IdCA and signing date by the
                    ' ColumnasGridArchivos positions, and rta is read right after as the outcome,
                    ' so these indexes must stay in step with the column order from
                    ' CrearTablaFirmas.
                    certificadosDocumental.ComprobarValidezFirmasArchivo(CType(row.Cells(9).Value, String),
                                                                         CType(row.Cells(10).Value, Byte()),
                                                                         CType(row.Cells(5).Value, Integer),
                                                                         CType(row.Cells(11).Value, Date),
                                                                          rta)
                    ' Revoked and integrity failures show the incorrect icon, a revocation that
                    ' could not be checked shows the warning icon, and only Valido shows the
                    ' correct icon; each case also sets its tooltip text.
                    Select Case rta
                        Case ComponentesDeServidor.Constantes.TiposErroresValidacionFirmas.Valido
                            strErr = ResourcesPool.GetString("TextCorrecto")
                            bmp = ResourcesPool.GetBitmap("imgCorrecto")

                        Case ComponentesDeServidor.Constantes.TiposErroresValidacionFirmas.CertificadoRevocado
                            strErr = ResourcesPool.GetString("TextCertificadoRevocado")
                            bmp = ResourcesPool.GetBitmap("imgIncorrecto")

                        Case ComponentesDeServidor.Constantes.TiposErroresValidacionFirmas.ImposibleComprobarRevocacion
                            strErr = ResourcesPool.GetString("TextNoComprobadaRevocacion")
                            bmp = ResourcesPool.GetBitmap("Warning-icon")

                        Case ComponentesDeServidor.Constantes.TiposErroresValidacionFirmas.NoCumpleIntegridad
                            strErr = ResourcesPool.GetString("TextNoCumpleIntegridad")
                            bmp = ResourcesPool.GetBitmap("imgIncorrecto")


                    End Select

                    row.Cells(0).Value = bmp
                    row.Cells(0).ToolTipText = strErr
                End If

            Next

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Loads the data and the base path, fills both grids, then validates unless in
    ''' TORNERA mode.
    ''' </summary>
    Friend Sub FormFirmasDocumentoCode_Load()

        ' The order matters: data set, then base path, then grid filling, then validation, since
        ' each step reads what the earlier ones set.
        Try

            Dim rlStructure As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental()

            ' Cargamos los datos necesarios
            m_dSetDatos = New DataSet()
            ' Replaces the empty DataSet just created with the server result, which can be
            ' Nothing; the check below covers that case.
            m_dSetDatos = rlStructure.GetFirmasDocumento(m_iIdExpediente, m_iIdDocumento)

            ' Ruta de la estructura documental
            m_sRutaEstructuraDocumental = rlStructure.DameRutaBaseEstructuraDocumental()

            ' The grids are filled only when the first table has rows; otherwise neither grid is
            ' bound here, and validation still runs over whatever rows GridFirmasGenerico holds.
            If (Not m_dSetDatos Is Nothing AndAlso m_dSetDatos.Tables.Count > 0 AndAlso m_dSetDatos.Tables(0).Rows.Count > 0) Then
                Me.CargarControles()
            End If

            ' In TORNERA mode no validation runs at load and the validate button is hidden;
            ' otherwise validation runs right after the grids are filled.
            If ComponentesDeServidor.Constantes.TORNERA Then
                m_frmFormFirmasDocumento.btnValidar.Visible = False
            Else
                ValidarFirmas()
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Evento del click del botón de validación
    ''' </summary>
    Friend Sub btnValidar_Click()

        Try

            ' Reruns the same checks as at load, overwriting the icon and tooltip in cell 0 of
            ' every row.
            ValidarFirmas()

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Sets icons and the row's band colour on each formatting event, so the style is set again
    ''' whenever any cell of the row is formatted.
    ''' </summary>
    Friend Sub GridFirmasGenerico_CellFormatting(sender As Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)

        Try

            ' In TORNERA mode the validity column always shows the empty icon.
            If e.ColumnIndex = ColumnasGridArchivos.ImgValido And ComponentesDeServidor.Constantes.TORNERA Then
                e.Value = ResourcesPool.GetBitmap("imgIconoVacio")
            ElseIf e.ColumnIndex = ColumnasGridArchivos.ImgCarpeta Then
                ' The folder icon comes from the resource named in the hidden RecursoImagen cell
                ' of the same row.
                e.Value = ResourcesPool.GetBitmap(CType(m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).Cells("RecursoImagen").Value, String))
            End If

            ' Row 0 always starts the main band; negative row indexes match neither branch and
            ' leave the style untouched.
            If e.RowIndex = 0 Then

                m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.BackColor = m_COLOR_PRINCIPAL
                m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = m_COLOR_PRINCIPAL
                m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Color.Black
                m_oColorActual = m_COLOR_PRINCIPAL
            ElseIf e.RowIndex > 0 Then
                ' The colour flips only when the file changes from the previous row. The previous
                ' row's band is recomputed on each event, so repeated events give the same colour. For
                ' example, files A, A, B, C give main, main, alternate, main.
                m_oColorActual = ColorBanda(m_frmFormFirmasDocumento.GridFirmasGenerico, "Archivo", e.RowIndex - 1)
                ' Compares the Archivo values with VB's late-bound comparison on Object; when they
                ' differ the colour flips from the previous row's band, otherwise it stays the
                ' same.
                If m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex - 1).Cells("Archivo").Value <> m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).Cells("Archivo").Value Then
                    If m_oColorActual = m_COLOR_PRINCIPAL Then
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.BackColor = m_COLOR_ALTERNADO
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = m_COLOR_ALTERNADO
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Color.Black
                        m_oColorActual = m_COLOR_ALTERNADO
                    Else
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.BackColor = m_COLOR_PRINCIPAL
                        ' Color.White here is the same value as m_COLOR_PRINCIPAL, so the
                        ' selection colour matches the band.
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = Color.White
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Color.Black
                        m_oColorActual = m_COLOR_PRINCIPAL
                    End If
                Else
                    If m_oColorActual = m_COLOR_PRINCIPAL Then
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.BackColor = m_COLOR_PRINCIPAL
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = m_COLOR_PRINCIPAL
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Color.Black
                    Else
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.BackColor = m_COLOR_ALTERNADO
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = m_COLOR_ALTERNADO
                        m_frmFormFirmasDocumento.GridFirmasGenerico.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Color.Black
                    End If
                End If

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Same banding as GridFirmasGenerico_CellFormatting but on gridFirmasColegiados and keyed on
    ''' Carpeta, so each run of rows with the same folder title forms one band.
    ''' </summary>
    Friend Sub GridFirmasColegiados_CellFormatting(sender As Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)

        Try

            ' Uses the ColumnasGridCarpetasHomogeneas positions, which match ColumnasGridArchivos
            ' at positions 0 and 1.
            If e.ColumnIndex = ColumnasGridCarpetasHomogeneas.ImgValido And ComponentesDeServidor.Constantes.TORNERA Then
                e.Value = ResourcesPool.GetBitmap("imgIconoVacio")
            ElseIf e.ColumnIndex = ColumnasGridCarpetasHomogeneas.ImgCarpeta Then
                e.Value = ResourcesPool.GetBitmap(CType(m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).Cells("RecursoImagen").Value, String))
            End If

            If e.RowIndex = 0 Then

                m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.BackColor = m_COLOR_PRINCIPAL
                m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = m_COLOR_PRINCIPAL
                m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Color.Black
                m_oColorActual = m_COLOR_PRINCIPAL
            ElseIf e.RowIndex > 0 Then
                ' ColorBanda on Carpeta gives the previous row's band, then the same flip-or-keep
                ' rule applies; for example, folders X, X, Y give main, main, alternate.
                m_oColorActual = ColorBanda(m_frmFormFirmasDocumento.gridFirmasColegiados, "Carpeta", e.RowIndex - 1)
                If m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex - 1).Cells("Carpeta").Value <> m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).Cells("Carpeta").Value Then
                    If m_oColorActual = m_COLOR_PRINCIPAL Then
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.BackColor = m_COLOR_ALTERNADO
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = m_COLOR_ALTERNADO
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Color.Black
                        m_oColorActual = m_COLOR_ALTERNADO
                    Else
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.BackColor = m_COLOR_PRINCIPAL
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = Color.White
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Color.Black
                        m_oColorActual = m_COLOR_PRINCIPAL
                    End If
                Else
                    If m_oColorActual = m_COLOR_PRINCIPAL Then
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.BackColor = m_COLOR_PRINCIPAL
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = m_COLOR_PRINCIPAL
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Color.Black
                    Else
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.BackColor = m_COLOR_ALTERNADO
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = m_COLOR_ALTERNADO
                        m_frmFormFirmasDocumento.gridFirmasColegiados.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Color.Black
                    End If
                End If

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Receives GridFirmasGenerico's data errors; the Try holds no statements, so a data error here
    ''' runs no code and is not logged.
    ''' </summary>
    Friend Sub GridFirmasGenerico_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs)

        Try

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

#End Region

End Class

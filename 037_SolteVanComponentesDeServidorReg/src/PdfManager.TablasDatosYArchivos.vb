' Builds parts of a PDF document with iTextSharp: a table of the professional work's data, a paged
' index of the document's folders and files with their page counts, and an XML summary of the same
' record. All of them read the m_dt tables that the class fills elsewhere. CrearTablaArchivos
' walks the EstructuraDocumental rows, using esCarpetaCabecera and esArchivo to choose rows and
' CambiarPagina to budget space. When a page fills, it writes the finished table into Documento
' and starts a new page with a new header. In each method, exceptions are logged once and then
' rethrown as Log.LogSavedException.
Imports System.Xml
Imports System.Data
Imports System.Data.OleDb
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports Generic
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Partial Public Class PdfManager
    Inherits MarshalByRefObject

    ''' <summary>
    ''' The capacity of the first index table in CambiarPagina's row units; later tables use 28.
    ''' </summary>
    ''' <summary>
    ''' The size a placed folder row adds; CambiarPagina reserves 1.7 before placing one.
    ''' </summary>
    Private Const TAMAÑO_FILA_CARPETA As Double = 0.6
    ''' <summary>
    ''' Version string written into the XML declaration that CrearXmlInfo places before the infoDoc
    ''' root.
    ''' </summary>
    Private Const XML_VERSION As String = "1.0"

    ''' <summary>
    ''' Builds the summary table of the professional work: key, number, expediente, document title,
    ''' locations, participating architects and commissioners. It reads only the first row of
    ''' m_dtDocumento and m_dtExpediente, so both must hold at least one row before this is called.
    ''' It reads every row of the address, colegiado and encargante tables. Label and value cells
    ''' are added in pairs, in the order they read on the page.
    ''' </summary>
    Private Function CrearTablaDatos() As PdfPTable
        Dim _DatTable As PdfPTable
        Dim _iDireccion As Integer
        Dim _iColegiado As Integer
        Dim _iAutor As Integer
        Dim _sDatoDireccion As String
        Dim _sDatoColegiado As String
        Dim _sAutor As String
        Dim _sTitDoc As String = ""
        Try
            ' The third GetCelda arguments of the first row, 12, 4 and 4, add up to this table's
            ' 20 columns.
            _DatTable = New PdfPTable(20)
            _DatTable.WidthPercentage = 100
            _DatTable.SpacingBefore = 6
            _DatTable.AddCell(GetCelda("Datos do Traballo profesional:", _
           GetFuente(tipoFuente.courier, 7, colorFuente.negro), 12, 0, 0, 0.5, 0.5, 0, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 1))
            _DatTable.AddCell(GetCelda("Clave:", _
           GetFuente(tipoFuente.courier, 7, colorFuente.negro), 4, 2, 0, 0, 0.5, 0, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 1))
            ' The key is the delegation code, a slash, then the visador value when the document
            ' has one; an empty visador falls back to m_iIdEntidad, so both branches give
            ' "code/identifier".
            If (m_dtDocumento.Rows(0)("visador").ToString = "") Then
                _DatTable.AddCell(GetCelda(m_sCodDelegacionTramite & "/" & m_iIdEntidad, _
                   GetFuente(tipoFuente.helvetica, 7, colorFuente.azulOscuro), 4, 0, 0.5, 0, 0.5, 0, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 1))
            Else
                _DatTable.AddCell(GetCelda(m_sCodDelegacionTramite & "/" & m_dtDocumento.Rows(0)("visador").ToString, _
                   GetFuente(tipoFuente.helvetica, 7, colorFuente.azulOscuro), 4, 0, 0.5, 0, 0.5, 0, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 1))
            End If
            _DatTable.AddCell(GetCelda("•   Nº:", _
                     GetFuente(tipoFuente.helvetica, 7, colorFuente.negro), 5, 0, 0, 0.5, 0, 0, 2, 30, iTextSharp.text.Rectangle.NO_BORDER, 1))
            ' The number cell joins the expediente code and the document id with a comma, e.g.
            ' code 123 and document 7 give "123,7".
            _DatTable.AddCell(GetCelda(m_dtExpediente.Rows(0)("expediente_codigo").ToString & "," & m_dtDocumento.Rows(0)("id_doc").ToString, _
               GetFuente(tipoFuente.helvetica, 7, colorFuente.azulOscuro), CVE_BARCODE_ALTO, 0, 0.5, 0, 0, 0, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 1))
            _DatTable.AddCell(GetCelda("•   Expediente:", _
                     GetFuente(tipoFuente.helvetica, 7, colorFuente.negro), 5, 0, 0, 0.5, 0, 0, 2, 30, iTextSharp.text.Rectangle.NO_BORDER, 1))
            _DatTable.AddCell(GetCelda(m_dtExpediente.Rows(0)("titulo").ToString, _
                  GetFuente(tipoFuente.helvetica, 7, colorFuente.azulOscuro), CVE_BARCODE_ALTO, 0, 0.5, 0, 0, 0, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 1))

            _DatTable.AddCell(GetCelda("•   Documento:", _
                    GetFuente(tipoFuente.helvetica, 7, colorFuente.negro), 5, 0, 0, 0.5, 0, 0, 2, 30, iTextSharp.text.Rectangle.NO_BORDER, 1))

            ' The official name is the base of the title; the modification note and then the
            ' complementary title are appended to it, in that order.
            _sTitDoc = m_dtDocumento.Rows(0)("Nombre_Oficial").ToString
            ' The note is considered only when the modifications table exists, has a row and has
            ' Modificaciones = 1; otherwise the official name stays unchanged.
            If Not m_dtTiposModificaciones Is Nothing AndAlso m_dtTiposModificaciones.Rows.Count > 0 AndAlso m_dtTiposModificaciones.Rows(0)("Modificaciones") = 1 Then
                ' Either building flag takes priority over Documentacion_Adicional, and a
                ' modification with no flag set still gets the visada note. "Documentación
                ' adicional" therefore appears only when Documentacion_Adicional is 1 and both
                ' building flags are not.
                If m_dtTiposModificaciones.Rows(0)("Afectan_Edificacion") = 1 Or m_dtTiposModificaciones.Rows(0)("No_Afectan_Edificacion") = 1 Then
                    _sTitDoc &= " (Modificacións sobre documentación visada)"
                ElseIf m_dtTiposModificaciones.Rows(0)("Documentacion_Adicional") = 1 Then
                    _sTitDoc &= " (Documentación adicional)"
                Else
                    _sTitDoc &= " (Modificacións sobre documentación visada)"
                End If
            End If
            ' A non-empty complementary title goes after any note, e.g. "Name (Documentación
            ' adicional) - Extra".
            If m_dtDocumento.Rows(0)("titulo_complementario").ToString <> "" Then
                _sTitDoc = _sTitDoc & " - " & m_dtDocumento.Rows(0)("titulo_complementario").ToString
            End If

            _DatTable.AddCell(GetCelda(_sTitDoc, _
                  GetFuente(tipoFuente.helvetica, 7, colorFuente.azulOscuro), CVE_BARCODE_ALTO, 0, 0.5, 0, 0, 0, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 1))
            'Direcciones
            For _iDireccion = 0 To m_dtDirecciones.Rows.Count - 1
                ' Only the first address carries the "Localización" label; later ones get an empty
                ' label cell so the values stay in one column. With no address rows, the location
                ' block is left out entirely.
                If _iDireccion = 0 Then
                    _DatTable.AddCell(GetCelda("•   Localización:", _
                        GetFuente(tipoFuente.helvetica, 7, colorFuente.negro), 5, 0, 0, 0.5, 0, 0, 2, 30, iTextSharp.text.Rectangle.NO_BORDER, 1))
                Else
                    _DatTable.AddCell(GetCelda("", _
                                               GetFuente(tipoFuente.helvetica, 7, colorFuente.negro), 5, 0, 0, 0.5, 0, 0, 2, 30, iTextSharp.text.Rectangle.NO_BORDER, 1))
                End If
                ' Street, municipality and postal code are joined with single spaces, and an empty
                ' field still leaves its separating space.
                _sDatoDireccion = m_dtDirecciones.Rows(_iDireccion)("Calle").ToString
                _sDatoDireccion = _sDatoDireccion & " " & m_dtDirecciones.Rows(_iDireccion)("Municipio").ToString
                _sDatoDireccion = _sDatoDireccion & " " & m_dtDirecciones.Rows(_iDireccion)("Cp").ToString
                _DatTable.AddCell(GetCelda(_sDatoDireccion, _
                    GetFuente(tipoFuente.helvetica, 7, colorFuente.azulOscuro), CVE_BARCODE_ALTO, 0, 0.5, 0, 0, 0, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 1))
            Next
            ' The UTM/cadastral row is always written, with an empty value cell.
            _DatTable.AddCell(GetCelda("•   Ref. UTM/Catastral:", _
                        GetFuente(tipoFuente.helvetica, 7, colorFuente.negro), 5, 0, 0, 0.5, 0, 0, 2, 30, iTextSharp.text.Rectangle.NO_BORDER, 1))
            _DatTable.AddCell(GetCelda("", _
                    GetFuente(tipoFuente.helvetica, 7, colorFuente.azulOscuro), CVE_BARCODE_ALTO, 0, 0.5, 0, 0, 0, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 1))

            _DatTable.AddCell(GetCelda("Arquitecto/a(s) participante(s):", _
            GetFuente(tipoFuente.courier, 7, colorFuente.negro), 20, 0, 0.5, 0.5, 0, 0, 2, 2, 1, 1))

            ' A flag, rather than the loop index, decides which architect gets the label. Rows
            ' with a zero percentage are skipped, so the first architect shown need not be row 0.
            Dim _bPrimerColegiado As Boolean = True
            For _iColegiado = 0 To m_dtColegiados.Rows.Count - 1
                If m_dtColegiados.Rows(_iColegiado)("porcentaje").ToString <> 0 Then
                    If _bPrimerColegiado Then
                        _DatTable.AddCell(GetCelda("•   Nome, nº e interv:", _
                                                   GetFuente(tipoFuente.helvetica, 7, colorFuente.negro), 5, 0, 0, 0.5, 0, 0, 2, 30, iTextSharp.text.Rectangle.NO_BORDER, 1))
                        _bPrimerColegiado = False
                    Else
                        _DatTable.AddCell(GetCelda("", _
                                                   GetFuente(tipoFuente.helvetica, 7, colorFuente.negro), 5, 0, 0, 0.5, 0, 0, 2, 30, iTextSharp.text.Rectangle.NO_BORDER, 1))
                    End If
                    ' Each line reads "name - Col: id - function percentage%", e.g. a percentage
                    ' of 50 ends the line with "50%".
                    _sDatoColegiado = m_dtColegiados.Rows(_iColegiado)("nombre").ToString
                    _sDatoColegiado = _sDatoColegiado & " - Col: " & m_dtColegiados.Rows(_iColegiado)("Id_Colegiado_Actual").ToString
                    _sDatoColegiado = _sDatoColegiado & " - " & m_dtColegiados.Rows(_iColegiado)("funcion").ToString
                    _sDatoColegiado = _sDatoColegiado & " " & m_dtColegiados.Rows(_iColegiado)("porcentaje").ToString & "%"
                    _DatTable.AddCell(GetCelda(_sDatoColegiado, _
                        GetFuente(tipoFuente.helvetica, 7, colorFuente.azulOscuro), CVE_BARCODE_ALTO, 0, 0.5, 0, 0, 0, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 1))
                End If
            Next
            _DatTable.AddCell(GetCelda("Encargante(s):", _
           GetFuente(tipoFuente.courier, 7, colorFuente.negro), 20, 0, 0.5, 0.5, 0, 0, 2, 2, 1, 1))

            ' Every commissioner is listed; the NIF is appended after " - " only when it is not
            ' empty.
            For _iAutor = 0 To m_dtEncargantes.Rows.Count - 1
                _sAutor = m_dtEncargantes.Rows(_iAutor)("Nombre").ToString
                If m_dtEncargantes.Rows(_iAutor)("Nif").ToString <> "" Then
                    _sAutor = _sAutor & " - " & m_dtEncargantes.Rows(_iAutor)("Nif").ToString
                End If

                Dim texto As String
                ' As in the address block, only the first commissioner carries the label text.
                If _iAutor = 0 Then
                    texto = "•   Nome:"
                Else
                    texto = ""
                End If
                ' The last commissioner row uses different trailing GetCelda arguments from the
                ' rows before it (0.5 instead of 0 and 6 instead of 1), so changes to the closing
                ' row's appearance belong in this branch.
                If _iAutor = m_dtEncargantes.Rows.Count - 1 Then
                    _DatTable.AddCell(GetCelda(texto, _
                  GetFuente(tipoFuente.helvetica, 7, colorFuente.negro), 5, 0, 0, 0.5, 0, 0.5, 2, 30, iTextSharp.text.Rectangle.NO_BORDER, 6))

                    _DatTable.AddCell(GetCelda(_sAutor, _
                        GetFuente(tipoFuente.helvetica, 7, colorFuente.azulOscuro), CVE_BARCODE_ALTO, 0, 0.5, 0, 0, 0.5, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 6))
                Else
                    _DatTable.AddCell(GetCelda(texto, _
               GetFuente(tipoFuente.helvetica, 7, colorFuente.negro), 5, 0, 0, 0.5, 0, 0, 2, 30, iTextSharp.text.Rectangle.NO_BORDER, 1))

                    _DatTable.AddCell(GetCelda(_sAutor, _
                        GetFuente(tipoFuente.helvetica, 7, colorFuente.azulOscuro), CVE_BARCODE_ALTO, 0, 0.5, 0, 0, 0, 2, 2, iTextSharp.text.Rectangle.NO_BORDER, 1))

                End If

            Next
            Return (_DatTable)
        Catch ex As Log.LogSavedException
            ' Exceptions that were already logged pass through unchanged. Any other exception is
            ' logged here and replaced by a LogSavedException, so each error is logged once and
            ' callers see one exception type.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Builds the file index one folder block after another. Each time a page fills, the finished
    ''' table is written straight into Documento, and the last, still open table is returned for the
    ''' caller to add. _iTamanoActualTabArchivos counts the space used on the current page in
    ''' CambiarPagina's units. _iPaginaTablaActual starts at 3, the page CambiarPagina gives its own
    ''' budget. bVisado is used only to build the header table repeated on each new page.
    ''' </summary>
    Private Function CrearTablaArchivos(Optional ByVal bVisado As Boolean = True) As PdfPTable
        Dim _DatTable As PdfPTable
        Dim _iCarpetas As Integer
        Dim _Estructura As EstructuraDocumental
        Dim _DsEstructura As DataSet
        Dim _DtRowCarpeta As DataRow
        Dim _DtRowArchivo As DataRow
        Dim _sRutaArchivo As String
        Dim _iIdEstructuraModif As Integer
        Dim _iArchivos As Integer
        Dim _iSubCarpetas As Integer
        Dim _iIdSubEstructuraModif As Integer
        Dim _iIdArchivo As Integer
        Dim _sPaginasArchivo As String
        Dim _iTamanoActualTabArchivos As Double = 0
        Dim _iPaginaTablaActual As Integer = 3
        Dim _bUltimaFilaVacia As Boolean = False
        Try
            _DatTable = New PdfPTable(20)
            _DatTable.WidthPercentage = 100
            _DatTable.SpacingBefore = 12

            _Estructura = New EstructuraDocumental
            _DsEstructura = New DataSet
            ' The DataSet supplies the "EstructuraDocumental" table of folders and files and the
            ' "Archivos" table holding each file's path; both are read by name below.
            _DsEstructura = _Estructura.DameEstructura(m_dbtrans, _
                                                       m_iIdExpediente, _
                                                       m_iIdDocumento, 2)
            ' The latest delivery's id is turned into text here and back into an Integer in the
            ' loop; it is the parent id that marks the top-level folders.
            Dim _iUltimaEntrega As String = _Estructura.BuscarUltimaEntrega( _
                                                        m_dbtrans, _
                                                        m_iIdExpediente, _
                                                        m_iIdDocumento).ToString
            'Recorremos las carpetas de Indice
            For _iCarpetas = 0 To _DsEstructura.Tables("EstructuraDocumental").Rows.Count - 1
                ' Every row is tested, and only active directories directly under the latest
                ' delivery whose title differs from the index folder's name start a block.
                _DtRowCarpeta = _DsEstructura.Tables("EstructuraDocumental").Rows(_iCarpetas)
                'Comprobamos si la carpeta es la de cabecera
                If esCarpetaCabecera(_DtRowCarpeta, CType(_iUltimaEntrega, Integer)) Then
                    'Vemos las carpetas y subcarpetas de primer nivel
                    'Comprobamos el tamaño actual para añadir la carpeta a la tabla
                    If CambiarPagina(tipoCelda.carpeta, _iTamanoActualTabArchivos, _iPaginaTablaActual) Then
                        'cerramos la tabla de la pagina
                        'añadimos la celda invisible
                        If Not _bUltimaFilaVacia Then
                            ' Before a page break, an empty full-width row closes the table,
                            ' unless the last row is already the separator that ends a folder
                            ' block, so two blank rows never stack.
                            Dim _celdaInv As PdfPCell = _
                    GetCelda("", _
                    GetFuente(tipoFuente.courier, LEADING, colorFuente.negro), 20, 0, 0, 0, 0.5, 0, _
                    2, 2, _
                    2, 2)
                            _DatTable.AddCell(_celdaInv)
                        End If
                        ' The page break runs in a fixed order: flush the current table, start a
                        ' page, repeat the header table, then open a new 20-column table with the
                        ' running size reset to 0. Breaks before a top-level folder use
                        ' SpacingBefore 16; the inner breaks use 30.
                        Documento.Add(_DatTable)
                        'Añadimos una página
                        Documento.NewPage()
                        'Añadimos la tabla de cabecera
                        Documento.Add(CrearTablaLogoAnexo(bVisado))
                        'Creamos una nueva tabla para los archivos
                        _DatTable = New PdfPTable(20)
                        _DatTable.WidthPercentage = 100
                        _DatTable.SpacingBefore = 16
                        _iPaginaTablaActual += 1
                        _iTamanoActualTabArchivos = 0
                    End If
                    'Insertamos la carpeta
                    Dim _datCelda As PdfPCell = _
                    GetCelda("•   " & _DtRowCarpeta("Titulo"), _
                    GetFuente(tipoFuente.courier, LEADING, colorFuente.negro), 17, 0, 0.5, 0.5, 0.5, 0, _
                    2, 10, _
                    2, 2)
                    ' The folder row pairs the title with the "Nº Páxinas" heading for the page
                    ' counts listed beneath it.
                    _DatTable.AddCell(_datCelda)

                    'añadimos la celda de páginas
                    _datCelda = _
                    GetCelda("Nº Páxinas", _
                    GetFuente(tipoFuente.helvetica, LEADING, colorFuente.negro), 3, 2, 0.5, 0, 0.5, 0, _
                    5, 2, _
                    2, 2)
                    _DatTable.AddCell(_datCelda)

                    'Incrementamos tamaño
                    _iTamanoActualTabArchivos += TAMAÑO_FILA_CARPETA
                    ' A folder adds 0.6 to the counter although CambiarPagina required 1.7 free,
                    ' so a folder is only placed with at least 1.1 units left for the rows after
                    ' it.
                    _bUltimaFilaVacia = False

                    'Buscamos la subcarpetas u archivos de la carpeta seleccionada
                    _iIdEstructuraModif = CType(_DtRowCarpeta("id_Estructura"), Integer)

                    ' Children are found by scanning the whole table for active rows whose parent
                    ' is this folder, so they print in DataSet order and the scan repeats for
                    ' every folder.
                    For _iArchivos = 0 To _DsEstructura.Tables("EstructuraDocumental").Rows.Count - 1
                        _DtRowArchivo = _DsEstructura.Tables("EstructuraDocumental").Rows(_iArchivos)
                        'Cuando no es null accede a los datos del datarow. Si no salta a la siguiente intruccion
                        If Not IsDBNull(_DtRowArchivo("id_Estructura_Padre")) AndAlso _
                        _DtRowArchivo("id_Estructura_Padre") = _iIdEstructuraModif.ToString AndAlso _
                    IsDBNull(_DtRowArchivo("Fecha_Final")) Then
                            ' A child directory gets its own row, followed by the files directly
                            ' inside it; directories nested any deeper are not visited.
                            If _DtRowArchivo("id_tipo_estructura") = TiposEstructuras.DirectorioBasico Or _
                        _DtRowArchivo("id_tipo_estructura") = TiposEstructuras.Directorio Then
                                'Comprobamos el tamaño actual para añadir la subcarpeta a la tabla
                                'comprobamos que hay espacio en la tabla actual
                                If CambiarPagina(tipoCelda.carpeta, _iTamanoActualTabArchivos, _iPaginaTablaActual) Then
                                    'cerramos la tabla de la pagina
                                    'añadimos la celda invisible
                                    If Not _bUltimaFilaVacia Then
                                        Dim _celdaInv As PdfPCell = _
                        GetCelda("", _
                        GetFuente(tipoFuente.courier, LEADING, colorFuente.negro), 20, 0, 0, 0, 0.5, 0, _
                        2, 2, _
                        2, 2)
                                        _DatTable.AddCell(_celdaInv)
                                    End If
                                    Documento.Add(_DatTable)
                                    'Añadimos una página
                                    Documento.NewPage()
                                    'Añadimos la tabla de cabecera
                                    Documento.Add(CrearTablaLogoAnexo(bVisado))
                                    'Creamos una nueva tabla para los archivos
                                    _DatTable = New PdfPTable(20)
                                    _DatTable.WidthPercentage = 100
                                    _DatTable.SpacingBefore = 30
                                    _iPaginaTablaActual += 1
                                    _iTamanoActualTabArchivos = 0
                                End If
                                'Añadimos la subcarpeta
                                _datCelda = _
                                        GetCelda("•   " & _DtRowArchivo("Titulo"), _
                                       GetFuente(tipoFuente.courier, LEADING, colorFuente.negro), 17, 0, 0.5, 0.5, 0.5, 0.5, _
                                       2, 10, _
                                       2, 2)
                                _DatTable.AddCell(_datCelda)
                                'añadimos una celda vacia para las paginas
                                _datCelda = _
                                        GetCelda("", _
                                       GetFuente(tipoFuente.helvetica, LEADING, colorFuente.negro), 3, 2, 0.5, 0.5, 0.5, 0.5, _
                                       5, 2, _
                                       2, 2)
                                _DatTable.AddCell(_datCelda)

                                'Incrementamos tamaño
                                _iTamanoActualTabArchivos += TAMAÑO_FILA_CARPETA
                                _bUltimaFilaVacia = False

                                'Buscamos los archivos cuyo padre es la subcarpeta
                                _iIdSubEstructuraModif = CType(_DtRowArchivo("id_Estructura"), Integer)
                                ' A further full scan, this time for files whose parent is the
                                ' subfolder, filtered by esArchivo.
                                For _iSubCarpetas = 0 To _DsEstructura.Tables("EstructuraDocumental").Rows.Count - 1
                                    Dim _dtRowSubCarpetas As DataRow = _DsEstructura.Tables("EstructuraDocumental").Rows(_iSubCarpetas)
                                    If esArchivo(_dtRowSubCarpetas, _iIdSubEstructuraModif) Then
                                        'buscamos el archivo para saber a que entrega pertenece y coger sus páginas
                                        _iIdArchivo = CType(_dtRowSubCarpetas("Id_Estructura"), Integer)
                                        ' The path comes from the first "Archivos" row with this
                                        ' structure id. Here the page count is read outside any
                                        ' local Try, so an error while reading the PDF ends the
                                        ' whole table through the outer handler.
                                        _sRutaArchivo = CType(_DsEstructura.Tables("Archivos").Select(" id_Estructura=" & _iIdArchivo)(0).Item("ruta"), String)
                                        _sPaginasArchivo = DamePaginasDocPdf(_sRutaArchivo)

                                        'Añadimos el arhivo a la tabla
                                        'Comprobamos el tamaño actual para añadir el archivo a la tabla
                                        'comprobamos que hay espacio en la tabla actual
                                        If CambiarPagina(tipoCelda.archivo, _iTamanoActualTabArchivos, _iPaginaTablaActual) Then
                                            'cerramos la tabla de la pagina
                                            'añadimos la celda invisible
                                            If Not _bUltimaFilaVacia Then
                                                Dim _celdaInv As PdfPCell = _
                                    GetCelda("", _
                                    GetFuente(tipoFuente.courier, LEADING, colorFuente.negro), 20, 0, 0, 0, 0.5, 0, _
                                    2, 2, _
                                    2, 2)
                                                _DatTable.AddCell(_celdaInv)
                                            End If
                                            Documento.Add(_DatTable)
                                            'Añadimos una página
                                            Documento.NewPage()
                                            'Añadimos la tabla de cabecera
                                            Documento.Add(CrearTablaLogoAnexo(bVisado))
                                            'Creamos una nueva tabla para los archivos
                                            _DatTable = New PdfPTable(20)
                                            _DatTable.WidthPercentage = 100
                                            _DatTable.SpacingBefore = 30
                                            _iPaginaTablaActual += 1
                                            _iTamanoActualTabArchivos = 0
                                        End If
                                        'Añadimos el archivo
                                        _datCelda = _
                                                GetCelda(CType(_dtRowSubCarpetas("Titulo"), String), _
                                               GetFuente(tipoFuente.helvetica, 8, colorFuente.negro), 17, 0, 0.5, 0.5, 0.5, 0.5, _
                                               2, 5, _
                                               6, 6)
                                        _DatTable.AddCell(_datCelda)
                                        'añadimos la celda de páginas
                                        _datCelda = _
                                                GetCelda(_sPaginasArchivo, _
                                               GetFuente(tipoFuente.helvetica, 8, colorFuente.negro), 3, 2, 0.5, 0.5, 0.5, 0.5, _
                                               5, 2, _
                                               6, 6)
                                        _DatTable.AddCell(_datCelda)
                                        'Incrementamos tamaño
                                        _iTamanoActualTabArchivos += 0.5
                                        _bUltimaFilaVacia = False
                                    End If
                                Next
                            End If
                            ' Files directly under the top-level folder. This test runs
                            ' independently of the directory test above, and a row matches at most
                            ' one of them.
                            If _DtRowArchivo("id_tipo_estructura") = TiposEstructuras.FicheroBasico Or _
                        _DtRowArchivo("id_tipo_estructura") = TiposEstructuras.Fichero Then
                                'buscamos el archivo para saber a que entrega pertenece y coger sus páginas
                                _iIdArchivo = CType(_DtRowArchivo("Id_Estructura"), Integer)
                                _sRutaArchivo = CType(_DsEstructura.Tables("Archivos").Select(" id_Estructura=" & _iIdArchivo)(0).Item("ruta"), String)
                                ' For these files, a failure to count pages leaves the page cell
                                ' empty, and the file is still listed.
                                Try
                                    _sPaginasArchivo = DamePaginasDocPdf(_sRutaArchivo)
                                Catch ex As Exception
                                    _sPaginasArchivo = ""
                                End Try


                                'Añadimos el arhivo a la tabla
                                'Comprobamos el tamaño actual para añadir el archivo a la tabla
                                'comprobamos que hay espacio en la tabla actual
                                If CambiarPagina(tipoCelda.archivo, _iTamanoActualTabArchivos, _iPaginaTablaActual) Then
                                    'cerramos la tabla de la pagina
                                    'añadimos la celda invisible
                                    If Not _bUltimaFilaVacia Then
                                        Dim _celdaInv As PdfPCell = _
                        GetCelda("", _
                        GetFuente(tipoFuente.courier, LEADING, colorFuente.negro), 20, 0, 0, 0, 0.5, 0, _
                        2, 2, _
                        2, 2)
                                        _DatTable.AddCell(_celdaInv)
                                    End If
                                    Documento.Add(_DatTable)
                                    'Añadimos una página
                                    Documento.NewPage()
                                    'Añadimos la tabla de cabecera
                                    Documento.Add(CrearTablaLogoAnexo(bVisado))
                                    'Creamos una nueva tabla para los archivos
                                    _DatTable = New PdfPTable(20)
                                    _DatTable.WidthPercentage = 100
                                    _DatTable.SpacingBefore = 30
                                    _iPaginaTablaActual += 1
                                    _iTamanoActualTabArchivos = 0
                                End If
                                'Añadimos el archivo
                                _datCelda = _
                                        GetCelda(CType(_DtRowArchivo("Titulo"), String), _
                                       GetFuente(tipoFuente.helvetica, 8, colorFuente.negro), 17, 0, 0.5, 0.5, 0.5, 0, _
                                       2, 5, _
                                       2, 2)
                                _DatTable.AddCell(_datCelda)
                                'añadimos la celda de páginas
                                _datCelda = _
                                        GetCelda(_sPaginasArchivo, _
                                       GetFuente(tipoFuente.helvetica, 8, colorFuente.negro), 3, 2, 0.5, 0, 0.5, 0, _
                                       5, 2, _
                                       2, 2)
                                _DatTable.AddCell(_datCelda)
                                'Incrementamos tamaño
                                _iTamanoActualTabArchivos += 0.5
                                _bUltimaFilaVacia = False
                            End If
                        End If
                    Next
                    'añadimos la celda invisible
                    Dim _celdaInvisible As PdfPCell = _
                        GetCelda("", _
                        GetFuente(tipoFuente.helvetica, 8, colorFuente.negro), 20, 0, 0, 0, 0.5, 0, _
                        2, 2, _
                        6, 6)
                    _DatTable.AddCell(_celdaInvisible)
                    _iTamanoActualTabArchivos += 0.5
                    ' Records that the table ends on the separator, so a following page break adds
                    ' no further blank row.
                    _bUltimaFilaVacia = True
                End If
            Next
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
        ' When no folder matches, this is an empty table with only its width and spacing set.
        Return _DatTable
    End Function

    ''' <summary>
    ''' Decides whether a new row needs a new page. The budget is TAMAÑO_MAXIMO_TABLA_ARCHIVOS on
    ''' page 3 and 28 on any other page, and the free room is the budget minus iTamActual. A folder
    ''' asks for 1.7 and a file for 0.5. E.g. on page 4 with 27.0 used, 1.0 is free: a folder
    ''' returns True and a file returns False. Exactly 0.5 free still fits a file because the test
    ''' is strictly greater.
    ''' </summary>
    Private Function CambiarPagina(ByVal tCelda As tipoCelda, _
        ByVal iTamActual As Double, _
        ByVal iPagActual As Integer) As Boolean
        Dim _dTamEspacioPdf As Double
        Dim _dTamEspacioMaxTabla As Double
        Dim _dTamCeldaNueva As Double
        Try
            'Comprobamos si cabe en la tabla actual
            If iPagActual = 3 Then
                _dTamEspacioMaxTabla = TAMAÑO_MAXIMO_TABLA_ARCHIVOS
            Else
                _dTamEspacioMaxTabla = 28
            End If
            _dTamEspacioPdf = _dTamEspacioMaxTabla - iTamActual
            ' Any other tipoCelda value leaves the request at 0, which fits unless the free room
            ' is already negative.
            Select Case tCelda
                Case tipoCelda.carpeta
                    _dTamCeldaNueva = 1.7
                Case tipoCelda.archivo
                    _dTamCeldaNueva = 0.5
            End Select

            If _dTamCeldaNueva > _dTamEspacioPdf Then
                Return (True)
            Else
                Return (False)
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' True only for an active directory row (Fecha_Final null) whose parent is iIdEstructuraPadre
    ''' and whose trimmed title differs, ignoring case, from m_sNombreCarpetaIndice. A null parent
    ''' gives False before the comparison, and the parent is compared with the id's string form.
    ''' </summary>
    Private Function esCarpetaCabecera(ByVal dRow As DataRow, ByVal iIdEstructuraPadre As Integer) As Boolean
        Try
            If ((dRow("id_tipo_estructura") = TiposEstructuras.DirectorioBasico Or _
                dRow("id_tipo_estructura") = TiposEstructuras.Directorio) AndAlso _
                 Not IsDBNull(dRow("id_Estructura_Padre")) AndAlso _
                 dRow("id_Estructura_Padre") = iIdEstructuraPadre.ToString AndAlso _
            IsDBNull(dRow("Fecha_Final")) AndAlso _
            CType(dRow("Titulo"), String).Trim.ToLower <> m_sNombreCarpetaIndice.Trim.ToLower) Then
                Return (True)
            Else
                Return (False)
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Same test as esCarpetaCabecera but for the two file types, so a file titled like the index
    ''' folder is also left out of the listing.
    ''' </summary>
    Private Function esArchivo(ByVal dRow As DataRow, ByVal iIdEstructuraPadre As Integer) As Boolean
        Try
            If ((dRow("id_tipo_estructura") = TiposEstructuras.FicheroBasico Or _
                dRow("id_tipo_estructura") = TiposEstructuras.Fichero) AndAlso _
                 Not IsDBNull(dRow("id_Estructura_Padre")) AndAlso _
                 dRow("id_Estructura_Padre") = iIdEstructuraPadre.ToString AndAlso _
                 IsDBNull(dRow("Fecha_Final")) AndAlso _
                CType(dRow("Titulo"), String).Trim.ToLower <> m_sNombreCarpetaIndice.Trim.ToLower) Then
                Return (True)
            Else
                Return (False)
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the shared xml field from scratch. It writes a declaration, then an infoDoc root
    ''' holding the expediente code, document number, both titles, the visado date, an emps list of
    ''' addresses and a cols list of colegiado ids. The root is attached only after all its children
    ''' are built, so a failure midway leaves xml with just the declaration.
    ''' </summary>
    Private Sub CrearXmlInfo()
        Try
            Dim _sDatoDireccion As String
            Dim _xmlRoot As System.Xml.XmlElement
            Dim _xmlDeclaration As XmlDeclaration
            Dim _xmlDirecciones As XmlElement
            Dim _xmlColegiados As XmlElement
            Dim _iDireccion As Integer
            Dim _iColegiado As Integer
            xml = New XmlDataDocument
            ' Empty encoding and standalone arguments leave those attributes out of the
            ' declaration, which has to be appended before the root element.
            _xmlDeclaration = xml.CreateXmlDeclaration(XML_VERSION, "", "")
            xml.AppendChild(_xmlDeclaration)
            _xmlRoot = xml.CreateElement("infoDoc")

            CrearElementoXML(xml, _xmlRoot, "codExp", m_dtExpediente.Rows(0)("expediente_codigo").ToString)
            CrearElementoXML(xml, _xmlRoot, "numDoc", m_dtDocumento.Rows(0)("id_doc").ToString)
            CrearElementoXML(xml, _xmlRoot, "titExp", m_dtExpediente.Rows(0)("titulo").ToString)
            ' The XML title comes from the "titulo" column, while the PDF table uses
            ' "Nombre_Oficial" with suffixes, so the two titles can differ.
            CrearElementoXML(xml, _xmlRoot, "titDoc", m_dtDocumento.Rows(0)("titulo").ToString)
            CrearElementoXML(xml, _xmlRoot, "fVisado", m_dtDocumento.Rows(0)("fecha_visado").ToString)

            'Direcciones
            _xmlDirecciones = xml.CreateElement("emps")
            For _iDireccion = 0 To m_dtDirecciones.Rows.Count - 1
                _sDatoDireccion = m_dtDirecciones.Rows(_iDireccion)("Calle").ToString
                _sDatoDireccion = _sDatoDireccion & " " & m_dtDirecciones.Rows(_iDireccion)("Municipio").ToString
                ' Addresses use the same street, municipality and postal code format as the PDF
                ' data table.
                _sDatoDireccion = _sDatoDireccion & " " & m_dtDirecciones.Rows(_iDireccion)("Cp").ToString
                CrearElementoXML(xml, _xmlDirecciones, "emp", _sDatoDireccion)
            Next
            _xmlRoot.AppendChild(_xmlDirecciones)

            'Colegiados
            _xmlColegiados = xml.CreateElement("cols")
            ' Every colegiado is written here, including those with a zero percentage that
            ' CrearTablaDatos leaves out.
            For _iColegiado = 0 To m_dtColegiados.Rows.Count - 1
                CrearElementoXML(xml, _xmlColegiados, "col", m_dtColegiados.Rows(_iColegiado)("Id_Colegiado_Actual").ToString)
            Next
            _xmlRoot.AppendChild(_xmlColegiados)
            xml.AppendChild(_xmlRoot)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

End Class

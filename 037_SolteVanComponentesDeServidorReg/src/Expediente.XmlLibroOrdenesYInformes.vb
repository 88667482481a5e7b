' Part of the Expediente class that prepares data for two printed books of a building file: an XML
' string for the order book and a reshaped DataSet for the incident book. GetXmlDatosLibroOrdenes
' reads a DataSet the caller has already filled (DatosObra, LibrosOrdenes and one table per role).
' From it the method writes a draft flag, the work's description and dates, the next page range
' and the names for each role under one root element. GetDatosLibroIncidencias loads raw rows
' through GetDatosLibroIncidenciasBBDD and copies or derives them into a new DataSet. For each
' role, that DataSet holds only the people of one chosen document, with duplicate names dropped.
' Both methods write unexpected errors to the log once and rethrow them as LogSavedException, and
' they let an already logged LogSavedException pass through unchanged.
Imports System.Data.SqlClient
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Xml
Imports System.IO.Path

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Declaraciones"

#End Region
#Region "Obtener Datos Libro Ordenes"
    ''' <summary>
    ''' Builds the order-book XML and returns it as a string. DatosObra must have at least one row,
    ''' because only Rows(0) is read and an empty table throws. iIdOrden picks which earlier book
    ''' segment the page numbering continues from, and iIdDocumento picks where the role names come
    ''' from: -1 means the current role tables, any other value means the pipe-separated fields of
    ''' that document's LibrosOrdenes row.
    ''' </summary>
    Private Function GetXmlDatosLibroOrdenes(ByVal iIdExpediente As Integer, _
                                                           ByVal iIdDocumento As Integer, _
                                                           ByVal iIdOrden As Integer, _
                                                           ByVal dSet As DataSet, _
                                                           ByVal bEsBorrador As Boolean) As String

        Dim xmlDoc As XmlDocument
        Try
            Dim drEncargante As DataRow
            Dim drLibroOrdenes As DataRow

            xmlDoc = New XmlDocument
            ' The root element is built completely and only attached to the document at the end,
            ' so a failure part way through never leaves a half-filled document to serialize.
            Dim xmlInfoFinalObraCompleta As XmlElement = xmlDoc.CreateElement("InfoLibroOrdenes")
            ' The draft flag is written as 1 or 0, not True or False, so whatever reads the XML
            ' must compare against digits.
            If bEsBorrador Then
                Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Borrador", 1)
            Else
                Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Borrador", 0)
            End If
            Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Descripcion", dSet.Tables("DatosObra").Rows(0).Item("Descripcion"))
            Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Emplazamiento", dSet.Tables("DatosObra").Rows(0).Item("Emplazamiento"))
            ' A null date still produces the element, just with empty text, so the XML always has
            ' the same set of elements. A present date is formatted with ToShortDateString, which
            ' follows the server's current culture.
            If Not dSet.Tables("DatosObra").Rows(0).Item("Fecha_Inicio") Is DBNull.Value Then
                Dim fechaAux As Date = (dSet.Tables("DatosObra").Rows(0).Item("Fecha_Inicio"))
                Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Fecha_Inicio", fechaAux.ToShortDateString)
            Else
                Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Fecha_Inicio", "")
            End If

            If Not dSet.Tables("DatosObra").Rows(0).Item("Fecha_Licencia") Is DBNull.Value Then
                Dim fechaAux As Date = (dSet.Tables("DatosObra").Rows(0).Item("Fecha_Licencia"))
                Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Fecha_Licencia", fechaAux.ToShortDateString)
            Else
                Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Fecha_Licencia", "")
            End If

            If iIdOrden = -1 Then
                'no tiene páginas, aunque pueden añadirse mas tarde
                Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Pagina_Inicial", 1)
                Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Pagina_Final", 50)
            Else

                ' Sorting by Orden_Archivo descending makes the first row the last archived
                ' segment of this order book, and its Pagina_Final is where the new range
                ' continues.
                Dim arrLibroOrdenes() As DataRow = dSet.Tables("LibrosOrdenes").Select("Id_Orden = " & iIdOrden, "Orden_Archivo DESC")
                drLibroOrdenes = If(arrLibroOrdenes.Length > 0, arrLibroOrdenes(0), Nothing)
                ' With no archived row, or one without a final page, the range falls back to 1–50,
                ' the same as when there is no order at all.
                If drLibroOrdenes Is Nothing OrElse drLibroOrdenes.Item("Pagina_Final") Is DBNull.Value Then
                    Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Pagina_Inicial", 1)
                    Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Pagina_Final", 50)
                Else
                    ' Each new segment spans 50 pages after the last one. For example, a stored
                    ' Pagina_Final of 100 gives Pagina_Inicial 101 and Pagina_Final 150.
                    Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Pagina_Inicial", drLibroOrdenes.Item("Pagina_Final") + 1)
                    Utilities.CrearElementoXML(xmlDoc, xmlInfoFinalObraCompleta, "Pagina_Final", drLibroOrdenes.Item("Pagina_Final") + 50)
                End If
            End If

            ' With no document given, each container element gets one child per row of the
            ' matching role table, using the NOMBRE column. An empty role table still produces its
            ' empty container element.
            If iIdDocumento = -1 Then
                'Obtener datos por defecto------------------------------------------------------
                Dim xmlPromotor As XmlElement = xmlDoc.CreateElement("Promotores")
                For Each drEncargante In dSet.Tables("Promotores").Rows()
                    Utilities.CrearElementoXML(xmlDoc, xmlPromotor, "Nombre_Promotor", drEncargante.Item(NOMBRE))
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlPromotor)

                Dim xmlDirectoresObra As XmlElement = xmlDoc.CreateElement("DirectoresObra")
                For Each drEncargante In dSet.Tables("DirectoresObra").Rows()
                    Utilities.CrearElementoXML(xmlDoc, xmlDirectoresObra, "Nombre_Director_Obra", drEncargante.Item(NOMBRE))
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlDirectoresObra)

                Dim xmlDirectoresEjecucion As XmlElement = xmlDoc.CreateElement("DirectoresEjecucion")
                For Each drEncargante In dSet.Tables("DirectoresEjecucion").Rows()
                    Utilities.CrearElementoXML(xmlDoc, xmlDirectoresEjecucion, "Nombre_Director_Ejecucion", drEncargante.Item(NOMBRE))
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlDirectoresEjecucion)

                Dim xmlConstructor As XmlElement = xmlDoc.CreateElement("Constructores")
                For Each drEncargante In dSet.Tables("Constructores").Rows()
                    Utilities.CrearElementoXML(xmlDoc, xmlConstructor, "Nombre_constructor", drEncargante.Item(NOMBRE))
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlConstructor)

                Dim xmlCoordinadoresSS As XmlElement = xmlDoc.CreateElement("CoordinadoresSS")
                For Each drEncargante In dSet.Tables("CoordinadoresSS").Rows()
                    Utilities.CrearElementoXML(xmlDoc, xmlCoordinadoresSS, "Nombre_coordinadorSS", drEncargante.Item(NOMBRE))
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlCoordinadoresSS)

                Dim xmlProyectistas As XmlElement = xmlDoc.CreateElement("Proyectistas")
                For Each drEncargante In dSet.Tables("Proyectistas").Rows()
                    Utilities.CrearElementoXML(xmlDoc, xmlProyectistas, "Nombre_Proyectista", drEncargante.Item(NOMBRE))
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlProyectistas)
            Else

                ' For a given document, the names come from its LibrosOrdenes row, where each role
                ' is stored as one string split on "|". For example, "Ana|Luis" gives two
                ' Nombre_Promotor elements, while an empty or null field gives one empty element.
                ' If no row matches the document, indexing (0) throws, and the error is logged and
                ' rethrown as LogSavedException.
                Dim xmlPromotor As XmlElement = xmlDoc.CreateElement("Promotores")
                Dim arrPromotores() As String = dSet.Tables("LibrosOrdenes").Select("Id_Documento = " & iIdDocumento)(0).Item("Propietario").ToString.Split("|")
                For Each sPromotor As String In arrPromotores
                    Utilities.CrearElementoXML(xmlDoc, xmlPromotor, "Nombre_Promotor", sPromotor)
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlPromotor)


                ' Each role repeats the same Select on LibrosOrdenes. Only the column read and the
                ' element names change, and those element names match the other branch so
                ' consumers see the same structure either way.
                Dim xmlDirectoresObra As XmlElement = xmlDoc.CreateElement("DirectoresObra")
                Dim arrDirectoresObra() As String = dSet.Tables("LibrosOrdenes").Select("Id_Documento = " & iIdDocumento)(0).Item("Arquitecto").ToString.Split("|")
                For Each sDirectorObra As String In arrDirectoresObra
                    Utilities.CrearElementoXML(xmlDoc, xmlDirectoresObra, "Nombre_Director_Obra", sDirectorObra)
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlDirectoresObra)

                Dim xmlDirectoresEjecucion As XmlElement = xmlDoc.CreateElement("DirectoresEjecucion")
                Dim arrDirectoresEjecucion() As String = dSet.Tables("LibrosOrdenes").Select("Id_Documento = " & iIdDocumento)(0).Item("Aparejador").ToString.Split("|")
                For Each sDirectorEjecucion As String In arrDirectoresEjecucion
                    Utilities.CrearElementoXML(xmlDoc, xmlDirectoresEjecucion, "Nombre_Director_Ejecucion", sDirectorEjecucion)
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlDirectoresEjecucion)

                Dim xmlConstructor As XmlElement = xmlDoc.CreateElement("Constructores")
                Dim arrConstructores() As String = dSet.Tables("LibrosOrdenes").Select("Id_Documento = " & iIdDocumento)(0).Item("Constructor").ToString.Split("|")
                For Each sConstructor As String In arrConstructores
                    Utilities.CrearElementoXML(xmlDoc, xmlConstructor, "Nombre_constructor", sConstructor)
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlConstructor)

                Dim xmlCoordinadoresSS As XmlElement = xmlDoc.CreateElement("CoordinadoresSS")
                Dim arrCoordinadoresSS() As String = dSet.Tables("LibrosOrdenes").Select("Id_Documento = " & iIdDocumento)(0).Item("Coordinador_SS").ToString.Split("|")
                For Each CoordinadorSS As String In arrCoordinadoresSS
                    Utilities.CrearElementoXML(xmlDoc, xmlCoordinadoresSS, "Nombre_coordinadorSS", CoordinadorSS)
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlCoordinadoresSS)

                Dim xmlProyectistas As XmlElement = xmlDoc.CreateElement("Proyectistas")
                Dim arrProyectistas() As String = dSet.Tables("LibrosOrdenes").Select("Id_Documento = " & iIdDocumento)(0).Item("Proyectista").ToString.Split("|")
                For Each sProyectista As String In arrProyectistas
                    Utilities.CrearElementoXML(xmlDoc, xmlProyectistas, "Nombre_Proyectista", sProyectista)
                Next
                xmlInfoFinalObraCompleta.AppendChild(xmlProyectistas)

            End If

            'Añadir elementos al documento
            xmlDoc.AppendChild(xmlInfoFinalObraCompleta)

            ' OuterXml serializes only the root element and its children; no XML declaration is
            ' added, because none was created.
            Return xmlDoc.OuterXml
        Catch ex As LogSavedException
            ' A LogSavedException means the error was logged further down already, so it is passed
            ' on without being logged a second time.
            Throw ex
        Catch ex As Exception
            ' Any other exception is written to the log here and replaced by LogSavedException.
            ' The caller therefore gets no original detail, but the log file has it.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            xmlDoc = Nothing
        End Try
    End Function
#End Region
#Region "Informes"

    ''' <summary>
    ''' Returns a new DataSet for the incident book report. iIdioma is only passed on to the
    ''' database query. When iIdDocumento is -1, each role list is taken from the most recently
    ''' stamped document of certain phases. Otherwise that document is used for every role.
    ''' </summary>
    Public Function GetDatosLibroIncidencias(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, iIdioma As Integer) As DataSet
        Dim dSetDatosLibroIncidencias As DataSet
        Try
            dSetDatosLibroIncidencias = GetDatosLibroIncidenciasBBDD(iIdExpediente, iIdioma)

            'Creo un nuevo DataSet.
            Dim dSet As New DataSet

            'Obtengo la tabla de datos del Libro de Incidencias
            If Not dSetDatosLibroIncidencias.Tables("LibrosIncidencias") Is Nothing Then
                ' The table is copied because a DataTable can belong to only one DataSet, so
                ' adding the original to dSet would throw.
                dSet.Tables.Add(dSetDatosLibroIncidencias.Tables("LibrosIncidencias").Copy)
            End If

            'Obtengo los Datos Obra
            Dim dtDatosObra As New DataTable("DatosObra")
            ' The date columns are added without a type and so default to String. The stamp date
            ' stored later is therefore kept as text, not as a Date.
            dtDatosObra.Columns.Add("Codigo_Expediente", GetType(String))
            dtDatosObra.Columns.Add("Descripcion", GetType(String))
            dtDatosObra.Columns.Add("Emplazamiento", GetType(String))
            dtDatosObra.Columns.Add("Fecha_aprobacion")
            dtDatosObra.Columns.Add("Fecha_Presentacion")
            dtDatosObra.Columns.Add("Fecha")
            dtDatosObra.Columns.Add("Fecha_Finalizacion")
            dtDatosObra.Columns.Add("Motivo_Solicitud", GetType(String))
            dtDatosObra.Columns.Add("Fecha_Visado_Ultimo_Proyecto_Ejecucion")

            Dim rowNuevoDatosObra, rowDatosEncargante As DataRow
            Dim sXmlDireccion As String

            rowNuevoDatosObra = dtDatosObra.NewRow
            ' Descripcion and the address pieces come from the first row of their tables, so both
            ' tables must have at least one row.
            rowNuevoDatosObra.Item("Codigo_Expediente") = DameExpedienteCodigo(iIdExpediente)
            rowNuevoDatosObra.Item("Descripcion") = dSetDatosLibroIncidencias.Tables(TABLA_EXPEDIENTE).Rows(0).Item(TITULO)
            sXmlDireccion = dSetDatosLibroIncidencias.Tables(TABLA_DIRECCIONES).Rows(0).Item("Calle")
            ' The location is assembled from street, optional postcode, municipality and optional
            ' cadastral reference. For example, Calle "Mayor 1", Cp 28001, Municipio "Lugo" and an
            ' empty Georeferencia give "Mayor 1, 28001, Ayuntamiento de Lugo".
            If Not dSetDatosLibroIncidencias.Tables(TABLA_DIRECCIONES).Rows(0).Item("Cp") Is DBNull.Value Then sXmlDireccion &= ", " & dSetDatosLibroIncidencias.Tables(TABLA_DIRECCIONES).Rows(0).Item("Cp")
            sXmlDireccion &= ", Ayuntamiento de " & dSetDatosLibroIncidencias.Tables(TABLA_DIRECCIONES).Rows(0).Item("Municipio")
            If dSetDatosLibroIncidencias.Tables(TABLA_DIRECCIONES).Rows(0).Item("Georeferencia") <> "" Then _
            sXmlDireccion &= " - Ref. Cat:       " & dSetDatosLibroIncidencias.Tables(TABLA_DIRECCIONES).Rows(0).Item("Georeferencia")
            rowNuevoDatosObra.Item("Emplazamiento") = sXmlDireccion
            ' These report dates are deliberately left null, and Motivo_Solicitud is left as an
            ' empty string.
            rowNuevoDatosObra.Item("Fecha_aprobacion") = DBNull.Value
            rowNuevoDatosObra.Item("Fecha_presentacion") = DBNull.Value
            rowNuevoDatosObra.Item("Fecha") = DBNull.Value
            rowNuevoDatosObra.Item("Fecha_Finalizacion") = DBNull.Value
            rowNuevoDatosObra.Item("Motivo_Solicitud") = ""


            ' The stamp date of the last phase-3 document is taken from the current collegiate
            ' rows first and from the antecedent table only when the current rows have none.
            If dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & 3).Length > 0 Then
                rowNuevoDatosObra.Item("Fecha_Visado_Ultimo_Proyecto_Ejecucion") = dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS).Select("Ordinal_Fase = " & 3, "Fecha_Visado DESC")(0).Item("Fecha_Visado")
            Else
                ' When the antecedent table exists but has no stamped phase-3 row, the column is
                ' left at the new row's default. When that table is missing, it is set to DBNull
                ' explicitly.
                If Not dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS_ANTECEDENTE) Is Nothing Then
                    If dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & 3).Length > 0 Then
                        rowNuevoDatosObra.Item("Fecha_Visado_Ultimo_Proyecto_Ejecucion") = dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("Ordinal_Fase = " & 3, "Fecha_Visado DESC")(0).Item("Fecha_Visado")
                    End If
                Else
                    rowNuevoDatosObra.Item("Fecha_Visado_Ultimo_Proyecto_Ejecucion") = DBNull.Value
                End If

            End If
            ' The row is added only after all its fields are set, so DatosObra always ends up with
            ' exactly one row.
            dtDatosObra.Rows.Add(rowNuevoDatosObra)
            dSet.Tables.Add(dtDatosObra)


            'A continuación cargo los datos de cada uno de los encargantes 
            'necesarios para el informe.

            'En caso de que el iIdDocumento este vacío, buscamos el último documento
            'de cada fase en la que este firmado.
            'En caso de que no siempre tendremos el del anterior.
            'En cambio, si el iIdDocumento viene informado, lo más probable es que 
            'el usuario que imprime este documento lo hace antes de almacenarlo y 
            'entonces obtendremos los últimos datos introducidos que es lo que se 
            'pretende.


            'El promotor
            Dim dtPromotor As New DataTable("Promotores")
            dtPromotor.Columns.Add(NOMBRE, GetType(String))
            dtPromotor.Columns.Add("Nif", GetType(String))
            dtPromotor.Columns.Add("Id_Entidad", GetType(Integer))
            'busco si hay documento
            Dim iIdDocumentoAux As Integer = -1
            Dim iIdDocumentoAuxAsistente As Integer = -1
            If iIdDocumento = -1 Then
                ' Only phases 0 and 3 are searched, in that order, for the promoter. Within each
                ' phase the current table is tried before the antecedent one, and the first hit
                ' ends the search. So if phase 0 has a stamped document only in the antecedent
                ' table, that document wins over a phase-3 document in the current table.
                For i As Integer = 0 To 3
                    If i <> 2 AndAlso _
                       i <> 1 Then

                        If dSetDatosLibroIncidencias.Tables(TABLA_ENCARGANTES).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & i).Length > 0 Then
                            ' The first row of this Select, sorted by Fecha_Visado descending,
                            ' belongs to the most recently stamped document of the phase.
                            iIdDocumentoAux = dSetDatosLibroIncidencias.Tables(TABLA_ENCARGANTES).Select("Ordinal_Fase = " & i, "Fecha_Visado DESC")(0).Item("Id_Documento")
                            Exit For
                        Else
                            If Not dSetDatosLibroIncidencias.Tables(TABLA_ENCARGANTES_ANTECEDENTE) Is Nothing Then
                                If dSetDatosLibroIncidencias.Tables(TABLA_ENCARGANTES_ANTECEDENTE).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & i).Length > 0 Then
                                    iIdDocumentoAuxAsistente = dSetDatosLibroIncidencias.Tables(TABLA_ENCARGANTES_ANTECEDENTE).Select("Ordinal_Fase = " & i, "Fecha_Visado DESC")(0).Item("Id_Documento")
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            Else
                ' A document passed in by the caller is always looked up in the current table,
                ' never in the antecedent one.
                iIdDocumentoAux = iIdDocumento
            End If

            'Cargo los datos del encargante:
            Dim sTabla As String
            Dim iId As Integer
            ' If neither search found anything, the Select below runs with Id_Documento = -1.
            ' Unless some row carries -1, that leaves the table empty.
            If iIdDocumentoAux <> -1 Then
                sTabla = TABLA_ENCARGANTES
                iId = iIdDocumentoAux
            ElseIf iIdDocumentoAuxAsistente <> -1 Then
                sTabla = TABLA_ENCARGANTES_ANTECEDENTE
                iId = iIdDocumentoAuxAsistente
            Else
                sTabla = TABLA_ENCARGANTES
                iId = iIdDocumentoAux
            End If
            For Each rowDatosEncargante In dSetDatosLibroIncidencias.Tables(sTabla).Select("Id_Documento = " & iId)
                ' Names are deduplicated through a filter expression, so single quotes are doubled
                ' to keep the literal valid. For example, O'Neil becomes 'O''Neil'.
                If dtPromotor.Select(NOMBRE & " = '" & rowDatosEncargante.Item(NOMBRE).ToString.Replace("'", "''") & "'").Length = 0 Then
                    ' rowNuevoDatosObra is reused for new rows of other tables. The DatosObra row
                    ' was already added, so pointing the variable elsewhere does not change it.
                    rowNuevoDatosObra = dtPromotor.NewRow
                    rowNuevoDatosObra.Item(NOMBRE) = rowDatosEncargante.Item(NOMBRE)
                    rowNuevoDatosObra.Item("Nif") = rowDatosEncargante.Item("Nif")
                    rowNuevoDatosObra.Item("Id_Entidad") = rowDatosEncargante.Item("Id_Entidad")
                    dtPromotor.Rows.Add(rowNuevoDatosObra)
                End If
            Next
            dSet.Tables.Add(dtPromotor)

            ' Works directors use the same search, but only phase 2 is skipped, so phases 0, 1 and
            ' 3 are tried in that order.
            Dim dtDirectoresObra As New DataTable("DirectoresObra")
            dtDirectoresObra.Columns.Add(NOMBRE, GetType(String))
            dtDirectoresObra.Columns.Add("Id_Colegiado", GetType(Integer))
            'busco si hay documento
            iIdDocumentoAux = -1
            iIdDocumentoAuxAsistente = -1
            If iIdDocumento = -1 Then
                For i As Integer = 0 To 3
                    If i <> 2 Then

                        If dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & i).Length > 0 Then
                            iIdDocumentoAux = dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS).Select("Ordinal_Fase = " & i, "Fecha_Visado DESC")(0).Item("Id_Documento")
                            Exit For
                        Else
                            If Not dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS_ANTECEDENTE) Is Nothing Then
                                If dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & i).Length > 0 Then
                                    iIdDocumentoAuxAsistente = dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("Ordinal_Fase = " & i, "Fecha_Visado DESC")(0).Item("Id_Documento")
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            Else
                iIdDocumentoAux = iIdDocumento
            End If

            'Cargo los datos del encargante:
            If iIdDocumentoAux <> -1 Then
                sTabla = TABLA_COLEGIADOS
                iId = iIdDocumentoAux
            ElseIf iIdDocumentoAuxAsistente <> -1 Then
                sTabla = TABLA_COLEGIADOS_ANTECEDENTE
                iId = iIdDocumentoAuxAsistente
            Else
                sTabla = TABLA_COLEGIADOS
                iId = iIdDocumentoAux
            End If
            ' Only rows with Firma = 1 count as directors. A row qualifies either by its
            ' Id_Funcion or by a "D" in its comma-separated Codigo, each entry trimmed first. For
            ' example, "A, D" splits into "A" and " D", and " D" matches after trimming.
            For Each rowDatosEncargante In dSetDatosLibroIncidencias.Tables(sTabla).Select("Firma = 1 AND Id_Documento = " & iId)
                Dim bEsDA As Boolean = False
                If dtDirectoresObra.Select(NOMBRE & " = '" & rowDatosEncargante.Item(NOMBRE).ToString.Replace("'", "''") & "'").Length = 0 Then

                    If rowDatosEncargante.Item("Id_Funcion") = Constantes.NuevasFuncionesDeColegiado.DirectorObra Then
                        bEsDA = True
                    Else
                        If Not rowDatosEncargante.Item("Codigo") Is DBNull.Value Then
                            Dim arrFunciones() As String = rowDatosEncargante.Item("Codigo").ToString.Split(",")
                            For Each funcion As String In arrFunciones
                                If funcion.Trim = "D" Then
                                    bEsDA = True
                                End If
                            Next
                        End If
                    End If

                    If bEsDA Then
                        rowNuevoDatosObra = dtDirectoresObra.NewRow
                        rowNuevoDatosObra.Item(NOMBRE) = rowDatosEncargante.Item(NOMBRE)
                        rowNuevoDatosObra.Item("Id_Colegiado") = rowDatosEncargante.Item("Id_Colegiado")
                        dtDirectoresObra.Rows.Add(rowNuevoDatosObra)
                    End If
                End If
            Next
            dSet.Tables.Add(dtDirectoresObra)


            ' These role tables are returned empty, with only a NOMBRE column, so the report
            ' always finds them.
            Dim dtDirectoresEjecucion As New DataTable("DirectoresEjecucion")
            dtDirectoresEjecucion.Columns.Add(NOMBRE, GetType(String))
            dSet.Tables.Add(dtDirectoresEjecucion)

            'Constructor
            Dim dtConstructor As New DataTable("Constructores")
            dtConstructor.Columns.Add(NOMBRE, GetType(String))
            dSet.Tables.Add(dtConstructor)

            'Coordinador SS
            Dim dtCoordinadorSS As New DataTable("CoordinadoresSS")
            dtCoordinadorSS.Columns.Add(NOMBRE, GetType(String))
            dSet.Tables.Add(dtCoordinadorSS)

            Dim dtCoordinadoresSSProyecto As New DataTable("CoordinadoresSSProyecto")
            dtCoordinadoresSSProyecto.Columns.Add(NOMBRE, GetType(String))
            dSet.Tables.Add(dtCoordinadoresSSProyecto)
            Dim dtAutoresSSProyecto As New DataTable("AutoresSSProyecto")
            dtAutoresSSProyecto.Columns.Add(NOMBRE, GetType(String))
            dSet.Tables.Add(dtAutoresSSProyecto)

            ' The table name here is lowercase "proyectistas", unlike the "Proyectistas" table
            ' read by GetXmlDatosLibroOrdenes. Its document search again covers only phases 0 and
            ' 3.
            Dim dtProyectistas As New DataTable("proyectistas")
            dtProyectistas.Columns.Add(NOMBRE, GetType(String))
            dtProyectistas.Columns.Add("Id_Colegiado", GetType(Integer))
            'busco si hay documento
            iIdDocumentoAux = -1
            iIdDocumentoAuxAsistente = -1
            If iIdDocumento = -1 Then
                For i As Integer = 0 To 3
                    If i <> 2 _
                        AndAlso i <> 1 Then

                        If dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & i).Length > 0 Then
                            iIdDocumentoAux = dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS).Select("Ordinal_Fase = " & i, "Fecha_Visado DESC")(0).Item("Id_Documento")
                            Exit For
                        Else
                            If Not dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS_ANTECEDENTE) Is Nothing Then
                                If dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & i).Length > 0 Then
                                    iIdDocumentoAuxAsistente = dSetDatosLibroIncidencias.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("Ordinal_Fase = " & i, "Fecha_Visado DESC")(0).Item("Id_Documento")
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            Else
                iIdDocumentoAux = iIdDocumento
            End If

            'Cargo los datos del encargante:
            If iIdDocumentoAux <> -1 Then
                sTabla = TABLA_COLEGIADOS
                iId = iIdDocumentoAux
            ElseIf iIdDocumentoAuxAsistente <> -1 Then
                sTabla = TABLA_COLEGIADOS_ANTECEDENTE
                iId = iIdDocumentoAuxAsistente
            Else
                sTabla = TABLA_COLEGIADOS
                iId = iIdDocumentoAux
            End If
            ' Rows of Id_Tipo_Colegiado 2 are excluded. Sorting by Id_Colegiado descending means
            ' that, when names repeat, the deduplication keeps the row with the highest
            ' Id_Colegiado.
            For Each rowDatosEncargante In dSetDatosLibroIncidencias.Tables(sTabla).Select("Id_Tipo_Colegiado <> 2 AND Id_Documento = " & iId, "Id_Colegiado DESC")
                ' A type 1 row is considered only when it is signed, with Firma other than 0.
                If (rowDatosEncargante.Item("Id_Tipo_Colegiado") = 1) AndAlso (rowDatosEncargante.Item("Firma") = 0) Then
                    'El Técnico Coordinador nunca puede ser Redactor de Documento ni Proyectista
                    Continue For
                End If
                Dim bEsProyectista As Boolean = False
                If dtProyectistas.Select(NOMBRE & " = '" & rowDatosEncargante.Item(NOMBRE).ToString.Replace("'", "''") & "'").Length = 0 Then

                    ' A row counts as designer either by its Id_Funcion or by an "A" entry in its
                    ' comma-separated Codigo, checked the same way as for directors.
                    If rowDatosEncargante.Item("Id_Funcion") = Constantes.NuevasFuncionesDeColegiado.Proyectista Then
                        bEsProyectista = True
                    Else
                        If Not rowDatosEncargante.Item("Codigo") Is DBNull.Value Then
                            Dim arrFunciones() As String = rowDatosEncargante.Item("Codigo").ToString.Split(",")
                            For Each funcion As String In arrFunciones
                                If funcion.Trim = "A" Then
                                    bEsProyectista = True
                                End If
                            Next
                        End If
                    End If

                    If bEsProyectista Then
                        rowNuevoDatosObra = dtProyectistas.NewRow
                        rowNuevoDatosObra.Item(NOMBRE) = rowDatosEncargante.Item(NOMBRE)
                        rowNuevoDatosObra.Item("Id_Colegiado") = rowDatosEncargante.Item("Id_Colegiado")
                        dtProyectistas.Rows.Add(rowNuevoDatosObra)
                    End If
                End If
            Next

            dSet.Tables.Add(dtProyectistas)

            ' The caller receives DatosObra, Promotores, DirectoresObra, proyectistas, the empty
            ' role tables and, when it was loaded, a copy of LibrosIncidencias.
            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Only the local reference is cleared here; the source DataSet is not disposed by this
            ' method.
            dSetDatosLibroIncidencias = Nothing
        End Try
    End Function

#End Region

End Class

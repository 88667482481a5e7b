' Builds XML histories of case files (expedientes), their documents, attached files and
' diligencias from an already filled DataSet, and records a request for a CFO diligencia. The two
' builders share one pattern: they walk a parent table of expedientes, pick each one's documents,
' files and diligencia rows with DataTable.Select filters on Id_Expediente and Id_Documento, and
' return the document as an OuterXml string. Errors in the builders and in the retained-state
' method are logged once and rethrown as LogSavedException. SolicitarDiligenciaCFO works through
' one DBCentral transaction: it updates the CFO diligencia state, starts the trámite if no row
' exists yet, moves the document state, then commits, or rolls back and returns False.
Imports System.Linq
Imports Generic.Databases
Imports Generic.Databases.Constantes
Imports System.Data.OleDb
Imports System.Xml
Imports Generic.ServiceComponents
Imports Generic.Querys
Imports Generic.ServiceComponents.Contants
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Data
Imports SolteVan.ComponentesDeServidor.Consultas
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Metodos Publicos"

#Region "HistoricoTramites"
    ''' <summary>
    ''' Needs the tables Tramites_Exps, Tramites_Docs, Tramites_Archs and Tramites_Dils in dSet,
    ''' while Tramites_Dils_Historico is optional. DataTableCollection returns Nothing for a missing
    ''' name, so a missing required table raises a NullReferenceException that the Catch at the end
    ''' logs and turns into LogSavedException. The output nests as HistoricoTramites &gt;
    ''' Expedientes &gt; Expediente &gt; Documentos &gt; Documento &gt; Archivos and Diligencias.
    ''' </summary>
    Private Function GetXmlInfoAparejadorTramites(ByVal dSet As DataSet) As String
        Try
            Dim xmlDocResultado As XmlDocument
            xmlDocResultado = New XmlDocument

            Dim xmlRoot As XmlElement
            xmlRoot = xmlDocResultado.CreateElement("HistoricoTramites")

            Dim xmlExpedientes As XmlElement
            xmlExpedientes = xmlDocResultado.CreateElement("Expedientes")

            Dim rowExpediente As DataRow
            Dim rowDocumento As DataRow
            Dim rowArchivo As DataRow
            Dim rowDiligencia As DataRow
            Dim rowDiligenciaHistorico As DataRow

            Dim xmlExpediente As XmlElement
            Dim xmlDocumentos As XmlElement
            Dim xmlDocumento As XmlElement
            Dim xmlArchivos As XmlElement
            Dim xmlDiligencias As XmlElement
            Dim xmlDiligencia As XmlElement
            Dim xmlArchivo As XmlElement

            ' Tracks which Id_Expediente values have already been written. Tramites_Exps can hold
            ' several rows for one expediente, and only the first of them yields an Expediente
            ' element. Child rows are fetched by id, not taken from the repeated rows, so
            ' documents are not duplicated. Example: ids 7, 7, 9 give two Expediente elements, 7
            ' then 9.
            Dim arrExpCod As New ArrayList()

            For Each rowExpediente In dSet.Tables("Tramites_Exps").Rows

                If Not (arrExpCod.Contains(rowExpediente("Id_Expediente"))) Then
                    arrExpCod.Add(rowExpediente("Id_Expediente"))
                    xmlExpediente = xmlDocResultado.CreateElement("Expediente")

                    'Se crea el nodo CodigoExpediente y se inserta como hijo de Expediente
                    CrearElementoXML(xmlDocResultado, xmlExpediente, "CodigoExpediente", CStr(rowExpediente("Expediente_Codigo")))
                    ' Expediente_Codigo, Id_Expediente, Titulo and Domicilio go through CStr with
                    ' no null check. A DBNull in any of them makes CStr throw, which aborts the
                    ' whole build through the Catch below.
                    CrearElementoXML(xmlDocResultado, xmlExpediente, "IdExpediente", CStr(rowExpediente("Id_Expediente")))
                    CrearElementoXML(xmlDocResultado, xmlExpediente, "Titulo", CStr(rowExpediente("Titulo")))
                    CrearElementoXML(xmlDocResultado, xmlExpediente, "Domicilio", CStr(rowExpediente("Domicilio")))

                    xmlDocumentos = xmlDocResultado.CreateElement("Documentos")

                    ' The filter is built as text with the id unquoted, for example
                    ' "Id_Expediente=7". That matches the column as a number.
                    For Each rowDocumento In dSet.Tables("Tramites_Docs").Select("Id_Expediente=" & rowExpediente("Id_Expediente"))
                        xmlDocumento = xmlDocResultado.CreateElement("Documento")

                        CrearElementoXML(xmlDocResultado, xmlDocumento, "IdDocumento", CStr(rowDocumento("Id_Documento")))
                        CrearElementoXML(xmlDocResultado, xmlDocumento, "Titulo", CStr(rowDocumento("Titulo")))
                        CrearElementoXML(xmlDocResultado, xmlDocumento, "TituloComplementario", CStr(rowDocumento("Titulo_Complementario")))
                        ' IIf evaluates both branches, which is harmless here because neither has
                        ' side effects. A non-null date is turned into text by CStr using the
                        ' server's current culture, and a null one becomes an empty FechaVisado.
                        CrearElementoXML(xmlDocResultado, xmlDocumento, "FechaVisado", CStr(IIf(rowDocumento("Fecha_Visado") Is DBNull.Value, "", rowDocumento("Fecha_Visado"))))
                        ' Fecha_Alta has no DBNull check, unlike Fecha_Visado, so every document
                        ' row must carry it.
                        CrearElementoXML(xmlDocResultado, xmlDocumento, "FechaAltaTramite", CStr(rowDocumento("Fecha_Alta")))
                        ' A null price still writes an empty Precio element. This keeps the
                        ' element present in every Documento. Codigo_BELLAREX and the dates below
                        ' follow the same rule.
                        If rowDocumento("Precio") IsNot DBNull.Value Then
                            CrearElementoXML(xmlDocResultado, xmlDocumento, "Precio", CStr(rowDocumento("Precio")))
                        Else
                            CrearElementoXML(xmlDocResultado, xmlDocumento, "Precio", "")
                        End If

                        If rowDocumento("Codigo_BELLAREX") IsNot DBNull.Value Then
                            CrearElementoXML(xmlDocResultado, xmlDocumento, "Codigo_BELLAREX", CStr(rowDocumento("Codigo_BELLAREX")))
                        Else
                            CrearElementoXML(xmlDocResultado, xmlDocumento, "Codigo_BELLAREX", "")
                        End If

                        ' Id_Tratamiento_Formato is written without a null check, so it is
                        ' required on every document row.
                        CrearElementoXML(xmlDocResultado, xmlDocumento, "Id_Tratamiento_Formato", CStr(rowDocumento("Id_Tratamiento_Formato")))

                        xmlArchivos = xmlDocResultado.CreateElement("Archivos")
                        ' Files are matched on both ids, so a file belongs to one document of one
                        ' expediente, for example "Id_Expediente=7 AND Id_Documento=3".
                        For Each rowArchivo In dSet.Tables("Tramites_Archs").Select("Id_Expediente=" & rowExpediente("Id_Expediente") & " AND Id_Documento=" & rowDocumento("Id_Documento"))
                            xmlArchivo = xmlDocResultado.CreateElement("Archivo")

                            CrearElementoXML(xmlDocResultado, xmlArchivo, "IdArchivo", CStr(rowArchivo("Id_Archivo")))
                            CrearElementoXML(xmlDocResultado, xmlArchivo, "IdTipoArchivo", CStr(rowArchivo("Id_Tipo_Archivo_CFO")))
                            CrearElementoXML(xmlDocResultado, xmlArchivo, "TipoArchivo", CStr(rowArchivo("Nombre")))
                            CrearElementoXML(xmlDocResultado, xmlArchivo, "FechaAltaArchivo", CStr(rowArchivo("Fecha_Alta")))
                            ' NombreArchivo holds whatever IOUtils.GetFileNameFromPath returns for
                            ' the Ruta column, not the raw Ruta value.
                            CrearElementoXML(xmlDocResultado, xmlArchivo, "NombreArchivo", IOUtils.GetFileNameFromPath(CStr(rowArchivo("Ruta"))))

                            xmlArchivos.AppendChild(xmlArchivo)
                        Next
                        ' Archivos is appended even when no file row matched. Every Documento
                        ' therefore has an Archivos element, possibly empty.
                        xmlDocumento.AppendChild(xmlArchivos)

                        ' One Diligencias element per document gathers both the single Diligencia
                        ' below and every DiligenciaHistorico after it. It is appended at the end
                        ' even when empty.
                        xmlDiligencias = xmlDocResultado.CreateElement("Diligencias")
                        'Obtener la última diligencia (última fecha) desde Documentos_Diligencias
                        If dSet.Tables("Tramites_Dils").Select("Id_Expediente=" & rowExpediente("Id_Expediente") & " AND Id_Documento=" & rowDocumento("Id_Documento")).Length > 0 Then
                            ' Runs the same Select a second time and keeps only element 0. Which
                            ' row that is depends on the order of rows in Tramites_Dils, and any
                            ' further matching rows are ignored.
                            rowDiligencia = dSet.Tables("Tramites_Dils").Select("Id_Expediente=" & rowExpediente("Id_Expediente") & " AND Id_Documento=" & rowDocumento("Id_Documento"))(0)

                            'diligencias correspondientes a la consulta del JCF a SIGA que han quedado residual
                            'y no deben salir en el histórico de diligencias
                            If rowDiligencia("Observaciones") Is DBNull.Value OrElse rowDiligencia("Observaciones") <> "CFO tramitado con plataforma antigua" Then
                                ' Reached when Observaciones is null or differs from the excluded
                                ' text. OrElse stops the string comparison from running on DBNull.
                                ' If the first row carries the excluded text, no Diligencia is
                                ' written, and no other row from Tramites_Dils is tried in its
                                ' place.
                                xmlDiligencia = xmlDocResultado.CreateElement("Diligencia")

                                ' Id_Estatus_Diligencia and Estatus have no null check, while both
                                ' dates and Observaciones fall back to an empty element.
                                CrearElementoXML(xmlDocResultado, xmlDiligencia, "IdEstatusDiligencia", CStr(rowDiligencia("Id_Estatus_Diligencia")))
                                CrearElementoXML(xmlDocResultado, xmlDiligencia, "EstatusDiligencia", CStr(rowDiligencia("Estatus")))
                                If Not rowDiligencia("Fecha_Solicitada") Is DBNull.Value Then
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaSolicitud", CStr(rowDiligencia("Fecha_Solicitada")))
                                Else
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaSolicitud", "")
                                End If
                                If Not rowDiligencia("Fecha_Diligenciada") Is DBNull.Value Then
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaDiligencia", CStr(rowDiligencia("Fecha_Diligenciada")))
                                Else
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaDiligencia", "")
                                End If
                                If rowDiligencia("Observaciones") Is DBNull.Value Then
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "ObservacionesDiligencia", "")
                                Else
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "ObservacionesDiligencia", CStr(rowDiligencia("Observaciones")))
                                End If
                                xmlDiligencias.AppendChild(xmlDiligencia)
                            End If
                        End If

                        'Histórico trámites/modificaciones parametrizadas - Diligencias
                        'Obtenemos la fecha de cada estado desde Documentos_Estados. Estos tipos se recorren desde el sp de SIGA

                        If Not dSet.Tables("Tramites_Dils_Historico") Is Nothing Then
                            'todas las diligencias asociadas
                            If dSet.Tables("Tramites_Dils_Historico").Select("Id_Expediente=" & rowExpediente("Id_Expediente") & " AND Id_Documento=" & rowDocumento("Id_Documento")).Length > 0 Then

                                ' Unlike the single diligencia above, every matching historic row
                                ' is emitted, and the excluded Observaciones text is not filtered
                                ' out here. Example: one Diligencia plus three historic rows give
                                ' four children of Diligencias, with Diligencia first.
                                Dim resultado() As DataRow = dSet.Tables("Tramites_Dils_Historico").Select("Id_Expediente=" & rowExpediente("Id_Expediente") & " AND Id_Documento=" & rowDocumento("Id_Documento"))
                                For Each rowDiligenciaHistorico In resultado

                                    ' The element is named DiligenciaHistorico, and its children
                                    ' follow the same layout as Diligencia. A reader can tell the
                                    ' two apart only by element name.
                                    xmlDiligencia = xmlDocResultado.CreateElement("DiligenciaHistorico")

                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "IdEstatusDiligencia", CStr(rowDiligenciaHistorico("Id_Estatus_Diligencia")))
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "EstatusDiligencia", CStr(rowDiligenciaHistorico("Estatus")))
                                    If Not rowDiligenciaHistorico("Fecha_Solicitada") Is DBNull.Value Then
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaSolicitud", CStr(rowDiligenciaHistorico("Fecha_Solicitada")))
                                    Else
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaSolicitud", "")
                                    End If
                                    If Not rowDiligenciaHistorico("Fecha_Diligenciada") Is DBNull.Value Then
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaDiligencia", CStr(rowDiligenciaHistorico("Fecha_Diligenciada")))
                                    Else
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaDiligencia", "")
                                    End If
                                    If rowDiligenciaHistorico("Observaciones") Is DBNull.Value Then
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "ObservacionesDiligencia", "")
                                    Else
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "ObservacionesDiligencia", CStr(rowDiligenciaHistorico("Observaciones")))
                                    End If
                                    xmlDiligencias.AppendChild(xmlDiligencia)

                                Next
                            End If
                        End If

                        ' Appending Diligencias after Archivos fixes the child order of Documento,
                        ' with the fields first, then Archivos, then Diligencias.
                        xmlDocumento.AppendChild(xmlDiligencias)
                        xmlDocumentos.AppendChild(xmlDocumento)
                    Next

                    xmlExpediente.AppendChild(xmlDocumentos)
                    xmlExpedientes.AppendChild(xmlExpediente)
                End If
            Next

            xmlRoot.AppendChild(xmlExpedientes)
            xmlDocResultado.AppendChild(xmlRoot)

            ' No XmlDeclaration node is added, so the string starts directly with the
            ' HistoricoTramites element.
            Return xmlDocResultado.OuterXml()

        Catch ex As LogSavedException
            ' An exception that is already logged passes through without a second log entry.
            Throw ex
        Catch ex As Exception
            ' Any other failure is written to the log once and then replaced by a new
            ' LogSavedException. The original exception is not passed to that new exception.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Mirrors GetXmlInfoAparejadorTramites but reads the Diligencias_Exps, Diligencias_Docs,
    ''' Diligencias_Archs, Diligencias_Dils and optional Diligencias_Dils_Historico tables. It uses
    ''' the root HistoricoDiligencias, and each Documento gains an Estatus_Cobro element.
    ''' </summary>
    Public Function GetXmlInfoAparejadorDiligencias(ByVal dSet As DataSet) As String
        Try
            Dim xmlDocResultado As XmlDocument
            xmlDocResultado = New XmlDocument

            Dim xmlRoot As XmlElement
            xmlRoot = xmlDocResultado.CreateElement("HistoricoDiligencias")

            Dim xmlExpedientes As XmlElement
            xmlExpedientes = xmlDocResultado.CreateElement("Expedientes")

            Dim rowExpediente As DataRow
            Dim rowDocumento As DataRow
            Dim rowArchivo As DataRow
            Dim rowDiligencia As DataRow
            Dim rowDiligenciaHistorico As DataRow

            Dim xmlExpediente As XmlElement
            Dim xmlDocumentos As XmlElement
            Dim xmlDocumento As XmlElement
            Dim xmlArchivos As XmlElement
            Dim xmlDiligencias As XmlElement
            Dim xmlDiligencia As XmlElement
            Dim xmlArchivo As XmlElement

            ' Same deduplication as in the trámites builder: repeated Id_Expediente rows in
            ' Diligencias_Exps yield a single Expediente element.
            Dim arrExpCod As New ArrayList()

            For Each rowExpediente In dSet.Tables("Diligencias_Exps").Rows

                If Not (arrExpCod.Contains(rowExpediente("Id_Expediente"))) Then
                    arrExpCod.Add(rowExpediente("Id_Expediente"))

                    xmlExpediente = xmlDocResultado.CreateElement("Expediente")

                    'Se crea el nodo CodigoExpediente y se inserta como hijo de Expediente
                    CrearElementoXML(xmlDocResultado, xmlExpediente, "CodigoExpediente", CStr(rowExpediente("Expediente_Codigo")))
                    CrearElementoXML(xmlDocResultado, xmlExpediente, "IdExpediente", CStr(rowExpediente("Id_Expediente")))
                    CrearElementoXML(xmlDocResultado, xmlExpediente, "Titulo", CStr(rowExpediente("Titulo")))
                    CrearElementoXML(xmlDocResultado, xmlExpediente, "Domicilio", CStr(rowExpediente("Domicilio")))

                    xmlDocumentos = xmlDocResultado.CreateElement("Documentos")

                    ' Documents are chosen per expediente by an unquoted numeric filter, exactly
                    ' as in the trámites builder.
                    For Each rowDocumento In dSet.Tables("Diligencias_Docs").Select("Id_Expediente=" & rowExpediente("Id_Expediente"))
                        xmlDocumento = xmlDocResultado.CreateElement("Documento")

                        CrearElementoXML(xmlDocResultado, xmlDocumento, "IdDocumento", CStr(rowDocumento("Id_Documento")))
                        CrearElementoXML(xmlDocResultado, xmlDocumento, "Titulo", CStr(rowDocumento("Titulo")))
                        CrearElementoXML(xmlDocResultado, xmlDocumento, "TituloComplementario", CStr(rowDocumento("Titulo_Complementario")))
                        CrearElementoXML(xmlDocResultado, xmlDocumento, "FechaVisado", CStr(IIf(rowDocumento("Fecha_Visado") Is DBNull.Value, "", rowDocumento("Fecha_Visado"))))
                        ' As in the trámites builder, Fecha_Alta must be non-null, whereas
                        ' Fecha_Visado may be null.
                        CrearElementoXML(xmlDocResultado, xmlDocumento, "FechaAltaTramite", CStr(rowDocumento("Fecha_Alta")))

                        If Not rowDocumento("Precio") Is DBNull.Value Then
                            CrearElementoXML(xmlDocResultado, xmlDocumento, "Precio", CStr(rowDocumento("Precio")))
                        Else
                            CrearElementoXML(xmlDocResultado, xmlDocumento, "Precio", "")
                        End If

                        If rowDocumento("Codigo_BELLAREX") IsNot DBNull.Value Then
                            CrearElementoXML(xmlDocResultado, xmlDocumento, "Codigo_BELLAREX", CStr(rowDocumento("Codigo_BELLAREX")))
                        Else
                            CrearElementoXML(xmlDocResultado, xmlDocumento, "Codigo_BELLAREX", "")
                        End If

                        'Grabar el estado del cobro de la diligencia
                        CrearElementoXML(xmlDocResultado, xmlDocumento, "Estatus_Cobro", CStr(rowDocumento("Estatus_Cobro")))

                        ' Estatus_Cobro, written just above, and Id_Tratamiento_Formato use CStr
                        ' without a null check. Diligencias_Docs must supply both for every row.
                        CrearElementoXML(xmlDocResultado, xmlDocumento, "Id_Tratamiento_Formato", CStr(rowDocumento("Id_Tratamiento_Formato")))

                        xmlArchivos = xmlDocResultado.CreateElement("Archivos")
                        For Each rowArchivo In dSet.Tables("Diligencias_Archs").Select("Id_Expediente=" & rowExpediente("Id_Expediente") & " AND Id_Documento=" & rowDocumento("Id_Documento"))
                            xmlArchivo = xmlDocResultado.CreateElement("Archivo")

                            CrearElementoXML(xmlDocResultado, xmlArchivo, "IdArchivo", CStr(rowArchivo("Id_Archivo")))
                            CrearElementoXML(xmlDocResultado, xmlArchivo, "IdTipoArchivo", CStr(rowArchivo("Id_Tipo_Archivo_CFO")))
                            CrearElementoXML(xmlDocResultado, xmlArchivo, "TipoArchivo", CStr(rowArchivo("Nombre")))
                            CrearElementoXML(xmlDocResultado, xmlArchivo, "FechaAltaArchivo", CStr(rowArchivo("Fecha_Alta")))
                            CrearElementoXML(xmlDocResultado, xmlArchivo, "NombreArchivo", IOUtils.GetFileNameFromPath(CStr(rowArchivo("Ruta"))))

                            xmlArchivos.AppendChild(xmlArchivo)
                        Next
                        xmlDocumento.AppendChild(xmlArchivos)

                        xmlDiligencias = xmlDocResultado.CreateElement("Diligencias")
                        'Obtener la última diligencia (última fecha) desde Documentos_Diligencias
                        If dSet.Tables("Diligencias_Dils").Select("Id_Expediente=" & rowExpediente("Id_Expediente") & " AND Id_Documento=" & rowDocumento("Id_Documento")).Length > 0 Then
                            ' Only the first matching row of Diligencias_Dils is considered, taken
                            ' from a second identical Select.
                            rowDiligencia = dSet.Tables("Diligencias_Dils").Select("Id_Expediente=" & rowExpediente("Id_Expediente") & " AND Id_Documento=" & rowDocumento("Id_Documento"))(0)

                            'diligencias correspondientes a la consulta del JCF a SIGA que han quedado residual
                            'y no deben salir en el histórico de diligencias
                            If rowDiligencia("Observaciones") Is DBNull.Value OrElse rowDiligencia("Observaciones") <> "CFO tramitado con plataforma antigua" Then

                                ' Skipped when that first row's Observaciones equals the excluded
                                ' text. In that case Diligencias may still receive historic
                                ' entries below.
                                xmlDiligencia = xmlDocResultado.CreateElement("Diligencia")

                                CrearElementoXML(xmlDocResultado, xmlDiligencia, "IdEstatusDiligencia", CStr(rowDiligencia("Id_Estatus_Diligencia")))
                                CrearElementoXML(xmlDocResultado, xmlDiligencia, "EstatusDiligencia", CStr(rowDiligencia("Estatus")))
                                If Not rowDiligencia("Fecha_Solicitada") Is DBNull.Value Then
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaSolicitud", CStr(rowDiligencia("Fecha_Solicitada")))
                                Else
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaSolicitud", "")
                                End If
                                If Not rowDiligencia("Fecha_Diligenciada") Is DBNull.Value Then
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaDiligencia", CStr(rowDiligencia("Fecha_Diligenciada")))
                                Else
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaDiligencia", "")
                                End If
                                If rowDiligencia("Observaciones") Is DBNull.Value Then
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "ObservacionesDiligencia", "")
                                Else
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "ObservacionesDiligencia", CStr(rowDiligencia("Observaciones")))
                                End If
                                xmlDiligencias.AppendChild(xmlDiligencia)

                            End If
                        End If


                        'Histórico trámites/modificaciones parametrizadas - Diligencias
                        'Obtenemos la fecha de cada estado desde Documentos_Estados. Estos tipos se recorren desde el sp de SIGA

                        If Not dSet.Tables("Diligencias_Dils_Historico") Is Nothing Then
                            'todas las diligencias asociadas
                            If dSet.Tables("Diligencias_Dils_Historico").Select("Id_Expediente=" & rowExpediente("Id_Expediente") & " AND Id_Documento=" & rowDocumento("Id_Documento")).Length > 0 Then

                                ' Every historic row for the document is appended after the single
                                ' Diligencia, with no Observaciones filter.
                                Dim resultado() As DataRow = dSet.Tables("Diligencias_Dils_Historico").Select("Id_Expediente=" & rowExpediente("Id_Expediente") & " AND Id_Documento=" & rowDocumento("Id_Documento"))
                                For Each rowDiligenciaHistorico In resultado

                                    xmlDiligencia = xmlDocResultado.CreateElement("DiligenciaHistorico")

                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "IdEstatusDiligencia", CStr(rowDiligenciaHistorico("Id_Estatus_Diligencia")))
                                    CrearElementoXML(xmlDocResultado, xmlDiligencia, "EstatusDiligencia", CStr(rowDiligenciaHistorico("Estatus")))
                                    If Not rowDiligenciaHistorico("Fecha_Solicitada") Is DBNull.Value Then
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaSolicitud", CStr(rowDiligenciaHistorico("Fecha_Solicitada")))
                                    Else
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaSolicitud", "")
                                    End If
                                    If Not rowDiligenciaHistorico("Fecha_Diligenciada") Is DBNull.Value Then
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaDiligencia", CStr(rowDiligenciaHistorico("Fecha_Diligenciada")))
                                    Else
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "FechaDiligencia", "")
                                    End If
                                    If rowDiligenciaHistorico("Observaciones") Is DBNull.Value Then
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "ObservacionesDiligencia", "")
                                    Else
                                        CrearElementoXML(xmlDocResultado, xmlDiligencia, "ObservacionesDiligencia", CStr(rowDiligenciaHistorico("Observaciones")))
                                    End If
                                    xmlDiligencias.AppendChild(xmlDiligencia)

                                Next
                            End If
                        End If


                        ' Diligencias, even when empty, is always the last child of Documento.
                        xmlDocumento.AppendChild(xmlDiligencias)
                        xmlDocumentos.AppendChild(xmlDocumento)
                    Next

                    xmlExpediente.AppendChild(xmlDocumentos)
                    xmlExpedientes.AppendChild(xmlExpediente)
                End If
            Next

            xmlRoot.AppendChild(xmlExpedientes)
            xmlDocResultado.AppendChild(xmlRoot)

            ' The string is returned without an XML declaration.
            Return xmlDocResultado.OuterXml()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Declared without a return type, so it returns Object. It returns False when any step
    ''' fails, and True after a successful commit.
    ''' </summary>
    Public Function SolicitarDiligenciaCFO(ByVal iIdExpediente As Integer, _
                                           ByVal iIdDocumento As Integer, _
                                           ByVal sUsuario As String)

        ' Both are set to Nothing first so that the Catch blocks can tell whether OpenTransaction
        ' succeeded before calling Rollback.
        Dim tTrans As Data.IDbTransaction = Nothing
        Dim dbCnt As Data.IDbConnection = Nothing
        Try
            ' Every write below that receives tTrans either commits together at the end or is
            ' rolled back together.
            tTrans = Database.Item("DBCentral").OpenTransaction
            ' The connection is kept so that the Finally block can close it after the transaction
            ' is released.
            dbCnt = tTrans.Connection

            'Actualizamos el estado de la CFO diligencia
            ActualizarEstadoCFODiligencia(tTrans, iIdExpediente, iIdDocumento, TiposEstadosCFODiligencia.SolicitadoParaCopiar, -1, -1, "", -1, -1, sUsuario)

            'Comprobar si existe en Documentos_Visados
            'NO: Iniciamos el Trámite
            Dim dbCmdCFOTramite As Data.IDbCommand
            Dim dsCFOTramite As New DataSet()
            ' dbCmdSelectCFOTramite returns the command that looks for an existing trámite row for
            ' this expediente and document. Its result alone decides whether
            ' IniciarCFOTramitePorTORTAFEN is called.
            dbCmdCFOTramite = dbCmdSelectCFOTramite(iIdExpediente, iIdDocumento)
            ' The query is enlisted in the open transaction. ADO.NET providers reject a
            ' command without it on a connection with a pending local transaction. Enlisting
            ' it also lets the read see the state update made just above.
            ' IniciarCFOTramitePorTORTAFEN runs only when this query returns no rows.
            dbCmdCFOTramite.Transaction = tTrans
            ' The rows land in a table named CFO_Tramite, and the check that follows reads them as
            ' Tables(0).
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCFOTramite, dsCFOTramite, "CFO_Tramite")

            'Miramos si existe en Documentos_Visados
            If dsCFOTramite IsNot Nothing AndAlso dsCFOTramite.Tables.Count <> 0 AndAlso dsCFOTramite.Tables(0).Rows.Count <> 0 Then
                'Si
            Else
                'No
                IniciarCFOTramitePorTORTAFEN(tTrans, iIdExpediente, iIdDocumento, sUsuario)
            End If

            'Cambiamos el estado del documento a En tramite, si no lo está ya.

            If Not ComprobarEstados(iIdExpediente, _
                                    iIdDocumento, _
                                    EstadosDocumento.EnTramite) Then


                ' Reached when ComprobarEstados reports that the document is not yet EnTramite.
                ' The new state is written inside the transaction, with the user passed in an
                ' Object array.
                InsertarEstadoDocumento(tTrans, _
                                        iIdDocumento, _
                                        iIdExpediente, _
                                        EstadosDocumento.EnTramite, _
                                        New Object() {sUsuario})



                ' Records the matching EstadosWorkflow.EnTramite entry. Unlike the call above, it
                ' receives no transaction argument.
                InsertarObjetoProceso(iIdDocumento, iIdExpediente, EstadosWorkflow.EnTramite, New Object() {sUsuario})


            ElseIf (ComprobarEstados(iIdExpediente, _
                                     iIdDocumento, _
                                     EstadosDocumento.PendienteModificacionTecnica)) Then
                'En caso de que se trate de una subsanación porque el Área Técnica
                'ha dado parte de errores o timbres pendientes, cuando se tramite el
                'CFO de diligencia, el siguiente estado ha de ser PendienteAprobadoTecnico
                'sino este documento se quedaria bloqueado en PendienteModificacionTecnica.

                InsertarEstadoDocumento(tTrans, _
                                        iIdDocumento, _
                                        iIdExpediente, _
                                        EstadosDocumento.PendienteAprobadoTecnico, _
                                        New Object() {sUsuario})
            End If

            ' True is returned only after Commit succeeds. An exception thrown by Commit still
            ' ends in a Catch and returns False.
            tTrans.Commit()
            Return True

        Catch ex As LogSavedException
            ' LogSavedException has already been logged, so this path only rolls back and reports
            ' False without a new log entry.
            If tTrans IsNot Nothing Then tTrans.Rollback()
            Return False
        Catch ex As Exception
            ' Any other failure is rolled back first and then logged. The caller sees only False,
            ' never an exception.
            If tTrans IsNot Nothing Then tTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Return False
        Finally
            ' Finally runs after the Return statements too, so the transaction and connection are
            ' released on every path. On these calls tTrans and dbCnt are Nothing when
            ' OpenTransaction failed.
            Database.Item("DBCentral").CloseTransaction(tTrans)
            Database.Item("DBCentral").CloseConnection(dbCnt)
        End Try
    End Function

    ''' <summary>
    ''' Marks a document as PendienteModificacionTecnica and then runs the special-document actions
    ''' for that same state. Errors follow the log-once, rethrow-as-LogSavedException rule used by
    ''' the XML builders.
    ''' </summary>
    Public Sub InsertarEstadoDocumentoRetenido(ByVal iIdExpediente As Integer, _
                                               ByVal iIdDocumento As Integer, _
                                               ByVal sUsuario As String)
        Try
            ' This overload takes no transaction and receives the user in a String array. The two
            ' calls in this method share no transaction created here.
            InsertarEstadoDocumento(iIdDocumento, iIdExpediente, EstadosDocumento.PendienteModificacionTecnica, New String() {sUsuario})
            ' Called after the state insert, with the same state value, so that the special
            ' actions see the document in its new state.
            RealizarAccionesDocumentosEspeciales(iIdExpediente, iIdDocumento, EstadosDocumento.PendienteModificacionTecnica, sUsuario)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            ' Errors that were not yet logged are logged here. The caller then receives a
            ' LogSavedException with no inner exception.
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

#End Region

End Class

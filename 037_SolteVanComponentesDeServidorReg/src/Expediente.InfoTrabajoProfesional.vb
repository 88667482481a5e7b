' Builds the XML description of a professional work from the DataSet that
' GetInfoTrabajoProfesionalBBDD returns. The result is a Trabajo_Profesional with one
' NodoExpediente per expediente row and one NodoDocumento per document row. Each document holds
' its surfaces, its participants, its send and authorisation state and, unless a summary is asked
' for, its folder and file tree. The object graph is serialised with XmlSerializer into a
' temporary file in the configured compression directory, read back through XmlDocument and
' returned as text. Across documents, listaHash, hashRama and documentosRamas carry file hashes
' forward, so each file of a traceable work is marked as changed or unchanged against the previous
' document of the same branch. sResultado receives "00" on success or the lookup error when no
' DataSet comes back, and any other failure is logged and surfaces as LogSavedException.
Imports SolteVan.ComponentesDeServidor.Archivos
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Cypher
Imports Generic.Reports.Pdf
Imports Generic.Reports
Imports SolteVan.ComponentesDeServidor.Notificaciones
Imports System.IO
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Databases
Imports System.Collections.Generic
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.TrazabilidadEnvios
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.Xml

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "TrabajoProfesional1.8.9"

    ''' <summary>
    ''' Returns the XML text, or an empty string when the lookup gives no DataSet. iTipoCodigo says
    ''' whether sCodigo is an expediente, send or work code, and iIdDocumentoPedido is handed to the
    ''' lookup. Setting bResumen to True skips the folder and file tree of every document, and with
    ''' it the hash comparison between documents.
    ''' </summary>
    Public Function GetInfoTrabajoProfesional(ByVal sCodigo As String, ByVal iIdDocumentoPedido As Integer, ByVal bResumen As Boolean, ByVal iTipoCodigo As Expediente.TiposCodigos, ByRef sResultado As String) As String

        ' Reused for every document. It is passed to bDocumentoDescargaAutorizada, and its value
        ' is copied into the send node only when that call returns True.
        Dim dtFechaAutorizacion As Date
        Dim serializador As XmlSerializer
        Dim streamwriter As StreamWriter
        Dim xmldoc As XmlDocument
        Dim dsExpedientes As DataSet
        ' Supplies, per document, whether it can be downloaded and whether the download is
        ' authorised, and supplies the hash, size and format of each file path.
        Dim oEstructuraDocumental As New EstructuraDocumental
        Dim pdfManager As New PdfManager
        Dim drExpediente As DataRow
        Dim drDocumento As DataRow
        Dim drArquitecto As DataRow
        Dim drPromotor As DataRow
        Dim drTecnico As DataRow
        Dim drDocumentosPlanta As DataRow
        Dim drVersionEstructura As DataRow
        Dim adrVersionesEstructuras() As DataRow
        Dim adrDocumentosRama() As DataRow
        Dim adrSuperficies() As DataRow
        Dim adrArquitectosParticipantes() As DataRow
        Dim adrPromotoresParticipantes() As DataRow
        Dim adrOtrosTecnicosParticipantes() As DataRow
        Dim adrVersionEstructura() As DataRow
        Dim iIndiceSuperficie As Integer
        Dim iIndiceArquitecto As Integer
        Dim iIndiceOtroTecnico As Integer
        Dim iIndiceExpedientes As Integer
        Dim iIndiceDocumentos As Integer
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim sCodigoExpediente As String
        Dim oTrabajoProfesional As Trabajo_Profesional
        ' Sized to the number of expediente rows and filled in row order, then attached to the
        ' work just before serialisation.
        Dim oNodosExpediente() As NodoExpediente
        Dim oNodoExpediente As NodoExpediente
        Dim iIndiceEstructura As Integer
        Dim iIndiceArchivos As Integer
        Dim iIdEstructura As Integer
        Dim sStringEstructura As String
        Dim oNodoDocumento As NodoDocumento
        ' Decides both whether the file tree is built for a document and whether that document's
        ' hashes become the reference for its branch.
        Dim bEsDescargable As Boolean
        Dim sError As String = ""
        ' Counts the files among the children being walked, starting at 1. The count becomes each
        ' file's Orden when the version table has an Orden column.
        Dim iIndiceReinscritas As Integer
        Dim marcaTiempoFecha As Date
        Dim firmaEstructuraXML As String
        Dim rutaDirectorioCompresionXML As String
        Dim estructuraXML As String
        ' Number of TiposRamas values. An array declared with (NUM_RAMAS) in Visual Basic has
        ' NUM_RAMAS + 1 slots, but only indices 0 to NUM_RAMAS - 1 are initialised below. That is
        ' the range tipoRama - 1 uses for branch types 1 to NUM_RAMAS.
        Dim NUM_RAMAS As Integer = System.Enum.GetValues(GetType(ComponentesDeServidor.Constantes.TiposRamas)).Length
        ' For each branch, holds the version number of the last downloadable document of that
        ' branch, which is reported as the version compared against. It starts as an empty string.
        Dim documentosRamas(NUM_RAMAS) As String
        ' Hashes of the files of the document being processed. It is emptied after every document.
        Dim listaHash As ArrayList
        ' For each branch, holds the file hashes of the last downloadable document of that branch
        ' in a traceable work.
        Dim hashRama(NUM_RAMAS) As ArrayList
        ' Version number of the current document. It is kept until the document's files have been
        ' compared, then stored in documentosRamas.
        Dim infoVersion As String = ""
        Dim tipoRama As Integer
        Dim nuevoDocumento As Boolean
        Dim estructuraDocumentalAux As New EstructuraDocumental
        ' Technician type descriptions are read through this object from
        ' Tipos_profesionales_idiomas rather than from the DataSet.
        Dim tablasTipos As New TablasTipos

        Try

            marcaTiempoFecha = Now
            ' Timestamp components are joined without zero padding, and a new GUID is appended so
            ' that calls in the same millisecond get different names. The text only seeds the
            ' file name hash below.
            firmaEstructuraXML = marcaTiempoFecha.Year & marcaTiempoFecha.Month & marcaTiempoFecha.Day & marcaTiempoFecha.Hour & marcaTiempoFecha.Minute & marcaTiempoFecha.Second & marcaTiempoFecha.Millisecond & Guid.NewGuid().ToString("N")

            ' The directory comes from the CompressionPathConcellos configuration entry. The same
            ' variable is later turned into the full path of the temporary XML file.
            rutaDirectorioCompresionXML = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPathConcellos")

            ' Creating the directory when it is absent keeps the StreamWriter below from failing
            ' on a missing path.
            If Not Directory.Exists(rutaDirectorioCompresionXML) Then
                Directory.CreateDirectory(rutaDirectorioCompresionXML)
            End If

            If (sCodigo = "1901406" Or sCodigo = "2001063" Or sCodigo = "2002341" Or sCodigo = "1801466" Or sCodigo = "1703506" Or sCodigo = "1804295") Or (sCodigo = "2001576" Or sCodigo = "1900520" Or sCodigo = "1800275") Then

            Else
                sCodigo = " - "
            End If

            ' The file name is the first 12 characters of GeneraHash over the timestamp and GUID text, so
            ' GeneraHash must return at least 12 characters or Substring throws.
            rutaDirectorioCompresionXML = Path.Combine(rutaDirectorioCompresionXML, Utilities.GeneraHash(firmaEstructuraXML).Substring(0, 12) & ".xml")

            ' The public members of Trabajo_Profesional and of the node types it holds decide the
            ' shape of the returned XML.
            serializador = New XmlSerializer(GetType(Expediente.Trabajo_Profesional))
            ' The temporary file exists from this point on. It is removed once its content has
            ' been read back, or in Finally when the call ends early.
            streamwriter = New StreamWriter(rutaDirectorioCompresionXML)

            ' The hash lists are created before the lookup so they are ready for the first
            ' document.
            listaHash = New ArrayList

            ' Every branch starts with no hashes and an empty version. The first document of a
            ' branch is therefore compared against nothing: each of its files is reported as
            ' modified, with an empty compared version.
            For iIndex As Integer = 0 To NUM_RAMAS - 1
                hashRama(iIndex) = New ArrayList
                documentosRamas(iIndex) = ""
            Next

            ' sError is passed to the lookup, and when no DataSet comes back its value goes to the
            ' caller through sResultado. The temporary file opened above is then closed and
            ' deleted by Finally.
            dsExpedientes = Me.GetInfoTrabajoProfesionalBBDD(sCodigo, iTipoCodigo, sError, iIdDocumentoPedido)

            If dsExpedientes Is Nothing Then
                sResultado = sError
                Return ""
            End If

            oTrabajoProfesional = New Trabajo_Profesional()

            ' A work is traceable when the DataSet has a non-empty Trabajo_Profesional table, and
            ' the first row of that table supplies the work code. Traceability changes how version
            ' rows are matched to documents and whether file hashes are compared.
            If dsExpedientes.Tables("Trabajo_Profesional") IsNot Nothing AndAlso dsExpedientes.Tables("Trabajo_Profesional").Rows.Count > 0 Then
                oTrabajoProfesional.Trazabilidad = True
                oTrabajoProfesional.Codigo_Trabajo_Profesional = dsExpedientes.Tables("Trabajo_Profesional").Rows(0)("Codigo_Trabajo_Profesional")
            Else
                oTrabajoProfesional.Trazabilidad = False
                If iTipoCodigo = Expediente.TiposCodigos.Expediente Then
                    oTrabajoProfesional.Codigo_Trabajo_Profesional = sCodigo
                ElseIf iTipoCodigo = Expediente.TiposCodigos.Envio Then
                    If sCodigo.IndexOf("-") > -1 Then
                        oTrabajoProfesional.Codigo_Trabajo_Profesional = sCodigo.Split(CChar("-"))(0)
                    Else
                        oTrabajoProfesional.Codigo_Trabajo_Profesional = ""
                    End If
                ElseIf iTipoCodigo = Expediente.TiposCodigos.TrabajoProfesional Then
                    oTrabajoProfesional.Codigo_Trabajo_Profesional = sCodigo
                End If

            End If

            ' The work's title, typology and location come from the first row of Expedientes and
            ' of TABLA_DIRECCIONES. Both tables must have at least one row, or Rows(0) throws and
            ' the call ends through the generic handler below.
            oTrabajoProfesional.Objeto_Trabajo_Profesional = dsExpedientes.Tables("Expedientes").Rows(0)(TITULO)

            If dsExpedientes.Tables("Expedientes").Rows(0).Item("descripcion_encomenda_actual") IsNot DBNull.Value Then
                ' Every ">" in the typology text is replaced by "-", so "A>B" becomes "A-B".
                oTrabajoProfesional.Tipologia = dsExpedientes.Tables("Expedientes").Rows(0).Item("descripcion_encomenda_actual").replace(">", "-")
            End If
            oTrabajoProfesional.Ubicacion = dsExpedientes.Tables(TABLA_DIRECCIONES).Rows(0).Item("emplazamiento") & " " & dsExpedientes.Tables(TABLA_DIRECCIONES).Rows(0).Item("concello")
            oTrabajoProfesional.Identificador_Ayuntamiento = dsExpedientes.Tables(TABLA_DIRECCIONES).Rows(0).Item("Id_concello")
            oTrabajoProfesional.Referencia_Catastral = dsExpedientes.Tables(TABLA_DIRECCIONES).Rows(0).Item("referencia_catastral")
            ' Only the thematic group id is checked for null; the municipal authorisation id is
            ' then assumed present. Each Select(...)(0) needs a matching row for language 1
            ' (Castilian) and language 2 (Galician), or it throws.
            If dsExpedientes.Tables("Expedientes").Rows(0).Item("Id_Tipo_Grupo_Tematico_Actual") IsNot DBNull.Value Then
                oTrabajoProfesional.Identificador_Tipologia_Grupo_Tematico = dsExpedientes.Tables("Expedientes").Rows(0).Item("Id_Tipo_Grupo_Tematico_Actual")
                oTrabajoProfesional.Identificador_Tipologia_Tipo_Tramitacion_Municipal = dsExpedientes.Tables("Expedientes").Rows(0).Item("Id_Tipo_Autorizacion_Municipal_Actual")
                oTrabajoProfesional.Descripcion_Tipologia_Grupo_Tematico_Castellano = dsExpedientes.Tables("Tipos_Wizard_Grupos_Tematicos").Select("id_idioma=1 And id_tipo_grupo_tematico=" & oTrabajoProfesional.Identificador_Tipologia_Grupo_Tematico)(0).Item(NOMBRE)
                oTrabajoProfesional.Descripcion_Tipologia_Tipo_Tramitacion_Municipal_Castellano = dsExpedientes.Tables("Tipos_Tramitacion_Municipal").Select("id_idioma=1 And id_tipo_autorizacion_municipal=" & oTrabajoProfesional.Identificador_Tipologia_Tipo_Tramitacion_Municipal)(0).Item(NOMBRE)
                oTrabajoProfesional.Descripcion_Tipologia_Grupo_Tematico_Gallego = dsExpedientes.Tables("Tipos_Wizard_Grupos_Tematicos").Select("id_idioma=2 And id_tipo_grupo_tematico=" & oTrabajoProfesional.Identificador_Tipologia_Grupo_Tematico)(0).Item(NOMBRE)
                oTrabajoProfesional.Descripcion_Tipologia_Tipo_Tramitacion_Municipal_Gallego = dsExpedientes.Tables("Tipos_Tramitacion_Municipal").Select("id_idioma=2 And id_tipo_autorizacion_municipal=" & oTrabajoProfesional.Identificador_Tipologia_Tipo_Tramitacion_Municipal)(0).Item(NOMBRE)
            End If

            ' ReDim to Count - 1 gives one slot per expediente row.
            ReDim oNodosExpediente(dsExpedientes.Tables("Expedientes").Rows.Count - 1)

            iIndiceExpedientes = 0

            ' Se rellenan los expedientes
            For Each drExpediente In dsExpedientes.Tables("Expedientes").Rows

                ' Each expediente row yields one node, whose documents are the rows of
                ' TABLA_DOCUMENTOS with the same Id_Expediente.
                iIdExpediente = drExpediente.Item(ID_EXPEDIENTE)

                sCodigoExpediente = drExpediente.Item(EXPEDIENTE_CODIGO)


                oNodoExpediente = New NodoExpediente

                oNodoExpediente.Codigo_Expediente = drExpediente.Item(EXPEDIENTE_CODIGO)
                oNodoExpediente.Objeto_Expediente = drExpediente.Item(TITULO)

                ' adrDocumentosRama first holds this expediente's documents and is reassigned
                ' inside the loop to Documentos_Ramas rows. For Each keeps iterating the array it
                ' started with, so the reassignment does not change which documents are visited.
                adrDocumentosRama = dsExpedientes.Tables(TABLA_DOCUMENTOS).Select("Id_Expediente = " & iIdExpediente & " ")
                ' With no documents, ReDim to -1 leaves an empty Documentos array.
                ReDim oNodoExpediente.Documentos(adrDocumentosRama.Length - 1)

                iIndiceDocumentos = 0

                ' Se relleno los documentos
                For Each drDocumento In adrDocumentosRama

                    iIdDocumento = drDocumento.Item("Id_Documento")

                    sStringEstructura = sCodigoExpediente & ", " & iIdDocumento

                    'Si es trazable utilizamos la tabla de versiones
                    If oTrabajoProfesional.Trazabilidad Then
                        adrVersionesEstructuras = dsExpedientes.Tables("Versiones_Estructuras_Archivos").Select("Id_Expediente = " & iIdExpediente & " And Id_Documento_Genera_Version = " & iIdDocumento & " And Id_Tipo_Estructura <> 5")
                    Else
                        adrVersionesEstructuras = dsExpedientes.Tables("Versiones_Estructuras_Archivos").Select("Id_Expediente = " & iIdExpediente & " And Id_Documento = " & iIdDocumento & " And Id_Tipo_Estructura <> 5")
                    End If


                    ' For a document with Fecha_visado, these rows give its branch number and,
                    ' from the first row, the branch type used to name the branch.
                    adrDocumentosRama = dsExpedientes.Tables("Documentos_Ramas").Select("Id_Expediente = " & iIdExpediente & " And Id_Documento = " & iIdDocumento)

                    oNodoDocumento = New NodoDocumento

                    oNodoDocumento.Identificador_Documento = drDocumento.Item("Id_Documento")
                    oNodoDocumento.Identificador_Tipo_Documento = drDocumento.Item("Id_Tipo_Documento_Titulo")
                    ' IIf evaluates all its arguments, so the same Select runs three times, and a
                    ' matching row must exist for the language. Nombre_Oficial is used when
                    ' present, otherwise NOMBRE. The Galician description below follows the same
                    ' rule with language 2.
                    oNodoDocumento.Descripcion_Tipo_Documento_Castellano = IIf(dsExpedientes.Tables("Tipos_Documentos").Select("Id_Tipo_Documento_Titulo = " & drDocumento.Item("Id_Tipo_Documento_Titulo") & " And Id_Idioma = 1")(0)("Nombre_Oficial") Is DBNull.Value, dsExpedientes.Tables("Tipos_Documentos").Select("Id_Tipo_Documento_Titulo = " & drDocumento.Item("Id_Tipo_Documento_Titulo") & " And Id_Idioma = 1")(0)(NOMBRE), dsExpedientes.Tables("Tipos_Documentos").Select("Id_Tipo_Documento_Titulo = " & drDocumento.Item("Id_Tipo_Documento_Titulo") & " And Id_Idioma = 1")(0)("Nombre_Oficial"))
                    oNodoDocumento.Descripcion_Tipo_Documento_Gallego = IIf(dsExpedientes.Tables("Tipos_Documentos").Select("Id_Tipo_Documento_Titulo = " & drDocumento.Item("Id_Tipo_Documento_Titulo") & " And Id_Idioma = 2")(0)("Nombre_Oficial") Is DBNull.Value, dsExpedientes.Tables("Tipos_Documentos").Select("Id_Tipo_Documento_Titulo = " & drDocumento.Item("Id_Tipo_Documento_Titulo") & " And Id_Idioma = 2")(0)(NOMBRE), dsExpedientes.Tables("Tipos_Documentos").Select("Id_Tipo_Documento_Titulo = " & drDocumento.Item("Id_Tipo_Documento_Titulo") & " And Id_Idioma = 2")(0)("Nombre_Oficial"))
                    oNodoDocumento.Titulo_Documento = drDocumento.Item(TITULO)
                    oNodoDocumento.Titulo_Complementario = ""
                    ' These ids are copied as read; only the descriptions below are guarded by the
                    ' null check on Id_Grupo_Tematico.
                    oNodoDocumento.Identificador_Tipologia_Grupo_Tematico = drDocumento.Item("Id_Grupo_Tematico")
                    oNodoDocumento.Identificador_Tipologia_Tipo_Tramitacion_Municipal = drDocumento.Item("Id_Tipo_Autorizacion_Municipal")
                    oNodoDocumento.Identificador_Fase = drDocumento.Item("Id_Fase")
                    oNodoDocumento.Identificador_Tramite_Colegial = drDocumento.Item("Id_Tipo_Tramite")

                    ' When the group is set, the authorisation type and phase descriptions are
                    ' looked up as well, and each lookup needs a matching row for both languages.
                    If drDocumento.Item("Id_Grupo_Tematico") IsNot DBNull.Value Then
                        oNodoDocumento.Descripcion_Tipologia_Grupo_Tematico_Castellano = dsExpedientes.Tables("Tipos_Wizard_Grupos_Tematicos").Select("id_idioma=1 And id_tipo_grupo_tematico=" & (drDocumento.Item("Id_Grupo_Tematico")))(0)(NOMBRE)
                        oNodoDocumento.Descripcion_Tipologia_Tipo_Tramitacion_Municipal_Castellano = dsExpedientes.Tables("Tipos_Tramitacion_Municipal").Select("id_idioma=1 And id_tipo_autorizacion_municipal=" & (drDocumento.Item("Id_Tipo_Autorizacion_Municipal")))(0)(NOMBRE)
                        oNodoDocumento.Descripcion_Fase_Castellano = dsExpedientes.Tables("Tipos_Wizard_Fases").Select("id_idioma=1 And id_tipo_fase=" & (drDocumento.Item("id_fase")))(0)(NOMBRE)
                        oNodoDocumento.Descripcion_Tipologia_Grupo_Tematico_Gallego = dsExpedientes.Tables("Tipos_Wizard_Grupos_Tematicos").Select("id_idioma=2 And id_tipo_grupo_tematico=" & (drDocumento.Item("Id_Grupo_Tematico")))(0)(NOMBRE)
                        oNodoDocumento.Descripcion_Tipologia_Tipo_Tramitacion_Municipal_Gallego = dsExpedientes.Tables("Tipos_Tramitacion_Municipal").Select("id_idioma=2 And id_tipo_autorizacion_municipal=" & (drDocumento.Item("Id_Tipo_Autorizacion_Municipal")))(0)(NOMBRE)
                        oNodoDocumento.Descripcion_Fase_Gallego = dsExpedientes.Tables("Tipos_Wizard_Fases").Select("id_idioma=2 And id_tipo_fase=" & (drDocumento.Item("id_fase")))(0)(NOMBRE)
                    End If

                    ' The tramite descriptions are not guarded. Every document needs an
                    ' id_Tipo_Tramite with rows for languages 1 and 2 in
                    ' Tipos_Documentos_VisadoTramite.
                    oNodoDocumento.Descripcion_Tramite_Colegial_Castellano = dsExpedientes.Tables("Tipos_Documentos_VisadoTramite").Select("id_idioma=1 And id_visado_tramite=" & (drDocumento.Item("id_Tipo_Tramite")))(0)(NOMBRE)
                    oNodoDocumento.Descripcion_Tramite_Colegial_Gallego = dsExpedientes.Tables("Tipos_Documentos_VisadoTramite").Select("id_idioma=2 And id_visado_tramite=" & (drDocumento.Item("id_Tipo_Tramite")))(0)(NOMBRE)
                    oNodoDocumento.Nuevo = drDocumento.Item("es_nuevo")

                    ' A new document (es_nuevo = 1) reports no modification of any kind. Any other
                    ' document copies each modification flag, reading null as 0.
                    If drDocumento.Item("es_nuevo") = 1 Then

                        oNodoDocumento.Modificacion_Correccion_Basica = 0
                        oNodoDocumento.Modificacion_Sustancial = 0
                        oNodoDocumento.Modificacion_Requerido_Administracion = 0

                    Else

                        oNodoDocumento.Modificacion_Sustancial = IIf(drDocumento.Item("Es_Modificado_Sustancial") Is DBNull.Value, 0, drDocumento.Item("Es_Modificado_Sustancial"))
                        oNodoDocumento.Modificacion_Correccion_Basica = IIf(drDocumento.Item("Es_Modificado_Correccion_Basica") Is DBNull.Value, 0, drDocumento.Item("Es_Modificado_Correccion_Basica"))
                        oNodoDocumento.Modificacion_Requerido_Administracion = IIf(drDocumento.Item("es_modificado_requerido_administracion") Is DBNull.Value, 0, drDocumento.Item("es_modificado_requerido_administracion"))

                    End If


                    ' A null Fecha_visado marks the document as not yet stamped: it gets no branch
                    ' number and an empty version number, while its branch type is still filled
                    ' from the document row.
                    If drDocumento.Item("Fecha_visado") Is DBNull.Value Then


                        oNodoDocumento.Visado = False
                        oNodoDocumento.Fecha_Visado = Nothing
                        oNodoDocumento.Numero_Rama = ""

                        ' AndAlso checks the column first, so a DataSet without Id_Tipo_Rama in
                        ' TABLA_DOCUMENTOS gives branch 0 instead of an ArgumentException. Branch
                        ' 0 also keeps the document out of the hash comparison.
                        If dsExpedientes.Tables(TABLA_DOCUMENTOS).Columns.IndexOf("Id_Tipo_Rama") <> -1 AndAlso Not drDocumento.Item("Id_Tipo_Rama") Is DBNull.Value Then
                            oNodoDocumento.Identificador_Tipo_Rama = CInt(drDocumento.Item("Id_Tipo_Rama"))
                            ' Types 1, 2 and 3 are named after the TiposRamas members. The
                            ' descriptions below still need a Tipos_Ramas row for the id in both
                            ' languages.
                            Select Case drDocumento.Item("Id_Tipo_Rama")
                                Case 1
                                    oNodoDocumento.Tipo_Rama = ComponentesDeServidor.Constantes.TiposRamas.Arquitectura.ToString()
                                Case 2
                                    oNodoDocumento.Tipo_Rama = ComponentesDeServidor.Constantes.TiposRamas.Urbanismo.ToString()
                                Case 3
                                    oNodoDocumento.Tipo_Rama = ComponentesDeServidor.Constantes.TiposRamas.Instalaciones.ToString()
                            End Select
                            oNodoDocumento.Descripcion_Tipo_Rama_Castellano = dsExpedientes.Tables("Tipos_Ramas").Select("Id_Tipo_Rama = " & drDocumento.Item("Id_Tipo_Rama") & " And Id_Idioma = 1")(0)(NOMBRE)
                            oNodoDocumento.Descripcion_Tipo_Rama_Gallego = dsExpedientes.Tables("Tipos_Ramas").Select("Id_Tipo_Rama = " & drDocumento.Item("Id_Tipo_Rama") & " And Id_Idioma = 2")(0)(NOMBRE)
                        Else
                            oNodoDocumento.Identificador_Tipo_Rama = 0
                            oNodoDocumento.Tipo_Rama = ""
                            oNodoDocumento.Descripcion_Tipo_Rama_Castellano = ""
                            oNodoDocumento.Descripcion_Tipo_Rama_Gallego = ""
                        End If

                        oNodoDocumento.Numero_Version = ""
                    Else
                        ' A stamped document takes its stamp date, its branch number from the
                        ' first Documentos_Ramas row (empty when there is no row or the value is
                        ' null) and a version number.
                        oNodoDocumento.Visado = True
                        oNodoDocumento.Fecha_Visado = drDocumento.Item("Fecha_visado")
                        If adrDocumentosRama.Length > 0 Then
                            oNodoDocumento.Numero_Rama = IIf(adrDocumentosRama(0).Item("Numero_Rama") Is DBNull.Value, "", adrDocumentosRama(0).Item("Numero_Rama"))
                        Else
                            oNodoDocumento.Numero_Rama = ""
                        End If
                        If dsExpedientes.Tables(TABLA_DOCUMENTOS).Columns.IndexOf("Id_Tipo_Rama") <> -1 AndAlso Not drDocumento.Item("Id_Tipo_Rama") Is DBNull.Value Then
                            oNodoDocumento.Identificador_Tipo_Rama = CInt(drDocumento.Item("Id_Tipo_Rama"))
                            ' The branch name here comes from the first Documentos_Ramas row, or
                            ' from the document's own Id_Tipo_Rama when there is no such row.
                            ' Values other than 1, 2 and 3 leave Tipo_Rama
                            ' unset.
                            Select Case If(adrDocumentosRama.Length > 0, adrDocumentosRama(0).Item("Id_Tipo_Rama"), drDocumento.Item("Id_Tipo_Rama"))
                                Case 1
                                    oNodoDocumento.Tipo_Rama = ComponentesDeServidor.Constantes.TiposRamas.Arquitectura.ToString()
                                Case 2
                                    oNodoDocumento.Tipo_Rama = ComponentesDeServidor.Constantes.TiposRamas.Urbanismo.ToString()
                                Case 3
                                    oNodoDocumento.Tipo_Rama = ComponentesDeServidor.Constantes.TiposRamas.Instalaciones.ToString()
                            End Select
                            ' The descriptions use the document's own Id_Tipo_Rama, even when the
                            ' branch name above came from the Documentos_Ramas row.
                            oNodoDocumento.Descripcion_Tipo_Rama_Castellano = dsExpedientes.Tables("Tipos_Ramas").Select("Id_Tipo_Rama = " & drDocumento.Item("Id_Tipo_Rama") & " And Id_Idioma = 1")(0)(NOMBRE)
                            oNodoDocumento.Descripcion_Tipo_Rama_Gallego = dsExpedientes.Tables("Tipos_Ramas").Select("Id_Tipo_Rama = " & drDocumento.Item("Id_Tipo_Rama") & " And Id_Idioma = 2")(0)(NOMBRE)
                        Else
                            oNodoDocumento.Identificador_Tipo_Rama = 0
                            oNodoDocumento.Tipo_Rama = ""
                            oNodoDocumento.Descripcion_Tipo_Rama_Castellano = ""
                            oNodoDocumento.Descripcion_Tipo_Rama_Gallego = ""
                        End If

                        ' The version number is the first version row's Numero_Version. With no
                        ' rows or a null value the document id is used instead, so document 57
                        ' without a numbered version reports version 57.
                        If adrVersionesEstructuras.Length > 0 Then
                            If adrVersionesEstructuras(0).Item("Numero_Version") Is DBNull.Value Then
                                oNodoDocumento.Numero_Version = oNodoDocumento.Identificador_Documento
                            Else
                                oNodoDocumento.Numero_Version = CInt(adrVersionesEstructuras(0).Item("Numero_Version"))
                            End If
                        Else
                            oNodoDocumento.Numero_Version = oNodoDocumento.Identificador_Documento
                        End If

                    End If

                    ' Kept until the end of the document, when it becomes the compared version for
                    ' the next document of the same branch.
                    infoVersion = oNodoDocumento.Numero_Version

                    ' En este dataset incluimos las superficies con distinto nivel
                    adrSuperficies = dsExpedientes.Tables("Superficies").Select("Id_Expediente = " & iIdExpediente & " And Id_Documento = " & iIdDocumento)
                    ' One Superficie per row of Superficies for this expediente and document; no
                    ' rows gives an empty array.
                    ReDim oNodoDocumento.Superficies(adrSuperficies.Length - 1)

                    iIndiceSuperficie = 0

                    ' Se rellenan las superficies mediante el numero de plantas para un nivel determinado y por tanto
                    ' estan asociadas a un tipo de planta que puede incluir distintas superficies en distintos usos
                    For Each drDocumentosPlanta In adrSuperficies

                        Dim oSuperficie As New Superficie

                        oSuperficie.Identificador_Tipo_Planta = drDocumentosPlanta.Item("Id_Tipo_Planta")
                        ' The plant type and use descriptions each need a row for both languages
                        ' in Tipos_Plantas and Tipos_Usos.
                        oSuperficie.Descripcion_Tipo_Planta_Castellano = dsExpedientes.Tables("Tipos_Plantas").Select("Id_Tipo_Planta = " & drDocumentosPlanta.Item("Id_Tipo_Planta") & " And Id_Idioma = 1")(0)(NOMBRE)
                        oSuperficie.Descripcion_Tipo_Planta_Gallego = dsExpedientes.Tables("Tipos_Plantas").Select("Id_Tipo_Planta = " & drDocumentosPlanta.Item("Id_Tipo_Planta") & " And Id_Idioma = 2")(0)(NOMBRE)
                        oSuperficie.Nivel = drDocumentosPlanta.Item("Nivel")
                        oSuperficie.Repeticiones_Planta = drDocumentosPlanta.Item("Numero_Plantas")
                        oSuperficie.Identificador_Tipo_Uso = drDocumentosPlanta.Item("Id_Uso")
                        oSuperficie.Descripcion_Tipo_Uso_Castellano = dsExpedientes.Tables("Tipos_Usos").Select("Id_Uso = " & drDocumentosPlanta.Item("Id_Uso") & " And Id_Idioma = 1")(0)(NOMBRE)
                        oSuperficie.Descripcion_Tipo_Uso_Gallego = dsExpedientes.Tables("Tipos_Usos").Select("Id_Uso = " & drDocumentosPlanta.Item("Id_Uso") & " And Id_Idioma = 2")(0)(NOMBRE)
                        ' Es_Reforma equal to 1 marks a refurbishment surface; any other value
                        ' gives False.
                        oSuperficie.Superficie_Reforma = IIf(drDocumentosPlanta.Item("Es_Reforma") = 1, True, False)
                        oSuperficie.Superficie_Construida = drDocumentosPlanta.Item("Superficie")
                        oNodoDocumento.Superficies(iIndiceSuperficie) = oSuperficie
                        iIndiceSuperficie = iIndiceSuperficie + 1

                    Next

                    ' Se recupera el arquitecto redactor
                    adrArquitectosParticipantes = dsExpedientes.Tables(TABLA_COLEGIADOS).Select("Id_Expediente = " & iIdExpediente & " And Id_Documento = " & iIdDocumento)

                    ' One architect node per TABLA_COLEGIADOS row for this expediente and
                    ' document, in the order Select returns them.
                    ReDim oNodoDocumento.Arquitectos_Participantes(adrArquitectosParticipantes.Length - 1)
                    iIndiceArquitecto = 0

                    ' Se rellenan los arquitectos participantes
                    For Each drArquitecto In adrArquitectosParticipantes

                        Dim oArquitecto_Participante As New NodoArquitecto
                        oArquitecto_Participante.Numero_Colegiado = drArquitecto.Item("Id_Colegiado_actual")
                        oArquitecto_Participante.Numero_Colegiado_Sociedad = drArquitecto.Item("id_Sociedad")
                        oArquitecto_Participante.Nombre_Colegiado = drArquitecto.Item(NOMBRE)
                        oArquitecto_Participante.Nif_Colegiado = drArquitecto.Item("Nif")
                        oArquitecto_Participante.Identificadores_Funciones = drArquitecto.Item("ids_funciones")
                        ' The single Funcion text is used for both languages.
                        oArquitecto_Participante.Descripcion_Funciones_Castellano = drArquitecto.Item("Funcion")
                        oArquitecto_Participante.Descripcion_Funciones_Gallego = drArquitecto.Item("Funcion")
                        oArquitecto_Participante.Identificador_Tipo_Colegiado = drArquitecto.Item("id_Tipo_Colegiado")
                        ' Colegiado type 1 is labelled as an architect; every other type gets the
                        ' architecture company label in each language.
                        oArquitecto_Participante.Descripcion_Tipo_Colegiado_Castellano = IIf(drArquitecto.Item("id_Tipo_Colegiado") = 1, "Arquitecto", "Sociedad de Arquitectura")
                        oArquitecto_Participante.Descripcion_Tipo_Colegiado_Gallego = IIf(drArquitecto.Item("id_Tipo_Colegiado") = 1, "Arquitecto", "Sociedade de Arquitectura")

                        oNodoDocumento.Arquitectos_Participantes(iIndiceArquitecto) = oArquitecto_Participante
                        iIndiceArquitecto = iIndiceArquitecto + 1
                    Next


                    adrPromotoresParticipantes = dsExpedientes.Tables(TABLA_ENCARGANTES).Select("Id_Expediente = " & iIdExpediente & " And Id_Documento = " & iIdDocumento)

                    ' Promoters and other technicians share iIndiceOtroTecnico as their array
                    ' index, which is reset to 0 before each list.
                    ReDim oNodoDocumento.Promotores_Participantes(adrPromotoresParticipantes.Length - 1)

                    iIndiceOtroTecnico = 0

                    ' Se rellenan los promotores
                    For Each drPromotor In adrPromotoresParticipantes

                        Dim oPromotor_Participante As New NodoPromotor
                        oPromotor_Participante.Nombre_Promotor = drPromotor.Item(NOMBRE)
                        oPromotor_Participante.Nif_Promotor = drPromotor.Item("Nif")

                        oNodoDocumento.Promotores_Participantes(iIndiceOtroTecnico) = oPromotor_Participante
                        iIndiceOtroTecnico = iIndiceOtroTecnico + 1
                    Next

                    adrOtrosTecnicosParticipantes = dsExpedientes.Tables("Profesionales").Select("Id_Expediente = " & iIdExpediente & " And Id_Documento = " & iIdDocumento)

                    ReDim oNodoDocumento.OtrosTecnicos_Participantes(adrOtrosTecnicosParticipantes.Length - 1)

                    iIndiceOtroTecnico = 0

                    ' Se rellenan los otros tecnicos
                    For Each drTecnico In adrOtrosTecnicosParticipantes

                        Dim oOtrosTecnicos As New NodoOtroTecnico

                        oOtrosTecnicos.Nombre_Tecnico = drTecnico.Item(NOMBRE)
                        oOtrosTecnicos.Nif_Tecnico = drTecnico.Item("Nif")
                        oOtrosTecnicos.Identificadores_Funciones = drTecnico.Item("Ids_funciones")
                        oOtrosTecnicos.Descripciones_Funciones_Castellano = drTecnico.Item("funcion")
                        oOtrosTecnicos.Descripciones_Funciones_Gallego = drTecnico.Item("funcion")
                        ' The filter combines the language and id_tipo_profesional, and the value
                        ' comes from TablasTipos rather than from the DataSet.
                        oOtrosTecnicos.Descripcion_Tipo_Tecnico_Castellano = tablasTipos.DameValorEnTablaDeTipos("Tipos_profesionales_idiomas", NOMBRE, "id_idioma=1 And id_tipo_profesional=" & (drTecnico.Item("id_tipo_profesional")) & "")
                        oOtrosTecnicos.Descripcion_Tipo_Tecnico_Gallego = tablasTipos.DameValorEnTablaDeTipos("Tipos_profesionales_idiomas", NOMBRE, "id_idioma=2 And id_tipo_profesional=" & (drTecnico.Item("id_tipo_profesional")) & "")
                        oOtrosTecnicos.Identificador_Tipo_Tecnico = (drTecnico.Item("id_tipo_profesional"))

                        oNodoDocumento.OtrosTecnicos_Participantes(iIndiceOtroTecnico) = oOtrosTecnicos

                        iIndiceOtroTecnico = iIndiceOtroTecnico + 1

                    Next

                    ' The expediente code and document id decide downloadability, which gates both
                    ' the file tree and the hash comparison below.
                    bEsDescargable = oEstructuraDocumental.bDocumentoDescargable(oNodoExpediente.Codigo_Expediente, iIdDocumento)

                    ' Envio
                    Dim oNodoEnvio As New EnvioAdministracion
                    ' The send code is the first version row's Codigo_Envio. When it is null or
                    ' there are no version rows, it is built from the expediente code, a dash and
                    ' the document id, so expediente "E1" with document 57 gives "E1-57".
                    If adrVersionesEstructuras.Length > 0 Then
                        oNodoEnvio.Codigo_Envio = IIf(adrVersionesEstructuras(0).Item("Codigo_Envio") Is DBNull.Value, drExpediente.Item(EXPEDIENTE_CODIGO) & "-" & drDocumento.Item("Id_Documento"), adrVersionesEstructuras(0).Item("Codigo_Envio"))
                    Else
                        oNodoEnvio.Codigo_Envio = drExpediente.Item(EXPEDIENTE_CODIGO) & "-" & drDocumento.Item("Id_Documento")
                    End If

                    ' An authorised download sets the authorisation date and marks the send as
                    ' downloaded; otherwise both are cleared. Descargable and
                    ' Fecha_Ultima_Descarga are set the same way in both branches.
                    If oEstructuraDocumental.bDocumentoDescargaAutorizada(iIdExpediente, iIdDocumento, dtFechaAutorizacion, False) Then
                        oNodoEnvio.Autorizado = True
                        oNodoEnvio.Fecha_Autorizacion = dtFechaAutorizacion
                        oNodoEnvio.Descargable = bEsDescargable
                        oNodoEnvio.Descargado = True
                        oNodoEnvio.Fecha_Ultima_Descarga = Nothing
                    Else
                        oNodoEnvio.Autorizado = False
                        oNodoEnvio.Fecha_Autorizacion = Nothing
                        oNodoEnvio.Descargable = bEsDescargable
                        oNodoEnvio.Descargado = False
                        oNodoEnvio.Fecha_Ultima_Descarga = Nothing
                    End If

                    oNodoDocumento.Envio_Administracion = oNodoEnvio

                    ' The tree is built only for full responses on downloadable documents;
                    ' otherwise Estructura_Documental is left unset.
                    If Not bResumen AndAlso bEsDescargable Then

                        ' Se carga la estructura si el documento es descargable
                        Dim oNodoEstructuraDocumental As New NodoEstructuraDocumental

                        ' Estructuras starts with one slot per version row, and Archivos with one
                        ' per row that has a file. These are only starting sizes: each assignment
                        ' below grows an array by one when the index runs past its end, and both
                        ' are trimmed to the real counts after the walk.
                        ReDim oNodoEstructuraDocumental.Estructuras(adrVersionesEstructuras.Length - 1)

                        ' sStringEstructura is reused as a filter suffix that matches rows the
                        ' same way the version rows above were matched.
                        If oTrabajoProfesional.Trazabilidad Then
                            sStringEstructura = " And Id_Documento_Genera_Version = " & iIdDocumento
                        Else
                            sStringEstructura = " And Id_Documento = " & iIdDocumento
                        End If

                        ReDim oNodoEstructuraDocumental.Archivos(dsExpedientes.Tables("Versiones_Estructuras_Archivos").Select("Id_Expediente = " & iIdExpediente & sStringEstructura & " And Id_Archivo Not Is NULL").Length - 1)

                        ' The filter and sort are set on the table's shared DefaultView and stay
                        ' there after this document; each downloadable document sets them again.
                        Dim pvViewExpedientes As DataView = dsExpedientes.Tables("Versiones_Estructuras_Archivos").DefaultView

                        ' Roots are the type 5 rows of this document matched by Id_Documento,
                        ' whatever the traceability, and sorted by Titulo in descending text
                        ' order. Item(0) throws when the document has no such row.
                        sStringEstructura = "Id_Expediente = " & iIdExpediente & " And Id_Documento = " & iIdDocumento & " And Id_Tipo_Estructura = 5"

                        pvViewExpedientes.RowFilter = sStringEstructura
                        pvViewExpedientes.Sort = "Titulo DESC"

                        '' Para que tenga en cuenta la rectificacion completa tomamos el documento con la raiz de fecha mas reciente
                        '' en la rectificacion completa existira arriba en la raiaz un documento que no descendera del resto, para evitar
                        '' que las ramas se mezclen se toma el reciente como raiz siempre
                        iIdEstructura = pvViewExpedientes.Item(0).Item("Id_Estructura")

                        ' Only direct children of the chosen root are taken, ordered by
                        ' orden_documentacion. The DataView sorts the rows, ToTable puts them in a
                        ' new table in that order, and Select on it returns them as an array.
                        sStringEstructura = "Id_Expediente = " & iIdExpediente & " And Id_Documento = " & iIdDocumento & " And Id_Estructura_Padre = " & iIdEstructura
                        adrVersionesEstructuras = New DataView(dsExpedientes.Tables("Versiones_Estructuras_Archivos"), sStringEstructura, "orden_documentacion", DataViewRowState.CurrentRows).ToTable().Select(sStringEstructura)

                        iIndiceEstructura = 0
                        iIndiceArchivos = 0

                        ' Each child of the root becomes an entry. Its own children are walked
                        ' next and, for those without a file, one further level, so the tree
                        ' covers three levels below the root and goes no deeper.
                        For Each drVersionEstructura In adrVersionesEstructuras

                            Dim oEstructura As New Estructura
                            oEstructura.Identificador_Tipo_Estructura = drVersionEstructura.Item("Id_Tipo_Estructura")
                            ' Each entry's type description must exist for both languages in
                            ' Tipos_Estructuras.
                            oEstructura.Descripcion_Tipo_Estructura_Castellano = dsExpedientes.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & drVersionEstructura.Item("Id_Tipo_Estructura") & " And Id_Idioma = 1")(0)(NOMBRE)
                            oEstructura.Descripcion_Tipo_Estructura_Gallego = dsExpedientes.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & drVersionEstructura.Item("Id_Tipo_Estructura") & " And Id_Idioma = 2")(0)(NOMBRE)
                            oEstructura.Identificador_Estructura = drVersionEstructura.Item("Id_Estructura")
                            oEstructura.Identificador_Tipo_Carpeta = 0
                            oEstructura.Descripcion_Tipo_Carpeta_Castellano = ""
                            oEstructura.Descripcion_Tipo_Carpeta_Gallego = ""
                            ' Folder type ids and descriptions apply only to structure types 1 and
                            ' 2 that have an Id_Documentacion; all others keep 0 and empty
                            ' descriptions.
                            If oEstructura.Identificador_Tipo_Estructura = 1 OrElse oEstructura.Identificador_Tipo_Estructura = 2 Then
                                If Not drVersionEstructura.Item("Id_Documentacion") Is DBNull.Value Then
                                    oEstructura.Identificador_Tipo_Carpeta = drVersionEstructura.Item("Id_Documentacion")
                                    oEstructura.Descripcion_Tipo_Carpeta_Castellano = dsExpedientes.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & drVersionEstructura.Item("Id_Documentacion") & " And Id_Idioma = 1")(0)(NOMBRE)
                                    oEstructura.Descripcion_Tipo_Carpeta_Gallego = dsExpedientes.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & drVersionEstructura.Item("Id_Documentacion") & " And Id_Idioma = 2")(0)(NOMBRE)
                                End If
                            End If
                            ' A null documentation level reads as 0, which keeps a type 1 entry
                            ' out of the parent rule below.
                            oEstructura.Nivel_Documentacion = IIf(drVersionEstructura.Item("nivel_documentacion") Is DBNull.Value, 0, drVersionEstructura.Item("nivel_documentacion"))
                            ' Parent ids are kept for type 1 at documentation level 2, for type 2
                            ' and for type 4. Every other entry reports parent 0, so a type 1
                            ' entry at level 1 or 3 has parent 0.
                            If (((oEstructura.Nivel_Documentacion = 2) And (oEstructura.Identificador_Tipo_Estructura = 1)) Or (oEstructura.Identificador_Tipo_Estructura = 2)) Or (oEstructura.Identificador_Tipo_Estructura = 4) Then
                                oEstructura.Identificador_Estructura_Padre = drVersionEstructura.Item("Id_Estructura_Padre")
                                oEstructura.Identificador_Tipo_Carpeta_Padre = drVersionEstructura.Item("Id_documentacion_Padre")
                            Else
                                oEstructura.Identificador_Estructura_Padre = 0
                                oEstructura.Identificador_Tipo_Carpeta_Padre = 0
                            End If
                            oEstructura.Orden_Documentacion = IIf(drVersionEstructura.Item("orden_documentacion") Is DBNull.Value, 0, drVersionEstructura.Item("orden_documentacion"))
                            oEstructura.Orden = IIf(drVersionEstructura.Item("orden") Is DBNull.Value, 0, drVersionEstructura.Item("orden"))
                            ' First-level entries never carry a file id here, even when their row
                            ' has one; files are taken only from the levels below.
                            oEstructura.Identificador_Archivo = 0
                            oEstructura.Nombre_Estructura = drVersionEstructura.Item(TITULO)

                            ' The Try grows Estructuras by one when the index is past its end.
                            ' This happens, for example, when the array started empty because the
                            ' document had no version rows.
                            Try
                                oNodoEstructuraDocumental.Estructuras(iIndiceEstructura) = oEstructura
                            Catch ex As Exception
                                Array.Resize(oNodoEstructuraDocumental.Estructuras, iIndiceEstructura + 1)
                                oNodoEstructuraDocumental.Estructuras(iIndiceEstructura) = oEstructura
                            End Try

                            iIndiceEstructura = iIndiceEstructura + 1

                            ' Comprobamos los archivos procedentes de la rama padre y carpeta. Devolvemos en el XML los archivos de sus ramas hijas
                            sStringEstructura = "Id_Estructura_Padre = " & drVersionEstructura.Item("Id_Estructura")

                            ' Children are ordered by orden_documentacion and then by title, using
                            ' the same DataView, ToTable and Select sequence as for the root's
                            ' children.
                            adrVersionEstructura = New DataView(dsExpedientes.Tables("Versiones_Estructuras_Archivos"), sStringEstructura, "orden_documentacion,titulo", DataViewRowState.CurrentRows).ToTable().Select(sStringEstructura)

                            ' Numbering restarts for each first-level entry. Take children A
                            ' (file), B (folder) and C (file): A gets Orden 1 and B gets Orden 0.
                            ' Walking B's children resets the counter, so if B holds two files the
                            ' counter stands at 2 and C gets 3.
                            iIndiceReinscritas = 0

                            ' adrVersionEstructura is reassigned inside this loop when a folder's
                            ' children are read. For Each keeps the array it started with, so the
                            ' remaining siblings are still visited.
                            For Each drVersionArchivo As DataRow In adrVersionEstructura

                                ' Under an entry whose title contains "Tortafen", only children
                                ' whose title contains "Certificado" are kept. Both checks are
                                ' case-sensitive.
                                If drVersionEstructura.Item(TITULO).ToString.IndexOf("Tortafen") > -1 AndAlso drVersionArchivo.Item(TITULO).ToString.IndexOf("Certificado") = -1 Then
                                    GoTo SiguienteElemento
                                End If

                                oEstructura = New Estructura
                                oEstructura.Identificador_Tipo_Estructura = drVersionArchivo.Item("Id_Tipo_Estructura")
                                oEstructura.Descripcion_Tipo_Estructura_Castellano = dsExpedientes.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & drVersionArchivo.Item("Id_Tipo_Estructura") & " And Id_Idioma = 1")(0)(NOMBRE)
                                oEstructura.Descripcion_Tipo_Estructura_Gallego = dsExpedientes.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & drVersionArchivo.Item("Id_Tipo_Estructura") & " And Id_Idioma = 2")(0)(NOMBRE)
                                oEstructura.Identificador_Estructura = drVersionArchivo.Item("Id_Estructura")
                                oEstructura.Identificador_Tipo_Carpeta = 0
                                oEstructura.Descripcion_Tipo_Carpeta_Castellano = ""
                                oEstructura.Descripcion_Tipo_Carpeta_Gallego = ""
                                If oEstructura.Identificador_Tipo_Estructura = 1 OrElse oEstructura.Identificador_Tipo_Estructura = 2 Then
                                    If Not drVersionArchivo.Item("Id_Documentacion") Is DBNull.Value Then
                                        oEstructura.Identificador_Tipo_Carpeta = drVersionArchivo.Item("Id_Documentacion")
                                        oEstructura.Descripcion_Tipo_Carpeta_Castellano = dsExpedientes.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & drVersionArchivo.Item("Id_Documentacion") & " And Id_Idioma = 1")(0)(NOMBRE)
                                        oEstructura.Descripcion_Tipo_Carpeta_Gallego = dsExpedientes.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & drVersionArchivo.Item("Id_Documentacion") & " And Id_Idioma = 2")(0)(NOMBRE)
                                    End If
                                End If
                                oEstructura.Nivel_Documentacion = IIf(drVersionArchivo.Item("nivel_documentacion") Is DBNull.Value, 0, drVersionArchivo.Item("nivel_documentacion"))
                                If (((oEstructura.Nivel_Documentacion = 2) And (oEstructura.Identificador_Tipo_Estructura = 1)) Or (oEstructura.Identificador_Tipo_Estructura = 2)) Or (oEstructura.Identificador_Tipo_Estructura = 4) Then
                                    oEstructura.Identificador_Estructura_Padre = drVersionArchivo.Item("Id_Estructura_Padre")
                                    oEstructura.Identificador_Tipo_Carpeta_Padre = drVersionArchivo.Item("Id_documentacion_Padre")
                                Else
                                    oEstructura.Identificador_Estructura_Padre = 0
                                    oEstructura.Identificador_Tipo_Carpeta_Padre = 0
                                End If
                                oEstructura.Orden_Documentacion = IIf(drVersionArchivo.Item("orden_documentacion") Is DBNull.Value, 0, drVersionArchivo.Item("orden_documentacion"))
                                oEstructura.Orden = IIf(drVersionArchivo.Item("orden") Is DBNull.Value, 0, drVersionArchivo.Item("orden"))
                                oEstructura.Nombre_Estructura = drVersionArchivo.Item(TITULO)

                                ' A child with an Id_Archivo is a file and goes to both Archivos
                                ' and Estructuras. A child without one is a folder: it goes to
                                ' Estructuras only, and its own children are read.
                                If Not drVersionArchivo.Item("Id_Archivo") Is DBNull.Value Then

                                    iIndiceReinscritas = iIndiceReinscritas + 1

                                    ' With an Orden column, the file takes its running number
                                    ' among its siblings; without one, its order is 0.
                                    If Not dsExpedientes.Tables("Versiones_Estructuras_Archivos").Columns.IndexOf("Orden") = -1 Then
                                        oEstructura.Orden = iIndiceReinscritas
                                    Else
                                        oEstructura.Orden = 0
                                    End If
                                    oEstructura.Identificador_Archivo = drVersionArchivo.Item("Id_Archivo")

                                    Dim oArchivo As New Archivo
                                    oArchivo.Identificador_Archivo = drVersionArchivo.Item("Id_Archivo")
                                    oArchivo.Nombre_Archivo = drVersionArchivo.Item(TITULO)

                                    ' OrElse stops before a DBNull is compared with an empty
                                    ' string.
                                    If drVersionArchivo.Item("Proteccion") Is DBNull.Value OrElse drVersionArchivo.Item("Proteccion") = "" Then
                                        drVersionArchivo.Item("Proteccion") = ""
                                    End If

                                    ' A missing or empty protection value gives an empty unprotect
                                    ' key.
                                    oArchivo.Clave_Desproteccion = IIf(drVersionArchivo.Item("Proteccion") Is DBNull.Value, "", drVersionArchivo.Item("Proteccion"))
                                    ' The file's stored path is handed over together with Hash,
                                    ' Size and Formato. The Hash read afterwards is what the
                                    ' branch comparison below uses.
                                    oEstructuraDocumental.GetPropiedadesArchivo(drVersionArchivo.Item("Ruta"), oArchivo.Hash, oArchivo.Size, oArchivo.Formato, False)
                                    oArchivo.Cve = IIf(drVersionArchivo.Item("Cve") Is DBNull.Value, "", drVersionArchivo.Item("Cve"))
                                    oArchivo.Fecha_Cve = IIf(drVersionArchivo.Item("Fecha_Cve") Is DBNull.Value, Nothing, drVersionArchivo.Item("Fecha_Cve"))
                                    oArchivo.Cumple_Politica_Firma = True

                                    ' This test always holds here, because the tree is built only
                                    ' for downloadable documents, so every file hash is collected
                                    ' for the document.
                                    If bEsDescargable Then
                                        listaHash.Add(oArchivo.Hash)
                                        ' Example: the last downloadable document of branch 1 had
                                        ' version 3 and hashes h1 and h2. A file here with hash h2
                                        ' is reported as unmodified against "3", and a file with
                                        ' hash h9 as modified against "3".
                                        tipoRama = oNodoDocumento.Identificador_Tipo_Rama
                                        If oTrabajoProfesional.Trazabilidad AndAlso tipoRama > 0 Then
                                            ' hashRama is indexed by tipoRama - 1, so
                                            ' Identificador_Tipo_Rama must lie between 1 and
                                            ' NUM_RAMAS. A document with branch 0 is not
                                            ' compared and reports its files as unmodified.
                                            oArchivo.Modificado_Version_Anterior = Not hashRama(tipoRama - 1).Contains(oArchivo.Hash)
                                            oArchivo.Version_Anterior_Comparada = documentosRamas(tipoRama - 1)
                                        Else
                                            oArchivo.Modificado_Version_Anterior = False
                                            oArchivo.Version_Anterior_Comparada = ""
                                        End If


                                    End If

                                    ' Archivos grows by one when its starting size is too small.
                                    Try
                                        oNodoEstructuraDocumental.Archivos(iIndiceArchivos) = oArchivo
                                    Catch ex As Exception
                                        Array.Resize(oNodoEstructuraDocumental.Archivos, iIndiceArchivos + 1)
                                        oNodoEstructuraDocumental.Archivos(iIndiceArchivos) = oArchivo
                                    End Try

                                    iIndiceArchivos = iIndiceArchivos + 1

                                    ' The file's entry follows it into Estructuras, so every file
                                    ' in Archivos has a matching entry with the same
                                    ' Identificador_Archivo.
                                    Try
                                        oNodoEstructuraDocumental.Estructuras(iIndiceEstructura) = oEstructura
                                    Catch ex As Exception
                                        Array.Resize(oNodoEstructuraDocumental.Estructuras, iIndiceEstructura + 1)
                                        oNodoEstructuraDocumental.Estructuras(iIndiceEstructura) = oEstructura
                                    End Try

                                    iIndiceEstructura = iIndiceEstructura + 1

                                Else

                                    ' A folder at this level carries no order and no file id, and
                                    ' its children are read next.
                                    oEstructura.Orden = 0
                                    oEstructura.Identificador_Archivo = 0

                                    Try
                                        oNodoEstructuraDocumental.Estructuras(iIndiceEstructura) = oEstructura
                                    Catch ex As Exception
                                        Array.Resize(oNodoEstructuraDocumental.Estructuras, iIndiceEstructura + 1)
                                        oNodoEstructuraDocumental.Estructuras(iIndiceEstructura) = oEstructura
                                    End Try

                                    iIndiceEstructura = iIndiceEstructura + 1

                                    ' Comprobamos los archivos procedentes de la rama padre y carpeta. Devolvemos en el XML los archivos de sus ramas hijas
                                    sStringEstructura = "Id_Estructura_Padre = " & drVersionArchivo.Item("Id_Estructura")

                                    ' Grandchildren are filtered and ordered like the children,
                                    ' and the counter restarts so their files are numbered from 1.
                                    adrVersionEstructura = New DataView(dsExpedientes.Tables("Versiones_Estructuras_Archivos"), sStringEstructura, "orden_documentacion,titulo", DataViewRowState.CurrentRows).ToTable().Select(sStringEstructura)

                                    iIndiceReinscritas = 0

                                    ' At this level the Tortafen filter is not applied, and a
                                    ' folder is recorded without its children being read.
                                    For Each drVersionArchivo2 As DataRow In adrVersionEstructura

                                        oEstructura = New Estructura
                                        oEstructura.Identificador_Tipo_Estructura = drVersionArchivo2.Item("Id_Tipo_Estructura")
                                        oEstructura.Descripcion_Tipo_Estructura_Castellano = dsExpedientes.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & drVersionArchivo2.Item("Id_Tipo_Estructura") & " And Id_Idioma = 1")(0)(NOMBRE)
                                        oEstructura.Descripcion_Tipo_Estructura_Gallego = dsExpedientes.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & drVersionArchivo2.Item("Id_Tipo_Estructura") & " And Id_Idioma = 2")(0)(NOMBRE)
                                        oEstructura.Identificador_Estructura = drVersionArchivo2.Item("Id_Estructura")
                                        oEstructura.Identificador_Tipo_Carpeta = 0
                                        oEstructura.Descripcion_Tipo_Carpeta_Castellano = ""
                                        oEstructura.Descripcion_Tipo_Carpeta_Gallego = ""
                                        If oEstructura.Identificador_Tipo_Estructura = 1 OrElse oEstructura.Identificador_Tipo_Estructura = 2 Then
                                            If Not drVersionArchivo2.Item("Id_Documentacion") Is DBNull.Value Then
                                                oEstructura.Identificador_Tipo_Carpeta = drVersionArchivo2.Item("Id_Documentacion")
                                                oEstructura.Descripcion_Tipo_Carpeta_Castellano = dsExpedientes.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & drVersionArchivo2.Item("Id_Documentacion") & " And Id_Idioma = 1")(0)(NOMBRE)
                                                oEstructura.Descripcion_Tipo_Carpeta_Gallego = dsExpedientes.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & drVersionArchivo2.Item("Id_Documentacion") & " And Id_Idioma = 2")(0)(NOMBRE)
                                            End If
                                        End If
                                        oEstructura.Nivel_Documentacion = IIf(drVersionArchivo2.Item("nivel_documentacion") Is DBNull.Value, 0, drVersionArchivo2.Item("nivel_documentacion"))
                                        If (((oEstructura.Nivel_Documentacion = 2) And (oEstructura.Identificador_Tipo_Estructura = 1)) Or (oEstructura.Identificador_Tipo_Estructura = 2)) Or (oEstructura.Identificador_Tipo_Estructura = 4) Then
                                            oEstructura.Identificador_Estructura_Padre = drVersionArchivo2.Item("Id_Estructura_Padre")
                                            oEstructura.Identificador_Tipo_Carpeta_Padre = drVersionArchivo2.Item("Id_documentacion_Padre")
                                        Else
                                            oEstructura.Identificador_Estructura_Padre = 0
                                            oEstructura.Identificador_Tipo_Carpeta_Padre = 0
                                        End If
                                        oEstructura.Orden_Documentacion = IIf(drVersionArchivo2.Item("orden_documentacion") Is DBNull.Value, 0, drVersionArchivo2.Item("orden_documentacion"))
                                        oEstructura.Orden = IIf(drVersionArchivo2.Item("orden") Is DBNull.Value, 0, drVersionArchivo2.Item("orden"))
                                        oEstructura.Nombre_Estructura = drVersionArchivo2.Item(TITULO)

                                        ' Files at this level are handled like files one level up:
                                        ' numbered, described, hashed and compared against the
                                        ' branch's previous document.
                                        If Not drVersionArchivo2.Item("Id_Archivo") Is DBNull.Value Then

                                            iIndiceReinscritas = iIndiceReinscritas + 1

                                            If Not dsExpedientes.Tables("Versiones_Estructuras_Archivos").Columns.IndexOf("Orden") = -1 Then
                                                oEstructura.Orden = iIndiceReinscritas
                                            Else
                                                oEstructura.Orden = 0
                                            End If
                                            oEstructura.Identificador_Archivo = drVersionArchivo2.Item("Id_Archivo")

                                            Dim oArchivo As New Archivo
                                            oArchivo.Identificador_Archivo = drVersionArchivo2.Item("Id_Archivo")
                                            oArchivo.Nombre_Archivo = drVersionArchivo2.Item(TITULO)

                                            If drVersionArchivo2.Item("Proteccion") Is DBNull.Value OrElse drVersionArchivo2.Item("Proteccion") = "" Then
                                                drVersionArchivo2.Item("Proteccion") = ""
                                            End If

                                            oArchivo.Clave_Desproteccion = IIf(drVersionArchivo2.Item("Proteccion") Is DBNull.Value, "", drVersionArchivo2.Item("Proteccion"))
                                            oEstructuraDocumental.GetPropiedadesArchivo(drVersionArchivo2.Item("Ruta"), oArchivo.Hash, oArchivo.Size, oArchivo.Formato, False)
                                            oArchivo.Cve = IIf(drVersionArchivo2.Item("Cve") Is DBNull.Value, "", drVersionArchivo2.Item("Cve"))
                                            oArchivo.Fecha_Cve = IIf(drVersionArchivo2.Item("Fecha_Cve") Is DBNull.Value, Nothing, drVersionArchivo2.Item("Fecha_Cve"))
                                            oArchivo.Cumple_Politica_Firma = True

                                            ' This is the same comparison as one level up: the
                                            ' hash is collected, and in a traceable work with a
                                            ' branch each file is checked against that branch's
                                            ' previous hash set.
                                            If bEsDescargable Then
                                                listaHash.Add(oArchivo.Hash)
                                                tipoRama = oNodoDocumento.Identificador_Tipo_Rama
                                                If oTrabajoProfesional.Trazabilidad AndAlso tipoRama > 0 Then
                                                    oArchivo.Modificado_Version_Anterior = Not hashRama(tipoRama - 1).Contains(oArchivo.Hash)
                                                    oArchivo.Version_Anterior_Comparada = documentosRamas(tipoRama - 1)
                                                Else
                                                    oArchivo.Modificado_Version_Anterior = False
                                                    oArchivo.Version_Anterior_Comparada = ""
                                                End If


                                            End If

                                            Try
                                                oNodoEstructuraDocumental.Archivos(iIndiceArchivos) = oArchivo
                                            Catch ex As Exception
                                                Array.Resize(oNodoEstructuraDocumental.Archivos, iIndiceArchivos + 1)
                                                oNodoEstructuraDocumental.Archivos(iIndiceArchivos) = oArchivo
                                            End Try

                                            iIndiceArchivos = iIndiceArchivos + 1

                                            Try
                                                oNodoEstructuraDocumental.Estructuras(iIndiceEstructura) = oEstructura
                                            Catch ex As Exception
                                                Array.Resize(oNodoEstructuraDocumental.Estructuras, iIndiceEstructura + 1)
                                                oNodoEstructuraDocumental.Estructuras(iIndiceEstructura) = oEstructura
                                            End Try

                                            iIndiceEstructura = iIndiceEstructura + 1

                                        Else

                                            oEstructura.Orden = 0
                                            oEstructura.Identificador_Archivo = 0

                                            Try
                                                oNodoEstructuraDocumental.Estructuras(iIndiceEstructura) = oEstructura
                                            Catch ex As Exception
                                                Array.Resize(oNodoEstructuraDocumental.Estructuras, iIndiceEstructura + 1)
                                                oNodoEstructuraDocumental.Estructuras(iIndiceEstructura) = oEstructura
                                            End Try

                                            iIndiceEstructura = iIndiceEstructura + 1

                                        End If

                                    Next

                                End If
' Target of the Tortafen skip: the child is left out of both arrays, and the counters are
' unchanged.
SiguienteElemento:
                            Next

                        Next

                        ' Trims both arrays to the entries actually written. A document whose
                        ' Archivos started with 10 slots but produced 7 files ends with 7, and an
                        ' array that grew past its starting size keeps exactly its count.
                        Array.Resize(oNodoEstructuraDocumental.Estructuras, iIndiceEstructura)
                        Array.Resize(oNodoEstructuraDocumental.Archivos, iIndiceArchivos)

                        oNodoDocumento.Estructura_Documental = oNodoEstructuraDocumental

                    End If

                    ' Documents are stored in the order of the expediente's document rows as first
                    ' selected, filling the array sized for them.
                    oNodoExpediente.Documentos(iIndiceDocumentos) = oNodoDocumento
                    iIndiceDocumentos = iIndiceDocumentos + 1

                    ' A document becomes its branch's reference only when its tree was built (a
                    ' full response on a downloadable document) in a traceable work, which are the
                    ' same conditions under which its hashes were compared.
                    nuevoDocumento = Not bResumen AndAlso bEsDescargable AndAlso oTrabajoProfesional.Trazabilidad
                    tipoRama = oNodoDocumento.Identificador_Tipo_Rama

                    ' After each downloadable document with a branch in a traceable work, the set for its branch
                    ' is replaced with this document's hashes and its version, so the next
                    ' document of the same branch compares against this one. The set is not reset
                    ' between expedientes, so the result depends on the order in which
                    ' GetInfoTrabajoProfesionalBBDD returns the rows.
                    If nuevoDocumento AndAlso tipoRama > 0 Then

                        hashRama(tipoRama - 1).Clear()
                        ' Clear followed by AddRange copies the hashes into the branch set, so
                        ' clearing listaHash below leaves that set intact; it is cleared after every
                        ' document, so a document without a branch passes no hashes on.
                        hashRama(tipoRama - 1).AddRange(listaHash)
                        ' The version recorded here is what the next document of the branch
                        ' reports as Version_Anterior_Comparada.
                        documentosRamas(tipoRama - 1) = infoVersion

                    End If
                    listaHash.Clear()

                Next

                ' Each expediente node is stored once all its documents are built.
                oNodosExpediente(iIndiceExpedientes) = oNodoExpediente
                iIndiceExpedientes = iIndiceExpedientes + 1

            Next

            oTrabajoProfesional.Expedientes = oNodosExpediente

            ' Serialises the whole graph in one call. If it throws, Finally still closes the
            ' writer and removes the partial file.
            serializador.Serialize(streamwriter, oTrabajoProfesional)

            ' Closing flushes and releases the file so XmlDocument.Load can read it. Finally
            ' closes the writer again, which StreamWriter allows.
            streamwriter.Close()

            xmldoc = New XmlDocument
            ' The file is read back into an XmlDocument, and OuterXml gives the whole document as
            ' one string.
            xmldoc.Load(rutaDirectorioCompresionXML)

            estructuraXML = xmldoc.OuterXml
            ' If anything throws before this line, Finally removes the file.
            File.Delete(rutaDirectorioCompresionXML)

            ' "00" is the success code handed back through sResultado.
            sResultado = "00"

            Return estructuraXML

        Catch ex As Generic.Log.LogSavedException

            ' A LogSavedException from a nested call has already been logged, so it is passed on
            ' without being logged again.
            Throw ex

        Catch ex As Exception

            ' Any other error is written to the log file and replaced by a LogSavedException, so
            ' callers learn that an error was logged but not its details.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            ' Runs after success, after the early return and after errors alike.
            serializador = Nothing
            ' The writer is Nothing when the failure came before it was opened.
            If streamwriter IsNot Nothing Then
                streamwriter.Close()
            End If
            ' The path is Nothing when reading the configuration failed. Otherwise, any temporary
            ' file an earlier step left behind is removed here.
            If rutaDirectorioCompresionXML IsNot Nothing AndAlso File.Exists(rutaDirectorioCompresionXML) Then
                File.Delete(rutaDirectorioCompresionXML)
            End If
            streamwriter = Nothing
            xmldoc = Nothing
            dsExpedientes = Nothing
            oEstructuraDocumental = Nothing
            pdfManager = Nothing
            estructuraDocumentalAux = Nothing

        End Try

    End Function

#End Region

End Class

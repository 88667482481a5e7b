' Builds the full professional-work detail for one code as an XML string by reading a DataSet from
' GetInfoTrabajoProfesionalBBDD and filling a Trabajo_Profesional object tree: expedientes, then
' documents, then surfaces, architects, the administration send record and, if requested, the
' folder and file structure. The object tree is serialized with XmlSerializer to a uniquely named
' temporary file, which is reloaded into an XmlDocument and deleted once its OuterXml has been
' taken. While documents are walked in order, the file hashes of the last processed document on
' each branch type are kept so later documents on the same branch can flag files as changed. Any
' unexpected exception is logged and rethrown as LogSavedException, and the temporary file is
' removed in every case.
Imports System.Web
Imports System.Xml
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports Generic.ServiceComponents.Security.HttpModules
Imports System.XML.XPath
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Arquitectos.Visados.PortafirmasDIR3
Imports Generic.Reports.Document
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Pagos
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Pagos.Facturas
Imports SolteVan.ComponentesDeServidor.Registros
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports ZipForge
Imports SolteVan.ComponentesDeServidor.Seguridad.Clientes
Imports System.Xml.Serialization
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Arquitectos.Colegiados
Imports SolteVan.Datos.Utils.GestionDocumental
Imports SolteVan.ComponentesDeServidor.Registros.Utils
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable


    'Devuelve el detalle completo del Trabajo Profesional en formato XML
    Public Function GetInfoTrabajoProfesional_VersionSinSubcarpetas(ByVal sCodigo As String, ByVal bResumen As Boolean, ByVal iTipoCodigo As TiposCodigos, ByRef sResultado As String) As String

        Dim xmlser As XmlSerializer
        Dim escribir As StreamWriter
        Dim oXML As System.Xml.XmlDocument
        Dim datos As DataSet
        Dim tp As Trabajo_Profesional
        Dim oEE As EstructuraDocumental = New EstructuraDocumental
        Dim rExpediente As DataRow
        Dim rDocumento As DataRow
        Dim rArquitecto As DataRow
        Dim rArchivo As DataRow
        Dim rEstructura As DataRow
        Dim rUso As DataRow
        Dim rDocs As DataRow()
        Dim rRamas As DataRow()
        Dim rVersiones As DataRow()
        Dim rArquitectos As DataRow()
        Dim rSup As DataRow()

        Dim NodosExpediente_C As Expediente.NodoExpediente()
        Dim NodosDocumento_C As Expediente.NodoDocumento()
        Dim ArquitectosDocumento_C As NodoArquitecto()
        Dim Superficies_C As Expediente.Superficie()

        Dim iExp, iDoc, iSup, iArq, iEst, iArch As Integer
        Dim dtVisado As DateTime
        Dim bDescargable As Boolean

        Dim viCodigoDocumento As Integer
        Dim vidExpediente As Integer
        Dim nombreFichero As String
        Dim sNumeroVersionActual As String = ""
        Dim strConsultaBD As String = ""

        Dim lista As ArrayList
        Dim iIndiceTipoRama As Integer

        'Listas del contenido de los archivos en cada documento para verificar modificaciones del mismo unicamente en relacion a la rama anterior
        Dim iNumeroMaximoDeRamas As Integer = [Enum].GetValues(GetType(SolteVan.ComponentesDeServidor.Constantes.TiposRamas)).Length
        ' One slot per branch type, indexed by the branch type id minus one, e.g. type 2 uses slot
        ' 1. Each slot holds the version number and file hashes of the last document processed on
        ' that branch. Only slots 0 to count-1 are initialised by the loop below.
        Dim sNumerosVersionAtras(iNumeroMaximoDeRamas) As String
        Dim listas_archivos_ramas(iNumeroMaximoDeRamas) As ArrayList
        Dim oEAD As EstructuraDocumental = New EstructuraDocumental


        'Subcarpetas
        Dim rEst_Subs As DataRow()
        Dim rEstr_Subs As DataRow
        Dim rSubcarpetas As DataRow()
        Dim rArch_Subs As DataRow()
        Dim strSubcarpetas As String


        Try

            Dim ahora As DateTime = Now
            ' The timestamp digits plus a new GUID make the name unique per call, so concurrent
            ' requests do not share a temporary file.
            Dim nombreFichero_Temporal As String = ahora.Year & ahora.Month & ahora.Day & ahora.Hour & ahora.Minute & ahora.Second & ahora.Millisecond & Guid.NewGuid().ToString()
            nombreFichero = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPathConcellos")

            If Not Directory.Exists(nombreFichero) Then
                Directory.CreateDirectory(nombreFichero)
            End If

            ' Only the first 12 characters of the hash of that unique string are used as the file
            ' name, in the configured compression directory, with an .xml extension.
            nombreFichero = Path.Combine(nombreFichero, Generic.ServiceComponents.Utilities.GeneraHash(nombreFichero_Temporal).Substring(0, 12) & ".xml")
            '-------------------------------------------------------------------
            xmlser = New XmlSerializer(GetType(Expediente.Trabajo_Profesional))
            ' Opened before any data is read, so the Finally block must close it and delete the
            ' file even when the query or the mapping fails.
            escribir = New StreamWriter(nombreFichero)

            lista = New ArrayList

            ' Every branch slot starts empty, so the first document on a branch has nothing to
            ' compare against.
            For iNumeroRamas As Integer = 0 To iNumeroMaximoDeRamas - 1
                listas_archivos_ramas(iNumeroRamas) = New ArrayList
                sNumerosVersionAtras(iNumeroRamas) = ""
            Next

            ' strConsultaBD is filled by the data method. On a Nothing result it becomes the
            ' status returned to the caller, and the function returns an empty string instead of
            ' XML.
            datos = GetInfoTrabajoProfesionalBBDD(sCodigo, iTipoCodigo, strConsultaBD, -1)

            If (datos Is Nothing) Then
                sResultado = strConsultaBD
                Return ""
            End If

            ' The file rows are handed to ComponerRutadeFichero before the per-file loop reads
            ' their "Ruta" values for GetPropiedadesArchivo.
            oEAD.ComponerRutadeFichero(datos.Tables("Versiones_Estructuras_Archivos"))


            tp = New Trabajo_Profesional


            'Esta comprobación la metemos para hacer retrocompatible la obtención de Infoxml para TPs antiguos tanto de actuaciones de Carpeta como trabajos profesionales
            If Not datos.Tables("Trabajo_Profesional") Is Nothing AndAlso datos.Tables("Trabajo_Profesional").Rows.Count > 0 Then
                'Si tiene trazabilidad
                tp.Trazabilidad = True
                'Si Trazabilidad puede que sCodigo sea el CTP o el codigo de envio
                tp.Codigo_Trabajo_Profesional = datos.Tables("Trabajo_Profesional").Rows(0)("Codigo_Trabajo_Profesional")
            Else
                ' Without a Trabajo_Profesional row the work code is derived from sCodigo
                ' according to its type. A send code such as "ABC-12" keeps only "ABC", and a send
                ' code with no hyphen gives an empty work code.
                tp.Trazabilidad = False
                If iTipoCodigo = TiposCodigos.Expediente Then
                    'Como esXML no tiene trazabilidad podemos afirmar que AS es el codigo de expediente
                    tp.Codigo_Trabajo_Profesional = sCodigo
                ElseIf iTipoCodigo = TiposCodigos.Envio Then
                    'AS va a ser el CodigoEnvio
                    'Contemplamos casos en los que por error o por desconocimiento no enviaron el 
                    'Codigo de envio y mandaron solo el CodigoExpediente
                    If sCodigo.IndexOf("-") > -1 Then
                        tp.Codigo_Trabajo_Profesional = sCodigo.Split("-"c)(0)
                    Else
                        tp.Codigo_Trabajo_Profesional = ""
                    End If
                ElseIf iTipoCodigo = TiposCodigos.TrabajoProfesional Then
                    'Como no tiene trazabilidad podemos afirmar que SC es el CodigoExpediente del Trabajo Profesional
                    tp.Codigo_Trabajo_Profesional = sCodigo
                End If
            End If


            ' Work title and location come from the first expediente and first address rows. An
            ' empty table makes these lines throw, which ends in the logged exception path.
            tp.Objeto_Trabajo_Profesional = datos.Tables("Expedientes").Rows(0)(TITULO)
            'El objeto del expediente va a ser el titulo del trabajo profesional

            'En Carpeta Conselleria no tenemos tipología pero podemos generarla con los USOs de los documentos
            tp.Tipologia = ""


            tp.Ubicacion = datos.Tables(TABLA_DIRECCIONES).Rows(0)("Calle")
            tp.Identificador_Ayuntamiento = datos.Tables(TABLA_DIRECCIONES).Rows(0)("Id_Municipio")

            ' One node per expediente row, filled by position with iExp.
            ReDim NodosExpediente_C(datos.Tables("Expedientes").Rows.Count - 1)
            iExp = 0

            For Each rExpediente In datos.Tables("Expedientes").Rows

                vidExpediente = rExpediente(ID_EXPEDIENTE)

                Dim NodoExpediente_C As New Expediente.NodoExpediente

                'En este caso el código de envio de la versión actual es EXPConselleria-CodigoDocumento
                'Como se ha subido para responder a un requerimiento, tendremos uno solo


                NodoExpediente_C.Codigo_Expediente = rExpediente(EXPEDIENTE_CODIGO)


                NodoExpediente_C.Objeto_Expediente = rExpediente(TITULO)

                'Incluimos todos los documentos no borrados del expediente
                'Puede ser que un documento no haya generado ninguna version
                'Tambien puede ser que un documento solo haya generado una versión por fichero
                'Y tambien puede ser que un documento haya generado versiones con más de un fichero.
                rDocs = datos.Tables(TABLA_DOCUMENTOS).Select("Id_Expediente = " & vidExpediente & " And Id_Tratamiento_Formato = 2 And Visible_Administracion = 1")
                ' Only documents with Id_Tratamiento_Formato = 2 and Visible_Administracion = 1
                ' are exported. With no match, ReDim to -1 gives an empty array rather than
                ' Nothing.
                ReDim NodosDocumento_C(rDocs.Length - 1)
                iDoc = 0
                For Each rDocumento In rDocs


                    ' The document id and the expediente id key every later Select on the child
                    ' tables for this document.
                    viCodigoDocumento = rDocumento("Id_Documento")

                    '-------------------------------------------------------------------------


                    If tp.Trazabilidad Then
                        ' With traceability, version rows are matched by the document that
                        ' generated the version, otherwise by the owning document. Type 5
                        ' structure rows are excluded here and handled separately as the subfolder
                        ' root below.
                        rVersiones = datos.Tables("Versiones_Estructuras_Archivos").Select("Id_Expediente = " & vidExpediente & " And Id_Documento_Genera_Version = " & viCodigoDocumento & " And Id_Tipo_Estructura <> 5")
                    Else
                        rVersiones = datos.Tables("Versiones_Estructuras_Archivos").Select("Id_Expediente = " & vidExpediente & " And Id_Documento = " & viCodigoDocumento & " And Id_Tipo_Estructura <> 5")
                    End If
                    rRamas = datos.Tables("Documentos_Ramas").Select("Id_Expediente = " & vidExpediente & " And Id_Documento = " & viCodigoDocumento)

                    Dim NodoDocumento_C As New Expediente.NodoDocumento
                    NodoDocumento_C.Identificador_Documento = rDocumento("Id_Documento")
                    NodoDocumento_C.Identificador_Tipo_Documento = rDocumento("Id_Tipo_Documento_Titulo")

                    ' Lookups take row 0 of the filter for language 1 (Castilian field) and
                    ' language 2 (Galician field). A missing translation throws
                    ' IndexOutOfRangeException, which is logged.
                    NodoDocumento_C.Descripcion_Tipo_Documento_Castellano = datos.Tables("Tipos_Documentos").Select("Id_Tipo_Documento_Titulo = " & rDocumento("Id_Tipo_Documento_Titulo") & " And Id_Idioma = 1")(0)("Nombre_Oficial")
                    NodoDocumento_C.Descripcion_Tipo_Documento_Gallego = datos.Tables("Tipos_Documentos").Select("Id_Tipo_Documento_Titulo = " & rDocumento("Id_Tipo_Documento_Titulo") & " And Id_Idioma = 2")(0)("Nombre_Oficial")

                    '###################################################################################################
                    NodoDocumento_C.Titulo_Documento = rDocumento(TITULO)
                    ' IIf evaluates both branches, but the DBNull check still maps a null
                    ' complementary title to an empty string.
                    NodoDocumento_C.Titulo_Complementario = IIf(rDocumento("Titulo_Complementario") Is DBNull.Value, "", rDocumento("Titulo_Complementario"))

                    'Version visada
                    If rDocumento("Fecha_Visado") Is DBNull.Value Then
                        ' An unvisaed document has no visa date, no branch number and an empty
                        ' version number. Its branch type still comes from the document row if the
                        ' column exists and is not null.
                        NodoDocumento_C.Visado = False
                        NodoDocumento_C.Fecha_Visado = Nothing
                        NodoDocumento_C.Numero_Rama = ""

                        If Not datos.Tables(TABLA_DOCUMENTOS).Columns.IndexOf("Id_Tipo_Rama") = -1 AndAlso Not rDocumento("Id_Tipo_Rama") Is DBNull.Value Then

                            NodoDocumento_C.Identificador_Tipo_Rama = rDocumento("Id_Tipo_Rama")
                            ' Only ids 1, 2 and 3 map to a branch name. Any other id leaves
                            ' Tipo_Rama unassigned while the id and both descriptions are still
                            ' set.
                            Select Case CInt(rDocumento("Id_Tipo_Rama"))
                                Case 1
                                    NodoDocumento_C.Tipo_Rama = TiposRamas.Proyecto.ToString()
                                Case 2
                                    NodoDocumento_C.Tipo_Rama = TiposRamas.Dirección.ToString()
                                Case 3
                                    NodoDocumento_C.Tipo_Rama = TiposRamas.Ejecución.ToString()
                            End Select
                            NodoDocumento_C.Descripcion_Tipo_Rama_Castellano = datos.Tables("Tipos_Ramas").Select("Id_Tipo_Rama = " & rDocumento("Id_Tipo_Rama") & " And Id_Idioma = 1")(0)(NOMBRE)
                            NodoDocumento_C.Descripcion_Tipo_Rama_Gallego = datos.Tables("Tipos_Ramas").Select("Id_Tipo_Rama = " & rDocumento("Id_Tipo_Rama") & " And Id_Idioma = 2")(0)(NOMBRE)
                        Else
                            NodoDocumento_C.Identificador_Tipo_Rama = 0
                            NodoDocumento_C.Tipo_Rama = ""
                            NodoDocumento_C.Descripcion_Tipo_Rama_Castellano = ""
                            NodoDocumento_C.Descripcion_Tipo_Rama_Gallego = ""
                        End If

                        ' An empty version number here also becomes the "previous version" label
                        ' stored for this branch at the end of the document loop.
                        NodoDocumento_C.Numero_Version = ""
                    Else
                        ' A visaed document takes its branch number from the first
                        ' Documentos_Ramas row if there is one.
                        NodoDocumento_C.Visado = True
                        NodoDocumento_C.Fecha_Visado = rDocumento("Fecha_Visado")

                        If rRamas.Length > 0 Then
                            NodoDocumento_C.Numero_Rama = IIf(rRamas(0)("Numero_Rama") Is DBNull.Value, "", rRamas(0)("Numero_Rama"))
                        Else
                            NodoDocumento_C.Numero_Rama = ""
                        End If

                        If Not datos.Tables(TABLA_DOCUMENTOS).Columns.IndexOf("Id_Tipo_Rama") = -1 AndAlso Not rDocumento("Id_Tipo_Rama") Is DBNull.Value Then

                            NodoDocumento_C.Identificador_Tipo_Rama = rDocumento("Id_Tipo_Rama")

                            ' The branch name prefers the Id_Tipo_Rama of the first
                            ' Documentos_Ramas row. The id and the Castilian and Galician
                            ' descriptions still come from the document row, so the two can
                            ' differ.
                            Select Case CInt(If(rRamas.Length > 0, rRamas(0)("Id_Tipo_Rama"), rDocumento("Id_Tipo_Rama")))
                                Case 1
                                    NodoDocumento_C.Tipo_Rama = TiposRamas.Proyecto.ToString()
                                Case 2
                                    NodoDocumento_C.Tipo_Rama = TiposRamas.Dirección.ToString()
                                Case 3
                                    NodoDocumento_C.Tipo_Rama = TiposRamas.Ejecución.ToString()
                            End Select
                            NodoDocumento_C.Descripcion_Tipo_Rama_Castellano = datos.Tables("Tipos_Ramas").Select("Id_Tipo_Rama = " & rDocumento("Id_Tipo_Rama") & " And Id_Idioma = 1")(0)(NOMBRE)
                            NodoDocumento_C.Descripcion_Tipo_Rama_Gallego = datos.Tables("Tipos_Ramas").Select("Id_Tipo_Rama = " & rDocumento("Id_Tipo_Rama") & " And Id_Idioma = 2")(0)(NOMBRE)
                        Else
                            NodoDocumento_C.Identificador_Tipo_Rama = 0
                            NodoDocumento_C.Tipo_Rama = ""
                            NodoDocumento_C.Descripcion_Tipo_Rama_Castellano = ""
                            NodoDocumento_C.Descripcion_Tipo_Rama_Gallego = ""
                        End If

                        ' The version number is the first version row's Numero_Version, falling
                        ' back to the document id. For example, document 57 with no version rows
                        ' gets version "57".
                        If rVersiones.Length > 0 Then
                            NodoDocumento_C.Numero_Version = IIf(rVersiones(0)("Numero_Version") Is DBNull.Value, NodoDocumento_C.Identificador_Documento, CInt(rVersiones(0)("Numero_Version")))
                        Else
                            NodoDocumento_C.Numero_Version = NodoDocumento_C.Identificador_Documento
                        End If

                    End If

                    ' Kept so that, after this document's files are processed, this number can be
                    ' stored as the comparison label for the next document on the same branch.
                    sNumeroVersionActual = NodoDocumento_C.Numero_Version

                    ' Surfaces are matched by expediente and document. Each plant type and use id
                    ' is resolved to both language names, and Es_Reforma = 1 becomes a true reform
                    ' flag.
                    rSup = datos.Tables("Superficies").Select("Id_Expediente = " & vidExpediente & " And Id_Documento = " & viCodigoDocumento)
                    ReDim Superficies_C(rSup.Length - 1)
                    iSup = 0
                    For Each rUso In rSup
                        Dim Superficie As New Expediente.Superficie
                        Superficie.Identificador_Tipo_Planta = rUso("Id_Tipo_Planta")
                        Superficie.Descripcion_Tipo_Planta_Castellano = datos.Tables("Tipos_Plantas").Select("Id_Tipo_Planta = " & rUso("Id_Tipo_Planta") & " And Id_Idioma = 1")(0)(NOMBRE)
                        Superficie.Descripcion_Tipo_Planta_Gallego = datos.Tables("Tipos_Plantas").Select("Id_Tipo_Planta = " & rUso("Id_Tipo_Planta") & " And Id_Idioma = 2")(0)(NOMBRE)

                        Superficie.Nivel = rUso("Nivel")
                        Superficie.Repeticiones_Planta = rUso("Numero_Plantas")

                        Superficie.Identificador_Tipo_Uso = rUso("Id_Uso")
                        Superficie.Descripcion_Tipo_Uso_Castellano = datos.Tables("Tipos_Usos").Select("Id_Uso = " & rUso("Id_Uso") & " And Id_Idioma = 1")(0)(NOMBRE)
                        Superficie.Descripcion_Tipo_Uso_Gallego = datos.Tables("Tipos_Usos").Select("Id_Uso = " & rUso("Id_Uso") & " And Id_Idioma = 2")(0)(NOMBRE)

                        Superficie.Superficie_Reforma = CInt(rUso("Es_Reforma")) = 1



                        Superficie.Superficie_Construida = rUso("Superficie")
                        Superficies_C(iSup) = Superficie
                        iSup += 1
                    Next
                    NodoDocumento_C.Superficies = Superficies_C
                    '-------------------------------------------------------------------------

                    rArquitectos = datos.Tables(TABLA_COLEGIADOS).Select("Id_Expediente = " & vidExpediente & " And Id_Documento = " & viCodigoDocumento)
                    ' One architect node per collegiate row for this document. The Id_Colegiado
                    ' value is exported as the collegiate number.
                    ReDim ArquitectosDocumento_C(rArquitectos.Length - 1)
                    iArq = 0
                    For Each rArquitecto In rArquitectos
                        Dim NodoArquitecto_C As New NodoArquitecto

                        NodoArquitecto_C.Numero_Colegiado = rArquitecto("Id_Colegiado")
                        NodoArquitecto_C.Nombre_Colegiado = rArquitecto(NOMBRE)
                        NodoArquitecto_C.Nif_Colegiado = rArquitecto("Nif")
                        ArquitectosDocumento_C(iArq) = NodoArquitecto_C

                        iArq += 1

                    Next

                    NodoDocumento_C.Arquitectos_Participantes = ArquitectosDocumento_C
                    '-------------------------------------------------------------------------
                    bDescargable = oEE.bDocumentoDescargable(NodoExpediente_C.Codigo_Expediente, viCodigoDocumento)
                    Dim envioAdministracion As New Expediente.EnvioAdministracion
                    If rVersiones.Length > 0 Then
                        envioAdministracion.Codigo_Envio = IIf(rVersiones(0)("Codigo_Envio") Is DBNull.Value, rExpediente(EXPEDIENTE_CODIGO) & "-" & rDocumento("Id_Documento"), rVersiones(0)("Codigo_Envio"))
                    Else
                        envioAdministracion.Codigo_Envio = rExpediente(EXPEDIENTE_CODIGO) & "-" & rDocumento("Id_Documento")
                    End If


                    ' When download is authorised, the dtVisado value after the call becomes the
                    ' authorisation date and Descargado is set to True. In both branches
                    ' Descargable mirrors bDescargable and the last download date is left empty.
                    If oEE.bDocumentoDescargaAutorizada(vidExpediente, viCodigoDocumento, dtVisado, False) Then
                        envioAdministracion.Autorizado = True
                        envioAdministracion.Fecha_Autorizacion = dtVisado
                        envioAdministracion.Descargable = bDescargable

                        envioAdministracion.Descargado = True
                        envioAdministracion.Fecha_Ultima_Descarga = Nothing
                    Else
                        envioAdministracion.Autorizado = False
                        envioAdministracion.Fecha_Autorizacion = Nothing
                        envioAdministracion.Descargable = bDescargable

                        envioAdministracion.Descargado = False
                        envioAdministracion.Fecha_Ultima_Descarga = Nothing
                    End If




                    NodoDocumento_C.Envio_Administracion = envioAdministracion
                    '-------------------------------------------------------------------------
                    If Not bResumen AndAlso bDescargable Then
                        ' The folder and file tree is built only for full (non-summary) requests
                        ' on downloadable documents. Otherwise Estructura_Documental stays unset
                        ' and no hashes are recorded for branch comparison.
                        Dim Estructura_C As New NodoEstructuraDocumental
                        ' Sized to the number of non-root version rows as an upper bound and
                        ' trimmed to the real count after the loops.
                        Dim Estructuras_C(rVersiones.Length - 1) As Estructura

                        Dim Archivos_C() As Archivo
                        Dim dvVistaDeRamas As DataView


                        ' The same traceability rule as rVersiones decides which document column
                        ' is used to count this document's file rows.
                        If tp.Trazabilidad Then
                            strSubcarpetas = " And Id_Documento_Genera_Version = " & viCodigoDocumento
                        Else
                            strSubcarpetas = " And Id_Documento = " & viCodigoDocumento
                        End If

                        ' Archivos_C gets one slot per version row of this document that has a
                        ' file id, and is trimmed to iArch at the end.
                        ReDim Archivos_C(datos.Tables("Versiones_Estructuras_Archivos").Select("Id_Expediente = " & vidExpediente & strSubcarpetas & " And Id_Archivo Not Is NULL").Length - 1)

                        ' Filtering and sorting the DefaultView does not affect the
                        ' DataTable.Select calls used elsewhere, which always read the whole
                        ' table.
                        dvVistaDeRamas = datos.Tables("Versiones_Estructuras_Archivos").DefaultView

                        strSubcarpetas = "Id_Expediente = " & vidExpediente & " And Id_Documento = " & viCodigoDocumento & " And Id_Tipo_Estructura = 5"
                        dvVistaDeRamas.RowFilter = strSubcarpetas
                        ' With several type 5 root rows for the document, sorting by Titulo
                        ' descending makes row 0 the one with the greatest title, and only its
                        ' children are exported.
                        dvVistaDeRamas.Sort = "Titulo DESC"

                        If dvVistaDeRamas.Count > 0 Then
                            Dim iIdEstructura As Integer = dvVistaDeRamas(0)("Id_Estructura")
                            strSubcarpetas = "Id_Expediente = " & vidExpediente & " And Id_Documento = " & viCodigoDocumento & " And Id_Estructura_Padre = " & iIdEstructura

                            rSubcarpetas = datos.Tables("Versiones_Estructuras_Archivos").Select(strSubcarpetas)
                        Else
                            ' No root row means an empty subfolder list, so the document gets
                            ' empty structure and file arrays.
                            rSubcarpetas = New DataRow() {}
                        End If


                        iEst = 0
                        iArch = 0
                        ' The tree is read three levels below the root: its direct children, their
                        ' children, and, for children without a file, one more level. Each level
                        ' maps the same fields from its own row.
                        For Each rEstructura In rSubcarpetas
                            Dim oEst As New Estructura


                            oEst.Identificador_Tipo_Estructura = rEstructura("Id_Tipo_Estructura")
                            oEst.Descripcion_Tipo_Estructura_Castellano = datos.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & rEstructura("Id_Tipo_Estructura") & " And Id_Idioma = 1")(0)(NOMBRE)
                            oEst.Descripcion_Tipo_Estructura_Gallego = datos.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & rEstructura("Id_Tipo_Estructura") & " And Id_Idioma = 2")(0)(NOMBRE)

                            oEst.Identificador_Estructura = rEstructura("Id_Estructura") 'Id_Estructura

                            oEst.Identificador_Tipo_Carpeta = 0
                            oEst.Descripcion_Tipo_Carpeta_Castellano = ""
                            oEst.Descripcion_Tipo_Carpeta_Gallego = ""
                            ' Only structure types 1 and 2 carry a documentation (folder) type,
                            ' and only when Id_Documentacion is not null. Otherwise the folder
                            ' type stays 0 with empty names.
                            If (oEst.Identificador_Tipo_Estructura = 1) OrElse (oEst.Identificador_Tipo_Estructura = 2) Then
                                If Not rEstructura("Id_Documentacion") Is DBNull.Value Then
                                    oEst.Identificador_Tipo_Carpeta = rEstructura("Id_Documentacion")
                                    oEst.Descripcion_Tipo_Carpeta_Castellano = datos.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & rEstructura("Id_Documentacion") & " And Id_Idioma = 1")(0)(NOMBRE)
                                    oEst.Descripcion_Tipo_Carpeta_Gallego = datos.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & rEstructura("Id_Documentacion") & " And Id_Idioma = 2")(0)(NOMBRE)
                                End If
                            End If

                            ' Types 1 and 5 are exported with parent 0. Every other type keeps its
                            ' Id_Estructura_Padre.
                            If (oEst.Identificador_Tipo_Estructura <> 1) AndAlso (oEst.Identificador_Tipo_Estructura <> 5) Then
                                oEst.Identificador_Estructura_Padre = rEstructura("Id_Estructura_Padre")
                            Else
                                oEst.Identificador_Estructura_Padre = 0
                            End If
                            oEst.Nombre_Estructura = rEstructura(TITULO)
                            ' First-level entries are folders, so they get order 0 and no file id.
                            oEst.Orden = 0
                            oEst.Identificador_Archivo = 0
                            Estructuras_C(iEst) = oEst
                            iEst += 1
                            ' The second level is selected by parent id alone, without filtering
                            ' on expediente or document.
                            strSubcarpetas = "Id_Estructura_Padre = " & rEstructura("Id_Estructura")
                            rEst_Subs = datos.Tables("Versiones_Estructuras_Archivos").Select(strSubcarpetas)
                            For Each rEstr_Subs In rEst_Subs
                                ' A row with a file id is exported both as a structure entry and
                                ' as an Archivo. A row without one is treated as a folder and its
                                ' children are read next.
                                If Not rEstr_Subs("Id_Archivo") Is DBNull.Value Then
                                    oEst = New Estructura
                                    oEst.Identificador_Tipo_Estructura = rEstr_Subs("Id_Tipo_Estructura")
                                    oEst.Descripcion_Tipo_Estructura_Castellano = datos.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & rEstr_Subs("Id_Tipo_Estructura") & " And Id_Idioma = 1")(0)(NOMBRE)
                                    oEst.Descripcion_Tipo_Estructura_Gallego = datos.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & rEstr_Subs("Id_Tipo_Estructura") & " And Id_Idioma = 2")(0)(NOMBRE)

                                    oEst.Identificador_Estructura = rEstr_Subs("Id_Estructura") 'Id_Estructura

                                    oEst.Identificador_Tipo_Carpeta = 0
                                    oEst.Descripcion_Tipo_Carpeta_Castellano = ""
                                    oEst.Descripcion_Tipo_Carpeta_Gallego = ""
                                    If (oEst.Identificador_Tipo_Estructura = 1) OrElse (oEst.Identificador_Tipo_Estructura = 2) Then
                                        If Not rEstr_Subs("Id_Documentacion") Is DBNull.Value Then
                                            oEst.Identificador_Tipo_Carpeta = rEstr_Subs("Id_Documentacion")
                                            oEst.Descripcion_Tipo_Carpeta_Castellano = datos.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & rEstr_Subs("Id_Documentacion") & " And Id_Idioma = 1")(0)(NOMBRE)
                                            oEst.Descripcion_Tipo_Carpeta_Gallego = datos.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & rEstr_Subs("Id_Documentacion") & " And Id_Idioma = 2")(0)(NOMBRE)
                                        End If
                                    End If

                                    If (oEst.Identificador_Tipo_Estructura <> 1) AndAlso (oEst.Identificador_Tipo_Estructura <> 5) Then
                                        oEst.Identificador_Estructura_Padre = rEstr_Subs("Id_Estructura_Padre")
                                    Else
                                        oEst.Identificador_Estructura_Padre = 0
                                    End If
                                    oEst.Nombre_Estructura = rEstr_Subs(TITULO)
                                    ' The Orden column may be absent from the table, in which case
                                    ' order is 0, as it is for a null value.
                                    If Not datos.Tables("Versiones_Estructuras_Archivos").Columns.IndexOf("Orden") = -1 Then
                                        oEst.Orden = IIf(rEstr_Subs("Orden") Is DBNull.Value, 0, rEstr_Subs("Orden"))
                                    Else
                                        oEst.Orden = 0
                                    End If
                                    oEst.Identificador_Archivo = rEstr_Subs("Id_Archivo")

                                    Dim Archivo As New Archivo
                                    Archivo.Identificador_Archivo = rEstr_Subs("Id_Archivo")
                                    Archivo.Nombre_Archivo = rEstr_Subs(TITULO)
                                    Archivo.Clave_Desproteccion = IIf(rEstr_Subs("Proteccion") Is DBNull.Value, "", rEstr_Subs("Proteccion"))
                                    ' GetPropiedadesArchivo fills the hash, size and format from
                                    ' the stored path. The hash is what the branch comparison
                                    ' below relies on.
                                    oEE.GetPropiedadesArchivo(rEstr_Subs("Ruta"), Archivo.Hash, Archivo.Size, Archivo.Formato, False)

                                    Archivo.Cve = IIf(rEstr_Subs("Cve") Is DBNull.Value, "", rEstr_Subs("Cve"))
                                    Archivo.Fecha_Cve = IIf(rEstr_Subs("Fecha_Cve") Is DBNull.Value, Nothing, rEstr_Subs("Fecha_Cve"))
                                    Archivo.Cumple_Politica_Firma = IIf(rEstr_Subs("Id_Entidad_Certificadora") Is DBNull.Value, False, True)

                                    If bDescargable Then
                                        lista.Add(Archivo.Hash)
                                        iIndiceTipoRama = NodoDocumento_C.Identificador_Tipo_Rama
                                        If tp.Trazabilidad AndAlso iIndiceTipoRama > 0 Then
                                            ' A file counts as modified when its hash is not among
                                            ' the hashes of the previous document on the same
                                            ' branch type. For example, if the previous document
                                            ' held {h1, h2}, a file with h2 gives False and one
                                            ' with h3 gives True. The comparison label is that
                                            ' document's version number.
                                            Archivo.Modificado_Version_Anterior = Not listas_archivos_ramas(iIndiceTipoRama - 1).Contains(Archivo.Hash)
                                            Archivo.Version_Anterior_Comparada = sNumerosVersionAtras(iIndiceTipoRama - 1)
                                        Else
                                            ' Without traceability or a branch type, files at this
                                            ' level are reported as not modified.
                                            Archivo.Modificado_Version_Anterior = False
                                            Archivo.Version_Anterior_Comparada = ""
                                        End If
                                    End If
                                    '-------------------------------------------------------------------------
                                    Archivos_C(iArch) = Archivo
                                    iArch += 1
                                    Estructuras_C(iEst) = oEst
                                    iEst += 1
                                Else
                                    strSubcarpetas = "Id_Estructura_Padre = " & rEstr_Subs("Id_Estructura")
                                    rArch_Subs = datos.Tables("Versiones_Estructuras_Archivos").Select(strSubcarpetas)
                                    ' Children of a file-less second-level row are exported even
                                    ' when they have no file, so empty folders appear in the
                                    ' structure.
                                    For Each rArchivo In rArch_Subs
                                        oEst = New Estructura
                                        oEst.Identificador_Tipo_Estructura = rArchivo("Id_Tipo_Estructura")
                                        oEst.Descripcion_Tipo_Estructura_Castellano = datos.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & rArchivo("Id_Tipo_Estructura") & " And Id_Idioma = 1")(0)(NOMBRE)
                                        oEst.Descripcion_Tipo_Estructura_Gallego = datos.Tables("Tipos_Estructuras").Select("Id_Tipo_Estructura = " & rArchivo("Id_Tipo_Estructura") & " And Id_Idioma = 2")(0)(NOMBRE)
                                        oEst.Identificador_Estructura = rArchivo("Id_Estructura") 'Id_Estructura

                                        oEst.Identificador_Tipo_Carpeta = 0
                                        oEst.Descripcion_Tipo_Carpeta_Castellano = ""
                                        oEst.Descripcion_Tipo_Carpeta_Gallego = ""
                                        If (oEst.Identificador_Tipo_Estructura = 1) OrElse (oEst.Identificador_Tipo_Estructura = 2) Then
                                            If Not rArchivo("Id_Documentacion") Is DBNull.Value Then
                                                oEst.Identificador_Tipo_Carpeta = rArchivo("Id_Documentacion")
                                                oEst.Descripcion_Tipo_Carpeta_Castellano = datos.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & rArchivo("Id_Documentacion") & " And Id_Idioma = 1")(0)(NOMBRE)
                                                oEst.Descripcion_Tipo_Carpeta_Gallego = datos.Tables("Tipos_Documentacion").Select("Id_Documentacion = " & rArchivo("Id_Documentacion") & " And Id_Idioma = 2")(0)(NOMBRE)
                                            End If
                                        End If

                                        ' For these third-level rows the parent id is taken from
                                        ' the enclosing second-level row, not from rArchivo.
                                        If (oEst.Identificador_Tipo_Estructura <> 1) AndAlso (oEst.Identificador_Tipo_Estructura <> 5) Then
                                            oEst.Identificador_Estructura_Padre = rEstr_Subs("Id_Estructura_Padre")
                                        Else
                                            oEst.Identificador_Estructura_Padre = 0
                                        End If
                                        oEst.Nombre_Estructura = rArchivo(TITULO)
                                        'Si es nulo es porque no tiene archivos, como vamos a rellenar tambien las carpetas vacias
                                        If Not rArchivo("Id_Archivo") Is DBNull.Value Then
                                            If Not datos.Tables("Versiones_Estructuras_Archivos").Columns.IndexOf("Orden") = -1 Then
                                                oEst.Orden = IIf(rArchivo("Orden") Is DBNull.Value, 0, rArchivo("Orden"))
                                            Else
                                                oEst.Orden = 0
                                            End If
                                            oEst.Identificador_Archivo = rArchivo("Id_Archivo")
                                            Dim Archivo As New Archivo
                                            Archivo.Identificador_Archivo = rArchivo("Id_Archivo")
                                            Archivo.Nombre_Archivo = rArchivo(TITULO)
                                            Archivo.Clave_Desproteccion = IIf(rArchivo("Proteccion") Is DBNull.Value, "", rArchivo("Proteccion"))
                                            oEE.GetPropiedadesArchivo(rArchivo("Ruta"), Archivo.Hash, Archivo.Size, Archivo.Formato, False)

                                            Archivo.Cve = IIf(rArchivo("Cve") Is DBNull.Value, "", rArchivo("Cve"))
                                            Archivo.Fecha_Cve = IIf(rArchivo("Fecha_Cve") Is DBNull.Value, Nothing, rArchivo("Fecha_Cve"))
                                            Archivo.Cumple_Politica_Firma = IIf(rArchivo("Id_Entidad_Certificadora") Is DBNull.Value, False, True)

                                            If bDescargable Then
                                                lista.Add(Archivo.Hash)
                                                iIndiceTipoRama = NodoDocumento_C.Identificador_Tipo_Rama
                                                If tp.Trazabilidad AndAlso iIndiceTipoRama > 0 Then
                                                    Archivo.Modificado_Version_Anterior = Not listas_archivos_ramas(iIndiceTipoRama - 1).Contains(Archivo.Hash)
                                                    Archivo.Version_Anterior_Comparada = sNumerosVersionAtras(iIndiceTipoRama - 1)
                                                Else
                                                    ' At this third level, a file with no traceability
                                                    ' or no branch type is reported as modified, unlike
                                                    ' the second level, which reports False.
                                                    Archivo.Modificado_Version_Anterior = True
                                                    Archivo.Version_Anterior_Comparada = ""
                                                End If
                                            End If
                                            '-------------------------------------------------------------------------
                                            Archivos_C(iArch) = Archivo
                                            iArch += 1
                                            Estructuras_C(iEst) = oEst
                                            iEst += 1
                                        Else
                                            ' An empty folder contributes a structure entry only.
                                            ' No Archivo is added, so iArch does not advance.
                                            oEst.Orden = 0
                                            oEst.Identificador_Archivo = 0
                                            Estructuras_C(iEst) = oEst
                                            iEst += 1
                                        End If
                                    Next


                                End If
                            Next
                        Next
                        ' Trimming to the filled counts removes the unused slots reserved by the
                        ' upper-bound sizing.
                        Array.Resize(Estructuras_C, iEst)
                        Array.Resize(Archivos_C, iArch)

                        Estructura_C.Estructuras = Estructuras_C
                        Estructura_C.Archivos = Archivos_C
                        NodoDocumento_C.Estructura_Documental = Estructura_C
                    End If

                    NodosDocumento_C(iDoc) = NodoDocumento_C
                    iDoc += 1

                    iIndiceTipoRama = NodoDocumento_C.Identificador_Tipo_Rama
                    ' The branch slot is replaced, not merged, so each document is compared only
                    ' with the immediately previous document processed on that branch. This
                    ' follows the Select order of the document rows.
                    If bDescargable AndAlso tp.Trazabilidad AndAlso Not bResumen AndAlso iIndiceTipoRama > 0 Then
                        listas_archivos_ramas(iIndiceTipoRama - 1).Clear()
                        listas_archivos_ramas(iIndiceTipoRama - 1).AddRange(lista)

                        sNumerosVersionAtras(iIndiceTipoRama - 1) = sNumeroVersionActual
                    End If
                    ' Cleared after every document, even when it was not stored, so hashes never
                    ' carry over into the next document's comparison set.
                    lista.Clear()

                Next
                ' Documents are attached to their expediente after all of them are built.
                NodoExpediente_C.Documentos = NodosDocumento_C
                NodosExpediente_C(iExp) = NodoExpediente_C
                iExp += 1

            Next

            tp.Expedientes = NodosExpediente_C

            ' The whole object tree is written to the temporary file, and the writer is closed so
            ' the file can be reloaded.
            xmlser.Serialize(escribir, tp)
            escribir.Close()

            ' Reloading the file yields the serialized document as an XmlDocument, whose OuterXml
            ' becomes the return value.
            oXML = New System.Xml.XmlDocument()

            oXML.Load(nombreFichero)

            GetInfoTrabajoProfesional_VersionSinSubcarpetas = oXML.OuterXml

            ' The file is deleted on success. The Finally check skips deletion if it no longer
            ' exists.
            File.Delete(nombreFichero)
            ' "00" is the success status. On the error path sResultado is left unchanged, and on
            ' an empty query it carries strConsultaBD.
            sResultado = "00"

        Catch exLogSaved As LogSavedException
            ' An exception already logged further down is passed on without being logged a second
            ' time.
            Throw exLogSaved

        Catch ex As Exception
            ' Any other failure, including missing lookup rows or a null in a required column, is
            ' written to the log and replaced by LogSavedException.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oEAD = Nothing
            xmlser = Nothing
            If Not escribir Is Nothing Then
                escribir.Close()
            End If
            ' Removes the temporary XML left behind by a failure after the writer was created, so
            ' the compression directory does not accumulate files.
            If Not nombreFichero Is Nothing AndAlso File.Exists(nombreFichero) Then
                File.Delete(nombreFichero)
            End If
            escribir = Nothing
            oXML = Nothing
            datos = Nothing
            oEE = Nothing
        End Try


    End Function

End Class

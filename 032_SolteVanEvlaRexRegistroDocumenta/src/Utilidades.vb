' Shared helpers for the document-registration client: they build the wizard forms for authors,
' baremación and new documents, and turn cached type tables into XML or HTML. They also validate
' expediente codes, check that the local type tables carry the columns and rows newer features
' need, and pick which technical-data screen to open for a document. Most methods read type tables
' through CacheBDCliente in the current resource language, or query the named DBCache and
' DBCentral databases, and a few delegate to the server-side Documento and DatosTecnicos classes.
' The TORNERA constant and several application settings are read at call time and steer many
' branches, so one call can behave differently from one installation to another. Most methods
' share one error rule: a LogSavedException passes through untouched, while any other exception is
' written to the remote log and replaced by a new LogSavedException, so each error is logged once
' and callers see a single exception type.
Imports SolteVan.ComponentesDeServidor.Constantes

Public Class Utilidades

	''' <summary>
	''' Ordinal positions for the columns of a documents-types grid. No member has an explicit
	''' value, so each equals its position counting from zero: id_tipo_documento_titulo is 0, Fase
	''' is 2, Documento is 4 and color is 14. Inserting or reordering a member shifts every later
	''' index, and any code that reads cells by these numbers then picks a different column.
	''' </summary>
	Public Enum ColumnasTiposDocumentos
		id_tipo_documento_titulo
		id_fase
		Fase
		FaseParaAgrupar
		Documento
		Obligatorio
		ComplejidadVisado
		ComplejidadRegistro
		VisadoObligatorio
		RegistroObligatorio
		UrlTramiteWeb
		SoloModificados
		Tramite
		Seleccion
        color
	End Enum

    ''' <summary>
    ''' The trailing comments give the number each member takes by declaration order. A new member
    ''' has to be appended at the end to keep the existing numbers unchanged.
    ''' </summary>
    Public Enum TipoBaremacion
        Normal ' 0
        Direccion ' 1
        ReformadoBasico ' 2
        ReformadoEjecucion ' 3
        DocComplementaria '4
    End Enum

#Region " Constantes de elección en pantallas "

    ''' <summary>
    ''' Step numbers used as the page keys passed to AddWizardable. GetWizardDocumentoNuevo2
    ''' registers its three pages under PASO_UNO, PASO_DOS and PASO_TRES, so the wizard's page keys
    ''' and these values have to stay in step.
    ''' </summary>
    Public Const PASO_CERO As Integer = 0
    Public Const PASO_UNO As Integer = 1
    Public Const PASO_DOS As Integer = 2
    Public Const PASO_TRES As Integer = 3
    Public Const PASO_CUATRO As Integer = 4
    Public Const PASO_CINCO As Integer = 5

#End Region

#Region "Alta Colegiado"

    ''' <summary>
    ''' Names under which the wizard and its pages exchange values. A page finds a value only when
    ''' it reads it with exactly the same string it was stored under, so changing one of these texts
    ''' changes the lookup for every page that uses the constant. GetWizardColegiadoSS stores the
    ''' colegiados table under KEY_DATOS_ARQUITECTOS.
    ''' </summary>
    Public Const KEY_NUEVO As String = "NUEVO"
    Public Const KEY_ELIMINAR As String = "ELIMINAR"
    Public Const KEY_MODIFICAR As String = "MODIFICAR"
	Public Const KEY_ARQUITECTO_SELECCIONADO As String = "ARQUITECTO_SELECCIONADO"
	Public Const KEY_ID_DOCUMENTO As String = "ID_DOCUMENTO"
	Public Const KEY_DATOS_ARQUITECTOS As String = "DATOS_ARQUITECTOS"
    Public Const KEY_PORCENTAJE As String = ""
    Public Const KEY_FUNCION As String = "FUNCION"
    Public Const KEY_GESTION_COBRO As String = "GESTION_COBRO"
    Public Const KEY_NOMBRE_AUTOR As String = "NOMBRE_AUTOR"
    Public Const KEY_TIPO_AUTOR As String = "TIPO_AUTOR"
    Public Const KEY_PORCENTAJE_EQUITATIVO As Boolean = True


#End Region

#Region "ASISTENTE BAREMACION "

    ''' <summary>
    ''' Keys of the baremación wizard. GetWizardBaremacion seeds the first five (expediente id,
    ''' document id, expediente code, technical data and types) before any page is added, so those
    ''' values are already in place when the pages run.
    ''' </summary>
    Public Const KEY_DATOSTECNICOS_EXPEDIENTE As String = "DATOSTECNICOSEXPEDIENTE"
    Public Const KEY_DATOSTECNICOS_DOCUMENTO As String = "DATOSTECNICOSDOCUMENTO"
    Public Const KEY_DATOSTECNICOS_EXPEDIENTECODIGO As String = "DATOSTECNICOSEXPEDIENTECODIGO"
    Public Const KEY_DATOSTECNICOS As String = "DATOSTECNICOS"
    Public Const KEY_DATOSTECNICOS_TIPOS As String = "DATOSTECNICOSTIPOS"
    Public Const KEY_TIPO_BAREMACION As String = "TIPO_BAREMACION"
    Public Const KEY_MC_POSITIVO As String = "MC_Positivo"
    Public Const KEY_MC_ANTERIOR As String = "MC_Anterior"
    Public Const KEY_MC_NEGATIVO As String = "MC_Negativo"
    Public Const KEY_MODULO As String = "Modulo"
    Public Const KEY_ID_MODULO As String = "Id_Modulo"
    Public Const KEY_CA As String = "Ca"
    Public Const KEY_CA_ANUAL As String = "Ca_Anual"
    Public Const KEY_FECHA_ENTRADA_DOC As String = "Fecha_Entrada_Doc"
    Public Const KEY_PMB_ACTUAL As String = "Pmb_Actual"
    Public Const KEY_CA_ENTRADA As String = "Ca_Entrada"
    Public Const KEY_SUMA_MC_DOCUMENTOS_ANTERIORES As String = "SUMA_MC"
    Public Const KEY_DOCUMENTOS_MODIFICAR As String = "DOCUMENTO_MODIFICAR"
    Public Const KEY_ID_EXPEDIENTE As String = "ID_EXPEDIENTE"

#End Region

#Region "Documento Nuevo"

    ''' <summary>
    ''' Keys for values exchanged while a new document is being created: template data, ordered
    ''' templates, RTF text, parent structure id, PDF format, file name and folder path.
    ''' </summary>
    Public Const KEY_DATOS_PLANTILLAS As String = "DATOS_PLANTILLAS"
    Public Const KEY_DATOS_PLANTILLAS_ORDENADAS As String = "DATOS_PLANTILLAS_ORDENADAS"
    Public Const KEY_DATOS_TEXTO_RTF As String = "DATOS_TEXTO_RTF"
    Public Const KEY_ID_ESTRUCTURA_PADRE As String = "ID_ESTRUCTURA_PADRE"
    Public Const KEY_FORMATO_PDF As String = "FORMATO_PDF"
    Public Const KEY_NOMBRE_FICHERO As String = "NOMBRE_FICHERO"
    Public Const KEY_CARPETA As String = "RUTA_CARPETA"

#End Region

#Region "Registro de Personas"

    ''' <summary>
    ''' Keys for the person and organism registration screens. Each value repeats its own constant
    ''' name, KEY_ prefix included, so none of these keys can be confused with the shorter keys
    ''' declared above.
    ''' </summary>
    Public Const KEY_TIPO_ORGANISMO_ENCARGANTE As String = "KEY_TIPO_ORGANISMO_ENCARGANTE"
    Public Const KEY_TIPO_ENCARGANTE As String = "KEY_TIPO_ENCARGANTE"
    Public Const KEY_ENCARGANTE As String = "KEY_ENCARGANTE"
    Public Const KEY_ENCARGANTES_ACTUALES As String = "KEY_ENCARGANTES_ACTUALES"
    Public Const KEY_NIF_PERSONA As String = "KEY_NIF_PERSONA"
    Public Const KEY_NOMBRE_PERSONA As String = "KEY_NOMBRE_PERSONA"
    Public Const KEY_PAPELLIDO_PERSONA As String = "KEY_PAPELLIDO_PERSONA"
    Public Const KEY_SAPELLIDO_PERSONA As String = "KEY_SAPELLIDO_PERSONA"
    Public Const KEY_NACIMIENTO_PERSONA As String = "KEY_NACIMIENTO_PERSONA"
    Public Const KEY_SEXO_PERSONA As String = "KEY_SEXO_PERSONA"
    Public Const KEY_ARQUITECTO_PERSONA As String = "KEY_ARQUITECTO_PERSONA"
    Public Const KEY_EMPLEADO_PERSONA As String = "KEY_EMPLEADO_PERSONA"
    Public Const KEY_ENCARGANTE_PERSONA As String = "KEY_ENCARGANTE_PERSONA"
    Public Const KEY_OBSERVACIONES_PERSONA As String = "KEY_OBSERVACIONES_PERSONA"

    Public Const KEY_REPRESENTANTE As String = "KEY_REPRESENTANTE"
    Public Const KEY_NIF_ORGANISMO As String = "KEY_NIF_ORGANISMO"
    Public Const KEY_NOMBRE_ORGANISMO As String = "KEY_NOMBRE_ORGANISMO"
    Public Const KEY_OBSERVACIONES_ORGANISMO As String = "KEY_OBSERVACIONES_ORGANISMO"
    Public Const KEY_TIPO_ORGANISMO As String = "KEY_TIPO_ORGANISMO"

#End Region

    ''' <summary>
    ''' Builds the colegiado registration wizard around the colegiados table. The table is stored
    ''' under KEY_DATOS_ARQUITECTOS before any page is added, so the pages can read it from the
    ''' start. Only pages 2 and 4 are registered; the numbers are page keys, not a count. The form
    ''' is returned unshown. On failure the error is logged and a LogSavedException is raised
    ''' instead of a partly built wizard being returned.
    ''' </summary>
    Public Shared Function GetWizardColegiadoSS(ByVal dTableColegiados As DataTable) As Generic.UtilityForms.FormWizard

        Try
            GetWizardColegiadoSS = New Generic.UtilityForms.FormWizard

            GetWizardColegiadoSS.ResourceKeyForText = "TextAltaColegiado"
            GetWizardColegiadoSS.AddInitialValue(KEY_DATOS_ARQUITECTOS, dTableColegiados)

            Dim ws As Generic.UtilityForms.IWizardable


            ws = New wizardColegiadoESS2
            GetWizardColegiadoSS.AddWizardable(2, ws)

            ws = New WizardColegiadoESS4
            GetWizardColegiadoSS.AddWizardable(4, ws)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Single-page wizard for other authors. Unlike the colegiado wizard, the authors table goes
    ''' straight into the page constructor and is not stored as an initial value, so the wizard
    ''' holds no initial data of its own.
    ''' </summary>
    Public Shared Function GetWizardAutorSS(ByVal dTableAutores As DataTable) As Generic.UtilityForms.FormWizard

        Try
            GetWizardAutorSS = New Generic.UtilityForms.FormWizard

            GetWizardAutorSS.ResourceKeyForText = "TextAltaOtroAutor"

            Dim ws As Generic.UtilityForms.IWizardable

            ws = New wizardAutorESS(dTableAutores)
            GetWizardAutorSS.AddWizardable(1, ws)


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Seeds the five KEY_DATOSTECNICOS values and then registers three pages under keys 1, 2 and 3
    ''' in that order. The caption comes from the TextFormWizardBaremacion resource key. The wizard
    ''' is returned unshown for the caller to display.
    ''' </summary>
    Public Shared Function GetWizardBaremacion(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal ExpedienteCodigo As String, ByRef dSetDatosTecnicos As DataSet, ByVal dSetTipos As DataSet) As Generic.UtilityForms.FormWizard
        Try
            GetWizardBaremacion = New Generic.UtilityForms.FormWizard

            GetWizardBaremacion.ResourceKeyForText = "TextFormWizardBaremacion"
            GetWizardBaremacion.AddInitialValue(KEY_DATOSTECNICOS_EXPEDIENTE, IdExpediente)
            GetWizardBaremacion.AddInitialValue(KEY_DATOSTECNICOS_DOCUMENTO, IdDocumento)
            GetWizardBaremacion.AddInitialValue(KEY_DATOSTECNICOS_EXPEDIENTECODIGO, ExpedienteCodigo)
            GetWizardBaremacion.AddInitialValue(KEY_DATOSTECNICOS, dSetDatosTecnicos)
            GetWizardBaremacion.AddInitialValue(KEY_DATOSTECNICOS_TIPOS, dSetTipos)
            Dim ws As Generic.UtilityForms.IWizardable
            ws = New wizardBaremacion1
            GetWizardBaremacion.AddWizardable(1, ws)
            ws = New wizardbaremacion2
            GetWizardBaremacion.AddWizardable(2, ws)
            ws = New wizardbaremacion3
            GetWizardBaremacion.AddWizardable(3, ws)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the new-document wizard for one expediente. The two optional flags select the
    ''' encomenda modes, which change the stored initial values, the form width and the caption. The
    ''' form is sized from the screen it starts on, and its three pages are registered under
    ''' PASO_UNO to PASO_TRES.
    ''' </summary>
    Public Shared Function GetWizardDocumentoNuevo2(ByVal iIdExpediente As Integer, ByRef dSetDatos As DataSet, ByVal dSetTipos As DataSet, ByVal sExpedienteCodigo As String, _
                                                    Optional ByVal bModoComunicacionEncomendaExclusiva As Boolean = False, _
                                                    Optional ByVal bModoComunicacionEncomendaYOtrosTrabajos As Boolean = False) As Generic.UtilityForms.FormWizardNuevo

        Try
            GetWizardDocumentoNuevo2 = New Generic.UtilityForms.FormWizardNuevo
            GetWizardDocumentoNuevo2.ResourceKeyForText = "TextFormWizardDocumentoNuevo"
            ' FormId includes the expediente id: expediente 345 gives
            ' TextFormWizardDocumentoNuevo345. Wizards opened for different expedientes therefore
            ' never share an id.
            GetWizardDocumentoNuevo2.FormId = "TextFormWizardDocumentoNuevo" & iIdExpediente
            GetWizardDocumentoNuevo2.AddInitialValue("DOCUMENTONUEVOEXPEDIENTE", iIdExpediente)
            GetWizardDocumentoNuevo2.AddInitialValue("DOCUMENTONUEVODATOS", dSetDatos)
            GetWizardDocumentoNuevo2.AddInitialValue("DOCUMENTONUEVOTIPOS", dSetTipos)
            ' Each mode key is added only when its flag is set, and then holds 1. A page therefore
            ' has to treat a missing key as the mode being off; a stored 0 never occurs.
            If bModoComunicacionEncomendaExclusiva Then
                GetWizardDocumentoNuevo2.AddInitialValue("DOCUMENTOMODOCOMUNICACIONENCOMENDA", 1)
            End If
            If bModoComunicacionEncomendaYOtrosTrabajos Then
                GetWizardDocumentoNuevo2.AddInitialValue("DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA", 1)
            End If

            'para retocar el tamaño y antes hay que poner la propiedad size de la pantalla que debe coincidir con el wizard
            If bModoComunicacionEncomendaExclusiva Then
                ' The exclusive encomenda mode gets 772 pixels of width and every other case 775.
                GetWizardDocumentoNuevo2.Width = 772
            Else
                GetWizardDocumentoNuevo2.Width = 775
            End If

            ' GetBounds at point (0,0) returns the bounds of the screen that contains the top-left
            ' corner. A width of 1152 or more gives the taller 666-pixel form, and anything
            ' narrower gives 624; a 1024-wide screen, for example, gets 624.
            Dim rectangulo As Rectangle = System.Windows.Forms.Screen.GetBounds(New Point(0, 0))

            If rectangulo.Width >= 1152 Then
                GetWizardDocumentoNuevo2.Height = 666
            Else
                GetWizardDocumentoNuevo2.Height = 624
            End If

            Dim ws As Generic.UtilityForms.IWizardable

            ws = New WizardDocumentoNuevoPaso1
            GetWizardDocumentoNuevo2.AddWizardable(PASO_UNO, ws)

            ws = New WizardDocumentoNuevoPaso2
            GetWizardDocumentoNuevo2.AddWizardable(PASO_DOS, ws)

            ws = New WizardDocumentoNuevoPaso3
            GetWizardDocumentoNuevo2.AddWizardable(PASO_TRES, ws)

            ' ChangeLanguage runs before Text is assigned below, so the caption built here
            ' replaces whatever ChangeLanguage set.
            GetWizardDocumentoNuevo2.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            ' Caption rules. With the "otros trabajos" flag set, with or without the exclusive
            ' flag, the caption is the encargo text plus " + " plus the new-document text. With
            ' only the exclusive flag it is the encargo text alone. With neither flag it is the
            ' plain new-document text. Every case ends with " en Exp. " and the expediente code.
            If bModoComunicacionEncomendaExclusiva Or bModoComunicacionEncomendaYOtrosTrabajos Then
                If bModoComunicacionEncomendaYOtrosTrabajos Then
                    GetWizardDocumentoNuevo2.Text = Generic.Resources.ResourcesPool.GetString("TextFormWizardDocumentoEncargoNuevo") & " + " & Generic.Resources.ResourcesPool.GetString("TextFormWizardDocumentoNuevo") & " en Exp. " & sExpedienteCodigo
                Else
                    GetWizardDocumentoNuevo2.Text = Generic.Resources.ResourcesPool.GetString("TextFormWizardDocumentoEncargoNuevo") & " en Exp. " & sExpedienteCodigo
                End If
            Else
                GetWizardDocumentoNuevo2.Text = Generic.Resources.ResourcesPool.GetString("TextFormWizardDocumentoNuevo") & " en Exp. " & sExpedienteCodigo
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Fills sTableName in dSet with one row per third-level tipología. Each row holds the padre
    ''' name, hijo name, nieto name and nieto id in that column order, and GeneraXMLTipologias reads
    ''' exactly those positions 0 to 3.
    ''' </summary>
    Public Shared Sub CargaTablaTipologias(ByVal dSet As DataSet, ByVal sTableName As String)
        Dim sbQuery As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Dim oCache As CacheBDCliente
        Try
            sbQuery = New System.Text.StringBuilder(460)
            sbQuery.Append("select padre_idiomas.nombre, hijo_idiomas.nombre, nieto_idiomas.nombre, nieto.id_tipologia ")
            sbQuery.Append("from tipos_expedientes_tipologias as padre, ")
            sbQuery.Append("tipos_expedientes_tipologias_idiomas as padre_idiomas, ")
            sbQuery.Append("tipos_expedientes_tipologias as hijo, ")
            sbQuery.Append("tipos_expedientes_tipologias_idiomas as hijo_idiomas, ")
            sbQuery.Append("tipos_expedientes_tipologias as nieto, ")
            sbQuery.Append("tipos_expedientes_tipologias_idiomas as nieto_idiomas ")
            ' The level of a row is decided by which nivel columns are set. A padre has neither
            ' nivel2 nor nivel3, a hijo has nivel2 only, and a nieto has both. A nieto is linked
            ' to its hijo by equal nivel1 and nivel2, and a hijo to its padre by equal nivel1.
            sbQuery.Append("where (padre.nivel2 is null and padre.nivel3 is null) ")
            sbQuery.Append("and (hijo.nivel2 is not null and hijo.nivel3 is null) ")
            sbQuery.Append("and (nieto.nivel2 is not null and nieto.nivel3 is not null) ")
            sbQuery.Append("and nieto.nivel2=hijo.nivel2 and nieto.nivel1=hijo.nivel1 ")
            sbQuery.Append("and hijo.nivel1=padre.nivel1 ")
            ' Each of the three name tables is limited to the current resource language through an
            ' inner-join condition. A tipología with no name in that language drops out together
            ' with every row that passes through it.
            sbQuery.Append("and padre.id_tipologia=padre_idiomas.id_tipologia and padre_idiomas.id_idioma=" & Generic.Resources.ResourcesPool.ActualLanguage & " ")
            sbQuery.Append("and hijo.id_tipologia=hijo_idiomas.id_tipologia and hijo_idiomas.id_idioma=" & Generic.Resources.ResourcesPool.ActualLanguage & " ")
            sbQuery.Append("and nieto.id_tipologia=nieto_idiomas.id_tipologia and nieto_idiomas.id_idioma=" & Generic.Resources.ResourcesPool.ActualLanguage & " ")

            ' The query runs against the DBCache database and appends its rows to sTableName
            ' inside the caller's DataSet.
            oCmd = Generic.Databases.Database.Item("DBCache").NewCommand(sbQuery.ToString)
            Generic.Databases.Database.Item("DBCache").GetDataSetFromQuery(oCmd, dSet, sTableName)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Turns the rows loaded by CargaTablaTipologias into nested PADRE, HIJO and NIETO XML. Rows
    ''' must arrive grouped by padre and then hijo, because a new element opens only when the name
    ''' differs from the next row's name. For example, rows (P,H1,N1,10), (P,H1,N2,11) and
    ''' (P,H2,N3,12) give one PADRE holding HIJO H1 with two NIETO elements and HIJO H2 with one.
    ''' </summary>
    Public Shared Function GeneraXMLTipologias(ByVal dSet As DataSet, ByVal sTableName As String) As String
        Dim sbXML As System.Text.StringBuilder

        Try
            Dim iCont As Integer
            Dim sPadre As String
            Dim sHijo As String
            Dim bCambioPadre As Boolean
            Dim bCambioHijo As Boolean

            Dim dTable As DataTable = dSet.Tables(sTableName)
            If Not dTable Is Nothing Then

                sbXML = New System.Text.StringBuilder
                sbXML.Append("<?xml version=""1.0"" encoding=""ISO-8859-1""?>")
                sbXML.Append("<TIPOS>")
                ' Both flags start True so that the first row opens a PADRE and a HIJO. From then
                ' on the lookahead at the end of each pass sets them for the next row.
                bCambioPadre = True
                bCambioHijo = True
                For iCont = 0 To dTable.Rows.Count - 1
                    If bCambioPadre = True Then
                        sbXML.Append("<PADRE>")
                        sPadre = dTable.Rows(iCont).Item(0)
                        sbXML.Append("<![CDATA[" & sPadre & "]]>")
                    End If

                    If bCambioHijo = True Then
                        sbXML.Append("<HIJO>")
                        sHijo = dTable.Rows(iCont).Item(1)
                        sbXML.Append("<![CDATA[" & sHijo & "]]>")

                    End If

                    ' The nieto id is written as a quoted Id attribute, using Chr(34) for the
                    ' quotes, and the nieto name goes into a CDATA section, as the padre and hijo
                    ' names do.
                    sbXML.Append("<NIETO Id=" & Chr(34) & dTable.Rows(iCont).Item(3) & Chr(34) & " >")
                    sbXML.Append("<![CDATA[" & dTable.Rows(iCont).Item(2) & "]]>")
                    sbXML.Append("</NIETO>")

                    ' Lookahead to the next row decides which elements to close. A different padre
                    ' closes HIJO and PADRE and reopens both. The same padre with a different hijo
                    ' closes only HIJO. Otherwise the next nieto goes into the open HIJO. The last
                    ' row always closes both.
                    If iCont < dTable.Rows.Count - 1 Then
                        If sPadre <> dTable.Rows(iCont + 1).Item(0) Then
                            bCambioPadre = True
                            bCambioHijo = True
                            sbXML.Append("</HIJO>")
                            sbXML.Append("</PADRE>")
                        Else
                            If sHijo <> dTable.Rows(iCont + 1).Item(1) Then
                                bCambioHijo = True
                                sbXML.Append("</HIJO>")
                            Else
                                bCambioHijo = False
                            End If

                            bCambioPadre = False
                        End If
                    Else
                        sbXML.Append("</HIJO>")
                        sbXML.Append("</PADRE>")
                    End If
                Next

                sbXML.Append("</TIPOS>")

                ' Return is reached only when the table exists. A missing table leaves the
                ' function without a Return, so the caller gets Nothing. An empty table gives the
                ' XML declaration followed by an empty TIPOS element.
                Return sbXML.ToString
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Clearing sbXML here does not change the result, because the returned string was
            ' already produced by ToString.
            sbXML = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills sTableName with the two-level encargante types. Each row holds the padre name, hijo
    ''' name and hijo id in that column order, which GeneraXMLTiposEncargantes reads by positions 0,
    ''' 1 and 2. Unlike CargaTablaTipologias, the command is disposed in Finally.
    ''' </summary>
    Public Shared Sub CargaTablaTiposEncargantes(ByVal dSet As DataSet, ByVal sTableName As String)
        Dim sbQuery As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Dim oCache As CacheBDCliente

        Try
            sbQuery = New System.Text.StringBuilder(460)
            sbQuery.Append("SELECT padre_idioma.nombre , hijo_idioma.nombre , hijo_idioma.id_tipo ")
            sbQuery.Append("FROM tipos_encargantes AS hijo , tipos_encargantes AS padre , tipos_encargantes_idiomas ")
            sbQuery.Append("AS hijo_idioma , tipos_encargantes_idiomas AS padre_idioma ")
            ' A padre is a type with no nivel2, and a hijo is any type that has nivel2 and the
            ' same nivel1. Both names are joined to their language table for the current language,
            ' so a type without a name in that language is left out.
            sbQuery.Append("WHERE padre.nivel1 = hijo.nivel1 AND padre.nivel2 IS NULL AND hijo.nivel2 ")
            sbQuery.Append("IS NOT NULL AND padre.id_tipo = padre_idioma.id_tipo AND padre_idioma.id_idioma ")
            sbQuery.Append("=" & Generic.Resources.ResourcesPool.ActualLanguage & " AND hijo.id_tipo = hijo_idioma.id_tipo AND hijo_idioma.id_idioma = ")
            sbQuery.Append(Generic.Resources.ResourcesPool.ActualLanguage)

            oCmd = Generic.Databases.Database.Item("DBCache").NewCommand(sbQuery.ToString)
            Generic.Databases.Database.Item("DBCache").GetDataSetFromQuery(oCmd, dSet, sTableName)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbQuery = Nothing
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds XML whose element names carry counters, e.g. PADRE_0 and HIJO_1. Rows (A,x,5),
    ''' (A,y,6), (B,z,7) give PADRE_0 "A" holding HIJO_0 Id 5 and HIJO_1 Id 6, then PADRE_1 "B"
    ''' holding HIJO_0 Id 7. Rows must arrive grouped by padre name. A missing table returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function GeneraXMLTiposEncargantes(ByVal dSet As DataSet, ByVal sTableName As String) As String
        Dim sbXML As System.Text.StringBuilder

        Try
            Dim iCont As Integer
            Dim sPadre As String
            Dim iPadre As Integer

            Dim dTable As DataTable = dSet.Tables(sTableName)

            Dim iHijo As Integer

            If Not dTable Is Nothing Then

                sbXML = New System.Text.StringBuilder
                sbXML.Append("<?xml version=""1.0"" encoding=""ISO-8859-1""?>")
                sbXML.Append("<TIPOS>")

                Dim bCambioPadre As Boolean
                bCambioPadre = True

                For iCont = 0 To dTable.Rows.Count - 1
                    If bCambioPadre = True Then

                        ' iHijo restarts at 0 for every padre, while iPadre only grows. Child
                        ' element names therefore repeat across padres, but each padre name occurs
                        ' once in the document.
                        iHijo = 0

                        sbXML.Append("<PADRE_" & iPadre & ">")
                        sPadre = dTable.Rows(iCont).Item(0)
                        sbXML.Append("<![CDATA[" & sPadre & "]]>")
                    End If

                    sbXML.Append("<HIJO_" & iHijo & " Id=" & Chr(34) & dTable.Rows(iCont).Item(2) & Chr(34) & " >")
                    sbXML.Append("<![CDATA[" & dTable.Rows(iCont).Item(1) & "]]>")
                    sbXML.Append("</HIJO_" & iHijo & ">")

                    iHijo = iHijo + 1
                    If iCont < dTable.Rows.Count - 1 Then
                        ' The current padre name is compared with the next row's name. If they are
                        ' equal, PADRE stays open for the next hijo. If they differ, PADRE is
                        ' closed and iPadre moves on, so the next row opens a new PADRE. The last
                        ' row always closes its PADRE.
                        If sPadre = dTable.Rows(iCont + 1).Item(0) Then
                            bCambioPadre = False
                        Else
                            bCambioPadre = True
                            sbXML.Append("</PADRE_" & iPadre & ">")
                            iPadre = iPadre + 1
                        End If
                    Else
                        sbXML.Append("</PADRE_" & iPadre & ">")
                    End If

                Next

                sbXML.Append("</TIPOS>")

                Return sbXML.ToString
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbXML = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Accepts an expediente code in three ways: a delegation prefix followed by six digits, a
    ''' delegation prefix followed by seven digits, or a purely numeric code. The code is
    ''' upper-cased first. A Nothing code fails in ToUpper, and that failure reaches the caller as a
    ''' LogSavedException.
    ''' </summary>
    Public Shared Function CompruebaCodigoExpedienteTORTAFEN(ByVal sCodigo As String, ByVal sCodsDelegacionesComprobar As String) As Boolean

        Try
            Dim sPattern As String

            sCodigo = sCodigo.ToUpper
            ' sCodsDelegacionesComprobar is inserted as a regex group, so a value such as C|L
            ' accepts either prefix. The pattern is anchored only at the end, so any text may come
            ' before the prefix: XC123456 matches. Because the code is upper-cased, a lower-case
            ' prefix in the list never matches.
            sPattern = "(" & sCodsDelegacionesComprobar & ")[0-9]{6}$"
            CompruebaCodigoExpedienteTORTAFEN = System.Text.RegularExpressions.Regex.IsMatch(sCodigo, sPattern)

            If Not CompruebaCodigoExpedienteTORTAFEN Then
                ' Second try with seven digits. C1234567 passes here but not above, because the
                ' six-digit pattern needs the prefix right before the last six digits.
                sPattern = "(" & sCodsDelegacionesComprobar & ")[0-9]{7}$"
                CompruebaCodigoExpedienteTORTAFEN = System.Text.RegularExpressions.Regex.IsMatch(sCodigo, sPattern)
            End If

            ' Last fallback for purely numeric codes of at least seven characters: 1712345 returns
            ' True and 171234 returns False. Codes shorter than two characters skip the block, so
            ' Substring(0, 2) is never called on them. For a numeric code the year steps on the
            ' way always succeed.
            If (Not CompruebaCodigoExpedienteTORTAFEN) Then
                If sCodigo <> "" AndAlso sCodigo.Length >= 2 Then
                    If IsNumeric(sCodigo) Then
                        Dim sAnoEntradaNuevoCodigo As String = Configuration.ConfigurationSettings.AppSettings("AnoEntradaNuevoCodigoExpediente")
                        Dim iAno As String = sCodigo.Substring(0, 2)
                        If iAno.Length < 4 Then
                            iAno = "20" & iAno
                        End If
                        If IsNumeric(iAno) Then
                            If sCodigo.Length >= 7 Then
                                If IsNumeric(sCodigo.Substring(0, 2)) Then
                                    CompruebaCodigoExpedienteTORTAFEN = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Accepts only the form with a delegation prefix followed by six digits. The match is anchored
    ''' at the end only, as in CompruebaCodigoExpedienteTORTAFEN.
    ''' </summary>
    Public Shared Function CompruebaCodigoArchivoExpedienteTORTAFEN(ByVal sCodigo As String, ByVal sCodsDelegacionesComprobar As String) As Boolean

        Try
            Dim sPattern As String

            sCodigo = sCodigo.ToUpper
            sPattern = "(" & sCodsDelegacionesComprobar & ")[0-9]{6}$"
            CompruebaCodigoArchivoExpedienteTORTAFEN = System.Text.RegularExpressions.Regex.IsMatch(sCodigo, sPattern)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Accepts either the prefixed six-digit form or a numeric form "YYnnnnnn,doc" whose two-digit
    ''' year lies within the configured range. The second form is tried only after the first one
    ''' fails.
    ''' </summary>
    Public Shared Function CompruebaCodigoExpedienteDocumentoTORTAFEN(ByVal sCodigo As String, ByVal sCodsDelegacionesComprobar As String) As Boolean

        Try
            Dim iAno As String

            CompruebaCodigoExpedienteDocumentoTORTAFEN = CompruebaCodigoArchivoExpedienteTORTAFEN(sCodigo, sCodsDelegacionesComprobar)

            If Not CompruebaCodigoExpedienteDocumentoTORTAFEN Then

                Dim sAnoEntradaNuevoCodigo As String = Configuration.ConfigurationSettings.AppSettings("AnoEntradaNuevoCodigoExpediente")

                ' This runs whenever the prefixed form fails, so a code shorter than two
                ' characters raises an exception here, which the caller receives as a
                ' LogSavedException. The year is always "20" followed by the first two characters,
                ' because a two-character substring is always shorter than four.
                iAno = sCodigo.Substring(0, 2)

                If iAno.Length < 4 Then
                    iAno = "20" & iAno
                End If


                Dim bFinal As Boolean
                ' AndAlso keeps the integer conversions from running unless the first two
                ' characters are numeric. The year must be at least the
                ' AnoEntradaNuevoCodigoExpediente setting and at most the current year. For
                ' example, 19123456,2 gives 2019, which passes with a setting of 2015 as long as
                ' the part after the comma is numeric.
                If sCodigo.Length > 7 AndAlso IsNumeric(sCodigo.Substring(0, 2)) AndAlso CType(iAno, Integer) >= CType(sAnoEntradaNuevoCodigo, Integer) AndAlso CType(iAno, Integer) <= Now.Year Then
                    ' Only the text after the first comma is tested. Without a comma, IndexOf
                    ' returns -1 and the start becomes 0, so the whole code is tested: 19123456,2
                    ' tests "2", while 191234567 tests every character.
                    bFinal = IsNumeric(sCodigo.Substring(sCodigo.IndexOf(",") + 1))
                Else
                    bFinal = False
                End If

                If bFinal = True Then
                    CompruebaCodigoExpedienteDocumentoTORTAFEN = True
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns a Byte code used by the screen launchers. 1 means an active baremación row exists
    ''' for the title. 2 means the complexity tables are incomplete and an error was already shown.
    ''' 0 means neither, reached by falling off the end with the default Byte value.
    ''' </summary>
    ''' <summary>What ComprobarHayMetodoPlantillaParaCalculoPrecio returns.</summary>
    Public Enum TiposMetodosCalculoDificultad As Byte
        MetodoDificultades = 0
        MetodoSociedadGallega = 1
        SinMetodoPlantilla = 2
    End Enum

    ''' <summary>
    ''' Besides returning its code, this function can open an error dialog when the type tables are
    ''' incomplete, so calling it has a visible side effect. Both screen launchers below branch on
    ''' its result.
    ''' </summary>
    Public Shared Function ComprobarHayMetodoPlantillaParaCalculoPrecio(ByVal iIdTipoTituloDocumento As Integer, ByVal dtFechaEntrada As DateTime) As Byte
        Dim sbQuery As Text.StringBuilder
        Dim oCache As New CacheBDCliente
        Dim dSet As New DataSet

        Try
            Dim bNuevoCalculo As Boolean

            Dim dTable As DataTable
            Dim rows() As DataRow
            sbQuery = New System.Text.StringBuilder


            ' The whole baremación table is loaded from the cache and then filtered in memory with
            ' DataTable.Select. The filter combines the title id with a date literal produced by
            ' the DBCache QueryLiteral helper.
            oCache.DameTabla(dSet, "Tipos_Documentos_Titulos_Baremacion")

            sbQuery.Append("id_tipo_Documento_titulo=" & iIdTipoTituloDocumento)
            ' A row counts when it has no end date or ends after the entry date. A row whose end
            ' date equals the entry date is excluded because the comparison is strict.
            sbQuery.Append(" And (fecha_final is null " & _
                                " OR Fecha_Final > " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & ")")
            rows = dSet.Tables("Tipos_Documentos_Titulos_Baremacion").Select(sbQuery.ToString)
            ' One matching row is enough, and its contents are not read.
            If rows.GetLength(0) > 0 Then

                bNuevoCalculo = True

                Return 1 'nada

            End If

            'hay tipos sin rellenar,me han indicado no poner mensaje, 03/09/2008
            'ahora, para gestion de expedientes solo por añadir los tipos, tampoco quieren mensaje, 26/08/2010
            Dim bNuevasTablas As Boolean
            ' This path reloads several type tables on every call through
            ' ComprobarNuevasTablasTiposParaCalculoComplejidad, so it costs more than the
            ' single-table lookup above.
            bNuevasTablas = ComprobarNuevasTablasTiposParaCalculoComplejidad()
            ' The message text depends on the mode. TORNERA uses TextMessageFaltanTipos,
            ' and any other mode uses the CX variant.
            If Not bNuevasTablas Then
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageFaltanTipos"))
                Else
                    Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageFaltanTiposCX"))
                End If


                Return 2
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oCache = Nothing
            dSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Combines the three table checks and shows one message if any of them fails. Or is used
    ''' instead of OrElse, so all three checks run even after one has already failed. The return
    ''' value tells the caller whether the type tables are complete.
    ''' </summary>
    Public Shared Function ComprobarNuevasTablasTipos() As Boolean
        Dim oCache As New CacheBDCliente
        Dim dSet As New DataSet
        Dim bCorrecto As Boolean

        Try
            Try
                bCorrecto = True
                ' In TORNERA mode, the local Documentos table gets its missing columns
                ' added before the type tables are checked.
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    CompruebaExistenCamposTipoGrupoObraAutorizacionMunicipal()
                End If
                Dim bNuevas As Boolean
                ' The complexity check runs first on its own; the other two run inside the If
                ' condition.
                bNuevas = ComprobarNuevasTablasTiposParaCalculoComplejidad()
                If Not bNuevas Or Not ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos() Or Not ComprobarNuevasTablasTiposParaCopiaAutenticada() Then
                    If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                        Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageFaltanTipos"))
                    Else
                        Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageFaltanTiposCX"))
                    End If
                    bCorrecto = False
                End If
            Catch ex As Exception
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageFaltanTipos"))
                bCorrecto = False
            End Try

            Return bCorrecto

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oCache = Nothing
            dSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds three byte columns to the local Documentos table of DBCentral when they are missing.
    ''' The select with id_expediente=-1 is only used to read the table's column list; no row values
    ''' are examined. Each ALTER runs on a new command. The column list is the one read before any
    ''' ALTER, so one call can add all three columns.
    ''' </summary>
    Private Shared Sub CompruebaExistenCamposTipoGrupoObraAutorizacionMunicipal()

        Dim oCmd As System.Data.IDbCommand
        Dim sQuery As String
        Dim dSet As New DataSet


        Try
            sQuery = "select * from Documentos where id_expediente=-1 "
            oCmd = Generic.Databases.Database.Item("DBCentral").NewCommand()
            oCmd.CommandText = sQuery

            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSet, "Documentos")
            ' The table is stored as Documentos and read back as documentos. DataSet table lookup
            ' and Columns.Contains both accept the case difference when only one name matches.
            If Not dSet.Tables("documentos").Columns.Contains("id_tipo_grupo_obra") Then
                sQuery = "ALTER TABLE Documentos ADD Id_tipo_grupo_obra byte "
                oCmd = Generic.Databases.Database.Item("DBCentral").NewCommand()
                oCmd.CommandText = sQuery
                Generic.Databases.Database.Item("DBCentral").ExecuteQuery(oCmd)
            End If
            If Not dSet.Tables("documentos").Columns.Contains("id_tipo_autorizacion_municipal") Then
                sQuery = "ALTER TABLE Documentos ADD Id_tipo_autorizacion_municipal byte "
                oCmd = Generic.Databases.Database.Item("DBCentral").NewCommand()
                oCmd.CommandText = sQuery
                Generic.Databases.Database.Item("DBCentral").ExecuteQuery(oCmd)
            End If
            If Not dSet.Tables("documentos").Columns.Contains("id_doc_encomenda") Then
                sQuery = "ALTER TABLE Documentos ADD id_doc_encomenda byte "
                oCmd = Generic.Databases.Database.Item("DBCentral").NewCommand()
                oCmd.CommandText = sQuery
                Generic.Databases.Database.Item("DBCentral").ExecuteQuery(oCmd)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Returns False when any listed table fails to load or when a title has a null
    ''' Dificultad_Fija. The inner Catch turns load failures into False instead of an error.
    ''' Everything loads into a new DataSet, so nothing carries over between calls. The function is
    ''' private and feeds both ComprobarHayMetodoPlantillaParaCalculoPrecio and
    ''' ComprobarNuevasTablasTipos.
    ''' </summary>
    Private Shared Function ComprobarNuevasTablasTiposParaCalculoComplejidad() As Boolean
        Dim oCache As New CacheBDCliente
        Dim sbQuery As Text.StringBuilder
        Dim dSet As DataSet


        Try
            dSet = New DataSet

            Try
                ComprobarNuevasTablasTiposParaCalculoComplejidad = True

                'para el calculo de la complejidad observo que estas tablas nuevas, "Tipos_Usos_Edificabilidad"
                '"Tipos_Contenidos_Presupuesto" estan en fases de expediente, por lo que si hay nuevas fases, podria darse el caso
                'de no encontrar idTipoFase_Gestion para ellas y entonces, no sacarían las nuevas tablas y no dar mensaje de
                ' las que faltan. Añado, no hay por ahora documentos Visado Tipo 2 y por tanto el uso de Tipos_Contenidos_Presupuesto no llega a usarse
                ' asi dejo las tablas que llegan  a usarse,a cargar ya particularmente
                ' "Tipos_Usos_Supervision_Tecnica", "Tipos_Coeficientes_Calculo_Complejidad"   Tipos_Elementos_Singulares       TIPOS_DOCUMENTACION_PARCIAL
                'TIPOS_REFORMA_PARCIAL   TIPOS_REFORMA_PARCIAL_INSTALACIONES
                sbQuery = New System.Text.StringBuilder
                sbQuery.Append("SELECT Tipos_Usos_Supervision_Tecnica.Id_Uso, Tipos_Usos_Supervision_Tecnica_Idiomas.Nombre, ")
                sbQuery.Append("Tipos_Usos_Supervision_Tecnica_Idiomas.Nombre_Corto, Tipos_Usos_Supervision_Tecnica.Esfuerzo_Minimo, Tipos_Usos_Supervision_Tecnica.MsMinimo, ")
                sbQuery.Append("Tipos_Usos_Supervision_Tecnica.MsMaximo, Tipos_Usos_Supervision_Tecnica.Factor_Escala, Uso_Edificacion, Seguridad, ")
                sbQuery.Append("Tipos_Usos_Supervision_Tecnica.orden, Visible, Tipos_Usos_Supervision_Tecnica.Fecha_Inicial, Tipos_Usos_Supervision_Tecnica.Fecha_Final ")
                sbQuery.Append("FROM Tipos_Usos_Supervision_Tecnica ")
                sbQuery.Append("INNER JOIN Tipos_Usos_Supervision_Tecnica_Idiomas ON Tipos_Usos_Supervision_Tecnica.Id_Uso = Tipos_Usos_Supervision_Tecnica_Idiomas.Id_Uso ")
                sbQuery.Append("WHERE Tipos_Usos_Supervision_Tecnica_Idiomas.Id_Idioma = " & Generic.Resources.ResourcesPool.ActualLanguage)
                sbQuery.Append(" ORDER BY Orden ")
                ' DameTablaSelect stores the result of the joined, language-filtered query under
                ' the Tipos_Usos_Supervision_Tecnica name, ordered by Orden.
                oCache.DameTablaSelect(dSet, "Tipos_Usos_Supervision_Tecnica", sbQuery.ToString)
                oCache.DameTabla(dSet, "Tipos_Coeficientes_Calculo_Complejidad")
                oCache.DameTablaEnIdioma(dSet, "Tipos_Elementos_Singulares", "Id_Elemento_Singular", Generic.Resources.ResourcesPool.ActualLanguage, "", "ordinal")
                oCache.DameTablaEnIdioma(dSet, "Tipos_Documentacion_Parcial", "Id_Documentacion_Parcial", Generic.Resources.ResourcesPool.ActualLanguage, "", "Tipos_Documentacion_Parcial.Id_Documentacion_Parcial")
                oCache.DameTablaEnIdioma(dSet, "Tipos_Reformas_Parciales", "Id_Reforma_Parcial", Generic.Resources.ResourcesPool.ActualLanguage, "", "Tipos_Reformas_Parciales.Fecha_Inicial")
                oCache.DameTablaEnIdioma(dSet, "Tipos_Reformas_Parciales_Instalaciones", "Id_Reforma_Parcial_Instalacion", Generic.Resources.ResourcesPool.ActualLanguage, "", "Tipos_Reformas_Parciales_Instalaciones.Id_Reforma_Parcial_Instalacion")
                oCache.DameTablaEnIdioma(dSet, "Tipos_Documentos_Titulos", "Id_Tipo_Documento_Titulo", Generic.Resources.ResourcesPool.ActualLanguage)
                'el tema hay datos a NULL es que los tipos están en vigor, para sustituir ya sea por nueva complejidad o nueva dificultad
                Dim rows() As DataRow
                ' DataTable.Select raises an exception for a column the table lacks. These filters
                ' therefore still act as schema checks through the inner Catch even though their
                ' If blocks do nothing.
                rows = dSet.Tables("Tipos_Documentos_Titulos").Select("Multiplicador_Complejidad>0")
                If rows.GetLength(0) > 0 Then
                End If
                oCache.DameTabla(dSet, "Tipos_Documentos_Titulos_Baremacion")
                rows = dSet.Tables("Tipos_Documentos_Titulos_Baremacion").Select("Calcula_Precio>0")
                If rows.GetLength(0) > 0 Then
                End If
                rows = dSet.Tables("Tipos_Documentos_Titulos").Select("Tramitacion_exclusiva_fisica>0")
                If rows.GetLength(0) > 0 Then
                End If

                ' This is the only row test that changes the result: a single title with a null
                ' Dificultad_Fija makes the whole check False.
                rows = dSet.Tables("Tipos_Documentos_Titulos").Select("Dificultad_Fija is null")
                If rows.GetLength(0) > 0 Then
                    ComprobarNuevasTablasTiposParaCalculoComplejidad = False
                End If
            Catch ex As Exception
                ComprobarNuevasTablasTiposParaCalculoComplejidad = False
            End Try

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oCache = Nothing
            dSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each test can only clear the result, so every test runs and any single failure gives False;
    ''' an exception in a load or a Select gives False as well. Some tests look for columns and
    ''' others for particular rows: grupo documental 205, a title with solo_modificados=1, and
    ''' elemento singular 14.
    ''' </summary>
    Public Shared Function ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos() As Boolean
        Dim oCache As New CacheBDCliente
        Dim sbQuery As Text.StringBuilder
        Dim dSet As DataSet


        Try
            dSet = New DataSet

            Try
                ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = True

                ' The query built by sQueryTiposUsos filters on the application date columns in
                ' SQL, so if those columns are absent the load itself fails and the Catch returns
                ' False.
                oCache.DameTablaSelect(dSet, "Tipos_Trabajos_usos", sQueryTiposUsos(Now))
                If Not dSet.Tables("Tipos_Trabajos_usos").Columns.Contains("fecha_inicio_aplicacion") Then
                    ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = False
                End If

                oCache.DameTabla(dSet, "TIPOS_GRUPOS_DOCUMENTALES_DOCUMENTACION")
                If dSet.Tables("TIPOS_GRUPOS_DOCUMENTALES_DOCUMENTACION").Columns.Contains("Carpeta_Contraida") = False Then
                    ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = False
                End If
                Dim rows() As DataRow

                rows = dSet.Tables("TIPOS_GRUPOS_DOCUMENTALES_DOCUMENTACION").Select("id_grupo_documental=205")
                If rows.GetLength(0) <= 0 Then
                    ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = False
                End If

                oCache.DameTabla(dSet, "TIPOS_DOCUMENTOS_TITULOS")
                rows = dSet.Tables("TIPOS_DOCUMENTOS_TITULOS").Select("solo_modificados=1")
                If rows.GetLength(0) <= 0 Then
                    ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = False
                End If

                oCache.DameTabla(dSet, "TIPOS_WIZARD_DOCUMENTOS_GRUPOS_TEMATICOS")
                If dSet.Tables("TIPOS_WIZARD_DOCUMENTOS_GRUPOS_TEMATICOS").Columns.Contains("Correcciones_Basicas_Es_Nuevo") = False Then
                    ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = False
                End If

                oCache.DameTabla(dSet, "Tipos_Documentos_Funciones_Colegiados")
                If dSet.Tables("Tipos_Documentos_Funciones_Colegiados").Columns.Contains("Equivalencia_Nuevas_Funciones") = False Then
                    ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = False
                End If

                If dSet.Tables("Tipos_Documentos_Funciones_Colegiados").Columns.Contains("Equivalencia_Nuevas_Funciones_codigo") = False Then
                    ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = False
                End If

                oCache.DameTabla(dSet, "Tipos_Estructura_Documental_Observaciones_Motivos")
                If dSet.Tables("Tipos_Estructura_Documental_Observaciones_Motivos").Columns.Contains("tipo") = False Then
                    ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = False
                End If

                oCache.DameTablaEnIdioma(dSet, "TIPOS_Documentacion", "id_documentacion", Generic.Resources.ResourcesPool.ActualLanguage)
                If Not dSet.Tables("Tipos_Documentacion").Columns.Contains("alias_contenido_nombre_archivo") Then
                    ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = False
                End If

                'agrego Id_elemento_singular=14 a la tabla tipos_elementos_singulares
                oCache.DameTabla(dSet, "TIPOS_elementos_singulares")
                ' Select returns an empty array when no row has id 14, which clears the result.
                If dSet.Tables("TIPOS_elementos_singulares").Select("id_elemento_singular=14".ToString).Length <= 0 Then
                    ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = False
                End If
            Catch ex As Exception
                ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos = False
            End Try

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oCache = Nothing
            dSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False when the table cannot be loaded or lacks requiere_firma_tortafen; the inner
    ''' Catch turns load errors into False. ComprobarNuevasTablasTipos runs this check together with
    ''' the other two.
    ''' </summary>
    Public Shared Function ComprobarNuevasTablasTiposParaCopiaAutenticada() As Boolean
        Dim oCache As New CacheBDCliente
        Dim dSet As DataSet

        Try
            dSet = New DataSet

            Try
                ComprobarNuevasTablasTiposParaCopiaAutenticada = True

                ' The filter keeps this load small. Only the presence of requiere_firma_tortafen
                ' in the schema matters, and no rows are examined.
                oCache.DameTabla(dSet, "TIPOS_GRUPOS_DOCUMENTALES_DOCUMENTACION", "Id_documentacion=0", True)
                If Not dSet.Tables("TIPOS_GRUPOS_DOCUMENTALES_DOCUMENTACION").Columns.Contains("requiere_firma_tortafen") Then
                    ComprobarNuevasTablasTiposParaCopiaAutenticada = False
                End If
            Catch ex As Exception
                ComprobarNuevasTablasTiposParaCopiaAutenticada = False
            End Try

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oCache = Nothing
            dSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the configured vigor date has passed, the title is missing from the
    ''' titles valid on the entry date, and the entry date is on or after the vigor date. Outside
    ''' TORNERA, title 95 always returns False. IrADatosTecnicos uses a True result to show the
    ''' obsolete-document message instead of opening a screen.
    ''' </summary>
    Public Shared Function bCompruebaDocumentoNoVigenteEnSuFechadeAlta(ByVal iIdTipoDocumentoTitulo As Integer, ByVal dtFechaEntrada As DateTime) As Boolean
        Dim oCache As New CacheBDCliente
        Dim dSet As DataSet
        Dim dtFechaEntradaEnVigor As Date
        Dim bDocumentoNoEncontrado As Boolean
        Try
            dSet = New DataSet

            Try
                'en TORNERA sin esta entrada, no se podran dar de alta trabajos en las fechas entradas a partir de la que no han sido eliminados
                dtFechaEntradaEnVigor = CType(Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculocomplejidad"), Date)
            Catch ex As Exception
                ' Fallback used when the setting is missing or is not a date. It is assigned from
                ' a string literal, so the conversion follows the current culture's date format.
                dtFechaEntradaEnVigor = "07/10/2016"
            End Try

            ' Before the configured date the whole check is skipped and the function returns
            ' False, so no title can be reported as obsolete in that period.
            If Now >= dtFechaEntradaEnVigor Then

                'si ya estan cargadas las nuevas tablas
                Try
                    ' The preferred source is the date-filtered query, which keeps only titles
                    ' valid on the entry date plus those flagged always active for the current
                    ' mode. If that load throws, the unfiltered titles in the current language are
                    ' loaded instead.
                    oCache.DameTablaSelect(dSet, "tipos_documentos_titulos", dbCmdSelectTitulosDocumentoVigentesSegunFecha(Generic.Resources.ResourcesPool.ActualLanguage, dtFechaEntrada))
                Catch ex As Exception
                    oCache.DameTablaEnIdioma(dSet, "Tipos_Documentos_Titulos", "Id_Tipo_Documento_Titulo", Generic.Resources.ResourcesPool.ActualLanguage)
                End Try

                'compruebo el documento...
                If dSet.Tables("Tipos_Documentos_Titulos").Select("Tipos_Documentos_titulos.Id_Tipo_Documento_Titulo=" & iIdTipoDocumentoTitulo).GetLength(0) = 0 Then

                    bDocumentoNoEncontrado = True

                End If

                'si llega un caso que fecha acutal no esta vigente, reviso que fecha entrada lo esta
                'antes documento de antes no se elimino  a la vez que los "sin entrada" 01/08/2012
                'ya lo eliminaron los dos a la vez 02/10/2012 así,una solución es dar una fecha hasta donde es vigente para los antes 
                'verdadero daba antes false, ahora si significa que no hay que dar aviso, queda false
                If (CType(dtFechaEntrada.ToShortDateString, Date) >= dtFechaEntradaEnVigor) AndAlso bDocumentoNoEncontrado Then
                    bCompruebaDocumentoNoVigenteEnSuFechadeAlta = True
                End If

                'sin fecha entrada - "Pendiente Vincular Documentación del Expediente" no miro si esta eliminado sin entrada
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    ' Outside TORNERA, title 95 is never reported as not valid, whatever
                    ' the lookup found.
                    If iIdTipoDocumentoTitulo = 95 Then bCompruebaDocumentoNoVigenteEnSuFechadeAlta = False
                End If

            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oCache = Nothing
            dSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks the columns tracing needs, but only when the ActivarTraza setting converts to 1. Any
    ''' other value returns True without checking anything. A failure to read or convert the
    ''' setting, or to load any of the tables, makes the result False through the inner Catch. The
    ''' first three loads are not inspected, yet they still make the result False if they throw.
    ''' </summary>
    Public Shared Function CompruebaNuevasTablasTiposTraza() As Boolean
        Dim dSet As New DataSet
        Dim oCache As New CacheBDCliente
        Dim bCorrecto As Boolean = True

        Try
            Try
                If CType(Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza"), Double) = 1 Then

                    oCache.DameTabla(dSet, "TIPOS_GRUPOS_DOCUMENTALES_DOCUMENTACION_IDIOMAS")
                    oCache.DameTabla(dSet, "TIPOS_GRUPOS_DOCUMENTALES_DOCUMENTACION_funciones")
                    oCache.DameTabla(dSet, "Tipos_Wizard_Documentos_Grupos_Tematicos")

                    oCache.DameTabla(dSet, "TIPOS_GRUPOS_DOCUMENTALES_DOCUMENTACION")
                    If Not dSet.Tables("TIPOS_GRUPOS_DOCUMENTALES_DOCUMENTACION").Columns.Contains("Archivo_Requerido") Then
                        bCorrecto = False
                    End If

                    oCache.DameTabla(dSet, "Tipos_Documentos_Funciones_Colegiados")
                    If dSet.Tables("Tipos_Documentos_Funciones_Colegiados").Columns.Contains("Equivalencia_Nuevas_Funciones") = False Then
                        bCorrecto = False
                    End If

                    If dSet.Tables("Tipos_Documentos_Funciones_Colegiados").Columns.Contains("Equivalencia_Nuevas_Funciones_codigo") = False Then
                        bCorrecto = False
                    End If

                End If
            Catch ex As Exception
                bCorrecto = False
            End Try

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            dSet = Nothing
            oCache = Nothing
        End Try

        Return bCorrecto
    End Function

    'sólo se usa para añadir Entrada, 
    'Cuando es TORNERA añade también creacion de nuevo documento
    Public Shared Sub GetDatosAsistenteDocumentoNuevo(ByVal iIdExpediente As Integer, ByRef dSetDatosAsistente As DataSet, ByRef dSetTiposAsistente As DataSet)
        Dim oCache As New CacheBDCliente
        Dim dTableTGDDocumentos As DataTable

        Try

            ' Both ByRef DataSets are replaced, so whatever the caller passed in is discarded. The
            ' type tables are read from the local cache in the current language, and the
            ' expediente data comes from the server-side Documento call at the end, which
            ' overwrites the empty DataSet created here.
            dSetDatosAsistente = New DataSet
            dSetTiposAsistente = New DataSet

            oCache.DameTablaEnIdioma(dSetTiposAsistente, "Tipos_Documentos_VisadoTramite", "Id_visado_tramite", Generic.Resources.ResourcesPool.ActualLanguage)
            oCache.DameTablaEnIdioma(dSetTiposAsistente, "Tipos_Wizard_Grupos_Raiz", "Id_Tipo_Grupo_raiz", Generic.Resources.ResourcesPool.ActualLanguage)
            oCache.DameTablaEnIdioma(dSetTiposAsistente, "Tipos_Wizard_Grupos_Tematicos", "Id_Tipo_Grupo_Tematico", Generic.Resources.ResourcesPool.ActualLanguage, "", "Orden")
            oCache.DameTabla(dSetTiposAsistente, "Tipos_Wizard_Grupos_Raiz_Tematicos")
            oCache.DameTablaEnIdioma(dSetTiposAsistente, "Tipos_Wizard_Fases", "Id_Tipo_Fase", Generic.Resources.ResourcesPool.ActualLanguage)
            oCache.DameTabla(dSetTiposAsistente, "Tipos_Wizard_Documentos_Grupos_Tematicos")
            oCache.DameTablaEnIdioma(dSetTiposAsistente, "Tipos_Documentos_Titulos", "Id_Tipo_Documento_Titulo", Generic.Resources.ResourcesPool.ActualLanguage)
            oCache.DameTablaEnIdioma(dSetTiposAsistente, "Tipos_Documentacion", "Id_Documentacion", Generic.Resources.ResourcesPool.ActualLanguage)
            ' The filter argument starts with a condition that is always true and ends with an
            ' ordering by grupo, nivel and the integer value of orden, so the grupos arrive in
            ' that order.
            oCache.DameTabla(dSetTiposAsistente, "Tipos_Grupos_Documentales_Documentacion", "1=1 Order By Id_Grupo_Documental, nivel_documentacion, CInt(orden)")

            ' The grupos with their language names are loaded through the query built by
            ' sQueryTiposGruposDocumentalesDocumentacionIdiomas and stored under
            ' Tipos_Grupos_Documentales_Documentacion_Idiomas.
            oCache.DameTablaSelect(dSetTiposAsistente, "Tipos_Grupos_Documentales_Documentacion_Idiomas", sQueryTiposGruposDocumentalesDocumentacionIdiomas(Generic.Resources.ResourcesPool.ActualLanguage))

            oCache.DameTabla(dSetTiposAsistente, "Tipos_Documentos_Grupos_Documentales")

            oCache.DameTabla(dSetTiposAsistente, "TIPOS_Grupos_Documentales_Documentacion_Funciones")
            oCache.DameTabla(dSetTiposAsistente, "TIPOS_Documentos_Funciones_Colegiados_Idiomas")

            oCache.DameTablaEnIdioma(dSetTiposAsistente, "TIPOS_AUTORIZACION_MUNICIPAL", "id_Tipo_Autorizacion_Municipal", Generic.Resources.ResourcesPool.ActualLanguage)

            Dim oDocumentos As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

            dTableTGDDocumentos = dSetTiposAsistente.Tables("Tipos_Grupos_Documentales_Documentacion").Copy

            oDocumentos = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ' The server call returns the data for this expediente in the current language, and
            ' that DataSet becomes the caller's dSetDatosAsistente.
            dSetDatosAsistente = oDocumentos.GetDatosAsistenteNuevoDocumentoExpediente(iIdExpediente, Generic.Resources.ResourcesPool.ActualLanguage)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Adds a bracketed marker prefix to each row's Titulo from its flag columns. For example,
    ''' nuevo=1, modificaciones=1 and sustancial=0 give "[n.m.ns.] Title" in the classic branch. In
    ''' the newer branch, modificaciones=1 with a null sustancial gives "[n.m.b.] Title". The prefix
    ''' is added to the current text, so calling the method again on the same rows adds a second
    ''' prefix.
    ''' </summary>
    Public Shared Sub ConstruyeCampoTituloConPrefijosTiposModificaciones(ByRef dTableDocumentos As DataTable)
        Dim sPrefijo As String
        Dim row As DataRow
        Dim bEntradaEnVigor As Boolean
        Try
            ' Titulo may arrive read-only from its source, and clearing ReadOnly lets the loop
            ' write the prefixed text back into the rows.
            dTableDocumentos.Columns("Titulo").ReadOnly = False

            ' Read once per call rather than per row. It compares the current time with the
            ' configured date for the new complexity calculation.
            bEntradaEnVigor = bEntradaEnVigorNuevoCalculoComplejidad()

            For Each row In dTableDocumentos.Rows

                sPrefijo = ""

                ' Flag columns are compared with 1 through late binding on Object, after a DBNull
                ' check so that null flags add nothing.
                If Not row.Item("nuevo_documento") Is System.DBNull.Value AndAlso row.Item("nuevo_documento") = 1 Then
                    sPrefijo = "n."
                End If
                If Not row.Item("modificaciones") Is System.DBNull.Value AndAlso row.Item("modificaciones") = 1 Then
                    sPrefijo = sPrefijo & "m."
                End If

                ' Or evaluates both sides, so the id_tipo_autorizacion_municipal column must exist
                ' even when the new calculation is not in force. The classic branch adds the e.,
                ' ne., s./ns. and da. markers. The other branch adds only s. or b. for modified
                ' documents, and a null sustancial counts as b.
                If Not bEntradaEnVigor Or row.Item("id_tipo_autorizacion_municipal") Is System.DBNull.Value Then

                    If Not row.Item("afectan_edificacion") Is System.DBNull.Value AndAlso row.Item("afectan_edificacion") = 1 Then
                        sPrefijo = sPrefijo & "e."
                    End If
                    If Not row.Item("no_afectan_edificacion") Is System.DBNull.Value AndAlso row.Item("no_afectan_edificacion") = 1 Then
                        sPrefijo = sPrefijo & "ne."
                    End If

                    If Not row.Item("modificaciones") Is System.DBNull.Value AndAlso row.Item("modificaciones") = 1 Then
                        If Not row.Item("sustancial") Is System.DBNull.Value Then
                            If row.Item("sustancial") = 1 Then
                                sPrefijo = sPrefijo & "s."
                            ElseIf row.Item("sustancial") = 0 Then
                                sPrefijo = sPrefijo & "ns."
                            End If
                        End If
                    End If

                    If Not row.Item("documentacion_adicional") Is System.DBNull.Value AndAlso row.Item("documentacion_adicional") = 1 Then
                        sPrefijo = sPrefijo & "da."
                    End If
                Else
                    If Not row.Item("modificaciones") Is System.DBNull.Value AndAlso row.Item("modificaciones") = 1 Then
                        If Not row.Item("sustancial") Is System.DBNull.Value Then
                            If row.Item("sustancial") = 1 Then
                                sPrefijo = sPrefijo & "s."
                            ElseIf row.Item("sustancial") = 0 Then
                                sPrefijo = sPrefijo & "b."
                            End If
                        Else
                            sPrefijo = sPrefijo & "b."
                        End If
                    End If
                End If

                ' A lone "n." is dropped, so a new document with no other marker keeps its title
                ' unchanged. Any other non-empty prefix is wrapped in brackets and joined to the
                ' title with one space.
                If sPrefijo = "n." Then sPrefijo = ""

                If sPrefijo <> "" Then sPrefijo = "[" & sPrefijo & "]"

                If sPrefijo <> "" Then row.Item("Titulo") = sPrefijo & " " & row.Item("Titulo")

            Next row


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Breaks a tooltip into lines of roughly 70 characters. One break is considered for each full
    ''' 70 characters of the original length: 150 characters give 150 \ 70 = 2 breaks, searched from
    ''' positions 70 and 140. A text shorter than 70 characters comes back unchanged. A Nothing text
    ''' fails on Length and the caller receives a LogSavedException.
    ''' </summary>
    Public Shared Function FormateoToolTip(ByVal sTextoToolTip As String) As String
        Try
            Dim iVueltas As Integer
            Dim iResto As Integer
            iVueltas = sTextoToolTip.Length \ 70
            Dim iPosicionNext As Integer
            Dim iPosicionGuion As Integer
            For iCont As Integer = 0 To iVueltas - 1
                ' The search starts at the next multiple of 70 in the text as it stands, already
                ' lengthened by the earlier breaks.
                iPosicionNext = sTextoToolTip.IndexOf(" ", iCont * 70 + 70)
                iPosicionGuion = sTextoToolTip.IndexOf(" - ", iCont * 70 + 70)
                iPosicionNext = IIf((iPosicionGuion > 0) And (iPosicionGuion < iPosicionNext), iPosicionGuion, iPosicionNext)
                ' A found break goes right after the space, so the space stays at the end of the
                ' line. When no space remains, the line break is inserted exactly at the boundary,
                ' even inside a word.
                If iPosicionNext <> -1 Then
                    sTextoToolTip = sTextoToolTip.Insert(iPosicionNext + 1, vbCrLf)
                Else
                    sTextoToolTip = sTextoToolTip.Insert(iCont * 70 + 70, vbCrLf)
                End If
            Next

            FormateoToolTip = sTextoToolTip
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

    ' comprueba que dos arrays son iguales
    Public Shared Function CompareArrays(ByVal FirstArray As ArrayList, ByVal SecondArray As ArrayList) As Boolean

        Dim SecondArrayGuard As New ArrayList
        Dim oItem As Object

        If FirstArray IsNot Nothing AndAlso SecondArray IsNot Nothing AndAlso FirstArray.Count = SecondArray.Count Then
            For Each oItem In SecondArray
                If Not FirstArray.Contains(oItem) Then
                    Return False
                End If
            Next
        Else
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Returns True when the server-side check of the previous states passes. Otherwise it shows
    ''' one of two messages, chosen by whether the title needs administrative review, and returns
    ''' False because the function reaches its end without an explicit result.
    ''' </summary>
    Public Shared Function MostrarPantallaVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoDocumentoTitulo As Integer) As Boolean
        Dim ovisado As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        ovisado = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

        Try
            If ovisado.ComprobarEstadosPreviosParaVisado(iIdExpediente, iIdDocumento, iIdTipoDocumentoTitulo) Then
                Return True
            Else
                If ovisado.ComprobarIdTipoDocumentoTituloRequiereRevisionAdministrativa(iIdTipoDocumentoTitulo) Then
                    Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextVisadoRequiereConfirmarRevisionAdministrativa"))
                Else
                    Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextVisadoRequiereConfirmarDatosTecnicosEconomicos"))
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Makes the same message choice as MostrarPantallaVisado but without the state check, so a
    ''' message is always shown.
    ''' </summary>
    Public Shared Sub MostrarMensajesPantallaVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoDocumentoTitulo As Integer)
        Dim ovisado As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        ovisado = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

        Try
            If ovisado.ComprobarIdTipoDocumentoTituloRequiereRevisionAdministrativa(iIdTipoDocumentoTitulo) Then
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextVisadoRequiereConfirmarRevisionAdministrativa"))
            Else
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextVisadoRequiereConfirmarDatosTecnicosEconomicos"))
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

    Public Shared Function RemoveDiacriticsAndOthers(ByVal s As String)
        Dim sAux As String = ""

        Try
            Return s
        Catch ex As Generic.Log.LogSavedException

            Return s
        Catch ex As Exception

            Return s
        Finally


        End Try
    End Function

    ''' <summary>
    ''' The form is created, not shown, and Nothing means no screen should open. The
    ''' TiposDocumentosObraOficial setting is converted to Double and compared with the title id: a
    ''' setting of 37 with title 37 opens the official-works screen, while any other title opens
    ''' FormDatosTecnicos.
    ''' </summary>
    Public Shared Function LanzaPantallaDatosTecnicosCalculoDificultades _
                (ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                 ByVal sExpedienteCodigo As String, ByVal iIdTipoTrabajo As Integer, _
                 ByVal iIdFormato As TiposFormatos, ByVal iEnvioCompleto As Integer, _
                 ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer, ByVal dtFechaEntrada As DateTime) As Gui.Forms.WinForm
        Dim oDatostecnicos As FormDatosTecnicos
        Dim oDatosTecnicosAportaciones As FormDatosTecnicosOtrosTrabajos
        Dim oDatosTecnicosObraOficial As FormObraOficialAportaciones
        Dim sTiposDocumentosObraOficial As String

        Try
            Dim iTipoMetodoCalculo As Byte
            ' MetodoSociedadGallega opens the other-works screen, MetodoDificultades opens the general or official-works
            ' screen, and SinMetodoPlantilla returns Nothing because the missing-types error has already been shown.
            iTipoMetodoCalculo = ComprobarHayMetodoPlantillaParaCalculoPrecio(iIdTipoDocumentoTitulo, dtFechaEntrada)
            If iTipoMetodoCalculo = TiposMetodosCalculoDificultad.MetodoDificultades Then
                Try
                    sTiposDocumentosObraOficial = Configuration.ConfigurationSettings.AppSettings("TiposDocumentosObraOficial")
                Catch ex As Exception
                    sTiposDocumentosObraOficial = "0"
                End Try

                ' Only the one configured title id opens the official-works screen. Every other
                ' title with MetodoDificultades gets FormDatosTecnicos.
                If CType(sTiposDocumentosObraOficial, Double) <> iIdTipoDocumentoTitulo Then

                    oDatostecnicos = New FormDatosTecnicos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    LanzaPantallaDatosTecnicosCalculoDificultades = oDatostecnicos
                Else

                    oDatosTecnicosObraOficial = New FormObraOficialAportaciones(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    LanzaPantallaDatosTecnicosCalculoDificultades = oDatosTecnicosObraOficial
                End If
            ElseIf iTipoMetodoCalculo = TiposMetodosCalculoDificultad.MetodoSociedadGallega Then

                oDatosTecnicosAportaciones = New FormDatosTecnicosOtrosTrabajos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                LanzaPantallaDatosTecnicosCalculoDificultades = oDatosTecnicosAportaciones

            Else
                LanzaPantallaDatosTecnicosCalculoDificultades = Nothing
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally


        End Try
    End Function

    ''' <summary>
    ''' Makes the same choice as LanzaPantallaDatosTecnicosCalculoDificultades, including Nothing
    ''' for SinMetodoPlantilla. The only difference is that the general case opens
    ''' FormDatosTecnicosNuevoCalculo2016, which also receives the entry date.
    ''' </summary>
    Public Shared Function LanzaPantallaDatosTecnicosCalculoDificultadesNuevaComplejidad _
                (ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                 ByVal sExpedienteCodigo As String, ByVal iIdTipoTrabajo As Integer, _
                 ByVal iIdFormato As TiposFormatos, ByVal iEnvioCompleto As Integer, _
                 ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer, ByVal dtFechaEntrada As DateTime) As Gui.Forms.WinForm

        Dim oDatostecnicos As FormDatosTecnicosNuevoCalculo2016
        Dim oDatosTecnicosAportaciones As FormDatosTecnicosOtrosTrabajos
        Dim oDatosTecnicosObraOficial As FormObraOficialAportaciones
        Dim sTiposDocumentosObraOficial As String

        Try
            Dim iTipoMetodoCalculo As Byte
            iTipoMetodoCalculo = ComprobarHayMetodoPlantillaParaCalculoPrecio(iIdTipoDocumentoTitulo, dtFechaEntrada)
            If iTipoMetodoCalculo = TiposMetodosCalculoDificultad.MetodoDificultades Then
                Try
                    sTiposDocumentosObraOficial = Configuration.ConfigurationSettings.AppSettings("TiposDocumentosObraOficial")
                Catch ex As Exception
                    sTiposDocumentosObraOficial = "0"
                End Try

                If CType(sTiposDocumentosObraOficial, Double) <> iIdTipoDocumentoTitulo Then

                    oDatostecnicos = New FormDatosTecnicosNuevoCalculo2016(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)
                    LanzaPantallaDatosTecnicosCalculoDificultadesNuevaComplejidad = oDatostecnicos
                Else
                    oDatosTecnicosObraOficial = New FormObraOficialAportaciones(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    LanzaPantallaDatosTecnicosCalculoDificultadesNuevaComplejidad = oDatosTecnicosObraOficial
                End If
            ElseIf iTipoMetodoCalculo = TiposMetodosCalculoDificultad.MetodoSociedadGallega Then
                oDatosTecnicosAportaciones = New FormDatosTecnicosOtrosTrabajos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                LanzaPantallaDatosTecnicosCalculoDificultadesNuevaComplejidad = oDatosTecnicosAportaciones
            Else
                LanzaPantallaDatosTecnicosCalculoDificultadesNuevaComplejidad = Nothing
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Chooses by iIdTipoTrabajo instead of the baremación table. Work type 1 opens the edificación
    ''' screen, or the official-works screen for the configured title; any other work type opens the
    ''' other-works screen. No return type is declared, so the result is an Object, and
    ''' IrADatosTecnicos casts it to WinForm.
    ''' </summary>
    Private Shared Function LanzaPantallaDatosTecnicosCalculoBases _
                (ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                 ByVal sExpedienteCodigo As String, ByVal iIdTipoTrabajo As Integer, _
                 ByVal iIdFormato As TiposFormatos, ByVal iEnvioCompleto As Integer, _
                 ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer)
        Dim oDatostecnicos As FormDatosTecnicosEdificacion
        Dim oDatosTecnicosAportaciones As FormDatosTecnicosOtrosTrabajos
        Dim oDatosTecnicosObraOficial As FormObraOficialAportaciones
        Dim sTiposDocumentosObraOficial As String

        Try
            If iIdTipoTrabajo = 1 Then
                Try
                    sTiposDocumentosObraOficial = Configuration.ConfigurationSettings.AppSettings("TiposDocumentosObraOficial")
                Catch ex As Exception
                    sTiposDocumentosObraOficial = "0"
                End Try

                If CType(sTiposDocumentosObraOficial, Double) <> iIdTipoDocumentoTitulo Then

                    oDatostecnicos = New FormDatosTecnicosEdificacion(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    LanzaPantallaDatosTecnicosCalculoBases = oDatostecnicos
                Else

                    oDatosTecnicosObraOficial = New FormObraOficialAportaciones(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    LanzaPantallaDatosTecnicosCalculoBases = oDatosTecnicosObraOficial
                End If
            Else
                oDatosTecnicosAportaciones = New FormDatosTecnicosOtrosTrabajos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                LanzaPantallaDatosTecnicosCalculoBases = oDatosTecnicosAportaciones
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally


        End Try
    End Function

    ''' <summary>
    ''' Chooses the technical-data screen from the document's entry date compared with two
    ''' configured dates: FechaEntradaNuevoCalculo (D1) and FechaEntradaNuevoCalculoComplejidad
    ''' (D2). An entry on or after D2, an entry between D1 and D2, and an entry before D1 each take
    ''' a different branch. Any branch can return Nothing, meaning no screen should open.
    ''' </summary>
    Public Shared Function IrADatosTecnicos(ByVal dtFechaEntrada As DateTime, _
                                            ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                            ByVal sExpedienteCodigo As String, ByVal iIdTipoTrabajo As Integer, _
                                            ByVal iIdFormato As TiposFormatos, ByVal iEnvioCompleto As Integer, _
                                            ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer, _
                                            Optional ByVal iIdObjetoUnicoWorkflow As Integer = 0) As Gui.Forms.WinForm

		Dim dtFechaEntradaEnVigor As DateTime
		Dim dtFechaEntradaNuevoCalculocomplejidad As DateTime

		Dim oDatosTecnicos As New SolteVan.ComponentesDeServidor.RegistroDocumental.DatosTecnicos
		Dim oDocumentos As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Dim bRealizarCambioSinPreguntar As Boolean

		Try

			'Calculo general 
			'en TORNERA que es el usado desde tortafen externo para comprobar que vamos por delante no hay que poner la FechaEntradaNuevoCalculo 
			'pero si que hay que poner la fecha FechaEntradaNuevoCalculocomplejidad para que no se carge el calculo de base de los trabajos en vigor
			' a tener en cuenta que el calculo general en vigencia se abre siempre que pulse la puntita sin pedir confirmación 
			Try
				' Both settings are assigned to DateTime through VB's implicit string conversion.
				' A hard-coded date is used when reading or converting the setting fails.
				dtFechaEntradaEnVigor = Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculo")
			Catch ex As Exception

				dtFechaEntradaEnVigor = "01/02/2010"
			End Try

			'nueva complejidad que se carga la primera vez automáticamente siempre que se abra la pantalla de datos técnicos pregunta conforme 
			' no hizo la baremacion en el momento que se abria la pantalla, y en caso de estar vigente el metodo de baremacion 1/2010 pregunta si quiere 
			'borrar la veterana y meter la nueva
			Try
				dtFechaEntradaNuevoCalculocomplejidad = Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculoComplejidad")
			Catch ex As Exception
                dtFechaEntradaNuevoCalculocomplejidad = "01/09/2016"
			End Try

			' Si la fecha de entrada es posterior a la nueva complejidad abre datos tecnicos nueva complejidad
			If Not (dtFechaEntrada < dtFechaEntradaNuevoCalculocomplejidad) Then
				If oDocumentos.DameValorCampoEnDocumento(iIdExpediente, iIdDocumento, "id_tipo_grupo_obra") > 0 Then
					If ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos() Then '01/09/2016
                        ' The code shown on the form is the expediente code, a comma and the
                        ' document id, so code ABC with document 3 gives "ABC, 3".
                        IrADatosTecnicos = LanzaPantallaDatosTecnicosCalculoDificultadesNuevaComplejidad(iIdExpediente, iIdDocumento, sExpedienteCodigo & ", " & iIdDocumento.ToString, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)

					End If
				Else
                    IrADatosTecnicos = LanzaPantallaDatosTecnicosCalculoDificultades(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)
				End If

			Else
                ' Middle range, entry on or after D1 but before D2. An existing base calculation
                ' leads to a Yes/No question. Yes deletes the old baremación for the connected
                ' user and opens the difficulties screen; No leaves the result as Nothing.
                If dtFechaEntrada >= dtFechaEntradaEnVigor And Not dtFechaEntrada >= dtFechaEntradaNuevoCalculocomplejidad Then

                    If oDatosTecnicos.bExisteCalculoBase(iIdExpediente, iIdDocumento) <> 0 Then
                        'si ya hay meto en datos obra, es potestativo si la quiere borrar, preguntar en este caso
                        'si en la barra hay que realizar cambio sin preguntar,
                        'se entiende que abrio modificar desde línea de tiempo
                        If bRealizarCambioSinPreguntar = False Then
                            If Gui.Forms.WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageExisteBaremacionMetodoValoracionAnterior"), System.Windows.Forms.MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                                oDatosTecnicos.EliminaBaremacion(iIdExpediente, iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                                IrADatosTecnicos = LanzaPantallaDatosTecnicosCalculoDificultades(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)
                            End If
                        End If
                    Else
                        'no se puede abrir un documento eliminado, es posible que ya se ha modificado, pero debe borrarse
                        'y grabar el modificado
                        If bCompruebaDocumentoNoVigenteEnSuFechadeAlta(iIdTipoDocumentoTitulo, dtFechaEntrada) Then
                            Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageDocumentoObsoletoDebeRetenerse"))
                        Else
                            IrADatosTecnicos = LanzaPantallaDatosTecnicosCalculoDificultades(iIdExpediente, iIdDocumento, sExpedienteCodigo & ", " & iIdDocumento.ToString, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)
                        End If
                    End If
                Else
                    'si el comp general no esta en vigor para el trabajo y ya hay meto nueva complejidad
                    'ciclo siguiente temporal si aún ha enviado con la pantalla de calculo base al tortafen
                    If oDatosTecnicos.bExisteCalculoComplejidad(iIdExpediente, iIdDocumento) <> 0 Then
                        IrADatosTecnicos = LanzaPantallaDatosTecnicosCalculoDificultades(iIdExpediente, iIdDocumento, sExpedienteCodigo & ", " & iIdDocumento.ToString, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)
                    Else
                        IrADatosTecnicos = CType(LanzaPantallaDatosTecnicosCalculoBases(iIdExpediente, iIdDocumento, sExpedienteCodigo & ", " & iIdDocumento.ToString, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite), Gui.Forms.WinForm)
                    End If
                End If
            End If
		Catch ex As Generic.Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException


		Finally
			oDatosTecnicos = Nothing
			oDocumentos = Nothing

		End Try


	End Function

	''' <summary>
	''' Passes Date.MinValue as the marker that tells the overload below to compare against the
	''' current time.
	''' </summary>
	Public Shared Function bEntradaEnVigorNuevoCalculoComplejidad() As Boolean

		Try
			bEntradaEnVigorNuevoCalculoComplejidad = Utilidades.bEntradaEnVigorNuevoCalculoComplejidad(Date.MinValue)
		Catch ex As Generic.Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try

	End Function


	''' <summary>
	''' With a real date, that date is compared instead of Now. Both comparisons are strict, so a
	''' date equal to the configured one does not count as in force yet. When the setting cannot be
	''' read or converted, a far-future fallback date keeps the result False. Passing Date.MinValue
	''' explicitly behaves like the parameterless overload.
	''' </summary>
	Public Shared Function bEntradaEnVigorNuevoCalculoComplejidad(ByVal dtFechaAnalisis As DateTime) As Boolean
		Dim dtFechaEntradaNuevoCalculoComplejidad As Date

		Try
			Try
				dtFechaEntradaNuevoCalculoComplejidad = CType(Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculoComplejidad"), Date)

			Catch ex As Exception
				'en TORNERA sin esta entrada, no hay entrada en vigor
				dtFechaEntradaNuevoCalculoComplejidad = CType("01/04/2045", Date)
			End Try
			If dtFechaAnalisis.Equals(Date.MinValue) Then

				If Now > dtFechaEntradaNuevoCalculoComplejidad Then
					bEntradaEnVigorNuevoCalculoComplejidad = True   '08/06/2010
				End If

			Else
				If dtFechaAnalisis > dtFechaEntradaNuevoCalculoComplejidad Then
					bEntradaEnVigorNuevoCalculoComplejidad = True 'para calculo general se permite modificar general de la nueva complejidad 20/07//2012
				End If
			End If


		Catch ex As Generic.Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try

	End Function

    ''' <summary>
    ''' Lets the user pick an earlier visado CFO document of the expediente, other than the current
    ''' one. With one candidate its id is returned without asking. With several, a combo dialog
    ''' decides. No candidates, or a cancelled dialog, returns 0.
    ''' </summary>
    Public Shared Function DameIdDocumentodeAnteriorCFOEnExpediente(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Dim dSetDocumentosAController As New DataSet
        Dim drDocumentoSeleccionado As DataRow
        Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim oformComboSeleccion As FormComboSeleccion

        oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

        Try
            dSetDocumentosAController = oDocumento.DameDocumentosCFOVisadosEnExpediente(iIdExpediente)

            ' Elimino el documento del combo
            For Each drDocumentoSeleccionado In dSetDocumentosAController.Tables("DocumentosCFOEnExp").Rows
                ' Delete followed by AcceptChanges removes the current document from the table
                ' before the rows are counted, so it can never be offered or returned.
                If drDocumentoSeleccionado("id_documento") = iIdDocumento And drDocumentoSeleccionado("id_expediente") = iIdExpediente Then
                    drDocumentoSeleccionado.Delete()
                End If
            Next
            dSetDocumentosAController.AcceptChanges()

            If dSetDocumentosAController.Tables("DocumentosCFOEnExp").Rows.Count > 1 Then
                oformComboSeleccion = New FormComboSeleccion(dSetDocumentosAController)
            End If

            ' OrElse and AndAlso make sure the dialog is shown only when more than one row
            ' remains. With exactly one row, its id_documento is returned straight away.
            If dSetDocumentosAController.Tables("DocumentosCFOEnExp").Rows.Count = 1 OrElse (dSetDocumentosAController.Tables("DocumentosCFOEnExp").Rows.Count > 1 AndAlso oformComboSeleccion.ShowDialog = Windows.Forms.DialogResult.OK) Then
                If dSetDocumentosAController.Tables("DocumentosCFOEnExp").Rows.Count > 1 Then
                    DameIdDocumentodeAnteriorCFOEnExpediente = oformComboSeleccion.iValorSeleccionado
                Else
                    DameIdDocumentodeAnteriorCFOEnExpediente = dSetDocumentosAController.Tables("DocumentosCFOEnExp").Rows(0)("id_documento")
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

            oDocumento = Nothing
            dSetDocumentosAController = Nothing

            ' The dialog exists only when it was created, that is with more than one candidate; in
            ' that case it is closed and disposed on every exit path.
            If Not oformComboSeleccion Is Nothing Then
                oformComboSeleccion.Close()
                oformComboSeleccion.Dispose()
                oformComboSeleccion = Nothing
            End If
        End Try

    End Function


    ''' <summary>
    ''' Builds the list of colegiado functions offered for a document. Without activar trabajos,
    ''' only ids below OtrosTecnicos are returned. With it, only ids from OtrosTecnicos up that are
    ''' marked default_arquitecto, further limited by the grupo's permitted list when there is one.
    ''' Encomiendas skip the list lookup.
    ''' </summary>
    Public Shared Function ObtenerFunciones(ByVal bActivarTrabajos As Boolean, ByVal iIdtipoGrupoTematico As tiposGrupostematicos, _
                                            ByVal iIdtipoautorizacionmunicipal As tiposAutorizacionMunicipal, ByVal iIdTipoFase As Integer) As DataTable

        Dim oCache As New CacheBDCliente
        Dim sFunciones As String = ""
        Dim dSet As New DataSet
        Dim oTable As New DataTable

        Try
            'Se obtiene la lista de funciones de los colegiados que se podran escoger en funcion
            'del grupo temático
            If bActivarTrabajos Then
                If iIdtipoGrupoTematico <> ComponentesDeServidor.Constantes.tiposGrupostematicos.encomiendas Then
                    ' The filter values are concatenated into the text: group 3, authorisation 1
                    ' and phase 2 give "id_tipo_grupo_tematico = 3 And
                    ' id_tipo_autorizacion_municipal = 1 And id_tipo_fase = 2".
                    oCache.DameTabla(dSet, "Tipos_Wizard_Documentos_Grupos_Tematicos", "id_tipo_grupo_tematico = " & CType(iIdtipoGrupoTematico, Byte) & " And id_tipo_autorizacion_municipal = " & CType(iIdtipoautorizacionmunicipal, Integer) & " And id_tipo_fase = " & iIdTipoFase)
                    ' Only the first matching row's funciones_permitidas is used, and only when
                    ' that column exists. Its text is placed unchanged inside In ( ), so it has to
                    ' be a comma-separated list of function ids.
                    If dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Rows.Count > 0 AndAlso dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Columns.Contains("funciones_permitidas") Then
                        If Not dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Rows(0)("funciones_permitidas") Is System.DBNull.Value Then
                            sFunciones = dSet.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Rows(0)("funciones_permitidas")
                        End If
                    End If
                    If sFunciones <> "" Then
                        'cuando encargan materiales concretos el abix y xx pueden tener funciones de redoctor y supervisor por NO Tecnico
                        oCache.DameTablaEnIdioma(dSet, "Tipos_documentos_Funciones_colegiados", "id_Funcion", Generic.Resources.ResourcesPool.ActualLanguage, "Tipos_documentos_Funciones_colegiados.id_funcion>=" & (SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.OtrosTecnicos) & _
                        " And default_arquitecto=1 And Tipos_documentos_Funciones_colegiados.id_funcion In (" & sFunciones & ") ", "Tipos_documentos_Funciones_colegiados.id_funcion")
                    Else
                        'cuando encargan materiales concretos el abix y xx pueden tener funciones de redoctor y supervisor por NO Tecnico
                        oCache.DameTablaEnIdioma(dSet, "Tipos_documentos_Funciones_colegiados", "id_Funcion", Generic.Resources.ResourcesPool.ActualLanguage, "Tipos_documentos_Funciones_colegiados.id_funcion>=" & (SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.OtrosTecnicos) & _
                        " And default_arquitecto=1 ", "Tipos_documentos_Funciones_colegiados.id_funcion")
                    End If
                Else
                    oCache.DameTablaEnIdioma(dSet, "Tipos_documentos_Funciones_colegiados", "id_Funcion", Generic.Resources.ResourcesPool.ActualLanguage, "Tipos_documentos_Funciones_colegiados.id_funcion>=" & (SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.OtrosTecnicos) & _
                      " And default_arquitecto=1 ", "Tipos_documentos_Funciones_colegiados.id_funcion")
                End If
            Else 'MOD 17/07/2013 en pantalla de añadir arquitecto solo se muestran las funciones de redactor y supervisor técnico
                oCache.DameTablaEnIdioma(dSet, "Tipos_documentos_Funciones_colegiados", "id_Funcion", Generic.Resources.ResourcesPool.ActualLanguage, "Tipos_documentos_Funciones_colegiados.id_funcion<" & (SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.OtrosTecnicos), "Tipos_documentos_Funciones_colegiados.id_funcion")
            End If
            ' Copy gives the caller a table that is separate from the local DataSet, whatever the
            ' caller later does with it.
            oTable = dSet.Tables("Tipos_documentos_Funciones_colegiados").Copy
            Return oTable

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Shows the function picker with the given functions preselected. The selected rows are
    ''' returned as a table on OK; any other result returns Nothing.
    ''' </summary>
    Public Shared Function MostrarSeleccionFunciones(ByVal bActivarTrabajos As Boolean, ByVal dTableFunciones As DataTable, ByVal sFuncionesExistentes As String, _
                                                     ByVal iIdTipoColegiado As SolteVan.ComponentesDeServidor.Constantes.TiposColegiados, _
                                                     ByVal sColegiado As String, ByVal sCampoBusqueda As String) As DataTable

        Try

            'visualiza la pantalla y devuelve el dTable con las filas seleccionadas, en caso de que no se le de a aceptar
            'se devolvera Nothing
            Dim sTextAplicaCambiosOTituloFuncio As String = Generic.Resources.ResourcesPool.GetString("TextFuncionesArquitectoEncargo") & " " & sColegiado
            ' Any colegiado type above Individual gets a generic title plus a note chosen by the
            ' current language: the Spanish text when the language is Spanish and the other text
            ' otherwise.
            If iIdTipoColegiado > SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.Individual Then
                sTextAplicaCambiosOTituloFuncio = Generic.Resources.ResourcesPool.GetString("TextFuncionesArquitectosSociedadEncargo")
                If Generic.Resources.ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.Spanish Then
                    sTextAplicaCambiosOTituloFuncio = sTextAplicaCambiosOTituloFuncio & vbCrLf & " " & "Si las funciones no son las mismas para todos los arquitectos de la sociedad, deberás concretar las funciones " & vbCrLf & "de cada arquitecto editando la Ficha del Encargo"
                Else
                    sTextAplicaCambiosOTituloFuncio = sTextAplicaCambiosOTituloFuncio & vbCrLf & " " & "Se As funcións non son As mesmas para todos os arquitectos da sociedade, deberás concretar As funcións" & vbCrLf & "de cada arquitecto editando a Ficha da Encomenda"
                End If
            End If
            Dim oFormElementos As New FormSeleccionElementos(dTableFunciones, True, sTextAplicaCambiosOTituloFuncio, New String() {" "})

            ' In activar trabajos mode the dialog is 360 pixels tall. Otherwise it is 690 pixels
            ' tall, uses an 8 pt Tahoma font and allows only one checked element.
            If bActivarTrabajos Then
                oFormElementos.FormWidth = 680
                oFormElementos.FormHeight = 360
            Else
                oFormElementos.FormWidth = 680
                oFormElementos.FormHeight = 690
                oFormElementos.GridElementos.Font = New Font("Tahoma", 8)
                oFormElementos.ModoCheckExclusivo = True
            End If


            ' The preselection is a list of row indexes into dTableFunciones, so the dialog must
            ' show that same table in the same row order.
            oFormElementos.ItemsSeleccionados = DameFuncionesActivasDeAgente(bActivarTrabajos, dTableFunciones, sFuncionesExistentes, sCampoBusqueda)
            oFormElementos.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

            oFormElementos.ColumnasVisibles = New String() {"Descripcion", "Equivalencia_Nuevas_funciones_Codigo"}
            oFormElementos.RequerirAlmenosUnElementoSeleccionado = True

            If oFormElementos.ShowDialog = Windows.Forms.DialogResult.OK Then
                Return oFormElementos.dTableSeleccion
            End If
            Return Nothing

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function
    ''' <summary>
    ''' Returns the row indexes, not the ids, of the functions already held. Without activar
    ''' trabajos, sFunciones is one id compared exactly after trimming, so " 5 " matches id 5. With
    ''' it, sFunciones is searched as text for each row's id or name, depending on sCampoBusqueda
    ''' (case-insensitive). An unknown search field selects nothing.
    ''' </summary>
    Private Shared Function DameFuncionesActivasDeAgente(ByVal bActivarNuevosTrabajos As Boolean, ByVal dTableFunciones As DataTable, ByVal sFunciones As String, ByVal sCampoBusqueda As String) As ArrayList
        Dim iCont As Integer

        Try
            DameFuncionesActivasDeAgente = New ArrayList

            For iCont = 0 To dTableFunciones.Rows.Count - 1
                If Not bActivarNuevosTrabajos Then  '26/11/2013 se cambia para que compruebe con columna de busqueda, ya no tiene indice en la tabla de documentos_funciones
                    ' The column is read by its qualified name
                    ' tipos_documentos_funciones_colegiados.id_funcion, which has to exist in
                    ' dTableFunciones in that exact form.
                    If sFunciones.Trim = dTableFunciones.Rows(iCont).Item("tipos_documentos_funciones_colegiados.id_funcion").ToString.Trim Then
                        DameFuncionesActivasDeAgente.Add(iCont)
                    End If
                Else
                    Select Case sCampoBusqueda.ToLower
                        Case "id_funcion"
                            If sFunciones.IndexOf(dTableFunciones.Rows(iCont).Item("tipos_documentos_funciones_colegiados.id_funcion")) <> -1 Then
                                DameFuncionesActivasDeAgente.Add(iCont)
                            End If
                            Continue For
                        Case "nombre"
                            If sFunciones.IndexOf(dTableFunciones.Rows(iCont).Item("nombre")) <> -1 Then
                                DameFuncionesActivasDeAgente.Add(iCont)
                            End If
                            Continue For
                    End Select
                End If
            Next iCont

            Return DameFuncionesActivasDeAgente

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Removes rows from the passed table in place; the table object itself is never replaced,
    ''' despite the ByRef parameter. In TORNERA mode, or for users with GestorEconomico permission,
    ''' every row is kept.
    ''' </summary>
    Public Shared Sub CompruebaSiMostrarDocumentosAnulados(ByRef dTableDocumentos As DataTable)
        Dim arDrs As DataRow()
        Dim iCont As Integer = 0
        Try
            'Si se es integrante del colectivo que "puede ver documentos anulados"
            ' Comprueba en sea estudio o este entrada la funcionalidad no vcea los documentos borrados original a los anulado 
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso Not SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara(SolteVan.EvlaRex.Seguridad.Permisos.Funcionalidades.GestorEconomico) Then
                'borramos los documentos "borrados original" al cargar el dataset o marcados como anulados en la entrada del documento
                arDrs = dTableDocumentos.Select("anulado=2 or fecha_entrada is null")
                For iCont = 0 To arDrs.GetLength(0) - 1
                    arDrs(iCont).Delete()
                Next
                ' AcceptChanges makes the deletions final in memory. The rows leave the table
                ' instead of staying as Deleted, so a later Update through a data adapter would
                ' not remove them from the database.
                dTableDocumentos.AcceptChanges()
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            arDrs = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns id_objeto_unico_workflow of the last row with title 219 whose titulo_complementario
    ''' does not contain "[anulado]". The check ignores case because of ToLower, and a null
    ''' titulo_complementario counts as not annulled. When no row matches, the result is 0.
    ''' </summary>
    Public Shared Function ComprobarComunicacionEncomenda(ByVal dSetDatosAsistente As DataSet) As Integer
        Dim dRowDoc As DataRow
        Dim iSelecDoc As Integer
        Try
            For Each dRowDoc In dSetDatosAsistente.Tables("Documentos_Expediente").Rows

                If Not dRowDoc.Item("id_tipo_documento_titulo") Is System.DBNull.Value Then
                    'si es encargo
                    If dRowDoc.Item("id_tipo_documento_titulo") = 219 Then
                        'si no es anulado
                        If dRowDoc.Item("titulo_complementario").ToString.ToLower.IndexOf("[anulado]") = -1 Then
                            iSelecDoc = dRowDoc.Item("id_objeto_unico_workflow")
                        End If
                    End If
                End If
            Next
            'Si es un expediente que siendo antiguo le añaden subsanación/complementario y lo abrimos desde TorneRa
            'Observamos que los encargos esten en el mismo sitio que en el expediente normal
            If Not dSetDatosAsistente.Tables("Documentos_Expediente_Antecedente") Is Nothing Then
                For Each dRowDoc In dSetDatosAsistente.Tables("Documentos_Expediente_Antecedente").Rows
                    If Not dRowDoc.Item("id_tipo_documento_titulo") Is System.DBNull.Value Then
                        If dRowDoc.Item("id_tipo_documento_titulo") = 219 Then
                            'si no es anulado
                            If dRowDoc.Item("titulo_complementario").ToString.ToLower.IndexOf("[anulado]") = -1 Then
                                iSelecDoc = dRowDoc.Item("id_objeto_unico_workflow")
                            End If
                        End If
                    End If
                Next
            End If
            Return iSelecDoc

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds HTML from the confirmation table, the group warning and the title warnings, in that
    ''' order, and optionally adds the non-guided mode line. The text is shown in a cancellable
    ''' dialog, and the function returns True only for OK.
    ''' </summary>
    Public Shared Function MensajeConfirmacionAsistenteNuevoTrabajo(ByVal iIdGrupoTematico As SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos, _
                                                                    ByVal sTipoTramite As String, ByVal dTableDocumentos As DataTable, _
                                                                    ByVal dsetTipos As DataSet, _
                                                                    ByVal bModalidadNoGuiada As Boolean) As Boolean
        Dim sCadena As String
        Dim sCadenaAdvertenciaGrupo As String
        Dim sCadenaAdvertenciaDocumentos As String
        Dim bContinuarSegundaParte As Boolean = True

        Try
            'cadena para cuando cadena copiecolegiado es false sin opcion para cargar los datos de colegiados
            sCadena = ConstruirMensajeConfirmacion(iIdGrupoTematico, sTipoTramite, dTableDocumentos, dsetTipos)
            ' las advertencias con su propia pantalla de confirmación, admitida cancelar , mod 23/03/2012
            sCadenaAdvertenciaGrupo = ConstruirMensajeAdvertenciasGrupo(iIdGrupoTematico, sTipoTramite, dTableDocumentos, dsetTipos)
            sCadena = sCadena & sCadenaAdvertenciaGrupo
            sCadenaAdvertenciaDocumentos = ConstruirMensajeAdvertenciasTrabajo(iIdGrupoTematico, sTipoTramite, dTableDocumentos, dsetTipos)
            sCadena = sCadena & sCadenaAdvertenciaDocumentos
            If bModalidadNoGuiada Then sCadena = sCadena & "<br>" & Generic.Resources.ResourcesPool.GetString("TextEstructuraDocumentalModalidadPresentacion") & ": " & Generic.Resources.ResourcesPool.GetString("TextEstructuraDocumentalModalidadPresentacionNoGuiada")
            Dim oFormInfo As New Generic.UtilityForms.FormInformacion("Confirmación selección realizada", sCadena)
            oFormInfo.ShowCancel = True
            oFormInfo.ShowCheck = False
            oFormInfo.ShowScrollBar = True
            oFormInfo.Height = 400
            oFormInfo.ColorLabel = Color.Black
            If sCadena <> "" Then
                ' Above 2750 characters the dialog grows from 400 to 500 pixels. The count
                ' includes the HTML markup, so the inline table styles make up much of it.
                If sCadena.Length > 2750 Then
                    oFormInfo.Height = 500
                End If
            End If
            ' The "understood" checkbox is shown only when the group warning is not empty.
            If sCadenaAdvertenciaGrupo <> "" Then oFormInfo.ShowCheckEntenderAceptar = True

            oFormInfo.ChangeColor()
            oFormInfo.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            If oFormInfo.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Else
                bContinuarSegundaParte = False
            End If

            Return bContinuarSegundaParte

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


    End Function

    ''' <summary>
    ''' Builds an HTML table with one row per document. The first two cells take row.Item(2) and
    ''' row.Item(4) by position, so the incoming table has to keep that column order. sTramite is
    ''' written above the table followed by two line breaks.
    ''' </summary>
    Public Shared Function ConstruirMensajeConfirmacion(ByVal iIdGrupoTematico As SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos, _
                                                        ByVal sTramite As String, ByVal dTableDocumentos As DataTable, _
                                                        ByVal dsetTipos As DataSet) As String
        Dim sCadena As String = ""
        Dim row As DataRow
        Dim sTipo As String = ""
        Dim sObs As String = ""
        Dim sAdvertencia As String = ""
        Dim sAdvertencias As String = ""
        Dim row_tipos() As DataRow

        Try
            sCadena = sCadena & sTramite + "<br><br>"

            sCadena = sCadena & "<table style='border:1px solid gray; border-collapse: collapse;'>"
            sCadena = sCadena & "<tr style='background-color:#eee'>"
            sCadena = sCadena & "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'></td>"
            sCadena = sCadena & "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'>" & Generic.Resources.ResourcesPool.GetString("TextColumnDocumento") & "</td>"
            sCadena = sCadena & "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'>" & Generic.Resources.ResourcesPool.GetString("TextColumnTramite") & "</td>"
            sCadena = sCadena & "</tr>"

            For Each row In dTableDocumentos.Rows

                sCadena = sCadena & "<tr>"
                sCadena = CStr(sCadena & "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'>" & row.Item(2) & "</td>")
                sCadena = CStr(sCadena & "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'>" & row.Item(4) & "</td>")

                ' The Tramite text is built only when the table has a "nuevo documento" column,
                ' with a space in the name; otherwise every row shows the Registro text. With that
                ' column, the text starts from the Registro or Visado label and gains a " - " part
                ' for each flag equal to "1". Visado with nuevo documento and correccion basica
                ' gives "Visado - <new document text> - <basic correction text>".
                If dTableDocumentos.Columns.Contains("nuevo documento") Then
                    If row.Item("Tramite") = SolteVan.ComponentesDeServidor.Constantes.tiposTramite.Registro Then
                        sTipo = Generic.Resources.ResourcesPool.GetString("TextRegistro")
                    End If
                    If row.Item("Tramite") = SolteVan.ComponentesDeServidor.Constantes.tiposTramite.Visado Then
                        sTipo = "Visado"
                    End If
                    If Not row.Item("nuevo documento") Is System.DBNull.Value Then
                        If row.Item("nuevo documento") = "1" Then
                            sTipo = sTipo & " - " & Generic.Resources.ResourcesPool.GetString("TextColumnNuevo Documento")
                        End If
                    End If
                    If Not row.Item("correccion basica") Is System.DBNull.Value Then
                        If row.Item("correccion basica") = "1" Then
                            sTipo = sTipo & " - " & Generic.Resources.ResourcesPool.GetString("TextColumnCorreccion basica")
                        End If
                    End If
                    If Not row.Item("correccion sustancial") Is System.DBNull.Value Then
                        If row.Item("correccion sustancial") = "1" Then
                            sTipo = sTipo & " - " & Generic.Resources.ResourcesPool.GetString("TextColumnCorreccion sustancial")
                        End If
                    End If
                    ' requerido_administracion is optional. It is checked only when the column
                    ' exists, so tables without it still build.
                    If dTableDocumentos.Columns.Contains("requerido_administracion") Then
                        If Not row.Item("requerido_administracion") Is System.DBNull.Value Then
                            If row.Item("requerido_administracion") = "1" Then
                                sTipo = sTipo & " - " & Generic.Resources.ResourcesPool.GetString("TextRequeridoAyuntammiento")
                            End If
                        End If
                    End If
                    sCadena = sCadena + "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'>" & sTipo & "</td>"
                Else
                    sCadena = sCadena + "<td style='border:1px solid gray; border-collapse: collapse; font-size:9pt; vertical-align:top; padding:0 0.4em;'>" & Generic.Resources.ResourcesPool.GetString("TextRegistro") & "</td>"
                End If
                sCadena = sCadena + "</tr>"
            Next
            sCadena = sCadena + "</table>"

            Return sCadena


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


    End Function

    ''' <summary>
    ''' Returns the warning of the selected thematic group, prefixed with &lt;br&gt;, or an empty
    ''' string. Only Encargo rows add it, and each one appends the same warning again, so two
    ''' Encargo rows give it twice.
    ''' </summary>
    Public Shared Function ConstruirMensajeAdvertenciasGrupo(ByVal iIdGrupoTematico As SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos, _
                                                                ByVal sTramite As String, ByVal dTableDocumentos As DataTable, _
                                                                ByVal dsetTipos As DataSet) As String
        'si no hay que concretar los bienes por omisión, a la fase de generar contenido serán visibles todos los grupos temáticos y los documentos 
        'al cargar la estructura documental con el índice patrio, mostraremos un mensaje de advertencia indicando que el grupo será visible 
        'completamente pero, no se añadirán por omisión los documentos que corresponden a situaciones concretas de cada uno de los bienes.

        'Problema, el "En cuanto a la tramitación (presentación)"(fechas, proxima versión, tasas...) son comunes
        ' a todos los trabajos, si se comete una incongruencia, añadirá la siguiente si o no bien concretado
        Dim sCadena As String = ""
        Dim row As DataRow
        Dim sTipo As String = ""
        Dim sObs As String = ""
        Dim sAdvertencia As String = ""
        Dim sAdvertencias As String = ""
        Dim row_tipos() As DataRow

        Try
            For Each row In dTableDocumentos.Rows

                If row.Item("id_tipo_documento_titulo") = SolteVan.ComponentesDeServidor.Constantes.TiposDeDocumento.Encargo Then
                    ' The group id is converted to Byte for the filter, which also requires a
                    ' non-null advertencia. Only the first matching row's text is used, and a
                    ' warning made only of spaces adds nothing.
                    row_tipos = dsetTipos.Tables("tipos_Wizard_Grupos_Tematicos").Select("tipos_Wizard_Grupos_Tematicos.id_tipo_grupo_tematico = " & CType(iIdGrupoTematico, Byte) & " And Not advertencia Is null")
                    If row_tipos.GetLength(0) > 0 Then
                        If row_tipos(0).Item("advertencia").ToString.Trim <> "" Then
                            sAdvertencia = CStr("" & row_tipos(0).Item("advertencia") & "")
                            sAdvertencias = sAdvertencias & sAdvertencia
                        End If
                    End If
                End If
            Next
            ' An empty result means no group warning, and MensajeConfirmacionAsistenteNuevoTrabajo
            ' uses that to decide whether to show the "understood" checkbox.
            If sAdvertencias <> "" Then
                sCadena = sCadena & "<br>" & sAdvertencias
            End If
            Return sCadena


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try


    End Function

    ''' <summary>
    ''' Collects each document title's warning as an HTML list item under a "Nota:" heading. A title
    ''' that appears on several rows adds its warning once per row. With no warnings, an empty
    ''' string is returned.
    ''' </summary>
    Public Shared Function ConstruirMensajeAdvertenciasTrabajo(ByVal iIdGrupoTematico As SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos, _
                                                                ByVal sTramite As String, ByVal dTableDocumentos As DataTable, _
                                                                ByVal dsetTipos As DataSet) As String
        Dim sCadena As String = ""
        Dim row As DataRow
        Dim sTipo As String = ""
        Dim sObs As String = ""
        Dim sAdvertencia As String = ""
        Dim sAdvertencias As String = ""
        Dim row_tipos() As DataRow

        Try

            For Each row In dTableDocumentos.Rows
                ' Each row's title is looked up in the Tipos_documentos_titulos table of
                ' dsetTipos, which must already be loaded; GetDatosAsistenteDocumentoNuevo loads
                ' it, together with the thematic group table used above.
                row_tipos = dsetTipos.Tables("Tipos_documentos_titulos").Select("Tipos_documentos_titulos.id_tipo_documento_titulo = " & row.Item("id_tipo_documento_titulo") & " And Not advertencia Is null")
                If row_tipos.GetLength(0) > 0 Then
                    If row_tipos(0).Item("advertencia").ToString.Trim <> "" Then
                        sAdvertencias = sAdvertencias & "<li>" & row_tipos(0).Item("advertencia") & "</li>"
                    End If
                End If
            Next
            If sAdvertencias <> "" Then
                sAdvertencias = " Nota: <br>" & sAdvertencias
                sCadena = sCadena & "<br>" & sAdvertencias
            End If
            Return sCadena


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


    End Function

    Public Shared Function MensajeInicialRequerirEncomendaPrimerDocumentoEnExpedienteNuevoModelo()
        Dim ofrm As Generic.UtilityForms.FormInformacion

        Try
            If TORNERA Then
                ' In TORNERA mode this is shown until the user ticks "do not show again".
                ' The stored attribute "1" then suppresses it. In other modes nothing is shown.
                If SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("MensajeInicialComunicacionEncargoLeido") = "" Then
                    ofrm = New Generic.UtilityForms.FormInformacion("Información", Generic.Resources.ResourcesPool.GetString("TextMensajeAsistentePrimerDocumento"))
                    If TORNERA Then ofrm.ShowCheck = True
                    ofrm.Height = 450
                    ofrm.ShowScrollBar = True
                    ofrm.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                    ofrm.ShowDialog()
                    If TORNERA AndAlso ofrm.NoVolverAMostrar Then SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("MensajeInicialComunicacionEncargoLeido", "1")
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The dialog is disposed on every path, including when TORNERA is off and the form was
            ' never created.
            If Not ofrm Is Nothing Then
                ofrm.Dispose()
                ofrm = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Informational message shown only in TORNERA mode. It offers no option to suppress it and
    ''' reports nothing about how it was closed.
    ''' </summary>
    Public Shared Function MensajeRequerirEncomendaEnExpedienteExistente()
        Dim ofrm As Generic.UtilityForms.FormInformacion

        Try
            If TORNERA Then
                ofrm = New Generic.UtilityForms.FormInformacion("Información", Generic.Resources.ResourcesPool.GetString("TextMensajeAsistenteNoHayEncargoEnExpedienteExistente"))
                ofrm.ShowCheck = False
                ofrm.Height = 350
                ofrm.ShowScrollBar = True
                ofrm.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                ofrm.ShowDialog()
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not ofrm Is Nothing Then
                ofrm.Dispose()
                ofrm = Nothing
            End If
        End Try
    End Function


    Public Shared Function MensajeEncomendaExistenteEnExpediente() As Boolean
        Dim ofrm As Generic.UtilityForms.FormInformacion

        Try
            If TORNERA Then
                ofrm = New Generic.UtilityForms.FormInformacion("Información", Generic.Resources.ResourcesPool.GetString("TextMensajeEncargoExistenteEnExpediente"))
                ofrm.ShowCheck = False
                ofrm.Height = 360
                ofrm.ShowScrollBar = True
                ofrm.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                ofrm.ShowCancel = True
                ' Returns True only when the user confirms with OK in TORNERA mode.
                ' Cancel, or any other mode, gives False.
                If ofrm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    Return True
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not ofrm Is Nothing Then
                ofrm.Dispose()
                ofrm = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Every id between the Coruña and Pontevedra values of DelegacionGalicia, both included, is
    ''' treated as a physical delegation. The query therefore depends on those delegations having
    ''' ids in that numeric range.
    ''' </summary>
    Public Shared Function sQueryIdDelegacionesFisicas() As String
        Dim sbQuery As System.Text.StringBuilder

        Try
            sbQuery = New System.Text.StringBuilder(168)

            'Se obtienen las delegaciones
            sbQuery.Append("SELECT id_entidad_delegacion, codigo_delegacion ")
            sbQuery.Append(" FROM  datos_entidades_colegios_delegaciones ")
            sbQuery.Append(" WHERE ")
            sbQuery.Append(" id_entidad_delegacion >=" & SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.DelegacionGalicia.Coruña & "")
            sbQuery.Append(" And id_entidad_delegacion<= " & SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.DelegacionGalicia.Pontevedra & "")

            Return sbQuery.ToString

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Same inclusive id range, with each delegation's long name taken from the organisms table
    ''' through an inner join.
    ''' </summary>
    Public Shared Function sQueryIdDelegacionesFisicasNombreLargo() As String
        Dim sbQuery As System.Text.StringBuilder

        Try
            sbQuery = New System.Text.StringBuilder(168)
            'Se obtienen las delegaciones con nombre largo para meter en tramitaciones 16/03/2011
            sbQuery.Append("Select id_entidad_delegacion, DATOS_ENTIDADES_Organismos.Nombre ")
            sbQuery.Append("FROM  datos_entidades_colegios_delegaciones INNER JOIN ")
            sbQuery.Append("DATOS_ENTIDADES_Organismos On DATOS_ENTIDADES_Colegios_Delegaciones.Id_Entidad_Delegacion = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            sbQuery.Append(" WHERE ")

            sbQuery.Append(" id_entidad_delegacion >=" & SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.DelegacionGalicia.Coruña & "")
            sbQuery.Append(" And id_entidad_delegacion<= " & SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.DelegacionGalicia.Pontevedra & "")

            Return sbQuery.ToString

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Returns the text of a query for the titles valid on the entry date in the given language.
    ''' Both date comparisons are strict: a title whose Fecha_Inicial equals the entry date is left
    ''' out unless its always-active flag for the current mode is 1. Unlike most methods here, its
    ''' Catch wraps every exception, LogSavedException included, in a new one.
    ''' </summary>
    Public Shared Function dbCmdSelectTitulosDocumentoVigentesSegunFecha(ByVal iIdioma As Integer, ByVal dtFechaEntrada As DateTime) As String
        Dim sbQuery As System.Text.StringBuilder

        Try
            sbQuery = New System.Text.StringBuilder
            sbQuery.Append("Select * ")
            sbQuery.Append("FROM  tipos_documentos_titulos ")
            sbQuery.Append("INNER JOIN tipos_documentos_titulos_Idiomas ")
            sbQuery.Append("On tipos_documentos_titulos.Id_tipo_documento_titulo ")
            sbQuery.Append(" = tipos_documentos_titulos_Idiomas.Id_tipo_documento_titulo ")
            sbQuery.Append(" WHERE id_Idioma = " & iIdioma & " ")
            sbQuery.Append(" And ( ")
            ' The parentheses group the date window and the always-active flag as alternatives,
            ' and only the language condition applies to both.
            sbQuery.Append("(( Fecha_Inicial < " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " )")
            sbQuery.Append(" And( Fecha_Final Is NULL ")
            sbQuery.Append(" Or Fecha_Final > " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " ))")
            ' The always-active flag depends on the mode, so a title can be offered in
            ' TORNERA mode and not in gestión, or the other way round.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                sbQuery.Append(" Or Siempre_Activo_Estudio = 1) ")
            Else
                sbQuery.Append(" Or Siempre_Activo_Gestion = 1) ")
            End If
            sbQuery.Append(" ORDER BY nombre")

            Return sbQuery.ToString

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbQuery = Nothing
        End Try
    End Function

    'De un antiguo proyecto en el que no habia permisos,ni idiomas al hacer esta consulta
    Public Shared Function sQueryTiposGruposDocumentalesDocumentacionIdiomas _
    (ByVal iIdIdioma As Integer) As String
        Dim sbQuery As System.Text.StringBuilder

        Try
            sbQuery = New System.Text.StringBuilder(168)

            sbQuery.Append(" Select tipos_grupos_documentales_documentacion.*,  tipos_grupos_documentales_documentacion_idiomas.* ")
            sbQuery.Append(" from tipos_grupos_documentales_documentacion INNER JOIN tipos_grupos_documentales_documentacion_idiomas ")
            sbQuery.Append(" On tipos_grupos_documentales_documentacion_idiomas.Id_grupo_documental  = tipos_grupos_documentales_documentacion.Id_grupo_documental  ")
            sbQuery.Append(" And tipos_grupos_documentales_documentacion_idiomas.Id_documentacion  = tipos_grupos_documentales_documentacion.Id_documentacion  ")
            sbQuery.Append(" WHERE ")
            sbQuery.Append(" id_idioma >=" & iIdIdioma.ToString)
            Return sbQuery.ToString

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Lists the documentación of the grupos linked to a title, with names in the given language.
    ''' The LEFT JOIN back to the same table supplies the parent's Orden as Orden_Padre, which is
    ''' null when there is no parent row. Only entries without Fecha_Final are returned. The numbers
    ''' are written through the DBCache QueryLiteral helper.
    ''' </summary>
    Public Shared Function sQueryTiposDocumentacionDocumentoCarpetasFinales _
       (ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdIdioma As Integer) As String
        Dim sbQuery As System.Text.StringBuilder

        Try
            sbQuery = New System.Text.StringBuilder


            'Se obtiene el grupo documental para un documento y la documentacion de primer nivel de cada grupo
            'Multi-Idioma
            sbQuery.Append("Select TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion, TIPOS_Documentacion_Idiomas.Nombre, TIPOS_Grupos_Documentales_Documentacion_1.Orden  As Orden_Padre, ")
            sbQuery.Append("TIPOS_Grupos_Documentales_Documentacion.Orden, TIPOS_Grupos_Documentales_Documentacion.Permite_Anexar_Archivos, TIPOS_Documentos_Grupos_Documentales.Id_Grupo_Documental ")
            sbQuery.Append("FROM (TIPOS_Documentos_Grupos_Documentales INNER JOIN (TIPOS_Grupos_Documentales_Documentacion INNER JOIN ")
            sbQuery.Append("TIPOS_Documentacion_Idiomas On TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion = TIPOS_Documentacion_Idiomas.Id_Documentacion) ")
            sbQuery.Append("On TIPOS_Documentos_Grupos_Documentales.Id_Grupo_Documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental) LEFT JOIN ")
            sbQuery.Append("TIPOS_Grupos_Documentales_Documentacion As TIPOS_Grupos_Documentales_Documentacion_1 ")
            sbQuery.Append("On (TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental = TIPOS_Grupos_Documentales_Documentacion_1.Id_Grupo_Documental) And ")
            sbQuery.Append("(TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion_Padre = TIPOS_Grupos_Documentales_Documentacion_1.Id_Documentacion) ")
            'Filtra por los parámetros suministrados
            'Multi-Idioma 
            sbQuery.Append("WHERE (((TIPOS_Documentos_Grupos_Documentales.Id_Tipo_Documento) = " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(iIdTipoDocumentoTitulo))
            sbQuery.Append(") And ((TIPOS_Documentacion_Idiomas.Id_Idioma) = " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(iIdIdioma) & ") And ((TIPOS_Grupos_Documentales_Documentacion.Fecha_Final) Is Null))")


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
        ' Return comes after the Try block. Any failure has already been rethrown as a
        ' LogSavedException, so this line runs only when the text was built completely.
        Return sbQuery.ToString

    End Function

    ''' <summary>
    ''' Returns the text of a query for the work uses valid on the given date in the current
    ''' language, ordered by Orden. Both ends of the window are inclusive, so a use starting or
    ''' ending on that exact date is included. A use with a null Fecha_Fin_Aplicacion fails the SQL
    ''' comparison and is left out.
    ''' </summary>
    Public Shared Function sQueryTiposUsos(ByVal dtFechaEntradaTraballo As DateTime) As String
        Dim sbQuery As System.Text.StringBuilder

        Try
            sbQuery = New System.Text.StringBuilder

            sbQuery.Append("Select Tipos_Trabajos_Usos.*,Tipos_Trabajos_Usos_idiomas.ID As ID, Nombre ")
            sbQuery.Append("FROM  Tipos_Trabajos_Usos ")
            sbQuery.Append("INNER JOIN  Tipos_Trabajos_Usos_Idiomas On  Tipos_Trabajos_Usos.Id_Tipo_trabajo_Uso = Tipos_Trabajos_Usos_idiomas.Id_Tipo_trabajo_Uso ")
            sbQuery.Append("WHERE Tipos_Trabajos_Usos_Idiomas.Id_Idioma = " & Generic.Resources.ResourcesPool.ActualLanguage)
            sbQuery.Append(" AND Fecha_Inicio_Aplicacion<=" & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntradaTraballo) & " and Fecha_Fin_Aplicacion>=" & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntradaTraballo) & "")
            sbQuery.Append(" ORDER BY Orden ")

            Return sbQuery.ToString

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Creates the Trabajos_Superficies_Supervision_Tecnica table in DBCentral. The empty Catch
    ''' ignores every failure, such as the table already existing, so repeated calls raise nothing.
    ''' </summary>
    Private Shared Sub CreaTablaTrabajosSuperficies()
        Dim oCmd As System.Data.IDbCommand
        Dim sQuery As String
        Dim dSet As DataSet

        Try
            sQuery = " CREATE TABLE Trabajos_Superficies_Supervision_Tecnica (Id_Superficie Long Not NULL , Id_Expediente Long Not null  , Id_Documento  Byte Not null  , Id_Fila_Transformacion  Byte Not null  , Id_Tipo_Planta  Byte Not null  , Nivel varchar (50)   null  ,Numero_Plantas Long Not null  ,Edificacion Byte  null  ,Mayor_Estructura Byte  null  ,Mayor_Envolvente Byte  null  ,Mayor_Reforma_Interior Byte  null  ,Instalaciones Byte  null  ,Acabados Byte  null  ,Id_Uso Byte  null  ,Superficie Double Not null   ,Fecha_Eliminacion DateTime NULL  ,Ultima_Modificacion_Fecha DateTime   ,Ultima_Modificacion_Usuario varchar(50)   , PRIMARY KEY (Id_Superficie)) "

            oCmd = Generic.Databases.Database.Item("DBCentral").NewCommand()
            oCmd.CommandText = sQuery
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(oCmd)
        Catch
        Finally
            oCmd = Nothing
        End Try
    End Sub


End Class

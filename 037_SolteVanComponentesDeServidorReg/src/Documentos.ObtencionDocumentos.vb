' Builds the lists and warning texts used when creating or modifying documents of a file
' (expediente): which document types a thematic group and phase allow to be created, which
' existing documents can be modified, and the HTML warning shown when a new document would overlap
' an existing one. Type catalogues are loaded into DataSets through TablasTipos.DameTabla and
' filtered in memory with DataTable.Select. A file's own documents and those of its antecedent
' file come from the DBCentral database through dbCmdSelectExpediente and dbCmdSelectDocumentos.
' GetDocumentosModificablesExpediente chains GetDocumentosExpediente,
' GetDocumentosFiltradoRelacion and its DataRow-array overload. Each method writes unexpected
' exceptions to the log once and rethrows them as LogSavedException, passing already-logged ones
' through unchanged.
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Utilidades
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.WorkFlow
Imports Generic.Resources
Imports System.Data.OleDb
Imports ZipForge
Imports Generic.Reports
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Utilidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Web
Imports System.Security.Cryptography
Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Metodos Públicos"

#Region "Funciones de obtención de Documentos"

#Region "Publicos"

#End Region

#Region "propios"

    ''' <summary>
    ''' Returns the HTML warning shown when a document of the chosen kind already exists. The choice
    ''' has two levels. First, iTipoRelacion picks the situation: Redactar, VisadoContenido or
    ''' RetencionSubsanacion. Then iNivelConcurrencia picks the wording: -1 gives text that names
    ''' the document type, and any other level names sDescripcionNivelConcurrencia and sNombreRama
    ''' instead. iIdioma = 1 gives Spanish text, and any other value gives Galician. Every variant
    ''' ends by asking the user to confirm if they still want to generate the document.
    ''' </summary>
    Private Function GetTextoMensajeNivelConcurrencia(ByVal iTipoRelacion As ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones, ByVal iIdTipoRama As ComponentesDeServidor.Constantes.TiposRamas, ByVal sDescripcionNivelConcurrencia As String, ByVal iNivelConcurrencia As Integer, ByVal sNombreRama As String, ByVal sNombreTipoDocumento As String, ByVal iIdioma As Integer) As String
        ' Stays empty unless one of the three handled relation types matches, so any other
        ' relation type returns "".
        Dim sMensaje As String = ""
        Try
            Select Case iTipoRelacion
                Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.Redactar
                    ' -1 is the level that GetDocumentosGrupoTematicoSeleccionado stores for
                    ' documents with no branch (Id_Tipo_Rama null), so those documents get the
                    ' wording that names only the document type.
                    Select Case iNivelConcurrencia
                        Case -1 '//No es necesario sentencia específica de la rama
                            Select Case iIdioma
                                Case 1
                                    ' The text is an HTML fragment, with bold tags around names
                                    ' and </BR> line breaks, so the caller has to render the
                                    ' result as markup rather than as plain text.
                                    sMensaje = "En el expediente ya se ha generado un " & "<b>" & sNombreTipoDocumento & "</b>.</BR>"
                                    sMensaje += "Si desea modificar su contenido, debe hacerlo sobre el propio documento, y no "
                                    sMensaje += "incorporándolas a uno nuevo. Para ello, desde la pantalla de estructura documental del "
                                    sMensaje += "expediente, puede añadir nuevos archivos o eliminar archivos existentes.</BR>"
                                    sMensaje += "No obstante, en caso de que desee generar igualmente el documento seleccionado, confírmelo a continuación."
                                Case Else
                                    sMensaje = "No expediente xa se xerou un " & "<b>" & sNombreTipoDocumento & "</b>.</BR>"
                                    sMensaje += "Se desexa modificar o seu contido, debe facelo sobre o propio documento, e non "
                                    sMensaje += "incorporándoas a un novo. Para iso, dende a pantalla de estrutura documental do "
                                    sMensaje += "expediente, pode engadir novos arquivos ou eliminar arquivos existentes.</BR>"
                                    sMensaje += "Non obstante, no caso de que desexe xerar igualmente o documento seleccionado, confírmeo a continuación."
                            End Select
                        Case Else '//Si es necesario sentencia específica de la rama
                            Select Case iIdioma
                                Case 1
                                    ' For a concrete level the first sentence names the level and
                                    ' the branch instead of the type. Example: description X and
                                    ' branch Y give "...correspondiente a <b>X</b> de obras de
                                    ' <b>Y</b> en trámite.</BR>".
                                    sMensaje = "En el expediente ya se ha generado un documento correspondiente a " & "<b>" & sDescripcionNivelConcurrencia
                                    sMensaje = sMensaje & "</b> de obras de <b>" & sNombreRama & "</b> en trámite.</BR>"
                                    sMensaje += "Si desea modificar su contenido, debe hacerlo sobre el propio documento, y no "
                                    sMensaje += "incorporándolas a uno nuevo. Para ello, desde la pantalla de estructura documental del "
                                    sMensaje += "expediente, puede añadir nuevos archivos o eliminar archivos existentes.</BR>"
                                    sMensaje += "No obstante, en caso de que desee generar igualmente el documento seleccionado, confírmelo a continuación."
                                Case Else
                                    sMensaje = "No expediente xa se xerou un documento correspondente a " & "<b>" & sDescripcionNivelConcurrencia
                                    sMensaje = sMensaje & "</b> de obras de <b>" & sNombreRama & "</b> en trámite.</BR>"
                                    sMensaje += "Se desexa modificar o seu contido, debe facelo sobre o propio documento, e non "
                                    sMensaje += "incorporándoas a un novo. Para iso, dende a pantalla de estrutura documental do "
                                    sMensaje += "expediente, pode engadir novos arquivos ou eliminar arquivos existentes.</BR>"
                                    sMensaje += "Non obstante, no caso de que desexe xerar igualmente o documento seleccionado, confírmeo a continuación."
                            End Select

                    End Select
                ' The same two-level structure, for a document already in process. Here the text
                ' tells the user to request that the document be held before editing its content,
                ' and then to edit it from the document structure screen.
                Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.VisadoContenido
                    Select Case iNivelConcurrencia
                        Case -1 '//No es necesario sentencia específica de la rama
                            Select Case iIdioma
                                Case 1
                                    sMensaje = "En el expediente ya existe un " & "<b>" & sNombreTipoDocumento & "</b>" & " en trámite.</BR>"
                                    sMensaje += "Las modificaciones sobre el contenido de un documento en trámite deben efectuarse sobre el "
                                    sMensaje += "contenido de dicho documento, y no incorporándolas a un documento nuevo. Para poder "
                                    sMensaje += "acceder al contenido de un documento en trámite, debe solicitar su retención al Servicio de "
                                    sMensaje += "Visado. Puede efectuar dicha solicitud a través del panel de servicios del portal corporativo, "
                                    sMensaje += "desde la sección de visado, realizar consultas técnicas y de tramitación, consultas sobre expedientes, "
                                    sMensaje += "consignando en el apartado correspondiente el número de expediente y documento que desea modificar.</BR>"
                                    sMensaje += "A continuación, desde la pantalla de estructura documental, puede añadir nuevos archivos o eliminar archivos existentes.</BR>"
                                    sMensaje += "No obstante, en caso de que desee generar igualmente el documento seleccionado, confírmelo a continuación."
                                Case Else
                                    sMensaje = "No expediente xa existe un " & "<b>" & sNombreTipoDocumento & "</b>" & " en trámite.</BR>"
                                    sMensaje += "As modificacións sobre o contido dun documento en trámite deben efectuarse sobre o "
                                    sMensaje += "contido de dito documento, e non incorporándoas a un documento novo. Para poder "
                                    sMensaje += "acceder ao contido dun documento en trámite, debe solicitar a súa retención ao Servicio de "
                                    sMensaje += "Visado. Pode efectuar dita solicitude a través do panel de servicios do portal corporativo, "
                                    sMensaje += "dende a sección de visado, realizar consultas técnicas e de tramitación, consultas sobre expedientes, "
                                    sMensaje += "consignando no apartado correspondente o número de expediente e documento que desexa modificar.</BR>"
                                    sMensaje += "A continuación, dende a pantalla de estrutura documental, puede engadir novos arquivos ou eliminar arquivos existentes.</BR>"
                                    sMensaje += "Non obstante, no caso de que desexe xerar igualmente o documento seleccionado, confírmeo a continuación."
                            End Select

                        Case Else '//Si es necesario sentencia específica de la rama
                            Select Case iIdioma
                                Case 1
                                    sMensaje = "En el expediente ya existe documentación correspondiente a " & "<b>" & sDescripcionNivelConcurrencia
                                    sMensaje = sMensaje & "</b> de obras de <b>" & sNombreRama & "</b> en trámite.</BR>"
                                    sMensaje += "Las modificaciones sobre el contenido de un documento en trámite deben efectuarse sobre el "
                                    sMensaje += "contenido de dicho documento, y no incorporándolas a un documento nuevo. Para poder "
                                    sMensaje += "acceder al contenido de un documento en trámite, debe solicitar su retención al Servicio de "
                                    sMensaje += "Visado. Puede efectuar dicha solicitud a través del panel de servicios del portal corporativo, "
                                    ' Only the branch-specific variants of this case embed a
                                    ' hyperlink, which opens in a new window because of target
                                    ' _blank. The -1 variants give the same directions as plain
                                    ' text.
                                    sMensaje += "desde la sección de <a href='https://www.portal.example/profesion/atenciontelematica/default.aspx?tipoconsulta=visado' target='_blank'>visado, realizar consultas técnicas y de tramitación, consultas sobre expedientes</a>, "
                                    sMensaje += "consignando en el apartado correspondiente el número de expediente y documento que desea modificar.</BR>"
                                    sMensaje += "A continuación, desde la pantalla de estructura documental, puede añadir nuevos archivos o eliminar archivos existentes.</BR>"
                                    sMensaje += "No obstante, en caso de que desee generar igualmente el documento seleccionado, confírmelo a continuación."
                                Case Else
                                    sMensaje = "No expediente xa existe documentación correspondente a " & "<b>" & sDescripcionNivelConcurrencia
                                    sMensaje = sMensaje & "</b> de obras de <b>" & sNombreRama & "</b> en trámite.</BR>"
                                    sMensaje += "As modificacións sobre o contido dun documento en trámite deben efectuarse sobre o "
                                    sMensaje += "contido de dito documento, e non incorporándoas a un documento novo. Para poder "
                                    sMensaje += "acceder ao contido dun documento en trámite, debe solicitar a súa retención ao Servicio de "
                                    sMensaje += "Visado. Pode efectuar dita solicitude a través do panel de servicios do portal corporativo, "
                                    sMensaje += "dende a sección de <a href='https://www.portal.example/profesion/atenciontelematica/default.aspx?tipoconsulta=visado' target='_blank'>visado, realizar consultas técnicas e de tramitación, consultas sobre expedientes</a>, "
                                    sMensaje += "consignando no apartado correspondente o número de expediente e documento que desexa modificar.</BR>"
                                    sMensaje += "A continuación, dende a pantalla de estrutura documental, puede engadir novos arquivos ou eliminar arquivos existentes.</BR>"
                                    sMensaje += "Non obstante, no caso de que desexe xerar igualmente o documento seleccionado, confírmeo a continuación."
                            End Select
                    End Select
                ' This case covers a document that is currently held. The -1 wording says the
                ' document is held, while the branch-specific wording reuses the "en trámite"
                ' phrasing of the other cases.
                Case ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.RetencionSubsanacion
                    Select Case iNivelConcurrencia
                        Case -1 '//No es necesario sentencia específica de la rama
                            Select Case iIdioma
                                Case 1
                                    sMensaje = "En el expediente ya existe un " & "<b>" & sNombreTipoDocumento & "</b>, que se encuentra actualmente retenido.</BR>"
                                    sMensaje += "Las subsanaciones de un documento retenido deben efectuarse sobre el contenido de dicho "
                                    sMensaje += "documento, y no incorporándolas a un documento nuevo. Para ello, desde la pantalla de "
                                    sMensaje += "estructura documental, puede añadir nuevos archivos o eliminar archivos existentes.</BR>"
                                    sMensaje += "No obstante, en caso de que desee generar igualmente el documento seleccionado, confírmelo a continuación."
                                Case Else
                                    sMensaje = "No expediente xa existe un " & "<b>" & sNombreTipoDocumento & "</b>, que se atopa actualmente retido.</BR>"
                                    sMensaje += "As subsanacións dun documento retido deben efectuarse sobre o contido de dito "
                                    sMensaje += "documento, e non incorporándoas a un documento novo. Para iso, dende a pantalla de "
                                    sMensaje += "estrutura documental, pode engadir novos arquivos ou eliminar arquivos existentes.</BR>"
                                    sMensaje += "Non obstante, no caso de que desexe xerar igualmente o documento seleccionado, confírmeo a continuación."
                            End Select
                        Case Else '//Si es necesario sentencia específica de la rama
                            Select Case iIdioma
                                Case 1
                                    sMensaje = "En el expediente ya existe documentación correspondiente a " & "<b>" & sDescripcionNivelConcurrencia
                                    sMensaje = sMensaje & "</b> de obras de <b>" & sNombreRama & "</b> en trámite.</BR>"
                                    sMensaje += "Las subsanaciones de un documento retenido deben efectuarse sobre el contenido de dicho "
                                    sMensaje += "documento, y no incorporándolas a un documento nuevo. Para ello, desde la pantalla de "
                                    sMensaje += "estructura documental, puede añadir nuevos archivos o eliminar archivos existentes.</BR>"
                                    sMensaje += "No obstante, en caso de que desee generar igualmente el documento seleccionado, confírmelo a continuación."
                                Case Else
                                    sMensaje = "No expediente xa se xerou un documento correspondente a " & "<b>" & sDescripcionNivelConcurrencia
                                    sMensaje = sMensaje & "</b> de obras de <b>" & sNombreRama & "</b> en trámite.</BR>"
                                    sMensaje += "As subsanacións dun documento retido deben efectuarse sobre o contido de dito "
                                    sMensaje += "documento, e non incorporándoas a un documento novo. Para iso, dende a pantalla de "
                                    sMensaje += "estrutura documental, pode engadir novos arquivos ou eliminar arquivos existentes.</BR>"
                                    sMensaje += "Non obstante, no caso de que desexe xerar igualmente o documento seleccionado, confírmeo a continuación."
                            End Select
                    End Select
            End Select
            Return sMensaje
        Catch lsEx As LogSavedException
            ' An exception that was already logged is rethrown unchanged, so it is not written to
            ' the log twice.
            Throw lsEx
        Catch ex As Exception
            ' Any other exception is written to the log file first and then replaced by a new
            ' LogSavedException. Callers therefore only ever see that type, and the original
            ' details stay in the log.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct Id_Tipo_Documento_Titulo values that the creation wizard may offer for
    ''' a thematic group, phase and optional subphase, in catalogue Orden sequence. Types that have
    ''' a web procedure URL are left out of the result and added to
    ''' oIdsTiposDocumentosOtrosTramitesWeb, so the caller can warn the user about them.
    ''' oIdsTiposDocumentosTodos receives every active type either way. Each list is filled only
    ''' when the caller passes a non-Nothing instance.
    ''' </summary>
    Public Function GetTiposDocumentosCreables(ByVal iIdExpediente As Integer, _
                                     ByVal iIdGrupoTematico As Integer, _
                                     ByVal iIdFase As Integer, _
                                     ByVal iIdioma As Integer, _
                                     ByVal sSubfase As String, _
                                     Optional ByRef oIdsTiposDocumentosOtrosTramitesWeb As ArrayList = Nothing, _
                                     Optional ByRef oIdsTiposDocumentosTodos As ArrayList = Nothing) As ArrayList
        Try
            ' Both catalogues are loaded into the same DataSet, so the loop can check each
            ' relation row against the title table.
            Dim dSetTiposDocumentosNuevos As DataSet = New DataSet
            Dim oTablas As TablasTipos = New TablasTipos

            oTablas.DameTabla(dSetTiposDocumentosNuevos, "Tipos_Wizard_Documentos_Grupos_Tematicos")
            oTablas.DameTabla(dSetTiposDocumentosNuevos, "Tipos_Documentos_Titulos")

            ''/// Copiamos la tabla de relación entre tipos de documentos y grupos temáticos
            Dim dTableTiposDocumentosGruposTematicos As DataTable = dSetTiposDocumentosNuevos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Copy

            ' A missing or empty relation table returns Nothing rather than an empty list, so
            ' callers must test for Nothing before using the result.
            If Not dTableTiposDocumentosGruposTematicos Is Nothing AndAlso dTableTiposDocumentosGruposTematicos.Rows.Count > 0 Then
                Dim iIDTiposDocumentosAInsertar As New ArrayList
                ' Only relation rows with no end date count. Example: group 3, phase 2 and no
                ' subphase give "Id_Tipo_Grupo_Tematico = 3 AND Id_Tipo_Fase = 2 AND Fecha_Final
                ' is null AND subgrupo_guia is null".
                Dim sFiltroBusquedaDocumentos As String = "Id_Tipo_Grupo_Tematico = " & iIdGrupoTematico & " AND Id_Tipo_Fase = " & iIdFase & " AND Fecha_Final is null"
                ' An empty subphase selects rows that are not tied to any subphase; it does not
                ' select rows of every subphase. A non-empty value restricts the search to that
                ' exact subgrupo_guia text.
                If sSubfase = "" Then
                    sFiltroBusquedaDocumentos = sFiltroBusquedaDocumentos & " AND subgrupo_guia is null"
                Else
                    '//Filtramos la búsqueda por una subfase específica
                    sFiltroBusquedaDocumentos = sFiltroBusquedaDocumentos & " AND subgrupo_guia = '" & sSubfase & "'"
                End If

                ' Rows are visited in Orden order, so the first occurrence of a type fixes its
                ' position in the returned list.
                For Each drwTipoDocumento As DataRow In dTableTiposDocumentosGruposTematicos.Select(sFiltroBusquedaDocumentos, "Orden")
                    '### Para evitar que se puedan crear documentos que se suben a tramitación web desde el gestor documental, 
                    '### no los cargamos en el wizard de creación de documentos (Mientras esto siga siendo así)
                    If dSetTiposDocumentosNuevos.Tables("Tipos_Documentos_Titulos").Select("Fecha_Final is null AND Id_Tipo_Documento_Titulo = " & drwTipoDocumento("Id_Tipo_Documento_Titulo")).Length > 0 Then

                        ' A null Url_tramite_Web marks a type that this wizard creates. Types that
                        ' have a URL go to the web-procedure list instead of the result.
                        If dSetTiposDocumentosNuevos.Tables("Tipos_Documentos_Titulos").Select("Url_tramite_Web IS NULL AND Id_Tipo_Documento_Titulo = " & drwTipoDocumento("Id_Tipo_Documento_Titulo")).Length > 0 Then
                            ' The Contains check keeps each type once, even when several relation
                            ' rows name the same type.
                            If Not iIDTiposDocumentosAInsertar.Contains(drwTipoDocumento("Id_Tipo_Documento_Titulo")) Then iIDTiposDocumentosAInsertar.Add(drwTipoDocumento("Id_Tipo_Documento_Titulo"))
                        Else
                            'Si no lo metemos en el array de los que se meterán, lo metemos en la colección de los que no y avisaremos al usuario después:
                            If Not IsNothing(oIdsTiposDocumentosOtrosTramitesWeb) AndAlso Not oIdsTiposDocumentosOtrosTramitesWeb.Contains(drwTipoDocumento("Id_Tipo_Documento_Titulo")) Then
                                oIdsTiposDocumentosOtrosTramitesWeb.Add(drwTipoDocumento("Id_Tipo_Documento_Titulo"))
                            End If
                        End If
                        'Todos los tipos documentos que se habrían cargado normalmente en el proceso de creación aunque no estén habilitados en el gestor para esta subfase:
                        If Not IsNothing(oIdsTiposDocumentosTodos) AndAlso Not oIdsTiposDocumentosTodos.Contains(drwTipoDocumento("Id_Tipo_Documento_Titulo")) Then
                            oIdsTiposDocumentosTodos.Add(drwTipoDocumento("Id_Tipo_Documento_Titulo"))
                        End If
                    End If
                Next

                Return iIDTiposDocumentosAInsertar
            Else
                Return Nothing

            End If
        Catch lsEx As LogSavedException
            Throw lsEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    Public Function GetDocumentosModificablesExpediente(ByVal iIdExpediente As Integer, _
                       ByVal iIdGrupoTematico As Integer, _
                       ByVal iIdFase As Integer, _
                       ByVal iIdioma As Integer) As DataSet
        ' The catalogue is loaded here, and GetDocumentosExpediente then matches the file's
        ' documents against it. GetDocumentosFiltradoRelacion keeps the documents allowed for
        ' VisadoSubsanacion with level -1, and the DataRow-array overload turns the surviving rows
        ' into a one-table DataSet.
        Try
            '// Dataset donde cargaremos las tablas de tipos: tipos de documentos intervinientes en el grupo temático especificado
            Dim dSetTiposDocumentosIntervinientes As DataSet = New DataSet
            Dim oTablas As TablasTipos = New TablasTipos

            ' Only the relation catalogue is needed, because GetDocumentosExpediente reads it from
            ' this DataSet by table name.
            oTablas.DameTabla(dSetTiposDocumentosIntervinientes, "Tipos_Wizard_Documentos_Grupos_Tematicos")

            ''/// En tabla de grupos temáticos, obtenemos los documentos del expediente afectados por el grupo temático indicado
            Dim dTableTiposDocumentosGruposTematicos As DataTable = GetDocumentosExpediente(iIdExpediente, iIdGrupoTematico, iIdFase, dSetTiposDocumentosIntervinientes, iIdioma)

            ''/// Filtramos los documentos obtenidos del grupo temático por aquellos que pueden ser clasificados
            Dim dRowFiltroTiposDocumentosGruposTematicos As DataRow() = GetDocumentosFiltradoRelacion(dTableTiposDocumentosGruposTematicos, ComponentesDeServidor.Constantes.tiposRestriccionesRelaciones.VisadoSubsanacion, -1)

            ''/// Obtenemos los distintos documentos marcando en su titulo el ultimo para indicarselo al usuario
            Return GetDocumentosModificablesExpediente(dRowFiltroTiposDocumentosGruposTematicos)
        Catch lsEx As LogSavedException
            Throw lsEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try


    End Function

    ''' <summary>
    ''' Copies the given document rows into a new table that holds only Titulo,
    ''' Id_Objeto_Unico_Workflow, NivelConcurrencia and Fecha_Visado, so the returned DataSet does
    ''' not depend on the source tables. When more than one row is given, each title gets its
    ''' approval date appended, so the user can tell the documents apart. Nothing or an empty array
    ''' returns Nothing instead of an empty DataSet.
    ''' </summary>
    Public Function GetDocumentosModificablesExpediente(ByVal dRowDocumentosVisados As DataRow()) As DataSet
        Dim dSetDocumentosNuevos As DataSet
        Dim dTableDocumentosNuevos, dTableDocumentosResultado As DataTable
        Dim dRowNuevoDocumento As DataRow
        Dim dRowNuevoDocumentoRepetido As DataRow
        Dim dFechaVisado As DateTime
        Dim dRowDocumentosNoRepetidos As ArrayList

        Try

            ''/// Creamos una tabla la cual alojara las distintas filas de documentos divididos y con el titulo extrapolado

            If Not dRowDocumentosVisados Is Nothing AndAlso dRowDocumentosVisados.Length > 0 Then

                ''/// Creamos la tabla nueva con los datos de los documentos visados
                dTableDocumentosNuevos = New DataTable
                ' Columns added without a type are String. Only Fecha_Visado is typed as DateTime,
                ' so it can be read back as a date below.
                dTableDocumentosNuevos.Columns.Add("Titulo")
                dTableDocumentosNuevos.Columns.Add("Id_Objeto_Unico_Workflow")
                dTableDocumentosNuevos.Columns.Add("NivelConcurrencia")
                dTableDocumentosNuevos.Columns.Add("Fecha_Visado", Type.GetType("System.DateTime"))
                ' Rows are copied field by field, which requires every source row to have these
                ' four columns. The order of the input array is kept.
                For Each dRowDocumentoVisado As DataRow In dRowDocumentosVisados
                    dRowNuevoDocumento = dTableDocumentosNuevos.NewRow
                    dRowNuevoDocumento("Titulo") = dRowDocumentoVisado("Titulo")
                    dRowNuevoDocumento("Id_Objeto_Unico_Workflow") = dRowDocumentoVisado("Id_Objeto_Unico_Workflow")
                    dRowNuevoDocumento("NivelConcurrencia") = dRowDocumentoVisado("NivelConcurrencia")
                    dRowNuevoDocumento("Fecha_Visado") = dRowDocumentoVisado("Fecha_Visado")

                    dTableDocumentosNuevos.Rows.Add(dRowNuevoDocumento)
                Next
                ' The result is a copy of the table just built, so the DataSet returned below owns
                ' its own table.
                dTableDocumentosResultado = dTableDocumentosNuevos.Copy

                ''/// Si existe más de un documento, añadimos a cada título su fecha de visado.
                If dTableDocumentosResultado.Rows.Count > 1 Then
                    For Each dRowNuevoDocumento In dTableDocumentosResultado.Rows
                        ' Fecha_Visado is converted to DateTime here, so every row that reaches
                        ' this loop needs an approval date.
                        dFechaVisado = dRowNuevoDocumento("Fecha_Visado")
                        dRowNuevoDocumento("Titulo") = dRowNuevoDocumento("Titulo") & " - " & dFechaVisado.ToShortDateString
                    Next
                End If

            End If

            ''/// Si no tenemos una tabla con resultados, el dataset devuelto sera nothing
            If Not dTableDocumentosResultado Is Nothing Then
                ' This is reached only with non-empty input; in every other case the unassigned
                ' DataSet variable is returned as Nothing.
                dSetDocumentosNuevos = New DataSet
                dSetDocumentosNuevos.Tables.Add(dTableDocumentosResultado)
            End If
            Return dSetDocumentosNuevos

        Catch lsEx As LogSavedException
            Throw lsEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Returns the documents of a file and of its antecedent file whose type belongs to the
    ''' thematic group. The result can be narrowed to the given phase (bMismaFase), to documents
    ''' that have an approval date (bSoloVisados), or to documents that have none (bSoloNoVisados).
    ''' If both flags are True, bSoloVisados wins. Each returned row carries a NivelConcurrencia
    ''' value computed for that document. The method returns Nothing when the group has no catalogue
    ''' rows.
    ''' </summary>
    Public Function GetDocumentosGrupoTematicoSeleccionado(ByVal iIdExpediente As Integer, _
                                     ByVal iIdGrupoTematico As Integer, _
                                     ByVal iIdFase As Integer, _
                                     ByVal bSoloVisados As Boolean, _
                                     ByVal bSoloNoVisados As Boolean, _
                                     ByVal bMismaFase As Boolean, _
                                     ByVal iIdioma As Integer) As DataRow()
        Try
            Dim cmdConsulta As IDbCommand
            Dim dSetTiposNuevos, dSetDatosExpediente As DataSet
            Dim oTablas As TablasTipos
            Dim stIdTiposDocumentos As String = "("
            Dim aDRowTiposDocumentosFiltrado() As DataRow = Nothing
            Dim dRowNuevoTipo As DataRow
            Dim TablaDocumentos As DataTable
            Dim sTextoRepercusionDocumentos As String = ""
            Dim sWhere As String = ""
            Dim iIdExpedienteAntecedente As Integer


            '// Dataset donde cargaremos las tablas extraídas del grupos temáticos
            dSetTiposNuevos = New DataSet

            oTablas = New TablasTipos
            oTablas.DameTabla(dSetTiposNuevos, "Tipos_Wizard_Documentos_Grupos_Tematicos")

            ' Without bMismaFase the phase is ignored, and the types of every phase of the group
            ' count.
            sWhere = "Id_Tipo_Grupo_Tematico = " & iIdGrupoTematico
            If bMismaFase = True Then
                sWhere = sWhere & " AND Id_Tipo_Fase = " & iIdFase
            End If

            Dim aDrowTiposDocumentosGrupoTematico As DataRow() = dSetTiposNuevos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sWhere)

            If Not aDrowTiposDocumentosGrupoTematico Is Nothing AndAlso aDrowTiposDocumentosGrupoTematico.Length > 0 Then

                ' Builds an IN list from the type ids. Example: ids 5, 7 and 5 give "(5,7,5,", and
                ' cutting at the last comma yields "(5,7,5)". Repeated ids do no harm inside IN.
                ' The Length > 0 guard above ensures there is at least one comma to cut at.
                For Each dRowNuevoTipo In aDrowTiposDocumentosGrupoTematico
                    stIdTiposDocumentos = stIdTiposDocumentos & dRowNuevoTipo("Id_Tipo_Documento_Titulo") & ","
                Next
                stIdTiposDocumentos = stIdTiposDocumentos.Substring(0, stIdTiposDocumentos.LastIndexOf(",")) & ")"

                dSetDatosExpediente = New DataSet

                ' The file row is read first to learn its antecedent. Rows(0) assumes the query
                ' returns that file.
                cmdConsulta = dbCmdSelectExpediente(iIdExpediente)
                Database.Item("DBCentral").GetDataSetFromQuery(cmdConsulta, dSetDatosExpediente, "Expediente")

                ' The antecedent is stored as a code. A non-empty code is turned into an id by
                ' Expediente.GetIdExpedienteCodigo, while a null or empty one leaves the id at 0.
                If Not dSetDatosExpediente.Tables("Expediente").Rows(0)("Antecedente") Is System.DBNull.Value AndAlso Not dSetDatosExpediente.Tables("Expediente").Rows(0)("Antecedente") = "" Then
                    Dim oExpdiente As New Expediente
                    iIdExpedienteAntecedente = oExpdiente.GetIdExpedienteCodigo(dSetDatosExpediente.Tables("Expediente").Rows(0)("Antecedente"))
                Else
                    iIdExpedienteAntecedente = 0
                End If

                cmdConsulta = dbCmdSelectDocumentos(iIdExpediente)
                Database.Item("DBCentral").GetDataSetFromQuery(cmdConsulta, dSetDatosExpediente, "Documentos_Expediente")

                ' Antecedent documents are queried even when the id is 0. They go into a separate
                ' table so they can be appended to the file's own documents below.
                cmdConsulta = dbCmdSelectDocumentos(iIdExpedienteAntecedente)
                Database.Item("DBCentral").GetDataSetFromQuery(cmdConsulta, dSetDatosExpediente, "Documentos_Expediente_Antecedente")

                If Not dSetDatosExpediente.Tables("Documentos_Expediente") Is Nothing Then
                    ' The file's documents are copied, so appending antecedent rows and adding a
                    ' column does not alter the loaded table.
                    TablaDocumentos = dSetDatosExpediente.Tables("Documentos_Expediente").Copy

                    If Not dSetDatosExpediente.Tables("Documentos_Expediente_Antecedente") Is Nothing Then
                        For Each dRowNuevoTipo In dSetDatosExpediente.Tables("Documentos_Expediente_Antecedente").Rows
                            ' Appending by ItemArray relies on both tables coming from
                            ' dbCmdSelectDocumentos and therefore having the same column order.
                            TablaDocumentos.Rows.Add(dRowNuevoTipo.ItemArray)
                        Next
                    End If
                    ' The column is added after the merge, so antecedent rows get a level too.
                    ' Because it has no type, the values are stored as strings.
                    TablaDocumentos.Columns.Add("NivelConcurrencia")
                    For Each drwDocumento As DataRow In TablaDocumentos.Rows
                        ' A document with a branch gets its level from GetNivelConcurrencia, based
                        ' on its type, branch and language. A document with no branch gets -1, the
                        ' value GetTextoMensajeNivelConcurrencia treats as needing no
                        ' branch-specific wording.
                        If Not drwDocumento("Id_Tipo_Rama") Is System.DBNull.Value Then
                            drwDocumento("NivelConcurrencia") = GetNivelConcurrencia(drwDocumento("Id_Tipo_Documento_Titulo"), sTextoRepercusionDocumentos, drwDocumento("Id_Tipo_Rama"), iIdioma)
                        Else
                            drwDocumento("NivelConcurrencia") = -1
                        End If
                    Next

                    sWhere = ""
                    ' The approval filter is put in front of the type filter with AND. Example:
                    ' bSoloNoVisados with the list (5,7) gives "Fecha_Visado IS NULL AND
                    ' Id_Tipo_Documento_Titulo IN (5,7)".
                    If bSoloVisados = True Then
                        sWhere = sWhere & "Fecha_Visado NOT IS NULL" & " AND "
                    ElseIf bSoloNoVisados = True Then
                        sWhere = sWhere & "Fecha_Visado IS NULL" & " AND "
                    End If

                    sWhere = sWhere & "Id_Tipo_Documento_Titulo IN " & stIdTiposDocumentos
                    ' Select returns an empty array, not Nothing, when no document matches.
                    ' Nothing comes only from the earlier guards.
                    aDRowTiposDocumentosFiltrado = TablaDocumentos.Select(sWhere)
                End If
            End If
            Return aDRowTiposDocumentosFiltrado

        Catch lsEx As LogSavedException
            Throw lsEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Returns the file's own and antecedent documents whose type and branch pair appears in the
    ''' relation catalogue for the thematic group, and for the phase unless iIdFase is -1. Each row
    ''' is given NivelConcurrencia and DescripcionNivelConcurrencia. dSetTipos must already hold
    ''' Tipos_Wizard_Documentos_Grupos_Tematicos. The method returns Nothing when the catalogue has
    ''' no rows for that group and phase.
    ''' </summary>
    Public Function GetDocumentosExpediente(ByVal iIdExpediente As Integer, _
                                     ByVal iIdGrupoTematico As ComponentesDeServidor.Constantes.tiposGrupostematicos, _
                                     ByVal iIdFase As ComponentesDeServidor.Constantes.tiposFases, _
                                     ByVal dSetTipos As DataSet, _
                                     ByVal iIdioma As Integer) As DataTable
        Dim oExpdiente As Expediente
        Dim cmdConsulta As IDbCommand
        Dim dSetDatosExpediente As DataSet
        Try

            Dim TablaDocumentosModificables, TablaDocumentos As DataTable
            Dim sTextoRepercusionDocumentos As String = ""
            Dim sTextoRepercusionDocumentosAsociados As String = ""
            Dim sWhere As String = ""

            Dim iIdExpedienteAntecedente As Integer

            cmdConsulta = dbCmdSelectExpediente(iIdExpediente)

            dSetDatosExpediente = New DataSet

            Database.Item("DBCentral").GetDataSetFromQuery(cmdConsulta, dSetDatosExpediente, "Expediente")

            ' Same antecedent resolution as in GetDocumentosGrupoTematicoSeleccionado: a non-empty
            ' code becomes an id, and anything else leaves 0.
            If Not dSetDatosExpediente.Tables("Expediente").Rows(0)("Antecedente") Is System.DBNull.Value AndAlso Not dSetDatosExpediente.Tables("Expediente").Rows(0)("Antecedente") = "" Then
                oExpdiente = New Expediente
                iIdExpedienteAntecedente = oExpdiente.GetIdExpedienteCodigo(dSetDatosExpediente.Tables("Expediente").Rows(0)("Antecedente"))
            Else
                iIdExpedienteAntecedente = 0
            End If

            cmdConsulta = dbCmdSelectDocumentos(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdConsulta, dSetDatosExpediente, "Documentos_Expediente")

            cmdConsulta = dbCmdSelectDocumentos(iIdExpedienteAntecedente)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdConsulta, dSetDatosExpediente, "Documentos_Expediente_Antecedente")

            If Not dSetDatosExpediente.Tables("Documentos_Expediente") Is Nothing Then
                TablaDocumentos = dSetDatosExpediente.Tables("Documentos_Expediente").Copy

                ' Antecedent rows are appended by ItemArray, which relies on the two tables
                ' sharing the column layout that dbCmdSelectDocumentos produces.
                If Not dSetDatosExpediente.Tables("Documentos_Expediente_Antecedente") Is Nothing Then
                    Dim dRowNuevoTipo As DataRow
                    For Each dRowNuevoTipo In dSetDatosExpediente.Tables("Documentos_Expediente_Antecedente").Rows
                        TablaDocumentos.Rows.Add(dRowNuevoTipo.ItemArray)
                    Next
                End If
            End If

            ''/// En tabla de grupos temáticos, obtenemos los documentos del expediente afectados por el grupo temático indicado
            Dim stTiposDocumentosGrupoTematicoSeleccionado As String = "Id_Tipo_Grupo_Tematico = " & CByte(iIdGrupoTematico)
            ' A phase of -1 means all phases of the group. The group id is converted with CByte,
            ' so it must fit in 0 to 255, or the conversion fails and reaches the caller as
            ' LogSavedException.
            If Not CInt(iIdFase) = -1 Then
                stTiposDocumentosGrupoTematicoSeleccionado = stTiposDocumentosGrupoTematicoSeleccionado & " AND Id_Tipo_Fase = " & CInt(iIdFase)
            End If
            Dim aDRowTiposDocumentosGrupoTematico As DataRow() = dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(stTiposDocumentosGrupoTematicoSeleccionado)

            ''/// En la tabla de documentos del expediente buscamos los que nos faltan
            If Not aDRowTiposDocumentosGrupoTematico Is Nothing AndAlso aDRowTiposDocumentosGrupoTematico.Length > 0 Then

                ' Clone copies only the schema, giving an empty table with the document columns to
                ' import matching rows into.
                TablaDocumentosModificables = TablaDocumentos.Clone
                Dim dRowDocumento As DataRow
                For Each dRowTipoDocumento As DataRow In aDRowTiposDocumentosGrupoTematico
                    ' Matching uses both type and branch, so a document of the right type but
                    ' another branch is not taken. A pair with no documents adds nothing.
                    If Not TablaDocumentos.Select("Id_Tipo_Documento_Titulo = " & dRowTipoDocumento("Id_Tipo_Documento_Titulo") & " AND Id_Tipo_Rama = " & dRowTipoDocumento("Id_Tipo_Rama")).Length > 0 Then
                    Else
                        ' A document is imported once for each catalogue row that names its pair.
                        ' So a pair listed in several rows, such as several phases when iIdFase is
                        ' -1, imports the document that many times.
                        For Each dRowDocumento In TablaDocumentos.Select("Id_Tipo_Documento_Titulo = " & dRowTipoDocumento("Id_Tipo_Documento_Titulo") & " AND Id_Tipo_Rama = " & dRowTipoDocumento("Id_Tipo_Rama"))
                            TablaDocumentosModificables.ImportRow(dRowDocumento)
                        Next
                    End If
                Next

                ' Both annotation columns are added together, and only when NivelConcurrencia is
                ' absent. A source that already has NivelConcurrencia is assumed to have the
                ' description column as well.
                If Not TablaDocumentosModificables.Columns.Contains("NivelConcurrencia") Then
                    TablaDocumentosModificables.Columns.Add("NivelConcurrencia")
                    TablaDocumentosModificables.Columns.Add("DescripcionNivelConcurrencia")
                End If
                ' strDescripcion is shared by all rows and passed to GetNivelConcurrencia before
                ' being stored, so each row stores the value it holds after that row's call.
                Dim strDescripcion As String = ""
                For Each dRowTipoDocumento As DataRow In TablaDocumentosModificables.Rows
                    dRowTipoDocumento("NivelConcurrencia") = GetNivelConcurrencia(dRowTipoDocumento("Id_Tipo_Documento_Titulo"), strDescripcion, dRowTipoDocumento("Id_Tipo_Rama"), iIdioma)
                    dRowTipoDocumento("DescripcionNivelConcurrencia") = strDescripcion
                Next
                Return TablaDocumentosModificables

            Else
                ' Nothing here means the catalogue has no types for the group and phase. A group
                ' whose types have no matching documents instead returns an empty table.
                Return Nothing

            End If

        Catch lsEx As LogSavedException
            Throw lsEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The Finally block clears these locals on every exit path, including after a rethrow.
            oExpdiente = Nothing
            cmdConsulta = Nothing
            dSetDatosExpediente = Nothing
        End Try

    End Function

#End Region

#End Region

#End Region
End Class

' Builds the document-structure tree shown in the form and fills each node with typed attributes
' that other handlers later read back through ObtenerValorAtributoEnNodo. InicializarEstructura
' loads the file dataset into m_dSetExpediente, prepares the document table, clears treeEstructura
' and creates the root node, then adds folders and their documents through AniadirCarpeta and
' AniadirDocumentosACarpeta. Directory nodes are created by AnhadirNodoDirectorioBasicoADocumento
' or AnhadirNodoDirectorioCarpeta, and both finish through
' AnhadirNodoAtributosDeEstructuraDirectorio, which turns the directory's DataRow columns into
' attributes with fallback defaults. Internal methods log an unexpected exception remotely once
' and rethrow LogSavedException, so callers pass that type on without logging again; the menu
' handler instead shows the error to the user. The MostrarInfoDeFichero overloads position the
' file panel and then delegate to a three-argument overload.
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Avisos
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Gui.Forms
Imports System.Drawing.Drawing2D

Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Entidades

Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices

Imports Gui
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class FormEstructuraDocumentalCode

#Region " Atributos "

#End Region

#Region " Generación de las estructuras de árbol "

    ''' <summary>
    ''' Adds a directory child under oNodo using the raw "nombredoc" text, without trimming and
    ''' without the overwritten name. It gets the directory foreground and basic background colours,
    ''' is marked as a Directorio structure, and receives the full directory attribute set.
    ''' m_iContadorNodos is advanced only after the attributes are assigned, so the node's
    ''' IdFicheroCliente is the value before the increment. For example, with the counter at 5 the
    ''' node stores 5 and the counter becomes 6.
    ''' </summary>
    Private Function AnhadirNodoDirectorioBasicoADocumento(ByVal oNodo As TreeNode, ByVal dRowDirectorio As DataRow) As TreeNode
        Try
            Dim oNodoNuevo As TreeNode = oNodo.Nodes.Add(dRowDirectorio("nombredoc"))
            oNodoNuevo.ForeColor = m_colorNodoDirectorio
            oNodoNuevo.BackColor = m_colorFondoNodoBasico

            ' The structure type is set before the shared directory attributes are filled, which
            ' matches the order used in AnhadirNodoDirectorioCarpeta.
            AsignarAtributoANodo(oNodoNuevo, _
                                 "IdTipoEstructura", _
                                 TipoAtributos.EstructuraIdTipoEstructura, _
                                 False, _
                                 GetType(TiposEstructuras), _
                                 TiposEstructuras.Directorio)


            Call AnhadirNodoAtributosDeEstructuraDirectorio(oNodoNuevo, dRowDirectorio)

            ' Incremento del contador de nodos
            m_iContadorNodos += 1

            ' The caller receives the node already attached to oNodo, so it can keep adding
            ' children to it.
            Return oNodoNuevo

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Any other failure is logged here and replaced by LogSavedException, which tells
            ' every caller up the chain that logging is done.
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Añade un nodo de carpeta a la documentación
    ''' </summary>
    ''' <param name="oNodoSeleccionado">
    ''' Nodo seleccionado
    ''' </param>
    ''' <param name="drowDirectorio">
    ''' DataRow de la carpeta que se desea añadir
    ''' </param>
    ''' <returns>
    ''' Un nuevo nodo con el directorio añadido
    ''' </returns>
    Private Function AnhadirNodoDirectorioCarpeta(ByVal oNodoSeleccionado As TreeNode, ByVal drowDirectorio As DataRow) As TreeNode

        ' Unlike the basic variant, this one trims the name, sets no background colour and does
        ' not advance m_iContadorNodos. The directory's IdFicheroCliente therefore repeats the
        ' current counter value.
        Try
            ' Trim removes surrounding blanks from the "nombredoc" value before it becomes the
            ' node text.
            Dim oNodoNuevo As TreeNode = oNodoSeleccionado.Nodes.Add(Trim(drowDirectorio("nombredoc")))
            oNodoNuevo.ForeColor = m_colorNodoDirectorio


            ' ENH11H4-V3 - Los nodos de estructura heredan los atributos 
            ' indicados como propiedad de la estructura sobre la que se
            ' añade el nodo.
            Dim dictFuente As Hashtable = oNodoSeleccionado.Tag
            ' The parent's Tag is treated as a Hashtable of AtributoEstructuraDocumental values. A
            ' parent with no Tag passes nothing down. A Tag of any other type makes the assignment
            ' fail, and that failure reaches the generic Catch.
            If Not dictFuente Is Nothing Then
                Dim atributoIterado As AtributoEstructuraDocumental

                ' The enumerator visits each entry of the parent's attribute table once. Reset
                ' only places it before the first entry, which is where a new enumerator already
                ' starts.
                Dim the_iterator As IDictionaryEnumerator = dictFuente.GetEnumerator()
                the_iterator.Reset()

                While the_iterator.MoveNext()
                    ' The attribute is fetched by key from the same table, so it is the entry the
                    ' enumerator is currently on.
                    atributoIterado = dictFuente(the_iterator.Key)

                    ' Only attributes flagged Heredable are copied. They are assigned before the
                    ' directory's own attributes further down.
                    If atributoIterado.Heredable Then
                        AsignarAtributoANodo(atributoIterado, oNodoNuevo)
                    End If
                End While
            End If



            ' Expanding the parent makes the new child visible in the tree immediately.
            oNodoSeleccionado.Expand()

            ' Applied after the inherited attributes, so the structure type is always Directorio,
            ' whatever the parent carried.
            AsignarAtributoANodo(oNodoNuevo, "IdTipoEstructura", TipoAtributos.EstructuraIdTipoEstructura, False, GetType(TiposEstructuras), TiposEstructuras.Directorio)

            ' This fills the same directory attributes as the basic variant; the returned value is
            ' not used.
            AnhadirNodoAtributosDeEstructuraDirectorio(oNodoNuevo, drowDirectorio)

            Return oNodoNuevo


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function


#End Region

#Region "Menús y acciones asociadas"

    ''' <summary>
    ''' Menu handler that opens the tramitación form for the selected node. It reads five attributes
    ''' from the node and converts each with CType to Integer. A failed conversion is logged and
    ''' shown to the user as the default error. Nothing is rethrown, because there is no caller left
    ''' to handle it.
    ''' </summary>
    Private Sub MenuTramitacionCFO(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Used only to look up the avisable object that belongs to the node's workflow object id.
        Dim doc As New Documento
        Try
            Dim iTipoTituloDoc As Integer = CType(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento), Integer)
            Dim IdDocEnTraza As Integer = CType(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento), Integer)
            Dim iIdDelegacion As Integer = CType(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDelegacionTramite), Integer)
            Dim iIdObjetoWF As Integer = CType(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdObjetoUnicoWorkflow), Integer)
            Dim iFormato As Integer = CType(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Formato), Integer)

            Dim iTipoTramitacionCFO As Integer
            ' The tramitación type is 1 only for TrabajoSinProducto titles and 0 for every other
            ' title type.
            If iTipoTituloDoc = TiposTitulosDocumentos.TrabajoSinProducto Then iTipoTramitacionCFO = 1 Else iTipoTramitacionCFO = 0
            ' This lookup runs before the title-type check, so it happens even when no form is
            ' opened in the end.
            Dim iIdObjetoAvisable As Integer = doc.iGetObjetoAvisable(Nothing, iIdObjetoWF)
            Dim sExpediente As String = m_frm.textBoxExpediente.Text

            ' The form is shown only when the title type is positive; a zero or negative value
            ' makes the handler do nothing.
            If iTipoTituloDoc > 0 Then
                Dim oFormTramitacionCFO As New FormCFOTramitacion(m_frm.m_iIdExpediente, IdDocEnTraza, sExpediente, iIdObjetoAvisable, iTipoTramitacionCFO, iTipoTituloDoc, iIdDelegacion, iFormato)
                m_frm.MostrarFormulario(oFormTramitacionCFO)
            End If
        Catch exLog As LogSavedException
            ' The message of an exception that was already logged is shown, and it is not logged a
            ' second time.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region

#Region " Funciones y subrutinas que pueden ser utiles en este formulario "
    ''' <summary>
    ''' Returns the overwritten directory name when "nombredoc_sobreescrito" holds a non-empty
    ''' value, and "nombredoc" otherwise. For example, with nombredoc "Memoria" and an empty
    ''' overwrite it returns "Memoria"; with overwrite "Anexo" it returns "Anexo".
    ''' </summary>
    Private Function CompruebaNombreDirectorioSobreEscrito(ByVal drowDirectorio As DataRow) As String
        Try
            ' Any failure reading the overwrite column, such as the column not being in the row's
            ' table, falls back to "nombredoc". Only a failure on "nombredoc" itself reaches the
            ' outer handler.
            Try
                ' Comprueba si el documento tiene nombre redefinido
                If drowDirectorio("nombredoc_sobreescrito") Is System.DBNull.Value OrElse drowDirectorio("nombredoc_sobreescrito") = "" Then
                    Return drowDirectorio("nombredoc")
                Else
                    Return drowDirectorio("nombredoc_sobreescrito")
                End If
            Catch ex As Exception
                Return drowDirectorio("nombredoc")
            End Try
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fills a directory node's attributes from its DataRow. Node type, documentation id, client
    ''' file id and title are always set. The inner Try then reads the optional columns. If anything
    ''' there throws, the Catch writes a fixed set of defaults, and attributes assigned before the
    ''' failure stay on the node. Both callers in this class use this only for its effect on the
    ''' node.
    ''' </summary>
    Private Function AnhadirNodoAtributosDeEstructuraDirectorio(ByVal oNodoNuevo As TreeNode, ByVal drowDirectorio As DataRow) As TreeNode
        Dim oCache As CacheBDCliente = Nothing
        Try
            AsignarAtributoANodo(oNodoNuevo, _
                                 "TipoDeNodo", _
                                 TipoAtributos.TipoNodo, _
                                 False, _
                                 GetType(TipoNodo), _
                                 TipoNodo.Directorio)

            ' The documentation id comes straight from "id_documentacion", with no null
            ' replacement.
            AsignarAtributoANodo(oNodoNuevo, _
                                    "IdDocumentacion", _
                                    TipoAtributos.EstructuraIdDocumentacion, _
                                    True, ' Los nodos CND se aceptan sin inserción en BD
                                     GetType(Int32), _
                                    drowDirectorio("id_documentacion"))

            ' The client file id is the current m_iContadorNodos value; the counter is advanced by
            ' the caller, not here.
            AsignarAtributoANodo(oNodoNuevo, _
                                 "IdFicheroCliente", _
                                  TipoAtributos.ArchivoIdCliente, _
                                  False, _
                                  GetType(Int32), _
                                  m_iContadorNodos)
            ' Sobreescribir la descripcion
            AsignarAtributoANodo(oNodoNuevo, _
                                "EstructuraTitulo", _
                                 TipoAtributos.EstructuraTitulo, _
                                 False, _
                                 GetType(String), _
                                 CompruebaNombreDirectorioSobreEscrito(drowDirectorio))

            AsignarAtributoANodo(oNodoNuevo, _
                     "IdFicheroCliente", _
                      TipoAtributos.ArchivoIdCliente, _
                      False, _
                      GetType(Int32), _
                      m_iContadorNodos)

            ' From here on, every value comes from columns that may be null or missing. A missing
            ' column throws, and control jumps to the Catch that supplies defaults.
            Try
                ' The group id is wrapped in a Number object rather than stored as a plain
                ' integer.
                AsignarAtributoANodo(oNodoNuevo, _
                                   "IdGrupoDocumental", _
                                    TipoAtributos.EstructuraIdGrupoDocumental, _
                                    True, ' Los nodos CND se aceptan sin inserción en BD
                                     GetType(Generic.ServiceComponents.Number), _
                                    New Generic.ServiceComponents.Number(drowDirectorio("Id_grupo_documental")))


                '12-02-2009: Solo los proyectos pueden firmarse por arquitectos. Excluyendo los directorios del CFO y tambien 
                If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(ObtenerValorAtributoEnNodo(oNodoNuevo, TipoAtributos.IdTipoTituloDocumento)) Then
                    ' The title-type check reads the node's own IdTipoTituloDocumento attribute.
                    ' That value can only come from attributes set before this point, such as
                    ' those inherited in AnhadirNodoDirectorioCarpeta. For this title type, the
                    ' row's signature columns are used, with a null architect column becoming 1
                    ' and a null other-technician column becoming 0.
                    AsignarAtributoANodo(oNodoNuevo, _
                    "RequiereFirmaArquitecto", _
                     TipoAtributos.RequiereFirmaArquitecto, _
                     True, ' Los nodos CND se aceptan sin inserción en BD
                      GetType(Byte), _
                     Isnull(drowDirectorio("firma_arquitectos"), 1))
                    '0-DEFECTO
                    '0 significa que el documento puede ser firmado por TODOS
                    '1 significa que puede ser firmado por arquitecto
                    '2 significa que puede ser firmado por arquitecto técnico

                    AsignarAtributoANodo(oNodoNuevo, _
                    "RequiereFirmaArqTecnico", _
                     TipoAtributos.RequiereFirmaArqTecnico, _
                     True, ' Los nodos CND se aceptan sin inserción en BD
                      GetType(Byte), _
                     Isnull(drowDirectorio("firma_otros_tecnicos"), 0))
                    '0-DEFECTO
                Else
                    ' For every other title type the row's signature columns are ignored, and the
                    ' fixed pair 1 and 0 is stored. This is the same pair the branch above uses
                    ' when both columns are null.
                    AsignarAtributoANodo(oNodoNuevo, _
                                        "RequiereFirmaArquitecto", _
                                         TipoAtributos.RequiereFirmaArquitecto, _
                                         True, ' Los nodos CND se aceptan sin inserción en BD
                                          GetType(Byte), _
                                         1)
                    '0-DEFECTO
                    '0 significa que el documento puede ser firmado por TODOS
                    '1 significa que puede ser firmado por arquitecto
                    '2 significa que puede ser firmado por arquitecto técnico

                    AsignarAtributoANodo(oNodoNuevo, _
                        "RequiereFirmaArqTecnico", _
                         TipoAtributos.RequiereFirmaArqTecnico, _
                         True, ' Los nodos CND se aceptan sin inserción en BD
                          GetType(Byte), _
                         0)

                    '0-DEFECTO
                End If

                ' A null "permite_anexar_archivos" becomes 1, so attaching files is allowed by
                ' default. IIf evaluates both branches, which is harmless here because reading a
                ' null column returns DBNull rather than throwing.
                AsignarAtributoANodo(oNodoNuevo, _
                    "Permiteanexararchivos", _
                     TipoAtributos.DirectorioPermiteAnexarArchivos, _
                     True, ' Los nodos CND se aceptan sin inserción en BD
                      GetType(Byte), _
                     IIf(drowDirectorio("permite_anexar_archivos") Is System.DBNull.Value, 1, drowDirectorio("permite_anexar_archivos")))

                ' A null "permitir_archivos_protegidos" becomes 0.
                AsignarAtributoANodo(oNodoNuevo, _
                    "DirectorioPermiteArchivosProtegidos", _
                     TipoAtributos.DirectorioPermiteArchivosProtegidos, _
                     True, ' Los nodos CND se aceptan sin inserción en BD
                      GetType(Byte), _
                     IIf(drowDirectorio("permitir_archivos_protegidos") Is System.DBNull.Value, 0, drowDirectorio("permitir_archivos_protegidos")))


                ' This column has its own Try. If it cannot be read, the attribute is set to 0 and
                ' the remaining columns are still read, instead of the whole node dropping into
                ' the outer defaults.
                Try
                    AsignarAtributoANodo(oNodoNuevo, _
                        "DirectorioRequiereFirmaTortafen", _
                         TipoAtributos.DirectorioRequiereFirmaTortafen, _
                         True, ' Los nodos CND se aceptan sin inserción en BD
                          GetType(Byte), _
                         IIf(drowDirectorio("Requiere_Firma_Tortafen") Is System.DBNull.Value, 0, drowDirectorio("Requiere_Firma_Tortafen")))
                Catch ex As Exception

                    AsignarAtributoANodo(oNodoNuevo, _
                        "DirectorioRequiereFirmaTortafen", _
                         TipoAtributos.DirectorioRequiereFirmaTortafen, _
                         True, ' Los nodos CND se aceptan sin inserción en BD
                          GetType(Byte), _
                         0)

                End Try

                ' 17/03/2005 - ENH38
                If ObtenerValorAtributoEnNodo(oNodoNuevo, _
                                              TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada) = 0 _
                    And Not ObtenerValorAtributoEnNodo(oNodoNuevo, TipoAtributos.IdVisadoTramite) = ComponentesDeServidor.Constantes.tiposTramite.Normal Then
                    ' "archivo_requerido" is taken from the row only when the node's
                    ' DocumentoDeModicacionesDeDocumentacionPreviaVisada attribute is 0 and its
                    ' IdVisadoTramite differs from tiposTramite.Normal. And evaluates both
                    ' lookups. Example: with the attribute at 0, a non-Normal procedure and a
                    ' column value of 1, the directory is required; with a Normal procedure it is
                    ' 0 whatever the column holds.
                    AsignarAtributoANodo(oNodoNuevo, _
                                           "DirectorioArchivoRequerido", _
                                           TipoAtributos.DirectorioArchivoRequerido, _
                                           True, _
                                           GetType(Byte), _
                                           IIf(drowDirectorio("archivo_requerido") Is System.DBNull.Value, 0, drowDirectorio("archivo_requerido")))
                Else
                    ' In every other case the directory is not required. ColoreaCarpeta is called
                    ' only after this flag has been set in one branch or the other.
                    AsignarAtributoANodo(oNodoNuevo, _
                                           "DirectorioArchivoRequerido", _
                                           TipoAtributos.DirectorioArchivoRequerido, _
                                           True, _
                                           GetType(Byte), _
                                           0)
                End If

                ' 22/01/2016 marcar en gris los que no son obligatorios
                ColoreaCarpeta(oNodoNuevo)

                ' 21/06/12 - ARQ/132
                AsignarAtributoANodo(oNodoNuevo, _
                                      "DirectorioNumeroMaximoArchivosPermitidos", _
                                      TipoAtributos.DirectorioNumeroMaximoArchivosPermitidos, _
                                      True, _
                                      GetType(Int16), _
                                       IIf(drowDirectorio("Numero_Maximo_Archivos_Permitidos") Is System.DBNull.Value, -1, drowDirectorio("Numero_Maximo_Archivos_Permitidos")))

                ' A null maximum file count is stored as -1, and a null size proportion is stored
                ' as 1, as a Double.
                AsignarAtributoANodo(oNodoNuevo, _
                                      "DirectorioProporcionTamanhoArchivos", _
                                      TipoAtributos.DirectorioProporcionTamanhoArchivos, _
                                      True, _
                                      GetType(Double), _
                                       IIf(drowDirectorio("Proporcion_Tamanho_Maximo_Archivos") Is System.DBNull.Value, 1, drowDirectorio("Proporcion_Tamanho_Maximo_Archivos")))

                ' 26/12/12 - ENH24
                AsignarAtributoANodo(oNodoNuevo, _
                                      "Tooltip", _
                                      TipoAtributos.Tooltip, _
                                      False, _
                                      GetType(String), _
                                       IIf(drowDirectorio("Descripcion_contenido_carpeta") Is System.DBNull.Value, "", drowDirectorio("Descripcion_contenido_carpeta").ToString))


            Catch ex As Exception
                ' Fallback defaults after any failure in the optional columns. Attaching is
                ' allowed, while phases, protected files, unsigned files and the extra signature
                ' are all off. The directory is not required, the tooltip is empty, the file count
                ' is unlimited (-1) and the proportion is 1.
                AsignarAtributoANodo(oNodoNuevo, _
                                      "Permiteanexararchivos", _
                                      TipoAtributos.DirectorioPermiteAnexarArchivos, _
                                      True, ' Los nodos CND se aceptan sin inserción en BD
                                      GetType(Byte), _
                                       1)

                ' The phases attribute is set only on this fallback path; the normal path never
                ' assigns it.
                AsignarAtributoANodo(oNodoNuevo, _
                                      "Permiteanexarfases", _
                                      TipoAtributos.DirectorioPermiteAnexarFasesTemporales, _
                                      True, ' Los nodos CND se aceptan sin inserción en BD
                                      GetType(Byte), _
                                       0)


                AsignarAtributoANodo(oNodoNuevo, _
                                     "DirectorioPermiteArchivosProtegidos", _
                                     TipoAtributos.DirectorioPermiteArchivosProtegidos, _
                                     True, ' Los nodos CND se aceptan sin inserción en BD
                                     GetType(Byte), _
                                     0)

                ' The unsigned-files attribute is likewise assigned only here.
                AsignarAtributoANodo(oNodoNuevo, _
                                     "DirectorioPermiteArchivosNoFirmados", _
                                     TipoAtributos.DirectorioPermiteArchivosNoFirmados, _
                                     True, ' Los nodos CND se aceptan sin inserción en BD
                                     GetType(Byte), _
                                     0)

                AsignarAtributoANodo(oNodoNuevo, _
                                     "DirectorioRequiereFirmaTortafen", _
                                     TipoAtributos.DirectorioRequiereFirmaTortafen, _
                                     True, ' Los nodos CND se aceptan sin inserción en BD
                                     GetType(Byte), _
                                     0)

                ' False is passed for a Byte attribute; it stands for the same "not required"
                ' state as the 0 used on the normal path.
                AsignarAtributoANodo(oNodoNuevo, _
                                     "DirectorioArchivoRequerido", _
                                     TipoAtributos.DirectorioArchivoRequerido, _
                                     True, _
                                     GetType(Byte), _
                                     False)
                ' 16-12-2008: Guardamos el tooltip
                AsignarAtributoANodo(oNodoNuevo, _
                                      "Tooltip", _
                                      TipoAtributos.Tooltip, _
                                      False, _
                                      GetType(String), _
                                      "")

                ' 21/06/12 - ARQ/132
                AsignarAtributoANodo(oNodoNuevo, _
                                      "DirectorioNumeroMaximoArchivosPermitidos", _
                                      TipoAtributos.DirectorioNumeroMaximoArchivosPermitidos, _
                                      True, _
                                      GetType(Int16), _
                                       -1)

                AsignarAtributoANodo(oNodoNuevo, _
                                      "DirectorioProporcionTamanhoArchivos", _
                                      TipoAtributos.DirectorioProporcionTamanhoArchivos, _
                                      True, _
                                      GetType(Double), _
                                       1)
            End Try

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oCache = Nothing

        End Try
    End Function

#End Region

#Region " Funcionalidad del Formulario "

    ''' <summary>
    ''' Rebuilds the whole tree for m_frm.m_iIdExpediente. It loads the dataset, adds the optional
    ''' professional-work table, prepares the document table's extra fields and titles, fills the
    ''' header text boxes and creates the root node with its attributes. It then adds the folders
    ''' and documents, unless thematic view is on. When the file record is not found, it only resets
    ''' the id to 0.
    ''' </summary>
    Friend Sub InicializarEstructura()
        Dim oTreeNodeExpediente As TreeNode
        Dim oTreeNodeCarpeta As TreeNode
        Dim oAtributos As Hashtable
        Dim i As Integer
        Dim bActualizando As Boolean = False

        Try
#Region " Recupera la información del expediente, los documentos para generar la estructura "
            Dim oEstructura As New EstructuraDocumental
            ' The global stopwatch times only the dataset fetch, which is reported under the given
            ' label.
            Stopwatch.StartGlobal()
            m_dSetExpediente = oEstructura.DameDatosExpediente(m_frm.m_iIdExpediente, ResourcesPool.ActualLanguage)
            Stopwatch.StopGlobal("Dame datos expediente")

            ' Everything below needs the first row of the "expediente" table; an empty table
            ' leaves the current tree untouched.
            If m_dSetExpediente.Tables("expediente").Rows.Count > 0 Then
                Dim dSetTrabajo As DataSet


                CompruebaSiMostrarDocumentosAnulados(m_dSetExpediente.Tables("documentos"))

                ' The professional-work queries run only outside TORNERA. Any failure
                ' there is swallowed so the tree still gets built without that table.
                If Not TORNERA Then

                    'obtener coinciencias trabajo profesional (consultas)
                    Try
                        Dim oExpediente As New Expediente
                        dSetTrabajo = oExpediente.dSetConsultasAsesoriaExpediente(m_dSetExpediente.Tables("expediente").Rows(0).Item("expediente_codigo"), EstadoDeUsuario.UsuarioConectado, EstadoDeUsuario.UsuarioConectadoClave)


                        ' The table is copied because a DataTable can belong to only one DataSet
                        ' at a time, and the original still belongs to dSetTrabajo.
                        m_dSetExpediente.Tables.Add(dSetTrabajo.Tables(0).Copy())
                    Catch ex As Exception

                    End Try
                End If

                m_bHayTrabajoProfesional = False
                ' The flag is True only when a table of this name exists and has at least one row;
                ' otherwise it stays False.
                If Not m_dSetExpediente.Tables("TPTrabajosProfesionalesExpedientes") Is Nothing Then
                    If m_dSetExpediente.Tables("TPTrabajosProfesionalesExpedientes").Rows.Count > 0 Then m_bHayTrabajoProfesional = True
                End If
                If Not m_bHayTrabajoProfesional Then
                    ' Without professional work, both view selector buttons are hidden.
                    m_frm.rbtVistaDocumentos.Visible = False
                    m_frm.rbtVistaTematica.Visible = False
                End If
                ' Se crean campos en la tabla para indicar
                ' la presencia en los discos de los ficheros

                AnexarCamposEndTableDocumentosParaExplorador(m_dSetExpediente.Tables("documentos"), m_dSetExpediente.Tables("estados_documentos"), m_dSetExpediente.Tables("incidencias"))

                ' ENH22H - Campo "Titulo" que indica el nombre del fichero
                ' tanto para otros otros seguimientos como para Conselleria             
                ConstruyeCampoTituloConPrefijosTiposModificaciones(m_dSetExpediente.Tables("documentos"))

                ' The server base path is stored for later use by the rest of the form.
                m_sRutaBaseServidor = oEstructura.DameRutaBaseEstructuraDocumental()

                m_frm.textBoxExpediente.Text = m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0).Item("expediente_codigo")
                ' A null archive code is shown as an empty string.
                m_frm.textBoxExpedienteArchivo.Text = IIf(m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0).Item("expediente_codigo_archivo") IsNot System.DBNull.Value, m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0).Item("expediente_codigo_archivo"), "")
                m_frm.TextBoxTitulo.Text = m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0).Item("titulo")

                ' Redrawing is suspended while the whole tree is cleared and rebuilt. EndUpdate is
                ' called in Finally, whether the build succeeds or fails.
                m_frm.treeEstructura.BeginUpdate()
                ' Set right after BeginUpdate so that Finally calls EndUpdate only when
                ' BeginUpdate actually ran, and not on the path where no file row was found.
                bActualizando = True
                ' Clearing drops every previous node and its Tag attributes before the rebuild
                ' starts.
                m_frm.treeEstructura.Nodes.Clear()

                ' The root node's text is the file code, the same value shown in
                ' textBoxExpediente.
                oTreeNodeExpediente = m_frm.treeEstructura.Nodes.Add(m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0).Item("expediente_codigo"))
                oTreeNodeExpediente.ForeColor = m_colorNodoExpediente

                ' El expediente siempre es un directorio al que le ponen el icono
                AsignarAtributoANodo(oTreeNodeExpediente, _
                                     "TipoDeNodo", _
                                     TipoAtributos.TipoNodo, False, GetType(TipoNodo), _
                                     TipoNodo.Expediente)

                ' Rellena los atributos del expediente
                AsignarAtributoANodo(oTreeNodeExpediente, _
                                      "IdExpediente", _
                                      TipoAtributos.IdExpediente, True, ' Aceptamos Ids de expediente sin inserción en BD
                                      GetType(Int32), _
                                      m_frm.m_iIdExpediente)

                ' The typology id is copied unchanged from the first file row.
                AsignarAtributoANodo(oTreeNodeExpediente, _
                                     "Tipologia", _
                                     TipoAtributos.IdTipologia, _
                                     True, ' Aceptamos Ids de expediente sin inserción en BD
                                     GetType(Int32), _
                                     m_dSetExpediente.Tables(TAG_EXPEDIENTE).Rows(0).Item("id_tipologia"))

                ' The location is the "calle" of the first address row, or an empty string when
                ' there are no address rows.
                If m_dSetExpediente IsNot Nothing AndAlso m_dSetExpediente.Tables("direcciones").Rows.Count > 0 Then
                    AsignarAtributoANodo(oTreeNodeExpediente, _
                                           "Emplazamiento", _
                                           TipoAtributos.Emplazamiento, _
                                           True, ' Aceptamos Ids de expediente sin inserción en BD
                                           GetType(String), _
                                           m_dSetExpediente.Tables("direcciones").Rows(0).Item("calle"))
                Else
                    AsignarAtributoANodo(oTreeNodeExpediente, _
                                           "Emplazamiento", _
                                           TipoAtributos.Emplazamiento, _
                                           True, ' Aceptamos Ids de expediente sin inserción en BD
                                           GetType(String), _
                                           "")
                End If
                If Not TORNERA Then
                    ' The flag is True when there is at least one physical-documentation row. In
                    ' TORNERA mode the attribute is not set at all.
                    If m_dSetExpediente.Tables("DocumentacionFisica").Rows.Count > 0 Then

                        AsignarAtributoANodo(oTreeNodeExpediente, _
                                               "DocumentacionFisica", _
                                               TipoAtributos.DocumentacionFisica, _
                                               False, _
                                               GetType(Boolean), _
                                               True)
                    Else
                        AsignarAtributoANodo(oTreeNodeExpediente, _
                                               "DocumentacionFisica", _
                                               TipoAtributos.DocumentacionFisica, _
                                               False, _
                                               GetType(Boolean), _
                                               False)
                    End If
                End If

                ' The icon is chosen after TipoDeNodo has been set to Expediente on the root.
                PonIconoSegunNodo(oTreeNodeExpediente)

                ComprobarTipoExpedienteEnNuevoModelo()
#End Region

#Region "  Añade los nodos de carpeta  "
                ' In thematic view this block is skipped, so the tree built here holds only the
                ' root node.
                If Not m_frm.bModoVistatematica Then

                    ' One pass runs for each row of "Carpetas", in table order.
                    For i = 0 To m_dSetExpediente.Tables("Carpetas").Rows.Count - 1


                        ' With deliveries shown, each folder gets its own node under the root.
                        ' Otherwise the documents of every folder are added directly under the
                        ' root node.
                        If m_frm.bModoMostrarEntregas Then
                            oTreeNodeCarpeta = AniadirCarpeta(oTreeNodeExpediente, m_dSetExpediente.Tables("Carpetas").Rows(i).Item("id_carpeta"), m_dSetExpediente.Tables("Carpetas").Rows(i).Item("descripcion"))
                            oTreeNodeCarpeta.ForeColor = m_colorNodoCarpeta
                        Else
                            oTreeNodeCarpeta = oTreeNodeExpediente

                        End If

                        ' Table names such as "Documentos" and "documentos" reach the same table,
                        ' because DataSet table lookup ignores case when no two tables differ only
                        ' by case.
                        AniadirDocumentosACarpeta(oTreeNodeCarpeta, m_dSetExpediente.Tables("Carpetas").Rows(i).Item("id_carpeta"), m_dSetExpediente.Tables("Documentos"), m_dSetExpediente.Tables("Estados_Documentos"), m_dSetExpediente.Tables("Incidencias"), m_dSetExpediente.Tables("DocumentacionFisica"))

                    Next

                Else
                    'vista temática. Se ignora el proceso normal de añadir carpetas y sus documentos

                End If

#End Region
                ' The tree is repainted once the whole structure has been added.
                m_frm.treeEstructura.Refresh()
                m_frm.treeEstructura.ResumeLayout(True)
            Else
                ' A missing file record resets the form's file id to 0.
                m_frm.m_iIdExpediente = 0
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If bActualizando Then m_frm.treeEstructura.EndUpdate()
        End Try


    End Sub

#End Region

#Region " Mostrar información del nodo seleccionado "

    ''' <summary>
    ''' Shows the file details panel for the selected node. Outside TORNERA the group is placed 200
    ''' pixels above panelBotones; in TORNERA it is placed 190 pixels above the tree's bottom edge.
    ''' The group is then fixed at 192 pixels high, and the details list is shrunk to end 6 pixels
    ''' above it. Finally it delegates with True and True.
    ''' </summary>
    Friend Sub MostrarInfoDeFichero(ByVal otreeNodeFichero As TreeNode)
        Try

#Region " Situamos el panel correspondiente "

            ' Establece la localización de los grupos


            If Not TORNERA Then
                m_frm.groupArchivos.Top = m_frm.panelBotones.Top - 200

            Else
                m_frm.groupArchivos.Top = m_frm.treeEstructura.Height - 190

            End If


#End Region

            m_frm.groupArchivos.Height = 192
            m_frm.groupArchivos.Visible = True
            ' The list ends 6 pixels above the group. For example, a list top of 40 and a group
            ' top of 400 give a height of 354.
            m_frm.listViewDetalles.Height = m_frm.groupArchivos.Top - m_frm.listViewDetalles.Top - 6

            ' Both flags are True here, whereas the two-argument overload passes False as its
            ' third flag.
            MostrarInfoDeFichero(otreeNodeFichero, True, True)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            m_frm.treeEstructura.EndUpdate()
        End Try

    End Sub


    '' 29-07-2006
    Friend Sub MostrarInfoDeFichero(ByVal otreeNodeFichero As TreeNode, _
                                 ByVal bRefrescarFirmas As Boolean)
        ' Used when the panel is already shown. Outside TORNERA it moves the group to 2 pixels
        ' above the details list's top, but only when the group is not already level with that
        ' top. In TORNERA the group keeps its position.
        Try

#Region " Situamos el panel correspondiente "

            If Not TORNERA Then

                If Not m_frm.groupArchivos.Top = m_frm.listViewDetalles.Top Then
                    ' Establece la localización de los grupos
                    m_frm.groupArchivos.Top = m_frm.listViewDetalles.Top - 2
                End If
            End If
            ' Refreshing signatures is left to the caller through bRefrescarFirmas, and the third
            ' flag is always False on this path.
            MostrarInfoDeFichero(otreeNodeFichero, bRefrescarFirmas, False)

#End Region


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            m_frm.treeEstructura.EndUpdate()
        End Try

    End Sub

#End Region

End Class

' Fills and queries the controls of the case-file form that this partial class drives: two combo
' trees (requesting-party types and typologies), built from XML and searched by id, and two
' read-only grids bound to the "Colegiados" and "Encargantes" tables of m_dSetExpediente. It also
' maps delegation codes to ids and back through m_dSetTipos, checks case and archive codes against
' a list of accepted prefixes, and opens the new-document wizard and the purge information box.
' All members share the form reference m_frmMeFormExpediente and the datasets m_dSetExpediente and
' m_dSetTipos. A tree has to be rendered from its XML before its nodes can be searched, and the
' delegation lookups need the DATOS_ENTIDADES_COLEGIOS_DELEGACIONES table already loaded into
' m_dSetTipos. Every method rethrows a LogSavedException as it is, and logs any other exception
' remotely before replacing it with a LogSavedException, so each error is logged once on its way
' up.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Text

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.InformesEImpresion


Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.GestionEconomica

imports Generic
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Forms
Imports Generic.UtilityForms
Imports Generic.ServiceComponents
Imports Generic.DataManager
Imports Generic.Security
Imports Language = Generic.Resources


Imports Gui.Forms
Imports Gui.FormsC

Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid


#End Region

''' <summary>
''' Representa el formulario para la gestión del expedientes.
''' </summary>
Partial  Public Class FormExpedienteCode

#Region "Propiedades"


#End Region

#Region "Métodos privados y Funciones"

    ''' <summary>
    ''' Rebuilds the requesting-party type tree from an XML hierarchy, hiding the XML root so its
    ''' children become the top-level nodes and reading each node's value from the "Id" attribute,
    ''' which SeleccionarNodoTiposEncargantes later compares against node Tags.
    ''' </summary>
    Private Sub AsignarXMLToTreeViewTipoEncargantes(ByVal sXML As String)
        Try
            m_frmMeFormExpediente.WinComboTreeTipoEncargante.m_tree.ShowXMLRootNode = False
            m_frmMeFormExpediente.WinComboTreeTipoEncargante.m_tree.XMLHierarchyText = sXML
            m_frmMeFormExpediente.WinComboTreeTipoEncargante.m_tree.XMLValueAttribute = "Id"
            m_frmMeFormExpediente.WinComboTreeTipoEncargante.m_tree.RenderTree(False)
        Catch ex As LogSavedException
            ' Re-throwing an exception that was already logged, without wrapping it, keeps the
            ' remote log free of duplicate entries for the same failure.
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Searches only the second level of the tree (the children of each root node) for a node whose
    ''' Tag equals the given id; there is no early exit, so if several nodes match, the last one
    ''' visited stays selected, and if none matches, the current selection is left as it was.
    ''' </summary>
    Private Sub SeleccionarNodoTiposEncargantes(ByVal iTipoEncargante As Integer)
        Try
            Dim iRoot As Integer
            Dim iNode As Integer
            Dim iMaxNodos As Integer

            iMaxNodos = m_frmMeFormExpediente.WinComboTreeTipoEncargante.m_tree.Nodes.Count - 1
            For iRoot = 0 To iMaxNodos
                For iNode = 0 To m_frmMeFormExpediente.WinComboTreeTipoEncargante.m_tree.Nodes(iRoot).Nodes.Count - 1
                    ' A Tag that cannot be converted to Integer makes CInt throw, which ends the
                    ' search and surfaces as a LogSavedException.
                    If iTipoEncargante = CInt(m_frmMeFormExpediente.WinComboTreeTipoEncargante.m_tree.Nodes(iRoot).Nodes(iNode).Tag) Then
                        m_frmMeFormExpediente.WinComboTreeTipoEncargante.m_tree.SelectedNode = m_frmMeFormExpediente.WinComboTreeTipoEncargante.m_tree.Nodes(iRoot).Nodes(iNode)
                    End If
                Next
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


#Region "Tipologías"

    ''' <summary>
    ''' Loads the typology tree, building its XML only once per user session and keeping it in
    ''' EstadoDeUsuario.XMLTipologias, so later calls skip the table load and XML generation.
    ''' </summary>
    Private Sub CargarWinTreeViewTipologias()
        Try
            Dim sXML As String

 
            ' In Visual Basic a Nothing string compares equal to "", so an unset cache also
            ' triggers the first load; on that path the typology rows are also loaded into
            ' m_dSetTipos.
            If EstadoDeUsuario.XMLTipologias = "" Then
                Utilidades.CargaTablaTipologias(m_dSetTipos, TIPOS_TIPOLOGIAS)
                sXML = Utilidades.GeneraXMLTipologias(m_dSetTipos, TIPOS_TIPOLOGIAS)
                ' guardo en la caché del cliente
                EstadoDeUsuario.XMLTipologias = sXML
           
            End If

            AsignarXMLToTreeViewTipologias(EstadoDeUsuario.XMLTipologias)


        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same rendering steps as the requesting-party tree: root hidden, node values taken from the
    ''' "Id" attribute, and then the tree is drawn.
    ''' </summary>
    Private Sub AsignarXMLToTreeViewTipologias(ByVal sXML As String)
        Try


            m_frmMeFormExpediente.WinComboTreeTipologia.m_tree.ShowXMLRootNode = False
            m_frmMeFormExpediente.WinComboTreeTipologia.m_tree.XMLHierarchyText = sXML
            m_frmMeFormExpediente.WinComboTreeTipologia.m_tree.XMLValueAttribute = "Id"
            m_frmMeFormExpediente.WinComboTreeTipologia.m_tree.RenderTree(False)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Typologies are selectable only at the third level (root, then child, then grandchild), so
    ''' the loops go one level deeper than the requesting-party search; as there, the last matching
    ''' node wins and no match leaves the selection unchanged.
    ''' </summary>
    Private Sub SeleccionarNodoTipologias(ByVal iIdTipologia As Integer)
        Try
            Dim iRoot As Integer
            Dim iNode As Integer
            Dim iSubnodo As Integer
            Dim iMaxNodos As Integer

            iMaxNodos = m_frmMeFormExpediente.WinComboTreeTipologia.m_tree.Nodes.Count - 1
            For iRoot = 0 To iMaxNodos
                For iNode = 0 To m_frmMeFormExpediente.WinComboTreeTipologia.m_tree.Nodes(iRoot).Nodes.Count - 1
                    For iSubnodo = 0 To m_frmMeFormExpediente.WinComboTreeTipologia.m_tree.Nodes(iRoot).Nodes(iNode).Nodes.Count - 1
                        If iIdTipologia = CInt(m_frmMeFormExpediente.WinComboTreeTipologia.m_tree.Nodes(iRoot).Nodes(iNode).Nodes(iSubnodo).Tag) Then
                            m_frmMeFormExpediente.WinComboTreeTipologia.m_tree.SelectedNode = m_frmMeFormExpediente.WinComboTreeTipologia.m_tree.Nodes(iRoot).Nodes(iNode).Nodes(iSubnodo)
                        End If
                    Next
                Next
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Decides whether a requesting-party type is allowed; it answers False only when every gate
    ''' passes and the type is missing from the configured official-works list, and True in every
    ''' other case.
    ''' </summary>
    Private Function bCompruebaTiposEncargantesObraOficial(ByVal sidTipoEncargante As String) As Boolean
        Dim dsetTiposEncargantes As DataSet
        Dim oCache As CacheBDCliente
        Try

            Dim bExisteTipoEncargantePermitido As Boolean
            Dim sIdTiposEncargantesObraOficial As String
            ' The default True means a non-numeric id, a case file without the required attribute
            ' row, or an empty setting all let the type through.
            bExisteTipoEncargantePermitido = True
            ' The check goes on only for a numeric id and when the "Atributos" table has at least
            ' one row with Valor '1' and Id_Atributo 2.
            If IsNumeric(sidTipoEncargante) Then
                ' 1.Tenemos que comprobar si NO es el Secretario
                If Not m_dSetExpediente Is Nothing AndAlso m_dSetExpediente.Tables("Atributos") IsNot Nothing AndAlso m_dSetExpediente.Tables("Atributos").Select("Valor='1' And Id_Atributo=" & 2).GetLength(0) > 0 Then
                    ' 2. Tenemos que comprobar que se trate de una obra oficial:
                    dsetTiposEncargantes = New DataSet
                    oCache = New CacheBDCliente
                    sIdTiposEncargantesObraOficial = ""
                    ' The comma-separated list of allowed type ids comes from the application
                    ' settings under the key held in TIPOS_ENCARGANTES_OBRA_OFICIAL.
                    sIdTiposEncargantesObraOficial = ConfigurationSettings.AppSettings(TIPOS_ENCARGANTES_OBRA_OFICIAL)
                    If sIdTiposEncargantesObraOficial <> "" Then
                        ' The query returns a row only when the given type is one of the
                        ' configured ids, so the row count alone decides the answer: for example,
                        ' a setting of "3,7" with type 7 gives one row and True, while type 5
                        ' gives no rows and False.
                        oCache.DameTablaSelect(dsetTiposEncargantes, "TIPOS_Encargantes_ObraOficial", sQueryIdTipoEncargantesObraOficial(sidTipoEncargante, sIdTiposEncargantesObraOficial))
                        If dsetTiposEncargantes IsNot Nothing AndAlso dsetTiposEncargantes.Tables(0).Rows.Count > 0 Then
                            bExisteTipoEncargantePermitido = True
                        Else
                            bExisteTipoEncargantePermitido = False
                        End If
                    End If
                End If
            End If
            Return bExisteTipoEncargantePermitido
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oCache = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Binds the colegiados grid read-only to the "Colegiados" table and lays out its columns; it
    ''' does nothing if the table is missing.
    ''' </summary>
    Friend Sub RellenarListViewColegiados()
        Try
            Dim iCont As Integer

            If m_dSetExpediente.Tables("Colegiados") IsNot Nothing Then


                'Introducimos la función del colegiado antes de añadirle los colegiados al listview (por problemas con el resize :colegiados que repiten la misma función).
                PrepararCampoFuncionesColegiado()

                With m_frmMeFormExpediente.dataGridColegiados

                    .SuspendLayout()

                    ' Grouping the binding and column changes between BeginUpdate and EndUpdate
                    ' repaints the grid once at the end instead of after each change.
                    .BeginUpdate(BeginUpdateOptions.Invalidate)
                    .EnableAddNew = False
                    .EnableEdit = False
                    .EnableRemove = False
                    .Bind(m_dSetExpediente.Tables("Colegiados"))

                    .BorderStyle = BorderStyle.FixedSingle

                    .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(3, WinDataGrid.CellTypes.TextBox)


                    ' Columns 1 to 3 get fixed pixel widths, and column 4 is set to zero width
                    ' before every column from 4 up to the bound column count is hidden, so only
                    ' the first few columns ever show.
                    .SetColWidth(1, 1, 38)
                    .SetColWidth(2, 2, 228)
                    .SetColWidth(3, 3, 126)
                    .SetColWidth(4, 4, 0)
                    .SetColHidden(4, .Binder.InternalColumns.Count, True)

                    .BackColor = Color.FromArgb(255, 255, 255)

                    .ChangeLanguage(Language.ResourcesPool.Manager)


                    .EndUpdate(True)

                    .ResumeLayout()
                End With
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Binds the requesting-party grid read-only to the "Encargantes" table in the same way as the
    ''' colegiados grid, with one fewer visible column; it does nothing if the table is missing.
    ''' </summary>
    Private Sub RellenarListViewEncargantes()
        Try
            Dim iCont As Integer

            If m_dSetExpediente.Tables("Encargantes") IsNot Nothing Then
                With m_frmMeFormExpediente.dataGridEncargantes

                    .SuspendLayout()


                    .BeginUpdate(BeginUpdateOptions.Invalidate)

                    .EnableAddNew = False
                    .EnableEdit = False
                    .EnableRemove = False
                    .Bind(m_dSetExpediente.Tables("Encargantes"))

                    .BorderStyle = BorderStyle.FixedSingle


                    .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)

                    ' Centres the first bound column of the grid.
                    .Binder.InternalColumns.Item(0).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Center

                    .SetColWidth(1, 1, 74)
                    .SetColWidth(2, 2, 244)
                    .SetColWidth(3, 3, 0)
                    ' Every column from index 3 onward is hidden, leaving columns 1 and 2 at the
                    ' widths set above.
                    .SetColHidden(3, .Binder.InternalColumns.Count, True)

                    .BackColor = Color.FromArgb(255, 255, 255)
                    .ChangeLanguage(Language.ResourcesPool.Manager)


                    .EndUpdate(True)

                    .ResumeLayout()

                End With

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Comprueba si es un código de expediente y si lo es, selecciona la delegación de almacen para el expediente
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub WinTextBoxAntecedente_LostFocus()
        ' Only for a valid archive case-file code: the first two characters are read as a
        ' delegation code, and the storage combo is set to that delegation unless the prefix
        ' equals the code of delegation id 9. Any exception, including a Substring failure on text
        ' shorter than two characters, is caught and discarded, so losing focus never raises an
        ' error.
        Try

            ' Comprobar si es código TORTAFEN
            If bCompruebaSiEsCodigoArchivoExpedienteTORTAFEN(m_frmMeFormExpediente.WinTextBoxAntecedente.Text.Trim) Then
                ' Si no es del colegio
                ' Obtener el id_entidad_Delegación del código
                If m_frmMeFormExpediente.WinTextBoxAntecedente.Text.Trim.Substring(0, 2).ToUpper() <> DameCodigoDeIdDelegacion(9).ToUpper Then
                    ' Poner en el almacen el id_entidad_delegación
                    m_frmMeFormExpediente.ComboBoxAlmacen.SelectedValue = DameIdDelegacionDeCodigo(m_frmMeFormExpediente.WinTextBoxAntecedente.Text.Trim.Substring(0, 2))
                End If
            End If

        Catch ex As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Devuelve el id_Entidad_Delegacion asociado a un código de delegación a través de la tabla Tipos
    ''' </summary>
    ''' <param name="sCodigoDel">
    ''' Código de la delegación (DELEGACION_ENTIDADES)
    ''' </param>
    Private Function DameIdDelegacionDeCodigo(ByVal sCodigoDel As String) As Integer
        ' Starts at 0, so a code with no matching row returns 0.
        Dim iIdEntidadDel As Integer                ' id_entidad_delegación que se devuelve
        Dim arrayRowsEntidades() As DataRow         ' filas filtradas de la tabla de entidades

        Try

            ' The code is placed inside quotes in a DataTable.Select filter, and the first
            ' matching row supplies the id.
            arrayRowsEntidades = m_dSetTipos.Tables("DATOS_ENTIDADES_COLEGIOS_DELEGACIONES").Select("codigo_Delegacion='" & sCodigoDel & "'")

            If arrayRowsEntidades.GetLength(0) > 0 Then
                iIdEntidadDel = CInt(arrayRowsEntidades(0)("id_entidad_Delegacion"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The return value is assigned in Finally, so on success it is the found id or 0; on
            ' failure the throw still takes priority.
            DameIdDelegacionDeCodigo = iIdEntidadDel
        End Try

    End Function

    ''' <summary>
    ''' Devuelve el código de delegación asociado a un id_entidad_Delegación a través de la tabla Tipos
    ''' </summary>
    ''' <param name="iIdEntidadDel">
    ''' CId de la delegación (DELEGACION_ENTIDADES)
    ''' </param>
    Private Function DameCodigoDeIdDelegacion(ByVal iIdEntidadDel As Integer) As String
        ' Reverse of DameIdDelegacionDeCodigo: it returns the delegation code of the first row
        ' whose id matches.
        Dim sCodigoDel As String
        Dim arrayRowsEntidades() As DataRow         ' filas filtradas de la tabla de entidades

        Try
            ' A failure in the lookup is logged and answered with the default "VD" instead of
            ' being raised, so callers still get a code to compare against.
            Try
                arrayRowsEntidades = m_dSetTipos.Tables("DATOS_ENTIDADES_COLEGIOS_DELEGACIONES").Select("id_entidad_delegacion=" & iIdEntidadDel.ToString)

                If arrayRowsEntidades.GetLength(0) > 0 Then
                    sCodigoDel = CStr(arrayRowsEntidades(0)("codigo_Delegacion"))
                End If
            Catch ex As System.Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                sCodigoDel = "VD"    ' Valor por defecto
            End Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        ' When the lookup succeeds but finds no row, sCodigoDel is never assigned and Nothing is
        ' returned.
        Return sCodigoDel
    End Function

    ''' <summary>
    ''' Returns True on the first document row that has a fecha_visado value and stops scanning
    ''' there; it returns False when there is no dataset, no "Documentos" table, or no dated row.
    ''' </summary>
    Private Function bHayDocumentosVisados() As Boolean
        Try
            Dim bExistenDocumentosVisados As Boolean
            Dim drFilaDoc As DataRow
            If Not m_dSetExpediente Is Nothing AndAlso Not m_dSetExpediente.Tables("Documentos") Is Nothing Then
                For Each drFilaDoc In m_dSetExpediente.Tables("Documentos").Rows
                    If Not drFilaDoc("fecha_visado") Is DBNull.Value Then
                        bExistenDocumentosVisados = True
                        Exit For
                    End If
                Next
            End If
            Return bExistenDocumentosVisados

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Indica si el parámetro es un código de expediente TORTAFEN
    ''' </summary>
    ''' <param name="sCodigo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function bCompruebaSiEsCodigoExpedienteTORTAFEN(ByVal sCodigo As String) As Boolean
        Dim drTipo As DataRow
        Dim bEsCodigoExpedienteTORTAFEN As Boolean
        Dim sEntidadesValidas As String
        Try
            ' When TORNERA is set, "VD" is dropped from the accepted prefixes, so
            ' codes starting with it are rejected.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then
                sEntidadesValidas = "CO|LU|OU|PO|VI|SA|FE|VD"
            Else
                sEntidadesValidas = "CO|LU|OU|PO|VI|SA|FE"
            End If
            ' The code is upper-cased before validation, so lower-case input is matched against
            ' the upper-case pipe-separated prefix list.
            bEsCodigoExpedienteTORTAFEN = Utilidades.CompruebaCodigoExpedienteTORTAFEN(sCodigo.ToUpper, sEntidadesValidas)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return bEsCodigoExpedienteTORTAFEN
    End Function
    ''' <summary>
    ''' Indica si el parámetro es un código de expediente TORTAFEN
    ''' </summary>
    ''' <param name="sCodigo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function bCompruebaSiEsCodigoArchivoExpedienteTORTAFEN(ByVal sCodigo As String) As Boolean
        ' Same prefix list and TORNERA switch as bCompruebaSiEsCodigoExpedienteTORTAFEN, but it
        ' validates through the archive-code check of Utilidades; WinTextBoxAntecedente_LostFocus
        ' relies on it.
        Dim drTipo As DataRow
        Dim bEsCodigoExpedienteTORTAFEN As Boolean
        Dim sEntidadesValidas As String
        Try
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then
                sEntidadesValidas = "CO|LU|OU|PO|VI|SA|FE|VD"
            Else
                sEntidadesValidas = "CO|LU|OU|PO|VI|SA|FE"
            End If
            bEsCodigoExpedienteTORTAFEN = Utilidades.CompruebaCodigoArchivoExpedienteTORTAFEN(sCodigo.ToUpper, sEntidadesValidas)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return bEsCodigoExpedienteTORTAFEN
    End Function

    ''' <summary>
    ''' 'Actuativar el foco en el momento de que salga un cuadro alertando del error 
    ''' </summary>
    ''' <param name="TextboxObject"></param>
    ''' <param name="sMessage"></param>
    ''' <remarks></remarks>
    Private Sub TextboxFocusAfterMessage(ByVal TextboxObject As WinTextBox, ByVal sMessage As String)

        ' Shows the error first and only then selects the whole text and gives the box focus, so
        ' the user can type the corrected value straight over the old one.
        Try
            WinMsgForm.ShowError(sMessage)
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides all ten document-related controls (the grids, lists, pictures and their
    ''' labels) together, so they are never left half visible.
    ''' </summary>
    Private Sub MostrarDatosDeDocumentos(ByVal bMostrar As Boolean)
        Try

            m_frmMeFormExpediente.pictureColegiados.Visible = bMostrar
            m_frmMeFormExpediente.pictureEncargantes.Visible = bMostrar
            m_frmMeFormExpediente.WinListViewDocumentos.Visible = bMostrar
            m_frmMeFormExpediente.dataGridColegiados.Visible = bMostrar
            m_frmMeFormExpediente.dataGridEncargantes.Visible = bMostrar
            m_frmMeFormExpediente.WinListViewDirecciones.Visible = bMostrar
            m_frmMeFormExpediente.labeldocumentos.Visible = bMostrar
            m_frmMeFormExpediente.LabelColegiados.Visible = bMostrar
            m_frmMeFormExpediente.LabelEncargantes.Visible = bMostrar
            m_frmMeFormExpediente.WinLabelDomicilios.Visible = bMostrar

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a SELECT on TIPOS_encargantes that returns a row only when the given type id is in
    ''' the configured list. Every id is parsed with CLng and written back as a number, so a
    ''' non-numeric entry throws and ends as a LogSavedException instead of reaching the SQL text.
    ''' </summary>
    Private Function sQueryIdTipoEncargantesObraOficial(ByVal iIdTipoEncargante As String, ByVal sIdTiposEncargantesObraOficial As String) As String

        Try
            Dim sb As StringBuilder
            Dim sIdsTipos() As String
            Dim iId As Integer
            sb = New StringBuilder(168)

            ' Sólo se admiten identificadores numéricos en la consulta
            sIdsTipos = sIdTiposEncargantesObraOficial.Trim.Split(","c)
            ' Each list entry is trimmed and normalised; for example " 3, 07" becomes "3" and "7".
            For iId = 0 To sIdsTipos.Length - 1
                sIdsTipos(iId) = CLng(sIdsTipos(iId).Trim).ToString
            Next

            sb.Append("SELECT *  ")
            sb.Append(" FROM  TIPOS_encargantes ")
            sb.Append(" WHERE ")
            ' With that list and type 5 the condition reads "id_tipo in (3,7) AND id_tipo= 5",
            ' which matches nothing.
            sb.Append(" TIPOS_encargantes.id_tipo  in (" & String.Join(",", sIdsTipos) & ")")

            sb.Append(" AND TIPOS_encargantes.id_tipo= " & CLng(iIdTipoEncargante).ToString)


            Return sb.ToString
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

#End Region

#Region "Métodos públicos y Funciones públicas"

    ''' <summary>
    ''' A single wizard instance is held at class level and declared WithEvents, so the class can
    ''' handle its events through Handles clauses.
    ''' </summary>
    Private WithEvents m_oFormAsistenteDocNuevo As FormWizardNuevo
    ''' <summary>
    ''' Opens the new-document wizard as a modal dialog for the current case file, choosing its
    ''' title from the two optional commission-notice flags.
    ''' </summary>
    Friend Sub LanzarAsistenteDocumentoNuevo(Optional ByVal bModoComunicacionEncomendaExclusiva As Boolean = False, Optional ByVal bModoComunicacionEncomendaYOtrosTrabajos As Boolean = False)

        Try
            'Los botones se tienen que habilitar al cerrarse sólo si se ha creado un documento.

            Me.m_frmMeFormExpediente.Cursor = Cursors.WaitCursor
            Me.m_frmMeFormExpediente.Refresh()

            ' Any wizard from an earlier call is disposed before a new one is created, so only one
            ' instance holds resources at a time.
            If m_oFormAsistenteDocNuevo IsNot Nothing Then
                m_oFormAsistenteDocNuevo.Dispose()
            End If
            m_oFormAsistenteDocNuevo = Utilidades.GetWizardDocumentoNuevo2(Me.m_frmMeFormExpediente.IdExpediente, m_dSetDatosAsistente, m_dSetTiposAsistente, m_frmMeFormExpediente.CodigoExpediente, bModoComunicacionEncomendaExclusiva, bModoComunicacionEncomendaYOtrosTrabajos)

            m_oFormAsistenteDocNuevo.FormBorderStyle = FormBorderStyle.FixedSingle


            m_oFormAsistenteDocNuevo.ChangeLanguage(Language.ResourcesPool.Manager)
            ' Either flag picks the commission title; when the "and other works" flag is set, the
            ' ordinary new-document title is added after " + ". For example, both flags true gives
            ' the commission text, " + ", the new-document text, and then " en Exp. " followed by
            ' the case-file code.
            If bModoComunicacionEncomendaExclusiva = True Or bModoComunicacionEncomendaYOtrosTrabajos = True Then
                If bModoComunicacionEncomendaYOtrosTrabajos = True Then
                    m_oFormAsistenteDocNuevo.Text = Language.ResourcesPool.GetString("TextFormWizardDocumentoEncargoNuevo") & " + " & Language.ResourcesPool.GetString("TextFormWizardDocumentoNuevo") & " en Exp. " & Me.m_frmMeFormExpediente.CodigoExpediente
                Else
                    m_oFormAsistenteDocNuevo.Text = Language.ResourcesPool.GetString("TextFormWizardDocumentoEncargoNuevo") & " en Exp. " & Me.m_frmMeFormExpediente.CodigoExpediente
                End If

            Else
                m_oFormAsistenteDocNuevo.Text = Language.ResourcesPool.GetString("TextFormWizardDocumentoNuevo") & " en Exp. " & Me.m_frmMeFormExpediente.CodigoExpediente
            End If
            m_oFormAsistenteDocNuevo.BackColor = Color.White
            ' ShowDialog blocks until the wizard closes, so the wait cursor stays on while it is
            ' open.
            m_oFormAsistenteDocNuevo.ShowDialog()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Restoring the cursor in Finally returns it to the default even when building or
            ' showing the wizard fails.
            Me.m_frmMeFormExpediente.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Shows the purge explanation text, with one sentence added according to the
    ''' "Expedientes_Expurgo_Seleccionados" table.
    ''' </summary>
    Friend Sub MostrarInfoExpurgo()
        Try
            Dim sTextoInfo As String
            Dim sCodigoColegiadoSeleccionado As String
            Dim oFormInfo As FormInformacion
            sTextoInfo = Language.ResourcesPool.GetString("TextExplicacionExpurgo")
            ' If the table is absent, only the base text is shown; if it has rows, the first row's
            ' colegiado id is named as the one who selected the case file for rescue; if it is
            ' empty, the text says no one has selected it.
            If m_dSetExpediente.Tables("Expedientes_Expurgo_Seleccionados") IsNot Nothing Then
                If m_dSetExpediente.Tables("Expedientes_Expurgo_Seleccionados").Rows.Count > 0 Then
                    sCodigoColegiadoSeleccionado = CStr(m_dSetExpediente.Tables("Expedientes_Expurgo_Seleccionados").Rows.Item(0).Item(ID_COLEGIADO))
                    sTextoInfo = sTextoInfo & " En todo caso, se trata de un Expediente seleccionado para rescatar por " & sCodigoColegiadoSeleccionado.ToString & "."
                Else
                    sTextoInfo = sTextoInfo & " En todo caso, se trata de un Expediente sin seleccionar para rescatar."
                End If
            End If

            oFormInfo = New FormInformacion("Información", sTextoInfo)
            oFormInfo.ChangeColor()
            oFormInfo.ChangeLanguage(Language.ResourcesPool.Manager)
            oFormInfo.ShowImage = False
            oFormInfo.Width = 550
            oFormInfo.Height = 300
            oFormInfo.StartPosition = FormStartPosition.CenterParent
            oFormInfo.ShowCheck = False
            oFormInfo.ShowCancel = False
            ' Show rather than ShowDialog, so the information box is non-modal and this method
            ' returns at once.
            oFormInfo.Show()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


#End Region

End Class
'Fin de clase public

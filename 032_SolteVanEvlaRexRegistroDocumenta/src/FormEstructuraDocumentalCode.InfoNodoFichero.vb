' Fills the details panel of the document-structure form for the tree node the user selects,
' reading nearly everything from attributes stored on the node through ObtenerValorAtributoEnNodo.
' MostrarInfoDeFichero is the entry point: for a file node it shows dates, then signatures, then
' actions, and for any other node it hides the panel. The signature path either re-reads
' certificates from the file on the server and caches the table back on the node, or shows the
' signatures already stored there. ComprobarTipoExpedienteEnNuevoModelo scans the expedient's
' documents to build a work-type description with DameTipoEncomenda and stores it on the root
' node. Each method logs an unexpected exception through LogClient once and rethrows it as
' LogSavedException, letting an existing LogSavedException pass through untouched.
Option Strict Off
Option Explicit On
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes


Imports Generic.UtilityForms
Imports System.Windows.Forms
Imports Gui
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security.Permisos
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports System.Drawing
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Avisos
Imports Generic.DataManager
Imports System.Linq
Imports Generic.Databases


Partial Public Class FormEstructuraDocumentalCode



    ''' <summary>
    ''' Eliminao el codein de MostrarInfoDeFichero
    ''' Incorporamos mostrar accines
    ''' </summary>
    ''' <param name="otreeNodeFichero"></param>
    ''' <param name="bRefrescarFirmas"></param>
    ''' <param name="bMantenerVisibleListaArchivos"></param>
    Friend Sub MostrarInfoDeFichero(ByVal otreeNodeFichero As TreeNode, ByVal bRefrescarFirmas As Boolean, ByVal bMantenerVisibleListaArchivos As Boolean)
        ' Attribute values come back as Object and are compared, combined and assigned late-bound,
        ' which relies on Option Strict Off.
        Try

            ' Only nodes whose TipoNodo attribute is Fichero get the details panel; every other
            ' node type falls to the Else branch, which hides the panel again.
            If ObtenerValorAtributoEnNodo(otreeNodeFichero, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then

                m_frm.groupArchivos.text = " Detalles "

                'seleccionado un documento o archivo 
                'cargamos las diferentes partes del panel de detalles

                m_frm.groupArchivos.Refresh()

                ' The signature list is emptied before anything is loaded, so signatures from the
                ' previously selected file never stay on screen, even when this call does not
                ' reload them.
                m_frm.WinListViewFirmasArchivo.Items.Clear()
                MostrarInfoFechasDeNodofichero(otreeNodeFichero)

                m_frm.groupArchivos.Refresh()



                ' When the caller passes False the signatures are not evaluated, which avoids the
                ' server round trip in MostrarFirmasDeNodofichero, and the list stays empty.
                If bRefrescarFirmas Then


                    MostrarFirmasDeNodofichero(otreeNodeFichero)

                Else

                    ' Incidencia Oficina 0000216		
                    If m_frm.WinListViewFirmasArchivo.Items IsNot Nothing AndAlso m_frm.WinListViewFirmasArchivo.Items.Count > 0 Then
                        m_frm.WinListViewFirmasArchivo.Items.Clear()
                    End If


                End If

                m_frm.groupArchivos.Refresh()

                ' The actions label and list are shown and filled only when
                ' m_bHayTrabajoProfesional is set; otherwise both are hidden and the node's action
                ' data is not read.
                If m_bHayTrabajoProfesional Then
                    m_frm.labelAcciones.Visible = True
                    m_frm.WinListViewAcciones.Visible = True
                    MostrarAccionesDeNodofichero(otreeNodeFichero)
                Else
                    m_frm.labelAcciones.Visible = False
                    m_frm.WinListViewAcciones.Visible = False

                End If

                ' The file-list visibility is applied only when the group switches from hidden to
                ' visible; if the group is already showing, bMantenerVisibleListaArchivos has no
                ' effect.
                If m_frm.groupArchivos.Visible = False Then
                    m_frm.groupArchivos.Visible = True
                    m_frm.listViewDetalles.Visible = bMantenerVisibleListaArchivos
                End If

                m_frm.groupArchivos.Refresh()


            Else

                ' Mirror of the branch above: leaving a file node hides the details group and
                ' always brings back the detail list view.
                If m_frm.groupArchivos.Visible = True Then
                    m_frm.groupArchivos.Visible = False
                    m_frm.listViewDetalles.Visible = True
                End If
            End If

        Catch ex As LogSavedException

            ' Already logged further down, so it is passed on as is rather than being logged a
            ' second time.
            Throw (ex)
        Catch exGeneral As Exception

            LogClient.SaveErrorInRemoteLogFile(exGeneral)
            Throw (New LogSavedException())
        End Try
    End Sub
    ''' <summary>
    ''' Binds the DataTable kept on the node under DatosAccionesEstructura to the actions list,
    ''' showing only the first two columns and painting every row with the same icon and colour.
    ''' With no table, it only clears the old items and leaves visibility to the caller.
    ''' </summary>
    Private Sub MostrarAccionesDeNodofichero(ByVal oTreeNodefichero As TreeNode)
        Dim dTableDatosAcciones As DataTable
        Dim oListItem As ListViewItem

        Dim iColumnIndex As Integer
        Try
            dTableDatosAcciones = ObtenerValorAtributoEnNodo(oTreeNodefichero, TipoAtributos.DatosAccionesEstructura)

            ' The back colour is applied before the null check, so the list takes the user colour
            ' even when there are no actions.
            m_frm.WinListViewAcciones.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)

            If dTableDatosAcciones IsNot Nothing Then
                ' BeginUpdate and EndUpdate bracket the binding and the width and item changes, so
                ' the list repaints once rather than after each change.
                m_frm.WinListViewAcciones.BeginUpdate()
                m_frm.WinListViewAcciones.Bind(dTableDatosAcciones)

                ' Every column from index 2 onward is given zero width, which hides it while
                ' keeping its data in the items. If Bind yields only two columns the loop does not
                ' run, but Columns(1) below still needs at least two.
                For iColumnIndex = 2 To m_frm.WinListViewAcciones.Columns.Count - 1
                    m_frm.WinListViewAcciones.Columns(iColumnIndex).Width = 0
                Next

                m_frm.WinListViewAcciones.Columns(0).Width = 90
                m_frm.WinListViewAcciones.Columns(1).Width = 270


                ' Every action row gets image index 7 and the m_colorNodoEnvioCompleto colour;
                ' nothing in the row changes which icon is used.
                For Each oListItem In m_frm.WinListViewAcciones.Items

                    oListItem.ImageIndex = 7

                    oListItem.ForeColor = m_colorNodoEnvioCompleto
                Next

                m_frm.WinListViewAcciones.Visible = True
                m_frm.WinListViewAcciones.BringToFront()
                m_frm.WinListViewAcciones.EndUpdate()
            Else
                If m_frm.WinListViewAcciones.Items IsNot Nothing AndAlso m_frm.WinListViewAcciones.Items.Count > 0 Then
                    m_frm.WinListViewAcciones.Items.Clear()
                End If

            End If

        Catch ex As LogSavedException

            Throw (ex)
        Catch exGeneral As Exception

            LogClient.SaveErrorInRemoteLogFile(exGeneral)
            Throw (New LogSavedException())
        End Try
    End Sub

    ''' <summary>
    ''' Derives the work-type description of the expedient from its "documentos" table and stores
    ''' the group id, the description and the encomienda id on the root tree node. It also shows the
    ''' description in WinLinkLabeInfo. It returns "" when the dataset or table is missing or no
    ''' document qualifies.
    ''' </summary>
    Private Function ComprobarTipoExpedienteEnNuevoModelo() As String
        Dim iIdtipogrupotematico As ComponentesDeServidor.Constantes.tiposGrupostematicos
        Dim iIdTipoTramitacionMunicipal As ComponentesDeServidor.Constantes.tiposAutorizacionMunicipal
        Dim iIdEncomendaExpedienteEncuestaTrabajoProfesional As Integer
        Dim strDescripcion As String = ""

        Try
            If Not m_dSetExpediente Is Nothing AndAlso Not m_dSetExpediente.Tables("documentos") Is Nothing Then

                '
                '  se filtra el tipo de expediente  20072011
                '
                Dim dRow As DataRow

                ' Reset before the scan. Once set inside the loop it is never cleared again, so
                ' every later non-annulled row is considered even if its group column is null.
                m_bHayDocumentosNuevoModelo = False

                For Each dRow In m_dSetExpediente.Tables("documentos").Rows

                    ' Only documents with an id below 200 take part; all other rows are skipped
                    ' entirely.
                    If (dRow("id_documento") < 200) Then
                        'nuevo modelo 20072011

                        If (dRow("anulado") Is DBNull.Value And (Not dRow("id_tipo_grupo_obra") Is DBNull.Value)) Then
                            m_bHayDocumentosNuevoModelo = True
                        End If

                        If m_bHayDocumentosNuevoModelo = True Then

                            If dRow("anulado") Is DBNull.Value Then


                                ' The first qualifying row sets the group while the group is still
                                ' 0, and later rows replace it only if they carry fecha_visado.
                                ' Example: non-annulled rows A (group 3, no visado), B (group 5,
                                ' visado) and C (group 7, no visado) give 3, then 5, and C is
                                ' skipped, so 5 is kept; among several visado rows the last one
                                ' wins.
                                If (iIdtipogrupotematico = 0) OrElse (iIdtipogrupotematico > 0 AndAlso Not dRow("fecha_visado") Is DBNull.Value) Then
                                    iIdtipogrupotematico = dRow("id_tipo_grupo_obra")
                                    iIdTipoTramitacionMunicipal = dRow("Id_Tipo_autorizacion_Municipal")
                                    ' A null id_doc_encomenda becomes 0 through Isnull, so the
                                    ' attribute stored below always has a value.
                                    iIdEncomendaExpedienteEncuestaTrabajoProfesional = Isnull(dRow("id_doc_encomenda"), 0)
                                End If

                            End If


                        End If
                    End If


                Next
                ' The root node's description is reset to "" first, so a description from an
                ' earlier run does not survive when no new-model document is found.
                AsignarAtributoANodo(m_frm.treeEstructura.Nodes(0), "TipologiaTrabajo", TipoAtributos.TipologiaTrabajo, True, GetType(String), "")

                If m_bHayDocumentosNuevoModelo = True Then

                    strDescripcion = DameTipoEncomenda(iIdtipogrupotematico, iIdTipoTramitacionMunicipal)


                    AsignarAtributoANodo(m_frm.treeEstructura.Nodes(0), "IdGrupoObra", TipoAtributos.IdTipoGrupoTematico, True, GetType(Short), iIdtipogrupotematico)
                    AsignarAtributoANodo(m_frm.treeEstructura.Nodes(0), "TipologiaTrabajo", TipoAtributos.TipologiaTrabajo, True, GetType(String), strDescripcion)


                    ' The encomienda id is an Integer but is registered with type String in the
                    ' attribute definition.
                    AsignarAtributoANodo(m_frm.treeEstructura.Nodes(0), "IdDocEncomenda", TipoAtributos.IdDocEncomenda, True, GetType(String), iIdEncomendaExpedienteEncuestaTrabajoProfesional)

                    m_frm.WinLinkLabeInfo.Text = strDescripcion
                    m_frm.WinLinkLabeInfo.LinkColor = Drawing.Color.Gray
                    m_frm.WinLinkLabeInfo.Font = m_FontBold

                End If

                ' The label is shown only for a non-empty description; if the lookup returned an
                ' empty name, the label is hidden even though the attributes were written.
                If strDescripcion <> "" Then
                    m_frm.WinLinkLabeInfo.Visible = True
                Else
                    m_frm.WinLinkLabeInfo.Visible = False

                End If


            End If

        Catch ex As LogSavedException

            Throw (ex)
        Catch exGeneral As Exception
            LogClient.SaveErrorInRemoteLogFile(exGeneral)
            Throw (New LogSavedException())
        Finally

        End Try
        ' Returns the same text that was put on the root node and the label, or "" when nothing
        ' qualified.
        Return strDescripcion
    End Function

    ''' <summary>
    ''' Builds the description "group name" or "group name &gt; municipal authorization name" from
    ''' two lookup tables loaded in the current UI language. The municipal part is added only when
    ''' its id is non-zero.
    ''' </summary>
    Private Function DameTipoEncomenda(ByVal iIdtipogrupotematico As ComponentesDeServidor.Constantes.tiposGrupostematicos, ByVal iIdTipotramitacionMunicipal As ComponentesDeServidor.Constantes.tiposAutorizacionMunicipal) As String
        Dim ds As New DataSet
        Dim oCache As CacheBDCliente
        Dim strDescripcion As String

        Try
            ' A fresh CacheBDCliente and DataSet are used on each call, so both lookup tables are
            ' requested again every time.
            oCache = New CacheBDCliente
            oCache.DameTablaEnIdioma(ds, "Tipos_Wizard_Grupos_Tematicos", "Id_Tipo_Grupo_Tematico", ResourcesPool.ActualLanguage)
            oCache.DameTablaEnIdioma(ds, "Tipos_Autorizacion_Municipal", "Id_Tipo_autorizacion_Municipal", ResourcesPool.ActualLanguage)


            ' Select(...)(0) takes the first match; if the id has no row, indexing the empty array
            ' throws, and that error is logged and rethrown as LogSavedException.
            strDescripcion = ds.Tables("Tipos_Wizard_Grupos_Tematicos").Select("Tipos_Wizard_Grupos_Tematicos.Id_Tipo_Grupo_Tematico=" & CStr(iIdtipogrupotematico))(0).Item("Nombre")

            ' Example: group 5 with municipal id 0 yields just the group's Nombre; with municipal
            ' id 2 it yields the group's Nombre, then " > ", then the Nombre of authorization 2.
            If CInt(iIdTipotramitacionMunicipal) <> 0 Then
                strDescripcion &= " > " & ds.Tables("Tipos_Autorizacion_Municipal").Select("Tipos_Autorizacion_Municipal.Id_Tipo_autorizacion_Municipal=" & CStr(iIdTipotramitacionMunicipal))(0).Item("Nombre")
            End If

        Catch ex As LogSavedException

            Throw (ex)
        Catch exGeneral As Exception
            LogClient.SaveErrorInRemoteLogFile(exGeneral)
            Throw (New LogSavedException())
        Finally

        End Try


        Return strDescripcion
    End Function


    ''' <summary>
    ''' Writes the node's incorporation date and, if present, its removal date into the detail
    ''' labels; the removal labels are hidden when there is no end date.
    ''' </summary>
    Private Sub MostrarInfoFechasDeNodofichero(ByVal oTreeNodeFichero As TreeNode)
        Try
            'info fechas
            m_frm.labelFechaIncorporacionValor.ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
            m_frm.labelFechaIncorporacionValor.Text = ObtenerValorAtributoEnNodo(oTreeNodeFichero, TipoAtributos.EstructuraFechaInicial)


            m_frm.labelFechaIncorporacionValor.ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)


            ' The end date is checked for both Nothing and DBNull before it is written, because
            ' converting DBNull to the label's String text would throw.
            If Not ObtenerValorAtributoEnNodo(oTreeNodeFichero, TipoAtributos.EstructuraFechaFinal) Is Nothing AndAlso Not ObtenerValorAtributoEnNodo(oTreeNodeFichero, TipoAtributos.EstructuraFechaFinal) Is DBNull.Value Then
                m_frm.labelFechaEliminado.Visible = True
                m_frm.labelFechaEliminadoValor.Visible = True
                m_frm.labelFechaEliminadoValor.Text = ObtenerValorAtributoEnNodo(oTreeNodeFichero, TipoAtributos.EstructuraFechaFinal)
                m_frm.labelFechaEliminadoValor.ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
                ' BringToFront and Show make sure the value label is not covered by other controls
                ' in the panel when it reappears.
                m_frm.labelFechaEliminadoValor.BringToFront()
                m_frm.labelFechaEliminadoValor.Show()


            Else
                m_frm.labelFechaEliminado.Visible = False
                m_frm.labelFechaEliminadoValor.Visible = False
            End If

        Catch ex As LogSavedException

            Throw (ex)
        Catch exGeneral As Exception
            LogClient.SaveErrorInRemoteLogFile(exGeneral)
            Throw (New LogSavedException())
        End Try
    End Sub
    ''' <summary>
    ''' Converts a raw signature table into the fixed seven-column layout bound to the signature
    ''' list. The column order matters because MostrarFirmasDeNodofichero sets widths and reads the
    ''' CA code by column index. A Nothing input returns the empty seven-column table.
    ''' </summary>
    Private Function PrepararDatosFirmasArchivoParaListView(ByVal dTableDatosFirmas As DataTable) As DataTable
        Dim dRowFirmas As DataRow
        Dim dRowFirmasParaListView As DataRow
        Dim dTableFirmasParaListView As DataTable


        Try
            dTableFirmasParaListView = New DataTable
            dTableFirmasParaListView.Columns.Add("Nombre")
            dTableFirmasParaListView.Columns.Add("Nif")


            ' CA lands at index 2, the column MostrarFirmasDeNodofichero hides and uses to choose
            ' each row's icon.
            dTableFirmasParaListView.Columns.Add("CA")
            dTableFirmasParaListView.Columns.Add("NombreCa")


            dTableFirmasParaListView.Columns.Add("NumeroSerie")
            dTableFirmasParaListView.Columns.Add("FechaInicioValidez")
            dTableFirmasParaListView.Columns.Add("FechaFinValidez")


            If dTableDatosFirmas IsNot Nothing Then

                For Each dRowFirmas In dTableDatosFirmas.Rows
                    dRowFirmasParaListView = dTableFirmasParaListView.NewRow

                    ' For name, NIF and CA name, the value read from the file ("...EnArchivo") is
                    ' preferred when the source has that column and it is neither DBNull nor
                    ' empty; otherwise the plain column is used, so the plain columns must exist
                    ' in the source.
                    If dTableDatosFirmas.Columns.Contains("NombreEnArchivo") AndAlso dRowFirmas("NombreEnArchivo") IsNot DBNull.Value AndAlso dRowFirmas("NombreEnArchivo") <> "" Then
                        dRowFirmasParaListView("Nombre") = dRowFirmas("NombreEnArchivo")
                    Else
                        dRowFirmasParaListView("Nombre") = dRowFirmas("Nombre")
                    End If


                    If dTableDatosFirmas.Columns.Contains("NifEnArchivo") AndAlso dRowFirmas("NifEnArchivo") IsNot DBNull.Value AndAlso dRowFirmas("NifEnArchivo") <> "" Then
                        dRowFirmasParaListView("Nif") = dRowFirmas("NifEnArchivo")
                    Else
                        dRowFirmasParaListView("Nif") = dRowFirmas("Nif")
                    End If

                    If dTableDatosFirmas.Columns.Contains("NombreCaEnArchivo") AndAlso dRowFirmas("NombreCaEnArchivo") IsNot DBNull.Value AndAlso dRowFirmas("NombreCaEnArchivo") <> "" Then
                        dRowFirmasParaListView("NombreCa") = dRowFirmas("NombreCaEnArchivo")
                    Else
                        dRowFirmasParaListView("NombreCa") = dRowFirmas("NombreCa")
                    End If


                    dRowFirmasParaListView("NumeroSerie") = dRowFirmas("NumeroSerie")
                    dRowFirmasParaListView("CA") = dRowFirmas("CA")
                    If dTableDatosFirmas.Columns.Contains("fechainiciovalidezcertificado") Then
                        ' DataTable column lookup ignores case here, so "fechainiciovalidez" fills
                        ' the FechaInicioValidez column; without the source column the date stays
                        ' empty.
                        dRowFirmasParaListView("fechainiciovalidez") = dRowFirmas("fechainiciovalidezcertificado")

                    End If

                    If dTableDatosFirmas.Columns.Contains("fechafinvalidezcertificado") Then
                        dRowFirmasParaListView("fechafinvalidez") = dRowFirmas("fechafinvalidezcertificado")
                    End If

                    dTableFirmasParaListView.Rows.Add(dRowFirmasParaListView)
                Next

            End If
        Catch ex As LogSavedException

            Throw (ex)
        Catch exGeneral As Exception
            LogClient.SaveErrorInRemoteLogFile(exGeneral)
            Throw (New LogSavedException())
        End Try

        Return dTableFirmasParaListView

    End Function

    ''' <summary>
    ''' Loads the selected file's signatures into the list and picks an icon per certificate
    ''' authority code. For externally signed files it evaluates the file on the server once and
    ''' caches the result on the node; otherwise it shows stored signatures, plus the visado
    ''' signatures read from the file.
    ''' </summary>
    Private Sub MostrarFirmasDeNodofichero(ByVal oTreeNodeArchivo As TreeNode)
        Dim oListItemFirma As ListViewItem
        Dim dTablaFirmasParaListView As DataTable
        Dim dTablaFirmas As DataTable
        Dim cacheGestion As New EstructuraDocumental
        Dim strRutacomprobacionfirma As String
        Dim firmasCert As ComponentesDeServidor.Seguridad.CertificadoTORTAFENServidor
        Dim ex As Exception

        Try
            m_frm.groupArchivos.Refresh()


            ' Comprobado para la O.2678
            If (ObtenerValorAtributoEnNodo(oTreeNodeArchivo, TipoAtributos.Visado) Or ObtenerValorAtributoEnNodo(oTreeNodeArchivo, TipoAtributos.ImportadaVersionProcedencia) Or Not TORNERA) AndAlso ObtenerValorAtributoEnNodo(oTreeNodeArchivo, TipoAtributos.TipoFirma) = ComponentesDeServidor.Constantes.TiposFirma.PorFuera Then
                ' The evaluated table is cached on the node under DatosFirmasEvaluadasArchivo, so
                ' selecting the same file again skips the server check.
                If ObtenerValorAtributoEnNodo(oTreeNodeArchivo, TipoAtributos.DatosFirmasEvaluadasArchivo) Is Nothing Then

                    ' The wait cursor covers the server check; the Finally block restores the
                    ' default cursor even when the check throws.
                    m_frm.Cursor = Cursors.WaitCursor
                    firmasCert = New ComponentesDeServidor.Seguridad.CertificadoTORTAFENServidor
                    ' The same base path is joined to ArchivoRutaServidor with
                    ' TORNERA and to ArchivoRutaServidorAcceso without it, both here
                    ' and in the visado branch below.
                    If TORNERA Then
                        strRutacomprobacionfirma = cacheGestion.DameRutaBaseEstructuraDocumental() & "\" & ObtenerValorAtributoEnNodo(oTreeNodeArchivo, TipoAtributos.ArchivoRutaServidor)
                    Else
                        strRutacomprobacionfirma = cacheGestion.DameRutaBaseEstructuraDocumental() & "\" & ObtenerValorAtributoEnNodo(oTreeNodeArchivo, TipoAtributos.ArchivoRutaServidorAcceso)
                    End If

                    dTablaFirmas = firmasCert.GetCertificadosArchivoGenerico(strRutacomprobacionfirma)
                    AsignarAtributoANodo(oTreeNodeArchivo, "DatosFirmasEvaluadasArchivo", TipoAtributos.DatosFirmasEvaluadasArchivo, False, GetType(DataTable), dTablaFirmas)
                    m_frm.Cursor = Cursors.Default
                End If

                dTablaFirmasParaListView = PrepararDatosFirmasArchivoParaListView(ObtenerValorAtributoEnNodo(oTreeNodeArchivo, TipoAtributos.DatosFirmasEvaluadasArchivo))

            Else
                'Unificamos mostrar firmas de archivos recuperadas de Base y enviadas del cliente
                'Sin reevaluar firmas
                dTablaFirmasParaListView = PrepararDatosFirmasArchivoParaListView(ObtenerValorAtributoEnNodo(oTreeNodeArchivo, TipoAtributos.DatosFirmasArchivo))

                ' Visado files also get the signatures present in the file itself; the identity
                ' columns are removed from that table before its rows are appended to the list
                ' table.
                If ObtenerValorAtributoEnNodo(oTreeNodeArchivo, TipoAtributos.Visado) Then
                    'añadimos las firmas utilizadas en el visado

                    Try
                        firmasCert = New ComponentesDeServidor.Seguridad.CertificadoTORTAFENServidor

                        If TORNERA Then
                            strRutacomprobacionfirma = cacheGestion.DameRutaBaseEstructuraDocumental() & "\" & ObtenerValorAtributoEnNodo(oTreeNodeArchivo, TipoAtributos.ArchivoRutaServidor)
                        Else
                            strRutacomprobacionfirma = cacheGestion.DameRutaBaseEstructuraDocumental() & "\" & ObtenerValorAtributoEnNodo(oTreeNodeArchivo, TipoAtributos.ArchivoRutaServidorAcceso)
                        End If


                        ' Any failure inside this inner Try is silently dropped, so the stored
                        ' signatures are still shown when reading the file's certificates fails.
                        dTablaFirmas = firmasCert.GetCertificadosArchivoGenerico(strRutacomprobacionfirma)

                        Generic.ServiceComponents.Utilities.DeleteColumnsFromTable(dTablaFirmas, New String() {"Nombre", "CA", "NIF", "NombreCA", "NumeroSerie"})


                        Generic.ServiceComponents.Utilities.AppendRowsToDataTable(dTablaFirmasParaListView, dTablaFirmas)


                    Catch ex

                    End Try

                End If

            End If


            ' The table from PrepararDatosFirmasArchivoParaListView always has seven columns,
            ' which is why indices 0 to 6 can be sized directly; column 2, the CA code, is hidden
            ' with zero width.
            If Not dTablaFirmasParaListView Is Nothing Then
                m_frm.WinListViewFirmasArchivo.Bind(dTablaFirmasParaListView)

                m_frm.WinListViewFirmasArchivo.Columns(0).Width = 170
                m_frm.WinListViewFirmasArchivo.Columns(1).Width = 80
                m_frm.WinListViewFirmasArchivo.Columns(3).Width = 140
                m_frm.WinListViewFirmasArchivo.Columns(4).Width = 80
                m_frm.WinListViewFirmasArchivo.Columns(2).Width = 0
                m_frm.WinListViewFirmasArchivo.Columns(5).Width = 85
                m_frm.WinListViewFirmasArchivo.Columns(6).Width = 80


                For Each oListItemFirma In m_frm.WinListViewFirmasArchivo.Items
                    ' A leading space is added to the first column's text of every row.
                    oListItemFirma.SubItems(0).Text = " " & oListItemFirma.SubItems(0).Text
                    oListItemFirma.ImageIndex = -1

                    ' The icon comes from the CA code: 1 gives 31, 2 gives 32, 3 gives 35, 4 and 7
                    ' give 33, and 5 gives 34. Any other code gives 30 if it appears in
                    ' Tipos_entidades_certificadoras of the form's m_dSetTipos, otherwise 36. An
                    ' empty code also gives 36.
                    If oListItemFirma.SubItems(2).Text <> "" Then

                        Select Case oListItemFirma.SubItems(2).Text


                            Case "1"


                                oListItemFirma.ImageIndex = 31

                            Case "4"

                                oListItemFirma.ImageIndex = 33

                            Case "7"

                                oListItemFirma.ImageIndex = 33

                            Case "2"


                                oListItemFirma.ImageIndex = 32

                            Case "5"

                                oListItemFirma.ImageIndex = 34

                            Case "3"

                                oListItemFirma.ImageIndex = 35

                            Case Else
                                ' The code text is placed unquoted into the filter expression, so
                                ' it is compared as a number against id_entidad_certificadora; for
                                ' example, "9" gives 30 only if a row with id 9 exists.
                                If oListItemFirma.SubItems(2).Text <> "" AndAlso m_frm.m_dSetTipos.Tables("Tipos_entidades_certificadoras").Select("id_entidad_certificadora = " & oListItemFirma.SubItems(2).Text).GetLength(0) > 0 Then
                                    oListItemFirma.ImageIndex = 30
                                Else
                                    oListItemFirma.ImageIndex = 36
                                End If

                        End Select

                    Else
                        ' sin certificado
                        oListItemFirma.ImageIndex = 36

                    End If

                    oListItemFirma.ForeColor = Color.Black

                Next
            Else
                ' Incidencia Oficina 0000216		
                If m_frm.WinListViewFirmasArchivo.Items IsNot Nothing AndAlso m_frm.WinListViewFirmasArchivo.Items.Count > 0 Then
                    m_frm.WinListViewFirmasArchivo.Items.Clear()
                End If


            End If

            ' After signatures are shown the group caption is drawn in red, and nothing in this
            ' file sets it back.
            m_frm.groupArchivos.ForeColor = Color.FromArgb(255, 0, 0)
            m_frm.groupArchivos.Refresh()

        Catch exLogSaved As LogSavedException
            Throw (exLogSaved)
        Catch exGeneral As Exception
            LogClient.SaveErrorInRemoteLogFile(exGeneral)
            Throw (New LogSavedException)
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Returns the oArrayRecursosImagenesTraza entry at the selected node's ImageIndex. With no
    ''' node selected, the function's default value of Nothing is returned. An ImageIndex outside
    ''' the array raises an error that is logged and rethrown as LogSavedException.
    ''' </summary>
    Private Function DameImageDeNode() As String
        Try
            If m_frm.treeEstructura.SelectedNode IsNot Nothing Then
                DameImageDeNode = oArrayRecursosImagenesTraza(m_frm.treeEstructura.SelectedNode.ImageIndex)
            End If

        Catch ex As LogSavedException

            Throw (ex)
        Catch exGeneral As Exception
            LogClient.SaveErrorInRemoteLogFile(exGeneral)
            Throw (New LogSavedException())
        End Try

    End Function

End Class

#Region "Imports"

Imports System
Imports System.Data
Imports System.Drawing
Imports System.Collections
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Configuration
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms
Imports Gui
Imports Generic.ServiceComponents
Imports Generic.Log.Client
Imports Generic.Log.Client.LogClient
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica

#End Region


''' <summary>
''' Code behind FormColasTrabajo. It builds the tree of pending and finished queues with their
''' counts and lists the selected queue's documents. It also refreshes them from a background
''' timer thread and records drag moves between queues. Every handler rethrows a
''' LogSavedException as is, and logs any other error once before wrapping it, so callers only
''' see LogSavedException.
''' </summary>
Friend Class FormColasTrabajoCode

#Region "Constantes"

    '1 segundo
    Const ONE_SECOND As Integer = 1000
    Const DELEGACION_DIGITAL As String = "CodDelegacionDigital"

#End Region

#Region " Declarations "

    ''' <summary>
    ''' Refresh does nothing while this is False: until Load has built the tree, and while the
    ''' click handlers set the office combo themselves.
    ''' </summary>
    Private m_bLanzarEvento As Boolean
    Private m_dSetColasCount As DataSet
    Private m_iIdDelegacionActual As Integer
    ''' <summary>
    ''' Background thread that calls Refresh every m_iPeriodoRefrescoDelHilo seconds; it is
    ''' replaced by a new one once it has ended.
    ''' </summary>
    Private m_oThreadRefresh As Thread
    Private m_oTreeNode As TreeNode       'treeNode seleccionado en la funcion LoadColaTrabajo

    'Formulario de las colas de trabajo
    Private m_frmFormColaTrabajos As FormColasTrabajo

    ' DataTable de los elementos en las colas de trabajo
    Private m_dTableElementos As DataTable

    ' Seguimiento del treeNode origen del drag.
    Private m_oNodoInicioDrag As TreeNode

    ''' <summary>
    ''' Number of columns EstablecerAnchosColumnas expects before setting widths by position.
    ''' </summary>
    Private Enum NumColumns              ' Número de columnas
        Num = 8
    End Enum

    ''' <summary>
    ''' Positions of the columns in the list, also used as subitem indexes when rows are copied.
    ''' </summary>
    Private Enum Columns                 ' Identificadores de las columnas
        Id_Expediente = 0
        Id_Documento = 1
        Documento_Codigo = 2
        Documento_Titulo = 3
        Fecha_Entrada = 4
        Fecha_Visado = 5
        id_Nombre_Usuario = 6
        Delegacion_entrega = 7
    End Enum

    ''' <summary>
    ''' Widths in pixels; 0 keeps a column in the list but hides it.
    ''' </summary>
    Private Enum ColumnsWidth            ' Anchos de las columnas
        Documento_Titulo = 260
        Documento_Codigo = 100
        Fecha_Entrada = 85
        Fecha_Visado = 85
        id_Nombre_Usuario = 0
        id_Delegacion_entrega = 0
    End Enum

    '*********************
    Private m_iCuentaHiloRefresco As Integer
    '*********************
    Private m_iCurrentLanguage As Integer

    ''' <summary>
    ''' Lets the refresh thread invoke Refresh on the form's thread.
    ''' </summary>
    Private Delegate Sub FunctionRefresh()
#End Region

#Region " Constructor "

    ''' <summary>
    ''' Captures the current language so ChangeLanguage can tell when it has changed.
    ''' </summary>
    Sub New(ByRef frmFormColaTrabajos As FormColasTrabajo)
        MyBase.New()
        Try
            m_frmFormColaTrabajos = frmFormColaTrabajos
            m_frmFormColaTrabajos.FormId = "ColasTrabajo"
            m_iCurrentLanguage = ResourcesPool.ActualLanguage
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Builds the filters and the tree once. The order of the tree nodes must match the order
    ''' of the count tables returned for the queues.
    ''' </summary>
    Friend Sub Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim tmpI As Integer
            Dim DiasDesplazamiento As Double
            Dim cant As Integer
            Dim i As Integer
            Dim oTreeNode As TreeNode
            Dim oTreeFather As TreeNode

            'Establecemos el periodo de visualizacion de las colas de trabajo
            If IsNumeric(System.Configuration.ConfigurationSettings.AppSettings.Item("PeriodoVisualizacionColas")) Then
                ' A numeric setting N starts the range N days before now; for example, 30
                ' gives now minus 30 days. Otherwise the start picker keeps whatever state it
                ' already has.
                DiasDesplazamiento = CDbl(System.Configuration.ConfigurationSettings.AppSettings.Item("PeriodoVisualizacionColas"))
                m_frmFormColaTrabajos.WinDateTimePickerFechaEntradaI.Checked = True
                m_frmFormColaTrabajos.WinDateTimePickerFechaEntradaI.Value = Now.AddDays(-DiasDesplazamiento)
            End If
            ' The end picker always starts unchecked, so DameFechaEntradaFinal returns an
            ' empty string.
            m_frmFormColaTrabajos.WinDateTimePickerFechaEntradaF.Checked = False

            'Se cargan las delegaciones
            CargaComboDelegaciones()

            'Seleccionamos la delegacion del usuario
            m_frmFormColaTrabajos.cboDelegacion.SelectedValue = EstadoDeUsuario.CodigoDelegacion

            'Se carga la lista de delegados en funcion de la primera delegacion del combo
            CargaComboUsuariosDelegaciones()

            'Establecemos los nodos del informe
            m_frmFormColaTrabajos.cboUsuariosDelegacion.SelectedValue = Nothing

            cant = m_frmFormColaTrabajos.m_oColaTrabajos.Length + m_frmFormColaTrabajos.m_oColaTrabajosFinales.Length
            ' One slot per queue node: pending queues at 0 to P-1, final queues at P to P+F-1.
            ' Example: 6 and 2 queues give eight slots, 0 to 7. With no queues at all, ReDim
            ' to -1 leaves an empty array.
            ReDim m_frmFormColaTrabajos.m_aTreeNodes(cant - 1)

            'el padre de las colas de trabajos del informe
            oTreeFather = m_frmFormColaTrabajos.treeViewColas.Nodes.Add(ResourcesPool.GetString("TextDocsPendientes") & "  ")

            'Obtener los count de las colas
            dSetGetColasTrabajoCount(New Number(m_frmFormColaTrabajos.cboDelegacion.SelectedValue), DameFechaEntradaInicial(), DameFechaEntradaFinal(), DameEntidadUsuario())

            For tmpI = 0 To m_frmFormColaTrabajos.m_oColaTrabajos.Length - 1
                ' Añadimos el nodo del informe (como hijo del nodo del padre m_oTreeFather)
                oTreeNode = New TreeNode
                ' The bracketed count at the end of the text is the part CambiaCountTreeNode
                ' later rewrites.
                oTreeNode.Text = ResourcesPool.GetString(m_frmFormColaTrabajos.m_oColaTrabajos(tmpI).ResourceKey) & " (" & iCountColaFromdSet(tmpI) & ")"
                oTreeNode.Tag = m_frmFormColaTrabajos.m_oColaTrabajos(tmpI)

                m_frmFormColaTrabajos.m_aTreeNodes(tmpI) = oTreeNode
                oTreeFather.Nodes.Add(oTreeNode)
            Next

            'el padre de las colas de trabajos finales del informe
            oTreeFather = m_frmFormColaTrabajos.treeViewColas.Nodes.Add(ResourcesPool.GetString("TextDocsFinalizados") & "  ")

            For i = 0 To m_frmFormColaTrabajos.m_oColaTrabajosFinales.Length - 1
                ' Añadimos el nodo del informe (como hijo del nodo del padre m_oTreeFather)
                oTreeNode = New TreeNode
                ' After the first loop ends, tmpI holds m_oColaTrabajos.Length, so tmpI + i
                ' continues the count-table index after the pending queues. Example: with 6
                ' pending and 2 final queues, this loop reads tables 6 and 7, matching their
                ' slots in m_aTreeNodes.
                oTreeNode.Text = ResourcesPool.GetString(m_frmFormColaTrabajos.m_oColaTrabajosFinales(i).ResourceKey) & " (" & iCountColaFromdSet(tmpI + i) & ")"
                oTreeNode.Tag = m_frmFormColaTrabajos.m_oColaTrabajosFinales(i)

                m_frmFormColaTrabajos.m_aTreeNodes(m_frmFormColaTrabajos.m_oColaTrabajos.Length + i) = oTreeNode
                oTreeFather.Nodes.Add(oTreeNode)
            Next
            m_frmFormColaTrabajos.treeViewColas.ExpandAll()

            ' Si el usuario no tiene permisos sobre las áreas y delegaciones,
            ' se deshabilitan ambos combos
            If Not Seguridad.Permisos.PermisosUsuario.TienePermisosPara( _
               Seguridad.Permisos.Funcionalidades.Coagestion_ColasTrabajo_AcederColasOtrasDelegaciones) Then

                m_frmFormColaTrabajos.cboDelegacion.ChangeDisplayMode(DisplayModes.View)
                m_frmFormColaTrabajos.cboUsuariosDelegacion.ChangeDisplayMode(DisplayModes.View)
            Else
                m_frmFormColaTrabajos.cboDelegacion.Enabled = True
                m_frmFormColaTrabajos.cboUsuariosDelegacion.Enabled = True
            End If

            ArrancarHiloRefresco()

            ' Permitimos la ejecucion del evento
            m_bLanzarEvento = True

        Catch er As LogSavedException
            Throw er
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' Runs only when the language differs from the one last applied, and records it at
            ' the end, so repeated calls do nothing.
            If Not m_iCurrentLanguage = ResourcesPool.ActualLanguage Then
                Dim tree As TreeNode

                If Not m_frmFormColaTrabajos.m_aTreeNodes Is Nothing Then
                    If Not (m_frmFormColaTrabajos.treeViewColas.Nodes.Item(0) Is Nothing) Then
                        ' Only the first root is renamed here; the finished-documents root
                        ' keeps its text.
                        m_frmFormColaTrabajos.treeViewColas.Nodes.Item(0).Text = ResourcesPool.GetString("TextColasTrabajo")

                        For tmpI As Integer = 0 To m_frmFormColaTrabajos.m_aTreeNodes.Length - 1
                            tree = m_frmFormColaTrabajos.m_aTreeNodes(tmpI)
                            If (tree Is m_frmFormColaTrabajos.treeViewColas.SelectedNode) Then
                                ' The selected queue is reloaded first, so its Count is fresh
                                ' before the node text is rebuilt from it.
                                LoadColaTrabajo(tree)
                            End If
                            ' This text has no space before the bracket, unlike the one built
                            ' in Load; the pattern in CambiaCountTreeNode matches either form.
                            tree.Text = _
                                ResourcesPool.GetString(DirectCast(tree.Tag, ColaTrabajo).ResourceKey) & "(" & DirectCast(tree.Tag, ColaTrabajo).Count & ")"
                        Next
                    End If
                End If

                m_frmFormColaTrabajos.treeViewColas.ExpandAll()

                m_iCurrentLanguage = ResourcesPool.ActualLanguage
            End If
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub Refresh()
        Try
            'Se ejecuta porque se ha modificado las combos delegaciones y colas de trabajo, con lo cual, somos conocedores de los cambios
            If m_bLanzarEvento Then

                'Hemos cambiado la delegacion. Cargamos los usuarios de la delegacion
                If m_frmFormColaTrabajos.cboDelegacion.SelectedValue <> m_iIdDelegacionActual Then
                    ' The user list depends only on the office, so it is reloaded only when
                    ' the office differs from the one it was loaded for.
                    CargaComboUsuariosDelegaciones()
                End If

                'Obtener los count de las colas
                dSetGetColasTrabajoCount(New Number(m_frmFormColaTrabajos.cboDelegacion.SelectedValue), DameFechaEntradaInicial(), DameFechaEntradaFinal(), DameEntidadUsuario())

                'Actualizamos la lista de elementos 
                For tmpI As Integer = 0 To m_frmFormColaTrabajos.m_aTreeNodes.Length - 1
                    Dim treeNode As TreeNode
                    treeNode = m_frmFormColaTrabajos.m_aTreeNodes(tmpI)
                    If (treeNode Is m_frmFormColaTrabajos.treeViewColas.SelectedNode) Then
                        ' The selected queue gets its count and rows from LoadColaTrabajo. The
                        ' others take their count from the dataset just fetched, by position.
                        LoadColaTrabajo(treeNode)
                    Else
                        DirectCast(treeNode.Tag, ColaTrabajo).Count = iCountColaFromdSet(tmpI)
                    End If

                    CambiaCountTreeNode(treeNode)
                Next
            End If
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub CambiaCountTreeNode(ByVal oTreeNode As TreeNode)

        Dim oRegex As Regex
        Dim sNewCount As String

        Try
            sNewCount = "(" & DirectCast(oTreeNode.Tag, ColaTrabajo).Count & ")"
            ' Matches a bracketed group at the very end of the text. Example: "Queue (12)"
            ' becomes "Queue (15)". Text with no trailing bracket, such as a root header
            ' ending in spaces, is left unchanged.
            oRegex = New Regex("\(" + "[^\)]+" + "\)$")
            oTreeNode.Text = oRegex.Replace(oTreeNode.Text, sNewCount)

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub winDataGridElementosColas_RowClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList)
        Try
            ' Each Refresh reloads the selected queue, and LoadColaTrabajo clears the list's
            ' selection. The timer is therefore stopped while several rows are selected and
            ' restarted once a single row is clicked.
            If dRow.Count > 1 Then
                PararHilo()
            Else
                ArrancarHiloRefresco()
            End If
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Switches the filters to the connected user's office and to that user. Refresh skips the
    ''' office change while the flag is cleared, and the user list is reloaded here if the
    ''' office differs.
    ''' </summary>
    Friend Sub ColaParticular_Click()
        Try
            'No se ejecuta el combo porque no se han modificado las combos delegaciones y colas de trabajo, con lo cual, no somos conocedores de los cambios
            m_bLanzarEvento = False
            'Establecer el combo de las delegaciones
            m_frmFormColaTrabajos.cboDelegacion.SelectedValue = EstadoDeUsuario.CodigoDelegacion
            'Permitir el lanzamiento del evento
            m_bLanzarEvento = True
            'Hay que cargar la lista de delegados en funcion de la delegacion del combo 
            If m_frmFormColaTrabajos.cboDelegacion.SelectedValue <> m_iIdDelegacionActual Then
                CargaComboUsuariosDelegaciones()
            End If
            'Establecemos la persona en el combo
            m_frmFormColaTrabajos.cboUsuariosDelegacion.SelectedValue = EstadoDeUsuario.IdEntidadUsuario
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same as ColaParticular_Click, but it clears the user filter, so DameEntidadUsuario sends
    ''' 0.
    ''' </summary>
    Friend Sub ColaDelegacion_Click()
        Try
            'No se ejecuta el combo porque no se han modificado las combos delegaciones y colas de trabajo, con lo cual, no somos conocedores de los cambios
            m_bLanzarEvento = False
            'Establecer el combo de las delegaciones
            m_frmFormColaTrabajos.cboDelegacion.SelectedValue = EstadoDeUsuario.CodigoDelegacion
            'Permitir el lanzamiento del evento
            m_bLanzarEvento = True
            'Hay que cargar la lista de delegados en funcion de la delegacion del combo 
            If m_frmFormColaTrabajos.cboDelegacion.SelectedValue <> m_iIdDelegacionActual Then
                CargaComboUsuariosDelegaciones()
            End If
            'Establecemos la persona en el combo
            m_frmFormColaTrabajos.cboUsuariosDelegacion.SelectedValue = Nothing
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub IrAFicha_Click()
        Try
            Dim oInfo As ColaTrabajo
            Dim i As Integer

            ' Obtenemos la ficha
            oInfo = DirectCast(m_frmFormColaTrabajos.treeViewColas.SelectedNode.Tag, ColaTrabajo)

            If Not oInfo Is Nothing Then
                Dim iCodigoDelegacionDigital As Integer
                Dim oDataRow As DataRow
                Dim dTableDCI As DataTable
                Dim bAbrirDCI As Integer

                ' Documents open in digital format only when the office filter equals this
                ' configured code; any other office gets the manual format.
                iCodigoDelegacionDigital = CInt(ConfigurationSettings.AppSettings.Get(DELEGACION_DIGITAL))
                dTableDCI = Me.m_dTableElementos.Clone
                ' The extra column carries the format given to each opened row; the list's own
                ' table does not have it.
                dTableDCI.Columns.Add("Tipo_Formato", Type.GetType("System.Byte"))

                Me.m_frmFormColaTrabajos.Cursor = Cursors.WaitCursor

                For i = 0 To Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices.Count - 1

                    oDataRow = dTableDCI.NewRow
                    ' Subitem positions follow the Columns enum: 0 Id_Expediente, 1
                    ' Id_Documento, 2 Documento_Codigo, 3 Documento_Titulo, 4 Fecha_Entrada.
                    ' The list holds text, which the typed columns convert on assignment.
                    oDataRow("id_expediente") = Me.m_frmFormColaTrabajos.lvwElementosColas.Items(Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices(i)).SubItems(0).Text
                    oDataRow("id_documento") = Me.m_frmFormColaTrabajos.lvwElementosColas.Items(Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices(i)).SubItems(1).Text
                    oDataRow("Documento_Codigo") = Me.m_frmFormColaTrabajos.lvwElementosColas.Items(Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices(i)).SubItems(2).Text
                    oDataRow("Fecha_Entrada") = Me.m_frmFormColaTrabajos.lvwElementosColas.Items(Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices(i)).SubItems(4).Text
                    oDataRow("Titulo") = Me.m_frmFormColaTrabajos.lvwElementosColas.Items(Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices(i)).SubItems(3).Text

                    bAbrirDCI = 0
                    If Not Me.m_frmFormColaTrabajos.cboDelegacion.SelectedValue Is Nothing Then
                        If Me.m_frmFormColaTrabajos.cboDelegacion.SelectedValue = iCodigoDelegacionDigital Then
                            bAbrirDCI = 1
                        End If
                    End If

                    If bAbrirDCI Then
                        oDataRow("Tipo_Formato") = ComponentesDeServidor.Constantes.TiposFormatos.Digital
                    Else
                        oDataRow("Tipo_Formato") = ComponentesDeServidor.Constantes.TiposFormatos.Manual
                    End If


                    dTableDCI.Rows.Add(oDataRow)
                    ' Each selected row is handed to the queue's action one at a time, and the
                    ' form is repainted between rows.
                    oInfo.Action.Invoke(oDataRow)

                    Me.m_frmFormColaTrabajos.Refresh()

                Next i

                Me.m_frmFormColaTrabajos.Cursor = Cursors.Default
            End If

        Catch e As LogSavedException
            ' Every exit path restores the cursor so a failure does not leave it waiting.
            Me.m_frmFormColaTrabajos.Cursor = Cursors.Default
            Throw e
        Catch ex As Exception
            Me.m_frmFormColaTrabajos.Cursor = Cursors.Default
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub WinListViewColas_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs)
        Try
            OrdenaFilasListViewColas(e.Column)
        Catch er As LogSavedException
            Throw er
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' ******************************
    ' Funcion: OrdenaFilasListViewColas
    ' Uso: Ordena las filas de un pListview
    ' Parámetros:
    '      iColumn  (Columna por la que se ordena)
    ' ******************************
    Private Function OrdenaFilasListViewColas(ByVal iColumn As Integer)
        Try
            ' Compares the subitem text of the clicked column, so numbers and dates sort as
            ' text; for example, "10" comes before "9".
            m_frmFormColaTrabajos.lvwElementosColas.ListViewItemSorter = New ListViewItemComparer(iColumn)

            ' Each click flips the order, whichever column was clicked. The first click on a
            ' list with no order sorts ascending.
            If (m_frmFormColaTrabajos.lvwElementosColas.Sorting = SortOrder.None Or _
                m_frmFormColaTrabajos.lvwElementosColas.Sorting = SortOrder.Descending) Then

                m_frmFormColaTrabajos.lvwElementosColas.Sorting = SortOrder.Ascending
            Else

                m_frmFormColaTrabajos.lvwElementosColas.Sorting = SortOrder.Descending
            End If

            m_frmFormColaTrabajos.lvwElementosColas.Sort()

            m_frmFormColaTrabajos.lvwElementosColas.Refresh()

            m_frmFormColaTrabajos.lvwElementosColas.ListViewItemSorter = Nothing

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' Funcion: CargaComboDelegaciones
    ' Uso: Carga el combo de las delegaciones desde
    ' la base de datos
    Private Function CargaComboDelegaciones()
        Try

            Dim bd As CacheBDCliente
            Dim ds As DataSet

            bd = New CacheBDCliente

            ds = New DataSet
            ' Para asignar el dataset hay un proceso un tanto raro, consistente en primero ejecutar dicho proceso a través de una función
            ' (que haga uso de bd.DameTablaSelect()) y pasarle el dataset creado (ds) por referecia, dejándolo relleno.
            ' En segundo lugar se hace una asignación de los datos del dataset obtenido a nuestro Combo.
            bd.DameTablaSelect(ds, "Datos_Entidades_Colegios_Delegaciones", Consultas.dbCmdSelectDelegacionesOrdenadas().CommandText)

            m_frmFormColaTrabajos.cboDelegacion.DataSource = ds.Tables("Datos_Entidades_Colegios_Delegaciones")
            'Metemos al Combo los datos que necesita
            m_frmFormColaTrabajos.cboDelegacion.DisplayMember = "nombre"
            m_frmFormColaTrabajos.cboDelegacion.ValueMember = "Id_Entidad_Delegacion"

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' Funcion: CargaComboUsuariosDelegaciones
    ' Uso: Carga el combo de los usuarios de la delegacion
    ' seleccionada desde la base de datos
    Private Function CargaComboUsuariosDelegaciones()
        Try
            Dim oUsuarios As ComponentesDeServidor.Seguridad.Usuarios
            Dim ds As DataSet
            oUsuarios = New ComponentesDeServidor.Seguridad.Usuarios
            ds = New DataSet
            ' Para asignar el dataset hay un proceso un tanto raro, consistente en primero ejecutar dicho proceso a través de una función
            ' (que haga uso de oUsuarios.GetUsuariosDelegacion()) y pasarle el dataset creado (ds) por referecia, dejándolo relleno.
            ' En segundo lugar se hace una asignación de los datos del dataset obtenido a nuestro Combo.
            ds = oUsuarios.GetUsuariosDelegacion(CInt(m_frmFormColaTrabajos.cboDelegacion.SelectedValue))
            m_frmFormColaTrabajos.cboUsuariosDelegacion.DataSource = ds.Tables("SEG_Usuarios")
            'Metemos al Combo los datos que necesita
            m_frmFormColaTrabajos.cboUsuariosDelegacion.DisplayMember = "id_nombre_usuario"
            m_frmFormColaTrabajos.cboUsuariosDelegacion.ValueMember = "Id_Entidad"
            ' Records the office the user list belongs to; Refresh and the click handlers
            ' compare against it to avoid reloading the list.
            m_iIdDelegacionActual = CInt(m_frmFormColaTrabajos.cboDelegacion.SelectedValue)

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' ******************************
    ' Función: LoadColaTrabajo
    ' Uso: Carga en la lista los elementos de la cola de trabajo del nodo
    ' Parámetros:
    ' ByVal oTreeNode As TreeNode -> Nodo del que se van a mostrar los elementos
    ' ******************************
    Friend Function LoadColaTrabajo(ByVal oTreeNode As TreeNode)
        Dim listaColumnasocultas As ArrayList = New ArrayList
        Try

            Dim oColaTrabajo As ColaTrabajo
            Dim oFont As Font

            If Not m_oTreeNode Is Nothing Then
                ' The previously loaded node goes back to regular weight, so only one node is
                ' bold.
                oFont = New Font(oTreeNode.TreeView.Font, FontStyle.Regular)
                m_oTreeNode.NodeFont = oFont
            End If

            m_oTreeNode = oTreeNode

            'cambiamos el color del treenode seleccionado
            oFont = New Font(oTreeNode.TreeView.Font, FontStyle.Bold)
            oTreeNode.NodeFont = oFont


            'Obtenemos la ficha
            oColaTrabajo = DirectCast(oTreeNode.Tag, ColaTrabajo)

            If Not oColaTrabajo Is Nothing Then

                'Que no tenga ningun elemento seleccionado
                m_frmFormColaTrabajos.lvwElementosColas.SelectedItems.Clear()

                Dim oNumberDelegacionSeleccionada As Number
                oNumberDelegacionSeleccionada = New Number(m_frmFormColaTrabajos.cboDelegacion.SelectedValue)

                ' The count and the rows are fetched with the same office, dates and user
                ' filter.
                oColaTrabajo.RefreshCount(oNumberDelegacionSeleccionada, DameFechaEntradaInicial(), DameFechaEntradaFinal(), DameEntidadUsuario())
                m_dTableElementos = oColaTrabajo.Refresh(oNumberDelegacionSeleccionada, DameFechaEntradaInicial(), DameFechaEntradaFinal(), DameEntidadUsuario())

                If Not m_dTableElementos Is Nothing Then


                    If Not oColaTrabajo.HiddenColumns Is Nothing Then

                        For i As Integer = 0 To oColaTrabajo.HiddenColumns.Length - 1
                            ' Hidden columns are given by name and turned into positions; a
                            ' name missing from the table gives -1.
                            listaColumnasocultas.Add(m_dTableElementos.Columns.IndexOf(oColaTrabajo.HiddenColumns(i)))
                        Next

                        m_frmFormColaTrabajos.lvwElementosColas.Bind(m_dTableElementos, listaColumnasocultas)
                    Else
                        m_frmFormColaTrabajos.lvwElementosColas.Bind(m_dTableElementos)
                    End If

                    ' Widths are set by position, so only a list with exactly the eight
                    ' columns of Columns is resized; a queue with other columns keeps its
                    ' current widths.
                    If m_frmFormColaTrabajos.lvwElementosColas.Columns.Count = NumColumns.Num Then
                        EstablecerAnchosColumnas()
                    End If

                Else
                    ' A queue that returns no table shows an empty list.
                    m_frmFormColaTrabajos.lvwElementosColas.Clear()
                End If

                m_frmFormColaTrabajos.lvwElementosColas.Visible = True

                CambiaCountTreeNode(oTreeNode)
            Else
                ' Root nodes get trailing spaces, as in Load, leaving room for the bold font
                ' set above. That font is wider than the tree font the node's width is
                ' measured with.
                If Not oTreeNode.Text.Substring(oTreeNode.Text.Length - 1) = " " Then
                    oTreeNode.Text = oTreeNode.Text & "   "
                End If

                m_frmFormColaTrabajos.lvwElementosColas.Clear()
            End If

            m_frmFormColaTrabajos.treeViewColas.ExpandAll()
            m_frmFormColaTrabajos.treeViewColas.Refresh()


        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '*************************************
    'Funciones para el hilo de refresco

    '*****************************************************************
    'Description: Hilo de refresco. Prepara el refresco de la lista de elementos de la cola.
    'Parameters: -
    'Return:-
    'Revision History: - 
    '*****************************************************************
    '¡OJO! Es importante poner el control visible, si no: Exception 
    Sub RefreshThread()
        Try
            ' Counts whole seconds since the last refresh. The loop wakes once a second so
            ' that PararHilo ends the thread within about a second. Example: with
            ' m_iPeriodoRefrescoDelHilo at 30, Refresh runs roughly every 30 seconds plus its
            ' own run time.
            m_iCuentaHiloRefresco = 0
            While m_frmFormColaTrabajos.m_bRunRefreshThread
                If m_iCuentaHiloRefresco >= m_frmFormColaTrabajos.m_iPeriodoRefrescoDelHilo Then
                    If m_frmFormColaTrabajos.Visible Then
                        ' Refresh touches controls, so it runs on the form's thread through
                        ' Invoke. Invoke blocks this thread until Refresh returns, so the
                        ' counter only resets afterwards.
                        m_frmFormColaTrabajos.Invoke(New FunctionRefresh(AddressOf Refresh))
                    End If

                    m_iCuentaHiloRefresco = 0
                End If

                Thread.Sleep(ONE_SECOND)
                m_iCuentaHiloRefresco = m_iCuentaHiloRefresco + 1
            End While

        Catch e As LogSavedException
            ' The error is shown here because this thread has no caller to rethrow to. The
            ' loop has ended, so refreshing stops until ArrancarHiloRefresco starts a new
            ' thread, which it does because IsAlive is then False.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, e.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '*****************************************************************
    'Description: Inicia el hilo de refresco si este ya no está funcionando
    'Parameters: -
    'Return:-
    'Revision History: - 
    '*****************************************************************
    Friend Sub ArrancarHiloRefresco()
        ' The flag is set before the IsAlive check, so a thread still sleeping after PararHilo
        ' keeps running instead of a second thread being started.
        m_frmFormColaTrabajos.m_bRunRefreshThread = True
        If m_oThreadRefresh Is Nothing OrElse m_oThreadRefresh.IsAlive = False Then
            m_oThreadRefresh = New Thread(AddressOf RefreshThread)
            ' A background thread does not keep the process alive once the application's
            ' foreground threads end.
            m_oThreadRefresh.IsBackground = True
            m_oThreadRefresh.Start()
        End If
    End Sub

    '*****************************************************************
    'Description: Para el hilo de refresco
    'Parameters: -
    'Return:-
    'Revision History: - 
    '*****************************************************************
    Friend Sub PararHilo()
        Try
            ' Only clears the flag; the thread notices it after its current one-second sleep.
            m_frmFormColaTrabajos.m_bRunRefreshThread = False
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '*****************************************************************
    'Description: Para no dejar que se colapse el Root
    'Parameters: -
    'Return:-
    'Revision History: - 
    '*****************************************************************
    Friend Sub treeViewColas_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)
        Try
            ' Both headers are roots, so they always stay expanded and their queues stay
            ' visible.
            If e.Node.Parent Is Nothing Then
                e.Cancel = True
            End If
        Catch er As LogSavedException
            Throw er
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '*****************************************************************
    'Description: Comprueba si el menúIrAFichaInforme está disponible
    '             según las filas estén seleccionadas o no
    'Parameters: -
    'Return:-
    'Revision History: - 
    '*****************************************************************
    Friend Sub ComprobarElementoSeleccionado()
        Try
            If (Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedItems.Count = 0) Then
                Me.m_frmFormColaTrabajos.WinMenuIrAFicha.Enabled = False
            Else
                Me.m_frmFormColaTrabajos.WinMenuIrAFicha.Enabled = True
            End If
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '*****************************************************************
    'Description: Establece los anchos por defecto de las columnas
    '             de la lista de elementos de las colas.
    'Parameters: -
    'Return: -
    'Revision History: - 
    '*****************************************************************
    Private Sub EstablecerAnchosColumnas()
        Try

            'Column 1
            m_frmFormColaTrabajos.lvwElementosColas.Columns(Columns.Documento_Titulo).Width = ColumnsWidth.Documento_Titulo
            'Column 2
            m_frmFormColaTrabajos.lvwElementosColas.Columns(Columns.Documento_Codigo).Width = ColumnsWidth.Documento_Codigo
            'Column 3
            m_frmFormColaTrabajos.lvwElementosColas.Columns(Columns.Fecha_Entrada).Width = ColumnsWidth.Fecha_Entrada
            'Column 4
            If m_frmFormColaTrabajos.lvwElementosColas.Columns(Columns.Fecha_Visado).Width Then
                ' A non-zero width counts as True, so only a visible Fecha_Visado column is
                ' resized.
                m_frmFormColaTrabajos.lvwElementosColas.Columns(Columns.Fecha_Visado).Width = ColumnsWidth.Fecha_Visado
            Else

                ' With Fecha_Visado hidden at width 0, the title takes over its space: 260 +
                ' 85 = 345.
                m_frmFormColaTrabajos.lvwElementosColas.Columns(Columns.Documento_Titulo).Width = 345
            End If

            'Column 7
            m_frmFormColaTrabajos.lvwElementosColas.Columns(Columns.id_Nombre_Usuario).Width = ColumnsWidth.id_Nombre_Usuario
            'Column 8
            m_frmFormColaTrabajos.lvwElementosColas.Columns(Columns.Delegacion_entrega).Width = ColumnsWidth.id_Delegacion_entrega

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '*****************************************************************
    'Description: Devuelve un string con el valor de la fecha de entrada inicial (o vacio si no esta '
    'visible el campo que la contiene)
    'Parameters: -

    'Return:string con el valor del campo fecha_entrada inicial o vacio si     no esta visible
    'Revision History: -
    '*****************************************************************
    Private Function DameFechaEntradaInicial() As String
        Try
            ' An unchecked picker gives an empty string. A checked one gives the date in the
            ' current culture's short format.
            DameFechaEntradaInicial = ""
            If m_frmFormColaTrabajos.WinDateTimePickerFechaEntradaI.Checked Then
                DameFechaEntradaInicial = CStr(m_frmFormColaTrabajos.WinDateTimePickerFechaEntradaI.Value.ToShortDateString)
            End If
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '*****************************************************************
    'Description: Devuelve un string con el valor de la fecha de entrada final (o vacio si no esta '
    'visible el campo que la contiene)
    'Parameters: -

    'Return:string con el valor del campo fecha_entrada final o vacio si     no esta visible
    'Revision History: -
    '*****************************************************************
    Private Function DameFechaEntradaFinal() As String
        Try
            DameFechaEntradaFinal = ""
            If m_frmFormColaTrabajos.WinDateTimePickerFechaEntradaF.Checked Then
                DameFechaEntradaFinal = CStr(m_frmFormColaTrabajos.WinDateTimePickerFechaEntradaF.Value.ToShortDateString)
            End If
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function dSetGetColasTrabajoCount(ByVal iDelegacion As Number, ByVal sFechaInicial As String, ByVal sFechaFinal As String, ByVal iIdEntidadUsuario As Integer) As DataSet
        Dim oDocumento As Documento

        Try
            oDocumento = New Documento
            ' Each call replaces the whole count dataset that iCountColaFromdSet reads.
            m_dSetColasCount = oDocumento.ObtenerColasTrabajo(iDelegacion, sFechaInicial, sFechaFinal, iIdEntidadUsuario)
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Tables are looked up by position, so the dataset must hold one table per queue in the
    ''' order of m_aTreeNodes: pending queues first, then final ones.
    ''' </summary>
    Public Function iCountColaFromdSet(ByVal iColaTrabajo As ColasDeTrabajo) As Integer
        Try
            If Not m_dSetColasCount Is Nothing AndAlso Not m_dSetColasCount.Tables(iColaTrabajo) Is Nothing AndAlso m_dSetColasCount.Tables(iColaTrabajo).Rows.Count > 0 Then
                ' The count is the first column of the first row of that queue's table. When
                ' the dataset is not loaded or the table has no rows, 0 is returned, the
                ' function's default.
                Return CInt(m_dSetColasCount.Tables(iColaTrabajo).Rows(0).Item(0))
            End If
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function DameEntidadUsuario() As Integer
        Try
            Dim iIdEntidadUsuario As Integer

            ' 0 is sent when no user is selected, as after Load and ColaDelegacion_Click.
            iIdEntidadUsuario = 0
            If Not m_frmFormColaTrabajos.cboUsuariosDelegacion.SelectedValue Is Nothing Then
                iIdEntidadUsuario = CInt(m_frmFormColaTrabajos.cboUsuariosDelegacion.SelectedValue)
            End If

            Return iIdEntidadUsuario
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '*****************************************************************
    'Description: Trata el inicio de un drag
    'Parameters: -

    'Return:-
    'Revision History: -
    '*****************************************************************
    Friend Sub lvwElementosColas_BeginDrag()
        Try
            Dim oRow As DataRow
            Dim dDatatable As DataTable
            Dim i As Integer

            ' The source node is recorded before DoDragDrop, which blocks until the drag ends,
            ' so DragOver and DragDrop can compare against it.
            m_oNodoInicioDrag = Me.m_frmFormColaTrabajos.treeViewColas.SelectedNode

            If (Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices.Count > 0) Then


                ' The clone keeps the schema of the listed table, so DragDrop can read each
                ' row's ids.
                dDatatable = Me.m_dTableElementos.Clone

                For i = 0 To Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices.Count - 1
                    oRow = dDatatable.NewRow
                    oRow("id_expediente") = Me.m_frmFormColaTrabajos.lvwElementosColas.Items( _
                            Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices(i)).SubItems(0).Text
                    oRow("id_documento") = Me.m_frmFormColaTrabajos.lvwElementosColas.Items( _
                            Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices(i)).SubItems(1).Text
                    oRow("Documento_Codigo") = Me.m_frmFormColaTrabajos.lvwElementosColas.Items( _
                            Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices(i)).SubItems(2).Text
                    oRow("Fecha_Entrada") = Me.m_frmFormColaTrabajos.lvwElementosColas.Items( _
                            Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices(i)).SubItems(4).Text
                    oRow("Titulo") = Me.m_frmFormColaTrabajos.lvwElementosColas.Items( _
                            Me.m_frmFormColaTrabajos.lvwElementosColas.SelectedIndices(i)).SubItems(3).Text

                    dDatatable.Rows.Add(oRow)
                Next

                Me.m_frmFormColaTrabajos.lvwElementosColas.DoDragDrop(dDatatable, DragDropEffects.Move)
            End If

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '*****************************************************************
    'Description: Trata el over de un drag
    'Parameters: -
    'Return:-
    'Revision History: -
    '*****************************************************************
    Friend Sub treeViewColas_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Try
            Dim oInfo As ColaTrabajo
            Dim oNodoOver As TreeNode

            ' Drag coordinates are in screen space and are converted to the tree's client
            ' space before looking up the node.
            oNodoOver = Me.m_frmFormColaTrabajos.treeViewColas.GetNodeAt( _
                        Me.m_frmFormColaTrabajos.treeViewColas.PointToClient(New Point(e.X, e.Y)))

            'Obtener el sender
            If Not (oNodoOver Is Nothing) Then

                'Obtenemos la ficha
                oInfo = DirectCast(oNodoOver.Tag, ColaTrabajo)

                'ojo aqui con lo del permiso
                If bMovimientoPermitido(oNodoOver) Then
                    e.Effect = DragDropEffects.Move

                    'seleccion de los nodos
                    If Not (oNodoOver Is Nothing OrElse oNodoOver Is Me.m_frmFormColaTrabajos.treeViewColas.SelectedNode) Then
                        ' Selecting the hovered node is what marks it as the drop target for
                        ' DragDrop. Loading it also shows the destination queue's contents
                        ' while dragging.
                        Me.m_frmFormColaTrabajos.treeViewColas.SelectedNode = oNodoOver
                        LoadColaTrabajo(oNodoOver)
                    End If
                Else
                    e.Effect = DragDropEffects.None
                End If


            End If

        Catch eL As LogSavedException
            Throw eL
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '*****************************************************************
    'Description: Comprueba si se permite mover los elementos del nodo origen del drag al nodo destino
    'Parameters: oNodoOver: nodo destino que se comprueba
    'Return:boolean
    'Revision History: -
    '*****************************************************************
    Private Function bMovimientoPermitido(ByRef oNodoOver As TreeNode) As Boolean
        Try
            Dim oInfo As ColasDeTrabajo
            Dim oInfoOver As ColasDeTrabajo

            Dim oInfoNodoOfrigen As ColaTrabajo
            Dim oInfoNodoDestino As ColaTrabajo

            bMovimientoPermitido = False

            ' Dropping on the source queue is rejected.
            bMovimientoPermitido = Not m_oNodoInicioDrag Is oNodoOver

            ' Si los nodos son iguales, no se permite el movimiento

            If bMovimientoPermitido Then

                ' Root headers have no parent and accept no drops.
                bMovimientoPermitido = Not oNodoOver.Parent Is Nothing
                If bMovimientoPermitido Then
                    'Obtenemos la ficha
                    oInfoNodoOfrigen = DirectCast(m_oNodoInicioDrag.Tag, ColaTrabajo)
                    oInfoNodoDestino = DirectCast(oNodoOver.Tag, ColaTrabajo)
                    oInfo = oInfoNodoOfrigen.Id
                    oInfoOver = oInfoNodoDestino.Id


                    Select Case oInfo
                        'Pendientes de Recepción -> Pendientes de Registrar
                        Case ColasDeTrabajo.PendienteRecepcion
                            bMovimientoPermitido = oInfoOver = ColasDeTrabajo.PendienteRegistrar

                            'Pendientes de Registrar -> Pendientes de Trámite
                        Case ColasDeTrabajo.PendienteRegistrar
                            bMovimientoPermitido = oInfoOver = ColasDeTrabajo.PendienteEnTramite


                            'Pendientes de Trámite
                        Case ColasDeTrabajo.PendienteEnTramite
                            ' Se puede arrastrar entre los siguientes nodos:
                            ' 1) De pendiente de tramite a pendiente de baremar.
                            ' 2) De pendiente de tramite a pendiente de aprobado tecnico.
                            ' 3) De pendiente de tramite a pendiente de introducir datos economicos (solo baremados expedientes subsanados)

                            bMovimientoPermitido = (oInfoOver = ColasDeTrabajo.PendienteAprobadoTecnico) OrElse (oInfoOver = ColasDeTrabajo.PendienteBaremar) OrElse (oInfoOver = ColasDeTrabajo.PendienteDatosEconomicosIntroducidos)

                            'Pendientes de Retirar -> Finales Retirados
                        Case ColasDeTrabajo.PendienteRetirar
                            bMovimientoPermitido = oInfoOver = ColasDeTrabajo.RetiradoFinal

                            'Pendientes de Almacenar -> Finales Archivados
                        Case ColasDeTrabajo.PendienteAlmacenar
                            bMovimientoPermitido = (oInfoOver = ColasDeTrabajo.AlmacenadoFinal)
                        ' Any source queue not listed allows no move.
                        Case Else
                            bMovimientoPermitido = False
                    End Select

                End If
            End If
        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    '*****************************************************************
    'Description: Trata el fin de drag
    'Parameters: -
    'Return:-
    'Revision History: -
    '*****************************************************************
    Friend Sub treeViewColas_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Try
            Dim oInfo As ColasDeTrabajo
            Dim oInfoOver As ColasDeTrabajo
            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer

            Dim oNodoColaTrabajo As ColaTrabajo
            Dim oNodoDestinoColaTrabajo As ColaTrabajo

            Dim oRow As DataRow
            Dim dDatatable As DataTable

            'Obtenemos la ficha de la cola de trabajo origen

            oNodoColaTrabajo = DirectCast(m_oNodoInicioDrag.Tag, ColaTrabajo)
            ' The destination is the selected node because DragOver selects and loads each
            ' node the documents may be dropped on. Where a node is rejected the effect is
            ' None, so no drop is raised there.
            oNodoDestinoColaTrabajo = DirectCast(m_frmFormColaTrabajos.treeViewColas.SelectedNode.Tag, ColaTrabajo)

            'Obtenemos el Id de la cola

            oInfo = oNodoColaTrabajo.Id
            oInfoOver = oNodoDestinoColaTrabajo.Id

            ' Only a DataTable payload, as built in lvwElementosColas_BeginDrag, is processed;
            ' with any other data nothing is moved, but the refresh still restarts.
            If e.Data.GetDataPresent(GetType(DataTable)) Then

                dDatatable = DirectCast(e.Data.GetData(GetType(DataTable)), DataTable)
                For Each oRow In dDatatable.Rows
                    ' Rows are read by position, so id_expediente and id_documento must be the
                    ' first two columns of m_dTableElementos, whose schema the dragged table
                    ' copies.
                    iIdExpediente = CType(oRow(0), Integer)
                    iIdDocumento = CType(oRow(1), Integer)
                    ' Each document is moved in its own call, so if one fails, the calls for
                    ' the rows before it have already been made.
                    MoverDocumento(iIdExpediente, iIdDocumento, oInfo, oInfoOver)
                Next
            End If

            m_oNodoInicioDrag = Nothing

            ArrancarHiloRefresco()
            ' The short pause gives a newly started refresh thread time to reset the counter
            ' to zero itself before the counter is set below. Setting it to the full period
            ' makes the next one-second tick refresh the tree and the list straight away,
            ' instead of after a whole period, so the moved documents show in their new queue
            ' at once.
            Thread.Sleep(200)
            m_iCuentaHiloRefresco = m_frmFormColaTrabajos.m_iPeriodoRefrescoDelHilo
        Catch eL As LogSavedException
            Throw eL
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub MoverDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColaOrigen As ColasDeTrabajo, ByVal iIdColaDestino As ColasDeTrabajo)
        Dim oAction As EstadosDocumento
        Dim oDocumento As Documento

        Try

            ' The destinations listed are exactly those bMovimientoPermitido can allow.
            Select Case iIdColaDestino
                'Pendientes de Registrar
                Case ColasDeTrabajo.PendienteRegistrar
                    oAction = EstadosDocumento.PendienteRegistrar

                    'Pendientes de Trámite 
                Case ColasDeTrabajo.PendienteEnTramite
                    oAction = EstadosDocumento.PendienteTramitar

                    'Pendientes de introducir datos económicos
                Case ColasDeTrabajo.PendienteDatosEconomicosIntroducidos
                    oAction = EstadosDocumento.PendienteDatosEconomicosIntroducidos

                    'Pendientes de aprobado técnico
                Case ColasDeTrabajo.PendienteAprobadoTecnico
                    oAction = EstadosDocumento.PendienteAprobadoTecnico

                    'Pendientes de baremar
                Case ColasDeTrabajo.PendienteBaremar
                    oAction = EstadosDocumento.PendienteBaremacion

                    'Finales Retirados
                Case ColasDeTrabajo.RetiradoFinal
                    oAction = EstadosDocumento.RetiradoFinal

                    'Finales Archivados
                Case ColasDeTrabajo.AlmacenadoFinal
                    oAction = EstadosDocumento.AlmacenadoFinal

            End Select
            oDocumento = New Documento
            oDocumento.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, oAction, New String() {EstadoDeUsuario.UsuarioConectado})

        Catch eL As LogSavedException
            Throw eL
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub
#End Region

#Region "Clases privadas"

    ''' <summary>
    ''' Orders list items by the text of one subitem, column 0 by default, using
    ''' String.Compare's culture-sensitive comparison.
    ''' </summary>
    Public Class ListViewItemComparer
        Implements IComparer
        Private col As Integer
        Public Sub New()
            col = 0
        End Sub
        Public Sub New(ByVal column As Integer)
            col = column
        End Sub
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim iResult As Integer = String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
            If Not CType(x, ListViewItem).ListView Is Nothing AndAlso CType(x, ListViewItem).ListView.Sorting = SortOrder.Descending Then
                Return -iResult
            End If
            Return iResult
        End Function

    End Class

#End Region

End Class

Imports SolteVan.EvlaRex.Seguridad
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Gui
Imports Generic.Log.Client
Imports System.Reflection
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.ServiceComponents.Utilities
Imports System.Text

Public Class FormFusionEntidadesCode

#Region "Attributes"
    Private m_oForm As SolteVan.EvlaRex.Entidades.FormFusionEntidades
    Private m_WinXPcontextMenu As WinXPContextMenuGroup
    Private m_oCache As CacheBDCliente
    Private m_ArrayFiltrosBusqueda As ArrayList
    Private m_dTableEntidades As DataTable
    Private m_WXPContextMenuGroup As WinPanel

    ' Almacenará el Id de la entidad seleccionada para ser fusionada con el resto
    Private m_iIdEntidadSeleccionada As Integer
    Private m_sNifEntidadSeleccionada As String
    ' Contendrá el nombre de la entidad a fusionar. Nombre concatenado con nif : Nifx - nombreX
    Private m_sNifNombreEntidadSeleccionada As String
    ' Datatable que contendrá todas las entidades buscadas y que posteriormente cargará el grid
    Private m_dTableEntidadesLocal As DataTable
    ' Marca si debe lanzar el case de currentCellChanged del grid
    Private m_bLanzarEvento As Boolean
    Private m_bMultipleSeleccion As Boolean
#Region " WinEvents "
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
#End Region
    Private Enum iItemsMenuEntidades
        NuevaBusqueda
        BuscarEntidades
        IraEntidad
        Fusionar
    End Enum
    Private Enum iColumnsEntidades
        id_Entidad
        Nombre
        Nif
        iIdTipoOrganismo
        Seleccion
    End Enum
    Private Enum iColumnsEntidadesWidth
        id_entidad = 0
        Nombre = 400
        Nif = 80
        Seleccion = 20
    End Enum
    ' sololectura
    Private Const NOMBRE_ENTIDAD As String = "Nombre"
    Private Const ID_ENTIDAD_TORTAFEN As String = "0"
    Private Const ENTIDADES_FUSIONAR As String = "Entidades_Fusionar"

    ' Constantes heredadas del procedure de Fusión de Entidades
    Public Const EXISTE_COMO_ENCARGANTE_DIGITAL As Integer = 1
    Public Const EXISTE_COMO_ENTIDAD_PADRE As Integer = 2
    Public Const AMBAS_ENTIDADES_EN_MISMO_DOCUMENTO As Integer = 3

#End Region

#Region "Inicialize"
    Public Sub New(ByRef frmForm As FormFusionEntidades)

        Try
            m_oForm = frmForm
            m_WinXPcontextMenu = New WinXPContextMenuGroup
            ' -1 marks that no entity is selected. MenuFusionar will not merge while it holds
            ' -1.
            m_iIdEntidadSeleccionada = -1
            m_sNifEntidadSeleccionada = ""
            InitWinXPContextMenu()
            m_oForm.FormId = "FusionEntidades"
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Public ReadOnly Property WinContextMenu() As WinPanel
        Get
            Return m_WinXPcontextMenu
        End Get
    End Property
    Private Sub InitWinXPContextMenu()
        Try
            Dim opMenuGroup As WinXPContextMenu

            m_WinXPcontextMenu = New WinXPContextMenuGroup
            opMenuGroup = New WinXPContextMenu

            ' en caso de modificar el orden de alguna opcion 
            ' modificar las constantes ++iItemsMenuEntidades++
            opMenuGroup.AddMenuItem("TextLimpiarFormulario", New System.EventHandler(AddressOf MenuNuevaBusqueda))
            opMenuGroup.AddMenuItem("TextBuscarEntidades", New System.EventHandler(AddressOf MenuBuscarEntidades))
            opMenuGroup.AddMenuItem("TextIraEntidad", New System.EventHandler(AddressOf MenuIraEntidad))
            opMenuGroup.AddMenuItem("TextFusionarEntidades", New System.EventHandler(AddressOf MenuFusionar))

            m_WinXPcontextMenu.AddContextMenu(opMenuGroup)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "Load"
    Friend Sub Form_Load()
        Try
            m_ArrayFiltrosBusqueda = New ArrayList
            ' Creamos nuestro datatable para Entidades
            CreaTablaEntidadesLocal()
            ' El grid estará en modo consulta para poder mostrar las entidades
            m_oForm.GridEntidades.ChangeDisplayMode(DisplayModes.View)
            ' habilitamos el lanzamiento del case del currentCellChanged del grid
            m_bLanzarEvento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "Menú del Formulario"
    ' Orden de ejecucion:
    '   Panel Contextual:
    '                   MenuNuevaBusqueda
    '                   MenuBuscarEntidades
    '                           -   BuscarEntidades(sNif)   (busca en BDatos los registros)
    '                           -   AddRegistro()           (mete en el datatable las entidades de la BD que no estan)
    ' 
    Private Sub BuscarYMostrarEntidades(ByVal sNif As String)
        ' Each call adds the rows for sNif to those already listed, and only ResetForm or a
        ' successful merge empties the list. The stored selection is cleared last because
        ' refilling the grid unticks every row.
        Try
            ' Comprobamos siempre con un buscar si se ha dado de alta otro usuario
            ' Buscamos en la BD todas las Personas/Organos dependientes antes de buscarlas en la cache
            '(cuidado con setcursor cuando buscamos en la BD. Es lento y puede dar la impresión de que está norrmal pero que no es así)
            BuscarEntidades(sNif)

            ' añadimos al datatable local, que cargara el grid, las nuevas entidades sin repetirlas
            AñadirEntidadesADatatableLocal()

            ' Rellenamos el grid con los resultados
            RellenarGridEntidades(m_dTableEntidadesLocal)

            ' Inicializamos las variables que contiene los datos referentes a entidades
            ' para cuando toque fusionar
            ResetVariablesEntidadSeleccionada()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Private Sub MenuBuscarEntidades(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Blank or whitespace-only text empties the form instead of searching. Otherwise
            ' the trimmed text is used as the NIF.
            If m_oForm.textboxEntidad.Text.Trim() <> "" Then
                BuscarYMostrarEntidades(m_oForm.textboxEntidad.Text.Trim())
            Else
                ResetForm()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub MenuIraEntidad(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Comprobamos que añgo hay en el grid
            If m_oForm.GridEntidades.Binder.RecordCount > 0 Then
                ' Si el currentCell no se encuentra en la segunda columna hay que lanzar el onlostfocus
                ' para que que la 2a columna compruebe el nombre de la entidad seleccionada y rellene los 3 
                ' atributos (Nif, nombre, id de la entidad)
                If m_oForm.GridEntidades.CurrentCell.RowIndex = -1 Then
                    m_oForm.GridEntidades.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If
                ' Grid columns are shifted by one for the row header, so the id comes from
                ' grid column 1 and the type from grid column 4. A type of -1 opens the person
                ' file and any other value opens the organisation file.
                Dim iIdEntidadSeleccionada As Integer = CInt(m_oForm.GridEntidades(m_oForm.GridEntidades.CurrentCell.RowIndex, iColumnsEntidades.id_Entidad + 1).CellValue)
                Dim iTipoOrganismo As Integer = CInt(m_oForm.GridEntidades(m_oForm.GridEntidades.CurrentCell.RowIndex, iColumnsEntidades.iIdTipoOrganismo + 1).CellValue)
                If iTipoOrganismo = -1 Then ' se trata de una persona
                    Dim oFormEntidadPadre As New FormFichaPersona(iIdEntidadSeleccionada)
                    RaiseEvent FormShow(oFormEntidadPadre, True)
                Else
                    Dim oFormEntidadPadre As New FormFichaOrganismo(iIdEntidadSeleccionada)
                    RaiseEvent FormShow(oFormEntidadPadre, True)
                End If
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub MenuFusionar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim oEncargante As Encargante
            Dim sMensaje As String
            Dim sResultadoFusion As String


            ' En esta variable contendrá el resultado de la fusión de entidades. Si todo se ha hecho bien
            ' contendrá "0" en el step [0]. En el [2] el texto descriptivo del error se existe y en el [1] el id 
            ' de entidad encargante digital y padre que obstaculizan la fusión.

            ' antes de ningún caso, comprobamos que haya alguna entidad en el gris
            If Not IsNothing(m_oForm.GridEntidades.Binder) _
            AndAlso m_oForm.GridEntidades.Binder.RecordCount > 1 _
            AndAlso m_iIdEntidadSeleccionada <> -1 Then
                oEncargante = New Encargante
                ' This variable holds only the Nombre cell text. The message is the resource
                ' text followed by "NIF - name.", for example "12345678Z - Name.".
                sMensaje = ResourcesPool.GetString("TextMessageFusionEntidades") & m_sNifEntidadSeleccionada & " - " & m_sNifNombreEntidadSeleccionada & "."
                ' Si la respuesta fuera ok, lo que significa que puede haber borrados lógicos y eso come muchos recursos hay que aplicar borrados físicos en la BD.
                ' Así mismo se realizará una comprobación por si el usuario está intentando borrar y Entidad con Encargante Digital y le saldrá un mensaje indicandolo
                ' pasandole el Nif y el nombre.
                If WinMsgForm.ShowQuestion(sMensaje, MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                    m_oForm.Refresh()
                    m_oForm.Cursor = Cursors.WaitCursor
                    ' The whole local table is sent, the selected row included, and
                    ' m_iIdEntidadSeleccionada names the record to keep. The wait cursor is
                    ' restored only at the end of this If block or in the handlers below.
                    sResultadoFusion = oEncargante.FusionarEntidades(m_iIdEntidadSeleccionada, m_dTableEntidadesLocal, EstadoDeUsuario.UsuarioConectado)
                    ' FusionarEntidades returns the string "0" when the merge completed. On
                    ' that path the id list is cleared along with the table, so the repeated
                    ' search adds every remaining row again; without it, ids already seen
                    ' would be skipped and the grid would come back empty. The NIF is written
                    ' back into the textbox after ResetControles because that call empties it.
                    If sResultadoFusion = ID_ENTIDAD_TORTAFEN Then
                        ' Se ha realizado correctamente en todos los casos, entonces vaciamos todos los controles
                        ' del formulario
                        ResetControles()
                        ' Vaciamos el datatable local de entidades y la lista de control de repetidos
                        ResetdTableEntidadesLocal()
                        ' Hay que poner el nif de la entidad padre en el buscador
                        m_oForm.textboxEntidad.Text = m_sNifEntidadSeleccionada
                        ' Se refresca el listado del grid manteniendo la situación actual de dicho grid:
                        ' se mantienen las entidades listadas menos las que se han fusionado,
                        ' buscando de nuevo con el mismo Nif.
                        BuscarYMostrarEntidades(m_sNifEntidadSeleccionada)

                        ResetVariablesEntidadSeleccionada()
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFusionEntidadesRealizada"))
                    Else
                        ' Coger el step[0] del resultado y comprobar si es un valor numérico
                        ' Si lo fuera sería que existe como encargante digital o como entidad padre
                        If CDbl(sResultadoFusion.Substring(0, 1)) = EXISTE_COMO_ENCARGANTE_DIGITAL Then
                            ' Mensaje de que tiene EncargantesDigitales.
                            WinMsgForm.ShowMsg(sResultadoFusion.Substring(2) & " - " & ResourcesPool.GetString("TextMessageHayEntidadesEnDocumentosDigitales"))
                        ElseIf CDbl(sResultadoFusion.Substring(0, 1)) = EXISTE_COMO_ENTIDAD_PADRE Then
                            ' Mensaje de que tiene Entidades Padres
                            WinMsgForm.ShowMsg(sResultadoFusion.Substring(2) & " - " & ResourcesPool.GetString("TextMessageHayEntidadesPadre"))
                        ElseIf CDbl(sResultadoFusion.Substring(0, 1)) = AMBAS_ENTIDADES_EN_MISMO_DOCUMENTO Then
                            ' Mensaje de que las entidades a fusionar están en el mismo documento digital
                            WinMsgForm.ShowMsg(sResultadoFusion.Substring(2) & " - " & ResourcesPool.GetString("TextMessageAmbasEntidadesEnMismoDocumento"))
                        End If
                    End If
                    m_oForm.Cursor = Cursors.Default
                End If
            Else
                ' Both messages can appear. With one record and nothing ticked, the first one
                ' shows and then the second. While the Binder is Nothing, neither shows.
                If Not IsNothing(m_oForm.GridEntidades.Binder) AndAlso m_oForm.GridEntidades.Binder.RecordCount <= 1 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoHayEntidades"))
                End If
                If Not IsNothing(m_oForm.GridEntidades.Binder) AndAlso m_oForm.GridEntidades.Binder.RecordCount > 0 AndAlso m_iIdEntidadSeleccionada = -1 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSeleccionarEntidadValida"))
                End If
            End If
        Catch ex As LogSavedException
            Me.m_oForm.Cursor = Cursors.Default()
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            ' After any failure the grid is rebuilt from the database with the selected NIF,
            ' so it shows what the merge left behind. This call is outside the Try, so an
            ' error in it leaves the handler.
            BuscarYMostrarEntidades(m_sNifEntidadSeleccionada)
        Catch ex As Exception
            Me.m_oForm.Cursor = Cursors.Default()
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            BuscarYMostrarEntidades(m_sNifEntidadSeleccionada)
        End Try
    End Sub
    Private Sub MenuNuevaBusqueda(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ResetForm()
            ' Edit mode is entered only from Display mode. Other modes are left as they are.
            If m_oForm.displayMode = DisplayModes.View Then
                ModoEdicion()
            End If
            m_oForm.textboxEntidad.Focus()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Eventos Controles"

#Region "Grids "
    Friend Sub GridEntidades_CurrentCellChanged()
        Dim iFilaSeleccionada As Integer
        Try
            Dim oGridCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
            oGridCurrentCell = m_oForm.GridEntidades.CurrentCell
            iFilaSeleccionada = oGridCurrentCell.RowIndex
            ' While m_bLanzarEvento is False, the change comes from code rather than the user
            ' and is ignored.
            If m_bLanzarEvento Then
                ' Only changes in the selection column count. Seleccion is 4, and the row
                ' header takes grid column 0, so this is grid column 5. Afterwards the current
                ' cell is put back on the same row.
                If oGridCurrentCell.ColIndex = iColumnsEntidades.Seleccion + 1 Then
                    CompruebaEntidadSeleccionadaUnica(oGridCurrentCell.RowIndex)
                    m_oForm.GridEntidades.CurrentCell.MoveTo(iFilaSeleccionada, iColumnsEntidades.Seleccion + 1)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region


#Region "TextBox"
    Friend Sub textboxEntidad_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Try
            ' Pressing Enter in the search box does the same as the search menu item.
            If e.KeyCode = Keys.Enter Then
                MenuBuscarEntidades(sender, e)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
#End Region


#End Region

#Region "Inicialización de controles"

#Region "Reset"

    Private Sub ResetForm()
        Try
            ResetControles()
            ResetdTableEntidadesLocal()
            ResetVariablesEntidadSeleccionada()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub ResetControles()
        Try
            m_oForm.textboxEntidad.Text = ""
            ' NOTA: Cuando se vacia el grid salta el sucesco GridEntidades.CurrentCellChanged of object.
            ' Al estar en el modo consulta no importa haermos vaciar el grid con la propiedad de resetGridEntidades en esta línea,
            ' pero puede dar problemas de lógica en el futuro
            ' no lanzaremos el case del currentCellChanged del grid
            m_bLanzarEvento = False

            ResetGridEntidades()

            m_bLanzarEvento = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ' Reseteamos las variables que almacenan los valores de la entidad seleccionada
    Private Sub ResetVariablesEntidadSeleccionada()
        Try
            m_iIdEntidadSeleccionada = -1
            ' Variables que almacenen el nif y nombre de entidad seleccionada concatenado con el nif de la que quiere ser
            m_sNifEntidadSeleccionada = ""
            m_sNifNombreEntidadSeleccionada = ""


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub ResetGridEntidades()
        Try
            If Not IsNothing(m_oForm.GridEntidades.Binder) AndAlso m_oForm.GridEntidades.Binder.RecordCount > 0 Then
                ' The Binder is Nothing until the grid is first filled. Records 0 through
                ' RecordCount - 1 are removed here.
                m_oForm.GridEntidades.Binder.RemoveRecords(0, m_oForm.GridEntidades.Binder.RecordCount - 1)
            End If
            m_oForm.GridEntidades.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ' Resetar el datatable de entidades local y el arraylist de control de repetidos
    Private Sub ResetdTableEntidadesLocal()
        Try
            ' The table and the id list are created in Form_Load, so this method, and every
            ' menu action that reaches it, needs Form_Load to have run. The two are cleared
            ' together because the list records which ids the table holds.
            m_dTableEntidadesLocal.Rows.Clear()
            m_ArrayFiltrosBusqueda.Clear()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Buscar"
    Private Sub BuscarEntidades(ByVal sNif As String)
        Dim oFiltrosPredefinidos As FiltrosPredefinidosServidor
        Dim sCondiciones As String
        Dim iNumeroParametros As Integer = 2  ' nombre y nif
        Dim oOrden As DataOrdering = DataOrdering.Ascending

        Try
            oFiltrosPredefinidos = New FiltrosPredefinidosServidor
            ' Single quotes in the NIF are doubled so the value stays inside the SQL literal:
            ' O'X becomes O''X.
            sCondiciones = "DATOS_ENTIDADES_ENTIDADES.NIF='" & Replace(sNif, "'", "''") & "'"
            ' m_dTableEntidades is replaced on every search. Only m_dTableEntidadesLocal keeps
            ' earlier results.
            m_dTableEntidades = oFiltrosPredefinidos.ObtenerResultados(TiposEntidadesBuscables.PersonasYOrganismos, sCondiciones, ResourcesPool.ActualLanguage, iNumeroParametros, oOrden)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oFiltrosPredefinidos = Nothing
        End Try

    End Sub
#End Region

#Region "Grid"


    Private Sub RellenarGridEntidades(ByVal dTable As DataTable)
        Try
            With Me.m_oForm.GridEntidades
                .SuspendLayout()

                'Necesitamos esto para poder ponerle el número de documento; el SetCurrentCell hace lo que ponga en tipo
                'en este caso no necesitamos un buttonrown en el grid. añadimos la columna de selección
                ConfigurarColumnaSeleccion(dTable)

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = True
                ' The grid is bound to the same table instance on each call, so rows added
                ' between calls appear after this runs again.
                .Binder.DataSource = dTable
                .ChangeDisplayMode(DisplayModes.View)
                .SetColumnCellType(0, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsEntidades.Nombre, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsEntidades.Nif, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(iColumnsEntidades.Seleccion, WinDataGrid.CellTypes.CheckBox)
                .AllowResizeToFit = False

                ' Se debe definir el ancho de las columnas del grid
                .SetColWidth(iColumnsEntidades.Nombre + 1, iColumnsEntidades.Nombre + 1, iColumnsEntidadesWidth.Nombre)
                .SetColWidth(iColumnsEntidades.Nif + 1, iColumnsEntidades.Nif + 1, iColumnsEntidadesWidth.Nif)
                .SetColWidth(iColumnsEntidades.Seleccion + 1, iColumnsEntidades.Seleccion + 1, iColumnsEntidadesWidth.Seleccion)

                ' Ocultamos la columna del Tipo de Organismo
                .SetColHidden(iColumnsEntidades.iIdTipoOrganismo + 1, iColumnsEntidades.iIdTipoOrganismo + 1, True)

                .Properties.RowHeaders = True
                .ResumeLayout()
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "Datatable para cargar en Grid"

    ' El datatable cargará posteriormente el grid, le añadiremos una columna que sera check box y visible,
    ' le indicaremos que cree las columnas automaticamente (En el siguiente método)
    ' habra que inicializarlas a false (0)
    Private Sub ConfigurarColumnaSeleccion(ByVal m_dTable As DataTable)
        Try
            ' Creamos la columna
            If Not m_dTable.Columns.Contains(" ") Then
                m_dTable.Columns.Add(" ", Type.GetType("System.Int16"))
                ' La inicializamos a 0
                m_dTable.Columns(" ").DefaultValue = 0
            End If
            ' Every row goes back to 0 each time the grid is refilled, so any earlier tick is
            ' cleared.
            For iFila As Integer = 0 To m_dTable.Rows.Count - 1
                m_dTable.Rows(iFila)(" ") = 0
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Datatable de entidades local"
    ' Creación del datatable de entidades porque la variable de búsqueda de entidades ya está comprometida
    Private Sub CreaTablaEntidadesLocal()
        Try
            m_dTableEntidadesLocal = New DataTable
            ' This column order must match iColumnsEntidades. ConfigurarColumnaSeleccion later
            ' appends the " " column at position 4, which is Seleccion.
            m_dTableEntidadesLocal.Columns.Add("Id_Entidad", Type.GetType("System.Int32"))
            m_dTableEntidadesLocal.Columns.Add(NOMBRE_ENTIDAD, Type.GetType("System.String"))
            m_dTableEntidadesLocal.Columns.Add("Nif", Type.GetType("System.String"))
            m_dTableEntidadesLocal.Columns.Add("TipoOrganismo", Type.GetType("System.Int32"))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ' Añadimos al datatable local las entidades que no estén duplicadas
    Private Sub AñadirEntidadesADatatableLocal()
        Dim oRow As DataRow
        Try
            If Not IsNothing(m_dTableEntidades) AndAlso m_dTableEntidades.Rows.Count > 0 Then
                With m_dTableEntidades
                    For iFila As Integer = 0 To .Rows.Count - 1
                        ' Column 0 of the search result is the entity id. Ids already in
                        ' m_ArrayFiltrosBusqueda are skipped, so successive searches add rows
                        ' without repeats. Columns 1 to 3 are read by position as name, NIF
                        ' and type, so the result must keep that order.
                        If Not m_ArrayFiltrosBusqueda.Contains(.Rows(iFila)(0)) Then
                            m_ArrayFiltrosBusqueda.Add(.Rows(iFila)(0))
                            oRow = m_dTableEntidadesLocal.NewRow
                            oRow("Id_entidad") = .Rows(iFila)(0)
                            oRow(NOMBRE_ENTIDAD) = .Rows(iFila)(1)
                            oRow("Nif") = .Rows(iFila)(2)
                            oRow("TipoOrganismo") = .Rows(iFila)(3)
                            m_dTableEntidadesLocal.Rows.Add(oRow)
                        End If
                    Next
                End With
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


#End Region

#End Region


#Region "Métodos auxiliares"
    ' Comprueba que de todas las entidades del grid solo una se ha seleccionado
    Private Sub CompruebaEntidadSeleccionadaUnica(ByVal iFilaSeleccionada As Integer)
        Dim sNifSeleccionado As String
        Try
            ' Unticking the other rows changes cells, so the flag is cleared while this runs
            ' to keep GridEntidades_CurrentCellChanged from acting on those changes. It is set
            ' again at the end on the normal path.
            m_bLanzarEvento = False
            With m_oForm.GridEntidades

                sNifSeleccionado = .Item(iFilaSeleccionada, iColumnsEntidades.id_Entidad + 1).Text
                ' The selection column is Int16, so a ticked box reads "1" and a cleared one
                ' reads "0".
                If CDbl(.Item(iFilaSeleccionada, iColumnsEntidades.Seleccion + 1).Text) = 1 Then
                    m_iIdEntidadSeleccionada = CInt(.Item(iFilaSeleccionada, iColumnsEntidades.id_Entidad + 1).Text)
                    ' Variables que almacenen el nif y nombre de entidad seleccionada concatenado con el nif de la que quiere ser
                    m_sNifEntidadSeleccionada = .Item(iFilaSeleccionada, iColumnsEntidades.Nif + 1).Text
                    m_sNifNombreEntidadSeleccionada = .Item(iFilaSeleccionada, iColumnsEntidades.Nombre + 1).Text
                    ' Grid rows start at 1 because row 0 is the header, so rows 1 to
                    ' RecordCount are the data rows. Every row whose id text differs from the
                    ' ticked one is unticked, which leaves at most one ticked box.
                    ' sNifSeleccionado holds the id text, not a NIF.
                    For iFila As Integer = 1 To .Binder.RecordCount
                        ' la entidad de la fila no es la seleccionada
                        If .Item(iFila, iColumnsEntidades.id_Entidad + 1).Text <> sNifSeleccionado Then
                            .Item(iFila, iColumnsEntidades.Seleccion + 1).Text = 0
                        End If

                    Next
                Else
                    m_iIdEntidadSeleccionada = -1
                    m_sNifEntidadSeleccionada = ""
                    m_sNifNombreEntidadSeleccionada = ""
                End If
            End With
            m_bLanzarEvento = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Change Mode"

    Private Sub ControlesModoEdicion()
        Try
            m_WinXPcontextMenu.Item(0)(iItemsMenuEntidades.NuevaBusqueda).Enabled = True
            m_WinXPcontextMenu.Item(0)(iItemsMenuEntidades.BuscarEntidades).Enabled = True
            m_WinXPcontextMenu.Item(0)(iItemsMenuEntidades.Fusionar).Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Private Sub ModoEdicion()
        Try
            m_oForm.SuspendLayout()
            m_oForm.ChangeDisplayMode(DisplayModes.Edit)
            'cambiar el context menu
            ControlesModoEdicion()
            m_oForm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub ModoConsulta()
        Try
            m_oForm.SuspendLayout()
            m_oForm.ChangeDisplayMode(DisplayModes.View)
            'cambiar el context menu
            ControlesModoConsulta()
            m_oForm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Private Sub ControlesModoConsulta()
        Try
            m_WinXPcontextMenu.Item(0)(iItemsMenuEntidades.NuevaBusqueda).Enabled = True
            m_WinXPcontextMenu.Item(0)(iItemsMenuEntidades.BuscarEntidades).Enabled = True
            m_WinXPcontextMenu.Item(0)(iItemsMenuEntidades.Fusionar).Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Cambio de Idioma"
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' Se reescribe todos los textos

            m_oForm.Text = ResourcesPool.GetString("TextFusionarEntidades")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

End Class

' Runs an address-editing form for one owner. Addresses come from Entidad, the list shows either
' current or end-dated ones, and the selected row is copied into editing controls. New, edit and
' end-date actions switch layouts through CambiarEstadoForm, and Accept checks the input, saves
' through Entidad and reloads with Refrescar. Country, region, province and municipality combos
' form a cascade fed from a client cache. A cadastral reference can fill and lock the address
' fields, and a changed reference must be validated before saving. FormDirecciones_Load must run
' first, since it fills m_dSetTipos, binds the combos and measures the form heights.
Imports Syncfusion.Windows.Forms.Grid
Imports Generic
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.ServiceComponents
Imports Generic.Databases.SQL
Imports Generic.Security

Imports System.Runtime.InteropServices
Imports Generic.DataManager.Database
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources

Imports Gui
Imports Gui.Forms

''' <summary>
''' Holds no controls of its own: every read and write goes through m_MefrmFormDirecciones. The
''' Friend and Public members are the entry points the form calls, and the Private ones are helpers
''' shared among them.
''' </summary>
Public Class FormDireccionesCode

#Region "Declaraciones Públicas"
    ''' <summary>
    ''' Evento para indicar que se ha invocado el metodo Show del formulario en cuestion
    ''' </summary>
    ''' <param name="frm">formulario que se ha mostrado</param>
    ''' <remarks></remarks>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region "Variables privadas "
    ''' <summary>
    ''' Form whose controls this class reads and writes; the constructor supplies it once.
    ''' </summary>
    Private m_MefrmFormDirecciones As FormDirecciones
    Private m_iCurrentLanguage As Integer
    Private m_bLenguajeCargado As Boolean
    'Direcciones
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Raw result of GetDomiciliosCompleto. Its first table holds both current and end-dated
    ''' addresses, and CargarListaDirecciones filters it on each view switch without fetching again.
    ''' </summary>
    Private m_dSetDirecciones As DataSet
    ''' <summary>
    ''' Id of the entity that owns the addresses; every fetch, insert, update and end-date call
    ''' passes it.
    ''' </summary>
    Private m_iIdObjetoDomicilio As Integer
    ''' <summary>
    ''' Id of the address currently shown in the controls. CargaDireccionEnControles sets it, and it
    ''' is 0 when the list is empty. Updates, end-dating and the georeference lookup all use it, so
    ''' a row must be loaded before those run.
    ''' </summary>
    Private m_iIdDomicilio As Integer
    Private oEntidad As Entidad
    ''' <summary>
    ''' True while a new address is being entered; GuardarDireccion inserts when it is set and
    ''' updates otherwise. menuNuevo sets it together with m_bEditando, so "new" always implies
    ''' "editing".
    ''' </summary>
    Private m_bEsNuevo As Boolean
    Private m_dViewDireccionesFiltrado As DataView

    ''' <summary>
    ''' True while the edit group is open. In that case Cancel discards the changes through
    ''' Refrescar instead of closing, and grid clicks stop loading rows.
    ''' </summary>
    Private m_bEditando As Boolean
    ''' <summary>
    ''' Kind of owner the addresses belong to. It decides the default address type, the column
    ''' widths, the envío checkbox and whether the one-municipality rule applies.
    ''' </summary>
    Private m_iTipoDireccion As ComponentesDeServidor.Constantes.AgrupadoresTipos
    ''' <summary>
    ''' When set, the form opens straight into EdicionExpediente without loading existing addresses.
    ''' </summary>
    Private m_bExpedienteNuevo As Boolean

    ''' <summary>
    ''' Georeference rows for the address loaded last; LimpiarForm empties its first table when
    ''' clearing the form.
    ''' </summary>
    Private m_dSetGeoreferencias As DataSet
    ''' <summary>
    ''' Set when an Expediente had no addresses at load time; Accept then labels Cancel with
    ''' TextContinuar instead of TextFinalizar.
    ''' </summary>
    Private m_bSinDireccionesAlCargar As Boolean
    ''' <summary>
    ''' Any text change in the reference box raises Modified, and only a successful
    ''' CargarDatosCatastro raises Validated. Accept refuses to save a checked reference that is
    ''' modified but not validated.
    ''' </summary>
    Private m_bRefCatastralModificada As Boolean
    Private m_bRefCatastralValidada As Boolean
    ''' <summary>
    ''' Municipality text of the first list row, captured on load and on refresh. The end-date path
    ''' of ComprobarMunicipiosDistintos compares it against the selected row.
    ''' </summary>
    Private m_sMunicipoActivo As String

    ''' <summary>
    ''' The four layouts CambiarEstadoForm applies: browsing current addresses, browsing end-dated
    ''' ones, editing a non-Expediente address, and editing an Expediente address with the cadastral
    ''' reference controls.
    ''' </summary>
    Private Enum estadoForm
        vista
        vistaEliminados
        Edicion
        EdicionExpediente
    End Enum

    ''' <summary>
    ''' Member order equals the subitem index in each list-view row, so Columnas.Calle reads subitem
    ''' 2 and Columnas.EnvioNotificacion reads subitem 19. The order must match the column order of
    ''' the bound table.
    ''' </summary>
    Private Enum Columnas
        Id_Domicilio
        TipoDomicilio
        Calle
        Numero
        Piso
        Cp
        Municipio
        Provincia
        Region
        Pais
        Fecha_inicial
        Fecha_Final
        Id_Municipio
        Id_Area_Municipio
        Id_Area_Provincia
        Id_Area_Region
        Id_Area_Pais
        Id_Tipo_Domicilio 'campo de la tabla domicilios_objeto
        sAlias
        EnvioNotificacion

    End Enum

    Private Enum ColumnasGeoreferencias
        Id_Georeferencia
        Georeferencia
    End Enum

    ''' <summary>
    ''' Default country and region area ids, applied by SeleccionarValoresPorDefectoEnCombos when a
    ''' new address is started.
    ''' </summary>
    Private Const ID_AREA_ESPAÑA As Integer = 100
    Private Const ID_AREA_GALICIA As Integer = 71

    ''' <summary>
    ''' Address-type ids preselected by owner kind: Estudio gets 2, Expediente gets 3 and any other
    ''' kind gets 1.
    ''' </summary>
    Private Const ID_TIPO_DOMICILIO_PARTICULAR As Integer = 1
    Private Const ID_TIPO_DOMICILIO_ESTUDIO As Integer = 2
    Private Const ID_TIPO_DOMICILIO_UBICACION As Integer = 3

    Private HEIGHT_FORM_EDITING As Integer = 420
    Private HEIGHT_FORM As Integer = 225
    ''' <summary>
    ''' Heights actually applied to the form. FormDirecciones_Load computes both: the edit height
    ''' from the bottom of the address group, and the view height from the bottom of WinRoundPanel1.
    ''' </summary>
    Private iHEIGHTFORMEDITING As Integer = 0
    Private iHEIGHTFORM As Integer = 0


#End Region

    ''' <summary>
    ''' Locality id sent with every insert and update; the user never picks a locality on this form.
    ''' </summary>
    Public Const ID_LOCALIDAD_PREDEFINIDA As Integer = 50000
#Region "Contructor"

    ''' <summary>
    ''' constructora de la clase Form
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByRef frmFormDirecciones As FormDirecciones, ByVal iIdEntidad As Integer, ByVal iTipoDireccion As ComponentesDeServidor.Constantes.AgrupadoresTipos, ByVal bExpedienteNuevo As Boolean)
        ' Stores the owner and the mode only. Data loading waits for FormDirecciones_Load, which
        ' also recomputes the heights used here and reapplies them through CambiarEstadoForm.
        Try
            m_MefrmFormDirecciones = frmFormDirecciones
            m_iIdObjetoDomicilio = iIdEntidad
            m_MefrmFormDirecciones.WinRbtVigentes.Checked = True
            m_iTipoDireccion = iTipoDireccion
            m_bExpedienteNuevo = bExpedienteNuevo
            oEntidad = New Entidad

            'si es el tab de direcciones inicio el form en modo edicion ya que solo se pueden añadir direcciones
            If m_bExpedienteNuevo Then
                m_MefrmFormDirecciones.Height = iHEIGHTFORMEDITING
            Else
                m_MefrmFormDirecciones.Height = Me.iHEIGHTFORM + 10
            End If
        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown untouched. Any other
            ' exception is logged remotely once and replaced by a new LogSavedException. Every
            ' method here follows this pattern, except the menu entry points, which show the error
            ' to the user instead.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub 'New
#End Region

#Region "Métodos públicos"

    ''' <summary>
    ''' Método que determinar las operaciones a realizar cuando se realizan acciones que provocan 
    ''' el refresco del formulario principal
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub FormDirecciones_Load()

        ' Initial load: binds the combos once, measures the two form heights, then either opens a
        ' new Expediente entry or loads and lists the current addresses. Refrescar repeats the
        ' loading part but never binds combos, measures heights or starts a new entry by itself.
        Try
            m_iCurrentLanguage = ResourcesPool.ActualLanguage
            m_bEsNuevo = False
            m_bEditando = False

            m_MefrmFormDirecciones.WinRbtVigentes.Checked = True

            ' DropDown style lets the user type into the municipality and province combos instead
            ' of only picking from the list.
            m_MefrmFormDirecciones.WinComboMunicipio.DropDownStyle = ComboBoxStyle.DropDown
            m_MefrmFormDirecciones.WinComboProvincia.DropDownStyle = ComboBoxStyle.DropDown
            m_MefrmFormDirecciones.WinComboTipoDomicilio.ChangeDisplayMode(Gui.DisplayModes.View)

            ' Must come before any row is loaded into the combos, because it fills m_dSetTipos and
            ' binds the chain from country down to municipality.
            CargarCombos()

            ' Example: a group at Top 120 with Height 260 gives an edit height of 430. The view
            ' height likewise ends 50 pixels below WinRoundPanel1.
            Me.iHEIGHTFORMEDITING = m_MefrmFormDirecciones.WinGroupDirecciones.Top + m_MefrmFormDirecciones.WinGroupDirecciones.Height + 50
            Me.iHEIGHTFORM = m_MefrmFormDirecciones.WinRoundPanel1.Top + m_MefrmFormDirecciones.WinRoundPanel1.Height + 50

            If (m_bExpedienteNuevo) Then
                CambiarEstadoForm(estadoForm.EdicionExpediente)
            Else
                CambiarEstadoForm(estadoForm.vista)
                CargarDataSetDirecciones()
                CargarListaDirecciones()
            End If

            ' If there are rows but none is selected, the first one is selected, so
            ' SelectedIndices(0) below always has a value. That row's data then fills the
            ' controls.
            If (m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count > 0) Then
                If (m_MefrmFormDirecciones.WinListViewDomicilios.SelectedIndices.Count = 0) Then
                    m_MefrmFormDirecciones.WinListViewDomicilios.Items(0).Selected = True
                    m_MefrmFormDirecciones.WinListViewDomicilios.Focus()
                    m_MefrmFormDirecciones.btnEditar.Enabled = True
                    m_MefrmFormDirecciones.btnEliminar.Enabled = True
                End If
                CargaDireccionEnControles(m_MefrmFormDirecciones.WinListViewDomicilios.SelectedIndices(0))
                m_MefrmFormDirecciones.Height = Me.iHEIGHTFORM
                ' SubItems(6) is the Municipio column. The first row's municipality becomes the
                ' reference for the end-date check in ComprobarMunicipiosDistintos.
                m_sMunicipoActivo = m_MefrmFormDirecciones.WinListViewDomicilios.Items(0).SubItems(6).Text
            Else
                m_MefrmFormDirecciones.btnEditar.Enabled = False
                m_MefrmFormDirecciones.btnEliminar.Enabled = False
                ' An Expediente with no address starts a new entry at once and remembers this, so
                ' Accept later labels Cancel with TextContinuar.
                If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente) Then
                    menuNuevo()
                    m_bSinDireccionesAlCargar = True
                End If

            End If

            ' Runs after the list is filled, because the envío checkbox rule depends on the item
            ' count and on the selection.
            ComprobarEdicionCheckBoxEnvio()

            ' For TORNERA Estudio addresses the list is read-only: every action button is turned
            ' off again after CambiarEstadoForm has set them.
            If (ComponentesDeServidor.Constantes.TORNERA And m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Estudio) Then
                m_MefrmFormDirecciones.btnEditar.Enabled = False
                m_MefrmFormDirecciones.btnEliminar.Enabled = False
                m_MefrmFormDirecciones.btnNuevo.Enabled = False
                m_MefrmFormDirecciones.btnEliminar.Enabled = False
            End If

            ' The TORNERA build has no removed-address view and no restore.
            If (ComponentesDeServidor.Constantes.TORNERA) Then
                m_MefrmFormDirecciones.WinRbtVigentes.Visible = False
                m_MefrmFormDirecciones.WinRbtEliminados.Visible = False
                m_MefrmFormDirecciones.btnRestaurar.Visible = False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub 'Form_Load

    ''' <summary>
    ''' Función para refrescar el formulario de direcciones
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Refrescar()
        ' Reloads after a save, an end-date or a cancel. It clears the controls and flags,
        ' reapplies the base state and rebuilds the list from a fresh fetch, reusing the combo
        ' bindings and heights set by FormDirecciones_Load.
        Try
            m_iCurrentLanguage = ResourcesPool.ActualLanguage
            m_bEsNuevo = False
            m_bEditando = False

            ' Forces the current-address view, so a refresh always leaves the end-dated view.
            m_MefrmFormDirecciones.WinRbtVigentes.Checked = True

            LimpiarForm()

            If (m_bExpedienteNuevo) Then
                CambiarEstadoForm(estadoForm.EdicionExpediente)
            Else
                CambiarEstadoForm(estadoForm.vista)
                CargarDataSetDirecciones()
                CargarListaDirecciones()
            End If

            If (m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count > 0) Then
                If (m_MefrmFormDirecciones.WinListViewDomicilios.SelectedIndices.Count = 0) Then
                    m_MefrmFormDirecciones.WinListViewDomicilios.Items(0).Selected = True
                    m_MefrmFormDirecciones.WinListViewDomicilios.Focus()
                    m_MefrmFormDirecciones.btnEditar.Enabled = True
                    m_MefrmFormDirecciones.btnEliminar.Enabled = True
                End If

                CargaDireccionEnControles(m_MefrmFormDirecciones.WinListViewDomicilios.SelectedIndices(0))
                m_sMunicipoActivo = m_MefrmFormDirecciones.WinListViewDomicilios.Items(0).SubItems(6).Text
            Else
                m_MefrmFormDirecciones.btnEditar.Enabled = False
                m_MefrmFormDirecciones.btnEliminar.Enabled = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Applies one of the estadoForm layouts. The two view states hide the edit group and keep the
    ''' list usable; the two edit states show the group, lock the list and size the form for
    ''' editing. Only EdicionExpediente sets m_bEsNuevo and m_bEditando itself.
    ''' </summary>
    Private Sub CambiarEstadoForm(ByVal iEstado As estadoForm)
        Try
            Select Case iEstado
                Case estadoForm.vista 'vista idle
                    ' The same TORNERA Estudio lock as in FormDirecciones_Load is repeated here,
                    ' so returning to view after a refresh does not turn the buttons back on.
                    If (ComponentesDeServidor.Constantes.TORNERA And m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Estudio) Then
                        m_MefrmFormDirecciones.btnEditar.Enabled = False
                        m_MefrmFormDirecciones.btnEliminar.Enabled = False
                        m_MefrmFormDirecciones.btnNuevo.Enabled = False
                        m_MefrmFormDirecciones.btnRestaurar.Enabled = False
                    Else
                        m_MefrmFormDirecciones.btnNuevo.Enabled = True
                        m_MefrmFormDirecciones.btnEditar.Enabled = True
                        m_MefrmFormDirecciones.btnEliminar.Enabled = True
                        m_MefrmFormDirecciones.btnRestaurar.Enabled = False
                    End If
                    m_MefrmFormDirecciones.WinButtonAceptar.Enabled = False
                    m_MefrmFormDirecciones.WinButtonCancelar.Enabled = True
                    m_MefrmFormDirecciones.WinGroupDirecciones.ChangeDisplayMode(DisplayModes.View)
                    m_MefrmFormDirecciones.Height = Me.iHEIGHTFORM
                    m_MefrmFormDirecciones.WinGroupDirecciones.Visible = False
                    m_MefrmFormDirecciones.WinListViewDomicilios.Enabled = True

                Case estadoForm.vistaEliminados 'vista 
                    m_MefrmFormDirecciones.btnNuevo.Enabled = False
                    m_MefrmFormDirecciones.btnEditar.Enabled = False
                    m_MefrmFormDirecciones.btnEliminar.Enabled = False
                    If (ComponentesDeServidor.Constantes.TORNERA And m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Estudio) Then
                        m_MefrmFormDirecciones.btnRestaurar.Enabled = False
                    Else
                        m_MefrmFormDirecciones.btnRestaurar.Enabled = True
                    End If
                    m_MefrmFormDirecciones.WinButtonAceptar.Enabled = False
                    m_MefrmFormDirecciones.WinButtonCancelar.Enabled = True
                    m_MefrmFormDirecciones.WinGroupDirecciones.ChangeDisplayMode(DisplayModes.View)
                    m_MefrmFormDirecciones.Height = Me.iHEIGHTFORM
                    m_MefrmFormDirecciones.WinGroupDirecciones.Visible = False
                    m_MefrmFormDirecciones.WinListViewDomicilios.Enabled = True

                ' Edicion hides the cadastral reference controls and the group's check box, so
                ' non-Expediente addresses are always entered by hand.
                Case estadoForm.Edicion
                    m_MefrmFormDirecciones.btnNuevo.Enabled = False
                    m_MefrmFormDirecciones.btnEditar.Enabled = False
                    m_MefrmFormDirecciones.btnEliminar.Enabled = False
                    m_MefrmFormDirecciones.btnRestaurar.Enabled = False
                    m_MefrmFormDirecciones.WinButtonAceptar.Enabled = True
                    m_MefrmFormDirecciones.WinButtonCancelar.Enabled = True
                    m_MefrmFormDirecciones.WinGroupDirecciones.Visible = True
                    m_MefrmFormDirecciones.WinGroupDirecciones.ChangeDisplayMode(DisplayModes.Edit)
                    m_MefrmFormDirecciones.Height = Me.iHEIGHTFORMEDITING
                    m_MefrmFormDirecciones.WinTextBoxCalle.Focus()
                    m_MefrmFormDirecciones.txtReferenciaCatastral.Focus()

                    ' The group is unchecked first and WinGroupDirecciones_CheckedChanged is
                    ' called below, so the fields end up in manual-entry mode whatever the
                    ' previous state was.
                    m_MefrmFormDirecciones.WinGroupDirecciones.CheckVisible = False
                    m_MefrmFormDirecciones.WinGroupDirecciones.Checked = False
                    m_MefrmFormDirecciones.WinGroupDirecciones.text = ResourcesPool.GetString("TextColumnDomicilio")

                    m_MefrmFormDirecciones.lbRreferenciaCatastral.Visible = False
                    m_MefrmFormDirecciones.txtReferenciaCatastral.Visible = False
                    m_MefrmFormDirecciones.btnValidarReferencia.Visible = False
                    m_MefrmFormDirecciones.LinkLabel1.Visible = False
                    m_MefrmFormDirecciones.LinkLabel2.Visible = False
                    m_MefrmFormDirecciones.LinkLabel3.Visible = False
                    m_MefrmFormDirecciones.LinkLabel4.Visible = False
                    m_MefrmFormDirecciones.LinkLabel5.Visible = False
                    m_MefrmFormDirecciones.WinListViewDomicilios.Enabled = False

                    ComprobarEdicionCheckBoxEnvio()
                    WinGroupDirecciones_CheckedChanged()
                ' EdicionExpediente hides the address type, which is fixed for Expedientes, and
                ' shows the reference controls. It clears both reference flags, so a reference
                ' already loaded does not demand validation until it is edited.
                Case estadoForm.EdicionExpediente
                    m_MefrmFormDirecciones.btnNuevo.Enabled = False
                    m_MefrmFormDirecciones.btnEditar.Enabled = False
                    m_MefrmFormDirecciones.btnEliminar.Enabled = False
                    m_MefrmFormDirecciones.btnRestaurar.Enabled = False
                    m_MefrmFormDirecciones.WinButtonAceptar.Enabled = True
                    m_MefrmFormDirecciones.WinButtonCancelar.Enabled = True
                    m_MefrmFormDirecciones.WinGroupDirecciones.Visible = True
                    m_MefrmFormDirecciones.WinGroupDirecciones.ChangeDisplayMode(DisplayModes.Edit)
                    m_MefrmFormDirecciones.WinComboTipoDomicilio.Visible = False
                    m_MefrmFormDirecciones.WinLabelTipoDomicilio.Visible = False

                    m_MefrmFormDirecciones.Height = Me.iHEIGHTFORMEDITING
                    m_MefrmFormDirecciones.WinTextBoxCalle.Focus()
                    m_MefrmFormDirecciones.txtReferenciaCatastral.Focus()
                    ' Sets "new" even when reached from menuEditar. menuEditar resets m_bEsNuevo
                    ' to False after calling this method, and that order is what makes an edit
                    ' save as an update.
                    m_bEsNuevo = True
                    m_bEditando = True

                    m_bRefCatastralModificada = False
                    m_bRefCatastralValidada = False

                    m_MefrmFormDirecciones.lbRreferenciaCatastral.Visible = True
                    m_MefrmFormDirecciones.txtReferenciaCatastral.Visible = True
                    m_MefrmFormDirecciones.btnValidarReferencia.Visible = True
                    'si el grupo está visible ponemos el checked y el cursor por defecto en el grid
                    If (ComponentesDeServidor.Constantes.TORNERA OrElse m_MefrmFormDirecciones.txtReferenciaCatastral.Text <> "") Then
                        m_MefrmFormDirecciones.WinGroupDirecciones.Checked = True
                        m_MefrmFormDirecciones.txtReferenciaCatastral.Focus()
                    End If
                    m_MefrmFormDirecciones.WinListViewDomicilios.Enabled = False

                    ' Brings field enabling and the group title in line with the resulting check
                    ' state.
                    WinGroupDirecciones_CheckedChanged()
            End Select
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub 'CambiarEstadoForm
#End Region

#Region "Dataset direcciones"

    ''' <summary>
    ''' Replaces the address set with a fresh fetch in the current language; CargarListaDirecciones
    ''' rebuilds the list from it.
    ''' </summary>
    Private Sub CargarDataSetDirecciones()
        Try
            m_dSetDirecciones = New DataSet
            oEntidad.GetDomiciliosCompleto(m_iIdObjetoDomicilio, m_dSetDirecciones, ResourcesPool.ActualLanguage)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub 'CargarDataSetDirecciones

    ''' <summary>
    ''' Builds the list from m_dSetDirecciones without fetching again. Rows with a null fecha_final
    ''' are current, all others are end-dated, and the radio button decides which set is shown.
    ''' Example: rows A (no end date) and B (end-dated) show A under Vigentes and B under
    ''' Eliminados.
    ''' </summary>
    Friend Sub CargarListaDirecciones()
        Try
            Dim myNewDataTable As DataTable
            myNewDataTable = New DataTable
            ' Clone copies only the schema, so the filtered table starts empty but has the same
            ' columns.
            myNewDataTable = m_dSetDirecciones.Tables(0).Clone()
            Dim myDataRow As DataRow
            Dim myNewDataRow As DataRow
            For Each myDataRow In m_dSetDirecciones.Tables(0).Rows
                If (m_MefrmFormDirecciones.WinRbtVigentes.Checked) Then
                    If (myDataRow.Item("fecha_final") Is DBNull.Value) Then 'fecha_final
                        myNewDataRow = myNewDataTable.NewRow
                        myNewDataRow.ItemArray = myDataRow.ItemArray
                        myNewDataTable.Rows.Add(myNewDataRow)
                    End If
                Else
                    If Not (myDataRow.Item("fecha_final") Is DBNull.Value) Then 'fecha_final
                        myNewDataRow = myNewDataTable.NewRow
                        myNewDataRow.ItemArray = myDataRow.ItemArray
                        myNewDataTable.Rows.Add(myNewDataRow)
                    End If
                End If
            Next
            ' The copy keeps the original Mandarfactura values while the column is dropped and
            ' re-added as text. Rows keep the same order, so index i points to the same row in
            ' both tables.
            Dim dDataEnvio As DataTable = myNewDataTable.Copy
            myNewDataTable.Columns.Remove("Mandarfactura")
            Dim i As Integer

            ' Columns.Add with only a name creates a String column at the end. A stored 1 becomes
            ' "Si", and anything else, including null, becomes an empty string.
            ' CargaDireccionEnControles compares this text with "si" ignoring case.
            myNewDataTable.Columns.Add("Mandarfactura")
            For i = 0 To dDataEnvio.Rows.Count - 1
                If ((dDataEnvio.Rows(i).Item("Mandarfactura") IsNot DBNull.Value) AndAlso (dDataEnvio.Rows(i).Item("Mandarfactura") = 1)) Then
                    myNewDataTable.Rows(i).Item("Mandarfactura") = "Si"
                Else
                    myNewDataTable.Rows(i).Item("Mandarfactura") = ""
                End If
            Next

            ' BeginUpdate and EndUpdate bracket both the rebind and the width changes, so the list
            ' redraws only once.
            m_MefrmFormDirecciones.WinListViewDomicilios.BeginUpdate()
            m_MefrmFormDirecciones.WinListViewDomicilios.Bind(myNewDataTable)
            m_MefrmFormDirecciones.WinListViewDomicilios.Refresh()

            ' Runs after Bind, once the columns whose widths it sets exist.
            EstablecerAnchoColumnas()
            m_MefrmFormDirecciones.WinListViewDomicilios.EndUpdate()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Width 0 hides a column. Id and area columns (0, 12 to 18) are always hidden. Type (1) is
    ''' hidden for Expedientes, whose type is fixed. Envío (19) is shown only for Estudio
    ''' outside TORNERA.
    ''' </summary>
    Private Sub EstablecerAnchoColumnas()
        ' Widths are set by index into the bound columns, matching Columnas: 2 street, 3 number, 4
        ' floor, 5 postcode, 6 municipality, 7 to 9 province, region and country, 10 and 11 the
        ' two dates.
        Try
            If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente) Then
                m_MefrmFormDirecciones.WinListViewDomicilios.Columns(1).Width = 0
            Else
                m_MefrmFormDirecciones.WinListViewDomicilios.Columns(1).Width = 60
            End If

            If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Estudio And Not ComponentesDeServidor.Constantes.TORNERA) Then
                m_MefrmFormDirecciones.WinListViewDomicilios.Columns(19).Width = 40
            Else
                m_MefrmFormDirecciones.WinListViewDomicilios.Columns(19).Width = 0
            End If


            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(2).Width = 200
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(3).Width = 40
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(4).Width = 40
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(5).Width = 45
            If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente) Then
                m_MefrmFormDirecciones.WinListViewDomicilios.Columns(6).Width = 144
            Else
                m_MefrmFormDirecciones.WinListViewDomicilios.Columns(6).Width = 90
            End If
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(7).Width = 70
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(8).Width = 60
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(9).Width = 55

            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(0).Width = 0
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(12).Width = 0
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(13).Width = 0
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(14).Width = 0
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(15).Width = 0
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(16).Width = 0

            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(11).Width = 70
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(10).Width = 70

            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(17).Width = 0
            m_MefrmFormDirecciones.WinListViewDomicilios.Columns(18).Width = 0
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Eventos de los menus"
    ''' <summary>
    ''' Starts a new address: clears the controls, opens the edit state that fits the owner kind,
    ''' relabels the buttons and preselects defaults. Errors are shown to the user here rather than
    ''' rethrown.
    ''' </summary>
    Public Sub menuNuevo()
        Try
            LimpiarForm()
            If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente) Then
                CambiarEstadoForm(estadoForm.EdicionExpediente)
            Else
                CambiarEstadoForm(estadoForm.Edicion)
            End If

            m_MefrmFormDirecciones.WinButtonAceptar.Text = ResourcesPool.GetString("TextAniadir")
            m_MefrmFormDirecciones.WinButtonCancelar.Text = ResourcesPool.GetString("TextCancelar")
            ' Defaults go in after the state change. Otherwise WinGroupDirecciones_CheckedChanged,
            ' run inside CambiarEstadoForm, would re-enable the municipality combo that the
            ' defaults lock.
            SeleccionarValoresPorDefectoEnCombos()
            m_bEditando = True
            m_bEsNuevo = True

            ' Re-evaluated with m_bEsNuevo now True, so when rows exist the checkbox starts
            ' unticked and editable instead of copying the selected row's flag.
            ComprobarEdicionCheckBoxEnvio()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Opens the loaded address for editing. The m_iIdDomicilio set by the last
    ''' CargaDireccionEnControles decides which row GuardarDireccion updates.
    ''' </summary>
    Public Sub menuEditar()
        Try
            If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente) Then
                CambiarEstadoForm(estadoForm.EdicionExpediente)
            Else
                CambiarEstadoForm(estadoForm.Edicion)
            End If

            m_bEditando = True
            m_MefrmFormDirecciones.WinButtonAceptar.Text = (ResourcesPool.GetString("TextAceptar"))
            m_MefrmFormDirecciones.WinButtonCancelar.Text = ResourcesPool.GetString("TextCancelar")
            ' Must follow CambiarEstadoForm, which sets m_bEsNuevo for Expedientes; without this
            ' line the edit would be saved as an insert.
            m_bEsNuevo = False

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the selected address by setting its end date through ActualizaFechaFinalDomicilio,
    ''' passes bEliminar through to that call, then reloads. For an Expediente, removing the only
    ''' current address is refused, and the one-municipality check runs before the server call.
    ''' </summary>
    Public Sub menuActualizar(ByVal bEliminar As Boolean)
        Try
            If (bEliminar = True AndAlso m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente) Then
                'Dejamos como mínimo creado un domicilio si no tiene ni registro puesto
                If m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count <= 1 Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageEliminarUltimoEmplazamientoExpediente"))
                    Exit Sub
                End If
            End If

            If m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count = 0 Then
            Else
                m_MefrmFormDirecciones.Cursor = Cursors.WaitCursor

                ' Neither flag is set in view state, so the check compares m_sMunicipoActivo with
                ' the selected row's municipality. A mismatch aborts here, and Finally still
                ' restores the cursor.
                If (ComprobarMunicipiosDistintos()) Then
                    Exit Sub
                Else
                    ' The connected-user state is sent as the access token, the same way as in
                    ' GuardarDireccion.
                    oEntidad.ActualizaFechaFinalDomicilio(m_iIdDomicilio, m_iIdObjetoDomicilio, New Object() {EstadoDeUsuario.UsuarioConectado}, bEliminar)
                    Refrescar()
                    m_MefrmFormDirecciones.WinButtonCancelar.Text = ResourcesPool.GetString("TextFinalizar")
                End If
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            m_MefrmFormDirecciones.Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#Region "WinGridDirecciones (Eventos)"

    ''' <summary>
    ''' Clears every input. Combos go to value 0, and the type combo goes to no selection except for
    ''' Expedientes, whose type stays fixed. Clearing the georeference rows stops an old reference
    ''' from showing for a new address.
    ''' </summary>
    Private Sub LimpiarForm()
        Try
            With m_MefrmFormDirecciones
                .WinTextBoxCalle.Text = ""
                .WinTextBoxCodPostal.Text = ""
                .WinTextBoxNumero.Text = ""
                .WinTextBoxPiso.Text = ""
                .WinComboPais.SelectedValue = 0
                .WinComboRegion.SelectedValue = 0
                .WinComboProvincia.SelectedValue = 0
                .WinComboMunicipio.SelectedValue = 0

                If (Not m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente) Then
                    .WinComboTipoDomicilio.SelectedValue = Nothing
                End If

                .CheckBoxEnvios.Checked = False
                .txtReferenciaCatastral.Text = ""
                .WinGroupDirecciones.Checked = False

            End With

            'Limpiamos la tabla de georeferncias
            If (m_dSetDirecciones IsNot Nothing AndAlso m_dSetDirecciones.Tables.Count > 0) Then
                If (m_dSetGeoreferencias IsNot Nothing) Then
                    m_dSetGeoreferencias.Tables(0).Rows.Clear()
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Evento que salta al hacer click en alguna fila de la grid de direcciones, para 
    ''' cargar la información de la misma en los labels
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub GridDirecciones_CellClick(ByVal sender As System.Object, ByVal e As GridCellClickEventArgs)
        Try
            ' Rows load only while browsing, and row indices of 0 or less are ignored.
            If (Not m_bEditando And Not m_bEsNuevo And e.RowIndex > 0) Then
                CargaDireccionEnControles(e.RowIndex)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub WinListViewDomicilios_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Expects a selection to exist when clicked; the loaded row becomes the target of the
            ' edit and end-date actions.
            CargaDireccionEnControles(m_MefrmFormDirecciones.WinListViewDomicilios.SelectedIndices(0))

            ' If the edit group is still in Edit mode, editing restarts on the newly loaded row.
            If (m_MefrmFormDirecciones.WinGroupDirecciones.DisplayMode = DisplayModes.Edit) Then 'Estamos en edición
                menuEditar()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


#End Region

    ''' <summary>
    ''' Switching between current and end-dated views refilters the rows already fetched, then
    ''' applies the matching view state. It loads the first row, or clears the controls when the
    ''' view is empty.
    ''' </summary>
    Friend Sub WinRbtVigentes_CheckedChanged()
        Try
            CargarListaDirecciones()

            If (m_MefrmFormDirecciones.WinRbtVigentes.Checked = True) Then
                CambiarEstadoForm(estadoForm.vista)
            Else
                CambiarEstadoForm(estadoForm.vistaEliminados)
            End If

            If (m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count > 0) Then
                If (m_MefrmFormDirecciones.WinListViewDomicilios.SelectedIndices.Count = 0) Then
                    m_MefrmFormDirecciones.WinListViewDomicilios.Items(0).Selected = True
                    m_MefrmFormDirecciones.WinListViewDomicilios.Focus()
                    m_MefrmFormDirecciones.btnEditar.Enabled = True
                    m_MefrmFormDirecciones.btnEliminar.Enabled = True
                End If
                CargaDireccionEnControles(m_MefrmFormDirecciones.WinListViewDomicilios.SelectedIndices(0))
            Else
                m_MefrmFormDirecciones.btnEditar.Enabled = False
                m_MefrmFormDirecciones.btnEliminar.Enabled = False
                LimpiarForm()
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Copies one list-view row into the controls by Columnas index and records its address id.
    ''' Combos are set from the hidden id columns, not the visible names, and in the order country,
    ''' region, province, municipality, because each change handler below reloads the child combo
    ''' from its parent's id.
    ''' </summary>
    Private Sub CargaDireccionEnControles(ByVal iFila As Integer)
        Try
            Dim LineaDireccion As ListViewItem
            Dim bMostrarTelefono As Boolean
            If (m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count > 0) Then
                LineaDireccion = m_MefrmFormDirecciones.WinListViewDomicilios.Items(iFila)
                ' bMostrarTelefono only means the list has rows. When it is False, the text fields
                ' are cleared, the combos keep their values and m_iIdDomicilio becomes 0.
                bMostrarTelefono = True
            Else
                bMostrarTelefono = False
            End If

            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.Id_Domicilio))) Then
                m_iIdDomicilio = CInt(LineaDireccion.SubItems(Columnas.Id_Domicilio).Text)
            Else
                m_iIdDomicilio = 0
            End If

            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.Calle))) Then
                m_MefrmFormDirecciones.WinTextBoxCalle.Text = (LineaDireccion.SubItems(Columnas.Calle).Text)
            Else
                m_MefrmFormDirecciones.WinTextBoxCalle.Text = ""
            End If

            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.Numero))) Then
                m_MefrmFormDirecciones.WinTextBoxNumero.Text = (LineaDireccion.SubItems(Columnas.Numero).Text)
            Else
                m_MefrmFormDirecciones.WinTextBoxNumero.Text = ""
            End If
            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.Piso))) Then
                m_MefrmFormDirecciones.WinTextBoxPiso.Text = (LineaDireccion.SubItems(Columnas.Piso).Text)
            Else
                m_MefrmFormDirecciones.WinTextBoxPiso.Text = ""
            End If

            ' A combo with no value for this row keeps its previous selection; nothing clears it
            ' here.
            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.Pais))) Then
                m_MefrmFormDirecciones.WinComboPais.SelectedValue = (LineaDireccion.SubItems(Columnas.Id_Area_Pais).Text)
            End If

            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.Region))) Then
                m_MefrmFormDirecciones.WinComboRegion.SelectedValue = (LineaDireccion.SubItems(Columnas.Id_Area_Region).Text)
            End If

            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.Provincia))) Then
                m_MefrmFormDirecciones.WinComboProvincia.SelectedValue = (LineaDireccion.SubItems(Columnas.Id_Area_Provincia).Text)
            End If

            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.Id_Area_Municipio))) Then
                m_MefrmFormDirecciones.WinComboMunicipio.SelectedValue = (LineaDireccion.SubItems(Columnas.Id_Area_Municipio).Text)
            End If

            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.Cp))) Then
                m_MefrmFormDirecciones.WinTextBoxCodPostal.Text = (LineaDireccion.SubItems(Columnas.Cp).Text)
            Else
                m_MefrmFormDirecciones.WinTextBoxCodPostal.Text = ""
            End If

            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.TipoDomicilio))) Then
                m_MefrmFormDirecciones.WinComboTipoDomicilio.SelectedValue = (LineaDireccion.SubItems(Columnas.Id_Tipo_Domicilio).Text)
            End If

            ' A row already flagged for sending ticks and locks the checkbox; a row without the
            ' flag leaves it editable.
            If (bMostrarTelefono) Then
                If (Not IsDBNull(LineaDireccion.SubItems(Columnas.EnvioNotificacion))) Then
                    m_MefrmFormDirecciones.CheckBoxEnvios.Checked = IIf(LineaDireccion.SubItems(Columnas.EnvioNotificacion).Text.ToLower() = "si", True, False)
                    If (m_MefrmFormDirecciones.CheckBoxEnvios.Checked) Then
                        m_MefrmFormDirecciones.CheckBoxEnvios.Enabled = False
                    Else
                        m_MefrmFormDirecciones.CheckBoxEnvios.Enabled = True
                    End If
                Else
                    m_MefrmFormDirecciones.CheckBoxEnvios.Checked = False
                End If
            End If
            ' The georeference is fetched per address. With no georeference rows the box is
            ' cleared.
            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.Id_Domicilio))) Then
                m_dSetGeoreferencias = New DataSet
                oEntidad.GetGeoreferencias(CInt(m_iIdDomicilio), m_dSetGeoreferencias)

                If (m_dSetGeoreferencias IsNot Nothing AndAlso m_dSetGeoreferencias.Tables.Count > 0 AndAlso _
                    m_dSetGeoreferencias.Tables(0).Rows.Count > 0) Then
                    ' When an address has several georeferences, only the first row is shown.
                    m_MefrmFormDirecciones.txtReferenciaCatastral.Text = CStr(m_dSetGeoreferencias.Tables(0).Rows(0)("Georeferencia"))
                Else
                    m_MefrmFormDirecciones.txtReferenciaCatastral.Text = ""
                End If

            End If

            If (bMostrarTelefono AndAlso Not IsDBNull(LineaDireccion.SubItems(Columnas.sAlias))) Then
                m_MefrmFormDirecciones.WinTextBoxAlias.Text = LineaDireccion.SubItems(Columnas.sAlias).Text
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Saves the edited address in this order: the reference validation check, the mandatory
    ''' fields, the Expediente one-municipality rule, then GuardarDireccion and a full Refrescar.
    ''' Example: with the group checked and a reference typed but not validated,
    ''' TextDebeValidarRefCatastral is shown and nothing is saved; after a successful validation the
    ''' same click saves.
    ''' </summary>
    Friend Sub WinButtonAceptar_Click()
        Try
            If m_MefrmFormDirecciones.WinGroupDirecciones.Checked AndAlso _
                m_bRefCatastralModificada AndAlso Not m_bRefCatastralValidada Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextDebeValidarRefCatastral"))
                Exit Sub
            End If
            If (ComprobarCamposObligatorios()) Then
                If (ComprobarMunicipiosDistintos()) Then
                    Exit Sub
                Else
                    GuardarDireccion()
                    ' Refrescar leaves edit mode and fetches again, so the saved row appears with
                    ' the values the server stored.
                    Refrescar()
                    If m_bSinDireccionesAlCargar Then

                        m_MefrmFormDirecciones.WinButtonCancelar.Text = ResourcesPool.GetString("TextContinuar")
                    Else

                        m_MefrmFormDirecciones.WinButtonCancelar.Text = ResourcesPool.GetString("TextFinalizar")
                    End If
                    m_MefrmFormDirecciones.WinButtonCancelar.Focus()

                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_MefrmFormDirecciones.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' While editing, Cancel discards the changes by reloading. Otherwise it closes the form,
    ''' except that an Expediente with no current addresses stays open with a message.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()
        Try
            If (m_bEditando) Then
                Refrescar()
            Else
                Dim bCerrar As Boolean = True
                If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente _
                    AndAlso m_MefrmFormDirecciones.WinRbtVigentes.Checked _
                    AndAlso m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count = 0) Then
                    'Nuevo comportamente, no permitimos que se cierre la ventana ya que no se ha creado ningun domicilio 
                    'en expedientes
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageAniadirDireccionesAntesDeFinalizar"))
                    m_MefrmFormDirecciones.Refresh()
                    bCerrar = False
                End If
                If (bCerrar) Then
                    m_MefrmFormDirecciones.Close()
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' In reference mode only the reference text is required, because the other fields come from
    ''' the cadastre. In manual mode the street must be non-blank, and a type and a municipality
    ''' must be selected. The error message is shown here, so callers only test the result.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean

        Try

            Dim bCampoRellenos As Boolean = True

            If m_MefrmFormDirecciones.WinGroupDirecciones.Checked Then
                If m_MefrmFormDirecciones.txtReferenciaCatastral.Text = "" Then
                    bCampoRellenos = False
                End If
            Else
                With m_MefrmFormDirecciones
                    If (.WinTextBoxCalle.Text.Trim = "" OrElse .WinComboTipoDomicilio.SelectedValue Is Nothing) OrElse _
                                    .WinComboMunicipio.SelectedValue Is Nothing Then
                        bCampoRellenos = False
                    End If
                End With
            End If


            If Not bCampoRellenos Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            End If
            Return bCampoRellenos

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Sends the controls' values to Entidad, as an insert for a new address or as an update of
    ''' m_iIdDomicilio. The locality is always ID_LOCALIDAD_PREDEFINIDA and the access token is the
    ''' connected-user state. The reference text is sent only in reference mode; otherwise an empty
    ''' string is sent.
    ''' </summary>
    Private Function GuardarDireccion() As Integer
        Try


            Dim iTipoDomicilio As Integer
            Dim sCalle As String
            Dim sNumero As String
            Dim sPiso As String
            Dim sCodPostal As String
            Dim iIdMunicipio As Integer
            Dim sSiglasPais As String
            Dim sSiglasRegion As String
            Dim sSiglasProvincia As String
            Dim sSiglasMunicipio As String
            Dim iIdLocalidad As Integer
            Dim bEnvios As Boolean
            Dim sAlias As String

            With m_MefrmFormDirecciones
                'Copiamos los datos del Box para que no de error en multithread
                iTipoDomicilio = .WinComboTipoDomicilio.SelectedValue
                sCalle = .WinTextBoxCalle.Text.Trim
                sNumero = .WinTextBoxNumero.Text.Trim
                sPiso = .WinTextBoxPiso.Text.Trim
                sCodPostal = .WinTextBoxCodPostal.Text.Trim
                iIdMunicipio = .WinComboMunicipio.SelectedValue
                sAlias = .WinTextBoxAlias.Text.Trim
            End With


            Dim accessToken = New Object() {EstadoDeUsuario.UsuarioConectado}

            iIdLocalidad = FormDireccionesCode.ID_LOCALIDAD_PREDEFINIDA
            ' When the envío checkbox is hidden, bEnvios stays False, so only Estudio outside
            ' TORNERA can flag an address for sending.
            If (m_MefrmFormDirecciones.CheckBoxEnvios.Visible) Then
                bEnvios = m_MefrmFormDirecciones.CheckBoxEnvios.Checked
            End If
            ' Inserts carry the current local time as their start date; updates send no date.
            Dim dFecha As DateTime = Now

            Dim iIdGeoreferencia As String
            If m_MefrmFormDirecciones.WinGroupDirecciones.Checked Then
                iIdGeoreferencia = m_MefrmFormDirecciones.txtReferenciaCatastral.Text
            Else
                iIdGeoreferencia = ""
            End If

            Dim nIdLocalidad As Generic.ServiceComponents.Number = New Number(ID_LOCALIDAD_PREDEFINIDA)

            If m_bEsNuevo Then
                oEntidad.InsertDomicilioConRefCatastral(Nothing, m_iIdObjetoDomicilio, iTipoDomicilio, bEnvios, dFecha, sCalle, sNumero, _
                                            sPiso, sCodPostal, iIdMunicipio, nIdLocalidad, accessToken, iIdGeoreferencia, sAlias, Nothing, Nothing)


            Else
                oEntidad.UpdateDomicilioConRefCatastral(Nothing, m_iIdDomicilio, m_iIdObjetoDomicilio, iTipoDomicilio, sCalle, _
                                            sNumero, sPiso, sCodPostal, iIdMunicipio, nIdLocalidad, bEnvios, accessToken, iIdGeoreferencia, sAlias, Nothing, Nothing)
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#Region "Funciones generales"

    ''' <summary>
    ''' With no addresses yet, focus goes to the street box so typing can start at once.
    ''' </summary>
    Friend Sub Activated()

        Try
            If (m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count = 0) Then
                m_MefrmFormDirecciones.WinTextBoxCalle.Focus()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Requires all of an Expediente's current addresses to share one municipality. It shows the
    ''' error itself and returns True on a conflict; other owner kinds always get False. A new
    ''' address is compared with every listed row, an edit only when more than one row exists, and
    ''' the view path compares m_sMunicipoActivo with the selected row.
    ''' </summary>
    Private Function ComprobarMunicipiosDistintos() As Boolean
        Dim iIndex As Byte
        Dim sMunicipio As String
        Dim bMunicipiosDistintos As Boolean

        Try
            If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente) Then
                ' New is tested first because menuNuevo sets both flags. Example: with two listed
                ' addresses in X, a new one in Y mismatches on the first row and the save is
                ' refused.
                If (m_bEsNuevo) Then
                    sMunicipio = m_MefrmFormDirecciones.WinComboMunicipio.Text
                    If (m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count > 0) Then
                        For iIndex = 0 To m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count - 1
                            If (sMunicipio <> m_MefrmFormDirecciones.WinListViewDomicilios.Items(iIndex).SubItems(Columnas.Municipio).Text) Then
                                bMunicipiosDistintos = True
                                Exit For
                            End If
                        Next
                    End If
                ElseIf m_bEditando Then
                    sMunicipio = m_MefrmFormDirecciones.WinComboMunicipio.Text
                    ' The edited row is still listed with its old value. So with two rows in X,
                    ' changing one of them to Y is refused, while with a single row the
                    ' municipality may change freely.
                    If (m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count > 1) Then
                        For iIndex = 0 To m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count - 1
                            If (sMunicipio <> m_MefrmFormDirecciones.WinListViewDomicilios.Items(iIndex).SubItems(Columnas.Municipio).Text) Then
                                bMunicipiosDistintos = True
                                Exit For
                            End If
                        Next
                    End If
                Else
                    'ponemos el municipio que se ha editado en la propiedad general
                    sMunicipio = m_sMunicipoActivo

                    If (sMunicipio <> m_MefrmFormDirecciones.WinListViewDomicilios.SelectedItems(0).SubItems(Columnas.Municipio).Text) Then
                        bMunicipiosDistintos = True
                    End If
                End If

                'Mostramos el mensaje de error si hay domicilios con distintos municipos
                If (bMunicipiosDistintos) Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageHayMunicipiosDistintos"))
                    m_MefrmFormDirecciones.WinComboMunicipio.Focus()
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bMunicipiosDistintos
    End Function

    ''' <summary>
    ''' función que determina si en el caso de la pestaña envio a estudio tiene que estar disponible
    ''' el check de envio o no
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ComprobarEdicionCheckBoxEnvio()
        Try

            'solo en el caso de envio cambiamos el comportamiento
            If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Estudio And Not ComponentesDeServidor.Constantes.TORNERA) Then

                'Si no hay domicilios, por defecto checked y si es el único domicilio checked, disabled
                'permitimos que se cambie el marcado
                If (m_MefrmFormDirecciones.WinListViewDomicilios.Items.Count = 0) Then
                    m_MefrmFormDirecciones.CheckBoxEnvios.Checked = True
                    m_MefrmFormDirecciones.CheckBoxEnvios.Enabled = False
                Else
                    m_MefrmFormDirecciones.CheckBoxEnvios.Checked = False
                    m_MefrmFormDirecciones.CheckBoxEnvios.Enabled = True

                    ' For an existing row the box copies that row's flag and locks when it is
                    ' already "si", so an address flagged for sending cannot be unflagged here.
                    ' New entries keep the unticked, editable default.
                    If Not m_bEsNuevo Then
                        If m_MefrmFormDirecciones.WinListViewDomicilios.SelectedIndices.Count > 0 Then
                            Dim lvItem As System.Windows.Forms.ListViewItem
                            lvItem = m_MefrmFormDirecciones.WinListViewDomicilios.Items(m_MefrmFormDirecciones.WinListViewDomicilios.SelectedIndices(0))

                            m_MefrmFormDirecciones.CheckBoxEnvios.Checked = IIf(lvItem.SubItems(Columnas.EnvioNotificacion).Text.ToLower() = "si", True, False)
                            If (m_MefrmFormDirecciones.CheckBoxEnvios.Checked) Then
                                m_MefrmFormDirecciones.CheckBoxEnvios.Enabled = False
                            Else
                                m_MefrmFormDirecciones.CheckBoxEnvios.Enabled = True
                            End If
                        End If
                    End If
                End If
                m_MefrmFormDirecciones.CheckBoxEnvios.Visible = True
            Else
                ' Every other owner kind hides the box and forces it off, and GuardarDireccion
                ' then sends False.
                m_MefrmFormDirecciones.CheckBoxEnvios.Checked = False
                m_MefrmFormDirecciones.CheckBoxEnvios.Enabled = False
                m_MefrmFormDirecciones.CheckBoxEnvios.Visible = False
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Looks the reference up through EntidadGenerica.GetDatosCatastro, which reports problems
    ''' through the ByRef error string, then hands both the data and the error to
    ''' CargarDatosCatastro. Finally resets the wait cursor even on failure.
    ''' </summary>
    Friend Sub btnValidarReferencia_Click()
        Dim oEntidadGenerica As Entidades.EntidadGenerica
        Dim dSetDatosCatastro As DataSet
        Dim dserror As String = ""
        Try
            oEntidadGenerica = New Entidades.EntidadGenerica
            dSetDatosCatastro = New DataSet
            m_MefrmFormDirecciones.Cursor = Cursors.WaitCursor
            dSetDatosCatastro = oEntidadGenerica.GetDatosCatastro(m_MefrmFormDirecciones.txtReferenciaCatastral.Text, ResourcesPool.ActualLanguage, dserror)
            m_MefrmFormDirecciones.Cursor = Cursors.Default
            CargarDatosCatastro(dSetDatosCatastro, dserror)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_MefrmFormDirecciones.Cursor = Cursors.Default
            oEntidadGenerica = Nothing
            dSetDatosCatastro = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' A non-empty error stops here and leaves m_bRefCatastralValidada False, so Accept keeps
    ''' refusing. Otherwise the first row of the first table fills and locks the address fields, the
    ''' Enlaces table fills the link labels, and the reference counts as validated.
    ''' </summary>
    Friend Sub CargarDatosCatastro(ByVal dSetDatosCatastro As DataSet, ByRef sError As String)
        Try
            If sError <> "" Then
                WinMsgForm.ShowError(sError)
                Exit Sub
            Else
                ' Under TORNERA a success message is also shown.
                If (ComponentesDeServidor.Constantes.TORNERA) Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextValidacionGeoreferenciaCorrecta"))
                End If
            End If

            If dSetDatosCatastro IsNot Nothing Then
                ' Each value is read straight into a typed variable, so the first row must hold
                ' all eight fields with values.
                Dim iProvincia As Integer = dSetDatosCatastro.Tables(0).Rows(0)("Id_Provincia")
                Dim iMunicipio As Integer = dSetDatosCatastro.Tables(0).Rows(0)("Id_Municipio")
                Dim iRegion As Integer = dSetDatosCatastro.Tables(0).Rows(0)("Id_Region")
                Dim iPais As Integer = dSetDatosCatastro.Tables(0).Rows(0)("Id_Pais")
                Dim iCont As Integer
                Dim sCalle As String = dSetDatosCatastro.Tables(0).Rows(0)("Calle")
                Dim sNumero As String = dSetDatosCatastro.Tables(0).Rows(0)("Numero")
                Dim sPlanta As String = dSetDatosCatastro.Tables(0).Rows(0)("Planta")
                Dim sCp As String = dSetDatosCatastro.Tables(0).Rows(0)("Codigo_Postal")
                ' Country is set before region, province and municipality, so each cascade reload
                ' happens before its child value is selected.
                m_MefrmFormDirecciones.WinComboPais.SelectedValue = iPais
                m_MefrmFormDirecciones.WinComboRegion.SelectedValue = iRegion

                m_MefrmFormDirecciones.WinComboProvincia.SelectedValue = iProvincia
                m_MefrmFormDirecciones.WinComboMunicipio.SelectedValue = iMunicipio
                m_MefrmFormDirecciones.WinTextBoxCalle.Text = sCalle
                m_MefrmFormDirecciones.WinTextBoxNumero.Text = sNumero
                m_MefrmFormDirecciones.WinTextBoxPiso.Text = sPlanta
                m_MefrmFormDirecciones.WinTextBoxCodPostal.Text = sCp
                'Me lban con la información catastral
                m_MefrmFormDirecciones.WinComboProvincia.Enabled = False
                m_MefrmFormDirecciones.WinComboMunicipio.Enabled = False
                m_MefrmFormDirecciones.WinComboRegion.Enabled = False
                m_MefrmFormDirecciones.WinComboPais.Enabled = False
                m_MefrmFormDirecciones.WinTextBoxCalle.Enabled = False
                m_MefrmFormDirecciones.WinTextBoxNumero.Enabled = False
                m_MefrmFormDirecciones.WinTextBoxPiso.Enabled = False
                m_MefrmFormDirecciones.WinTextBoxCodPostal.Enabled = False

                'Visualización del link de catastro
                If dSetDatosCatastro.Tables.Count > 1 AndAlso dSetDatosCatastro.Tables("Enlaces").Rows.Count > 0 Then
                    Dim LinkElement As System.Windows.Forms.LinkLabel.Link

                    For iCont = 1 To dSetDatosCatastro.Tables("Enlaces").Rows.Count
                        CType(m_MefrmFormDirecciones.Controls("WinGroupDirecciones").Controls("LinkLabel" & iCont), LinkLabel).Text = dSetDatosCatastro.Tables("Enlaces").Rows(iCont - 1)("Texto")
                        ' Link(0, 18) makes the first 18 characters of the label clickable, and
                        ' the link carries the Enlace value to LinkLabel_LinkClicked.
                        LinkElement = New LinkLabel.Link(0, 18)
                        LinkElement.LinkData = dSetDatosCatastro.Tables("Enlaces").Rows(iCont - 1)("Enlace")

                        CType(m_MefrmFormDirecciones.Controls("WinGroupDirecciones").Controls("LinkLabel" & iCont), LinkLabel).Links.Clear()
                        CType(m_MefrmFormDirecciones.Controls("WinGroupDirecciones").Controls("LinkLabel" & iCont), LinkLabel).Links.Add(LinkElement)
                        CType(m_MefrmFormDirecciones.Controls("WinGroupDirecciones").Controls("LinkLabel" & iCont), LinkLabel).Visible = True

                    Next
                End If
                ' Reached only when data is present; a Nothing result with no error leaves the
                ' reference unvalidated.
                m_bRefCatastralValidada = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Opens the link's Enlace value through Process.Start, which hands it to the shell's default
    ''' handler.
    ''' </summary>
    Friend Sub LinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            Process.Start(e.Link.LinkData)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Any edit cancels the last validation: its links are hidden, and Accept will demand a new
    ''' validation while the group is checked.
    ''' </summary>
    Friend Sub txtReferenciaCatastral_TextChanged()
        Try
            m_MefrmFormDirecciones.LinkLabel1.Visible = False
            m_MefrmFormDirecciones.LinkLabel2.Visible = False
            m_MefrmFormDirecciones.LinkLabel3.Visible = False
            m_MefrmFormDirecciones.LinkLabel4.Visible = False
            m_MefrmFormDirecciones.LinkLabel5.Visible = False
            Me.m_bRefCatastralModificada = True
            Me.m_bRefCatastralValidada = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Switches between reference mode (checked) and manual mode. Reference mode enables the
    ''' reference box and makes it mandatory, while disabling the typed fields and the type; manual
    ''' mode does the reverse. The alias stays enabled in both. Expedientes get a title that tells
    ''' the user what toggling does, and other kinds show the fixed text Domicilio.
    ''' </summary>
    Friend Sub WinGroupDirecciones_CheckedChanged()
        Try

            If (m_MefrmFormDirecciones.WinGroupDirecciones.Checked) Then

                If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente) Then
                    m_MefrmFormDirecciones.WinGroupDirecciones.text = ResourcesPool.GetString("TextDesactivarParaUbicacionManual")
                Else
                    m_MefrmFormDirecciones.WinGroupDirecciones.text = "Domicilio" 'TORTAFEN: No está previsto que de otro tipo en tortafen salga el domicilio porque está previsto
                    'que esté visible el check. Es sólo por no mostrar el texto de la caja de direcciones
                End If

                m_MefrmFormDirecciones.txtReferenciaCatastral.Enabled = True
                m_MefrmFormDirecciones.lbRreferenciaCatastral.Enabled = True
                m_MefrmFormDirecciones.LinkLabel1.Enabled = True
                m_MefrmFormDirecciones.LinkLabel2.Enabled = True
                m_MefrmFormDirecciones.LinkLabel3.Enabled = True
                m_MefrmFormDirecciones.LinkLabel4.Enabled = True
                m_MefrmFormDirecciones.LinkLabel5.Enabled = True
                m_MefrmFormDirecciones.WinLabelCalle.Enabled = False
                m_MefrmFormDirecciones.WinTextBoxCalle.Enabled = False
                m_MefrmFormDirecciones.WinLabelNumero.Enabled = False
                m_MefrmFormDirecciones.WinTextBoxNumero.Enabled = False
                m_MefrmFormDirecciones.WinLabelPiso.Enabled = False
                m_MefrmFormDirecciones.WinTextBoxPiso.Enabled = False
                m_MefrmFormDirecciones.WinLabelCodPostal.Enabled = False
                m_MefrmFormDirecciones.WinTextBoxCodPostal.Enabled = False
                m_MefrmFormDirecciones.WinLabelMunicipio.Enabled = False
                m_MefrmFormDirecciones.WinComboMunicipio.Enabled = False

                m_MefrmFormDirecciones.WinLabelProvincia.Enabled = False

                m_MefrmFormDirecciones.WinComboProvincia.Enabled = False
                m_MefrmFormDirecciones.WinLabelRegion.Enabled = False
                m_MefrmFormDirecciones.WinComboRegion.Enabled = False
                m_MefrmFormDirecciones.WinLabelPais.Enabled = False
                m_MefrmFormDirecciones.WinComboPais.Enabled = False
                ' Mandatory edition mode marks the reference as required in reference mode; manual
                ' mode sets it back to NotMandatory.
                m_MefrmFormDirecciones.txtReferenciaCatastral.CurrentEditionMode = EditionModes.Mandatory
                m_MefrmFormDirecciones.txtReferenciaCatastral.Focus()

                m_MefrmFormDirecciones.WinLabelTipoDomicilio.Enabled = False
                m_MefrmFormDirecciones.WinComboTipoDomicilio.Enabled = False
                m_MefrmFormDirecciones.WinLabelAlias.Enabled = True
                m_MefrmFormDirecciones.WinTextBoxAlias.Enabled = True
            Else
                If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente) Then
                    m_MefrmFormDirecciones.WinGroupDirecciones.text = ResourcesPool.GetString("TextActivarParaUbicacionGeoreferencia")
                Else
                    m_MefrmFormDirecciones.WinGroupDirecciones.text = "Domicilio" 'TORTAFEN: No está previsto que de otro tipo en tortafen salga el domicilio porque está previsto
                    'que esté visible el check. Es sólo por no mostrar el texto de la caja de direcciones
                End If
                m_MefrmFormDirecciones.txtReferenciaCatastral.Enabled = False
                m_MefrmFormDirecciones.lbRreferenciaCatastral.Enabled = False
                m_MefrmFormDirecciones.LinkLabel1.Enabled = False
                m_MefrmFormDirecciones.LinkLabel2.Enabled = False
                m_MefrmFormDirecciones.LinkLabel3.Enabled = False
                m_MefrmFormDirecciones.LinkLabel4.Enabled = False
                m_MefrmFormDirecciones.LinkLabel5.Enabled = False
                m_MefrmFormDirecciones.WinLabelCalle.Enabled = True
                m_MefrmFormDirecciones.WinTextBoxCalle.Enabled = True
                m_MefrmFormDirecciones.WinLabelNumero.Enabled = True
                m_MefrmFormDirecciones.WinTextBoxNumero.Enabled = True
                m_MefrmFormDirecciones.WinLabelPiso.Enabled = True
                m_MefrmFormDirecciones.WinTextBoxPiso.Enabled = True
                m_MefrmFormDirecciones.WinLabelCodPostal.Enabled = True
                m_MefrmFormDirecciones.WinTextBoxCodPostal.Enabled = True
                m_MefrmFormDirecciones.WinLabelMunicipio.Enabled = True
                m_MefrmFormDirecciones.WinComboMunicipio.Enabled = True
                m_MefrmFormDirecciones.WinLabelProvincia.Enabled = True
                m_MefrmFormDirecciones.WinComboProvincia.Enabled = True
                m_MefrmFormDirecciones.WinLabelRegion.Enabled = True
                m_MefrmFormDirecciones.WinComboRegion.Enabled = True
                m_MefrmFormDirecciones.WinLabelPais.Enabled = True
                m_MefrmFormDirecciones.WinComboPais.Enabled = True
                m_MefrmFormDirecciones.txtReferenciaCatastral.CurrentEditionMode = EditionModes.NotMandatory
                m_MefrmFormDirecciones.WinTextBoxCalle.Focus()

                m_MefrmFormDirecciones.WinLabelTipoDomicilio.Enabled = True
                m_MefrmFormDirecciones.WinComboTipoDomicilio.Enabled = True
                m_MefrmFormDirecciones.WinLabelAlias.Enabled = True
                m_MefrmFormDirecciones.WinTextBoxAlias.Enabled = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Presets country and region for a new address, resets province and municipality to 0 and
    ''' preselects the type for the owner kind. Province is editable only in manual mode.
    ''' Municipality stays locked until a province is picked in
    ''' WinComboProvincia_SelectedIndexChanged.
    ''' </summary>
    Private Sub SeleccionarValoresPorDefectoEnCombos()
        Try
            m_MefrmFormDirecciones.WinComboPais.SelectedValue = ID_AREA_ESPAÑA
            m_MefrmFormDirecciones.WinComboRegion.SelectedValue = ID_AREA_GALICIA
            m_MefrmFormDirecciones.WinComboProvincia.Enabled = Not m_MefrmFormDirecciones.WinGroupDirecciones.Checked
            m_MefrmFormDirecciones.WinLabelProvincia.Enabled = Not m_MefrmFormDirecciones.WinGroupDirecciones.Checked

            m_MefrmFormDirecciones.WinComboProvincia.SelectedValue = 0 'seleccionamos en la lista de provincia (Seleccionar)
            m_MefrmFormDirecciones.WinComboMunicipio.Enabled = False
            m_MefrmFormDirecciones.WinComboMunicipio.SelectedValue = 0 'seleccionamos en la lista de provincia (Seleccionar)
            Select Case m_iTipoDireccion
                Case ComponentesDeServidor.Constantes.AgrupadoresTipos.Estudio
                    m_MefrmFormDirecciones.WinComboTipoDomicilio.SelectedValue = ID_TIPO_DOMICILIO_ESTUDIO
                    m_MefrmFormDirecciones.WinComboTipoDomicilio.Enabled = True
                ' Expedientes leave the type combo's Enabled state unchanged, since the combo is
                ' hidden for them.
                Case ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente
                    m_MefrmFormDirecciones.WinComboTipoDomicilio.SelectedValue = ID_TIPO_DOMICILIO_UBICACION
                Case Else
                    m_MefrmFormDirecciones.WinComboTipoDomicilio.SelectedValue = ID_TIPO_DOMICILIO_PARTICULAR
                    m_MefrmFormDirecciones.WinComboTipoDomicilio.Enabled = True
            End Select

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Combos"

    ''' <summary>
    ''' Creates m_dSetTipos and binds the country combo, which cascades through regions, provinces
    ''' and municipalities. It then loads the address types, filtered by m_iTipoDireccion, through
    ''' the client cache.
    ''' </summary>
    Private Sub CargarCombos()
        Dim cache As CacheBDCliente

        Try
            m_dSetTipos = New DataSet
            cache = New CacheBDCliente
            CargaComboPaises()
            cache.DameTablaAgrupadaEnIdioma(m_dSetTipos, "TIPOS_Domicilios", "ID_TIPO_DOMICILIO", ResourcesPool.ActualLanguage, m_iTipoDireccion)
            m_MefrmFormDirecciones.WinComboTipoDomicilio.DataSource = m_dSetTipos.Tables("TIPOS_Domicilios")
            m_MefrmFormDirecciones.WinComboTipoDomicilio.DisplayMember = "Nombre"
            ' The ValueMember is table-qualified, so SelectedValue returns Id_Tipo_Domicilio from
            ' TIPOS_Domicilios.
            m_MefrmFormDirecciones.WinComboTipoDomicilio.ValueMember = "Tipos_Domicilios.Id_Tipo_Domicilio"

            If (m_iTipoDireccion = ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente) Then
                ' Expedientes are fixed to type 3, the same value as ID_TIPO_DOMICILIO_UBICACION,
                ' and the combo is hidden.
                m_MefrmFormDirecciones.WinComboTipoDomicilio.SelectedValue = 3
                m_MefrmFormDirecciones.WinComboTipoDomicilio.Visible = False

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            cache = Nothing
        End Try

    End Sub 'CargarCombos
#Region "CargaCombosDependientes"

    ''' <summary>
    ''' Fills the municipality combo with the children of the given province. TIPOS_Municipios is
    ''' fetched once into m_dSetTipos and filtered locally after that. A parent of 0 or less,
    ''' including the -1 default, only clears the selection.
    ''' </summary>
    Private Sub CargaComboMunicipios(Optional ByVal iIdAreaGeograficaPadre As Integer = -1)
        Dim cache As CacheBDCliente
        Dim DataRowArea() As DataRow
        Dim dataset As DataSet = Nothing
        Try
            cache = New CacheBDCliente

            'Comprobamos si la carga de areas geograficas se ha realizado; si no es así la llamamos
            If m_dSetTipos.Tables("TIPOS_Municipios") Is Nothing Then
                cache.DameTablaSelect(m_dSetTipos, "TIPOS_Municipios", Consultas.sQuerySelectAreasGeograficas(ResourcesPool.ActualLanguage, Constantes.TipoAreaGeografica.Municipio))
            End If

            If iIdAreaGeograficaPadre <= 0 Then
                m_MefrmFormDirecciones.WinComboMunicipio.SelectedValue = -1 'seleccionamos en la lista de provincia (Seleccionar)
            Else
                ' Example: parent 15 selects the rows whose ID_Padre_area is 15, sorted by Nombre;
                ' QueryLiteral.FromNumber formats the id as a filter literal. Merging copies those
                ' rows, with their key, into a new DataSet that becomes the combo's source.
                DataRowArea = m_dSetTipos.Tables("TIPOS_Municipios").Select("ID_Padre_area = " & Database.QueryLiteral.FromNumber(iIdAreaGeograficaPadre), "Nombre ASC")
                dataset = New DataSet
                dataset.Merge(DataRowArea, True, MissingSchemaAction.AddWithKey)
                m_MefrmFormDirecciones.WinComboMunicipio.DataSource = dataset
                m_MefrmFormDirecciones.WinComboMunicipio.DisplayMember = "Nombre"
                m_MefrmFormDirecciones.WinComboMunicipio.ValueMember = "Id_Area"
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' The parent id is passed to the log together with the exception.
            LogClient.SaveErrorInRemoteLogFile(ex, iIdAreaGeograficaPadre)
            Throw New LogSavedException
        Finally
            cache = Nothing
            If dataset IsNot Nothing Then
                dataset.Dispose()
            End If
            dataset = Nothing
        End Try
    End Sub 'CargaComboMunicipios


    ''' <summary>
    ''' Same pattern for provinces, except that an empty result keeps the previous binding. The step
    ''' always ends by cascading to municipalities with whatever province is now selected.
    ''' </summary>
    Private Sub CargaComboProvincias(Optional ByVal iIdAreaGeograficaPadre As Integer = -1)
        Dim cache As CacheBDCliente
        Dim DataRowArea() As DataRow
        Dim dataset As DataSet = Nothing
        Try
            cache = New CacheBDCliente

            'Comprobamos si la carga de areas geograficas se ha realizado; si no es así la llamamos
            If m_dSetTipos.Tables("TIPOS_Provincias") Is Nothing Then
                cache.DameTablaSelect(m_dSetTipos, "TIPOS_Provincias", Consultas.sQuerySelectAreasGeograficas(ResourcesPool.ActualLanguage, Constantes.TipoAreaGeografica.Provincia))
            End If
            Select Case iIdAreaGeograficaPadre
                ' No region means no province choice: the selection is cleared and the
                ' municipality combo is locked.
                Case Is <= 0
                    m_MefrmFormDirecciones.WinComboProvincia.SelectedValue = -1 'seleccionamos en la lista de provincia (Seleccionar)
                    m_MefrmFormDirecciones.WinComboMunicipio.Enabled = False
                Case Else
                    DataRowArea = m_dSetTipos.Tables("TIPOS_Provincias").Select("ID_Padre_area = " & Database.QueryLiteral.FromNumber(iIdAreaGeograficaPadre), "Nombre ASC")
                    If DataRowArea.Length > 0 Then
                        dataset = New DataSet
                        dataset.Merge(DataRowArea, True, MissingSchemaAction.AddWithKey)
                        m_MefrmFormDirecciones.WinComboProvincia.DataSource = dataset
                        m_MefrmFormDirecciones.WinComboProvincia.DisplayMember = "Nombre"
                        m_MefrmFormDirecciones.WinComboProvincia.ValueMember = "Id_Area"
                    End If
            End Select

            ' This chaining is what makes one country change reload all three lower combos.
            CargaComboMunicipios(m_MefrmFormDirecciones.WinComboProvincia.SelectedValue)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, iIdAreaGeograficaPadre)
            Throw New LogSavedException
        Finally
            cache = Nothing
            If dataset IsNot Nothing Then
                dataset.Dispose()
            End If
            dataset = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Regions follow the same pattern. The Regiones table is fetched only when a real country id
    ''' arrives, and the step then cascades to provinces.
    ''' </summary>
    Private Sub CargaComboRegiones(Optional ByVal iIdAreaGeograficaPadre As Integer = -1)
        Dim cache As CacheBDCliente
        Dim DataRowArea() As DataRow
        Dim dataset As DataSet = Nothing
        Try
            cache = New CacheBDCliente
            Select Case iIdAreaGeograficaPadre
                Case Is <= 0
                    m_MefrmFormDirecciones.WinComboRegion.SelectedValue = -1 'seleccionamos en la lista de provincia (Seleccionar)
                    m_MefrmFormDirecciones.WinComboProvincia.Enabled = False
                Case Else
                    'Comprobamos si la carga de areas geograficas se ha realizado; si no es así la llamamos
                    If m_dSetTipos.Tables("Regiones") Is Nothing Then
                        cache.DameTablaSelect(m_dSetTipos, "Regiones", Consultas.sQuerySelectAreasGeograficas(ResourcesPool.ActualLanguage, Constantes.TipoAreaGeografica.Region))
                    End If
                    DataRowArea = m_dSetTipos.Tables("Regiones").Select("ID_Padre_area = " & Database.QueryLiteral.FromNumber(iIdAreaGeograficaPadre), "Nombre ASC")
                    If DataRowArea.Length > 0 Then
                        dataset = New DataSet
                        dataset.Merge(DataRowArea, True, MissingSchemaAction.AddWithKey)
                        m_MefrmFormDirecciones.WinComboRegion.DataSource = dataset
                        m_MefrmFormDirecciones.WinComboRegion.DisplayMember = "Nombre"
                        m_MefrmFormDirecciones.WinComboRegion.ValueMember = "Id_Area"
                    End If
            End Select

            CargaComboProvincias(m_MefrmFormDirecciones.WinComboRegion.SelectedValue)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, iIdAreaGeograficaPadre)
            Throw New LogSavedException
        Finally
            cache = Nothing
            If dataset IsNot Nothing Then
                dataset.Dispose()
            End If
            dataset = Nothing
        End Try
    End Sub 'CargaComboRegiones

    ''' <summary>
    ''' Countries are bound from the whole Paises table with no parent filter, and the chain then
    ''' starts from the selected country.
    ''' </summary>
    Private Sub CargaComboPaises()
        Dim cache As CacheBDCliente

        Try
            cache = New CacheBDCliente

            'Comprobamos si la carga de areas geograficas se ha realizado; si no es así la llamamos
            If m_dSetTipos.Tables("Paises") Is Nothing Then
                cache.DameTablaSelect(m_dSetTipos, "Paises", Consultas.sQuerySelectAreasGeograficas(ResourcesPool.ActualLanguage, Constantes.TipoAreaGeografica.Pais))
            End If

            m_MefrmFormDirecciones.WinComboPais.DataSource = m_dSetTipos.Tables("Paises")
            m_MefrmFormDirecciones.WinComboPais.DisplayMember = "Nombre"
            m_MefrmFormDirecciones.WinComboPais.ValueMember = "Id_Area"

            CargaComboRegiones(m_MefrmFormDirecciones.WinComboPais.SelectedValue)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub 'CargaComboPaises

#End Region

#Region "Eventos Combos"

    ''' <summary>
    ''' Reloads the lower levels for the new country. Region is enabled only for a positive country
    ''' id outside reference mode, while province and municipality stay locked until their parents
    ''' are chosen.
    ''' </summary>
    Friend Sub WinComboPais_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            CargaComboRegiones(m_MefrmFormDirecciones.WinComboPais.SelectedValue)

            If m_MefrmFormDirecciones.WinComboPais.SelectedValue <= 0 Then
                m_MefrmFormDirecciones.WinComboRegion.Enabled = False
            Else
                If Not m_MefrmFormDirecciones.WinGroupDirecciones.Checked Then m_MefrmFormDirecciones.WinComboRegion.Enabled = True
            End If

            m_MefrmFormDirecciones.WinComboProvincia.Enabled = False
            m_MefrmFormDirecciones.WinComboMunicipio.Enabled = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString(), e.ToString)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' After provinces are reloaded, a valid region enables the province combo but clears its
    ''' selection and text, so the user must pick one explicitly.
    ''' </summary>
    Friend Sub WinComboRegion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            CargaComboProvincias(m_MefrmFormDirecciones.WinComboRegion.SelectedValue)

            If m_MefrmFormDirecciones.WinComboRegion.SelectedValue <= 0 Then
                m_MefrmFormDirecciones.WinComboProvincia.Enabled = False
            Else
                m_MefrmFormDirecciones.WinComboProvincia.Enabled = True
                m_MefrmFormDirecciones.WinComboProvincia.SelectedIndex = -1
                m_MefrmFormDirecciones.WinComboProvincia.Text = ""
            End If

            m_MefrmFormDirecciones.WinComboMunicipio.Enabled = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, e.ToString())
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same for municipalities: a valid province enables the combo with no municipality selected.
    ''' </summary>
    Friend Sub WinComboProvincia_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            CargaComboMunicipios(m_MefrmFormDirecciones.WinComboProvincia.SelectedValue)

            If m_MefrmFormDirecciones.WinComboProvincia.SelectedValue <= 0 Then
                m_MefrmFormDirecciones.WinComboMunicipio.Enabled = False
            Else
                m_MefrmFormDirecciones.WinComboMunicipio.Enabled = True
                m_MefrmFormDirecciones.WinComboMunicipio.SelectedIndex = -1
                m_MefrmFormDirecciones.WinComboMunicipio.Text = ""
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString(), e.ToString())
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#End Region

End Class

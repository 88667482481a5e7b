' Shows the professionals linked to one document in a bound grid and, in edit mode, lets the user
' pick each one's functions from a catalogue read through CacheBDCliente. A caller passes the
' table and display mode to MostrarColegiados. That method first rewrites each row's function
' columns in place and then binds and formats the grid, so the grid shows the rewritten values. A
' click on grid column 6 opens a multi-select form and writes the chosen codes and ids back into
' that row. PrepareViewStyleInfo decorates column 6 and adjusts the text of column 5 on each
' repaint. Unexpected exceptions are logged remotely and rethrown as LogSavedException, except in
' the CellClick handler, which shows a message instead.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos
Imports Gui.Forms
Imports Gui
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor.Constantes

Public Class UcColegiadosDocumento
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Display format for grid column 3, so 1234.5 is shown as "1,234.50".
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA_EDICION As String = "#,##0.00"

    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    ''' <summary>
    ''' Holds the caller's table itself, not a copy. MostrarFuncionesEquivalentes rewrites its rows
    ''' and RellenarListViewColegiados binds the grid to it.
    ''' </summary>
    Private m_dTableColegiados As DataTable
    ''' <summary>
    ''' Only in Edit mode does a click on column 6 open the function picker. MostrarColegiados
    ''' overwrites this value on each call.
    ''' </summary>
    Private m_iModoDisplay As DisplayModes = DisplayModes.Edit
    ''' <summary>
    ''' Together with the next two fields, this forms the filter on
    ''' Tipos_Wizard_Documentos_Grupos_Tematicos in CellClick. A value above 0 switches the
    ''' catalogue to the functions at or above Proyectista; 0 or less uses the ones below it.
    ''' </summary>
    Private m_iIdTipoGrupoTematico As ComponentesDeServidor.Constantes.tiposGrupostematicos
    Private m_iIdTipoAutorizacionMunicipal As ComponentesDeServidor.Constantes.tiposAutorizacionMunicipal
    Private m_iIdTipoFase As Integer
    ''' <summary>
    ''' Read in PrepareViewStyleInfo, where True turns a "0" in column 5 into "1" for rows whose
    ''' column 10 is "1" and column 9 is "0".
    ''' </summary>
    Private m_bArquitectosPersonalesSiempreFirman As Boolean

    ''' <summary>
    ''' These values are compared directly with grid column indexes (IdGestionCobro = 6,
    ''' CodigoFuncion = 5, Funcionalidad = 2, id_colegiado = 0, Nombre = 1), so which grid columns
    ''' react depends on member order, not on the names.
    ''' </summary>
    Private Enum ColumnasColegiados
        id_colegiado
        Nombre
        Funcionalidad
        Porcentaje
        Firma
        CodigoFuncion
        IdGestionCobro
        idEntidad
        id_Sociedad
        id_Tipo_Colegiado
        nif
        id_Expediente
        id_documento
        id_funcion
        ids_funciones
    End Enum


#Region "Constructores"
    Public Sub New()

        ' El Diseñador de Windows Forms requiere esta llamada.
        Try
            InitializeComponent()
        Catch ex As Generic.Log.LogSavedException
            ' An exception that is already logged passes through unchanged. Any other exception is
            ' logged once and replaced, so upper layers do not log it again.
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

#End Region

#Region "Public Properties"

    Public Property IdExpediente() As Integer
        Get
            Return m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_iIdExpediente = Value
        End Set
    End Property

    Public Property IdDocumento() As Integer
        Get
            Return m_iIdDocumento
        End Get
        Set(ByVal Value As Integer)
            m_iIdDocumento = Value
        End Set
    End Property

    Public Property IdTipoGrupoTematico() As Integer
        Get
            Return m_iIdTipoGrupoTematico
        End Get
        Set(ByVal Value As Integer)
            m_iIdTipoGrupoTematico = Value
        End Set
    End Property

    Public Property IdTipoAutorizacionMunicipal() As Integer
        Get
            Return m_iIdTipoAutorizacionMunicipal
        End Get
        Set(ByVal Value As Integer)
            m_iIdTipoAutorizacionMunicipal = Value
        End Set
    End Property

    Public Property IdTipoFase() As Integer
        Get
            Return m_iIdTipoFase
        End Get
        Set(ByVal Value As Integer)
            m_iIdTipoFase = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing this does not rebind. It only affects the next cell click.
    ''' </summary>
    Public Property DisplayMode() As DisplayModes
        Get
            Return m_iModoDisplay
        End Get
        Set(ByVal Value As DisplayModes)
            m_iModoDisplay = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this only stores the reference. Unlike MostrarColegiados, it neither rewrites the
    ''' function columns nor rebinds the grid.
    ''' </summary>
    Public Property dTableColegiados() As DataTable
        Get
            Return m_dTableColegiados
        End Get
        Set(ByVal Value As DataTable)
            m_dTableColegiados = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Raised by MostrarColegiado with a new ficha form and True. The handler decides how the form
    ''' is shown.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#Region "Métodos públicos"

    ''' <summary>
    ''' The table must not be Nothing. MostrarFuncionesEquivalentes loops over it without a check,
    ''' so Nothing ends in a logged LogSavedException before anything is bound.
    ''' </summary>
    Public Sub MostrarColegiados(ByVal dTableColegiados As DataTable, ByVal iDisplayMode As DisplayModes)

        Try

            m_iModoDisplay = iDisplayMode
            m_dTableColegiados = dTableColegiados

            ' The setting is read only when TORNERA is set. Otherwise the flag keeps
            ' whatever value it already had, which is False at first.
            If TORNERA Then
                m_bArquitectosPersonalesSiempreFirman = System.Configuration.ConfigurationSettings.AppSettings.Get("ArquitectosPersonalesSiempreFirman")
            End If

            ' Must run before binding, so the grid is bound to rows whose function text has
            ' already been converted.
            MostrarFuncionesEquivalentes()
            RellenarListViewColegiados()

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Binds and formats the grid, and does nothing when no table has been given.
    ''' </summary>
    Private Sub RellenarListViewColegiados()
        Try

            Dim bColegiadosNoPro As Boolean     'Sirve para saber si hay colegiados no pertenecientes al grupo PRO (p-e. Colaborador)
            If Not m_dTableColegiados Is Nothing Then
                ' This is a DataTable filter expression. Any row with a type above 1 makes column
                ' 5 visible at 35 pixels; otherwise column 5 is hidden.
                If m_dTableColegiados.Select("id_tipo_colegiado>1").Length > 0 Then
                    bColegiadosNoPro = True
                End If

                With dataGridColegiadosDocumento

                    ' Evitar que se actualice las filas mientras se pone el datasource.
                    .SuspendLayout()
                    ' Rows cannot be added or removed from the grid; only existing cells can be
                    ' edited.
                    .EnableAddNew = False
                    .EnableEdit = True
                    .EnableRemove = False


                    .Bind(m_dTableColegiados)
                    ' Cell types are set by grid index. Column 4 is a check box and the others are
                    ' text boxes.
                    .SetColumnCellType(0, Gui.Forms.WinDataGrid.CellTypes.TextBox) 'Colegiado
                    .SetColumnCellType(1, Gui.Forms.WinDataGrid.CellTypes.TextBox) 'Colegiado
                    .SetColumnCellType(2, Gui.Forms.WinDataGrid.CellTypes.TextBox) 'Funcionalidad
                    .SetColumnCellType(3, Gui.Forms.WinDataGrid.CellTypes.TextBox) 'Porcentaje
                    .SetColumnCellType(4, Gui.Forms.WinDataGrid.CellTypes.CheckBox) 'Firma
                    .SetColumnCellType(5, Gui.Forms.WinDataGrid.CellTypes.TextBox) 'Funcionalidad


                    ' Column 3 gets the money format and is made editable, but it is hidden a few
                    ' lines below.
                    .Binder.InternalColumns(3).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                    .Binder.InternalColumns(3).StyleInfo.ReadOnly = False
                    .Binder.InternalColumns(2).StyleInfo.ReadOnly = False

                    .SetColWidth(1, 1, 60)
                    .SetColWidth(2, 2, 330)
                    .SetColWidth(6, 6, 174)
                    .SetColWidth(4, 4, 40)

                    If bColegiadosNoPro Then
                        .SetColWidth(5, 5, 35)
                    Else
                        .SetColHidden(5, 5, True)
                    End If

                    .SetColHidden(3, 3, True)

                    ' Hides every internal column from 7 to the end. Column 15, which CellClick
                    ' writes the function ids into, therefore stays hidden.
                    .SetColHidden(7, .Binder.InternalColumns.Count, True)
                    .BorderStyle = BorderStyle.FixedSingle
                    .Properties.DisplayHorzLines = True
                    .Properties.DisplayVertLines = True
                    .Properties.RowHeaders = False
                    ' Applies the current language resources to the grid before it is redrawn.
                    .ChangeLanguage(ResourcesPool.Manager)
                    .Refresh()
                    .ResumeLayout()
                End With

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Works on each row according to its type. It expects the catalogue to hold a row for every id
    ''' it looks up: Select(...)(0) throws when none matches, and the loop then stops with earlier
    ''' rows already changed.
    ''' </summary>
    Private Sub MostrarFuncionesEquivalentes()
        Dim frwRowColegiado As DataRow
        Dim iArrayEquivalencia() As String
        Dim iContador As Integer
        Dim strFunciones As String = ""
        Dim strListadoEquivalencias As String = ""
        Dim equivalencias As DataRow()
        Dim dsTiposDocumentosFunciones As New DataSet
        Dim ObCacheco As CacheBDCliente

        Try
            ObCacheco = New CacheBDCliente

            ' Loads the whole catalogue once, and every lookup in the loop reads from it.
            ObCacheco.DameTabla(dsTiposDocumentosFunciones, "Tipos_Documentos_funciones_Colegiados")

            For Each frwRowColegiado In m_dTableColegiados.Rows
                Select Case frwRowColegiado("id_tipo_colegiado")
                    Case TiposColegiados.Colegiado
                        ' Only a single, non-empty id below Proyectista is converted. Comma lists
                        ' and ids at or above Proyectista are left as they are. The comparison is
                        ' late-bound between the cell value and the enum number.
                        If Not CBool(frwRowColegiado("ids_funciones") = "") AndAlso Not CBool(frwRowColegiado("ids_funciones").contains(",")) AndAlso frwRowColegiado("ids_funciones") < ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.Proyectista Then

                            strListadoEquivalencias = dsTiposDocumentosFunciones.Tables("Tipos_Documentos_funciones_Colegiados").Select("id_funcion=" & frwRowColegiado("ids_funciones"))(0)("equivalencia_nuevas_funciones")

                            If strListadoEquivalencias <> "" Then
                                ' Example: ids_funciones "3" has the equivalence "20,25", and the
                                ' catalogue codes for 20 and 25 are A and B. The row ends with
                                ' funcion "    A,B" and ids_funciones "20,25". An equivalent id
                                ' with no catalogue row is skipped silently.
                                iArrayEquivalencia = strListadoEquivalencias.ToString.Split(",")
                                strFunciones = ""

                                For iContador = 0 To iArrayEquivalencia.Length - 1
                                    equivalencias = dsTiposDocumentosFunciones.Tables("Tipos_Documentos_funciones_Colegiados").Select("id_funcion=" & iArrayEquivalencia(iContador))

                                    If equivalencias.GetLength(0) > 0 Then

                                        strFunciones &= equivalencias(0)("codigo") & ","
                                    End If

                                Next
                                ' Drops the trailing comma and adds four leading spaces. If no
                                ' equivalent was found, funcion becomes just four spaces, while
                                ' ids_funciones still takes the equivalence list.
                                strFunciones = Space(4) & If(strFunciones.Length > 0, strFunciones.Substring(0, strFunciones.Length - 1), "")
                                frwRowColegiado("funcion") = strFunciones
                                frwRowColegiado("ids_funciones") = strListadoEquivalencias
                            End If
                        End If

                    ' A row of type -1 with no functions gets Proyectista then OtrosTecnicos.
                    ' ids_funciones holds both numbers joined by a comma, and funcion holds both
                    ' codes with the four-space prefix. A non-empty row is left unchanged.
                    Case -1
                        If CBool(frwRowColegiado("ids_funciones") = "") Then
                            frwRowColegiado("ids_funciones") = CShort(ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.Proyectista).ToString
                            frwRowColegiado("funcion") = dsTiposDocumentosFunciones.Tables("Tipos_Documentos_funciones_Colegiados").Select("id_funcion=" & ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.Proyectista)(0)("codigo")

                            frwRowColegiado("ids_funciones") &= "," & CShort(ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.OtrosTecnicos).ToString

                            frwRowColegiado("funcion") &= "," & dsTiposDocumentosFunciones.Tables("Tipos_Documentos_funciones_Colegiados").Select("id_funcion=" & ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.OtrosTecnicos)(0)("codigo")
                            frwRowColegiado("funcion") = Space(4) & frwRowColegiado("funcion")
                        End If

                    ' Any type above Colegiado has both function columns emptied.
                    Case Is > TiposColegiados.Colegiado                                    'colaborador
                        frwRowColegiado("funcion") = ""
                        frwRowColegiado("ids_funciones") = ""

                End Select
            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ObCacheco = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' This is the entry point from the grid event, so it shows errors instead of rethrowing. A
    ''' LogSavedException shows its own message; any other exception is logged first and then shown
    ''' as the default error.
    ''' </summary>
    Protected Overridable Sub WinDataGridColegiadosDocumento_CellClick(ByVal Sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles dataGridColegiadosDocumento.CellClick
        Try
            WinDataGridColegiadosDocumento_CellClick(e)

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Kept apart from the handler so it can be called with click arguments directly. Row 0 is
    ''' skipped, and only non-empty cells in column 6 react, and only in Edit mode.
    ''' </summary>
    Friend Sub WinDataGridColegiadosDocumento_CellClick(ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Dim iContador As Integer
        Dim dsFunciones As DataSet
        Dim frmSeleccionFunc As FormSeleccionElementos
        Dim strEdicionFunciones As String
        Dim strEdicionSubFunciones As String
        Dim strID As String
        Dim frwRowFuncion As DataRow
        Dim ObCacheco As New CacheBDCliente
        Dim strFunciones As String = ""

        Try
            If m_iModoDisplay = DisplayModes.Edit Then
                If e.RowIndex > 0 AndAlso e.ColIndex = ColumnasColegiados.IdGestionCobro AndAlso dataGridColegiadosDocumento(e.RowIndex, ColumnasColegiados.IdGestionCobro).Text <> "" Then

                    dsFunciones = New DataSet
                    ObCacheco = New CacheBDCliente

                    If m_iIdTipoGrupoTematico > 0 Then

                        ' The filter is built by joining the three integer fields into the text.
                        ' The funciones_permitidas value of the first matching row is later used
                        ' as an IN list.
                        ObCacheco.DameTabla(dsFunciones, "Tipos_Wizard_Documentos_Grupos_Tematicos", "id_tipo_grupo_tematico = " & m_iIdTipoGrupoTematico & " and " &
                            "id_tipo_autorizacion_municipal =" & m_iIdTipoAutorizacionMunicipal & " and " &
                            "id_tipo_fase =" & m_iIdTipoFase & "")
                        ' A missing row or column, or a DBNull value, leaves strFunciones empty,
                        ' so the catalogue below is not narrowed.
                        If dsFunciones.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Rows.Count > 0 And dsFunciones.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Columns.Contains("funciones_permitidas") Then
                            If Not dsFunciones.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Rows(0)("funciones_permitidas") Is DBNull.Value Then
                                strFunciones = dsFunciones.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Rows(0)("funciones_permitidas")
                            End If
                        End If
                        If strFunciones <> "" Then
                            ' Offers functions at or above Proyectista that have
                            ' default_arquitecto=1, limited to the permitted ids, with names in
                            ' the current language.
                            ObCacheco.DameTablaEnIdioma(dsFunciones, "Tipos_documentos_Funciones_colegiados", "id_Funcion", ResourcesPool.ActualLanguage, "Tipos_documentos_Funciones_colegiados.id_funcion>=" & ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.Proyectista & " And default_arquitecto=1 and Tipos_documentos_Funciones_colegiados.id_funcion in (" & strFunciones & ")", "Tipos_documentos_Funciones_colegiados.id_funcion")
                        Else
                            ObCacheco.DameTablaEnIdioma(dsFunciones, "Tipos_documentos_Funciones_colegiados", "id_Funcion", ResourcesPool.ActualLanguage, "Tipos_documentos_Funciones_colegiados.id_funcion>=" & ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.Proyectista & " And default_arquitecto=1 ", "Tipos_documentos_Funciones_colegiados.id_funcion")
                        End If

                    Else
                        ' With no thematic group, only the functions below Proyectista are
                        ' offered, and default_arquitecto is not used as a filter.
                        ObCacheco.DameTablaEnIdioma(dsFunciones, "Tipos_documentos_Funciones_colegiados", "id_Funcion", ResourcesPool.ActualLanguage, "Tipos_documentos_Funciones_colegiados.id_funcion<" & ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.Proyectista & "", "Tipos_documentos_Funciones_colegiados.id_funcion")

                    End If


                    ' The dialog title joins a resource text with the clicked row's grid columns 2
                    ' and 1.
                    strID = ResourcesPool.GetString("TextFuncionesArquitectoEncargo") & " " & dataGridColegiadosDocumento(e.RowIndex, 2).Text & "  Col. " & dataGridColegiadosDocumento(e.RowIndex, 1).Text
                    frmSeleccionFunc = New FormSeleccionElementos(dsFunciones.Tables("Tipos_documentos_Funciones_colegiados"), True, strID, {" "})
                    frmSeleccionFunc.ChangeLanguage(ResourcesPool.Manager)
                    frmSeleccionFunc.ColumnasVisibles = {"Nombre", "Codigo"}
                    frmSeleccionFunc.FormWidth = 680
                    frmSeleccionFunc.FormHeight = 360
                    frmSeleccionFunc.GridElementos.Font = New System.Drawing.Font("Tahoma", 8.0!)


                    frmSeleccionFunc.ModoCheckExclusivo = False
                    ' Pre-checks rows by their position in the catalogue table, based on the codes
                    ' already shown in the clicked cell.
                    frmSeleccionFunc.ItemsSeleccionados = DameFuncionesActivasDeAgente(dsFunciones.Tables("Tipos_documentos_Funciones_colegiados"), dataGridColegiadosDocumento(e.RowIndex, e.ColIndex).Text)
                    frmSeleccionFunc.RequerirAlmenosUnElementoSeleccionado = True

                    If frmSeleccionFunc.ShowDialog = DialogResult.OK Then

                        ' Crear la cadena con el texto a imprimir.
                        ' A cada ID se le añade un caracter espacio para que .NET pueda hacer corresponder los IDs con el dataSource
                        For Each frwRowFuncion In frmSeleccionFunc.dTableSeleccion.Rows
                            ' Codes are joined by ", " and ids by ",". For codes A and B with ids
                            ' 20 and 25, this gives "A, B, " and "20,25,".
                            strEdicionFunciones &= frwRowFuncion("codigo") & ", "
                            strEdicionSubFunciones &= frwRowFuncion("tipos_documentos_funciones_colegiados.id_funcion") & ","
                        Next

                        ' Fallback used when the selection table comes back with no rows.
                        If strEdicionFunciones = "" Then
                            strEdicionFunciones = Space(4) & "PRO"
                            strEdicionSubFunciones = ComponentesDeServidor.RegistroDocumental.Constantes.NuevasFuncionesDeColegiado.Proyectista
                        End If

                        If strEdicionFunciones <> "" Then
                            ' Trim removes the trailing space, so Substring then drops the final
                            ' comma: "A, B, " becomes "A, B" and "20,25," becomes "20,25".
                            strEdicionFunciones = strEdicionFunciones.Trim
                            strEdicionFunciones = strEdicionFunciones.Substring(0, strEdicionFunciones.Length - 1)
                            strEdicionSubFunciones = strEdicionSubFunciones.Substring(0, strEdicionSubFunciones.Length - 1)
                            ' Grid column 2, through the enum value, is made editable before the
                            ' clicked cell is written.
                            dataGridColegiadosDocumento.Binder.InternalColumns(ColumnasColegiados.Funcionalidad).StyleInfo.ReadOnly = False
                            ' Uses the same four-space prefix as MostrarFuncionesEquivalentes.
                            ' Both Text and CellValue are set, and ConfirmChanges then commits the
                            ' current cell.
                            dataGridColegiadosDocumento(e.RowIndex, e.ColIndex).Text = Space(4) & strEdicionFunciones
                            dataGridColegiadosDocumento(e.RowIndex, e.ColIndex).CellValue = Space(4) & strEdicionFunciones
                            ' The ids go to grid column 15, which RellenarListViewColegiados
                            ' hides.
                            dataGridColegiadosDocumento(e.RowIndex, 15).Text = strEdicionSubFunciones
                            dataGridColegiadosDocumento.CurrentCell.ConfirmChanges()
                        End If
                    End If
                    ' Reached whether the dialog returns OK or not. The form and the font created
                    ' for its grid are both disposed here.
                    Dim fntGrid As System.Drawing.Font = frmSeleccionFunc.GridElementos.Font
                    frmSeleccionFunc.Dispose()
                    fntGrid.Dispose()
                    ' The enum values are used as plain numbers, so this moves to row 0, column 1.
                    dataGridColegiadosDocumento.CurrentCell.MoveTo(ColumnasColegiados.id_colegiado, ColumnasColegiados.Nombre)
                    dataGridColegiadosDocumento.Refresh()
                End If
            Else

            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Runs for each cell as it is painted. It acts only on data rows below the header, and only
    ''' when the binder has records.
    ''' </summary>
    Friend Sub dataGridColegiadosDocumento_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles dataGridColegiadosDocumento.PrepareViewStyleInfo
        Try

            If (Not dataGridColegiadosDocumento Is Nothing AndAlso dataGridColegiadosDocumento.Binder.RecordCount > 0) And e.RowIndex > dataGridColegiadosDocumento.Model.Rows.HeaderCount Then

                If e.ColIndex = ColumnasColegiados.IdGestionCobro Then
                    ' Lowers the blue part of the colour by one and draws the "combo" resource
                    ' bitmap behind every column-6 cell.
                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                    e.Style.BackgroundImage = ResourcesPool.GetBitmap("combo")
                End If

                If e.ColIndex = ColumnasColegiados.CodigoFuncion Then

                    ' When column 10 holds a value above 1, a "1" in column 5 is shown as "0".
                    ' With the setting on, a row with column 10 "1", column 9 "0" and column 5 "0"
                    ' is shown as "1".
                    If dataGridColegiadosDocumento(e.RowIndex, 10).CellValue > 1 AndAlso dataGridColegiadosDocumento(e.RowIndex, e.ColIndex).Text = "1" Then
                        dataGridColegiadosDocumento(e.RowIndex, e.ColIndex).Text = "0"
                    End If

                    If m_bArquitectosPersonalesSiempreFirman Then
                        If dataGridColegiadosDocumento(e.RowIndex, 10).Text = "1" AndAlso dataGridColegiadosDocumento(e.RowIndex, 9).Text = "0" AndAlso dataGridColegiadosDocumento(e.RowIndex, e.ColIndex).Text = "0" Then
                            dataGridColegiadosDocumento(e.RowIndex, e.ColIndex).Text = "1"
                        End If
                    End If
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns positions in dTableFunciones, not function ids. The match is by substring, so a code
    ''' found anywhere in sFunciones counts, including inside a longer code.
    ''' </summary>
    Private Function DameFuncionesActivasDeAgente(ByVal dTableFunciones As DataTable, ByVal sFunciones As String) As ArrayList
        Dim iContador As Integer
        Dim aListFunciones As ArrayList
        Try
            aListFunciones = New ArrayList
            For iContador = 0 To dTableFunciones.Rows.Count - 1
                If sFunciones.IndexOf(dTableFunciones.Rows(iContador)("codigo")) >= 0 Then
                    aListFunciones.Add(iContador)
                End If
            Next
            Return aListFunciones
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The return value is taken before Finally runs, so clearing the local here does not
            ' affect what the caller receives.
            aListFunciones = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the ficha for the given id and hands it to the FormShow listeners with bTieneHijos
    ''' True, instead of showing it itself.
    ''' </summary>
    Private Sub MostrarColegiado(ByVal iIdColegiado As Integer)
        Dim frmFicha As FormFichaArquitecto

        Try
            frmFicha = New FormFichaArquitecto(iIdColegiado)

            RaiseEvent FormShow(frmFicha, True)
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

End Class

Option Explicit On

Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Resources

Imports Gui.Visualizacion

Imports Syncfusion.Windows.Forms.Grid
Imports System.Text
Imports System.IO

''' <summary>
''' <para>Clase que maneja funciones personalizadas para los WinDataGrid de las aplicaciones.</para>
''' <para>Interfaces Implementadas: 
'''		<seealso cref="Generic.Resources.IMultiLanguage"/>
'''		<seealso cref="Gui.IMultiModeDisplayable"/>
''' </para>
''' </summary>
Public Class WinDataGrid
    Inherits GridDataBoundGrid
    Implements IToolTipable
    Implements Generic.Resources.IMultiLanguage
    Implements IMultiModeDisplayable

    ''' <summary>
    ''' Each member name is used as a cell type string through ToString, so it must match a cell
    ''' model name known to the grid. ExtendedTextBox and RecursiveDropDown only work because the
    ''' constructor registers models under exactly those names.
    ''' </summary>
    Public Enum CellTypes As Integer
        Header
        [Static]
        TextBox
        CheckBox
        PushButton
        ComboBox
        NumericUpDown
        DropDownGrid
        DBDropDownGridCell
        GridListControl
        ColorEdit
        RichTextDropDown
        MonthCalendar
        ExtendedTextBox
        FormulaCell
        RecursiveDropDown
    End Enum

    Public Event DataBound()
    Public Event DeletedRows(ByVal sender As Object, ByVal oArrayListIndexes As System.Collections.ArrayList)
    Public Event RowInserting(ByVal sender As Object, ByVal e As GridRowEventArgs)
    Public Shadows Event QueryFilterString(ByVal sender As Object, ByVal e As WinGridQueryFilterStringEventArgs)
    Public Event RowClick(ByVal sender As Object, ByVal dRow As DataRow)
    Public Event CellWrongValue(ByVal sender As Object, ByVal RowIndex As Integer, ByVal ColIndex As Integer, ByVal cellValue As Object)
    Public Event CellRightValue(ByVal sender As Object, ByVal RowIndex As Integer, ByVal ColIndex As Integer, ByVal cellValue As Object)
    Public Event NullNotAllowed(ByVal sender As Object, ByVal RowIndex As Integer)

#Region " Constantes privadas "

    ''' <summary>
    ''' Resource key for the message shown when a column rejects a null. The localized column header
    ''' text is appended to it.
    ''' </summary>
    Private Const KEY_NULL_ERROR_MSG As String = "TextNullNotAllowed"
    ''' <summary>
    ''' Resource key for the message shown when the typed text cannot be converted to the column's
    ''' data type.
    ''' </summary>
    Private Const KEY_FORMAT_ERROR_MSG As String = "TextWrongValue"
    Private m_sKeyForTooltip As String

#End Region

#Region " Constantes protegidas "
    ''' <summary>
    ''' Header resource keys are this prefix followed by the column MappingName. For example, column
    ''' "Price" is looked up as "TextColumnPrice". The same key names the column in the null error
    ''' message.
    ''' </summary>
    Protected Const m_sResourceColumnTextKeyPrefix As String = "TextColumn"
#End Region

#Region " Variables privadas "

    ''' <summary>
    ''' View over the bound data, from which OnCellClick takes its column schema: Bind sets it, and a
    ''' click takes the table of a grid bound through DataSource instead.
    ''' </summary>
    Private WithEvents m_dTableSource As DataView

    'Muestra en el datagrid un popuop que muestra el contenido
    'de una celda demasiado grande para ser visualizada
    'con el tamaño actual de la celda
    Private m_bShowTextPopUp As Boolean
    Private m_sCellText As String
    Private m_oCurrentCell As GridCurrentCell
    Private m_iCurrentRow As Integer
    Private m_iCurrentCol As Integer

    ''' <summary>
    ''' One flag per bound column, indexed like GridBoundColumns. True turns that column into an
    ''' ExtendedTextBox cell.
    ''' </summary>
    Private m_bExtendedTextColumns() As Boolean

    ''' <summary>
    ''' Starts as Edit. It is updated only at the end of ChangeDisplayMode, so that method can still
    ''' read the previous mode.
    ''' </summary>
    Private m_iDisplayMode As DisplayModes
    ''' <summary>
    ''' EnableAddNew value saved when leaving Edit for Print and restored when returning to Edit.
    ''' </summary>
    Private m_bAllowNew As Boolean

    Private m_HasChildGrid As Boolean

    ' Declaramos una bandera para saber cuándo se selecciona la fila nueva del grid
    Private m_bNewRow As Boolean
    ''' <summary>
    ''' Grid row index from the last RowEnter. It is reported through RowInserting while that row is
    ''' the new row.
    ''' </summary>
    Private m_iRowIndex As Integer

    Private m_bShowHandCursor As Boolean

#End Region

#Region " Constructores y finalizadores "

    Public Sub New()
        MyBase.New()

        m_bNewRow = False

        Try

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Recursive Grid configuration
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim oRecComboModel As New WinGridRecursiveComboModel(Me.Model)
            ' The recursive combo model's filter request is re-raised through this grid's own
            ' QueryFilterString event, so forms subscribe to the grid and not to the model.
            AddHandler oRecComboModel.QueryFilterString, AddressOf Me.OnQueryFilterString

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Creamos y asignamos los cell models a la grilla de Syncfusion
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Me.Model.CellModels.Add("ExtendedTextBox", New WinGridExtendedTextCellModel(Me.Model))

            ' The registration key must equal CellTypes.RecursiveDropDown.ToString for
            ' SetColumnCellType to find this model.
            Me.Model.CellModels.Add("RecursiveDropDown", oRecComboModel)

            m_bExtendedTextColumns = Nothing
            m_iDisplayMode = DisplayModes.Edit

            Me.ForeColor = Color.FromArgb(CType(0, System.Byte), CType(0, System.Byte), CType(0, System.Byte))
            Me.Font = New Font("Tahoma", 10)
            Me.BackColor = Color.FromArgb(CType(244, System.Byte), CType(245, System.Byte), CType(240, System.Byte))
            Me.AlphaBlendSelectionColor = Color.FromArgb(64, 250, 188, 108)
            Me.ThemesEnabled = True

            ' Checkbox cells store the strings "1" and "0", so bound columns must accept those
            ' values.
            Me.TableStyle.CheckBoxOptions.CheckedValue = "1"
            Me.TableStyle.CheckBoxOptions.UncheckedValue = "0"

            m_bShowHandCursor = False
            Me.AllowResizeToFit = False

        Catch ex As LogSavedException
            ' An exception that was already logged is rethrown unchanged. Any other exception is
            ' logged once and replaced by LogSavedException. Every handler in this class follows
            ' this pattern so each error is logged only once.
            Throw ex

        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Sub

#End Region

#Region " Interface IToolTipable "

    Public Property ResourceKeyForTooltip() As String Implements IToolTipable.ResourceKeyForTooltip
        Get
            Return Me.m_sKeyForTooltip
        End Get
        Set(ByVal sKey As String)
            Try
                Me.m_sKeyForTooltip = sKey
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Set
    End Property

#End Region

#Region " Propiedades públicas "

    ''' <summary>
    ''' Habilita una característica especial de mostrar un cuadro de texto flotante que busca mostrar
    ''' el contenido completo de la celda activa si no entra en ésta.
    ''' </summary>
    ''' <value>Si su valor es verdadero se está habilitada la función, en caso
    ''' contrario, es falsa.</value>
    ''' <remarks></remarks>
    Public Property ShowPopUpForText() As Boolean
        Get
            Return m_bShowTextPopUp
        End Get
        Set(ByVal Value As Boolean)
            m_bShowTextPopUp = Value

        End Set
    End Property

    Public Property ExtendedTextColumns() As Boolean()
        Get
            Return m_bExtendedTextColumns
        End Get
        Set(ByVal value As Boolean())
            Try

                Dim iCounter As Integer

                If (value Is Nothing) = False Then

                    ' The array is cloned, so later changes to the caller's array do not affect
                    ' the stored flags.
                    m_bExtendedTextColumns = CType(value.Clone, Boolean())

                    ' Cell types are applied only if columns already exist. Otherwise the flags
                    ' are just stored. A False entry never resets a column that was already
                    ' extended.
                    If Me.GridBoundColumns.Count > 0 Then

                        For iCounter = 0 To value.Length - 1

                            If m_bExtendedTextColumns(iCounter) = True Then
                                Me.GridBoundColumns(iCounter).StyleInfo.CellType = "ExtendedTextBox"
                            End If

                        Next
                    End If

                End If

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try

        End Set
    End Property

    Public Property ShowHandCursor() As Boolean
        Get
            Return m_bShowHandCursor
        End Get
        Set(ByVal Value As Boolean)

            Try

                m_bShowHandCursor = Value

                If Value = True Then
                    ' With the hand cursor on, cell and drag selection are removed so that a click
                    ' acts on a row instead of selecting it. Turning the cursor off adds both
                    ' options back.
                    Me.ControllerOptions = Me.ControllerOptions And Not (GridControllerOptions.SelectCells Or GridControllerOptions.DragSelectRowOrColumn)
                Else
                    Me.ControllerOptions = Me.ControllerOptions Or GridControllerOptions.SelectCells Or GridControllerOptions.DragSelectRowOrColumn
                End If

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try

        End Set
    End Property

#End Region

#Region " protected Methods "

    Protected Overrides Sub OnSetCursor(ByRef m As System.Windows.Forms.Message)

        Try

            ' The base runs first so that the hand cursor set below replaces whatever cursor the
            ' base chose.
            MyBase.OnSetCursor(m)

            ' Esta feature que cambia el cursor de puntero por mano es para tener mas interactividad
            ' cuando se utiliza el click como accion (Ej: mostrar los detalles de un registro al hacer click en una fila)

            If m_bShowHandCursor Then

                Dim iRow As Integer
                Dim iCol As Integer

                Dim pPoint As New Point(System.Windows.Forms.Control.MousePosition.X, System.Windows.Forms.Control.MousePosition.Y)
                pPoint = PointToClient(pPoint)

                ' Si el punto donde se encuentra el puntero del mouse forma parte de la grilla (ver "PointToRowCol")
                ' y además el número de fila es mayor a 0 no tomamos el HeaderRow y exactamente arriba (es 0 y no 1 porque cuando
                ' las filas de la grilla pertenecen a un dataset con filas predeterminadas, estas empiezan después del header row)
                ' cambiamos el cursor al de mano
                If (PointToRowCol(pPoint, iRow, iCol)) Then
                    ' Row 0 is the column header row, so the hand is shown only over data rows.
                    If iRow > 0 Then
                        Cursor.Current = Cursors.Hand
                    End If

                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Public Overrides Property [BackColor]() As Color
        Get
            Try
                Return MyBase.BackColor
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Get
        Set(ByVal Value As Color)
            Try
                MyBase.BackColor = Value
                ' The model background is set too, so the area outside the cells matches the
                ' control color.
                Me.Model.Properties.BackgroundColor = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Set
    End Property

#End Region

#Region " Métodos públicos "

    Public Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool) Implements Generic.Resources.IMultiLanguage.ChangeLanguage
        Try

            ' A disposed grid is left untouched.
            If Me.IsDisposed = False Then

                Dim iCounter As Integer
                Dim oColumn As GridBoundColumn
                Dim oKeyName As StringBuilder

                ' All header changes are batched into one update and repainted once at EndUpdate.
                Me.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.None)

                'Modo operador: cambiar nombre de las columnas de la grilla
                oKeyName = New StringBuilder(128)

                For iCounter = 0 To Me.Binder.InternalColumns.Count - 1
                    ' The builder is reused and cleared for each column, then rebuilt as prefix
                    ' plus MappingName.
                    oKeyName.Remove(0, oKeyName.Length)
                    oKeyName.Insert(0, m_sResourceColumnTextKeyPrefix)

                    oColumn = Me.Binder.InternalColumns.Item(iCounter)

                    oKeyName.Append(oColumn.MappingName)
                    oColumn.HeaderText = Generic.Resources.ResourcesPool.GetString(oKeyName.ToString)

                Next

                Me.EndUpdate(True)
                Me.Refresh()

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex, Generic.Resources.ResourcesPool.ActualLanguage)
            Throw New LogSavedException()
        End Try
    End Sub

    Public Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes) Implements Gui.IMultiModeDisplayable.ChangeDisplayMode

        Me.BeginUpdate()

        Select Case iMode
            Case DisplayModes.EditSelection
                Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
                ' The add-new setting is saved only when leaving Edit. Going from Print to Print
                ' again would otherwise save the False set just below, and Edit could not restore
                ' the real value.
                If m_iDisplayMode = DisplayModes.Edit Then
                    m_bAllowNew = Me.EnableAddNew
                End If
                Me.EnableAddNew = False
                Me.Model.ReadOnly = True
                Me.EnableEdit = False
                Me.Properties.DisplayHorzLines = False
                Me.Properties.DisplayVertLines = False
                ' Column 0 is the row header column. It is hidden for printing and shown 20 pixels
                ' wide in the other modes.
                Me.SetColHidden(0, 0, True)
                Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
                Me.BorderStyle = BorderStyle.None

            Case DisplayModes.Edit
                Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
                Me.EnableAddNew = m_bAllowNew
                Me.Model.ReadOnly = False
                Me.EnableEdit = True
                Me.Properties.DisplayHorzLines = True
                Me.Properties.DisplayVertLines = True
                Me.SetColHidden(0, 0, False)
                Me.SetColWidth(0, 0, 20)
                Me.BackColor = Color.White
                Me.BorderStyle = BorderStyle.FixedSingle

            Case DisplayModes.View
                Me.BackColor = Color.White
                ' Leaving Edit keeps the add-new setting here too, so that Edit gives it back (a grid bound to take new rows
                ' and shown first for viewing, as the economic concepts' fees, had none when edited).
                If m_iDisplayMode = DisplayModes.Edit Then
                    m_bAllowNew = Me.EnableAddNew
                End If
                Me.EnableAddNew = False
                Me.Properties.DisplayHorzLines = True
                Me.Properties.DisplayVertLines = False
                Me.SetColWidth(0, 0, 20)
                Me.SetColHidden(0, 0, False)
                ' Consult mode turns on the hand cursor, which also removes cell selection. Clicks
                ' on data rows then raise RowClick.
                Me.ShowHandCursor = True
                Me.BorderStyle = BorderStyle.FixedSingle
        End Select

        ' The new mode is stored only after the branch has run, because the Print branch compares
        ' against the previous mode.
        m_iDisplayMode = iMode
        Me.EndUpdate(True)

    End Sub

    ''' <summary>
    ''' Binds a named table of a data set. A separate view of the same table is kept for building
    ''' RowClick rows. Headers are localized after binding because the columns exist only from that
    ''' point.
    ''' </summary>
    Public Sub Bind(ByVal dSetToShow As DataSet, ByVal sTableName As String)

        Try
            m_dTableSource = New DataView(dSetToShow.Tables(sTableName))
            Me.DataSource = dSetToShow
            Me.DataMember = sTableName

            Me.UpdateScrollBars()
            Me.PerformLayout()

            ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

            ' Only Edit and Print change the background here. In Consult the current color is
            ' kept.
            If m_iDisplayMode = DisplayModes.Edit Then
                Me.BackColor = Color.White
            ElseIf m_iDisplayMode = DisplayModes.EditSelection Then
                Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            End If

            RaiseEvent DataBound()

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Binds a view directly, with no data member.
    ''' </summary>
    Public Sub Bind(ByVal dViewToShow As DataView)

        Try
            m_dTableSource = dViewToShow
            Me.DataMember = ""

            ' A failed first assignment is retried once. A second failure goes to the outer
            ' handler and is logged.
            Try
                Me.DataSource = dViewToShow
            Catch ex As Exception
                Me.DataSource = dViewToShow
            End Try

            Me.UpdateScrollBars()
            Me.PerformLayout()

            ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

            If m_iDisplayMode = DisplayModes.Edit Then
                Me.BackColor = Color.White
            ElseIf m_iDisplayMode = DisplayModes.EditSelection Then
                Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            End If

            RaiseEvent DataBound()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Binds a table directly. A new view over it is kept for building RowClick rows.
    ''' </summary>
    Public Sub Bind(ByVal dTableToShow As DataTable)

        Try

            m_dTableSource = New DataView(dTableToShow)

            Me.DataMember = ""
            Try
                Me.DataSource = dTableToShow
            Catch ex As Exception
                Me.DataSource = dTableToShow
            End Try

            Me.UpdateScrollBars()
            Me.PerformLayout()

            ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

            If m_iDisplayMode = DisplayModes.Edit Then
                Me.BackColor = Color.White
            ElseIf m_iDisplayMode = DisplayModes.EditSelection Then
                Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            End If

            RaiseEvent DataBound()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' The index is into Binder.InternalColumns.
    ''' </summary>
    Public Sub SetColumnCellType(ByVal iColIndex As Integer, ByVal iCellType As CellTypes)

        Try
            Me.Binder.InternalColumns.Item(iColIndex).StyleInfo.CellType = iCellType.ToString
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes every row range in the current selection and fires RowsDeleting, which raises
    ''' DeletedRows.
    ''' </summary>
    Public Sub DeleteSelectedRows()
        Dim bSelectedIsHeader As Boolean
        Dim iCounterArray As Integer
        Dim iAddedRows As Integer

        Try

            iAddedRows = 0
            Me.BeginUpdate()
            ' Obtenemos la selección (filas) de la grilla
            Dim oSelections As GridRangeInfoList = Me.Selections.GetSelectedRows(True, False)

            ' Si se está seleccionado alguna fila, iniciamos el borrado
            If oSelections.Count > 0 Then

                ' Comprobamos si está la línea de título seleccionada
                If Me.Properties.RowHeaders = True Then
                    ' iCounterArray is still 0 here, so only the first range's bottom row is
                    ' tested. If that row's text is blank, every range below is deleted without
                    ' its last row.
                    If Me.Item(oSelections.Item(iCounterArray).Bottom, 1).Text.Trim = "" Then
                        bSelectedIsHeader = True
                    End If
                Else
                    If Me.Item(oSelections.Item(iCounterArray).Bottom, 0).Text.Trim = "" Then
                        bSelectedIsHeader = True
                    End If
                End If

                ' Deseleccionamos todo, antes de empezar a borrar ya que de lo contrario
                ' el control borraría la selección
                Me.Selections.Clear()

                ' Iniciamos el borrado por área de selección
                For iCounterArray = 0 To oSelections.Count - 1

                    ' Borramos si es una fila (pero no el encabezado)
                    If oSelections.Item(iCounterArray).IsRows = True Then
                        If bSelectedIsHeader = False Then
                            ' Método que borra las filas
                            Me.DeleteRecordsAtRowIndex(oSelections.Item(iCounterArray).Top - iAddedRows, oSelections.Item(iCounterArray).Bottom - iAddedRows)
                            ' iAddedRows is the number of rows already deleted. Later ranges shift
                            ' up by that amount, which assumes ranges come in top to bottom order.
                            ' For example, with ranges 3–4 and 8–9: 3–4 are deleted, the count
                            ' becomes 2, and the second call deletes 6–7.
                            iAddedRows = iAddedRows + (oSelections.Item(iCounterArray).Bottom - oSelections.Item(iCounterArray).Top + 1)
                        Else
                            Me.DeleteRecordsAtRowIndex(oSelections.Item(iCounterArray).Top - iAddedRows, oSelections.Item(iCounterArray).Bottom - 1 - iAddedRows)
                            iAddedRows = iAddedRows + (oSelections.Item(iCounterArray).Bottom - 1 - oSelections.Item(iCounterArray).Top + 1)

                        End If
                    End If
                Next
            End If
            Me.EndUpdate(True)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

#End Region

#Region " Métodos propios "

    ''' <summary>
    ''' Records the current row and whether it is the add-new row.
    ''' </summary>
    Private Sub WinDataGrid_RowEnter(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles MyBase.RowEnter
        Try
            'La grilla tieneun recordcount inicializado en 0 y las filas arrancan desde la cero
            'Si el rowindex es mayor o igual a recordcount, significa que es una fila nueva, porque se leyeron los datos de la grilla previamente
            If e.RowIndex > CType(sender, WinDataGrid).Binder.RecordCount Then
                m_bNewRow = True
            Else
                m_bNewRow = False
            End If
            'Asignamos el indice de la fila activa a una variable global
            m_iRowIndex = e.RowIndex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Maneja el evento del WinDataGrid que se dispara antes de dejar la celda activa
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    ''' <param name="sender">Objeto que envía</param>
    ''' <param name="e">Argumentos del evento</param>
    ''' <remarks>
    ''' Verifica si la fila activa es la fila nueva del grid, para 
    ''' disparar el evento RowInserting y permitir que el evento que se suscribe a este
    ''' evento del grid pueda disparar la creación de la fila en la matriz del CompMatrizDatos,
    ''' para que si se sale del grid la validación encuentre la nueva fila; de otro modo, 
    ''' en la actualización de la tabla,  la nueva fila no existiría en la matriz y la validación
    ''' por fecha actualizada devolvería fecha NULL, hecho que ocasiona un conflicto.
    ''' Dado que el grid está asociado a una tabla que le da la estructura a los datos, esto ya
    ''' no es para todos los grids, está atado al sample 
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub WinDataGrid_CurrentCellValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.CurrentCellValidating
        Dim oEventArgs As GridRowEventArgs
        ' This fires on every cell validation while the new row is current, possibly more than
        ' once for the same row. Subscribers must tolerate repeated calls.
        If (m_bNewRow = True) Then
            oEventArgs = New GridRowEventArgs(m_iRowIndex)
            RaiseEvent RowInserting(sender, oEventArgs)
        End If
    End Sub
    ' -----------------------------------------------------------------------------
    Private Sub ColoreaCeldaSegunTipo()
        Dim iCounter As Integer

        ' Starts at internal column 1. Only editable, clickable TextBox or ComboBox columns in
        ' Edit mode get the mandatory background color.
        For iCounter = 1 To Me.Binder.InternalColumns.Count - 1

            'Solo tiene fondo de obligatorio en modo edición si es
            'TextBox o ComboBox editable y clickeable.
            If m_iDisplayMode = DisplayModes.Edit AndAlso (Me.Binder.InternalColumns.Item(iCounter).StyleInfo.CellType = CellTypes.TextBox.ToString Or Me.Binder.InternalColumns.Item(iCounter).StyleInfo.CellType = CellTypes.ComboBox.ToString) AndAlso Me.Binder.InternalColumns.Item(iCounter).StyleInfo.ReadOnly = False AndAlso Me.Binder.InternalColumns.Item(iCounter).StyleInfo.Clickable = True Then

                Me.Binder.InternalColumns.Item(iCounter).StyleInfo.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxMandatory)
                Me.Binder.InternalColumns.Item(iCounter).StyleInfo.CellAppearance = GridCellAppearance.Flat

            ElseIf m_iDisplayMode = DisplayModes.EditSelection Then
                Me.Binder.InternalColumns.Item(iCounter).StyleInfo.BackColor = Me.BackColor
                Me.Binder.InternalColumns.Item(iCounter).StyleInfo.CellAppearance = GridCellAppearance.Flat
            End If

        Next iCounter

    End Sub

    ''' <summary>
    ''' Returns the grid as text. Row 0, the headers, comes first and is followed by every record,
    ''' giving RecordCount + 1 lines. Grid column n + 1 holds table column n because grid column 0
    ''' is the row header. For example, 2 records in 3 columns with row delimiter newline and column
    ''' delimiter tab gives "H1 tab H2 tab H3", "A tab B tab C", "D tab E tab F", with no delimiter
    ''' after the last line.
    ''' </summary>
    Public Function DataGridToStringData(ByVal sTabDelimRows As String, ByVal sTabDelimColumns As String, ByVal bAppendHiddenColumns As Boolean, ByVal bAppendCeroWidthColumns As Boolean) As String
        Dim iCounterRows As Integer
        Dim iCounterColumns As Integer
        Dim sLine As String
        Dim dTable As DataTable

        Try

            sLine = ""

            Try
                ' A bound view exposes its table through Table. A bound table is used as it is.
                dTable = CType(Me.DataSource.Table, DataTable)
            Catch ex As Exception
                dTable = CType(Me.DataSource, DataTable)
            End Try

            With dTable
                If Not Me.Binder.DataSource Is Nothing Then

                    For iCounterRows = 0 To Me.Binder.RecordCount

                        For iCounterColumns = 0 To dTable.Columns.Count - 1

                            ' The first flag keeps hidden columns and the second keeps zero-width
                            ' columns. When either flag is False, that kind of column is left out.
                            If bAppendHiddenColumns = True And bAppendCeroWidthColumns = True Then
                                sLine = sLine & Me(iCounterRows, iCounterColumns + 1).FormattedText

                                If iCounterColumns < dTable.Columns.Count - 1 Then
                                    sLine = sLine & sTabDelimColumns
                                End If
                            
                            ElseIf bAppendHiddenColumns = True And bAppendCeroWidthColumns = False Then
                                If Me.Model.ColWidths(iCounterColumns + 1) > 0 Then
                                    sLine = sLine & Me(iCounterRows, iCounterColumns + 1).FormattedText
                                    If iCounterColumns < dTable.Columns.Count - 1 Then
                                        sLine = sLine & sTabDelimColumns
                                    End If
                                End If
                                
                            ElseIf bAppendHiddenColumns = False And bAppendCeroWidthColumns = True Then
                                If Not Me.GetColHidden(iCounterColumns + 1) Then
                                    sLine = sLine & Me(iCounterRows, iCounterColumns + 1).FormattedText
                                    If iCounterColumns < dTable.Columns.Count - 1 Then
                                        sLine = sLine & sTabDelimColumns
                                    End If
                                End If
                            
                            ElseIf bAppendHiddenColumns = False And bAppendCeroWidthColumns = False Then
                                If Not Me.GetColHidden(iCounterColumns + 1) And Me.Model.ColWidths(iCounterColumns + 1) > 0 Then
                                    sLine = sLine & Me(iCounterRows, iCounterColumns + 1).FormattedText
                                    If iCounterColumns < dTable.Columns.Count - 1 Then
                                        sLine = sLine & sTabDelimColumns
                                    End If
                                End If
                            End If

                        Next

                        If iCounterRows < Me.Binder.RecordCount Then
                            sLine = sLine & sTabDelimRows
                        End If

                    Next

                End If
            End With

        Catch ex As Exception
            ' Errors here are rethrown without being logged, unlike the other public methods.
            Throw ex
        End Try

        Return sLine

    End Function

#Region "Print"
    Public Sub Print()

        Dim oPrintDocument As GridPrintDocument

        Try
            oPrintDocument = New GridPrintDocument(Me)
            ' Prints straight to the document's printer with no dialog.
            oPrintDocument.Print()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Public Sub PrintPreview()
        Dim oPrintDocument As GridPrintDocument
        Dim oPrintPreviewDialog As PrintPreviewDialog

        Try
            oPrintDocument = New GridPrintDocument(Me, True)
            oPrintPreviewDialog = New PrintPreviewDialog()
            oPrintPreviewDialog.Document = oPrintDocument
            ' The preview dialog is modal, so this call returns only when the user closes it.
            oPrintPreviewDialog.ShowDialog()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

#End Region

#Region "Export"
    Public Sub ExportToTSVFile(ByVal sFileName As String)

        Dim bSuccess As Boolean
        Dim sText As String
        Dim iColInsert As Integer
        Dim iRowInsert As Integer

        Dim oCoveredRange As GridRangeInfoList = New GridRangeInfoList()

        Try

            'el separador son tabs
            Me.Model.TextDataExchange.ExportTabDelim = ControlChars.Tab

            ' The range starts at (1, 1), so the header row and the row header column are not
            ' exported.
            oCoveredRange.Add(GridRangeInfo.Cells(1, 1, Me.Model.RowCount, Me.Model.ColCount))

            bSuccess = Me.Model.TextDataExchange.CopyTextToBuffer(sText, oCoveredRange, iColInsert, iRowInsert)

            ' When the copy reports failure, no file is written and no error is raised. An
            ' existing file is overwritten.
            If bSuccess = True Then

                Dim sw As StreamWriter = New StreamWriter(sFileName)
                sw.Write(sText)
                sw.Close()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Public Sub ExportToCSVFile(ByVal sFileName As String)

        Dim bSuccess As Boolean
        Dim sText As String
        Dim iColInsert As Integer
        Dim iRowInsert As Integer

        Dim oCoveredRange As GridRangeInfoList = New GridRangeInfoList()

        Try

            'el separador son comas
            Me.Model.TextDataExchange.ExportTabDelim = ","

            oCoveredRange.Add(GridRangeInfo.Cells(1, 1, Me.Model.RowCount, Me.Model.ColCount))

            bSuccess = Me.Model.TextDataExchange.CopyTextToBuffer(sText, oCoveredRange, iColInsert, iRowInsert)

            If bSuccess = True Then
                Dim sw As StreamWriter = New StreamWriter(sFileName)
                sw.Write(sText)
                sw.Close()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Public Sub ImportFromTSVFile(ByVal sFileName As String)

        Dim sr As StreamReader

        Dim sText As String

        Try

            Me.Model.TextDataExchange.ImportTabDelim = ControlChars.Tab

            ' The whole file is read into memory before the grid is touched, so a read error
            ' leaves the grid unchanged.
            sr = New StreamReader(sFileName)
            sText = sr.ReadToEnd()
            sr.Close()

            Me.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

            ' The grid is reduced to one cell before pasting at (1, 1), so nothing from earlier
            ' content outside the pasted block remains.
            Me.Model.RowCount = 1
            Me.Model.ColCount = 1

            'Paste from top-left corner of grid
            Me.Model.TextDataExchange.PasteTextFromBuffer(sText, GridRangeInfo.Cell(1, 1), 0)

            Me.EndUpdate(True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Public Sub ImportFromCSVFile(ByVal sFileName As String)

        Dim sr As StreamReader

        Dim sText As String

        Try

            Me.Model.TextDataExchange.ImportTabDelim = ","

            ' The whole file is read before the grid is changed, so a read error leaves the grid
            ' unchanged.
            sr = New StreamReader(sFileName)
            sText = sr.ReadToEnd()
            sr.Close()

            Me.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

            ' The grid is reduced to one cell before pasting at (1, 1), so nothing from earlier
            ' content outside the pasted block remains.
            Me.Model.RowCount = 1
            Me.Model.ColCount = 1

            'Paste from top-left corner of grid
            Me.Model.TextDataExchange.PasteTextFromBuffer(sText, GridRangeInfo.Cell(1, 1), 0)

            Me.EndUpdate(True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
#End Region
#End Region

#Region " Métodos de eventos del WinDataGrid"
    ''' <summary>
    ''' Maneja el evento de cuando se toca la tecla Suprimir para borrar una fila en el Grid
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    ''' <param name="sender">Objeto que inicia el evento</param>
    ''' <param name="e">Parámetros del evento</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub WinDataGrid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            'Si se toca la tecla SUPR o DEL, se borran las filas seleccionadas de la grilla.
            If e.KeyValue = 46 Then
                DeleteSelectedRows()
                e.Handled = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub WinDataGrid_RowsDeleting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles MyBase.RowsDeleting
        Dim oDeletedRows As New System.Collections.ArrayList
        Dim iCounter As Integer
        Dim dRowToDelete As DataRow
        Try
            ' The range is inclusive and uses grid row indexes, with the header at 0. It is taken
            ' before the rows are removed. For example, From 3 To 5 reports 3, 4 and 5.
            For iCounter = e.From To e.To
                oDeletedRows.Add(iCounter)
            Next

            RaiseEvent DeletedRows(Me, oDeletedRows)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Maneja el evento de que se presiona una tecla vinculada a una acción en el grid
    ''' </summary>
    ''' <remarks>Se utiliza para obtener el row set en el recursive grid control</remarks>
    ''' <param name="sender">objeto que envia el evento</param>
    ''' <param name="e">Argumentos del evento</param>
    ''' -----------------------------------------------------------------------------
    Private Sub OnQueryFilterString(ByVal sender As Object, ByVal e As WinGridQueryFilterStringEventArgs)
        Try
            RaiseEvent QueryFilterString(sender, e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region " Métodos de eventos del Syncfusion Grid "

    ''' <summary>
    ''' In hand cursor mode, a click on a data row raises RowClick with a new row built from the
    ''' bound table's schema. That row is never added to the table.
    ''' </summary>
    Protected Overrides Sub OnCellClick(ByVal e As GridCellClickEventArgs)
        Dim dRowToRebound As DataRow
        Dim iCounterColumns As Integer

        Try
            'La fila cero no es una fila de datos, en general es el nombre de la columna
            If e.RowIndex > 0 Then
                If TypeOf Me.DataSource Is DataTable Then m_dTableSource = CType(Me.DataSource, DataTable).DefaultView
                'Se dispara el evento rowclick solo si se permite el comportamiento del cursor "mano"
                If m_bShowHandCursor AndAlso m_dTableSource IsNot Nothing Then
                    dRowToRebound = m_dTableSource.Table.NewRow
                    ' Table column n is read from grid column n + 1 because grid column 0 is the
                    ' row header.
                    For iCounterColumns = 0 To m_dTableSource.Table.Columns.Count - 1
                        'las columnas se recorren a partir de la cero y no de la uno porque se declaró (m_dTableSource.Table)
                        'y no la tabla del grid (this.Binder.DataTable), a la que se le da formato del resultset original para el langauge de Syncfusion.
                        dRowToRebound(iCounterColumns) = Me(e.RowIndex, iCounterColumns + 1).CellValue
                    Next
                    'Dispara el evento para informara que se cliceó una fila del grid, se le pasa una fila de tipo dataRow
                    RaiseEvent RowClick(Me, dRowToRebound)
                End If
            End If
            ' The base click runs after RowClick, so handlers see the grid as it was before the
            ' base processing.
            MyBase.OnCellClick(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Protected Overrides Sub OnCurrentCellDeactivated(ByVal e As GridCurrentCellDeactivatedEventArgs)
        Try
            'Dispara el evento cuando una celda modificada cambia el foco (hace click en otra celda con el puntero del mouse o escape)
            raiseevent CellRightValue(me,e.rowindex,e.ColIndex,me(e.RowIndex,e.ColIndex).CellValue)
            MyBase.OnCurrentCellDeactivated(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Protected Overrides Sub OnCurrentCellDeactivateFailed(ByVal e As System.EventArgs)
        Try
            ' The error is shown and cleared before the base runs, so the base sees no pending
            ' exception.
            CleanCurrentCellException()
            MyBase.OnCurrentCellDeactivateFailed(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Protected Overrides Sub OnCurrentCellMoveFailed(ByVal e As GridCurrentCellMoveFailedEventArgs)
        Try
            CleanCurrentCellException()
            MyBase.OnCurrentCellMoveFailed(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Protected Overrides Sub OnCurrentCellConfirmChangesFailed(ByVal e As System.EventArgs)
        Try
            CleanCurrentCellException()
            MyBase.OnCurrentCellConfirmChangesFailed(e)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Protected Overrides Sub OnCurrentCellActivateFailed(ByVal e As GridCurrentCellActivateFailedEventArgs)
        Try
            CleanCurrentCellException()
            MyBase.OnCurrentCellActivateFailed(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Protected Overrides Sub OnValidated(ByVal e As System.EventArgs)
        Try
            'Dispara el evento cuando una celda modificada cambia el foco (hace click en otra celda con el puntero del mouse o escape)
            RaiseEvent cellRightValue(Me, Me.CurrentCell.RowIndex, Me.CurrentCell.ColIndex, Me(Me.CurrentCell.RowIndex, Me.CurrentCell.ColIndex).CellValue)
            MyBase.OnValidated(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Protected Overrides Sub OnValidateFailed(ByVal e As GridValidateFailedEventArgs)
        Try
            CleanCurrentCellException()
            MyBase.OnValidateFailed(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Analiza e informa al usuario el tipo de error detectado en la celda activa que produjo una excepción
    ''' </summary>
    ''' <remarks></remarks>
    ''' <seealso cref="Syncfusion.Windows.Forms.Grid.GridBoundColumn"/>
    ''' -----------------------------------------------------------------------------
    Private Sub CleanCurrentCellException()
        Dim sMappingName As String

        Try
            'Analizamos las causales para la excepción que determinó una falla en la validación de datos ingresados a una celda/fila del grid
            If Not Me.CurrentCell.Exception Is Nothing Then
                If GetType(System.Data.NoNullAllowedException).IsInstanceOfType(Me.CurrentCell.Exception) Then 'El campo no puede ser nulo
                    'Obtenemos el nombre de la columna que incumplió la regla de nulidad validaba según la bandera de Datatable.columns.Caption (RN)
                    sMappingName = Me.CurrentCell.Exception.Message.Split("'"c)(1)
                    'Doblemente localizado (resource) porque los nombres de columnas también fueron localizados en la grilla
                    WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(KEY_NULL_ERROR_MSG) & Generic.Resources.ResourcesPool.GetString(m_sResourceColumnTextKeyPrefix & sMappingName))
                    RaiseEvent NullNotAllowed(Me, CurrentCell.RowIndex)
                ElseIf GetType(System.FormatException).IsInstanceOfType(Me.CurrentCell.Exception) OrElse _
                        (GetType(System.Exception).IsInstanceOfType(Me.CurrentCell.Exception) AndAlso GetType(System.FormatException).IsInstanceOfType(Me.CurrentCell.Exception.InnerException)) Then  'el usuario ingresó un tipo de dato erróneo para su definición en el mapping del dataset asociado al grid
                    WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(KEY_FORMAT_ERROR_MSG))
                    RaiseEvent CellWrongValue(Me, CurrentCell.RowIndex, CurrentCell.ColIndex, Me.Item(CurrentCell.RowIndex, CurrentCell.ColIndex).Text)
                Else
                    WinMsgForm.ShowError(Me.CurrentCell.Exception.Message)
                End If
                'Reseteamos la excepción para permitir que se puedan seguir editando otras celdas sin que se autovalide el valor de ésta, previo al foco de la que produjo la error
                Me.CurrentCell.ResetError()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Define la visualización de los botones y el color de fondo de las celdas según el modo de la grilla
    ''' </summary>
    ''' <param name="e"> Devuelve el parámetro de un estilo en la celda en el Syncfusion Grid</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            'Definir grilla no editable
            If Not EnableEdit Then
                ' Cell buttons follow EnableEdit, but Consult mode always hides them.
                e.Style.ShowButtons = GridShowButtons.Hide
            Else
                e.Style.ShowButtons = GridShowButtons.Show
            End If

            If m_iDisplayMode = DisplayModes.View Then
                'Asignación de color fila por medio, modo consulta (para lograr un lookup table listado)
                e.Style.ShowButtons = GridShowButtons.Hide

                If e.ColIndex > 0 Then
                    ' In Consult mode, even data rows get a faint tint and odd rows and the header
                    ' get white, giving alternating stripes. Column 0 keeps its own style. For
                    ' example, rows 2, 4 and 6 are tinted.
                    If (e.RowIndex Mod 2 = 0) And e.RowIndex > 0 Then

                        e.Style.BackColor = Color.FromArgb(252, 253, 254)

                    Else

                        e.Style.BackColor = Color.White

                    End If
                End If
            End If
            MyBase.OnPrepareViewStyleInfo(e)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' En connector la grilla reacomoda a un User Control padre suyo cuando tiene muchas columnas, 
    ''' generando una barra de scroll vertical a la derecha que no funciona bien en esta aplicación
    ''' cuando se está en modo consulta. Con esta bandera se oculta la barra de scroll vertical en el 
    ''' Syncfusion Grid. (Mejora 7216)
    ''' </summary>
    ''' <param name="e">Parámetros del evento</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        Try
            MyBase.OnVisibleChanged(e)
            If Me.Visible Then
                ' Scrollbars are turned off at once when the grid is shown, and a background
                ' thread switches them back to Automatic 150 ms later.
                Me.VScroll = False
                Me.HScroll = False
                Me.UpdateScrollBars()

                Dim oThread As New System.Threading.Thread(AddressOf Me.ThreadShowScrollBars)
                ' The background flag keeps this thread from holding the process open at exit.
                oThread.IsBackground = True
                oThread.Start()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ThreadShowScrollBars()
        Try
            System.Threading.Thread.Sleep(150)

            ' Once the grid has its window the scroll bars are changed on the grid's own thread;
            ' before that no thread owns it and they are changed here.
            Dim oMostrar As New MethodInvoker(Sub()
                                                  If Me.IsDisposed = False Then
                                                      Me.VScrollBehavior = GridScrollbarMode.Automatic
                                                      Me.HScrollBehavior = GridScrollbarMode.Automatic
                                                      Me.UpdateScrollBars()
                                                  End If
                                              End Sub)
            If Me.IsHandleCreated Then
                Me.BeginInvoke(oMostrar)
            Else
                oMostrar()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

End Class

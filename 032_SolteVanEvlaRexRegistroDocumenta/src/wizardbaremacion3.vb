' Builds a wizard step that lists earlier budget documents from the technical-data DataSet and
' lets the user tick the ones to be modified. SetUserChoice stores the DataSet and baremacion type
' from the shared Hashtable, builds a row filter from the earlier-phases table, binds the filtered
' view to the grid and sets Finish from what is already ticked. Moving into the selection column
' rebuilds the list of ticked document ids and sets Finish again. GetUserChoice writes that list
' and the summed mc values back into the Hashtable. Private helpers log unexpected errors and
' rethrow LogSavedException, so the public method that called them shows a single error message.
Imports Gui.Forms
Imports Gui
Imports Generic.UtilityForms
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log

''' <summary>
''' Implements IWizardable, so the wizard host drives it through SetUserChoice and GetUserChoice,
''' and the panel drives the host's buttons by raising the enable and disable events.
''' </summary>
Public Class wizardbaremacion3
    Inherits WinUserControl
    Implements IWizardable, IResourceKeys

#Region "Declaraciones"
    ''' <summary>
    ''' DataSet handed over under the "DATOSTECNICOS" key. It must hold the
    ''' Baremacion_Fases_Anteriores and Baremacion_Documentos_Presupuestos_Anteriores tables read
    ''' below.
    ''' </summary>
    Private m_dSetDatosTecnicos As DataSet
    Private m_dViewFasesBasicas As DataView
    ''' <summary>
    ''' Filtered view over the earlier budget documents table. The grid binds to it, and both the
    ''' selection list and the mc sum read it, so RellenarGridPresupuestosAnteriores must create it
    ''' before either of them runs.
    ''' </summary>
    Private m_dViewDocumentosBasicos As DataView
    ''' <summary>
    ''' Ids of the ticked documents. It is replaced by a new list on each check and handed to the
    ''' wizard under "DOCUMENTO_MODIFICAR".
    ''' </summary>
    Private m_iArraylistDocumentos As ArrayList
    ''' <summary>
    ''' Document ids already written into the filter, kept only so that the same id is not added
    ''' twice.
    ''' </summary>
    Private m_iArraylistDocumentosBasicos As ArrayList
    ''' <summary>
    ''' RowFilter expression for the view. When it is empty, nothing is filtered and every row of
    ''' the documents table is shown.
    ''' </summary>
    Private m_sFiltroDocumentosBasicos As String
    ' operativa baremacion
    Private m_iTipoBaremacion As Integer
    ' constantes de baremacion
    Const BAREMACION_DOCUMENTOS_PRESUPUESTOS_ANTERIORES As String = "Baremacion_Documentos_Presupuestos_Anteriores"
    Const BAREMACION_FASES_ANTERIORES As String = "Baremacion_Fases_Anteriores"
    Const FASE_EDIFICACION As String = "Fase_Edificacion"
    Const ID_DOCUMENTO As String = "Id_Documento"
    Const TIPOS_FASES As String = "Tipos_Fases_Edificacion"
    Const NOMBRE As String = "Nombre"
    Const ID_FASE As String = "Id_Fase"
    Const NOMBRE_CORTO As String = "Nombre_Corto"
    ''' <summary>
    ''' Phase ids compared with the Id_Fase column of the earlier-phases table when the baremacion
    ''' type is 2.
    ''' </summary>
    Const ID_FASE_BASICO As String = "3"
    Const ID_FASE_EJECUCION As String = "4"


#End Region
    ' Grid de documentos anteriores
    Const FORMATO_GRID_CELDA_MONETARIA_EDICION = "#,##0.00"

#Region "Eventos"
    Public Event LaunchMDIAccion() Implements IWizardable.LaunchMDIAccion
    Public Event CancelWizard As IWizardable.CancelWizardEventHandler Implements IWizardable.CancelWizard
#End Region

#Region "Constructores"
    ''' <summary>
    ''' Resource keys are assigned after InitializeComponent because the labels they target are
    ''' created there.
    ''' </summary>
    Public Sub New()
        'Llamada necesaria para el diseñador.
        InitializeComponent()
        ' asignamos recursos a los objetos
        SetResourceKeys()
    End Sub
#End Region

#Region "Componentes"

#End Region

#Region "Métodos - Interfaz iResourceKeys"

    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            Me.ResourceKeyForText = "TextDatosTecnicosEdificacion"

            Me.labelDocumentoCodigo.ResourceKeyForText = "TextDocumento"
            Me.labelDocumentosModificar.ResourceKeyForText = "TextBaremacionSuperficiesDocumentosAnteriores"
        Catch ex As LogSavedException
            ' A LogSavedException means the error was already logged, so only its message is
            ' shown. Any other exception is first written to the remote log and then reported with
            ' the default error.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Métodos - Interfaz iEditable"

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        MyBase.ChangeLanguage(oMultiLanguage)
    End Sub

#End Region

#Region "Métodos - Interfaz iDisplayable"

    ''' <summary>
    ''' Cambiar visibilidad del formulario.
    ''' </summary>
    ''' <param name="bVisible">Visiblidad</param>
    ''' <remarks></remarks>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements IWizardable.ChangeVisibility
        Try
            If bVisible Then
                Me.Show()
            Else
                Me.Hide()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

#End Region

#Region "Métodos - Interfaz iWizardable"

    ''' <summary>
    ''' Devuelve el siguiente panel a cargar en el wizard.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNextPanel(ByVal hChoices As Hashtable) As Integer Implements IWizardable.GetNextPanel
        Try

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Try
            ' The back button always leads to panel 1 of the wizard.
            Return 1
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el nombre del panel para el botón atrás.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetName() As String Implements IWizardable.GetName
        Try
            ' The name offered for this panel on the back button comes from the TextVacio
            ' resource.
            Return ResourcesPool.GetString("TextVacio")
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function ComprobarDatos() As Boolean Implements IWizardable.ComprobarDatos
        Try

            ' No checks are made here, so this step reports its data as valid whenever it is
            ' asked.
            Return True
        Catch ex As LogSavedException
            ' This method rethrows instead of showing a message, which leaves the error display to
            ' the wizard code that called it.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function GetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.GetUserChoice
        Try
            ' devolvemos los documentos seleccionados
            CompruebaDocumentosSeleccionados()
            ' CompruebaDocumentosSeleccionados has just rebuilt the list from the view, so it
            ' reflects the current ticks. The field is replaced by a new ArrayList on each
            ' rebuild, so later ticks do not change the object stored here.
            hChoices.Item("DOCUMENTO_MODIFICAR") = m_iArraylistDocumentos
            ' Stored as a Double, and 0 when nothing is ticked.
            hChoices.Item("SUMA_MC") = DameSumaMcDocumentosSeleccionados()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function SetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.SetUserChoice
        Try
            ' A missing DATOSTECNICOS key leaves the DataSet as Nothing. The table lookups further
            ' down then fail, and the handlers at the end log and show that error.
            m_dSetDatosTecnicos = CType(hChoices.Item("DATOSTECNICOS"), DataSet)
            ' A missing TIPO_BAREMACION key converts to 0. That matches no case in
            ' CreaFiltroDocumentosFase, so the grid shows every document.
            m_iTipoBaremacion = CType(hChoices.Item("TIPO_BAREMACION"), Integer)

            ' Cargamos codigo de expediente
            If hChoices.ContainsKey("DATOSTECNICOSEXPEDIENTECODIGO") Then
                Me.textboxDocumentoCodigo.Text = hChoices.Item("DATOSTECNICOSEXPEDIENTECODIGO")
            End If

            'Cargamos el codigo en modo readonly
            Me.ModoEdicion()
            ' rellenamos grid de presupuestos anteriores
            Me.CreaFiltroDocumentosFase()
            ' Runs after CreaFiltroDocumentosFase because it applies m_sFiltroDocumentosBasicos
            ' when it creates the view. It runs before CompruebaDocumentosSeleccionados, which
            ' reads that view.
            Me.RellenarGridPresupuestosAnteriores()
            ' inicialmente no hemos seleccionado documentos
            CompruebaDocumentosSeleccionados()
            ' Ticks already stored in the data count, so Finish can be enabled as soon as the
            ' panel is loaded.
            If (m_iArraylistDocumentos.Count > 0) Then
                RaiseEvent EnableFinish()
            Else
                RaiseEvent DisableFinish()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Event DisableNext() Implements IWizardable.DisableNext
    Public Event DisablePrevious() Implements IWizardable.DisablePrevious
    Public Event EnableNext() Implements IWizardable.EnableNext
    Public Event EnablePrevious() Implements IWizardable.EnablePrevious
    Public Event DisableFinish() Implements IWizardable.DisableFinish
    Public Event EnableFinish() Implements IWizardable.EnableFinish
    Public Event GoToPanel(ByVal iPanel As Integer) Implements IWizardable.GoToPanel

#End Region

#Region "Rutinas relacionadas con el uso del Wizard"

    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
            ' Showing the panel enables Back, keeps Next off and turns Finish off until a ticked
            ' document is found. Hiding the panel turns all three off.
            If (Me.Visible) Then
                RaiseEvent EnablePrevious()
                RaiseEvent DisableNext()
                ' desactivamos finalizar porque aun no hay ningun items seleccionado
                RaiseEvent DisableFinish()
            Else
                RaiseEvent DisablePrevious()
                RaiseEvent DisableNext()
                RaiseEvent DisableFinish()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ' columnas de grid de fases anteriores
    Private Enum iColumnasFasesAnteriores
        ''' <summary>
        ''' Positions of the columns in the Baremacion_Fases_Anteriores table. Only id_documento and
        ''' id_Fase are read, by CreaFiltroDocumentosFase.
        ''' </summary>
        id_expediente = 0
        id_documento = 1
        id_Fase = 2
        id_Grupo = 3
        instalacion = 4
        porcen = 5
        c = 6
        honorarios = 7
        seleccion = 8
    End Enum
    ' columnas de documentos presupuestos anteriores
    Private Enum iColumnasDocumentosPresupuestosAnteriores
        ''' <summary>
        ''' Positions of the columns in the Baremacion_Documentos_Presupuestos_Anteriores table,
        ''' numbered from 0 up to seleccion = 17. Rows are read by these indexes, so their order
        ''' must match the order of the table's columns.
        ''' </summary>
        id_expediente = 0
        Expediente_codigo
        id_documento
        fecha_entrada
        fecha_visado
        id_tipo_baremacion
        mc_positivo
        mc_negativo
        mc_aplicacion
        id_modulo
        Modulo
        ca
        ca_anual
        PMb
        Pmb_Entrada
        Pmb_Aplicacion
        C
        seleccion
    End Enum
    ' anchura de columnas de grid de documentos presupuestos anteriores
    Private Enum iColumnasDocumentosPresupuestosAnterioresWidth
        ''' <summary>
        ''' Widths passed to SetColWidth for the grid columns that stay visible.
        ''' </summary>
        Expediente_Codigo = 80
        id_documento = 40
        mc_positivo = 80
        mc_negativo = 80
        Pmb = 100
        Pem = 100
        Seleccion = 20
    End Enum
#Region "Actualizar la pantalla"


#End Region

#Region "Rutinas privadas"

    Private Sub RellenarGridPresupuestosAnteriores()
        Try
            With Me.GridPresupuestosAnteriores

                .ChangeDisplayMode(DisplayModes.Edit)
                ' The view is created again on each call, so any filter or sort set on the
                ' previous view is dropped.
                m_dViewDocumentosBasicos = New DataView(m_dSetDatosTecnicos.Tables.Item(BAREMACION_DOCUMENTOS_PRESUPUESTOS_ANTERIORES))
                ' With baremacion type 2, this is an OR chain of document ids, for example
                ' "Id_Documento=7 OR Id_Documento=9 OR Id_Documento=0". With an empty string, all
                ' rows are kept.
                m_dViewDocumentosBasicos.RowFilter = m_sFiltroDocumentosBasicos
                ' Rows cannot be added or removed. Editing stays on so that the selection checkbox
                ' can be ticked.
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False
                .Bind(m_dViewDocumentosBasicos)

                .ChangeDisplayMode(DisplayModes.Edit)
                ' Cell types, clickability and formats are set by data column index, using the
                ' enum positions.
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.id_expediente, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.id_documento, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.mc_positivo, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.mc_negativo, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.PMb, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.seleccion, WinDataGrid.CellTypes.CheckBox)

                ' Only the selection column is clickable and writable. The value columns shown
                ' beside it cannot be clicked.
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.id_expediente).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.id_documento).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.mc_positivo).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.mc_negativo).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.PMb).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.seleccion).StyleInfo.Clickable = True
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.seleccion).StyleInfo.ReadOnly = False
                ' The two mc columns and PMb are shown with two decimals and digit grouping, so
                ' 1234.5 shows as 1,234.50 under a culture that groups with commas.
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.PMb).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.mc_positivo).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.mc_negativo).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION

                ' Hides grid columns 1 up to the column count, then shows six of them again. Grid
                ' column numbers run one above the enum index, hence each + 1; for example,
                ' seleccion = 17 is grid column 18.
                .SetColHidden(1, .Binder.InternalColumns.Count, True)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.Expediente_codigo + 1, iColumnasDocumentosPresupuestosAnteriores.Expediente_codigo + 1, False)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.id_documento + 1, iColumnasDocumentosPresupuestosAnteriores.id_documento + 1, False)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.mc_positivo + 1, iColumnasDocumentosPresupuestosAnteriores.mc_positivo + 1, False)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.mc_negativo + 1, iColumnasDocumentosPresupuestosAnteriores.mc_negativo + 1, False)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.PMb + 1, iColumnasDocumentosPresupuestosAnteriores.PMb + 1, False)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.seleccion + 1, iColumnasDocumentosPresupuestosAnteriores.seleccion + 1, False)

                ' Widths use the same one-column offset as the hiding calls above.
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.Expediente_codigo + 1, iColumnasDocumentosPresupuestosAnteriores.Expediente_codigo + 1, iColumnasDocumentosPresupuestosAnterioresWidth.Expediente_Codigo)
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.id_documento + 1, iColumnasDocumentosPresupuestosAnteriores.id_documento + 1, iColumnasDocumentosPresupuestosAnterioresWidth.id_documento)
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.mc_positivo + 1, iColumnasDocumentosPresupuestosAnteriores.mc_positivo + 1, iColumnasDocumentosPresupuestosAnterioresWidth.mc_positivo)
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.mc_negativo + 1, iColumnasDocumentosPresupuestosAnteriores.mc_negativo + 1, iColumnasDocumentosPresupuestosAnterioresWidth.mc_negativo)
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.PMb + 1, iColumnasDocumentosPresupuestosAnteriores.PMb + 1, iColumnasDocumentosPresupuestosAnterioresWidth.Pmb)
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.seleccion + 1, iColumnasDocumentosPresupuestosAnteriores.seleccion + 1, iColumnasDocumentosPresupuestosAnterioresWidth.Seleccion)

                .BorderStyle = BorderStyle.FixedSingle
                .ShowHandCursor = False
                .ChangeLanguage(ResourcesPool.Manager)

            End With
        Catch ex As LogSavedException
            ' Private helpers rethrow instead of showing a message, so SetUserChoice or
            ' GetUserChoice shows one error for the whole operation.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the selected-id list from the filtered view, not the whole table. A ticked row
    ''' outside the filter does not count.
    ''' </summary>
    Private Sub CompruebaDocumentosSeleccionados()
        Try
            Dim j As Integer
            ' A new list on every call, so ids that have been unticked since the last check drop
            ' out.
            m_iArraylistDocumentos = New ArrayList
            With m_dViewDocumentosBasicos.ToTable()
                For j = 0 To .Rows.Count - 1
                    'comprobamos que no es nulo
                    If Not IsDBNull(.Rows(j).Item(iColumnasDocumentosPresupuestosAnteriores.seleccion)) Then
                        If .Rows(j).Item(iColumnasDocumentosPresupuestosAnteriores.seleccion) = 1 Then
                            ' comprobamos que no esta repetido
                            If Not (m_iArraylistDocumentos.Contains(.Rows(j).Item(iColumnasDocumentosPresupuestosAnteriores.id_documento))) Then
                                m_iArraylistDocumentos.Add(.Rows(j).Item(iColumnasDocumentosPresupuestosAnteriores.id_documento))
                            End If
                        End If
                    End If
                Next
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub CreaFiltroDocumentosFase()
        Try
            Dim j As Integer
            ' The filter and the guard list both start empty on every call, so calling this again
            ' rebuilds them from scratch.
            m_sFiltroDocumentosBasicos = ""
            m_iArraylistDocumentosBasicos = New ArrayList
            With m_dSetDatosTecnicos.Tables.Item(BAREMACION_FASES_ANTERIORES)
                ' damos valor a filtro en funcion del tipo de baremacion escogida
                Select Case m_iTipoBaremacion
                    Case 2
                        ' hemos de obtener las fases de basico y de ejecucion
                        For j = 0 To .Rows.Count - 1
                            ' Keeps rows whose phase is not null and equals 3 or 4. The AndAlso
                            ' stops the comparisons from running on a DBNull phase.
                            If CBool(Not IsDBNull(.Rows(j).Item(iColumnasFasesAnteriores.id_Fase)) AndAlso ((.Rows(j).Item(iColumnasFasesAnteriores.id_Fase) = ID_FASE_BASICO) Or (.Rows(j).Item(iColumnasFasesAnteriores.id_Fase) = ID_FASE_EJECUCION))) Then
                                If Not (m_iArraylistDocumentosBasicos.Contains(.Rows(j).Item(iColumnasFasesAnteriores.id_documento))) Then
                                    m_iArraylistDocumentosBasicos.Add(.Rows(j).Item(iColumnasFasesAnteriores.id_documento))
                                    ' Example: the rows (document 7, phase 3), (document 7, phase
                                    ' 4), (document 9, phase 4) and (document 12, phase 1) leave
                                    ' "Id_Documento=7 OR Id_Documento=9 OR " here.
                                    m_sFiltroDocumentosBasicos += "Id_Documento=" & .Rows(j).Item(iColumnasFasesAnteriores.id_documento) & " OR "
                                End If
                            End If
                        Next
                End Select

                If m_sFiltroDocumentosBasicos <> "" Then
                    ' Closes the trailing OR, so the example ends as "... Id_Documento=9 OR
                    ' Id_Documento=0". If type 2 finds no matching row, the filter stays empty and
                    ' every document is shown.
                    m_sFiltroDocumentosBasicos += "Id_Documento=" & "0"
                End If
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

    ''' <summary>
    ''' Adds mc_positivo and mc_negativo of every ticked row in the filtered view. Unlike the id list,
    ''' repeated document ids are not collapsed, so each ticked row adds its values.
    ''' </summary>
    Private Function DameSumaMcDocumentosSeleccionados() As Double
        Dim i As Integer
        Dim iSumaMc As Double
        Try
            With m_dViewDocumentosBasicos.ToTable()
                For i = 0 To .Rows.Count - 1
                    'comprobamos que no es nulo
                    If Not IsDBNull(.Rows(i).Item(iColumnasDocumentosPresupuestosAnteriores.seleccion)) Then
                        If .Rows(i).Item(iColumnasDocumentosPresupuestosAnteriores.seleccion) = 1 Then
                            ' sumamos la mc
                            iSumaMc = iSumaMc + CDbl(IsNull(.Rows(i).Item(iColumnasDocumentosPresupuestosAnteriores.mc_positivo), CStr(0))) + CDbl(IsNull(.Rows(i).Item(iColumnasDocumentosPresupuestosAnteriores.mc_negativo), CStr(0)))

                        End If
                    End If
                Next

            End With
            ' Returns 0 when no row of the view is ticked.
            Return iSumaMc
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Sub GridDocumentosPresupuestosAnteriores_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPresupuestosAnteriores.CurrentCellChanged
        Try
            Dim currCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = Me.GridPresupuestosAnteriores.CurrentCell
            ' Only a move of the current cell into the selection column, grid column 18, rebuilds
            ' the list. Other moves reuse the last list, and Finish is then set from the list's
            ' size.
            If currCell.ColIndex = iColumnasDocumentosPresupuestosAnteriores.seleccion + 1 Then
                CompruebaDocumentosSeleccionados()
            End If
            If (m_iArraylistDocumentos.Count > 0) Then
                RaiseEvent EnableFinish()
            Else
                RaiseEvent DisableFinish()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Switches only the code textbox to View mode, which keeps the code read-only. Layout is
    ''' suspended around the change.
    ''' </summary>
    Private Sub ModoEdicion()
        Try
            Me.SuspendLayout()
            Me.textboxDocumentoCodigo.ChangeDisplayMode(DisplayModes.View)
            Me.ResumeLayout()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the whole control to View mode, not just the code textbox.
    ''' </summary>
    Private Sub ModoConsulta()
        Try
            Me.SuspendLayout()
            Me.ChangeDisplayMode(DisplayModes.View)
            Me.ResumeLayout()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the object converted to String, or ValorSiEsNulo when the object is DBNull.
    ''' DameSumaMcDocumentosSeleccionados passes "0", so null amounts become 0 after CDbl.
    ''' </summary>
    Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As String
        Try
            If Not IsDBNull(objeto) Then
                Return objeto
            Else
                Return ValorSiEsNulo
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

#End Region

End Class

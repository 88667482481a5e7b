' A wizard step that lets the user search architects and pick result rows, then hands the pick to
' later steps through a shared Hashtable. The host calls SetUserChoice first, which reads the
' architect table held so far under "DATOS_ARQUITECTOS". On each results page, rows whose id is
' already in that table are hidden. Picking rows stores them and turns Next on or off through
' events, and GetUserChoice writes the stored list under "ARQUITECTO_SELECCIONADO". Showing the
' control disables all three navigation buttons until a pick enables Next, and hiding it enables
' them again.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Windows.Forms
Imports Generic
Imports Generic.Resources
Imports Generic.UtilityForms
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Arquitectos
Imports Gui.Forms
Imports Gui.FormsC
''' <summary>
''' Wizard page driven by a host through IWizardable: the host reads navigation indexes from it and
''' listens to its button events.
''' </summary>
Public Class wizardColegiadoESS2
    Inherits WinUserControl
    Implements IWizardable, Generic.Resources.IResourceKeys 'Implementa 2 interfaces

    ''' <summary>
    ''' Rows last reported by the search control's SelectedRow event; it stays Nothing until the
    ''' user picks something.
    ''' </summary>
    Private m_oArrayListFilasSelecionadas As ArrayList
    ''' <summary>
    ''' Architect table received from earlier steps, used only to hide results already present;
    ''' Nothing when the key was absent.
    ''' </summary>
    Private m_dTableColegiados As DataTable

#Region "IWizardable"
    ''' <summary>
    ''' The Enable/Disable events ask the host wizard to change its navigation buttons; this class
    ''' raises them on visibility changes and on selection.
    ''' </summary>
    Public Event DisableFinish() Implements IWizardable.DisableFinish
    Public Event DisableNext() Implements IWizardable.DisableNext
    Public Event DisablePrevious() Implements IWizardable.DisablePrevious
    Public Event EnableFinish() Implements IWizardable.EnableFinish
    Public Event EnableNext() Implements IWizardable.EnableNext
    Public Event EnablePrevious() Implements IWizardable.EnablePrevious
    Public Event GoToPanel(ByVal iPanel As Integer) Implements IWizardable.GoToPanel

    Public Event CancelWizard() Implements IWizardable.CancelWizard
    Public Event LaunchMDIAccion() Implements IWizardable.LaunchMDIAccion

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The search target is set here, again in SetUserChoice and again on becoming visible, so
        ' the search control always looks for architects.
        controlBusqueda.EntidadABuscar = TiposEntidadesBuscables.Arquitectos

        'Traduce los controles al idioma del usuario
        SetResourceKeys()
        ChangeLanguage(ResourcesPool.Manager)

    End Sub
#End Region

#Region "IResourceKeys Members"
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        labelDescripcionPaso.ResourceKeyForText = "TextSeleccioneColegiado"
    End Sub
#End Region

    ''' <summary>
    ''' Show and Hide raise VisibleChanged, so the button-state logic in UserControl1_VisibleChanged
    ''' runs as a side effect of this call.
    ''' </summary>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) Implements IWizardable.ChangeVisibility
        Try
            If bVisible = True Then

                MyBase.Show()
            Else
                MyBase.Hide()
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)

        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Function
    ''' <returns>Devuelve el nombre de esta opcion</returns>
    Public Function GetName() As String Implements IWizardable.GetName
        Try
            ' If the lookup throws, the error is shown and the function falls through, returning
            ' Nothing as the String default.
            Return ResourcesPool.GetString("TextBusquedaColegiados")
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Function
    ''' <summary>
    ''' Devuelve el índice de panel al que se saltará
    ''' cuando se pulse el boton siguiente.
    ''' </summary>
    Public Function GetNextPanel(ByVal hChoices As Hashtable) As Integer Implements IWizardable.GetNextPanel


        Try
            ' The next panel is fixed at 4 whatever hChoices holds; the argument is not read.
            Return 4
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Function
    ''' <summary>
    ''' Devuelve el índice de panel al que se saltará
    ''' cuando se pulse el boton anterior.
    ''' </summary>
    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel

        ' Back always leads to panel 0.
        Try


            'Devuelve el panel anterior
            Return 0


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Function
    ''' <summary>
    ''' Chequea si los datos introducidos son correctos
    ''' </summary>
    ''' <returns>True si los datos son correctos</returns>
    Public Function ComprobarDatos() As Boolean Implements IWizardable.ComprobarDatos

        ' Always reports the data as valid; unlike the other members, failures are rethrown as
        ' LogSavedException instead of shown, leaving the caller to report them.
        Try
            Return True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Devuelve la selección del usuario en un hashtable
    ''' </summary>
    ''' <param name="hChoices">Hashtable donde se guardan los datos; puede estar
    '''  ya relleno en pasos anteriores</param>
    Public Function GetUserChoice(ByVal hChoices As Hashtable) Implements IWizardable.GetUserChoice
        Try
            ' The stored value overwrites any earlier entry under this key; if no row was ever
            ' selected, Nothing is stored.
            hChoices.Item("ARQUITECTO_SELECCIONADO") = m_oArrayListFilasSelecionadas
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Function
    ''' <remarks>
    ''' Recupera del HashTable los datos rellenados por los paneles anteriores
    ''' que interesan a este panel.
    ''' </remarks>
    Public Function SetUserChoice(ByVal hChoices As Hashtable) Implements IWizardable.SetUserChoice
        Try
            controlBusqueda.EntidadABuscar = TiposEntidadesBuscables.Arquitectos
            ' A missing key yields Nothing, which leaves the page-change filter with nothing to
            ' hide.
            m_dTableColegiados = CType(hChoices.Item("DATOS_ARQUITECTOS"), DataTable)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Function
    ''' <summary>
    ''' Gestiona el comportamiento de los botones cuando
    ''' se hace visible el control.
    ''' </summary>
    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged

        Try
            ' Entering the page blocks every button until a row is picked; leaving re-enables all
            ' three so the following panel starts with them active.
            If Me.Visible = True Then
                RaiseEvent DisablePrevious()
                RaiseEvent DisableNext()
                RaiseEvent DisableFinish()
                controlBusqueda.EntidadABuscar = TiposEntidadesBuscables.Arquitectos
            Else
                RaiseEvent EnablePrevious()
                RaiseEvent EnableNext()
                RaiseEvent EnableFinish()

            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub UcBusquedayResultados1_SelectedRow(ByVal dRows As System.Collections.ArrayList) Handles controlBusqueda.SelectedRow

        ' Stored before the Try, so an empty list also replaces an earlier selection. For example,
        ' 2 rows enable Next and 0 rows disable it; a Nothing list throws at Count and shows the
        ' generic error.
        m_oArrayListFilasSelecionadas = dRows
        Try
            If dRows.Count > 0 Then
                RaiseEvent EnableNext()
            Else
                RaiseEvent DisableNext()
            End If
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub controlBusqueda_CambioDePagina(ByVal dTableActual As System.Data.DataTable) Handles controlBusqueda.CambioDePagina


        Try
            ' BeginUpdate and EndUpdate group all row-visibility changes into one refresh;
            ' EndUpdate(True) repaints once the filtering is done.
            controlBusqueda.gridResultados.Grid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.None)

            Dim iId As Integer
            Dim iFila As Integer
            Dim i As Integer


            'Quitar los filtros de filas
            For iFila = 0 To dTableActual.Rows.Count - 1
                ' Grid rows are offset by one from table rows (table row 0 is grid row 1). All
                ' rows are unhidden first so rows hidden on an earlier page do not stay hidden on
                ' this one.
                controlBusqueda.gridResultados.Grid.Model.HideRows.Item(iFila + 1) = False
            Next

            'Hay que filtrar las filas que ya existen
            For iFila = 0 To dTableActual.Rows.Count - 1
                ' Every row of the current page is compared with every stored architect, comparing
                ' the first column of each as an Integer id.
                If Not m_dTableColegiados Is Nothing AndAlso m_dTableColegiados.Rows.Count > 0 Then
                    For i = 0 To m_dTableColegiados.Rows.Count - 1
                        ' Deleted rows are skipped because their column values cannot be read in
                        ' their current version.
                        If m_dTableColegiados.Rows(i).RowState <> DataRowState.Deleted Then
                            iId = CType(m_dTableColegiados.Rows(i).Item(0), Integer) 'id del colegiado
                            ' For example, if the stored table has ids 7 and 12 and page row 3 has
                            ' id 12, grid row 4 is hidden, so an architect already chosen cannot
                            ' be picked twice.
                            If iId = CType(dTableActual.Rows(iFila).Item(0), Integer) Then
                                'Filtra aquellos ya seleccionados
                                controlBusqueda.gridResultados.Grid.Model.HideRows.Item(iFila + 1) = True
                            End If
                        End If
                    Next
                End If
            Next

            controlBusqueda.gridResultados.Grid.EndUpdate(True)
            ' Reapplies the current language to the search control after the grid refresh.
            controlBusqueda.ChangeLanguage(ResourcesPool.Manager)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class

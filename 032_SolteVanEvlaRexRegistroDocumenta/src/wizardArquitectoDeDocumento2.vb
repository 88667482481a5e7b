' Provides one wizard step in which the user searches architects through the embedded search
' control and picks result rows to carry forward. SetUserChoice receives a table of architects
' already chosen under DATOS_ARQUITECTOS, and each time the search control shows a page, those
' architects are hidden from the results. Selecting rows stores them and enables Next only when
' the selection is not empty. GetUserChoice then writes that list to the shared hashtable under
' ARQUITECTO_SELECCIONADO. Showing the step disables Previous, Next and Finish, and hiding it
' enables all three again.
Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex
Imports System.Data
Imports SolteVan.Recursos
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.DataManager
Imports Generic.WorkFlow
Imports SolteVan.EvlaRex.RegistroDocumental.Arquitectos
Imports SolteVan.EvlaRex.RegistroDocumental.ComponentesUI
Imports Generic.UtilityForms
Imports TXTextControl
Imports System.Runtime.Serialization.Formatters.Soap
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.GestionEconomica.Traspasos
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Avisos

Partial Public Class wizardArquitectoDeDocumento2
    Inherits WinUserControl
    Implements IWizardable
    Implements IResourceKeys

    ''' <summary>
    ''' Only the label's resource key is set here; the constructor calls this before ChangeLanguage.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Me.labelDescripcionPaso.ResourceKeyForText = "TextSeleccioneColegiado"
    End Sub

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        Me.controlBusqueda.EntidadABuscar = TiposEntidadesBuscables.Arquitectos
        ' Keys are assigned before ChangeLanguage, so the label key is already in place when the
        ' language pass runs over the control.
        SetResourceKeys()
        Me.ChangeLanguage(ResourcesPool.Manager)
    End Sub

    ''' <summary>
    ''' Show and Hide change Visible, which raises VisibleChanged, so UserControl1_VisibleChanged
    ''' sets the wizard buttons as a side effect; no value is returned.
    ''' </summary>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements Generic.UtilityForms.IWizardable.ChangeVisibility
        ' As in the other Try blocks here, a LogSavedException is shown with its own message,
        ' while any other exception is first saved to the remote log and then reported with the
        ' default error text.
        Try
            If bVisible Then
                Me.Show()
            Else
                Me.Hide()
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function GetName() As String Implements IWizardable.GetName
        Try
            Return Generic.Resources.ResourcesPool.GetString("TextBusquedaColegiados")
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Next always leads to panel 4, whatever the choices hold; hChoices is not read.
    ''' </summary>
    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements IWizardable.GetNextPanel
        Try
            Return 4
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Previous always leads to panel 0.
    ''' </summary>
    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Try
            Return 0
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Function

#Region " Choice processing "

    ''' <summary>
    ''' Publishes the list last passed by the search control's SelectedRow event, or Nothing if no
    ''' selection has arrived yet, for the panels that follow.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.GetUserChoice
        Try
            hChoices("ARQUITECTO_SELECCIONADO") = Me.m_oArrayListFilasSelecionadas
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Last selection reported by controlBusqueda.SelectedRow; Nothing until that event first
    ''' fires.
    ''' </summary>
    Private m_oArrayListFilasSelecionadas As ArrayList
    ''' <summary>
    ''' Re-targets the search at architects and keeps the DATOS_ARQUITECTOS table for
    ''' CambioDePagina. A missing key makes the Hashtable return Nothing, in which case no result
    ''' rows are hidden.
    ''' </summary>
    Public Function SetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.SetUserChoice
        Try
            Me.controlBusqueda.EntidadABuscar = TiposEntidadesBuscables.Arquitectos
            m_dTableColegiados = hChoices("DATOS_ARQUITECTOS")
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try


    End Function


#End Region

#Region " Panel events "

    Public Event DisableNext() Implements Generic.UtilityForms.IWizardable.DisableNext
    Public Event GoToPanel(ByVal nPanel As Integer) Implements Generic.UtilityForms.IWizardable.GoToPanel
    ' Steps of this wizard neither cancel it nor launch an action, and check nothing before Next.
    Public Event CancelWizard() Implements Generic.UtilityForms.IWizardable.CancelWizard
    Public Event LaunchMDIAccion() Implements Generic.UtilityForms.IWizardable.LaunchMDIAccion
    Public Function ComprobarDatos() As Boolean Implements Generic.UtilityForms.IWizardable.ComprobarDatos
        Return True
    End Function
    Public Event EnableFinish() Implements Generic.UtilityForms.IWizardable.EnableFinish
    Public Event DisableFinish() Implements Generic.UtilityForms.IWizardable.DisableFinish
    ''' <summary>
    ''' Entering the step locks all three buttons until a selection is made, and leaving it
    ''' re-enables them for the panel that comes next; the search entity is set again on every show.
    ''' </summary>
    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try
            If Me.Visible Then
                RaiseEvent DisablePrevious()
                RaiseEvent DisableNext()
                RaiseEvent DisableFinish()
                Me.controlBusqueda.EntidadABuscar = TiposEntidadesBuscables.Arquitectos
            Else
                RaiseEvent EnablePrevious()
                RaiseEvent EnableNext()
                RaiseEvent EnableFinish()
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " Implements IMultiLanguage "

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " Implements IWizardable"

    Public Event EnableNext() Implements Generic.UtilityForms.IWizardable.EnableNext
    Public Event DisablePrevious() Implements Generic.UtilityForms.IWizardable.DisablePrevious
    Public Event EnablePrevious() Implements Generic.UtilityForms.IWizardable.EnablePrevious

#End Region

    ''' <summary>
    ''' The list is stored before the count check, and Next follows its size: two rows enable Next,
    ''' while an empty list disables it and leaves the step unable to advance.
    ''' </summary>
    Private Sub UcBusquedayResultados1_SelectedRow(ByVal dRows As System.Collections.ArrayList) Handles controlBusqueda.SelectedRow
        m_oArrayListFilasSelecionadas = dRows
        Try
            If dRows.Count > 0 Then
                RaiseEvent EnableNext()
            Else
                RaiseEvent DisableNext()
            End If

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Architects passed in by SetUserChoice; result rows whose Id_Colegiado_Actual appears here
    ''' are hidden on every page.
    ''' </summary>
    Private m_dTableColegiados As DataTable
    ''' <summary>
    ''' Runs on each page change of the search control, with the page's rows in dTableActual, and
    ''' hides results for architects already present in m_dTableColegiados.
    ''' </summary>
    Private Sub controlBusqueda_CambioDePagina(ByVal dTableActual As DataTable) Handles controlBusqueda.CambioDePagina
        Try
            Dim indice, indiceSel, idColegiadoSel As Integer
            ' BeginUpdate and the matching EndUpdate batch all visibility changes below into a
            ' single redraw of the grid.
            Me.controlBusqueda.gridResultados.Grid.BeginUpdate()
            ' Every row of the new page is unhidden first, so rows hidden on an earlier page do
            ' not stay hidden; table row i maps to grid row i+1 throughout.
            For indice = 0 To dTableActual.Rows.Count - 1
                Me.controlBusqueda.gridResultados.Grid.Model.HideRows.Item(indice + 1) = False
            Next
            ' Each page row is compared with every stored architect, so the work grows with page
            ' rows times stored rows. For example, if page row 2 has Id_Colegiado_Actual 57 and a
            ' stored non-deleted row also has 57, grid row 3 is hidden.
            For indice = 0 To dTableActual.Rows.Count - 1
                If Not Me.m_dTableColegiados Is Nothing Then
                    If Not Me.m_dTableColegiados.Rows.Count = 0 Then
                        For indiceSel = 0 To Me.m_dTableColegiados.Rows.Count - 1
                            ' Deleted rows are skipped because reading a field of a deleted
                            ' DataRow throws; an architect removed from the stored table therefore
                            ' shows again on the next page change.
                            If Not Me.m_dTableColegiados.Rows(indiceSel).RowState = DataRowState.Deleted Then
                                idColegiadoSel = Me.m_dTableColegiados.Rows(indiceSel).Item("Id_Colegiado_Actual")
                                If idColegiadoSel = CInt(dTableActual.Rows(indice).Item("Id_Colegiado_Actual")) Then
                                    Me.controlBusqueda.gridResultados.Grid.Model.HideRows.Item(indice + 1) = True
                                End If
                            End If
                        Next
                    End If
                End If
            Next
            Me.controlBusqueda.gridResultados.Grid.EndUpdate()
            ' Re-applies the current language to the search control once the page has been
            ' redrawn.
            Me.controlBusqueda.ChangeLanguage(ResourcesPool.Manager)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


End Class

' Shows a wizard panel where the user enters an author's name and picks an author type from a
' combo. The author types are loaded from the client cache in the current language. The
' constructor, and ChangeLanguage, must load dSetTipos before binding the combo, because the
' binding reads that table. Each visibility change, name edit and combo selection runs
' ComprobarCamposObligatorios, which raises EnableFinish or DisableFinish; a visibility change
' also raises DisablePrevious and DisableNext. GetUserChoice copies the trimmed name and the
' chosen type id into the wizard's shared Hashtable. Public members and handlers report errors
' with WinMsgForm, while private helpers log and rethrow LogSavedException so only one message is
' shown.
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Gui.FormsC
Imports Generic.Resources
Imports Generic.UtilityForms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex
Partial Public Class wizardAutorESS
    Inherits Gui.Forms.WinUserControl
    Implements IWizardable
    Implements IResourceKeys

#Region "Atributos"
    'Atributos para linkar con la tabla de tipos de Autores
    Private Const TABLA_TIPOS_AUTORES = "Tipos_Estudios_Seguridad_Salud_Autores"
    ''' <summary>
    ''' After loading, this name is given to the table's first column, so the combo's ValueMember
    ''' and the TIPO_AUTOR choice carry this id.
    ''' </summary>
    Private Const CAMPO_ID_TIPOS_AUTORES = "Id_Tipo_Autor"
    ''' <summary>
    ''' Each load replaces this with a new DataSet holding only the author types table.
    ''' </summary>
    Private dSetTipos As DataSet
#End Region

    Public Event LaunchMDIAccion() Implements IWizardable.LaunchMDIAccion
    Public Event CancelWizard() Implements IWizardable.CancelWizard


    ''' <summary>
    ''' The order matters: the types are loaded, then the label resource keys are set, then the
    ''' combo is bound to the loaded table.
    ''' </summary>
    Public Sub New(ByVal dTableAutores As DataTable)
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        CargarTablasTipos()

        SetResourceKeys()

        ' This must come after CargarTablasTipos, since it reads
        ' dSetTipos.Tables(TABLA_TIPOS_AUTORES).
        EnlazaComboTiposAutores()
    End Sub

#Region "Metodos de interfaces"

    ''' <summary>
    ''' Show and Hide both raise VisibleChanged, so either branch resets the Previous, Next and
    ''' Finish buttons in UserControl1_VisibleChanged.
    ''' </summary>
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
    ''' <summary>
    ''' The next panel is always index 0, whatever is in hChoices; the VisibleChanged handler
    ''' disables Next, so Finish is how this panel moves forward.
    ''' </summary>
    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements IWizardable.GetNextPanel
        Try
            Return 0
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function
    ''' <summary>
    ''' This is the same as GetNextPanel: it returns 0, and Previous is disabled when the panel
    ''' becomes visible.
    ''' </summary>
    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Try
            Return 0
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function
    ''' <summary>
    ''' The panel title is looked up by resource key in the current language.
    ''' </summary>
    Public Function GetName() As String Implements IWizardable.GetName
        Try
            Return ResourcesPool.GetString("Text_Nombre_WAESS")
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function
    ''' <summary>
    ''' This always returns True; the required-field check happens in ComprobarCamposObligatorios,
    ''' which gates the Finish button.
    ''' </summary>
    Public Function ComprobarDatos() As Boolean Implements IWizardable.ComprobarDatos
        Try
            Return True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Both keys are written only when both fields are filled; otherwise any earlier values in
    ''' hChoices stay as they were.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements IWizardable.GetUserChoice
        Try
            'Compruebo que todos los campos obligatorios estan cubiertos
            If Me.ComprobarCamposObligatorios() Then
                hChoices("NOMBRE_AUTOR") = Me.textNombreAutor.Text.Trim()
                ' SelectedValue comes from column 0, which is Id_Tipo_Autor through ValueMember,
                ' so this stores the type id, not the text shown in the combo.
                hChoices("TIPO_AUTOR") = Me.comboTipoAutor.SelectedValue

            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function
    ''' <summary>
    ''' This only refreshes the Finish button from what is on screen now; no fields are filled from
    ''' hChoices.
    ''' </summary>
    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements IWizardable.SetUserChoice
        Try
            Me.ComprobarCamposObligatorios()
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


    ''' <summary>
    ''' This runs on hiding as well as on showing, so the navigation events are raised both times.
    ''' </summary>
    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
        Try
            RaiseEvent DisablePrevious()
            RaiseEvent DisableNext()
            Me.ComprobarCamposObligatorios()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Typing the name or choosing the author type checks the required fields again, so Finish
    ''' follows what is on screen.
    ''' </summary>
    Private Sub CamposObligatorios_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles textNombreAutor.TextChanged, comboTipoAutor.SelectedIndexChanged
        Try
            Me.ComprobarCamposObligatorios()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when both fields pass. For example, a name of "   " trims to "", so
    ''' DisableFinish is raised and False is returned, even when a type is selected.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Try
            Dim bTodoOK As Boolean


            ' Finish is only enabled when both the name and the author type are filled in;
            ' otherwise DisableFinish is raised. bTodoOK stays False unless both checks pass.
            If Me.textNombreAutor.Text.Trim() <> ("") Then
                ' This checks the combo's display Text, not SelectedValue; if the types table is
                ' empty, Text stays "" and Finish remains disabled.
                If Me.comboTipoAutor.Text <> ("") Then
                    bTodoOK = True
                    RaiseEvent EnableFinish()
                Else
                    RaiseEvent DisableFinish()
                End If


            Else
                RaiseEvent DisableFinish()
            End If

            Return bTodoOK
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '---------------------------------------------------------------------------------------
    ' @Descripción: Enlaza el combo con los datos del dataset dSetTipos
    '---------------------------------------------------------------------------------------
    Private Function EnlazaComboTiposAutores()

        Try
            Me.comboTipoAutor.DataSource = dSetTipos.Tables(TABLA_TIPOS_AUTORES)
            ' The precondition is at least two columns: column 1 is shown to the user and column 0
            ' is used as the value.
            Me.comboTipoAutor.DisplayMember = dSetTipos.Tables(TABLA_TIPOS_AUTORES).Columns(1).ColumnName
            Me.comboTipoAutor.ValueMember = dSetTipos.Tables(TABLA_TIPOS_AUTORES).Columns(0).ColumnName

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Sub CargarTablasTipos()

        Dim oCache As CacheBDCliente
        Try
            ' The cache object is created for this one call and released in Finally.
            oCache = New CacheBDCliente()

            ' Creamos los DataSets que nos serán útiles durante la inserción
            dSetTipos = New DataSet

            'Tablas de tipos
            ' Recuperamos los tipos
            oCache.DameTablaEnIdioma(dSetTipos, TABLA_TIPOS_AUTORES, CAMPO_ID_TIPOS_AUTORES, ResourcesPool.ActualLanguage)
            ' The first column is renamed to a known id name, so the value side of the binding
            ' does not depend on how the cache names it.
            dSetTipos.Tables(TABLA_TIPOS_AUTORES).Columns(0).ColumnName = CAMPO_ID_TIPOS_AUTORES

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' This runs whether or not the load failed, so the local reference is always dropped.
            oCache = Nothing
        End Try
    End Sub

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' These keys are resolved to label text in the current language by the resource framework,
        ' including after ChangeLanguage.
        Me.labelAutor.ResourceKeyForText = "TextNombre"
        Me.labelTipoAutor.ResourceKeyForText = "TextTipoAutor"
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        ' The base class updates the resource-keyed texts first; then the type names are reloaded
        ' in the new language.
        MyBase.ChangeLanguage(oMultiLanguage)

        'Vuelvo a cargar los recursos y a actualizar los datos de los combos
        CargarTablasTipos()
        ' Rebinding is needed because CargarTablasTipos has replaced dSetTipos, and the combo
        ' would otherwise still point at the table from the old language.
        EnlazaComboTiposAutores()
    End Sub
#End Region

End Class

' Wizard panel of the new-document flow where the user picks which version of a professional work
' the new document continues: the latest one, or another chosen from a combo and a list. The
' wizard host first calls SetUserChoice with a Hashtable holding the shared DataSet and earlier
' selections. That call resolves the work code, defaults to the latest version and fills the combo
' and list for the branch chosen by GetTipoRamaSeleccionada. ComprobarDatos then validates, and
' GetUserChoice writes the chosen Id_Version back under DOCUMENTONUEVOVERSION, so it needs
' SetUserChoice to have run first. Most methods log unexpected errors remotely and rethrow them as
' LogSavedException.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.UtilityForms
Imports Generic.Resources
Imports WinControls.ListView
Imports System.Windows.Forms

Public Class WizardDocumentoNuevo4
    Inherits Gui.Forms.WinUserControl
    Implements IWizardable
    Implements IResourceKeys

    Public Event DisableNext() Implements IWizardable.DisableNext
    Public Event DisablePrevious() Implements IWizardable.DisablePrevious
    Public Event EnableNext() Implements IWizardable.EnableNext
    Public Event EnablePrevious() Implements IWizardable.EnablePrevious

    Public Event DisableFinish() Implements IWizardable.DisableFinish
    Public Event EnableFinish() Implements IWizardable.EnableFinish

    Public Event GoToPanel(ByVal IdPanel As Integer) Implements IWizardable.GoToPanel
    Public Event CancelWizard() Implements IWizardable.CancelWizard
    Public Event LaunchMDIAccion() Implements IWizardable.LaunchMDIAccion

    ''' <summary>
    ''' Thematic group 1 is the only value tested in GetTipoRamaSeleccionada; it selects
    ''' ID_TIPO_RAMA_PROYECTO, and any other group selects ID_TIPO_RAMA_DEMOLICION.
    ''' </summary>
    Private Const ID_TIPO_GRUPO_TEMATICO_EDIFICACION As Integer = 1
    Private Const ID_TIPO_GRUPO_TEMATICO_DEMOLICION As Integer = 2

    Private Const ID_TIPO_RAMA_PROYECTO As Integer = 1
    Private Const ID_TIPO_RAMA_DEMOLICION As Integer = 2

    ''' <summary>
    ''' Panel index received from the previous step and returned unchanged by GetPreviousPanel.
    ''' </summary>
    Private m_iPanelPrevio As Integer
    ''' <summary>
    ''' Shared DataSet from the wizard, read for the work, version, document and branch tables. It
    ''' is set only by SetUserChoice, so every other method that reads it depends on that call
    ''' having run.
    ''' </summary>
    Private m_dSetDatos As DataSet
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Document type chosen in an earlier step; together with m_iIdGrupoTematico it decides the
    ''' branch whose versions are shown.
    ''' </summary>
    Private m_iIdTipoDocumentoTituloSeleccionado As Integer
    Private m_iIdGrupoTematico As Integer

    ''' <summary>
    ''' Work code taken from the first expediente row and appended to both radio button texts.
    ''' </summary>
    Private m_sCodigoTrabajoProfesional As String


    Public Sub New()
        'Esta llamada al Diseñador es obligatoria.
        InitializeComponent()

        'Inicializar colores de usuario
        Me.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)

        ' Runs after InitializeComponent because it assigns resource keys to controls created
        ' there.
        SetResourceKeys()
    End Sub


    '==============================================================================
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Me.rbtUltimaVersion.ResourceKeyForText = "TextContinuarUltimaVersion"
        Me.rbtOtrasVersiones.ResourceKeyForText = "TextContinuarOtraVersion"
        Me.labelDescripcionUltimaVersion.ResourceKeyForText = "TextDescripcionContinuarUltimaVersion"
        Me.LabelDescripcionOtrasVersiones.ResourceKeyForText = "TextDescripcionContinuarOtraVersion"
        Me.labelTipoContinuacionVersion.ResourceKeyForText = "TextTipoContinuacionVersion"

        Me.Text = ResourcesPool.GetString("TextFormWizardDocumentoNuevo")

    End Sub

    '========================================================================
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        MyBase.ChangeLanguage(oMultiLanguage)
    End Sub

    Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements IWizardable.ChangeVisibility
        Try
            If bVisible Then
                Me.Show()
            Else
                Me.Hide()
            End If
        Catch eLogSaved As LogSavedException
            ' An exception that is already logged is rethrown untouched so it is not written to
            ' the remote log twice; anything else is logged once and replaced by
            ' LogSavedException. The same pattern repeats in the methods below.
            Throw eLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function GetNextPanel(ByVal hChoices As Hashtable) As Integer Implements IWizardable.GetNextPanel
        Try
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Try
            ' Lets the wizard return to whichever panel forwarded here, as recorded in
            ' SetUserChoice.
            Return m_iPanelPrevio
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function GetName() As String Implements IWizardable.GetName
        Try
            Return ResourcesPool.GetString("TextSeleccionarContinuacionDocumentacionVisada")
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function ComprobarDatos() As Boolean Implements IWizardable.ComprobarDatos
        Try
            ' Only the other-versions option needs validation, because the latest version is
            ' resolved from the data in GetUserChoice. An unbound, empty combo (no active versions
            ' in the branch) leaves SelectedValue Nothing, so this option then fails.
            If Me.rbtOtrasVersiones.Checked Then
                If Me.cmbVersiones.SelectedValue Is Nothing Then
                    Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionarVersion"))
                    Return False
                End If
            End If
            Return True
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function GetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.GetUserChoice
        Try
            If Me.rbtOtrasVersiones.Checked Then
                ' With no selection, the DOCUMENTONUEVOVERSION entry is left as it was;
                ' ComprobarDatos normally stops the wizard from reaching this point in that state.
                If Not Me.cmbVersiones.SelectedValue Is Nothing Then
                    hChoices("DOCUMENTONUEVOVERSION") = Me.cmbVersiones.SelectedValue
                End If
            Else
                ' The latest version is taken as the first row of the whole versions table,
                ' without filtering by branch or Sin_Efecto; with no rows the key is not written.
                If Not m_dSetDatos.Tables("Versiones_Trabajo_Profesional") Is Nothing AndAlso m_dSetDatos.Tables("Versiones_Trabajo_Profesional").Rows.Count > 0 Then
                    hChoices("DOCUMENTONUEVOVERSION") = m_dSetDatos.Tables("Versiones_Trabajo_Profesional").Rows(0)("Id_Version")
                End If
            End If
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function



    Public Function SetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.SetUserChoice
        Try
            ' No key is checked for presence. CInt of a missing entry yields 0, and a missing
            ' DataSet leaves the field Nothing, which makes the table lookups below throw.
            m_iPanelPrevio = CInt(hChoices("DOCUMENTONUEVOPANELPREVIO"))
            m_dSetDatos = CType(hChoices("DOCUMENTONUEVODATOS"), System.Data.DataSet)
            m_dSetTipos = CType(hChoices("DOCUMENTONUEVOTIPOS"), System.Data.DataSet)
            m_iIdTipoDocumentoTituloSeleccionado = CInt(hChoices("DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO"))
            m_iIdGrupoTematico = CInt(hChoices("DOCUMENTONUEVOTIPOGRUPOTEMATICO"))

            ' Prefers the current expediente's work code and falls back to the antecedent table,
            ' whose first row must then exist, or this throws and is logged.
            If Not m_dSetDatos.Tables("Trabajo_Profesional_Expediente") Is Nothing AndAlso m_dSetDatos.Tables("Trabajo_Profesional_Expediente").Rows.Count > 0 Then
                m_sCodigoTrabajoProfesional = CType(m_dSetDatos.Tables("Trabajo_Profesional_Expediente").Rows(0)("Codigo_Trabajo_Profesional"), String)
            Else
                m_sCodigoTrabajoProfesional = CType(m_dSetDatos.Tables("Trabajo_Profesional_Expediente_Antecedente").Rows(0)("Codigo_Trabajo_Profesional"), String)
            End If
            ' The resource text is resolved here and followed by the work code, so the radio
            ' labels show which work is being continued.
            Me.rbtUltimaVersion.ResourceKeyForText = ResourcesPool.GetString("TextContinuarUltimaVersion") & m_sCodigoTrabajoProfesional
            Me.rbtOtrasVersiones.ResourceKeyForText = ResourcesPool.GetString("TextContinuarOtraVersion") & m_sCodigoTrabajoProfesional

            ' Resets to the latest-version default on each entry; setting Checked fires
            ' rbtUltimaVersion_CheckedChanged, which disables the combo and list when the value
            ' changes.
            Me.rbtUltimaVersion.Checked = True
            Me.rbtOtrasVersiones.Checked = False
            Me.cmbVersiones.Enabled = False
            ' With no versions, only the latest option stays usable and neither control is filled.
            If (m_dSetDatos.Tables("Versiones_Trabajo_Profesional") Is Nothing) OrElse (m_dSetDatos.Tables("Versiones_Trabajo_Profesional").Rows.Count = 0) Then
                Me.rbtOtrasVersiones.Enabled = False
                Me.LabelDescripcionOtrasVersiones.Enabled = False
            Else
                CargarComboVersiones()
                CargarListViewVersiones()
            End If
            ' This is the last selection step: Finish is enabled, Next is disabled and Previous
            ' stays available.
            RaiseEvent EnableFinish()
            RaiseEvent DisableNext()
            RaiseEvent EnablePrevious()

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub rbtUltimaVersion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtUltimaVersion.CheckedChanged
        Try
            ' The combo and list are enabled only while the other-versions option is chosen.
            If Me.rbtUltimaVersion.Checked Then
                Me.cmbVersiones.Enabled = False
                Me.listVersiones.Enabled = False
            Else
                Me.cmbVersiones.Enabled = True
                Me.listVersiones.Enabled = True
            End If
        Catch eLogged As LogSavedException
            Throw eLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    Private Sub CargarComboVersiones()

        Dim dFila As System.Data.DataRow
        Dim dVersiones As System.Data.DataRow()
        Dim dtVersiones As System.Data.DataTable
        Dim iTipoRama As Integer
        Try
            ' DataSource is cleared before Items.Clear because WinForms rejects changes to Items
            ' while a data source is bound.
            Me.cmbVersiones.SuspendLayout()
            Me.cmbVersiones.DataSource = Nothing
            Me.cmbVersiones.Items.Clear()


            iTipoRama = GetTipoRamaSeleccionada() ' Proyecto o Residuos y demolición

            ' Only active versions (Sin_Efecto = 0) of the branch can be chosen. When none match,
            ' the combo stays unbound and empty.
            dVersiones = m_dSetDatos.Tables("Versiones_Trabajo_Profesional").Select("Id_Tipo_Rama = " & iTipoRama & " AND Sin_Efecto = 0")
            If (dVersiones IsNot Nothing) AndAlso (dVersiones.Length > 0) Then
                dtVersiones = New DataTable
                ' The matching rows are copied into a clone of the table, so the combo binds to
                ' just the filtered rows while keeping the original columns. It shows the
                ' consolidation date and returns Id_Version as SelectedValue.
                dtVersiones = m_dSetDatos.Tables("Versiones_Trabajo_Profesional").Clone
                For Each dFila In dVersiones
                    dtVersiones.Rows.Add(dFila.ItemArray)
                Next
                Me.cmbVersiones.DataSource = dtVersiones
                Me.cmbVersiones.DisplayMember = "Fecha_Consolidacion"
                Me.cmbVersiones.ValueMember = "Id_Version"
            End If
            Me.cmbVersiones.ResumeLayout()
        Catch eLogged As LogSavedException
            Throw eLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub CargarListViewVersiones()
        Try
            Dim iIdExpedienteGenerador As Integer
            Dim iIdDocumentoGenerador As Integer
            Dim dFila As DataRow
            Dim dFila2 As DataRow
            Dim dVersiones As DataRow()
            Dim dFilasDocumentos As DataRow()
            Dim camposOcultos As ArrayList
            Dim dtVersiones As DataTable
            Dim iTipoRama As Integer


            iTipoRama = GetTipoRamaSeleccionada() 'Proyecto o residuos y demolición

            ' Unlike the combo, the list shows every version of the branch, voided ones included,
            ' in the order returned by this Select; cmbVersiones_SelectedIndexChanged relies on
            ' that order.
            dVersiones = m_dSetDatos.Tables("Versiones_Trabajo_Profesional").Select("Id_Tipo_Rama = " & iTipoRama)
            Me.listVersiones.Items.Clear()
            If (dVersiones IsNot Nothing) AndAlso (dVersiones.Length > 0) Then

                dtVersiones = New DataTable

                dtVersiones.Columns.Add("Id_Version")
                dtVersiones.Columns.Add("Fecha Version")
                dtVersiones.Columns.Add("Titulo Documento")
                dtVersiones.Columns.Add("Estado")

                For Each dFila2 In dVersiones
                    dFila = dtVersiones.NewRow
                    dFila("Id_Version") = dFila2("Id_Version")
                    ' Fecha_Consolidacion is parsed from its string form and shown as a short date
                    ' in the current culture.
                    dFila("Fecha Version") = DateTime.Parse(CStr(dFila2("Fecha_Consolidacion"))).ToShortDateString
                    If dFila2("Sin_Efecto") = 0 Then
                        dFila("Estado") = "activa"
                    Else
                        dFila("Estado") = "sin efecto"
                    End If

                    iIdExpedienteGenerador = CInt(dFila2("Id_Expediente_Genera_Version"))
                    iIdDocumentoGenerador = CInt(dFila2("Id_Documento_Genera_Version"))
                    ' The title of the document that generated the version is looked up first
                    ' among the expediente's documents, then among the antecedent documents; if
                    ' neither matches, the title cell stays empty.
                    dFilasDocumentos = m_dSetDatos.Tables("Documentos_Expediente").Select("Id_Expediente = " & iIdExpedienteGenerador & " AND Id_Documento = " & iIdDocumentoGenerador)
                    If dFilasDocumentos.Length > 0 Then
                        dFila("Titulo Documento") = dFilasDocumentos(0)("Titulo")
                    Else
                        dFilasDocumentos = m_dSetDatos.Tables("Documentos_Expediente_Antecedente").Select("Id_Expediente = " & iIdExpedienteGenerador & " AND Id_Documento = " & iIdDocumentoGenerador)
                        If dFilasDocumentos.Length > 0 Then
                            dFila("Titulo Documento") = dFilasDocumentos(0)("Titulo")
                        End If
                    End If
                    dtVersiones.Rows.Add(dFila)
                Next

                ' Id_Version is passed as a hidden field, so it is bound with each row but not
                ' shown as a column.
                camposOcultos = New ArrayList
                camposOcultos.Add("Id_Version")
                Me.listVersiones.BeginUpdate()
                Me.listVersiones.Bind(dtVersiones, camposOcultos)
                Me.listVersiones.MultiSelect = False
                Me.listVersiones.EndUpdate()
            End If
        Catch eLogged As LogSavedException
            Throw eLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the branch for the selected document type. A single mapping row gives its
    ''' Id_Tipo_Rama directly. Several rows are split by thematic group, e.g. group 1 gives branch 1
    ''' and group 2 gives branch 2. With no mapping row, the function returns the Integer default 0.
    ''' </summary>
    Private Function GetTipoRamaSeleccionada() As Integer
        Try
            Dim dFilaRama As System.Data.DataRow()

            dFilaRama = m_dSetDatos.Tables("Ramas_Tipos_Documentos").Select("Id_Tipo_Documento_Titulo = " & m_iIdTipoDocumentoTituloSeleccionado)
            If dFilaRama.Length = 1 Then
                Return CInt(dFilaRama(0)("Id_Tipo_Rama"))
            ElseIf dFilaRama.Length > 1 Then
                ' Uno para residuos y otro para proyecto
                If m_iIdGrupoTematico = ID_TIPO_GRUPO_TEMATICO_EDIFICACION Then
                    Return ID_TIPO_RAMA_PROYECTO
                Else
                    Return ID_TIPO_RAMA_DEMOLICION
                End If
            End If
        Catch eLogged As LogSavedException
            Throw eLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Sub cmbVersiones_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbVersiones.SelectedIndexChanged
        Try
            ' The list row is picked by Id_Version, found in the branch's rows in list order. The
            ' range check keeps the index within the list's items.
            If cmbVersiones.SelectedIndex >= 0 AndAlso cmbVersiones.SelectedValue IsNot Nothing Then
                ' The combo excludes voided versions, so its index can differ from the list's. For
                ' example, with branch rows v1 (voided), v2 and v3, combo index 0 is v2 but the
                ' matching list item is index 1; searching the unfiltered rows finds that
                ' position.
                Dim dVersionesRama As DataRow() = m_dSetDatos.Tables("Versiones_Trabajo_Profesional").Select("Id_Tipo_Rama = " & GetTipoRamaSeleccionada())
                For iIndice As Integer = 0 To dVersionesRama.Length - 1
                    If dVersionesRama(iIndice)("Id_Version").Equals(cmbVersiones.SelectedValue) Then
                        If iIndice < Me.listVersiones.Items.Count Then
                            Me.listVersiones.Items(iIndice).Selected = True
                        End If
                        Exit For
                    End If
                Next
            End If
        Catch eLogged As LogSavedException
            Throw eLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
End Class

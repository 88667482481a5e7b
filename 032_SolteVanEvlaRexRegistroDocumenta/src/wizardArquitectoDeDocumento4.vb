' Implements one wizard step that collects, for an architect picked in an earlier step, the
' function they take on in a document, a payment-management type and a percentage share. The host
' wizard passes a shared Hashtable between steps. SetUserChoice reads the selected architect from
' it, fills both combos from server components, shows warnings, and restores earlier answers.
' GetUserChoice writes the answers back into it. Finish is enabled directly when the equal-share
' box is ticked; otherwise it is enabled only when ChequeaValores accepts the percentage and both
' combos hold a value.
Imports Generic.UtilityForms
Imports Generic.Resources
Imports Generic.DataManager
Imports Generic.Log.Client
Imports Gui.Forms
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor

Public Class wizardArquitectoDeDocumento4
    Inherits Gui.Forms.WinUserControl
    Implements IWizardable, IResourceKeys
    Event GoToPanel(ByVal iNext As Integer) Implements IWizardable.GoToPanel
    ' Steps of this wizard neither cancel it nor launch an action, and check nothing before Next.
    Public Event CancelWizard() Implements Generic.UtilityForms.IWizardable.CancelWizard
    Public Event LaunchMDIAccion() Implements Generic.UtilityForms.IWizardable.LaunchMDIAccion
    Public Function ComprobarDatos() As Boolean Implements Generic.UtilityForms.IWizardable.ComprobarDatos
        Return True
    End Function
    Event DisablePrevious() Implements IWizardable.DisablePrevious
    Event DisableNext() Implements IWizardable.DisableNext
    Event DisableFinish() Implements IWizardable.DisableFinish
    Event EnablePrevious() Implements IWizardable.EnablePrevious
    Event EnableNext() Implements IWizardable.EnableNext
    Event EnableFinish() Implements IWizardable.EnableFinish

    ''' <summary>
    ''' Document component used only to load the list of colegiado functions in the current
    ''' language.
    ''' </summary>
    Private m_oDocumento As Documento
    ''' <summary>
    ''' Mirrors the equal-share checkbox. It starts True, matching the default that SetUserChoice
    ''' applies when no earlier answer exists.
    ''' </summary>
    Private m_bPorcentajeEquitativo As Boolean

    Public Sub New()

        MyBase.New()

        InitializeComponent()
        SetResourceKeys()
        m_oDocumento = New Documento()
        m_bPorcentajeEquitativo = True

    End Sub


    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        labelFuncion.ResourceKeyForText = "TextFuncion"
        labelPorcentaje.ResourceKeyForText = "TextPorcentaje"
        labelDescripcionPaso.ResourceKeyForText = "TextIntroducirAccionPorcentaje"
        WinCheckBoxPorcentajeEquitativo.ResourceKeyForText = "TextPorcentajeEquitativo"
        labelGestionCobro.ResourceKeyForText = "TextGestionCobro"
    End Sub

    ''' <summary>
    ''' While this step is shown, Next and Finish are disabled, and Finish waits for SetUserChoice
    ''' or the input handlers to enable it. On hiding, all three buttons are re-enabled so the next
    ''' visible panel starts with them active.
    ''' </summary>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements Generic.UtilityForms.IWizardable.ChangeVisibility
        Try
            If bVisible Then
                RaiseEvent EnablePrevious()
                RaiseEvent DisableNext()
                RaiseEvent DisableFinish()
                Me.Show()
            Else
                RaiseEvent EnablePrevious()
                RaiseEvent EnableNext()
                RaiseEvent EnableFinish()
                Me.Hide()
            End If
        Catch oLogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function GetName() As String Implements Generic.UtilityForms.IWizardable.GetName
        Try

            Return ResourcesPool.GetString("TextAccionPorcentaje")

        Catch oLogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Always returns 0 whatever the choices. Next stays disabled while this step is visible.
    ''' </summary>
    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements Generic.UtilityForms.IWizardable.GetNextPanel
        Try

            Return 0

        Catch oLogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Going back always targets panel index 2 of the host wizard.
    ''' </summary>
    Public Function GetPreviousPanel() As Integer Implements Generic.UtilityForms.IWizardable.GetPreviousPanel
        Try

            Return 2

        Catch oLogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Stores the percentage text, the selected function and payment-type values, and the
    ''' equal-share flag. SetUserChoice reads these entries back when the step is shown again.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.GetUserChoice
        Try
            hChoices.Item("") = textBoxPorcentaje.Text
            hChoices.Item("FUNCION") = comboFuncion.SelectedValue
            hChoices.Item("GESTION_COBRO") = comboGestionCobro.SelectedValue
            hChoices.Item(True) = WinCheckBoxPorcentajeEquitativo.Checked
        Catch oLogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Requires the Hashtable to hold a non-empty ArrayList under ARQUITECTO_SELECCIONADO whose
    ''' first item is a DataRow with Id_Colegiado_Actual. If it is missing, the exception is caught,
    ''' logged and shown, and the controls stay unfilled.
    ''' </summary>
    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.SetUserChoice
        Try
            Dim oArquitecto As New ComponentesDeServidor.Arquitectos.Arquitecto
            Dim dsInfoColegiadoDocumento As New DataSet
            Dim DrActual As DataRow
            Dim i As Integer
            Dim IdColegiadoActual As Integer
            Dim ArrayArquitectoSeleccionado As ArrayList
            Dim sIncompatibilidades As String

            '"ARQUITECTO_SELECCIONADO"
            ArrayArquitectoSeleccionado = CType(hChoices.Item("ARQUITECTO_SELECCIONADO"), ArrayList)
            DrActual = ArrayArquitectoSeleccionado.Item(0)
            IdColegiadoActual = DrActual.Item("Id_Colegiado_Actual")

            Dim ds As DataSet
            ' Functions and payment types are both loaded in ResourcesPool.ActualLanguage, so
            ' combo texts follow the user's language.
            ds = m_oDocumento.ObtenerFuncionesColegiados(ResourcesPool.ActualLanguage)
            Dim dsTiposGestionCobro As New DataSet
            Dim oCacheBDCliente = New CacheBDCliente

            oCacheBDCliente.DameTablaEnIdioma(dsTiposGestionCobro, _
                                              "TIPOS_Gestion_Cobro", _
                                              "Id_Gestion_Cobro", _
                                              ResourcesPool.ActualLanguage)

            comboFuncion.DataSource = ds.Tables("Funciones")
            comboFuncion.DisplayMember = "nombre"
            comboFuncion.ValueMember = "id_funcion"

            ' A function chosen on an earlier visit wins; on the first visit the first function in
            ' the list is preselected.
            If hChoices.Item("FUNCION") IsNot Nothing Then
                comboFuncion.SelectedValue = hChoices.Item("FUNCION")
            Else
                comboFuncion.SelectedIndex = 0
            End If

            ' Architect data is queried as of the current moment. It supplies the default payment
            ' type plus incompatibility and economic-status tables.
            dsInfoColegiadoDocumento = oArquitecto.DameInfoParaAñadirColegiadoDocumento(IdColegiadoActual, Now)

            comboGestionCobro.DataSource = dsTiposGestionCobro.Tables("TIPOS_Gestion_Cobro")
            comboGestionCobro.DisplayMember = "nombre"
            comboGestionCobro.ValueMember = "TIPOS_Gestion_Cobro.Id_Gestion_Cobro"
            ' The default payment type comes from the first cell of the first GestionCobro row, so
            ' this line throws if that table has no rows. It also replaces any payment type chosen
            ' on an earlier visit.
            comboGestionCobro.SelectedValue = dsInfoColegiadoDocumento.Tables("GestionCobro").Rows(0).Item(0)

            If dsInfoColegiadoDocumento.Tables("InfoIncompatibilidades").Rows.Count > 0 Then
                For i = 0 To dsInfoColegiadoDocumento.Tables("InfoIncompatibilidades").Rows.Count - 1
                    ' Each description is followed by ", ". With descriptions A and B the text
                    ' becomes "A, B, ", and trimming the last two characters leaves "A, B" for the
                    ' message.
                    sIncompatibilidades &= dsInfoColegiadoDocumento.Tables("InfoIncompatibilidades").Rows(i).Item("Descripcion").ToString & ", "
                Next
                If sIncompatibilidades.Trim <> "" Then
                    sIncompatibilidades = sIncompatibilidades.Substring(0, sIncompatibilidades.Length - 2)
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextIncompatibilidadesColegiado") & ":" & sIncompatibilidades)
                End If
            End If

            If (dsInfoColegiadoDocumento.Tables("InfoEstatusEconomico").Rows.Count > 0) Then
                ' Only a first-cell value of exactly 2 in InfoEstatusEconomico triggers the
                ' defaulting-member warning; any other value is shown without comment.
                If (dsInfoColegiadoDocumento.Tables("InfoEstatusEconomico").Rows(0).Item(0) = 2) Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMensajeColegiadoMoroso"))
                End If
            End If

            ' When an earlier percentage exists, the equal-share flag stored with it is restored
            ' as well. Otherwise the defaults are "0" and equal share ticked. Setting Checked
            ' raises CheckedChanged when the state changes, which toggles the percentage box.
            If hChoices.Item("") IsNot Nothing Then
                textBoxPorcentaje.Text = CType(hChoices.Item(""), String)
                WinCheckBoxPorcentajeEquitativo.Checked = CType(hChoices.Item(True), Boolean)
            Else
                textBoxPorcentaje.Text = "0"
                WinCheckBoxPorcentajeEquitativo.Checked = True
            End If

            ' With equal share checked, Finish is enabled as soon as loading succeeds; otherwise
            ' ChequeaValores validates the percentage before Finish is enabled.
            If WinCheckBoxPorcentajeEquitativo.Checked Then
                RaiseEvent EnableFinish()
            Else
                ChequeaValores()
            End If
        Catch oLogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Function

    ''' <summary>
    ''' Re-validates on every key release so Finish follows the typed percentage immediately,
    ''' without moving the focus.
    ''' </summary>
    Private Sub textBoxPorcentaje_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textBoxPorcentaje.KeyUp
        Try
            ChequeaValores(False)
        Catch oLogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

        Catch oLogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether Finish may be enabled. The text must convert to an Integer between 1 and 100
    ''' inclusive, and both combos must have a selected value. For example, "50" with both combos
    ''' set enables Finish, while "0", "150" or "abc" disable it.
    ''' </summary>
    Private Sub ChequeaValores(Optional ByVal bPasarFoco As Boolean = False)

        Dim bValor As Boolean
        Dim bPorcentaje As Integer
        Dim bExisteColegiado As Boolean

        Try
            Try
                bValor = True
                ' A conversion failure is caught locally and only marks the value invalid, so
                ' non-numeric text disables Finish instead of showing an error.
                bPorcentaje = CType(textBoxPorcentaje.Text, Integer)
            Catch ex As Exception
                bValor = False
            End Try

            If bValor Then
                ' The bounds exclude 0, so the default "0" keeps Finish disabled once equal share
                ' is unticked, until a value from 1 to 100 is typed.
                If ((bPorcentaje > 0) And (bPorcentaje <= 100)) Then
                    bExisteColegiado = True
                Else
                    bExisteColegiado = False
                End If
            Else
                bExisteColegiado = False
            End If

            If bExisteColegiado = False Then
                RaiseEvent DisableFinish()
            Else

                ' An empty payment-type or function combo blocks Finish even when the percentage
                ' is valid.
                If comboGestionCobro.SelectedValue Is Nothing Then
                    RaiseEvent DisableFinish()
                ElseIf comboFuncion.SelectedValue Is Nothing Then
                    RaiseEvent DisableFinish()
                Else
                    RaiseEvent EnableFinish()
                End If
            End If

            If bPasarFoco Then
                'Ponemos el foco en el textBoxPorcentaje y el cursor al final.
                textBoxPorcentaje.Focus()
                ' Putting the caret after the last character lets the user keep typing where they
                ' left off.
                textBoxPorcentaje.SelectionStart = textBoxPorcentaje.Text.Length
            End If

        Catch oLogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinCheckBoxPorcentajeEquitativo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinCheckBoxPorcentajeEquitativo.CheckedChanged
        Try
            ' Ticking equal share disables the percentage box and enables Finish without looking
            ' at the typed value. Unticking re-enables the box and validates it again.
            If WinCheckBoxPorcentajeEquitativo.Checked Then
                m_bPorcentajeEquitativo = True
                textBoxPorcentaje.Enabled = False
                RaiseEvent EnableFinish()
            Else
                m_bPorcentajeEquitativo = False
                textBoxPorcentaje.Enabled = True
                ChequeaValores()
            End If

        Catch oLogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class

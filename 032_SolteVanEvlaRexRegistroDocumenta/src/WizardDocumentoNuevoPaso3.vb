' A wizard step that loads a document's data from the shared Hashtable, shows its colegiados rows
' in an editable grid, and lets the wizard finish. SetUserChoice fills the fields and the grid
' control and then sets the navigation buttons. ComprobarDatos checks that the colegiados
' percentages add up to about 100 and then asks for the summary confirmation. GetUserChoice writes
' the dataset back under "DOCUMENTONUEVODATOS". Every interface method rethrows a
' LogSavedException as it is; any other exception is logged remotely first and then replaced by a
' new LogSavedException.
#Region " Imports "

Imports Gui.Forms
Imports Generic.Resources
Imports Generic.UtilityForms
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor.Constantes

#End Region

Public Class WizardDocumentoNuevoPaso3
    Inherits WinUserControl
    Implements IWizardable, IResourceKeys

#Region "Zona Destinada a Eventos públicos que lanza la clase a sus clientes"

    Public Event DisableNext() Implements IWizardable.DisableNext
    Public Event DisablePrevious() Implements IWizardable.DisablePrevious
    Public Event EnableNext() Implements IWizardable.EnableNext
    Public Event EnablePrevious() Implements IWizardable.EnablePrevious
    Public Event DisableFinish() Implements IWizardable.DisableFinish
    Public Event EnableFinish() Implements IWizardable.EnableFinish
    Public Event GoToPanel(ByVal iPanel As Integer) Implements IWizardable.GoToPanel
    Public Event CancelWizard() Implements IWizardable.CancelWizard
    Public Event LaunchMDIAccion() Implements IWizardable.LaunchMDIAccion

#End Region

#Region "Variables privadas"
    Private m_bModoComunicacionEncomenda As Boolean
    Private m_bModoTrabajosConComunicacionEncomendaInexistente As Boolean

    ''' <summary>
    ''' The DataSet passed between wizard steps under "DOCUMENTONUEVODATOS". Its colegiados table
    ''' feeds both the grid and the percentage check, so SetUserChoice must run before
    ''' ComprobarDatos, or the check fails on Nothing.
    ''' </summary>
    Private m_dSetDatos As DataSet
    Private m_dTableDocumentos As DataTable
    Private m_dSetTipos As DataSet
    Private m_iIdExpediente As Integer
    Private m_iIdGrupoTematico As SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos
    ''' <summary>
    ''' Set only in GetUserChoice and read in ComprobarDatos, so the confirmation gets the value
    ''' from the most recent GetUserChoice call.
    ''' </summary>
    Private m_bDocumentoEstructuraDocumentalNoGuiada As Boolean

#End Region

#Region "Constructor"

    Public Sub New()

        MyBase.New()

        Me.InitializeComponent()

        ' The background colour comes from the user's colour setting, converted from its string
        ' form.
        Me.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)

        Me.SetResourceKeys()

    End Sub


#End Region

#Region "IResourceKeys"

    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        MyBase.Text = ResourcesPool.GetString("TextFormWizardDocumentoNuevo")
        WinLabelFunciones.ResourceKeyForText = "TextMensajeFuncionesAsistente"
        ' Starts with the "TextVacio" resource key; SetUserChoice later replaces the text with the
        ' selected group and procedure.
        WinLabelTramite.ResourceKeyForText = "TextVacio"

    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        MyBase.ChangeLanguage(oMultiLanguage)
    End Sub

#End Region


#Region "Implementación de IWizardable"

    ''' <summary>
    ''' Shows or hides the step through the base control, using the same logging and rethrow pattern
    ''' as the other interface methods.
    ''' </summary>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) Implements IWizardable.ChangeVisibility
        Try

            If bVisible Then
                MyBase.Show()
            Else
                MyBase.Hide()
            End If

        Catch oLSEx As Generic.Log.LogSavedException
            Throw oLSEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements IWizardable.GetNextPanel
        Try

            ' Fixed wizard indexes: this step always moves on to panel 3 and goes back to panel 2,
            ' whatever hChoices holds.
            Return 3

        Catch oLSEx As Generic.Log.LogSavedException
            Throw oLSEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Try

            Return 2

        Catch oLSEx As Generic.Log.LogSavedException
            Throw oLSEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Public Function GetName() As String Implements IWizardable.GetName
        Try


            Return ResourcesPool.GetString("TextSeleccionarTipoDocumentacion")

        Catch oLSEx As Generic.Log.LogSavedException
            Throw oLSEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Public Function ComprobarDatos() As Boolean Implements Generic.UtilityForms.IWizardable.ComprobarDatos
        Try
            Dim dPorcentajes As Double
            Dim bContinuar As Boolean = True
            ' An empty table skips the sum check and goes straight to the confirmation. A negative
            ' percentage adds 200, which pushes the total past 100.1 and makes the check fail. For
            ' example, 33.33 + 33.33 + 33.34 = 100 passes, while 50 and -1 give 250 and fail.
            If m_dSetDatos.Tables("colegiados").Rows.Count > 0 Then
                For Each drUltimo As DataRow In m_dSetDatos.Tables("colegiados").Rows
                    If drUltimo("porcentaje") < 0 Then
                        dPorcentajes = dPorcentajes + 200
                    Else
                        dPorcentajes = dPorcentajes + drUltimo("porcentaje")
                    End If

                Next

                ' The 0.1 margin allows for rounding in decimal shares: a total of 99.95 passes,
                ' but 99.8 is rejected.
                If dPorcentajes > 100.1 OrElse dPorcentajes < 99.9 Then
                    WinMsgForm.ShowError(" % debe sumar 100 ")
                    bContinuar = False

                End If
            End If

            ' The summary confirmation uses the label text built in SetUserChoice plus the
            ' selected documents and types. Its answer becomes the result, so declining it keeps
            ' the wizard on this step.
            If bContinuar = True Then
                'Actualizar el resumen
                bContinuar = Utilidades.MensajeConfirmacionAsistenteNuevoTrabajo(Me.m_iIdGrupoTematico, WinLabelTramite.Text, Me.m_dTableDocumentos, Me.m_dSetTipos, m_bDocumentoEstructuraDocumentalNoGuiada)
            End If
            Return bContinuar
        Catch oLSEx As Generic.Log.LogSavedException
            Throw oLSEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements IWizardable.GetUserChoice
        Try
            Dim oldCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = Me.UcColegiadosDocumentoAsistente.dataGridColegiadosDocumento.CurrentCell
            ' Moves the grid's current cell to the top-left position before the dataset is stored.
            Me.UcColegiadosDocumentoAsistente.dataGridColegiadosDocumento.CurrentCell.MoveTo(0, 0)
            ' Records 3 under "DOCUMENTONUEVOPANELPREVIO" for the steps that read it later.
            hChoices("DOCUMENTONUEVOPANELPREVIO") = 3
            m_iIdExpediente = hChoices("DOCUMENTONUEVOEXPEDIENTE")
            m_bDocumentoEstructuraDocumentalNoGuiada = hChoices("DOCUMENTOESTRUCTURADOCUMENTALNOGUIADA")
            ' Stores the same DataSet reference received in SetUserChoice, so the grid's edits
            ' reach the next step without copying.
            hChoices("DOCUMENTONUEVODATOS") = Me.m_dSetDatos
        Catch oLSEx As Generic.Log.LogSavedException
            Throw oLSEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements IWizardable.SetUserChoice
        Try
            ' The Hashtable values are assigned with implicit conversions, so a key of the wrong
            ' type fails here and ends up as a LogSavedException.
            Me.m_iIdExpediente = hChoices("DOCUMENTONUEVOEXPEDIENTE")
            Me.m_iIdGrupoTematico = hChoices("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO")
            Me.m_dSetDatos = hChoices("DOCUMENTONUEVODATOS")
            Me.m_dTableDocumentos = hChoices("DOCUMENTOSSELECCIONADOS")
            Me.m_dSetTipos = hChoices("DOCUMENTONUEVOTIPOS")

            Me.UcColegiadosDocumentoAsistente.IdTipoGrupoTematico = hChoices("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO")
            Me.UcColegiadosDocumentoAsistente.IdTipoAutorizacionMunicipal = hChoices("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL")
            Me.UcColegiadosDocumentoAsistente.IdTipoFase = hChoices("DOCUMENTONUEVOIDTIPOFASE")

            ' The colegiados table is shown with View and Edit combined, so the percentages
            ' checked in ComprobarDatos can be changed in this grid.
            Me.UcColegiadosDocumentoAsistente.MostrarColegiados(m_dSetDatos.Tables("Colegiados"), Gui.DisplayModes.View Or Gui.DisplayModes.Edit)

            ' For a specific procedure type the label reads "group > procedure", for example "A >
            ' B". When the type is indistinta, only the group name is shown.
            If hChoices("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL") <> tiposAutorizacionMunicipal.indistinta Then
                WinLabelTramite.Text = hChoices("DOCUMENTONUEVOTIPOGRUPOTEMATICO") & " > " & hChoices("DOCUMENTONUEVOTIPOTRAMITEMUNICIPAL")
            Else
                WinLabelTramite.Text = hChoices("DOCUMENTONUEVOTIPOGRUPOTEMATICO")
            End If
            WinLabelTramite.ForeColor = Color.Gray

            ' This is the last step: Finish and Previous are enabled and Next is disabled.
            RaiseEvent EnableFinish()
            RaiseEvent EnablePrevious()
            RaiseEvent DisableNext()

        Catch oLSEx As Generic.Log.LogSavedException
            Throw oLSEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs in Finally, so the cursor goes back to the default even when loading fails.
            Me.Cursor = Cursors.Default
        End Try
    End Function

#End Region

#Region "Otros"

#End Region

    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try

        Catch oLSEx As Generic.Log.LogSavedException
            Throw oLSEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub


End Class

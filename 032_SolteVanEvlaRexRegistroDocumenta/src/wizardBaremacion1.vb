' Shows a wizard step where the user picks a scoring type (baremación) from four radio buttons,
' and tells the host wizard which buttons to enable and which panel comes next. The host passes a
' shared Hashtable of choices. SetUserChoice reads the project's technical DataSet and document
' code from it, sets which options are visible from two comma-separated lists in the application
' settings, and restores a saved choice. GetUserChoice writes the current selection back under
' TIPO_BAREMACION. Navigation state reaches the host only through the IWizardable events, raised
' on visibility changes and on each radio toggle.
Option Explicit On 

Imports System
Imports System.Data
Imports System.Drawing

Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Resources
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor.Entidades

Public Class wizardBaremacion1
    Inherits Gui.Forms.WinUserControl
    Implements Generic.UtilityForms.IWizardable
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' Technical data of the project, handed in by SetUserChoice. Only the first row of its
    ''' Baremacion_Documentos table is read, to decide which options to show. It stays Nothing until
    ''' SetUserChoice runs or when the DATOSTECNICOS key is missing.
    ''' </summary>
    Private m_dSetDatosTecnicos As DataSet

    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Resource keys are assigned after InitializeComponent because the labels and radio
        ' buttons they go on are created there.
        SetResourceKeys()

    End Sub

#Region " Eventos de la Wizard"

    Public Event LaunchMDIAccion() Implements Generic.UtilityForms.IWizardable.LaunchMDIAccion
    Public Event CancelWizard() Implements Generic.UtilityForms.IWizardable.CancelWizard
#End Region

    ''' <summary>
    ''' Recomputes the wizard buttons whenever the step is shown or hidden. When shown, all three
    ''' are first disabled and the checked option then re-enables Next and/or Finish, so Previous
    ''' stays disabled on this step. When hidden, all three are first enabled and the same
    ''' per-option rules follow. Example: shown with radioDireccion checked gives Previous off, Next
    ''' on, Finish off. Shown with no option checked leaves all three off.
    ''' </summary>
    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try
            If Me.Visible Then
                RaiseEvent DisablePrevious()
                RaiseEvent DisableNext()
                RaiseEvent DisableFinish()
            Else
                RaiseEvent EnablePrevious()
                RaiseEvent EnableNext()
                RaiseEvent EnableFinish()
            End If

            ' Same Next/Finish rules as the CheckedChanged handlers below, so keep both in step
            ' when an option's behaviour changes: Normal can only finish, Direccion must go on,
            ' and both Reformado options allow either.
            If radioNormal.Checked Then
                RaiseEvent DisableNext()
                RaiseEvent EnableFinish()
            ElseIf radioDireccion.Checked Then
                RaiseEvent EnableNext()
                RaiseEvent DisableFinish()
            ElseIf radioReformadoBasico.Checked Then
                RaiseEvent EnableNext()
                RaiseEvent EnableFinish()
            ElseIf radioReformadoEjecucion.Checked Then
                RaiseEvent EnableNext()
                RaiseEvent EnableFinish()
            End If

        Catch ex As LogSavedException
            ' A LogSavedException is shown with its message and not logged again, while any other
            ' exception is first written to the remote log and then reported with the default
            ' error text; the same pair of handlers repeats in the methods below.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when a button becomes checked and when it is unchecked, and these
    ''' handlers do not test Checked, so they raise the same events in both cases.
    ''' </summary>
    Private Sub radioNormal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioNormal.CheckedChanged
        Try
            RaiseEvent DisableNext()
            RaiseEvent EnableFinish()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub radioDireccion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioDireccion.CheckedChanged
        Try
            RaiseEvent EnableNext()
            RaiseEvent DisableFinish()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub radioModificacionProyectoNuevo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            RaiseEvent EnableNext()
            RaiseEvent DisableFinish()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Wired to radioReformadoBasico in spite of its name; both Reformado options enable Next and
    ''' Finish together.
    ''' </summary>
    Private Sub radioModificacionParcial_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioReformadoBasico.CheckedChanged
        Try
            RaiseEvent EnableNext()
            RaiseEvent EnableFinish()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub radioBasicoModificadoEjecucion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioReformadoEjecucion.CheckedChanged
        Try
            RaiseEvent EnableNext()
            RaiseEvent EnableFinish()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Key Resources Functions "
    ''' <summary>
    ''' The control's own title and labelTipoBaremacion share the key TextBaremacionTipo; the keys
    ''' are plain strings, so a rename in the resource pool must be matched here.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextBaremacionTipo"
        labelTipoBaremacion.ResourceKeyForText = "TextBaremacionTipo"
        radioNormal.ResourceKeyForText = "TextBaremacionNormal"
        radioDireccion.ResourceKeyForText = "TextBaremacionDireccion"
        radioReformadoBasico.ResourceKeyForText = "TextBaremacionModificacionParcial"
        radioReformadoEjecucion.ResourceKeyForText = "TextBaremacionBasicoModificadoEjecucion"
        labelDocumentoCodigo.ResourceKeyForText = "TextDocumento"
    End Sub
#End Region

#Region " System Multilanguage Functions "
    ''' <summary>
    ''' Only defers to the base class; this step adds no language handling of its own.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        MyBase.ChangeLanguage(oMultiLanguage)
    End Sub
#End Region

#Region " Interface Functions "
    ''' <summary>
    ''' Show and Hide change Visible, which raises VisibleChanged and so recomputes the wizard
    ''' buttons. The function returns Nothing.
    ''' </summary>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements Generic.UtilityForms.IWizardable.ChangeVisibility
        Try
            If bVisible Then
                Me.Show()
            Else
                Me.Hide()
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Maps the checked option to the next panel number: Normal leads to 4, while Direccion and
    ''' both Reformado options lead to 2. hChoices is not read. With no option checked, or after an
    ''' error, control falls through and the function returns the Integer default 0.
    ''' </summary>
    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements Generic.UtilityForms.IWizardable.GetNextPanel
        Try
            If radioNormal.Checked Then
                Return 4
            ElseIf radioDireccion.Checked Then
                Return 2
            ElseIf radioReformadoBasico.Checked Then
                Return 2
            ElseIf radioReformadoEjecucion.Checked Then
                Return 2
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' This step always goes back to panel 1.
    ''' </summary>
    Public Function GetPreviousPanel() As Integer Implements Generic.UtilityForms.IWizardable.GetPreviousPanel
        Try
            Return 1
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Title of the step, looked up in the resource pool; after an error the message is shown and
    ''' Nothing is returned.
    ''' </summary>
    Public Function GetName() As String Implements Generic.UtilityForms.IWizardable.GetName
        Try
            Return ResourcesPool.GetString("TextSeleccionarTipoBaremacion")
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Always accepts the step. Unlike the other interface methods it does not show errors: a
    ''' LogSavedException is rethrown as is, and any other exception is written to the remote log
    ''' and replaced by a new LogSavedException, so the caller receives an error that is already
    ''' logged.
    ''' </summary>
    Public Function ComprobarDatos() As Boolean Implements Generic.UtilityForms.IWizardable.ComprobarDatos
        Try
            Return True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Stores the checked option as a Utilidades.TipoBaremacion value under the same key that
    ''' SetUserChoice reads back. With no option checked the key keeps its previous value. The
    ''' function returns Nothing.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.GetUserChoice
        Try
            If radioNormal.Checked Then hChoices.Item("TIPO_BAREMACION") = Utilidades.TipoBaremacion.Normal
            If radioDireccion.Checked Then hChoices.Item("TIPO_BAREMACION") = Utilidades.TipoBaremacion.Direccion
            If radioReformadoBasico.Checked Then hChoices.Item("TIPO_BAREMACION") = Utilidades.TipoBaremacion.ReformadoBasico
            If radioReformadoEjecucion.Checked Then hChoices.Item("TIPO_BAREMACION") = Utilidades.TipoBaremacion.ReformadoEjecucion

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Loads the step from hChoices. If DATOSTECNICOS holds something other than a DataSet,
    ''' DirectCast fails and the outer handler shows the error before any option is touched.
    ''' </summary>
    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.SetUserChoice
        Try
            'Recogemos los datos tecnicos del proyecto
            m_dSetDatosTecnicos = DirectCast(hChoices.Item("DATOSTECNICOS"), DataSet)

            ' The document code is copied only when its key exists; otherwise the text box keeps
            ' what it showed before.
            If hChoices.ContainsKey("DATOSTECNICOSEXPEDIENTECODIGO") Then textboxDocumentoCodigo.Text = CType(hChoices("DATOSTECNICOSEXPEDIENTECODIGO"), String)

            ' Puts the document code box into edit display mode every time the step is loaded.
            ModoEdicion()

            ' Any failure in this block, such as a missing table, no rows or the field still
            ' Nothing, is caught and ignored, and the radio buttons keep the visibility they
            ' already had. Visibility is not reset first, so it carries over between calls. A
            ' missing setting concatenates as a lone comma and matches no id.
            Try
                ' The setting is a comma-separated list of title type ids, and every id must be
                ' followed by a comma. For example, with "3,7," the id 7 is found as ",7,". An id
                ' written last without a trailing comma is never matched.
                If ("," & System.Configuration.ConfigurationSettings.AppSettings("TitulosDocumentosDeModificados")).IndexOf("," & m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows.Item(0).Item("Id_Tipo_Documento_Titulo") & ",") >= 0 Then
                    radioReformadoBasico.Visible = True
                    radioReformadoEjecucion.Visible = True
                    radioDireccion.Visible = False
                End If

                ' Tested after the list for modified documents, so an id in both lists ends with
                ' radioDireccion shown and both Reformado options hidden. Example: with
                ' TitulosDocumentosDeDireccion set to "5," and Id_Tipo_Documento_Titulo 5, ",5,"
                ' is found at index 0. radioNormal is never hidden here.
                If ("," & System.Configuration.ConfigurationSettings.AppSettings("TitulosDocumentosDeDireccion")).IndexOf("," & m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows.Item(0).Item("Id_Tipo_Documento_Titulo") & ",") >= 0 Then
                    radioReformadoBasico.Visible = False
                    radioReformadoEjecucion.Visible = False
                    radioDireccion.Visible = True
                End If
            Catch exc As Exception

            End Try


            ' Runs after the visibility pass, so a saved choice is checked again even if its
            ' button was just hidden. Setting Checked raises that button's CheckedChanged handler,
            ' which updates Next and Finish. A value that matches no case leaves the current
            ' selection as it is.
            If hChoices.ContainsKey("TIPO_BAREMACION") Then
                Select Case hChoices.Item("TIPO_BAREMACION")
                    Case Utilidades.TipoBaremacion.Normal : radioNormal.Checked = True
                    Case Utilidades.TipoBaremacion.Direccion : radioDireccion.Checked = True
                    Case Utilidades.TipoBaremacion.ReformadoBasico : radioReformadoBasico.Checked = True
                    Case Utilidades.TipoBaremacion.ReformadoEjecucion : radioReformadoEjecucion.Checked = True
                End Select
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function
#End Region

#Region " Interface Events "
    '-----------------------------------------------------------------------------
    ' Evento lanzador cuando el botón Siguiente debe ser deshabilitado
    '-----------------------------------------------------------------------------
    ' Ref. interfaz       :   Generic.UtilityForms.IWizardable.DisableNext
    '-----------------------------------------------------------------------------
    Public Event DisableNext() Implements Generic.UtilityForms.IWizardable.DisableNext

    '-----------------------------------------------------------------------------
    ' Evento lanzador cuando el botón Anterior debe ser deshabilitado
    '-----------------------------------------------------------------------------
    ' Ref. interfaz       : Generic.UtilityForms.IWizardable.DisablePrevious
    '-----------------------------------------------------------------------------
    Public Event DisablePrevious() Implements Generic.UtilityForms.IWizardable.DisablePrevious

    '-----------------------------------------------------------------------------
    ' Evento lanzador cuando el botón Siguiente debe ser habilitado
    '-----------------------------------------------------------------------------
    ' Ref. interfaz       : Generic.UtilityForms.IWizardable.EnableNext
    '-----------------------------------------------------------------------------
    Public Event EnableNext() Implements Generic.UtilityForms.IWizardable.EnableNext

    '-----------------------------------------------------------------------------
    ' Evento lanzador cuando el botón Anterior debe ser habilitado
    '-----------------------------------------------------------------------------
    ' Ref. interfaz       : Generic.UtilityForms.IWizardable.EnablePrevious
    '-----------------------------------------------------------------------------
    Public Event EnablePrevious() Implements Generic.UtilityForms.IWizardable.EnablePrevious

    '-----------------------------------------------------------------------------
    ' Evento lanzador cuando el botón Finalizar debe ser deshabilitado
    '-----------------------------------------------------------------------------
    ' Ref. interfaz       :   Generic.UtilityForms.IWizardable.DisableFinish
    '-----------------------------------------------------------------------------
    Public Event DisableFinish() Implements Generic.UtilityForms.IWizardable.DisableFinish

    '-----------------------------------------------------------------------------
    ' Evento lanzador cuando el botón Finalizar debe ser habilitado
    '-----------------------------------------------------------------------------
    ' Ref. interfaz       : Generic.UtilityForms.IWizardable.EnableFinish
    '-----------------------------------------------------------------------------
    Public Event EnableFinish() Implements Generic.UtilityForms.IWizardable.EnableFinish

    '-----------------------------------------------------------------------------
    ' Evento lanzador cuando deba pasar a otro panel
    '-----------------------------------------------------------------------------
    ' Ref. interfaz       : Generic.UtilityForms.IWizardable.GoToPanel
    '-----------------------------------------------------------------------------
    Public Event GoToPanel(ByVal iPanel As Integer) Implements Generic.UtilityForms.IWizardable.GoToPanel
#End Region

#Region " Funciones "
    ''' <summary>
    ''' Changes only textboxDocumentoCodigo; SuspendLayout and ResumeLayout bracket the change so
    ''' layout is redone once afterwards.
    ''' </summary>
    Private Sub ModoEdicion()
        Try
            ' Realizamos el cambio en el sistema de edicion
            Me.SuspendLayout()
            textboxDocumentoCodigo.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.ResumeLayout()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ModoConsulta()
        Try
            Me.SuspendLayout()
            ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.ResumeLayout()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

End Class

' Implements one step of a wizard in which the user picks the kind of work (thematic group) for a
' new document on an existing expediente. The wizard host hands data in through SetUserChoice,
' which reads the expediente and type DataSets from the shared Hashtable and shows the expediente
' code, title and site. Checking a radio button stores a group id in m_iIdGrupoTematico.
' ComprobarDatos refuses to go on until one is checked, and GetUserChoice then writes the choice
' back into the Hashtable and passes both DataSets to Documento.GetPropiedadesDocumento.
' Navigation is fixed: next is panel 2 and previous is panel 1.
Imports Generic
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.UtilityForms

''' <summary>
''' Wizard panel hosted through IWizardable; the host calls SetUserChoice when showing it and
''' ComprobarDatos/GetUserChoice when leaving it, sharing state only through the Hashtable.
''' </summary>
Public Class WizardDocumentoNuevo1
    Inherits Gui.Forms.WinUserControl
    Implements Generic.UtilityForms.IWizardable
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' Events the host listens to for its navigation buttons; this panel raises only DisableFinish,
    ''' DisablePrevious and EnableNext, all from SetUserChoice.
    ''' </summary>
    Event DisableNext() Implements IWizardable.DisableNext
    Event DisablePrevious() Implements IWizardable.DisablePrevious
    Event EnableNext() Implements IWizardable.EnableNext
    Event EnablePrevious() Implements Generic.UtilityForms.IWizardable.EnablePrevious
    Event DisableFinish() Implements IWizardable.DisableFinish
    Event EnableFinish() Implements IWizardable.EnableFinish
    Event GoToPanel(ByVal iPanelIndex As Integer) Implements IWizardable.GoToPanel
    Event CancelWizard() Implements IWizardable.CancelWizard
    Event LaunchMDIAccion() Implements IWizardable.LaunchMDIAccion

    ''' <summary>
    ''' Type data taken from the "DOCUMENTONUEVOTIPOS" entry and passed untouched to
    ''' GetPropiedadesDocumento.
    ''' </summary>
    Dim m_dSetTipos As DataSet
    ''' <summary>
    ''' Must hold an "Expediente" table with at least one row, read at index 0 by SetUserChoice and
    ''' the help click; the "Direcciones" table is optional.
    ''' </summary>
    Dim m_dSetDatos As DataSet 'juntamos en un dataset los datos del expediente,las direcciones y los agentes
    Dim m_iIdExpediente As Integer
    ''' <summary>
    ''' Selected group as an integer from tiposGrupostematicos; stays 0 until a radio button is
    ''' checked, and 0 matches no enum case.
    ''' </summary>
    Dim m_iIdGrupoTematico As Integer
    ''' <summary>
    ''' Values written into the Hashtable as the thematic group id, so changing a number changes
    ''' what the next steps receive.
    ''' </summary>
    Private Enum tiposGrupostematicos
        Construccion = 1
        Demolicion = 2
        Legalizacion = 3
        Urbanismo = 4
        OtrosTrabajos = 5
        OtrosTramites = 6
    End Enum

    ''' <summary>
    ''' Resource keys are set after InitializeComponent because they target the designer-created
    ''' controls.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)
        'set tooltips and color
        SetResourceKeys()
    End Sub

    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' One handler for all six buttons; it rereads every button instead of using sender, so it
    ''' gives the same result whichever button raised the event, including the one being unchecked.
    ''' </summary>
    Private Sub rbt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        rbtProyectoConstruccion.CheckedChanged, _
        rbtDemolicion.CheckedChanged, _
        rbtLegalizacion.CheckedChanged, _
        rbtUrbanismo.CheckedChanged, _
        rbtotrosTrabajos.CheckedChanged, _
        rbtOtrosTramites.CheckedChanged
        ' If more than one button is checked, the first in this order wins; if none is, the
        ' previous value is kept. Example: checking rbtLegalizacion sets the field to 3.
        Try
            If rbtProyectoConstruccion.Checked = True Then
                m_iIdGrupoTematico = tiposGrupostematicos.Construccion
            ElseIf rbtDemolicion.Checked = True Then
                m_iIdGrupoTematico = tiposGrupostematicos.Demolicion
            ElseIf rbtLegalizacion.Checked = True Then
                m_iIdGrupoTematico = tiposGrupostematicos.Legalizacion
            ElseIf rbtUrbanismo.Checked = True Then
                m_iIdGrupoTematico = tiposGrupostematicos.Urbanismo
            ElseIf rbtotrosTrabajos.Checked = True Then
                m_iIdGrupoTematico = tiposGrupostematicos.OtrosTrabajos
            ElseIf rbtOtrosTramites.Checked = True Then
                m_iIdGrupoTematico = tiposGrupostematicos.OtrosTramites
            End If
        Catch exlog As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, exlog.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Opens context help in the default handler by starting a URL process, passing the form name,
    ''' help section, expediente and user identifiers as query parameters.
    ''' </summary>
    Private Sub PicAyuda_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkGruposTematicos.PicMouseClick
        Dim oColegiado As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Try
            Dim sFormulario As String = Me.Name
            ' Row 0 of "Expediente" must already be loaded by SetUserChoice; clicking before that
            ' fails on the Nothing DataSet and surfaces as a LogSavedException.
            Dim sIdExpediente As String = m_dSetDatos.Tables("Expediente").Rows(0)("Expediente_Codigo") 'Numero exp
            Dim iIdExpediente As Integer = m_dSetDatos.Tables("Expediente").Rows(0)("Id_Expediente")
            Dim iIdEntidadUsuario As Integer = EstadoDeUsuario.IdEntidadUsuario
            oColegiado = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
            ' The help URL includes NumColegiado only when this lookup returns a number above 0.
            Dim iNumColegiado As Integer = oColegiado.GetIdColegiadoActualFromIdEntidad(iIdEntidadUsuario)
            Dim sSeccion As String = ComponentesDeServidor.Constantes.SeccionesAyudaContextual.Construccion.ToString
            Dim sUrlAyudaCont As String
            ' Base URL and page come from two appSettings keys and are joined with no separator,
            ' so any slash must be part of the configured values.
            sUrlAyudaCont = Configuration.ConfigurationSettings.AppSettings.Get("UrlBaseAyudaContextual")
            sUrlAyudaCont += Configuration.ConfigurationSettings.AppSettings.Get("UrlAyudaContextual")
            sUrlAyudaCont += "?Formulario=" + sFormulario
            sUrlAyudaCont += "&Seccion=" + sSeccion
            sUrlAyudaCont += "&CodigoExpediente=" + sIdExpediente
            sUrlAyudaCont += "&IdExpediente=" + iIdExpediente.ToString
            sUrlAyudaCont += "&IdEntidadUsuario=" + iIdEntidadUsuario.ToString
            ' Example: with IdExpediente 57, IdEntidadUsuario 12 and colegiado 0, the query ends
            ' "&IdExpediente=57&IdEntidadUsuario=12" and has no NumColegiado part.
            If iNumColegiado > 0 Then
                sUrlAyudaCont = sUrlAyudaCont + "&NumColegiado=" + iNumColegiado.ToString
            End If
            ' The values are appended without URL encoding, so a code or form name containing '&'
            ' or spaces changes the query as sent.
            Process.Start(sUrlAyudaCont)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oColegiado = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Only keys are assigned here; the base control resolves the text through ResourcesPool.
    ''' Tooltips are resolved now, so they keep the language active at this moment.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Me.Text = ResourcesPool.GetString("TextFormWizardDocumentoNuevo")
        picConstruccion.ResourceKeyForImage = "imgAsistenteConstruccion"
        picDemolicion.ResourceKeyForImage = "imgAsistenteDemolicion"
        picLegalizacion.ResourceKeyForImage = "imgAsistenteLegalizacion"
        picUrbanismo.ResourceKeyForImage = "imgAsistenteurbanismo"
        picOtrosTrabajos.ResourceKeyForImage = "imgAsistenteotrostrabajos"
        picOtrosTramites.ResourceKeyForImage = "imgAsistenteotrostramites"
        chkGruposTematicos.ResourceKeyForText = "TextSeleccionarTipoTrabajoProfesional"
        labelObra.ResourceKeyForText = "TextObra"
        labelSituacion.ResourceKeyForText = "TextSituacionEtiquetasExpediente"
        labelObraValor.ResourceKeyForText = "TextVacio"
        labelSituacionValor.ResourceKeyForText = "TextVacio"
        labelEdificacion.ResourceKeyForText = "TextWizardEdificacion"
        labelUrbanismo.ResourceKeyForText = "TextUrbanismo"
        labelOtrosTrabajos.ResourceKeyForText = "TextOtrosTrabajosProfesionales"
        labelOtrosTramites.ResourceKeyForText = "TextOtrosTramites"
        rbtProyectoConstruccion.ResourceKeyForText = "TextProyectosConstruccion"
        rbtDemolicion.ResourceKeyForText = "TextProyectosDemolicion"
        rbtLegalizacion.ResourceKeyForText = "TextExpedientesLegalizacion"
        rbtUrbanismo.ResourceKeyForText = "TextUrbanismo"
        rbtotrosTrabajos.ResourceKeyForText = "TextOtrosTrabajosProfesionales"
        rbtOtrosTramites.ResourceKeyForText = "TextOtrosTramites"
        ' Tooltip texts are set for the Edificacion, Urbanismo and OtrosTrabajos items; no tooltip
        ' is set for labelOtrosTramites or rbtOtrosTramites.
        ToolTipPaso1.SetToolTip(labelEdificacion, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextDescripcionEdificacion")))
        ToolTipPaso1.SetToolTip(rbtProyectoConstruccion, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextDescripcionProyectosConstruccion")))
        ToolTipPaso1.SetToolTip(rbtDemolicion, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextDescripcionProyectosDemolicion")))
        ToolTipPaso1.SetToolTip(rbtLegalizacion, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextDescripcionExpedientesLegalizacion")))
        ToolTipPaso1.SetToolTip(labelUrbanismo, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextDescripcionUrbanismo")))
        ToolTipPaso1.SetToolTip(rbtUrbanismo, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextDescripcionUrbanismo")))
        ToolTipPaso1.SetToolTip(labelOtrosTrabajos, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextDescripcionOtrosTrabajos")))
        ToolTipPaso1.SetToolTip(rbtotrosTrabajos, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextDescripcionOtrosTrabajos")))
    End Sub
    'Cambia el literal del Fichero de recursos de los controles del formulario.
    Public Overloads Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        MyBase.ChangeLanguage(oMultiLanguage)
    End Sub
    ''' <summary>
    ''' Returns nothing; the host uses it only to show or hide the panel.
    ''' </summary>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements IWizardable.ChangeVisibility
        Try
            If bVisible Then
                Me.Show()
            Else
                Me.Hide()
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Always goes to panel 2, whatever the Hashtable holds or which group is chosen.
    ''' </summary>
    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements IWizardable.GetNextPanel
        Try
            Return 2
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Always returns panel 1, although SetUserChoice disables the Previous button.
    ''' </summary>
    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Try
            Return 1
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    Public Function GetName() As String Implements IWizardable.GetName
        Try
            Return ResourcesPool.GetString("TextSeleccionarTipoDocumentacion")
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Called before leaving the panel; shows a message and returns False when none of the six
    ''' buttons is checked.
    ''' </summary>
    Public Function ComprobarDatos() As Boolean Implements IWizardable.ComprobarDatos
        Try
            If Not rbtProyectoConstruccion.Checked And Not rbtDemolicion.Checked And Not rbtLegalizacion.Checked And Not rbtUrbanismo.Checked And Not rbtotrosTrabajos.Checked And Not rbtOtrosTramites.Checked Then
                Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSelTipoTramite"))
                Return False
            End If
            Return True
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Writes the choice into the shared Hashtable that the later panels read; the function's own
    ''' return value is always Nothing.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements IWizardable.GetUserChoice
        Dim oDocumento As Documento
        Try
            ' Keys read by later steps: the group id, panel 1 as the source panel, and DBNull for
            ' the expediente and document to modify, which marks a new document rather than an
            ' edit.
            hChoices("DOCUMENTONUEVOTIPOGRUPOTEMATICO") = m_iIdGrupoTematico
            hChoices("DOCUMENTONUEVOPANELPREVIO") = 1
            hChoices("DOCUMENTONUEVOEXPMODIFICAR") = DBNull.Value
            hChoices("DOCUMENTONUEVODOCMODIFICAR") = DBNull.Value
            oDocumento = New Documento
            ' Receives the Hashtable as well, so it may add further entries for the later panels;
            ' it runs after the keys above are set.
            oDocumento.GetPropiedadesDocumento(m_dSetDatos, m_dSetTipos, m_iIdGrupoTematico, hChoices, ResourcesPool.ActualLanguage)
        Catch exlog As Log.LogSavedException
            Throw exlog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If oDocumento IsNot Nothing Then
                oDocumento = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Two modes: a first entry loads the datasets and labels, while a return from panel 2 only
    ''' re-checks the button saved in m_iIdGrupoTematico, which this control keeps between visits.
    ''' </summary>
    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements IWizardable.SetUserChoice
        Try
            ' Any value other than 2, including the 1 that GetUserChoice stores, reloads the data
            ' from the Hashtable.
            If hChoices("DOCUMENTONUEVOPANELPREVIO") <> 2 Then 'si la busqueda la hemos hecho desde la anterior pagina
                m_dSetTipos = hChoices("DOCUMENTONUEVOTIPOS")
                m_dSetDatos = hChoices("DOCUMENTONUEVODATOS")
                m_iIdExpediente = hChoices("DOCUMENTONUEVOEXPEDIENTE")
                ' Puts the header's picture 24 pixels in from its right edge; the header stays
                ' checked with its box hidden, so it acts as a caption whose picture opens help.
                chkGruposTematicos.PictureLocation = New Point(chkGruposTematicos.Size.Width - 24, 0)
                chkGruposTematicos.PictureTag = ""
                chkGruposTematicos.Checked = True
                chkGruposTematicos.CheckVisible = False
                ' Shows "code - title" from row 0; this throws if the "Expediente" table is
                ' missing or empty.
                labelObraValor.Text = m_dSetDatos.Tables("Expediente").Rows(0)("Expediente_Codigo") & " - " & m_dSetDatos.Tables("Expediente").Rows(0)("Titulo") 'Numero exp + Titulo
                ' The site label is filled only when "Direcciones" exists and has rows; otherwise
                ' it keeps its previous text.
                If Not m_dSetDatos.Tables("Direcciones") Is Nothing AndAlso m_dSetDatos.Tables("Direcciones").Rows.Count > 0 Then
                    labelSituacionValor.Text = m_dSetDatos.Tables("Direcciones").Rows(0)("Emplazamiento")
                End If
                labelEdificacion.BackColor = Color.FromArgb(252, 253, 253)
                labelUrbanismo.BackColor = Color.FromArgb(252, 253, 253)
                labelOtrosTrabajos.BackColor = Color.FromArgb(252, 253, 253)
                labelOtrosTramites.BackColor = Color.FromArgb(252, 253, 253)
            Else
                ' Checking the button fires rbt_CheckedChanged, which writes the same value back.
                ' For example, 3 checks rbtLegalizacion and the field stays 3; with 0 nothing is
                ' checked.
                Select Case m_iIdGrupoTematico
                    Case tiposGrupostematicos.Construccion
                        rbtProyectoConstruccion.Checked = True
                    Case tiposGrupostematicos.Demolicion
                        rbtDemolicion.Checked = True
                    Case tiposGrupostematicos.Legalizacion
                        rbtLegalizacion.Checked = True
                    Case tiposGrupostematicos.Urbanismo
                        rbtUrbanismo.Checked = True
                    Case tiposGrupostematicos.OtrosTrabajos
                        rbtotrosTrabajos.Checked = True
                    Case tiposGrupostematicos.OtrosTramites
                        rbtOtrosTramites.Checked = True
                End Select
            End If
            ' Runs in both modes, leaving Finish and Previous disabled and Next enabled even
            ' before a group is chosen; ComprobarDatos is what blocks moving on without one.
            RaiseEvent DisableFinish()
            RaiseEvent DisablePrevious()
            RaiseEvent EnableNext()
        Catch exlog As Log.LogSavedException
            Throw exlog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

End Class

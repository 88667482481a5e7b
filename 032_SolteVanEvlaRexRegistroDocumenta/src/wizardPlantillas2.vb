' A wizard step that receives a list of templates, lets the user reorder them, and builds a single
' RTF preview by joining each template's file in list order. SetUserChoice loads the list from the
' "DATOS_PLANTILLAS" entry of the shared choices Hashtable and builds the preview. The up and down
' buttons move the selected item and rebuild the preview. GetUserChoice writes the current order
' and the last built RTF back under "DATOS_PLANTILLAS_ORDENADAS" and "DATOS_TEXTO_RTF". Each
' wizard method and handler catches its own exceptions, logs generic ones remotely and shows a
' message box instead of rethrowing.
Imports System.Data.SqlClient

Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.DataManager
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad

''' <summary>
''' Segundo paso para cambiar el orden de las plantillas que componen un documento
''' </summary>
Public Class wizardPlantillas2
    Inherits Gui.Forms.WinUserControl
    Implements Generic.UtilityForms.IWizardable, Generic.Resources.IResourceKeys

#Region "Atributos"
    Dim m_iIdExpediente As Integer
    Dim m_iIdDocumento As Integer
    Dim m_dSetPlantillas As DataSet
    ''' <summary>
    ''' After SetUserChoice this is the very ArrayList stored in hChoices("DATOS_PLANTILLAS"), since
    ''' the cast copies only the reference, so clearing or filling it also changes that entry.
    ''' </summary>
    Dim m_oArrayPlantillasSeleccionadas As ArrayList
    ''' <summary>
    ''' RTF of the last preview built by ActualizarVistaPrevia; it stays Nothing until a preview has
    ''' been built.
    ''' </summary>
    Dim m_sTextoRTF As String

#End Region

#Region "Eventos públicos"
    Public Event DisableNext As Generic.UtilityForms.IWizardable.DisableNextEventHandler Implements Generic.UtilityForms.IWizardable.DisableNext
    Public Event DisablePrevious As Generic.UtilityForms.IWizardable.DisablePreviousEventHandler Implements Generic.UtilityForms.IWizardable.DisablePrevious
    Public Event EnableNext As Generic.UtilityForms.IWizardable.EnableNextEventHandler Implements Generic.UtilityForms.IWizardable.EnableNext
    Public Event EnablePrevious As Generic.UtilityForms.IWizardable.EnablePreviousEventHandler Implements Generic.UtilityForms.IWizardable.EnablePrevious
    Public Event DisableFinish As Generic.UtilityForms.IWizardable.DisableFinishEventHandler Implements Generic.UtilityForms.IWizardable.DisableFinish
    Public Event EnableFinish As Generic.UtilityForms.IWizardable.EnableFinishEventHandler Implements Generic.UtilityForms.IWizardable.EnableFinish
    Public Event GoToPanel As Generic.UtilityForms.IWizardable.GoToPanelEventHandler Implements Generic.UtilityForms.IWizardable.GoToPanel
    ' Steps of this wizard neither cancel it nor launch an action, and check nothing before Next.
    Public Event CancelWizard() Implements Generic.UtilityForms.IWizardable.CancelWizard
    Public Event LaunchMDIAccion() Implements Generic.UtilityForms.IWizardable.LaunchMDIAccion
    Public Function ComprobarDatos() As Boolean Implements Generic.UtilityForms.IWizardable.ComprobarDatos
        Return True
    End Function
#End Region

#Region "Constantes"
    Private Const KEY_NOMBRE_WIZARD As String = "TextWizardPlantillas"
    Private Const KEY_TEXTO_BOTON_ABAJO As String = "TextAbajo"
    Private Const KEY_TEXTO_BOTON_ARRIBA As String = "TextArriba"
    Private Const KEY_TEXTO_SELECCION_ORDEN_PLANTILLAS As String = "TextSeleccionarOrdenPlantillas"
    Private Const KEY_TEXTO_VISTA_PREVIA As String = "TextVistaPrevia"

    ''' <summary>
    ''' Configuration key whose value, resolved to an absolute directory, is the folder of existing
    ''' templates' .rtf files.
    ''' </summary>
    Private Const KEY_CONFIG_RUTA_PLANTILLAS As String = "TemplatePath"


    ''' <summary>
    ''' Short title returned by GetName.
    ''' </summary>
    Private Const KEY_TEXTO_SELECCION_ORDEN_PLANTILLAS_CORTO As String = "TextOrdenPlantillas"
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        ' Errors during construction are reported in a message box, so the control is still
        ' created even if resource setup fails.
        Try
            'El llamar a este método es necesario para el Diseñador de Windows Forms.
            InitializeComponent()

            ' Created here so that GetUserChoice can call Clear even when SetUserChoice never
            ' received a "DATOS_PLANTILLAS" entry.
            m_oArrayPlantillasSeleccionadas = New ArrayList

            'Cargamos las keys de los recursos para la universalidad del programa
            Me.SetResourceKeys()

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch eGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(eGeneric)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region "Eventos"
    ''' <summary>
    ''' Metodo para cambiar la visibilidad de todos los controles 
    ''' del wizard.
    ''' </summary>
    ''' <param name="bVisible">True si se debe mostrar, false si se debe ocultar</param>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) Implements Generic.UtilityForms.IWizardable.ChangeVisibility

        Try
            ' Finish is disabled in both branches, so this step never allows the wizard to finish;
            ' when shown it enables both Previous and Next.
            If (bVisible) Then
                Me.Show()

                RaiseEvent DisableFinish()
                RaiseEvent EnablePrevious()
                RaiseEvent EnableNext()

            Else
                Me.Hide()

                RaiseEvent DisableFinish()
                RaiseEvent DisablePrevious()
                RaiseEvent DisableNext()

            End If
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch eGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(eGeneric)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el nombre del wizard que se va a mostrar
    ''' </summary>
    ''' <returns>Nombre del wizard</returns>
    Public Function GetName() As String Implements Generic.UtilityForms.IWizardable.GetName

        Try
            ' If the resource lookup throws, the error is shown and the function returns Nothing.
            GetName = ResourcesPool.GetString(KEY_TEXTO_SELECCION_ORDEN_PLANTILLAS_CORTO)
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch eGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(eGeneric)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el id del panel al que se pasa por orden del 
    ''' wizard
    ''' </summary>
    ''' <returns>Identificador del panel</returns>
    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements Generic.UtilityForms.IWizardable.GetNextPanel

        Try
            ' The next panel is always 3, whatever hChoices holds.
            GetNextPanel = 3
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch eGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(eGeneric)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el id del panel al que se pasa por orden del 
    ''' wizard
    ''' </summary>
    ''' <returns>Identificador del panel</returns>
    Public Function GetPreviousPanel() As Integer Implements Generic.UtilityForms.IWizardable.GetPreviousPanel

        Try
            ' Going back always leads to panel 1.
            GetPreviousPanel = 1
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch eGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(eGeneric)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene las elecciones que se han hecho en el wizard. 
    ''' Estas elecciones son devueltas en un Hashtable cuyo Key
    ''' en forma de cadena de texto describe el tipo de selección
    ''' y el valor es un objeto
    ''' </summary>
    ''' <returns>Selecciones hechas en el wizard</returns>
    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object _
                                    Implements Generic.UtilityForms.IWizardable.GetUserChoice
        Dim i As Integer
        Dim oPlantilla As Plantilla
        Try
            ' Rebuilt from the list box on every call, so it reflects the order after any moves;
            ' because of the shared reference, "DATOS_PLANTILLAS" ends up with the same ordered
            ' contents.
            m_oArrayPlantillasSeleccionadas.Clear()
            ' Index 0 of the list box becomes element 0 of the ordered list.
            For i = 0 To listBoxPlantillas.Items.Count - 1
                oPlantilla = listBoxPlantillas.Items(i)
                m_oArrayPlantillasSeleccionadas.Add(oPlantilla)
            Next

            ' Overwriting an existing key instead of calling Add avoids Hashtable's duplicate-key
            ' exception when the user comes back to this step.
            If Not hChoices.ContainsKey("DATOS_PLANTILLAS_ORDENADAS") Then
                hChoices.Add("DATOS_PLANTILLAS_ORDENADAS", m_oArrayPlantillasSeleccionadas)
            Else
                hChoices("DATOS_PLANTILLAS_ORDENADAS") = m_oArrayPlantillasSeleccionadas
            End If

            ' The stored RTF may be Nothing if no preview was ever built. The function itself
            ' returns Nothing; its result reaches the caller only through hChoices.
            If Not hChoices.ContainsKey("DATOS_TEXTO_RTF") Then
                hChoices.Add("DATOS_TEXTO_RTF", m_sTextoRTF)
            Else
                hChoices("DATOS_TEXTO_RTF") = m_sTextoRTF
            End If

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch eGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(eGeneric)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) Implements Generic.UtilityForms.IWizardable.SetUserChoice
        Dim i As Integer
        Dim oEstructuraDocumental As New EstructuraDocumental
        'Guarda provisionalmente todas las plantillas disponibles en el servidor
        Dim oPlantillaProvisional As Plantilla

        Try
            ' Without a "DATOS_PLANTILLAS" entry, the list box, the stored list and the preview
            ' keep whatever they held before.
            If (hChoices.ContainsKey("DATOS_PLANTILLAS")) Then
                'Y las cargamos en el list box correspondiente
                Me.listBoxPlantillas.Items.Clear()
                m_oArrayPlantillasSeleccionadas = CType(hChoices("DATOS_PLANTILLAS"), ArrayList)
                ' CheckedList is turned off before any items are added.
                listBoxPlantillas.CheckedList = False
                For i = 0 To m_oArrayPlantillasSeleccionadas.Count - 1
                    oPlantillaProvisional = m_oArrayPlantillasSeleccionadas(i)
                    listBoxPlantillas.AddItem(oPlantillaProvisional)
                Next i
                ' The preview is built at once, so the RTF string matches the incoming order even
                ' if the user never presses up or down.
                Me.ActualizarVistaPrevia()

            End If
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch eGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(eGeneric)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Function

#End Region


#Region "Métodos privados"
    ''' <summary>
    ''' Establece las keys para los recursos asignados al usercontrol
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Only the two labels get resource keys here; no keys are assigned for the up and down
        ' buttons.
        Try
            'Textos
            labelDescripcionPaso2.ResourceKeyForText = KEY_TEXTO_SELECCION_ORDEN_PLANTILLAS
            labelVistaPrevia.ResourceKeyForText = KEY_TEXTO_VISTA_PREVIA

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch eGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(eGeneric)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonArriba_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonUp.Click
        Dim iIndex As Integer
        Dim oPlantilla As Plantilla

        Try

            If listBoxPlantillas.SelectedItem IsNot Nothing Then
                oPlantilla = listBoxPlantillas.SelectedItem

                'Insertamos la plantilla seleccionada en la posición anterior
                If listBoxPlantillas.SelectedIndex > 0 Then
                    iIndex = listBoxPlantillas.SelectedIndex - 1
                    listBoxPlantillas.ClearSelected()
                    listBoxPlantillas.Items.Remove(oPlantilla)
                    listBoxPlantillas.Items.Insert(iIndex, oPlantilla)
                    ' Lo volvemos a seleccionar
                    listBoxPlantillas.SelectedIndex = iIndex
                End If

                ' This call lies outside the index check, so it runs on every click that has a
                ' selection, whether or not the item moved.
                Me.ActualizarVistaPrevia()
            End If

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch eGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(eGeneric)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAbajo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonDown.Click
        Dim iIndex As Integer
        Dim oPlantilla As Plantilla

        Try
            If listBoxPlantillas.SelectedItem IsNot Nothing Then
                oPlantilla = listBoxPlantillas.SelectedItem
                ' The last item cannot move down, and in that case the preview is not rebuilt. For
                ' example, with 4 items and index 1 selected, removal leaves 3 items and inserting
                ' at index 2 places it after its former neighbour.
                If listBoxPlantillas.SelectedIndex < listBoxPlantillas.Items.Count - 1 Then
                    iIndex = listBoxPlantillas.SelectedIndex + 1

                    listBoxPlantillas.ClearSelected()
                    listBoxPlantillas.Items.Remove(oPlantilla)
                    listBoxPlantillas.Items.Insert(iIndex, oPlantilla)

                    listBoxPlantillas.SelectedIndex = iIndex
                    ' Unlike the up button, the preview is rebuilt only when an item actually
                    ' moved.
                    Me.ActualizarVistaPrevia()
                End If
            End If
        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch eGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(eGeneric)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the preview from scratch in list-box order and stores the resulting RTF for
    ''' GetUserChoice. If any file fails to load, the error is shown, the preview is left partly
    ''' built and m_sTextoRTF keeps its previous value.
    ''' </summary>
    Private Sub ActualizarVistaPrevia()
        Dim i As Integer
        Dim oPlantilla As Plantilla
        ' Hidden loader box: each template file is loaded into it and moved into the visible
        ' preview through the system clipboard, replacing whatever the clipboard held.
        Dim rtb As New System.Windows.Forms.RichTextBox
        Dim sRutaPlantilla As String

        Try
            ' The preview is made editable only while it is rebuilt; the Finally block sets it
            ' read-only again on every path.
            richTextVistaPrevia.ReadOnly = False
            richTextVistaPrevia.SuspendLayout()
            richTextVistaPrevia.Clear()
            For i = 0 To listBoxPlantillas.Items.Count - 1
                oPlantilla = listBoxPlantillas.Items(i)
                ' Existing templates are located as the configured template folder plus "\" plus
                ' RutaFicheroRTF plus ".rtf". For example, a folder of C:\T and a name of carta
                ' give C:\T\carta.rtf. Otherwise the template's ToString value is used as the full
                ' path.
                If oPlantilla.EsPlantillaExistente Then
                    sRutaPlantilla = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CONFIG_RUTA_PLANTILLAS) & "\"
                    sRutaPlantilla = sRutaPlantilla & oPlantilla.RutaFicheroRTF & ".rtf"
                Else
                    sRutaPlantilla = oPlantilla.ToString
                End If
                ' LoadFile replaces the loader's whole content, so each pass copies only the
                ' current template.
                rtb.LoadFile(sRutaPlantilla)
                rtb.SelectAll()
                rtb.Copy()
                ' Rtf.Length counts the RTF markup and exceeds the text length; a caret position
                ' past the end of the text is placed at the end, so each paste appends after the
                ' previous template.
                richTextVistaPrevia.SelectionStart = richTextVistaPrevia.Rtf.Length

                richTextVistaPrevia.Paste()
            Next
            richTextVistaPrevia.SelectionStart = richTextVistaPrevia.Rtf.Length

            'Guardamos la plantilla actualizada con las secciones en RTF
            m_sTextoRTF = richTextVistaPrevia.Rtf

        Catch eLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLogSaved.Message)
        Catch eGeneric As Exception
            LogClient.SaveErrorInRemoteLogFile(eGeneric)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            richTextVistaPrevia.ReadOnly = True
            richTextVistaPrevia.ResumeLayout()
            ' The loader box is disposed in Finally so it is released even when loading a file
            ' fails.
            rtb.Dispose()
        End Try
    End Sub

#End Region

End Class

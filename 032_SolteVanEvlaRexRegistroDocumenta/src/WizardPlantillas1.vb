' Implements one wizard step that lets the user pick document templates for the ids passed in the
' wizard's shared Hashtable, and hands the choice back through that same table. SetUserChoice
' loads the templates from EstructuraDocumental.DamePlantillas into an obligatory list and an
' optional list, then reselects optional ones saved earlier under "DATOS_PLANTILLAS".
' GetUserChoice rebuilds a list of Plantilla objects from the obligatory rows, the selected
' optional rows and the RTF files added with the Buscar button, and stores it under that key.
' Loading, showing, both buttons and optional-list selection changes all end in
' CheckNextButtonStatus, which raises EnableNext or DisableNext for the host wizard. Each method
' catches its own exceptions and shows an error instead of rethrowing.
Option Strict On
Option Explicit On 

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion

Imports Gui
Imports Gui.Forms
Imports Gui.UserControls

Imports Generic.Resources
Imports Generic.DataManager
Imports Generic.Log
Imports Generic.Log.Client

Imports SolteVan.Recursos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Avisos

Imports Generic.UtilityForms
Imports TXTextControl
Imports Generic.Binarios



Partial Public Class WizardPlantillas1
    Implements IWizardable, IResourceKeys

    ''' <summary>
    ''' Read from hChoices in SetUserChoice and passed to DamePlantillas together with the current
    ''' language.
    ''' </summary>
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    ''' <summary>
    ''' DataSet returned by DamePlantillas; its "Plantillas" table backs both template lists through
    ''' two separately filtered DataViews.
    ''' </summary>
    Private m_dSetPlantillas As DataSet
    ''' <summary>
    ''' List of Plantilla objects handed to the wizard. Once SetUserChoice finds a saved choice,
    ''' this field refers to the same ArrayList stored in hChoices, so the Clear in GetUserChoice
    ''' empties that stored entry before refilling it.
    ''' </summary>
    Private m_oArrayPlantillasSeleccionadas As ArrayList

    'Cadenas de texto que se utilizan en los distintos controles del formularioas
    Const KEY_NOMBRE_WIZARD As String = "TextWizardPlantillas"

    ''' <summary>
    ''' Resource keys resolved through ResourcesPool; the short selection text also serves as the
    ''' step name in GetName and as the form's own text.
    ''' </summary>
    Const KEY_TEXTO_SELECCION_PLANTILLAS As String = "TextSeleccionPlantillas"
    Const KEY_TEXTO_SELECCION_PLANTILLAS_CORTO As String = "TextSeleccionPlantillasCorto"
    Const KEY_TEXTO_PLANTILLAS_OBLIGATORIAS As String = "TextPlantillasObligatorias"
    Const KEY_TEXTO_PLANTILLAS_OPTATIVAS As String = "TextPlantillasOptativas"
    Const KEY_TEXTO_PLANTILLAS_USUARIO As String = "TextPlantillasUsuario"
    Const KEY_TEXTO_BOTON_ELIMINAR As String = "TextEliminar"
    Const KEY_TEXTO_BOTON_BUSCAR As String = "TextBuscar"

    '
    'Declaración de constantes de control del wizard
    '
    Const NOMBRE_FICHERO As String = "Descripcion"
    ''' <summary>
    ''' Column names of the "Plantillas" table: the id is the ValueMember and the key used to match
    ''' saved choices, the name is what both lists display, and NOMBRE_FICHERO is the column copied
    ''' into RutaFicheroRTF.
    ''' </summary>
    Const NOMBRE_DESCRIPCION_PLANTILLA As String = "nombre"
    Const NOMBRE_ID_PLANTILLA As String = "id_plantilla"

    ''' <summary>
    ''' Raised so the host wizard can switch its navigation buttons on or off to match this step's
    ''' state.
    ''' </summary>
    Public Event EnableNext() Implements Generic.UtilityForms.IWizardable.EnableNext
    Public Event DisableNext() Implements Generic.UtilityForms.IWizardable.DisableNext
    Public Event EnablePrevious() Implements Generic.UtilityForms.IWizardable.EnablePrevious
    Public Event DisablePrevious() Implements Generic.UtilityForms.IWizardable.DisablePrevious
    Public Event EnableFinish() Implements Generic.UtilityForms.IWizardable.EnableFinish
    Public Event DisableFinish() Implements Generic.UtilityForms.IWizardable.DisableFinish
    '
    'Evento para llevar a un panel determinado
    '
    Public Event GoToPanel(ByVal iPanel As Integer) Implements IWizardable.GoToPanel
    ' Steps of this wizard neither cancel it nor launch an action, and check nothing before Next.
    Public Event CancelWizard() Implements Generic.UtilityForms.IWizardable.CancelWizard
    Public Event LaunchMDIAccion() Implements Generic.UtilityForms.IWizardable.LaunchMDIAccion
    Public Function ComprobarDatos() As Boolean Implements Generic.UtilityForms.IWizardable.ComprobarDatos
        Return True
    End Function

    ''' <summary>
    ''' The ArrayList is created here so GetUserChoice can call Clear on it even when SetUserChoice
    ''' never found a saved list to reuse.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try
            '
            'Inicializar componentes
            '
            InitializeComponent()
            '
            'Crear los objetos que también se deben inicializar
            '
            m_oArrayPlantillasSeleccionadas = New ArrayList
            '
            'Establecer las Claves de recursos de todos los controles de la pantalla
            '
            Me.SetResourceKeys()
        Catch oException As LogSavedException
            ' A LogSavedException only has its message shown, while any other exception is first
            ' sent to SaveErrorInRemoteLogFile and then reported with the default error text;
            ' every method in the class follows this pattern.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '
    'Implementación de la interfaz IWizardable
    '
    Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements Generic.UtilityForms.IWizardable.ChangeVisibility
        Try
            ' Showing keeps Previous and Finish disabled and lets CheckNextButtonStatus decide
            ' Next from the current lists; hiding turns all three off. The function returns
            ' Nothing in both branches.
            If bVisible Then 'Mostramos el wizard
                Me.Show()
                RaiseEvent DisableFinish()
                RaiseEvent DisablePrevious()
                CheckNextButtonStatus()
            Else
                Me.Hide()
                RaiseEvent DisableFinish()
                RaiseEvent DisablePrevious()
                RaiseEvent DisableNext()
            End If
        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function


    Public Function GetName() As String Implements Generic.UtilityForms.IWizardable.GetName
        Try
            ' If the lookup throws, the error is shown and the function returns Nothing.
            Return ResourcesPool.GetString(KEY_TEXTO_SELECCION_PLANTILLAS_CORTO)
        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    '
    'Indicamos cuál es el siguiente panel
    '
    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements Generic.UtilityForms.IWizardable.GetNextPanel
        Try
            ' The next panel is always 2, whatever hChoices holds.
            Return 2
        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    '
    'Indicamos cuál es el panel previo
    '
    Public Function GetPreviousPanel() As Integer Implements Generic.UtilityForms.IWizardable.GetPreviousPanel
        Try
            ' The previous panel is fixed at 0, even though Previous is kept disabled while this
            ' step is shown.
            Return 0
        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function GetUserChoice(ByVal hChoices As Hashtable) As Object Implements Generic.UtilityForms.IWizardable.GetUserChoice
        Dim oDataRowView As DataRowView
        Dim iIndiceGenerico As Integer
        Dim oPlantilla As Plantilla

        Try
            ' Clearing first makes each call rebuild the list from the controls instead of
            ' appending to an earlier result.
            m_oArrayPlantillasSeleccionadas.Clear()
            '
            'Agregamos al principio las plantillas obligatorias
            '
            For iIndiceGenerico = 0 To listBoxPlObligatorias.Items.Count - 1
                ' Every row of the obligatory list is taken, selected or not. Example: 2
                ' obligatory rows, 1 of 3 optional rows selected and 1 user file give 4 entries,
                ' in that order.
                oDataRowView = DirectCast(listBoxPlObligatorias.Items(iIndiceGenerico), DataRowView)

                oPlantilla = New Plantilla(CInt(oDataRowView.Item(NOMBRE_ID_PLANTILLA)), _
                                            CStr(oDataRowView.Item(NOMBRE_DESCRIPCION_PLANTILLA)))
                oPlantilla.RutaFicheroRTF = CStr(oDataRowView.Item(NOMBRE_FICHERO))
                m_oArrayPlantillasSeleccionadas.Add(oPlantilla)
            Next
            '
            'Agregamos las plantillas opcionales
            '
            For iIndiceGenerico = 0 To listBoxPlOpcionales.SelectedItems.Count - 1
                ' Only the rows the user selected in the optional list are added.
                oDataRowView = DirectCast(listBoxPlOpcionales.SelectedItems(iIndiceGenerico), DataRowView)

                oPlantilla = New Plantilla(CInt(oDataRowView.Item(NOMBRE_ID_PLANTILLA)), _
                                            CStr(oDataRowView.Item(NOMBRE_DESCRIPCION_PLANTILLA)))
                oPlantilla.RutaFicheroRTF = CStr(oDataRowView.Item(NOMBRE_FICHERO))
                m_oArrayPlantillasSeleccionadas.Add(oPlantilla)
            Next
            '
            'Agregamos las plantillas creadas por el  usuario
            '
            For iIndiceGenerico = 0 To listBoxPlantillasPropias.Items.Count - 1
                ' The user list holds Plantilla objects directly, not DataRowViews, so they are
                ' cast back and their path is taken from ToString.
                oPlantilla = CType(listBoxPlantillasPropias.Items(iIndiceGenerico), Plantilla)
                oPlantilla.RutaFicheroRTF = oPlantilla.ToString
                m_oArrayPlantillasSeleccionadas.Add(oPlantilla)
            Next
            '
            'Guardamos los datos en la tabla hash
            '
            If Not (hChoices.ContainsKey("DATOS_PLANTILLAS")) Then
                hChoices.Add("DATOS_PLANTILLAS", m_oArrayPlantillasSeleccionadas)
            Else
                hChoices.Item("DATOS_PLANTILLAS") = m_oArrayPlantillasSeleccionadas
            End If

        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    '
    'Rellena las opciones mostradas para el usuario
    '
    Public Function SetUserChoice(ByVal hChoices As Hashtable) As Object Implements Generic.UtilityForms.IWizardable.SetUserChoice
        Dim oDataView As DataView
        Dim oDataViewPlantillas As DataView
        Dim iIndiceGenerico As Integer
        Dim iIndicePlantilla As Integer
        Dim oEstructuraDocumental As New EstructuraDocumental
        Dim oPlantilla As Plantilla

        Try
            '
            'Deshabilitar la presentación mientras se efectúan los cambios
            '
            listBoxPlObligatorias.SuspendLayout()
            listBoxPlOpcionales.SuspendLayout()
            listBoxPlantillasPropias.SuspendLayout()
            '
            'Recopilación de la información necesaria
            '
            m_iIdExpediente = CInt(hChoices.Item("ID_EXPEDIENTE"))
            m_iIdDocumento = CInt(hChoices.Item("ID_DOCUMENTO"))

            ' The current language is converted to Integer and sent with both ids, so the template
            ' set depends on the expediente, the document and the language.
            m_dSetPlantillas = oEstructuraDocumental.DamePlantillas(m_iIdExpediente, _
                                                                    m_iIdDocumento, _
                                                                    CInt(ResourcesPool.ActualLanguage))
            '
            'Establecemos las plantillas existentes que podemos utilizar para los documentos a generar
            '
            listBoxPlObligatorias.SelectionMode = SelectionMode.MultiExtended

            iIndicePlantilla = 0
            ' When DamePlantillas returns Nothing the lists keep their previous contents, but the
            ' display mode and the Next check below still run.
            If Not (m_dSetPlantillas Is Nothing) Then
                '
                'Mostramos las plantillas optativas y las obligatorias
                '
                oDataView = New DataView(m_dSetPlantillas.Tables("Plantillas"))
                ' Rows whose es_obligatoria equals 1 go to the obligatory view and the rest to the
                ' optional one, so a template appears in only one of the two lists.
                oDataView.RowFilter = "NOT (es_obligatoria = 1)"
                listBoxPlOpcionales.DataSource = oDataView
                listBoxPlOpcionales.ValueMember = NOMBRE_ID_PLANTILLA
                listBoxPlOpcionales.DisplayMember = NOMBRE_DESCRIPCION_PLANTILLA
                '
                'Mostramos plantillas obligatorias
                '
                oDataViewPlantillas = New DataView(m_dSetPlantillas.Tables("Plantillas"))
                oDataViewPlantillas.RowFilter = "es_obligatoria = 1"
                listBoxPlObligatorias.DataSource = oDataViewPlantillas
                listBoxPlObligatorias.ValueMember = NOMBRE_ID_PLANTILLA
                listBoxPlObligatorias.DisplayMember = NOMBRE_DESCRIPCION_PLANTILLA
                '
                'Seleccionamos todas las plantillas obligatorias
                '
                For iIndiceGenerico = 0 To listBoxPlObligatorias.Items.Count - 1
                    ' Every obligatory row is selected; the MultiExtended mode set above is what
                    ' lets more than one row stay selected.
                    listBoxPlObligatorias.SetSelected(iIndiceGenerico, True)
                Next

                '
                'Si existían plantillas en la tabla hash seleccionadas previamente por el usuario,
                'las volvemos a seleccionar
                '
                If hChoices.ContainsKey("DATOS_PLANTILLAS") Then
                    ' The optional list has to allow several selections before more than one saved
                    ' choice can be reselected.
                    listBoxPlOpcionales.SelectionMode = SelectionMode.MultiExtended

                    ' From here on the field and the hash entry share one list object.
                    m_oArrayPlantillasSeleccionadas = DirectCast(hChoices.Item("DATOS_PLANTILLAS"), ArrayList)

                    For iIndiceGenerico = 0 To m_oArrayPlantillasSeleccionadas.Count - 1
                        oPlantilla = DirectCast(m_oArrayPlantillasSeleccionadas.Item(iIndiceGenerico), Plantilla)
                        '
                        'Hay que distinguir entre las plantillas ya existentes en el expediente
                        'y que aparecen en la lista de plantillas obligatorias y opcionales, y las
                        'que selecciono el usuario desde su disco duro
                        '
                        If oPlantilla.EsPlantillaExistente Then
                            ' Only templates flagged EsPlantillaExistente are matched by id
                            ' against the optional rows; a result of -1 means no row matched and
                            ' nothing is selected. User files in the saved list are passed over by
                            ' this loop.
                            iIndicePlantilla = IndicePlantillaEnListBox(oPlantilla, listBoxPlOpcionales)

                            If iIndicePlantilla >= 0 Then
                                listBoxPlOpcionales.SetSelected(iIndicePlantilla, True)
                                ' Raised for each match; CheckNextButtonStatus at the end
                                ' recomputes the state in any case.
                                RaiseEvent EnableNext()
                            End If
                        End If
                    Next
                End If
            End If

            listBoxPlObligatorias.ChangeDisplayMode(DisplayModes.View)
            listBoxPlOpcionales.CheckedList = True

            '
            'Habilitamos la presentación para que se muestren los cambios
            '
            listBoxPlObligatorias.ResumeLayout()
            listBoxPlOpcionales.ResumeLayout()
            listBoxPlantillasPropias.ResumeLayout()

            ' Evaluated only after the lists are bound and selected, so the decision sees the
            ' final contents.
            CheckNextButtonStatus()

        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            ' Each control gets the key of the text it shows, so its text comes from ResourcesPool
            ' instead of being fixed.
            labelDescripcionPaso1.ResourceKeyForText = KEY_TEXTO_SELECCION_PLANTILLAS
            labelPlantillasOpcionales.ResourceKeyForText = KEY_TEXTO_PLANTILLAS_OPTATIVAS
            labelPlantillasObligatorias.ResourceKeyForText = KEY_TEXTO_PLANTILLAS_OBLIGATORIAS
            labelPlantillasUsuario.ResourceKeyForText = KEY_TEXTO_PLANTILLAS_USUARIO

            buttonBuscar.ResourceKeyForText = KEY_TEXTO_BOTON_BUSCAR
            buttonEliminar.ResourceKeyForText = KEY_TEXTO_BOTON_ELIMINAR

            Me.ResourceKeyForText = KEY_TEXTO_SELECCION_PLANTILLAS_CORTO
        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Manejadores de evento "

    Private Sub buttonBuscar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonBuscar.Click
        Dim oDialogoAbrirArchivos As New OpenFileDialog
        Dim oPlantilla As Plantilla

        Try
            ' RTF files are the first filter option and all files the second; RestoreDirectory
            ' puts the current directory back once the dialog closes.
            oDialogoAbrirArchivos.Filter = "Archivos RTF (*.rtf)|*.rtf|Todos los archivos (*.*)|*.*"
            oDialogoAbrirArchivos.RestoreDirectory = True
            If oDialogoAbrirArchivos.ShowDialog = DialogResult.OK Then
                ' A user template gets only a file path here, with no id or name from the table.
                oPlantilla = New Plantilla
                oPlantilla.RutaFicheroRTF = oDialogoAbrirArchivos.FileName
                listBoxPlantillasPropias.Items.Add(oPlantilla)
            End If
            
            ' Runs even when the dialog is cancelled, which leaves the Next state unchanged.
            CheckNextButtonStatus()

        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonEliminar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonEliminar.Click
        Dim oPlantilla As Plantilla

        Try
            ' With nothing selected, no item is removed, but the Next state is still recomputed.
            If Not (listBoxPlantillasPropias.SelectedItem Is Nothing) Then
                oPlantilla = CType(listBoxPlantillasPropias.SelectedItem, Plantilla)
                listBoxPlantillasPropias.Items.Remove(oPlantilla)
            End If

            CheckNextButtonStatus()

        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

#Region " Funciones privadas "

    ''' <summary>
    ''' Searches the list rows in order and returns the index of the first row whose id equals
    ''' oPlantilla.IdPlantilla. Example: rows with ids 7, 12 and 30 and a template with id 12 return
    ''' 1; id 99 returns -1.
    ''' </summary>
    Private Function IndicePlantillaEnListBox(ByVal oPlantilla As Plantilla, ByVal listBoxOrigen As WinListBox) As Integer
        Dim oDataRowView As DataRowView
        Dim iIdentificadorPlantilla As Integer
        Dim iIndiceLista As Integer
        Dim iIndice As Integer

        Try
            ' Starts at -1 and is set only on a match, so -1 is also returned when an error stops
            ' the loop before any match.
            iIndice = -1

            For iIndiceLista = 0 To listBoxOrigen.Items.Count - 1
                oDataRowView = DirectCast(listBoxOrigen.Items(iIndiceLista), DataRowView)
                iIdentificadorPlantilla = CInt(oDataRowView.Item(NOMBRE_ID_PLANTILLA))

                If iIdentificadorPlantilla = oPlantilla.IdPlantilla Then
                    iIndice = iIndiceLista
                    Exit For
                End If
            Next

        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

        Return (iIndice)
    End Function

    '
    'Comprueba que los datos mínimos han sido seleccionados para permitir al usuario
    'pasar a la siguiente pantalla
    '
    Private Sub CheckNextButtonStatus()
        Try
            ' Next is allowed if any one of these holds: the user added a file, the obligatory
            ' list has rows, or at least one optional row is selected. Example: no files, no
            ' obligatory rows and one optional selection enable Next; deselecting it disables Next
            ' again.
            If listBoxPlantillasPropias.Items.Count > 0 OrElse _
                listBoxPlObligatorias.Items.Count > 0 OrElse _
                listBoxPlOpcionales.SelectedItems.Count > 0 Then
                RaiseEvent EnableNext()
            Else
                RaiseEvent DisableNext()
            End If
        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub listBoxPlantillasExistentes_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            CheckNextButtonStatus()
        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Every change of selection in the optional list re-evaluates whether Next is allowed.
    ''' </summary>
    Private Sub listBoxPlOpcionales_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listBoxPlOpcionales.SelectionChanged
        Try
            CheckNextButtonStatus()
        Catch oException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oException.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region
End Class

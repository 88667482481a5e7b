' A form whose handlers all delegate their work (load, language change, new phase, combo
' selection, save, delete, cancel and close) to a FormEstructuraDocumentalFasesTemporalesCode
' object that the constructor builds and hands this form to. The form itself only keeps the two
' ids, wires the resource keys to its controls, and wraps every delegated call in the same
' two-level error handling. The code object has to exist before Load fires, because every handler
' calls oFormCode without checking it.
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log
Imports Gui.Forms

Public Class FormEstructuraDocumentalFasesTemporales
    Implements IResourceKeys

    ''' <summary>
    ''' As Friend fields, these ids can be read from anywhere in the assembly, including the code
    ''' object that receives this form.
    ''' </summary>
    Friend m_IdExpediente As Integer
    Friend m_IdDocumento As Integer

    Friend oFormCode As FormEstructuraDocumentalFasesTemporalesCode

    ''' <summary>
    ''' The ids are stored before InitializeComponent and before the code object is built, so they
    ''' are already set when its constructor runs.
    ''' </summary>
    Public Sub New(ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer)
        Try
            m_IdExpediente = Id_Expediente
            m_IdDocumento = Id_Documento
            InitializeComponent()
            ' This runs after InitializeComponent because it assigns keys to controls that the
            ' designer code creates.
            SetResourceKeys()
            ' If any step above throws, this line is skipped and oFormCode stays Nothing, so every
            ' later handler ends in the general Exception branch.
            oFormCode = New FormEstructuraDocumentalFasesTemporalesCode(Me)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormEstructuraDocumentalFasesTemporales_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            oFormCode.Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' This only assigns resource key names. The actual text and images come from the resources
    ''' when ChangeLanguage is applied.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        'Formulario
        Me.ResourceKeyForText = "TextGestionarDirectorioFaseTemporal"

        WinPictureBoxEncabezado.ResourceKeyForImage = "imgEncabezado"

        labelCarpetasfasestemporales.ResourceKeyForText = "TextCarpetasFasesTemporalesActuales"
        labelDescripcion.ResourceKeyForText = "TextCarpetasFasesTemporalesDescripcion"
        labelOrdinal.ResourceKeyForText = "TextCarpetasFasesTemporalesOrdinal"
        labelCarpetasAplica.ResourceKeyForText = "TextCarpetasFasesTemporalesAplica"


        ' This second assignment replaces the form key set at the top of the method, so it is the
        ' key the form keeps.
        Me.ResourceKeyForText = "TextGestionCarpetasFasesTemporales"

        'Botones
        buttonCancelar.ResourceKeyForText = "Textcancelar"
        buttonEliminar.ResourceKeyForText = "Texteliminar"
        buttonNuevaFase.ResourceKeyForText = "TextCarpetasFasesTemporalesNuevaFase"
        buttonGuardar.ResourceKeyForText = "TextGuardar"


    End Sub

    ''' <summary>
    ''' Overloads hides the base method with this signature. The base call comes first so that the
    ''' form's own keyed controls are translated before the code object updates whatever it manages.
    ''' </summary>
    Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try

            MyBase.ChangeLanguage(oMultiLanguage)

            oFormCode.ChangeLanguage(oMultiLanguage)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonNuevaFase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonNuevaFase.Click
        Try
            oFormCode.NuevaFaseTemporal()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' This fires whenever the combo's selected value changes, which can include changes made in
    ''' code as well as by the user.
    ''' </summary>
    Private Sub comboFases_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboFases.SelectedValueChanged
        Try
            oFormCode.comboFases_SelectedValueChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            oFormCode.buttonGuardar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonEliminar.Click
        Try
            oFormCode.buttonEliminar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            oFormCode.buttonCancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub FormEstructuraDocumentalFasesTemporales_FormClosed(ByVal sender As System.Object, _
                                                                   ByVal e As System.Windows.Forms.FormClosedEventArgs) _
                                                                    Handles MyBase.FormClosed
        Try
            ' Closing the form runs the same routine as the cancel button, so closing by any means
            ' goes through the cancel steps.
            oFormCode.buttonCancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
End Class

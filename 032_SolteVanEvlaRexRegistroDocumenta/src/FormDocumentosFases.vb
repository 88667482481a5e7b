' Hosts a grid of phases or groups for one document: it stores an expediente id and a document id
' and hands every event shown here to a FormDocumentosFasesCode object built from the form itself.
' Each handler uses the same two-branch catch. A LogSavedException shows the default error text
' together with its own message. Any other exception is first saved to the remote log file and
' then shown as the default error alone. Resource keys are assigned before the code object exists,
' and ChangeLanguage updates the base form before passing the new language to the code object.
Imports Generic.Log
Imports Gui
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Public Class FormDocumentosFases
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' Backing field for IdExpediente; set by the parameterized constructor and writable afterwards
    ''' through the Friend property.
    ''' </summary>
    Private m_IdExpediente As Integer
    ''' <summary>
    ''' Backing field for IdDocumento; set by the parameterized constructor and writable afterwards
    ''' through the Friend property.
    ''' </summary>
    Private m_IdDocumento As Integer
    ''' <summary>
    ''' Receives every forwarded event. It is assigned only in the parameterized constructor, so it
    ''' stays Nothing when the parameterless constructor is used.
    ''' </summary>
    Dim m_frmFormDocumentosFasesCode As FormDocumentosFasesCode

    Friend Property IdExpediente() As Integer
        Get
            Return m_IdExpediente
        End Get
        Set(ByVal value As Integer)
            m_IdExpediente = value
        End Set
    End Property

    Friend Property IdDocumento() As Integer
        Get
            Return m_IdDocumento
        End Get
        Set(ByVal value As Integer)
            m_IdDocumento = value
        End Set
    End Property

    ''' <summary>
    ''' Both ids are stored before the designer controls and the code object are created, so they
    ''' already hold these values when FormDocumentosFasesCode is given Me.
    ''' </summary>
    Public Sub New(ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer)
        Try
            m_IdExpediente = Id_Expediente
            m_IdDocumento = Id_Documento


            ' This call is required by the designer.
            Me.InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.

            Me.SetResourceKeys()

            ' Created last, after the controls exist and their resource keys are assigned, so the
            ' code object receives a fully initialized form.
            Me.m_frmFormDocumentosFasesCode = New FormDocumentosFasesCode(Me)

        Catch ex As LogSavedException
            ' This exception type carries a message meant for the user, so its text is shown next
            ' to the default error.
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is logged remotely before the user sees only the generic error
            ' text.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Builds only the designer controls: no ids are set and no code object is created.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Loading is done entirely by the code object. The sender and event args are passed through
    ''' unchanged.
    ''' </summary>
    Private Sub FormDocumentoFases_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_frmFormDocumentosFasesCode.FormDocumentosFases_Load(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Fires when the control of the current grid cell loses focus. The code object is called
    ''' without the sender or the event args.
    ''' </summary>
    Private Sub GridFases_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles gridfases.CurrentCellControlLostFocus
        Try
            Me.m_frmFormDocumentosFasesCode.GridFases_CurrentCellControlLostFocus()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            Me.m_frmFormDocumentosFasesCode.buttonGuardar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Shares one method with radioFases, so the same logic runs whichever radio button changes. If
    ''' checking one button unchecks the other, each raises CheckedChanged, and the method can run
    ''' twice for one switch.
    ''' </summary>
    Private Sub radioGrupos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioGrupos.CheckedChanged
        Try
            Me.m_frmFormDocumentosFasesCode.FormDocumentosFases_RadioFasesGrupos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same shared method as radioGrupos; the code object reads the state of the radio buttons
    ''' itself rather than receiving it.
    ''' </summary>
    Private Sub radioFases_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioFases.CheckedChanged
        Try
            Me.m_frmFormDocumentosFasesCode.FormDocumentosFases_RadioFasesGrupos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonanadir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAnadir.Click
        Try
            Me.m_frmFormDocumentosFasesCode.buttonAnadir_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonEliminar.Click
        Try
            Me.m_frmFormDocumentosFasesCode.buttonEliminar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Deleting rows directly in the grid runs the same routine as the Eliminar button. The row
    ''' range in the event args is not passed on.
    ''' </summary>
    Private Sub gridfases_RowsDeleting(sender As Object, e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles gridfases.RowsDeleting
        Try
            Me.m_frmFormDocumentosFasesCode.buttonEliminar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "IResourceKeys"

    ''' <summary>
    ''' Maps the form caption and each labelled control to a resource key. The constructor calls
    ''' this before the code object is created.
    ''' </summary>
    Friend Overloads Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        MyBase.ResourceKeyForText = "TextFasesDelDocumento"

        Me.radioFases.ResourceKeyForText = "TextFases"
        Me.radioGrupos.ResourceKeyForText = "TextGrupos"
        Me.buttonAnadir.ResourceKeyForText = "TextAnadir"
        Me.groupFasesGrupos.ResourceKeyForText = "TextAnadirFasesGrupos"
        Me.buttonGuardar.ResourceKeyForText = "TextAceptar"
        Me.buttonEliminar.ResourceKeyForText = "TextEliminar"
        Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
    End Sub

#End Region

    ''' <summary>
    ''' The base form applies the new language to its own keyed texts first, then the code object
    ''' updates whatever it manages.
    ''' </summary>
    Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_frmFormDocumentosFasesCode.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Closing or discarding is left to the code object; this handler only forwards the click and
    ''' reports any error.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.m_frmFormDocumentosFasesCode.buttonCancelar_click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class

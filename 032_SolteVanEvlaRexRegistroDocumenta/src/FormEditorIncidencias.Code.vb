Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Constantes

Public Class FormEditorIncidenciasCode

#Region " MIEMBROS "
    'Las variables m_... son variables generales para el formulario FormEditorIncidencias y no sólo
    'para el code-behind.

    'Variables estáticas:
    Private Const AMPLIACION_WIDTH As Double = 1.2
    Private Const AMPLIACION_HEIGHT_EDITOR As Double = 2.16
    Private Const AMPLIACION_HEIGHT_FORMULARIO As Double = 1.8

    'Contiene la referencia al formulario abierto de FormEditorIncidencias
    Private m_frm As FormEditorIncidencias

    'Texto de la incidencia que va a contener el RichTextBox
    Private m_sTextoIncidencia As String

    'Lenguaje actual seleccionado.
    Private m_iCurrentLanguage As Integer

    'Indica si ya se ha cargado alguna vez el lenguaje o no. Aunque el lenguaje actual sea el mismo 
    'que el último seleccionado (con lo que no saltaría ningún evento), se comprobará esta variable 
    'para forzar a que la primera vez que se entre se cargue obligatoriamente el lenguaje del formulario.
    Private m_bLenguajeCargado As Boolean

    'Indica si el RichtextBox debe ser editable en las incidencias
    Private m_bEditable As Boolean = True

    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
#End Region

#Region " CONSTRUCTOR "
    ''' <summary>
    ''' This constructor keeps m_bEditable at True and leaves the toolbar and buttons as
    ''' designed.
    ''' </summary>
    Friend Sub New(ByVal frm As FormEditorIncidencias, ByVal TextoIncidencia As String)
        MyBase.New()
        Try
            Me.m_frm = frm

            Me.m_sTextoIncidencia = TextoIncidencia
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    'Constructor que decide si el editor es editable o no en base al tipo de consulta realizada
    Friend Sub New(ByVal frm As FormEditorIncidencias, ByVal TextoIncidencia As String, ByVal bEditable As Boolean, ByVal bFormateable As Boolean)
        MyBase.New()
        Try
            Me.m_frm = frm

            Me.m_sTextoIncidencia = TextoIncidencia

            'Indica si el RichtextBox es editable ó no
            Me.m_bEditable = bEditable

            'Indica si tenemos activa la barra de formateo
            If bFormateable = False Then
                ' This only hides the toolbar. It never shows it when bFormateable is True.
                Me.m_frm.UCHtmlEditTextoIncidencia.ShowToolbar = False
            End If

            'Si estamos en el caso de una consulta global no tiene sentido dejar cambiar el 
            'contenido del editor, por lo que no tiene sentido que exista el botón aceptar
            If bEditable = False Then
                Me.m_frm.btnAceptar.Enabled = False
                ' Cancelar stays enabled so a read-only dialog can still be closed.
                Me.m_frm.btnCancelar.Enabled = True
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub
#End Region

#Region " METODOS GENERALES "

    Friend Sub SetResourceKeys()
        Try
            'Ponemos el textos en los botones del propio formulario
            If Me.m_bEditable Then
                ' The title depends on m_bEditable, so it must be set after the constructor
                ' has run.
                Me.m_frm.Text = Generic.Resources.ResourcesPool.GetString("TextObservacionesIncidencia")
            Else
                Me.m_frm.Text = Generic.Resources.ResourcesPool.GetString("TextIncidencias")
            End If

            Me.m_frm.btnCancelar.ResourceKeyForText = "TextCancelar"
            Me.m_frm.btnAceptar.ResourceKeyForText = "TextAceptar"
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    'Cambia el lenguaje del formulario que nos pasan, usando el objeto oMultiLanguage (MultiLanguage[pool]).
    'Habrá que llamar a este método que heredemos en el evento OnLanguageChanged, para que se actualice
    'el lenguaje del formulario cuando se cambie.
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The flag forces the first call through even when the language matches the stored
            ' value.
            If Me.m_iCurrentLanguage <> Generic.Resources.ResourcesPool.ActualLanguage OrElse Me.m_bLenguajeCargado = False Then
                Me.m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage
                Me.m_bLenguajeCargado = True
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub
#End Region

#Region " EVENTOS "

    Friend Sub FormEditorIncidencias_Load()
        Try
            Me.m_frm.RichTextIncidencias.Visible = False
            Me.m_frm.UCHtmlEditTextoIncidencia.Visible = True

            'Cargamos el texto de la incidencia en el editor
            Me.m_frm.UCHtmlEditTextoIncidencia.DocumentHTML = m_sTextoIncidencia.ToString

            ' With this set, a later ChangeLanguage only records the language when
            ' ActualLanguage differs from m_iCurrentLanguage.
            Me.m_bLenguajeCargado = True

            'Ponemos el foco en el botón aceptar
            Me.m_frm.btnAceptar.Focus()

            ' This runs on Load, after the constructor, so when TORNERA is set it
            ' disables Aceptar even if the dialog was built as editable.
            If ComponentesDeServidor.Constantes.TORNERA Then
                Me.m_frm.btnAceptar.Enabled = False
                Me.m_frm.btnCancelar.Enabled = True
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Private Function QuitarTagsHTML(ByVal sTexto As String) As String
        Dim posInicio As Integer
        Dim posFinal As Integer
        Dim strInicio As String
        Dim strFinal As String

        Try
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        Return sTexto
    End Function


    Friend Sub btnCancelar_Click()
        Try
            ' DialogResult is set before Close so ShowDialog returns Cancel.
            Me.m_frm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.m_frm.Close()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, errors here are shown to the user instead of rethrown. Close
    ''' is not reached on failure, so the dialog stays open. A LogSavedException is only shown
    ''' because it has already been logged.
    ''' </summary>
    Friend Sub btnAceptar_Click()
        Try
            'Guardamos el texto de la incidencia
            Me.m_frm.TextoIncidencia = Me.m_frm.UCHtmlEditTextoIncidencia.BodyHTML
            Me.m_frm.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.m_frm.Close()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class

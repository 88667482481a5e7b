Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Resources
Imports SolteVan.EvlaRex.Seguridad

Public Class FormGeneracionAutomatica
    Inherits WinForm

    Implements Generic.Resources.IResourceKeys

    Friend m_oFormCode As FormGeneracionAutomaticaCode
    Private m_WinXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

#Region "Propiedades"

#End Region

#Region "Constantes"

#End Region

#Region "Constructor"

    Public Sub New()

        MyBase.New()
        ' Built before InitializeComponent, so its constructor runs while every control on this
        ' form is still Nothing.
        Me.m_oFormCode = New FormGeneracionAutomaticaCode(Me)
        'Inicializamos los componentes graficos
        Me.InitializeComponent()
        ' Must follow InitializeComponent because it sets properties on the controls; called
        ' earlier it would throw a NullReferenceException.
        Me.SetResourceKeys()

    End Sub

#End Region

#Region "Codigo generado por el diseñador de Windows Forms "

    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        Me.ResourceKeyForText = "TextGeneracionAutomaticaLiquidaciones"

        Me.labelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        Me.labelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        Me.labelGenerar.ResourceKeyForText = "TextGenerarLiquidacionesConFecha"
        Me.radioMinutas.ResourceKeyForText = "TextIncluirConceptosEntreFechas"
        Me.radioDomiciliaciones.ResourceKeyForText = "TextIncluirConceptosDomiciliadosEntreFechas"
        Me.buttonAceptar.ResourceKeyForText = "TextAceptar"
        Me.buttonCancelar.ResourceKeyForText = "TextCancelar"

    End Sub

#End Region


#Region "Metodos Publicos"

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

            ' The base class is translated first, then the form's code object.
            Me.m_oFormCode.ChangeLanguage(oMultiLanguage)

        Catch exG As LogSavedException
            'Ha ocurrido un error tratado, previamente guardado en el log
            'de este error.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exG.Message)
        Catch ex As Exception
            'Ha ocurrido un error sin tratar y no guardado en Log
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Metodos Buisness"

#End Region

#Region "Metodos privados"

#End Region

#Region "Eventos"

    Private Sub FormGeneracionAutomatica_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Replaces the fixed designer date with the current date and time. The range starts as
            ' a single day, and nothing here checks that the start is not after the end.
            Me.dtFechaInicial.Value = Now()
            Me.dtFechaFinal.Value = Now()
            Me.dtFechaResumen.Value = Now()
        Catch exG As LogSavedException
            'Ha ocurrido un error tratado, previamente guardado en el log
            'de este error.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exG.Message)
        Catch ex As Exception
            'Ha ocurrido un error sin tratar y no guardado en Log
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            ' The result is set before closing so the caller of ShowDialog receives OK.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch exG As LogSavedException
            'Ha ocurrido un error tratado, previamente guardado en el log
            'de este error.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exG.Message)
        Catch ex As Exception
            'Ha ocurrido un error sin tratar y no guardado en Log
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' No result is set, so a modal ShowDialog returns Cancel.
            Me.Close()
        Catch exG As LogSavedException
            'Ha ocurrido un error tratado, previamente guardado en el log
            'de este error.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exG.Message)
        Catch ex As Exception
            'Ha ocurrido un error sin tratar y no guardado en Log
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class

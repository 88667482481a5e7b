' Builds the profesional ficha. The base form receives the expediente id, document id and
' expediente text, the designer controls are created, and then a FormFichaProfesionalCode is
' attached holding a reference back to this form.
Imports SolteVan.TorneRa.Entidades
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.EvlaRex.Entidades

Namespace SolteVan.TorneRa.RegistroDocumental
    Public Class FormFichaProfesional
        Dim ofrmCode As FormFichaProfesionalCode
#Region "Constructor"
        Public Sub New(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal sExpediente As String)
            MyBase.New(IdExpediente, IdDocumento, sExpediente)

            '//Carga de componentes
            Me.InitializeComponent()

            '//Realizamos el tratamiento de excepciones
            Try
                '//Asignamos el form al código del mismo
                Me.ofrmCode = New FormFichaProfesionalCode(Me)
            Catch exLog As LogSavedException
                ' The code object has already logged this one, so it is only shown. No branch
                ' rethrows, so the constructor completes even when ofrmCode could not be created.
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch e As Exception
                LogClient.SaveErrorInRemoteLogFile(e)
                WinMsgForm.ShowError(ResourcesPool.DefaultError, e.Message)
            End Try
        End Sub
#End Region

#Region "Eventos"

#End Region
    End Class
End Namespace

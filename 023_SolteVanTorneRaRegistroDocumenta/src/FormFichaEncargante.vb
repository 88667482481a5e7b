' Builds the encargante ficha. The expediente id, document id and expediente text go to the base
' form, the designer controls are created, and then a FormFichaEncarganteCode is attached with a
' reference back to this form.
Imports SolteVan.TorneRa.Entidades
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.EvlaRex.Entidades

Namespace SolteVan.TorneRa.RegistroDocumental
    Public Class FormFichaEncargante
        Dim ofrmCode As FormFichaEncarganteCode
#Region "Constructor"
        Public Sub New(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal sExpediente As String)
            MyBase.New(IdExpediente, IdDocumento, sExpediente)

            '//Carga de componentes
            Me.InitializeComponent()

            '//Realizamos el tratamiento de excepciones
            Try
                '//Asignamos el form al código del mismo
                Me.ofrmCode = New FormFichaEncarganteCode(Me)
            Catch exLog As LogSavedException
                ' The code object logs its own failures, so this branch only shows the message.
                ' Neither branch rethrows, which leaves ofrmCode as Nothing while the constructor
                ' still completes.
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

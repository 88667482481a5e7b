' Drives a form that lists pending notices over a date range. On load it resets both date pickers
' to the current moment and selects the all-records option. On request it opens a pending-notices
' window, turns the three register options into "1"/"0" flags and passes them with the dates to
' GestorArquitectos. Unexpected errors are logged remotely and rethrown as LogSavedException,
' while an already logged LogSavedException passes through unchanged so each error is recorded
' once.
Option Strict Off
Option Explicit On
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Seguridad

Public Class FormAvisosActuacionesPendientesRegistroFechasCode

    ''' <summary>
    ''' Form whose controls every method reads and sets; it is assigned only in the constructor, so
    ''' the class must be built with the form before any other call.
    ''' </summary>
    Private m_oForm As FormAvisosActuacionesPendientesRegistroFechas

    '<INICIO_VARIABLES_DE_ACCESO>
    '<FIN_VARIABLES_DE_ACCESO>

    Public Sub New(ByRef frmForm As FormAvisosActuacionesPendientesRegistroFechas)

        MyBase.New()

        Try

            m_oForm = frmForm

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Its only work is FechasListado, so the defaults set on load are the same ones FechasListado
    ''' sets when called alone.
    ''' </summary>
    Friend Sub Form_Load()

        Try

            Me.FechasListado()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Sets both dates to the same current date and time, giving a one-moment range until the user
    ''' edits it, and leaves rdbTodos as the only checked option, so ListadoPendientes run straight
    ''' away sends "0" for all three flags.
    ''' </summary>
    Friend Sub FechasListado()

        Try

            Me.m_oForm.dtpFechaDesde.Value = System.DateTime.Now
            Me.m_oForm.dtpFechaHasta.Value = System.DateTime.Now
            Me.m_oForm.rdbTodos.Checked = True
            Me.m_oForm.rdBRegistroAperturaExpediente.Checked = False
            Me.m_oForm.rdBRegistroTramitacion.Checked = False
            Me.m_oForm.rdBRegistroDefunciones.Checked = False

            Me.m_oForm.rdbTodos.Focus()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub ListadoPendientes()

        Dim oForm As FormAvisosPendientes
        Dim dFechaDesde As System.DateTime
        Dim dFechaHasta As Date
        Dim iRegistrosAfectados As Integer
        Dim strRegistroTramitacion As String
        Dim strRegistroAperturaExpediente As String
        Dim strRegistroDefunciones As String

        Try

            oForm = New FormAvisosPendientes

            ' The results window is announced through FormShow before the dates are read or the
            ' count is requested, so it is raised even when the listing ends in the record-count
            ' message.
            RaiseEvent FormShow(oForm, True)

            'Recogemos la Fecha desde y la Fecha hasta
            dFechaDesde = Me.m_oForm.dtpFechaDesde.Value
            dFechaHasta = Me.m_oForm.dtpFechaHasta.Value

            ' Each register option maps to its own flag string, passed in the order tramitación,
            ' apertura, defunciones; e.g. with rdBRegistroDefunciones checked the call receives
            ' "0", "0", "1".
            If Me.m_oForm.rdBRegistroTramitacion.Checked = True Then
                strRegistroTramitacion = "1"
            Else
                strRegistroTramitacion = "0"
            End If

            If Me.m_oForm.rdBRegistroAperturaExpediente.Checked = True Then
                strRegistroAperturaExpediente = "1"
            Else
                strRegistroAperturaExpediente = "0"
            End If

            If Me.m_oForm.rdBRegistroDefunciones.Checked = True Then
                strRegistroDefunciones = "1"
            Else
                strRegistroDefunciones = "0"
            End If

            Dim oGestorArquitectos As New GestorArquitectos

            iRegistrosAfectados = oGestorArquitectos.ListadoAvisosPendientesRegistroFechas(strRegistroTramitacion, strRegistroAperturaExpediente, strRegistroDefunciones, dFechaDesde, dFechaHasta)

            ' A returned count of exactly 25001 shows the TextIncidenciaCantidadRegistrosAfectados
            ' text instead of the detailed list; any other value, zero included, goes on to
            ' ListadoAvisosDetalladoPendientes on the window opened above.
            If iRegistrosAfectados = 25001 Then

                Gui.Forms.WinMsgForm.showMsg(ResourcesPool.GetString("TextIncidenciaCantidadRegistrosAfectados"))

            Else

                'Mostramos el listado Detallado de Pendientes
                oForm.ListadoAvisosDetalladoPendientes()

            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    ' Cambia el idioma.
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try


        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    '<KEYWORD_DE_EVENTOS>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
    '<FIN_KEYWORD_DE_EVENTOS>
End Class

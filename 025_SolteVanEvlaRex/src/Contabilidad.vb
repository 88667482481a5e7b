' Builds nine-character account codes for a member id by laying a prefix over a zero-filled
' template and right-aligning the id's digits at the end. The two public getters differ only in
' the prefix they pass to the private builder, and a third prefix is exposed only through a
' read-only property. Failures are logged remotely once and then surface as LogSavedException.
Option Strict On
Option Explicit On

Public Class Contabilidad

    Private Const CUENTA_CONTABLE_GENERAL As String = "000000000"
    Private Const PREFIJO_CUENTA_CORRIENTE_COL As String = "557"
    Private Const PREFIJO_CUENTA_TRANS_COBRO As String = "556"
    Private Const PREFIJO_CUENTAS_CANALES_COBRO As String = "57"


    Private Function sGetCuentaColegiado(ByVal id_colegiado As Integer, ByVal PrefijoCuenta As String) As String

        Try

            Dim sCuentaCol As String
            ' The template's length fixes the result at nine characters. For id 42 and prefix
            ' "557", the template loses three leading zeros and gets "557" in front (557000000),
            ' then drops its last two characters (5570000) and gains "42" (557000042). When the
            ' prefix and the id's digits together exceed nine, Substring gets a negative length
            ' and throws.
            sCuentaCol = CUENTA_CONTABLE_GENERAL.Substring(PrefijoCuenta.Length)
            sCuentaCol = sCuentaCol.Insert(0, PrefijoCuenta)
            sCuentaCol = sCuentaCol.Substring(0, sCuentaCol.Length - id_colegiado.ToString.Length)
            sCuentaCol = sCuentaCol.Insert(sCuentaCol.Length, id_colegiado.ToString)

            Return sCuentaCol


        Catch GenEx As Generic.Log.LogSavedException
            Throw GenEx
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    Public Function GetCuentaCorrienteColegiado(ByVal id_colegiado As Object) As String

        Try
            Return Me.sGetCuentaColegiado(CInt(id_colegiado), PREFIJO_CUENTA_CORRIENTE_COL)
        Catch GenEx As Generic.Log.LogSavedException
            Throw GenEx
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try


    End Function

    Public Function GetCuentaTransitoriaColegiado(ByVal id_colegiado As Object) As String

        Try

            Return Me.sGetCuentaColegiado(CInt(id_colegiado), PREFIJO_CUENTA_TRANS_COBRO)
        Catch GenEx As Generic.Log.LogSavedException
            Throw GenEx
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try


    End Function


    Public ReadOnly Property PrefijoCuentaCanalesCobro() As String
        Get
            Return PREFIJO_CUENTAS_CANALES_COBRO
        End Get
    End Property

End Class

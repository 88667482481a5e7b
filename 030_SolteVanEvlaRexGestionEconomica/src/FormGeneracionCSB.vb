' Lets the user pick a date and a delegation bank account, then generates a CSB file from the
' DataSet handed to the constructor. On load it fetches the delegation's account string from the
' server component and splits it across four text boxes. On accept it proposes the next annual
' counter, lets the user edit it in an input box, and calls CSB or CSB19 depending on TipoCsb,
' which the caller sets beforehand. The generator's return value ends up in sExito, where "-1"
' means no file was reported.
Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports System.Windows.Forms
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServicio

Public Class FormGeneracionCSB
    Implements IResourceKeys

    ''' <summary>
    ''' Reset to "-1" at the start of each accept and then replaced by the generator's return value,
    ''' which the success message appends. It stays Nothing if the form is closed without accepting.
    ''' </summary>
    Private m_sExito As String
    Public Property sExito() As String
        Get
            Return (m_sExito)
        End Get
        Set(ByVal Value As String)
            m_sExito = Value
        End Set
    End Property

    ''' <summary>
    ''' TipoCsb is compared against these values. Any other value, including the default 0,
    ''' generates nothing, and the form closes with m_sExito still "-1".
    ''' </summary>
    Enum tiposCsb
        Transferencias = 1
        Domiciliaciones = 2
    End Enum

    Private m_iTipoCSb As Integer

    Public Property TipoCsb() As Integer
        Get
            Return m_iTipoCSb
        End Get
        Set(ByVal Value As Integer)
            m_iTipoCSb = Value
        End Set
    End Property

    ''' <summary>
    ''' Set to the server's last counter for the chosen date plus one, then possibly overridden by
    ''' the user. Only the CSB19 path receives it.
    ''' </summary>
    Private m_iContadorAnualCsb As Integer

    Public ReadOnly Property ContadorAnualCsb() As Integer
        Get
            Return m_iContadorAnualCsb
        End Get
    End Property

    ''' <summary>
    ''' Passed unchanged to whichever generator runs.
    ''' </summary>
    Private m_dSetDatosCSB As DataSet

    ''' <summary>
    ''' SetResourceKeys must follow InitializeComponent because it sets keys on controls created
    ''' there.
    ''' </summary>
    Public Sub New(ByVal dsetDatosCSB As DataSet)
        MyBase.New()

        Me.m_dSetDatosCSB = dsetDatosCSB

        InitializeComponent()
        SetResourceKeys()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Only assigns keys. The texts are resolved when ChangeLanguage runs.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextMenuGestionEconomicaCSBGenerar"

        buttonAceptar.ResourceKeyForText = "TextAceptar"
        buttonCancelar.ResourceKeyForText = "TextCancelar"

        labelFecha.ResourceKeyForText = "TextFecha"
        labelCuenta.ResourceKeyForText = "TextCuentaDelegacionCSB"

    End Sub

    ''' <summary>
    ''' A LogSavedException shows its own message. Any other exception is first saved to the remote
    ''' log and then reported with the default error text.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                          Handles Me.Load

        Dim oGestionCuentas As ComponentesDeServidor.GestionEconomica.CobrosPagos
        Dim dsetCuentas As DataSet

        Try

            Me.dtFecha.Value = Now

            oGestionCuentas = New ComponentesDeServidor.GestionEconomica.CobrosPagos

            dsetCuentas = _
                oGestionCuentas.DameCuentaCSBAbonos _
                (EstadoDeUsuario.CodigoDelegacion)

            ' Only the first row is used. For a 20-character value the boxes get characters 1–4,
            ' 5–8, 9–10 and the remaining 10. A value shorter than 10 characters throws in
            ' Substring, which the generic handler logs. An empty table leaves the boxes blank, so
            ' accepting later asks for the account.
            If dsetCuentas.Tables(0).Rows.Count > 0 Then
                Me.textBoxEntidad.Text = dsetCuentas.Tables(0).Rows(0).Item("Valor").ToString.Substring(0, 4)
                Me.textBoxOficina.Text = dsetCuentas.Tables(0).Rows(0).Item("Valor").ToString.Substring(4, 4)
                Me.TextBoxDC.Text = dsetCuentas.Tables(0).Rows(0).Item("Valor").ToString.Substring(8, 2)
                Me.textBoxCuenta.Text = dsetCuentas.Tables(0).Rows(0).Item("Valor").ToString.Substring(10)
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            oGestionCuentas = Nothing
            dsetCuentas = Nothing
        End Try

    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Dim oGestionCobrosPagos As ComponentesDeServidor.GestionEconomica.CobrosPagos
        Dim oCsb As CSB
        Dim oCsb19 As CSB19
        Dim oFormInputBox As New FormInputBox
        Dim sContador As String

        Try
            m_sExito = "-1"
            ' All four parts must be non-blank, otherwise the user is asked for the account and
            ' the form stays open.
            If Me.textBoxCuenta.Text.Trim() <> "" And _
            Me.textBoxOficina.Text.Trim() <> "" And _
            Me.TextBoxDC.Text.Trim() <> "" And _
            Me.textBoxEntidad.Text.Trim() <> "" Then

                oGestionCobrosPagos = New ComponentesDeServidor.GestionEconomica.CobrosPagos
                ' For example, if the server returns 7, the input box proposes 8.
                m_iContadorAnualCsb = oGestionCobrosPagos.dSetGetUltimoContadorCsbAnual(Me.dtFecha.Value) + 1

                oFormInputBox.ResourceKeyForText = "TextMenuGestionEconomicaCSBGenerar"

                oFormInputBox.QuestionText = "Contador CSB"

                oFormInputBox.StartPosition = FormStartPosition.CenterParent
                oFormInputBox.ApplyStyle(oEstilo)
                oFormInputBox.ChangeLanguage(ResourcesPool.Manager)
                oFormInputBox.Respuesta = m_iContadorAnualCsb.ToString

                ' If the dialog is cancelled, sContador stays Nothing. VB compares Nothing as
                ' equal to "", so the check below skips generation and the form stays open.
                If oFormInputBox.ShowDialog = Windows.Forms.DialogResult.OK Then
                    sContador = oFormInputBox.Respuesta
                    If IsNumeric(sContador) Then
                        sContador = sContador.ToString
                        ' CInt rounds numeric text half to even, so "2.5" becomes 2 and "3.5"
                        ' becomes 4.
                        m_iContadorAnualCsb = CInt(sContador)
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextAvisoFiltroCampoNumericoVacio"))
                        ' Clearing the text blocks generation below while keeping the form open
                        ' for another try.
                        sContador = ""
                    End If
                End If

                If sContador <> "" Then

                    ' Transfers take only the dataset, date and account parts. Direct debits also
                    ' take the annual counter.
                    If Me.TipoCsb = tiposCsb.Transferencias Then
                        oCsb = New CSB
                        Me.m_sExito = oCsb.GenerarArchivoCSB(Me.m_dSetDatosCSB, _
                                                          Me.dtFecha.Value, _
                                                          Me.textBoxEntidad.Text.Trim(), _
                                                          Me.textBoxOficina.Text.Trim(), _
                                                          Me.TextBoxDC.Text.Trim(), _
                                                          Me.textBoxCuenta.Text.Trim())
                    ElseIf Me.TipoCsb = tiposCsb.Domiciliaciones Then
                        oCsb19 = New CSB19
                        Me.m_sExito = oCsb19.GenerarArchivoCSB(Me.m_dSetDatosCSB, _
                                                          Me.dtFecha.Value, _
                                                          Me.textBoxEntidad.Text.Trim(), _
                                                          Me.textBoxOficina.Text.Trim(), _
                                                          Me.TextBoxDC.Text.Trim(), _
                                                          Me.textBoxCuenta.Text.Trim(), _
                                                          m_iContadorAnualCsb)
                    End If

                    ' The form closes in both cases, and the confirmation with the returned value
                    ' appears only when something other than "-1" came back.
                    If m_sExito <> "-1" Then
                        Me.Close()
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFicheroCSBGenerado") & " " & m_sExito)
                    ElseIf Me.m_sExito = "-1" Then
                        Me.Close()
                    End If

                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextIntroduzaCuentaCSB"))
            End If

        Catch ex As LogSavedException
            ' Any failure during generation closes the form before the generation error is shown.
            ' m_sExito keeps whatever it held when the exception occurred.
            Me.Close()
            WinMsgForm.ShowError(ResourcesPool.GetString("TextGeneracionFicheroCSBError"), ex.Message)
        Catch ex As System.Exception
            Me.Close()
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.GetString("TextGeneracionFicheroCSBError"))
        Finally
            ' Runs on every path, including validation failures and cancelled input, so the input
            ' box is always released.
            oFormInputBox.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Closes without touching m_sExito, so callers see the value from the last accept or Nothing.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.Close()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class

Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms

''' <summary>
''' Architect sheet for registering the authorized architect of this installation (MDI, alta de colegiado autorizado):
''' asks for the member number, and saves the member and its authorization the way the sign-in does.
''' </summary>
Public Class FormFichaArquitectoAutorizado
    Inherits FormFichaArquitecto

    Private Const KEY_QUESTION_ID_COLEGIADO_AUTORIZADO As String = "TextPreguntaIdColegiadoAutorizado"
    Private Const KEY_QUESTION_NOMBRE_VENTANA As String = "TextNombreVentanaInputIdColegiado"
    Private Const KEY_NUMERO_COLEGIADO_INCORRECTO As String = "TextNumeroColegiadoIncorrecto"

    Private m_iNumColegiado As Integer

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Asks for the member number. Returns it, or 0 when the dialog is cancelled or the number is not valid.
    ''' </summary>
    Public Function IniciarFormulario() As Integer
        Dim oFormInput As New SolteVan.EvlaRex.FormInputBox()
        Try
            m_iNumColegiado = 0
            oFormInput.ResourceKeyForQuestion = KEY_QUESTION_ID_COLEGIADO_AUTORIZADO
            oFormInput.ResourceKeyForText = KEY_QUESTION_NOMBRE_VENTANA
            oFormInput.MaxLength = 5
            oFormInput.StartPosition = FormStartPosition.CenterScreen
            oFormInput.ChangeLanguage(ResourcesPool.Manager)
            oFormInput.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
            If oFormInput.ShowDialog = DialogResult.OK Then
                If Not Integer.TryParse(oFormInput.Respuesta, m_iNumColegiado) OrElse m_iNumColegiado <= 0 Then
                    m_iNumColegiado = 0
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_NUMERO_COLEGIADO_INCORRECTO))
                End If
            End If
            Return m_iNumColegiado
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oFormInput.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Saves the member given in IniciarFormulario as authorized (not owner) in one transaction.
    ''' </summary>
    Public Sub TransaccionesDeDatosArqAutorizado()
        Dim dbTrans As IDbTransaction = Nothing
        Try
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            Dim oAutenticacion As New SolteVan.TorneRa.AutenticacionTorneRa
            oAutenticacion.InsertarDatosColegiadoAutorizado(dbTrans, m_iNumColegiado, False)
            dbTrans.Commit()
            SolteVan.EvlaRex.CacheBDCliente.LimpiarCache()
        Catch ex As LogSavedException
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            Throw
        Catch ex As Exception
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class

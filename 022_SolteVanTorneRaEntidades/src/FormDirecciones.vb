' Extends the inherited address form so that validating a cadastral reference goes through a
' FormDireccionesCode helper, which is built in the constructor; the DataSet and error text it
' returns are handed to the base form's CargarDatosCatastro.
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Constantes

Public Class FormDirecciones
    Inherits Global.SolteVan.EvlaRex.FormDirecciones

    Private WithEvents m_frmDireccionesCode As FormDireccionesCode

    Public Sub New(ByVal iIdEntidad As Integer, ByVal iTipoDireccion As AgrupadoresTipos, Optional ByVal bExpedienteNuevo As Boolean = False)
        MyBase.New(iIdEntidad, iTipoDireccion, bExpedienteNuevo)
        Me.m_frmDireccionesCode = New FormDireccionesCode(Me)
    End Sub

    Protected Overrides Sub btnValidarReferencia_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dsCatastro As DataSet
        Dim sError As String = ""
        Try
            ' The reference is trimmed first, and sError is filled by the helper and passed on to
            ' the base form whether or not it is empty.
            dsCatastro = m_frmDireccionesCode.btnValidarReferencia_Click(MyBase.txtReferenciaCatastral.Text.Trim(), sError)
            MyBase.CargarDatosCatastro(dsCatastro, sError)
        Catch ex As LogSavedException
            ' The helper has already logged this failure, so only the generic error is shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class

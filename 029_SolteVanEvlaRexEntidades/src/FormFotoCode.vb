' Sizes and fills a FormFoto's picture box with the given bitmap, and closes that form on request.
' Each method logs an unexpected exception remotely and replaces it with a LogSavedException. An
' exception that is already a LogSavedException is rethrown as it is, so the form's handlers can
' tell that logging has already been done.
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui
Imports Gui.Forms

Public Class FormFotoCode
    Private m_frmFormFotoColegiado As FormFoto
    Private m_bitmapFotoColegiado As Bitmap
    Private m_iDimensionX As Integer
    Private m_iDimensionY As Integer
    Private MyImage As Image



    Sub New(ByVal frm As FormFoto, _
            ByVal bitmapFotoColegiado As Bitmap, _
            ByVal ix As Integer, _
            ByVal iy As Integer)
        MyBase.New()

        m_iDimensionX = ix
        m_iDimensionY = iy
        m_bitmapFotoColegiado = bitmapFotoColegiado
        m_frmFormFotoColegiado = frm

    End Sub
    Friend Sub FormFotoColegiado_Load()
        Try
            ShowMyImage()
        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ShowMyImage()
        Try
            If MyImage IsNot Nothing Then
                MyImage.Dispose()
            End If
            ' The picture box gets exactly the requested client area, and the form is made 100
            ' pixels taller for the close button. For example, 300x400 gives a 300x500 form.
            m_frmFormFotoColegiado.WPBFotoColegiado.ClientSize = New System.Drawing.Size(m_iDimensionX, m_iDimensionY)
            m_frmFormFotoColegiado.WPBFotoColegiado.Image = m_bitmapFotoColegiado
            m_frmFormFotoColegiado.Size = New Size(New Point(m_iDimensionX, m_iDimensionY + 100))
            ' Stretching scales the bitmap to the box, so a bitmap of a different size is
            ' distorted to fit rather than cropped.
            m_frmFormFotoColegiado.WPBFotoColegiado.SizeMode = PictureBoxSizeMode.StretchImage
        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            Throw New LogSavedException
        End Try
    End Sub
    Friend Sub WBCerrar_Click()
        Try
            Me.m_frmFormFotoColegiado.Close()
            Me.m_frmFormFotoColegiado.Dispose()
        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            Throw New LogSavedException
        End Try
    End Sub
End Class

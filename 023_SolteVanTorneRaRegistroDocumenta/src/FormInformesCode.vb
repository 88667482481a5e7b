' Drives a report form's rich-text control, filling it either from an RTF file picked on disk or
' from report RTF produced by GestorInformesRtf for the form's expediente and documento, then
' handing the text to FormAlmacenarRTF for storing. The m_RTF string, exposed as RTF, is the state
' the methods share: AbrirFichero and MostrarRtf set it, and GuardarFichero passes it on. Every
' method uses one error pattern: a LogSavedException passes through unchanged, while any other
' exception is written to the remote log and replaced by a new LogSavedException.
Imports System.Data.SqlClient
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.InformesRtf

Namespace SolteVan.TorneRa.RegistroDocumental


    Public Class FormInformesCode
        Private oRtfPDInforme As Generic.UtilityForms.RTFPrintDocument
        Private m_frmMeFormInformes As FormInformes

        Private Const BOLD As String = "ImageBold"
        Private Const ITALICS As String = "ImageItalics"
        Private Const UNDERLINE As String = "ImageUnderline"
        Private Const FONTSTYLE As String = "ImageFont"
        Private Const LEFTALIGN As String = "ImageLeftAlign"
        Private Const CENTERALIGN As String = "ImageCenterAlign"
        Private Const RIGHTALIGN As String = "ImageRightAlign"

        Private Const BOLDINDEX As Integer = 0
        Private Const ITALICSINDEX As Integer = 2
        Private Const UNDERLINEINDEX As Integer = 4
        Private Const FONTSTYLEINDEX As Integer = 6
        Private Const LEFTALIGNINDEX As Integer = 8
        Private Const CENTERALIGNINDEX As Integer = 10
        Private Const RIGHTALIGNINDEX As Integer = 12
        Private m_RTF As String
        'Clave de la ruta en la que se encuentran las imágenes para informes en RTF
        Private Const KEY_RUTA_IMAGENES As String = "RutaImagenes"

        Public Property RTF() As String
            Get
                Return m_RTF
            End Get
            Set(ByVal Value As String)
                m_RTF = Value
            End Set
        End Property


        Public Sub New(ByRef frm As FormInformes)
            Try
                m_frmMeFormInformes = frm
                ' The form's FormId joins a fixed prefix with the document code, so code "A1"
                ' gives "InformesRtf A1".
                m_frmMeFormInformes.FormId = "InformesRtf " + m_frmMeFormInformes.m_sDocumentoCodigo

            Catch excGeneraFW As Generic.Log.LogSavedException
                ' Already-logged errors are rethrown as they are, so they are not logged a second
                ' time.
                Throw excGeneraFW
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End Sub

        Public Sub AbrirFichero()
            Try
                Dim dlgAbrirFichero As New OpenFileDialog
                Dim fileStr As IO.FileStream
                Dim strRTF As String
                Dim srStreamFile As IO.StreamReader


                'Se redireciona a la carpeta por defecto
                dlgAbrirFichero.RestoreDirectory = True

                dlgAbrirFichero.Filter = "Formato rico de texto (*.rtf)|*.rtf|" & _
                                         "Todos los archivos (*.*)|*.*"
                If dlgAbrirFichero.ShowDialog() = DialogResult.OK Then

                    ' FileMode.Open throws when the chosen file is missing; the outer Catch logs
                    ' that and raises a LogSavedException.
                    fileStr = New System.IO.FileStream(dlgAbrirFichero.FileName, IO.FileMode.Open)

                    ' The Finally closes the file stream even when reading or loading fails.
                    Try
                        srStreamFile = New IO.StreamReader(fileStr)
                        strRTF = srStreamFile.ReadToEnd
                        m_frmMeFormInformes.RichTextInforme.Load(strRTF, TXTextControl.StringStreamType.RichTextFormat)
                        ' m_RTF changes only after the control accepts the text, so a file the
                        ' control rejects leaves the previous RTF in place.
                        Me.m_RTF = strRTF
                        srStreamFile.Close()
                    Finally
                        fileStr.Close()
                    End Try
                End If

            Catch excGeneraFW As Generic.Log.LogSavedException
                Throw excGeneraFW
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End Sub

        Public Sub GuardarFichero()
            Try
                Dim frmAlmacenarRTF As FormAlmacenarRTF


                'Si hemos abierto un fichero rtf desde disco, se sobreescribe al almacenarlo en ServASE
                If Not m_frmMeFormInformes.RichText Is Nothing Then
                    ' Writes the control's current content into RTF so that edits made in the
                    ' control are part of what gets stored; this runs only when the form's
                    ' RichText is set.
                    m_frmMeFormInformes.RichTextInforme.Save(Me.RTF, TXTextControl.StringStreamType.RichTextFormat)
                End If

                'Se abre el explorador de documentos
                'Se informa del contenido rtf del informe
                frmAlmacenarRTF = New FormAlmacenarRTF(Me.RTF)
                ' The dialog is localized before it is shown, and ShowDialog blocks until the user
                ' closes it.
                frmAlmacenarRTF.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                frmAlmacenarRTF.ShowDialog()

            Catch excGeneraFW As Generic.Log.LogSavedException
                Throw excGeneraFW
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End Sub

#Region "Se carga el RTF del informe"
        Public Sub MostrarRtf(ByVal iInforme As Integer)
            Dim oGestorInformesRtf As GestorInformesRtf
            Try
                oGestorInformesRtf = New GestorInformesRtf

                Dim strRTFContent As String
                ' The generated text depends on the form's m_iIdExpediente and m_iIdDocumento
                ' together with the report number the caller passes.
                strRTFContent = oGestorInformesRtf.GeneraInformeRtf(m_frmMeFormInformes.m_iIdExpediente, m_frmMeFormInformes.m_iIdDocumento, iInforme)
                'Se carga el informe en el cuadro de texto
                m_frmMeFormInformes.RichTextInforme.Load(strRTFContent, TXTextControl.StringStreamType.RichTextFormat)

                'Hay que cargar la imagen de cabecera del informe para que se imprima
                Dim strPathIcon As String
                ' The logo path is the directory configured under KEY_RUTA_IMAGENES plus a fixed
                ' file name, so a directory of C:\Img gives C:\Img\logocoaginformes.jpg.
                strPathIcon = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_RUTA_IMAGENES) & "\logocoaginformes.jpg"
                Dim i As New TXTextControl.Image()
                i.FileName = strPathIcon
                i.SaveMode = TXTextControl.ImageSaveMode.IcoBMP

                ' A one-cell table with id 1000 is added just before the image and removed right
                ' after it, so the table does not remain in the document; the Remove call must use
                ' the same id.
                m_frmMeFormInformes.RichTextInforme.Tables.Add(1, 1, 1000)
                m_frmMeFormInformes.RichTextInforme.Images.Add(i, 3)
                m_frmMeFormInformes.RichTextInforme.Tables.Remove(1000)
                ' m_RTF is updated only at the end, so if any earlier step fails, the control
                ' shows the new report while m_RTF keeps its previous value.
                m_frmMeFormInformes.RichTextInforme.Save(Me.m_RTF, TXTextControl.StringStreamType.RichTextFormat)

            Catch excGeneraFW As Generic.Log.LogSavedException
                Throw excGeneraFW
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            Finally
                ' The Finally drops the GestorInformesRtf reference whether or not generation
                ' succeeded.
                oGestorInformesRtf = Nothing
            End Try
        End Sub
#End Region
    End Class
End Namespace

' Stand-in for iTextSharp 5's iTextSharp.text.pdf.BarcodeQRCode, which iTextSharp.LGPLv2.Core lacks.
' QRCoder builds the module matrix (with its quiet zone); the image is a 1-bit iTextSharp image of it.
Imports QRCoder

Namespace iTextSharp.text.pdf

    Public Class BarcodeQRCode

        Private ReadOnly m_aModulos As List(Of System.Collections.BitArray)

        ''' <summary>
        ''' Encodes the content at error correction level L. Width, height and hints are taken as given
        ''' by the callers (module size 1, no hints); the image has one point per module.
        ''' </summary>
        Public Sub New(ByVal content As String, ByVal width As Integer, ByVal height As Integer, ByVal hints As Object)
            Using oGenerador As New QRCodeGenerator()
                m_aModulos = oGenerador.CreateQrCode(content, QRCodeGenerator.ECCLevel.L).ModuleMatrix
            End Using
        End Sub

        ''' <summary>
        ''' A gray 1 bit per pixel image: 0 is a dark module, 1 a light one.
        ''' </summary>
        Public Function GetImage() As iTextSharp.text.Image
            Dim iLado As Integer = m_aModulos.Count
            Dim iBytesFila As Integer = (iLado + 7) \ 8
            Dim aDatos(iBytesFila * iLado - 1) As Byte
            For y As Integer = 0 To iLado - 1
                For x As Integer = 0 To iLado - 1
                    If Not m_aModulos(y)(x) Then
                        aDatos(y * iBytesFila + x \ 8) = aDatos(y * iBytesFila + x \ 8) Or CByte(&H80 >> (x Mod 8))
                    End If
                Next
            Next
            Return iTextSharp.text.Image.GetInstance(iLado, iLado, 1, 1, aDatos)
        End Function

    End Class

End Namespace

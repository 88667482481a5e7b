Imports System.IO
Imports iTextSharp.text.pdf

''' <summary>
''' The PDF service Facturacion secures its invoices with: SecurizaPdf writes a copy of the PDF that
''' can be opened and printed but not changed without the code (the owner password). Built on iTextSharp.
''' </summary>
Public Class DynaPdf

    Private m_oReader As PdfReader

    ''' <summary>Writes sDestino: sOrigen protected with sCodigo, printing allowed.</summary>
    Public Sub SecurizaPdf(ByVal sOrigen As String, ByVal sDestino As String, ByVal sCodigo As String)
        m_oReader = New PdfReader(sOrigen)
        Using oStream As New FileStream(sDestino, FileMode.Create, FileAccess.Write)
            Dim oStamper As New PdfStamper(m_oReader, oStream)
            oStamper.SetEncryption(Nothing, Text.Encoding.UTF8.GetBytes(sCodigo), PdfWriter.AllowPrinting, PdfWriter.STRENGTH128BITS)
            oStamper.Close()
        End Using
        Finalizar()
    End Sub

    ''' <summary>Releases the PDF read last.</summary>
    Public Sub Finalizar()
        If Not m_oReader Is Nothing Then
            m_oReader.Close()
            m_oReader = Nothing
        End If
    End Sub

End Class

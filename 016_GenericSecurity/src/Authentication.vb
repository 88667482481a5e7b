Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports CryptoWrapper.Authentication
''' <summary>
''' Reads certificate serial numbers and imports PFX files through the CryptoWrapper component.
''' </summary>
Public Class Authentication


    ''' <summary>
    ''' Gets the certificate serial number.
    ''' </summary>
    ''' <param name="oCertificate">The certificate.</param>
    ''' <returns>String certificate serial number</returns>
    Public Function GetCertificateSerialNumber(ByVal oCertificate As X509Certificate) As String
        Dim sSerialNumber As String
        Try
            sSerialNumber = oCertificate.GetSerialNumberString
            ' The returned serial has its two-character pairs in the reverse order of
            ' GetSerialNumberString. Encryption.sPrepareSerialNumber applies the same reversal, so
            ' that result turns back into the store's form.
            sSerialNumber = ReverseSerialNumber(sSerialNumber)
            Return sSerialNumber
        Catch oEx As Exception
            Throw oEx
        End Try
    End Function

    ''' <summary>
    ''' Gets the certificate serial number.
    ''' </summary>
    ''' <param name="sCertificatePath">The certificate path.</param>
    ''' <returns>String certificate serial number.</returns>
    Public Function GetCertificateSerialNumber(ByVal sCertificatePath As String) As String
        Dim oCertificate As X509Certificate
        Dim sSerialNumber As String
        Try
            ' The certificate is loaded from a certificate file, so no private key is involved
            ' here.
            oCertificate = X509Certificate.CreateFromCertFile(sCertificatePath)
            sSerialNumber = GetCertificateSerialNumber(oCertificate)
            Return sSerialNumber
        Catch oEx As Exception
            Throw oEx
        End Try
    End Function

    ''' <summary>
    ''' Reverse serial number
    ''' </summary>
    ''' <param name="sInputSerialNumber">String serial number.</param>
    ''' <returns>Reverse serial number.</returns>
    Private Function ReverseSerialNumber(ByVal sInputSerialNumber As String) As String
        Dim iCounter As Short
        Dim sTempCharacters As String
        Dim oTempStringBuilder As StringBuilder
        Try
            oTempStringBuilder = New StringBuilder
            ' This walks the string backwards two characters at a time, so "0A1B2C" becomes
            ' "2C1B0A". An empty string gives an empty result. With an odd length, the first
            ' character is never copied.
            For iCounter = (sInputSerialNumber.Length - 2) To 0 Step -2
                sTempCharacters = sInputSerialNumber.Substring(iCounter, 2)
                oTempStringBuilder.Append(sTempCharacters)
            Next

            Return oTempStringBuilder.ToString
        Catch oEx As Exception
            Throw oEx
        End Try
    End Function

    ''' <summary>
    ''' Imports the PFX certificate
    ''' </summary>
    ''' <param name="iSessionHandle">The i session handle.</param>
    ''' <param name="sFullFilenamePath">Full path.</param>
    ''' <param name="sPasswordCertificate">The password certificate.</param>
    ''' <param name="sLabel">The label.</param>
    ''' <param name="sContainerName">Name of the container.</param>
    ''' <returns>Integer (-1) successful upload or exception error.</returns>
    Public Function ImportPFX(ByVal iSessionHandle As Integer, ByVal sFullFilenamePath As String, ByVal sPasswordCertificate As String, ByVal sLabel As String, ByVal sContainerName As String) As Integer
        Dim bValue As Boolean
        Try
            Dim oAuthentication As New CryptoWrapper.Authentication
            bValue = oAuthentication.ImportPFX(iSessionHandle, sFullFilenamePath, sPasswordCertificate, sLabel, sContainerName)
            ' The wrapper's Boolean is widened to Integer, so True returns -1 and False returns 0.
            Return bValue
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class

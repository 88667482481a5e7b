' Reads the digital signatures embedded in signed PDF files and classifies each signer certificate
' by its issuing authority. It resolves each signer to a registered entity, checks that the
' signatures cover and verify the document, and asks an OCSP layer whether a certificate was
' revoked or expired at a given date. The constructor loads the authority table once into
' m_dtEntidadesCertificadoras. Every issuer-based lookup afterwards matches against that cached
' copy, so construction must succeed before any other call. Certificates come from the CE2 object
' in oFirmador. For most authorities a NIF is pulled from the subject with BuscarDNI and then
' mapped to an entity id, while ACCV certificates are mapped by serial number instead. Unexpected
' exceptions are logged and replaced by a LogSavedException, and a LogSavedException raised lower
' down is rethrown as is, so each error is logged once.
Imports System
Imports System.Configuration
Imports System.Timers
Imports System.Security.Permissions
Imports System.IO
Imports System.IO.IsolatedStorage

Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Log.Client

Imports Generic.Databases
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Imports AldeVex.CEv2
Imports AldeVex.CEv2.ServidorExternoOCSP.Servicio
Imports AldeVex.CEv2.Misc

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos

Imports System.Collections.Generic
Imports iTextSharp.text.pdf

''' <summary>
''' Inheriting MarshalByRefObject lets remote callers work through a proxy, so the cached authority
''' table and the CE2 instance stay in the server-side object.
''' </summary>
Public Class CertificadoTORTAFENServidor
    Inherits MarshalByRefObject


    ''' <summary>
    ''' Must match both the table name passed to GetDataSetFromQuery and the name used to pick the
    ''' table back out of the DataSet.
    ''' </summary>
    Private Const TABLA_TIPOS_ENTIDADES_CERTIFICADORAS As String = "TIPOS_Entidades_Certificadoras"
    Private Const NOMBRE_EXTENSION_OCSP As String = "Acceso a la información de entidad emisora"
    ''' <summary>
    ''' The OCSP access method identifier of the authority information access extension, kept in
    ''' parentheses as it appears in a textual rendering of that extension.
    ''' </summary>
    Private Const OID_URL_OCSP As String = "(1.3.6.1.5.5.7.48.1)"
    ''' <summary>
    ''' VerificarIntegridadFirmasSegunNIF compares this against the signer's NIF after ToUpper, so a
    ''' NIF starting with "q" is also caught, and switches that signature to the strict
    ''' last-revision rule.
    ''' </summary>
    Private Const LETRA_NIF_COLEGIOS_PROFESIONALES As String = "Q"

    ''' <summary>
    ''' getNombreCertificado and getCACertificado strip this character from what they return, so
    ''' their results never contain it.
    ''' </summary>
    Public Const SEPARADOR_FIRMAS As String = "|"

    ''' <summary>
    ''' Shared by all extraction, hashing, PDF signing and OCSP calls of this instance; it is
    ''' created once in the constructor.
    ''' </summary>
    Private oFirmador As CE2
    ''' <summary>
    ''' Rows carry Descripcion and Id_Entidad_Certificadora. It stays Nothing if the query brings
    ''' back no tables, and any later lookup against it then fails and surfaces as a
    ''' LogSavedException.
    ''' </summary>
    Private m_dtEntidadesCertificadoras As DataTable

    ''' <summary>
    ''' The signer is created before the authority table is loaded, so a database failure makes New
    ''' itself throw a LogSavedException.
    ''' </summary>
    Public Sub New()
        oFirmador = New CE2()
        GetEntidadesCertificadoras()
    End Sub

    Private Sub GetEntidadesCertificadoras()
        Try
            Dim dSetDatos As DataSet = New DataSet
            Dim oCmd As IDbCommand = Consultas.dbCmdSelectTiposEntidadesCertificadoras()
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSetDatos, TABLA_TIPOS_ENTIDADES_CERTIFICADORAS)
            If (Not dSetDatos Is Nothing) And dSetDatos.Tables.Count > 0 Then
                ' Copy gives a table with the same schema and rows that is independent of
                ' dSetDatos, so the cache keeps its data after the local DataSet goes away.
                m_dtEntidadesCertificadoras = dSetDatos.Tables(TABLA_TIPOS_ENTIDADES_CERTIFICADORAS).Copy
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Single quotes are doubled to fit DataTable.Select filter syntax, so a description such as
    ''' O'X becomes 'O''X'. When no row matches, Select returns an empty array and indexing (0)
    ''' throws. That error is logged and rethrown, so the -1 set above is not returned on that path.
    ''' </summary>
    Public Function GetIdEntidadCertificadora(ByVal sEntidadCertificadora As String) As Integer
        GetIdEntidadCertificadora = -1
        Try
            GetIdEntidadCertificadora = m_dtEntidadesCertificadoras.Select("Descripcion = '" + Replace(sEntidadCertificadora, "'", "''") + "'")(0)("Id_Entidad_Certificadora")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Both results go back through the ByRef arguments: the signing certificate's serial number
    ''' comes from FirmaDigital and the NIF from Entidad. The authority id that
    ''' DameCertificadoDeFirma fills is kept only in a local and discarded.
    ''' </summary>
    Public Sub GetClavesEntidad(ByVal iIdEntidad As Integer, ByRef sNumeroSerieCertificado As String, ByRef sDni As String)
        Dim oEntidad As Entidad
        Dim oFirmaDigital As FirmaDigital
        Dim iIdAutoridadCertificadora As Integer
        Try
            oFirmaDigital = New FirmaDigital
            oEntidad = New Entidad

            oFirmaDigital.DameCertificadoDeFirma(iIdEntidad, iIdAutoridadCertificadora, sNumeroSerieCertificado)
            sDni = oEntidad.GetNifDeEntidad(iIdEntidad)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Convenience overload: no certificate bytes, no signing dates, and the unevaluable-signature
    ''' flag is read into a local and dropped.
    ''' </summary>
    Public Function GetCertificadosArchivoGenerico(ByVal sRutaArchivo As String) As DataTable
        Dim bTieneFirmaNoEvaluable As Boolean = False
        Try
            Return GetCertificadosArchivoGenerico(sRutaArchivo, bTieneFirmaNoEvaluable, False, False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds one row per end-entity signer certificate. Certificates with an authority id of -1 or
    ''' lower are skipped, and so are certificates detected as the authority's own intermediate.
    ''' bExisteFirmaNoEvaluable is set by CE2 during extraction.
    ''' </summary>
    Public Function GetCertificadosArchivoGenerico(ByVal sRutaArchivo As String, ByRef bExisteFirmaNoEvaluable As Boolean, Optional ByVal bIncluirCertificados As Boolean = False, Optional ByVal bIncluirFechaFirma As Boolean = False) As DataTable
        Dim oListaCertificados As ArrayList
        Dim oListaCertificadosDN As ArrayList

        Dim oCertificado As Org.BouncyCastle.X509.X509Certificate

        Dim oDtCertificados As DataTable

        Dim oDrCertificado As DataRow
        Dim oEntidad As FirmaDigital

        Dim iCA As Integer

        Dim iIdEntidad As Integer

        Dim NifLicenciado As String

        Dim oEntidadDB As Entidad

        Dim oFechasFirmas As ArrayList

        Try
            ' If the file does not exist, oDtCertificados is never assigned and the caller
            ' receives Nothing rather than an empty table.
            If File.Exists(sRutaArchivo) Then
                oFechasFirmas = New ArrayList()
                oListaCertificados = New ArrayList()
                ' With dates requested, CE2 fills the certificate list and the date list side by
                ' side. Otherwise it returns only the certificate list.
                If (bIncluirFechaFirma) Then
                    oFirmador.ObtenerCertificadosDocumento(sRutaArchivo, bExisteFirmaNoEvaluable, oListaCertificados, oFechasFirmas)
                Else
                    oListaCertificados = oFirmador.ObtenerCertificadosDocumento(sRutaArchivo, bExisteFirmaNoEvaluable)
                End If
                oDtCertificados = New DataTable("Certificados")

                oDtCertificados.Columns.Add("Nombre")
                oDtCertificados.Columns.Add("NIF")
                oDtCertificados.Columns.Add("CA")
                oDtCertificados.Columns.Add("NombreCA")
                oDtCertificados.Columns.Add("NumeroSerie")
                oDtCertificados.Columns.Add("IdEntidad")

                ' The optional columns exist only under their flags, and the loop writes them only
                ' under the same flags, because writing to an absent column would throw.
                If (bIncluirCertificados) Then
                    oDtCertificados.Columns.Add("Certificado", Type.GetType("System.Byte[]"))
                End If

                If bIncluirFechaFirma Then
                    oDtCertificados.Columns.Add("FechaFirma", Type.GetType("System.DateTime"))
                End If

                oDtCertificados.Columns.Add("FechaInicioValidezCertificado", Type.GetType("System.DateTime"))
                oDtCertificados.Columns.Add("FechaFinValidezCertificado", Type.GetType("System.DateTime"))

                If Not (oListaCertificados Is Nothing) Then
                    oEntidadDB = New Entidad()
                    For Each oCertificado In oListaCertificados
                        ' The authority id comes from a case-insensitive match of the cached
                        ' descriptions against the issuer DN.
                        iCA = getCACertificado(oCertificado)
                        If iCA > -1 Then
                            ' A certificate whose subject simple name contains the authority's own
                            ' description counts as an intermediate of that authority and gets no
                            ' row. Each check re-encodes the BouncyCastle certificate into an
                            ' X509Certificate2.
                            If bEsCertificadoIntermedio(New Security.Cryptography.X509Certificates.X509Certificate2(oCertificado.GetEncoded()), iCA) = True Then
                                Continue For
                            Else

                                oDrCertificado = oDtCertificados.NewRow
                                ' Nombre comes from the subject CN, shaped by the authority rules
                                ' in getNombreCertificado. NombreCA is the issuer CN, or the
                                ' issuer OU for FNMT.
                                oDrCertificado("Nombre") = getNombreCertificado(New Security.Cryptography.X509Certificates.X509Certificate2(oCertificado.GetEncoded()), iCA)
                                oDrCertificado("NombreCA") = getCACertificado(New Security.Cryptography.X509Certificates.X509Certificate2(oCertificado.GetEncoded()), iCA)
                                oDrCertificado("CA") = iCA

                                If (bIncluirCertificados) Then
                                    oDrCertificado("Certificado") = oCertificado.GetEncoded()
                                End If

                                If (bIncluirFechaFirma) Then
                                    ' The date is found by the certificate's position in its list.
                                    ' IndexOf returns the first equal entry, so both lists must
                                    ' stay in the same order.
                                    oDrCertificado("FechaFirma") = oFechasFirmas(oListaCertificados.IndexOf(oCertificado))
                                    ' An unset signing date, DateTime.MinValue, is replaced by the
                                    ' placeholder written on the next line.
                                    If (oDrCertificado("FechaFirma") = "01/01/0001") Then
                                        oDrCertificado("FechaFirma") = "01/01/1900"
                                    End If
                                End If

                                ' Authorities not listed in any Case leave NumeroSerie, NIF and
                                ' IdEntidad unset (DBNull) but still get a row.
                                Select Case iCA
                                    Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.ACCV
                                        Dim oCertificadoX509 As New Security.Cryptography.X509Certificates.X509Certificate(oCertificado.GetEncoded())

                                        oDrCertificado("NumeroSerie") = oCertificadoX509.GetSerialNumberString()
                                        oEntidad = New FirmaDigital()

                                        ' ACCV signers are resolved by certificate serial number,
                                        ' not by NIF. An id of zero or below becomes -1 and the
                                        ' NIF is left empty.
                                        iIdEntidad = oEntidad.DameIdEntidadDeNumeroSerie(oDrCertificado("NumeroSerie"))
                                        If (iIdEntidad <= 0) Then
                                            iIdEntidad = -1
                                            oDrCertificado("NIF") = ""
                                        Else
                                            NifLicenciado = oEntidadDB.GetNifDeEntidad(iIdEntidad)
                                            oDrCertificado("NIF") = NifLicenciado
                                        End If

                                        oDrCertificado("IdEntidad") = iIdEntidad


                                    Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.ACA_Colegios_Profesionales, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.CAMERFIRMA_AA_PP, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.CERES, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.FNMT
                                        Dim oCertificadoX509 As New Security.Cryptography.X509Certificates.X509Certificate(oCertificado.GetEncoded())

                                        oDrCertificado("NumeroSerie") = oCertificadoX509.GetSerialNumberString()

                                        ' The first BuscarDNI match is taken as the NIF, and an
                                        ' empty string is used when nothing matches.
                                        oListaCertificadosDN = BuscarDNI(oCertificado.SubjectDN.ToString())
                                        oDrCertificado("NIF") = ""
                                        If (oListaCertificadosDN.Count > 0) Then
                                            oDrCertificado("NIF") = oListaCertificadosDN(0)
                                        End If

                                        ' ExisteNIF fills iIdEntidad by reference when the NIF is
                                        ' found, and iIdEntidad is reset first. If the NIF is not
                                        ' found, -1 is written explicitly.
                                        iIdEntidad = -1
                                        If (oEntidadDB.ExisteNIF(oDrCertificado("NIF"), iIdEntidad)) Then
                                            oDrCertificado("IdEntidad") = iIdEntidad
                                        Else
                                            oDrCertificado("IdEntidad") = -1
                                        End If

                                    Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.ZENITH
                                        Dim oCertificadoX509 As New Security.Cryptography.X509Certificates.X509Certificate(oCertificado.GetEncoded())

                                        oDrCertificado("NumeroSerie") = oCertificadoX509.GetSerialNumberString()

                                        oListaCertificadosDN = BuscarDNI(oCertificado.SubjectDN.ToString())
                                        oDrCertificado("NIF") = ""
                                        If (oListaCertificadosDN.Count > 0) Then
                                            oDrCertificado("NIF") = oListaCertificadosDN(0)
                                        End If

                                        ' The ZENITH branch writes iIdEntidad only when ExisteNIF
                                        ' returns True, and -1 otherwise.
                                        If (oEntidadDB.ExisteNIF(oDrCertificado("NIF"), iIdEntidad)) Then
                                            oDrCertificado("IdEntidad") = iIdEntidad
                                        Else
                                            oDrCertificado("IdEntidad") = -1
                                        End If
                                End Select

                                ' The validity period is taken from the BouncyCastle certificate,
                                ' not from the X509 copies built above.
                                oDrCertificado("FechaInicioValidezCertificado") = oCertificado.NotBefore
                                oDrCertificado("FechaFinValidezCertificado") = oCertificado.NotAfter

                                oDtCertificados.Rows.Add(oDrCertificado)
                            End If
                        End If
                    Next
                End If
            End If

            Return oDtCertificados

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The Finally block drops the local references on every exit path, including the
            ' rethrows.
            oListaCertificados = Nothing
            oListaCertificadosDN = Nothing
            oEntidad = Nothing
            oEntidadDB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a narrower table than GetCertificadosArchivoGenerico: no name columns and no
    ''' intermediate-certificate filter. For the NIF-based authorities, the NIF found in the subject
    ''' is what goes into NumeroSerie, and the entity id comes from Arquitecto.GetColegiadoFromNif.
    ''' There is no File.Exists check here, so a missing file reaches CE2 directly.
    ''' </summary>
    Public Function GetCertificadosArchivo(ByVal sRutaArchivo As String, ByVal bIncluirCertificado As Boolean, ByVal bIncluirFechasFirmas As Boolean) As DataTable
        Dim oListaCertificados As ArrayList
        Dim oCertificado As Org.BouncyCastle.X509.X509Certificate

        Dim oDtCertificados As DataTable
        Dim oDrCertificado As DataRow
        Dim oEntidad As FirmaDigital

        Dim oArquitecto As Arquitecto

        Dim iCA As Integer

        Dim dSetInfo As DataSet

        Dim bTieneFirmaNoEvaluable As Boolean = False

        Dim oListaFechasFirmas As ArrayList

        Try
            oListaCertificados = New ArrayList()
            oListaFechasFirmas = New ArrayList()

            If bIncluirFechasFirmas Then
                oFirmador.ObtenerCertificadosDocumento(sRutaArchivo, bTieneFirmaNoEvaluable, oListaCertificados, oListaFechasFirmas)
            Else
                oListaCertificados = oFirmador.ObtenerCertificadosDocumento(sRutaArchivo, bTieneFirmaNoEvaluable)
            End If

            oDtCertificados = New DataTable("Certificados")
            oDtCertificados.Columns.Add("IdEntidad")
            oDtCertificados.Columns.Add("CA")
            oDtCertificados.Columns.Add("NumeroSerie")
            If bIncluirCertificado Then oDtCertificados.Columns.Add("Certificado", Type.GetType("System.Byte[]"))
            If bIncluirFechasFirmas Then oDtCertificados.Columns.Add("FechaFirma", Type.GetType("System.DateTime"))
            oDtCertificados.Columns.Add("FechaInicioValidezCertificado", Type.GetType("System.DateTime"))
            oDtCertificados.Columns.Add("FechaFinValidezCertificado", Type.GetType("System.DateTime"))

            If Not (oListaCertificados Is Nothing) Then
                For Each oCertificado In oListaCertificados
                    ' The row is created before the authority check and is simply not added when
                    ' the authority id is -1 or lower.
                    oDrCertificado = oDtCertificados.NewRow
                    iCA = getCACertificado(oCertificado)
                    If iCA > -1 Then
                        If bIncluirCertificado Then
                            oDrCertificado("Certificado") = oCertificado.GetEncoded()
                        End If

                        If bIncluirFechasFirmas Then
                            ' Unlike the generic version, an unset date is copied through as
                            ' DateTime.MinValue.
                            oDrCertificado("FechaFirma") = oListaFechasFirmas(oListaCertificados.IndexOf(oCertificado))
                        End If

                        oDrCertificado("CA") = iCA

                        Select Case iCA
                            Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.ACCV
                                Dim oCertificadoX509 As New Security.Cryptography.X509Certificates.X509Certificate(oCertificado.GetEncoded())

                                oDrCertificado("NumeroSerie") = oCertificadoX509.GetSerialNumberString()
                                oEntidad = New FirmaDigital()

                                oDrCertificado("IdEntidad") = oEntidad.DameIdEntidadDeNumeroSerie(oDrCertificado("NumeroSerie"))

                                ' A serial number with no registered entity ends up as -1, as does
                                ' any id of zero or below.
                                If Not (oDrCertificado("IdEntidad") > 0) Then
                                    oDrCertificado("IdEntidad") = -1
                                End If

                            Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.ACA_Colegios_Profesionales, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.CAMERFIRMA_AA_PP, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.CERES, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.FNMT
                                ' BuscarDNI(...)(0) throws when the subject holds no match. The
                                ' whole call then fails with a LogSavedException instead of
                                ' skipping this certificate.
                                oDrCertificado("NumeroSerie") = BuscarDNI(oCertificado.SubjectDN.ToString())(0)
                                oArquitecto = New Arquitecto()

                                dSetInfo = New DataSet()

                                dSetInfo = oArquitecto.GetColegiadoFromNif(oDrCertificado("NumeroSerie"))
                                ' The first row of the first table gives Id_Entidad. A missing
                                ' DataSet, table or row yields -1.
                                If Not dSetInfo Is Nothing AndAlso dSetInfo.Tables.Count > 0 AndAlso dSetInfo.Tables(0).Rows.Count > 0 Then
                                    oDrCertificado("IdEntidad") = dSetInfo.Tables(0).Rows(0)("Id_Entidad")
                                Else
                                    oDrCertificado("IdEntidad") = -1
                                End If

                        End Select

                        oDrCertificado("FechaInicioValidezCertificado") = oCertificado.NotBefore
                        oDrCertificado("FechaFinValidezCertificado") = oCertificado.NotAfter

                        oDtCertificados.Rows.Add(oDrCertificado)
                    End If
                Next
            End If

            Return oDtCertificados

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Returns True whenever CE2 returns a list, even an empty one, and also when extraction
    ''' throws, after logging the path. It returns False only when CE2 returns Nothing.
    ''' </summary>
    Public Function bArchivoFirmadoDigitalmente(ByVal sRutaArchivo As String) As Boolean
        Dim oCertificados As ArrayList
        Dim bExisteFirmaNoEvaluada As Boolean = False
        Try
            oCertificados = New ArrayList
            Try
                oCertificados = oFirmador.ObtenerCertificadosDocumento(sRutaArchivo, bExisteFirmaNoEvaluada)
            Catch ex As Exception
                LogServer.SaveEventInLogFile("Ruta del archivo:   " & sRutaArchivo)
                Return True
            End Try

            If Not oCertificados Is Nothing Then
                Return True
            Else
                Return False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns True when there are no signatures. Otherwise it needs some signature that belongs to
    ''' the last revision, covers the whole document and verifies. If VerifySignature throws for any
    ''' signature reached before that, the result is False at once. Example: two signatures in
    ''' revisions 1 and 2 of 2; only the revision-2 one can make this True, and a tampered revision
    ''' 1 alone does not block it.
    ''' </summary>
    Public Function VerificarIntegridadFirmas(ByVal sRutaArchivo As String) As Boolean
        Try
            Dim pdfReader As New iTextSharp.text.pdf.PdfReader(sRutaArchivo)
            Dim af As AcroFields = pdfReader.AcroFields
            Dim names As List(Of String) = af.GetSignatureNames

            If names.Count = 0 Then Return True 'No tiene firmas

            For Each signatureName As String In names
                Dim allCoverdDoc As Boolean = af.SignatureCoversWholeDocument(signatureName)
                ' GetRevision and TotalRevisions use the same numbering, so equality marks the
                ' signature that closes the document's final revision.
                Dim sigIndex As Integer = af.GetRevision(signatureName)
                Dim total As Integer = af.TotalRevisions

                Dim pkcs As PdfPKCS7
                Try
                    pkcs = af.VerifySignature(signatureName)
                Catch ex As Exception
                    Return False
                End Try

                Dim signDate As DateTime = pkcs.SignDate

                Dim errorFirma As Boolean = Not pkcs.Verify

                If sigIndex = total Then 'Si es la última firma
                    If allCoverdDoc AndAlso Not errorFirma Then
                        Return True 'Con que una esté bien me vale
                    End If
                End If
            Next

            Return False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the path overload, but the PDF is read from bytes in memory.
    ''' </summary>
    Public Function VerificarIntegridadFirmas(ByVal obytesArchivoPdf As Byte()) As Boolean
        Try

            Dim pdfReader As New iTextSharp.text.pdf.PdfReader(obytesArchivoPdf)
            Dim af As AcroFields = pdfReader.AcroFields
            Dim names As List(Of String) = af.GetSignatureNames

            If names.Count = 0 Then Return True 'No tiene firmas

            For Each signatureName As String In names
                Dim allCoverdDoc As Boolean = af.SignatureCoversWholeDocument(signatureName)
                Dim sigIndex As Integer = af.GetRevision(signatureName)
                Dim total As Integer = af.TotalRevisions

                Dim pkcs As PdfPKCS7
                Try
                    pkcs = af.VerifySignature(signatureName)
                Catch ex As Exception
                    Return False
                End Try

                Dim signDate As DateTime = pkcs.SignDate

                Dim errorFirma As Boolean = Not pkcs.Verify

                If sigIndex = total Then 'Si es la última firma
                    If allCoverdDoc AndAlso Not errorFirma Then
                        Return True 'Con que una esté bien me vale
                    End If
                End If
            Next

            Return False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Checks one signature of a file for the signatures screen: the file's signatures must verify and cover it
    ''' (else NoCumpleIntegridad); then the signer's certificate (oCertificado, of the authority iIdCA) must not be
    ''' revoked at the signing date (Revocado gives CertificadoRevocado; no answer, ImposibleComprobarRevocacion).
    ''' Its expiry does not count: the file was signed while it was in force.
    ''' </summary>
    Public Sub ComprobarValidezFirmasArchivo(ByVal sRutaArchivo As String, ByVal oCertificado As Byte(), ByVal iIdCA As Integer, ByVal dtFechaFirma As Date, _
                                             ByRef eResultado As ComponentesDeServidor.Constantes.TiposErroresValidacionFirmas)
        Dim eRespuesta As ComponentesDeServidor.Constantes.TipoRespuestaOCSP
        Dim oRespuestaOCSP As Byte() = Nothing
        Try
            If Not VerificarIntegridadFirmas(sRutaArchivo) Then
                eResultado = ComponentesDeServidor.Constantes.TiposErroresValidacionFirmas.NoCumpleIntegridad
                Return
            End If

            ' TORTAFEN certificates are checked against the local serial-number store. All others
            ' go through ComprobarOCSP with the issuer name, the certificate's NotAfter and the
            ' signing date, with bComprobarCaducidad False so an expiry result is turned into
            ' Valido. The OCSP answer bytes are not kept.
            Dim oCert As New Security.Cryptography.X509Certificates.X509Certificate2(oCertificado)
            If iIdCA = ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.TORTAFEN Then
                eRespuesta = ComprobacionOCSP_TORTAFEN(oCert)
            Else
                eRespuesta = ComprobarOCSP(oCert.GetSerialNumberString(), getCACertificado(oCert, iIdCA), oCert.NotAfter, dtFechaFirma, oRespuestaOCSP, False, False, getDNICertificado(oCert))
            End If

            ' A TORTAFEN serial that is not registered comes back as Caducado, which no Case
            ' lists, so it ends as ImposibleComprobarRevocacion. ErrorDesconocido, which
            ' ObtenerRespuestaOCSP returns for most authorities whose certificate has not expired,
            ' lands there too.
            Select Case eRespuesta
                Case ComponentesDeServidor.Constantes.TipoRespuestaOCSP.Valido, ComponentesDeServidor.Constantes.TipoRespuestaOCSP.good
                    eResultado = ComponentesDeServidor.Constantes.TiposErroresValidacionFirmas.Valido
                Case ComponentesDeServidor.Constantes.TipoRespuestaOCSP.Revocado
                    eResultado = ComponentesDeServidor.Constantes.TiposErroresValidacionFirmas.CertificadoRevocado
                Case Else
                    eResultado = ComponentesDeServidor.Constantes.TiposErroresValidacionFirmas.ImposibleComprobarRevocacion
            End Select
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' The first signature whose NIF starts with the professional-body letter decides the result at
    ''' once. It gives True only if it is the last revision, covers the whole document and verifies;
    ''' otherwise it gives False. All other signatures only need to verify, and their coverage and
    ''' revision are ignored. Example: A (NIF 12345678Z, verifies) then B (NIF Q1234567A, revision 2
    ''' of 2, covering, verifies) gives True; if B were revision 1 of 2 the result would be False,
    ''' whatever A did.
    ''' </summary>
    Public Function VerificarIntegridadFirmasSegunNIF(ByVal sRutaArchivo As String) As Boolean
        Try

            Dim pdfReader As New iTextSharp.text.pdf.PdfReader(sRutaArchivo)
            Dim af As AcroFields = pdfReader.AcroFields
            Dim names As List(Of String) = af.GetSignatureNames

            Dim errorFirma As Boolean
            Dim cert As Org.BouncyCastle.X509.X509Certificate
            Dim nifCert As String

            If names.Count = 0 Then Return True 'No tiene firmas

            Dim sigIndex As Integer
            Dim allCoverdDoc As Boolean
            Dim bOtrasFirmas As Boolean = True

            ' The revision count is the same for all signatures, so it is read once before the
            ' loop.
            Dim total As Integer = af.TotalRevisions

            For Each signatureName As String In names
                allCoverdDoc = af.SignatureCoversWholeDocument(signatureName)
                sigIndex = af.GetRevision(signatureName)

                Dim pkcs As PdfPKCS7
                Try
                    pkcs = af.VerifySignature(signatureName)
                Catch ex As Exception
                    Return False
                End Try

                Dim signDate As DateTime = pkcs.SignDate
                cert = pkcs.SigningCertificate

                errorFirma = Not pkcs.Verify

                ' GetNifCertificado gives an empty string when its search finds no NIF, and an
                ' empty string never starts with the letter, so that signature falls into the
                ' accumulating branch.
                nifCert = GetNifCertificado(cert)

                If nifCert.ToUpper.StartsWith(LETRA_NIF_COLEGIOS_PROFESIONALES) Then 'El certificado es de un colegio profesional, por lo tanto hay que verificar si NO se han modificado los datos después de última firma

                    If sigIndex = total Then 'Si es la última firma
                        If allCoverdDoc AndAlso Not errorFirma Then
                            Return True
                        End If
                    End If

                    Return False
                Else 'Es otro tipo de certificado que no requiere comprobación de NO modificación de datos
                    'Acumulamos el resultado de las demás firmas
                    bOtrasFirmas = bOtrasFirmas And (Not errorFirma)
                End If

            Next

            Return bOtrasFirmas

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

''' <summary>
''' Every id in oColegiados must appear in the IdEntidad column of the file's signer table. A
''' Nothing or empty list gives True without opening the file. Example: ids {12, 40} against rows
''' with IdEntidad 12 and -1 returns False when it reaches 40.
''' </summary>
Public Function ComprobarFirmasArchivo(ByVal sRutaArchivo As String, ByVal oColegiados As ArrayList) As Boolean
Dim iIdColegiado As Integer
Dim oDtFirmas As DataTable

Try
If Not oColegiados Is Nothing AndAlso oColegiados.Count > 0 Then
	oDtFirmas = GetCertificadosArchivo(sRutaArchivo, False, False)
	For Each iIdColegiado In oColegiados
		If oDtFirmas.Select("IdEntidad=" & iIdColegiado).Length <= 0 Then
			Return False
		End If
	Next
End If

Return True
Catch ex As LogSavedException
Throw ex
Catch ex As Exception
LogClient.SaveErrorInRemoteLogFile(ex)
Throw New LogSavedException()
End Try
End Function

''' <summary>
''' Same check as the ArrayList overload, with the required ids read from the Id_Entidad column of
''' each row.
''' </summary>
Public Function ComprobarFirmasArchivo(ByVal sRutaArchivo As String, ByVal dtColegiados As DataTable) As Boolean
Dim iIdColegiado As Integer
Dim oDtFirmas As DataTable
Dim drFirmante As DataRow

Try
If Not dtColegiados Is Nothing AndAlso dtColegiados.Rows.Count > 0 Then
	oDtFirmas = GetCertificadosArchivo(sRutaArchivo, False, False)
	For Each drFirmante In dtColegiados.Rows
		iIdColegiado = drFirmante("Id_Entidad")

		If oDtFirmas.Select("IdEntidad=" & iIdColegiado).Length <= 0 Then
			Return False
		End If
	Next
End If

Return True
Catch ex As LogSavedException
Throw ex
Catch ex As Exception
LogClient.SaveErrorInRemoteLogFile(ex)
Throw New LogSavedException()
End Try
End Function

    ''' <summary>
    ''' Compares two tables already loaded from the database, without reading any file. The
    ''' signatures table is filtered on Id_Entidad, not IdEntidad. An empty dtColsFirmantes gives
    ''' True, while Nothing throws and becomes a LogSavedException.
    ''' </summary>
    Public Function ComprobarFirmasArchivoBBDD(ByVal dtFirmasArchivo As DataTable, ByVal dtColsFirmantes As DataTable) As Boolean
        Dim iIdColegiado As Integer
        Dim drFirmante As DataRow

        Try
            For Each drFirmante In dtColsFirmantes.Rows
                iIdColegiado = drFirmante("Id_Entidad")
                If dtFirmasArchivo.Select("Id_Entidad=" & iIdColegiado).Length <= 0 Then
                    Return False
                End If
            Next

            Return True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Public Function ComprobarOCSP(ByVal sNumeroSerie As String, ByVal sNombreClaveCN As String, ByVal dtFechaFinValidezCertificado As Date, ByVal dFechaFirma As Date, ByRef oRespuestaOCSP As Byte(), ByRef bRespuestaValidada As Boolean, ByVal bComprobarCaducidad As Boolean, ByVal sNif As String) As ComponentesDeServidor.Constantes.TipoRespuestaOCSP
        Dim resultadoRespuesta As ComponentesDeServidor.Constantes.TipoRespuestaOCSP
        Try
            ' Several issuer spellings are folded into the keys used in the OCSP table: "CERES"
            ' and "AC Representación CERES" become "CERES_", and "AC Sector Público Ceres" becomes
            ' "AC Administración Pública Ceres".
            If sNombreClaveCN = "CERES" Then sNombreClaveCN = "CERES_"
            If sNombreClaveCN = "AC Representación CERES" Then sNombreClaveCN = "CERES_"
            If sNombreClaveCN = "AC Sector Público Ceres" Then sNombreClaveCN = "AC Administración Pública Ceres"

            resultadoRespuesta = ObtenerRespuestaOCSP(sNumeroSerie, sNombreClaveCN, dtFechaFinValidezCertificado, dFechaFirma, oRespuestaOCSP, bRespuestaValidada, bComprobarCaducidad, sNif)
            ' The retry fires only for the exact, case-sensitive key "Ceres". Because
            ' oRespuestaOCSP and bRespuestaValidada are passed ByRef again, they hold the second
            ' call's values even when the first result is the one kept.
            If sNombreClaveCN = "Ceres" And resultadoRespuesta <> ComponentesDeServidor.Constantes.TipoRespuestaOCSP.Valido Then
                sNombreClaveCN = "AC Administración Pública Ceres" ''Ceres cambió la entidad generadora de las firmas en 2011
                Dim resultadoRespuestaAcSectorPublicoCeres As ComponentesDeServidor.Constantes.TipoRespuestaOCSP = ObtenerRespuestaOCSP(sNumeroSerie, sNombreClaveCN, dtFechaFinValidezCertificado, dFechaFirma, oRespuestaOCSP, bRespuestaValidada, bComprobarCaducidad, sNif)
                If resultadoRespuestaAcSectorPublicoCeres = ComponentesDeServidor.Constantes.TipoRespuestaOCSP.Valido Then 'Solo si valida con este último se devuelve como válida
                    resultadoRespuesta = resultadoRespuestaAcSectorPublicoCeres
                End If
            End If
            ' With expiry checking off, Caducado is reported as Valido, while Revocado and the
            ' other outcomes pass through unchanged.
            If bComprobarCaducidad = False Then
                If resultadoRespuesta = ComponentesDeServidor.Constantes.TipoRespuestaOCSP.Caducado Then resultadoRespuesta = ComponentesDeServidor.Constantes.TipoRespuestaOCSP.Valido
            End If

            Return resultadoRespuesta
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The authority id is looked up by ClaveCa in the OCSP table. Only CERES_UAE and
    ''' CERES_CAMERFIRMA lead to a real OCSP query through CE2. Every other authority only gets the
    ''' expiry comparison below, and a non-expired certificate there keeps ErrorDesconocido.
    ''' </summary>
    Private Function ObtenerRespuestaOCSP(ByVal sNumeroSerie As String, ByVal sNombreClaveCN As String, ByVal dtFechaFinValidezCertificado As Date, ByVal dFechaFirma As Date, ByRef oRespuestaOCSP As Byte(), ByRef bRespuestaValidada As Boolean, ByVal bComprobarCaducidad As Boolean, ByVal sNif As String) As ComponentesDeServidor.Constantes.TipoRespuestaOCSP
        Try
            Dim resultadoRespuesta As ComponentesDeServidor.Constantes.TipoRespuestaOCSP = ComponentesDeServidor.Constantes.TipoRespuestaOCSP.ErrorDesconocido
            Dim sUrlOCSP As String = String.Empty
            Dim sCertificadoEntidadIntermediaORaiz As String = String.Empty
            Dim iIdEntidadCertificadora As ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas = CInt(Utilidades.DameValorCampoEnTabla("TIPOS_Entidades_Certificadoras_OCSP", "Id_entidad_certificadora", "ClaveCa", sNombreClaveCN))
            Dim sRutaDatosValidacionRespuestaOcsp As String
            If iIdEntidadCertificadora = ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.CERES_UAE Or iIdEntidadCertificadora = ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.CERES_CAMERFIRMA Then
                sCertificadoEntidadIntermediaORaiz = Utilidades.DameValorCampoEnTabla("TIPOS_Entidades_Certificadoras_OCSP", "ClaveCaIntermediaORaiz", "ClaveCa", sNombreClaveCN)
                sUrlOCSP = Utilidades.DameValorCampoEnTabla("TIPOS_Entidades_Certificadoras_OCSP", "UrlOcsp", "ClaveCa", sNombreClaveCN)
                sRutaDatosValidacionRespuestaOcsp = Utilidades.DameValorCampoEnTabla("TIPOS_Entidades_Certificadoras_OCSP", "RutaArchivoCertComprobacionRespuestaFirmada", "ClaveCa", sNombreClaveCN)
                LogServer.SaveEventInLogFile("Comprobando ocsp " & sNumeroSerie & " " & sNombreClaveCN & " " & sCertificadoEntidadIntermediaORaiz)
                ' The query runs only when both the intermediate or root key and the OCSP URL
                ' lookups returned something; otherwise ErrorDesconocido is returned.
                If Not sCertificadoEntidadIntermediaORaiz Is Nothing And Not sUrlOCSP Is Nothing Then
                    resultadoRespuesta = oFirmador.ComprobarCertificadosOSCP(sNumeroSerie, sNombreClaveCN, dtFechaFinValidezCertificado, dFechaFirma, oRespuestaOCSP)
                End If
            Else
                ' When the NIF is empty or equals the literal on this line, the expiry comparison
                ' is skipped. Example: NotAfter one day before dFechaFirma with any other NIF
                ' gives Caducado.
                If Not sNif = "" And Not sNif = "1575005B" Then   ' En este caso no hacemos esa comprobación cuando es el nif de Camerfirma o coresponda aun certificado de firma de servidor de la aplicación  OCSP
                    If dtFechaFinValidezCertificado < dFechaFirma Then
                        resultadoRespuesta = ComponentesDeServidor.Constantes.TipoRespuestaOCSP.Caducado
                    End If
                End If
            End If

            Return resultadoRespuesta
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Defaults bComprobarCaducidad to True, so an expired certificate is reported as such.
    ''' </summary>
    Public Function ComprobarOCSP(ByVal dSetCert As DataSet, ByVal iIdioma As Byte) As DataSet
        Try
            Return ComprobarOCSP(dSetCert, iIdioma, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Works on the first table of dSetCert, which must have NumeroSerie, NombreCa,
    ''' FechaFinValidezCertificado and Nif, and optionally FechaComprobacion and titulo. It adds
    ''' Resultado and Mensaje, so a second call on the same DataSet fails because those columns
    ''' already exist. A Nothing DataSet reaches AcceptChanges and ends as a LogSavedException.
    ''' </summary>
    Public Function ComprobarOCSP(ByVal dSetCert As DataSet, ByVal iIdioma As Byte, ByVal bComprobarCaducidad As Boolean) As DataSet

        Dim drCert As DataRow
        Dim dFechaComprobacion As Date
        Dim oRespuestaOCSP As Byte()
        Dim iResultadoComprobacionOCSP As Integer
        Dim sMotivo As String = ""
        Try
            If Not dSetCert Is Nothing Then
                dSetCert.Tables(0).Columns.Add("Resultado")
                dSetCert.Tables(0).Columns.Add("Mensaje")

                For Each drCert In dSetCert.Tables(0).Rows
                    ' Each row starts as "1" and only becomes "0" on a revoked or expired answer.
                    ' An exception inside one row is logged, leaves that row at "1" and does not
                    ' stop the loop.
                    drCert("Resultado") = "1"
                    Try
                        If dSetCert.Tables(0).Columns.Contains("FechaComprobacion") Then
                            dFechaComprobacion = drCert("FechaComprobacion")
                        Else
                            ' Without a FechaComprobacion column, each row is checked at the
                            ' current server time.
                            dFechaComprobacion = Now
                        End If

                        LogServer.SaveEventInLogFile("Certificado comprobación comenzando " & drCert("numeroSerie") & " emitido por " & drCert("NombreCa") & " de " & drCert("Nif") & " a fecha:" & dFechaComprobacion)
                        iResultadoComprobacionOCSP = ComprobarOCSP(drCert("NumeroSerie"), drCert("NombreCa"), drCert("FechaFinValidezCertificado"), dFechaComprobacion, oRespuestaOCSP, False, bComprobarCaducidad, drCert("Nif"))
                        ' The numeric results are matched to their wording on the next two lines:
                        ' 2 produces "revocado" and 1 produces "caducado".
                        If iResultadoComprobacionOCSP = 2 Or iResultadoComprobacionOCSP = 1 Then
                            If iResultadoComprobacionOCSP = 2 Then sMotivo = "revocado"
                            If iResultadoComprobacionOCSP = 1 Then sMotivo = "caducado"
                            drCert("Mensaje") = ""
                            If iIdioma = 1 Then
                                If dSetCert.Tables(0).Columns.Contains("titulo") Then
                                    LogServer.SaveEventInLogFile("tiene titulo")
                                    ' The title is stripped of ".pdf" or ".PDF" and used as a
                                    ' prefix, so "Plano.pdf" gives "Plano: " before the message.
                                    drCert("Mensaje") = drCert("Mensaje") & drCert("titulo").replace(".pdf", "").replace(".PDF", "") & ": "
                                End If
                                drCert("Mensaje") = drCert("Mensaje") & "Certificado digital con número de serie " & drCert("numeroSerie") & " asociado a NIF " & drCert("Nif") & " está " & sMotivo & ". No válido para tramitación."

                            Else
                                If dSetCert.Tables(0).Columns.Contains("titulo") Then
                                    LogServer.SaveEventInLogFile("tiene titulo")
                                    drCert("Mensaje") = drCert("Mensaje") & drCert("titulo").replace(".pdf", "").replace(".PDF", "") & ": "
                                End If
                                ' Any iIdioma other than 1 gets this alternative wording of the
                                ' same message.
                                drCert("Mensaje") = drCert("Mensaje") & "Certificado dixital con número de serie " & drCert("numeroSerie") & " asociado a NIF " & drCert("Nif") & " está " & sMotivo & ". Non válido para tramitación."
                            End If
                            drCert("Resultado") = "0"
                        End If
                        LogServer.SaveEventInLogFile("Certificado comprobación " & drCert("numeroSerie") & " emitido por " & drCert("NombreCa") & " de " & drCert("Nif") & " a fecha:" & dFechaComprobacion.ToString & " con respuesta:" & iResultadoComprobacionOCSP.ToString)
                    Catch ex As Exception
                        drCert("Resultado") = "1"
                        LogServer.SaveErrorInLogFile(ex)
                    End Try
                Next
            End If

            ' AcceptChanges marks all rows unchanged, so the added values do not look like pending
            ' edits to a later adapter update.
            dSetCert.AcceptChanges()
            Return dSetCert
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Treats registration in the FirmaDigital serial store as the validity proof: a known serial
    ''' number gives Valido and an unknown one gives Caducado.
    ''' </summary>
    Private Function ComprobacionOCSP_TORTAFEN(ByVal oCert As Security.Cryptography.X509Certificates.X509Certificate2) As ComponentesDeServidor.Constantes.TipoRespuestaOCSP
        Try

            Dim sNumeroSerie As String = oCert.GetSerialNumberString()
            Dim oFirma As New FirmaDigital()

            If oFirma.ExisteCertificadoConEsteNumSerie(sNumeroSerie) Then
                Return ComponentesDeServidor.Constantes.TipoRespuestaOCSP.Valido
            Else
                Return ComponentesDeServidor.Constantes.TipoRespuestaOCSP.Caducado
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row per stored OCSP answer, using typed parameters. The verified flag is stored
    ''' as 1 or 0, and Ultima_Modificacion_Fecha is set to the server's current time when the
    ''' command is built.
    ''' </summary>
    Public Sub GuardaNuevaFirmaDigitalRespuestaOCSP(ByVal iIdEntidad As Integer, ByVal iIdEntidadCertificadora As Integer, ByVal sNombreCa As String,
                                                    ByVal sNumeroSerie As String, ByVal dFecha As Date, ByVal oRespuesta As Byte(), ByVal bRespuestaVerificada As Boolean,
                                                    ByVal iEstado As Byte, ByVal sVisado As String)

        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand
        Dim sConsulta As String

        Try
            sConsulta = "insert into instancias_Nuevas_firmas_RespuestaOCSP(id_entidad,id_entidad_certificadora,Nombre_Ca,fecha,numero_serie, Respuesta, Respuesta_Verificada, Estado, visado,Ultima_Modificacion_Fecha )"
            sConsulta = sConsulta & " Values(@IdEntidad,@IdEntidadCertificadora,@NombreCA,@Fecha,@NumeroSerie, @oRespuesta,@RespuestaValidada,@Estado,@Visado,@UltimaModificacionFecha)"

            oConn = New SqlConnection("User Id=SA;Password=<password>;Initial Catalog=soltevan;Data Source=db-server.example")
            oCmd = New SqlCommand(sConsulta, oConn)

            oCmd.Parameters.Add("@IdEntidad", SqlDbType.Int)
            oCmd.Parameters("@IdEntidad").Value = iIdEntidad
            oCmd.Parameters.Add("@IdEntidadCertificadora", SqlDbType.Int)
            oCmd.Parameters("@IdEntidadCertificadora").Value = iIdEntidadCertificadora
            oCmd.Parameters.Add("@NombreCA", SqlDbType.VarChar)
            oCmd.Parameters("@NombreCA").Value = sNombreCa
            oCmd.Parameters.Add("@Fecha", SqlDbType.DateTime)
            oCmd.Parameters("@Fecha").Value = dFecha
            oCmd.Parameters.Add("@NumeroSerie", SqlDbType.VarChar)
            oCmd.Parameters("@NumeroSerie").Value = sNumeroSerie

            oCmd.Parameters.Add("@oRespuesta", SqlDbType.Image)
            oCmd.Parameters("@oRespuesta").Value = oRespuesta
            oCmd.Parameters.Add("@RespuestaValidada", SqlDbType.TinyInt)
            oCmd.Parameters("@RespuestaValidada").Value = IIf(bRespuestaVerificada, 1, 0)
            oCmd.Parameters.Add("@Estado", SqlDbType.TinyInt)
            oCmd.Parameters("@Estado").Value = iEstado
            oCmd.Parameters.Add("@Visado", SqlDbType.VarChar)
            oCmd.Parameters("@Visado").Value = sVisado
            oCmd.Parameters.Add("@UltimaModificacionFecha", SqlDbType.DateTime)
            oCmd.Parameters("@UltimaModificacionFecha").Value = Now

            oConn.Open()
            oCmd.ExecuteNonQuery()
            oConn.Close()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the authority's description by id in the cached table. It returns True when the
    ''' subject simple name contains that text, and the function default False otherwise. An id
    ''' missing from the table makes the indexing throw, which becomes a LogSavedException.
    ''' </summary>
    Private Function bEsCertificadoIntermedio(ByVal cert As Security.Cryptography.X509Certificates.X509Certificate2, ByVal iTipoCertificado As ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas) As Boolean
        Dim sNombreEntidadCertificadora As String

        Try
            sNombreEntidadCertificadora = m_dtEntidadesCertificadoras.Select("Id_Entidad_Certificadora = " & iTipoCertificado)(0)("Descripcion")
            If (cert.GetNameInfo(Security.Cryptography.X509Certificates.X509NameType.SimpleName, False)).Contains(sNombreEntidadCertificadora) Then
                Return True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Splits the subject on commas, and every part containing "CN=" overwrites the result, so the
    ''' last CN wins. ACA_Colegios_Profesionales appends the following component and removes double
    ''' quotes. FNMT keeps only the first word, so "CN=NOMBRE APELLIDO1, O=X" gives "NOMBRE". If no
    ''' CN part exists the result is an empty string.
    ''' </summary>
    Public Function getNombreCertificado(ByVal cert As Security.Cryptography.X509Certificates.X509Certificate2, ByVal iTipoCertificado As ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas) As String

        Dim DataCertificado() As String = Nothing
        Dim sDataCertificado As String = Nothing
        Dim DataNombreApellidos() As String = Nothing
        Dim sDataNombreApellidos As String
        Dim sNombreCertificado As String = String.Empty
        Try

            DataCertificado = cert.Subject.ToString.Split(",")
            Dim i As Integer
            For i = 0 To DataCertificado.Length - 1
                sDataCertificado = DataCertificado(i)
                If sDataCertificado.Contains("CN=") Then
                    sNombreCertificado = sDataCertificado.Replace("CN=", "").Trim
                    Select Case iTipoCertificado
                        Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.ACA_Colegios_Profesionales 'CISA
                            sNombreCertificado = sNombreCertificado & ", " & DataCertificado(i + 1)
                            sNombreCertificado = sNombreCertificado.Replace("""", "")
                        Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.FNMT 'FNMT
                            DataNombreApellidos = sDataCertificado.Split(" ")
                            sDataNombreApellidos = DataNombreApellidos(0)
                            sNombreCertificado = sDataNombreApellidos.Replace("CN=", "").Trim
                    End Select
                End If

            Next
            sNombreCertificado = sNombreCertificado.Replace("|", "")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sNombreCertificado
    End Function

    ''' <summary>
    ''' Returns the first OU of the issuer for FNMT and the first CN for every other authority, or
    ''' an empty string if none is present. Example: issuer "CN=AC X, O=Y" gives "AC X".
    ''' </summary>
    Public Function getCACertificado(ByVal cert As Security.Cryptography.X509Certificates.X509Certificate2, ByVal iTipoCertificado As ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas) As String

        Dim DataCertificado() As String = Nothing
        Dim sDataCertificado As String = Nothing
        Dim sNombreCa As String = String.Empty

        Try

            DataCertificado = cert.IssuerName.Name.Split(",")
            For Each sDataCertificado In DataCertificado
                If (iTipoCertificado) = ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.FNMT Then 'FNMT
                    If sDataCertificado.Contains("OU=") Then
                        sNombreCa = sDataCertificado.Replace("OU=", "").Trim
                        Exit For
                    End If
                Else
                    If sDataCertificado.Contains("CN=") Then
                        sNombreCa = sDataCertificado.Replace("CN=", "").Trim
                        Exit For
                    End If
                End If
            Next
            sNombreCa = sNombreCa.Replace("|", "")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sNombreCa
    End Function

    ''' <summary>
    ''' Returns the id of the first cached row whose description occurs in the issuer name, compared
    ''' in upper case, or -1 if none occurs. When several descriptions match, the row order of the
    ''' cached table decides.
    ''' </summary>
    Public Function getCACertificado(ByVal cert As Security.Cryptography.X509Certificates.X509Certificate2) As Integer

        Dim sDescripcion As String = String.Empty
        Dim drCa As DataRow
        Dim iCa As Integer = -1

        Try
            For Each drCa In m_dtEntidadesCertificadoras.Rows
                sDescripcion = drCa("Descripcion")
                If (cert.IssuerName.Name.ToUpper.Contains(sDescripcion.ToUpper)) Then
                    iCa = drCa("Id_Entidad_Certificadora")
                    Exit For
                End If
            Next

            Return iCa
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same matching as the public overload, but on the BouncyCastle IssuerDN text, and an
    ''' unmatched issuer gives OtrosCertificados instead of -1.
    ''' </summary>
    Private Function getCACertificado(ByVal cert As Org.BouncyCastle.X509.X509Certificate) As Integer

        Dim sDescripcion As String = String.Empty
        Dim drCa As DataRow
        Dim iCa As Integer = ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.OtrosCertificados

        Try
            For Each drCa In m_dtEntidadesCertificadoras.Rows
                sDescripcion = drCa("Descripcion")
                If (cert.IssuerDN.ToString.ToUpper.Contains(sDescripcion.ToUpper)) Then
                    iCa = drCa("Id_Entidad_Certificadora")
                    Exit For
                End If
            Next

            Return iCa
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' ACCV gets an empty string, and authorities outside both Case lists keep the initial empty
    ''' string. For the NIF-based authorities, a subject with no BuscarDNI match throws on (0) and
    ''' ends as a LogSavedException.
    ''' </summary>
    Private Function getDNICertificado(ByVal cert As Security.Cryptography.X509Certificates.X509Certificate2, ByVal iTipoCertificado As ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas) As String
        Dim sNombreCertificado As String = String.Empty
        Try
            Select Case iTipoCertificado
                Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.ACCV 'ACCV
                    sNombreCertificado = ""
                Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.ACA_Colegios_Profesionales, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.CAMERFIRMA_AA_PP, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.CERES, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.FNMT 'CISA, Camerfirma, Ceres y FNMT
                    sNombreCertificado = BuscarDNI(cert.Subject)(0)
            End Select
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sNombreCertificado
    End Function


    ''' <summary>
    ''' Takes the first BuscarDNI match regardless of authority, so a subject without one makes this
    ''' call fail with a LogSavedException.
    ''' </summary>
    Public Function getDNICertificado(ByVal cert As Security.Cryptography.X509Certificates.X509Certificate2) As String
        Dim sNombreCertificado As String = String.Empty
        Try
            sNombreCertificado = BuscarDNI(cert.Subject)(0)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sNombreCertificado
    End Function

    ''' <summary>
    ''' Both limits count as expired, and a certificate that is not yet valid also returns True.
    ''' X509Certificate2 reports NotBefore and NotAfter in local time, matching Now.
    ''' </summary>
    Public Function estaCaducado(ByVal cert As Security.Cryptography.X509Certificates.X509Certificate2) As Boolean
        Try
            If cert.NotBefore >= Now Or cert.NotAfter <= Now Then
                Return True
            Else
                Return False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same test at a chosen moment. Example: a NotAfter exactly equal to dFechaComprobacion
    ''' returns True.
    ''' </summary>
    Public Function estaCaducado(ByVal cert As Security.Cryptography.X509Certificates.X509Certificate2, ByVal dFechaComprobacion As Date) As Boolean
        Try
            If cert.NotBefore >= dFechaComprobacion Or cert.NotAfter <= dFechaComprobacion Then
                Return True
            Else
                Return False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Public Function ObtenerHashArchivoAFirmar(ByVal sRutaArchivo As String, ByVal sCN As String) As Byte()
        Try
            ' The same path is passed as both source and target, with sCN as the signer name and
            ' empty, False or -1 values for the remaining options at the current time.
            ' InsertarHashFirmado is the counterpart that hands a signed hash for a path to
            ' CE2.FirmarPdf.
            Return oFirmador.ObtenerHashDocumento_v2(sRutaArchivo, sRutaArchivo, sCN, String.Empty, False, False, _
                                                    -1, -1, String.Empty, Now, String.Empty)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Public Function InsertarHashFirmado(ByVal sRutaArchivo As String, ByVal oHashFirmado As Byte()) As Boolean
        Try
            ' Returns whatever FirmarPdf reports for embedding the signed hash into the file at
            ' this path.
            Return oFirmador.FirmarPdf(sRutaArchivo, oHashFirmado)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

''' <summary>
''' For a recognised authority this first handles intermediates and ACCV with an empty NIF, then
''' uses the first BuscarDNI match for the NIF-based authorities. For an authority id of -1 or lower
''' it still tries BuscarDNI on the subject. A recognised authority outside the listed Cases leaves
''' sNif as Nothing.
''' </summary>
Private Function GetNifCertificado(ByVal oCert As Org.BouncyCastle.X509.X509Certificate) As String
Dim oCertDN As ArrayList
Dim iCA As Integer
Dim sNif As String

Try
iCA = getCACertificado(oCert)
If iCA > -1 Then
	' An intermediate certificate first gets an empty NIF, but the Select below still runs and can
	' replace it.
	If bEsCertificadoIntermedio(New Security.Cryptography.X509Certificates.X509Certificate2(oCert.GetEncoded()), iCA) = True Then
		sNif = ""
	End If
	Select Case iCA
		Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.ACCV
			sNif = ""

		Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.ACA_Colegios_Profesionales, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.CAMERFIRMA_AA_PP, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.CERES, ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.FNMT
			Dim oCertificadoX509 As New Security.Cryptography.X509Certificates.X509Certificate(oCert.GetEncoded())

			oCertDN = BuscarDNI(oCert.SubjectDN.ToString())
			If (oCertDN.Count > 0) Then
				sNif = oCertDN(0)
			Else
				sNif = ""
			End If
	End Select
Else 'Otros certificados
	Dim oCert2X509 As New Security.Cryptography.X509Certificates.X509Certificate(oCert.GetEncoded())

	oCertDN = BuscarDNI(oCert.SubjectDN.ToString())
	If (oCertDN.Count > 0) Then
		sNif = oCertDN(0)
	Else
		sNif = ""
	End If
End If

Return sNif
Catch ex As LogSavedException
Throw ex
Catch ex As Exception
LogClient.SaveErrorInRemoteLogFile(ex)
Throw New LogSavedException()
End Try
End Function

''' <summary>
''' First deletes every "|"-separated text listed in the cadenasexcluirSerialNumberCert setting, so
''' that text cannot match. It then returns all matches of the first pattern followed by all matches
''' of the second, which may be an empty list. If the setting is absent, AppSettings.Get returns
''' Nothing, ToString throws and the call ends as a LogSavedException.
''' </summary>
Private Function BuscarDNI(ByVal cadena As String) As ArrayList
        Dim sCadenasExcluir As String = "([A-Z|a-z])(\ d{6, 8})"        ''Numero de serie cert CERES, digitos y letra saltar        
        ' Six to eight digits followed by a letter: in "SERIALNUMBER=12345678Z" this pattern
        ' matches "12345678Z".
        Dim sCadenasExcluirFin As String = "(\d){6,8}([A-Z|a-z])"       ''Numero de serie cert CERES, digitos y letra saltar
        Dim oRegex As Regex = Nothing
        Dim matchResults As MatchCollection
        Dim matchResultsFin As MatchCollection
        Dim oMatch As Match
        Dim matchFin As Match
        Dim resultados As New ArrayList

        Dim aNOsearch As String()

        Try
            aNOsearch = System.Configuration.ConfigurationSettings.AppSettings.Get("cadenasexcluirSerialNumberCert").ToString.Split("|")
            For Each i As String In aNOsearch
                cadena = cadena.Replace(i, "")
            Next

            oRegex = New Regex(sCadenasExcluir)

            matchResults = oRegex.Matches(cadena)

            oRegex = New Regex(sCadenasExcluirFin)

            matchResultsFin = oRegex.Matches(cadena)
            For Each oMatch In matchResults
                resultados.Add(oMatch.Value)
            Next
            For Each matchFin In matchResultsFin
                resultados.Add(matchFin.Value)
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return resultados
    End Function


    ''' <summary>
    ''' Renames the file in place to a timestamp-named .pdf in the same directory and returns the
    ''' new path, so the original path no longer exists afterwards. The time parts are joined
    ''' without zero padding, so 9:05:07.030 contributes "95730". File.Move throws if the target
    ''' name already exists, and that error surfaces as a LogSavedException.
    ''' </summary>
    Private Function GetRutaArchivoTemporal(ByVal sRutaArchivo As String) As String

        Dim sDirectory As String
        Dim sNombreArchivo As String

        Try
            Dim finfo As New FileInfo(sRutaArchivo)
            With Now()
                sNombreArchivo = .Year & .Month & .Day & .Hour & .Minute & .Second & .Millisecond & ".pdf"
            End With

            sDirectory = System.IO.Path.Combine(finfo.DirectoryName, sNombreArchivo)
            File.Move(sRutaArchivo, sDirectory)
            Return sDirectory
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


End Class

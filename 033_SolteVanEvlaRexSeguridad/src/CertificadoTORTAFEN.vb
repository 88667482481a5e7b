Imports SolteVan.ComponentesDeServidor.Constantes
Imports AldeVex.CEv2
Imports AldeVex.CEv2.Misc
Imports iTextSharp.text.pdf
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Security.Cryptography
Imports System.Security.cryptography.pkcs
Imports System.Security.Cryptography.X509Certificates
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic
Imports Generic.Databases
Imports Generic.UtilityForms

Public Class CertificadoTORTAFEN

    Private Const TABLA_TIPOS_ENTIDADES_CERTIFICADORAS As String = "TIPOS_Entidades_Certificadoras"
    Private Const NOMBRE_EXTENSION_OCSP As String = "Acceso a la información de entidad emisora"
    Private Const OID_URL_OCSP As String = "(1.3.6.1.5.5.7.48.1)"

#Region "Attributes"
    Private oFirmador As CE2
    Private sDni As String
    Private sSerialNumber As String
    Private sEntidadCertificadora As String
    Private iEntidadCertificadora As TiposEntidadesCertificadorasReconocidas
    Private m_dtEntidadesCertificadoras As DataTable
#End Region

#Region "Properties"
    Public Property DNI() As String
        Get
            DNI = sDni
        End Get
        Set(ByVal value As String)
            sDni = value
        End Set
    End Property
    Public Property SerialNumber() As String
        Get
            SerialNumber = sSerialNumber
        End Get
        Set(ByVal value As String)
            sSerialNumber = value
        End Set
    End Property
    Public Property EntidadCertificadora() As Integer
        Get
            EntidadCertificadora = CType(iEntidadCertificadora, Integer)
        End Get
        Set(ByVal value As Integer)
            iEntidadCertificadora = CType(value, TiposEntidadesCertificadorasReconocidas)
        End Set
    End Property

#End Region


#Region "Constructor"
    Public Sub New()
        oFirmador = New CE2
        Try
            GetEntidadesCertificadoras()
        Catch ex As Exception
            If TORNERA Then
                CreaTablaTiposEntidadesCertificadoras()
                GetEntidadesCertificadoras()
            End If
        End Try


    End Sub

#End Region
#Region "Funciones Metodos Privados"
    Private Sub GetEntidadesCertificadoras()
        Dim oCache As New CacheBDCliente
        Dim oDset As DataSet

        Try

            oCache = New CacheBDCliente
            oDset = New DataSet
            oCache.DameTabla(oDset, TABLA_TIPOS_ENTIDADES_CERTIFICADORAS)

            If Not oDset Is Nothing And oDset.Tables.Count > 0 Then
                m_dtEntidadesCertificadoras = oDset.Tables(TABLA_TIPOS_ENTIDADES_CERTIFICADORAS).Copy
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub
    Private Function GetIdEntidadCertificadora(ByVal sEntidadCertificadora As String) As Integer
        Dim iId As Integer = -1

        Try


            iId = CInt(m_dtEntidadesCertificadoras.Select("Descripcion = '" & sEntidadCertificadora & "'")(0)("Id_Entidad_Certificadora"))

            Return iId
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try


    End Function
#End Region

#Region "Busqueda de certificados"
    ''' <summary>
    ''' Devuelve si existe algún certificado en el almacén
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Llamada desde: Indeterminado. Otro método
    ''' </remarks>
    Public Function ExisteCertificadoValido() As Boolean
        Dim bResult As Boolean = False
        Dim oCert As X509Certificate2
        Dim oStore As X509Store = Nothing
        Dim oRow As DataRow
        Dim sCA As String

        Try
            oStore = New X509Store(StoreName.My, StoreLocation.CurrentUser)
            oStore.Open(OpenFlags.MaxAllowed)

            For Each oCert In oStore.Certificates
                If Not oCert.HasPrivateKey Then Continue For

                For Each oRow In m_dtEntidadesCertificadoras.Rows
                    sCA = CStr(oRow("Descripcion"))
                    If oCert.IssuerName.Name.ToUpper.Contains(sCA.ToUpper()) Then
                        bResult = True
                        Exit For
                    End If ' Sólo es válido el certificado que se ajuste a la cadena
                Next

                If bResult Then _
                    Exit For
            Next

            Return bResult
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oStore.Close()
        End Try

    End Function
    ''' 
    ''' <param name="iIdEntidad">Id de la entidad</param>
    ''' <returns>Devuelve si existe algún certificado en el almacen para la entidad dada</returns>
    ''' <remarks>
    ''' Llamada desde: Indeterminado
    ''' </remarks>
    Public Function ExisteCertificadoValidoEntidad(ByVal iIdEntidad As Integer) As TiposEstadoAutenticacion
        Dim sDniEntidad As String = ""
        Dim sSerialNumberEntidad As String = ""

        Try
            ' Obtenemos los datos del certificado de la entidad
            GetClavesEntidad(iIdEntidad, sDniEntidad, sSerialNumberEntidad)
            Return ExisteCertificadoValidoEntidad(sSerialNumberEntidad, sDniEntidad)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
    Public Function ExisteCertificadoValidoEntidad(ByVal sDniEntidad As String, ByVal sSerialNumberEntidad As String) As TiposEstadoAutenticacion
        Dim oCert As X509Certificate2 = Nothing
        Dim oStore As X509Store = Nothing
        Dim oRow As DataRow
        Dim iIdCA As Integer
        Dim sCA As String
        Dim eResult As TiposEstadoAutenticacion = 0

        Try
            oStore = New X509Store(StoreName.My, StoreLocation.CurrentUser)
            oStore.Open(OpenFlags.MaxAllowed)

            ' Comprobamos si existe un certificado de OficinaTORTAFEN cuyas variaciones sean las óptimas
            For Each oCert In oStore.Certificates
                If Not oCert.HasPrivateKey Then Continue For

                For Each oRow In m_dtEntidadesCertificadoras.Rows
                    sCA = CStr(oRow("Descripcion"))
                    iIdCA = CInt(oRow("Id_Entidad_Certificadora"))

                    ' En función del tipo de certificado buscamos:
                    '   El nº de serie para los colegiados
                    '   Que coincida el DNI para el resto de entidades
                    If oCert.IssuerName.Name.ToUpper.Contains(sCA.ToUpper()) Then
                        Select Case iIdCA
                            Case TiposEntidadesCertificadorasReconocidas.TORTAFEN
                                eResult = TiposEstadoAutenticacion.CertificadoCaducado

                                If oCert.SerialNumber.ToUpper() = sSerialNumberEntidad.Replace(" ", "").ToUpper() Then _
                                    eResult = TiposEstadoAutenticacion.CertificadoCorrecto

                                Exit For

                            Case TiposEntidadesCertificadorasReconocidas.DNIe,
                                 TiposEntidadesCertificadorasReconocidas.CAMERFIRMA,
                                 TiposEntidadesCertificadorasReconocidas.FNMT,
                                 TiposEntidadesCertificadorasReconocidas.ESPECIALIZADO_ADMON_ECLERCAL_TOLEDO
                                eResult = TiposEstadoAutenticacion.CertificadoCaducado

                                If ComprobarCertificadoDNI(oCert, sDniEntidad) Then _
                                    eResult = TiposEstadoAutenticacion.CertificadoCorrecto

                                Exit For
                        End Select
                    End If ' Sólo es válido el certificado que se ajuste a la cadena
                Next

                If eResult = TiposEstadoAutenticacion.CertificadoCorrecto Then _
                    Exit For
            Next

            Return eResult
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oStore.Close()
        End Try

    End Function

    Public Function GetCertificadosValidos(ByVal sDni As String, ByVal sNumeroSerie As String, Optional ByVal iIdEntidad As Integer = -1, Optional ByVal bMostrarTodosSinfiltrar As Boolean = False) As DataSet
        Dim oCert As X509Certificate2
        Dim bResult As Boolean
        Dim bValido As Boolean
        Dim oStore As X509Store = Nothing
        Dim i As Integer
        Dim lenKey As Integer
        Dim oRow As DataRow
        Dim oRetorno As DataSet
        Dim oTable As DataTable
        Dim sCA As String
        Dim iIdEntidadCertificadora As TiposEntidadesCertificadorasReconocidas

        Try
            oRetorno = New DataSet
            oTable = New DataTable("Certificados")

            ' Se asignan las columnas a la tabla
            oTable.Columns.Add("nombre")
            oTable.Columns.Add("ca")
            oTable.Columns.Add("sn")
            oTable.Columns.Add("dni")
            oTable.Columns.Add("FechaFin")
            oTable.Columns.Add("indice")
            oTable.Columns.Add("IdEntidadCertificadora", GetType(System.Int32))

            oStore = New X509Store(StoreName.My, StoreLocation.CurrentUser)
            oStore.Open(OpenFlags.MaxAllowed)

            ' Se buscan todos los certificados para el dni indicado
            For Each oCert In oStore.Certificates
                If Not oCert.HasPrivateKey Then Continue For

                Try
                    lenKey = oCert.PrivateKey.KeySize
                Catch ex As Exception
                    ' Si se cancela esta petición puede dar una exception
                    Continue For
                End Try

                bResult = False
                bValido = False
                ' Procede cuando solo se puede extraer los certificados de una entidad concreta
                For Each oRow In m_dtEntidadesCertificadoras.Rows
                    sCA = CStr(oRow("Descripcion"))
                    If oCert.IssuerName.Name.ToUpper.Contains(sCA.Trim.ToUpper()) Then
                        ' Se evalua independientemente el certificado:
                        ' Para los arquitectos se busca si coincide el número de serie (la basura lleva el DNI)
                        ' Para el resto el DNI      
                        iIdEntidadCertificadora = CType(oRow("Id_Entidad_Certificadora"), TiposEntidadesCertificadorasReconocidas)

                        sDni = sDni.ToUpper()
                        If sDni <> "" Or sNumeroSerie <> "" Then
                            Select Case iIdEntidadCertificadora
                                Case TiposEntidadesCertificadorasReconocidas.TORTAFEN
                                    If (Not sNumeroSerie Is Nothing And sNumeroSerie <> "") AndAlso oCert.SerialNumber.ToUpper = sNumeroSerie.Replace(" ", "").ToUpper() Then
                                        ' No controlamos la caducidad porque queremos seguir firmando con este certificado
                                        bResult = True
                                        bValido = True
                                    End If
                                    Exit For

                                Case TiposEntidadesCertificadorasReconocidas.DNIe
                                    ' SOLO SE PUEDEN ELEGIR LOS CERTIFICADO QUE SON DE FIRMA
                                    If ComprobarCertificadoDNI(oCert, sDni) AndAlso oCert.Subject.Contains("FIRMA") Then
                                        ' No controlamos la caducidad, se controla en el webcontrol
                                        bResult = True
                                    End If
                                    Exit For

                                Case TiposEntidadesCertificadorasReconocidas.CAMERFIRMA,
                                     TiposEntidadesCertificadorasReconocidas.FNMT,
                                     TiposEntidadesCertificadorasReconocidas.ESPECIALIZADO_ADMON_ECLERCAL_TOLEDO
                                    If ComprobarCertificadoDNI(oCert, sDni) Then
                                        ' No controlamos la caducidad, se controla en el webcontrol
                                        bResult = True
                                    End If
                                    Exit For
                            End Select
                        ElseIf bMostrarTodosSinfiltrar Then
                            bResult = True
                            ' SI ES UNA SOCIEDAD SE MUESTRAN SOLO LOS DE FIRMA. SE IDENTIFICA PORQUE EL ID_ENTIDAD_CERTIFICADORA=2
                            If iIdEntidadCertificadora = TiposEntidadesCertificadorasReconocidas.DNIe AndAlso Not oCert.Subject.Contains("FIRMA") Then
                                bResult = False
                            End If
                            Exit For
                        End If
                    End If ' Sólo es válido el certificado que se ajuste a la cadena
                Next

                ' En caso de encontrar alguno, comprobamos su validez
                If bResult Then
                    bValido = Not estaCaducado(oCert)

                    If bValido Then
                        ' Añadimos el certificado
                        oRow = oTable.NewRow
                        oRow("nombre") = getNombreCertificado(oCert, iIdEntidadCertificadora)
                        oRow("ca") = getCACertificado(oCert, iIdEntidadCertificadora)
                        oRow("sn") = oCert.GetSerialNumberString.ToString
                        oRow("dni") = getDNICertificado(oCert, iIdEntidadCertificadora, sDni)
                        oRow("indice") = oStore.Certificates.IndexOf(oCert)
                        oRow("IdEntidadCertificadora") = iIdEntidadCertificadora
                        oRow("FechaFin") = oCert.NotAfter.ToShortDateString
                        oTable.Rows.Add(oRow)
                    End If
                End If
            Next

            oRetorno.Tables.Add(oTable)

            Return oRetorno
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oStore.Close()
        End Try

    End Function

    Public Function GetCertificadosValidos(ByVal oNifs As ArrayList) As DataSet
        Dim oCert As X509Certificate2
        Dim bResult As Boolean
        Dim bValido As Boolean
        Dim oStore As X509Store = Nothing
        Dim i As Integer
        Dim lenKey As Integer
        Dim oRow As DataRow
        Dim oRetorno As DataSet
        Dim oTable As DataTable
        Dim sCA As String
        Dim oFirma As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
        Dim sNif As String
        Dim iIdEntidadCertificadora As TiposEntidadesCertificadorasReconocidas
        Dim iIdEntidad As Integer
        Dim oEntidad As New SolteVan.ComponentesDeServidor.Entidad

        Try
            oRetorno = New DataSet
            oTable = New DataTable("Certificados")

            ' Se asignan las columnas a la tabla
            oTable.Columns.Add("nombre")
            oTable.Columns.Add("ca")
            oTable.Columns.Add("sn")
            oTable.Columns.Add("dni")
            oTable.Columns.Add("FechaFin")
            oTable.Columns.Add("indice")
            oTable.Columns.Add("IdEntidadCertificadora", GetType(System.Int32))

            oStore = New X509Store(StoreName.My, StoreLocation.CurrentUser)
            oStore.Open(OpenFlags.MaxAllowed)

            ' Se buscan todos los certificados para el dni indicado
            For Each oCert In oStore.Certificates
                If Not oCert.HasPrivateKey Then Continue For

                Try
                    lenKey = oCert.PrivateKey.KeySize
                Catch ex As Exception
                    ' Si se cancela esta petición puede dar una exception
                    Continue For
                End Try

                bResult = False
                ' Procede cuando solo se puede extraer los certificados de una entidad concreta
                For Each oRow In m_dtEntidadesCertificadoras.Rows
                    sCA = CStr(oRow("Descripcion"))
                    If oCert.IssuerName.Name.ToUpper.Contains(sCA.Trim.ToUpper()) Then
                        ' Se evalua independientemente el certificado:
                        ' Para los arquitectos se busca si coincide el número de serie (la basura lleva el DNI)
                        ' Para el resto el DNI      
                        iIdEntidadCertificadora = CType(oRow("Id_Entidad_Certificadora"), TiposEntidadesCertificadorasReconocidas)
                        Select Case iIdEntidadCertificadora
                            Case TiposEntidadesCertificadorasReconocidas.TORTAFEN
                                iIdEntidad = oFirma.DameIdEntidadDeNumeroSerie(oCert.SerialNumber)
                                If iIdEntidad > 0 Then
                                    sNif = oEntidad.GetNifDeEntidad(iIdEntidad)
                                    If oNifs.Contains(sNif) Then
                                        ' No comprobamos la caducidad en este caso
                                        bResult = True
                                    End If
                                End If
                                Exit For

                            Case TiposEntidadesCertificadorasReconocidas.DNIe
                                ' SOLO SE PUEDEN ELEGIR LOS CERTIFICADO QUE SON DE FIRMA
                                If ComprobarCertificadoNIFs(oCert, oNifs) AndAlso oCert.Subject.Contains("FIRMA") Then
                                    ' No controlamos la caducidad, se controla en el webcontrol
                                    bResult = True
                                End If
                                Exit For

                            Case TiposEntidadesCertificadorasReconocidas.CAMERFIRMA,
                                 TiposEntidadesCertificadorasReconocidas.FNMT,
                                 TiposEntidadesCertificadorasReconocidas.ESPECIALIZADO_ADMON_ECLERCAL_TOLEDO
                                If ComprobarCertificadoNIFs(oCert, oNifs) Then
                                    ' No controlamos la caducidad, se controla en el webcontrol
                                    bResult = True
                                End If
                                Exit For
                        End Select
                    End If ' Sólo es válido el certificado que se ajuste a la cadena
                Next

                ' En caso de encontrar alguno, comprobamos su validez
                If bResult Then
                    bValido = Not estaCaducado(oCert)

                    If bValido Then
                        ' Añadimos el certificado
                        oRow = oTable.NewRow
                        oRow("nombre") = getNombreCertificado(oCert, iIdEntidadCertificadora)
                        oRow("ca") = getCACertificado(oCert, iIdEntidadCertificadora)
                        oRow("sn") = oCert.GetSerialNumberString.ToString
                        oRow("dni") = getDNICertificado(oCert, iIdEntidadCertificadora, sDni)
                        oRow("indice") = oStore.Certificates.IndexOf(oCert)
                        oRow("IdEntidadCertificadora") = iIdEntidadCertificadora
                        oRow("FechaFin") = oCert.NotAfter
                        oTable.Rows.Add(oRow)

                    End If
                End If
            Next

            oRetorno.Tables.Add(oTable)

            Return oRetorno
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oStore.Close()

        End Try
    End Function

#End Region

#Region "Métodos de Firma"

    ''' <summary>
    '''  Firma en servidor el documento preparado para su firma
    ''' </summary>
    ''' <param name="sRutaArchivo">Ruta archivo pdf a firmar</param>
    ''' <param name="oCert">Certificado</param>
    ''' <param name="iIdEntidadCertificadora">Entidad certificadora</param>
    ''' <param name="dFechaFirma">Fecha de la firma a devolver</param>
    ''' <returns>Devuelve si ha procedido firmar el documento</returns>
    ''' <remarks>
    ''' Llamada en: 
    ''' </remarks>
    Public Function FirmarArchivo(ByVal sRutaArchivo As String, ByVal oCert As X509Certificate2, ByVal iIdEntidadCertificadora As Integer, ByRef dFechaFirma As DateTime) As Boolean

        Dim bResult As Boolean

        Try
            If Not ArchivoProtegido(sRutaArchivo) Then

                dFechaFirma = Now

                bResult = oFirmador.FirmarEstamparProtegerPdfServidor(sRutaArchivo, sRutaArchivo, oCert, _
                                                                    "", _
                                                                    False, _
                                                                    False, _
                                                                    SelloOrganizacion.Encima, _
                                                                    -1, _
                                                                    "", _
                                                                    dFechaFirma, _
                                                                    "", _
                                                                    True)
            Else
                Return False
            End If


            Return bResult
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Firma los datos "fuera" del driver de la tarjeta. El resultado es la encriptación PKCS7 del hash de los datos
    ''' </summary>
    ''' <param name="oDatos">Array de bytes con los datos a firmar.</param>
    ''' <param name="oCert">Certificado Criptográfico con el que se firma el documento, convertido en objeto Certificado (X509Certificate2)</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Llamada desde: uPaginaFirmaEvlaRex.FirmarCliente, wucFirmas.ValidarFirmar, wucEvidenciasFirma.wbPreviewFirma_NavigateError 
    ''' Llama a: 
    ''' </remarks>
    Public Function FirmarDatosPorFuera(ByVal oDatos() As Byte, ByVal oCert As X509Certificate2) As String
        Dim oDatosPort() As Byte
        Dim oContentInfo As ContentInfo
        Dim oSignedCms As SignedCms
        Dim oCmsSigner As CmsSigner
        Dim sFirma As String
        Dim sFirmaSincr As String

        Try
            oContentInfo = New ContentInfo(oDatos)
            oSignedCms = New SignedCms(oContentInfo)
            oCmsSigner = New CmsSigner(oCert)

            ' Indicamos que no se incluyan todos los certificados para la firma
            ' Si es un certificado tortafen. basta con incluir el certificado de firma
            If CertificadoEsTortafen(oCert) Then _
                oCmsSigner.IncludeOption = X509IncludeOption.EndCertOnly

            oSignedCms.ComputeSignature(oCmsSigner, False)
            oDatosPort = oSignedCms.Encode()
            sFirma = Convert.ToBase64String(oDatosPort)
            ' Eliminamos los descriptores de carro
            sFirmaSincr = sFirma.Replace(Environment.NewLine, "")
            FirmarDatosPorFuera = sFirmaSincr
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            If Not ex.Message.ToLower.StartsWith("la acción fue cancelada por el usuario") Then
                Throw New Log.LogSavedException()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Firma los String "fuera" del driver de la tarjeta. El resultado es la encriptación PKCS7 del hash de los datos
    ''' </summary>
    ''' <param name="sTextoToken">String que se firmara</param>
    ''' <param name="sFirmaDelTextoToken">Resultado de la firma</param>
    ''' <param name="oCert"></param>
    ''' <remarks>
    ''' Se hace la conversion a byte() y se llama a la funcion sobrecargada que recibe byte()
    ''' </remarks>
    ''' <history>10/11/2010   Creada</history>
    Public Sub FirmarTextoTokenString(ByRef sTextoToken As String, ByRef sFirmaDelTextoToken As String, ByVal oCert As X509Certificate2)
        Try

            ' Se compone la cadena de firma
            Dim oTextoTokenBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(sTextoToken)
            sFirmaDelTextoToken = FirmarDatosPorFuera(oTextoTokenBytes, oCert)

            Exit Sub
        Catch ex As ServiceComponents.BusinessException
            Throw ex
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException(ex.Message)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Firma en el server solo el contenido que se guarda en base de datos
    ''' </summary>
    ''' <param name="sRutaFichero"></param>
    ''' <param name="oCert"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FirmarDatosPorFuera(ByVal sRutaFichero As String, ByVal oCert As X509Certificate2) As String
        Dim oDatosPort() As Byte
        Dim oContentInfo As ContentInfo
        Dim oSignedCms As SignedCms
        Dim oCmsSigner As CmsSigner
        Dim sFirma As String
        Dim sFirmaSincr As String
        Dim oBytesFicheroAFirmar As Byte()

        Try

            oBytesFicheroAFirmar = GetBytesOfFileToSign(sRutaFichero)

            oContentInfo = New ContentInfo(oBytesFicheroAFirmar)
            oSignedCms = New SignedCms(oContentInfo, True)
            oCmsSigner = New CmsSigner(oCert)

            oSignedCms.ComputeSignature(oCmsSigner)

            oDatosPort = oSignedCms.Encode()
            sFirma = System.Convert.ToBase64String(oDatosPort)
            ' Eliminamos los descriptores de carro
            sFirmaSincr = sFirma.Replace(Environment.NewLine, "")
            FirmarDatosPorFuera = sFirmaSincr

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function
    Public Function VerificarFirmaPorFuera(ByVal sRutaFichero As String, ByVal sFirmaAVerificar As String) As Boolean
        Dim oContentInfo As ContentInfo
        Dim oSignedCms As SignedCms
        Dim oBytesFicheroAFirmar As Byte()
        Dim oFirmaAVerificar As Byte()

        Try
            oBytesFicheroAFirmar = GetBytesOfFileToSign(sRutaFichero)
            oContentInfo = New ContentInfo(oBytesFicheroAFirmar)
            oSignedCms = New SignedCms(oContentInfo, True)
            oFirmaAVerificar = Convert.FromBase64String(sFirmaAVerificar)
            oSignedCms.Decode(oFirmaAVerificar)

            Try
                oSignedCms.CheckSignature(True)
                VerificarFirmaPorFuera = True
            Catch ex As Exception
                VerificarFirmaPorFuera = False
            End Try

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Comprueba la validez de un certificado haciendo una petición OCSP
    ''' </summary>
    ''' <param name="oCert">Certificado de la firma</param>
    ''' <param name="iIdEntidadCertificadora">Autoridad certificadora del certificado</param>
    ''' <param name="oRespuestaOCSP">Array de bytes con la respuesta OCSP</param>
    ''' <returns>Respuesta del enumerado</returns>
    ''' <remarks>
    ''' Llamada desde:
    ''' </remarks>
    Public Function ComprobarOCSP(ByVal oCert As X509Certificate2, ByVal iIdEntidadCertificadora As Integer, ByRef oRespuestaOCSP As Byte()) As AldeVex.CEv2.Misc.TipoRespuestaOCSP
        Try
            With oFirmador
                Select Case iIdEntidadCertificadora
                    Case TiposEntidadesCertificadorasReconocidas.TORTAFEN
                        ComprobarOCSP = ComprobacionOCSP_TORTAFEN(oCert)

                    Case TiposEntidadesCertificadorasReconocidas.OSCP_FICTICIO

                        ComprobarOCSP = AldeVex.CEv2.Misc.TipoRespuestaOCSP.Valido

                    Case Else

                        ComprobarOCSP = .ComprobarCertificadosOSCP(oCert, Now, oRespuestaOCSP)

                End Select
            End With
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function
    Public Function ComprobarOCSP(ByVal sRutaArchivo As String) As AldeVex.CEv2.Misc.TipoRespuestaOCSP
        Dim oCert As System.Security.Cryptography.X509Certificates.X509Certificate2
        Dim oRespuestaOCSP As Byte()
        Dim eResult As AldeVex.CEv2.Misc.TipoRespuestaOCSP
        Dim iIdEntidadCertificadora As Integer
        Dim bRevisado As Boolean = False
        Dim i As Integer
        Dim oCertificado As Org.BouncyCastle.X509.X509Certificate
        Dim aMisFirmantes As ArrayList = Nothing
        Dim aMisFechasFirma As ArrayList = Nothing
        Dim dFechaFirma As DateTime

        Try
            ' Se obtiene los certificados que han firmado el documento
            oFirmador.ObtenerCertificadosDocumento(sRutaArchivo, _
                                                    bRevisado, _
                                                    aMisFirmantes, _
                                                    aMisFechasFirma)
            For i = 0 To aMisFirmantes.Count - 1
                oCertificado = CType(aMisFirmantes(i), Org.BouncyCastle.X509.X509Certificate)
                oCert = New X509Certificate2(oCertificado.GetEncoded())

                dFechaFirma = CDate(aMisFechasFirma(i))
                iIdEntidadCertificadora = getCACertificado(oCert)
                eResult = ComprobarOCSP(oCert, iIdEntidadCertificadora, oRespuestaOCSP)
            Next

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function
    Private Function ComprobacionOCSP_TORTAFEN(ByVal oCert As X509Certificate2) As AldeVex.CEv2.Misc.TipoRespuestaOCSP
        Dim oFirma As SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
        Dim sSerialNumber As String

        Try
            sSerialNumber = oCert.GetSerialNumberString()
            oFirma = New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
            If oFirma.ExisteCertificadoConEsteNumSerie(sSerialNumber) Then
                ComprobacionOCSP_TORTAFEN = AldeVex.CEv2.Misc.TipoRespuestaOCSP.Valido
            Else
                ComprobacionOCSP_TORTAFEN = AldeVex.CEv2.Misc.TipoRespuestaOCSP.Desconocido
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    '''  Devuelve si el certificado esta caducado
    ''' </summary>
    ''' <param name="cert">Certificado a comprobar si esta caducado</param>
    ''' <returns>Si o No en caso de estar caducado o no </returns>
    ''' <remarks>
    ''' Llamada desde: GetCertificadosValidos, GetPropiedadesCertificadoToken
    ''' </remarks>
    Public Function estaCaducado(ByVal cert As X509Certificate2) As Boolean
        Dim i As Integer

        Try

            ' Para contemplar los criptográficos de los colegiados
            If cert.NotBefore >= Now Or cert.NotAfter <= Now Then Return True

            Return False

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function
    Public Function estaCaducado(ByVal cert As X509Certificate2, ByVal dFechaComprobacion As DateTime) As Boolean
        Dim i As Integer

        Try

            ' Para contemplar los criptográficos de los colegiados
            If cert.NotBefore >= dFechaComprobacion Or cert.NotAfter <= dFechaComprobacion Then Return True

            Return False

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

    Private Function ComprobarCertificadoDNI(ByVal cert As X509Certificate2, ByVal sDniEntidad As String) As Boolean
        Dim aDni As New ArrayList

        Try

            aDni.AddRange(BuscarDNI(cert.SerialNumber))
            aDni.AddRange(BuscarDNI(cert.Subject))

            ' Comparamos por si coincide alguno con el DNI del usuario
            sDniEntidad = sDniEntidad.Replace("-", "") ' Se quitan los guiones
            sDniEntidad = sDniEntidad.Replace(".", "") ' Se quitan los puntos
            sDniEntidad = sDniEntidad.Replace(" ", "") ' Se quitan los blancos
            sDniEntidad = sDniEntidad.Trim()
            Return aDni.Contains(sDniEntidad)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function
    Private Function ComprobarCertificadoNIFs(ByVal cert As X509Certificate2, ByVal oNifs As ArrayList) As Boolean
        Dim aDni As New ArrayList
        Dim sNif As String
        Dim bEncontrado As Boolean = False

        Try
            aDni.AddRange(BuscarDNI(cert.SerialNumber))
            aDni.AddRange(BuscarDNI(cert.Subject))

            ' Verificamos que el certificado corresponde a alguno de los nifs pasados
            For Each sNif In oNifs
                If aDni.Contains(sNif) OrElse aDni.Contains(sNif.ToUpper) Then
                    bEncontrado = True
                    Exit For
                End If
            Next

            Return bEncontrado

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

    Private Function BuscarDNI(ByVal cadena As String) As ArrayList
        Dim re As Regex
        Dim misDNI As MatchCollection
        Dim misBasura As MatchCollection
        Dim solDNIvalidos As ArrayList = New ArrayList
        Dim match As Match
        ' Dni normal
        Dim sPatronDni As String = "([A-Z|a-z])(\d{6,8})"
        ' para detectar dni pasaporte, que comienza por un cadena de 6 numeros
        Dim sPas As String = "(\d){6,8}([A-Z|a-z])"

        Try
            re = Nothing
            cadena = cadena.Replace("-", "")

            ' buscamos los dni "normales"
            re = New Regex(sPatronDni)
            misDNI = re.Matches(cadena)
            ' buscamos los dni pasaport
            re = New Regex(sPas)
            misBasura = re.Matches(cadena)

            For Each match In misDNI
                solDNIvalidos.Add(match.Value)
            Next
            For Each match In misBasura
                solDNIvalidos.Add(match.Value)
            Next

            Return solDNIvalidos

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    Private Function BuscarNumColegiadoEnCOAM(ByVal cadena As String) As String
        Dim indice As Integer
        Dim numColegiado As String

        Try
            numColegiado = ""

            indice = cadena.ToLower.IndexOf("colegiado n.")
            If indice <> -1 Then
                numColegiado = cadena.Substring(indice + 12, 5)
            End If

            Return numColegiado

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Adapta el contenido del archivo a firmar a un string ANSI
    ''' </summary>
    ''' <param name="sRutaFichero"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetBytesOfFileToSign(ByVal sRutaFichero As String) As Byte()
        Dim oBinaryReader As BinaryReader = Nothing
        Dim oStream As Stream = Nothing
        Dim sContenidoArchivoANSI As String
        Dim oBytesFicheroAFirmar As Byte()

        Try
            oStream = New FileStream(sRutaFichero, FileMode.Open)
            oBinaryReader = New BinaryReader(oStream)

            sContenidoArchivoANSI = System.Text.Encoding.Unicode.GetString(oBinaryReader.ReadBytes(CInt(oStream.Length)))
            oBytesFicheroAFirmar = System.Text.Encoding.Unicode.GetBytes(sContenidoArchivoANSI)


            Return oBytesFicheroAFirmar

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

            If Not oBinaryReader Is Nothing Then
                oBinaryReader.Close()
                oBinaryReader = Nothing
            End If

            If Not oStream Is Nothing Then
                oStream.Close()
                oStream = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    '''  Dado un certificado y el tipo de certificado devuelve la CA que ha emitido el certificado
    ''' </summary>
    ''' <param name="cert">Certificado del que se quiere averiguar la CA que lo ha emitido</param>
    ''' <param name="iTipoCertificado">Tipo de certificado (TiposEntidadesCertificadorasReconocidas) </param>
    ''' <returns>String que desmuestra cual es la entidad emisora del certificado</returns>
    ''' <remarks>
    ''' Llamada desde: Indeterminado
    ''' </remarks>
    Private Function getCACertificado(ByVal cert As X509Certificate2, ByVal iTipoCertificado As TiposEntidadesCertificadorasReconocidas) As String
        Dim values As String() = Nothing
        Dim cadena As String = String.Empty

        Try

            values = cert.IssuerName.Name.Split(New Char() {","c})
            For Each value As String In values
                If iTipoCertificado = TiposEntidadesCertificadorasReconocidas.FNMT Then
                    If value.Contains("OU=") Then
                        cadena = value.Replace("OU=", "").Trim
                        Exit For
                    End If
                Else
                    If value.Contains("CN=") Then
                        cadena = value.Replace("CN=", "").Trim
                        Exit For
                    End If
                End If
            Next 'value
            cadena = cadena.Replace("|", "")
            Return cadena
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function
    Private Function getCACertificado(ByVal cert As X509Certificate2) As Integer
        Dim oRow As DataRow
        Dim iIdCA As Integer
        Dim sCA As String
        Dim cadena As String = String.Empty

        Try
            'Por defecto SSP:
            iIdCA = 6

            For Each oRow In m_dtEntidadesCertificadoras.Rows
                sCA = CStr(oRow("Descripcion"))
                If cert.IssuerName.Name.ToUpper.Contains(sCA.ToUpper()) Then
                    iIdCA = CInt(oRow("Id_Entidad_Certificadora"))
                    Exit For
                End If
            Next

            Return iIdCA

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    Private Function getCACertificado(ByVal cert As Org.BouncyCastle.X509.X509Certificate) As Integer
        Dim oRow As DataRow
        Dim iIdCA As Integer
        Dim sCA As String
        Dim cadena As String = String.Empty

        Try
            'Por defecto SSP:
            iIdCA = 6

            For Each oRow In m_dtEntidadesCertificadoras.Rows
                sCA = CStr(oRow("Descripcion"))
                If cert.IssuerDN.ToString.ToUpper.Contains(sCA.ToUpper()) Then
                    iIdCA = CInt(oRow("Id_Entidad_Certificadora"))
                    Exit For
                End If
            Next

            Return iIdCA

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    '''  Devuelve el certificado raiz del certificado suministrado
    ''' </summary>
    ''' <param name="sCA">Autoridad certificadora </param>
    ''' <returns>Objeto X509Certificate con el certificado raiz</returns>
    ''' <remarks>
    ''' Llamada desde: Indeterminado
    ''' </remarks>
    Private Function GetCertificadoRoot(ByVal sCA As String) As X509Certificate2

        Dim oStore As X509Store = Nothing
        Dim oCert As X509Certificate2

        Try

            oStore = New X509Store(StoreName.Root, StoreLocation.CurrentUser)
            oStore.Open(OpenFlags.MaxAllowed)

            ' Se busca el certificado raiz
            For Each oCert In oStore.Certificates
                If oCert.SubjectName.Name.Contains(sCA) Then
                    Return oCert
                End If
            Next

            oStore = New X509Store(StoreName.CertificateAuthority, StoreLocation.CurrentUser)
            oStore.Open(OpenFlags.MaxAllowed)

            ' Se busca el certificado raiz
            For Each oCert In oStore.Certificates
                If oCert.SubjectName.Name.Contains(sCA) Then
                    Return oCert
                End If
            Next

            Return Nothing
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oStore.Close()
        End Try
    End Function

    ''' <summary>
    '''  Dado un certificado y el tipo de certificado devuelve el nombre del titular del certificado
    ''' </summary>
    ''' <param name="cert">Certificado del que se quiere averiguar el titular</param>
    ''' <param name="iTipoCertificado">Tipo de certificado (TiposEntidadesCertificadorasReconocidas) </param>
    ''' <returns>String con el nombre del titular del certificado</returns>
    ''' <remarks>
    ''' Llamada desde: Indeterminado
    ''' </remarks>
    Private Function getNombreCertificado(ByVal cert As X509Certificate2, ByVal iTipoCertificado As TiposEntidadesCertificadorasReconocidas) As String
        Dim values As String() = Nothing
        Dim valuesDos As String() = Nothing
        Dim cadena As String = String.Empty

        Try
            values = cert.Subject.ToString().Split(New Char() {","c})
            For i As Integer = 0 To values.Length - 1
                Dim split As String = values(i)
                If split.Contains("CN=") Then
                    cadena = split.Replace("CN=", "").Trim
                    Select Case iTipoCertificado
                        Case TiposEntidadesCertificadorasReconocidas.DNIe
                            ' Se une con el valor siguiente
                            cadena = cadena & ", " & values(i + 1)
                            cadena = cadena.Replace("""", "")
                        Case TiposEntidadesCertificadorasReconocidas.FNMT
                            valuesDos = split.Split(New Char() {"-"c})
                            cadena = valuesDos(0).Replace("CN=", "").Trim
                    End Select
                End If
            Next 'value
            cadena = cadena.Replace("|", "")
            Return cadena
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    '''  Dado un certificado se saca el DNI del titular
    ''' </summary>
    ''' <param name="cert">Certificado del que se quiere averiguar el DNI</param>
    ''' <param name="iTipoCertificado">Tipo de certificado (TiposEntidadesCertificadorasReconocidas) </param>
    ''' <param name="sDniTORTAFEN">Dni Tortafen </param>
    ''' <returns>String con el DNI del titular del certificado</returns>
    ''' <remarks>
    ''' Llamada desde: Indeterminado
    ''' </remarks>
    Private Function getDNICertificado(ByVal cert As X509Certificate2, ByVal iTipoCertificado As TiposEntidadesCertificadorasReconocidas, Optional ByVal sDniTORTAFEN As String = "") As String
        Dim cadena As String = String.Empty
        Dim sNumSerie As String
        Dim iIdEntidad As Integer
        Dim oFirma As FirmaDigital
        Dim oEntidad As Entidad

        Try

            Select Case iTipoCertificado

                Case TiposEntidadesCertificadorasReconocidas.TORTAFEN
                    If sDniTORTAFEN <> "" Then
                        cadena = sDniTORTAFEN
                    Else
                        ' OFICINA TORTAFEN
                        sNumSerie = cert.GetSerialNumberString().ToUpper()
                        oFirma = New FirmaDigital
                        iIdEntidad = oFirma.DameIdEntidadDeNumeroSerie(sNumSerie)
                        If iIdEntidad = 0 Then
                            cadena = ""
                        Else
                            oEntidad = New Entidad
                            cadena = oEntidad.GetNifDeEntidad(iIdEntidad)
                        End If
                    End If

                Case TiposEntidadesCertificadorasReconocidas.DNIe,
                     TiposEntidadesCertificadorasReconocidas.CAMERFIRMA,
                     TiposEntidadesCertificadorasReconocidas.FNMT,
                     TiposEntidadesCertificadorasReconocidas.ESPECIALIZADO_ADMON_ECLERCAL_TOLEDO

                    cadena = CStr(BuscarDNI(cert.Subject)(0))

            End Select

            Return cadena

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oFirma = Nothing
            oEntidad = Nothing
        End Try
    End Function

#End Region

#Region "Metodos de Lectura y verificación de firmas"

    ''' <summary>
    '''  Mira si el archivo indicado ha sido firmado por un certificado dado
    ''' </summary>
    ''' <param name="sRutaArchivo">Ruta del archivo</param>
    ''' <param name="sNumeroSerie">Número de serie</param>
    ''' <param name="sDni">DNI del firmante</param>
    ''' <param name="oCertificado">Certificado que ha firmado el archivo, sólo se devuelve si existe</param>
    ''' <param name="dFechaFirma">Fecha que ha firmado el archivo, sólo se devuelve si existe</param>
    ''' <returns>Si se encuentra o no firmado por la entidad</returns>
    ''' <remarks>Llamada desde: Indeterminado</remarks>
    Public Function bArchivoFirmadoPorEntidad(ByVal sRutaArchivo As String, ByVal sNumeroSerie As String, _
                                              ByVal sDni As String, ByRef oCertificado As X509Certificate2, _
                                              ByRef dFechaFirma As DateTime) As Boolean

        Dim bRevisado As Boolean = False
        Dim miFirmante As Org.BouncyCastle.X509.X509Certificate
        Dim iIdCA As Integer
        Dim misFirmantes As ArrayList
        Dim misFechasFirma As ArrayList

        Try

            misFirmantes = New ArrayList
            misFechasFirma = New ArrayList

            ' Se obtiene los certificados que han firmado el documento
            oFirmador.ObtenerCertificadosDocumento(sRutaArchivo, _
                                                    bRevisado, _
                                                    misFirmantes, _
                                                    misFechasFirma)

            ' Si se devuelve el array, es que el documento esta firmado
            If Not misFirmantes Is Nothing Then
                For Each miFirmante In misFirmantes

                    oCertificado = New X509Certificate2(miFirmante.GetEncoded())
                    dFechaFirma = CDate(misFechasFirma(misFirmantes.IndexOf(miFirmante)))

                    iIdCA = getCACertificado(miFirmante)

                    Select Case iIdCA
                        Case TiposEntidadesCertificadorasReconocidas.TORTAFEN

                            If sNumeroSerie = oCertificado.GetSerialNumberString Then _
                                Return True

                        Case TiposEntidadesCertificadorasReconocidas.DNIe,
                             TiposEntidadesCertificadorasReconocidas.CAMERFIRMA,
                             TiposEntidadesCertificadorasReconocidas.FNMT,
                             TiposEntidadesCertificadorasReconocidas.ESPECIALIZADO_ADMON_ECLERCAL_TOLEDO

                            If sDni = BuscarDNI(miFirmante.SubjectDN.ToString())(0) Then
                                Return True
                            End If

                    End Select
                Next
            End If

            oCertificado = Nothing
            Return False

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    '''  Mira si la tabla de firmas contiene la entidad indicada
    ''' </summary>
    ''' <param name="iIdEntidad">Identificador de la entidad</param>
    ''' <param name="dtFirmas">Datatable con los certificados de las firmas</param>
    ''' <returns>Si se encuentra o no firmado por la entidad, según el almacén de firmas</returns>
    ''' <remarks>Llamada desde: Indeterminado</remarks>
    Public Function bArchivoFirmadoPorEntidadEnBBDD(ByVal iIdEntidad As Integer, ByVal dtFirmas As DataTable) As Boolean

        Try

            If Not dtFirmas Is Nothing AndAlso dtFirmas.Rows.Count > 0 AndAlso iIdEntidad <> -1 Then
                ' Comprobamos si el almacen tiene la entidad que buscamos
                If dtFirmas.Select("IdEntidad = " & iIdEntidad).Length > 0 Then _
                    Return True

                Return False
            Else
                Return False
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    '''  Lee los datos del archivo tratado
    ''' </summary>
    ''' <param name="sRutaArchivo">Ruta del archivo</param>
    ''' <returns>Datatable con los certificados de las firmas</returns>
    ''' <remarks>Llamada desde: Indeterminado</remarks>
    Public Function GetCertificadosArchivo(ByVal sRutaArchivo As String) As DataTable

        Dim bRevisado As Boolean = False
        Dim oReg As DataRow
        Dim dsColegiados As DataSet
        Dim dtDatos As DataTable
        Dim i As Integer
        Dim iIdCA As Integer
        Dim oDocumentoArq As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim miFirmante As Org.BouncyCastle.X509.X509Certificate
        Dim misFirmantes As ArrayList
        Dim misFechasFirma As ArrayList
        Dim oEntidad As Entidad
        Dim oListaCertificados As ArrayList
        Dim oFirmaDigital As FirmaDigital
        Dim oCert As System.Security.Cryptography.X509Certificates.X509Certificate
        Dim oCertDos As System.Security.Cryptography.X509Certificates.X509Certificate
        Dim oCertTres As System.Security.Cryptography.X509Certificates.X509Certificate

        Try


            If File.Exists(sRutaArchivo) Then

                misFirmantes = New ArrayList
                misFechasFirma = New ArrayList

                ' Se obtiene los certificados que han firmado el documento
                oFirmador.ObtenerCertificadosDocumento(sRutaArchivo, bRevisado, misFirmantes, misFechasFirma)

                ' Se crea la tabla donde se almacenara los certificados
                dtDatos = New DataTable("Certificados")
                dtDatos.Columns.Add("IdEntidad", GetType(Int32))
                dtDatos.Columns.Add("Nombre")
                dtDatos.Columns.Add("CA")
                dtDatos.Columns.Add("NombreCA")
                dtDatos.Columns.Add("NumeroSerie")
                dtDatos.Columns.Add("FechaFirma", GetType(DateTime))
                dtDatos.Columns.Add("NIF")

                ' Si se devuelve el array, es que el documento esta firmado
                If Not misFirmantes Is Nothing Then
                    For Each miFirmante In misFirmantes

                        iIdCA = getCACertificado(miFirmante)

                        ' Si no es un certificado de confianza, llamamos a uno de los métodos que
                        ' lo mete en la fuente, pero no va hacer match eternamente,
                        ' por ej, Comprobacion_EvlaRex_Tipo_3
                        If iIdCA > -1 Then

                            ' En la primera firma 1. Comprobar_Trust_Certificado este if servia para apañar
                            ' el bug del dll, que nos devolvia los certificados del token mas los del servidor
                            '  pero ya no sucede
                            If bEsCertificadoIntermedio(New X509Certificate2(miFirmante.GetEncoded), _
                                                        iIdCA) Then
                                Continue For
                            End If

                            ' Se crea un registro para cada certificado firmante
                            oReg = dtDatos.NewRow()
                            oReg.Item("CA") = iIdCA
                            oReg.Item("Nombre") = getNombreCertificado(New X509Certificate2(miFirmante.GetEncoded), iIdCA)
                            oReg.Item("NombreCA") = getCACertificado(New X509Certificate2(miFirmante.GetEncoded), iIdCA)
                            oReg.Item("FechaFirma") = misFechasFirma(misFirmantes.indexof(miFirmante))

                            Select Case iIdCA
                                Case TiposEntidadesCertificadorasReconocidas.TORTAFEN

                                    ' No viene el DNI, lo buscamos en la base de datos, en función del número de serie
                                    oCert = New System.Security.Cryptography.X509Certificates.X509Certificate(miFirmante.GetEncoded())
                                    oReg.Item("NumeroSerie") = oCert.GetSerialNumberString()
                                    oFirmaDigital = New FirmaDigital
                                    oReg.Item("IdEntidad") = oFirmaDigital.DameIdEntidadDeNumeroSerie(oReg.Item("NumeroSerie"))

                                    If Not oReg.Item("IdEntidad") > 0 Then
                                        oReg.Item("IdEntidad") = -1
                                        oReg.Item("NIF") = ""
                                    Else
                                        oEntidad = New Entidad
                                        oReg.Item("NIF") = oEntidad.GetNifDeEntidad(oReg.Item("IdEntidad"))
                                    End If

                                Case TiposEntidadesCertificadorasReconocidas.DNIe,
                                     TiposEntidadesCertificadorasReconocidas.CAMERFIRMA,
                                     TiposEntidadesCertificadorasReconocidas.FNMT,
                                     TiposEntidadesCertificadorasReconocidas.ESPECIALIZADO_ADMON_ECLERCAL_TOLEDO

                                    ' Viene el DNI, basta con buscar en la BBDD dicho identificador
                                    ' Temporal hasta que se suprima la tabla de colegiados
                                    oListaCertificados = BuscarDNI(miFirmante.SubjectDN.ToString)
                                    oReg.Item("NIF") = ""
                                    If oListaCertificados.Count > 0 Then _
                                        oReg.Item("NIF") = oListaCertificados(0)

                                    oCertDos = New System.Security.Cryptography.X509Certificates.X509Certificate(miFirmante.GetEncoded())
                                    oReg.Item("NumeroSerie") = oCertDos.GetSerialNumberString()

                                    oDocumentoArq = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

                                    dsColegiados = New DataSet
                                    dsColegiados = oDocumentoArq.GetColegiadoFromNif(oReg.Item("NIF"))
                                    If Not dsColegiados Is Nothing AndAlso dsColegiados.Tables.Count > 0 _
                                        AndAlso dsColegiados.Tables(0).Rows.Count > 0 Then

                                        oReg.Item("IdEntidad") = dsColegiados.Tables(0).Rows(0).Item("Id_Entidad")
                                    Else
                                        oEntidad = New Entidad
                                        i = 0
                                        oEntidad.ExisteNIF(oReg.Item("NIF"), i)
                                        If i = 0 Then
                                            oReg.Item("IdEntidad") = -1
                                        Else
                                            oReg.Item("IdEntidad") = i
                                        End If
                                    End If
                                    Exit Select
                                Case TiposEntidadesCertificadorasReconocidas.OSCP_FICTICIO
                                    oCertTres = New System.Security.Cryptography.X509Certificates.X509Certificate(miFirmante.GetEncoded())
                                    oReg.Item("NumeroSerie") = oCertTres.GetSerialNumberString()

                                    ' Viene el DNI, basta con buscar en la BBDD dicho identificador
                                    ' Temporal hasta que se suprima la tabla de colegiados
                                    oListaCertificados = BuscarDNI(miFirmante.SubjectDN.ToString)
                                    oReg.Item("NIF") = ""
                                    If oListaCertificados.Count > 0 Then _
                                        oReg.Item("NIF") = oListaCertificados(0)

                                    oDocumentoArq = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

                                    dsColegiados = New DataSet
                                    dsColegiados = oDocumentoArq.GetColegiadoFromNif(oReg.Item("NIF"))
                                    If Not dsColegiados Is Nothing AndAlso dsColegiados.Tables.Count > 0 _
                                        AndAlso dsColegiados.Tables(0).Rows.Count > 0 Then

                                        oReg.Item("IdEntidad") = dsColegiados.Tables(0).Rows(0).Item("Id_Entidad")
                                    Else
                                        oEntidad = New Entidad
                                        i = 0
                                        oEntidad.ExisteNIF(oReg.Item("NIF"), i)
                                        If i = 0 Then
                                            oReg.Item("IdEntidad") = -1
                                        Else
                                            oReg.Item("IdEntidad") = i
                                        End If
                                    End If
                                    Exit Select
                            End Select

                            ' Se mete el registro en la tabla
                            dtDatos.Rows.Add(oReg)
                        End If

                    Next
                End If

            End If

            Return dtDatos

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oEntidad = Nothing
            oDocumentoArq = Nothing
            oFirmaDigital = Nothing
            dsColegiados = Nothing
            oListaCertificados = Nothing
            misFirmantes = Nothing
            misFechasFirma = Nothing
        End Try

    End Function

    ''' <summary>
    '''  Añade una firma a la tabla en cuestión
    ''' </summary>
    ''' <param name="dtFirmas">Tabla donde se añade la firma</param>
    ''' <param name="oCert">Certificado de la firma</param>
    ''' <param name="dFechaFirma">Fecha de la firma introducida</param>
    ''' <param name="sDni">DNI a introducir (en el caso de no venir en el certificado)</param>
    ''' <remarks>Llamada desde: Indeterminado</remarks>
    Public Sub AnadirInfoFirma(ByRef dtFirmas As DataTable, ByVal oCert As X509Certificate2, _
                               ByVal dFechaFirma As DateTime, ByVal sDni As String)
        Dim oRow As DataRow
        Dim oColegiados As DataSet
        Dim iCA As Integer
        Dim oDocumento As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim miFirmante As Org.BouncyCastle.X509.X509Certificate
        Dim misFirmantes As ArrayList

        Try

            iCA = getCACertificado(oCert)

            ' Si no es un certificado de confianza, llamamos a uno de los métodos que
            ' lo mete en la fuente, pero no va hacer match eternamente,
            ' por ej, Comprobacion_EvlaRex_Tipo_3
            If iCA > -1 Then
                Dim iIdEntidad As Integer

                If dtFirmas Is Nothing Then
                    dtFirmas = New DataTable("Certificados")
                    dtFirmas.Columns.Add("IdEntidad", GetType(Int32))
                    dtFirmas.Columns.Add("CA")
                    dtFirmas.Columns.Add("NumeroSerie")
                    dtFirmas.Columns.Add("Nif")
                    dtFirmas.Columns.Add("Nombre")
                    dtFirmas.Columns.Add("NombreCa")
                    dtFirmas.Columns.Add("FechaFirma", GetType(DateTime))
                    dtFirmas.Columns.Add("FechaInicioValidezCertificado", GetType(DateTime))
                    dtFirmas.Columns.Add("FechaFinValidezCertificado", GetType(DateTime))
                End If

                ' Se crea un registro para cada certificado firmante
                oRow = dtFirmas.NewRow()
                oRow("FechaFirma") = dFechaFirma
                oRow("CA") = iCA
                oRow("Nombre") = getNombreCertificado(oCert, iCA)
                oRow("NombreCA") = getCACertificado(oCert, iCA)
                oRow("NIF") = sDni
                ' The file's signatures table (FormEstructuraDocumentalCode.CreaTablaFirmasDesdeArchivo) and their saving read the certificate's validity.
                oRow("FechaInicioValidezCertificado") = oCert.NotBefore
                oRow("FechaFinValidezCertificado") = oCert.NotAfter

                Select Case iCA

                    Case TiposEntidadesCertificadorasReconocidas.TORTAFEN

                        oRow("NumeroSerie") = oCert.Serialnumber
                        Dim oFirma As New FirmaDigital
                        oRow("IdEntidad") = oFirma.DameIdEntidadDeNumeroSerie(oRow("NumeroSerie"))
                        If Not oRow("IdEntidad") > 0 Then oRow("IdEntidad") = -1

                    Case TiposEntidadesCertificadorasReconocidas.DNIe,
                         TiposEntidadesCertificadorasReconocidas.CAMERFIRMA,
                         TiposEntidadesCertificadorasReconocidas.FNMT,
                         TiposEntidadesCertificadorasReconocidas.ESPECIALIZADO_ADMON_ECLERCAL_TOLEDO


                        oRow("NumeroSerie") = BuscarDNI(oCert.Subject)(0)
                        ' Viene el DNI, basta con buscar en la BBDD dicho identificador
                        ' Temporal hasta que se suprima la tabla de colegiados
                        oDocumento = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
                        oColegiados = New DataSet
                        oColegiados = oDocumento.GetColegiadoFromNif(oRow("NumeroSerie"))
                        Dim ent As New SolteVan.ComponentesDeServidor.Entidad
                        Dim ident As Integer
                        If ent.ExisteNIF(oRow("NumeroSerie"), ident) Then
                            oRow("IdEntidad") = ident
                        Else
                            oRow("IdEntidad") = -1
                        End If

                        Exit Select

                End Select
                ' Se mete el registro en la tabla
                dtFirmas.Rows.Add(oRow)

            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            miFirmante = Nothing
            misFirmantes = Nothing

        End Try
    End Sub
#End Region

#Region "Métodos de eliminación de firmas"
    ''' <summary>
    ''' Borra las firmas aun siendo independientes las firmas en el archivo final
    ''' </summary>
    ''' <param name="sRutaArchivo"></param>
    ''' <param name="iIdArchivo"></param>
    ''' <param name="dSetColegiados"></param>
    ''' <remarks></remarks>
    Public Function BorrarFirmasArchivo(ByVal sRutaArchivo As String, ByVal iIdArchivo As Integer, ByVal dSetColegiados As DataSet) As Boolean
        Dim dTableColegiados As DataTable
        Dim oRow As DataRow
        Dim dTableFirmas As DataTable
        Dim eTipoCA As TiposEntidadesCertificadorasReconocidas
        Dim oFirma As FirmaDigital
        Dim oError As Boolean
        Dim ofrmSeleccion As FormSeleccionElementos
        Dim bUsarSello As Boolean
        Dim sClave As String = ""
        Dim sNumeroSerie As String = ""
        Dim sRutaArchivoFirmado As String
        Dim sRutaArchivoTemporal As String

        dTableColegiados = Nothing
        Try

            ' Buscamos los certificados
            dTableFirmas = GetCertificadosArchivo(sRutaArchivo)

            ' Si el dataset no es nulo, se seleccionan los firmantes cuya firma se elimina
            If Not dSetColegiados Is Nothing AndAlso dSetColegiados.Tables.Count > 0 Then
                ' Los usuarios van a especificar de cual/es firmantes quiere eliminar la firma
                sRutaArchivoFirmado = "Seleccione los firmantes para los que quiere eliminar la firma"
                ofrmSeleccion = New FormSeleccionElementos(dTableFirmas, True, sRutaArchivoFirmado, New String() {" "})
                ofrmSeleccion.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                ofrmSeleccion.ColumnasOcultas = New String() {"idEntidad", "CA"}
                oError = False

                If dTableFirmas.Rows.Count > 1 Then
                    If ofrmSeleccion.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        dTableColegiados = ofrmSeleccion.dTableSeleccion
                    Else
                        oError = True
                    End If
                Else
                    ofrmSeleccion.AceptarCambios()
                    dTableColegiados = ofrmSeleccion.dTableSeleccion
                End If

                ofrmSeleccion.Dispose()

                If Not oError Then
                    oFirma = New FirmaDigital

                    'Obtenemos los datos
                    For Each oRow In dTableColegiados.Rows

                        ' Obtenemos el número de serie y el DNI de la entidad
                        GetClavesEntidad(CInt(oRow("IdEntidad")), sNumeroSerie, sClave)
                        ' eliminamos la firma
                        eTipoCA = CType(CInt(oRow("CA")), TiposEntidadesCertificadorasReconocidas)

                        sRutaArchivoTemporal = GetRutaArchivoTemporal(sRutaArchivo)
                        Select Case eTipoCA
                            Case TiposEntidadesCertificadorasReconocidas.TORTAFEN
                                ' Comprobamos si es un certificado protegido
                                If Not ArchivoProtegido(sRutaArchivo) Then
                                    If oFirmador.BorrarCertificadosDocumento(sRutaArchivo, _
                                                                              sRutaArchivoTemporal, _
                                                                              CStr(oRow("NombreCA")), _
                                                                              sNumeroSerie, _
                                                                              TipoClaveCertificado.NumeroSerie) Then

                                        System.IO.File.Copy(sRutaArchivoTemporal, sRutaArchivo, True)
                                        oFirma.BorrarInstanciaFirma(iIdArchivo, CInt(oRow("IdEntidad")))
                                        System.IO.File.Delete(sRutaArchivoTemporal)
                                    Else
                                        System.IO.File.Delete(sRutaArchivoTemporal)
                                    End If
                                Else
                                    System.IO.File.Delete(sRutaArchivoTemporal)
                                End If

                            Case Else

                                If Not ArchivoProtegido(sRutaArchivo) Then
                                    ' Los documentos firmados por el resto de sociedades se validan por DNI
                                    If oFirmador.BorrarCertificadosDocumento(sRutaArchivo, _
                                                                             sRutaArchivoTemporal, _
                                                                             CStr(oRow("NombreCA")), _
                                                                             sClave, _
                                                                             TipoClaveCertificado.DNI) Then


                                        System.IO.File.Copy(sRutaArchivoTemporal, sRutaArchivo, True)
                                        oFirma.BorrarInstanciaFirma(iIdArchivo, CInt(oRow("IdEntidad")))
                                        System.IO.File.Delete(sRutaArchivoTemporal)
                                    Else
                                        System.IO.File.Delete(sRutaArchivoTemporal)
                                    End If
                                Else
                                    ' Es un documento protegido y las firmas no se pueden remover
                                    System.IO.File.Delete(sRutaArchivoTemporal)
                                End If
                        End Select
                    Next
                End If
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
#End Region

#Region "Métodos Utilitarios"
    ''' <summary>
    '''  Pasa un hexadecimal a un número
    ''' </summary>
    ''' <param name="HexStr">Hexadecimal a convertir</param>
    ''' <returns>El número correspondiente al valor hexadecimal</returns>
    ''' <remarks>
    ''' Llamada desde: Indeterminado
    ''' </remarks>
    Public Function HexToDec(ByVal HexStr As String) As Double
        Dim Digit As String
        Dim Value As Double
        Dim ValueIndex As Double = 1
        Dim i As Integer

        HexToDec = 0 ' Default to Zero in failure modes

        ' Convert each digit to a binary value, and add up total
        Value = 0
        For i = Len(HexStr) To 1 Step -1    ' work backwards from least significant
            Digit = Mid$(HexStr, i, 1)          ' hex digit as string
            ' Case Statement would be simpler, but doesn't like Character Ranges
            If Digit >= "0" And Digit <= "9" Then    ' Digit is 0 .. 9
                Value = Value + (Val(Digit) * ValueIndex)
            ElseIf Digit >= "A" And Digit <= "F" Then    ' Digit is A .. F (uppercase)
                Value = Value + ((Asc(Digit) - Asc("A") + 10) * ValueIndex)
            ElseIf Digit >= "a" And Digit <= "f" Then    ' Digit is A .. F (lowercase)
                Value = Value + ((Asc(Digit) - Asc("a") + 10) * ValueIndex)
            Else    ' Not Hex
                Exit Function
            End If
            ValueIndex = ValueIndex * 16    ' HexDigits only 
        Next i

        ' Success - return the Dec value
        HexToDec = Value

    End Function

    ''' <summary>
    '''  Dado identificador de entidad, devuelve el dni y el numero de serie
    ''' </summary>
    ''' <param name="iIdEntidad">Identificador de la entidad</param>
    ''' <remarks>Parámetros por referencia</remarks>
    ''' <remarks>
    ''' Llamada desde: Indeterminado
    ''' </remarks>
    Public Sub GetClavesEntidad(ByVal iIdEntidad As Integer, ByRef sNumeroSerieCertificado As String, ByRef sDni As String)

        Dim iIdCertificado As Integer
        Dim oFirma As FirmaDigital
        Dim oEntidad As Entidad

        Try
            oFirma = New FirmaDigital
            oEntidad = New Entidad

            oFirma.DameCertificadoDeFirma(iIdEntidad, iIdCertificado, sNumeroSerieCertificado)
            ' Obtenemos el NIF de la entidad
            sDni = oEntidad.GetNifDeEntidad(iIdEntidad)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oFirma = Nothing
            oEntidad = Nothing
        End Try

    End Sub

    Public Sub CreaTablaTiposEntidadesCertificadoras()

        Dim cmd As IDbCommand


        Try

            Try

                Dim sSql As String = " CREATE TABLE TIPOS_Entidades_Certificadoras( " & _
                                " Id_Entidad_Certificadora int NOT NULL  , " & _
                                "Descripcion text   " & _
                                ", Fecha_Inicial datetime NOT NULL  " & _
                                ", Fecha_Final datetime NULL  " & _
                                ", Ultima_Modificacion_Fecha datetime NOT NULL  " & _
                                ", Ultima_Modificacion_Usuario varchar (50) not null   " & _
                                ", PRIMARY KEY (Id_Entidad_Certificadora) )"

                cmd = Database.Item("DBCentral").NewCommand
                cmd.CommandText = sSql
                Database.Item("DBCentral").ExecuteQuery(cmd)

                ' la AC de colegio
                Try
                    cmd = Database.Item("DBCentral").NewCommand
                    cmd.CommandText = "insert into TIPOS_Entidades_Certificadoras values ( 1," & vbTab & Database.Item("DBCentral").QueryLiteral.FromString("COLEXIO ARQUITECTOS GALICIA-CA" & vbTab) & ", '2011-01-01', null, now," & Database.Item("DBCentral").QueryLiteral.FromString("sa") & ")"
                    Database.Item("DBCentral").ExecuteQuery(cmd)

                Catch ex As Exception
                End Try
                ' la AC de Ceres
                Try
                    cmd = Database.Item("DBCentral").NewCommand
                    cmd.CommandText = "insert into TIPOS_Entidades_Certificadoras values ( 2," & vbTab & Database.Item("DBCentral").QueryLiteral.FromString("ac dnie 00") & ", '2011-01-01', null, now," & Database.Item("DBCentral").QueryLiteral.FromString("sa") & ")"
                    Database.Item("DBCentral").ExecuteQuery(cmd)

                Catch ex As Exception
                End Try
                ' la AC de CAMERFIRMA
                Try
                    cmd = Database.Item("DBCentral").NewCommand
                    cmd.CommandText = "insert into TIPOS_Entidades_Certificadoras values ( 3," & vbTab & Database.Item("DBCentral").QueryLiteral.FromString("Camerfirma") & ", '2011-01-01', null, now," & Database.Item("DBCentral").QueryLiteral.FromString("sa") & ")"
                    Database.Item("DBCentral").ExecuteQuery(cmd)

                Catch ex As Exception
                End Try
                ' la AC de FNMT
                Try
                    cmd = Database.Item("DBCentral").NewCommand
                    cmd.CommandText = "insert into TIPOS_Entidades_Certificadoras values ( 4," & vbTab & Database.Item("DBCentral").QueryLiteral.FromString("FNMT Clase 2 CA") & " , '2011-01-01', null, now," & Database.Item("DBCentral").QueryLiteral.FromString("sa") & ")"
                    Database.Item("DBCentral").ExecuteQuery(cmd)

                Catch ex As Exception
                End Try
                ' la AC de Firmaprofesional
                Try
                    cmd = Database.Item("DBCentral").NewCommand
                    cmd.CommandText = "insert into TIPOS_Entidades_Certificadoras values ( 5," & Database.Item("DBCentral").QueryLiteral.FromString("Firmaprofesional") & ", '2011-01-01', null, now," & Database.Item("DBCentral").QueryLiteral.FromString("sa") & ")"
                    Database.Item("DBCentral").ExecuteQuery(cmd)
                Catch ex As Exception
                End Try
                ' la AC de Entidad de certificacion generica
                Try
                    cmd = Database.Item("DBCentral").NewCommand
                    cmd.CommandText = "insert into TIPOS_Entidades_Certificadoras values ( 6," & Database.Item("DBCentral").QueryLiteral.FromString("Entidad de certificacion generica") & ", '2011-01-01', null, now," & Database.Item("DBCentral").QueryLiteral.FromString("sa") & ")"
                    Database.Item("DBCentral").ExecuteQuery(cmd)
                Catch ex As Exception
                End Try

                ' ******************************************************************************************
                '                   TIPOS_Ultimas_Modificaciones
                ' ******************************************************************************************
                Try
                    cmd = Database.Item("DBCentral").NewCommand
                    cmd.CommandText = "insert into TIPOS_Ultimas_Modificaciones values (  " & _
                        Database.Item("DBCentral").QueryLiteral.FromString(TABLA_TIPOS_ENTIDADES_CERTIFICADORAS) & ", '2011-01-01')"
                    Database.Item("DBCentral").ExecuteQuery(cmd)
                Catch ex As Exception
                End Try
                ' ******************************************************************************************

            Catch Ex As Exception

            End Try
        Catch Ex As Exception
        Finally
            cmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Crea un archivo temporaal para realizar un borrado de certificados desde librería
    ''' </summary>
    ''' <param name="sRutaArchivo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetRutaArchivoTemporal(ByVal sRutaArchivo As String) As String
        Dim dNow As Date
        Dim oFile As FileInfo
        Dim sNombreArchivo As String
        Dim sRutaArchivoTemporal As String

        Try
            oFile = New FileInfo(sRutaArchivo)

            ' Nos creamos uno en la misma carpeta
            dNow = Now()
            sNombreArchivo = dNow.Year & _
                                 dNow.Month & _
                                 dNow.Day & _
                                 dNow.Hour & _
                                 dNow.Minute & _
                                 dNow.Second & _
                                 dNow.Millisecond & _
                                 ".pdf"

            sRutaArchivoTemporal = IO.Path.Combine(oFile.DirectoryName, sNombreArchivo)
            IO.File.Copy(sRutaArchivo, sRutaArchivoTemporal)

            Return sRutaArchivoTemporal
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

#End Region


#Region "Selección de certificados"


    Public Function GetCertificateWithDefaultWindow() As X509Certificate2

        Try
            Dim store As X509Store
            Dim selectedcerts As X509Certificate2Collection
            Dim certs As X509Certificate2Collection
            Dim enm As X509Certificate2Enumerator
            Dim cert_seleccionado As X509Certificate2

            store = New X509Store(StoreName.My, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadOnly)
            certs = store.Certificates
            cert_seleccionado = Nothing
            selectedcerts = X509Certificate2UI.SelectFromCollection(certs, "Certificados", "Seleccione un para asinar", X509SelectionFlag.SingleSelection)
            If (selectedcerts.Count > 0) Then
                enm = selectedcerts.GetEnumerator()
                enm.MoveNext()
                cert_seleccionado = enm.Current
            End If
            store.Close()
            Return cert_seleccionado
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try


    End Function
#End Region
#Region "Metodos de verificación de integridad y validez del archivo"



    ''' <summary>
    ''' Verifica la integridad de las firmas de un documento PDF
    ''' </summary>
    ''' <param name="sRutaArchivo">Rutal del archivo</param>
    ''' <returns>Si el documento ha sido verificado y no contiene manipulaciones</returns>
    ''' <remarks></remarks>
    Public Function VerificarIntegridadFirmas(ByVal sRutaArchivo As String) As Boolean
        Dim document As PdfReader
        Dim af As AcroFields
        Dim names As List(Of String)
        Dim name As String
        Dim coversWhole As Boolean
        Dim modification As Boolean
        Dim signDate As DateTime
        Dim revision, totalRevisions As Integer
        Dim pk As PdfPKCS7
        Dim certs As Org.BouncyCastle.X509.X509Certificate()
        Dim firmaValida As Boolean

        Try
            document = New PdfReader(sRutaArchivo)
            af = document.AcroFields
            names = af.GetSignatureNames()
            ' Si no tiene firmas devuelve un resultado satisfactorio ya que estaría integro
            If (names.Count = 0) Then Return True

            For Each name In names
                coversWhole = af.SignatureCoversWholeDocument(name)
                revision = af.GetRevision(name)
                totalRevisions = af.TotalRevisions
                Try
                    pk = af.VerifySignature(name)
                Catch ex As Exception
                    Return False
                End Try

                signDate = pk.SignDate
                certs = pk.Certificates

                modification = Not pk.Verify
                If ((revision = totalRevisions) AndAlso coversWhole AndAlso Not modification) Then
                    Return True
                End If

            Next
            Return False

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function


    Public Sub getExtensions(ByVal sRutaArchivo As String)
        Dim bRevisado As Boolean = False
        Dim oAsnEncodedData As AsnEncodedData
        Dim oCertificadoBC As Org.BouncyCastle.X509.X509Certificate
        Dim oCertificado As X509Certificate2
        Dim aMisFirmantes As ArrayList
        Dim sUrlOcsp As String

        Try
            aMisFirmantes = New System.Collections.ArrayList

            ' Se obtiene los certificados que han firmado del documento
            aMisFirmantes = oFirmador.ObtenerCertificadosDocumento(sRutaArchivo, bRevisado)

            ' Si existen firmantes
            If Not aMisFirmantes Is Nothing Then
                For Each oCertificadoBC In aMisFirmantes

                    oCertificado = New X509Certificate2(oCertificadoBC.GetEncoded())
                    sUrlOcsp = GetUrlOcsp(oCertificado)

                Next
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Obtiene del certificado la url de verificación del OCSP
    ''' </summary>
    ''' <param name="oCertificado">Certificado a verificar</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Llamada desde: uPaginaValidacionArchivosTORTAFENDigital.getVerificationCertificate, getExtensions
    ''' 
    ''' Modelo del campo de la extensión a tratar:
    ''' Acceso a la información de la entidad de extensión (1.3.6.1.5.5.7.48.1)
    ''' URL=http://ac.firmaprofesional.com/ocspCentinel/
    ''' </remarks>
    Private Function GetUrlOcsp(ByVal oCertificado As X509Certificate2) As String
        Dim oExtension As X509Extension
        Dim oAsnEncodedData As AsnEncodedData
        Dim asn As Object
        Dim servervalues As String()
        Dim extensionString As String = ""
        Dim servervalue As String = ""
        Dim sURLOCSP As String = ""
        Dim bEncontrado As Boolean = False

        Try
            With oCertificado
                Dim oExtensionEnum As X509ExtensionEnumerator = .Extensions.GetEnumerator()
                While oExtensionEnum.MoveNext()
                    oExtension = oExtensionEnum.Current

                    oAsnEncodedData = New System.Security.Cryptography.AsnEncodedData(oExtension.Oid, oExtension.RawData)

                    ' Se buscan los datos de la URL del OCSP
                    If oExtension.Oid.FriendlyName = NOMBRE_EXTENSION_OCSP Then
                        ' IMPORTANTE: CAMBIA EN FUNCIÓN DEL ORDEN EN QUE SE HAYA INSTALADO (SI HUBO PROBLEMAS)
                        extensionString = oAsnEncodedData.Format(False).ToString().Trim()

                        servervalues = extensionString.Split(New Char() {","c})
                        For Each servervalue In servervalues

                            If bEncontrado Then Exit For

                            If servervalue.Contains(OID_URL_OCSP) Then _
                                bEncontrado = True

                        Next

                        If bEncontrado Then Exit While
                    End If

                End While

                If servervalue <> "" Then
                    servervalues = servervalue.Split(New Char() {"="c})
                    sURLOCSP = servervalues(servervalues.Length - 1)
                End If
            End With

            Return sURLOCSP
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    '''  Comprueba si una firma es correcta
    ''' </summary>
    ''' <param name="sRutaArchivo">Ruta del archivo</param>
    ''' <param name="oEntidad">Array list con las entidades del documento</param>
    ''' <returns>Si ofrece o no confianza</returns>
    ''' <remarks>Llamada desde: Indeterminado</remarks>
    Public Function ComprobarFirmasArchivo(ByVal sRutaArchivo As String, ByVal oEntidad As ArrayList) As Boolean

        Dim oDtableFirmas As DataTable
        Dim iEntidad As Integer

        Try
            If Not oEntidad Is Nothing AndAlso oEntidad.Count > 0 Then

                oDtableFirmas = GetCertificadosArchivo(sRutaArchivo)
                For Each iEntidad In oEntidad
                    If oDtableFirmas.Select("IdEntidad=" & iEntidad).Length <= 0 Then _
                        Return False
                Next
            End If

            Return True

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function
    ''' <summary>
    '''  Comprueba si una firma es correcta
    ''' </summary>
    ''' <param name="sRutaArchivo">Ruta del archivo</param>
    ''' <param name="oNifs">Arraylist con los nifs</param>
    ''' <returns>Si ofrece o no confianza</returns>
    ''' <remarks>Llamada desde: Indeterminado</remarks>
    Public Function ComprobarFirmasPorNif(ByVal sRutaArchivo As String, ByVal oNifs As ArrayList) As Boolean
        Dim oDtableFirmas As DataTable
        Dim sNif As String

        Try
            If Not oNifs Is Nothing AndAlso oNifs.Count > 0 Then

                oDtableFirmas = GetCertificadosArchivo(sRutaArchivo)
                For Each sNif In oNifs
                    If oDtableFirmas.Select("nif='" & sNif & "'").Length <= 0 Then _
                        Return False
                Next
            End If

            Return True

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

    Public Function ArchivoProtegido(ByVal sRutaArchivo As String) As Boolean

        Try
            Dim pdfReader As PdfReader
            Dim Protegido As Boolean
            Try
                pdfReader = New PdfReader(sRutaArchivo)
            Catch ex As Exception
                Return True
            End Try

            'Permission Flag tableau
            If pdfReader.Permissions = 0 Then
                Protegido = False
            Else
                Protegido = True
            End If
            pdfReader.Close()
            Return Protegido

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    '''  Devuelve si el certificado es un certificado intermedio
    ''' </summary>
    ''' <param name="cert">Certificado a comprobar</param>
    ''' <returns>Si es o no un certificado intermedio</returns>
    ''' <remarks>
    ''' Llamada desde: GetCertificadosArchivo
    ''' </remarks>
    Private Function bEsCertificadoIntermedio(ByVal cert As X509Certificate2, _
                                              ByVal iTipoCertificado As TiposEntidadesCertificadorasReconocidas) As Boolean
        Dim sDescripcionCA As String

        Try


            ' Tenemos que convertirlo a cadena
            sDescripcionCA = CStr(m_dtEntidadesCertificadoras.Select("Id_Entidad_Certificadora = " & iTipoCertificado)(0)("Descripcion"))
            If cert.GetNameInfo(X509NameType.SimpleName, False).Contains(sDescripcionCA) Then _
                Return True

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    '''  Indica si el certificado presente en el token es de Tortafen
    ''' </summary>
    ''' <returns>Si o No</returns>
    ''' <remarks>Llamada desde: Indeterminado</remarks>
    Public Function CertificadoTokenEsTortafen() As Boolean
        Dim oAuth As Generic.Security.Authentication

        Try

            oAuth = New Generic.Security.Authentication

            If oAuth.IsTokenInserted Then
                Dim oCert As X509Certificate2
                ' Existe un token en medio
                Try
                    oCert = New X509Certificate2(oAuth.GetCertificate(0).GetRawCertData)
                Catch ex As Exception
                    Return False
                End Try
                Return CertificadoEsTortafen(oCert)
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oAuth = Nothing
        End Try
    End Function

    ''' <summary>
    '''  Indica si el certificado dado es de Tortafen
    ''' </summary>
    ''' <returns>Si o No</returns>
    ''' <remarks>Llamada desde: Indeterminado</remarks>
    Public Function CertificadoEsTortafen(ByVal oCert As X509Certificate2) As Boolean
        Dim iCA As TiposEntidadesCertificadorasReconocidas

        Try

            ' Las mismas condiciones que en el servidor a la hora de firmar en el archivo
            iCA = CType(getCACertificado(oCert), TiposEntidadesCertificadorasReconocidas)

            ' Si el certificado pertenece a un arquitecto colegiado
            If iCA = TiposEntidadesCertificadorasReconocidas.TORTAFEN Then _
                Return True

            Return False
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    '''  Obtiene las propiedades del certificado presente en el token
    ''' </summary>
    ''' <param name="iIdEntidadCertificadora">Entidad Cerificadora</param>
    ''' <param name="sNif">NIF del certificado</param>
    ''' <param name="bCaducado">Indica si el certificado tiene la vigencia caducada</param>
    ''' <returns></returns>
    ''' <remarks>Llamada desde: uPaginaSubirArchivoTORTAFENDigital2.GetPropiedadesCertificadoToken</remarks>
    Public Function GetPropiedadesCertificadoToken(ByRef iIdEntidadCertificadora As TiposEntidadesCertificadorasReconocidas, ByRef sNif As String, ByRef bCaducado As Boolean) As Boolean
        Dim oAuth As Generic.Security.Authentication

        Try
            oAuth = New Generic.Security.Authentication

            If oAuth.IsTokenInserted Then
                Dim oCert As X509Certificate2

                ' Existe un token en medio
                Try
                    oCert = New X509Certificate2(oAuth.GetCertificate(0).GetRawCertData)
                    iIdEntidadCertificadora = CType(getCACertificado(oCert), TiposEntidadesCertificadorasReconocidas)
                    sNif = getDNICertificado(oCert, iIdEntidadCertificadora)
                    bCaducado = estaCaducado(oCert)

                    Return True
                Catch ex As Exception
                    iIdEntidadCertificadora = TiposEntidadesCertificadorasReconocidas.OSCP_FICTICIO
                    sNif = ""
                    bCaducado = True
                    Return False
                End Try

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oAuth = Nothing
        End Try
    End Function

#End Region

End Class

Imports System
Imports System.Data
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Windows.Forms
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.UtilityForms
Imports System.Text


''' <summary>
''' Clase de autenticacion.
''' </summary>
''' <remarks></remarks>
Public Class Autenticacion

    ''' <summary>
    ''' Devuelve el Id del usuario poseedor del token sin necesidad de formulario
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameIdEntidadDeToken() As Integer
        ' Returns Integer.MinValue when no container on the token matches a row in the cached
        ' Certificados table.
        Dim authentication As Authentication
        Dim capi As CacheBDCliente
        Dim oDs As DataSet
        Dim cont As Integer
        Dim i As Integer
        Dim NombreContenedor As String
        Dim filtro() As DataRow
        Dim IdEntidad As Integer
        Try
            oDs = New DataSet
            authentication = New Authentication
            capi = New CacheBDCliente
            cont = authentication.GetTokenContainerCount()
            capi.DameTabla(oDs, "Certificados")
            IdEntidad = Integer.MinValue
            For i = 0 To cont - 1
                NombreContenedor = authentication.GetTokenContainerName(i)
                ' The container name goes through QueryLiteral so that quotes in it cannot
                ' break the DataTable.Select filter.
                filtro = oDs.Tables("Certificados").Select("NombreContenedor=" & Database.Item("DBCache").QueryLiteral.FromString(NombreContenedor.ToString))
                ' The first container in token order that has a certificate row decides the
                ' entity, and later containers are not examined.
                If filtro.Length > 0 Then
                    IdEntidad = CInt(filtro(0).Item("id_entidad"))
                    Exit For
                End If
            Next
        Catch exception As LogSavedException
            ' A LogSavedException has already been logged, so it passes through unchanged. Any
            ' other exception is logged remotely once and replaced by a LogSavedException.
            Throw exception
        Catch exception As Exception
            LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
            If Not (oDs Is Nothing) Then
                oDs.Dispose()
            End If
        End Try
        Return IdEntidad
    End Function


    ''' <summary>
    ''' Pide el PIN y devuelve True o False si el token es es valido o no.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompruebaIdentidadToken(ByVal iIdEntidadUsuario) As Boolean
        Dim MiAuthentication As New Authentication
        Dim ContenedorBuscado As String
        Dim Ds As DataSet
        Dim tr As New FormInputBoxPIN

        Try
            Dim capi As New CacheBDCliente
            Ds = New DataSet
            Dim fecha As DateTime = Now
            Dim Filtro As String
            ' The filter keeps only certificates valid at this moment. The descending order on
            ' Fecha_Fin_Validez puts the one that expires latest in row 0.
            Filtro = "id_entidad=" & iIdEntidadUsuario & " AND Fecha_Inicio_Validez <= " & Database.Item("DBCache").QueryLiteral.FromDateTime(CType(fecha.ToString, Date)) & " AND Fecha_Fin_Validez >= " & Database.Item("DBCache").QueryLiteral.FromDateTime(CType(fecha.ToString, Date)) & " ORDER BY Fecha_Fin_Validez DESC"
            capi.DameTabla(Ds, "Certificados", Filtro)

            If Ds.Tables("Certificados").Rows.Count > 0 Then
                ContenedorBuscado = Ds.Tables("Certificados").Rows(0).Item("NombreContenedor")
                ' Only the container of that latest-expiring certificate is looked for on the
                ' token. An older valid certificate whose container is present still yields
                ' False.
                If MiAuthentication.IsContainerInToken(ContenedorBuscado) Then
                    Return True
                End If
            End If
            Return False
        Catch exception As LogSavedException
            Throw exception
        Catch exception As Exception
            LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
            If Not (Ds Is Nothing) Then
                Ds.Dispose()
            End If

            ' The PIN is cleared whatever the outcome, including when an exception is thrown.
            If Not (tr.PIN Is Nothing) Then
                tr.PIN = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Obtiene el número de serie del token y la firma del mismo
    ''' </summary>
    ''' <param name="sNumSerieToken">Número de serie del token</param>
    ''' <param name="sFirmaDelNumSerieToken">Firma del número de serie del token</param>
    ''' <remarks>El token debe estar insertado y pertenecer a un usuario del TORTAFEN</remarks>
    Public Sub ObtenerNumSerieTokenYFirmaDelMismo(ByRef sNumSerieToken As String, ByRef sFirmaDelNumSerieToken As String)

        Dim af As Authentication
        Dim fd As FirmaDigital
        Dim rta As Integer
        Dim Serial As Integer
        Dim Desde As String
        Dim sig As Generic.Security.Signature

        Try
            ' Signing requires that the user state already records an inserted token.
            ' Otherwise the caller gets a BusinessException with a fixed message.
            If EstadoDeUsuario.TokenIntroducido Then
                fd = New FirmaDigital
                rta = fd.DameInformacionDeFirma(EstadoDeUsuario.IdEntidadUsuario, Serial, sNumSerieToken, Desde)
                ' A result of -1 is reported to the user as an expired certificate.
                If rta = -1 Then
                    Throw New Generic.ServiceComponents.BusinessException(ResourcesPool.GetString("TextMessageCertificadoCaducado"))
                End If
                sig = New Generic.Security.Signature
                'Firmamos el mensaje
                sFirmaDelNumSerieToken = sig.Sign(sNumSerieToken, sNumSerieToken)
                'Comprobamos que se ha generado la firma.
                If sFirmaDelNumSerieToken = "" Then
                    Throw New Generic.ServiceComponents.BusinessException(ResourcesPool.GetString("TextErrorObtenerFirma"))
                End If
            Else
                Throw New Generic.ServiceComponents.BusinessException("Imposible firmar digitalmente. El token no está insertado o no es un token expedido por el TORTAFEN")
            End If
        Catch exception As BusinessException
            ' A BusinessException keeps its text for the user. Other exceptions are logged
            ' together with the current values of both ByRef outputs and rethrown with the
            ' original message.
            Throw exception
        Catch exception As LogSavedException
            Throw exception
        Catch exception As Exception
            LogClient.SaveErrorInRemoteLogFile(exception, sNumSerieToken, sFirmaDelNumSerieToken)
            Throw New LogSavedException(exception.Message)
        Finally
            af = Nothing
            fd = Nothing
            sig = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Comprueba si Capicom está registrado en el sistema. En caso de que no lo esté, comprueba si existe el directorio syswow64, ya que puede ser un sistema x64.
    ''' Si es así necesitamos registrar Capicom en syswow64 ya que system32 solo alberga bibliotecas de 64 bits.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ComprobarRegistroCapicom()
        Try
            ' Nothing is copied or registered when TestCapicom already reports the library as
            ' usable.
            If Not Generic.Security.Encryption.TestCapicom Then
                Dim System As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
                Dim CapicomPath As String = System & "\capicom.dll"

                Dim cmd As String

                ' String.Replace is case-sensitive. Lowercasing the path first lets "System32"
                ' in any casing match, and the path stays valid because Windows paths ignore
                ' case.
                If Directory.Exists(System.ToLower.Replace("system32", "syswow64")) Then
                    Try
                        ' A failed copy is ignored, for example when the file already exists
                        ' there. Registration below still depends on the file being present.
                        File.Copy(CapicomPath, CapicomPath.ToLower.Replace("system32", "syswow64"))
                    Catch ex As Exception
                    End Try

                    CapicomPath = CapicomPath.ToLower.Replace("system32", "syswow64")
                    System = System.ToLower.Replace("system32", "syswow64")

                End If

                If Directory.Exists(System) AndAlso File.Exists(CapicomPath) Then
                    ' The path is quoted so that a system folder containing spaces still
                    ' reaches regsvr32 as one argument, and /s suppresses its dialogs.
                    cmd = "regsvr32 /s """ & CapicomPath & """"
                    Utilities.ExecuteCommandLineApp(cmd, True, False)
                End If



            End If
        Catch exception As Generic.Log.LogSavedException
            Throw exception
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Intenta detectar si capicom esta instalado, y en caso negativo se instala.
    ''' </summary>
    ''' <returns>Devuelve true ha intentado registrar capicom.dll. Esto no garantiza que se haya registrado bien</returns>
    ''' <remarks></remarks>
    Public Shared Function ComprobarCapicom() As Boolean

        Try
            Dim SystemPath As String
            Dim Cmd As String
            Dim Registrada As Boolean = False
            Dim Copiado As Boolean = False

            'COMPROBACION DE QUE CAPICOM ESTE INSTALADA EN EL SISTEMA.
            '*********************************************************
            '*********************************************************
            If Not Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.System).ToLower.Replace("system32", "syswow64")) Then
                SystemPath = Environment.GetFolderPath(Environment.SpecialFolder.System)
                ' Off Windows there is no system folder: CAPICOM is then the stand-in library beside the program.
                If SystemPath = "" Then SystemPath = Application.StartupPath
                Dim CapicomPath As String = SystemPath & "\capicom.dll"

                'Quitar el registro de capicom
                Cmd = "regsvr32  /u /s """ & CapicomPath & """"

                ' The existing registration is removed first, so the copy and registration
                ' below act on an unregistered file.
                Utilities.ExecuteCommandLineApp(Cmd, True, False)

                Try
                    ' AndAlso binds tighter than OrElse, so the file is replaced when it is
                    ' missing or was last modified before 2007. For example, a file dated 2005
                    ' is replaced and one dated 2010 is kept.
                    If File.Exists(CapicomPath) _
                       AndAlso
                       (Generic.ServiceComponents.IOUtils.GetLastModifyDateTime(CapicomPath).Year < 2007) _
                       OrElse Not File.Exists(CapicomPath) Then
                        ' This copy overwrites an existing file.
                        File.Copy(Application.StartupPath & "\capicom.dll", CapicomPath, True)
                        ' The remote error log is also used for informational entries.
                        Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile("Capicom copiada en " & SystemPath)
                        Copiado = True
                    End If
                Catch ex As Exception
                    LogClient.SaveErrorInRemoteLogFile(ex, "No fue posible copiar Capicom en " & SystemPath)
                    Copiado = False
                End Try

                If Directory.Exists(SystemPath) AndAlso File.Exists(CapicomPath) Then
                    cmd = "regsvr32  /s """ & CapicomPath & """"
                    Utilities.ExecuteCommandLineApp(cmd, True, False)
                    LogClient.SaveErrorInRemoteLogFile("Capicom registrada en " & SystemPath)
                    Registrada = True
                End If


                'Hay que dar un mensaje en caso de que se haya registrado a capicom.dll (indicando que habria que
                '         reiniciar), u otro si no se tiene capicom.dll
                If Not Copiado And
                   File.Exists(CapicomPath) AndAlso
                      (Generic.ServiceComponents.IOUtils.GetLastModifyDateTime(CapicomPath).Year < 2007) _
                   Or Not File.Exists(CapicomPath) Then

                    Dim frmm = New FormMessage(ResourcesPool.GetString("TextMessageCapicomAntigua"))
                    frmm.ChangeLanguage(ResourcesPool.Manager)

                    If frmm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ' Confirming the message makes the function return False even if
                        ' regsvr32 was run above.
                        Registrada = False
                        ' The extra message naming the system folder is shown only when that
                        ' folder differs from the literal lowercase path.
                        If SystemPath.ToLower <> "c:\windows\system32" Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDirectorioSistema") & " " & SystemPath)
                        End If
                    End If

                End If

            Else
                SystemPath = Environment.GetFolderPath(Environment.SpecialFolder.System).ToLower.Replace("system32", "syswow64")

                Dim CapicomPath As String = SystemPath & "\capicom.dll"

                Try
                    Cmd = "regsvr32  /u /s """ & CapicomPath & """"

                    Utilities.ExecuteCommandLineApp(Cmd, True, False)

                    If File.Exists(CapicomPath) _
                      AndAlso
                      (Generic.ServiceComponents.IOUtils.GetLastModifyDateTime(CapicomPath).Year < 2007) _
                   OrElse Not File.Exists(CapicomPath) Then

                        ' This copy overwrites an existing file.
                        File.Copy(Application.StartupPath & "\capicom.dll", CapicomPath, True)
                        Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile("Capicom copiada en " & SystemPath)
                        Copiado = True
                    End If
                Catch ex As Exception
                    LogClient.SaveErrorInRemoteLogFile(ex, "No fue posible copiar Capicom en " & SystemPath)
                    Copiado = False
                End Try

                If Directory.Exists(SystemPath) AndAlso File.Exists(CapicomPath) Then
                    Cmd = "regsvr32  /s """ & CapicomPath & """"

                    Utilities.ExecuteCommandLineApp(Cmd, True, False)
                    Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile("Capicom registrada en " & SystemPath)
                    Registrada = True
                End If

                'Hay que dar un mensaje en caso de que se haya registrado a capicom.dll (indicando que habria que
                '         reiniciar), u otro si no se tiene capicom.dll
                If Not Copiado And
                   File.Exists(CapicomPath) AndAlso
                      (Generic.ServiceComponents.IOUtils.GetLastModifyDateTime(CapicomPath).Year < 2007) _
                   Or Not File.Exists(CapicomPath) Then

                    Dim frmm = New FormMessage(ResourcesPool.GetString("TextMessageCapicomAntigua"))
                    frmm.ChangeLanguage(ResourcesPool.Manager)

                    If frmm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        Registrada = False
                        ' In this branch SystemPath always points to syswow64, so a confirmed
                        ' message is always followed by the folder message.
                        If SystemPath.ToLower <> "c:\windows\system32" Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDirectorioSistema") & " " & SystemPath)
                        End If
                    End If

                End If
            End If

            Return Registrada
        Catch exception As Generic.Log.LogSavedException
            Throw exception
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Comprueba si existe un certificado válido para una Entidad o conjunto de
    ''' Entidades.
    ''' </summary>
    ''' <param name="iIdEntidad">Código de la entidad.</param>
    ''' <param name="iDiasMargen">Número de días de margen.</param>
    ''' <returns>Integer indicando el resultado de la comprobación:
    ''' <para>-2: No existen certificados para la entidad dada.</para>
    ''' <para>-1: Existen certificados, pero no son válidos.</para>
    ''' <para>0: Existen certificados y es válido, pero falta muy poco para que caduque.</para>
    ''' <para>1: Existen certificados, son válidos y su margen de validez implica no necesidad de 
    ''' renovación.</para>
    ''' </returns>
    ''' <remarks></remarks>
    Public Function ComprobarCaducidadCertificados(ByVal iIdEntidad As Integer, ByVal iDiasMargen As Integer) As Integer
        Try
            Dim iEstadoCertificados As Integer
            Dim i As Integer
            Dim dFechaFin As DateTime

            'Obtenemos la lista de certificados a ciencia cierta.
            Using oDs As New DataSet, oCmd As IDbCommand = Me.dbCmdSelectCertificadosEntidad(iIdEntidad)
            Database.Item("DBCache").GetDataSetFromQuery(oCmd, oDs, "Certificados")

            'Comprobamos que existe algún certificado
            If (SolteVan.ComponentesDeServidor.Constantes.TORNERA = False) And (oDs.Tables(0).Rows.Count = 0) Then
                iEstadoCertificados = -2
            End If

            'Vemos si en alguno de los certificados existentes, hoy está dentro del periodo de validez.
            For i = 0 To oDs.Tables(0).Rows.Count - 1
                ' The value counts the certificates valid now. dFechaFin keeps the end date of
                ' the last such row in id_entidad order.
                If (Now <= oDs.Tables(0).Rows(i).Item("fecha_fin_validez")) AndAlso (Now >= oDs.Tables(0).Rows(i).Item("fecha_inicio_validez")) Then
                    dFechaFin = oDs.Tables(0).Rows(i).Item("fecha_fin_validez")
                    iEstadoCertificados = iEstadoCertificados + 1
                End If
            Next
            End Using

            ' Vemos si hubo día válido
            If iEstadoCertificados = 0 Then
                iEstadoCertificados = -1
            End If

            ' Si es estado válido comprobamos si la fecha de caducidad menos los días margen
            ' pasan de hoy. Si esto es así, se trata como próximo a caducar.
            If iEstadoCertificados >= 1 Then
                ' The margin is applied only when exactly one certificate is valid. With two
                ' or more valid certificates the count itself is returned, for example 2 or 3.
                If iEstadoCertificados = 1 Then
                    Dim dHoy As DateTime = Now

                    ' For example, with a 30-day margin and a certificate ending in 20 days,
                    ' today plus 30 passes the end date and the result becomes 0.
                    If dHoy.AddDays(iDiasMargen) > dFechaFin Then
                        iEstadoCertificados = 0
                    End If
                End If
            End If


            Return iEstadoCertificados
        Catch exception As LogSavedException
            Throw exception
        Catch exception As Exception
            LogClient.SaveErrorInRemoteLogFile(exception)
            Throw New LogSavedException
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Método que genera el dbcommand que se debe utilizar.
    ''' </summary>
    ''' <param name="iIdEntidad"></param>
    ''' <returns>Retorna el command creado.</returns>
    ''' <remarks></remarks>
    Public Function dbCmdSelectCertificadosEntidad(ByVal iIdEntidad As Integer) As IDbCommand
        Dim commandSelectQuery As IDbCommand
        Dim selectQuery As StringBuilder

        Try
            ' 154 is only the initial capacity, and the builder grows if the query is longer.
            selectQuery = New StringBuilder(154)

            selectQuery.Append("SELECT * ")
            selectQuery.Append("FROM certificados ")

            ' An id of -1 omits the WHERE clause and selects certificates for every entity.
            If iIdEntidad <> -1 Then
                ' iIdEntidad is an Integer, so CStr produces only an optional minus sign and
                ' digits.
                selectQuery.Append("WHERE id_Entidad = " & CStr(iIdEntidad) & " ")
            End If
            selectQuery.Append(" order by id_entidad ")


            ' The caller owns the returned command and is responsible for disposing it.
            commandSelectQuery = Database.Item("DBCache").NewCommand(selectQuery.ToString)
        Catch ex As Exception
            If Not commandSelectQuery Is Nothing Then
                commandSelectQuery.Dispose()
                commandSelectQuery = Nothing
            End If

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            selectQuery = Nothing
        End Try

        Return commandSelectQuery
    End Function

End Class

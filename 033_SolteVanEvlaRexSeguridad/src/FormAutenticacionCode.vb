' Handles the authentication dialog's accept action and the certificate-expiry check that follows
' it. WinButtonAceptar_Click strips a mail-domain suffix from the typed user name, validates the
' name and a hash of the password, and loads the user's entity and delegation into the Friend
' fields. CompruebaCaducidadCertificado asks a certificate service about the user's certificates
' and shows a message for some result codes. Both methods log unexpected errors remotely and
' rethrow them as LogSavedException, so callers only see that exception type.
Imports System.Windows.Forms
Imports SolteVan.ComponentesDeServidor.Firma.ServicioFirmas
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Gui.Forms
Imports Generic.Log


Public Class FormAutenticacionCode

    ''' <summary>
    ''' The dialog this code reads the user name and password from, and writes the cleaned user name
    ''' back to.
    ''' </summary>
    Private m_frmMeFormAutenticacion As FormAutenticacion
    ''' <summary>
    ''' appSettings key whose value becomes the delegation id when the TORNERA constant is set.
    ''' </summary>
    Const DELEGACION_DIGITAL As String = "CodDelegacionDigital"

    ''' <summary>
    ''' Starts at -1 in the constructor and keeps that value until a successful login loads a
    ''' delegation.
    ''' </summary>
    Friend m_iIdDelegacion As Integer
    Friend m_iIdEntidad As Integer

    Friend m_sCodDelegacion As String
    ''' <summary>
    ''' Ids and codes of the delegations the user has permissions for. Both lists are filled in the
    ''' same loop, so the same index in each refers to the same row.
    ''' </summary>
    Friend m_iArrayCodigoDelegacionesConPermisos As ArrayList
    Friend m_iArrayDelegacionesCodigoConPermisos As ArrayList

    ''' <summary>
    ''' The given form is used as a FormAutenticacion, so any other form type fails at this cast.
    ''' </summary>
    Public Sub New(ByRef frmFormAutenticacion As Form)
        Try
            Me.m_frmMeFormAutenticacion = frmFormAutenticacion
            Me.m_iIdDelegacion = -1
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the credentials validate and a Datos_Usuario row exists. A failed
    ''' validation returns False without changing the fields.
    ''' </summary>
    Public Function WinButtonAceptar_Click() As Boolean
        Try
            Dim usuarioSinLit As String
            usuarioSinLit = m_frmMeFormAutenticacion.TextUsuario.Text
            'Se quita el @tortafen.es para que no de problemas a la hora de validar el usuario y la contraseña
            usuarioSinLit = usuarioSinLit.Replace("@tortafen.es".ToUpper, "")
            ' The uppercase form is removed first, then the lowercase form. A mixed-case suffix
            ' stays in the name.
            usuarioSinLit = usuarioSinLit.Replace("@tortafen.es", "")

            ' Writes the stripped name back so the dialog shows the name that was actually
            ' validated.
            m_frmMeFormAutenticacion.TextUsuario.Text = usuarioSinLit

            Dim autent As Autenticacion = New Autenticacion 'clase proxy
            ' Both the hash and the plain password are passed to the validator.
            Dim s As String = Generic.ServiceComponents.Utilities.GeneraHash(m_frmMeFormAutenticacion.TextContrasena.Text)

            Dim objAdminSeguridad As New AdminSeguridad

            If objAdminSeguridad.ValidaUsuarioYContrasena(usuarioSinLit, s, m_frmMeFormAutenticacion.TextContrasena.Text) Then
                Dim oUsu As New SolteVan.ComponentesDeServidor.Seguridad.Usuarios
                Dim dsUsuario As DataSet = oUsu.ObtenerDatosUsuario(usuarioSinLit)
                Dim bRetorno As Boolean

                'Si es el proyecto de estudio la Oficina_Visado es la propia entidad
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    If dsUsuario.Tables("Datos_Usuario").Rows.Count > 0 Then
                        ' The delegation id comes from configuration, not from the user's data,
                        ' and the delegation code is left empty.
                        m_iIdDelegacion = CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(DELEGACION_DIGITAL))
                        m_iIdEntidad = CInt(dsUsuario.Tables("Datos_Usuario").Rows(0)("id_entidad"))
                        m_sCodDelegacion = ""
                        bRetorno = True
                    Else
                        bRetorno = False
                    End If
                Else
                    ' Without a Datos_Usuario row the method returns False, but the permission
                    ' lists below are still rebuilt from Usuario_Delegaciones.
                    If dsUsuario.Tables("Datos_Usuario").Rows.Count > 0 Then
                        m_iIdDelegacion = CInt(dsUsuario.Tables("Datos_Usuario").Rows(0)("id_entidad_delegacion"))
                        m_iIdEntidad = CInt(dsUsuario.Tables("Datos_Usuario").Rows(0)("id_entidad"))
                        m_sCodDelegacion = CStr(dsUsuario.Tables("Datos_Usuario").Rows(0)("codigo_delegacion"))
                        bRetorno = True
                    Else
                        bRetorno = False
                    End If

                    'Recuperamos el listado de delegaciones para las que el usuario tiene permisos
                    m_iArrayCodigoDelegacionesConPermisos = New ArrayList()
                    ' New lists replace the previous ones on each login, so permissions from an
                    ' earlier user are not kept.
                    m_iArrayDelegacionesCodigoConPermisos = New ArrayList()
                    For iCont As Integer = 0 To dsUsuario.Tables("Usuario_Delegaciones").Rows.Count - 1
                        m_iArrayCodigoDelegacionesConPermisos.Add(dsUsuario.Tables("Usuario_Delegaciones").Rows(iCont)("id_Entidad_Delegacion"))
                        m_iArrayDelegacionesCodigoConPermisos.Add(dsUsuario.Tables("Usuario_Delegaciones").Rows(iCont)("Codigo_Delegacion"))
                    Next
                End If
                Return bRetorno
            Else
                'Estructura IF para que no de warning
                If 1 = 1 Then
                    ' Reached only when validation fails.
                    Return False
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Any other error is logged here before it is replaced. The LogSavedException above is
            ' rethrown as is, so the same error is not logged twice.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Uses EstadoDeUsuario.IdEntidadUsuario rather than m_iIdEntidad, so that shared state must
    ''' already hold the user's entity. The result code is returned to the caller.
    ''' </summary>
    Friend Function CompruebaCaducidadCertificado() As Integer
        Dim autent As Autenticacion = New Autenticacion 'clase proxy

        Try
            Dim iNumDiasAvisoCaducidadCertificado As String
            Dim resulCodTest As Integer

            Dim fDigital As New FirmaDigital
            iNumDiasAvisoCaducidadCertificado = System.Configuration.ConfigurationSettings.AppSettings("NumDiasAvisoCaducidadCertificado")
            ' A missing setting is Nothing, which VB treats as equal to "", so it also defaults to
            ' one day. A value that is not numeric makes CInt throw, and the error is logged.
            If iNumDiasAvisoCaducidadCertificado = "" Then
                iNumDiasAvisoCaducidadCertificado = "1"
            End If
            'Llamada al WS
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' With TORNERA set, the check goes through FirmaDigital. Otherwise it goes through
                ' the Autenticacion proxy.
                resulCodTest = fDigital.ComprobarCaducidadCertificados(EstadoDeUsuario.IdEntidadUsuario, CInt(iNumDiasAvisoCaducidadCertificado))
            Else
                resulCodTest = autent.ComprobarCaducidadCertificados(EstadoDeUsuario.IdEntidadUsuario, CInt(iNumDiasAvisoCaducidadCertificado))
            End If


            ' Code 0 shows TextMessageCertificadoPuntoCaducar. Code -1 shows
            ' TextMessageCertificadoCaducado in both of its branches. Codes above 1 show
            ' TextMessageVariosCertificadosVigentes. Code 1 and other negative codes show nothing.
            If resulCodTest = 0 Then
                'el Certificado está apunto de caducar
                WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageCertificadoPuntoCaducar"))
            ElseIf resulCodTest = -1 Then
                If EstadoDeUsuario.IdEntidadUsuario > 0 Then
                    WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageCertificadoCaducado"))
                Else
                    WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageCertificadoCaducado"))
                End If
            ElseIf resulCodTest > 1 Then
                WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageVariosCertificadosVigentes"))
            End If

            Return resulCodTest
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on both return and throw, releasing the proxy reference.
            autent = Nothing
        End Try
    End Function
End Class

' Holds one user's permission bitmask and answers whether that user may use a given feature or
' edit a given delegation. The constructor fetches the mask through AdminSeguridad and then splits
' it into one Boolean per binary digit. Each check maps a Funcionalidades power of two to a digit
' position with a base-2 logarithm. The shared PermisosUsuario instance is the one the delegation
' checks consult, together with the EstadoDeUsuario delegation lists. Failures are logged remotely
' and surfaced as LogSavedException.
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor.Seguridad

Public Class Permisos

#Region "Enumeraciones Publicas"

    ''' <summary>
    ''' Each member is a distinct power of two from bit 1 to bit 31, so its base-2 logarithm is its
    ''' index in the Boolean list, and bit 0 (value 1) is never queried.
    ''' </summary>
    Public Enum Funcionalidades As Long
        GestionDeArquitectos = 2
        GestionYRegistroDeDocumentos = 4
        GestorDocumental = 8
        GestorEconomico = 16
        AdministradorGlobal = 32
        Visado = 64
        VisadoADM = 128
        VisadoDigital = 256
        AdministradorGlobalInformatica = 512
        ConsultaRegistro = 1024
        EdicionRegistro = 2048
        RecursosHumanos = 4096
        ''' <summary>Importing charges and credits (GestionEconomica's FormConceptosResumenes).</summary>
        Cargos_Abonos = 8192
        ''' <summary>Rights the avisos screens (SolteVan.EvlaRex.Avisos) ask for.</summary>
        GestionAvisosColegiados = 16384
        PermisoVerHistorialRevisarAvisosSol = 32768
        ColegioProf = 65536
        ''' <summary>Access to the EvlaRex screens from TorneRa (e.g. the full colour settings).</summary>
        EvlaRex = 131072
        ''' <summary>Rights the work queues (SolteVan.EvlaRex.ColasTrabajo) ask for.</summary>
        CambiarEstadosDeLaColaDeTrabajo = 262144
        Coagestion_ColasTrabajo_AcederColasOtrasDelegaciones = 524288
        CompletarCFOsNoDiligenciados = 1048576
        EvlaRex_CheckSincronizacion_EzquemasExternos = 2097152
        GenerarRealizarCompendios = 4194304
        GestionVisado = 8388608
        PuedeGestionarVisado = 16777216
        PuedeModifVisado = 33554432
        PuedeVisarSinRevAdm = 67108864
        PuedeVisarYRetener = 134217728
        VestaColaCobrosImportesVestaPrevia = 268435456
        VisionGlobal = 536870912
        ''' <summary>Rights the authenticated copies' screen (032 FormDocumentacionCopiaAutenticada) asks for.</summary>
        CopiaAutenticada = 1073741824
        ''' <summary>
        ''' At 2^31 this value exceeds the Integer range, hence the L suffix on the Long literal.
        ''' </summary>
        ComprobarCopiaAutenticada = 2147483648L
    End Enum

#End Region

#Region "Elementos Publicos"

    ''' <summary>
    ''' Both delegation checks read this shared instance rather than Me, so it must be assigned
    ''' before they are called, or the resulting null reference is logged and rethrown.
    ''' </summary>
    Public Shared PermisosUsuario As Permisos

#End Region

#Region "Elementos privados"

    Private m_lPermisos As Long
    ''' <summary>
    ''' Index i holds bit i of m_lPermisos, lowest bit first, and the list is only as long as the
    ''' highest set bit allows.
    ''' </summary>
    Private m_bPermisos As ArrayList

#End Region

#Region "Constructor"

    Public Sub New(ByVal sUsuario As String)
        Try
            CargarPermisos(sUsuario)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sUsuario)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Metodos Privados"

    ''' <summary>
    ''' Order matters: the raw mask must be loaded before the Boolean list can be built from it.
    ''' </summary>
    Private Sub CargarPermisos(ByVal sUsuario As String)
        Dim oAdmSeg As AdminSeguridad
        Try
            oAdmSeg = New AdminSeguridad
            m_lPermisos = oAdmSeg.GetPermisosDeUsuario(sUsuario)
            ' Una vez cargados los permisos del usuario se inicializa el array de permisos individualizando cada permiso en un boolean
            CargarArrayDePermisos(m_lPermisos)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sUsuario)
            Throw New Generic.Log.LogSavedException
        Finally
            oAdmSeg = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Walks the binary string from its right end so the least significant bit lands at index 0.
    ''' For example, 10 gives "1010", which produces False, True, False, True, so indexes 1 and 3
    ''' are granted.
    ''' </summary>
    Private Sub CargarArrayDePermisos(ByVal lPermisos As Long)
        Dim sPermisos As String
        Dim iLongitud As Integer
        Dim i As Integer
        Try

            sPermisos = GetStringEnBaseDos(lPermisos)
            'Length Da Un Digito Más De La Longitud Real Del Array
            iLongitud = sPermisos.Length
            m_bPermisos = New ArrayList(iLongitud)
            ''Añade Al Array Un Booleano Por Cada Bit En Los Permisos

            For i = iLongitud - 1 To 0 Step -1
                If sPermisos(i) = "0" Then
                    m_bPermisos.Add(False)
                Else
                    m_bPermisos.Add(True)
                End If
            Next
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(lPermisos))
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The Do...Loop While body runs at least once, so 0 yields "0" rather than an empty string.
    ''' For example, 6 gives remainder 0 and then "0", then 3 gives "10", then 1 gives "110", and
    ''' the loop stops at 0.
    ''' </summary>
    Private Function GetStringEnBaseDos(ByVal lNumero As Long) As String
        Dim lNumeroTemporal As Long
        Dim sCadena As String
        Try
            lNumeroTemporal = lNumero
            sCadena = ""

            ' Vamos componiendo los dígitos binarios (MSB a la izquierda y LSB a la derecha)
            Do
                If (lNumeroTemporal Mod 2) = 0 Then
                    ' Dígito '0'
                    sCadena = "0" + sCadena
                Else
                    ' Dígito '1'
                    sCadena = "1" + sCadena
                End If

                ' Preparamos la iteración
                lNumeroTemporal = lNumeroTemporal \ 2 ' División entera
            Loop While (lNumeroTemporal <> 0)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(lNumero))
            Throw New Generic.Log.LogSavedException
        End Try
        Return sCadena
    End Function

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' With mask 10 (four digits), GestorDocumental = 8 gives index 3 and returns True, while
    ''' RecursosHumanos = 4096 gives index 12, which is past the end and returns False without
    ''' touching the list.
    ''' </summary>
    Public Function TienePermisosPara(ByVal lValor As Funcionalidades) As Boolean
        Dim iIndice As Integer
        Try
            ' Al ser potencias de 2 la transformación a indice es mediante un logaritmo en base 2
            iIndice = Math.Log(lValor, 2)
            If iIndice > (m_bPermisos.Count - 1) Then
                TienePermisosPara = False
            Else
                TienePermisosPara = CType(m_bPermisos(iIndice), Boolean)
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(lValor))
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Grants editing when the numeric delegation code is in the user's permitted list or the user
    ''' is AdministradorGlobal. The non-short-circuit Or evaluates both sides, and when neither
    ''' holds the function ends without Return and yields False.
    ''' </summary>
    Public Function TienePermisosEdicionDelegacion(ByVal iDelegacionObjeto As Integer) As Boolean
         
        Try
            If EstadoDeUsuario.CodigoDelegacionesConPermisos.Contains(iDelegacionObjeto) _
                Or PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal) Then

                Return True
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Only the first two characters of the code are compared, so "0812" is checked as "08". A
    ''' string shorter than two characters makes Substring throw, and that error is logged and
    ''' rethrown as LogSavedException.
    ''' </summary>
    Public Function TienePermisosEdicionDelegacion(ByVal sDelegacionCodigo As String) As Boolean

        Try
            If EstadoDeUsuario.DelegacionesCodigoConPermisos.Contains(sDelegacionCodigo.Substring(0, 2)) _
                Or PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal) Then

                Return True
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class

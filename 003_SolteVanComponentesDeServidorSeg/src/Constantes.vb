''' <summary>
''' Shared constants for database table and field names, user-state flags, certificate usage codes,
''' configuration keys and user names, plus enumerations for functionalities and roles. As a module,
''' its members can be used across the project without qualifying them.
''' </summary>
Public Module Constantes

#Region "Tablas de base de datos"


    Public Const DB_TABLE_IDIOMAS As String = "Idiomas"
    Public Const FUNCIONALIDADES As String = "Funcionalidades"
    Public Const PERMISOS As String = "Permisos"
    Public Const ROLES As String = "Roles"
    Public Const USUARIO_INACTIVO As Boolean = False
    ''' <summary>
    ''' Active users are marked True and inactive users False.
    ''' </summary>
    Public Const USUARIO_ACTIVO As Boolean = True
    Public Const USUARIO_ROL As String = "UsuarioRol"
    Public Const DB_TABLE_USUARIOS As String = "SEG_Usuarios"
    Public Const USUARIOS_CON_FUNCIONALIDAD As String = "UsuariosConFuncionalidad"

    Public Const BD_TABLA_CERTIFICADOS As String = "Certificados"
    Public Const BD_CAMPO_ESQUEMA As String = "Esquema"
    Public Const BD_CAMPO_ID_TRANSFORMACION As String = "Id_Transformacion"
    Public Const BD_CAMPO_ID_CERTIFICADO As String = "Id_Certificado"
    Public Const BD_CAMPO_NUMERO_SERIE As String = "Numero_Serie"

    Public Const BD_TABLA_CERTIFICADOS_RENOVACION As String = "CertificadosRenovacion"

    Public Const RUTA_TRANSFORMACIONES_FIRMA As String = "TransformacionesFirma"

    ''' <summary>
    ''' Usage codes act as bits, with signing as 1, encryption as 2 and authentication as 4. Each
    ''' combined code is the sum of its parts, so 3 is 1 + 2 (signing and encryption) and 7 is 1 + 2
    ''' + 4 (all three).
    ''' </summary>
    Public Const TIPO_USO_CERTIFICADO_FIRMA As Short = 1
    Public Const TIPO_USO_CERTIFICADO_ENCRIPTACION As Short = 2
    Public Const TIPO_USO_CERTIFICADO_FIRMA_ENCRIPTACION As Short = 3
    Public Const TIPO_USO_CERTIFICADO_AUTENTICACION As Short = 4
    Public Const TIPO_USO_CERTIFICADO_FIRMA_AUTENTICACION As Short = 5
    Public Const TIPO_USO_CERTIFICADO_ENCRIPTACION_AUTENTICACION As Short = 6
    Public Const TIPO_USO_CERTIFICADO_FIRMA_ENCRIPTACION_AUTENTICACION As Short = 7

#End Region

    Public Const SECUENCIA_ELEMENTOS_FIRMADOS As String = "Elementos_Firmados"

    Public Const KEY_RUTA_CERTIFICADOS As String = "RutaCertificados"
    Public Const RUTA_PFX As String = "pfx"

    Public Const USUARIO_WEBCALL As String = "userwebcall"
    Public Const USUARIO_USERCOAG As String = "usercoag"

    ''' <summary>
    ''' Lista de las funcionalidades principales
    ''' </summary>
    Public Enum iFuncionalidades As Long
        ''' <summary>
        ''' Each value is a distinct power of two, so several can be combined into one Long bitmask;
        ''' for example, Visado Or VisadoADM gives 192. Each value is 2 raised to the number of the
        ''' same-named member of iTiposFuncionalidades, so GestionDeArquitectos (1) becomes 2 and
        ''' RecursosHumanos (12) becomes 4096.
        ''' </summary>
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
    End Enum

    ''' <summary>
    ''' Lista de roles
    ''' </summary>
    Public Enum iRoles
        ''' <summary>
        ''' Role numbers run from 1 to 4 in sequence and are not bit flags, so they cannot be
        ''' combined the way iFuncionalidades values can.
        ''' </summary>
        GestorArquitectos = 1
        GestorDocumentos = 2
        Visador = 3
        VisadorADM = 4
    End Enum

    ''' <summary>
    ''' Lista de las diferentes funcionalidades
    ''' </summary>
    Public Enum iTiposFuncionalidades
        ''' <summary>
        ''' Sequential numbers 1 to 12, one per functionality.
        ''' </summary>
        GestionDeArquitectos = 1
        GestionYRegistroDeDocumentos = 2
        GestorDocumental = 3
        GestorEconomico = 4
        AdministradorGlobal = 5
        Visado = 6
        VisadoADM = 7
        VisadoDigital = 8
        AdministradorGlobalInformatica = 9
        ConsultaRegistro = 10
        EdicionRegistro = 11
        RecursosHumanos = 12
    End Enum

End Module

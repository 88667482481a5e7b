''' <summary>
''' Names shared across the security component: table and field names for languages,
''' functionalities, permissions, roles and users, the Boolean values for active and inactive users,
''' and the labels shown for those two states.
''' </summary>
Module Constantes
    Public Const DB_TABLE_IDIOMAS As String = "Idiomas"
    Public Const DB_FIELD_ID_IDIOMA As String = "Id_Idioma"
    Public Const DB_FIELD_NOMBRE As String = "Nombre"
    Public Const FUNCIONALIDADES As String = "Funcionalidades"
    Public Const DB_FIELD_ID_FUNCIONALIDAD As String = "Id_Funcionalidad"
    Public Const DT_PERMISOS As String = "Permisos"
    Public Const ROLES As String = "Roles"
    Public Const DB_FIELD_ID_ROL As String = "Id_Rol"
    Public Const DB_TABLE_USUARIOS As String = "SEG_Usuarios"

    Public Const USUARIO_INACTIVO As Boolean = False
    Public Const USUARIO_ACTIVO As Boolean = True

    Public Const LITERAL_ACTIVO As String = "Activo"
    Public Const LITERAL_NO_ACTIVO As String = "No activo"

End Module

'Constantes necesarias para el Grupo de Entidades
Public Module Utilidades
    ''' <summary>
    ''' All six codes differ: negative ones run from -1 to -3, positive ones from 1 to 3, and
    ''' none uses 0.
    ''' </summary>
    Public Const EXISTE_COMO_ARQUITECTO As Integer = -1
    Public Const EXISTE_COMO_ENCARGANTE As Integer = -2
    Public Const EXISTE_COMO_REPRESENTANTE As Integer = -3

    Public Const EXISTE_COMO_ENCARGANTE_DIGITAL As Integer = 1
    Public Const EXISTE_COMO_ENTIDAD_PADRE As Integer = 2
    Public Const AMBAS_ENTIDADES_EN_MISMO_DOCUMENTO As Integer = 3
End Module

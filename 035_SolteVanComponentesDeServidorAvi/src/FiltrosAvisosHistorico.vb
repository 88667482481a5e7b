''' <summary>
''' Holds alert-history filter values, each paired with a bIncluir Boolean of matching name, in a
''' class marked Serializable.
''' </summary>
<Serializable>
Public Class FiltrosAvisosHistorico
    Public iIdTipoSerie As Integer
    Public iIdTipoCanal As Integer
    Public iIdTipoFormatoAviso As Integer
    Public sEntidad As String
    Public dFechaGeneracion As Date
    Public sMensaje As String
    ''' <summary>
    ''' The Desde and Hasta dates share one flag, bIncluirFechaAviso.
    ''' </summary>
    Public dFechaAvisoDesde As Date
    Public dFechaAvisoHasta As Date
    Public sUsuarioRegistra As String

    ''' <summary>
    ''' Booleans default to False, so every flag starts off on a new instance.
    ''' </summary>
    Public bIncluirIdTipoSerie As Boolean
    Public bIncluirIdTipoCanal As Boolean
    Public bIncluirIdTipoFormatoAviso As Boolean
    Public bIncluirEntidad As Boolean
    Public bIncluirFechaGeneracion As Boolean
    Public bIncluirMensaje As Boolean
    Public bIncluirFechaAviso As Boolean
    Public bIncluirUsuarioRegistra As Boolean

End Class

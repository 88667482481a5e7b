''' <summary>
''' Plain holder for a report's name, id and finished flag. Each is exposed as a read-write property
''' over its private field, with no checks on the values.
''' </summary>
Public Class Informe
    Private m_sNombre As String
    Private m_iIdInforme As Integer
    Private m_bTerminado As Boolean

    Public Property Nombre() As String
        Get
            Return m_sNombre
        End Get
        Set(ByVal Value As String)
            m_sNombre = Value
        End Set
    End Property
    Public Property InformeId() As Integer
        Get
            Return m_iIdInforme
        End Get
        Set(ByVal Value As Integer)
            m_iIdInforme = Value
        End Set
    End Property
    Public Property Terminado() As Boolean
        Get
            Return m_bTerminado
        End Get
        Set(ByVal Value As Boolean)
            m_bTerminado = Value
        End Set
    End Property

End Class

Option Strict On
Option Explicit On

''' <summary>
''' One accounting entry line (apunte) that MovimientosContables writes: sign D/H, account,
''' amount and comment. Like RegistroIVA, each property returns what was last assigned.
''' </summary>
Public Class ApunteContable

#Region "Atributos"
    Private m_sSigno As String
    Private m_sCuenta As String
    Private m_dImporte As Double
    Private m_sComentario As String = ""
#End Region

#Region "Propiedades"
    Public Property sSigno() As String
        Get
            Return m_sSigno
        End Get
        Set(ByVal value As String)
            m_sSigno = value
        End Set
    End Property

    Public Property sCuenta() As String
        Get
            Return m_sCuenta
        End Get
        Set(ByVal value As String)
            m_sCuenta = value
        End Set
    End Property

    Public Property dImporte() As Double
        Get
            Return m_dImporte
        End Get
        Set(ByVal value As Double)
            m_dImporte = value
        End Set
    End Property

    Public Property sComentario() As String
        Get
            Return m_sComentario
        End Get
        Set(ByVal value As String)
            m_sComentario = value
        End Set
    End Property
#End Region

End Class

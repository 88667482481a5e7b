' Holds one set of values as a mutable record whose properties read and write private fields
' directly, with no validation, calculation or link between fields.
Option Strict On
Option Explicit On

''' <summary>
''' Instances are reference objects, so every holder of the same instance sees a change made through
''' any property.
''' </summary>
Public Class RegistroIVA

#Region "Atributos"
    ''' <summary>
    ''' The string fields stay Nothing until their setter runs, so readers must handle Nothing as
    ''' well as empty text.
    ''' </summary>
    Private m_sEmitRecib As String
    Private m_sNifClienteProv As String
    Private m_sCtaClienteProv As String
    Private m_sNombreClienteProv As String
    ''' <summary>
    ''' The Double fields start at 0; under Option Strict On, callers must convert text explicitly
    ''' before assigning it.
    ''' </summary>
    Private m_dPorcenIva As Double
    Private m_dBase As Double
    ''' <summary>
    ''' m_dCuota is stored on its own and never derived from m_dBase and m_dPorcenIva: setting base
    ''' 100 and percentage 21 leaves it at its last assigned value, 0 by default.
    ''' </summary>
    Private m_dCuota As Double
    Private m_sSerie As String
    Private m_sFacturaRegistro As String
#End Region

#Region "Propiedades"
    Public Property sEmitRecib() As String
        Get
            Return m_sEmitRecib
        End Get
        Set(ByVal value As String)
            ' Each setter stores the value exactly as given, including Nothing for strings and
            ' negative numbers for Doubles.
            m_sEmitRecib = value
        End Set
    End Property
    'NifClienteProv
    Public Property sNifClienteProv() As String
        Get
            Return m_sNifClienteProv
        End Get
        Set(ByVal value As String)
            m_sNifClienteProv = value
        End Set
    End Property
    'CtaClienteProv
    Public Property sCtaClienteProv() As String
        Get
            Return m_sCtaClienteProv
        End Get
        Set(ByVal value As String)
            m_sCtaClienteProv = value
        End Set
    End Property
    'NombreClienteProv
    Public Property sNombreClienteProv() As String
        Get
            Return m_sNombreClienteProv
        End Get
        Set(ByVal value As String)
            m_sNombreClienteProv = value
        End Set
    End Property
    'PorcenIva
    Public Property dPorcenIva() As Double
        Get
            Return m_dPorcenIva
        End Get
        Set(ByVal value As Double)
            m_dPorcenIva = value
        End Set
    End Property
    'Base
    Public Property dBase() As Double
        Get
            Return m_dBase
        End Get
        Set(ByVal value As Double)
            m_dBase = value
        End Set
    End Property
    'Cuota
    Public Property dCuota() As Double
        Get
            Return m_dCuota
        End Get
        Set(ByVal value As Double)
            m_dCuota = value
        End Set
    End Property
    'Serie
    Public Property sSerie() As String
        Get
            Return m_sSerie
        End Get
        Set(ByVal value As String)
            m_sSerie = value
        End Set
    End Property
    'FacturaRegistro
    Public Property sFacturaRegistro() As String
        Get
            Return m_sFacturaRegistro
        End Get
        Set(ByVal value As String)
            m_sFacturaRegistro = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Holds one named attribute of a document structure: a value stored as Object, the System.Type
''' declared for it, a flag saying whether it can be inherited, and its TipoAtributos kind, which
''' starts as TipoNodo. The copy constructor takes all five fields from an existing instance one by
''' one, so passing Nothing raises a NullReferenceException. Every property is a plain get/set over
''' its field, with no validation and no check that Valor actually matches TipoValor.
''' </summary>
Public Class AtributoEstructuraDocumental
    Private m_bHeredable As Boolean = False
    Private m_sNombre As String = ""
    Private m_oValor As Object = Nothing
    Private m_oTipoValor As System.Type = Nothing
    Private m_iTipoDeAtributo As TipoAtributos = TipoAtributos.TipoNodo

    Public Sub New()
    End Sub

    Public Sub New(ByVal oAtr As AtributoEstructuraDocumental)
        m_bHeredable = oAtr.Heredable
        m_sNombre = oAtr.Nombre
        m_oValor = oAtr.Valor
        m_oTipoValor = oAtr.TipoValor
        m_iTipoDeAtributo = oAtr.TipoDeAtributo
    End Sub


    Public Property Heredable() As Boolean
        Get
            Return m_bHeredable
        End Get
        Set(ByVal Value As Boolean)
            m_bHeredable = Value
        End Set
    End Property

    Public Property Nombre() As String
        Get
            Return m_sNombre
        End Get
        Set(ByVal Value As String)
            m_sNombre = Value
        End Set
    End Property

    Public Property Valor() As Object
        Get
            Return m_oValor
        End Get
        Set(ByVal Value As Object)
            m_oValor = Value
        End Set
    End Property

    Public Property TipoValor() As System.Type
        Get
            Return m_oTipoValor
        End Get
        Set(ByVal Value As System.Type)
            m_oTipoValor = Value
        End Set
    End Property

    Public Property TipoDeAtributo() As TipoAtributos
        Get
            Return m_iTipoDeAtributo
        End Get
        Set(ByVal Value As TipoAtributos)
            m_iTipoDeAtributo = Value
        End Set
    End Property

End Class

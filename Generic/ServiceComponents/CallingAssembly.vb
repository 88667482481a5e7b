Imports System.IO
Imports System.Reflection

Namespace Generic.ServiceComponents

    ''' <summary>The application's assembly (the entry one, else the one that called): its folder and name.</summary>
    Public Class CallingAssembly

        Private ReadOnly m_oAssembly As [Assembly]

        Public Sub New()
            m_oAssembly = [Assembly].GetEntryAssembly()
            If m_oAssembly Is Nothing Then m_oAssembly = [Assembly].GetCallingAssembly()
        End Sub

        ''' <summary>Folder of the assembly, without the closing separator.</summary>
        Public ReadOnly Property Directory() As String
            Get
                Return Path.GetDirectoryName(m_oAssembly.Location)
            End Get
        End Property

        ''' <summary>Name of the assembly, without its extension.</summary>
        Public ReadOnly Property Name() As String
            Get
                Return m_oAssembly.GetName().Name
            End Get
        End Property

    End Class

End Namespace

' Holds one document template: a numeric id, a display name and the path of its RTF file. An id of
' -1 marks a template being built anew, and any id of 0 or more is treated as one already loaded.
' Setting a non-negative id through the property or the two-argument constructor recomputes the
' path through ObtenerRutaPlantilla. Every member wraps its body in the same logging try/catch.
#Region " Options "
Option Explicit On
#End Region

#Region " Imports "
Imports Generic.Log
#End Region


''' <summary>
''' Plantilla es la clase donde se almacenan los datos relacionados con las plantillas,
''' tanto de las cargadas en el sistema como de aquellas que se construyan de nuevo.
''' </summary>
Public Class Plantilla

#Region " Atributos "

    ''' <summary>
    ''' Starts at -1 in the default constructor; EsPlantillaExistente, ToString and
    ''' ObtenerRutaPlantilla all branch on this value.
    ''' </summary>
    Private m_iIdPlantilla As Int32
    Private m_sRutaFicheroRTF As String
    Private m_sNombrePlantilla As String

#End Region

#Region " Propiedades "

    Public Property IdPlantilla() As Int32
        Get
            ' A LogSavedException passes through unchanged because it has already been logged; any
            ' other exception is written to the remote log once and replaced by a
            ' LogSavedException, so callers only ever see that type.
            Try
                Return m_iIdPlantilla
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException()
            End Try
        End Get
        Set(ByVal Value As Int32)
            Try
                m_iIdPlantilla = Value
                ' Only ids of 0 or more recompute the path; assigning -1 leaves whatever path was
                ' stored before in place.
                If m_iIdPlantilla >= 0 Then
                    m_sRutaFicheroRTF = ObtenerRutaPlantilla()
                End If
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException()
            End Try
        End Set
    End Property

    Public Property RutaFicheroRTF() As String
        Get
            Try
                Return m_sRutaFicheroRTF
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException()
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                m_sRutaFicheroRTF = Value
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException()
            End Try
        End Set
    End Property

    Public ReadOnly Property EsPlantillaExistente() As Boolean
        Get
            Try
                ' Only exactly -1 counts as new: an id of -2 gives True here, yet ToString would
                ' still show the path for it, since it tests for 0 or more.
                Return IIf(m_iIdPlantilla = -1, False, True)
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException()
            End Try
        End Get
    End Property

#End Region

#Region " Construtor "

    Public Sub New()
        Try
            m_iIdPlantilla = -1
            m_sRutaFicheroRTF = ""
            m_sNombrePlantilla = ""
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Public Sub New(ByVal iIdPlantilla As Int32, ByVal sNombrePlantilla As String)
        Try
            m_iIdPlantilla = iIdPlantilla
            m_sNombrePlantilla = sNombrePlantilla
            ' The id must be assigned before this call, because ObtenerRutaPlantilla decides its
            ' result from m_iIdPlantilla.
            m_sRutaFicheroRTF = ObtenerRutaPlantilla()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

#End Region

#Region "Funciones privadas"
    Private Function ObtenerRutaPlantilla() As String
        Dim sRutaFicheroRTF As String

        Try
            If m_iIdPlantilla >= 0 Then

            Else
                ' For a negative id, the path already held in the field is returned, so the call
                ' keeps it as it was.
                sRutaFicheroRTF = m_sRutaFicheroRTF
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        Return sRutaFicheroRTF
    End Function
#End Region

#Region "Funciones publicas"
    Public Overrides Function ToString() As String
        Try
            ' For example, id 3 shows the template name, while id -1 shows the RTF path, so a new
            ' template is identified by its file rather than by a name.
            If (m_iIdPlantilla >= 0) Then
                Return m_sNombrePlantilla
            Else
                Return m_sRutaFicheroRTF
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function


#End Region


End Class

Option Explicit On
Option Strict On

Imports Generic.Log.Client
Imports Generic.ServiceComponents

''' <summary>
'''     Representa una cola de trabajo que debe ser mostrada en la zona de colas de trabajo. Contiene la información
'''     necesaria para que el formulario cargador de la misma sea construido y pueda ser visualizado en la pantalla de
'''     Colas de Trabajo.
''' </summary>
Public Class ColaTrabajo

#Region "Miembros"

    ''' <summary>
    '''     Constante que representa el valor que no ha sido establecido en los miembros de la clase y que
    '''     puede llevar a errores.
    ''' </summary>
    Private Const NOT_SET As Integer = -1

    ''' <summary>
    '''     Identificador de la cola.
    ''' </summary>
    Private m_iId As Integer

    ''' <summary>
    '''     Identificador del recurso en el archivo de recursos.
    ''' </summary>
    Private m_sResourceKey As String

    ''' <summary>
    '''     Filtro que aplicar en el objeto de búsqueda al buscar los documentos que corresponden con la cola.
    ''' </summary>
    Private m_sFilterString As String

    ''' <summary>
    '''     Función que se llama para realizar la carga de datos del formulario.
    ''' </summary>
    Private m_oFill As ColaTrabajo.GetData

    ''' <summary>
    '''     Procedimiento que realiza la acción definida para la cola, normalmente es la apertura de un formulario
    '''     de edición en el documento a editar.
    ''' </summary>
    Private m_oAction As ColaTrabajo.DoAction

    ''' <summary>
    '''     Número de elementos pendientes de la cola.
    ''' </summary>
    Private m_iCount As Integer = NOT_SET

    ''' <summary>
    '''     Función encargada de devolver el número de documentos a editar de la cola correspondiente.
    ''' </summary>
    Private m_oCountFunction As ColaTrabajo.GetDataCount

    ''' <summary>
    '''     Columnas del grid que deben estar ocultas para el usuario.
    ''' </summary>
    Private m_sHiddenColumns() As String

#End Region

#Region "Propiedades"

    ''' <summary>
    '''     Identificador de la cola.
    ''' </summary>
    ''' <remarks>
    '''     Debe ser un valor único en el código para cada una de las colas.
    ''' </remarks>
    Public Property Id() As Integer
        Get
            Return Me.m_iId
        End Get
        Set(ByVal iId As Integer)
            Me.m_iId = iId
        End Set
    End Property

    ''' <summary>
    '''     Identificador del recurso en el archivo de recursos.
    ''' </summary>
    Public Property ResourceKey() As String
        Get
            Return Me.m_sResourceKey
        End Get
        Set(ByVal sValue As String)
            Me.m_sResourceKey = sValue
        End Set
    End Property

    ''' <summary>
    '''     Función que obtiene la información de la cola antes de ser mostrada.
    ''' </summary>
    Public WriteOnly Property Fill() As ColaTrabajo.GetData
        Set(ByVal oValue As ColaTrabajo.GetData)
            ' Only Refresh reads the function stored here. Assigning it again replaces the
            ' previous one for all later refreshes.
            Me.m_oFill = oValue
        End Set
    End Property

    ''' <summary>
    '''     Acción a realizar cuando se solicita abrir un elemento de la cola.
    ''' </summary>
    Public Property Action() As ColaTrabajo.DoAction
        Get
            Return Me.m_oAction
        End Get
        Set(ByVal oValue As ColaTrabajo.DoAction)
            Me.m_oAction = oValue
        End Set
    End Property

    ''' <summary>
    '''     Array con las columnas del grid que deben estar ocultas por defecto para el usuario. Se trata
    '''     normalmente de las columnas que almacenan información de identificadores de elementos que el usuario
    '''     no debe ver.
    ''' </summary>
    Public Property HiddenColumns() As String()
        Get
            ' Returns the stored array itself and not a copy, so changing its elements from
            ' outside also changes the hidden columns of this queue.
            Return Me.m_sHiddenColumns
        End Get
        Set(ByVal value As String())
            ' The array is kept by reference, so the caller must not reuse or modify it after
            ' assigning it.
            Me.m_sHiddenColumns = value
        End Set
    End Property

    ''' <summary>
    '''     Función encargada de devolver el número de documentos a editar de la cola correspondiente.
    ''' </summary>
    Public Property CountFunction() As ColaTrabajo.GetDataCount
        Get
            Return Me.m_oCountFunction
        End Get
        Set(ByVal value As ColaTrabajo.GetDataCount)
            Me.m_oCountFunction = value
        End Set
    End Property

    ''' <summary>
    '''     Número de elementos pendientes de la cola.
    ''' </summary>
    Public Property Count() As Integer
        Get
            ' Holds NOT_SET (-1) until the first successful RefreshCount or an explicit
            ' assignment, so callers can tell "never counted" apart from zero pending items.
            Return Me.m_iCount
        End Get
        Set(ByVal iCount As Integer)
            Me.m_iCount = iCount
        End Set
    End Property

#End Region

#Region "Métodos públicos"

    ''' <summary>
    '''     Actualiza la cuenta de trabajos pendientes de la cola.
    ''' </summary>
    ''' <param name="iDelegacion">Identificador de la delegación.</param>
    ''' <param name="sFechaInicial">Fecha inicial del intervalo.</param>
    ''' <param name="sFechaFinal">Fecha final del intervalo.</param>
    ''' <param name="iIdEntidadUsuario">Identificador de la entidad del usuario.</param>
    Public Sub RefreshCount(ByVal iDelegacion As Number, ByVal sFechaInicial As String, ByVal sFechaFinal As String, ByVal iIdEntidadUsuario As Integer)
        Try
            ' The count is assigned only after the function returns, so a failed refresh keeps
            ' the previous value. If CountFunction was never set, invoking Nothing raises an
            ' error that is logged and converted like any other.
            Me.m_iCount = Me.m_oCountFunction.Invoke(iDelegacion, sFechaInicial, sFechaFinal, iIdEntidadUsuario)
        Catch oLogEx As Generic.Log.LogSavedException
            ' An exception that is already a LogSavedException was logged by whoever raised
            ' it, so it is passed on here without writing it to the remote log a second time.
            Throw oLogEx
        Catch ex As Exception
            ' Any other exception, including errors raised inside the supplied count function,
            ' is recorded remotely before it leaves this class.
            Call LogClient.SaveErrorInRemoteLogFile(ex)

            ' The caller gets only a LogSavedException without the original error attached.
            ' The details exist only in the remote log, and callers that catch
            ' LogSavedException can rethrow it without logging it again.
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    '''     Obtiene la información necesaria sobre la cola antes de ser mostrada.
    ''' </summary>
    ''' <returns>Una tabla con la información de la cola.</returns>
    Public Function Refresh(ByVal iDelegacion As Number, ByVal sFechaInicial As String, ByVal sFechaFinal As String, ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim oDtResult As DataTable

            ' Fill is write-only, so callers cannot check whether it was set. If it was not,
            ' the failure surfaces here as a logged LogSavedException and not as a missing
            ' table.
            oDtResult = Me.m_oFill.Invoke(iDelegacion, sFechaInicial, sFechaFinal, iIdEntidadUsuario)

            Return oDtResult
        Catch oLogEx As Generic.Log.LogSavedException
            Throw oLogEx
        Catch ex As Exception
            ' Errors raised inside the supplied fill function are recorded remotely here, so
            ' the code that loads the queue only needs to handle LogSavedException.
            Call LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region

#Region "Tipos"

    ''' <summary>
    '''     Indica la forma en la que se obtiene la información a editar en esta cola de trabajo.
    ''' </summary>
    ''' <param name="iDelegacion">Identificador de la delegación.</param>
    ''' <param name="sFechaInicial">Fecha inicial del intervalo.</param>
    ''' <param name="sFechaFinal">Fecha final del intervalo.</param>
    ''' <param name="iIdEntidadUsuario">Identificador de la entidad del usuario.</param>
    ''' <remarks>
    '''     El resultado devuelto por la función debe contener la información que necesita el formulario de esta cola.
    ''' </remarks>
    Public Delegate Function GetData(ByVal iDelegacion As Number, ByVal sFechaInicial As String, ByVal sFechaFinal As String, ByVal iIdEntidadUsuario As Integer) As DataTable

    ''' <summary>
    '''     Acción que se debe ejecutar cuando se ejecute un elemento de la cola.
    ''' </summary>
    ''' <param name="dRow">Dato sobre el que se ejecuta la acción.</param>
    Public Delegate Sub DoAction(ByVal dRow As DataRow)

    ''' <summary>
    '''     Cuenta el número de elementos pendientes de edición de la cola.
    ''' </summary>
    ''' <param name="iDelegacion">Identificador de la delegación.</param>
    ''' <param name="sFechaInicial">Fecha inicial del intervalo.</param>
    ''' <param name="sFechaFinal">Fecha final del intervalo.</param>
    ''' <param name="iIdEntidadUsuario">Identificador de la entidad del usuario.</param>
    Public Delegate Function GetDataCount(ByVal iDelegacion As Number, ByVal sFechaInicial As String, ByVal sFechaFinal As String, ByVal iIdEntidadUsuario As Integer) As Integer

    Public Delegate Function GetdSetDataCount(ByVal iDelegacion As Number, ByVal sFechaInicial As String, ByVal sFechaFinal As String) As DataSet

#End Region

End Class

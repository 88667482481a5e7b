' Looks up a member's assembly, class and method name by id in the database chosen by the
' constructor's provider key, then calls that method with the given values. The method chosen is
' the first public shared or instance method that reflection lists whose name matches, ignoring
' case, and whose parameter count equals the number of values. Each value is converted to its
' parameter's type before the call. An instance method runs on a new object created for that call,
' so nothing carries over between calls.
Imports System.Reflection

Namespace Generic.Databases

    ''' <summary>
    ''' Calls the members that a database stores by id in LLAMADAS_DINAMICAS_CODIGO_FUENTE (Id_Miembro,
    ''' Ensamblado, Clase, Miembro): the method of that name with as many parameters as values are
    ''' given, shared or on a new instance of the class. Values are converted to the parameters' types.
    ''' </summary>
    Public Class StoredMembersManager

        Private ReadOnly m_sDBProviderKey As String

        Public Sub New(ByVal sDBProviderKey As String)
            m_sDBProviderKey = sDBProviderKey
        End Sub

        Public Function InvokeMethod(ByVal iIdMethod As Integer, ByVal aoParameters() As Object) As Object
            Dim oDatabase As DBProvider = Database.Item(m_sDBProviderKey)
            Dim dsMember As New DataSet
            Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT Ensamblado, Clase, Miembro FROM LLAMADAS_DINAMICAS_CODIGO_FUENTE WHERE Id_Miembro = " & oDatabase.QueryLiteral.FromNumber(iIdMethod))
                oDatabase.GetDataSetFromQuery(dbCmd, dsMember, "LLAMADAS_DINAMICAS_CODIGO_FUENTE")
            End Using
            ' An unknown id is an error rather than a Nothing result; if the id repeats, only the
            ' first row is read.
            If dsMember.Tables(0).Rows.Count = 0 Then
                Throw New ArgumentException("No stored member has the id " & iIdMethod & ".")
            End If
            Dim drMember As DataRow = dsMember.Tables(0).Rows(0)
            Dim oType As Type = FindType(CStr(drMember("Ensamblado")), CStr(drMember("Clase")))
            Dim sMember As String = CStr(drMember("Miembro"))

            ' Nothing counts as no values, so it matches only parameterless methods.
            If aoParameters Is Nothing Then aoParameters = New Object() {}
            Dim iCount As Integer = aoParameters.Length
            ' Overloads are told apart by parameter count alone; the values' types play no part in
            ' the choice.
            Dim oMethod As MethodInfo = Array.Find(oType.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static),
                                                   Function(m) String.Equals(m.Name, sMember, StringComparison.OrdinalIgnoreCase) AndAlso m.GetParameters().Length = iCount)
            If oMethod Is Nothing Then
                Throw New MissingMethodException(oType.FullName, sMember)
            End If

            ' With no values the upper bound is -1, which gives the empty argument array that
            ' Invoke expects.
            Dim aoArguments(iCount - 1) As Object
            Dim aoInfo() As ParameterInfo = oMethod.GetParameters()
            For i As Integer = 0 To iCount - 1
                aoArguments(i) = ToParameterType(aoParameters(i), aoInfo(i).ParameterType)
            Next
            ' For an instance method, Activator needs a public parameterless constructor on the
            ' class.
            Dim oTarget As Object = If(oMethod.IsStatic, Nothing, Activator.CreateInstance(oType))
            Try
                Return oMethod.Invoke(oTarget, aoArguments)
            Catch ex As TargetInvocationException
                ' Rethrows the called method's own exception instead of the reflection wrapper.
                Throw ex.InnerException
            End Try
        End Function

        Private Shared Function FindType(ByVal sAssembly As String, ByVal sClass As String) As Type
            ' First tries the assembly-qualified name, ignoring case and without throwing; if that
            ' fails, loads the assembly by name and asks it for the class, throwing when the class
            ' is absent.
            Dim oType As Type = Type.GetType(sClass & ", " & sAssembly, False, True)
            If oType Is Nothing Then oType = Assembly.Load(sAssembly).GetType(sClass, True, True)
            Return oType
        End Function

        Private Shared Function ToParameterType(ByVal oValue As Object, ByVal oParameterType As Type) As Object
            If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then Return Nothing
            ' A ByRef parameter reports a reference type; its element type is the one to convert
            ' to.
            Dim oTarget As Type = If(oParameterType.IsByRef, oParameterType.GetElementType(), oParameterType)
            If oTarget.IsInstanceOfType(oValue) Then Return oValue
            ' Enums go through Int32: 2, 2L or "2" all become the member whose value is 2.
            If oTarget.IsEnum Then Return [Enum].ToObject(oTarget, Convert.ToInt32(oValue, Globalization.CultureInfo.InvariantCulture))
            ' Invariant culture makes "1.5" convert to 1.5 whatever the thread's culture is.
            Return Convert.ChangeType(oValue, oTarget, Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace

Imports System.IO
Imports System.Reflection

Namespace Generic.ServiceComponents

    ''' <summary>Runs, by name, a public method of a class of an assembly (TorneRa's version updates).</summary>
    Public Class DynamicInvoker

        ''' <summary>
        ''' Loads the assembly at sAssemblyPath and runs sMethodName, without arguments, on a new instance of
        ''' the class sClassName of its namespace sNamespace (the assembly's root namespace); returns what it returns.
        ''' </summary>
        Public Function RunMethodFromAssembly(ByVal sAssemblyPath As String, ByVal sNamespace As String, ByVal sClassName As String, ByVal sMethodName As String) As Object
            Dim oAssembly As [Assembly] = [Assembly].LoadFrom(sAssemblyPath.Replace("\"c, Path.DirectorySeparatorChar))
            Dim oType As Type = oAssembly.GetType(sNamespace & "." & sClassName, False, True)
            If oType Is Nothing Then oType = oAssembly.GetType(sClassName, True, True)
            Dim oInstance As Object = If(oType.IsAbstract AndAlso oType.IsSealed, Nothing, Activator.CreateInstance(oType))
            Try
                Return oType.InvokeMember(sMethodName, BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.IgnoreCase, Nothing, oInstance, New Object() {})
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        End Function

    End Class

End Namespace

Imports System.Reflection

''' <summary>
''' Marks a test: a public method without parameters in a public class of this assembly.
''' </summary>
<AttributeUsage(AttributeTargets.Method)>
Public Class TestAttribute
    Inherits Attribute
End Class

''' <summary>
''' Runs every method marked Test (or those whose name holds the first argument), one new
''' instance each, and ends with the line "N passed, N failed".
''' </summary>
Public Module Runner

    Public Function Main(ByVal args() As String) As Integer
        ' A test that runs the program in a process of its own (with the program's configuration) calls one
        ' shared method there: --proceso Namespace.Class.Method arguments... prints its result.
        If args.Length >= 2 AndAlso args(0) = "--proceso" Then
            Dim iPunto As Integer = args(1).LastIndexOf("."c)
            Dim oMetodo As MethodInfo = GetType(Runner).Assembly.GetType(args(1).Substring(0, iPunto)).GetMethod(args(1).Substring(iPunto + 1))
            Console.WriteLine("RESULTADO " & CStr(oMetodo.Invoke(Nothing, args.Skip(2).ToArray())))
            Environment.Exit(0)
        End If
        Dim nPassed As Integer = 0
        Dim nFailed As Integer = 0
        Dim oTests = From t In GetType(Runner).Assembly.GetTypes()
                     From m In t.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
                     Where m.GetCustomAttributes(GetType(TestAttribute), False).Length > 0
                     Order By t.FullName, m.Name
                     Select t, m
        For Each oTest In oTests
            Dim sName As String = oTest.t.FullName & "." & oTest.m.Name
            If args.Length > 0 AndAlso sName.IndexOf(args(0), StringComparison.OrdinalIgnoreCase) < 0 Then Continue For
            Try
                Dim oInstance As Object = If(oTest.m.IsStatic, Nothing, Activator.CreateInstance(oTest.t))
                oTest.m.Invoke(oInstance, Nothing)
                nPassed += 1
                Console.WriteLine("ok      " & sName)
            Catch ex As TargetInvocationException
                nFailed += 1
                Console.WriteLine("FAILED  " & sName & ": " & ex.InnerException.ToString())
            Catch ex As Exception
                nFailed += 1
                Console.WriteLine("FAILED  " & sName & ": " & ex.ToString())
            End Try
        Next
        Console.WriteLine(String.Format("{0} passed, {1} failed", nPassed, nFailed))
        ' Windows Forms' threads under Mono would keep the process alive after the last test.
        Environment.Exit(If(nFailed = 0, 0, 1))
        Return If(nFailed = 0, 0, 1)
    End Function

End Module

''' <summary>
''' The checks the tests make; each throws with what it expected and what it got.
''' </summary>
Public Module Check

    Public Sub AreEqual(ByVal oExpected As Object, ByVal oActual As Object, Optional ByVal sWhat As String = "")
        If Not Object.Equals(oExpected, oActual) Then
            Throw New Exception(String.Format("{0} expected <{1}> but was <{2}>", sWhat, oExpected, oActual))
        End If
    End Sub

    Public Sub IsTrue(ByVal bCondition As Boolean, Optional ByVal sWhat As String = "")
        If Not bCondition Then Throw New Exception("expected true: " & sWhat)
    End Sub

    Public Function Throws(Of T As Exception)(ByVal oAction As Action) As T
        Try
            oAction()
        Catch ex As T
            Return ex
        End Try
        Throw New Exception("expected " & GetType(T).Name)
    End Function

End Module

Imports System.Reflection

Namespace Tests

    ''' <summary>Marks a test: a Public Sub of a Public class with a constructor that takes nothing.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class TestAttribute
        Inherits Attribute
    End Class

    ''' <summary>
    ''' Discovers and runs the tests by reflection and reports the outcome through the exit code.
    ''' </summary>
    Public Module Runner

        ''' <summary>Runs every test (or those whose name holds an argument) and prints "N passed, N failed".</summary>
        Public Function Main(ByVal parArgs As String()) As Integer
            Dim intPassed As Integer = 0
            Dim intFailed As Integer = 0
            ' Types run in name order, while the methods within a type run in the order reflection
            ' returns them.
            For Each objType As Type In GetType(Runner).Assembly.GetTypes().OrderBy(Function(t) t.Name)
                ' GetMethods returns only public methods, and the False argument ignores
                ' attributes on overridden members.
                For Each objMethod As MethodInfo In objType.GetMethods().Where(Function(m) m.GetCustomAttributes(GetType(TestAttribute), False).Length > 0)
                    Dim strName As String = objType.Name & "." & objMethod.Name
                    ' With arguments given, a test runs only if some argument is a substring of
                    ' its Class.Method name.
                    If parArgs.Length > 0 AndAlso Not parArgs.Any(Function(a) strName.Contains(a)) Then Continue For
                    Try
                        ' Each test gets a new instance, so its class constructor, for example
                        ' Db.Clear, runs again before it.
                        objMethod.Invoke(Activator.CreateInstance(objType), Nothing)
                        intPassed += 1
                        Console.WriteLine("PASS " & strName)
                    Catch ex As TargetInvocationException
                        intFailed += 1
                        Console.WriteLine("FAIL " & strName & ": " & ex.InnerException.Message & If(TypeOf ex.InnerException Is NullReferenceException, ex.InnerException.StackTrace, ""))
                    End Try
                Next
            Next
            Console.WriteLine(intPassed & " passed, " & intFailed & " failed")
            ' Returns 0 only if nothing failed and at least one test ran, so a filter that matches
            ' no test returns 1.
            Return IIf(intFailed = 0 AndAlso intPassed > 0, 0, 1)
        End Function

    End Module

    Public Module Check

        Public Sub Equal(ByVal parExpected As Object, ByVal parActual As Object, Optional ByVal parWhat As String = "")
            ' Joining with "" turns both values into text and Nothing into "", so Equal(200,
            ' "200") passes.
            If parExpected & "" <> parActual & "" Then Throw New Exception(parWhat & " expected [" & parExpected & "] but was [" & parActual & "]")
        End Sub

        Public Sub IsTrue(ByVal parCondition As Boolean, ByVal parWhat As String)
            If Not parCondition Then Throw New Exception(parWhat)
        End Sub

        Public Sub Contains(ByVal parPart As String, ByVal parText As String, Optional ByVal parWhat As String = "")
            ' A Nothing text is searched as "", and the message shows at most its first 600
            ' characters.
            If (parText & "").IndexOf(parPart) < 0 Then Throw New Exception(parWhat & " [" & parPart & "] not in [" & Left(parText & "", 600) & "]")
        End Sub

        Public Sub NotContains(ByVal parPart As String, ByVal parText As String, Optional ByVal parWhat As String = "")
            If (parText & "").IndexOf(parPart) >= 0 Then Throw New Exception(parWhat & " [" & parPart & "] found in [" & Left(parText & "", 600) & "]")
        End Sub

    End Module

End Namespace

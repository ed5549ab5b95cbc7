' Runs every public method of Tests in order and ends with the line "N passed, N failed".
Module Program
    <STAThread>
    Function Main() As Integer
        Dim passed As Integer = 0, failed As Integer = 0
        ' Only the public static methods declared on Tests are run, so helpers from other modules
        ' are not counted.
        For Each m As Reflection.MethodInfo In GetType(Tests).GetMethods(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.DeclaredOnly)
            Try
                m.Invoke(Nothing, Nothing)
                passed += 1
                Console.WriteLine("PASS " & m.Name)
            Catch ex As Reflection.TargetInvocationException
                failed += 1
                ' Invoke wraps the test's exception, so the inner one holds the failure.
                Console.WriteLine("FAIL " & m.Name & ": " & ex.InnerException.ToString)
            End Try
            ' ToList copies the collection first because disposing a form removes it from
            ' OpenForms.
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                f.Dispose()
            Next
        Next
        Console.WriteLine(passed & " passed, " & failed & " failed")
        ' The exit code is 1 when any test failed.
        Return If(failed = 0, 0, 1)
    End Function
End Module

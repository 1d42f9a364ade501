''' <summary>
''' Runs every test of ScanTests on this one thread, the way the example shows the dialog, and prints
''' "N passed, N failed"; the exit code is 1 when any failed.
''' </summary>
Module Program

    <STAThread>
    Function Main() As Integer
        Dim nPassati, nFalliti As Integer
        For Each test As MethodInfo In GetType(ScanTests).GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            Dim prova As New ScanTests
            Try
                test.Invoke(prova, Nothing)
                nPassati += 1
            Catch ex As TargetInvocationException
                nFalliti += 1
                Console.WriteLine("FAILED " & test.Name & ": " & ex.InnerException.Message)
            Finally
                prova.Chiudi()
            End Try
        Next
        Console.WriteLine(nPassati & " passed, " & nFalliti & " failed")
        Return If(nFalliti = 0, 0, 1)
    End Function

End Module

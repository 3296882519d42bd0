' Runs every public method of the classes whose names end in "Tests", on the UI thread, and prints
' "N passed, N failed". Run it through stubs/run --exec, which lays and starts the stand-ins.
Imports System.Reflection

Module Runner
    <STAThread>
    Function Main(ByVal args As String()) As Integer
        Dim iPassed, iFailed As Integer
        Ui.Start()
        For Each oType As Type In GetType(Runner).Assembly.GetTypes().Where(Function(t) t.Name.EndsWith("Tests"))
            For Each oMethod As MethodInfo In oType.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                Dim sName As String = oType.Name & "." & oMethod.Name
                If args.Length > 0 AndAlso Not sName.Contains(args(0)) Then Continue For
                Ui.Reset()
                Try
                    oMethod.Invoke(Activator.CreateInstance(oType), Nothing)
                    iPassed += 1
                    Console.WriteLine("PASS " & sName)
                Catch ex As TargetInvocationException
                    iFailed += 1
                    Console.WriteLine("FAIL " & sName & ": " & ex.InnerException.ToString())
                    Console.WriteLine("  messages seen: " & String.Join(" | ", Ui.Messages))
                End Try
                For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                    oForm.Dispose()
                Next
            Next
        Next
        Console.WriteLine(iPassed & " passed, " & iFailed & " failed")
        Return If(iFailed = 0, 0, 1)
    End Function
End Module

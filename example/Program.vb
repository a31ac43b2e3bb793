' Example caller: example <vdir> <port> finds the site on the port, then turns anonymous access off on vdir.
Module Program
    Sub Main(ByVal args() As String)
        Dim objIIS As New IISInterface
        Try
            Console.WriteLine("Site " & objIIS.FindServerNum(args(1)))
            objIIS.Install(args(0), args(1))
            Console.WriteLine("Anonymous access is off for " & args(0))
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub
End Module

''' <summary>
''' Turns off anonymous access on a virtual directory of the IIS web site bound to a given port,
''' addressed through ADSI paths built from the local machine name. Install first gets the site
''' number from FindServerNum, then opens the directory object through GetIISObject, changes it and
''' writes it back. FindServerNum lists numbered sites under W3SVC and matches the port against each
''' site's first binding. Errors are re-raised as error 9999 with the inner message attached.
''' </summary>
Public Class IISInterface
    Public Sub Install(ByVal strVDir As String, ByVal strPort As String)
        Dim objService As Object
        Try
            Dim intServerNum As Integer = FindServerNum(strPort)
            Dim strIISObj As String = "IIS://" & System.Environment.MachineName & "/W3SVC/" & intServerNum.ToString & "/ROOT/" & strVDir
            objService = GetIISObject(strIISObj)
            objService.AuthAnonymous = False
            ' The property change only persists once SetInfo writes it back.
            objService.SetInfo()
        Catch ex As Exception
            Err.Raise(9999, "something", ex.Message)
        End Try


    End Sub
    Private Function GetIISObject(ByVal strFullObjectPath As String) As Object
        Try
            Return GetObject(strFullObjectPath)
        Catch ex As Exception
            Err.Raise(9999, "GetIISObject", "Error opening: " & strFullObjectPath & ". " & ex.Message)
        End Try
    End Function
    Public Function FindServerNum(ByVal strPort As String) As Integer
        Dim objWebServers As New Collection
        Dim objRoot As Object
        Dim strServerName As String
        Dim objNode As Object
        Dim strWebSvr As String
        Dim i As Integer

        strServerName = System.Environment.MachineName
        strWebSvr = "IIS://" & strServerName & "/W3SVC"

        objRoot = GetIISObject(strWebSvr)
        For Each objNode In objRoot
            strWebSvr = objNode.AdsPath
            strWebSvr = Microsoft.VisualBasic.Right(strWebSvr, Len(strWebSvr) - InStrRev(strWebSvr, "/"))
            Try
                ' Children whose last segment is not numeric fail CInt and are skipped.
                i = CInt(strWebSvr)
                objWebServers.Add(i)
            Catch
            End Try
        Next

        Dim count As Integer

        ' Walks backwards so that Remove(count) never shifts an item not yet visited.
        For count = objWebServers.Count To 1 Step -1
            strWebSvr = "IIS://" & strServerName & "/W3SVC/" & CStr(objWebServers.Item(count))
            objRoot = GetIISObject(strWebSvr)

            Dim bindings As Array
            bindings = objRoot.ServerBindings
            Dim binding As String
            binding = CStr(bindings(0))
            Dim port As String
            port = Microsoft.VisualBasic.Left(binding, InStrRev(binding, ":") - 1)
            port = Microsoft.VisualBasic.Right(port, Len(port) - InStr(port, ":"))
            If strPort = port Then
                ' A port match is returned at once only when ServerState is 2. Otherwise it stays
                ' in the collection.
                If objRoot.ServerState = 2 Then
                    Return CInt(objWebServers.Item(count))
                End If
            Else
                objWebServers.Remove(count)
            End If

        Next
        ' Only port matches that were not in state 2 remain. A single one is still returned.
        If objWebServers.Count = 0 Then
            Err.Raise(9999, "FindServerNum", "No Active Servers with the requested port were found. Port=" & strPort & ". ")
        ElseIf objWebServers.Count = 1 Then
            Return CInt(objWebServers.Item(1))
        Else
            Err.Raise(9999, "FindServerNum", "More than one Active servers with the requested port were found. Port=" & strPort & ". ")
        End If
    End Function
End Class

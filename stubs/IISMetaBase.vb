' Stand-in for IIS's ADSI provider, which can't be had here (no IIS, no COM).
' GetObject("IIS://<machine>/W3SVC/...") walks the XML metabase file that IIS_METABASE names.
Public Module IISMetaBase
    Public Function GetObject(ByVal PathName As String) As Object
        Dim strFile As String = Environment.GetEnvironmentVariable("IIS_METABASE")
        Dim objKey As XElement = XDocument.Load(strFile).Root
        For Each strName As String In Mid(PathName, Len("IIS://") + 1).Split("/"c).Skip(1)
            objKey = objKey.Elements("Key").FirstOrDefault(Function(k) String.Equals(k.@Name, strName, StringComparison.OrdinalIgnoreCase))
            If objKey Is Nothing Then Throw New Exception("The metabase has no key " & strName & ".")
        Next
        Return New IISKey(PathName, objKey, strFile)
    End Function
End Module

' A metabase key, with the members that IISInterface calls.
Public Class IISKey
    Implements IEnumerable
    Private ReadOnly objKey As XElement
    Private ReadOnly strFile As String
    Public ReadOnly Property AdsPath As String

    Public Sub New(ByVal strPath As String, ByVal objElement As XElement, ByVal strMetaBase As String)
        AdsPath = strPath
        objKey = objElement
        strFile = strMetaBase
    End Sub

    Public ReadOnly Property ServerBindings As Array
        Get
            Return objKey.@ServerBindings.Split(" "c)
        End Get
    End Property

    Public ReadOnly Property ServerState As Integer
        Get
            Return CInt(objKey.@ServerState)
        End Get
    End Property

    Public Property AuthAnonymous As Boolean
        Get
            Return CBool(objKey.@AuthAnonymous)
        End Get
        Set(ByVal blnValue As Boolean)
            objKey.@AuthAnonymous = blnValue.ToString
        End Set
    End Property

    ' Writes the loaded metabase, with its changes, back to the file.
    Public Sub SetInfo()
        objKey.Document.Save(strFile)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return objKey.Elements("Key").Select(Function(k) New IISKey(AdsPath & "/" & k.@Name, k, strFile)).GetEnumerator()
    End Function
End Class

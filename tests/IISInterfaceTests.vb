' Calls IISInterface as a caller does, on a temp copy of stubs/MetaBase.xml.
Public Class IISInterfaceTests
    Implements IDisposable
    ''' <summary>
    ''' GetTempFileName already creates an empty file, so each test instance gets its own metabase
    ''' path.
    ''' </summary>
    Private ReadOnly strMetaBase As String = IO.Path.GetTempFileName()

    Public Sub New()
        ' The overwrite flag is needed because the temp file already exists; the relative path
        ' needs MetaBase.xml in the working directory.
        IO.File.Copy("MetaBase.xml", strMetaBase, True)
        ' GetObject reads this variable on each call, so writes go to the copy.
        Environment.SetEnvironmentVariable("IIS_METABASE", strMetaBase)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(strMetaBase)
    End Sub

    <Fact>
    Public Sub InstallTurnsAnonymousAccessOff()
        Call New IISInterface().Install("Calvotor", "80")
        ' Reloads from disk, so only changes that SetInfo saved are seen; Single throws unless
        ' exactly one key is named Calvotor.
        Dim objKey As XElement = XDocument.Load(strMetaBase).Descendants("Key").Single(Function(k) k.@Name = "Calvotor")
        ' "False" is the Boolean.ToString form that the AuthAnonymous setter writes.
        Assert.Equal("False", objKey.@AuthAnonymous)
    End Sub

    <Theory>
    <InlineData("80", 1)>
    <InlineData("8080", 2)>
    Public Sub FindServerNumReturnsStartedElseOnlyStoppedSite(ByVal strPort As String, ByVal intSite As Integer)
        Assert.Equal(intSite, New IISInterface().FindServerNum(strPort))
    End Sub

    <Theory>
    <InlineData("81", "No Active Servers ")>
    <InlineData("8081", "More than one ")>
    Public Sub FindServerNumRaisesWhenNoneOrSeveralFit(ByVal strPort As String, ByVal strMessage As String)
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() New IISInterface().FindServerNum(strPort))
        ' Only the message prefix is checked.
        Assert.StartsWith(strMessage, ex.Message)
    End Sub

    <Fact>
    Public Sub InstallRaisesOnMissingVirtualDirectory()
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() Call New IISInterface().Install("Missing", "80"))
        Assert.StartsWith("Error opening: ", ex.Message)
    End Sub
End Class

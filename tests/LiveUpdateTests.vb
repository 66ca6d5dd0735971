Imports LiveUpdate

''' <summary>
''' Each test gets a new copy of the server's data, a config that names Sample.exe at version 1.0
''' and its own server, which Dispose stops after the test.
''' </summary>
Public Class LiveUpdateTests
    Implements IDisposable

    Private ReadOnly Server As Net.HttpListener
    Private ReadOnly Port As Integer
    Private ReadOnly Data As String = IO.Path.Combine(IO.Path.GetTempPath(), "liveupdate-data")
    Private ReadOnly Config As String = IO.Path.Combine(IO.Path.GetTempPath(), "liveupdate-config.XML")

    ''' <summary>
    ''' The installed file is Sample.exe, version 1.0, with an earlier copy already kept as "Sample 1";
    ''' the server offers Sample.exe at the version given to Offer.
    ''' </summary>
    Sub New()
        ' StartUpdateServer picks a free loopback port and returns it through Port.
        Server = StartUpdateServer(Data, Port)
        IO.Directory.CreateDirectory(Data & "/files")
        IO.File.WriteAllText(Data & "/files/Sample.exe", "new")
        ' Files left behind by an earlier test are removed, so the checks that a file is absent
        ' mean something.
        For Each name In {"Sample 2", "newfile.exe"}
            IO.File.Delete(name)
        Next
        IO.File.WriteAllText("Sample.exe", "old")
        IO.File.WriteAllText("Sample 1", "older")
        ' updatelocation points at the version.xml that Offer writes, and fileslocation at the
        ' files folder holding the "new" Sample.exe.
        IO.File.WriteAllText(Config, "<config><file><name>Sample</name><filename>Sample.exe</filename><version>1.0</version>" &
            "<updatelocation>http://localhost:" & Port & "/software/version.xml</updatelocation>" &
            "<fileslocation>http://localhost:" & Port & "/software/files</fileslocation></file></config>")
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
    End Sub

    Private Sub Offer(ByVal version As String)
        IO.File.WriteAllText(Data & "/version.xml", "<files><file><name>Sample</name><filename>Sample.exe</filename><version>" & version & "</version></file></files>")
    End Sub

    <Fact>
    Sub NewerVersionReplacesFileAndKeepsOldUnderNextCounter()
        Offer("1.1")
        Using form As New Autoupdate
            Assert.True(form.ReadXML(Config))
        End Using
        Assert.Equal("new", IO.File.ReadAllText("Sample.exe"))
        ' "Sample 1" already exists, so the replaced file is kept as "Sample 2" and the older copy
        ' is left alone.
        Assert.Equal("old", IO.File.ReadAllText("Sample 2"))
        Assert.Equal("older", IO.File.ReadAllText("Sample 1"))
        Assert.False(IO.File.Exists("newfile.exe"))
    End Sub

    <Fact>
    Sub VersionsCompareNumberByNumber()
        ' 1.0.1 counts as newer than 1.0 because versions are compared number by number.
        Offer("1.0.1")
        Using form As New Autoupdate
            Assert.True(form.ReadXML(Config))
        End Using
        Assert.Equal("new", IO.File.ReadAllText("Sample.exe"))
    End Sub

    <Fact>
    Sub SameVersionDownloadsNothing()
        ' An equal version downloads nothing and keeps no backup copy.
        Offer("1.0")
        Using form As New Autoupdate
            Assert.True(form.ReadXML(Config))
        End Using
        Assert.Equal("old", IO.File.ReadAllText("Sample.exe"))
        Assert.False(IO.File.Exists("Sample 2"))
        Assert.False(IO.File.Exists("newfile.exe"))
    End Sub

    <Fact>
    Sub NoConfigReturnsFalse()
        Using form As New Autoupdate
            Assert.False(form.ReadXML(IO.Path.Combine(IO.Path.GetTempPath(), "no-config.XML")))
        End Using
    End Sub

End Class

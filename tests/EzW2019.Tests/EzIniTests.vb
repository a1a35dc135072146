''' <summary>
''' Tests how EzIni_Start reads ez.ini: which of two folders it takes the file from, and how
''' localpath, networkpath and network fill sEzAprU and sEzApr.
''' </summary>
Public Class EzIniTests

    <Fact>
    Public Sub TheFirstFolderHoldingEzIniWins()
        NewDrive("# localpath=c:/comment" & vbLf & vbLf & "localpath=c:/first")
        Directory.CreateDirectory("c:/ez2019/lsp")
        File.WriteAllText("c:/ez2019/lsp/ez.ini", "localpath=c:/second")

        EzIni_Start()
        Assert.Equal("c:/first", sEzAprU)

        File.Delete("c:/ezw2019/support/ez.ini")
        EzIni_Start()
        Assert.Equal("c:/second", sEzAprU)
    End Sub

    <Theory>
    <InlineData("network=1", "c:/net")>
    <InlineData("network=0", "c:/local")>
    Public Sub NetworkPath_IsTakenOnlyAfterNetworkIsOne(sNetwork As String, sFolder As String)
        ' The trailing network=1 comes after networkpath, so with network=0 before it the expected
        ' folder stays c:/local.
        NewDrive("localpath=c:/local" & vbLf & sNetwork & vbLf & "networkpath=c:/net" & vbLf & "network=1")

        EzIni_Start()

        Assert.Equal(sFolder, sEzApr)
        Assert.Equal("c:/local", sEzAprU)
    End Sub

End Class

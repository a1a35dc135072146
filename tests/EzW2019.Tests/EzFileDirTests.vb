''' <summary>
''' Checks that bgEzFile_DelFile returns True after deleting an existing file and False once the
''' file is gone.
''' </summary>
Public Class EzFileDirTests

    <Fact>
    Public Sub DelFile_ReturnsTrueOnlyWhenItDeletedTheFile()
        NewDrive()

        Assert.True(bgEzFile_DelFile("c:/ezw2019/support/ez.ini"))
        Assert.False(File.Exists("c:/ezw2019/support/ez.ini"))
        Assert.False(bgEzFile_DelFile("c:/ezw2019/support/ez.ini"))
    End Sub

End Class

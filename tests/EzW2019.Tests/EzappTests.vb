''' <summary>
''' Runs Ezapp on a fresh drive. With app.dll present, it copies that file over app.vls and sends
''' the load expression. Without it, a message box shows error code 001 and nothing is copied or
''' sent, and OnForms records and closes that box.
''' </summary>
Public Class EzappTests

    <Fact>
    Public Sub Ezapp_CopiesAppDllOverAnOlderAppVls_AndSendsTheLoadScript()
        NewDrive()
        File.WriteAllText("c:/ezw2019/support/app.dll", "the new app")
        File.WriteAllText("c:/ezw2019/support/app.vls", "an older app")

        Dim sPrinted As String = Run("Ezapp")

        Assert.Equal("the new app", File.ReadAllText("c:/ezw2019/support/app.vls"))
        ' Only line endings are trimmed, so the space after the closing parenthesis is part of
        ' what is sent.
        Assert.Equal("(load""app"") ", sPrinted.TrimEnd(ControlChars.Cr, ControlChars.Lf))
    End Sub

    <Fact>
    Public Sub Ezapp_WithNoAppDll_ShowsErrorCode001AndSendsNothing()
        NewDrive()
        Dim sMessage As String = Nothing
        Dim sPrinted As String

        Using OnForms(Sub(f)
                          sMessage = MessageOf(f)
                          f.Close()
                      End Sub)
            sPrinted = Run("Ezapp")
        End Using

        Assert.Equal("請檢查 ez.ini path 設定 err code=001", sMessage)
        Assert.Equal("", sPrinted)
        Assert.False(File.Exists("c:/ezw2019/support/app.vls"))
    End Sub

End Class

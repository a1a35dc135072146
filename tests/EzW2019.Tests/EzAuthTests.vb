Imports ZwSoft.ZwCAD.ApplicationServices

Public Class EzAuthTests

    ''' <summary>
    ''' Writes c:/ezw2019/support/ezauth.txt with a line holding sEntry for each adapter of this
    ''' machine, or with no line when sEntry is Nothing, and returns the first adapter's address.
    ''' </summary>
    Private Shared Function WriteEzAuth(sEntry As String) As String
        ' iCarNum is module state that outlives each test, so it is zeroed before the call that
        ' fills sCarAdd.
        iCarNum = 0
        EzAuth_GetMacAdd()
        Dim sLines As New List(Of String)
        For I As Integer = 1 To iCarNum
            ' Each line reads "user,address,entry". With Nothing the file is still written, but it
            ' is empty.
            If sEntry IsNot Nothing Then sLines.Add("user," & sCarAdd(I) & "," & sEntry)
        Next
        File.WriteAllLines("c:/ezw2019/support/ezauth.txt", sLines)
        Return sCarAdd(1)
    End Function

    <Fact>
    Public Sub Ezdd_5_WithAWrongCode_SetsUseri5ToZeroAndWarnsWithTheAdapter()
        NewDrive()
        Dim sAddress As String = WriteEzAuth("ABCDEFGHIJKLM")
        ' A nonzero start value means the expected 0 shows the command wrote it.
        Application.SetSystemVariable("useri5", 5)
        Dim sWarning As String = Nothing

        ' Without a handler, the modal warning would block Run. This records its text and closes
        ' it.
        Using OnForms(Sub(f)
                          sWarning = MessageOf(f)
                          f.Close()
                      End Sub)
            Assert.Equal("0", Run("ezdd_5", "SETVAR useri5").Trim())
        End Using

        ' Rules out an empty address, which would let the message check pass without naming an
        ' adapter.
        Assert.NotEqual("", sAddress)
        Assert.Equal("請檢查 " & sAddress & " 授權 !!", sWarning)
    End Sub

    <Theory>
    <InlineData(Nothing, "11100000")>
    <InlineData("ABCDEF GHIJKLM", "11100000")>
    <InlineData("ABCDEF0HIJKLM", "1001")>
    <InlineData("ABCDEFGHIJKLM", "100001")>
    Public Sub Refusals_LeaveTheirCode(sEntry As String, sCode As String)
        NewDrive()
        WriteEzAuth(sEntry)
        sgEzCadAuth_AppPath = "c:/ezw2019"

        ' Each refusal returns False and leaves the code string given for its entry.
        Assert.False(Ez_AuthMain())
        Assert.Equal(sCode, sChkAuthErrCode)
    End Sub

End Class

Imports ZwSoft.ZwCAD.ApplicationServices

Public Class EzPstairTests

    ' All 16 fields, none at its default: type 1, not 3P, HrOnOff on, SlideOnOff off, not SFT.
    Private Const sPreset As String = "200,190,50,40,25,4,6,7,9,10,12,1,0,1,0,0"

    ''' <summary>
    ''' Finds the button by the Name the dialog gave it, and PerformClick raises Click as a user
    ''' would.
    ''' </summary>
    Private Shared Sub Press(fDialog As Form, sButton As String)
        CType(fDialog.Controls(sButton), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Sets users5, runs the command, then prints users5. Each action handles one opened dialog, in
    ''' order.
    ''' </summary>
    Private Shared Function RunStair(sUsers5 As String, ParamArray actions As Action(Of Form)()) As String
        Application.SetSystemVariable("users5", sUsers5)
        Using OnForms(actions)
            Return Run("ez_psatir_ARX", "SETVAR users5").Trim()
        End Using
    End Function

    <Fact>
    Public Sub OK_WritesTheChangedStepCountAndKeepsEveryOtherField()
        Dim sUsers5 As String = RunStair(sPreset,
            Sub(f)
                f.Controls("txtStepNo").Text = "14"
                Press(f, "btnOK")
            End Sub)

        ' The exact spacing is what the command writes. Only the StepNo field differs from
        ' sPreset.
        Assert.Equal("200, 190, 50, 40, 25, 4, 6, 7, 9, 14, 12, 1, 0,1,0,0", sUsers5)
    End Sub

    <Fact>
    Public Sub Cancel_WritesTypeZeroAndKeepsTheRest_AndTheNextRunOpensTypeOne()
        Dim sUsers5 As String = RunStair(sPreset,
            Sub(f)
                f.Controls("txtStepNo").Text = "14"
                Press(f, "btnCancel")
            End Sub)

        ' Cancel writes type 0 and drops the typed 14.
        Assert.Equal("200, 190, 50, 40, 25, 4, 6, 7, 9, 10, 12,0, 0,1,0,0", sUsers5)

        Dim sTitles As New List(Of String)
        ' Feeding back the written string shows that type 0 opens EzPstair and OK writes type 1
        ' again.
        sUsers5 = RunStair(sUsers5,
            Sub(f)
                sTitles.Add(f.Text)
                Press(f, "btnOK")
            End Sub)

        Assert.Equal({"EzPstair"}, sTitles)
        Assert.Equal("200, 190, 50, 40, 25, 4, 6, 7, 9, 10, 12, 1, 0,1,0,0", sUsers5)
    End Sub

    <Fact>
    Public Sub SwitchingOnSFT_OpensEzPstair_SFT_WhoseOKWritesField16()
        Dim sTitles As New List(Of String)
        Dim sUsers5 As String = RunStair(sPreset,
            Sub(f)
                sTitles.Add(f.Text)
                ' Setting Checked raises CheckedChanged, so SwitchMode closes this dialog and the
                ' second action gets the next one.
                CType(f.Controls("chkSFT"), CheckBox).Checked = True
            End Sub,
            Sub(f)
                sTitles.Add(f.Text)
                Press(f, "btnOK")
            End Sub)

        Assert.Equal({"EzPstair", "EzPstair_SFT"}, sTitles)
        Assert.Equal("200, 190, 50, 40, 25, 4, 6, 7, 9, 10, 12, 1, 0,1,0,1", sUsers5)
    End Sub

    <Fact>
    Public Sub EmptyUsers5_OpensEzPstairWithTheDefaults()
        ' An empty users5 leaves 3P and the flags as an earlier run left them.
        iEzPstair_3P = 0 : bEzPstair_HrOnOff = False : bEzPstair_SlideOnOff = False : bEzPstair_IsSFT = False
        Dim sShown As String = ""
        Dim sUsers5 As String = RunStair("",
            Sub(f)
                sShown = f.Text & " " & f.Controls("txtStrwid").Text & " " & f.Controls("txtStepNo").Text &
                    " " & f.Controls("txtStepDep2").Text
                Press(f, "btnOK")
            End Sub)

        ' StepDep2 is expected as AddText formats a Single, so 60/7, about 8.57, must match to the
        ' same rounding.
        Assert.Equal("EzPstair 210 8 " & Trim(Str(CSng(60 / 7))), sShown)
        Assert.Equal("210, 210, 60, 60, 30, 5, 5, 8, 10, 8, 8, 1, 0,0,0,0", sUsers5)
    End Sub

    <Fact>
    Public Sub ThreePAndType_PickTheDialog_AndAChangedTypeOpensItsOwn()
        Dim sTitles As New List(Of String)
        Dim sUsers5 As String = RunStair("200,190,50,40,25,4,6,7,9,10,12,3,1,1,0,0",
            Sub(f)
                sTitles.Add(f.Text)
                ' Index 4 is type 5.
                CType(f.Controls("cboPtype"), ComboBox).SelectedIndex = 4
            End Sub,
            Sub(f)
                sTitles.Add(f.Text)
                Press(f, "btnOK")
            End Sub)

        Assert.Equal({"EzPstairT_3P", "EzPstairL_3P"}, sTitles)
        Assert.Equal("200, 190, 50, 40, 25, 4, 6, 7, 9, 10, 12, 5, 1,1,0,0", sUsers5)
    End Sub

    <Fact>
    Public Sub TypeOutsideOneToFive_OpensNoDialogAndWritesTypeZero()
        ' No action is given, since no dialog should open.
        Dim sUsers5 As String = RunStair("200,190,50,40,25,4,6,7,9,10,12,7,0,1,0,0")

        Assert.Equal("200, 190, 50, 40, 25, 4, 6, 7, 9, 10, 12,0, 0,1,0,0", sUsers5)
    End Sub

End Class

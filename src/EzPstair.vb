''' <summary>
''' The stair settings dialog that EzPstair_Main opens, in its plainest form: Windows Forms built in
''' code. It shows and stores the EzPstair_Sub module's values. The title is the class name, so a
''' user sees which of the 20 dialogs is open.
''' </summary>
Public Class EzPstair
    Inherits Form

    ''' <summary>
    ''' Text boxes for the numeric fields. AddText names each one "txt" plus its field, and code
    ''' outside the class finds a box by that name through Controls.
    ''' </summary>
    Private ReadOnly txtStrwid, txtStrDep, txtStrwid2, txtStrDep2, txtStepDep, txtStepDep2, txtHrShift,
        txtHrTh, txtHrOver, txtHrHole, txtStepNo, txtStepNo2 As New TextBox
    Private ReadOnly chkHrOnOff, chkSlideOnOff, chk3P, chkSFT As New CheckBox
    ''' <summary>
    ''' DropDownList allows only the five listed types, so SelectedIndex + 1 gives 1 to 5, or 0 when
    ''' nothing is selected.
    ''' </summary>
    Private ReadOnly cboPtype As New ComboBox With {.Name = "cboPtype", .DropDownStyle = ComboBoxStyle.DropDownList}
    ''' <summary>
    ''' Top of the next row. AddRow adds 26 for each row, so after the 17 rows it is 10 + 17 × 26 =
    ''' 452, and the buttons and client height are placed from it.
    ''' </summary>
    Private iRowTop As Integer = 10

    Public Sub New()
        ' GetType gives the runtime type, so each empty subclass below shows its own name as the
        ' title while sharing all of this code.
        Text = Me.GetType().Name
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False

        AddText(txtStrwid, "Strwid", gEzPstair_Strwid)
        AddText(txtStrDep, "StrDep", gEzPstair_StrDep)
        AddText(txtStrwid2, "Strwid2", gEzPstair_Strwid2)
        AddText(txtStrDep2, "StrDep2", gEzPstair_StrDep2)
        AddText(txtStepDep, "StepDep", gEzPstair_StepDep)
        AddText(txtStepDep2, "StepDep2", gEzPstair_StepDep2)
        ' StoreFields never reads this box, so StepDep2 is only shown and edits to it are not
        ' kept.
        txtStepDep2.ReadOnly = True
        AddText(txtHrShift, "HrShift", gEzPstair_HrShift)
        AddText(txtHrTh, "HrTh", gEzPstair_HrTh)
        AddText(txtHrOver, "HrOver", gEzPstair_HrOver)
        AddText(txtHrHole, "HrHole", gEzPstair_HrHole)
        AddText(txtStepNo, "StepNo", iEzPstair_StepNo)
        AddText(txtStepNo2, "StepNo2", iEzPstair_StepNo2)
        AddCheck(chkHrOnOff, "HrOnOff", bEzPstair_HrOnOff)
        AddCheck(chkSlideOnOff, "SlideOnOff", bEzPstair_SlideOnOff)

        cboPtype.Items.AddRange(New Object() {"1", "2", "3", "4", "5"})
        ' Ptype 1 to 5 maps to index 0 to 4.
        cboPtype.SelectedIndex = iEzPstair_Ptype - 1
        AddRow("Ptype", cboPtype)
        ' 3P is kept as an integer, and the box is ticked only when it is exactly 1.
        AddCheck(chk3P, "3P", iEzPstair_3P = 1)
        AddCheck(chkSFT, "SFT", bEzPstair_IsSFT)
        ' Added after the values are set, so that only the user's change asks for another dialog.
        AddHandler cboPtype.SelectedIndexChanged, AddressOf SwitchMode
        AddHandler chk3P.CheckedChanged, AddressOf SwitchMode
        AddHandler chkSFT.CheckedChanged, AddressOf SwitchMode

        ' The buttons sit 10 below the last row's top, and their names are how the tests press
        ' them.
        Dim btnOK As New Button With {.Name = "btnOK", .Text = "OK", .Left = 10, .Top = iRowTop + 10}
        ' Cancel closes through its DialogResult alone, without StoreFields, so the module values
        ' and bEzPstair_OK stay as they were.
        Dim btnCancel As New Button With {.Name = "btnCancel", .Text = "Cancel", .Left = 120, .Top = iRowTop + 10,
            .DialogResult = DialogResult.Cancel}
        AddHandler btnOK.Click, AddressOf OK_Click
        Controls.Add(btnOK)
        Controls.Add(btnCancel)
        AcceptButton = btnOK
        CancelButton = btnCancel
        ' The height is 50 past the last row, 502 with 17 rows. A width of 230 leaves room for
        ' value boxes ending at 210.
        ClientSize = New Drawing.Size(230, iRowTop + 50)
    End Sub

    ''' <summary>
    ''' Lays a label and its value control side by side on the current row, then moves down. The
    ''' label sits 3 lower so its text lines up with the box.
    ''' </summary>
    Private Sub AddRow(sField As String, ctlValue As Control)
        Controls.Add(New Label With {.Text = sField, .Left = 10, .Top = iRowTop + 3, .Width = 90})
        ctlValue.Left = 110
        ctlValue.Top = iRowTop
        ctlValue.Width = 100
        Controls.Add(ctlValue)
        iRowTop += 26
    End Sub

    Private Sub AddText(txtValue As TextBox, sField As String, rValue As Single)
        txtValue.Name = "txt" & sField
        ' Str puts a leading space before a non-negative number, which Trim removes: 210 becomes "
        ' 210" and is shown as "210". Integer fields arrive widened to Single.
        txtValue.Text = Trim(Str(rValue))
        AddRow(sField, txtValue)
    End Sub

    Private Sub AddCheck(chkValue As CheckBox, sField As String, bValue As Boolean)
        chkValue.Name = "chk" & sField
        chkValue.Checked = bValue
        AddRow(sField, chkValue)
    End Sub

    ''' <summary>
    ''' Stores every field back into the module. Numbers are read with Val, as EzPstair_Main reads
    ''' users5.
    ''' </summary>
    Private Sub StoreFields()
        ' Val reads the leading number and stops at the first character it can't read, so "14abc"
        ' gives 14, and empty or non-numeric text gives 0.
        gEzPstair_Strwid = Val(txtStrwid.Text)
        gEzPstair_StrDep = Val(txtStrDep.Text)
        gEzPstair_Strwid2 = Val(txtStrwid2.Text)
        gEzPstair_StrDep2 = Val(txtStrDep2.Text)
        gEzPstair_StepDep = Val(txtStepDep.Text)
        gEzPstair_HrShift = Val(txtHrShift.Text)
        gEzPstair_HrTh = Val(txtHrTh.Text)
        gEzPstair_HrOver = Val(txtHrOver.Text)
        gEzPstair_HrHole = Val(txtHrHole.Text)
        ' CInt rounds halves to even, so "6.5" gives 6 and "7.5" gives 8. A value beyond Integer's
        ' range throws.
        iEzPstair_StepNo = CInt(Val(txtStepNo.Text))
        iEzPstair_StepNo2 = CInt(Val(txtStepNo2.Text))
        bEzPstair_HrOnOff = chkHrOnOff.Checked
        bEzPstair_SlideOnOff = chkSlideOnOff.Checked
    End Sub

    Private Sub OK_Click(sender As Object, e As EventArgs)
        StoreFields()
        bEzPstair_OK = True
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' A new type, 3P or SFT closes this dialog, so that EzPstair_Main opens the matching one with
    ''' the same values.
    ''' </summary>
    Private Sub SwitchMode(sender As Object, e As EventArgs)
        ' Runs on each change, not only on OK, so typed values are kept even though this dialog
        ' closes without setting bEzPstair_OK.
        StoreFields()
        ' Index 4 becomes type 5.
        iEzPstair_Ptype = cboPtype.SelectedIndex + 1
        iEzPstair_3P = If(chk3P.Checked, 1, 0)
        bEzPstair_IsSFT = chkSFT.Checked
        bEzPstair_SwitchMode = True
        Close()
    End Sub

End Class

''' <summary>
''' Each subclass is empty and differs only in its type name, which becomes the title. In the tests,
''' type 1 with SFT opens EzPstair_SFT, type 3 with 3P opens EzPstairT_3P, and type 5 with 3P opens
''' EzPstairL_3P.
''' </summary>
Public Class EzPstair_SFT : Inherits EzPstair : End Class
Public Class EzPstair2 : Inherits EzPstair : End Class
Public Class EzPstair2_SFT : Inherits EzPstair : End Class
Public Class EzPstairT : Inherits EzPstair : End Class
Public Class EzPstairT_SFT : Inherits EzPstair : End Class
Public Class EzPstairS : Inherits EzPstair : End Class
Public Class EzPstairS_SFT : Inherits EzPstair : End Class
Public Class EzPstairL : Inherits EzPstair : End Class
Public Class EzPstairL_SFT : Inherits EzPstair : End Class
Public Class EzPstair_3P : Inherits EzPstair : End Class
Public Class EzPstair_3P_SFT : Inherits EzPstair : End Class
Public Class EzPstair23P : Inherits EzPstair : End Class
Public Class EzPstair2_3P_SFT : Inherits EzPstair : End Class
Public Class EzPstairT_3P : Inherits EzPstair : End Class
Public Class EzPstairT_3P_SFT : Inherits EzPstair : End Class
Public Class EzPstairS_3P : Inherits EzPstair : End Class
Public Class EzPstairS_3P_SFT : Inherits EzPstair : End Class
Public Class EzPstairL_3P : Inherits EzPstair : End Class
Public Class EzPstairL_3P_SFT : Inherits EzPstair : End Class

''' <summary>
''' Loads a set of stair parameters from the ZWCAD USERS5 system variable into shared module fields,
''' opens a modal form to edit them, and writes them back to USERS5. EzPstair_Main applies built-in
''' defaults, overwrites them from the comma-separated string, then opens one of twenty form classes
''' chosen by iEzPstair_3P, iEzPstair_Ptype and bEzPstair_IsSFT. No arguments are passed to the
''' forms and nothing is read back from their instances, so values move in and out only through the
''' Public fields. The loop opens a form again as long as bEzPstair_SwitchMode is True when one
''' closes. The final save always runs, but the type field is stored only when bEzPstair_OK is True,
''' and 0 is stored in its place otherwise.
''' </summary>
Module EzPstair_Sub
    Public gEzPstair_Strwid As Single
    Public gEzPstair_Strwid2 As Single
    Public gEzPstair_StrDep As Single
    Public gEzPstair_StrDep2 As Single
    Public gEzPstair_StepDep As Single
    ''' <summary>
    ''' Never loaded from or saved to USERS5; set before each form opens as gEzPstair_Strwid2
    ''' divided by one less than iEzPstair_StepNo2.
    ''' </summary>
    Public gEzPstair_StepDep2 As Single
    Public gEzPstair_HrShift As Single
    Public gEzPstair_HrTh As Single
    Public gEzPstair_HrOver As Single
    Public gEzPstair_HrHole As Single
    Public iEzPstair_StepNo As Integer
    Public iEzPstair_StepNo2 As Integer
    ''' <summary>
    ''' Selects the form, 1 to 5 in each family. Any other value matches no Case, so no form opens,
    ''' the loop ends and the run is saved as not OK.
    ''' </summary>
    Public iEzPstair_Ptype As Integer
    Public bEzPstair_HrOnOff As Boolean
    Public bEzPstair_SlideOnOff As Boolean
    Public bEzPstair_IsSFT As Boolean
    ''' <summary>
    ''' Only the value 1 selects the _3P forms; every other value, including the initial 0, selects
    ''' the plain forms. EzPstair_Main gives it no default, so it keeps its last value in the
    ''' session unless USERS5 has field 13.
    ''' </summary>
    Public iEzPstair_3P As Integer
    ''' <summary>
    ''' Cleared at the start of each loop pass; only when it is True after the last pass does the
    ''' saved string carry the real iEzPstair_Ptype.
    ''' </summary>
    Public bEzPstair_OK As Boolean
    ''' <summary>
    ''' Cleared before each form opens. If it is True when the form closes, another form is chosen
    ''' from the current fields, so a changed type, family or _SFT flag leads to a different form.
    ''' </summary>
    Public bEzPstair_SwitchMode As Boolean

    ''' <summary>
    ''' Runs one load, edit and save cycle per call. It takes no arguments and returns nothing,
    ''' leaving its results in the module fields and in USERS5.
    ''' </summary>
    Public Sub EzPstair_Main()
        ' These twelve defaults are reapplied on every call, so values from a previous call
        ' survive only through USERS5. The fields read from positions 13 to 16, and
        ' gEzPstair_StepDep2, are not reset here.
        gEzPstair_Strwid = 210
        gEzPstair_StrDep = 210
        gEzPstair_Strwid2 = 60
        gEzPstair_StrDep2 = 60
        gEzPstair_StepDep = 30
        gEzPstair_HrShift = 5
        gEzPstair_HrTh = 5
        gEzPstair_HrOver = 8
        gEzPstair_HrHole = 10

        iEzPstair_StepNo = 8
        iEzPstair_StepNo2 = 8

        iEzPstair_Ptype = 1


        '-----读取users5的系统变量

        Dim A_Str_rd As String, iLen As Integer '读取字符串长度
        Dim Sub_Num As Integer, str1 As String
        ' Read once; the scan below walks it one character at a time, collecting characters in
        ' str1 until a comma closes a field.
        A_Str_rd = ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("users5")
        iLen = Len(A_Str_rd)

        ' Sub_Num counts the fields closed so far, so each Case number is the 1-based position of
        ' the field just finished.
        Sub_Num = 0 : str1 = ""


        ' users5 holds up to 16 comma-separated fields, in the same order they are written below.
        ' An empty variable keeps every default. An empty field between commas gives Val 0, which
        ' overwrites the default, except the type's. Fields past the 16th are ignored.
        For I As Integer = 1 To iLen
            If Mid(A_Str_rd, I, 1) = "," Then
                Sub_Num = Sub_Num + 1
                Select Case Sub_Num
                    Case 1
                        ' Val skips spaces and parses leading digits, so " 210" written by Str
                        ' reads back as 210; text that does not start with a number gives 0.
                        gEzPstair_Strwid = Val(str1)
                    Case 2
                        gEzPstair_StrDep = Val(str1)
                    Case 3
                        gEzPstair_Strwid2 = Val(str1)
                    Case 4
                        gEzPstair_StrDep2 = Val(str1)
                    Case 5
                        gEzPstair_StepDep = Val(str1)
                    Case 6
                        gEzPstair_HrShift = Val(str1)
                    Case 7
                        gEzPstair_HrTh = Val(str1)
                    Case 8
                        gEzPstair_HrOver = Val(str1)
                    Case 9
                        gEzPstair_HrHole = Val(str1)
                    Case 10
                        ' CInt rounds to the nearest integer, with halves going to the even
                        ' neighbour, e.g. 7.5 gives 8 and 8.5 gives 8. A value outside the Integer
                        ' range throws OverflowException.
                        iEzPstair_StepNo = CInt(Val(str1))
                    Case 11
                        iEzPstair_StepNo2 = CInt(Val(str1))
                    Case 12
                        ' A 0, which a run that did not end with OK writes, keeps the default type.
                        If Val(str1) <> 0 Then iEzPstair_Ptype = CInt(Val(str1))
                    Case 13
                        iEzPstair_3P = CInt(Val(str1))

                    Case 14
                        ' The comparison is exact: only "1" gives True, while " 1" or "1.0" gives
                        ' False. The writers emit these three flags as literal "1" or "0" rather
                        ' than through Str, which would add a leading space.
                        If str1 = "1" Then
                            bEzPstair_HrOnOff = True
                        Else
                            bEzPstair_HrOnOff = False
                        End If
                    Case 15
                        If str1 = "1" Then
                            bEzPstair_SlideOnOff = True
                        Else
                            bEzPstair_SlideOnOff = False
                        End If
                    Case 16
                        If str1 = "1" Then
                            bEzPstair_IsSFT = True
                        Else
                            bEzPstair_IsSFT = False
                        End If

                End Select

                ' Resetting here makes each field start empty, so two adjacent commas close an
                ' empty field.
                str1 = ""

            Else
                str1 = str1 & Mid(A_Str_rd, I, 1)
            End If
        Next
        ' The last field has no trailing comma, so it is still in str1 when the scan ends. The
        ' writers always end with the bEzPstair_IsSFT flag and no comma, so field 16 is applied by
        ' this block. A string ending in a comma leaves str1 empty, and nothing more is applied.
        If Not str1 = "" Then
            Sub_Num = Sub_Num + 1
            ' Mirrors the Select inside the loop case for case. A change to field order or parsing
            ' has to be made in both places and in both writers below.
            Select Case Sub_Num
                Case 1
                    gEzPstair_Strwid = Val(str1)
                Case 2
                    gEzPstair_StrDep = Val(str1)
                Case 3
                    gEzPstair_Strwid2 = Val(str1)
                Case 4
                    gEzPstair_StrDep2 = Val(str1)
                Case 5
                    gEzPstair_StepDep = Val(str1)
                Case 6
                    gEzPstair_HrShift = Val(str1)
                Case 7
                    gEzPstair_HrTh = Val(str1)
                Case 8
                    gEzPstair_HrOver = Val(str1)
                Case 9
                    gEzPstair_HrHole = Val(str1)
                Case 10
                    iEzPstair_StepNo = CInt(Val(str1))
                Case 11
                    iEzPstair_StepNo2 = CInt(Val(str1))
                Case 12
                    If Val(str1) <> 0 Then iEzPstair_Ptype = CInt(Val(str1))
                Case 13
                    iEzPstair_3P = CInt(Val(str1))

                Case 14
                    If str1 = "1" Then
                        bEzPstair_HrOnOff = True
                    Else
                        bEzPstair_HrOnOff = False
                    End If
                Case 15
                    If str1 = "1" Then
                        bEzPstair_SlideOnOff = True
                    Else
                        bEzPstair_SlideOnOff = False
                    End If
                Case 16
                    If str1 = "1" Then
                        bEzPstair_IsSFT = True
                    Else
                        bEzPstair_IsSFT = False
                    End If

            End Select

        End If


        ''''''''''''以上读取系统变量'''''''


        Dim BOK As Boolean
        BOK = True
        ' Runs at least once because BOK starts True, and repeats only when a switch is requested.
        Do While BOK = True
            ' Both flags are cleared before each form, so a value left from an earlier pass or
            ' call cannot reopen the loop or mark the run OK.
            bEzPstair_SwitchMode = False : bEzPstair_OK = False
            ' With the defaults 60 and 8 this gives 60 / 7, about 8.571. An iEzPstair_StepNo2 of 1
            ' divides a Single by zero, which yields Infinity, or NaN if gEzPstair_Strwid2 is also
            ' 0, instead of an exception. Because it is recomputed on each pass, it follows
            ' changes to either input.
            gEzPstair_StepDep2 = gEzPstair_Strwid2 / (iEzPstair_StepNo2 - 1)

            Dim BDOK As DialogResult
            ' Each branch creates a new form instance and shows it modally, so the code after the
            ' Select runs only once that form has closed.
            If iEzPstair_3P = 1 Then
                Select Case iEzPstair_Ptype
                    Case 1
                        ' bEzPstair_IsSFT chooses between the _SFT variant and the plain form of
                        ' the same type. The same pattern repeats for types 2 to 5 and in the
                        ' non-3P family below.
                        If bEzPstair_IsSFT Then
                            Dim fDlgEzPstair_3P_SFT As New EzPstair_3P_SFT
                            BDOK = fDlgEzPstair_3P_SFT.ShowDialog()
                            fDlgEzPstair_3P_SFT = Nothing
                        Else
                            Dim fDlgEzPstair_3P As New EzPstair_3P
                            BDOK = fDlgEzPstair_3P.ShowDialog()
                            fDlgEzPstair_3P = Nothing
                        End If

                    Case 2
                        If bEzPstair_IsSFT Then
                            Dim fDlgEzPstair2_3P_SFT As New EzPstair2_3P_SFT
                            BDOK = fDlgEzPstair2_3P_SFT.ShowDialog()
                            fDlgEzPstair2_3P_SFT = Nothing
                        Else
                            Dim fDlgEzPstair23P As New EzPstair23P
                            BDOK = fDlgEzPstair23P.ShowDialog()
                            fDlgEzPstair23P = Nothing
                        End If

                    Case 3
                        If bEzPstair_IsSFT Then
                            Dim fDlgEzPstairT_3P_SFT As New EzPstairT_3P_SFT
                            BDOK = fDlgEzPstairT_3P_SFT.ShowDialog()
                            fDlgEzPstairT_3P_SFT = Nothing
                        Else
                            Dim fDlgEzPstairT_3P As New EzPstairT_3P
                            BDOK = fDlgEzPstairT_3P.ShowDialog()
                            fDlgEzPstairT_3P = Nothing
                        End If

                    Case 4
                        If bEzPstair_IsSFT Then
                            Dim fDlgEzPstairS_3P_SFT As New EzPstairS_3P_SFT
                            BDOK = fDlgEzPstairS_3P_SFT.ShowDialog()
                            fDlgEzPstairS_3P_SFT = Nothing
                        Else
                            Dim fDlgEzPstairS_3P As New EzPstairS_3P
                            BDOK = fDlgEzPstairS_3P.ShowDialog()
                            fDlgEzPstairS_3P = Nothing
                        End If

                    Case 5
                        If bEzPstair_IsSFT Then
                            Dim fDlgEzPstairL_3P_SFT As New EzPstairL_3P_SFT
                            BDOK = fDlgEzPstairL_3P_SFT.ShowDialog()
                            fDlgEzPstairL_3P_SFT = Nothing
                        Else
                            Dim fDlgEzPstairL_3P As New EzPstairL_3P
                            BDOK = fDlgEzPstairL_3P.ShowDialog()
                            fDlgEzPstairL_3P = Nothing
                        End If

                End Select
            Else
                Select Case iEzPstair_Ptype
                    Case 1
                        If bEzPstair_IsSFT Then
                            Dim fDlgEzPstair_SFT As New EzPstair_SFT
                            BDOK = fDlgEzPstair_SFT.ShowDialog()
                            fDlgEzPstair_SFT = Nothing
                        Else
                            Dim fDlgEzPstair As New EzPstair
                            BDOK = fDlgEzPstair.ShowDialog()
                            fDlgEzPstair = Nothing
                        End If

                    Case 2
                        If bEzPstair_IsSFT Then
                            Dim fDlgEzPstair2_SFT As New EzPstair2_SFT
                            BDOK = fDlgEzPstair2_SFT.ShowDialog()
                            fDlgEzPstair2_SFT = Nothing
                        Else
                            Dim fDlgEzPstair2 As New EzPstair2
                            BDOK = fDlgEzPstair2.ShowDialog()
                            fDlgEzPstair2 = Nothing
                        End If

                    Case 3
                        If bEzPstair_IsSFT Then
                            Dim fDlgEzPstairT_SFT As New EzPstairT_SFT
                            BDOK = fDlgEzPstairT_SFT.ShowDialog()
                            fDlgEzPstairT_SFT = Nothing
                        Else
                            Dim fDlgEzPstairT As New EzPstairT
                            BDOK = fDlgEzPstairT.ShowDialog()
                            fDlgEzPstairT = Nothing
                        End If

                    Case 4
                        If bEzPstair_IsSFT Then
                            Dim fDlgEzPstairS_SFT As New EzPstairS_SFT
                            BDOK = fDlgEzPstairS_SFT.ShowDialog()
                            fDlgEzPstairS_SFT = Nothing
                        Else
                            Dim fDlgEzPstairS As New EzPstairS
                            BDOK = fDlgEzPstairS.ShowDialog()
                            fDlgEzPstairS = Nothing
                        End If

                    Case 5
                        If bEzPstair_IsSFT Then
                            Dim fDlgEzPstairL_SFT As New EzPstairL_SFT
                            BDOK = fDlgEzPstairL_SFT.ShowDialog()
                            fDlgEzPstairL_SFT = Nothing
                        Else
                            Dim fDlgEzPstairL As New EzPstairL
                            BDOK = fDlgEzPstairL.ShowDialog()
                            fDlgEzPstairL = Nothing
                        End If

                End Select
            End If


            ' Only bEzPstair_SwitchMode decides whether the loop continues; the DialogResult in
            ' BDOK plays no part.
            If bEzPstair_SwitchMode Then
                BOK = True
            Else
                BOK = False
            End If

        Loop


        ' Both branches save every parameter, so edits made in the form persist even without OK.
        ' The only difference is field 12: it holds the type after OK and 0 otherwise, so the next
        ' call falls back to type 1.
        If bEzPstair_OK = True Then

            A_Str_rd = ""
            ' Str puts a leading space before non-negative numbers and always uses "." as the
            ' decimal point, matching Val on the read side. With the defaults and iEzPstair_3P at
            ' 0, this part is " 210, 210, 60, 60, 30, 5, 5, 8, 10, 8, 8, 1, 0," before the flags.
            A_Str_rd = A_Str_rd & Str(gEzPstair_Strwid) & "," & Str(gEzPstair_StrDep) & "," & Str(gEzPstair_Strwid2) & "," & Str(gEzPstair_StrDep2) & "," & _
                               Str(gEzPstair_StepDep) & "," & Str(gEzPstair_HrShift) & "," & Str(gEzPstair_HrTh) & "," & Str(gEzPstair_HrOver) & "," & Str(gEzPstair_HrHole) & "," & _
                               Str(iEzPstair_StepNo) & "," & Str(iEzPstair_StepNo2) & "," & Str(iEzPstair_Ptype) & "," & Str(iEzPstair_3P) & ","

            ' The three flags follow as fields 14 to 16, with a comma after the first two only,
            ' making 16 fields in all.
            If bEzPstair_HrOnOff Then
                A_Str_rd = A_Str_rd & "1" & ","
            Else
                A_Str_rd = A_Str_rd & "0" & ","
            End If

            If bEzPstair_SlideOnOff Then
                A_Str_rd = A_Str_rd & "1" & ","
            Else
                A_Str_rd = A_Str_rd & "0" & ","
            End If

            If bEzPstair_IsSFT Then
                A_Str_rd = A_Str_rd & "1"
            Else
                A_Str_rd = A_Str_rd & "0"
            End If

            ' Written back to the same variable that was read, so the next call starts from these
            ' values.
            ZwSoft.ZwCAD.ApplicationServices.Application.SetSystemVariable("users5", A_Str_rd)

        Else
            A_Str_rd = ""
            ' Same layout as the OK branch except field 12, which is always "0".
            A_Str_rd = A_Str_rd & Str(gEzPstair_Strwid) & "," & Str(gEzPstair_StrDep) & "," & Str(gEzPstair_Strwid2) & "," & Str(gEzPstair_StrDep2) & "," & _
                               Str(gEzPstair_StepDep) & "," & Str(gEzPstair_HrShift) & "," & Str(gEzPstair_HrTh) & "," & Str(gEzPstair_HrOver) & "," & Str(gEzPstair_HrHole) & "," & _
                               Str(iEzPstair_StepNo) & "," & Str(iEzPstair_StepNo2) & "," & "0" & "," & Str(iEzPstair_3P) & ","

            If bEzPstair_HrOnOff Then
                A_Str_rd = A_Str_rd & "1" & ","
            Else
                A_Str_rd = A_Str_rd & "0" & ","
            End If

            If bEzPstair_SlideOnOff Then
                A_Str_rd = A_Str_rd & "1" & ","
            Else
                A_Str_rd = A_Str_rd & "0" & ","
            End If

            If bEzPstair_IsSFT Then
                A_Str_rd = A_Str_rd & "1"
            Else
                A_Str_rd = A_Str_rd & "0"
            End If

            ZwSoft.ZwCAD.ApplicationServices.Application.SetSystemVariable("users5", A_Str_rd)

        End If


    End Sub
End Module

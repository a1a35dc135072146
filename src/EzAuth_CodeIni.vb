''' <summary>
''' The check-code table that EzAuth reads. The vendor's own table is not to be had, so each entry is
''' a code of this project's own, computed from its index.
''' </summary>
Module EzAuth_CodeIni
    ''' <summary>
    ''' Fills every entry of iNumMa with 12 upper-case letters and digits, drawn from a
    ''' multiplicative generator that starts from the entry's index.
    ''' </summary>
    Public Sub AuthChkCode_Ini(iNumMa As ArrayList)
        Const sChars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
        Dim iX, iC As Integer, lSeed As Long, sCode As String
        For iX = 0 To iNumMa.Count - 1
            lSeed = iX + 1
            sCode = ""
            For iC = 1 To 12
                lSeed = (lSeed * 16807) Mod 2147483647
                sCode = sCode & Mid(sChars, CInt(lSeed Mod 36) + 1, 1)
            Next iC
            iNumMa(iX) = sCode
        Next iX
    End Sub
End Module

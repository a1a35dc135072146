' Checks that the program is licensed for this computer by matching its network adapter addresses
' against records in support/ezauth.txt. Ez_AuthMain calls EzAuth_GetMacAdd to collect up to three
' adapter addresses. It then calls EzAuth_ChkMacAdd, which tries each address in turn: it reads
' that address's record, decodes the 13-character code with
' Ez_GetAuthCode_ChkAuth_FindVerDateRanden, recomputes the 8-character code with Ez_GetAuthCode,
' checks a date window, and in one case runs an extra check with Ez_GetAuthCode_DvbExpdate. The
' steps pass results through module-level fields: the sgEzAuth_* strings, the bit matrices, and
' sChkAuthErrCode, which grows one digit per step. A pass is cached so that later calls return at
' once.
Imports System.IO
Imports System.Net.NetworkInformation

Module EzAuth
    ''' <summary>
    ''' Used in two ways: it is the lower bound for the "20"-prefixed expiry year in
    ''' EzAuth_ChkMacAdd, and it is the value the decoder gives for a code whose second character is
    ''' "X".
    ''' </summary>
    Private Const sgEzAuth_DrvVerDate As String = "2008"
    ''' <summary>
    ''' Last index of the lookup lists, which therefore hold 2001 entries (0 to 2000). The decoder
    ''' also adds it as the base for the 4-digit field, so "A" gives 2000.
    ''' </summary>
    Private Const iGAuthChkCodeMax As Integer = 2000
    ''' <summary>
    ''' Bit matrices filled by Ez_GetAuthCode. Rows start at 1 and columns run 1 to 8; row 0 and
    ''' column 0 are never written. Ez_GetAuthCode fills rows 1-10 of A, 1-10 of B, 1-3 of C, 1-5 of
    ''' D, 1-2 of E and 1-3 of F, 33 rows in all, so each column sum falls between 0 and 33.
    ''' </summary>
    Private iMaTricA(10, 8) As Integer, iMaTricB(10, 8) As Integer
    Private iMaTricC(3, 8) As Integer, iMaTricD(5, 8) As Integer
    Private iMaTricE(2, 8) As Integer, iMaTricF(3, 8) As Integer
    Private bMaTricA(11, 8) As Boolean, bMaTricB(20, 8) As Boolean
    ''' <summary>
    ''' The three addresses have the form "00-MA-xx-xx-xx-xx", built by EzAuth_GetMacAdd. The
    ''' application path is the base for the "/support" folder that holds the text files.
    ''' </summary>
    Public sgEzAuth_MacAdd1 As String, sgEzAuth_MacAdd2 As String, sgEzAuth_MacAdd3 As String,
        sgEzCadAuth_AppPath As String, sgEzCadAuth_AppPath_Temp As String,
        sgEzCadAuth_AppPath_Local As String, sgEzCadAuth_AppPath_NetWork As String
    Public sCadIntVer_ForAuth As String
    ''' <summary>
    ''' Diagnostic string that starts as "1" in Ez_AuthMain and gains one character per check: "0"
    ''' for a pass, "1" for a failure, "E" or "F" for the expiry checks.
    ''' </summary>
    Public sChkAuthErrCode As String
    ''' <summary>
    ''' A pass, kept so that later calls skip the check.
    ''' </summary>
    Private bgEzAuthIsPass As Boolean
    ''' <summary>
    ''' Adapters counted by EzAuth_GetMacAdd, and their addresses from slot 1. Ezdd_5 counts them a
    ''' second time when the local check fails, so the array has room for many adapters.
    ''' </summary>
    Public iCarNum As Integer, sCarAdd(100) As String
    Public dtID_CreateTime As Date
    Private sChkCode As String, sChkCode_2 As String
    ''' <summary>
    ''' Characters 14-15 (a two-digit expiry) and 16-23 (an 8-character check value) of the auth
    ''' record currently being tried.
    ''' </summary>
    Public sgEzAuth_DvbExpDate As String, sgEzAuth_ForDvbChk_Code As String
    ''' <summary>
    ''' Set by Ez_GetAuthCode_ChkAuth from characters 1-2, 3-6 and 7-10 of the decoded string, and
    ''' read back by the expiry check. They must be set before Ez_GetAuthCode_DvbExpdate runs.
    ''' </summary>
    Public sgEzAuth_sRandan As String, sgEzAuth_sCadVer As String
    ''' <summary>
    ''' The 10-character key of the adapter currently being tried, for example "MA12345678".
    ''' </summary>
    Public sgEzAuth_sMacAdd As String, sgEzAuth_sAvDate As String
    ''' <summary>
    ''' Diagnostic routine. For each IPv4-capable adapter it shows the host and domain name, then
    ''' the adapter's description and physical address in message boxes, and writes its IPv4 index
    ''' and MTU to the console.
    ''' </summary>
    Public Sub DisplayIPv4NetworkInterfaces()
        Dim nics As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
        Dim computerProperties As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()

        Console.WriteLine("IPv4 interface information for {0}.{1}", _
            computerProperties.HostName, computerProperties.DomainName)
        MsgBox("IPv4 interface information for Host Name : " & computerProperties.HostName.ToString & " domain Name : " & computerProperties.DomainName.ToString)

        Dim adapter As NetworkInterface
        Dim adapterProperties As IPInterfaceProperties
        Dim ipTask As IPv4InterfaceProperties
        For Each adapter In nics
            If Not (adapter.Supports(NetworkInterfaceComponent.IPv4)) Then
                Continue For
            End If
            Console.WriteLine()
            Console.WriteLine(adapter.Description)
            MsgBox(adapter.Description)
            Console.WriteLine(String.Empty.PadLeft(adapter.Description.Length, "="c))
            MsgBox(adapter.GetPhysicalAddress.ToString)
            adapterProperties = adapter.GetIPProperties()
            ipTask = adapterProperties.GetIPv4Properties()

            ' GetIPv4Properties can return Nothing for an interface. Such adapters are skipped
            ' after their description and address have been shown.
            If ipTask Is Nothing Then
                Console.WriteLine("No IPv4 information is available for this interface.")
                Continue For
            End If
            Console.WriteLine("  Index ............................. : {0}", _
            ipTask.Index)
            Console.WriteLine("  MTU ............................... : {0}", _
            ipTask.Mtu)
        Next

    End Sub
    ''' <summary>
    ''' Entry point of the check. It returns True at once if an earlier call passed. Otherwise it
    ''' rereads the adapters and runs the file-based check.
    ''' </summary>
    Public Function Ez_AuthMain() As Boolean
        If bgEzAuthIsPass = True Then
            Ez_AuthMain = True
            Exit Function
        End If
        Ez_AuthMain = False
        ' The leading "1" stays in every error code that this run reports.
        sChkAuthErrCode = "1"
        EzAuth_GetMacAdd()
        ' The first address is empty only when EzAuth_GetMacAdd found no IPv4 adapter with a
        ' 12-character physical address. The message then carries the code "10000".
        If sgEzAuth_MacAdd1 = "" Then
            MsgBox("Ezcad 尚未註冊,聯絡西艾迪電腦 error code : " & sChkAuthErrCode & "0000")
            Exit Function
        End If
        Ez_AuthMain = EzAuth_ChkMacAdd()
    End Function
    ''' <summary>
    ''' Tries the three adapter addresses in order and stops at the first one whose record passes
    ''' every check. A pass sets bgEzAuthIsPass. With one adapter, all three attempts use the same
    ''' address.
    ''' </summary>
    Private Function EzAuth_ChkMacAdd() As Boolean
        EzAuth_ChkMacAdd = False
        Dim bChkMac As Boolean
        Dim s1, s2, s3, sC As String, iL As Integer
        Dim sC1, sC2, sC3 As String
        Dim sAuthEzCp, sMdbPath As String
        Dim sACode As String
        Dim sToday, sS3 As String
        s1 = sgEzAuth_MacAdd1
        s2 = sgEzAuth_MacAdd2
        ' Each of these loops keeps the last 10 characters that are neither spaces nor dashes,
        ' walking backwards. For example, "00-MA-12-34-56-78" becomes "MA12345678", the
        ' 10-character form that Ez_GetAuthCode_ChkAuth requires.
        sC1 = ""
        For iL = Len(s1) To 1 Step -1
            If Mid(s1, iL, 1) <> " " And Mid(s1, iL, 1) <> "-" Then
                If Len(sC1) < 10 Then
                    sC1 = Mid(s1, iL, 1) + sC1
                End If
            End If
        Next iL
        sC2 = ""
        For iL = Len(s2) To 1 Step -1
            If Mid(s2, iL, 1) <> " " And Mid(s2, iL, 1) <> "-" Then
                If Len(sC2) < 10 Then
                    sC2 = Mid(s2, iL, 1) + sC2
                End If
            End If
        Next iL
        s3 = sgEzAuth_MacAdd3
        sC3 = ""
        For iL = Len(s3) To 1 Step -1
            If Mid(s3, iL, 1) <> " " And Mid(s3, iL, 1) <> "-" Then
                If Len(sC3) < 10 Then
                    sC3 = Mid(s3, iL, 1) + sC3
                End If
            End If
        Next iL
        sS3 = s3
        sC = ""
        For iL = Len(sS3) To 1 Step -1
            If Mid(sS3, iL, 1) <> " " And Mid(sS3, iL, 1) <> "-" Then
                If Len(sC) < 10 Then
                    sC = Mid(sS3, iL, 1) + sC
                End If
            End If
        Next iL

        ' The folder that holds ezauth.txt.
        sAuthEzCp = sgEzCadAuth_AppPath & "/support"
        sACode = ""
        sACode = Ez_GetAuthCode_ReadAuthCode_FromTxtFile(sAuthEzCp, s1)
        If sACode = "" Then

        End If
        ' Layout of the record text: characters 1-13 are the auth code, 14-15 the expiry, and
        ' 16-23 the check value for the expiry test. An empty result leaves all three parts empty.
        sgEzAuth_DvbExpDate = Mid(sACode, 14, 2)
        sgEzAuth_ForDvbChk_Code = Mid(sACode, 16, 8)
        sACode = Mid(sACode, 1, 13)
        sgEzAuth_sMacAdd = sC1
        sMdbPath = ""
        ' Spaces are removed from the 13-character part. Any space inside it makes the part
        ' shorter than 13, so the length test below fails.
        For iL = 1 To Len(sACode)
            If Mid(sACode, iL, 1) <> " " Then
                sMdbPath = sMdbPath + Mid(sACode, iL, 1)
            End If
        Next iL
        sACode = Mid(sMdbPath, 1, 13)
        If sACode <> "" And Len(sACode) = 13 Then
            sChkAuthErrCode = sChkAuthErrCode & "0"
            ' Besides returning a pass or fail, this call sets sgEzAuth_sRandan, sCadVer and
            ' sAvDate. The "5012" test and the expiry check that follow depend on those values.
            bChkMac = Ez_GetAuthCode_ChkAuth((sC1), sACode)
            If bChkMac = True Then


                ' When characters 7-10 of the decoded code equal "5012", a second check applies.
                ' The 8-character value recomputed from the key, the decoded fields and the expiry
                ' must equal characters 16-23 of the record.
                If sgEzAuth_sAvDate = "5012" Then
                    sMdbPath = Ez_GetAuthCode_DvbExpdate(sgEzAuth_sMacAdd, sgEzAuth_sCadVer, sgEzAuth_sAvDate, sgEzAuth_sRandan, sgEzAuth_DvbExpDate)
                    If sMdbPath = sgEzAuth_ForDvbChk_Code Then
                        sToday = "20" & sgEzAuth_DvbExpDate
                        ' Example: an expiry of "09" gives 2009, which is at least 2008, so the
                        ' check passes. An expiry of "07" gives 2007, which appends "F".
                        If Val(sToday) >= Val(sgEzAuth_DrvVerDate) Then
                            EzAuth_ChkMacAdd = True
                            bgEzAuthIsPass = True

                        Else
                            sChkAuthErrCode = sChkAuthErrCode & "F"
                        End If
                    Else
                        sChkAuthErrCode = sChkAuthErrCode & "E"
                    End If
                Else
                    ' For any other value in characters 7-10, passing Ez_GetAuthCode_ChkAuth is
                    ' enough.
                    EzAuth_ChkMacAdd = True
                    bgEzAuthIsPass = True
                End If
            End If
        Else
            ' A missing record or a malformed code records one failure digit, padded with zeros.
            sChkAuthErrCode = sChkAuthErrCode & "100000"
        End If
        ' Second attempt, using the second adapter. Truncating to two characters keeps the leading
        ' "1" and the first digit recorded by the first attempt, then new digits are appended.
        If EzAuth_ChkMacAdd = False Then
            sChkAuthErrCode = Mid(sChkAuthErrCode, 1, 2)
            sACode = ""
            sACode = Ez_GetAuthCode_ReadAuthCode_FromTxtFile(sAuthEzCp, s2)
            If sACode = "" Then

            End If
            sgEzAuth_DvbExpDate = Mid(sACode, 14, 2)
            sgEzAuth_ForDvbChk_Code = Mid(sACode, 16, 8)
            sACode = Mid(sACode, 1, 13)
            sgEzAuth_sMacAdd = sC2
            sMdbPath = ""
            For iL = 1 To Len(sACode)
                If Mid(sACode, iL, 1) <> " " Then
                    sMdbPath = sMdbPath + Mid(sACode, iL, 1)
                End If
            Next iL
            sACode = Mid(sMdbPath, 1, 13)
            If sACode <> "" And Len(sACode) = 13 Then
                sChkAuthErrCode = sChkAuthErrCode & "0"
                bChkMac = Ez_GetAuthCode_ChkAuth((sC2), sACode)
                If bChkMac = True Then
                    If sgEzAuth_sAvDate = "5012" Then
                        sMdbPath = Ez_GetAuthCode_DvbExpdate(sgEzAuth_sMacAdd, sgEzAuth_sCadVer, sgEzAuth_sAvDate, sgEzAuth_sRandan, sgEzAuth_DvbExpDate)
                        If sMdbPath = sgEzAuth_ForDvbChk_Code Then
                            sToday = "20" & sgEzAuth_DvbExpDate
                            If Val(sToday) >= Val(sgEzAuth_DrvVerDate) Then
                                EzAuth_ChkMacAdd = True
                                bgEzAuthIsPass = True

                            Else
                                sChkAuthErrCode = sChkAuthErrCode & "F"
                            End If
                        Else
                            sChkAuthErrCode = sChkAuthErrCode & "E"
                        End If
                    Else
                        EzAuth_ChkMacAdd = True
                        bgEzAuthIsPass = True
                    End If
                End If
            Else
                sChkAuthErrCode = sChkAuthErrCode & "100000"
            End If
        End If
        ' Third attempt, using the third adapter, with the same truncation and the same steps.
        If EzAuth_ChkMacAdd = False Then
            sChkAuthErrCode = Mid(sChkAuthErrCode, 1, 2)
            sACode = ""
            sACode = Ez_GetAuthCode_ReadAuthCode_FromTxtFile(sAuthEzCp, s3)
            If sACode = "" Then
            End If
            sgEzAuth_DvbExpDate = Mid(sACode, 14, 2)
            sgEzAuth_ForDvbChk_Code = Mid(sACode, 16, 8)
            sACode = Mid(sACode, 1, 13)
            sgEzAuth_sMacAdd = sC3
            sMdbPath = ""
            For iL = 1 To Len(sACode)
                If Mid(sACode, iL, 1) <> " " Then
                    sMdbPath = sMdbPath + Mid(sACode, iL, 1)
                End If
            Next iL
            sACode = Mid(sMdbPath, 1, 13)
            If sACode <> "" And Len(sACode) = 13 Then
                sChkAuthErrCode = sChkAuthErrCode & "0"
                bChkMac = Ez_GetAuthCode_ChkAuth((sC3), sACode)
                If bChkMac = True Then
                    If sgEzAuth_sAvDate = "5012" Then
                        sMdbPath = Ez_GetAuthCode_DvbExpdate(sgEzAuth_sMacAdd, sgEzAuth_sCadVer, sgEzAuth_sAvDate, sgEzAuth_sRandan, sgEzAuth_DvbExpDate)
                        If sMdbPath = sgEzAuth_ForDvbChk_Code Then
                            sToday = "20" & sgEzAuth_DvbExpDate
                            If Val(sToday) >= Val(sgEzAuth_DrvVerDate) Then
                                EzAuth_ChkMacAdd = True
                                bgEzAuthIsPass = True

                            Else
                                sChkAuthErrCode = sChkAuthErrCode & "F"
                            End If
                        Else
                            sChkAuthErrCode = sChkAuthErrCode & "E"
                        End If
                    Else
                        EzAuth_ChkMacAdd = True
                        bgEzAuthIsPass = True
                    End If
                End If
            Else
                sChkAuthErrCode = sChkAuthErrCode & "100000"
            End If
        End If

    End Function
    ''' <summary>
    ''' Builds an 8-character check value. It takes a subsequence of the lookup string for the first
    ''' argument's first two characters, adds the last 8 characters of the key, the other fields and
    ''' the expiry, then counts how many of all these characters have each of the 8 bits set.
    ''' </summary>
    Private Function Ez_GetAuthCode_DvbExpdate(ByVal sMacAdd As String, ByVal sCadVer As String, ByVal sAvDate As String, ByVal sRanden As String, ByVal sExpDate As String) As String
        Dim bl As Boolean, iL As Integer, iA As Integer, sTempChkCode As String, sBit As String
        Dim sMacRight8 As String, iBit(8) As Integer, sBitInverse(8) As String, sChkCode As String
        sChkCode = Ez_GetAuthCode_FindChkCode(sRanden)
        sTempChkCode = ""
        ' The parity of the two character codes picks which characters are kept. Example: "AB"
        ' gives 65+66=131, which is odd, so the characters at positions 1, 3, 5 and so on are
        ' kept, stopping before the last one. An even sum keeps positions 2, 4, 6 and so on.
        iL = Asc(Mid$(sRanden, 1, 1)) + Asc(Mid$(sRanden, 2, 1))
        If iL = 2 * Int(iL / 2) Then
            bl = False
            For iL = 1 To Len(sChkCode)
                If bl = True Then sTempChkCode = sTempChkCode + Mid(sChkCode, iL, 1)
                bl = Not bl
            Next iL
        Else
            bl = True
            For iL = 1 To Len(sChkCode) - 1
                If bl = True Then sTempChkCode = sTempChkCode + Mid(sChkCode, iL, 1)
                bl = Not bl
            Next iL
        End If
        sChkCode = sTempChkCode
        ' With a 10-character key, characters 3-10 are its last eight.
        sMacRight8 = Mid(sMacAdd, 3, 8)
        For iL = 1 To 8
            iBit(iL) = 0
        Next iL
        ' Each input character becomes an 8-digit binary string, most significant bit first.
        ' iBit(n) counts how many characters have a 1 in position n.
        For iL = 1 To Len(sChkCode)
            sBit = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sChkCode, iL, 1))
            For iA = 1 To 8
                iBit(iA) = iBit(iA) + Val(Mid(sBit, iA, 1))
            Next iA
        Next iL
        For iL = 1 To Len(sMacRight8)
            sBit = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sMacRight8, iL, 1))
            For iA = 1 To 8
                iBit(iA) = iBit(iA) + Val(Mid(sBit, iA, 1))
            Next iA
        Next iL
        For iL = 1 To Len(sCadVer)
            sBit = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sCadVer, iL, 1))
            For iA = 1 To 8
                iBit(iA) = iBit(iA) + Val(Mid(sBit, iA, 1))
            Next iA
        Next iL
        For iL = 1 To Len(sAvDate)
            sBit = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sAvDate, iL, 1))
            For iA = 1 To 8
                iBit(iA) = iBit(iA) + Val(Mid(sBit, iA, 1))
            Next iA
        Next iL
        For iL = 1 To Len(sRanden)
            sBit = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sRanden, iL, 1))
            For iA = 1 To 8
                iBit(iA) = iBit(iA) + Val(Mid(sBit, iA, 1))
            Next iA
        Next iL
        For iL = 1 To Len(sExpDate)
            sBit = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sExpDate, iL, 1))
            For iA = 1 To 8
                iBit(iA) = iBit(iA) + Val(Mid(sBit, iA, 1))
            Next iA
        Next iL
        ' A count of 0-9 stays a digit; 10 or more becomes Chr(count+55), so 10 is "A" and 11 is
        ' "B".
        For iL = 1 To 8
            sBitInverse(iL) = ""
            If iBit(iL) < 10 Then
                sBitInverse(iL) = iBit(iL)
            Else
                sBitInverse(iL) = Chr(iBit(iL) + 55)
            End If
        Next iL
        Ez_GetAuthCode_DvbExpdate = ""
        ' The digits are prepended, so the result lists position 8 first and position 1 last.
        For iL = 1 To 8
            Ez_GetAuthCode_DvbExpdate = sBitInverse(iL) + Ez_GetAuthCode_DvbExpdate
        Next iL
    End Function
    ''' <summary>
    ''' Returns the character code as binary text, most significant bit first, left-padded to at
    ''' least 8 digits. For example, "A" (65) gives "01000001". Callers read only the first 8
    ''' digits. An empty argument makes Asc raise an error.
    ''' </summary>
    Private Function Ez_GetAuthCode_DvbExpDate_ChrBit(ByVal sS1 As String) As String
        Dim bl As Boolean, ic As Integer, iBit As Integer
        Dim iChi As Integer
        iChi = Asc(sS1)
        If iChi = 0 Then
            Ez_GetAuthCode_DvbExpDate_ChrBit = "00000000"
            Exit Function
        End If
        Ez_GetAuthCode_DvbExpDate_ChrBit = ""
        bl = True
        Do While bl = True
            ' Repeated halving: each remainder is prepended, so the digits come out in normal
            ' order.
            ic = iChi - Int(iChi / 2) * 2
            Ez_GetAuthCode_DvbExpDate_ChrBit = ic & Ez_GetAuthCode_DvbExpDate_ChrBit
            iChi = Int(iChi / 2)
            If iChi = 0 Then bl = False
        Loop
        If Len(Ez_GetAuthCode_DvbExpDate_ChrBit) < 8 Then
            iBit = 8 - Len(Ez_GetAuthCode_DvbExpDate_ChrBit)
            For ic = 1 To iBit
                Ez_GetAuthCode_DvbExpDate_ChrBit = "0" & Ez_GetAuthCode_DvbExpDate_ChrBit
            Next ic
        End If
    End Function
    ''' <summary>
    ''' Validates a 13-character auth code for a 10-character key. Each step appends "0" or "1" to
    ''' sChkAuthErrCode, and the first failing step returns False. Passing requires a positive
    ''' numeric field, a key of length 10, a matching recomputed code and a date inside the window.
    ''' </summary>
    Private Function Ez_GetAuthCode_ChkAuth(ByVal sMac As String, ByVal sACode As String) As Boolean
        Ez_GetAuthCode_ChkAuth = True
        Dim iToday As Integer, iSDate As Integer, iEDate As Integer
        Dim iDatePart As Integer
        Dim sCode, sAuCode, sCadVer, sAvDate, sRanden As String
        Dim sMonth, sYear, sDay As String
        sCadVer = ""
        sAvDate = ""
        sRanden = ""
        sAuCode = ""
        ' The decoder's parameters are ByVal, so its assignments never reach these locals. The
        ' decoded values are read back by slicing the returned 18-character string: 2 + 4 + 4 + 8
        ' characters.
        sCode = Ez_GetAuthCode_ChkAuth_FindVerDateRanden(sACode, sCadVer, sAvDate, sRanden, sAuCode)

        ' The local names do not follow the segments they hold. sCadVer gets characters 1-2,
        ' sAvDate gets 3-6, and sRanden gets 7-10, the same segment stored in sgEzAuth_sAvDate.
        sCadVer = Mid(sCode, 1, 2)
        sAvDate = Mid(sCode, 3, 4)
        sRanden = Mid(sCode, 7, 4)
        sgEzAuth_sRandan = Mid(sCode, 1, 2)
        sgEzAuth_sCadVer = Mid(sCode, 3, 4)
        sgEzAuth_sAvDate = Mid(sCode, 7, 4)
        sAuCode = Mid(sCode, 11, 8)
        ' Characters 7-10 serve as the end of the date window, so a value below 1 fails at once.
        If Val(sRanden) < 1 Then
            sChkAuthErrCode = sChkAuthErrCode & "1"
            Ez_GetAuthCode_ChkAuth = False
            Exit Function
        End If
        sChkAuthErrCode = sChkAuthErrCode & "0"
        If Len(sMac) <> 10 Then
            Ez_GetAuthCode_ChkAuth = False
            sChkAuthErrCode = sChkAuthErrCode & "1"
            Exit Function
        End If
        sChkAuthErrCode = sChkAuthErrCode & "0"
        ' The arguments are passed in the callee's parameter order. Its sCadVer receives
        ' characters 3-6, its sAvDate receives 7-10, and its sRanden receives the 2-character
        ' segment that Ez_GetAuthCode_FindChkCode needs. The result must equal characters 11-18.
        sCode = Ez_GetAuthCode(sMac, sAvDate, sRanden, sCadVer)
        If sCode <> sAuCode Then
            Ez_GetAuthCode_ChkAuth = False
            sChkAuthErrCode = sChkAuthErrCode & "1"
            Exit Function
        End If
        sChkAuthErrCode = sChkAuthErrCode & "0"
        sChkAuthErrCode = sChkAuthErrCode & "0"

        ' This one value of characters 7-10 skips the date window and passes.
        If sRanden = "2612" Then
            sChkAuthErrCode = sChkAuthErrCode & "0"
            Exit Function
        End If
        Dim cDateTime As Date
        cDateTime = DateTime.Now
        iDatePart = cDateTime.Month
        sMonth = iDatePart.ToString

        iDatePart = cDateTime.Year
        sYear = iDatePart.ToString
        iDatePart = cDateTime.Day
        sDay = iDatePart.ToString

        ' Today becomes a YYMM number. For example, March 2009 gives "09"&"0"&"3" = "0903", which
        ' is 903.
        If Len(sMonth) = 1 Then
            iToday = Val(Right(sYear, 2) & "0" & sMonth)
        Else
            iToday = Val(Right(sYear, 2) & sMonth)
        End If
        iEDate = Val(sRanden)
        ' Ez_GetAuthCode_ChkAuth_FindStartDate always returns 1, so the lower bound is met by any
        ' date from the year 2000 onward.
        If Len(sMonth) = 1 Then
            iSDate = Ez_GetAuthCode_ChkAuth_FindStartDate(Mid(sYear, 3, 2) & "0" & sMonth)
        Else
            iSDate = Ez_GetAuthCode_ChkAuth_FindStartDate(Mid(sYear, 3, 2) & sMonth)
        End If
        ' Example: characters 7-10 of "1012" allow every YYMM up to 1012. With "5012", the window
        ' also covers the dates checked by the extra expiry step.
        If iToday >= iSDate And iToday <= iEDate Then
            sChkAuthErrCode = sChkAuthErrCode & "0"
        Else
            Ez_GetAuthCode_ChkAuth = False
            sChkAuthErrCode = sChkAuthErrCode & "1"
        End If
    End Function
    ''' <summary>
    ''' Always returns 1, whatever its argument.
    ''' </summary>
    Private Function Ez_GetAuthCode_ChkAuth_FindStartDate(ByVal sToDay As String) As Integer
        Ez_GetAuthCode_ChkAuth_FindStartDate = 1
    End Function
    ''' <summary>
    ''' Reads ezcp.txt from the support folder and keeps its first line plus a stored YYMM in the
    ''' second line. It returns today's YYMM when that is not earlier than the stored value, and
    ''' 9999 otherwise. No four-digit YYMM reaches 9999, so a stored date later than today fails the
    ''' window.
    ''' </summary>
    Private Function Ez_GetAuthCode_ChkAuth_FindStartDate_Old(ByVal sToDay As String) As Integer
        Ez_GetAuthCode_ChkAuth_FindStartDate_Old = 9999
        Dim iR As Integer
        Dim sAuthEzCp As String
        Dim sDate As String
        Dim sTxt As String, objF As Object
        Dim sT() As String
        sAuthEzCp = sgEzCadAuth_AppPath & "/support"
        sTxt = sAuthEzCp & "/ezcp.txt"
        sDate = ""
        If bgEzFile_FileExist(sTxt) = True Then
            objF = bgEzFile_ReadFile(sTxt)
            If TypeName(objF) = "Nothing" Then

            Else
                sT = objF
                sTxt = ""
                sDate = ""
                For iR = 0 To UBound(sT)
                    If iR = 0 Then sTxt = sT(iR)
                    If iR = 1 Then sDate = sT(iR)
                Next iR
                ' An empty stored date is replaced by today and accepted.
                If sDate = "" Then
                    sDate = sToDay
                    Ez_GetAuthCode_ChkAuth_FindStartDate_Old = Val(sToDay)
                Else
                    If Val(sToDay) >= Val(sDate) Then
                        sDate = sToDay
                        Ez_GetAuthCode_ChkAuth_FindStartDate_Old = Val(sToDay)
                    End If
                End If
            End If
        End If
        ' The file is rewritten on every call. When it did not exist, sTxt still holds the file's
        ' path and sDate is empty, so those two lines are written.
        Using objFile As StreamWriter = File.CreateText(sAuthEzCp & "/ezcp.txt")
            objFile.WriteLine(sTxt)
            objFile.WriteLine(sDate)
            objFile.Flush()
        End Using
    End Function
    ''' <summary>
    ''' Maps the listed four-character values to other strings. Any other input returns "15".
    ''' </summary>
    Private Function Ez_GetAuthCode_ChkAuth_TransCadVer(ByVal sCadVer As String) As String
        Ez_GetAuthCode_ChkAuth_TransCadVer = "15"
        Select Case sCadVer
            Case "2000"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "15"
            Case "2002"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "15.06"
            Case "2004"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "16"
            Case "2005"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "16.1"
            Case "2006"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "16.2"
            Case "2007"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "17"
        End Select
    End Function
    ''' <summary>
    ''' Computes the 8-character auth code from a 10-character key, a 4-digit value (its number
    ''' minus 2000 is used), a 4-digit value split into two 2-digit numbers, and a 2-character
    ''' segment. The bits of all inputs are spread over six matrices with 33 rows in total, each of
    ''' the 8 columns is summed, and each sum is mapped to one character.
    ''' </summary>
    Public Function Ez_GetAuthCode(ByVal sMacAdd As String, ByVal sCadVer As String, ByVal sAvDate As String, ByVal sRanden As String) As String
        Dim iX As Integer
        Dim s, sACode As String
        Dim iVal, iBitNow As Integer
        Dim bl As Boolean
        Dim sBitAll As String
        Dim iBit As Integer
        Dim sErr As String
        Dim iNumMa As ArrayList
        Dim sChkCodeFcDataAndPre2 As String, sChkCodePre2 As String
        Dim sChkCodeFromChkPre2() As String
        Dim sChkCodeCalculate_Allow() As Integer
        ' Entries are read by index further down, up to 1400 plus the offset, so the list is
        ' pre-sized to 2001 entries before EzAuth_CodeIni.AuthChkCode_Ini receives it.
        iNumMa = New ArrayList
        For iX = 0 To iGAuthChkCodeMax
            iNumMa.Add("1")
        Next iX

        EzAuth_CodeIni.AuthChkCode_Ini(iNumMa)
        ReDim sChkCodeCalculate_Allow(8), sChkCodeFromChkPre2(8)
        ' The lookup string for the 2-character segment feeds matrix B below, which reads its
        ' first 10 characters.
        sChkCodeFcDataAndPre2 = Ez_GetAuthCode_FindChkCode(sRanden)
        sErr = "NULL"
        If Len(sMacAdd) <> 10 Then sErr = False
        For iX = 1 To Len(sMacAdd)
            iVal = Asc(Mid(sMacAdd, iX, 1))
            Select Case iVal
                Case iVal > 47 And iVal < 58, iVal > 64 And iVal < 91, iVal > 96 And iVal < 123
                Case Else
                    sErr = False
            End Select
        Next iX
        ' Swaps each adjacent pair of characters. For example, "MA12345678" becomes "AM21436587".
        Dim iM(9) As String
        iM(0) = Mid(sMacAdd, 2, 1)
        iM(1) = Mid(sMacAdd, 1, 1)
        iM(2) = Mid(sMacAdd, 4, 1)
        iM(3) = Mid(sMacAdd, 3, 1)
        iM(4) = Mid(sMacAdd, 6, 1)
        iM(5) = Mid(sMacAdd, 5, 1)
        iM(6) = Mid(sMacAdd, 8, 1)
        iM(7) = Mid(sMacAdd, 7, 1)
        iM(8) = Mid(sMacAdd, 10, 1)
        iM(9) = Mid(sMacAdd, 9, 1)
        sBitAll = String.Concat(iM)

        ' Writes each character's code into one row, least significant bit first, starting at
        ' column iX Mod 8 (8 when the remainder is 0) and wrapping from column 8 to column 1. Row
        ' 1 starts at column 1, row 2 at column 2, and row 10 at column 2. Columns not written
        ' stay 0 because of the reset.
        For iX = 1 To 10
            s = Mid(sBitAll, iX, 1)
            iVal = Asc(s)
            For iBit = 1 To 8
                iMaTricA(iX, iBit) = 0
            Next iBit
            iBitNow = iX Mod 8
            If iBitNow = 0 Then iBitNow = 8
            If iX = 9 Then iBitNow = 1
            bl = True
            Do While bl = True
                If iVal = 0 Then
                    bl = False
                Else
                    iBit = iVal Mod 2
                    If iBit = 0 Then
                        iMaTricA(iX, iBitNow) = 0
                    Else
                        iMaTricA(iX, iBitNow) = 1
                    End If
                    iVal = Int(iVal / 2)
                    ' A quotient of 2 or 1 writes the remaining high bits ("0","1" or "1") and
                    ' ends the loop. This gives the same bits as halving down to zero. Example: 65
                    ' in row 1 fills columns 1-8 with 1,0,0,0,0,0,1,0.
                    If iVal = 2 Then
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricA(iX, iBitNow) = 0
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricA(iX, iBitNow) = 1
                        bl = False
                    End If
                    If iVal = 1 Then
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricA(iX, iBitNow) = 1
                        bl = False
                    End If
                End If
                iBitNow = iBitNow + 1
                If iBitNow = 9 Then iBitNow = 1
            Loop
            sACode = iMaTricA(iX, 1) & iMaTricA(iX, 2) & iMaTricA(iX, 3) &
                iMaTricA(iX, 4) & iMaTricA(iX, 5) & iMaTricA(iX, 6) &
                iMaTricA(iX, 7) & iMaTricA(iX, 8)
        Next iX

        ' Same spreading for the lookup string. It needs at least 10 characters, because Asc of an
        ' empty Mid result raises an error.
        For iX = 1 To 10
            s = Mid(sChkCodeFcDataAndPre2, iX, 1)
            iVal = Asc(s)
            For iBit = 1 To 8
                iMaTricB(iX, iBit) = 0
            Next iBit
            iBitNow = iX Mod 8
            If iBitNow = 0 Then iBitNow = 8
            If iX = 9 Then iBitNow = 1
            bl = True
            Do While bl = True
                If iVal = 0 Then
                    bl = False
                Else
                    iBit = iVal Mod 2
                    If iBit = 0 Then
                        iMaTricB(iX, iBitNow) = 0
                    Else
                        iMaTricB(iX, iBitNow) = 1
                    End If
                    iVal = Int(iVal / 2)
                    If iVal = 2 Then
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricB(iX, iBitNow) = 0
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricB(iX, iBitNow) = 1
                        bl = False
                    End If
                    If iVal = 1 Then
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricB(iX, iBitNow) = 1
                        bl = False
                    End If
                End If
                iBitNow = iBitNow + 1
                If iBitNow = 9 Then iBitNow = 1
            Loop
            sACode = iMaTricB(iX, 1) & iMaTricB(iX, 2) & iMaTricB(iX, 3) &
                iMaTricB(iX, 4) & iMaTricB(iX, 5) & iMaTricB(iX, 6) &
                iMaTricB(iX, 7) & iMaTricB(iX, 8)
        Next iX
        ' Example: "2008" gives 8, written from column 1 as 0,0,0,1. The decoder produces values
        ' from 2000 upward, so this is 0 or more.
        iVal = Val(sCadVer) - 2000
        For iBit = 1 To 8
            iMaTricC(1, iBit) = 0
        Next iBit
        iBitNow = 1
        bl = True
        Do While bl = True
            If iVal = 0 Then
                bl = False
            Else
                iBit = iVal Mod 2
                If iBit = 0 Then
                    iMaTricC(1, iBitNow) = 0
                Else
                    iMaTricC(1, iBitNow) = 1
                End If
                iVal = Int(iVal / 2)
                If iVal = 2 Then
                    iBitNow = iBitNow + 1
                    If iBitNow = 9 Then iBitNow = 1
                    iMaTricC(1, iBitNow) = 0
                    iBitNow = iBitNow + 1
                    If iBitNow = 9 Then iBitNow = 1
                    iMaTricC(1, iBitNow) = 1
                    bl = False
                End If
                If iVal = 1 Then
                    iBitNow = iBitNow + 1
                    If iBitNow = 9 Then iBitNow = 1
                    iMaTricC(1, iBitNow) = 1
                    bl = False
                End If
            End If
            iBitNow = iBitNow + 1
            If iBitNow = 9 Then iBitNow = 1
        Loop
        sACode = iMaTricC(1, 1) & iMaTricC(1, 2) & iMaTricC(1, 3) &
        iMaTricC(1, 4) & iMaTricC(1, 5) & iMaTricC(1, 6) &
        iMaTricC(1, 7) & iMaTricC(1, 8)
        ' Rows 2 and 3 hold the first and last two digits of the 4-digit value as numbers, each
        ' written from column 1.
        iVal = Val(Mid(sAvDate, 1, 2))
        For iBit = 1 To 8
            iMaTricC(2, iBit) = 0
        Next iBit
        iBitNow = 1
        bl = True
        Do While bl = True
            If iVal = 0 Then
                bl = False
            Else
                iBit = iVal Mod 2
                If iBit = 0 Then
                    iMaTricC(2, iBitNow) = 0
                Else
                    iMaTricC(2, iBitNow) = 1
                End If
                iVal = Int(iVal / 2)
                If iVal = 2 Then
                    iBitNow = iBitNow + 1
                    If iBitNow = 9 Then iBitNow = 1
                    iMaTricC(2, iBitNow) = 0
                    iBitNow = iBitNow + 1
                    If iBitNow = 9 Then iBitNow = 1
                    iMaTricC(2, iBitNow) = 1
                    bl = False
                End If
                If iVal = 1 Then
                    iBitNow = iBitNow + 1
                    If iBitNow = 9 Then iBitNow = 1
                    iMaTricC(2, iBitNow) = 1
                    bl = False
                End If
            End If
            iBitNow = iBitNow + 1
            If iBitNow = 9 Then iBitNow = 1
        Loop
        sACode = iMaTricC(2, 1) & iMaTricC(2, 2) & iMaTricC(2, 3) &
        iMaTricC(2, 4) & iMaTricC(2, 5) & iMaTricC(2, 6) &
        iMaTricC(2, 7) & iMaTricC(2, 8)
        iVal = Val(Mid(sAvDate, 3, 2))
        For iBit = 1 To 8
            iMaTricC(3, iBit) = 0
        Next iBit
        iBitNow = 1
        bl = True
        Do While bl = True
            If iVal = 0 Then
                bl = False
            Else
                iBit = iVal Mod 2
                If iBit = 0 Then
                    iMaTricC(3, iBitNow) = 0
                Else
                    iMaTricC(3, iBitNow) = 1
                End If
                iVal = Int(iVal / 2)
                If iVal = 2 Then
                    iBitNow = iBitNow + 1
                    If iBitNow = 9 Then iBitNow = 1
                    iMaTricC(3, iBitNow) = 0
                    iBitNow = iBitNow + 1
                    If iBitNow = 9 Then iBitNow = 1
                    iMaTricC(3, iBitNow) = 1
                    bl = False
                End If
                If iVal = 1 Then
                    iBitNow = iBitNow + 1
                    If iBitNow = 9 Then iBitNow = 1
                    iMaTricC(3, iBitNow) = 1
                    bl = False
                End If
            End If
            iBitNow = iBitNow + 1
            If iBitNow = 9 Then iBitNow = 1
        Loop
        sACode = iMaTricC(3, 1) & iMaTricC(3, 2) & iMaTricC(3, 3) &
        iMaTricC(3, 4) & iMaTricC(3, 5) & iMaTricC(3, 6) &
        iMaTricC(3, 7) & iMaTricC(3, 8)
        ' Looks up the entry at 1300 plus the first two digits and spreads its first 5 characters
        ' into rows 1-5, starting at columns 1-5. Ez_GetAuthCode_FindChkCode reaches at most index
        ' 36×36=1296, so these entries lie apart from its range.
        iVal = Val(Mid(sAvDate, 1, 2))
        sChkCodePre2 = iNumMa(iVal + 1300)
        For iX = 1 To 5
            s = Mid(sChkCodePre2, iX, 1)
            iVal = Asc(s)
            For iBit = 1 To 8
                iMaTricD(iX, iBit) = 0
            Next iBit
            iBitNow = iX Mod 8
            If iBitNow = 0 Then iBitNow = 8
            If iX = 9 Then iBitNow = 1
            bl = True
            Do While bl = True
                If iVal = 0 Then
                    bl = False
                Else
                    iBit = iVal Mod 2
                    If iBit = 0 Then
                        iMaTricD(iX, iBitNow) = 0
                    Else
                        iMaTricD(iX, iBitNow) = 1
                    End If
                    iVal = Int(iVal / 2)
                    If iVal = 2 Then
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricD(iX, iBitNow) = 0
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricD(iX, iBitNow) = 1
                        bl = False
                    End If
                    If iVal = 1 Then
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricD(iX, iBitNow) = 1
                        bl = False
                    End If
                End If
                iBitNow = iBitNow + 1
                If iBitNow = 9 Then iBitNow = 1
            Loop
            sACode = iMaTricD(iX, 1) & iMaTricD(iX, 2) & iMaTricD(iX, 3) &
                iMaTricD(iX, 4) & iMaTricD(iX, 5) & iMaTricD(iX, 6) &
                iMaTricD(iX, 7) & iMaTricD(iX, 8)
        Next iX
        ' Entry at 1350 plus the last two digits; its first 2 characters fill matrix E.
        iVal = Val(Mid(sAvDate, 3, 2))
        sChkCodePre2 = iNumMa(iVal + 1350)
        For iX = 1 To 2
            s = Mid(sChkCodePre2, iX, 1)
            iVal = Asc(s)
            For iBit = 1 To 8
                iMaTricE(iX, iBit) = 0
            Next iBit
            iBitNow = iX Mod 8
            If iBitNow = 0 Then iBitNow = 8
            If iX = 9 Then iBitNow = 1
            bl = True
            Do While bl = True
                If iVal = 0 Then
                    bl = False
                Else
                    iBit = iVal Mod 2
                    If iBit = 0 Then
                        iMaTricE(iX, iBitNow) = 0
                    Else
                        iMaTricE(iX, iBitNow) = 1
                    End If
                    iVal = Int(iVal / 2)
                    If iVal = 2 Then
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricE(iX, iBitNow) = 0
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricE(iX, iBitNow) = 1
                        bl = False
                    End If
                    If iVal = 1 Then
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricE(iX, iBitNow) = 1
                        bl = False
                    End If
                End If
                iBitNow = iBitNow + 1
                If iBitNow = 9 Then iBitNow = 1
            Loop
            sACode = iMaTricE(iX, 1) & iMaTricE(iX, 2) & iMaTricE(iX, 3) &
                iMaTricE(iX, 4) & iMaTricE(iX, 5) & iMaTricE(iX, 6) &
                iMaTricE(iX, 7) & iMaTricE(iX, 8)
        Next iX
        ' Entry at 1400 plus the value minus 2000; its first 3 characters fill matrix F.
        iVal = Val(sCadVer) - 2000
        sChkCodePre2 = iNumMa(iVal + 1400)
        For iX = 1 To 3
            s = Mid(sChkCodePre2, iX, 1)
            iVal = Asc(s)
            For iBit = 1 To 8
                iMaTricF(iX, iBit) = 0
            Next iBit
            iBitNow = iX Mod 8
            If iBitNow = 0 Then iBitNow = 8
            If iX = 9 Then iBitNow = 1
            bl = True
            Do While bl = True
                If iVal = 0 Then
                    bl = False
                Else
                    iBit = iVal Mod 2
                    If iBit = 0 Then
                        iMaTricF(iX, iBitNow) = 0
                    Else
                        iMaTricF(iX, iBitNow) = 1
                    End If
                    iVal = Int(iVal / 2)
                    If iVal = 2 Then
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricF(iX, iBitNow) = 0
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricF(iX, iBitNow) = 1
                        bl = False
                    End If
                    If iVal = 1 Then
                        iBitNow = iBitNow + 1
                        If iBitNow = 9 Then iBitNow = 1
                        iMaTricF(iX, iBitNow) = 1
                        bl = False
                    End If
                End If
                iBitNow = iBitNow + 1
                If iBitNow = 9 Then iBitNow = 1
            Loop
            sACode = iMaTricF(iX, 1) & iMaTricF(iX, 2) & iMaTricF(iX, 3) &
                iMaTricF(iX, 4) & iMaTricF(iX, 5) & iMaTricF(iX, 6) &
                iMaTricF(iX, 7) & iMaTricF(iX, 8)
        Next iX

        For iX = 1 To 8
            sChkCodeCalculate_Allow(iX) = 0
            sChkCodeFromChkPre2(8) = ""
        Next iX
        ' Each column sums all 33 rows (10+10+3+5+2+3), so the total runs from 0 to 33.
        For iX = 1 To 8
            For iBit = 1 To 10
                sChkCodeCalculate_Allow(iX) = sChkCodeCalculate_Allow(iX) + iMaTricA(iBit, iX)
            Next iBit
            For iBit = 1 To 10
                sChkCodeCalculate_Allow(iX) = sChkCodeCalculate_Allow(iX) + iMaTricB(iBit, iX)
            Next iBit
            For iBit = 1 To 3
                sChkCodeCalculate_Allow(iX) = sChkCodeCalculate_Allow(iX) + iMaTricC(iBit, iX)
            Next iBit
            For iBit = 1 To 5
                sChkCodeCalculate_Allow(iX) = sChkCodeCalculate_Allow(iX) + iMaTricD(iBit, iX)
            Next iBit
            For iBit = 1 To 2
                sChkCodeCalculate_Allow(iX) = sChkCodeCalculate_Allow(iX) + iMaTricE(iBit, iX)
            Next iBit
            For iBit = 1 To 3
                sChkCodeCalculate_Allow(iX) = sChkCodeCalculate_Allow(iX) + iMaTricF(iBit, iX)
            Next iBit
            ' Odd columns count zeros instead of ones. For example, a sum of 20 becomes 13.
            Select Case iX
                Case 1, 3, 5, 7
                    sChkCodeCalculate_Allow(iX) = 33 - sChkCodeCalculate_Allow(iX)
            End Select
            ' Maps each sum to one character. The table is not one-to-one: 25 and 29 both give
            ' "7", and 24 and 33 both give "X".
            Select Case sChkCodeCalculate_Allow(iX)
                Case 0 : sChkCodeFromChkPre2(iX) = "P"
                Case 1 : sChkCodeFromChkPre2(iX) = "F"
                Case 2 : sChkCodeFromChkPre2(iX) = "K"
                Case 3 : sChkCodeFromChkPre2(iX) = "3"
                Case 4 : sChkCodeFromChkPre2(iX) = "U"
                Case 5 : sChkCodeFromChkPre2(iX) = "A"
                Case 6 : sChkCodeFromChkPre2(iX) = "B"
                Case 7 : sChkCodeFromChkPre2(iX) = "S"
                Case 8 : sChkCodeFromChkPre2(iX) = "D"
                Case 9 : sChkCodeFromChkPre2(iX) = "Q"
                Case 10 : sChkCodeFromChkPre2(iX) = "E"
                Case 11 : sChkCodeFromChkPre2(iX) = "9"
                Case 12 : sChkCodeFromChkPre2(iX) = "6"
                Case 13 : sChkCodeFromChkPre2(iX) = "L"
                Case 14 : sChkCodeFromChkPre2(iX) = "W"
                Case 15 : sChkCodeFromChkPre2(iX) = "M"
                Case 16 : sChkCodeFromChkPre2(iX) = "Y"
                Case 17 : sChkCodeFromChkPre2(iX) = "H"
                Case 18 : sChkCodeFromChkPre2(iX) = "C"
                Case 19 : sChkCodeFromChkPre2(iX) = "T"
                Case 20 : sChkCodeFromChkPre2(iX) = "4"
                Case 21 : sChkCodeFromChkPre2(iX) = "G"
                Case 22 : sChkCodeFromChkPre2(iX) = "Z"
                Case 23 : sChkCodeFromChkPre2(iX) = "8"
                Case 24 : sChkCodeFromChkPre2(iX) = "X"
                Case 25 : sChkCodeFromChkPre2(iX) = "7"
                Case 26 : sChkCodeFromChkPre2(iX) = "V"
                Case 27 : sChkCodeFromChkPre2(iX) = "R"
                Case 28 : sChkCodeFromChkPre2(iX) = "J"
                Case 29 : sChkCodeFromChkPre2(iX) = "7"
                Case 30 : sChkCodeFromChkPre2(iX) = "2"
                Case 31 : sChkCodeFromChkPre2(iX) = "5"
                Case 32 : sChkCodeFromChkPre2(iX) = "N"
                Case 33 : sChkCodeFromChkPre2(iX) = "X"
            End Select
        Next iX
        sACode = ""
        For iX = 1 To 8
            sACode = sACode + sChkCodeFromChkPre2(iX)
        Next iX
        Ez_GetAuthCode = sACode
        iNumMa.Clear() : iNumMa = Nothing
    End Function
    ''' <summary>
    ''' Maps a 2-character segment to a lookup-table entry. Each character becomes a number: "0" is
    ''' 10, "1"-"9" are themselves, and letters of either case are 11-36. The entry at the product
    ''' of the two numbers is returned. Example: "3B" gives 3×12 = index 36.
    ''' </summary>
    Private Function Ez_GetAuthCode_FindChkCode(ByVal sPreCode As String) As String
        Dim sA1, sA2, sAns As String, iA1, iA2 As Integer
        Dim iX As Integer, sCode As String
        Dim iNumMa As ArrayList
        iNumMa = New ArrayList
        For iX = 0 To iGAuthChkCodeMax
            iNumMa.Add("1")
        Next iX
        EzAuth_CodeIni.AuthChkCode_Ini(iNumMa)
        sCode = sPreCode
        ' If the length is not 2, or a character is neither a digit nor a letter, a number stays 0
        ' and index 0 is read.
        If Len(sCode) = 2 Then
            sA1 = Mid(sCode, 1, 1)
            sA2 = Mid(sCode, 2, 1)
            If Asc(sA1) = 48 Then iA1 = 10
            If Asc(sA1) > 48 And Asc(sA1) < 58 Then iA1 = Val(sA1) Else If Asc(UCase(sA1)) > 64 And Asc(UCase(sA1)) < 91 Then iA1 = (Asc(UCase(sA1)) - 64) + 10

            If Asc(sA2) = 48 Then iA2 = 10
            If Asc(sA2) > 48 And Asc(sA2) < 58 Then iA2 = Val(sA2) Else If Asc(UCase(sA2)) > 64 And Asc(UCase(sA2)) < 91 Then iA2 = (Asc(UCase(sA2)) - 64) + 10
        End If
        sAns = iNumMa.Item((iA1) * (iA2))
        iNumMa.Clear() : iNumMa = Nothing
        Ez_GetAuthCode_FindChkCode = sAns
    End Function
    ''' <summary>
    ''' Decodes a 13-character code into an 18-character string: characters 4 and 9 form the
    ''' 2-character segment; character 2 gives a 4-digit value; characters 7 and 12 give a 4-digit
    ''' value; the remaining eight characters form the 8-character code.
    ''' </summary>
    Private Function Ez_GetAuthCode_ChkAuth_FindVerDateRanden(ByVal sACode As String, ByVal sRandan As String, ByVal sCadVer As String, ByVal sAvDate As String, ByVal sAuCode As String) As String
        Dim s1 As String, s2 As String, s3 As String

        s1 = sACode
        s2 = Mid(s1, 4, 1) + Mid(s1, 9, 1)
        sRandan = s2

        ' "X" gives "2008", "Y" gives "2014", and other letters give 2000 plus their alphabet
        ' offset, so "C" gives 2002.
        s2 = Mid(s1, 2, 1)
        Select Case s2
            Case "X" : s3 = sgEzAuth_DrvVerDate
            Case "Y" : s3 = "2014"
            Case Else : s3 = iGAuthChkCodeMax + (Asc(s2) - 65)
        End Select
        sCadVer = s3

        ' "X" gives "15", "Y" gives "21", and other letters give their offset plus 7, padded to
        ' two digits: "A" gives "07" and "D" gives "10".
        s2 = Mid(s1, 7, 1)
        Select Case s2
            Case "X"
                s3 = "15"

            Case "Y"
                s3 = "21"

            Case Else
                s3 = (Asc(s2) - 65) + 7

                If Len(s3) = 1 Then
                    s3 = "0" & s3
                End If

        End Select

        ' "X" appends "09"; other letters append their alphabet position, padded to two digits.
        ' For example, "D" followed by "L" gives "1012".
        s2 = Mid(s1, 12, 1)
        Select Case s2
            Case "X"
                s3 = s3 & "09"

            Case Else
                If (Asc(s2) - 64) < 10 Then
                    s3 = s3 & "0" & (Asc(s2) - 64)
                Else
                    s3 = s3 & "" & (Asc(s2) - 64)
                End If

        End Select

        sAvDate = s3

        ' Characters 1, 3, 5, 6, 8, 10, 11 and 13 form the 8-character code, in that order.
        Dim sCode(7) As String
        sCode(0) = Mid(s1, 1, 1)
        sCode(1) = Mid(s1, 3, 1)
        sCode(2) = Mid(s1, 5, 1)
        sCode(3) = Mid(s1, 6, 1)
        sCode(4) = Mid(s1, 8, 1)
        sCode(5) = Mid(s1, 10, 1)
        sCode(6) = Mid(s1, 11, 1)
        sCode(7) = Mid(s1, 13, 1)
        s2 = String.Concat(sCode)
        sAuCode = s2
        Return sRandan & sCadVer & sAvDate & sAuCode

    End Function
    ''' <summary>
    ''' Returns the 23 characters after the second comma of the line in ezauth.txt whose second
    ''' field matches the address, or "" if the file is missing or no line matches. Every line is
    ''' scanned, so the last match wins.
    ''' </summary>
    Private Function Ez_GetAuthCode_ReadAuthCode_FromTxtFile(ByVal sMdbPath As String, ByVal sMac As String) As String
        Ez_GetAuthCode_ReadAuthCode_FromTxtFile = ""

        Dim iR, iC, iX As Integer, iM As Integer
        Dim MyFile As String, sT() As String
        Dim objF As Object
        MyFile = sMdbPath & "/ezauth.txt"
        If bgEzFile_FileExist(MyFile) = True Then
            objF = bgEzFile_ReadFile(MyFile)
            If TypeName(objF) = "Nothing" Then

            Else
                sT = objF
                Dim sS1, sMacAuthor, sErr As String
                For iR = 0 To UBound(sT)
                    sS1 = Trim(sT(iR))
                    For iC = 1 To Len(sS1)
                        If Mid(sS1, iC, 1) = "," Then
                            iM = iC
                            iC = Len(sS1)
                        End If
                    Next iC
                    ' Characters 7-17 of the field after the first comma, for example
                    ' "CC-DD-EE-FF" from "AA-BB-CC-DD-EE-FF", are prefixed the same way
                    ' EzAuth_GetMacAdd prefixes its addresses, so both sides take the same form.
                    sMacAuthor = Mid(sS1, iM + 7, 11)
                    sMacAuthor = "00-MA-" & sMacAuthor
                    iX = 0
                    For iC = 1 To Len(sS1)
                        If Mid(sS1, iC, 1) = "," Then
                            iX = iX + 1
                            If iX = 2 Then
                                iM = iC
                                iC = Len(sS1)
                            End If
                        End If
                    Next iC
                    ' On a line with a single comma, iM keeps the first comma's position, so the
                    ' text after that comma is taken.
                    sErr = Trim(Mid(sS1, iM + 1, 23))
                    ' The match ignores case, because physical addresses may be written in either
                    ' case.
                    If UCase(sMacAuthor) = UCase(sMac) Then
                        Ez_GetAuthCode_ReadAuthCode_FromTxtFile = sErr
                    End If
                Next iR
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the fixed string "abc" for any arguments.
    ''' </summary>
    Private Function Ez_GetAuthCode_ReadAuthCode(ByVal sMdbPath As String, ByVal sMac As String, ByVal sRecName As String) As String
        Ez_GetAuthCode_ReadAuthCode = "abc"

    End Function
    ''' <summary>
    ''' Collects IPv4-capable adapters whose physical address has 12 characters. It records each one
    ''' in sCarAdd and stores the first three in normalized form. iCarNum is not reset here, so
    ''' repeated calls continue numbering after earlier entries.
    ''' </summary>
    Public Sub EzAuth_GetMacAdd()
        Dim i As Integer, j As Integer, k As Integer
        Dim s1 As String, s2 As String
        Dim network_interfaces As NetworkInterface()
        Dim properties As IPGlobalProperties
        Dim nic As NetworkInterface
        network_interfaces = NetworkInterface.GetAllNetworkInterfaces()
        properties = IPGlobalProperties.GetIPGlobalProperties()
        sgEzAuth_MacAdd1 = ""
        sgEzAuth_MacAdd2 = ""
        sgEzAuth_MacAdd3 = ""
        j = 0
        For Each nic In network_interfaces
            If Not (nic.Supports(NetworkInterfaceComponent.IPv4)) Then
                Continue For
            End If

            s1 = nic.GetPhysicalAddress().ToString()
            s2 = ""
            If Len(s1) = 12 Then
                k = 1
                ' Inserts a dash after every second character except the last. For example,
                ' "001A2B3C4D5E" becomes "00-1A-2B-3C-4D-5E".
                For i = 1 To Len(s1)
                    If k = 1 Then s2 = s2 + Mid(s1, i, 1) _
                        Else If i = 12 Then s2 = s2 + Mid(s1, i, 1) Else s2 = s2 + Mid(s1, i, 1) + "-"
                    k = -k
                Next i
                iCarNum = iCarNum + 1
                sCarAdd(iCarNum) = s2
                ' Replaces the first two octets with "00-MA-". Repeating it leaves the value
                ' unchanged, because characters 7-17 stay the same.
                s2 = "00-MA-" & Mid(s2, 7, 11)
                s2 = "00-MA-" & Mid(s2, 7, 11)
                s2 = "00-MA-" & Mid(s2, 7, 11)
                j = j + 1
                ' The first adapter fills all three fields, the second overwrites fields 2 and 3,
                ' and the third overwrites field 3. Any further adapters change none of them.
                Select Case j
                    Case 1
                        sgEzAuth_MacAdd1 = s2
                        sgEzAuth_MacAdd2 = s2
                        sgEzAuth_MacAdd3 = s2
                    Case 2
                        sgEzAuth_MacAdd2 = s2
                        sgEzAuth_MacAdd3 = s2
                    Case 3
                        sgEzAuth_MacAdd3 = s2
                End Select
            End If
        Next nic
    End Sub

End Module

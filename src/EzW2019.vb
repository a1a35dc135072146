Imports System.Text
Imports ZWCADAPPS = ZwSoft.ZwCAD.ApplicationServices
Imports ZWCADDB = ZwSoft.ZwCAD.DatabaseServices
Imports ZWCADGE = ZwSoft.ZwCAD.Geometry

Imports ZWCADED = ZwSoft.ZwCAD.EditorInput

Module EzFileDir
    Public Function bgEzFile_DirExist(sDir As String) As Boolean
        Dim bResult As Boolean = False
        Dim di As New IO.DirectoryInfo(sDir)
        If di.Exists = True Then
            bResult = True
        Else
            bResult = False
        End If
        di = Nothing
        Return bResult
    End Function
    Public Function bgEzFile_FileExist(sFile As String) As Boolean
        Dim bResult As Boolean = False
        Dim fi As New IO.FileInfo(sFile)
        If fi.Exists = True Then
            bResult = True
        Else
            bResult = False
        End If
        fi = Nothing
        Return bResult
    End Function

    Public Function sgEzFile_CutFileExtName(sFname As String) As String
        Dim i As Integer = 1
        Dim nLenFname As Integer = Len(sFname)
        Dim sName As String = ""
        ' Scans from the end, so the last "." wins unless a "\" or "/" comes first. Setting i to 1
        ' ends the loop. For example, "c:\a\b.dwg" meets "." at position 7 and gives "c:\a\b".
        ' "c:\a.b\c" meets "\" first and comes back unchanged. With no "." or separator, "abc" is
        ' rebuilt character by character as "abc", and "" gives "".
        For i = nLenFname To 1 Step -1
            If Asc(Mid(sFname, i, 1)) = 92 Or Asc(Mid(sFname, i, 1)) = 47 Then '\  /
                sName = sFname
                i = 1
            Else
                If Mid(sFname, i, 1) = "." Then
                    sName = Mid(sFname, 1, i - 1)
                    i = 1
                Else
                    sName = Mid(sFname, i, 1) & sName
                End If
            End If
        Next
        Return sName
    End Function
    Public Function sgEzFile_FilesOfDir(sDir As String, sExt As String, bInCludePath As Boolean, bInCludeExt As Boolean) As String()
        Dim bForAllExt As Boolean
        ' "*" or "" selects every file. Otherwise the extension is compared case-insensitively,
        ' with or without a leading dot, so "dwg" and ".DWG" both become ".DWG".
        If sExt = "*" Or sExt = "" Then bForAllExt = True

        ' Starts with one element, so when nothing matches the result is one element left as
        ' Nothing rather than an empty array.
        Dim sBuf(0) As String
        Dim s_MyExt As String = ""
        If Mid(sExt, 1, 1) <> "." Then s_MyExt = UCase("." & sExt) Else s_MyExt = UCase(sExt)
        Dim di As New IO.DirectoryInfo(sDir)
        Dim AFile() As IO.FileInfo = di.GetFiles
        Dim i_Count As Integer = 0

        Dim dche As IO.FileInfo
        For Each dche In AFile
            If bForAllExt = True Then
                i_Count = i_Count + 1
                ReDim Preserve sBuf(i_Count - 1)
                If bInCludePath = True Then
                    sBuf(i_Count - 1) = dche.FullName
                Else
                    sBuf(i_Count - 1) = dche.Name
                End If

                If bInCludeExt = False Then
                    sBuf(i_Count - 1) = sgEzFile_CutFileExtName(sBuf(i_Count - 1))
                End If
            Else
                If UCase(dche.Extension) = s_MyExt Then
                    i_Count = i_Count + 1
                    ReDim Preserve sBuf(i_Count - 1)
                    If bInCludePath = True Then
                        sBuf(i_Count - 1) = dche.FullName
                    Else
                        sBuf(i_Count - 1) = dche.Name
                    End If

                    If bInCludeExt = False Then
                        sBuf(i_Count - 1) = sgEzFile_CutFileExtName(sBuf(i_Count - 1))
                    End If
                End If
            End If

        Next

        Return sBuf
    End Function
    Public Function bgEzFile_DelFile(sFile As String) As Boolean
        Dim bResult As Boolean = False
        Dim fi As New System.IO.FileInfo(sFile)
        ' Returns True only when the file existed and Delete did not throw.
        If fi.Exists Then fi.Delete() : bResult = True
        Return bResult
    End Function


    ''' <summary>
    ''' Returns Nothing when the file is missing or not readable, and otherwise a String array with
    ''' one entry per line. An empty file gives a one-element array holding Nothing.
    ''' </summary>
    Public Function bgEzFile_ReadFile(sName As String)
        Dim oResult
        Dim fs As System.IO.FileStream
        Dim ia_Result(0) As String
        oResult = Nothing

        If bgEzFile_FileExist(sName) = True Then
            fs = New System.IO.FileStream(sName, IO.FileMode.Open, IO.FileAccess.Read)
            If fs.CanRead = True Then
                Using sr As New IO.StreamReader(fs, Encoding.Default)
                    Dim index As Integer = -1

                    ' Peek returns -1 at end of stream, so every line, including a last line with
                    ' no line break, is read.
                    Do Until sr.Peek = -1
                        index += 1
                        ReDim Preserve ia_Result(index)
                        ia_Result(index) = sr.ReadLine
                    Loop

                    sr.Close()
                    oResult = ia_Result
                End Using
            End If
        End If

        Return oResult
    End Function
    Public Function bgEzFile_CopyFile(sFmName As String, sToName As String, bOverRide As Boolean) As Boolean
        Dim bResult As Boolean = False
        Dim sToDir As String

        If bgEzFile_FileExist(sFmName) = True Then
            sToDir = System.IO.Path.GetDirectoryName(sToName)


            ' Copies only when the source exists and the target folder already exists. CopyTo
            ' throws if the target file exists and bOverRide is False.
            If System.IO.Directory.Exists(sToDir) Then

                Dim myFileInfo As New IO.FileInfo(sFmName)
                myFileInfo.CopyTo(sToName, bOverRide)
                myFileInfo = Nothing
                bResult = True
            Else
                bResult = False
            End If
        Else
            bResult = False
        End If
        Return bResult
    End Function

    Public Function bgEzFile_ReadTxtFile(sFname As String) As List(Of String)
        Dim fi2 As IO.FileInfo
        Dim xList As New List(Of String)
        fi2 = New IO.FileInfo(sFname)
        If fi2.Exists = True Then
            ' Reads as Big5. A missing file gives an empty list.
            Dim x2 As New IO.StreamReader(sFname, System.Text.Encoding.GetEncoding("BIG5"))
            Do While x2.Peek >= 0
                xList.Add(x2.ReadLine())
            Loop
            x2.Close()
        End If

        Return xList
    End Function
    Public Sub bgEzFile_WriteTxtFile(sFname As String, Lst As List(Of String))
        Try
            ' The False argument truncates any existing file. Any failure shows a message box
            ' naming the file instead of throwing.
            Dim x2 As New IO.StreamWriter(sFname, False, System.Text.Encoding.GetEncoding("Big5"))
            For Each s As String In Lst
                x2.WriteLine(s)
            Next
            x2.Flush()
            x2.Close()
        Catch ex As Exception
            MsgBox(sFname & " 路徑無法製作檔案 !!")
        End Try
    End Sub
    Public Sub bgEzFile_AppendTxtFile(sFname As String, Lst As List(Of String))
        Try
            ' The True argument appends to the file, creating it if absent. Errors are handled as
            ' in bgEzFile_WriteTxtFile.
            Dim x2 As New IO.StreamWriter(sFname, True, System.Text.Encoding.GetEncoding("Big5"))
            For Each s As String In Lst
                x2.WriteLine(s)
            Next
            x2.Flush()
            x2.Close()
        Catch ex As Exception
            MsgBox(sFname & " 路徑無法製作檔案 !!")
        End Try
    End Sub

End Module


Module EzUtl
    ''' <summary>
    ''' Returns the path with each "/" and "\" as the system's directory separator: "\" on Windows
    ''' and "/" on Linux.
    ''' </summary>
    Public Function EzUtl_ChkFileBackSlash(sFname As String) As String
        ' Every "\" first becomes "/", then every "/" becomes the system separator. For example,
        ' "a\b/c" becomes "a/b/c", then "a\b\c" on Windows.
        Return sFname.Replace("\"c, "/"c).Replace("/"c, IO.Path.DirectorySeparatorChar)
    End Function
End Module


Module EzIni
    Public Sub EzIni_Start()
        Dim bFind As Boolean
        Dim sPaths As String = "c:/ezw2019/support;c:/ez2019/lsp"
        Dim i As Integer
        Dim nLen As Integer = Len(sPaths)
        bFind = False
        Dim sMyPath As String = ""
        ' sEzApr is cleared before the search, but sEzAprU keeps any earlier value.
        sEzApr = ""
        For i = 1 To nLen
            If bFind = False Then
                If Mid(sPaths, i, 1) = ";" Then
                    If sMyPath <> "" Then
                        bFind = EzIni_Start_FindIniFile(sMyPath)
                        ' Setting i to nLen ends the loop, so later folders are skipped once
                        ' ez.ini is found.
                        If bFind = True Then i = nLen
                    End If
                    sMyPath = ""
                Else
                    sMyPath = sMyPath & Mid(sPaths, i, 1)
                End If
            End If
        Next

        ' The last folder has no trailing ";", so it is tried here when no earlier folder had
        ' ez.ini.
        If sMyPath <> "" And bFind = False Then
            bFind = EzIni_Start_FindIniFile(sMyPath)
        End If
    End Sub

    Private Function EzIni_Start_FindIniFile(sPath As String) As Boolean
        ' "/" as in the folder list: Windows accepts it, and Mono finds the file with it.
        Dim sIniFile As String = sPath & "/ez.ini"
        Dim oResult

        ' Returns True whenever ez.ini exists, even if it could not be read.
        If EzFileDir.bgEzFile_FileExist(sIniFile) = True Then
            oResult = EzFileDir.bgEzFile_ReadFile(sIniFile)
            If TypeName(oResult) <> "Nothing" Then
                Dim saResult As String() = oResult
                Dim i As Integer
                Dim sLine As String
                Dim nLen As Integer
                Dim n As Integer
                Dim sKEY As String
                Dim sValue As String
                Dim bTemp As Boolean
                For i = 0 To saResult.Length - 1
                    sLine = Trim(saResult(i))
                    ' Skips blank lines and lines starting with "#". Trim turns a Nothing entry
                    ' from an empty file into "", so that entry is skipped too.
                    If Len(sLine) = 0 Or Mid(sLine, 1, 1) = "#" Then GoTo MyNext
                    nLen = Len(sLine)
                    sKEY = ""
                    sValue = ""
                    bTemp = False
                    ' Text before the first "=" is the key and text after it is the value. Every
                    ' "=" is dropped, so "a=b=c" gives key "a" and value "bc". A line with no "="
                    ' gives the whole line as key and an empty value. Spaces beside "=" stay in
                    ' key and value, and a key with a trailing space matches no case.
                    For n = 1 To nLen
                        If Mid(sLine, n, 1) = "=" Then
                            bTemp = True
                        Else
                            If bTemp = True Then
                                sValue = sValue & Mid(sLine, n, 1)
                            Else
                                sKEY = sKEY & Mid(sLine, n, 1)
                            End If
                        End If
                    Next

                    EzIni_Start_FindIniFile_ChkVal(sKEY, sValue)
MyNext:
                Next
            End If
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' False until a "network" line sets it. It persists across lines, so it only affects
    ''' "networkpath" lines read after it.
    ''' </summary>
    Private bGetNetWork As Boolean
    ''' <summary>
    ''' The folder set by ez.ini: sEzApr by localpath or networkpath, sEzAprU by localpath only.
    ''' </summary>
    Public sEzApr As String, sEzAprU As String
    Private Sub EzIni_Start_FindIniFile_ChkVal(S1 As String, S2 As String)
        ' Keys match case-insensitively, and unknown keys are ignored. "localpath" always applies,
        ' so whichever of localpath or an enabled networkpath comes later decides sEzApr.
        Select Case LCase(S1)
            Case "network"
                ' Val reads the leading number, so "network=1" enables it, while "network=0" or
                ' "network=abc" disables it.
                If Val(S2) = 0 Then
                    bGetNetWork = False
                Else
                    bGetNetWork = True
                End If
            Case "networkpath"
                If bGetNetWork = True Then
                    sEzApr = S2
                    EzAuth.sgEzCadAuth_AppPath = S2
                    EzAuth.sgEzCadAuth_AppPath_NetWork = S2
                End If
            Case "localpath"
                sEzApr = S2
                EzAuth.sgEzCadAuth_AppPath = S2
                EzAuth.sgEzCadAuth_AppPath_Local = S2
                sEzAprU = S2
        End Select
    End Sub


End Module

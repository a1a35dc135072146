' Registers three ZwCAD commands that share module-level state: each command that checks
' authorization first clears sCarAdd and resets iCarNum, then runs EzIni_Start before calling
' Ez_AuthMain. ezdd_5 tries Ez_AuthMain against the local path and then the network path, and
' reports the result through the useri5 system variable as 5 or 0. EzDd_6 stores a random number
' in userr5. Ezapp copies support/app.dll to app.vls and queues a Lisp load of it.
Imports ZwSoft.ZwCAD.Runtime
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.DatabaseServices
Imports ZwSoft.ZwCAD.Geometry

Public Class Class1

    <CommandMethod("ez_psatir_ARX")>
    Public Sub ez_psatir_ARX()

        Call EzPstair_Sub.EzPstair_Main()

    End Sub


    <CommandMethod("ezdd_5")>
    Public Sub Ezdd_5()
        '
        ' 變更指令ezdd_5_car
        '
        Dim bBool As Boolean
        Dim I As Integer
        For I = 1 To 10
            sCarAdd(I) = ""
        Next I
        '
        Call EzIni_Start()
        '
        iCarNum = 0         ' 代碼表
        '
        sgEzCadAuth_AppPath_Temp = sgEzCadAuth_AppPath
        ' The shared path is swapped so Ez_AuthMain reads the local setting; the saved copy is
        ' restored after both attempts, whatever they return.
        sgEzCadAuth_AppPath = sgEzCadAuth_AppPath_Local
        '
        bBool = Ez_AuthMain()
        '
        If Not bBool Then
            ' Reached only when the local attempt fails.
            sgEzCadAuth_AppPath = sgEzCadAuth_AppPath_NetWork
            bBool = (Ez_AuthMain())
        End If
        '
        sgEzCadAuth_AppPath = sgEzCadAuth_AppPath_Temp
        '
        If bBool Then
            Application.SetSystemVariable("useri5", 5)
        Else
            '
            If sCarAdd(1) <> "" Then
                ' A message appears only if sCarAdd(1) was filled during the checks; useri5 is
                ' reset to 0 either way.
                MsgBox("請檢查 " & sCarAdd(1) & " 授權 !!")
            End If
            '
            Application.SetSystemVariable("useri5", 0)
            Exit Sub
            '
        End If
        '
    End Sub
    <CommandMethod("EzDd_6")>
    Public Sub EzDd_6()
        '
        ' Alt+6
        '
        Dim rVal As Double
        ' Seeding from the timer makes repeated runs give different values in the range 0 to just
        ' under 1.
        Randomize()
        rVal = Rnd()
        Application.SetSystemVariable("userr5", rVal)
    End Sub


    <CommandMethod("Ezapp")>
    Public Sub Ezapp()
        '
        Dim sScript As String
        Dim sFname As String
        Dim sFname2 As String
        Dim bBool As Boolean
        '
        Dim ActiveDoc As Document
        '
        Dim I As Integer
        For I = 1 To 10
            sCarAdd(I) = ""
        Next I
        '
        Call EzIni_Start()
        '
        iCarNum = 0         ' 代碼表
        '
        bBool = Ez_AuthMain()
        '
        sFname = sEzAprU & "/support/app.dll"
        '
        sFname = EzUtl_ChkFileBackSlash(sFname)
        '
        '
        sFname2 = sEzAprU & "/support/app.vls"
        '
        sFname2 = EzUtl_ChkFileBackSlash(sFname2)
        '
        Try
            ' Overwrite is on, so an existing app.vls is replaced; a failed copy ends the command
            ' before any load is queued.
            My.Computer.FileSystem.CopyFile(sFname, sFname2, True)

        Catch ex As System.Exception

            MsgBox("請檢查 ez.ini path 設定 err code=001")
            Exit Sub
        End Try
        '
        '
        sScript = "(load" & Chr(34) & "app" & Chr(34) & ") "

        Try
            ActiveDoc = Application.DocumentManager.MdiActiveDocument
            ' Queues the text (load"app") on the command line, and the trailing space submits it.
            ActiveDoc.SendStringToExecute(sScript, True, False, False)
        Catch ex As ZwSoft.ZwCAD.Runtime.Exception

        End Try

        '
    End Sub
End Class

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the commands as the stand-in host runs them, from a working folder laid out as the user's
''' C: drive. The tests share the plug-in's module state and the working folder, so they run one
''' at a time.
''' </summary>
Friend Module Host

    ''' <summary>A new working folder holding c:/ezw2019/support/ez.ini with sIni in it.</summary>
    Friend Sub NewDrive(Optional sIni As String = "localpath=c:/ezw2019")
        Dim sDrive As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(sDrive, "c:/ezw2019/support"))
        File.WriteAllText(Path.Combine(sDrive, "c:/ezw2019/support/ez.ini"), sIni)
        Environment.CurrentDirectory = sDrive
    End Sub

    ''' <summary>Types the lines into the host with the plug-in loaded, and returns what it printed.</summary>
    Friend Function Run(ParamArray sLines As String()) As String
        Dim oldIn As TextReader = Console.In, oldOut As TextWriter = Console.Out
        Dim printed As New StringWriter
        Console.SetIn(New StringReader(String.Join(vbLf, sLines)))
        Console.SetOut(printed)
        Try
            ZwCadHost.Main({GetType(EzW2019.Class1).Assembly.Location})
        Finally
            Console.SetIn(oldIn)
            Console.SetOut(oldOut)
        End Try
        Return printed.ToString()
    End Function

    ''' <summary>
    ''' Starts a timer that hands each form the command opens, in turn, to the next action; the
    ''' timer fires inside the form's modal loop. Disposing of it stops it.
    ''' </summary>
    Friend Function OnForms(ParamArray actions As Action(Of Form)()) As IDisposable
        Dim pending As New Queue(Of Action(Of Form))(actions)
        Dim lastForm As Form = Nothing
        Dim tick As New Timer With {.Interval = 100}
        AddHandler tick.Tick,
            Sub()
                If pending.Count = 0 OrElse Application.OpenForms.Count = 0 Then Return
                Dim openForm As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                If openForm Is lastForm Then Return
                lastForm = openForm
                pending.Dequeue()(openForm)
            End Sub
        tick.Start()
        Return tick
    End Function

    ''' <summary>The text of an open message box, which Mono keeps in the form's msgbox_text.</summary>
    Friend Function MessageOf(fBox As Form) As String
        Return CStr(fBox.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or
            Reflection.BindingFlags.Instance).GetValue(fBox))
    End Function

End Module

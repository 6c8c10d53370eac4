' The tests of DorbeTra, run by tests/run on an X display of their own. Most drive the program that
' ./start runs, with xdotool, and judge it by what it does: its windows, the URLs that the stand-in
' browser prints, its exit code. The icon tests call Form1 in this process. The last line counts them.
Module Tests
    ''' <summary>
    ''' Four levels up from the build output folder; ./start and the built program are found from
    ''' here.
    ''' </summary>
    ReadOnly Root As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    ''' <summary>
    ''' Counted by Check; Main turns them into the summary line and the exit code.
    ''' </summary>
    Dim passed, failed As Integer

    Function Main() As Integer
        Check("start: the window shows and the program keeps running", AddressOf StartShowsWindow)
        Check("renamed copy: two message boxes, then exit 255 with no window", AddressOf RenamedCopyExits)
        Check("second copy: one message box, then exit 255; the first runs on", AddressOf SecondCopyExits)
        Check("Start opens each number from start to end, (number) in any case", AddressOf StartOpensRange)
        Check("the fields keep start below end", AddressOf FieldsKeepStartBelowEnd)
        Check("Start opens nothing for a bad URL or range, or without (number)", AddressOf StartChecks)
        Check("Extract_Icon gives the large or the small icon, Nothing for no file", AddressOf ExtractIconSizes)
        Check("ExtractIcon throws Win32Exception for no file", AddressOf ExtractIconThrowsForNoFile)
        Console.WriteLine($"{passed} passed, {failed} failed")
        ' The process exits with 0 only when every check passed, and with 1 otherwise.
        Return If(failed = 0, 0, 1)
    End Function

    ''' <summary>
    ''' Any exception from the test counts as a failure, and its message is printed. That includes a
    ''' timeout from WaitUntil and a mismatch from Expect. The remaining checks still run.
    ''' </summary>
    Sub Check(name As String, test As Action)
        Try
            test()
            passed += 1
            Console.WriteLine("PASS " & name)
        Catch e As Exception
            failed += 1
            Console.WriteLine("FAIL " & name & ": " & e.Message)
        End Try
    End Sub

    Sub Expect(actual As Object, expected As Object, what As String)
        ' Shared Object.Equals compares boxed values by value, so Integer 255 matches an exit code
        ' of 255, two Sizes match by width and height, and Nothing matches Nothing.
        If Not Equals(actual, expected) Then Throw New Exception($"{what}: expected {expected}, got {actual}")
    End Sub

    Sub WaitUntil(what As String, condition As Func(Of Boolean))
        ' Polls every 100 ms for at most 60 seconds, then throws, which Check records as a
        ' failure.
        Dim deadline = DateTime.Now.AddSeconds(60)
        Do Until condition()
            If DateTime.Now > deadline Then Throw New Exception("timed out waiting for " & what)
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Function Xdotool(arguments As String) As String
        Using tool = Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Reads all output before WaitForExit, so a full pipe cannot leave both processes
            ' waiting on each other.
            Dim output = tool.StandardOutput.ReadToEnd()
            tool.WaitForExit()
            Return output
        End Using
    End Function

    ' The ids of the shown windows whose name matches: the form and each message box are named
    ' DorbeTra, an OK button OK, and the label over the URL on the main window starts with URL.
    Function Shown(pattern As String) As String()
        ' Each id is printed on its own line; dropping empty entries makes no match an empty array
        ' rather than one blank id.
        Return Xdotool($"search --onlyvisible --name ""{pattern}""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ' Waits for a message box other than the last one and clicks its OK.
    Function ClickOk(Optional last As String = Nothing) As String
        Dim ok As String = Nothing
        WaitUntil("a message box", Function()
                                       ' Skipping the last id keeps a box that was just clicked,
                                       ' but not yet closed, from being clicked again. The
                                       ' returned id is what a caller passes next time.
                                       ok = Shown("^OK$").FirstOrDefault(Function(id) id <> last)
                                       Return ok IsNot Nothing
                                   End Function)
        ' The offset 10,10 is relative to the button's own window, so the click lands inside it.
        Xdotool($"mousemove --window {ok} 10 10 click 1")
        Return ok
    End Function

    ' A copy of DorbeTra started by ./start, or by mono on another file; what it prints is kept.
    Class App
        Implements IDisposable
        ReadOnly Started As Process
        ReadOnly Printed As New List(Of String)
        Public Form As String

        Sub New(Optional renamed As String = Nothing)
            ' Without a path, the start script runs with no arguments. With one, mono runs that
            ' file directly.
            Dim info = New ProcessStartInfo(If(renamed Is Nothing, IO.Path.Combine(Root, "start"), "mono"), If(renamed, "")) With {
                .UseShellExecute = False, .RedirectStandardOutput = True}
            ' The child does not inherit the BROWSER setting of the shell that runs the tests.
            info.EnvironmentVariables.Remove("BROWSER")
            Started = Process.Start(info)
            AddHandler Started.OutputDataReceived, Sub(sender, e)
                                                       ' Data is Nothing once the stream ends, so nothing
                                                       ' is added for it.
                                                       If e.Data Is Nothing Then Return
                                                       ' The handler runs on a reader thread while
                                                       ' ExpectOpened copies the list, so both take the
                                                       ' same lock.
                                                       SyncLock Printed
                                                           Printed.Add(e.Data)
                                                       End SyncLock
                                                   End Sub
            Started.BeginOutputReadLine()
        End Sub

        ' Waits for the main window: the only form shown, with its URL label.
        Function WithWindow() As App
            ' A message box is also named DorbeTra, so requiring exactly one DorbeTra window means
            ' no box is open. The id is kept in Form for Click.
            WaitUntil("the main window", Function() Shown("^URL").Length = 1 AndAlso Shown("^DorbeTra$").Length = 1)
            Form = Shown("^DorbeTra$")(0)
            Return Me
        End Function

        Function ExitCode() As Integer
            WaitUntil("the exit", Function() Started.HasExited)
            Return Started.ExitCode
        End Function

        ReadOnly Property Running As Boolean
            Get
                Return Not Started.HasExited
            End Get
        End Property

        Sub Click(x As Integer, y As Integer)
            ' Coordinates are relative to the main window found by WithWindow, so WithWindow must
            ' run before any click.
            Xdotool($"mousemove --window {Form} {x} {y} click 1")
        End Sub

        Sub SetStart(value As Integer)
            SetNumber(20, value)
        End Sub

        Sub SetEnd(value As Integer)
            SetNumber(56, value)
        End Sub

        Sub SetNumber(y As Integer, value As Integer)
            Click(100, y)
            ' End followed by shift+Home selects the whole field, so the typed number replaces the
            ' old one.
            Xdotool("key End shift+Home")
            Xdotool($"type {value}")
            ' Tab moves focus off the field before the next step. FieldsKeepStartBelowEnd depends
            ' on the other field having been adjusted by then.
            Xdotool("key Tab")
        End Sub

        Sub SetUrl(url As String)
            Click(100, 154)
            Xdotool("key ctrl+a")
            ' The quotes keep the URL as one argument, even with ? or parentheses in it.
            Xdotool($"type ""{url}""")
        End Sub

        Sub Start()
            Click(600, 180)
        End Sub

        ' Waits until the browser has printed as many URLs as all expected so far, then compares them.
        Sub ExpectOpened(ParamArray urls As String())
            ' Printed keeps every line since the program started, so each call must list all pages
            ' so far. Both sides are sorted ordinally, so the order of opening does not matter:
            ' /10, /11, /3, /4 sort that way because '1' comes before '3'.
            Dim expected = urls.OrderBy(Function(url) url, StringComparer.Ordinal).ToArray()
            WaitUntil("the pages", Function() Printed.Count >= expected.Length)
            Dim opened As String()
            SyncLock Printed
                opened = Printed.OrderBy(Function(url) url, StringComparer.Ordinal).ToArray()
            End SyncLock
            Expect(String.Join(" ", opened), String.Join(" ", expected), "pages opened")
        End Sub

        Sub Dispose() Implements IDisposable.Dispose
            ' Killing and waiting ensures this copy's windows are gone before the next test
            ' searches for windows.
            If Not Started.HasExited Then Started.Kill()
            Started.WaitForExit()
        End Sub
    End Class

    Sub StartShowsWindow()
        Using app = New App().WithWindow()
            Expect(app.Running, True, "running")
        End Using
    End Sub

    Sub RenamedCopyExits()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        Dim copy = IO.Path.Combine(folder, "Renamed.exe")
        ' Under another name in a fresh folder, the program shows two boxes and no main window, as
        ' checked below.
        IO.File.Copy(IO.Path.Combine(Root, "src/bin/Debug/net48/DorbeTra.exe"), copy)
        Try
            ' The Using block ends before Finally, so the copy has stopped before its folder is
            ' deleted.
            Using app As New App(copy)
                Dim first = ClickOk()
                Expect(Shown("^URL").Length, 0, "main windows shown")
                ClickOk(first)
                Expect(app.ExitCode(), 255, "exit code")
                Expect(Shown("^URL").Length, 0, "main windows shown")
            End Using
        Finally
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

    Sub SecondCopyExits()
        ' The first copy's window is shown before the second copy starts, so the single box
        ' belongs to the second.
        Using first = New App().WithWindow(), second As New App()
            ClickOk()
            Expect(second.ExitCode(), 255, "exit code of the second")
            Expect(first.Running, True, "first running")
            Expect(Shown("^URL").Length, 1, "main windows shown")
        End Using
    End Sub

    Sub StartOpensRange()
        Using app = New App().WithWindow()
            app.SetStart(3)
            app.SetEnd(5)
            ' (NUMBER) is replaced in upper case, while (x) stays as typed. Start 3 to end 5 is
            ' inclusive, which gives three pages.
            app.SetUrl("https://example.test/p/(NUMBER)?q=(x)")
            app.Start()
            app.ExpectOpened("https://example.test/p/3?q=(x)", "https://example.test/p/4?q=(x)", "https://example.test/p/5?q=(x)")
        End Using
    End Sub

    Sub FieldsKeepStartBelowEnd()
        Using app = New App().WithWindow()
            app.SetStart(10)
            app.Start()
            ' Start 10 opens 10 and 11, so end was moved above start. Setting end to 4 then moves
            ' start down to 3.
            app.ExpectOpened("http://testasdf.com/10", "http://testasdf.com/11")
            app.SetEnd(4)
            app.Start()
            app.ExpectOpened("http://testasdf.com/10", "http://testasdf.com/11", "http://testasdf.com/3", "http://testasdf.com/4")
        End Using
    End Sub

    ' A check that opens nothing shows before pages that are opened after it.
    Sub StartChecks()
        Using app = New App().WithWindow()
            app.SetUrl("example.test/(number)")
            app.Start()
            ' A URL with no scheme gives a box and opens nothing.
            ClickOk()
            app.SetUrl("http://example.test/page")
            app.Start()
            app.SetStart(100000)
            app.Start()
            ' One of the two Starts before this shows a box. Only one box is clicked here, and the
            ' final check finds none left.
            ClickOk()
            app.SetUrl("http://example.test/(number)")
            app.SetStart(99999)
            app.Start()
            ' Exactly two lines were printed, so none of the earlier Starts opened a page.
            app.ExpectOpened("http://example.test/100000", "http://example.test/99999")
            Expect(Shown("^OK$").Length, 0, "message boxes shown")
        End Using
    End Sub

    Sub ExtractIconSizes()
        Dim program = GetType(Form1).Assembly.Location
        ' This runs in this process, using the first icon of the test's own program file: 32 by 32
        ' when large is asked for, 16 by 16 otherwise.
        Expect(Form1.Extract_Icon(program, 0, True).Size, New Drawing.Size(32, 32), "large icon")
        Expect(Form1.Extract_Icon(program, 0, False).Size, New Drawing.Size(16, 16), "small icon")
        Expect(Form1.Extract_Icon(program & ".none", 0, True), Nothing, "icon of no file")
    End Sub

    Sub ExtractIconThrowsForNoFile()
        Try
            Form1.ExtractIcon(GetType(Form1).Assembly.Location & ".none")
        Catch e As ComponentModel.Win32Exception
            ' Only a Win32Exception passes this test. Any other exception reaches Check as a
            ' failure, and no exception at all falls through to the throw below.
            Return
        End Try
        Throw New Exception("no Win32Exception")
    End Sub
End Module

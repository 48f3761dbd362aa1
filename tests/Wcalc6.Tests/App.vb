''' <summary>
''' Drives the built Wcalc6.exe under Mono on the display named in DISPLAY, as a user would:
''' xdotool finds windows by their text, clicks buttons and types into the dialog boxes.
''' </summary>
Module App
    Public Const Data As String = "data"

    Function Tool(name As String, args As String) As String
        Dim info As New ProcessStartInfo(name, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(info)
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return out
        End Using
    End Function

    Function Shows(pattern As String) As Boolean
        Return Tool("xdotool", "search --onlyvisible --name """ & pattern & """").Trim() <> ""
    End Function

    ''' <summary>Polls until a visible window's name matches the pattern; returns its id.</summary>
    Function WaitWindow(pattern As String, Optional seconds As Integer = 60) As String
        Dim until = DateTime.Now.AddSeconds(seconds)
        Do
            Dim ids = Tool("xdotool", "search --onlyvisible --name """ & pattern & """").Trim()
            If ids <> "" Then
                ' With no window manager the keys go to the window under the pointer.
                Dim id = ids.Split(ControlChars.Lf)(0)
                Tool("xdotool", "mousemove --window " & id & " 1 1")
                Threading.Thread.Sleep(300)
                Return id
            End If
            If DateTime.Now > until Then Throw New TimeoutException("No window " & pattern)
            Threading.Thread.Sleep(200)
        Loop
    End Function

    Sub WaitGone(pattern As String)
        Dim until = DateTime.Now.AddSeconds(60)
        Do While Shows(pattern)
            If DateTime.Now > until Then Throw New TimeoutException("Window stays: " & pattern)
            Threading.Thread.Sleep(200)
        Loop
        Threading.Thread.Sleep(300)
    End Sub

    Sub Click(text As String)
        Tool("xdotool", "mousemove --window " & WaitWindow("^" & text & "$") & " 10 8 click 1")
    End Sub

    Sub Keys(keys As String)
        Tool("xdotool", "key " & keys)
    End Sub

    Sub TypeText(text As String)
        Tool("xdotool", "type """ & text & """")
    End Sub

    ''' <summary>A new folder holding the named file, written from lines or copied from data/.</summary>
    Function Input(name As String, Optional lines As IEnumerable(Of String) = Nothing) As String
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "wcalc6-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Dim file = IO.Path.Combine(dir, name)
        If lines Is Nothing Then
            IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Data, name), file)
        Else
            IO.File.WriteAllLines(file, lines)
        End If
        Return file
    End Function

    ''' <summary>
    ''' Starts the program, picks the file in the open dialog (a .txt as "Ascii File") and gives
    ''' the output root "out".
    ''' </summary>
    Function Start(file As String) As Process
        Dim exe = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Wcalc6.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False, .WorkingDirectory = IO.Path.GetDirectoryName(file),
            .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim said As New Text.StringBuilder
        Dim p = Process.Start(info)
        ' Mono's messages are read as they come, so a full pipe never stops the program.
        AddHandler p.OutputDataReceived, Sub(sender, e) said.AppendLine(e.Data)
        AddHandler p.ErrorDataReceived, Sub(sender, e) said.AppendLine(e.Data)
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        Try
            WaitWindow("^Open$")
            TypeText(file)
            If file.EndsWith(".txt") Then Keys("Tab Down")
            Keys("Return")
            WaitWindow("^Enter Output File Name Root$")
            Keys("ctrl+a")
            TypeText("out")
            Keys("Return")
            WaitGone("^Enter Output File Name Root$")
        Catch ex As TimeoutException
            If Not p.HasExited Then p.Kill()
            Throw New TimeoutException(ex.Message & "; the program said: " & said.ToString(), ex)
        End Try
        Return p
    End Function

    ''' <summary>
    ''' Waits for the estimate, going on to a second dimension when asked, then OK, the message
    ''' naming the output files, and the end.
    ''' </summary>
    Sub Finish(p As Process)
        WaitWindow("Execution Completed for Dimension|^First Dimension Solution$")
        If Shows("^First Dimension Solution$") Then
            Keys("Return")
            WaitWindow("Execution Completed for Dimension 2")
        End If
        Click("OK")
        WaitWindow("^Wcalc6$")
        Keys("Return")
        If Not p.WaitForExit(60000) Then Throw New TimeoutException("Wcalc6 did not end")
    End Sub

    ''' <summary>Starts the program on the file and takes the steps; ends it if they do not.</summary>
    Sub Drive(file As String, steps As Action(Of Process))
        Using p = Start(file)
            Try
                steps(p)
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Runs the file: the steps before the period is chosen, the period, Select, the options, OK.
    ''' Returns the .log.
    ''' </summary>
    Function Run(file As String, Optional period As String = "Annual", Optional options As Action = Nothing, Optional before As Action = Nothing) As String
        Drive(file, Sub(p)
                        If before IsNot Nothing Then before()
                        Click(period)
                        Click("Select")
                        If options IsNot Nothing Then options()
                        Click("OK")
                        Finish(p)
                    End Sub)
        Return Output(file, ".log")
    End Function

    Function Output(file As String, ext As String) As String
        Return IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetDirectoryName(file), "out" & ext))
    End Function

    Function CsvLines(file As String) As String()
        Return Output(file, ".Csv").Split({ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' Three items, March and September of 2000 to 2007, in a scrambled order; tax falls while
    ''' the others rise. Cases cycle through empty, 0 and 500.
    ''' </summary>
    Function Trend(delim As String, header As Boolean) As List(Of String)
        Dim lines As New List(Of String)
        Dim items = {"guns", "tax", "health"}
        For k As Integer = 0 To 47
            Dim n = (k * 17) Mod 48
            Dim item = n Mod 3, yr = 2000 + n \ 6, mo = If((n \ 3) Mod 2 = 0, 3, 9)
            Dim value = 50 + If(item = 1, -2, 2) * (yr - 2000 + mo / 12) + (n Mod 5) * 0.3
            Dim cases = {"", "0", "500"}(n Mod 3)
            lines.Add(String.Join(delim, items(item), String.Format("{0}-{1:00}-15", yr, mo), value.ToString("0.0", Globalization.CultureInfo.InvariantCulture), cases))
        Next
        If header Then lines.Insert(0, String.Join(delim, "variable", "date", "value", "n"))
        Return lines
    End Function
End Module

' One display and one keyboard: the program's runs must not overlap.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The jobs of the program, each run from its start as a user runs it.</summary>
Public Class JobTests

    <Fact>
    Public Sub StartShowsTheCaseCountOfATextFile()
        ' WaitWindow blocks until a window titled exactly Select exists, and only then is the
        ' count label looked for, so the check cannot run before the program has shown the window.
        Drive(Input("mood.txt", Trend(",", True)), Sub(p)
                                                       WaitWindow("^Select$")
                                                       Assert.True(Shows("^ 48 Cases$"))
                                                   End Sub)
    End Sub

    <Fact>
    Public Sub CancelInTheOpenDialogEndsTheProgram()
        ' The program is started here without Drive and with the executable as its only argument,
        ' so no input file is named and the test waits for a window titled Open.
        Dim exe = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Wcalc6.exe")
        ' The executable path is wrapped in quotes so that a base directory containing spaces
        ' reaches mono as one argument; UseShellExecute False starts mono as a plain process whose
        ' exit code can be read.
        Using p = Process.Start(New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False})
            Try
                WaitWindow("^Open$")
                Keys("Escape")
                ' The thirty-second bound turns a program that stays open into a failed assertion
                ' rather than a test that never ends.
                Assert.True(p.WaitForExit(30000))
                Assert.Equal(0, p.ExitCode)
            Finally
                ' A program still running after a failed assertion is killed so that it does not
                ' keep the shared display and keyboard for the next test.
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TextFileIsReadWhole_UnsortedAndCaseWeighted()
        ' Tab delimited, no header, US dates and one with dots, lines in reverse order. Item a's 2000 is 50 with 100
        ' cases and 60 with 300 cases, so 57.5; empty and 0 counts are 1000 each.
        Dim lines As New List(Of String) From {
            "a	03/01/2000	50	100", "a	09/01/2000	60	300", "a	06/15/2001	60	", "a	06/15/2002	62.5	0", "a	06/15/2003	70	",
            "b	06/15/2000	40	", "b	06/15/2001	42	", "b	2002.06.15	45	", "b	06/15/2003	41	",
            "c	06/15/2000	30	", "c	06/15/2001	35	", "c	06/15/2002	33	", "c	06/15/2003	38	"}
        ' Reversing the list makes the lines reach the reader newest first, so the expected
        ' results cannot depend on the input being in date order.
        lines.Reverse()
        Dim log = Run(Input("tab.txt", lines))
        Assert.Contains("13 records after date scan", log)
        Assert.Contains("Number of Series: 3", log)
        ' Item a has five lines but only four distinct years, because its two 2000 lines merge
        ' into one; 62.500 is the value of its 2002 line, whose count is 0.
        Assert.Matches(" a +4 +-?\d*\.\d{3} +\.000 +62\.500 ", log)
    End Sub

    <Fact>
    Public Sub FirstLineWithTooFewDelimitersEndsTheRead()
        ' The first line has two commas and the second has three, so the read stops at the first
        ' line with an error box naming PreRead.
        Drive(Input("bad.txt", {"guns,2000-03-15,50", "tax,2000-03-15,40,100"}), Sub(p)
                                                                                     WaitWindow("^Read error in Module PreRead$")
                                                                                     ' Return dismisses the error box, and the program
                                                                                     ' must then end on its own within thirty seconds.
                                                                                     Keys("Return")
                                                                                     Assert.True(p.WaitForExit(30000))
                                                                                 End Sub)
    End Sub

    <Fact>
    Public Sub DtaReleasesReadAlike()
        Dim csv As New List(Of String)
        ' q105 has a shorter data label; q118 has a strL column.
        For Each release As String In {"q105.dta", "q114.dta", "q117.dta", "q118.dta"}
            Dim file = Input(release)
            Dim log = Run(file)
            Assert.Contains("40 records after date scan", log)
            Assert.Contains("Number of Series: 5", log)
            ' The Csv output of each release is kept so the four results can be compared once all
            ' runs are done.
            csv.Add(Output(file, ".Csv"))
        Next
        ' Each output is compared with the first release's output, so any difference between
        ' releases in the file layout must leave the result unchanged.
        Assert.Equal(csv(0), csv(1))
        Assert.Equal(csv(0), csv(2))
        Assert.Equal(csv(0), csv(3))
    End Sub

    <Fact>
    Public Sub ReadOnlyDtaIsRead()
        Dim file = Input("q114.dta")
        ' Immutable, so that even root may not open it for writing.
        Tool("chattr", "+i " & file)
        Try
            Assert.Contains("40 records after date scan", Run(file))
        Finally
            ' Clearing the flag in Finally runs even when the assertion fails, so the file does
            ' not stay immutable after the test.
            Tool("chattr", "-i " & file)
        End Try
    End Sub

    <Fact>
    Public Sub DtaColumnsNamedOtherwiseAreTypedByNumber()
        Dim log = Run(Input("cols.dta"), before:=Sub()
                                                     Dim roles = {"VARIABLE", "DATE", "VALUE", "N"}
                                                     ' A name where a number is asked for is asked again.
                                                     Dim first = WaitWindow("column label for VARIABLE\.")
                                                     TypeText("varname")
                                                     Keys("Return")
                                                     ' This polls every 200 ms until the prompt found is
                                                     ' no longer the one that was answered with a name,
                                                     ' which means the program has asked for a number
                                                     ' again.
                                                     Do While WaitWindow("column label for VARIABLE\.") = first
                                                         Threading.Thread.Sleep(200)
                                                     Loop
                                                     ' The roles are answered in order with column
                                                     ' numbers 1 to 4; for example, k = 2 types "3" for
                                                     ' VALUE.
                                                     For k As Integer = 0 To 3
                                                         WaitWindow("column label for " & roles(k) & "\.")
                                                         TypeText(CStr(k + 1))
                                                         Keys("Return")
                                                         ' Each prompt must close before the next is awaited,
                                                         ' so an answer is never typed into a box that is
                                                         ' still closing.
                                                         WaitGone("column label for " & roles(k) & "\.")
                                                     Next
                                                 End Sub)
        Assert.Contains("40 records after date scan", log)
    End Sub

    <Fact>
    Public Sub DtaWithImpossibleObservationCountIsRefused()
        Dim file = Input("q114.dta")
        Dim bytes = IO.File.ReadAllBytes(file)
        ' BitConverter writes the Int32 99999999 in the machine's byte order over the four bytes
        ' at offset 6 of this copy of the file.
        BitConverter.GetBytes(99999999).CopyTo(bytes, 6)
        IO.File.WriteAllBytes(file, bytes)
        Drive(file, Sub(p)
                        ' The program reports the problem in a box titled Wcalc6; after Return the
                        ' Select window must show no case count.
                        WaitWindow("^Wcalc6$")
                        Keys("Return")
                        WaitWindow("^Select$")
                        Assert.False(Shows("Cases"))
                    End Sub)
    End Sub

    ''' <summary>Types the condition into the query box; waits for the box to close.</summary>
    Private Sub Ask(condition As String)
        Click("Query Subtopics")
        WaitWindow("Specify a condition")
        TypeText(condition)
        Keys("Return")
        ' Waiting for the query box to close keeps the caller's next keystrokes or clicks from
        ' landing in it.
        WaitGone("Specify a condition")
    End Sub

    <Fact>
    Public Sub QueryOnAnOlderDtaKeepsTheSelectedRecords()
        ' The condition is typed in lower case, but the log echoes it in upper case.
        Dim log = Run(Input("q114.dta"), before:=Sub() Ask("topic=1 and subtopic<3"))
        Assert.Contains("Query Specification: TOPIC=1 AND SUBTOPIC<3", log)
        Assert.Contains("16 records after query", log)
        Assert.Contains("Period: 2001 to 2008, 8 Time Points", log)
        Assert.Contains("Number of Series: 2", log)
    End Sub

    <Theory>
    <InlineData("q118.dta", "topic<>2 or subtopic>=4", 32, 4)>
    <InlineData("q118.dta", "subtopic<=1", 16, 2)>
    <InlineData("q118.dta", "topic>1 and subtopic>3", 8, 1)>
    <InlineData("q118.dta", "subtopic>3 and topic=3", 8, 1)>
    <InlineData("q118.dta", "topic=1 and subtopic<3 or subtopic>3", 16, 2)>
    <InlineData("q105.dta", "subtopic<0", 8, 1)>
    Public Sub QueryOperatorsSelect(file As String, condition As String, records As Integer, series As Integer)
        ' The last q118 row is read as topic=1 and (subtopic<3 or subtopic>3), because the postfix
        ' form joins OR before AND, as RuleTests checks. Its expected 16 records and 2 series
        ' match the plain topic=1 and subtopic<3 query.
        Dim log = Run(Input(file), before:=Sub() Ask(condition))
        Assert.Contains(records & " records after query", log)
        Assert.Contains("Number of Series: " & series, log)
    End Sub

    <Theory>
    <InlineData("topic", True)>
    <InlineData("topik=1", True)>
    <InlineData("topic=x", True)>
    <InlineData("", False)>
    Public Sub QueryThatCannotBeReadIsRefusedAndAllRecordsStay(condition As String, told As Boolean)
        ' Rows with told True expect a Wcalc6 box that must be dismissed; the empty condition
        ' raises no box.
        Dim log = Run(Input("q117.dta"), before:=Sub()
                                                     Ask(condition)
                                                     If told Then
                                                         WaitWindow("^Wcalc6$")
                                                         Keys("Return")
                                                     End If
                                                 End Sub)
        Assert.DoesNotContain("records after query", log)
        ' A refused condition writes no query line, and all 40 records stay selected.
        Assert.Contains("40 records after date scan", log)
    End Sub

    <Fact>
    Public Sub QueryThatKeepsNothingSaysSo()
        Drive(Input("q117.dta"), Sub(p)
                                     ' A condition that keeps nothing raises a Wcalc6 box first;
                                     ' after Return, a window titled with the zero count must
                                     ' appear.
                                     Ask("topic>5")
                                     WaitWindow("^Wcalc6$")
                                     Keys("Return")
                                     WaitWindow("^0 records after query$")
                                 End Sub)
    End Sub

    <Theory>
    <InlineData("Monthly", "Period: 2000.3 to 2007.9, 91 Time Points", "2000,3,", "2007,9,")>
    <InlineData("Quarterly", "Period: 2000.1 to 2007.3, 31 Time Points", "2000,1,", "2007,3,")>
    <InlineData("Multiple Years", "Period: 2000 to 2007, 4 Time Points", "2000,2001,", "2006,2007,")>
    Public Sub PeriodRangeComesFromTheData(period As String, range As String, first As String, last As String)
        Dim file = Input("space.txt", Trend(" ", False))
        ' Only Multiple Years asks for a Number of Years, and it is answered with 2.
        Dim log = Run(file, period, Sub()
                                        If period = "Multiple Years" Then
                                            WaitWindow("^Number of Years$")
                                            TypeText("2")
                                            Keys("Return")
                                        End If
                                    End Sub)
        Assert.Contains("48 records after date scan", log)
        ' Monthly from 2000.3 to 2007.9 gives 7×12 + (9−3) + 1 = 91 points, and quarterly from
        ' 2000.1 to 2007.3 gives 7×4 + (3−1) + 1 = 31. Two-year points from 2000 to 2007 give 4.
        Assert.Contains(range, log)
        Dim csv = CsvLines(file)
        Assert.StartsWith(first, csv.First())
        Assert.StartsWith(last, csv.Last())
    End Sub

    <Fact>
    Public Sub DailyRangeKeepsItsFirstAndLastDay()
        ' Three items on every other day from 1 to 27 Feb 2012.
        Dim lines As New List(Of String)
        ' d takes the odd days 1, 3, …, 27, which is 14 days for 3 items, so 42 records.
        For d As Integer = 1 To 27 Step 2
            For Each item As String In {"a", "b", "c"}
                lines.Add(String.Format("{0},2012-02-{1:00},{2},100", item, d, 40 + d + If(item = "b", (d Mod 3), 0)))
            Next
        Next
        Dim file = Input("daily.txt", lines)
        Dim log = Run(file, "Daily")
        Assert.Contains("42 records after date scan", log)
        Dim csv = CsvLines(file)
        ' There are 27 Csv lines, one for every day from the 1st to the 27th, including the even
        ' days that have no data.
        Assert.Equal(27, csv.Length)
        ' 40940 is the OLE serial of 1 Feb 2012, the same value MDY2Serial gives; 27 Feb is 26
        ' days later, which is 40966.
        Assert.StartsWith("40940,02/01/2012,", csv.First())
        Assert.StartsWith("40966,02/27/2012,", csv.Last())
    End Sub

    <Fact>
    Public Sub OneDimensionIsEstimated()
        Dim file = Input("mood.txt", Trend(",", True))
        Dim log = Run(file)
        Assert.Matches("Iter Convergence Criterion Items Reliability AlphaF AlphaB\r?\n +1 ", log)
        Assert.Matches("tax +8 +-\d?\.\d{3}", log)
        Assert.Contains("Dimension 1 Information", log)
        Assert.DoesNotContain("Dimension 2", log)
        Dim csv = CsvLines(file)
        ' One line per year from 2000 to 2007 gives 8 lines, each holding the year and a score
        ' with three decimals.
        Assert.Equal(8, csv.Length)
        Assert.Matches("^2000,\d+\.\d{3}$", csv.First())
        Assert.Matches("^2007,\d+\.\d{3}$", csv.Last())
    End Sub

    <Fact>
    Public Sub TwoDimensionsAreEstimated()
        Dim file = Input("mood.txt", Trend(",", True))
        Dim log = Run(file, options:=Sub() Click("2"))
        Assert.Contains("Iteration History: Dimension 2", log)
        Assert.Contains("Dimension 2 Information", log)
        Assert.Matches("guns +8 +\.9\d\d +-?\.\d{3} ", log)
        ' Two dimensions double the Csv to 16 lines.
        Assert.Equal(16, CsvLines(file).Length)
    End Sub

    ''' <summary>AlphaF and AlphaB of each line of the iteration histories.</summary>
    Private Function Alphas(log As String) As List(Of String)
        ' The pattern matches a line whose first four characters are blanks and digits ending in a
        ' digit, skips the next 40 characters, and captures the following 14. The \r? and
        ' Multiline options let it work with CRLF line endings too.
        Return (From m In Regex.Matches(log, "^[ \d]{3}\d.{40}(.{14})\r?$", RegexOptions.Multiline).Cast(Of Match)()
                Select m.Groups(1).Value.Trim()).ToList()
    End Function

    <Fact>
    Public Sub SmoothingIsOnUntilItIsUnchecked()
        ' A series that swings year by year is best smoothed with a constant below 1.
        Dim lines As New List(Of String)
        For yy As Integer = 2000 To 2009
            ' Each odd year adds a fixed bump to the yearly rise, so every series climbs by one a
            ' year while swinging up and down.
            lines.Add(String.Format("a,{0}-06-15,{1},100", yy, 50 + yy - 2000 + (yy Mod 2) * 8))
            lines.Add(String.Format("b,{0}-06-15,{1},100", yy, 40 + yy - 2000 + (yy Mod 2) * 6))
            lines.Add(String.Format("c,{0}-06-15,{1},100", yy, 60 + yy - 2000 + (yy Mod 2) * 7 + (yy Mod 3)))
        Next
        Dim log = Run(Input("swing.txt", lines))
        Assert.Contains("Exponential Smoothing: On", log)
        ' With smoothing on, at least one line's pair must differ from 1.000 1.000; with smoothing
        ' off, every line must show exactly that pair.
        Assert.Contains(Alphas(log), Function(a) a <> "1.000  1.000")
        log = Run(Input("swing.txt", lines), options:=Sub() Click("Smoothing on Raw Data Series"))
        Assert.Contains("Exponential Smoothing: Off", log)
        Assert.All(Alphas(log), Sub(a) Assert.Equal("1.000  1.000", a))
    End Sub

    <Fact>
    Public Sub EccentricCalendarMovesTheFourthQuarterToNextYear()
        ' Each item has a record in November of 2000 to 2004 and in March of 2001 to 2005: six
        ' years with data, or five once November joins the next March.
        Dim lines As New List(Of String)
        ' For each year yy from 2000 to 2004, each item gets a November record in yy and a March
        ' record in yy+1.
        For yy As Integer = 2000 To 2004
            For Each item As String In {"a", "b", "c"}
                Dim sign = If(item = "b", -1, 1)
                lines.Add(String.Format("{0},{1}-11-10,{2},100", item, yy, 50 + sign * (yy - 2000) * 2 + If(item = "c", yy Mod 2, 0)))
                lines.Add(String.Format("{0},{1}-03-10,{2},100", item, yy + 1, 51 + sign * (yy - 2000) * 2.5))
            Next
        Next
        Dim log = Run(Input("ecc.txt", lines), options:=Sub() Click("Eccentric Calendar"))
        ' The period still spans six time points, but each item's row counts only 5 years, because
        ' each November is merged with the following March.
        Assert.Contains("Period: 2000 to 2005, 6 Time Points", log)
        Assert.Matches(" a +5 ", log)
        Assert.Matches(" b +5 ", log)
    End Sub

    <Fact>
    Public Sub GraphLegendNamesEachLinesColour()
        ' A fresh GUID gives the screenshot a name that no other run will use.
        Dim shot = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        Drive(Input("mood.txt", Trend(",", True)), Sub(p)
                                                       Click("Select")
                                                       Click("OK")
                                                       WaitWindow("Execution Completed for Dimension")
                                                       ' ImageMagick's import captures the WinCalc window,
                                                       ' identified by the value WaitWindow returns, into
                                                       ' shot as a PNG.
                                                       Tool("import", "-window " & WaitWindow("^WinCalc$") & " png:" & shot)
                                                   End Sub)
        Using image As New Bitmap(shot)
            ' "Forward" stands above "Backward"; their sample lines are at y 410 and 425.
            Assert.Equal(Color.Blue.ToArgb(), image.GetPixel(355, 410).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), image.GetPixel(355, 425).ToArgb())
            Dim blue = 0, red = 0
            ' Only the plot area above the legend samples is scanned, and each colour must cover
            ' more than 100 pixels there.
            For x As Integer = 60 To 440
                For y As Integer = 60 To 390
                    Dim c = image.GetPixel(x, y).ToArgb()
                    If c = Color.Blue.ToArgb() Then blue += 1
                    If c = Color.Red.ToArgb() Then red += 1
                Next
            Next
            Assert.True(blue > 100 AndAlso red > 100, "blue " & blue & ", red " & red)
        End Using
    End Sub

    <Fact>
    Public Sub CancelEndsTheProgramWithoutOutput()
        Dim file = Input("mood.txt", Trend(",", True))
        Drive(file, Sub(p)
                        Click("Select")
                        Click("Cancel")
                        Assert.True(p.WaitForExit(30000))
                    End Sub)
        ' After Cancel, no out.log may exist beside the input file.
        Assert.False(IO.File.Exists(IO.Path.Combine(IO.Path.GetDirectoryName(file), "out.log")))
    End Sub
End Class

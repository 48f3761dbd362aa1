' Walks the user through a staged run: the load step asks for an input file and an output name
' root, then reads the file either through ReadDta or through PreRead for delimited text, which
' finds the record count and the earliest and latest dates. cmdAggOK turns the chosen interval
' into a code and a number of months per period, shows the matching date boxes and calls BeginEnd
' to prefill them from MinDate and MaxDate. cmdOptionsOK reads the edited boxes back into serial
' dates, sets the iteration and averaging settings, builds the Period label array and passes
' control to SortData and Aggregate, or to ReadAscii. The handlers share form-level fields such as
' MinDate, MaxDate, AggInterval, Months, MinPer and MaxPer, so they only work in that order. Small
' helpers trim quoted text, read fixed byte counts and check tag text in a binary stream.
Partial Friend Class Form1
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' The first instance becomes the default instance when m_InitializingDefInstance is set, or
	''' when this form's type declares the assembly entry point. isInitializingComponent is raised
	''' around InitializeComponent so the option handlers ignore changes the designer makes.
	''' </summary>
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				' Any exception from the entry-point lookup is swallowed, leaving the default
				' instance unset instead of failing construction.
				Try 
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		isInitializingComponent = True
		InitializeComponent()
		isInitializingComponent = False
		ReLoadForm(False)
	End Sub
	'Visual Basic 6 Compatibility code added by the VB 6 to VB.NET Upgrade Assistant
	Dim visualControls() As String = New String() {"components", "ToolTipMain", "cmdQuery", "cmdOptionsOK", "chkSmoothing", "txtBeginYear", "txtBeginPeriod", "txtEndYear", "txtEndPeriod", "txtBeginDay", "txtEndDay", "Option1", "Option2", "chkEccentric", "cmdAggOK", "optDaily", "optMonthly", "optQuarterly", "optAnnual", "optMultiYear", "CommonDialog1Open", "cmdCancel", "Label2", "Label3", "lblBeginPeriod", "lblEndPeriod", "lblBeginDay", "lblEndDay", "Label6", "lblCount", "lblStatus"}

	''' <summary>
	''' Trims blanks, then removes one pair of enclosing double quotes: "  "abc"  " gives abc, a
	''' two-quote string gives an empty string, and a lone quote is kept because the length must
	''' exceed 1.
	''' </summary>
	Public Function Qtrim(ByVal strIn As String) As String

		Dim QIn As String
		strIn = Trim(strIn)
		If Len(strIn) > 1 AndAlso funLeft(strIn, 1) = ControlChars.Quote AndAlso funRight(strIn, 1) = ControlChars.Quote Then
			QIn = Mid(strIn, 2, Len(strIn) - 2)
		Else
			QIn = strIn
		End If
		Return QIn
	End Function
	''' <summary>
	''' Returns the last shLength characters; shLength must not exceed the string length or
	''' Substring throws.
	''' </summary>
	Public Function funRight(ByVal strName As String, ByVal shLength As Short) As String
		Dim strReturnValue As String

		strReturnValue = strName.Substring(strName.Length - shLength, shLength)
		 
		funRight = strReturnValue

	End Function
	''' <summary>
	''' Returns the first shLength characters; a length of 0 gives an empty string.
	''' </summary>
	Public Function funLeft(ByVal strName As String, ByVal shLength As Short) As String
		Dim strReturnValue As String

		strReturnValue = strName.Substring(0, shLength)
		funLeft = strReturnValue

	End Function
	''' <summary>
	''' Reads exactly nBytes bytes in order, mapping each through Chr; a count of 0 or less reads
	''' nothing and returns an empty string.
	''' </summary>
	Public Function ReadBytesToString(ByVal nBytes As Short, ByVal br As System.IO.BinaryReader) As String
		Dim X As Short
		Dim strTemp As String = ""

		For X = 1 To nBytes
			strTemp = strTemp & Chr(br.ReadByte)
		Next
  

		ReadBytesToString = strTemp

	End Function
	''' <summary>
	''' Scans the delimited text file on channel 1 line by line, taking a name, a date and a third
	''' field from each line. It keeps the smallest and largest dates as whole OLE Automation day
	''' numbers in MinDate and MaxDate, and counts records into RecordCount and lblCount.
	''' </summary>
	Public Sub PreRead(ByRef File As String)

		Dl = ""
		Dim iDate As Integer
		Dim Period As Integer
		Dim k As Integer
		Dim a As Short
		Dim b As Short
		Dim c As Short
		Dim RecOK As Boolean
		Dim HoldPeriod As String = ""
		Dim Blank As Boolean
		Dim Response As DialogResult
		Dim DelimNo As Integer
		Blank = False
		Delim = " ,"
		Dim strLine As String
		Dim strPer As String
		Dim strName As String
		Try
			FileOpen(1, File, OpenMode.Input)
		Catch ex As System.IO.IOException
			MsgBox(ex.Message & "cannot open file")
			Exit Sub
		End Try
		LineIn = LineInput(1)
		' The candidate list is now space, comma and tab, tried in that order.
		Delim = Delim & vbTab

		' Space, comma and tab are tried in turn. A delimiter is accepted when it occurs at least
		' three times in the first line.
		For DelimNo = 1 To Len(Delim)
			RecOK = True
			Dl = Delim.Substring(DelimNo - 1, 1)
			' Each InStr starts just past the previous hit, so three separate occurrences are
			' needed; any miss rejects the candidate.
			For k = 1 To 3
				a = InStr(a + 1, LineIn, Dl)
				If a = 0 Then
					RecOK = False
					Exit For
				End If
			Next k
			If RecOK Then Exit For
		Next DelimNo
		' When no candidate qualifies, the program ends after the message.
		If Not RecOK Then
			strLine = "Delimiter error reading line: " & RecordCount & vbCrLf & LineIn
			Response = MessageBox.Show(strLine, "Read error in Module PreRead", MessageBoxButtons.OK, MessageBoxIcon.Hand)
			Environment.Exit(0)
		End If

		Delim = Dl


		' The first line was read before the loop, so a new line is read only from the second
		' record on; an empty line stops the scan.
		Do While Not EOF(1)
			RecordCount = RecordCount + 1
			lblCount.Text = Str(RecordCount)
			' Yielding every tenth record lets lblCount repaint during long reads.
			If RecordCount Mod 10 = 0 Then
				System.Windows.Forms.Application.DoEvents()
			End If
			If RecordCount > 1 Then
				LineIn = LineInput(1)
			End If
			If LineIn.Length = 0 Then Exit Do
			'3 fields are expected in the line
			a = LineIn.IndexOf(Delim) + 1
			If a = 0 Then
				strLine = "Delimiter error reading line: " & RecordCount & vbCrLf & LineIn
				Response = MessageBox.Show(strLine, "Read error in Module PreRead", MessageBoxButtons.OK, MessageBoxIcon.Hand)
				Environment.Exit(0)
			End If
			strName = LineIn.Substring(0, a - 1)
			b = InStr(a + 1, LineIn, Delim)
			If b = 0 Then
				strLine = "Delimiter error reading line: " & RecordCount & LineIn
				Response = MessageBox.Show(strLine, "Read error in Module PreRead", MessageBoxButtons.OK, MessageBoxIcon.Hand)
				Environment.Exit(0)
			End If
			' Example line "A,2001-03-15,0.5,": a = 2, strName = "A", b = 13, strPer =
			' "2001-03-15"; then c = 17 and LibPct = "0.5". The third field needs a delimiter
			' after it.
			strPer = Mid(LineIn, a + 1, b - a - 1)
			'Test whether Per has a dash
			c = InStr(strPer, "-")
			If c = 0 Then
				c = InStr(strPer, "/")
			End If
			' A second field with no dash or slash when the count is 1 marks a header: the count
			' is rolled back and the next line is read here, so the following pass, again at count
			' 1, uses that line without reading another.
			If c = 0 And RecordCount = 1 Then
				Blank = True
				RecordCount = RecordCount - 1
				LineIn = LineInput(1)
			Else
				c = InStr(b + 1, LineIn, Delim)
				If c = 0 Then
					strLine = "Delimiter error reading line: " & RecordCount & LineIn
					Response = MessageBox.Show(strLine, "Read error in Module PreRead", MessageBoxButtons.OK, MessageBoxIcon.Hand)
					Environment.Exit(0)
				End If

				LibPct = Mid(LineIn, b + 1, c - b - 1)
				' Date.Parse follows the current culture; a value it can't read raises a
				' FormatException out of this method.
				Dim dt As DateTime = Date.Parse(strPer)
				' CInt rounds the OLE Automation date to a whole day, so a time of day can move
				' the result to a neighbouring day.
				iDate = CInt(dt.ToOADate)
				' The first data record seeds both bounds so the comparisons below have a starting
				' point.
				If RecordCount = 1 Then
					MinDate = iDate
					MaxDate = iDate
				End If
				If iDate < MinDate Then
					MinDate = iDate
				End If
				If iDate > MaxDate Then
					MaxDate = iDate
				End If

				If strName <> HoldPeriod Then
					Period = Period + 1
					HoldPeriod = strName
				End If
			End If
		Loop
		FileClose(1)
		' HeadLine records whether a header line was skipped.
		HeadLine = Blank
		lblCount.Text = Str(RecordCount) & " Cases"
		lblCount.BackColor = System.Drawing.SystemColors.Control

	End Sub
	''' <summary>
	''' Maps the checked interval option to AggInterval and Months per period: D and M give 1, Q
	''' gives 3, A gives 12 and O gives 12 times the years entered.
	''' </summary>
	Public Sub cmdAggOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAggOK.Click

		optDaily.Visible = False
        optMonthly.Visible = False
        optQuarterly.Visible = False
        optAnnual.Visible = False
        optMultiYear.Visible = False
        cmdAggOK.Visible = False
		lblStatus.Text = "Select Extraction Options"
		cmdCancel.Enabled = True
        'Construct Interval Control
        If optDaily.Checked = True Then
            AggInterval = "D"
            Months = 1
        Else
            ' Day labels are hidden for any non-daily choice and shown again further down only for
            ' D.
            lblBeginDay.Visible = False
            lblEndDay.Visible = False
        End If
        If optMonthly.Checked = True Then
            AggInterval = "M"
            Months = 1
        End If
        If optQuarterly.Checked = True Then
            AggInterval = "Q"
            Months = 3
            lblBeginPeriod.Text = "Quarter"
            lblEndPeriod.Text = "Quarter"
        End If
        If optAnnual.Checked = True Then
            AggInterval = "A"
            Months = 12
        End If
        If optMultiYear.Checked = True Then
            AggInterval = "O"
            ' Collect User Input String and Numeric Input
            Years = InputBox("Number of Years")
            Months = Years * 12.0#
        End If

        'Construct Beginning and End Time Controls
        Select Case Months
            Case 1, 3
                txtBeginPeriod.Visible = True
                txtEndPeriod.Visible = True
            Case Is >= 12
                txtBeginPeriod.Visible = False
                txtEndPeriod.Visible = False
                lblBeginPeriod.Visible = False
                lblEndPeriod.Visible = False
        End Select
        If AggInterval = "D" Then
            txtBeginDay.Visible = True
            txtEndDay.Visible = True
        Else
            txtBeginDay.Visible = False
            txtEndDay.Visible = False
        End If
        Label2.Visible = True
        If AggInterval = "D" Then lblBeginDay.Visible = True
        If Months < 12 Then lblBeginPeriod.Visible = True
        Label3.Visible = True
        If Months < 12 Then lblEndPeriod.Visible = True
        If AggInterval = "D" Then lblEndDay.Visible = True
        txtBeginYear.Visible = True
        txtEndYear.Visible = True
        Label6.Visible = True
        Option1.Visible = True
        Option1.Checked = True
        Option2.Visible = True
        chkEccentric.Visible = True
        chkSmoothing.Visible = True
        cmdOptionsOK.Visible = True
        ' BEGIN AN INTELLIGENT GET FOR BEGIN AND END TIMES
        'Compute beginning and end dates
        BeginEnd()


	End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' When the button reads OK, the output file names are shown first; the process ends either
        ' way.
        If cmdCancel.Text = "OK" Then
            MessageBox.Show("Output files are:" & vbCrLf & vbCrLf &
                            LogFile & " and" & vbCrLf & OutFilePrn, "Wcalc6")
        End If
        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Reads the year, period and day boxes (CShort throws on non-numeric text), derives MinDate
    ''' and MaxDate, resets iteration settings, counts and labels the periods, then dispatches by
    ''' file type.
    ''' </summary>
    Private Sub cmdOptionsOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOptionsOK.Click
        txtBeginPeriod.Visible = False
        txtEndPeriod.Visible = False
        System.Windows.Forms.Application.DoEvents()
        MinY = CShort(txtBeginYear.Text)
        MaxY = CShort(txtEndYear.Text)
        Dim BaseYear As Integer
        Dim Per As Short
        Select Case AggInterval
            Case "D"
                MinDay = CShort(txtBeginDay.Text)
                MaxDay = CInt(txtEndDay.Text)
                txtBeginDay.Visible = False
                txtEndDay.Visible = False
                System.Windows.Forms.Application.DoEvents()
                MinPer = CShort(txtBeginPeriod.Text)
                MaxPer = CShort(txtEndPeriod.Text)
            Case "M", "Q"
                MinPer = CShort(txtBeginPeriod.Text)
                MaxPer = CShort(txtEndPeriod.Text)
        End Select

        ' Outside daily runs the range covers whole months: day 1 to the last day of month MaxPer,
        ' with February set by MaxY Mod 4 alone, so MaxPer 2 in 2024 gives 29.
        If AggInterval <> "D" Then
            MinDay = 1
            MaxDay = 31
            If MaxPer = 4 Or MaxPer = 6 Or MaxPer = 9 Or MaxPer = 11 Then
                MaxDay = 30
            End If
            If MaxPer = 2 Then
                MaxDay = 28
                If MaxY Mod 4 = 0 Then MaxDay = 29
            End If
        End If

        MinDate = MDY2Serial(MinY, MinPer, MinDay)
        MaxDate = MDY2Serial(MaxY, MaxPer, MaxDay)

        ' For quarters MinPer and MaxPer hold quarter numbers, so quarter q spans months (q-1)*3+1
        ' to (q-1)*3+3; quarter 2 ends on June 30, quarter 4 on December 31.
        If AggInterval = "Q" Then
            MaxDay = 31
            If MaxPer = 2 Or MaxPer = 3 Then MaxDay = 30
            MinDate = MDY2Serial(MinY, ((MinPer - 1) * 3) + 1, 1)
            MaxDate = MDY2Serial(MaxY, ((MaxPer - 1) * 3) + 3, MaxDay)
        End If
        ' With neither pass option chosen, one pass is used.
        If NPass = 0 Then NPass = 1
        Pass = 1
        HoldTola = 0.001
        Tola = HoldTola
        Iter = 0
        LastConv = 99999.0#
        'Set Averaging Factors
        WtMean = 0.0#
        WtStd = 1.0#
        Fract = 1.0#
        ' AggRatio is the share of a year per period (monthly 1/12, quarterly 0.25, annual 1,
        ' five-year 5); ArInv is periods per year.
        AggRatio = CSng(Months) / 12.0!
        ArInv = 1.0! / AggRatio 'Save inverse of AggRatio
        'Compute number of time periods, Nperiods
        Nperiods = Fix(CSng(MaxY - MinY) / AggRatio)
        Select Case AggInterval
            Case "A", "O"
                Nperiods = Nperiods + 1
            ' Example: March 2000 to February 2001 gives (12 - 12) + (12 - 3 + 1) + 2 = 12 months.
            Case "M"
                Fract = 100.0#
                Nperiods = (MaxY - MinY) * 12
                Nperiods = (Nperiods - 12) + (12 - MinPer + 1) + MaxPer
            ' Example: quarter 2 of 2000 to quarter 1 of 2001 gives (4 - 4) + (4 - 2 + 1) + 1 = 4
            ' quarters.
            Case "Q"
                Fract = 10.0#
                Nperiods = (Nperiods - 4) + (4 - MinPer + 1) + MaxPer
            ' Daily counts are inclusive serial days, so January 1 to January 31 gives 31.
            Case "D"
                'May wish to exclude count for weekend days as well
                Nperiods = MaxDate - MinDate + 1
        End Select
        NVar = VariableCount
        NRec = RecordCount
        Label2.Visible = False
        lblBeginDay.Visible = False
        lblBeginPeriod.Visible = False
        Label3.Visible = False
        lblEndPeriod.Visible = False
        lblEndDay.Visible = False
        txtBeginYear.Visible = False
        txtEndYear.Visible = False
        Label6.Visible = False
        Option1.Visible = False
        Option2.Visible = False
        chkEccentric.Visible = False
        chkSmoothing.Visible = False
        cmdOptionsOK.Visible = False
        cmdQuery.Visible = False
        ' Period is filled from index 1 to Nperiods; index 0 is left unset.
        ReDim Period(Nperiods)
        lblStatus.Text = "Reading Data"
        System.Windows.Forms.Application.DoEvents()
        'Load time periods in Period array
        If Months >= 12 Then
            For L = 1 To Nperiods
                P = (L - 1) * AggRatio
                Period(L) = MinY + P
            Next L
        Else
            Y = 0
            I = 0
            BaseYear = MinY
            ' Starting at period 1 bumps Y on the first step, so the base year is lowered by one
            ' to keep the first label in MinY.
            If MinPer = 1 Then BaseYear = BaseYear - 1
            For L = 1 To Nperiods
                I = ((L - 1) Mod ArInv) + 1
                Per = MinPer + I - 1
                Per = ((Per - 1) Mod ArInv) + 1
                If Per = 1 Then Y = Y + 1
                Period(L) = BaseYear + Y + Per / Fract
            Next L
        End If
        ' FileType 1 (.dta) goes through sorting and aggregation; text files, mapped to 3, go to
        ' ReadAscii.
        If FileType <= 2 Then
            SortData(Nrows)
            Aggregate(Nrows)
        Else
            ReadAscii()

        End If

    End Sub

    ''' <summary>
    ''' After the query, BeginEnd refills the date boxes from MinDate and MaxDate as they then
    ''' stand.
    ''' </summary>
    Private Sub cmdQuery_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdQuery.Click
        Qcall = True
        cmdQuery.Visible = False
        Query(Nrows, nColumns)
        BeginEnd()

    End Sub

    ''' <summary>
    ''' Hides the option controls, asks for the input file and output root, and reads the file;
    ''' cancelling the dialog ends the program.
    ''' </summary>
    Private Sub Form_Load()
        Label2.Visible = False
        lblBeginDay.Visible = False
        lblBeginPeriod.Visible = False
        Label3.Visible = False
        lblEndPeriod.Visible = False
        lblEndDay.Visible = False
        txtBeginYear.Visible = False
        txtEndYear.Visible = False
        Label6.Visible = False
        Option1.Visible = False
        Option2.Visible = False
        chkEccentric.Visible = False
        chkSmoothing.Visible = False
        cmdOptionsOK.Visible = False
        GBRotate = False
        FrRotate = False
        USRotate = False
        WInches = 5.5
        cmdCancel.Enabled = False
        'Enter file name
        CommonDialog1Open.Filter =
            "Stata Dta File *.dta|*.dta|Ascii File *.txt|*.txt"

        ' Cancel ends the program, as the Cancel button does.
        If CommonDialog1Open.ShowDialog() <> DialogResult.OK Then Environment.Exit(0)
        File = CommonDialog1Open.FileName()
        ' Filter index 2 (text) is remapped to 3, so the Case 3 branch and the FileType <= 2 test
        ' in cmdOptionsOK treat it as text.
        FileType = CommonDialog1Open.FilterIndex
        If FileType = 2 Then
            FileType = 3
        End If

        Dim Answer As Integer
        Dim pos As Integer
        Dim posB As Integer
        Delim = " ," & ControlChars.Tab.ToString
        pos = File.IndexOf(":"c) + 1
        If pos = 0 Then
            pos = File.IndexOf(IO.Path.DirectorySeparatorChar) + 1
        End If

        ' Each pass moves posB just past the next separator, ending at the start of the file name:
        ' for C:\data\x.txt posB stops at 9, giving OutFileRoot "x.txt" and InPath "C:\data\".
        Do While (pos > 0)
            posB = pos + 1
            pos = InStr(posB, File, IO.Path.DirectorySeparatorChar, CompareMethod.Binary)
        Loop
        OutFileRoot = File.Substring(Math.Max(posB - 1, 0))
        InPath = funLeft(File, posB - 1)
        ' The root is cut at its first dot, so "x.txt" becomes "x".
        pos = InStr(OutFileRoot, ".", CompareMethod.Binary)
        If pos > 0 Then
            OutFileRoot = OutFileRoot.Substring(0, Math.Min(pos - 1, OutFileRoot.Length))
        End If
        OutFileRoot = InputBox("Enter Output File Name Root", ,
                            OutFileRoot)
        Select Case FileType
            Case 1
                ReadDta(File)
                cmdQuery.Visible = True
            Case 2
                'wk1 files are not supported by this version
                Prompt = "wk1 files are not supported by this version of Wcalc."
                Answer = MessageBox.Show(Prompt)
                Exit Sub
            Case 3
                cmdQuery.Visible = False
                PreRead(File)
        End Select
        ' Annual is the preselected interval.
        optAnnual.Checked = True
    End Sub
    ''' <summary>
    ''' Splits MinDate and MaxDate into year, month and day and writes them to the boxes the
    ''' interval uses; for quarters month 5 becomes (4 \ 3) + 1 = 2.
    ''' </summary>
    Sub BeginEnd()
        Dim BDate As DateTime = Date.FromOADate(MinDate)
        Dim EDate As DateTime = Date.FromOADate(MaxDate)

        MinY = CShort(BDate.Year)
        MaxY = CShort(EDate.Year)
        MinPer = CShort(BDate.Month)
        MaxPer = CShort(EDate.Month)
        If AggInterval = "Q" Then
            MinPer = ((MinPer - 1) \ 3) + 1
            MaxPer = ((MaxPer - 1) \ 3) + 1
        End If

        MinDay = CShort(BDate.Day)
        MaxDay = CShort(EDate.Day)

        txtBeginYear.Text = CStr(MinY)
        txtEndYear.Text = CStr(MaxY)
        If Months < 12 Then
            txtBeginPeriod.Text = CStr(MinPer)
            txtEndPeriod.Text = CStr(MaxPer)
        End If
        If AggInterval = "D" Then
            txtBeginDay.Text = CStr(MinDay)
            txtEndDay.Text = CStr(MaxDay)
        End If
    End Sub

    ''' <summary>
    ''' Sets NPass to 1 unless the change comes from InitializeComponent.
    ''' </summary>
    Private Sub Option1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option1.CheckedChanged
        If eventSender.Checked Then
            If isInitializingComponent Then
                Exit Sub
            End If
            NPass = 1
        End If
    End Sub

    ''' <summary>
    ''' Sets NPass to 2 unless the change comes from InitializeComponent.
    ''' </summary>
    Private Sub Option2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option2.CheckedChanged
        If eventSender.Checked Then
            If isInitializingComponent Then
                Exit Sub
            End If
            NPass = 2
        End If
    End Sub

    Private Sub chkEccentric_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEccentric.CheckStateChanged

        ' Q3toQ3 mirrors the checkbox state.
        Q3toQ3 = (chkEccentric.CheckState = System.Windows.Forms.CheckState.Checked)
    End Sub


    ''' <summary>
    ''' Both events fire on a click, so this runs twice, setting the same Y or N value each time.
    ''' </summary>
    Private Sub chkSmoothing_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSmoothing.CheckStateChanged, chkSmoothing.CheckedChanged
        Smooth = If(chkSmoothing.CheckState = System.Windows.Forms.CheckState.Checked, "Y", "N")
    End Sub
    ''' <summary>
    ''' Any parse failure returns 0, so a 0 result can't be told apart from the text "0".
    ''' </summary>
    Public Function ToDoubleSafe(ByVal value As String) As Double
        Dim result As Double = 0.0
        Try
            result = Double.Parse(value)
        Catch ex As Exception
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Reads exactly as many bytes as "&lt;tag&gt;" has and compares them; a mismatch shows a
    ''' message and End stops the program. The advanced position comes back only as the return
    ''' value.
    ''' </summary>
    Private Function FindEntry(ByVal InString As String, ByVal FilePos As Long, ByVal br As System.IO.BinaryReader) As Long
        Dim X As Integer
        Dim TestIn As String = "" 'read one character from record
        InString = "<" & InString
        InString = InString & ">"
        Dim C As Byte
        For X = 1 To InString.Length
            C = br.ReadByte
            FilePos = FilePos + 1
            TestIn = TestIn & Chr(C)
        Next
        If InString <> TestIn Then
            MsgBox("Read failure reading " & InString, vbExclamation)
            End
        End If
        FindEntry = FilePos
    End Function
    ''' <summary>
    ''' Reads bytes up to the first "&gt;" into the field strX and returns the text before
    ''' "&lt;/tag&gt;": "abc&lt;/x&gt;" with tag x gives "abc". A "&gt;" inside the content stops
    ''' the read early, so the exit tag isn't found and the program ends.
    ''' </summary>
    Private Function FindExit(ByVal InString As String, ByVal FilePos As Long, ByVal br As System.IO.BinaryReader) As String
        'Function encapsulates searching in a file for an XML exit tag
        Dim strTemp As String = ""
        Dim [Exit] As String = "</" & InString & ">"
        Dim mPos As Integer
        strX = "" 'strX variable holds what we've read from the file so far
        strTemp = ""
        While strTemp <> ">"
            strTemp = Chr(br.ReadByte)
            FilePos = FilePos + 1
            strX = strX & strTemp
        End While
        'Now find the data between the tags
        mPos = InStr(strX, [Exit])

        If mPos < 1 Then
            MsgBox("Couldn't find " & [Exit], vbExclamation)
            End
        End If
        FindExit = (strX.Substring(0, mPos - 1))

    End Function
End Class

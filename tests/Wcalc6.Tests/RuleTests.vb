''' <summary>The rules the jobs rest on: dates and periods, correlations, smoothing and queries.</summary>
Public Class RuleTests

    ''' <summary>A form whose constructor has not run, so no dialog opens; its routines use the globals.</summary>
    Private ReadOnly Form As Form1 = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Form1)), Form1)

    <Theory>
    <InlineData(1905, 1, 1)>
    <InlineData(2000, 12, 31)>
    <InlineData(2012, 2, 1)>
    <InlineData(2012, 2, 29)>
    <InlineData(2012, 3, 1)>
    <InlineData(2013, 3, 1)>
    Public Sub MDY2SerialIsTheOleSerialOfTheDate(year As Short, month As Short, day As Short)
        ' ToOADate counts days from 30 Dec 1899, and CInt drops nothing from a midnight date. The
        ' 2012 rows check the days on both sides of the leap day.
        Assert.Equal(CInt(New Date(year, month, day).ToOADate()), MDY2Serial(year, month, day))
    End Sub

    Private Function Per(interval As String, yy As Integer, mm As Integer, dd As Integer) As Integer
        ' Per sets the global AggInterval and passes the date's serial as a Single; FindPer reads
        ' this and the other globals the test has set.
        AggInterval = interval
        Return FindPer(CSng(New Date(yy, mm, dd).ToOADate()))
    End Function

    <Fact>
    Public Sub FindPerCountsPeriodsFromTheFirst()
        ' These are shared globals, so every value FindPer reads is set before each call.
        Q3toQ3 = False
        MinY = 2000
        MinPer = 3
        ArInv = 12
        ' Monthly with MinPer 3 puts March 2000 in period 1; February 2001 is (2001−2000)×12 + 2 −
        ' 3 + 1 = 12.
        Assert.Equal(1, Per("M", 2000, 3, 15))
        Assert.Equal(12, Per("M", 2001, 2, 28))
        MinPer = 2
        ArInv = 4
        Assert.Equal(1, Per("Q", 2000, 4, 1))
        ' Quarterly with MinPer 2: January 2001 is 4×1 + 1 − 2 + 1 = 4.
        Assert.Equal(4, Per("Q", 2001, 1, 1))
        AggRatio = 2
        ' The expected values fit (year − MinY) \ AggRatio + 1: 2001 gives 1, and 2003 gives 2.
        Assert.Equal(1, Per("O", 2001, 12, 31))
        Assert.Equal(2, Per("O", 2003, 6, 1))
        AggRatio = 1
        Assert.Equal(4, Per("A", 2003, 6, 1))
        MinDate = MDY2Serial(2012, 2, 1)
        Assert.Equal(1, Per("D", 2012, 2, 1))
        ' Daily periods count from MinDate: 27 Feb is 26 days after 1 Feb, so it is period 27.
        Assert.Equal(27, Per("D", 2012, 2, 27))
    End Sub

    <Fact>
    Public Sub EccentricCalendarCountsOctoberToDecemberInTheNextYear()
        MinY = 2000
        MinPer = 1
        ArInv = 4
        AggRatio = 1
        Q3toQ3 = True
        Try
            ' 30 Sep stays in 2000 and is period 1, while 1 Oct counts as 2001 and is period 2. In
            ' quarters, 31 Dec becomes the first quarter of 2001: 4 + 1 − 1 + 1 = 5.
            Assert.Equal(1, Per("A", 2000, 9, 30))
            Assert.Equal(2, Per("A", 2000, 10, 1))
            Assert.Equal(5, Per("Q", 2000, 12, 31))
            Assert.Equal(3, Per("Q", 2000, 9, 30))
        Finally
            ' Resetting Q3toQ3 in Finally keeps the other tests, which share the global, on the
            ' normal calendar.
            Q3toQ3 = False
        End Try
    End Sub

    <Fact>
    Public Sub CorrLeavesOutMissingPeriods()
        Xseries = {0, 1, 2, 0, 3, 4}
        Yseries = {0, 10, 20, 99, 30, 40}
        ' Period 3 has X = 0 and is left out along with its Y of 99; the remaining pairs (1,10)
        ' through (4,40) correlate exactly.
        Assert.Equal(1.0!, Form.Corr(5), 4)
        Yseries = {0, 40, 30, -5, 20, 10}
        Assert.Equal(-1.0!, Form.Corr(5), 4)
        Xseries = {0, 1, 2, 3, 4, 0}
        Yseries = {0, 1, 3, 2, 4, 0}
        ' Deviations from 2.5 are −1.5, −.5, .5, 1.5 for X and −1.5, .5, −.5, 1.5 for Y. That
        ' gives 4 / √(5×5) = 0.8.
        Assert.Equal(0.8!, Form.Corr(4), 4)
    End Sub

    <Fact>
    Public Sub FrontBackCorrelatesTheForwardAndBackwardSeries()
        Nperiods = 4
        Mood = New Single(3, 4) {}
        For p As Integer = 1 To 4
            Mood(1, p) = 100 + p
            Mood(2, p) = 50 - 2 * p
        Next
        Assert.Equal(-1.0!, Form.fnFrontBack(), 4)
        Mood(2, 2) = 44
        Mood(2, 3) = 46
        ' Row 2 becomes 48, 44, 46, 42, with deviations 3, −1, 1, −3 against row 1's −1.5, −.5,
        ' .5, 1.5. That gives −8 / √(5×20) = −0.8.
        Assert.Equal(-0.8!, Form.fnFrontBack(), 4)
    End Sub

    ''' <summary>Smooths series Fb of the values given; returns the chosen constant.</summary>
    Private Function Smooth(fbSeries As Short, ParamArray values() As Single) As Single
        Nperiods = CShort(values.Length)
        Mood = New Single(3, Nperiods) {}
        For p As Integer = 1 To Nperiods
            Mood(fbSeries, p) = values(p - 1)
        Next
        Fb = fbSeries
        Dim chosen As Single
        ' Esmooth writes the constant it chooses into its argument and smooths the chosen row of
        ' Mood in place.
        Form.Esmooth(chosen)
        Return chosen
    End Function

    <Fact>
    Public Sub EsmoothChoosesTheConstantWithTheLeastOneStepError()
        ' A steady trend is best forecast by its last value: the constant is 1 and nothing moves.
        Assert.Equal(1.0!, Smooth(1, 100, 102, 104, 106, 108))
        Assert.Equal(108.0!, Mood(1, 5))
        ' A swing about a level is best forecast by the level: a small constant, a calmer series.
        Dim alpha = Smooth(1, 100, 110, 100, 110, 100, 110, 100, 110)
        Assert.InRange(alpha, 0.01!, 0.3!)
        Assert.Equal(100.0!, Mood(1, 1))
        ' The first value is kept, and each next value moves toward its raw value by alpha: 100 +
        ' alpha × (110 − 100).
        Assert.Equal(100 + alpha * 10, Mood(1, 2), 3)
        Assert.InRange(Mood(1, 8), 100.0!, 106.0!)
    End Sub

    <Fact>
    Public Sub EsmoothRunsBackwardOnTheBackwardSeries()
        ' The backward row is smoothed from its last period toward its first, so Mood(2, 8) is
        ' kept and Mood(2, 7) moves by alpha. Row 1 stays at 0.
        Dim alpha = Smooth(2, 110, 100, 110, 100, 110, 100, 110, 100)
        Assert.Equal(100.0!, Mood(2, 8))
        Assert.Equal(100 + alpha * 10, Mood(2, 7), 3)
        Assert.Equal(0.0!, Mood(1, 7))
    End Sub

    <Fact>
    Public Sub QtrimDropsBlanksAndOnePairOfQuotes()
        Assert.Equal("x", Form.Qtrim(" ""x"" "))
        Assert.Equal("", Form.Qtrim("   "))
    End Sub

    ''' <summary>The postfix form the query evaluates.</summary>
    Private Function Postfix(expression As String) As String
        Dim n As Short
        Form.ReversePolish(expression, n)
        ' ReversePolish fills the global Rpolish from index 1 and returns the token count in n, so
        ' Skip(1) passes over index 0.
        Return String.Join(" ", Rpolish.Skip(1).Take(n))
    End Function

    <Fact>
    Public Sub ReversePolishKeepsConditionsWholeAndOrdersAndOr()
        Assert.Equal("topic<10", Postfix("TOPIC<10"))
        Assert.Equal("topic=1 subtopic<3 &", Postfix("TOPIC=1 AND SUBTOPIC<3"))
        Assert.Equal("a<>2 b>=4 |", Postfix("A<>2 OR B>=4"))
        ' OR is applied before AND, so A=1 OR B=2 AND C=3 becomes (a=1 | b=2) & c=3, and A=1 AND
        ' B=2 OR C=3 becomes a=1 & (b=2 | c=3).
        Assert.Equal("a=1 b=2 | c=3 &", Postfix("A=1 OR B=2 AND C=3"))
        Assert.Equal("a=1 b=2 c=3 | &", Postfix("A=1 AND B=2 OR C=3"))
    End Sub
End Class

''' <summary>
''' Holds the program's shared state as module-level variables and arrays, plus helpers for dates
''' and number formatting. FindPer turns an OLE date serial into a 1-based period index and depends
''' on AggInterval, MinDate, MinY, MinPer, AggRatio and ArInv being set first. It also overwrites
''' the globals Yr, Mo, Dy and Qu as a side effect. When Q3toQ3 is set, Eccentric moves October to
''' December into January of the next year before the quarter is taken. RFmt right-aligns formatted
''' numbers to a fixed width, and MDY2Serial builds a day serial from year, month and day.
''' </summary>
Module Globals
    Public OldR(), Period(), Std(), Valid(), Xseries(), Yseries(), sngY(), sngDate(), Index(), Av1(), Std1(), QValue() As Single

    Public Count(), NItems(), Sign(), CondVar(), EcoSocVar(), NTotItems(), NTotRatios(), MaxLength() As Short

    Public LabelNo(), SortCrit() As Integer

    Public AggInterval, File As String
    Public Fname() As String
    Public InPath, Lv, OldVariable, OutFilePrn, OutFileRoot, QueryInfo, Smooth, strX, Txt, Variable As String
    Public Vl() As String
    Public Delim, Dl, LineIn, Prompt As String
    Public VlVect(), ColLabel() As String

    Public AggRatio, AlphaEst, ArInv As Single
    Public Av() As Single
    Public Curdate, Converge, EValue, ExpProp, Fract, HoldTola, LastConv, LibPct, Mean1, Alpha, Alpha1, _
        SampleN, StdP1, TempReal, Tola, TotalVar, Tot1, UnExp, WtMean, WtStd, X, Degrees, MaxDegree1, MaxDegree2, _
        sngAlpha, sngBeta, CumLp, WMax, HMax, MinM, MaxM, Yscale, Xscale, Mx, WInches, HInches, LvAfter, _
        Mafter, Correct, C As Single

    Public Dat, lngMinY, lngMaxY, MaxDate, MinDate, Rec, RecordCount, Npolls, Nrows As Integer
    Public Ncases() As Integer

    Public Bc, FileNumb, Dot, Dot2, Dot3, Dummy, Dy, Fb, Fc, Iter, I, J, K, L, M, N, Lp, GrafSet, Nfields, _
        PrnOpenFlag, Response, Nvd1, Nvd2, NvarOld, V, VariableCount, VCount, intPeriod, Y, Years, Yr, _
        FileType, IsNa, Column, Row, nColumns, StRelease, MaxW, BoxC, Interval, Jtic, OldYr, MaxH, VBorder, _
        HBorder, Midpoint, RBound, BBound, X1, X2, Y1, Y2, Tic, MMKnown, Ntics, Nyears, tmpN, MaxDay, MaxY, _
        MaxPer, MinDay, MinY, MinPer, Mo, Months, MyXNAME, NPass, Nperiods, NOutRec, NRec, NVar, P, Pass, _
        Qu, TempInteger As Short

    Public Qcall, HeadLine, Dbound As Boolean
    Public Keep() As Boolean
    Public Solution, Q3toQ3, ProcessRecord, Sorted, DumpOpen As Boolean

    Public Const PI As Single = 3.1415927F
    Public Const TwipsPerInch As Integer = 1440

    ''' <summary>
    ''' Each dimension runs from 0 to 1, so every one of these arrays holds four cells.
    ''' </summary>
    Public Mood(1, 1), Issue(1, 1), R(1, 1), Rcor(1, 1), Qhold(1, 1), sngX(1, 1) As Single
    Public Rpolish(120) As String

    Public LogFile As String = ""

    Public CondTF(1, 1) As Boolean

    Public FrRotate As Boolean = False
    Public GBRotate As Boolean = False
    Public USRotate As Boolean = False

    ''' <summary>
    ''' "0" positions always print a digit and "#" positions print only significant digits, so F53
    ''' formats 0.5 as ".500".
    ''' </summary>
    Public F40 As String = "###0"
    Public F53 As String = "#.000"
    Public F83 As String = "###0.000"
    Public F62 As String = "##0.00"

    Public Function FindPer(ByVal DateSerial As Single) As Integer
        ' CInt rounds to the nearest whole number, so a time part of half a day or more moves the
        ' date to the next day.
        Dim TheDate As Date = Date.FromOADate(CInt(DateSerial))
        Yr = TheDate.Year
        Mo = TheDate.Month
        Dy = TheDate.Day
        If Q3toQ3 Then
            Eccentric()
        End If
        ' Quarters come from the month after any Eccentric shift, so months 1 to 3 give 1 and
        ' months 10 to 12 give 4.
        Qu = (Mo - 1) \ 3 + 1
        Dim PerInYear As Short
        Select Case AggInterval
            Case "D"
                FindPer = CInt(DateSerial - MinDate + 1)
            Case "A", "O"
                ' For example, with AggRatio 2 and Yr three years after MinY, Fix(1.5) + 1 gives
                ' period 2.
                FindPer = CInt(Fix((Yr - MinY) / AggRatio) + 1)
            Case Else
                If AggInterval = "Q" Then
                    PerInYear = Qu
                ElseIf AggInterval = "M" Then
                    PerInYear = Mo
                End If
                ' If AggInterval is neither Q nor M, PerInYear stays 0. For example, with ArInv 4
                ' and MinPer 3, the third quarter of MinY gives -4 + 3 + 2 = 1, and the first
                ' quarter of the next year gives 0 + 1 + 2 = 3.
                FindPer = CInt((Yr - MinY - 1) * ArInv + PerInYear + (ArInv - (MinPer - 1)))
        End Select
    End Function

    Public Sub Eccentric()
        ' Dy is left unchanged, and Qu is recomputed from Mo afterwards in FindPer.
        If Mo >= 10 Then
            Mo = 1
            Yr = Yr + 1
            Qu = 1
        End If
    End Sub

    Public Function RFmt(ByVal InValue As Single, ByVal strFmt As String, ByVal intLength As Integer) As String
        Dim strOut As String = StrDup(intLength, " "c)
        strOut = Format(InValue, strFmt)
        ' RSet pads on the left with spaces. For example, 3.14159 with F53 and length 8 gives "
        ' 3.142". A longer string is cut to its leftmost intLength characters.
        strOut = RSet(strOut, intLength)
        Return strOut
    End Function

    Public Function MDY2Serial(ByVal year As Short, ByVal month As Short, ByVal day As Short) As Integer
        Dim DaysInMonth(12) As Short
        Dim Mon As Short
        Dim Days As Integer = 0
        ' February is always stored as 28 here, and the leap day is added separately below.
        For Mon = 1 To 12
            Select Case Mon
                Case 4, 6, 9, 11
                    DaysInMonth(Mon) = 30
                Case 2
                    DaysInMonth(Mon) = 28
                Case Else
                    DaysInMonth(Mon) = 31
            End Select
        Next
        ' OLE date serials count 1 Jan 1900 as day 2, so one day is added to the count.
        Days = (year - 1900) * 365 + 1
        ' Adds one leap day per fourth year from 1904. For example, 1 Jan 1905 is 5*365 + 1 + 1 + 1
        ' = 1828.
        Days = Days + (year - 1 - 1900) \ 4
        For Mon = 2 To month
            Days = Days + DaysInMonth(Mon - 1)
        Next
        ' Only divisibility by 4 counts as a leap year, with no century rule.
        If year Mod 4 = 0 And month > 2 Then
            Days = Days + 1
        End If
        Days = Days + day
        MDY2Serial = Days
    End Function

End Module

Option Strict Off
Option Explicit On

Imports System.Math

Partial Class Form1
    Inherits System.Windows.Forms.Form

    Sub Driver()
        Dim Timex As Date
        Dim ans3 As Short
        Dim strOutput As String = ""
        Dim strValue As String
        Dim strOutL As String = ""
        For Pass = 1 To NPass  'process both dimensions
            If Pass = 2 Then PrintLine(1, vbCrLf & vbCrLf & vbCrLf & _
                   "Iteration History: Dimension " & Pass)
            ' Starting far above any tolerance makes the first iteration always run DyadRatios.
            Converge = 999.0!
            ' Restored each pass because logOutput doubles Tola whenever convergence worsens.
            Tola = HoldTola
            Solution = False
            GrafSet = 0
            For Iter = 1 To 100
                Fc = Iter Mod 7

                ' The iteration on which Converge first reaches Tola only logs, with Solution set,
                ' so loadings are printed. If 100 iterations pass without that, Solution stays
                ' False and no loadings are printed.
                If Converge > Tola Then
                    DyadRatios()
                    logOutput()
                Else
                    Solution = True
                    logOutput()
                    Exit For
                End If

            Next Iter

            If Pass < NPass Then 'Proceed to second pass
                ans3 = MessageBox.Show("Click OK to Proceed to Second Dimension", "First Dimension Solution", _
                         MessageBoxButtons.OKCancel)
                If ans3 = MsgBoxResult.Cancel Then End
                Using g As Graphics = CreateGraphics()
                    g.Clear(BackColor)  'Do not try to use BackStyle
                End Using
            End If

            If Pass < NPass Then
                If PrnOpenFlag = 0 Then 'open OutFilePrn once
                    FileOpen(3, OutFilePrn, OpenMode.Output)
                    PrnOpenFlag = 1
                End If
                Print(3, "")
                For J = 1 To Nperiods
                    Yr = Int(Period(J))
                    strValue = Format(Mood(Fb, J), "###0.000")
                    Select Case AggInterval
                        Case "M", "Q" 'Monthly or Quarterly
                            ' Scales the fractional part of the period to a sub-period number,
                            ' e.g. Fract 4 and period 1990.5 give P = 2.
                            P = Fract * (Period(J) - Yr)
                            strOutput = CStr(Yr) & "," & CStr(P) & "," & strValue
                        Case "A"  'Annual
                            strOutput = CStr(Yr) & "," & strValue
                        Case "O"  'Other Numeric
                            strOutput = CStr(Yr) & "," & CStr(Yr + Years - 1) _
                                & "," & strValue
                        Case "D"
                            ' Curdate is an OLE date serial, so period 1 is MinDate and each later
                            ' period is one day on.
                            Curdate = J - 1 + MinDate  'First date will be Min
                            Timex = Date.FromOADate(Curdate)
                            strOutput = CStr(Curdate) & "," & Format(Timex, "Short Date") & "," & _
                                    strValue
                    End Select
                    PrintLine(3, strOutput)
                Next J
                ' Must follow writing the first-dimension series, because it overwrites Issue with
                ' residuals for the second pass.
                Residualize()
            Else 'This is second pass-last output
                If PrnOpenFlag = 0 Then 'open OutFilePrn once
                    FileOpen(3, OutFilePrn, OpenMode.Output)
                    PrnOpenFlag = 1
                End If
                Print(3, "")
                For J = 1 To Nperiods
                    Yr = Int(Period(J))
                    strValue = Format(Mood(Fb, J), "###0.000")
                    Select Case AggInterval
                        Case "M", "Q" 'Monthly or Quarterly
                            P = Fract * (Period(J) - Yr)
                            strOutput = CStr(Yr) & "," & CStr(P) & "," & strValue
                        Case "A"  'Annual
                            strOutput = CStr(Yr) & "," & strValue
                        Case "O"  'Other Numeric
                            strOutput = CStr(Yr) & "," & CStr(Yr + Years - 1) _
                                & "," & strValue
                        Case "D"
                            Curdate = J - 1 + MinDate  'First date will be Min
                            Timex = Date.FromOADate(Curdate)
                            strOutput = CStr(Curdate) & "," & Format(Timex, "Short Date") & "," & _
                                    strValue
                    End Select

                    PrintLine(3, strOutput)
                Next J
                lblStatus.Text = " Execution Completed for Dimension " & Pass.ToString & " in " _
                    & (Iter - 1).ToString & " Iterations"
                If FrRotate Or GBRotate Or USRotate Then
                    Rotate2()
                End If
            End If
        Next Pass 'NPass
        ' By now WtMean and WtStd hold the first-pass values, because logOutput restores them on
        ' later passes.
        Print(1, vbCrLf & "Weighted Average Metric: Mean: ")
        strX = Format(WtMean, "###.00")
        Print(1, Space(6 - Len(strX)) & strX & " St. Dev: ")
        strX = Format(WtStd, "###.00")
        Print(1, Space(6 - Len(strX)) & strX)
        cmdCancel.Text = "OK"
    End Sub 'Driver -- End of main body of calculations

    Sub logOutput()
        Dim Delta As Single
        Dim MaxVar As String

        Dim lngX As Integer
        Dim WtProp As Single
        Dim StrLs As Short
        Dim NRtot As Short
        Dim Tota As Short
        Dim Nobs As Short
        Dim PropCases As Single
        Dim Swl As Single
        Dim lngMax As Integer

        Dim LoadLine As String = ""
        Dim IterLine As String = ""
        Dim LoadStr As String
        Dim LoadWt(NVar) As Single
        Dim SortNcase(NVar) As Integer

        Dim Reliability As Single

        ' The name column is never narrower than 10 characters.
        StrLs = 10
        For V = 1 To NVar 'Find maximum string length
            If Len(Vl(V)) > StrLs Then StrLs = Len(Vl(V))
        Next V

        If Solution And Pass = NPass Then
            PrintLine(1, vbCrLf & vbCrLf & "Loadings and descriptive variable information")
            PrintLine(1, Space(StrLs + 13) & "       Dim 1     Dim 2")
            PrintLine(1, "Vn        Variable" & Space(StrLs - 8) & _
                    "Cases Loading   Loading   Mean    Std Deviation")
            For I = 1 To StrLs + 5
                Print(1, "-")
            Next I
            PrintLine(1, "------------------------------------------------------")
        End If

        WtProp = 0
        WtMean = 0
        WtStd = 0
        EValue = 0
        Converge = 0!
        Tota = 0
        NRtot = 0
        TotalVar = 0
        ReDim Xseries(Nperiods)
        ReDim Yseries(Nperiods)
        For P = 1 To Nperiods
            Yseries(P) = Mood(Fb, P)
        Next P

        For V = 1 To NVar 'for each variable, calculate the R-squared for this pass and compare to the last pass
            SortNcase(V) = 0
            Nobs = 0

            For P = 1 To Nperiods 'Load up the time-periods blank variables have R = 0
                Xseries(P) = Issue(P, V)
                ' A zero value counts as missing.
                If Xseries(P) <> 0 Then Nobs = Nobs + 1   'Nobs = # of observations
            Next P

            Ncases(V) = Nobs 'Count observations
            'Check standard deviations: if too small, skip the correlation
            If Std(V) > 0.001 Then R(Pass, V) = Corr(Nperiods) 'Here is the correlation
            LoadWt(V) = R(1, V) * Ncases(V) 'Loading weighted by cases
            ' The second-dimension loading is shrunk by the variance already explained, e.g. R1 =
            ' 0.8 and raw 0.5 give 0.5 * 0.36 = 0.18.
            If Pass = 2 Then R(Pass, V) = R(Pass, V) * (1 - R(1, V) ^ 2) 'Residual R squared
            If Pass = 2 Then lblStatus.Text = "Estimate Dimension 2"
            'Diagnostics and desciptive statistics all passes
            NRtot = NRtot + 1 'Number of variables
            PropCases = Nobs / Nperiods 'Propotion of cases per variable
            ' An item present in half the periods with R = 0.6 adds 0.5 * 0.36 = 0.18.
            EValue = EValue + PropCases * R(Pass, V) ^ 2 'Eigenvalue contribus
            TotalVar = TotalVar + PropCases 'Total variation explained

            If Nobs > 3 Then Delta = Abs(R(Pass, V) - OldR(V))
            ' Change is weighted by coverage, so an item seen in 10 of 40 periods counts a
            ' quarter.
            Delta = Delta * (Nobs / Nperiods) 'weight by observation proportion
            'Update convergence measure
            If Delta > Converge Then
                Converge = Delta
                MaxVar = Vl(V)
            End If
            OldR(V) = R(Pass, V)  'update latest correlation
            Sign(V) = Math.Sign(R(Pass, V)) 'update latest signs
            ' Valid and Sign are the weight and direction DyadRatios uses on the next iteration.
            Valid(V) = R(Pass, V) ^ 2 'update latest valid weights
            Tota = Tota + 1 'accumulate number of variables in a tabulation

            WtMean = WtMean + Av(V) * Valid(V)  'accumulate descriptive means and standard deviations
            WtStd = WtStd + Std(V) * Valid(V)  'accumulate descriptive means and standard deviations

            WtProp = WtProp + Valid(V)  'Weighted proportions
        Next V

        If Solution And Pass = NPass Then 'Here is where we sort and print out the variables
            'Sort variables by weighted loading
            For V = 1 To NVar
                ' Selection sort: each outer step ranks the largest unranked LoadWt as V. The
                ' strict > keeps the lower index first on ties.
                Swl = -9999
                For lngX = 1 To NVar
                    If SortNcase(lngX) = 0 AndAlso LoadWt(lngX) > Swl Then lngMax = lngX : Swl = LoadWt(lngX)
                Next lngX
                SortNcase(lngMax) = V  'SortNcase holds the variable location
            Next V

            For lngX = 1 To NVar
                For V = 1 To NVar
                    If SortNcase(V) = lngX Then
                        strX = Space(StrLs - Vl(V).Length) & Vl(V)
                        LoadLine = String.Format("{0,5:###} {1,12}{2,5:###}{3,9:##.000}{4,9:##.000}{5,10:#####.000}{6,10:#####.000}", _
                            V, strX, Ncases(V), R(1, V), R(2, V), Av1(V), Std1(V))
                        PrintLine(1, LoadLine)
                    End If
                Next V
            Next lngX

        End If 'Solution "Y"
        If WtProp > 0 Then WtMean = WtMean / WtProp 'Weighted average variable metric mean
        If WtProp > 0 Then WtStd = WtStd / WtProp 'Weighted average variable metric
        'Weighted upon exit of passes
        If Pass = 1 Then
            Mean1 = WtMean
            StdP1 = WtStd
        Else
            WtMean = Mean1
            WtStd = StdP1
        End If

        Reliability = fnFrontBack()

        If Not Solution Then 'Display iteration information
            IterLine = String.Format("{0,4:###}{1,12:#.0000}{2,10:##.000}{3,6:###}{4,12:##.000}{5,7:##.000}{6,7:##.000}", _
            Iter, Converge, Tola, Tota, Reliability, Alpha1, Alpha)
            PrintLine(1, IterLine)
        End If
        ' Each worsening doubles the tolerance, e.g. 0.001 to 0.002, which lets a wandering run
        ' still stop before 100 iterations.
        If Converge > LastConv Then Tola = 2 * Tola
        LastConv = Converge
        If Solution Then
            LoadStr = ""
            If Pass > 1 Then
                UnExp = TotalVar
                TotalVar = UnExp * TotalVar
                EValue = EValue * UnExp
            End If
            If Pass = 1 Then
                ExpProp = EValue / TotalVar
                Tot1 = TotalVar
            Else
                Dim sngTmp As Single
                sngTmp = EValue / TotalVar
                ' The second dimension's total is what the first left unexplained, e.g. ExpProp
                ' 0.6 and Tot1 10 give 4.
                TotalVar = (1 - ExpProp) * Tot1
                EValue = sngTmp * TotalVar
                ExpProp = EValue / Tot1
            End If
            LoadStr = vbCrLf & "Dimension " & Pass & " Information" & vbCrLf & _
                "Eigen Estimate " & Format(EValue, "###.##") & " of possible " & _
                Format(Tot1, "###.##")
            PrintLine(1, LoadStr)
            LoadStr = "  Pct Variance Explained: " & Format(100 * ExpProp, "###.##")
            PrintLine(1, LoadStr)
        End If
    End Sub 'logOutput

    Sub DyadRatios()
        Static CountsDone As Boolean
        Dim D As Single
        Dim Mean As Single
        Dim SStq As Single
        Dim SS As Single
        Dim StrBak As String
        Dim LastJ As Short
        Dim PFirst, Beg, End1, Fin As Short
        Dim Beg2, Fin2 As Short
        Dim Num, HowMany As Short
        Dim K, P As Short
        Dim X1, X2, IR As Single
        Dim Sum, SumSq As Single

        lblStatus.Text = "Estimate Dimension " & Pass
        For Fb = 1 To 2 '1 is forward; 2 is backward Launch either the forward or backward algorithm
            StrBak = "Forward "
            If Fb = 2 Then StrBak = "Backward "
            If Fb = 1 Then
                ' The forward sweep is anchored at 100. The backward sweep starts from the forward
                ' sweep's last value, so both share one scale.
                PFirst = 1 : Mood(Fb, PFirst) = 100
                Beg = 2 : End1 = Nperiods : Fin = 1
                LastJ = 1
            Else
                PFirst = Nperiods : Mood(Fb, PFirst) = Mood(1, Nperiods)
                Beg = Nperiods - 1
                End1 = 1 : Fin = -1
                LastJ = Nperiods
            End If
            ' Each period averages ratio estimates from every period already set: earlier ones
            ' going forward, later ones going backward.
            For J = Beg To End1 Step Fin
                Mood(Fb, J) = 0
                Num = 0
                If Fb = 1 Then
                    Beg2 = 1 : Fin2 = J - 1
                Else
                    Beg2 = J + 1 : Fin2 = Nperiods
                End If
                For K = Beg2 To Fin2
                    D = 0 'D holds the weighted sum of ratio estimates
                    SS = 0 'SS holds the sum of the weights
                    HowMany = 0
                    For V = 1 To NVar
                        X1 = Issue(J, V) 'X1 is the value at time j
                        X2 = Issue(K, V) 'X2 is the value at time k
                        ' The product is zero when either value is missing or the item has no
                        ' weight, so such pairs are skipped.
                        If X1 * X2 * Valid(V) <> 0 Then 'identify missing and zero values; if there is no missing value we can go ahead
                            HowMany = HowMany + 1  'Howmany holds the number of variables with legit valus for time J and K
                            IR = X1 / X2
                            'If sign(v) is less than 0 then take the inverse of the ratio.
                            If Sign(V) < 0 Then IR = 1 / IR
                            ' X1 = 60, X2 = 50 and Mood(K) = 100 give an estimate of 120, weighted
                            ' by Valid.
                            D = D + Valid(V) * IR * Mood(Fb, K)
                            SS = SS + Valid(V)
                        End If
                    Next V
                    If HowMany > 0 Then
                        Num = Num + 1
                        ' Within a comparison period the estimate is the Valid-weighted mean.
                        ' Across comparison periods each counts equally.
                        Mood(Fb, J) = Mood(Fb, J) + D / SS
                    End If
                Next K
                NItems(J) = Num
                If Num > 0 Then
                    Mood(Fb, J) = Mood(Fb, J) / Num 'Average the ratios
                Else
                    ' With no overlapping pairs the previous period's value carries over. For the
                    ' first J that is the anchor.
                    Mood(Fb, J) = Mood(Fb, LastJ)
                End If
                LastJ = J
            Next J 'J

            If Smooth = "Y" Then
                Esmooth(Alpha)
            Else
                Alpha1 = 1 : Alpha = 1
            End If
            ' Alpha1 keeps the forward alpha for the iteration display.
            If Smooth = "Y" And Fb = 1 Then Alpha1 = Alpha
            DrawGraph()
        Next Fb

        Fb = 3
        Sum = 0
        SumSq = 0
        For P = 1 To Nperiods
            ' Fb = 3 holds the combined series that Residualize regresses on.
            Mood(Fb, P) = (Mood(1, P) + Mood(2, P)) / 2
        Next P

        For P = 1 To Nperiods
            Sum = Sum + Mood(Fb, P)
            SumSq = SumSq + Mood(Fb, P) ^ 2
        Next P
        Mean = Sum / Nperiods

        'Save the current mean and std for transformation to wcalc type metric
        SStq = Sqrt(SumSq / Nperiods - Mean ^ 2)

        'Transform dimension 1 results now to metric of correlations
        For P = 1 To Nperiods
            ' Rescales to mean WtMean and deviation WtStd, e.g. mean 100, SStq 10, WtStd 5 and
            ' WtMean 50 turn 110 into 55. A constant series makes SStq zero, and the Single
            ' division gives NaN or Infinity rather than an error.
            Mood(Fb, P) = (Mood(Fb, P) - Mean) * WtStd / SStq + WtMean
        Next P

        ' Static flag, so the counts come from Issue as it stands on the first call, before
        ' Residualize rewrites it.
        If CountsDone = False Then 'Set up for output
            ReDim NTotItems(Nperiods)
            ReDim NTotRatios(Nperiods)

            For P = 1 To Nperiods 'for each observation...
                For V = 1 To NVar
                    ' Only positive values count here.
                    If Issue(P, V) > 0 Then 'if this variable at this period is NOT 0
                        NTotItems(P) = NTotItems(P) + 1  'add to totitems at this period
                        For K = 1 To Nperiods
                            If K <> P And Issue(K, V) > 0 Then  'if this variable at THIS period is NOT 0
                                ' For each item present at P, this counts the other periods where
                                ' that item is also present.
                                NTotRatios(P) = NTotRatios(P) + 1 'add to ratios
                            End If
                        Next K
                    End If
                Next V
            Next P
            CountsDone = True
        End If

    End Sub 'DyadRatios


    Sub Residualize()
        'Remove the ratio expected value from the current issues
        ' and create new issues that contain this information

        Dim lngCount As Integer
        Dim iCol As Short
        Dim sngRes As Single

        ' The first loop counts non-zero cells so the arrays are sized exactly before the second
        ' loop fills them.
        lngCount = 0
        iCol = NPass - 1
        For V = 1 To NVar 'for each variable
            For P = 1 To Nperiods
                If Issue(P, V) Then lngCount = lngCount + 1  ' count the cases that are not zero
            Next P
        Next V

        ReDim sngY(lngCount)
        ReDim sngX(lngCount, NPass - 1)
        lngCount = 0

        For V = 1 To NVar
            For P = 1 To Nperiods
                If Issue(P, V) Then
                    lngCount = lngCount + 1
                    If Sign(V) > 0 Then
                        sngY(lngCount) = Issue(P, V)
                    Else
                        ' Negatively signed items are reflected so they move with the estimate,
                        ' e.g. 70 becomes 130.
                        sngY(lngCount) = (-Issue(P, V)) + 200
                    End If
                    ' All items are stacked into one regression against the combined series.
                    sngX(lngCount, iCol) = Mood(3, P)
                End If
            Next P
        Next V
        Regress(lngCount)

        'Find the residual values
        lngCount = 0
        For V = 1 To NVar
            For P = 1 To Nperiods
                If Issue(P, V) Then
                    lngCount = lngCount + 1
                    sngRes = sngY(lngCount) - (sngAlpha + sngBeta * sngX(lngCount, Pass))
                    ' The residual is re-centred on 100 with the item's sign restored, e.g.
                    ' residual -5 with Sign -1 gives 105. Zero cells are untouched, so missing
                    ' values stay missing.
                    Issue(P, V) = 100 + (Sign(V) * sngRes)
                End If
            Next P
        Next V

    End Sub

    ''' <summary>
    ''' Simple least squares of sngY on column NPass - 1 of sngX over rows 1 to lngN. Results go to
    ''' sngAlpha and sngBeta. lngN = 0 gives 0/0, which is NaN.
    ''' </summary>
    Public Sub Regress(ByVal lngN As Integer)
        'Run a regression using Single computation.
        Dim sngXCV, sngYCV As Single
        Dim sngCov, sngYVar As Single
        Dim sngXStd, sngYStd As Single
        Dim sngCorrel As Single
        Dim lngI As Integer
        Dim sngNV, sngXV, sngYV As Single
        Dim sngNCV, sngMSDX, sngMSDY As Single
        Dim sngXY As Single
        Dim sngXi, sngYi As Single

        'Find the component means
        sngXV = 0.0#
        sngYV = 0.0#
        sngMSDX = 0.0#
        sngMSDY = 0.0#
        sngXY = 0.0#
        sngNV = 0.0#
        For lngI = 1 To lngN
            sngXi = sngX(lngI, NPass - 1)
            sngYi = sngY(lngI)
            sngNV = sngNV + 1
            sngXV = sngXV + sngXi
            sngYV = sngYV + sngYi
            sngMSDX = sngMSDX + sngXi ^ 2
            sngMSDY = sngMSDY + sngYi ^ 2
            sngXY = sngXY + sngYi * sngXi
        Next lngI

        'Find the general means
        sngXCV = sngXV / sngNV
        sngYCV = sngYV / sngNV

        'and variances
        sngNCV = (sngMSDX - (sngXV * sngXV / sngNV))
        sngYVar = (sngMSDY - (sngYV * sngYV / sngNV))

        'and standard deviations
        sngXStd = Sqrt(sngNCV / sngNV)
        sngYStd = Sqrt(sngYVar / sngNV)

        'and correlations
        sngCov = sngXY - (sngXV * sngYV / sngNV)
        ' Correlation times sngYStd / sngXStd equals covariance over the variance of X.
        sngCorrel = sngCov / Sqrt(sngNCV * sngYVar)
        'return the regression estimates
        sngBeta = sngCorrel * sngYStd / sngXStd
        sngAlpha = sngYCV - sngBeta * sngXCV

    End Sub 'Regress

    ''' <summary>
    ''' Correlation of Xseries with Yseries over periods 1 to N, leaving out periods where
    ''' Xseries is 0 (missing).
    ''' </summary>
    Function Corr(ByVal N As Short) As Single
        Dim P As Short
        Dim Cnt, Sx, Sy, Sxx, Syy, Sxy As Double
        For P = 1 To N
            If Xseries(P) <> 0 Then
                Cnt = Cnt + 1
                Sx = Sx + Xseries(P)
                Sy = Sy + Yseries(P)
                Sxx = Sxx + Xseries(P) ^ 2
                Syy = Syy + Yseries(P) ^ 2
                Sxy = Sxy + Xseries(P) * Yseries(P)
            End If
        Next P
        Corr = (Sxy - Sx * Sy / Cnt) / Sqrt((Sxx - Sx ^ 2 / Cnt) * (Syy - Sy ^ 2 / Cnt))
    End Function

    ''' <summary>
    ''' Reliability: the correlation of the forward and backward series over all periods.
    ''' </summary>
    Function fnFrontBack() As Single
        Dim P As Short
        ReDim Xseries(Nperiods)
        ReDim Yseries(Nperiods)
        For P = 1 To Nperiods
            Xseries(P) = Mood(1, P)
            Yseries(P) = Mood(2, P)
        Next P
        fnFrontBack = Corr(Nperiods)
    End Function

    ''' <summary>
    ''' Simple exponential smoothing of Mood(Fb, P) in the sweep's direction. The constant is the
    ''' one of 0.01, 0.02 ... 1 with the smallest sum of squared one-step errors, and is handed
    ''' back through AlphaOut.
    ''' </summary>
    Sub Esmooth(ByRef AlphaOut As Single)
        Dim K, P, First, Last, Dir As Short
        Dim A, S, E, SSE, BestSSE As Single
        If Fb = 1 Then First = 1 : Last = Nperiods : Dir = 1 Else First = Nperiods : Last = 1 : Dir = -1
        BestSSE = -1
        For K = 1 To 100
            A = K / 100
            S = Mood(Fb, First)
            SSE = 0
            For P = First + Dir To Last Step Dir
                E = Mood(Fb, P) - S
                SSE = SSE + E ^ 2
                S = S + A * E
            Next P
            If BestSSE < 0 Or SSE < BestSSE Then BestSSE = SSE : AlphaOut = A
        Next K
        S = Mood(Fb, First)
        For P = First + Dir To Last Step Dir
            S = S + AlphaOut * (Mood(Fb, P) - S)
            Mood(Fb, P) = S
        Next P
    End Sub

    ''' <summary>
    ''' Turns each item's loadings R(1, V), R(2, V) by the whole-degree angle that gives the
    ''' economic items (EcoSocVar = 1) the largest mean squared loading on dimension 1, and prints
    ''' the turned loadings to the log.
    ''' </summary>
    Sub Rotate2()
        Dim Deg As Short
        Dim Rad, Ssq, Best, R1 As Single
        Best = -1
        For Deg = 0 To 179
            Rad = Deg * PI / 180
            Ssq = 0
            For V = 1 To NVar
                If EcoSocVar(V) = 1 Then Ssq = Ssq + (R(1, V) * Cos(Rad) + R(2, V) * Sin(Rad)) ^ 2
            Next V
            If Ssq > Best Then Best = Ssq : Degrees = Deg
        Next Deg
        Rad = Degrees * PI / 180
        PrintLine(1, vbCrLf & "Rotated Loadings: " & Degrees & " Degrees")
        For V = 1 To NVar
            R1 = R(1, V) * Cos(Rad) + R(2, V) * Sin(Rad)
            R(2, V) = R(2, V) * Cos(Rad) - R(1, V) * Sin(Rad)
            R(1, V) = R1
            PrintLine(1, String.Format("{0,5:###} {1,12}{2,9:##.000}{3,9:##.000}", V, Vl(V), R(1, V), R(2, V)))
        Next V
    End Sub
End Class

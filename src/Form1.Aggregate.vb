Partial Class Form1
    Inherits System.Windows.Forms.Form

#Region "_______________  Aggregation and Reduction ___________"

    Sub Aggregate(ByRef lngRows As Integer)
        'Purpose: to identify a set of valid dates and items to be
        'calculated and pass on to driver to do calculations.

        Dim Summand As Single
        Dim LabelPrevious As Integer, Ndates As Integer, CountTemp As Short, CasesTemp As Single
        ReDim Av(NVar)
        ReDim Std(NVar)
        ReDim Av1(NVar)
        ReDim Std1(NVar)
        ReDim Issue(Nperiods, NVar)
        ReDim Count(Nperiods)
        ReDim NItems(Nperiods)
        ReDim R(2, NVar)
        ReDim OldR(NVar)
        Dim PeriodIndex, ValidItems As Short
        Dim SumCumSqTemp As Single, Variance, CumSum As Single

        Ndates = 0
        ' If start and end dates are given, then only include the 
        ' records within those dates for aggregration.

        For I = 1 To lngRows
            ' Compacting in place is possible because Ndates never exceeds I, so a kept record
            ' only overwrites a slot already read.
            If sngDate(I) >= MinDate And sngDate(I) <= MaxDate Then
                Ndates = Ndates + 1
                Vl(Ndates) = Vl(I)
                LabelNo(Ndates) = LabelNo(I)
                sngDate(Ndates) = sngDate(I)
                Index(Ndates) = Index(I)
                Ncases(Ndates) = Ncases(I)
            End If
        Next I

        For I = 1 To Ndates
            PeriodIndex = FindPer(sngDate(I))
            ' The key packs item and period into one number, e.g. label 3 in period 12 gives
            ' 300012. It stays unique only while period indexes are below 100000.
            SortCrit(I) = (LabelNo(I) * 100000) + PeriodIndex
        Next I


        ' Generally it is the case that records can be combined for an item in 
        'one time point.  i.e. country monthly data can be reduced to a 
        'yearly estimate for including in a model.
        LabelPrevious = 0  '  Initialise storage variables
        For I = 1 To Ndates
            PeriodIndex = FindPer(sngDate(I))

            ' Tallies restart whenever the key changes, so records for one item and period are
            ' combined only if they are adjacent. A group that reappears later restarts and
            ' overwrites the earlier value.
            If SortCrit(I) <> LabelPrevious Then   ' Check for change in item or time point

                Summand = Index(I) * Ncases(I)      ' Initialise tallies for new item/time point
                CasesTemp = Ncases(I)
            Else
                Summand = Summand + (Index(I) * Ncases(I))   ' Add Tally until item changes
                CasesTemp = CasesTemp + Ncases(I)  '+ Ncases(i) Itemwise multiple records can be 
            End If                                 ' for a single timepoint are added to yield count
            ' This gives a case-weighted mean, rewritten after every record so the last write
            ' holds the full group. For example, 50 with 100 cases and 60 with 300 cases gives
            ' 57.5.
            Issue(PeriodIndex, LabelNo(I)) = Summand / CasesTemp  ' Set Time/Item value to Srng(I)/Count
            ' Labels are stored by item number so that Vl(V) names column V of Issue.
            Vl(LabelNo(I)) = Vl(I)
            LabelPrevious = SortCrit(I)
        Next I


#Region "Normalisation Calculations"


        ' Next Segment calculates Mean==0, Variance=1 
        ' for each adequate variable (items should have valid values for at
        ' least 2 time points)
        ' ------------------------------------------------------------------
        For V = 1 To NVar
            ' First calculate the mean and variance of the distribution of valid values
            CumSum = 0
            SumCumSqTemp = 0
            CountTemp = 0
            For P = 1 To Nperiods
                ' A value of exactly 0 counts as missing here and in every later validity check.
                If Issue(P, V) <> 0 Then
                    CountTemp = CountTemp + 1
                    CumSum = CumSum + Issue(P, V)
                End If
            Next

            If CountTemp > 1 Then   'If there are >1 valid (non missing) values.

                Av(V) = CumSum / CountTemp
                For P = 1 To Nperiods
                    If Issue(P, V) <> 0 Then
                        SumCumSqTemp = SumCumSqTemp + (Issue(P, V) - Av(V)) ^ 2
                    End If
                Next
                ' This is the population variance, dividing by the count and not count minus 1.
                ' For example, 40 and 60 give mean 50, variance 100 and std 10.
                Variance = SumCumSqTemp / CountTemp
                If Variance < 0 Then Variance = 0
                Std(V) = CSng(Math.Sqrt(Variance))  ' Standard error = sqrt(variance)

                ' For each variable set mean=100, std=10
                '  to normalise values
                For P = 1 To Nperiods
                    ' Missing zeros are left at 0 so they stay missing, and nothing is rescaled
                    ' when Std is 0. For example, 60 with mean 50 and std 10 becomes 110.
                    If Issue(P, V) <> 0 And Std(V) > 0 Then Issue(P, V) = 100 + 10 * (Issue(P, V) - Av(V)) / Std(V)
                Next
            Else
                ' Std 0 marks the series for removal in ReduceMat.
                Av(V) = 100
                Std(V) = 0
            End If
        Next V

#End Region

        ' -----------------------------------------------------------------
        ReduceMat()   ' Calls Sub to get rid of zero variance or low N variables
        ' ------------------------------------------------------------------
        If FrRotate Then FranceVars()  ' Set up EcoSoc R values if required
        If GBRotate Then GBvars()
        If USRotate Then USVars()

        OutFilePrn = InPath & OutFileRoot & ".Csv"
        LogFile = InPath & OutFileRoot & ".log"
        ' Output mode replaces any existing log. File 1 is not closed here.
        FileOpen(1, LogFile, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
        PrintLine(1, "Estimation Report for File: " & File & vbCrLf)
        If Qcall Then PrintLine(1, QueryInfo)
        PrintLine(1, Ndates & " records after date scan")
        PrintLine(1, "")

        ' With periods of 12 months or more, only years are printed.
        If Months >= 12 Then
            PrintLine(1, "Period: " & MinY & " to " & MaxY & ", " & Nperiods & " Time Points")
        Else
            PrintLine(1, "Period: " & MinY & "." & MinPer & " to " & MaxY & "." & MaxPer & ", " & Nperiods & " Time Points")
        End If

        PrintLine(1)
        PrintLine(1, "Number of Series: " & NVar)

        PrintLine(1)


        If Smooth = "Y" Then PrintLine(1, "Exponential Smoothing: On") Else PrintLine(1, "Exponential Smoothing: Off")

        PrintLine(1, vbCrLf & "Iteration History: Dimension " & Pass)

        PrintLine(1, "Iter Convergence Criterion Items Reliability AlphaF AlphaB")

        ' This loop calculates the number of valid observations 
        ' (for each time point) that are available for inclusion in 
        ' the reliability model. 

        For P = 1 To Nperiods    ' Do for each time point
            ValidItems = 0  ' Initialise number of valid items to 0
            For V = 1 To NVar    ' Check each item

                If Issue(P, V) <> 0 Then   ' Check data for valid data 
                    ValidItems = ValidItems + 1    ' Store tally for number of valid items
                End If
            Next
            ' Count(P) is the number of non-missing reduced series in period P.
            Count(P) = ValidItems    ' store number of valid items for the period
        Next

        ' These are sized after reduction, so they cover only surviving series. Every series
        ' starts valid with positive sign.
        ReDim Sign(NVar), Valid(NVar), Mood(3, Nperiods)
        For V = 1 To NVar
            ' Initialise valid storage vector to valid (=1) 
            Valid(V) = 1
            Sign(V) = 1      'Set sign vector to 1
        Next

        ' ----------------------------------------------------------------
        ' Go to Driver to calculate affinity matrix for valid variables
        Driver()

    End Sub

    Sub ReduceMat()

        Dim Count As Short, Found As Boolean, Var2 As Short, ValidItems As Short
        'This routine eliminates variables with no variance
        'or with only one or less observations.

        ' ------ Next Segment reduces the array and eliminates any rows
        ' that cannot be valid.
        Count = 0
        For V = 1 To NVar
            ' First calculate number of valid observations
            ValidItems = 0
            For P = 1 To Nperiods
                If Issue(P, V) <> 0 Then
                    ValidItems = ValidItems + 1
                End If

            Next P
            'Count then number of  candidates for deletion
            If Std(V) < 0.001 Or ValidItems < 2 Then Count = Count + 1
        Next V

        ' NvarOld keeps the pre-reduction count that bounds the search through the old columns.
        NvarOld = NVar
        NVar = NVar - Count
        ' ReDim without Preserve discards the earlier case counts.
        ReDim Ncases(NVar)

        ' Now eliminate the bad items
        Var2 = 1
        Found = False
        ' Survivors move forward in place, which works because Var2 is never behind V.
        For V = 1 To NVar
            'Search to find next valid item
            Do While Not Found And Var2 <= NvarOld
                If Std(Var2) > 0.001 Then
                    For P = 1 To Nperiods
                        Issue(P, V) = Issue(P, Var2)
                    Next P
                    ' also need to save the variable label from the original label list

                    Vl(V) = Vl(Var2)
                    Av(V) = Av(Var2)
                    Std(V) = Std(Var2)

                    ' Need to save an original array for reconstruction later
                    Av1(V) = Av(V)
                    Std1(V) = Std(V)
                    Var2 = Var2 + 1
                    Found = True
                Else
                    Var2 = Var2 + 1
                End If
            Loop
            Found = False
        Next V
        'at the conclusion of the above procedure, the Issue array
        'should contain only the means of time series of interest
        'ready to begin iterative calculation of affinity matrix.

    End Sub

    Sub FranceVars()
        ReDim EcoSocVar(NVar)
        Nvd1 = 8
        Nvd2 = 5
        For J = 1 To NVar
            EcoSocVar(J) = 0  ' Initialise EconSoc var list to 0
            ' 1 marks an economic item, 2 a social item and 0 neither. Labels must match a listed
            ' name exactly.
            Select Case Vl(J)
                Case "Control", "Intervene", "libechang", "liberalism", "nationalisations", "priorite", "privatisations", "SSyndicat"
                    EcoSocVar(J) = 1
                Case "chezsoi", "Evote", "homosex", "immigcult", "Mort"
                    EcoSocVar(J) = 2
            End Select
        Next J
    End Sub

    Sub GBvars()
        ReDim EcoSocVar(NVar)
        Nvd1 = 15
        Nvd2 = 14
        For J = 1 To NVar
            EcoSocVar(J) = 0  ' Initialise EconSoc var list to 0
            Select Case Vl(J)
                Case "BUSPOWER", "DOLE", "EDUC", "GOVRESP1", "INCOMGAP", "NATPRIV", "PRENTBST", "PROUDWLF", "REDISTRB", "TAXSPEND", "TAXSPND1", "TUESSEN", "TUGOOD", "TUPOWER", "WEALTH"
                    EcoSocVar(J) = 1
                Case "ABORT1", "Evote", "ABORT2FR", "CARTAXHI", "CENSOR", "CHOPPWOM", "CRIME1", "DEATHAPP", "HOMOSEX", "IMMMANY2", "MONARCHY", "NUCENER3", "OBEY", "STIFSENT", "TRADVALS"
                    EcoSocVar(J) = 2
            End Select
        Next J
    End Sub

    Sub USVars()
        ReDim EcoSocVar(NVar)
        Nvd1 = 15
        Nvd2 = 10
        For J = 1 To NVar
            EcoSocVar(J) = 0
            Select Case Vl(J)
                Case "HANDGUN", "TAX", "RPHEALTH", "EDMORE", "NATENVIR", "NYTHINS2", "HELPSICK", "GALNEEDY", "NATHEAL", "RACOPEN", "MHEALTH3", "EQUALOPP", "SERVSPND", "JOBS-TR", "NATRACE"
                    EcoSocVar(J) = 1
                Case "CAPPUN", "HOMOMAR", "CAPPUNH", "IMMLEGAL", "IMMIGRAT", "GAYWED", "RPPRIVAT", "IMMKEPT", "FIREHOMO", "BIRTHCON"
                    EcoSocVar(J) = 2
            End Select
        Next J
    End Sub

#End Region

End Class

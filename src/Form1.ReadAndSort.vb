' Reads observation data either from a binary .dta file, keeping only the columns listed in
' CondVar, or from a delimited text file of label, date, index and case-count rows, which it then
' orders by label and date. QueryDta parses either the fixed-layout header of releases below 117
' or the tagged header of later releases. It records each column's type in LabTypList and its
' string width in MaxLength, then walks every observation and copies the numeric values of matched
' columns into Qhold. ReadAscii fills the parallel arrays Vl, sngDate, Index and Ncases, and then
' calls SortData, which numbers the distinct labels, builds SortCrit and calls Bubble to reorder
' all of those arrays together. The date range at the end of QueryDta reads sngDate, which this
' code fills only in ReadAscii, so sngDate must already hold Nobs entries.
Option Strict Off
Option Explicit On
Imports System.IO

Partial Friend Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Ncond is how many CondVar entries to match. With Ncond = 0 the whole file is still read, but
    ''' nothing is stored in Qhold.
    ''' </summary>
    Sub QueryDta(ByVal InFile As String, ByVal Ncond As Short)
        Dim br As BinaryReader
        Try
            ' If opening raises an IOException, the message is shown and the method returns before
            ' any shared field changes.
            br = New BinaryReader(New FileStream(InFile, FileMode.Open, FileAccess.Read))
        Catch ioex As System.IO.IOException
            MsgBox(ioex.Message + "cannot open file")
            Exit Sub
        End Try
        Dim TestByte, ByteOrder As Short
        Dim QString As String
        Dim Qdouble As Double
        Dim Unused As Short
        Dim VarLen(4) As Short
        Dim lngPointer As Integer
        Dim TypeFiles As Short
        Dim Qsingle As Single
        Dim Skip As Short
        Dim Obs As Integer
        Dim ExpLength As Integer
        Dim Map() As Long
        Dim TVar As Short
        Dim Nobs As Integer
        Dim strTest As String = ""
        ReDim Map(15)
        Dim BinTimeStamp As String
        Dim a As SByte, b As Short
        Dim NameWidth As Short
        Dim FormatWidth As Short
        Dim VarLabelWidth As Short, ValueLabelWidth As Short
        Dim Offset1 As Integer
        Dim LabTypList As String()
        Dim SkipBuf() As Byte
        Dim ExpType, SortEntry As Short
        Dim Chr1Pos As Short
        Dim J1, J2, AsciiNull As Short

        ReDim LabTypList(20)
        ' The widths are picked from StRelease as it stands on entry, before the header byte
        ' replaces it. For example, 110 gives format width 12, name and value-label widths 33, and
        ' variable and data label widths 81.
        If StRelease > 104 Then
            FormatWidth = 12
        Else
            FormatWidth = 7
        End If
        If StRelease > 113 Then
            FormatWidth = 49
        End If
        If StRelease > 107 Then
            VarLabelWidth = 81
        Else
            VarLabelWidth = 32
        End If
        If StRelease > 107 Then
            NameWidth = 33
        Else
            NameWidth = 9
        End If
        If StRelease > 107 Then
            ValueLabelWidth = 33
        Else
            ValueLabelWidth = 9
        End If
        Dim DataLabelWidth As Short = 81
        If StRelease < 108 Then DataLabelWidth = 32

        ' The fixed layout starts with four single bytes, then a 2-byte column count and a 4-byte
        ' observation count. Offset1 counts every byte consumed.
        If StRelease < 117 Then

            StRelease = (br.ReadByte())
            Offset1 = Offset1 + 1
            ByteOrder = br.ReadByte()
            Offset1 = Offset1 + 1
            TypeFiles = br.ReadByte()
            Offset1 = Offset1 + 1
            Unused = br.ReadByte()
            Offset1 = Offset1 + 1
            NVar = br.ReadInt16()
            Offset1 = Offset1 + 2
            Nobs = br.ReadInt32()
            Offset1 = Offset1 + 4
            ' A count below zero or larger than the file's byte length cannot fit, so the reader
            ' is closed and nothing more is read.
            If Nobs < 0 OrElse Nobs > br.BaseStream.Length Then
                MsgBox("invalid number of observations")
                br.Close()
                Exit Sub
            End If
            ' The array gets Nobs + 1 elements, and element 0 is unused because the loops start at
            ' 1.
            ReDim QValue(Nobs)
            RecordCount = Nobs
            Nrows = Nobs

            ' TVar = NVar + 1 sizes the per-column arrays so that the 1-based index NVar is valid.
            TVar = NVar + 1

        Else ' file release 117, and perhaps later  
            Dim Byte0 As Byte
            Dim f$
            Dim s As String
            Dim SkipLength As Long
            Dim S1, S2 As Byte, StLon As Integer
            ' Offset1 becomes 20. The 19 characters of the two opening tags are read and
            ' discarded, which leaves Offset1 as the 1-based position of the next byte.
            Offset1 = Len("<stata_dta><header>") + 1
            For Obs = 1 To Offset1 - 1
                Byte0 = br.ReadByte()
            Next Obs
            f$ = "release"
            ' Each value is taken between FindEntry and FindExit for its tag, with Offset1
            ' threaded through. The release number is the text that FindExit returns for the
            ' release tag.
            Offset1 = FindEntry(f$, Offset1, br)
            StRelease = CInt(FindExit(f$, Offset1, br))
            f$ = "byteorder" : FindEntry(f$, Offset1, br) : strTest = FindExit(f$, Offset1, br)
            ' BinaryReader reads little-endian values whatever ByteOrder holds.
            If strTest = "LSF" Then ByteOrder = 0
            f$ = "K" : Offset1 = FindEntry(f$, Offset1, br) : NVar = br.ReadInt16() : Offset1 = Offset1 + 2
            s = FindExit(f$, Offset1, br)
            f$ = "N" : Offset1 = FindEntry(f$, Offset1, br)
            ' Release 117 stores the observation count in 4 bytes and later releases in 8. The
            ' 8-byte value is converted to the Integer Nobs on assignment.
            If StRelease = 117 Then : Nobs = br.ReadInt32() : Offset1 = Offset1 + 4
            Else : Nobs = br.ReadInt64() : Offset1 = Offset1 + 8
            End If
            If Nobs < 0 OrElse Nobs > br.BaseStream.Length Then
                MsgBox("invalid number of observations")
                br.Close()
                Exit Sub
            End If
            ReDim QValue(Nobs)
            s = FindExit(f$, Offset1, br)
            RecordCount = Nobs
            Nrows = Nobs
            TVar = NVar + 1
            ReDim LabTypList(TVar)
            ReDim MaxLength(TVar)
            ReDim ColLabel(TVar)
            f$ = "label" : Offset1 = FindEntry(f$, Offset1, br)
            ' From release 118 the label and timestamp carry a byte-count prefix, 2 bytes for the
            ' label and 1 for the timestamp. UTFString reads it before the closing tag is
            ' consumed.
            If StRelease < 118 Then : QString = FindExit(f$, Offset1, br)
            Else : QString = UTFString(2, Offset1, br) : strTest = FindExit(f$, Offset1, br)
            End If
            f$ = "timestamp" : Offset1 = FindEntry(f$, Offset1, br)
            If StRelease < 118 Then
                BinTimeStamp = FindExit(f$, Offset1, br)
            Else
                BinTimeStamp = UTFString(1, Offset1, br) : strTest = FindExit(f$, Offset1, br)
            End If
            f$ = "header" : s = FindExit(f$, Offset1, br)
            f$ = "map" : Offset1 = FindEntry(f$, Offset1, br)
            ' Fourteen 8-byte offsets go into Map(1) to Map(14). Only Map(5) and Map(10) are used
            ' below.
            For Obs = 1 To 14 : Map(Obs) = br.ReadInt64() : Next
            s = FindExit(f$, Offset1, br)

            f$ = "variable_types"
            Offset1 = FindEntry(f$, Offset1, br)

            For J1 = 1 To NVar
                S1 = br.ReadByte : S2 = br.ReadByte
                ' The type code is 2 bytes with the low byte first. For example, S1 = 246 and S2 =
                ' 255 give 65526, which is "d". Codes up to 2045 are fixed string widths, and
                ' MaxLength lets the data loop skip that many bytes, 8 for a strL reference.
                StLon = S2 * 256 + S1

                Select Case StLon
                    Case Is <= 2045
                        LabTypList(J1) = StLon
                        MaxLength(J1) = StLon
                    Case 32768
                        LabTypList(J1) = "strL"
                        MaxLength(J1) = 8
                    ' Numeric codes leave MaxLength at 0, because the data loop reads these
                    ' columns by type and never uses their width.
                    Case 65526
                        LabTypList(J1) = "d"
                    Case 65527
                        LabTypList(J1) = "f"
                    Case 65528
                        LabTypList(J1) = "l"
                    Case 65529
                        LabTypList(J1) = "i"
                    Case 65530
                        LabTypList(J1) = "b"
                End Select
                Offset1 = Offset1 + 2
            Next J1
            s = FindExit(f$, Offset1, br)
            f$ = "varnames"
            ' Names are stored in fixed slots of 129 bytes after release 117 and 33 bytes in
            ' release 117.
            If StRelease > 117 Then
                NameWidth = 129
            Else
                NameWidth = 33
            End If
            Offset1 = FindEntry(f$, Offset1, br)
            For J2 = 1 To NVar
                strTest = ""
                For Obs = 1 To NameWidth
                    strTest = strTest & Chr(br.ReadByte()) ' convert to ASCII character
                Next Obs
                AsciiNull = InStr(strTest, Chr(0))
                ' For example, "age" followed by a null gives AsciiNull = 4 and the name "age". If
                ' no null occurs, Math.Max keeps the length at 0 and the name is empty.
                ColLabel(J2) = strTest.Substring(0, Math.Max(AsciiNull - 1, 0))
                Offset1 = Offset1 + NameWidth
            Next J2
            s = FindExit(f$, Offset1, br)
            ' The bytes between the two map offsets are read and discarded, which moves the stream
            ' past the sections this reader does not use.
            SkipLength = Map(10) - Map(5)
            For lngPointer = 1 To SkipLength : Byte0 = br.ReadByte : Offset1 = Offset1 + 1 : Next lngPointer
            ' After the data tag, the stream sits on the first observation's first cell, which is
            ' what the loop below expects.
            f$ = "data" : Offset1 = FindEntry(f$, Offset1, br)
        End If

        If StRelease < 117 Then

            ReDim LabTypList(TVar)
            ReDim MaxLength(TVar)
            ReDim ColLabel(TVar)

            '  read labels
            QString = ReadBytesToString(DataLabelWidth, br)
            ' The data label takes DataLabelWidth (81, or 32 before release 108) bytes. The
            ' timestamp takes 18 bytes, and only from release 105.
            Offset1 = Offset1 + DataLabelWidth
            If StRelease > 104 Then
                BinTimeStamp = ReadBytesToString(18, br)
                Offset1 = Offset1 + 18
            Else
                BinTimeStamp = "no stamp"
            End If
            ' The label and the timestamp are cut at their first null byte, because the fixed
            ' slots are padded with nulls.
            AsciiNull = InStr(QString, Chr(0))
            If AsciiNull > 0 Then
                QString = funLeft(QString, AsciiNull - 1)
            End If
            AsciiNull = InStr(BinTimeStamp, Chr(0))
            If AsciiNull > 0 Then
                BinTimeStamp = funLeft(BinTimeStamp, AsciiNull - 1)
            End If
            ' After release 110 a single type byte from 251 to 255 names a numeric type. Any other
            ' value is the string width, so 10 means a 10-byte string cell.
            If StRelease > 110 Then
                For J = 1 To NVar
                    TestByte = br.ReadByte()
                    Offset1 = Offset1 + 1
                    Select Case TestByte
                        Case 251
                            LabTypList(J) = "b"
                        Case 252
                            LabTypList(J) = "i"
                        Case 253
                            LabTypList(J) = "l"
                        Case 254
                            LabTypList(J) = "f"
                        Case 255
                            LabTypList(J) = "d"
                        Case Else
                            LabTypList(J) = TestByte
                            MaxLength(J) = TestByte
                    End Select
                Next J
            Else
                ' Up to release 110 the type byte is read as a character. A code above 127 is a
                ' string of code minus 127 bytes, so 130 gives a 3-byte cell.
                For J = 1 To NVar

                    LabTypList(J) = Chr(br.ReadByte())
                    'convert to ascii character
                    If Asc(LabTypList(J)) > 127 Then MaxLength(J) = Asc(LabTypList(J)) - 127
                Next J
            End If
            '  read label names
            For J = 1 To NVar
                strTest = ReadBytesToString(NameWidth, br)
                Offset1 = Offset1 + NameWidth
                AsciiNull = InStr(strTest, Chr(0))
                ColLabel(J) = funLeft(strTest, AsciiNull - 1)
                'Check for delimiter with  StataVersion 8.1 or above
                Chr1Pos = InStr(strTest, Chr(1))
                ' Chr(1) ends a name even when it comes before the null. For example, "x" followed
                ' by Chr(1) and padding gives "x".
                If Chr1Pos > 0 Then
                    ColLabel(J) = funLeft(ColLabel(J), Chr1Pos - 1)
                End If
            Next J
            ' The sort list has NVar + 1 two-byte entries, and they are read only to move the
            ' stream forward.
            For J = 1 To NVar + 1
                SortEntry = br.ReadInt16() : Offset1 = Offset1 + 2
            Next J
            For J = 1 To NVar
                SkipBuf = br.ReadBytes(FormatWidth) 'reads unwanted var format
                Offset1 = Offset1 + FormatWidth
            Next J
            For J = 1 To NVar
                SkipBuf = br.ReadBytes(ValueLabelWidth) 'reads unwanted value label name
                Offset1 = Offset1 + ValueLabelWidth
            Next J
            For J = 1 To NVar
                SkipBuf = br.ReadBytes(VarLabelWidth) 'reads unwanted varlabel
                Offset1 = Offset1 + VarLabelWidth
            Next J
            '  begin multiple reads if more than one string segment
            ExpType = 99
            ' Each entry is a 1-byte type followed by a length of 2 bytes before release 108 and 4
            ' bytes from it. The loop ends when both are zero. ExpType starts at 99 so that
            ' the loop is entered.
            Do While ((StRelease > 104) And ((ExpType + ExpLength) <> 0))
                ExpType = br.ReadByte() 'tag usually equals 0, end 22
                Offset1 = Offset1 + 1
                If StRelease < 108 Then
                    ExpLength = br.ReadInt16() : Offset1 = Offset1 + 2
                Else
                    ExpLength = br.ReadInt32()
                End If
                If (ExpLength > 0) Then
                    SkipBuf = br.ReadBytes(ExpLength) 'skip over it
                    Offset1 = Offset1 + ExpLength
                End If
            Loop
        End If
        ' The cells of each observation appear in column order. Every cell is read to keep the
        ' stream aligned, even when its column is not a condition column.
        For Obs = 1 To Nobs
            Skip = 0
            For J = 1 To NVar
                QString = LabTypList(J)
                If (QString = "b") Then
                    a = br.ReadSByte : Offset1 = Offset1 + 1
                    ' Skip counts matches in column order, not in CondVar order. For example,
                    ' CondVar = {5, 2} stores column 2 in Qhold(1, Obs) and column 5 in Qhold(2,
                    ' Obs).
                    For K = 1 To Ncond ' extract condition variable values
                        If (CondVar(K) = J) Then : Skip = Skip + 1 : Qhold(Skip, Obs) = a : Exit For
                        End If
                    Next K
                ElseIf (QString = "i") Then
                    b = br.ReadInt16() : Offset1 = Offset1 + 2
                    For K = 1 To Ncond
                        If (CondVar(K) = J) Then : Skip = Skip + 1 : Qhold(Skip, Obs) = b : Exit For
                        End If
                    Next K
                ElseIf (QString = "l") Then
                    lngPointer = br.ReadInt32() : Offset1 = Offset1 + 4
                    For K = 1 To Ncond
                        If (CondVar(K) = J) Then : Skip = Skip + 1 : Qhold(Skip, Obs) = lngPointer : Exit For
                        End If
                    Next K
                ElseIf (QString = "f") Then
                    Qsingle = br.ReadSingle() : Offset1 = Offset1 + 4
                    For K = 1 To Ncond
                        If (CondVar(K) = J) Then : Skip = Skip + 1 : Qhold(Skip, Obs) = Qsingle : Exit For
                        End If
                    Next K
                ElseIf (QString = "d") Then
                    Qdouble = br.ReadDouble() : Offset1 = Offset1 + 8
                    For K = 1 To Ncond
                        If (CondVar(K) = J) Then : Skip = Skip + 1 : Qhold(Skip, Obs) = Qdouble : Exit For
                        End If
                    Next K
                Else
                    ' String and long-string cells are read and discarded, and MaxLength sets how
                    ' many bytes they take.
                    strTest = ReadBytesToString(MaxLength(J), br)
                    Offset1 = Offset1 + MaxLength(J)
                End If
            Next J
        Next Obs
        br.Close()
        ' The range starts from sngDate(1), and CInt rounds to the nearest even whole number. For
        ' example, 40000.5 gives 40000, so MinDate and MaxDate are whole numbers.
        MinDate = CInt(sngDate(1))
        MaxDate = MinDate
        For Obs = 1 To Nobs
            If (sngDate(Obs) < MinDate) Then : MinDate = CInt(sngDate(Obs))
            End If
            If (sngDate(Obs) > MaxDate) Then : MaxDate = CInt(sngDate(Obs))
            End If
        Next Obs
    End Sub
    ''' <summary>
    ''' The length prefix is 1 byte, or 2 bytes with the low byte first. Each following byte becomes
    ''' one character through Chr, so multi-byte sequences are not combined.
    ''' </summary>
    Private Function UTFString(ByVal nIntBytes As Short,
                        ByRef pos As Long,
                        ByVal br As BinaryReader) As String
        Dim j2, k As Integer, a1, a2 As Byte
        If (nIntBytes = 1) Then
            j2 = br.ReadByte()
        Else
            a1 = br.ReadByte() : a2 = br.ReadByte() : j2 = a2 * 256 + a1
        End If
        UTFString = ""
        For k = 1 To j2
            UTFString = UTFString + Chr(br.ReadByte())
        Next k
        ' pos moves past the prefix and the text. A 2-byte prefix of 5, 0 gives j2 = 5, so pos
        ' grows by 7.
        pos = pos + (j2 + nIntBytes)
        Return UTFString
    End Function
    ''' <summary>
    ''' Each of the NRec rows gives a label, a date, an index and an optional case count, stored at
    ''' the same 1-based position in four parallel arrays.
    ''' </summary>
    Sub ReadAscii()
        Dim Dtime As DateTime
        Dim Comma, Skip, NextSkip As Short
        Dim QString, SkipString As String
        Dim J As Integer, NumRow As Integer

        ReDim Vl(NRec)
        ReDim sngDate(NRec)
        ReDim Index(NRec)
        ReDim Ncases(NRec)
        Try
            FileOpen(1, File, OpenMode.Input)
        Catch ioex As System.IO.IOException
            MsgBox(ioex.Message + "cannot open file")
            Exit Sub
        End Try
        For J = 1 To NRec
            QString = LineInput(1)
            ' With HeadLine set, the first line is dropped and HeadLine is cleared, so only one
            ' header line is ever skipped.
            If (HeadLine) Then : QString = LineInput(1) : HeadLine = False
            End If
            ' For the row "A,x,1.5,30" with a comma delimiter, Comma = 2 and Vl = "A". Skip and
            ' NextSkip mark the next two delimiters, which isolate the date text, Index = 1.5 and
            ' Ncases = 30.
            Comma = InStr(QString, Delim)
            Vl(J) = Qtrim(funLeft(QString, CShort(Comma - 1)))
            Skip = InStr(QString, CStr(Comma - 1))
            Skip = InStr(Comma + 1, QString, Delim)
            SkipString = Qtrim(CStr(Mid(QString, Comma + 1, CShort(Skip - Comma) - 1)))
            Dtime = DateTime.Parse(SkipString)
            ' The date is kept as an OLE Automation day number, with the time of day as the
            ' fraction, narrowed to Single.
            sngDate(J) = CSng(Dtime.ToOADate())
            NextSkip = InStr(Skip + 1, QString, Delim)
            Index(J) = CSng(Mid(QString, Skip + 1, CShort(NextSkip - Skip) - 1))
            ' A row that ends right after the third delimiter has no case count and gets 0.
            If NextSkip = Len(QString) Then
                Ncases(J) = 0
            Else
                Ncases(J) = CInt(Mid(QString, NextSkip + 1))
            End If
            If (Ncases(J) = 0) Then : Ncases(J) = 1000 'default number of cases 
            End If
        Next J
        FileClose(1)
        '
        '    Sort csv file in case it was not sorted
        NumRow = NRec : SortData(NumRow)
        '
        '    Reduce csv file if ever there is more than one row 
        Aggregate(NumRow)
    End Sub

    ''' <summary>
    ''' Distinct labels are numbered in order of first appearance, and SortCrit combines that number
    ''' with the date. NVar is overwritten with the count of distinct labels.
    ''' </summary>
    Sub SortData(ByVal BinFileRows As Integer)
        Dim Found As Boolean
        Dim NewString As String
        Dim StringLen As Short

        ReDim VlVect(BinFileRows), LabelNo(BinFileRows), SortCrit(BinFileRows)
        For I = 1 To BinFileRows
            ' A label is cut at its first Chr(1), so "A" and "A" followed by Chr(1) and more text
            ' count as the same label.
            StringLen = InStr(Vl(I), Chr(1))
            If StringLen > 0 Then : Vl(I) = funLeft(Vl(I), CShort(StringLen - 1))
            End If
        Next
        NVar = 1
        ' J keeps the label number from the previous row, so a row that repeats the previous label
        ' reuses it without searching.
        J = 1
        LabelNo(1) = 1
        VlVect(1) = Vl(1)
        NewString = VlVect(1)
        For I = 2 To BinFileRows
            'Test if Vl(i) is the same as Newstring
            If (Vl(I) <> NewString) Then
                NewString = Vl(I)
                Found = False
                For J = 1 To NVar
                    'search if Vl[i] is in the matrix vlvect[j], if found exit for.
                    If (Vl(I) = VlVect(J)) Then : Found = True : Exit For
                    End If
                Next J
                If (Not (Found)) Then
                    'Vl[i] not found, increment NVar by one
                    'and assign value of Vl[i] to VlVect[NVar]
                    NVar = NVar + 1
                    VlVect(NVar) = Vl(I)
                End If
            End If
            ' When the search fails, the For loop leaves J at the old NVar + 1, which equals the
            ' new NVar. For example, labels A, A, B, A give LabelNo 1, 1, 2, 1 and NVar = 2.
            LabelNo(I) = J
        Next I
        '
        'Sort data by sort criterium
        For I = 1 To BinFileRows
            ' The label number is scaled by 100000 so that dates below 100000 sort inside their
            ' label's block. Label 2 with date 40000.25 gives 240000.25, which CInt rounds to
            ' 240000.
            SortCrit(I) = CInt(CSng(LabelNo(I) * 100000 + sngDate(I)))
        Next I
        'test if data is already sorted
        Sorted = True
        For I = 2 To BinFileRows
            If (SortCrit(I) < SortCrit(I - 1)) Then : Sorted = False : Exit For
            End If
        Next I
        ' Sorted is recomputed after Bubble, so it reports the final order to the rest of the
        ' form.
        If Not (Sorted) Then
            '
            '    re-sort data
            '
            Bubble(BinFileRows)
            'test if data is sorted
            Sorted = True
            For I = 2 To BinFileRows
                If (SortCrit(I) < SortCrit(I - 1)) Then : Sorted = False : Exit For
                End If
            Next I
        End If
    End Sub
    Sub Bubble(ByVal lngN As Integer)
        Dim I, J, L As Integer
        Dim LowerCrit As Integer
        Dim sWap2 As Single
        Dim sWap As String
        Dim lWapValue As Integer
        For I = 1 To lngN - 1
            LowerCrit = SortCrit(I)
            L = I
            For J = I + 1 To lngN
                ' Because the comparison is strict, the first of several equal criteria is chosen.
                If (SortCrit(J) < LowerCrit) Then
                    L = J
                    LowerCrit = SortCrit(J)
                End If
            Next J
            sWap = Vl(I)
            Vl(I) = Vl(L)
            Vl(L) = sWap
            sWap2 = sngDate(I)
            sngDate(I) = sngDate(L)
            sngDate(L) = sWap2
            sWap2 = Index(I)
            Index(I) = Index(L)
            Index(L) = sWap2
            lWapValue = Ncases(I)
            Ncases(I) = Ncases(L)
            Ncases(L) = lWapValue
            lWapValue = LabelNo(I)
            LabelNo(I) = LabelNo(L)
            LabelNo(L) = lWapValue
            lWapValue = SortCrit(I)
            SortCrit(I) = SortCrit(L)
            SortCrit(L) = lWapValue
        Next I
    End Sub
End Class

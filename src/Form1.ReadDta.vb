' Reads a binary dta data set into the form's arrays of names, dates, values and case counts. It
' handles two layouts: the older fixed header, and the tagged layout that begins with "<". The
' first byte picks the layout and the release number, and the release then sets the field widths.
' Header and per-variable sections are read strictly in file order, so that the reader ends at the
' first observation. Four column roles are matched by name, and the user is prompted for any role
' that is missing. The row loop keeps only the cells in those columns, and the date range is
' computed last.
Imports System.IO
Partial Friend Class Form1
    Inherits Form

    Private Flag As Boolean

    ''' <summary>
    ''' The file is read in one forward pass, so every section must be consumed in order; each later
    ''' read assumes the stream sits just after the previous field. L is a running position. In the
    ''' tagged branch it is passed to FindEntry, FindExit and UTFString, and it takes the value
    ''' FindEntry returns where that result is assigned.
    ''' </summary>
    Sub ReadDta(ByVal InFile As String)
        Dim B As Short
        Dim BinRead As BinaryReader
        Dim ByteOrder As Short
        Dim Ch As Byte
        Dim DataLabel As String
        Dim D As Double
        Dim DataLabelWidth As Short
        Dim FileLength As Single
        Dim Unused As Short
        Dim K As Short
        Dim FL As Single
        Dim FormatWidth As Short
        Dim ColNo As Short
        ' RowLen(1) to RowLen(4) flag whether the name, date, value and case-count roles have a
        ' column; element 0 is not used.
        Dim RowLen(4) As Short
        Dim J2 As Integer
        Dim I16 As Short
        Dim ValueLabelWidth As Short
        Dim I As Integer
        Dim L32 As Integer
        Dim DateCol As Short
        Dim ValueCol As Short
        Dim NcasesCol As Short
        Dim NCol As Short
        Dim VarnameCol As Short
        Dim I3 As Short
        Dim L As Integer
        Dim strTEMP As String
        Dim SortEntry As Short
        Dim strLabel As String = ""
        Dim Map(15) As Long
        Dim TimeStamp As String
        Dim LabTypList() As String
        Dim VarNo As Short
        Dim K2 As Short
        Dim VarLabelWidth As Short
        Dim NameWidth As Short
        Dim I5 As Short
        Dim I4 As Short
        Dim SkipLength As Long
        Dim Test8 As String
        Dim strExit As String
        Dim Ch1 As Byte
        Dim Ch8 As Byte
        Dim J1 As Integer
        Dim I2 As Integer
        Dim ExpType As Short
        Dim ExpLength As Integer
        Dim Temp() As Byte

        Try
            ' An IOException on open is reported, and the method returns before any form state
            ' changes.
            BinRead = New BinaryReader(New FileStream(InFile, FileMode.Open, FileAccess.Read))
        Catch IOExcep As System.IO.IOException
            MsgBox(IOExcep.Message & "cannot open file")
            Exit Sub
        End Try
        ReDim LabTypList(20)
        ' FileLength is the file size in bytes. It serves below as an upper bound for the
        ' observation count and for expansion lengths.
        FileLength = FileLen(InFile)
        ' PeekChar inspects the first byte without consuming it. A "<" marks the tagged layout,
        ' which gets a provisional release of 117 until the release tag is read; otherwise the
        ' byte itself is the release number.
        Ch = CByte(BinRead.PeekChar)
        If Chr(Ch) = "<" Then StRelease = 117 Else StRelease = Ch
        ' Widths follow the release. For example, release 114 gives a format width of 12 and then
        ' 49, with 33-byte names and 81-byte labels. Release 104 gives a format width of 7, 9-byte
        ' names and 32-byte labels.
        If StRelease > 104 Then FormatWidth = 12 Else FormatWidth = 7
        If StRelease > 113 Then FormatWidth = 49
        If StRelease > 107 Then VarLabelWidth = 81 Else VarLabelWidth = 32
        If StRelease > 107 Then NameWidth = 33 Else NameWidth = 9
        If StRelease > 107 Then ValueLabelWidth = 33 Else ValueLabelWidth = 9
        If StRelease > 107 Then DataLabelWidth = 81 Else DataLabelWidth = 32
        If StRelease < 117 Then
            ' The fixed header is: the release byte (peeked above, consumed here), the byte order,
            ' one more byte kept in K, a spare byte, the variable count as Int16, and the
            ' observation count as Int32.
            Unused = BinRead.ReadByte
            ByteOrder = BinRead.ReadByte
            L = L + 1
            K = BinRead.ReadByte
            L = L + 1
            Unused = BinRead.ReadByte
            L = L + 1
            NVar = BinRead.ReadInt16   ' number of variables
            L = L + 2
            I = BinRead.ReadInt32  'number of observations
            L = L + 4
            ' A negative count, or one larger than the file's byte size, is abandoned; for
            ' example, a 500-byte file claiming 1000 observations is rejected.
            If I < 0 OrElse I > FileLength Then
                BinRead.Close()
                MsgBox(InFile & " has an invalid number of observations")
                Exit Sub
            End If
            RecordCount = I
            Nrows = I
            ' NCol leaves room for 1-based indexing: variables run from 1 to NVar, and element 0
            ' goes unused.
            NCol = NVar + 1
        Else
            ' "<stata_dta><header>" is 19 characters long, so L becomes 20 and the loop consumes
            ' exactly those 19 bytes.
            L = "<stata_dta><header>".Length + 1
            For J2 = 1 To L - 1
                Ch = BinRead.ReadByte
            Next J2
            ' Each tagged section is read between a FindEntry call and a FindExit call named by
            ' Test8. The release tag read here replaces the provisional 117.
            Test8 = "release"
            L = FindEntry(Test8, L, BinRead)
            StRelease = CInt(FindExit(Test8, L, BinRead))
            Test8 = "byteorder"
            FindEntry(Test8, L, BinRead)
            strLabel = FindExit(Test8, L, BinRead)
            If strLabel = "LSF" Then ByteOrder = 0
            Test8 = "K"
            L = FindEntry(Test8, L, BinRead)
            NVar = BinRead.ReadInt16   ' number of variables
            L = L + 2
            strExit = FindExit(Test8, L, BinRead)
            Test8 = "N"
            L = FindEntry(Test8, L, BinRead)
            ' Release 117 stores the observation count in 4 bytes; later releases use 8.
            If StRelease = 117 Then
                I = BinRead.ReadInt32
                L = L + 4
            Else
                I = BinRead.ReadInt64
                L = L + 8
            End If
            strExit = FindExit(Test8, L, BinRead)
            If I < 0 OrElse I > FileLength Then
                BinRead.Close()
                MsgBox(InFile & " has an invalid number of observations")
                Exit Sub
            End If
            RecordCount = I
            Nrows = I
            NCol = NVar + 1
            ReDim LabTypList(NCol)
            ReDim MaxLength(NCol)
            ReDim ColLabel(NCol)
            ReDim Vl(I)
            ReDim sngDate(I)
            ReDim Index(I)
            ReDim Ncases(I)
            Test8 = "label"
            L = FindEntry(Test8, L, BinRead)
            ' Release 117 reads the data label and timestamp through FindExit. Later releases read
            ' them with UTFString, passing 2 for the label and 1 for the timestamp, and then close
            ' the tag.
            If StRelease < 118 Then
                DataLabel = FindExit(Test8, L, BinRead)
            Else
                DataLabel = UTFString(2, L, BinRead)
                strLabel = FindExit(Test8, L, BinRead)
            End If
            Test8 = "timestamp"
            L = FindEntry(Test8, L, BinRead)
            If StRelease < 118 Then
                TimeStamp = FindExit(Test8, L, BinRead)
            Else
                TimeStamp = UTFString(1, L, BinRead)
                strLabel = FindExit(Test8, L, BinRead)
            End If
            Test8 = "header"
            strExit = FindExit(Test8, L, BinRead)
            Test8 = "map"
            L = FindEntry(Test8, L, BinRead)
            ' The map holds 14 eight-byte entries, kept in Map(1) to Map(14).
            For J2 = 1 To 14
                Map(J2) = BinRead.ReadInt64
            Next J2
            strExit = FindExit(Test8, L, BinRead)
            Test8 = "variable_types"
            L = FindEntry(Test8, L, BinRead)
            ' Each type code is two bytes, low byte first. For example, bytes 250 and 255 give
            ' 255*256+250 = 65530, which is recorded as "b".
            For K2 = 1 To NVar
                Ch1 = BinRead.ReadByte
                Ch8 = BinRead.ReadByte
                J1 = Ch8 * 256 + Ch1
                Select Case J1
                    ' Codes up to 2045 are string widths. Storing the width in MaxLength lets the
                    ' row loop read that many bytes through its Case Else branch; a strL cell is an
                    ' 8-byte reference.
                    Case Is <= 2045
                        LabTypList(K2) = J1
                        MaxLength(K2) = J1
                    Case Else
                        Select Case J1
                            Case 32768
                                LabTypList(K2) = "strL"
                                MaxLength(K2) = 8
                            Case 65526
                                LabTypList(K2) = "d"
                            Case 65527
                                LabTypList(K2) = "f"
                            Case 65528
                                LabTypList(K2) = "l"
                            Case 65529
                                LabTypList(K2) = "i"
                            Case 65530
                                LabTypList(K2) = "b"
                        End Select
                End Select
                L = L + 2
            Next K2
            strExit = FindExit(Test8, L, BinRead)
            Test8 = "varnames"
            ' Release 117 pads names to 33 bytes; later releases pad them to 129.
            If StRelease > 117 Then NameWidth = 129 Else NameWidth = 33
            L = FindEntry(Test8, L, BinRead)
            For VarNo = 1 To NVar
                strLabel = ""
                For J2 = 1 To NameWidth
                    strLabel = strLabel & Chr(BinRead.ReadByte)
                Next J2
                ' Each name keeps only the text before its first NUL byte.
                I2 = InStr(strLabel, Chr(0))
                ColLabel(VarNo) = strLabel.Substring(0, I2 - 1)
                L = L + NameWidth
            Next VarNo
            strExit = FindExit(Test8, L, BinRead)
            ' The bytes between the offset held in Map(5) and the one held in Map(10) are skipped
            ' one at a time. This passes over the sections in between, so the data tag is sought
            ' next.
            SkipLength = Map(10) - Map(5)
            For L32 = 1 To SkipLength
                Ch = BinRead.ReadByte
                L = L + 1
            Next L32
            Test8 = "data"
            L = FindEntry(Test8, L, BinRead)
        End If

        ' In the fixed layout, the arrays are sized first. Then come the data label, the
        ' timestamp, the types and the names, in that order. The 18-byte timestamp exists only
        ' after release 104.
        If StRelease < 117 Then
            ReDim LabTypList(NCol)
            ReDim MaxLength(NCol)
            ReDim ColLabel(NCol)
            ReDim Vl(I)
            ReDim sngDate(I)
            ReDim Index(I)
            ReDim Ncases(I)

            DataLabel = ReadBytesToString(DataLabelWidth, BinRead)
            L = L + DataLabelWidth
            If StRelease > 104 Then
                TimeStamp = ReadBytesToString(18, BinRead)
                L = L + 18
            Else
                TimeStamp = "no stamp"
            End If
            ' The label and timestamp are cut at their first NUL; if there is none, the whole text
            ' stays.
            I4 = InStr(DataLabel, Chr(0))
            If I4 > 0 Then DataLabel = funLeft(DataLabel, I4 - 1)
            I4 = InStr(TimeStamp, Chr(0))
            If I4 > 0 Then TimeStamp = funLeft(TimeStamp, I4 - 1)


            ' From release 111 on, each type is a single byte. Values 251 to 255 name the numeric
            ' kinds. Any other byte is a string width, stored both as the type text and in
            ' MaxLength, so the row loop reads that many bytes through its Case Else.
            If StRelease > 110 Then
                For J = 1 To NVar
                    B = BinRead.ReadByte
                    L = L + 1
                    Select Case B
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
                            LabTypList(J) = B
                            MaxLength(J) = B
                    End Select
                Next J
            Else
                ' Earlier releases store the type as a character, and letters such as "b" match
                ' the row loop directly. A code above 127 is a string whose width is the code
                ' minus 127; for example, 137 gives a 10-byte string.
                For J = 1 To NVar
                    LabTypList(J) = Chr(BinRead.ReadByte)
                    If Asc(LabTypList(J)) > 127 Then MaxLength(J) = Asc(LabTypList(J)) - 127
                Next J
            End If
            For J = 1 To NVar
                ' Names are cut at the first NUL, and then also at any Chr(1).
                strLabel = ReadBytesToString(NameWidth, BinRead)
                L = L + NameWidth
                I5 = InStr(strLabel, Chr(0))
                ColLabel(J) = funLeft(strLabel, I5 - 1)
                I3 = InStr(strLabel, Chr(1))
                If I3 > 0 Then ColLabel(J) = funLeft(ColLabel(J), I3 - 1)
            Next J
        End If

        ' Roles are matched by lowercase name, and when several columns match one role, the last
        ' one wins. For example, a column named "NCases" becomes the case-count column and sets
        ' RowLen(4).
        For J = 1 To NVar
            strLabel = ColLabel(J).ToLower
            If strLabel = "variable" Or strLabel = "varname" Then VarnameCol = J : RowLen(1) = 1
            If strLabel = "date" Then DateCol = J : RowLen(2) = 1
            If strLabel = "value" Or strLabel = "index" Or strLabel = "dlpct" Or strLabel = "pctleft" Then ValueCol = J : RowLen(3) = 1
            If strLabel = "n" Or strLabel = "ncases" Then NcasesCol = J : RowLen(4) = 1
        Next J

        ' Any role still unset is asked for by number from the listed columns. Empty input, which
        ' is also what cancelling the box returns, ends the whole application through End.
        For ColNo = 1 To 4
            If RowLen(ColNo) = 0 Then
                Select Case ColNo
                    Case 1
                        strLabel = "VARIABLE"
                    Case 2
                        strLabel = "DATE"
                    Case 3
                        strLabel = "VALUE"
                    Case 4
                        strLabel = "N"
                End Select
                strTEMP = "Wcalc did not find a column label for " & strLabel & ". Enter a number from this list or cancel to abort:" & vbNewLine
                For J = 1 To NVar
                    strTEMP = strTEMP & vbNewLine & CStr(J) & "  " & ColLabel(J)
                Next J
                ' Anything but a number is asked for again.
                Do
                    strExit = InputBox(strTEMP, "Column Headers")
                    'Did the user cancel.
                    If Len(strExit) = 0 Then
                        End
                    End If
                Loop Until IsNumeric(strExit)
                ' The typed number is converted implicitly to Short.
                K2 = strExit
                Select Case ColNo
                    Case 1 : VarnameCol = K2
                    Case 2 : DateCol = K2
                    Case 3 : ValueCol = K2
                    Case 4 : NcasesCol = K2
                End Select

                RowLen(ColNo) = 1
            End If
        Next ColNo

        If StRelease < 117 Then
            ' Skips the sort list of NVar+1 two-byte entries, then the per-variable formats, value
            ' label names and variable labels. Only their widths matter here.
            For J = 1 To NVar + 1
                SortEntry = BinRead.ReadInt16
                L = L + 2
            Next J
            For J = 1 To NVar
                Temp = BinRead.ReadBytes(FormatWidth)
                L = L + FormatWidth
            Next J
            For J = 1 To NVar
                Temp = BinRead.ReadBytes(ValueLabelWidth)
                L = L + ValueLabelWidth
            Next J
            For J = 1 To NVar
                Temp = BinRead.ReadBytes(VarLabelWidth)
                L = L + VarLabelWidth
            Next J
            ' Read all expansion data
            ExpType = 99
            ' Expansion records run until one with type 0 and length 0. ExpType starts at 99 so
            ' the loop runs at least once. Releases before 105 have none.
            Do While StRelease > 104 And ExpType + ExpLength <> 0
                ' Each record is a type byte followed by a length. The length is two bytes before
                ' release 108 and four bytes from then on; a four-byte length above the file size
                ' aborts the read. The record body is then read and discarded.
                ExpType = BinRead.ReadByte
                L = L + 1
                If StRelease < 108 Then
                    ExpLength = BinRead.ReadInt16
                    L = L + 2
                Else
                    ExpLength = BinRead.ReadInt32
                    If ExpLength > FileLength Then
                        BinRead.Close()
                        MsgBox(InFile & " has an invalid expansion field length")
                        Exit Sub
                    End If
                End If
                If ExpLength > 0 Then Temp = BinRead.ReadBytes(ExpLength) : L = L + ExpLength
            Loop
        End If

        ' Cells are laid out row by row, with columns in variable order. Every cell must therefore
        ' be read to keep the stream aligned, even when its column has no role. Only cells in the
        ' four role columns are kept, at index J2.
        For J2 = 1 To I
            For J = 1 To NVar      'Loop through each column
                Select Case LabTypList(J)
                    Case "b"        'Byte, 1 byte, signed
                        ' In a byte column, a case count of 0 is stored as 1000. Byte columns have
                        ' no date case.
                        I16 = BinRead.ReadSByte
                        L = L + 1
                        Select Case J
                            Case ValueCol
                                Index(J2) = I16
                            Case NcasesCol
                                Select Case I16
                                    Case 0
                                        Ncases(J2) = 1000
                                    Case Else
                                        Ncases(J2) = I16
                                End Select
                        End Select
                    Case "i"        'Integer, 2 bytes, signed
                        I16 = BinRead.ReadInt16
                        L = L + 2
                        Select Case J
                            Case DateCol
                                ' Dates are stored with 21916 added, so a stored 100 becomes
                                ' 22016.
                                sngDate(J2) = I16 + 21916
                            Case ValueCol
                                Index(J2) = I16
                            Case NcasesCol
                                ' A zero case count becomes 1000, as it does for every numeric
                                ' type.
                                If I16 = 0 Then I16 = 1000
                                Ncases(J2) = I16
                        End Select
                    Case "l"        'Long integer, 4 bytes, signed
                        L32 = BinRead.ReadInt32
                        L = L + 4
                        Select Case J
                            Case DateCol
                                sngDate(J2) = L32 + 21916
                            Case ValueCol
                                Index(J2) = L32
                            Case NcasesCol
                                If L32 = 0 Then L32 = 1000
                                Ncases(J2) = L32
                        End Select
                    Case "f"      'Float, 4 bytes
                        FL = BinRead.ReadSingle
                        L = L + 4
                        Select Case J
                            Case DateCol
                                sngDate(J2) = FL + 21916
                            Case ValueCol
                                Index(J2) = FL
                            Case NcasesCol
                                If FL = 0 Then FL = 1000
                                Ncases(J2) = FL
                        End Select
                    Case "d"      'Double, 8 bytes
                        D = BinRead.ReadDouble
                        L = L + 8
                        Select Case J
                            Case DateCol
                                ' Dates and values from double columns are narrowed to Single
                                ' before they are stored.
                                sngDate(J2) = CSng(D) + 21916
                            Case ValueCol
                                Index(J2) = CSng(D)
                            Case NcasesCol
                                If D = 0 Then D = 1000
                                Ncases(J2) = D
                        End Select
                    Case Else
                        ' String and strL cells read MaxLength(J) bytes. Only the name column
                        ' keeps its text in Vl: the part before the first NUL, or, when there is
                        ' no NUL, the part before any Chr(1).
                        strLabel = ReadBytesToString(MaxLength(J), BinRead)
                        L = L + MaxLength(J)
                        I5 = InStr(strLabel, Chr(0))
                        If VarnameCol = J Then
                            If I5 > 0 Then
                                Vl(J2) = funLeft(strLabel, I5 - 1)
                                I3 = InStr(strLabel, Chr(1))
                                If I3 > 0 Then strLabel = funLeft(strLabel, I3 - 1)
                            Else
                                I3 = InStr(strLabel, Chr(1))
                                If I3 > 0 Then strLabel = funLeft(strLabel, I3 - 1)
                                Vl(J2) = strLabel
                            End If
                        End If
                End Select
            Next J
        Next J2

        ' The reader is closed before the scan, because everything needed now sits in the arrays.
        BinRead.Close()
        ' The dta file has now been read.
        ' find the min and max dates 
        MinDate = sngDate(1)
        MaxDate = MinDate
        For J2 = 1 To I
            If sngDate(J2) < MinDate Then MinDate = sngDate(J2)
            If sngDate(J2) > MaxDate Then MaxDate = sngDate(J2)
        Next J2
    End Sub
End Class

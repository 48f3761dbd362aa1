' Filters the loaded records by a numeric condition the user types, such as topic<10 and
' subtopic<3. Query lists the column names in an input box and has ReversePolish turn the text
' into postfix entries in the shared Rpolish array. It then splits those entries into conditions
' and the logical operators & and |, and matches each condition to a column and a number. Each
' record's values in Qhold are tested, the 0 or 1 results are combined in postfix order, and Vl,
' sngDate, Index and Ncases are compacted to the kept rows, updating Nrows, the status label,
' QueryInfo and the date range.
Option Strict Off
Option Explicit On

Partial Friend Class Form1
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Nrecords sizes Keep, CondTF and Qhold, while the compaction runs over the field Nrows. ReDim
	''' without Preserve clears Keep before the prompt, so even a cancelled query leaves it emptied
	''' at that size.
	''' </summary>
	Sub Query(ByVal Nrecords As Integer, ByVal nColumns As Short)
		
		Dim Jop, B, Icol As Short
		ReDim Keep(Nrecords)
		ReDim CondTF(2, Nrecords)
		' LogRelIndex holds, for conditions 1 to 10, the Qhold row each condition reads.
		Dim OpPos, ValueStart, LogRelIndex(10) As Short
		' The two-character operators come first, so a<=3 is matched as <= at N=2 rather than
		' later as = or <.
		Dim CondOp(6) As String
		Dim ColName As String = ""
		CondOp(1) = "<>"
		CondOp(2) = "<="
		CondOp(3) = ">="
		CondOp(4) = "="
		CondOp(5) = "<"
		CondOp(6) = ">"
		Dim Crlf As String = vbCrLf
		Dim QBuild As String = "Column Names:"
		Dim StartCol, EndCol As Short
		' FileType 2 labels columns 0 to nColumns-1, and other types use labels 1 to NVar; the
		' same range is searched when column names are matched below.
		If FileType = 2 Then
			StartCol = 0
			EndCol = nColumns - 1
		Else
			StartCol = 1
			EndCol = NVar
		End If
		For Icol = StartCol To EndCol
			QBuild = QBuild & Crlf & Space(5) & ColLabel(Icol)
		Next Icol
		QBuild = QBuild & Crlf & Crlf & "Case Selection:" & Crlf & "Enter a selection criterion of the form" & Crlf & "VARNAME OPERATOR VALUE," & Crlf & "where (1) VARNAME is one of the column names above," & Crlf & "(2) OPERATOR is one these 6:" & Crlf & "<, >, <=, >=, =, or <>" & Crlf & "(3) VALUE is a number." & Crlf & Crlf & "Example: topic<10" & Crlf & Crlf & "Conditions may also be joined with the boolean operators  AND  and OR as in:" & Crlf & "topic=1 and subtopic<3"
		QBuild = QBuild & Crlf & Crlf & "Specifications are not case sensitive."
		QBuild = QBuild & Crlf & Crlf & "Specify a condition for selection"
		Dim X As String = UCase(InputBox(QBuild))
		X = Trim(X)
		' Cancel, or an empty box, leaves the records as they are.
		If X = "" Then Exit Sub
		Dim TempString As String = X 'save unedited copy for subsequent reporting
		Dim TempLength, SavePoint As Short
		Dim Depth, Pos, Operand1, Operand2 As Short
		Dim NUnions, NotFound, N, OpLen As Short
		' ReversePolish fills Rpolish(1..TempLength); for topic<10 and sub=3 the entries are
		' topic<10, sub=3, &, so TempLength is 3.
		ReversePolish(X, TempLength)
		Dim LogRelLast(TempLength), Operate(TempLength) As Short
		Dim Ops(TempLength) As Short
		Dim CondString(TempLength) As String
		Dim CondRelIndex(TempLength) As Short
		Dim CondValue(TempLength) As String
		Dim Stack(TempLength) As Short
		' Conditions and logical operators are told apart by postfix position: LogRelLast keeps
		' each operator's position and Ops each condition's, so the example gives Ops 1, 2 and
		' LogRelLast 3.
		For I = 1 To TempLength
			If Rpolish(I) = "&" Or Rpolish(I) = "|" Then
				NUnions = NUnions + 1
				LogRelLast(NUnions) = I
			Else
				B = B + 1
				Ops(B) = I
			End If
		Next I
		ReDim CondVar(B)
		For Jop = 1 To B
			ValueStart = 0
			CondString(Jop) = Rpolish(Ops(Jop))
			NotFound = 1
			N = 1
			' Operators are tried in CondOp order and the first one found wins; N above 3 means a
			' one-character operator.
			Do 
				OpLen = 2
				If N > 3 Then OpLen = 1
				OpPos = InStr(CondString(Jop), CondOp(N))
				If OpPos > 0 Then
					CondRelIndex(Jop) = N
					ColName = Trim(funLeft(CondString(Jop), OpPos - 1))
					' ValueStart is the zero-based start of the value; for "TOPIC<=10", OpPos is 6 and
					' OpLen is 2, so ValueStart is 7 and the value is "10".
					ValueStart = OpPos + OpLen - 1
					CondValue(Jop) = Trim(CondString(Jop).Substring(ValueStart, CondString(Jop).Length - (ValueStart)))
					NotFound = 0
					Exit Do
				End If
				N = N + 1
			Loop While N <= 6
			If NotFound = 1 Then
				MsgBox("Condition not found")
				Exit Sub
			End If
			' L runs past EndCol only when no label matched, ignoring case.
			For L = StartCol To EndCol
				If UCase(ColLabel(L)) = UCase(ColName) Then
					CondVar(Jop) = L
					Exit For
				End If
			Next L
			If L > EndCol Then
				MsgBox("Column " & ColName & " not found")
				Exit Sub
			End If
			' Every condition is checked before any record is touched, so a bad name or value
			' returns with the rows unchanged.
			If Not IsNumeric(CondValue(Jop)) Then
				MsgBox(CondValue(Jop) & " is not a number")
				Exit Sub
			End If
			CondValue(Jop) = CSng(CondValue(Jop))
			QueryInfo = Crlf & "Query Specification: " & TempString
		Next Jop
		Dim AvoidDuplicates As Short
		AvoidDuplicates = B
		' Adjacent conditions on the same column need one Qhold row, so columns 3, 3, 5 give
		' AvoidDuplicates 2; that is at least the number of distinct columns.
		For M = 1 To B
			If CondVar(M) = CondVar(M - 1) Then AvoidDuplicates = AvoidDuplicates - 1
		Next M
		' QueryDta fills one Qhold row a column, in file order, so a condition reads the row of its
		' column's rank among the columns queried: columns 5, 3, 5 give LogRelIndex 2, 1, 2.
		For M = 1 To B
			For N = 1 To CondVar(M)
				If Array.IndexOf(CondVar, N) > 0 Then LogRelIndex(M) = LogRelIndex(M) + 1
			Next N
		Next M
		
		ReDim Qhold(AvoidDuplicates, Nrecords)
		If FileType = 1 Then QueryDta(File, B)
		' Operate is indexed by postfix position, so each condition writes its 0 or 1 at its own
		' position and each logical operator later writes its result at its own.
		For J = 1 To Nrecords
			For Jop = 1 To B
				Operate(Ops(Jop)) = 0
				' CondRelIndex is the CondOp number, so Case 1 tests <> and Case 6 tests >.
				Select Case CondRelIndex(Jop)
					Case 1
						If Qhold(LogRelIndex(Jop), J) <> CondValue(Jop) Then Operate(Ops(Jop)) = 1
					Case 2
						If Qhold(LogRelIndex(Jop), J) <= CondValue(Jop) Then Operate(Ops(Jop)) = 1
					Case 3
						If Qhold(LogRelIndex(Jop), J) >= CondValue(Jop) Then Operate(Ops(Jop)) = 1
					Case 4
						If Qhold(LogRelIndex(Jop), J) = CondValue(Jop) Then Operate(Ops(Jop)) = 1
					Case 5
						If Qhold(LogRelIndex(Jop), J) < CondValue(Jop) Then Operate(Ops(Jop)) = 1
					Case 6
						If Qhold(LogRelIndex(Jop), J) > CondValue(Jop) Then Operate(Ops(Jop)) = 1
				End Select
			Next Jop
			SavePoint = 0
			Depth = 0
			' With no logical operator, NUnions is 0, this loop is skipped, and
			' Operate(TempLength) is the single condition's own result.
			For N = 1 To NUnions
				' The conditions since the previous logical operator go on a stack of postfix
				' positions, and each operator takes the top two and leaves its own result. For
				' "a and b or c" the postfix is a b c | &: the | takes b and c, and the & takes a
				' and the | result.
				For Pos = SavePoint + 1 To LogRelLast(N) - 1
					Depth = Depth + 1
					Stack(Depth) = Pos
				Next Pos
				SavePoint = LogRelLast(N)
				Operand1 = Stack(Depth - 1)
				Operand2 = Stack(Depth)
				Depth = Depth - 1
				Stack(Depth) = LogRelLast(N)
				' & multiplies, giving 1 only when both operands are 1; | adds and caps 1+1 at 1.
				If Rpolish(LogRelLast(N)) = "&" Then
					Operate(LogRelLast(N)) = Operate(Operand1) * Operate(Operand2)
				Else
					Operate(LogRelLast(N)) = Operate(Operand1) + Operate(Operand2)
					If Operate(LogRelLast(N)) > 1 Then Operate(LogRelLast(N)) = 1
				End If
			Next N
			Keep(J) = False
			' The last postfix entry is applied last, so its value decides whether the record is
			' kept.
			If Operate(TempLength) = 1 Then Keep(J) = True
		Next J
		Dim K As Integer
		K = 0
		' Rows are compacted in place in their original order; K never exceeds I, so no row is
		' overwritten before it is read.
		For I = 1 To Nrows
			If Keep(I) Then
				K = K + 1
				Vl(K) = Vl(I)
				sngDate(K) = sngDate(I)
				Index(K) = Index(I)
				Ncases(K) = Ncases(I)
			End If
		Next I
		Nrows = K
		If Nrows = 0 Then I = MsgBox("No cases remaining after selection, execution aborting")
		ReDim QValue(1)
		ReDim Keep(1)
		lblStatus.Text = K & " records after query"
		QueryInfo = QueryInfo & vbCrLf & K & " records after query"
		' The date range is recomputed over the remaining rows only.
		MinDate = sngDate(1)
		MaxDate = MinDate
		For I = 1 To Nrows
			If sngDate(I) < MinDate Then MinDate = sngDate(I)
			If sngDate(I) > MaxDate Then MaxDate = sngDate(I)
		Next I
	End Sub
	
	''' <summary>
	''' Tokens are operands, parentheses, + - * / ^, &amp; and |; the signs &lt; = &gt; are not
	''' operators here, so topic&lt;10 stays one token. Operators rank by OpType: ( 1, + and - 3, *
	''' and / 4, ^ 5, &amp; 6, | 7, so | is applied before &amp;. The postfix entries go to the
	''' shared Rpolish array and their count to Nunits.
	''' </summary>
	Sub ReversePolish(ByVal Xpr As String, ByRef Nunits As Short)
		
		'This sub returns an expression in its reverse Polish form
		
		Dim BoolAnd, BoolOr As Short
		Dim Test, LeftPart, RightPart As String
		Dim I, J, K, L, B As Short
		Dim FirstLen, FinalPos, FrontLen, TailLen, Answer As Short
		Dim frontQ As String
		' The work arrays are indexed by character position, up to 120.
		Dim Lri(120) As String
		Dim QCopy(120), Unit(120) As String
		Dim OpType(120), Precedence(120) As Short
		Dim IsName(120) As Boolean
		Dim TempLength As Short = Len(Xpr)
		Dim OpMaxLength As Short = 25
		Xpr = LCase(Xpr)
		' Each " and " becomes "&" with the spaces around it kept, so a=1 and b=2 turns into a=1 &
		' b=2; spaces are removed in a later step.
		BoolAnd = InStr(Xpr, " and ")
		Do While BoolAnd > 0
			LeftPart = Xpr.Substring(0, BoolAnd)
			RightPart = Xpr.Substring(BoolAnd + 3, Xpr.Length - BoolAnd - 3)
			Xpr = LeftPart & "&" & RightPart
			BoolAnd = InStr(Xpr, " and ")
		Loop 
		BoolOr = InStr(Xpr, " or ")
		Do While BoolOr > 0
			LeftPart = Xpr.Substring(0, BoolOr)
			RightPart = Xpr.Substring(BoolOr + 2, Xpr.Length - BoolOr - 2)
			Xpr = LeftPart & "|" & RightPart
			BoolOr = InStr(Xpr, " or ")
		Loop 
		Dim LeftP As String = "("
		Dim RightP As String = ")"
		Dim Plus As String = "+"
		Dim Minus As String = "-"
		Dim Multiply As String = "*"
		Dim Divide As String = "/"
		Dim Exponent As String = "^"
		Dim AndOper As String = "&"
		Dim OrOper As String = "|"
		For I = 1 To TempLength
			Unit(I) = ""
			QCopy(I) = ""
			Rpolish(I) = ""
			Lri(I) = ""
			OpType(I) = 0
			Precedence(I) = 0
			IsName(I) = False
		Next I
		Dim Rxpr, C, FrontXpr As String
		Rxpr = ""
		Xpr = LCase(Xpr)
		For I = 1 To Len(Xpr)
			If Not Mid(Xpr, I, 1) = " " Then Rxpr = Rxpr & Mid(Xpr, I, 1)
		Next I
		Xpr = Rxpr
		' A leading sign, or one right after an opening parenthesis, gets a 0 in front, so -3
		' becomes 0-3 and (-3) becomes (0-3), letting the sign be read as a binary operator.
		If funLeft(Xpr, 1) = "-" Or funLeft(Xpr, 1) = "+" Then Xpr = "0" & Xpr
		FirstLen = Len(Xpr)
		For I = 1 To FirstLen
			If Mid(Xpr, I, 1) = "(" Then
				C = Mid(Xpr, I + 1, 1)
				If C = "-" Or C = "+" Then
					Xpr = funLeft(Xpr, I) & ("0") & C & funRight(Xpr, FirstLen - I)
					FirstLen = Len(Xpr)
				End If
			End If
		Next I
		
		' Marks IsName at the first character of each run that starts with a lowercase letter and
		' continues with letters or digits; the text is rebuilt unchanged and J moves past the
		' run. For a=1&b2=3, IsName is set at positions 1 and 5.
		J = 1
		Do
			FirstLen = Len(Xpr)
			For I = J To FirstLen
				Test = Mid(Xpr, I, 1)
				B = Asc(Test)
				If B < 97 Or B > 122 Then GoTo ConstIt
				FinalPos = FirstLen
				If I <> FirstLen Then
					If I + OpMaxLength < FinalPos Then FinalPos = I + OpMaxLength
					For J = I + 1 To FinalPos
						B = Asc(Mid(Xpr, J, 1))
						If B < 48 Or (B > 57 And B < 97) Or B > 122 Then
							FinalPos = J - 1
							Exit For
						End If
						Test = Test & Chr(B)
					Next J
				End If
				IsName(I) = True
				frontQ = Test
				If I > 1 Then
					FrontXpr = funLeft(Xpr, I - 1) & frontQ
				Else
					FrontXpr = frontQ
				End If
				FrontLen = Len(FrontXpr)
				TailLen = FirstLen - FinalPos
				If TailLen > 0 Then
					FrontXpr = FrontXpr & Xpr.Substring(Xpr.Length - TailLen, TailLen)
				Else
					Xpr = FrontXpr
					Exit Do
				End If
				Xpr = FrontXpr
				J = FrontLen + 1
				GoTo NextPass
ConstIt:
			Next I
			Exit Do
NextPass:
		Loop 
		FirstLen = Len(Xpr)
		For I = 1 To FirstLen
			Unit(I) = Mid(Xpr, I, 1)
		Next I
		
		For I = 1 To TempLength
			QCopy(I) = ""
			Rpolish(I) = ""
			Lri(I) = ""
			Precedence(I) = 0
			OpType(I) = 0
		Next I
		Dim TestTerm As String
		Dim Maxterm, LeftCount, RightCount As Short
		Maxterm = 0
		LeftCount = 0
		RightCount = 0
		Dim OpCount As Short = 0
		Dim J2 As Short
		' Each operator character becomes its own token and resets the counters. After a name or
		' number, the counters make every later non-operator character join the same token, so
		' a=1&b2=3 yields a=1, &, b2=3.
		For J = 1 To FirstLen
			Maxterm = Maxterm + 1
			TestTerm = Unit(J)
			If TestTerm = LeftP Then
				OpType(Maxterm) = 1
			ElseIf TestTerm = RightP Then
				OpType(Maxterm) = 2
			ElseIf TestTerm = Plus OrElse TestTerm = Minus Then
				OpType(Maxterm) = 3
			ElseIf TestTerm = Multiply OrElse TestTerm = Divide Then
				OpType(Maxterm) = 4
			ElseIf TestTerm = Exponent Then
				OpType(Maxterm) = 5
			ElseIf TestTerm = AndOper Then
				OpType(Maxterm) = 6
			ElseIf TestTerm = OrOper Then
				OpType(Maxterm) = 7
			Else
				OpType(Maxterm) = 0
				GoTo NonOperator
			End If
			Lri(Maxterm) = Unit(J)
			OpCount = 0
			LeftCount = 0
			RightCount = 0
			GoTo NextIteration
NonOperator:
			If LeftCount = 1 Then
				Maxterm = Maxterm - 1
				Lri(Maxterm) = Lri(Maxterm) & Unit(J)
			ElseIf OpCount = 1 Then
				Maxterm = Maxterm - 1
				Lri(Maxterm) = Lri(Maxterm) & Unit(J)
			ElseIf RightCount = 1 Then
				Maxterm = Maxterm - 1
				Lri(Maxterm) = Lri(Maxterm) & Unit(J)
			ElseIf IsName(J) Then
				Lri(Maxterm) = Unit(J)
				OpCount = 1
			ElseIf Not ((Asc(Unit(J)) < 48 Or Asc(Unit(J)) > 57) And Not (Unit(J) = ".")) Then
				Lri(Maxterm) = Unit(J)
				RightCount = 1
				GoTo NextIteration
			Else
				Lri(Maxterm) = "0"
				OpType(Maxterm) = 0
				Maxterm = Maxterm + 1
				Lri(Maxterm) = Unit(J)
				LeftCount = 1
				OpType(Maxterm) = 6
			End If
NextIteration:
		Next J
		J2 = Maxterm + 1
		For J = 1 To Maxterm
			Unit(J) = Lri(J)
		Next J
		OpType(Maxterm + 1) = 0
		' QCopy and Precedence form the operator stack from index 2, above a sentinel of -1 at
		' index 1, and L is one past its top. Operators are pushed without popping. After each
		' operand or closing parenthesis, stacked operators ranked at least the next token's
		' OpType go to output, and a closing parenthesis then drops the opening one.
		Precedence(1) = -1
		K = 1
		L = 2
		Maxterm = 1
		Do
			If OpType(K) = 0 Then
				Rpolish(Maxterm) = Unit(K)
				K = K + 1
				Maxterm = Maxterm + 1
			ElseIf OpType(K) = 2 Then
				K = K + 1
				L = L - 1
			Else
				QCopy(L) = Unit(K)
				Precedence(L) = OpType(K)
				K = K + 1
				L = L + 1
				Continue Do
			End If
			Do
				' A token index past the original length ends the whole program through End after
				' the message.
				If K > TempLength Then
					Prompt = "The expression {" & Xpr & "} cannot be evaluated.  Results will not be reliable."
					Answer = MsgBox(Prompt, MsgBoxStyle.OkOnly, "Expression Evaluation in ReversePolish")
					End
				End If
				If Precedence(L - 1) < OpType(K) Then
					Exit Do
				End If
				Rpolish(Maxterm) = QCopy(L - 1)
				Maxterm = Maxterm + 1
				L = L - 1
			Loop 
			' J2 is one past the last token and has OpType 0, so the final pass pops every
			' operator above the sentinel before the loop ends.
			If K = J2 Then Exit Do
		Loop
		' Maxterm was one past the last entry written, so Nunits is the entry count.
		Maxterm = Maxterm - 1
		Nunits = Maxterm
	End Sub
End Class

' Draws one mood series on the form as a line chart, with each period plotted as its distance from
' the series average. The flags MMKnown and GrafSet make the first call do one-time setup: it
' takes the extremes of series 1, and draws the frame, sets the scales and picks the tick
' interval. Later calls reuse these values. Every call redraws the axis, the period ticks and
' legend, and then the series: blue going forward when Fb is 1, red going backward otherwise.
Option Strict Off
Option Explicit On
Partial Friend Class Form1
	Inherits System.Windows.Forms.Form

	Private Sub DrawGraph()
		'Graphing steps:  compute reasonable graph scale and draw graph reference lines
		Dim X As Short
		Dim YT As Short
		Dim Area1Left, Area1Top, Area1Height As Short
		Dim WidthOfGraph As Short
		Dim NewPeriod As Short
		Dim YRange As Single
		Dim TotalMood As Single
		Dim AvgMood As Single
		Dim LowVal, HighVal As Single
		Dim PrevPeriod, FirstPeriod, LastPeriod As Short
		Dim Stepadd As Short
		Dim TicsDone, DescDone As Boolean
		Dim FontLen As Short

		Area1Left = 50
		Area1Top = 50
		Area1Height = 400
		WidthOfGraph = 400

		'temporarily hide the count label
		lblCount.Visible = False
		' Nperiods must be at least 1. The average becomes the zero line for every plotted point.
		TotalMood = 0
		For P = 1 To Nperiods
			TotalMood = TotalMood + Mood(Fb, P)
		Next P
		AvgMood = TotalMood / Nperiods
		' Scale is fixed once from series 1 and reused on later calls.
		If MMKnown = 0 Then
			LowVal = Mood(1, 1)
			HighVal = LowVal
			For P = 2 To Nperiods
				If Mood(1, P) < LowVal Then LowVal = Mood(1, P)
				If Mood(1, P) > HighVal Then HighVal = Mood(1, P)
			Next P
			' Mx is the larger distance of series 1 from 100. For example, a low of 92 and a high
			' of 105 give Mx 8 and MaxM 28.
			Mx = HighVal - 100
			If Mx < 100 - LowVal Then Mx = 100 - LowVal
			MaxM = 3.5 * Mx
			MMKnown = 1
		End If

		If GrafSet <> 1 Then
			'draw rectangle for graph area
			Using rectPen As New Pen(Color.Black, 1)
				Using gr As Graphics = Me.CreateGraphics()
					gr.DrawRectangle(rectPen, Area1Left, Area1Top, WidthOfGraph, Area1Height)
				End Using
			End Using

			cmdCancel.Enabled = True
			GrafSet = 1

			'get rectangle dimension to use for graph
			MaxW = WidthOfGraph
			Wmax = MaxW - 1
			MaxH = Area1Height
			Hmax = MaxH - 1
			MinM = -MaxM
			YRange = 80
			'set borders
			HBorder = 25
			VBorder = HBorder
			' With a height of 400 and borders of 25, this gives -350/80 = -4.375 pixels per unit.
			' The value is negative so that larger values go up the screen.
			Yscale = -(MaxH - VBorder * 2) / YRange
			' This is integer division: 20 periods give 349 \ 21 = 16 pixels per period.
			Xscale = (Wmax - HBorder * 2) \ (Nperiods + 1)
			Midpoint = CShort(System.Math.Abs(MaxM * Yscale) + VBorder)
			X2 = CShort(Xscale + HBorder)
			Y2 = Midpoint
			'  Determine # of tic marks on x axis
			Interval = 1
			Ntics = MaxY - MinY + 1
			Nyears = Ntics
			' The label interval grows until fewer than 10 labels remain. For example, 25 years
			' give 12 at interval 2 and 8 at interval 3, where the loop stops.
			Do While Ntics >= 10
				Interval = Interval + 1
				Ntics = CShort(Nyears / Interval)
			Loop
			If AggInterval = "D" Then
				Ntics = CShort((MaxDate - MinDate) / 30)
			End If
		End If

		'X Axis at 0
		Midpoint = CShort(Area1Height / 2 + VBorder)
		Using axispen As New Pen(Color.Black, 1)
			Using gr As Graphics = Me.CreateGraphics()
				gr.DrawLine(axispen, Area1Left, Midpoint, Area1Left + WidthOfGraph, Midpoint)
			End Using
		End Using
		' The comparison is case-sensitive, so only a lowercase "d" skips this block. An uppercase
		' "D" draws the legend but no ticks, because of the inner test.
		If AggInterval <> "d" Then
			PrevPeriod = 0
			FontLen = 10
			TicsDone = False
			DescDone = False
			If Ntics > 8 Then FontLen = 8
			Dim fntFont As New System.Drawing.Font("Arial", FontLen)
			Dim drawBrush As New SolidBrush(Color.Black)
			For P = 1 To Nperiods
				NewPeriod = Period(P)
				' Ticks appear only where Period changes, so entries that share a period get one
				' tick.
				If NewPeriod <> PrevPeriod Then
					TicsDone = False
					Using gr As Graphics = Me.CreateGraphics()
						Dim XAxisDRPoint As New PointF(P * Xscale + Area1Left + HBorder - 15, Area1Top + Area1Height + 15)
						If DescDone = False Then
							X = Area1Left + HBorder + WidthOfGraph
							YT = Area1Top + Area1Height
							Dim SPointF As New PointF(X - 100, YT - 50)
							Dim DPointF As New PointF(X - 100, YT - 35)
							gr.DrawString("Forward", fntFont, drawBrush, SPointF)
							gr.DrawString("Backward", fntFont, drawBrush, DPointF)
							X1 = X - 130
							Y1 = YT - 40
							gr.DrawLine(Pens.Blue, X1, Y1, X1 + 25, Y1)
							gr.DrawLine(Pens.Red, X1, Y1 + 15, X1 + 25, Y1 + 15)
							DescDone = True
						End If
						If AggInterval <> "D" Then
							' Multiples of Interval get a number and a 10-pixel tick. When
							' Interval is above 1, the other periods get a 5-pixel tick.
							If NewPeriod Mod Interval = 0 Then
								'legends on X Axis
								gr.DrawString(NewPeriod.ToString, fntFont, drawBrush, XAxisDRPoint)
								X1 = CShort(P * Xscale + Area1Left + HBorder)
								Y1 = Area1Top + Area1Height
								Y2 = Y1 + 10
								gr.DrawLine(Pens.Black, X1, Y1, X1, Y2)
								TicsDone = True
							End If
							If (Interval > 1) And (TicsDone = False) Then
								X1 = CShort(P * Xscale + Area1Left + HBorder)
								Y1 = Area1Top + Area1Height
								Y2 = Y1 + 5
								gr.DrawLine(Pens.Black, X1, Y1, X1, Y2)
							End If

						End If
					End Using
				End If
				PrevPeriod = NewPeriod
			Next P
			fntFont.Dispose()
			drawBrush.Dispose()
		End If
		'DRAW IN THE GRAPH ITSELF

		If Fb = 1 Then
			FirstPeriod = 1
			LastPeriod = Nperiods
			Stepadd = 1
		Else
			'draw the backcast graph
			FirstPeriod = Nperiods
			LastPeriod = 1
			Stepadd = -1
		End If

		For J = FirstPeriod To LastPeriod Step Stepadd
			X1 = X2
			Y1 = Y2
			X2 = CShort(J * Xscale + HBorder + Area1Left)
			' For example, a mood 4 above average gives 4 * -4.375 = -17.5, which puts the point
			' about 17 pixels above the axis.
			Y2 = CShort((Mood(Fb, J) - AvgMood) * Yscale + Midpoint)
			' On the first pass, X1 and Y1 still hold leftover values from the tick drawing, so no
			' segment is drawn.
			If J <> FirstPeriod Then
				Using p1 As New System.Drawing.Pen(System.Drawing.Color.Blue, 2)
					Using p2 As New System.Drawing.Pen(System.Drawing.Color.Red, 2)
						Using gr As Graphics = Me.CreateGraphics()
							If Fb = 1 Then
								gr.DrawLine(p1, X1, Y1, X2, Y2)
							Else
								'draw the backcast graph
								gr.DrawLine(p2, X1, Y1, X2, Y2)
							End If
						End Using
					End Using
				End Using
			End If
		Next J
	End Sub
End Class

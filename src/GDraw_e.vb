''' <summary>
''' グラフ描画に関するクラスです．
''' </summary>
Public Class GDraw_e
	''' <summary>
	''' グラフの枠，目盛を描画します．
	''' </summary>
	''' <param name="g">描画に使うGraphicオブジェクト</param>
	''' <param name="wPic">枠を描画する基となるPictureBox</param>
	''' <param name="Gp">描画するグラフのプロパティ</param>
	Public Shared Sub DrawGraphBox(ByVal g As Graphics, ByVal wPic As PictureBox, ByVal Gp As GraphParameters)
		Dim p As New Pen(Color.Black, 1)
		Dim fnt1 As New Font("Arial", 9)
		Dim fnt2 As Font
		Dim sf As New StringFormat
		Dim sfr As New StringFormat
		Dim sft As New StringFormat
		Dim fntPtSz As Decimal
		Dim fntH As Integer

		Dim gW As Integer
		Dim gH As Integer
		Dim gDivRatio As Double
		Dim m As Integer
		Dim xcnt As Integer
		Dim sxcnt As Integer

		Dim ycnt As Integer
		Dim x1, y1, x2, y2 As Integer

		' Drawing is skipped entirely when the picture box is under 100 px in either direction or
		' when either axis range is empty or reversed, because the later scale factors divide by
		' these ranges.
		If (wPic.Size.Width < 100) Or (wPic.Size.Height < 100) Then Exit Sub
		If Gp.xMax <= Gp.xMin Then Exit Sub
		If Gp.yMax <= Gp.yMin Then Exit Sub

		' The plot area keeps spLeft on the left and a fixed 20 px on the right for the half-width
		' of the last x label; its height loses both the top and bottom margins.
		gW = wPic.Size.Width - (20 + Gp.spLeft)
		gH = wPic.Size.Height - (Gp.spTop + Gp.spBottom)

		'外枠線を描画する．
		g.DrawRectangle(p, Gp.spLeft, Gp.spTop, gW, gH)
		g.FillRectangle(Brushes.LightGray, New Rectangle(Gp.spLeft + 1, Gp.spTop + 1, gW - 1, gH - 1))

		If Gp.xLog Then
			' A log axis is widened outward to whole decades. For example, xMin 3 becomes 1, and
			' xMax 150 becomes 1000; the 1-1e-12 factor keeps an exact power such as 100 at 100
			' instead of jumping to 1000. Gp is a ByVal structure, so these widened limits stay
			' inside this call.
			Gp.xMin = 10 ^ Int(Math.Log10(Gp.xMin))
			Gp.xMax = 10 ^ (Int(Math.Log10(Gp.xMax * (1 - 10 ^ -12))) + 1)
		End If

		'グラフタイトルを描画する．
		sf.Alignment = StringAlignment.Center
		sfr.Alignment = StringAlignment.Far
		sft.Alignment = StringAlignment.Center : sft.LineAlignment = StringAlignment.Near

		' The title font starts at 9.0 pt and shrinks by 0.1 pt until the title's measured width
		' fits inside gW. Here fntH briefly holds a width.
		fntPtSz = 9.1D
		Do
			fntPtSz -= 0.1
			fnt2 = New Font("Arial", fntPtSz)
			fntH = g.MeasureString(Gp.gTitle, fnt2).Width
			If fntH < gW Then Exit Do
		Loop

		fntH = g.MeasureString(Gp.gTitle, fnt2).Height
		' The title is centred horizontally over the frame and vertically within the top margin.
		g.DrawString(Gp.gTitle, fnt2, Brushes.Black, New Rectangle(Gp.spLeft, (Gp.spTop - fntH) / 2, gW, fntH), sf)

		'横軸の余白を基に目盛間隔を決定する．

		If Gp.xMax > 1000 And Not Gp.xLog Then
			fnt2 = New Font("Arial", 8)
		Else
			fnt2 = fnt1
		End If

		fntH = TextRenderer.MeasureText(Gp.xMin, fnt2).Height
		' Each x label sits in a 40 px box centred on its grid position, 10 px below the frame.
		g.DrawString(Gp.xMin, fnt2, Brushes.Black, New Rectangle(Gp.spLeft - 20, Gp.spTop + gH + 10, 40, fntH), sf)
		fntH = TextRenderer.MeasureText(Gp.xMax, fnt2).Height
		g.DrawString(Gp.xMax, fnt2, Brushes.Black, New Rectangle(Gp.spLeft - 20 + gW, Gp.spTop + gH + 10, 40, fntH), sf)

		g.DrawString(Gp.xTitle, fnt1, Brushes.Black, New Rectangle(Gp.spLeft, Gp.spTop + gH + 30, gW, 15), sf)

		If Gp.xLog Then
			' The number of decades is the tick count. For 1..1000, xcnt is 3, and each decade
			' takes a third of gW, with minor lines at log10(2)..log10(9) inside it.
			xcnt = Math.Log10(Gp.xMax) - Math.Log10(Gp.xMin)
			gDivRatio = 1 / xcnt
			For m = 1 To xcnt
				For sxcnt = 2 To 9
					x1 = Int(gW * gDivRatio * (m - 1 + Math.Log10(sxcnt)))
					g.DrawLine(Pens.Gray, Gp.spLeft + x1, Gp.spTop + 1, Gp.spLeft + x1, Gp.spTop + gH - 1)
				Next
				x1 = Int(gW * gDivRatio * m)
				fntH = TextRenderer.MeasureText(Gp.xMin * 10 ^ m, fnt2).Height
				' The label at the last decade is skipped because xMax was already printed at the
				' right edge.
				If m < xcnt Then g.DrawString(Gp.xMin * 10 ^ m, fnt2, Brushes.Black, New Rectangle(Gp.spLeft - 20 + x1, Gp.spTop + gH + 10, 40, fntH), sf)
			Next
		Else
			' Linear grid lines fall every xDiv from xMin. For xMin 0, xMax 10, xDiv 2 and gW 400,
			' lines land at 80, 160, 240 and 320 px, and the loop stops at 400, where xMax is
			' already labelled.
			gDivRatio = Gp.xDiv / (Gp.xMax - Gp.xMin)
			x1 = Int(gW * gDivRatio)
			m = 1
			Do Until x1 >= gW
				g.DrawLine(Pens.Gray, Gp.spLeft + x1, Gp.spTop + 1, Gp.spLeft + x1, Gp.spTop + gH - 1)
				' A tick value within a millionth of the range from zero is printed as 0, which
				' hides floating-point residue from repeated xDiv steps.
				If Math.Abs(Gp.xMin + Gp.xDiv * m) < Math.Abs(Gp.xMax - Gp.xMin) * 0.000001 Then
					fntH = TextRenderer.MeasureText(0, fnt2).Height
					g.DrawString(0, fnt2, Brushes.Black, New Rectangle(Gp.spLeft - 20 + x1, Gp.spTop + gH + 10, 40, fntH), sf)
				Else
					fntH = TextRenderer.MeasureText(Gp.xMin + Gp.xDiv * m, fnt2).Height
					g.DrawString(Gp.xMin + Gp.xDiv * m, fnt2, Brushes.Black, New Rectangle(Gp.spLeft - 20 + x1, Gp.spTop + gH + 10, 40, fntH), sf)
				End If
				m += 1
				x1 = Int(gW * gDivRatio * m)
			Loop
		End If

		If Gp.yLog Then
			Gp.yMin = 10 ^ Int(Math.Log10(Gp.yMin))
			Gp.yMax = 10 ^ (Int(Math.Log10(Gp.yMax * (1 - 10 ^ -12))) + 1)
		End If

		' A linear y range lying inside (-1, 0] uses 8 pt for the end labels and the y title.
		If (Gp.yMin < 0) And (Gp.yMin > -1) And (Gp.yMax = 0) And Not Gp.yLog Then
			fnt2 = New Font("Arial", 8)
		Else
			fnt2 = fnt1
		End If

		fntH = TextRenderer.MeasureText(Gp.yMin, fnt1).Height
		' Y labels are right-aligned in a 40 px box left of the frame and raised 5 px to centre on
		' their line. Their height is measured with fnt1 even when fnt2 draws them.
		g.DrawString(Gp.yMin, fnt2, Brushes.Black, New Rectangle(Gp.spLeft - 45, Gp.spTop + gH - 5, 40, fntH), sfr)
		fntH = TextRenderer.MeasureText(Gp.yMax, fnt1).Height
		g.DrawString(Gp.yMax, fnt2, Brushes.Black, New Rectangle(Gp.spLeft - 45, Gp.spTop - 5, 40, fntH), sfr)

		' The origin moves to the bottom-left and the axes rotate by 270°, so the y title reads
		' bottom to top along the frame height. The undo runs in reverse order so that later
		' drawing uses page coordinates again.
		g.TranslateTransform(5, gH + Gp.spTop)
		g.RotateTransform(270)
		g.DrawString(Gp.yTitle, fnt2, Brushes.Black, New Rectangle(0, 0, gH, 20), sft)
		g.RotateTransform(-270)
		g.TranslateTransform(-5, -gH - Gp.spTop)

		If Gp.yLog Then
			ycnt = Math.Log10(Gp.yMax) - Math.Log10(Gp.yMin)
			gDivRatio = 1 / ycnt
			For m = 1 To ycnt
				For sxcnt = 2 To 9
					y1 = Int(gH * gDivRatio * (m - 1 + Math.Log10(sxcnt)))
					g.DrawLine(Pens.Gray, Gp.spLeft + 1, Gp.spTop + gH - y1, Gp.spLeft + gW - 1, Gp.spTop + gH - y1)
				Next
				y1 = Int(gH * gDivRatio * m)
				fntH = TextRenderer.MeasureText(Gp.yMin * 10 ^ m, fnt1).Height
				If m < ycnt Then g.DrawString(Gp.yMin * 10 ^ m, fnt1, Brushes.Black, New Rectangle(Gp.spLeft - 45, Gp.spTop + gH - y1 - 5, 40, fntH), sfr)
			Next
		Else
			gDivRatio = Gp.yDiv / (Gp.yMax - Gp.yMin)
			y1 = Int(gH * gDivRatio)
			m = 1
			Do Until y1 >= gH
				g.DrawLine(Pens.Gray, Gp.spLeft + 1, Gp.spTop + gH - y1, Gp.spLeft + gW - 1, Gp.spTop + gH - y1)
				If Math.Abs(Gp.yMin + Gp.yDiv * m) < Math.Abs(Gp.yMax - Gp.yMin) * 0.000001 Then
					fntH = TextRenderer.MeasureText(0, fnt1).Height
					g.DrawString(0, fnt2, Brushes.Black, New Rectangle(Gp.spLeft - 45, Gp.spTop + gH - y1 - 5, 40, fntH), sfr)
				Else
					fntH = TextRenderer.MeasureText(Gp.yMin + Gp.yDiv * m, fnt1).Height
					g.DrawString(Gp.yMin + Gp.yDiv * m, fnt2, Brushes.Black, New Rectangle(Gp.spLeft - 45, Gp.spTop + gH - y1 - 5, 40, fntH), sfr)
				End If
				m += 1
				y1 = Int(gH * gDivRatio * m)
			Loop
		End If

		For m = 0 To UBound(Gp.Dat)
			If Gp.Dat(m).gPolyline Then
				' When gPolyline is set, points ycnt-1 and ycnt are joined, so a series with one
				' point draws nothing. Otherwise each point becomes a vertical bar.
				For ycnt = 1 To UBound(Gp.Dat(m).x)
					If Gp.xLog Then
						' Data maps linearly, or by log10, into the plot rectangle. Y is
						' subtracted from the bottom edge because screen y grows downward.
						x1 = Gp.spLeft + Int(gW * (Math.Log10(Gp.Dat(m).x(ycnt - 1)) - Math.Log10(Gp.xMin)) / (Math.Log10(Gp.xMax) - Math.Log10(Gp.xMin)))
						x2 = Gp.spLeft + Int(gW * (Math.Log10(Gp.Dat(m).x(ycnt)) - Math.Log10(Gp.xMin)) / (Math.Log10(Gp.xMax) - Math.Log10(Gp.xMin)))
					Else
						x1 = Gp.spLeft + Int(gW * (Gp.Dat(m).x(ycnt - 1) - Gp.xMin) / (Gp.xMax - Gp.xMin))
						x2 = Gp.spLeft + Int(gW * (Gp.Dat(m).x(ycnt) - Gp.xMin) / (Gp.xMax - Gp.xMin))
					End If
					If Gp.yLog Then
						y1 = Gp.spTop + gH - Int(gH * (Math.Log10(Gp.Dat(m).y(ycnt - 1)) - Math.Log10(Gp.yMin)) / (Math.Log10(Gp.yMax) - Math.Log10(Gp.yMin)))
						y2 = Gp.spTop + gH - Int(gH * (Math.Log10(Gp.Dat(m).y(ycnt)) - Math.Log10(Gp.yMin)) / (Math.Log10(Gp.yMax) - Math.Log10(Gp.yMin)))
					Else
						y1 = Gp.spTop + gH - Int(gH * (Gp.Dat(m).y(ycnt - 1) - Gp.yMin) / (Gp.yMax - Gp.yMin))
						y2 = Gp.spTop + gH - Int(gH * (Gp.Dat(m).y(ycnt) - Gp.yMin) / (Gp.yMax - Gp.yMin))
					End If
					' CorrectLine clips the segment to the frame and encodes what was cut. af mod
					' 3 gives the start's side (1 above, 2 below), af \ 3 gives the end's side,
					' and 9 means nothing is visible. A clipped end gets a vertical stroke joining
					' it to the frame edge.
					Dim af As Byte = CorrectLine(Gp, gW, gH, x1, y1, x2, y2)
					If af Mod 3 = 1 Then
						g.DrawLine(Gp.Dat(m).gColor, x1, Gp.spTop, x1, y1)
					End If
					If af Mod 3 = 2 Then
						g.DrawLine(Gp.Dat(m).gColor, x1, Gp.spTop + gH, x1, y1)
					End If
					If Int(af / 3) = 1 Then
						g.DrawLine(Gp.Dat(m).gColor, x2, Gp.spTop, x2, y2)
					End If
					If Int(af / 3) = 2 Then
						g.DrawLine(Gp.Dat(m).gColor, x2, Gp.spTop + gH, x2, y2)
					End If
					If af < 9 Then
						g.DrawLine(Gp.Dat(m).gColor, x1, y1, x2, y2)
					End If
				Next
			Else
				' In bar mode, each point in the x range becomes a vertical bar up from the bottom
				' edge. A point above the top fills the full height, and one at or below the
				' bottom draws nothing.
				For ycnt = 0 To UBound(Gp.Dat(m).x)
					If Gp.xLog Then
						x1 = Gp.spLeft + Int(gW * (Math.Log10(Gp.Dat(m).x(ycnt)) - Math.Log10(Gp.xMin)) / (Math.Log10(Gp.xMax) - Math.Log10(Gp.xMin)))
					Else
						x1 = Gp.spLeft + Int(gW * (Gp.Dat(m).x(ycnt) - Gp.xMin) / (Gp.xMax - Gp.xMin))
					End If
					If Gp.yLog Then
						y1 = Gp.spTop + gH - Int(gH * (Math.Log10(Gp.Dat(m).y(ycnt)) - Math.Log10(Gp.yMin)) / (Math.Log10(Gp.yMax) - Math.Log10(Gp.yMin)))
					Else
						y1 = Gp.spTop + gH - Int(gH * (Gp.Dat(m).y(ycnt) - Gp.yMin) / (Gp.yMax - Gp.yMin))
					End If
					If (x1 >= Gp.spLeft And x1 <= Gp.spLeft + gW) Then
						If y1 < Gp.spTop Then g.DrawLine(Gp.Dat(m).gColor, x1, Gp.spTop + gH, x1, Gp.spTop)
						If y1 >= Gp.spTop And Gp.spTop + gH > y1 Then g.DrawLine(Gp.Dat(m).gColor, x1, Gp.spTop + gH, x1, y1)
					End If
				Next
			End If
		Next
		' With Labelmode 1, the caller's own lx/ly are used. Values above 1 compute them first.
		If Gp.Labelmode > 0 Then
			If Gp.Labelmode > 1 Then
				SetLabelPos(Gp, fnt1, gW, gH)
			End If
			For m = 0 To UBound(Gp.Dat)
				With Gp.Dat(m)
					g.DrawString(.Labelname, fnt1, .lColor, New Rectangle(.lx, .ly, TextRenderer.MeasureText(.Labelname, fnt1).Width, TextRenderer.MeasureText(.Labelname, fnt1).Height))
				End With
			Next
		End If
	End Sub

	''' <summary>
	''' The start is clipped first, so the end search works from the already clipped start.
	''' </summary>
	Private Shared Function CorrectLine(ByVal Gp As GraphParameters, ByVal w As Integer, ByVal h As Integer, _
		ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer) As Byte
		Dim i As Integer
		Dim j As Integer
		Dim rtn As Byte
		rtn = 0
		' A start left of, above or below the frame is moved forward one pixel column at a time
		' along the line, until the interpolated y lies inside the frame.
		If x1 < Gp.spLeft Or y1 < Gp.spTop Or y1 > Gp.spTop + h Then
			For i = x1 + 1 To x2
				j = (y2 - y1) / (x2 - x1) * (i - x1) + y1
				If i >= Gp.spLeft And j >= Gp.spTop And j <= Gp.spTop + h Then
					x1 = i
					' The start side adds 1 or 2 and the end side adds 3 or 6, so every
					' combination gives a distinct value from 0 to 8.
					If y1 < Gp.spTop Then rtn += 1
					If y1 > Gp.spTop + h Then rtn += 2
					y1 = j
					Exit For
				End If
			Next
			' When the search ran past x2 without finding an inside point (the loop also ends at
			' once when x1 ≥ x2), the segment is reported as invisible.
			If i > x2 Then
				Return 9
			End If
		End If
		If x2 > Gp.spLeft + w Or y2 < Gp.spTop Or y2 > Gp.spTop + h Then
			' A vertical segment has no columns to walk back through, so it is treated as
			' invisible.
			If x1 = x2 Then Return 9
			' The end is pulled back toward x1 one column at a time, until it lies inside the
			' right edge and between the top and bottom edges.
			For i = x2 - 1 To x1 Step -1
				j = (y2 - y1) / (x2 - x1) * (i - x1) + y1
				If i <= Gp.spLeft + w And j >= Gp.spTop And j <= Gp.spTop + h Then
					x2 = i
					If y2 < Gp.spTop Then rtn += 3
					If y2 > Gp.spTop + h Then rtn += 6
					y2 = j
					Exit For
				End If
			Next
			If i < x1 Then
				Return 9
			End If
		End If
		Return rtn
	End Function

	''' <summary>
	''' Gp is ByRef, and Dat is an array shared with the caller's copy, so the lx/ly written here
	''' remain on the series after drawing.
	''' </summary>
	Private Shared Sub SetLabelPos(ByRef Gp As GraphParameters, ByVal fnt As Font, ByVal w As Integer, ByVal h As Integer)
		Dim i As Integer
		For i = 0 To UBound(Gp.Dat)
			Select Case Gp.Labelmode
				' Modes 2/5 put labels at 5% of the width, 3/6 right-align them at 95%, and 4/7
				' centre them.
				Case 2, 5
					Gp.Dat(i).lx = Gp.spLeft + w * 0.05
				Case 3, 6
					With Gp.Dat(i)
						.lx = Gp.spLeft + w * 0.95 - TextRenderer.MeasureText(Gp.Dat(i).Labelname, fnt).Width
					End With
				Case 4, 7
					With Gp.Dat(i)
						.lx = Gp.spLeft + w * 0.5 - TextRenderer.MeasureText(Gp.Dat(i).Labelname, fnt).Width / 2
					End With
			End Select
			' Modes below 5 stack labels downward from 5% of the height, each row below the
			' previous label's height.
			If Gp.Labelmode < 5 Then
				If i = 0 Then
					Gp.Dat(i).ly = Gp.spTop + h * 0.05
				Else
					With Gp.Dat(i)
						.ly = Gp.Dat(i - 1).ly + TextRenderer.MeasureText(Gp.Dat(i - 1).Labelname, fnt).Height
					End With
				End If
			Else
				' Modes 5 and above stack upward so the last label ends at 95% of the height,
				' using Dat(0)'s label height for every row. For example, with 3 series, a 12 px
				' height, spTop 30 and h 200, ly is 184, 196 and 208.
				With Gp.Dat(i)
					.ly = Gp.spTop + h * 0.95 - TextRenderer.MeasureText(Gp.Dat(0).Labelname, fnt).Height * (UBound(Gp.Dat) - i + 1)
				End With
			End If
		Next
	End Sub
	''' <summary>
	''' DrawGraphBox receives this by value, so its axis adjustments are not seen by the caller,
	''' while changes to Dat elements are.
	''' </summary>
	Public Structure GraphParameters
		Public spLeft As Integer			'左側の余白をピクセルで示す．
		Public spTop As Integer				'上側の余白をピクセルで示す．
		Public spBottom As Integer			'下側の余白をピクセルで示す．
		Public gTitle As String				'グラフのタイトルを示す．
		Public Labelmode As Byte			'ラベル表示モードをしめず自動決定モード
		Public xMin As Double				'x軸の最小値を示す．
		Public xMax As Double				'x軸の最大値を示す．
		Public xDiv As Double				'x軸の目盛り間隔を示す．
		Public xLog As Boolean				'x軸が対数目盛りかどうかを表す．
		Public yMin As Double				'y軸の最小値を示す．
		Public yMax As Double				'y軸の最大値を示す．
		Public yDiv As Double				'y軸の目盛り間隔を示す．
		Public yLog As Boolean				'y軸が対数目盛りかどうかを表す．
		Public xTitle As String				'x軸のタイトルを示す．
		Public yTitle As String				'y軸のタイトルを示す．
		Public Dat() As DispData			'グラフに表示する点の集合です．

		Public Structure DispData
			''' <summary>
			''' x and y are read in parallel by index, so y needs at least as many elements as x.
			''' </summary>
			Public x() As Double				'表示する点の座標の集合を示す．
			Public y() As Double				'表示する点の座標の集合を示す．
			Public gColor As Pen				'グラフを描画するためのPenオブジェクトを示す．
			Public gPolyline As Boolean		'点を折れ線で結ぶかどうか（True:折れ線で描画，False:縦棒で描画）
			Public Labelname As String
			Public lColor As Brush
			''' <summary>
			''' lx and ly are the top-left pixel of the series label, in picture box coordinates.
			''' </summary>
			Public lx As Integer
			Public ly As Integer
		End Structure
	End Structure

End Class

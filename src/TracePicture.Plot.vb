' Calls bases from a four-channel trace array and draws it. Read_data marks samples in rows 4 and
' 5 whose tallest channel among rows 0 to 3 exceeds Y and passes a shape test. Getdraw then turns
' the starts of row 4 marks into the called-base collection colPBase, filling wide gaps with
' midpoint bases, and passes a run-length table to BP_Prob. Stats derives per-letter means and
' mean-plus-three-deviation thresholds from the called positions, and DrawPlot, run when blnDraw
' is False, paints traces, letters, reference letters and ticks into the bitmaps in b and shows
' the first three. Order matters: Stats and DrawPlot read the colPBase that Getdraw replaces, and
' DrawPlot scales by the thresholds Stats stores.
Option Strict Off
Option Explicit On

Imports System.Drawing.Imaging
Partial Public Class TracePicture
	Inherits System.Windows.Forms.Form
	

    '*************************************************************
    'plots the peaks

    Private Sub DrawPlot()
        Dim L As Integer
        Dim i As Integer
        ' Solid 2-pixel pens draw the channel traces and dotted 1-pixel pens draw the average
        ' lines; the colours pair row 0 red, row 1 black, row 2 blue and row 3 green.
        Dim RedPen As New Pen(Drawing.Color.Red, 2)
        Dim BluePen As New Pen(Drawing.Color.Blue, 2)
        Dim BlackPen As New Pen(Drawing.Color.Black, 2)
        Dim GreenPen As New Pen(Drawing.Color.Green, 2)

        Dim RedPeakPen As New Pen(Drawing.Color.Red, 1)
        Dim BluePeakPen As New Pen(Drawing.Color.Blue, 1)
        Dim BlackPeakPen As New Pen(Drawing.Color.Black, 1)
        Dim GreenPeakPen As New Pen(Drawing.Color.Green, 1)
        Dim ShowMessage As Boolean
        Dim ShowBase As Boolean
        Dim iPeaknocounter As Integer
        Dim iPicture As Integer
        Dim Current_Base_Display As Integer
        Dim Peak As Point
        Dim Peak2 As Point
        Dim PicRect As Rectangle
        Dim txtImgArray As Integer
        Dim txtImgArrayTo As Integer
        Dim Peaksize As Single
       
        Dim iColumn As Integer
        Dim iCounts As Integer
        Dim iRefCount As Integer
        Dim mygraphics As Graphics
        Dim MyBrush As SolidBrush
        Dim BackBrush As SolidBrush
        Dim MyFont As Font
        Dim skipping As Integer
        Dim CurrentX As Integer

        'Init graph pen dash style
        RedPeakPen.DashStyle = Drawing.Drawing2D.DashStyle.Dot
        BluePeakPen.DashStyle = Drawing.Drawing2D.DashStyle.Dot
        BlackPeakPen.DashStyle = Drawing.Drawing2D.DashStyle.Dot
        GreenPeakPen.DashStyle = Drawing.Drawing2D.DashStyle.Dot

        iRefCount = 0
        Peaksize = 0
        ' Peaksize becomes the largest of the thresholds Stats stores in lA, lT, lG and lC, never
        ' below 0, and later sets the vertical scale.
        If lA > Peaksize Then Peaksize = lA
        If lT > Peaksize Then Peaksize = lT
        If lG > Peaksize Then Peaksize = lG
        If lC > Peaksize Then Peaksize = lC
        bThisway = False

        'check the starting and ending data for array
        Try
            ' A blank start becomes 0, and text that CInt cannot convert throws into the Catch,
            ' which also resets it to 0.
            If txtStart.Text = "" Then txtStart.Text = "0"
            txtImgArray = CInt(txtStart.Text)
            ' The last sample cannot start a plot, which draws each sample to the next.
            If txtImgArray < 0 Or txtImgArray >= ImageArray.GetUpperBound(1) Then
                txtImgArray = 0
                txtStart.Text = "0"
            End If
        Catch ex As Exception
            txtImgArray = 0
            txtStart.Text = "0"
        End Try
        Try
            ' A blank, unconvertible or out-of-range stop, including anything below 1, falls back
            ' to the last sample index.
            If txtStop.Text = "" Then txtStop.Text = ImageArray.GetUpperBound(1).ToString
            txtImgArrayTo = CInt(txtStop.Text)
            If txtImgArrayTo < 1 Or txtImgArrayTo > ImageArray.GetUpperBound(1) Then
                txtImgArrayTo = ImageArray.GetUpperBound(1)
                txtStop.Text = ImageArray.GetUpperBound(1).ToString
            End If
        Catch ex As Exception
            txtImgArrayTo = ImageArray.GetUpperBound(1)
            txtStop.Text = ImageArray.GetUpperBound(1).ToString
        End Try

        ' A reversed range is swapped, using iPeaknocounter as scratch, and both boxes are
        ' rewritten to match.
        If txtImgArray > txtImgArrayTo Then
            iPeaknocounter = txtImgArray
            txtImgArray = txtImgArrayTo
            txtImgArrayTo = iPeaknocounter
            txtStart.Text = txtImgArray.ToString
            txtStop.Text = txtImgArrayTo.ToString
        End If

        MyFont = New Font("Arial", 8)
        MyBrush = New SolidBrush(Color.Black)
        iCounts = 0
        ShowMessage = miScan.Checked
        ShowBase = miBase.Checked

        'get the number of pictures needed
        iPeaknocounter = CInt((txtImgArrayTo - txtImgArray) / (P1.Width / 2))
        If iPeaknocounter < 3 Then iPeaknocounter = 3 'minimum 3 pictures
        BackBrush = New SolidBrush(Color.White)
        PicRect.X = 0
        PicRect.Y = 0
        PicRect.Width = P1.Width
        PicRect.Height = P1.Height

        ' Fresh ARGB bitmaps are allocated on every call; any the drawing loop never reaches are
        ' left unpainted.
        ReDim b(iPeaknocounter - 1)
        For CurrentX = 0 To iPeaknocounter - 1
            b(CurrentX) = New System.Drawing.Bitmap(P1.Width, P1.Height, PixelFormat.Format32bppArgb)
        Next

        ' The scale is set only while X is 0, so that the tallest threshold lands 30 pixels below
        ' the top; forcing Peaksize to 1 keeps the division defined when Stats found no bases.
        ' Example: height 230 and Peaksize 400 give X = 0.5.
        If Peaksize = 0 Then Peaksize = 1
        If X = 0 Then X = (P1.Height - 30) / Peaksize

        ' L is the bottom pixel row, and a value v is drawn at L - v * X, so larger values rise.
        L = P1.Height
        i = txtImgArray
        ' From here on, iPeaknocounter counts samples for the tick drawn every 100 samples.
        iPeaknocounter = 0

        CurrentX = 0

        ' Moves to the first called base at or after the start sample. With a start of 0, iCounts
        ' stays 0 and Peak is the first call.
        If i >= 0 Then
            ' colPBase is keyed by insertion index as text. If no call reaches i, iCounts ends at
            ' colPBase.Count and Peak holds the last call, whose X is below every later i, so no
            ' called letter is drawn.
            For iCounts = 0 To colPBase.Count - 1
                Peak = CType(colPBase.Item(iCounts.ToString()), Point)
                If Peak.X >= i Then Exit For
            Next
        End If

        ' Current_Base_Display counts bases toward the next tick, which comes every tenth base.
        ' Example: iCounts = 23 gives 23 - CInt(1.8) * 10 = 3, and after base 30 is drawn it
        ' reaches 11, so that tick is labelled 30. With iCounts = 0, CInt(-0.5) rounds to 0, so
        ' the first tick labels base 10.
        Current_Base_Display = iCounts - CInt((iCounts - 5) / 10) * 10

        ' Reference calls in colRef are positioned the same way, leaving Peak2 on the first entry
        ' at or after the start sample.
        If bRef Then
            If i >= 0 Then
                For iRefCount = 0 To colRef.Count - 1
                    Peak2 = CType(colRef.Item(iRefCount.ToString()), Point)
                    If Peak2.X >= i Then Exit For
                Next
            End If
        End If

        ' Each bitmap continues from the sample where the previous one stopped, because i is not
        ' reset between pictures.
        For iPicture = 0 To b.GetUpperBound(0)
            CurrentX = 0
            mygraphics = Graphics.FromImage(b(iPicture))

            mygraphics.FillRectangle(BackBrush, PicRect)
            ' Each column draws one 2-pixel segment per channel from sample i to i + 1; rows 0 to
            ' 3 hold T, G, C and A, matching the letter codes Read_data assigns.
            For iColumn = 0 To P1.Width \ 2
                'draw the line
                mygraphics.DrawLine(RedPen, CurrentX, L - CInt(ImageArray(0, i) * X), CurrentX + 2, L - CInt(ImageArray(0, i + 1) * X))
                mygraphics.DrawLine(BlackPen, CurrentX, L - CInt(ImageArray(1, i) * X), CurrentX + 2, L - CInt(ImageArray(1, i + 1) * X))
                mygraphics.DrawLine(BluePen, CurrentX, L - CInt(ImageArray(2, i) * X), CurrentX + 2, L - CInt(ImageArray(2, i + 1) * X))
                mygraphics.DrawLine(GreenPen, CurrentX, L - CInt(ImageArray(3, i) * X), CurrentX + 2, L - CInt(ImageArray(3, i + 1) * X))
                ' Exceptions from collection lookups or letter drawing are swallowed so the trace
                ' lines keep drawing.
                Try
                    ' All reference letters at sample i are stacked downward from y = 30, 10
                    ' pixels apart. Entries are read only while iRefCount + 1 is below
                    ' colRef.Count, and the loop ends once the next entry lies past i.
                    If bRef Then
                        If (iRefCount + 1) < colRef.Count Then
                            If Peak2.X = i Then
                                skipping = 0
                                Do
                                    mygraphics.DrawString(Chr(Peak2.Y), MyFont, MyBrush, CurrentX, 30 + skipping)
                                    iRefCount = iRefCount + 1
                                    If (iRefCount + 1) < colRef.Count Then Peak2 = CType(colRef.Item(iRefCount.ToString()), Point)
                                    skipping = skipping + 10
                                Loop While Not ((Peak2.X > i) Or ((iRefCount + 1) >= colRef.Count))
                            End If
                        End If
                    End If
                    ' At most one called letter is drawn per sample, at y = 20. Peak then moves to
                    ' the next call and the ten-base counter advances, and the Count guard keeps
                    ' that Item lookup inside the collection.
                    If Peak.X = i Then
                        If (iCounts + 1) < colPBase.Count Then
                            Select Case Peak.Y
                                Case 65, 67, 71, 84 'Asc("A"), Asc("C"), Asc("G"), Asc("T")
                                    mygraphics.DrawString(Chr(Peak.Y), MyFont, MyBrush, CurrentX, 20)
                                Case Else
                                    mygraphics.DrawString(Chr(Peak.Y), MyFont, MyBrush, CurrentX, 20)

                            End Select

                            iCounts = iCounts + 1
                            Peak = CType(colPBase.Item(iCounts.ToString()), Point)
                            Current_Base_Display = Current_Base_Display + 1
                        End If

                    End If
                Catch ex As Exception

                End Try
                ' ShowBase takes precedence over ShowMessage. Base ticks mark every tenth called
                ' base with its index; otherwise a tick every 100 samples is labelled with the
                ' sample index. Both run from the bottom up to y = 30, below the letter rows.
                If ShowBase Then
                    If Current_Base_Display = 11 Then

                        Current_Base_Display = 1
                        mygraphics.DrawLine(System.Drawing.Pens.Black, CurrentX, b(0).Height, CurrentX, 30)
                        mygraphics.DrawString((iCounts - 1).ToString, MyFont, MyBrush, CurrentX, 5)
                    End If
                Else
                    If ShowMessage Then
                        iPeaknocounter = iPeaknocounter + 1
                        If iPeaknocounter = 101 Then
                            iPeaknocounter = 1
                            mygraphics.DrawLine(System.Drawing.Pens.Black, CurrentX, b(0).Height, CurrentX, 30)
                            mygraphics.DrawString(i.ToString, MyFont, MyBrush, CurrentX, 5)

                        End If
                    End If
                End If

                i = i + 1
                CurrentX = CurrentX + 2

                ' Drawing stops 10 samples short of the array's end or at the stop index,
                ' whichever comes first. The same tests after the column loop end the picture
                ' loop, leaving later bitmaps unpainted.
                If i + 1 > ImageArray.GetUpperBound(1) - 10 Then Exit For
                If i + 1 > txtImgArrayTo Then Exit For

            Next iColumn
            ' The red horizontal line sits at height Y in the plot's scale, the cutoff Read_data
            ' and Getdraw apply to peak heights.
            mygraphics.DrawLine(System.Drawing.Pens.Red, 0, b(0).Height - X * Y, b(0).Width, b(0).Height - X * Y)

            ' When bDraw_Average is set, each letter's mean height from Stats is drawn dotted in
            ' the colour of its own trace.
            If bDraw_Average Then
                mygraphics.DrawLine(GreenPeakPen, 0, L - CInt(lngAveA * X), b(0).Width, L - CInt(lngAveA * X))
                mygraphics.DrawLine(BluePeakPen, 0, L - CInt(lngAveC * X), b(0).Width, L - CInt(lngAveC * X))
                mygraphics.DrawLine(BlackPeakPen, 0, L - CInt(lngAveG * X), b(0).Width, L - CInt(lngAveG * X))
                mygraphics.DrawLine(RedPeakPen, 0, L - CInt(lngAveT * X), b(0).Width, L - CInt(lngAveT * X))

            End If
            If i + 1 > ImageArray.GetUpperBound(1) - 10 Then Exit For
            If i + 1 > txtImgArrayTo Then Exit For
        Next


        ' The minimum of three bitmaps set above means P1 to P3 receive the first three.
        If b.GetUpperBound(0) >= 2 Then
            P1.Image = b(0)
            P2.Image = b(1)
            P3.Image = b(2)
        ElseIf b.GetUpperBound(0) = 2 Then
            P1.Image = b(0)
            P2.Image = b(1)
            P3.Image = Nothing
        ElseIf b.GetUpperBound(0) = 1 Then
            P1.Image = b(0)
            P2.Image = Nothing
            P3.Image = Nothing
        End If

        PicImage = 0


    End Sub

    '*************************************************************
    'gets the lowest point
    Private Function GetNext(ByVal LopIndex As Integer, ByVal LopStart As Integer) As Point
        ' Scans 1001 samples of row LopIndex starting at LopStart and returns the lowest value in
        ' Y and its offset from LopStart in X. Ties keep the first, a scan with nothing below 1000
        ' returns (0, 1000), and LopStart + 1000 must be a valid index.
        Dim count As Integer
        GetNext.Y = 1000
        For count = LopStart To LopStart + 1000
            'find the lowest
            If ImageArray(LopIndex, count) < GetNext.Y Then
                GetNext.Y = ImageArray(LopIndex, count)
                GetNext.X = count - LopStart
            End If

        Next count
    End Function 'end of sub GetNext  
    ''' <summary>
    ''' The ImageArray parameter shadows the field, so rows 4 and 5 are written to the array passed
    ''' in and Getdraw reads that array, while Stats and DrawPlot read the field.
    ''' </summary>
    Private Sub Read_data(ByVal ImageArray(,) As Integer, ByVal blnDraw As Boolean)
        ' Arrays whose upper bound is below 200 are left untouched, and nothing downstream runs.
        If ImageArray.GetUpperBound(1) < 200 Then
            Exit Sub
        End If


        Dim HvA As Integer 'Current Height
        Dim ii As Integer
        ' The range keeps ii - 3 and ii + 3 inside the array, and rows 4 and 5 are cleared at each
        ' sample before it is marked.
        For ii = 3 To ImageArray.GetUpperBound(1) - 8           'and delcare the highest point
            ImageArray(4, ii) = 0
            ImageArray(5, ii) = 0
            HvA = 0
            ' HvA is the tallest of rows 0 to 3 at this sample, and never below 0.
            If HvA < ImageArray(0, ii) Then HvA = ImageArray(0, ii)
            If HvA < ImageArray(1, ii) Then HvA = ImageArray(1, ii)
            If HvA < ImageArray(2, ii) Then HvA = ImageArray(2, ii)
            If HvA < ImageArray(3, ii) Then HvA = ImageArray(3, ii)

            Dim RHvA As Integer 'Current Height
            RHvA = 0
            If RHvA < ImageArray(0, ii) And ImageArray(0, ii) <> HvA Then RHvA = ImageArray(0, ii)
            If RHvA < ImageArray(1, ii) And ImageArray(1, ii) <> HvA Then RHvA = ImageArray(1, ii)
            If RHvA < ImageArray(2, ii) And ImageArray(2, ii) <> HvA Then RHvA = ImageArray(2, ii)
            If RHvA < ImageArray(3, ii) And ImageArray(3, ii) <> HvA Then RHvA = ImageArray(3, ii)

            'do not things of height equals 0 or is different from the current one
            If HvA > Y Then
                'get the base
                Select Case HvA

                    ' The Case order G, C, A, T decides ties between equal channels. Row 4 gets
                    ' the letter code when neither the sample three back nor the one three ahead
                    ' is 10 or more above this one. Example: 95, 100, 108 passes; 95, 100, 112
                    ' fails because 112 - 100 = 12.
                    Case ImageArray(1, ii)
                        'look 10 points back and forward, if no, then ignore it
                        If ImageArray(1, ii - 3) - ImageArray(1, ii) < 10 And ImageArray(1, ii) - ImageArray(1, ii + 3) > -10 Then ImageArray(4, ii) = 71 'Asc("G")
                    Case ImageArray(2, ii)                    'get the base

                        'look 10 points back and forward, if no, then ignore it
                        If ImageArray(2, ii - 3) - ImageArray(2, ii) < 10 And ImageArray(2, ii) - ImageArray(2, ii + 3) > -10 Then ImageArray(4, ii) = 67 'Asc("C")

                    Case ImageArray(3, ii)                    'get the base

                        'look 10 points back and forward, if no, then ignore it
                        If ImageArray(3, ii - 3) - ImageArray(3, ii) < 10 And ImageArray(3, ii) - ImageArray(3, ii + 3) > -10 Then ImageArray(4, ii) = 65 'Asc("A")

                    Case ImageArray(0, ii)
                        'look 10 points back and forward, if no, then ignore it
                        If ImageArray(0, ii - 3) - ImageArray(0, ii) < 10 And ImageArray(0, ii) - ImageArray(0, ii + 3) > -10 Then ImageArray(4, ii) = 84 'Asc("T")
                End Select

                ' Row 5 stores the tallest channel's row index when that channel is a strict
                ' maximum against the samples three back and three ahead.
                Select Case HvA
                    Case ImageArray(1, ii)
                        'look 10 points back and forward, if no, then ignore it
                        If ImageArray(1, ii - 3) - ImageArray(1, ii) < 0 And ImageArray(1, ii) - ImageArray(1, ii + 3) > 0 Then ImageArray(5, ii) = 1
                    Case ImageArray(2, ii)                    'get the base
                        'look 10 points back and forward, if no, then ignore it
                        If ImageArray(2, ii - 3) - ImageArray(2, ii) < 0 And ImageArray(2, ii) - ImageArray(2, ii + 3) > 0 Then ImageArray(5, ii) = 2
                    Case ImageArray(3, ii)                    'get the base
                        'look 10 points back and forward, if no, then ignore it
                        If ImageArray(3, ii - 3) - ImageArray(3, ii) < 0 And ImageArray(3, ii) - ImageArray(3, ii + 3) > 0 Then ImageArray(5, ii) = 3
                    Case ImageArray(0, ii)
                        'look 10 points back and forward, if no, then ignore it
                        If ImageArray(0, ii - 3) - ImageArray(0, ii) < 0 And ImageArray(0, ii) - ImageArray(0, ii + 3) > 0 Then ImageArray(5, ii) = 0
                End Select

            End If

        Next ii


        ' Getdraw rebuilds colPBase from row 4. Stats must follow because it reads that
        ' collection, and DrawPlot in turn scales by the thresholds Stats sets.
        Getdraw(ImageArray, blnDraw, Y)

        Stats()


        If blnDraw = False Then
            DrawPlot()
        End If

    End Sub
    '*************************************************************
    'calculate where is the base
    Private Sub Getdraw(ByVal ImageArray(,) As Integer, ByVal blnDraw As Boolean, ByVal iY As Integer)
        Dim colCurves As New Collection
        Dim intCurrentPeak As Integer
        Dim iTempCurrentPeak As Integer
        Dim iNoPeak As Integer
        Dim PeakLoc As Integer
        Dim TempPeakLoc As Integer 'peak of current curve is located at this x value
        Dim i As Integer
        Dim Count As Integer
        Dim PeakCount As Integer
        Dim intQuality() As Integer
        Dim ImgArray(,) As Integer
        Dim TotalPeaks As Integer
        Dim CurrentPoint As Point
        Dim TempPoint As Point
        Dim intCurrentWidth As Integer
        Dim CountArr As Integer

        Dim TempCurrentPeak As Integer

        'added for filtering
        Dim intCurrentScan As Integer 'current point for the filter
        Dim intLastGoodBase As Integer 'last point where the peak location is located
        intLastGoodBase = 0

        ' A candidate starts where row 4 turns from 0 to nonzero. It must lie more than intStep
        ' after the last one and be taller than Y on the channel of its letter.
        For intCurrentScan = 0 To ImageArray.GetUpperBound(1) - 100
            If (ImageArray(4, intCurrentScan + 1) <> 0) And ImageArray(4, intCurrentScan) = 0 Then
                If (intCurrentScan - intLastGoodBase) > intStep And ImageArray("TGCA".IndexOf(Chr(ImageArray(4, intCurrentScan + 1))), intCurrentScan) > Y Then
                    intCurrentPeak = ImageArray(4, intCurrentScan + 1)
                    intLastGoodBase = intCurrentScan
                    ' A candidate's X is the last zero sample, one before the first marked sample,
                    ' and its Y is the letter code; colCurves keys run "0", "1" and so on.
                    CurrentPoint.X = intCurrentScan
                    CurrentPoint.Y = ImageArray(4, intCurrentScan + 1)
                    colCurves.Add(CurrentPoint, colCurves.Count.ToString)
                Else
                    ' Otherwise a candidate is still recorded when it lies within intStep of the
                    ' last one. When it lies farther away, it is recorded only if its letter
                    ' differs from the previous candidate's.
                    If Not (((intCurrentScan - intLastGoodBase) > intStep) And (intCurrentPeak = ImageArray(4, intCurrentScan + 1))) Then
                        intCurrentPeak = ImageArray(4, intCurrentScan + 1)
                        intLastGoodBase = intCurrentScan
                        CurrentPoint.X = intCurrentScan
                        CurrentPoint.Y = ImageArray(4, intCurrentScan + 1)
                        colCurves.Add(CurrentPoint, colCurves.Count.ToString)
                    End If
                End If
            End If
        Next
        TempPeakLoc = 0
        ReDim intQuality(colCurves.Count - 1)
        PeakCount = 0
        TotalPeaks = 0
        ' Each spacing under 75 samples between consecutive candidates is stored at the earlier
        ' candidate's index; wider spacings and the last slot stay 0.
        For iNoPeak = 0 To colCurves.Count - 2
            CurrentPoint = CType(colCurves.Item(iNoPeak.ToString()), Point)
            TempPoint = CType(colCurves.Item((iNoPeak + 1).ToString()), Point)
            If TempPoint.X - CurrentPoint.X < 75 Then
                PeakCount = PeakCount + 1
                TotalPeaks = TotalPeaks + (TempPoint.X - CurrentPoint.X)
                intQuality(iNoPeak) = TempPoint.X - CurrentPoint.X
            End If
        Next

        'Finding out the quality score
        Try
            ' intGap is 1.5 times the sorted spacing at index (Count - 2) \ 2, with the zeros
            ' sorted first. Example: spacings 20, 22, 24, 26 sort to 0, 20, 22, 24, 26, and index
            ' 1 gives intGap = 30. With no candidates the lookup throws and intGap keeps its
            ' previous value.
            Array.Sort(intQuality)
            intGap = CInt(intQuality((iNoPeak - 1) \ 2) * (3 / 2))

        Catch ex As Exception

        End Try

        ' Row 0 of ImgArray holds run counters and row 1 a letter code or inserted position;
        ' CountArr shifts column indices as bases are inserted or dropped.
        ReDim ImgArray(1, colCurves.Count - 1)
        colPBase = New Collection
        For iNoPeak = 0 To colCurves.Count - 1
            CurrentPoint = CType(colCurves.Item((iNoPeak).ToString), Point)
            TempCurrentPeak = iTempCurrentPeak
            ' The letter code selects its channel row with the same pairing Read_data used to
            ' assign it.
            Select Case CurrentPoint.Y
                Case 65 'Asc("A")
                    i = 3
                Case 67 'Asc("C")
                    i = 2
                Case 71 'Asc("G")
                    i = 1
                Case 84 'Asc("T")
                    i = 0
            End Select

            ' This is the candidate's height on its own channel; TempCurrentPeak holds the
            ' previous candidate's height, whether that one was kept or dropped.
            iTempCurrentPeak = ImageArray(i, CurrentPoint.X)

            ' The first candidate farther than intGap from sample 0 only sets the reference
            ' position and is not added to colPBase.
            If CurrentPoint.X - TempPeakLoc > intGap And TempPeakLoc = 0 Then
                TempPeakLoc = CurrentPoint.X
            ElseIf (CurrentPoint.X - TempPeakLoc > intGap) And TempPeakLoc <> 0 Then
                ' A gap wider than intGap gets an extra base at its midpoint, called from the
                ' tallest channel there, with strict comparisons letting T, G, C, A win ties in
                ' that order. Example: last kept at 100, candidate at 140, intGap 30 inserts a
                ' base at 120 before adding the candidate. ImgArray grows by one column, and the
                ' run counter restarts.
                intCurrentWidth = (CurrentPoint.X - TempPeakLoc) \ 2

                PeakLoc = ImageArray(0, TempPeakLoc + intCurrentWidth)
                TempPoint.X = TempPeakLoc + intCurrentWidth
                TempPoint.Y = 84 'Asc("T")
                If PeakLoc < ImageArray(1, TempPeakLoc + intCurrentWidth) Then
                    PeakLoc = ImageArray(1, TempPeakLoc + intCurrentWidth)
                    TempPoint.Y = 71 'Asc("G")
                End If
                If PeakLoc < ImageArray(2, TempPeakLoc + intCurrentWidth) Then
                    PeakLoc = ImageArray(2, TempPeakLoc + intCurrentWidth)
                    TempPoint.Y = 67 'Asc("C")
                End If
                If PeakLoc < ImageArray(3, TempPeakLoc + intCurrentWidth) Then
                    PeakLoc = ImageArray(3, TempPeakLoc + intCurrentWidth)
                    TempPoint.Y = 65 'Asc("A")
                End If
                colPBase.Add(TempPoint, colPBase.Count.ToString)
                ImgArray(0, iNoPeak + CountArr) = 1
                ImgArray(1, iNoPeak + CountArr) = TempPoint.X
                CountArr = CountArr + 1
                ReDim Preserve ImgArray(1, ImgArray.GetUpperBound(1) + 1)
                ImgArray(0, iNoPeak + CountArr) = 0
                ImgArray(1, iNoPeak + CountArr) = CurrentPoint.X
                Count = 0
                colPBase.Add(CurrentPoint, colPBase.Count.ToString)
                TempPeakLoc = CurrentPoint.X
            ElseIf iTempCurrentPeak < (TempCurrentPeak / 4) Then
                ' A candidate under a quarter of the previous candidate's height is dropped, and
                ' lowering CountArr makes the next candidate reuse this column. Example: after a
                ' 400-high candidate, one of 90 is dropped because 90 < 100.
                ImgArray(0, (iNoPeak + CountArr)) = 0
                Count = 0
                CountArr = CountArr - 1
            Else
                ' A kept candidate extends the current run, so row 0 counts consecutive kept bases
                ' since the last gap or drop.
                ImgArray(0, (iNoPeak + CountArr)) = Count + 1
                ImgArray(1, iNoPeak + CountArr) = CurrentPoint.Y
                Count = ImgArray(0, iNoPeak + CountArr)
                colPBase.Add(CurrentPoint, colPBase.Count.ToString)
                TempPeakLoc = CurrentPoint.X
            End If

        Next
        Count = 0

        ' Walking back from the end, a counter above the running Count becomes Count + 1;
        ' otherwise Count drops to one less than that counter. Example: counters 1, 2, 3, 4, 5
        ' ending the array become 1, 2, 3, 2, 1.
        For iNoPeak = ImgArray.GetUpperBound(1) To 0 Step -1
            If ImgArray(0, iNoPeak) > Count Then
                Count = Count + 1
                ImgArray(0, iNoPeak) = Count
            Else
                Count = ImgArray(0, iNoPeak) - 1
            End If
        Next
        For iNoPeak = 0 To ImgArray.GetUpperBound(1)
            ' Counters are capped at 20 before they are passed on.
            If ImgArray(0, iNoPeak) > 20 Then ImgArray(0, iNoPeak) = 20
        Next

        ' BP_Prob is called only when at least one base was called.
        If Not colPBase.Count = 0 Then
            BP_Prob(colPBase, ImgArray)
        End If

    End Sub

    Private Sub Stats()
        Dim iNoPeak As Integer
        Dim lA As Long
        Dim lC As Long
        Dim lG As Long
        Dim lT As Long
        Dim MTHPoint As Point
        Dim txtImgArray As Integer
        Dim txtImgArrayTo As Integer
        Dim tmpNo As Integer

        ' txtStart and txtStop are normalized as in DrawPlot, except that here the start may equal
        ' the last index.
        Try
            If txtStart.Text = "" Then txtStart.Text = "0"
            txtImgArray = CInt(txtStart.Text)
            If txtImgArray < 0 Or txtImgArray > ImageArray.GetUpperBound(1) Then
                txtImgArray = 0
                txtStart.Text = "0"
            End If
        Catch ex As Exception
            txtImgArray = 0
            txtStart.Text = "0"
        End Try
        Try
            If txtStop.Text = "" Then txtStop.Text = ImageArray.GetUpperBound(1).ToString
            txtImgArrayTo = CInt(txtStop.Text)
            If txtImgArrayTo < 1 Or txtImgArrayTo > ImageArray.GetUpperBound(1) Then
                txtImgArrayTo = ImageArray.GetUpperBound(1)
                txtStop.Text = ImageArray.GetUpperBound(1).ToString
            End If
        Catch ex As Exception
            txtImgArrayTo = ImageArray.GetUpperBound(1)
            txtStop.Text = ImageArray.GetUpperBound(1).ToString
        End Try

        If txtImgArray > txtImgArrayTo Then
            tmpNo = txtImgArray
            txtImgArray = txtImgArrayTo
            txtImgArrayTo = tmpNo
            txtStart.Text = txtImgArray.ToString
            txtStop.Text = txtImgArrayTo.ToString
        End If

        
        ' Means and counts restart from 0 on every call.
        lngAveA = 0
        lngAveC = 0
        lngAveG = 0
        lngAveT = 0
        iCountA = 0
        iCountC = 0
        iCountG = 0
        iCountT = 0
        ' An exception, such as a position outside ImageArray, ends the pass silently and keeps
        ' whatever fields were already set.
        Try

            ' Each called base adds its own letter's channel height at its position to that
            ' letter's sum and count.
            For iNoPeak = 0 To colPBase.Count - 1

                MTHPoint = CType(colPBase.Item(iNoPeak.ToString()), Point)
                Select Case MTHPoint.Y
                    Case 65
                        lngAveA = lngAveA + ImageArray(3, MTHPoint.X)
                        iCountA = iCountA + 1
                    Case 67
                        lngAveC = lngAveC + ImageArray(2, MTHPoint.X)
                        iCountC = iCountC + 1
                    Case 71
                        lngAveG = lngAveG + ImageArray(1, MTHPoint.X)
                        iCountG = iCountG + 1
                    Case 84
                        lngAveT = lngAveT + ImageArray(0, MTHPoint.X)
                        iCountT = iCountT + 1
                End Select
            Next
            ' Means are rounded to whole numbers by CInt, and a letter with no bases gets 0.
            If iCountA > 0 Then
                lngAveA = CInt(lngAveA / iCountA)
            Else
                lngAveA = 0
            End If
            If iCountC > 0 Then
                lngAveC = CInt(lngAveC / iCountC)
            Else
                lngAveC = 0
            End If
            If iCountG > 0 Then
                lngAveG = CInt(lngAveG / iCountG)
            Else
                lngAveG = 0
            End If
            If iCountT > 0 Then
                lngAveT = CInt(lngAveT / iCountT)
            Else
                lngAveT = 0
            End If
            ' The locals lA to lT shadow the fields and collect squared deviations from the
            ' rounded means.
            For iNoPeak = 0 To colPBase.Count - 1
                MTHPoint = CType(colPBase.Item(iNoPeak.ToString()), Point)
                Select Case MTHPoint.Y
                    Case 65
                        lA = lA + CLng(((ImageArray(3, MTHPoint.X) - lngAveA) ^ 2))
                    Case 67
                        lC = lC + CLng((ImageArray(2, MTHPoint.X) - lngAveC) ^ 2)
                    Case 71
                        lG = lG + CLng((ImageArray(1, MTHPoint.X) - lngAveG) ^ 2)
                    Case 84
                        lT = lT + CLng((ImageArray(0, MTHPoint.X) - lngAveT) ^ 2)
                End Select
            Next
            ' Each field threshold becomes the mean plus three population standard deviations.
            ' Example: A heights 100, 120, 140 give mean 120 and squared deviations summing to
            ' 800, so sA = sqrt(800 / 3) ≈ 16.33 and Me.lA = CLng(168.99) = 169.
            If iCountA > 0 Then
                sA = Math.Sqrt(lA / iCountA)
                Me.lA = CLng(sA * 3 + lngAveA)
            Else
                sA = 0
                Me.lA = 0
            End If
            If iCountC > 0 Then
                sC = Math.Sqrt(lC / iCountC)
                Me.lC = CLng(sC * 3 + lngAveC)
            Else
                sC = 0
                Me.lC = 0
            End If
            If iCountG > 0 Then
                sG = Math.Sqrt(lG / iCountG)
                Me.lG = CLng(sG * 3 + lngAveG)
            Else
                sG = 0
                Me.lG = 0
            End If
            If iCountT > 0 Then
                sT = Math.Sqrt(lT / iCountT)
                Me.lT = CLng(sT * 3 + lngAveT)
            Else
                sT = 0
                Me.lT = 0
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' For each of the four channel rows, takes the sorted maximum minus the sorted value at the
    ''' middle index and returns the smallest of the four spreads; any exception returns 0.
    ''' </summary>
    Private Function Array_Median() As Long


        Dim Lesser As Integer
        Dim Gtr As Integer

        Dim TempLesser() As Integer
        Dim Tempgtr() As Integer
        Dim TempA() As Integer
        Dim TempG() As Integer

        Try
            ' Lesser starts as the last sample index. The For bound is read once, so the copy
            ' covers every sample, and Lesser ends one past the last index.
            Lesser = ImageArray.GetUpperBound(1)
            ReDim TempLesser(Lesser)
            ReDim Tempgtr(Lesser)
            ReDim TempA(Lesser)
            ReDim TempG(Lesser)
            Gtr = Lesser
            For Lesser = 0 To Lesser
                TempLesser(Lesser) = ImageArray(0, Lesser)
                Tempgtr(Lesser) = ImageArray(2, Lesser)
                TempA(Lesser) = ImageArray(3, Lesser)
                TempG(Lesser) = ImageArray(1, Lesser)

            Next
            ' Lesser becomes the middle index (upper bound + 1) \ 2. Example: five samples sorted
            ' 3, 5, 8, 10, 40 give index 2 and a spread of 40 - 8 = 32.
            Lesser = Lesser \ 2
            Array.Sort(TempLesser)
            Array.Sort(Tempgtr)
            Array.Sort(TempA)
            Array.Sort(TempG)

            Array_Median = TempLesser(Gtr) - TempLesser(Lesser)
            If Array_Median > Tempgtr(Gtr) - Tempgtr(Lesser) Then
                Array_Median = Tempgtr(Gtr) - Tempgtr(Lesser)
            End If
            If Array_Median > TempA(Gtr) - TempA(Lesser) Then
                Array_Median = TempA(Gtr) - TempA(Lesser)
            End If
            If Array_Median > TempG(Gtr) - TempG(Lesser) Then
                Array_Median = TempG(Gtr) - TempG(Lesser)
            End If
        Catch ex As Exception
            Exit Function
        End Try

        Return Array_Median
    End Function
End Class

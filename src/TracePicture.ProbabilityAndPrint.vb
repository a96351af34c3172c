' Turns the base-call points of a four-channel trace into per-call scoring records, prints the
' trace as stacked panels, and renders a window of the trace into a bitmap. BP_Prob walks the
' called points in order, fills colProb with one BasePair per call keyed by its index, and then
' smooths a score across neighbouring calls in two windowed passes. Printing shares state through
' form fields: pb_Print, the page handler, calls TracePrint while bln is set to get the panel
' layout and scan range, draws panels, and moves intStartp forward so the next page resumes where
' this one stopped. DrawPlot reads the same ImageArray, colPBase and colRef, keeps its range
' local, and returns a new image.
Imports System.Drawing.Printing
Imports ClassPBase
Partial Public Class TracePicture
    Inherits System.Windows.Forms.Form

#Region " Drawing stuff "

    ''' <summary>
    ''' Builds colProb from col, whose points are keyed "0" to Count - 1 with the scan in X and the
    ''' called letter's character code in Y. A seven-entry window, LPeak, trails the loop so that
    ''' ratios can be written on an entry once neighbours on both sides are known. An entry leaves
    ''' the window for colProb only after nothing more is written to it. With seven or more points,
    ''' every index reaches colProb exactly once, in order.
    ''' </summary>
    Private Sub BP_Prob(ByVal col As Collection, ByVal N_Distance(,) As Integer)
        Dim i As Integer, j As Integer, bp As BasePair, A(3) As Integer, Sorted_A(3) As Integer
        Dim LPeak(6) As BasePair, tLPeak(6) As BasePair, p As Point
        Dim N1 As Integer
        Dim pPrev As Point, N_Peak() As Single
        Dim MaxSpaceRatio, Max7PeakRatio, Max3PeakRatio As Single
        colProb = New Collection

        For i = 0 To col.Count - 1
            p = CType(col(i.ToString), Point)
            bp = New BasePair
            bp.Distance = N_Distance(0, i)
            bp.X = p.X
            bp.Y = p.Y

            ' Channel heights at this call's scan are stored by their Peak index, so a height can
            ' later be matched back to the channel it came from.
            A(Peak.Height_T) = Maxium_Intensity(Peak.Height_T, bp.X, 2)
            A(Peak.Height_G) = Maxium_Intensity(Peak.Height_G, bp.X, 2)
            A(Peak.Height_C) = Maxium_Intensity(Peak.Height_C, bp.X, 2)
            A(Peak.Height_A) = Maxium_Intensity(Peak.Height_A, bp.X, 2)

            Select Case p.Y
                Case Asc("A")
                    bp.Peak_Index = Peak.Height_A
                    bp.Peak_Height = A(Peak.Height_A)
                Case Asc("C")
                    bp.Peak_Index = Peak.Height_C
                    bp.Peak_Height = A(Peak.Height_C)
                Case Asc("G")
                    bp.Peak_Index = Peak.Height_G
                    bp.Peak_Height = A(Peak.Height_G)
                Case Asc("T")
                    bp.Peak_Index = Peak.Height_T
                    bp.Peak_Height = A(Peak.Height_T)
                ' An N call is resolved to the channel whose height sits at rank Peak.Height_A of
                ' the ascending sort. The checks run T, G, C, A, so when heights are equal the
                ' first match wins.
                Case Asc("N")
                    Array.Copy(A, Sorted_A, 4)
                    Array.Sort(Sorted_A)
                    N1 = Sorted_A(Peak.Height_A)
                    If N1 = A(Peak.Height_T) Then
                        bp.Peak_Index = Peak.Height_T
                        bp.Peak_Height = A(Peak.Height_T)
                        bp.Y = Asc("T")
                    ElseIf N1 = A(Peak.Height_G) Then
                        bp.Peak_Index = Peak.Height_G
                        bp.Peak_Height = A(Peak.Height_G)
                        bp.Y = Asc("G")
                    ElseIf N1 = A(Peak.Height_C) Then
                        bp.Peak_Index = Peak.Height_C
                        bp.Peak_Height = A(Peak.Height_C)
                        bp.Y = Asc("C")
                    ElseIf N1 = A(Peak.Height_A) Then
                        bp.Peak_Index = Peak.Height_A
                        bp.Peak_Height = A(Peak.Height_A)
                        bp.Y = Asc("A")
                    End If
                    ' Adding 32 gives the lower-case ASCII letter, marking the call as resolved
                    ' from N, and pb_Print prints such codes in red. The item is removed and added
                    ' back under the same key because a Collection item can't be assigned in
                    ' place.
                    p.Y = bp.Y + 32
                    col.Remove(i.ToString)
                    col.Add(p, i.ToString)

            End Select

            ' The array names are swapped here: Sorted_A keeps the unsorted heights by channel,
            ' and A is sorted. The height at rank Peak.Second_Peak is matched back to its channel
            ' in T, G, C, A order. Sorting A in place does no harm, since it is refilled at the
            ' top of the next pass.
            Array.Copy(A, Sorted_A, 4)
            Array.Sort(A)
            N1 = A(Peak.Second_Peak)
            If N1 = Sorted_A(Peak.Height_T) Then
                bp.Second_Peak_Index = Peak.Height_T

            ElseIf N1 = Sorted_A(Peak.Height_G) Then
                bp.Second_Peak_Index = Peak.Height_G

            ElseIf N1 = Sorted_A(Peak.Height_C) Then
                bp.Second_Peak_Index = Peak.Height_C

            ElseIf N1 = Sorted_A(Peak.Height_A) Then
                bp.Second_Peak_Index = Peak.Height_A

            End If
            bp.Second_Peak_Height = N1
            ' pPrev starts at (0, 0), so the first call's Space equals its own scan. After that,
            ' Space is the gap in scans from the previous call.
            bp.Space = p.X - pPrev.X
            pPrev = p
            bp.Key = i

            ' From the eighth call on, the oldest entry, whose key is i - 7, leaves the window for
            ' colProb before the shift.
            If i > 6 Then
                colProb.Add(LPeak(0), LPeak(0).Key.ToString)
            End If

            ' Each slot is read before it is overwritten, so the shift still works once LPeak and
            ' tLPeak refer to the same array after the first assignment.
            tLPeak(0) = LPeak(1)
            tLPeak(1) = LPeak(2)
            tLPeak(2) = LPeak(3)
            tLPeak(3) = LPeak(4)
            tLPeak(4) = LPeak(5)
            tLPeak(5) = LPeak(6)
            tLPeak(6) = bp
            LPeak = tLPeak

            ' These are reset for every call. Despite its name, MaxPH keeps the smallest
            ' Peak_Height, starting at 1000000 so any real height replaces it. In the seven-entry
            ' pass, MaxSD and MinSD keep the largest and smallest Space.
            Dim MaxPH, MaxPS, MaxSD, MinSD As Integer

            MaxPH = 1000000
            MaxPS = 0
            MaxSD = 0
            MinSD = 1000000


            ' From i = 6 the window holds seven real entries, and the ratios are written on the
            ' centre entry, LPeak(3). Example: second-peak heights up to 300 with a weakest
            ' primary height of 1500 give Peak7Ratio = 0.2, and spaces ranging from 10 to 14 give
            ' SpaceRatio = 10 / 14, about 0.71.
            If i > 5 Then
                For j = 0 To 6
                    If MaxPH > LPeak(j).Peak_Height Then
                        MaxPH = LPeak(j).Peak_Height
                    End If
                    If MaxPS < LPeak(j).Second_Peak_Height Then
                        MaxPS = LPeak(j).Second_Peak_Height
                    End If
                    If MaxSD < LPeak(j).Space Then
                        MaxSD = LPeak(j).Space
                    End If
                    If MinSD > LPeak(j).Space Then
                        MinSD = LPeak(j).Space
                    End If
                Next
                ' A zero weakest height becomes 1 so the division below can't divide by zero.
                If MaxPH = 0 Then
                    MaxPH = 1
                End If
                LPeak(3).SpaceRatio = MinSD / MaxSD
                LPeak(3).Peak7Ratio = MaxPS / MaxPH
                If MaxSpaceRatio < LPeak(3).SpaceRatio Then
                    MaxSpaceRatio = LPeak(3).SpaceRatio
                End If
                If Max7PeakRatio < LPeak(3).Peak7Ratio Then
                    Max7PeakRatio = LPeak(3).Peak7Ratio
                End If
                MaxPH = 1000000
                MaxPS = 0
                MaxSD = 0
                MinSD = 1000000

                ' A three-entry pass over the newest entries writes Peak3Ratio on their middle
                ' one, LPeak(5).
                For j = 4 To 6
                    If MaxPH > LPeak(j).Peak_Height Then
                        MaxPH = LPeak(j).Peak_Height
                    End If
                    If MaxPS < LPeak(j).Second_Peak_Height Then
                        MaxPS = LPeak(j).Second_Peak_Height
                    End If
                    If MaxSD > LPeak(j).Space Then
                        MaxSD = LPeak(j).Space
                    End If
                    If MinSD < LPeak(j).Space Then
                        MaxPH = LPeak(j).Space
                    End If
                Next
                If MaxPH = 0 Then
                    MaxPH = 1
                End If
                LPeak(5).Peak3Ratio = MaxPS / MaxPH
                If Max3PeakRatio < LPeak(5).Peak3Ratio Then
                    Max3PeakRatio = LPeak(5).Peak3Ratio
                End If
            ElseIf i > 1 Then
                For j = 4 To 6
                    If MaxPH > LPeak(j).Peak_Height Then
                        MaxPH = LPeak(j).Peak_Height
                    End If
                    If MaxPS < LPeak(j).Second_Peak_Height Then
                        MaxPS = LPeak(j).Second_Peak_Height
                    End If
                Next
                If MaxPH = 0 Then
                    MaxPH = 1
                End If
                LPeak(5).Peak3Ratio = MaxPS / MaxPH
                If Max3PeakRatio < LPeak(5).Peak3Ratio Then
                    Max3PeakRatio = LPeak(5).Peak3Ratio
                End If
            End If
        Next
        ' The seven entries still in the window are flushed in order, supplying keys Count - 7 to
        ' Count - 1.
        colProb.Add(LPeak(0), LPeak(0).Key.ToString)
        colProb.Add(LPeak(1), LPeak(1).Key.ToString)
        colProb.Add(LPeak(2), LPeak(2).Key.ToString)
        colProb.Add(LPeak(3), LPeak(3).Key.ToString)
        colProb.Add(LPeak(4), LPeak(4).Key.ToString)
        colProb.Add(LPeak(5), LPeak(5).Key.ToString)
        colProb.Add(LPeak(6), LPeak(6).Key.ToString)

        ' The last key is Count - 1, so N_Peak gets one slot per call, filled from each entry's
        ' Average_Score.
        ReDim N_Peak(LPeak(6).Key)
        For i = 0 To colProb.Count - 1
            bp = colProb(i.ToString)
            N_Peak(i) = bp.Average_Score
        Next
        Dim m1 As Integer, m2 As Integer, v1 As Single

        m1 = 1
        m2 = 9
        ' In this moving average, m1 steps from 0 down to -8 over the first nine calls and m2 from
        ' 9 down to 0 over the last nine, so j never leaves N_Peak. In the middle the window runs
        ' from i - 8 to i + 9. At i = 0 it covers scores 0 to 9, and the sum is divided by their
        ' count, m2 - m1 + 1 = 10.
        For i = 0 To N_Peak.GetUpperBound(0)
            bp = colProb(i.ToString)
            If i < 9 Then
                m1 -= 1
            End If
            If i + 9 > N_Peak.GetUpperBound(0) Then
                m2 -= 1
            End If
            For j = i + m1 To i + m2
                v1 += N_Peak(j)
            Next
            v1 = v1 / (m2 - m1 + 1)
            bp.Smooth_Score = v1
            v1 = 0
        Next
        ' The smoothed scores replace the averages in N_Peak, so the second pass reads only
        ' smoothed values.
        For i = 0 To colProb.Count - 1
            bp = colProb(i.ToString)
            N_Peak(i) = bp.Smooth_Score
        Next
        ' m1 and m2 are reset because the first pass left them at -8 and 0. This pass uses the
        ' same window but keeps its largest value as Quality. v1 starts each window at 0, so a
        ' window of all-negative scores yields 0.
        m1 = 1
        m2 = 9
        For i = 0 To N_Peak.GetUpperBound(0)
            bp = colProb(i.ToString)
            If i < 9 Then
                m1 -= 1
            End If
            If i + 9 > N_Peak.GetUpperBound(0) Then
                m2 -= 1
            End If
            For j = i + m1 To i + m2
                If N_Peak(j) > v1 Then
                    v1 = N_Peak(j)
                End If
            Next
            bp.Quality = v1
            v1 = 0
        Next
    End Sub

    ''' <summary>
    ''' Sets the print layout from the page bounds and reads the scan range from txtStart and
    ''' txtStop. Panels are 100 pixels high, so an 850 by 1100 page gives 750 scans per panel and
    ''' (1100 - 65) / 100 = 10.35, rounded to 10, less one: 9 panels. A start outside ImageArray
    ''' becomes 0 and an out-of-range stop becomes the last scan. Text that can't be converted ends
    ''' the method early, and a reversed range is swapped.
    ''' </summary>
    Private Sub TracePrint(ByVal pd As PrintDocument)
        ' Clearing bln means pb_Print calls this method only once, on the first page it prints.
        bln = False
        Dim pebounds As Rectangle, i As Integer
        pebounds = pd.DefaultPageSettings.Bounds
        intScansPerPanelp = pebounds.Width - 100
        intPanelsPerPagep = CType(((pebounds.Height - 15 - 50) / 100), Integer) - 1

        Try
            intStartp = CType(txtStart.Text, Integer)
            If intStartp < 0 Or intStartp > ImageArray.GetUpperBound(1) Then
                intStartp = 0
            End If
        Catch et As Exception
            Exit Sub
        End Try
        Try
            intEndp = CType(txtStop.Text, Integer)
            If intEndp < 1 Or intEndp > ImageArray.GetUpperBound(1) Then
                intEndp = ImageArray.GetUpperBound(1)
            End If
        Catch ex As Exception
            Exit Sub
        End Try

        If intStartp > intEndp Then
            i = intStartp
            intStartp = intEndp
            intEndp = i
        End If

    End Sub
    ''' <summary>
    ''' Draws one page of panels from intStartp onward. The local intPage hides the form field of
    ''' the same name: it counts channels first and then panels, while Me.intPage numbers the
    ''' printed pages. The vertical scale is recomputed from intStartp on every page, so pages can
    ''' differ in scale.
    ''' </summary>
    Private Sub pb_Print(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim f1 As New Font("Arial", 7), ypoint As Integer
        Dim sbrush As New SolidBrush(Color.Black)
        Dim sbrushA As New SolidBrush(Color.Red)
        Dim xpoint As Integer, maxY As Integer
        Dim p As Point, bScans As Boolean
        bScans = miScan.Checked
        Dim bBase As Boolean
        bBase = miBase.Checked
        ' A fresh PrintDocument carrying this page's settings lets TracePrint read the page
        ' bounds.
        pd = Nothing
        pd = New PrintDocument
        pd.DefaultPageSettings = e.PageSettings
        If bln Then TracePrint(pd)


        Dim intPage As Integer = 0
        ' Finds the highest intensity in any channel across the range, leaving out the last 500
        ' scans of ImageArray. Through fT, that peak then fills the 100-pixel panel height.
        While intPage <= 3
            For xpoint = intStartp To intEndp
                If xpoint > ImageArray.GetUpperBound(1) - 500 Then Exit For
                If maxY < ImageArray(intPage, xpoint) Then maxY = ImageArray(intPage, xpoint)
            Next
            intPage += 1
        End While

        Dim fT As Single = 100 / maxY
        xpoint = intStartp
        ' 165 is the bottom of the first panel, whose frame spans 65 to 165, just below the header
        ' drawn at 55.
        ypoint = 165
        intPage = 0

        Dim i As Integer = 0
        ' After this loop, i is the first base call at or after the start scan, and p holds that
        ' call.
        If xpoint >= 0 Then
            For i = 0 To colPBase.Count - 1
                p = CType(colPBase(i.ToString), Point)
                If p.X >= xpoint Then Exit For
            Next
        End If
        ' Sets the phase of the base ticks so they fall on calls whose index ends in 0. Example: i
        ' = 23 gives (23 - 5) / 10 = 1.8, rounded to 2, so bpg = 3. bpg reaches 11 just after call
        ' 30 is drawn, and that tick is labelled 30.
        bpg = i - CType(((i - 5) / 10), Integer) * 10
        Dim xPanel As Integer

        Me.intPage += 1
        Dim localColorPenA As System.Drawing.Pen = New System.Drawing.Pen(Color.Red, 1)
        Dim localColorPenC As System.Drawing.Pen = New System.Drawing.Pen(Color.Blue, 1)
        Dim localColorPenG As System.Drawing.Pen = New System.Drawing.Pen(Color.Black, 1)
        Dim localColorPenT As System.Drawing.Pen = New System.Drawing.Pen(Color.Green, 1)
        Dim grphx As Graphics = e.Graphics
        ' Keeps only the text after the last directory separator. If there is none, LastIndexOf
        ' returns -1 and the whole path is kept.
        Dim strFileName As String = strDataFile.Substring(strDataFile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)

        grphx.DrawString("Page " & Me.intPage & " of sequence from file " & strFileName & _
            ". Using a base call cut off of " & TextBox1.Text & " between scans: " & _
                txtStart.Text & " to " & txtStop.Text, f1, sbrush, 65, 55)


        Dim nPanelsPerPage As Integer
        For nPanelsPerPage = 0 To intPanelsPerPagep - 1
            xPanel = 50  'getting ready to draw the first panel
            grphx.DrawRectangle(localColorPenG, 50, ypoint - 100, intScansPerPanelp, 100)
            'draw scans on each panel
            Dim nScansPerPanel As Integer
            ' Each scan is one pixel wide. For every channel, a segment joins scan xpoint to
            ' xpoint + 1, drawn upward from the panel bottom at ypoint.
            For nScansPerPanel = 0 To intScansPerPanelp
                grphx.DrawLine(localColorPenA, xPanel, ypoint - CType(ImageArray(0, xpoint) * fT, Integer), xPanel + 1, ypoint - CType(ImageArray(0, xpoint + 1) * fT, Integer))
                grphx.DrawLine(localColorPenG, xPanel, ypoint - CType(ImageArray(1, xpoint) * fT, Integer), xPanel + 1, ypoint - CType(ImageArray(1, xpoint + 1) * fT, Integer))
                grphx.DrawLine(localColorPenC, xPanel, ypoint - CType(ImageArray(2, xpoint) * fT, Integer), xPanel + 1, ypoint - CType(ImageArray(2, xpoint + 1) * fT, Integer))
                grphx.DrawLine(localColorPenT, xPanel, ypoint - CType(ImageArray(3, xpoint) * fT, Integer), xPanel + 1, ypoint - CType(ImageArray(3, xpoint + 1) * fT, Integer))
                Try
                    ' Codes 65, 67, 71 and 84 are upper-case A, C, G and T, which print black; any
                    ' other code prints red. Fetching past the last call throws and is swallowed,
                    ' so p keeps the last call and matches no later scan.
                    If p.X = xpoint Then
                        Select Case p.Y
                            Case 65, 67, 71, 84
                                grphx.DrawString(Chr(p.Y), f1, sbrush, xPanel, ypoint - 90)
                            Case Else
                                grphx.DrawString(Chr(p.Y), f1, sbrushA, xPanel, ypoint - 90)
                        End Select
                        i = i + 1
                        p = CType(colPBase(i.ToString), Point)
                        bpg += 1

                    End If
                Catch ex As Exception
                End Try

                ' Base ticks take precedence over scan ticks. The scan counter sp is a field, so
                ' its phase carries across panels and pages, giving a tick every 100 scans
                ' labelled with the scan number.
                If bBase Then
                    If bpg = 11 Then
                        bpg = 1
                        grphx.DrawLine(Pens.Black, xPanel, ypoint, xPanel, ypoint - 99)
                        grphx.DrawString((i - 1).ToString, f1, sbrush, xPanel, ypoint - 99)
                    End If
                ElseIf bScans Then
                    sp += 1
                    If sp = 101 Then
                        sp = 1
                        grphx.DrawLine(Pens.Black, xPanel, ypoint, xPanel, ypoint - 99)
                        grphx.DrawString(xpoint.ToString, f1, sbrush, xPanel, ypoint - 99)

                    End If
                End If
                xpoint += 1
                xPanel += 1
                ' Stopping while xpoint + 1 is still in range keeps the xpoint + 1 reads inside
                ' the range and clear of the array's last 500 scans.
                If xpoint + 1 > ImageArray.GetUpperBound(1) - 500 Or xpoint + 1 > intEndp Then
                    Exit For
                End If
            Next
            intPage += 1
            ypoint += 100   'getting ready for the next panel
            If xpoint + 1 > ImageArray.GetUpperBound(1) - 500 Or xpoint + 1 > intEndp Then
                Exit For
            End If
        Next
        'if we get to the end of the page set the X and Y to
        If intPanelsPerPagep = intPage Then
            If xpoint + 1 > ImageArray.GetUpperBound(1) - 500 Or xpoint + 1 > intEndp Then
                e.HasMorePages = False
            Else
                e.HasMorePages = True
            End If
            intStartp = xpoint
            intPage = 0
            ypoint = 100
        End If
    End Sub

    ''' <summary>
    ''' Renders scans StartPoint to EndPoint into a new bitmap, two pixels per scan and P1.Height
    ''' tall. Range limits are handled as in TracePrint, and Nothing is returned if ImageArray can't
    ''' be read. The first StartSeq.Length calls print in black. The next AlleleA.Length calls are
    ''' checked for a mixed signal and print in red with a marker line, and any later calls print in
    ''' black.
    ''' </summary>
    Private Function DrawPlot(ByVal StartPoint As Integer, ByVal EndPoint As Integer, _
                              ByVal StartSeq As String, _
                              ByVal AlleleA As String, ByVal AlleleB As String, _
                              ByVal Offset As Integer) As Bitmap
        Dim MaxA As Integer, BitMapY As Integer                          'max Intensity
        Dim BaseNum As Integer, switch As Integer
        Dim BasePointB As Integer, BasesInImage As Integer
        Dim Channel As Integer, RefNum As Integer, RefY As Integer, RefPoint As Point
        Dim localColorPenAS As System.Drawing.Pen = New System.Drawing.Pen(Color.Red, 2)
        Dim localColorPenCS As System.Drawing.Pen = New System.Drawing.Pen(Color.Blue, 2)
        Dim localColorPenGS As System.Drawing.Pen = New System.Drawing.Pen(Color.Black, 2)
        Dim localColorPenTS As System.Drawing.Pen = New System.Drawing.Pen(Color.Green, 2)
        Dim localColorPenA As System.Drawing.Pen = New System.Drawing.Pen(Color.Red, 1)
        Dim localColorPenC As System.Drawing.Pen = New System.Drawing.Pen(Color.Blue, 1)
        Dim localColorPenG As System.Drawing.Pen = New System.Drawing.Pen(Color.Black, 1)
        Dim localColorPenT As System.Drawing.Pen = New System.Drawing.Pen(Color.Green, 1)
        Dim grphx As Graphics, Bk As Bitmap, x1 As Integer
        Dim srcRect As Rectangle, f1 As Font, sB As SolidBrush
        Dim CallNum As Integer
        Dim sbrushA As SolidBrush, Im As Integer, img As Integer
        Dim sbrushW As SolidBrush, fT As Single, pR As Point
        Dim strBasePoint As String, Points As Point
        Dim PX As Integer, StartPeak As Integer

        'DRAW SCAN LINES AROUND BASE CALL POINTS

        localColorPenA.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        localColorPenC.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        localColorPenG.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        localColorPenT.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        Try
            StartPeak = StartPoint
            If StartPeak < 0 Or StartPeak > ImageArray.GetUpperBound(1) Then
                StartPeak = 0
            End If
        Catch ex As Exception
            Exit Function
        End Try 'set the starting point (X)

        Try
            PX = EndPoint
            If PX < 1 Or PX > ImageArray.GetUpperBound(1) Then
                PX = ImageArray.GetUpperBound(1)
            End If

        Catch ex As Exception
            Exit Function
        End Try 'set the ending point (X)

        If StartPeak > PX Then
            BaseNum = StartPeak
            StartPeak = PX
            PX = BaseNum
        End If

        BaseNum = StartSeq.Length  'get the length of the first sequence
        switch = AlleleA.Length  'get the length of the second seq

        f1 = New Font("Arial", 8)
        sB = New SolidBrush(Color.Black)
        sbrushA = New SolidBrush(Color.Red)
        sbrushW = New SolidBrush(Color.White)

        CallNum = 0
        ' BitMapY first collects the highest intensity in the range over all four channels. It
        ' then becomes the bitmap height, which is the baseline the traces rise from, and fT
        ' scales the tallest peak to that full height.
        For Channel = 0 To 3
            For img = StartPeak To PX
                If BitMapY < ImageArray(Channel, img) Then BitMapY = ImageArray(Channel, img) 'get the highest base 
            Next
        Next

        ' At two pixels per scan, a range from 1000 to 1400 gives an image 800 pixels wide.
        BasesInImage = (PX - StartPeak) * 2

        Bk = New Bitmap(BasesInImage, P1.Height, Drawing.Imaging.PixelFormat.Format16bppRgb555)

        srcRect.X = 0
        srcRect.Y = 0
        srcRect.Width = BasesInImage
        srcRect.Height = P1.Height

        fT = Bk.Height / BitMapY
        BitMapY = Bk.Height
        Im = StartPeak  'start with the picture
        ' CallNum and RefNum are moved to the first base call and the first reference point at or
        ' after the start scan.
        If Im >= 0 Then
            For CallNum = 0 To colPBase.Count - 1
                pR = CType(colPBase(CallNum.ToString), Point)
                If pR.X >= Im Then Exit For
            Next
        End If

        If bRef Then
            If Im >= 0 Then
                For RefNum = 0 To colRef.Count - 1
                    Points = CType(colRef(RefNum.ToString), Point)
                    If Points.X >= Im Then Exit For
                Next
            End If
        End If

        x1 = 0
        grphx = Graphics.FromImage(Bk)
        grphx.FillRectangle(sbrushW, srcRect)

        For img = 0 To PX - StartPeak
            'check if the X is in the image
            grphx.DrawLine(localColorPenAS, x1, BitMapY - CType(ImageArray(0, Im) * fT, Integer), x1 + 2, BitMapY - CType(ImageArray(0, Im + 1) * fT, Integer))
            grphx.DrawLine(localColorPenGS, x1, BitMapY - CType(ImageArray(1, Im) * fT, Integer), x1 + 2, BitMapY - CType(ImageArray(1, Im + 1) * fT, Integer))
            grphx.DrawLine(localColorPenCS, x1, BitMapY - CType(ImageArray(2, Im) * fT, Integer), x1 + 2, BitMapY - CType(ImageArray(2, Im + 1) * fT, Integer))
            grphx.DrawLine(localColorPenTS, x1, BitMapY - CType(ImageArray(3, Im) * fT, Integer), x1 + 2, BitMapY - CType(ImageArray(3, Im + 1) * fT, Integer))
            Try
                If bRef Then
                    ' When a reference point falls on this scan, the letter Offset places further
                    ' along colRef is drawn. Each further point on the same scan is drawn 10
                    ' pixels lower, starting at y = 30, and points with Y = 0 are skipped. Reading
                    ' past the end of colRef throws into the Catch.
                    If RefNum + 1 < colRef.Count Then
                        If Points.X = Im Then
                            RefY = 0
                            While True
                                If RefNum + Offset <= colRef.Count - 1 Then
                                    RefPoint = CType(colRef((RefNum + Offset).ToString), Point)
                                    If RefPoint.Y <> 0 Then
                                        grphx.DrawString(Chr(RefPoint.Y), f1, sB, x1, 30 + RefY)
                                    End If
                                End If
                                RefNum += 1
                                Points = CType(colRef(RefNum.ToString), Point)
                                RefY += 10
                                If Points.X > Im Then Exit While
                            End While
                        End If
                    End If
                End If

                If pR.X = Im Then
                    If BaseNum > 0 Then
                        grphx.DrawString(Chr(pR.Y), f1, sB, x1, 20)
                        BaseNum -= 1
                    ElseIf switch > 0 Then
                        MaxA = ImageArray(0, Im + 2)
                        strBasePoint = "T"
                        If ImageArray(1, Im + 2) > MaxA Then MaxA = ImageArray(1, Im + 2) : strBasePoint = "G"
                        If ImageArray(2, Im + 2) > MaxA Then MaxA = ImageArray(2, Im + 2) : strBasePoint = "C"
                        If ImageArray(3, Im + 2) > MaxA Then MaxA = ImageArray(3, Im + 2) : strBasePoint = "A"
                        strType = strBasePoint
                        BasePointB = 0
                        If MaxA <> ImageArray(0, Im + 2) Then BasePointB = ImageArray(0, Im + 2) : strBasePoint = "T"
                        If MaxA <> ImageArray(1, Im + 2) And ImageArray(1, Im + 2) > BasePointB Then BasePointB = ImageArray(1, Im + 2) : strBasePoint = "G"
                        If MaxA <> ImageArray(2, Im + 2) And ImageArray(2, Im + 2) > BasePointB Then BasePointB = ImageArray(2, Im + 2) : strBasePoint = "C"
                        If MaxA <> ImageArray(3, Im + 2) And ImageArray(3, Im + 2) > BasePointB Then BasePointB = ImageArray(3, Im + 2) : strBasePoint = "A"
                        strType += strBasePoint
                        ' A second peak above 60% of the strongest is drawn as the IUPAC code for
                        ' the pair. Example: G at 1000 and A at 700 give 700 > 600 and strType
                        ' "GA", drawn as R. Otherwise the called letter is drawn and strType keeps
                        ' only the strongest letter. strType is a field, so it still holds the
                        ' last result after the method returns.
                        If BasePointB > CType(MaxA * 0.6, Integer) Then
                            Select Case strType
                                Case "AC", "CA"
                                    grphx.DrawString("M", f1, sbrushA, x1, 20)
                                Case "AG", "GA"
                                    grphx.DrawString("R", f1, sbrushA, x1, 20)
                                Case "AT", "TA"
                                    grphx.DrawString("W", f1, sbrushA, x1, 20)
                                Case "CG", "GC"
                                    grphx.DrawString("S", f1, sbrushA, x1, 20)
                                Case "CT", "TC"
                                    grphx.DrawString("Y", f1, sbrushA, x1, 20)
                                Case "GT", "TG"
                                    grphx.DrawString("K", f1, sbrushA, x1, 20)
                            End Select
                        Else
                            grphx.DrawString(Chr(pR.Y), f1, sbrushA, x1, 20)
                            strType = strType.Substring(0, 1)
                        End If
                        ' A red line below each checked call marks it in the image.
                        grphx.DrawLine(Pens.Red, x1 + 4, 50, x1 + 4, P1.Height)
                        switch -= 1
                    Else
                        grphx.DrawString(Chr(pR.Y), f1, sB, x1, 20)
                    End If

                    ' The next call is read only while one remains, so pR stops at the last call
                    ' and matches no later scan.
                    CallNum += 1
                    If CallNum < colPBase.Count Then
                        pR = CType(colPBase(CallNum.ToString), Point)
                    End If
                End If
            Catch ex As Exception
            End Try

            Im += 1
            x1 += 2
            ' Stopping at PX, or ten scans before the end of ImageArray, keeps the Im + 1 reads in
            ' range.
            If Im + 1 > ImageArray.GetUpperBound(1) - 10 Or Im + 1 > PX Then
                Exit For
            End If

        Next img
        Return Bk
    End Function


#End Region

End Class

' Draws the four-channel trace in ImageArray into a row of bitmaps with base calls, two-base
' ambiguity letters, reference letters and tick labels, and also handles sequence searching and
' multi-trace alignment for the form. Draw_like_last_time reads and clamps the start and stop text
' boxes, then passes the range to DrawPlot. DrawPlot sets bThisway so that later redraws take that
' route. DrawPlot walks colPBase and colRef in step with the scan index, and rewrites the colPBase
' entries it calls as mixed. Align_Convergence takes MultiAlign's rows, spreads gaps so every
' column lines up, builds a consensus and writes the result to a text file the user chooses.
Imports CpG.NucParse.FileHandling
Partial Public Class TracePicture
    Inherits System.Windows.Forms.Form

#Region "Draw Plot"

    ''' <summary>
    ''' Renders scans StartPoint to EndPoint at two pixels per scan. intStart advances one scan per
    ''' step and drives the trace segments and all labels, while k is the pixel column within the
    ''' current bitmap.
    ''' </summary>
    Private Sub DrawPlot(ByVal StartPoint As Integer, ByVal EndPoint As Integer)

        Dim TracePoint As Point
        Dim RefPoint As Point
        Dim Aredpen1 As New System.Drawing.Pen(System.Drawing.Color.Red, 2)
        Dim Abluepen1 As New System.Drawing.Pen(System.Drawing.Color.Blue, 2)
        Dim Ablackpen1 As New System.Drawing.Pen(System.Drawing.Color.Black, 2)
        Dim Agreenpen1 As New System.Drawing.Pen(System.Drawing.Color.Green, 2)
        Dim Aredpen As New System.Drawing.Pen(System.Drawing.Color.Red, 1)
        Dim Abluepen As New System.Drawing.Pen(System.Drawing.Color.Blue, 1)
        Dim Ablackpen As New System.Drawing.Pen(System.Drawing.Color.Black, 1)
        Dim Agreenpen As New System.Drawing.Pen(System.Drawing.Color.Green, 1)

        Dim PlaceRect As Rectangle
        Aredpen.DashStyle = Drawing2D.DashStyle.Dot
        Abluepen.DashStyle = Drawing2D.DashStyle.Dot
        Ablackpen.DashStyle = Drawing2D.DashStyle.Dot
        Agreenpen.DashStyle = Drawing2D.DashStyle.Dot

        Dim intStart As Integer
        Dim intStop As Integer

        Dim MaxX As Integer
        Dim MaxY As Integer

        Dim AutoFontSolidBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Red)
        Dim AutoCScaleSolidBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        Dim Fontarial As New System.Drawing.Font("Arial", 8)
        Dim i As Integer
        Dim k As Integer

        Dim intScaleCounter As Integer
        Dim intPic As Integer
        Dim intLoop As Integer
        Dim a As Integer
        Dim intCounter As Integer
        Dim intCounter1 As Integer
        Dim intCounter2 As Integer
        Dim intHigh As Integer
        Dim intSecondHigh As Integer
        Dim strBaseType As String

        intStart = StartPoint
        intStop = EndPoint

        ' Marks that a ranged plot was drawn, so Draw_like_last_time redraws from the text boxes
        ' instead of calling DrawPlot without arguments.
        bThisway = True

        intScaleCounter = 0
        k = 0

        Dim BlastSearch As Integer

        Dim bScan As Boolean
        bScan = miScan.Checked
        Dim bBase As Boolean
        bBase = miBase.Checked

        ' Number of bitmaps, each holding P1.Width \ 2 + 1 scans. Example: a range of 0 to 2000 on
        ' an 800-pixel width gives 2000 / 400 = 5. A range of 0 to 1000 gives 2.5, which rounds to
        ' 2 and is then raised to the minimum of 3.
        a = (intStop - intStart) / (P1.Width / 2)
        If a < 3 Then a = 3


        Dim PlotSolidBrush As New System.Drawing.SolidBrush(System.Drawing.Color.White)

        PlaceRect.X = 0
        PlaceRect.Y = 0
        PlaceRect.Width = P1.Width
        PlaceRect.Height = P1.Height
        ReDim b(a - 1)

        For i = 0 To a - 1
            b(i) = New System.Drawing.Bitmap(P1.Width, P1.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Next

        MaxY = P1.Height
        intPic = intStart
        k = 0
        intLoop = 0
        If intPic >= 0 Then
            ' Finds the first called base whose scan position X is at or past the start, using
            ' colPBase keys "0", "1" and so on. If no base qualifies, the loop leaves
            ' intScaleCounter equal to colPBase.Count.
            For intScaleCounter = 0 To colPBase.Count - 1
                TracePoint = colPBase.Item(intScaleCounter.ToString)
                If TracePoint.X >= intPic Then
                    Exit For
                End If
            Next
        End If

        ' Position of the current base within its group of ten, so the bBase tick lands on
        ' multiples of ten. Example: intScaleCounter 23 gives 23 - CInt(1.8) * 10 = 3. After eight
        ' more bases, intCounter1 reaches 11 with intScaleCounter at 31, and the tick is labelled
        ' 30.
        intCounter1 = intScaleCounter - CInt((intScaleCounter - 5) / 10) * 10

        If bRef Then
            If intPic >= 0 Then
                ' Likewise leaves intCounter and RefPoint on the first reference letter at or
                ' after the start scan.
                For intCounter = 0 To colRef.Count - 1
                    RefPoint = colRef.Item(intCounter.ToString)
                    If RefPoint.X >= intPic Then
                        Exit For
                    End If
                Next
            End If
        End If

        For intPic = 0 To b.GetUpperBound(0)
            k = 0
            Dim g As Graphics = Graphics.FromImage(b(intPic))

            ' Each bitmap starts white. k restarts at column 0, while intStart carries on from
            ' where the previous bitmap stopped.
            g.FillRectangle(PlotSolidBrush, PlaceRect)
            For intLoop = 0 To P1.Width \ 2

                ' Draws one two-pixel segment per channel, from scan intStart to intStart + 1.
                ' Each value is multiplied by X and subtracted from MaxY, so larger signals plot
                ' higher. Channel 0 is red, 1 black, 2 blue and 3 green, matching the T, G, C and
                ' A calls below.
                g.DrawLine(Aredpen1, k, MaxY - CInt(ImageArray(0, intStart) * X), k + 2, MaxY - CInt(ImageArray(0, intStart + 1) * X))
                g.DrawLine(Ablackpen1, k, MaxY - CInt(ImageArray(1, intStart) * X), k + 2, MaxY - CInt(ImageArray(1, intStart + 1) * X))
                g.DrawLine(Abluepen1, k, MaxY - CInt(ImageArray(2, intStart) * X), k + 2, MaxY - CInt(ImageArray(2, intStart + 1) * X))
                g.DrawLine(Agreenpen1, k, MaxY - CInt(ImageArray(3, intStart) * X), k + 2, MaxY - CInt(ImageArray(3, intStart + 1) * X))

                Try
                    If bRef Then

                        If (intCounter + 1 < colRef.Count) Then
                            ' Reference letters are drawn only at their exact scan. Several
                            ' letters on the same scan stack downward 10 pixels apart from y = 30,
                            ' and intCounter is left on the first letter past this scan.
                            If (RefPoint.X = intStart) Then
                                BlastSearch = 0
                                While (RefPoint.X <= intStart)
                                    g.DrawString(Chr(RefPoint.Y), Fontarial, AutoCScaleSolidBrush, k, 30 + BlastSearch)
                                    intCounter = intCounter + 1
                                    If intCounter >= colRef.Count Then Exit While

                                    RefPoint = colRef.Item(intCounter.ToString)
                                    BlastSearch = BlastSearch + 10
                                End While

                            End If
                        End If

                    End If

                    ' Draw in bases for AB1 dir source.

                    If TracePoint.X = intStart Then  ' This likely corresponds to pBaseReadLoc from the Chromat.

                        ' The call reads the four channels two scans ahead of the called position.
                        ' The highest value wins; on a tie the earlier channel in the order T, G,
                        ' C, A keeps it, because the test is strict.
                        intHigh = ImageArray(0, intStart + 2)
                        strBaseType = "T"
                        If ImageArray(1, intStart + 2) > intHigh Then intHigh = ImageArray(1, intStart + 2) : strBaseType = "G"
                        If ImageArray(2, intStart + 2) > intHigh Then intHigh = ImageArray(2, intStart + 2) : strBaseType = "C"
                        If ImageArray(3, intStart + 2) > intHigh Then intHigh = ImageArray(3, intStart + 2) : strBaseType = "A"

                        strType = strBaseType

                        ' The second highest is taken only from channels whose value differs from
                        ' the maximum, so a channel tied with the winner is never the second base.
                        intSecondHigh = 0

                        If intHigh <> ImageArray(0, intStart + 2) Then intSecondHigh = ImageArray(0, intStart + 2) : strBaseType = "T"
                        If ((intHigh <> ImageArray(1, intStart + 2)) And ImageArray(1, intStart + 2) > intSecondHigh) Then intSecondHigh = ImageArray(1, intStart + 2) : strBaseType = "G"
                        If ((intHigh <> ImageArray(2, intStart + 2)) And ImageArray(2, intStart + 2) > intSecondHigh) Then intSecondHigh = ImageArray(2, intStart + 2) : strBaseType = "C"
                        If ((intHigh <> ImageArray(3, intStart + 2)) And ImageArray(3, intStart + 2) > intSecondHigh) Then intSecondHigh = ImageArray(3, intStart + 2) : strBaseType = "A"

                        strType = strType & strBaseType

                        ' The call is mixed when the runner-up exceeds 60% of the peak. With a
                        ' peak of 1000, a runner-up of 700 passes the 600 limit but 500 does not.
                        ' The two letters of strType, in either order, select the IUPAC ambiguity
                        ' letter.
                        If intSecondHigh > CInt(intHigh * 0.6) Then


                            Select Case strType

                                Case "AC", "CA"
                                    TracePoint.Y = 77
                                    g.DrawString("M", Fontarial, AutoFontSolidBrush, k, 20)

                                Case "AG", "GA"
                                    TracePoint.Y = 82
                                    g.DrawString("R", Fontarial, AutoFontSolidBrush, k, 20)

                                Case "AT", "TA"
                                    TracePoint.Y = 87
                                    g.DrawString("W", Fontarial, AutoFontSolidBrush, k, 20)

                                Case "CG", "GC"
                                    TracePoint.Y = 83
                                    g.DrawString("S", Fontarial, AutoFontSolidBrush, k, 20)

                                Case "CT", "TC"
                                    TracePoint.Y = 89
                                    g.DrawString("Y", Fontarial, AutoFontSolidBrush, k, 20)

                                Case "GT", "TG"
                                    TracePoint.Y = 75
                                    g.DrawString("K", Fontarial, AutoFontSolidBrush, k, 20)

                            End Select
                            ' Collection items are read-only, so the entry is removed and re-added
                            ' under the same key with the new Y. Y is the character code that
                            ' plain calls print through Chr.
                            colPBase.Remove(intScaleCounter.ToString)
                            colPBase.Add(TracePoint, intScaleCounter.ToString)
                            ' A red vertical line from y = 50 to the bottom marks the mixed
                            ' position.
                            g.DrawLine(System.Drawing.Pens.Red, k + 4, 50, k + 4, P1.Height)
                        Else

                            g.DrawString(Chr(TracePoint.Y), Fontarial, AutoCScaleSolidBrush, k, 20)
                            ' Keeps only the winning base letter in the form-level strType.
                            strType = strType.Substring(0, 1)

                        End If
                        ' Moves on to the next called base. Once the collection is used up,
                        ' TracePoint keeps its last value, whose X is already behind intStart, so
                        ' no further letters are drawn.
                        intScaleCounter = intScaleCounter + 1
                        intCounter1 = intCounter1 + 1

                        If intScaleCounter < colPBase.Count Then

                            TracePoint = colPBase.Item(intScaleCounter.ToString)

                        End If

                    End If

                    ' End of Draw bases for AB1

                    If bBase Then
                        ' Base Sequence and AB1 Ref.
                        If intCounter1 <> 11 Then
                            Exit Try
                        Else
                            ' Draws a tick every ten bases: a vertical line from y = 30 to the
                            ' bitmap bottom, labelled with the index of the base just drawn.
                            intCounter1 = 1
                            g.DrawLine(System.Drawing.Pens.Black, k, b(0).Height, k, 30)
                            g.DrawString((intScaleCounter - 1).ToString, Fontarial, AutoCScaleSolidBrush, k, 5)

                        End If
                    ElseIf bScan Then
                        ' Scan Number.
                        intCounter2 = intCounter2 + 1
                        ' intCounter2 starts at zero and carries across bitmaps, so a scan-number
                        ' tick appears every 100 scans, labelled with the current scan index.
                        If intCounter2 = 101 Then
                            intCounter2 = 1
                            g.DrawLine(System.Drawing.Pens.Black, k, b(0).Height, k, 30)
                            g.DrawString(intStart.ToString, Fontarial, AutoCScaleSolidBrush, k, 5)

                        End If

                    End If

                Catch ex As Exception
                End Try
                intStart = intStart + 1
                k = k + 2
                ' Ends this bitmap at intStop, or 100 scans short of ImageArray's last index. That
                ' margin also covers the intStart + 2 read used by the base call.
                If intStart + 1 > ImageArray.GetUpperBound(1) - 100 Or intStart + 1 > intStop Then
                    Exit For
                End If
            Next
            If bDraw_Average Then
                ' Optional dotted horizontal lines mark each channel's average level, in that
                ' channel's colour and scaled the same way as the trace.
                g.DrawLine(Agreenpen, 0, MaxY - CInt(lngAveA * X), b(0).Width, MaxY - CInt(lngAveA * X))
                g.DrawLine(Abluepen, 0, MaxY - CInt(lngAveC * X), b(0).Width, MaxY - CInt(lngAveC * X))
                g.DrawLine(Ablackpen, 0, MaxY - CInt(lngAveG * X), b(0).Width, MaxY - CInt(lngAveG * X))
                g.DrawLine(Aredpen, 0, MaxY - CInt(lngAveT * X), b(0).Width, MaxY - CInt(lngAveT * X))
            End If
            ' Draws a solid red horizontal line at height X * Y above the bottom of every bitmap.
            g.DrawLine(System.Drawing.Pens.Red, 0, b(0).Height - (X * Y), b(0).Width, b(0).Height - (X * Y))
        Next

        ' a is at least 3, so b holds at least three bitmaps and this branch fills P1, P2 and P3.
        ' Any further bitmaps stay in b.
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

        ' Resets the form-level PicImage to 0 once the new set is shown.
        PicImage = 0

    End Sub
#End Region
#Region "Find Sequence"
    ''' <summary>
    ''' Returns the start of First_Seq, the start of Second_Seq and 1 for the first pair where
    ''' Second_Seq starts one character after First_Seq ends. intPair(2) stays -1 when no pair is found.
    ''' For a two-letter First_Seq at 4, Second_Seq must start at 7.
    ''' </summary>
    Private Function FindSeq(ByVal Find_in As String, ByVal First_Seq As String, ByVal Second_Seq As String) As Integer()
        Dim first_ints(0) As Integer
        Dim second_ints(0) As Integer
        Dim first_seq_ending(0) As Integer
        Dim intPair(2) As Integer
        intPair(2) = -1
        Dim first_pos As Integer = -1
        Dim intFirstLength As Integer

        'find every 'basic' sequence
        Do
            ' Each search resumes one character after the previous hit, so overlapping occurrences
            ' are all recorded. Each hit fills the last slot and the array grows by one; the final
            ' miss writes -1 into that spare slot.
            first_pos = Find_in.IndexOf(First_Seq, (first_pos + 1))
            If first_pos > -1 Then
                first_ints(first_ints.GetUpperBound(0)) = first_pos
                ReDim Preserve first_ints(first_ints.Length)

            Else : first_ints(first_ints.GetUpperBound(0)) = first_pos
            End If
        Loop Until first_pos = -1

        'find every 'complimentary' sequence
        first_pos = -1
        Do
            ' Same scan for Second_Seq, which also ends with a -1 slot.
            first_pos = Find_in.IndexOf(Second_Seq, (first_pos + 1))
            If first_pos > -1 Then
                second_ints(second_ints.GetUpperBound(0)) = first_pos
                ReDim Preserve second_ints(second_ints.Length)
            Else : second_ints(second_ints.GetUpperBound(0)) = first_pos
            End If
        Loop Until first_pos = -1

        'find the first complimentary sequence that ends an basic sequence
        intFirstLength = First_Seq.Length
        ' The last slot of first_ints is the -1 end marker, not a hit.
        For i As Integer = 0 To first_ints.GetUpperBound(0) - 1
            For j As Integer = 0 To second_ints.GetUpperBound(0)
                ' The -1 end slot of second_ints can never match, because a real First_Seq
                ' position plus the length plus one is at least 1. Pairs are tried in order of
                ' First_Seq position, then Second_Seq position.
                If ((first_ints(i) + intFirstLength + 1) = second_ints(j)) Then
                    intPair(0) = first_ints(i)
                    intPair(1) = second_ints(j)
                    intPair(2) = 1
                    Return intPair
                End If
            Next
        Next
        ' With no pair, intPair(0) and intPair(1) stay 0 and intPair(2) stays -1.
        Return intPair

    End Function

    ''' <summary>
    ''' Slides LostSeq along Seq and counts, at each offset, the characters that match position by
    ''' position, with no gaps. Returns the first offset with the highest count, or -1 when that
    ''' count falls below 80% of LostSeq's length.
    ''' </summary>
    Private Function FindSeq(ByVal LostSeq As String, ByVal Seq As String) As Integer
        ' One score slot for each offset at which LostSeq fits wholly inside Seq.
        Dim LostSeqFound(Seq.Length - LostSeq.Length) As Integer
        Dim maxscore As Integer
        Dim maxscore_pos As Integer

        For i As Integer = 0 To LostSeqFound.GetUpperBound(0)
            For letter As Integer = 0 To LostSeq.Length - 1

                If Seq.Substring(i + letter, 1) = LostSeq.Substring(letter, 1) Then
                    maxscore += 1

                End If

            Next
            LostSeqFound(i) = maxscore
            ' Reset so the next offset, and the maximum search below, start from zero. If every
            ' score is zero, maxscore_pos stays 0 until the threshold test.
            maxscore = 0
        Next

        For s As Integer = 0 To LostSeqFound.GetUpperBound(0)
            If maxscore < LostSeqFound(s) Then
                maxscore = LostSeqFound(s)
                maxscore_pos = s
            End If
        Next
        ' Example: a 10-letter LostSeq needs at least CInt(8.0) = 8 matches, so 7 matches gives
        ' -1.
        If maxscore < CInt(LostSeq.Length * 0.8) Then
            maxscore_pos = -1
        End If
        Return maxscore_pos

    End Function

#End Region

    Private Sub Save_Alignment()

        ' Hands the stored strAQuery and strARef strings to a new Answer and shows it.
        Dim ShowAlignment As New Answer(strAQuery, strARef)

        ShowAlignment.Show()


    End Sub

    Private Sub Draw_like_last_time()
        ' Same as DrawPlot but starting at the same point and up to the same point as the other picture box.
        If bThisway = False Then
            ' Until a ranged DrawPlot has set bThisway, the argument-less DrawPlot is used
            ' instead.
            DrawPlot()
            Exit Sub
        End If

        Dim intBstart As Integer 'Start sequence for selected scan location
        Dim intb As Integer  '  intb sets the starting sequence base.
        Dim intBend As Integer  'Stop sequence for selected scan location
        Dim MaxX As Integer
        Dim intA As Integer
        Dim intScaleCounter As Integer

        Try
            ' An empty start becomes 0. A non-numeric entry makes CInt throw and is reset to 0, as
            ' is any value outside 0 to the last scan index.
            If txtStart.Text = "" Then txtStart.Text = "0"
            intb = CInt(txtStart.Text)
            If intb < 0 Or intb > ImageArray.GetUpperBound(1) Then
                intb = 0
                txtStart.Text = "0"

            End If
        Catch ex As Exception
            intb = 0
            txtStart.Text = "0"

        End Try

        Try
            ' An empty or non-numeric stop, or one below 1 or past the last scan, becomes the last
            ' scan index of ImageArray.
            If txtStop.Text = "" Then txtStop.Text = ImageArray.GetUpperBound(1).ToString
            intA = CInt(txtStop.Text)
            If intA < 1 Or intA > ImageArray.GetUpperBound(1) Then
                intA = ImageArray.GetUpperBound(1)
                txtStop.Text = ImageArray.GetUpperBound(1).ToString
            End If
        Catch ex As Exception
            intA = ImageArray.GetUpperBound(1)
            txtStop.Text = ImageArray.GetUpperBound(1).ToString

        End Try

        ' User could RESET values using P1 becase DrawPlot() changes values of P1
        ' so we fix that here.

        If intb > intA Then
            ' A reversed range is swapped, with intScaleCounter as the temporary, and written back
            ' to the boxes. Example: start 5000 and stop 200 plot 200 to 5000.
            intScaleCounter = intb : intb = intA : intA = intScaleCounter
            txtStart.Text = intb.ToString
            txtStop.Text = intA.ToString
        End If
        DrawPlot(intb, intA)
        Exit Sub
    End Sub
#Region "Align_Convergence"

    '*********** Message 7 ******************
    ' ********  Note 1  *********************
    ' Purpose : To align a grouped list of trace files.
    ' Intended to operate on a group of files with a common singlehit on
    ' Reference.
    '******************************************************************************
    Private Sub miCpGText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCpGText.Click
        'For testing only.
        Align_Convergence(True, True)
    End Sub

    ''' <summary>
    ''' Row 0 of the result stands alone, and each odd row i is paired with row i + 1. It is row i +
    ''' 1 that gets written under each file name.
    ''' </summary>
    Private Sub Align_Convergence(ByVal blnBlast As Boolean, ByVal bCpG As Boolean)
        Dim bFound As Boolean
        Dim AlignTrace As String
        Dim strConsensus As String
        Dim strResult() As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        Try
            ' Any failure from MultiAlign, or an empty result, ends the method without output.
            strResult = MultiAlign(blnBlast, bCpG)
            If strResult.Length = 0 Then Exit Sub

        Catch ex As Exception
            Exit Sub
        End Try

        Do
            ' Checks each column j: if any odd row has a space at j with letters still following
            ' it, a gap is opened at j in every row.
            For i = 1 To strResult.GetUpperBound(0) Step 2
                If strResult(i).Chars(j) = " "c And strResult(i).Trim <> "" AndAlso strResult(i).Substring(j).Trim <> "" Then bFound = True : Exit For
            Next

            If bFound Then

                For i = 1 To strResult.GetUpperBound(0) Step 2

                    ' Rows that already have a space at j get one appended instead, so every row
                    ' grows by one and lengths stay equal. Each odd row's partner i + 1 is shifted
                    ' the same way.
                    If strResult(i).Substring(j, 1) <> " " Then
                        strResult(i) = strResult(i).Insert(j, " ")
                        strResult(i + 1) = strResult(i + 1).Insert(j, " ")
                    Else
                        strResult(i) = strResult(i) & " "
                        strResult(i + 1) = strResult(i + 1) & " "
                    End If

                Next

                ' Row 0 is shifted the same way.
                If strResult(0).Substring(j, 1) <> " " Then
                    strResult(0) = strResult(0).Insert(j, " ")

                Else
                    strResult(0) = strResult(0) & " "

                End If
            End If
            bFound = False
            ' The end test re-reads strResult(1).Length on each pass, so columns added by inserted
            ' gaps are visited too.
            j = j + 1

        Loop Until j >= strResult(1).Length

        For j = 0 To strResult(1).Length - 1

            ' The consensus keeps a column's letter only where every row from 1 to the end,
            ' partners included, has the same character. Otherwise, or where row 1 has a gap, the
            ' column is a space.
            If Not CStr(strResult(1).Chars(j)) = " " Then
                AlignTrace = CStr(strResult(1).Chars(j))
                For i = 1 To strResult.GetUpperBound(0)
                    If CStr(strResult(i).Chars(j)) <> AlignTrace Then AlignTrace = " " : Exit For
                Next
                strConsensus = strConsensus & AlignTrace
            Else
                strConsensus = strConsensus & " "
            End If

        Next

        k = 1

        Dim strFile As String

        Try
            strFile = FileAccessClass.FileString(FileAccessClass.FileJob.SaveAs, "Save alignment to this file", "Aligned sequences (*.txt)|*.txt")
            ' A returned "Cancel" or an empty name writes nothing.
            If strFile = "Cancel" Or strFile = "" Then

                Exit Sub
            End If
            Dim objWriter As New System.IO.StreamWriter(strFile)
            ' Row 0 is written first under strFileNames(0), then each pair's second row under the
            ' next name.
            objWriter.WriteLine(strFileNames(0) & strResult(0).TrimEnd)

            For i = 1 To strResult.GetUpperBound(0) Step 2
                ' A blank partner row is skipped, but k still advances so later rows keep their
                ' own file names.
                If Not strResult(i + 1).Trim = "" Then objWriter.WriteLine(strFileNames(k) & strResult(i + 1).TrimEnd)
                k = k + 1

            Next

            objWriter.WriteLine("Consensus  " & strConsensus)

            objWriter.Close()

        Catch ex As Exception

            ' Errors from the dialog or the writer are reported in a message box.
            MsgBox("Could not read reference sequence." & vbCrLf & ex.Message, MsgBoxStyle.Information, "File error")

        End Try


    End Sub

#End Region
End Class

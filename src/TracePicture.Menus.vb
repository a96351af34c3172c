' Menu, button and mouse handlers for the trace window. They open a trace file chosen by its
' extension, page through the rendered bitmaps three at a time, save the called sequence as text,
' and print or preview. They also read a reference sequence from a text file and toggle drawing
' and calling options. Most actions first check that ImageArray's second dimension reaches index
' 100, so they do nothing on an empty or short trace. The paging routines share PicImage with the
' bitmap array b, both print routines clear the same paging counters in Finally, and OpenTXT's
' third form fills colPBase with points that Get_Sequence turns back into letters.
Option Strict Off
Imports System.IO
Partial Public Class TracePicture
    Inherits System.Windows.Forms.Form


    Public Sub OpenFile(ByVal strFile As String)
        ' A missing path only raises a message box and leaves the loaded trace, strDataFile and
        ' the start and stop boxes as they were.
        If Not System.IO.File.Exists(strFile) Then
            MsgBox("Could not find the file.", MsgBoxStyle.Information, "Error")
        Else
            ' The path is recorded and the start and stop boxes reset to "0" before any reader
            ' runs, so these are already cleared when a reader starts.
            strDataFile = strFile
            Get_X()
            bRef = False
            txtStart.Text = "0" 'start of the sequence
            txtStop.Text = "0"  'end of the sequence
            'Open the sequence file
            Dim strVersion As String
            ' The reader is chosen by the last three characters of the path, compared in lower
            ' case, so "trace.RSD" and "trace.rsd" take the same branch; a path with any other
            ' ending passes through every test and loads nothing further.
            If strFile.Substring(strFile.Length - 3, 3).ToLower = "rsd" Then
                ' This passes two arguments, so it resolves to another OpenFile overload, not back
                ' into this one-argument routine.
                OpenFile(strFile, False)
            ElseIf strFile.Substring(strFile.Length - 3, 3).ToLower = "ab1" Then
                If strVersion = "4" Then
                    ABIRawOpen(strFile, False)
                Else
                    ABIOpen(strFile, False)
                End If

            ElseIf strFile.Substring(strFile.Length - 3, 3).ToLower = "scf" Then
                SCFOpen(strFile, False)
            ElseIf strFile.Substring(strFile.Length - 3, 3).ToLower = "esd" Then
                ESDOpen(strFile, False)
            ElseIf strFile.Substring(strFile.Length - 3, 3).ToLower = "abd" Then
                ' Both abd and ab1 paths can reach ABIOpen.
                ABIOpen(strFile, False)
            End If
        End If
    End Sub

    Private Sub miSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSave.Click
        ' Saving is refused until ImageArray's second dimension reaches index 100.
        If ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        SaveSeq()
    End Sub

    Private Sub miClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miClose.Click
        Me.Close()
    End Sub

    Private Sub miRedraw_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miRedraw.Click
        If ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        DrawPlot()
    End Sub

    ''' <summary>
    ''' Despite its name, this runs on MouseUp for all three picture boxes. A right click offers to
    ''' save that box's bitmap, and any other button pages the strip.
    ''' </summary>
    Private Sub Pic_MouseDown1(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles P1.MouseUp, P2.MouseUp, P3.MouseUp
        Dim pbImage As PictureBox = CType(sender, PictureBox)
        If ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        If e.Button = MouseButtons.Right Then
            Dim strFile As String = FileString(FileJob.SaveAs, "", "save image. (*.bmp)|*.bmp")
            ' FileString signals a cancelled dialog with either "Cancel" or an empty string, so
            ' both are treated as cancel.
            If strFile = "Cancel" Or strFile = "" Then
                Exit Sub
            End If
            'Saves the bitmap only contains last base calling if drawed
            pbImage.Image.Save(strFile, Imaging.ImageFormat.Bmp)
        Else
            ' Integer division splits the box at its midpoint: with a width of 301 the split is
            ' 150, so a release at X = 151 pages forward and one at X = 150 pages back.
            If e.X > (pbImage.Width \ 2) Then
                NextPic()
            Else
                LastPic()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the three-box strip one bitmap to the right, so P1, P2 and P3 always show b(PicImage),
    ''' b(PicImage + 1) and b(PicImage + 2).
    ''' </summary>
    Private Sub NextPic()
        Try
            If ImageArray.GetUpperBound(1) < 100 Then Exit Sub
            ' Paging stops once the last box already shows the final element of b. For example,
            ' with b's upper bound 9, PicImage stays at 7, where P3 shows b(9).
            If PicImage + 2 <> b.GetUpperBound(0) Then
                PicImage = PicImage + 1
                P1.Image = b(PicImage)
                P2.Image = b(PicImage + 1)
                P3.Image = b(PicImage + 2)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of NextPic: steps the strip one bitmap left and stops when P1 shows b(0).
    ''' </summary>
    Private Sub LastPic()
        Try
            If ImageArray.GetUpperBound(1) < 100 Then Exit Sub
            If PicImage <> 0 Then
                PicImage = PicImage - 1
                P1.Image = b(PicImage)
                P2.Image = b(PicImage + 1)
                P3.Image = b(PicImage + 2)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Writes the sequence returned by Get_Sequence to a chosen text file. The clipped or full form
    ''' is chosen by blnClip, and an existing file is overwritten because append is False.
    ''' </summary>
    Private Sub SaveSeq()
        If ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        Dim strFile As String = FileString(FileJob.SaveAs, "Save sequence to file", "txt file. (*.txt)|*.txt")
        If strFile = "Cancel" Or strFile = "" Then
            Exit Sub
        End If
        Try
            Dim mySW As New System.IO.StreamWriter(strFile, False)
            mySW.Write(Get_Sequence(blnClip))
            mySW.Close()
        Catch ex As System.Exception
            ' Open or write errors are reported in a message box rather than raised.
            MsgBox(ex.Message, MsgBoxStyle.Information, "Error saving data")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the sequence as a string. Without clip, it returns every base. With clip, it returns
    ''' only a trimmed, well-called core, or an empty string. Any exception during the build also
    ''' yields an empty string.
    ''' </summary>
    Private Function Get_Sequence(ByVal clip As Boolean) As String
        Dim str As String, k As String
        Dim bp As BasePair
        Dim i As Integer, p As Point
        Try
            If Not clip Then
                If Current_type <> Seq_Type.txt Then
                    For i = 0 To colPBase.Count - 1
                        ' Letters come from colProb by the string key of the position, while the
                        ' loop count comes from colPBase, so both collections must hold the same
                        ' number of keyed items.
                        bp = colProb.Item(i.ToString)
                        str = str & bp.BPLetter
                    Next
                Else
                    For i = 0 To colPBase.Count - 1
                        p = CType(colPBase.Item(i.ToString), Point)
                        ' Text-loaded bases store the ASCII code in Y, as OpenTXT does, so Chr
                        ' turns them back into letters.
                        str = str & Chr(p.Y)
                    Next
                End If
            Else
                Dim which As Integer, pos As Integer
                If Current_type <> Seq_Type.txt Then
                    For i = 0 To colPBase.Count - 1
                        bp = colProb.Item(i.ToString)
                        ' str gathers BPNLetter and k gathers BPLetter for each position. str only
                        ' locates the trimmed span, and k supplies the letters kept.
                        str = str & bp.BPNLetter
                        k = k & bp.BPLetter
                    Next
                    Dim cs(3) As Char
                    cs(0) = "A"c
                    cs(1) = "C"c
                    cs(2) = "G"c
                    cs(3) = "T"c
                    ' The span runs from the first to the last A, C, G or T in str. For example,
                    ' "NNACNGTNN" is cut to positions 2 through 6, "ACNGT", and the same cut is
                    ' applied to k.
                    pos = str.IndexOfAny(cs)
                    If pos <> -1 Then
                        str = str.Substring(pos)
                        k = k.Substring(pos)
                        pos = str.LastIndexOfAny(cs) + 1
                        str = str.Substring(0, pos)
                        k = k.Substring(0, pos)
                        str = k
                    Else
                        ' With no A, C, G or T anywhere in str, the clipped result is empty.
                        str = ""
                    End If
                    which = str.Replace("N", "").Length 'how many base was identified
                    ' The core is dropped unless at least 70 percent of it is a called base. For
                    ' example, a 10-letter core with 4 N needs 7 but has 6, so an empty string is
                    ' returned.
                    If which < str.Length * 0.7 Then
                        str = ""
                    End If
                Else
                    Dim last As New Point

                    ' CInt rounds halves to even, so with 8 points the start is 7 / 2 = 3.5, which
                    ' becomes 4, and with 6 points it is 2.5, which becomes 2.
                    which = CInt((colPBase.Count - 1) / 2) 'we start in the middle and work left, then right to find the first and last peaks
                    For i = which To 0 Step -1
                        p = CType(colPBase.Item(i.ToString), Point)
                        ' last starts at X = 0, so the first step can never exit. After that, a
                        ' gap of more than 25 X units between neighbours ends the left walk.
                        ' Points from OpenTXT sit 10 apart, so for them the gap test never ends
                        ' the walk.
                        If last.X - p.X > 25 Then 'we went over 4bases missing
                            Exit For 'seams we should have stopped
                        End If
                        last.X = p.X
                        str = Chr(p.Y) & str 're-add sequence to string by adding this new BP on the front
                    Next i

                    ' The huge starting X makes the first right-hand gap negative, so the walk
                    ' never stops on its first point, just as on the left side.
                    last.X = 100000000  'reset
                    For i = which + 1 To colPBase.Count - 1
                        p = CType(colPBase.Item(i.ToString), Point)
                        If p.X - last.X > 25 Then 'we went over 4bases missing
                            Exit For
                        End If
                        last.X = p.X
                        str = str & Chr(p.Y)
                    Next i
                End If
            End If

        Catch ex As System.Exception
            str = ""
            Return str
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Makes the None, Scan and Base items act as one radio group: every sibling under the same
    ''' parent is unchecked, then only the clicked one is checked.
    ''' </summary>
    Private Sub Mark_Type(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNone.Click, miScan.Click, miBase.Click
        Dim menu As MenuItem
        For Each menu In CType(sender, MenuItem).Parent.MenuItems
            menu.Checked = False
        Next
        CType(sender, MenuItem).Checked = True
    End Sub
    Private Sub miPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPrint.Click
        Try
            If ImageArray.GetUpperBound(1) < 100 Then Exit Sub
            ' bln is set only while printing, and the Finally block clears it again together with
            ' every paging counter, whether printing succeeded, failed or was cancelled.
            bln = True
            pd = New System.Drawing.Printing.PrintDocument
            'set the print document handler to look at routine pb_Print
            AddHandler pd.PrintPage, AddressOf pb_Print
            'define page margins (in hundredths of an inch)
            psObj.Margins = New System.Drawing.Printing.Margins(50, 50, 50, 50)
            ' psObj must already exist, or the Catch below reports the exception.
            pd.DefaultPageSettings = psObj
            PrintDialog.Document = pd
            If PrintDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                pd.Print()
            ElseIf System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then
                miPrint.Enabled = False
                miPrintP.Enabled = False
                miPageOri.Enabled = False
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Print error")
        Finally
            intStartp = 0
            intEndp = 0
            intScansPerPanelp = 0
            intPanelsPerPagep = 0
            sp = 0
            bpg = 0
            bln = False
            intPage = 0
        End Try
    End Sub
    ''' <summary>
    ''' Same setup as miPrint_Click, but the document goes to the print preview dialog, which is
    ''' shown maximised.
    ''' </summary>
    Private Sub miPrintP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPrintP.Click
        Try
            If ImageArray.GetUpperBound(1) < 100 Then Exit Sub
            bln = True
            pd = New System.Drawing.Printing.PrintDocument
            'set the print document handler to look at routine pb_Print
            AddHandler pd.PrintPage, AddressOf pb_Print
            'define page margins (in hundredths of an inch)
            psObj.Margins = New System.Drawing.Printing.Margins(50, 50, 50, 50)
            pd.DefaultPageSettings = psObj
            PrintDialog.Document = pd
            PrintPreviewDialog.Document = pd
            PrintPreviewDialog.WindowState = FormWindowState.Maximized
            Try
                PrintPreviewDialog.ShowDialog()
            Catch ex As System.Drawing.Printing.InvalidPrinterException
                MsgBox("Could not find an installed printer.", MsgBoxStyle.Information, "Print error")
                miPrint.Enabled = False
                miPrintP.Enabled = False
                miPageOri.Enabled = False
            End Try
        Catch ex As System.Exception
        Finally
            intStartp = 0
            intEndp = 0
            intScansPerPanelp = 0
            intPanelsPerPagep = 0
            sp = 0
            bpg = 0
            bln = False
            ' Unlike the print handler, the preview also releases the PrintDocument here.
            pd = Nothing
            intPage = 0
        End Try
    End Sub

    Private Sub btnRedraw_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRedraw.Click
        If ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        DrawPlot()
    End Sub

    Private Sub Orientation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miLandscape.Click, miPortrait.Click
        Dim menu As MenuItem
        ' The clicked item becomes the only checked orientation, and psObj.Landscape follows
        ' miLandscape, so the next print or preview uses it.
        For Each menu In CType(sender, MenuItem).Parent.MenuItems
            menu.Checked = False
        Next
        CType(sender, MenuItem).Checked = True
        psObj.Landscape = miLandscape.Checked
    End Sub

    Private Sub btnReRead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReRead.Click
        ' Passes the current ImageArray back through Read_data with False.
        Read_data(ImageArray, False)
    End Sub
    'this just returns the string from a txt file
    Private Function OpenTXT() As String
        Dim strFile As String = FileString(FileJob.Open, "Enter reference sequence.", "Text file (*.txt:*.seq)|*.txt;*.seq")
        Dim str As String, i As Integer
        If strFile = "Cancel" Or strFile = "" Then
            ' A cancelled dialog leaves the function without a value, so the caller receives
            ' Nothing rather than an empty string.
            Exit Function
        End If
        str = ""
        Dim c As Char, ch() As Char

        Try
            Dim sr As StreamReader = New StreamReader(strFile)

            str = sr.ReadLine()
            ' A first line starting with ">" is a header and is dropped entirely. Otherwise only
            ' its letters are kept, so digits, spaces and punctuation vanish.
            If str.IndexOf(">") = 0 Then
                str = ""
            Else
                ch = str.ToCharArray
                str = "" 'reset
                For Each c In ch
                    If Char.IsLetter(c) Then str = str & c
                Next
            End If
            ' The rest of the file is read one character at a time. Line breaks, digits and
            ' symbols are skipped, so a multi-line sequence is joined into one string.
            While sr.Peek() >= 0
                i = sr.Read
                If Char.IsLetter(Chr(i)) Then
                    str = str & Chr(i)
                End If
            End While
            sr.Close()

            Return str.ToUpper()
        Catch e As Exception
            ' Any read failure, including an empty file where ReadLine gives Nothing, is re-raised
            ' with only the original message.
            Throw New Exception(e.Message)
        End Try
    End Function
    Private Function OpenTXT(ByVal strFile As String) As String
        Dim str As String, i As Integer
        str = ""
        Dim c As Char, ch() As Char

        Try
            Dim sr As StreamReader = New StreamReader(strFile)

            str = sr.ReadLine()
            If str.IndexOf(">") = 0 Then
                str = ""
            Else
                ch = str.ToCharArray
                str = "" 'reset
                For Each c In ch
                    If Char.IsLetter(c) Then str = str & c
                Next
            End If
            While sr.Peek() >= 0
                i = sr.Read
                If Char.IsLetter(Chr(i)) Then
                    str = str & Chr(i)
                End If
            End While
            sr.Close()

            Return str.ToUpper()
        Catch e As Exception
            ' Same reading rules as the prompting form, but failures are re-raised as a bare
            ' Exception with no message.
            Throw New Exception()
        End Try
    End Function
    ''' <summary>
    ''' Reads the file with the same rules, but stores each letter in a new colPBase as a Point and
    ''' returns 1 on success or 0 on any failure.
    ''' </summary>
    Private Function OpenTXT(ByVal strFile As String, ByVal bTrue As Boolean) As Integer
        Dim p As Point
        colPBase = New Collection
        Dim str As String, i As Integer
        str = ""
        Dim c As Char, ch() As Char

        Try
            Dim sr As StreamReader = New StreamReader(strFile)

            str = sr.ReadLine()
            If str.IndexOf(">") = 0 Then
                str = ""
            Else
                ch = str.ToCharArray
                str = "" 'reset
                For Each c In ch
                    If Char.IsLetter(c) Then
                        p.Y = Asc(CStr(c).ToUpper) 'convert to acsc val
                        ' Points are spaced 10 X units apart and keyed by their position as a
                        ' string, "0", "1" and so on, which is how Get_Sequence looks them up.
                        p.X = colPBase.Count * 10
                        colPBase.Add((p), colPBase.Count.ToString)
                    End If
                Next
            End If
            While sr.Peek() >= 0
                i = sr.Read
                If Char.IsLetter(Chr(i)) Then
                    ' Lower-case ASCII letters are moved up by 32 to capitals. For example, "a"
                    ' (97) becomes "A" (65), while capitals (65 to 90) stay below the threshold
                    ' and are unchanged.
                    If i > 93 Then i = i - 32 'Pass to capital
                    p.Y = i 'convert to acsc val
                    p.X = colPBase.Count * 10
                    colPBase.Add((p), colPBase.Count.ToString)
                End If
            End While
            sr.Close()

            ' The type is set to txt only after the whole file is read, so a failed read returns 0
            ' without changing Current_type.
            Current_type = Seq_Type.txt
            Return 1
        Catch e As Exception
            Return 0
        End Try
    End Function

    Private Sub miStats_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miStats.Click
        Dim str As String
        ' Each standard deviation is rounded to a whole number by CInt before display, while the
        ' averages and counts are shown as stored.
        str = "A: average peak height = " & lngAveA.ToString & " (sd = " & CInt(sA).ToString & ") over " & iCountA.ToString & " bases,"
        str &= vbNewLine
        str &= "C: average peak height = " & lngAveC.ToString & " (sd = " & CInt(sC).ToString & ") over " & iCountC.ToString & " bases,"
        str &= vbNewLine
        str &= "G: average peak height = " & lngAveG.ToString & " (sd = " & CInt(sG).ToString & ") over " & iCountG.ToString & " bases,"
        str &= vbNewLine
        str &= "T: average peak height = " & lngAveT.ToString & " (sd = " & CInt(sT).ToString & ") over " & iCountT.ToString & " bases."
        str &= vbNewLine
        MsgBox(str, MsgBoxStyle.Information, "Peak data")
    End Sub

    Private Sub miVisualStats_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miVisualStats.Click
        ' The menu check and bDraw_Average are kept equal, with the menu state as the source.
        miVisualStats.Checked = Not miVisualStats.Checked
        bDraw_Average = miVisualStats.Checked
    End Sub

    Private Sub miBaseCalling_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBaseCalling.Click
        ' Here the flag is flipped first and the menu mirrors it, so the two stay in step only if
        ' bAutomatic is not changed elsewhere.
        bAutomatic = Not bAutomatic
        CType(sender, MenuItem).Checked = bAutomatic
    End Sub

    Private Sub miABIRaw_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miABIRaw.Click
        bRaw = Not bRaw
        miABIRaw.Checked = bRaw
    End Sub

    Private Sub mihighmethlyation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mihighmethlyation.Click
        ' Flips gWithCpG and shows its new state as the menu check.
        gWithCpG = Not gWithCpG
        mihighmethlyation.Checked = gWithCpG
    End Sub

End Class

' Shows a reference sequence in a scrollable window, lets the user pick a primer by clicking, and
' reports its melting temperature, self-annealing and near matches elsewhere in the sequence. The
' constructor stores both sequences in upper case. Load sizes the scroll bar from the panel width,
' and DrawImage renders three bitmaps: a Tm curve with CG bands, the letters with mismatch marks,
' and position numbers. A click sets intStart, and NewPrimer retitles the form and redraws. Save
' and Test read the same intStart, txtLength and chRev state, and each column is 9 pixels wide
' throughout.
Imports System.IO
Partial Public Class CpG_Primer
    ''' <summary>
    ''' strRef supplies the letters and primers; strOriginal is compared with it index by index for
    ''' CG bands and mismatches, so both must be at least as long as the visible window reaches.
    ''' </summary>
    Private strRef, strOriginal As String
    Private btmTm, btmSeq, btmNum As System.Drawing.Bitmap
    ''' <summary>
    ''' Zero-based index in strRef of the chosen primer's first base.
    ''' </summary>
    Private intStart As Integer
    Private chrRef() As Char
    ''' <summary>
    ''' Count of 9-pixel columns that fit in pDraw, recomputed on load and resize.
    ''' </summary>
    Private intWidthCount As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        gbP1.Left = 0
        GroupBox1.Left = 0
        GroupBox2.Left = 0

    End Sub
    Public Sub New(ByVal RefSequence As String, ByVal OriginalSequence As String)
        ' Chains to the designer constructor so the controls exist before the sequences are
        ' stored.
        Me.New()
        strOriginal = OriginalSequence.ToUpper
        strRef = RefSequence.ToUpper
        chrRef = strRef.ToCharArray
    End Sub

    ''' <summary>
    ''' Any exception, such as a non-numeric length or a window past the sequence end, is swallowed,
    ''' leaving the previous images and button states in place.
    ''' </summary>
    Private Sub DrawImage()
        Try
            'Clear images
            btmTm = Nothing
            btmSeq = Nothing
            btmNum = Nothing

            'Create new.
            btmTm = New System.Drawing.Bitmap(pDraw.Width, pDraw.Height, Imaging.PixelFormat.Format32bppArgb)
            btmSeq = New System.Drawing.Bitmap(pDraw.Width, pSeq.Height, Imaging.PixelFormat.Format32bppArgb)
            btmNum = New System.Drawing.Bitmap(pDraw.Width, pNum.Height, Imaging.PixelFormat.Format32bppArgb)

            Dim i, j, k, l, Tm, intLength As Integer
            ' Implicit String to Integer conversion; a non-numeric entry throws into the empty
            ' Catch.
            intLength = txtLength.Text
            Dim f As Font = New Font("Arial", 8)
            Dim bl, br, rd As SolidBrush
            bl = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
            rd = New System.Drawing.SolidBrush(System.Drawing.Color.Red)
            Dim rct As New Rectangle(0, 0, 18, pDraw.Height)
            Dim rctS As New Rectangle(0, 0, 9, pSeq.Height)
            Dim p As Pen = New Pen(Color.Black, 1)
            Dim pBlack As Pen
            pBlack = New Pen(Color.Black, 3)
            Dim pRed As Pen = New Pen(Color.Red, 1)

            Dim g, h, i1 As Graphics
            g = System.Drawing.Graphics.FromImage(btmSeq)
            i1 = System.Drawing.Graphics.FromImage(btmNum)

            h = System.Drawing.Graphics.FromImage(btmTm)
            ' The scroll bar is 1-based, so the first visible column shows strRef index hs.Value -
            ' 1.
            i = hs.Value - 1
            For j = 0 To intWidthCount - 1
                ' Letters inside the primer span [intStart, intStart + length - 1] are drawn red,
                ' the rest black.
                If i < intStart Or i > intStart + intLength - 1 Then br = bl Else br = rd
                ' Labels every twentieth index with its 1-based position, e.g. index 40 is
                ' labelled 41.
                If i / 20 = (i \ 20) Then i1.DrawString((i + 1).ToString, f, bl, (k * 9), 1)
                'Draw CpG
                If strOriginal.Substring(i, 2).ToUpper = "CG" Then
                    rct.X = (k * 9)
                    h.FillRectangle(Brushes.Gray, rct)
                End If
                'Mark mutations.
                If Not strOriginal.Chars(i) = chrRef(i) Then
                    rctS.X = (k * 9)
                    g.FillRectangle(Brushes.Aqua, rctS)
                End If
                g.DrawString(chrRef(i), f, br, (k * 9), 0)
                ' A thick black line on the Tm plot marks the primer's start column.
                If i = intStart Then
                    h.DrawLine(pBlack, (k * 9), 0, (k * 9), btmTm.Height)
                End If
                k += 1
                i += 1
            Next
            pSeq.Image = Nothing
            pSeq.Image = btmSeq

            pNum.Image = Nothing
            pNum.Image = btmNum

            ' The Tm axis maps a value t to y = 1.6*height - t*height/50; for height 100, 30 sits
            ' at the bottom edge and 80 at the top.
            Dim intHeight As Single = btmTm.Height / 50
            j = btmTm.Height * 1.6
            For i = 10 To 100 Step 10
                h.DrawLine(p, 0, j - CInt(intHeight * i), btmTm.Width, j - CInt(intHeight * i))
                h.DrawString(i.ToString, f, bl, 5, j - CInt(intHeight * i) + 2)
            Next

            ' Curve point i is the Tm of the primer starting at strRef index hs.Value + i, plotted
            ' one column to the right at k*9 + 9.
            Dim pt(0 To intWidthCount - 1) As Point
            k = 0 : l = hs.Value
            For i = 0 To intWidthCount - 1
                ' Near the end, where no full-length primer fits, the point repeats the previous
                ' one so the line runs flat.
                If l + intLength <= chrRef.GetUpperBound(0) Then
                    ' Me is required because the local variable Tm hides the function. Tm returns
                    ' tenths, hence the division by 10.
                    Tm = CInt(Me.Tm(strRef.Substring(l, intLength)) / 10)
                    pt(i).Y = j - CInt(intHeight * Tm)
                    pt(i).X = (k * 9) + 9
                Else
                    pt(i).Y = pt(i - 1).Y : pt(i).X = pt(i - 1).X
                End If

                k += 1 : l += 1
            Next
            h.DrawLines(pRed, pt)
            ' Releases the Graphics objects, font, brushes and pens; the bitmaps stay alive
            ' because the picture boxes display them.
            For Each obj As IDisposable In New IDisposable() {g, h, i1, f, bl, rd, p, pBlack, pRed} : obj.Dispose() : Next
            pDraw.Image = Nothing : pDraw.Image = btmTm
            chRev.Enabled = True
            btnSave.Enabled = True
            btnChange.Enabled = True
            btnTest.Enabled = True
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns ten times a whole-degree estimate from the G/C content of upper-case letters only. A
    ''' 20-mer with 10 G or C gives (410 - 500)/20 + 60.8 = 56.3, rounded to 56, returned as 560.
    ''' </summary>
    Private Function Tm(ByVal StrPrimer As String) As Integer
        Dim intLength As Integer = StrPrimer.Length
        Dim i As Integer
        Dim intSingle As Single
        Dim intFit As Single
        'GN
        For i = 1 To intLength
            ' S, G and C count fully, and R, Y, M, H, N and X count as half; K, W, B and D count
            ' as A or T do.
            If (Mid(StrPrimer, i, 1)) = "S" Or (Mid(StrPrimer, i, 1)) = "G" Or (Mid(StrPrimer, i, 1)) = "C" Then
                intSingle += 1
            ElseIf (Mid(StrPrimer, i, 1)) = "R" Or (Mid(StrPrimer, i, 1)) = "Y" Or (Mid(StrPrimer, i, 1)) = "M" Or (Mid(StrPrimer, i, 1)) = "H" Or (Mid(StrPrimer, i, 1)) = "N" Or (Mid(StrPrimer, i, 1)) = "X" Then
                intSingle += 0.5
            End If
        Next i
        ' An empty string divides by zero here, and CInt then throws on the infinite result.
        intFit = CInt((41 * intSingle - 500) / intLength + 60.8)
        Return intFit * 10
    End Function
    Private Sub hs_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hs.ValueChanged
        DrawImage()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pDraw.Left = 0
        pSeq.Left = 0
        pDraw.AllowDrop = True
        intWidthCount = pDraw.Width / 9
        With hs
            .Enabled = True
            ' With width 900 there are 100 columns, so a 500-base sequence gives a maximum of 400.
            .Maximum = strRef.Length - intWidthCount
            .Minimum = 1
        End With
        DrawImage()
    End Sub

    Private Sub p_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseUp, pSeq.MouseUp, pNum.MouseUp
        ' Nothing compares equal to "" in VB, so this also covers a form built without sequences.
        If strRef = "" Then Exit Sub
        Dim i As Integer
        ' Converts the pixel to a column with rounding, e.g. X = 50 gives 41/9 ≈ 4.56, so 5. With
        ' hs.Value 1, intStart becomes 6.
        i = CInt((e.X - 9) / 9)
        intStart = i + hs.Value
        NewPrimer()
    End Sub

    Private Sub NewPrimer()
        Dim strPrimer As String
        Dim intTm As Single
        Try
            ' Fails for a non-numeric length or a span past the end, which the Catch reports in
            ' the title without redrawing.
            strPrimer = strRef.Substring(intStart, txtLength.Text)
            ' The Tm is taken from the forward strand before any reversal.
            intTm = Tm(strPrimer) / 10
            If chRev.Checked Then strPrimer = DNARev(strPrimer)
            Me.Text = "Bisulpite primer design: Tm = " & intTm.ToString & " for " & strPrimer
        Catch ex As Exception
            Me.Text = "Bisulpite primer design: Primer could not be designed."
            Exit Sub
        End Try
        DrawImage()
    End Sub
    Private Sub txtLength_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLength.TextChanged
        Try
            Dim i As Integer
            ' Assigning the text to an Integer tests it. An empty or non-numeric entry resets to
            ' "20", which raises this event once more and passes.
            i = txtLength.Text
        Catch ex As Exception
            txtLength.Text = "20"
        End Try
    End Sub
    Private Sub ReDraw_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChange.Click
        NewPrimer()
    End Sub
    ''' <summary>
    ''' Reverse-complements IUPAC letters. Lower-casing first means each replacement yields upper
    ''' case that later lower-case replacements cannot touch, e.g. "aac" becomes "TTG", then "GTT".
    ''' Unlisted characters stay lower case.
    ''' </summary>
    Public Function DNARev(ByVal NewString As String) As String
        Dim NewSeq As String = ""
        Dim i As Integer = 0
        NewString = NewString.ToLower
        NewString = NewString.Replace("a", "T")
        NewString = NewString.Replace("c", "G")
        NewString = NewString.Replace("g", "C")
        NewString = NewString.Replace("t", "A")
        NewString = NewString.Replace("s", "S")
        NewString = NewString.Replace("b", "V")
        NewString = NewString.Replace("w", "W")
        NewString = NewString.Replace("d", "H")
        NewString = NewString.Replace("h", "D")
        NewString = NewString.Replace("a", "T")
        NewString = NewString.Replace("k", "M")
        NewString = NewString.Replace("m", "K")
        NewString = NewString.Replace("r", "Y")
        NewString = NewString.Replace("v", "B")
        NewString = NewString.Replace("y", "R")
        NewString = NewString.Replace("n", "N")
        NewString = NewString.Replace("x", "N")
        For i = NewString.Length - 1 To 0 Step -1
            NewSeq += NewString.Substring(i, 1)
        Next i
        Return NewSeq

    End Function

    Private Sub chRev_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRev.CheckedChanged
        NewPrimer()
    End Sub

    Private Sub Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim strInfo, strTxtFilename As String
        Dim sw As StreamWriter
        Dim intTm As Single
        Dim strTmp As String
        ' As in NewPrimer, a primer that would run past the end of the sequence is not saved.
        If intStart + CInt(txtLength.Text) > strRef.Length Then Exit Sub

        'Ask for Text file name.
        strTxtFilename = FileAccessClass.FileStringAppend(FileAccessClass.FileJob.SaveAs, "Append primer to text file.", "Append to text file (*.txt)|*.txt")
        If strTxtFilename = "Cancel" Or strTxtFilename = "" Then Exit Sub
        'Add *.txt if missing...
        If strTxtFilename.Substring(strTxtFilename.Length - 4).ToLower <> ".txt" Then strTxtFilename &= ".txt"

        strTmp = strRef.Substring(intStart, txtLength.Text)
        intTm = Tm(strTmp) / 10
        If chRev.Checked = False Then
            strInfo = txtName.Text & vbTab & "Starting at: " & intStart.ToString & vbTab & "Primer length: " & txtLength.Text & vbTab & "Forward direction" & vbTab & "Tm: " & intTm.ToString & vbTab & strTmp.ToUpper
        Else
            strInfo = txtName.Text & vbTab & "Starting at: " & intStart.ToString & vbTab & "Primer length: " & txtLength.Text & vbTab & "Reverse direction" & vbTab & "Tm: " & intTm.ToString & vbTab & DNARev(strTmp).ToUpper
        End If
        ' Opens in append mode, creating the file if absent, so each save adds one tab-separated
        ' line.
        sw = New StreamWriter(strTxtFilename, True)
        sw.WriteLine(strInfo)
        sw.Close()
        txtName.Text = "Name?"
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If strRef = "" Then Exit Sub
        intWidthCount = pDraw.Width / 9
        With hs
            ' Returns the view to the first column before the column count and range change.
            .Value = 1
            .Enabled = True
            .Maximum = strRef.Length - intWidthCount
            .Minimum = 1
        End With
        DrawImage()
    End Sub

    Private Sub btnTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Dim strPrimer As String = "", strSeq As String
        Try
            strPrimer = strRef.Substring(intStart, txtLength.Text)
            If chRev.Checked Then strPrimer = DNARev(strPrimer)
        Catch ex As Exception

        End Try
        If strPrimer = "" Then Exit Sub
        Dim intStop As Integer
        Try
            ' intStop is always 0 here, so the whole reference is searched.
            intStop = 0
        Catch ex As Exception
            Exit Sub
        End Try
        If intStop = 0 Then strSeq = strRef Else strSeq = strRef.Substring(intStart, intStop)
        'Find self hybridisation products.
        Dim strTmp As String
        strTmp = HairPin(strPrimer)
        'Find miss priming.
        Dim i, j As Integer, intArray() As Integer, strTmp1 As String = "", strTmp2 As String = ""
        ' Forward hits come before reverse hits, which are negated, and the array's final slot is
        ' unused, so the loop stops one short of the upper bound.
        intArray = Compare(strPrimer, strSeq)
        Dim flagArrayEnd As Boolean = False
        For i = 0 To intArray.GetUpperBound(0) - 1
            ' Once the first negative entry is seen, every later entry is treated as an anti-sense
            ' hit.
            If intArray(i) < 0 And Not flagArrayEnd Then flagArrayEnd = True
            If Not flagArrayEnd Then
                strSeq = strRef.Substring(intArray(i), strPrimer.Length)
                strTmp1 &= "Homology at position: " & (intArray(i) + 1).ToString & "  on the sense strand." & vbCrLf
                For j = 0 To strPrimer.Length - 1
                    ' A bar marks each position where the primer and the matched stretch agree.
                    If strSeq.Substring(j, 1) = strPrimer.Substring(j, 1) Then strTmp2 &= "|" Else strTmp2 &= " "
                Next
                strTmp1 &= strPrimer & vbCrLf & strTmp2 & vbCrLf & strSeq & vbCrLf & vbCrLf
                strTmp2 = ""
            Else
                ' Shows the reverse complement of the hit so it lines up with the primer letter by
                ' letter.
                strSeq = DNARev(strRef.Substring(-intArray(i), strPrimer.Length))
                strTmp1 &= "Homology at position: " & (-intArray(i) + 1).ToString & " on the anti-sense strand." & vbCrLf
                For j = 0 To strPrimer.Length - 1
                    If strSeq.Substring(j, 1) = strPrimer.Substring(j, 1) Then strTmp2 &= "|" Else strTmp2 &= " "
                Next
                strTmp1 &= strPrimer & vbCrLf & strTmp2 & vbCrLf & strSeq & vbCrLf & vbCrLf
                strTmp2 = ""
            End If

        Next
        Dim strInfo As String = ""
        strInfo &= "Self-anealing:" & vbCrLf & vbCrLf & strTmp & vbCrLf & "Miss priming:" & vbCrLf & strTmp1
        Dim NewF As New Answer(strInfo)
        NewF.ShowDialog()
    End Sub

    ''' <summary>
    ''' Scores every primer-length window of Seq against the primer, then against its reverse
    ''' complement, keeping windows where more than 0.666 of letters agree; a 20-mer needs 14. Each
    ''' hit grows the array and fills its previous last slot: hits 5 and -12 give {5, -12, 0}.
    ''' </summary>
    Private Function Compare(ByVal Primer As String, ByVal Seq As String) As Integer()
        Dim intLength As Integer = Primer.Length
        Dim i, j, k As Integer
        Dim intArray(0) As Integer
        Dim strTmp1, strTmp2 As String
        'Scan forward
        For i = 0 To Seq.Length - intLength
            strTmp2 = Seq.Substring(i, intLength)
            For j = 0 To intLength - 1
                If strTmp2.Substring(j, 1) = Primer.Substring(j, 1) Then k += 1
            Next
            If k / intLength > 0.666 Then
                ReDim Preserve intArray(intArray.Length)
                intArray(intArray.GetUpperBound(0) - 1) = i
            End If
            k = 0
        Next
        'Scan backward
        strTmp1 = DNARev(Primer)
        For i = 0 To Seq.Length - intLength
            strTmp2 = Seq.Substring(i, intLength)
            For j = 0 To intLength - 1
                If strTmp2.Substring(j, 1) = strTmp1.Substring(j, 1) Then k += 1
            Next
            If k / intLength > 0.666 Then
                ReDim Preserve intArray(intArray.Length)
                intArray(intArray.GetUpperBound(0) - 1) = -i
            End If
            k = 0
        Next
        Return intArray
    End Function

    ''' <summary>
    ''' Slides the reverse complement of the primer across the primer, one offset at a time from the
    ''' largest down to none, and keeps alignments with more than four matching positions. Each kept
    ''' alignment shows the primer, a bar line, then the shifted reversed primer whose bases pair
    ''' with the barred ones.
    ''' </summary>
    Private Function HairPin(ByVal Primer As String) As String
        Dim strTmp1 As String = "", i, j As Integer, strSeq, strSeq1 As String, strTmp2, strTmp3 As String, strTmp4 As String = ""
        'Reverse
        For i = Primer.Length - 1 To 0 Step -1
            strTmp1 &= Primer.Substring(i, 1)
        Next
        For i = Primer.Length - 1 To 0 Step -1
            'Let the sequence slide down.
            strTmp2 = Space(i) & strTmp1
            ' Shifting by i spaces lines the reverse complement's first base up with primer
            ' position i.
            strTmp3 = Space(i) & DNARev(Primer)
            'Primer.
            strSeq1 = Primer & Space(i)
            'Compare sequences.
            strSeq = ""
            For j = 0 To Primer.Length - 1
                If strTmp3.Substring(j, 1) = strSeq1.Substring(j, 1) Then strSeq &= "|" Else strSeq &= " "
            Next
            'Save hairpin
            If strSeq.Replace(" ", "").Length > 4 Then strTmp4 &= strSeq1 & vbCrLf & strSeq & vbCrLf & strTmp2 & vbCrLf & vbCrLf
        Next
        Return strTmp4
    End Function


End Class

' Menu handlers and drawing and peak helpers for CpG work on the trace form. miCpGWeb_Click reads
' a reference text and collects every CG position. It then hands those positions, with the sorted
' files of a chosen folder, to CG_Hunt_web, which writes into a CpG_Results subfolder.
' miAlignScore_Click sets IMinScore, and DesignPrimer converts a reference for CpG_Primer.
' DrawPlot renders a stretch of the four-row ImageArray with letters from colPBase and colRef,
' while the other functions take maxima, means and spreads. DrawPlot and the Maxium_Intensity
' overloads read form state, so ImageArray, colPBase, colRef and intGap must be loaded before they
' run.
Imports System.Drawing.Imaging

Partial Public Class TracePicture

    Inherits System.Windows.Forms.Form

    Public Delegate Sub CpGNameEventHandler(ByVal Name As String, ByVal Count As Integer)
    Public Delegate Sub CpGResultEventHandler(ByVal Ref_Sequence As String, ByVal CpG_collection As Collection, ByVal Alignment_Col As Collection)

    Enum Seq_Type
        txt
        scf
        ab1
        rsd
        arg
    End Enum


    Private Sub miCpGWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
         Handles miCpGWeb.Click

        'setting reference file Ddialog Bo
        Dim oDialog As New CpGFiles
        oDialog.Text = "CpG web page production"
        oDialog.ShowDialog()
        'if cancel pushed then return
        If oDialog.DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        Dim FolderLoc As String
        ' sReference is a file path; OpenTXT turns it into the sequence text searched below.
        Dim RefTextFile As String = oDialog.sReference
        Dim RefSeq As String = OpenTXT(RefTextFile)

        ' Each hit is written into the last slot and the array then grows by one, so the final
        ' slot ends as -1. For example, "ACGTCG" gives {1, 4, -1}, and ToUpper makes lower-case cg
        ' count too.
        Dim CG(0) As Integer
        Dim INum As Integer = -1
        Do
            INum = RefSeq.ToUpper.IndexOf("CG", INum + 1)
            If INum <> -1 Then
                CG(CG.GetUpperBound(0)) = INum
                ReDim Preserve CG(CG.Length)
            Else
                CG(CG.GetUpperBound(0)) = -1
            End If
        Loop Until INum = -1

        ' With no hits, the only slot holds the -1 marker.
        If CG(0) = -1 Then
            MsgBox("No CG dinucleotide was found in the reference sequence." & vbCrLf & _
            "This should the orginal DNA sequence.", MsgBoxStyle.Information, "CG not found")
            Exit Sub
        End If

        FolderLoc = oDialog.sDirectory
        oDialog = Nothing
        ' Any exception in here, such as a missing folder, ends as a message box rather than
        ' propagating.
        Try
            Dim FileList As String() = IO.Directory.GetFiles(FolderLoc)
            ' An empty folder only shows this message; sorting and CG_Hunt_web still run.
            If FileList.Length = 0 Then
                MsgBox("No files in this folder", MsgBoxStyle.Information, "Empty folder")
            End If
            Array.Sort(FileList)
            ' Errors creating the output folder are ignored, and an existing folder is no error
            ' for CreateDirectory.
            Try
                IO.Directory.CreateDirectory(IO.Path.Combine(FolderLoc, "CpG_Results"))
            Catch ex As Exception

            End Try

            CG_Hunt_web(CG, RefSeq, FileList, IO.Path.Combine(FolderLoc, "CpG_Results"), gWithCpG)
            MsgBox("The web page and image files are in the 'CpG Results' " & _
            " directory located in the data files directory.", _
                       MsgBoxStyle.Information, "File created")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Error")

        End Try


    End Sub

    'setting the alignment score
    Private Sub miAlignScore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
     Handles miAlignScore.Click

        Dim IScore As Integer = IMinScore
        ' The 50 and 10 arguments carry the range named in the prompt, and the current IMinScore
        ' is the default text.
        Dim oPromt As New Input_Form("Enter the minimum alignment score (10 to 50)", IScore.ToString, "Alignment score", 50, 10, Input_Form.Value_Type.tInteger)
        oPromt.ShowDialog()
        ' IMinScore only changes when the dialog closes with OK.
        If oPromt.DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        IScore = oPromt.ToInteger
        IMinScore = IScore
    End Sub

    Public Sub DesignPrimer(ByVal Ref_File As String, ByVal GtoA As Boolean)
        Dim strOpen As String = OpenTXT(Ref_File)
        ' pPath keeps the text before conversion, so CpG_Primer receives both the converted and
        ' the unconverted sequence.
        Dim pPath As String = strOpen
        ' An empty read ends here without opening the dialog.
        If strOpen = "" Then Exit Sub
        If GtoA Then
            strOpen = DNA_Manip.G_to_A(strOpen)

        Else
            strOpen = DNA_Manip.C_to_T(strOpen)
        End If
        Dim oPrimerChose As New CpG_Primer(strOpen, pPath)
        oPrimerChose.ShowDialog()
    End Sub


    ''' <summary>
    ''' Draws samples StartPoint to EndPoint of ImageArray at two pixels per sample and 200 pixels
    ''' high, with base calls at y 10 and reference letters from y 30. Letters whose trace column
    ''' equals CGPoint1 or CGPoint2 are drawn red. The caller owns the returned bitmap.
    ''' </summary>
    Private Function DrawPlot(ByVal StartPoint As Integer, ByVal EndPoint As Integer, ByVal CGPoint1 As Integer, ByVal CGPoint2 As Integer, ByVal Reverse As Boolean) As Bitmap

        Dim G_Pen As New Pen(Color.Red, 2)
        Dim A_Pen As New Pen(Color.Blue, 2)
        Dim T_Pen As New Pen(Color.Black, 2)
        Dim C_Pen As New Pen(Color.Green, 2)
        Dim G_Pen_d As New Pen(Color.Red, 1)
        Dim A_Pen_d As New Pen(Color.Blue, 1)
        Dim T_Pen_d As New Pen(Color.Black, 1)
        Dim C_Pen_d As New Pen(Color.Green, 1)
        G_Pen_d.DashStyle = Drawing2D.DashStyle.Dot
        A_Pen_d.DashStyle = Drawing2D.DashStyle.Dot
        T_Pen_d.DashStyle = Drawing2D.DashStyle.Dot
        C_Pen_d.DashStyle = Drawing2D.DashStyle.Dot


        Dim Start_Index As Integer
        Dim End_index As Integer

        ' Out-of-range bounds are clamped: a start outside the array becomes 0, and an end below 1
        ' or past the last column becomes the last column. If ImageArray is not loaded, the Catch
        ' exits and Nothing is returned.
        Try
            Start_Index = StartPoint
            If Start_Index < 0 Or Start_Index > ImageArray.GetUpperBound(1) Then
                Start_Index = 0
            End If
        Catch ex As Exception
            Exit Function
        End Try

        Try
            End_index = EndPoint
            If End_index < 1 Or End_index > ImageArray.GetUpperBound(1) Then
                End_index = ImageArray.GetUpperBound(1)
            End If
        Catch ex As Exception
            Exit Function
        End Try

        ' Reversed bounds are swapped so that the loops run left to right.
        If Start_Index > End_index Then
            Dim temp As Integer = Start_Index
            Start_Index = End_index
            End_index = temp
        End If


        Dim vFont As New Font("Arial", 8)
        Dim vBrush As New SolidBrush(Color.Black)
        Dim vBrushRed As New SolidBrush(Color.Red)
        Dim vBackground As New SolidBrush(Color.White)

        Dim bIndex As Integer = 0 'base call index
        Dim index As Integer
        Dim c As Integer
        Dim IArrayWidth As Integer = End_index - Start_Index

        'find the highly point
        Dim high_point As Integer = 0
        ' The tallest value in any of the four rows over the range sets the vertical scale.
        For c = 0 To 3
            For index = Start_Index To End_index
                If high_point < ImageArray(c, index) Then
                    high_point = ImageArray(c, index)
                End If
            Next
        Next
        Dim Boarder As Rectangle
        Dim bmp As New Bitmap(IArrayWidth * 2, 200, PixelFormat.Format32bppRgb)
        Boarder.X = 0
        Boarder.Y = 0
        Boarder.Width = IArrayWidth * 2
        Boarder.Height = 200

        ' ratio maps that peak to the bitmap height, and high_point becomes the baseline, so y =
        ' 200 - value * ratio. With a peak of 1000 the ratio is 0.2, and a value of 500 lands at y
        ' 100.
        Dim ratio As Single = CSng(bmp.Height / high_point)
        high_point = bmp.Height

        Dim g_index As Integer = Start_Index 'reference array index
        Dim q_index As Integer = 0 'quality array index
        Dim old_high1 As Integer = 0 'old high point
        Dim PointB As Point
        Dim PointR As Point
        Dim rPoint As Integer 'reference collection index

        Dim pDefault As Point
        If g_index >= 0 Then

            ' Skips to the first base call at or after the start column. Keys run "0", "1" and so
            ' on, and each Point holds the trace column in X and a character code in Y.
            For bIndex = 0 To colPBase.Count - 1
                PointB = colPBase.Item(bIndex.ToString)
                If PointB.X >= g_index Then Exit For
            Next

        End If

        If g_index >= 0 Then

            ' Same search, run over the reference letters.
            For rPoint = 0 To colRef.Count - 1
                PointR = colRef.Item(rPoint.ToString)
                If PointR.X >= g_index Then Exit For
            Next

        End If

        q_index = 0
        Dim GrfxObj As Graphics = Graphics.FromImage(bmp)
        GrfxObj.FillRectangle(vBackground, Boarder)

        ' Each sample draws one two-pixel segment per row toward the next sample: row 0 red, row 1
        ' black, row 2 blue, row 3 green.
        For index = 0 To IArrayWidth
            GrfxObj.DrawLine(G_Pen, q_index, high_point - CInt(ImageArray(0, g_index) * ratio), q_index + 2, high_point - CInt(ImageArray(0, g_index + 1) * ratio))
            GrfxObj.DrawLine(T_Pen, q_index, high_point - CInt(ImageArray(1, g_index) * ratio), q_index + 2, high_point - CInt(ImageArray(1, g_index + 1) * ratio))
            GrfxObj.DrawLine(A_Pen, q_index, high_point - CInt(ImageArray(2, g_index) * ratio), q_index + 2, high_point - CInt(ImageArray(2, g_index + 1) * ratio))
            GrfxObj.DrawLine(C_Pen, q_index, high_point - CInt(ImageArray(3, g_index) * ratio), q_index + 2, high_point - CInt(ImageArray(3, g_index + 1) * ratio))
            Try

                ' When the next reference letter sits on this column, every following letter that
                ' shares the column is stacked 10 pixels lower than the one before, starting at y
                ' 30. A Y of 0 draws nothing.
                If rPoint < colRef.Count And rPoint > -1 Then
                    If PointR.X = g_index Then
                        Dim ArrayX As Integer = 0
                        Do
                            If rPoint <= colRef.Count - 1 Then
                                Dim Pc As Point = colRef.Item(rPoint.ToString)
                                If Pc.X = CGPoint1 Or Pc.X = CGPoint2 Then
                                    If Pc.Y <> 0 Then
                                        GrfxObj.DrawString(Chr(Pc.Y), vFont, vBrushRed, q_index, 30 + ArrayX)
                                    End If
                                Else
                                    If Pc.Y <> 0 Then
                                        GrfxObj.DrawString(Chr(Pc.Y), vFont, vBrush, q_index, 30 + ArrayX)
                                    End If
                                End If
                            End If
                            rPoint += 1
                            ' Past the last key there is no next letter, and the rPoint <
                            ' colRef.Count test then stops further reference letters.
                            If rPoint > colRef.Count - 1 Then Exit Do
                            PointR = colRef.Item(rPoint.ToString)
                            ArrayX += 10
                        Loop Until PointR.X > g_index
                    End If
                End If

                ' A base call on this column is drawn at y 10 and the next call is fetched. Once
                ' the last key has been used, PointB stays on the last call.
                If PointB.X = g_index Then
                    If PointB.X = CGPoint1 Or PointB.X = CGPoint2 Then
                        If PointB.Y <> 0 Then
                            GrfxObj.DrawString(Chr(PointB.Y), vFont, vBrushRed, q_index, 10)
                        End If
                    Else
                        If PointB.Y <> 0 Then
                            GrfxObj.DrawString(Chr(PointB.Y), vFont, vBrush, q_index, 10)
                        End If
                    End If
                    bIndex += 1
                    'basecall collection
                    If bIndex < colPBase.Count Then
                        PointB = colPBase.Item(bIndex.ToString)
                    End If
                End If
            Catch ex As Exception

            End Try
            g_index += 1
            q_index += 2
            ' Stops before g_index + 1 reaches the last ten columns or passes End_index, which
            ' keeps ImageArray(..., g_index + 1) in range. As a result, the final ten columns of
            ' the array are never drawn.
            If g_index + 1 > ImageArray.GetUpperBound(1) - 10 Or g_index + 1 > End_index Then Exit For
        Next
        'put a red line
        GrfxObj.DrawLine(Pens.Red, 0, high_point - ratio * Y, bmp.Width, high_point - ratio * Y)
        ' Disposes every drawing object except bmp, which is returned to the caller.
        For Each obj As IDisposable In New IDisposable() {GrfxObj, G_Pen, A_Pen, T_Pen, C_Pen, G_Pen_d, A_Pen_d, T_Pen_d, C_Pen_d, vFont, vBrush, vBrushRed, vBackground} : obj.Dispose() : Next
        Return bmp
    End Function

    ''' <summary>
    ''' For rows 0 to 19, returns the mean in column 0 and the population standard deviation in
    ''' column 1 of the non-zero values in columns 0 to upper bound minus 2. For example, values 4,
    ''' 0, 8 give j = 2, a mean of 6 and a deviation of sqrt((4 + 4) / 2) = 2. iSD needs at least 20
    ''' rows.
    ''' </summary>
    Private Function Peak_Stats(ByVal iSD(,) As Integer) As Single(,)
        'chec mean and standard deviation for base
        Dim i, j As Integer
        Dim FPeaks(19, 1) As Single
        For i = 0 To 19
            ' j starts as the number of columns scanned and loses one for each zero, so zeros are
            ' left out of both averages.
            j = iSD.GetUpperBound(1) - 1
            Dim ArrayAvarage As Single = 0
            Dim vSingle As Single = 0
            Dim index As Integer
            For index = 0 To iSD.GetUpperBound(1) - 2
                If iSD(i, index) = 0 Then j = j - 1
                ArrayAvarage = ArrayAvarage + iSD(i, index)
            Next
            ArrayAvarage = ArrayAvarage / j
            For index = 0 To iSD.GetUpperBound(1) - 2
                If iSD(i, index) <> 0 Then vSingle = vSingle + CSng((iSD(i, index) - ArrayAvarage) ^ 2)
            Next
            vSingle = vSingle / j
            vSingle = CSng(Math.Sqrt(vSingle))
            FPeaks(i, 0) = ArrayAvarage
            FPeaks(i, 1) = vSingle
        Next
        Return FPeaks

    End Function


    ''' <summary>
    ''' Returns the largest value in row Array_index within PlusMinus columns either side of
    ''' Array_point, starting from 0. For example, point 100 with PlusMinus 3 scans columns 97 to
    ''' 103. A window that leaves the array hits the Catch, which returns the maximum found so far.
    ''' </summary>
    Private Function Maxium_Intensity(ByVal Array_index As Integer, ByVal Array_point As Integer, ByVal PlusMinus As Integer) As Integer
        'set the base
        Dim J, MaxArray As Integer
        Try
            For J = Array_point - PlusMinus To Array_point + PlusMinus
                If ImageArray(Array_index, J) > MaxArray Then
                    MaxArray = ImageArray(Array_index, J)
                End If
            Next
            Return MaxArray
        Catch ex As Exception
            Return MaxArray
        End Try
    End Function

    ''' <summary>
    ''' Scans a window a quarter of intGap either side of Array_point, shifted right by 2, skipping
    ''' column 0 and the last column. For example, intGap 12 at point 100 scans columns 99 to 105.
    ''' </summary>
    Private Function Maxium_Intensity(ByVal Array_index As Integer, ByVal Array_point As Integer) As Integer
        'set the base
        Dim J, MaxArray As Integer

        Dim Col_Distance As Integer


        Try

            For J = Array_point - intGap \ (2 * 2) + 2 To Array_point + intGap \ (2 * 2) + 2
                If J > 0 And J < ImageArray.GetUpperBound(1) Then
                    If ImageArray(Array_index, J) > MaxArray Then
                        MaxArray = ImageArray(Array_index, J)
                    End If
                End If
            Next

            Col_Distance = 10000000

            ' If that maximum equals the value half a gap away (column 94 or 106 in the example),
            ' the adjacent pair J, J + 1 from 99 to 104 with the smallest difference is chosen
            ' instead, and its larger value is returned. Ties keep the first pair.
            If MaxArray = ImageArray(Array_index, Array_point - intGap \ 2) Or _
               MaxArray = ImageArray(Array_index, Array_point + intGap \ 2) Then
                'was a twin peak 
                For J = Array_point - CInt(intGap \ (2 * 2)) + 2 To Array_point + CInt(intGap \ (2 * 2)) + 1
                    If Math.Abs(ImageArray(Array_index, J) - ImageArray(Array_index, J + 1)) < Col_Distance Then
                        Col_Distance = Math.Abs(ImageArray(Array_index, J) - ImageArray(Array_index, J + 1))
                        If ImageArray(Array_index, J) > ImageArray(Array_index, J + 1) Then
                            MaxArray = ImageArray(Array_index, J)
                        Else
                            MaxArray = ImageArray(Array_index, J + 1)
                        End If

                    End If
                Next
                Return MaxArray

            End If

            Return MaxArray

        Catch ex As Exception
            Return MaxArray
        End Try
    End Function

    ''' <summary>
    ''' Scales row 1 entries 0 to 21 of the last slice so that entry 4 becomes 1000; for example,
    ''' with entry 4 at 250, a value of 50 becomes 200. highPoints is read before the loop, so
    ''' rewriting entry 4 midway leaves the scale unchanged. The array is changed in place and also
    ''' returned.
    ''' </summary>
    Private Function Adjust(ByVal PeakArray(,,) As Integer) As Integer(,,)
        Dim highPoints As Single
        Dim index As Integer
        Dim base As Integer = PeakArray.GetUpperBound(2)
        highPoints = PeakArray(1, 4, base)
        For index = 0 To 21
            PeakArray(1, index, base) = CInt(PeakArray(1, index, base) * 1000 / highPoints)
        Next
        Return PeakArray
    End Function

    ''' <summary>
    ''' Adds three slices after the last one: bIndex + 1 holds each row-1 entry's mean over the
    ''' original slices, bIndex + 2 its mean absolute deviation and bIndex + 3 its maximum. ReDim
    ''' Preserve builds a new array, so callers must use the returned one, and the first two bounds
    ''' must already be 1 and 21.
    ''' </summary>
    Private Function Normalise(ByVal PeakArray(,,) As Integer) As Integer(,,)
        Dim bIndex As Integer = PeakArray.GetUpperBound(2)
        Dim base As Integer = bIndex + 3
        Dim avarage As Integer = bIndex + 1
        Dim sd As Integer = bIndex + 2
        Dim index, iIndex As Integer
        Dim high_point, ri As Integer
        ReDim Preserve PeakArray(1, 21, bIndex + 3)

        For index = 0 To 21
            For iIndex = 0 To base - 3
                ri = ri + PeakArray(1, index, iIndex)
                If high_point < PeakArray(1, index, iIndex) Then high_point = PeakArray(1, index, iIndex)
            Next
            ' After the For loop, iIndex is one past bIndex, which is the number of original
            ' slices, so this gives the mean. For example, values 2, 4, 6 give a mean of 4 and a
            ' maximum of 6.
            ri = CInt(ri / iIndex)
            'real point 
            PeakArray(1, index, avarage) = ri
            'high point 
            PeakArray(1, index, base) = high_point
            ri = 0
            high_point = 0
        Next

        For index = 0 To 21
            For iIndex = 0 To base - 3
                ri = ri + Math.Abs(PeakArray(1, index, iIndex) - PeakArray(1, index, avarage))
            Next
            ' Averages the absolute distances from that mean: values 2, 4, 6 give 4 / 3, which
            ' CInt rounds to 1.
            ri = CInt(ri / iIndex)
            PeakArray(1, index, sd) = ri
            ri = 0

        Next
        Return PeakArray
    End Function

End Class

' Holds a query and a reference sequence, either as plain text or with a four-channel sequencing
' trace, and reports the query's C and G content. In trace mode, CreateView finds a 22-character
' reference window around a CpG site among the reference trace's called bases. It takes the trace
' positions of the site's two bases and passes a span of about 240 trace points around them to
' DrawPlot. DrawPlot draws the channel curves, both sets of called letters (CpG bases in red) and
' a cutoff line into a bitmap, which CreateView shows in an SNPImage dialog. Before CreateView
' runs, the trace constructor must set ImageArray, colRef and colPBase, or the DataArray property
' and the collections must be set.
Option Strict Off
Option Explicit On 

Public Class Alignment
    Dim sQuery As String
    Dim sRef As String
    Dim sCpGs(,) As String
    ''' <summary>
    ''' The first index is the channel (0 to 3, drawn red, black, blue, green) and the second is the
    ''' trace position.
    ''' </summary>
    Dim ImageArray(,) As Integer
    ''' <summary>
    ''' This signal level is drawn as a horizontal red line, using the same vertical scale as the
    ''' curves.
    ''' </summary>
    Dim iCutOFF As Integer
    Public Enum Sequence_Type
        text = 0
        Trace = 1
    End Enum
    Dim stType As Sequence_Type
    ''' <summary>
    ''' Items are keyed "0", "1", ... and hold Points whose X is a trace position and whose Y is the
    ''' character code of the called base; a Nothing item is read as (0,0).
    ''' </summary>
    Dim colRef As Collection
    Dim colPBase As Collection
    Dim bReverse As Boolean

    ''' <summary>
    ''' Leaves every field unset, so Type stays text and the trace methods have nothing to read.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal Query_sequence As String, ByVal Ref_sequence As String, ByVal CpGs(,) As String, ByVal Reverse As Boolean)
        stType = Sequence_Type.text
        sQuery = Query_sequence
        sRef = Ref_sequence
        sCpGs = CpGs
        bReverse = Reverse
    End Sub
    ''' <summary>
    ''' Sets up trace mode; DataArray feeds the curves, and the two collections place the reference
    ''' and query letters.
    ''' </summary>
    Public Sub New(ByVal DataArray(,) As Integer, ByVal Query_sequence As String, ByVal Ref_sequence As String, ByVal ref_Coll As Collection, ByVal Query_Col As Collection, ByVal CpGs(,) As String, ByVal Reverse As Boolean, ByVal CutOff As Integer)
        ImageArray = DataArray
        sQuery = Query_sequence
        sRef = Ref_sequence
        colRef = ref_Coll
        colPBase = Query_Col
        stType = Sequence_Type.Trace
        sCpGs = CpGs
        bReverse = Reverse
        iCutOFF = CutOff
    End Sub
    ReadOnly Property Percent_C() As Single
        Get
            Try
                ' Counts C case-insensitively as a percentage with one decimal: "ACGCc" has 3 of
                ' 5, giving 60.0. A Nothing query throws and returns 0.
                Return Math.Round((sQuery.Length - sQuery.ToUpper.Replace("C", "").Length) * 100 / sQuery.Length, 1)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    ReadOnly Property Percent_G() As Single
        Get
            Try
                ' Same count as Percent_C, but for G.
                Return Math.Round((sQuery.Length - sQuery.ToUpper.Replace("G", "").Length) * 100 / sQuery.Length, 1)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Property Reverse() As Boolean
        Get
            Return bReverse
        End Get
        Set(ByVal Value As Boolean)
            bReverse = Value
        End Set
    End Property
    Property DataArray() As Integer(,)
        Get
            Return ImageArray
        End Get
        Set(ByVal Value As Integer(,))
            ImageArray = Value
        End Set
    End Property
    Property Type() As Sequence_Type
        Get
            Return stType
        End Get
        Set(ByVal Value As Sequence_Type)
            stType = Value
        End Set
    End Property
    Property Query() As String
        Get
            Return sQuery
        End Get
        Set(ByVal Value As String)
            sQuery = Value
        End Set
    End Property
    Property Ref() As String
        Get
            Return sRef
        End Get
        Set(ByVal Value As String)
            sRef = Value
        End Set
    End Property
    Private Function DrawPlot(ByVal StartPoint As Integer, ByVal EndPoint As Integer, ByVal CGPoint1 As Integer, ByVal CGPoint2 As Integer) As Bitmap
        'Draws the A, C, G, and T plots on the pic
        Dim p As New Pen(Color.Red, 2)
        Dim p4 As New Pen(Color.Blue, 2)
        Dim p3 As New Pen(Color.Black, 2)
        Dim p2 As New Pen(Color.Green, 2)

        Dim p5 As New Pen(Color.Red, 1)
        Dim p8 As New Pen(Color.Blue, 1)
        Dim p7 As New Pen(Color.Black, 1)
        Dim p6 As New Pen(Color.Green, 1)

        p5.DashStyle = Drawing.Drawing2D.DashStyle.Dot
        p8.DashStyle = Drawing.Drawing2D.DashStyle.Dot
        p7.DashStyle = Drawing.Drawing2D.DashStyle.Dot
        p6.DashStyle = Drawing.Drawing2D.DashStyle.Dot

        Dim iCount As Integer
        Dim iTemp As Integer
        Dim i As Integer
        Dim iCurrPos As Integer
        Dim iNextPos As Integer
        Dim j As Integer
        Dim iMax As Integer

        Try
            iCurrPos = StartPoint
            ' An out-of-range start falls back to the first trace position.
            If iCurrPos < 0 Or iCurrPos > ImageArray.GetUpperBound(1) Then iCurrPos = 0
        Catch ex As Exception
            GoTo fh
        End Try

        ' In reverse orientation the span reaches 10 more points past the end.
        If bReverse Then EndPoint += 10

        Try
            iNextPos = EndPoint
            ' An end below 1 or past the array goes to the last position; if ImageArray cannot be
            ' read, the function returns Nothing.
            If iNextPos < 1 Or iNextPos > ImageArray.GetUpperBound(1) Then iNextPos = ImageArray.GetUpperBound(1)
        Catch ex As Exception
            GoTo fh
        End Try

        ' Swapping keeps the range ascending whichever order the caller used.
        If iCurrPos > iNextPos Then
            i = iCurrPos
            iCurrPos = iNextPos
            iNextPos = i
        End If

        Dim f As New Font("Arial", 8)
        Dim ForeBlack As New SolidBrush(Color.Black)

        Dim ForeRed As New SolidBrush(Color.Red)

        Dim colorw As New SolidBrush(Color.White)
        Dim bitDraw As Drawing.Bitmap

        Dim pe As Point
        Dim pr As Point
        Dim pc As Point
        Dim rcDest As Rectangle
        Dim graph As Drawing.Graphics
        Dim ipy As Integer
        Dim iTempCount As Integer
        Dim iPCount As Integer
        Dim iRCount As Integer
        Dim sngRatio As Single
        Dim ppPos As New Point

        iCount = 0
        iTempCount = iNextPos - iCurrPos
        ' The largest value of any channel within the range sets the vertical scale.
        For iTemp = 0 To 3
            For i = iCurrPos To iNextPos
                If iMax < ImageArray(iTemp, i) Then iMax = ImageArray(iTemp, i)
            Next
        Next
        ' Each trace point takes 2 pixels of width, and the image is 200 pixels high.
        bitDraw = New Bitmap(iTempCount * 2, 200, Drawing.Imaging.PixelFormat.Format32bppRgb)
        rcDest.X = 0
        rcDest.Y = 0
        rcDest.Width = iTempCount * 2
        rcDest.Height = 200
        ' Scales the curves so the tallest peak reaches y=45. For example, a maximum of 1550 gives
        ' a ratio of 0.1, so that peak rises 155 px above the bottom edge.
        sngRatio = CSng((bitDraw.Height - 45) / iMax)
        ' From here on, iMax holds the baseline y (the bitmap height), not the peak value.
        iMax = bitDraw.Height
        iTemp = iCurrPos
        iTempCount = 0
        j = 0
        ' Moves pr forward to the first query base at or after the start position, leaving iPCount
        ' on that entry for the drawing loop.
        If iTemp > 0 Then
            For iPCount = 0 To colPBase.Count - 1
                Dim oTemp As Object = colPBase.Item(iPCount.ToString)
                If oTemp Is Nothing Then
                    pr = ppPos
                Else
                    pr = oTemp
                End If
                If pr.X >= iTemp Then Exit For
            Next
        End If
        ' Does the same for the reference collection, leaving pe and iRCount at the first
        ' reference base in range.
        If iTemp > 0 Then
            For iRCount = 0 To colRef.Count - 1
                Dim oRTemp As Object = colRef.Item(iRCount.ToString)
                If oRTemp Is Nothing Then
                    pe = ppPos
                Else
                    pe = oRTemp
                End If
                If pe.X >= iTemp Then Exit For
            Next
        End If
        j = 0
        graph = System.Drawing.Graphics.FromImage(bitDraw)
        graph.FillRectangle(colorw, rcDest)
        ' Draws one column per trace point; j is the x pixel and iTemp the trace position.
        For i = 0 To iNextPos - iCurrPos
            ' Each segment joins position iTemp to iTemp+1 across 2 pixels, inverted so larger
            ' signals sit higher.
            graph.DrawLine(p, j, iMax - CInt(ImageArray(0, iTemp) * sngRatio), j + 2, iMax - CInt(ImageArray(0, iTemp + 1) * sngRatio))
            graph.DrawLine(p3, j, iMax - CInt(ImageArray(1, iTemp) * sngRatio), j + 2, iMax - CInt(ImageArray(1, iTemp + 1) * sngRatio))
            graph.DrawLine(p4, j, iMax - CInt(ImageArray(2, iTemp) * sngRatio), j + 2, iMax - CInt(ImageArray(2, iTemp + 1) * sngRatio))
            graph.DrawLine(p2, j, iMax - CInt(ImageArray(3, iTemp) * sngRatio), j + 2, iMax - CInt(ImageArray(3, iTemp + 1) * sngRatio))

            ' Any error while placing letters is ignored, so the curves are still drawn in full.
            Try
                ' Several reference bases can share one trace position; they are stacked 10 px
                ' apart, starting at y=30.
                If iRCount + 1 < colRef.Count Then 'REf Trace called colRef
                    If pe.X = iTemp Then
                        ipy = 0
                        Do
                            If iRCount <= colRef.Count - 1 Then
                                Dim oRTemp As Object = colRef.Item(iRCount.ToString)
                                If oRTemp Is Nothing Then
                                    pc = ppPos
                                Else
                                    pc = oRTemp
                                End If
                                ' Bases at either CpG position are drawn red.
                                If pc.X = CGPoint1 Or pc.X = CGPoint2 Then
                                    If pc.Y <> 0 Then graph.DrawString(Chr(pc.Y), f, ForeRed, j, 30 + ipy)
                                Else
                                    If pc.Y <> 0 Then graph.DrawString(Chr(pc.Y), f, ForeBlack, j, 30 + ipy)
                                End If
                            End If
                            iRCount = iRCount + 1
                            If iRCount > colRef.Count - 1 Then Exit Do
                            Dim oNextTemp As Object = colRef.Item(iRCount.ToString)
                            If oNextTemp Is Nothing Then
                                pe = ppPos
                            Else
                                pe = oNextTemp
                            End If
                            ipy += 10
                        Loop While pe.X <= iTemp
                    End If
                End If
                ' The query letter goes at y=10, and then pr moves to the next query base.
                If pr.X = iTemp Then
                    If pr.X = CGPoint1 Or pr.X = CGPoint2 Then
                        If pr.Y <> 0 Then graph.DrawString(Chr(pr.Y), f, ForeRed, j, 10)
                    Else
                        If pr.Y <> 0 Then graph.DrawString(Chr(pr.Y), f, ForeBlack, j, 10)
                    End If
                    iPCount = iPCount + 1
                    If iPCount < colPBase.Count Then
                        Dim oTemp As Object = colPBase.Item(iPCount.ToString)
                        If oTemp Is Nothing Then
                            pr = ppPos
                        Else
                            pr = oTemp
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
            iTemp += 1
            j += 2
            ' The loop stops 10 points short of the array end, because each segment also reads
            ' position iTemp+1.
            If iTemp + 1 > ImageArray.GetUpperBound(1) - 10 Or iTemp + 1 > iNextPos Then Exit For
        Next
        ' The cutoff line uses the same scale as the curves.
        graph.DrawLine(Pens.Red, 0, iMax - (sngRatio * iCutOFF), bitDraw.Width, iMax - (sngRatio * iCutOFF))
        ' The bitmap is not disposed here; it is returned to the caller.
        For Each obj As IDisposable In New IDisposable() {graph, p, p2, p3, p4, p5, p6, p7, p8, f, ForeBlack, ForeRed, colorw} : obj.Dispose() : Next

        Return bitDraw
fh:
        Return Nothing
    End Function

    ''' <summary>
    ''' iCG is a position in sRef; the window runs from 10 characters before it to 10 after the
    ''' following character, 22 in all. Spaces in sRef are gaps and are removed before searching.
    ''' </summary>
    Sub CreateView(ByVal iCG As Integer)

        Dim i As Integer
        Dim jIndex(colRef.Count - 1) As Integer
        Dim j As Integer
        Dim o As Integer
        Dim p As Integer
        Dim OldPoint As Point
        Dim sTemp As String = ""
        Dim sSearchString As String
        Dim b As Bitmap
        Dim SnpImg As SNPImage
        Try
            ' Builds the called-base string in sTemp, with jIndex holding each base's trace
            ' position at the same index.
            For i = 0 To colRef.Count - 1
                Dim oTemp As Object = colRef.Item(i.ToString)
                If oTemp Is Nothing Then
                    OldPoint = Nothing
                Else
                    OldPoint = oTemp
                End If
                sTemp = sTemp & Chr(OldPoint.Y)
                jIndex(i) = OldPoint.X
            Next
            ' Substring throws when iCG lies within 10 characters of either end of sRef; the catch
            ' then shows the message.
            sSearchString = sRef.Substring(iCG - 10, 22).ToUpper
            If bReverse Then
                sSearchString = DNA_Manip.Reverse_Comp(sSearchString.Replace(" ", ""))
                ' In the reverse-complemented window the 10 characters after the pair come first,
                ' so their gap count sets the offset p.
                p = 10 - sRef.Substring(iCG + 2, 10).Replace(" ", "").Length
                j = sTemp.ToUpper.IndexOf(sSearchString.ToUpper) - p
            Else
                sSearchString = sSearchString.Replace(" ", "")
                ' p is the number of gaps before the pair. For example, with 3 spaces and the
                ' window found at 50, p=3 and j=47, so the pair is at j+10=57 and j+11=58.
                p = 10 - sRef.Substring(iCG - 10, 10).Replace(" ", "").Length
                j = sTemp.ToUpper.IndexOf(sSearchString.ToUpper) - p
            End If
            ' j + p is where the window was found. A window that is not among the called bases has no
            ' place in the trace; the message box reports it.
            If j + p < 0 Then Throw New Exception("The sequence was not found in the trace file.")

            ' The view spans 120 trace points on each side of the second CpG base.
            o = jIndex(j + 11) + 120
            p = jIndex(j + 11) - 120
            Dim iPoint1 As Integer = jIndex(j + 10)
            Dim iPoint2 As Integer = jIndex(j + 11)
            ' Clamps the view to the first and last called-base positions.
            If o > jIndex(jIndex.GetUpperBound(0)) Then o = jIndex(jIndex.GetUpperBound(0))
            If p < jIndex(0) Then p = jIndex(0)
            ' A span of 99 or fewer trace points is not drawn.
            If o - p > 99 Then
                b = DrawPlot(p, o, iPoint1, iPoint2)
                SnpImg = New SNPImage
                With SnpImg
                    .Height = b.Height + 80
                    .picSnp.Height = b.Height
                    .Width = b.Width
                    .picSnp.Image = b
                    .Text = "5' sequence"
                    If bReverse Then .Text &= " (Reverse orientation)"
                    ' The dialog is modal and is disposed once it closes.
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            ' Any failure, including an index past the called bases, ends with its message shown.
            MsgBox(ex.Message)
        End Try

    End Sub
End Class

Imports System.IO
Imports System.Drawing.Bitmap
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging




Partial Public Class CpG
    Inherits System.Windows.Forms.Form
#Region "Scaled images and SVG"

#Region "Scaled lollipop images"
    Private Sub Draw_Image_Scale_Lolli_Labels(ByVal strfile As String)
        ' Each "CG" replaced by "C" makes the string one shorter, so this is the CG count minus
        ' one. "ACGTCGA" has 7 letters and becomes "ACTCA" with 5, giving 1. With no CG it is -1.
        Dim intGap As Integer = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim i, j, k, m As Integer
        Dim intScale() As Integer = Me.Get_Scale_Array


        Try

            ' Index 0 is left as it is. Every other offset becomes five times its value plus 25
            ' per index, so a value of 12 at index 3 becomes 60 + 75 = 135. intScale must reach
            ' the upper bound of every row array, or the loops throw and nothing is saved.
            For i = 1 To intScale.GetUpperBound(0) : intScale(i) = (intScale(i) * 5) + (i * 25) : Next
            ' strLabels needs an entry for every row index up to colCpG.Count - 1, since row i
            ' uses label i.
            Dim strLabels() As String = GetLabels()


            '#################Find number of CpG sites to be displayed
            'i = shows number of CpG sites to be displayed

            'get total number of CpG cells to be displayed
            i = colCpG.Count - 1
            '#####################################################


            intWidth = 25
            intHeight = 100 '<==Height in pixels 

            ' The 25 is only a width factor for this sum, and 980 covers the 880 px label column
            ' plus a margin. Example: 7 letters and intGap 1 give 35 + 25 + 980 = 1040.
            btmWidth = ((strRef.Length) * 5) + (intGap * intWidth) + 980
            ' Item "0" of colCpG is the scale row, so only Count - 1 sample rows are drawn. The
            ' extra 400 px is the strip for the vertical scale numbers.
            btmHeight = (i * intHeight) + 400

            ' From here on, 100 is the cell width used for drawing, not the 25 used above.
            intWidth = 100


            'Bitmap image
            btm = New Bitmap(btmWidth, btmHeight, Imaging.PixelFormat.Format32bppRgb)
            Dim g As Graphics = Graphics.FromImage(btm)
            Dim grayBrush, blackBrush, greenBrush, pinkBrush, yellowBrush, whiteBrush As SolidBrush 'All possible methylation colours
            grayBrush = New SolidBrush(Color.Gray) : blackBrush = New SolidBrush(Color.Black) 'NS, NA, NT, E 'Unmeth
            whiteBrush = New SolidBrush(Color.White) 'TG And CA for CpwG dinucleotides only
            greenBrush = New SolidBrush(Color.PaleGreen) : pinkBrush = New SolidBrush(Color.Pink) 'TG And CA 'Hemi-meth
            yellowBrush = New SolidBrush(Color.Yellow) 'for N other than NS, NA, and NT
            Dim pen As New Pen(Color.Black, 10) 'for drawing the scale
            Dim f As New Font(FontFamily.GenericMonospace, 75) 'for writing the scale
            Dim fLabels As New Font(FontFamily.GenericMonospace, 75) 'For labels
            Dim sf As New StringFormat 'for writing the scale
            sf.FormatFlags = StringFormatFlags.DirectionVertical 'write vertically

            'Write a white background for the entire CpG site image
            Dim square As New Rectangle(880, 0, btm.Width - 880, btm.Height - 400)

            g.Clear(Color.White) : g.FillRectangle(whiteBrush, square)
            square.Width = intWidth : square.Height = intHeight

            'reset variables
            j = 0 : m = square.Width >> 2


            ' Collection keys are the strings "0", "1", ..., and row 0 of item "0" holds the scale
            ' text.
            Dim strArr(,) As String = DirectCast(colCpG(0.ToString), String(,))
            For k = 1 To strArr.GetUpperBound(1)
                square.X = (square.Width * (k - 1)) + 880

                'Draw scale
                If (k Mod 5) = 0 Then
                    ' Only every fifth site gets a number. The text starts 50 px left of the site
                    ' offset and 5 px into the bottom strip.
                    g.DrawString(strArr(0, k), f, Brushes.Black, intScale(k) + 830, btmHeight - 395, sf) 'Write scale number
                    ' x = offset + 25 + 880 lines the tick up with the centre of a 50 px circle.
                    g.DrawLine(pen, intScale(k) + m + 880, btmHeight - 400, intScale(k) + m + 880, btmHeight - 370) 'write lolli
                End If
            Next

            'Draws the cytosine_CpG Sites
            square.X = 0 'squares at start of row
            ' Circles are 50 x 50, half the 100 px cell. m = 25 is their horizontal centre, where
            ' the stems are drawn.
            Dim rect As New System.Drawing.Rectangle(0, 0, square.Width >> 1, square.Height >> 1)

            For i = 1 To colCpG.Count - 1 'Loop through Cellcollection
                'Draw cpG sites
                strArr = DirectCast(colCpG(i.ToString), String(,))
                'Resize square to suit new dimensions of image
                square.Y = square.Height * j : rect.Y = square.Y + 20


                'Write Labels
                g.DrawString(strLabels(i), f, System.Drawing.Brushes.Black, 4, square.Y)

                j += 1 'increment row variable for the resizing of the square's y top co-ordinate above
                For k = 1 To strArr.GetUpperBound(1) 'loop through CpG's
                    'Resize square to suit new dimensions of image
                    rect.X = intScale(k) + 880


                    ' Branch order decides the colour. CG is always black. When blnTwoColours is
                    ' False, CA and TG both go white, so the pink and green branches run only when
                    ' it is True. "~~" and "NN" in any case are gray, and every other value is
                    ' yellow. Cells must not be Nothing, because Or evaluates both sides and
                    ' ToUpper would throw.
                    If strArr(iEdit, k) = "CG" Then
                        'get black cpg
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height) 'Draw line for scale
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(blackBrush, rect)
                    ElseIf blnTwoColours = False And ((strArr(iEdit, k) = "CA") Or (strArr(iEdit, k) = "TG")) Then
                        'Get white cpg
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height) 'Draw line for scale
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(whiteBrush, rect)

                    ElseIf strArr(iEdit, k) = "CA" Then
                        'Get Pink cpg
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height)
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(pinkBrush, rect)
                    ElseIf strArr(iEdit, k) = "TG" Then
                        'get green cpg
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height)
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(greenBrush, rect)
                    ElseIf Not (strArr(iEdit, k) = "~~" Or strArr(iEdit, k).ToUpper = "NN") Then
                        'Get yellow site e.g. Obs = X
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height)
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(yellowBrush, rect)
                    Else
                        'Get gray cpg
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height)
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(grayBrush, rect)
                    End If
                Next
            Next
            pen.Width = 10


            square.Width = pCpG.Width : square.Height = pCpG.Height


            '###########Draw scale lines##################################################################################################
            g.DrawLine(pen, 880, 0, 880, btm.Height - 400)

            ' Lines are drawn at 0, 100, ... up to (Count - 1) x 100, and the last one is the top
            ' of the scale strip.
            For j = 0 To colCpG.Count - 1 Step 1 'draw scale lines
                g.DrawLine(pen, 0, intHeight * j, btm.Width, intHeight * j) 'tops of cells
            Next


            ' Reached only if every step above succeeded. Any exception goes to the Catch, which
            ' reports it, and no file is written.
            btm.Save(strfile)

        Catch ex As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Same drawing without the label column or the scale strip. Sites start at their scaled offset
    ''' with no 880 px shift, and the bitmap is exactly one 100 px row per sample.
    ''' </summary>
    Private Sub Draw_Image_Scale_Lolli(ByVal strfile As String)
        Dim intGap As Integer = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim i, j, k, m As Integer
        Dim intScale() As Integer = Me.Get_Scale_Array


        Try
            For i = 1 To intScale.GetUpperBound(0) : intScale(i) = (intScale(i) * 5) + (i * 25) : Next



            '#################Find number of CpG sites to be displayed
            'i = shows number of CpG sites to be displayed
            i = colCpG.Count - 1
            '#####################################################


            intWidth = 25
            intHeight = 100 '<==Height in pixels 

            btmWidth = ((strRef.Length) * 5) + (intGap * intWidth) + 100
            ' With only the scale item in colCpG this is 0, so the Bitmap constructor throws and
            ' no file is written.
            btmHeight = (i * intHeight)

            intWidth = 100


            'Bitmap image
            btm = New Bitmap(btmWidth, btmHeight, Imaging.PixelFormat.Format32bppRgb)
            Dim g As Graphics = Graphics.FromImage(btm)
            Dim grayBrush, blackBrush, greenBrush, pinkBrush, yellowBrush, whiteBrush As SolidBrush 'All possible methylation colours
            grayBrush = New SolidBrush(Color.Gray) : blackBrush = New SolidBrush(Color.Black) 'NS, NA, NT, E 'Unmeth
            whiteBrush = New SolidBrush(Color.White) 'TG And CA for CpwG dinucleotides only
            greenBrush = New SolidBrush(Color.PaleGreen) : pinkBrush = New SolidBrush(Color.Pink) 'TG And CA 'Hemi-meth
            yellowBrush = New SolidBrush(Color.Yellow) 'for N other than NS, NA, and NT
            Dim pen As New Pen(Color.Black, 10) 'for drawing the scale

            'Write a white background for the entire CpG site image
            Dim square As New Rectangle(0, 0, btm.Width, btm.Height)
            ' There is no Clear here, so this fill over the whole bitmap is the only background.
            g.FillRectangle(whiteBrush, square)
            square.Width = intWidth : square.Height = intHeight

            'reset variables
            j = 0 : Dim rect As New System.Drawing.Rectangle(0, 0, square.Width >> 1, square.Height >> 1)
            m = square.Width >> 2

            'Draws the cytosine_CpG Sites
            '***********************************************
            ' strArr = cells (string(i,k)) to be displayed
            Dim strArr(,) As String
            '***********************************************
            'Loop through Cellcollection
            For i = 1 To colCpG.Count - 1
                'Draw cpG sites
                strArr = DirectCast(colCpG(i.ToString), String(,))
                'Resize square to suit new dimensions of image
                square.Y = square.Height * j : rect.Y = square.Y + 20

                j += 1 'increment row variable for the resizing of the square's y top co-ordinate above
                For k = 1 To strArr.GetUpperBound(1) 'loop through CpG's

                    'Resize square to suit new dimensions of image
                    rect.X = intScale(k)


                    If strArr(iEdit, k) = "CG" Then
                        'get black cpg
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height) 'Draw line for scale
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(blackBrush, rect)
                    ElseIf blnTwoColours = False And ((strArr(iEdit, k) = "CA") Or (strArr(iEdit, k) = "TG")) Then
                        'Get white cpg
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height) 'Draw line for scale
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(whiteBrush, rect)

                    ElseIf strArr(iEdit, k) = "CA" Then
                        'Get Pink cpg
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height) 'Draw line for scale
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(pinkBrush, rect)
                    ElseIf strArr(iEdit, k) = "TG" Then
                        'get green cpg
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height) 'Draw line for scale
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(greenBrush, rect)
                    ElseIf Not (strArr(iEdit, k) = "~~" Or strArr(iEdit, k).ToUpper = "NN") Then
                        'Get yellow site e.g. Obs = X
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height) 'Draw line for scale
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(yellowBrush, rect)
                    Else
                        'Get gray cpg
                        g.DrawLine(pen, rect.X + m, square.Y + 30, rect.X + m, square.Y + square.Height) 'Draw line for scale
                        g.DrawEllipse(pen, rect)
                        g.FillEllipse(grayBrush, rect)
                    End If
                Next
            Next
            pen.Width = 10


            square.Width = pCpG.Width : square.Height = pCpG.Height


            '###########Draw scale lines##################################################################################################

            For j = 1 To colCpG.Count 'draw scale lines
                ' j runs from 1 to Count, so the lines mark row bottoms; the last one falls below
                ' the bitmap.
                g.DrawLine(pen, 0, intHeight * j, btm.Width, intHeight * j) 'tops of cells
            Next


            btm.Save(strfile)

        Catch ex As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' SVG grid with an 88 px label column, a 40 px strip below for the rotated site names, and one
    ''' 10 px square per site.
    ''' </summary>
    Private Sub SVG_Labels(ByVal strfile As String)
        Dim intGap As Integer = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim h, i, k As Integer
        Dim strWidth, strLine As String
        Dim strSVG As String = ""

        '#################Find number of CpG sites to be displayed
        'i = shows number of CpG sites to be displayed
        i = colCpG.Count - 1
        '#####################################################

        Try
            Dim strLabels() As String = GetLabels()

            intWidth = 10
            intHeight = 10

            ' One 10 px column per CG plus the 88 px label margin, so 2 CG sites give 10 + 10 + 88
            ' = 108.
            btmWidth = ((intGap * intWidth) + intWidth) + 88
            btmHeight = ((i * intHeight)) + 40

            Dim strHead As String = "<?xml version='1.0' standalone='yes' ?>" & vbCrLf & "<!DOCTYPE svg PUBLIC '-//W3C//DTD SVG 20010904//EN'" & vbCrLf & _
                                         "'http://www.w3.org/TR/2001/REC-SVG-20010904/DTD/svg10.dtd'>" & vbCrLf & _
                                         "<svg xmlns='http://www.w3.org/2000/svg' width='" & btmWidth.ToString & "px' height='" & _
                 btmHeight.ToString & "px'>" & _
                                        vbCrLf & "<g id='oAll'>" & vbCrLf

            Dim strGrpName As String = " </g>" & vbCrLf & "</svg>"

            ' btm is read here only so that it is not Nothing, because the size is replaced on the
            ' next line. If no bitmap was drawn earlier, this throws, the empty Catch runs and no
            ' SVG file is written.
            Dim square As New Rectangle(0, 0, btm.Width, btm.Height)
            square.Width = intWidth : square.Height = intHeight

            'reset variables
            i = 0 'sets row reset value var


            Dim strArr(,) As String
            'Loop through Cellcollection
            For h = 1 To colCpG.Count - 1
                strArr = DirectCast(colCpG(h.ToString), String(,))
                ' i is incremented before the label is written, so row h uses strLabels(h) while
                ' still placed at y = 10 x (h - 1).
                square.Y = square.Height * i : i += 1

                strSVG = strSVG & "<text x='5' y = '" & (square.Top + 10).ToString & "' font-size = '8' fill = 'black' font-family = 'monospace'>" & System.Security.SecurityElement.Escape(strLabels(i)) & "</text>" & _
                    vbCrLf

                For k = 1 To strArr.GetUpperBound(1)
                    square.X = (square.Width * (k - 1)) + 88

                    If strArr(iEdit, k) = "CG" Then
                        strWidth = "Black"
                    ElseIf blnTwoColours = False And ((strArr(iEdit, k) = "CA") Or (strArr(iEdit, k) = "TG")) Then
                        strWidth = "White"
                    ElseIf strArr(iEdit, k) = "CA" Then
                        strWidth = "Pink"
                    ElseIf strArr(iEdit, k) = "TG" Then
                        ' TG is light blue in the SVG but pale green in the bitmaps.
                        strWidth = "lightblue"
                    ElseIf Not (strArr(iEdit, k) = "~~" Or strArr(iEdit, k).ToUpper = "NN") Then
                        strWidth = "Yellow"
                    Else
                        strWidth = "Gray"
                    End If
                    ' The literal 10 for width and height must match intWidth and intHeight.
                    strLine = "<rect id='oRect' x='" & square.Left.ToString & "' y='" & _
                    square.Top.ToString & "' width='10' height='10' fill='" & strWidth & "' stroke='black' stroke-width='1' />"
                    strSVG = strSVG & strLine & vbCrLf
                Next
            Next

            'Loop through Cellcollection & scale background
            Dim strBackground(,) As String = DirectCast(colCpG(0.ToString), String(,)) 'has the labels on top
            For k = 1 To strBackground.GetUpperBound(1)
                square.X = (square.Width * (k - 1)) + 88

                ' rotate(90) about the text origin makes the text run downward, like
                ' DirectionVertical in the bitmap. Every site is named here, not every fifth.
                strSVG = strSVG & _
                    "<text transform='rotate(90," & square.Left.ToString & "," & square.Top + 20 & _
                    ")' x='" & square.Left.ToString & "' y = '" & (square.Top + 20).ToString & "' font-size = '8' fill = 'black' font-family = 'monospace' >" & _
                    strBackground(0, k) & "</text>" & vbCrLf

            Next


            'Open a strmwrtr that will create the CpG file and write the cpg sites to it
            Dim sw As New IO.StreamWriter(strfile, False)
            ' StreamWriter was opened with False, so an existing file is overwritten.
            sw.Write(strHead & strSVG & strGrpName)
            sw.Close()

        Catch ex As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Bare SVG grid with one 10 px square per site and row and no labels or margin. The size is
    ''' (CG count x 10) wide by (rows x 10) high.
    ''' </summary>
    Private Sub SVG(ByVal strfile As String)
        Dim intGap As Integer = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim h, i, k As Integer
        Dim strWidth, strLine As String
        Dim strSVG As String = ""

        '#################Find number of CpG sites to be displayed
        'i = shows number of CpG sites to be displayed
        i = colCpG.Count - 1
        '#####################################################

        Try


            intWidth = 10
            intHeight = 10

            ' intGap + 1 is the CG count, so each CG gets one 10 px column.
            btmWidth = (intGap * intWidth) + intWidth
            btmHeight = (i * intHeight)

            Dim strHead As String = "<?xml version='1.0' standalone='yes' ?>" & vbCrLf & "<!DOCTYPE svg PUBLIC '-//W3C//DTD SVG 20010904//EN'" & vbCrLf & _
                                         "'http://www.w3.org/TR/2001/REC-SVG-20010904/DTD/svg10.dtd'>" & vbCrLf & _
                                         "<svg xmlns='http://www.w3.org/2000/svg' width='" & btmWidth.ToString & "px' height='" & _
                 btmHeight.ToString & "px'>" & _
                                        vbCrLf & "<g id='oAll'>" & vbCrLf

            Dim strGrpName As String = " </g>" & vbCrLf & "</svg>"

            Dim square As New Rectangle(0, 0, btm.Width, btm.Height)
            square.Width = intWidth : square.Height = intHeight

            'reset variables
            i = 0 'sets row reset value var

            'Loop through Cellcollection
            Dim strArr(,) As String
            For h = 1 To colCpG.Count - 1
                strArr = DirectCast(colCpG(h.ToString), String(,))
                square.Y = square.Height * i : i += 1

                For k = 1 To strArr.GetUpperBound(1)
                    square.X = square.Width * (k - 1)


                    If strArr(iEdit, k) = "CG" Then
                        strWidth = "Black"
                    ElseIf blnTwoColours = False And ((strArr(iEdit, k) = "CA") Or (strArr(iEdit, k) = "TG")) Then
                        strWidth = "White"
                    ElseIf strArr(iEdit, k) = "CA" Then
                        strWidth = "Pink"
                    ElseIf strArr(iEdit, k) = "TG" Then
                        strWidth = "lightblue"
                    ElseIf Not (strArr(iEdit, k) = "~~" Or strArr(iEdit, k).ToUpper = "NN") Then
                        strWidth = "Yellow"
                    Else
                        strWidth = "Gray"
                    End If
                    strLine = "<rect id='oRect' x='" & square.Left.ToString & "' y='" & _
                    square.Top.ToString & "' width='10' height='10' fill='" & strWidth & "' stroke='black' stroke-width='1' />"
                    strSVG = strSVG & strLine & vbCrLf
                Next
            Next

            'Open a strmwrtr that will create the CpG file and write the cpg sites to it
            Dim sw As New IO.StreamWriter(strfile, False)
            sw.Write(strHead & strSVG & strGrpName)
            sw.Close()
        Catch ex As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try

    End Sub




#End Region


End Class

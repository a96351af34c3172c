' Writes CpG lollipop charts as SVG files, and drives PowerPoint to build a slide of coloured
' cells from the same data. Each method reads shared form state: the reference string strRef, the
' keyed collection colCpG, the row selector iEdit and the blnTwoColours flag. In colCpG, entry "0"
' holds position labels in row 0, and entries "1" onward each hold a 2D string array drawn as one
' row. The SVG writers build the whole document as one string and write it in a single call. PPT
' starts PowerPoint, picks a builder from a job number and the labels menu item, and quits
' PowerPoint afterwards unless it is visible. Layout sizes go into the shared fields btmWidth,
' btmHeight, intWidth and intHeight, which every method shown here overwrites.
Imports System.IO
Partial Public Class CpG
    Inherits System.Windows.Forms.Form

#Region "SVG Subs"
    ''' <summary>
    ''' Writes a lollipop SVG with a 196-pixel label column on the left and a band of rotated
    ''' position labels under the rows. Rows come from colCpG entries "1" to Count-1, each 20 pixels
    ''' tall. The text in row iEdit of each array picks the fill of one circle per position.
    ''' </summary>
    Private Sub SVGLolli_Scale_Labels(ByVal strfile As String)
        Dim i, j, k As Integer
        ' Replacing each "CG" with "C" shortens the string by one per non-overlapping match, so
        ' this is the match count minus one. For example, "ACGTCGA" has 7 characters and "ACTCA"
        ' has 5, giving 1.
        Dim intWidthCpG As Integer = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim intScale As Integer()
        intScale = Get_Scale_Array()
        Dim strLine, strLolli As String
        Dim strSVG As String = ""
        Dim col As Integer = colCpG.Count - 1
        Dim rect As Rectangle
        Dim strCpG As String(,)
        Dim sw As StreamWriter
        Dim strHead As String
        Dim strTail As String
        Dim strLabels As String()
        Try
            ' Index 0 is left unchanged; entry i gains i*5, so a value of 30 at index 3 becomes
            ' 45.
            For i = 1 To intScale.GetUpperBound(0) '5 Base pair gap between sequence breaks.
                intScale(i) = intScale(i) + (i * 5)
            Next
            col = colCpG.Count - 1
            strLabels = GetLabels()

            ' intWidth is 5 only while sizing the canvas, and is set to 20 below for the cell
            ' width. Example: a 7-character strRef with a computed 1 gives 7 + 5 + 216 = 228
            ' pixels wide, and three data rows give 3*20 + 80 = 140 pixels high, the extra 80
            ' holding the rotated labels.
            intWidth = 5
            intHeight = 20
            btmWidth = (strRef.Length * 1) + (intWidthCpG * intWidth) + 216
            btmHeight = (col * intHeight) + 80
            intWidth = 20
            ' The header embeds the computed pixel size and the tail closes the group and root
            ' element, so the body string must hold only complete elements.
            strHead = "<?xml version='1.0' standalone='yes' ?>" & vbNewLine & _
            "<!DOCTYPE svg PUBLIC '-//W3C//DTD SVG 20010904//EN'" & vbNewLine & _
            "'http://www.w3.org/TR/2001/REC-SVG-20010904/DTD/svg10.dtd'>" & vbNewLine & _
            "<svg xmlns='http://www.w3.org/2000/svg' width='" & btmWidth.ToString & "px' height='" & btmHeight.ToString & "px'>" & vbNewLine & _
            "<g id='oAll'>" & vbNewLine
            strTail = " </g>" & vbNewLine & "</svg>"
            ' btm must be set here, or the exception is reported below and no file is written.
            ' The size is replaced two lines down.
            rect = New Rectangle(0, 0, btm.Width, btm.Height)

            rect.Width = intWidth
            rect.Height = intHeight
            col = 0
            ' j is half the 20-pixel cell, which is 10, and centres each lollipop on its x
            ' position. It is also reused for the stem end, which lands at row top + 19.
            j = rect.Width \ 2
            For k = 1 To colCpG.Count - 1
                strCpG = colCpG(k.ToString)
                ' Rows stack from y = 0, and col is incremented after the top is set, so row k
                ' sits at 20*(k-1) and col equals k when the label is read. Example: k = 2 puts
                ' the row at 20, the label baseline at 35, the circle centre at 28 and the
                ' separator at 40.
                rect.Y = rect.Height * col
                col = col + 1

                ' Escape turns XML special characters in the label into entities so the label text
                ' cannot break the markup.
                strSVG = strSVG & "<text x='10' y = '" & (rect.Top + 15).ToString & "' font-size = '16' fill = 'black' font-family = 'monospace'>" & System.Security.SecurityElement.Escape(strLabels(col)) & "</text>" & vbNewLine

                For i = 1 To strCpG.GetUpperBound(1)
                    ' The 196 offset clears the label column; with a scaled value of 45, the stem
                    ' and circle are centred at x = 251.
                    rect.X = intScale(i) + 196
                    ' The separator under the row spans the whole canvas width and is emitted once
                    ' per position, so identical lines stack at the same y.
                    strLine = "<line  x1='0' y1='" & (rect.Top + intHeight).ToString & "' x2='" & btmWidth.ToString & "' y2='" & (rect.Top + intHeight).ToString & "' stroke='black' stroke-width='1' />"
                    strSVG = strSVG & strLine & vbNewLine
                    ' "CG" is black. With blnTwoColours False, both "CA" and "TG" are white;
                    ' otherwise "CA" is pink and "TG" light blue. "~~" and any case of "NN" are
                    ' gray, and every other value falls through to yellow.
                    If strCpG(iEdit, i) = "CG" Then
                        strLolli = "Black"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    ElseIf blnTwoColours = False And (strCpG(iEdit, i) = "CA" Or strCpG(iEdit, i) = "TG") Then
                        strLolli = "White"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    ElseIf strCpG(iEdit, i) = "CA" Then
                        strLolli = "Pink"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    ElseIf strCpG(iEdit, i) = "TG" Then
                        strLolli = "lightblue"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    ElseIf strCpG(iEdit, i) = "~~" Or strCpG(iEdit, i).ToUpper = "NN" Then
                        strLolli = "Gray"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    Else
                        strLolli = "Yellow"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    End If
                Next
            Next

            ' Entry "0" supplies the position labels in its row 0. After the row loop, rect.Top
            ' still holds the last row's top, so ticks start at that row's bottom line.
            strCpG = colCpG(0.ToString)
            For i = 1 To strCpG.GetUpperBound(1)
                ' IEEERemainder is 0 only for multiples of 5, so every fifth position gets a
                ' 10-pixel tick and a label. The label is rotated 90 degrees about its own start
                ' point, so it runs downward into the 80-pixel band.
                If Math.IEEERemainder(i, 5) = 0 Then

                    rect.X = intScale(i) + 196
                    strSVG = strSVG & "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + intHeight).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + intHeight + 10).ToString & "' stroke='Black' stroke-width='1' />"
                    strSVG = strSVG & "<text transform='rotate(90," & (rect.Left + 5).ToString & "," & (rect.Top + 30).ToString & ")' x='" & (rect.Left + 5).ToString & "' y = '" & (rect.Top + 30).ToString & "' font-size = '16' fill = 'black' font-family = 'monospace' >" & strCpG(0, i) & "</text>" & vbNewLine
                End If
            Next

            ' Overwrites any existing file. Any exception in this method is reported in a message
            ' box, and no file is written.
            sw = New StreamWriter(strfile, False)
            sw.Write(strHead & strSVG & strTail)
            sw.Close()
        Catch ex As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Draws the same lollipops without labels: no left column, no tick band, a 20-pixel right
    ''' margin and a height of exactly rows*20. Positions use the scaled values directly, so a
    ''' scaled value of 45 centres the lollipop at 55.
    ''' </summary>
    Private Sub SVGLolli_Scale(ByVal strfile As String)
        Dim i, j, k As Integer
        Dim intWidthCpG As Integer = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim intScale As Integer()
        intScale = Get_Scale_Array()
        Dim strLine, strLolli As String
        Dim strSVG As String = ""
        Dim col As Integer = colCpG.Count - 1
        Dim rect As Rectangle
        Dim strCpG As String(,)
        Dim sw As StreamWriter
        Dim strHead As String
        Dim strTail As String
        Try
            For i = 1 To intScale.GetUpperBound(0) '5 Base pair gap between sequence breaks.
                intScale(i) = intScale(i) + (i * 5)
            Next
            col = colCpG.Count - 1
            intWidth = 5
            intHeight = 20
            ' Example: a 7-character strRef with a computed 1 gives 7 + 5 + 20 = 32 pixels wide.
            btmWidth = (strRef.Length * 1) + (intWidthCpG * intWidth) + 20
            btmHeight = col * intHeight

            intWidth = 20
            strHead = "<?xml version='1.0' standalone='yes' ?>" & vbNewLine & _
            "<!DOCTYPE svg PUBLIC '-//W3C//DTD SVG 20010904//EN'" & vbNewLine & _
            "'http://www.w3.org/TR/2001/REC-SVG-20010904/DTD/svg10.dtd'>" & vbNewLine & _
            "<svg xmlns='http://www.w3.org/2000/svg' width='" & btmWidth.ToString & "px' height='" & btmHeight.ToString & "px'>" & vbNewLine & _
            "<g id='oAll'>" & vbNewLine
            strTail = " </g>" & vbNewLine & "</svg>"
            ' rect only needs btm to exist; its size is replaced by the 20 by 20 cell just below.
            rect = New Rectangle(0, 0, btm.Width, btm.Height)

            rect.Width = intWidth
            rect.Height = intHeight
            col = 0
            j = rect.Width \ 2
            For k = 1 To colCpG.Count - 1
                strCpG = colCpG(k.ToString)
                ' Row k sits at y = 20*(k-1), and its separator lies on the next row's top, so the
                ' last separator falls on the canvas bottom edge.
                rect.Y = rect.Height * col
                col = col + 1
                For i = 1 To strCpG.GetUpperBound(1)
                    rect.X = intScale(i)
                    strLine = "<line  x1='0' y1='" & (rect.Top + intHeight).ToString & "' x2='" & btmWidth.ToString & "' y2='" & (rect.Top + intHeight).ToString & "' stroke='black' stroke-width='1' />"
                    strSVG = strSVG & strLine & vbNewLine
                    ' Uses the same colour rules as the labelled writer: black, then white or pink
                    ' and light blue, then gray, then yellow.
                    If strCpG(iEdit, i) = "CG" Then
                        strLolli = "Black"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    ElseIf blnTwoColours = False And (strCpG(iEdit, i) = "CA" Or strCpG(iEdit, i) = "TG") Then
                        strLolli = "White"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    ElseIf strCpG(iEdit, i) = "CA" Then
                        strLolli = "Pink"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    ElseIf strCpG(iEdit, i) = "TG" Then
                        strLolli = "lightblue"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    ElseIf strCpG(iEdit, i) = "~~" Or strCpG(iEdit, i).ToUpper = "NN" Then
                        strLolli = "Gray"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    Else
                        strLolli = "Yellow"
                        strLine = "<line  x1='" & (rect.Left + j).ToString & "' y1='" & (rect.Top + 5 + 3).ToString & "' x2='" & (rect.Left + j).ToString & "' y2='" & (rect.Top + j + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (rect.Left + j).ToString & "' cy='" & (rect.Top + 5 + 3).ToString & "' r='5' fill='" & strLolli & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbNewLine
                    End If
                Next
            Next
            ' Replaces any existing file at strfile; an exception before this point shows the
            ' message and leaves the file untouched.
            sw = New StreamWriter(strfile, False)
            sw.Write(strHead & strSVG & strTail)
            sw.Close()
        Catch ex As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub
#End Region
#Region "Export Presentation"
    ''' <summary>
    ''' Job 0, 1 and 2 each choose between two builders, taking the labelled one when miLabels is
    ''' checked. Any other Job value starts PowerPoint and quits it without building anything.
    ''' Exceptions from the builders are swallowed here.
    ''' </summary>
    Private Sub PPT(ByVal strfile As String, ByVal Job As Integer)
        Dim ppApp As PowerPoint.Application = New PowerPoint.Application
        Try
            If Job = 0 Then
                If miLabels.Checked Then
                    DrivePPT_Labels(ppApp, strfile)
                Else
                    DrivePPT(ppApp, strfile)
                End If
            ElseIf Job = 1 Then
                If miLabels.Checked Then
                    DrivePPTLolli_Labels(ppApp, strfile)
                Else
                    DrivePPTLolli(ppApp, strfile)
                End If
            ElseIf Job = 2 Then
                If miLabels.Checked Then
                    DrivePPTLolli_Scale_Labels(ppApp, strfile)
                Else
                    DrivePPTLolli_Scale(ppApp, strfile)
                End If
            End If
        Catch ex As Exception
        Finally
            ' Quitting only a hidden instance leaves a visible one open for the user; the
            ' reference is dropped either way.
            If ppApp.Visible <> True Then ppApp.Quit()
            ppApp = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds one blank slide sized to the data and saves it to strfile. The slide has a 176-point
    ''' label column, one 20 by 20 cell per position in each row, and an 80-point band of vertical
    ''' position labels under the rows.
    ''' </summary>
    Private Sub DrivePPT_Labels(ByVal pptApp As PowerPoint.Application, ByVal strfile As String)
        ' Uses the same count of "CG" matches minus one as the SVG writers.
        Dim intCpG As Integer = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim col As Integer = colCpG.Count - 1
        Dim i, j As Integer
        Try
            ' msoTrue opens the new presentation in a window.
            Dim pptPres As PowerPoint.Presentation = pptApp.Presentations.Add(Office.MsoTriState.msoTrue)
            Dim pptSlide As PowerPoint.Slide = pptPres.Slides.Add(1, PowerPoint.PpSlideLayout.ppLayoutBlank)
            Dim rect As Rectangle
            Dim shapes As PowerPoint.Shapes
            Dim strCpG As String(,)
            Dim strLabels As String() = GetLabels()
            Dim shp1, shp2, shp3 As PowerPoint.Shape
            intWidth = 20
            intHeight = 20
            ' Example: a computed 1 and three rows give a slide 1*20 + 20 + 176 = 216 wide and
            ' 3*20 + 80 = 140 high.
            btmWidth = (intCpG * intWidth) + (intWidth) + 176
            btmHeight = col * intHeight + 80
            rect = New Rectangle(0, 0, btmWidth, btmHeight)
            pptPres.PageSetup.SlideOrientation = Office.MsoOrientation.msoOrientationHorizontal
            ' Page setup takes the computed sizes so the slide edges match the layout used for
            ' every shape below.
            pptPres.PageSetup.SlideHeight = btmHeight
            pptPres.PageSetup.SlideWidth = btmWidth

            rect.Width = intWidth
            rect.Height = intHeight
            shapes = pptSlide.Shapes
            col = 0
            strCpG = colCpG(0.ToString)
            ' Header labels come from row 0 of entry "0". Each is a white, borderless 20 by 80 box
            ' in the bottom band at x = 176 + 20*(j-1), so position 3 starts at 216.
            For j = 1 To strCpG.GetUpperBound(1)
                rect.X = (rect.Width * (j - 1)) + 176

                shp1 = shapes.AddShape(Office.MsoAutoShapeType.msoShapeRectangle, rect.Left, btmHeight - 80, rect.Width, 80)
                shp1.TextFrame.TextRange.Text = strCpG(0, j)
                shp1.Fill.ForeColor.RGB = RGB(255, 255, 255)
                shp1.Line.ForeColor.RGB = RGB(255, 255, 255)
                shp1.TextFrame.TextRange.Font.Color.RGB = RGB(0, 0, 0)
                ' Vertical text lets a label longer than the 20-point box width run down the
                ' 80-point band.
                shp1.TextFrame.Orientation = Office.MsoTextOrientation.msoTextOrientationVerticalFarEast
            Next
            For k As Integer = 1 To colCpG.Count - 1
                strCpG = colCpG(k.ToString)
                ' Row k occupies y = 20*(k-1), so the rows end at rows*20, which is exactly where
                ' the header band begins.
                rect.Y = rect.Height * col
                col = col + 1
                ' A white, borderless 176-point box holds the label with the same index k as the
                ' row, filling the column to the left of the first cell.
                shp2 = shapes.AddShape(Office.MsoAutoShapeType.msoShapeRectangle, 0, rect.Y, 176, rect.Height)
                shp2.TextFrame.TextRange.Text = strLabels(k)
                shp2.Line.ForeColor.RGB = RGB(255, 255, 255)
                shp2.Fill.ForeColor.RGB = RGB(255, 255, 255)
                shp2.TextFrame.TextRange.Font.Color.RGB = RGB(0, 0, 0)
                For j = 1 To strCpG.GetUpperBound(1)
                    rect.X = (rect.Width * (j - 1)) + 176
                    shp3 = shapes.AddShape(Office.MsoAutoShapeType.msoShapeRectangle, rect.Left, rect.Top, rect.Width, rect.Height)
                    ' Fills follow the same choices as the SVG lollipops, with different colours:
                    ' black for "CG" and white for "CA" and "TG" when blnTwoColours is False.
                    ' Otherwise "CA" is red and "TG" green, "~~" and "NN" are mid gray, and
                    ' anything else is yellow.
                    If strCpG(iEdit, j) = "CG" Then
                        shp3.Fill.ForeColor.RGB = RGB(0, 0, 0)
                    ElseIf blnTwoColours = False And (strCpG(iEdit, j) = "CA" Or strCpG(iEdit, j) = "TG") Then
                        shp3.Fill.ForeColor.RGB = RGB(255, 255, 255)
                    ElseIf strCpG(iEdit, j) = "CA" Then
                        shp3.Fill.ForeColor.RGB = RGB(255, 0, 0)
                    ElseIf strCpG(iEdit, j) = "TG" Then
                        shp3.Fill.ForeColor.RGB = RGB(0, 255, 0)
                    ElseIf strCpG(iEdit, j) = "~~" Or strCpG(iEdit, j).ToUpper = "NN" Then
                        shp3.Fill.ForeColor.RGB = RGB(125, 125, 125)
                    Else
                        shp3.Fill.ForeColor.RGB = RGB(255, 255, 0)
                    End If
                Next
            Next
            ' Exceptions here are also reported, so a failed save produces no file and a message.
            pptPres.SaveAs(strfile, PowerPoint.PpSaveAsFileType.ppSaveAsPresentation, Office.MsoTriState.msoTriStateMixed)
            ' After the saved presentation closes, a new empty one is added with a window; it is
            ' neither saved nor closed here.
            pptPres.Close()
            pptPres = pptApp.Presentations.Add(Office.MsoTriState.msoTrue)
        Catch ex As Exception
            ' Any failure from creating the presentation through saving ends here with the
            ' message, and PPT then decides whether to quit PowerPoint.
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub
#End Region
End Class

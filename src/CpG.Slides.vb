' Exports the CpG grid as a single PowerPoint slide, or passes the export to bitmap and SVG
' routines, chosen by the menu item clicked and the saved file's extension. Each drawing routine
' reads colCpG. Its item "0" is a header array whose row 0 holds site positions, and each later
' item is one picture row whose row iEdit holds a two-letter code per site. All slide routines
' colour a cell from that code by the same rule. They size one blank slide to the grid, add a
' shape per site, save, and close; GetLabels and Get_Scale_Array prepare row names and x offsets
' from the header.
Imports System.Drawing.Printing
Imports System.String

Partial Public Class CpG
    Inherits System.Windows.Forms.Form

#Region " PowerPoint "
    ''' <summary>
    ''' Draws the grid as plain 20x20 rectangles, one row per colCpG item after the header and one
    ''' column per site, on a slide that is exactly the grid's size.
    ''' </summary>
    Private Sub DrivePPT(ByVal pptApp As PowerPoint.Application, ByVal strfile As String)
        Dim i, i2 As Integer
        Dim iNum As Integer
        ' Each "CG" replaced by "C" shortens the string by one, so the difference counts
        ' non-overlapping CG sites; for "ACGTCGA" it is 7 - 5 = 2, giving iNum = 1.
        iNum = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim iNSpec As Integer
        ' The header item is not drawn, so the row count is Count - 1; the variable is reset to 0
        ' below and reused as the running row index.
        iNSpec = colCpG.Count - 1
        Dim pptPres As PowerPoint.Presentation
        Dim pptSlide As PowerPoint.Slide
        Dim rectPuzzle As Rectangle
        Dim pptShapes As PowerPoint.Shapes
        Dim Spots(,) As String
        Dim pptShape As PowerPoint.Shape

        Try
            pptPres = pptApp.Presentations.Add(True)
            pptSlide = pptPres.Slides.Add(1, PowerPoint.PpSlideLayout.ppLayoutBlank)

            intWidth = 20
            intHeight = 20
            ' iNum * 20 + 20 is the number of CG sites times the cell width, so two sites give a
            ' 40-wide slide.
            btmWidth = iNum * intWidth + intWidth
            btmHeight = iNSpec * intHeight
            ' Only its size changes from here on: the width and height are shrunk to one cell
            ' below, and X and Y move it to each cell, so Left and Top give the shape position.
            rectPuzzle = New Rectangle(0, 0, btmWidth, btmHeight)
            pptPres.PageSetup.SlideOrientation = Office.MsoOrientation.msoOrientationHorizontal
            pptPres.PageSetup.SlideHeight = btmHeight
            pptPres.PageSetup.SlideWidth = btmWidth
            rectPuzzle.Width = intWidth
            rectPuzzle.Height = intHeight
            pptShapes = pptSlide.Shapes
            iNSpec = 0
            ' Starts at 1 to skip the header item "0"; items are fetched by their string key, so
            ' keys "1" to Count - 1 must all exist.
            For i = 1 To colCpG.Count - 1
                Spots = colCpG.Item(i.ToString)
                ' Row n (1-based) sits at y = 20 * (n - 1); iNSpec counts drawn rows, not
                ' collection keys.
                rectPuzzle.Y = rectPuzzle.Height * iNSpec
                iNSpec += 1
                ' Column 0 of each array is not drawn here; columns 1 to the upper bound map to x
                ' = 20 * (column - 1).
                For i2 = 1 To Spots.GetUpperBound(1)
                    rectPuzzle.X = rectPuzzle.Width * (i2 - 1)
                    pptShape = pptShapes.AddShape(Office.MsoAutoShapeType.msoShapeRectangle, rectPuzzle.Left, rectPuzzle.Top, rectPuzzle.Width, rectPuzzle.Height)
                    ' Colour rule shared by every slide routine: CG is black; CA and TG are white
                    ' when blnTwoColours is off, otherwise red and green; "~~" and "NN" (any case)
                    ' are grey; any other code is yellow.
                    If Spots(iEdit, i2) = "CG" Then
                        pptShape.Fill.ForeColor.RGB = RGB(0, 0, 0)
                    ElseIf Not blnTwoColours And (Spots(iEdit, i2) = "CA" Or Spots(iEdit, i2) = "TG") Then
                        pptShape.Fill.ForeColor.RGB = RGB(255, 255, 255)
                    ElseIf Spots(iEdit, i2) = "CA" Then
                        pptShape.Fill.ForeColor.RGB = RGB(255, 0, 0)
                    ElseIf Spots(iEdit, i2) = "TG" Then
                        pptShape.Fill.ForeColor.RGB = RGB(0, 255, 0)
                    ElseIf Not (Spots(iEdit, i2) = "~~" Or Spots(iEdit, i2).ToUpper = "NN") Then
                        pptShape.Fill.ForeColor.RGB = RGB(255, 255, 0)
                    Else
                        pptShape.Fill.ForeColor.RGB = RGB(125, 125, 125)
                    End If
                Next
            Next
            ' The path comes from the caller and is saved as given; any failure, while building
            ' shapes or saving, lands in the Catch below.
            pptPres.SaveAs(strfile, 1, Office.MsoTriState.msoTriStateMixed)
            pptPres.Close()
            ' A new empty presentation is left open in pptApp after the drawn one is closed.
            pptPres = pptApp.Presentations.Add(True)
        Catch ex As Exception
            ' Every exception in the Try gets this same message, with no detail, and the method
            ' returns normally.
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Lollipop layout with a 176-wide name column on the left and an 80-high band of site
    ''' positions under the rows; each site is a stem line topped by a 10x10 circle.
    ''' </summary>
    Private Sub DrivePPTLolli_Labels(ByVal pptApp As PowerPoint.Application, ByVal strfile As String)
        Dim i, i2 As Integer
        Dim iNum As Integer
        iNum = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim iNSpec As Integer
        iNSpec = colCpG.Count - 1
        Dim shpLine, shpLine2 As PowerPoint.Shape
        Dim pptPres As PowerPoint.Presentation
        Dim pptSlide As PowerPoint.Slide
        Dim rectPuzzle As Rectangle
        Dim pptShapes As PowerPoint.Shapes
        Dim Spots(,) As String
        Dim pptShape As PowerPoint.Shape
        Dim arLabels() As String


        Try
            pptPres = pptApp.Presentations.Add(True)
            pptSlide = pptPres.Slides.Add(1, PowerPoint.PpSlideLayout.ppLayoutBlank)
            arLabels = GetLabels()

            intWidth = 20
            intHeight = 20
            ' Adds the 176-wide name column to the width and the 80-high position band to the
            ' height; two sites give 216 by (rows * 20 + 80).
            btmWidth = iNum * intWidth + intWidth + 176
            btmHeight = iNSpec * intHeight + 80
            rectPuzzle = New Rectangle(0, 0, btmWidth, btmHeight)
            pptPres.PageSetup.SlideOrientation = Office.MsoOrientation.msoOrientationHorizontal
            pptPres.PageSetup.SlideHeight = btmHeight
            pptPres.PageSetup.SlideWidth = btmWidth
            rectPuzzle.Width = intWidth
            rectPuzzle.Height = intHeight
            pptShapes = pptSlide.Shapes
            iNSpec = 0
            ' The header item supplies the position text, one label per column, aligned with the
            ' lollipop columns because both use 20 * (column - 1) + 176.
            Spots = colCpG.Item(0.ToString)
            For i2 = 1 To Spots.GetUpperBound(1)
                rectPuzzle.X = rectPuzzle.Width * (i2 - 1) + 176
                ' The band sits in the bottom 80 units, below the last row, since rows start at y
                ' = 0.
                pptShape = pptShapes.AddShape(Office.MsoAutoShapeType.msoShapeRectangle, rectPuzzle.Left, btmHeight - 80, rectPuzzle.Width, 80)
                pptShape.TextFrame.TextRange.Text = Spots(0, i2)
                ' White fill and outline leave only the black text visible.
                pptShape.Fill.ForeColor.RGB = RGB(255, 255, 255)
                pptShape.Line.ForeColor.RGB = RGB(255, 255, 255)
                pptShape.TextFrame.TextRange.Font.Color.RGB = RGB(0, 0, 0)
                pptShape.TextFrame.Orientation = 4
                pptShape = Nothing
            Next
            For i = 1 To colCpG.Count - 1
                Spots = colCpG.Item(i.ToString)
                rectPuzzle.Y = rectPuzzle.Height * iNSpec
                iNSpec += 1
                ' Baseline of the row, drawn at the row's bottom edge (top + 20) from the end of
                ' the name column to the slide's right edge.
                shpLine = pptShapes.AddLine(176, rectPuzzle.Top + 20, btmWidth, rectPuzzle.Top + 20)
                shpLine.Line.ForeColor.RGB = RGB(0, 0, 0)
                shpLine = Nothing
                pptShape = pptShapes.AddShape(Office.MsoAutoShapeType.msoShapeRectangle, 0, rectPuzzle.Y, 176, rectPuzzle.Height)
                ' arLabels is indexed in colCpG's enumeration order, so this pairs name i with key
                ' i only while items sit in the collection in key order.
                pptShape.TextFrame.TextRange.Text = arLabels(i)
                pptShape.Line.ForeColor.RGB = RGB(255, 255, 255)
                pptShape.Fill.ForeColor.RGB = RGB(255, 255, 255)
                pptShape.TextFrame.TextRange.Font.Color.RGB = RGB(0, 0, 0)
                pptShape = Nothing
NextICount:
                For i2 = 1 To Spots.GetUpperBound(1)
                    rectPuzzle.X = rectPuzzle.Width * (i2 - 1) + 176
                    ' Stem runs down the cell's centre (left + 10) from top + 2 to the baseline.
                    shpLine2 = pptShapes.AddLine(rectPuzzle.Left + 10, rectPuzzle.Top + 2, rectPuzzle.Left + 10, rectPuzzle.Top + 20)
                    shpLine2.Line.ForeColor.RGB = RGB(0, 0, 0)
                    shpLine2 = Nothing
                    ' The circle's top edge is at top + 2, where the stem starts, so the ball caps
                    ' the stem; it spans left + 5 to left + 15.
                    pptShape = pptShapes.AddShape(Office.MsoAutoShapeType.msoShapeOval, rectPuzzle.Left + 5, rectPuzzle.Top + 2, 10, 10)
                    pptShape.Line.ForeColor.RGB = RGB(0, 0, 0)
                    pptShape.Line.Weight = 1
                    If Spots(iEdit, i2) = "CG" Then
                        pptShape.Fill.ForeColor.RGB = RGB(0, 0, 0)
                    ElseIf Not blnTwoColours And (Spots(iEdit, i2) = "CA" Or Spots(iEdit, i2) = "TG") Then
                        pptShape.Fill.ForeColor.RGB = RGB(255, 255, 255)
                    ElseIf Spots(iEdit, i2) = "CA" Then
                        pptShape.Fill.ForeColor.RGB = RGB(255, 0, 0)
                    ElseIf Spots(iEdit, i2) = "TG" Then
                        pptShape.Fill.ForeColor.RGB = RGB(0, 255, 0)
                    ElseIf Not (Spots(iEdit, i2) = "~~" Or Spots(iEdit, i2).ToUpper = "NN") Then
                        pptShape.Fill.ForeColor.RGB = RGB(255, 255, 0)
                    Else
                        pptShape.Fill.ForeColor.RGB = RGB(125, 125, 125)
                    End If
                    ' Clearing the reference after each shape is configured releases the variable
                    ' before the next one is added.
                    pptShape = Nothing
                Next
            Next
            pptPres.SaveAs(strfile, 1, Office.MsoTriState.msoTriStateMixed)
            pptPres.Close()
            pptPres = pptApp.Presentations.Add(True)
        Catch ex As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Unlabelled lollipop layout: each row gets a baseline across the full slide width and a stem
    ''' with a coloured circle per site.
    ''' </summary>
    Private Sub DrivePPTLolli(ByVal pptApp As PowerPoint.Application, ByVal strfile As String)
        Dim i, i2 As Integer
        Dim iNum As Integer
        iNum = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim iNSpec As Integer
        iNSpec = colCpG.Count - 1
        Dim shpHoriLine, shpVerLine, shpBall As PowerPoint.Shape
        Dim pptPres As PowerPoint.Presentation
        Dim pptSlide As PowerPoint.Slide
        Dim rectPuzzle As Rectangle
        Dim pptShapes As PowerPoint.Shapes
        Dim Spots(,) As String

        Try
            pptPres = pptApp.Presentations.Add(True)
            pptSlide = pptPres.Slides.Add(1, PowerPoint.PpSlideLayout.ppLayoutBlank)
            intWidth = 20
            intHeight = 20
            btmWidth = iNum * intWidth + intWidth
            ' One extra 20-high row is added to the height beyond the row count.
            btmHeight = iNSpec * intHeight + intHeight
            rectPuzzle = New Rectangle(0, 0, btmWidth, btmHeight)
            pptPres.PageSetup.SlideOrientation = Office.MsoOrientation.msoOrientationHorizontal
            pptPres.PageSetup.SlideHeight = btmHeight
            pptPres.PageSetup.SlideWidth = btmWidth
            rectPuzzle.Width = intWidth
            rectPuzzle.Height = intHeight
            pptShapes = pptSlide.Shapes
            iNSpec = 0
            For i = 1 To colCpG.Count - 1
                Spots = colCpG.Item(i.ToString)
                rectPuzzle.Y = rectPuzzle.Height * iNSpec
                iNSpec += 1
                ' Runs from x = 0 to the slide's right edge at the row's bottom; no name column is
                ' reserved here.
                shpHoriLine = pptShapes.AddLine(0, rectPuzzle.Top + 20, btmWidth, rectPuzzle.Top + 20)
                For i2 = 1 To Spots.GetUpperBound(1)
                    rectPuzzle.X = rectPuzzle.Width * (i2 - 1)
                    shpVerLine = pptShapes.AddLine(rectPuzzle.Left + 10, rectPuzzle.Top + 2, rectPuzzle.Left + 10, rectPuzzle.Top + 20)
                    ' Uses the shape's default outline colour, unlike the labelled variants, which
                    ' set a black outline.
                    shpBall = pptShapes.AddShape(Office.MsoAutoShapeType.msoShapeOval, rectPuzzle.Left + 5, rectPuzzle.Top + 2, 10, 10)
                    If Spots(iEdit, i2) = "CG" Then
                        shpBall.Fill.ForeColor.RGB = RGB(0, 0, 0)
                    ElseIf Not blnTwoColours And (Spots(iEdit, i2) = "CA" Or Spots(iEdit, i2) = "TG") Then
                        shpBall.Fill.ForeColor.RGB = RGB(255, 255, 255)
                    ElseIf Spots(iEdit, i2) = "CA" Then
                        shpBall.Fill.ForeColor.RGB = RGB(255, 0, 0)
                    ElseIf Spots(iEdit, i2) = "TG" Then
                        shpBall.Fill.ForeColor.RGB = RGB(0, 255, 0)
                    ElseIf Not (Spots(iEdit, i2) = "~~" Or Spots(iEdit, i2).ToUpper = "NN") Then
                        shpBall.Fill.ForeColor.RGB = RGB(255, 255, 0)
                    Else
                        shpBall.Fill.ForeColor.RGB = RGB(125, 125, 125)
                    End If
                Next
            Next
            pptPres.SaveAs(strfile, 1, Office.MsoTriState.msoTriStateMixed)
            pptPres.Close()
            pptPres = pptApp.Presentations.Add(True)
        Catch ex As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Labelled lollipop layout whose x positions follow the site positions in the header instead
    ''' of an even grid, with a position label on every fifth site only.
    ''' </summary>
    Private Sub DrivePPTLolli_Scale_Labels(ByVal pptApp As PowerPoint.Application, ByVal strfile As String)
        Dim i, i2, i4 As Integer
        Dim iNum As Integer
        iNum = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim iNSpec As Integer
        ' Get_Scale_Array is called here, outside the Try, so a header entry that cannot convert
        ' to Integer raises to the caller and does not reach the message box below.
        Dim arScale() As Integer = Get_Scale_Array()


        Dim shpLine, shpLine2 As PowerPoint.Shape
        Dim pptPres As PowerPoint.Presentation
        Dim pptSlide As PowerPoint.Slide
        Dim rectPuzzle As Rectangle
        Dim pptShapes As PowerPoint.Shapes
        Dim Spots(,) As String
        Dim pptShape As PowerPoint.Shape
        Dim arLabels() As String
        Try
            For i = 1 To arScale.GetUpperBound(0)
                ' Adds 5 units per column index to each position, so columns spread further apart
                ' the further right they are; positions 10 and 12 in columns 1 and 2 become 15 and
                ' 22.
                arScale(i) = arScale(i) * 1 + i * 5
            Next

            iNSpec = colCpG.Count - 1
            pptPres = pptApp.Presentations.Add(True)
            pptSlide = pptPres.Slides.Add(1, PowerPoint.PpSlideLayout.ppLayoutBlank)
            arLabels = GetLabels()

            intWidth = 5
            intHeight = 20
            ' Width is the reference length plus 5 per CG site, minus one site, plus 196. If the
            ' last position is at most strRef.Length, the last circle's right edge (offset + 176 +
            ' 15) is exactly inside this width.
            btmWidth = strRef.Length * 1 + iNum * intWidth + 196
            btmHeight = iNSpec * intHeight + 80
            ' x axis block width
            intWidth = 20
            rectPuzzle = New Rectangle(0, 0, btmWidth, btmHeight)
            pptPres.PageSetup.SlideOrientation = Office.MsoOrientation.msoOrientationHorizontal
            pptPres.PageSetup.SlideHeight = btmHeight
            pptPres.PageSetup.SlideWidth = btmWidth
            rectPuzzle.Width = intWidth
            rectPuzzle.Height = intHeight
            pptShapes = pptSlide.Shapes
            i4 = rectPuzzle.Width \ 4
            ' create header labels
            Spots = colCpG.Item(0.ToString)
            For i2 = 1 To Spots.GetUpperBound(1)
                rectPuzzle.X = rectPuzzle.Width * (i2 - 1) + 176
                ' IEEERemainder returns 0 exactly when i2 is a multiple of 5, so columns 5, 10, 15
                ' get a label.
                If Math.IEEERemainder(i2, 5) = 0 Then
                    ' The label's x uses the scaled offset, not the even grid position computed on
                    ' the line before, so it lines up with its lollipop.
                    pptShape = pptShapes.AddShape(Office.MsoAutoShapeType.msoShapeRectangle, arScale(i2) + 176, btmHeight - 80, rectPuzzle.Width, 80)
                    pptShape.TextFrame.TextRange.Text = Spots(0, i2)
                    pptShape.Fill.ForeColor.RGB = RGB(255, 255, 255)
                    pptShape.Line.ForeColor.RGB = RGB(255, 255, 255)
                    pptShape.TextFrame.TextRange.Font.Color.RGB = RGB(0, 0, 0)
                    pptShape.TextFrame.Orientation = 4
                    pptShape = Nothing
                End If
            Next
            rectPuzzle.X = 0
            iNSpec = 0
            ' Create bands
            For i = 1 To colCpG.Count - 1
                Spots = colCpG.Item(i.ToString)
                rectPuzzle.Y = rectPuzzle.Height * iNSpec
                iNSpec += 1
                ' Unlike DrivePPTLolli_Labels, the baseline's reference is not cleared after use.
                shpLine = pptShapes.AddLine(176, rectPuzzle.Top + 20, btmWidth, rectPuzzle.Top + 20)
                shpLine.Line.ForeColor.RGB = RGB(0, 0, 0)
                pptShape = pptShapes.AddShape(Office.MsoAutoShapeType.msoShapeRectangle, 0, rectPuzzle.Y, 176, rectPuzzle.Height)
                pptShape.TextFrame.TextRange.Text = arLabels(i)
                pptShape.Fill.ForeColor.RGB = RGB(255, 255, 255)
                pptShape.Line.ForeColor.RGB = RGB(255, 255, 255)
                pptShape.TextFrame.TextRange.Font.Color.RGB = RGB(0, 0, 0)
                pptShape = Nothing
NextICount:
                For i2 = 1 To Spots.GetUpperBound(1)
                    ' The scaled offset replaces the even 20-unit grid, so lollipop spacing
                    ' follows the positions rather than the column index.
                    rectPuzzle.X = arScale(i2) + 176
                    shpLine2 = pptShapes.AddLine(rectPuzzle.Left + 10, rectPuzzle.Top + 2, rectPuzzle.Left + 10, rectPuzzle.Top + 20)
                    shpLine2.Line.ForeColor.RGB = RGB(0, 0, 0)
                    shpLine2 = Nothing
                    pptShape = pptShapes.AddShape(Office.MsoAutoShapeType.msoShapeOval, rectPuzzle.Left + 5, rectPuzzle.Top + 2, 10, 10)
                    pptShape.Line.ForeColor.RGB = RGB(0, 0, 0)
                    pptShape.Line.Weight = 1
                    If Spots(iEdit, i2) = "CG" Then
                        pptShape.Fill.ForeColor.RGB = RGB(0, 0, 0)
                    ElseIf Not blnTwoColours And (Spots(iEdit, i2) = "CA" Or Spots(iEdit, i2) = "TG") Then
                        pptShape.Fill.ForeColor.RGB = RGB(255, 255, 255)
                    ElseIf Spots(iEdit, i2) = "CA" Then
                        pptShape.Fill.ForeColor.RGB = RGB(255, 0, 0)
                    ElseIf Spots(iEdit, i2) = "TG" Then
                        pptShape.Fill.ForeColor.RGB = RGB(0, 255, 0)
                    ElseIf Not (Spots(iEdit, i2) = "~~" Or Spots(iEdit, i2).ToUpper = "NN") Then
                        pptShape.Fill.ForeColor.RGB = RGB(255, 255, 0)
                    Else
                        pptShape.Fill.ForeColor.RGB = RGB(125, 125, 125)
                    End If
                    pptShape = Nothing
                Next
            Next
            pptPres.SaveAs(strfile, 1, Office.MsoTriState.msoTriStateMixed)
            pptPres.Close()
            pptPres = pptApp.Presentations.Add(True)
        Catch ex As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Unlabelled scaled lollipop layout: rows as in DrivePPTLolli, with x taken from the header
    ''' positions plus the per-column offset.
    ''' </summary>
    Private Sub DrivePPTLolli_Scale(ByVal pptApp As PowerPoint.Application, ByVal strfile As String)
        Dim i, i2, i3 As Integer
        Dim iNum As Integer
        iNum = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim arScale() As Integer = Get_Scale_Array()
        Dim pptPres As PowerPoint.Presentation
        Dim pptSlide As PowerPoint.Slide
        Dim rectPuzzle As Rectangle
        Dim pptShapes As PowerPoint.Shapes
        Dim Spots(,) As String
        Dim shpBall, shpHoriLine, shpVerLine As PowerPoint.Shape

        Try
            For i = 1 To arScale.GetUpperBound(0)
                arScale(i) = arScale(i) * 1 + i * 5
            Next

            ' i holds the row count for the height calculation, then is reset to 0 below and
            ' reused as the drawn-row counter, while i2 walks the collection keys.
            i = colCpG.Count - 1

            pptPres = pptApp.Presentations.Add(True)
            pptSlide = pptPres.Slides.Add(1, PowerPoint.PpSlideLayout.ppLayoutBlank)
            intWidth = 5
            intHeight = 20
            ' Same width rule as the labelled scale layout without the 176 name column: reference
            ' length plus 5 per site minus one, plus 20, which leaves room for the last circle's
            ' right edge at offset + 15.
            btmWidth = strRef.Length * 1 + iNum * intWidth + 20
            ' Height is exactly rows * 20, with no extra band.
            btmHeight = i * intHeight
            intWidth = 20
            rectPuzzle = New Rectangle(0, 0, btmWidth, btmHeight)
            pptPres.PageSetup.SlideOrientation = Office.MsoOrientation.msoOrientationHorizontal
            pptPres.PageSetup.SlideHeight = btmHeight
            pptPres.PageSetup.SlideWidth = btmWidth
            rectPuzzle.Width = intWidth
            rectPuzzle.Height = intHeight
            pptShapes = pptSlide.Shapes
            i = 0
            For i2 = 1 To colCpG.Count - 1
                Spots = colCpG.Item(i2.ToString)
                rectPuzzle.Y = rectPuzzle.Height * i
                i += 1
                shpHoriLine = pptShapes.AddLine(0, rectPuzzle.Top + 20, btmWidth, rectPuzzle.Top + 20)
                For i3 = 1 To Spots.GetUpperBound(1)
                    ' X is the scaled offset with no left margin; column 1 at position 10 sits at
                    ' x = 15.
                    rectPuzzle.X = arScale(i3)
                    shpVerLine = pptShapes.AddLine(rectPuzzle.Left + 10, rectPuzzle.Top + 2, rectPuzzle.Left + 10, rectPuzzle.Top + 20)
                    shpBall = pptShapes.AddShape(Office.MsoAutoShapeType.msoShapeOval, rectPuzzle.Left + 5, rectPuzzle.Top + 2, 10, 10)
                    If Spots(iEdit, i3) = "CG" Then
                        shpBall.Fill.ForeColor.RGB = RGB(0, 0, 0)
                    ElseIf Not blnTwoColours And (Spots(iEdit, i3) = "CA" Or Spots(iEdit, i3) = "TG") Then
                        shpBall.Fill.ForeColor.RGB = RGB(255, 255, 255)
                    ElseIf Spots(iEdit, i3) = "CA" Then
                        shpBall.Fill.ForeColor.RGB = RGB(255, 0, 0)
                    ElseIf Spots(iEdit, i3) = "TG" Then
                        shpBall.Fill.ForeColor.RGB = RGB(0, 255, 0)
                    ElseIf Not (Spots(iEdit, i3) = "~~" Or Spots(iEdit, i3).ToUpper = "NN") Then
                        shpBall.Fill.ForeColor.RGB = RGB(255, 255, 0)
                    Else
                        shpBall.Fill.ForeColor.RGB = RGB(125, 125, 125)
                    End If
                Next
            Next
            pptPres.SaveAs(strfile, 1, Office.MsoTriState.msoTriStateMixed)
            pptPres.Close()
            pptPres = pptApp.Presentations.Add(True)
        Catch ex As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Builds one display name per colCpG item in enumeration order, index 0 being the blanked
    ''' header, with each name fixed at exactly 10 characters.
    ''' </summary>
    Private Function GetLabels() As String()
        Dim i As Integer
        ' Sized Count - 1 as an upper bound, so the indexes run from 0 to Count - 1, one slot per
        ' item.
        Dim arLabels(colCpG.Count - 1) As String
        Dim Spots(,) As String
        Spots = colCpG.Item("0")
        ' Blanks the header row's label. Arrays are reference types, so this line rewrites the
        ' label stored in colCpG; the loop below leaves the stored names as they are.
        Spots(1, 0) = ""
        For Each Spots In colCpG
            ' Padding to 15 first keeps Substring(0, 10) from failing on short names; "ab_c"
            ' becomes "ab-c" plus six spaces, and names longer than 10 are cut.
            arLabels(i) = Spots(1, 0).PadRight(15).Replace("_", "-").Substring(0, 10)
            i += 1
        Next
        Return arLabels
    End Function
#End Region
    ''' <summary>
    ''' One handler serves three menu items, picking the layout by comparing the clicked item's text
    ''' to each item's text. The first match wins, and a click that matches none leaves intType at
    ''' 0.
    ''' </summary>
    Private Sub miImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miImage.Click, miImageLolli.Click, miImageScale.Click
        ' bStop set means the click is ignored.
        If bStop Then Exit Sub
        Dim strFile As String
        Dim intType As Integer
        Select Case CType(sender, MenuItem).Text
            Case miImage.Text
                intType = 0
            Case miImageLolli.Text
                intType = 1
            Case miImageScale.Text
                intType = 2
        End Select
        ' The filter lists BMP, PNG, SVG and PPT; the returned path is "" or "Cancel" when nothing
        ' is chosen.
        strFile = FileAccessClass.FileString(FileAccessClass.FileJob.SaveAs, "Save image as ", "Bitmap (32bit) (*.bmp)|*.bmp|PNG (*.png)|*.png|Vector diagram (*.svg)|*.svg|Powerpoint slide (*.ppt)|*.ppt")
        If strFile = "" Or strFile = "Cancel" Then Exit Sub
        ' The format is chosen by the path's last three characters, case-insensitive; any other
        ' extension falls through and nothing is written.
        Select Case strFile.Substring(strFile.Length - 3).ToUpper
            Case "PNG", "BMP"
                Select Case intType
                    Case 0
                        ' For bitmaps and SVG the Labels menu check picks the labelled or plain
                        ' variant of the chosen layout; for PPT both the layout type and the file
                        ' go to PPT.
                        If miLabels.Checked Then
                            Draw_Image_Labels(strFile)
                        Else
                            Draw_Image(strFile)
                        End If
                    Case 1
                        If miLabels.Checked Then
                            Draw_Image_Lolli_Labels(strFile)
                        Else
                            Draw_Image_Lolli(strFile)
                        End If
                    Case 2
                        If miLabels.Checked Then
                            Draw_Image_Scale_Lolli_Labels(strFile)
                        Else
                            Draw_Image_Scale_Lolli(strFile)
                        End If
                End Select
            Case "PPT"
                PPT(strFile, intType)
            Case "SVG"
                Select Case intType
                    Case 0
                        If miLabels.Checked Then
                            SVG_Labels(strFile)
                        Else
                            SVG(strFile)
                        End If
                    Case 1
                        If miLabels.Checked Then
                            SVGLolli_Labels(strFile)
                        Else
                            SVGLolli(strFile)
                        End If
                    Case 2
                        If miLabels.Checked Then
                            SVGLolli_Scale_Labels(strFile)
                        Else
                            SVGLolli_Scale(strFile)
                        End If
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Returns the header's site positions as integers indexed by column, leaving index 0 at 0 so
    ''' the indexes match Spots columns 1 to the upper bound.
    ''' </summary>
    Private Function Get_Scale_Array() As Integer()
        Dim i As Integer
        Dim arIndex() As Integer
        Dim Spots(,) As String = colCpG.Item(0.ToString)
        ReDim arIndex(Spots.GetUpperBound(1))
        For i = 1 To Spots.GetUpperBound(1)
            ' CType on a non-numeric header string throws, so every header column must hold a
            ' whole number.
            arIndex(i) = CType(Spots(0, i), Integer)
        Next
        Return arIndex
    End Function
End Class

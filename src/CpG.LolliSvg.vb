' Renders the dot-and-stem chart held in colCpG as SVG text and saves it to a file, with or
' without a margin of row names and a band of site labels. Each method sizes the canvas from
' strRef and colCpG. It then walks the keyed row arrays from "1" to Count-1, reads the code in row
' iEdit of each column, and appends a stem, a circle coloured by that code, and a row rule. The
' whole document is built as one string, and the file is opened only once everything else has
' succeeded. Both methods overwrite the form fields intWidth, intHeight, btmWidth and btmHeight,
' and read strRef, iEdit, blnTwoColours and btm without changing them.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D


Partial Public Class CpG
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the chart as SVG, with names in a 196-pixel left margin and rotated site labels in an
    ''' 80-pixel band below. Any exception, such as a missing key or label, is reported in a message
    ''' box and no file is written.
    ''' </summary>
    Private Sub SVGLolli_Labels(ByVal strfile As String)
        Dim x, y, Y1, intCol As Integer
        Dim strLine, col As String
        Dim strSVG As String = ""
        Dim iRow As Integer
        Dim tmpWriter As System.IO.StreamWriter

        ' Each "CG" replaced by "C" shortens the string by one, so the difference counts
        ' non-overlapping CG pairs and intCol is that count minus one; for example "ACGTCGA" (7)
        ' becomes "ACTCA" (5), giving 2 pairs and intCol 1.
        intCol = strRef.Length - strRef.Replace("CG", "C").Length - 1
        ' Key "0" of colCpG holds the site labels rather than a drawn row, so the row count is one
        ' less than the collection size; iRow is reset to 0 before drawing starts.
        iRow = colCpG.Count - 1
        Dim strStart, strEnd As String
        Dim r As Rectangle
        Dim mseq As String(,)
        Dim strLabels As String()
        Try
            ' Names are read with the same index as the row keys, so strLabels(1) names the array
            ' under key "1"; an array too short for every row raises an exception and ends in the
            ' message box.
            strLabels = GetLabels()

            intWidth = 20
            intHeight = 20
            ' Cells are 20 pixels square, and the width is intCol+1 cells (one per CG pair) plus
            ' the 196-pixel name margin, so 2 pairs give 1*20+20+196 = 236 pixels.
            btmWidth = (intCol * intWidth) + intWidth + 196
            ' Rows take 20 pixels each, and 80 more are kept for the rotated labels; three rows
            ' give 140 pixels.
            btmHeight = (iRow * intHeight) + 80
            strStart = "<?xml version='1.0' standalone='yes' ?>" + vbCrLf + _
                "<!DOCTYPE svg PUBLIC '-//W3C//DTD SVG 20010904//EN'" + vbCrLf + _
                "'http://www.w3.org/TR/2001/REC-SVG-20010904/DTD/svg10.dtd'>" + vbCrLf + _
                "<svg xmlns='http://www.w3.org/2000/svg' width='" & btmWidth.ToString & "px' height='" & btmHeight.ToString & "px'>" + vbCrLf + _
                "<g id='oAll'>" + vbCrLf
            strEnd = " </g>" & vbCrLf & "</svg>"
            'initialise rectangle properties
            r = New Rectangle(0, 0, btm.Width, btm.Height)
            ' The rectangle takes btm's size only when it is built; that size is replaced at once
            ' by the cell size, and afterwards only its position changes.
            r.Width = intWidth
            r.Height = intHeight
            iRow = 0
            ' y is reused as half the cell width (10), the horizontal offset of each stem and
            ' circle inside its cell, and it also places the stem's lower end at top+y+9.
            y = r.Width \ 2


            ' Rows are fetched by string key in ascending order; a missing key throws and aborts
            ' the whole save.
            For x = 1 To (colCpG.Count - 1)
                mseq = colCpG.Item(x.ToString)
                'rectangle for currect gene
                r.Y = r.Height * iRow
                ' r.Y was set from the row index before this increment, so row 1 starts at 0 and
                ' row 2 at 20, and iRow now matches the label index.
                iRow = iRow + 1

                ' The name's baseline sits 15 pixels below the row top at x=10; Escape turns
                ' XML-reserved characters in the name into entities so the document stays well
                ' formed.
                strSVG = strSVG & "<text x='10' y = '" & (r.Top + 15).ToString & "' font-size = '16' fill = 'black' font-family = 'monospace'>" & System.Security.SecurityElement.Escape(strLabels(iRow)) & "</text>" & vbCrLf

                ' Column 0 of the array is not drawn; sites run from 1 to the array's upper bound
                ' in the second dimension, which can differ from the intCol+1 columns used for the
                ' canvas width.
                For y1 = 1 To mseq.GetUpperBound(1)
                    ' Site 1 starts right after the margin at x=196, site 2 at 216, and so on.
                    r.X = (r.Width) * (y1 - 1) + 196
                    ' This rule runs along the bottom edge of the row across the full canvas
                    ' width; it is emitted once per site, and every copy is identical within the
                    ' row.
                    strLine = "<line  x1='0' y1='" & (r.Top + intHeight).ToString & "' x2='" & btmWidth.ToString & "' y2='" & (r.Top + intHeight).ToString & "' stroke='black' stroke-width='1' />"
                    strSVG = strSVG & strLine & vbCrLf

                    ' The colour is chosen by the two-letter code in row iEdit, and the branches
                    ' are tried in order, so CG is always black whatever blnTwoColours is.
                    If mseq(iEdit, y1) = "CG" Then
                        col = "Black"
                        ' The stem runs from the circle centre at top+8 down to top+19, one pixel
                        ' above the row rule, and the radius-5 circle spans top+3 to top+13; for
                        ' site 1 of the first row the stem is at x=206.
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    ElseIf Not blnTwoColours And (mseq(iEdit, y1) = "CA" Or mseq(iEdit, y1) = "TG") Then
                        col = "White"
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    ElseIf mseq(iEdit, y1) = "CA" Then
                        col = "Pink"
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    ElseIf mseq(iEdit, y1) = "TG" Then
                        col = "lightblue"
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    ElseIf mseq(iEdit, y1) <> "~~" And mseq(iEdit, y1).ToUpper() <> "NN" Then      'fill, N, so fill yellow
                        col = "Yellow"
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    Else                                        'not defined, so fill gray
                        col = "Gray"
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    End If
                Next
            Next

            ' Key "0" supplies the label text from its row 0, one label per site column.
            mseq = colCpG.Item(0.ToString)
            For y1 = 1 To mseq.GetUpperBound(1)
                ' Labels start 4 pixels into each cell, at 200, 220 and so on, rather than at the
                ' stem's 206.
                r.X = (r.Width) * (y1 - 1) + 200
                ' r.Top still holds the top of the last drawn row, so the anchor sits 20 pixels
                ' below that row's rule, and rotate(90) about the anchor turns the text to read
                ' downward into the band. With three rows the anchor is at y=80 of a 140-pixel
                ' canvas, leaving 60 pixels for text.
                strSVG = strSVG & "<text transform='rotate(90," & r.Left.ToString & "," & (r.Top + 40).ToString & ")' x='" & r.Left.ToString & "' y = '" & (r.Top + 40).ToString & "' font-size = '16' fill = 'black' font-family = 'monospace' >" & mseq(0, y1) & "</text>" & vbCrLf
            Next
            ' Passing False overwrites any existing file instead of appending to it.
            tmpWriter = New System.IO.StreamWriter(strfile, False)
            tmpWriter.Write(strStart & strSVG & strEnd)
            tmpWriter.Close()
        Catch ex As Exception
            ' The exception detail is dropped, and only a fixed message is shown.
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Draws the same chart without names or site labels, so the size is exactly the grid of cells.
    ''' Any exception is reported in a message box and no file is written.
    ''' </summary>
    Private Sub SVGLolli(ByVal strfile As String)
        Dim x, y, Y1, intCol As Integer
        Dim strLine, col As String
        Dim strSVG As String = ""
        Dim iRow As Integer
        Dim tmpWriter As System.IO.StreamWriter

        ' This is the same CG-pair count as in the labelled version, so both exports have the same
        ' number of cell columns.
        intCol = strRef.Length - strRef.Replace("CG", "C").Length - 1
        iRow = colCpG.Count - 1
        Dim strStart, strEnd As String
        Dim r As Rectangle
        Dim mseq As String(,)
        Try
            intWidth = 20
            intHeight = 20
            ' There is no margin here, so 2 CG pairs give 1*20+20 = 40 pixels.
            btmWidth = (intCol * intWidth) + intWidth
            ' There is no label band, so three rows give exactly 60 pixels and the last row's rule
            ' lies on the bottom edge.
            btmHeight = (iRow * intHeight)
            strStart = "<?xml version='1.0' standalone='yes' ?>" + vbCrLf + _
                "<!DOCTYPE svg PUBLIC '-//W3C//DTD SVG 20010904//EN'" + vbCrLf + _
                "'http://www.w3.org/TR/2001/REC-SVG-20010904/DTD/svg10.dtd'>" + vbCrLf + _
                "<svg xmlns='http://www.w3.org/2000/svg' width='" & btmWidth.ToString & "px' height='" & btmHeight.ToString & "px'>" + vbCrLf + _
                "<g id='oAll'>" + vbCrLf
            strEnd = " </g>" & vbCrLf & "</svg>"
            'initialise rectangle properties
            r = New Rectangle(0, 0, btm.Width, btm.Height)
            r.Width = intWidth
            r.Height = intHeight
            iRow = 0
            y = r.Width \ 2


            ' Key "0" is skipped here too, but its labels are never drawn, so GetLabels is not
            ' called.
            For x = 1 To (colCpG.Count - 1)
                mseq = colCpG.Item(x.ToString)
                'rectangle for currect gene
                r.Y = r.Height * iRow
                iRow = iRow + 1

                For y1 = 1 To mseq.GetUpperBound(1)
                    ' Site 1 starts at x=0, so stems sit at 10, 30, 50 and so on.
                    r.X = (r.Width) * (y1 - 1)
                    strLine = "<line  x1='0' y1='" & (r.Top + intHeight).ToString & "' x2='" & btmWidth.ToString & "' y2='" & (r.Top + intHeight).ToString & "' stroke='black' stroke-width='1' />"
                    strSVG = strSVG & strLine & vbCrLf

                    If mseq(iEdit, y1) = "CG" Then
                        col = "Black"
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    ElseIf Not blnTwoColours And (mseq(iEdit, y1) = "CA" Or mseq(iEdit, y1) = "TG") Then
                        col = "White"
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    ElseIf mseq(iEdit, y1) = "CA" Then
                        col = "Pink"
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    ElseIf mseq(iEdit, y1) = "TG" Then
                        col = "lightblue"
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    ElseIf mseq(iEdit, y1) <> "~~" And mseq(iEdit, y1).ToUpper() <> "NN" Then      'fill, N, so fill yellow
                        col = "Yellow"
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    Else                                        'not defined, so fill gray
                        col = "Gray"
                        strLine = "<line  x1='" & (r.Left + y).ToString & "' y1='" & (r.Top + 5 + 3).ToString & "' x2='" & (r.Left + y).ToString & "' y2='" & (r.Top + y + 9).ToString & "' stroke='black' stroke-width='1' />"
                        strLine = strLine & "<circle  cx='" & (r.Left + y).ToString _
                                        & "' cy='" & (r.Top + +5 + 3).ToString _
                                        & "' r='5' fill='" & col & "' stroke='black' stroke-width='1' />"
                        strSVG = strSVG & strLine & vbCrLf
                    End If
                Next
            Next
            ' Nothing is written unless every row and site was built without an exception.
            tmpWriter = New System.IO.StreamWriter(strfile, False)
            tmpWriter.Write(strStart & strSVG & strEnd)
            tmpWriter.Close()
        Catch ex As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub
End Class

Imports System.Drawing.Drawing2D

Partial Public Class CpG
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Cells are 10 pixels square. Column 0 holds labels, row 0 the reference, the rows below it
    ''' the files, and the row after them the consensus. A left click reports on a cell; a right
    ''' click opens a view for it.
    ''' </summary>
    Private Sub pCpG_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pCpG.MouseDown
        '-------------------------------------Purpose------------------------------------------
        ' Handles the mouse down event for the CpG class

        'Outputs information about the bases in the map depending on which file is clicked and
        ' where on that file.


        ' Sets cell height and width to default.

        If bStop Then
            Exit Sub
        End If

        ' Any exception raised while handling the click is caught below and ignored, and the click
        ' then has no further effect. Examples are a column past the end of a row's array or a key
        ' missing from colCpG.
        Try
            ' The save routines set these shared fields to 100, so the hit test must restore the
            ' 10-pixel cell size first. A click at (35, 27) then maps to column 3, row 2.
            intWidth = 10
            intHeight = 10

            Dim blnCopy As Boolean

            If e.Button = MouseButtons.Left Then
                blnCopy = True
            End If

            Dim blnAdd As Boolean = miCon.Checked

            Dim bp As Integer
            Dim seq As Integer

            bp = e.X \ intWidth
            seq = e.Y \ intHeight
            pCell.X = bp
            pCell.Y = seq

            Dim di As String
            Dim strCpG(,) As String
            ' A row index past the last file row means the click landed on the consensus row drawn
            ' under the grid.
            If seq > colCpG.Count - 1 Then
                If bp = 0 Then
                    If MsgBox("Do you want to clear the consensus data?", MsgBoxStyle.YesNo, "Clear consensus") = MsgBoxResult.Yes Then
                        ' ReDim without Preserve empties both rows but keeps the same number of
                        ' columns, so later clicks can still index any site. If the user answers
                        ' No, the click still ends with no change.
                        ReDim strConCpGArray(1, strConCpGArray.GetUpperBound(1))
                        DrawConImage()
                        Exit Sub
                    End If
                Else
                    ' Clicking any other consensus cell blanks only that site's value.
                    strConCpGArray(1, bp) = ""
                    DrawConImage()
                End If
                Exit Sub
            End If

            ' Columns from 1 on hold sites. In each file's array, row 0 holds the site position
            ' (empty when the site was not found), row 1 the value reported to the user and row 2
            ' the value copied to the consensus. Element (1, 0) holds the file name and (0, 0) its
            ' path.
            If bp >= 1 And seq <> 0 Then
                strCpG = colCpG.Item(seq.ToString)
                If strCpG(0, bp) = "" Then
                    di = "In file: " & strCpG(1, 0) & " CpG number " & bp.ToString & " was not found."
                    ' Converting the empty position to Integer would fail, so a missing site
                    ' cannot be opened in a viewer. It is always treated as a left click.
                    blnCopy = True
                    ' A missing site is copied into the consensus with either button, but a found
                    ' site only with the left button.
                    If blnAdd Then
                        strConCpGArray(0, bp) = bp.ToString
                        strConCpGArray(1, bp) = strCpG(2, bp)
                    End If
                Else
                    di = "In file: " & strCpG(1, 0) & " CpG number " & bp.ToString & " is " & strCpG(1, bp) & "."
                    If blnAdd And blnCopy Then
                        strConCpGArray(0, bp) = bp.ToString
                        strConCpGArray(1, bp) = strCpG(2, bp)
                    End If
                End If
                If blnCopy Then
                    lblInfo.Text = di
                    If bMask Then
                        cmiEdit.Show(pCpG, e.X, e.Y)
                    End If
                Else
                    ' Alignments are keyed from "0" while colCpG key "0" holds the reference,
                    ' hence the one-row shift.
                    Dim al As Alignment = CType(colAlign.Item((seq - 1).ToString), Alignment)
                    ' Text-based sequences always get a modal answer form. Other types get the
                    ' answer form only when bText is set, and the alignment's own view otherwise.
                    If al.Type = Alignment.Sequence_Type.text Then
                        Dim f As New Answer(al.Query, al.Ref, CType(strCpG(0, bp), Integer))
                        f.Text = di
                        f.ShowDialog()
                    Else
                        If bText Then
                            Dim f As New Answer(al.Query, al.Ref, CType(strCpG(0, bp), Integer))
                            f.Text = di
                            f.Show()
                        Else
                            al.CreateView(CType(strCpG(0, bp), Integer))
                        End If
                    End If
                End If
            ElseIf seq = 0 And bp > -1 Then
                ' Row 0 of colCpG is the reference, and its first array row holds each site's
                ' position in base pairs.
                strCpG = colCpG.Item("0")
                If seq = 0 And bp = 0 Then
                    di = sCount
                Else
                    di = "This CpG is number " & bp.ToString & " in the reference sequence and is found at position " & strCpG(0, bp) & " bp."
                End If
                lblInfo.Text = di
            ElseIf seq > 0 And bp = 0 Then
                ' Column 0 is the label column: a left click reports base content, a right click
                ' offers the trace.
                If blnCopy Then
                    Dim al As Alignment = CType(colAlign.Item((seq - 1).ToString), Alignment)
                    strCpG = colCpG.Item(seq.ToString)
                    di = "This sequence is from file " & strCpG(1, 0) & "." & vbCrLf & "It contains " & al.Percent_C.ToString & "% C and " & al.Percent_G.ToString & "% G"
                    lblInfo.Text = di
                Else
                    strCpG = colCpG.Item(seq.ToString)

                    ' Files ending in "txt" get no trace offer. A path shorter than three
                    ' characters throws here and ends the click.
                    If strCpG(0, 0).Substring(strCpG(0, 0).Length - 3).ToLower <> "txt" Then

                        If MsgBox("Do you want to view the trace image for this sequence?", MsgBoxStyle.YesNo, "View trace") = MsgBoxResult.Yes Then
                            ' The same TracePicture instance is reused for every trace.
                            frmMain.OpenFile(strCpG(0, 0))
                            frmMain.ShowDialog()
                        End If
                    End If
                End If
            End If
            ' In consensus mode the consensus row is redrawn after every handled click.
            If blnAdd Then
                DrawConImage()

            End If
        Catch ex As Exception
        End Try
    End Sub


#Region "Private Methods"
    ''' <summary>
    ''' Saves the square grid with an 880-pixel row label margin and a 400-pixel column label strip.
    ''' A failure while drawing or saving is reported in a message box.
    ''' </summary>
    Private Sub Draw_Image_Labels(ByVal strfile As String)
        '-------------------------------------Purpose------------------------------------------
        ' Sub diagrams the sequences of input sequences intially reading them from a collection and then
        ' drawing everything onto a bitmap and saving this bitmap as an image.

        ' Variable Starting.
        ' Boolean variables for the colour of the CpG and TpG.
        ' integer variables for the height and width of the bitmap.
        ' i is the counter for the rows and j is the counter for the columns.
        ' rectangle is a rectangle which is drawn to the bitmap as a different colour for the CpG and TpG.
        '---------------------------------------------------------------------------------------

        'Set height and width of bitmap.
        ' Set the relative height and width of each file.
        Dim iColumnNumber As Integer = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim iRowCount As Integer = colCpG.Count - 1
        Dim j, i As Integer
        'Tries to draw to the bitmap and saves it, catches error if any arrise.
        Try


            ' Gets the labels for the rows.
            Dim strCpG() As String = GetLabels()

            intWidth = 100
            intHeight = 100
            ' iColumnNumber counts the "CG" pairs in strRef less one, because each "CG" replaced
            ' by "C" shortens the string by one; three pairs give 2. The bitmap holds
            ' iColumnNumber + 1 columns of 100 pixels plus the 880-pixel label margin, so three
            ' pairs give 1180 pixels.
            btmWidth = (iColumnNumber * intWidth) + intWidth + 880
            ' The extra 400 pixels at the bottom hold the vertical site labels from the reference
            ' row. Four file rows give 800 pixels.
            btmHeight = iRowCount * intHeight + 400

            ' Set the bitmap to the required height.
            btm = New System.Drawing.Bitmap(btmWidth, btmHeight, Imaging.PixelFormat.Format32bppRgb)

            ' Sets the graphics component to show that the diagram is being drawn on the bitmap.
            Dim g As Graphics = Graphics.FromImage(btm)

            'Set colours to use when drawing the image.
            Dim bGray As New SolidBrush(Color.Gray)
            Dim bBlack As New SolidBrush(Color.Black)
            Dim bWhite As New SolidBrush(Color.White)
            Dim bPaleGreen As New SolidBrush(Color.PaleGreen)
            Dim bPink As New SolidBrush(Color.Pink)
            Dim bYellow As New SolidBrush(Color.Yellow)

            Dim fontSize As New Font(FontFamily.GenericMonospace, 75)
            Dim fontSize2 As New Font(FontFamily.GenericMonospace, 75)

            Dim sft As New StringFormat
            sft.FormatFlags = StringFormatFlags.DirectionVertical
            ' Only the grid area is painted gray. The label margin and label strip stay white, and
            ' sites that get no fill show as gray cells.
            Dim rect As New Rectangle(880, 0, btm.Width - 880, btm.Height - 400)
            g.Clear(Color.White)
            g.FillRectangle(bGray, rect)

            rect.Width = intWidth
            rect.Height = intHeight
            ' From here iRowCount is the zero-based drawing row, one less than the colCpG key.
            iRowCount = 0
            Dim strCpGArray(,) As String = colCpG.Item((0).ToString)

            For j = 1 To strCpGArray.GetUpperBound(1)
                rect.X = (rect.Width * (j - 1)) + 880
                ' Reference positions are written top to bottom in the label strip, shifted 30
                ' pixels left of each column's edge.
                g.DrawString(strCpGArray(0, j), fontSize, Brushes.Black, rect.X - 30, btmHeight - 395, sft)
            Next j
            rect.X = 0

            'Checks every row in the dataset.
            For i = 1 To colCpG.Count - 1
                ' Sets the string array equal to the row we are currently on.
                strCpGArray = colCpG.Item(i.ToString)
                ' Sets the Y coordinate of the CpG/NCpG rectangle.
                rect.Y = rect.Height * iRowCount
                ' Add one to the current row count.
                iRowCount += 1

                'Checks every column in the dataset.
                g.DrawString(strCpG(i), fontSize, Brushes.Black, 4, rect.Y)
                ' strCpG from GetLabels is indexed by the same row number as the colCpG key.
                For j = 1 To strCpGArray.GetUpperBound(1)
                    'Sets the X coordinate of the CpG/NCpG rectangle.
                    rect.X = (rect.Width * (j - 1)) + 880


                    'Checks what's in the part of the dataset, checks for CG and if it's
                    ' found then draw it to the bitmap.
                    If strCpGArray(iEdit, j) = "CG" Then
                        'Draws it to the bitmap.
                        g.FillRectangle(bBlack, rect)
                    ElseIf Not blnTwoColours And (strCpGArray(iEdit, j) = "CA" Or strCpGArray(iEdit, j) = "TG") Then
                        g.FillRectangle(bWhite, rect)

                    ElseIf strCpGArray(iEdit, j) = "CA" Then
                        'Draws it to the bitmap.
                        g.FillRectangle(bPink, rect)
                        ' Checks what's in the part of the dataset, checks for CA and if it's
                        ' found then draw it to the bitmap.
                    ElseIf strCpGArray(iEdit, j) = "TG" Then
                        'Draws it to the bitmap.
                        g.FillRectangle(bPaleGreen, rect)
                    ElseIf Not (strCpGArray(iEdit, j) = "~~" Or strCpGArray(iEdit, j).ToUpper = "NN") Then
                        g.FillRectangle(bYellow, rect)

                    End If 'End if conditional for CA and TG.
                Next j
            Next i
            Dim p As New Pen(Color.Black, 10)

            rect.Width = pCpG.Width
            rect.Height = pCpG.Height
            ' Vertical lines run from x = 880 in 100-pixel steps, and the last one falls on the
            ' right edge of the bitmap.
            For i = 0 To iColumnNumber + 1
                g.DrawLine(p, (intWidth * i) + 880, 0, (intWidth * i) + 880, btm.Height)
            Next
            ' Horizontal lines mark the top of each file row and the top of the label strip.
            For i = 0 To colCpG.Count - 1
                g.DrawLine(p, 0, intHeight * i, btm.Width, intHeight * i)
            Next
            ' Saves the bitmap as the filename.
            btm.Save(strfile)
        Catch exp As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub


    ''' <summary>
    ''' Saves the square grid without labels; a failure is reported in a message box.
    ''' </summary>
    Private Sub Draw_Image(ByVal strfile As String)
        '-------------------------------------Purpose------------------------------------------
        ' Sub diagrams the sequences of input sequences intially reading them from a collection and then
        ' drawing everything onto a bitmap and saving this bitmap as an image.

        ' Variable Starting.
        ' Boolean variables for the colour of the CpG and TpG.
        ' integer variables for the height and width of the bitmap.
        ' i is the counter for the rows and j is the counter for the columns.
        ' rectangle is a rectangle which is drawn to the bitmap as a different colour for the CpG and TpG.
        '---------------------------------------------------------------------------------------

        'Set height and width of bitmap.
        ' Set the relative height and width of each file.
        Dim iColumnNumber As Integer = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim iRowCount As Integer = colCpG.Count - 1
        Dim j, i As Integer
        'Tries to draw to the bitmap and saves it, catches error if any arrise.
        Try
            intWidth = 100
            intHeight = 100
            ' This is the same layout without the label margin or strip; three "CG" pairs give a
            ' 300-pixel-wide bitmap.
            btmWidth = (iColumnNumber * intWidth) + intWidth
            btmHeight = iRowCount * intHeight
            ' Set the bitmap to the required height.
            btm = New System.Drawing.Bitmap(btmWidth, btmHeight, Imaging.PixelFormat.Format32bppRgb)
            ' Sets the graphics component to show that the diagram is being drawn on the bitmap.
            Dim g As Graphics = Graphics.FromImage(btm)
            'Set colours to use when drawing the image.
            Dim bGray As New SolidBrush(Color.Gray)
            Dim bBlack As New SolidBrush(Color.Black)
            Dim bWhite As New SolidBrush(Color.White)
            Dim bPaleGreen As New SolidBrush(Color.PaleGreen)
            Dim bPink As New SolidBrush(Color.Pink)
            Dim bYellow As New SolidBrush(Color.Yellow)

            ' Here the whole bitmap is painted gray, since there is no label area.
            Dim rect As New Rectangle(0, 0, btm.Width, btm.Height)
            g.FillRectangle(bGray, rect)
            rect.Width = intWidth
            rect.Height = intHeight
            iRowCount = 0
            Dim strCpGArray(,) As String
            'Checks every row in the dataset.
            For i = 1 To colCpG.Count - 1
                ' Sets the string array equal to the row we are currently on.
                strCpGArray = colCpG.Item(i.ToString)
                ' Sets the Y coordinate of the CpG/NCpG rectangle.
                rect.Y = rect.Height * iRowCount
                ' Add one to the current row count.
                iRowCount += 1
                'Checks every column in the dataset.
                For j = 1 To strCpGArray.GetUpperBound(1)
                    'Sets the X coordinate of the CpG/NCpG rectangle.
                    rect.X = rect.Width * (j - 1)


                    'Checks what's in the part of the dataset, checks for CG and if it's
                    ' found then draw it to the bitmap.
                    If strCpGArray(iEdit, j) = "CG" Then
                        'Draws it to the bitmap.
                        g.FillRectangle(bBlack, rect)
                    ElseIf Not blnTwoColours And (strCpGArray(iEdit, j) = "CA" Or strCpGArray(iEdit, j) = "TG") Then
                        g.FillRectangle(bWhite, rect)
                    ElseIf strCpGArray(iEdit, j) = "CA" Then
                        'Draws it to the bitmap.
                        g.FillRectangle(bPink, rect)
                        ' Checks what's in the part of the dataset, checks for CA and if it's
                        ' found then draw it to the bitmap.
                    ElseIf strCpGArray(iEdit, j) = "TG" Then
                        'Draws it to the bitmap.
                        g.FillRectangle(bPaleGreen, rect)
                    ElseIf Not (strCpGArray(iEdit, j) = "~~" Or strCpGArray(iEdit, j).ToUpper = "NN") Then
                        g.FillRectangle(bYellow, rect)

                    End If
                Next j
            Next i
            Dim p As New Pen(Color.Black, 10)
            rect.Width = pCpG.Width
            rect.Height = pCpG.Height
            For i = 0 To iColumnNumber + 1
                g.DrawLine(p, intWidth * i, 0, intWidth * i, btm.Height)
            Next
            For i = 0 To colCpG.Count
                g.DrawLine(p, 0, intHeight * i, btm.Width, intHeight * i)
            Next
            ' Saves the bitmap as the filename.
            btm.Save(strfile)
        Catch exp As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the lollipop grid with row and column labels; a failure is reported in a message box.
    ''' </summary>
    Private Sub Draw_Image_Lolli_Labels(ByVal strfile As String)
        '-------------------------------------Purpose------------------------------------------
        ' Sub diagrams the sequences of input sequences intially reading them from a collection and then
        ' drawing everything onto a bitmap and saving this bitmap as an image.

        ' Variable Starting.
        ' Boolean variables for the colour of the CpG and TpG.
        ' integer variables for the height and width of the bitmap.
        ' i is the counter for the rows and j is the counter for the columns.
        ' rectangle is a rectangle which is drawn to the bitmap as a different colour for the CpG and TpG.
        '---------------------------------------------------------------------------------------

        'Set height and width of bitmap.
        ' Set the relative height and width of each file.
        Dim iColumnNumber As Integer = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim iRowCount As Integer = colCpG.Count - 1
        Dim j, i, halfWidth As Integer
        'Tries to draw to the bitmap and saves it, catches error if any arrise.
        Try


            ' Gets the labels for the rows.
            Dim strCpG() As String = GetLabels()

            intWidth = 100
            intHeight = 100
            btmWidth = (iColumnNumber * intWidth) + intWidth + 880
            btmHeight = iRowCount * intHeight + 400

            ' Set the bitmap to the required height.
            btm = New System.Drawing.Bitmap(btmWidth, btmHeight, Imaging.PixelFormat.Format32bppRgb)

            ' Sets the graphics component to show that the diagram is being drawn on the bitmap.
            Dim g As Graphics = Graphics.FromImage(btm)

            'Set colours to use when drawing the image.
            Dim bGray As New SolidBrush(Color.Gray)
            Dim bBlack As New SolidBrush(Color.Black)
            Dim bWhite As New SolidBrush(Color.White)
            Dim bPaleGreen As New SolidBrush(Color.PaleGreen)
            Dim bPink As New SolidBrush(Color.Pink)
            Dim bYellow As New SolidBrush(Color.Yellow)
            Dim p As New Pen(Color.Black, 10)

            Dim fontSize As New Font(FontFamily.GenericMonospace, 75)
            Dim fontSize2 As New Font(FontFamily.GenericMonospace, 75)

            Dim sft As New StringFormat
            sft.FormatFlags = StringFormatFlags.DirectionVertical
            Dim rect As New Rectangle(880, 0, btm.Width - 880, btm.Height - 400)
            g.Clear(Color.White)
            ' The lollipop grid has a white background and no vertical lines; only the rows are
            ' separated.
            g.FillRectangle(bWhite, rect)

            rect.Width = intWidth
            rect.Height = intHeight
            iRowCount = 0
            Dim strCpGArray(,) As String = colCpG.Item((0).ToString)

            For j = 1 To strCpGArray.GetUpperBound(1)
                rect.X = (rect.Width * (j - 1)) + 880
                g.DrawString(strCpGArray(0, j), fontSize, Brushes.Black, rect.X - 30, btmHeight - 395, sft)
            Next j
            ' Each lollipop head is a 50 by 50 circle. Shifting it by a quarter cell (25 pixels)
            ' centres it in the 100-pixel column, and the stem at rect2.X + halfWidth runs down
            ' the column's middle. For column 3 the head spans x = 1105 to 1155 and the stem sits
            ' at x = 1130.
            Dim rect2 As New Rectangle(0, 0, rect.Width \ 2, rect.Height \ 2)
            halfWidth = rect.Width \ 4
            'Checks every row in the dataset.
            For i = 1 To colCpG.Count - 1
                ' Sets the string array equal to the row we are currently on.
                strCpGArray = colCpG.Item(i.ToString)
                ' Sets the Y coordinate of the CpG/NCpG rectangle.
                rect.Y = rect.Height * iRowCount

                ' The head spans 20 to 70 pixels below the row top, and the stem runs from 30
                ' pixels down to the row bottom.
                rect2.Y = rect.Y + 20
                ' Add one to the current row count.
                iRowCount += 1
                g.DrawString(strCpG(i), fontSize, Brushes.Black, 4, rect.Y + 2)
                'Checks every column in the dataset.
                For j = 1 To strCpGArray.GetUpperBound(1)

                    'Sets the X coordinate of the CpG/NCpG rectangle.
                    rect2.X = (rect.Width * (j - 1)) + halfWidth + 880


                    'Checks what's in the part of the dataset, checks for CG and if it's
                    ' found then draw it to the bitmap.
                    If strCpGArray(iEdit, j) = "CG" Then
                        'Draws it to the bitmap.
                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)


                        ' The stem is drawn before the head, so the filled head covers the stem's
                        ' upper end.
                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bBlack, rect2)
                    ElseIf Not blnTwoColours And ((strCpGArray(iEdit, j) = "CA") Or (strCpGArray(iEdit, j) = "TG")) Then
                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)

                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bWhite, rect2)
                    ElseIf strCpGArray(iEdit, j) = "CA" Then
                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)

                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bPink, rect2)
                        'Draws it to the bitmap.
                        ' Checks what's in the part of the dataset, checks for CA and if it's
                        ' found then draw it to the bitmap.
                    ElseIf strCpGArray(iEdit, j) = "TG" Then
                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)

                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bPaleGreen, rect2)
                        'Draws it to the bitmap.
                    ElseIf Not (strCpGArray(iEdit, j) = "~~" Or strCpGArray(iEdit, j).ToUpper = "NN") Then
                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)

                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bYellow, rect2)
                    Else
                        ' "~~" and "NN" sites are still drawn as lollipops, filled gray rather
                        ' than left empty.
                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)
                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bGray, rect2)
                    End If 'End if conditional for CA and TG.
                Next j
            Next i

            p.Width = 10
            rect.Width = pCpG.Width
            rect.Height = pCpG.Height
            ' Horizontal lines mark the top of each file row and the top of the label strip.
            For i = 0 To colCpG.Count - 1
                g.DrawLine(p, 0, intHeight * i, btm.Width, intHeight * i)
            Next
            ' Saves the bitmap as the filename.
            btm.Save(strfile)
        Catch exp As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the lollipop grid without labels; a failure is reported in a message box.
    ''' </summary>
    Private Sub Draw_Image_Lolli(ByVal strfile As String)
        '-------------------------------------Purpose------------------------------------------
        ' Sub diagrams the sequences of input sequences intially reading them from a collection and then
        ' drawing everything onto a bitmap and saving this bitmap as an image.

        ' Variable Starting.
        ' Boolean variables for the colour of the CpG and TpG.
        ' integer variables for the height and width of the bitmap.
        ' i is the counter for the rows and j is the counter for the columns.
        ' rectangle is a rectangle which is drawn to the bitmap as a different colour for the CpG and TpG.
        '---------------------------------------------------------------------------------------

        'Set height and width of bitmap.
        ' Set the relative height and width of each file.
        Dim iColumnNumber As Integer = strRef.Length - strRef.Replace("CG", "C").Length - 1
        Dim iRowCount As Integer = colCpG.Count - 1
        Dim j, i, halfWidth As Integer
        'Tries to draw to the bitmap and saves it, catches error if any arrise.
        Try
            intWidth = 100
            intHeight = 100
            btmWidth = (iColumnNumber * intWidth) + intWidth
            btmHeight = iRowCount * intHeight
            ' Set the bitmap to the required height.
            btm = New System.Drawing.Bitmap(btmWidth, btmHeight, Imaging.PixelFormat.Format32bppRgb)
            ' Sets the graphics component to show that the diagram is being drawn on the bitmap.
            Dim g As Graphics = Graphics.FromImage(btm)
            'Set colours to use when drawing the image.
            Dim bGray As New SolidBrush(Color.Gray)
            Dim bBlack As New SolidBrush(Color.Black)
            Dim bWhite As New SolidBrush(Color.White)
            Dim bPaleGreen As New SolidBrush(Color.PaleGreen)
            Dim bPink As New SolidBrush(Color.Pink)
            Dim bYellow As New SolidBrush(Color.Yellow)
            Dim p As New Pen(Color.Black, 10)
            Dim rect As New Rectangle(0, 0, btm.Width, btm.Height)
            g.FillRectangle(bWhite, rect)
            rect.Width = intWidth
            rect.Height = intHeight
            iRowCount = 0
            Dim rect2 As New Rectangle(0, 0, rect.Width \ 2, rect.Height \ 2)
            ' The same 25-pixel offset applies: for column 1 the head spans x = 25 to 75 and the
            ' stem sits at x = 50.
            halfWidth = rect.Width \ 4
            Dim strCpGArray(,) As String
            'Checks every row in the dataset.
            For i = 1 To colCpG.Count - 1
                ' Sets the string array equal to the row we are currently on.
                strCpGArray = colCpG.Item(i.ToString)
                ' Sets the Y coordinate of the CpG/NCpG rectangle.
                rect.Y = rect.Height * iRowCount

                rect2.Y = rect.Y + 20
                ' Add one to the current row count.
                iRowCount += 1
                'Checks every column in the dataset.
                For j = 1 To strCpGArray.GetUpperBound(1)
                    'Sets the X coordinate of the CpG/NCpG rectangle.
                    rect2.X = (rect.Width * (j - 1)) + halfWidth

                    'Checks what's in the part of the dataset, checks for CG and if it's
                    ' found then draw it to the bitmap.
                    If strCpGArray(iEdit, j) = "CG" Then
                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)

                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bBlack, rect2)
                    ElseIf Not blnTwoColours And (strCpGArray(iEdit, j) = "CA" Or strCpGArray(iEdit, j) = "TG") Then
                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)

                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bWhite, rect2)
                    ElseIf strCpGArray(iEdit, j) = "CA" Then

                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)


                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bPink, rect2)
                        'Draws it to the bitmap.
                        ' Checks what's in the part of the dataset, checks for CA and if it's
                        ' found then draw it to the bitmap.
                    ElseIf strCpGArray(iEdit, j) = "TG" Then

                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)


                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bPaleGreen, rect2)
                        'Draws it to the bitmap.
                    ElseIf Not (strCpGArray(iEdit, j) = "~~" Or strCpGArray(iEdit, j).ToUpper = "NN") Then

                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)


                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bYellow, rect2)
                    Else

                        g.DrawLine(p, rect2.X + halfWidth, rect.Y + 30, rect2.X + halfWidth, rect.Y + rect.Height)
                        g.DrawEllipse(p, rect2)
                        g.FillEllipse(bGray, rect2)

                    End If
                Next j
            Next i

            p.Width = 10
            rect.Width = pCpG.Width
            rect.Height = pCpG.Height
            ' Here the lines are drawn along the bottom of each row.
            For i = 1 To colCpG.Count
                g.DrawLine(p, 0, intHeight * i, btm.Width, intHeight * i)
            Next
            ' Saves the bitmap as the filename.
            btm.Save(strfile)
        Catch exp As Exception
            MsgBox("Could not save the image.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub

#End Region 'End of subs.

End Class

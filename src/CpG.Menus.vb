' Exports, draws and saves the CpG results held by this form, manages the hand edits made to them,
' and forwards other menu commands to frmMain. Shared state is colCpG, whose arrays are keyed by
' the strings "0", "1" and so on; in each array, index 1 of the first dimension holds the called
' dinucleotide, index 2 holds its edited copy, and element (1, 0) holds the sample name. strRef
' supplies the reference sequence and strConCpGArray supplies the consensus calls. Long forwarded
' commands set bStop, and most handlers return at once while it is set. Turning the consensus view
' on grows the form by 10 pixels, so every path that clears miCon must take the same 10 pixels
' back.
Option Explicit On 
Partial Public Class CpG
    Inherits System.Windows.Forms.Form

    Private Sub miText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miText.Click
        If bStop = True Then Exit Sub
        Dim intPos, intCpG, intCols, intRows, intCount As Integer
        Dim strComplement, strText, strRow, strSave, strCpGRef As String
        Dim strCpG(,) As String

        'Set file name
        strSave = FileAccessClass.FileString(FileAccessClass.FileJob.SaveAs, "Save CpG data as", "data file (*.txt)|*.txt")
        ' An empty result or the literal "Cancel" is treated as no file chosen, so nothing is
        ' written.
        If strSave = "" Or strSave = "Cancel" Then Exit Sub

        'Make complimentry strings
        ' Two spare spaces let the three-character label test below run at the last two bases.
        strComplement = Space(strRef.Length + 2)    'String indicating position
        strRow = strComplement  'String indicating row number
        strCpGRef = ""
        strText = ""

        'Replace CpG marker in the complement string with the position number
        Do
            ' The search is case-insensitive, and each hit gets the next running number, so the
            ' labels count CpG sites from 1 in reference order.
            intPos = strRef.ToUpper.IndexOf("CG", intPos)
            If intPos <> -1 Then
                intCpG += 1
                ' A label is written on the first label line unless an earlier label still runs
                ' into these three columns. In that case it goes on the second line. For example,
                ' "12," at position 10 fills 10 to 12, so a CpG at 12 is labelled on strRow
                ' instead.
                If strComplement.Substring(intPos, 3).Trim = "" Then
                    ' Insert only lengthens the string after an earlier label, so the new label
                    ' still starts at the absolute index of its CpG.
                    strComplement = strComplement.Insert(intPos, intCpG.ToString & ",")
                Else
                    strRow = strRow.Insert(intPos, intCpG.ToString & ",")
                End If
            End If
            ' After a hit, the next search starts one past the C. After a miss, IndexOf gave -1,
            ' this makes it 0, and that ends the loop.
            intPos += 1
        Loop Until intPos = 0

        'Set output file length
        strComplement = strComplement.Substring(0, strRef.Length)
        strRow = strRow.Substring(0, strRef.Length)

        'Set first column
        strCpG = CType(colCpG.Item(0.ToString), String(,))
        ' The header line numbers the CpG columns from 1 up to the second-dimension bound of item
        ' "0".
        For intRows = 1 To strCpG.GetUpperBound(1)
            strCpGRef &= intRows.ToString & vbTab
        Next
        strCpGRef &= vbCrLf

        'Make strings for data output
        For intCols = 1 To colCpG.Count - 1
            strCpG = CType(colCpG.Item(intCols.ToString), String(,))
            intCount += 1

            'Set first column
            For intRows = 1 To strCpG.GetUpperBound(1)
                ' iEdit is 1 or 2, as set by miImageEdits, so the table exports either the called
                ' values or the edited ones.
                strCpGRef &= strCpG(iEdit, intRows).ToUpper & vbTab
            Next

            'Insert end text column
            strCpGRef &= strCpG(1, 0) & vbCrLf
        Next

        'Adds missing data to the text file
        strCpGRef = strCpGRef.Replace("NN", "~~")
        ' The sequence is written in blocks of 50 bases: the first label line, then the second
        ' label line, each only if it has a label in that block, then the bases and a blank line.
        ' For a 120-base reference, the loop writes blocks at 0 and 50 and leaves intPos at 100
        ' for the tail.
        For intPos = 0 To strRow.Length - 50 Step 50
            If strComplement.Substring(intPos, 50).Trim <> "" Then
                strText &= strComplement.Substring(intPos, 50) & vbCrLf
            End If
            If strRow.Substring(intPos, 50).Trim <> "" Then
                strText &= strRow.Substring(intPos, 50) & vbCrLf
            End If
            ' Inside the loop this always holds, because strRow was cut to strRef.Length.
            If intPos < strRef.Length Then
                strText &= strRef.Substring(intPos, 50) & vbCrLf & vbCrLf
            End If
        Next

        ' After the loop, intPos is the first position not covered by a full block. When the
        ' length is an exact multiple of 50, Substring returns an empty string here.
        If strComplement.Substring(intPos).Trim <> "" Then
            strText &= strComplement.Substring(intPos) & vbCrLf
        End If
        If strRow.Substring(intPos).Trim <> "" Then
            strText &= strRow.Substring(intPos) & vbCrLf
        End If
        ' This skips writing an empty reference tail when the length divides by 50.
        If intPos < strRef.Length Then
            strText &= strRef.Substring(intPos) & vbCrLf & vbCrLf
        End If

        ' The tab-separated table comes first, then a heading, then the labelled sequence blocks.
        strText = strCpGRef & vbCrLf & vbCrLf & "CpG position relative to the reference sequence" & vbCrLf & vbCrLf & strText
        ' Passing False to the StreamWriter overwrites any existing file instead of appending to
        ' it.
        Dim srtFile As New IO.StreamWriter(strSave, False)
        srtFile.Write(strText)
        srtFile.Close()
    End Sub

    'Consensus data display
    Private Sub miCon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCon.Click
        If bStop = True Then Exit Sub
        ' Switching the consensus view either way turns edit-marker mode off.
        miCon.Checked = Not miCon.Checked
        miEdit.Checked = False
        bMask = False
        If miCon.Checked = True Then
            ' The 10 pixels match one cell height in DrawConImage. They must be removed again
            ' whenever miCon is unchecked.
            Me.Height = Me.Height + 10
            DrawConImage()
        Else
            Me.Height = Me.Height - 10
        End If
    End Sub
    Private Sub DrawConImage()
        'Draws the image of the consensus data on the form

        Dim g As Graphics

        ' Each "CG" is replaced by a single character, so the drop in length is the number of CpG
        ' sites. For example, "ACGTCG" becomes "ACTC", which gives 2. This count is
        ' case-sensitive.
        Dim intBases As Integer = Me.strRef.Length - Me.strRef.Replace("CG", "C").Length
        Dim intCpG As Integer = colCpG.Count
        Dim intRow As Integer

        intWidth = 10
        intHeight = 10

        ' There is one 10-pixel column per CpG plus a leading column, and one row per colCpG item
        ' plus one. That leaves a top row, a row for each sample from item "1" onward, and a
        ' bottom consensus row.
        btmWidth = CType(intBases * intWidth + intWidth, Integer)
        btmHeight = CType(intCpG * intHeight + intHeight, Integer)

        btm = New Bitmap(btmWidth, btmHeight, Imaging.PixelFormat.Format32bppRgb)

        g = Graphics.FromImage(btm)

        'Pens to draw the CpG cells
        Dim brGray As SolidBrush = New SolidBrush(Color.Gray)
        Dim brBlack As SolidBrush = New SolidBrush(System.Drawing.Color.Black)
        Dim brWhite As SolidBrush = New SolidBrush(Color.White)
        Dim brYellow As SolidBrush = New SolidBrush(Color.Yellow)
        Dim brGreen As SolidBrush = New SolidBrush(Color.PaleGreen)
        Dim brPink As SolidBrush = New SolidBrush(Color.Pink)
        Dim brLight As SolidBrush = New SolidBrush(Color.LightBlue)
        Dim intCol, intColMax As Integer
        Dim strCpG(,) As String


        ' The rectangle takes the picture box size, which may differ from the bitmap; anything
        ' outside the bitmap is clipped.
        Dim rectCell As New Rectangle(0, 0, Me.pCpG.Width, Me.pCpG.Height) 'Rectangle that defines the individual base and CpG cells
        Dim rectMask As New Rectangle(0, 0, 7, 7) 'Rectangle that defines the Editting marker

        'Draw background
        g.FillRectangle(brLight, rectCell)

        'Shift rectangle start point by one cell in the X and Y direction and draw the reference sequence
        rectCell.X = rectCell.X + intHeight
        rectCell.Y = rectCell.Y + intWidth

        ' The gray fill starts one cell in, so the top row and left column stay light blue. Gray
        ' shows through wherever no colour is drawn later.
        g.FillRectangle(brGray, rectCell)

        rectCell.Width = intWidth
        rectCell.Height = intHeight

        'Draw the CpG data from the other wells
        intRow = 0
        ' Item "0" is not drawn. Sample n is drawn in row n, at Y = 10 * n.
        For intCol = 1 To colCpG.Count - 1
            strCpG = CType(colCpG.Item(intCol.ToString), String(,))

            rectCell.Y = rectCell.Height * (intRow) + intHeight
            rectMask.Y = rectCell.Y
            intRow += 1
            ' The consensus row later uses this bound, taken from the last sample array drawn. It
            ' stays 0 when there are no samples.
            intColMax = strCpG.GetUpperBound(1)

            For intColCpG As Integer = 1 To strCpG.GetUpperBound(1)
                ' Colours: CG is black. CA and TG are both white unless two-colour mode is on, in
                ' which case CA is pink and TG is green. Any other value is yellow, except "~~"
                ' and "NN", which leave the gray background showing.
                rectCell.X = rectCell.Width * (intColCpG - 1) + intWidth

                'Select colour
                If strCpG(1, intColCpG) = "CG" Then
                    g.FillRectangle(brBlack, rectCell)
                ElseIf blnTwoColours = False And (strCpG(1, intColCpG) = "CA" Or strCpG(1, intColCpG) = "TG") Then
                    g.FillRectangle(brWhite, rectCell)
                ElseIf strCpG(1, intColCpG) = "CA" Then
                    g.FillRectangle(brPink, rectCell)
                ElseIf strCpG(1, intColCpG) = "TG" Then
                    g.FillRectangle(brGreen, rectCell)
                ElseIf strCpG(1, intColCpG) <> "~~" And strCpG(1, intColCpG).ToUpper <> "NN" Then
                    g.FillRectangle(brYellow, rectCell)
                End If

                'Draw other row data in cell if different to original data row
                If strCpG(1, intColCpG) <> strCpG(2, intColCpG) Then
                    ' When the edited value differs from the called one, a 7 by 7 outlined marker
                    ' in the edited value's colour is drawn at the cell's top-left corner.
                    rectMask.X = rectCell.X

                    'Select colour
                    If strCpG(2, intColCpG) = "CG" Then
                        g.FillRectangle(brBlack, rectMask)
                        g.DrawRectangle(Pens.Black, rectMask)
                    ElseIf blnTwoColours = False And (strCpG(2, intColCpG) = "CA" Or strCpG(2, intColCpG) = "TG") Then
                        g.FillRectangle(brWhite, rectMask)
                        g.DrawRectangle(Pens.Black, rectMask)
                    ElseIf strCpG(2, intColCpG) = "CA" Then
                        g.FillRectangle(brPink, rectMask)
                        g.DrawRectangle(Pens.Black, rectMask)
                    ElseIf strCpG(2, intColCpG) = "TG" Then
                        g.FillRectangle(brGreen, rectMask)
                        g.DrawRectangle(Pens.Black, rectMask)
                    ElseIf strCpG(2, intColCpG) <> "~~" And strCpG(2, intColCpG).ToUpper <> "NN" Then
                        g.FillRectangle(brYellow, rectMask)
                        g.DrawRectangle(Pens.Black, rectMask)
                    Else 'If edit mode add outline to cell.
                        ' A marker for "~~" or "NN", or a lower-case "nn", is gray, so the edit
                        ' still shows.
                        g.FillRectangle(brGray, rectMask)
                        g.DrawRectangle(Pens.Black, rectMask)
                    End If
                End If
            Next
        Next

        'Draw consensus data
        rectCell.Y = btmHeight - intHeight
        ' The consensus row is the last bitmap row, Y = btmHeight - 10, and it uses the same
        ' colour rules as the samples.
        For intColCpG As Integer = 1 To intColMax
            rectCell.X = rectCell.Width * (intColCpG - 1) + intWidth

            'Select colour
            If strConCpGArray(1, intColCpG) = "CG" Then
                g.FillRectangle(brBlack, rectCell)
            ElseIf blnTwoColours = False And (strConCpGArray(1, intColCpG) = "CA" Or strConCpGArray(1, intColCpG) = "TG") Then
                g.FillRectangle(brWhite, rectCell)
            ElseIf strConCpGArray(1, intColCpG) = "CA" Then
                g.FillRectangle(brPink, rectCell)
            ElseIf strConCpGArray(1, intColCpG) = "TG" Then
                g.FillRectangle(brGreen, rectCell)
            ElseIf strConCpGArray(1, intColCpG) = "" Then 'No data on that base pair position, do not show on graph
                ' Empty consensus positions and missing ones are both painted gray.
                g.FillRectangle(brGray, rectCell)
            ElseIf strConCpGArray(1, intColCpG) = "~~" Or strConCpGArray(1, intColCpG).ToUpper = "NN" Then
                g.FillRectangle(brGray, rectCell)
            Else
                g.FillRectangle(brYellow, rectCell)
            End If
        Next

        'Draw grid line for consensus data
        rectCell.Width = Me.pCpG.Width
        rectCell.Height = Me.pCpG.Height
        ' The vertical lines run from x = 0 to x = (intBases + 1) * 10. The horizontal lines run
        ' from y = 0 to y = colCpG.Count * 10, which outlines every cell.
        For intCol = 0 To intBases + 1
            g.DrawLine(Pens.Black, intWidth * intCol, 0.0F, intWidth * intCol, rectCell.Height)
        Next
        For intCol = 0 To intCpG
            g.DrawLine(Pens.Black, 0.0F, intHeight * intCol, rectCell.Width, intHeight * intCol)
        Next
        ' The graphics object and brushes are disposed here. btm is not in this list, because it
        ' becomes the picture box image.
        For Each obj As IDisposable In New IDisposable() {g, brGray, brBlack, brWhite, brYellow, brGreen, brPink, brLight} : obj.Dispose() : Next

        pCpG.Image = btm
    End Sub
    Private Sub miSaveCon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSaveCon.Click
        If bStop = True Then Exit Sub
        Dim intMethyl, intPos As Integer     'Position interger
        Dim strSave, strCpGRef As String
        Dim intCount As Integer  'Position in array
        'Used to check for gaps in the consensus sequence
        Dim bPrevious As Boolean
        Dim intGapCount As Integer


        strSave = FileAccessClass.FileString(FileAccessClass.FileJob.SaveAs, "Save CpG consensus as", "Consensus file (*.txt)|*.txt")
        If strSave = "" Or strSave = "Cancel" Then Exit Sub

        strCpGRef = ""

        Try

            'Warn user that there are unassigned bases
            For intMethyl = 1 To strConCpGArray.GetUpperBound(1)
                ' This counts changes between empty and filled positions, starting from "not
                ' filled". A fully called consensus gives 1, and one with only blank ends gives 2.
                ' "", "CG", "", "TG" gives 3, which means there is an interior gap.
                If strConCpGArray(1, intMethyl) = "" And bPrevious = True Then
                    intGapCount += 1
                    bPrevious = False
                ElseIf strConCpGArray(1, intMethyl) <> "" And bPrevious = False Then
                    intGapCount += 1
                    bPrevious = True
                End If
            Next
            ' More than two changes triggers the warning, and answering No saves nothing.
            If intGapCount > 2 Then
                If MsgBox("The consensus sequence consists seems to contain at least one gap," & vbCrLf & "do you want to save this consensus?", MsgBoxStyle.YesNo, "Gapped consensus") = MsgBoxResult.No Then Exit Sub
            End If


            'Replace bases not called with N
            For intCount = 1 To strConCpGArray.GetUpperBound(1)
                ' This rewrites strConCpGArray itself, so blank and "~~" calls stay "NN" after
                ' saving and also change how DrawConImage colours them.
                If strConCpGArray(1, intCount) = "" Or strConCpGArray(1, intCount) = "~~" Then strConCpGArray(1, intCount) = "NN"
            Next

            ' The one-character prefix is removed again before writing.
            strCpGRef = "n" + strRef

            'Make CpG round to trip
            intCount = 0
            ' Starting at -1, the first search begins at index 1, just past the prefix.
            intPos = -1
            Do
                intPos += 2 'Add two so it doesn't insert the position in the Cpg base pair
                ' The search runs on an upper-cased copy, so a lower-case "cg" in the reference is
                ' also replaced.
                intPos = strCpGRef.ToUpper.IndexOf("CG", intPos)
                If intPos <> -1 Then
                    intCount += 1
                    ' The nth CpG pair is replaced by the nth consensus call in lower case. For
                    ' example, "ACGT" with the call "TG" becomes "AtgT", and the next search
                    ' starts after the replaced pair.
                    strCpGRef = strCpGRef.Substring(0, intPos) & strConCpGArray(1, intCount).ToLower & strCpGRef.Substring(intPos + 2)
                End If
            Loop Until intPos = -1
            intPos = strCpGRef.Length
            strCpGRef = strCpGRef.Substring(1)

            Dim srtFile As New IO.StreamWriter(strSave, False)
            srtFile.Write(strCpGRef)
            srtFile.Close()
        Catch exError As Exception
            MsgBox("A problem occurred and the sequence was not saved.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub
    Private Sub miTextVTrace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miTextVTrace.Click
        If bStop = True Then Exit Sub
        miTextVTrace.Checked = Not miTextVTrace.Checked
        ' bText only mirrors the menu check state.
        bText = miTextVTrace.Checked
    End Sub
    Private Sub miCpGPrimer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCpGPrimer.Click
        If bStop = True Then Exit Sub
        Dim frmPrimer As New PrimerFile
        frmPrimer.ShowDialog()
        If frmPrimer.DialogResult <> DialogResult.OK Then Exit Sub
        ' This local variable hides the form's strRef within this method.
        Dim strRef As String = frmPrimer.sReference
        frmMain.DesignPrimer(strRef, frmPrimer.GtoA)
    End Sub
    Private Sub miCpGWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCpGWeb.Click
        If bStop = True Then Exit Sub
        ' bStop makes the other guarded handlers return while frmMain runs the command. It is
        ' cleared again once PerformClick returns.
        bStop = True
        progFiles.Visible = True
        frmMain.miCpGWeb.PerformClick()
        progFiles.Visible = False
        bStop = False
    End Sub
    Private Sub miCpG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCpG.Click
        If bStop = True Then Exit Sub
        bStop = True
        bMask = False
        miEdit.Checked = False
        ' Leaving the consensus view takes back the 10 pixels that miCon_Click added.
        If miCon.Checked = True Then Me.Height = Me.Height - 10
        miCon.Checked = False
        progFiles.Visible = True
        frmMain.miCG.PerformClick()
        progFiles.Visible = False
        bStop = False
    End Sub

    Private Sub miMinAlign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miMinAlign.Click
        If bStop = True Then Exit Sub
        frmMain.miAlignScore.PerformClick()
    End Sub
    Private Sub miABI_Raw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miABI_Raw.Click
        If bStop = True Then Exit Sub
        frmMain.miABIRaw.PerformClick()
        ' The check mark is toggled here rather than read from frmMain.
        miABI_Raw.Checked = Not miABI_Raw.Checked
    End Sub
    Private Sub miTwoColours_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miTwoColours.Click
        If bStop = True Then Exit Sub
        blnTwoColours = Not blnTwoColours
        miTwoColours.Checked = blnTwoColours
        ' The open view is redrawn so the colour change shows at once.
        If miCon.Checked = True Then
            DrawConImage()
        Else
            Draw_First()
        End If
    End Sub

    Private Sub miTrace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miTrace.Click
        If bStop = True Then Exit Sub
        bStop = True
        Dim strFile As String = Nothing
        ' In Visual Basic, Nothing compares equal to "", so the open dialog is always shown.
        If strFile = "" Then strFile = FileAccessClass.FileString(FileAccessClass.FileJob.Open, "Open data file.", "All sequence files. (*.ab1;*.abd;*.esd;*.rsd;*.scf)|*.rsd;*.ab1;*.scf;*.abd;*.esd|Staden file (*.scf)|*.scf|Processed ABI file data (*.ab1)|*.ab1|Raw ABI file data (*.ab1)|*.ab1|Processed megabase file (*.abd;*.esd)|*.abd;*.esd|Raw MegaBace file. (*.rsd)|*.rsd")

        'Loads file only if it exists
        If IO.File.Exists(strFile) = True Then
            ' The file is loaded into frmMain, which is then shown modally, so bStop stays set
            ' until it closes.
            frmMain.OpenFile(strFile)
            frmMain.ShowDialog()
        End If
        bStop = False
    End Sub

    Private Sub btnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuit.Click
        If MsgBox("Do you want to QUIT?", MsgBoxStyle.YesNo, "Quit") = MsgBoxResult.Yes Then Me.Close()
    End Sub

    Private Sub miConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miConvert.Click
        If bStop = True Then Exit Sub
        Dim frmSeq As New Convert_Seq
        frmSeq.ShowDialog()
        frmSeq = Nothing
    End Sub

    'CpG data editing
    Private Sub miEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit.Click
        ' This handler has no bStop check. It toggles the edit-marker mode and always leaves the
        ' consensus view.
        bMask = Not bMask
        miEdit.Checked = bMask
        If miCon.Checked = True Then Me.Height = Me.Height - 10
        miCon.Checked = False

        Draw_First()
    End Sub

    Private Sub cmiCpG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiCpG.Click
        ' pCell selects the cell to edit: Y is the colCpG key and X is the CpG column. Only the
        ' edited copy at index 2 changes.
        CType(colCpG.Item(pCell.Y.ToString), String(,))(2, pCell.X) = "CG"
        Draw_First()
    End Sub

    Private Sub cmiTpG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiTpG.Click
        CType(colCpG.Item(pCell.Y.ToString), String(,))(2, pCell.X) = "TG"
        Draw_First()
    End Sub

    Private Sub cmiCpA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiCpA.Click
        CType(colCpG.Item(pCell.Y.ToString), String(,))(2, pCell.X) = "CA"
        Draw_First()
    End Sub

    Private Sub cmiOther_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiOther.Click
        ' "??" is not a listed call, so it is drawn as a yellow marker.
        CType(colCpG.Item(pCell.Y.ToString), String(,))(2, pCell.X) = "??"
        Draw_First()
    End Sub

    Private Sub cmiOriginal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiOriginal.Click
        ' Copying the called value back makes both values equal, so no edit marker is drawn for
        ' this cell.
        CType(colCpG.Item(pCell.Y.ToString), String(,))(2, pCell.X) = CType(colCpG.Item(pCell.Y.ToString), String(,))(1, pCell.X)
        Draw_First()
    End Sub

    Private Sub cmiNotAligned_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiNotAligned.Click
        ' An "NN" edit is drawn as a gray marker.
        CType(colCpG.Item(pCell.Y.ToString), String(,))(2, pCell.X) = "NN"
        Draw_First()
    End Sub

    Private Sub cmiCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiCancel.Click
    End Sub

    Private Sub miImageEdits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miImageEdits.Click
        If bStop = True Then Exit Sub
        bEdit = Not bEdit
        miImageEdits.Checked = bEdit
        If bEdit = True Then
            ' miText_Click reads iEdit to choose between the edited values and the called ones.
            iEdit = 2
        Else
            iEdit = 1
        End If
    End Sub

    Private Sub miEditClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEditClear.Click
        If bStop = True Then Exit Sub
        If MsgBox("Do you want to delete the data editing you have performed on this grid?" & vbCrLf & "If you have not saved the edits you can not retrieve them later!", MsgBoxStyle.YesNo, "Delete edits") = MsgBoxResult.No Then Exit Sub
        Dim intData, intEdit As Integer
        Dim strData(,) As String

        ' Item "0" is skipped, as in every other loop over samples.
        For intEdit = 1 To colCpG.Count - 1
            strData = CType(colCpG.Item(intEdit.ToString), String(,))
            For intData = 1 To strData.GetUpperBound(1)
                strData(2, intData) = strData(1, intData)
            Next
        Next

        Draw_First()
    End Sub

    Private Sub miEditSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEditSave.Click
        If bStop = True Then Exit Sub
        Dim strData(,) As String
        Dim intData, intEdit As Integer
        Dim strText As String = ""

        For intEdit = 1 To colCpG.Count - 1
            strData = CType(colCpG.Item(intEdit.ToString), String(,))
            ' Each line holds the upper-cased sample name, then the edited value of each CpG
            ' column, separated by tabs.
            strText &= strData(1, 0).ToUpper
            For intData = 1 To strData.GetUpperBound(1)
                strText &= vbTab & strData(2, intData)
            Next
            strText &= vbCrLf
        Next

        Try
            ' The last three characters of the reference path are swapped for "edi", so "run.ab1"
            ' becomes "run.edi".
            Dim strEDIFile As String = sRef_File.Substring(0, sRef_File.Length - 3) & "edi"
            Dim strFile As New IO.StreamWriter(strEDIFile, False)
            strFile.Write(strText)
            strFile.Close()
            ' Only the part after the last directory separator is shown.
            MsgBox("The file was saved as '" & strEDIFile.Substring(strEDIFile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1) & "'", MsgBoxStyle.Information, "Data saved")
        Catch exERror As Exception
            MsgBox("Could not save the data to file.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub


    Private Sub miOpenEdits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miOpenEdits.Click
        If bStop = True Then Exit Sub
        Dim intName, intEdit As Integer
        Dim strData(,) As String
        Dim strFile As String

        'Seacrch for edi file with the same ab1 name as the current data file

        If IO.File.Exists(sRef_File.Substring(0, sRef_File.Length - 3) & "edi") Then
            ' The linked file sits beside the reference file and has the "edi" ending.
            strFile = sRef_File.Substring(0, sRef_File.Length - 3) & "edi"
            If MsgBox("Do you want to use the linked edit data file" & vbCrLf & strFile & "?" & vbCrLf & vbCrLf & "The edi file MUST originate from a reference file with the same CpG dinucleotides in the same order as the current reference sequence!", MsgBoxStyle.YesNo, "Use linked file") = MsgBoxResult.No Then
                strFile = FileAccessClass.FileString(FileAccessClass.FileJob.Open, "Import edit data", "Edited data (*.edi)|*.edi")
                If strFile = "" Or strFile = "Cancel" Then Exit Sub
            End If
        Else
            strFile = FileAccessClass.FileString(FileAccessClass.FileJob.Open, "Import edit data", "Edited data (*.edi)|*.edi")
            If strFile = "" Or strFile = "Cancel" Then Exit Sub
        End If

        Dim strText As String
        Dim strReader As IO.StreamReader

        Try
            strReader = New IO.StreamReader(strFile)
            strText = strReader.ReadToEnd
            strReader.Close()
        Catch exError As Exception
            MsgBox("Could not read data from file.", MsgBoxStyle.Information, "Error")
            Exit Sub
        End Try

        ' Line endings become CR only, so a single-character split also handles CRLF files.
        strText = strText.Replace(vbCrLf, vbCr)
        Dim strLine() As String = strText.Split(vbCr)

        For Each strIn As String In strLine
            Dim strTemp() As String = strIn.Split(vbTab)
            For intEdit = 1 To colCpG.Count - 1
                strData = CType(colCpG.Item(intEdit.ToString), String(,))
                ' Names are compared without case. Fields after the name are copied into the
                ' edited row at the same column indices.
                If strData(1, 0).ToUpper = strTemp(0).ToUpper Then
                    For intName = 1 To strTemp.GetUpperBound(0)
                        strData(2, intName) = strTemp(intName).ToUpper
                    Next
                    ' Only the first sample with a matching name is updated. A line whose name
                    ' matches no sample changes nothing.
                    Exit For
                End If
            Next
        Next

        ' Loaded edits are shown at once in edit-marker mode, and the consensus view is closed,
        ' taking its 10 pixels back.
        If miCon.Checked = True Then Me.Height = Me.Height - 10
        miCon.Checked = False
        miEdit.Checked = True
        bMask = True

        Draw_First()
    End Sub

    Private Sub miCutOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCutOff.Click
        Dim intStart As Integer = Me.frmMain.Cut_Off
        ' The current cut-off is the default, and 300 and 15 are passed along with the prompt's
        ' stated range.
        Dim frm As New Input_Form("Enter the base calling cut off (15 - 300)", intStart.ToString, "Base calling cut off", 300, 15, Input_Form.Value_Type.tInteger)
        frm.ShowDialog()
        If frm.DialogResult = DialogResult.OK Then
            intStart = frm.ToInteger
            Me.frmMain.Cut_Off = intStart
        End If
    End Sub
    'drawing high methlyation graph
    Private Sub mihighmethlyation_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mihighmethlyation.Click
        frmMain.mihighmethlyation.PerformClick()
        ' As with miABI_Raw, the local check mark is toggled after forwarding the click.
        mihighmethlyation.Checked = Not mihighmethlyation.Checked
    End Sub

    Private Sub miWord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miWord.Click
        frmMain.miWord.PerformClick()
    End Sub

    Private Sub miLabels_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miLabels.Click
        ' Only the check state changes here.
        miLabels.Checked = Not miLabels.Checked
    End Sub

End Class

' Collects a reference sequence and a folder of trace or text files, aligns each sequence against
' the reference for a multi-sequence view, and writes the current trace to an SCF file built byte
' by byte. The folder routines share one pattern: open each matching file with OpenFile, ABIOpen,
' ABIRawOpen, SCFOpen or ESDOpen, read it back with Get_Sequence when the open returns 1, then act
' on that sequence. Because each successful open leaves that file as the form's current data, a
' batch that opened at least one trace ends by calling Read_data and Stats and telling the user
' which file is now shown. The menu handlers set blnClip and igap, which SCFsave and MultiAlign
' read. The CpG handler collects CG positions in a reference before passing them to CG_Hunt.
Option Strict On
Partial Public Class TracePicture
    Inherits System.Windows.Forms.Form

#Region "Functions"
    ''' <summary>
    ''' Returns an array where slot 0 is the reference and each loaded file owns two slots, an odd
    ''' slot for the reference as aligned to it and the next even slot for its aligned sequence, all
    ''' padded to one width. strFileNames gets one 11-character label per row group. blnBlast picks
    ''' FootPrint over Homolog, and bCpG compares against bisulfite-style conversions of the
    ''' reference.
    ''' </summary>
    Private Function MultiAlign(ByVal blnBlast As Boolean, ByVal bCpG As Boolean) As String()
        Dim homolog_score1 As Homology, homolog_score2 As Homology, homolog_score3 As Homology
        Dim homolog_scoreT1 As Homology, homolog_scoreT2 As Homology, homolog_scoreT4 As Homology
        Dim strRef(0), strSeq, strTyp(4), strfile, strDir, Trace_Array() As String
        Dim blnFail As Boolean
        Dim bFound As Boolean
        Dim iRes, iLength, istatus As Integer
        Dim strStartSeq As String

        ' strFileNames is a form-level array shared with the caller, so it is reset here before
        ' the reference label fills slot 0.
        strFileNames = New String(0) {}

        strTyp(0) = "txt"
        strTyp(1) = "rsd"
        strTyp(2) = "scf"
        strTyp(3) = "ab1"
        strTyp(4) = "abd"

        'Get ref sequence

        Try
            strfile = FileAccessClass.FileString(FileAccessClass.FileJob.Open, "Select reference sequence", "Reference sequence (*.txt)|*.txt")
            ' A cancelled dialog and a file with no sequence both raise an exception, so control
            ' goes to the Catch below and the function aborts.
            If strfile = "Cancel" Or strfile = "" Then Throw New Exception("An exception has occurred.")
            strStartSeq = OpenTXT(strfile)
            If strStartSeq = "" Then Throw New Exception("No sequence found")
            strRef(0) = strStartSeq
            strStartSeq = ""
            strFileNames(0) = "Ref        "
        Catch ex As Exception
            ' The message is shown only for real read errors, not when the user cancelled. The
            ' rethrow then ends MultiAlign without a return value.
            If Not (strfile = "Cancel" Or strfile = "") Then MsgBox("Could not read reference sequence." & ControlChars.CrLf & ex.Message, MsgBoxStyle.Information, "File error")
            Throw New Exception("An exception has occurred.")
        End Try

        ' blnFail stays True unless at least one file in the folder yields a sequence, and is
        ' checked once the scan is done.
        blnFail = True

        Try

            'get data folder


            strDir = FileAccessClass.FileString(FileAccessClass.FileJob.Directory, "Select data folder", "")
            If strDir = "Cancel" Or strDir = "" Then Throw New Exception("An exception has occurred.")

            ' The gap penalty and word size are fixed when these objects are built, so a change to
            ' igap through the menu only applies to the next call.
            homolog_score1 = New Homology(iWord, igap)
            homolog_scoreT2 = New Homology(iWord, igap)
            homolog_score3 = New Homology(iWord, igap)
            homolog_scoreT4 = New Homology(iWord, igap)
            homolog_scoreT1 = New Homology(iWord, igap)
            homolog_score2 = New Homology(iWord, igap)


            ' Extensions are scanned in strTyp order (txt, rsd, scf, ab1, abd), so rows appear
            ' grouped by type. The trace left loaded at the end is the last successful binary open
            ' in that order.
            For iRes = 0 To strTyp.GetUpperBound(0)
                Trace_Array = IO.Directory.GetFiles(strDir, "*." & strTyp(iRes))
                For Each strfile In Trace_Array
                    ' strSeq keeps the lowercase file name without its folder. It is used both for
                    ' the row label and for the closing message.
                    strSeq = strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1).ToLower

                    If strTyp(iRes) = "rsd" Then
                        istatus = OpenFile(strfile, True)
                        If istatus = 1 Then
                            strStartSeq = Get_Sequence(True)
                            bFound = True
                        End If
                    ElseIf strTyp(iRes) = "ab1" Then
                        ' bRaw chooses between the two ABI readers for .ab1 files only. .abd files
                        ' always go through ABIOpen.
                        If Not bRaw Then
                            istatus = ABIOpen(strfile, True)
                        Else
                            istatus = ABIRawOpen(strfile, True)
                        End If
                        If istatus = 1 Then
                            strStartSeq = Get_Sequence(True)
                            bFound = True
                        End If
                    ElseIf strTyp(iRes) = "abd" Then
                        istatus = ABIOpen(strfile, True)
                        If istatus = 1 Then
                            strStartSeq = Get_Sequence(True)
                            bFound = True
                        End If
                    ElseIf strTyp(iRes) = "scf" Then
                        istatus = SCFOpen(strfile, True)
                        If istatus = 1 Then
                            strStartSeq = Get_Sequence(True)
                            bFound = True
                        End If
                    ElseIf strTyp(iRes) = "txt" Then
                        ' An unreadable text file is skipped silently. strStartSeq stays empty, so
                        ' no row is added for it.
                        Try
                            strStartSeq = OpenTXT(strfile)

                        Catch ex As Exception
                        End Try
                    End If

                    If strStartSeq <> "" Then
                        ' The array grows by two each time: with Length 1 the new upper bound is
                        ' 2, so slot 1 is reserved for the aligned reference and the sequence goes
                        ' to slot 2. The next file takes slots 3 and 4.
                        ReDim Preserve strRef(strRef.Length + 1)
                        strRef(strRef.GetUpperBound(0)) = strStartSeq
                        strStartSeq = ""

                        ' ReDim to the current Length adds exactly one label slot. The name is
                        ' padded and cut to 10 characters plus a space, so "a.txt" becomes "a.txt"
                        ' followed by six spaces, matching the width of "Ref" plus eight spaces.
                        ReDim Preserve strFileNames(strFileNames.Length)
                        strFileNames(strFileNames.GetUpperBound(0)) = (strSeq & "           ").Substring(0, 10) & " "
                        blnFail = False
                    End If

                Next
            Next


            ' The generic exception lands in the empty Catch below. After Finally runs, the
            ' function returns Nothing, and the same happens for any error during alignment.
            If blnFail Then Throw New Exception("An exception has occurred.")

            'Match all sequences to reference sequence
            For iRes = 1 To strRef.GetUpperBound(0) Step 2
                'all vs ref. ref =strref(0)
                If blnBlast Then

                    ' A sequence identical to the reference, such as the reference file itself
                    ' found in the folder, is copied without alignment.
                    If strRef(iRes + 1) = strRef(0) Then
                        strRef(iRes) = strRef(0)
                        strRef(iRes + 1) = strRef(iRes + 1)

                    Else
                        'Blast sequence pairs
                        If Not (bCpG) Then
                            'DNA only
                            'Top strand
                            homolog_score1.FootPrint(strRef(iRes + 1), strRef(0), False)
                            ' FootPrint compares the query with the reference's top strand, and
                            ' the True call below compares it with the bottom strand. Word_Size is
                            ' reset to iWord after each call.
                            homolog_score1.Word_Size = iWord
                            'bottom strand
                            homolog_scoreT2.FootPrint(strRef(iRes + 1), strRef(0), True)
                            homolog_scoreT2.Word_Size = iWord


                            ' A pair is kept only when either strand scores above 25. The
                            ' higher-scoring strand supplies both aligned strings, and a tie goes
                            ' to the top strand.
                            If homolog_scoreT2.Score > 25.0! Or homolog_score1.Score > 25.0! Then
                                'Significant homology score, we have matched the reference sequence
                                If homolog_scoreT2.Score > homolog_score1.Score Then
                                    strRef(iRes) = homolog_scoreT2.Aligned_Ref_Seq.TrimEnd
                                    strRef(iRes + 1) = homolog_scoreT2.Aligned_Query_Seq.TrimEnd
                                Else
                                    strRef(iRes) = homolog_score1.Aligned_Ref_Seq.TrimEnd
                                    strRef(iRes + 1) = homolog_score1.Aligned_Query_Seq.TrimEnd
                                End If

                            Else
                                'No significant homology with this sequence
                                strRef(iRes) = " "
                                ' A pair below threshold is replaced by single spaces, so it later
                                ' pads out to a blank row rather than being removed.
                                strRef(iRes + 1) = " "
                            End If
                        Else
                            'CpG only
                            homolog_score3.FootPrint(strRef(iRes + 1), DNA_Manip.G_to_A_not_CG(strRef(0)), False)
                            ' Four comparisons are made: the reference with G turned to A outside
                            ' CG, and with C turned to T outside CG, each on both strands.
                            ' Whichever conversion aligns best is kept.
                            homolog_scoreT4.FootPrint(strRef(iRes + 1), DNA_Manip.G_to_A_not_CG(strRef(0)), True)
                            homolog_scoreT1.FootPrint(strRef(iRes + 1), DNA_Manip.C_to_T_but_not_CG(strRef(0)), False)
                            homolog_score2.FootPrint(strRef(iRes + 1), DNA_Manip.C_to_T_but_not_CG(strRef(0)), True)
                            Dim scoreholder(3) As Single
                            scoreholder(0) = homolog_score3.Score
                            scoreholder(1) = homolog_scoreT4.Score
                            scoreholder(2) = homolog_scoreT1.Score
                            scoreholder(3) = homolog_score2.Score
                            ' Sorting ascending puts the maximum in slot 3. The If chain then
                            ' matches it back to its object, so equal scores resolve in the order
                            ' score3, T4, T1, score2.
                            Array.Sort(scoreholder)
                            Dim highScore As Single
                            highScore = scoreholder(3)
                            If highScore = homolog_score3.Score Then
                                strRef(iRes) = homolog_score3.Aligned_Ref_Seq.TrimEnd
                                strRef(iRes + 1) = homolog_score3.Aligned_Query_Seq.TrimEnd
                            ElseIf highScore = homolog_scoreT4.Score Then
                                strRef(iRes) = homolog_scoreT4.Aligned_Ref_Seq.TrimEnd
                                strRef(iRes + 1) = homolog_scoreT4.Aligned_Query_Seq.TrimEnd
                            ElseIf highScore = homolog_scoreT1.Score Then
                                strRef(iRes) = homolog_scoreT1.Aligned_Ref_Seq.TrimEnd
                                strRef(iRes + 1) = homolog_scoreT1.Aligned_Query_Seq.TrimEnd
                            ElseIf highScore = homolog_score2.Score Then
                                strRef(iRes) = homolog_score2.Aligned_Ref_Seq.TrimEnd
                                strRef(iRes + 1) = homolog_score2.Aligned_Query_Seq.TrimEnd
                            End If
                        End If
                    End If
                Else
                    'NW algorithm
                    homolog_score1.Homolog(strRef(iRes + 1), strRef(0), False)
                    ' Without blnBlast, every file is aligned with Homolog on one strand, with no
                    ' score threshold.
                    strRef(iRes) = homolog_score1.Aligned_Ref_Seq.TrimEnd
                    strRef(iRes + 1) = homolog_score1.Aligned_Query_Seq.TrimEnd
                End If

                ' iLength tracks the longest aligned reference, which becomes the common row
                ' width.
                If strRef(iRes).Length > iLength Then
                    iLength = strRef(iRes).Length
                End If
                ' A query longer than its aligned reference is cut to that length. For example, a
                ' 120-character query against a 100-character aligned reference keeps only its
                ' first 100 characters.
                If (strRef(iRes).Length < strRef(iRes + 1).Length) Then
                    strRef(iRes + 1) = strRef(iRes + 1).Substring(0, strRef(iRes).Length)
                End If

            Next iRes

            ' Every row from 1 up is right-padded with spaces to iLength so the columns line up.
            ' Slot 0, the raw reference, is left as is.
            For iRes = 1 To strRef.GetUpperBound(0)
                If strRef(iRes).Length < iLength Then
                    strRef(iRes) = strRef(iRes) & Space(iLength - strRef(iRes).Length)
                End If
            Next iRes

            homolog_score1 = Nothing
            homolog_scoreT2 = Nothing
            iLength = 0
            Return strRef

        Catch ex As Exception

        Finally
            ' Finally runs on success and on error alike. If any trace file opened, the display is
            ' refreshed from the last loaded data, and the message names strSeq, the last file
            ' name visited.
            If bFound Then
                Read_data(ImageArray, False)
                Stats()
                MsgBox("The current sequence is now from file " & ControlChars.CrLf & strSeq, MsgBoxStyle.Information, "Current sequence.")
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes samples start through intStop of the four ImageArray rows, plus the current sequence,
    ''' as an SCF 3.00 file. The layout is a 128-byte header, the samples, the bases, the comment
    ''' text, and a one-byte private area whose offset the header records.
    ''' </summary>
    Private Sub SCFsave(ByVal strFile As String, ByVal CpG_Array As String)
        Dim array350() As Byte
        Dim bBaseCall() As Byte
        Dim bLeftClip() As Byte
        Dim bCpGoffset() As Byte
        Dim bMagic() As Byte
        Dim bABIhdr() As Byte
        Dim bSample() As Byte
        Dim bSeqOffset() As Byte
        Dim bVersion() As Byte
        Dim abxA() As Integer
        Dim abxC() As Integer
        Dim abxG() As Integer
        Dim abxT() As Integer
        Dim strComment As String
        Dim strPrivate As String
        Dim strSeq As String
        Dim i As Integer
        Dim z As Integer
        Dim lenSeq, lenCpG As Integer
        Dim sampleSize As Integer
        Dim headerOffSet As Integer
        Dim offSet11 As Integer
        Dim commentsOffset As Integer

        Dim cliplen As Integer
        Dim start As Integer
        Try
            ' Text boxes that are empty or non-numeric fall back to the first and last sample
            ' indices.
            start = CInt(txtStart.Text.Trim)

        Catch ex As Exception
            start = 0
        End Try

        Dim intStop As Integer
        Try
            intStop = CInt(txtStop.Text.Trim)

        Catch ex As Exception
            intStop = ImageArray.GetUpperBound(1)
        End Try
        ' As in DrawPlot, boxes outside the trace fall back to its ends and a reversed range is swapped.
        If start < 0 Or start > ImageArray.GetUpperBound(1) Then start = 0
        If intStop < 1 Or intStop > ImageArray.GetUpperBound(1) Then intStop = ImageArray.GetUpperBound(1)
        If start > intStop Then i = start : start = intStop : intStop = i
        ' Samples from start through intStop inclusive are saved, so there are cliplen + 1 of them.
        cliplen = intStop - start

        ' For example, with start 500 and stop 200, the range is swapped to 200..500, giving
        ' cliplen 300, 301 samples and 2408 sample bytes.
        Dim file As System.IO.FileStream
        Dim fileWriter As System.IO.BinaryWriter
        Dim dataIndx As Integer
        Dim dataloc As Integer
        Dim oldvalue As Integer

        ' The buffer holds 4 channels × 2 bytes × (cliplen + 1) samples, which is 8 × cliplen + 8
        ' bytes, so its upper bound is 8 × cliplen + 7.
        ReDim array350(cliplen * 8 + 7)
        ReDim bABIhdr(1)

        ReDim abxA(cliplen)
        ReDim abxC(cliplen)
        ReDim abxG(cliplen)
        ReDim abxT(cliplen)

        'Each channel is stored as second differences
        oldvalue = 0
        ' Each channel is differenced twice, starting from 0. Values 10, 12, 15 become 10, 2, 3,
        ' then 10, −8, 1. The output order is row 3, row 2, row 1, row 0, stored as A, C, G and T.
        For i = start To cliplen + start
            dataloc = ImageArray(3, i)
            abxA(i - start) = dataloc - oldvalue
            oldvalue = dataloc
        Next
        oldvalue = 0
        For i = start To cliplen + start
            dataloc = abxA(i - start)
            abxA(i - start) = dataloc - oldvalue
            oldvalue = dataloc
        Next
        oldvalue = 0
        For i = start To cliplen + start
            dataloc = ImageArray(2, i)
            abxC(i - start) = dataloc - oldvalue
            oldvalue = dataloc
        Next
        oldvalue = 0
        For i = start To cliplen + start
            dataloc = abxC(i - start)
            abxC(i - start) = dataloc - oldvalue
            oldvalue = dataloc
        Next
        oldvalue = 0
        For i = start To cliplen + start
            dataloc = ImageArray(1, i)
            abxG(i - start) = dataloc - oldvalue
            oldvalue = dataloc
        Next
        oldvalue = 0
        For i = start To cliplen + start
            dataloc = abxG(i - start)
            abxG(i - start) = dataloc - oldvalue
            oldvalue = dataloc
        Next
        oldvalue = 0
        For i = start To cliplen + start
            dataloc = ImageArray(0, i)
            abxT(i - start) = dataloc - oldvalue
            oldvalue = dataloc
        Next
        oldvalue = 0
        For i = start To cliplen + start
            dataloc = abxT(i - start)
            abxT(i - start) = dataloc - oldvalue
            oldvalue = dataloc
        Next

        '2 bytes per data point, one channel after the other
        cliplen = abxA.GetUpperBound(0)
        ' Each value is stored high byte first, so a second difference of −8 is written as 255,
        ' 248.
        For i = 0 To cliplen
            bABIhdr = Integer_to_2Bytes(abxA(i))
            array350(dataIndx) = bABIhdr(0)
            array350(dataIndx + 1) = bABIhdr(1)
            dataIndx = dataIndx + 2
        Next i

        For i = 0 To cliplen
            bABIhdr = Integer_to_2Bytes(abxC(i))
            array350(dataIndx) = bABIhdr(0)
            array350(dataIndx + 1) = bABIhdr(1)
            dataIndx = dataIndx + 2
        Next i

        For i = 0 To cliplen
            bABIhdr = Integer_to_2Bytes(abxG(i))
            array350(dataIndx) = bABIhdr(0)
            array350(dataIndx + 1) = bABIhdr(1)
            dataIndx = dataIndx + 2
        Next i

        For i = 0 To cliplen
            bABIhdr = Integer_to_2Bytes(abxT(i))
            array350(dataIndx) = bABIhdr(0)
            array350(dataIndx + 1) = bABIhdr(1)
            dataIndx = dataIndx + 2
        Next i


        'sequence
        strSeq = Get_Sequence(blnClip)
        ' The comment section is a line feed alone, or the CpG_Array text followed by a line feed
        ' when the caller passes anything other than "No".
        strComment = "" & ControlChars.Lf & ""
        If CpG_Array <> "No" Then
            strComment = CpG_Array & ControlChars.Lf & ""
        End If
        strPrivate = " "

        ' The header starts with the ASCII bytes of ".scf", and the version field further down is
        ' the ASCII bytes of "3.00".
        bMagic = New Byte() {46, 115, 99, 102} '".scf"

        'number of samples
        sampleSize = cliplen + 1

        'samples start right after the 128 byte header
        bSample = New Byte() {0, 0, 0, 128}

        ' blnClip, toggled from the menu, decides whether Get_Sequence returns the clipped
        ' sequence. The number of bases is fixed by that choice.
        lenSeq = strSeq.Length
        ' The base section is 8 zero bytes per base, followed by one ASCII byte per base. That
        ' gives the 9 bytes per base used for offSet11.
        ReDim bBaseCall(lenSeq * 8 - 1)

        ReDim bSeqOffset(lenSeq - 1)
        For i = 0 To lenSeq - 1
            bSeqOffset(i) = CByte(Asc(strSeq.Chars(i)))
        Next i

        bLeftClip = New Byte() {0, 0, 0, 0}

        'end of the header and samples
        headerOffSet = 128 + array350.GetUpperBound(0) + 1
        ' The comment bytes are the character codes of the text. CByte requires every character
        ' code to be at most 255.
        lenCpG = strComment.Length
        ReDim bCpGoffset(lenCpG - 1)
        For i = 0 To lenCpG - 1
            bCpGoffset(i) = CByte(Asc(strComment.Chars(i)))
        Next i

        offSet11 = headerOffSet + (lenSeq * 9)  'bases section

        bVersion = New Byte() {51, 46, 48, 48} '"3.00"

        commentsOffset = offSet11 + lenCpG

        'output file
        file = New System.IO.FileStream(strFile, IO.FileMode.Create)
        ' FileMode.Create overwrites an existing file at this path.
        fileWriter = New System.IO.BinaryWriter(file)

        'Magic number
        fileWriter.Write(bMagic)

        'number of samples
        fileWriter.Write(Integer_to_4Bytes(sampleSize))

        'samples offset
        fileWriter.Write(bSample)

        'number of bases
        fileWriter.Write(Integer_to_4Bytes(lenSeq))

        'bases left clip
        fileWriter.Write(bLeftClip)

        'bases right clip
        fileWriter.Write(Integer_to_4Bytes(lenSeq))

        'bases offset
        fileWriter.Write(Integer_to_4Bytes(headerOffSet))

        'comments size
        fileWriter.Write(Integer_to_4Bytes(lenCpG))

        'comments offset
        fileWriter.Write(Integer_to_4Bytes(offSet11))

        'Version character array
        fileWriter.Write(bVersion)

        'sample size (in bytes)
        fileWriter.Write(Integer_to_4Bytes(2))

        'code set
        fileWriter.Write(Integer_to_4Bytes(0))

        'private data size and offset
        fileWriter.Write(Integer_to_4Bytes(strPrivate.Length))
        ' The private-data offset points just past the comments. With the samples example above
        ' and 300 bases and no CpG text, the offsets are 2536 for the bases, 5236 for the comments
        ' and 5237 for the private data.
        fileWriter.Write(Integer_to_4Bytes(commentsOffset))
        ' Each Write(0) writes a 4-byte Integer, so these 72 bytes follow the 56 bytes written
        ' above and complete the 128-byte header that the sample offset assumes.
        For z = 0 To 17
            fileWriter.Write(0)
        Next z

        'samples - 2 bytes per point
        fileWriter.Write(array350)

        'bases
        fileWriter.Write(bBaseCall)
        ' The bases offset, comment offset and private offset in the header depend on this write
        ' order: samples, then base bytes, then comments.
        fileWriter.Write(bSeqOffset)

        'comments
        fileWriter.Write(bCpGoffset)

        ' The private area is declared as one byte long but no byte is written for it. The file
        ' ends after the comment bytes.
        fileWriter.Close()
        file.Close()
    End Sub

    ''' <summary>
    ''' Returns the value as two bytes, high byte first. Negatives are first wrapped by adding
    ''' 65536, so −8 gives 65528, which is 255 and 248. A value above 65535 makes the high byte too
    ''' big for CByte, which throws an OverflowException.
    ''' </summary>
    Private Function Integer_to_2Bytes(ByVal Value As Integer) As Byte()
        Dim b(1) As Byte

        If Value < 0 Then Value = 65536 + Value
        Dim iHigh As Integer = Math.Abs(Value) \ 256
        Dim iLow As Integer = Math.Abs(Value) - 256 * iHigh

        b(0) = CByte(iHigh)
        b(1) = CByte(iLow)

        Integer_to_2Bytes = b

    End Function

    ''' <summary>
    ''' Returns the absolute value as four bytes, high byte first. For example, 300 gives 0, 0, 1,
    ''' 44 and 2536 gives 0, 0, 9, 232. The sign of a negative input is dropped.
    ''' </summary>
    Private Function Integer_to_4Bytes(ByVal Value As Integer) As Byte()
        Dim b(3) As Byte

        Dim iVal4 As Integer = Math.Abs(Value) \ 16777216
        Value = Math.Abs(Value) - 16777216 * iVal4
        Dim iVal3 As Integer = Math.Abs(Value) \ 65536
        Value = Math.Abs(Value) - 65536 * iVal3
        Dim iVal2 As Integer = Math.Abs(Value) \ 256
        Dim iVal As Integer = Math.Abs(Value) - 256 * iVal2
        b(0) = CByte(iVal4)
        b(1) = CByte(iVal3)
        b(2) = CByte(iVal2)
        b(3) = CByte(iVal)

        Integer_to_4Bytes = b

    End Function
#End Region

#Region "Menu click Events"
    ''' <summary>
    ''' Toggles the clipping flag read by SCFsave when it fetches the sequence, and keeps the menu
    ''' check mark in step with it.
    ''' </summary>
    Private Sub miClip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miClip.Click
        blnClip = Not blnClip
        miClip.Checked = blnClip
    End Sub

    ''' <summary>
    ''' Both a value outside 2..10 and non-numeric text, which makes CInt throw, reach the same
    ''' message, and igap is left unchanged. A cancelled box returns an empty string, which also
    ''' fails CInt.
    ''' </summary>
    Private Sub miGapPenalty_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miGapPenalty.Click
        Try
            Dim i As Integer = CInt(InputBox("Enter gap penalty value (2 to 10)", "Gap penalty", "3"))
            If i > 10 Or i < 2 Then Throw New Exception
            igap = i
        Catch ex As Exception
            MsgBox("You must enter an integer between 2 and 10.", MsgBoxStyle.Information, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Writes each trace's sequence from the chosen folder into a text file beside it, scanning
    ''' extensions in the order ab1, rsd, abd, scf, esd.
    ''' </summary>
    Private Sub miBatchSaveSeq_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBatchSaveseq.Click
        Dim seq_array(4), strfile, strDir, Trace_Array() As String, sSeq, currSeq As String
        Dim blnSuccess As Boolean
        Dim i, istatus As Integer
        seq_array(1) = "rsd"
        seq_array(0) = "ab1"
        seq_array(2) = "abd"
        seq_array(3) = "scf"
        seq_array(4) = "esd"

        Dim SW As IO.StreamWriter

        Try

            strDir = FileAccessClass.FileString(FileAccessClass.FileJob.Directory, "Select data folder", "")
            If strDir = "Cancel" Or strDir = "" Then Exit Sub


            For i = 0 To seq_array.GetUpperBound(0)
                Trace_Array = IO.Directory.GetFiles(strDir, "*." & seq_array(i))
                For Each strfile In Trace_Array
                    currSeq = strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1).ToLower

                    If seq_array(i) = "rsd" Then
                        istatus = OpenFile(strfile, True)
                        If istatus = 1 Then
                            sSeq = Get_Sequence(True)
                            blnSuccess = True
                        End If
                    ElseIf (seq_array(i) = "ab1") Or (seq_array(i) = "abd") Then
                        istatus = ABIOpen(strfile, True)
                        If istatus = 1 Then
                            sSeq = Get_Sequence(True)
                            blnSuccess = True
                        End If
                    ElseIf seq_array(i) = "esd" Then
                        istatus = ESDOpen(strfile, True)
                        If istatus = 1 Then
                            sSeq = Get_Sequence(True)
                            blnSuccess = True
                        End If
                    ElseIf seq_array(i) = "scf" Then
                        istatus = SCFOpen(strfile, True)
                        If istatus = 1 Then
                            sSeq = Get_Sequence(True)
                            blnSuccess = True
                        End If
                    End If

                    If sSeq <> "" Then
                        ' The output path replaces the last three characters of the path, so
                        ' "run1.ab1" becomes "run1.txt". An existing text file is overwritten.
                        SW = New IO.StreamWriter(strfile.Substring(0, strfile.Length - 3) & "txt", False)
                        SW.WriteLine(sSeq)
                        SW.Close()
                        ' sSeq is cleared so that a later file whose open fails writes nothing.
                        sSeq = ""
                    End If
                Next
            Next

            If blnSuccess Then
                Read_data(ImageArray, False)
                Stats()
                MsgBox("The current sequence is now from file " & ControlChars.CrLf & currSeq, MsgBoxStyle.Information, "Current sequence.")
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Error")

        Finally
            Try
                ' Closes the writer if an exception struck after it was opened. Errors from
                ' closing an already closed writer are ignored.
                If Not (SW Is Nothing) Then SW.Close()
            Catch ex1 As Exception

            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Saves the whole trace, or the range set in the start and stop boxes, with no comment text.
    ''' </summary>
    Private Sub miSaveSCF_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSaveSCF.Click
        Dim strFile, CpG_Array As String
        ' At least 101 samples must be loaded, otherwise nothing is saved.
        If ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        'Save current data into an SCF file.
        strFile = FileAccessClass.FileString(FileAccessClass.FileJob.SaveAs, "Save data file.", "Staden file (*.scf)|*.scf")
        If (strFile = "Cancel" Or strFile = "") Then Exit Sub
        CpG_Array = "No"
        SCFsave(strFile, CpG_Array)

    End Sub

    ''' <summary>
    ''' Opens each ab1, rsd, abd and esd file in the chosen folder and saves it as an SCF file with
    ''' the same base name. Each save uses the current start and stop boxes.
    ''' </summary>
    Private Sub miBatchSCF_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBatchSCF.Click
        Dim seq_array(3), strfile, strDir, Trace_Array() As String, sSeq, currSeq As String
        Dim blnSuccess As Boolean
        Dim CpGarray As String = "No"
        Dim i, istatus As Integer
        seq_array(1) = "rsd"
        seq_array(0) = "ab1"
        seq_array(2) = "abd"
        seq_array(3) = "esd"

        Dim SW As IO.StreamWriter

        Try

            strDir = FileAccessClass.FileString(FileAccessClass.FileJob.Directory, "Select data folder", "")
            If strDir = "Cancel" Or strDir = "" Then Exit Sub


            For i = 0 To seq_array.GetUpperBound(0)

                Trace_Array = IO.Directory.GetFiles(strDir, "*." & seq_array(i))
                For Each strfile In Trace_Array
                    currSeq = strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1).ToLower

                    If seq_array(i) = "rsd" Then
                        istatus = OpenFile(strfile, True)
                        If istatus = 1 Then
                            sSeq = Get_Sequence(True)
                            blnSuccess = True
                        End If
                    ElseIf (seq_array(i) = "ab1") Or (seq_array(i) = "abd") Then
                        istatus = ABIOpen(strfile, True)
                        If istatus = 1 Then
                            sSeq = Get_Sequence(True)
                            blnSuccess = True
                        End If
                    ElseIf seq_array(i) = "esd" Then
                        istatus = ESDOpen(strfile, True)
                        If istatus = 1 Then
                            sSeq = Get_Sequence(True)
                            blnSuccess = True
                        End If
                    ElseIf seq_array(i) = "scf" Then
                        istatus = SCFOpen(strfile, True)
                        If istatus = 1 Then
                            sSeq = Get_Sequence(True)
                            blnSuccess = True
                        End If
                    End If

                    If sSeq <> "" Then
                        ' SCFsave writes from the trace just opened. "x.esd" becomes "x.scf", and
                        ' an existing file of that name is replaced.
                        SCFsave(strfile.Substring(0, strfile.Length - 3) & "scf", CpGarray)
                        sSeq = ""
                    End If

                Next
            Next

            If blnSuccess Then
                Read_data(ImageArray, False)
                Stats()
                MsgBox("The current sequence is now from file " & ControlChars.CrLf & currSeq, MsgBoxStyle.Information, "Current sequence.")
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Error")

        Finally
            Try
                If Not (SW Is Nothing) Then SW.Close()
            Catch ex1 As Exception

            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Asks for a reference file and a data folder, lists every CG position in the reference, and
    ''' passes those positions with the alphabetically sorted files to CG_Hunt.
    ''' </summary>
    Private Sub miCG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCG.Click
        Dim cgPointReference() As Integer
        Dim targetLocation As Integer
        Dim CGform As New CpGFiles
        Dim currentFile As String
        Dim targetSequence As String
        Dim TargetDirectory As String
        Dim strfiles() As String

        CGform.Text = "CpG interactive display data files"
        CGform.ShowDialog()
        If CGform.DialogResult = Windows.Forms.DialogResult.OK Then
            currentFile = CGform.sReference
            targetSequence = OpenTXT(currentFile)
            ' The array always keeps one spare slot. Each hit fills it and adds another, and the
            ' final miss writes −1 there as an end marker.
            ReDim cgPointReference(0)
            targetLocation = -1
            Do
                ' The search starts one past the previous hit and ignores case. For "ACGTcg" it
                ' finds 1, then 4, then misses, giving {1, 4, −1}.
                targetLocation = targetSequence.ToUpper.IndexOf("CG", targetLocation + 1)
                If targetLocation <> -1 Then
                    cgPointReference(cgPointReference.GetUpperBound(0)) = targetLocation
                    ReDim Preserve cgPointReference(cgPointReference.Length)
                Else
                    cgPointReference(cgPointReference.GetUpperBound(0)) = -1
                End If
            Loop Until targetLocation = -1
            ' A −1 in the first slot means no CG was found, so nothing further is done.
            If cgPointReference(0) = -1 Then
                MsgBox("No CG dinucleotide was found in the reference sequence." & ControlChars.CrLf & _
                       "This should the orginal DNA sequence.", MsgBoxStyle.Information, "CG not found")
                Exit Sub
            End If
            TargetDirectory = CGform.sDirectory
            CGform = Nothing
            'Now pull up the directory files, in alphabetical order

            Try
                ' GetFiles returns every file in the folder with its full path, so sorting them
                ' orders the files by name.
                strfiles = IO.Directory.GetFiles(TargetDirectory)
                ' The empty-folder message does not stop the call below, which then receives an
                ' empty list. Any exception from the folder read or from CG_Hunt is ignored.
                If strfiles.Length = 0 Then MsgBox("No files in this folder", MsgBoxStyle.Information, "Empty folder")
                Array.Sort(strfiles)
                CG_Hunt(cgPointReference, targetSequence, strfiles, gWithCpG)
            Catch ex As Exception

            End Try

        End If
    End Sub

#End Region
End Class

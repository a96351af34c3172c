' Reads three binary trace layouts into the form's shared ImageArray, with channels in rows 0 to 3
' and one column per sample, then passes it with the caller's draw flag to Read_data. SCFOpen
' parses a big-endian header and four blocks of signed 16-bit second differences, which it
' integrates twice. ESDOpen and OpenFile walk 20-byte records up to a BAR CODE marker and then
' subtract a baseline blended from per-100-sample minima. OpenFile also smooths the channels,
' separates them against one another and shifts row 0. Each loader sets the window title, raises
' CpGName, and sets intGap, intStep and Current_type before it calls Read_data.
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Windows.Forms 
Imports PPT = Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Interop
Imports Office = Microsoft.Office.Core

Partial Public Class TracePicture
Inherits System.Windows.Forms.Form


#Region " Modified file functions "


    ''' <summary>
    ''' Takes the first four space-separated tokens as byte values, most significant first, so "0 0
    ''' 1 44" gives 1*256 + 44 = 300. A parse failure, fewer than four tokens or an Integer overflow
    ''' is swallowed before intRes is assigned, so the result is 0.
    ''' </summary>
    Private Function GetBinary(ByVal strRest As String) As String
        Dim strSource As String, bTmp() As String
        Dim intRes As Integer
        strSource = strRest
        Dim separators As Char() = New [Char](0) {}
        separators(0) = " "c

        bTmp = strSource.Split(separators)

        Try
            intRes = CInt(bTmp(0)) * 256 * 256 * 256 + CInt(bTmp(1)) * 256 * 256 + CInt(bTmp(2)) * 256 + CInt(bTmp(3))
        Catch e As Exception
        End Try
        Return intRes
    End Function

    ''' <summary>
    ''' Little-endian 16-bit value with bFirst as the low byte: (44, 1) gives 1*256 + 44 = 300, and
    ''' any result lies in 0 to 65535.
    ''' </summary>
    Private Function GetBinary(ByVal bFirst As Byte, ByVal bSecond As Byte) As Integer
        Dim intRes As Integer
        Try
            intRes = CInt(bSecond) * 256 + CInt(bFirst)
        Catch ee As Exception
        End Try
        Return intRes
    End Function

    ''' <summary>
    ''' Returns -1 when the file can't be read, is under 36 bytes, or has a header whose sample
    ''' blocks run past the buffer; otherwise it fills ImageArray, hands it to Read_data and returns
    ''' 1.
    ''' </summary>
    Private Function SCFOpen(ByVal strfile As String, ByVal blnDraw As Boolean) As Integer
        Dim strSeq As String
        Dim bData() As Byte
        Dim i As Integer, j As Integer
        Dim Samples As Integer
        Dim Samples_offset As Integer
        Dim Bases As Integer
        Dim Bases_offset As Integer
        Dim tmp As Integer

        Try

            Dim file1 As FileStream

            file1 = New FileStream(strfile, FileMode.Open, FileAccess.Read)

            ' ReDim takes an upper bound, so the buffer is one byte longer than the file and its
            ' last byte stays 0.
            ReDim bData(CInt(file1.Length))

            file1.Read(bData, 0, CInt(file1.Length))
            file1.Close()


            ' These are set before the header checks, so they stay changed even when the method
            ' later returns -1.
            intGap = 35
            intStep = 9
        Catch ex As Exception
            Return -1
        End Try
        Me.Text = "SCF trace of " + strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        ' The title and the CpGName event change before the content is checked, so a rejected file
        ' still renames the window.
        RaiseEvent CpGName("SCF trace of " + strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1), Me.gCount)

        If Me.Visible = False Then
            Application.DoEvents()
        End If

        ' Thirty-six bytes cover the four header words read below, the last of which ends at
        ' offset 35.
        If bData.Length < 36 Then
            Return -1
        End If

        j = 4 'offset of number of samples
        ' Header words are big-endian: sample count at offset 4, sample data offset at 8, base
        ' count at 28, base offset at 32. Each byte is written out as text and re-parsed by
        ' GetBinary, so a word whose top byte is 128 or more overflows there and reads as 0.
        Samples = GetBinary(bData(j + 0) & " " & bData(j + 1) & " " & bData(j + 2) & " " & bData(j + 3))
        j = 8
        samples_offset = GetBinary(bData(j + 0) & " " & bData(j + 1) & " " & bData(j + 2) & " " & bData(j + 3))
        j = 28
        Bases = GetBinary(bData(j + 0) & " " & bData(j + 1) & " " & bData(j + 2) & " " & bData(j + 3))
        j = 32
        Bases_offset = GetBinary(bData(j + 0) & " " & bData(j + 1) & " " & bData(j + 2) & " " & bData(j + 3))

        j = 54
        Try
            ' Base letters are taken one character per byte; an offset or count past the buffer
            ' ends the loop through the swallowed exception and keeps whatever was read.
            For j = Bases_offset To Bases_offset + Bases - 1

                strSeq = strSeq & Chr(bData(j))
            Next
        Catch ex As Exception

        End Try

        ' Four channels of 2-byte samples need Samples*8 bytes from Samples_offset, so 1000
        ' samples at offset 128 need a file of at least 8128 bytes; Long arithmetic keeps the sum
        ' from overflowing.
        If Samples < 0 OrElse Samples_offset < 0 OrElse _
            CLng(Samples_offset) + CLng(Samples) * 8 > CLng(bData.Length - 1) Then
            Return -1
        End If

        ReDim ImageArray(5, Samples - 1)

        j = 0
        ' The first block goes to row 3, then rows 2, 1 and 0 in file order. Each value is
        ' big-endian and signed 16-bit: bytes 255, 254 give 65534, which becomes -2.
        For i = samples_offset To Samples * 2 + samples_offset - 1 Step 2

            ImageArray(3, j) = bData(i) * 256 + bData(i + 1)
            If ImageArray(3, j) > 32767 Then
                ImageArray(3, j) = ImageArray(3, j) - 65536
            End If

            j += 1
        Next

        j = 0
        ' The loop end is computed once from the current i, which the previous For left one step
        ' past its last value, so each block starts right after the one before it.
        For i = i To Samples * 2 + i - 1 Step 2
            ImageArray(2, j) = bData(i) * 256 + bData(i + 1)
            If ImageArray(2, j) > 32767 Then
                ImageArray(2, j) = ImageArray(2, j) - 65536
            End If

            j += 1
        Next


        j = 0
        For i = i To Samples * 2 + i - 1 Step 2
            ImageArray(1, j) = bData(i) * 256 + bData(i + 1)
            If ImageArray(1, j) > 32767 Then
                ImageArray(1, j) = ImageArray(1, j) - 65536
            End If

            j += 1
        Next


        j = 0
        For i = i To Samples * 2 + i - 1 Step 2
            ImageArray(0, j) = bData(i) * 256 + bData(i + 1)
            If ImageArray(0, j) > 32767 Then
                ImageArray(0, j) = ImageArray(0, j) - 65536
            End If

            j += 1
        Next

        tmp = 0

        ' Each channel is summed cumulatively twice, which turns stored second differences into
        ' sample values: 5, 0, 0 becomes 5, 5, 5 after the first pass and 5, 10, 15 after the
        ' second. Each pass needs tmp reset to 0.
        For i = 0 To ImageArray.GetUpperBound(1)
            ImageArray(0, i) = ImageArray(0, i) + tmp
            tmp = ImageArray(0, i)
        Next
        tmp = 0

        For i = 0 To ImageArray.GetUpperBound(1)
            ImageArray(0, i) = ImageArray(0, i) + tmp
            tmp = ImageArray(0, i)
        Next

        tmp = 0
        For i = 0 To ImageArray.GetUpperBound(1)
            ImageArray(1, i) = ImageArray(1, i) + tmp
            tmp = ImageArray(1, i)
        Next
        tmp = 0
        For i = 0 To ImageArray.GetUpperBound(1)
            ImageArray(1, i) = ImageArray(1, i) + tmp
            tmp = ImageArray(1, i)
        Next
        tmp = 0
        For i = 0 To ImageArray.GetUpperBound(1)
            ImageArray(2, i) = ImageArray(2, i) + tmp
            tmp = ImageArray(2, i)
        Next
        tmp = 0
        For i = 0 To ImageArray.GetUpperBound(1)
            ImageArray(2, i) = ImageArray(2, i) + tmp
            tmp = ImageArray(2, i)
        Next

        tmp = 0
        For i = 0 To ImageArray.GetUpperBound(1)
            ImageArray(3, i) = ImageArray(3, i) + tmp
            tmp = ImageArray(3, i)
        Next
        tmp = 0
        For i = 0 To ImageArray.GetUpperBound(1)

            Try
            Catch ex As Exception
            End Try

            ImageArray(3, i) = ImageArray(3, i) + tmp
            tmp = ImageArray(3, i)

        Next
        Me.Current_type = Seq_Type.scf

        Read_data(ImageArray, blnDraw)


        Return 1


    End Function

    ''' <summary>
    ''' Reads 20-byte records of four single-precision values. If the file can't be read it leaves
    ''' through Exit Function and returns 0, after the title and CpGName have already changed.
    ''' </summary>
    Private Function ESDOpen(ByVal strfile As String, ByVal blnDraw As Boolean) As Integer

        Me.Text = "MegaBace trace of " + strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)

        RaiseEvent CpGName("MegaBace trace of " + strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1), Me.gCount)

        If Me.Visible = False Then
            Application.DoEvents()
        End If

        Dim file1 As FileStream
        Dim bData() As Byte
        Dim intPt As Integer, j As Integer
        Dim smin(), smin2(), smin3(), smin_1() As Integer
        Dim sub_min, sub_min2, sub_min3, sub_min_1 As Single
        Dim wSize As Integer
        Try


            file1 = New FileStream(strfile, FileMode.Open, FileAccess.Read)

            ReDim bData(CInt(file1.Length))

            file1.Read(bData, 0, CInt(file1.Length))
            file1.Close()
            intGap = 18

            intStep = 9


            ' The "/" operator divides as Double and the assignment rounds to an Integer, giving
            ' about one column per 20-byte record.
            wSize = bData.GetUpperBound(0) / 20
        Catch ex As Exception
            Exit Function

        End Try


        ReDim ImageArray(5, wSize * 1)


        j = 0

        ' Reading stops at the first record whose bytes 2 to 10 hold BAR CODE followed by a zero
        ' byte, or at the end of the buffer; columns after the last record read stay 0.
        For intPt = 0 To bData.GetUpperBound(0) - 20 Step 20

            If (bData(intPt + 2) = CByte(Asc("B"))) And _
                (bData(intPt + 3) = CByte(Asc("A"))) And _
                (bData(intPt + 4) = CByte(Asc("R"))) And _
                (bData(intPt + 5) = CByte(Asc(" "))) And _
                (bData(intPt + 6) = CByte(Asc("C"))) And _
                (bData(intPt + 7) = CByte(Asc("O"))) And _
                (bData(intPt + 8) = CByte(Asc("D"))) And _
                (bData(intPt + 9) = CByte(Asc("E"))) And _
                (bData(intPt + 10) = 0) Then Exit For

            ' Floats at record offsets 4, 8, 12 and 16, in the machine's byte order, are scaled by
            ' 1000 into rows 0 to 3, so 0.25 becomes 250.
            ImageArray(0, j) = BitConverter.ToSingle(bData, intPt + 4) * 1000
            ImageArray(1, j) = BitConverter.ToSingle(bData, intPt + 8) * 1000
            ImageArray(2, j) = BitConverter.ToSingle(bData, intPt + 12) * 1000
            ImageArray(3, j) = BitConverter.ToSingle(bData, intPt + 16) * 1000

            j += 1
        Next

        ' The trace is cut into blocks of 100 samples, and the lowest value of each channel per
        ' block is kept; an upper bound of 1050 gives block slots 0 to 10.
        wSize = ImageArray.GetUpperBound(1) \ 100

        ReDim smin(wSize)
        ReDim smin2(wSize)
        ReDim smin3(wSize)
        ReDim smin_1(wSize)

        wSize = 0
        j = 0

        ' Minima start at 1000, so a block whose values all exceed 1000 records 1000.
        smin(wSize) = 1000
        smin_1(wSize) = 1000
        smin2(wSize) = 1000
        smin3(wSize) = 1000

        ' Block 0 covers samples 1 to 100, block 1 covers 101 to 200, and so on; the last 100
        ' samples are not scanned.
        For intPt = 1 To ImageArray.GetUpperBound(1) - 100
            If ImageArray(0, intPt) < smin(wSize) Then
                smin(wSize) = ImageArray(0, intPt)
            End If
            If ImageArray(1, intPt) < smin_1(wSize) Then
                smin_1(wSize) = ImageArray(1, intPt)
            End If
            If ImageArray(2, intPt) < smin2(wSize) Then
                smin2(wSize) = ImageArray(2, intPt)
            End If
            If ImageArray(3, intPt) < smin3(wSize) Then
                smin3(wSize) = ImageArray(3, intPt)
            End If
            j += 1

            If j = 100 Then
                j = 0
                wSize += 1
                smin(wSize) = 1000
                smin_1(wSize) = 1000
                smin2(wSize) = 1000
                smin3(wSize) = 1000
            End If

        Next

        j = 0
        wSize = 0

        ' Each sample subtracts a baseline blended from its block's minimum and the next block's,
        ' weighted j/100 and (101-j)/100. With j=50 and minima 400 (next) and 200 (current), that
        ' is 0.5*400 + 0.51*200 = 302, so the sample loses 302 and gains 1. The last 50 samples
        ' are left uncorrected.
        For intPt = 0 To ImageArray.GetUpperBound(1) - 50
            sub_min3 = CInt(smin3(Math.Min(wSize + 1, smin3.GetUpperBound(0))) * (j / 100) + smin3(wSize) * ((101 - j) / 100))
            sub_min2 = CInt(smin2(Math.Min(wSize + 1, smin2.GetUpperBound(0))) * (j / 100) + smin2(wSize) * ((101 - j) / 100))
            sub_min = CInt(smin(Math.Min(wSize + 1, smin.GetUpperBound(0))) * (j / 100) + smin(wSize) * ((101 - j) / 100))
            sub_min_1 = CInt(smin_1(Math.Min(wSize + 1, smin_1.GetUpperBound(0))) * (j / 100) + smin_1(wSize) * ((101 - j) / 100))

            ImageArray(0, intPt) = ImageArray(0, intPt) - CInt(sub_min) + 1
            ImageArray(1, intPt) = ImageArray(1, intPt) - CInt(sub_min_1) + 1
            ImageArray(2, intPt) = ImageArray(2, intPt) - CInt(sub_min2) + 1
            ImageArray(3, intPt) = ImageArray(3, intPt) - CInt(sub_min3) + 1
            j += 1

            If j = 100 Then
                j = 0
                wSize += 1
                ' Once the next block index would pass the last slot, wSize steps back, so the
                ' remaining samples keep blending the final two blocks while j counts afresh.
                If (wSize + 1) > smin.GetUpperBound(0) Then
                    wSize -= 1
                End If
            End If
        Next
        Me.Current_type = Seq_Type.rsd

        Read_data(ImageArray, blnDraw)


        Return 1


    End Function

    ''' <summary>
    ''' Follows ESDOpen's record walk and baseline but reads 16-bit integers, smooths the channels
    ''' before and after, and separates them against each other. Returns 0 if the file can't be read
    ''' and 1 after Read_data.
    ''' </summary>
    Private Function OpenFile(ByVal strfile As String, ByVal blnDraw As Boolean) As Integer

        Me.Text = "MegaBace trace of " + strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)

        RaiseEvent CpGName("MegaBace trace of " + strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1), Me.gCount)

        If Me.Visible = False Then
            Application.DoEvents()
        End If

        Dim file1 As FileStream
        Dim bData() As Byte
        Dim intPt As Integer, j As Integer
        Dim smin(), smin2(), smin3(), smin_1() As Integer
        Dim sub_min, sub_min2, sub_min3, sub_min_1 As Single
        Dim wSize As Integer
        Try


            file1 = New FileStream(strfile, FileMode.Open, FileAccess.Read)

            ReDim bData(CInt(file1.Length))

            file1.Read(bData, 0, CInt(file1.Length))
            file1.Close()
            intGap = 18

            intStep = 9


            wSize = bData.GetUpperBound(0) / 20
        Catch ex As Exception
            Exit Function

        End Try


        ReDim ImageArray(5, wSize)


        j = 0

        For intPt = 0 To bData.GetUpperBound(0) - 20 Step 20

            If (bData(intPt + 2) = CByte(Asc("B"))) And _
                (bData(intPt + 3) = CByte(Asc("A"))) And _
                (bData(intPt + 4) = CByte(Asc("R"))) And _
                (bData(intPt + 5) = CByte(Asc(" "))) And _
                (bData(intPt + 6) = CByte(Asc("C"))) And _
                (bData(intPt + 7) = CByte(Asc("O"))) And _
                (bData(intPt + 8) = CByte(Asc("D"))) And _
                (bData(intPt + 9) = CByte(Asc("E"))) And _
                (bData(intPt + 10) = 0) Then Exit For

            ' Each value is the low byte plus the next byte times 255, so bytes 10 and 2 give 10 +
            ' 510 = 520.
            ImageArray(0, j) = bData(intPt + 4) + bData(intPt + 5) * 255
            ImageArray(1, j) = bData(intPt + 8) + bData(intPt + 9) * 255
            ImageArray(2, j) = bData(intPt + 12) + bData(intPt + 13) * 255
            ImageArray(3, j) = bData(intPt + 16) + bData(intPt + 17) * 255

            j += 1
        Next

        ' Forward smoothing done in place: each sample becomes the mean of the four after it,
        ' which are not yet overwritten, so 0, 4, 8, 12, 16 gives 10 in the first position. The
        ' last four samples keep their values.
        For intPt = 0 To ImageArray.GetUpperBound(1) - 4

            ImageArray(0, intPt) = (ImageArray(0, intPt + 1) + ImageArray(0, intPt + 2) + ImageArray(0, intPt + 3) + ImageArray(0, intPt + 4)) / 4
            ImageArray(1, intPt) = (ImageArray(1, intPt + 1) + ImageArray(1, intPt + 2) + ImageArray(1, intPt + 3) + ImageArray(1, intPt + 4)) / 4
            ImageArray(2, intPt) = (ImageArray(2, intPt + 1) + ImageArray(2, intPt + 2) + ImageArray(2, intPt + 3) + ImageArray(2, intPt + 4)) / 4
            ImageArray(3, intPt) = (ImageArray(3, intPt + 1) + ImageArray(3, intPt + 2) + ImageArray(3, intPt + 3) + ImageArray(3, intPt + 4)) / 4

        Next

        wSize = ImageArray.GetUpperBound(1) \ 100

        ReDim smin(wSize)
        ReDim smin2(wSize)
        ReDim smin3(wSize)
        ReDim smin_1(wSize)

        wSize = 0
        j = 0

        ' Minima start at Int32.MaxValue, so every block slot that a sample reaches holds a real
        ' minimum; here the scan runs from sample 1 to the end.
        smin(wSize) = Int32.MaxValue
        smin_1(wSize) = Int32.MaxValue
        smin2(wSize) = Int32.MaxValue
        smin3(wSize) = Int32.MaxValue

        For intPt = 1 To ImageArray.GetUpperBound(1)
            If ImageArray(0, intPt) < smin(wSize) Then
                smin(wSize) = ImageArray(0, intPt)
            End If
            If ImageArray(1, intPt) < smin_1(wSize) Then
                smin_1(wSize) = ImageArray(1, intPt)
            End If
            If ImageArray(2, intPt) < smin2(wSize) Then
                smin2(wSize) = ImageArray(2, intPt)
            End If
            If ImageArray(3, intPt) < smin3(wSize) Then
                smin3(wSize) = ImageArray(3, intPt)
            End If
            j += 1

            If j = 100 Then
                j = 0
                wSize += 1
                smin(wSize) = Int32.MaxValue
                smin_1(wSize) = Int32.MaxValue
                smin2(wSize) = Int32.MaxValue
                smin3(wSize) = Int32.MaxValue
            End If

        Next
        ' A last block that no sample reached takes the minima of the block before it.
        If j = 0 And wSize > 0 Then smin(wSize) = smin(wSize - 1) : smin_1(wSize) = smin_1(wSize - 1) : smin2(wSize) = smin2(wSize - 1) : smin3(wSize) = smin3(wSize - 1)

        j = 0
        wSize = 0

        ' Uses the same blended baseline as ESDOpen, but applies it to every sample, including the
        ' tail.
        For intPt = 0 To ImageArray.GetUpperBound(1)
            sub_min3 = CInt(smin3(Math.Min(wSize + 1, smin3.GetUpperBound(0))) * (j / 100) + smin3(wSize) * ((101 - j) / 100))
            sub_min2 = CInt(smin2(Math.Min(wSize + 1, smin2.GetUpperBound(0))) * (j / 100) + smin2(wSize) * ((101 - j) / 100))
            sub_min = CInt(smin(Math.Min(wSize + 1, smin.GetUpperBound(0))) * (j / 100) + smin(wSize) * ((101 - j) / 100))
            sub_min_1 = CInt(smin_1(Math.Min(wSize + 1, smin_1.GetUpperBound(0))) * (j / 100) + smin_1(wSize) * ((101 - j) / 100))

            ImageArray(0, intPt) = ImageArray(0, intPt) - CInt(sub_min) + 1
            ImageArray(1, intPt) = ImageArray(1, intPt) - CInt(sub_min_1) + 1
            ImageArray(2, intPt) = ImageArray(2, intPt) - CInt(sub_min2) + 1
            ImageArray(3, intPt) = ImageArray(3, intPt) - CInt(sub_min3) + 1
            j += 1

            If j = 100 Then
                j = 0
                wSize += 1
                If (wSize + 1) > smin.GetUpperBound(0) Then
                    wSize -= 1
                End If
            End If
        Next

        ' Separates the channels from sample 5 on: row 1 is subtracted from row 0 and twice row 3
        ' from row 2, then rows 3 and 0 lose fractions of each other depending on which is larger,
        ' with each result clamped at 0. Rows 100, 20, 50, 30 give row 0 = 80 and row 2 = 0, and
        ' since 80 > 30, row 3 = 30 - 40, clamped to 0.
        For intPt = 5 To ImageArray.GetUpperBound(1)
            ImageArray(0, intPt) = ImageArray(0, intPt) - ImageArray(1, intPt)
            If ImageArray(0, intPt) < 0 Then
                ImageArray(0, intPt) = 0
            End If
            ImageArray(2, intPt) = ImageArray(2, intPt) - ImageArray(3, intPt) * 2
            If ImageArray(2, intPt) < 0 Then
                ImageArray(2, intPt) = 0
            End If

            If ImageArray(0, intPt) > ImageArray(3, intPt) Then
                ImageArray(3, intPt) = ImageArray(3, intPt) - CInt(ImageArray(0, intPt) / 2)
                If ImageArray(3, intPt) < 0 Then
                    ImageArray(3, intPt) = 0
                End If
            Else
                ImageArray(0, intPt) = ImageArray(0, intPt) - CInt(ImageArray(3, intPt) / 3)
                If ImageArray(0, intPt) < 0 Then
                    ImageArray(0, intPt) = 0
                End If
            End If
            If ImageArray(1, intPt) > ImageArray(3, intPt) Then
                ImageArray(3, intPt) = ImageArray(3, intPt) - CInt(ImageArray(1, intPt) / 4)
                If ImageArray(3, intPt) < 0 Then
                    ImageArray(3, intPt) = 0
                End If
            End If

            If ImageArray(0, intPt) > ImageArray(3, intPt) Then
                ImageArray(3, intPt) = ImageArray(3, intPt) - CInt(ImageArray(0, intPt) / 5)
                If ImageArray(3, intPt) < 0 Then
                    ImageArray(3, intPt) = 0
                End If
            End If

            ' Each row 0 value is read here before a later pass overwrites it, and column intPt-5
            ' was already processed, so the channel shifts five columns earlier. The last five
            ' columns of row 0 keep their unshifted values.
            ImageArray(0, intPt - 5) = ImageArray(0, intPt)
        Next

        ' A second forward four-sample average smooths the separated channels and again leaves the
        ' last four columns as they are.
        For intPt = 0 To ImageArray.GetUpperBound(1) - 4

            ImageArray(0, intPt) = (ImageArray(0, intPt + 1) + ImageArray(0, intPt + 2) + ImageArray(0, intPt + 3) + ImageArray(0, intPt + 4)) / 4
            ImageArray(1, intPt) = (ImageArray(1, intPt + 1) + ImageArray(1, intPt + 2) + ImageArray(1, intPt + 3) + ImageArray(1, intPt + 4)) / 4
            ImageArray(2, intPt) = (ImageArray(2, intPt + 1) + ImageArray(2, intPt + 2) + ImageArray(2, intPt + 3) + ImageArray(2, intPt + 4)) / 4
            ImageArray(3, intPt) = (ImageArray(3, intPt + 1) + ImageArray(3, intPt + 2) + ImageArray(3, intPt + 3) + ImageArray(3, intPt + 4)) / 4

        Next

        ' Both MegaBace loaders report the rsd type to the rest of the form.
        Me.Current_type = Seq_Type.rsd

        Read_data(ImageArray, blnDraw)


        Return 1


    End Function


#End Region

End Class

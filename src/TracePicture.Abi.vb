' Reads a trace file into the form's ImageArray and hands that array to Read_data. ABIOpen loads
' the whole file and scans it backwards for four-character directory tags. It takes a four-letter
' order from the FWO_ entry and four blocks from DATA entries tagged 9 to 12, then fills one row
' per block with four-sample averages. If those entries are not all found, or tag 8 comes first,
' it falls back to ABIRawOpen, which uses DATA tags 1 to 4 and converts, smooths, baselines and
' realigns the samples itself. BlockFits keeps both readers from indexing past the buffer, and
' both set the title, raise CpGName and set Current_type before Read_data.
Option Explicit On

Imports Microsoft.Office.Interop


Partial Public Class TracePicture
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Returns -1 when the file cannot be read. Returns 0 when the user declines raw data or a
    ''' block lies outside the file. Otherwise returns 1, or the raw reader's result after falling back to raw data.
    ''' </summary>
    Private Function ABIOpen(ByVal strfile As String, ByVal blnDraw As Boolean) As Integer
        'If blnDraw is True it reads the data an tries to display it
        'If it is false, it does not put data on the screen, it only takes the base calls and
        ' loads the data in memory
        Dim k As String, kk As String
        Dim intSNOffset As Integer, blocklenght As Integer
        Dim FileByteArray() As Byte
        Dim myString As String, i As Integer
        Dim prot(3) As DataStructure
        Dim v1 As DataStructure

        Try
            Dim abifile As System.IO.FileStream
            abifile = New System.IO.FileStream(strfile, IO.FileMode.Open, IO.FileAccess.Read)

            ' ReDim takes an upper bound, so the array has one element more than the file has
            ' bytes, and that last element stays zero.
            ReDim FileByteArray(abifile.Length)
            abifile.Read(FileByteArray, 0, abifile.Length)
            abifile.Close()
        Catch ex As Exception
            Return -1
        End Try
        ' When the path has no separator, LastIndexOf gives -1 and Substring(0) keeps the whole
        ' string as the displayed name.
        Me.Text = "ABI trace of " & strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        RaiseEvent CpGName("ABI trace of " & strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1), gCount)

        ' Pending window messages are processed only while the form is hidden, before the file
        ' scan runs.
        If Me.Visible = False Then
            System.Windows.Forms.Application.DoEvents()
        End If
        v1 = New DataStructure
        intGap = 50
        intStep = 7

        'Look for the SN
        For i = FileByteArray.GetUpperBound(0) - 40 To 0 Step -1
            ' The scan starts 40 bytes before the end of the buffer, so every offset read below,
            ' up to i+23, stays inside the array.
            myString = Chr(FileByteArray(i)) & Chr(FileByteArray(i + 1)) & Chr(FileByteArray(i + 2)) & Chr(FileByteArray(i + 3))
            If myString = "S/N%" Then
                ' intSNOffset is set here and in ABIRawOpen but is not read later in either
                ' method.
                intSNOffset = Me.GetBinary(FileByteArray(i + 20) & " " & FileByteArray(i + 21) & " " & FileByteArray(i + 22) & " " & FileByteArray(i + 23))
                Exit For
            End If
        Next i

        'read the data
        For i = FileByteArray.GetUpperBound(0) - 40 To 0 Step -1
            With v1
                myString = Chr(FileByteArray(i)) & Chr(FileByteArray(i + 1)) & Chr(FileByteArray(i + 2)) & Chr(FileByteArray(i + 3))

                Select Case myString
                    Case "FWO_"
                        v1.Name = "FWO_"
                        'This indicates the base order. Original DATA9-12
                        k = Chr(FileByteArray(i + 20)) & Chr(FileByteArray(i + 21)) & Chr(FileByteArray(i + 22)) & Chr(FileByteArray(i + 23))

                    Case "DATA"
                        ' Each field goes to GetBinary as a string of four decimal byte values
                        ' separated by spaces; the two-byte fields at i+8 and i+10 are padded with
                        ' two leading zeros to fill four slots.
                        v1.Name = Chr(FileByteArray(i)) & Chr(FileByteArray(i + 1)) & Chr(FileByteArray(i + 2)) & Chr(FileByteArray(i + 3))
                        .Tag_Number = Me.GetBinary(FileByteArray(i + 4) & " " & FileByteArray(i + 5) & " " & FileByteArray(i + 6) & " " & FileByteArray(i + 7))
                        .Var_Type = Me.GetBinary(0 & " " & 0 & " " & FileByteArray(i + 8) & " " & FileByteArray(i + 9))
                        .Var_Length = Me.GetBinary(0 & " " & 0 & " " & FileByteArray(i + 10) & " " & FileByteArray(i + 11))
                        .Element_Lenght = Me.GetBinary(FileByteArray(i + 12) & " " & FileByteArray(i + 13) & " " & FileByteArray(i + 14) & " " & FileByteArray(i + 15))
                        .byteLenght = Me.GetBinary(FileByteArray(i + 16) & " " & FileByteArray(i + 17) & " " & FileByteArray(i + 18) & " " & FileByteArray(i + 19))
                        .Start = Me.GetBinary(FileByteArray(i + 20) & " " & FileByteArray(i + 21) & " " & FileByteArray(i + 22) & " " & FileByteArray(i + 23))
                        ' k holds the four letters from the last FWO_ entry met in the backward
                        ' scan, so only DATA entries lying before FWO_ in the file see it; the
                        ' matching tags below keep one letter, with slot n always getting letter
                        ' n.
                        v1.Sequence = k

                        ' Tag 9 fills slot 0, and the scan stops as soon as tag 9 is found while
                        ' slot 3 (tag 12) is already filled; slots 1 and 2 are checked later.
                        If v1.Tag_Number = 9 Then
                            v1.Sequence = k.Substring(0, 1)
                            prot(0) = v1
                            If Not prot(3) Is Nothing Then
                                Exit For
                            End If
                        ElseIf v1.Tag_Number = 10 Then
                            v1.Sequence = k.Substring(1, 1)
                            prot(1) = v1
                        ElseIf v1.Tag_Number = 11 Then
                            v1.Sequence = k.Substring(2, 1)
                            prot(2) = v1
                        ElseIf v1.Tag_Number = 12 Then
                            v1.Sequence = k.Substring(3, 1)
                            prot(3) = v1
                        ElseIf v1.Tag_Number = 8 Then
                            ' Reaching tag 8 means the scan passed the processed tags without the
                            ' early exit, so the processed set is treated as incomplete. The user
                            ' is asked only when blnDraw is False; when drawing, the raw data
                            ' opens without asking. The raw reader's result is returned.
                            If Not blnDraw Then
                                Dim t As MsgBoxResult = MsgBox("This file appears to contain no processed data." & vbCrLf & _
                                    "Do you want to view the raw data?", MsgBoxStyle.YesNo, "Unprocessed file")

                                If t = MsgBoxResult.No Then
                                    Return 0
                                End If
                            End If

                            'call  a function that reads the raw data
                            Return ABIRawOpen(strfile, blnDraw)
                        End If
                End Select
            End With
            ' A fresh DataStructure is made on every position, so an entry already stored in prot
            ' is not overwritten by later fields.
            v1 = Nothing
            v1 = New DataStructure
        Next i


        'If the data does not have processed data, ask the user
        'if he wants to go to raw data
        For i = 0 To 3
            ' The first empty slot decides the outcome and both branches return, so the prompt is
            ' shown at most once.
            If prot(i) Is Nothing Then
                If Not blnDraw Then
                    Dim t As MsgBoxResult = MsgBox("This file appears to contain no processed data." & vbCrLf & _
                        "Do you want to view the raw data?", MsgBoxStyle.YesNo, "Unprocessed file")

                    If t = MsgBoxResult.No Then
                        Return 0
                    End If
                End If

                'call  a function that reads the raw data
                Return ABIRawOpen(strfile, blnDraw)
            End If
        Next i


        ' All four blocks are read with slot 3's byte length. BlockFits then checks each block's
        ' own start against that same length.
        With prot(3)
            blocklenght = .byteLenght
        End With
        For i = 0 To 3
            If Not BlockFits(prot(i), blocklenght, FileByteArray.Length) Then
                Return 0
            End If
        Next i
        'We create the data structure to save the trace of each base
        ReDim ImageArray(5, blocklenght / 2)

        Dim Index As Integer, start_x As Integer
        Index = 0

        With prot(Index)
            start_x = 0
            ' The loop stops 14 bytes short of the block end. Its furthest read, at i+7, is
            ' Start+length-7, which stays inside the block that BlockFits accepted.
            For i = .Start To .Start + blocklenght - 14 Step 2
                ' Four consecutive two-byte values, each high byte times 256 plus low byte, are
                ' averaged. For example, 100, 104, 96 and 100 give 400/4 = 100. The row comes from
                ' the block's Array_Index, not from its slot number.
                ImageArray(.Array_Index, start_x) = (FileByteArray(i) * 256 + FileByteArray(i + 1) + FileByteArray(i + 2) * 256 + FileByteArray(i + 3) + FileByteArray(i + 4) * 256 + FileByteArray(i + 5) + FileByteArray(i + 6) * 256 + FileByteArray(i + 7)) / 4
                start_x += 1
            Next i
        End With
        Index = 1

        With prot(Index)
            start_x = 0
            For i = .Start To .Start + blocklenght - 14 Step 2
                ImageArray(.Array_Index, start_x) = (FileByteArray(i) * 256 + FileByteArray(i + 1) + FileByteArray(i + 2) * 256 + FileByteArray(i + 3) + FileByteArray(i + 4) * 256 + FileByteArray(i + 5) + FileByteArray(i + 6) * 256 + FileByteArray(i + 7)) / 4
                start_x += 1
            Next i
        End With
        Index = 2

        With prot(Index)
            start_x = 0
            For i = .Start To .Start + blocklenght - 14 Step 2
                ImageArray(.Array_Index, start_x) = (FileByteArray(i) * 256 + FileByteArray(i + 1) + FileByteArray(i + 2) * 256 + FileByteArray(i + 3) + FileByteArray(i + 4) * 256 + FileByteArray(i + 5) + FileByteArray(i + 6) * 256 + FileByteArray(i + 7)) / 4
                start_x += 1
            Next i
        End With
        Index = 3

        With prot(Index)
            start_x = 0
            For i = .Start To .Start + blocklenght - 14 Step 2
                ImageArray(.Array_Index, start_x) = (FileByteArray(i) * 256 + FileByteArray(i + 1) + FileByteArray(i + 2) * 256 + FileByteArray(i + 3) + FileByteArray(i + 4) * 256 + FileByteArray(i + 5) + FileByteArray(i + 6) * 256 + FileByteArray(i + 7)) / 4
                start_x += 1
            Next i
        End With

        Current_type = Seq_Type.ab1

        ' Current_type must be set before this call. Read_data receives the filled array and the
        ' same blnDraw flag.
        Call Read_data(ImageArray, blnDraw)
        Return 1
    End Function
    ''' <summary>
    ''' Returns -1 when the file cannot be read and 0 when a block is missing or out of range or any
    ''' later step throws; otherwise it returns 1 after Read_data. Unlike ABIOpen it never prompts
    ''' the user.
    ''' </summary>
    Private Function ABIRawOpen(ByVal strfile As String, ByVal blnDraw As Boolean) As Integer
        'If blnDraw is True => display the trace
        'else => do not draw, just load de data
        Dim k As String, kk As String
        Dim intSNOffset As Integer, b1 As Integer, b2 As Integer, b3 As Integer
        Dim FileByteArray() As Byte
        Dim myString As String, i As Integer
        Dim prot(3) As DataStructure
        Dim v1 As DataStructure

        Try
            Dim abifile As System.IO.FileStream
            abifile = New System.IO.FileStream(strfile, IO.FileMode.Open, IO.FileAccess.Read)

            ReDim FileByteArray(abifile.Length)
            abifile.Read(FileByteArray, 0, abifile.Length)
            abifile.Close()
        Catch ex As Exception
            Return -1
        End Try
        Me.Text = "ABI trace of " & strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        RaiseEvent CpGName("ABI trace of " & strfile.Substring(strfile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1), gCount)

        If Me.Visible = False Then
            System.Windows.Forms.Application.DoEvents()
        End If

        v1 = New DataStructure
        intGap = 50
        intStep = 7

        Dim bytBaseArray() As Byte, bytCAverage As Single, bytTAverage As Single
        Dim bytAAverage As Single, bytGAverage As Single
        Dim intBlocklenght As Integer, bytAerror() As Integer, bytTerror() As Integer
        Dim bytGerror() As Integer, bytCerror() As Integer, bytAError1 As Integer
        Dim bytCError1 As Integer, bytTError1 As Integer, bytGError1 As Integer
        Dim index1 As Integer, serie_index As Integer

        ' Every exception from here to the end, including index errors in the scans, is caught
        ' below and turned into a return of 0.
        Try
            'Look for the SN
            For i = FileByteArray.GetUpperBound(0) - 40 To 0 Step -1
                myString = Chr(FileByteArray(i)) & Chr(FileByteArray(i + 1)) & Chr(FileByteArray(i + 2)) & Chr(FileByteArray(i + 3))
                If myString = "S/N%" Then
                    intSNOffset = Me.GetBinary(FileByteArray(i + 20) & " " & FileByteArray(i + 21) & " " & FileByteArray(i + 22) & " " & FileByteArray(i + 23))
                    Exit For
                End If
            Next i

            'Extract the Data
            For i = FileByteArray.GetUpperBound(0) - 40 To 0 Step -1
                With v1
                    myString = Chr(FileByteArray(i)) & Chr(FileByteArray(i + 1)) & Chr(FileByteArray(i + 2)) & Chr(FileByteArray(i + 3))
                    Select Case myString
                        Case "FWO_"
                            v1.Name = "FWO_"
                            'This indicates the base order. Original DATA9-12
                            k = Chr(FileByteArray(i + 20)) & Chr(FileByteArray(i + 21)) & Chr(FileByteArray(i + 22)) & Chr(FileByteArray(i + 23))

                        Case "DATA"
                            v1.Name = Chr(FileByteArray(i)) & Chr(FileByteArray(i + 1)) & Chr(FileByteArray(i + 2)) & Chr(FileByteArray(i + 3))
                            .Tag_Number = Me.GetBinary(FileByteArray(i + 4) & " " & FileByteArray(i + 5) & " " & FileByteArray(i + 6) & " " & FileByteArray(i + 7))
                            .Var_Type = Me.GetBinary(0 & " " & 0 & " " & FileByteArray(i + 8) & " " & FileByteArray(i + 9))
                            .Var_Length = Me.GetBinary(0 & " " & 0 & " " & FileByteArray(i + 10) & " " & FileByteArray(i + 11))
                            .Element_Lenght = Me.GetBinary(FileByteArray(i + 12) & " " & FileByteArray(i + 13) & " " & FileByteArray(i + 14) & " " & FileByteArray(i + 15))
                            .byteLenght = Me.GetBinary(FileByteArray(i + 16) & " " & FileByteArray(i + 17) & " " & FileByteArray(i + 18) & " " & FileByteArray(i + 19))
                            .Start = Me.GetBinary(FileByteArray(i + 20) & " " & FileByteArray(i + 21) & " " & FileByteArray(i + 22) & " " & FileByteArray(i + 23))
                            v1.Sequence = k

                            ' Raw tags 1, 2, 3 and 4 go to slots 1, 3, 0 and 2, and each slot
                            ' takes the letter of k at its own index, as in ABIOpen. The scan
                            ' stops once tag 1 is found while slot 3 is filled.
                            If v1.Tag_Number = 1 Then
                                v1.Sequence = k.Substring(1, 1)
                                prot(1) = v1
                                If Not prot(3) Is Nothing Then
                                    Exit For
                                End If
                            ElseIf v1.Tag_Number = 2 Then
                                v1.Sequence = k.Substring(3, 1)
                                prot(3) = v1
                            ElseIf v1.Tag_Number = 3 Then
                                v1.Sequence = k.Substring(0, 1)
                                prot(0) = v1
                            ElseIf v1.Tag_Number = 4 Then
                                v1.Sequence = k.Substring(2, 1)
                                prot(2) = v1
                            End If
                    End Select
                End With
                v1 = Nothing
                v1 = New DataStructure
            Next i


            'We create the data structure to save the trace of each base
            With prot(3)
                intBlocklenght = .byteLenght
            End With
            For i = 0 To 3
                ' BlockFits returns False for a missing slot, so an absent tag ends the method
                ' here with 0.
                If Not BlockFits(prot(i), intBlocklenght, FileByteArray.Length) Then
                    Return 0
                End If
            Next i
            ' The ten extra columns leave room for row 1, which starts at column 10; its last
            ' column is length/2+3.
            ReDim ImageArray(5, intBlocklenght / 2 + 10)

            Dim base_array As Integer, start_x As Integer

            'Process the information
            base_array = 0 : start_x = 0
            With prot(base_array)
                ' Row 0 starts at column 3 and row 1 at column 10, while rows 2 and 3 start at
                ' column 0. Rows are indexed by slot here, not by Array_Index.
                start_x = 3
                For i = .Start To .Start + intBlocklenght - 14 Step 2
                    ImageArray(base_array, start_x) = FileByteArray(i) * 256 + FileByteArray(i + 1)
                    ' Converts the unsigned 16-bit value to signed. Bytes 255 and 254 give 65534,
                    ' which becomes -2.
                    If ImageArray(base_array, start_x) > 32767 Then
                        ImageArray(base_array, start_x) = ImageArray(base_array, start_x) - 65536
                    End If
                    start_x += 1
                Next i
            End With

            base_array = 1 : start_x = 0
            With prot(base_array)
                start_x = 10
                For i = .Start To .Start + intBlocklenght - 14 Step 2
                    ImageArray(base_array, start_x) = FileByteArray(i) * 256 + FileByteArray(i + 1)
                    If ImageArray(base_array, start_x) > 32767 Then
                        ImageArray(base_array, start_x) = ImageArray(base_array, start_x) - 65536
                    End If
                    start_x += 1
                Next i
            End With

            base_array = 2 : start_x = 0
            With prot(base_array)
                start_x = 0
                For i = .Start To .Start + intBlocklenght - 14 Step 2
                    ImageArray(base_array, start_x) = FileByteArray(i) * 256 + FileByteArray(i + 1)
                    If ImageArray(base_array, start_x) > 32767 Then
                        ImageArray(base_array, start_x) = ImageArray(base_array, start_x) - 65536
                    End If
                    start_x += 1
                Next i
            End With

            base_array = 3 : start_x = 0
            With prot(base_array)
                start_x = 0
                For i = .Start To .Start + intBlocklenght - 14 Step 2
                    ImageArray(base_array, start_x) = FileByteArray(i) * 256 + FileByteArray(i + 1)
                    If ImageArray(base_array, start_x) > 32767 Then
                        ImageArray(base_array, start_x) = ImageArray(base_array, start_x) - 65536
                    End If
                    start_x += 1
                Next i
            End With



            'Baseline the array
            serie_index = ImageArray.GetUpperBound(1) \ 100
            bytCerror = New Integer(serie_index) {}
            bytGerror = New Integer(serie_index) {}
            bytAerror = New Integer(serie_index) {}
            bytTerror = New Integer(serie_index) {}
            Dim z As Integer

            ' Runs in place in rising order and reads only columns z+1 to z+4, which are not yet
            ' overwritten. Each column becomes the mean of the next four original values, which
            ' also moves every row one column left. The last four columns are left unchanged.
            For z = 0 To ImageArray.GetUpperBound(1) - 4
                ImageArray(0, z) = (ImageArray(0, z + 1) + ImageArray(0, z + 2) + ImageArray(0, z + 3) + ImageArray(0, z + 4)) / 4
                ImageArray(1, z) = (ImageArray(1, z + 1) + ImageArray(1, z + 2) + ImageArray(1, z + 3) + ImageArray(1, z + 4)) / 4
                ImageArray(2, z) = (ImageArray(2, z + 1) + ImageArray(2, z + 2) + ImageArray(2, z + 3) + ImageArray(2, z + 4)) / 4
                ImageArray(3, z) = (ImageArray(3, z + 1) + ImageArray(3, z + 2) + ImageArray(3, z + 3) + ImageArray(3, z + 4)) / 4
            Next z

            serie_index = 0 : index1 = 0
            ' 1000 is the starting ceiling for each segment's smallest absolute value, so a
            ' segment whose values never fall below it stays at 1000.
            bytCerror(serie_index) = 1000
            bytGerror(serie_index) = 1000
            bytAerror(serie_index) = 1000
            bytTerror(serie_index) = 1000

            ' Column 0 is skipped and the last 100 columns are not scanned. Segment 0 covers
            ' columns 1 to 100, and each later segment covers the next 100.
            For z = 1 To ImageArray.GetUpperBound(1) - 100
                If Math.Abs(ImageArray(0, z)) < bytCerror(serie_index) Then
                    bytCerror(serie_index) = Math.Abs(ImageArray(0, z))
                End If
                If Math.Abs(ImageArray(1, z)) < bytGerror(serie_index) Then
                    bytGerror(serie_index) = Math.Abs(ImageArray(1, z))
                End If
                If Math.Abs(ImageArray(2, z)) < bytAerror(serie_index) Then
                    bytAerror(serie_index) = Math.Abs(ImageArray(2, z))
                End If
                If Math.Abs(ImageArray(3, z)) < bytTerror(serie_index) Then
                    bytTerror(serie_index) = Math.Abs(ImageArray(3, z))
                End If
                index1 += 1
                If index1 = 100 Then
                    index1 = 0
                    serie_index += 1
                    bytCerror(serie_index) = 1000
                    bytGerror(serie_index) = 1000
                    bytAerror(serie_index) = 1000
                    bytTerror(serie_index) = 1000
                End If

            Next z

            index1 = 0 : serie_index = 0

            ' Columns past the bound minus 50 are not baselined and keep their smoothed values.
            For z = 0 To ImageArray.GetUpperBound(1) - 50
                ' Blends the current segment minimum with the next one by position inside the
                ' segment. With minima 40 and 60 at index1 = 50, it gives 60*0.50 + 40*0.51 =
                ' 50.4, rounded to 50. Because the current weight is (101-index1)/100, the two
                ' weights add up to 1.01.
                bytCAverage = CInt((bytCerror(serie_index + 1) * (index1 / 100)) + (bytCerror(serie_index) * ((101 - index1) / 100)))
                bytGAverage = CInt((bytGerror(serie_index + 1) * (index1 / 100)) + (bytGerror(serie_index) * ((101 - index1) / 100)))
                bytAAverage = CInt((bytAerror(serie_index + 1) * (index1 / 100)) + (bytAerror(serie_index) * ((101 - index1) / 100)))
                bytTAverage = CInt((bytTerror(serie_index + 1) * (index1 / 100)) + (bytTerror(serie_index) * ((101 - index1) / 100)))

                ' Subtracts the rounded baseline and adds 1. Continuing the example, a value of
                ' 300 becomes 300 - 50 + 1 = 251.
                ImageArray(0, z) = ImageArray(0, z) - CInt(bytCAverage) + 1
                ImageArray(1, z) = ImageArray(1, z) - CInt(bytGAverage) + 1
                ImageArray(2, z) = ImageArray(2, z) - CInt(bytAAverage) + 1
                ImageArray(3, z) = ImageArray(3, z) - CInt(bytTAverage) + 1

                index1 += 1

                If index1 = 100 Then
                    index1 = 0
                    serie_index += 1
                    ' Keeps serie_index+1 within the arrays. Once the last pair is reached, the
                    ' index stays there for the remaining columns.
                    If serie_index + 1 > (bytCerror.GetUpperBound(0)) Then
                        serie_index -= 1
                    End If
                End If

            Next z

            ' Moves row 0 eight columns left and row 1 three columns left, for columns 10 up to
            ' the bound minus 50. Combined with their starting columns 3 and 10, a sample n that
            ' rows 2 and 3 hold at column n ends up at n-5 in row 0 and at n+7 in row 1.
            For z = 10 To ImageArray.GetUpperBound(1) - 50
                ImageArray(0, z - 8) = ImageArray(0, z)
                ImageArray(1, z - 3) = ImageArray(1, z)
            Next z


            'Get the data
            Current_type = Seq_Type.ab1
            Call Read_data(ImageArray, blnDraw)
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Accepts a block only when it exists, its start and the length are not negative, and start
    ''' plus length does not pass the buffer length.
    ''' </summary>
    Private Function BlockFits(ByVal block As DataStructure, ByVal length As Integer, ByVal dataLength As Integer) As Boolean
        If block Is Nothing Then
            Return False
        End If
        ' The sum is computed in Long so that large values read from the file cannot overflow
        ' Integer. For example, start 100 with length 900 passes against a buffer of 1001 because
        ' 1000 <= 1001.
        Return CLng(block.Start) >= 0 AndAlso length >= 0 AndAlso CLng(block.Start) + CLng(length) <= CLng(dataLength)
    End Function

End Class

''' <summary>
''' Makes the program's input files: a reference with CG sites, bisulphite reads of it, and each
''' trace format as shared/trace-inputs.md describes the readers.
''' </summary>
Public Module Inputs
    ''' <summary>Positions of the CG sites in Reference.</summary>
    Public ReadOnly Sites As Integer() = {30, 60, 90, 120, 150}
    ''' <summary>A 200-base reference with CG only at Sites.</summary>
    Public ReadOnly Reference As String = MakeReference()

    Private Function MakeReference() As String
        Dim rnd As New Random(7)
        Dim sb As New Text.StringBuilder
        While sb.Length < 200
            Dim c As Char = "ACGT"(rnd.Next(4))
            If Sites.Contains(sb.Length) Then
                sb.Append("CG")
            ElseIf Not (c = "G"c AndAlso sb.Length > 0 AndAlso sb(sb.Length - 1) = "C"c) AndAlso Not (c = "C"c AndAlso Sites.Contains(sb.Length + 1)) Then
                sb.Append(c)
            End If
        End While
        Return sb.ToString(0, 200)
    End Function

    ''' <summary>The forward bisulphite read: C stays only at the methylated sites ("CG"), every other C becomes T.</summary>
    Public Function Bisulphite(ByVal strCalls As String()) As String
        Dim ch() As Char = Reference.Replace("C", "T").ToCharArray()
        For i As Integer = 0 To Sites.Length - 1
            If strCalls(i) = "CG" Then ch(Sites(i)) = "C"c
        Next
        Return New String(ch)
    End Function

    ''' <summary>The same read sequenced from its other end: the reverse complement.</summary>
    Public Function Reverse(ByVal strSeq As String) As String
        Return New String(strSeq.Reverse().Select(Function(c) "TGCA"("ACGT".IndexOf(c))).ToArray())
    End Function

    Public Function Folder() As String
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "cpg" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(strDir)
        Return strDir
    End Function

    ''' <summary>A folder holding the reference, ref.txt, and an empty reads folder beside it, which is returned.</summary>
    Public Function RunFolder(ByRef strRef As String) As String
        Dim strTop As String = Folder()
        strRef = Path.Combine(strTop, "ref.txt")
        WriteText(strRef, Reference)
        Return Directory.CreateDirectory(Path.Combine(strTop, "reads")).FullName
    End Function

    Public Sub WriteText(ByVal strFile As String, ByVal strSeq As String)
        File.WriteAllText(strFile, ">" & Path.GetFileName(strFile) & vbCrLf & strSeq & vbCrLf)
    End Sub

    ''' <summary>Channel rows T=0, G=1, C=2, A=3; a Gaussian peak every 12 scans from scan 20.</summary>
    Public Function Channels(ByVal strSeq As String, Optional ByVal dblScale As Double = 1) As Integer(,)
        Dim intScans As Integer = strSeq.Length * 12 + 40
        Dim ar(3, intScans - 1) As Integer
        For b As Integer = 0 To strSeq.Length - 1
            Dim row As Integer = "TGCA".IndexOf(strSeq(b))
            Dim height As Integer = (500 + (b * 37) Mod 300) * dblScale
            For x As Integer = Math.Max(0, 20 + b * 12 - 12) To Math.Min(intScans - 1, 20 + b * 12 + 12)
                ar(row, x) += CInt(height * Math.Exp(-((x - 20 - b * 12) ^ 2) / (2 * 2.2 * 2.2)))
            Next
        Next
        Return ar
    End Function

    Private Sub BigEndian(ByVal bw As BinaryWriter, ByVal value As Long, ByVal intBytes As Integer)
        For i As Integer = intBytes - 1 To 0 Step -1
            bw.Write(CByte((value >> (8 * i)) And &HFF))
        Next
    End Sub

    ''' <summary>ABI: four data blocks, their DATA entries, then FWO_ "GATC". Raw uses DATA 1-4 and the raw reader's channel shifts.</summary>
    Public Sub WriteAbi(ByVal strFile As String, ByVal ar As Integer(,), Optional ByVal bRaw As Boolean = False)
        Dim intScans As Integer = ar.GetLength(1)
        Using bw As New BinaryWriter(File.Create(strFile))
            bw.Write(New Byte(127) {})
            Dim offsets(3) As Long
            For k As Integer = 0 To 3
                Dim row As Integer = "TGCA".IndexOf("GATC"(k))
                ' The raw reader moves T 5 scans earlier and G 7 later, so they are written the other way.
                Dim intShift As Integer = If(Not bRaw, 0, If(row = 0, -5, If(row = 1, 7, 0)))
                offsets(k) = bw.BaseStream.Position
                For x As Integer = 0 To intScans - 1
                    BigEndian(bw, If(x + intShift >= 0 AndAlso x + intShift < intScans, ar(row, x + intShift), 0), 2)
                Next
            Next
            For k As Integer = 0 To 3
                bw.Write("DATA".ToCharArray())
                BigEndian(bw, If(bRaw, 1 + k, 9 + k), 4)
                BigEndian(bw, 4, 2)
                BigEndian(bw, 2, 2)
                BigEndian(bw, intScans, 4)
                BigEndian(bw, intScans * 2, 4)
                BigEndian(bw, offsets(k), 4)
                BigEndian(bw, 0, 4)
            Next
            bw.Write("FWO_".ToCharArray())
            BigEndian(bw, 1, 4)
            BigEndian(bw, 2, 2)
            BigEndian(bw, 1, 2)
            BigEndian(bw, 4, 4)
            BigEndian(bw, 4, 4)
            bw.Write("GATC".ToCharArray())
            BigEndian(bw, 0, 4)
            bw.Write(New Byte(63) {})
        End Using
    End Sub

    ''' <summary>SCF: 128-byte header, then A, C, G, T blocks of Int16 second differences.</summary>
    Public Sub WriteScf(ByVal strFile As String, ByVal ar As Integer(,))
        Dim intScans As Integer = ar.GetLength(1)
        Using bw As New BinaryWriter(File.Create(strFile))
            Dim header(127) As Byte
            Text.Encoding.ASCII.GetBytes(".scf").CopyTo(header, 0)
            bw.Write(header)
            bw.Seek(4, SeekOrigin.Begin)
            BigEndian(bw, intScans, 4)
            BigEndian(bw, 128, 4)
            bw.Seek(128, SeekOrigin.Begin)
            For Each row As Integer In {3, 2, 1, 0}
                Dim p1, p2 As Integer
                For x As Integer = 0 To intScans - 1
                    BigEndian(bw, ar(row, x) - 2 * p1 + p2, 2)
                    p2 = p1
                    p1 = ar(row, x)
                Next
            Next
        End Using
    End Sub

    ''' <summary>MegaBACE: 20-byte records (T, G, C, A at 4, 8, 12, 16) ending in a "BAR CODE" record; rsd as lo/hi bytes, esd as Singles / 1000.</summary>
    Public Sub WriteMegaBace(ByVal strFile As String, ByVal ar As Integer(,))
        Dim bRsd As Boolean = strFile.EndsWith(".rsd")
        Using bw As New BinaryWriter(File.Create(strFile))
            For x As Integer = 0 To ar.GetLength(1) - 1
                bw.Write(0)
                For row As Integer = 0 To 3
                    If bRsd Then
                        bw.Write(CByte(ar(row, x) Mod 255))
                        bw.Write(CByte(ar(row, x) \ 255))
                        bw.Write(CShort(0))
                    Else
                        bw.Write(CSng(ar(row, x) / 1000))
                    End If
                Next
            Next
            Dim last(19) As Byte
            Text.Encoding.ASCII.GetBytes("BAR CODE").CopyTo(last, 2)
            bw.Write(last)
        End Using
    End Sub
End Module

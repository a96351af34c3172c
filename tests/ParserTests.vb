Public Class ParserTests
    ''' <summary>Opens a file with one of TracePicture's readers and returns the called bases.</summary>
    Public Shared Function Called(ByVal strOpen As String, ByVal strFile As String) As String
        Dim strSeq As String = Nothing
        Gui.Run(Sub()
                    Dim tp As New Global.CpG.TracePicture
                    Assert.Equal(1, CInt(Gui.Member(tp, strOpen, strFile, True)))
                    strSeq = Gui.Member(tp, "Get_Sequence", True)
                End Sub)
        Return strSeq
    End Function

    <Fact>
    Public Sub EachTraceFormatCallsItsBases()
        Dim strRead As String = Inputs.Bisulphite({"CG", "TG", "CG", "TG", "CG"})
        Dim strDir As String = Inputs.Folder()
        Dim ar As Integer(,) = Inputs.Channels(strRead)
        Inputs.WriteAbi(Path.Combine(strDir, "a.ab1"), ar)
        Inputs.WriteAbi(Path.Combine(strDir, "r.ab1"), ar, True)
        Inputs.WriteScf(Path.Combine(strDir, "s.scf"), ar)
        Inputs.WriteMegaBace(Path.Combine(strDir, "m.rsd"), ar)
        Inputs.WriteMegaBace(Path.Combine(strDir, "m.esd"), ar)
        For Each strCase As String() In {({"ABIOpen", "a.ab1"}), ({"ABIRawOpen", "r.ab1"}), ({"SCFOpen", "s.scf"}), ({"OpenFile", "m.rsd"}), ({"ESDOpen", "m.esd"})}
            Dim strSeq As String = Called(strCase(0), Path.Combine(strDir, strCase(1)))
            ' The last few peaks lie in the margin the readers leave uncalled.
            Assert.True(strSeq.Length >= 190 AndAlso strRead.StartsWith(strSeq), strCase(1) & ": " & strSeq)
        Next
    End Sub

    ''' <summary>The first intCount scans of ar.</summary>
    Private Shared Function Scans(ByVal ar As Integer(,), ByVal intCount As Integer) As Integer(,)
        Dim arCut(3, intCount - 1) As Integer
        For row As Integer = 0 To 3
            For x As Integer = 0 To intCount - 1
                arCut(row, x) = ar(row, x)
            Next
        Next
        Return arCut
    End Function

    <Fact>
    Public Sub MegaBaceFilesWithoutTheEndRecordShortOrEndingOnABlock()
        Dim strRead As String = Inputs.Bisulphite({"CG", "TG", "CG", "TG", "CG"})
        Dim strDir As String = Inputs.Folder()
        Dim ar As Integer(,) = Inputs.Channels(strRead & strRead)
        For Each strCase As String() In {({"OpenFile", "rsd"}), ({"ESDOpen", "esd"})}
            ' Without the "BAR CODE" record the walk stops at the last whole record.
            Dim strFile As String = Path.Combine(strDir, "m." & strCase(1))
            Inputs.WriteMegaBace(strFile, Scans(ar, 2440))
            Dim bData As Byte() = File.ReadAllBytes(strFile)
            File.WriteAllBytes(strFile, bData.Take(bData.Length - 20).ToArray())
            Dim strSeq As String = Called(strCase(0), strFile)
            Assert.True(strSeq.Length >= 190 AndAlso strRead.StartsWith(strSeq), strCase(1) & ": " & strSeq)
            ' A trace of fewer than 100 scans has a single baseline block.
            Inputs.WriteMegaBace(strFile, Scans(ar, 60))
            Called(strCase(0), strFile)
        Next
        ' 2499 scans and the end record make 2500 columns: the last block of 100 has no scan of its
        ' own and takes the baseline of the block before it.
        Dim strAligned As String = Path.Combine(strDir, "aligned.rsd")
        Inputs.WriteMegaBace(strAligned, Scans(ar, 2499))
        Gui.Run(Sub()
                    Dim tp As New Global.CpG.TracePicture
                    Assert.Equal(1, CInt(Gui.Member(tp, "OpenFile", strAligned, True)))
                    Dim arRead As Integer(,) = Gui.Member(tp, "ImageArray")
                    Assert.Equal(2500, arRead.GetUpperBound(1))
                    For x As Integer = 2400 To 2500
                        Assert.True(arRead(1, x) > -1000, x & ": " & arRead(1, x))
                    Next
                End Sub)
    End Sub

    <Fact>
    Public Sub ProcessedAbiWithoutItsDataFallsBackToRaw()
        Dim strRead As String = Inputs.Bisulphite({"CG", "TG", "CG", "TG", "CG"})
        Dim strFile As String = Path.Combine(Inputs.Folder(), "r.ab1")
        Inputs.WriteAbi(strFile, Inputs.Channels(strRead), True)
        Assert.StartsWith(Called("ABIOpen", strFile), strRead)
        ' With its raw blocks moved outside the file, the fallback loads nothing and the open says so.
        Dim bData As Byte() = File.ReadAllBytes(strFile)
        For i As Integer = 0 To bData.Length - 4
            If Text.Encoding.ASCII.GetString(bData, i, 4) = "DATA" Then bData(i + 20) = &H7F
        Next
        File.WriteAllBytes(strFile, bData)
        Gui.Run(Sub() Assert.Equal(0, CInt(Gui.Member(New Global.CpG.TracePicture, "ABIOpen", strFile, True))))
    End Sub
End Class

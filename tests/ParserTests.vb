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

    <Fact>
    Public Sub ProcessedAbiWithoutItsDataFallsBackToRaw()
        Dim strRead As String = Inputs.Bisulphite({"CG", "TG", "CG", "TG", "CG"})
        Dim strFile As String = Path.Combine(Inputs.Folder(), "r.ab1")
        Inputs.WriteAbi(strFile, Inputs.Channels(strRead), True)
        Assert.StartsWith(Called("ABIOpen", strFile), strRead)
    End Sub
End Class

Public Class RuleTests
    Private Shared Function Manip(ByVal strName As String, ByVal strSeq As String) As String
        Return Gui.Member(GetType(Global.CpG.CpG).Assembly.GetType("CpG.DNA_Manip"), strName, strSeq)
    End Function

    <Fact>
    Public Sub BisulphiteConversionsKeepOrChangeCG()
        Assert.Equal("TTGTA", Manip("C_to_T", "ccgta"))
        Assert.Equal("TCAAA", Manip("G_to_A", "TCGAG"))
        Assert.Equal("ACGTT", Manip("C_to_T_but_not_CG", "acgcc"))
        Assert.Equal("ACGA", Manip("G_to_A_not_CG", "GCGG"))
        Assert.Equal("GCTT", Manip("Reverse_Comp", "AAGC"))
        Assert.Equal("G  CTN", Manip("Reverse_Comp_Space", "XAG  C"))
    End Sub

    <Fact>
    Public Sub FootPrintAlignsForwardAndReverseReads()
        Dim strRead As String = Inputs.Bisulphite({"CG", "TG", "CG", "TG", "CG"}).Substring(20, 150)
        Dim strConverted As String = Manip("C_to_T_but_not_CG", Inputs.Reference)
        Dim fwd As New Global.CpG.Homology(10, 3)
        fwd.Base_Ref_Sequence = Inputs.Reference
        fwd.FootPrint(strRead, strConverted, False)
        Assert.True(fwd.Score > 90)
        Assert.Equal(strRead, fwd.Aligned_Query_Seq.Trim())
        Dim rev As New Global.CpG.Homology(10, 3)
        rev.Base_Ref_Sequence = Inputs.Reference
        rev.FootPrint(Inputs.Reverse(strRead), strConverted, True)
        Assert.True(rev.Score > 90)
        Dim wrong As New Global.CpG.Homology(10, 3)
        wrong.Base_Ref_Sequence = Inputs.Reference
        wrong.FootPrint(Inputs.Reverse(strRead), strConverted, False)
        Assert.True(wrong.Score < 20)
    End Sub
End Class

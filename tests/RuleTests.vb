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
        ' Without a base reference the reverse alignment runs all the same.
        Dim bare As New Global.CpG.Homology(10, 3)
        bare.FootPrint(Inputs.Reverse(strRead), strConverted, True)
        Assert.True(bare.Score > 90)
        Dim wrong As New Global.CpG.Homology(10, 3)
        wrong.Base_Ref_Sequence = Inputs.Reference
        wrong.FootPrint(Inputs.Reverse(strRead), strConverted, False)
        Assert.True(wrong.Score < 20)
        ' Homolog against the reverse complement of the reference keeps the query as given.
        Dim hom As New Global.CpG.Homology(10, 3)
        hom.Homolog(Inputs.Reverse(strRead.Substring(0, 40)), strRead.Substring(0, 40), True)
        Assert.Equal(Inputs.Reverse(strRead.Substring(0, 40)), hom.Aligned_Query_Seq.Trim())
    End Sub

    <Fact>
    Public Sub AlignmentHelpersAtTheEnds()
        ' The next CG is looked for in what is left of a short spaced reference.
        Dim res As New Global.CpG.Result
        res.Ref = "AAAAACGAAA"
        Assert.Equal(4, res.Get_Spaces(1))
        ' A node's reference points run forward from its start, like its query points.
        Dim node As New Global.CpG.Graph_Node(10, 20, 5, 15)
        node.Next_Ref = 30
        node.Next_Query = 25
        Assert.Equal({5, 15, 16, 24}, node.Query_points)
        Assert.Equal({10, 20, 21, 29}, node.Ref_points)
        ' FindSeq scores the last offsets, and the end marker of the first search is no hit.
        Gui.Run(Sub()
                    Dim tp As New Global.CpG.TracePicture
                    Assert.Equal(0, CInt(Gui.Member(tp, "FindSeq", "ACGTACGTAC", "ACGTACGTAC")))
                    Assert.Equal(4, CInt(Gui.Member(tp, "FindSeq", "TTTTTTTTTT", "AAAATTTTTTTTTT")))
                    Dim mas As Integer() = Gui.Member(tp, "FindSeq", "TTAC", "GG", "A")
                    Assert.Equal(-1, mas(2))
                End Sub)
    End Sub
End Class

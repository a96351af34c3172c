''' <summary>
''' Drives the primer design and bisulphite conversion tools from the main menu, then checks the
''' primer form's helpers directly. Each GUI test sets Gui.OnDialog to act on each dialog by its
''' type, returning False for dialogs it leaves alone. Paths go into Gui.Files just before the click
''' that asks for a file. Values seen inside the handler are checked, along with the written files,
''' after Gui.Run returns.
''' </summary>
Public Class ToolTests
    <Fact>
    Public Sub PrimerDesignSavesAPrimerAndTestsItsHairpin()
        Dim strTop As String = Inputs.Folder()
        Dim strRef As String = Path.Combine(strTop, "ref.txt")
        ' A self-complementary 20-mer at 100 (0-based), unchanged by the C to T conversion.
        Const strPalindrome As String = "AAAAATTTTTAAAAATTTTT"
        ' The palindrome is spliced in after the first 100 bases, so it starts at 0-based index
        ' 100 of a 220-base reference.
        Inputs.WriteText(strRef, Inputs.Reference.Substring(0, 100) & strPalindrome & Inputs.Reference.Substring(100))
        Dim strPrimers As String = Path.Combine(strTop, "primers.txt")
        File.WriteAllText(strPrimers, "earlier" & vbCrLf)
        Dim strTitle As String = Nothing, strReport As String = Nothing
        Gui.Run(Sub()
                    Dim frm As Form = Gui.MainWindow()
                    Gui.OnDialog = Function(dlg As Form)
                                       If TypeOf dlg Is Global.CpG.PrimerFile Then
                                           Gui.Files.Enqueue(strRef)
                                           Gui.Click(dlg, "btnRef")
                                           CType(Gui.Member(dlg, "rbodCtodT"), RadioButton).Checked = True
                                           Gui.Click(dlg, "OK_Button")
                                       ElseIf TypeOf dlg Is Global.CpG.CpG_Primer Then
                                           ' A click at x = 900 selects the primer that the saved
                                           ' line reports as starting at 100, which is the
                                           ' palindrome.
                                           Gui.Member(dlg, "p_MouseUp", Nothing, New MouseEventArgs(MouseButtons.Left, 1, 9 + 99 * 9, 5, 0))
                                           strTitle = dlg.Text
                                           ' A non-numeric length is not kept: the box still reads
                                           ' 20 afterwards.
                                           CType(Gui.Member(dlg, "txtLength"), TextBox).Text = "x"
                                           Assert.Equal("20", CType(Gui.Member(dlg, "txtLength"), TextBox).Text)
                                           Gui.Files.Enqueue(strPrimers)
                                           Gui.Click(dlg, "btnSave")
                                           ' The hairpin test opens an Answer dialog, and the
                                           ' branch below captures its report.
                                           Gui.Click(dlg, "btnTest")
                                           ' A primer that would run past the end is not saved.
                                           Gui.Member(dlg, "p_MouseUp", Nothing, New MouseEventArgs(MouseButtons.Left, 1, 9 + 210 * 9, 5, 0))
                                           ' This save must write nothing: the file is checked to
                                           ' hold only two lines.
                                           Gui.Files.Enqueue(strPrimers)
                                           Gui.Click(dlg, "btnSave")
                                           dlg.Close()
                                       ElseIf TypeOf dlg Is Global.CpG.Answer Then
                                           strReport = CType(Gui.Member(dlg, "txtAnswer"), TextBoxBase).Text
                                           dlg.Close()
                                       Else
                                           Return False
                                       End If
                                       Return True
                                   End Function
                    Gui.Click(frm, "miCpGPrimer")
                End Sub)
        Assert.Equal("Bisulpite primer design: Tm = 36 for " & strPalindrome, strTitle)
        ' The saved line is tab-separated: a placeholder name, the start, the length, the
        ' direction, the Tm and the primer itself.
        Assert.Equal({"earlier", "Name?" & vbTab & "Starting at: 100" & vbTab & "Primer length: 20" & vbTab & "Forward direction" & vbTab & "Tm: 36" & vbTab & strPalindrome}, File.ReadAllLines(strPrimers))
        Assert.StartsWith("Self-anealing:", strReport)
        Assert.Contains(strPalindrome & vbCrLf & New String("|"c, 20) & vbCrLf, strReport)
        ' The report gives the position 1-based, so index 100 is reported as 101.
        Assert.Contains("Homology at position: 101  on the sense strand.", strReport)
    End Sub

    <Fact>
    Public Sub BisulphiteTreatWritesEachConversion()
        Dim strTop As String = Inputs.Folder()
        Dim strRef As String = Path.Combine(strTop, "ref.txt")
        ' The two lines are read as one upper-case sequence, ACGCCGCGG, going by the expected
        ' outputs.
        Inputs.WriteText(strRef, "acgcc" & vbCrLf & "GCGG")
        Dim strEmpty As String = Path.Combine(strTop, "empty.txt")
        File.WriteAllText(strEmpty, "")
        Dim strOptions As String() = {"rboC_To_T_and_CG", "rboC_To_T_but_No_CG", "rboG_To_A_and_CG", "rboG_To_A_but_Not_CG"}
        Gui.Run(Sub()
                    Dim frm As Form = Gui.MainWindow()
                    Gui.OnDialog = Function(dlg As Form)
                                       If Not TypeOf dlg Is Global.CpG.Convert_Seq Then Return False
                                       Gui.Files.Enqueue(strRef)
                                       Gui.Click(dlg, "btnSelect")
                                       For Each strOption As String In strOptions
                                           CType(Gui.Member(dlg, strOption), RadioButton).Checked = True
                                           Gui.Files.Enqueue(Path.Combine(strTop, strOption & ".txt"))
                                           Gui.Click(dlg, "OK_Button")
                                       Next
                                       ' An empty file is refused and Create is disabled.
                                       Gui.Files.Enqueue(strEmpty)
                                       Gui.Click(dlg, "btnSelect")
                                       Assert.StartsWith("Could not read the sequence file.", Gui.Messages.Last())
                                       Assert.False(CType(Gui.Member(dlg, "OK_Button"), Button).Enabled)
                                       Gui.Click(dlg, "Cancel_Button")
                                       Return True
                                   End Function
                    Gui.Click(frm, "miConvert")
                End Sub)
        ' From ACGCCGCGG, every C to T gives ATGTTGTGG. Keeping C before G changes only the C at
        ' index 3, giving ACGTCGCGG. Every G to A gives ACACCACAA. Keeping G after C changes only
        ' the last G, giving ACGCCGCGA.
        Dim strExpected As String() = {"ATGTTGTGG", "ACGTCGCGG", "ACACCACAA", "ACGCCGCGA"}
        For i As Integer = 0 To 3
            ' Whole-file equality: the output holds the sequence alone, with no header line or
            ' trailing newline.
            Assert.Equal(strExpected(i), File.ReadAllText(Path.Combine(strTop, strOptions(i) & ".txt")))
        Next
    End Sub

    <Fact>
    Public Sub PrimerRulesMeltingPointAndReverseStrand()
        Dim frm As New Global.CpG.CpG_Primer()
        ' Ten G/C and ten A/T give 560, and twenty A/T give 360, the sequence whose Tm the primer
        ' title shows as 36.
        Assert.Equal(560, Gui.Member(frm, "Tm", "GCGCGCGCGCATATATATAT"))
        Assert.Equal(360, Gui.Member(frm, "Tm", "AAAAATTTTTAAAAATTTTT"))
        Assert.Equal("GT", frm.DNARev("ac"))
        ' Ambiguity codes are complemented too (B to V, S to S, K to M, Y to R), and an unknown
        ' letter becomes N.
        Assert.Equal("NRMSV", frm.DNARev("bsKYx"))
    End Sub
End Class

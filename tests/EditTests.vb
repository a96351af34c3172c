''' <summary>
''' Drives the editing and consensus features of the analysed grid and checks what they store and
''' write. Edits looks up a row's array in colCpG by its row number and joins row 2 of that array,
''' which holds the calls after editing; Grid in AnalysisTests reads the original calls from row 1.
''' The first test changes calls through the context menu and the right-click windows, then saves,
''' clears and reopens the edits. The second test builds a consensus from clicks and compares the
''' saved file with the reference rebuilt from the clicked calls.
''' </summary>
Public Class EditTests
    Private Shared Function Edits(ByVal frm As Form, ByVal intRow As Integer) As String
        Dim ar As String(,) = CType(Gui.Member(frm, "colCpG"), Collection)(intRow.ToString)
        Return String.Join(",", Enumerable.Range(1, ar.GetUpperBound(1)).Select(Function(j) ar(2, j)))
    End Function

    <Fact>
    Public Sub EditsAreMadeSavedClearedAndReopened()
        Dim strRef As String = Nothing
        Dim strDir As String = AnalysisTests.MakeRun(strRef)
        Gui.Run(Sub()
                    Dim frm As Form = AnalysisTests.Analyse(strRef, strDir)
                    ' In edit mode, a left click on site 2 of a.ab1 followed by cmiCpG turns that
                    ' call from TG to CG.
                    Gui.Click(frm, "miEdit")
                    AnalysisTests.ClickCell(frm, MouseButtons.Left, 2, 1)
                    Gui.Click(frm, "cmiCpG")
                    Gui.OnDialog = Function(dlg As Form)
                                       ' A right-click opens either the trace image, which is
                                       ' answered with TpG, or another window, which is answered
                                       ' with CpA.
                                       Click(dlg, If(TypeOf dlg Is Global.CpG.SNPImage, "cmiTpG", "cmiCpA"))
                                       Return True
                                   End Function
                    AnalysisTests.ClickCell(frm, MouseButtons.Right, 3, 1)
                    AnalysisTests.ClickCell(frm, MouseButtons.Right, 1, 5)
                    ' a.ab1 started as CG,TG,CG,TG,CG: site 2 became CG through the menu, and site
                    ' 3 became TG through the trace image.
                    Assert.Equal("CG,CG,TG,TG,CG", Edits(frm, 1))
                    ' In e.txt, row 5, site 1 was turned from TG to CA through the other window.
                    Assert.Equal("CA,TG,TG,TG,CG", Edits(frm, 5))
                    Gui.Click(frm, "miEditSave")
                    Assert.Equal("The file was saved as 'ref.edi'", Gui.Messages.Last())
                    Gui.Click(frm, "miEditClear")
                    ' Clearing brings the edited calls back to the read's own pattern.
                    Assert.Equal("CG,TG,CG,TG,CG", Edits(frm, 1))
                    AnalysisTests.Analyse(strRef, strDir)
                    ' After a fresh analysis, reopening the saved edits restores both changes,
                    ' while an unedited row such as d.rsd keeps Patterns(3).
                    Gui.Click(frm, "miOpenedits")
                    Assert.Equal("CG,CG,TG,TG,CG", Edits(frm, 1))
                    Assert.Equal("CA,TG,TG,TG,CG", Edits(frm, 5))
                    Assert.Equal("TG,CG,TG,CG,TG", Edits(frm, 4))
                End Sub)
    End Sub
    <Fact>
    Public Sub ConsensusBuiltFromClicksIsSaved()
        Dim strRef As String = Nothing
        Dim strDir As String = AnalysisTests.MakeRun(strRef)
        ' A reference beginning with CG: its first site lies too near the start to be called.
        Dim strCGRef As String = "CG" & Inputs.Reference
        ' The reference file is overwritten after MakeRun, so the analysis sees six sites,
        ' including the new first one.
        Inputs.WriteText(strRef, strCGRef)
        Dim strSave As String = Path.Combine(strDir, "..", "consensus.txt")
        Gui.Run(Sub()
                    Dim frm As Form = AnalysisTests.Analyse(strRef, strDir)
                    Gui.Click(frm, "miCon")
                    ' In consensus mode, a left click takes that read's call into the consensus;
                    ' all six sites are first taken from a.ab1.
                    For intSite As Integer = 1 To 6
                        AnalysisTests.ClickCell(frm, MouseButtons.Left, intSite, 1)
                    Next
                    ' A later click on the same site replaces the earlier one, so site 3 becomes
                    ' CG from c.scf.
                    AnalysisTests.ClickCell(frm, MouseButtons.Left, 3, 3)
                    ' The consensus row lies under the six reads: a click there blanks the site.
                    AnalysisTests.ClickCell(frm, MouseButtons.Left, 4, 7)
                    Gui.Files.Enqueue(strSave)
                    Gui.Click(frm, "miSaveCon")
                    ' With no Replies queued, the gap question is answered Yes, so the file is
                    ' still written.
                    Assert.Equal("The consensus sequence consists seems to contain at least one gap," & vbCrLf & "do you want to save this consensus?", Gui.Messages.Last())
                End Sub)
        ' These are the expected calls per site, in lower case: nn for the uncalled first site and
        ' for the blanked site 4, and the clicked call everywhere else.
        Dim strCalls As String() = {"nn", "cg", "cg", "nn", "tg", "cg"}
        Dim strExpected As String = strCGRef
        For i As Integer = 0 To 5
            ' Site 0 is the added CG at the start; the other sites are the reference's sites,
            ' moved 2 along by that prefix.
            Dim intSite As Integer = If(i = 0, 0, Inputs.Sites(i - 1) + 2)
            strExpected = strExpected.Substring(0, intSite) & strCalls(i) & strExpected.Substring(intSite + 2)
        Next
        Assert.Equal(strExpected, File.ReadAllText(strSave))
    End Sub
End Class

Imports System.Text.RegularExpressions

Public Class WebTests
    <Fact>
    Public Sub WebViewWritesThePageAndItsImages()
        Dim strRef As String = Nothing
        Dim strDir As String = Inputs.RunFolder(strRef)
        ' The forward file a.ab1 holds the full bisulphite-converted pattern 0, so every site
        ' should get an image.
        Inputs.WriteAbi(Path.Combine(strDir, "a.ab1"), Inputs.Channels(Inputs.Bisulphite(AnalysisTests.Patterns(0))))
        ' c.scf holds pattern 2 as a reversed read, so a full-length reverse read is covered too.
        Inputs.WriteScf(Path.Combine(strDir, "c.scf"), Inputs.Channels(Inputs.Reverse(Inputs.Bisulphite(AnalysisTests.Patterns(2)))))
        ' Reads of bases 40 to 174 only, one each way.
        Inputs.WriteAbi(Path.Combine(strDir, "pf.ab1"), Inputs.Channels(Inputs.Bisulphite(AnalysisTests.Patterns(2)).Substring(40, 135)))
        Inputs.WriteScf(Path.Combine(strDir, "pr.scf"), Inputs.Channels(Inputs.Reverse(Inputs.Bisulphite(AnalysisTests.Patterns(2)).Substring(40, 135))))
        Gui.Run(Sub()
                    Dim frm As Form = Gui.MainWindow()
                    AnalysisTests.AnswerFiles(strRef, strDir)
                    Gui.Click(frm, "miCpGWeb")
                    ' Only the last message is checked, so earlier messages shown during the run
                    ' do not affect the test.
                    Assert.StartsWith("The web page and image files are in the 'CpG Results'", Gui.Messages.Last())
                End Sub)
        Dim strResults As String = Path.Combine(strDir, "CpG_Results")
        Dim strPage As String = File.ReadAllText(Path.Combine(strResults, "CG_Results.htm"))
        ' The page split on "<tr>" gives the text before the first row, then the header row, then
        ' one piece per data row. So "X<tr>H<tr>R1<tr>R2" leaves R1 and R2 after Skip(2). Four
        ' files give four rows.
        Dim rows As String() = strPage.Split({"<tr>"}, StringSplitOptions.None).Skip(2).ToArray()
        Assert.Equal(4, rows.Length)
        For Each strName As String In {"a.ab1", "c.scf"}
            Dim strRow As String = rows.Single(Function(r) r.Contains("The file " & strName))
            ' Each capture is the text after "IMG SRC=" up to whitespace, taken as a file name
            ' inside the results folder.
            Dim imgs As String() = Regex.Matches(strRow, "IMG SRC=(\S+)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
            Assert.Equal(Inputs.Sites.Length, imgs.Length)
            For Each strImg As String In imgs
                Assert.True(File.Exists(Path.Combine(strResults, strImg)), strImg)
            Next
        Next
        ' A partial read has images of the same sites either way.
        Dim Images = Function(strName As String) Regex.Matches(rows.Single(Function(r) r.Contains("The file " & strName)), "IMG SRC=\S+_(\w+)\.png").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
        ' Without this check, two empty arrays would pass the equality below.
        Assert.NotEmpty(Images("pf.ab1"))
        Assert.Equal(Images("pf.ab1"), Images("pr.scf"))
    End Sub
End Class

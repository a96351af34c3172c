Imports System.Text.RegularExpressions

Public Class WebTests
    <Fact>
    Public Sub WebViewWritesThePageAndItsImages()
        Dim strRef As String = Nothing
        Dim strDir As String = Inputs.RunFolder(strRef)
        Inputs.WriteAbi(Path.Combine(strDir, "a.ab1"), Inputs.Channels(Inputs.Bisulphite(AnalysisTests.Patterns(0))))
        Inputs.WriteScf(Path.Combine(strDir, "c.scf"), Inputs.Channels(Inputs.Reverse(Inputs.Bisulphite(AnalysisTests.Patterns(2)))))
        Gui.Run(Sub()
                    Dim frm As Form = Gui.MainWindow()
                    AnalysisTests.AnswerFiles(strRef, strDir)
                    Gui.Click(frm, "miCpGWeb")
                    Assert.StartsWith("The web page and image files are in the 'CpG Results'", Gui.Messages.Last())
                End Sub)
        Dim strResults As String = Path.Combine(strDir, "CpG_Results")
        Dim strPage As String = File.ReadAllText(Path.Combine(strResults, "CG_Results.htm"))
        Dim rows As String() = strPage.Split({"<tr>"}, StringSplitOptions.None).Skip(2).ToArray()
        Assert.Equal(2, rows.Length)
        For Each strName As String In {"a.ab1", "c.scf"}
            Dim strRow As String = rows.Single(Function(r) r.Contains("The file " & strName))
            Dim imgs As String() = Regex.Matches(strRow, "IMG SRC=(\S+)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
            Assert.Equal(Inputs.Sites.Length, imgs.Length)
            For Each strImg As String In imgs
                Assert.True(File.Exists(Path.Combine(strResults, strImg)), strImg)
            Next
        Next
        Assert.Equal(2 * Inputs.Sites.Length, Directory.GetFiles(strResults, "*.png").Length)
    End Sub
End Class

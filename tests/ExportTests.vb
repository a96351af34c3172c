Imports System.Xml.Linq

Public Class ExportTests
    ''' <summary>
    ''' These are the menu items of the three drawing styles. miImage draws squares and the other
    ''' two draw circles, as the SVG and slide checks expect.
    ''' </summary>
    Private Shared ReadOnly Styles As String() = {"miImage", "miImageLolli", "miImageScale"}

    ''' <summary>Runs an analysis, then each Tasks export named by its menu item and file, in order.</summary>
    Private Shared Function Export(ByVal body As Action(Of Form, Action(Of String, String))) As String
        Dim strRef As String = Nothing
        Dim strDir As String = AnalysisTests.MakeRun(strRef)
        Dim strOut As String = Path.Combine(strDir, "..")
        Gui.Run(Sub()
                    Dim frm As Form = AnalysisTests.Analyse(strRef, strDir)
                    body(frm, Sub(strItem As String, strFile As String)
                                  Gui.Files.Enqueue(Path.Combine(strOut, strFile))
                                  Gui.Click(frm, strItem)
                              End Sub)
                End Sub)
        Return strOut
    End Function

    ''' <summary>Saves each of the three styles as strExt, then again with labels, named style.ext and style_labels.ext.</summary>
    Private Shared Function ExportStyles(ByVal strExt As String) As String
        ' miLabels is clicked after each pass, so the second pass draws labels and the second
        ' click turns them off again for later tests. For svg, this writes six files.
        Return Export(Sub(frm, save)
                          For Each strSuffix As String In {"", "_labels"}
                              For Each strStyle As String In Styles
                                  save(strStyle, strStyle & strSuffix & "." & strExt)
                              Next
                              Gui.Click(frm, "miLabels")
                          Next
                      End Sub)
    End Function

    <Fact>
    Public Sub BitmapsShowTheCallsAndFollowTheOptions()
        Dim strOut As String = Export(Sub(frm, save)
                                          For Each strStyle As String In Styles
                                              save(strStyle, strStyle & ".png")
                                          Next
                                          ' A BMP of the square style is saved for the pixel
                                          ' checks below.
                                          save("miImage", "squares.bmp")
                                          Gui.Click(frm, "miLabels")
                                          For Each strStyle As String In Styles
                                              save(strStyle, strStyle & "_labels.png")
                                          Next
                                          Gui.Click(frm, "miLabels")
                                          ' Two-colour mode is turned on for one image and off
                                          ' again straight after.
                                          Gui.Click(frm, "miTwoColours")
                                          save("miImage", "two.png")
                                          Gui.Click(frm, "miTwoColours")
                                          ' Site 2 of a.ab1 edited from TG to CG.
                                          AnalysisTests.ClickCell(frm, MouseButtons.Left, 2, 1)
                                          Gui.Click(frm, "cmiCpG")
                                          ' miImageEdits makes the image draw the edited calls,
                                          ' and it is clicked off again afterwards.
                                          Gui.Click(frm, "miImageEdits")
                                          save("miImage", "edited.png")
                                          Gui.Click(frm, "miImageEdits")
                                      End Sub)
        For Each strStyle As String In Styles
            Using plain As New Bitmap(Path.Combine(strOut, strStyle & ".png")), labelled As New Bitmap(Path.Combine(strOut, strStyle & "_labels.png"))
                ' Labels are expected to enlarge an image in both directions.
                Assert.True(labelled.Width > plain.Width AndAlso labelled.Height > plain.Height, strStyle)
            End Using
        Next
        ' Squares are 100 pixels a side; a.ab1 is the first row: CG, TG, CG, TG, CG.
        Dim Cell = Function(strFile As String, intSite As Integer) As Integer
                       ' The point is the middle of a square in the first row; for example, site 2
                       ' gives (150, 50).
                       Using bmp As New Bitmap(Path.Combine(strOut, strFile))
                           Return bmp.GetPixel(intSite * 100 - 50, 50).ToArgb()
                       End Using
                   End Function
        ' CG draws black and TG draws white.
        Assert.Equal(Color.Black.ToArgb(), Cell("squares.bmp", 1))
        Assert.Equal(Color.White.ToArgb(), Cell("squares.bmp", 2))
        ' With two colours, TG turns pale green.
        Assert.Equal(Color.PaleGreen.ToArgb(), Cell("two.png", 2))
        ' The edited site 2 is now CG and drawn black, like the unedited CG at site 3.
        Assert.Equal(Color.Black.ToArgb(), Cell("edited.png", 2))
        Assert.Equal(Color.Black.ToArgb(), Cell("edited.png", 3))
    End Sub

    <Fact>
    Public Sub SvgFilesDrawTheCalls()
        Dim strOut As String = ExportStyles("svg")
        For Each strStyle As String In Styles
            For Each strFile As String In {strStyle & ".svg", strStyle & "_labels.svg"}
                Dim doc As XDocument = XDocument.Load(Path.Combine(strOut, strFile))
                ' Squares are rect elements and the other styles are circle elements; only their
                ' fill is compared.
                Dim fills As String() = doc.Descendants().Where(Function(x) x.Name.LocalName = If(strStyle = "miImage", "rect", "circle")).Select(Function(x) CStr(x.Attribute("fill"))).ToArray()
                ' There are 30 shapes, one per call of 6 reads by 5 sites. a.ab1's calls come
                ' first, and 14 are black for the 14 CG calls.
                Assert.Equal(30, fills.Length)
                Assert.Equal({"Black", "White", "Black", "White", "Black"}, fills.Take(5).ToArray())
                Assert.Equal(14, fills.Count(Function(f) f = "Black"))
                ' The name a.ab1 appears as text only in a labelled file.
                Assert.Equal(strFile.Contains("_labels"), doc.Descendants().Any(Function(x) x.Name.LocalName = "text" AndAlso x.Value.Trim() = "a.ab1"))
            Next
        Next
    End Sub

    <Fact>
    Public Sub PowerPointSlidesHoldAShapePerCall()
        Dim strOut As String = ExportStyles("ppt")
        For Each strStyle As String In Styles
            For Each strFile As String In {strStyle & ".ppt", strStyle & "_labels.ppt"}
                ' The slide-size line is skipped, and each shape line is split into kind, left,
                ' top, width, height, fill, line colour and text.
                Dim shapes As String()() = File.ReadAllLines(Path.Combine(strOut, strFile)).Skip(1).Select(Function(l) l.Split(vbTab)).ToArray()
                ' Call shapes are those of the style's kind with no text, which leaves out the
                ' labels.
                Dim cells As String()() = shapes.Where(Function(s) s(0) = If(strStyle = "miImage", "rectangle", "oval") AndAlso s(7) = "").ToArray()
                Assert.Equal(30, cells.Length)
                ' A black fill is written as 000000, once for each CG call.
                Assert.Equal(14, cells.Count(Function(s) s(5) = "000000"))
                ' Lines of zero width are expected once per call in the circle styles and not at
                ' all for squares.
                Assert.Equal(If(strStyle = "miImage", 0, 30), shapes.Count(Function(s) s(0) = "line" AndAlso s(3) = "0"))
                Assert.Equal(strFile.Contains("_labels"), shapes.Any(Function(s) s(7).Trim() = "a.ab1"))
            Next
        Next
    End Sub

    <Fact>
    Public Sub AFailedExportSaysSo()
        ' A path below a file cannot be written.
        Dim strBad As String = Path.Combine(Path.GetTempFileName(), "out")
        ' Each export routine is called directly with the bad path, which bypasses the file
        ' dialog.
        Export(Sub(frm, save)
                   For Each strLabels As String In {"", "_Labels"}
                       ' Six drawing routines and three slide jobs, each run with and without
                       ' labels, give the 18 failures counted below.
                       For Each strSub As String In {"Draw_Image", "Draw_Image_Lolli", "Draw_Image_Scale_Lolli", "SVG", "SVGLolli", "SVGLolli_Scale"}
                           Gui.Member(frm, strSub & strLabels, strBad)
                       Next
                       For intJob As Integer = 0 To 2
                           Gui.Member(frm, "PPT", strBad, intJob)
                       Next
                       ' Labels are toggled twice in all, so they end as they began.
                       Gui.Click(frm, "miLabels")
                   Next
                   Assert.Equal(18, Gui.Messages.Where(Function(m) m = "Could not save the image.").Count())
               End Sub)
    End Sub

    <Fact>
    Public Sub SavingOverAFileAsksFirst()
        Dim strRef As String = Nothing
        Dim strDir As String = AnalysisTests.MakeRun(strRef)
        Dim strFile As String = Path.Combine(strDir, "..", "calls.txt")
        ' The old content shows whether a save overwrote the file.
        File.WriteAllText(strFile, "old")
        Gui.Run(Sub()
                    Dim frm As Form = AnalysisTests.Analyse(strRef, strDir)
                    Gui.Files.Enqueue(strFile)
                    ' Cancel at the overwrite question leaves the old file untouched.
                    Gui.Replies.Enqueue(MsgBoxResult.Cancel)
                    Gui.Click(frm, "miText")
                    Assert.Equal("old", File.ReadAllText(strFile))
                    ' No asks for a name again.
                    Gui.Files.Enqueue(strFile)
                    ' After No, a second file dialog takes the second path, and Yes then
                    ' overwrites, which makes three overwrite questions in all.
                    Gui.Files.Enqueue(strFile)
                    Gui.Replies.Enqueue(MsgBoxResult.No)
                    Gui.Replies.Enqueue(MsgBoxResult.Yes)
                    Gui.Click(frm, "miText")
                    Assert.Equal(3, Gui.Messages.Where(Function(m) m = "Do you want to overwrite this file?").Count())
                End Sub)
        ' The calls file is expected to begin with the site-number header.
        Assert.StartsWith("1" & vbTab & "2", File.ReadAllText(strFile))
    End Sub

    <Fact>
    Public Sub TextFileHoldsTheCallsAndTheNumberedReference()
        Dim strOut As String = Export(Sub(frm, save)
                                          ' Labels are on for both exports and are clicked off
                                          ' again afterwards.
                                          Gui.Click(frm, "miLabels")
                                          save("miImage", "squares.png")
                                          save("miText", "calls.txt")
                                          Gui.Click(frm, "miLabels")
                                      End Sub)
        Dim strLines As String() = File.ReadAllText(Path.Combine(strOut, "calls.txt")).Split({vbCrLf}, StringSplitOptions.None)
        ' The header numbers the five sites, each followed by a tab.
        Assert.Equal("1" & vbTab & "2" & vbTab & "3" & vbTab & "4" & vbTab & "5" & vbTab, strLines(0))
        Dim strNames As String() = {"a.ab1", "b.abd", "c.scf", "d.rsd", "e.txt", "f.seq"}
        For i As Integer = 0 To 5
            ' Each read line holds its calls and then its file name, tab separated, in run order.
            Assert.Equal(String.Join(vbTab, AnalysisTests.Patterns(i)) & vbTab & strNames(i), strLines(i + 1))
        Next
        ' Index 9 captions the reference block, index 11 marks position 1 at column 30, and index
        ' 12 holds the first 50 letters of the reference.
        Assert.Equal("CpG position relative to the reference sequence", strLines(9))
        Assert.Equal(Inputs.Reference.Substring(0, 50), strLines(12))
        Assert.Equal(30, strLines(11).IndexOf("1,"))
    End Sub
End Class

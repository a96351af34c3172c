Imports System.Drawing.Printing

''' <summary>
''' Opens generated trace files in the viewer through the main window and checks titles, calls,
''' saving, paging, cut-off rules and printing.
''' </summary>
Public Class ViewerTests
    ''' <summary>
    ''' Every test here uses the same 200-base read, converted by Inputs.Bisulphite from the first
    ''' of AnalysisTests.Patterns.
    ''' </summary>
    Private Shared ReadOnly Read As String = Inputs.Bisulphite(AnalysisTests.Patterns(0))

    ''' <summary>Opens strFile with "Tools > View a trace..." and runs body on the viewer while it is shown.</summary>
    Private Shared Sub View(ByVal strFile As String, ByVal body As Action(Of Form))
        ' The file is queued before miTrace is clicked, since that click is what asks for it.
        Gui.Run(Sub()
                    Dim frm As Form = Gui.MainWindow()
                    Gui.Files.Enqueue(strFile)
                    Gui.OnDialog = Function(dlg As Form)
                                       If Not TypeOf dlg Is Global.CpG.TracePicture Then Return False
                                       ' Closing in Finally keeps a failed assertion in body from
                                       ' leaving the viewer open; True marks the viewer as
                                       ' handled.
                                       Try
                                           body(dlg)
                                       Finally
                                           dlg.Close()
                                       End Try
                                       Return True
                                   End Function
                    Gui.Click(frm, "miTrace")
                End Sub)
    End Sub

    <Fact>
    Public Sub EachFormatOpensWithItsCalls()
        Dim strDir As String = Inputs.Folder()
        Dim ar As Integer(,) = Inputs.Channels(Read)
        Inputs.WriteAbi(Path.Combine(strDir, "a.ab1"), ar)
        ' The same channels go to every format. b.abd is the ABI writer's output under another
        ' extension, and the expected titles show it still opens as ABI.
        Inputs.WriteAbi(Path.Combine(strDir, "b.abd"), ar)
        Inputs.WriteScf(Path.Combine(strDir, "c.scf"), ar)
        Inputs.WriteMegaBace(Path.Combine(strDir, "d.rsd"), ar)
        Inputs.WriteMegaBace(Path.Combine(strDir, "e.esd"), ar)
        Dim strTitles As New List(Of String)
        For Each strName As String In {"a.ab1", "b.abd", "c.scf", "d.rsd", "e.esd"}
            View(Path.Combine(strDir, strName), Sub(tp)
                                                    strTitles.Add(tp.Text)
                                                    Dim strSeq As String = Gui.Member(tp, "Get_Sequence", True)
                                                    ' At least 190 of the 200 bases must be called, and
                                                    ' they must match the start of the read.
                                                    Assert.True(strSeq.Length >= 190 AndAlso Read.StartsWith(strSeq), strName)
                                                End Sub)
        Next
        ' Each title names the reader used and the file name.
        Assert.Equal({"ABI trace of a.ab1", "ABI trace of b.abd", "SCF trace of c.scf", "MegaBace trace of d.rsd", "MegaBace trace of e.esd"}, strTitles.ToArray())
        ' The viewer's own File > Open, then a cancelled one.
        View(Path.Combine(strDir, "a.ab1"), Sub(tp)
                                                ' Inside the open viewer, File > Open takes the
                                                ' queued SCF file, and the title follows it.
                                                Gui.Files.Enqueue(Path.Combine(strDir, "c.scf"))
                                                Gui.Click(tp, "miOpen")
                                                Assert.Equal("SCF trace of c.scf", tp.Text)
                                                ' Nothing is queued this time, so the open reports
                                                ' that it found no file.
                                                Gui.Click(tp, "miOpen")
                                                Assert.Equal("Could not find the file.", Gui.Messages.Last())
                                            End Sub)
    End Sub

    <Fact>
    Public Sub FitsTheScreenAndClosingGivesTheMainWindowBack()
        Dim strDir As String = Inputs.Folder()
        Inputs.WriteScf(Path.Combine(strDir, "c.scf"), Inputs.Channels(Read))
        Inputs.WriteAbi(Path.Combine(strDir, "a.ab1"), Inputs.Channels(Read))
        ' Both opens add their viewer, so the list shows whether one form is reused.
        Dim colViewers As New List(Of Form)
        For Each strName As String In {"c.scf", "a.ab1"}
            View(Path.Combine(strDir, strName), Sub(tp)
                                                    colViewers.Add(tp)
                                                    ' The viewer must fit inside the working area of the
                                                    ' screen it is on.
                                                    Assert.True(Screen.GetWorkingArea(tp).Contains(tp.Bounds), tp.Bounds.ToString())
                                                    Gui.Click(tp, "miClose")
                                                End Sub)
            ' After each close the main window must be enabled again.
            Gui.Run(Sub() Assert.True(Gui.MainWindow().Enabled))
        Next
        ' The second open reuses the first viewer form, which is now titled for the second file.
        Assert.Same(colViewers(0), colViewers(1))
        Assert.Equal("ABI trace of a.ab1", colViewers(1).Text)
    End Sub

    <Fact>
    Public Sub SavesTheSequenceAnScfFileAndAPanel()
        Dim strDir As String = Inputs.Folder()
        Inputs.WriteAbi(Path.Combine(strDir, "a.ab1"), Inputs.Channels(Read))
        Dim strSaved As String = Path.Combine(strDir, "copy.scf")
        Dim strCalls As String = Nothing
        View(Path.Combine(strDir, "a.ab1"), Sub(tp)
                                                ' The clipped calls are read before any save, to
                                                ' compare with the saved files after the viewer
                                                ' closes.
                                                strCalls = Gui.Member(tp, "Get_Sequence", True)
                                                Gui.Files.Enqueue(Path.Combine(strDir, "clipped.txt"))
                                                Gui.Click(tp, "miSave")
                                                ' After this click Save writes Get_Sequence(False),
                                                ' as checked below; miClip is clicked once more
                                                ' before the SCF save.
                                                Gui.Click(tp, "miClip")
                                                Gui.Files.Enqueue(Path.Combine(strDir, "whole.txt"))
                                                Gui.Click(tp, "miSave")
                                                Assert.Equal(Gui.Member(tp, "Get_Sequence", False), File.ReadAllText(Path.Combine(strDir, "whole.txt")))
                                                Gui.Click(tp, "miClip")
                                                ' A stop past the trace's end saves up to its end.
                                                CType(Gui.Member(tp, "txtStop"), TextBox).Text = "99999"
                                                ' The SCF copy is reopened at the end and must give
                                                ' the same calls.
                                                Gui.Files.Enqueue(strSaved)
                                                Gui.Click(tp, "miSaveSCF")
                                                ' A right-click on panel P2 asks for a path and
                                                ' saves the panel as a bitmap, whose width is
                                                ' checked below.
                                                Gui.Files.Enqueue(Path.Combine(strDir, "panel.bmp"))
                                                Gui.Member(tp, "Pic_MouseDown1", Gui.Member(tp, "P2"), New MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0))
                                            End Sub)
        Assert.Equal(strCalls, File.ReadAllText(Path.Combine(strDir, "clipped.txt")))
        Assert.StartsWith(strCalls, Read)
        Using bmp As New Bitmap(Path.Combine(strDir, "panel.bmp"))
            Assert.True(bmp.Width > 100)
        End Using
        View(strSaved, Sub(tp)
                           Assert.Equal("SCF trace of copy.scf", tp.Text)
                           Assert.Equal(strCalls, Gui.Member(tp, "Get_Sequence", True))
                       End Sub)
    End Sub

    <Fact>
    Public Sub RedrawsPagesMarksAndRereads()
        ' At scale 0.35 each peak height is (500 + (b*37) mod 300) * 0.35, from 175 up to 280,
        ' which the later cut off of 300 relies on.
        Dim strFile As String = Path.Combine(Inputs.Folder(), "low.scf")
        ' Twice the read: 4840 scans fill more than the three panels, so it can be paged.
        Inputs.WriteScf(strFile, Inputs.Channels(Read & Read, 0.35))
        View(strFile, Sub(tp)
                          Dim P1 As PictureBox = Gui.Member(tp, "P1")
                          ' Scale index 1 is the 10X scale that the cut-off check below refers to.
                          CType(Gui.Member(tp, "cboScale"), ComboBox).SelectedIndex = 1
                          Gui.Click(tp, "btnRedraw")
                          Dim imgFirst As Image = P1.Image
                          ' A left click near the right edge pages forward: PicImage becomes 1 and
                          ' P1 gets a new image.
                          Gui.Member(tp, "Pic_MouseDown1", P1, New MouseEventArgs(MouseButtons.Left, 1, P1.Width - 5, 10, 0))
                          Assert.Equal(1, Gui.Member(tp, "PicImage"))
                          Assert.NotSame(imgFirst, P1.Image)
                          ' A click near the left edge pages back, and the very first Image object
                          ' returns, so the first page is kept rather than redrawn.
                          Gui.Member(tp, "Pic_MouseDown1", P1, New MouseEventArgs(MouseButtons.Left, 1, 5, 10, 0))
                          Assert.Same(imgFirst, P1.Image)
                          ' The scan range 600 to 1800, with miScan and visual stats on, makes the
                          ' redraw produce a different image.
                          CType(Gui.Member(tp, "txtStart"), TextBox).Text = "600"
                          CType(Gui.Member(tp, "txtStop"), TextBox).Text = "1800"
                          Gui.Click(tp, "miScan")
                          Gui.Click(tp, "miVisualStats")
                          Gui.Click(tp, "btnRedraw")
                          Assert.NotSame(imgFirst, P1.Image)
                          ' Choosing miScan leaves miNone unchecked.
                          Assert.True(CType(Gui.Member(tp, "miScan"), MenuItem).Checked AndAlso Not CType(Gui.Member(tp, "miNone"), MenuItem).Checked)
                          Gui.Click(tp, "miStats")
                          ' Statistics are reported as a message starting with base A.
                          Assert.StartsWith("A: average peak height = ", Gui.Messages.Last())
                          ' The calls still match the start of the doubled read after the redraws.
                          Assert.StartsWith(Gui.Member(tp, "Get_Sequence", True), Read & Read)
                          ' At 10X the box takes no more than a tenth of the panel height, so 300 is refused and the cut off stays.
                          Dim intCut As Integer = Gui.Member(tp, "Cut_Off")
                          CType(Gui.Member(tp, "TextBox1"), TextBox).Text = "300"
                          Gui.Member(tp, "TextBox1_Validating", Nothing, New ComponentModel.CancelEventArgs())
                          Assert.StartsWith("Cut off number most be between 0 and ", Gui.Messages.Last())
                          Assert.Equal(intCut, Gui.Member(tp, "Cut_Off"))
                          ' At 1/2X it is taken, and every peak of this trace lies under it.
                          CType(Gui.Member(tp, "cboScale"), ComboBox).SelectedIndex = 7
                          ' Validation runs again after the scale change, with 300 still in the
                          ' box.
                          Gui.Member(tp, "TextBox1_Validating", Nothing, New ComponentModel.CancelEventArgs())
                          ' With a cut off of 300 above every peak, which is at most 280,
                          ' rereading calls no base at all.
                          Gui.Click(tp, "btnReRead")
                          Assert.Equal("", Gui.Member(tp, "Get_Sequence", True))
                          Gui.Click(tp, "miVisualStats")
                          ' Visual stats are turned off again and the mark is set to none before
                          ' the start check.
                          Gui.Click(tp, "miNone")
                          ' The last sample cannot start the plot: the start goes back to 0.
                          CType(Gui.Member(tp, "txtStart"), TextBox).Text = (CType(Gui.Member(tp, "ImageArray"), Integer(,)).GetUpperBound(1)).ToString()
                          Gui.Click(tp, "btnRedraw")
                          Assert.Equal("0", CType(Gui.Member(tp, "txtStart"), TextBox).Text)
                          ' Last, the validator runs at scale index 0 with a cut off of 20; no
                          ' result is checked.
                          CType(Gui.Member(tp, "cboScale"), ComboBox).SelectedIndex = 0
                          CType(Gui.Member(tp, "TextBox1"), TextBox).Text = "20"
                          Gui.Member(tp, "TextBox1_Validating", Nothing, New ComponentModel.CancelEventArgs())
                      End Sub)
    End Sub

    <Fact>
    Public Sub PrintsAndPreviewsTheTrace()
        Dim strFile As String = Path.Combine(Inputs.Folder(), "a.ab1")
        Inputs.WriteAbi(strFile, Inputs.Channels(Read))
        ' PDFs already in the user's PDF folder are counted first, so only the file from this
        ' print is awaited.
        Dim strPdfDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim intPdfs As Integer = If(Directory.Exists(strPdfDir), Directory.GetFiles(strPdfDir, "*.pdf").Length, 0)
        Dim intPages As Integer
        View(strFile, Sub(tp)
                          Gui.Click(tp, "miLandscape")
                          ' The preview controller renders pages in memory. pb_Print is called for
                          ' each page through the PrintPage handler, and the page count is taken
                          ' from the controller.
                          Dim pd As New PrintDocument With {.PrintController = New PreviewPrintController}
                          pd.DefaultPageSettings = Gui.Member(tp, "psObj")
                          ' The viewer's page settings turn landscape after miLandscape.
                          Assert.True(pd.DefaultPageSettings.Landscape)
                          Gui.Click(tp, "miPortrait")
                          AddHandler pd.PrintPage, Sub(sender, e) Gui.Member(tp, "pb_Print", sender, e)
                          pd.Print()
                          intPages = CType(pd.PrintController, PreviewPrintController).GetPreviewPageInfo().Length
                          ' The preview dialog is closed at once, and any other dialog is accepted
                          ' through its AcceptButton.
                          Gui.OnDialog = Function(dlg As Form)
                                             If TypeOf dlg Is PrintPreviewDialog Then
                                                 dlg.Close()
                                             Else
                                                 dlg.AcceptButton.PerformClick()
                                             End If
                                             Return True
                                         End Function
                          Gui.Click(tp, "miPrintP")
                          Gui.Click(tp, "miPrint")
                          ' No message about the printer may appear from the preview or the print.
                          Assert.Empty(Gui.Messages.Where(Function(m) m.Contains("printer")))
                          ' A cancelled print dialog leaves printing open.
                          Gui.OnDialog = Function(dlg As Form)
                                             ' Every dialog is now cancelled through its
                                             ' DialogResult.
                                             dlg.DialogResult = DialogResult.Cancel
                                             Return True
                                         End Function
                          Gui.Tick()
                          Gui.Click(tp, "miPrint")
                          Assert.True(CType(Gui.Member(tp, "miPrint"), MenuItem).Enabled)
                      End Sub)
        ' The in-memory print produced at least one page.
        Assert.True(intPages >= 1)
        ' The PDF printer writes its file once the job has passed through CUPS.
        Dim dtEnd As Date = Now.AddSeconds(30)
        ' Polls every 200 ms for up to 30 seconds until the PDF count rises.
        While Now < dtEnd AndAlso (Not Directory.Exists(strPdfDir) OrElse Directory.GetFiles(strPdfDir, "*.pdf").Length = intPdfs)
            Threading.Thread.Sleep(200)
        End While
        ' Exactly one new PDF is required, so the cancelled print must add none.
        Assert.Equal(intPdfs + 1, Directory.GetFiles(strPdfDir, "*.pdf").Length)
    End Sub
End Class

''' <summary>
''' Builds a run of six bisulphite reads in five input formats beside a reference, drives the
''' program's CpG analysis through its own menus and dialogs, and checks the call grid, the
''' information label, the per-site inspection windows and the alignment options. The shared helpers
''' work as a chain that the edit and export tests reuse: MakeRun writes the files, Analyse stores
''' an answer for the CpGFiles dialog and then clicks the menu, and Grid and ClickCell read and
''' click the resulting grid. Every body runs inside Gui.Run on the UI thread. Each handler for a
''' modal form is stored in Gui.OnDialog before the click that opens that form, because the click
''' does not return until the form closes. The main window is one shared instance, so the options
''' changed here are set back before the body ends.
''' </summary>
Public Class AnalysisTests
    ''' <summary>
    ''' These are the calls at the five CpG sites of each read, in the order MakeRun writes the
    ''' reads. 14 of the 30 calls are CG (3+2+5+2+2+0), which is where the totals of 14 methylated
    ''' and 16 unmethylated checked below come from.
    ''' </summary>
    Public Shared ReadOnly Patterns As String()() = {
        New String() {"CG", "TG", "CG", "TG", "CG"},
        New String() {"TG", "TG", "CG", "CG", "TG"},
        New String() {"CG", "CG", "CG", "CG", "CG"},
        New String() {"TG", "CG", "TG", "CG", "TG"},
        New String() {"CG", "TG", "TG", "TG", "CG"},
        New String() {"TG", "TG", "TG", "TG", "TG"}}

    ''' <summary>A reference beside a folder of reads: a.ab1, b.abd, c.scf, d.rsd (a reverse read), e.txt, f.seq, read i carrying Patterns(i).</summary>
    Public Shared Function MakeRun(ByRef strRef As String) As String
        ' strRef comes in by reference as Nothing, and callers then pass it on as the reference
        ' path, so they rely on RunFolder to fill it as well as to return the folder.
        Dim strDir As String = Inputs.RunFolder(strRef)
        Inputs.WriteAbi(Path.Combine(strDir, "a.ab1"), Inputs.Channels(Inputs.Bisulphite(Patterns(0))))
        Inputs.WriteAbi(Path.Combine(strDir, "b.abd"), Inputs.Channels(Inputs.Bisulphite(Patterns(1))))
        Inputs.WriteScf(Path.Combine(strDir, "c.scf"), Inputs.Channels(Inputs.Bisulphite(Patterns(2))))
        ' The channels are reversed after bisulphite conversion, yet the grid is expected to show
        ' Patterns(3) in forward order.
        Inputs.WriteMegaBace(Path.Combine(strDir, "d.rsd"), Inputs.Channels(Inputs.Reverse(Inputs.Bisulphite(Patterns(3)))))
        Inputs.WriteText(Path.Combine(strDir, "e.txt"), Inputs.Bisulphite(Patterns(4)))
        Inputs.WriteText(Path.Combine(strDir, "f.seq"), Inputs.Bisulphite(Patterns(5)))
        Return strDir
    End Function

    ''' <summary>Answers the next CpGFiles dialog with a reference and a folder of reads.</summary>
    Public Shared Sub AnswerFiles(ByVal strRef As String, ByVal strDir As String)
        ' This is set before the menu click because the click blocks while the modal dialog is
        ' open, and Gui's timer hands the dialog to OnDialog. Returning False for other forms
        ' leaves them to later ticks.
        Gui.OnDialog = Function(dlg As Form)
                           If Not TypeOf dlg Is Global.CpG.CpGFiles Then Return False
                           ' The chosen paths are written straight into the dialog's private
                           ' fields instead of going through its browse buttons.
                           dlg.GetType().GetField("sRef", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(dlg, strRef)
                           dlg.GetType().GetField("sDir", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(dlg, strDir)
                           Dim btn As Button = Gui.Member(dlg, "OK_Button")
                           ' PerformClick raises no Click on a disabled button, so the button is
                           ' enabled first, whatever state the dialog left it in.
                           btn.Enabled = True
                           btn.PerformClick()
                           Return True
                       End Function
    End Sub

    ''' <summary>Runs "CpG analysis > Interactive view..." on the main window, answering its CpGFiles dialog.</summary>
    Public Shared Function Analyse(ByVal strRef As String, ByVal strDir As String) As Form
        Dim frm As Form = Gui.MainWindow()
        ' The answer must be in place before the click, because Gui.Click returns only once the
        ' CpGFiles dialog has closed.
        AnswerFiles(strRef, strDir)
        Gui.Click(frm, "miCpG")
        Return frm
    End Function

    ''' <summary>Row name and calls of every read row of the grid.</summary>
    Public Shared Function Grid(ByVal frm As Form) As Dictionary(Of String, String)
        ' A Collection indexes from 1, and item 1 is skipped, so the read rows are items 2 onward.
        ' In each array, row 1 holds the name at index 0 and the calls from index 1. For example,
        ' five sites give GetUpperBound(1) = 5, and calls 1 to 5 are joined as CG,TG,CG,TG,CG.
        Dim col As Collection = Gui.Member(frm, "colCpG")
        Dim dict As New Dictionary(Of String, String)
        For i As Integer = 2 To col.Count
            Dim ar As String(,) = col(i)
            dict(ar(1, 0)) = String.Join(",", Enumerable.Range(1, ar.GetUpperBound(1)).Select(Function(j) ar(1, j)))
        Next
        Return dict
    End Function

    Public Shared Sub ClickCell(ByVal frm As Form, ByVal btn As MouseButtons, ByVal intSite As Integer, ByVal intRow As Integer)
        ' Grid cells are 10 pixels square, so the point is the cell's centre: site 2 of row 1
        ' becomes (25, 15). As the asserts show, column 0 holds the names and row 0 the header:
        ' row 1 is a.ab1, row 2 is b.abd, and (0, 0) gives the summary. The handler is invoked
        ' directly, with the picture box as sender.
        Gui.Member(frm, "pCpG_MouseDown", Gui.Member(frm, "pCpG"), New MouseEventArgs(btn, 1, intSite * 10 + 5, intRow * 10 + 5, 0))
    End Sub

    <Fact>
    Public Sub InteractiveViewCallsEverySiteOfEveryRead()
        Dim strRef As String = Nothing
        Dim strDir As String = MakeRun(strRef)
        Gui.Run(Sub()
                    Dim frm As Form = Analyse(strRef, strDir)
                    Dim dict As Dictionary(Of String, String) = Grid(frm)
                    ' Rows come out in file-name order, one per file whatever its format.
                    Assert.Equal({"a.ab1", "b.abd", "c.scf", "d.rsd", "e.txt", "f.seq"}, dict.Keys.ToArray())
                    For i As Integer = 0 To 5
                        ' Each read's calls match its pattern, including those of the reversed
                        ' d.rsd.
                        Assert.Equal(String.Join(",", Patterns(i)), dict.Values(i))
                    Next
                    ClickCell(frm, MouseButtons.Left, 0, 0)
                    ' The 30 sites are 6 reads of 5 sites each; the 14 CG calls in Patterns give
                    ' 14 methylated, and the 16 TG calls give 16 unmethylated.
                    Assert.Equal("Out of 30 CpG dinucleotides there are 14 methylated and 16 unmethylated CpGs. 0 were untyped and 0 were not found.", CType(Gui.Member(frm, "lblInfo"), Label).Text)
                    ' A finished analysis is expected to enable the Tasks menu.
                    Assert.True(CType(Gui.Member(frm, "miTask"), MenuItem).Enabled)
                End Sub)
    End Sub

    <Fact>
    Public Sub RefusedInputsSaySo()
        Dim strRef As String = Nothing
        Dim strDir As String = MakeRun(strRef)
        Dim strNoCG As String = Path.Combine(strDir, "..", "nocg.txt")
        ' Replacing every CG by CA leaves the reference with no site at all, which the first run
        ' refuses.
        Inputs.WriteText(strNoCG, Inputs.Reference.Replace("CG", "CA"))
        ' a.seq beside a.ab1 gives the folder two files for one sequence, which the second run
        ' refuses.
        Inputs.WriteText(Path.Combine(strDir, "a.seq"), Inputs.Bisulphite(Patterns(0)))
        Gui.Run(Sub()
                    Dim frm As Form = Analyse(strNoCG, strDir)
                    Assert.StartsWith("No CG dinucleotide was found in the reference sequence.", Gui.Messages.Last())
                    Gui.OnDialog = Function(dlg As Form)
                                       ' The queued folder answers the browser that btnFolder
                                       ' opens, on a later tick of Gui's timer. No OK is clicked,
                                       ' so the warning checked below comes from choosing the
                                       ' folder.
                                       Gui.Files.Enqueue(strDir)
                                       Gui.Click(dlg, "btnFolder")
                                       Gui.Click(dlg, "Cancel_Button")
                                       Return True
                                   End Function
                    Gui.Click(frm, "miCpG")
                    Assert.StartsWith("This folder contains both AB1 and SEQ files for the same sequence", Gui.Messages.Last())
                End Sub)
    End Sub

    <Fact>
    Public Sub InspectingASiteShowsItsCallAlignmentAndTrace()
        Dim strRef As String = Nothing
        Dim strDir As String = MakeRun(strRef)
        Dim strText As String = Path.Combine(strDir, "..", "site.txt")
        Dim strImage As String = Path.Combine(strDir, "..", "site.bmp")
        Dim strTitle As String = Nothing
        Gui.Run(Sub()
                    Dim frm As Form = Analyse(strRef, strDir)
                    Dim lbl As Label = Gui.Member(frm, "lblInfo")
                    ' Site 2 of row 1 is the second call of a.ab1, which is TG in Patterns(0).
                    ClickCell(frm, MouseButtons.Left, 2, 1)
                    Assert.Equal("In file: a.ab1 CpG number 2 is TG.", lbl.Text)
                    ' Column 0 of row 2 describes the read b.abd itself rather than one of its
                    ' sites.
                    ClickCell(frm, MouseButtons.Left, 0, 2)
                    Assert.StartsWith("This sequence is from file b.abd." & vbCrLf & "It contains ", lbl.Text)
                    ' Right-clicks open the inspection windows one at a time. Each branch answers
                    ' one kind of window and closes it, and any other form returns False so that a
                    ' later tick tries it again.
                    Gui.OnDialog = Function(dlg As Form)
                                       If TypeOf dlg Is Global.CpG.TracePicture Then
                                           strTitle = dlg.Text
                                           dlg.Close()
                                       ElseIf TypeOf dlg Is Global.CpG.SNPImage Then
                                           ' Only one path is queued, so the first save writes
                                           ' strImage and the second save finds the queue empty.
                                           Gui.Files.Enqueue(strImage)
                                           Gui.Click(dlg, "btnSave")
                                           ' A cancelled second save neither asks nor writes.
                                           Gui.Tick()
                                           Gui.Click(dlg, "btnSave")
                                           Assert.DoesNotContain("Do you want to overwrite this file?", Gui.Messages)
                                           dlg.Close()
                                       ElseIf TypeOf dlg Is Global.CpG.Answer Then
                                           Gui.Files.Enqueue(strText)
                                           ' The unedited alignment is saved to strText without a
                                           ' question.
                                           Gui.Click(dlg, "btnSave")
                                           ' An edited alignment asks whether to save the edits; Yes saves them.
                                           CType(Gui.Member(dlg, "txtAnswer"), TextBoxBase).Text = "edited"
                                           Gui.Files.Enqueue(strText & ".edited")
                                           ' With no Replies queued, the edits question gets its
                                           ' first button, Yes, so the edited text goes to the
                                           ' second queued path.
                                           Gui.Click(dlg, "btnSave")
                                           dlg.Close()
                                       Else
                                           Return False
                                       End If
                                       Return True
                                   End Function
                    ClickCell(frm, MouseButtons.Right, 3, 5)
                    ClickCell(frm, MouseButtons.Right, 1, 1)
                    ' Column 0 of row 3 is c.scf, and the title of its trace window is checked
                    ' after the run.
                    ClickCell(frm, MouseButtons.Right, 0, 3)
                    ' The main window is expected to be enabled again once every inspection window
                    ' has closed.
                    Assert.True(frm.Enabled)
                    ' Only the second save, made after the edit, asks about edits.
                    Assert.Equal(1, Gui.Messages.Where(Function(m) m.StartsWith("The alignment information was edited")).Count())
                End Sub)
        Assert.Equal("edited", File.ReadAllText(strText & ".edited").TrimEnd())
        Dim strSaved As String = File.ReadAllText(strText)
        Assert.Contains("Query     ", strSaved)
        Assert.Contains("*", strSaved)
        Using bmp As New Bitmap(strImage)
            Assert.True(bmp.Width > 200)
        End Using
        Assert.Equal("SCF trace of c.scf", strTitle)
    End Sub
    <Fact>
    Public Sub InspectingASiteMissingFromTheTraceSaysSo()
        ' Thirty calls, all T, are spaced 12 trace points apart starting at 20, and each is keyed
        ' by its index as text.
        Dim colCalls As New Collection
        For i As Integer = 0 To 29
            colCalls.Add(New Point(20 + 12 * i, Asc("T")), i.ToString)
        Next
        ' This is an all-zero trace of 6 channels by 400 points.
        Dim ar(5, 399) As Integer
        ' The two sequences are 30 letters of T and 30 letters with a single CG at index 10, the
        ' same number that CreateView is given below.
        Dim al As New Global.CpG.Alignment(ar, New String("T"c, 30), New String("G"c, 10) & "CG" & New String("G"c, 18), colCalls, colCalls, Nothing, False, 20)
        Dim bShown As Boolean
        Gui.Run(Sub()
                    ' Message boxes are answered before OnDialog is consulted, so bShown becomes
                    ' True only if some other form is shown.
                    Gui.OnDialog = Function(dlg As Form)
                                       bShown = True
                                       dlg.Close()
                                       Return True
                                   End Function
                    al.CreateView(10)
                    Assert.Equal("The sequence was not found in the trace file.", Gui.Messages.Last())
                End Sub)
        Assert.False(bShown)
    End Sub

    ''' <summary>Answers the next Input_Form with each value in turn, until one is accepted.</summary>
    Private Shared Sub Enter(ByVal frm As Form, ByVal strMenu As String, ParamArray strValues() As String)
        ' Each refused value is expected to leave the form open and raise a message box, which the
        ' timer answers during the OK click.
        Gui.OnDialog = Function(dlg As Form)
                           If Not TypeOf dlg Is Global.CpG.Input_Form Then Return False
                           For Each strValue As String In strValues
                               CType(Gui.Member(dlg, "txtValue"), TextBox).Text = strValue
                               Gui.Click(dlg, "btnOK")
                           Next
                           Return True
                       End Function
        Gui.Click(frm, strMenu)
    End Sub

    <Fact>
    Public Sub AlignmentOptionsChangeTheNextRun()
        Dim strRef As String = Nothing
        Dim strDir As String = Inputs.RunFolder(strRef)
        Inputs.WriteAbi(Path.Combine(strDir, "a.ab1"), Inputs.Channels(Inputs.Bisulphite(Patterns(0))))
        Inputs.WriteScf(Path.Combine(strDir, "c.scf"), Inputs.Channels(Inputs.Bisulphite(Patterns(2)), 0.35))
        ' About 40% of this read aligns: kept at the default minimum score of 20, refused at 50.
        Dim rnd As New Random(11)
        ' The read is 45 letters of read b's converted sequence, taken from index 40, followed by
        ' 65 letters from a seeded Random. Every run therefore writes the same 110 letters, 45 of
        ' them (about 41%) able to align.
        Inputs.WriteText(Path.Combine(strDir, "s.txt"), Inputs.Bisulphite(Patterns(1)).Substring(40, 45) & New String(Enumerable.Range(0, 65).Select(Function(i) "ACGT"(rnd.Next(4))).ToArray()))
        Gui.Run(Sub()
                    Dim frm As Form = Analyse(strRef, strDir)
                    ' Option values are read back from the object held in frmMain.
                    Dim tp As Form = Gui.Member(frm, "frmMain")
                    Assert.Equal({"a.ab1", "c.scf", "s.txt"}, Grid(frm).Keys.ToArray())
                    ' a.ab1 holds processed data only, which the raw reader cannot read.
                    Gui.Click(frm, "miABI_Raw")
                    Analyse(strRef, strDir)
                    ' With the raw ABI reader on, a.ab1 drops out of the grid.
                    Assert.Equal({"c.scf", "s.txt"}, Grid(frm).Keys.ToArray())
                    Gui.Click(frm, "miABI_Raw")
                    ' c.scf peaks lie under 300.
                    Enter(frm, "miCutOff", "300")
                    Analyse(strRef, strDir)
                    Assert.Equal({"a.ab1", "s.txt"}, Grid(frm).Keys.ToArray())
                    ' A minimum alignment score of 50 also drops s.txt.
                    Enter(frm, "miMinAlign", "50")
                    Analyse(strRef, strDir)
                    Assert.Equal({"a.ab1"}, Grid(frm).Keys.ToArray())
                    ' 16 is refused with the message checked below, and 15, the top of the range,
                    ' is accepted.
                    Enter(frm, "miWord", "16", "15")
                    Assert.Equal("You must enter a whole number from 6 to 15.", Gui.Messages.Last())
                    Assert.Equal(15, Gui.Member(tp, "iWord"))
                    ' The high-methylation item toggles gWithCpG, and the second click sets it
                    ' back.
                    Gui.Click(frm, "mihighmethlyation")
                    Assert.False(Gui.Member(tp, "gWithCpG"))
                    Gui.Click(frm, "mihighmethlyation")
                    ' The defaults are restored because the main window is one instance kept
                    ' across tests, and Gui.Run clears only its own queues.
                    Enter(frm, "miWord", "10")
                    Enter(frm, "miMinAlign", "20")
                    Enter(frm, "miCutOff", "20")
                End Sub)
    End Sub
End Class

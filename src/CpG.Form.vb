Partial Public Class CpG
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' TracePicture instance created in CpG_Load. Its CpGName event updates the progress bar and
    ''' title, and its CpGResult event hands over the data that Draw_First renders. It is closed and
    ''' disposed when this form closes.
    ''' </summary>
    Private WithEvents frmMain As TracePicture
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CpG))
        Me.pCpG = New System.Windows.Forms.PictureBox
        Me.cmiEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiCpG = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiTpG = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiCpA = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiOther = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiOriginal = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiNotAligned = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiCancel = New System.Windows.Forms.ToolStripMenuItem
        Me.lblInfo = New System.Windows.Forms.Label
        Me.mmStrips = New System.Windows.Forms.MainMenu(Me.components)
        Me.miCpGAnalysis = New System.Windows.Forms.MenuItem
        Me.miCpG = New System.Windows.Forms.MenuItem
        Me.miCpGWeb = New System.Windows.Forms.MenuItem
        Me.miOptionsAlign = New System.Windows.Forms.MenuItem
        Me.miMinAlign = New System.Windows.Forms.MenuItem
        Me.miABI_Raw = New System.Windows.Forms.MenuItem
        Me.miCutOff = New System.Windows.Forms.MenuItem
        Me.miWord = New System.Windows.Forms.MenuItem
        Me.mihighmethlyation = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.miEdit = New System.Windows.Forms.MenuItem
        Me.miEditClear = New System.Windows.Forms.MenuItem
        Me.miOpenedits = New System.Windows.Forms.MenuItem
        Me.miEditSave = New System.Windows.Forms.MenuItem
        Me.miCon = New System.Windows.Forms.MenuItem
        Me.miSaveCon = New System.Windows.Forms.MenuItem
        Me.miOptions = New System.Windows.Forms.MenuItem
        Me.miTextVTrace = New System.Windows.Forms.MenuItem
        Me.miTwoColours = New System.Windows.Forms.MenuItem
        Me.miImageEdits = New System.Windows.Forms.MenuItem
        Me.miLabels = New System.Windows.Forms.MenuItem
        Me.miTask = New System.Windows.Forms.MenuItem
        Me.miImageparent = New System.Windows.Forms.MenuItem
        Me.miImage = New System.Windows.Forms.MenuItem
        Me.miImageLolli = New System.Windows.Forms.MenuItem
        Me.miImageScale = New System.Windows.Forms.MenuItem
        Me.miText = New System.Windows.Forms.MenuItem
        Me.miData = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.miTrace = New System.Windows.Forms.MenuItem
        Me.miCpGPrimer = New System.Windows.Forms.MenuItem
        Me.miConvert = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.progFiles = New System.Windows.Forms.ProgressBar
        Me.btnQuit = New System.Windows.Forms.Button
        CType(Me.pCpG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmiEdit.SuspendLayout()
        Me.SuspendLayout()
        '
        'pCpG
        '
        Me.pCpG.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pCpG.Location = New System.Drawing.Point(8, 8)
        Me.pCpG.Name = "pCpG"
        Me.pCpG.Size = New System.Drawing.Size(502, 0)
        Me.pCpG.TabIndex = 3
        Me.pCpG.TabStop = False
        '
        'cmiEdit
        '
        Me.cmiEdit.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmiEdit.AllowMerge = False
        Me.cmiEdit.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.cmiEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiCpG, Me.cmiTpG, Me.cmiCpA, Me.cmiOther, Me.cmiOriginal, Me.cmiNotAligned, Me.cmiCancel})
        Me.cmiEdit.Name = "cmiEdit"
        Me.cmiEdit.ShowImageMargin = False
        Me.cmiEdit.Size = New System.Drawing.Size(115, 158)
        '
        'cmiCpG
        '
        Me.cmiCpG.Name = "cmiCpG"
        Me.cmiCpG.Size = New System.Drawing.Size(114, 22)
        Me.cmiCpG.Text = "CpG"
        '
        'cmiTpG
        '
        Me.cmiTpG.Name = "cmiTpG"
        Me.cmiTpG.Size = New System.Drawing.Size(114, 22)
        Me.cmiTpG.Text = "TpG"
        '
        'cmiCpA
        '
        Me.cmiCpA.Name = "cmiCpA"
        Me.cmiCpA.Size = New System.Drawing.Size(114, 22)
        Me.cmiCpA.Text = "CpA"
        '
        'cmiOther
        '
        Me.cmiOther.Name = "cmiOther"
        Me.cmiOther.Size = New System.Drawing.Size(114, 22)
        Me.cmiOther.Text = "Other"
        '
        'cmiOriginal
        '
        Me.cmiOriginal.Name = "cmiOriginal"
        Me.cmiOriginal.Size = New System.Drawing.Size(114, 22)
        Me.cmiOriginal.Text = "Undo"
        '
        'cmiNotAligned
        '
        Me.cmiNotAligned.Name = "cmiNotAligned"
        Me.cmiNotAligned.Size = New System.Drawing.Size(114, 22)
        Me.cmiNotAligned.Text = "Not aligned"
        '
        'cmiCancel
        '
        Me.cmiCancel.Name = "cmiCancel"
        Me.cmiCancel.Size = New System.Drawing.Size(114, 22)
        Me.cmiCancel.Text = "Cancel"
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.Location = New System.Drawing.Point(8, 11)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(406, 52)
        Me.lblInfo.TabIndex = 1
        Me.lblInfo.Text = "Select a function from the menu above"
        '
        'mmStrips
        '
        Me.mmStrips.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miCpGAnalysis, Me.MenuItem4, Me.miOptions, Me.miTask, Me.MenuItem3, Me.MenuItem1})
        '
        'miCpGAnalysis
        '
        Me.miCpGAnalysis.Index = 0
        Me.miCpGAnalysis.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miCpG, Me.miCpGWeb, Me.miOptionsAlign})
        Me.miCpGAnalysis.Text = "CpG analysis"
        '
        'miCpG
        '
        Me.miCpG.Index = 0
        Me.miCpG.Text = "Interactive view..."
        '
        'miCpGWeb
        '
        Me.miCpGWeb.Index = 1
        Me.miCpGWeb.Text = "Web view..."
        '
        'miOptionsAlign
        '
        Me.miOptionsAlign.Index = 2
        Me.miOptionsAlign.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miMinAlign, Me.miABI_Raw, Me.miCutOff, Me.miWord, Me.mihighmethlyation})
        Me.miOptionsAlign.Text = "Alignment options"
        '
        'miMinAlign
        '
        Me.miMinAlign.Index = 0
        Me.miMinAlign.Text = "Minimum alignment score..."
        '
        'miABI_Raw
        '
        Me.miABI_Raw.Index = 1
        Me.miABI_Raw.Text = "Use unprocessed ABI data"
        '
        'miCutOff
        '
        Me.miCutOff.Index = 2
        Me.miCutOff.Text = "Base calling cut off..."
        '
        'miWord
        '
        Me.miWord.Index = 3
        Me.miWord.Text = "Word size..."
        '
        'mihighmethlyation
        '
        Me.mihighmethlyation.Checked = True
        Me.mihighmethlyation.Index = 4
        Me.mihighmethlyation.Text = "Highly methylated CpG"
        '
        'MenuItem4
        '
        Me.MenuItem4.Enabled = False
        Me.MenuItem4.Index = 1
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miEdit, Me.miEditClear, Me.miOpenedits, Me.miEditSave, Me.miCon, Me.miSaveCon})
        Me.MenuItem4.Text = "Edit"
        '
        'miEdit
        '
        Me.miEdit.Index = 0
        Me.miEdit.Text = "Edit data"
        '
        'miEditClear
        '
        Me.miEditClear.Index = 1
        Me.miEditClear.Text = "Clear edited data"
        '
        'miOpenedits
        '
        Me.miOpenedits.Index = 2
        Me.miOpenedits.Text = "Open edit data file..."
        '
        'miEditSave
        '
        Me.miEditSave.Index = 3
        Me.miEditSave.Text = "Save edited data to file..."
        '
        'miCon
        '
        Me.miCon.Index = 4
        Me.miCon.Text = "Create consensus..."
        '
        'miSaveCon
        '
        Me.miSaveCon.Index = 5
        Me.miSaveCon.Text = "Save Consensus..."
        '
        'miOptions
        '
        Me.miOptions.Enabled = False
        Me.miOptions.Index = 2
        Me.miOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miTextVTrace, Me.miTwoColours, Me.miImageEdits, Me.miLabels})
        Me.miOptions.Text = "Options"
        '
        'miTextVTrace
        '
        Me.miTextVTrace.Index = 0
        Me.miTextVTrace.Text = "Always show text alignment"
        '
        'miTwoColours
        '
        Me.miTwoColours.Index = 1
        Me.miTwoColours.Text = "2 colours for CpA and TpG"
        '
        'miImageEdits
        '
        Me.miImageEdits.Index = 2
        Me.miImageEdits.Text = "Use edited data when saving images"
        '
        'miLabels
        '
        Me.miLabels.Index = 3
        Me.miLabels.Text = "Include labels in image files"
        '
        'miTask
        '
        Me.miTask.Enabled = False
        Me.miTask.Index = 3
        Me.miTask.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miImageparent, Me.miText, Me.miData})
        Me.miTask.Text = "Tasks"
        '
        'miImageparent
        '
        Me.miImageparent.Index = 0
        Me.miImageparent.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miImage, Me.miImageLolli, Me.miImageScale})
        Me.miImageparent.Text = "Save image"
        '
        'miImage
        '
        Me.miImage.Index = 0
        Me.miImage.Text = "Squares"
        '
        'miImageLolli
        '
        Me.miImageLolli.Index = 1
        Me.miImageLolli.Text = "Lollipops"
        '
        'miImageScale
        '
        Me.miImageScale.Index = 2
        Me.miImageScale.Text = "Scaled lollipops"
        '
        'miText
        '
        Me.miText.Index = 1
        Me.miText.Text = "Save as text file"
        '
        'miData
        '
        Me.miData.Index = 2
        Me.miData.Text = "Save all data"
        Me.miData.Visible = False
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 4
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miTrace, Me.miCpGPrimer, Me.miConvert})
        Me.MenuItem3.Text = "Tools"
        '
        'miTrace
        '
        Me.miTrace.Index = 0
        Me.miTrace.Text = "View a trace..."
        '
        'miCpGPrimer
        '
        Me.miCpGPrimer.Index = 1
        Me.miCpGPrimer.Text = "CpG primer design..."
        '
        'miConvert
        '
        Me.miConvert.Index = 2
        Me.miConvert.Text = "Bisulphite treat a reference sequence..."
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 5
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2})
        Me.MenuItem1.Text = "Help"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "Written by Dr J. Smith (jsmith@university.example)"
        '
        'progFiles
        '
        Me.progFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.progFiles.Location = New System.Drawing.Point(12, 39)
        Me.progFiles.Name = "progFiles"
        Me.progFiles.Size = New System.Drawing.Size(402, 30)
        Me.progFiles.TabIndex = 2
        Me.progFiles.Visible = False
        '
        'btnQuit
        '
        Me.btnQuit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnQuit.Location = New System.Drawing.Point(420, 41)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.Size = New System.Drawing.Size(86, 28)
        Me.btnQuit.TabIndex = 3
        Me.btnQuit.Text = "Close"
        Me.btnQuit.UseVisualStyleBackColor = True
        '
        'CpG
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(522, 75)
        Me.Controls.Add(Me.btnQuit)
        Me.Controls.Add(Me.progFiles)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.pCpG)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.mmStrips
        Me.Name = "CpG"
        Me.Text = "CpG"
        CType(Me.pCpG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmiEdit.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WriteOnly Property Ref_File() As String
        Set(ByVal value As String)
            sRef_File = value
        End Set
    End Property

    ''' <summary>
    ''' Me.New() runs first, so the controls exist before the data fields are set. Nothing is drawn
    ''' here; drawing happens only in Draw_First.
    ''' </summary>
    Public Sub New(ByVal Ref_Sequence As String, ByVal CpG_collection As Collection, ByVal Alignment_Col As Collection)

        Me.New()

        ' The reference is upper-cased so the "CG" counting matches lower-case input.
        strRef = Ref_Sequence.ToUpper
        ' colCpG holds one two-dimensional string array per entry, keyed "0" for the reference and
        ' then "1", "2" and so on for the files. colAlign holds the Alignment objects, keyed from
        ' "0".
        colCpG = CpG_collection
        colAlign = Alignment_Col

    End Sub
    ''' <summary>
    ''' Count must lie between the progress bar's Minimum and Maximum, or setting Value throws.
    ''' </summary>
    Private Sub My_Name(ByVal Name As String, ByVal Count As Integer) Handles frmMain.CpGName
        progFiles.Value = Count
        Text = Name
    End Sub
    Private Sub CpG_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The flag is set before Close and Dispose are called on the TracePicture.
        frmMain.Close_Me = True
        frmMain.Close()
        frmMain.Dispose()
        ' Dropping both references ends this form's hold on the data once the TracePicture has
        ' been closed.
        colCpG = Nothing
        colAlign = Nothing
    End Sub
    Private Sub CpG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The grid stays empty until this TracePicture raises CpGResult, which is the route by
        ' which data first reaches Draw_First.
        frmMain = New TracePicture
        ' The zone name is compared in upper case against the enum names. MyComputer and Trusted
        ' show no message.
        Dim sinfo As System.Security.Policy.Zone = System.Security.Policy.Zone.CreateFromUrl(My.Application.Info.DirectoryPath)
        Select Case CType(sinfo.SecurityZone, System.Security.SecurityZone).ToString.ToUpper
            ' Internet and Intranet share one message, which names the actual zone.
            Case "Internet".ToUpper, "Intranet".ToUpper
                MsgBox("The programme is running from the " & CType(sinfo.SecurityZone, System.Security.SecurityZone).ToString & "." & vbNewLine & _
                       "Depending on your computer settings the programme may not be able to open and/or save files." & vbNewLine & _
                       "If the programme does not respond when you try to open or save a file move the programme file to your desktop and retry.", MsgBoxStyle.Information, "Untrusted site")
            Case "NoZone".ToUpper
                MsgBox("The programme cann't workout where it is running from." & vbNewLine & _
                       "Depending on your computer settings the programme may not be able to open and/or save files." & vbNewLine & _
                       "If the programme does not respond when you try to open or save a file move the programme file to your desktop and retry.", MsgBoxStyle.Information, "Untrusted site")
            Case "Untrusted".ToUpper
                MsgBox("The programme is running from an Untrusted zone." & vbNewLine & _
                       "Depending on your computer settings the programme may not be able to open and/or save files." & vbNewLine & _
                       "If the programme does not respond when you try to open or save a file move the programme file to your desktop and retry.", MsgBoxStyle.Information, "Untrusted site")
        End Select
    End Sub
    ''' <summary>
    ''' Replaces all three data fields with the new result, rebuilds the consensus array to match
    ''' the new site count, then redraws.
    ''' </summary>
    Private Sub Draw_First(ByVal Ref_Sequence As String, ByVal CpG_collection As Collection, ByVal Alignment_Col As Collection) Handles frmMain.CpGResult
        strRef = Ref_Sequence.ToUpper
        colCpG = CpG_collection
        colAlign = Alignment_Col
        ' Item "1" must exist, or this throws. Its column upper bound sizes the consensus array,
        ' giving 2 rows by upper+1 columns.
        Dim mAr(,) As String = colCpG.Item("1")
        Dim upper As Integer = mAr.GetUpperBound(1)
        ReDim strConCpGArray(1, upper)
        ' Clicks fill row 0 of the consensus with site numbers and row 1 with their values. Cell
        ' (1, 0) carries this label.
        strConCpGArray(1, 0) = "Consensus"
        ' Edit, mask and consensus states are cleared after each fresh draw, so the old edits are
        ' not carried over to new data.
        Draw_First()
        miEdit.Checked = False
        bMask = False
        miCon.Checked = False
    End Sub
    Private Sub Draw_First()
        ' iCount slots: 0 all sites, 1 "CG" calls, 2 "CA" or "TG" calls, 3 any other call, 4 "~~"
        ' or "NN". The array must already exist, or Array.Clear throws.
        Array.Clear(iCount, 0, iCount.Length)
        'pic box width
        Dim intLen As Integer = strRef.Length - (strRef.Replace("CG", "C")).Length
        'pic box height
        Dim intCount As Integer = colCpG.Count
        'define size of rectangle
        intWidth = 10
        ' These are shared fields. The image-save routines set them to 100, so any drawing or hit
        ' test at screen scale must set them back to 10 first.
        intHeight = 10
        'Pic box height and width
        btmWidth = intLen * intWidth + intWidth
        ' One 10-pixel row per colCpG entry, the reference included, so 5 entries give 50 pixels.
        ' The width above adds one leading column, so "ACGTCGA" (2 pairs) gives 30 pixels.
        btmHeight = intCount * intHeight
        ' Between 500 and 1000 px the form grows by the overflow past 500, so btmWidth 700 gives
        ' Width 728. Above 1000 it only grows by a further 500.
        If btmWidth > 1000 Then
            Width += 500
        ElseIf btmWidth > 500 Then
            Width = 528 + btmWidth - 500
        End If
        ' Above 750 pixels the form still grows fully but the user is warned. At 10 pixels or
        ' less, a single entry, the designed height is kept.
        If btmHeight > 750 Then
            Height = 120 + btmHeight
            MsgBox("The grid is very large and some of the sequences may not be visible", MsgBoxStyle.Information, "Too many sequence files")
        ElseIf btmHeight > 10 Then
            Height = 120 + btmHeight
        End If
        'set up pictre box
        btm = New Bitmap(btmWidth, btmHeight, Imaging.PixelFormat.Format32bppRgb)
        'set up graphics 
        Dim graph As Graphics = Graphics.FromImage(btm)
        'set up brushes for filling
        Dim brshCpG As SolidBrush = New SolidBrush(Color.Gray)
        Dim brshM As SolidBrush = New SolidBrush(Color.Black)
        Dim brshU As SolidBrush = New SolidBrush(Color.White)
        Dim brshNN As SolidBrush = New SolidBrush(Color.Yellow)
        Dim brshTG As SolidBrush = New SolidBrush(Color.PaleGreen)
        Dim brshCA As SolidBrush = New SolidBrush(Color.Pink)
        Dim brshBK As SolidBrush = New SolidBrush(Color.LightBlue)
        Dim I, k As Integer
        ' This fills the picture box area, not the bitmap area. The grey fill below starts one
        ' cell in and stays visible wherever no cell colour is drawn, which covers "~~" and "NN"
        ' calls.
        Dim recBK As Rectangle = New Rectangle(0, 0, pCpG.Width, pCpG.Height)
        graph.FillRectangle(brshBK, recBK)
        recBK.X = recBK.X + intHeight
        recBK.Y = recBK.Y + intWidth
        graph.FillRectangle(brshCpG, recBK)
        ' From here recBK is reused as the single 10 by 10 cell rectangle.
        recBK.Width = intWidth
        recBK.Height = intHeight
        'set up rectangle
        Dim rec As Rectangle = New Rectangle(0, 0, 7, 7)
        ' intCount changes role from the entry count to the zero-based drawing row counter.
        intCount = 0
        Dim arCpG(,) As String
        ' Items are fetched by the string keys "1", "2", and so on, not by position. Row n
        ' (counting from 0) is drawn at Y = 10*n + 10, below a one-cell top margin.
        For k = 1 To colCpG.Count - 1
            ' Key "0", the reference, is never drawn as a row. File k lands at Y = 10k, so k = 3
            ' gives Y = 30.
            arCpG = colCpG.Item(k.ToString)
            recBK.Y = recBK.Height * intCount + intHeight
            rec.Y = recBK.Y
            intCount = intCount + 1
            For I = 1 To arCpG.GetUpperBound(1)
                recBK.X = recBK.Width * (I - 1) + intWidth
                ' Row 1 of the array picks the cell colour. The tests run in order. With
                ' blnTwoColours off, both CA and TG are white; with it on, CA is pink and TG is
                ' pale green. Either way they count as unmethylated.
                If arCpG(1, I) = "CG" Then
                    graph.FillRectangle(brshM, recBK)
                    iCount(1) += 1
                ElseIf Not blnTwoColours And (arCpG(1, I) = "CA" Or arCpG(1, I) = "TG") Then
                    graph.FillRectangle(brshU, recBK)
                    iCount(2) += 1
                ElseIf arCpG(1, I) = "CA" Then
                    graph.FillRectangle(brshCA, recBK)
                    iCount(2) += 1
                ElseIf arCpG(1, I) = "TG" Then
                    graph.FillRectangle(brshTG, recBK)
                    iCount(2) += 1
                ElseIf Not (arCpG(1, I) = "~~" Or arCpG(1, I).ToUpper = "NN") Then
                    graph.FillRectangle(brshNN, recBK)
                    iCount(3) += 1
                Else
                    iCount(4) += 1
                End If
                iCount(0) += 1
                ' When row 2 differs from row 1, a smaller black-bordered square overlays the cell
                ' and shows row 2's value. It uses the same colour rules, except that "~~" and
                ' "NN" are gray. A rim of the row-1 colour stays visible around it.
                If arCpG(1, I) <> arCpG(2, I) Then
                    rec.X = recBK.X
                    If arCpG(2, I) = "CG" Then
                        graph.FillRectangle(brshM, rec)
                        graph.DrawRectangle(Pens.Black, rec)
                    ElseIf Not blnTwoColours And (arCpG(2, I) = "CA" Or arCpG(2, I) = "TG") Then
                        graph.FillRectangle(brshU, rec)
                        graph.DrawRectangle(Pens.Black, rec)
                    ElseIf arCpG(2, I) = "CA" Then
                        graph.FillRectangle(brshCA, rec)
                        graph.DrawRectangle(Pens.Black, rec)
                    ElseIf arCpG(2, I) = "TG" Then
                        graph.FillRectangle(brshTG, rec)
                        graph.DrawRectangle(Pens.Black, rec)
                    ElseIf Not (arCpG(2, I) = "~~" Or arCpG(2, I).ToUpper = "NN") Then
                        graph.FillRectangle(brshNN, rec)
                        graph.DrawRectangle(Pens.Black, rec)
                    Else
                        graph.FillRectangle(brshCpG, rec)
                        graph.DrawRectangle(Pens.Black, rec)
                    End If
                End If
            Next
        Next
        recBK.Width = pCpG.Width
        recBK.Height = pCpG.Height
        ' The lines are drawn after the fills so the borders stay on top. There are intLen+2
        ' vertical lines and Count+1 horizontal lines, spanning the picture box size.
        For k = 0 To intLen + 1
            ' Vertical line k sits at X = 10k. With two pairs, lines fall at 0, 10, 20 and 30.
            graph.DrawLine(Pens.Black, CSng(intWidth * k), 0.0F, CSng(intWidth * k), CSng(recBK.Height))
        Next
        For k = 0 To colCpG.Count
            ' Horizontal line k sits at Y = 10k, for k from 0 to the entry count inclusive.
            graph.DrawLine(Pens.Black, 0.0F, CSng(intHeight * k), CSng(recBK.Width), CSng(intHeight * k))
        Next
        ' The graphics object and brushes are released, but btm is kept, since the picture box
        ' shows it. The save routines assign btm a new bitmap.
        For Each obj As IDisposable In New IDisposable() {graph, brshCpG, brshM, brshU, brshNN, brshTG, brshCA, brshBK} : obj.Dispose() : Next
        pCpG.Image = btm
        ' sCount is shown when the reference row's label cell is clicked. iCount(2) counts CA and
        ' TG together, so 3 CA and 2 TG report 5 unmethylated.
        sCount = "Out of " & iCount(0).ToString & " CpG dinucleotides there are " & iCount(1).ToString & _
                 " methylated and " & iCount(2).ToString & " unmethylated CpGs. " & iCount(3).ToString & " were untyped and " & _
                  iCount(4).ToString & " were not found."
        ' The title is reset because My_Name sets it to each name while files are processed.
        Text = "CpG"
        ' The Options, Tasks and Edit menus start disabled in the designer and are enabled only
        ' here, once a grid has been drawn.
        miOptions.Enabled = True
        miTask.Enabled = True
        lblInfo.Visible = True
        MenuItem4.Enabled = True
    End Sub
    Private Sub pCpG_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pCpG.MouseLeave
        ' While bStop is set, the label keeps its current text when the cursor leaves.
        If bStop Then Exit Sub
        ' Restores the default prompt that replaces any cell information shown by a click.
        lblInfo.Text = "Place cursor over the CpG dinucleotide and click mouse to see information."
    End Sub
End Class

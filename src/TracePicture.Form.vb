Option Strict On
Option Explicit On 
Imports System.IO
Partial Public Class TracePicture
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TracePicture))
        Me.P1 = New System.Windows.Forms.PictureBox
        Me.P2 = New System.Windows.Forms.PictureBox
        Me.P3 = New System.Windows.Forms.PictureBox
        Me.cboScale = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.lblCutOff = New System.Windows.Forms.Label
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.miFile = New System.Windows.Forms.MenuItem
        Me.miOpen = New System.Windows.Forms.MenuItem
        Me.miSave = New System.Windows.Forms.MenuItem
        Me.miBatchSaveseq = New System.Windows.Forms.MenuItem
        Me.miSaveSCF = New System.Windows.Forms.MenuItem
        Me.miBatchSCF = New System.Windows.Forms.MenuItem
        Me.miPrint = New System.Windows.Forms.MenuItem
        Me.miPrintP = New System.Windows.Forms.MenuItem
        Me.miPageOri = New System.Windows.Forms.MenuItem
        Me.miLandscape = New System.Windows.Forms.MenuItem
        Me.miPortrait = New System.Windows.Forms.MenuItem
        Me.miClose = New System.Windows.Forms.MenuItem
        Me.miView = New System.Windows.Forms.MenuItem
        Me.miRedraw = New System.Windows.Forms.MenuItem
        Me.miMarker = New System.Windows.Forms.MenuItem
        Me.miNone = New System.Windows.Forms.MenuItem
        Me.miScan = New System.Windows.Forms.MenuItem
        Me.miBase = New System.Windows.Forms.MenuItem
        Me.mmPeakHeights = New System.Windows.Forms.MenuItem
        Me.miStats = New System.Windows.Forms.MenuItem
        Me.miVisualStats = New System.Windows.Forms.MenuItem
        Me.miClip = New System.Windows.Forms.MenuItem
        Me.miBaseCalling = New System.Windows.Forms.MenuItem
        Me.miCpGanalysis = New System.Windows.Forms.MenuItem
        Me.miCpGPrimer = New System.Windows.Forms.MenuItem
        Me.miC_to_T = New System.Windows.Forms.MenuItem
        Me.miG_to_A = New System.Windows.Forms.MenuItem
        Me.miCG = New System.Windows.Forms.MenuItem
        Me.miCpGWeb = New System.Windows.Forms.MenuItem
        Me.miCpGText = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.miAlignScore = New System.Windows.Forms.MenuItem
        Me.miABIRaw = New System.Windows.Forms.MenuItem
        Me.mihighmethlyation = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.miAlignOptions = New System.Windows.Forms.MenuItem
        Me.miGapPenalty = New System.Windows.Forms.MenuItem
        Me.miWord = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.txtStop = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtStart = New System.Windows.Forms.TextBox
        Me.PrintPreviewDialog = New System.Windows.Forms.PrintPreviewDialog
        Me.PrintDialog = New System.Windows.Forms.PrintDialog
        Me.ps = New System.Windows.Forms.PageSetupDialog
        Me.btnRedraw = New System.Windows.Forms.Button
        Me.btnReRead = New System.Windows.Forms.Button
        CType(Me.P1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.P2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.P3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'P1
        '
        Me.P1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.P1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.P1.Location = New System.Drawing.Point(8, 8)
        Me.P1.Name = "P1"
        Me.P1.Size = New System.Drawing.Size(746, 96)
        Me.P1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.P1.TabIndex = 1
        Me.P1.TabStop = False
        '
        'P2
        '
        Me.P2.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.P2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.P2.Location = New System.Drawing.Point(8, 112)
        Me.P2.Name = "P2"
        Me.P2.Size = New System.Drawing.Size(746, 96)
        Me.P2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.P2.TabIndex = 2
        Me.P2.TabStop = False
        '
        'P3
        '
        Me.P3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.P3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.P3.Location = New System.Drawing.Point(8, 216)
        Me.P3.Name = "P3"
        Me.P3.Size = New System.Drawing.Size(746, 96)
        Me.P3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.P3.TabIndex = 3
        Me.P3.TabStop = False
        '
        'cboScale
        '
        Me.cboScale.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScale.Items.AddRange(New Object() {"Auto", "10X", "7X", "5X", "3X", "2X", "1X", "1/2X", "1/3X", "1/5X", "1/7X", "1/10X", "1/20x", "1/50x"})
        Me.cboScale.Location = New System.Drawing.Point(688, 344)
        Me.cboScale.Name = "cboScale"
        Me.cboScale.Size = New System.Drawing.Size(64, 21)
        Me.cboScale.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(640, 344)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 24)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Scale"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(528, 344)
        Me.TextBox1.MaxLength = 3
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(32, 20)
        Me.TextBox1.TabIndex = 7
        Me.TextBox1.Text = "20"
        '
        'lblCutOff
        '
        Me.lblCutOff.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCutOff.Location = New System.Drawing.Point(400, 344)
        Me.lblCutOff.Name = "lblCutOff"
        Me.lblCutOff.Size = New System.Drawing.Size(112, 24)
        Me.lblCutOff.TabIndex = 6
        Me.lblCutOff.Text = "Base calling cut off"
        Me.lblCutOff.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miFile, Me.miView, Me.miCpGanalysis, Me.MenuItem1, Me.MenuItem7})
        '
        'miFile
        '
        Me.miFile.Index = 0
        Me.miFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miOpen, Me.miSave, Me.miBatchSaveseq, Me.miSaveSCF, Me.miBatchSCF, Me.miPrint, Me.miPrintP, Me.miPageOri, Me.miClose})
        Me.miFile.Text = "&File"
        '
        'miOpen
        '
        Me.miOpen.Index = 0
        Me.miOpen.Text = "&Open..."
        '
        'miSave
        '
        Me.miSave.Index = 1
        Me.miSave.Text = "&Save Sequence (text)..."
        '
        'miBatchSaveseq
        '
        Me.miBatchSaveseq.Index = 2
        Me.miBatchSaveseq.Text = "&Batch Save sequence (text)..."
        Me.miBatchSaveseq.Visible = False
        '
        'miSaveSCF
        '
        Me.miSaveSCF.Index = 3
        Me.miSaveSCF.Text = "Save as scf file..."
        '
        'miBatchSCF
        '
        Me.miBatchSCF.Index = 4
        Me.miBatchSCF.Text = "Batch Save  as scf..."
        Me.miBatchSCF.Visible = False
        '
        'miPrint
        '
        Me.miPrint.Index = 5
        Me.miPrint.Text = "Print..."
        '
        'miPrintP
        '
        Me.miPrintP.Index = 6
        Me.miPrintP.Text = "&Print preview..."
        '
        'miPageOri
        '
        Me.miPageOri.Index = 7
        Me.miPageOri.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miLandscape, Me.miPortrait})
        Me.miPageOri.Text = "Page orientation"
        '
        'miLandscape
        '
        Me.miLandscape.Index = 0
        Me.miLandscape.Text = "Landscape"
        '
        'miPortrait
        '
        Me.miPortrait.Checked = True
        Me.miPortrait.Index = 1
        Me.miPortrait.Text = "Portrait"
        '
        'miClose
        '
        Me.miClose.Index = 8
        Me.miClose.Text = "Close"
        '
        'miView
        '
        Me.miView.Index = 1
        Me.miView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miRedraw, Me.miMarker, Me.mmPeakHeights, Me.miClip, Me.miBaseCalling})
        Me.miView.Text = "&Options"
        '
        'miRedraw
        '
        Me.miRedraw.Index = 0
        Me.miRedraw.Text = "&Redraw"
        '
        'miMarker
        '
        Me.miMarker.Index = 1
        Me.miMarker.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miNone, Me.miScan, Me.miBase})
        Me.miMarker.Text = "Marker"
        '
        'miNone
        '
        Me.miNone.Index = 0
        Me.miNone.Text = "None"
        '
        'miScan
        '
        Me.miScan.Checked = True
        Me.miScan.Index = 1
        Me.miScan.Text = "Scan number"
        '
        'miBase
        '
        Me.miBase.Index = 2
        Me.miBase.Text = "Base number"
        '
        'mmPeakHeights
        '
        Me.mmPeakHeights.Index = 2
        Me.mmPeakHeights.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miStats, Me.miVisualStats})
        Me.mmPeakHeights.Text = "Peak heights"
        '
        'miStats
        '
        Me.miStats.Index = 0
        Me.miStats.Text = "Text"
        '
        'miVisualStats
        '
        Me.miVisualStats.Index = 1
        Me.miVisualStats.Text = "Visual"
        '
        'miClip
        '
        Me.miClip.Checked = True
        Me.miClip.Index = 3
        Me.miClip.Text = "Clip sequence"
        '
        'miBaseCalling
        '
        Me.miBaseCalling.Index = 4
        Me.miBaseCalling.Text = "Manuelly set base calling cut off"
        Me.miBaseCalling.Visible = False
        '
        'miCpGanalysis
        '
        Me.miCpGanalysis.Index = 2
        Me.miCpGanalysis.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miCpGPrimer, Me.miCG, Me.miCpGWeb, Me.miCpGText, Me.MenuItem2})
        Me.miCpGanalysis.Text = "CpG analysis"
        Me.miCpGanalysis.Visible = False
        '
        'miCpGPrimer
        '
        Me.miCpGPrimer.Index = 0
        Me.miCpGPrimer.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miC_to_T, Me.miG_to_A})
        Me.miCpGPrimer.Text = "CpG primer design"
        '
        'miC_to_T
        '
        Me.miC_to_T.Index = 0
        Me.miC_to_T.Text = "C to T..."
        '
        'miG_to_A
        '
        Me.miG_to_A.Index = 1
        Me.miG_to_A.Text = "G to A..."
        '
        'miCG
        '
        Me.miCG.Index = 1
        Me.miCG.Text = "CpG"
        '
        'miCpGWeb
        '
        Me.miCpGWeb.Index = 2
        Me.miCpGWeb.Text = "CpG view"
        '
        'miCpGText
        '
        Me.miCpGText.Index = 3
        Me.miCpGText.Text = "CpG text alignment"
        Me.miCpGText.Visible = False
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 4
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miAlignScore, Me.miABIRaw, Me.mihighmethlyation})
        Me.MenuItem2.Text = "Options"
        '
        'miAlignScore
        '
        Me.miAlignScore.Index = 0
        Me.miAlignScore.Text = "Minimum alignment score..."
        '
        'miABIRaw
        '
        Me.miABIRaw.Index = 1
        Me.miABIRaw.Text = "Use use unprocessed ABI data"
        '
        'mihighmethlyation
        '
        Me.mihighmethlyation.Checked = True
        Me.mihighmethlyation.Index = 2
        Me.mihighmethlyation.Text = "Highly methlyated CpG"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 3
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miAlignOptions})
        Me.MenuItem1.Text = "Alignments"
        Me.MenuItem1.Visible = False
        '
        'miAlignOptions
        '
        Me.miAlignOptions.Index = 0
        Me.miAlignOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miGapPenalty, Me.miWord})
        Me.miAlignOptions.Text = "Options"
        Me.miAlignOptions.Visible = False
        '
        'miGapPenalty
        '
        Me.miGapPenalty.Index = 0
        Me.miGapPenalty.Text = "Gap penalty"
        Me.miGapPenalty.Visible = False
        '
        'miWord
        '
        Me.miWord.Index = 1
        Me.miWord.Text = "Word size"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 4
        Me.MenuItem7.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem8, Me.MenuItem9})
        Me.MenuItem7.Text = "Help"
        Me.MenuItem7.Visible = False
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 0
        Me.MenuItem8.Text = "There is none"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 1
        Me.MenuItem9.Text = "Written By Dr J.Q.Sample"
        '
        'txtStop
        '
        Me.txtStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStop.Location = New System.Drawing.Point(328, 344)
        Me.txtStop.Name = "txtStop"
        Me.txtStop.Size = New System.Drawing.Size(64, 20)
        Me.txtStop.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.Location = New System.Drawing.Point(256, 344)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 24)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "End Read"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(104, 344)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 24)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Start read"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtStart
        '
        Me.txtStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStart.Location = New System.Drawing.Point(176, 344)
        Me.txtStart.Name = "txtStart"
        Me.txtStart.Size = New System.Drawing.Size(64, 20)
        Me.txtStart.TabIndex = 3
        '
        'PrintPreviewDialog
        '
        Me.PrintPreviewDialog.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog.Enabled = True
        Me.PrintPreviewDialog.Icon = CType(resources.GetObject("PrintPreviewDialog.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog.Name = "PrintPreviewDialog"
        Me.PrintPreviewDialog.Visible = False
        '
        'PrintDialog
        '
        Me.PrintDialog.AllowPrintToFile = False
        Me.PrintDialog.AllowSelection = True
        '
        'btnRedraw
        '
        Me.btnRedraw.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRedraw.Location = New System.Drawing.Point(16, 344)
        Me.btnRedraw.Name = "btnRedraw"
        Me.btnRedraw.Size = New System.Drawing.Size(64, 24)
        Me.btnRedraw.TabIndex = 0
        Me.btnRedraw.Text = "Redraw"
        '
        'btnReRead
        '
        Me.btnReRead.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReRead.Location = New System.Drawing.Point(568, 344)
        Me.btnReRead.Name = "btnReRead"
        Me.btnReRead.Size = New System.Drawing.Size(64, 24)
        Me.btnReRead.TabIndex = 10
        Me.btnReRead.Text = "Reread"
        '
        'TracePicture
        '
        Me.AcceptButton = Me.btnRedraw
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(770, 374)
        Me.Controls.Add(Me.btnReRead)
        Me.Controls.Add(Me.btnRedraw)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtStart)
        Me.Controls.Add(Me.txtStop)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblCutOff)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboScale)
        Me.Controls.Add(Me.P3)
        Me.Controls.Add(Me.P2)
        Me.Controls.Add(Me.P1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "TracePicture"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Trace view"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.P1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.P2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.P3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

    'Class members

#Region "Properties"
    ''' <summary>
    ''' The cut off is kept in Y, and TextBox1 shows it. The setter writes the new value into the
    ''' box, so the next validation of the box starts from the value set here.
    ''' </summary>
    Public Property Cut_Off() As Integer
        Get
            Return Me.Y
        End Get
        Set(ByVal Value As Integer)
            ' Setting the value here skips the range check done in TextBox1_Validating.
            Y = Value
            TextBox1.Text = Y.ToString
        End Set
    End Property

    ''' <summary>
    ''' Only the FormClosing handler reads blnClose_Me; setting it True lets the next close of a
    ''' modeless viewer really close the form.
    ''' </summary>
    Public WriteOnly Property Close_Me() As Boolean
        Set(ByVal value As Boolean)
            blnClose_Me = value
        End Set
    End Property
#End Region

#Region "Form events"
    Private Sub TracePicture_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Unless Close_Me has been set True, closing a modeless viewer only hides the form and cancels
        ' the close, so the same instance can be shown again. A viewer shown with ShowDialog is only
        ' hidden by its close, and must close for the windows it disabled to be enabled again.
        If blnClose_Me = False And Not Me.Modal Then
            Me.Visible = False
            e.Cancel = True
        End If
    End Sub

    Private Sub Picture_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each Load makes a fresh PrintDocument; pb_Print draws its pages, and Preview is given
        ' the same document so it previews what pb_Print draws.
        pd = New System.Drawing.Printing.PrintDocument

        ' The font scaling applied just before Load widens the form that the constructor sized to
        ' the working area, so it is fitted to the working area again.
        Me.Bounds = Screen.GetWorkingArea(Me)
        AddHandler pd.PrintPage, AddressOf pb_Print
        Me.Preview.Document = pd

        ' Setting the index raises SelectedIndexChanged, so Get_X runs and starts in Auto.
        Me.cboScale.SelectedIndex = 0

    End Sub

    Private Sub cboScale_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboScale.SelectedIndexChanged
        ' Each change of the scale list recomputes X at once.
        Get_X()
    End Sub

#End Region

#Region "Functions"
    ''' <summary>
    ''' Maps the cboScale index to the X scale factor, with 0 standing for Auto. Example: index 10
    ''' gives 0.143. If ImageArray has an upper bound below 100, X keeps its previous value.
    ''' </summary>
    Private Sub Get_X()
        ' Sets the X scale for the trace
        If ImageArray.GetUpperBound(1) < 100 Then
            Exit Sub
        End If
        Select Case cboScale.SelectedIndex
            Case 0  ' Auto
                X = 0
            Case 1  ' 10X
                X = 10
            Case 2  ' 7X
                X = 7
            Case 3  ' 5X
                X = 5
            Case 4  ' 3X
                X = 3
            Case 5  ' 2X
                X = 2
            Case 6  ' 1X
                X = 1
            Case 7  ' 1/2X
                ' In Visual Basic, / is floating-point division, so 1 / 2 gives 0.5 rather than 0.
                X = 1 / 2
            Case 8  ' 1/3X
                ' The one-third and one-seventh scales are written as rounded literals, because
                ' their exact fractions have no finite decimal form.
                X = 0.333F
            Case 9  ' 1/5X
                X = 1 / 5
            Case 10 ' 1/7X
                X = 0.143F
            Case 11 ' 1/10X
                X = 1 / 10
            Case 12 ' 1/20X
                X = 1 / 20
            Case 13 ' 1/50X
                X = 1 / 50
        End Select
    End Sub

    Private Sub TextBox1_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBox1.Validating

        Dim d As Single
        Try
            d = X
            ' X of 0 means Auto, so Stats is run first and X is read again; if it is still 0, d
            ' becomes 1 so the bound below never divides by zero.
            If d = 0 Then
                Stats()
            End If
            d = X
            If d = 0 Then
                d = 1
            End If
        Catch ex As Exception
            ' A failure while reading X or running Stats resets the form's own X to 1, not just d,
            ' so the 1X scale stays in effect afterwards.
            X = 1
            d = X
        End Try

        Try
            ' CInt rounds decimal text, so "12.6" is taken as 13. Text that is not a number throws
            ' and reaches the Catch below, which shows the same message.
            Dim intCut As Integer = CInt(TextBox1.Text)
            ' The upper bound is the P1 height divided by the scale: a 96-pixel box at 2X allows 0
            ' to 48, and at 1/2X allows 0 to 192. Only a value in range becomes the cut off.
            If intCut > CInt(Me.P1.Height / d) Or intCut < 0 Then
                e.Cancel = True
                MsgBox("Cut off number most be between 0 and " & CInt((Me.P1.Height / d)).ToString, MsgBoxStyle.Information, "")
            Else
                Y = intCut
                ' Reread is enabled only after a cut off inside the allowed range has been
                ' accepted.
                Me.btnReRead.Enabled = True
            End If
        Catch ex As Exception
            MsgBox("Cut off number most be between 0 and " & CInt((Me.P1.Height / d)).ToString, MsgBoxStyle.Information, "")
            e.Cancel = True
        End Try
    End Sub

    ' Open a File


    Private Sub miOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miOpen.Click

        Dim F1 As String
        ' F1 is declared just above and is still empty here, so the open dialog is shown on every
        ' click.
        If F1 = "" Then
            ' The filter's first entry gathers all five extensions. The ab1 extension is listed
            ' twice, once for processed and once for raw ABI data.
            F1 = FileAccessClass.FileString(FileAccessClass.FileJob.Open, "Open data file.", "All sequence files. (*.ab1;*.abd;*.esd;*.rsd;*.scf)|*.rsd;*.ab1;*.scf;*.abd;*.esd|" & _
                "Staden file (*.scf)|*.scf|Processed ABI file data (*.ab1)|*.ab1|" & _
                "Raw ABI file data (*.ab1)|*.ab1|" & _
                "Processed megabase file (*.abd;*.esd)|*.abd;*.esd|" & _
                "Raw MegaBace file. (*.rsd)|*.rsd")
        End If
        Me.OpenFile(F1)

    End Sub
#End Region

End Class

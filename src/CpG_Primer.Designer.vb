Partial Public Class CpG_Primer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents gbP1 As System.Windows.Forms.GroupBox
    Friend WithEvents pDraw As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents hs As System.Windows.Forms.HScrollBar
    Friend WithEvents txtLength As System.Windows.Forms.TextBox
    Friend WithEvents chRev As System.Windows.Forms.CheckBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnChange As System.Windows.Forms.Button
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents pSeq As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pNum As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CpG_Primer))
        Me.gbP1 = New System.Windows.Forms.GroupBox
        Me.pDraw = New System.Windows.Forms.PictureBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.pSeq = New System.Windows.Forms.PictureBox
        Me.hs = New System.Windows.Forms.HScrollBar
        Me.txtLength = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnChange = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.lblName = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.chRev = New System.Windows.Forms.CheckBox
        Me.btnTest = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.pNum = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.gbP1.SuspendLayout()
        CType(Me.pDraw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pSeq, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.pNum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbP1
        '
        Me.gbP1.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.gbP1.Controls.Add(Me.pDraw)
        Me.gbP1.Location = New System.Drawing.Point(0, 0)
        Me.gbP1.Name = "gbP1"
        Me.gbP1.Size = New System.Drawing.Size(808, 200)
        Me.gbP1.TabIndex = 0
        Me.gbP1.TabStop = False
        Me.gbP1.Text = "Tm Curve."
        '
        'pDraw
        '
        Me.pDraw.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pDraw.Location = New System.Drawing.Point(3, 16)
        Me.pDraw.Name = "pDraw"
        Me.pDraw.Size = New System.Drawing.Size(802, 181)
        Me.pDraw.TabIndex = 0
        Me.pDraw.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.GroupBox1.Controls.Add(Me.pSeq)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 232)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(808, 40)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Sequence."
        '
        'pSeq
        '
        Me.pSeq.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pSeq.Location = New System.Drawing.Point(3, 16)
        Me.pSeq.Name = "pSeq"
        Me.pSeq.Size = New System.Drawing.Size(802, 21)
        Me.pSeq.TabIndex = 0
        Me.pSeq.TabStop = False
        '
        'hs
        '
        Me.hs.Anchor = (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.hs.Enabled = False
        Me.hs.LargeChange = 5
        Me.hs.Location = New System.Drawing.Point(0, 272)
        Me.hs.Minimum = 1
        Me.hs.Name = "hs"
        Me.hs.Size = New System.Drawing.Size(808, 16)
        Me.hs.TabIndex = 3
        Me.hs.Value = 1
        '
        'txtLength
        '
        Me.txtLength.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.txtLength.Location = New System.Drawing.Point(306, 296)
        Me.txtLength.MaxLength = 2
        Me.txtLength.Name = "txtLength"
        Me.txtLength.Size = New System.Drawing.Size(40, 20)
        Me.txtLength.TabIndex = 4
        Me.txtLength.Text = "20"
        '
        'Label2
        '
        Me.Label2.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.Label2.Location = New System.Drawing.Point(212, 296)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 24)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Primer length."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnChange
        '
        Me.btnChange.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnChange.Enabled = False
        Me.btnChange.Location = New System.Drawing.Point(352, 296)
        Me.btnChange.Name = "btnChange"
        Me.btnChange.Size = New System.Drawing.Size(64, 24)
        Me.btnChange.TabIndex = 6
        Me.btnChange.Text = "Change"
        '
        'btnSave
        '
        Me.btnSave.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnSave.Enabled = False
        Me.btnSave.Location = New System.Drawing.Point(736, 296)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(64, 24)
        Me.btnSave.TabIndex = 9
        Me.btnSave.Text = "Save"
        '
        'lblName
        '
        Me.lblName.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.lblName.Location = New System.Drawing.Point(416, 296)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(80, 24)
        Me.lblName.TabIndex = 8
        Me.lblName.Text = "Primer name."
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtName
        '
        Me.txtName.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.txtName.Location = New System.Drawing.Point(498, 300)
        Me.txtName.MaxLength = 100
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(120, 20)
        Me.txtName.TabIndex = 7
        Me.txtName.Text = "Name?"
        '
        'chRev
        '
        Me.chRev.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.chRev.Enabled = False
        Me.chRev.Location = New System.Drawing.Point(624, 297)
        Me.chRev.Name = "chRev"
        Me.chRev.Size = New System.Drawing.Size(106, 24)
        Me.chRev.TabIndex = 11
        Me.chRev.Text = "Reverse strand."
        '
        'btnTest
        '
        Me.btnTest.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnTest.Enabled = False
        Me.btnTest.Location = New System.Drawing.Point(150, 296)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(56, 24)
        Me.btnTest.TabIndex = 12
        Me.btnTest.Text = "Test."
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.GroupBox2.Controls.Add(Me.pNum)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 192)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(808, 40)
        Me.GroupBox2.TabIndex = 13
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Position"
        '
        'pNum
        '
        Me.pNum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pNum.Location = New System.Drawing.Point(3, 16)
        Me.pNum.Name = "pNum"
        Me.pNum.Size = New System.Drawing.Size(802, 21)
        Me.pNum.TabIndex = 0
        Me.pNum.TabStop = False
        '
        'Label1
        '
        Me.Label1.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(20, 299)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 21)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Test for aberrant priming"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CpG_Primer
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(808, 326)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.chRev)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.btnChange)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtLength)
        Me.Controls.Add(Me.hs)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbP1)
        Me.Controls.Add(Me.btnTest)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximumSize = New System.Drawing.Size(10000, 360)
        Me.MinimumSize = New System.Drawing.Size(740, 360)
        Me.Name = "CpG_Primer"
        Me.Text = "Bisulphite primer design"
        Me.gbP1.ResumeLayout(False)
        CType(Me.pDraw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.pSeq, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.pNum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Answer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Answer))
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.txtAnswer = New System.Windows.Forms.RichTextBox
        Me.cmiEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiCpG = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiTpG = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiCpA = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiOther = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiNotAligned = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiOriginal = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiCancel = New System.Windows.Forms.ToolStripMenuItem
        Me.cmiEdit.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(414, 246)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(72, 24)
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "Save."
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(492, 246)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(72, 24)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Exit."
        '
        'txtAnswer
        '
        Me.txtAnswer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAnswer.DetectUrls = False
        Me.txtAnswer.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnswer.Location = New System.Drawing.Point(0, 0)
        Me.txtAnswer.Name = "txtAnswer"
        Me.txtAnswer.Size = New System.Drawing.Size(576, 240)
        Me.txtAnswer.TabIndex = 0
        Me.txtAnswer.Text = ""
        Me.txtAnswer.WordWrap = False
        '
        'cmiEdit
        '
        Me.cmiEdit.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmiEdit.AllowMerge = False
        Me.cmiEdit.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.cmiEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiCpG, Me.cmiTpG, Me.cmiCpA, Me.cmiOther, Me.cmiNotAligned, Me.cmiOriginal, Me.cmiCancel})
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
        'cmiNotAligned
        '
        Me.cmiNotAligned.Name = "cmiNotAligned"
        Me.cmiNotAligned.Size = New System.Drawing.Size(114, 22)
        Me.cmiNotAligned.Text = "Not aligned"
        '
        'cmiOriginal
        '
        Me.cmiOriginal.Name = "cmiOriginal"
        Me.cmiOriginal.Size = New System.Drawing.Size(114, 22)
        Me.cmiOriginal.Text = "Undo"
        '
        'cmiCancel
        '
        Me.cmiCancel.Name = "cmiCancel"
        Me.cmiCancel.Size = New System.Drawing.Size(114, 22)
        Me.cmiCancel.Text = "Cancel"
        '
        'Answer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(576, 278)
        Me.Controls.Add(Me.txtAnswer)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSave)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(272, 136)
        Me.Name = "Answer"
        Me.Text = "Homology hotspots."
        Me.cmiEdit.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmiEdit As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiCpG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiTpG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiCpA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiOther As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiNotAligned As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiOriginal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtAnswer As System.Windows.Forms.RichTextBox

End Class

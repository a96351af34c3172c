<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SNPImage
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents picSnp As System.Windows.Forms.PictureBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents cmiEdit As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiCpG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiTpG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiCpA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiOther As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiOriginal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiNotAligned As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sfRawData As System.Windows.Forms.SaveFileDialog
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'All modification should be done inside the Windows Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SNPImage))
        Me.picSnp = New System.Windows.Forms.PictureBox()
        Me.sfRawData = New System.Windows.Forms.SaveFileDialog()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.cmiEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiCpG = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiTpG = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiCpA = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiOther = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiNotAligned = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiOriginal = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiCancel = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.picSnp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmiEdit.SuspendLayout()
        Me.SuspendLayout()
        '
        'picSnp
        '
        Me.picSnp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picSnp.Location = New System.Drawing.Point(0, 0)
        Me.picSnp.Name = "picSnp"
        Me.picSnp.Size = New System.Drawing.Size(419, 219)
        Me.picSnp.TabIndex = 0
        Me.picSnp.TabStop = False
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSave.Location = New System.Drawing.Point(245, 229)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(78, 25)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Save image"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(6, 229)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(233, 28)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "The lower sequence is the reference sequence."
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(329, 229)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(78, 25)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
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
        'SNPImage
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(419, 266)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.picSnp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SNPImage"
        Me.Text = "SNP image."
        CType(Me.picSnp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmiEdit.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

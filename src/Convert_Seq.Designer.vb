<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Convert_Seq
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnSelect = New System.Windows.Forms.Button
        Me.lblRef = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.rboG_To_A_and_CG = New System.Windows.Forms.RadioButton
        Me.rboC_To_T_and_CG = New System.Windows.Forms.RadioButton
        Me.rboG_To_A_but_Not_CG = New System.Windows.Forms.RadioButton
        Me.rboC_To_T_but_No_CG = New System.Windows.Forms.RadioButton
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(149, 271)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 8
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Enabled = False
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 9
        Me.OK_Button.Text = "Create"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 10
        Me.Cancel_Button.Text = "Close"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnSelect)
        Me.GroupBox1.Controls.Add(Me.lblRef)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.rboG_To_A_and_CG)
        Me.GroupBox1.Controls.Add(Me.rboC_To_T_and_CG)
        Me.GroupBox1.Controls.Add(Me.rboG_To_A_but_Not_CG)
        Me.GroupBox1.Controls.Add(Me.rboC_To_T_but_No_CG)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(283, 252)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Bisulphite treated sequences"
        '
        'btnSelect
        '
        Me.btnSelect.Location = New System.Drawing.Point(204, 116)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(67, 23)
        Me.btnSelect.TabIndex = 3
        Me.btnSelect.Text = "Select"
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'lblRef
        '
        Me.lblRef.Location = New System.Drawing.Point(14, 91)
        Me.lblRef.Name = "lblRef"
        Me.lblRef.Size = New System.Drawing.Size(184, 62)
        Me.lblRef.TabIndex = 2
        Me.lblRef.Text = "Select a text file containing the CpG island sequence as it is found in the geno" & _
            "me."
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(14, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(248, 61)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Do not use these sequences as a reference sequence with this programme!"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'rboG_To_A_and_CG
        '
        Me.rboG_To_A_and_CG.AutoSize = True
        Me.rboG_To_A_and_CG.Location = New System.Drawing.Point(17, 225)
        Me.rboG_To_A_and_CG.Name = "rboG_To_A_and_CG"
        Me.rboG_To_A_and_CG.Size = New System.Drawing.Size(135, 17)
        Me.rboG_To_A_and_CG.TabIndex = 7
        Me.rboG_To_A_and_CG.TabStop = True
        Me.rboG_To_A_and_CG.Text = "Unmethylated dG to dA"
        Me.rboG_To_A_and_CG.UseVisualStyleBackColor = True
        '
        'rboC_To_T_and_CG
        '
        Me.rboC_To_T_and_CG.AutoSize = True
        Me.rboC_To_T_and_CG.Location = New System.Drawing.Point(17, 202)
        Me.rboC_To_T_and_CG.Name = "rboC_To_T_and_CG"
        Me.rboC_To_T_and_CG.Size = New System.Drawing.Size(134, 17)
        Me.rboC_To_T_and_CG.TabIndex = 6
        Me.rboC_To_T_and_CG.TabStop = True
        Me.rboC_To_T_and_CG.Text = "Unmethylated dC to dT"
        Me.rboC_To_T_and_CG.UseVisualStyleBackColor = True
        '
        'rboG_To_A_but_Not_CG
        '
        Me.rboG_To_A_but_Not_CG.AutoSize = True
        Me.rboG_To_A_but_Not_CG.Location = New System.Drawing.Point(17, 179)
        Me.rboG_To_A_but_Not_CG.Name = "rboG_To_A_but_Not_CG"
        Me.rboG_To_A_but_Not_CG.Size = New System.Drawing.Size(122, 17)
        Me.rboG_To_A_but_Not_CG.TabIndex = 5
        Me.rboG_To_A_but_Not_CG.TabStop = True
        Me.rboG_To_A_but_Not_CG.Text = "Methylated dG to dA"
        Me.rboG_To_A_but_Not_CG.UseVisualStyleBackColor = True
        '
        'rboC_To_T_but_No_CG
        '
        Me.rboC_To_T_but_No_CG.AutoSize = True
        Me.rboC_To_T_but_No_CG.Location = New System.Drawing.Point(17, 156)
        Me.rboC_To_T_but_No_CG.Name = "rboC_To_T_but_No_CG"
        Me.rboC_To_T_but_No_CG.Size = New System.Drawing.Size(121, 17)
        Me.rboC_To_T_but_No_CG.TabIndex = 4
        Me.rboC_To_T_but_No_CG.TabStop = True
        Me.rboC_To_T_but_No_CG.Text = "Methylated dC to dT"
        Me.rboC_To_T_but_No_CG.UseVisualStyleBackColor = True
        '
        'Convert_Seq
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(301, 303)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Convert_Seq"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Sequence modification"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rboG_To_A_and_CG As System.Windows.Forms.RadioButton
    Friend WithEvents rboC_To_T_and_CG As System.Windows.Forms.RadioButton
    Friend WithEvents rboG_To_A_but_Not_CG As System.Windows.Forms.RadioButton
    Friend WithEvents rboC_To_T_but_No_CG As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents lblRef As System.Windows.Forms.Label
End Class

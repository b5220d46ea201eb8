<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBS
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBS))
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblColor = New System.Windows.Forms.Label
        Me.lstLink = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdLink = New System.Windows.Forms.Button
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.CmdAssessee = New System.Windows.Forms.Button
        Me.cmdXML = New System.Windows.Forms.Button
        Me.CmdSave = New System.Windows.Forms.Button
        Me.CmdCancel = New System.Windows.Forms.Button
        Me.GridiTax = New System.Windows.Forms.DataGridView
        Me.Grid = New System.Windows.Forms.DataGridView
        Me.PLink = New System.Windows.Forms.Panel
        Me.lbliTax = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.cmdDel = New System.Windows.Forms.Button
        Me.cmdBack = New System.Windows.Forms.Button
        Me.GridLink = New System.Windows.Forms.DataGridView
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.GridiTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PLink.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.GridLink, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.lblColor)
        Me.Panel2.Controls.Add(Me.lstLink)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.cmdLink)
        Me.Panel2.Controls.Add(Me.Panel5)
        Me.Panel2.Controls.Add(Me.GridiTax)
        Me.Panel2.Controls.Add(Me.Grid)
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(561, 423)
        Me.Panel2.TabIndex = 25
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(27, 363)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 13)
        Me.Label4.TabIndex = 84
        Me.Label4.Text = "Already Linked"
        '
        'lblColor
        '
        Me.lblColor.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblColor.Location = New System.Drawing.Point(8, 362)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(16, 13)
        Me.lblColor.TabIndex = 83
        '
        'lstLink
        '
        Me.lstLink.FormattingEnabled = True
        Me.lstLink.Location = New System.Drawing.Point(194, 12)
        Me.lstLink.Name = "lstLink"
        Me.lstLink.Size = New System.Drawing.Size(114, 17)
        Me.lstLink.TabIndex = 82
        Me.lstLink.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(303, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 13)
        Me.Label2.TabIndex = 81
        Me.Label2.Text = "iTax Balance Sheet"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(149, 13)
        Me.Label1.TabIndex = 80
        Me.Label1.Text = "Audit Manager Balance Sheet"
        '
        'cmdLink
        '
        Me.cmdLink.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLink.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.cmdLink.FlatAppearance.BorderSize = 2
        Me.cmdLink.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.cmdLink.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdLink.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLink.ForeColor = System.Drawing.Color.Black
        Me.cmdLink.Location = New System.Drawing.Point(261, 164)
        Me.cmdLink.Name = "cmdLink"
        Me.cmdLink.Size = New System.Drawing.Size(40, 25)
        Me.cmdLink.TabIndex = 79
        Me.cmdLink.Text = "<=>"
        Me.cmdLink.UseVisualStyleBackColor = False
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.CmdAssessee)
        Me.Panel5.Controls.Add(Me.cmdXML)
        Me.Panel5.Controls.Add(Me.CmdSave)
        Me.Panel5.Controls.Add(Me.CmdCancel)
        Me.Panel5.Location = New System.Drawing.Point(-1, 380)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(570, 39)
        Me.Panel5.TabIndex = 78
        '
        'CmdAssessee
        '
        Me.CmdAssessee.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.CmdAssessee.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.CmdAssessee.FlatAppearance.BorderSize = 2
        Me.CmdAssessee.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.CmdAssessee.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdAssessee.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdAssessee.ForeColor = System.Drawing.Color.Black
        Me.CmdAssessee.Location = New System.Drawing.Point(70, 7)
        Me.CmdAssessee.Name = "CmdAssessee"
        Me.CmdAssessee.Size = New System.Drawing.Size(100, 25)
        Me.CmdAssessee.TabIndex = 5
        Me.CmdAssessee.Text = "Link Assessee"
        Me.CmdAssessee.UseVisualStyleBackColor = False
        '
        'cmdXML
        '
        Me.cmdXML.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.cmdXML.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.cmdXML.FlatAppearance.BorderSize = 2
        Me.cmdXML.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.cmdXML.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdXML.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdXML.ForeColor = System.Drawing.Color.Black
        Me.cmdXML.Location = New System.Drawing.Point(8, 7)
        Me.cmdXML.Name = "cmdXML"
        Me.cmdXML.Size = New System.Drawing.Size(64, 25)
        Me.cmdXML.TabIndex = 4
        Me.cmdXML.Text = "Import"
        Me.cmdXML.UseVisualStyleBackColor = False
        '
        'CmdSave
        '
        Me.CmdSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.CmdSave.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.CmdSave.FlatAppearance.BorderSize = 2
        Me.CmdSave.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.CmdSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSave.ForeColor = System.Drawing.Color.Black
        Me.CmdSave.Location = New System.Drawing.Point(431, 7)
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(61, 25)
        Me.CmdSave.TabIndex = 2
        Me.CmdSave.Text = "Save"
        Me.CmdSave.UseVisualStyleBackColor = False
        '
        'CmdCancel
        '
        Me.CmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.CmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.CmdCancel.FlatAppearance.BorderSize = 2
        Me.CmdCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.Color.Black
        Me.CmdCancel.Location = New System.Drawing.Point(490, 7)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(61, 25)
        Me.CmdCancel.TabIndex = 3
        Me.CmdCancel.Text = "Back"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'GridiTax
        '
        Me.GridiTax.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridiTax.Location = New System.Drawing.Point(306, 33)
        Me.GridiTax.Name = "GridiTax"
        Me.GridiTax.Size = New System.Drawing.Size(245, 320)
        Me.GridiTax.TabIndex = 77
        '
        'Grid
        '
        Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid.Location = New System.Drawing.Point(8, 33)
        Me.Grid.Name = "Grid"
        Me.Grid.Size = New System.Drawing.Size(247, 320)
        Me.Grid.TabIndex = 76
        '
        'PLink
        '
        Me.PLink.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PLink.Controls.Add(Me.lbliTax)
        Me.PLink.Controls.Add(Me.Label3)
        Me.PLink.Controls.Add(Me.Panel3)
        Me.PLink.Controls.Add(Me.GridLink)
        Me.PLink.Location = New System.Drawing.Point(568, 48)
        Me.PLink.Name = "PLink"
        Me.PLink.Size = New System.Drawing.Size(284, 260)
        Me.PLink.TabIndex = 26
        Me.PLink.Visible = False
        '
        'lbliTax
        '
        Me.lbliTax.AutoSize = True
        Me.lbliTax.ForeColor = System.Drawing.Color.Blue
        Me.lbliTax.Location = New System.Drawing.Point(41, 10)
        Me.lbliTax.Name = "lbliTax"
        Me.lbliTax.Size = New System.Drawing.Size(30, 13)
        Me.lbliTax.TabIndex = 82
        Me.lbliTax.Text = "iTax-"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 10)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(30, 13)
        Me.Label3.TabIndex = 81
        Me.Label3.Text = "iTax-"
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.cmdDel)
        Me.Panel3.Controls.Add(Me.cmdBack)
        Me.Panel3.Location = New System.Drawing.Point(-1, 220)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(285, 39)
        Me.Panel3.TabIndex = 78
        '
        'cmdDel
        '
        Me.cmdDel.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.cmdDel.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.cmdDel.FlatAppearance.BorderSize = 2
        Me.cmdDel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.cmdDel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdDel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDel.ForeColor = System.Drawing.Color.Black
        Me.cmdDel.Location = New System.Drawing.Point(8, 6)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(61, 25)
        Me.cmdDel.TabIndex = 4
        Me.cmdDel.Text = "Delete"
        Me.cmdDel.UseVisualStyleBackColor = False
        '
        'cmdBack
        '
        Me.cmdBack.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.cmdBack.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.cmdBack.FlatAppearance.BorderSize = 2
        Me.cmdBack.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.cmdBack.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdBack.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBack.ForeColor = System.Drawing.Color.Black
        Me.cmdBack.Location = New System.Drawing.Point(213, 6)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(61, 25)
        Me.cmdBack.TabIndex = 3
        Me.cmdBack.Text = "Back"
        Me.cmdBack.UseVisualStyleBackColor = False
        '
        'GridLink
        '
        Me.GridLink.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridLink.Location = New System.Drawing.Point(8, 30)
        Me.GridLink.Name = "GridLink"
        Me.GridLink.Size = New System.Drawing.Size(266, 179)
        Me.GridLink.TabIndex = 76
        '
        'frmBS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(560, 418)
        Me.ControlBox = False
        Me.Controls.Add(Me.PLink)
        Me.Controls.Add(Me.Panel2)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmBS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = """"""
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        CType(Me.GridiTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PLink.ResumeLayout(False)
        Me.PLink.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        CType(Me.GridLink, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Grid As System.Windows.Forms.DataGridView
    Friend WithEvents GridiTax As System.Windows.Forms.DataGridView
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents CmdSave As System.Windows.Forms.Button
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdLink As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstLink As System.Windows.Forms.ListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents PLink As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents GridLink As System.Windows.Forms.DataGridView
    Friend WithEvents lbliTax As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents cmdXML As System.Windows.Forms.Button
    Friend WithEvents CmdAssessee As System.Windows.Forms.Button
End Class

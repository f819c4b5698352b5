<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormData
  Inherits System.Windows.Forms.Form

  'Form remplace la méthode Dispose pour nettoyer la liste des composants.
  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Requise par le Concepteur Windows Form
  Private components As System.ComponentModel.IContainer

  'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
  'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
  'Ne la modifiez pas à l'aide de l'éditeur de code.
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.ButtDataCancel = New System.Windows.Forms.Button()
    Me.ButtDataOK = New System.Windows.Forms.Button()
    Me.TextBox1 = New System.Windows.Forms.TextBox()
    Me.DataGridView2 = New System.Windows.Forms.DataGridView()
    Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.ButtMin = New System.Windows.Forms.Button()
    Me.ButtPlus = New System.Windows.Forms.Button()
    Me.CheckBoxCB = New System.Windows.Forms.CheckBox()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.Panel2 = New System.Windows.Forms.Panel()
    CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'ButtDataCancel
    '
    Me.ButtDataCancel.BackColor = System.Drawing.Color.White
    Me.ButtDataCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.ButtDataCancel.Location = New System.Drawing.Point(205, 280)
    Me.ButtDataCancel.Name = "ButtDataCancel"
    Me.ButtDataCancel.Size = New System.Drawing.Size(75, 25)
    Me.ButtDataCancel.TabIndex = 1
    Me.ButtDataCancel.Text = "Cancel"
    Me.ButtDataCancel.UseVisualStyleBackColor = False
    '
    'ButtDataOK
    '
    Me.ButtDataOK.BackColor = System.Drawing.Color.White
    Me.ButtDataOK.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.ButtDataOK.Location = New System.Drawing.Point(124, 280)
    Me.ButtDataOK.Name = "ButtDataOK"
    Me.ButtDataOK.Size = New System.Drawing.Size(75, 25)
    Me.ButtDataOK.TabIndex = 2
    Me.ButtDataOK.Text = "OK"
    Me.ButtDataOK.UseVisualStyleBackColor = False
    '
    'TextBox1
    '
    Me.TextBox1.Location = New System.Drawing.Point(8, 36)
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.Size = New System.Drawing.Size(214, 22)
    Me.TextBox1.TabIndex = 3
    '
    'DataGridView2
    '
    Me.DataGridView2.AllowUserToAddRows = False
    Me.DataGridView2.AllowUserToDeleteRows = False
    Me.DataGridView2.AllowUserToResizeColumns = False
    Me.DataGridView2.AllowUserToResizeRows = False
    Me.DataGridView2.BackgroundColor = System.Drawing.Color.White
    Me.DataGridView2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.DataGridView2.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
    Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.DataGridView2.ColumnHeadersVisible = False
    Me.DataGridView2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1})
    Me.DataGridView2.Location = New System.Drawing.Point(8, 61)
    Me.DataGridView2.MultiSelect = False
    Me.DataGridView2.Name = "DataGridView2"
    Me.DataGridView2.RowHeadersVisible = False
    Me.DataGridView2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
    Me.DataGridView2.Size = New System.Drawing.Size(272, 211)
    Me.DataGridView2.TabIndex = 4
    '
    'Column1
    '
    Me.Column1.HeaderText = "Column1"
    Me.Column1.Name = "Column1"
    Me.Column1.ReadOnly = True
    Me.Column1.Width = 248
    '
    'ButtMin
    '
    Me.ButtMin.BackColor = System.Drawing.SystemColors.Control
    Me.ButtMin.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ButtMin.Location = New System.Drawing.Point(254, 34)
    Me.ButtMin.Name = "ButtMin"
    Me.ButtMin.Size = New System.Drawing.Size(24, 25)
    Me.ButtMin.TabIndex = 5
    Me.ButtMin.Text = "-"
    Me.ButtMin.UseVisualStyleBackColor = False
    '
    'ButtPlus
    '
    Me.ButtPlus.BackColor = System.Drawing.SystemColors.Control
    Me.ButtPlus.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ButtPlus.Location = New System.Drawing.Point(226, 34)
    Me.ButtPlus.Name = "ButtPlus"
    Me.ButtPlus.Size = New System.Drawing.Size(24, 25)
    Me.ButtPlus.TabIndex = 6
    Me.ButtPlus.Text = "+"
    Me.ButtPlus.UseVisualStyleBackColor = False
    '
    'CheckBoxCB
    '
    Me.CheckBoxCB.AutoSize = True
    Me.CheckBoxCB.Location = New System.Drawing.Point(10, 5)
    Me.CheckBoxCB.Name = "CheckBoxCB"
    Me.CheckBoxCB.Size = New System.Drawing.Size(35, 17)
    Me.CheckBoxCB.TabIndex = 7
    Me.CheckBoxCB.Text = "..."
    Me.CheckBoxCB.UseVisualStyleBackColor = True
    '
    'Panel1
    '
    Me.Panel1.BackColor = System.Drawing.SystemColors.ButtonShadow
    Me.Panel1.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Panel1.Location = New System.Drawing.Point(8, 27)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(270, 1)
    Me.Panel1.TabIndex = 8
    '
    'Panel2
    '
    Me.Panel2.BackColor = System.Drawing.SystemColors.ButtonHighlight
    Me.Panel2.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Panel2.Location = New System.Drawing.Point(8, 28)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Size = New System.Drawing.Size(270, 1)
    Me.Panel2.TabIndex = 9
    '
    'FormData
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.ClientSize = New System.Drawing.Size(284, 311)
    Me.Controls.Add(Me.Panel2)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.CheckBoxCB)
    Me.Controls.Add(Me.ButtPlus)
    Me.Controls.Add(Me.ButtMin)
    Me.Controls.Add(Me.DataGridView2)
    Me.Controls.Add(Me.TextBox1)
    Me.Controls.Add(Me.ButtDataOK)
    Me.Controls.Add(Me.ButtDataCancel)
    Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
    Me.Name = "FormData"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents ButtDataCancel As System.Windows.Forms.Button
  Friend WithEvents ButtDataOK As System.Windows.Forms.Button
  Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
  Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
  Friend WithEvents ButtMin As System.Windows.Forms.Button
  Friend WithEvents ButtPlus As System.Windows.Forms.Button
  Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents CheckBoxCB As CheckBox
  Friend WithEvents Panel1 As Panel
  Friend WithEvents Panel2 As Panel
End Class

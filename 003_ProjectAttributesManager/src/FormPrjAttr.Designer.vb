<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormPrjAttr
    Inherits System.Windows.Forms.Form

    'Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.LabelPAM = New System.Windows.Forms.Label()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxUserDRAMELOR = New System.Windows.Forms.CheckBox()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.PanelLine = New System.Windows.Forms.Panel()
        Me.PanelData = New System.Windows.Forms.Panel()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.LabelVersCopy = New System.Windows.Forms.Label()
        Me.LabelPrjName = New System.Windows.Forms.Label()
        Me.LabelPrjNum = New System.Windows.Forms.Label()
        Me.PanelBar = New System.Windows.Forms.Panel()
        Me.RadioButtonA1 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonA2 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonA3 = New System.Windows.Forms.RadioButton()
        Me.PictureBoxDRAMELOR = New System.Windows.Forms.PictureBox()
        Me.PictureBoxPAM = New System.Windows.Forms.PictureBox()
        Me.Column0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColAllpAttr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColUsed = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColCustName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColNum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColEdit = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.PanelBottom.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxDRAMELOR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxPAM, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.BackColor = System.Drawing.Color.White
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(807, 13)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = False
        '
        'ButtonOK
        '
        Me.ButtonOK.BackColor = System.Drawing.Color.White
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(726, 13)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 3
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = False
        '
        'LabelPAM
        '
        Me.LabelPAM.BackColor = System.Drawing.Color.White
        Me.LabelPAM.Font = New System.Drawing.Font("Segoe UI Light", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPAM.ForeColor = System.Drawing.Color.FromArgb(CType(CType(65, Byte), Integer), CType(CType(101, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.LabelPAM.Location = New System.Drawing.Point(13, 9)
        Me.LabelPAM.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelPAM.Name = "LabelPAM"
        Me.LabelPAM.Size = New System.Drawing.Size(480, 24)
        Me.LabelPAM.TabIndex = 30
        Me.LabelPAM.Text = "."
        Me.LabelPAM.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.Gainsboro
        Me.PanelBottom.Controls.Add(Me.CheckBox3)
        Me.PanelBottom.Controls.Add(Me.CheckBoxUserDRAMELOR)
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.CheckBox2)
        Me.PanelBottom.Controls.Add(Me.CheckBox1)
        Me.PanelBottom.Controls.Add(Me.PanelLine)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PanelBottom.Location = New System.Drawing.Point(0, 669)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(894, 47)
        Me.PanelBottom.TabIndex = 35
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(112, 26)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(29, 17)
        Me.CheckBox3.TabIndex = 38
        Me.CheckBox3.Text = "."
        Me.CheckBox3.UseVisualStyleBackColor = True
        Me.CheckBox3.Visible = False
        '
        'CheckBoxUserDRAMELOR
        '
        Me.CheckBoxUserDRAMELOR.AutoSize = True
        Me.CheckBoxUserDRAMELOR.Location = New System.Drawing.Point(112, 7)
        Me.CheckBoxUserDRAMELOR.Name = "CheckBoxUserDRAMELOR"
        Me.CheckBoxUserDRAMELOR.Size = New System.Drawing.Size(29, 17)
        Me.CheckBoxUserDRAMELOR.TabIndex = 38
        Me.CheckBoxUserDRAMELOR.Text = "."
        Me.CheckBoxUserDRAMELOR.UseVisualStyleBackColor = True
        '
        'ButtonHelp
        '
        Me.ButtonHelp.BackColor = System.Drawing.Color.White
        Me.ButtonHelp.Location = New System.Drawing.Point(11, 13)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(75, 23)
        Me.ButtonHelp.TabIndex = 37
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = False
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(465, 26)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(29, 17)
        Me.CheckBox2.TabIndex = 6
        Me.CheckBox2.Text = "."
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(465, 7)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(29, 17)
        Me.CheckBox1.TabIndex = 5
        Me.CheckBox1.Text = "."
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'PanelLine
        '
        Me.PanelLine.BackColor = System.Drawing.Color.DarkGray
        Me.PanelLine.Location = New System.Drawing.Point(0, 0)
        Me.PanelLine.Name = "PanelLine"
        Me.PanelLine.Size = New System.Drawing.Size(894, 2)
        Me.PanelLine.TabIndex = 4
        '
        'PanelData
        '
        Me.PanelData.AutoScroll = True
        Me.PanelData.Location = New System.Drawing.Point(0, 88)
        Me.PanelData.Name = "PanelData"
        Me.PanelData.Size = New System.Drawing.Size(894, 582)
        Me.PanelData.TabIndex = 36
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeColumns = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.CausesValidation = False
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.DataGridView1.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.DataGridView1.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeight = 21
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column0, Me.ColAllpAttr, Me.ColUsed, Me.ColCustName, Me.ColValue, Me.ColNum, Me.ColEdit})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(0, 68)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.Size = New System.Drawing.Size(894, 20)
        Me.DataGridView1.TabIndex = 6
        '
        'LabelVersCopy
        '
        Me.LabelVersCopy.BackColor = System.Drawing.Color.Transparent
        Me.LabelVersCopy.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVersCopy.ForeColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.LabelVersCopy.Location = New System.Drawing.Point(771, 30)
        Me.LabelVersCopy.Name = "LabelVersCopy"
        Me.LabelVersCopy.Size = New System.Drawing.Size(117, 26)
        Me.LabelVersCopy.TabIndex = 2
        Me.LabelVersCopy.Text = "."
        Me.LabelVersCopy.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'LabelPrjName
        '
        Me.LabelPrjName.BackColor = System.Drawing.Color.Transparent
        Me.LabelPrjName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPrjName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(65, Byte), Integer), CType(CType(101, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.LabelPrjName.Location = New System.Drawing.Point(73, 43)
        Me.LabelPrjName.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelPrjName.Name = "LabelPrjName"
        Me.LabelPrjName.Size = New System.Drawing.Size(420, 14)
        Me.LabelPrjName.TabIndex = 1
        Me.LabelPrjName.Text = "PrjName"
        Me.LabelPrjName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelPrjNum
        '
        Me.LabelPrjNum.BackColor = System.Drawing.Color.Transparent
        Me.LabelPrjNum.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPrjNum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.LabelPrjNum.Location = New System.Drawing.Point(16, 45)
        Me.LabelPrjNum.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelPrjNum.Name = "LabelPrjNum"
        Me.LabelPrjNum.Size = New System.Drawing.Size(56, 12)
        Me.LabelPrjNum.TabIndex = 0
        Me.LabelPrjNum.Text = "PrjNum"
        Me.LabelPrjNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelBar
        '
        Me.PanelBar.BackColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(190, Byte), Integer), CType(CType(190, Byte), Integer))
        Me.PanelBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PanelBar.CausesValidation = False
        Me.PanelBar.Location = New System.Drawing.Point(0, 60)
        Me.PanelBar.Name = "PanelBar"
        Me.PanelBar.Size = New System.Drawing.Size(894, 7)
        Me.PanelBar.TabIndex = 34
        '
        'RadioButtonA1
        '
        Me.RadioButtonA1.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButtonA1.BackgroundImage = Global.ProjectAttributesManager.My.Resources.Resources.A1
        Me.RadioButtonA1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RadioButtonA1.Location = New System.Drawing.Point(818, 5)
        Me.RadioButtonA1.Name = "RadioButtonA1"
        Me.RadioButtonA1.Size = New System.Drawing.Size(22, 22)
        Me.RadioButtonA1.TabIndex = 40
        Me.RadioButtonA1.TabStop = True
        Me.RadioButtonA1.UseVisualStyleBackColor = True
        '
        'RadioButtonA2
        '
        Me.RadioButtonA2.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButtonA2.BackgroundImage = Global.ProjectAttributesManager.My.Resources.Resources.A2
        Me.RadioButtonA2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RadioButtonA2.Location = New System.Drawing.Point(842, 5)
        Me.RadioButtonA2.Name = "RadioButtonA2"
        Me.RadioButtonA2.Size = New System.Drawing.Size(22, 22)
        Me.RadioButtonA2.TabIndex = 40
        Me.RadioButtonA2.TabStop = True
        Me.RadioButtonA2.UseVisualStyleBackColor = True
        '
        'RadioButtonA3
        '
        Me.RadioButtonA3.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButtonA3.BackgroundImage = Global.ProjectAttributesManager.My.Resources.Resources.A3
        Me.RadioButtonA3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RadioButtonA3.Location = New System.Drawing.Point(866, 5)
        Me.RadioButtonA3.Name = "RadioButtonA3"
        Me.RadioButtonA3.Size = New System.Drawing.Size(22, 22)
        Me.RadioButtonA3.TabIndex = 39
        Me.RadioButtonA3.TabStop = True
        Me.RadioButtonA3.UseVisualStyleBackColor = True
        '
        'PictureBoxDRAMELOR
        '
        Me.PictureBoxDRAMELOR.BackgroundImage = Global.ProjectAttributesManager.My.Resources.Resources.Allplan2021_PAM_60
        Me.PictureBoxDRAMELOR.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBoxDRAMELOR.Location = New System.Drawing.Point(525, 5)
        Me.PictureBoxDRAMELOR.Name = "PictureBoxDRAMELOR"
        Me.PictureBoxDRAMELOR.Size = New System.Drawing.Size(232, 50)
        Me.PictureBoxDRAMELOR.TabIndex = 38
        Me.PictureBoxDRAMELOR.TabStop = False
        '
        'PictureBoxPAM
        '
        Me.PictureBoxPAM.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBoxPAM.Location = New System.Drawing.Point(0, 0)
        Me.PictureBoxPAM.Name = "PictureBoxPAM"
        Me.PictureBoxPAM.Size = New System.Drawing.Size(5, 60)
        Me.PictureBoxPAM.TabIndex = 37
        Me.PictureBoxPAM.TabStop = False
        '
        'Column0
        '
        Me.Column0.HeaderText = ""
        Me.Column0.MinimumWidth = 12
        Me.Column0.Name = "Column0"
        Me.Column0.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column0.Width = 12
        '
        'ColAllpAttr
        '
        Me.ColAllpAttr.HeaderText = "Attribut Allplan"
        Me.ColAllpAttr.MinimumWidth = 2
        Me.ColAllpAttr.Name = "ColAllpAttr"
        Me.ColAllpAttr.Width = 185
        '
        'ColUsed
        '
        Me.ColUsed.DefaultCellStyle = DataGridViewCellStyle3
        Me.ColUsed.HeaderText = "Utilisé"
        Me.ColUsed.MinimumWidth = 20
        Me.ColUsed.Name = "ColUsed"
        Me.ColUsed.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ColUsed.Width = 40
        '
        'ColCustName
        '
        Me.ColCustName.HeaderText = "Nom Personnalisé"
        Me.ColCustName.MinimumWidth = 50
        Me.ColCustName.Name = "ColCustName"
        Me.ColCustName.Width = 285
        '
        'ColValue
        '
        Me.ColValue.HeaderText = "Valeur"
        Me.ColValue.MinimumWidth = 30
        Me.ColValue.Name = "ColValue"
        Me.ColValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ColValue.Width = 240
        '
        'ColNum
        '
        Me.ColNum.HeaderText = "Numéro"
        Me.ColNum.MinimumWidth = 35
        Me.ColNum.Name = "ColNum"
        Me.ColNum.Width = 60
        '
        'ColEdit
        '
        Me.ColEdit.DefaultCellStyle = DataGridViewCellStyle4
        Me.ColEdit.HeaderText = "Edition"
        Me.ColEdit.MinimumWidth = 50
        Me.ColEdit.Name = "ColEdit"
        Me.ColEdit.Text = "..."
        Me.ColEdit.UseColumnTextForButtonValue = True
        Me.ColEdit.Width = 50
        '
        'FormPrjAttr
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(894, 716)
        Me.ControlBox = False
        Me.Controls.Add(Me.RadioButtonA1)
        Me.Controls.Add(Me.RadioButtonA2)
        Me.Controls.Add(Me.RadioButtonA3)
        Me.Controls.Add(Me.PictureBoxDRAMELOR)
        Me.Controls.Add(Me.LabelPrjNum)
        Me.Controls.Add(Me.LabelVersCopy)
        Me.Controls.Add(Me.LabelPrjName)
        Me.Controls.Add(Me.PictureBoxPAM)
        Me.Controls.Add(Me.PanelData)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelBar)
        Me.Controls.Add(Me.LabelPAM)
        Me.Controls.Add(Me.DataGridView1)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximumSize = New System.Drawing.Size(910, 1400)
        Me.MinimumSize = New System.Drawing.Size(910, 320)
        Me.Name = "FormPrjAttr"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Allplan PAM"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelBottom.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxDRAMELOR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxPAM, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents LabelPAM As System.Windows.Forms.Label
    Friend WithEvents PanelBar As System.Windows.Forms.Panel
    Friend WithEvents LabelPrjName As System.Windows.Forms.Label
    Friend WithEvents LabelPrjNum As System.Windows.Forms.Label
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelLine As System.Windows.Forms.Panel
    Friend WithEvents LabelVersCopy As System.Windows.Forms.Label
    Friend WithEvents PanelData As System.Windows.Forms.Panel
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents CheckBoxUserDRAMELOR As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBoxPAM As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxDRAMELOR As System.Windows.Forms.PictureBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButtonA3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonA2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonA1 As System.Windows.Forms.RadioButton
    Friend WithEvents Column0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColAllpAttr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColUsed As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ColCustName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColNum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColEdit As System.Windows.Forms.DataGridViewButtonColumn
End Class

' Builds and runs the window that lists project attributes one per line, where each can be marked
' used and given a custom name and a value. The choices are saved to the text files of the active
' D2C or User data set. Load reads window geometry and text size from PAM-Data.xml, PrepaControls
' scales and localises the layout, AddDataRows builds a line panel of controls per attribute
' index, CheckLine sets each line's state, and DoMySort stacks the lines. All rows share parallel
' control arrays and module-level ts arrays indexed by attribute, and every control's Tag carries
' that index for its handlers. OK copies the rows into the arrays, writes the files and calls
' SetProjectAttributes; Cancel restores the files from PAM\PAMSAVE; the size buttons store the new
' text size and close the form.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

Public Class FormPrjAttr

    ''' <summary>
    ''' Parallel arrays of row controls with one entry per attribute index from 0 to iPamMaxAttr,
    ''' sized in AddDataRows. Entry i of each array sits on the line panel MyPanelLine(i), and every
    ''' handler recovers i from the Tag of the control that raised it.
    ''' </summary>
    Friend MyLabelNum() As Label
    Friend MyLabelAllpAttr() As Label
    Friend MyTextBoxCustName() As TextBox
    Public MyCheckBoxValue() As CheckBox
    Public MyCheckBoxUsed() As CheckBox
    Friend MyComboBoxValue() As ComboBox
    Friend MyTextBoxValue() As TextBox
    Friend MyButtonEdit() As Button
    Friend MyPanelLine() As Panel
    ''' <summary>
    ''' Index of the header column last sorted by DataSortCol and its direction, 1 for ascending and
    ''' -1 for descending. A repeated click on the same header flips the sign.
    ''' </summary>
    Friend iSortedCol As Integer = 1
    Friend iSortedMode As Integer = 1
    ''' <summary>
    ''' clGrayPanel marks a line that CheckLine leaves unused, and clUsedPanel marks a used line.
    ''' DataSortCol compares these exact colours, read back from the row's name label, to group
    ''' lines, so they must stay distinct from white.
    ''' </summary>
    Friend clGrayPanel As Color = Color.FromArgb(224, 224, 224)
    Friend clUsedPanel As Color = Color.FromArgb(229, 240, 252)
    ''' <summary>
    ''' Whether lines whose panel tag starts with pNON stay attached to PanelData. The next field is
    ''' the pixel height of one line, chosen in Load from the text size.
    ''' </summary>
    Friend bShowUnus As Boolean = False
    Friend iMyLineHeight As Integer = 22
    ''' <summary>
    ''' Holds 0 while Load runs and 2 once the form is shown; Move and Resize only save geometry at
    ''' 2, and IsUserDRAMELOR only reloads and sorts above 0. iHover lets PanelData_MouseHover take
    ''' focus once after each sort.
    ''' </summary>
    Friend iStart As Integer = 0
    Friend iHover As Integer = 0

    ''' <summary>
    ''' Settings come from PAM-Data.xml in the program's PAM folder, where an empty or "..." value
    ''' counts as unset and gets a default. The form stays hidden while controls and rows are built,
    ''' and is shown only at the end.
    ''' </summary>
    Private Sub FormPrjAttr_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sTmp As String
        Dim iTmpTop As Integer
        Dim iTmpLeft As Integer
        Dim iLoop As Integer
        Dim bScreen As Boolean = False
        iStart = 0
        Me.Visible = False
        Icon = Icon.ExtractAssociatedIcon(sPrgPath)

        'Size Height
        sTmp = CyreraReadXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Height")
        ' A stored height larger than the screen is accepted here; the maximum size that
        ' PrepaControls sets then limits it to the working area height less 60.
        If sTmp <> "" And sTmp <> "..." Then
            Me.Height = CInt(sTmp)
        Else
            Me.Height = 1400
        End If
        'Position Top
        sTmp = CyreraReadXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Top")
        If sTmp <> "" And sTmp <> "..." Then
            Me.Top = CInt(sTmp)
        Else
            ' With no stored position, the form is centred in the primary working area using the
            ' height chosen above.
            Me.Top = My.Computer.Screen.WorkingArea.Height / 2 - Me.Height / 2
        End If
        'Position Left
        sTmp = CyreraReadXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Left")
        If sTmp <> "" And sTmp <> "..." Then
            Me.Left = CInt(sTmp)
        Else
            Me.Left = My.Computer.Screen.WorkingArea.Width / 2 - Me.Width / 2
        End If
        'Test: Screen disp
        iTmpTop = Me.Top + Me.Height / 2
        iTmpLeft = Me.Left + Me.Width / 2
        'Font Size
        sTmp = CyreraReadXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "TextSize")
        ' The size choice sets the font scale, iTextSize over a base of 96, so 120 is 125% and 144
        ' is 150%. It also sets a smaller scale for headers and check boxes, plus the layout
        ' ratios for widths and buttons. Any value other than 2 or 3, including unset, falls back
        ' to 100%.
        Select Case sTmp
            Case "2"
                RadioButtonA2.Checked = True
                iTextSize = 120
                iTextSize2 = 108
                dRatioSize = 1.25
                dRatioSize2 = 1.15
                iMyLineHeight = 28
            Case "3"
                RadioButtonA3.Checked = True
                iTextSize = 144
                iTextSize2 = 125
                dRatioSize = 1.5
                dRatioSize2 = 1.3
                iMyLineHeight = 30
            Case Else
                RadioButtonA1.Checked = True
                iTextSize = 96
                iTextSize2 = 96
                dRatioSize = 1
                dRatioSize2 = 1
                iMyLineHeight = 22
        End Select


        '---Form prep.---
        Call PrepaControls()

        'Refresh Forms to avoid artifacts in Edit-form
        Me.Refresh()

        'Check screens
        ' The window counts as visible only if its centre lies strictly inside one screen's
        ' bounds. The centre was taken before PrepaControls changed the width.
        For iLoop = 0 To System.Windows.Forms.Screen.AllScreens.Length - 1
            If iTmpTop > System.Windows.Forms.Screen.AllScreens(iLoop).Bounds.Top And iTmpTop < System.Windows.Forms.Screen.AllScreens(iLoop).Bounds.Bottom Then
                If iTmpLeft > System.Windows.Forms.Screen.AllScreens(iLoop).Bounds.Left And iTmpLeft < System.Windows.Forms.Screen.AllScreens(iLoop).Bounds.Right Then bScreen = True
            End If
        Next

        If bScreen = False Then
            'If form not visible on any screen: set window to primary screen.
            If Me.Height > My.Computer.Screen.WorkingArea.Height - 60 Then Me.Height = My.Computer.Screen.WorkingArea.Height - 60
            Me.Left = My.Computer.Screen.WorkingArea.Width / 2 - Me.Width / 2
            Me.Top = My.Computer.Screen.WorkingArea.Height / 2 - Me.Height / 2
        End If

        'Correction Top/Left Data/registered
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Top", Me.Top.ToString)
        ' The corrected geometry is saved here because Move and Resize only record it once iStart
        ' is 2. Changes made while loading would otherwise not be stored.
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Left", Me.Left.ToString)
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Height", Me.Height.ToString)


        'Hide Unused
        sTmp = CyreraReadXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "ShowUnus").ToLower
        ' ToLower makes the test case-insensitive; anything other than empty, "..." or false shows
        ' unused lines. CheckBox3 reacts to Click, so setting it here does not run its handler.
        If sTmp = "" Or sTmp = "..." Or sTmp = "false" Then
            CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "ShowUnus", "False")
            bShowUnus = False
            CheckBox3.CheckState = CheckState.Unchecked
        Else
            bShowUnus = True
            CheckBox3.CheckState = CheckState.Checked
        End If
        ' Row building, the edit column and the first sort follow. The sort is what gives every
        ' line panel its Top, since AddDataRows leaves all of them at 0.
        CheckBox3.Checked = bShowUnus

        '---Form Data---
        Call AddDataRows()

        '---Hide/show Edit column---
        Call ShowHideEdit()

        '---Mise à jour sort---
        Call DoMySort("ColCustName")

        '---Attributes update---
        FormWait.Label2.Text = CyreraReadXml(sTradLang, "WAIT__MSG5")
        FormWait.Label2.Refresh()
        ' This runs after the rows exist because it ends in ShowHideEdit, which walks
        ' MyButtonEdit. With iStart still 0, it only sets the data set mode, the HideEdit box and
        ' the edit column; it neither reloads nor sorts.
        Call IsUserDRAMELOR()

        'Edit forms according to user D2C/User
        sTmp = CyreraReadXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "HideName")
        ' A missing HideName is stored as False before it is applied.
        If sTmp = "" Or sTmp = "..." Then
            sTmp = "False"
            CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "HideName", sTmp)
        End If
        ' Setting CheckBox1 fires its CheckedChanged handler, which writes HideName again and
        ' hides or shows every name label. This therefore has to come after AddDataRows has
        ' created the labels.
        If sTmp = "True" Then
            CheckBox1.Checked = True
            CheckBox1.CheckState = CheckState.Checked
        Else
            CheckBox1.Checked = False
            CheckBox1.CheckState = CheckState.Unchecked
        End If

        ' From here on, Move and Resize save the geometry and a click on the D2C box reloads the
        ' data.
        Me.Visible = True
        iStart = 2

        FormWait.Hide()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Scales fonts and layout by the size chosen in Load, sets the localised texts from the
    ''' sTradLang keys, then applies the optional customisation file, which may narrow the form.
    ''' Label positions are set last because they depend on the logo width.
    ''' </summary>
    Sub PrepaControls()
        Dim buttonToolTip = New ToolTip()
        buttonToolTip.SetToolTip(RadioButtonA1, "100%")
        Dim buttonToolTip2 = New ToolTip()
        buttonToolTip2.SetToolTip(RadioButtonA2, "125%")
        Dim buttonToolTip3 = New ToolTip()
        buttonToolTip3.SetToolTip(RadioButtonA3, "150%")

        ' The minimum and maximum widths are equal, so the user can change only the height; at
        ' 150% the width is 910 × 1.5 = 1365 pixels. The height is capped at the working area less
        ' 60 and floored at 320.
        Me.MaximumSize = New System.Drawing.Size(910 * dRatioSize, My.Computer.Screen.WorkingArea.Height - 60)
        Me.MinimumSize = New System.Drawing.Size(910 * dRatioSize, 320)   'Min Height 18 lines

        Me.Width = 910 * dRatioSize
        ' Font size is 8.25 points times iTextSize over iDPI; with iDPI at 96 and the 125%
        ' setting, that is 8.25 × 120 / 96 ≈ 10.3 points. LabelVersCopy and LabelPAM use 96 in
        ' place of iTextSize, so they do not follow the size choice.
        Me.Font = New System.Drawing.Font(Me.Font.FontFamily, 8.25 * (iTextSize / iDPI), FontStyle.Regular, GraphicsUnit.Point)
        LabelPrjNum.Font = New System.Drawing.Font(LabelPrjNum.Font.FontFamily, 8.25 * (iTextSize / iDPI), LabelPrjNum.Font.Style, GraphicsUnit.Point)
        LabelPrjName.Font = New System.Drawing.Font(LabelPrjName.Font.FontFamily, 8.25 * (iTextSize / iDPI), LabelPrjName.Font.Style, GraphicsUnit.Point)
        LabelVersCopy.Font = New System.Drawing.Font(LabelVersCopy.Font.FontFamily, 6.75 * (96 / iDPI), LabelVersCopy.Font.Style, GraphicsUnit.Point)
        LabelPAM.Font = New System.Drawing.Font(LabelPAM.Font.FontFamily, 14.25 * (96 / iDPI), LabelPAM.Font.Style, GraphicsUnit.Point)
        ButtonOK.Font = New System.Drawing.Font(ButtonOK.Font.FontFamily, 8.25 * (iTextSize / iDPI), ButtonOK.Font.Style, GraphicsUnit.Point)
        ButtonCancel.Font = New System.Drawing.Font(ButtonCancel.Font.FontFamily, 8.25 * (iTextSize / iDPI), ButtonCancel.Font.Style, GraphicsUnit.Point)
        ButtonHelp.Font = New System.Drawing.Font(ButtonHelp.Font.FontFamily, 8.25 * (iTextSize / iDPI), ButtonHelp.Font.Style, GraphicsUnit.Point)
        DataGridView1.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font(DataGridView1.ColumnHeadersDefaultCellStyle.Font.FontFamily, 8.25 * (iTextSize2 / iDPI), DataGridView1.ColumnHeadersDefaultCellStyle.Font.Style, GraphicsUnit.Point)
        CheckBox1.Font = New System.Drawing.Font(CheckBox1.Font.FontFamily, 7.5 * (iTextSize2 / iDPI), CheckBox1.Font.Style, GraphicsUnit.Point)
        CheckBox2.Font = New System.Drawing.Font(CheckBox2.Font.FontFamily, 7.5 * (iTextSize2 / iDPI), CheckBox2.Font.Style, GraphicsUnit.Point)
        CheckBox3.Font = New System.Drawing.Font(CheckBox3.Font.FontFamily, 7.5 * (iTextSize2 / iDPI), CheckBox3.Font.Style, GraphicsUnit.Point)
        CheckBoxUserDRAMELOR.Font = New System.Drawing.Font(CheckBoxUserDRAMELOR.Font.FontFamily, 7.5 * (iTextSize2 / iDPI), CheckBoxUserDRAMELOR.Font.Style, GraphicsUnit.Point)

        Me.Text = "Allplan PAM " & sVersionUsed
        LabelPAM.Text = CyreraReadXml(sTradLang, "SOFT__NAME")

        '---Data of version for version release
        Dim sPAMVersion(1) As String
        ' The version file is read as two lines: the first appears in the label and the second
        ' only in its tooltip. Without the file, both show an ellipsis.
        If System.IO.File.Exists(sMyApplicationPathWBS.TrimEnd("\") & "\PAM\PAM_Version.cyrera") Then
            sPAMVersion = System.IO.File.ReadAllLines(sMyApplicationPathWBS.TrimEnd("\") & "\PAM\PAM_Version.cyrera", System.Text.Encoding.UTF8)
        Else
            sPAMVersion(0) = "…"
            sPAMVersion(1) = "…"
        End If
        LabelVersCopy.Text = CyreraReadXml(sTradLang, "SOFT__VERSION") & " " & sPAMVersion(0) & vbCrLf & CyreraReadXml(sTradLang, "SOFT__COPYR")
        Dim buttonToolTip4 = New ToolTip()
        buttonToolTip4.SetToolTip(LabelVersCopy, CyreraReadXml(sTradLang, "SOFT__VERSION") & " " & sPAMVersion(1))

        ButtonOK.Text = CyreraReadXml(sTradLang, "STD__OK")
        ButtonCancel.Text = CyreraReadXml(sTradLang, "STD__CANCEL")
        ButtonHelp.Text = CyreraReadXml(sTradLang, "STD__HELP")
        CheckBox1.Text = CyreraReadXml(sTradLang, "MENU__HIDEALLPATTR")
        CheckBox2.Text = CyreraReadXml(sTradLang, "MENU__HIDEEDIT")
        CheckBox3.Text = CyreraReadXml(sTradLang, "MENU__SHOWUNUS")

        '---Prjnum---
        LabelPrjNum.Text = "n" & iActPrjNum.ToString.PadLeft(7, "0")

        '---PrjName---
        LabelPrjName.Text = sActPrjName.TrimEnd

        '---Prg size---
        PanelBar.Width = Me.ClientSize.Width
        PanelData.Width = Me.ClientSize.Width
        PanelLine.Width = Me.ClientSize.Width
        PanelBottom.Width = Me.ClientSize.Width
        PictureBoxDRAMELOR.Left = 525 * dRatioSize
        PictureBoxDRAMELOR.Width = 232 * dRatioSize
        ' Items on the right are placed from the client width with a 12-pixel margin, and the
        ' three size buttons chain leftwards from A3 with 4-pixel gaps.
        LabelVersCopy.Left = Me.ClientSize.Width - 12 - LabelVersCopy.Width
        RadioButtonA3.Left = Me.ClientSize.Width - 12 - RadioButtonA3.Width
        RadioButtonA2.Left = RadioButtonA3.Left - 4 - RadioButtonA2.Width
        RadioButtonA1.Left = RadioButtonA2.Left - 4 - RadioButtonA1.Width

        LabelPrjNum.Width = 56 * dRatioSize
        LabelPrjNum.Height = 12 * dRatioSize
        ' Keeps the label's bottom edge at 57 pixels, whatever its scaled height.
        LabelPrjNum.Top = 57 - LabelPrjNum.Height
        LabelPrjName.Height = LabelPrjNum.Height
        LabelPrjName.Top = LabelPrjNum.Top

        ButtonCancel.Width = 75 * dRatioSize2
        ButtonCancel.Height = 23 * dRatioSize2
        ' Keeps the buttons' vertical centre where a 23-pixel button would sit. At ratio 1.3 the
        ' height is 30 (29.9 rounded) and the top is 13 − 3.5, stored as 10.
        ButtonCancel.Top = 13 - (ButtonCancel.Height - 23) / 2
        ButtonCancel.Left = Me.ClientSize.Width - 12 - ButtonCancel.Width
        ButtonOK.Width = ButtonCancel.Width
        ButtonOK.Height = ButtonCancel.Height
        ButtonOK.Top = ButtonCancel.Top
        ButtonOK.Left = ButtonCancel.Left - 8 - ButtonOK.Width
        ButtonHelp.Width = ButtonCancel.Width
        ButtonHelp.Height = ButtonCancel.Height
        ButtonHelp.Top = ButtonCancel.Top

        CheckBoxUserDRAMELOR.Left = 112 * dRatioSize
        CheckBox1.Left = 465 * dRatioSize
        CheckBox2.Left = CheckBox1.Left
        CheckBox3.Left = CheckBoxUserDRAMELOR.Left
        CheckBoxUserDRAMELOR.Top = 9 - CInt(2 * dRatioSize2)
        CheckBox1.Top = CheckBoxUserDRAMELOR.Top
        CheckBox3.Top = 28 - CInt(2 * dRatioSize2)
        CheckBox2.Top = CheckBox3.Top

        ' DataGridView1 serves only as a header strip: its height equals the header height, so no
        ' grid rows show. AddDataRows reuses its column widths as x positions for each line's
        ' controls. At 100% the seven widths add up to 872 pixels.
        DataGridView1.Width = Me.ClientSize.Width
        DataGridView1.Columns(0).Width = 12 * dRatioSize
        DataGridView1.Columns(1).Width = 185 * dRatioSize
        DataGridView1.Columns(2).Width = 40 * dRatioSize
        DataGridView1.Columns(3).Width = 285 * dRatioSize
        DataGridView1.Columns(4).Width = 240 * dRatioSize
        DataGridView1.Columns(5).Width = 60 * dRatioSize
        DataGridView1.Columns(6).Width = 50 * dRatioSize
        DataGridView1.ColumnHeadersHeight = 21 * dRatioSize
        DataGridView1.Height = DataGridView1.ColumnHeadersHeight
        ' The line panels live in PanelData, just below the header strip, whose height fills the
        ' space down to PanelBottom.
        PanelData.Top = 67 + DataGridView1.ColumnHeadersHeight
        PanelData.Height = PanelBottom.Top - PanelData.Top

        DataGridView1.Columns("ColAllpAttr").HeaderText = CyreraReadXml(sTradLang, "MENU__ALLPATTR")
        DataGridView1.Columns("ColUsed").HeaderText = CyreraReadXml(sTradLang, "MENU__USED")
        DataGridView1.Columns("ColCustName").HeaderText = CyreraReadXml(sTradLang, "MENU__CUSTNAME")
        DataGridView1.Columns("ColValue").HeaderText = CyreraReadXml(sTradLang, "MENU__VALUE")
        DataGridView1.Columns("ColNum").HeaderText = CyreraReadXml(sTradLang, "MENU__NUMBER")
        DataGridView1.Columns("ColEdit").HeaderText = CyreraReadXml(sTradLang, "MENU__EDIT")

        CheckBoxUserDRAMELOR.Text = CyreraReadXml(sTradLang, "MENU__USERD2C")
        ' The D2C box starts from sUserD2C as already set. Its handler reacts to Click, so these
        ' assignments do not switch the data set.
        If sUserD2C = "D2C" Then
            CheckBoxUserDRAMELOR.Checked = True
            CheckBoxUserDRAMELOR.CheckState = CheckState.Checked
        Else
            CheckBoxUserDRAMELOR.Checked = False
            CheckBoxUserDRAMELOR.CheckState = CheckState.Unchecked
        End If

        'Customisation Form
        If System.IO.File.Exists(sStdPath.TrimEnd("\") & "\PAM\PAMCUST\PAMCustData.cyrera") Then
            ' A customisation file holds one setting per line. Its presence forces the User data
            ' set and hides the D2C box, whatever sUserD2C held before.
            Dim sCustData() As String = System.IO.File.ReadAllLines(sStdPath.TrimEnd("\") & "\PAM\PAMCUST\PAMCustData.cyrera", System.Text.Encoding.Default)
            If sCustData.Length > 0 Then
                Me.Text = Me.Text & " " & CyreraReadXml(sTradLang, "MENU__FOR") & " " & sCustData(0)
                Dim tmpImage As System.Drawing.Image
                ' A shorter file leaves out the later settings: logo, hide, sort column, grid off.
                If sCustData.Length > 1 Then
                    tmpImage = System.Drawing.Image.FromFile(sStdPath.TrimEnd("\") & "\PAM\PAMCUST\" & sCustData(1))
                    PictureBoxPAM.BackgroundImage = tmpImage
                    PictureBoxPAM.Width = tmpImage.Width
                End If
                sUserD2C = "User"
                CheckBoxUserDRAMELOR.Checked = False
                CheckBoxUserDRAMELOR.CheckState = CheckState.Unchecked
                CheckBoxUserDRAMELOR.Visible = False
                ' With a fifth line of no, the header strip is disabled, so header clicks can no
                ' longer re-sort.
                If sCustData.Length > 4 AndAlso sCustData(4).ToLower = "no" Then
                    DataGridView1.Enabled = False
                End If
                ' Hide mode uses a 710-based layout: the ColAllpAttr column shrinks to 2 × ratio
                ' pixels, bFormCust later hides the name labels, and CheckBox1 disappears.
                ' CheckBox2 is then centred between the Help and OK buttons.
                If sCustData.Length > 2 AndAlso sCustData(2).ToLower = "hide" Then
                    bFormCust = True
                    DataGridView1.Width = 694
                    DataGridView1.Columns("Column0").MinimumWidth = 10 * dRatioSize
                    DataGridView1.Columns("Column0").Width = 10 * dRatioSize
                    DataGridView1.Columns("ColAllpAttr").Width = 2 * dRatioSize
                    LabelPAM.Width = PictureBoxDRAMELOR.Left - LabelPAM.Left
                    LabelPrjName.Width = PictureBoxDRAMELOR.Left - LabelPrjName.Left
                    Me.MaximumSize = New System.Drawing.Size(710 * dRatioSize, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - 60)
                    Me.MinimumSize = New System.Drawing.Size(710 * dRatioSize, 320)  'Min Height 18 lines
                    Me.Width = 710 * dRatioSize
                    PanelBottom.Width = Me.ClientSize.Width
                    ButtonCancel.Left = PanelBottom.Width - ButtonCancel.Width - 12
                    ButtonOK.Left = ButtonCancel.Left - ButtonOK.Width - 8
                    PanelData.Width = Me.ClientSize.Width
                    PanelBar.Width = Me.ClientSize.Width
                    CheckBox1.Visible = False
                    CheckBox2.Left = ButtonHelp.Left + ButtonHelp.Width + (ButtonOK.Left - ButtonHelp.Left - ButtonHelp.Width) / 2 - CheckBox2.Width / 2
                    CheckBox2.Top = 17
                End If
            End If
        End If

        ' Done last because PictureBoxPAM may have been widened to the customer logo; the labels
        ' start 10 pixels after it.
        LabelPAM.Left = PictureBoxPAM.Width + 10
        LabelPrjNum.Left = LabelPAM.Left + 2
        LabelPrjName.Left = LabelPrjNum.Left + LabelPrjNum.Width + 6
    End Sub

    ''' <summary>
    ''' Creates one line panel per attribute index with eight child controls, placed at the
    ''' cumulative header column widths. It also seeds the value arrays from tsAttributes and
    ''' advances the wait bar. Lines are left at Top 0 until the sort stacks them.
    ''' </summary>
    Sub AddDataRows()
        ' Each ReDim gives iPamMaxAttr + 1 slots, indices 0 through iPamMaxAttr, replacing the
        ' arrays from any earlier call.
        ReDim MyLabelNum(iPamMaxAttr)
        ReDim MyLabelAllpAttr(iPamMaxAttr)
        ReDim MyTextBoxCustName(iPamMaxAttr)
        ReDim MyCheckBoxValue(iPamMaxAttr)
        ReDim MyCheckBoxUsed(iPamMaxAttr)
        ReDim MyComboBoxValue(iPamMaxAttr)
        ReDim MyTextBoxValue(iPamMaxAttr)
        ReDim MyButtonEdit(iPamMaxAttr)
        ReDim MyPanelLine(iPamMaxAttr)

        'Wait bar reset
        FormWait.PictureBox1.Width = 0
        FormWait.PictureBox1.Image = My.Resources.Nem_Progress_2021
        FormWait.Refresh()
        Application.DoEvents()


        For iI = 0 To iPamMaxAttr
            Try
                ' Row i's current value is column 1 of tsAttributes, and the same text becomes the
                ' starting D2C, User and initial value. A failure is shown in a message box, and
                ' the row is still built.
                tsAttribValue(iI) = tsAttributes(1, iI)
                tsD2CAttribValue(iI) = tsAttribValue(iI)
                tsUserAttribValue(iI) = tsAttribValue(iI)
                tsInitAttribValue(iI) = tsAttribValue(iI)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

            MyPanelLine(iI) = New Panel
            MyPanelLine(iI).Left = 0
            MyPanelLine(iI).Height = iMyLineHeight
            ' Tags are a four-letter prefix plus the index, such as pTag12 or Used12. Handlers and
            ' the sort read the index back with Mid(Tag, 5), which gives 12.
            MyPanelLine(iI).Tag = "pTag" & iI.ToString
            MyPanelLine(iI).Parent = PanelData
            ' The line spans all seven header columns, which is 872 pixels at 100%.
            MyPanelLine(iI).Width = DataGridView1.Columns(0).Width + DataGridView1.Columns(1).Width + DataGridView1.Columns(2).Width + DataGridView1.Columns(3).Width + DataGridView1.Columns(4).Width + DataGridView1.Columns(5).Width + DataGridView1.Columns(6).Width
            MyPanelLine(iI).BorderStyle = BorderStyle.None
            MyPanelLine(iI).BackColor = Color.White

            MyLabelAllpAttr(iI) = New Label
            MyLabelAllpAttr(iI).Parent = MyPanelLine(iI)
            MyLabelAllpAttr(iI).Tag = "AAtt" & iI.ToString
            MyLabelAllpAttr(iI).AutoSize = False
            MyLabelAllpAttr(iI).TextAlign = ContentAlignment.MiddleLeft
            MyLabelAllpAttr(iI).Left = DataGridView1.Columns(0).Width
            MyLabelAllpAttr(iI).Width = DataGridView1.Columns("ColAllpAttr").Width
            MyLabelAllpAttr(iI).Height = iMyLineHeight
            MyLabelAllpAttr(iI).BorderStyle = BorderStyle.None
            MyLabelAllpAttr(iI).BackColor = Color.Transparent
            MyLabelAllpAttr(iI).ForeColor = Color.Gray
            MyLabelAllpAttr(iI).Font = New System.Drawing.Font(PanelData.Font.FontFamily, 6.75 * (iTextSize / iDPI), FontStyle.Regular, GraphicsUnit.Point)
            MyLabelAllpAttr(iI).Text = MyAttrProj(iI).CyreraAllplanName
            If bFormCust Then MyLabelAllpAttr(iI).Visible = False
            ' Every child control forwards MouseHover to PanelData_MouseHover, so hovering
            ' anywhere on a line can move focus to PanelData.
            AddHandler MyLabelAllpAttr(iI).MouseHover, AddressOf PanelData_MouseHover

            MyCheckBoxUsed(iI) = New CheckBox
            MyCheckBoxUsed(iI).Parent = MyPanelLine(iI)
            MyCheckBoxUsed(iI).Tag = "Used" & iI.ToString
            MyCheckBoxUsed(iI).AutoSize = False
            MyCheckBoxUsed(iI).CheckAlign = ContentAlignment.MiddleCenter
            MyCheckBoxUsed(iI).Left = DataGridView1.Columns(0).Width + DataGridView1.Columns(1).Width
            MyCheckBoxUsed(iI).Width = DataGridView1.Columns("ColUsed").Width
            MyCheckBoxUsed(iI).Height = iMyLineHeight
            MyCheckBoxUsed(iI).Top = 1
            MyCheckBoxUsed(iI).BackColor = Color.Transparent
            AddHandler MyCheckBoxUsed(iI).Click, AddressOf MyCheckBoxUsed_Click
            AddHandler MyCheckBoxUsed(iI).MouseHover, AddressOf PanelData_MouseHover

            MyTextBoxCustName(iI) = New TextBox
            MyTextBoxCustName(iI).Parent = MyPanelLine(iI)
            MyTextBoxCustName(iI).Tag = "Cust" & iI.ToString
            MyTextBoxCustName(iI).AutoSize = False
            MyTextBoxCustName(iI).TextAlign = HorizontalAlignment.Left
            MyTextBoxCustName(iI).Left = DataGridView1.Columns(0).Width + DataGridView1.Columns(1).Width + DataGridView1.Columns(2).Width
            MyTextBoxCustName(iI).Width = DataGridView1.Columns("ColCustName").Width
            ' The name box is 6 pixels shorter than the line and sits 4 pixels down, so it fits
            ' inside the line without a border of its own.
            MyTextBoxCustName(iI).Height = iMyLineHeight - 6
            MyTextBoxCustName(iI).Top = 4
            MyTextBoxCustName(iI).BorderStyle = BorderStyle.None
            MyTextBoxCustName(iI).BackColor = MyPanelLine(iI).BackColor
            MyTextBoxCustName(iI).ForeColor = Color.Black
            MyTextBoxCustName(iI).Font = New System.Drawing.Font(PanelData.Font.FontFamily, 8.25 * (iTextSize / iDPI), FontStyle.Bold, GraphicsUnit.Point)
            MyTextBoxCustName(iI).Text = tsCustAttribName(iI)
            AddHandler MyTextBoxCustName(iI).MouseHover, AddressOf PanelData_MouseHover
            ' Every edit is copied straight into tsCustAttribName, so sorting and ButtonOK see the
            ' typed name.
            AddHandler MyTextBoxCustName(iI).TextChanged, AddressOf MyTextBoxCustName_TextChanged

            MyComboBoxValue(iI) = New ComboBox
            MyComboBoxValue(iI).Parent = MyPanelLine(iI)
            MyComboBoxValue(iI).Tag = "Valu" & iI.ToString
            ' Sorted is on, so the values loaded from the attribute's file appear in alphabetical
            ' order rather than in file order.
            MyComboBoxValue(iI).Sorted = True
            MyComboBoxValue(iI).Left = DataGridView1.Columns(0).Width + DataGridView1.Columns(1).Width + DataGridView1.Columns(2).Width + DataGridView1.Columns(3).Width
            MyComboBoxValue(iI).Width = DataGridView1.Columns("ColValue").Width
            MyComboBoxValue(iI).Height = iMyLineHeight - 1
            MyComboBoxValue(iI).FlatStyle = FlatStyle.Standard
            MyComboBoxValue(iI).BackColor = MyPanelLine(iI).BackColor
            MyComboBoxValue(iI).ForeColor = Color.Black
            MyComboBoxValue(iI).Font = New System.Drawing.Font(PanelData.Font.FontFamily, 8.25 * (iTextSize / iDPI), FontStyle.Regular, GraphicsUnit.Point)
            Call LoadData_MyComboBoxValue(iI)
            AddHandler MyComboBoxValue(iI).TextUpdate, AddressOf MyComboBoxValue_TextUpdate
            AddHandler MyComboBoxValue(iI).SelectedValueChanged, AddressOf MyComboBoxValue_SelectedValueChanged
            AddHandler MyComboBoxValue(iI).Click, AddressOf MyComboBoxValue_Click
            AddHandler MyComboBoxValue(iI).MouseHover, AddressOf PanelData_MouseHover
            AddHandler MyComboBoxValue(iI).MouseWheel, AddressOf MyComboBoxValue_NoMouseWheel
            ' The value cell stacks three controls in one spot: the list box or the flag box for
            ' used lines, and the plain text box for unused ones. CheckLine, called at the end of
            ' this loop body, overrides these starting visibilities.
            MyComboBoxValue(iI).Visible = MyCheckBoxUsed(iI).Checked

            MyTextBoxValue(iI) = New TextBox
            MyTextBoxValue(iI).Parent = MyPanelLine(iI)
            MyTextBoxValue(iI).Tag = "Text" & iI.ToString
            MyTextBoxValue(iI).AutoSize = False
            MyTextBoxValue(iI).TextAlign = HorizontalAlignment.Left
            MyTextBoxValue(iI).Left = DataGridView1.Columns(0).Width + DataGridView1.Columns(1).Width + DataGridView1.Columns(2).Width + DataGridView1.Columns(3).Width
            MyTextBoxValue(iI).Width = DataGridView1.Columns("ColValue").Width
            MyTextBoxValue(iI).Height = iMyLineHeight - 4
            MyTextBoxValue(iI).Top = 2
            MyTextBoxValue(iI).BorderStyle = BorderStyle.None
            MyTextBoxValue(iI).BackColor = MyPanelLine(iI).BackColor
            MyTextBoxValue(iI).ForeColor = Color.DimGray
            MyTextBoxValue(iI).Font = New System.Drawing.Font(PanelData.Font.FontFamily, 8.25 * (iTextSize / iDPI), FontStyle.Regular, GraphicsUnit.Point)
            ' The text box shows the raw value, and it is what ButtonOK saves for unused lines.
            MyTextBoxValue(iI).Text = tsAttribValue(iI)
            AddHandler MyTextBoxValue(iI).MouseHover, AddressOf PanelData_MouseHover
            MyTextBoxValue(iI).Visible = Not MyCheckBoxUsed(iI).Checked

            MyCheckBoxValue(iI) = New CheckBox
            MyCheckBoxValue(iI).Parent = MyPanelLine(iI)
            MyCheckBoxValue(iI).Tag = "Chck" & iI.ToString
            MyCheckBoxValue(iI).AutoSize = False
            MyCheckBoxValue(iI).CheckAlign = ContentAlignment.MiddleLeft
            MyCheckBoxValue(iI).Left = DataGridView1.Columns(0).Width + DataGridView1.Columns(1).Width + DataGridView1.Columns(2).Width + DataGridView1.Columns(3).Width
            MyCheckBoxValue(iI).Width = DataGridView1.Columns("ColValue").Width
            MyCheckBoxValue(iI).Height = iMyLineHeight
            MyCheckBoxValue(iI).Top = 1
            MyCheckBoxValue(iI).BackColor = Color.Transparent
            ' Only a value of exactly 1 ticks the flag box; anything else, including empty, leaves
            ' it clear.
            If tsAttribValue(iI) = "1" Then
                MyCheckBoxValue(iI).Checked = True
            Else
                MyCheckBoxValue(iI).Checked = False
            End If
            AddHandler MyCheckBoxValue(iI).MouseHover, AddressOf PanelData_MouseHover
            AddHandler MyCheckBoxValue(iI).Click, AddressOf MyCheckBoxValue_Click
            MyCheckBoxValue(iI).Visible = MyCheckBoxUsed(iI).Checked

            MyLabelNum(iI) = New Label
            MyLabelNum(iI).Parent = MyPanelLine(iI)
            MyLabelNum(iI).Tag = "ANum" & iI.ToString
            MyLabelNum(iI).AutoSize = False
            MyLabelNum(iI).TextAlign = ContentAlignment.MiddleCenter
            MyLabelNum(iI).Left = DataGridView1.Columns(0).Width + DataGridView1.Columns(1).Width + DataGridView1.Columns(2).Width + DataGridView1.Columns(3).Width + DataGridView1.Columns(4).Width
            MyLabelNum(iI).Width = DataGridView1.Columns("ColNum").Width
            MyLabelNum(iI).Height = iMyLineHeight
            MyLabelNum(iI).BorderStyle = BorderStyle.None
            MyLabelNum(iI).BackColor = Color.Transparent
            MyLabelNum(iI).ForeColor = Color.Black
            MyLabelNum(iI).Font = New System.Drawing.Font(PanelData.Font.FontFamily, 8.25 * (iTextSize / iDPI), FontStyle.Regular, GraphicsUnit.Point)
            MyLabelNum(iI).Text = MyAttrProj(iI).CyreraAttrNum.ToString
            AddHandler MyLabelNum(iI).MouseHover, AddressOf PanelData_MouseHover

            MyButtonEdit(iI) = New Button
            MyButtonEdit(iI).Parent = MyPanelLine(iI)
            MyButtonEdit(iI).Tag = "Edit" & iI.ToString
            MyButtonEdit(iI).AutoSize = False
            MyButtonEdit(iI).TextAlign = ContentAlignment.MiddleCenter
            MyButtonEdit(iI).Left = DataGridView1.Columns(0).Width + DataGridView1.Columns(1).Width + DataGridView1.Columns(2).Width + DataGridView1.Columns(3).Width + DataGridView1.Columns(4).Width + DataGridView1.Columns(5).Width
            MyButtonEdit(iI).Width = DataGridView1.Columns("ColEdit").Width
            MyButtonEdit(iI).Height = iMyLineHeight
            MyButtonEdit(iI).FlatStyle = FlatStyle.Standard
            MyButtonEdit(iI).ForeColor = Color.Black
            MyButtonEdit(iI).Font = New System.Drawing.Font(PanelData.Font.FontFamily, 8.25 * (iTextSize / iDPI), FontStyle.Regular, GraphicsUnit.Point)
            MyButtonEdit(iI).Text = "..."
            AddHandler MyButtonEdit(iI).Click, AddressOf MyButtonEdit_Click
            AddHandler MyButtonEdit(iI).MouseHover, AddressOf PanelData_MouseHover


            Call CheckLine(iI)

            'Raf progress bar
            Dim iFormWaitPict As Integer = CInt(Fix(FormWait.PictureBox1.Width * 100 / iMaxProgress + 10))
            ' Percent for row i is i over the last index times 100, truncated. With 201 values,
            ' row 50 gives 25, so the bar becomes 25 × iMaxProgress / 100 wide. The wait form is
            ' redrawn and messages pumped whenever the width is reset.
            Dim iTmpProgr As Integer = CInt(Fix(iI / (tsAttribValue.Length - 1) * 100))
            If iFormWaitPict <> iTmpProgr Then
                FormWait.PictureBox1.Width = CInt(Fix(iTmpProgr * iMaxProgress / 100))
                FormWait.PictureBox1.Refresh()
                Application.DoEvents()
            End If

        Next

        'Wait bar complete close
        FormWait.PictureBox1.Width = 0
        FormWait.PictureBox1.Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Puts a line's controls into the state that tsAttribUsed(i) calls for. Value controls are
    ''' reset first; a used line then gets the used colour and either the list or the flag box, and
    ''' an unused line gets the text box with white or gray. The edit button is always left hidden
    ''' here, for ShowHideEdit to reveal.
    ''' </summary>
    Private Sub CheckLine(iI As Integer)

        MyComboBoxValue(iI).Visible = False     'comboBox invisible
        MyTextBoxValue(iI).Visible = True
        MyButtonEdit(iI).Visible = False
        MyCheckBoxValue(iI).Visible = False

        ' On the first pass the panel is white, so this branch runs. A line once painted gray
        ' skips it on every later call, apart from having its used box cleared and its border
        ' removed.
        If MyPanelLine(iI).BackColor <> clGrayPanel Then
            MyCheckBoxValue(iI).Enabled = True
            MyTextBoxValue(iI).BorderStyle = BorderStyle.Fixed3D
            ' The used flag is the string True; any other text, including empty, counts as unused.
            If tsAttribUsed(iI) = "True" Then
                MyCheckBoxUsed(iI).Checked = True
                MyCheckBoxUsed(iI).CheckState = CheckState.Checked
                MyPanelLine(iI).BackColor = clUsedPanel
                MyTextBoxCustName(iI).Enabled = True
                MyComboBoxValue(iI).Enabled = True
                MyTextBoxValue(iI).Enabled = False
                Call ComboBoxOrCheckBox(iI)
                MyTextBoxValue(iI).Visible = False
                MyLabelNum(iI).ForeColor = Color.Black
                MyButtonEdit(iI).Enabled = True
            Else
                MyCheckBoxUsed(iI).Checked = False
                MyCheckBoxUsed(iI).CheckState = CheckState.Unchecked
                MyTextBoxCustName(iI).Enabled = False
                MyComboBoxValue(iI).Enabled = False
                MyCheckBoxValue(iI).Enabled = False
                MyTextBoxValue(iI).Enabled = True
                MyLabelNum(iI).ForeColor = Color.DarkGray
                MyButtonEdit(iI).Enabled = False
                ' An unused line is white only while its name label is enabled. A disabled label
                ' turns the line gray, which DataSortCol then groups last.
                If MyLabelAllpAttr(iI).Enabled Then
                    MyPanelLine(iI).BackColor = Color.White
                Else
                    MyPanelLine(iI).BackColor = clGrayPanel
                End If
            End If
            If MyCheckBoxUsed(iI).Checked Then Call ComboBoxOrCheckBox(iI)
        Else
            MyCheckBoxUsed(iI).Checked = False
            MyTextBoxValue(iI).BorderStyle = BorderStyle.None
        End If

        ' Every child control takes the line colour because DataSortCol reads the row colour back
        ' from the name label.
        Call ControlsBackColor(iI, MyPanelLine(iI).BackColor)

    End Sub


    ''' <summary>
    ''' Gives PanelData the focus on the first hover after a sort, so mouse-wheel input goes to the
    ''' scrolling panel. iHover stops later hovers from pulling focus away, for instance from a name
    ''' box being typed in, until DataSortRows sets it back to 0.
    ''' </summary>
    Private Sub PanelData_MouseHover(sender As Object, e As EventArgs) Handles PanelData.MouseHover
        If iHover = 0 Then
            PanelData.Focus()
            iHover = 1
        End If
    End Sub


    Private Sub MyTextBoxCustName_TextChanged(sender As Object, e As EventArgs)
        Dim iTag As Integer = Mid(sender.Tag, 5)
        tsCustAttribName(iTag) = MyTextBoxCustName(iTag).Text
    End Sub

    'Line Backcolor
    Private Sub ControlsBackColor(iI As Integer, clBack As Color)
        MyTextBoxCustName(iI).BackColor = clBack
        MyLabelAllpAttr(iI).BackColor = clBack
        MyCheckBoxUsed(iI).BackColor = clBack
        MyComboBoxValue(iI).BackColor = clBack
        MyTextBoxValue(iI).BackColor = clBack
        MyCheckBoxValue(iI).BackColor = clBack
        MyLabelNum(iI).BackColor = clBack
        MyButtonEdit(iI).BackColor = clBack
        MyPanelLine(iI).Refresh()
    End Sub

    'CheckBox Used
    Private Sub MyCheckBoxUsed_Click(sender As Object, e As EventArgs)
        ' A CheckBox raises Click after its check state has toggled, so Checked here already holds
        ' the new state.
        Dim iTag As Integer = Mid(sender.Tag, 5)

        ' A used line gets the used colour and editable name and value controls, and its edit
        ' button follows CheckBox2 directly, as ShowHideEdit would. An unused line hides every
        ' value control except the text box and turns white or gray according to whether its label
        ' is enabled.
        If MyCheckBoxUsed(iTag).Checked = True Then
            MyCheckBoxUsed(iTag).CheckState = CheckState.Checked
            MyCheckBoxUsed(iTag).Checked = True
            MyPanelLine(iTag).BackColor = clUsedPanel
            MyTextBoxCustName(iTag).Enabled = True
            MyComboBoxValue(iTag).Enabled = True
            MyCheckBoxValue(iTag).Enabled = True
            Call ComboBoxOrCheckBox(iTag)
            MyTextBoxValue(iTag).Enabled = False
            MyTextBoxValue(iTag).Visible = False
            MyLabelNum(iTag).ForeColor = Color.Black
            If Not CheckBox2.Checked Then
                MyButtonEdit(iTag).Enabled = True
                MyButtonEdit(iTag).Visible = True
            Else
                MyButtonEdit(iTag).Enabled = False
                MyButtonEdit(iTag).Visible = False
            End If
        Else
            MyCheckBoxUsed(iTag).CheckState = CheckState.Unchecked
            MyCheckBoxUsed(iTag).Checked = False
            MyTextBoxCustName(iTag).Enabled = False
            MyComboBoxValue(iTag).Enabled = False
            MyComboBoxValue(iTag).Visible = False
            MyCheckBoxValue(iTag).Enabled = False
            MyCheckBoxValue(iTag).Visible = False
            MyTextBoxValue(iTag).Enabled = True
            MyTextBoxValue(iTag).Visible = True
            MyLabelNum(iTag).ForeColor = Color.DarkGray
            MyButtonEdit(iTag).Enabled = False
            MyButtonEdit(iTag).Visible = False
            If MyLabelAllpAttr(iTag).Enabled Then
                MyPanelLine(iTag).BackColor = Color.White
            Else
                MyPanelLine(iTag).BackColor = clGrayPanel
            End If
        End If
        Call ControlsBackColor(iTag, MyPanelLine(iTag).BackColor)
        ' The new state goes into tsAttribUsed as True or False, which CheckLine and ButtonOK read
        ' later.
        tsAttribUsed(iTag) = MyCheckBoxUsed(iTag).Checked.ToString

        'Loading ComboBox value
        If MyCheckBoxUsed(iTag).Checked Then Call ComboBoxOrCheckBox(iTag)
    End Sub

    'Loading ComboBox value
    Private Sub ComboBoxOrCheckBox(iI As Integer)
        ' A tsCustCheckBox entry of 1 makes the attribute a yes/no flag shown as a check box; any
        ' other value uses the list box.
        If tsCustCheckBox(iI) = "1" Then
            MyComboBoxValue(iI).Visible = False
            MyCheckBoxValue(iI).Visible = True
        Else
            MyComboBoxValue(iI).Visible = True
            MyCheckBoxValue(iI).Visible = False
        End If
    End Sub

    'Disable mouse wheel on comboBox
    Private Sub MyComboBoxValue_NoMouseWheel(sender As Object, e As EventArgs)
        ' While the list is closed, marking the wheel event handled stops the ComboBox from
        ' stepping through its items as the panel scrolls. While it is dropped down, the wheel
        ' still scrolls the list.
        If Not sender.DroppedDown Then
            Dim eHandled As HandledMouseEventArgs = e
            eHandled.Handled = True
        End If
    End Sub

    'Drop Down comboValue DropedDown
    Private Sub MyComboBoxValue_Click(sender As Object, e As EventArgs)
        Dim iTag As Integer = Mid(sender.Tag, 5)
        ' Any click on the box opens its list.
        MyComboBoxValue(iTag).DroppedDown = True
    End Sub

    Private Sub MyComboBoxValue_SelectedValueChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub MyComboBoxValue_TextUpdate(sender As Object, e As EventArgs)
        ' Each typed change reloads the list from file. The load clears the text, then reselects
        ' the stored tsAttribValue if that value is in the list.
        Dim iTag As Integer = Mid(sender.Tag, 5)
        Call LoadData_MyComboBoxValue(iTag)
    End Sub

    ''' <summary>
    ''' Reloads one list box from its attribute's list file in sStdPath\PAM. Without the file, the
    ''' box is left empty with blank text.
    ''' </summary>
    Private Sub LoadData_MyComboBoxValue(iTag As Integer)

        MyComboBoxValue(iTag).Items.Clear()
        MyComboBoxValue(iTag).Text = ""
        Dim sName As String
        ' The list file is PrjAttrib_ plus the attribute number plus D2C.cyrera or
        ' .cyrera, depending on the active data set, with one value per line.
        If sUserD2C = "D2C" Then sName = "D2C.cyrera" Else sName = ".cyrera"
        If System.IO.File.Exists(sStdPath.TrimEnd("\") & "\PAM\" & "PrjAttrib_" & MyAttrProj(iTag).CyreraAttrNum.ToString & sName) Then
            Dim sDataComboBox() As String = System.IO.File.ReadAllLines(sStdPath.TrimEnd("\") & "\PAM\" & "PrjAttrib_" & MyAttrProj(iTag).CyreraAttrNum.ToString & sName, System.Text.Encoding.Default)
            MyComboBoxValue(iTag).Items.AddRange(sDataComboBox)

            ' The items are already sorted here, so the loop compares sorted entries with the
            ' stored value. If the value appears more than once, the last match is the one left
            ' selected.
            For iJ As Integer = 0 To sDataComboBox.Length - 1
                If tsAttribValue(iTag) = MyComboBoxValue(iTag).Items.Item(iJ).ToString Then
                    MyComboBoxValue(iTag).SelectedIndex = iJ
                    MyComboBoxValue(iTag).Text = tsAttribValue(iTag)
                End If
            Next
        End If
    End Sub


    'CheckBox flag Click
    Private Sub MyCheckBoxValue_Click(sender As Object, e As EventArgs)
        ' Records the flag as 1 or 0 in tsCustChecked; ButtonOK sets the same entry again from the
        ' box when saving.
        If MyCheckBoxValue(Mid(sender.Tag, 5)).Checked Then
            tsCustChecked(Mid(sender.Tag, 5)) = "1"
        Else
            tsCustChecked(Mid(sender.Tag, 5)) = "0"
        End If
    End Sub

    'Edite
    Private Sub MyButtonEdit_Click(sender As Object, e As EventArgs)
        Dim fLoadData As New FormData
        Dim iTag As Integer = Mid(sender.Tag, 5)
        ' The attribute number and the row index reach FormData through sAllpAttribNum and
        ' iTagEdited before the modal dialog opens. After it closes, the list is reloaded and the
        ' list-or-flag choice redone, so the row matches the files and tsCustCheckBox as they
        ' stand then.
        sAllpAttribNum = MyAttrProj(iTag).CyreraAttrNum.ToString
        iTagEdited = iTag
        fLoadData.ShowDialog()
        Call LoadData_MyComboBoxValue(iTag)
        Call ComboBoxOrCheckBox(iTag)
    End Sub

    ''' <summary>
    ''' Hides the form behind the wait screen and copies every row into the shared arrays. It then
    ''' writes the four files of the active data set and calls SetProjectAttributes for the active
    ''' project number.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click

        'Wait screen
        FormWait.Label2.Text = CyreraReadXml(sTradLang, "WAIT__MSG3")
        FormWait.Show()
        Application.DoEvents()
        FormWait.TopMost = True
        FormWait.BringToFront()
        Me.Hide()
        Application.DoEvents()
        FormWait.TopMost = False
        Application.DoEvents()


        Dim iI As Integer = 0
        ' The loop runs to MyAttrProj.Length − 1 while the row arrays hold iPamMaxAttr + 1
        ' entries, so MyAttrProj must be no longer than that.
        For iI = 0 To MyAttrProj.Length - 1
            MyTextBoxCustName(iI).Refresh()
            tsCustAttribName(iI) = MyTextBoxCustName(iI).Text
            ' What is saved depends on the stored used flag and the type. A used flag attribute
            ' saves 1 or 0 into both tsCustChecked and tsAttribValue, a used list attribute saves
            ' the list text, and an unused one saves the text box.
            If tsAttribUsed(iI) = "True" Then
                If tsCustCheckBox(iI) = "1" Then
                    If MyCheckBoxValue(iI).Checked Then
                        tsCustChecked(iI) = "1"
                        tsAttribValue(iI) = "1"
                    Else
                        tsCustChecked(iI) = "0"
                        tsAttribValue(iI) = "0"
                    End If
                Else
                    tsAttribValue(iI) = MyComboBoxValue(iI).Text
                End If
            Else
                tsAttribValue(iI) = MyTextBoxValue(iI).Text
            End If
            tsAttribUsed(iI) = MyCheckBoxUsed(iI).Checked.ToString
            ' For a line whose name label is disabled but which is now marked used,
            ' CyreraAttrStateChange is called with state 1 for that attribute number. Any
            ' exception is ignored and the loop goes on.
            If MyLabelAllpAttr(iI).Enabled = False Then
                If MyCheckBoxUsed(iI).Checked Then
                    Try
                        MyAttrRW.CyreraAttrStateChange(sAttribFileName, MyLabelNum(iI).Text, "1", sLang)
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next

        ' Every file holds one line per attribute index, so line i of each file belongs to
        ' attribute i. The D2C set and the User set use separate files.
        If sUserD2C = "D2C" Then
            ' WriteAllLines replaces each file, in the same Default encoding that the list and
            ' customisation files are read with.
            IO.File.WriteAllLines(sStdPath.TrimEnd("\") & "\PAM\PAM_CAND2C.cyrera", tsCustAttribName, System.Text.Encoding.Default)
            IO.File.WriteAllLines(sStdPath.TrimEnd("\") & "\PAM\PAM_PAUD2C.cyrera", tsAttribUsed, System.Text.Encoding.Default)
            IO.File.WriteAllLines(sStdPath.TrimEnd("\") & "\PAM\PAM_CHKD2C.cyrera", tsCustCheckBox, System.Text.Encoding.Default)
            IO.File.WriteAllLines(sStdPath.TrimEnd("\") & "\PAM\PAM_CHKSTATED2C.cyrera", tsCustChecked, System.Text.Encoding.Default)
        Else
            IO.File.WriteAllLines(sStdPath.TrimEnd("\") & "\PAM\PAM_CAN.cyrera", tsCustAttribName, System.Text.Encoding.Default)
            IO.File.WriteAllLines(sStdPath.TrimEnd("\") & "\PAM\PAM_PAU.cyrera", tsAttribUsed, System.Text.Encoding.Default)
            IO.File.WriteAllLines(sStdPath.TrimEnd("\") & "\PAM\PAM_CHK.cyrera", tsCustCheckBox, System.Text.Encoding.Default)
            IO.File.WriteAllLines(sStdPath.TrimEnd("\") & "\PAM\PAM_CHKSTATE.cyrera", tsCustChecked, System.Text.Encoding.Default)
        End If

        'Wait bar close, update project
        FormWait.PictureBox1.Width = 0
        FormWait.PictureBox1.Refresh()
        FormWait.Refresh()
        Application.DoEvents()
        'Writing current project
        SetProjectAttributes(iActPrjNum)
        ' The bar is emptied before SetProjectAttributes and filled to iMaxProgress after it, so
        ' the wait screen shows empty while the project is written and full once that is done.
        FormWait.PictureBox1.Width = iMaxProgress
        FormWait.Refresh()
        Application.DoEvents()

        ' OK and Cancel set iDoLoop to 0, while the text-size buttons set it to 1 before closing
        ' the form.
        iDoLoop = 0

    End Sub

    ''' <summary>
    ''' Restores the data files by deleting every file directly in sStdPath\PAM and copying back all
    ''' files from PAM\PAMSAVE. Subfolders such as PAMSAVE and PAMCUST are untouched, since GetFiles
    ''' lists only the top folder.
    ''' </summary>
    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        FormWait.PictureBox1.Width = 0
        FormWait.Label2.Text = CyreraReadXml(sTradLang, "WAIT__MSG4")
        FormWait.Refresh()
        FormWait.Show()
        FormWait.BringToFront()
        Application.DoEvents()
        'Copy CYRERA files from the backup directory PAMSAVE. from Install
        For iI As Integer = System.IO.Directory.GetFiles(sStdPath.TrimEnd("\") & "\PAM\").Length - 1 To 0 Step -1
            IO.File.Delete(System.IO.Directory.GetFiles(sStdPath.TrimEnd("\") & "\PAM\")(iI))
        Next

        For [iS] As Integer = 0 To System.IO.Directory.GetFiles(sStdPath.TrimEnd("\") & "\PAM\PAMSAVE").Length - 1
            ' Each target is the source path with PAM\PAMSAVE replaced by PAM\, so the file lands
            ' in PAM under its own name, overwriting any file already there.
            IO.File.Copy(System.IO.Directory.GetFiles(sStdPath.TrimEnd("\") & "\PAM\PAMSAVE")([iS]), System.IO.Directory.GetFiles(sStdPath.TrimEnd("\") & "\PAM\PAMSAVE")([iS]).Replace("PAM\PAMSAVE", "PAM\"), True)
        Next
        iDoLoop = 0
    End Sub

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        Try
            ' Opens the manual for the current sLang from the program's PAM folder; any failure,
            ' such as a missing file, is ignored.
            System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM\Allplan PAM-Doc_" & sLang & ".pdf")
        Catch ex As Exception
        End Try
    End Sub


    'Check user DRAMELOR
    Private Sub CheckBoxUserDRAMELOR_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxUserDRAMELOR.Click
        ' Wired to Click rather than CheckedChanged, so setting the box in code, as PrepaControls
        ' does, does not switch the data set.
        Call IsUserDRAMELOR()
    End Sub

    ''' <summary>
    ''' Switches between the D2C and User data sets according to the D2C box, and stores the choice
    ''' as UsedAttributes. It also forces or restores the HideEdit state of CheckBox2.
    ''' </summary>
    Private Sub IsUserDRAMELOR()
        If Me.CheckBoxUserDRAMELOR.CheckState = CheckState.Checked Then
            sUserD2C = "D2C"
            ' The user's own hide-edit choice is saved before it is forced on; at Load (iStart 0)
            ' the box still holds its designer default and HideEdit already holds the choice.
            ' CheckBox2 is disabled first, so its CheckedChanged handler does not write the forced
            ' True back to HideEdit.
            If iStart > 0 Then CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "HideEdit", CheckBox2.Checked.ToString)
            CheckBox2.Enabled = False
            CheckBox2.Checked = True
        Else
            sUserD2C = "User"
            ' In User mode, the saved HideEdit choice is restored. CheckBox2 is set while still
            ' disabled, so its handler does not rewrite HideEdit, and only then enabled.
            Dim sUserDRAMELORHide = CyreraReadXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "HideEdit")
            If sUserDRAMELORHide = "" Or sUserDRAMELORHide = "..." Then
                sUserDRAMELORHide = "False"
                CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "HideEdit", sUserDRAMELORHide)
            End If
            If sUserDRAMELORHide = "True" Then
                bUserEdit = True
            Else
                bUserEdit = False
            End If
            CheckBox2.Checked = bUserEdit
            CheckBox2.Enabled = True
        End If
        ' UsedAttributes is written on every call, including the one made during Load.
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "UsedAttributes", sUserD2C)

        ' After Load, a switch reloads every row from the other data set and sorts by custom name
        ' ascending. During Load, with iStart at 0, the rows just built by AddDataRows are kept as
        ' they are.
        If iStart > 0 Then
            Call ReloadData()
            Call DoMySort("ColCustName")
        End If
        Call ShowHideEdit()
    End Sub

    'Mise à jour sort
    Private Sub DoMySort(sSortCol As String)
        '---Customisation Form
        If System.IO.File.Exists(sStdPath.TrimEnd("\") & "\PAM\PAMCUST\PAMCustData.cyrera") Then
            Dim sCustData() As String = System.IO.File.ReadAllLines(sStdPath.TrimEnd("\") & "\PAM\PAMCUST\PAMCustData.cyrera", System.Text.Encoding.Default)
            ' With three or fewer lines, there is no sort column: column 1 is taken, as for one
            ' that does not convert. The sort also lays the lines out one below the other.
            If sCustData.Length > 3 Then
                Try
                    Call DataSortCol(CInt(sCustData(3)), 1)
                Catch ex As Exception
                    Call DataSortCol(1, 1)
                End Try
            Else
                Call DataSortCol(1, 1)
            End If
        Else
            ' Without a customisation file, the given column is looked up by name and sorted
            ' ascending from scratch.
            Call DataSortCol(DataGridView1.Columns(sSortCol).Index, 1)
        End If
    End Sub

    ''' <summary>
    ''' Has ChangeDataToD2C or ChangeDataToUser load the set named by sUserD2C, then refreshes every
    ''' row from the shared arrays. That covers the name text, the used state and colours through
    ''' CheckLine, and the list box.
    ''' </summary>
    Private Sub ReloadData()

        If sUserD2C = "D2C" Then
            Call ChangeDataToD2C()
        Else
            Call ChangeDataToUser()
        End If

        Dim iI As Integer = 0
        For iI = 0 To tsCustAttribName.Length - 1
            'Cust attr name
            MyTextBoxCustName(iI).Text = tsCustAttribName(iI)
            ' An empty used entry is stored as False before CheckLine reads it.
            If tsAttribUsed(iI) = "" Then tsAttribUsed(iI) = "False"

            '---MAJ Line---
            Call CheckLine(iI)

            '---Num Used/Value Combo Box---
            Call LoadData_MyComboBoxValue(iI)

        Next
    End Sub

    'Hide Allpl. Attributes
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' HideName is saved on every change, including the one Load makes. Hiding blanks the
        ' ColAllpAttr header and makes that column unsortable; showing restores the localised
        ' header and automatic sort mode.
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "HideName", CheckBox1.Checked.ToString)
        If CheckBox1.Checked = True Then
            Dim iI As Integer = 0
            DataGridView1.Columns("ColAllpAttr").HeaderText = ""
            DataGridView1.Columns("ColAllpAttr").SortMode = DataGridViewColumnSortMode.NotSortable
            Application.DoEvents()
            For iI = 0 To MyAttrProj.Length - 1
                MyLabelAllpAttr(iI).Visible = False
            Next
        Else
            Dim iI As Integer = 0
            DataGridView1.Columns("ColAllpAttr").HeaderText = CyreraReadXml(sTradLang, "MENU__ALLPATTR")
            DataGridView1.Columns("ColAllpAttr").SortMode = DataGridViewColumnSortMode.Automatic
            Application.DoEvents()
            For iI = 0 To MyAttrProj.Length - 1
                MyLabelAllpAttr(iI).Visible = True
            Next
        End If
    End Sub

    'Limits modifications of project attributes only in the options window (D2C or user).
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        ' Only a change made by the user is saved; while D2C forces the box on, it is
        ' disabled.
        If CheckBox2.Enabled = True Then
            CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "HideEdit", CheckBox2.Checked.ToString)
        End If
        Call ShowHideEdit()

    End Sub

    'Show Unused attributes
    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.Click
        ' Wired to Click, so Load can set the box without running this. Lines tagged pNON are
        ' detached from PanelData when hidden and reattached when shown. The current sort is then
        ' redone with mode 2, keeping its direction while the lines are restacked.
        bShowUnus = CheckBox3.Checked
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "ShowUnus", bShowUnus.ToString)
        For iI As Integer = 0 To MyPanelLine.Length - 1
            If Mid(MyPanelLine(iI).Tag, 1, 4) = "pNON" Then
                If bShowUnus = True Then
                    MyPanelLine(iI).Parent = PanelData
                Else
                    MyPanelLine(iI).Parent = Nothing
                End If
            End If
        Next

        Call DataSortCol(iSortedCol, 2)

    End Sub

    ''' <summary>
    ''' Hides every edit button when CheckBox2 is ticked, and otherwise shows a button only on lines
    ''' whose used box is ticked. The header text is blanked or set to match.
    ''' </summary>
    Private Sub ShowHideEdit()
        If CheckBox2.Checked Then
            Dim iI As Integer = 0
            DataGridView1.Columns("ColEdit").HeaderText = ""
            Application.DoEvents()
            For iI = 0 To MyAttrProj.Length - 1
                MyButtonEdit(iI).Visible = False
            Next
        Else
            Dim iI As Integer = 0
            DataGridView1.Columns("ColEdit").HeaderText = CyreraReadXml(sTradLang, "MENU__EDIT")
            Application.DoEvents()
            For iI = 0 To MyAttrProj.Length - 1
                If MyCheckBoxUsed(iI).Checked Then
                    MyButtonEdit(iI).Visible = True
                Else
                    MyButtonEdit(iI).Visible = False
                End If
            Next
        End If
    End Sub

    Private Sub DataGridView1_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.ColumnHeaderMouseClick
        ' A header click passes mode 0, so clicking the column already sorted flips its direction.
        Call DataSortCol(e.ColumnIndex, 0)
    End Sub

    ''' <summary>
    ''' Builds one text key per line for the chosen column and passes the keys to DataSortRows. Mode
    ''' 0 comes from a header click and toggles the direction on a repeat, 1 restarts ascending, and
    ''' 2 keeps the current direction. Columns without a case here leave the order unchanged.
    ''' </summary>
    Private Sub DataSortCol(iColIndex As Integer, iRestart As Integer)

        Dim bDoSort As Boolean = True
        Dim tsSortData(iPamMaxAttr) As String
        Select Case DataGridView1.Columns(iColIndex).Name
            'ColAllpAttr
            Case "ColAllpAttr"
                ' While the name labels are hidden, the keys stay Nothing, and the sort still
                ' runs.
                If Not CheckBox1.Checked Then
                    For i As Integer = 0 To iPamMaxAttr
                        tsSortData(i) = MyAttrProj(i).CyreraAllplanName
                    Next
                End If

            'ColUsed
            Case "ColUsed"
                ' Keys start with the used box state, and Checked sorts before Unchecked in
                ' ascending order. A group marker then puts used-coloured lines (aaaa) first, then
                ' lines with a custom name (kkkk), white lines (wwww) and the rest (zzzz). The
                ' name text breaks ties within a group.
                Dim iPanelColor As Color
                For i As Integer = 0 To iPamMaxAttr
                    iPanelColor = MyLabelAllpAttr(i).BackColor
                    If iPanelColor = clUsedPanel Then
                        tsSortData(i) = MyCheckBoxUsed(i).CheckState.ToString & "aaaa" & MyTextBoxCustName(i).Text & MyLabelAllpAttr(i).Text
                    Else
                        If (MyTextBoxCustName(i).Text & " ").TrimEnd() <> "" Then
                            tsSortData(i) = MyCheckBoxUsed(i).CheckState.ToString & "kkkk" & MyTextBoxCustName(i).Text & MyLabelAllpAttr(i).Text
                        Else
                            If MyLabelAllpAttr(i).BackColor = Color.White Then
                                tsSortData(i) = MyCheckBoxUsed(i).CheckState.ToString & "wwww" & MyTextBoxCustName(i).Text & MyLabelAllpAttr(i).Text
                            Else
                                tsSortData(i) = MyCheckBoxUsed(i).CheckState.ToString & "zzzz" & MyTextBoxCustName(i).Text & MyLabelAllpAttr(i).Text
                            End If
                        End If
                    End If
                Next

            Case "ColCustName"
                For i As Integer = 0 To iPamMaxAttr
                    If (MyTextBoxCustName(i).Text & " ").TrimEnd() = "" Then
                        ' Lines without a custom name get a long z prefix, so they sort after the
                        ' named lines in ascending order, ordered among themselves by
                        ' CyreraAllplanName.
                        tsSortData(i) = "zzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzz" & MyAttrProj(i).CyreraAllplanName
                    Else
                        tsSortData(i) = MyTextBoxCustName(i).Text
                    End If
                Next

            'ColNum
            Case "ColNum"
                For i As Integer = 0 To iPamMaxAttr
                    ' Zero-padding to six digits makes text order match number order: 45 becomes
                    ' 000045 and sorts before 000100.
                    tsSortData(i) = MyAttrProj(i).CyreraAttrNum.ToString.PadLeft(6, "0")
                Next

            'Autres cas
            Case Else
                bDoSort = False

        End Select

        If bDoSort Then
            ' Sorted ascending by column 3, a second click on it in mode 0 sets iSortedMode to −1.
            ' A click on another column, or a mode 1 call, sets it back to 1.
            If iSortedCol = iColIndex And iRestart = 0 Then
                iSortedMode = -iSortedMode
            Else
                If iRestart <> 2 Then iSortedMode = 1
            End If
            iSortedCol = iColIndex
            If iSortedMode = 1 Then
                Call DataSortRows(tsSortData, System.ComponentModel.ListSortDirection.Ascending)
            Else
                Call DataSortRows(tsSortData, System.ComponentModel.ListSortDirection.Descending)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sorts a throwaway two-column DataGridView of line index and key, then sets each line panel's
    ''' Top to its sorted position times the line height. Panels keep their parents and are only
    ''' repositioned.
    ''' </summary>
    Private Sub DataSortRows(tsSortData() As String, SortDirection As System.ComponentModel.ListSortDirection)

        'Sorting operation seems to be crashing the PluginControl position.
        'Possibly due to Allplan API RW function real time.
        'Sorting using enhanced array methods to fix this issue.
        Dim dgvSort As New DataGridView
        dgvSort.Columns.Add("DataNb", "DataNb")
        dgvSort.Columns.Add("DataVal", "DataVal")
        Dim sOriNum(iPamMaxAttr) As String
        For iI As Integer = 0 To iPamMaxAttr
            ' Hidden pNON lines get a key that sorts last in either direction, all z when
            ' ascending and all zeros when descending, so they take the bottom slots.
            If Mid(MyPanelLine(iI).Tag, 1, 4) = "pNON" And Not bShowUnus Then
                dgvSort.Rows.Add()
                dgvSort(0, iI).Value = Mid(MyPanelLine(iI).Tag, 5)
                If SortDirection = System.ComponentModel.ListSortDirection.Ascending Then
                    dgvSort(1, iI).Value = "zzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzz"
                Else
                    dgvSort(1, iI).Value = "00000000000000000000000000000000000000000000000000000000000000000"
                End If
            Else
                dgvSort.Rows.Add()
                dgvSort(0, iI).Value = Mid(MyPanelLine(iI).Tag, 5)
                dgvSort(1, iI).Value = tsSortData(iI)
            End If
            sOriNum(iI) = MyPanelLine(iI).Tag & "__" & MyLabelAllpAttr(iI).Text
        Next
        dgvSort.Sort(dgvSort.Columns(1), SortDirection)
        ' Scrolling PanelData to the top first makes the new Top values count from the panel's
        ' origin rather than from the scrolled view.
        PanelData.VerticalScroll.Value = 0
        ' The grid keeps its blank new-row entry at the end, so the last index used is Count − 2.
        ' With a line height of 22, the third sorted line gets Top 44.
        For iI As Integer = 0 To dgvSort.Rows.Count - 2
            MyPanelLine(CInt(dgvSort(0, iI).Value)).Top = iI * MyPanelLine(iI).Height
        Next
        iHover = 0
    End Sub

    Private Sub FormPrjAttr_Move(sender As Object, e As EventArgs) Handles Me.Move
        ' Geometry is only recorded once Load has finished.
        If iStart = 2 Then Call RegData()
    End Sub

    Private Sub FormPrjAttr_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps PanelBottom at the foot of the form and lets PanelData take the height between the
        ' header strip and PanelBottom. OK and Cancel are realigned to the right edge.
        Me.PanelData.Height = Me.ClientSize.Height - Me.PanelData.Top - Me.PanelBottom.Height
        Me.PanelBottom.Top = Me.ClientSize.Height - Me.PanelBottom.Height
        Me.ButtonCancel.Left = Me.PanelBottom.Width - Me.ButtonCancel.Width - 12
        Me.ButtonOK.Left = Me.ButtonCancel.Left - Me.ButtonOK.Width - 8
        If iStart = 2 Then Call RegData()
    End Sub

    ''' <summary>
    ''' Writes the current Top, Left and Height to PAM-Data.xml, where Load reads them the next time
    ''' the form opens.
    ''' </summary>
    Private Sub RegData()
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Top", Me.Top.ToString)
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Left", Me.Left.ToString)
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Height", Me.Height.ToString)
    End Sub

    ''' <summary>
    ''' Each size button stores its TextSize, plus a Left value that keeps the form's centre in
    ''' place at the new width, then closes and disposes the form. The new size only takes effect
    ''' when Load next runs.
    ''' </summary>
    Private Sub RadioButtonA1_Click(sender As Object, e As EventArgs) Handles RadioButtonA1.Click
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "TextSize", "1")
        Dim iSizeL As Integer = 910
        ' At 100% the new width is 910, so Left becomes the current centre minus 455. A form at
        ' Left 200 with width 1365 stores 200 + 682.5 − 455 = 427.5 as text, which CInt in Load
        ' turns into 428.
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Left", ((Me.Left + Me.Width / 2) - iSizeL / 2).ToString)

        iDoLoop = 1
        FormWait.Label2.Text = CyreraReadXml(sTradLang, "WAIT__MSG3")
        FormWait.Show()
        Application.DoEvents()
        FormWait.BringToFront()
        Me.Hide()
        Application.DoEvents()
        Me.Close()
        Me.Dispose()

    End Sub

    Private Sub RadioButtonA2_Click(sender As Object, e As EventArgs) Handles RadioButtonA2.Click
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "TextSize", "2")
        ' 910 × 1.25 is 1137.5, stored in the Integer as 1138, so half the new width is 569.
        Dim iSizeL As Integer = 910 * 1.25
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Left", ((Me.Left + Me.Width / 2) - iSizeL / 2).ToString)

        iDoLoop = 1
        FormWait.Label2.Text = CyreraReadXml(sTradLang, "WAIT__MSG3")
        FormWait.Show()
        Application.DoEvents()
        FormWait.BringToFront()
        Me.Hide()
        Application.DoEvents()
        Me.Close()
        Me.Dispose()

    End Sub

    Private Sub RadioButtonA3_Click(sender As Object, e As EventArgs) Handles RadioButtonA3.Click
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "TextSize", "3")
        ' 910 × 1.5 is exactly 1365. From Left 100 and width 910, the stored Left is 100 + 455 −
        ' 682.5 = −127.5.
        Dim iSizeL As Integer = 910 * 1.5
        CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM", "PAM-Data.xml", "Left", ((Me.Left + Me.Width / 2) - iSizeL / 2).ToString)

        iDoLoop = 1
        FormWait.Label2.Text = CyreraReadXml(sTradLang, "WAIT__MSG3")
        FormWait.Show()
        Application.DoEvents()
        FormWait.BringToFront()
        Me.Hide()
        Application.DoEvents()
        Me.Close()
        Me.Dispose()

    End Sub

End Class

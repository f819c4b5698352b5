' Edits the list of allowed values for one project attribute. On load, the dialog reads the
' non-blank lines of PrjAttrib_<sAllpAttribNum>.cyrera under sStdPath\PAM, or of the D2C-suffixed
' file when sUserD2C is "D2C", and sorts them in the grid. It also scales fonts and layout from
' the TextSize setting. TextChanged selects a matching row and decides which button is usable,
' while adding and removing rebuild, re-sort and reselect the grid. OK writes the grid back to the
' same file. The checkbox locks editing and records its state in tsCustCheckBox, and bLoadedEdit
' and bCheckChanged let Cancel undo that change.
Imports System.ComponentModel
Imports System.IO
Imports System.Media

Public Class FormData

  Private Sub FormData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' Clearing sEditNewValue lets TextChanged offer ButtPlus for any unmatched text. bLoadedEdit
    ' stays False until the end of Load, so setting CheckBoxCB below fires CheckedChanged without
    ' toggling bCheckChanged or writing tsCustCheckBox.
    sEditNewValue = ""
    bLoadedEdit = False
    bCheckChanged = False
    ' The stored flag decides whether the values are locked: "1" disables the grid, the TextBox
    ' and both buttons.
    If tsCustCheckBox(iTagEdited) = "1" Then
      CheckBoxCB.Checked = True
      DataGridView2.Enabled = False
      TextBox1.Enabled = False
      ButtPlus.Enabled = False
      ButtMin.Enabled = False
    Else
      CheckBoxCB.Checked = False
      DataGridView2.Enabled = True
      TextBox1.Enabled = True
      ButtPlus.Enabled = True
      ButtMin.Enabled = True
    End If
    'DPI/text size RESPONSIVE
    Dim strRegRead As String = CyreraReadXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM", "PAM-Data.xml", "TextSize")
    ' TextSize "2" and "3" select larger scales, and any other string keeps 96 with a ratio of 1.
    ' dRatioSize sizes the form, grid and top buttons, and dRatioSize2 sizes OK and Cancel.
    Select Case strRegRead
      Case "2"
        iTextSize = 120
        iTextSize2 = 108
        dRatioSize = 1.25D
        dRatioSize2 = 1.15D
      Case "3"
        iTextSize = 144
        iTextSize2 = 125
        dRatioSize = 1.5D
        dRatioSize2 = 1.3D
      Case Else
        iTextSize = 96
        iTextSize2 = 96
        dRatioSize = 1D
        dRatioSize2 = 1D
    End Select
    ' Font points scale by iTextSize over iDPI, so with TextSize "2" the base 8.25 pt becomes 8.25
    ' × 120 / iDPI.
    Font = New Font(Font.FontFamily, 8.25 * (iTextSize / iDPI), FontStyle.Regular, GraphicsUnit.Point)
    ButtPlus.Font = New Font(ButtPlus.Font.FontFamily, 9 * (iTextSize / iDPI), ButtPlus.Font.Style, GraphicsUnit.Point)
    ButtMin.Font = ButtPlus.Font
    ' The Double results are rounded into the Integer size properties: at ratio 1.25 the form is
    ' 375 by 437.5, stored as 375 by 438.
    Width = 300 * dRatioSize
    Height = 350 * dRatioSize
    'Panel1
    Panel1.Width = ClientSize.Width - 16
    Panel1.Top = 27 * dRatioSize
    'ButtMin/Plus/TextBox1
    ButtMin.Top = 34 * dRatioSize
    ' The top buttons are square, each side the TextBox height plus 4. They are laid out right to
    ' left from an 8-pixel margin with 4-pixel gaps, and the TextBox then stretches to 4 pixels
    ' short of ButtPlus.
    ButtMin.Width = TextBox1.Height + 4
    ButtMin.Height = TextBox1.Height + 4
    ButtMin.Left = ClientSize.Width - 8 - ButtMin.Width
    ButtPlus.Top = ButtMin.Top
    ButtPlus.Width = ButtMin.Width
    ButtPlus.Height = ButtMin.Height
    ButtPlus.Left = ButtMin.Left - 4 - ButtPlus.Width
    TextBox1.Top = ButtMin.Top + 2
    TextBox1.Width = ButtPlus.Left - TextBox1.Left - 4
    'ButtDataCancel & ButtDataOK
    ButtDataCancel.Width = 75 * dRatioSize2
    ButtDataCancel.Height = 23 * dRatioSize2
    ButtDataCancel.Left = ClientSize.Width - 8 - ButtDataCancel.Width
    ButtDataCancel.Top = ClientSize.Height - 12 - ButtDataCancel.Height
    ButtDataOK.Width = ButtDataCancel.Width
    ButtDataOK.Height = ButtDataCancel.Height
    ButtDataOK.Left = ButtDataCancel.Left - 4 - ButtDataOK.Width
    ButtDataOK.Top = ButtDataCancel.Top
    'DataGridView2
    DataGridView2.Top = ButtMin.Top + ButtMin.Height + 8
    DataGridView2.Width = ClientSize.Width - 16
    DataGridView2.Height = ButtDataCancel.Top - 8 - DataGridView2.Top
    DataGridView2.Columns(0).Width = 248 * dRatioSize
    ''DATAGRIDVIEW FONT SIZE (ROWS HEADER AND GRID)
    DataGridView2.DefaultCellStyle.Font = New Font(DataGridView2.Font.FontFamily, 8.25 * (iTextSize / iDPI), FontStyle.Regular, GraphicsUnit.Point)
    'TRADUCTION@@
    Text = CyreraReadXml(sTradLang, "MENU__ALLPATTR") & " " & sAllpAttribNum
    ' Tag keeps the attribute number so that CheckedChanged can find its entry in MyAttrProj.
    Tag = sAllpAttribNum
    'checkbox
    CheckBoxCB.Text = CyreraReadXml(sTradLang, "MENU__CHECKBOX")
    ' The title and the file name both carry the D2C suffix, so each user mode keeps its own value
    ' list.
    If sUserD2C = "D2C" Then Text &= " D2C"
    ButtDataOK.Text = CyreraReadXml(sTradLang, "STD__OK")
    ButtDataCancel.Text = CyreraReadXml(sTradLang, "STD__CANCEL")
    'DataGridView2 (ALND values)
    If File.Exists(sStdPath.TrimEnd("\"c) & "\PAM\PrjAttrib_" & sAllpAttribNum & If(sUserD2C = "D2C", "D2C", "") & ".cyrera") Then
      Dim sCyrera() As String
      If sUserD2C = "D2C" Then
        sCyrera = File.ReadAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PrjAttrib_" & sAllpAttribNum & "D2C.cyrera", System.Text.Encoding.Default)
      Else
        sCyrera = File.ReadAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PrjAttrib_" & sAllpAttribNum & ".cyrera", System.Text.Encoding.Default)
      End If
      For i As Integer = 0 To sCyrera.Length - 1
        ' Whitespace-only lines are skipped, which also drops the empty first line that
        ' ButtDataOK_Click writes.
        If sCyrera(i).Trim <> "" Then
          DataGridView2.Rows.Add()
          DataGridView2.Item(0, DataGridView2.RowCount - 1).Value = sCyrera(i).Trim
        End If
      Next
      DataGridView2.Sort(DataGridView2.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
      DataGridView2.Refresh()
      'ON SELECTIONNE LA PREMIERE VALEUR DANS DATAGRIDVIEW2
      If DataGridView2.RowCount > 0 Then TextBox1.Text = CStr(DataGridView2.Item(0, DataGridView2.SelectedCells.Item(0).RowIndex).Value)
    End If
    ' ButtMin stays usable only when values exist and the list is not locked, and ButtPlus starts
    ' disabled because the shown value already exists.
    If DataGridView2.RowCount > 0 And CheckBoxCB.Checked = False Then ButtMin.Enabled = True Else ButtMin.Enabled = False
    ' From here on, CheckedChanged treats every checkbox change as a user edit.
    bLoadedEdit = True
    ButtPlus.Enabled = False
  End Sub

  Private Sub ButtPlus_Click(sender As Object, e As EventArgs) Handles ButtPlus.Click
    ' Blank text adds nothing, but the closing statements below still run.
    If TextBox1.Text.Trim <> "" Then
      Dim iExist As Integer = 0
      For i As Integer = 0 To DataGridView2.RowCount - 1
        ' Values are compared after trimming, so " A" counts as a duplicate of "A". A duplicate
        ' plays Windows - Erreur.wav from the system Media folder when that file exists, and
        ' otherwise beeps.
        If DataGridView2.Item(0, i).Value.ToString.Trim = TextBox1.Text.Trim Then
          'audio if value already exists
          iExist = 1
          If File.Exists(Environment.SystemDirectory.TrimEnd("\"c) & "\Media\Windows - Erreur.wav") = True Then
            Dim ERRORSOUND As New SoundPlayer With {
              .SoundLocation = Environment.SystemDirectory.TrimEnd("\"c) & "\Media\Windows - Erreur.wav"}
            ERRORSOUND.Play()
          Else
            Beep()
          End If
          Exit For
        End If
      Next
      If iExist = 0 Then
        'get all data grid rows in an array
        Dim sRows() As String = New String(DataGridView2.RowCount - 1) {}
        For i = 0 To DataGridView2.RowCount - 1
          sRows(i) = DataGridView2.Item(0, i).Value.ToString.Trim
        Next
        DataGridView2.Rows.Clear()
        For i = 0 To sRows.Length - 1
          If sRows(i).Trim <> "" Then
            DataGridView2.Rows.Add()
            DataGridView2.Item(0, DataGridView2.RowCount - 1).Value = sRows(i).Trim
          End If
        Next
        'Add and sort
        DataGridView2.Rows.Add()
        DataGridView2.Item(0, DataGridView2.RowCount - 1).Value = TextBox1.Text.Trim
        DataGridView2.Sort(DataGridView2.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        DataGridView2.Refresh()
        'select the new value
        For i As Integer = 0 To DataGridView2.RowCount - 1
          If DataGridView2.Item(0, i).Value.ToString.Trim = TextBox1.Text.Trim Then
            DataGridView2.Item(0, i).Selected = True
            Exit For
          End If
        Next
        ' Reassigning the TextBox fires TextChanged, which now finds a match and enables ButtMin.
        TextBox1.Text = CStr(DataGridView2.Item(0, DataGridView2.SelectedCells.Item(0).RowIndex).Value)
      End If
    End If
    If DataGridView2.RowCount > 0 Then ButtMin.Enabled = True
    ' Remembering the added value keeps TextChanged from re-enabling ButtPlus until the text
    ' differs from it.
    sEditNewValue = TextBox1.Text
    ButtPlus.Enabled = False
  End Sub

  Private Sub ButtDataOK_Click(sender As Object, e As EventArgs) Handles ButtDataOK.Click
    ' sMod has RowCount + 1 slots, with slot 0 an empty line, so rows "A" and "B" are written as
    ' "", "A", "B"; Load skips the blank line.
    Dim sMod(DataGridView2.RowCount) As String
    sMod(0) = ""
    For i As Integer = 0 To DataGridView2.RowCount - 1
      sMod(i + 1) = CStr(DataGridView2.Item(0, i).Value)
    Next
    ' This overwrites the same file Load read for the current user mode, using the same
    ' Encoding.Default.
    If sUserD2C = "D2C" Then
      File.WriteAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PrjAttrib_" & sAllpAttribNum & "D2C.cyrera", sMod, System.Text.Encoding.Default)
    Else
      File.WriteAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PrjAttrib_" & sAllpAttribNum & ".cyrera", sMod, System.Text.Encoding.Default)
    End If
  End Sub

  Private Sub ButtMin_Click(sender As Object, e As EventArgs) Handles ButtMin.Click
    If DataGridView2.RowCount > 0 Then
      'get all data grid rows in an array
      Dim sRows() As String = New String(DataGridView2.RowCount - 1) {}
      Dim i As Integer
      For i = 0 To DataGridView2.RowCount - 1
        ' Every row with a selected cell is blanked here and dropped by the refill, so several
        ' selected rows go at once.
        If DataGridView2.Item(0, i).Selected = False Then
          sRows(i) = DataGridView2.Item(0, i).Value.ToString.Trim
        Else
          sRows(i) = ""
        End If
      Next
      DataGridView2.Rows.Clear()
      For i = 0 To sRows.Length - 1
        If sRows(i).Trim <> "" Then
          DataGridView2.Rows.Add()
          DataGridView2.Item(0, DataGridView2.RowCount - 1).Value = sRows(i).Trim
        End If
      Next
      DataGridView2.Sort(DataGridView2.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
      DataGridView2.Refresh()
      'select first value
      For i = 0 To DataGridView2.RowCount - 1
        If DataGridView2.Item(0, i).Value.ToString.Trim = TextBox1.Text.Trim Then
          DataGridView2.Item(0, i).Selected = True
          Exit For
        End If
      Next
      ' With no rows left the TextBox is cleared; otherwise it takes the value of the row the grid
      ' reports as selected.
      If DataGridView2.RowCount = 0 Then
        TextBox1.Text = ""
      Else
        TextBox1.Text = CStr(DataGridView2.Item(0, DataGridView2.SelectedCells.Item(0).RowIndex).Value)
      End If
    End If
    If DataGridView2.RowCount = 0 Then ButtMin.Enabled = False
  End Sub

  Private Sub DataGridView2_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView2.CellClick
    ' Takes the row of the first selected cell, and the resulting TextChanged then enables
    ' ButtMin.
    TextBox1.Text = CStr(DataGridView2.Item(0, DataGridView2.SelectedCells.Item(0).RowIndex).Value)
  End Sub

  Private Sub CheckBoxCB_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCB.CheckedChanged
    Dim index As Integer = 0
    ' The entry whose CyreraAttrNum matches Tag is the one written. With no match, index stays
    ' 0.
    For i As Integer = 0 To MyAttrProj.Length - 1
      'if equals
      If Tag = MyAttrProj(i).CyreraAttrNum.ToString Then
        index = i
        Exit For
      End If
    Next
    ' This block is skipped during Load. Afterwards each change flips bCheckChanged, so it is True
    ' only after an odd number of changes.
    If bLoadedEdit = True Then
      bCheckChanged = Not bCheckChanged
      If CheckBoxCB.Checked = True Then
        DataGridView2.Enabled = False
        TextBox1.Enabled = False
        ButtPlus.Enabled = False
        ButtMin.Enabled = False
        ' The lock is recorded in the shared tsCustCheckBox array at the index found above.
        tsCustCheckBox(index) = "1"
      Else
        DataGridView2.Enabled = True
        TextBox1.Enabled = True
        ButtPlus.Enabled = True
        ' ButtPlus is enabled whatever the text is, and ButtMin only when values exist.
        If DataGridView2.RowCount > 0 Then ButtMin.Enabled = True
        tsCustCheckBox(index) = "0"
      End If
    End If
  End Sub

  ''' <summary>
  ''' Flipping the checkbox back fires CheckedChanged again, which restores tsCustCheckBox for this
  ''' attribute and sets bCheckChanged back to False.
  ''' </summary>
  Private Sub ButtDataCancel_Click(sender As Object, e As EventArgs) Handles ButtDataCancel.Click
    'CHECKBOX PAM-STD
    If bCheckChanged = True Then CheckBoxCB.Checked = Not CheckBoxCB.Checked
  End Sub

  Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
    ' Both buttons start disabled. A trimmed match selects that row and enables ButtMin.
    ButtPlus.Enabled = False
    ButtMin.Enabled = False
    Dim iExist As Integer = 0
    For i As Integer = 0 To DataGridView2.RowCount - 1
      If DataGridView2.Item(0, i).Value.ToString.Trim = TextBox1.Text.Trim Then
        'select
        DataGridView2.Item(0, i).Selected = True
        ButtMin.Enabled = True
        iExist = 1
        Exit For
      End If
    Next
    ' After adding "B", sEditNewValue is "B": retyping "B" leaves ButtPlus off, while typing an
    ' absent "C" enables it. Blank text may enable it too, but ButtPlus_Click adds nothing for
    ' blanks.
    If iExist = 0 And sEditNewValue <> TextBox1.Text Then ButtPlus.Enabled = True
  End Sub

End Class

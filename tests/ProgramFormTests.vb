Imports System.Reflection
Imports ProjectAttributesManager

''' <summary>
''' The program's windows, opened as MainMod opens them after start-up, on data laid out as the host
''' stand-in lays it out. Shown without a modal loop; handlers are driven as a click drives them.
''' </summary>
Public Class ProgramFormTests
    Implements IDisposable

    ''' <summary>
    ''' This is the application's PAM folder, where the attribute list is read from.
    ''' </summary>
    Private ReadOnly sAppPam As String = Path.Combine(sMyApplicationPathWBS, "PAM")
    Private ReadOnly sRoot As String = TestData.NewFolder()
    ''' <summary>
    ''' The settings file is deleted in the constructor, so the form opens with its defaults unless
    ''' a test writes the file first (as P2 does).
    ''' </summary>
    Private ReadOnly sPamData As String = Path.Combine(sMyApplicationPathWBS, "PAM", "PAM-Data.xml")
    ''' <summary>
    ''' OpenMainWindow sets this field, and Dispose closes it after each test.
    ''' </summary>
    Private oForm As FormPrjAttr

    ''' <summary>
    ''' MainMod's globals are shared by all tests, so the constructor sets every one the windows
    ''' read, before any form is opened.
    ''' </summary>
    Public Sub New()
        sStdPath = Path.Combine(sRoot, "Std")
        sEtcPath = Path.Combine(sRoot, "Etc")
        sPrgPath = GetType(ProgramFormTests).Assembly.Location
        sActPrjPath = Directory.CreateDirectory(Path.Combine(sRoot, "Prj", "House.prj")).FullName
        Directory.CreateDirectory(Path.Combine(sStdPath, "PAM"))
        sLang = "eng"
        sTradLang = "PAM\PAM_eng.xml"
        sVersionUsed = "2022"
        sUserD2C = "User"
        iDPI = 96
        iActPrjNum = 1
        File.Delete(sPamData)
        ' With three attributes the indexes run from 0 to 2, which matches the iPamMaxAttr = 2 set
        ' in OpenMainWindow. The order is 405, 408, 410.
        File.WriteAllLines(Path.Combine(sAppPam, "PAM_Attr_eng.cyrera"), {"0405 Client", "0408 City", "0410 Phase"})
        ' Each line is the used flag of one attribute; the False makes 408 the only unticked line.
        File.WriteAllLines(Path.Combine(sStdPath, "PAM", "PAM_PAU.cyrera"), {"True", "False", "True"})
        ' These are custom names per line; 408 gets none.
        File.WriteAllLines(Path.Combine(sStdPath, "PAM", "PAM_CAN.cyrera"), {"Owner", "", "Stage"})
        ' This is the value list offered for 405. The blank first line does not become a grid row
        ' in FormData (P4 expects only Council and Town council).
        File.WriteAllLines(Path.Combine(sStdPath, "PAM", "PrjAttrib_405.cyrera"), {"", "Council", "Town council"})
        ' Project 1 gets values for 405 and 408, and each of the three attributes gets a state
        ' row.
        sAttribFileName = TestData.NewDatabase(Path.Combine(sRoot, "Prj"), "405|1|Town council", "408|1|Lyon", "405|0", "408|0", "410|0")
    End Sub

    ''' <summary>What MainMod does from ChargDataTxt to FormPrjAttr.ShowDialog, without the modal loop.</summary>
    Private Sub OpenMainWindow()
        ' This must match the list written in the constructor, because ChargDataTxt and the ReDims
        ' below size their arrays from it: 2 gives three entries.
        iPamMaxAttr = 2
        ChargDataTxt()
        tsAttributes = CType(MyAttrRW.CyreraAttrReadAll(sAttribFileName, iActPrjNum.ToString), String(,))
        LoadDataD2C()
        LoadDataUser()
        ' Each ReDim gives iPamMaxAttr + 1 elements, one per line of the window.
        ReDim tsInitAttribValue(iPamMaxAttr) : ReDim tsD2CAttribValue(iPamMaxAttr) : ReDim tsUserAttribValue(iPamMaxAttr)
        ReDim tsCustAttribName(iPamMaxAttr) : ReDim tsCustCheckBox(iPamMaxAttr) : ReDim tsCustChecked(iPamMaxAttr)
        ReDim tsAttribUsed(iPamMaxAttr) : ReDim tsAttribValue(iPamMaxAttr)
        For i As Integer = 0 To iPamMaxAttr
            tsCustAttribName(i) = MyAttrProj(i).CyreraUserName
            tsCustCheckBox(i) = MyAttrProj(i).CyreraUserCheck
            tsCustChecked(i) = MyAttrProj(i).CyreraUserCheckState
            tsAttribUsed(i) = MyAttrProj(i).CyreraUserUsed
            ' The shown values start from the user set, not the D2C set.
            tsAttribValue(i) = tsUserAttribValue(i)
        Next
        ' The My.Forms default instance is the same one the program's code reaches. Show is used
        ' instead of ShowDialog so the test goes on, and DoEvents lets queued window messages run
        ' before the asserts.
        oForm = ProjectAttributesManager.My.MyProject.Forms.FormPrjAttr
        oForm.Show()
        Application.DoEvents()
    End Sub

    Private Function Setting(sNode As String) As String
        ' The program's own XML reader is used, so the asserts see exactly what the form saved.
        Return CyreraReadXmlPath(Path.Combine(sMyApplicationPathWBS, "PAM"), "PAM-Data.xml", sNode)
    End Function

    Private Sub CallPrivate(sMethod As String, ParamArray oArgs As Object())
        ' Private handlers are invoked with the sender and arguments a real event would pass, for
        ' events that setting a property does not raise.
        GetType(FormPrjAttr).GetMethod(sMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oForm, oArgs)
    End Sub

    Private Function LineOrder() As String()
        ' Line indexes are sorted by their panel's Top, then mapped to their number label. For
        ' example, {"405", "410", "408"} means the 408 panel lies lowest.
        Return Enumerable.Range(0, iPamMaxAttr + 1).OrderBy(Function(i) oForm.MyPanelLine(i).Top).Select(Function(i) oForm.MyLabelNum(i).Text).ToArray
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form and the wait window are default instances shared across tests, so both are
        ' closed or hidden here.
        If oForm IsNot Nothing AndAlso Not oForm.IsDisposed Then oForm.Dispose()
        FormWait.Hide()
    End Sub

    Private ReadOnly Property FormWait As FormWait
        Get
            Return ProjectAttributesManager.My.MyProject.Forms.FormWait
        End Get
    End Property

    <Fact>
    Public Sub P2_MainWindow_ShowsOneLinePerAttributeAndRestoresSizePositionTextSize()
        ' The width is not stored in the file; 1138 is the width the form itself sets at text size
        ' 2 and 96 DPI.
        File.WriteAllText(sPamData, "<XXX><Top>30</Top><Left>40</Left><Height>500</Height><TextSize>2</TextSize></XXX>")
        OpenMainWindow()
        Assert.Equal({30, 40, 500, 1138}, {oForm.Top, oForm.Left, oForm.Height, oForm.Width})
        Assert.True(oForm.RadioButtonA2.Checked)
        Assert.Equal({"Owner", "True", "Town council", "405"}, {oForm.MyTextBoxCustName(0).Text, oForm.MyCheckBoxUsed(0).Checked.ToString, oForm.MyComboBoxValue(0).Text, oForm.MyLabelNum(0).Text})
        ' 408 has no value list, so its value is shown in a text box, and its name comes from the
        ' attribute list.
        Assert.Equal({"City", "Lyon"}, {oForm.MyLabelAllpAttr(1).Text, oForm.MyTextBoxValue(1).Text})
        Assert.StartsWith("Version 1.0", oForm.LabelVersCopy.Text)
    End Sub

    <Fact>
    Public Sub P3_P9_LineEdits_ThenOK_SaveStdPamFilesDatabaseAndPrjAtt()
        OpenMainWindow()
        oForm.MyTextBoxCustName(1).Text = "Town"
        oForm.MyCheckBoxUsed(1).Checked = True
        ' Setting Checked does not raise Click, so the handler is run as a click would run it.
        CallPrivate("MyCheckBoxUsed_Click", oForm.MyCheckBoxUsed(1), EventArgs.Empty)
        oForm.MyComboBoxValue(0).SelectedItem = "Council"
        ' OK writes the custom names and used flags to the Std PAM files, the value to the
        ' database, and a Unicode PrjAtt.dat line in the project folder. iDoLoop stays 0 here,
        ' unlike the text-size change in P8, which sets it to 1.
        oForm.ButtonOK.PerformClick()
        Assert.Equal({"Owner", "Town", "Stage"}, File.ReadAllLines(Path.Combine(sStdPath, "PAM", "PAM_CAN.cyrera")))
        Assert.Equal({"True", "True", "True"}, File.ReadAllLines(Path.Combine(sStdPath, "PAM", "PAM_PAU.cyrera")))
        Assert.Equal("Council", TestData.Query(sAttribFileName, "select attributeValue from ProjectAttributes where attributeID=405 and projectID=1"))
        Assert.Contains("405|Client|Council", File.ReadAllLines(Path.Combine(sActPrjPath, "PrjAtt.dat"), Text.Encoding.Unicode))
        Assert.Equal(0, iDoLoop)
    End Sub

    <Fact>
    Public Sub P5_HeaderClickSortsByNumber_SecondClickReverses_UsedSortsTickedLinesFirst()
        OpenMainWindow()
        ' The window opens with the unticked 408 last.
        Assert.Equal({"405", "410", "408"}, LineOrder())
        CallPrivate("DataSortCol", oForm.ColNum.Index, 0)
        Assert.Equal({"405", "408", "410"}, LineOrder())
        ' A second click on the same column reverses the order.
        CallPrivate("DataSortCol", oForm.ColNum.Index, 0)
        Assert.Equal({"410", "408", "405"}, LineOrder())
        CallPrivate("DataSortCol", oForm.ColUsed.Index, 0)
        ' After the number sort, sorting on Used still puts the unticked 408 last.
        Assert.Equal("408", LineOrder().Last)
    End Sub

    <Fact>
    Public Sub P6_P7_P13_ShowHideBoxes_DataSetSwitch_AndMovesAreSavedInPamData()
        OpenMainWindow()
        ' Setting these two boxes is enough to save HideName and HideEdit at once. For CheckBox3
        ' and the D2C box below, the test also drives the handler.
        oForm.CheckBox1.Checked = True
        oForm.CheckBox2.Checked = True
        Assert.Equal({"True", "True"}, {Setting("HideName"), Setting("HideEdit")})
        Assert.False(oForm.MyLabelAllpAttr(0).Visible)
        oForm.CheckBox3.Checked = True
        CallPrivate("CheckBox3_CheckedChanged", oForm.CheckBox3, EventArgs.Empty)
        Assert.Equal("True", Setting("ShowUnus"))
        oForm.CheckBoxUserDRAMELOR.Checked = True
        CallPrivate("CheckBoxUserDRAMELOR_CheckedChanged", oForm.CheckBoxUserDRAMELOR, EventArgs.Empty)
        Assert.Equal({"D2C", "D2C"}, {sUserD2C, Setting("UsedAttributes")})
        Assert.False(oForm.MyCheckBoxUsed(0).Checked)
        Assert.Equal("Owner", MyAttrProj(0).CyreraUserName)
        ' Moving the form saves Top immediately, without waiting for OK.
        oForm.Top = 77
        Assert.Equal("77", Setting("Top"))
    End Sub

    <Fact>
    Public Sub P8_P10_P11_TextSizeReopens_CancelRestoresPamSave_HelpWithoutManual()
        Directory.CreateDirectory(Path.Combine(sStdPath, "PAM", "PAMSAVE"))
        ' PAMSAVE holds the copy that Cancel restores: one PAM_CAN.cyrera whose content is
        ' "Saved".
        File.WriteAllText(Path.Combine(sStdPath, "PAM", "PAMSAVE", "PAM_CAN.cyrera"), "Saved")
        OpenMainWindow()
        ' No manual exists under the test folders, and the click is expected to return without
        ' throwing.
        oForm.ButtonHelp.PerformClick()
        File.WriteAllText(Path.Combine(sStdPath, "PAM", "Extra.cyrera"), "new")
        oForm.ButtonCancel.PerformClick()
        ' Cancel removes every file written to PAM after opening (Extra, PAM_PAU, PrjAttrib_405),
        ' leaving only the restored copy.
        Assert.Equal({"PAM_CAN.cyrera"}, Directory.GetFiles(Path.Combine(sStdPath, "PAM")).Select(Function(s) Path.GetFileName(s)).ToArray)
        Assert.Equal("Saved", File.ReadAllText(Path.Combine(sStdPath, "PAM", "PAM_CAN.cyrera")))
        oForm.RadioButtonA3.PerformClick()
        ' Changing the text size saves it, sets iDoLoop to 1 and disposes the window.
        Assert.Equal({"3", "1"}, {Setting("TextSize"), iDoLoop.ToString})
        Assert.True(oForm.IsDisposed)
        ' iDoLoop is shared, so it is reset for the tests that follow.
        iDoLoop = 0
    End Sub

    <Fact>
    Public Sub P12_Customisation_TitleLogoUserSetHiddenHostColumnSortAndGridOff()
        Directory.CreateDirectory(Path.Combine(sStdPath, "PAM", "PAMCUST"))
        ' The five lines are title, logo file, "hide", "5" and "no". The second half of this test
        ' shows that dropping the last two lines re-enables the grid and changes the order.
        File.WriteAllLines(Path.Combine(sStdPath, "PAM", "PAMCUST", "PAMCustData.cyrera"), {"Studio", "logo.png", "hide", "5", "no"})
        Using oLogo As New System.Drawing.Bitmap(120, 60)
            oLogo.Save(Path.Combine(sStdPath, "PAM", "PAMCUST", "logo.png"))
        End Using
        ' Native image loading gets the Windows path as it is: the start script's link, made here.
        Process.Start(New ProcessStartInfo("ln", "-s """ & Path.Combine(sStdPath, "PAM", "PAMCUST", "logo.png") & """ """ & sStdPath & "\PAM\PAMCUST\logo.png""") With {.UseShellExecute = False}).WaitForExit()
        ' This is set to D2C to show that the customisation forces it back to "User" and hides the
        ' D2C box.
        sUserD2C = "D2C"
        OpenMainWindow()
        Assert.EndsWith(" for Studio", oForm.Text)
        ' The picture box takes its width from the 120-pixel bitmap.
        Assert.Equal(120, oForm.PictureBoxPAM.Width)
        Assert.Equal({"User", "False", "False", "False"}, {sUserD2C, oForm.CheckBoxUserDRAMELOR.Visible.ToString, oForm.DataGridView1.Enabled.ToString, oForm.MyLabelAllpAttr(0).Visible.ToString})
        Assert.Equal({"405", "408", "410"}, LineOrder())
        ' A file of three lines (title, logo, hide) opens the window too, sorted on column 1.
        oForm.Dispose()
        File.WriteAllLines(Path.Combine(sStdPath, "PAM", "PAMCUST", "PAMCustData.cyrera"), {"Studio", "logo.png", "hide"})
        OpenMainWindow()
        Assert.Equal({"True", "False"}, {oForm.DataGridView1.Enabled.ToString, oForm.MyLabelAllpAttr(0).Visible.ToString})
        Assert.Equal({"408", "405", "410"}, LineOrder())
    End Sub

    <Fact>
    Public Sub P4_EditDialog_AddsRefusesDuplicatesRemovesWritesListAndCancelUndoesFlag()
        OpenMainWindow()
        ' FormData reads which value list to edit from these shared globals, so they are set
        ' before it opens.
        sAllpAttribNum = "405"
        iTagEdited = 0
        Using oData As New FormData
            oData.Show()
            Assert.Equal({"Council", "Town council"}, oData.DataGridView2.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray)
            Assert.Equal("Council", oData.TextBox1.Text)
            ' ButtMin removes the selected row, Council. Mayor is then added once, and the second
            ' add is refused as a duplicate, so two rows remain.
            oData.ButtMin.PerformClick()
            oData.TextBox1.Text = "Mayor"
            oData.ButtPlus.PerformClick()
            oData.TextBox1.Text = "Mayor"
            oData.ButtPlus.PerformClick()
            Assert.Equal(2, oData.DataGridView2.RowCount)
            oData.ButtDataOK.PerformClick()
            ' The written list keeps the leading blank line.
            Assert.Equal({"", "Mayor", "Town council"}, File.ReadAllLines(Path.Combine(sStdPath, "PAM", "PrjAttrib_405.cyrera")))
            oData.CheckBoxCB.Checked = True
            ' Ticking CheckBoxCB changes entry 0, the 405 line, at once.
            Assert.Equal("1", tsCustCheckBox(0))
            oData.ButtDataCancel.PerformClick()
            ' Cancel puts the flag back to "0".
            Assert.Equal("0", tsCustCheckBox(0))
        End Using
    End Sub

End Class

Imports ProjectAttributesManager

''' <summary>
''' The program's jobs through MainMod, cyreraTools and its ClAttrRW, on data laid out as the host
''' stand-in lays it out. MainMod's state is shared, so each test sets what it reads.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' This is the application's PAM folder, holding the PAM_Attr.cyrera template and the generated
    ''' PAM_Attr_eng.cyrera.
    ''' </summary>
    Private ReadOnly sAppPam As String = Path.Combine(sMyApplicationPathWBS, "PAM")
    Private ReadOnly sRoot As String = TestData.NewFolder()

    Public Sub New()
        sStdPath = Path.Combine(sRoot, "Std")
        sEtcPath = Path.Combine(sRoot, "Etc")
        Directory.CreateDirectory(Path.Combine(sStdPath, "PAM"))
        sLang = "eng"
        sVersionUsed = "2022"
        ' -1 means no attributes until a test sets the count or AttribList builds the list (P1
        ' checks that it does).
        iPamMaxAttr = -1
    End Sub

    ''' <summary>Host definitions for every number of the shipped PAM_Attr.cyrera template.</summary>
    Private Sub WriteHostDefinitions()
        Dim tsDef As New List(Of String)
        For Each sLine As String In File.ReadAllLines(Path.Combine(sAppPam, "PAM_Attr.cyrera"))
            ' A template line "0405 Client" becomes "405|Host Client|65536": CInt drops the
            ' leading zeros, and Substring(5) skips the four digits and the separator.
            tsDef.Add(CInt(sLine.Substring(0, 4)) & "|Host " & sLine.Substring(5) & "|65536")
        Next
        ' Both extra ids lie outside the template. Only 420, with its different third field,
        ' reaches the list; 430 never does (P1 asserts this).
        tsDef.Add("420|Storeys|65540")
        tsDef.Add("430|Internal key|4")
        TestData.WriteDefinitions(Path.Combine(sEtcPath, "Xml", "AttributeDefinitionCollectionAllplan_en.xml"), tsDef.ToArray)
        ' The local definitions file is placed under Std, while the host definitions go under Etc.
        TestData.WriteDefinitions(Path.Combine(sStdPath, "Xml", "AttributeDefinitionCollectionLocal_en.xml"), "1500|Site manager|2162688")
    End Sub

    <Fact>
    Public Sub P1_AttribList_FromHostXml_NamesTemplateLinesAppendsExtraAndLocalDefinitions()
        WriteHostDefinitions()
        cyreraTools.AttribList()
        Dim tsOut As String() = File.ReadAllLines(Path.Combine(sAppPam, "PAM_Attr_eng.cyrera"))
        ' Template lines keep the template order and the space separator, and take the host's
        ' name.
        Assert.Equal("0405 Host Client", tsOut(0))
        ' Extra host definitions are appended with a tab separator, and the local ones come after
        ' them.
        Assert.Equal("0420" & vbTab & "Storeys", tsOut(tsOut.Length - 2))
        Assert.Equal("1500" & vbTab & "Site manager", tsOut(tsOut.Length - 1))
        Assert.DoesNotContain(tsOut, Function(s) s.Contains("Internal key"))
        ' AttribList leaves iPamMaxAttr at the last index of the written list.
        Assert.Equal(tsOut.Length - 1, iPamMaxAttr)
        File.Delete(Path.Combine(sStdPath, "Xml", "AttributeDefinitionCollectionLocal_en.xml"))
        ' Without the local file, the list ends with the last host extra.
        cyreraTools.AttribList()
        Assert.Equal("0420" & vbTab & "Storeys", File.ReadAllLines(Path.Combine(sAppPam, "PAM_Attr_eng.cyrera")).Last)
    End Sub

    <Fact>
    Public Sub AttribList_Before2011_ReadsNamesFromAttrib000AndLeavesUnmatchedLinesEmpty()
        sVersionUsed = "2010"
        ' Two header lines come first. The data line is the id padded to 57 characters, then seven
        ' characters, then the name.
        File.WriteAllLines(Path.Combine(sStdPath, "attrib.000"), {"header", "header", "00406".PadRight(57) & "##12345Architect 2010"})
        cyreraTools.AttribList()
        Dim tsOut As String() = File.ReadAllLines(Path.Combine(sAppPam, "PAM_Attr_eng.cyrera"))
        ' Template 405 has no line in attrib.000, so its output line is empty. 406 is found and
        ' written with its four-digit number.
        Assert.Equal("", tsOut(0))
        Assert.Equal("0406 Architect 2010", tsOut(1))
    End Sub

    <Fact>
    Public Sub P1_ChargDataTxt_JoinsNamesWithUserAndD2CSets()
        WriteHostDefinitions()
        cyreraTools.AttribList()
        File.WriteAllLines(Path.Combine(sStdPath, "PAM", "PAM_CAN.cyrera"), {"Owner"})
        ' "true" in lower case still reads as used. The second line makes 406 unused.
        File.WriteAllLines(Path.Combine(sStdPath, "PAM", "PAM_PAU.cyrera"), {"true", "False"})
        ' The D2C names file starts with an empty line, so only the second attribute, 406, gets a
        ' D2C name.
        File.WriteAllLines(Path.Combine(sStdPath, "PAM", "PAM_CAND2C.cyrera"), {"", "D2C architect"})
        ChargDataTxt()
        Assert.Equal(405, MyAttrProj(0).CyreraAttrNum)
        Assert.Equal("Host Client", MyAttrProj(0).CyreraAllplanName)
        Assert.Equal("Owner", MyAttrProj(0).CyreraUserName)
        Assert.True(MyAttrProj(0).CyreraUserUsed)
        Assert.False(MyAttrProj(1).CyreraUserUsed)
        Assert.Equal("D2C architect", MyAttrProj(1).CyreraD2CName)
        ' The last entry is the local definition appended after the host ones.
        Assert.Equal(1500, MyAttrProj(iPamMaxAttr).CyreraAttrNum)
    End Sub

    <Fact>
    Public Sub LoadDataUser_PadsShortFilesWithNothingAndResetsMissingOnesInPlace()
        ' The count is set directly, so the loaders expect three entries.
        iPamMaxAttr = 2
        tsUserAttribUsed = {"True", "True", "True"}
        File.WriteAllLines(Path.Combine(sStdPath, "PAM", "PAM_CAN.cyrera"), {"A"})
        LoadDataUser()
        ' A one-line file is padded with Nothing up to index 2.
        Assert.Equal({"A", Nothing, Nothing}, tsUserCustAttribName)
        ' PAM_PAU.cyrera is absent, so the existing array is reset to "False" entry by entry.
        Assert.Equal({"False", "False", "False"}, tsUserAttribUsed)
        File.WriteAllLines(Path.Combine(sStdPath, "PAM", "PAM_CHKD2C.cyrera"), {"1", "0", "1", "1"})
        LoadDataD2C()
        ' The fourth line of the file is beyond iPamMaxAttr and is ignored.
        Assert.Equal({"1", "0", "1"}, tsD2CCustCheckBox)
    End Sub

    <Fact>
    Public Sub P7_ChangeDataToD2C_SavesShownUserSetAndLoadsD2CSet_ChangeDataToUserSwapsBack()
        ' A one-attribute state is built by hand. The form's control arrays are replaced with
        ' single controls, and the form is never shown.
        MyAttrProj = {New ClAttrProj With {.CyreraD2CName = "d2c name", .CyreraD2CUsed = False, .CyreraD2CCheck = "1"}}
        tsD2CAttribValue = {"d2c value"}
        tsUserAttribValue = {""}
        tsCustAttribName = {"user name"}
        tsCustCheckBox = {"0"}
        tsCustChecked = {"0"}
        tsAttribUsed = {"True"}
        tsAttribValue = {""}
        Dim oForm As FormPrjAttr = ProjectAttributesManager.My.MyProject.Forms.FormPrjAttr
        oForm.MyComboBoxValue = {New ComboBox With {.Text = "user value"}}
        oForm.MyTextBoxValue = {New TextBox With {.Text = "unused text"}}
        ' The user name and used flag go from the shown arrays into MyAttrProj, and the value is
        ' taken from the combo box, not the text box. The D2C name, check and used flag then fill
        ' the shown arrays, and the D2C value is put into the combo box.
        ChangeDataToD2C()
        Assert.Equal("user name", MyAttrProj(0).CyreraUserName)
        Assert.True(MyAttrProj(0).CyreraUserUsed)
        Assert.Equal("user value", tsUserAttribValue(0))
        Assert.Equal({"d2c name", "1", "False", "d2c value"}, {tsCustAttribName(0), tsCustCheckBox(0), tsAttribUsed(0), tsAttribValue(0)})
        Assert.Equal("d2c value", oForm.MyComboBoxValue(0).Text)
        oForm.MyTextBoxValue(0).Text = "typed in d2c"
        ChangeDataToUser()
        ' Going back, the D2C value is taken from the text box. The user set returns to the
        ' arrays.
        Assert.Equal("typed in d2c", tsD2CAttribValue(0))
        Assert.Equal({"user name", "True", "user value"}, {tsCustAttribName(0), tsAttribUsed(0), tsAttribValue(0)})
    End Sub

    <Fact>
    Public Sub P1_P9_CyreraAttrReadAll_ThenWriteAll_UpdatesInsertsAndMirrorsToPrjAtt()
        Dim sDb As String = TestData.NewDatabase(sRoot, "405|7|Town council", "406|8|Other project")
        MyAttrProj = {New ClAttrProj With {.CyreraAttrNum = 405, .CyreraAllplanName = "Client"}, New ClAttrProj With {.CyreraAttrNum = 406, .CyreraAllplanName = "Architect"}}
        iPamMaxAttr = 1
        Dim tsRead As String(,) = CType(MyAttrRW.CyreraAttrReadAll(sDb, "7"), String(,))
        ' The ids come from MyAttrProj. 406 has no project 7 row, so it reads as "", while its
        ' project 8 value is never taken.
        Assert.Equal({"405", "Town council", "406", ""}, {tsRead(0, 0), tsRead(1, 0), tsRead(0, 1), tsRead(1, 1)})
        Dim sPrj As String = Directory.CreateDirectory(Path.Combine(sRoot, "House.prj")).FullName
        File.WriteAllLines(Path.Combine(sPrj, "PrjAtt.dat"), {"Version 3", "405|Client|Town council"}, Text.Encoding.Unicode)
        ' The new values come first, then the old ones. 405 is updated and 406 is inserted. The
        ' existing PrjAtt line is rewritten, and 406 is appended with its name from MyAttrProj.
        MyAttrRW.CyreraAttrWriteAll(sDb, "7", {"City council", "Studio"}, {"Town council", ""}, "eng", sPrj)
        Assert.Equal("City council", TestData.Query(sDb, "select attributeValue from ProjectAttributes where attributeID=405 and projectID=7"))
        Assert.Equal("Studio", TestData.Query(sDb, "select attributeValue from ProjectAttributes where attributeID=406 and projectID=7"))
        Assert.Equal("Other project", TestData.Query(sDb, "select attributeValue from ProjectAttributes where attributeID=406 and projectID=8"))
        Assert.Equal({"Version 3", "405|Client|City council", "406|Architect|Studio"}, File.ReadAllLines(Path.Combine(sPrj, "PrjAtt.dat"), Text.Encoding.Unicode))
        ' An old file, ANSI without a byte order mark, gets the header and keeps its lines.
        File.WriteAllLines(Path.Combine(sPrj, "PrjAtt.dat"), {"405|Client|Town council"}, Text.Encoding.ASCII)
        ' Only 405 changes; 406's new and old values are both "Studio", so it is not mirrored. The
        ' headerless file gets "Version 3" and is read back as Unicode.
        MyAttrRW.CyreraAttrWriteAll(sDb, "7", {"Mayor", "Studio"}, {"City council", "Studio"}, "eng", sPrj)
        Assert.Equal({"Version 3", "405|Client|Mayor"}, File.ReadAllLines(Path.Combine(sPrj, "PrjAtt.dat"), Text.Encoding.Unicode))
    End Sub

    <Fact>
    Public Sub P14_WriteOne_ReadOne_PrjAttReadAll()
        Dim sDb As String = TestData.NewDatabase(sRoot)
        File.WriteAllLines(Path.Combine(sAppPam, "PAM_Attr_eng.cyrera"), {"0408 City"})
        Dim sPrj As String = Directory.CreateDirectory(Path.Combine(sRoot, "House.prj")).FullName
        ' The mirror name "City" comes from the one-line list written above; PrjAttReadAll returns
        ' only id and value.
        Assert.Equal("1", MyAttrRW.CyreraAttrWriteOne(sDb, "7", "408", "Lyon", "eng", sPrj))
        Assert.Equal("1", MyAttrRW.CyreraAttrWriteOne(sDb, "7", "408", "Paris", "eng", sPrj))
        Assert.Equal("Paris", MyAttrRW.CyreraAttrReadOne(sDb, "7", "408"))
        ' The second write updated the first row, so the table still holds one row.
        Assert.Equal("1", TestData.Query(sDb, "select count(*) from ProjectAttributes"))
        Dim tsAll As String(,) = CType(MyAttrRW.CyreraPrjAttReadAll(Path.Combine(sPrj, "PrjAtt.dat")), String(,))
        Assert.Equal({"408", "Paris"}, {tsAll(0, 0), tsAll(1, 0)})
        Assert.Equal(0, tsAll.GetUpperBound(1))
    End Sub

    <Fact>
    Public Sub CyreraPrjAttWriteOne_InsertsHeaderUpdatesFirstMatchOnlyAndStartsNewFiles()
        Dim sFile As String = Path.Combine(sRoot, "PrjAtt.dat")
        File.WriteAllLines(sFile, {"12|Name|a|extra", "1|One|x", "12|Name|b"}, Text.Encoding.Unicode)
        ' This works as the dalleRel version does, but with a "Version 3" header and a Unicode
        ' file. Updating the first 12 returns "1", and appending 2 returns "".
        Assert.Equal("1", MyAttrRW.CyreraPrjAttWriteOne(sFile, "12", "Ignored", "new"))
        Assert.Equal("", MyAttrRW.CyreraPrjAttWriteOne(sFile, "2", "Two", "y"))
        Assert.Equal({"Version 3", "12|Name|new", "1|One|x", "12|Name|b", "2|Two|y"}, File.ReadAllLines(sFile, Text.Encoding.Unicode))
        Dim sNew As String = Path.Combine(sRoot, "new.dat")
        ' A new file is created with the header, and the call returns "".
        Assert.Equal("", MyAttrRW.CyreraPrjAttWriteOne(sNew, "5", "Five", "v"))
        Assert.Equal({"Version 3", "5|Five|v"}, File.ReadAllLines(sNew, Text.Encoding.Unicode))
    End Sub

End Class

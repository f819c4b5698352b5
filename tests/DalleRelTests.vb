''' <summary>
''' dalleRel.ClAttrRW on real database and PrjAtt.dat files. Its attribute list PAM_Attr_eng.cyrera
''' lies beside the caller, here the test output folder.
''' </summary>
Public Class DalleRelTests

    ''' <summary>
    ''' One reader serves every call in a test; it keeps no data of its own between calls, because
    ''' each call is given the database or file path it works on.
    ''' </summary>
    Private ReadOnly RW As New dalleRel.ClAttrRW
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a new folder, and databases and
    ''' PrjAtt.dat files never carry over from one test to another.
    ''' </summary>
    Private ReadOnly sRoot As String = TestData.NewFolder()
    ''' <summary>
    ''' The House.prj folder is the project path that WriteOne mirrors into; it starts empty, so the
    ''' first mirrored write creates PrjAtt.dat there.
    ''' </summary>
    Private ReadOnly sPrj As String = Directory.CreateDirectory(Path.Combine(sRoot, "House.prj")).FullName

    Public Sub New()
        ' The list is rewritten on every construction, so each test sees the same three entries.
        ' D1 shows that the four-digit numbers come back without their leading zeros, so "0007"
        ' becomes "7".
        File.WriteAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PAM_Attr_eng.cyrera"), {"0007 Seven", "0405 Client", "0408 City"})
    End Sub

    <Fact>
    Public Sub D1_ReadAll_TakesIdsFromListAndValuesAndStatesFromDatabase()
        ' Rows of the form "id|project|value" go to ProjectAttributes, and rows of the form
        ' "id|state" go to ProjectMasterAttributes2 (D3 and D5 count those tables). Here only 405
        ' has a value for project 3; the "Other" row belongs to project 4.
        Dim sDb As String = TestData.NewDatabase(sRoot, "405|3|Town council", "405|4|Other", "7|1", "405|0")
        ' Row 0 holds the ids in list order, row 1 the project 3 value and row 2 the state.
        ' Tracing 405 gives "405", "Town council", "0", and 408 has no rows at all, so both of its
        ' cells stay Nothing.
        Dim ts As String(,) = CType(RW.cyreraAttrReadAll(sDb, "3", "eng"), String(,))
        Assert.Equal({"7", "405", "408"}, {ts(0, 0), ts(0, 1), ts(0, 2)})
        Assert.Equal({Nothing, "Town council", Nothing}, {ts(1, 0), ts(1, 1), ts(1, 2)})
        Assert.Equal({"1", "0", Nothing}, {ts(2, 0), ts(2, 1), ts(2, 2)})
        Assert.Equal("Town council", RW.cyreraAttrReadOne(sDb, "3", "405"))
        ' 405 already has a state row, so the change succeeds and returns "1", the same result D5
        ' checks in more detail.
        Assert.Equal("1", RW.cyreraAttrStateChange(sDb, "405", "1", "eng"))
    End Sub

    <Fact>
    Public Sub D2_ReadOne_ReturnsTheStoredValueOrEmpty()
        Dim sDb As String = TestData.NewDatabase(sRoot, "408|3|Lyon")
        Assert.Equal("Lyon", RW.cyreraAttrReadOne(sDb, "3", "408"))
        ' For a project without a row, ReadOne gives an empty string, whereas ReadAll leaves
        ' Nothing in the same place.
        Assert.Equal("", RW.cyreraAttrReadOne(sDb, "4", "408"))
    End Sub

    <Fact>
    Public Sub D3_WriteOne_InsertsThenUpdatesAndMirrorsKnownNamesToPrjAtt()
        Dim sDb As String = TestData.NewDatabase(sRoot, "408|4|Other project")
        ' The first write inserts a row and the second replaces its value; both return "1". The
        ' count of 2 includes the untouched project 4 row, and the mirror line is updated in
        ' place, not appended a second time.
        Assert.Equal("1", RW.cyreraAttrWriteOne(sDb, "3", "408", "Lyon", "eng", sPrj))
        Assert.Equal("1", RW.cyreraAttrWriteOne(sDb, "3", "408", "Paris", "eng", sPrj))
        Assert.Equal("2", TestData.Query(sDb, "select count(*) from ProjectAttributes"))
        Assert.Equal("Paris", TestData.Query(sDb, "select attributeValue from ProjectAttributes where projectID=3"))
        Assert.Equal({"Version 1", "408|City|Paris"}, File.ReadAllLines(Path.Combine(sPrj, "PrjAtt.dat")))
    End Sub

    <Fact>
    Public Sub WriteOne_SkipsTheMirrorForPassEmptyPathOrUnknownName()
        Dim sDb As String = TestData.NewDatabase(sRoot)
        ' "<PASS>" and an empty path skip the mirror, and id 999 is absent from the list, so no
        ' name can be mirrored. No PrjAtt.dat appears, yet all three values still reach the
        ' database.
        RW.cyreraAttrWriteOne(sDb, "3", "408", "Lyon", "eng", "<PASS>")
        RW.cyreraAttrWriteOne(sDb, "3", "405", "Council", "eng", "")
        Assert.Equal("1", RW.cyreraAttrWriteOne(sDb, "3", "999", "x", "eng", sPrj))
        Assert.False(File.Exists(Path.Combine(sPrj, "PrjAtt.dat")))
        Assert.Equal("3", TestData.Query(sDb, "select count(*) from ProjectAttributes"))
    End Sub

    <Fact>
    Public Sub D4_PrjAttWriteOne_InsertsHeaderUpdatesFirstMatchOnly_ReadAllReadsBack()
        Dim sFile As String = Path.Combine(sPrj, "PrjAtt.dat")
        ' The file starts without a header, and its first line carries an extra fourth field.
        File.WriteAllLines(sFile, {"12|Name|a|extra", "1|One|x", "12|Name|b"})
        ' Only the first line for 12 is rewritten. It keeps its stored name "Name", ignores the
        ' name passed in, drops the extra field and returns "1". Adding the unknown 2 appends a
        ' line and returns "". The header is put on top.
        Assert.Equal("1", RW.cyreraPrjAttWriteOne(sFile, "12", "Ignored", "new"))
        Assert.Equal("", RW.cyreraPrjAttWriteOne(sFile, "2", "Two", "y"))
        Assert.Equal({"Version 1", "12|Name|new", "1|One|x", "12|Name|b", "2|Two|y"}, File.ReadAllLines(sFile))
        ' ReadAll skips the header and builds two rows, id and value, with one column per data
        ' line, so four lines give an upper bound of 3.
        Dim ts As String(,) = CType(RW.cyreraPrjAttReadAll(sFile), String(,))
        Assert.Equal(3, ts.GetUpperBound(1))
        Assert.Equal({"12", "new", "2", "y"}, {ts(0, 0), ts(1, 0), ts(0, 3), ts(1, 3)})
    End Sub

    <Fact>
    Public Sub PrjAttWriteOne_KeepsAnExistingHeaderAndStartsANewFile()
        Dim sFile As String = Path.Combine(sPrj, "PrjAtt.dat")
        ' A header with a leading space and a lower-case "v" is still taken as the header: it is
        ' rewritten as "Version 1" and not doubled.
        File.WriteAllLines(sFile, {" version 1", "3|Three|c"})
        RW.cyreraPrjAttWriteOne(sFile, "3", "Three", "d")
        Assert.Equal({"Version 1", "3|Three|d"}, File.ReadAllLines(sFile))
        Dim sNew As String = Path.Combine(sPrj, "New.dat")
        ' A missing file is created with the header followed by the new line.
        RW.cyreraPrjAttWriteOne(sNew, "5", "Five", "v")
        Assert.Equal({"Version 1", "5|Five|v"}, File.ReadAllLines(sNew))
    End Sub

    <Fact>
    Public Sub D5_StateChange_SetsTheStateOfAnExistingAttributeOnly()
        Dim sDb As String = TestData.NewDatabase(sRoot, "405|0", "406|0")
        Assert.Equal("1", RW.cyreraAttrStateChange(sDb, "405", "1", "eng"))
        Assert.Equal("1", TestData.Query(sDb, "select attributeState from ProjectMasterAttributes2 where attributeID=405"))
        Assert.Equal("0", TestData.Query(sDb, "select attributeState from ProjectMasterAttributes2 where attributeID=406"))
        ' Attribute 407 has no state row, so the call adds none and the count stays at the two
        ' rows seeded above.
        RW.cyreraAttrStateChange(sDb, "407", "1", "eng")
        Assert.Equal("2", TestData.Query(sDb, "select count(*) from ProjectMasterAttributes2"))
    End Sub

End Class

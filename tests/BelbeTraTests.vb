''' <summary>
''' belbeTra.ClassCF as a caller of the family uses it: its application folder is the test output
''' folder, where the stand-ins repo.dll, Nem_Report.exe and AllsaveTimer.exe lie too.
''' </summary>
Public Class BelbeTraTests

    ''' <summary>
    ''' xUnit makes a new instance for each Fact, so every test gets its own sDir and runs the
    ''' constructor again.
    ''' </summary>
    Private ReadOnly CF As New belbeTra.ClassCF
    ''' <summary>
    ''' Only a trailing "/" is trimmed from the base directory, so a Windows path keeps its closing
    ''' backslash.
    ''' </summary>
    Private ReadOnly sApp As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    Private ReadOnly sDir As String = TestData.NewFolder()

    ''' <summary>
    ''' The current folder is reset for every test, because relative names such as repo.dll and
    ''' Test-Data.xml resolve against it, and B10 moves it to sDir.
    ''' </summary>
    Public Sub New()
        Directory.SetCurrentDirectory(sApp)
        Directory.CreateDirectory(Path.Combine(sApp, "DataTemp"))
    End Sub

    <Fact>
    Public Sub B1_WriteXmlPath_CreatesFileThenUpdatesNode_ReadXmlPathReadsItBack()
        ' LANG is written twice to check that an existing node is updated in place. A missing node
        ' reads back as "...", and deleting it a second time returns "Error".
        CF.cyreraWriteXmlPath(sDir, "Data.xml", "LANG", "FRA")
        CF.cyreraWriteXmlPath(sDir, "Data.xml", "LANG", "ENG")
        CF.cyreraWriteXmlPath(sDir, "Data.xml", "Top", "12")
        Assert.Equal("ENG", CF.cyreraReadXmlPath(sDir, "Data.xml", "LANG"))
        Assert.Equal("12", CF.cyreraReadXmlPath(sDir, "Data.xml", "Top"))
        Assert.Equal("...", CF.cyreraReadXmlPath(sDir, "Data.xml", "Missing"))
        Assert.Equal("OK", CF.cyreraDelNodeXmlPath(sDir, "Data.xml", "Top"))
        Assert.Equal("...", CF.cyreraReadXmlPath(sDir, "Data.xml", "Top"))
        Assert.Equal("Error", CF.cyreraDelNodeXmlPath(sDir, "Data.xml", "Top"))
        ' "[line]" in a stored value comes back as CRLF.
        CF.cyreraWriteXml("Test-Data.xml", "Note", "a[line]b")
        Assert.Equal("a" & vbCrLf & "b", CF.cyreraReadXml("Test-Data.xml", "Note"))
    End Sub

    <Fact>
    Public Sub B2_FindLang_TakesDataXmlThenFallsBackToTheEngThenFraFile()
        ' A LANG value in the -Data.xml file wins. Once that file is gone, a LangTest_fra.xml file
        ' alone gives FRA. For Allsave, the file AllExe_eng.xml gives ENG.
        CF.cyreraWriteXml("LangTest-Data.xml", "LANG", "DEU")
        Assert.Equal("DEU", CF.cyreraFindLang("LangTest"))
        File.Delete(Path.Combine(sApp, "LangTest-Data.xml"))
        File.WriteAllText(Path.Combine(sApp, "LangTest_fra.xml"), "<x/>")
        Assert.Equal("FRA", CF.cyreraFindLang("LangTest"))
        File.WriteAllText(Path.Combine(sApp, "AllExe_eng.xml"), "<x/>")
        Assert.Equal("ENG", CF.cyreraFindLang("Allsave"))
    End Sub

    <Fact>
    Public Sub B2_RegistryLanguageDpiAndWow6432Node()
        ' The registry holds "fra" in lowercase and it is read back as FRA. A version with no key,
        ' here 1998, gives "".
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Nemetschek\Allplan\1999.0\Settings", "Language", "fra")
        Assert.Equal("FRA", CF.cyreraAllplanLang("1999"))
        Assert.Equal("", CF.cyreraAllplanLang("1998"))
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Control Panel\Desktop\WindowMetrics", "AppliedDPI", 96, Microsoft.Win32.RegistryValueKind.DWord)
        Assert.Equal(96, CF.cyreraDPI())
        ' A tool with no registry entry gets the Wow6432Node suffix.
        Assert.Equal("\Wow6432Node", CF.cyreraIs64bits("NoSuchTool", "Reg"))
    End Sub

    <Fact>
    Public Sub B3_ReadXmlInfUpd_TurnsTheUpdateListIntoATable()
        Directory.CreateDirectory(Path.Combine(sApp, "DT"))
        ' The Update children File, Name, Install, Version, Compar and Target map to rows 0 to 5.
        ' Column 0 holds Info (Prod, Name) and columns 1 and 2 hold one Update each.
        File.WriteAllText(Path.Combine(sApp, "DT", "Upd.xml"), "<NemNU><Info><Prod>P1</Prod><Name>Tool</Name></Info>" &
            "<Update><File>a.dll</File><Name>A</Name><Install>1</Install><Version>2.0</Version><Compar>&gt;</Compar><Target>Prg</Target></Update>" &
            "<Update><File>b.xml</File><Name>B</Name><Install>0</Install><Version>1.1</Version><Compar>=</Compar><Target>Std</Target></Update></NemNU>")
        Dim ts As String(,) = CType(CF.cyreraReadXmlInfUpd("Upd.xml"), String(,))
        ' An upper bound of 2 means three columns: Info plus two updates. ts(5,1) is the first
        ' Target and ts(3,2) the second Version.
        Assert.Equal(2, ts.GetUpperBound(1))
        Assert.Equal({"P1", "Tool", "a.dll", "Prg", "b.xml", "1.1"}, {ts(0, 0), ts(1, 0), ts(0, 1), ts(5, 1), ts(0, 2), ts(3, 2)})
        File.WriteAllText(Path.Combine(sApp, "DT", "Other.xml"), "<Other><Info><Prod>P1</Prod></Info></Other>")
        ' A root other than NemNU leaves only the Info column.
        Assert.Equal(0, CType(CF.cyreraReadXmlInfUpd("Other.xml"), String(,)).GetUpperBound(1))
    End Sub

    <Fact>
    Public Sub B4_CallDll_CallsASharedMethodByReflection_UnfoundOtherwise()
        ' none.cyrera does not exist, so the report counts 0 lines. A missing type, a missing dll
        ' and the _N call each give "<Unfound>".
        Assert.StartsWith("Key: App 2 (eng), 0 lines in none.cyrera", CF.cyreraCallDll_P("repo.dll", "StartRep", "sUpReport", {"App", "2", "eng", "Key", "none.cyrera"}))
        Assert.Equal("<Unfound>", CF.cyreraCallDll_P("repo.dll", "NoModule", "sUpReport", {"x"}))
        Assert.Equal("<Unfound>", CF.cyreraCallDll_P("missing.dll", "StartRep", "sUpReport", {"x"}))
        Assert.Equal("<Unfound>", CF.cyreraCallDll_N("repo.dll", "StartRep", "sUpReport"))
    End Sub

    <Fact>
    Public Sub B5_CopyDir_CopiesTheTree_AndReportsMissingSourceInUseAndErrors()
        ' The return codes are 1 for a copied tree, 2 for a missing source, 3 when a file sits
        ' where the target folder goes, and 0 for a path holding a NUL character.
        Dim sSource As String = Path.Combine(sDir, "src")
        Directory.CreateDirectory(Path.Combine(sSource, "sub"))
        File.WriteAllText(Path.Combine(sSource, "sub", "f.txt"), "x")
        Assert.Equal(1, CF.cyreraCopyDir(sSource, Path.Combine(sDir, "dst")))
        Assert.Equal("x", File.ReadAllText(Path.Combine(sDir, "dst", "sub", "f.txt")))
        Assert.Equal(2, CF.cyreraCopyDir(Path.Combine(sDir, "none"), Path.Combine(sDir, "dst")))
        File.WriteAllText(Path.Combine(sDir, "blocked"), "a file where the target folder goes")
        Assert.Equal(3, CF.cyreraCopyDir(sSource, Path.Combine(sDir, "blocked")))
        Assert.Equal(0, CF.cyreraCopyDir(sSource, sDir & ChrW(0)))
    End Sub

    <Fact>
    Public Sub B7_NetUseDrive_MapsTheHighestFreeLetter_NetUseDeleteRemovesIt()
        ' The record is emptied so that all letters are free. The first mapping takes Z:, the next
        ' Y:, and after Z: is deleted only Y: is left.
        File.Delete(Scripting.NetDrives.RecordFile)
        Assert.Equal("Z:", CF.cyreraNetUseDrive("\\srv\share", sApp))
        Assert.Equal("Y:", CF.cyreraNetUseDrive("\\srv\other", sApp))
        Assert.True(New Scripting.FileSystemObject().DriveExists("Y:"))
        CF.cyreraNetUseDelete("Z:")
        Assert.Equal({"Y:"}, Scripting.NetDrives.All().Keys.ToArray)
        File.Delete(Scripting.NetDrives.RecordFile)
    End Sub

    <Fact>
    Public Sub B7_NetUse2K_ParsesNetUseOutputOfTheCmdStandIn()
        File.Delete(Scripting.NetDrives.RecordFile)
        ' With Z: taken, the highest free letter is Y:. Its share holds a space and must stay one
        ' word through the quoting of cmd /c.
        Scripting.NetDrives.Add("Z:", "\\srv\first")
        ' Under Mono the drive root of a letter is "/", so no listed letter turns back into the
        ' share: none comes back, not another mapping's.
        Assert.Equal("", CF.cyreraNetUseDrive2K("\\srv\my share", sApp))
        Assert.Equal("\\srv\my share", Scripting.NetDrives.Share("Y:"))
        CF.cyreraNetUseDelete2K("Y:")
        ' Text after the letter removes nothing, so Z: stays mapped.
        CF.cyreraNetUseDelete2K("Z: & del")
        Assert.Equal({"Z:"}, Scripting.NetDrives.All().Keys.ToArray)
        File.Delete(Scripting.NetDrives.RecordFile)
    End Sub

    <Fact>
    Public Sub B8_SizeFormatThresholds_AppNumber_UsedFont()
        ' 999 stays in bytes and 1 is singular. 1000/1024 = 0.9766 gives 0.98 Kb, 1024000/1048576
        ' gives 0.98 Mb, and 1024000000/1073741824 = 0.9537 gives 0.95 Gb.
        Assert.Equal({"1 byte", "999 bytes", "0.98 Kb", "0.98 Mb", "0.95 Gb"},
            {CF.cyreraSizeFormat(1, "none.xml"), CF.cyreraSizeFormat(999, "none.xml"), CF.cyreraSizeFormat(1000, "none.xml"),
             CF.cyreraSizeFormat(1024000, "none.xml"), CF.cyreraSizeFormat(1024000000, "none.xml")})
        ' The casing of the name differs between calls, and an unknown name gives 0.
        Assert.Equal({2, 4, 0}, {CF.cyreraAppNumber("AllSave"), CF.cyreraAppNumber("allswitch"), CF.cyreraAppNumber("other")})
        Assert.Equal("Arial", CF.cyreraUsedFont())
    End Sub

    ''' <summary>A process can end while it is listed; it is then no timer.</summary>
    Private Shared Function IsTimer(oProcess As Process) As Boolean
        ' Reading ProcessName throws InvalidOperationException once the process has exited.
        Try
            Return oProcess.ProcessName.ToLower = "allsavetimer"
        Catch ex As InvalidOperationException
            Return False
        End Try
    End Function

    <Fact>
    Public Sub B9_RestartTimer_ReplacesTheRunningTimerProcess()
        ' Exactly one timer left running, other than iNot: its id, or -1 after 10 s.
        Dim SingleTimer = Function(iNot As Integer)
                              ' 50 tries 200 ms apart make the 10 s limit.
                              For iTry As Integer = 1 To 50
                                  Dim ti As Integer() = Process.GetProcesses().Where(Function(p) IsTimer(p)).Select(Function(p) p.Id).ToArray
                                  ' Exactly one timer, and not iNot, is required, so the second
                                  ' restart must replace the first timer rather than add another.
                                  If ti.Length = 1 AndAlso ti(0) <> iNot Then Return ti(0)
                                  Threading.Thread.Sleep(200)
                              Next
                              Return -1
                          End Function
        CF.cyreraRestartTimer()
        ' iNot is 0 here, so any single timer counts.
        Dim iFirst As Integer = SingleTimer(0)
        Assert.NotEqual(-1, iFirst)
        ' The stand-in's first process, which started the timer under its name, ends meanwhile.
        Threading.Thread.Sleep(1000)
        CF.cyreraRestartTimer()
        Dim iSecond As Integer = SingleTimer(iFirst)
        Assert.NotEqual(-1, iSecond)
        ' The timer is killed so that it does not outlive the test run.
        Process.GetProcessById(iSecond).Kill()
    End Sub

    <Fact>
    Public Sub B10_AffReport_SeedsTheReportThroughRepoAndHandsItToTheViewer()
        ' The file is deleted so that the report is seeded fresh.
        File.Delete(Path.Combine(sApp, "ReportUpdate.cyrera"))
        CF.cyreraAffReport("Allsave", "2022", "eng", "ReportUpdate.cyrera")
        Dim tsReport As String() = File.ReadAllLines(Path.Combine(sApp, "ReportUpdate.cyrera"))
        Assert.Equal({":::", "...", "", "...", sApp}, {tsReport(0), tsReport(2), tsReport(3), tsReport(4), tsReport(5)})
        ' DataRep.cyrera holds seven lines, and app number 2 for Allsave matches B8.
        Assert.Equal({"NemRep", "eng", "2022", "ReportUpdate.cyrera", "REPORT__009", "Allsave", "2"}, File.ReadAllLines(Path.Combine(sApp, "DataRep.cyrera")))
        Assert.True(CF.cyreraAddInfoReport("Allsave", "2022", "eng", {"line"}))
        ' AddInfoReport appends to the general report Data2022\Report.cyrera, so the last line is
        ' the new one.
        Assert.Equal("line", File.ReadAllLines(Path.Combine(sApp, "Data2022", "Report.cyrera")).Last)
        ' The current folder moves away from the application folder, and the next call must still
        ' succeed.
        Directory.SetCurrentDirectory(sDir)
        Assert.True(CF.cyreraAddReportUpdate("Allsave", "2022", "eng", {"line"}))
    End Sub

    <Fact>
    Public Sub B11_FastZipDir_ThenFastUnzipFile_RestoresTheTree()
        ' An empty folder checks that empty directories survive the zip round trip.
        Directory.CreateDirectory(Path.Combine(sDir, "src", "empty"))
        File.WriteAllText(Path.Combine(sDir, "src", "a.txt"), "zip me")
        Assert.Equal(1, CF.cyreraFastZipDir(Path.Combine(sDir, "src"), Path.Combine(sDir, "a.zip"), ""))
        Assert.Equal(1, CF.cyreraFastUnzipFile(Path.Combine(sDir, "a.zip"), Path.Combine(sDir, "out"), ""))
        Assert.Equal("zip me", File.ReadAllText(Path.Combine(sDir, "out", "a.txt")))
        Assert.True(Directory.Exists(Path.Combine(sDir, "out", "empty")))
    End Sub

    <Fact>
    Public Sub B12_FormCoord_WritesTheScreenCentreOnceThenReadsTheFile()
        Directory.CreateDirectory(Path.Combine(sApp, "Data77"))
        ' With no fcoor.cyrera, the first call returns half the primary screen's width as column
        ' 0. Once the file is written, its lines come back as they stand.
        File.Delete(Path.Combine(sApp, "Data77", "fcoor.cyrera"))
        Dim tsCentre As String() = CType(CF.cyreraFormCoord("77"), String())
        Assert.Equal((Screen.PrimaryScreen.Bounds.Width / 2).ToString, tsCentre(0))
        File.WriteAllLines(Path.Combine(sApp, "Data77", "fcoor.cyrera"), {"10", "20"})
        Assert.Equal({"10", "20"}, CType(CF.cyreraFormCoord("77"), String()))
    End Sub

    <Fact>
    Public Sub B13_ConvLineInfo_And_ChgLine_For84_135_138Layouts()
        Dim sUser As String = "user".PadRight(50)
        Dim sComp As String = "COMPUTER-NEW-0017"
        Dim sVers As String = "V(" & New String("v"c, 20)
        Dim sProg As String = "@123@" & New String("p"c, 32)
        ' The layouts add up as follows. 84 = 50 user + @ + 8-digit date + @ + "00" + 22 version.
        ' 135 = 50 + 17 computer + 9 + 37 + 22. 138 = 84 + 17 + 37.
        Dim s84 As String = sUser & "@" & "20221231" & "@" & "00" & sVers
        Dim s138 As String = s84 & "COMPUTER-OLD-0017" & sProg
        Dim s135 As String = sUser & "COMPUTER-OLD-0017" & "@" & "20221231" & sProg & sVers
        Assert.Equal(84, s84.Length)
        Assert.Equal(sUser & sComp & "@20221231" & sProg & sVers, CF.cyreraConvLineInfo(s138, 135, sComp, sDir))
        Assert.Equal(sUser & "@20221231@00" & sVers, CF.cyreraConvLineInfo(s135, 84, sComp, sDir))
        ' Going from 84 to 138, the new computer name is added, followed by "@000@" and 32 zeros
        ' in place of the missing program part.
        Assert.Equal(s84 & sComp & "@000@00000000000000000000000000000000", CF.cyreraConvLineInfo(s84, 138, sComp, sDir))
        Assert.Equal(sUser & sComp & "@20221231" & sProg & sVers, CF.cyreraChgLine(s138, 135, sComp, sVers))
        ' From another length, columns 1-50, the separator and 69-77 are kept around the given version.
        Assert.Equal(sUser & "@20221231@00" & sVers & sComp & sProg, CF.cyreraChgLine(s135, 138, sComp, "00"))
        Assert.Equal(sUser & sComp & "@20221231" & sProg & sVers, CF.cyreraChgLine(s135, 135, sComp, sVers))
        ' A line converted to its own length 84 comes back unchanged.
        Assert.Equal(s84, CF.cyreraChgLine(s84, 84, sComp, sVers))
    End Sub

End Class

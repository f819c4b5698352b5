' STAND-IN for the CAD host program. The host is not rebuilt: this process only does the host's
' part of the setup that an installed host would have, then stays running until it is killed, so
' that Process.GetProcessesByName("Allplan_<version>") finds it. Its version is taken from its
' own file name (Allplan_2022.exe gives 2022).
'   - registry: Settings\Language, InstallTrace, InstallRoot (program data, program file),
'     InstallRoot\CustomizedPaths (Prj, Std) and HKCU\Control Panel\Desktop\WindowMetrics;
'   - folders under root: Prj (with the open project's folder), Std, ProgramData\Etc with
'     NetManager.xml and the attribute definitions, Std\Xml with the local definitions;
'   - the project database Prj\AllplanProjectDB.db3, made once, with a few values for the project;
'   - the open project, published for the COM server stand-in (stubs/NALLCOMSERVERLib).
' Settings, as key=value arguments: root=<folder> number=<project number> name=<project name>
' lang=eng|fra path=<project folder, default Prj\<name>.prj> com=off (publish no project).
Module Host

    ' Ifnr, group, English text, French text.
    Private ReadOnly tsDefinitions(,) As String = {
        {"405", "65536", "Client", "Maître d'ouvrage"}, {"406", "65536", "Architect", "Architecte"},
        {"407", "65536", "Address", "Adresse"}, {"408", "65536", "City", "Ville"},
        {"409", "65536", "Postcode", "Code postal"}, {"410", "67584", "Phase", "Phase"},
        {"411", "67584", "Drawing office", "Bureau d'études"}, {"412", "67584", "Start date", "Date de début"},
        {"413", "69632", "Checked", "Vérifié"}, {"414", "69632", "Approved", "Approuvé"},
        {"420", "65540", "Storeys", "Nombre d'étages"}, {"430", "4", "Internal key", "Clé interne"}}
    Private ReadOnly tsLocalDefinitions(,) As String = {{"1500", "2162688", "Site manager", "Conducteur de travaux"}}

    Sub Main(args As String())
        Dim dSettings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"root", Path.Combine(Environment.CurrentDirectory, "data")}, {"number", "1"}, {"name", "House"}, {"lang", "eng"}, {"com", "on"}}
        For Each sArg As String In args
            Dim iEq As Integer = sArg.IndexOf("="c)
            If iEq > 0 Then dSettings(sArg.Substring(0, iEq)) = sArg.Substring(iEq + 1)
        Next
        Dim sExe As String = Reflection.Assembly.GetEntryAssembly().Location
        Dim sVersion As String = Path.GetFileNameWithoutExtension(sExe).Replace("Allplan_", "") & ".0"
        Dim sRoot As String = Path.GetFullPath(dSettings("root"))
        Dim sPrj As String = Path.Combine(sRoot, "Prj")
        Dim sStd As String = Path.Combine(sRoot, "Std")
        Dim sProgramData As String = Path.Combine(sRoot, "ProgramData")
        Dim sProject As String = If(dSettings.ContainsKey("path"), dSettings("path"), Path.Combine(sPrj, dSettings("name") & ".prj"))
        For Each sDir As String In {sProject, sStd, Path.Combine(sStd, "Xml"), Path.Combine(sProgramData, "Etc", "Xml")}
            Directory.CreateDirectory(sDir)
        Next

        Dim sMachine As String = "HKEY_LOCAL_MACHINE\Software\Nemetschek\Allplan\" & sVersion
        SetValue("HKEY_CURRENT_USER\Software\Nemetschek\Allplan\" & sVersion & "\Settings", "Language", dSettings("lang"))
        SetValue(sMachine & "\InstallTrace", "Language", dSettings("lang"))
        SetValue(sMachine & "\InstallTrace", "NETMANAGER", "off")
        SetValue(sMachine & "\InstallRoot", "ProgramDataDrive", "")
        SetValue(sMachine & "\InstallRoot", "ProgramDataPath", sProgramData)
        SetValue(sMachine & "\InstallRoot", "ProgramDrive", "")
        SetValue(sMachine & "\InstallRoot", "ProgramPath", Path.GetDirectoryName(sExe))
        SetValue(sMachine & "\InstallRoot", "ProgramName", Path.GetFileName(sExe))
        SetValue(sMachine & "\InstallRoot\CustomizedPaths", "Prj", sPrj)
        SetValue(sMachine & "\InstallRoot\CustomizedPaths", "Std", sStd)
        SetValue("HKEY_CURRENT_USER\Control Panel\Desktop\WindowMetrics", "AppliedDPI", 96, RegistryValueKind.DWord)

        File.WriteAllText(Path.Combine(sProgramData, "Etc", "NetManager.xml"), "<?xml version=""1.0"" encoding=""utf-16""?>" & vbCrLf & "<NetManager><Path>" & sRoot & "</Path></NetManager>", Text.Encoding.Unicode)
        For Each sLang As String In {"en", "fr"}
            WriteDefinitions(Path.Combine(sProgramData, "Etc", "Xml", "AttributeDefinitionCollectionAllplan_" & sLang & ".xml"), tsDefinitions, sLang)
            WriteDefinitions(Path.Combine(sStd, "Xml", "AttributeDefinitionCollectionLocal_" & sLang & ".xml"), tsLocalDefinitions, sLang)
        Next
        Dim iNumber As Integer = CInt(dSettings("number"))
        PrepareDatabase(Path.Combine(sPrj, "AllplanProjectDB.db3"), iNumber)

        Registry.CurrentUser.DeleteSubKeyTree(NALLCOMSERVERLib.AllplApplication.PublishKey, False)
        If dSettings("com") <> "off" Then
            Using oKey As RegistryKey = Registry.CurrentUser.CreateSubKey(NALLCOMSERVERLib.AllplApplication.PublishKey)
                oKey.SetValue("Pid", Process.GetCurrentProcess().Id, RegistryValueKind.DWord)
                oKey.SetValue("Number", iNumber, RegistryValueKind.DWord)
                oKey.SetValue("Name", dSettings("name"))
                oKey.SetValue("Path", sProject)
            End Using
        End If
        Console.WriteLine("Host stand-in " & sVersion & " running: project " & iNumber & " " & dSettings("name") & " in " & sProject & " (root " & sRoot & ", lang " & dSettings("lang") & ", COM " & dSettings("com") & ")")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Registry.SetValue through a key that is closed at once: Mono then writes the value to its
    ''' store before the program, another process, reads it (it keeps a Registry.SetValue in memory).
    ''' </summary>
    Private Sub SetValue(sKey As String, sName As String, oValue As Object, Optional eKind As RegistryValueKind = RegistryValueKind.String)
        Dim oHive As RegistryKey = If(sKey.StartsWith("HKEY_LOCAL_MACHINE\"), Registry.LocalMachine, Registry.CurrentUser)
        Using oKey As RegistryKey = oHive.CreateSubKey(sKey.Substring(sKey.IndexOf("\"c) + 1))
            oKey.SetValue(sName, oValue, eKind)
        End Using
    End Sub

    Private Sub WriteDefinitions(sFile As String, tsDef(,) As String, sLang As String)
        Dim oXml As New Xml.Linq.XElement("AttributeDefinitionCollection")
        For i As Integer = 0 To tsDef.GetUpperBound(0)
            oXml.Add(New Xml.Linq.XElement("AttributeDefinition",
                New Xml.Linq.XElement("Ifnr", tsDef(i, 0)), New Xml.Linq.XElement("Text", tsDef(i, If(sLang = "fr", 3, 2))),
                New Xml.Linq.XElement("Group", tsDef(i, 1)), New Xml.Linq.XElement("Modify", "true"), New Xml.Linq.XElement("Visible", "true")))
        Next
        oXml.Save(sFile)
    End Sub

    ''' <summary>
    ''' The plainest schema that the callers' SQL runs on: "select *" reads the value in column 3 of
    ''' ProjectAttributes and the state in column 3 of ProjectMasterAttributes2.
    ''' </summary>
    Private Sub PrepareDatabase(sFile As String, iProject As Integer)
        Using oConn As New System.Data.SQLite.SQLiteConnection("Data Source=" & sFile & ";")
            oConn.Open()
            Dim oCmd As New System.Data.SQLite.SQLiteCommand("create table if not exists ProjectAttributes (id integer primary key, attributeID integer, projectID integer, attributeValue text);" &
                "create table if not exists ProjectMasterAttributes2 (id integer primary key, attributeID integer, attributeName text, attributeState integer)", oConn)
            oCmd.ExecuteNonQuery()
            oCmd = New System.Data.SQLite.SQLiteCommand("select count(*) from ProjectMasterAttributes2", oConn)
            If CLng(oCmd.ExecuteScalar()) = 0 Then
                For i As Integer = 0 To tsDefinitions.GetUpperBound(0)
                    oCmd = New System.Data.SQLite.SQLiteCommand("insert into ProjectMasterAttributes2 (attributeID, attributeName, attributeState) values (@id, @name, 0)", oConn)
                    oCmd.Parameters.AddWithValue("@id", CInt(tsDefinitions(i, 0)))
                    oCmd.Parameters.AddWithValue("@name", tsDefinitions(i, 2))
                    oCmd.ExecuteNonQuery()
                Next
            End If
            oCmd = New System.Data.SQLite.SQLiteCommand("select count(*) from ProjectAttributes where projectID=@project", oConn)
            oCmd.Parameters.AddWithValue("@project", iProject)
            If CLng(oCmd.ExecuteScalar()) = 0 Then
                For Each kv In {New KeyValuePair(Of Integer, String)(405, "Town council"), New KeyValuePair(Of Integer, String)(408, "Lyon"), New KeyValuePair(Of Integer, String)(410, "Draft")}
                    oCmd = New System.Data.SQLite.SQLiteCommand("insert into ProjectAttributes (attributeID, projectID, attributeValue) values (@id, @project, @value)", oConn)
                    oCmd.Parameters.AddWithValue("@id", kv.Key)
                    oCmd.Parameters.AddWithValue("@project", iProject)
                    oCmd.Parameters.AddWithValue("@value", kv.Value)
                    oCmd.ExecuteNonQuery()
                Next
            End If
        End Using
    End Sub

End Module

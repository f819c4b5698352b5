' Gathers stateless helpers shared by several desktop tools: registry lookups for the language,
' screen DPI and the 32/64-bit registry path, single-value reads and writes in small XML files,
' reflection calls into side DLLs, network-drive mapping and UNC resolution, zipping, launching a
' report viewer, and rewriting fixed-column program lines. Many paths are built from the
' application folder. Failure usually comes back as a sentinel string ("...", "><", "<Unfound>",
' "EXIT", "Error") or a numeric code rather than as an exception. The XML reader feeds the
' language lookups and the size formatter, and the reflection helpers carry the report calls. When
' the Windows product name contains "2000", the network helpers run net use through cmd, but only
' after cyreraIsSafeCmdArg has passed the argument.
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

''' <summary>
''' The class has no fields, so an instance carries no state between calls and any instance gives
''' the same results.
''' </summary>
Public Class ClassCF

    ''' <summary>
    ''' Returns a registry path fragment, not a Boolean. When sRegTestValue under
    ''' HKLM\Software\&lt;vendor&gt;\sRegTestKey is missing or empty, the result is "\Wow6432Node",
    ''' which callers insert after "SOFTWARE" to reach the 32-bit view. A found value gives "". A
    ''' missing value counts as empty because Nothing equals "" in a VB string comparison.
    ''' </summary>
    Public Function cyreraIs64bits(ByVal sRegTestKey As String, ByVal sRegTestValue As String) As String

        ' ENVIRONMENT STANDARD METHOD WITH PATH

        If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Nemetschek\" & sRegTestKey, sRegTestValue, Nothing) = "" Then
            Return "\Wow6432Node"
        End If
        Return ""

    End Function

    Public Function cyreraDPI() As Integer

        ' RETURNS THE SCREEN DPI

        Try
            ' Reads the current user's AppliedDPI. The value 96 is the default when the value is
            ' absent and is also the result when the read or the integer conversion throws.
            Return CInt(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Control Panel\Desktop\WindowMetrics", "AppliedDPI", 96))
        Catch ex As Exception
            Return 96
        End Try

    End Function

    Public Function cyreraAppNumber(ByVal sAppTitre As String) As Integer

        'For SaveTimer, Get the number of the app : 1 to 4

        Dim i As Integer = 0

        ' ToLower makes the match case-insensitive, so "AllSave" and "allsave" both give 2.
        Select Case sAppTitre.ToLower
            Case "allsynchro" : i = 1
            Case "allsave" : i = 2
            Case "alltransfer" : i = 3
            Case "allswitch" : i = 4
        End Select

        'SaveTimer : Return 0 = error, 1=Allsynchro, 2=allsave, 3=alltransfer, 4=allswitch
        Return i

    End Function

    ''' <summary>
    ''' Picks the suffix of the language file &lt;sAppCode&gt;_&lt;code&gt;.xml in the application
    ''' folder. The user's sLanguage registry value comes first, or "ENG" when that value is absent.
    ''' Example: sLanguage "DEU" with only AllExe_eng.xml present gives "ENG".
    ''' </summary>
    Private Function cyreraRegLang(ByVal sAppCode As String) As String

        'FIND APPLICATION LANGUAGE IN REGISTRY

        Dim sFileLang As String

        Dim sLRegLan As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Control Panel\International", "sLanguage", Nothing)

        If sLRegLan Is Nothing Then
            sFileLang = "ENG"
        Else
            sFileLang = sLRegLan
        End If

        ' The checks run in order, so the registry language wins whenever its own file exists,
        ' then the _eng file, then the _fra file. When none exists, a message box is shown and the
        ' sentinel "EXIT" is returned instead of a code.
        If Not File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\" & sAppCode & "_" & sFileLang & ".xml") Then
            If Not File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\" & sAppCode & "_eng.xml") Then
                If Not File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\" & sAppCode & "_fra.xml") Then
                    Dim sText As String = "No language file found !" & vbCrLf & vbCrLf & _
                                         "Please, update the data with a new installation." & vbCrLf & _
                                         "If this error is shown again, contact Nemetschek or your reseller."
                    MsgBox(sText, MsgBoxStyle.Critical, "Nemetschek")
                    Return "EXIT"
                Else
                    Return "FRA"
                End If
            Else
                Return "ENG"
            End If
        End If

        Return sFileLang

    End Function

    ''' <summary>
    ''' The four save tools share one set of language files named AllExe. A "..." result from
    ''' cyreraReadXml means no LANG value, so the registry is consulted.
    ''' </summary>
    Public Function cyreraFindLang(ByVal sAppCode As String) As String

        ' FIND APPLICATION LANGUAGE
        ' (1) in DATA.XML, (2) in REGISTRY

        Dim sAppLang As String = "..."

        ' The per-application settings file is <sAppCode>-Data.xml in the application folder. A
        ' missing file and a missing LANG node both leave "...".
        If File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\" & sAppCode & "-Data.xml") Then
            sAppLang = cyreraReadXml(sAppCode & "-Data.xml", "LANG")
        End If

        If sAppLang = "..." Then
            ' This test is case-sensitive, unlike cyreraAppNumber, so only these exact spellings
            ' are redirected to the shared AllExe files.
            If sAppCode = "Allsynchro" Or sAppCode = "Allsave" Or sAppCode = "Alltransfer" Or sAppCode = "Allswitch" Then
                sAppCode = "AllExe"
            End If
            ' The result can be "EXIT" when cyreraRegLang finds no language file at all.
            sAppLang = cyreraRegLang(sAppCode)
        End If

        Return sAppLang

    End Function

    ''' <summary>
    ''' The version text is normalised with Val plus ".0": "2018" gives "2018.0" and "16.1" gives
    ''' "16.1.0". The current user's Settings key is read first. Only when that yields "" is the
    ''' machine-wide InstallTrace key read, through the 32- or 64-bit path chosen by cyreraIs64bits.
    ''' The result is upper-cased.
    ''' </summary>
    Public Function cyreraAllplanLang(ByVal sVersion As String) As String

        ' FIND ALLPLAN LANGUAGE IN REGISTRY

        sVersion = Val(sVersion).ToString & ".0"

        Dim sRegPath As String = cyreraIs64bits("Allplan\" & sVersion & "\InstallTrace", "Language")

        Dim sLang As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Nemetschek\Allplan\" & sVersion & "\Settings", "Language", "")

        If sLang = "" Then
            sLang = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE" & sRegPath & "\Nemetschek\Allplan\" & sVersion & "\InstallTrace", "Language", "")
        End If

        Return sLang.ToUpper

    End Function

    Public Function cyreraReadXml(ByVal sFileName As String, ByVal sXmlNode As String) As String
        ' Looks in the application folder; cyreraReadXmlPath decides the "..." fallback.
        Return cyreraReadXmlPath(My.Application.Info.DirectoryPath, sFileName, sXmlNode)
    End Function

    ''' <summary>
    ''' Returns the inner text of the first element named sXmlNode, found by tag name at any depth.
    ''' A missing file, unparsable XML or a missing element all leave "...", which cyreraFindLang
    ''' and cyreraSizeFormat test for.
    ''' </summary>
    Public Function cyreraReadXmlPath(ByVal sFilePath As String, ByVal sFileName As String, ByVal sXmlNode As String) As String

        ' FINDS A NODE IN XML FILE

        Dim sXmlValue As String = "..."

        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(sFilePath.TrimEnd("\"c) & "\" & sFileName)
            Dim lXml As XmlNodeList = xmlDoc.GetElementsByTagName(sXmlNode)
            If lXml.Count > 0 Then
                sXmlValue = lXml(0).InnerText
            End If

        Catch ex As Exception
        End Try

        ' "[line]" markers in stored text become line breaks, so a multi-line message can live in
        ' one element. This replacement also runs on the "..." default, which contains no marker.
        sXmlValue = Replace(sXmlValue, "[line]", vbNewLine)

        Return sXmlValue

    End Function

    Public Sub cyreraWriteXml(ByVal sFileName As String, ByVal sXmlNode As String, ByVal sXmlValue As String)
        ' Writes relative to the application folder through cyreraWriteXmlPath.
        cyreraWriteXmlPath(My.Application.Info.DirectoryPath, sFileName, sXmlNode, sXmlValue)
    End Sub

    ''' <summary>
    ''' Sets the text of the first element named sXmlNode, or appends a new element under the root,
    ''' then saves the whole document. A missing file is started as a declaration plus an empty root
    ''' named XXX, so the first write creates the file. If an existing file fails to load, the
    ''' document stays empty, the append throws and is swallowed, and nothing is written.
    ''' </summary>
    Public Sub cyreraWriteXmlPath(ByVal sFilePath As String, ByVal sFileName As String, ByVal sXmlNode As String, ByVal sXmlValue As String)

        ' MODIFIES VALUE FOR A NODE IN THE XML FILE

        Dim oXmlDoc As New XmlDocument

        If Not File.Exists(sFilePath.TrimEnd("\"c) & "\" & sFileName) Then 'CREATES FILE IF DOES NOT EXIST
            Try
                oXmlDoc.AppendChild(oXmlDoc.CreateXmlDeclaration("1.0", "UTF-8", ""))
                oXmlDoc.AppendChild(oXmlDoc.CreateElement("XXX"))
            Catch ex As Exception

            End Try
        Else
            Try
                oXmlDoc.Load(sFilePath.TrimEnd("\"c) & "\" & sFileName) ' DATA.XML
            Catch ex As Exception

            End Try
        End If

        Try
            Dim lXml As XmlNodeList = oXmlDoc.GetElementsByTagName(sXmlNode) 'NODE EXISTED

            If lXml.Count > 0 Then

                ' An existing element keeps its position and attributes; setting InnerText
                ' replaces all of its content, child elements included.
                lXml(0).InnerText = sXmlValue

            Else 'CREATES NODE

                Dim oElRoot As XmlNode = oXmlDoc.DocumentElement
                Dim oElement As XmlElement = oXmlDoc.CreateElement(sXmlNode)
                oElement.InnerText = sXmlValue
                oElRoot.AppendChild(oElement)

            End If

            ' The save is the last step inside the same Try, so any failure above leaves the file
            ' on disk as it was.
            oXmlDoc.Save(sFilePath.TrimEnd("\"c) & "\" & sFileName)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Loads DT\&lt;sFileName&gt; under the application folder and returns an untyped 6 x (n+1)
    ''' String array. Column 0 holds Prod and Name of the root's first child. Columns 1..n hold
    ''' File, Name, Install, Version, Compar and Target of the n siblings that follow that child,
    ''' where n is the number of Update elements under the root. A wrong root name or a load error
    ''' leaves an empty 6 x 1 table.
    ''' </summary>
    Public Function cyreraReadXmlInfUpd(ByVal sFileName As String)

        ' READ XML UPDATE FILE AND RETURN TABLE INFORMATION

        Dim ts(5, 0) As String
        Dim xmlRoot As XmlNode
        Dim oXmlDoc As XmlDocument
        Dim iCount As Integer
        Dim xmlNext As XmlNode
        Dim xmlFirst As XmlNode
        Dim xmlLast As XmlNode
        Dim ii As Integer

        Try

            oXmlDoc = New XmlDocument
            oXmlDoc.Load(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\DT\" & sFileName)

            xmlRoot = oXmlDoc.DocumentElement

            If xmlRoot.Name = "NemNU" Then

                xmlLast = oXmlDoc.DocumentElement.FirstChild
                ts(0, 0) = xmlLast.Item("Prod").InnerText
                ts(1, 0) = xmlLast.Item("Name").InnerText

                xmlFirst = xmlLast
                xmlNext = xmlFirst.NextSibling

                ' The count drives the loop, so the Update elements are expected to be exactly the
                ' siblings that follow the first child. Any sibling in between is read as an
                ' update row. An exception part-way, such as a missing child tag, keeps the rows
                ' filled so far.
                iCount = oXmlDoc.DocumentElement.GetElementsByTagName("Update").Count
                ' ReDim Preserve may grow only the last dimension, which is why fields are the
                ' first index and records the second; column 0 survives the resize.
                ReDim Preserve ts(5, iCount)

                For ii = 1 To iCount

                    ts(0, ii) = xmlNext.Item("File").InnerText
                    ts(1, ii) = xmlNext.Item("Name").InnerText
                    ts(2, ii) = xmlNext.Item("Install").InnerText
                    ts(3, ii) = xmlNext.Item("Version").InnerText
                    ts(4, ii) = xmlNext.Item("Compar").InnerText
                    ts(5, ii) = xmlNext.Item("Target").InnerText

                    xmlFirst = xmlNext
                    xmlNext = xmlFirst.NextSibling
                Next ii

            End If

        Catch ex As Exception

        End Try

        Return ts

    End Function

    ''' <summary>
    ''' Looks for the element first by tag name at any depth. If one exists, the element named
    ''' sXmlNode is located with SelectSingleNode relative to the document's first child node,
    ''' deleted, and the file saved. Only that path returns "OK"; any exception or a missing name
    ''' returns "Error".
    ''' </summary>
    Public Function cyreraDelNodeXmlPath(ByVal sFilePath As String, ByVal sFileName As String, ByVal sXmlNode As String) As String

        ' DELETES A NODE IN AN XML FILE

        Dim brRetour As String = "Error"
        Try

            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(sFilePath.TrimEnd("\"c) & "\" & sFileName)
            Dim lXml As XmlNodeList = xmlDoc.GetElementsByTagName(sXmlNode)
            If lXml.Count > 0 Then
                Dim nav As XPath.XPathNavigator
                Dim nav2 As XPath.XPathNavigator
                nav2 = xmlDoc.CreateNavigator()
                nav2.MoveToFirstChild()
                nav = nav2.SelectSingleNode(sXmlNode)
                nav2.MoveTo(nav)
                nav2.DeleteSelf()
                xmlDoc.Save(sFilePath.TrimEnd("\"c) & "\" & sFileName)
                brRetour = "OK"
            End If

        Catch ex As Exception
        End Try

        Return brRetour

    End Function

    ''' <summary>
    ''' Loads the assembly at sFilename and calls the parameterless method sMethod on type
    ''' &lt;assembly simple name&gt;.&lt;sModule&gt;, returning its result as a String. Example: for
    ''' repo.dll with full name "repo, Version=..." the type looked up is "repo.StartRep". No
    ''' instance is created, so the method must be Shared, such as a Module member. Load failure, a
    ''' missing type or method, or an exception inside the method all give "&lt;Unfound&gt;".
    ''' </summary>
    Public Function cyreraCallDll_N(ByVal sFilename As String, ByVal sModule As String, ByVal sMethod As String) As String

        ' CALL SPECIFIC METHOD IN DLL FILE WITHOUT ANY PARAMETER, RETURN VALUE

        Dim sMbRet As String
        Try
            Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(sFilename)
            ' The namespace is taken as the text before the first comma of FullName, so a type
            ' whose namespace differs from the assembly's simple name is not found.
            Dim brName As String = Left(ass.FullName, InStr(ass.FullName, ",") - 1)
            Dim typ As Type = ass.GetType(brName & "." & sModule)
            Dim mInfo As System.Reflection.MethodInfo = typ.GetMethod(sMethod)
            sMbRet = mInfo.Invoke(mInfo, Nothing)
        Catch
            sMbRet = "<Unfound>"
        End Try
        Return sMbRet

    End Function

    ''' <summary>
    ''' Uses the same lookup as cyreraCallDll_N. The elements of obParam become the method's
    ''' arguments in order, so a two-item String array reaches a method with two parameters, as in
    ''' cyreraAddInfoReport.
    ''' </summary>
    Public Function cyreraCallDll_P(ByVal sFilename As String, ByVal sModule As String, ByVal sMethod As String, ByVal obParam() As Object) As String
        Dim sMbRet As String
        Try
            Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(sFilename)
            Dim brName As String = Left(ass.FullName, InStr(ass.FullName, ",") - 1)
            Dim typ As Type = ass.GetType(brName & "." & sModule)
            Dim mInfo As System.Reflection.MethodInfo = typ.GetMethod(sMethod)
            sMbRet = mInfo.Invoke(mInfo, obParam)
        Catch
            sMbRet = "<Unfound>"
        End Try
        Return sMbRet
    End Function

    ''' <summary>
    ''' Copies every file under sSource, at any depth, to the same relative path under sCible,
    ''' creating folders and overwriting existing files. The relative part is cut by length: sSource
    ''' "C:\A" and file "C:\A\sub\f.txt" give "\sub\f.txt", which is appended to sCible. The two
    ''' paths must therefore agree on a trailing backslash. Empty subfolders are not recreated,
    ''' since only file paths are walked.
    ''' </summary>
    Public Function cyreraCopyDir(ByVal sSource As String, ByVal sCible As String) As Integer

        'copy files from source repository to dest repo and sub-folder
        'Return Integer : 0 = error, 1 = ok, 2 = repo not found, 3 = file ... is used

        cyreraCopyDir = 0

        If Directory.Exists(sSource) Then

            Try

                Dim Files As String() = Directory.GetFiles(sSource, "*.*", SearchOption.AllDirectories)

                Dim brFile As String
                For Each brFile In Files

                    Directory.CreateDirectory(Directory.GetParent(sCible & Mid(brFile, sSource.Length + 1, brFile.Length - sSource.Length)).ToString)
                    File.Copy(brFile, sCible & Mid(brFile, sSource.Length + 1, brFile.Length - sSource.Length), True)

                Next

                ' Reached only after every file has been copied; a failure part-way leaves the
                ' earlier copies in place.
                cyreraCopyDir = 1

            Catch ex As FileNotFoundException

                ' FileNotFoundException derives from IOException, so it has to be caught first to
                ' give 2. Other IO errors, such as a file locked by another process, give 3.
                cyreraCopyDir = 2

            Catch ex As IOException

                cyreraCopyDir = 3

            Catch ex As Exception

                cyreraCopyDir = 0

            End Try

        Else
            cyreraCopyDir = 2
        End If

    End Function

    ''' <summary>
    ''' Returns the chosen folder, or "&gt;&lt;" when the user cancels or the dialog throws.
    ''' </summary>
    Public Function cyreraOpenFolder(ByVal sInitPath As String, ByVal sInfo As String, ByVal bNewFoldButt As Boolean) As String

        ' OPEN NEW WINDOW TO SELECT A FOLDER

        Dim sRetFolder As String = ""

        Try

            Dim oFolderDialog As New FolderBrowserDialog
            oFolderDialog.SelectedPath = sInitPath
            oFolderDialog.Description = sInfo
            oFolderDialog.ShowNewFolderButton = bNewFoldButt

            If oFolderDialog.ShowDialog = DialogResult.OK Then
                sRetFolder = oFolderDialog.SelectedPath
            Else
                sRetFolder = "><"
            End If

        Catch ex As Exception
            sRetFolder = "><"
        End Try

        Return sRetFolder

    End Function

    ''' <summary>
    ''' Resolves a path on a mapped drive to its UNC form. Example: "Z:\docs\a.txt" with Z: mapped
    ''' to "\\srv\share" gives "\\srv\share\docs\a.txt". When the product name contains "2000", the
    ''' net use route of cyreraUNCName2K is used directly; otherwise mapped disks come from WMI. A
    ''' drive with no mapping keeps sFileName unchanged.
    ''' </summary>
    Public Function cyreraUNCName(ByVal sFileName As String, ByVal sAppPath As String) As String

        ' RETURNS UNC NAME OF A GIVEN FILE

        Dim spRetUNC As String = sFileName

        Try

            Dim sWinNT As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ProductName", Nothing)
            If InStr(sWinNT, "2000", vbTextCompare) <> 0 Then
                spRetUNC = cyreraUNCName2K(sFileName, sAppPath)
                Return spRetUNC
            End If

            ' GetDirectoryRoot gives "Z:\", trimmed to "Z:" so it can match the Name of a
            ' Win32_MappedLogicalDisk entry.
            Dim sRootDrive As String = Directory.GetDirectoryRoot(sFileName).TrimEnd("\"c)

            Dim moSearcher As New Management.ManagementObjectSearcher("SELECT * FROM Win32_MappedLogicalDisk")
            Dim moCollection As Management.ManagementObjectCollection = moSearcher.Get()

            For Each mo As Management.ManagementObject In moCollection
                If mo("Name") = sRootDrive Then
                    spRetUNC = mo("ProviderName") & Mid(sFileName, sRootDrive.Length + 1, sFileName.Length - sRootDrive.Length)
                    Exit For
                End If
            Next

            ' A result shorter than two characters, or one that looks like neither a drive path
            ' nor a UNC path, is retried through the net use route. Any exception, including a WMI
            ' failure, takes the same route.
            If spRetUNC.Length < 2 Or (Not Mid(spRetUNC, 2, 1) = ":" And Not Mid(spRetUNC, 1, 2) = "\\") Then
                spRetUNC = cyreraUNCName2K(sFileName, sAppPath)
            End If

        Catch ex As Exception
            spRetUNC = cyreraUNCName2K(sFileName, sAppPath)
        End Try

        Return spRetUNC

    End Function

    ''' <summary>
    ''' Maps sUNCRoot to a free drive letter and returns that letter with its colon, such as "Z:".
    ''' Outside the "2000" case, letters are tried from Z (code 90) downward using FileSystemObject
    ''' and WScript.Network, and the first letter not in use that maps successfully is kept. If
    ''' nothing maps before the code drops to 43, sUNCRoot comes back unchanged.
    ''' </summary>
    Public Function cyreraNetUseDrive(ByVal sUNCRoot As String, ByVal sAppPath As String) As String

        ' MOUNT A NETWORK FOLDER WITHOUT DRIVE LETTER INTO A DRIVE LETTER

        Dim sNetDrv As String = sUNCRoot

        Dim sWinNT As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ProductName", Nothing)
        If InStr(sWinNT, "2000", vbTextCompare) <> 0 Then
            sNetDrv = cyreraNetUseDrive2K(sUNCRoot, sAppPath)
        Else

            Dim ix As Integer = 90
            Dim iStop As Integer = 0
            Dim sDriveLetter As String
            Do
                Dim oFSO As Object
                Dim oNetwork As Object
                Dim bFound As Object

                sDriveLetter = Chr(ix) & ":"
                ' A letter whose check or mapping throws lands in the empty Catch, and the loop
                ' moves on to the next lower code.
                Try
                    oFSO = CreateObject("Scripting.FileSystemObject")
                    oNetwork = CreateObject("Wscript.Network")

                    bFound = oFSO.DriveExists(sDriveLetter)

                    If Not bFound Then
                        oNetwork.MapNetworkDrive(sDriveLetter, sUNCRoot, "false")
                        sNetDrv = sDriveLetter
                        iStop = 1
                    End If

                Catch
                End Try
                ix -= 1
            Loop Until iStop = 1 Or ix <= 43
        End If

        Return sNetDrv

    End Function

    Public Sub cyreraNetUseDelete(ByVal sRootLetter As String)

        ' DELETES A NETWORK FOLDER

        Dim sWinNT As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ProductName", Nothing)
        If InStr(sWinNT, "2000", vbTextCompare) <> 0 Then
            cyreraNetUseDelete2K(sRootLetter)
        Else
            Dim oNetwork As Object

            Try
                oNetwork = CreateObject("Wscript.Network")
                oNetwork.RemoveNetworkDrive(sRootLetter, True)
            Catch
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns the share named in net use's output for the drive, followed by the rest of
    ''' sFileName. The output is redirected to DataTemp\netuse.cyrera under sAppPath, which must
    ''' exist. That file is read as ASCII and then deleted. Any failure returns sFileName unchanged.
    ''' </summary>
    Friend Function cyreraUNCName2K(ByVal sFileName As String, ByVal sAppPath As String) As String

        ' RETURNS UNC NAME OF A GIVEN FILE UNDER W2K

        Dim sUNCPath As String = sFileName

        Dim brRootDrive As String = Directory.GetDirectoryRoot(sFileName).TrimEnd("\"c)

        Dim s_UNC1 As String
        s_UNC1 = "cmd /c ""Net use """ & brRootDrive & """ > """ & sAppPath.TrimEnd("\"c) & "\DataTemp\netuse.cyrera"""""

        ' Shell is only reached when the drive root contains none of the characters rejected by
        ' cyreraIsSafeCmdArg.
        If Not cyreraIsSafeCmdArg(brRootDrive) Then Return sUNCPath

        Try
            ' The True argument makes Shell wait for cmd to exit, so the output file is complete
            ' before it is read.
            Shell(s_UNC1, AppWinStyle.Hide, True)
            Dim txtLines() As String = System.IO.File.ReadAllLines(sAppPath.TrimEnd("\"c) & "\DataTemp\netuse.cyrera", System.Text.Encoding.ASCII)

            Dim sUNCShareName As String = brRootDrive
            If txtLines.Length > 1 Then
                Dim i As Integer = 1
                Do
                    ' Only the second output line is scanned. From the first "\\" found, the rest
                    ' of that line is taken as the share, and i jumps to the end to leave the
                    ' loop. Example: a line ending in "\\srv\share", root "Z:" and sFileName
                    ' "Z:\a.txt" give "\\srv\share\a.txt".
                    If Mid(txtLines(1), i, 2) = "\\" Then
                        sUNCShareName = Mid(txtLines(1), i, txtLines(1).Length - i + 1)
                        i = txtLines(1).Length
                    End If
                    i += 1
                Loop Until i >= txtLines(1).Length
            End If

            sUNCPath = sUNCShareName & Mid(sFileName, brRootDrive.Length + 1, sFileName.Length - brRootDrive.Length)

            Try
                System.IO.File.Delete(sAppPath.TrimEnd("\"c) & "\DataTemp\netuse.cyrera")
            Catch
            End Try
        Catch ex As Exception
        End Try

        Return sUNCPath

    End Function

    ''' <summary>
    ''' After "net use *" takes a free letter, the full listing is scanned past its two header
    ''' lines. Each "X:" found is turned back into a UNC name and compared case-insensitively with
    ''' sUNCRoot. With no match, "" comes back.
    ''' </summary>
    Public Function cyreraNetUseDrive2K(ByVal sUNCRoot As String, ByVal sAppPath As String) As String

        ' MOUNT A NETWORK FOLDER WITHOUT DRIVE LETTER INTO A DRIVE LETTER UNDER W2K

        Dim sNetDrv As String = sUNCRoot

        Dim s_UNC As String

        ' "net use *" lets Windows pick the next free letter, and /persistent:no keeps the mapping
        ' from being restored at the next logon.
        s_UNC = "cmd /c ""Net use * """ & sUNCRoot & """ /persistent:no"""

        Dim iError As Integer = 0

        ' The check comes before any Shell call; a rejected root returns sUNCRoot unchanged.
        If Not cyreraIsSafeCmdArg(sUNCRoot) Then Return sNetDrv

        Try
            ' The letter that cmd chose is not reported back here, which is why the full listing
            ' below is searched for it.
            Shell(s_UNC, AppWinStyle.Hide, True)

            ' ENUMERATE
            s_UNC = "cmd /c ""Net use > """ & sAppPath.TrimEnd("\"c) & "\DataTemp\netusedrive.cyrera"""""

            Try
                Shell(s_UNC, AppWinStyle.Hide, True)
            Catch ex1 As Exception
                ' If the listing command fails, its message is shown and parsing is skipped, so
                ' the result stays sUNCRoot.
                iError = 1
                MsgBox(ex1.Message)
            End Try

            If iError = 0 Then
                Dim txtLines() As String = System.IO.File.ReadAllLines(sAppPath.TrimEnd("\"c) & "\DataTemp\netusedrive.cyrera", System.Text.Encoding.ASCII)

                Dim sDriveLetter As String = ""
                If txtLines.Length > 2 Then
                    Dim i As Integer = 2
                    Dim i1 As Integer
                    Dim iFound As Integer = 0
                    Dim sLocName As String
                    Do
                        i1 = 1
                        Do
                            ' Each ":" in a listing line is read together with the character
                            ' before it as a drive letter and resolved back to UNC. On a
                            ' case-insensitive match, both loop counters are pushed past their
                            ' ends, so sDriveLetter keeps that letter.
                            If Mid(txtLines(i), i1, 1) = ":" Then
                                sDriveLetter = Mid(txtLines(i), i1 - 1, 2)
                                ' cyreraUNCName can route back into cyreraUNCName2K, so each
                                ' check may start another cmd process.
                                sLocName = cyreraUNCName(sDriveLetter, sAppPath)
                                If sLocName.ToLower = sUNCRoot.ToLower Then
                                    i1 = txtLines(i).Length
                                    iFound = txtLines.Length
                                Else
                                    sDriveLetter = ""
                                End If
                            End If
                            i1 += 1
                        Loop Until i1 >= txtLines(i).Length
                        If iFound <> 0 Then i = iFound
                        i += 1
                    Loop Until i >= txtLines.Length
                End If
                sNetDrv = sDriveLetter
            End If

            Try
                ' The listing file is removed in its own Try, so a failed delete does not discard
                ' the letter already found.
                System.IO.File.Delete(sAppPath.TrimEnd("\"c) & "\DataTemp\netusedrive.cyrera")
            Catch
            End Try
        Catch ex As Exception
        End Try

        Return sNetDrv

    End Function

    Public Sub cyreraNetUseDelete2K(ByVal sRootLetter As String)

        ' DELETES A NETWORK FOLDER UNDER W2K

        Dim s_UNC As String = "cmd /c Net use " & sRootLetter & " /delete"

        If Not cyreraIsSafeCmdArg(sRootLetter) Then Exit Sub

        Try
            Shell(s_UNC, AppWinStyle.Hide, True)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Nothing counts as acceptable. Spaces pass: a share or drive root is quoted where it goes to
    ''' net use.
    ''' </summary>
    Private Function cyreraIsSafeCmdArg(ByVal sArg As String) As Boolean

        ' REJECTS CHARACTERS THAT THE COMMAND INTERPRETER WOULD EXECUTE

        If sArg Is Nothing Then Return True
        ' The rejected set covers cmd's command separators, redirections, its escape character,
        ' variable expansion, quotes that would close the surrounding quoting, and line breaks.
        ' Example: "Z: & x" is rejected, while "\\srv\my share" passes.
        Return sArg.IndexOfAny(New Char() {""""c, "&"c, "|"c, "<"c, ">"c, "^"c, "%"c, ControlChars.Cr, ControlChars.Lf}) < 0

    End Function

    ''' <summary>
    ''' Formats a byte count with a unit text from the language file. The file's "..." placeholder,
    ''' or the whole "..." returned for a missing node, becomes the English unit. Limits: up to 1
    ''' uses the singular node, below 1000 plain bytes, below 1024000 kilobytes (1536 gives "1.5"),
    ''' below 1024000000 megabytes with two fixed decimals (5242880 gives "5.00"), and gigabytes
    ''' above that. Separators follow the current culture.
    ''' </summary>
    Public Function cyreraSizeFormat(ByVal dSize As Decimal, ByVal sLangFileXml As String) As String

        ' RETURNS WEIGHT OF A FOLDER

        Dim sInfoTxt As String = ""

        If dSize <= 1 Then
            sInfoTxt = Decimal.Round(dSize, 0) & " " & cyreraReadXml(sLangFileXml, "COPY__SZ0").Replace("...", "byte")
        ElseIf dSize < 1000 Then
            sInfoTxt = Decimal.Round(dSize, 0) & " " & cyreraReadXml(sLangFileXml, "COPY__SZ1").Replace("...", "bytes")
        ElseIf dSize < 1024000 Then
            sInfoTxt = Format(Decimal.Round(dSize / 1024, 2), "G") & " " & cyreraReadXml(sLangFileXml, "COPY__SZ2").Replace("...", "Kb")
        ElseIf dSize < 1024000000 Then
            sInfoTxt = Format(Decimal.Round(dSize / 1048576, 2), "Fixed") & " " & cyreraReadXml(sLangFileXml, "COPY__SZ3").Replace("...", "Mb")
        Else
            sInfoTxt = Format(Decimal.Round(dSize / 1073741824, 2), "Fixed") & " " & cyreraReadXml(sLangFileXml, "COPY__SZ4").Replace("...", "Gb")
        End If

        Return sInfoTxt

    End Function

    Public Function cyreraUsedFont() As String
        Return "Arial"
    End Function

    ''' <summary>
    ''' Stops every running process named allsavetimer, in any letter case, then starts
    ''' AllsaveTimer.exe from the application folder. Process.Start throws if that file is missing,
    ''' and nothing here catches it.
    ''' </summary>
    Public Sub cyreraRestartTimer()

        ' RESTARTS SAVETIMER

        Dim clp As Process() = System.Diagnostics.Process.GetProcesses
        For Each cl As Process In clp
            If cl.ProcessName.ToLower = "allsavetimer" Then
                cl.Kill()
            End If
        Next
        System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\AllsaveTimer.exe", "")

    End Sub

    ''' <summary>
    ''' Seeds the report on first use, then hands it to the viewer. When sFichReport is missing from
    ''' the application folder, a six-line entry is inserted: ":::", the current time, a header
    ''' text, a blank line, a message text and the application folder. It goes through
    ''' cyreraAddReportUpdate for "ReportUpdate.cyrera" and through cyreraAddInfoReport for any
    ''' other name.
    ''' </summary>
    Public Sub cyreraAffReport(ByVal sAppTitre As String, ByVal sVersion As String, ByVal sLang As String, ByVal sFichReport As String)

        ' DISPLAYS MESSAGES IN REPORTING FORMS

        If Not File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\" & sFichReport) Then
            Dim sLineReport(5) As String

            sLineReport(0) = ":::"
            sLineReport(1) = Now.ToString

            sLineReport(2) = cyreraReadXml("AllExe_" & sLang & ".xml", "REPORT__032")

            sLineReport(3) = ""
            sLineReport(5) = My.Application.Info.DirectoryPath

            If sFichReport = "ReportUpdate.cyrera" Then

                sLineReport(4) = cyreraReadXml("AllExe_" & sLang & ".xml", "REPORT__033")

                cyreraAddReportUpdate(sAppTitre, sVersion, sLang, sLineReport)

            Else

                sLineReport(4) = cyreraReadXml("AllExe_" & sLang & ".xml", "REPORT__038")

                cyreraAddInfoReport(sAppTitre, sVersion, sLang, sLineReport)

            End If

        End If

        Dim tsRepopt(6) As String
        tsRepopt(0) = "NemRep"
        tsRepopt(1) = sLang
        tsRepopt(2) = sVersion
        If sFichReport = "ReportUpdate.cyrera" Then
            tsRepopt(4) = "REPORT__009"
        Else
            tsRepopt(4) = "REPORT__008"
            ' For the other reports only the last ten characters of the name are kept, starting at
            ' position Length - 9.
            sFichReport = Mid(sFichReport, sFichReport.Length - 9)
        End If
        tsRepopt(3) = sFichReport
        tsRepopt(5) = sAppTitre
        ' The title maps to 1-4 through cyreraAppNumber, or to 0 for an unknown title.
        tsRepopt(6) = cyreraAppNumber(sAppTitre).ToString

        ' DataRep.cyrera is overwritten on every call in the system's default ANSI encoding. Each
        ' entry's index fixes its line: tag, language, version, file, message key, title, number.
        System.IO.File.WriteAllLines(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\DataRep.cyrera", tsRepopt, System.Text.Encoding.Default)
        System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\Nem_Report.exe")
        ' The calling thread blocks for 500 ms after the viewer process has been started.
        System.Threading.Thread.Sleep(500)

    End Sub

    ''' <summary>
    ''' Copies the lines into DataTemp\RepUpd.cyrera and has repo.dll merge them into
    ''' Data&lt;version&gt;\Report.cyrera. True means the insert call was found and ran, and the
    ''' StartRep result is ignored. DataTemp must exist, since the write is not guarded.
    ''' </summary>
    Public Function cyreraAddInfoReport(ByVal sAppTitre As String, ByVal sVersion As String, ByVal sLang As String, ByVal tsLineReport() As String) As Boolean

        Dim sDLL As String
        Dim ts(1) As String
        ts(0) = My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\Data" & sVersion & "\Report.cyrera"
        ts(1) = My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\DataTemp\RepUpd.cyrera"

        System.IO.File.WriteAllLines(ts(1), tsLineReport, System.Text.Encoding.Default)

        cyreraAddInfoReport = False
        ' The two-element ts reaches bDoInsert as two String arguments: the report to extend, then
        ' the temporary file holding the new lines.
        sDLL = cyreraCallDll_P(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\repo.dll", "InsertLineReport", "bDoInsert", ts)
        If sDLL <> "<Unfound>" Then
            cyreraAddInfoReport = True
        End If

        Dim tsRepInfo(4) As String
        tsRepInfo(0) = sAppTitre
        tsRepInfo(1) = sVersion
        tsRepInfo(2) = sLang
        tsRepInfo(3) = "NemReport_1"
        tsRepInfo(4) = "Data" & sVersion & "\Report.cyrera"

        ' Besides the title, version and language, sUpReport receives the report id "NemReport_1"
        ' and the report path relative to the application folder.
        cyreraCallDll_P(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\repo.dll", "StartRep", "sUpReport", tsRepInfo)

    End Function

    ''' <summary>
    ''' Counterpart of cyreraAddInfoReport for ReportUpdate.cyrera in the application folder,
    ''' staging the lines in DataTemp\RepUpdDL.cyrera. Returns True when the insert call was found.
    ''' The report id carries the application number, so "Alltransfer" gives "NemReport_2-3" and an
    ''' unknown title gives "NemReport_2-0".
    ''' </summary>
    Public Function cyreraAddReportUpdate(ByVal sAppTitre As String, ByVal sVersion As String, ByVal sLang As String, ByVal tsLineReport() As String) As Boolean

        Dim sDLL As String
        Dim ts(1) As String
        ts(0) = My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\ReportUpdate.cyrera"
        ts(1) = My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\DataTemp\RepUpdDL.cyrera"

        System.IO.File.WriteAllLines(ts(1), tsLineReport, System.Text.Encoding.Default)

        cyreraAddReportUpdate = False
        sDLL = cyreraCallDll_P(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\repo.dll", "InsertLineReport", "bDoInsert", ts)
        If sDLL <> "<Unfound>" Then
            cyreraAddReportUpdate = True
        End If

        Dim tsRepInfo(4) As String
        tsRepInfo(0) = sAppTitre
        tsRepInfo(1) = sVersion
        tsRepInfo(2) = sLang
        tsRepInfo(3) = "NemReport_2-" & cyreraAppNumber(sAppTitre).ToString
        tsRepInfo(4) = "ReportUpdate.cyrera"
        cyreraCallDll_P(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\repo.dll", "StartRep", "sUpReport", tsRepInfo)

    End Function

    ''' <summary>
    ''' Zips sSourceDir recursively into sZipFileName with SharpZipLib's FastZip, keeping empty
    ''' folders and passing sFileFilter as FastZip's file filter. Returns 1 on success; on failure
    ''' it shows the exception message and returns 0.
    ''' </summary>
    Public Function cyreraFastZipDir(ByVal sSourceDir As String, ByVal sZipFileName As String, ByVal sFileFilter As String) As Integer

        ' CREATES A ZIP FILE WITH THE CONTENT OF A GIVEN FOLDER

        cyreraFastZipDir = 0
        Try
            Dim z As New ICSharpCode.SharpZipLib.Zip.FastZip
            z.CreateEmptyDirectories = True
            z.CreateZip(sZipFileName, sSourceDir, True, sFileFilter)
            cyreraFastZipDir = 1
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Extracts sZipFileName into sTargetDir with FastZip, recreating empty folders and applying
    ''' sFileFilter to the entries. Returns 1 on success, or 0 after showing the error.
    ''' </summary>
    Public Function cyreraFastUnzipFile(ByVal sZipFileName As String, ByVal sTargetDir As String, ByVal sFileFilter As String) As Integer

        ' EXTRACTS A ZIP FILE IN A GIVEN FOLDER

        cyreraFastUnzipFile = 0

        Try
            Dim z As New ICSharpCode.SharpZipLib.Zip.FastZip
            z.CreateEmptyDirectories = True
            z.ExtractZip(sZipFileName, sTargetDir, sFileFilter)
            cyreraFastUnzipFile = 1
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the lines of Data&lt;version&gt;\fcoor.cyrera as a String array. When the file is
    ''' missing, the screen centre is written and returned: 1920 x 1080 gives "960" and "540", and
    ''' an odd width such as 1367 gives "683.5". The Data&lt;version&gt; folder must exist.
    ''' </summary>
    Public Function cyreraFormCoord(ByVal sVersion As String)

        ' FINDS COORDINATES TO OPEN AN APPLICATION WITH POSITION

        Dim sCoorPath As String = My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\Data" & sVersion & "\fcoor.cyrera"
        Dim vContent(1) As String

        If System.IO.File.Exists(sCoorPath) Then
            ' An existing file replaces the two-element array with all of its lines, so callers
            ' get whatever line count the file holds.
            vContent = System.IO.File.ReadAllLines(sCoorPath, System.Text.Encoding.Default)
        Else
            vContent(0) = CType(My.Computer.Screen.Bounds.Width / 2, String)
            vContent(1) = CType(My.Computer.Screen.Bounds.Height / 2, String)
            ' Writing the centre means later calls read the file instead of the screen.
            System.IO.File.WriteAllLines(sCoorPath, vContent, System.Text.Encoding.Default)
        End If

        Return vContent

    End Function

    ''' <summary>
    ''' Rebuilds a program line in the layout chosen by iLineLength (135, 84 or 138); any other
    ''' length returns sNewLine unchanged. A 135-character source is read as sUsedBy 1-50, sCompName
    ''' 51-67, "@" 68, sDateTime 69-76, sProgData 77-113 and sVersDat 114-135. Any other source is
    ''' read as sUsedBy 1-50, "@" 51, sDateTime 52-59, "@" 60, sVersProg 61-62, sVersDat 63-84, then
    ''' sCompName 85-101 and sProgData 102-138 when it has 138 characters.
    ''' </summary>
    Public Function cyreraConvLineInfo(ByVal sNewLine As String, ByVal iLineLength As Integer, ByVal sCompName As String, ByVal sPathPRJ As String) As String

        ' CONVERTS A LINE OF DATA.CYRERA WITH THE FIRST 3 NODES REMOVED

        Dim sVersDat As String
        Dim sDateTime As String
        Dim sUsedByNew As String
        Dim sUsedBy As String
        Dim sVersProg As String
        Dim sProgData As String
        Dim sTypProg As String

        ' The type flag is the second character of sVersDat in both layouts: column 115 of a
        ' 135-character line, column 64 otherwise.
        If sNewLine.Length = 135 Then
            sTypProg = Mid(sNewLine, 115, 1)
        Else
            sTypProg = Mid(sNewLine, 64, 1) ' MANAGES OLD DATA.CYRERA FILES
        End If

        Dim sPrjPath As String
        ' A "(" flag takes the .prj folder name from the first 50 columns, trimmed. Otherwise it
        ' comes from the eight characters in the sDateTime columns. Example: sPathPRJ "P:\prj", a
        ' flag other than "(" and "ABCD1234" at 69-76 give "P:\prj\ABCD1234.prj".
        If sTypProg = "(" Then
            sPrjPath = sPathPRJ.TrimEnd("\"c) & "\" & Mid(sNewLine, 1, 50).TrimEnd(" "c) & ".prj"
        Else
            If sNewLine.Length = 135 Then
                sPrjPath = sPathPRJ.TrimEnd("\"c) & "\" & Mid(sNewLine, 69, 8) & ".prj"
            Else
                sPrjPath = sPathPRJ.TrimEnd("\"c) & "\" & Mid(sNewLine, 52, 8) & ".prj"
            End If
        End If

        sUsedBy = Mid(sNewLine, 1, 50)
        sVersProg = "00"
        ' The two-character sVersProg comes from the start of the first line of version.txt inside
        ' that .prj folder, or stays "00" when the file is absent.
        If System.IO.File.Exists(sPrjPath.TrimEnd("\"c) & "\version.txt") Then
            Dim sContent() As String
            sContent = System.IO.File.ReadAllLines(sPrjPath.TrimEnd("\"c) & "\version.txt", System.Text.Encoding.Default)
            sVersProg = Mid(sContent(0), 1, 2)
        End If

        sUsedByNew = sCompName
        If sNewLine.Length = 135 Then
            sDateTime = Mid(sNewLine, 69, 8)
            sVersDat = Mid(sNewLine, 114, 22)
            sProgData = Mid(sNewLine, 77, 37)
        Else
            sDateTime = Mid(sNewLine, 52, 8)
            sVersDat = Mid(sNewLine, 63, 22)
            ' Old lines of any other length carry no program data, so the 37-character default
            ' block is used for sProgData.
            If sNewLine.Length = 138 Then
                sProgData = Mid(sNewLine, 102, 37)
            Else
                sProgData = "@000@00000000000000000000000000000000"
            End If
        End If

        ' The lengths add up only when sCompName has 17 characters: 50+17+1+8+37+22 = 135,
        ' 50+1+8+1+2+22 = 84, and 84+17+37 = 138.
        Select Case iLineLength
            Case 135
                sNewLine = sUsedBy & sUsedByNew & "@" & sDateTime & sProgData & sVersDat
            Case 84
                sNewLine = sUsedBy & "@" & sDateTime & "@" & sVersProg & sVersDat
            Case 138
                sNewLine = sUsedBy & "@" & sDateTime & "@" & sVersProg & sVersDat & sUsedByNew & sProgData
        End Select

        Return sNewLine

    End Function

    ''' <summary>
    ''' Converts a line to iLineLength using the same column layouts as cyreraConvLineInfo.
    ''' sCompName must be 17 characters to keep the target length.
    ''' </summary>
    Public Function cyreraChgLine(ByVal sNewLine As String, ByVal iLineLength As Integer, ByVal sCompName As String, ByVal sVersDat As String) As String

        ' CHANGES SEVERAL ELEMENTS OF THE PROG LINE IN DATA.CYRERA

        Dim sNewData As String = ""

        ' When the length changes, fields are moved between the two layouts. When it stays the
        ' same, only the sCompName columns are replaced.
        If iLineLength <> sNewLine.Length Then

            If iLineLength = 135 Then
                ' From an 84 or 138 line, Mid(51, 9) carries the "@" and the date/time into
                ' columns 68-76 of the new line, and the version data from column 63 ends it.
                sNewData = Mid(sNewLine, 1, 50) & sCompName & Mid(sNewLine, 51, 9)
                If sNewLine.Length = 138 Then
                    sNewData = sNewData & Mid(sNewLine, 102, 37)
                Else
                    ' A source without program data gets the same 37-character default block used
                    ' by cyreraConvLineInfo.
                    sNewData = sNewData & "@000@00000000000000000000000000000000"
                End If
                sNewData = sNewData & Mid(sNewLine, 63, 22)
            Else
                ' From a 135 line, Mid(69, 9) takes the date/time plus the character at 77, which
                ' lands at column 60. sVersDat then fills 61-62, so it must be two characters for
                ' the line to reach 84 or 138, and the version data from 114 fills 63-84.
                sNewData = Mid(sNewLine, 1, 50) & "@" & Mid(sNewLine, 69, 9) & sVersDat & Mid(sNewLine, 114)
                If iLineLength = 138 Then
                    sNewData = sNewData & sCompName & Mid(sNewLine, 77, 37)
                End If
            End If

            sNewLine = sNewData
        Else
            If iLineLength = 135 Then
                ' At the same length, a 135 line gets sCompName at 51-67 and a 138 line at 85-101.
                ' An 84 line is returned as its first 84 characters, that is, unchanged.
                sNewData = Mid(sNewLine, 1, 50) & sCompName & Mid(sNewLine, 68)
            ElseIf iLineLength = 138 Then
                sNewData = Mid(sNewLine, 1, 84) & sCompName & Mid(sNewLine, 102)
            Else
                sNewData = Mid(sNewLine, 1, 84)
            End If
            sNewLine = sNewData
        End If

        Return sNewLine

    End Function

End Class

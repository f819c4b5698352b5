''' <summary>
''' Starts the tool and holds its shared state: Main runs a chain of checks (single instance,
''' installed version, language file, registry paths, running host process, COM project, database
''' path, attribute list files), each of which sets iStopApp to 1 and silently skips every later
''' block on failure. When all pass, it reads the project's attributes, backs up the Std\PAM
''' configuration, loads the D2C and user option sets through LoadDataD2C, LoadDataUser and
''' ChargDataTxt, and copies one of the two sets into the working arrays before showing FormPrjAttr.
''' The module fields are the state that these steps fill and the forms then read.
''' </summary>
Module MainMod
    ''' <summary>
    ''' Active project number from the COM server; set to -100 when the COM call or the attribute
    ''' read fails, and checked below for 0 and -99 as returned by the read.
    ''' </summary>
    Friend iActPrjNum As Integer
    Friend iActFileNum As Integer
    Friend sAllpAttribNum As String
    Friend iTagEdited As Integer
    ''' <summary>
    ''' Value of the UsedAttributes key in PAM-Data.xml; "D2C" makes Main start with the D2C option
    ''' set instead of the user set.
    ''' </summary>
    Friend sUserD2C As String
    Friend bUserEdit As Boolean
    ''' <summary>
    ''' True when the HideEdit key reads exactly "True", and forced to True in D2C mode.
    ''' </summary>
    Friend bLoadedEdit As Boolean
    Friend bCheckChanged As Boolean
    Friend sEditNewValue As String
    Friend bFormCust As Boolean
    Friend sBWSid As String

    <STAThread()>
    Public Sub Main()

        Application.EnableVisualStyles()

        Dim iStopApp As Integer = 0

        ' Single-instance check: any process with this name but a different Id makes the new
        ' instance exit without a message.
        Dim myPreviousProcess As Process = Process.GetCurrentProcess()
        Dim myProcess As Process() = Process.GetProcessesByName("ProjectAttributesManager")
        For Each myProc As Process In myProcess
            If myPreviousProcess.Id <> myProc.Id Then
                If myPreviousProcess.ProcessName = myProc.ProcessName Then
                    iStopApp = 1
                End If
            End If
        Next

        If iStopApp = 0 Then
            'Search the Allplan version used
            Dim sPath As String() = IO.Directory.GetFiles(My.Application.Info.DirectoryPath.TrimEnd("\"c), "Allplan_20*.exe")
            If sPath.Length = 1 Then
                ' The file name minus the prefix gives the year, e.g. Allplan_2020.exe yields
                ' "2020"; CInt below throws if the remainder is not numeric.
                sVersionUsed = System.IO.Path.GetFileNameWithoutExtension(sPath(0)).Replace("Allplan_", "")
                'Search for C or L (registry path are different)
                If CInt(sVersionUsed) >= 2015 Then
                    sRegPath = ""
                End If
            Else
                sVersionUsed = "NO"
            End If

            If sVersionUsed = "NO" Then
                iStopApp = 1
            End If
        End If

        If iStopApp = 0 Then
            'Check the language
            sLang = cyreraTools.CyreraAllplanLang(sVersionUsed).ToLower
            '2022.0.2 : sLang bug loop if language not found
            Dim bLangBug As Boolean = False
            If sLang <> "fra" And sLang <> "eng" Then
                bLangBug = True
                sLang = "eng"
            End If
            sTradLang = "PAM\PAM_" & sLang & ".xml"

            ' A missing language file is reported first; the wrong-language warning only shows
            ' when the eng file exists.
            If Not IO.File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\" & sTradLang) Then
                MsgBox("Language file not found!" & vbNewLine & "Please reinstall Allplan PAM.", MsgBoxStyle.Exclamation, "Allplan PAM")
                iStopApp = 1
            Else
                If bLangBug = True Then
                    MsgBox("Wrong detected language!" & vbNewLine & "Please reinstall Allplan PAM.", MsgBoxStyle.Exclamation, "Allplan PAM")
                    iStopApp = 1
                End If
            End If
        End If

        If iStopApp = 0 Then
            'Delete the txt/cyrera file and the XML files
            If IO.File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM_Attr.cyrera") Then
                Try
                    IO.File.Delete(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM_Attr.cyrera")
                Catch ex As Exception
                End Try
            End If
            If IO.File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM_Attr_fra.cyrera") Then
                Try
                    IO.File.Delete(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM_Attr_fra.cyrera")
                Catch ex As Exception
                End Try
            End If
            If IO.File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM_Attr_eng.cyrera") Then
                Try
                    IO.File.Delete(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM_Attr_eng.cyrera")
                Catch ex As Exception
                End Try
            End If
            If IO.File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM_eng.xml") Then
                Try
                    IO.File.Delete(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM_eng.xml")
                Catch ex As Exception
                End Try
            End If
            If IO.File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM_fra.xml") Then
                Try
                    IO.File.Delete(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM_fra.xml")
                Catch ex As Exception
                End Try
            End If
            'Search for some path used
            Dim sNetManager As String = "off"
            ' NETMANAGER is read only up to 2020 (a missing value reads as ""). For later versions
            ' sNetManager stays "off", and the database is always taken from the Prj folder.
            If CInt(sVersionUsed) <= 2020 Then
                sNetManager = (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallTrace", "NETMANAGER", Nothing) & "").ToLower
            End If
            Dim sPathPrjU As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallRoot\CustomizedPaths", "Prj", "") 'Default 2020 is C:\ProgramData\Nemetschek\Allplan\2020\
            Dim sPathStdU As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallRoot\CustomizedPaths", "Std", "") 'Default 2020 is C:\ProgramData\Nemetschek\Allplan\2020\Std
            'Download data from a Net-Manager version
            Dim sNetDrive As String = ""
            ' From 2022 the network root comes from the Etc folder under
            ' ProgramDataDrive+ProgramDataPath; earlier versions join the NetDrive and NetPath
            ' registry values, e.g. "D:" and "\Data" give "D:\Data".
            If CDbl(sVersionUsed) >= 2022 Then
                Dim sPDD As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallRoot", "ProgramDataDrive", "") & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallRoot", "ProgramDataPath", "")
                sNetDrive = cyreraTools.CyreraReadNetManagerXml(IO.Path.Combine(sPDD, "Etc"))
            Else
                sNetDrive = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallRoot", "NetDrive", "") & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallRoot", "NetPath", "")
            End If
            ' An empty Prj registry value falls back to NetDrive\Prj, e.g. "D:\Data" gives
            ' "D:\Data\Prj".
            If sPathPrjU = "" Then
                sPrjPath = IO.Path.Combine(sNetDrive, "Prj")
            Else
                sPrjPath = sPathPrjU
            End If
            ' Only an older version with NETMANAGER "on" takes the database from NetDrive\Net;
            ' otherwise it sits in the Prj folder.
            If sNetManager = "on" Then
                sAttribFileName = IO.Path.Combine(sNetDrive, "Net\AllplanProjectDB.db3")
            Else
                sAttribFileName = IO.Path.Combine(sPrjPath, "AllplanProjectDB.db3")
            End If
            If sPathStdU <> "" Then
                sStdPath = sPathStdU
            Else
                sStdPath = IO.Path.Combine(sNetDrive, "Std")
            End If
            ' sEtcPath and sPrgPath are built by plain concatenation of registry values, so a
            ' missing value simply contributes nothing to the string.
            sEtcPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallRoot", "ProgramDataDrive", Nothing) & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallRoot", "ProgramDataPath", Nothing) & "\Etc"
            sPrgPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallRoot", "ProgramDrive", Nothing) & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallRoot", "ProgramPath", Nothing) & "\" & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software" & sRegPath & "\Nemetschek\Allplan\" & sVersionUsed & ".0\InstallRoot", "ProgramName", Nothing)
            ' Both the Std folder and the program executable must exist; otherwise the app stops
            ' without a message.
            If IO.Directory.Exists(sStdPath) And IO.File.Exists(sPrgPath) Then
                iStopApp = 0
            Else
                iStopApp = 1
            End If
        End If

        If iStopApp = 0 Then
            ' An empty PAM-Data.xml is deleted so the next block recreates it with all keys,
            ' TextSize defaulting to "1".
            If IO.File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM\PAM-Data.xml") Then
                If IO.File.ReadAllText(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM\PAM-Data.xml") = "" Then
                    Try
                        IO.File.Delete(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM\PAM-Data.xml")
                    Catch ex As Exception
                    End Try
                End If
            End If
            If Not IO.File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM\PAM-Data.xml") Then
                cyreraTools.CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM", "PAM-Data.xml", "UsedAttributes", "")
                cyreraTools.CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM", "PAM-Data.xml", "HideName", "")
                cyreraTools.CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM", "PAM-Data.xml", "HideEdit", "")
                cyreraTools.CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM", "PAM-Data.xml", "Top", "")
                cyreraTools.CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM", "PAM-Data.xml", "Left", "")
                cyreraTools.CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM", "PAM-Data.xml", "Height", "")
                cyreraTools.CyreraWriteXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM", "PAM-Data.xml", "TextSize", "1")
            End If
            sUserD2C = cyreraTools.CyreraReadXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM", "PAM-Data.xml", "UsedAttributes")

            'Check if Allplan version used is running
            Dim sAllplan() As Process = Process.GetProcessesByName("Allplan_" & sVersionUsed)
            ' The COM calls below need the matching host process to be running; otherwise the user
            ' is told and the app stops.
            If sAllplan.Length > 0 Then
                'Continue = OK, Allplan is started
            Else
                MsgBox(cyreraTools.CyreraReadXml(sTradLang, "INIT__002") & vbNewLine & cyreraTools.CyreraReadXml(sTradLang, "INIT__003"), MsgBoxStyle.Exclamation, cyreraTools.CyreraReadXml(sTradLang, "SOFT__PAM"))
                iStopApp = 1
            End If
        End If

        If iStopApp = 0 Then
            ' DoEvents lets the wait form paint before the blocking COM calls.
            FormWait.Show()
            System.Windows.Forms.Application.DoEvents()
            'Find the project number and the attributes file (after cptr import)
            Try
                Dim oApp As New NALLCOMSERVERLib.AllplApplication
                iActPrjNum = oApp.ActiveProject.Number ' >=1 : project, -1 : No database, -100 : OLE error
                sActPrjName = oApp.ActiveProject.Name
                sActPrjPath = oApp.ActiveProject.Path
            Catch ex As Exception 'Error -2147221005 (devenv.exe + OLE error)
                iActPrjNum = -100
                MsgBox(cyreraTools.CyreraReadXml(sTradLang, "STD__ERROR_COM_1") & vbNewLine & cyreraTools.CyreraReadXml(sTradLang, "STD__ERROR_COM_2").Replace("[@VERS@]", sVersionUsed) & vbNewLine & vbNewLine & cyreraTools.CyreraReadXml(sTradLang, "STD__ERROR_E"), MsgBoxStyle.Critical, cyreraTools.CyreraReadXml(sTradLang, "SOFT__PAM"))
                iStopApp = 1
            End Try
            If iStopApp = 0 Then
                '2021.1.2 : bug path 64 bits
                If sActPrjPath <> "" Then
                    Dim FsoMS As Scripting.FileSystemObject = New Scripting.FileSystemObject
                    Dim pathObj As Scripting.Drive = FsoMS.GetDrive(FsoMS.GetDriveName(sActPrjPath))
                    Dim sShareName As String = pathObj.ShareName
                    If sShareName <> "" Then
                        Dim sDriveLetter As String = System.IO.Path.GetPathRoot(sActPrjPath)
                        sActPrjPath = sActPrjPath.Replace(sDriveLetter, sShareName.TrimEnd("\\") & "\")
                    End If
                    Dim pathObj2 As Scripting.Drive = FsoMS.GetDrive(FsoMS.GetDriveName(sPrjPath))
                    Dim sShareName2 As String = pathObj2.ShareName
                    If sShareName2 <> "" Then
                        Dim sDriveLetter2 As String = System.IO.Path.GetPathRoot(sPrjPath)
                        sPrjPath = sPrjPath.Replace(sDriveLetter2, sShareName2.TrimEnd("\\") & "\")
                    End If
                    ' Case-insensitive prefix test: the first sPrjPath.Length characters of the
                    ' project path must equal sPrjPath, e.g. "X:\Prj\P1" passes against "x:\prj";
                    ' a project outside the Prj folder stops the app.
                    If String.Compare(Mid(sActPrjPath, 1, sPrjPath.Length), sPrjPath, True) <> 0 Then
                        MsgBox(cyreraTools.CyreraReadXml(sTradLang, "INIT__PATH1") & vbNewLine & vbNewLine & cyreraTools.CyreraReadXml(sTradLang, "INIT__PATH4") & vbNewLine & vbNewLine & "————————————————————————————" & vbNewLine & vbNewLine & "- db3: " & vbNewLine & IO.Path.GetDirectoryName(sActPrjPath) & vbNewLine & "- prj: " & vbNewLine & sPrjPath, MsgBoxStyle.Critical, cyreraTools.CyreraReadXml(sTradLang, "SOFT__PAM"))
                        iStopApp = 1
                    End If
                End If
            End If

            If iStopApp = 0 Then
                'Chargement de la liste
                If IO.File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM\PAM_Attr.cyrera") Then
                    cyreraTools.AttribList()
                    'Chargement des intitulés des attributs
                    If IO.File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM\PAM_Attr_" & sLang & ".cyrera") Then
                        ChargDataTxt() 'Build each attribute final name + checs if user or prj attribute
                    Else
                        FormWait.Hide()
                        iStopApp = 1
                    End If
                Else
                    FormWait.Hide()
                    iStopApp = 1
                End If
            End If

            If iStopApp = 0 Then
                'Traitement à effectuer (chargement dans la progressBar)
                '1) Chargement des attributs pour l'affichage
                Try
                    ' The read returns an untyped result cast to a 2-D string array; any failure,
                    ' including the cast, is treated as the -100 error.
                    tsAttributes = CType(MyAttrRW.CyreraAttrReadAll(sAttribFileName, iActPrjNum.ToString), String(,))
                Catch ex As Exception
                    iActPrjNum = -100
                    MsgBox(cyreraTools.CyreraReadXml(sTradLang, "STD__ERROR_86_64_1") & vbNewLine & cyreraTools.CyreraReadXml(sTradLang, "STD__ERROR_86_64_2") & vbNewLine & vbNewLine & cyreraTools.CyreraReadXml(sTradLang, "STD__ERROR_E"), MsgBoxStyle.Critical, cyreraTools.CyreraReadXml(sTradLang, "SOFT__PAM"))
                    iStopApp = 1
                End Try
                ' 0 and -99 are codes the read leaves in iActPrjNum; each stops start-up with its
                ' own message.
                If iActPrjNum = 0 Then
                    MsgBox(cyreraTools.CyreraReadXml(sTradLang, "INIT__PRJ0") & " (<        >)." & vbNewLine & vbNewLine & cyreraTools.CyreraReadXml(sTradLang, "INIT__PRJ1"), MsgBoxStyle.Exclamation, cyreraTools.CyreraReadXml(sTradLang, "SOFT__PAM"))
                    iStopApp = 1
                End If
                If iActPrjNum = -99 Then
                    MsgBox(cyreraTools.CyreraReadXml(sTradLang, "INIT__NDW0") & vbNewLine & cyreraTools.CyreraReadXml(sTradLang, "INIT__NDW1") & vbNewLine & vbNewLine & cyreraTools.CyreraReadXml(sTradLang, "INIT__NDW2"), MsgBoxStyle.Exclamation, cyreraTools.CyreraReadXml(sTradLang, "SOFT__PAM"))
                    iStopApp = 1
                End If
            End If

            If iStopApp = 0 Then
                'Sauvegarde des fichiers de configuration avant MAJ
                If Not IO.Directory.Exists(sStdPath.TrimEnd("\"c) & "\PAM") Then
                    IO.Directory.CreateDirectory(sStdPath.TrimEnd("\"c) & "\PAM")
                End If
                ' Each file directly under Std\PAM is copied into PAMSAVE, overwriting the
                ' previous backup; subfolders, including PAMSAVE, are not copied.
                IO.Directory.CreateDirectory(sStdPath.TrimEnd("\"c) & "\PAM\PAMSAVE")
                For i As Integer = 0 To IO.Directory.GetFiles(sStdPath.TrimEnd("\"c) & "\PAM\").Length - 1
                    IO.File.Copy(IO.Directory.GetFiles(sStdPath.TrimEnd("\"c) & "\PAM\")(i), IO.Directory.GetFiles(sStdPath.TrimEnd("\"c) & "\PAM\")(i).Replace("PAM\", "PAM\PAMSAVE\"), True)
                Next
                'Chargement de la config D2C
                LoadDataD2C()
                'Chargement de la config User
                LoadDataUser()

                'Réinitialisation à l'essai pour éviter les erreurs sur les tableaux
                ReDim Preserve tsInitAttribValue(iPamMaxAttr)
                ' Every working array gets iPamMaxAttr+1 entries, one per attribute line, so the
                ' loops below and the forms can index 0 to iPamMaxAttr.
                ReDim Preserve tsD2CAttribValue(iPamMaxAttr)
                ReDim Preserve tsUserAttribValue(iPamMaxAttr)
                ReDim Preserve tsCustAttribName(iPamMaxAttr)
                ReDim Preserve tsCustCheckBox(iPamMaxAttr)
                ReDim Preserve tsCustChecked(iPamMaxAttr)
                ReDim Preserve tsAttribUsed(iPamMaxAttr)
                ReDim Preserve tsAttribValue(iPamMaxAttr)

                If cyreraTools.CyreraReadXmlPath(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM", "PAM-Data.xml", "HideEdit") = "True" Then
                    bUserEdit = True
                Else
                    bUserEdit = False
                End If
                'Start in Custom D2C mode
                If sUserD2C = "D2C" Then
                    bUserEdit = True
                    For i As Integer = 0 To iPamMaxAttr
                        tsCustAttribName(i) = MyAttrProj(i).CyreraD2CName
                        tsCustCheckBox(i) = MyAttrProj(i).CyreraD2CCheck
                        tsCustChecked(i) = MyAttrProj(i).CyreraD2CCheckState
                        tsAttribUsed(i) = MyAttrProj(i).CyreraD2CUsed
                        tsAttribValue(i) = tsD2CAttribValue(i)
                    Next
                Else
                    For i As Integer = 0 To iPamMaxAttr
                        tsCustAttribName(i) = MyAttrProj(i).CyreraUserName
                        tsCustCheckBox(i) = MyAttrProj(i).CyreraUserCheck
                        tsCustChecked(i) = MyAttrProj(i).CyreraUserCheckState
                        tsAttribUsed(i) = MyAttrProj(i).CyreraUserUsed
                        tsAttribValue(i) = tsUserAttribValue(i)
                    Next
                End If

                ' The modal dialog is shown again for as long as iDoLoop is non-zero after it
                ' closes.
                Do
                    FormPrjAttr.ShowDialog()
                Loop While iDoLoop <> 0

                FormWait.Hide()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Parses the language attribute list and builds one ClAttrProj per line, combining the list's
    ''' number and name with the D2C and user options found at the same index.
    ''' </summary>
    Public Sub ChargDataTxt()
        ' Encoding.Default reads the file with the system ANSI code page, as the files in Std\PAM
        ' are read too.
        Dim tsLines() As String = IO.File.ReadAllLines(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM\PAM_Attr_" & sLang & ".cyrera", System.Text.Encoding.Default)
        Dim tsNum(tsLines.Length - 1) As String
        Dim tsName(tsLines.Length - 1) As String
        Dim i As Integer
        For i = 0 To tsLines.Length - 1
            ' Each line holds a 4-digit number, one separator character and the name, e.g. "0012
            ' Height" gives number "12" and name "Height"; a non-numeric prefix makes CInt throw.
            tsNum(i) = CInt(Mid(tsLines(i), 1, 4)).ToString
            tsName(i) = Mid(tsLines(i), 6)
        Next
        ' These run while iPamMaxAttr still holds its earlier value, so each option array is sized
        ' from that value, not from the line count set just after; element j of each option array
        ' must exist for every line j.
        LoadDataD2C()
        LoadDataUser()
        ' The line count fixes iPamMaxAttr, e.g. 340 lines give 339, and every later array is
        ' sized from it.
        iPamMaxAttr = tsNum.Length - 1
        For j As Integer = 0 To tsLines.Length - 1
            ReDim Preserve MyAttrProj(j)
            MyAttrProj(j) = New ClAttrProj()
            MyAttrProj(j).CyreraAttrNum = Convert.ToInt32(tsNum(j))
            MyAttrProj(j).CyreraAllplanName = tsName(j)
            MyAttrProj(j).CyreraD2CName = tsD2CCustAttribName(j)
            ' Case-insensitive, so "true" and "TRUE" count as used; empty or Nothing entries
            ' (padding from ReDim Preserve) give False.
            If String.Compare(tsD2CAttribUsed(j), "True", True) = 0 Then
                MyAttrProj(j).CyreraD2CUsed = True
            Else
                MyAttrProj(j).CyreraD2CUsed = False
            End If
            MyAttrProj(j).CyreraD2CCheck = tsD2CCustCheckBox(j)
            MyAttrProj(j).CyreraD2CCheckState = tsD2CCustChecked(j)
            MyAttrProj(j).CyreraUserName = tsUserCustAttribName(j)
            If String.Compare(tsUserAttribUsed(j), "True", True) = 0 Then
                MyAttrProj(j).CyreraUserUsed = True
            Else
                MyAttrProj(j).CyreraUserUsed = False
            End If
            MyAttrProj(j).CyreraUserCheck = tsUserCustCheckBox(j)
            MyAttrProj(j).CyreraUserCheckState = tsUserCustChecked(j)
        Next
    End Sub

    ''' <summary>
    ''' Loads the user option set from four Std\PAM files, one line per attribute; a missing file
    ''' resets the existing entries to defaults ("", "False", "0") without changing the array
    ''' length.
    ''' </summary>
    Friend Sub LoadDataUser()
        If IO.File.Exists(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CAN.cyrera") Then
            tsUserCustAttribName = IO.File.ReadAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CAN.cyrera", System.Text.Encoding.Default)
        Else
            Dim i As Integer = 0
            For i = 0 To tsUserCustAttribName.Length - 1
                tsUserCustAttribName(i) = ""
            Next
        End If
        If IO.File.Exists(sStdPath.TrimEnd("\"c) & "\PAM\PAM_PAU.cyrera") Then
            tsUserAttribUsed = IO.File.ReadAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PAM_PAU.cyrera", System.Text.Encoding.Default)
        Else
            Dim i As Integer = 0
            For i = 0 To tsUserAttribUsed.Length - 1
                tsUserAttribUsed(i) = "False"
            Next
        End If
        If IO.File.Exists(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CHK.cyrera") Then
            tsUserCustCheckBox = IO.File.ReadAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CHK.cyrera", System.Text.Encoding.Default)
        Else
            Dim i As Integer = 0
            For i = 0 To tsUserCustCheckBox.Length - 1
                tsUserCustCheckBox(i) = "0"
            Next
        End If
        If IO.File.Exists(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CHKSTATE.cyrera") Then
            tsUserCustChecked = IO.File.ReadAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CHKSTATE.cyrera", System.Text.Encoding.Default)
        Else
            Dim i As Integer = 0
            For i = 0 To tsUserCustChecked.Length - 1
                tsUserCustChecked(i) = "0"
            Next
        End If
        ' Resizing to iPamMaxAttr+1 cuts longer files and pads shorter ones with Nothing, so the
        ' arrays match the attribute count current at call time; at iPamMaxAttr = -1 they become
        ' empty.
        ReDim Preserve tsUserCustAttribName(iPamMaxAttr)
        ReDim Preserve tsUserAttribUsed(iPamMaxAttr)
        ReDim Preserve tsUserCustCheckBox(iPamMaxAttr)
        ReDim Preserve tsUserCustChecked(iPamMaxAttr)
        ReDim Preserve tsUserAttribValue(iPamMaxAttr)
    End Sub

    ''' <summary>
    ''' Same as LoadDataUser for the D2C option set, read from the files ending in D2C and with the
    ''' same defaults and resizing.
    ''' </summary>
    Friend Sub LoadDataD2C()
        If IO.File.Exists(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CAND2C.cyrera") Then
            tsD2CCustAttribName = IO.File.ReadAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CAND2C.cyrera", System.Text.Encoding.Default)
        Else
            Dim i As Integer = 0
            For i = 0 To tsD2CCustAttribName.Length - 1
                tsD2CCustAttribName(i) = ""
            Next
        End If
        If IO.File.Exists(sStdPath.TrimEnd("\"c) & "\PAM\PAM_PAUD2C.cyrera") Then
            tsD2CAttribUsed = IO.File.ReadAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PAM_PAUD2C.cyrera", System.Text.Encoding.Default)
        Else
            Dim i As Integer = 0
            For i = 0 To tsD2CAttribUsed.Length - 1
                tsD2CAttribUsed(i) = "False"
            Next
        End If
        If IO.File.Exists(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CHKD2C.cyrera") Then
            tsD2CCustCheckBox = IO.File.ReadAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CHKD2C.cyrera", System.Text.Encoding.Default)
        Else
            Dim i As Integer = 0
            For i = 0 To tsD2CCustCheckBox.Length - 1
                tsD2CCustCheckBox(i) = "0"
            Next
        End If
        If IO.File.Exists(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CHKSTATED2C.cyrera") Then
            tsD2CCustChecked = IO.File.ReadAllLines(sStdPath.TrimEnd("\"c) & "\PAM\PAM_CHKSTATED2C.cyrera", System.Text.Encoding.Default)
        Else
            Dim i As Integer = 0
            For i = 0 To tsD2CCustChecked.Length - 1
                tsD2CCustChecked(i) = "0"
            Next
        End If
        ' Padding entries are Nothing rather than the defaults above; ChargDataTxt reads a Nothing
        ' used flag as False.
        ReDim Preserve tsD2CCustAttribName(iPamMaxAttr)
        ReDim Preserve tsD2CAttribUsed(iPamMaxAttr)
        ReDim Preserve tsD2CCustCheckBox(iPamMaxAttr)
        ReDim Preserve tsD2CCustChecked(iPamMaxAttr)
        ReDim Preserve tsD2CAttribValue(iPamMaxAttr)
    End Sub

    Friend MyAttrProj() As ClAttrProj 'Structure for contain all attributes options (ALLPLAN + USER + D2C)
    Friend MyAttrRW As New ClAttrRW() 'Class to read/write the +attributes in Allplan

    Friend sLang As String = ""

    ''' <summary>
    ''' Evaluated once when the module is first used, as are the other initialised fields below.
    ''' </summary>
    Friend iDPI As Integer = cyreraTools.CyreraDPI()
    Friend iTextSize As Integer = 96
    Friend iTextSize2 As Integer = 96
    Friend dRatioSize As Decimal = 1
    Friend dRatioSize2 As Decimal = 1
    Friend iDoLoop As Integer = 0
    ''' <summary>
    ''' Registry subpath inserted after "Software" in every registry key built in Main; it is
    ''' overwritten with "" for versions from 2015.
    ''' </summary>
    Friend sRegPath As String = cyreraTools.CyreraIs64bits("PAM", "Reg")
    Friend sMyApplicationPathWBS As String = My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\"
    ''' <summary>
    ''' -1 means no attribute list loaded yet; arrays sized from it then have no entries.
    ''' </summary>
    Friend iPamMaxAttr As Integer = -1
    Friend sVersionUsed As String = "NO"
    Friend sActPrjName As String = ""
    Friend sActPrjPath As String = ""
    Friend sAttribFileName As String = ""
    Friend sPrjPath As String = ""
    Friend sStdPath As String = ""
    Friend sEtcPath As String = ""
    Friend sPrgPath As String = ""
    ''' <summary>
    ''' Filled by CyreraAttrReadAll in Main; the 2-by-1 size is only the starting shape.
    ''' </summary>
    Friend tsAttributes(1, 0) As String 'Attributes for the part
    ''' <summary>
    ''' The tsCust*, tsAttribUsed and tsAttribValue arrays are the working set, copied in Main from
    ''' either the D2C or the user arrays depending on sUserD2C.
    ''' </summary>
    Friend tsCustAttribName(0) As String 'Allplan custom attributes names
    Friend tsCustCheckBox(0) As String 'Allplan custom attributes checkbox
    Friend tsCustChecked(0) As String 'Allplan custom attributes checkbox checked
    Friend tsAttribValue(0) As String 'Attributes used or not
    Friend tsAttribUsed(0) As String 'Attributes used or not
    Friend tsUserCustAttribName(0) As String 'Allplan user custom attributes names
    Friend tsUserCustCheckBox(0) As String 'Allplan user custom attributes checkbox
    Friend tsUserCustChecked(0) As String 'Allplan user custom attributes checkbox checked
    Friend tsUserAttribValue(0) As String 'Attributes value by user
    Friend tsUserAttribUsed(0) As String 'Attributes used by user or not
    Friend tsD2CCustAttribName(0) As String 'Allplan d2c custom attributes names
    Friend tsD2CCustCheckBox(0) As String 'Allplan d2c custom attributes checkbox
    Friend tsD2CCustChecked(0) As String 'Allplan d2c custom attributes checkbox checked
    Friend tsD2CAttribValue(0) As String 'Attributes value by user
    Friend tsD2CAttribUsed(0) As String 'Attributes used by user or not
    ''' <summary>
    ''' Resized in Main like the others, but not filled anywhere in this module.
    ''' </summary>
    Friend tsInitAttribValue(0) As String 'Attributes values when start
    Friend iMaxProgress As Integer = 340
    ''' <summary>
    ''' Replaced in Main by the path for the detected language before any message text is read.
    ''' </summary>
    Friend sTradLang As String = "PAM\PAM_fra.xml" 'Default language

End Module

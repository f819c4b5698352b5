' Gathers helpers for the attribute tool: registry reads that choose between the 64-bit view and
' the Wow6432Node path, the Allplan language lookup, single-element XML settings reads and writes,
' the NetManager path and the attribute list build. Most helpers catch their own exceptions and
' fall back to a default such as 96, "eng", "..." or an empty string. ChangeDataToUser and
' ChangeDataToD2C swap two attribute sets through the module-wide arrays and MyAttrProj, and must
' be called alternately so each saves the shown set before loading the other. AttribList merges
' PAM_Attr.cyrera with Allplan's attribute names, taken from attrib.000 or from XML read by
' CyreraReadXmlAttr.
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Xml

Module cyreraTools
    ''' <summary>
    ''' Returns the current user's AppliedDPI value, or 96 when the value is absent or the read
    ''' throws.
    ''' </summary>
    Function CyreraDPI() As Integer
        Try
            CyreraDPI = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Control Panel\Desktop\WindowMetrics", "AppliedDPI", 96)
        Catch ex As Exception
            CyreraDPI = 96
        End Try
    End Function
    ''' <summary>
    ''' Returns "" when the given value under HKLM Software\Nemetschek is found through
    ''' CyreraReadRegistry, else "\Wow6432Node" for insertion after "SOFTWARE" in later paths. A
    ''' missing value comes back as Nothing, which VB compares equal to "", so it also yields
    ''' "\Wow6432Node".
    ''' </summary>
    Function CyreraIs64bits(sRegTestKey As String, sRegTestValue As String) As String
        If CyreraReadRegistry("HKEY_LOCAL_MACHINE", "Software\Nemetschek\" & sRegTestKey, sRegTestValue, Nothing) <> "" Then Return ""
        Return "\Wow6432Node"
    End Function
    ''' <summary>
    ''' On a 64-bit system, paths without Wow6432Node are opened in the 64-bit view of LocalMachine,
    ''' so sKeyPart is not used there, and the default is returned when the subkey is missing. Paths
    ''' containing Wow6432Node, and every path on a 32-bit system, go through My.Computer.Registry
    ''' with the hive prefix.
    ''' </summary>
    Function CyreraReadRegistry(sKeyPart As String, sKeyPath As String, sKeyName As String, sDefaultValue As String) As String
        If Environment.Is64BitOperatingSystem Then
            If sKeyPath.Contains("\Wow6432Node") Then
                Return My.Computer.Registry.GetValue(sKeyPart & "\" & sKeyPath, sKeyName, sDefaultValue)
            Else
                Dim key As RegistryKey
                Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                    key = baseKey.OpenSubKey(sKeyPath)
                End Using
                If Not key Is Nothing Then
                    Using key
                        Return CType(key.GetValue(sKeyName, sDefaultValue), String)
                    End Using
                Else
                    Return sDefaultValue
                End If
            End If
        Else
            Return My.Computer.Registry.GetValue(sKeyPart & "\" & sKeyPath, sKeyName, sDefaultValue)
        End If
    End Function
    Function CyreraAllplanLang(sVersion As String) As String
        CyreraAllplanLang = "eng"
        Try
            ' Val keeps the leading number, so "2019" becomes "2019.0", the key name used under
            ' Nemetschek\Allplan.
            sVersion = Val(sVersion).ToString & ".0"
            Dim sIs64bits As String = CyreraIs64bits("Allplan\" & sVersion & "\InstallTrace", "Language")
            ' The user's own setting wins; the machine InstallTrace value is read only when this
            ' one is empty or absent.
            CyreraAllplanLang = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Nemetschek\Allplan\" & sVersion & "\Settings", "Language", "")
            If CyreraAllplanLang = "" Then CyreraAllplanLang = CyreraReadRegistry("HKEY_LOCAL_MACHINE", "SOFTWARE" & sIs64bits & "\Nemetschek\Allplan\" & sVersion & "\InstallTrace", "Language", "")
            If CyreraAllplanLang.ToLower <> "fra" And CyreraAllplanLang.ToUpper <> "eng" Then CyreraAllplanLang = "eng"
        Catch ex As Exception
            CyreraAllplanLang = "eng"
        End Try
        Return CyreraAllplanLang.ToLower
    End Function
    Function CyreraReadXml(sFileName As String, sXmlNode As String) As String
        Return CyreraReadXmlPath(My.Application.Info.DirectoryPath, sFileName, sXmlNode)
    End Function
    ''' <summary>
    ''' Returns the text of the first element with the tag name anywhere in the file, or "..." when
    ''' loading fails or no such element exists. Every "[line]" marker is then replaced by a line
    ''' break, so "A[line]B" comes back as two lines.
    ''' </summary>
    Function CyreraReadXmlPath(sFilePath As String, sFileName As String, sXmlNode As String) As String
        CyreraReadXmlPath = "..."
        Try
            Dim oXmlDoc As XmlDocument = New XmlDocument
            oXmlDoc.Load(sFilePath.TrimEnd("\"c) & "\" & sFileName)
            Dim oXmlNodeList As XmlNodeList = oXmlDoc.GetElementsByTagName(sXmlNode)
            If oXmlNodeList.Count > 0 Then CyreraReadXmlPath = oXmlNodeList(0).InnerText
        Catch ex As Exception
        End Try
        CyreraReadXmlPath = Replace(CyreraReadXmlPath, "[line]", vbNewLine)
    End Function
    Sub CyreraWriteXml(sFileName As String, sXmlNode As String, sXmlValue As String)
        ' Writes go under LocalApplicationData, while CyreraReadXml reads the application
        ' folder. Values written here are therefore not read back by CyreraReadXml.
        CyreraWriteXmlPath(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData).TrimEnd("\"c) & "\Nemetschek\" & My.Application.Info.ProductName & "\", sFileName, sXmlNode, sXmlValue)
    End Sub
    ''' <summary>
    ''' Creates a document with a declaration and an "XXX" root when the file is missing, otherwise
    ''' loads it. The first element with the tag gets the new text; without one, a new element is
    ''' added under the root. Any failure, such as a load error leaving no root or a missing folder
    ''' on save, is swallowed and the file stays as it was.
    ''' </summary>
    Sub CyreraWriteXmlPath(sFilePath As String, sFileName As String, sXmlNode As String, sXmlValue As String)
        Dim oXmlDoc As XmlDocument = New XmlDocument
        If Not IO.File.Exists(sFilePath.TrimEnd("\"c) & "\" & sFileName) Then
            Try
                oXmlDoc.AppendChild(oXmlDoc.CreateXmlDeclaration("1.0", "UTF-8", ""))
                oXmlDoc.AppendChild(oXmlDoc.CreateElement("XXX"))
            Catch ex As Exception
            End Try
        Else
            Try
                oXmlDoc.Load(sFilePath.TrimEnd("\"c) & "\" & sFileName)
            Catch ex As Exception
            End Try
        End If
        Try
            Dim oXmlNodeList As XmlNodeList = oXmlDoc.GetElementsByTagName(sXmlNode)
            If oXmlNodeList.Count > 0 Then
                oXmlNodeList(0).InnerText = sXmlValue
            Else
                Dim Root As XmlNode = oXmlDoc.DocumentElement
                Dim newNode As XmlElement = oXmlDoc.CreateElement(sXmlNode)
                newNode.InnerText = sXmlValue
                Root.AppendChild(newNode)
            End If
            oXmlDoc.Save(sFilePath.TrimEnd("\"c) & "\" & sFileName)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The file is decoded as UTF-16 (Encoding.Unicode), rejoined line by line and parsed from the
    ''' string. The result is the text of the first Path element, or "" if the file is absent,
    ''' unparsable or has no such element.
    ''' </summary>
    Function CyreraReadNetManagerXml(sFilePath As String) As String
        CyreraReadNetManagerXml = ""
        If IO.File.Exists(IO.Path.Combine(sFilePath, "NetManager.xml")) Then
            Try
                Dim oLines As String() = IO.File.ReadAllLines(IO.Path.Combine(sFilePath, "NetManager.xml"), System.Text.Encoding.Unicode)
                Dim sNetManagerXml As String = ""
                Dim i As Integer
                For i = 0 To UBound(oLines)
                    sNetManagerXml = sNetManagerXml & oLines(i) & vbNewLine
                Next i

                Dim oXmlDoc As XmlDocument = New XmlDocument
                oXmlDoc.LoadXml(sNetManagerXml)
                Dim oXmlNodeList As XmlNodeList = oXmlDoc.GetElementsByTagName("Path")
                If oXmlNodeList.Count > 0 Then
                    CyreraReadNetManagerXml = oXmlNodeList.Item(0).InnerText
                End If
            Catch ex As Exception

            End Try
        End If
    End Function
    Private Function IsAllplanRunning() As Boolean
        Try
            ' Returns True when an object of the COM class with this CLSID can be created, and
            ' False when activation throws.
            Dim App As NALLCOMSERVERLib.AllplApplication = Activator.CreateInstance(Marshal.GetTypeFromCLSID(New Guid("D8CFBF83-AFC7-11D2-A4F4-0000D1106F9C")))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function SetProjectAttributes(ByVal PrjNr As Integer) As Boolean
        ' Collapses the progress bar, repaints and pumps pending messages so FormWait shows before
        ' the blocking write.
        FormWait.PictureBox1.Width = 0
        FormWait.Refresh()
        Application.DoEvents()
        Try
            ' Any exception is shown to the user and the function still returns True, so callers
            ' cannot tell a failed write from a successful one.
            MyAttrRW.CyreraAttrWriteAll(sAttribFileName, PrjNr.ToString, tsAttribValue, tsInitAttribValue, sLang, sActPrjPath)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Assumes the attribute name, checkbox, checked, used and value arrays, MyAttrProj and both
    ''' control arrays have at least tsAttribValue.Length entries. The first loop stores the shown
    ''' set as D2C and the second loads the saved User set. Calling it twice in a row would
    ''' overwrite the D2C set with User data.
    ''' </summary>
    Friend Sub ChangeDataToUser()
        For i As Integer = 0 To tsAttribValue.Length - 1 Step 1
            MyAttrProj(i).CyreraD2CName = tsCustAttribName(i)
            MyAttrProj(i).CyreraD2CCheck = tsCustCheckBox(i)
            MyAttrProj(i).CyreraD2CCheckState = tsCustChecked(i)
            ' CBool accepts only Boolean words or numeric text here; any other text in
            ' tsAttribUsed throws.
            MyAttrProj(i).CyreraD2CUsed = CBool(tsAttribUsed(i))
            ' A "True" flag means the value sits in the combo box; otherwise the text box holds
            ' it.
            If tsAttribUsed(i) = "True" Then
                tsAttribValue(i) = FormPrjAttr.MyComboBoxValue(i).Text
            Else
                tsAttribValue(i) = FormPrjAttr.MyTextBoxValue(i).Text
            End If
            tsD2CAttribValue(i) = tsAttribValue(i)
        Next
        For i As Integer = 0 To tsAttribValue.Length - 1 Step 1
            tsCustAttribName(i) = MyAttrProj(i).CyreraUserName
            tsCustCheckBox(i) = MyAttrProj(i).CyreraUserCheck
            tsCustChecked(i) = MyAttrProj(i).CyreraUserCheckState
            tsAttribUsed(i) = MyAttrProj(i).CyreraUserUsed
            tsAttribValue(i) = tsUserAttribValue(i)
            FormPrjAttr.MyComboBoxValue(i).Text = tsAttribValue(i)
        Next
    End Sub

    Friend Sub ChangeDataToD2C()
        ' Mirror of ChangeDataToUser: the shown set is saved as User and the D2C set is loaded, so
        ' the two calls must alternate.
        For i As Integer = 0 To tsAttribValue.Length - 1 Step 1
            MyAttrProj(i).CyreraUserName = tsCustAttribName(i)
            MyAttrProj(i).CyreraUserCheck = tsCustCheckBox(i)
            MyAttrProj(i).CyreraUserCheckState = tsCustChecked(i)
            MyAttrProj(i).CyreraUserUsed = CBool(tsAttribUsed(i))
            If tsAttribUsed(i) = "True" Then
                tsAttribValue(i) = FormPrjAttr.MyComboBoxValue(i).Text
            Else
                tsAttribValue(i) = FormPrjAttr.MyTextBoxValue(i).Text
            End If
            tsUserAttribValue(i) = tsAttribValue(i)
        Next
        For i As Integer = 0 To tsAttribValue.Length - 1 Step 1
            tsCustAttribName(i) = MyAttrProj(i).CyreraD2CName
            tsCustCheckBox(i) = MyAttrProj(i).CyreraD2CCheck
            tsCustChecked(i) = MyAttrProj(i).CyreraD2CCheckState
            tsAttribUsed(i) = MyAttrProj(i).CyreraD2CUsed
            tsAttribValue(i) = tsD2CAttribValue(i)
            FormPrjAttr.MyComboBoxValue(i).Text = tsAttribValue(i)

        Next
    End Sub

    ''' <summary>
    ''' Writes PAM\PAM_Attr_&lt;sLang&gt;.cyrera with one output line per input line of
    ''' PAM_Attr.cyrera, each starting with a four-digit attribute number and a separator.
    ''' sVersionUsed is compared as text, which orders four-digit years correctly, for example
    ''' "2010" &lt; "2011".
    ''' </summary>
    Friend Sub AttribList()
        If sVersionUsed < "2011" Then
            If IO.File.Exists(sStdPath.TrimEnd("\"c) & "\attrib.000") Then
                Dim sAttrDef As String() = IO.File.ReadAllLines(sStdPath.TrimEnd("\"c) & "\attrib.000")
                Dim sAttribIn() As String = IO.File.ReadAllLines(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM\PAM_Attr.cyrera", Text.Encoding.Default)
                Dim sAttribOut(sAttribIn.Length - 1) As String
                For j As Integer = 0 To sAttribIn.Length - 1 Step 1
                    ' The first two entries of attrib.000 are skipped; each later entry starts
                    ' with a five-character number that is matched against the first four
                    ' characters of the input line.
                    For i As Integer = 2 To sAttrDef.Length - 1 Step 1
                        If CInt(Mid(sAttribIn(j), 1, 4)) = CInt(Mid(sAttrDef(i), 1, 5)) Then
                            ' The name follows a "##" marker searched from character 58 and starts
                            ' seven characters after it, so a marker at 60 gives a name from 67.
                            ' Left(...,5) keeps the number and its separator.
                            For k As Integer = 58 To sAttrDef(i).Length - 1 Step 1
                                If Mid(sAttrDef(i), k, 2) = "##" Then
                                    sAttribOut(j) = Left(sAttribIn(j), 5) & Mid(sAttrDef(i), k + 7)
                                    Exit For
                                End If
                            Next k
                        End If
                    Next i
                Next j

                IO.File.WriteAllLines(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM\PAM_Attr_" & sLang & ".cyrera", sAttribOut, Text.Encoding.Default)
            End If
        Else
            ' Mid(sLang, 1, 2) turns "eng" into "en" and "fra" into "fr" for the XML file suffix.
            If IO.File.Exists(sEtcPath & "\Xml\AttributeDefinitionCollectionAllplan_" & Mid(sLang, 1, 2) & ".xml") Then
                Dim sAttrNrName(,) As String = cyreraTools.CyreraReadXmlAttr(sEtcPath & "\Xml\AttributeDefinitionCollectionAllplan_" & Mid(sLang, 1, 2) & ".xml")
                Dim sAttribIn() As String = IO.File.ReadAllLines(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM\PAM_Attr.cyrera", Text.Encoding.Default)
                Dim lAttrnr As New List(Of String)
                Dim sAttribOut(sAttribIn.Length - 1) As String
                For j As Integer = 0 To sAttribIn.Length - 1 Step 1
                    For i As Integer = 0 To UBound(sAttrNrName, 2) Step 1
                        ' Only the first matching definition is used, and the number is stored
                        ' through Val so "0012" and "12" later count as the same attribute.
                        If CInt(Mid(sAttribIn(j), 1, 4)) = CInt(sAttrNrName(0, i)) Then
                            sAttribOut(j) = Left(sAttribIn(j), 5) & sAttrNrName(1, i)
                            lAttrnr.Add(Val(Left(sAttribIn(j), 4)).ToString)
                            Exit For
                        End If
                    Next i
                Next j

                ' Definitions absent from PAM_Attr.cyrera are appended as a zero-padded number, a
                ' tab and the text, so Ifnr "507" becomes "0507".
                For k As Integer = 0 To UBound(sAttrNrName, 2) Step 1
                    If Not lAttrnr.Contains(Val(sAttrNrName(0, k)).ToString) Then
                        ReDim Preserve sAttribOut(sAttribOut.Length)
                        sAttribOut(sAttribOut.Length - 1) = Val(sAttrNrName(0, k)).ToString("0000") & vbTab & sAttrNrName(1, k)
                    End If
                Next k
                ' From 2021 on, local definitions from sStdPath are appended as well, without
                ' checking for numbers already present.
                If sVersionUsed >= "2021" Then
                    Dim sAttrLocal(,) As String = cyreraTools.CyreraReadXmlAttr(sStdPath & "\Xml\AttributeDefinitionCollectionLocal_" & Mid(sLang, 1, 2) & ".xml")
                    For k As Integer = 0 To UBound(sAttrLocal, 2) Step 1
                        ReDim Preserve sAttribOut(sAttribOut.Length)
                        sAttribOut(sAttribOut.Length - 1) = Val(sAttrLocal(0, k)).ToString("0000") & vbTab & sAttrLocal(1, k)
                    Next k
                End If
                IO.File.WriteAllLines(My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\PAM\PAM_Attr_" & sLang & ".cyrera", sAttribOut, Text.Encoding.Default)
                ' Holds the highest index of the written list; only this XML branch sets it.
                iPamMaxAttr = sAttribOut.Length - 1

            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns a two-row array typed as Object, which callers assign to String(,). Only definitions
    ''' in one of six Group values whose Modify and Visible are "true" are kept, in file order. A
    ''' root whose name lacks AttributeDefinitionCollection gives an empty result. An exception,
    ''' such as a definition missing one of these child elements, ends the scan with the columns
    ''' gathered so far.
    ''' </summary>
    Public Function CyreraReadXmlAttr(sFilePath As String)
        ' Layout: row 0 holds the number and row 1 the text, one column per attribute. ReDim
        ' Preserve can grow only the last dimension. With no match, no column is returned.
        Dim sAttrNrName(,) As String = New String(1, -1) {}
        Try
            Dim xmlDoc As New Xml.XmlDocument()
            Dim xmlAttrNode As XmlNodeList
            xmlDoc.Load(sFilePath)
            Dim root As XmlNode = xmlDoc.DocumentElement
            If root.Name.Contains("AttributeDefinitionCollection") Then
                xmlAttrNode = xmlDoc.DocumentElement.GetElementsByTagName("AttributeDefinition")
                Dim iXmlnode As Integer = xmlAttrNode.Count
                Dim iAttr As Integer = -1
                For i As Integer = 0 To iXmlnode - 1 Step 1
                    If ((xmlAttrNode.Item(i).Item("Group").InnerText = "65536") Or (xmlAttrNode.Item(i).Item("Group").InnerText = "65540") Or (xmlAttrNode.Item(i).Item("Group").InnerText = "67584") Or (xmlAttrNode.Item(i).Item("Group").InnerText = "69632") Or (xmlAttrNode.Item(i).Item("Group").InnerText = "2162688") Or (xmlAttrNode.Item(i).Item("Group").InnerText = "140737488420864")) And xmlAttrNode.Item(i).Item("Modify").InnerText.ToLower = "true" And xmlAttrNode.Item(i).Item("Visible").InnerText.ToLower = "true" Then
                        iAttr = iAttr + 1
                        ReDim Preserve sAttrNrName(1, iAttr)
                        sAttrNrName(0, iAttr) = xmlAttrNode.Item(i).Item("Ifnr").InnerText
                        sAttrNrName(1, iAttr) = xmlAttrNode.Item(i).Item("Text").InnerText
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return sAttrNrName
    End Function
End Module

' STAND-IN for Windows' command interpreter, only for the "cmd /c Net use ..." forms that belbeTra
' sends through Shell. It answers from the record of mapped drives kept by the WScript.Network
' stand-in (stubs/Scripting), in the layout that belbeTra's parsers read, and writes to the file
' named after ">" when there is one:
'   net use X:             "Local name  X:", then "Remote name  \\server\share" on the second line
'   net use                two header lines, then one line per mapping holding "X:"
'   net use * \\srv\share  maps the highest free letter;  net use X: /delete  removes a mapping
Module Cmd

    Function Main(args As String()) As Integer
        ' The line as cmd /c gets it: the items that hold a space quoted again, then the first and
        ' the last quote dropped. A word runs to a space outside quotes ("\\srv\my share" is one).
        Dim sLine As String = String.Join(" ", args.SkipWhile(Function(s) s.ToLower <> "/c").Skip(1).Select(Function(s) If(s.Contains(" "), """" & s & """", s)))
        If sLine.StartsWith("""") Then sLine = sLine.Substring(1).Remove(sLine.LastIndexOf(""""c) - 1, 1)
        Dim sOutFile As String = Nothing
        Dim iRedirect As Integer = sLine.IndexOf(">"c)
        If iRedirect >= 0 Then
            sOutFile = sLine.Substring(iRedirect + 1).Trim().Replace("""", "")
            sLine = sLine.Substring(0, iRedirect)
        End If
        Dim tsWords As String() = Regex.Matches(sLine, "(?:""[^""]*""|[^\s""])+").Cast(Of Match).Select(Function(m) m.Value.Replace("""", "")).ToArray
        If tsWords.Length < 2 OrElse tsWords(0).ToLower <> "net" OrElse tsWords(1).ToLower <> "use" Then
            Console.Error.WriteLine("'" & sLine.Trim() & "' is not recognized by this stand-in.")
            Return 1
        End If
        Dim tsOut As New List(Of String)
        Dim iResult As Integer = NetUse(tsWords.Skip(2).Where(Function(s) Not s.ToLower.StartsWith("/persistent")).ToArray, tsOut)
        If sOutFile IsNot Nothing Then
            File.WriteAllLines(sOutFile, tsOut)
        Else
            tsOut.ForEach(AddressOf Console.WriteLine)
        End If
        Return iResult
    End Function

    Private Function NetUse(tsArgs As String(), tsOut As List(Of String)) As Integer
        Dim dMap = Scripting.NetDrives.All()
        If tsArgs.Length = 0 Then
            tsOut.Add("Status       Local     Remote")
            tsOut.Add("-------------------------------------------------------------------------------")
            For Each kv In dMap
                tsOut.Add("OK           " & kv.Key & "        " & kv.Value)
            Next
        ElseIf tsArgs.Length = 1 AndAlso dMap.ContainsKey(tsArgs(0).ToUpper) Then
            tsOut.Add("Local name        " & tsArgs(0).ToUpper)
            tsOut.Add("Remote name       " & dMap(tsArgs(0).ToUpper))
        ElseIf tsArgs.Length = 2 AndAlso tsArgs(1).ToLower = "/delete" AndAlso Scripting.NetDrives.Remove(tsArgs(0)) Then
            tsOut.Add(tsArgs(0).ToUpper & " was deleted successfully.")
        ElseIf tsArgs.Length = 2 AndAlso tsArgs(0) = "*" AndAlso tsArgs(1).StartsWith("\\") Then
            Dim sFree As String = Enumerable.Range(AscW("D"c), 23).Reverse().Select(Function(i) ChrW(i) & ":").FirstOrDefault(Function(s) Not dMap.ContainsKey(s))
            If sFree Is Nothing Then Console.Error.WriteLine("There are no more drive letters available.") : Return 2
            Scripting.NetDrives.Add(sFree, tsArgs(1))
            tsOut.Add("Drive " & sFree & " is now connected to " & tsArgs(1) & ".")
        Else
            Console.Error.WriteLine("The network connection could not be found.")
            Return 2
        End If
        tsOut.Add("The command completed successfully.")
        Return 0
    End Function

End Module

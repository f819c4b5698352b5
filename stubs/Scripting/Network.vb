' STAND-IN for Windows' WScript.Network (network drive mapping) and the record of mapped drives
' that it shares with FileSystemObject and with the cmd stand-in (stubs/cmd). No network is
' touched: a mapping is a line "X:|\\server\share" in a small file under the user's local
' application data folder.
Namespace WScript

    <ProgId("WScript.Network")>
    Public Class Network

        Public Sub MapNetworkDrive(sLocalName As String, sRemoteName As String, Optional bUpdateProfile As Object = False)
            If Scripting.NetDrives.Share(sLocalName) <> "" Then Throw New IOException("The local device name is already in use: " & sLocalName)
            Scripting.NetDrives.Add(sLocalName, sRemoteName)
        End Sub

        Public Sub RemoveNetworkDrive(sName As String, Optional bForce As Object = False, Optional bUpdateProfile As Object = False)
            If Not Scripting.NetDrives.Remove(sName) Then Throw New IOException("This network connection does not exist: " & sName)
        End Sub

    End Class

End Namespace

Namespace Scripting

    Public Module NetDrives

        Public ReadOnly Property RecordFile As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "netdrives.record")
            End Get
        End Property

        ''' <summary>
        ''' Mapped letters in the order they were mapped, as "X:" to "\\server\share".
        ''' </summary>
        Public Function All() As Dictionary(Of String, String)
            Dim dMap As New Dictionary(Of String, String)
            If File.Exists(RecordFile) Then
                For Each sLine As String In File.ReadAllLines(RecordFile)
                    Dim iBar As Integer = sLine.IndexOf("|"c)
                    If iBar > 0 Then dMap(sLine.Substring(0, iBar).ToUpper) = sLine.Substring(iBar + 1)
                Next
            End If
            Return dMap
        End Function

        Public Function Share(sLetter As String) As String
            Dim sShare As String = ""
            All().TryGetValue((sLetter & "").TrimEnd("\"c).ToUpper, sShare)
            Return If(sShare, "")
        End Function

        Public Sub Add(sLetter As String, sShare As String)
            Dim dMap = All()
            dMap(sLetter.TrimEnd("\"c).ToUpper) = sShare
            Save(dMap)
        End Sub

        Public Function Remove(sLetter As String) As Boolean
            Dim dMap = All()
            Dim bFound As Boolean = dMap.Remove((sLetter & "").TrimEnd("\"c).ToUpper)
            Save(dMap)
            Return bFound
        End Function

        Private Sub Save(dMap As Dictionary(Of String, String))
            Directory.CreateDirectory(Path.GetDirectoryName(RecordFile))
            File.WriteAllLines(RecordFile, dMap.Select(Function(kv) kv.Key & "|" & kv.Value))
        End Sub

    End Module

End Namespace

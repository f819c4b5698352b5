' STAND-IN for Windows' scripting runtime (Scripting.FileSystemObject, Scripting.Drive). Only the
' members that the project calls, computed from their input: the drive part of a path, and the
' share of a drive, which is "" for a local drive, the UNC root for a UNC drive, and the mapped
' share for a letter that WScript.Network (Network.vb) has mapped.
Namespace Scripting

    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject

        ''' <summary>
        ''' "C:" of "C:\x", "\\srv\share" of "\\srv\share\x", "" for a path with neither (a Linux path).
        ''' </summary>
        Public Function GetDriveName(sPath As String) As String
            If sPath Is Nothing Then Return ""
            If sPath.Length >= 2 AndAlso sPath(1) = ":"c AndAlso Char.IsLetter(sPath(0)) Then Return sPath.Substring(0, 2)
            If sPath.StartsWith("\\") Then
                Dim tsParts As String() = sPath.Substring(2).Split("\"c)
                If tsParts.Length >= 2 AndAlso tsParts(0) <> "" AndAlso tsParts(1) <> "" Then Return "\\" & tsParts(0) & "\" & tsParts(1)
            End If
            Return ""
        End Function

        Public Function GetDrive(sDriveSpec As String) As Drive
            Return New Drive(GetDriveName(sDriveSpec))
        End Function

        Public Function DriveExists(sDriveSpec As String) As Boolean
            Return NetDrives.Share(GetDriveName(sDriveSpec)) <> ""
        End Function

    End Class

    Public Class Drive

        Private ReadOnly sName As String

        Friend Sub New(sDriveName As String)
            sName = sDriveName
        End Sub

        Public ReadOnly Property ShareName As String
            Get
                If sName.StartsWith("\\") Then Return sName
                Return NetDrives.Share(sName)
            End Get
        End Property

    End Class

End Namespace

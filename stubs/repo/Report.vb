' STAND-IN for the report library repo.dll that belbeTra calls by reflection (cyreraCallDll_P finds
' the types as "repo.<module>"). Only the two Shared methods that belbeTra calls; relative file
' names are taken from the current folder, as the caller's "repo.dll" is.

Public Class InsertLineReport

    ''' <summary>
    ''' Puts the lines of sLinesFile at the end of the report file, which is made when missing.
    ''' </summary>
    Public Shared Function bDoInsert(sReportFile As String, sLinesFile As String) As String
        Dim sFolder As String = Path.GetDirectoryName(Path.GetFullPath(sReportFile))
        Directory.CreateDirectory(sFolder)
        File.AppendAllLines(sReportFile, File.ReadAllLines(sLinesFile, Text.Encoding.Default), Text.Encoding.Default)
        Return "True"
    End Function

End Class

Public Class StartRep

    ''' <summary>
    ''' Tells which report is brought up to date: "key: title version (lang), n lines in file".
    ''' </summary>
    Public Shared Function sUpReport(sAppTitle As String, sVersion As String, sLang As String, sKey As String, sReportFile As String) As String
        Dim iLines As Integer = If(File.Exists(sReportFile), File.ReadAllLines(sReportFile).Length, 0)
        Return sKey & ": " & sAppTitle & " " & sVersion & " (" & sLang & "), " & iLines & " lines in " & sReportFile
    End Function

End Class

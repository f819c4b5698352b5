' STAND-IN for the report viewer Nem_Report.exe. It reads the seven lines of DataRep.cyrera beside
' it (NemRep, language, version, report file, text key, application title, application number)
' and shows the report file that they name (the general one: Data<version>\Report.cyrera), relative to its
' own folder, in a window.
Module NemReport

    Sub Main()
        ' The folder of its own file: under Mono, a start through "<folder>\Nem_Report.exe" gives the
        ' folder above as the base directory.
        Dim sFolder As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)
        Dim tsRep As String() = File.ReadAllLines(Path.Combine(sFolder, "DataRep.cyrera"), Text.Encoding.Default)
        ' The general report (REPORT__008) is Data<version>\Report.cyrera, where belbeTra seeds it: of its
        ' name, DataRep.cyrera holds only the last 10 characters.
        Dim sReport As String = Path.Combine(sFolder, If(tsRep(4) = "REPORT__008", Path.Combine("Data" & tsRep(2), "Report.cyrera"), tsRep(3)))
        Dim oText As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill,
            .Text = If(File.Exists(sReport), File.ReadAllText(sReport, Text.Encoding.Default), "(" & tsRep(3) & " not found)")}
        Dim oForm As New Form With {.Text = tsRep(5) & " " & tsRep(2) & " - " & tsRep(4) & " - " & tsRep(3), .Width = 640, .Height = 480}
        oForm.Controls.Add(oText)
        Application.Run(oForm)
    End Sub

End Module

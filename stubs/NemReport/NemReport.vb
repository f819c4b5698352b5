' STAND-IN for the report viewer Nem_Report.exe. It reads the seven lines of DataRep.cyrera beside
' it (NemRep, language, version, report file, text key, application title, application number)
' and shows the report file that they name, relative to its own folder, in a window.
Module NemReport

    Sub Main()
        Dim sFolder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim tsRep As String() = File.ReadAllLines(Path.Combine(sFolder, "DataRep.cyrera"), Text.Encoding.Default)
        Dim sReport As String = Path.Combine(sFolder, tsRep(3))
        Dim oText As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill,
            .Text = If(File.Exists(sReport), File.ReadAllText(sReport, Text.Encoding.Default), "(" & tsRep(3) & " not found)")}
        Dim oForm As New Form With {.Text = tsRep(5) & " " & tsRep(2) & " - " & tsRep(4) & " - " & tsRep(3), .Width = 640, .Height = 480}
        oForm.Controls.Add(oText)
        Application.Run(oForm)
    End Sub

End Module

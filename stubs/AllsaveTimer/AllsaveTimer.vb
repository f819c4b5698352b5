' STAND-IN for the timer process AllsaveTimer.exe: it stays running until it is killed. Under Mono
' a process is named after its executable file, so when it was started as "mono AllsaveTimer.exe"
' it starts itself again through a link to the Mono runtime named AllsaveTimer, and leaves: the
' process that stays is then the one Process.GetProcesses lists as AllsaveTimer.
Module AllsaveTimer

    Sub Main()
        Dim sRuntime As String = Process.GetCurrentProcess().MainModule.FileName
        If Path.GetFileNameWithoutExtension(sRuntime) <> "AllsaveTimer" Then
            Dim sLink As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "AllsaveTimer-runtime")).FullName, "AllsaveTimer")
            If Not File.Exists(sLink) Then File.Copy(sRuntime, sLink)
            Process.Start(New ProcessStartInfo(sLink, """" & Reflection.Assembly.GetEntryAssembly().Location & """") With {.UseShellExecute = False})
            Return
        End If
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module

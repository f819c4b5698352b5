' Example: belbeTra.ClassCF used as a caller of the family uses it: settings XML, a copy and a zip
' of a folder, a size format and a line conversion, printing what comes back.
Module Example

    Sub Main()
        Dim CF As New belbeTra.ClassCF
        Dim sRoot As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "belbeTraExample")).FullName

        CF.cyreraWriteXmlPath(sRoot, "Example-Data.xml", "LANG", "ENG")
        Console.WriteLine("settings LANG: " & CF.cyreraReadXmlPath(sRoot, "Example-Data.xml", "LANG"))

        Dim sSource As String = Directory.CreateDirectory(Path.Combine(sRoot, "Project", "Plans")).Parent.FullName
        File.WriteAllText(Path.Combine(sSource, "Plans", "plan1.txt"), New String("x"c, 1500))
        Console.WriteLine("copy (1 = ok): " & CF.cyreraCopyDir(sSource, Path.Combine(sRoot, "Copy")))
        Console.WriteLine("zip (1 = ok): " & CF.cyreraFastZipDir(sSource, Path.Combine(sRoot, "Project.zip"), ""))
        Console.WriteLine("zip size: " & CF.cyreraSizeFormat(New FileInfo(Path.Combine(sRoot, "Project.zip")).Length, "none.xml"))
        Console.WriteLine("copied size: " & CF.cyreraSizeFormat(New FileInfo(Path.Combine(sRoot, "Copy", "Plans", "plan1.txt")).Length, "none.xml"))

        Dim sLine84 As String = "user".PadRight(50) & "@20221231@00" & "V(" & New String("v"c, 20)
        Console.WriteLine("line 84 -> 138: " & CF.cyreraConvLineInfo(sLine84, 138, "COMPUTER-NEW-0017", sRoot))
    End Sub

End Module

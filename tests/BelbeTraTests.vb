Public Class BelbeTraTests

    Private ReadOnly CF As New belbeTra.ClassCF

    <Fact>
    Public Sub B1_WriteXmlPath_CreatesFileThenUpdatesNode_ReadXmlPathReadsItBack()
        Dim sDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        CF.cyreraWriteXmlPath(sDir, "Data.xml", "LANG", "FRA")
        CF.cyreraWriteXmlPath(sDir, "Data.xml", "LANG", "ENG")
        CF.cyreraWriteXmlPath(sDir, "Data.xml", "Top", "12")
        Assert.Equal("ENG", CF.cyreraReadXmlPath(sDir, "Data.xml", "LANG"))
        Assert.Equal("12", CF.cyreraReadXmlPath(sDir, "Data.xml", "Top"))
        Assert.Equal("...", CF.cyreraReadXmlPath(sDir, "Data.xml", "Missing"))
    End Sub

End Class

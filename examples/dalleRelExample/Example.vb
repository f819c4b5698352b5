' Example: dalleRel.ClAttrRW used as a caller uses it, on a project database laid out as the host
' stand-in (stubs/AllplanHost) lays it out, with the attribute list PAM_Attr_eng.cyrera beside
' this program.
Module Example

    ''' <summary>
    ''' Each run starts from an empty database and project folder. Deleting the database file and
    ''' PrjAtt.dat first means the create table statements below never meet existing tables, and the
    ''' reads show only this run's rows. File.Delete does nothing when a file is missing, so the
    ''' first run passes too.
    ''' </summary>
    Sub Main()
        Dim sRoot As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "dalleRelExample")).FullName
        Dim sPrj As String = Directory.CreateDirectory(Path.Combine(sRoot, "House.prj")).FullName
        Dim sDb As String = Path.Combine(sRoot, "AllplanProjectDB.db3")
        File.Delete(sDb)
        File.Delete(Path.Combine(sPrj, "PrjAtt.dat"))
        Using oConn As New System.Data.SQLite.SQLiteConnection("Data Source=" & sDb & ";")
            oConn.Open()
            ' One command makes both tables. The value lies in ProjectAttributes.attributeValue
            ' and the state in ProjectMasterAttributes2.attributeState, which the reads print as
            ' row 2.
            Using oCmd As New System.Data.SQLite.SQLiteCommand("create table ProjectAttributes (id integer primary key, attributeID integer, projectID integer, attributeValue text);" &
                "create table ProjectMasterAttributes2 (id integer primary key, attributeID integer, attributeName text, attributeState integer)", oConn)
                oCmd.ExecuteNonQuery()
            End Using
            ' Each entry is split at the bar: "405|Client" becomes attributeID 405 and name
            ' Client, both with state 0.
            For Each sMaster As String In {"405|Client", "408|City"}
                Using oCmd As New System.Data.SQLite.SQLiteCommand("insert into ProjectMasterAttributes2 (attributeID, attributeName, attributeState) values (@id, @name, 0)", oConn)
                    oCmd.Parameters.AddWithValue("@id", CInt(sMaster.Split("|"c)(0)))
                    oCmd.Parameters.AddWithValue("@name", sMaster.Split("|"c)(1))
                    oCmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' The attribute list goes into the running program's folder. Its lines carry the same ids
        ' as the master rows, padded to four digits.
        File.WriteAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PAM_Attr_eng.cyrera"), {"0405 Client", "0408 City"})

        Dim RW As New dalleRel.ClAttrRW
        ' This write's result is dropped. Only the second write passes the project folder, where
        ' PrjAtt.dat is read back below.
        RW.cyreraAttrWriteOne(sDb, "1", "405", "Town council", "eng", "<PASS>")
        Console.WriteLine("write 408 = Lyon: " & RW.cyreraAttrWriteOne(sDb, "1", "408", "Lyon", "eng", sPrj) & " row(s)")
        Console.WriteLine("read 408: " & RW.cyreraAttrReadOne(sDb, "1", "408"))
        ' ReadAll returns an Object that is cast to a two-dimensional string array. The loop reads
        ' columns 0 and 1, which assumes that both master attributes come back.
        Dim tsAll As String(,) = CType(RW.cyreraAttrReadAll(sDb, "1", "eng"), String(,))
        For i As Integer = 0 To 1
            Console.WriteLine("read all: " & tsAll(0, i) & " = " & tsAll(1, i) & " (state " & tsAll(2, i) & ")")
        Next
        Dim tsPrjAtt As String(,) = CType(RW.cyreraPrjAttReadAll(Path.Combine(sPrj, "PrjAtt.dat")), String(,))
        Console.WriteLine("PrjAtt.dat: " & tsPrjAtt(0, 0) & " = " & tsPrjAtt(1, 0))
        ' After the state change, column 0 is read again to show the new state.
        Console.WriteLine("state of 405 set to 1: " & RW.cyreraAttrStateChange(sDb, "405", "1", "eng") & " row(s)")
        Console.WriteLine("read all: 405 state " & CType(RW.cyreraAttrReadAll(sDb, "1", "eng"), String(,))(2, 0))
    End Sub

End Module

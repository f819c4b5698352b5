''' <summary>
''' Test data laid out as the host stand-in lays it out: folders, attribute definitions and a
''' project database with the plainest schema that the given SQL runs on.
''' </summary>
Friend Module TestData

    ''' <summary>
    ''' Each call makes its own empty folder under the temp path, named from a GUID in the N format,
    ''' which has no hyphens.
    ''' </summary>
    Friend Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "pamtest-" & Guid.NewGuid().ToString("N"))).FullName
    End Function

    ''' <summary>
    ''' Creates both tables before any rows go in, then returns the file path so Query can read the
    ''' same file back.
    ''' </summary>
    Friend Function NewDatabase(sFolder As String, ParamArray tsRows As String()) As String
        Dim sFile As String = Path.Combine(sFolder, "AllplanProjectDB.db3")
        Using oConn As New System.Data.SQLite.SQLiteConnection("Data Source=" & sFile & ";")
            oConn.Open()
            Using oCmd As New System.Data.SQLite.SQLiteCommand("create table ProjectAttributes (id integer primary key, attributeID integer, projectID integer, attributeValue text);" &
                "create table ProjectMasterAttributes2 (id integer primary key, attributeID integer, attributeName text, attributeState integer)", oConn)
                oCmd.ExecuteNonQuery()
            End Using
            ' Each row is "attributeID|projectID|value" or "attributeID|state" for the master table.
            For Each sRow As String In tsRows
                Dim ts As String() = sRow.Split("|"c)
                ' The field count picks the table: three fields go to ProjectAttributes and any
                ' other count goes to the master table with the fixed name 'x'. For example,
                ' "5|1|abc" stores attribute 5, project 1, value abc, while "5|1" stores attribute
                ' 5 with state 1.
                Using oCmd As New System.Data.SQLite.SQLiteCommand(If(ts.Length = 3,
                    "insert into ProjectAttributes (attributeID, projectID, attributeValue) values (@a, @b, @c)",
                    "insert into ProjectMasterAttributes2 (attributeID, attributeName, attributeState) values (@a, 'x', @b)"), oConn)
                    ' CInt throws on text that is not a number, and a row with a single field
                    ' fails at ts(1).
                    oCmd.Parameters.AddWithValue("@a", CInt(ts(0)))
                    oCmd.Parameters.AddWithValue("@b", CInt(ts(1)))
                    If ts.Length = 3 Then oCmd.Parameters.AddWithValue("@c", ts(2))
                    oCmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return sFile
    End Function

    Friend Function Query(sFile As String, sSql As String) As String
        Using oConn As New System.Data.SQLite.SQLiteConnection("Data Source=" & sFile & ";")
            oConn.Open()
            Using oCmd As New System.Data.SQLite.SQLiteCommand(sSql, oConn)
                ' ExecuteScalar gives Nothing when no row matches, and the If turns that into an
                ' empty string.
                Return If(oCmd.ExecuteScalar(), "").ToString
            End Using
        End Using
    End Function

    ''' <summary>
    ''' An AttributeDefinitionCollection file: "Ifnr|Text|Group" per definition, Modify and Visible true.
    ''' </summary>
    Friend Sub WriteDefinitions(sFile As String, ParamArray tsDef As String())
        ' Makes the parent folder first so that Save does not fail on a missing directory.
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        Dim oXml As New XElement("AttributeDefinitionCollection")
        For Each sDef As String In tsDef
            Dim ts As String() = sDef.Split("|"c)
            ' Every definition must have three pipe-separated fields, or indexing throws.
            oXml.Add(New XElement("AttributeDefinition", New XElement("Ifnr", ts(0)), New XElement("Text", ts(1)),
                New XElement("Group", ts(2)), New XElement("Modify", "true"), New XElement("Visible", "true")))
        Next
        oXml.Save(sFile)
    End Sub

End Module

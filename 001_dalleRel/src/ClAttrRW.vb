''' <summary>
''' Reads and writes per-project attribute values kept in a SQLite file and mirrored into a
''' pipe-separated PrjAtt.dat text file. Attribute IDs and display names come from a language file
''' PAM_Attr_&lt;lang&gt;.cyrera in the application directory, whose lines start with a four-digit
''' ID. ProjectAttributes holds one value per attribute and project, while ProjectMasterAttributes2
''' is keyed by attribute only and carries a state column. cyreraAttrWriteOne writes to the database
''' first and only then passes the value to cyreraPrjAttWriteOne, so the text file follows the
''' database. Each database method opens and closes its own connection and shows exceptions in a
''' message box instead of raising them.
''' </summary>
Public Class ClAttrRW

    Friend MyCF As New belbeTra.ClassCF


    ''' <summary>
    ''' Returns a 3 x 114 string array. Row 0 holds attribute IDs in language-file line order, row 1
    ''' holds this project's value from ProjectAttributes, and row 2 holds the
    ''' ProjectMasterAttributes2 entry; rows 1 and 2 both come from column index 3. A missing
    ''' language file gives an all-empty array, and a missing database file gives only the IDs.
    ''' </summary>
    Public Function cyreraAttrReadAll(ByVal sAttribFileName As String, _
                                   ByVal sProjectID As String, _
                                   ByVal sLang As String) As Object
        ' att dosyasından tüm nitelikleri oku
        ' sAttribFileName dosyasından sProjectID id'leri olan nitelikleri oku
        ' sonuc olarak array geri gönder
        Dim sAttributes(2, 113) As String
        Dim sCYRERAPath As String = My.Application.Info.DirectoryPath
        Dim sAttFileContent() As String

        ' attribute id'lerini cyrera dosyasından oluştur
        If System.IO.File.Exists(sCYRERAPath.TrimEnd("\") & "\PAM_Attr_" & sLang & ".cyrera") Then
            sAttFileContent = System.IO.File.ReadAllLines(sCYRERAPath.TrimEnd("\") & "\PAM_Attr_" & sLang & ".cyrera", System.Text.Encoding.Default)
            For iLoop = 0 To sAttFileContent.Length - 1
                ' Only the first four characters are taken as the ID, so a line "0042 Title" gives
                ' CInt("0042") = 42, stored as "42" without leading zeros.
                sAttributes(0, iLoop) = CInt(Mid(sAttFileContent(iLoop), 1, 4)).ToString
            Next
        Else
            Return sAttributes
        End If

        If Not System.IO.File.Exists(sAttribFileName) Then
            Return sAttributes
        End If

        Dim SqLiteConn As New System.Data.SQLite.SQLiteConnection("Data source = " & sAttribFileName & ";")
        Dim MyCommand As New System.Data.SQLite.SQLiteCommand("select * from ProjectAttributes where projectID=@projectID", SqLiteConn)
        MyCommand.Parameters.AddWithValue("@projectID", sProjectID)
        Dim MyReader As System.Data.SQLite.SQLiteDataReader

        Try
            SqLiteConn.Open()

            ' Each slot is looked up twice on the same open connection: once for this project's
            ' value, and once in ProjectMasterAttributes2, which is filtered by attribute alone.
            For iLoop = 0 To 113
                MyCommand = New System.Data.SQLite.SQLiteCommand("select * from ProjectAttributes where attributeID=" & CInt(sAttributes(0, iLoop)).ToString & " and projectID=@projectID", SqLiteConn)
                MyCommand.Parameters.AddWithValue("@projectID", sProjectID)
                MyReader = MyCommand.ExecuteReader
                ' Column index 3 is read from select *, so the table's column order decides what
                ' is returned. An attribute with no row keeps an empty entry.
                If MyReader.Read() Then sAttributes(1, iLoop) = MyReader.Item(3).ToString
                MyReader.Close()
                MyCommand = New System.Data.SQLite.SQLiteCommand("select * from ProjectMasterAttributes2 where attributeID=" & CInt(sAttributes(0, iLoop)).ToString, SqLiteConn)
                MyReader = MyCommand.ExecuteReader
                If MyReader.Read() Then sAttributes(2, iLoop) = MyReader.Item(3).ToString
                MyReader.Close()
            Next

        Catch ex As Exception
            ' An error ends the loop, but the slots filled so far are still returned below.
            MsgBox(ex.ToString)
        Finally
            SqLiteConn.Close()
        End Try

        Return sAttributes
    End Function

    ''' <summary>
    ''' Returns column index 3 of the first row matching both IDs. The result is an empty string
    ''' when the file is missing, no row matches or the query fails.
    ''' </summary>
    Public Function cyreraAttrReadOne(ByVal sAttribFileName As String, _
                                   ByVal sProjectID As String, _
                                   ByVal sAttributeID As String) As String
        ' sAttribFileName dosyasından sProjectID ve sAttributeID nitelik id'si olan niteliği okuyacak
        ' sonuç olarak niteliğin değerini geri gönder.
        Dim sAttributeValue As String = ""

        If Not System.IO.File.Exists(sAttribFileName) Then
            Return sAttributeValue
        End If

        Dim SqLiteConn As New System.Data.SQLite.SQLiteConnection("Data source = " & sAttribFileName & ";")
        Dim MyCommand As New System.Data.SQLite.SQLiteCommand("select * from ProjectAttributes where attributeID=@attributeID and projectID=@projectID", SqLiteConn)
        MyCommand.Parameters.AddWithValue("@attributeID", sAttributeID)
        MyCommand.Parameters.AddWithValue("@projectID", sProjectID)

        Try
            SqLiteConn.Open()
            Dim MyReader As System.Data.SQLite.SQLiteDataReader
            MyReader = MyCommand.ExecuteReader

            If MyReader.Read() Then sAttributeValue = MyReader.Item(3).ToString
            MyReader.Close()

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            SqLiteConn.Close()
        End Try

        Return sAttributeValue
    End Function

    ''' <summary>
    ''' Parses lines of the form id|name|value into a 2 x n array, with the ID in row 0 and the
    ''' value in row 1; the name is dropped. Lines without a pipe, such as the "Version 1" header,
    ''' are skipped. With no attribute lines, the result still has one column whose entries are
    ''' unset.
    ''' </summary>
    Public Function cyreraPrjAttReadAll(ByVal sPrjAttFileName As String) As Object
        ' project attributes tüm nitelikleri array olarak verecek
        ' iki eleman var
        ' 1. nitelik id'si
        ' 2. nitelik value

        Dim sPrjAttArray(1, 0) As String

        If Not System.IO.File.Exists(sPrjAttFileName) Then
            Return sPrjAttArray
        End If

        Dim sPrjAtts() As String = System.IO.File.ReadAllLines(sPrjAttFileName, System.Text.Encoding.Default)

        Dim iPos1, iPos2, iCtrl As Integer
        Dim sLine As String

        ' PrjAtt'da nitelik yoksa
        iCtrl = -1

        For Each sLine In sPrjAtts
            If sLine <> "" Then
                iPos1 = sLine.IndexOf("|")
                iPos2 = sLine.IndexOf("|", iPos1 + 1)

                If iPos1 <> -1 Then
                    iCtrl = iCtrl + 1
                    ReDim Preserve sPrjAttArray(1, iCtrl)
                    sPrjAttArray(0, iCtrl) = Left(sLine, iPos1)
                    ' Mid is 1-based while IndexOf is 0-based, so iPos2 + 2 is the first character
                    ' after the second pipe. In "12|Title|Foo", iPos2 is 8 and Mid from 10 gives
                    ' "Foo". With only one pipe, iPos2 is -1 and the whole line becomes the value.
                    sPrjAttArray(1, iCtrl) = Mid(sLine, iPos2 + 2)
                End If
            End If
        Next

        Return sPrjAttArray
    End Function

    ''' <summary>
    ''' Inserts or updates the value in ProjectAttributes and returns the affected row count as
    ''' text, then mirrors the value into PrjAtt.dat under sPrjPath. Nothing is written and an empty
    ''' string is returned when the database file is missing.
    ''' </summary>
    Public Function cyreraAttrWriteOne(ByVal sAttribFileName As String, _
                                    ByVal sProjectID As String, _
                                    ByVal sAttributeID As String, _
                                    ByVal sAttributeValue As String, _
                                    ByVal sLang As String, _
                                    ByVal sPrjPath As String) As String
        ' sAttribFileName dosyasına sProjectID ve sAttributeID nitelik id'si olan niteliği yazacak
        ' sonuç olarak etkilenen kayıt sayısını geri gönder.
        Dim sResult As String = ""


        If Not System.IO.File.Exists(sAttribFileName) Then
            Return sResult
        End If

        ' attribute değerleri attribute.cyrera'dan okunacak
        Dim SqLiteConn As New System.Data.SQLite.SQLiteConnection("Data source = " & sAttribFileName & ";")
        Dim MyCommand As System.Data.SQLite.SQLiteCommand
        MyCommand = New System.Data.SQLite.SQLiteCommand("select * from ProjectAttributes where attributeID=@attributeID and projectID=@projectID", SqLiteConn)
        MyCommand.Parameters.AddWithValue("@attributeID", sAttributeID)
        MyCommand.Parameters.AddWithValue("@projectID", sProjectID)
        Dim MyReader As System.Data.SQLite.SQLiteDataReader

        Try
            SqLiteConn.Open()
            MyReader = MyCommand.ExecuteReader

            ' When no row can be read for this project and attribute, a row is inserted instead of
            ' updated.
            Dim bNoRow As Boolean = Not MyReader.Read()
            MyReader.Close()
            If bNoRow Then
                MyCommand = New System.Data.SQLite.SQLiteCommand("insert into ProjectAttributes (attributeID,projectID,attributeValue) values(@attributeID,@projectID,@attributeValue)", SqLiteConn)
            Else
                MyCommand = New System.Data.SQLite.SQLiteCommand("update ProjectAttributes set attributeValue=@attributeValue where attributeID=@attributeID and projectID=@projectID", SqLiteConn)
            End If
            MyCommand.Parameters.AddWithValue("@attributeID", sAttributeID)
            MyCommand.Parameters.AddWithValue("@projectID", sProjectID)
            MyCommand.Parameters.AddWithValue("@attributeValue", sAttributeValue)

            Dim iResult As Integer = MyCommand.ExecuteNonQuery

            sResult = iResult.ToString

        Catch ex As Exception
            MsgBox(ex.ToString)
            ' A value that the database did not take is not mirrored to PrjAtt.dat either.
            Return sResult
        Finally
            ' Finally still runs on the Return inside Catch, so the connection is closed on every
            ' path.
            SqLiteConn.Close()
        End Try

        ' geri dönüş yapılmadan önce, prjatt dosyası update edilecek
        ' prjatt dosyasına yazmak için attributeName cyrera'dan bulunmalı

        Dim sAttributeName As String = ""

        ' attribute namelerini cyrera dosyasından oku
        Dim sAttFileContent() As String
        Dim iAttID As Integer
        If System.IO.File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM_Attr_" & sLang & ".cyrera") Then
            sAttFileContent = _
            System.IO.File.ReadAllLines(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM_Attr_" & sLang & ".cyrera", System.Text.Encoding.Default)
            For Each sLine As String In sAttFileContent
                ' The ID is compared after integer conversion, so sAttributeID must be given
                ' without leading zeros: "7" matches a line starting "0007", but "0007" would not.
                ' If several lines match, the last one's name is kept.
                iAttID = CInt(Mid(sLine, 1, 4))
                If iAttID.ToString = sAttributeID Then
                    ' Mid from 6 skips the four-digit ID and the single separator character after
                    ' it.
                    sAttributeName = Mid(sLine, 6)
                End If
            Next
        End If

        ' prjpath yolu parametre olarak verildiyse prjatt'a yazılır
        ' eğer böyle bir parametre yoksa yazılmaz

        Dim sPrjAttFileName As String
        ' Both "<PASS>" and an empty path mean only the database is written. The mirror is also
        ' skipped when no name was found for the ID, because a new PrjAtt line needs one.
        If sPrjPath <> "<PASS>" And sPrjPath <> "" Then
            sPrjAttFileName = sPrjPath.TrimEnd("\") & "\PrjAtt.dat"
            If sPrjAttFileName <> "" And sAttributeName <> "" Then
                cyreraPrjAttWriteOne(sPrjAttFileName, sAttributeID, sAttributeName, sAttributeValue)
            End If
        End If


        Return sResult
    End Function

    ''' <summary>
    ''' Rewrites the whole file with a "Version 1" header first. It then replaces the value in the
    ''' line that starts with the ID, or appends id|name|value. Returns "1" only when an existing
    ''' line was updated; appending or creating a new file returns an empty string.
    ''' </summary>
    Public Function cyreraPrjAttWriteOne(ByVal sPrjAttFileName As String, _
                                      ByVal sAttributeID As String, _
                                      ByVal sAttributeName As String, _
                                      ByVal sAttributeValue As String) As String
        ' project attributes dosyasına tek nitelik yazma işlemi

        Dim sResult As String = ""

        If System.IO.File.Exists(sPrjAttFileName) Then
            Dim sPrjAtts() As String = System.IO.File.ReadAllLines(sPrjAttFileName, System.Text.Encoding.Default)

            Dim sPrjAttTotalArray() As String
            Dim iLoop1, iTotalLoop As Integer

            ' The header is compared case-insensitively after trimming, then rewritten in its
            ' standard form. An empty file gets the header like a file without one.
            If sPrjAtts.Length > 0 AndAlso String.Compare((sPrjAtts(0) + " ").Trim, "Version 1", True) = 0 Then
                ' versiyon 1
                sPrjAtts(0) = "Version 1"
            Else
                ' versiyon yok
                ' ekle
                ReDim Preserve sPrjAtts(sPrjAtts.Length)
                ' Shifts every line one slot down, working from the end backwards so no line is
                ' overwritten before it is copied, which frees index 0 for the header.
                For iLoop1 = sPrjAtts.Length - 1 To 1 Step -1
                    sPrjAtts(iLoop1) = sPrjAtts(iLoop1 - 1)
                Next
                sPrjAtts(0) = "Version 1"
            End If

            For iTotalLoop = 0 To sPrjAtts.Length - 1
                ' eğer attributeID var ise update yap
                If Left(sPrjAtts(iTotalLoop), sAttributeID.Length + 1) = sAttributeID & "|" Then
                    sPrjAttTotalArray = sPrjAtts(iTotalLoop).Split("|")
                    ' The ID and name already in the file are kept and sAttributeName is ignored.
                    ' Any further pipe-separated parts of the old line are dropped.
                    sPrjAtts(iTotalLoop) = sPrjAttTotalArray(0) & "|" & sPrjAttTotalArray(1) & "|" & sAttributeValue
                    sResult = "1"
                    Exit For
                End If
            Next

            ' eğer attributeID yok ise insert yap
            If sResult <> "1" Then
                ' A new attribute line always goes after the header and all existing lines.
                ReDim Preserve sPrjAtts(sPrjAtts.Length)
                sPrjAtts(sPrjAtts.Length - 1) = sAttributeID & "|" & sAttributeName & "|" & sAttributeValue
            End If

            ' yazma işlemi yap
            System.IO.File.WriteAllLines(sPrjAttFileName, sPrjAtts, System.Text.Encoding.Default)
        Else
            ' A missing file is created holding only the header and the new line.
            Dim sPrjAtts(1) As String
            sPrjAtts(0) = "Version 1"
            sPrjAtts(1) = sAttributeID & "|" & sAttributeName & "|" & sAttributeValue
            ' yazma işlemi yap
            System.IO.File.WriteAllLines(sPrjAttFileName, sPrjAtts, System.Text.Encoding.Default)
        End If

        Return sResult
    End Function

    ''' <summary>
    ''' Sets attributeState in ProjectMasterAttributes2, which is filtered by attribute ID only, so
    ''' the state applies to every project. Returns the affected count as text, or an empty string
    ''' when the file is missing or a query fails. An attribute without a row is not inserted.
    ''' </summary>
    Public Function cyreraAttrStateChange(ByVal sAttribFileName As String, _
                                       ByVal sAttributeID As String, _
                                       ByVal sAttributeState As String, _
                                       ByVal sLang As String) As String

        ' aktif read-only read-write senaryosu için yapıldı
        ' projectmasterattributes 2 de update ediliyor
        Dim sResult As String = ""

        If System.IO.File.Exists(sAttribFileName) Then
            ' attribute değerleri attribute.cyrera'dan okunacak
            Dim SqLiteConn As New System.Data.SQLite.SQLiteConnection("Data source = " & sAttribFileName & ";")
            Dim MyCommand As System.Data.SQLite.SQLiteCommand
            MyCommand = New System.Data.SQLite.SQLiteCommand("select * from ProjectMasterAttributes2 where attributeID=@attributeID", SqLiteConn)
            MyCommand.Parameters.AddWithValue("@attributeID", sAttributeID)

            Try
                SqLiteConn.Open()
                Dim MyReader As System.Data.SQLite.SQLiteDataReader
                MyReader = MyCommand.ExecuteReader

                Dim bNoRow As Boolean = Not MyReader.Read()
                MyReader.Close()
                If bNoRow Then
                    'tüm projeler için yapılması gerekiyor bu yüzden projectattributes2 insert yapılmayacak
                Else
                    MyCommand = New System.Data.SQLite.SQLiteCommand("update ProjectMasterAttributes2 set attributeState=@attributeState where attributeID=@attributeID", SqLiteConn)
                    MyCommand.Parameters.AddWithValue("@attributeState", sAttributeState)
                    MyCommand.Parameters.AddWithValue("@attributeID", sAttributeID)
                End If

                Dim iResult As Integer = MyCommand.ExecuteNonQuery

                sResult = iResult.ToString

            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                SqLiteConn.Close()
            End Try
        End If

        Return sResult
    End Function
End Class

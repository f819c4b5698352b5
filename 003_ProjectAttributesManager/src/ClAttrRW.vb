' Reads and writes project attribute values kept in a SQLite table ProjectAttributes, where each
' row is found by attributeID and projectID, and mirrors written values into a PrjAtt.dat text
' file in the project folder. Reads return either one value, or every attribute listed in the
' shared MyAttrProj array, or all number|name|value lines of PrjAtt.dat. Each write first queries
' for a matching row to choose update or insert, then hands the value to CyreraPrjAttWriteOne,
' which edits or appends the matching line and rewrites the file with a "Version 3" header. Every
' database method opens its own connection, closes it in a Finally block and reports failures in a
' message box instead of raising them.
Imports System.Data.SQLite
Imports System.IO
Imports System.Text

Public Class ClAttrRW
	'Attribute file or embedded database management
	'-------------------------------------------------------------------

	Public Function CyreraAttrReadAll(ByVal sAttribFileName As String, ByVal sProjectID As String)
		'Read all attributes linked to a project, with name numbers as keys 
		'--------------------------------------------------------------------

		Dim tsAttribValue(1, iPamMaxAttr) As String
		' Starts at -1 so the first kept attribute lands in column 0. Row 0 holds the attribute
		' number and row 1 its value, and columns past the last kept attribute stay Nothing, as
		' does the whole array when the file is missing.
		Dim iIndex As Integer = -1

		If File.Exists(sAttribFileName) Then
			'Check if attributes file exists
			Dim sPathRoot As String = System.IO.Path.GetPathRoot(sAttribFileName)
			' Doubles the backslashes of the path root, e.g. "C:\data\a.db" becomes
			' "C:\\data\a.db" and a root "\\srv\share" becomes "\\\\srv\share"; Replace acts on
			' every occurrence of the root text in the name.
			Dim sPathRootDoubled As String = sPathRoot.Replace("\\", "\\\\").Replace(":\", ":\\")
			sAttribFileName = sAttribFileName.Replace(sPathRoot, sPathRootDoubled)

			Dim MyConn As New SQLiteConnection("Data source = " & sAttribFileName & ";")
			Dim MyCmd As New SQLiteCommand("select * from ProjectAttributes where projectID=@projectID", MyConn)
			MyCmd.Parameters.AddWithValue("@projectID", sProjectID)
			Try
				MyConn.Open()
				Dim MyReader As SQLiteDataReader
				' Entries with an empty CyreraAllplanName take no column, so the columns are
				' packed and do not line up with MyAttrProj indexes.
				For i As Integer = 0 To MyAttrProj.Length - 1
					Try
						If MyAttrProj(i).CyreraAllplanName = "" Then
							'Bypass none useful attributes
						Else
							iIndex += 1
							tsAttribValue(0, iIndex) = MyAttrProj(i).CyreraAttrNum.ToString
							MyCmd = New SQLiteCommand("select * from ProjectAttributes where attributeID=@attributeID" _
										  & " and projectID=@projectID", MyConn)
							MyCmd.Parameters.AddWithValue("@attributeID", CInt(tsAttribValue(0, iIndex)).ToString)
							MyCmd.Parameters.AddWithValue("@projectID", sProjectID)
							MyReader = MyCmd.ExecuteReader
							' select * is used, so the value is read by position; column 3 must
							' stay the attribute value. A missing row leaves the value empty.
							tsAttribValue(1, iIndex) = If(MyReader.Read(), MyReader.GetValue(3).ToString, "")
							MyReader.Close()
						End If
					Catch ex As Exception
						' On any other failure the number is kept and its value is left empty.
						tsAttribValue(1, iIndex) = ""
					End Try
				Next
			Catch ex As Exception
				' A failure outside the per-attribute Try ends the loop, and the columns filled so
				' far are still returned.
				MsgBox("CyreraAttrReadAll" & vbCrLf & sAttribFileName & vbCrLf & vbCrLf & ex.ToString)
			Finally
				MyConn.Close()
				MyConn.Dispose()
			End Try
		End If

		' The function has no declared return type, so callers receive the 2 x (iPamMaxAttr + 1)
		' string array as an Object.
		Return tsAttribValue
	End Function
	''' <summary>
	''' Returns the fourth column of the row for this attribute and project, or "" when the database
	''' file does not exist or the read fails.
	''' </summary>
	Public Function CyreraAttrReadOne(ByVal sAttribFileName As String, ByVal sProjectID As String, ByVal sAttributeID As String) As String
		Dim tsAttributeValue As String = ""
		If File.Exists(sAttribFileName) Then
			'Check if attributes file exists
			Dim sPathRoot As String = System.IO.Path.GetPathRoot(sAttribFileName)
			Dim sPathRootDoubled As String = sPathRoot.Replace("\\", "\\\\").Replace(":\", ":\\")
			sAttribFileName = sAttribFileName.Replace(sPathRoot, sPathRootDoubled)

			Dim MyConn As New SQLiteConnection("Data source = " & sAttribFileName & ";")
			Dim MyCmd As New SQLiteCommand("select * from ProjectAttributes where attributeID=@attributeID and projectID=@projectID", MyConn)
			MyCmd.Parameters.AddWithValue("@attributeID", sAttributeID)
			MyCmd.Parameters.AddWithValue("@projectID", sProjectID)
			Try
				MyConn.Open()
				Dim MyReader As SQLiteDataReader = MyCmd.ExecuteReader
				MyReader.Read()
				tsAttributeValue = MyReader.GetValue(3).ToString
				MyReader.Close()
			Catch ex As Exception
				MsgBox("CyreraAttrReadOne" & vbCrLf & sAttribFileName & vbCrLf & vbCrLf & ex.ToString)
			Finally
				MyConn.Close()
				MyConn.Dispose()
			End Try
		End If
		Return tsAttributeValue
	End Function
	''' <summary>
	''' The key in row 0 is the text before the first bar, which is the attribute number in the
	''' lines CyreraPrjAttWriteOne writes.
	''' </summary>
	Public Function CyreraPrjAttReadAll(ByVal sPrjAttFileName As String)
		'Read all attributes in PrjAtt.dat, with allplant name as key 
		'-------------------------------------------------------------

		Dim tsAttribValue(1, 0) As String
		' When no line contains a bar, the result keeps its single column of Nothing.
		Dim iIndex As Integer = -1

		If File.Exists(sPrjAttFileName) Then
			Dim tsContent() As String
			' UTF-16 files written by CyreraPrjAttWriteOne carry a byte order mark that
			' ReadAllLines detects, so they are read correctly.
			tsContent = IO.File.ReadAllLines(sPrjAttFileName, Encoding.Default)
			Dim iPos1 As Integer
			Dim iPos2 As Integer
			For Each sLine As String In tsContent
				If sLine = "" Then
					'Bypass empty lines
				Else
					iPos1 = sLine.IndexOf("|")
					iPos2 = sLine.IndexOf("|", iPos1 + 1)
					' Lines without a bar, such as the "Version 3" header, are skipped.
					If iPos1 <> -1 Then
						iIndex += 1
						ReDim Preserve tsAttribValue(1, iIndex)
						tsAttribValue(0, iIndex) = Left(sLine, iPos1)
						' For "12|Height|3.5", iPos1 = 2 and iPos2 = 9, giving key "12" and value
						' Mid(sLine, 11) = "3.5". With only one bar, iPos2 is -1 and the whole
						' line becomes the value.
						tsAttribValue(1, iIndex) = Mid(sLine, iPos2 + 2)
					End If
				End If
			Next
		End If

		Return tsAttribValue
	End Function
	''' <summary>
	''' Returns the affected row count as text, or "" when the file is missing or the write fails.
	''' </summary>
	Public Function CyreraAttrWriteOne(ByVal sAttribFileName As String, ByVal sProjectID As String, ByVal sAttributeID As String, ByVal sAttributeValue As String, ByVal sLang As String, ByVal sPrjPath As String) As String
		Dim sStatus As String = ""
		If File.Exists(sAttribFileName) Then
			Dim sPathRoot As String = System.IO.Path.GetPathRoot(sAttribFileName)
			Dim sPathRootDoubled As String = sPathRoot.Replace("\\", "\\\\").Replace(":\", ":\\")
			sAttribFileName = sAttribFileName.Replace(sPathRoot, sPathRootDoubled)

			Dim MyConn As New SQLiteConnection("Data source = " & sAttribFileName & ";")
			Dim MyCmd As New SQLiteCommand("select * from ProjectAttributes where attributeID=@attributeID and projectID=@projectID", MyConn)
			MyCmd.Parameters.AddWithValue("@attributeID", sAttributeID)
			MyCmd.Parameters.AddWithValue("@projectID", sProjectID)
			Try
				MyConn.Open()
				Dim MyReader As SQLiteDataReader = MyCmd.ExecuteReader
				Dim tbInsert As Boolean

				' An existing row is updated and a missing one is inserted, so each attribute and
				' project pair keeps one row.
				If MyReader.Read() Then
					tbInsert = False
				Else
					tbInsert = True
				End If
				MyReader.Close()
				If tbInsert Then
					MyCmd = New SQLiteCommand("insert into ProjectAttributes (attributeID,projectID,attributeValue) values(@attributeID,@projectID,'" & sAttributeValue.Replace("'", "''") & "')", MyConn)
				Else
					MyCmd = New SQLiteCommand("update ProjectAttributes set attributeValue='" & sAttributeValue.Replace("'", "''") & "' where attributeID=@attributeID and projectID=@projectID", MyConn)
				End If
				MyCmd.Parameters.AddWithValue("@attributeID", sAttributeID)
				MyCmd.Parameters.AddWithValue("@projectID", sProjectID)
				' The text value is written with each single quote doubled so that it stays one
				' SQL literal.
				sStatus = MyCmd.ExecuteNonQuery().ToString
			Catch ex As Exception
				Dim sMessage As String = "Error - Value not saved"
				If sLang = "fra" Then sMessage = "Erreur - Valeur non sauvegardée"
				MsgBox(sMessage & vbCrLf & vbCrLf & sAttribFileName & vbCrLf & sAttributeID & " = " & sAttributeValue & vbCrLf & vbCrLf & ex.ToString)
				' A value that the database did not take is not mirrored to PrjAtt.dat either.
				Return sStatus
			Finally
				MyConn.Close()
				MyConn.Dispose()
			End Try

			'Update PrjAtt.dat file
			Dim sAttributeName As String = ""
			' Looks up the attribute name in the language file in the application's PAM folder.
			' For "0012 Height", CInt("0012") gives "12" and the name is "Height", so sAttributeID
			' must be given without leading zeros. When several lines match, the last one wins.
			If File.Exists(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM\PAM_Attr_" & sLang & ".cyrera") Then
				Dim tsContent() As String
				tsContent = IO.File.ReadAllLines(My.Application.Info.DirectoryPath.TrimEnd("\") & "\PAM\PAM_Attr_" & sLang & ".cyrera", Encoding.Default)
				For Each sLine As String In tsContent
					If sLine = "" Then
						'Bypass empty lines
					Else
						If CInt(Mid(sLine, 1, 4)).ToString = sAttributeID Then
							sAttributeName = Mid(sLine, 6)
						End If
					End If
				Next
			End If

			' A project path of "<PASS>" or "" turns off the PrjAtt.dat mirror.
			If sPrjPath <> "<PASS>" And sPrjPath <> "" Then
				Dim sPrjAttFileName As String = sPrjPath.TrimEnd("\") & "\PrjAtt.dat"
				' When no name was found for the number, PrjAtt.dat is left unchanged.
				If sPrjAttFileName <> "" And sAttributeName <> "" Then
					CyreraPrjAttWriteOne(sPrjAttFileName, sAttributeID, sAttributeName, sAttributeValue)
				End If
			End If
		End If
		Return sStatus
	End Function
	''' <summary>
	''' tsAttribValue, tsInitAttribValue and MyAttrProj are read with the same index i, so all three
	''' must have the same order and at least the same length.
	''' </summary>
	Public Function CyreraAttrWriteAll(ByVal sAttribFileName As String, ByVal sProjectID As String, ByVal tsAttribValue() As String, ByVal tsInitAttribValue() As String, ByVal sLang As String, ByVal sPrjPath As String) As String
		Dim sStatus As String = ""
		Dim MyReader As SQLiteDataReader
		If File.Exists(sAttribFileName) Then
			Dim sPathRoot As String = System.IO.Path.GetPathRoot(sAttribFileName)
			Dim sPathRootDoubled As String = sPathRoot.Replace("\\", "\\\\").Replace(":\", ":\\")
			sAttribFileName = sAttribFileName.Replace(sPathRoot, sPathRootDoubled)
			Dim sPrjAttFileName As String = sPrjPath.TrimEnd("\") & "\PrjAtt.dat"

			' When PrjAtt.dat is new, every non-empty value is written below and not just the
			' changed ones, so the new file gets all values.
			Dim tbPrjAttFileNew As Boolean = False
			If Not File.Exists(sPrjAttFileName) Then
				tbPrjAttFileNew = True
			End If

			Dim MyConn As New SQLiteConnection("Data source = " & sAttribFileName & ";")
			Dim tbInsert As Boolean = True
			Dim sAttributeID As String = ""
			Dim sAttributeValue As String = ""
			Try
				MyConn.Open()
				For i As Integer = 0 To tsAttribValue.Length - 1
					' Redraws the progress bar only when the computed percentage differs. For 201
					' values at i = 100, iCurr is 50 and the width becomes half of iMaxProgress,
					' and DoEvents lets the wait form repaint.
					Dim iPrev As Integer = CInt(Fix(FormWait.PictureBox1.Width * 100 / iMaxProgress + 10))
					Dim iCurr As Integer = CInt(i / (tsAttribValue.Length - 1) * 100)
					If iPrev <> iCurr Then
						FormWait.PictureBox1.Width = CInt(Fix(iCurr * iMaxProgress / 100))
						FormWait.PictureBox1.Refresh()
						Application.DoEvents()
					End If

					' Or evaluates both sides. A value equal to its initial value is skipped
					' unless PrjAtt.dat had to be created.
					If tsAttribValue(i) <> tsInitAttribValue(i) Or (tbPrjAttFileNew And tsAttribValue(i) <> "") Then
						sAttributeID = MyAttrProj(i).CyreraAttrNum.ToString
						sAttributeValue = tsAttribValue(i)
						Dim MyCmd As New SQLiteCommand("select * from ProjectAttributes where attributeID=@attributeID and projectID=@projectID", MyConn)
						MyCmd.Parameters.AddWithValue("@attributeID", sAttributeID)
						MyCmd.Parameters.AddWithValue("@projectID", sProjectID)
						MyReader = MyCmd.ExecuteReader
						If MyReader.Read() Then
							MyCmd = New SQLiteCommand("update ProjectAttributes set attributeValue='" & sAttributeValue.Replace("'", "''") & "' where attributeID=@attributeID and projectID=@projectID", MyConn)
						Else
							MyCmd = New SQLiteCommand("insert into ProjectAttributes (attributeID,projectID,attributeValue) values(@attributeID,@projectID,'" & sAttributeValue.Replace("'", "''") & "')", MyConn)
						End If
						MyReader.Close()
						MyCmd.Parameters.AddWithValue("@attributeID", sAttributeID)
						MyCmd.Parameters.AddWithValue("@projectID", sProjectID)
						' sStatus keeps only the count of the last write.
						sStatus = MyCmd.ExecuteNonQuery().ToString

						'Update PrjAtt.dat file
						If sPrjAttFileName <> "" And MyAttrProj(i).CyreraAllplanName <> "" Then
							CyreraPrjAttWriteOne(sPrjAttFileName, sAttributeID, MyAttrProj(i).CyreraAllplanName, sAttributeValue)
						End If
					End If
				Next
				If MyReader IsNot Nothing Then MyReader.Close()
			Catch ex As Exception
				Dim sMessage As String = "Error - Data not saved"
				If sLang = "fra" Then sMessage = "Erreur - Données non sauvegardées"
				' An error stops the loop. Rows written before it stay in the database, because
				' the loop runs without a transaction.
				MsgBox(sMessage & vbCrLf & vbCrLf & sAttribFileName & vbCrLf & sAttributeID & " = " & sAttributeValue & vbCrLf & vbCrLf & ex.ToString)
			Finally
				MyConn.Close()
				MyConn.Dispose()
			End Try
		End If
		Return sStatus
	End Function
	''' <summary>
	''' Returns "1" when an existing line was updated, and "" when a line was appended or the file
	''' was created.
	''' </summary>
	Public Function CyreraPrjAttWriteOne(ByVal sPrjAttFileName As String, ByVal sAttributeID As String, ByVal sAttributeName As String, ByVal sAttributeValue As String) As String
		Dim sStatus As String = ""

		If File.Exists(sPrjAttFileName) Then
			Dim tsLines() As String
			' The UTF-16 files written below carry a byte order mark, which ReadAllLines detects; an
			' old file without one is read as ANSI.
			tsLines = IO.File.ReadAllLines(sPrjAttFileName, Encoding.Default)
			' The header is compared without case and rewritten as exactly "Version 3". An empty
			' file gets the header like an old one.
			If tsLines.Length > 0 AndAlso String.Compare((tsLines(0) & " ").Trim(), "Version 3", True) = 0 Then
				tsLines(0) = "Version 3"
			Else
				'If old format file, add version line
				ReDim Preserve tsLines(tsLines.Length)
				For i As Integer = tsLines.Length - 1 To 1 Step -1
					tsLines(i) = tsLines(i - 1)
				Next
				tsLines(0) = "Version 3"
			End If

			For i As Integer = 0 To tsLines.Length - 1
				' Matches the prefix "id|", so ID "1" does not match a line starting "12|".
				If Left(tsLines(i), sAttributeID.Length + 1) = sAttributeID & "|" Then
					'Update the line
					Dim tsContents() As String = tsLines(i).Split("|")
					' Keeps the stored number and name and replaces only the value. sAttributeName
					' is used only when a line is added.
					tsLines(i) = tsContents(0) & "|" & tsContents(1) & "|" & sAttributeValue
					sStatus = "1"
					Exit For
				End If
			Next
			If sStatus <> "1" Then
				'Add the line
				ReDim Preserve tsLines(tsLines.Length)
				tsLines(tsLines.Length - 1) = sAttributeID & "|" & sAttributeName & "|" & sAttributeValue
			End If

			' Encoding.Unicode writes UTF-16 with a byte order mark and replaces the whole file.
			IO.File.WriteAllLines(sPrjAttFileName, tsLines, Encoding.Unicode)

		Else
			'If file doesn't exist ... create it
			Dim tsLines(1) As String
			' A new file gets the header and the single attribute line.
			tsLines(0) = "Version 3"
			tsLines(1) = sAttributeID & "|" & sAttributeName & "|" & sAttributeValue
			IO.File.WriteAllLines(sPrjAttFileName, tsLines, Encoding.Unicode)
		End If

		Return sStatus
	End Function
	''' <summary>
	''' Sets attributeState for one attributeID in ProjectMasterAttributes2 and returns the count
	''' reported by the last command run.
	''' </summary>
	Public Function CyreraAttrStateChange(ByVal sAttribFileName As String, ByVal sAttributeID As String, ByVal sAttributeState As String, ByVal sLang As String) As String
		Dim sStatus As String = ""

		If File.Exists(sAttribFileName) Then
			Dim sPathRoot As String = System.IO.Path.GetPathRoot(sAttribFileName)
			Dim sPathRootDoubled As String = sPathRoot.Replace("\\", "\\\\").Replace(":\", ":\\")
			sAttribFileName = sAttribFileName.Replace(sPathRoot, sPathRootDoubled)

			Dim MyConn As New SQLiteConnection("Data source = " & sAttribFileName & ";")
			Dim MyCmd As New SQLiteCommand("select * from ProjectMasterAttributes2 where attributeID=@attributeID", MyConn)
			MyCmd.Parameters.AddWithValue("@attributeID", sAttributeID)
			Try
				MyConn.Open()
				Dim MyReader As SQLiteDataReader = MyCmd.ExecuteReader
				MyReader.Read()
				' When no row is found, reading column 0 raises, the inner Try absorbs the error,
				' and MyCmd stays the select command.
				Try 'Manage errors raised when var number not adapted to the file with elements
					If MyReader.GetValue(0).ToString = "" Then
					Else
						'Update the line
						MyCmd = New SQLiteCommand("update ProjectMasterAttributes2 set attributeState=@attributeState where attributeID=@attributeID", MyConn)
						MyCmd.Parameters.AddWithValue("@attributeState", sAttributeState)
						MyCmd.Parameters.AddWithValue("@attributeID", sAttributeID)
					End If
				Catch ex As Exception
				End Try
				' Runs the update only when one was prepared above.
				sStatus = MyCmd.ExecuteNonQuery().ToString
				If MyReader IsNot Nothing Then MyReader.Close()
			Catch ex As Exception
				MsgBox(ex.ToString)
			Finally
				MyConn.Close()
				MyConn.Dispose()
			End Try
		End If

		Return sStatus
	End Function
End Class

Imports System.IO
Imports adox
Imports ADODB
Imports elvobex.manager.languages

''' <summary>
''' Module of shared helpers for the database conversion. It covers tolerant type conversion,
''' dotted-version comparison and a string digest. It also maps drive paths to UNC paths, compacts a
''' database through an external jetcomp.exe and renumbers the Nodes tree.
''' </summary>
Public Module ConvLibrary

	Friend DebugConv As Boolean = False

#Region "Konstanten und Enumerationen"

	''' <summary>
	''' Document type codes: 0–8 and 12 are plain values, while 256, 512 and 1024 are single bits.
	''' </summary>
	Friend Enum nfDocTypeEnum
		nfDocAny = 0
		nfDocStrukturInfo = 1
		nfDocAcrobat = 2
		nfDocWord = 3
		nfDocStruktur = 4
		nfDocRegDatei = 5
		nfDocHTML = 6
		nfDocNone = 7
		nfDocFolder = 8
		nfDocUnknown = 12
		nfDocTrainerModule = 256
		nfDocJuris = 512
		nfDocURL = 1024
	End Enum

	Public Const GlobalDBPasswort As String = "YOUR_DB_PASSWORD"

	''' <summary>
	''' Shared FileSystemObject used by the path, drive, writability and compaction helpers.
	''' </summary>
	Friend fso As New Scripting.FileSystemObject
	''' <summary>
	''' Built once when the module initialises: localized text wrapped in angle brackets with a
	''' trailing backslash, so it reads like a path prefix.
	''' </summary>
	Public GlobalDocPathWrong As String = "<" & Languages.GetString(309) & ">\"
	Public GlobalDocPathBeyond As String = "<" & Languages.GetString(310) & ">\"
	Public GlobalDocFolder As String

	''' <summary>
	''' Nothing and DBNull give Nothing. If the cast to String throws, the exception is swallowed
	''' and the function returns its default, Nothing.
	''' </summary>
	Friend Function CStr2(ByVal o As Object) As String
		If o Is Nothing Then Return Nothing
		If IsDBNull(o) Then Return Nothing
		Try
			CStr2 = CType(o, String)
		Catch ex As Exception
		End Try
	End Function

	''' <summary>
	''' Shows the exception message followed by localized text with Progress filled in. The window
	''' must be a Form, or the CType cast fails.
	''' </summary>
	Friend Sub AlertUser(ByVal window As IWin32Window, ByVal e As Exception, ByVal Progress As String)
		MsgBox2(CType(window, Form), e.Message & ". " & Languages.GetString(467, "?", Progress), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, Languages.GetString(468))
	End Sub

	''' <summary>
	''' Nothing and DBNull return Nothing, which becomes 0 for an Integer result, and a failed
	''' conversion also gives 0. CType rounds to the nearest integer, with halves going to even: 2.5
	''' gives 2, 3.5 gives 4.
	''' </summary>
	Friend Function CInt2(ByVal in_lValue) As Integer
		' Zweck:	    Standard CInt() verzeiht keine decimals. Diese Funktion macht dies.
		If in_lValue Is Nothing Then Return Nothing
		If IsDBNull(in_lValue) = True Then Return Nothing
		Try
			CInt2 = CType(in_lValue, Integer)
		Catch ex As Exception
		End Try
	End Function


#End Region

#Region "File-Related"
	''' <summary>
	''' Joins the given relative path, with a leading backslash added, onto a fixed base folder.
	''' </summary>
	Friend Function GetLocalPath(ByVal OriginalPath As String) As String
		Dim c As String = "n:\entwicklung\elvobex\test_data"
		OriginalPath = "\" & OriginalPath
		GetLocalPath = fso.BuildPath(c, OriginalPath)
	End Function
#End Region

	''' <summary>
	''' Cuts the string at the first Chr(0): "abc" &amp; Chr(0) &amp; "xyz" gives "abc". A string
	''' without Chr(0) comes back unchanged.
	''' </summary>
	Friend Function TrimNull(ByRef item As String) As Object
		Dim pos As Short

		pos = InStr(item, Chr(0))

		If pos Then
			TrimNull = Left(item, pos - 1)
		Else
			TrimNull = item
		End If
	End Function


	''' <summary>
	''' Compares dotted versions part by part with Val, so "1.10" is greater than "1.9" and the
	''' first differing part decides. If all common parts match, the result is True only when vs1
	''' has fewer parts: "1.2" vs "1.2.0" gives True, and equal strings give False.
	''' </summary>
	Friend Function VerLessThan(ByVal vs1 As String, ByVal vs2 As String) As Boolean
		Dim v1() As String
		Dim v2() As String
		Dim i As Short
		Dim lSmallest As Short
		v1 = Split(vs1, ".")
		v2 = Split(vs2, ".")
		If UBound(v1) < UBound(v2) Then
			lSmallest = UBound(v1)
			VerLessThan = True
		Else
			lSmallest = UBound(v2)
		End If
		For i = 0 To lSmallest
			If Val(v1(i)) < Val(v2(i)) Then
				VerLessThan = True
				Exit Function
			ElseIf Val(v1(i)) > Val(v2(i)) Then
				VerLessThan = False
				Exit Function
			End If
		Next i
	End Function

#Region "Digest-Funktionen"

	''' <summary>
	''' Number of mixing rounds in GetStringDigest.
	''' </summary>
	Private Const Iterations As Short = 75

	''' <summary>
	''' Hashes the trimmed, uppercased string, capped at 254 characters; an empty string gives 0.
	''' Each round XORs the character code at pos, shifted left by shift bits, into the result. The
	''' next pos and shift come from shift, the running result and g, and g grows by one per round.
	''' With the default size 31, shift stays in 0..23. g is ByRef, so the caller's variable
	''' changes. Any runtime error jumps to Fehler and returns the value built so far.
	''' </summary>
	Friend Function GetStringDigest(ByVal s As String, Optional ByRef size As Byte = 31, Optional ByRef g As Byte = 1) As Integer
		Dim s_length, lQuersumme, pos As Byte
		Dim shift As Byte
		Dim i As Short
		On Error GoTo Fehler
		s = Left(Trim(UCase(s)), 254)
		If s = "" Then Return (0)
		s_length = Len(s)
		lQuersumme = Quersumme(s)
		g += 5

		If g = &H0 Then g = s_length
		If g = &H1 Then g = lQuersumme

		pos = lQuersumme Mod s_length
		' size must exceed 7: size 7 divides by zero and lands in Fehler. For the string "AB" with
		' the default size, 2 Mod 24 gives a starting shift of 2.
		shift = s_length Mod (size - 7)

		For i = 1 To Iterations
			GetStringDigest = GetStringDigest Xor Ord(s, pos) * 2 ^ shift
			pos = (shift + g) Mod s_length
			shift = (GetStringDigest + g) Mod (size - 7)
			g += 1
		Next i

Fehler:
	End Function

	''' <summary>
	''' Sum of Ord values over the string, kept in 0..255 by Mod 256.
	''' </summary>
	Private Function Quersumme(ByRef s As String) As Byte
		Dim i As Byte
		For i = 0 To Len(s) - 1
			Quersumme = CByte((CShort(Quersumme) + Ord(s, i)) Mod 256)
		Next i
	End Function

	''' <summary>
	''' Zero-based character code shifted by 160, modulo 256: "A" (65) gives 225.
	''' </summary>
	Private Function Ord(ByRef s As String, ByRef ZBasedPos As Byte) As Byte
		Ord = (Asc(Mid(s, ZBasedPos + 1, 1)) + 160) Mod 256
	End Function

#End Region


	''' <summary>
	''' Cache of the last path looked up and its result, so a repeated call with the same path skips
	''' the drive lookup.
	''' </summary>
	Private sUNC As String
	Private Drive As Scripting.Drive
	Private sLastDrive As String

	''' <summary>
	''' Paths starting with "\\" are returned unchanged. Otherwise the drive letter and colon are
	''' replaced by the drive's share name: "X:\a\b" with share "\\srv\s" gives "\\srv\s\a\b". A
	''' drive with no share name yields an empty string.
	''' </summary>
	Friend Function GetUNCPath(ByRef path As String) As String
		If Left(path, 2) = "\\" Then
			GetUNCPath = path
		ElseIf sLastDrive = path Then
			GetUNCPath = sUNC
		Else
			Drive = fso.GetDrive(fso.GetDriveName(path))

			sUNC = Drive.ShareName
			If Len(sUNC) Then sUNC = Replace(path, Drive.DriveLetter & ":", sUNC, 1, -1, CompareMethod.Binary)

			sLastDrive = path
			GetUNCPath = sUNC
		End If
	End Function

	''' <summary>
	''' Returns True if the file exists and is writable, or if the user agrees to clear its
	''' read-only flag. A missing file, or a declined prompt, returns False.
	''' </summary>
	Friend Function CheckWritable(ByVal window As IWin32Window, ByRef Dateiname As String) As Boolean

		Dim iAttr As Short

		If fso.FileExists(Dateiname) Then
			iAttr = GetAttr(Dateiname)
			If (iAttr And vbReadOnly) > 0 Then
				' weg mit dem schreibschutz
				If MsgBox2(CType(window, Form), Languages.GetString(321, Dateiname), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Languages.GetString(322)) = MsgBoxResult.Yes Then
					SetAttr(Dateiname, iAttr And Not vbReadOnly)
					Return True
				End If
			Else
				Return True
			End If
		End If
	End Function

	''' <summary>
	''' Runs jetcomp.exe from the application folder with quoted source and destination paths and
	''' the password after -w. It blocks until the process exits and returns the exit code. If the
	''' exe is missing, it shows a message and returns -1.
	''' </summary>
	Public Function ExecJetComp(ByVal src As String, ByVal dest As String, Optional ByVal password As String = "") As Integer
		Dim proc As Process

		Dim exeFile As String = System.IO.Path.Combine(Application.StartupPath, "jetcomp.exe")
		Dim args As String

		args = " -src:""" + src + """ -dest:""" + _
			   dest + """ -w " + password

		If Not System.IO.File.Exists(exeFile) Then
			MsgBox2(Nothing, Languages.GetString("JetCompNotFound"), MsgBoxStyle.Exclamation, Languages.GetString("ErrorTitle"))
			Return -1
		End If
		proc = New Process

		Dim pInfo As New ProcessStartInfo(exeFile)
		pInfo.Arguments = args

		proc.Dispose()
		proc = Process.Start(pInfo)
		Try
			proc.WaitForExit()

			Return proc.ExitCode
		Finally
			proc.Dispose()
		End Try

	End Function


	''' <summary>
	''' Compacts tempDBName in place: jetcomp writes rt.nnd in the temp folder, that copy overwrites
	''' the original, and then the copy is deleted. A nonzero exit code, including -1, deletes the
	''' copy. It then throws an IOException when bRaiseErrors is set, or returns with the original
	''' untouched.
	''' </summary>
	Friend Sub Compact(ByVal window As IWin32Window, ByRef tempDBName As String, Optional ByRef Properties As String = "", Optional ByRef bRaiseErrors As Boolean = True)

		Cursor.Current = Cursors.WaitCursor
		Dim sWorkDir As String
		Dim sTempCompDBName As String
		Dim sConnectionString As String

		' Erst mal COmpactieren:
		' ---------------------

		sWorkDir = fso.GetSpecialFolder(Scripting.SpecialFolderConst.TemporaryFolder).Path & "\"

		sTempCompDBName = sWorkDir & "rt.nnd"

		' Removes any leftover copy first, so the later existence checks only see output from this
		' run.
		If fso.FileExists(sTempCompDBName) Then fso.DeleteFile(sTempCompDBName, True)

		' Connectiontring für Compactierung
		sConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;Data Source=" & tempDBName
		sConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;" & Properties & "Data Source=" & sTempCompDBName


		Dim iExitCode As Integer = ExecJetComp(tempDBName, sTempCompDBName, GlobalDBPasswort)
		If iExitCode <> 0 Then
			If fso.FileExists(sTempCompDBName) Then fso.DeleteFile(sTempCompDBName, True)
			Cursor.Current = Cursors.Default
			If bRaiseErrors Then Throw New IOException("jetcomp.exe exit code " & iExitCode)
			Exit Sub
		End If
		' Forces pending finalizers to run before the original file is overwritten.
		GC.Collect()
		GC.WaitForPendingFinalizers()


		' Without the compacted copy (jetcomp.exe missing or failed) the file stays as it is.
		If fso.FileExists(sTempCompDBName) Then fso.CopyFile(sTempCompDBName, tempDBName, True)

		If fso.FileExists(sTempCompDBName) Then fso.DeleteFile(sTempCompDBName, True)

		Cursor.Current = Cursors.Default

	End Sub

	''' <summary>
	''' Attaches the progress UI to a new DbMain, then returns the result of its ConvertDatabase.
	''' </summary>
	Public Function DoConvertDatabase(ByVal window As Form, ByVal DBName As String, ByVal bSilentInternal As Boolean, ByVal DocFolder As String, ByVal progressUI As IProgressUI) As String

		Dim mainDb As New DbMain

		mainDb.ProgressUI = progressUI
		DoConvertDatabase = mainDb.ConvertDatabase(window, DBName, bSilentInternal, DocFolder)

	End Function

	Friend Sub FinalizeObjects()

		GC.Collect()
		GC.WaitForPendingFinalizers()

	End Sub


#Region "Baumreparatur"

	''' <summary>
	''' Starts renumbering at the node whose ID is stored under DBRoot. The recordset passed down is
	''' never opened, so the root level writes no HasChildren value. Returns True whenever no
	''' exception escapes.
	''' </summary>
	Public Function DoRebuildTree(ByVal window As IWin32Window, ByVal db As DbMain) As Boolean

		DoRebuildTree = False

		Dim rst As New Recordset

		With rst
			.ActiveConnection = db.Connection
			.CursorType = CursorTypeEnum.adOpenDynamic
			.LockType = LockTypeEnum.adLockPessimistic

			RebuildBranch(rst, CInt2(db.GetValueN("DBRoot")))
		End With

		If rst.State And ObjectStateEnum.adStateOpen Then rst.Close()
		DoRebuildTree = True

	End Function


	''' <summary>
	''' Depth-first pass: gives the children of parentID, in Pos order, the positions 10, 20, 30 and
	''' so on, and recurses into each one. Then it sets the parent's HasChildren flag and saves the
	''' parent row.
	''' </summary>
	Private Sub RebuildBranch(ByVal tabParent As Recordset, Optional ByVal new_parentID As Long = 0)

		Dim pos As Integer
		Dim parentID As Long
		Dim tab As Recordset

		tab = New Recordset

		If new_parentID = 0 Then
			parentID = tabParent.Fields("ID").Value
		Else
			parentID = new_parentID
		End If

		With tab
			.ActiveConnection = tabParent.ActiveConnection
			.CursorType = CursorTypeEnum.adOpenDynamic
			.LockType = LockTypeEnum.adLockPessimistic

			.Open("SELECT * FROM Nodes WHERE ParentID = " & parentID & " ORDER BY Pos")

			Do While Not .EOF And Not .BOF
				' Rows with Pos equal to Integer.MaxValue keep that value and are not counted. A
				' parent whose only children are such rows therefore gets HasChildren False.
				If .Fields("Pos").Value < Integer.MaxValue Then
					pos += 10
					.Fields("Pos").Value = pos
				End If
				' The child's own recordset becomes tabParent in the recursion, so the child's
				' HasChildren is written on its current row before MoveNext.
				RebuildBranch(tab)
				.MoveNext()
			Loop

			If tabParent.State And ObjectStateEnum.adStateOpen Then
				If pos = 0 Then
					tabParent.Fields("HasChildren").Value = False
				Else
					tabParent.Fields("HasChildren").Value = True
				End If
			End If

		End With

		If tabParent.State And ObjectStateEnum.adStateOpen Then tabParent.Update()

		tab.Close()
	End Sub


#End Region

End Module

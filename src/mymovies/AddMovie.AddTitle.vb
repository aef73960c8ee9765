Option Strict Off
Option Explicit On
Namespace mymovies
Partial Public Class AddMovie
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Adds the movie in a fixed order: genre, director, certification, then the title row that
	''' references their IDs, then the cast linked to the new title ID. If ADO cannot be created or
	''' the database cannot be opened, it shows a message and returns before anything is written.
	''' </summary>
	Private Sub AddTitle(ByVal strFolder As String, ByVal intDiscNumber As Integer)
		
		'This sub adds a title to the database
		
		Dim strInstallPath As String
		Dim recTitles, strVideoDVDRelease As Object
		Dim dbTitle As Object
		Dim strSQL As String
		Dim strValues As String
		Dim intGenre, intDirector As Integer
		Dim intActor, intCert As Integer
		Dim intCoverWidth, intCoverHeight As Integer
		
		If strFolder = vbNullString Then
			strFolder = ""
		End If
		If intDiscNumber = Nothing Then
			intDiscNumber = 0
		End If
		
		strInstallPath = GetInstallPath
		
		Try
			' The connection and recordset are late-bound Objects, so every ADO call here depends
			' on Option Strict Off.
			dbTitle = CreateObject("ADODB.Connection")
		Catch excep As Exception
			MsgBox("Fatal error. Could not create ADODB.Connection.")
			Exit Sub
		End Try
		
		'Open the database.
		Try
			' strInstallPath is joined directly to the file name, so it must already end with a
			' path separator.
			dbTitle.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & strInstallPath & "mymovies.mdb")
		Catch excep As Exception
			MsgBox("Fatal error. Could not open database.")
			Exit Sub
		End Try
		
		'Create a recordset
		Try
			recTitles = CreateObject("ADODB.Recordset")
		Catch excep As Exception
			MsgBox("Fatal error. Could not create ADODB.Recordset.")
			Exit Sub
		End Try
		
		
		'First we check for  new genres
		
		
		strSQL = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(txtGenre.Text) & "'"
		'Open a query to look for genres in the database with the same name as in the genre field.
		
		recTitles.Open(strSQL, dbTitle)
		
		' EOF straight after Open means no row matched the name, so a new genre is inserted.
		If recTitles.EOF Then
			'There are no genres in the database with the same name, so lets insert it
			
			strValues = "INSERT INTO tblGenres (nvcName)" & " VALUES ('" & SecureSQL(txtGenre.Text) & "')"
			
			dbTitle.Execute(strValues)
			
			'Let's get the new genre ID from the DB
			
			strSQL = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(txtGenre.Text) & "'"
			
			' An ADO Recordset has to be closed before it can be opened with another query. This
			' Close/Open pair is repeated before every reuse of recTitles.
			recTitles.Close()
			
			recTitles.Open(strSQL, dbTitle)
			
			If recTitles.EOF Then
				' If the inserted genre cannot be read back, the title is stored with genre 0.
				intGenre = 0
			Else
				intGenre = CInt(recTitles.Fields("intID").Value)
			End If
		Else
			intGenre = CInt(recTitles.Fields("intID").Value)
		End If
		
		'Right, now that we got that little detail over with, lets concentrate on
		'the date. If the DVD release is left empty in the add screen, or is no date,
		'we store NULL instead of a date
		If IsDate(txtDVDRelease.Text) Then
			' Jet date literals are wrapped in #, and yyyy-MM-dd keeps the literal independent of
			' the locale. For example, 15 March 2004 becomes #2004-03-15#. CDate reads the text in
			' the current culture.
			strVideoDVDRelease = "#" & CDate(txtDVDRelease.Text).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & "#"
		Else
			' Unquoted, so the column receives a real NULL rather than a string.
			strVideoDVDRelease = "NULL"
		End If
		
		'Handle the cover dimensions
		intCoverWidth = 0
		intCoverHeight = 0
		' Cover sizes are taken from picCover only when a cover file was chosen; otherwise 0 x 0
		' is stored.
		If OpenCoverFile.FileName <> "" Then
			intCoverWidth = picCover.Image.Width
			intCoverHeight = picCover.Image.Height
		End If
		
		'The next step is to check for a new director. A query is opened with
		'every director that has the same name as the director field
		strSQL = "SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(txtDirector.Text) & "'"
		
		'Open a query to look for directors in the database
		recTitles.Close()
		
		recTitles.Open(strSQL, dbTitle)
		
		If recTitles.EOF Then
			'If there are no directors with the same name as the director field, we
			'add a new director to the database.
			
			strValues = "INSERT INTO tblDirectors (nvcName, nvcUrl, ntxBiography)" & " VALUES ('" & SecureSQL(txtDirector.Text) & "', '" & SecureSQL(strDirectorUrl) & "', '" & SecureSQL(strDirectorBiography) & "')"
			dbTitle.Execute(strValues)
			
			'Let's get the new director ID from the DB
			
			strSQL = "SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(txtDirector.Text) & "'"
			
			recTitles.Close()
			
			recTitles.Open(strSQL, dbTitle)
			
			' Photos are fetched only for a director inserted just now. An existing director keeps
			' its stored data.
			If recTitles.EOF Then
				intDirector = 0
			Else
				intDirector = CInt(recTitles.Fields("intID").Value)
				
				'Update us on our progress ...
				
				If strDirectorUrl <> "" Then
					lblStatus.Text = LocalizationString(10072) 'Getting director image ...
					' Lets the label repaint while the downloads below block the UI thread.
					System.Windows.Forms.Application.DoEvents()
					
					Dim wc As New Net.WebClient
					Dim PageData As String = ""
					Dim PageBytes() As Byte
					
					' Any download failure leaves PageData empty, so the image step is skipped but
					' the director row stays.
					Try
						PageBytes = wc.DownloadData(strDirectorUrl)
						lblStatus.Text = LocalizationString(10073) 'Director data found
						System.Windows.Forms.Application.DoEvents()
						' Encoding.Default is the system ANSI code page. The markers searched for
						' are plain ASCII.
						PageData = System.Text.Encoding.Default.GetString(PageBytes)
					Catch excep As Exception
					End Try
					
					If PageData <> "" Then
						' The selected language picks which page layout is parsed for the photo.
						If cmbLanguage.Items.Item(cmbLanguage.SelectedIndex) = "Français" Then
							Dim strPreImage, strSQLImage As String
							Dim intImageWidth As Integer
							Dim intImageHeight As Integer
							
							' The image URL is looked for right after this exact td/img markup. An
							' empty result means no photo is saved.
							strPreImage = Extract(PageData, "<td valign=" & ControlChars.Quote & "top" & ControlChars.Quote & " style=" & ControlChars.Quote & "padding:0 10 10 0" & ControlChars.Quote & " width=" & ControlChars.Quote & "120" & ControlChars.Quote & "><img src=" & ControlChars.Quote, ControlChars.Quote, False)
							
							If strPreImage <> "" Then ' If an image is found ...
								' Mid from Len - 2 takes the last three characters. For "x/a.jpg"
								' (7 chars) that is Mid(s, 5, 3) = "jpg". The match is
								' case-sensitive, so "JPG" is not saved.
								If Mid(strPreImage, Len(strPreImage) - 2, 3) = "jpg" Then ' If extension is jpg
									lblStatus.Text = "Getting director image..."
									System.Windows.Forms.Application.DoEvents()
									' picActor serves as a holder for the download, so the
									' displayed picture is replaced.
									picActor.Image = System.Drawing.Image.FromStream(New IO.MemoryStream(wc.DownloadData(strPreImage)))
									' The file is named after the new ID, so each director gets a
									' separate Photos file.
									picActor.Image.Save(strInstallPath & "Photos/" & "Director" & CStr(intDirector) & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
									intImageWidth = picActor.Image.Width
									intImageHeight = picActor.Image.Height
									strSQLImage = "UPDATE tblDirectors SET nvcImage = '" & SecureSQL(strInstallPath) & "Photos\" & "Director" & CStr(intDirector) & ".jpg', nvcImageUrl = '" & SecureSQL(strPreImage) & "', intImageWidth = " & CStr(intImageWidth) & ", intImageHeight = " & CStr(intImageHeight) & " WHERE intID = " & CStr(intDirector)
									dbTitle.Execute(strSQLImage)
								ElseIf Mid(strPreImage, Len(strPreImage) - 2, 3) = "gif" Then ' If extension is gif
									lblStatus.Text = "Getting director image..."
									System.Windows.Forms.Application.DoEvents()
									picActor.Image = System.Drawing.Image.FromStream(New IO.MemoryStream(wc.DownloadData(strPreImage)))
									picActor.Image.Save(strInstallPath & "Photos/" & "Director" & CStr(intDirector) & ".gif", System.Drawing.Imaging.ImageFormat.Gif)
									intImageWidth = picActor.Image.Width
									intImageHeight = picActor.Image.Height
									strSQLImage = "UPDATE tblDirectors SET nvcImage = '" & SecureSQL(strInstallPath) & "Photos\" & "Director" & CStr(intDirector) & ".gif', nvcImageUrl = '" & SecureSQL(strPreImage) & "', intImageWidth = " & CStr(intImageWidth) & ", intImageHeight = " & CStr(intImageHeight) & " WHERE intID = " & CStr(intDirector)
									dbTitle.Execute(strSQLImage)
								End If
							End If
						Else
							Dim intStartPos, intEndPos As Integer
							Dim strImage, strSQLImage As String
							Dim intImageWidth As Integer
							Dim intImageHeight As Integer
							
							' This layout saves only jpg headshots; other formats leave the
							' director without a photo.
							If InStr(PageData, "<a name=" & ControlChars.Quote & "headshot") > 0 Then ' If a headshot is found ...
								' The first "src=" after the headshot anchor is used, and + 5
								' skips the five characters src=". If src=" is at 100, the URL
								' starts at 105.
								intStartPos = InStr(InStr(PageData, "<a name=" & ControlChars.Quote & "headshot"), PageData, "src=") + 5
								intEndPos = InStr(intStartPos, PageData, ControlChars.Quote)
								' The length is the distance to the next quote, so the closing
								' quote is left out.
								strImage = Mid(PageData, intStartPos, intEndPos - intStartPos)
								If Mid(strImage, Len(strImage) - 2, 3) = "jpg" Then
									lblStatus.Text = "Getting director image..."
									System.Windows.Forms.Application.DoEvents()
									picActor.Image = System.Drawing.Image.FromStream(New IO.MemoryStream(wc.DownloadData(strImage)))
									picActor.Image.Save(strInstallPath & "Photos/" & "Director" & CStr(intDirector) & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
									intImageWidth = picActor.Image.Width
									intImageHeight = picActor.Image.Height
									strSQLImage = "UPDATE tblDirectors SET nvcImage = '" & SecureSQL(strInstallPath) & "Photos\" & "Director" & CStr(intDirector) & ".jpg', nvcImageUrl = '" & SecureSQL(strImage) & "', intImageWidth = " & CStr(intImageWidth) & ", intImageHeight = " & CStr(intImageHeight) & " WHERE intID = " & CStr(intDirector)
									dbTitle.Execute(strSQLImage)
								End If
							End If
						End If
					End If
				End If
			End If
		Else
			intDirector = CInt(recTitles.Fields("intID").Value)
		End If
		
		'Do we have a MPAA rating for this movie?
		If cmbMPAARating.SelectedIndex > 0 Then
			'We have a MPAA rating
			strSQL = "SELECT intID FROM tblCertifications WHERE nvcName = '" & SecureSQL(cmbMPAARating.Items.Item(cmbMPAARating.SelectedIndex)) & "'"
		Else
			'We have no MPAA rating
			strSQL = "SELECT intID FROM tblCertifications WHERE nvcName = 'Unrated'"
		End If
		
		'Let's see if the certification exists in the database
		recTitles.Close()
		
		recTitles.Open(strSQL, dbTitle)
		
		If recTitles.EOF Then
			'Certification doesn't already exist so we create it
			If cmbMPAARating.SelectedIndex > 0 Then
				'We have a MPAA rating
				strValues = "INSERT INTO tblCertifications (nvcName)" & " VALUES ('" & SecureSQL(cmbMPAARating.Items.Item(cmbMPAARating.SelectedIndex)) & "')"
				dbTitle.Execute(strValues)
				strSQL = "SELECT intID FROM tblCertifications WHERE nvcName = '" & SecureSQL(cmbMPAARating.Items.Item(cmbMPAARating.SelectedIndex)) & "'"
			Else
				'We have to create an Unrated certification.
				strValues = "INSERT INTO tblCertifications (nvcName)" & " VALUES ('Unrated')"
				dbTitle.Execute(strValues)
				strSQL = "SELECT intID FROM tblCertifications WHERE nvcName = 'Unrated'"
			End If
			
			'Get the inserted ID
			recTitles.Close()
			
			recTitles.Open(strSQL, dbTitle)
			
			If recTitles.EOF Then
				intCert = 0
			Else
				intCert = CInt(recTitles.Fields("intID").Value)
			End If
		Else
			'Certification exists so we get the ID
			intCert = CInt(recTitles.Fields("intID").Value)
		End If
		
		'Double-check that we don't insert numbers that don't exist
		If txtProductionYear.Text = "" Then
			' "0000" turns into 0 via CInt, so a blank year is stored as 0 instead of failing
			' conversion.
			txtProductionYear.Text = "0000"
		End If
		If txtRuntime.Text = "" Then
			txtRuntime.Text = "0"
		End If
		If txtRating.Text = "" Then
			txtRating.Text = "0"
		End If
		
		Dim strCover As String = "" 'the cover filename
		If OpenCoverFile.FileName <> "" Then 'if there is a cover ...
			' The prefix removed is the install path plus "/Covers", where the "/" counts for the
			' separator before the file name. With "C:\App\" (7) + "/Covers" (7) = 14,
			' "C:\App\Covers\film.jpg" (22) keeps its last 8 characters, "film.jpg". This only
			' holds for files directly in that Covers folder.
			strCover = Microsoft.VisualBasic.Right(OpenCoverFile.FileName, Len(OpenCoverFile.FileName) - Len(GetInstallPath & "/Covers")) 'strip the path off the front of the filename
			' Drops the last four characters, so it assumes a dot plus a three-letter extension.
			' "film.jpg" becomes "film".
			strCover = Microsoft.VisualBasic.Left(strCover, Len(strCover) - 4) ' chop off the ".jpg" extension
		End If
		
		'Let's write everything to the database. First, the title
		strSQL = "INSERT INTO tblTitles (nvcLocalTitle, nvcOriginalTitle, ntxDescription, nvcDirector, " & "intDirector, intProductionYear, datDVDRelease, intRating, intRuntime, " & "intGenre, nvcFolder, nvcCover, intCoverWidth, intCoverHeight, nvcUrl, nvcTrailerUrl, bitOnline, intOfflineNumber, nvcTagLine, bitWatched, intCertification, nvcCertificationCause)" & " VALUES ('" & SecureSQL(Microsoft.VisualBasic.Left(txtLocalTitle.Text, 255)) & "','" & SecureSQL(Microsoft.VisualBasic.Left(txtOriginalTitle.Text, 255)) & "','" & SecureSQL(txtDescription.Text) & "','" & SecureSQL(Microsoft.VisualBasic.Left(txtDirector.Text, 255)) & "'," & intDirector & "," & CInt(txtProductionYear.Text) & ", " & strVideoDVDRelease & ", " & Val(txtRating.Text).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & Val(txtRuntime.Text).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & intGenre & ", '" & SecureSQL(Microsoft.VisualBasic.Left(strFolder, 255)) & "', '" & SecureSQL(strCover) & "', " & intCoverWidth & ", " & intCoverHeight & ", '" & SecureSQL(Microsoft.VisualBasic.Left(txtUrl.Text, 255)) & "', '" & SecureSQL(Microsoft.VisualBasic.Left(txtTrailerUrl.Text, 255)) & "', " & rbtOnline.Checked & "," & intDiscNumber & ",'" & SecureSQL(Microsoft.VisualBasic.Left(txtTagLine.Text, 255)) & "', " & chkWatched.Checked & "," & intCert & ", '" & SecureSQL(Microsoft.VisualBasic.Left(txtMPAARatingCause.Text, 255)) & "')"
		
		' Text fields are cut to 255 characters, but the description is not. Val stops at the
		' first non-numeric character and always uses "." as the decimal point: "7.5/10" gives
		' 7.5, and invariant formatting writes it back as 7.5. The Checked booleans are written as
		' True/False literals.
		dbTitle.Execute(strSQL)
		
		'Then, we get the inserted id for the title
		strSQL = "SELECT intID FROM tblTitles ORDER BY intID DESC;"
		
		recTitles.Close()
		
		' The new title is taken to be the row with the highest intID, so this depends on intID
		' growing with each insert.
		recTitles.Open(strSQL, dbTitle)
		
		'Make sure that we got one
		If Not recTitles.EOF Then
			
			Dim intTitleID As Integer = recTitles.Fields("intID").Value
			
			'We add each actor to the database
			Dim i As Integer
			' Index i must point to the same actor in lstActors, aryActorUrls, aryActorBiographys
			' and aryActorCharacters.
			For i = 0 To lstActors.Items.Count - 1
				'Some people where credited as a director and an actor so we must first make
				'sure there is not already a same name in the database so we don't get a duplicate
				strSQL = "SELECT intID FROM tblActors WHERE nvcName = '" & SecureSQL(lstActors.Items(i)) & "'"
				
				recTitles.Close()
				
				recTitles.Open(strSQL, dbTitle)
				
				' Only actors not already in tblActors are inserted and get a photo downloaded.
				If recTitles.EOF Then
					'We didn't find the actor in the DB so we add him
					strSQL = "INSERT INTO tblActors (nvcName, nvcUrl, ntxBiography)" & " VALUES ('" & SecureSQL(lstActors.Items(i)) & _
					"', '" & SecureSQL(aryActorUrls(i)) & _
					"','" & SecureSQL(aryActorBiographys(i)) & "')"
					
					dbTitle.Execute(strSQL)
					
					'Getting the actor ID
					strSQL = "SELECT intID FROM tblActors WHERE nvcName = '" & SecureSQL(lstActors.Items(i)) & "'"
					recTitles.Close()
					recTitles.Open(strSQL, dbTitle)
					If recTitles.EOF Then
						intActor = 0
					Else
						intActor = CInt(recTitles.Fields("intID").Value)
						
						'Update us on our progress ...
						
						If aryActorUrls(i) <> "" Then
							' %1 and %2 are replaced with the 1-based position and the total. The
							' first of five actors shows 1 and 5.
							lblStatus.Text = Replace(Replace(LocalizationString(10068), "%1", CStr(i + 1)), "%2", CStr(lstActors.Items.Count)) 'Adding actor " & i+1 & " of " & lstActors.Items.Count & ". Please wait...
							System.Windows.Forms.Application.DoEvents()
							
							'We try to add the image of the actor
							
							Dim wc As New Net.WebClient
							Dim PageData As String = ""
							Dim PageBytes() As Byte
							
							Try
								PageBytes = wc.DownloadData(aryActorUrls(i))
								lblStatus.Text = Replace(Replace(LocalizationString(10069), "%1", CStr(i + 1)), "%2", CStr(lstActors.Items.Count)) 'Actor data found (" & i+1 & " of " & lstActors.Items.Count & ")
								System.Windows.Forms.Application.DoEvents()
								PageData = System.Text.Encoding.Default.GetString(PageBytes)
							Catch excep As Exception
							End Try
							
							If PageData <> "" Then
								If cmbLanguage.Items.Item(cmbLanguage.SelectedIndex) = "Français" Then
									Dim strPreImage, strSQLImage As String
									Dim intImageWidth As Integer
									Dim intImageHeight As Integer
									
									strPreImage = Extract(PageData, "<td valign=" & ControlChars.Quote & "top" & ControlChars.Quote & " style=" & ControlChars.Quote & "padding:0 10 10 0" & ControlChars.Quote & " width=" & ControlChars.Quote & "120" & ControlChars.Quote & "><img src=" & ControlChars.Quote, ControlChars.Quote, False)
									
									If strPreImage <> "" Then ' If an image is found ...
										If Mid(strPreImage, Len(strPreImage) - 2, 3) = "jpg" Then ' If extension is jpg
											lblStatus.Text = Replace(Replace(LocalizationString(10070), "%1", CStr(i + 1)), "%2", CStr(lstActors.Items.Count)) 'Getting actor image (" & i+1 & " of " & lstActors.Items.Count & ")...
											System.Windows.Forms.Application.DoEvents()
											picActor.Image = System.Drawing.Image.FromStream(New IO.MemoryStream(wc.DownloadData(strPreImage)))
											picActor.Image.Save(strInstallPath & "Photos/" & "Actor" & CStr(intActor) & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
											intImageWidth = picActor.Image.Width
											intImageHeight = picActor.Image.Height
											strSQLImage = "UPDATE tblActors SET nvcImage = '" & SecureSQL(strInstallPath) & "Photos\" & "Actor" & CStr(intActor) & ".jpg', nvcImageUrl = '" & SecureSQL(strPreImage) & "', intImageWidth = " & CStr(intImageWidth) & ", intImageHeight = " & CStr(intImageHeight) & " WHERE intID = " & CStr(intActor)
											dbTitle.Execute(strSQLImage)
										ElseIf Mid(strPreImage, Len(strPreImage) - 2, 3) = "gif" Then ' If extension is gif
											lblStatus.Text = Replace(Replace(LocalizationString(10070), "%1", CStr(i + 1)), "%2", CStr(lstActors.Items.Count)) 'Getting actor image (" & i+1 & " of " & lstActors.Items.Count & ")...
											System.Windows.Forms.Application.DoEvents()
											picActor.Image = System.Drawing.Image.FromStream(New IO.MemoryStream(wc.DownloadData(strPreImage)))
											picActor.Image.Save(strInstallPath & "Photos/" & "Actor" & CStr(intActor) & ".gif", System.Drawing.Imaging.ImageFormat.Gif)
											intImageWidth = picActor.Image.Width
											intImageHeight = picActor.Image.Height
											strSQLImage = "UPDATE tblActors SET nvcImage = '" & SecureSQL(strInstallPath) & "Photos\" & "Actor" & CStr(intActor) & ".gif', nvcImageUrl = '" & SecureSQL(strPreImage) & "', intImageWidth = " & CStr(intImageWidth) & ", intImageHeight = " & CStr(intImageHeight) & " WHERE intID = " & CStr(intActor)
											dbTitle.Execute(strSQLImage)
										End If
									End If
								Else
									Dim intStartPos, intEndPos As Integer
									Dim strImage, strSQLImage As String
									Dim intImageWidth As Integer
									Dim intImageHeight As Integer
									
									If InStr(PageData, "<a name=" & ControlChars.Quote & "headshot") > 0 Then ' If a headshot is found ...
										intStartPos = InStr(InStr(PageData, "<a name=" & ControlChars.Quote & "headshot"), PageData, "src=") + 5
										intEndPos = InStr(intStartPos, PageData, ControlChars.Quote)
										strImage = Mid(PageData, intStartPos, intEndPos - intStartPos)
										If Mid(strImage, Len(strImage) - 2, 3) = "jpg" Then
											lblStatus.Text = Replace(Replace(LocalizationString(10070), "%1", CStr(i + 1)), "%2", CStr(lstActors.Items.Count)) 'Getting actor image (" & i+1 & " of " & lstActors.Items.Count & ")...
											System.Windows.Forms.Application.DoEvents()
											picActor.Image = System.Drawing.Image.FromStream(New IO.MemoryStream(wc.DownloadData(strImage)))
											picActor.Image.Save(strInstallPath & "Photos/" & "Actor" & CStr(intActor) & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
											intImageWidth = picActor.Image.Width
											intImageHeight = picActor.Image.Height
											strSQLImage = "UPDATE tblActors SET nvcImage = '" & SecureSQL(strInstallPath) & "Photos\" & "Actor" & CStr(intActor) & ".jpg', nvcImageUrl = '" & SecureSQL(strImage) & "', intImageWidth = " & CStr(intImageWidth) & ", intImageHeight = " & CStr(intImageHeight) & " WHERE intID = " & CStr(intActor)
											dbTitle.Execute(strSQLImage)
										End If
									End If
								End If
							End If
						End If
					End If
				Else
					intActor = CInt(recTitles.Fields("intID").Value)
				End If
				
				'And finally, we tie the actor to the title
				If intActor Then ' Just in case...
					strSQL = "INSERT INTO tblTitleActor (intTitle, intActor, nvcCharacter)" & " VALUES (" & CStr(intTitleID) & "," & CStr(intActor) & ",'" & SecureSQL(aryActorCharacters(i)) & "')"
					
					dbTitle.Execute(strSQL)
				End If
			Next 
		End If
		recTitles.Close()
		dbTitle.Close()
		
		SetAmountReached()

		'Reset all the screen fields
		lblStatus.Text = LocalizationString(10071) ' Added
		txtLocalTitle.Text = ""
		txtOriginalTitle.Text = ""
		txtProductionYear.Text = ""
		txtDVDRelease.Text = ""
		txtGenre.Text = ""
		txtRating.Text = ""
		txtUrl.Text = ""
		txtTrailerUrl.Text = ""
		txtRuntime.Text = ""
		txtDescription.Text = ""
		txtTagLine.Text = ""
		txtDirector.Text = ""
		cmbMPAARating.ResetText()
		txtMPAARatingCause.Text = ""
		chkWatched.Checked = False
		strDirectorUrl = ""
		strDirectorBiography = ""
		' The actor arrays are cleared along with lstActors so that the next movie starts with
		' matching indexes.
		aryActorUrls.Clear()
		aryActorCharacters.Clear()
		aryActorBiographys.Clear()
		lstActors.Items.Clear()
		If Not picCover.Image Is Nothing Then picCover.Image.Dispose()
		picCover.Image = Nothing
		' With FileName empty, the next movie stores no cover or cover size unless a new cover is
		' chosen.
		OpenCoverFile.FileName = ""

		'The searched lists are cleared.
		PopulateCmbMovies()
		lstResults.Items.Clear()
		txtSearch.Text = ""
		
	End Sub
End Class
End Namespace

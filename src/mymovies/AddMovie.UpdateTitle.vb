Imports System.IO
Imports System.Text
Imports System.Web

Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the edited form fields back to the tblTitles row chosen in cmbMovies. Genre, director
    ''' and certification names are first turned into ids: each is looked up by name and, when
    ''' missing, inserted and looked up again. Once the row is written, the movie list is refilled
    ''' and the edit is cancelled.
    ''' </summary>
    Private Sub UpdateTitle(ByVal strFolder As String, ByVal intDiscNumber As Integer)
'*** Update movie point in database

    'Disc number
        If intDiscNumber = Nothing Then intDiscNumber = 0

    'Folder
        If strFolder = Nothing Then strFolder = ""

    'Get installation path
        Dim strRoot As String
        ' strRoot is joined straight onto "mymovies.mdb" and "Photos\…" with no separator added,
        ' so every path below depends on its trailing character.
        strRoot = GetInstallPath()

    'Declare
        Dim cnMyMovies, rsMyMovies
        Dim strSQL As String
        Dim strDVDRelease
        ' All four are Integer, so every later "= Nothing" stores 0, and a lookup that still fails
        ' writes id 0 into tblTitles.
        Dim intGenre, intDirector, intCertification, intTitle As Integer

    'Create objects
        cnMyMovies = CreateObject("ADODB.Connection")
        ' One recordset serves every lookup in turn. It is closed before each reopen, because an
        ' ADO recordset cannot be opened again while it is still open.
        rsMyMovies = CreateObject("ADODB.Recordset")

    'Open database
        cnMyMovies.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & strRoot & "mymovies.mdb")

    'Get genre id
        strSQL = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(txtGenre.Text) & "'"
        rsMyMovies.Open(strSQL, cnMyMovies)
        ' EOF right after opening means no genre has this name yet. The row is inserted, and the
        ' SELECT is repeated to read the new id.
        If rsMyMovies.EOF Then
            Dim strSQL2
            strSQL2 = "INSERT INTO tblGenres (nvcName) VALUES ('" & SecureSQL(txtGenre.Text) & "')"
            cnMyMovies.Execute(strSQL2)

            strSQL = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(txtGenre.Text) & "'"
            rsMyMovies.Close()
            rsMyMovies.Open(strSQL, cnMyMovies)
            If rsMyMovies.EOF Then intGenre = Nothing Else intGenre = rsMyMovies.Fields("intID").Value
        Else
            intGenre = rsMyMovies.Fields("intID").Value
        End If

    'DVD release date
        If IsDate(txtDVDRelease.Text) Then
            ' Jet date literals are wrapped in "#". The invariant yyyy-MM-dd text keeps the stored
            ' date free of the user's culture. For example, 15 March 2004 becomes #2004-03-15#.
            strDVDRelease = "#" & CDate(txtDVDRelease.Text).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & "#"
        Else
            ' Written unquoted into the UPDATE, so a blank or unreadable date clears
            ' datDVDRelease.
            strDVDRelease = "NULL"
        End If

    'Cover size
        Dim intCoverHeight As Integer = 0
        Dim intCoverWidth As Integer = 0
        ' The size comes from picCover only when a cover file is chosen. Otherwise the title is
        ' stored as 0 x 0.
        If OpenCoverFile.FileName <> "" Then
            intCoverWidth = picCover.Image.Width
            intCoverHeight = picCover.Image.Height
        End If

    'Get director id
        strSQL = "SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(txtDirector.Text) & "'"
        rsMyMovies.Close()
        rsMyMovies.Open(strSQL, cnMyMovies)
        If rsMyMovies.EOF Then
        'Insert
            Dim strSQL2 As String
            ' Only a new director gets strDirectorUrl and strDirectorBiography. An existing
            ' director keeps its stored URL and biography, since the Else branch only reads the
            ' id.
            strSQL2 = "INSERT INTO tblDirectors (nvcName, nvcUrl, ntxBiography) VALUES ('" & SecureSQL(txtDirector.Text) & "', '" & SecureSQL(strDirectorUrl) & "', '" & SecureSQL(strDirectorBiography) & "')"
            cnMyMovies.Execute(strSQL2)

        'Update id
            strSQL = "SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(txtDirector.Text) & "'"
            rsMyMovies.Close()
            rsMyMovies.Open(strSQL, cnMyMovies)
            If rsMyMovies.EOF Then
                intDirector = Nothing
            Else
                intDirector = rsMyMovies.Fields("intID").Value

                ' A photo is fetched only for a director inserted here and only when a URL is
                ' known.
                If strDirectorUrl <> "" Then
                    'Photo
                    lblStatus.Text = LocalizationString(10072)
                    ' DoEvents lets the status label repaint before the blocking download.
                    Application.DoEvents()

                    Dim objWebpage As New System.Net.WebClient
                    Dim strSource As String = ""
                    ' Any download error is swallowed. strSource then stays empty and the photo
                    ' step is skipped.
                    Try
                    'Get director page
                        Dim bytPage() As Byte
                        bytPage = objWebpage.DownloadData(strDirectorUrl)

                    'Read page text
                        lblStatus.Text = LocalizationString(10073)
                        Application.DoEvents()
                        ' Encoding.Default decodes the page with the system's ANSI code page.
                        strSource = System.Text.Encoding.Default.GetString(bytPage)
                    Catch ex As Exception
                    End Try

                    If strSource <> "" Then
                        ' The selected language picks the page layout to parse: "Français" uses
                        ' the table-cell pattern, and any other language looks for the headshot
                        ' anchor.
                        If cmbLanguage.Items(cmbLanguage.SelectedIndex) = "Français" Then
                            Dim strPhotoUrl As String
                            strPhotoUrl = Extract(strSource, "<td valign=""top"" style=""padding:0 10 10 0"" width=""120""><img src=""", """", False)
                            ' Mid from Len-2 for 3 characters is the URL's last three characters.
                            ' For example, ".../p.jpg" gives "jpg". Only jpg and gif are saved,
                            ' and other endings are ignored.
                            If Mid(strPhotoUrl, Len(strPhotoUrl) - 2, 3) = "jpg" Then
                                lblStatus.Text = LocalizationString(10074)
                                Application.DoEvents()
                                ' The file is named by the director id. For example, id 42 becomes
                                ' Photos\Director42.jpg, which is then shown in picActor so its
                                ' size can be read.
                                objWebpage.DownloadFile(strPhotoUrl, strRoot & "Photos\Director" & intDirector & ".jpg")
                                picActor.Image = Image.FromFile(strRoot & "Photos/Director" & intDirector & ".jpg")
                                Dim intImageHeight As Integer
                                Dim intImageWidth As Integer
                                intImageWidth = picActor.Image.Width
                                intImageHeight = picActor.Image.Height

                                Dim strPhotoSQL As String
                                ' nvcImage keeps the full local path and nvcImageUrl keeps the
                                ' source address, together with the measured pixel size.
                                strPhotoSQL = "UPDATE tblDirectors SET nvcImage = '" & SecureSQL(strRoot) & "Photos\Director" & intDirector & ".jpg', nvcImageUrl = '" & SecureSQL(strPhotoUrl) & "', intImageWidth = " & intImageWidth & ", intImageHeight = " & intImageHeight & " WHERE intID = " & intDirector
                                cnMyMovies.Execute(strPhotoSQL)
                            ElseIf Mid(strPhotoUrl, Len(strPhotoUrl) - 2, 3) = "gif" Then
                                lblStatus.Text = LocalizationString(10074)
                                Application.DoEvents()
                                objWebpage.DownloadFile(strPhotoUrl, strRoot & "Photos\Director" & intDirector & ".gif")
                                picActor.Image = Image.FromFile(strRoot & "Photos/Director" & intDirector & ".gif")
                                Dim intImageHeight As Integer
                                Dim intImageWidth As Integer
                                intImageWidth = picActor.Image.Width
                                intImageHeight = picActor.Image.Height

                                Dim strPhotoSQL As String
                                strPhotoSQL = "UPDATE tblDirectors SET nvcImage = '" & SecureSQL(strRoot) & "Photos\Director" & intDirector & ".gif', nvcImageUrl = '" & SecureSQL(strPhotoUrl) & "', intImageWidth = " & intImageWidth & ", intImageHeight = " & intImageHeight & " WHERE intID = " & intDirector
                                cnMyMovies.Execute(strPhotoSQL)
                            End If
                        ElseIf InStr(strSource, "<a name=""headshot") > 0 Then
                            Dim intPosPhotoStart, intPosPhotoEnd As Integer
                            Dim strPhotoUrl As String
                            ' The offset 5 passes the four characters of "src=" and the opening
                            ' quote. The URL ends at the next double quote.
                            intPosPhotoStart = InStr(InStr(strSource, "<a name=""headshot"), strSource, "src=") + 5
                            intPosPhotoEnd = InStr(intPosPhotoStart, strSource, """")
                            strPhotoUrl = Mid(strSource, intPosPhotoStart, intPosPhotoEnd - intPosPhotoStart)

                            ' The headshot path saves only jpg photos.
                            If Mid(strPhotoUrl, Len(strPhotoUrl) - 2, 3) = "jpg" Then
                                lblStatus.Text = LocalizationString(10074)
                                Application.DoEvents()
                                objWebpage.DownloadFile(strPhotoUrl, strRoot & "Photos\Director" & intDirector & ".jpg")
                                picActor.Image = Image.FromFile(strRoot & "Photos/Director" & intDirector & ".jpg")
                                Dim intImageHeight As Integer
                                Dim intImageWidth As Integer
                                intImageWidth = picActor.Image.Width
                                intImageHeight = picActor.Image.Height

                                Dim strPhotoSQL As String
                                strPhotoSQL = "UPDATE tblDirectors SET nvcImage = '" & SecureSQL(strRoot) & "Photos\Director" & intDirector & ".jpg', nvcImageUrl = '" & SecureSQL(strPhotoUrl) & "', intImageWidth = " & intImageWidth & ", intImageHeight = " & intImageHeight & " WHERE intID = " & intDirector
                                cnMyMovies.Execute(strPhotoSQL)
                            End If
                        End If
                    End If
                End If
            End If
        Else
        'Update id
            intDirector = rsMyMovies.Fields("intID").Value
        End If

    'Get certification id
        strSQL = "SELECT intID FROM tblCertifications WHERE nvcName = '" & SecureSQL(cmbMPAARating.Items(cmbMPAARating.SelectedIndex)) & "'"
        rsMyMovies.Close()
        rsMyMovies.Open(strSQL, cnMyMovies)
        If rsMyMovies.EOF Then
        'Insert
            Dim strSQL2
            strSQL2 = "INSERT INTO tblCertifications (nvcName) VALUES ('" & SecureSQL(cmbMPAARating.Items(cmbMPAARating.SelectedIndex)) & "')"
            cnMyMovies.Execute(strSQL2)

        'Update id
            strSQL = "SELECT intID FROM tblCertifications WHERE nvcName = '" & SecureSQL(cmbMPAARating.Items(cmbMPAARating.SelectedIndex)) & "'"
            rsMyMovies.Close()
            rsMyMovies.Open(strSQL, cnMyMovies)
            If rsMyMovies.EOF Then intCertification = Nothing Else intCertification = rsMyMovies.Fields("intID").Value
        Else
        'Update id
            intCertification = rsMyMovies.Fields("intID").Value
        End If

    'Get title id
        intTitle = aryEditMovieIds(cmbMovies.SelectedIndex)

    'Get default values if not inserted
        If txtProductionYear.Text = "" Then txtProductionYear.Text = "0000"
        If txtRuntime.Text = "" Then txtRuntime.Text = "0"
        If txtRating.Text = "" Then txtRating.Text = "0"

    'Cover
        Dim strCover As String = ""
        If OpenCoverFile.FileName <> "" Then
            ' Characters are dropped from the front for the install path plus "/Covers", and then
            ' four from the end. For example, with install path "C:\App\" (7 + 7 = 14),
            ' "C:\App\Covers\abc.jpg" (21) gives "abc.jpg", and then "abc".
            strCover = Strings.Right(OpenCoverFile.FileName, Len(OpenCoverFile.FileName) - Len(GetInstallPath() & "/Covers"))
            strCover = Strings.Left(strCover, Len(strCover) - 4)
        End If

    'Update movie information in tblTitles
        strSQL = "UPDATE tblTitles SET nvcLocalTitle = '" & SecureSQL(Strings.Left(txtLocalTitle.Text, 255)) & "', nvcOriginalTitle = '" & SecureSQL(Strings.Left(txtOriginalTitle.Text, 255)) & "', ntxDescription = '" & SecureSQL(txtDescription.Text) & "', nvcDirector = '" & SecureSQL(Strings.Left(txtDirector.Text, 255)) & "', intDirector = " & intDirector & ", intProductionYear = " & CInt(txtProductionYear.Text) & ", datDVDRelease = " & strDVDRelease & ", intRating = " & CInt(txtRating.Text) & ", intRuntime = " & CInt(txtRuntime.Text) & ", intGenre = " & intGenre & ", nvcFolder = '" & SecureSQL(Strings.Left(strFolder, 255)) & "', nvcCover = '" & SecureSQL(strCover) & "', intCoverWidth = " & intCoverWidth & ", intCoverHeight = " & intCoverHeight & ", nvcUrl = '" & SecureSQL(Strings.Left(txtUrl.Text, 255)) & "', nvcTrailerUrl = '" & SecureSQL(Strings.Left(txtTrailerUrl.Text, 255)) & "', bitOnline = " & rbtOnline.Checked & ", intOfflineNumber = " & intDiscNumber & ", nvcTagLine = '" & SecureSQL(Strings.Left(txtTagLine.Text, 255)) & "', bitWatched = " & chkWatched.Checked & ", intCertification = " & intCertification & ", nvcCertificationCause = '" & SecureSQL(Strings.Left(txtMPAARatingCause.Text, 255)) & "' WHERE intId = " & intTitle & ";"
        cnMyMovies.Execute(strSQL)

    'Close database connection
        cnMyMovies.Close()

    'Update status
        lblStatus.Text = LocalizationString(10075)

    'Refresh
        Call PopulateCmbMovies()
        ' The selection is cleared before the cancel handler runs. That handler is called
        ' directly, with Nothing for both sender and event arguments.
        cmbMovies.SelectedIndex = -1
        Call btnCancelEdit_Click(Nothing, Nothing)
    End Sub

End Class
End Namespace

' Upgrades the movie database file in place, one schema version at a time, and fills the new
' columns from downloaded pages and local image files. UpgradeDatabase reads the stored version
' once from tblDatabase and treats a missing table as version 0. It then runs every step whose
' "<=" guard that value meets, in ascending order, so an old database passes through each later
' step. Each step adds tables or columns with errors ignored, may walk the rows to fill them, and
' ends by writing its own version number. Row passes read through one connection and write through
' a second one to the same file.
Imports System.IO
Imports System
Imports System.Net
Imports System.Web
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.Serialization.Formatters.Binary


Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Statements outside the Try blocks are not guarded. An exception there leaves the method
    ''' before its step writes the new version, so a later call starts again from the stored one.
    ''' </summary>
    Private Sub UpgradeDatabase()
        ' The file name is appended directly to GetInstallPath(), so that path must end with a
        ' separator. The same string is rebuilt for every second connection below.
        Dim objConn As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        objConn.Open()

        ' Stays 0 when tblDatabase is missing, because the SELECT then throws into the empty
        ' Catch. It also stays 0 when the table has no row.
        Dim intVersion As Integer = 0
        Try
            Dim objCmd = objConn.CreateCommand()
            objCmd.CommandText = "SELECT intVersion FROM tblDatabase"
            Dim objReader As OleDb.OleDbDataReader = objCmd.ExecuteReader
            If objReader.Read Then
                ' GetValue returns an Object that is converted to Integer implicitly. Only the
                ' first row is read.
                intVersion = objReader.GetValue(0)
            End If
            objReader.Close()
        Catch ex As Exception

        End Try

        ' Version 0 step. Each statement sits in its own Try, so a column or table that already
        ' exists fails only that statement and the rest still run. intVersion itself is not
        ' changed here, so every later step runs as well.
        If intVersion = 0 Then
            Try
                Dim objCmd = objConn.CreateCommand()
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcTagLine TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                Dim objCmd = objConn.CreateCommand()
                objCmd.CommandText = "CREATE TABLE tblCertifications (intID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY, nvcName TEXT(255))"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                Dim objCmd = objConn.CreateCommand()
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN intCertification NUMBER"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                Dim objCmd = objConn.CreateCommand()
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcCertificationCause TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                Dim objCmd = objConn.CreateCommand()
                ' Creates the version table that the read at the top looks for. When the table
                ' already exists, the error is swallowed and the INSERT below still runs.
                objCmd.CommandText = "CREATE TABLE tblDatabase (intVersion NUMBER)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                Dim objCmd = objConn.CreateCommand()
                ' Later steps change this value with UPDATE statements that have no WHERE clause,
                ' so they set it in every row of tblDatabase.
                objCmd.CommandText = "INSERT INTO tblDatabase (intVersion) VALUES (1)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End If

        ' Step to version 3, run for stored versions 0, 1 and 2, since version 1 has no step of
        ' its own. It adds nvcTrailerUrl and, for each title with a stored page address, finds a
        ' trailer address through two downloads. The message boxes before and after the pass block
        ' until the user confirms.
        If intVersion <= 2 Then
            MsgBox(LocalizationString(10081), MsgBoxStyle.OKOnly)
            Focus()

            ' A second connection to the same file takes the UPDATEs while objConn is held by the
            ' open reader below. A connection with an open data reader cannot run another command
            ' until that reader is closed.
            Dim objConn2 As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
            objConn2.Open()

            Try
                ' This ALTER uses objConn, which is still free here because the reader is opened
                ' only afterwards.
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcTrailerUrl TEXT(255)"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Dim objCmd = objConn.CreateCommand()
            ' Rows with a NULL nvcUrl fail this comparison just as empty ones do, so GetString(1)
            ' below always meets a string.
            objCmd.CommandText = "SELECT intId, nvcUrl FROM tblTitles WHERE tblTitles.nvcUrl <> ''"
            Dim objReader As OleDb.OleDbDataReader = objCmd.ExecuteReader

            While objReader.Read
                ' A failure for one title ends only that title's pass through this Try, and the
                ' loop moves on to the next row.
                Try
                    Dim strUrl As String = objReader.GetString(1)
                    ' An address with a query string is rebuilt from the number after its first
                    ' "?". For example, the text "1234567" after "?" converts to 1234567 and is
                    ' appended after the "tt" prefix. Text that is not a number throws, and the
                    ' row is skipped.
                    If InStr(strUrl, "?") > 0 Then
                        Dim intId As Integer = Mid(strUrl, InStr(strUrl, "?") + 1)
                        strUrl = "http://www.imdb.com/title/tt" & intId
                    End If

                    Dim strTrailerUrl As String = ""
                    Dim objWebClient As New WebClient
                    Dim strHtml As String = ""
                    Try
                        Dim objData() As Byte

                        ' The trailers page is the title address plus "/trailers". A failed
                        ' download leaves strHtml empty, so the row gets no trailer address. The
                        ' status label changes only after a successful download.
                        objData = objWebClient.DownloadData(strUrl & "/trailers")
                        lblStatus.Text = LocalizationString(10063)
                        Application.DoEvents()

                        strHtml = System.Text.Encoding.Default.GetString(objData)
                    Catch ex As Exception

                    End Try

                    If strHtml <> "" Then
                        If InStr(strHtml, "http://videodetective.com/home.asp?PublishedID=") > 0 Then
                            Dim intPos As Integer
                            Dim intEndPos As Integer

                            ' The link runs from the marker to the next double quote. Inside it,
                            ' the id is the text between the first "=" (the one after PublishedID)
                            ' and the first "&", or the end of the link when there is no "&". A
                            ' link ending in "=12345&a=b" gives 12345. That text must convert to
                            ' an Integer, or the row is skipped.
                            intPos = InStr(strHtml, "http://videodetective.com/home.asp?PublishedID=")
                            intEndPos = InStr(intPos, strHtml, ControlChars.Quote)

                            Dim strUrl1 As String = Mid(strHtml, intPos, intEndPos - intPos)
                            intPos = InStr(strUrl1, "=") + 1
                            If InStr(strUrl1, "&") <> 0 Then
                                intEndPos = InStr(strUrl1, "&")
                            Else
                                intEndPos = Len(strUrl1) + 1
                            End If
                            Dim intVideoDetectiveId As Integer = Mid(strUrl1, intPos, intEndPos - intPos)

                            ' Only the numeric id is carried into the second page address, which
                            ' is downloaded with the same WebClient.
                            Dim strDirectUrl As String = "http://www.videodetective.net/videoad/adredir.asp?publishedid=" & intVideoDetectiveId

                            Dim strHtml2 As String = ""
                            Try
                                Dim objData2() As Byte

                                objData2 = objWebClient.DownloadData(strDirectUrl)

                                strHtml2 = System.Text.Encoding.Default.GetString(objData2)
                            Catch ex As Exception

                            End Try

                            If strHtml2 <> "" Then
                                If InStr(strHtml2, "<REF HREF=" & ControlChars.Quote & "http://") > 0 Then
                                    intPos = InStr(strHtml2, "<REF HREF=" & ControlChars.Quote & "http://") + 11
                                    intEndPos = InStr(intPos, strHtml2, ControlChars.Quote)

                                    strTrailerUrl = Mid(strHtml2, intPos, intEndPos - intPos)
                                End If
                            End If
                        End If
                    End If

                    ' Only a found address is written, so titles without one keep whatever
                    ' nvcTrailerUrl already holds. The update goes through objConn2 because
                    ' objConn still serves the reader.
                    If strTrailerUrl <> "" Then
                        Dim objCmd2 = objConn2.CreateCommand()
                        objCmd2.CommandText = "UPDATE tblTitles SET nvcTrailerUrl = '" & SecureSQL(strTrailerUrl) & "' WHERE intId = " & objReader.GetInt32(0)
                        objCmd2.ExecuteNonQuery()
                    End If
                Catch ex As Exception

                End Try
            End While

            ' The reader is closed before objConn runs the version UPDATE, which it could not do
            ' while the reader was open.
            objReader.Close()

            objConn2.Close()


            objCmd = objConn.CreateCommand()
            ' The step is recorded only after the row pass has finished.
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 3"
            objCmd.ExecuteNonQuery()

            MsgBox(LocalizationString(10082), MsgBoxStyle.OKOnly)
            Focus()
        End If


        ' Step to version 4. For every title, the certification and its cause are read from the
        ' title page and stored as a reference into tblCertifications. Titles without an address,
        ' or whose page cannot be read, are set to "Unrated" with an empty cause.
        If intVersion <= 3 Then
            MsgBox(LocalizationString(10083), MsgBoxStyle.OKOnly)
            Focus()

            Dim objCmd = objConn.CreateCommand()
            objCmd.CommandText = "SELECT intId, nvcLocalTitle, nvcUrl, intCertification FROM tblTitles"
            Dim objReader As OleDb.OleDbDataReader = objCmd.ExecuteReader

            ' As in the previous step, the writes use a second connection because objConn holds
            ' the open reader.
            Dim objConn2 As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
            objConn2.Open()

            While objReader.Read
                Dim intTitleId As Integer = objReader.GetInt32(0)
                Dim strUrl As String = ""
                Dim strLocalTitle As String = objReader.GetString(1)
                Dim intCurrentCertification As Integer = 0
                If Not objReader.IsDBNull(3) Then
                    intCurrentCertification = objReader.GetValue(3)
                Else
                    intCurrentCertification = 0
                End If
                If Not objReader.IsDBNull(2) Then
                    strUrl = objReader.GetString(2)
                Else
                    strUrl = ""
                End If

                ' These defaults are written unchanged when there is no address, the download
                ' fails, or no rating is found.
                Dim strCertification As String = "Unrated"
                Dim strCertificationCause As String = ""

                If strUrl <> "" Then
                    ' "%1" in the localized text is replaced by the title. DoEvents lets the label
                    ' repaint while the loop runs on the UI thread.
                    lblStatus.Text = Replace(LocalizationString(10084), "%1", strLocalTitle)
                    Application.DoEvents()

                    Dim objWebClient As New WebClient
                    Dim strHtml As String = ""
                    Try
                        Dim objData() As Byte

                        objData = objWebClient.DownloadData(strUrl)
                        lblStatus.Text = Replace(LocalizationString(10085), "%1", strLocalTitle)
                        Application.DoEvents()

                        strHtml = System.Text.Encoding.Default.GetString(objData)
                    Catch ex As Exception

                    End Try

                    If strHtml <> "" Then

                        If InStr(strHtml, "/mpaa") > 0 Then
                            ' The cause is read only when "Rated " appears after the first
                            ' "/mpaa". The "</b>" search below starts from that same "/mpaa"
                            ' position.
                            If InStr(InStr(strHtml, "/mpaa"), strHtml, "Rated ") > 0 Then
                                Dim intPos As Integer
                                Dim intEndPos As Integer

                                ' The offset 5 passes the four characters of "</b>" plus one more
                                ' character. The certification cause is the text from there up to
                                ' the next "<br>"; without one the cause stays empty.
                                intPos = InStr(InStr(strHtml, "/mpaa"), strHtml, "</b>") + 5
                                intEndPos = InStr(intPos, strHtml, "<br>")
                                If intEndPos > 0 Then strCertificationCause = Mid(strHtml, intPos, intEndPos - intPos)

                                If strCertificationCause <> "" Then
                                    ' The offset 6 passes "Rated" and the space after it. The
                                    ' rating is the next word, or the rest of the cause when no
                                    ' space follows. For example, "Rated PG-13 for violence" gives
                                    ' "PG-13".
                                    intPos = InStr(strCertificationCause, "Rated") + 6
                                    intEndPos = InStr(intPos, strCertificationCause, " ")
                                    If intEndPos = 0 Then intEndPos = Len(strCertificationCause) + 1
                                    strCertification = Mid(strCertificationCause, intPos, intEndPos - intPos)
                                End If
                            End If
                        End If

                        ' When the first parse did not give one of the five accepted ratings, the
                        ' certificate list link is tried instead.
                        If strCertification <> "G" And strCertification <> "PG" And strCertification <> "PG-13" And strCertification <> "R" And strCertification <> "NC-17" Then
                            If InStr(strHtml, "List?certificates=USA") > 0 Then
                                Dim intPos As Integer
                                Dim intEndPos As Integer

                                ' The offset 22 passes the 21 characters of
                                ' "List?certificates=USA" and the one separator after them. The
                                ' rating runs up to the next "&"; for example, the marker followed
                                ' by ":R&" gives "R".
                                intPos = InStr(strHtml, "List?certificates=USA") + 22
                                intEndPos = InStr(intPos, strHtml, "&")
                                strCertification = Mid(strHtml, intPos, intEndPos - intPos)
                            End If
                        End If

                        ' Any other value becomes "Unrated", so strCertification is one of six
                        ' fixed names when it reaches the queries below.
                        If strCertification <> "G" And strCertification <> "PG" And strCertification <> "PG-13" And strCertification <> "R" And strCertification <> "NC-17" Then
                            strCertification = "Unrated"
                        End If
                    End If

                    ' Clears the label after each title that had an address.
                    lblStatus.Text = ""
                    Application.DoEvents()
                End If


                ' Looks up the certification id by name. When no row exists, the name is inserted
                ' and read back; if the read-back finds nothing, the id is 0. The name goes into
                ' the SQL as it stands, and it is always one of the six fixed names set above.
                Dim objCmd2 = objConn2.CreateCommand()
                objCmd2.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = '" & strCertification & "'"
                Dim objReader2 As OleDb.OleDbDataReader = objCmd2.ExecuteReader
                Dim intCertificationId As Integer
                If Not objReader2.Read Then
                    ' The reader must be closed before the same command runs the INSERT on
                    ' objConn2.
                    objReader2.Close()

                    objCmd2.CommandText = "INSERT INTO tblCertifications (nvcName) VALUES ('" & strCertification & "')"
                    objCmd2.ExecuteNonQuery()

                    objCmd2.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = '" & strCertification & "'"
                    objReader2 = objCmd2.ExecuteReader
                    If objReader2.Read Then
                        intCertificationId = objReader2.GetInt32(0)
                    Else
                        intCertificationId = 0
                    End If
                Else
                    intCertificationId = objReader2.GetInt32(0)
                End If
                objReader2.Close()

                ' Every title row is updated here, including those without an address, so any
                ' earlier certification and cause are replaced.
                objCmd2.CommandText = "UPDATE tblTitles SET intCertification = " & intCertificationId & ", nvcCertificationCause = '" & SecureSQL(strCertificationCause) & "' WHERE intId = " & intTitleId
                objCmd2.ExecuteNonQuery()
            End While
            objReader.Close()

            objCmd = objConn.CreateCommand()
            ' Runs on objConn only after its reader was closed on the previous line.
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 4"
            objCmd.ExecuteNonQuery()

            objConn2.Close()

            MsgBox(LocalizationString(10086), MsgBoxStyle.OKOnly)
            Focus()
        End If


        ' Step to version 5. It adds nvcCharacter and fills it for cast links that already exist
        ' in tblTitleActor, by scanning the cast list on each title page. It also adds the loan
        ' table and column.
        If intVersion <= 4 Then
            MsgBox(LocalizationString(10145), MsgBoxStyle.OKOnly)
            Focus()

            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "ALTER TABLE tblTitleActor ADD COLUMN nvcCharacter TEXT(255)"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Dim objCmd = objConn.CreateCommand()
            ' The ordering decides only the order of processing and of the status messages.
            objCmd.CommandText = "SELECT intId, nvcLocalTitle, nvcUrl FROM tblTitles ORDER BY nvcLocalTitle"
            Dim objReader As OleDb.OleDbDataReader = objCmd.ExecuteReader

            Dim objConn2 As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
            objConn2.Open()

            While objReader.Read
                Dim intTitleId As Integer = objReader.GetInt32(0)
                Dim strLocalTitle As String = objReader.GetString(1)
                Dim strUrl As String = ""
                If Not objReader.IsDBNull(2) Then
                    strUrl = objReader.GetString(2)
                Else
                    strUrl = ""
                End If

                If strUrl <> "" Then
                    lblStatus.Text = Replace(LocalizationString(10146), "%1", strLocalTitle)
                    Application.DoEvents()

                    Dim objWebClient As New WebClient
                    Dim strHtml As String = ""
                    Try
                        Dim objData() As Byte

                        objData = objWebClient.DownloadData(strUrl)

                        strHtml = System.Text.Encoding.Default.GetString(objData)
                    Catch ex As Exception
                        ' A failed download is retried once, at once, with the same WebClient. If
                        ' the retry also fails, strHtml stays empty and the title is skipped.
                        Try
                            Dim objData() As Byte

                            objData = objWebClient.DownloadData(strUrl)

                            strHtml = System.Text.Encoding.Default.GetString(objData)
                        Catch ex2 As Exception
                        End Try
                    End Try

                    If strHtml <> "" Then
                        Dim intActorsFound As Integer = 0
                        Dim bolStop As Boolean = False
                        Dim intPos As Integer
                        Dim intEndPos As Integer

                        'Search for Start of Section
                        If InStr(LCase(strHtml), "cast overview") > 0 Then
                            ' The first heading found, in this order of preference, sets where the
                            ' cast scan starts. LCase makes the match ignore case, while later
                            ' positions are used in the original text.
                            intPos = InStr(LCase(strHtml), "cast overview")
                        ElseIf InStr(LCase(strHtml), "credited cast") > 0 Then
                            intPos = InStr(LCase(strHtml), "credited cast")
                        ElseIf InStr(LCase(strHtml), "cast:") > 0 Then
                            intPos = InStr(LCase(strHtml), "cast:")
                        Else

                        End If

                        ' A page without any of these headings, or with no further link, has no
                        ' cast to read: intPos is then 0 and the scan ends.
                        While intPos > 0
                            ' Each pass reads the next anchor after intPos. The actor name is the
                            ' anchor text between the ">" that closes the opening tag and the next
                            ' "<". For example, <a href="/x/">Some Actor</a> gives "Some Actor"
                            ' before StripeString is applied.
                            Dim intStartPos As Integer = InStr(intPos, strHtml, "<a href=")
                            If intStartPos > 0 Then intStartPos = InStr(intStartPos + 1, strHtml, ">") + 1
                            If intStartPos > 0 Then
                                intEndPos = InStr(intStartPos, strHtml, "<")
                            Else
                                intEndPos = 0
                            End If
                            If intStartPos > 0 Then
                                Dim strActorName As String = Mid(strHtml, intStartPos, intEndPos - intStartPos)
                                strActorName = StripeString(strActorName)
                                ' The offset 9 passes the 8 characters of "<a href=" and the
                                ' opening quote of the address. The character search below starts
                                ' there, after this actor's anchor.
                                intStartPos = InStr(intPos, strHtml, "<a href=") + 9
                                If intStartPos > 0 Then
                                    intEndPos = InStr(intStartPos, strHtml, ">") - 2
                                Else
                                    intEndPos = 0
                                End If
                                If intStartPos > 0 Then
                                    ' An anchor that reads "(more)" ends the scan.
                                    If strActorName <> "(more)" Then
                                        'Character Found"
                                        intStartPos = InStr(intStartPos, strHtml, "....")
                                        If intStartPos > 0 Then
                                            ' After the "...." separator, the character name is
                                            ' the content of the next <td valign="top"> cell. The
                                            ' offset 17 is that tag's length, so the text starts
                                            ' right after the tag and runs to the next "</td>". A
                                            ' missing separator or cell stops the scan.
                                            intStartPos = InStr(intStartPos, strHtml, "<td valign=" & ControlChars.Quote & "top" & ControlChars.Quote & ">")
                                            If intStartPos > 0 Then intStartPos = intStartPos + 17
                                        End If
                                        If intStartPos > 0 Then
                                            intEndPos = InStr(intStartPos, strHtml, "</td>")
                                        Else
                                            intEndPos = 0
                                        End If
                                        If intStartPos > 0 Then
                                            ' The cell text is stored as found, without decoding
                                            ' or trimming.
                                            Dim strCharacter As String = Mid(strHtml, intStartPos, intEndPos - intStartPos)

                                            Dim objCmd2 = objConn2.CreateCommand()
                                            ' The link row is matched by title id and exact actor
                                            ' name, so only actors already linked to this title
                                            ' are updated. Names with no match are skipped and not
                                            ' counted.
                                            objCmd2.CommandText = "SELECT tblTitleActor.intID FROM tblTitleActor, tblTitles, tblActors WHERE tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblTitles.intId = " & intTitleId & " AND tblActors.nvcName = '" & SecureSQL(strActorName) & "'"
                                            Dim objReader2 As OleDb.OleDbDataReader = objCmd2.ExecuteReader
                                            If objReader2.Read Then
                                                Dim intTitleActorId As Integer = objReader2.GetInt32(0)
                                                objReader2.Close()

                                                objCmd2.CommandText = "UPDATE tblTitleActor SET nvcCharacter = '" & SecureSQL(strCharacter) & "' WHERE intId = " & intTitleActorId
                                                objCmd2.ExecuteNonQuery()

                                                ' Only updated links count toward the limit of 100
                                                ' checked below.
                                                intActorsFound = intActorsFound + 1
                                            Else
                                                objReader2.Close()
                                            End If
                                        Else
                                            bolStop = True
                                        End If
                                    Else
                                        bolStop = True
                                    End If
                                End If
                            End If
                            ' The next pass starts at the end of this character cell. When a
                            ' search failed, intEndPos is 0, which ends the loop.
                            intPos = intEndPos

                            If bolStop = True Or intActorsFound >= 100 Then
                                Exit While
                            End If
                        End While
                    End If
                End If
            End While
            objReader.Close()


            ' The loan table and column are created here and again in the step to version 8. Where
            ' they already exist, the error is ignored.
            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "CREATE TABLE tblLoaners (intID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY, nvcName TEXT(255))"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "ALTER TABLE tblTitles ADD COLUMN intLenter NUMBER"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try


            ' Set after all titles have been scanned and the reader on objConn is closed.
            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 5"
            objCmd.ExecuteNonQuery()


            objConn2.Close()

            MsgBox(LocalizationString(10147), MsgBoxStyle.OKOnly)
            Focus()
        End If


        ' Step to version 6. It adds biography memo columns and fills them from each person's
        ' "/bio" page, first for directors and then for actors, each pass with its own second
        ' connection.
        If intVersion <= 5 Then
            MsgBox(LocalizationString(10148), MsgBoxStyle.OKOnly)
            Focus()

            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "ALTER TABLE tblDirectors ADD COLUMN ntxBiography MEMO"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "ALTER TABLE tblActors ADD COLUMN ntxBiography MEMO"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try


            Dim objCmd = objConn.CreateCommand()
            objCmd.CommandText = "SELECT intId, nvcName, nvcUrl FROM tblDirectors ORDER BY nvcName"
            Dim objReader As OleDb.OleDbDataReader = objCmd.ExecuteReader

            Dim objConn2 As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
            objConn2.Open()

            While objReader.Read
                Dim intDirectorId As Integer = objReader.GetInt32(0)
                Dim strName As String = objReader.GetString(1)
                Dim strUrl As String = ""
                If Not objReader.IsDBNull(2) Then
                    strUrl = objReader.GetString(2)
                Else
                    strUrl = ""
                End If

                If strUrl <> "" Then
                    lblStatus.Text = Replace(LocalizationString(10141), "%1", strName)
                    Application.DoEvents()

                    Dim objWebClient As New WebClient
                    Dim strHtml As String = ""
                    Try
                        Dim objData() As Byte

                        objData = objWebClient.DownloadData(strUrl & "/bio")

                        strHtml = System.Text.Encoding.Default.GetString(objData)
                    Catch ex As Exception
                        Try
                            lblStatus.Text = Replace(LocalizationString(10142), "%1", strName)
                            Application.DoEvents()
                            ' The retry comes after a one-second pause and a status message naming
                            ' the person. A second failure leaves strHtml empty, and the person's
                            ' row is not written.
                            System.Threading.Thread.Sleep(1000)

                            Dim objData() As Byte

                            objData = objWebClient.DownloadData(strUrl & "/bio")

                            strHtml = System.Text.Encoding.Default.GetString(objData)
                        Catch ex2 As Exception
                        End Try
                    End Try

                    If strHtml <> "" Then
                        Dim intBioPos As Integer = 0
                        Dim intBioEndPos As Integer = 0
                        Dim strBio As String = ""

                        If InStr(strHtml, "Mini biography") <> 0 Then
                            If InStr(InStr(strHtml, "Mini biography"), strHtml, "<p class=" & ControlChars.Quote & "biopar" & ControlChars.Quote & ">") <> 0 Then
                                ' The offset 18 passes the 17 characters of <p class="biopar">
                                ' plus one more character, and the text runs to the next "<hr"
                                ' after that. The search for the paragraph tag starts at the "Mini
                                ' biography" heading.
                                intBioPos = InStr(InStr(strHtml, "Mini biography"), strHtml, "<p class=" & ControlChars.Quote & "biopar" & ControlChars.Quote & ">") + 18
                                If intBioPos > 0 Then
                                    intBioEndPos = InStr(intBioPos, strHtml, "<hr")
                                Else
                                    intBioEndPos = 0
                                End If
                                If intBioPos > 0 Then
                                    strBio = Mid(strHtml, intBioPos, intBioEndPos - intBioPos)
                                    ' Further paragraph openings are removed and closings become
                                    ' line breaks, so several paragraphs end up as separate lines.
                                    ' HtmlDecode then turns entities into characters, and Trim
                                    ' drops whitespace at both ends.
                                    strBio = Replace(strBio, "<p class=" & ControlChars.Quote & "biopar" & ControlChars.Quote & ">", "")
                                    strBio = Replace(strBio, "</p>", vbNewLine)
                                    strBio = HttpUtility.HtmlDecode(strBio)
                                    strBio = Trim(strBio)
                                End If
                            End If
                        End If

                        ' Written for every person whose page was downloaded. A page without the
                        ' biography section therefore sets the biography to an empty string.
                        Dim objCmd2 = objConn2.CreateCommand()
                        objCmd2.CommandText = "UPDATE tblDirectors SET ntxBiography = '" & SecureSQL(strBio) & "' WHERE intId = " & intDirectorId
                        objCmd2.ExecuteNonQuery()
                    End If
                End If
            End While
            ' Both are closed before the actor pass. objReader is reused for the actors, and
            ' objConn2 is given a new connection object.
            objReader.Close()
            objConn2.Close()

            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "SELECT intId, nvcName, nvcUrl FROM tblActors ORDER BY nvcName"
            objReader = objCmd.ExecuteReader

            objConn2 = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
            objConn2.Open()

            ' The actor pass repeats the director pass against tblActors, with its own status
            ' texts.
            While objReader.Read
                Dim intActorId As Integer = objReader.GetInt32(0)
                Dim strName As String = objReader.GetString(1)
                Dim strUrl As String = ""
                If Not objReader.IsDBNull(2) Then
                    strUrl = objReader.GetString(2)
                Else
                    strUrl = ""
                End If

                If strUrl <> "" Then
                    lblStatus.Text = Replace(LocalizationString(10143), "%1", strName)
                    Application.DoEvents()

                    Dim objWebClient As New WebClient
                    Dim strHtml As String = ""
                    Try
                        Dim objData() As Byte

                        objData = objWebClient.DownloadData(strUrl & "/bio")

                        strHtml = System.Text.Encoding.Default.GetString(objData)
                    Catch ex As Exception
                        Try
                            lblStatus.Text = Replace(LocalizationString(10144), "%1", strName)
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(1000)

                            Dim objData() As Byte

                            objData = objWebClient.DownloadData(strUrl & "/bio")

                            strHtml = System.Text.Encoding.Default.GetString(objData)
                        Catch ex2 As Exception
                        End Try
                    End Try

                    If strHtml <> "" Then
                        Dim intBioPos As Integer = 0
                        Dim intBioEndPos As Integer = 0
                        Dim strBio As String = ""

                        If InStr(strHtml, "Mini biography") <> 0 Then
                            If InStr(InStr(strHtml, "Mini biography"), strHtml, "<p class=" & ControlChars.Quote & "biopar" & ControlChars.Quote & ">") <> 0 Then
                                intBioPos = InStr(InStr(strHtml, "Mini biography"), strHtml, "<p class=" & ControlChars.Quote & "biopar" & ControlChars.Quote & ">") + 18
                                If intBioPos > 0 Then
                                    intBioEndPos = InStr(intBioPos, strHtml, "<hr")
                                Else
                                    intBioEndPos = 0
                                End If
                                If intBioPos > 0 Then
                                    strBio = Mid(strHtml, intBioPos, intBioEndPos - intBioPos)
                                    strBio = Replace(strBio, "<p class=" & ControlChars.Quote & "biopar" & ControlChars.Quote & ">", "")
                                    strBio = Replace(strBio, "</p>", vbNewLine)
                                    strBio = HttpUtility.HtmlDecode(strBio)
                                    strBio = Trim(strBio)
                                End If
                            End If
                        End If

                        Dim objCmd2 = objConn2.CreateCommand()
                        objCmd2.CommandText = "UPDATE tblActors SET ntxBiography = '" & SecureSQL(strBio) & "' WHERE intId = " & intActorId
                        objCmd2.ExecuteNonQuery()
                    End If
                End If
            End While
            objReader.Close()
            objConn2.Close()

            objCmd = objConn.CreateCommand()
            ' Recorded after both passes, and the label is then cleared.
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 6"
            objCmd.ExecuteNonQuery()

            lblStatus.Text = ""
            MsgBox(LocalizationString(10149), MsgBoxStyle.OKOnly)
            Focus()
        End If


        ' Step to version 7. Every cover that exists as a file is re-encoded into four JPEG files
        ' named from a new GUID inside NewCovers, and the GUID replaces the stored path. NewCovers
        ' then replaces the Covers folder. The message must be confirmed before any file is
        ' checked, since stored cover paths may point to network drives.
        If intVersion <= 6 Then
            MsgBox("Updating cover images. Before clicking OK to this box, please ensure that all network drives where covers could be located are mounted and accessible.", MsgBoxStyle.OKOnly)

            If Directory.Exists(GetInstallPath() & "NewCovers") = False Then
                Directory.CreateDirectory(GetInstallPath() & "NewCovers")
            End If

            ' picCover shows each cover while it is processed, and its Image is the source for the
            ' scaled copies.
            picCover.Image = Nothing
            Dim objCmd = objConn.CreateCommand()
            ' Titles are processed in id order. Every title whose nvcCover names an existing file
            ' gets a new GUID.
            objCmd.CommandText = "SELECT intId, nvcLocalTitle, nvcCover, intCoverWidth, intCoverHeight FROM tblTitles ORDER BY intId"
            Dim objReader As OleDb.OleDbDataReader = objCmd.ExecuteReader

            Dim objConn2 As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
            objConn2.Open()

            While objReader.Read
                Dim strNewCover As String = ""
                Dim strNewThumb As String = ""
                Dim strNewOnline As String = ""
                Dim strNewOut As String = ""

                Dim intId As Integer = objReader.GetInt32(0)
                Dim strLocalTitle As String = objReader.GetString(1)
                Dim strCover As String = ""
                ' A NULL cover counts as empty, and the title is skipped.
                If Not objReader.IsDBNull(2) Then
                    strCover = objReader.GetString(2)
                End If

                If strCover <> "" Then
                    If File.Exists(strCover) Then

                        ' Image.FromFile keeps the source file locked until the image is disposed
                        ' at the end of this branch.
                        Dim objImage As Image = Image.FromFile(strCover)

                        Dim strGuid As String = Guid.NewGuid().ToString
                        picCover.Image = objImage
                        ' All four names share the GUID and differ only by prefix: none for the
                        ' full cover, "tmb" for the thumbnail, and "onl" and "out" for the two
                        ' badged copies.
                        strNewCover = strGuid & ".jpg"
                        strNewThumb = "tmb" & strGuid & ".jpg"
                        strNewOnline = "onl" & strGuid & ".jpg"
                        strNewOut = "out" & strGuid & ".jpg"
                        ' The full cover is saved as JPEG, whatever its source format.
                        picCover.Image.Save(GetInstallPath() & "NewCovers/" & strNewCover, ImageFormat.Jpeg)

                        Dim intWidth As Integer = picCover.Image.Width
                        Dim intHeight As Integer = picCover.Image.Height

                        Dim intNewWidth As Integer = 1
                        Dim intNewHeight As Integer = 1

                        ' Scales to fit a 100 by 140 box while keeping the aspect ratio; the
                        ' Double results are rounded when assigned to Integer. A 400 by 300 cover
                        ' gives 4 > 2.14, so it becomes 100 by 75. A 300 by 600 cover gives 3 <
                        ' 4.29, so it becomes 70 by 140.
                        If (intWidth / 100) > (intHeight / 140) Then
                            intNewWidth = 100
                            intNewHeight = intHeight * (100 / intWidth)
                        Else
                            intNewWidth = intWidth * (140 / intHeight)
                            intNewHeight = 140
                        End If

                        ' The Bitmap constructor already produces a scaled copy. Drawing the
                        ' source over it again with bicubic interpolation replaces those pixels
                        ' with a smoother scaling.
                        Dim objThumb As Bitmap = New Bitmap(picCover.Image, intNewWidth, intNewHeight)
                        Dim objThumbGraphics As Graphics = Graphics.FromImage(objThumb)
                        objThumbGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        objThumbGraphics.DrawImage(picCover.Image, 0, 0, intNewWidth, intNewHeight)
                        objThumbGraphics.Dispose()
                        objThumb.Save(GetInstallPath() & "NewCovers/" & strNewThumb, ImageFormat.Jpeg)

                        objThumb.Dispose()

                        Dim objBmp As Bitmap = New Bitmap(picCover.Image, intNewWidth, intNewHeight)
                        Dim objGraphics As Graphics = Graphics.FromImage(objBmp)
                        objGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        objGraphics.DrawImage(picCover.Image, 0, 0, intNewWidth, intNewHeight)
                        Using objBadge As Image = Image.FromFile(GetInstallPath() & "Images/Online.png")
                            ' The badge is drawn 56 by 56 in the top right corner, at x equal to
                            ' the new width minus 56; a 100-wide copy gets it at x 44. The Using
                            ' block disposes the badge image after drawing.
                            objGraphics.DrawImage(objBadge, intNewWidth - 56, 0, 56, 56)
                        End Using
                        objGraphics.Dispose()
                        objBmp.Save(GetInstallPath() & "NewCovers/" & strNewOnline, ImageFormat.Jpeg)

                        objBmp.Dispose()

                        ' The "out" copy repeats the same scaling with the other badge.
                        Dim objBmp2 As Bitmap = New Bitmap(picCover.Image, intNewWidth, intNewHeight)
                        Dim objGraphics2 As Graphics = Graphics.FromImage(objBmp2)
                        objGraphics2.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        objGraphics2.DrawImage(picCover.Image, 0, 0, intNewWidth, intNewHeight)
                        Using objBadge As Image = Image.FromFile(GetInstallPath() & "Images/Out.png")
                            objGraphics2.DrawImage(objBadge, intNewWidth - 56, 0, 56, 56)
                        End Using
                        objGraphics2.Dispose()
                        objBmp2.Save(GetInstallPath() & "NewCovers/" & strNewOut, ImageFormat.Jpeg)

                        objBmp2.Dispose()


                        Dim objUpdateCmd As OleDb.OleDbCommand = objConn2.CreateCommand
                        ' nvcCover now holds the bare GUID rather than a path. The file names are
                        ' rebuilt from it with the prefixes above.
                        objUpdateCmd.CommandText = "UPDATE tblTitles SET nvcCover = '" & SecureSQL(strGuid) & "' WHERE intId = " & intId
                        objUpdateCmd.ExecuteNonQuery()

                        ' Disposing releases the lock that FromFile took on the source file.
                        objImage.Dispose()
                    ElseIf Not File.Exists(GetInstallPath() & "NewCovers/" & strCover & ".jpg") Then
                        ' A bare GUID whose files an interrupted run already wrote to NewCovers
                        ' is kept; any other cover that is not a file is cleared.
                        Dim objUpdateCmd As OleDb.OleDbCommand = objConn2.CreateCommand
                        objUpdateCmd.CommandText = "UPDATE tblTitles SET nvcCover = '' WHERE intId = " & intId
                        objUpdateCmd.ExecuteNonQuery()
                    End If
                End If
            End While
            ' The second connection closes after the row pass, while objReader stays open until
            ' after the folder swap.
            objConn2.Close()

            picCover.Image = Nothing

            ' Only files directly inside Covers are deleted, and Directory.Delete is not
            ' recursive. The swap therefore needs a Covers folder that exists and holds no
            ' subfolders.
            Dim arrFiles() As String = Directory.GetFiles(GetInstallPath() & "Covers")
            For Each strFile As String In arrFiles
                File.Delete(strFile)
            Next
            Directory.Delete(GetInstallPath() & "Covers")

            ' The new files take the Covers name. Old cover files stored outside Covers are left
            ' where they are.
            Directory.Move(GetInstallPath() & "NewCovers", GetInstallPath() & "Covers")

            objReader.Close()

            objCmd = objConn.CreateCommand()
            ' The version is raised only after the folder swap has finished.
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 7"
            objCmd.ExecuteNonQuery()

            MsgBox("Update of cover images finished.", MsgBoxStyle.OKOnly)
        End If


        ' Step to version 8. It makes only schema changes and resets the counter, with no row pass
        ' and no message boxes.
        If intVersion <= 7 Then
            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcImportId TEXT(255)"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcImportGuid TEXT(255)"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcImportGuid TEXT(255)"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            ' Repeats the loan table and column from the step to version 5. Where they already
            ' exist, the errors are ignored.
            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "CREATE TABLE tblLoaners (intID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY, nvcName TEXT(255))"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "ALTER TABLE tblTitles ADD COLUMN intLenter NUMBER"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "ALTER TABLE tblDatabase ADD COLUMN intAmountReached NUMBER"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try


            Dim objCmd = objConn.CreateCommand()
            ' Sets both values in every tblDatabase row, starting intAmountReached at 0.
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 8, intAmountReached = 0"
            objCmd.ExecuteNonQuery()
        End If


        ' Step to version 9. It gives each of the six certification names a sort position, placing
        ' Unrated between PG-13 and R.
        If intVersion <= 8 Then
            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "ALTER TABLE tblCertifications ADD COLUMN intSort NUMBER"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            ' All six updates share one Try, so a failure skips the remaining ones while the
            ' version is still raised to 9. Names other than these six are not given a sort value
            ' here.
            Try
                Dim objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "UPDATE tblCertifications SET intSort = 1 WHERE nvcName = 'G'"
                objCmd2.ExecuteNonQuery()
                objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "UPDATE tblCertifications SET intSort = 2 WHERE nvcName = 'PG'"
                objCmd2.ExecuteNonQuery()
                objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "UPDATE tblCertifications SET intSort = 3 WHERE nvcName = 'PG-13'"
                objCmd2.ExecuteNonQuery()
                objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "UPDATE tblCertifications SET intSort = 4 WHERE nvcName = 'Unrated'"
                objCmd2.ExecuteNonQuery()
                objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "UPDATE tblCertifications SET intSort = 5 WHERE nvcName = 'R'"
                objCmd2.ExecuteNonQuery()
                objCmd2 = objConn.CreateCommand()
                objCmd2.CommandText = "UPDATE tblCertifications SET intSort = 6 WHERE nvcName = 'NC-17'"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Dim objCmd = objConn.CreateCommand()
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 9"
            objCmd.ExecuteNonQuery()
        End If

        ' Reached only when no unguarded statement above has thrown.
        objConn.Close()
    End Sub

End Class
End Namespace

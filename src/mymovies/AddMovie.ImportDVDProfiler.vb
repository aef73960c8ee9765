' Imports an XML collection export into the local mymovies.mdb database when the import button is
' clicked, and remembers the chosen export file and image folder in the application's config file.
' The handler asks for the file and then the folder, and goes on only if that folder has an IMAGES
' subfolder. It then walks each owned DVD record: it resolves or creates the genre, director and
' certification rows, writes the cover images, and updates or inserts the title by its import ID.
' Every title touched in one run is stamped with one fresh GUID. After the loop, imported titles
' without that GUID are deleted, followed by actor links that no longer point at a title and cover
' files no title refers to.
Imports System.Xml
Imports System.IO
Imports System.Data.OleDb

Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything runs on the UI thread, so Application.DoEvents is called after each status change
    ''' to let the label repaint during the long loop. Cancelling either dialog skips straight to
    ''' the config save at the end. A cancelled folder pick therefore still keeps the newly chosen
    ''' file path. A folder without IMAGES shows a message box and also saves both paths.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim xmlConfigDoc As New XmlDocument
        ' The config document is loaded at the start and written back only by the Save at the end
        ' of the handler. Both remembered paths reach disk in that single write. An exception
        ' anywhere in between leaves the file on disk as it was.
        xmlConfigDoc.Load(GetInstallPath() & "mymovies.exe.config")

        ' The XPath picks the appSettings add element whose key attribute is DVDProfilerFile. If
        ' no such element exists the node is Nothing, and the file dialog opens without a preset
        ' name.
        Dim xnDVDProfilerFile As XmlNode = xmlConfigDoc.SelectSingleNode("configuration/appSettings/add[@key = 'DVDProfilerFile']")

        ' The stored path becomes the dialog's starting file only if that file still exists. A
        ' setting that points at a moved or deleted export is ignored rather than shown.
        If xnDVDProfilerFile IsNot Nothing AndAlso File.Exists(GetNodeAttribute(xnDVDProfilerFile, "value", "")) Then
            SelectImportFile.FileName = GetNodeAttribute(xnDVDProfilerFile, "value", "")
        End If

        If SelectImportFile.ShowDialog() = DialogResult.OK Then
            ' The chosen file is recorded in the in-memory config before the folder is asked for.
            ' It persists even if the folder step is later cancelled or rejected.
            SetNodeAttribute(xnDVDProfilerFile, "value", SelectImportFile.FileName)

            Dim xnDVDProfilerPath As XmlNode = xmlConfigDoc.SelectSingleNode("configuration/appSettings/add[@key = 'DVDProfilerPath']")

            ' Same pattern as for the file: the remembered folder is preselected only when the
            ' directory still exists on disk.
            If xnDVDProfilerPath IsNot Nothing AndAlso System.IO.Directory.Exists(GetNodeAttribute(xnDVDProfilerPath, "value", "")) Then
                SelectImportFolder.SelectedPath = GetNodeAttribute(xnDVDProfilerPath, "value", "")
            End If

            If SelectImportFolder.ShowDialog() = DialogResult.OK Then
                SetNodeAttribute(xnDVDProfilerPath, "value", SelectImportFolder.SelectedPath)

                ' An IMAGES subfolder is the only test that the chosen folder belongs to the
                ' export. Headshot folders are not checked here. If a HEADSHOTS file is missing,
                ' that person simply gets no photo.
                If System.IO.Directory.Exists(SelectImportFolder.SelectedPath & "\IMAGES") Then
                    'Open database connection
                    Dim conTarget As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
                    ' One connection serves the whole import, and cmdTarget is reassigned from
                    ' CreateCommand for most statements. Throughout the title loop, each reader is
                    ' closed before the next statement on the connection runs.
                    Dim cmdTarget As OleDbCommand = conTarget.CreateCommand
                    Dim drReader As OleDbDataReader
                    conTarget.Open()

                    Dim xmlDVDProfilerDoc As New XmlDocument
                    ' The whole export is parsed into memory before any record is processed. A
                    ' malformed file throws here, before any database row is changed.
                    xmlDVDProfilerDoc.Load(SelectImportFile.FileName)

                    ' The path is relative to the document node, so only DVD elements that are
                    ' direct children of a root Collection element are visited.
                    Dim xnDVDList As XmlNodeList = xmlDVDProfilerDoc.SelectNodes("Collection/DVD")
                    ' This GUID marks the run. Every title inserted or updated below stores it in
                    ' nvcImportGuid, and the cleanup after the loop deletes imported titles whose
                    ' marker differs. It is declared Object but holds the GUID string, which is
                    ' concatenated into the SQL unchanged.
                    Dim nvcImportGuid As Object = Guid.NewGuid.ToString

                    For Each xnDVD As XmlNode In xnDVDList
                        Dim xnCollection As XmlNode = xnDVD.SelectSingleNode("CollectionType")

                        ' The CollectionType text must be exactly Owned. Other records get no new
                        ' marker. So a title imported earlier whose type has since changed is
                        ' deleted during the cleanup, because its old marker no longer matches.
                        If xnCollection IsNot Nothing AndAlso xnCollection.InnerText = "Owned" Then
                            'If DVD is in own collection
                            Dim nvcLocalTitle As String = ""
                            Dim nvcOriginalTitle As String = ""

                            Dim xnLocalTitle As XmlNode = xnDVD.SelectSingleNode("Title")

                            If xnLocalTitle IsNot Nothing Then
                                nvcLocalTitle = xnLocalTitle.InnerText
                            End If
                            ' The record supplies only one title, so the local and original titles
                            ' are stored with the same text.
                            nvcOriginalTitle = nvcLocalTitle

                            ' A record with an empty or missing Title or ID is skipped entirely.
                            ' If it was imported before, the cleanup removes it like any other
                            ' title missing from this run.
                            If nvcLocalTitle <> "" Then
                                Dim nvcImportId As String = ""
                                Dim xnImportId As XmlNode = xnDVD.SelectSingleNode("ID")

                                If xnImportId IsNot Nothing Then
                                    nvcImportId = xnImportId.InnerText
                                End If

                                ' The ID text is the upsert key, matched against
                                ' tblTitles.nvcImportId. It is also the base of the front cover
                                ' file name, IMAGES\<ID>f.jpg.
                                If nvcImportId <> "" Then
                                    'Parse all necessary field from single record
                                    lblStatus.Text = "Importing '" & nvcLocalTitle & "'"
                                    ' DoEvents repaints the status label, but it also processes
                                    ' any other pending input on the form while the import is half
                                    ' done.
                                    Application.DoEvents()

                                    Dim ntxDescription As String = ""
                                    Dim xnDescription As XmlNode = xnDVD.SelectSingleNode("Overview")

                                    If xnDescription IsNot Nothing Then
                                        ntxDescription = xnDescription.InnerText
                                    End If

                                    Dim nvcDirector As String = ""
                                    ' intDirector is set only by the director lookups further
                                    ' down. It starts at 0, which is what gets stored if both
                                    ' lookups return no row.
                                    Dim intDirector As Integer

                                    Dim xnCreditList As XmlNodeList = xnDVD.SelectNodes("Credits/Credit")

                                    For Each xnCredit As XmlNode In xnCreditList
                                        Dim xnCreditType As XmlNode = xnCredit.SelectSingleNode("CreditType")

                                        ' Only the first credit whose CreditType is Direction or
                                        ' Director is used. With no such credit nvcDirector stays
                                        ' empty, and a director row with an empty name is still
                                        ' looked up and, if missing, created below.
                                        If xnCreditType.InnerText = "Direction" Or xnCreditType.InnerText = "Director" Then
                                            Dim xnFirstName As XmlNode = xnCredit.SelectSingleNode("FirstName")
                                            Dim xnMiddleName As XmlNode = xnCredit.SelectSingleNode("MiddleName")
                                            Dim xnLastName As XmlNode = xnCredit.SelectSingleNode("LastName")

                                            ' Name parts are joined with single spaces in first,
                                            ' middle, last order. For example, First Ann and Last
                                            ' Lee with no MiddleName element gives "Ann Lee". A
                                            ' credit with only a last name gives " Lee", with a
                                            ' leading space.
                                            If xnFirstName IsNot Nothing Then
                                                nvcDirector = xnFirstName.InnerText
                                            End If
                                            If xnMiddleName IsNot Nothing Then
                                                nvcDirector &= " " & xnMiddleName.InnerText
                                            End If
                                            ' Both branches leave the loop, so the first director
                                            ' credit wins whether or not it has a last name.
                                            If xnLastName IsNot Nothing Then
                                                nvcDirector &= " " & xnLastName.InnerText
                                            Else
                                                Exit For
                                            End If

                                            Exit For
                                        End If
                                    Next

                                    Dim intProductionYear As Integer = 0
                                    Dim xnProductionYear As XmlNode = xnDVD.SelectSingleNode("ProductionYear")

                                    ' CInt rounds a fractional year half to even, so "1999.5"
                                    ' becomes 2000. A missing or non-numeric year is stored as 0.
                                    If xnProductionYear IsNot Nothing AndAlso IsNumeric(xnProductionYear.InnerText) Then
                                        intProductionYear = CInt(xnProductionYear.InnerText)
                                    End If

                                    Dim datDVDRelease As String = Nothing
                                    Dim xnDVDRelease As XmlNode = xnDVD.SelectSingleNode("Released")

                                    ' The raw text is kept once IsDate accepts it, and CDate
                                    ' converts it later when the SQL is built. Both use the
                                    ' current culture's date rules.
                                    If xnDVDRelease IsNot Nothing AndAlso IsDate(xnDVDRelease.InnerText) Then
                                        datDVDRelease = xnDVDRelease.InnerText
                                    End If

                                    Dim intRating As Integer = 0
                                    Dim xnRating As XmlNode = xnDVD.SelectSingleNode("Review")

                                    If xnRating IsNot Nothing Then
                                        Dim xnStar As XmlNode = xnRating.SelectSingleNode("ReviewFilm")

                                        ' ReviewFilm must be numeric and lie between 0 and 10
                                        ' inclusive. CInt then rounds halves to even, so 7.5 gives
                                        ' 8 and 6.5 gives 6. Missing or out-of-range values leave
                                        ' the rating at 0.
                                        If xnStar IsNot Nothing AndAlso IsNumeric(xnStar.InnerText) AndAlso (CDbl(xnStar.InnerText) >= 0 And CDbl(xnStar.InnerText) <= 10) Then
                                            intRating = CInt(xnStar.InnerText)
                                        End If
                                    End If

                                    Dim intRuntime As Integer = 0
                                    Dim xnRuntime As XmlNode = xnDVD.SelectSingleNode("RunningTime")

                                    If xnRuntime IsNot Nothing AndAlso IsNumeric(xnRuntime.InnerText) Then
                                        intRuntime = CInt(xnRuntime.InnerText)
                                    End If

                                    ' Only the first Genre element counts. With none, the name is
                                    ' Other, which is looked up or created in tblGenres like any
                                    ' other genre.
                                    Dim nvcGenre As String = "Other"
                                    Dim xnGenreList As XmlNodeList = xnDVD.SelectNodes("Genres/Genre")

                                    For Each xnGenre As XmlNode In xnGenreList
                                        nvcGenre = xnGenre.InnerText
                                        Exit For
                                    Next

                                    Dim nvcFolder As String = ""
                                    ' bitOnline is an Integer holding 0 or 1 and is written into
                                    ' the SQL as a bare number.
                                    Dim bitOnline As Integer = 0
                                    Dim xnNotes As XmlNode = xnDVD.SelectSingleNode("Notes")

                                    If xnNotes IsNot Nothing Then
                                        Dim nvcNotes As String = xnNotes.InnerText

                                        ' The path is read from the notes. InStr is 1-based and
                                        ' the marker is 16 characters, so adding 17 also skips one
                                        ' character after the marker, and ending one before "]"
                                        ' drops one character before it. For example,
                                        ' '[ONLINELOCATION="D:\Films"]' at position 1 gives start
                                        ' 18, end 26 and length 8, which is D:\Films without the
                                        ' quotes. Without a "]" after the marker the folder is empty.
                                        If InStr(nvcNotes, "[ONLINELOCATION=") Then
                                            Dim lngStart As Long = InStr(nvcNotes, "[ONLINELOCATION=") + 17
                                            Dim lngEnd As Long = InStr(CInt(lngStart), nvcNotes, "]") - 1
                                            Dim nvcFolderTemp As String = Mid(nvcNotes, lngStart, Math.Max(lngEnd - lngStart, 0))

                                            ' A folder named in the notes counts only if it exists
                                            ' on this machine at import time. Otherwise the title
                                            ' is stored with bitOnline 0 and an empty folder.
                                            If System.IO.Directory.Exists(nvcFolderTemp) Then
                                                bitOnline = 1
                                                nvcFolder = nvcFolderTemp
                                            End If
                                        End If
                                    End If

                                    Dim intOfflineNumber As Integer = 0
                                    Dim xnOfflineNumber As XmlNode = xnDVD.SelectSingleNode("CollectionNumber")

                                    ' CollectionNumber is stored as intOfflineNumber. Non-numeric
                                    ' or missing text gives 0, and fractional text is rounded by
                                    ' CInt.
                                    If xnOfflineNumber IsNot Nothing AndAlso IsNumeric(xnOfflineNumber.InnerText) Then
                                        intOfflineNumber = CInt(xnOfflineNumber.InnerText)
                                    End If

                                    'Parse all necessary subfields
                                    Dim nvcCertification As String = "Unrated"
                                    ' The Rating text is normalised to one of G, PG, PG-13, R or
                                    ' NC-17, or left as Unrated. US codes are tried first in any
                                    ' letter case, then the three national tables in turn, each
                                    ' only while the value is still Unrated. For example "pg-13"
                                    ' becomes PG-13 at the first test, "15 år" becomes R in the
                                    ' second table, and "MA" becomes R in the last.
                                    Dim xnCertification As XmlNode = xnDVD.SelectSingleNode("Rating")

                                    If xnCertification IsNot Nothing Then
                                        Dim nvcTempCertification As String = xnCertification.InnerText

                                        If LCase(nvcTempCertification) = "g" Or LCase(nvcTempCertification) = "pg" Or LCase(nvcTempCertification) = "pg-13" Or LCase(nvcTempCertification) = "r" Or LCase(nvcTempCertification) = "nc-17" Then
                                            ' UCase gives the US code its canonical form whatever
                                            ' the input case, so "Pg-13" is stored as PG-13.
                                            nvcCertification = UCase(nvcTempCertification)
                                        ElseIf LCase(nvcTempCertification) = "adult" Then
                                            nvcCertification = "NC-17"
                                        End If

                                        If nvcCertification = "Unrated" Then
                                            'Danish
                                            Select Case LCase(nvcTempCertification)
                                                Case "a"
                                                    nvcCertification = "G"
                                                Case "7 år"
                                                    nvcCertification = "PG"
                                                Case "11 år"
                                                    nvcCertification = "PG-13"
                                                Case "15 år"
                                                    nvcCertification = "R"
                                                Case "18 år"
                                                    nvcCertification = "NC-17"
                                            End Select
                                        End If
                                        If nvcCertification = "Unrated" Then
                                            'British
                                            Select Case LCase(nvcTempCertification)
                                                Case "u"
                                                    nvcCertification = "G"
                                                Case "pg"
                                                    nvcCertification = "PG"
                                                Case "12"
                                                    nvcCertification = "PG-13"
                                                Case "15"
                                                    nvcCertification = "R"
                                                Case "18"
                                                    nvcCertification = "NC-17"
                                            End Select
                                        End If
                                        If nvcCertification = "Unrated" Then
                                            'Australian
                                            Select Case LCase(nvcTempCertification)
                                                Case "g"
                                                    nvcCertification = "G"
                                                Case "pg"
                                                    nvcCertification = "PG"
                                                Case "m"
                                                    nvcCertification = "PG-13"
                                                Case "ma"
                                                    nvcCertification = "R"
                                                Case "r"
                                                    nvcCertification = "NC-17"
                                            End Select
                                        End If
                                    End If

                                    'Save data
                                    Dim datDVDReleaseData As Object
                                    ' The release date is written as a Jet date literal in
                                    ' year-month-day order between # signs. For example, text that
                                    ' parses as 5 March 2004 becomes #2004-03-05#. Without a valid
                                    ' date the column receives the unquoted SQL keyword NULL.
                                    If Not datDVDRelease Is Nothing Then datDVDReleaseData = "#" & CDate(datDVDRelease).ToString("yyyy-MM-dd") & "#" Else datDVDReleaseData = "NULL"
                                    Dim intGenre As Integer = 0

                                    ' Lookup by name, insert when missing, then read the new ID
                                    ' back by the same name. If the read-back finds nothing,
                                    ' intGenre stays 0. Directors, certifications, titles and
                                    ' actors follow the same select, insert, reselect pattern.
                                    cmdTarget.CommandText = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(nvcGenre) & "'"

                                    drReader = cmdTarget.ExecuteReader

                                    If drReader.Read Then
                                        intGenre = drReader.GetInt32(0)

                                        drReader.Close()
                                    Else
                                        drReader.Close()

                                        ' The insert and the read-back each take a fresh command
                                        ' object after the reader from the first select has been
                                        ' closed.
                                        cmdTarget = conTarget.CreateCommand
                                        cmdTarget.CommandText = "INSERT INTO tblGenres (nvcName) VALUES ('" & SecureSQL(nvcGenre) & "')"
                                        cmdTarget.ExecuteNonQuery()

                                        cmdTarget = conTarget.CreateCommand
                                        cmdTarget.CommandText = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(nvcGenre) & "'"

                                        drReader = cmdTarget.ExecuteReader

                                        If drReader.Read Then
                                            intGenre = drReader.GetInt32(0)
                                        End If

                                        drReader.Close()
                                    End If

                                    cmdTarget = conTarget.CreateCommand
                                    ' Directors are matched on the full composed name text. Any
                                    ' difference in spacing or spelling from an earlier import
                                    ' creates a separate director row.
                                    cmdTarget.CommandText = "SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(nvcDirector) & "'"

                                    drReader = cmdTarget.ExecuteReader

                                    If drReader.Read Then
                                        'Director already exists so update
                                        intDirector = drReader.GetInt32(0)

                                        drReader.Close()

                                        ' picActor is used to load headshots. Its previous image
                                        ' is disposed first so that the file it was loaded from is
                                        ' released. The GIF is tried before the JPG, and the file
                                        ' name is the composed name exactly as built above.
                                        If picActor.Image IsNot Nothing Then picActor.Image.Dispose()
                                        picActor.Image = Nothing

                                        If File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & nvcDirector & ".gif") Then
                                            picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & nvcDirector & ".gif")
                                        ElseIf File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & nvcDirector & ".jpg") Then
                                            picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & nvcDirector & ".jpg")
                                        End If
                                        ' The photo is re-encoded as JPEG to
                                        ' Photos\Director<id>.jpg, overwriting any earlier one,
                                        ' and the path and pixel size are stored on the row. For a
                                        ' director that already exists this happens on every
                                        ' import that finds a headshot, unlike actors, whose photo
                                        ' is fetched only while none is stored.
                                        If Not picActor.Image Is Nothing Then
                                            'Save director image
                                            picActor.Image.Save(GetInstallPath() & "Photos/Director" & intDirector & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)

                                            Dim intWidth As Integer = picActor.Image.Width
                                            Dim intHeight As Integer = picActor.Image.Height

                                            cmdTarget = conTarget.CreateCommand
                                            cmdTarget.CommandText = "UPDATE tblDirectors SET nvcImage = '" & GetInstallPath() & "Photos\Director" & intDirector & ".jpg', intImageWidth = " & intWidth & ", intImageHeight = " & intHeight & " WHERE intId = " & intDirector
                                            cmdTarget.ExecuteNonQuery()
                                        End If
                                    Else
                                        drReader.Close()

                                        'Director not found so add a new record
                                        cmdTarget = conTarget.CreateCommand
                                        ' A new director row is created with only the name, and
                                        ' its photo columns are filled below when a headshot
                                        ' exists.
                                        cmdTarget.CommandText = "INSERT INTO tblDirectors (nvcName) VALUES ('" & SecureSQL(nvcDirector) & "')"
                                        cmdTarget.ExecuteNonQuery()

                                        cmdTarget = conTarget.CreateCommand
                                        cmdTarget.CommandText = "SELECT intID, nvcImage FROM tblDirectors WHERE nvcName = '" & SecureSQL(nvcDirector) & "'"

                                        drReader = cmdTarget.ExecuteReader

                                        If drReader.Read Then
                                            'Found the director id
                                            intDirector = drReader.GetInt32(0)

                                            Dim nvcImage As String

                                            ' When the column is NULL, nvcImage stays Nothing, and
                                            ' in VB Nothing compares equal to "". So a freshly
                                            ' inserted director without an image path goes on to
                                            ' the headshot import.
                                            If Not drReader.IsDBNull(1) Then
                                                nvcImage = drReader.GetString(1)
                                            End If
                                            If nvcImage = "" Then
                                                'Director image not found so import image
                                                If picActor.Image IsNot Nothing Then picActor.Image.Dispose()
                                                picActor.Image = Nothing

                                                If File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & nvcDirector & ".gif") Then
                                                    picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & nvcDirector & ".gif")
                                                ElseIf File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & nvcDirector & ".jpg") Then
                                                    picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & nvcDirector & ".jpg")
                                                End If
                                                If Not picActor.Image Is Nothing Then
                                                    'Save director image
                                                    picActor.Image.Save(GetInstallPath() & "Photos/Director" & intDirector & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)

                                                    Dim intWidth As Integer = picActor.Image.Width
                                                    Dim intHeight As Integer = picActor.Image.Height

                                                    cmdTarget = conTarget.CreateCommand
                                                    cmdTarget.CommandText = "UPDATE tblDirectors SET nvcImage = '" & GetInstallPath() & "Photos\Director" & intDirector & ".jpg', intImageWidth = " & intWidth & ", intImageHeight = " & intHeight & " WHERE intId = " & intDirector
                                                    cmdTarget.ExecuteNonQuery()
                                                End If
                                            End If
                                        End If

                                        ' Closes the reader from the re-select in both the found
                                        ' and not-found cases, after any image work is done.
                                        drReader.Close()
                                    End If

                                    cmdTarget = conTarget.CreateCommand
                                    ' nvcCertification can only be one of six fixed names from the
                                    ' mapping above, so it is placed in the SQL as it is.
                                    cmdTarget.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = '" & nvcCertification & "'"

                                    drReader = cmdTarget.ExecuteReader
                                    Dim intCertification As Integer

                                    If Not drReader.Read Then
                                        drReader.Close()

                                        ' The same command object is reused for the insert and the
                                        ' re-select, now that its reader is closed. If the
                                        ' re-select finds no row, the title gets certification 0.
                                        cmdTarget.CommandText = "INSERT INTO tblCertifications (nvcName) VALUES ('" & nvcCertification & "')"
                                        cmdTarget.ExecuteNonQuery()

                                        cmdTarget.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = '" & nvcCertification & "'"

                                        drReader = cmdTarget.ExecuteReader

                                        If drReader.Read Then
                                            intCertification = drReader.GetInt32(0)
                                        Else
                                            intCertification = 0
                                        End If
                                        drReader.Close()
                                    Else
                                        intCertification = drReader.GetInt32(0)

                                        drReader.Close()
                                    End If

                                    'Save cover file
                                    Dim nvcCover As String = ""
                                    Dim intCoverWidth As Integer = 0
                                    Dim intCoverHeight As Integer = 0

                                    ' Without a front cover, nvcCover stays empty and the size
                                    ' stays 0. An update then clears the cover reference from an
                                    ' earlier import, and the old files are removed by the
                                    ' unused-cover sweep at the end.
                                    If File.Exists(SelectImportFolder.SelectedPath & "\IMAGES\" & nvcImportId & "f.jpg") Then
                                        picCover.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/IMAGES/" & nvcImportId & "f.jpg")
                                        ' Each import gives the cover a new GUID name. Files from
                                        ' the previous import stop being referenced once the title
                                        ' row is updated, and the sweep at the end deletes them.
                                        Dim nvcCoverGuid As String = Guid.NewGuid.ToString

                                        intCoverWidth = picCover.Image.Width
                                        intCoverHeight = picCover.Image.Height

                                        ' Four files share the GUID: the full cover and three
                                        ' 100x140-bounded variants with the tmb, onl and out
                                        ' prefixes. The sweep strips these exact prefixes to match
                                        ' files back to nvcCover.
                                        Dim nvcCoverName As String = nvcCoverGuid & ".jpg"
                                        Dim nvcThumbnailCoverName As String = "tmb" & nvcCoverGuid & ".jpg"
                                        Dim nvcOnlineCoverName As String = "onl" & nvcCoverGuid & ".jpg"
                                        Dim nvcOutCoverName As String = "out" & nvcCoverGuid & ".jpg"
                                        Dim intNewCoverThumbnailWidth As Integer = 1
                                        Dim intNewCoverThumbnailHeight As Integer = 1
                                        Dim intOldCoverWidth As Integer = picCover.Image.Width
                                        Dim intOldCoverHeight As Integer = picCover.Image.Height

                                        picCover.Image.Save(GetInstallPath() & "Covers/" & nvcCoverName, System.Drawing.Imaging.ImageFormat.Jpeg)

                                        ' Picks the side that limits the fit inside 100x140 and
                                        ' keeps the aspect ratio; the division here is floating
                                        ' point. For 600x400, 6 is greater than about 2.86, so the
                                        ' result is 100x67. For 500x700, 5 is not greater than 5,
                                        ' so the result is CInt(500*140/700)=100 by 140.
                                        If intOldCoverWidth / 100 > intOldCoverHeight / 140 Then
                                            intNewCoverThumbnailWidth = 100
                                            intNewCoverThumbnailHeight = CInt(intOldCoverHeight * (100 / intOldCoverWidth))
                                        Else
                                            intNewCoverThumbnailWidth = CInt(intOldCoverWidth * (140 / intOldCoverHeight))
                                            intNewCoverThumbnailHeight = 140
                                        End If

                                        'Create thumbnailimage
                                        Dim imgThumbnail As New System.Drawing.Bitmap(picCover.Image, intNewCoverThumbnailWidth, intNewCoverThumbnailHeight)
                                        Dim imgThumbnailGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(imgThumbnail)

                                        ' The Bitmap constructor already scales the cover to the
                                        ' target size. Redrawing it with HighQualityBicubic at the
                                        ' same size repaints the pixels with smoother
                                        ' interpolation before the save.
                                        imgThumbnailGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                                        imgThumbnailGraphics.DrawImage(picCover.Image, 0, 0, intNewCoverThumbnailWidth, intNewCoverThumbnailHeight)
                                        imgThumbnailGraphics.Dispose()
                                        imgThumbnail.Save(GetInstallPath() & "Covers/" & nvcThumbnailCoverName, System.Drawing.Imaging.ImageFormat.Jpeg)
                                        imgThumbnail.Dispose()

                                        'Create onlineimage
                                        Dim imgOnline As New System.Drawing.Bitmap(picCover.Image, intNewCoverThumbnailWidth, intNewCoverThumbnailHeight)
                                        Dim imgOnlineGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(imgOnline)

                                        imgOnlineGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                                        imgOnlineGraphics.DrawImage(picCover.Image, 0, 0, intNewCoverThumbnailWidth, intNewCoverThumbnailHeight)
                                        Using imgBadge As Image = Image.FromFile(GetInstallPath() & "Images/Online.png")
                                            ' The 56x56 badge is pinned to the top-right corner.
                                            ' With a 100-pixel-wide thumbnail it starts at x 44.
                                            ' The onl and out variants differ only in which badge
                                            ' file is drawn.
                                            imgOnlineGraphics.DrawImage(imgBadge, intNewCoverThumbnailWidth - 56, 0, 56, 56)
                                        End Using
                                        imgOnlineGraphics.Dispose()
                                        imgOnline.Save(GetInstallPath() & "Covers/" & nvcOnlineCoverName, System.Drawing.Imaging.ImageFormat.Jpeg)
                                        imgOnline.Dispose()

                                        'Create offlineimage
                                        Dim imgOut As New System.Drawing.Bitmap(picCover.Image, intNewCoverThumbnailWidth, intNewCoverThumbnailHeight)
                                        Dim imgOutGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(imgOut)

                                        imgOutGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                                        imgOutGraphics.DrawImage(picCover.Image, 0, 0, intNewCoverThumbnailWidth, intNewCoverThumbnailHeight)
                                        Using imgBadge As Image = Image.FromFile(GetInstallPath() & "Images/Out.png")
                                            imgOutGraphics.DrawImage(imgBadge, intNewCoverThumbnailWidth - 56, 0, 56, 56)
                                        End Using
                                        imgOutGraphics.Dispose()
                                        imgOut.Save(GetInstallPath() & "Covers/" & nvcOutCoverName, System.Drawing.Imaging.ImageFormat.Jpeg)
                                        imgOut.Dispose()

                                        ' Only the bare GUID is stored, without prefix or
                                        ' extension. The cleanup code and the sweep rebuild the
                                        ' four file names from it.
                                        nvcCover = nvcCoverGuid
                                        ' Disposing the loaded cover releases the IMAGES file that
                                        ' Image.FromFile held open.
                                        picCover.Image.Dispose()
                                        picCover.Image = Nothing
                                    End If

                                    cmdTarget = conTarget.CreateCommand
                                    cmdTarget.CommandText = "SELECT intId FROM tblTitles WHERE nvcImportId = '" & SecureSQL(nvcImportId) & "'"
                                    drReader = cmdTarget.ExecuteReader

                                    Dim intTitle As Integer

                                    ' An existing title keeps its intId, and every imported column
                                    ' is overwritten. Values changed in the database since the
                                    ' last import are replaced by the export's values.
                                    If drReader.Read Then
                                        'Title exists so update
                                        intTitle = drReader.GetInt32(0)
                                        drReader.Close()

                                        cmdTarget = conTarget.CreateCommand
                                        ' Writing the run's nvcImportGuid here is what keeps this
                                        ' row out of the cleanup that follows the loop.
                                        cmdTarget.CommandText = "UPDATE tblTitles SET nvcLocalTitle = '" & SecureSQL(nvcLocalTitle) & "', nvcOriginalTitle = '" & SecureSQL(nvcOriginalTitle) & "', ntxDescription = '" & SecureSQL(ntxDescription) & "', nvcDirector = '" & SecureSQL(nvcDirector) & "', intDirector = " & intDirector & ", intProductionYear = " & intProductionYear & ", datDVDRelease = " & datDVDReleaseData & ", intRating = " & intRating & ", intRuntime = " & intRuntime & ", intGenre = " & intGenre & ", intOfflineNumber = " & intOfflineNumber & ", nvcImportGuid = '" & nvcImportGuid & "', nvcCover = '" & nvcCover & "' , intCoverWidth = " & intCoverWidth & " , intCoverHeight = " & intCoverHeight & ", intCertification = " & intCertification & ", bitOnline = " & bitOnline & ", nvcFolder = '" & SecureSQL(nvcFolder) & "' WHERE nvcImportId = '" & SecureSQL(nvcImportId) & "'"
                                        cmdTarget.ExecuteNonQuery()
                                    Else
                                        drReader.Close()

                                        'Title not found so add it
                                        cmdTarget = conTarget.CreateCommand
                                        cmdTarget.CommandText = "INSERT INTO tblTitles (nvcLocalTitle, nvcOriginalTitle, ntxDescription, nvcDirector, intDirector, intProductionYear, datDVDRelease, intRating, intRuntime, intGenre, intOfflineNumber, nvcImportGuid, nvcImportId, nvcCover, intCoverWidth, intCoverHeight, intCertification, bitOnline, nvcFolder) VALUES ('" & SecureSQL(nvcLocalTitle) & "', '" & SecureSQL(nvcOriginalTitle) & "', '" & SecureSQL(ntxDescription) & "', '" & SecureSQL(nvcDirector) & "', " & intDirector & ", " & intProductionYear & ", " & datDVDReleaseData & ", " & intRating & ", " & intRuntime & ", " & intGenre & ", " & intOfflineNumber & ", '" & nvcImportGuid & "', '" & SecureSQL(nvcImportId) & "','" & nvcCover & "'," & intCoverWidth & "," & intCoverHeight & "," & intCertification & "," & bitOnline & ",'" & SecureSQL(nvcFolder) & "')"
                                        cmdTarget.ExecuteNonQuery()

                                        ' Reads back by import ID to get the autonumbered intId
                                        ' that the actor links below need.
                                        cmdTarget = conTarget.CreateCommand
                                        cmdTarget.CommandText = "SELECT intId FROM tblTitles WHERE nvcImportId = '" & SecureSQL(nvcImportId) & "'"
                                        drReader = cmdTarget.ExecuteReader
                                        drReader.Read()

                                        intTitle = drReader.GetInt32(0)
                                        drReader.Close()
                                    End If

                                    cmdTarget = conTarget.CreateCommand
                                    ' The title's actor links are rebuilt from scratch on each
                                    ' import. All old rows are removed and one is inserted per
                                    ' Actor element, so a repeated actor in the record produces a
                                    ' repeated link.
                                    cmdTarget.CommandText = "DELETE FROM tblTitleActor WHERE intTitle = " & intTitle
                                    cmdTarget.ExecuteNonQuery()

                                    Dim xnActorList As XmlNodeList = xnDVD.SelectNodes("Actors/Actor")

                                    ' Actor names are composed like director names, but every
                                    ' Actor element is processed. One with no name parts yields an
                                    ' empty name, which is looked up or created like any other
                                    ' name.
                                    For Each xnActor As XmlNode In xnActorList
                                        Dim nvcCharacter As String = ""
                                        Dim nvcActor As String = ""
                                        Dim xnFirstName As XmlNode = xnActor.SelectSingleNode("FirstName")
                                        Dim xnMiddleName As XmlNode = xnActor.SelectSingleNode("MiddleName")
                                        Dim xnLastName As XmlNode = xnActor.SelectSingleNode("LastName")
                                        Dim xnRole As XmlNode = xnActor.SelectSingleNode("Role")
                                        Dim intActor As Integer = 0

                                        If xnRole IsNot Nothing Then
                                            nvcCharacter = xnRole.InnerText
                                        End If
                                        If xnFirstName IsNot Nothing Then
                                            nvcActor = xnFirstName.InnerText
                                        End If
                                        If xnMiddleName IsNot Nothing Then
                                            nvcActor &= " " & xnMiddleName.InnerText
                                        End If
                                        If xnLastName IsNot Nothing Then
                                            nvcActor &= " " & xnLastName.InnerText
                                        End If

                                        cmdTarget = conTarget.CreateCommand
                                        cmdTarget.CommandText = "SELECT intID, nvcImage FROM tblActors WHERE nvcName = '" & SecureSQL(nvcActor) & "'"
                                        drReader = cmdTarget.ExecuteReader

                                        If drReader.Read Then
                                            'Actor exists so just use the id and update the image if not set yet
                                            intActor = drReader.GetInt32(0)

                                            Dim nvcImage As String = ""

                                            If Not drReader.IsDBNull(1) Then
                                                nvcImage = drReader.GetString(1)
                                            End If
                                            drReader.Close()

                                            ' An existing actor gets a headshot only while no
                                            ' image path is stored. A photo imported once is not
                                            ' replaced on later imports.
                                            If nvcImage = "" Then
                                                'Actor image not found so import image
                                                If picActor.Image IsNot Nothing Then picActor.Image.Dispose()
                                                picActor.Image = Nothing

                                                If File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & nvcActor & ".gif") Then
                                                    picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & nvcActor & ".gif")
                                                ElseIf File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & nvcActor & ".jpg") Then
                                                    picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & nvcActor & ".jpg")
                                                End If

                                                If Not picActor.Image Is Nothing Then
                                                    'Save actor image
                                                    picActor.Image.Save(GetInstallPath() & "Photos/Actor" & intActor & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)

                                                    Dim intOldWidth As Integer = picActor.Image.Width
                                                    Dim intOldHeight As Integer = picActor.Image.Height

                                                    cmdTarget = conTarget.CreateCommand
                                                    cmdTarget.CommandText = "UPDATE tblActors SET nvcImage = '" & GetInstallPath() & "Photos\Actor" & intActor & ".jpg', intImageWidth = " & intOldWidth & ", intImageHeight = " & intOldHeight & " WHERE intId = " & intActor
                                                    cmdTarget.ExecuteNonQuery()
                                                End If
                                            End If
                                        Else
                                            'Actor doesn't exists so insert and use new record
                                            drReader.Close()

                                            cmdTarget = conTarget.CreateCommand
                                            cmdTarget.CommandText = "INSERT INTO tblActors (nvcName) VALUES ('" & SecureSQL(nvcActor) & "')"
                                            cmdTarget.ExecuteNonQuery()

                                            cmdTarget = conTarget.CreateCommand
                                            cmdTarget.CommandText = "SELECT intID FROM tblActors WHERE nvcName = '" & SecureSQL(nvcActor) & "'"
                                            drReader = cmdTarget.ExecuteReader

                                            ' If the read-back finds no row, intActor stays 0 and
                                            ' the link below is inserted with actor 0.
                                            If drReader.Read Then
                                                'Found the actor id
                                                intActor = drReader.GetInt32(0)

                                                drReader.Close()

                                                'Now add the actor image
                                                If picActor.Image IsNot Nothing Then picActor.Image.Dispose()
                                                picActor.Image = Nothing

                                                If File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & nvcActor & ".gif") Then
                                                    picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & nvcActor & ".gif")
                                                ElseIf File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & nvcActor & ".jpg") Then
                                                    picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & nvcActor & ".jpg")
                                                End If
                                                If Not picActor.Image Is Nothing Then
                                                    'Save actor image
                                                    picActor.Image.Save(GetInstallPath() & "Photos/Actor" & intActor & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)

                                                    Dim intWidth As Integer = picActor.Image.Width
                                                    Dim intHeight As Integer = picActor.Image.Height

                                                    cmdTarget = conTarget.CreateCommand
                                                    cmdTarget.CommandText = "UPDATE tblActors SET nvcImage = '" & GetInstallPath() & "Photos\Actor" & intActor & ".jpg', intImageWidth = " & intWidth & ", intImageHeight = " & intHeight & " WHERE intId = " & intActor
                                                    cmdTarget.ExecuteNonQuery()
                                                End If
                                            Else
                                                drReader.Close()
                                            End If
                                        End If

                                        'Add the actor to the title
                                        cmdTarget = conTarget.CreateCommand
                                        ' The role text from the record goes into nvcCharacter. A
                                        ' missing Role element stores an empty string.
                                        cmdTarget.CommandText = "INSERT INTO tblTitleActor (intTitle, intActor, nvcCharacter) VALUES (" & intTitle & ", " & intActor & ",'" & SecureSQL(nvcCharacter) & "')"
                                        cmdTarget.ExecuteNonQuery()
                                    Next
                                End If
                            End If
                        End If
                    Next

                    lblStatus.Text = "Cleaning deleted titles."
                    Application.DoEvents()

                    'Clean tblTitles removed titles
                    cmdTarget = conTarget.CreateCommand
                    ' Only imported titles not stamped in this run are selected. The SQL
                    ' comparison never matches an empty or NULL nvcImportId, so such titles are
                    ' never removed here.
                    cmdTarget.CommandText = "SELECT intId FROM tblTitles WHERE nvcImportId <> '' AND nvcImportGuid <> '" & nvcImportGuid & "'"
                    drReader = cmdTarget.ExecuteReader

                    Do While drReader.Read
                        Dim intTitle As Integer = drReader.GetInt32(0)
                        Dim nvcCover As String

                        ' The reader holds the command that opened it, so the statements below take a
                        ' new one.
                        cmdTarget = conTarget.CreateCommand
                        cmdTarget.CommandText = "SELECT nvcCover FROM tblTitles WHERE intId = " & intTitle
                        nvcCover = cmdTarget.ExecuteScalar

                        ' All four cover variants are deleted. Any file error is swallowed, so one
                        ' locked file does not stop the cleanup, and a file left behind is removed
                        ' by the unused-cover sweep if nothing refers to it.
                        If Not nvcCover Is Nothing AndAlso nvcCover <> "" Then
                            Try
                                'Found old cover so remove the covers
                                If System.IO.File.Exists(GetInstallPath() & "Covers\" & nvcCover & ".jpg") Then System.IO.File.Delete(GetInstallPath() & "Covers\" & nvcCover & ".jpg")
                                If System.IO.File.Exists(GetInstallPath() & "Covers\tmb" & nvcCover & ".jpg") Then System.IO.File.Delete(GetInstallPath() & "Covers\tmb" & nvcCover & ".jpg")
                                If System.IO.File.Exists(GetInstallPath() & "Covers\onl" & nvcCover & ".jpg") Then System.IO.File.Delete(GetInstallPath() & "Covers\onl" & nvcCover & ".jpg")
                                If System.IO.File.Exists(GetInstallPath() & "Covers\out" & nvcCover & ".jpg") Then System.IO.File.Delete(GetInstallPath() & "Covers\out" & nvcCover & ".jpg")
                            Catch ex As System.Exception
                            End Try
                        End If

                        ' The command created for the cover lookup is reused for the three deletes
                        ' while the outer reader stays open on its own command.
                        cmdTarget.CommandText = "DELETE FROM tblTitles WHERE intId = " & intTitle
                        cmdTarget.ExecuteNonQuery()

                        cmdTarget.CommandText = "DELETE FROM tblTitleActor WHERE intTitle = " & intTitle
                        cmdTarget.ExecuteNonQuery()

                        ' Actors with no remaining links are purged. This runs once for every
                        ' removed title, so the table ends without actors that have no links.
                        cmdTarget.CommandText = "DELETE FROM tblActors WHERE intId NOT IN (SELECT DISTINCT intActor FROM tblTitleActor)"
                        cmdTarget.ExecuteNonQuery()
                    Loop
                    drReader.Close()

                    lblStatus.Text = "Cleaning actor characters unused."
                    Application.DoEvents()

                    'Clean tblTitleActor removed titles
                    cmdTarget = conTarget.CreateCommand
                    ' Removes links whose title no longer exists, including any left by title
                    ' deletions made outside this import.
                    cmdTarget.CommandText = "DELETE FROM tblTitleActor WHERE intTitle NOT IN (SELECT DISTINCT intId FROM tblTitles)"
                    cmdTarget.ExecuteNonQuery()

                    lblStatus.Text = "Cleaning covers unused."
                    Application.DoEvents()

                    'Clean folder for unused covers
                    Dim nvcFiles As String() = Directory.GetFiles(GetInstallPath() & "Covers")
                    Dim nvcFile As String

                    For Each nvcFile In nvcFiles
                        ' This keeps the file name and drops the extension.
                        ' For example, "...\Covers\tmbXYZ.jpg" becomes "tmbXYZ" and then "XYZ"
                        ' below.
                        Dim nvcCover As String = Path.GetFileName(nvcFile)
                        ' This relies on each name in Covers containing a dot. Only the text
                        ' before the last dot is kept.
                        nvcCover = Microsoft.VisualBasic.Left(nvcCover, InStrRev(nvcCover, ".") - 1)

                        ' Stripping the three-letter prefix maps all four variants to the GUID
                        ' stored in nvcCover, so "onlXYZ" becomes "XYZ". Any file in Covers whose
                        ' base name matches no title's nvcCover is deleted, whether or not this
                        ' import created it.
                        If Microsoft.VisualBasic.Left(nvcCover, 3) = "tmb" Or Microsoft.VisualBasic.Left(nvcCover, 3) = "onl" Or Microsoft.VisualBasic.Left(nvcCover, 3) = "out" Then nvcCover = Microsoft.VisualBasic.Right(nvcCover, Len(nvcCover) - 3)

                        cmdTarget = conTarget.CreateCommand
                        cmdTarget.CommandText = "SELECT intID FROM tblTitles WHERE nvcCover = '" & SecureSQL(nvcCover) & "'"
                        drReader = cmdTarget.ExecuteReader

                        If Not drReader.Read Then
                            'Cover is not used anymore so delete file
                            System.IO.File.Delete(nvcFile)
                        End If
                        drReader.Close()
                    Next

                    conTarget.Close()

                    SetAmountReached()

                    lblStatus.Text = "Import from DVD Profiler finished."
                    Application.DoEvents()
                Else
                    MsgBox("The selected path is not a correct DVD Profiler install directory.")
                End If
            End If
        End If

        ' Runs on every path through the handler that does not throw, including cancelled dialogs
        ' and a folder without IMAGES. Any path chosen in this run is written to the config at
        ' this point.
        xmlConfigDoc.Save(GetInstallPath() & "mymovies.exe.config")
    End Sub
End Class
End Namespace

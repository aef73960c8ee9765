' mymovies.collection as the media-center page (and the host stand-in) calls it: created by its
' ProgID and called late bound, with text arguments that the VB runtime converts.
Imports System.Linq
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

''' <summary>
''' Exercises the collection object through late-bound calls against a new install whose database
''' the constructor fills with three titles, so every case starts from the same rows and ids. Browse
''' and search results are checked by pulling item ids out of the returned navigation script with
''' Ids. The HTML and item-count calls that follow are checked against the same list. Settings,
''' parental limits, watched status, video lookup, mounting, playback registration and extender
''' listing are checked through the returned strings and their effects on the database, files and
''' registry. xUnit builds a new instance for each case, so each case gets its own install and
''' object.
''' </summary>
Public Class CollectionTests
    Private Const MediaCenter As String = "Software\Microsoft\Windows\CurrentVersion\Media Center"
    ''' <summary>
    ''' Evaluated per instance. The path is used as a prefix with file names appended directly
    ''' (strInstall &amp; "mymovies.mdb"), so it ends in a separator.
    ''' </summary>
    Private ReadOnly strInstall As String = NewInstall()
    ''' <summary>
    ''' Declared As Object so every member call binds at run time; arguments such as "4" or "False"
    ''' are converted by the VB runtime, and some cases pass integers or Booleans to the same
    ''' members instead.
    ''' </summary>
    Private ReadOnly objCollection As Object

    ' Three titles (1 Brazil R offline watched, 2 Alien PG online, 3 Twelve Monkeys NC-17), their
    ' genres, directors (one without a name) and actors (only Pryce plays in two titles).
    Public Sub New()
        ' The cases rely on ids following insertion order: genre 1 Drama, 2 Sci-Fi; director 3 has
        ' an empty name; actor 2 is Pryce, whose biography joins two lines with CR LF.
        ' tblTitleActor rows are (title, actor), so actor 2 is linked to titles 1 and 3.
        Sql(strInstall, "INSERT INTO tblGenres (nvcName) VALUES ('Drama'), ('Sci-Fi');" &
            "INSERT INTO tblDirectors (nvcName, intImageWidth, intImageHeight) VALUES ('Terry Gilliam', 0, 0), ('Ridley Scott', 0, 0), ('', 0, 0);" &
            "INSERT INTO tblActors (nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography) VALUES ('Bruce Willis', '', 0, 0, ''), ('Jonathan Pryce', '" & strInstall & "Photos\Actor2.jpg', 60, 80, 'Born' || char(13) || char(10) || '1947'), ('Sigourney Weaver', '', 0, 0, '');" &
            "INSERT INTO tblTitles (nvcLocalTitle, nvcOriginalTitle, intGenre, intDirector, nvcDirector, intProductionYear, intCertification, bitOnline, bitWatched, intOfflineNumber, intRating, intRuntime, nvcCover, intCoverWidth, intCoverHeight, nvcTagLine) VALUES " &
            "('Brazil', 'Brazil', 1, 1, 'Terry Gilliam', 1985, 5, 0, 1, 3, 8, 132, 'c1', 200, 400, ''), ('Alien', 'Alien', 2, 2, 'Ridley Scott', 1979, 2, 1, 0, 0, 9, 117, '', 0, 0, 'In space'), ('Twelve Monkeys', 'Twelve Monkeys', 2, 1, 'Terry Gilliam', 1995, 6, 0, 0, 4, 8, 129, '', 0, 0, '');" &
            "INSERT INTO tblTitleActor (intTitle, intActor) VALUES (3, 1), (1, 2), (3, 2), (2, 3);")
        ' Created by ProgID only after the rows exist; later members read this database.
        objCollection = CreateObject("mymovies.collection")
    End Sub

    ' The item ids in a table call's navigation arrays, in order.
    Private Shared Function Ids(ByVal strItems As String) As String
        ' For a script fragment such as openX(\'View\',2 the optional group skips the escaped
        ' quoted word and captures 2; openX(5 captures 5. Captures are joined in document order,
        ' e.g. "2,1,3".
        Return String.Join(",", Regex.Matches(strItems, "open\w+\((?:\\'\w+\\',)?(\d+)").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
    End Function

    ' How many file handles this process holds open on the install's database.
    Private Function DatabaseHandles() As Integer
        ' Lists the descriptors under /proc/<pid>/fd whose link target matches the database path;
        ' find prints one line per match.
        Dim objStart As New Diagnostics.ProcessStartInfo("find", "/proc/" & Diagnostics.Process.GetCurrentProcess().Id & "/fd -lname " & strInstall & "mymovies.mdb") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using objProcess As Diagnostics.Process = Diagnostics.Process.Start(objStart)
            ' RemoveEmptyEntries drops the piece after the final newline, so no matches counts 0
            ' rather than 1.
            Return objProcess.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length
        End Using
    End Function

    ''' <summary>
    ''' Each row gives view, ORDER BY, filter, filter value, online-only flag and expected ids.
    ''' Titles by local title gives Alien 2, Brazil 1, Twelve Monkeys 3, hence "2,1,3". With
    ''' online-only, only Alien (bitOnline 1) remains. Actor 2 gives titles 1,3. Director 1 with
    ''' intId DESC gives 3,1. The unfiltered Actors view yields only actor 2, and the Directors view
    ''' omits the unnamed director 3.
    ''' </summary>
    <Theory>
    <InlineData("Titles", "tblTitles.nvcLocalTitle", "", "", "False", "2,1,3")>
    <InlineData("Titles", "tblTitles.nvcLocalTitle", "", "", "True", "2")>
    <InlineData("Titles", "tblTitles.nvcLocalTitle", "Actor", "2", "False", "1,3")>
    <InlineData("Titles", "tblTitles.intId DESC", "Director", "1", "False", "3,1")>
    <InlineData("Titles", "tblTitles.nvcLocalTitle", "Genre", "2", "False", "2,3")>
    <InlineData("Titles", "tblTitles.nvcLocalTitle", "Year", "1995", "False", "3")>
    <InlineData("Titles", "tblTitles.nvcLocalTitle", "Online", "-1", "False", "2")>
    <InlineData("Titles", "tblTitles.nvcLocalTitle", "Watched", "-1", "False", "1")>
    <InlineData("Titles", "tblTitles.intId DESC", "LastAdded", "", "False", "3,2,1")>
    <InlineData("Actors", "nvcName", "", "", "False", "2")>
    <InlineData("Actors", "nvcName", "Title", "3", "False", "1,2")>
    <InlineData("Directors", "nvcName DESC", "", "", "False", "1,2")>
    <InlineData("Genres", "tblGenres.nvcName", "", "", "False", "1,2")>
    <InlineData("Years", "intID DESC", "", "", "False", "1995,1985,1979")>
    Public Sub BrowsesAViewAsAFocusTable(ByVal strView As String, ByVal strOrderBy As String, ByVal strFilter As String, ByVal strValue As String, ByVal strOnlineOnly As String, ByVal strIds As String)
        ' GetFocusTableHTML takes no arguments and is asserted after this call, so the HTML checks
        ' below describe the table built here.
        Dim strItems As String = objCollection.GetFocusTable(strView, strOrderBy, "", strFilter, strValue, "4", "2", strOnlineOnly)
        Assert.Equal(strIds, Ids(strItems))
        ' The count for the same view and filter must match the id list, e.g. 3 for unfiltered
        ' Titles and 1 for online-only.
        Assert.Equal(strIds.Split(","c).Length, CInt(objCollection.GetCollectionItems(strView, strFilter, strValue, strOnlineOnly)))
        ' Each listed item contributes exactly one DoNavigation to the HTML.
        Assert.Equal(strIds.Split(","c).Length, Regex.Matches(objCollection.GetFocusTableHTML(), "DoNavigation").Count)
        ' In the Years view the displayed text is the year itself.
        If strView = "Years" Then Assert.Contains("textValue=""1995""", objCollection.GetFocusTableHTML())
    End Sub

    <Fact>
    Public Sub EncodesATitleWithQuotesInTheTableHtml()
        ' The doubled quotes in the VB literal put real double quotes into the stored title; this
        ' fourth title has id 4.
        Sql(strInstall, "INSERT INTO tblTitles (nvcLocalTitle, intCertification) VALUES ('""Crocodile"" Dundee', 2);")
        objCollection.GetFocusTable("Titles", "tblTitles.nvcLocalTitle", "", "", "", "4", "2")
        ' In the attribute value the quotes become &quot;; the search HTML below also turns the
        ' space into &nbsp;.
        Assert.Contains("textValue=""&quot;Crocodile&quot; Dundee""", objCollection.GetFocusTableHTML())
        objCollection.GetFocusSearchTable("Titles", "Dundee")
        Assert.Contains(">&quot;Crocodile&quot;&nbsp;Dundee<", objCollection.GetFocusSearchTableHTML())
    End Sub

    <Fact>
    Public Sub RefusesAnOrderByThatIsNoColumnList()
        ' An expression is refused even though it names a column. The second call puts a statement
        ' after a sort direction in the third argument, which is refused as well.
        Assert.ThrowsAny(Of ArgumentException)(Sub() objCollection.GetFocusTable("Titles", "Len(nvcLocalTitle)", "", "", "", 4, 2))
        Assert.ThrowsAny(Of ArgumentException)(Sub() objCollection.GetFocusTable("Titles", "nvcLocalTitle", "ASC; DROP TABLE tblTitles", "", "", 4, 2))
    End Sub

    ''' <summary>
    ''' Matching ignores case: "MON" finds Twelve Monkeys and "weav" finds Weaver. "i" matches both
    ''' named directors, listed 2,1 (Ridley before Terry). Names in the HTML have spaces as
    ''' &amp;nbsp;.
    ''' </summary>
    <Theory>
    <InlineData("Titles", "MON", "3", "Twelve&nbsp;Monkeys")>
    <InlineData("Actors", "weav", "3", "Sigourney&nbsp;Weaver")>
    <InlineData("Directors", "i", "2,1", "Ridley&nbsp;Scott")>
    Public Sub SearchesTitlesActorsAndDirectors(ByVal strMode As String, ByVal strText As String, ByVal strIds As String, ByVal strHtml As String)
        Assert.Equal(strIds, Ids(objCollection.GetFocusSearchTable(strMode, strText)))
        Assert.Contains(strHtml, objCollection.GetFocusSearchTableHTML())
        ' The search count agrees with the number of listed ids.
        Assert.Equal(strIds.Split(","c).Length, CInt(objCollection.GetSearchCollectionItems(strMode, strText)))
    End Sub

    <Fact>
    Public Sub LoadsATitleAnActorAndADirector()
        ' The empty files only make the cover and photo exist on disk. Brazil stores just "c1",
        ' and ItemCover returns strInstall & "Covers\c1.jpg".
        File.WriteAllText(strInstall & "Covers/c1.jpg", "")
        File.WriteAllText(strInstall & "Photos/Actor2.jpg", "")
        objCollection.LoadTitle("1")
        ' Certification 5 is returned as "R"; genre 1 resolves to Drama.
        Assert.Equal({"Brazil", "Terry Gilliam", "Drama", "R", strInstall & "Covers\c1.jpg"}, {objCollection.ItemTitle(), objCollection.ItemDirector(), objCollection.ItemGenre(), objCollection.ItemMPAARating(), objCollection.ItemCover()})
        ' The disc number is Brazil's intOfflineNumber 3; the cover size is the stored 200×400.
        Assert.Equal({1985, 132, 3, 200, 400}, {objCollection.ItemYear(), objCollection.ItemRuntime(), objCollection.ItemDiscNumber(), objCollection.ItemCoverWidth(), objCollection.ItemCoverHeight()})
        Assert.True(objCollection.ItemWatched())
        objCollection.LoadTitle("2")
        ' Alien has an empty cover, so ItemCover gives the default movie icon; bitOnline 1 reads
        ' back as True.
        Assert.Equal({"Images_Std/Movie.Icon.Default.png", "Sci-Fi", "True"}, {objCollection.ItemCover(), objCollection.ItemGenre(), CStr(objCollection.ItemOnline())})
        objCollection.LoadActor("2")
        ' The stored CR LF in the biography comes back as <br>; the width is the stored 60.
        Assert.Equal({"Jonathan Pryce", strInstall & "Photos\Actor2.jpg", "60", "Born<br>1947"}, {objCollection.ActorName(), objCollection.ActorPhoto(), CStr(objCollection.ActorPhotoWidth()), objCollection.ActorBiography()})
        objCollection.LoadDirector("2")
        ' Director 2 has no image, so the default actor icon is returned with the height 140
        ' rather than the stored 0.
        Assert.Equal({"Ridley Scott", "Images_Std/Actor.Icon.Default.png", "140"}, {objCollection.DirectorName(), objCollection.DirectorPhoto(), CStr(objCollection.DirectorPhotoHeight())})
    End Sub

    <Fact>
    Public Sub ReadsAndWritesSettingsAndLocalization()
        objCollection.SetConfiguration("ProgramTitle", "Films")
        objCollection.SetConfiguration("Theme", "Dark")
        ' A second, new object reads "Dark", so settings persist beyond the instance that wrote
        ' them. GetProgramTitle follows the ProgramTitle setting.
        Assert.Equal({"Films", "Dark", "Films", "56"}, {objCollection.GetConfiguration("ProgramTitle"), CreateObject("mymovies.collection").GetConfiguration("Theme"), objCollection.GetProgramTitle(), objCollection.GetTrailerQuality()})
        ' An unknown key gives Nothing, not an empty string.
        Assert.Null(objCollection.GetConfiguration("Nothing"))
        ' Looked up with or without the "xx" language argument, id 10224 yields the English text
        ' while localization is loaded.
        Assert.Equal("Play movie", objCollection.LocalizationString("10224"))
        Assert.Equal("Play movie", objCollection.LocalizationString("10224", "xx"))
        objCollection.UnloadLocalization()
        ' After unloading, the lookup returns the failure text with the id appended.
        Assert.Equal("Localization failed: 10224", objCollection.LocalizationString("10224", "xx"))
        Assert.Equal(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern, objCollection.GetLocaleDateFormat())
        ' The quote and parentheses are backslash-escaped and CR LF becomes \n, e.g. "Don't
        ' (1999)" & vbCrLf gives Don\'t \(1999\)\n.
        Assert.Equal("Don\'t \(1999\)\n", objCollection.EscapeJavaScript("Don't (1999)" & vbCrLf))
    End Sub

    <Fact>
    Public Sub RestrictsTitlesAboveTheParentalLimit()
        ' Setting "*" to PG makes the maximum 2, the certification stored for Alien.
        objCollection.SetRestriction("*", "PG")
        Assert.Equal({"PG", "2", "PG"}, {objCollection.GetRestriction("*"), objCollection.GetMaxRestriction(), objCollection.GetMaxRestrictionString()})
        Assert.Equal({True, False, False}, {objCollection.ParentalTitleAllowed("2", "False", "3"), objCollection.ParentalTitleAllowed("1", "False", "5"), objCollection.ParentalTitleAllowed("2", "False", "2")})
        ' The restriction calls leave no descriptor open on the database file.
        Assert.Equal(0, DatabaseHandles())
        ' Under the PG limit only Alien is listed; Brazil (5, R) and Twelve Monkeys (6) are above
        ' it.
        Assert.Equal("2", Ids(objCollection.GetFocusTable("Titles", "tblTitles.intId", "", "", "", 4, 2)))
        ' With the three trailing False arguments, all three titles are listed despite the limit.
        Assert.Equal("3,2,1", Ids(objCollection.GetFocusTable("Titles", "tblTitles.intId DESC", "", "LastAdded", "", 4, 2, False, False, False)))
        ' A search for Brazil counts nothing while the limit holds. With an empty text and False,
        ' all three titles come back in title order.
        Assert.Equal(0, objCollection.GetSearchCollectionItems("Titles", "Brazil"))
        Assert.Equal("2,1,3", Ids(objCollection.GetFocusSearchTable("Titles", "", False)))
    End Sub

    <Fact>
    Public Sub SetsTheWatchedStatus()
        ' "1" marks title 2 watched and "0" clears title 1; title 3 is untouched.
        objCollection.SetTitleWatchedStatus("2", "1")
        objCollection.SetTitleWatchedStatus("1", "0")
        ' Sql output is one row per line with | between columns; a set bit reads back as -1.
        Assert.Equal("1|0" & vbLf & "2|-1" & vbLf & "3|0", Sql(strInstall, "SELECT intId, bitWatched FROM tblTitles;"))
        objCollection.LoadTitle("2")
        Assert.True(objCollection.ItemWatched())
    End Sub

    <Fact>
    Public Sub FindsAVideoMountsAnImageAndStartsThePlayer()
        Dim strMovies As String = strInstall & "Movies/"
        ' One folder per case: a DVD folder, numbered parts plus a text file, an image beside a
        ' video, a single video, a folder with no video, and two parts whose names contain &.
        For Each strFile As String In {"Dvd/VIDEO_TS/VTS_01_1.VOB", "Parts/Film CD1.avi", "Parts/Film CD2.avi", "Parts/Film CD3.mpg", "Parts/notes.txt", "Image/film.iso", "Image/film.avi", "One/film.wmv", "Empty/notes.txt", "Pair/Romeo & Juliet 1.avi", "Pair/Romeo & Juliet 2.avi"}
            Directory.CreateDirectory(Path.GetDirectoryName(strMovies & strFile))
            File.WriteAllText(strMovies & strFile, "")
        Next
        ' Ids 10–18 map to those folders; 14 points at a folder that is never created, 15 is
        ' empty, 17 is NULL, and id 99 has no row.
        Sql(strInstall, "INSERT INTO tblTitles (intId, nvcFolder) VALUES (10, '" & strMovies & "Dvd'), (11, '" & strMovies & "Parts'), (12, '" & strMovies & "Image'), (13, '" & strMovies & "One'), (14, '" & strMovies & "Gone'), (15, ''), (16, '" & strMovies & "Empty'), (17, NULL), (18, '" & strMovies & "Pair');")
        ' A VIDEO_TS folder is returned itself rather than a file inside it.
        Assert.Equal(strMovies & "Dvd\VIDEO_TS", objCollection.GetFirstCompatibleVideo("10", "False", "False"))
        ' The CD1–CD3 parts are written to mymovies.wpl in that folder in part order, mixing .avi
        ' and .mpg and skipping notes.txt.
        Assert.Equal(strMovies & "Parts\mymovies.wpl", objCollection.GetFirstCompatibleVideo("11", "False", "False"))
        Assert.Matches("^<\?wpl .*<seq><media src=""" & strMovies & "Parts/Film CD1\.avi""/><media src=""" & strMovies & "Parts/Film CD2\.avi""/><media src=""" & strMovies & "Parts/Film CD3\.mpg""/></seq>", File.ReadAllText(strMovies & "Parts/mymovies.wpl"))
        Dim xmlPlaylist As New Xml.XmlDocument
        ' Loading the playlist as XML only succeeds if the & in the file names is escaped; the
        ' first media entry is part 1.
        xmlPlaylist.Load(objCollection.GetFirstCompatibleVideo("18", "False", "False"))
        Assert.Equal(strMovies & "Pair/Romeo & Juliet 1.avi", xmlPlaylist.SelectSingleNode("//media/@src").Value)
        ' Title 12 gives the ISO unless the second argument is "True", then the video. A missing
        ' folder gives -2 with a message. Empty or NULL folders give -4. A folder without video
        ' gives "". An unknown id gives -5.
        Assert.Equal({strMovies & "Image/film.iso", strMovies & "Image/film.avi", strMovies & "One/film.wmv", "-2|The folder " & strMovies & "Gone was not found.", "-4", "-4", "", "-5"},
                     {objCollection.GetFirstCompatibleVideo("12", "False", "False"), objCollection.GetFirstCompatibleVideo("12", "True", "False"), objCollection.GetFirstCompatibleVideo("13", "False", "False"), objCollection.GetFirstCompatibleVideo("14", "False", "False"), objCollection.GetFirstCompatibleVideo("15", "False", "False"), objCollection.GetFirstCompatibleVideo("17", "False", "False"), objCollection.GetFirstCompatibleVideo("16", "False", "False"), objCollection.GetFirstCompatibleVideo("99", "False", "False")})

        ' The mount program and the player are the stand-in scripts, copied where they log.
        Dim strStubs As String = Path.GetDirectoryName(GetType(CollectionTests).Assembly.Location) & "/../../../../../stubs/Programs/"
        ' Copied into the install so their log files land beside them.
        File.Copy(strStubs & "mount.sh", strInstall & "mount.sh")
        File.Copy(strStubs & "player.sh", strInstall & "player.sh")
        ' With no path configured, the call returns a message instead of starting anything.
        Assert.Equal("Daemon Tools was not found. Please check its path in the settings.", objCollection.MountISOFile(strMovies & "Image/film.iso"))
        objCollection.SetConfiguration("D-Tools", strInstall & "mount.sh")
        Assert.Equal("", objCollection.MountISOFile(strMovies & "Image/film.iso"))
        Dim intWait As Integer = 0
        ' The mount runs in the background, so the log is polled for up to 50 × 100 ms = 5 s.
        While Not File.Exists(strInstall & "mount.sh.log") AndAlso intWait < 50
            Threading.Thread.Sleep(100)
            intWait += 1
        End While
        ' The log records the arguments passed: -mount 0, then the ISO path.
        Assert.Equal("-mount 0," & strMovies & "Image/film.iso" & vbLf, File.ReadAllText(strInstall & "mount.sh.log"))
        ' A mount program that fails to start (here a file that is no program) leaves the host running:
        ' the start fails on the mount thread within the second waited.
        objCollection.SetConfiguration("D-Tools", strInstall & "mymovies.exe.config")
        Assert.Equal("", objCollection.MountISOFile(strMovies & "Image/film.iso"))
        Threading.Thread.Sleep(1000)

        ' The False argument lets the delete succeed when the key is absent; without the class key
        ' the player is reported not found.
        Registry.ClassesRoot.DeleteSubKeyTree("TheaterTek.playback", False)
        Assert.Equal("TheaterTek was not found. Please check that it is installed.", objCollection.StartTheaterTek(strMovies & "One/film.wmv"))
        ' With the player registered the call gets as far as Minimize, whose keybd_event (user32)
        ' is not to be had here, so the player is not started.
        Registry.ClassesRoot.CreateSubKey("TheaterTek.playback\shell\open\command").SetValue("", strInstall & "player.sh %1")
        Assert.ThrowsAny(Of Exception)(Sub() objCollection.StartTheaterTek(strMovies & "One/film.wmv"))
        Assert.False(File.Exists(strInstall & "player.sh.log"))
        ' The value is returned as the text "False".
        Assert.Equal("False", objCollection.AlwaysOnTopEnabled())
    End Sub

    <Fact>
    Public Sub RegistersPlaybackAndListsExtenders()
        ' Creates the base key so registration has a parent; Close releases the handle at once.
        Registry.LocalMachine.CreateSubKey(MediaCenter).Close()
        objCollection.RegisterPlayback()
        Dim objHandler As RegistryKey = Registry.LocalMachine.OpenSubKey(MediaCenter & "\AutoPlayHandlers\Handlers\MyMovies")
        ' The handler's action is the localized "Play movie", and InvokeMCL points to the .mcl
        ' file in the install.
        Assert.Equal({"Play movie", strInstall & "mymovies.mcl"}, {objHandler.GetValue("Action"), objHandler.GetValue("InvokeMCL")})
        ' Registration also adds an empty MyMovies value under the DVD arrival handler.
        Assert.Equal("", Registry.LocalMachine.OpenSubKey(MediaCenter & "\AutoPlayHandlers\EventHandlers\PlayDVDMovieOnArrival").GetValue("MyMovies"))
        objCollection.UnregisterPlayback()
        Assert.Null(Registry.LocalMachine.OpenSubKey(MediaCenter & "\AutoPlayHandlers\Handlers\MyMovies"))
        ' Unregistration removes the value but keeps the VCD arrival key, so GetValue on it
        ' returns Nothing.
        Assert.Null(Registry.LocalMachine.OpenSubKey(MediaCenter & "\AutoPlayHandlers\EventHandlers\PlayVCDMovieOnArrival").GetValue("MyMovies"))

        Dim objDevice As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Microsoft\MediaCenterPeripheral\DeviceTable\Dev1")
        objDevice.SetValue("DvcFN", "Living room")
        objDevice.SetValue("DvcUserAcct", "Mcx1")
        ' Each device under DeviceTable contributes its DvcFN and DvcUserAcct as a quoted pair in
        ' a JavaScript Array literal.
        Assert.Equal("new Array('Living room','Mcx1')", objCollection.GetExtenderDevices())
    End Sub
End Class

' Managing the collection from the AddMovie form: a cover from disk, the actor list, adding,
' editing and deleting a title.
Imports System.Linq
Imports System.Reflection

''' <summary>
''' Adds, edits and deletes titles on the AddMovie form, then checks the outcome in the form, in the
''' install's database (read back through Sql) and in its Covers and Photos folders. Inputs come
''' from NewCover, which writes a blank 300 by 420 JPEG, and from SeedTitles, which inserts two
''' titles straight into the database. File, folder and input dialogs are answered in order by an
''' Answers queue, and message boxes by Dialogs. Each Answers object is disposed right after the
''' clicks it serves, so its timer cannot answer a later dialog. Values needed after the form
''' closes, such as combo box items or collected messages, are copied into locals inside the action,
''' because RunMain closes the form before returning.
''' </summary>
Public Class ManageTests
    ' Writes a 300x420 JPEG as <new folder>/<strFolder>/cover.jpg and returns its path.
    Private Shared Function NewCover(ByVal strFolder As String) As String
        ' The GUID folder makes each call's path unique, so repeated calls with the same name
        ' never collide. The cover's parent folder is named strFolder, which the form can suggest
        ' as search text.
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), strFolder, "cover.jpg")
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        Using objBitmap As New Drawing.Bitmap(300, 420)
            objBitmap.Save(strFile, Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Return strFile
    End Function

    Private Shared Function Covers(ByVal strInstall As String) As String()
        ' Only the names are kept, and they are sorted so that comparisons do not depend on the
        ' order the file system returns. For an id of 7, the four cover files sort as 7.jpg,
        ' onl7.jpg, out7.jpg and tmb7.jpg.
        Dim aryNames As String() = Array.ConvertAll(Directory.GetFiles(strInstall & "Covers"), Function(s) Path.GetFileName(s))
        Array.Sort(aryNames)
        Return aryNames
    End Function

    <Fact>
    Public Sub SelectsACoverFromDiskAndSuggestsItsFolder()
        NewInstall()
        Dim strCover As String = NewCover("Alien")
        RunMain(Sub(frm)
                    ' Two answers are queued, one for the file dialog opened by each of the two
                    ' clicks.
                    Using New Answers(strCover, strCover)
                        frm.btnSelectCover.PerformClick()
                        Assert.Equal(New Drawing.Size(300, 420), frm.picCover.Image.Size)
                        ' With the search box empty, the first pick fills it with the name of the
                        ' cover's folder.
                        Assert.Equal("Alien", frm.txtSearch.Text)
                        frm.txtSearch.Text = "typed"
                        frm.btnSelectCover.PerformClick()
                        ' The second pick leaves a search text that was already typed alone.
                        Assert.Equal("typed", frm.txtSearch.Text)
                    End Using
                End Sub)
    End Sub

    <Fact>
    Public Sub EditsTheActorList()
        NewInstall()
        RunMain(Sub(frm)
                    Using objDialogs As New Dialogs
                        ' The third name is empty, so it is refused with the first expected
                        ' message and nothing is added.
                        For Each strActor As String In {"Sigourney Weaver", "Tom Skerritt", ""}
                            frm.txtActor.Text = strActor
                            frm.btnAddEditActor.PerformClick()
                        Next
                        ' Selecting an actor copies the name into txtActor, and the button then
                        ' edits that entry in place instead of adding a new one.
                        frm.lstActors.SelectedIndex = 0
                        Assert.Equal("Sigourney Weaver", frm.txtActor.Text)
                        frm.txtActor.Text = "Sigourney A. Weaver"
                        frm.btnAddEditActor.PerformClick()
                        ' Removing right after the edit finds no actor selected, as the second
                        ' expected message shows. The other actor is removed only after index 1 is
                        ' selected.
                        frm.btnRemove.PerformClick()
                        frm.lstActors.SelectedIndex = 1
                        frm.btnRemove.PerformClick()
                        Assert.Equal({"Sigourney A. Weaver"}, frm.lstActors.Items.Cast(Of String)())
                        Assert.Equal({"Please enter an actor name.", "Please select an actor to remove."}, objDialogs.Messages)
                    End Using
                End Sub)
    End Sub

    ' Fills the add form with a cover, a genre, a director, a year and two actors.
    Private Shared Sub FillTitle(ByVal frm As mymovies.AddMovie, ByVal strTitle As String, ByVal strCover As String)
        ' The Answers object is disposed right after the click, so its timer has stopped before
        ' the caller's next dialog opens.
        Using New Answers(strCover)
            frm.btnSelectCover.PerformClick()
        End Using
        frm.txtLocalTitle.Text = strTitle
        frm.txtGenre.Text = "Horror"
        frm.txtDirector.Text = "Ridley Scott"
        frm.txtProductionYear.Text = "1979"
        For Each strActor As String In {"Sigourney Weaver", "Tom Skerritt"}
            frm.txtActor.Text = strActor
            frm.btnAddEditActor.PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub AddsATitleOnlineWithItsFolderCoversAndPhotos()
        Dim strInstall As String = NewInstall()
        Dim strCover As String = NewCover("Harbour")
        ' Only this cover's folder is used, as the answer to the folder dialog that adding an
        ' online title opens.
        Dim strFolder As String = Path.GetDirectoryName(NewCover("Video"))
        Dim aryTitles As New List(Of String)
        RunMain(Sub(frm)
                    frm.cmbLanguage.SelectedItem = "English"
                    frm.txtSearch.Text = "silent harbour"
                    frm.btnSearch.PerformClick()
                    ' Loading the first result brings in two actors with their characters. A third
                    ' actor, typed by hand, follows with no character.
                    frm.lstResults.SelectedIndex = 0
                    frm.txtActor.Text = "Tom Becker"
                    frm.btnAddEditActor.PerformClick()
                    Using New Answers(strCover, strFolder)
                        frm.btnSelectCover.PerformClick()
                        frm.btnAddTitle.PerformClick()
                    End Using
                    ' The items are copied inside the action because RunMain closes the form
                    ' before it returns.
                    aryTitles.AddRange(frm.cmbMovies.Items.Cast(Of String)())
                End Sub)
        Assert.Equal({"The Silent Harbour"}, aryTitles)
        Dim strRow As String = Sql(strInstall, "SELECT nvcLocalTitle, nvcFolder, nvcCover, intCoverWidth, intCoverHeight, bitOnline, intProductionYear, g.nvcName, d.nvcName, d.nvcImage, c.nvcName FROM tblTitles t, tblGenres g, tblDirectors d, tblCertifications c WHERE g.intID = t.intGenre AND d.intID = t.intDirector AND c.intID = t.intCertification;")
        ' The third column, nvcCover, holds the name the program generated for the cover files;
        ' the later checks build file names from it.
        Dim strId As String = strRow.Split("|"c)(2)
        ' The cover size comes from the chosen file, and bitOnline is stored as -1 for an online
        ' title. The director's photo path is built under Photos with a backslash.
        Assert.Equal("The Silent Harbour|" & strFolder & "|" & strId & "|300|420|-1|1997|Drama|Ingrid Holm|" & strInstall & "Photos\Director1.jpg|PG-13", strRow)
        Assert.Equal({strId & ".jpg", "onl" & strId & ".jpg", "out" & strId & ".jpg", "tmb" & strId & ".jpg"}, Covers(strInstall))
        ' The condition intTitle = 1 relies on the new title being the first row in the fresh
        ' database. Looked-up actors get a photo (1), while the typed actor gets none (0) and an
        ' empty character.
        Assert.Equal("Anaïs Lefèvre|Élise Marchand|1" & vbLf & "Peter Lang|Captain Erik Sand|1" & vbLf & "Tom Becker||0", Sql(strInstall, "SELECT a.nvcName, ta.nvcCharacter, a.nvcImage IS NOT NULL FROM tblActors a, tblTitleActor ta WHERE ta.intActor = a.intID AND ta.intTitle = 1 ORDER BY a.nvcName;"))
        Assert.Equal({"Actor1.jpg", "Actor2.jpg", "Director1.jpg"}, Directory.GetFiles(strInstall & "Photos").Select(Function(s) Path.GetFileName(s)).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub AddsATitleOfflineWithItsDiscNumberAndCovers()
        Dim strInstall As String = NewInstall()
        Dim strCover As String = NewCover("Alien")
        Dim objMessages As List(Of String) = Nothing
        RunMain(Sub(frm)
                    Using objDialogs As New Dialogs
                        FillTitle(frm, "Alien", strCover)
                        ' The first title is online, so adding it opens the folder dialog, which
                        ' is answered with the cover's folder.
                        Using New Answers(Path.GetDirectoryName(strCover))
                            frm.btnAddTitle.PerformClick()
                        End Using
                        FillTitle(frm, "Aliens", strCover)
                        frm.txtDVDRelease.Text = "18/07/1986"
                        frm.rbtOffline.Checked = True
                        ' The three answers serve three prompts for the disc number. The empty
                        ' answer shows no message, "two" shows the number message, and "2" adds
                        ' the title.
                        Using New Answers("", "two", "2")
                            For i As Integer = 1 To 3
                                frm.btnAddTitle.PerformClick()
                            Next
                        End Using
                        ' The form is cleared after a successful add, so this click finds an empty
                        ' local title.
                        frm.btnAddTitle.PerformClick()
                        objMessages = objDialogs.Messages
                    End Using
                End Sub)
        Assert.Equal({"The disc number must be a number.", "Please enter a local title."}, objMessages)
        Dim strRow As String = Sql(strInstall, "SELECT nvcFolder, nvcCover, intCoverWidth, bitOnline, intOfflineNumber, datDVDRelease FROM tblTitles WHERE nvcLocalTitle = 'Aliens';")
        Dim strId As String = strRow.Split("|"c)(1)
        ' For the offline title, the folder is empty, bitOnline is 0 and the disc number is 2. The
        ' day-first release date is stored empty here, unlike under fr-FR in
        ' EditsUpdatesAndCancelsATitle.
        Assert.Equal("|" & strId & "|300|0|2|", strRow)
        Assert.Contains("tmb" & strId & ".jpg", Covers(strInstall))
        ' There are eight files: four cover files for each of the two titles.
        Assert.Equal(8, Covers(strInstall).Length)
    End Sub

    ' A title "Alien" (R, 1979, rating 8) with its cover c1 in Covers, and "Aliens" in /tmp without one.
    Private Shared Function SeedTitles() As String
        Dim strInstall As String = NewInstall()
        ' Both titles use genre 1, which is the Horror row just inserted, and certification 5.
        ' Only the first title has a cover name and size; the second has a folder instead.
        Sql(strInstall, "INSERT INTO tblGenres (nvcName) VALUES ('Horror'); INSERT INTO tblTitles (nvcLocalTitle, nvcDirector, intGenre, intCertification, intProductionYear, intRating, intRuntime, intOfflineNumber, bitOnline, nvcCover, intCoverWidth, intCoverHeight, nvcFolder) VALUES ('Alien', 'Ridley Scott', 1, 5, 1979, 8, 117, 0, -1, 'c1', 300, 420, ''), ('Aliens', 'James Cameron', 1, 5, 1986, 8, 137, 0, -1, '', 0, 0, '/tmp');")
        For Each strPrefix As String In {"", "tmb", "onl", "out"}
            ' Each NewCover call creates its own folder, so the four copies are separate files
            ' that share one cover name under four prefixes.
            File.Copy(NewCover("c1"), strInstall & "Covers/" & strPrefix & "c1.jpg")
        Next
        Return strInstall
    End Function

    <Fact>
    Public Sub EditsUpdatesAndCancelsATitle()
        Dim strInstall As String = SeedTitles()
        ' Genre 0 matches no row, and the certification becomes NULL, for the second title only.
        Sql(strInstall, "UPDATE tblTitles SET intGenre = 0, intCertification = NULL WHERE intId = 2;")
        Dim strFolder As String = Path.GetDirectoryName(NewCover("Alien"))
        RunMain(Sub(frm)
                    ' Selecting a title switches the form to editing it, so the fields, the cover
                    ' and the button text all come from the database.
                    frm.cmbMovies.SelectedIndex = 0
                    Assert.Equal({"Alien", "1979", "8", "R", "Update title"}, {frm.txtLocalTitle.Text, frm.txtProductionYear.Text, frm.txtRating.Text, frm.cmbMPAARating.Text, frm.btnAddTitle.Text})
                    Assert.Equal(New Drawing.Size(300, 420), frm.picCover.Image.Size)
                    frm.txtLocalTitle.Text = "Alien (Director's Cut)"
                    frm.txtRating.Text = "9"
                    ' A French user types the release date day first.
                    frm.txtDVDRelease.Text = "18/07/1986"
                    Dim objCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                    ' The culture is switched only around the update. The day-first date is
                    ' therefore read as 18 July 1986, and the previous culture is restored
                    ' afterwards.
                    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("fr-FR")
                    Using New Answers(strFolder)
                        frm.btnAddTitle.PerformClick()
                    End Using
                    Threading.Thread.CurrentThread.CurrentCulture = objCulture
                    Assert.Equal({"Alien (Director's Cut)", "Aliens"}, frm.cmbMovies.Items.Cast(Of String)())
                    ' An update clears the form.
                    Assert.Equal("", frm.txtLocalTitle.Text)
                    frm.cmbMovies.SelectedIndex = 0
                    frm.cmbMovies.SelectedIndex = 1
                    ' The missing genre row and the NULL certification show as an empty genre and
                    ' Unrated.
                    Assert.Equal({"Aliens", "", "Unrated"}, {frm.txtLocalTitle.Text, frm.txtGenre.Text, frm.cmbMPAARating.Text})
                    frm.rbtOffline.Checked = True
                    ' An offline title asks only for its disc number and opens no folder dialog,
                    ' so a single answer is enough.
                    Using New Answers("4")
                        frm.btnAddTitle.PerformClick()
                    End Using
                    frm.cmbMovies.SelectedIndex = 0
                    ' Cancel leaves edit mode: the fields and cover are cleared, the button reads
                    ' Add title again, and Cancel is disabled.
                    frm.btnCancelEdit.PerformClick()
                    Assert.Equal({"", "", "Add title", "False"}, {frm.txtLocalTitle.Text, frm.txtDirector.Text, frm.btnAddTitle.Text, frm.btnCancelEdit.Enabled.ToString()})
                    Assert.Null(frm.picCover.Image)
                End Sub)
        Dim strRow As String = Sql(strInstall, "SELECT nvcLocalTitle, intRating, nvcFolder, intCertification, nvcCover FROM tblTitles WHERE intId = 1;")
        ' StartsWith is used because the cover name at the end is known only from the row; it is
        ' used below to look for its thumbnail file.
        Assert.StartsWith("Alien (Director's Cut)|9|" & strFolder & "|5|", strRow)
        Assert.Equal("1986-07-18 00:00:00", Sql(strInstall, "SELECT datDVDRelease FROM tblTitles WHERE intId = 1;"))
        Assert.Contains("tmb" & strRow.Split("|"c)(4) & ".jpg", Covers(strInstall))
        ' The second title is now offline, with its folder emptied, bitOnline at 0, a disc number
        ' of 4 and still no cover name.
        Assert.Equal("|0|4|", Sql(strInstall, "SELECT nvcFolder, bitOnline, intOfflineNumber, nvcCover FROM tblTitles WHERE intId = 2;"))
    End Sub

    ' The director's page of a French lookup has no headshot anchor, which the English layout looks for.
    <Fact>
    Public Sub UpdatesATitleWhoseNewDirectorPageHasNoHeadshot()
        Dim strInstall As String = SeedTitles()
        Dim strFolder As String = Path.GetDirectoryName(NewCover("Alien"))
        RunMain(Sub(frm)
                    Using New Dialogs
                        ' French details are loaded first. The language then returns to English
                        ' and the seeded title is selected for editing before the update.
                        frm.cmbLanguage.SelectedItem = "Français"
                        frm.txtSearch.Text = "port"
                        frm.btnSearch.PerformClick()
                        frm.lstResults.SelectedIndex = 0
                        frm.cmbLanguage.SelectedItem = "English"
                        frm.cmbMovies.SelectedIndex = 0
                        Using New Answers(strFolder)
                            frm.btnAddTitle.PerformClick()
                        End Using
                    End Using
                End Sub)
        ' Only the seeded title's director is stored, and with an empty image path.
        Assert.Equal("Ridley Scott|", Sql(strInstall, "SELECT nvcName, nvcImage FROM tblDirectors;"))
        Assert.Equal("Alien|" & strFolder, Sql(strInstall, "SELECT nvcLocalTitle, nvcFolder FROM tblTitles WHERE intId = 1;"))
    End Sub

    <Fact>
    Public Sub DeletesATitleItsLinksLoneActorsAndCovers()
        Dim strInstall As String = SeedTitles()
        ' The first actor plays in both titles, the second only in the first title, and the third
        ' only in the second title.
        Sql(strInstall, "INSERT INTO tblActors (nvcName) VALUES ('Sigourney Weaver'), ('Tom Skerritt'), ('Michael Biehn'); INSERT INTO tblTitleActor (intTitle, intActor) VALUES (1, 1), (1, 2), (2, 1), (2, 3);")
        Dim objMessages As List(Of String) = Nothing
        RunMain(Sub(frm)
                    Using objDialogs As New Dialogs
                        frm.cmbMovies.SelectedIndex = 0
                        ' Deleting asks for confirmation. Dialogs answers Yes, and that question
                        ' is the one message expected below.
                        frm.btnDeleteTitle.PerformClick()
                        objMessages = objDialogs.Messages
                    End Using
                    Assert.Equal({"Aliens"}, frm.cmbMovies.Items.Cast(Of String)())
                End Sub)
        Assert.Equal({"Do you really want to delete Alien?"}, objMessages)
        Assert.Equal("Aliens", Sql(strInstall, "SELECT nvcLocalTitle FROM tblTitles;"))
        ' Only the second title's links remain.
        Assert.Equal("2|1" & vbLf & "2|3", Sql(strInstall, "SELECT intTitle, intActor FROM tblTitleActor ORDER BY intActor;"))
        ' The actor who appeared only in the deleted title is removed, while the shared actor and
        ' the other title's actor stay.
        Assert.Equal("Michael Biehn" & vbLf & "Sigourney Weaver", Sql(strInstall, "SELECT nvcName FROM tblActors ORDER BY nvcName;"))
        ' All four c1 cover files are deleted along with the title.
        Assert.Empty(Covers(strInstall))
    End Sub

    <Fact>
    Public Sub DeletesATitleWithoutACoverName()
        Dim strInstall As String = SeedTitles()
        ' The second title's cover name becomes NULL rather than an empty string, and deleting
        ' that title must still succeed.
        Sql(strInstall, "UPDATE tblTitles SET nvcCover = NULL WHERE intId = 2;")
        RunMain(Sub(frm)
                    Using New Dialogs
                        frm.cmbMovies.SelectedIndex = 1
                        frm.btnDeleteTitle.PerformClick()
                    End Using
                    Assert.Equal({"Alien"}, frm.cmbMovies.Items.Cast(Of String)())
                End Sub)
        Assert.Equal("Alien", Sql(strInstall, "SELECT nvcLocalTitle FROM tblTitles;"))
    End Sub
End Class

Imports System.Drawing
Imports System.Reflection
Imports System.Linq

''' <summary>
''' Drives the main form to check two things: the collection import from an XML export, and the
''' database upgrade that runs when the form starts. Dvd builds export entries, Jpeg writes blank
''' images of chosen sizes, and Covers and TitleCovers compare the cover files on disk with those
''' the titles reference. Each case makes its own install. RunMain runs the form with a callback,
''' and assertions inside the callback see the state while the form is open. Dialogs collects the
''' messages shown so they can be checked after the run.
''' </summary>
Public Class ImportUpgradeTests
    ''' <summary>
    ''' Lets the form's non-public fields be read by reflection.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>
    ''' Only the size matters: a blank bitmap saved as JPEG gives a file whose dimensions the import
    ''' and upgrade read back.
    ''' </summary>
    Private Shared Sub Jpeg(ByVal strFile As String, ByVal intWidth As Integer, ByVal intHeight As Integer)
        Using bmpNew As New Bitmap(intWidth, intHeight)
            bmpNew.Save(strFile, Imaging.ImageFormat.Jpeg)
        End Using
    End Sub

    ''' <summary>
    ''' The cast is passed as first name, last name and role triples. The director is split at
    ''' spaces, so "Ingrid Holm" gives Ingrid and Holm and a name needs at least one space. Year,
    ''' release date and runtime are fixed for every entry.
    ''' </summary>
    Private Shared Function Dvd(ByVal strId As String, ByVal strTitle As String, ByVal strType As String, ByVal strRating As String, ByVal strDirector As String, ByVal strGenre As String, ByVal ParamArray aryCast As String()) As String
        Dim strActors As String = ""
        For i As Integer = 0 To aryCast.Length - 1 Step 3
            strActors &= "<Actor><FirstName>" & aryCast(i) & "</FirstName><LastName>" & aryCast(i + 1) & "</LastName><Role>" & aryCast(i + 2) & "</Role></Actor>"
        Next
        Return "<DVD><ID>" & strId & "</ID><Title>" & strTitle & "</Title><CollectionType>" & strType & "</CollectionType><Rating>" & strRating & "</Rating>" &
            "<Credits><Credit><CreditType>Direction</CreditType><FirstName>" & Split(strDirector)(0) & "</FirstName><LastName>" & Split(strDirector)(1) & "</LastName></Credit></Credits>" &
            "<ProductionYear>1997</ProductionYear><Released>2005-03-15</Released><RunningTime>98</RunningTime><Genres><Genre>" & strGenre & "</Genre></Genres><Actors>" & strActors & "</Actors></DVD>"
    End Function

    ' The files in Covers, and the four files (full size, thumbnail, online and offline) of each
    ' title's cover.
    Private Shared Function Covers(ByVal strInstall As String) As String()
        ' File names are sorted so the comparison with TitleCovers ignores directory order.
        Return Directory.GetFiles(strInstall & "Covers").Select(Function(s) Path.GetFileName(s)).OrderBy(Function(s) s).ToArray()
    End Function

    Private Shared Function TitleCovers(ByVal strInstall As String) As String()
        ' Each referenced cover yields four names: "hand" gives hand.jpg, onlhand.jpg, outhand.jpg
        ' and tmbhand.jpg. These are sorted to line up with Covers.
        Return Sql(strInstall, "SELECT nvcCover FROM tblTitles WHERE nvcCover <> '';").Split(vbLf).SelectMany(Function(c) {"", "onl", "out", "tmb"}.Select(Function(s) s & c & ".jpg")).OrderBy(Function(s) s).ToArray()
    End Function

    Private Shared Function Rows(ByVal strInstall As String, ByVal strSql As String) As String()
        ' One string per row, columns joined by |.
        Return Sql(strInstall, strSql).Split(vbLf)
    End Function

    <Fact>
    Public Sub ImportsOwnedDvdsAndRemovesWhatTheExportNoLongerHolds()
        Dim strInstall As String = NewInstall()
        Dim strProfiler As String = strInstall & "DVD Profiler"
        Directory.CreateDirectory(strProfiler & "/IMAGES")
        Directory.CreateDirectory(strProfiler & "/HEADSHOTS")
        Jpeg(strProfiler & "/IMAGES/0001f.jpg", 200, 280)
        Jpeg(strProfiler & "/IMAGES/0002f.jpg", 280, 200)
        Jpeg(strProfiler & "/HEADSHOTS/Peter Lang.jpg", 50, 70)
        ' A title entered by hand, with its cover files: the import leaves them alone.
        Sql(strInstall, "INSERT INTO tblTitles (nvcLocalTitle, nvcCover) VALUES ('Alien', 'hand');")
        For Each strPrefix As String In {"", "onl", "out", "tmb"}
            Jpeg(strInstall & "Covers/" & strPrefix & "hand.jpg", 10, 10)
        Next
        Dim strExport As String = strInstall & "export.xml"
        ' Its notes name a location without the closing bracket: the title is imported without a folder.
        Dim strOwned As String = Dvd("0001", "Brazil", "Owned", "15", "Ingrid Holm", "Drama", "Peter", "Lang", "Sam", "Anna", "Berg", "Jill").Replace("</DVD>", "<Notes>[ONLINELOCATION=""" & strInstall & "</Notes></DVD>")
        Dim strWished As String = Dvd("0003", "Wished", "Wish List", "G", "Ingrid Holm", "Drama", "Tom", "Becker", "Mads")
        ' Two owned titles plus a wish-list one, which is never imported. Ratings "15" and "11 år"
        ' show up below as R and PG-13.
        File.WriteAllText(strExport, "<Collection>" & strOwned & Dvd("0002", "Night Train", "Owned", "11 år", "Julien Moreau", "Thriller", "Peter", "Lang", "Conductor", "Tom", "Becker", "Guard") & strWished & "</Collection>")
        Const Titles As String = "SELECT nvcLocalTitle, nvcImportId, g.nvcName, nvcDirector, c.nvcName, intCoverWidth, intCoverHeight FROM tblTitles t LEFT JOIN tblGenres g ON g.intID = t.intGenre LEFT JOIN tblCertifications c ON c.intID = t.intCertification ORDER BY 1;"
        Const Cast As String = "SELECT t.nvcLocalTitle, a.nvcName, nvcCharacter FROM tblTitleActor ta, tblTitles t, tblActors a WHERE t.intId = ta.intTitle AND a.intID = ta.intActor ORDER BY 1, 2;"
        ' Both imports run within one form session, so the second import works on the rows the
        ' first wrote.
        RunMain(Sub(frm)
                    Using objDialogs As New Dialogs, objAnswers As New Answers(strExport, strProfiler, strExport, strProfiler)
                        frm.btnImport.PerformClick()
                        ' The hand-entered Alien keeps its empty fields. Each imported cover size
                        ' comes from the front image named by the id, e.g. 0001f.jpg at 200×280.
                        Assert.Equal({"Alien|||||0|0", "Brazil|0001|Drama|Ingrid Holm|R|200|280", "Night Train|0002|Thriller|Julien Moreau|PG-13|280|200"}, Rows(strInstall, Titles))
                        Assert.Equal({"Brazil|Anna Berg|Jill", "Brazil|Peter Lang|Sam", "Night Train|Peter Lang|Conductor", "Night Train|Tom Becker|Guard"}, Rows(strInstall, Cast))
                        Dim strId As String = Sql(strInstall, "SELECT intID FROM tblActors WHERE nvcName = 'Peter Lang';")
                        ' The headshot found under the actor's full name is stored as
                        ' Photos\Actor<id>.jpg with its 50×70 size; the file is checked below.
                        Assert.Equal(strInstall & "Photos\Actor" & strId & ".jpg|50|70", Sql(strInstall, "SELECT nvcImage, intImageWidth, intImageHeight FROM tblActors WHERE intID = " & strId & ";"))
                        Assert.Equal(New Size(50, 70), Image.FromFile(strInstall & "Photos/Actor" & strId & ".jpg").Size)
                        ' 12 files = three titles with covers (Alien, Brazil, Night Train) × four
                        ' files each.
                        Assert.Equal(12, Covers(strInstall).Length)
                        Assert.Equal(TitleCovers(strInstall), Covers(strInstall))

                        ' Night Train leaves the export: its title, its links, its cover files and
                        ' the actor only it had go.
                        File.WriteAllText(strExport, "<Collection>" & strOwned & strWished & "</Collection>")
                        frm.btnImport.PerformClick()
                    End Using
                End Sub)
        Assert.Equal({"Alien|||||0|0", "Brazil|0001|Drama|Ingrid Holm|R|200|280"}, Rows(strInstall, Titles))
        Assert.Equal({"Brazil|Anna Berg|Jill", "Brazil|Peter Lang|Sam"}, Rows(strInstall, Cast))
        ' Tom Becker was only in Night Train, so he is removed; Peter Lang stays through Brazil.
        Assert.Equal({"Anna Berg", "Peter Lang"}, Rows(strInstall, "SELECT nvcName FROM tblActors ORDER BY 1;"))
        ' 8 files = Alien and Brazil × four.
        Assert.Equal(8, Covers(strInstall).Length)
        Assert.Equal(TitleCovers(strInstall), Covers(strInstall))
        Dim xmlConfig As New Xml.XmlDocument
        xmlConfig.Load(strInstall & "mymovies.exe.config")
        ' The export file and folder chosen are saved in the config for the next import.
        Assert.Equal(strExport, xmlConfig.SelectSingleNode("//add[@key='DVDProfilerFile']/@value").Value)
        Assert.Equal(strProfiler, xmlConfig.SelectSingleNode("//add[@key='DVDProfilerPath']/@value").Value)
    End Sub

    <Fact>
    Public Sub AFolderWithoutImagesIsRefused()
        Dim strInstall As String = NewInstall()
        File.WriteAllText(strInstall & "export.xml", "<Collection>" & Dvd("0001", "Brazil", "Owned", "15", "Ingrid Holm", "Drama") & "</Collection>")
        Using objDialogs As New Dialogs
            RunMain(Sub(frm)
                        Using New Answers(strInstall & "export.xml", strInstall & "Photos")
                            frm.btnImport.PerformClick()
                        End Using
                    End Sub)
            ' A folder without the expected image folders is refused with this message, and
            ' nothing is imported.
            Assert.Equal({"The selected path is not a correct DVD Profiler install directory."}, objDialogs.Messages)
        End Using
        Assert.Equal("0", Sql(strInstall, "SELECT Count(*) FROM tblTitles;"))
    End Sub

    ' The tables of a database at version 0, as the first upgrade step finds them.
    Private Const Version0 As String = "CREATE TABLE tblTitles (intId INTEGER PRIMARY KEY, nvcLocalTitle TEXT COLLATE NOCASE, nvcOriginalTitle TEXT COLLATE NOCASE, ntxDescription TEXT COLLATE NOCASE, nvcDirector TEXT COLLATE NOCASE, intDirector INTEGER DEFAULT 0, intProductionYear INTEGER DEFAULT 0, datDVDRelease DATETIME, intRating INTEGER DEFAULT 0, intRuntime INTEGER DEFAULT 0, intGenre INTEGER DEFAULT 0, nvcFolder TEXT COLLATE NOCASE, nvcCover TEXT COLLATE NOCASE, intCoverWidth INTEGER DEFAULT 0, intCoverHeight INTEGER DEFAULT 0, nvcUrl TEXT COLLATE NOCASE, bitOnline BIT NOT NULL DEFAULT 0, intOfflineNumber INTEGER DEFAULT 0, bitWatched BIT NOT NULL DEFAULT 0);" &
        "CREATE TABLE tblGenres (intID INTEGER PRIMARY KEY, nvcName TEXT COLLATE NOCASE);" &
        "CREATE TABLE tblDirectors (intID INTEGER PRIMARY KEY, nvcName TEXT COLLATE NOCASE, nvcUrl TEXT COLLATE NOCASE, nvcImage TEXT COLLATE NOCASE, nvcImageUrl TEXT COLLATE NOCASE, intImageWidth INTEGER DEFAULT 0, intImageHeight INTEGER DEFAULT 0);" &
        "CREATE TABLE tblActors (intID INTEGER PRIMARY KEY, nvcName TEXT COLLATE NOCASE, nvcUrl TEXT COLLATE NOCASE, nvcImage TEXT COLLATE NOCASE, nvcImageUrl TEXT COLLATE NOCASE, intImageWidth INTEGER DEFAULT 0, intImageHeight INTEGER DEFAULT 0);" &
        "CREATE TABLE tblTitleActor (intID INTEGER PRIMARY KEY, intTitle INTEGER DEFAULT 0, intActor INTEGER DEFAULT 0);"

    <Fact>
    Public Sub UpgradesAVersion0DatabaseOnTheFirstActivation()
        Dim strInstall As String = NewInstall()
        ' Deleting the database lets the Version0 script build the old schema from scratch.
        File.Delete(strInstall & "mymovies.mdb")
        Jpeg(strInstall & "Covers/harbour.jpg", 300, 400)
        ' In version 0 a cover is stored as a full path; after the upgrade it holds a generated
        ' name whose four files sit in Covers.
        Sql(strInstall, Version0 & "INSERT INTO tblTitles (nvcLocalTitle, nvcUrl, nvcCover) VALUES ('The Silent Harbour', 'http://www.imdb.com/title/tt1000001', '" & strInstall & "Covers/harbour.jpg'), ('Harbour Lights', 'http://www.imdb.com/title/tt1000003', '');" &
            "INSERT INTO tblDirectors (nvcName, nvcUrl) VALUES ('Ingrid Holm', 'http://www.imdb.com/name/nm2000001');" &
            "INSERT INTO tblActors (nvcName, nvcUrl) VALUES ('Peter Lang', 'http://www.imdb.com/name/nm2000002'), ('Anaïs Lefèvre', 'http://www.imdb.com/name/nm2000003'), ('Tom Becker', '');" &
            "INSERT INTO tblTitleActor (intTitle, intActor) VALUES (1, 1), (1, 2), (2, 1), (2, 3);")
        Using objDialogs As New Dialogs
            ' The upgrade has finished by the time the callback runs.
            RunMain(Sub(frm) Assert.Equal("9.0|0.0", Sql(strInstall, "SELECT intVersion, intAmountReached FROM tblDatabase;")))
            ' Ten messages in all: the first announces the trailer step, the eighth reports
            ' biographies and the last reports covers.
            Assert.Equal(10, objDialogs.Messages.Count)
            Assert.Equal("The database will now be upgraded with trailer addresses for all titles. This may take a while.", objDialogs.Messages(0))
            Assert.Equal("Biographies have been added.", objDialogs.Messages(7))
            Assert.Equal("Update of cover images finished.", objDialogs.Messages(9))
        End Using
        Dim strCover As String = Sql(strInstall, "SELECT nvcCover FROM tblTitles WHERE intId = 1;")
        ' Only The Silent Harbour gains a trailer, a PG-13 certification with its cause and a new
        ' cover. Harbour Lights ends up Unrated with no cover. Neither gets an import id.
        Assert.Equal({"Harbour Lights||Unrated|4.0|||", "The Silent Harbour|http://www.videodetective.net/video/40012.wmv|PG-13|3.0|Rated PG-13 for peril and brief language.|" & strCover & "|"},
                     Rows(strInstall, "SELECT nvcLocalTitle, nvcTrailerUrl, c.nvcName, intSort, nvcCertificationCause, nvcCover, nvcImportId FROM tblTitles t, tblCertifications c WHERE c.intID = t.intCertification ORDER BY 1;"))
        Assert.Equal(TitleCovers(strInstall), Covers(strInstall))
        ' The thumbnail keeps the aspect ratio at width 100: 400 × 100 / 300 = 133.3, stored as
        ' 133.
        Assert.Equal(New Size(100, 133), Image.FromFile(strInstall & "Covers/tmb" & strCover & ".jpg").Size)
        ' Characters are filled per link in tblTitleActor order.
        Assert.Equal({"Captain Erik Sand", "Élise Marchand", "Olaf Berg", "Mads"}, Rows(strInstall, "SELECT nvcCharacter FROM tblTitleActor ORDER BY intID;"))
        ' Tom Becker has no URL and is left out by the WHERE. rtrim strips the trailing CR and LF
        ' the upgrade leaves.
        Assert.Equal({"Ingrid Holm, born in Aarhus in 1950, made television documentaries before her first feature.", "Peter Lang trained at the Royal Danish Theatre and has played in forty films.", "Anaïs Lefèvre grew up in Lyon and began on the stage."},
                     Rows(strInstall, "SELECT rtrim(ntxBiography, char(13, 10)) FROM tblDirectors UNION ALL SELECT rtrim(ntxBiography, char(13, 10)) FROM tblActors WHERE nvcUrl <> '';"))
        ' Columns and the table added by the upgrade exist but hold no data.
        Assert.Equal("0|0|0|0", Sql(strInstall, "SELECT (SELECT Count(*) FROM tblLoaners), Count(nvcTagLine), Count(intLenter), Count(nvcImportGuid) FROM tblTitles;"))
    End Sub

    <Fact>
    Public Sub UpgradesATitleLookedUpInFrench()
        Dim strInstall As String = NewInstall()
        ' Neither page has a cast list to read characters from, and the second one's rating has no cause after it.
        Sql(strInstall, "UPDATE tblDatabase SET intVersion = 3; INSERT INTO tblTitles (nvcLocalTitle, nvcUrl, nvcCover) VALUES ('Le Port silencieux', 'http://www.allocine.fr/film/fichefilm_gen_cfilm=7001.html', ''), ('The Quiet Orchard', 'http://www.imdb.com/title/tt1017001', '');")
        Using objDialogs As New Dialogs
            RunMain(Sub(frm) Assert.Equal("9|0", Sql(strInstall, "SELECT intVersion, intAmountReached FROM tblDatabase;")))
            Assert.Equal("Update of cover images finished.", objDialogs.Messages.Last())
        End Using
        ' The French page yields Unrated; the other page yields R.
        Assert.Equal({"Le Port silencieux|Unrated", "The Quiet Orchard|R"}, Rows(strInstall, "SELECT nvcLocalTitle, c.nvcName FROM tblTitles t, tblCertifications c WHERE c.intID = t.intCertification ORDER BY 1;"))
    End Sub

    <Fact>
    Public Sub ResumesAnInterruptedCoverUpdate()
        Dim strInstall As String = NewInstall()
        ' The interrupted run had converted the first title (its files are in NewCovers) but not the second.
        Directory.CreateDirectory(strInstall & "NewCovers")
        Dim strGuid As String = Guid.NewGuid().ToString()
        For Each strPrefix As String In {"", "onl", "out", "tmb"}
            Jpeg(strInstall & "NewCovers/" & strPrefix & strGuid & ".jpg", 100, 133)
        Next
        Jpeg(strInstall & "Covers/brazil.jpg", 300, 400)
        Jpeg(strInstall & "Covers/harbour.jpg", 300, 400)
        ' Starting at version 6, Brazil already holds a converted name while The Silent Harbour
        ' still holds a path.
        Sql(strInstall, "UPDATE tblDatabase SET intVersion = 6; INSERT INTO tblTitles (nvcLocalTitle, nvcCover) VALUES ('Brazil', '" & strGuid & "'), ('The Silent Harbour', '" & strInstall & "Covers/harbour.jpg');")
        Using New Dialogs
            RunMain(Sub(frm) Assert.Equal("9", Sql(strInstall, "SELECT intVersion FROM tblDatabase;")))
        End Using
        ' The converted title keeps its name, so its files are not converted again.
        Assert.Equal(strGuid, Sql(strInstall, "SELECT nvcCover FROM tblTitles WHERE nvcLocalTitle = 'Brazil';"))
        ' 8 files = the two titles × four.
        Assert.Equal(8, Covers(strInstall).Length)
        Assert.Equal(TitleCovers(strInstall), Covers(strInstall))
    End Sub

    <Fact>
    Public Sub LeavesACurrentDatabaseAlone()
        Dim strInstall As String = NewInstall()
        Sql(strInstall, "INSERT INTO tblTitles (nvcLocalTitle, nvcUrl, nvcCover) VALUES ('The Silent Harbour', 'http://www.imdb.com/title/tt1000001', 'harbour');")
        Dim strBefore As String = Sql(strInstall, ".dump")
        Using objDialogs As New Dialogs
            ' On a current database the first-load flag stays False.
            RunMain(Sub(frm) Assert.False(frm.GetType().GetField("bolFirstLoad", Flags).GetValue(frm)))
            ' No dialog is shown for a current database.
            Assert.Empty(objDialogs.Messages)
        End Using
        ' The dump is unchanged, so the start-up writes nothing to the database.
        Assert.Equal(strBefore, Sql(strInstall, ".dump"))
    End Sub
End Class

' Online lookups from the AddMovie form against the lookup web sites' stand-in: search and load
' details per language, the too-short search, and importing a cover through the ImportCover dialog.
Imports System.Linq
Imports System.Reflection

''' <summary>
''' Drives the AddMovie form through online searches in each language and checks what ends up in its
''' fields, its actor list and its private character and biography arrays. Each test builds a fresh
''' install with NewInstall and then runs the form through RunMain, usually wrapped by Run so that a
''' Dialogs timer answers message boxes. The assertions run inside the action, on the form's own
''' message loop, before RunMain closes the form. Loaded flattens the form into one string so that a
''' whole lookup result is compared in a single assertion, and the shared constants hold the pieces
''' that recur across languages. Modal dialogs such as ImportCover are driven by a Timer that is
''' started before the click that opens them.
''' </summary>
Public Class LookupTests
    ''' <summary>
    ''' Reads a non-public instance field of the form by reflection. If the name is misspelt,
    ''' GetField returns Nothing and GetValue then throws NullReferenceException.
    ''' </summary>
    Private Shared Function Field(ByVal frm As mymovies.AddMovie, ByVal strName As String) As Object
        Return GetType(mymovies.AddMovie).GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
    End Function

    ' The loaded fields, "|" between them, then one line per actor: name|character|biography
    ' (a biography from IMDb keeps the line break of its closing paragraph).
    Private Shared Function Loaded(ByVal frm As mymovies.AddMovie) As String
        ' Joins fifteen values in the form's layout order. The director biography is trimmed only
        ' at its end, so any inner line breaks still have to match. The call on the field's value
        ' is late-bound, because Field returns Object.
        Dim strLoaded As String = String.Join("|", frm.txtLocalTitle.Text, frm.txtOriginalTitle.Text, frm.txtProductionYear.Text, frm.txtDVDRelease.Text, frm.txtGenre.Text, frm.txtRating.Text, frm.txtRuntime.Text, frm.txtTagLine.Text, frm.txtDescription.Text, frm.cmbMPAARating.Text, frm.txtMPAARatingCause.Text, frm.txtTrailerUrl.Text, frm.txtUrl.Text, frm.txtDirector.Text, Field(frm, "strDirectorBiography").TrimEnd())
        For i As Integer = 0 To frm.lstActors.Items.Count - 1
            ' Both private arrays are indexed by list position, so each must hold at least as many
            ' entries as lstActors. With two actors, the result gains two lines after the fields,
            ' each in the form name|character|biography.
            strLoaded &= vbLf & String.Join("|", frm.lstActors.Items(i), Field(frm, "aryActorCharacters")(i), Field(frm, "aryActorBiographys")(i).TrimEnd())
        Next
        Return strLoaded
    End Function

    ' RunMain with the message boxes answered, so that a failed lookup's message fails the test
    ' instead of waiting.
    Private Shared Sub Run(ByVal objAction As Action(Of mymovies.AddMovie))
        ' Dialogs is disposed only after RunMain has returned. Its timer therefore answers every
        ' box shown while the form is open, and stops afterwards.
        Using New Dialogs
            RunMain(objAction)
        End Using
    End Sub

    Private Shared Sub Search(ByVal frm As mymovies.AddMovie, ByVal strLanguage As String, ByVal strText As String)
        ' The language is chosen first because the search reads it when the button is clicked.
        ' Callers assert straight after, so the results and loaded fields must be in place when
        ' PerformClick returns.
        frm.cmbLanguage.SelectedItem = strLanguage
        frm.txtSearch.Text = strText
        frm.btnSearch.PerformClick()
    End Sub

    ''' <summary>
    ''' Holm starts with "|" because, in the expected strings, it follows the URL field directly and
    ''' supplies the director and the director biography, which are the last two fields of Loaded.
    ''' Lefevre is a whole actor line.
    ''' </summary>
    Private Const Holm As String = "|Ingrid Holm|Ingrid Holm, born in Aarhus in 1950, made television documentaries before her first feature."
    Private Const Plot As String = "A harbour master on a small island hides the truth about the night a ferry sank."
    Private Const Lang As String = "Peter Lang trained at the Royal Danish Theatre and has played in forty films."
    Private Const Lefevre As String = "Anaïs Lefèvre|Élise Marchand|Anaïs Lefèvre grew up in Lyon and began on the stage."

    <Fact>
    Public Sub SearchesAndLoadsInEnglish()
        ' Each test starts from a fresh install, so titles or covers written by earlier tests
        ' cannot change the results.
        NewInstall()
        Run(Sub(frm)
                Search(frm, "English", "harbour")
                ' English hits are listed with their year in brackets.
                Assert.Equal({"The Silent Harbour (1997)", "Harbour Lights (2010)"}, frm.lstResults.Items.Cast(Of String)())
                ' Setting SelectedIndex loads the chosen title's details. The empty fourth field
                ' below is the DVD release date, which this page leaves unfilled.
                frm.lstResults.SelectedIndex = 0
                Assert.Equal("The Silent Harbour|The Silent Harbour|1997||Drama|7|124|Some secrets never surface.|" & Plot & "|PG-13|Rated PG-13 for peril and brief language.|http://www.videodetective.net/video/40012.wmv|http://www.imdb.com/title/tt1000001" & Holm & vbLf &
                             "Peter Lang|Captain Erik Sand|" & Lang & vbLf & Lefevre, Loaded(frm))
                ' Enter in the search box; the site answers the full title with the title's own page.
                frm.txtSearch.Text = "night train to lyon"
                ' OnKeyPress is protected, so it is invoked by reflection. ChrW(13) is the Enter
                ' key, which runs the search without the button.
                GetType(TextBox).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm.txtSearch, {New KeyPressEventArgs(ChrW(13))})
                Assert.Equal({"Night Train to Lyon"}, frm.lstResults.Items.Cast(Of String)())
                ' With a single hit, the details load at once, without any result being selected.
                Assert.Equal("Night Train to Lyon|2003|R|http://www.videodetective.net/video/40027.wmv", String.Join("|", frm.txtLocalTitle.Text, frm.txtProductionYear.Text, frm.cmbMPAARating.Text, frm.txtTrailerUrl.Text))
            End Sub)
    End Sub

    ' A title page without a year link, without a cast heading, and with nothing after the MPAA rating.
    <Fact>
    Public Sub LoadsAnEnglishPageWithoutYearCastOrRatingCause()
        NewInstall()
        Run(Sub(frm)
                Search(frm, "English", "the quiet orchard")
                ' On this page the year falls back to 0, the trailer URL stays empty and the
                ' rating cause is just "Rated R". No actor lines follow because there is no cast.
                Assert.Equal("The Quiet Orchard|The Quiet Orchard|0||Drama|6|101|Every tree remembers.|An old farmer teaches his granddaughter to graft apple trees.|R|Rated R||http://www.imdb.com/title/tt1017001|Julien Moreau|Julien Moreau wrote crime novels before directing thrillers.", Loaded(frm))
            End Sub)
    End Sub

    ' A French hit whose anchor has another class, and a Danish reply without hits (no results table).
    <Fact>
    Public Sub SearchesRepliesOfOtherMarkupOrWithoutHits()
        NewInstall()
        Run(Sub(frm)
                Search(frm, "Français", "silencieux")
                ' French hits carry no year. The Danish search that follows has to replace them,
                ' since an empty list is expected.
                Assert.Equal({"Le Port silencieux", "Le Verger silencieux"}, frm.lstResults.Items.Cast(Of String)())
                Search(frm, "Dansk", "casablanca")
                Assert.Empty(frm.lstResults.Items)
            End Sub)
    End Sub

    <Fact>
    Public Sub SearchesAndLoadsInDansk()
        NewInstall()
        Run(Sub(frm)
                Search(frm, "Dansk", "havn")
                Assert.Equal({"Den tavse havn", "Lys på havnen"}, frm.lstResults.Items.Cast(Of String)())
                frm.lstResults.SelectedIndex = 0
                ' The Danish page gives a local title that differs from the original one, a DVD
                ' release date in year-month-day form and no tag line. The director and cast match
                ' the English result.
                Assert.Equal("Den tavse havn|The Silent Harbour|1997|2005-03-15|Drama|7|124||" & Plot & "|PG-13|Rated PG-13 for peril and brief language.|http://www.videodetective.net/video/40012.wmv|http://www.imdb.com/title/tt1000001" & Holm & vbLf &
                             "Peter Lang|Captain Erik Sand|" & Lang & vbLf & Lefevre, Loaded(frm))
                ' Another result of the same list: its actors get their own biographies.
                frm.lstResults.SelectedIndex = 1
                ' EndsWith checks only the actor lines. The same first actor plays another
                ' character here, and the second actor and that actor's biography differ from the
                ' first result's.
                Assert.EndsWith(vbLf & "Peter Lang|Olaf Berg|" & Lang & vbLf & "Tom Becker|Mads|Tom Becker is a German character actor.", Loaded(frm))
                ' A single Danish hit loads straight into the form, as it does in English.
                Search(frm, "Dansk", "nattog")
                Assert.Equal("Nattog til Lyon", frm.txtLocalTitle.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub SearchesAndLoadsInFrancaisWithTheCover()
        NewInstall()
        Run(Sub(frm)
                Search(frm, "Français", "port")
                Assert.Equal({"Le Port silencieux", "Les Lumières du port"}, frm.lstResults.Items.Cast(Of String)())
                frm.lstResults.SelectedIndex = 0
                ' The French page puts the plot into the tag line as well, gives the genre in
                ' French and a rating of 8, shows Unrated with no cause and no trailer, and gives
                ' no character names.
                Assert.Equal("Le Port silencieux|The Silent Harbour|1997||Drame|8|124|" & Plot & "|" & Plot & "|Unrated|||http://www.allocine.fr/film/fichefilm_gen_cfilm=7001.html" & Holm & vbLf &
                             "Peter Lang||" & Lang & vbLf & "Anaïs Lefèvre||Anaïs Lefèvre grew up in Lyon and began on the stage.", Loaded(frm))
                ' The cover arrives with the French lookup, at a size of 100 by 140.
                Assert.Equal(New Drawing.Size(100, 140), frm.picCover.Image.Size)
                Search(frm, "Français", "lyon")
                Assert.Equal("Train de nuit pour Lyon", frm.txtLocalTitle.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub ShowsAMessageForASearchUnderTwoCharacters()
        NewInstall()
        Dim objMessages As List(Of String) = Nothing
        ' RunMain is called directly and Dialogs is opened inside the action, so only the boxes
        ' shown by these three searches are collected.
        RunMain(Sub(frm)
                    Using objDialogs As New Dialogs
                        For Each strLanguage As String In {"English", "Dansk", "Français"}
                            ' A one-character search shows the same message in every language,
                            ' once per search, which gives three equal texts.
                            Search(frm, strLanguage, "h")
                        Next
                        ' The list is still readable after Dialogs is disposed, because disposal
                        ' only stops the timer.
                        objMessages = objDialogs.Messages
                    End Using
                End Sub)
        Assert.Equal(Enumerable.Repeat("Please enter at least 2 characters to search.", 3), objMessages)
    End Sub

    <Fact>
    Public Sub ImportsACoverThroughTheDialog()
        NewInstall()
        Dim aryShown As New List(Of String)
        Dim objDialogCover As Drawing.Image = Nothing
        Run(Sub(frm)
                ' The dialog is modal: a timer drives it as the user would, then presses OK.
                Dim objTimer As New Timer With {.Interval = 100}
                AddHandler objTimer.Tick, Sub()
                                              For Each frmCover As mymovies.ImportCover In Application.OpenForms.OfType(Of mymovies.ImportCover)().ToArray()
                                                  ' The timer is stopped first, since the clicks below
                                                  ' pump messages and another tick would otherwise
                                                  ' drive the same dialog again. ToArray takes a
                                                  ' snapshot of OpenForms, which changes when the
                                                  ' dialog closes.
                                                  objTimer.Stop()
                                                  ' The first entry is the search text that the dialog
                                                  ' received from the main form.
                                                  aryShown.Add(frmCover.txtSearch.Text)
                                                  frmCover.txtSearch.Text = "harbour"
                                                  frmCover.btnSearch.PerformClick()
                                                  aryShown.AddRange(frmCover.lstResults.Items.Cast(Of String)())
                                                  ' Selecting the second result loads its picture,
                                                  ' which is kept so it can be compared with the main
                                                  ' form's cover after OK.
                                                  frmCover.lstResults.SelectedIndex = 1
                                                  objDialogCover = frmCover.picCover.Image
                                                  frmCover.btnOk.PerformClick()
                                              Next
                                          End Sub
                objTimer.Start()
                frm.cmbLanguage.SelectedItem = "English"
                frm.txtSearch.Text = "silent harbour"
                ' This click returns only after the timer handler has closed the dialog.
                frm.btnImportCover.PerformClick()
                objTimer.Dispose()
                Assert.Equal({"silent harbour", "The Silent Harbour", "Harbour Lights"}, aryShown)
                ' After OK, the main form takes over the dialog's search text and the very same
                ' Image object, which Assert.Same checks by reference rather than by size.
                Assert.Equal("harbour", frm.txtSearch.Text)
                Assert.NotNull(objDialogCover)
                Assert.Same(objDialogCover, frm.picCover.Image)
            End Sub)
    End Sub

    ' Pages of other shapes (stubs/Web/films.xml): a Danish page that links its film page by the
    ' older address Title?0100004, a film page with no cast section, a French synopsis with a bare
    ' "<"; in the cover dialog a store reply whose last marker has no detail link, and a large
    ' picture that cannot be downloaded.
    <Fact>
    Public Sub LoadsPagesOfOtherShapes()
        NewInstall()
        Const Keeper As String = "A lighthouse keeper logs every ship that passes his rock."
        Const Phare As String = "Le gardien d'un phare note chaque navire qui passe : certains hivers, < 5 en tout."
        Dim aryShown As New List(Of String)
        Dim objMessages As List(Of String) = Nothing
        RunMain(Sub(frm)
                    Using objDialogs As New Dialogs
                        Search(frm, "Dansk", "fyrt")
                        ' A single Danish hit loads directly. Its film page has no cast, so no
                        ' actor lines follow, and the director and biography, the last two fields,
                        ' are empty.
                        Assert.Equal("Fyrtårnet|The Lighthouse|1958|2006-05-10|Drama|6|80||" & Keeper & "|Unrated||http://www.videodetective.net/video/40044.wmv|http://www.imdb.com/title/tt0100004||", Loaded(frm))
                        Search(frm, "Français", "phare")
                        ' The bare "<" in the French synopsis is kept as it is, in both the tag
                        ' line and the description.
                        Assert.Equal("Le Phare|Fyrtårnet|1958||Drame|5|80|" & Phare & "|" & Phare & "|Unrated|||http://www.allocine.fr/film/fichefilm_gen_cfilm=7004.html||", Loaded(frm))
                        Dim objTimer As New Timer With {.Interval = 100}
                        AddHandler objTimer.Tick, Sub()
                                                      For Each frmCover As mymovies.ImportCover In Application.OpenForms.OfType(Of mymovies.ImportCover)().ToArray()
                                                          objTimer.Stop()
                                                          ' The Try keeps any exception inside the tick
                                                          ' handler and records its text in aryShown. Finally
                                                          ' always presses Cancel, so the modal dialog closes
                                                          ' and the click below returns.
                                                          Try
                                                              frmCover.txtSearch.Text = "lighthouse"
                                                              frmCover.btnSearch.PerformClick()
                                                              aryShown.AddRange(frmCover.lstResults.Items.Cast(Of String)())
                                                              frmCover.lstResults.SelectedIndex = 0
                                                              ' The only result's large picture cannot be
                                                              ' downloaded, so the picture box stays empty and a
                                                              ' message box is shown.
                                                              aryShown.Add(If(frmCover.picCover.Image Is Nothing, "no cover", "cover"))
                                                          Catch ex As Exception
                                                              aryShown.Add(ex.Message)
                                                          Finally
                                                              frmCover.btnCancel.PerformClick()
                                                          End Try
                                                      Next
                                                  End Sub
                        objTimer.Start()
                        frm.cmbLanguage.SelectedItem = "English"
                        frm.btnImportCover.PerformClick()
                        objTimer.Dispose()
                        objMessages = objDialogs.Messages
                    End Using
                End Sub)
        ' Exactly one result and no exception text are expected from the dialog.
        Assert.Equal({"The Lighthouse", "no cover"}, aryShown)
        ' The single message over the whole run concerns the missing large cover; the two lookups
        ' before it show none.
        Assert.Equal({"No large cover picture was found for this title."}, objMessages)
    End Sub
End Class

' Fills the AddMovie form with details for the film picked in lstResults by downloading and
' scraping a chain of web pages: the listing page for the selected id, the film page linked from
' it, that film's trailers page, a trailer redirect response, and the biography pages of the
' director and each listed actor. Every page is fetched synchronously through one WebClient,
' decoded with the default code page, and cut apart with InStr and Mid around fixed text markers
' and fixed offsets, so changes in the page markup shift the results. It relies on aryMovieIds
' being in the same order as lstResults. It writes form state shared with the rest of the class:
' the actor list box, the parallel actor URL, character and biography lists, and strDirectorUrl
' and strDirectorBiography. Most download failures are swallowed and leave defaults, and the text
' boxes are filled only at the end.
Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs wholly on the calling UI thread, so every download blocks; the Application.DoEvents
    ''' calls after each status change are what let lblStatus repaint between fetches.
    ''' </summary>
    Private Sub LoadDataDK()
        Dim intRuntime, intListCount As Integer

        ' SelectedIndex is -1 when no row is chosen; then nothing is fetched and the else branch
        ' only shows a message.
        If lstResults.SelectedIndex > -1 Then
            Dim bQuit As Boolean

            ' The four actor collections are cleared together because later code adds exactly one
            ' entry to each per actor, so one index links a name in lstActors to its URL,
            ' character and biography. If the fetch or parsing stops early they stay empty.
            lstActors.Items.Clear()
            aryActorUrls.Clear()
            aryActorCharacters.Clear()
            aryActorBiographys.Clear()

            lblStatus.Text = LocalizationString(10061)
            Application.DoEvents()

            Dim wcResult As New Net.WebClient
            Dim baData As Byte()
            Dim strResults As String

            strResults = ""

            Try
                ' The selected row index picks the id from aryMovieIds, so that list must hold the
                ' ids in the same order as the rows of lstResults.
                baData = wcResult.DownloadData("http://www.dvd-venner.dk/filminfo/film_fakta.asp?dvd_id=" & aryMovieIds.Item(lstResults.SelectedIndex))

                lblStatus.Text = LocalizationString(10059)
                Application.DoEvents()

                ' The bytes are decoded with the system default code page, not with any charset
                ' the page itself declares.
                strResults = System.Text.Encoding.Default.GetString(baData)
            Catch excError As Exception
                ' When anything in the Try throws, strResults stays empty, which skips all parsing
                ' below and leaves the text boxes holding their earlier values.
                MsgBox(LocalizationString(10131))
            End Try

            If strResults <> "" Then
                Dim intTitleStart, intTitleEnd As Integer
                Dim intProductionYear As Integer
                Dim intRatingStart, intRatingEnd As Integer
                Dim strTitle, strOrigTitle, strDescription, strYear, strDVDRelease, strGenre, strRating, strRuntime, strDirector, strMPAARating, strMPAARatingCause, strTrailerUrl As String
                Dim strImdbUrl As String

                'Get Title
                intTitleStart = InStr(InStr(strResults, "Dansk titel:"), strResults, "<b>") + 3
                ' The start computed just above skips the three characters of <b> after the label,
                ' and the title runs to the next </b>. Each field below follows the same steps:
                ' find the label, find the next opening marker after it, add a fixed offset, then
                ' take text up to a closing marker.
                intTitleEnd = InStr(intTitleStart, strResults, "</b>")
                strTitle = Mid(strResults, intTitleStart, intTitleEnd - intTitleStart)

                'Get Original Title
                intTitleStart = InStr(InStr(strResults, "Engelsk titel:"), strResults, "<p class=") + 14
                ' The start above lands 14 characters past the first '<p class=' after the label,
                ' five beyond that nine-character marker, and the text runs to the end of the
                ' cell.
                intTitleEnd = InStr(intTitleStart, strResults, "</td>")
                strOrigTitle = Mid(strResults, intTitleStart, intTitleEnd - intTitleStart)

                'Get Year
                intTitleStart = InStr(InStr(strResults, "Produceret:"), strResults, "<p class=") + 14
                intTitleEnd = InStr(intTitleStart, strResults, "<font")
                strYear = Mid(strResults, intTitleStart, intTitleEnd - intTitleStart)

                Try
                    ' A year that does not convert to a whole number, such as empty or non-digit
                    ' text, falls back to 0 in the catch.
                    intProductionYear = CType(strYear, Integer)
                Catch excError As Exception
                    intProductionYear = CType("0000", Integer)
                End Try

                'Get Release Year
                strDVDRelease = ""
                ' The label with (R2) is preferred; the plain label is read only when it is
                ' absent, and with neither strDVDRelease stays empty.
                If InStr(strResults, "DVD release (R2):") <> 0 Then
                    ' +16 moves two characters past the 14-character <p class="8p"> marker, and
                    ' the value ends at the next tag.
                    intTitleStart = InStr(InStr(strResults, "DVD release (R2):"), strResults, "<p class=""8p"">") + 16
                    intTitleEnd = InStr(intTitleStart, strResults, "<")
                    strDVDRelease = Mid(strResults, intTitleStart, intTitleEnd - intTitleStart)
                    strDVDRelease = Trim(strDVDRelease)

                    ' Both 'n/a' and '-' mean no value and become empty.
                    If strDVDRelease = "n/a" Then
                        strDVDRelease = ""
                    End If

                    If strDVDRelease = "-" Then
                        strDVDRelease = ""
                    End If

                    ' Only the first space-separated word is kept, dropping whatever follows it.
                    strDVDRelease = Split(strDVDRelease, " ")(0)
                ElseIf InStr(strResults, "DVD release:") <> 0 Then
                    intTitleStart = InStr(InStr(strResults, "DVD release:"), strResults, "<p class=""8p"">") + 16
                    intTitleEnd = InStr(intTitleStart, strResults, "<")
                    strDVDRelease = Mid(strResults, intTitleStart, intTitleEnd - intTitleStart)
                    strDVDRelease = Trim(strDVDRelease)

                    If strDVDRelease = "n/a" Then
                        strDVDRelease = ""
                    End If

                    If strDVDRelease = "-" Then
                        strDVDRelease = ""
                    End If

                    strDVDRelease = Split(strDVDRelease, " ")(0)
                End If

                'Get Genre
                intTitleStart = InStr(InStr(strResults, "Genre:"), strResults, "<p class=""8p"">") + 16
                ' The genre runs from two characters past the <p class="8p"> marker after 'Genre:'
                ' to the next <font tag.
                intTitleEnd = InStr(intTitleStart, strResults, "<font")
                strGenre = Mid(strResults, intTitleStart, intTitleEnd - intTitleStart)

                ' A page showing the zero-members phrase has no rating; otherwise the rating is
                ' the image name after 'Rating:', from 21 characters past src= up to .gif.
                If InStr(strResults, "(0  medlemmer har") <= 0 Then
                    'Get Rating
                    intRatingStart = InStr(InStr(strResults, "Rating:"), strResults, "src=") + 21
                    intRatingEnd = InStr(intRatingStart, strResults, ".gif")
                    strRating = Mid(strResults, intRatingStart, intRatingEnd - intRatingStart)
                Else
                    strRating = "-1"
                End If

                Try
                    ' The parsed rating is doubled and stored in the Integer intRatingStart, which
                    ' txtRating shows. Text '4' gives 8; the '-1' set for no votes converts and
                    ' gives -2, while -1 results only when the text does not convert.
                    intRatingStart = CType(strRating, Double) * 2
                Catch excError As Exception
                    intRatingStart = -1
                End Try

                'Get Url
                intTitleStart = InStr(InStr(strResults, "Mere info:"), strResults, "<p class") + 14

                intTitleEnd = InStr(intTitleStart, strResults, "</td>")

                strImdbUrl = Mid(strResults, intTitleStart, intTitleEnd - intTitleStart)

                If InStr(strImdbUrl, "http://") > 0 Then
                    ' +9 skips the seven characters of '<a href' plus the '="' after it, and the
                    ' address ends at the next double quote.
                    intTitleStart = InStr(strImdbUrl, "<a href") + 9
                    intTitleEnd = InStr(intTitleStart, strImdbUrl, """")
                    strImdbUrl = Mid(strImdbUrl, intTitleStart, intTitleEnd - intTitleStart)
                Else
                    ' Without a link the URL stays empty, which also skips every download and
                    ' parse in the block below.
                    strImdbUrl = ""
                End If

                'Get Description
                intTitleStart = InStr(InStr(InStr(strResults, "Mere info:"), strResults, "<div align=""right"">"), strResults, "</div>") + 7
                ' The start above is one character past the </div> closing the first right-aligned
                ' div after 'Mere info:', and the description runs to the next </td>.
                intTitleEnd = InStr(intTitleStart, strResults, "</td>")
                strDescription = Mid(strResults, intTitleStart, intTitleEnd - intTitleStart)
                ' Text containing FFFFFF is treated as no description.
                If InStr(strDescription, "FFFFFF") > 0 Then
                    strDescription = ""
                End If
                If InStr(strDescription, ":<br/>") > 0 Then
                    ' InStrRev searches back from the first ':<br/>' and finds the <br/> before
                    ' it, so the description is cut just before the line holding that colon label.
                    ' In 'Plot<br/>Cast:<br/>X' the ':<br/>' is at 14 and the earlier <br/> at 5,
                    ' leaving 'Plot'.
                    strDescription = Mid(strDescription, 1, InStrRev(strDescription, "<br/>", InStr(strDescription, ":<br/>")) - 1)
                End If

                ' These defaults stand whenever the film page cannot be fetched.
                intRuntime = 0
                strDirector = ""
                strTrailerUrl = ""
                strMPAARating = "Unrated"
                strMPAARatingCause = ""

                If strImdbUrl <> "" Then
                    lblStatus.Text = LocalizationString(10060)
                    Application.DoEvents()

                    Dim strMoviePage As String

                    strMoviePage = ""

                    Try
                        ' The link from the listing page is fetched as the film page; every later
                        ' value comes from it or from pages derived from it.
                        baData = wcResult.DownloadData(strImdbUrl)

                        lblStatus.Text = LocalizationString(10062)
                        Application.DoEvents()

                        strMoviePage = System.Text.Encoding.Default.GetString(baData)
                    Catch excError As Exception

                    End Try

                    ' A failed film-page fetch is ignored, so strMoviePage stays empty and the
                    ' defaults set above remain.
                    If strMoviePage <> "" Then
                        'Get Runtime
                        intTitleStart = InStr(strMoviePage, "Runtime:") + 13
                        ' intTitleEnd is one before 'min', so the first character read below is
                        ' two before 'min', passing over one separator.
                        intTitleEnd = InStr(intTitleStart, strMoviePage, "min") - 1

                        Dim strRuntimeTemp As String
                        Dim bDone As Boolean
                        Dim iCount As Integer

                        strRuntime = Mid(strMoviePage, intTitleStart, intTitleEnd - intTitleStart)
                        strRuntimeTemp = ""
                        bDone = False
                        iCount = 1
                        ' Walks backwards from there, prepending digits until a non-digit, for at
                        ' most 99 characters. For 'Runtime: 120 min' the reads are 0, 2 and 1,
                        ' giving '120'. With no digits strRuntimeTemp stays empty and intRuntime
                        ' keeps 0.
                        While Not bDone And iCount < 100
                            If IsNumeric(Mid(strMoviePage, intTitleEnd - iCount, 1)) Then
                                strRuntimeTemp = Mid(strMoviePage, intTitleEnd - iCount, 1) & strRuntimeTemp
                            Else
                                bDone = True
                            End If
                            iCount = iCount + 1
                        End While

                        If IsNumeric(strRuntimeTemp) Then
                            intRuntime = CType(strRuntimeTemp, Integer)
                        End If

                        'Get Parental Guidance
                        If InStr(strMoviePage, "/mpaa") > 0 Then
                            If InStr(InStr(strMoviePage, "/mpaa"), strMoviePage, "Rated ") > 0 Then
                                intTitleStart = InStr(InStr(strMoviePage, "/mpaa"), strMoviePage, "</b>") + 5
                                intTitleEnd = InStr(intTitleStart, strMoviePage, "<br>")

                                strMPAARatingCause = Mid(strMoviePage, intTitleStart, intTitleEnd - intTitleStart)
                                If strMPAARatingCause <> "" Then
                                    ' The rating is the word after 'Rated'; +6 passes 'Rated' and
                                    ' its space, so 'Rated R for violence' gives 'R'.
                                    intTitleStart = InStr(strMPAARatingCause, "Rated") + 6
                                    intTitleEnd = InStr(intTitleStart, strMPAARatingCause, " ")

                                    strMPAARating = Mid(strMPAARatingCause, intTitleStart, intTitleEnd - intTitleStart)
                                End If
                            End If
                        End If

                        ' When the text is not one of the five codes, the code after
                        ' 'List?certificates=USA' is tried instead: +22 passes the 21-character
                        ' marker and one separator, up to the next &.
                        If strMPAARating <> "G" And strMPAARating <> "PG" And strMPAARating <> "PG-13" And strMPAARating <> "R" And strMPAARating <> "NC-17" Then
                            If InStr(strMoviePage, "List?certificates=USA") > 0 Then
                                intTitleStart = InStr(strMoviePage, "List?certificates=USA") + 22
                                intTitleEnd = InStr(intTitleStart, strMoviePage, "&")

                                strMPAARating = Mid(strMoviePage, intTitleStart, intTitleEnd - intTitleStart)
                            End If
                        End If

                        ' Anything still not one of the five codes becomes Unrated, so
                        ' SetMPAARating only ever receives one of six values.
                        If strMPAARating <> "G" And strMPAARating <> "PG" And strMPAARating <> "PG-13" And strMPAARating <> "R" And strMPAARating <> "NC-17" Then
                            strMPAARating = "Unrated"
                        End If

                        If InStr(strImdbUrl, "?") > 0 Then
                            Dim intImdbId As Integer

                            ' The numeric id after '?' is rebuilt into a title URL with 'tt' and
                            ' the id padded to seven digits, so 133093 becomes tt0133093; both the
                            ' trailers request and the displayed URL use this form.
                            intImdbId = CType(Mid(strImdbUrl, InStr(strImdbUrl, "?") + 1), Integer)

                            strImdbUrl = "http://www.imdb.com/title/tt" & Format(intImdbId, "0000000")
                        End If

                        Dim strTrailersPage As String

                        strTrailersPage = ""
                        Try
                            ' The trailers page is the title URL plus /trailers; a failure leaves
                            ' strTrailersPage empty and the trailer URL blank.
                            baData = wcResult.DownloadData(strImdbUrl & "/trailers")

                            lblStatus.Text = LocalizationString(10063)
                            Application.DoEvents()

                            strTrailersPage = System.Text.Encoding.Default.GetString(baData)
                        Catch excError As Exception
                        End Try

                        If strTrailersPage <> "" Then
                            If InStr(strTrailersPage, "http://videodetective.com/home.asp?PublishedID=") > 0 Then
                                Dim intVDUrlStart, iPublicID As Integer
                                Dim strVDUrl, strVDScriptUrl, strTrailerPage As String

                                ' The first published-id link is cut at its closing quote, and the
                                ' id is the text after its first '=' up to '&', or to the end when
                                ' there is none. '...PublishedID=123&x' gives 123.
                                intVDUrlStart = InStr(strTrailersPage, "http://videodetective.com/home.asp?PublishedID=")
                                intTitleEnd = InStr(intVDUrlStart, strTrailersPage, """")
                                strVDUrl = Mid(strTrailersPage, intVDUrlStart, intTitleEnd - intVDUrlStart)
                                intTitleStart = InStr(strVDUrl, "=") + 1

                                If InStr(intTitleStart, strVDUrl, "&") <> 0 Then
                                    intTitleEnd = InStr(intTitleStart, strVDUrl, "&")
                                Else
                                    intTitleEnd = Len(strVDUrl) + 1
                                End If
                                iPublicID = CType(Mid(strVDUrl, intTitleStart, intTitleEnd - intTitleStart), Integer)

                                ' The numeric id is placed into a redirect request whose response
                                ' is searched for a <REF HREF> entry.
                                strVDScriptUrl = "http://www.videodetective.net/videoad/adredir.asp?publishedid=" & CType(iPublicID, String)

                                strTrailerPage = ""
                                Try
                                    Dim baTrailerPage As Byte()

                                    baTrailerPage = wcResult.DownloadData(strVDScriptUrl)

                                    strTrailerPage = System.Text.Encoding.Default.GetString(baTrailerPage)
                                Catch excError As Exception
                                End Try

                                If strTrailerPage <> "" Then
                                    If InStr(strTrailerPage, "<REF HREF=""http://") > 0 Then
                                        intTitleStart = InStr(strTrailerPage, "<REF HREF=""http://") + 11
                                        intTitleEnd = InStr(intTitleStart, strTrailerPage, """")
                                        strTrailerUrl = Mid(strTrailerPage, intTitleStart, intTitleEnd - intTitleStart)
                                    End If
                                End If
                            End If
                        End If

                        'Get Director
                        If InStr(strMoviePage, "Directed by") > 0 Then
                            ' The director name is the text of the first '/name' link after
                            ' 'Directed by', from after that link's '>' up to the next '<'.
                            intTitleStart = InStr(InStr(InStr(strMoviePage, "Directed by"), strMoviePage, "<a href=""/name") + 1, strMoviePage, ">") + 1
                            intTitleEnd = InStr(intTitleStart, strMoviePage, "<")
                            strDirector = Mid(strMoviePage, intTitleStart, intTitleEnd - intTitleStart)

                            ' +9 passes '<a href="', and the end is two before '>', dropping the
                            ' closing quote and one more character, so '<a href="/name/x/">' gives
                            ' '/name/x'. strDirectorUrl is a form member, not a local.
                            intTitleStart = InStr(InStr(strMoviePage, "Directed by"), strMoviePage, "<a href=") + 9
                            intTitleEnd = InStr(intTitleStart, strMoviePage, ">") - 2
                            strDirectorUrl = "http://www.imdb.com" & Mid(strMoviePage, intTitleStart, intTitleEnd - intTitleStart)

                            lblStatus.Text = Replace(LocalizationString(10141), "%1", strDirector)
                            Application.DoEvents()

                            Dim strDirectorPage As String

                            strDirectorPage = ""
                            ' The biography page is tried twice; the second attempt only changes
                            ' the status message first, and a second failure leaves the page
                            ' empty.
                            Try
                                baData = wcResult.DownloadData(strDirectorUrl & "/bio")

                                strDirectorPage = System.Text.Encoding.Default.GetString(baData)
                            Catch excError As Exception
                                Try
                                    lblStatus.Text = Replace(LocalizationString(10142), "%1", strDirector)
                                    Application.DoEvents()

                                    baData = wcResult.DownloadData(strDirectorUrl & "/bio")

                                    strDirectorPage = System.Text.Encoding.Default.GetString(baData)
                                Catch excError2 As Exception
                                End Try
                            End Try

                            If strDirectorPage <> "" Then
                                Dim strDirectorBio As String
                                Dim iDirectorBioStart, iDirectorBioEnd As Integer

                                strDirectorBio = ""

                                ' The biography is the first biopar paragraph after 'Mini
                                ' biography' (+18 passes that 18-character tag) up to the next
                                ' <hr. Remaining paragraph openers are removed, each </p> becomes
                                ' a line break, entities are decoded and the ends are trimmed.
                                If InStr(strDirectorPage, "Mini biography") <> 0 Then
                                    If InStr(InStr(strDirectorPage, "Mini biography"), strDirectorPage, "<p class=""biopar"">") <> 0 Then
                                        iDirectorBioStart = InStr(InStr(strDirectorPage, "Mini biography"), strDirectorPage, "<p class=""biopar"">") + 18
                                        If iDirectorBioStart > 0 Then
                                            iDirectorBioEnd = InStr(iDirectorBioStart, strDirectorPage, "<hr")
                                        Else
                                            iDirectorBioEnd = 0
                                        End If

                                        If iDirectorBioStart > 0 Then
                                            strDirectorBio = Mid(strDirectorPage, iDirectorBioStart, iDirectorBioEnd - iDirectorBioStart)
                                            strDirectorBio = Replace(strDirectorBio, "<p class=""biopar"">", "")
                                            strDirectorBio = Replace(strDirectorBio, "</p>", vbCrLf)
                                            strDirectorBio = System.Web.HttpUtility.HtmlDecode(strDirectorBio)
                                            strDirectorBio = Trim(strDirectorBio)
                                        End If
                                    End If
                                End If

                                ' strDirectorBiography is a form member; each path inside this
                                ' block sets it, empty when no page or no biography was found.
                                strDirectorBiography = strDirectorBio
                            Else
                                strDirectorBiography = ""
                            End If
                        Else
                            ' Without 'Directed by', all three director values are reset, so none
                            ' carries over from an earlier call.
                            strDirector = ""
                            strDirectorUrl = ""
                            strDirectorBiography = ""
                        End If

                        intListCount = 0
                        bQuit = False

                        Dim iStartPos As Integer

                        ' The cast section is found by the first heading that matches, compared in
                        ' lower case. Later markers are used only when earlier ones are absent. With
                        ' none of them the page lists no cast, and none is read.
                        If InStr(LCase(strMoviePage), "cast overview") > 0 Then
                            iStartPos = InStr(LCase(strMoviePage), "cast overview")
                        ElseIf InStr(LCase(strMoviePage), "credited cast") > 0 Then
                            iStartPos = InStr(LCase(strMoviePage), "credited cast")
                        ElseIf InStr(LCase(strMoviePage), "cast:") > 0 Then
                            iStartPos = InStr(LCase(strMoviePage), "cast:")
                        Else
                            bQuit = True
                        End If

                        ' Each pass reads one actor from the next link after iStartPos, up to 100
                        ' actors. A link whose text is '(more)' ends the list without being added.
                        While Not bQuit And intListCount < 100
                            intTitleStart = InStr(InStr(iStartPos, strMoviePage, "<a href=") + 1, strMoviePage, ">") + 1
                            intTitleEnd = InStr(intTitleStart, strMoviePage, "<")

                            Dim strActor, strActorUrl As String
                            Dim strActorPage As String

                            strActor = Mid(strMoviePage, intTitleStart, intTitleEnd - intTitleStart)
                            strActor = StripeString(strActor)

                            ' The actor URL uses the same +9 and two-before-'>' offsets as the
                            ' director link, and the site root is prefixed when it is stored and
                            ' when it is fetched.
                            intTitleStart = InStr(iStartPos, strMoviePage, "<a href=") + 9
                            intTitleEnd = InStr(intTitleStart, strMoviePage, ">") - 2
                            strActorUrl = Mid(strMoviePage, intTitleStart, intTitleEnd - intTitleStart)

                            If strActor <> "(more)" Then
                                aryActorUrls.Add("http://www.imdb.com" & strActorUrl)
                                lstActors.Items.Add(strActor)

                                ' The character comes from the first '....' after the link, then
                                ' the next top-aligned cell (+17 passes the 17-character <td
                                ' valign="top"> tag) up to </td>. Each branch adds exactly one
                                ' entry to aryActorCharacters, keeping it aligned with lstActors.
                                If InStr(intTitleStart, strMoviePage, "....") <> 0 Then
                                    Dim strActorChar As String

                                    intTitleStart = InStr(InStr(intTitleStart, strMoviePage, "...."), strMoviePage, "<td valign=""top"">") + 17
                                    If intTitleStart > 0 Then
                                        intTitleEnd = InStr(intTitleStart, strMoviePage, "</td>")
                                    Else
                                        intTitleEnd = 0
                                    End If

                                    If intTitleStart > 0 Then
                                        strActorChar = Mid(strMoviePage, intTitleStart, intTitleEnd - intTitleStart)
                                        aryActorCharacters.Add(strActorChar)
                                    Else
                                        aryActorCharacters.Add("")
                                    End If
                                Else
                                    aryActorCharacters.Add("")
                                End If

                                lblStatus.Text = Replace(LocalizationString(10143), "%1", strActor)
                                Application.DoEvents()

                                strActorPage = ""

                                ' The same two-attempt fetch is used as for the director
                                ' biography, and the text below is parsed the same way.
                                Try
                                    baData = wcResult.DownloadData("http://www.imdb.com" & strActorUrl & "/bio")

                                    strActorPage = System.Text.Encoding.Default.GetString(baData)
                                Catch excError As Exception
                                    Try
                                        lblStatus.Text = Replace(LocalizationString(10144), "%1", strActor)
                                        Application.DoEvents()

                                        baData = wcResult.DownloadData("http://www.imdb.com" & strActorUrl & "/bio")

                                        strActorPage = System.Text.Encoding.Default.GetString(baData)
                                    Catch excError2 As Exception

                                    End Try
                                End Try

                                If strActorPage <> "" Then
                                    Dim strActorBioText As String
                                    Dim iActorBioStart, iActorBioEnd As Integer

                                    strActorBioText = ""

                                    If InStr(strActorPage, "Mini biography") <> 0 Then
                                        If InStr(InStr(strActorPage, "Mini biography"), strActorPage, "<p class=""biopar"">") <> 0 Then
                                            iActorBioStart = InStr(InStr(strActorPage, "Mini biography"), strActorPage, "<p class=""biopar"">") + 18
                                            If iActorBioStart > 0 Then
                                                iActorBioEnd = InStr(iActorBioStart, strActorPage, "<hr")
                                            Else
                                                iActorBioEnd = 0
                                            End If

                                            If iActorBioStart > 0 Then
                                                strActorBioText = Mid(strActorPage, iActorBioStart, iActorBioEnd - iActorBioStart)
                                                strActorBioText = Replace(strActorBioText, "<p class=""biopar"">", "")
                                                strActorBioText = Replace(strActorBioText, "</p>", vbCrLf)
                                                strActorBioText = System.Web.HttpUtility.HtmlDecode(strActorBioText)
                                                strActorBioText = Trim(strActorBioText)
                                            End If
                                        End If
                                    End If

                                    ' One biography entry per actor, empty when nothing was found,
                                    ' keeps aryActorBiographys aligned by index with lstActors.
                                    aryActorBiographys.Add(strActorBioText)
                                Else
                                    aryActorBiographys.Add("")
                                End If
                            Else
                                bQuit = True
                            End If

                            ' The next search starts at the end of this actor's character cell, or
                            ' of its link when no '....' followed, so the following link found is
                            ' the next actor.
                            iStartPos = intTitleEnd

                            intListCount = intListCount + 1
                        End While
                    End If
                End If

                ' The form is filled only here, after all downloads, so a failure part way still
                ' shows the values gathered so far plus the defaults.
                txtLocalTitle.Text = StripeString(strTitle)
                txtOriginalTitle.Text = StripeString(strOrigTitle)
                ' Production year, rating and runtime are numbers shown through implicit
                ' conversion; the rating is the doubled value, or -1 or -2 when none was read.
                txtProductionYear.Text = intProductionYear
                txtDVDRelease.Text = StripeString(strDVDRelease)
                txtGenre.Text = StripeString(strGenre)
                txtRating.Text = intRatingStart
                txtUrl.Text = StripeString(strImdbUrl)
                txtTrailerUrl.Text = StripeString(strTrailerUrl)
                txtRuntime.Text = intRuntime
                txtDescription.Text = StripeMultilineString(strDescription)
                ' No tagline is read from any page, so this field is always cleared.
                txtTagLine.Text = ""
                txtDirector.Text = StripeString(strDirector)
                ' The combo text is reset before SetMPAARating receives one of the five codes or
                ' Unrated.
                cmbMPAARating.ResetText()
                SetMPAARating(strMPAARating)
                txtMPAARatingCause.Text = StripeString(strMPAARatingCause)
                lblStatus.Text = LocalizationString(10057)
            End If
            ' The WebClient is disposed only on the selected-row path, after every download has
            ' finished.
            wcResult.Dispose()
        Else
            MsgBox(LocalizationString(10058))
        End If
    End Sub

End Class
End Namespace

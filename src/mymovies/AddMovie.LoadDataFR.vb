' Fetches a film page for the entry selected in lstResults, cuts fields out of its HTML between
' fixed start and end markers, and fills the form's text boxes. Extract takes the text between two
' markers, and Vire_balise removes tags and decodes a few entities. StripeString or
' StripeMultilineString then clean each value just before it reaches the form. Director and actor
' profile pages are downloaded with one retry each, and their biographies go into class-level
' fields and lists that stay index-aligned with lstActors. All downloads share one WebClient and
' block the UI thread, so Application.DoEvents lets the status text repaint between steps.
Imports System.Net
Imports System.Web

Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    Private Sub LoadDataFR()

        ' A selection is required because SelectedIndex also indexes aryMovieIds; with nothing
        ' selected the method only shows a message.
        If (lstResults.SelectedIndex > -1) Then

            ' The actor list and the three actor arrays are cleared together; the loop below adds
            ' exactly one entry to each per actor, so index i in every array matches item i in
            ' lstActors.
            lstActors.Items.Clear()
            aryActorUrls.Clear()
            aryActorCharacters.Clear()
            aryActorBiographys.Clear()

            ' Loading data...
            Me.lblStatus.Text = LocalizationString(10037)
            ' DownloadData blocks the UI thread, so pending paint messages are pumped first or the
            ' new status text would not appear.
            Application.DoEvents()

            Dim myWebClient As New WebClient()
            Dim strPageData As String = ""
            Try
                Dim myWebPage As Byte() = myWebClient.DownloadData("http://www.allocine.fr/film/fichefilm_gen_cfilm=" & aryMovieIds(Me.lstResults.SelectedIndex) & ".html")
                ' Encoding.Default decodes with the system's ANSI code page, so accented
                ' characters come through only if the page uses that code page.
                strPageData = System.Text.Encoding.Default.GetString(myWebPage)
                ' Downloading complete. Parsing...
                Me.lblStatus.Text = LocalizationString(10044)
                Application.DoEvents()
            Catch e As Exception
                ' After a failed download strPageData stays empty and the whole parse is skipped,
                ' but the WebClient is still disposed below.
                MsgBox(LocalizationString(10131))
            End Try
            If (strPageData <> "") Then
                Try
                    ' Variables for DB saving
                    Dim strLocalTitle As String
                    Dim intProductionYear As Integer
                    Dim strDVDRelease As String
                    Dim strGenre As String
                    Dim iRating As Integer
                    Dim strURL As String
                    Dim strTagline As String
                    Dim strDirector As String
                    Dim strMPAARating As String
                    Dim strMPAARatingCause As String
                    Dim strTrailerUrl As String
                    Dim intRuntime As Integer

                    ' Variables specific for this site's parse
                    Dim strOriginalTitle As String
                    Dim strAllocineRating As String
                    Dim allocineRuntimeString As String

                    ' Work variables
                    Dim idx1, idx2 As Integer
                    ' Start with title
                    strLocalTitle = ""
                    ' Extract yields an empty string when a marker is missing, so absent fields
                    ' become empty rather than raising.
                    strLocalTitle = Extract(strPageData, "<title>", "</title>")
                    ' Now original title
                    strOriginalTitle = strLocalTitle
                    strOriginalTitle = Extract(strPageData, "<h4>Titre original : <i>", "</i>")
                    ' Now year
                    intProductionYear = "0000"
                    ' The string "0000" assigned above converts implicitly to the Integer 0, which
                    ' is what the form shows when the year cannot be parsed.
                    Dim strYear As String = Extract(strPageData, "Année de production : ", "</h4>")
                    Try
                        intProductionYear = CInt(strYear)
                    Catch
                        intProductionYear = "0000"
                    End Try

                    ' Now DVD date
                    strDVDRelease = ""

                    ' Now genre
                    strGenre = "Unknown"
                    strGenre = Extract(strPageData, "<h4>Genre : ", "</h4>")

                    ' Now rating
                    strAllocineRating = "0"
                    strAllocineRating = Extract(strPageData, "Spectateurs</a> <img src=""http://a69.g.akamai.net/n/69/10688/v1/img5.allocine.fr/acmedia/skin/allocinev5/icone/etoile_", ".gif")
                    Try
                        ' CInt rounds to even, and the Integer multiply by 2.5 rounds again; for
                        ' example "3" gives 7.5, stored as 8, and "1" gives 2.5, stored as 2. A
                        ' non-numeric value gives -1.
                        iRating = CInt(CDbl(strAllocineRating))
                        iRating *= 2.5
                    Catch
                        iRating = -1
                    End Try

                    ' Now url
                    strURL = "http://www.allocine.fr/film/fichefilm_gen_cfilm=" & aryMovieIds(Me.lstResults.SelectedIndex) & ".html"

                    ' Now get taglines & description
                    strTagline = ""
                    Dim strDescriptions As String = ""

                    ' Go on with description
                    strDescriptions = Extract(strPageData, "<h3><b>Synopsis</b></h3>", "</h4></div></td>")
                    ' Line breaks and tabs are removed before Vire_balise, so the only breaks left
                    ' come from <BR> tags. They become <br> again, as StripeMultilineString drops
                    ' bare line breaks.
                    strDescriptions = Replace(strDescriptions, vbCrLf, "")
                    strDescriptions = Replace(strDescriptions, vbTab, "")
                    strDescriptions = Vire_balise(strDescriptions)
                    strDescriptions = Replace(strDescriptions, vbCrLf, "<br>")
                    strDescriptions = Trim(strDescriptions)
                    ' The tagline receives the same cleaned synopsis text as the description.
                    strTagline = strDescriptions

                    intRuntime = 0

                    ' Now runtime
                    allocineRuntimeString = Extract(strPageData, "<h4>Durée : ", "</h4>")
                    ' Runtime is read as hours before the first "h" and minutes before "min"; for
                    ' example "1h 45min" gives 60 plus 45, so 105. Without an "h" it stays 0, for
                    ' example "95min".
                    allocineRuntimeString = Trim(allocineRuntimeString)
                    idx2 = InStr(allocineRuntimeString, "h")
                    If idx2 > 0 Then
                        ' A non-numeric prefix makes CInt throw, which falls to the outer handler
                        ' and aborts the whole load.
                        intRuntime = CInt(Microsoft.VisualBasic.Left(allocineRuntimeString, idx2 - 1)) ' Grab the hours
                        intRuntime *= 60
                        ' Now, check for minutes
                        Dim remainder_string As String = Mid(allocineRuntimeString, idx2 + 1, Len(allocineRuntimeString) - idx2) ' Grab the remainder
                        remainder_string = Trim(remainder_string)
                        idx2 = InStr(remainder_string, "min")
                        If idx2 > 0 Then
                            ' Easy way out, use studio's approach and just pull minutes
                            intRuntime += CInt(Microsoft.VisualBasic.Left(remainder_string, idx2 - 1)) ' Grab the minutes
                        End If
                    End If

                    ' Now MPAA rating
                    strMPAARating = "Unrated"
                    strMPAARatingCause = ""

                    ' Now trailer url
                    strTrailerUrl = ""

                    ' Next director
                    strDirector = ""
                    ' The captured text still holds the anchor tag, so the profile link is read
                    ' from it before tags are stripped.
                    strDirector = Extract(strPageData, "<h4>Réalisé par ", "</a>")

                    ' strDirectorUrl and strDirectorBiography are class-level fields, so their
                    ' values outlive this call.
                    strDirectorUrl = Extract(strDirector, "href=""", """")
                    If strDirectorUrl <> "" Then strDirectorUrl = "http://www.allocine.fr" & strDirectorUrl

                    strDirector = Vire_balise(strDirector)
                    ' When the name does not occur in the URL, InStr gives 0 and the URL is kept
                    ' whole; otherwise as many characters as the match position are cut from its
                    ' end.
                    idx2 = InStr(strDirectorUrl, strDirector)
                    strDirectorUrl = Mid(strDirectorUrl, 1, Len(strDirectorUrl) - idx2)

                    ' Now, get director's profile page
                    If strDirectorUrl <> "" Then
                        ' Downloading director profile...: 
                        Me.lblStatus.Text = Replace(LocalizationString(10141), "%1", strDirector)
                        Application.DoEvents()

                        ' <b>Biographie</b>
                        Dim strDirectorData As String = ""
                        ' A failed profile download is retried once under a different status
                        ' message; a second failure is swallowed and leaves the data empty.
                        Try
                            Dim myDirectorWebPage As Byte() = myWebClient.DownloadData(strDirectorUrl)
                            strDirectorData = System.Text.Encoding.Default.GetString(myDirectorWebPage)
                        Catch e1 As Exception
                            Try
                                ' Downloading director profile...: 
                                Me.lblStatus.Text = Replace(LocalizationString(10142), "%1", strDirector)
                                Application.DoEvents()

                                Dim myDirectorWebPage As Byte() = myWebClient.DownloadData(strDirectorUrl)
                                strDirectorData = System.Text.Encoding.Default.GetString(myDirectorWebPage)
                            Catch e3 As Exception
                            End Try
                        End Try

                        If (strDirectorData <> "") Then
                            Dim strDirectorBio As String = ""
                            ' Only the biography block between these markers is kept, flattened to
                            ' one line with tags removed.
                            strDirectorBio = Extract(strDirectorData, "<b>Biographie</b>", "</h4></div></td>")
                            strDirectorBio = Replace(strDirectorBio, vbCrLf, "")
                            strDirectorBio = Replace(strDirectorBio, vbTab, "")
                            strDirectorBio = Vire_balise(strDirectorBio)
                            strDirectorBio = Trim(strDirectorBio)
                            strDirectorBiography = strDirectorBio
                        Else
                            strDirectorBiography = ""
                        End If
                    Else
                        ' Without a profile URL the director name is cleared as well, so the
                        ' director box ends up empty even if a name was extracted.
                        strDirector = ""
                        strDirectorUrl = ""
                        strDirectorBiography = ""
                    End If

                    ' Next actors
                    Dim strActor As String = Extract(strPageData, "<h4>Avec ", "</h4>")
                    If (strActor <> "") Then
                        ' Each comma-separated part may still carry its anchor markup, which gives
                        ' both the display name and the profile link.
                        Dim aryActorNames As Object = Split(strActor, ", ")
                        For idx1 = 0 To UBound(aryActorNames)
                            ' Add to list
                            Me.lstActors.Items.Add(Vire_balise(aryActorNames(idx1)))
                            strActor = aryActorNames(idx1)

                            Dim strActorProfileUrl As String = Extract(strActor, "href=""", """")
                            ' From here on, strActor holds the plain name shown in the status
                            ' text. strActorProfileUrl holds the profile URL.
                            strActor = Vire_balise(aryActorNames(idx1))

                            ' The site prefix is added even when no href was found, so a download
                            ' of the bare prefix is then still attempted.
                            strActorProfileUrl = "http://www.allocine.fr" & strActorProfileUrl

                            ' Add to array that contains url
                            aryActorUrls.Add(strActorProfileUrl)

                            ' Add empty space into the charcters array to be filled later
                            aryActorCharacters.Add("")

                            ' Downloading actor profile...: 
                            Me.lblStatus.Text = Replace(LocalizationString(10143), "%1", strActor)
                            Application.DoEvents()

                            ' <b>Biographie</b>
                            Dim strActorData As String = ""
                            Try
                                Dim myActorWebPage As Byte() = myWebClient.DownloadData(strActorProfileUrl)
                                strActorData = System.Text.Encoding.Default.GetString(myActorWebPage)
                            Catch e1 As Exception
                                Try
                                    ' Downloading actor profile...: 
                                    Me.lblStatus.Text = Replace(LocalizationString(10144), "%1", strActor)
                                    Application.DoEvents()

                                    Dim myActorWebPage As Byte() = myWebClient.DownloadData(strActorProfileUrl)
                                    strActorData = System.Text.Encoding.Default.GetString(myActorWebPage)
                                Catch e3 As Exception
                                End Try
                            End Try

                            Dim strActorBio As String = ""
                            If (strActorData <> "") Then
                                strActorBio = Extract(strActorData, "<b>Biographie</b>", "</h4></div></td>")
                                strActorBio = Replace(strActorBio, vbCrLf, "")
                                strActorBio = Replace(strActorBio, vbTab, "")
                                strActorBio = Vire_balise(strActorBio)
                                strActorBio = Trim(strActorBio)
                            Else
                                strActorBio = ""
                            End If
                            ' A biography entry is added for every actor, empty when both download
                            ' attempts failed, to keep the arrays aligned.
                            aryActorBiographys.Add(strActorBio) ' Hold onto actor's bio
                        Next
                    End If

                    ' Stripe invalid data from strings before setting to form
                    txtLocalTitle.Text = StripeString(strLocalTitle)
                    txtOriginalTitle.Text = StripeString(strOriginalTitle)
                    ' The Integer values convert implicitly to text here, so a failed rating shows
                    ' as -1.
                    txtProductionYear.Text = intProductionYear
                    txtDVDRelease.Text = StripeString(strDVDRelease)
                    txtGenre.Text = StripeString(strGenre)
                    txtRating.Text = iRating
                    txtUrl.Text = StripeString(strURL)
                    txtTrailerUrl.Text = StripeString(strTrailerUrl)
                    txtRuntime.Text = intRuntime
                    txtDescription.Text = StripeMultilineString(strDescriptions)
                    txtTagLine.Text = StripeMultilineString(strTagline)
                    txtDirector.Text = StripeString(strDirector)
                    Me.cmbMPAARating.ResetText()
                    ' The combo text is reset first so that SetMPAARating starts from an empty
                    ' value.
                    Me.SetMPAARating(strMPAARating)
                    txtMPAARatingCause.Text = StripeString(strMPAARatingCause)

                    ' Data load completed.
                    Me.lblStatus.Text = LocalizationString(10057)

                    ' Import Cover
                    btnImportCover_Click(Nothing, Nothing)
                Catch ex2 As Exception
                    ' Any exception from the parse steps ends the load with this message followed
                    ' by the exception text.
                    MsgBox(LocalizationString(10056) & ex2.Message)
                End Try
            End If
            ' Reached on both the success and the failure path, because neither catch block
            ' rethrows.
            myWebClient.Dispose()
        Else
            MsgBox(LocalizationString(10058))
        End If
    End Sub

    ''' <summary>
    ''' Decodes HTML entities, drops CRLF pairs and trims, so a value ending in an entity and a line
    ''' break, such as "A &amp;amp; B" plus CRLF, becomes "A &amp; B".
    ''' </summary>
    Public Function StripeString(ByVal strInputString As String) As String
        Return Trim(Replace(HttpUtility.HtmlDecode(strInputString), vbCrLf, ""))
    End Function

    Public Function StripeMultilineString(ByVal strInputString As String) As String
        ' All raw CR and LF are removed first, so the only line breaks in the result come from
        ' "<br>" or "<BR>"; a mixed-case form such as "<Br>" stays as literal text.
        Return Trim(Replace(Replace(Replace(Replace(HttpUtility.HtmlDecode(strInputString), vbCr, ""), vbLf, ""), "<br>", vbCrLf), "<BR>", vbCrLf))
    End Function

    ''' <summary>
    ''' Keeps the text outside each "&lt;...&gt;" span; for example "a&lt;b&gt;c&lt;/b&gt;d" gives
    ''' "acd". Text after a "&lt;" that has no later "&gt;" is dropped, since the loop ends when no
    ''' "&gt;" is found.
    ''' </summary>
    Public Function StripTags(ByVal HtmlDoc As String) As String
        Dim ReturnString As String
        Dim Start_pos As Integer

        Start_pos = InStr(HtmlDoc, "<")
        If Start_pos = 0 Then
            StripTags = HtmlDoc
            Exit Function
        End If

        Do While Start_pos <> 0
            ' ReturnString starts as Nothing, which VB concatenation treats as an empty string.
            ReturnString = ReturnString & Microsoft.VisualBasic.Left(HtmlDoc, Start_pos - 1)
            Start_pos = InStr(HtmlDoc, ">")
            If Start_pos <> 0 Then
                HtmlDoc = Mid(HtmlDoc, Start_pos + 1)
                Start_pos = InStr(HtmlDoc, "<")
                ' The tail after the last tag is appended only here, when no further "<" remains.
                If Start_pos = 0 Then ReturnString = ReturnString & HtmlDoc
            End If
        Loop
        StripTags = ReturnString
    End Function

    ''' <summary>
    ''' Returns the text after the first StartTag up to the next EndTag, or to the end of the text
    ''' when EndTag is absent. Split's default binary compare makes matching case-sensitive. For
    ''' example "&lt;h4&gt;Genre : Drame&lt;/h4&gt;" with "&lt;h4&gt;Genre : " and "&lt;/h4&gt;"
    ''' gives "Drame".
    ''' </summary>
    Public Function Extract(ByVal TextIN As String,
                        Optional ByVal StartTag As String = " ",
                        Optional ByVal EndTag As String = " ",
                        Optional ByVal CheckCase As Boolean = False) As String

        ' Any runtime error, chiefly the out-of-range aryParts(1), jumps to L0 and returns an
        ' empty string.
        On Error GoTo L0
        extract = ""
        ' Split always returns an array. When StartTag is missing there is one element, so
        ' aryParts(1) raises an error and the handler returns "".
        Dim aryParts As Object = Split(TextIN, StartTag)
        If IsArray(aryParts) Then
            extract = aryParts(1)
            aryParts = Split(extract, EndTag)
            If (IsArray(aryParts)) Then
                Return aryParts(0)
            Else
                Return ""
            End If
        Else
            Return extract
        End If

L0:
        Return ""
    End Function

    ''' <summary>
    ''' Turns "&lt;BR&gt;" in any case into CRLF before removing tags, because the tag loop would
    ''' otherwise delete the break. It then removes every complete "&lt;...&gt;" span and decodes a
    ''' fixed set of entities. For example "&lt;a href=x&gt;Jean&lt;/a&gt;" gives "Jean".
    ''' </summary>
    Public Function Vire_balise(ByVal str As String) As String
        Dim strBefore, strAfter, iTagStart, iTagEnd As Object
        str = Replace(str, "<BR>", vbCrLf, , , vbTextCompare)
        Do
            iTagStart = InStr(1, str, "<")
            If iTagStart <> 0 Then
                ' The search for ">" starts at the "<", so a ">" earlier in the text cannot end
                ' the tag.
                iTagEnd = InStr(iTagStart, str, ">")
                ' A "<" with no ">" after it starts no tag, so the text from it on stays.
                If iTagEnd = 0 Then Exit Do
                strBefore = Mid(str, 1, iTagStart - 1)
                ' The tag and both brackets are cut out and the loop rescans from the start, so
                ' nested or adjacent tags are all removed.
                strAfter = Mid(str, iTagEnd + 1, Len(str) - iTagEnd)
                str = strBefore & strAfter
            Else
                Exit Do
            End If
        Loop

        ' &nbsp; is dropped rather than turned into a space.
        str = Replace(str, "&nbsp;", "", , , vbTextCompare)
        ' Only these entities are decoded; any other entity stays as literal text for
        ' StripeString's HtmlDecode to handle later.
        str = Replace(str, "&amp;", "&", , , vbTextCompare)
        str = Replace(str, "&eacute;", "é", , , vbTextCompare)
        str = Replace(str, "&agrave;", "à", , , vbTextCompare)
        str = Replace(str, "&egrave;", "è", , , vbTextCompare)
        str = Replace(str, "&ecirc;", "ê", , , vbTextCompare)
        str = Replace(str, "&quot;", """", , , vbTextCompare)
        Return str

    End Function

End Class
End Namespace

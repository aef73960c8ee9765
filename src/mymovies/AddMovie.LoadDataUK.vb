' Fills the add-movie form with the details of the movie picked in the search results by
' downloading its IMDB title page and cutting each field out of the HTML with fixed marker strings
' and character offsets. The main page is parsed into local variables, and more pages are fetched
' along the way: the trailers page and a video detective redirect script for the trailer address,
' then the biography page of the director and of each cast member. The cast loop fills lstActors
' and the three actor lists in step, while the director URL and biography go into form fields. The
' text boxes are written only at the end, after every parse step has run, so an exception inside
' the parse shows one error message and leaves them unchanged. All downloads run on the UI thread,
' and DoEvents calls let the status label repaint between them.
Imports System.Data.OleDb
Imports System.Xml
Imports System.IO
Imports System.Web
Imports System.Web.Mail
Imports System.Security.Cryptography

Namespace mymovies
Partial Public Class AddMovie

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the selected result's IMDB page and its linked pages, then fills the form's fields and
    ''' actor lists from them.
    ''' </summary>
    Private Sub LoadDataUK()

        ' The selected index is also used as the index into aryMovieIds, so that list must line up
        ' entry by entry with lstResults.
        If lstResults.SelectedIndex > -1 Then

            Dim Count As Integer
            Dim i As Integer
            Dim intProductionYear As Integer
            Dim k As Integer
            Dim intCastPos As Integer

            ' The actor list box and the three actor lists are cleared together because the cast
            ' loop below appends one entry to each per actor, and index n in one must match index
            ' n in the others.
            lstActors.Items.Clear()
            aryActorUrls.Clear()
            aryActorCharacters.Clear()
            aryActorBiographys.Clear()

            lblStatus.Text = Me.LocalizationString(10037) 'Retrieving IMDB page
            ' The download below is synchronous on the UI thread, so DoEvents is what lets the new
            ' status text show before the form blocks.
            System.Windows.Forms.Application.DoEvents()

            ' This one WebClient is reused for the main page, the trailers page, the video
            ' detective script and every biography page.
            Dim MyWC As New System.Net.WebClient
            Dim ContentByte() As Byte
            Dim WebContent As String = ""

            Try
                ContentByte = MyWC.DownloadData("http://www.imdb.com/title/" & aryMovieIds(lstResults.SelectedIndex))
                ' Encoding.Default decodes the bytes with the system's ANSI code page, whatever
                ' the page itself declares.
                WebContent = System.Text.Encoding.Default.GetString(ContentByte)

                lblStatus.Text = Me.LocalizationString(10044) 'IMDB page retrieved
                System.Windows.Forms.Application.DoEvents()

            Catch ex As Exception
                ' After a failed download WebContent stays empty, so the check below skips all
                ' parsing and the form keeps its current values.
                MsgBox(LocalizationString(10131))
            End Try

            If WebContent <> "" Then

                Try

                    'retrieve the movie data like Title, Description and Rating from the html 
                    'content and write them into the text fields

                    'calculate position of Title
                    i = InStr(WebContent, "class=""title"">")
                    ' 14 is the length of the marker class="title">, so i lands on the first
                    ' character of the title text.
                    If i > 0 Then i = i + 14
                    'calculate position of the next <
                    If i > 0 Then k = InStr(i, WebContent, "<") Else k = 0
                    Dim strTmpLocalTitle As String = ""
                    'load movie Title
                    If i > 0 Then strTmpLocalTitle = Trim(Mid(WebContent, i, k - i))

                    ' The year is the text after the first ">" that follows "/Years/", up to the
                    ' next "<". Without a year link i is 0 and the year stays "0000".
                    i = InStr(WebContent, "/Years/")
                    If i > 0 Then i = InStr(i, WebContent, ">") + 1
                    If i > 0 Then k = InStr(i, WebContent, "<") Else k = 0
                    ' No separate original title is read, so the original title field receives the
                    ' same text as the local title.
                    Dim strTmpOriginalTitle As String = strTmpLocalTitle

                    'IMDB Production Year
                    intProductionYear = "0000"
                    If i > 0 Then
                        Dim strYear As String = Mid(WebContent, i, k - i)
                        Try
                            ' intProductionYear is an Integer, so assigning the string converts it, and
                            ' non-numeric text throws. The fallback "0000" converts to 0, so the
                            ' year field then shows "0".
                            intProductionYear = strYear
                        Catch ex As Exception
                            intProductionYear = "0000"
                        End Try
                    End If

                    'DVD Release Date
                    Dim strTmpDVDRelease As String = ""

                    'Genre
                    Dim strTmpGenre As String = "Unknown"
                    If InStr(WebContent, "/Genres/") > 0 Then
                        ' The genre is the text of the first link after "/Genres/": it starts
                        ' after the next ">" and ends before the next "<". Only the first genre is
                        ' taken.
                        i = InStr(InStr(WebContent, "/Genres/"), WebContent, ">") + 1
                        If i > 0 Then k = InStr(i, WebContent, "<") Else k = 0
                        If i > 0 Then strTmpGenre = Mid(WebContent, i, k - i)
                    End If

                    'retrieve the Rating
                    Dim strRating As String = "0"
                    If InStr(WebContent, "User Rating:") > 0 Then
                        ' The +3 skips "<b>", and the rating ends at the next "/", so a bold
                        ' "7.8/10" gives "7.8".
                        i = InStr(InStr(WebContent, "User Rating:"), WebContent, "<b>") + 3
                        If i > 0 Then k = InStr(i, WebContent, "/") Else k = 0
                        'calculate the rating for the new movie
                        If i > 0 Then
                            strRating = Mid(WebContent, i, k - i)
                            ' CDbl parses with the current culture, so the "." from the page is
                            ' swapped for the local decimal separator first. Under a culture using
                            ' "," the text "7.8" becomes "7,8" and parses as 7.8.
                            strRating = Replace(strRating, ".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                        End If
                    End If

                    'write Rating in integer field of the form
                    Dim IntRating As Integer
                    Try
                        ' CInt rounds to the nearest integer and sends halves to the even number,
                        ' so 7.8 gives 8, 7.5 gives 8 and 6.5 gives 6. Text that cannot be parsed
                        ' gives -1, and that -1 is what the rating box shows.
                        IntRating = CInt(CDbl(strRating))
                    Catch ex As Exception
                        IntRating = -1
                    End Try

                    'calculate the position of the Url
                    Dim strTmpURL As String = "http://www.imdb.com/title/" & aryMovieIds(lstResults.SelectedIndex)

                    'Tagline
                    Dim strTmpTagline As String = ""
                    If InStr(WebContent, "Tagline:") > 0 Then
                        ' "Tagline:" is 8 characters, so +12 starts the text 4 characters past the
                        ' marker's end; the tagline then runs to the next "<".
                        i = InStr(WebContent, "Tagline:") + 12
                        If i > 0 Then k = InStr(i, WebContent, "<") Else k = 0
                        If i > 0 Then strTmpTagline = Trim(Mid(WebContent, i, k - i))
                    End If

                    'Description
                    Dim strTmpDescription As String = ""
                    If InStr(WebContent, "Plot Outline:") > 0 Then
                        ' "Plot Outline:" is 13 characters, so +18 starts the description 5
                        ' characters past the marker's end, running to the next "<".
                        i = InStr(WebContent, "Plot Outline:") + 18
                        If i > 0 Then k = InStr(i, WebContent, "<") Else k = 0
                        If i > 0 Then strTmpDescription = Mid(WebContent, i, k - i)

                    End If

                    'Runtime
                    Dim IntRuntime As Integer = 0
                    If InStr(WebContent, "Runtime:") > 0 Then
                        ' "Runtime:" is 8 characters, so +13 starts 5 characters past the marker's
                        ' end. k is set one before the "m" of "min", so the backward digit scan
                        ' starts just left of that point.
                        i = InStr(WebContent, "Runtime:") + 13
                        If i > 0 Then k = InStr(i, WebContent, "min") - 1 Else k = 0
                        If i > 0 Then
                            'get the value of the Runtime
                            Dim strRuntime As String

                            strRuntime = Mid(WebContent, i, k - i)

                            'This is a fix for the problems with Europen versions of IMDB, 
                            'which can contain text between the last digit and min
                            'e. g. Runtime:     82(Director's cut)min
                            'e. g. Runtime:     82(Director's cut) min
                            Dim bDone As Boolean
                            Dim intOffset As Integer
                            Dim strTmpRuntime As String = ""
                            'search backwards for the first digit
                            bDone = False
                            intOffset = 1
                            ' The scan walks backwards from k - 1, skipping non-digits up to the
                            ' first digit, then prepending digits until it hits a non-digit, for at
                            ' most 99 characters. For "82 min", k lands on the space and the scan
                            ' collects "2" and then "8", giving "82".
                            While bDone = False And intOffset < 100
                                If IsNumeric(Mid(WebContent, k - intOffset, 1)) Then
                                    strTmpRuntime = Mid(WebContent, k - intOffset, 1) & strTmpRuntime
                                ElseIf strTmpRuntime <> "" Then
                                    bDone = True
                                End If
                                intOffset = intOffset + 1
                            End While

                            ' When the scan found no digit, strTmpRuntime is empty and the runtime
                            ' stays 0.
                            If IsNumeric(strTmpRuntime) Then
                                IntRuntime = CInt(strTmpRuntime)
                            End If
                        Else
                            MsgBox(Me.LocalizationString(10051))
                        End If
                    End If

                    'MPAA rating
                    Dim strTmpMpaaRating As String = "Unrated"
                    Dim strTmpMPAARatingCause As String = ""
                    ' The MPAA block is parsed only when a "/mpaa" marker exists and "Rated "
                    ' occurs somewhere after it; otherwise the rating stays "Unrated" and the
                    ' cause stays empty.
                    If InStr(WebContent, "/mpaa") > 0 AndAlso InStr(InStr(WebContent, "/mpaa"), WebContent, "Rated ") > 0 Then
                        ' The +5 steps past the four characters of "</b>" and one more, and the
                        ' cause text runs to the next "<br>".
                        i = InStr(InStr(WebContent, "/mpaa"), WebContent, "</b>") + 5
                        If i > 0 Then k = InStr(i, WebContent, "<br>") Else k = 0
                        'Since the end of description is unknown this will have to do besides i do not know a way to tell for
                        'For sure where desciption ends
                        If i > 0 Then
                            strTmpMPAARatingCause = Mid(WebContent, i, k - i)

                            If strTmpMPAARatingCause <> "" Then
                                ' The offset 6 skips "Rated ", and the rating is the word up to
                                ' the next space or the end. "Rated PG-13 for violence" gives "PG-13".
                                i = InStr(strTmpMPAARatingCause, "Rated") + 6
                                ' Appending a space guarantees a match, so a one-word cause such
                                ' as "Rated R" still ends the rating at the end of the text.
                                If i > 0 Then k = InStr(i, strTmpMPAARatingCause & " ", " ") Else k = 0
                                If i > 0 Then strTmpMpaaRating = Mid(strTmpMPAARatingCause, i, k - i)
                            End If

                            ' Only the five US ratings G, PG, PG-13, R and NC-17 are accepted; any
                            ' other value falls back to the certificate link.
                            If strTmpMpaaRating <> "G" And strTmpMpaaRating <> "PG" And strTmpMpaaRating <> "PG-13" And strTmpMpaaRating <> "R" And strTmpMpaaRating <> "NC-17" Then
                                'Try this one
                                If InStr(WebContent, "List?certificates=USA") > 0 Then
                                    ' "List?certificates=USA" is 21 characters, so +22 also skips
                                    ' the one character after it; the rating is the text up to the
                                    ' next "&".
                                    i = InStr(WebContent, "List?certificates=USA") + 22
                                    k = InStr(i, WebContent, "&")
                                    strTmpMpaaRating = Mid(WebContent, i, k - i)
                                End If
                            End If

                            ' Whatever neither source turned into one of the five accepted values
                            ' becomes "Unrated", which is what SetMPAARating receives.
                            If strTmpMpaaRating <> "G" And strTmpMpaaRating <> "PG" And strTmpMpaaRating <> "PG-13" And strTmpMpaaRating <> "R" And strTmpMpaaRating <> "NC-17" Then
                                strTmpMpaaRating = "Unrated"
                            End If
                        Else
                            MsgBox(Me.LocalizationString(10052))
                        End If
                    End If

                    'Load Traileraddress from XML Url
                    Dim strTmpTrailerUrl As String = ""
                    Dim strTmpTrailersPage As String = ""

                    'use url if it is from video detective
                    Try
                        ' A failed trailers download is ignored, leaving strTmpTrailersPage empty,
                        ' so the trailer URL simply stays empty.
                        ContentByte = MyWC.DownloadData("http://www.imdb.com/title/" & aryMovieIds(lstResults.SelectedIndex) & "/trailers")

                        lblStatus.Text = Me.LocalizationString(10063)
                        System.Windows.Forms.Application.DoEvents()

                        strTmpTrailersPage = System.Text.Encoding.Default.GetString(ContentByte)

                    Catch ex As Exception

                    End Try


                    If strTmpTrailersPage <> "" Then
                        ' The trailer is only looked for through a video detective link on the
                        ' trailers page; without one the trailer field stays empty.
                        If InStr(strTmpTrailersPage, "http://videodetective.com/home.asp?PublishedID=") > 0 Then
                            i = InStr(strTmpTrailersPage, "http://videodetective.com/home.asp?PublishedID=")
                            ' The URL runs from the marker to the next double quote.
                            If i > 0 Then k = InStr(i, strTmpTrailersPage, ControlChars.Quote) Else k = 0
                            If i > 0 Then
                                'Bingo we got the url
                                Dim strTmpVDUrl As String = Mid(strTmpTrailersPage, i, k - i)

                                'From that Uurl we now have to get the Id
                                i = InStr(strTmpVDUrl, "=") + 1
                                If i > 0 Then
                                    ' InStr returns a position, and any non-zero position counts
                                    ' as True here.
                                    If InStr(i, strTmpVDUrl, "&") Then
                                        k = InStr(i, strTmpVDUrl, "&")
                                    Else
                                        k = Len(strTmpVDUrl) + 1
                                    End If
                                    ' CInt throws on an id that is not numeric, and that exception
                                    ' reaches the outer handler, which stops the whole load with
                                    ' an error message.
                                    Dim intVDID As Integer = CInt(Mid(strTmpVDUrl, i, k - i))

                                    'Now we got the ID we have to call a special script from VD which gives us the XML url
                                    Dim strVDScriptURL As String = "http://www.videodetective.net/videoad/adredir.asp?publishedid=" & intVDID

                                    'Get XML Url
                                    Dim strTmpVDScriptXML As String = ""
                                    Dim ContentByteVDScript() As Byte
                                    Try
                                        ' A failed script download is ignored, leaving
                                        ' strTmpVDScriptXML empty and the trailer URL unset.
                                        ContentByteVDScript = MyWC.DownloadData(strVDScriptURL)
                                        strTmpVDScriptXML = System.Text.Encoding.Default.GetString(ContentByteVDScript)

                                    Catch ex As Exception

                                    End Try

                                    If strTmpVDScriptXML <> "" Then
                                        'Now the url for the XML File must be extracted
                                        If InStr(strTmpVDScriptXML, "<REF HREF=""http://") > 0 Then
                                            i = InStr(strTmpVDScriptXML, "<REF HREF=""http://") + 11
                                            If i > 0 Then k = InStr(i, strTmpVDScriptXML, ControlChars.Quote) Else k = 0
                                            If i > 0 Then
                                                strTmpTrailerUrl = Mid(strTmpVDScriptXML, i, k - i)
                                            Else
                                                MsgBox(Me.LocalizationString(10053))
                                            End If
                                        End If
                                    End If
                                Else
                                    MsgBox(Me.LocalizationString(10053))
                                End If
                            End If
                        End If
                    End If

                    'Director
                    Dim strTmpDirector As String = ""
                    If InStr(WebContent, "Directed by") > 0 Then
                        ' The director's name is the text of the first link to "/name" after
                        ' "Directed by": the search goes past that link start, to its ">", and
                        ' then reads up to the next "<".
                        i = InStr(InStr(InStr(WebContent, "Directed by"), WebContent, "<a href=""/name") + 1, WebContent, ">") + 1
                        If i > 0 Then k = InStr(i, WebContent, "<") Else k = 0
                        If i > 0 Then
                            strTmpDirector = Mid(WebContent, i, k - i)

                            'Calculate the url of the director profile page 
                            i = InStr(InStr(WebContent, "Directed by"), WebContent, "<a href=") + 9
                            If i > 0 Then k = InStr(i, WebContent, ">") - 2 Else k = 0
                            If i > 0 Then
                                ' The path is made absolute and kept in the form field
                                ' strDirectorUrl; "/bio" is appended below to reach the biography
                                ' page.
                                strDirectorUrl = "http://www.imdb.com" & Mid(WebContent, i, k - i)
                            Else
                                MsgBox(Me.LocalizationString(10054))
                            End If
                        Else
                            MsgBox(Me.LocalizationString(10054))
                        End If

                        'load the director biography from imdb
                        lblStatus.Text = Replace(Me.LocalizationString(10141), "%1", strTmpDirector) 'Retrieving director information for: " & strTmpDirector
                        System.Windows.Forms.Application.DoEvents()
                        Dim ContentByteBio() As Byte
                        Dim WebContentBio As String = ""
                        ' The biography page is tried twice; if both attempts fail, WebContentBio
                        ' stays empty and the director biography is set to empty.
                        Try
                            ContentByteBio = MyWC.DownloadData(strDirectorUrl & "/bio")
                            WebContentBio = System.Text.Encoding.Default.GetString(ContentByteBio)
                        Catch ExceptionBio As Exception
                            Try
                                lblStatus.Text = Replace(Me.LocalizationString(10142), "%1", strTmpDirector) 'Director profile page is not accessible. Try again. " & strTmpDirector
                                System.Windows.Forms.Application.DoEvents()
                                ContentByteBio = MyWC.DownloadData(strDirectorUrl & "/bio")
                                WebContentBio = System.Text.Encoding.Default.GetString(ContentByteBio)
                            Catch ExceptionBio2 As Exception
                            End Try

                        End Try
                        If WebContentBio <> "" Then
                            Dim strTmpDirectorBiography As String = ""
                            If InStr(WebContentBio, "Mini biography") Then
                                If InStr(InStr(WebContentBio, "Mini biography"), WebContentBio, "<p class=""biopar"">") Then
                                    Dim intBioEnd As Integer
                                    ' The biography starts after the 18 characters of <p
                                    ' class="biopar"> that follow "Mini biography", and it ends at
                                    ' the next "<hr".
                                    Dim intBioStart As Integer = InStr(InStr(WebContentBio, "Mini biography"), WebContentBio, "<p class=""biopar"">") + 18
                                    If intBioStart > 0 Then intBioEnd = InStr(intBioStart, WebContentBio, "<hr") Else intBioEnd = 0

                                    If intBioStart > 0 Then
                                        strTmpDirectorBiography = Mid(WebContentBio, intBioStart, intBioEnd - intBioStart)
                                        ' Any further paragraph openings are removed, paragraph
                                        ' ends become line breaks, HTML entities are decoded and
                                        ' the result is trimmed.
                                        strTmpDirectorBiography = Replace(strTmpDirectorBiography, "<p class=""biopar"">", "")
                                        strTmpDirectorBiography = Replace(strTmpDirectorBiography, "</p>", vbCrLf)
                                        strTmpDirectorBiography = HttpUtility.HtmlDecode(strTmpDirectorBiography)
                                        strTmpDirectorBiography = Trim(strTmpDirectorBiography)
                                    End If
                                End If
                            End If
                            ' When the page has no "Mini biography" section, this stores an empty
                            ' string.
                            strDirectorBiography = strTmpDirectorBiography
                        Else
                            strDirectorBiography = ""
                        End If
                    Else
                        ' Without "Directed by", the director name, URL and biography are all
                        ' cleared so values from an earlier selection do not remain.
                        strTmpDirector = ""
                        strDirectorUrl = ""
                        strDirectorBiography = ""
                    End If

                    'Actors
                    Count = 0
                    Dim blnNotFound As Boolean = False

                    ' The cast section starts at the first heading found, checked in this order
                    ' and ignoring case. A page without any of them has no cast to read.
                    If InStr(LCase(WebContent), "cast overview") > 0 Then
                        intCastPos = InStr(LCase(WebContent), "cast overview")
                    ElseIf InStr(LCase(WebContent), "credited cast") > 0 Then
                        intCastPos = InStr(LCase(WebContent), "credited cast")
                    ElseIf InStr(LCase(WebContent), "cast:") > 0 Then
                        intCastPos = InStr(LCase(WebContent), "cast:")
                    Else
                        intCastPos = 0
                        blnNotFound = True
                    End If

                    ' At most 100 cast rows are read. Each pass starts searching at intCastPos,
                    ' which moves forward at the end of the pass.
                    While blnNotFound = False And Count < 100
                        ' The actor name is the text of the first link after intCastPos: the
                        ' search goes past the link start, to its ">", and reads to the next "<".
                        i = InStr(InStr(intCastPos, WebContent, "<a href=") + 1, WebContent, ">") + 1
                        If i > 0 Then k = InStr(i, WebContent, "<") Else k = 0
                        If i > 0 Then
                            Dim strTmpActor As String = Mid(WebContent, i, k - i)

                            'Strip string from HTML-specific
                            strTmpActor = StripeString(strTmpActor)

                            'Calculate the url of the actor profile page 
                            i = InStr(intCastPos, WebContent, "<a href=") + 9
                            If i > 0 Then k = InStr(i, WebContent, ">") - 2 Else k = 0

                            If i > 0 Then
                                Dim strTmpActorUrl As String = Mid(WebContent, i, k - i)

                                ' A link with the text "(more)" ends the cast list and stops the
                                ' loop without adding anything.
                                If strTmpActor <> "(more)" Then
                                    'add to arrays
                                    aryActorUrls.Add("http://www.imdb.com" & strTmpActorUrl)
                                    ' Each actor adds exactly one entry to the URL, character and
                                    ' biography lists as well, with an empty string where nothing
                                    ' was found, so all four stay aligned by index.
                                    lstActors.Items.Add(strTmpActor)

                                    'Calculate the actor character for this actor
                                    'Start with position of <tag
                                    If InStr(i, WebContent, "....") Then
                                        i = InStr(InStr(i, WebContent, "...."), WebContent, "<td valign=""top"">") + 17
                                        If i > 0 Then k = InStr(i, WebContent, "</td>") Else k = 0
                                        If i > 0 Then
                                            Dim strCharacterName As String = Mid(WebContent, i, k - i)
                                            aryActorCharacters.Add(strCharacterName)
                                        Else
                                            aryActorCharacters.Add("")
                                        End If
                                    Else
                                        aryActorCharacters.Add("")
                                    End If


                                    'Load the biography
                                    lblStatus.Text = Replace(Me.LocalizationString(10143), "%1", strTmpActor) 'Retrieving actor information for: " & strTmpActor
                                    System.Windows.Forms.Application.DoEvents()


                                    Dim ContentByteBio() As Byte
                                    Dim WebContentBio As String = ""
                                    Try
                                        ' As with the director, the actor's biography page is
                                        ' tried twice, and a second failure stores an empty
                                        ' biography.
                                        ContentByteBio = MyWC.DownloadData("http://www.imdb.com" & strTmpActorUrl & "/bio")
                                        WebContentBio = System.Text.Encoding.Default.GetString(ContentByteBio)

                                    Catch ExceptionBio As Exception
                                        Try
                                            lblStatus.Text = Replace(Me.LocalizationString(10144), "%1", strTmpActor) 'Actor profile page is not accessible. Try again. " & strTmpActor
                                            System.Windows.Forms.Application.DoEvents()

                                            ContentByteBio = MyWC.DownloadData("http://www.imdb.com" & strTmpActorUrl & "/bio")
                                            WebContentBio = System.Text.Encoding.Default.GetString(ContentByteBio)
                                        Catch ExceptionBio2 As Exception

                                        End Try
                                    End Try

                                    If WebContentBio <> "" Then

                                        Dim strTmpActorBiography As String = ""
                                        If InStr(WebContentBio, "Mini biography") Then
                                            If InStr(InStr(WebContentBio, "Mini biography"), WebContentBio, "<p class=""biopar"">") Then
                                                Dim intBioEnd As Integer
                                                Dim intBioStart As Integer = InStr(InStr(WebContentBio, "Mini biography"), WebContentBio, "<p class=""biopar"">") + 18
                                                If intBioStart > 0 Then intBioEnd = InStr(intBioStart, WebContentBio, "<hr") Else intBioEnd = 0

                                                If intBioStart > 0 Then
                                                    strTmpActorBiography = Mid(WebContentBio, intBioStart, intBioEnd - intBioStart)
                                                    strTmpActorBiography = Replace(strTmpActorBiography, "<p class=""biopar"">", "")
                                                    strTmpActorBiography = Replace(strTmpActorBiography, "</p>", vbCrLf)
                                                    strTmpActorBiography = HttpUtility.HtmlDecode(strTmpActorBiography)
                                                    strTmpActorBiography = Trim(strTmpActorBiography)
                                                End If
                                            End If
                                        End If
                                        ' This adds an empty string when the page has no "Mini
                                        ' biography" paragraph, which keeps the list aligned with
                                        ' the actor names.
                                        aryActorBiographys.Add(strTmpActorBiography)
                                    Else
                                        aryActorBiographys.Add("")
                                    End If

                                Else
                                    blnNotFound = True
                                End If
                            Else
                                MsgBox(Me.LocalizationString(10055))
                            End If

                        Else
                            MsgBox(Me.LocalizationString(10055))
                        End If
                        ' k holds the last end position computed in this pass: the end of the
                        ' character cell when one was found, otherwise the point just before the
                        ' actor link's ">". The next search starts there.
                        intCastPos = k
                        Count = Count + 1
                    End While

                    ' All text boxes are filled only here, after every parse step has run, and
                    ' each single-line value passes through StripeString first.
                    txtLocalTitle.Text = StripeString(strTmpLocalTitle)
                    txtOriginalTitle.Text = StripeString(strTmpOriginalTitle)
                    ' The year is shown as a number, so a missing or unparsable year shows "0".
                    txtProductionYear.Text = CStr(intProductionYear)
                    txtDVDRelease.Text = StripeString(strTmpDVDRelease)
                    txtGenre.Text = StripeString(strTmpGenre)
                    txtRating.Text = CStr(IntRating)
                    txtUrl.Text = StripeString(strTmpURL)
                    txtTrailerUrl.Text = StripeString(strTmpTrailerUrl)
                    txtRuntime.Text = CStr(IntRuntime)
                    ' The description and tagline go through StripeMultilineString instead, the
                    ' multi-line counterpart of StripeString.
                    txtDescription.Text = StripeMultilineString(strTmpDescription)
                    txtTagLine.Text = StripeMultilineString(strTmpTagline)
                    txtDirector.Text = StripeString(strTmpDirector)
                    ' The combo text is reset before SetMPAARating, so an earlier rating's text
                    ' does not remain when the new rating is set.
                    cmbMPAARating.ResetText()
                    SetMPAARating(strTmpMpaaRating)
                    txtMPAARatingCause.Text = StripeString(strTmpMPAARatingCause)
                    lblStatus.Text = Me.LocalizationString(10057)

                Catch ex As Exception
                    ' Any exception thrown during parsing, such as Mid with a negative length when
                    ' a closing marker is missing, ends here, and the message text is appended to
                    ' the localized error.
                    MsgBox(Me.LocalizationString(10056) & ex.Message)
                End Try
            End If
        Else
            ' With nothing selected, no download takes place and only the message is shown.
            MsgBox(Me.LocalizationString(10058))
        End If

    End Sub

End Class
End Namespace

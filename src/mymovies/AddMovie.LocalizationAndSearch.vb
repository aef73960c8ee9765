' Looks up interface text by numeric id in a per-language XML file and runs a movie title search
' against one of three web sites, chosen by the language combo box. LocalizationString loads the
' localization document on first use through InitializeLocalization, which reads the language code
' from the application's config file via LocalizationLanguage. btnSearch_Click dispatches to one
' of three search routines. Each downloads an HTML page, scans it with InStr and Mid for movie ids
' and titles, and adds to aryMovieIds and lstResults in step, so an entry's index in the list box
' is also its id's index. The status label is updated, with DoEvents, between the blocking steps.
Imports System.Net
Imports System.Xml

Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the inner text of the str element whose id attribute equals intStringId, or
    ''' "Localization failed: " plus the id when the file could not be loaded or has no such entry.
    ''' After a failed load xmlLocalization stays Nothing, so every later call tries the load again.
    ''' </summary>
    Private Function LocalizationString(ByVal intStringId As Integer)
        If xmlLocalization Is Nothing Then
            InitializeLocalization()
        End If
        If Not xmlLocalization Is Nothing Then
            Dim xnString As XmlNode
            xnString = xmlLocalization.SelectSingleNode("/localization/str[@id = '" & intStringId & "']")
            If Not xnString Is Nothing Then
                Return xnString.InnerText
            Else
                Return "Localization failed: " & intStringId
            End If
        Else
            Return "Localization failed: " & intStringId
        End If
    End Function

    ''' <summary>
    ''' The file name is built from the language code, so "en" gives
    ''' Localization\localization_en.xml under the install path. Any load error leaves the field
    ''' Nothing, which LocalizationString reports as a failure.
    ''' </summary>
    Private Sub InitializeLocalization()
        Dim strLanguage As String

        strLanguage = LocalizationLanguage()

        Try
            xmlLocalization = New XmlDocument
            xmlLocalization.Load(GetInstallPath() & "Localization\localization_" & strLanguage & ".xml")
        Catch ex As Exception
            xmlLocalization = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the value attribute of the appSettings entry keyed Language in mymovies.exe.config
    ''' under the install path. If the entry is missing it returns "en", and "en" is also passed to
    ''' GetNodeAttribute as its default.
    ''' </summary>
    Private Function LocalizationLanguage()
        Dim xmlConfig As XmlDocument
        Dim xnString As XmlNode

        xmlConfig = New XmlDocument
        xmlConfig.Load(GetInstallPath() & "mymovies.exe.config")

        xnString = xmlConfig.SelectSingleNode("configuration/appSettings/add[@key = 'Language']")
        If Not xnString Is Nothing Then
            Return GetNodeAttribute(xnString, "value", "en")
        Else
            Return "en"
        End If
    End Function

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        CancelEdit(False)

        ' The visible item text picks the site: "Dansk" runs the Danish search, "Français" the
        ' French one, and any other entry falls back to the English search.
        If cmbLanguage.Items(cmbLanguage.SelectedIndex) = "Dansk" Then
            PerformSearchDK()
        ElseIf cmbLanguage.Items(cmbLanguage.SelectedIndex) = "Français" Then
            PerformSearchFR()
        Else
            PerformSearchUK()
        End If
    End Sub

    Private Sub PerformSearchUK()
        Dim intStartTag As Integer
        Dim intEndTag As Integer

        ' Queries shorter than two characters are not sent, and the user gets a message instead.
        If Len(txtSearch.Text) > 1 Then
            aryMovieIds.Clear()
            lstResults.Items.Clear()

            ' Inform user
            lblStatus.Text = LocalizationString(10037)
            ' DoEvents lets the label repaint before the synchronous download holds the UI thread.
            Application.DoEvents()

            ' Get search results from IMDB.com
            Dim objWebClient As WebClient
            Dim data() As Byte
            Dim strSearchResults As String

            objWebClient = New WebClient()
            strSearchResults = ""
            Try
                data = objWebClient.DownloadData("http://www.imdb.com/find?tt=on;nm=on;mx=20;q=" & txtSearch.Text)
                ' The bytes are decoded with Encoding.Default, the system's current code page,
                ' before any parsing.
                strSearchResults = System.Text.Encoding.Default.GetString(data)
            Catch ex As Exception
                MsgBox(LocalizationString(10131))
            End Try

            ' An empty result means the download failed and was already reported, so the list
            ' stays empty.
            If Not strSearchResults = "" Then

                ' Inform user
                lblStatus.Text = LocalizationString(10038)
                Application.DoEvents()

                ' Add movies to list
                lstResults.Items.Clear()
                ' A page containing this heading is read as a list of results. Otherwise it is
                ' read as a single title page in the Else branch.
                If InStr(strSearchResults, "IMDb name and title search") > 0 Then
                    Dim intPosition As Object = 1
                    ' Each pass finds the next "/title/" at or after intPosition. The id is the
                    ' text after it up to the next "/", and the title is the text between the
                    ' following ">" and "<". For example, /title/tt0123/">Foo< gives id tt0123 and
                    ' title Foo, which is passed through StripeString.
                    While InStr(intPosition, strSearchResults, "/title/") > 0
                        ' Extract movie ID
                        Dim strStripped As String
                        ' Adding 7, the length of "/title/", moves intStartTag onto the first
                        ' character of the id.
                        intStartTag = InStr(intPosition, strSearchResults, "/title/") + 7
                        If intStartTag > 0 Then
                            intEndTag = InStr(intStartTag, strSearchResults, "/")
                        Else
                            intEndTag = 0
                        End If
                        If intStartTag > 0 Then
                            Dim strMovieId As String
                            strMovieId = Mid(strSearchResults, intStartTag, intEndTag - intStartTag)

                            ' Extract title
                            intStartTag = InStr(intStartTag, strSearchResults, ">")
                            If intStartTag > 0 Then
                                intEndTag = InStr(intStartTag, strSearchResults, "<")
                            Else
                                intEndTag = 0
                            End If
                            If intStartTag > 0 Then
                                strStripped = StripeString(Mid(strSearchResults, intStartTag + 1, intEndTag - intStartTag - 1))

                                aryMovieIds.Add(strMovieId)
                                lstResults.Items.Add(strStripped)
                            Else
                                MsgBox(LocalizationString(10039))
                            End If
                        Else
                            MsgBox(LocalizationString(10040))
                        End If
                        ' Moving one past the start of the current match makes the next InStr find
                        ' the following "/title/". Every occurrence therefore becomes a list
                        ' entry, including repeated links to the same title.
                        intPosition = InStr(intPosition, strSearchResults, "/title/") + 1 'increment start
                    End While
                Else
                    ' For a single title page, the id comes from the first "/title/" link and the
                    ' title from the text after class="title">. The 14 characters of that marker
                    ' are skipped, and both values are trimmed.
                    intStartTag = InStr(strSearchResults, "/title/") + 7
                    intEndTag = InStr(intStartTag, strSearchResults, "/")
                    Dim strMovieId As String = Trim(Mid(strSearchResults, intStartTag, intEndTag - intStartTag))

                    intStartTag = InStr(strSearchResults, "class=""title"">") + 14
                    intEndTag = InStr(intStartTag, strSearchResults, "<")
                    Dim strTitle As String = Trim(Mid(strSearchResults, intStartTag, intEndTag - intStartTag))

                    aryMovieIds.Add(strMovieId)
                    lstResults.Items.Add(strTitle)
                End If

                ' Inform user
                lblStatus.Text = Replace(LocalizationString(10041), "%1", lstResults.Items.Count)

                ' When there is exactly one hit it is selected automatically, as if the user had
                ' clicked it.
                If lstResults.Items.Count = 1 Then
                    lstResults.SelectedIndex = 0
                End If

            End If

        Else
            MsgBox(LocalizationString(10043))
        End If
    End Sub

    ''' <summary>
    ''' The French results are read from heading anchors whose href starts with the film page
    ''' prefix. The id is the text between that 39-character prefix and ".html".
    ''' </summary>
    Private Sub PerformSearchFR()
        If Len(txtSearch.Text) > 1 Then
            aryMovieIds.Clear()
            lstResults.Items.Clear()

            ' Inform user
            lblStatus.Text = LocalizationString(10037)
            Application.DoEvents()

            ' Get search results from allocine.fr
            Dim objWebClient As WebClient
            Dim data() As Byte
            Dim strSearchResults As String
            Dim intStartTag As Integer
            Dim intEndTag As Integer
            Dim intPosition As Integer

            objWebClient = New WebClient()
            strSearchResults = ""
            Try
                data = objWebClient.DownloadData("http://www.allocine.fr/recherche/?motcle=" & txtSearch.Text & "&f=3&rub=1")
                strSearchResults = System.Text.Encoding.Default.GetString(data)
            Catch ex As Exception
                MsgBox(LocalizationString(10131))
            End Try

            If Not strSearchResults = "" Then

                ' Inform user
                lblStatus.Text = LocalizationString(10038)
                Application.DoEvents()

                ' Add movies to list
                Dim value As String
                lstResults.Items.Clear()
                intPosition = 1
                Do
                    intStartTag = InStr(intPosition, strSearchResults, "<h4><a href=""/film/fichefilm_gen_cfilm=")
                    If Not intStartTag = 0 Then
                        intEndTag = InStr(intStartTag, strSearchResults, ".html")

                        ' Add id to array
                        value = Mid(strSearchResults, intStartTag + 39, intEndTag - (intStartTag + 39))
                        If Not value = "" Then
                            aryMovieIds.Add(value)
                        End If

                        ' Add title to result list
                        Dim strStart As String
                        ' The full anchor, up to the ">" after the id just read, points to the
                        ' start of this film's title text. The title runs up to "</h4>".
                        strStart = Mid(strSearchResults, intStartTag, InStr(intEndTag, strSearchResults, ">") - intStartTag + 1)
                        ' The first match of the full anchor text at or after intPosition is this
                        ' same anchor, so intStartTag returns to its start. The title then begins
                        ' just after the anchor text.
                        intStartTag = InStr(intPosition, strSearchResults, strStart)
                        intEndTag = InStr(intStartTag, strSearchResults, "</h4>")
                        value = Mid(strSearchResults, intStartTag + Len(strStart), intEndTag - (intStartTag + Len(strStart)))
                        If Not value = "" Then
                            lstResults.Items.Add(StripTags(value))
                        End If
                        ' Stepping one past this anchor lets the next pass find the following
                        ' film. The Do loop ends when no further anchor is found.
                        intPosition = intStartTag + 1
                    End If
                Loop Until intStartTag = 0
            End If

            ' Inform user
            lblStatus.Text = Replace(LocalizationString(10041), "%1", lstResults.Items.Count)

            ' The status line and this check are outside the download test, so after a failed
            ' download the label shows a count of zero.
            If lstResults.Items.Count = 1 Then
                lstResults.SelectedIndex = 0
            End If
        Else
            MsgBox(LocalizationString(10043))
        End If
    End Sub

    ''' <summary>
    ''' Selects the combo entry whose text equals strRating, or leaves no selection when nothing
    ''' matches. The loop does not stop early, so with duplicate entries the last match wins.
    ''' </summary>
    Private Sub SetMPAARating(ByVal strRating As String)
        Dim intIndex As Integer

        cmbMPAARating.SelectedIndex = -1
        For intIndex = 0 To cmbMPAARating.Items.Count - 1
            If cmbMPAARating.Items(intIndex) = strRating Then
                cmbMPAARating.SelectedIndex = intIndex
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sends the query as a form-encoded POST with fields search and filmusik (set to "film"), and
    ''' parses the HTML body returned by UploadValues.
    ''' </summary>
    Private Sub PerformSearchDK()
        If Len(txtSearch.Text) > 1 Then
            aryMovieIds.Clear()
            lstResults.Items.Clear()

            ' Inform user
            lblStatus.Text = LocalizationString(10037)
            Application.DoEvents()

            ' Get search results from dvd-venner.dk
            Dim objWebClient As WebClient
            Dim data() As Byte
            Dim strSearchResults As String
            Dim values As Specialized.NameValueCollection
            Dim intStartTag As Integer
            Dim intEndTag As Integer

            objWebClient = New WebClient()
            values = New Specialized.NameValueCollection()
            strSearchResults = ""
            Try
                values.Add("search", txtSearch.Text)
                values.Add("filmusik", "film")
                data = objWebClient.UploadValues("http://www.dvd-venner.dk/filminfo/find_dvd.asp", "POST", values)
                strSearchResults = System.Text.Encoding.Default.GetString(data)
            Catch ex As Exception
                MsgBox(LocalizationString(10131))
            End Try

            If Not strSearchResults = "" Then

                ' Inform user
                lblStatus.Text = LocalizationString(10038)
                Application.DoEvents()

                ' Add movies to list
                lstResults.Items.Clear()
                ' Scanning starts at the results table header, so dvd_id links before it are not
                ' read. A reply without the header has no results.
                Dim intPosition As Object = InStr(strSearchResults, "Tabeloverskrift1")
                ' Each pass takes the id that follows "film_fakta.asp?dvd_id=" (22 characters) up
                ' to the closing double quote. It takes the title from between the next ">" and
                ' "<".
                Do While intPosition > 0 AndAlso InStr(intPosition, strSearchResults, "film_fakta.asp?dvd_id=") > 0

                    ' Extract movie ID
                    intStartTag = InStr(intPosition, strSearchResults, "film_fakta.asp?dvd_id=") + 22
                    intEndTag = InStr(intStartTag, strSearchResults, """")
                    Dim strDvdId As String
                    strDvdId = Mid(strSearchResults, intStartTag, intEndTag - intStartTag)

                    ' Extract title
                    intStartTag = InStr(intStartTag, strSearchResults, ">")
                    intEndTag = InStr(intStartTag, strSearchResults, "<")
                    Dim strTitle As String
                    strTitle = Mid(strSearchResults, intStartTag + 1, intEndTag - intStartTag - 1)

                    ' Insert in search results
                    aryMovieIds.Add(strDvdId)
                    lstResults.Items.Add(strTitle)

                    ' Stepping one past the current link makes the next test and InStr find the
                    ' following link. As in the English search, every link occurrence becomes a
                    ' list entry.
                    intPosition = InStr(intPosition, strSearchResults, "film_fakta.asp?dvd_id=") + 1
                Loop

                ' Inform user
                lblStatus.Text = Replace(LocalizationString(10041), "%1", lstResults.Items.Count)

                If lstResults.Items.Count = 1 Then
                    lstResults.SelectedIndex = 0
                End If
            End If
        Else
            MsgBox(LocalizationString(10043))
        End If
    End Sub

End Class
End Namespace

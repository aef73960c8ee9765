' Stand-in for the lookup web sites that AddMovie and ImportCover read (IMDb, VideoDetective,
' dvd-venner, allocine, Amazon and their image hosts). A small HTTP server on 127.0.0.1 that the
' program reaches through the http_proxy setting: each request comes as an absolute URL, and the
' page for its host and path is built from the films in the data file (films.xml).
' Run: mono WebStub.exe [port] [datafile]; the port also from WEBSTUB_PORT, default 8079.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml

Namespace WebStub
Public Class Server
    Private Const Akamai As String = "http://a69.g.akamai.net/n/69/10688/v1/img5.allocine.fr/acmedia/"
    Private Shared xmlData As XmlDocument
    Private Shared bytJpeg() As Byte

    Public Shared Sub Main(ByVal args() As String)
        Dim strPort As String = Environment.GetEnvironmentVariable("WEBSTUB_PORT")
        If args.Length > 0 Then strPort = args(0)
        If strPort = "" Then strPort = "8079"
        Start(CInt(strPort), If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "films.xml")))
        Console.WriteLine("WebStub listening on http://127.0.0.1:" & strPort & "/")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>Loads the data file and serves on 127.0.0.1:port from a background thread.</summary>
    Public Shared Sub Start(ByVal port As Integer, ByVal dataFile As String)
        xmlData = New XmlDocument
        xmlData.Load(dataFile)
        Dim objNew As New TcpListener(IPAddress.Loopback, port)
        objNew.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        objNew.Start()
        Dim thrListen As New Thread(Sub() Listen(objNew))
        thrListen.IsBackground = True
        thrListen.Start()
    End Sub

    Private Shared Sub Listen(ByVal objFrom As TcpListener)
        Do
            Dim objClient As TcpClient
            Try
                objClient = objFrom.AcceptTcpClient()
            Catch ex As Exception
                Exit Sub ' stopped
            End Try
            Try
                Serve(objClient)
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            Finally
                objClient.Close()
            End Try
        Loop
    End Sub

    ' One request a connection: request line, headers, form body; then the answer, and close.
    Private Shared Sub Serve(ByVal objClient As TcpClient)
        objClient.ReceiveTimeout = 10000
        Dim stmNet As NetworkStream = objClient.GetStream()
        Dim rdrNet As New StreamReader(stmNet, Encoding.GetEncoding(28591)) ' one char a byte
        Dim strTarget As String = Split(rdrNet.ReadLine(), " ")(1), strHost As String = "", intLength As Integer = 0
        Dim strLine As String = rdrNet.ReadLine()
        Do While strLine <> ""
            Dim aryHeader() As String = Split(strLine, ":", 2)
            Select Case LCase(aryHeader(0))
                Case "host" : strHost = Trim(aryHeader(1))
                Case "content-length" : intLength = CInt(aryHeader(1))
                Case "expect" : Send(stmNet, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
            End Select
            strLine = rdrNet.ReadLine()
        Loop
        ' Only a body announced by Content-Length is read. A chunked request body stays unread, so
        ' its form values never reach the page code, unlike a real HTTP server.
        Dim chrBody(intLength - 1) As Char, intRead As Integer = 0
        Do While intRead < intLength
            Dim intCount As Integer = rdrNet.Read(chrBody, intRead, intLength - intRead)
            If intCount <= 0 Then Exit Do
            intRead += intCount
        Loop

        ' A proxy request names the host in the URL: "GET http://www.imdb.com/find?q=x HTTP/1.1".
        If LCase(Left(strTarget, 7)) = "http://" Then
            strTarget = Mid(strTarget, 8) & If(InStr(Mid(strTarget, 8), "/") = 0, "/", "")
            strHost = Left(strTarget, InStr(strTarget, "/") - 1)
            strTarget = Mid(strTarget, Len(strHost) + 1)
        End If
        strHost = LCase(Split(strHost, ":")(0))
        Dim strPath As String = Split(strTarget, "?")(0)
        Dim colValues As New Specialized.NameValueCollection
        For Each strItem As String In Split(Replace(Mid(strTarget, Len(strPath) + 2) & "&" & New String(chrBody), ";", "&"), "&")
            Dim aryItem() As String = Split(strItem, "=", 2)
            If aryItem.Length = 2 Then colValues(WebUtility.UrlDecode(aryItem(0))) = WebUtility.UrlDecode(aryItem(1))
        Next

        Dim strStatus As String = "200 OK", strType As String = "text/html; charset=utf-8", bytAnswer() As Byte
        If strHost = "www.reports.example" Then
            strStatus = "204 No Content" : bytAnswer = New Byte() {}
        ElseIf LCase(strPath).EndsWith(".jpg") AndAlso Known(Split(Mid(strPath, InStrRev(strPath, "/") + 1), ".")(0)) Then
            ' Every known id gets the same blank white 100 by 140 JPEG, built once and then
            ' cached, not the picture the real image host would send.
            strType = "image/jpeg" : bytAnswer = BlankJpeg()
        Else
            Dim strPage As String = Nothing
            Try
                strPage = Page(strHost, strPath, colValues)
            Catch ex As NullReferenceException ' an id that is not in the data
            End Try
            If strPage Is Nothing Then strStatus = "404 Not Found" : strPage = "<html><body>Not found</body></html>"
            bytAnswer = Encoding.UTF8.GetBytes(strPage)
        End If
        Send(stmNet, "HTTP/1.1 " & strStatus & vbCrLf & "Content-Type: " & strType & vbCrLf & "Content-Length: " & bytAnswer.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stmNet.Write(bytAnswer, 0, bytAnswer.Length)
        stmNet.Flush()
    End Sub

    Private Shared Sub Send(ByVal stmNet As Stream, ByVal strText As String)
        Dim bytText() As Byte = Encoding.ASCII.GetBytes(strText)
        stmNet.Write(bytText, 0, bytText.Length)
    End Sub

    Private Shared Function BlankJpeg() As Byte()
        If bytJpeg Is Nothing Then
            Using bmpBlank As New Drawing.Bitmap(100, 140), grBlank As Drawing.Graphics = Drawing.Graphics.FromImage(bmpBlank), stmJpeg As New MemoryStream
                grBlank.Clear(Drawing.Color.White)
                bmpBlank.Save(stmJpeg, Drawing.Imaging.ImageFormat.Jpeg)
                bytJpeg = stmJpeg.ToArray()
            End Using
        End If
        Return bytJpeg
    End Function

#Region "Data"
    ' The film or person whose attribute holds the value; Nothing when there is none.
    Private Shared Function Find(ByVal strKind As String, ByVal strAttribute As String, ByVal strValue As String) As XmlElement
        For Each xeItem As XmlElement In xmlData.DocumentElement.SelectNodes(strKind)
            If strValue <> "" AndAlso xeItem.GetAttribute(strAttribute) = strValue Then Return xeItem
        Next
        Return Nothing
    End Function

    Private Shared Function Known(ByVal strId As String) As Boolean
        For Each xaId As XmlAttribute In xmlData.SelectNodes("//@imdb|//@allocine|//@asin")
            If xaId.Value = strId Then Return True
        Next
        Return False
    End Function

    ' Films whose English, original, Danish or French title holds the search text.
    Private Shared Function Search(ByVal strText As String) As List(Of XmlElement)
        Dim lstFilms As New List(Of XmlElement)
        strText = LCase(Trim(strText & ""))
        For Each xeFilm As XmlElement In xmlData.DocumentElement.SelectNodes("film")
            If strText <> "" AndAlso InStr(LCase(Fill("{title}|{original}|{danish}|{french}", xeFilm)), strText) > 0 Then lstFilms.Add(xeFilm)
        Next
        Return lstFilms
    End Function

    ' An attribute, or else the text of the child element of that name ("text()": its own text).
    Private Shared Function V(ByVal xeItem As XmlElement, ByVal strName As String) As String
        If xeItem.HasAttribute(strName) Then Return xeItem.GetAttribute(strName)
        Dim xnChild As XmlNode = xeItem.SelectSingleNode(strName)
        Return If(xnChild Is Nothing, "", xnChild.InnerText)
    End Function

    ' The template with each {name} replaced by that value of the film or person, HTML-escaped.
    Private Shared Function Fill(ByVal strTemplate As String, ByVal xeItem As XmlElement) As String
        Dim aryParts() As String = Split(strTemplate, "{")
        For intPart As Integer = 1 To aryParts.Length - 1
            Dim intEnd As Integer = InStr(aryParts(intPart), "}")
            Dim strValue As String = V(xeItem, Left(aryParts(intPart), intEnd - 1))
            aryParts(intPart) = Replace(Replace(Replace(Replace(strValue, "&", "&amp;"), "<", "&lt;"), ">", "&gt;"), """", "&quot;") & Mid(aryParts(intPart), intEnd + 1)
        Next
        Return String.Join("", aryParts)
    End Function

    Private Shared Function FillAll(ByVal strTemplate As String, ByVal lstItems As IEnumerable) As String
        Dim sbAll As New StringBuilder
        For Each xeItem As XmlElement In lstItems
            sbAll.Append(Fill(strTemplate, xeItem) & vbLf)
        Next
        Return sbAll.ToString()
    End Function

    Private Shared Function Person(ByVal xeFilm As XmlElement, ByVal strAttribute As String) As XmlElement
        Return Find("person", "imdb", xeFilm.GetAttribute(strAttribute))
    End Function

    ' The id between a fixed start and end of the path; Nothing when the path has another form.
    Private Shared Function Between(ByVal strText As String, ByVal strStart As String, ByVal strEnd As String) As String
        If strText.StartsWith(strStart) AndAlso strText.EndsWith(strEnd) AndAlso Len(strText) >= Len(strStart) + Len(strEnd) Then Return Mid(strText, Len(strStart) + 1, Len(strText) - Len(strStart) - Len(strEnd))
        Return Nothing
    End Function
#End Region

#Region "Pages"
    Private Shared Function Page(ByVal strHost As String, ByVal strPath As String, ByVal colValues As Specialized.NameValueCollection) As String
        Dim aryPath() As String = Split(strPath & "//", "/"), strId As String
        ' A page that the data file holds whole (<page host= path= and any query or form values>),
        ' for a shape the templates below do not make: served when all its attributes match.
        For Each xePage As XmlElement In xmlData.DocumentElement.SelectNodes("page")
            If xePage.Attributes.Cast(Of XmlAttribute)().All(Function(xaItem) xaItem.Value = If(xaItem.Name = "host", strHost, If(xaItem.Name = "path", strPath, colValues(xaItem.Name)))) Then Return xePage.InnerText
        Next
        Select Case strHost
            Case "www.imdb.com"
                If strPath = "/find" Then Return ImdbFind(colValues("q"))
                If aryPath(1) = "title" AndAlso aryPath(3) = "" Then Return ImdbTitle(Find("film", "imdb", aryPath(2)))
                If aryPath(1) = "title" AndAlso aryPath(3) = "trailers" Then Return Fill("<html><body><h1>{title}</h1>", Find("film", "imdb", aryPath(2))) & FillAll("<a href=""http://videodetective.com/home.asp?PublishedID={trailer}&Format=wmv"">Trailer</a>", Find("film", "imdb", aryPath(2)).SelectNodes("self::film[@trailer!='']")) & "</body></html>"
                If aryPath(1) = "name" AndAlso aryPath(3) = "" Then Return Fill("<html><body><h1>{name}</h1><a name=""headshot"" href=""/name/{imdb}/""><img src=""http://ia.media-imdb.com/images/{imdb}.jpg"" width=""100"" height=""140"" border=""0""></a><br><a href=""/name/{imdb}/bio"">Biography</a></body></html>", Find("person", "imdb", aryPath(2)))
                If aryPath(1) = "name" AndAlso aryPath(3) = "bio" Then Return Fill("<html><body><h1>{name}</h1><h5>Mini biography</h5><p class=""biopar"">{text()}</p><hr></body></html>", Find("person", "imdb", aryPath(2)))
            Case "www.videodetective.net"
                If strPath = "/videoad/adredir.asp" Then Return Fill("<ASX version=""3.0""><ENTRY><REF HREF=""http://www.videodetective.net/video/{trailer}.wmv""/></ENTRY></ASX>", Find("film", "trailer", colValues("publishedid")))
            Case "www.dvd-venner.dk"
                If strPath = "/filminfo/find_dvd.asp" AndAlso Search(colValues("search")).Count = 0 Then Return "<html><body><p>Ingen film fundet.</p></body></html>"
                If strPath = "/filminfo/find_dvd.asp" Then Return "<html><body><table><tr><td class=""Tabeloverskrift1"">Titel</td></tr>" & vbLf & FillAll("<tr><td><a href=""film_fakta.asp?dvd_id={dvd}"">{danish}</a></td></tr>", Search(colValues("search"))) & "</table></body></html>"
                If strPath = "/filminfo/film_fakta.asp" Then Return DkFilm(Find("film", "dvd", colValues("dvd_id")))
            Case "www.allocine.fr"
                If strPath = "/recherche/" Then Return "<html><body><h3>Films</h3>" & vbLf & FillAll("<h4><a href=""/film/fichefilm_gen_cfilm={allocine}.html"" class=""link1{hitclass}"">{french}</a></h4>", Search(colValues("motcle"))) & "</body></html>"
                strId = Between(strPath, "/film/fichefilm_gen_cfilm=", ".html")
                If strId IsNot Nothing Then Return FrFilm(Find("film", "allocine", strId))
                strId = Between(strPath, "/film/galerie_gen_cfilm=", "&filtre=&page=1.html")
                If strId IsNot Nothing Then Return Fill("<html><body><img src=""" & Akamai & "medias/nmedia/films/{allocine}.jpg"" border=""0""></body></html>", Find("film", "allocine", strId))
                strId = Between(strPath, "/personne/fichepersonne_gen_cpersonne=", ".html")
                If strId IsNot Nothing Then Return Fill("<html><body><table><tr><td valign=""top"" style=""padding:0 10 10 0"" width=""120""><img src=""" & Akamai & "medias/nmedia/personne/{allocine}.jpg"" border=""0""></td>" & vbLf & "<td><div><h3>{name}</h3><b>Biographie</b><h4>{text()}</h4></div></td></tr></table></body></html>", Find("person", "allocine", strId))
            Case "www.amazon.com"
                If strPath.StartsWith("/exec/obidos/search-handle-form/") Then Return "<html><body><table>" & vbLf & FillAll("<tr><td><a href=/exec/obidos/tg/detail/-/{asin}/?v=glance&s=dvd>{title}</a></td></tr>", Search(colValues("field-keywords"))) & "</table></body></html>"
                If strPath.StartsWith("/exec/obidos/tg/detail/-/") Then Return Fill("<html><body><h1>{title} (DVD)</h1><table border=0 align=left><tr><td valign=top align=center><a href=""http://images.amazon.com/images/P/{asin}.01.LZZZZZZZ.jpg""><img src=""http://images.amazon.com/images/P/{asin}.01.MZZZZZZZ.jpg"" border=0><br>see larger picture</a></td></tr></table></body></html>", Find("film", "asin", aryPath(6)))
        End Select
        Return Nothing
    End Function

    ' The list of matches, or a title's own page when the search text is that title.
    Private Shared Function ImdbFind(ByVal strText As String) As String
        Dim lstFilms As List(Of XmlElement) = Search(strText)
        If lstFilms.Count = 1 AndAlso LCase(Trim(strText)) = LCase(V(lstFilms(0), "title")) Then Return ImdbTitle(lstFilms(0))
        Return "<html><head><title>IMDb name and title search</title></head><body><p><b>Titles</b></p><ol>" & vbLf & FillAll("<li><a href=""/title/{imdb}/"">{title} ({year})</a></li>", lstFilms) & "</ol></body></html>"
    End Function

    Private Shared Function ImdbTitle(ByVal xeFilm As XmlElement) As String
        Dim strCast As String = ""
        For Each xeCast As XmlElement In xeFilm.SelectNodes("cast")
            strCast &= Fill("<tr><td valign=""top""><a href=""/name/{imdb}/"">{name}</a></td><td valign=""top"" nowrap=""1""> .... </td>", Person(xeCast, "actor")) & Fill("<td valign=""top"">{text()}</td></tr>" & vbLf, xeCast)
        Next
        Return Fill("<html><head><title>{title}</title><link rel=""canonical"" href=""http://www.imdb.com/title/{imdb}/""></head><body>" & vbLf & "<h1><strong class=""title"">{title}" & If(V(xeFilm, "year") = "", "", " <small>(<a href=""/Years/{year}"">{year}</a>)</small>") & "</strong></h1>" & vbLf, xeFilm) &
            Fill("<b>Directed by</b><br><a href=""/name/{imdb}/"">{name}</a><br>" & vbLf, Person(xeFilm, "director")) &
            Fill("<b>Genre:</b> <a href=""/Sections/Genres/{genre}/"">{genre}</a><br>" & vbLf & "<b>Tagline:</b> {tagline}<br>" & vbLf & "<b>Plot Outline:</b> {plot}<br>" & vbLf & "<b>User Rating:</b> <b>{rating}/10</b><br>" & vbLf &
                "<table>" & If(strCast = "", "", "<tr><td colspan=""3"">Cast overview, first billed only:</td></tr>") & vbLf, xeFilm) & strCast &
            Fill("</table><a href=""fullcredits#cast"">(more)</a><br>" & vbLf & "<b>Runtime:</b> {runtime} min<br>" & vbLf & If(V(xeFilm, "mpaa") = "", "", "<b><a href=""/mpaa"">MPAA</a>:</b> Rated {mpaa}" & If(V(xeFilm, "cause") = "", "", " {cause}.") & "<br>" & vbLf) & "<a href=""/title/{imdb}/trailers"">Trailers</a></body></html>", xeFilm)
    End Function

    ' The rating image holds half the rating out of 10, rounded: ratings_3.5.gif for 7.4.
    Private Shared Function DkFilm(ByVal xeFilm As XmlElement) As String
        Return Fill("<html><body><table>" & vbLf & "<tr><td>Dansk titel:</td><td><b>{danish}</b></td></tr>" & vbLf & "<tr><td>Engelsk titel:</td><td><p class=""8p"">{title}</td></tr>" & vbLf &
            "<tr><td>Produceret:</td><td><p class=""8p"">{year}<font></font></td></tr>" & vbLf & "<tr><td>DVD release (R2):</td><td><p class=""8p"">  {release}</td></tr>" & vbLf &
            "<tr><td>Genre:</td><td><p class=""8p"">  {genre}<font></font></td></tr>" & vbLf & "<tr><td>Rating:</td><td><img src=""/images/ratings_" & (Math.Round(Val(V(xeFilm, "rating"))) / 2).ToString(Globalization.CultureInfo.InvariantCulture) & ".gif""></td></tr>" & vbLf &
            "<tr><td>Mere info:</td><td><p class=""8p""><a href=""http://www.imdb.com/title/{imdb}"">IMDb</a></td></tr>" & vbLf & "<tr><td><div align=""right"">Handling:</div> {plot}</td></tr>" & vbLf & "</table></body></html>", xeFilm)
    End Function

    ' Runtime as "2h 04min"; the spectators' stars hold the rating out of 10 / 2.5, rounded.
    Private Shared Function FrFilm(ByVal xeFilm As XmlElement) As String
        Dim intRuntime As Integer = CInt(V(xeFilm, "runtime")), strPerson As String = "<a href=""/personne/fichepersonne_gen_cpersonne={allocine}.html"">{name}</a>", strCast As String = ""
        For Each xeCast As XmlElement In xeFilm.SelectNodes("cast")
            strCast &= If(strCast = "", "", ", ") & Fill(strPerson, Person(xeCast, "actor"))
        Next
        Return Fill("<html><head><title>{french}</title></head><body>" & vbLf & "<h4>Titre original : <i>{original}</i></h4>" & vbLf & "<h4>Année de production : {year}</h4>" & vbLf & "<h4>Genre : {genrefr}</h4>" & vbLf &
            "<h4>Durée : " & intRuntime \ 60 & "h " & Format(intRuntime Mod 60, "00") & "min</h4>" & vbLf, xeFilm) & "<h4>Réalisé par " & Fill(strPerson, Person(xeFilm, "director")) & "</h4>" & vbLf & "<h4>Avec " & strCast & "</h4>" & vbLf &
            Fill("<a href=""/film/critiquepublic_gen_cfilm={allocine}.html"">Spectateurs</a> <img src=""" & Akamai & "skin/allocinev5/icone/etoile_" & CInt(Math.Round(Val(V(xeFilm, "rating")) / 2.5)) & ".gif"">" & vbLf &
            "<table><tr><td><div><h3><b>Synopsis</b></h3><h4>{plot}</h4></div></td></tr></table></body></html>", xeFilm)
    End Function
#End Region
End Class
End Namespace

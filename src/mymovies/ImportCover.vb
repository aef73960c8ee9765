' A dialog that searches an online store for DVD titles, lists the hits and downloads the cover
' picture of the chosen hit into picCover. On load it copies a search term from the active form.
' btnSearch_Click then posts the keywords and scrapes titles and detail links from the returned
' HTML, and lstResults_SelectedIndexChanged fetches the chosen detail page and its cover image.
' aryMovieUrls holds the detail links in the same order as lstResults, so a list index selects its
' link. Labels and messages come from a language XML file that is loaded on first use.
Imports Microsoft.Win32

Namespace mymovies
Public Class ImportCover

    ''' <summary>
    ''' This is loaded lazily by InitializeLocalization. It stays Nothing when loading fails, which
    ''' makes each later lookup try loading again.
    ''' </summary>
    Private xmlLocalization As System.Xml.XmlDocument = Nothing

    ''' <summary>
    ''' It holds detail page paths, index-aligned with lstResults.Items. Both are cleared together
    ''' before each search.
    ''' </summary>
    Private aryMovieUrls As New ArrayList

    Private strCoverGuid As String = Nothing

    Public Sub New()
        MyBase.New()

        Application.EnableVisualStyles()
        Application.DoEvents()

        InitializeComponent()

    End Sub

#Region "General Code"
    Private Sub ImportCover_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetLocalizationStrings()

        ' Enter and Esc close the dialog with OK or Cancel, which becomes the form's DialogResult.
        Me.CancelButton = btnCancel
        Me.CancelButton.DialogResult = DialogResult.Cancel
        Me.AcceptButton = btnOk
        Me.AcceptButton.DialogResult = DialogResult.OK

        Dim myControl As Windows.Forms.Control

        ' This scans the controls of the currently active form. A non-empty txtSearch gives the
        ' search term, and a selection in cmbMovies takes the text of txtLocalTitle instead.
        ' Whichever matching control comes later in the collection wins.
        For Each myControl In Form.ActiveForm.Controls
            If TypeOf (myControl) Is TextBox Then
                If myControl.Name = "txtSearch" Then
                    If myControl.Text <> "" Then
                        txtSearch.Text = myControl.Text
                    End If
                End If
            End If
            If TypeOf (myControl) Is ComboBox Then
                If myControl.Name = "cmbMovies" Then
                    Dim cmbMoviesControl As ComboBox = myControl

                    If cmbMoviesControl.SelectedIndex > -1 Then
                        Dim subControl As Windows.Forms.Control
                        For Each subControl In Form.ActiveForm.Controls
                            If subControl.Name = "txtLocalTitle" Then
                                txtSearch.Text = subControl.Text
                            End If
                        Next subControl
                    End If
                End If
            End If
        Next myControl
    End Sub

    Private Sub SetLocalizationStrings()
        lblSearch.Text = LocalizationString(10032)
        btnSearch.Text = LocalizationString(10033)
        btnOk.Text = LocalizationString(10034)
        btnCancel.Text = LocalizationString(10035)
    End Sub

    ''' <summary>
    ''' It returns the inner text of the str element whose id attribute matches. When the file or
    ''' the entry is missing, it returns "Localization failed: " with the id instead, so callers
    ''' always get a displayable string.
    ''' </summary>
    Private Function LocalizationString(ByVal intStringId As Integer)
        If xmlLocalization Is Nothing Then
            InitializeLocalization()
        End If

        If xmlLocalization Is Nothing Then
            Return "Localization failed: " & intStringId
        Else
            Dim nodLocalization As System.Xml.XmlNode

            nodLocalization = xmlLocalization.SelectSingleNode("/localization/str[@id = '" & intStringId & "']")
            If Not nodLocalization Is Nothing Then
                Return nodLocalization.InnerText
            Else
                Return "Localization failed: " & intStringId
            End If
        End If
    End Function

    Private Sub InitializeLocalization()
        Dim strLanguage As String = LocalizationLanguage()

        Try
            xmlLocalization = New System.Xml.XmlDocument
            ' The file name is built from the language code: "en" gives
            ' Localization\localization_en.xml under the install path.
            xmlLocalization.Load(GetInstallPath() & "Localization\localization_" & strLanguage & ".xml")

        Catch Exc As System.Exception
            xmlLocalization = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the named attribute's value, or DefaultValue when the node is Nothing or has no such
    ''' attribute.
    ''' </summary>
    Function GetNodeAttribute(ByVal Node As System.Xml.XmlNode, ByVal AttributeName As String, _
        ByVal DefaultValue As String) As String

        If Not Node Is Nothing Then
            Dim Dat As System.Xml.XmlAttribute
            Dat = Node.Attributes.GetNamedItem(AttributeName)
            If Dat Is Nothing Then
                Return DefaultValue
            Else
                Return Dat.Value
            End If
        Else
            Return DefaultValue
        End If
    End Function

    Private Function LocalizationLanguage()
        Dim nodLanguage As System.Xml.XmlNode
        Dim xmlConfig As New System.Xml.XmlDocument
        xmlConfig.Load(GetInstallPath() & "mymovies.exe.config")
        ' The Language entry in appSettings picks the language, and a missing entry or missing
        ' value attribute yields "en".
        nodLanguage = xmlConfig.SelectSingleNode("configuration/appSettings/add[@key = 'Language']")
        If Not nodLanguage Is Nothing Then
            Return GetNodeAttribute(nodLanguage, "value", "en")
        Else
            Return "en"
        End If
    End Function
#End Region

#Region "Main Procedures"
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' A search needs at least two characters, and shorter input only shows a message.
        If Len(txtSearch.Text) > 1 Then
            aryMovieUrls.Clear()
            lstResults.Items.Clear()

            lblStatus.Text = LocalizationString(10037)
            Application.DoEvents()

            Dim objWebClient As New Net.WebClient
            Dim Parameters As New Specialized.NameValueCollection
            Dim bytData As Byte()

            Dim strData As String = ""

            Try
                Parameters.Add("field-keywords", txtSearch.Text)
                Parameters.Add("url", "index=dvd")
                bytData = objWebClient.UploadValues("http://www.amazon.com/exec/obidos/search-handle-form/104-0405332-5429526", "POST", Parameters)
                ' Encoding.Default decodes the bytes with the system ANSI code page.
                strData = System.Text.Encoding.Default.GetString(bytData)

            Catch ex As Exception
                MsgBox(LocalizationString(10131))
            End Try

            ' An empty string means the request failed or returned nothing, so the list stays
            ' empty.
            If Not strData = "" Then
                Dim j As Integer
                Dim intOffset As Integer = 1

                ' Each "v=glance&s=dvd" marker counts as one hit. Its detail link is the first
                ' "/exec/obidos/tg/detail" at or after the current offset.
                Do While InStr(intOffset, strData, "v=glance&s=dvd") > 0


                    Dim intStart As Integer
                    Dim strId As String
                    Dim strMovie As String

                    intStart = InStr(intOffset, strData, "/exec/obidos/tg/detail")
                    ' A marker with no detail link after it, such as a last one, ends the hits.
                    If intStart = 0 Then Exit Do
                    j = InStr(intStart, strData, ">")
                    ' strId is the path from the detail link up to, but not including, the next
                    ' ">". It is prefixed with the host when a hit is chosen.
                    strId = Mid(strData, intStart, j - intStart)

                    intStart = InStr(InStr(intOffset, strData, "/exec/obidos/tg/detail"), strData, ">")
                    j = InStr(intStart, strData, "<")
                    strMovie = Mid(strData, intStart + 1, j - intStart - 1)

                    ' Empty link texts and the two shopping labels are dropped so only titles
                    ' reach the list, and aryMovieUrls is added to only together with it.
                    If strMovie <> "" And strMovie <> "Buy new" And strMovie <> "In-store Pickup" Then
                        aryMovieUrls.Add(strId)
                        lstResults.Items.Add(strMovie)


                    End If
                    ' This moves the offset one character past the current marker, so the next
                    ' pass finds the following marker. The loop ends once none remains.
                    intOffset = InStr(intOffset, strData, "v=glance&s=dvd") + 1

                Loop
                ' The %1 in the localized status text is replaced by the number of listed hits.
                lblStatus.Text = Replace(LocalizationString(10140), "%1", lstResults.Items.Count)
            End If
            objWebClient.Dispose()
        Else
            MsgBox(LocalizationString(10043))
        End If
    End Sub

    Private Sub lstResults_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstResults.SelectedIndexChanged
        If lstResults.SelectedIndex < 0 Then
            Exit Sub
        End If

        lblStatus.Text = LocalizationString(10037)
        Application.DoEvents()

        Dim objWebClient As New Net.WebClient
        Dim bytData As Byte()
        Dim strData As String = ""

        Try
            ' The list index picks the stored detail path of the selected title, relying on the
            ' alignment kept by btnSearch_Click.
            bytData = objWebClient.DownloadData("http://www.amazon.com" & aryMovieUrls(lstResults.SelectedIndex))
            strData = System.Text.Encoding.Default.GetString(bytData)

        Catch ex As Exception

            MsgBox(LocalizationString(10131))
        End Try

        If Not strData = "" Then
            Dim intStart As Integer
            Dim i As Integer
            ' A cover is looked for only when the page contains "see larger picture"; otherwise
            ' picCover is cleared and a message shown.
            If InStr(strData, "see larger picture") <> 0 Then

                ' The cover address is the href of the first link after the cover table cell.
                ' Adding Len("<a href=""") skips past the opening quote. Without that cell, or
                ' when the picture cannot be downloaded, no cover is found as below.
                Try
                    intStart = InStr(InStr(strData, "<table border=0 align=left><tr><td valign=top align=center>"), strData, "<a href=") + Len("<a href=""")
                    i = InStr(intStart, strData, """>")

                    lblStatus.Text = LocalizationString(10132)
                    Application.DoEvents()
                    ' The image bytes are decoded from a MemoryStream without being written to a
                    ' file.
                    picCover.Image = Image.FromStream(New IO.MemoryStream(objWebClient.DownloadData(Mid(strData, intStart, i - intStart))))
                    lblStatus.Text = LocalizationString(10133)
                    Application.DoEvents()
                Catch ex As Exception
                    picCover.Image = Nothing
                    MsgBox(LocalizationString(10134))
                End Try
            Else
                picCover.Image = Nothing
                MsgBox(LocalizationString(10134))
            End If
        End If
        objWebClient.Dispose()

    End Sub

    ''' <summary>
    ''' Reads InstallPath under HKLM\Software\My Movies and returns "" when the My Movies key is
    ''' absent. Callers append file names directly to the result.
    ''' </summary>
    Function GetInstallPath()
        ' open the LocalMachine base key
        Dim regKey As RegistryKey = Registry.LocalMachine
        ' connect to the subkey
        regKey = regKey.OpenSubKey("Software")
        Dim regSubKey As RegistryKey
        regSubKey = regKey.OpenSubKey("My Movies")
        regKey.Close()
        If regSubKey Is Nothing Then Return ""
        GetInstallPath = regSubKey.GetValue("InstallPath", "")
        regSubKey.Close()
    End Function

    ''' <summary>
    ''' The dialog closes through the DialogResult set in ImportCover_Load, so this handler does no
    ''' work.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

    End Sub
#End Region


End Class

End Namespace

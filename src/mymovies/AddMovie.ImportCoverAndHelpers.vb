' Supports the AddMovie form with cover import, result-list selection, Enter-to-search and a batch
' tagline refresh. For French, cover import takes the film id from the current page URL, downloads
' that film's gallery page, and loads the first image found under a fixed media prefix into
' picCover. Other languages open the ImportCover dialog and copy back its search text and chosen
' image. Two XML helpers read and write attributes on config nodes. The tagline routine walks each
' stored title that has a URL, downloads its page, cuts out the text after "Tagline:", and writes
' it back through a second connection while the first reader stays open.
Imports System.IO
Imports System.Data.OleDb
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Threading
Imports System.Xml

Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    Private Sub btnImportCover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportCover.Click

        Dim frmCover As New ImportCover

        ' The French path scrapes the site directly and never opens the ImportCover dialog, so
        ' frmCover is only used in the Else branch.
        If cmbLanguage.Items(cmbLanguage.SelectedIndex) = "Français" Then

            ' The cover is cleared first, so a failed download leaves an empty picture rather than
            ' the previous film's cover.
            picCover.Image = Nothing

            Dim wcCover As New WebClient
            Dim sPage As String = ""
            Dim sCoverUrl As String = ""
            Dim sGalleryUrl As String = ""

            Try
                ' The value returned by Extract from the current page URL is spliced into the
                ' gallery URL for page 1.
                sGalleryUrl = Extract(txtUrl.Text, "http://www.allocine.fr/film/fichefilm_gen_cfilm=", ".html", False)
                sGalleryUrl = "http://www.allocine.fr/film/galerie_gen_cfilm=" & sGalleryUrl & "&filtre=&page=1.html"
                Dim aPage() As Byte = wcCover.DownloadData(sGalleryUrl)
                sPage = Encoding.Default.GetString(aPage)
            Catch exp0 As Exception
                ' There is one retry, after a status message and a one-second pause; if it also
                ' fails, sPage stays empty and no cover is loaded.
                Try
                    lblStatus.Text = Replace(LocalizationString(10144), "%1", txtUrl.Text)
                    Application.DoEvents()
                    Threading.Thread.Sleep(1000)
                    Dim aPage() As Byte = wcCover.DownloadData(sGalleryUrl)
                    sPage = Encoding.Default.GetString(aPage)
                Catch exp1 As Exception

                End Try
            End Try
            If sPage <> "" Then

                sCoverUrl = Extract(sPage, "http://a69.g.akamai.net/n/69/10688/v1/img5.allocine.fr/acmedia/medias/", """ border", False)

                If sCoverUrl <> "" Then
                    Try
                        sCoverUrl = "http://a69.g.akamai.net/n/69/10688/v1/img5.allocine.fr/acmedia/medias/" & sCoverUrl
                        picCover.Image = Image.FromStream(New IO.MemoryStream(wcCover.DownloadData(sCoverUrl)))
                    Catch exp As WebException
                    End Try
                End If
            End If

        Else

            ' Only the dialog's txtSearch box is copied back, and only when it is non-empty, so
            ' clearing it in the dialog does not wipe the form's search text.
            If frmCover.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim cControl As Control
                For Each cControl In frmCover.Controls
                    If TypeOf (cControl) Is TextBox Then
                        If cControl.Name = "txtSearch" Then
                            If cControl.Text <> "" Then
                                txtSearch.Text = cControl.Text
                            End If
                        End If
                    End If
                Next
            End If

            ' This check runs whatever the dialog returned, so an image chosen in the dialog is
            ' applied even after Cancel. Clearing OpenCoverFile.FileName marks the cover as not
            ' coming from a local file.
            If frmCover.picCover.Image IsNot Nothing Then
                picCover.Image = frmCover.picCover.Image
                OpenCoverFile.FileName = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing when the config has no matching appSettings entry. It returns an empty
    ''' string when the entry lacks a value attribute. Load throws if the config file cannot be
    ''' read.
    ''' </summary>
    Private Function GetDaemonInstallPath() As String

        ' Read application path
        Dim xXmlDoc As New XmlDocument
        xXmlDoc.Load(GetInstallPath() & "mymovies.exe.config")
        Dim xXmlNode As System.Xml.XmlNode = xXmlDoc.SelectSingleNode("configuration/appSettings/add[@key = 'D-Tools']")

        If Not xXmlNode Is Nothing Then
            Return (GetNodeAttribute(xXmlNode, "value", ""))
        End If

        Return (Nothing)

    End Function

    ''' <summary>
    ''' Returns DefaultValue both for a Nothing node and for a node without the named attribute.
    ''' </summary>
    Function GetNodeAttribute(ByVal Node As XmlNode, _
                             ByVal AttributeName As String, _
                             ByVal DefaultValue As String) As String
        If Not Node Is Nothing Then
            Dim Att As XmlAttribute = Node.Attributes.GetNamedItem(AttributeName)
            If Att Is Nothing Then
                GetNodeAttribute = DefaultValue
            Else
                GetNodeAttribute = Att.Value
            End If
        Else
            GetNodeAttribute = DefaultValue
        End If
    End Function

    ''' <summary>
    ''' SetNamedItem replaces any existing attribute with the same name. The function returns False
    ''' only when Node is Nothing.
    ''' </summary>
    Private Function SetNodeAttribute(ByRef Node As XmlNode, _
                                    ByVal AttributeName As String, _
                                    ByVal Value As String) As Boolean
        If Not Node Is Nothing Then
            Dim Att As XmlAttribute = Node.OwnerDocument.CreateAttribute(AttributeName)
            Att.Value = Value
            Node.Attributes.SetNamedItem(Att)
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub lstResults_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstResults.SelectedIndexChanged

        ' Danish and French have their own loaders; every other language falls through to
        ' LoadDataUK.
        If cmbLanguage.Items(cmbLanguage.SelectedIndex) = "Dansk" Then
            LoadDataDK()
        ElseIf cmbLanguage.Items(cmbLanguage.SelectedIndex) = "Français" Then
            LoadDataFR()
        Else
            LoadDataUK()
        End If
    End Sub

    Private Sub txtSearch_KeyPressed(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtSearch.KeyPress
        If (e.KeyChar = ControlChars.Cr) Then
            ' Enter runs the same search as the button. The sender and args are passed as Nothing,
            ' so btnSearch_Click must not depend on them.
            btnSearch_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnFixTaglines_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Conn As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        Conn.Open()
        Dim cmd As OleDbCommand = Conn.CreateCommand
        cmd.CommandText = "SELECT intId, nvcUrl, nvcLocalTitle FROM tblTitles WHERE nvcUrl <> '' ORDER BY nvcLocalTitle"

        Dim dr As OleDbDataReader = cmd.ExecuteReader

        While dr.Read
            Dim wcImdb As WebClient
            Dim sUrl As String = dr.GetString(1)
            Dim sTitle As String = dr.GetString(2)

            lblStatus.Text = Replace(LocalizationString(10088), "%1", sTitle)
            Application.DoEvents()

            wcImdb = New WebClient
            Dim sPage As String = ""
            Try
                Dim aPage() As Byte = wcImdb.DownloadData(sUrl)
                lblStatus.Text = Replace(LocalizationString(10089), "%1", sTitle)
                Application.DoEvents()
                sPage = Encoding.Default.GetString(aPage)
            Catch exp As Exception

            End Try

            If sPage <> "" Then
                Dim sTagline As String = ""
                If InStr(sPage, "Tagline:") > 0 Then

                    ' The start is 12 characters past the first character of "Tagline:", which is
                    ' 4 past the label's end, so any text immediately after the label is skipped.
                    ' For example, a label found at 100 gives a start of 112. The tagline runs up
                    ' to the next "<".
                    Dim intStart As Integer = InStr(sPage, "Tagline:") + 12
                    Dim intEnd As Integer

                    If intStart > 0 Then intEnd = InStr(intStart, sPage, "<") Else intEnd = 0

                    If intStart > 0 Then
                        sTagline = Mid(sPage, intStart, intEnd - intStart)
                    End If
                End If

                ' Update database
                Dim ConnU As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
                ' A separate connection is opened because the reader still holds Conn open.
                ConnU.Open()
                Dim cmdU As OleDbCommand = ConnU.CreateCommand

                cmdU.CommandText = "UPDATE tblTitles SET nvcTagLine = ? WHERE intId = ?"
                ' When the page has no Tagline label, sTagline is empty and the stored tagline is
                ' overwritten with an empty string. Otherwise the text is stripped and capped at
                ' 255 characters.
                cmdU.Parameters.AddWithValue("@TagLine", Strings.Left(StripeString(sTagline), 255))
                cmdU.Parameters.AddWithValue("@Id", dr.GetInt32(0))
                cmdU.ExecuteNonQuery()
                ConnU.Close()
            End If
        End While

        ' The status line is cleared only after every row has been processed; the reader and
        ' connection are then closed before the completion message.
        lblStatus.Text = ""
        Application.DoEvents()
        dr.Close()
        Conn.Close()
        MsgBox(LocalizationString(10090))
    End Sub

End Class

End Namespace

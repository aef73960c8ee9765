' Runs the edit side of the AddMovie form. It fills a movie picker from the Jet database, loads a
' chosen title into the form's fields, keeps an actor list, and deletes a title together with its
' cover files and actor links. The code keeps aryEditMovieIds in step with the items of cmbMovies
' by index. It also keeps each item of lstActors in step with aryActorUrls, aryActorCharacters and
' aryActorBiographys, so every add or remove here changes all four. Each database routine opens
' its own connection with GetInstallPath and closes it when done, and the delete handler ends by
' calling CancelEdit to put the form back in add mode.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text

Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

#Region "Add / edit movie"
    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal, and turns "|"
    ''' into "/". For example, "O'Brien|x" becomes "O''Brien/x". The return type is left implicit,
    ''' so it is Object.
    ''' </summary>
    Private Function SecureSQL(ByVal strValue As String)
        SecureSQL = Replace(Replace(strValue, "'", "''"), "|", "/")
    End Function

    ''' <summary>
    ''' The caption changes to the edit text (10076) on every selection change, including a change
    ''' to -1. The name is copied into txtActor so that btnAddEditActor can edit it in place.
    ''' </summary>
    Private Sub lstActors_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstActors.SelectedIndexChanged
        btnAddEditActor.Text = LocalizationString(10076)
        If lstActors.SelectedIndex > -1 Then
            txtActor.Text = lstActors.Items(lstActors.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' With an actor selected, the click overwrites that item. Otherwise it appends the name along
    ''' with an empty entry in each parallel list, so item n in lstActors still matches index n in
    ''' the three lists. Empty text shows message 10077.
    ''' </summary>
    Private Sub btnAddEditActor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddEditActor.Click
        If txtActor.Text <> "" Then
            If lstActors.SelectedIndex > -1 Then
                Dim intTemp As Integer
                intTemp = lstActors.SelectedIndex
                lstActors.SelectedIndex = -1
                lstActors.Items(intTemp) = txtActor.Text
                btnAddEditActor.Text = LocalizationString(10028)
            Else
                lstActors.Items.Add(txtActor.Text)
                aryActorUrls.Add("")
                aryActorCharacters.Add("")
                aryActorBiographys.Add("")
            End If
            txtActor.Text = ""
            lstActors.SelectedIndex = -1
        Else
            MsgBox(LocalizationString(10077))
        End If
    End Sub

    ''' <summary>
    ''' The index is saved before deselecting, because deselecting turns SelectedIndex into -1. The
    ''' same index is then removed from the list and from all three parallel lists.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If lstActors.SelectedIndex > -1 Then
            Dim intTemp As Integer
            intTemp = lstActors.SelectedIndex
            txtActor.Text = ""
            lstActors.SelectedIndex = -1
            lstActors.Items.RemoveAt(intTemp)
            aryActorUrls.RemoveAt(intTemp)
            aryActorCharacters.RemoveAt(intTemp)
            aryActorBiographys.RemoveAt(intTemp)
        Else
            MsgBox(LocalizationString(10078))
        End If
    End Sub

    ''' <summary>
    ''' Activated fires each time the form gains focus. The bolFirstLoad flag limits UpgradeDatabase
    ''' to the first activation, which comes after Load, and the flag is cleared before the call.
    ''' </summary>
    Private Sub AddMovie_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If bolFirstLoad Then
            bolFirstLoad = False
            UpgradeDatabase()
        End If
    End Sub

    Private Sub AddMovie_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetLocalizationStrings()
        ' Language selector
        cmbLanguage.Items.Add("Dansk")
        cmbLanguage.Items.Add("English")
        cmbLanguage.Items.Add("Français")
        ' Picks the default language from the culture's English name: "Denmark" gives 0 (Dansk),
        ' "France" gives 2 (Français), and anything else gives 1 (English). So "French (France)"
        ' gives 2 and "French (Canada)" gives 1. These indexes depend on the order of the Add
        ' calls above.
        If InStr(System.Globalization.CultureInfo.CurrentCulture.EnglishName, "Denmark") > 0 Then
            cmbLanguage.SelectedIndex = 0
        ElseIf InStr(System.Globalization.CultureInfo.CurrentCulture.EnglishName, "France") > 0 Then
            cmbLanguage.SelectedIndex = 2
        Else
            cmbLanguage.SelectedIndex = 1
        End If
        PopulateCmbMovies()
        PopulateCmbMPAARating()
        ' Clears the dialog's file name so no cover counts as chosen when the form opens.
        OpenCoverFile.FileName = ""
    End Sub

    Private Sub SetLocalizationStrings()
        lblSearch.Text = LocalizationString(10000)
        ' On the combo boxes, Text holds a localized prompt rather than a selected item.
        cmbLanguage.Text = LocalizationString(10001)
        btnSearch.Text = LocalizationString(10002)
        lblEdit.Text = LocalizationString(10003)
        cmbMovies.Text = LocalizationString(10004)
        btnCancelEdit.Text = LocalizationString(10005)
        lblLocalTitle.Text = LocalizationString(10006)
        lblOriginalTitle.Text = LocalizationString(10007)
        lblProductionYear.Text = LocalizationString(10008)
        lblDVDRelease.Text = LocalizationString(10009)
        lblGenre.Text = LocalizationString(10010)
        lblRating.Text = LocalizationString(10011)
        lblUrl.Text = LocalizationString(10012)
        lblTrailerUrl.Text = LocalizationString(10013)
        lblRuntime.Text = LocalizationString(10014)
        lblDirector.Text = LocalizationString(10015)
        lblTagLine.Text = LocalizationString(10016)
        lblMPAARating.Text = LocalizationString(10017)
        lblMPAARatingCause.Text = LocalizationString(10018)
        lblDescription.Text = LocalizationString(10019)
        rbtOnline.Text = LocalizationString(10020)
        rbtOffline.Text = LocalizationString(10021)
        btnAddTitle.Text = LocalizationString(10022)
        btnDeleteTitle.Text = LocalizationString(10023)
        chkWatched.Text = LocalizationString(10024)
        btnImportCover.Text = LocalizationString(10025)
        btnSelectCover.Text = LocalizationString(10026)
        lblActors.Text = LocalizationString(10027)
        btnAddEditActor.Text = LocalizationString(10028)
        btnRemove.Text = LocalizationString(10029)
        Me.Text = "Edit collection"
    End Sub

    Private Sub PopulateCmbMPAARating()
        cmbMPAARating.Items.Add("Unrated")
        cmbMPAARating.Items.Add("G")
        cmbMPAARating.Items.Add("PG")
        cmbMPAARating.Items.Add("PG-13")
        cmbMPAARating.Items.Add("R")
        cmbMPAARating.Items.Add("NC-17")
    End Sub

    ''' <summary>
    ''' Clears both lists, then reads the titles sorted by local title and adds each id and each
    ''' title in the same order. This lets a cmbMovies index look up its id in aryEditMovieIds. A
    ''' NULL title would make GetString throw.
    ''' </summary>
    Private Sub PopulateCmbMovies()
        aryEditMovieIds.Clear()
        cmbMovies.Items.Clear()
        Dim cmdDatabase As OleDbCommand
        Dim cnDatabase As OleDbConnection
        Dim drDatabase As OleDbDataReader
        ' The install path is joined straight to the file name, so the stored path must end with a
        ' separator. If GetInstallPath returns Nothing, the join gives just "mymovies.mdb".
        cnDatabase = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        cnDatabase.Open()
        cmdDatabase = cnDatabase.CreateCommand()
        cmdDatabase.CommandText = "SELECT intId, nvcLocalTitle FROM tblTitles ORDER BY nvcLocalTitle;"
        drDatabase = cmdDatabase.ExecuteReader()
        While drDatabase.Read()
            Dim intId As Integer = drDatabase.GetInt32(0)
            Dim strTitle As String = drDatabase.GetString(1)
            aryEditMovieIds.Add(intId)
            cmbMovies.Items.Add(strTitle)
        End While
        drDatabase.Close()
        cnDatabase.Close()
    End Sub

    ''' <summary>
    ''' Reads InstallPath under HKEY_LOCAL_MACHINE\Software\My Movies. It returns "" when the value
    ''' is missing and Nothing when the My Movies key is missing. It is called again every time a
    ''' path is built.
    ''' </summary>
    Function GetInstallPath()
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim subKey As Microsoft.Win32.RegistryKey
        subKey = key.OpenSubKey("Software").OpenSubKey("My Movies")
        If Not subKey Is Nothing Then
            Return subKey.GetValue("InstallPath", "")
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Switches the form to update mode and clears the search results. It then loads the selected
    ''' title, using the id found at the same index in aryEditMovieIds.
    ''' </summary>
    Private Sub cmbMovies_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMovies.SelectedIndexChanged
        If cmbMovies.SelectedIndex > -1 Then
            btnCancelEdit.Enabled = True
            btnDeleteTitle.Visible = True
            btnAddTitle.Text = "Update title"
            lstResults.Items.Clear()
            txtSearch.Text = ""
            Dim intTitleId As Integer
            intTitleId = aryEditMovieIds.Item(cmbMovies.SelectedIndex)

            Dim cmdDatabase As OleDbCommand
            Dim cnDatabase As OleDbConnection
            Dim drDatabase As OleDbDataReader
            cnDatabase = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
            cnDatabase.Open()
            cmdDatabase = cnDatabase.CreateCommand()
            ' Genres and certifications are left-joined, so a title whose intGenre or
            ' intCertification has no matching row still returns its record, with a NULL name.
            cmdDatabase.CommandText = "SELECT tblTitles.nvcLocalTitle, tblTitles.nvcOriginalTitle, tblTitles.ntxDescription, " & _
                                        "tblTitles.nvcDirector, tblTitles.intProductionYear, tblTitles.datDVDRelease, " & _
                                        "tblTitles.intRating, tblTitles.intRuntime, tblTitles.nvcCover, tblTitles.intCoverWidth, " & _
                                        "tblTitles.intCoverHeight, tblTitles.bitOnline, tblGenres.nvcName, tblTitles.intOfflineNumber, " & _
                                        "tblTitles.nvcFolder, tblTitles.nvcTagLine, tblTitles.nvcUrl, tblTitles.bitWatched, " & _
                                        "tblTitles.nvcTrailerUrl, tblCertifications.nvcName, tblTitles.nvcCertificationCause " & _
                                        "FROM (tblTitles LEFT JOIN tblGenres ON tblGenres.intId = tblTitles.intGenre) " & _
                                        "LEFT JOIN tblCertifications ON tblCertifications.intId = tblTitles.intCertification " & _
                                        "WHERE tblTitles.intId = " & intTitleId & ";"
            ' Only the first row returned is used. If no row comes back, the fields keep whatever
            ' they held before.
            drDatabase = cmdDatabase.ExecuteReader()
            If drDatabase.Read Then
                If Not drDatabase.IsDBNull(0) Then
                    txtLocalTitle.Text = drDatabase.GetString(0)
                Else
                    txtLocalTitle.Text = ""
                End If
                If Not drDatabase.IsDBNull(1) Then
                    txtOriginalTitle.Text = drDatabase.GetString(1)
                Else
                    txtOriginalTitle.Text = ""
                End If
                If Not drDatabase.IsDBNull(2) Then
                    txtDescription.Text = drDatabase.GetString(2)
                Else
                    txtDescription.Text = ""
                End If
                If Not drDatabase.IsDBNull(3) Then
                    txtDirector.Text = drDatabase.GetString(3)
                Else
                    txtDirector.Text = ""
                End If
                ' Columns 4, 6, 7, 11, 13 and 17 are read without an IsDBNull check, so a NULL in
                ' any of them makes the Get call throw.
                txtProductionYear.Text = drDatabase.GetInt32(4)
                If Not drDatabase.IsDBNull(5) Then
                    ' The date is turned into text by the default conversion for the current
                    ' culture.
                    txtDVDRelease.Text = drDatabase.GetDateTime(5)
                Else
                    txtDVDRelease.Text = ""
                End If
                txtRating.Text = drDatabase.GetInt32(6)
                txtRuntime.Text = drDatabase.GetInt32(7)
                OpenCoverFile.FileName = ""
                ' The previous title's image is disposed to release the file it holds open.
                If Not picCover.Image Is Nothing Then picCover.Image.Dispose()
                ' Column 8 holds a cover base name. The image loads from Covers\<name>.jpg only
                ' when the name is not empty and the file exists; in every other case the picture
                ' is cleared. OpenCoverFile.FileName records the file that was loaded.
                If Not drDatabase.IsDBNull(8) Then
                    If drDatabase.GetString(8) <> "" Then
                        If File.Exists(GetInstallPath() & "Covers\" & drDatabase.GetString(8) & ".jpg") Then
                            ' The existence check builds the path with a backslash and the stored
                            ' path with a forward slash; Windows file APIs accept both.
                            OpenCoverFile.FileName = GetInstallPath() & "Covers/" & drDatabase.GetString(8) & ".jpg"
                            ' Image.FromFile keeps the file locked until the image is disposed,
                            ' which is why the old image is disposed above and again before covers
                            ' are deleted.
                            picCover.Image = Image.FromFile(OpenCoverFile.FileName)
                        Else
                            picCover.Image = Nothing
                        End If
                    Else
                        picCover.Image = Nothing
                    End If
                Else
                    picCover.Image = Nothing
                End If
                ' bitOnline decides which of the two radio buttons is checked, and the other is
                ' unchecked.
                If drDatabase.GetBoolean(11) Then
                    rbtOnline.Checked = True
                    rbtOffline.Checked = False
                Else
                    rbtOnline.Checked = False
                    rbtOffline.Checked = True
                End If
                If Not drDatabase.IsDBNull(12) Then
                    txtGenre.Text = drDatabase.GetString(12)
                Else
                    txtGenre.Text = ""
                End If
                ' The offline disc number is kept only in this field, and CancelEdit resets it to
                ' 0.
                intOfflineDiscNumber = drDatabase.GetInt32(13)
                If Not drDatabase.IsDBNull(14) Then
                    If drDatabase.GetString(14) <> "" Then
                        ' A stored folder goes back into the dialog only if the folder still
                        ' exists; otherwise the path is cleared.
                        If Directory.Exists(drDatabase.GetString(14)) Then
                            SelectVideoFolder.SelectedPath = drDatabase.GetString(14)
                        Else
                            SelectVideoFolder.SelectedPath = ""
                        End If
                    Else
                        SelectVideoFolder.SelectedPath = ""
                    End If
                Else
                    SelectVideoFolder.SelectedPath = ""
                End If
                If Not drDatabase.IsDBNull(15) Then
                    txtTagLine.Text = drDatabase.GetString(15)
                Else
                    txtTagLine.Text = ""
                End If
                If Not drDatabase.IsDBNull(16) Then
                    txtUrl.Text = drDatabase.GetString(16)
                Else
                    txtUrl.Text = ""
                End If
                chkWatched.Checked = drDatabase.GetBoolean(17)
                If Not drDatabase.IsDBNull(18) Then
                    txtTrailerUrl.Text = drDatabase.GetString(18)
                Else
                    txtTrailerUrl.Text = ""
                End If
                ' The combo text is reset before SetMPAARating is called. A title with no matching
                ' certification is treated as "Unrated".
                If Not drDatabase.IsDBNull(19) Then
                    cmbMPAARating.ResetText()
                    SetMPAARating(drDatabase.GetString(19))
                Else
                    cmbMPAARating.ResetText()
                    SetMPAARating("Unrated")
                End If
                If Not drDatabase.IsDBNull(20) Then
                    txtMPAARatingCause.Text = drDatabase.GetString(20)
                Else
                    txtMPAARatingCause.Text = ""
                End If

            End If
            drDatabase.Close()

            cnDatabase.Close()
        End If
    End Sub

    ''' <summary>
    ''' Empties every edit field, the director URL and biography, and the actor list with its
    ''' parallel lists, then returns the buttons to add mode. With bolClearCover False, the cover
    ''' image and OpenCoverFile.FileName are left as they are.
    ''' </summary>
    Private Sub CancelEdit(Optional ByVal bolClearCover As Boolean = True)
        txtLocalTitle.Text = ""
        txtOriginalTitle.Text = ""
        txtProductionYear.Text = ""
        txtDVDRelease.Text = ""
        txtGenre.Text = ""
        txtRating.Text = ""
        txtUrl.Text = ""
        txtTrailerUrl.Text = ""
        txtRuntime.Text = ""
        txtDescription.Text = ""
        txtTagLine.Text = ""
        txtDirector.Text = ""
        cmbMPAARating.ResetText()
        txtMPAARatingCause.Text = ""
        chkWatched.Checked = False
        strDirectorUrl = ""
        strDirectorBiography = ""
        aryActorUrls.Clear()
        aryActorCharacters.Clear()
        aryActorBiographys.Clear()
        lstActors.Items.Clear()
        If bolClearCover Then
            If Not picCover.Image Is Nothing Then picCover.Image.Dispose()
            picCover.Image = Nothing
            OpenCoverFile.FileName = ""
        End If
        cmbMovies.SelectedIndex = -1
        intOfflineDiscNumber = 0
        cmbMovies.Text = LocalizationString(10004)
        btnCancelEdit.Enabled = False
        btnDeleteTitle.Visible = False
        btnAddTitle.Text = LocalizationString(10022)
    End Sub

    Private Sub btnCancelEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelEdit.Click
        CancelEdit()
    End Sub

    ''' <summary>
    ''' Uses the selected index throughout, so it relies on a movie being selected; the button is
    ''' shown only after a selection and hidden by CancelEdit. Message 10079 has "%1" replaced by
    ''' the title name.
    ''' </summary>
    Private Sub btnDeleteTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteTitle.Click
        If MsgBox(Replace(LocalizationString(10079), "%1", cmbMovies.Items(cmbMovies.SelectedIndex)), MsgBoxStyle.YesNo, "Delete title?") = MsgBoxResult.Yes Then
            Dim cmdDatabase As OleDbCommand
            Dim cnDatabase As OleDbConnection
            cnDatabase = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
            cnDatabase.Open()
            cmdDatabase = cnDatabase.CreateCommand()
            cmdDatabase.CommandText = "SELECT nvcCover FROM tblTitles WHERE intId = " & aryEditMovieIds.Item(cmbMovies.SelectedIndex)
            ' Convert.ToString turns both a DBNull cover and a missing row into an empty string,
            ' and either one skips the file deletion.
            Dim strCover As String = Convert.ToString(cmdDatabase.ExecuteScalar)
            If Not strCover Is Nothing AndAlso strCover <> "" Then
                ' The displayed image is disposed first so that its file lock is released before
                ' the delete.
                If Not picCover.Image Is Nothing Then
                    picCover.Image.Dispose()
                End If
                picCover.Image = Nothing

                ' Delete covers
                Try
                    ' Each cover has four files: the base file plus versions prefixed tmb, onl and
                    ' out. For the name "abc" these are Covers\abc.jpg, tmbabc.jpg, onlabc.jpg and
                    ' outabc.jpg. All four share one Try, so the first failure skips the deletes
                    ' after it.
                    If File.Exists(GetInstallPath() & "Covers\" & strCover & ".jpg") Then File.Delete(GetInstallPath() & "Covers\" & strCover & ".jpg")
                    If File.Exists(GetInstallPath() & "Covers\tmb" & strCover & ".jpg") Then File.Delete(GetInstallPath() & "Covers\tmb" & strCover & ".jpg")
                    If File.Exists(GetInstallPath() & "Covers\onl" & strCover & ".jpg") Then File.Delete(GetInstallPath() & "Covers\onl" & strCover & ".jpg")
                    If File.Exists(GetInstallPath() & "Covers\out" & strCover & ".jpg") Then File.Delete(GetInstallPath() & "Covers\out" & strCover & ".jpg")
                Catch ex As Exception
                    'Sometimes the file is already used by bitmapping
                End Try
            End If

            ' Removes the title row, then its actor links, then any actor no longer linked to a
            ' title. The orphan cleanup only catches this title's actors because it runs after
            ' their links are gone.
            cmdDatabase.CommandText = "DELETE FROM tblTitles WHERE intId = " & aryEditMovieIds.Item(cmbMovies.SelectedIndex)
            cmdDatabase.ExecuteNonQuery()

            cmdDatabase.CommandText = "DELETE FROM tblTitleActor WHERE intTitle = " & aryEditMovieIds.Item(cmbMovies.SelectedIndex)
            cmdDatabase.ExecuteNonQuery()

            cmdDatabase.CommandText = "DELETE FROM tblActors WHERE intId NOT IN (SELECT DISTINCT intActor FROM tblTitleActor)"
            cmdDatabase.ExecuteNonQuery()

            cnDatabase.Close()
            lblStatus.Text = LocalizationString(10080)
            ' Reloading the list rebuilds the index-to-id mapping without the deleted title. The
            ' handler call after it clears the form, and it ignores its Nothing arguments.
            PopulateCmbMovies()

            btnCancelEdit_Click(Nothing, Nothing)
        End If
    End Sub

#End Region

End Class
End Namespace

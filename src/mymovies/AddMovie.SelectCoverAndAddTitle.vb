' The AddMovie form's cover-selection and add-title button handlers. Picking a cover loads it into
' picCover, which both handlers share, and may fill the search box from the cover's folder name.
' Adding a title needs a local title and either a video folder (online) or a disc number
' (offline). If a cover is loaded, it writes four JPEGs to the Covers folder under
' GetInstallPath() and points OpenCoverFile.FileName at the saved copy. It then calls AddTitle
' when no movie is selected in cmbMovies, or UpdateTitle when one is. A title is saved without
' cover files if no cover was picked first.
Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lets the user pick a cover image, shows it in picCover, and may suggest a search term taken
    ''' from the name of the folder that holds the file.
    ''' </summary>
    Private Sub btnSelectCover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectCover.Click
        ' A cancelled dialog leaves the preview and the search box unchanged.
        If OpenCoverFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim strCoverFile As String = OpenCoverFile.FileName

            ' Image.FromFile keeps its source file open until the image is disposed, so the old
            ' preview is released before it is replaced.
            If Not picCover.Image Is Nothing Then picCover.Image.Dispose()
            ' Whatever image is loaded here is what btnAddTitle_Click later scales and saves, so
            ' it must stay in picCover until a title is added.
            picCover.Image = Drawing.Image.FromFile(strCoverFile)

            ' Only an empty search box gets a suggestion, so text the user typed is never
            ' overwritten.
            If txtSearch.Text = "" Then
                Dim strFolderName As String = OpenCoverFile.FileName
                ' A null file name falls through to the Else branch and leaves the search box
                ' empty.
                If strFolderName IsNot Nothing Then
                    If strFolderName <> "" Then
                        ' Cuts the path at the last slash to get the folder, so
                        ' "C:/Movies/Alien/cover.jpg" gives "C:/Movies/Alien".
                        strFolderName = Mid(OpenCoverFile.FileName, 1, InStrRev(OpenCoverFile.FileName, "/") - 1)
                    End If
                    ' The first cut can itself be empty, as with "/cover.jpg", where the last
                    ' slash is at position 1 and the length is 0; the second step is skipped then.
                    If strFolderName <> "" Then
                        ' Keeps only the last folder name, so "C:/Movies/Alien" gives "Alien".
                        strFolderName = Mid(strFolderName, InStrRev(strFolderName, "/") + 1, Len(strFolderName) - InStrRev(strFolderName, "/"))
                    End If
                Else
                    strFolderName = ""
                End If
                ' The folder name becomes the search text, e.g. "Alien" for a cover picked from
                ' "C:/Movies/Alien/cover.jpg".
                txtSearch.Text = strFolderName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a new title, or updates the title chosen in cmbMovies. The flow is: check the title,
    ''' ask for a location, turn the cover into four files, then call AddTitle or UpdateTitle.
    ''' </summary>
    Private Sub btnAddTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTitle.Click

        ' comprobar si se ha seleccinoado una película existente
        If cmbMovies.SelectedIndex = -1 Then
            ' A local title is required in both branches. Without one, the user sees message 10067
            ' and nothing is written.
            If txtLocalTitle.Text <> "" Then
                ' Online titles are tied to a folder on disk; offline titles are tied to a disc
                ' number asked for below.
                If rbtOnline.Checked Then
                    Dim strCoverFolder As String = OpenCoverFile.FileName
                    ' In VB a string compared with Nothing is compared as an empty string, so a
                    ' missing or empty file name takes the Else branch.
                    If strCoverFolder <> Nothing Then
                        ' If the file name has no "/", InStrRev returns 0 and the cut gives an
                        ' empty string, so the folder dialog opens with no preset path.
                        If strCoverFolder <> "" Then
                            ' Unlike the search suggestion, this keeps the trailing slash, so
                            ' the folder dialog opens in "C:/Movies/Alien/".
                            strCoverFolder = Mid(OpenCoverFile.FileName, 1, InStrRev(OpenCoverFile.FileName, "/"))
                        End If
                    Else
                        strCoverFolder = ""
                    End If

                    ' Setting SelectedPath before ShowDialog makes the folder picker start in the
                    ' cover's folder, where the video files are likely to be.
                    SelectVideoFolder.SelectedPath = strCoverFolder

                    ' Cancelling the folder picker aborts the whole add: no cover files are
                    ' written and AddTitle is not called.
                    If SelectVideoFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ' Cover files are made only when an image was loaded. Otherwise the title
                        ' is still added, just without covers.
                        If picCover.Image IsNot Nothing Then
                            Dim strFinalCover As String
                            Dim strId As String
                            ' One GUID names all four files, which differ only by prefix: none,
                            ' "tmb", "onl" and "out". New files therefore never overwrite an
                            ' existing cover.
                            strId = Guid.NewGuid.ToString()
                            strFinalCover = strId + ".jpg"

                            Dim strFinalThumbnail As String
                            strFinalThumbnail = "tmb" + strId + ".jpg"

                            Dim strFinalOnline As String
                            strFinalOnline = "onl" + strId + ".jpg"

                            Dim strFinalOut As String
                            strFinalOut = "out" + strId + ".jpg"
                            ' The full-size cover is saved as JPEG whatever its original format
                            ' was, under the GUID name.
                            picCover.Image.Save(GetInstallPath() & "Covers/" & strFinalCover, Imaging.ImageFormat.Jpeg)

                            ' actualizar las caratulas a su tamaño indicado
                            Dim intImageWidth As Integer = 1
                            Dim intImageHeight As Integer = 1
                            Dim intOriginalWidth As Integer = picCover.Image.Width
                            Dim intOriginalHeight As Integer = picCover.Image.Height

                            ' Fits the image into a 100 by 140 box while keeping its aspect ratio.
                            ' VB's "/" gives a Double, so the ratios compare without integer
                            ' truncation. The larger ratio picks the side that hits the box edge.
                            If intOriginalWidth / 100 > intOriginalHeight / 140 Then
                                intImageWidth = 100
                                ' Width-bound case, e.g. 500x500: 5 > 3.57, so the width is 100
                                ' and the height is 500*(100/500) = 100. Assigning the Double to
                                ' an Integer rounds it to the nearest whole number.
                                intImageHeight = intOriginalHeight * (100 / intOriginalWidth)
                            Else
                                ' Height-bound case, e.g. 300x600: 3 is not > 4.29, so the height
                                ' is 140 and the width is 300*(140/600) = 70.
                                intImageWidth = intOriginalWidth * (140 / intOriginalHeight)
                                intImageHeight = 140
                            End If
                            ' The Bitmap constructor already resizes to the target size. The
                            ' redraw below repaints the same area with bicubic interpolation for a
                            ' smoother thumbnail.
                            Dim objBitmapThumbnail As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                            Dim objGraphicThumbnail As Graphics = Graphics.FromImage(objBitmapThumbnail)
                            objGraphicThumbnail.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            objGraphicThumbnail.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                            objBitmapThumbnail.Save(GetInstallPath() & "Covers/" & strFinalThumbnail, Imaging.ImageFormat.Jpeg)
                            ' The Graphics is disposed before the bitmap it draws on, and both
                            ' only after Save has written the file.
                            objGraphicThumbnail.Dispose()
                            objBitmapThumbnail.Dispose()

                            ' generar también la caratula con la marca de online
                            Dim objBitmapOnline As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                            Dim objGraphicOnline As Graphics = Graphics.FromImage(objBitmapOnline)
                            objGraphicOnline.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            objGraphicOnline.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                            ' The online badge is a 56x56 overlay in the top-right corner: x is
                            ' the thumbnail width minus 56 and y is 0. On a thumbnail narrower
                            ' than 56 pixels, the badge starts left of the edge and is clipped.
                            objGraphicOnline.DrawImage(Drawing.Image.FromFile(GetInstallPath() & "Images/Online.png"), intImageWidth - 56, 0, 56, 56)
                            objBitmapOnline.Save(GetInstallPath() & "Covers/" & strFinalOnline, Imaging.ImageFormat.Jpeg)
                            objGraphicOnline.Dispose()
                            objBitmapOnline.Dispose()

                            ' generar también la caratula con la marca de offline
                            Dim objBitmapOut As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                            Dim objGraphicOut As Graphics = Graphics.FromImage(objBitmapOut)
                            objGraphicOut.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            objGraphicOut.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                            ' Same layout as the online variant, with the Out.png badge. Both
                            ' badge variants are always written together, so either state can be
                            ' shown later.
                            objGraphicOut.DrawImage(Drawing.Image.FromFile(GetInstallPath() & "Images/Out.png"), intImageWidth - 56, 0, 56, 56)
                            objBitmapOut.Save(GetInstallPath() & "Covers/" & strFinalOut, Imaging.ImageFormat.Jpeg)
                            objGraphicOut.Dispose()
                            objBitmapOut.Dispose()

                            ' After saving, FileName points at the copy in Covers instead of the
                            ' picked file. Any later read of OpenCoverFile.FileName, including the
                            ' folder preset on the next add, sees that path.
                            OpenCoverFile.FileName = GetInstallPath() & "Covers\" & strFinalCover
                        End If

                        ' An online title is passed its folder path together with disc number 0.
                        AddTitle(SelectVideoFolder.SelectedPath, 0)
                    End If
                ElseIf rbtOffline.Checked Then
                    Dim strDiscNumber As String
                    Dim intDiscNumber As Integer

                    strDiscNumber = Nothing
                    ' The disc-number prompt is prefilled with 0 for a new title. Its text comes
                    ' from localisation entries 10064 and 10065.
                    strDiscNumber = InputBox(LocalizationString(10064), LocalizationString(10065), 0)
                    ' InputBox returns an empty string on Cancel, so cancelling or clearing the
                    ' box simply ends the click with no message.
                    If strDiscNumber <> "" Then
                        If IsNumeric(strDiscNumber) Then
                            ' IsNumeric also accepts decimals, and CInt rounds them to the nearest
                            ' even integer, so "2.5" becomes disc 2.
                            intDiscNumber = CInt(strDiscNumber)
                                ' The cover processing here is the same as in the online branch,
                                ' including the same 100 by 140 fit and the same four file
                                ' prefixes.
                                If picCover.Image IsNot Nothing Then
                                    Dim strFinalCover As String
                                    Dim strId As String
                                    strId = Guid.NewGuid.ToString()
                                    strFinalCover = strId + ".jpg"

                                    Dim strFinalThumbnail As String
                                    strFinalThumbnail = "tmb" + strId + ".jpg"

                                    Dim strFinalOnline As String
                                    strFinalOnline = "onl" + strId + ".jpg"

                                    Dim strFinalOut As String
                                    strFinalOut = "out" + strId + ".jpg"
                                    picCover.Image.Save(GetInstallPath() & "Covers/" & strFinalCover, Imaging.ImageFormat.Jpeg)

                                    ' actualizar las caratulas a su tamaño indicado
                                    Dim intImageWidth As Integer = 1
                                    Dim intImageHeight As Integer = 1
                                    Dim intOriginalWidth As Integer = picCover.Image.Width
                                    Dim intOriginalHeight As Integer = picCover.Image.Height

                                    ' A typical portrait cover, e.g. 333x500, gives 3.33 against
                                    ' 3.57, so it is height-bound: 140 high and 333*0.28 = 93.24,
                                    ' stored as 93 wide.
                                    If intOriginalWidth / 100 > intOriginalHeight / 140 Then
                                        intImageWidth = 100
                                        intImageHeight = intOriginalHeight * (100 / intOriginalWidth)
                                    Else
                                        intImageWidth = intOriginalWidth * (140 / intOriginalHeight)
                                        intImageHeight = 140
                                    End If
                                    Dim objBitmapThumbnail As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                                    Dim objGraphicThumbnail As Graphics = Graphics.FromImage(objBitmapThumbnail)
                                    objGraphicThumbnail.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                                    objGraphicThumbnail.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                                    objBitmapThumbnail.Save(GetInstallPath() & "Covers/" & strFinalThumbnail, Imaging.ImageFormat.Jpeg)
                                    objGraphicThumbnail.Dispose()
                                    objBitmapThumbnail.Dispose()

                                    ' generar también la caratula con la marca de online
                                    Dim objBitmapOnline As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                                    Dim objGraphicOnline As Graphics = Graphics.FromImage(objBitmapOnline)
                                    objGraphicOnline.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                                    objGraphicOnline.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                                    objGraphicOnline.DrawImage(Drawing.Image.FromFile(GetInstallPath() & "Images/Online.png"), intImageWidth - 56, 0, 56, 56)
                                    objBitmapOnline.Save(GetInstallPath() & "Covers/" & strFinalOnline, Imaging.ImageFormat.Jpeg)
                                    objGraphicOnline.Dispose()
                                    objBitmapOnline.Dispose()

                                    ' generar también la caratula con la marca de offline
                                    Dim objBitmapOut As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                                    Dim objGraphicOut As Graphics = Graphics.FromImage(objBitmapOut)
                                    objGraphicOut.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                                    objGraphicOut.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                                    objGraphicOut.DrawImage(Drawing.Image.FromFile(GetInstallPath() & "Images/Out.png"), intImageWidth - 56, 0, 56, 56)
                                    objBitmapOut.Save(GetInstallPath() & "Covers/" & strFinalOut, Imaging.ImageFormat.Jpeg)
                                    objGraphicOut.Dispose()
                                    objBitmapOut.Dispose()

                                    ' The offline branch also rewrites FileName to the saved copy
                                    ' before the title is stored.
                                    OpenCoverFile.FileName = GetInstallPath() & "Covers\" & strFinalCover
                                End If

                            ' An offline title has no folder, so Nothing is passed as the path
                            ' along with the entered disc number.
                            AddTitle(Nothing, intDiscNumber)
                        Else
                            ' Text that is not numeric is reported with message 10066, and nothing
                            ' is saved. Cover files are written only after this check passes.
                            MsgBox(LocalizationString(10066))
                        End If
                    End If
                End If
            Else
                ' Reached when no movie is selected and the local title box is empty.
                MsgBox(LocalizationString(10067))
            End If
        ElseIf txtLocalTitle.Text <> "" Then
            If rbtOnline.Checked Then
                ' Unlike the add path, SelectedPath is not preset here, so the picker opens
                ' wherever it was last left.
                If SelectVideoFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    If picCover.Image IsNot Nothing Then
                        Dim strFinalCover As String
                        Dim strId As String
                        strId = Guid.NewGuid.ToString()
                        strFinalCover = strId + ".jpg"

                        Dim strFinalThumbnail As String
                        strFinalThumbnail = "tmb" + strId + ".jpg"

                        Dim strFinalOnline As String
                        strFinalOnline = "onl" + strId + ".jpg"

                        Dim strFinalOut As String
                        strFinalOut = "out" + strId + ".jpg"
                        ' Editing an existing title with a cover loaded always makes a new GUID
                        ' set of files; the earlier files are not reused by name.
                        picCover.Image.Save(GetInstallPath() & "Covers/" & strFinalCover, Imaging.ImageFormat.Jpeg)

                        ' actualizar las caratulas a su tamaño indicado
                        Dim intImageWidth As Integer = 1
                        Dim intImageHeight As Integer = 1
                        Dim intOriginalWidth As Integer = picCover.Image.Width
                        Dim intOriginalHeight As Integer = picCover.Image.Height

                        ' A landscape cover such as 800x450 is width-bound: 8 > 3.21, giving 100
                        ' wide and 450*0.125 = 56.25, stored as 56 high.
                        If intOriginalWidth / 100 > intOriginalHeight / 140 Then
                            intImageWidth = 100
                            intImageHeight = intOriginalHeight * (100 / intOriginalWidth)
                        Else
                            intImageWidth = intOriginalWidth * (140 / intOriginalHeight)
                            intImageHeight = 140
                        End If
                        Dim objBitmapThumbnail As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                        Dim objGraphicThumbnail As Graphics = Graphics.FromImage(objBitmapThumbnail)
                        objGraphicThumbnail.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        objGraphicThumbnail.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                        objBitmapThumbnail.Save(GetInstallPath() & "Covers/" & strFinalThumbnail, Imaging.ImageFormat.Jpeg)
                        objGraphicThumbnail.Dispose()
                        objBitmapThumbnail.Dispose()

                        ' generar también la caratula con la marca de online
                        Dim objBitmapOnline As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                        Dim objGraphicOnline As Graphics = Graphics.FromImage(objBitmapOnline)
                        objGraphicOnline.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        objGraphicOnline.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                        objGraphicOnline.DrawImage(Drawing.Image.FromFile(GetInstallPath() & "Images/Online.png"), intImageWidth - 56, 0, 56, 56)
                        objBitmapOnline.Save(GetInstallPath() & "Covers/" & strFinalOnline, Imaging.ImageFormat.Jpeg)
                        objGraphicOnline.Dispose()
                        objBitmapOnline.Dispose()

                        ' generar también la caratula con la marca de offline
                        Dim objBitmapOut As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                        Dim objGraphicOut As Graphics = Graphics.FromImage(objBitmapOut)
                        objGraphicOut.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        objGraphicOut.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                        objGraphicOut.DrawImage(Drawing.Image.FromFile(GetInstallPath() & "Images/Out.png"), intImageWidth - 56, 0, 56, 56)
                        objBitmapOut.Save(GetInstallPath() & "Covers/" & strFinalOut, Imaging.ImageFormat.Jpeg)
                        objGraphicOut.Dispose()
                        objBitmapOut.Dispose()

                        OpenCoverFile.FileName = GetInstallPath() & "Covers\" & strFinalCover
                    End If
                    ' Updates the selected title with the chosen folder and disc number 0, the
                    ' same argument pattern as the online add.
                    UpdateTitle(SelectVideoFolder.SelectedPath, 0)
                End If
            ElseIf rbtOffline.Checked Then
                Dim strDiscNumber As String
                Dim intDiscNumber As Integer
                strDiscNumber = Nothing
                ' For an update the prompt is prefilled with intOfflineDiscNumber instead of 0.
                strDiscNumber = InputBox(LocalizationString(10064), LocalizationString(10065), intOfflineDiscNumber)
                ' As when adding, an empty reply or Cancel ends the click without changes.
                If strDiscNumber <> "" Then
                    If IsNumeric(strDiscNumber) Then
                        ' The value is converted before any cover is written, so a bad number
                        ' never leaves orphan files in Covers.
                        intDiscNumber = CInt(strDiscNumber)

                        If picCover.Image IsNot Nothing Then
                            Dim strFinalCover As String
                            Dim strId As String
                            strId = Guid.NewGuid.ToString()
                            strFinalCover = strId + ".jpg"

                            Dim strFinalThumbnail As String
                            strFinalThumbnail = "tmb" + strId + ".jpg"

                            Dim strFinalOnline As String
                            strFinalOnline = "onl" + strId + ".jpg"

                            Dim strFinalOut As String
                            strFinalOut = "out" + strId + ".jpg"
                            picCover.Image.Save(GetInstallPath() & "Covers/" & strFinalCover, Imaging.ImageFormat.Jpeg)

                            ' actualizar las caratulas a su tamaño indicado
                            Dim intImageWidth As Integer = 1
                            Dim intImageHeight As Integer = 1
                            Dim intOriginalWidth As Integer = picCover.Image.Width
                            Dim intOriginalHeight As Integer = picCover.Image.Height

                            ' A cover that already fits the 100:140 shape, e.g. 200x280, has equal
                            ' ratios of 2 and 2. The else branch then gives 200*(140/280) = 100 by
                            ' 140.
                            If intOriginalWidth / 100 > intOriginalHeight / 140 Then
                                intImageWidth = 100
                                intImageHeight = intOriginalHeight * (100 / intOriginalWidth)
                            Else
                                intImageWidth = intOriginalWidth * (140 / intOriginalHeight)
                                intImageHeight = 140
                            End If
                            Dim objBitmapThumbnail As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                            Dim objGraphicThumbnail As Graphics = Graphics.FromImage(objBitmapThumbnail)
                            objGraphicThumbnail.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            objGraphicThumbnail.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                            objBitmapThumbnail.Save(GetInstallPath() & "Covers/" & strFinalThumbnail, Imaging.ImageFormat.Jpeg)
                            objGraphicThumbnail.Dispose()
                            objBitmapThumbnail.Dispose()

                            ' generar también la caratula con la marca de online
                            Dim objBitmapOnline As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                            Dim objGraphicOnline As Graphics = Graphics.FromImage(objBitmapOnline)
                            objGraphicOnline.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            objGraphicOnline.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                            objGraphicOnline.DrawImage(Drawing.Image.FromFile(GetInstallPath() & "Images/Online.png"), intImageWidth - 56, 0, 56, 56)
                            objBitmapOnline.Save(GetInstallPath() & "Covers/" & strFinalOnline, Imaging.ImageFormat.Jpeg)
                            objGraphicOnline.Dispose()
                            objBitmapOnline.Dispose()

                            ' generar también la caratula con la marca de offline
                            Dim objBitmapOut As New Bitmap(picCover.Image, intImageWidth, intImageHeight)
                            Dim objGraphicOut As Graphics = Graphics.FromImage(objBitmapOut)
                            objGraphicOut.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            objGraphicOut.DrawImage(picCover.Image, 0, 0, intImageWidth, intImageHeight)
                            objGraphicOut.DrawImage(Drawing.Image.FromFile(GetInstallPath() & "Images/Out.png"), intImageWidth - 56, 0, 56, 56)
                            objBitmapOut.Save(GetInstallPath() & "Covers/" & strFinalOut, Imaging.ImageFormat.Jpeg)
                            objGraphicOut.Dispose()
                            objBitmapOut.Dispose()

                            ' Points FileName at the new cover for the update that follows.
                            OpenCoverFile.FileName = GetInstallPath() & "Covers\" & strFinalCover
                        End If

                        ' Updates the selected title as offline, with no folder and the entered
                        ' disc number.
                        UpdateTitle(Nothing, intDiscNumber)
                    Else
                        ' Same non-numeric message as in the add path.
                        MsgBox(LocalizationString(10066))
                    End If
                End If
            End If
        Else
            ' A movie is selected but the local title is empty, so the update is refused with
            ' message 10067.
            MsgBox(LocalizationString(10067))
        End If
    End Sub

End Class
End Namespace

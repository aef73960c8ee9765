''' <summary>
''' Seeds a new install with one genre and two titles, opens the main form through RunMain, copies
''' the movie list and label text out of the callback, then asserts on them after it returns.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub OpensWithLocalizedLabelsAndTheTitleList()
        Dim strInstall As String = NewInstall()
        ' Brazil is inserted before Alien, so the expected Alien, Brazil order shows the list is
        ' sorted rather than in insertion order.
        Sql(strInstall, "INSERT INTO tblGenres (nvcName) VALUES ('Drama'); INSERT INTO tblTitles (nvcLocalTitle, intGenre, intCertification) VALUES ('Brazil', 1, 5), ('Alien', 1, 5);")
        Dim aryTitles As New List(Of String)
        Dim strLabel As String = Nothing
        RunMain(Sub(frm)
                    For Each strTitle As String In frm.cmbMovies.Items
                        aryTitles.Add(strTitle)
                    Next
                    strLabel = frm.lblLocalTitle.Text
                End Sub)
        Assert.Equal({"Alien", "Brazil"}, aryTitles)
        Assert.Equal("Local title:", strLabel)
    End Sub
End Class

' Keeps a count of title milestones in the mymovies.mdb Access database and sends one web request
' for each newly reached multiple of 25 titles. It also switches the cover import button on or off
' by the chosen language. SetAmountReached opens its own OLE DB connection, reads the stored
' milestone, compares it with the title count and writes each milestone back.
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports System.Web.Mail
Imports System.Net

Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    Private Sub SetAmountReached()
        Dim objConnection As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        Dim dbCommand As OleDbCommand = objConnection.CreateCommand()
        objConnection.Open()
        dbCommand = objConnection.CreateCommand()
        dbCommand.CommandText = "SELECT intAmountReached FROM tblDatabase"
        Dim objReader As OleDbDataReader = dbCommand.ExecuteReader()

        If objReader.Read Then

            Dim intAmountReached As Integer = 0

            intAmountReached = objReader.GetValue(0)
            objReader.Close()

            dbCommand = objConnection.CreateCommand()
            dbCommand.CommandText = "SELECT Count(intId) FROM tblTitles"
            objReader = dbCommand.ExecuteReader()
            If objReader.Read Then

                Dim intCountLocal As Integer = objReader.GetInt32(0)

                objReader.Close()

                ' The loop runs only when the title count exceeds the stored milestone by at least
                ' 25. Example: stored 25 and 78 titles gives 78 > 49, so i takes 25, 50 and 75.
                ' Requests go for 50 and 75, and the stored value ends at 75.
                If intCountLocal > intAmountReached + 24 Then

                    For i As Integer = 25 To intCountLocal Step 25

                        If i > intAmountReached Then
                            ' Request failures are swallowed, so the milestone still advances even
                            ' when nothing was sent.
                            Try
                                Dim objClient As WebClient = New WebClient
                                objClient.DownloadData("http://www.reports.example/mce/report1.22/default.asp?int=" & i)
                            Catch ex As Exception

                            End Try

                        End If

                        dbCommand = objConnection.CreateCommand()
                        ' The milestone is written on each pass, so a stop partway keeps the last
                        ' milestone reached.
                        dbCommand.CommandText = "UPDATE tblDatabase SET intAmountReached = " & i
                        dbCommand.ExecuteNonQuery()

                    Next i

                End If

            Else
                objReader.Close()
            End If

        Else
            objReader.Close()
        End If

        objConnection.Close()

    End Sub

    Private Sub cmbLanguage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLanguage.SelectedIndexChanged
        ' Cover import is disabled only for the Français entry, and any other selection enables it
        ' again.
        If cmbLanguage.Items(cmbLanguage.SelectedIndex) = "Français" Then
            btnImportCover.Enabled = False
        Else
            btnImportCover.Enabled = True
        End If
    End Sub


End Class

End Namespace

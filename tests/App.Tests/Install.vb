' Lays out a fresh install folder for each test as the installer does (the build output's
' settings, localization, images and a database made from mymovies.sql), points the registry's
' InstallPath at it, and answers the program's message boxes and dialogs. The lookup web sites' stand-in runs
' in-process on a free port, reached through http_proxy as the program is started with it.
Imports System.Diagnostics

' The forms of one test run on the message loop of its own thread: tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Install
    Private ReadOnly strBase As String = Path.GetDirectoryName(GetType(Install).Assembly.Location) & "/"

    Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "mymovies-tests-registry-" & Process.GetCurrentProcess().Id))
        Dim objFree As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objFree.Start()
        Dim intPort As Integer = CType(objFree.LocalEndpoint, Net.IPEndPoint).Port
        objFree.Stop()
        WebStub.Server.Start(intPort, strBase & "films.xml")
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & intPort)
    End Sub

    Public Function NewInstall() As String
        Dim strInstall As String = Path.Combine(Path.GetTempPath(), "mymovies-" & Guid.NewGuid().ToString("N")) & "/"
        For Each strFolder As String In {"Localization", "Images", "Covers", "Photos"}
            Directory.CreateDirectory(strInstall & strFolder)
        Next
        For Each strFile As String In Directory.GetFiles(strBase, "*.*", SearchOption.AllDirectories)
            Dim strName As String = strFile.Substring(strBase.Length)
            If strName = "mymovies.exe.config" OrElse strName.StartsWith("Localization") OrElse strName.StartsWith("Images") Then File.Copy(strFile, strInstall & strName)
        Next
        Sql(strInstall, File.ReadAllText(strBase & "mymovies.sql"))
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\My Movies").SetValue("InstallPath", strInstall)
        Return strInstall
    End Function

    ' Runs SQL on the install's database with the sqlite3 program and returns what it prints.
    Public Function Sql(ByVal strInstall As String, ByVal strSql As String) As String
        Dim objStart As New ProcessStartInfo("sqlite3", """" & strInstall & "mymovies.mdb""") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using objProcess As Process = Process.Start(objStart)
            objProcess.StandardInput.Write(strSql)
            objProcess.StandardInput.Close()
            Dim strOutput As String = objProcess.StandardOutput.ReadToEnd()
            objProcess.WaitForExit()
            Return strOutput.Trim()
        End Using
    End Function

    ' Runs AddMovie.Main as the program starts, calls objAction with the open form once it has
    ' loaded and its first activation has run, then closes it so that Main returns.
    Public Sub RunMain(ByVal objAction As Action(Of mymovies.AddMovie))
        Dim objError As Exception = Nothing
        Dim objTimer As New Timer With {.Interval = 300}
        Dim intTicks As Integer = 0
        AddHandler objTimer.Tick, Sub()
                                      intTicks += 1
                                      For Each frmOpen As Form In Application.OpenForms
                                          ' The form's first activation runs UpgradeDatabase, which shows message boxes
                                          ' and pumps messages: the action waits (30 s at most) until it has run to its end.
                                          If TypeOf frmOpen Is mymovies.AddMovie AndAlso (intTicks > 100 OrElse Not (GetType(mymovies.AddMovie).GetField("bolFirstLoad", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frmOpen) OrElse New StackTrace().ToString().Contains("AddMovie_Activated"))) Then
                                              objTimer.Stop()
                                              Try
                                                  objAction(frmOpen)
                                              Catch ex As Exception
                                                  objError = ex
                                              End Try
                                              frmOpen.Close()
                                              Exit For
                                          End If
                                      Next
                                  End Sub
        objTimer.Start()
        mymovies.AddMovie.Main()
        objTimer.Dispose()
        If objError IsNot Nothing Then Throw New Exception(objError.Message, objError)
    End Sub
End Module

' Answers every message box the program shows while it is alive (Yes, or OK where there is no
' Yes) and keeps their texts.
Public Class Dialogs
    Implements IDisposable
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly objTimer As New Timer With {.Interval = 100}

    Public Sub New()
        AddHandler objTimer.Tick, AddressOf Answer
        objTimer.Start()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each frmOpen As Form In New Collections.ArrayList(Application.OpenForms)
            If frmOpen.GetType().Name = "MessageBoxForm" AndAlso frmOpen.Visible Then
                Messages.Add(frmOpen.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frmOpen))
                frmOpen.DialogResult = DialogResult.Yes
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        objTimer.Dispose()
    End Sub
End Class

' Answers the program's file, folder and input dialogs in turn as the user would: types the file
' name and presses Open, selects the folder (as the tree's selection does; Mono's tree only reaches
' folders under the Desktop) and presses OK, types the text and presses OK.
Public Class Answers
    Implements IDisposable
    Private Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
    Private ReadOnly objAnswers As New Queue(Of String)
    Private ReadOnly objTimer As New Timer With {.Interval = 100}

    Public Sub New(ByVal ParamArray aryAnswers As String())
        Array.ForEach(aryAnswers, AddressOf objAnswers.Enqueue)
        AddHandler objTimer.Tick, AddressOf Answer
        objTimer.Start()
    End Sub

    Private Shared Function Field(ByVal obj As Object, ByVal strName As String) As Object
        Dim objType As Type = obj.GetType()
        While objType.GetField(strName, Flags) Is Nothing
            objType = objType.BaseType
        End While
        Return objType.GetField(strName, Flags).GetValue(obj)
    End Function

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each frmOpen As Form In New Collections.ArrayList(Application.OpenForms)
            If objAnswers.Count = 0 OrElse Not frmOpen.Visible Then Continue For
            If frmOpen.GetType().Name = "DialogForm" Then
                Dim objDialog As Object = Field(frmOpen, "owner")
                If TypeOf objDialog Is FileDialog Then
                    ' Mono's file view makes thumbnails of the folder's images on a thread that holds
                    ' a lock while it waits for this one, and Open takes that lock: answer once it is free.
                    Dim objCreator As Object = Field(Field(objDialog, "mwfFileView"), "thumbCreator")
                    Dim objLock As Object = If(objCreator Is Nothing, New Object, Field(objCreator, "lockobject"))
                    If Not Threading.Monitor.TryEnter(objLock) Then Continue For
                    Try
                        Field(objDialog, "fileNameComboBox").Text = objAnswers.Dequeue()
                        Field(objDialog, "openSaveButton").PerformClick()
                    Finally
                        Threading.Monitor.Exit(objLock)
                    End Try
                Else
                    objDialog.SelectedPath = objAnswers.Dequeue()
                    Field(objDialog, "okButton").PerformClick()
                End If
            ElseIf frmOpen.GetType() Is GetType(Form) Then
                For Each ctlInput As Control In frmOpen.Controls
                    If TypeOf ctlInput Is TextBox Then ctlInput.Text = objAnswers.Dequeue()
                Next
                frmOpen.AcceptButton.PerformClick()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        objTimer.Dispose()
    End Sub
End Class

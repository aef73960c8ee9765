' Stand-in for the media-center page that created mymovies.collection from script: creates the
' class by its ProgID, calls the public method named on the command line with the arguments that
' follow (late bound, so the VB runtime converts the texts as script did) and prints the result.
' Further calls on the same object follow a "+" argument. After a table call it prints the table's
' HTML. Usage: Host.exe LoadTitle 1 + ItemTitle
Imports Microsoft.Win32

Module Host
    Function Main(ByVal aryArgs() As String) As Integer
        ' The media center holds its own key; RegisterPlayback writes under it.
        Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center").Close()
        Dim objCollection As Object = CreateObject("mymovies.collection")
        Dim aryCall As New List(Of String)
        Try
            For Each strArg As String In aryArgs.Concat({"+"})
                If strArg <> "+" Then
                    aryCall.Add(strArg)
                ElseIf aryCall.Count > 0 Then
                    Console.WriteLine(CallByName(objCollection, aryCall(0), CallType.Method, aryCall.Skip(1).ToArray()))
                    If aryCall(0) = "GetFocusTable" Then Console.WriteLine(objCollection.GetFocusTableHTML())
                    If aryCall(0) = "GetFocusSearchTable" Then Console.WriteLine(objCollection.GetFocusSearchTableHTML())
                    aryCall.Clear()
                End If
            Next
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
        Return 0
    End Function
End Module

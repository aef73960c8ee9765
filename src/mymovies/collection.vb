' Serves a movie collection from one class that reads a Jet database file and an XML config file
' under the install path, builds HTML and JavaScript array strings for focus-navigated lists and
' grids, and starts playback programs. Most methods open their own OleDb connection or reload the
' config file on each call, so no connection is kept between calls. Two kinds of state carry
' across calls. LoadTitle, LoadActor and LoadDirector fill the item, actor and director fields
' that the matching getters return. GetFocusTable or GetFocusSearchTable fills strFocusTableHtml,
' which the two HTML getters return afterwards. Localization text is loaded on first use and
' cached until UnloadLocalization, and external programs run on background threads that read
' Shared fields set just before each thread starts.
Imports System.Data.OleDb
Imports System.Xml
Imports System.IO
Imports Microsoft.Win32
Imports System.Threading
Imports System.Text.RegularExpressions

Namespace mymovies
''' <summary>
''' ComClass exposes the public members to COM clients under the three GUIDs below.
''' </summary>
<ComClass(collection.ClassId, collection.InterfaceId, collection.EventsId)> _
Public Class collection

#Region "COM GUIDs"
    ''' <summary>
    ''' These are fixed identities for the COM class, its interface and its events. Registered COM
    ''' clients find the class by these values, so they have to stay unchanged.
    ''' </summary>
    Public Const ClassId As String = "887FEC41-2048-4804-9AA9-2765046D9702"
    Public Const InterfaceId As String = "790D54EC-5970-4F61-BD33-A7D6871E41EA"
    Public Const EventsId As String = "0AB3FCCE-4406-4F5D-B262-2831F9E1F28E"
#End Region

    '/* ******************************************************************************************************************************************* */
    '/* Class properties: Constants */
    '/* ******************************************************************************************************************************************* */

    ' Keyboard constants
    Private Const KEYEVENTF_KEYUP = &H2
    Private Const VK_LWIN = &H5B

    ' Keyboard declaration
    Private Declare Sub keybd_event Lib "user32" _
            Alias "keybd_event" _
            (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)

    '/* ******************************************************************************************************************************************* */
    '/* Class properties */
    '/* ******************************************************************************************************************************************* */

    ' General properties
    Private xmlLocalization As XmlDocument = Nothing
    ''' <summary>
    ''' Holds the markup of the last list or grid built by GetFocusTable or GetFocusSearchTable, and
    ''' each of those resets it before building. Both HTML getters at the end of the class return
    ''' this same field, so read it after the table call and before the next one.
    ''' </summary>
    Private strFocusTableHtml As String

    ' Collection item properties
    Private strItemTitle As String = ""
    ''' <summary>
    ''' LoadTitle fills these item fields and the Item* getters read them back. Until LoadTitle
    ''' runs, the getters return these initial values.
    ''' </summary>
    Private strItemOriginalTitle As String = ""
    Private strItemTagLine As String = ""
    Private strItemDescription As String = ""
    Private strItemDirector As String = ""
    Private intItemYear As Integer = 0
    Private strItemDVDRelease As String = ""
    Private intItemRating As Integer = 0
    Private intItemRuntime As Integer = 0
    Private strItemCover As String = ""
    Private intItemCoverWidth As Integer = 0
    Private intItemCoverHeight As Integer = 0
    Private strItemGenre As String = ""
    Private intItemGenreId As Integer = 0
    Private bolItemOnline As Boolean = False
    Private bolItemWatched As Boolean = False
    Private intItemDiscNumber As Integer = 0
    Private strItemFolder As String = ""
    Private strItemTrailer As String = ""
    ''' <summary>
    ''' Starts as "Unrated", but LoadTitle overwrites it with the certification name, or with ""
    ''' when that name is NULL. The initial value only shows before the first title is loaded.
    ''' </summary>
    Private strItemMPAARating As String = "Unrated"
    Private strItemMPAARatingCause As String = ""

    ' Actor collection item properties
    Private strActorName As String = ""
    ''' <summary>
    ''' LoadActor fills these actor fields and the Actor* getters return them. The photo is either a
    ''' stored file path with its stored size, or the default icon reported at 100 by 140.
    ''' </summary>
    Private strActorPhoto As String = ""
    Private intActorPhotoWidth As Integer = 0
    Private intActorPhotoHeight As Integer = 0
    Private strActorBiography As String = ""

    ' Director collection item properties
    Private strDirectorName As String = ""
    ''' <summary>
    ''' LoadDirector fills these director fields in the same way as the actor fields, including the
    ''' fallback to the actor icon at 100 by 140.
    ''' </summary>
    Private strDirectorPhoto As String = ""
    Private intDirectorPhotoWidth As Integer = 0
    Private intDirectorPhotoHeight As Integer = 0
    Private strDirectorBiography As String = ""

    ' To be edited
    Private Shared strDaemonPath As String = "c:\program files\d-tools\daemon.exe"
    ''' <summary>
    ''' These fields are Shared so the Shared thread procedures TheaterTekThread and
    ''' MountDaemonThread can read them without an instance. Every instance in the process writes
    ''' the same four fields. MountISOFile replaces the initial strDaemonPath with
    ''' GetDaemonInstallPath before the path is read.
    ''' </summary>
    Private Shared strTheaterTekPath As String = ""
    ''' <summary>
    ''' Stays Nothing until MountISOFile sets it, just before MountDaemon starts the worker thread
    ''' that reads it.
    ''' </summary>
    Private Shared strDaemonMountFile As String = Nothing
    Private Shared strTheaterTekFile As String = Nothing

    '/* ******************************************************************************************************************************************* */
    '/* Localization functions */
    '/* ******************************************************************************************************************************************* */
    Public Function LocalizationString(ByVal intStringId As Integer, Optional ByVal strForce As String = "")

        ' Returns the text of the str element whose id attribute equals intStringId, loading the
        ' language file on first use. For id 10127 the lookup is /localization/str[@id = '10127'].
        ' strForce only matters on that first load: once a document is cached, a different forced
        ' language is ignored until UnloadLocalization clears the cache.
        Dim xnodTemp As XmlNode

        ' Initialize localization if not loaded
        If xmlLocalization Is Nothing Then
            ' If loading fails the field stays Nothing, so the next call tries to load again
            ' instead of caching the failure.
            InitializeLocalization(strForce)
        End If

        If xmlLocalization Is Nothing Then
            ' A missing file and a missing id return the same text with the id appended, so a
            ' caller cannot tell them apart. For id 42 the result is "Localization failed: 42".
            Return "Localization failed: " & intStringId
        Else
            xnodTemp = xmlLocalization.SelectSingleNode("/localization/str[@id = '" & intStringId & "']")
            If Not xnodTemp Is Nothing Then
                ' InnerText also collects the text of any child elements inside the str element.
                Return xnodTemp.InnerText
            Else
                Return "Localization failed: " & intStringId
            End If
        End If

    End Function

    ''' <summary>
    ''' Clearing the cache makes the next LocalizationString call reload the file. This is also the
    ''' only way to switch to another language after the first load.
    ''' </summary>
    Public Sub UnloadLocalization()

        ' Set localization to nothing (and perhaps save some memory)
        xmlLocalization = Nothing

    End Sub

    Private Sub InitializeLocalization(Optional ByVal strForce As String = "")

        ' A forced language wins over the Language setting in the config file. For "de" the file
        ' read is Localization\localization_de.xml under the install path.
        Dim strLanguage As String

        ' Check for forced language
        If strForce <> "" Then
            strLanguage = strForce
        Else
            strLanguage = LocalizationLanguage()
        End If

        ' Try to set localization
        Try

            ' Open localization xml
            xmlLocalization = New XmlDocument
            ' The new document is assigned before Load, so the Catch below has to reset the field.
            ' Without that reset, a failed load would leave an empty document cached and every
            ' later lookup would miss.
            xmlLocalization.Load(GetInstallPath() & "Localization\localization_" & strLanguage & ".xml")

        Catch ex As Exception
            xmlLocalization = Nothing
        End Try

    End Sub

    '/* ******************************************************************************************************************************************* */
    '/* Configuration functions */
    '/* ******************************************************************************************************************************************* */

    Public Function SetConfiguration(ByVal strName As String, ByVal strValue As String)

        ' Loads, edits and rewrites the whole config file on each call. A matching add element
        ' gets its value replaced; otherwise a new add element is appended under
        ' configuration/appSettings. When appSettings is missing nothing is added, but the file is
        ' still written back. The function returns no value.
        Dim xmlConfig As New XmlDocument
        Dim xnodTemp As XmlNode
        Dim xnodConfig As XmlNode

        ' Load config file
        xmlConfig.Load(GetInstallPath() & "mymovies.exe.config")

        ' Find existing setting
        xnodTemp = xmlConfig.SelectSingleNode("configuration/appSettings/add[@key = '" & strName & "']")

        If Not xnodTemp Is Nothing Then

            ' Setting already exists
            SetNodeAttribute(xnodTemp, "key", strName)
            ' SetNodeAttribute replaces an attribute of the same name. Rewriting key with the same
            ' name therefore leaves the element unchanged apart from its new value.
            SetNodeAttribute(xnodTemp, "value", strValue)

        Else

            ' Setting not exists: Find appSettings node
            xnodConfig = xmlConfig.SelectSingleNode("configuration/appSettings")
            If Not xnodConfig Is Nothing Then

                ' Add setting node
                xnodTemp = xmlConfig.CreateElement("add")
                SetNodeAttribute(xnodTemp, "key", strName)
                SetNodeAttribute(xnodTemp, "value", strValue)
                ' The new setting is appended as the last child of appSettings.
                xnodConfig.AppendChild(xnodTemp)

            End If

        End If

        ' Save file
        xmlConfig.Save(GetInstallPath() & "mymovies.exe.config")

    End Function

    Public Function SetRestriction(ByVal strName As String, ByVal strValue As String)

        ' Keeps per-account limits as restriction elements with name and value attributes, inside
        ' a restrictions element under appSettings and separate from the add settings. The first
        ' call on a file without a restrictions element adds both elements. As with
        ' SetConfiguration, nothing changes when appSettings itself is missing, though the file is
        ' still saved.
        Dim xmlConfig As New XmlDocument
        Dim xnodTemp As XmlNode
        Dim xnodRestrictions As XmlNode
        Dim xnodConfig As XmlNode

        ' Load config file
        xmlConfig.Load(GetInstallPath() & "mymovies.exe.config")

        ' Find existing setting
        xnodTemp = xmlConfig.SelectSingleNode("configuration/appSettings/restrictions/restriction[@name = """ & strName & """]")

        If Not xnodTemp Is Nothing Then

            ' Restriction already exists
            SetNodeAttribute(xnodTemp, "name", strName)
            SetNodeAttribute(xnodTemp, "value", strValue)

        Else

            ' Restriction not exists: Find appSettings node
            xnodConfig = xmlConfig.SelectSingleNode("configuration/appSettings")
            If Not xnodConfig Is Nothing Then

                ' Find restrictions node
                xnodRestrictions = xmlConfig.SelectSingleNode("configuration/appSettings/restrictions")

                ' If restrictions node doesn't exixt: Create it
                If xnodRestrictions Is Nothing Then
                    ' The container is created only once. Later restrictions are appended to this
                    ' same element.
                    xnodRestrictions = xmlConfig.CreateElement("restrictions")
                    xnodConfig.AppendChild(xnodRestrictions)
                End If

                ' Add setting node
                xnodTemp = xmlConfig.CreateElement("restriction")
                SetNodeAttribute(xnodTemp, "name", strName)
                SetNodeAttribute(xnodTemp, "value", strValue)
                xnodRestrictions.AppendChild(xnodTemp)

            End If

        End If

        ' Save file
        xmlConfig.Save(GetInstallPath() & "mymovies.exe.config")

    End Function

    Public Function GetConfiguration(ByVal strName As String) As String

        ' Returns the value attribute of the matching add element. It returns Nothing when either
        ' the element or its value attribute is missing. This lets callers such as GetFocusTable
        ' tell an unset option apart from one set to an empty string.
        Dim xmlConfig As New XmlDocument
        Dim xnodConfig As XmlNode

        ' Load config file
        xmlConfig.Load(GetInstallPath() & "mymovies.exe.config")

        ' Find setting
        xnodConfig = xmlConfig.SelectSingleNode("configuration/appSettings/add[@key = '" & strName & "']")

        ' Return
        If Not xnodConfig Is Nothing Then
            Return GetNodeAttribute(xnodConfig, "value", Nothing)
        Else
            Return Nothing
        End If

    End Function

    Public Function GetRestriction(ByVal strName As String) As String

        ' Does the same lookup as GetConfiguration, but on restriction elements matched by their
        ' name attribute. GetMaxRestriction calls it first with the Windows user name and then
        ' with "*" as the fallback entry.
        Dim xmlConfig As New XmlDocument
        Dim xnodRestriction As XmlNode

        ' Load config file
        xmlConfig.Load(GetInstallPath() & "mymovies.exe.config")

        ' Find restriction
        xnodRestriction = xmlConfig.SelectSingleNode("configuration/appSettings/restrictions/restriction[@name = """ & strName & """]")

        ' Return
        If Not xnodRestriction Is Nothing Then
            Return GetNodeAttribute(xnodRestriction, "value", Nothing)
        Else
            Return Nothing
        End If

    End Function

    Public Function GetMaxRestriction() As String

        ' Works out the certification limit for the current Windows account: its own restriction
        ' entry first, then the "*" entry, otherwise the default 10. A non-empty restriction is a
        ' certification name whose intSort is looked up; an empty one selects the highest intSort
        ' in tblCertifications. The number comes back through the String result type, and callers
        ' convert it back to Integer.
        Dim strAccount As String
        Dim strRestriction As String
        Dim sqlCommand As OleDb.OleDbCommand
        Dim sqlConnection As OleDbConnection
        Dim intMaxRestriction As Integer

        ' Get environment username
        strAccount = Environment.UserName

        ' Get restriction for environmen username
        strRestriction = GetRestriction(strAccount)

        ' If no restriction, then check for general restriction
        If strRestriction Is Nothing Then strRestriction = GetRestriction("*")

        ' If restriction, then find index
        If Not strRestriction Is Nothing Then

            sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
            sqlConnection.Open()
            sqlCommand = sqlConnection.CreateCommand
            sqlCommand.Connection = sqlConnection

            ' For an empty restriction, ExecuteScalar takes the first row of the descending sort,
            ' which is the largest intSort. For example, with intSort values 1 to 8 present the
            ' limit becomes 8.
            If strRestriction <> "" Then
                sqlCommand.CommandText = "SELECT intSort FROM tblCertifications WHERE nvcName = ?"
                sqlCommand.Parameters.AddWithValue("@nvcName", strRestriction)
            Else
                sqlCommand.CommandText = "SELECT intSort FROM tblCertifications ORDER BY intSort DESC;"
            End If

            ' ExecuteScalar returns Nothing when no certification has that name, and converting
            ' Nothing to Integer gives 0. An unknown name therefore limits lists to certifications
            ' whose intSort is 0 or less.
            intMaxRestriction = sqlCommand.ExecuteScalar

            ' Close connection
            sqlConnection.Close()

            ' Return restriction index
            Return intMaxRestriction

        Else

            ' Return default
            Return 10

        End If

    End Function

    Public Function GetMaxRestrictionString() As String

        ' Uses the same account-then-"*" lookup as GetMaxRestriction but returns the certification
        ' name itself. It returns "" both when no entry exists and when the entry is empty, so
        ' those two cases look the same here.
        Dim strAccount As String = Environment.UserName
        Dim strRestriction As String = GetRestriction(strAccount)
        If strRestriction Is Nothing Then strRestriction = GetRestriction("*")

        If Not strRestriction Is Nothing Then
            Return strRestriction
        Else
            Return ""
        End If
    End Function

    Public Function GetExtenderDevices() As String
        ' Lists each device subkey under this HKLM key as a JavaScript array literal of its DvcFN
        ' and DvcUserAcct values, joined with "|". Two devices A and B with accounts u1 and u2
        ' give "new Array('A','u1')|new Array('B','u2')".
        Const c_sKEY As String = "Software\Microsoft\MediaCenterPeripheral\DeviceTable"
        Dim regKey As RegistryKey = Registry.LocalMachine
        Dim regSubKey As RegistryKey
        Dim regDeviceKey As RegistryKey

        Dim keyNames() As String
        Dim keyName As String

        Dim devName As String
        Dim devArray As String
        Dim userName As String

        regSubKey = regKey.OpenSubKey(c_sKEY)

        If Not regSubKey Is Nothing Then
            keyNames = regSubKey.GetSubKeyNames
            For Each keyName In keyNames

                regDeviceKey = regSubKey.OpenSubKey(keyName)

                devName = regDeviceKey.GetValue("DvcFN")
                userName = regDeviceKey.GetValue("DvcUserAcct")

                devArray = "new Array('" & devName & "','" & userName & "')"
                ' The function name serves as the accumulator. It starts as Nothing, and
                ' concatenating onto Nothing yields just the text on the right.
                GetExtenderDevices = GetExtenderDevices & devArray & "|"
            Next
        End If

        ' VB treats Nothing as equal to "", so a missing key or a key with no subkeys returns "".
        ' Otherwise Mid drops the trailing "|" left by the loop.
        If GetExtenderDevices <> "" Then
            Return Mid(GetExtenderDevices, 1, Len(GetExtenderDevices) - 1)
        Else
            Return ""
        End If
    End Function

    Private Function LocalizationLanguage()

        ' Returns "en" when the Language setting is absent. When the setting exists without a
        ' value attribute it also returns "en", because GetNodeAttribute falls back to that
        ' default.
        Dim xmlConfig As New XmlDocument
        Dim xnodLanguage As XmlNode

        ' Load config file
        xmlConfig.Load(GetInstallPath() & "mymovies.exe.config")

        ' Find setting
        xnodLanguage = xmlConfig.SelectSingleNode("configuration/appSettings/add[@key = 'Language']")

        ' Return
        If Not xnodLanguage Is Nothing Then
            Return GetNodeAttribute(xnodLanguage, "value", "en")
        Else
            Return "en"
        End If

    End Function

    '/* ******************************************************************************************************************************************* */
    '/* Parental functions */
    '/* ******************************************************************************************************************************************* */

    Public Function ParentalTitleAllowed(ByVal intTitle As Integer, ByVal bolBlockUnrated As Boolean, ByVal intMaxAllowed As Integer) As Boolean

        ' Decides whether one title may be shown by mapping its certification name onto a fixed
        ' list of positions and comparing that position with intMaxAllowed. Here intMaxAllowed is
        ' a list position, not an intSort value from the database. Unrated titles depend only on
        ' bolBlockUnrated.
        Dim sqlCommand As OleDb.OleDbCommand
        Dim sqlConnection As OleDbConnection
        Dim dbrTemp As OleDbDataReader

        Dim strRating As String
        Dim alsRating As ArrayList

        ' Open connection
        sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        sqlConnection.Open()

        ' Get rating of title
        sqlCommand = sqlConnection.CreateCommand
        ' The certification name comes from a join on intCertification. intTitle is an Integer, so
        ' only a number reaches the SQL text.
        sqlCommand.CommandText = "SELECT tblCertifications.nvcName FROM tblCertifications, tblTitles WHERE tblTitles.intCertification = tblCertifications.intId AND tblTitles.intId = " & intTitle & ";"

        dbrTemp = sqlCommand.ExecuteReader()

        If dbrTemp.Read Then

            ' Initialize list of available ratings
            alsRating = New ArrayList()
            ' The positions are: "" 0, g 1, "" 2, pg 3, pg-13 4, "" 5, r 6, nc-17 7, "" 8. IndexOf
            ' finds the first match, so an empty name resolves to 0. For example, "PG-13"
            ' lowercases to pg-13 at position 4 and is allowed when intMaxAllowed is 4 or more.
            alsRating.Add("")
            alsRating.Add("g")
            alsRating.Add("")
            alsRating.Add("pg")
            alsRating.Add("pg-13")
            alsRating.Add("")
            alsRating.Add("r")
            alsRating.Add("nc-17")
            alsRating.Add("")

            strRating = "Unrated"
            ' A NULL name becomes "" rather than "Unrated". It is then treated as a listed rating
            ' at position 0 and passes whenever intMaxAllowed is 0 or more. The "Unrated"
            ' assignment just above is overwritten in both branches.
            If Not dbrTemp.IsDBNull(0) Then strRating = dbrTemp.GetString(0) Else strRating = ""
            ' Reader and connection are closed here, before any branch below returns, because none
            ' of those branches reaches later cleanup.
            dbrTemp.Close()
            sqlConnection.Close()

            ' The comparison ignores case, so "UNRATED" also takes the bolBlockUnrated branch. Any
            ' other name that is not in the list is refused.
            If LCase(strRating) <> "unrated" Then
                ' Check for rating name
                If alsRating.IndexOf(LCase(strRating)) > -1 Then
                    ' Rating is in list: Check for max allowed restriction
                    If alsRating.IndexOf(LCase(strRating)) <= intMaxAllowed Then
                        ' Is allowed
                        Return True
                    Else
                        ' Index is to high
                        Return False
                    End If
                Else
                    ' Index is not found, rating not in list: Not allowed
                    Return False
                End If

            Else
                ' Is unrated: Check for block
                If bolBlockUnrated = False Then
                    ' Block unrated is off, unrated titles are allowed
                    Return True
                Else
                    ' Block unrated is on, unrated titles are not allowed
                    Return False
                End If
            End If

        Else
            ' When no title row matches, the function ends after cleanup without a Return, so it
            ' yields the Boolean default, False.
            dbrTemp.Close()
            sqlConnection.Close()
        End If

    End Function

    '/* ******************************************************************************************************************************************* */
    '/* Registry and configuration functions */
    '/* ******************************************************************************************************************************************* */

    Public Function GetProgramTitle() As String

        ' Returns "movies" only when the ProgramTitle setting is absent. A setting without a value
        ' attribute returns "".
        Dim xmlConfig As New XmlDocument
        Dim xnodProgramTitle As XmlNode

        ' Load config file
        xmlConfig.Load(GetInstallPath() & "mymovies.exe.config")

        ' Find setting
        xnodProgramTitle = xmlConfig.SelectSingleNode("configuration/appSettings/add[@key = 'ProgramTitle']")

        ' Return
        If Not xnodProgramTitle Is Nothing Then
            Return GetNodeAttribute(xnodProgramTitle, "value", "")
        Else
            Return "movies"
        End If

    End Function

    Private Function GetDaemonInstallPath() As String

        ' Returns Nothing when the D-Tools setting is absent. File.Exists returns False for
        ' Nothing, so MountISOFile then reports its localized message 10129 instead of launching.
        Dim xmlConfig As New XmlDocument
        Dim xnodDaemonPath As XmlNode

        ' Load config file
        xmlConfig.Load(GetInstallPath() & "mymovies.exe.config")

        ' Find setting
        xnodDaemonPath = xmlConfig.SelectSingleNode("configuration/appSettings/add[@key = 'D-Tools']")

        ' Return
        If Not xnodDaemonPath Is Nothing Then
            Return GetNodeAttribute(xnodDaemonPath, "value", "")
        Else
            Return Nothing
        End If

    End Function

    Public Function GetTheaterTekInstallPath() As String

        ' Reads the default value of this HKCR open command and turns it into an executable path
        ' by removing " %1". For example, C:\Apps\player.exe %1 becomes C:\Apps\player.exe.
        Dim regKey As RegistryKey = Registry.ClassesRoot
        Dim regSubKey As RegistryKey
        Dim regValue As String

        regSubKey = regKey.OpenSubKey("TheaterTek.playback\shell\open\command")

        If Not regSubKey Is Nothing Then

            regValue = regSubKey.GetValue("", Nothing)

            ' Strip the "%1" placeholder and the space before it.
            Return regValue.Replace(" %1", "")

        End If

        ' Reached only when the registry key does not exist.
        Return Nothing

    End Function

    Public Function GetTrailerQuality() As String

        ' Returns "56" when the TrailerQuality setting is absent and "" when it exists without a
        ' value attribute. The setting is passed through as text, not parsed.
        Dim xmlConfig As New XmlDocument
        Dim xnodTrailerQuality As XmlNode

        ' Load config file
        xmlConfig.Load(GetInstallPath() & "mymovies.exe.config")

        ' Find setting
        xnodTrailerQuality = xmlConfig.SelectSingleNode("configuration/appSettings/add[@key = 'TrailerQuality']")

        ' Return
        If Not xnodTrailerQuality Is Nothing Then
            Return GetNodeAttribute(xnodTrailerQuality, "value", "")
        Else
            ' Default
            Return "56"
        End If

    End Function

    '/* ******************************************************************************************************************************************* */
    '/* XML functions */
    '/* ******************************************************************************************************************************************* */

    Public Function GetNodeAttribute(ByVal Node As XmlNode, ByVal AttributeName As String, ByVal DefaultValue As String) As String

        ' Shared by all the config readers. A missing node and a missing attribute both return
        ' DefaultValue, so each caller picks what "unset" looks like by passing Nothing, "" or a
        ' real default.
        Dim ndaTemp As XmlAttribute

        If Not Node Is Nothing Then
            ' Node and AttributeName exist
            ndaTemp = Node.Attributes.GetNamedItem(AttributeName)
            If ndaTemp Is Nothing Then
                ' Return DefaultValue if attribute does not exist
                Return DefaultValue
            Else
                ' Return attribute value if attribute exists
                Return ndaTemp.Value
            End If
        Else
            ' Return DefaultValue if node does not exist
            Return DefaultValue
        End If

    End Function

    Private Function SetNodeAttribute(ByRef Node As XmlNode, ByVal AttributeName As String, ByVal Value As String) As Boolean

        ' Creates the attribute from the node's own document, because SetNamedItem refuses an
        ' attribute made by another document. SetNamedItem replaces any attribute of the same
        ' name, so one call both adds and updates. Returns False only when Node is Nothing, and
        ' the callers here ignore the result.
        Dim ndaTemp As XmlAttribute

        If Not Node Is Nothing Then
            ' Node exist
            ndaTemp = Node.OwnerDocument.CreateAttribute(AttributeName)
            ndaTemp.Value = Value
            Node.Attributes.SetNamedItem(ndaTemp)
            Return True
        Else
            ' Return false if node does not exixt
            Return False
        End If

    End Function

    '/* ******************************************************************************************************************************************* */
    '/* Playback functions */
    '/* ******************************************************************************************************************************************* */
    Public Function GetFirstCompatibleVideo(ByVal intTitle As Integer, ByVal bolExtender As Boolean, ByVal internalPlayer As Boolean) As String

        ' Works out what to play for a title from its stored folder. It returns a file or folder
        ' path, or "" when nothing playable is found. Error results are: "-2|" plus a message when
        ' the folder is missing, "-3|" plus message and exception text on any scan error, "-4" for
        ' an empty or NULL folder, and "-5" when no title row exists.
        Dim sqlCommand As OleDb.OleDbCommand
        Dim sqlConnection As OleDbConnection
        Dim strFolder As String
        sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        sqlConnection.Open()
        sqlCommand = sqlConnection.CreateCommand
        sqlCommand.Connection = sqlConnection
        sqlCommand.CommandText = "SELECT nvcFolder FROM tblTitles WHERE intId = " & intTitle
        ' ExecuteScalar gives Nothing when no row matches. Nothing passes the IsDBNull test below
        ' and leaves strFolder as Nothing, which produces "-5".
        Dim objFolder As Object = sqlCommand.ExecuteScalar
        ' A NULL folder field reads as an empty one.
        If IsDBNull(objFolder) Then strFolder = "" Else strFolder = objFolder
        sqlConnection.Close()
        If Not strFolder Is Nothing Then
            If strFolder <> "" Then
                Try
                    If Directory.Exists(strFolder) Then
                        ' For extenders only the first avi, mpg, mpeg, dvr-ms or wmv file is
                        ' returned, in name order. DVD folders, playlists
                        ' and images are not considered.
                        If bolExtender Then

                            Dim arrFiles() As String = Directory.GetFiles(strFolder)
                            ' All paths share one folder, so sorting the full paths orders files
                            ' by name. Files named part1 and part2 return part1 first.
                            Array.Sort(arrFiles)

                            Dim strFile As String
                            For Each strFile In arrFiles
                                ' Takes the text after the last dot. For D:\Film\Part1.AVI,
                                ' InStrRev finds the dot at position 14, and Mid returns the 3
                                ' characters after it, lowercased to avi. A name without a dot
                                ' gives position 0, so the whole path comes back and matches no
                                ' extension.
                                Dim strExtension As String = LCase(Mid(strFile, InStrRev(strFile, ".") + 1, Len(strFile) - InStrRev(strFile, ".")))
                                If strExtension = "avi" Or strExtension = "mpg" Or strExtension = "mpeg" Or strExtension = "dvr-ms" Or strExtension = "wmv" Then

                                    Return strFile
                                End If

                            Next

                        Else

                            ' Non-extender search order is: a VIDEO_TS subfolder, the folder
                            ' itself if named VIDEO_TS, an existing m3u or wpl playlist, a
                            ' generated playlist when more than one video exists, a disc image,
                            ' then a single video file. The first step that finds something
                            ' returns.
                            If Directory.Exists(strFolder & "\VIDEO_TS") Then

                                Dim strVideoFolder As String = strFolder & "\VIDEO_TS"

                                ' Remove backslashes in network paths for the internal player
                                ' (Daemon tools needs them)

                                If strVideoFolder.StartsWith("\\") And internalPlayer Then
                                    ' Remove(0, 2) drops the two leading backslashes, so
                                    ' \\server\share\Film\VIDEO_TS becomes
                                    ' server\share\Film\VIDEO_TS.
                                    strVideoFolder = strVideoFolder.Remove(0, 2)
                                End If

                                Return strVideoFolder

                            ElseIf Right(UCase(strFolder), 8) = "VIDEO_TS" Then

                                ' Remove backslashes in network paths for the internal player
                                ' (Daemon tools needs them)

                                If strFolder.StartsWith("\\") And internalPlayer Then
                                    strFolder = strFolder.Remove(0, 2)
                                End If

                                ' Reached when strFolder itself ends in VIDEO_TS in any letter
                                ' case, for example D:\Film\video_ts. A path ending in VIDEO_TS\
                                ' does not match this test.
                                Return strFolder

                            End If

                            ' This sorted listing is reused by every later scan in this branch.
                            Dim arrFiles() As String = Directory.GetFiles(strFolder)
                            Array.Sort(arrFiles)

                            Dim strFile As String
                            For Each strFile In arrFiles
                                Dim strExtension As String = LCase(Mid(strFile, InStrRev(strFile, ".") + 1, Len(strFile) - InStrRev(strFile, ".")))
                                ' An existing playlist wins, and that includes the hidden
                                ' mymovies.wpl written below, because GetFiles also lists hidden
                                ' files. The generated playlist is therefore built once and
                                ' reused, and files added to the folder later do not get into it.
                                If strExtension = "m3u" Or strExtension = "wpl" Then

                                    Return strFile

                                End If

                            Next

                            ' Creating playlist
                            Dim strTemplatesSmil As String = "<?wpl version=""1.0""?><smil><head><title>{0}</title></head><body><seq>{1}</seq></body></smil>"
                            ' In the SMIL template, {0} takes the playlist title and {1} the
                            ' joined media elements. SecurityElement.Escape XML-escapes each path,
                            ' so an ampersand or quote in a file name keeps the playlist well
                            ' formed.
                            Dim strTemplatesMedia As String = "<media src=""{0}""/>"
                            Dim intFiles As Integer = 0
                            Dim strFiles As String = ""
                            For Each strFile In arrFiles
                                Dim strExtension As String = LCase(Mid(strFile, InStrRev(strFile, ".") + 1, Len(strFile) - InStrRev(strFile, ".")))
                                If strExtension = "avi" Or strExtension = "asx" Or strExtension = "mpg" Or strExtension = "mpeg" Or strExtension = "dvr-ms" Or strExtension = "wmv" Or strExtension = "mp4" Or strExtension = "vob" Or strExtension = "ts" Or strExtension = "avs" Then
                                    intFiles = intFiles + 1
                                    strFiles = strFiles & String.Format(strTemplatesMedia, Security.SecurityElement.Escape(strFile))
                                End If
                            Next
                            ' A single video is returned by the last loop below, so a playlist is
                            ' written only for two or more. This list accepts asx, mp4, vob, ts
                            ' and avs on top of the extender set, but not ifo.
                            If intFiles > 1 Then
                                strFile = strFolder & "\mymovies.wpl"
                                Dim srwStream As New StreamWriter(strFile)
                                ' TextWriter.Write with a format string fills the template: the
                                ' fixed title goes into {0} and the collected media elements into
                                ' {1}.
                                srwStream.Write(strTemplatesSmil, "My Movies Playlist", strFiles)
                                srwStream.Close()
                                ' The file is marked hidden after writing, and the playlist scan
                                ' above still finds it on later calls.
                                System.IO.File.SetAttributes(strFile, IO.FileAttributes.Hidden)
                                Return strFile
                            End If

                            For Each strFile In arrFiles
                                Dim strExtension As String = LCase(Mid(strFile, InStrRev(strFile, ".") + 1, Len(strFile) - InStrRev(strFile, ".")))
                                ' Disc images come after playlists but before loose videos. A
                                ' folder holding one iso and one avi returns the iso.
                                If strExtension = "img" Or strExtension = "iso" Or strExtension = "nrg" Or strExtension = "cue" Or strExtension = "ccd" Or strExtension = "cdi" Or strExtension = "pdi" Then

                                    Return strFile

                                End If

                            Next

                            For Each strFile In arrFiles
                                Dim strExtension As String = LCase(Mid(strFile, InStrRev(strFile, ".") + 1, Len(strFile) - InStrRev(strFile, ".")))
                                ' The last resort is the first single video in name order. ifo is
                                ' accepted here, so a folder holding only IFO files returns the
                                ' first of them.
                                If strExtension = "avi" Or strExtension = "asx" Or strExtension = "mpg" Or strExtension = "mpeg" Or strExtension = "dvr-ms" Or strExtension = "wmv" Or strExtension = "mp4" Or strExtension = "vob" Or strExtension = "ifo" Or strExtension = "ts" Or strExtension = "avs" Then

                                    Return strFile

                                End If

                            Next

                        End If

                        ' Reached when the extender scan or all the non-extender scans find
                        ' nothing to play.
                        Return ""
                    Else
                        ' Message 10127 has its %1 replaced by the folder path. The "-2|" prefix
                        ' lets the caller split the code from the text at the first "|".
                        Return "-2|" & Replace(LocalizationString(10127, ""), "%1", strFolder)
                    End If
                Catch ex As Exception
                    ' Any exception from listing, sorting or writing the playlist lands here. The
                    ' localized text and ex.Message are joined by a space after "-3|".
                    Return "-3|" & LocalizationString(10128, "") & " " & ex.Message
                End Try
            Else
                Return "-4"
            End If
        Else
            Return "-5"
        End If
    End Function
    ''' <summary>
    ''' Writes under HKLM, so the process needs write access there. Every missing key below the Media
    ''' Center key is created. Running it again only rewrites the same values.
    ''' </summary>
    Public Sub RegisterPlayback()

        Dim regKey As RegistryKey = Registry.LocalMachine
        Dim regSubKey As RegistryKey
        Dim regSubKey2 As RegistryKey
        Dim regSubKey3 As RegistryKey

        ' Open Media Center key
        regSubKey = regKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center", True)
        ' The Media Center key is opened with write access, because CreateSubKey on it needs that
        ' access. Nothing is registered when this key is absent.
        If Not regSubKey Is Nothing Then

            ' Open "AutoPlayHandlers" subkey
            regSubKey2 = regSubKey.OpenSubKey("AutoPlayHandlers", True)
            If regSubKey2 Is Nothing Then regSubKey2 = regSubKey.CreateSubKey("AutoPlayHandlers")
            If Not regSubKey2 Is Nothing Then

                ' Open "EventHandlers" subkey
                regSubKey3 = regSubKey2.OpenSubKey("EventHandlers", True)
                If regSubKey3 Is Nothing Then regSubKey3 = regSubKey2.CreateSubKey("EventHandlers")
                If Not regSubKey3 Is Nothing Then

                    ' Register DVD
                    Dim regPlayDVD As RegistryKey = regSubKey3.OpenSubKey("PlayDVDMovieOnArrival", True)
                    If regPlayDVD Is Nothing Then
                        regPlayDVD = regSubKey3.CreateSubKey("PlayDVDMovieOnArrival")
                    End If
                    ' The handler is marked by a value named MyMovies with empty data under each
                    ' arrival event. UnregisterPlayback deletes exactly these values.
                    If Not regPlayDVD Is Nothing Then regPlayDVD.SetValue("MyMovies", "")

                    ' Register Video CD
                    Dim regPlayVCD As RegistryKey = regSubKey3.OpenSubKey("PlayVCDMovieOnArrival", True)
                    If regPlayVCD Is Nothing Then
                        regPlayVCD = regSubKey3.CreateSubKey("PlayVCDMovieOnArrival")
                    End If
                    If Not regPlayVCD Is Nothing Then regPlayVCD.SetValue("MyMovies", "")

                    ' Register Super Video CD
                    Dim regPlaySVCD As RegistryKey = regSubKey3.OpenSubKey("PlaySVCDMovieOnArrival", True)
                    If regPlaySVCD Is Nothing Then
                        regPlaySVCD = regSubKey3.CreateSubKey("PlaySVCDMovieOnArrival")
                    End If
                    If Not regPlaySVCD Is Nothing Then regPlaySVCD.SetValue("MyMovies", "")
                End If

                ' Open "Handlers" subkey
                regSubKey3 = regSubKey2.OpenSubKey("Handlers", True)
                If regSubKey3 Is Nothing Then regSubKey3 = regSubKey2.CreateSubKey("Handlers")
                If Not regSubKey3 Is Nothing Then

                    Dim regCustomMovies As RegistryKey = regSubKey3.OpenSubKey("MyMovies", True)
                    If regCustomMovies Is Nothing Then
                        regCustomMovies = regSubKey3.CreateSubKey("MyMovies")
                    End If
                    If Not regCustomMovies Is Nothing Then
                        ' Action stores localized string 10224 as it reads when registration runs.
                        ' InvokeMCL points at mymovies.mcl in the install folder.
                        regCustomMovies.SetValue("Action", LocalizationString(10224))
                        regCustomMovies.SetValue("InvokeMCL", GetInstallPath() & "mymovies.mcl")
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Removes what RegisterPlayback wrote, with its Handlers\MyMovies key. The other keys it created stay.
    ''' </summary>
    Public Sub UnregisterPlayback()

        Dim regKey As RegistryKey = Registry.LocalMachine
        Dim regSubKey As RegistryKey
        Dim regSubKey2 As RegistryKey
        Dim regSubKey3 As RegistryKey

        ' Open Media Center key
        regSubKey = regKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center")
        ' This key is opened read-only, which still allows its subkeys to be opened with write
        ' access below.
        If Not regSubKey Is Nothing Then

            ' Open "AutoPlayHandlers" subkey
            regSubKey2 = regSubKey.OpenSubKey("AutoPlayHandlers", True)
            If Not regSubKey2 Is Nothing Then

                ' Open "EventHandlers" subkey
                regSubKey3 = regSubKey2.OpenSubKey("EventHandlers", True)
                If Not regSubKey3 Is Nothing Then

                    ' Unregister DVD
                    Dim regPlayDVD As RegistryKey = regSubKey3.OpenSubKey("PlayDVDMovieOnArrival", True)
                    If Not regPlayDVD Is Nothing Then
                        regPlayDVD.DeleteValue("MyMovies")
                    End If

                    ' Unregister Video CD
                    Dim regPlayVCD As RegistryKey = regSubKey3.OpenSubKey("PlayVCDMovieOnArrival", True)
                    If Not regPlayVCD Is Nothing Then
                        regPlayVCD.DeleteValue("MyMovies")
                    End If

                    ' Unregister Super Video CD
                    Dim regPlaySVCD As RegistryKey = regSubKey3.OpenSubKey("PlaySVCDMovieOnArrival", True)
                    If Not regPlaySVCD Is Nothing Then
                        regPlaySVCD.DeleteValue("MyMovies")
                    End If
                End If

                ' Open "Handlers" subkey
                regSubKey3 = regSubKey2.OpenSubKey("Handlers", True)
                If Not regSubKey3 Is Nothing Then

                    Dim regCustomMovies As RegistryKey = regSubKey3.OpenSubKey("MyMovies", True)
                    If Not regCustomMovies Is Nothing Then
                        ' DeleteSubKeyTree removes the MyMovies handler key together with any
                        ' values and subkeys under it.
                        regSubKey3.DeleteSubKeyTree("MyMovies")
                    End If
                End If
            End If
        End If

    End Sub

    '/* ******************************************************************************************************************************************* */
    '/* Theathertek functions */
    '/* ******************************************************************************************************************************************* */
    Public Function AlwaysOnTopEnabled() As String

        ' Reports the per-user enableAlwaysOnTop setting as a String. A stored value that converts
        ' to "1" gives "True", and anything else or a missing key gives "False", because the
        ' Boolean results convert to the declared String type.
        Dim regKey As RegistryKey = Registry.CurrentUser
        Dim regSubKey As RegistryKey
        Dim regValue As String

        regSubKey = regKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center\Settings\MCE.PerUserSettings")

        If Not regSubKey Is Nothing Then
            ' GetValue returns Object. A DWORD 1 and a string "1" both convert to "1" on
            ' assignment, and a missing value becomes Nothing, which compares unequal to "1".
            regValue = regSubKey.GetValue("enableAlwaysOnTop")
            If regValue = "1" Then Return True Else Return False
        Else
            Return False
        End If

    End Function

    Public Function StartTheaterTek(ByVal strFilename As String) As String

        ' Both values go into Shared fields because TheaterTekThread is Shared and reads them when
        ' it runs. They have to be set before the thread is created, and a second call before that
        ' thread reads them would replace them.
        strTheaterTekPath = GetTheaterTekInstallPath()
        strTheaterTekFile = strFilename

        ' File.Exists returns False for Nothing, so a missing registry key ends in localized
        ' message 10231 instead of a launch.
        If File.Exists(strTheaterTekPath) Then

            ' Windows are minimized before the player starts. TheaterTekThread starts ehshell.exe
            ' again once the player process exits.
            Minimize()

            Dim thrTheaterTek As System.Threading.Thread
            thrTheaterTek = New System.Threading.Thread(AddressOf TheaterTekThread)
            thrTheaterTek.Name = "LaunchTheaterTek " & strTheaterTekFile
            ' Start returns at once, so the method returns "" without waiting, and failures inside
            ' the thread never reach the caller.
            thrTheaterTek.Start()

            StartTheaterTek = ""

        Else

            StartTheaterTek = LocalizationString(10231)

        End If

    End Function

    ''' <summary>
    ''' Sends Win down, M down, M up, Win up through keybd_event. The shell handles this as Win+M
    ''' and minimizes open windows.
    ''' </summary>
    Private Sub Minimize()

        'Win-M
        keybd_event(VK_LWIN, 0, Nothing, Nothing)
        ' Keys.M is passed as the virtual-key byte. With a zero scan code and zero flags, the call
        ' sends a key-down event.
        keybd_event(Keys.M, 0, 0, Nothing)
        keybd_event(Keys.M, 0, KEYEVENTF_KEYUP, Nothing)
        keybd_event(VK_LWIN, 0, KEYEVENTF_KEYUP, Nothing)

    End Sub

    '/* ******************************************************************************************************************************************* */
    '/* Daemon Tools functions */
    '/* ******************************************************************************************************************************************* */
    Public Function MountISOFile(ByVal strFilename As String) As String

        ' Replaces the Shared path with the D-Tools setting on every call, so the initial
        ' strDaemonPath value is overwritten before this path reads it.
        strDaemonPath = GetDaemonInstallPath()

        If File.Exists(strDaemonPath) Then
            Try
                ' The file name is stored before MountDaemon runs, because MountDaemon's worker
                ' thread reads it from this field.
                strDaemonMountFile = strFilename
                MountDaemon()
                ' Returns "" as soon as the thread is started. The Catch only sees errors raised
                ' while the thread is being started, since launch errors stay inside
                ' MountDaemonThread.
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        Else
            Return LocalizationString(10129)
        End If

    End Function

    '/* ******************************************************************************************************************************************* */
    '/* Collection item functions */
    '/* ******************************************************************************************************************************************* */

    Public Function SetTitleWatchedStatus(ByVal intTitle As Integer, ByVal intWatched As Integer)

        ' Writes intWatched into bitWatched exactly as given. Both values are Integers, so only
        ' numbers reach the SQL text. An id with no row updates nothing and raises no error, and
        ' the function returns no value.
        Dim sqlCommand As OleDb.OleDbCommand
        Dim sqlConnection As OleDbConnection

        ' Open connection
        sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        sqlConnection.Open()

        ' Update watched status of title
        sqlCommand = sqlConnection.CreateCommand
        sqlCommand.CommandText = "UPDATE tblTitles SET bitWatched = " & intWatched & " WHERE intId = " & intTitle
        sqlCommand.ExecuteNonQuery()

        ' Close connection
        sqlConnection.Close()

    End Function

    '/* ******************************************************************************************************************************************* */
    '/* Window functions */
    '/* ******************************************************************************************************************************************* */
    Private Sub MountDaemon()

        ' Starts MountDaemonThread on a named thread. That thread reads strDaemonPath and
        ' strDaemonMountFile when it runs, not when it is created.
        Dim thrDaemon As System.Threading.Thread
        thrDaemon = New System.Threading.Thread(AddressOf MountDaemonThread)
        thrDaemon.Name = "LaunchDaemon " & strDaemonMountFile
        thrDaemon.Start()

    End Sub

    Private Shared Sub MountDaemonThread()

        ' Create start info
        Dim psiDaemon As New System.Diagnostics.ProcessStartInfo()
        psiDaemon.FileName = strDaemonPath
        ' For D:\Films\a.iso the argument string is -mount 0,"D:\Films\a.iso". The quotes keep a
        ' path with spaces together as one argument.
        psiDaemon.Arguments = "-mount 0,""" & strDaemonMountFile & """"
        ' With UseShellExecute False the file is started directly as an executable, and only then
        ' does CreateNoWindow take effect.
        psiDaemon.UseShellExecute = False
        psiDaemon.CreateNoWindow = True

        ' Start process
        Try
            ' The process is not waited on, so the thread ends right after Start.
            System.Diagnostics.Process.Start(psiDaemon)
        Catch ex As System.Exception
            ' Raised on the worker thread, where no caller receives it and, thrown on, it would end
            ' the host process, so the failure stops here.
        End Try

    End Sub

    Private Shared Sub TheaterTekThread()

        ' Create start info
        Dim psiTheaterTek As New System.Diagnostics.ProcessStartInfo()
        psiTheaterTek.FileName = strTheaterTekPath
        ' The file is wrapped in quotes so a path with spaces reaches the player as one argument.
        psiTheaterTek.Arguments = """" & strTheaterTekFile & """"
        psiTheaterTek.UseShellExecute = False
        psiTheaterTek.CreateNoWindow = False

        Dim process As System.Diagnostics.Process

        ' Start process with playback
        Try
            process = System.Diagnostics.Process.Start(psiTheaterTek)
            ' Blocks this worker thread, not the caller, until the player process closes.
            process.WaitForExit()

            ' Restore Media Center
            System.Diagnostics.Process.Start("C:\WINDOWS\eHome\ehshell.exe")

        Catch ex As Exception
            ' As in MountDaemonThread: thrown on from this worker thread it would end the host
            ' process, so the failure stops here.
        End Try

    End Sub

    Public Function GetInstallPath()
        ' Every file path in this class is built by appending a name straight onto this value,
        ' such as GetInstallPath() & "mymovies.mdb", so the stored InstallPath must end with a
        ' backslash. With no As clause the result type is Object, and an absent value yields "".
        Dim regKey As RegistryKey = Registry.LocalMachine
        Dim regSubKey As RegistryKey
        Dim regSubSubKey As RegistryKey
        regSubKey = regKey.OpenSubKey("Software")
        regSubSubKey = regSubKey.OpenSubKey("My Movies")
        Return regSubSubKey.GetValue("InstallPath", "")
    End Function

    Public Function GetLocaleDateFormat()
        ' Returns the current culture's short date pattern, for example M/d/yyyy under en-US.
        Return Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern
    End Function

    ''' <summary>
    ''' Counts search hits, capped at 50 to match the TOP 50 in GetFocusSearchTable. Only the Titles
    ''' count applies the certification limit. An unknown mode returns 0 without running a count
    ''' query.
    ''' </summary>
    Public Function GetSearchCollectionItems(ByVal strSearchMode As String, ByVal strSearchString As String, Optional ByVal bolRestricted As Boolean = True) As Integer

        Dim intMaxRestriction As Integer
        Dim intCollectionItems As Integer
        Dim sqlConnection As OleDbConnection
        Dim sqlCommand As OleDb.OleDbCommand
        If bolRestricted = True Then
            ' GetMaxRestriction returns its number as a String, and this assignment converts it
            ' back to Integer. Unrestricted callers use 10 instead.
            intMaxRestriction = GetMaxRestriction()
        Else
            intMaxRestriction = 10
        End If

        Select Case strSearchMode

            Case "Titles"
                sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
                sqlConnection.Open()
                sqlCommand = sqlConnection.CreateCommand
                sqlCommand.CommandText = "SELECT Count(tblTitles.intId) FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND (tblTitles.nvcLocalTitle LIKE ? OR tblTitles.nvcOriginalTitle LIKE ?)"
                ' Both placeholders get the same %term% pattern, so a match in either the local or
                ' the original title counts. An empty search string becomes %% and matches every
                ' non-NULL title.
                sqlCommand.Parameters.AddWithValue("@LocalTitle", "%" & strSearchString & "%")
                sqlCommand.Parameters.AddWithValue("@OriginalTitle", "%" & strSearchString & "%")
                intCollectionItems = sqlCommand.ExecuteScalar
                ' For example, 73 matching titles report 50, which is the number of rows the TOP
                ' 50 listing returns.
                If intCollectionItems > 50 Then intCollectionItems = 50
                sqlConnection.Close()
                Return intCollectionItems

            Case "Actors"
                sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
                sqlConnection.Open()
                sqlCommand = sqlConnection.CreateCommand
                sqlCommand.CommandText = "SELECT Count(intId) FROM tblActors WHERE nvcName LIKE ?"
                sqlCommand.Parameters.AddWithValue("@nvcName", "%" & strSearchString & "%")
                intCollectionItems = sqlCommand.ExecuteScalar
                If intCollectionItems > 50 Then intCollectionItems = 50
                sqlConnection.Close()
                Return intCollectionItems

            Case "Directors"
                sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
                sqlConnection.Open()
                sqlCommand = sqlConnection.CreateCommand
                sqlCommand.CommandText = "SELECT Count(intId) FROM tblDirectors WHERE nvcName LIKE ?"
                sqlCommand.Parameters.AddWithValue("@nvcName", "%" & strSearchString & "%")
                intCollectionItems = sqlCommand.ExecuteScalar
                If intCollectionItems > 50 Then intCollectionItems = 50
                sqlConnection.Close()
                Return intCollectionItems

        End Select

        Return 0

    End Function

    Public Function GetCollectionItems(ByVal strCurrentViewMode As String, ByVal strFilterType As String, ByVal strFilterValue As String, Optional ByVal bolOnlineOnly As Boolean = False, Optional ByVal bolWatchedOnly As Boolean = False, Optional ByVal bolRestricted As Boolean = True) As Integer

        ' These counts have to describe exactly the rows GetFocusTable later lists for the same
        ' view and filter. That method calls Read this many times without checking the result, so
        ' a change to one query needs the matching change in the other.
        Dim strOnlyOnline As String = ""
        If bolOnlineOnly = True Then strOnlyOnline = strOnlyOnline & " AND tblTitles.bitOnline = True"
        ' bolWatchedOnly appends bitWatched = False, so only unwatched titles remain. With both
        ' flags set the suffix is " AND tblTitles.bitOnline = True AND tblTitles.bitWatched =
        ' False".
        If bolWatchedOnly = True Then strOnlyOnline = strOnlyOnline & " AND tblTitles.bitWatched = False"

        Dim intMaxRestriction As Integer
        Dim intCollectionItems As Integer
        Dim sqlConnection As OleDbConnection
        Dim sqlCommand As OleDb.OleDbCommand
        If bolRestricted = True Then
            intMaxRestriction = GetMaxRestriction()
        Else
            intMaxRestriction = 10
        End If

        Select Case strCurrentViewMode

            Case "Titles"
                sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
                sqlConnection.Open()
                sqlCommand = sqlConnection.CreateCommand
                Select Case strFilterType
                    Case "Actor"
                        ' The actor filter joins through tblTitleActor. The filter value is bound
                        ' to the ? placeholder, while the numeric limit is written into the text.
                        sqlCommand.CommandText = "SELECT Count(tblTitles.intId) FROM tblTitles, tblActors, tblTitleActor, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblActors.intId = ?" & strOnlyOnline
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "Director"
                        sqlCommand.CommandText = "SELECT Count(tblTitles.intID) FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND intDirector = ?" & strOnlyOnline
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "Genre"
                        sqlCommand.CommandText = "SELECT Count(tblTitles.intID) FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND intGenre = ?" & strOnlyOnline
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "Year"
                        sqlCommand.CommandText = "SELECT Count(tblTitles.intID) FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND intProductionYear = ?" & strOnlyOnline
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "Online"
                        sqlCommand.CommandText = "SELECT Count(tblTitles.intID) FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND bitOnline = ?" & strOnlyOnline
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "Watched"
                        sqlCommand.CommandText = "SELECT Count(tblTitles.intID) FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND bitWatched = ?" & strOnlyOnline
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "LastAdded"
                        ' The inner TOP 50 picks which titles count as last added. The online and
                        ' watched suffix is applied both inside and outside the subquery.
                        sqlCommand.CommandText = "SELECT Count(tblTitles.intId) FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId IN (SELECT TOP 50 tblTitles.intID FROM tblTitles WHERE tblTitles.intId <> 0" & strOnlyOnline & ")" & strOnlyOnline
                    Case Else
                        ' Unknown or empty filter types count all titles within the limit, leaving
                        ' out id 0.
                        sqlCommand.CommandText = "SELECT Count(tblTitles.intID) FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intID <> 0" & strOnlyOnline
                End Select
                intCollectionItems = sqlCommand.ExecuteScalar
                sqlConnection.Close()
                Return intCollectionItems

            Case "Actors"
                sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
                sqlConnection.Open()
                sqlCommand = sqlConnection.CreateCommand
                sqlCommand.Connection = sqlConnection
                Select Case strFilterType
                    Case "Title"
                        ' Counts the cast of one title. The subquery keeps only actors linked to
                        ' some title other than id 0 that also meets the online and watched
                        ' suffix.
                        sqlCommand.CommandText = "SELECT COUNT(tblActors.intId) FROM tblActors, tblTitleActor WHERE tblTitleActor.intActor = tblActors.intID AND tblTitleActor.intTitle = ? AND tblActors.intId IN (SELECT DISTINCT tblActors.intId FROM tblActors, tblTitles, tblTitleActor WHERE tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblTitles.intId <> 0" & strOnlyOnline & ")"
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case Else
                        ' Unfiltered actors count only people linked to at least two titles,
                        ' matching the >= 2 condition in GetFocusTable. Actor counts do not apply
                        ' the certification limit.
                        sqlCommand.CommandText = "SELECT COUNT(tblActors.intId) FROM tblActors WHERE (SELECT Count(intTitle) FROM tblTitleActor WHERE intActor = tblActors.IntId) >= 2 AND intId IN (SELECT DISTINCT tblActors.intId FROM tblActors, tblTitles, tblTitleActor WHERE tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblTitles.intId <> 0" & strOnlyOnline & ")"
                End Select
                intCollectionItems = sqlCommand.ExecuteScalar
                sqlConnection.Close()
                Return intCollectionItems

            Case "Directors"
                sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
                sqlConnection.Open()
                sqlCommand = sqlConnection.CreateCommand
                sqlCommand.Connection = sqlConnection
                ' Directors with an empty name are left out, and only directors referenced by a
                ' title other than id 0 are counted.
                sqlCommand.CommandText = "SELECT Count(intId) FROM tblDirectors WHERE nvcName <> '' AND intId IN (SELECT intDirector FROM tblTitles WHERE tblTitles.intId <> 0" & strOnlyOnline & ")"
                intCollectionItems = sqlCommand.ExecuteScalar
                sqlConnection.Close()
                Return intCollectionItems

            Case "Genres"
                sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
                sqlConnection.Open()
                sqlCommand = sqlConnection.CreateCommand
                sqlCommand.Connection = sqlConnection
                ' Counts genres that have at least one title inside the limit, which matches the
                ' DISTINCT genre listing in GetFocusTable.
                sqlCommand.CommandText = "SELECT Count(intId) FROM tblGenres WHERE intId IN (SELECT intGenre FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId <>0" & strOnlyOnline & ")"
                intCollectionItems = sqlCommand.ExecuteScalar
                sqlConnection.Close()
                Return intCollectionItems

            Case "Years"
                sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
                sqlConnection.Open()
                sqlCommand = sqlConnection.CreateCommand
                sqlCommand.Connection = sqlConnection
                ' Counts distinct production years through a derived table, because Jet SQL has no
                ' COUNT(DISTINCT ...).
                sqlCommand.CommandText = "SELECT Count(intProductionYear) FROM (SELECT DISTINCT intProductionYear FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId <> 0" & strOnlyOnline & ")"
                intCollectionItems = sqlCommand.ExecuteScalar
                sqlConnection.Close()
                Return intCollectionItems

        End Select

        Return 0

    End Function

    Public Function GetFocusSearchTable(ByVal strSearchMode As String, ByVal strSearchString As String, Optional ByVal bolRestricted As Boolean = True) As String

        ' Builds a one-column list of search hits for Titles, Actors or Directors. It returns a
        ' "|"-joined sequence of JavaScript array literals describing each row's navigation and
        ' writes the matching table markup into strFocusTableHtml. An unknown mode returns "" and
        ' leaves strFocusTableHtml as the previous call left it.
        Dim intCollectionItems As Integer
        Dim intMaxRestriction As Integer
        Dim sqlCommand As OleDb.OleDbCommand
        Dim sqlConnection As OleDbConnection
        Dim dbrTemp As OleDbDataReader

        Dim strItems As String = ""

        If bolRestricted = True Then
            intMaxRestriction = GetMaxRestriction()
        Else
            intMaxRestriction = 10
        End If

        ' The count applies the certification limit when bolRestricted is True. The loop
        ' below reads only that many rows.
        intCollectionItems = GetSearchCollectionItems(strSearchMode, strSearchString, bolRestricted)

        ' Serves only as an offset: row n gets element id item(n+1) and neighbours n and n+2. For
        ' example, row 3 is item4 with left 3 and right 5.
        Dim intColumns As Integer = 1

        sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        ' Open connection
        sqlConnection.Open()
        sqlCommand = sqlConnection.CreateCommand

        ' strItemTitle here is a local that hides the class field, so a search does not disturb a
        ' title loaded by LoadTitle.
        Dim intNavLeft, intNavRight, intNavUp, intNavDown, intItemId As Integer
        Dim strNavArray, strItemTitle As String


        Select Case strSearchMode

            Case "Titles"

                ' Initialize titles
                sqlCommand.CommandText = "SELECT TOP 50 tblTitles.intId, tblTitles.nvcLocalTitle FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND (tblTitles.nvcLocalTitle LIKE ? OR tblTitles.nvcOriginalTitle LIKE ?) ORDER BY tblTitles.nvcLocalTitle;"
                sqlCommand.Parameters.AddWithValue("@LocalTitle", "%" & strSearchString & "%")
                sqlCommand.Parameters.AddWithValue("@OriginalTitle", "%" & strSearchString & "%")

                ' Initialize item table string
                strFocusTableHtml = ""
                strFocusTableHtml = strFocusTableHtml & "<table id=""listTable"" border=""0"" cellpadding=""0"" cellspacing=""3"" Class=""btnButtonTable_dormant"">"

                ' Open Database pointer
                dbrTemp = sqlCommand.ExecuteReader()

                ' Create rows
                Dim intRows As Integer
                intRows = 0
                For intRows = 1 To intCollectionItems
                    ' The capped count and this TOP 50 query apply the same filters, so the reader
                    ' has a row for each pass of the loop.
                    dbrTemp.Read()
                    intNavLeft = 0
                    intNavRight = 0
                    intNavUp = 0
                    intNavDown = 0
                    ' The first row gets -1 on the left and the last row gets -1 on the right. Up
                    ' is set to 1 and down to -1 for every row.
                    If intRows = 1 Then intNavLeft = -1 Else intNavLeft = intRows + intColumns - 1
                    If intRows = intCollectionItems Then intNavRight = -1 Else intNavRight = intRows + intColumns + 1
                    intNavUp = 1
                    intNavDown = -1

                    intItemId = dbrTemp.GetValue(0)
                    If Not dbrTemp.IsDBNull(1) Then strItemTitle = dbrTemp.GetValue(1) Else strItemTitle = ""
                    ' Array fields in order: left, right, up, down, five CSS class names, an empty
                    ' slot, the action openElement(id), the escaped title, then '', 0, 0, ''.
                    ' EscapeJavaScript protects the single-quoted title, and the id is numeric.
                    strNavArray = "new Array(" & intNavLeft & "," & intNavRight & "," & intNavUp & "," & intNavDown & ",'btnright_focus','btnright_nofocus','btnright_dormant','btnButtonTable_dormant','btnButtonTable_nofocus','','openElement(" & intItemId & ")','" & EscapeJavaScript(strItemTitle) & "','',0,0,'')"
                    ' Each entry ends with "|", and the last one is trimmed after the loop.
                    strItems = strItems & strNavArray & "|"
                    ' Spaces become &nbsp; and hyphens become &#8209; (non-breaking hyphen), so a
                    ' name never wraps across lines.
                    strFocusTableHtml = strFocusTableHtml & "<tr><td class=""btnText_nofocus"" onmouseover=""useMouse(this)"" onmousedown=""btnHiLite(this.children(0),'btnright_pressed')"" onmouseup=""btnHiLite(this.children(0),'btnright_focus')"" onclick=""DoNavigation()"">" & Replace(Replace(Net.WebUtility.HtmlEncode(strItemTitle), " ", "&nbsp;"), "-", "&#8209;") & "<span class=""btnright_dormant"" id=""item" & intRows + intColumns & """></span></td></tr>"
                Next
                ' Close Database pointer
                dbrTemp.Close()

                ' Close table
                strFocusTableHtml = strFocusTableHtml & "</table>"

            Case "Actors"

                ' Initialize actors
                sqlCommand.CommandText = "SELECT TOP 50 intId, nvcName FROM tblActors WHERE nvcName LIKE ? ORDER BY nvcName;"
                ' Actors and Directors are searched by name only and do not apply the
                ' certification limit, which matches their counts.
                sqlCommand.Parameters.AddWithValue("@nvcName", "%" & strSearchString & "%")

                ' Initialize item table string
                strFocusTableHtml = ""
                strFocusTableHtml = strFocusTableHtml & "<table id=""listTable"" border=""0"" cellpadding=""0"" cellspacing=""3"" Class=""btnButtonTable_dormant"">"

                ' Open Database pointer
                dbrTemp = sqlCommand.ExecuteReader()

                ' Create rows
                Dim intColumn As Integer
                For intColumn = 1 To intCollectionItems
                    dbrTemp.Read()
                    intNavLeft = 0
                    intNavRight = 0
                    intNavUp = 0
                    intNavDown = 0
                    If intColumn = 1 Then intNavLeft = -1 Else intNavLeft = intColumn + intColumns - 1
                    If intColumn = intCollectionItems Then intNavRight = -1 Else intNavRight = intColumn + intColumns + 1
                    intNavUp = 1
                    intNavDown = -1

                    intItemId = dbrTemp.GetValue(0)
                    If Not dbrTemp.IsDBNull(1) Then strItemTitle = dbrTemp.GetValue(1) Else strItemTitle = ""
                    strNavArray = "new Array(" & intNavLeft & "," & intNavRight & "," & intNavUp & "," & intNavDown & ",'btnright_focus','btnright_nofocus','btnright_dormant','btnButtonTable_dormant','btnButtonTable_nofocus','','openElement(" & intItemId & ")','" & EscapeJavaScript(strItemTitle) & "','',0,0,'')"
                    strItems = strItems & strNavArray & "|"
                    strFocusTableHtml = strFocusTableHtml & "<tr><td class=""btnText_nofocus"" onmouseover=""useMouse(this)"" onmousedown=""btnHiLite(this.children(0),'btnright_pressed')"" onmouseup=""btnHiLite(this.children(0),'btnright_focus')"" onclick=""DoNavigation()"">" & Replace(Replace(Net.WebUtility.HtmlEncode(strItemTitle), " ", "&nbsp;"), "-", "&#8209;") & "<span class=""btnright_dormant"" id=""item" & intColumn + intColumns & """></span></td></tr>"
                Next

                ' Close Database pointer
                dbrTemp.Close()

                ' Close table
                strFocusTableHtml = strFocusTableHtml & "</table>"

            Case "Directors"

                ' Initialize directors
                sqlCommand.CommandText = "SELECT TOP 50 intId, nvcName FROM tblDirectors WHERE nvcName LIKE ? ORDER BY nvcName;"
                sqlCommand.Parameters.AddWithValue("@nvcName", "%" & strSearchString & "%")

                ' Initialize item table string
                strFocusTableHtml = ""
                strFocusTableHtml = strFocusTableHtml & "<table id=""listTable"" border=""0"" cellpadding=""0"" cellspacing=""3"" Class=""btnButtonTable_dormant"">"

                ' Open Database pointer
                dbrTemp = sqlCommand.ExecuteReader()

                ' Create rows
                Dim intColumn As Integer
                For intColumn = 1 To intCollectionItems
                    dbrTemp.Read()
                    intNavLeft = 0
                    intNavRight = 0
                    intNavUp = 0
                    intNavDown = 0
                    If intColumn = 1 Then intNavLeft = -1 Else intNavLeft = intColumn + intColumns - 1
                    If intColumn = intCollectionItems Then intNavRight = -1 Else intNavRight = intColumn + intColumns + 1
                    intNavUp = 1
                    intNavDown = -1

                    intItemId = dbrTemp.GetValue(0)
                    If Not dbrTemp.IsDBNull(1) Then strItemTitle = dbrTemp.GetValue(1) Else strItemTitle = ""
                    strNavArray = "new Array(" & intNavLeft & "," & intNavRight & "," & intNavUp & "," & intNavDown & ",'btnright_focus','btnright_nofocus','btnright_dormant','btnButtonTable_dormant','btnButtonTable_nofocus','','openElement(" & intItemId & ")','" & EscapeJavaScript(strItemTitle) & "','',0,0,'')"
                    strItems = strItems & strNavArray & "|"
                    strFocusTableHtml = strFocusTableHtml & "<tr><td class=""btnText_nofocus"" onmouseover=""useMouse(this)"" onmousedown=""btnHiLite(this.children(0),'btnright_pressed')"" onmouseup=""btnHiLite(this.children(0),'btnright_focus')"" onclick=""DoNavigation()"">" & Replace(Replace(Net.WebUtility.HtmlEncode(strItemTitle), " ", "&nbsp;"), "-", "&#8209;") & "<span class=""btnright_dormant"" id=""item" & intColumn + intColumns & """></span></td></tr>"
                Next

                ' Close Database pointer
                dbrTemp.Close()

                ' Close table
                strFocusTableHtml = strFocusTableHtml & "</table>"

        End Select

        ' One connection serves all three modes and is closed whichever mode ran.
        sqlConnection.Close()

        If strItems <> "" Then
            ' For example, entries "A|B|" come back as "A|B".
            Return Mid(strItems, 1, Len(strItems) - 1)
        Else
            Return ""
        End If

    End Function

    Public Function GetFocusTable(ByVal strViewMode As String, ByVal strOrderBy As String, ByVal strOrderDirection As String, ByVal strFilterType As String, ByVal strFilterValue As String, ByVal intColumns As Integer, ByVal intOrdinaryItems As Integer, Optional ByVal bolOnlineOnly As Boolean = False, Optional ByVal bolWatchedOnly As Boolean = False, Optional ByVal bolRestricted As Boolean = True) As String

        ' Builds either a one-column genre list or a cover grid for a view. It counts the rows
        ' with GetCollectionItems, lays them out intColumns per table row, and returns a
        ' "|"-joined list of JavaScript array literals for focus navigation, while the markup goes
        ' into strFocusTableHtml. intOrdinaryItems is added to every element id and neighbour
        ' number.
        Dim dblRowcount As Double
        Dim intCollectionItems, intMaxRestriction, intRowcount As Integer
        Dim sqlCommand As OleDb.OleDbCommand
        Dim sqlConnection As OleDbConnection
        Dim dbrTemp As OleDbDataReader

        Dim strItems As String = ""

        If bolRestricted = True Then
            intMaxRestriction = GetMaxRestriction()
        Else
            intMaxRestriction = 10
        End If

        ' strOrderBy and strOrderDirection are written into every ORDER BY below, so they are
        ' checked first. An invalid value throws ArgumentException before any database work
        ' starts.
        ValidateOrderBy(strOrderBy, strOrderDirection)

        intCollectionItems = GetCollectionItems(strViewMode, strFilterType, strFilterValue, bolOnlineOnly, bolWatchedOnly, bolRestricted)

        ' Rows are items divided by columns, rounded up. Ten items in 4 columns gives 2.5, floored
        ' to 2; 10 / 2 = 5 is not 4, so there are 3 rows. Eight items gives 2, and 8 / 2 = 4, so
        ' there are 2 rows. intColumns must be positive.
        dblRowcount = intCollectionItems / intColumns
        intRowcount = Math.Floor(dblRowcount)
        ' With fewer items than columns the floor is 0, and the division gives Infinity, or NaN
        ' for 0 items. Neither equals intColumns, so exactly one row is produced.
        If intCollectionItems / intRowcount <> intColumns Then intRowcount = intRowcount + 1

        ' Open connection
        sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        sqlConnection.Open()
        sqlCommand = sqlConnection.CreateCommand

        Dim strOnlyOnline As String = ""
        If bolOnlineOnly = True Then strOnlyOnline = strOnlyOnline & " AND tblTitles.bitOnline = True"
        If bolWatchedOnly = True Then strOnlyOnline = strOnlyOnline & " AND tblTitles.bitWatched = False"

        ' All listings return eleven columns in this order:
        ' id, name, image, width, height, online, offline number, rating, tagline, year,
        ' certification. The grid loop reads them by position.
        Select Case strViewMode

            Case "Titles"
                Select Case strFilterType
                    Case "Actor"
                        ' strOrderBy must name columns available in whichever query is chosen,
                        ' such as tblTitles.nvcLocalTitle or the nvcCertificationName alias. A
                        ' column from a table that is not joined fails when the reader opens.
                        sqlCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName FROM tblTitles, tblActors, tblTitleActor, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblActors.intId = ?" & strOnlyOnline & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "Director"
                        sqlCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intDirector = ?" & strOnlyOnline & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "Genre"
                        sqlCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName FROM tblTitles, tblGenres, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblTitles.intGenre = tblGenres.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblGenres.intId = ?" & strOnlyOnline & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "Year"
                        sqlCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intProductionYear = ?" & strOnlyOnline & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "Online"
                        sqlCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.bitOnline = ?" & strOnlyOnline & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "Watched"
                        sqlCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.bitWatched = ?" & strOnlyOnline & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case "LastAdded"
                        ' The subquery's TOP 50 uses the same ORDER BY, so which fifty titles are
                        ' chosen depends on the requested sort. The outer query then sorts them
                        ' again.
                        sqlCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId IN (SELECT TOP 50 tblTitles.intID FROM tblTitles WHERE tblTitles.intId <> 0" & strOnlyOnline & " ORDER BY " & strOrderBy & " " & strOrderDirection & ")" & strOnlyOnline & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                    Case Else
                        sqlCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId <> 0" & strOnlyOnline & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                End Select

            Case "Actors"
                Select Case strFilterType
                    Case "Title"
                        ' Non-title views fill the unused positions with literals such as 0, -1
                        ' and '', so the reader can use the same column positions for every view.
                        ' The -1 rating passes to the array unchanged.
                        sqlCommand.CommandText = "SELECT tblActors.intID, tblActors.nvcName, tblActors.nvcImage, tblActors.intImageWidth, tblActors.intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName FROM tblActors, tblTitleActor WHERE tblTitleActor.intActor = tblActors.intID AND tblTitleActor.intTitle = ? AND tblActors.intId IN (SELECT DISTINCT tblActors.intId FROM tblActors, tblTitles, tblTitleActor WHERE tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblTitles.intId <> 0" & strOnlyOnline & ")  ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                        sqlCommand.Parameters.AddWithValue("@FilterValue", strFilterValue)
                    Case Else
                        sqlCommand.CommandText = "SELECT intId, nvcName, nvcImage, intImageWidth, intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName FROM tblActors WHERE (SELECT Count(intTitle) FROM tblTitleActor WHERE intActor = tblActors.IntId) >= 2 AND tblActors.intId IN (SELECT DISTINCT tblActors.intId FROM tblActors, tblTitles, tblTitleActor WHERE tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblTitles.intId <> 0" & strOnlyOnline & ") ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                End Select

            Case "Directors"
                sqlCommand.CommandText = "SELECT intId, nvcName, nvcImage, intImageWidth, intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName FROM tblDirectors WHERE tblDirectors.nvcName <> '' AND tblDirectors.intId IN (SELECT intDirector FROM tblTitles WHERE tblTitles.intId <> 0" & strOnlyOnline & ") ORDER BY " & strOrderBy & " " & strOrderDirection & ";"

            Case "Genres"
                ' DISTINCT collapses the join to one row per genre that has an allowed title.
                sqlCommand.CommandText = "SELECT DISTINCT tblGenres.intId, tblGenres.nvcName, '' As nvcImage, 0 As intImageWidth, 0 As intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName FROM tblGenres, tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intGenre = tblGenres.intId" & strOnlyOnline & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"

            Case "Years"
                ' The year value goes into both the id and the name column, and all other
                ' positions are literals.
                sqlCommand.CommandText = "SELECT DISTINCT intProductionYear As intID, intProductionYear As nvcName, '' As nvcImage, 0 As intImageWidth, 0 As intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId <> 0" & strOnlyOnline & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"

        End Select

        ' Open databse pointer
        dbrTemp = sqlCommand.ExecuteReader()

        ' Initialize item table string
        If strViewMode = "Genres" Then


            'RESET
            strFocusTableHtml = ""
            ' Genres use a one-column list like the search table, with intOrdinaryItems as the
            ' offset. Row n is element item(n + intOrdinaryItems), with left n + intOrdinaryItems
            ' - 1 and right n + intOrdinaryItems + 1.
            strFocusTableHtml = strFocusTableHtml & "<table id=""listTable"" border=""0"" cellpadding=""0"" cellspacing=""3"" Class=""btnButtonTable_dormant"">"

            Dim intRow As Integer
            Dim intNavLeft, intNavRight, intNavUp, intNavDown, intItemId As Integer
            ' These locals hide the class fields of the same names, as do the item variables in
            ' the grid branch, so building a table leaves LoadTitle's values intact.
            Dim strNavArray, strItemTitle As String
            ' Start with first query result
            For intRow = 1 To intCollectionItems

                ' Read the actual database value
                dbrTemp.Read()

                ' Initialize local navigational variables
                intNavLeft = 0
                intNavRight = 0
                intNavUp = 0
                intNavDown = 0

                ' Calculate navigation left
                If intRow = 1 Then
                    ' First item
                    intNavLeft = -1
                Else
                    ' Nth item
                    intNavLeft = intRow + intOrdinaryItems - 1
                End If

                ' Calculate navigation right
                If intRow = intCollectionItems Then
                    ' Last item
                    intNavRight = -1
                Else
                    ' Nth item
                    intNavRight = intRow + intOrdinaryItems + 1
                End If

                ' Return the back navigation
                intNavUp = 1
                intNavDown = -1

                ' Get the coverart and title and escape carachters for JavaScript
                intItemId = dbrTemp.GetValue(0)
                ' The genre name goes through EscapeJavaScript. In the entry it also sits between
                ' \' marks, because the openGenre call is itself inside an outer single-quoted
                ' string.
                If Not dbrTemp.IsDBNull(1) Then strItemTitle = dbrTemp.GetValue(1) Else strItemTitle = ""

                ' Add navigation to item
                'Left Right Up Down FocusClass() BlurClass() DormantClass() FocusMaskClass() BlurMaskClass() FocusAction() ItemTitle() ItemAlign() mouseOverAction Onlcick(itemid,title)
                strNavArray = "new Array(" & intNavLeft & "," & intNavRight & "," & intNavUp & "," & intNavDown & ",'btnright_focus','btnright_nofocus','btnright_dormant','btnButtonTable_dormant','btnButtonTable_nofocus','','openGenre(" & intItemId & ",\'" & EscapeJavaScript(strItemTitle) & "\')','" & EscapeJavaScript(strItemTitle) & "','',0,0,'')"

                ' Add item to the list
                strItems = strItems & strNavArray & "|"

                ' Add item to item table in html
                strFocusTableHtml = strFocusTableHtml & "<tr><td class=""btnText_nofocus"" onmouseover=""useMouse(this)"" onmousedown=""btnHiLite(this.children(0),'btnright_pressed')"" onmouseup=""btnHiLite(this.children(0),'btnright_focus')"" onclick=""DoNavigation()"">" & Net.WebUtility.HtmlEncode(strItemTitle) & "<span class=""btnright_dormant"" id=""item" & intRow + intOrdinaryItems & """></span></td></tr>"

            Next

            ' Close item table
            strFocusTableHtml = strFocusTableHtml & "</table>"

        Else


            'RESET
            strFocusTableHtml = ""
            ' Grid markup uses the btnMedia classes with no cell spacing. Each cell holds a cover
            ' table and a text div that carries the encoded title.
            strFocusTableHtml = strFocusTableHtml & "<table id=""listTable"" border=""0"" cellpadding=""0"" cellspacing=""0"" Class=""btnMediaTable_dormant"">"

            Dim intRow, intColumn, intColumnCount As Integer

            Dim intNavLeft, intNavRight, intNavUp, intNavDown, intItemId As Integer
            Dim strItemTitle, strItemCover, strHTMLMediaText, strItemTagLine, strItemCertificationName, strItemCoverArt As String
            Dim intItemWidth, intItemHeight, intItemOfflineNumber, intItemRating, intItemYear As Integer
            Dim intThumbnailWidth, intThumbnailHeight As Integer
            Dim bolItemOnline As Boolean
            Dim intItemShowOnline As Integer

            ' Start with zero coloumns
            intColumnCount = 0

            ' Create the rows
            For intRow = 1 To intRowcount

                ' Start the table row tag
                strFocusTableHtml = strFocusTableHtml & "<tr>"

                ' Create coloumns
                For intColumn = 1 To intColumns

                    ' Return the oridnary navigation
                    intColumnCount = intColumnCount + 1

                    ' intColumnCount numbers items 1, 2, 3 across the rows. Cells past the last
                    ' item in the final row are skipped entirely, so that row ends with fewer
                    ' cells.
                    If intColumnCount <= intCollectionItems Then

                        ' Read the actual database value
                        dbrTemp.Read()

                        ' Initialize local navigational variables
                        intNavLeft = 0
                        intNavRight = 0
                        intNavUp = 0
                        ' Example with intColumns 4, intOrdinaryItems 2 and 10 items in 3 rows:
                        ' item 6 (row 2, column 2, element item8) gets left 6+2-4=4, right
                        ' 6+2+4=12, up 6+2-1=7 and down 6+2+1=9. Left and right step a whole table
                        ' row; up and down step one item. Item 7 has no item 11 below it, so its
                        ' right falls back to the last item, 10+2=12.
                        intNavDown = 0

                        ' Calculate navigation left
                        If intRow = 1 Then
                            ' First row
                            intNavLeft = -1
                        Else
                            ' Nth row
                            intNavLeft = intColumnCount + intOrdinaryItems - intColumns
                        End If

                        ' Calculate navigation right
                        If intRow = intRowcount Then
                            ' Last row
                            intNavRight = -1
                        ElseIf intColumnCount + intColumns > intCollectionItems Then
                            ' Nth row and Next(Nth) does not exists
                            intNavRight = intCollectionItems + intOrdinaryItems
                        Else
                            ' Nth row and Next(Nth) does exists
                            intNavRight = intColumnCount + intOrdinaryItems + intColumns
                        End If

                        ' Calculate navigation up
                        If intColumnCount = 1 Or intColumn = 1 Then
                            ' First column
                            intNavUp = 1
                        Else
                            ' Nth column
                            intNavUp = intColumnCount + intOrdinaryItems - 1
                        End If

                        ' Calculate navigation down
                        If intColumnCount = intCollectionItems Or intColumn = intColumns Then
                            ' Last column
                            intNavDown = -1
                        Else
                            ' Nth column
                            intNavDown = intColumnCount + intOrdinaryItems + 1
                        End If

                        ' Get the item id integer
                        intItemId = dbrTemp.GetValue(0)

                        ' Get the coverart and title and escape carachters for JavaScript
                        If Not dbrTemp.IsDBNull(1) Then strItemTitle = dbrTemp.GetValue(1) Else strItemTitle = ""

                        ' Set the display of the online/offline info
                        If strViewMode = "Online" Then
                            ' Just display name online
                            If strItemTitle = "True" Then strItemTitle = "Online" Else If strItemTitle = "False" Then strItemTitle = "Offline"
                        End If

                        ' These labels apply only when strViewMode is "Watched". The single-line
                        ' Else If leaves any other text unchanged.
                        If strViewMode = "Watched" Then
                            ' Just display name Watched
                            If strItemTitle = "True" Then strItemTitle = "Watched" Else If strItemTitle = "False" Then strItemTitle = "Not watched"
                        End If

                        ' Column 2 holds the bare cover name for titles, which is expanded to a
                        ' Covers path below. For actors and directors it holds the stored image
                        ' path.
                        If Not dbrTemp.IsDBNull(2) Then strItemCover = dbrTemp.GetString(2) Else strItemCover = ""

                        ' Width and height are read without a NULL check, so the database must
                        ' hold numbers in these columns.
                        intItemWidth = dbrTemp.GetInt32(3)
                        intItemHeight = dbrTemp.GetInt32(4)

                        bolItemOnline = False
                        If strViewMode = "Titles" Then

                            ' Only titles read column 5 as Boolean. The other views put a literal
                            ' 0 there and keep bolItemOnline False.
                            bolItemOnline = dbrTemp.GetBoolean(5)
                        End If

                        intItemOfflineNumber = 0
                        ' The offline number is read for every view, and non-title views return
                        ' the literal 0.
                        intItemOfflineNumber = dbrTemp.GetInt32(6)

                        strHTMLMediaText = ""

                        If strViewMode = "Titles" Then

                            If bolItemOnline = True Then
                                ' Online titles show text 10222. Offline titles show text 10221,
                                ' then a space, then the offline number.
                                strHTMLMediaText = LocalizationString(10222)
                            Else
                                strHTMLMediaText = LocalizationString(10221) & " " & intItemOfflineNumber
                            End If

                        End If

                        intItemShowOnline = 0

                        If bolItemOnline = True Then
                            ' Converts the flag to 1 or 0 for the JavaScript array.
                            intItemShowOnline = 1
                        End If

                        ' Set the display of the cover/look
                        If strViewMode = "Titles" Then
                            If bolItemOnline = True Then


                                ' DisplayOnlineIcon only switches the online icon off when the
                                ' setting is present and CBool gives False; an absent setting
                                ' keeps the onl cover. Each check calls GetConfiguration twice,
                                ' and every call reloads the config file.
                                Dim showOnlineIcon As Boolean
                                showOnlineIcon = True

                                ' Check standard setting
                                If Not GetConfiguration("DisplayOnlineIcon") Is Nothing AndAlso Not CBool(GetConfiguration("DisplayOnlineIcon")) Then
                                    showOnlineIcon = False
                                End If

                                If showOnlineIcon = True Then
                                    ' Online cover for media
                                    strItemCover = GetInstallPath() & "Covers/onl" & strItemCover & ".jpg"

                                Else


                                    ' Online cover for media
                                    strItemCover = GetInstallPath() & "Covers/tmb" & strItemCover & ".jpg"

                                End If
                            Else
                                ' Offline cover for media
                                strItemCover = GetInstallPath() & "Covers/tmb" & strItemCover & ".jpg"
                            End If
                        End If

                        ' Get the rating
                        intItemRating = dbrTemp.GetInt32(7)

                        ' Get tagline
                        strItemTagLine = ""
                        If Not dbrTemp.IsDBNull(8) Then strItemTagLine = dbrTemp.GetString(8) Else strItemTagLine = ""

                        ' Get production year
                        intItemYear = dbrTemp.GetInt32(9)

                        ' Get certification name
                        strItemCertificationName = ""
                        If Not dbrTemp.IsDBNull(10) Then
                            ' The certification name is escaped here because it is written into
                            ' the array without any later escape.
                            strItemCertificationName = EscapeJavaScript(dbrTemp.GetString(10))
                        Else
                            strItemCertificationName = ""
                        End If

                        ' Get cover width and height
                        intThumbnailWidth = 1
                        ' 1 by 1 is only a starting value, and both branches below overwrite it.
                        intThumbnailHeight = 1

                        ' For titles strItemCover is now a full Covers path. For other views it is
                        ' the stored path or "".
                        If System.IO.File.Exists(strItemCover) Then
                            ' Scales the cover into a 100 by 140 box and keeps its proportions. A
                            ' 400 by 300 cover compares 4 with 2.14, giving width 100 and height
                            ' 300 * 0.25 = 75. A 200 by 300 cover compares 2 with 2.14, giving
                            ' height 140 and width 200 * 140 / 300 = 93.3, stored as 93.
                            If (intItemWidth / 100) > (intItemHeight / 140) Then
                                intThumbnailWidth = 100
                                intThumbnailHeight = intItemHeight * (100 / intItemWidth)
                            Else
                                intThumbnailWidth = intItemWidth * (140 / intItemHeight)
                                intThumbnailHeight = 140
                            End If
                        Else
                            ' A missing file falls back to a bundled icon shown at the full 100 by
                            ' 140. Directors reuse the actor icon, and every other view uses
                            ' Images/clear.gif.
                            If strViewMode = "Titles" Then

                                If bolItemOnline = True Then


                                    Dim showOnlineIcon As Boolean
                                    showOnlineIcon = True

                                    ' Check standard setting
                                    If Not GetConfiguration("DisplayOnlineIcon") Is Nothing AndAlso Not CBool(GetConfiguration("DisplayOnlineIcon")) Then
                                        showOnlineIcon = False
                                    End If

                                    If showOnlineIcon = True Then
                                        ' Online cover for media
                                        strItemCover = "Images_Std/Movie.Icon.Default.Online.png"

                                    Else


                                        ' Online cover for media
                                        strItemCover = "Images_Std/Movie.Icon.Default.png"

                                    End If
                                Else
                                    ' Offline cover for media
                                    strItemCover = "Images_Std/Movie.Icon.Default.png"
                                End If
                            ElseIf strViewMode = "Actors" Then
                                ' Offline cover for media
                                strItemCover = "Images_Std/Actor.Icon.Default.png"
                            ElseIf strViewMode = "Directors" Then
                                ' Offline cover for media
                                strItemCover = "Images_Std/Actor.Icon.Default.png"
                            Else
                                strItemCover = "Images/clear.gif"
                            End If
                            intThumbnailWidth = 100
                            ' In the cover table below, src starts as Images/clear.gif, and the
                            ' real path is carried in the hiddenSrc attribute of this item's
                            ' thumbImage element.
                            intThumbnailHeight = 140
                        End If

                        ' Initialize item media table string
                        strItemCoverArt = "<table width=""110"" height=""155"" border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td valign=""middle"" align=""center""><img id=""thumbImage" & intColumnCount & """ src=""Images/clear.gif"" hiddenSrc=""" & strItemCover & """ width=""" & intThumbnailWidth & """ height=""" & intThumbnailHeight & """></td></tr></table>"

                        ' Add navigation to item
                        'Left Right Up Down FocusClass() BlurClass() DormantClass() FocusMaskClass() BlurMaskClass() FocusAction() ItemText() ItemTagline() ItemRating() FocusMask() BlurMask() ItemState() ItemTitle() ItemOrdinary() ItemOnline() ItemCertificationId()
                        strItems = strItems & "new Array(" & intNavLeft & "," & intNavRight & "," & intNavUp & "," & intNavDown & ",'btnMedia_focus','btnMedia_nofocus','btnMedia_dormant','btnMediaTable_dormant','btnMediaTable_nofocus','','openElement(\'" & strViewMode & "\'," & intItemId & ")','" & EscapeJavaScript(strItemTitle) & "','" & EscapeJavaScript(strItemTagLine) & "'," & intItemRating & "," & intItemYear & ",'" & strItemCertificationName & "','" & strHTMLMediaText & "'," & intItemShowOnline & "," & intItemId & "," & intItemOfflineNumber & ")" & "|"

                        ' Add item to item table in html

                        Dim intColumnWidth As Integer = 228
                        If intColumns = 4 Then '110x194 pixels
                            intColumnWidth = 258
                        Else
                            intColumnWidth = 228
                        End If

                        ' Add item to item table in html
                        strFocusTableHtml = strFocusTableHtml & "<td width=""" & intColumnWidth & """ height=""194"" class=""btnMediaTD"" onmouseover=""useMouse(this)"" onmousedown=""btnHiLite(this.children(0),'btnMedia_pressed')"" onmouseup=""btnHiLite(this.children(0),'btnMedia_focus')"" onclick=""DoNavigation()""><span id=""item" & intColumnCount + intOrdinaryItems & """ class=""btnMedia_dormant"">" & strItemCoverArt & "</span><div class=""btnMediaText"" id=""mediaText" & intColumnCount & """ textValue=""" & Net.WebUtility.HtmlEncode(strItemTitle) & """></div></td>"

                    End If

                Next

                ' Closes every table row, including a final row whose trailing cells were skipped.
                strFocusTableHtml = strFocusTableHtml & "</tr>"

            Next

            ' Close table
            strFocusTableHtml = strFocusTableHtml & "</table>"

        End If
        ' Close Database pointer
        dbrTemp.Close()

        ' Close connection
        sqlConnection.Close()

        ' Return format
        'Left Right Up Down FocusClass() BlurClass() DormantClass() FocusMaskClass() BlurMaskClass() FocusAction() ItemText() ItemTagline() ItemRating() FocusMask() BlurMask() ItemState() ItemTitle() ItemOrdinary() ItemOnline() ItemCertificationId()

        If strItems <> "" Then
            Return Mid(strItems, 1, Len(strItems) - 1)
        Else
            Return ""
        End If

    End Function

    Public Sub LoadActor(ByVal intActor As Integer)

        ' Fills the actor fields for one id from tblActors. intActor is an Integer, so only a
        ' number reaches the SQL text. The single Read is not checked, so the id must exist.
        Dim sqlCommand As OleDb.OleDbCommand
        Dim sqlConnection As OleDbConnection
        Dim dbrTemp As OleDbDataReader

        ' Open connection
        sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        sqlConnection.Open()
        sqlCommand = sqlConnection.CreateCommand

        ' Open database
        sqlCommand.CommandText = "SELECT nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography FROM tblActors WHERE intId = " & intActor & ";"

        ' Open databse pointer
        dbrTemp = sqlCommand.ExecuteReader()

        ' Read the first row
        dbrTemp.Read()

        If Not dbrTemp.IsDBNull(0) Then strActorName = dbrTemp.GetString(0) Else strActorName = ""
        If Not dbrTemp.IsDBNull(1) Then strActorPhoto = dbrTemp.GetString(1) Else strActorPhoto = ""

        ' nvcImage is used as a complete file path, unlike title covers, which are names resolved
        ' under Covers\. The stored dimensions are used only when that file exists.
        If System.IO.File.Exists(strActorPhoto) Then

            intActorPhotoWidth = dbrTemp.GetInt32(2)
            intActorPhotoHeight = dbrTemp.GetInt32(3)

        Else

            ' The default icon is reported at 100 by 140, the same box GetFocusTable uses for
            ' thumbnails.
            strActorPhoto = "Images_Std/Actor.Icon.Default.png"
            intActorPhotoWidth = 100
            intActorPhotoHeight = 140

        End If

        ' Windows line breaks become <br> so the biography can be placed in HTML. Other characters
        ' stay as stored.
        If Not dbrTemp.IsDBNull(4) Then strActorBiography = Replace(dbrTemp.GetString(4), vbCrLf, "<br>") Else strActorBiography = ""

        ' Close Database pointer
        dbrTemp.Close()

        ' Close connection
        sqlConnection.Close()

    End Sub

    Public Sub LoadDirector(ByVal intDirector As Integer)

        ' Follows the same steps as LoadActor against tblDirectors, and a missing photo also falls
        ' back to the actor icon.
        Dim sqlCommand As OleDb.OleDbCommand
        Dim sqlConnection As OleDbConnection
        Dim dbrTemp As OleDbDataReader

        ' Open connection
        sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        sqlConnection.Open()
        sqlCommand = sqlConnection.CreateCommand

        ' Open database
        sqlCommand.CommandText = "SELECT nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography FROM tblDirectors WHERE intId = " & intDirector & ";"

        ' Open databse pointer
        dbrTemp = sqlCommand.ExecuteReader()

        ' Read the first row
        dbrTemp.Read()

        If Not dbrTemp.IsDBNull(0) Then strDirectorName = dbrTemp.GetString(0) Else strDirectorName = ""
        If Not dbrTemp.IsDBNull(1) Then strDirectorPhoto = dbrTemp.GetString(1) Else strDirectorPhoto = ""

        If System.IO.File.Exists(strDirectorPhoto) Then

            intDirectorPhotoWidth = dbrTemp.GetInt32(2)
            intDirectorPhotoHeight = dbrTemp.GetInt32(3)

        Else

            strDirectorPhoto = "Images_Std/Actor.Icon.Default.png"
            intDirectorPhotoWidth = 100
            intDirectorPhotoHeight = 140

        End If

        If Not dbrTemp.IsDBNull(4) Then strDirectorBiography = Replace(dbrTemp.GetString(4), vbCrLf, "<br>") Else strDirectorBiography = ""

        ' Close Database pointer
        dbrTemp.Close()

        ' Close connection
        sqlConnection.Close()

    End Sub

    Public Sub LoadTitle(ByVal intTitle As Integer)

        ' Loads one title into the fields read by the Item* getters, so call it before those
        ' getters. Inner joins with tblGenres and tblCertifications drop a title whose genre or
        ' certification id has no row. The single Read is not checked, so such an id must not be
        ' passed.
        Dim sqlCommand As OleDb.OleDbCommand
        Dim sqlConnection As OleDbConnection
        Dim dbrTemp As OleDbDataReader

        ' Open connection
        sqlConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetInstallPath() & "mymovies.mdb;")
        sqlConnection.Open()
        sqlCommand = sqlConnection.CreateCommand

        ' Open database
        sqlCommand.CommandText = "SELECT tblTitles.nvcLocalTitle, tblTitles.nvcOriginalTitle, tblTitles.ntxDescription, tblTitles.nvcDirector, tblTitles.intProductionYear, tblTitles.datDVDRelease, tblTitles.intRating, tblTitles.intRuntime, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblGenres.nvcName, tblTitles.intOfflineNumber, tblTitles.nvcFolder, tblTitles.nvcTagLine, tblTitles.bitWatched, tblTitles.nvcTrailerUrl, tblCertifications.nvcName, tblTitles.nvcCertificationCause, tblGenres.intId FROM tblTitles, tblGenres, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblGenres.intId = tblTitles.intGenre AND tblTitles.intId = " & intTitle & ";"

        ' Open databse pointer
        dbrTemp = sqlCommand.ExecuteReader()

        ' Read the first row
        dbrTemp.Read()

        If Not dbrTemp.IsDBNull(0) Then strItemTitle = dbrTemp.GetString(0) Else strItemTitle = ""
        If Not dbrTemp.IsDBNull(1) Then strItemOriginalTitle = dbrTemp.GetString(1) Else strItemOriginalTitle = ""
        If Not dbrTemp.IsDBNull(2) Then strItemDescription = dbrTemp.GetString(2) Else strItemDescription = ""
        If Not dbrTemp.IsDBNull(3) Then strItemDirector = dbrTemp.GetString(3) Else strItemDirector = ""

        ' Year, rating, runtime, cover size, online and watched flags, offline number and genre id
        ' are read without NULL checks, so they need values in the database.
        intItemYear = dbrTemp.GetInt32(4)

        ' Assigning the Date to the String field turns it into text through VB's Date-to-String
        ' conversion.
        If Not dbrTemp.IsDBNull(5) Then strItemDVDRelease = dbrTemp.GetDateTime(5) Else strItemDVDRelease = ""

        intItemRating = dbrTemp.GetInt32(6)
        intItemRuntime = dbrTemp.GetInt32(7)

        If Not dbrTemp.IsDBNull(8) Then strItemCover = dbrTemp.GetString(8) Else strItemCover = ""

        ' The cover column holds a bare name: a cover named 123 is looked for at Covers\123.jpg
        ' under the install path. If found, the field becomes that full path with the stored size;
        ' otherwise it becomes the default icon at 100 by 140.
        If System.IO.File.Exists(GetInstallPath() & "Covers\" & strItemCover & ".jpg") Then

            strItemCover = GetInstallPath() & "Covers\" & strItemCover & ".jpg"
            intItemCoverWidth = dbrTemp.GetInt32(9)
            intItemCoverHeight = dbrTemp.GetInt32(10)

        Else

            strItemCover = "Images_Std/Movie.Icon.Default.png"
            intItemCoverWidth = 100
            intItemCoverHeight = 140

        End If

        bolItemOnline = dbrTemp.GetBoolean(11)

        If Not dbrTemp.IsDBNull(12) Then strItemGenre = dbrTemp.GetString(12) Else strItemGenre = ""

        intItemDiscNumber = dbrTemp.GetInt32(13)

        If Not dbrTemp.IsDBNull(14) Then strItemFolder = dbrTemp.GetString(14) Else strItemFolder = ""
        If Not dbrTemp.IsDBNull(15) Then strItemTagLine = dbrTemp.GetString(15) Else strItemTagLine = ""

        bolItemWatched = dbrTemp.GetBoolean(16)

        If Not dbrTemp.IsDBNull(17) Then strItemTrailer = dbrTemp.GetString(17) Else strItemTrailer = ""

        ' Column 18 is the certification name. A NULL there gives "", not the initial "Unrated".
        If Not dbrTemp.IsDBNull(18) Then strItemMPAARating = dbrTemp.GetString(18) Else strItemMPAARating = ""

        If Not dbrTemp.IsDBNull(19) Then strItemMPAARatingCause = dbrTemp.GetString(19) Else strItemMPAARatingCause = ""
        ' The genre id comes last, in column 20, after the two certification columns.
        intItemGenreId = dbrTemp.GetInt32(20)
        ' Close Database pointer
        dbrTemp.Close()

        ' Close connection
        sqlConnection.Close()

    End Sub

    ''' <summary>
    ''' Checks the two strings GetFocusTable writes into ORDER BY, where no ? placeholders are used.
    ''' strOrderBy must be comma-separated names, each optionally table-qualified or bracketed and
    ''' followed by ASC or DESC, so "tblTitles.nvcLocalTitle DESC, intId" passes and anything with a
    ''' semicolon, quote or parenthesis fails. strOrderDirection may be Nothing, blank, ASC or DESC
    ''' in any case, and invalid input throws ArgumentException.
    ''' </summary>
    Private Sub ValidateOrderBy(ByVal strOrderBy As String, ByVal strOrderDirection As String)

        ' Sort columns: comma separated (table.)column names, each with an optional direction
        If strOrderBy Is Nothing OrElse Not Regex.IsMatch(strOrderBy, "^\s*[\w\[\]]+(\.[\w\[\]]+)?(\s+(ASC|DESC))?\s*(,\s*[\w\[\]]+(\.[\w\[\]]+)?(\s+(ASC|DESC))?\s*)*$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Invalid sort column.", "strOrderBy")
        End If

        If Not strOrderDirection Is Nothing AndAlso Not Regex.IsMatch(strOrderDirection, "^\s*(ASC|DESC)?\s*$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Invalid sort direction.", "strOrderDirection")
        End If

    End Sub

    ''' <summary>
    ''' Prepares text for a single-quoted JavaScript string. Backslashes are doubled first, so the
    ''' backslashes added by later steps are not doubled again. CRLF is replaced before lone CR and
    ''' LF so a Windows line break becomes one \n, and parentheses are escaped too. For example,
    ''' it's (new) becomes it\'s \(new\).
    ''' </summary>
    Public Function EscapeJavaScript(ByVal strInput As String) As String

        strInput = Replace(strInput, "\", "\\")
        strInput = Replace(strInput, "'", "\'")
        strInput = Replace(strInput, vbCrLf, "\n")
        strInput = Replace(strInput, vbCr, "\n")
        strInput = Replace(strInput, vbLf, "\n")
        strInput = Replace(strInput, ")", "\)")
        strInput = Replace(strInput, "(", "\(")
        Return strInput

    End Function


    ''' <summary>
    ''' The Item getters return what the last LoadTitle call stored, or the initial field values if
    ''' no title has been loaded yet.
    ''' </summary>
    Public Function ItemTitle() As String

        Return strItemTitle

    End Function

    Public Function ItemOriginalTitle() As String

        Return strItemOriginalTitle

    End Function

    Public Function ItemDescription() As String

        Return strItemDescription

    End Function

    Public Function ItemDirector() As String

        Return strItemDirector

    End Function

    Public Function ItemYear() As Integer

        Return intItemYear

    End Function

    Public Function ItemDVDRelease() As String

        Return strItemDVDRelease

    End Function

    Public Function ItemRating() As Integer

        Return intItemRating

    End Function

    Public Function ItemRuntime() As Integer

        Return intItemRuntime

    End Function

    Public Function ItemCover() As String

        Return strItemCover

    End Function

    Public Function ItemCoverWidth() As Integer

        Return intItemCoverWidth

    End Function

    Public Function ItemCoverHeight() As Integer

        Return intItemCoverHeight

    End Function

    Public Function ItemGenre() As String

        Return strItemGenre

    End Function

    Public Function ItemGenreId() As Integer

        Return intItemGenreId

    End Function

    Public Function ItemOnline() As Boolean

        Return bolItemOnline

    End Function

    Public Function ItemWatched() As Boolean

        Return bolItemWatched

    End Function

    Public Function ItemDiscNumber() As Integer

        Return intItemDiscNumber

    End Function

    Public Function ItemFolder() As String

        Return strItemFolder

    End Function

    Public Function ItemTrailer() As String

        Return strItemTrailer

    End Function

    Public Function ItemMPAARating() As String

        Return strItemMPAARating

    End Function

    Public Function ItemMPAARatingCause() As String

        Return strItemMPAARatingCause

    End Function

    ''' <summary>
    ''' The Actor getters return what the last LoadActor call stored.
    ''' </summary>
    Public Function ActorName() As String

        Return strActorName

    End Function

    Public Function ActorPhoto() As String

        Return strActorPhoto

    End Function

    Public Function ActorPhotoWidth() As Integer

        Return intActorPhotoWidth

    End Function

    Public Function ActorPhotoHeight() As Integer

        Return intActorPhotoHeight

    End Function

    Public Function ActorBiography() As String

        Return strActorBiography

    End Function

    ''' <summary>
    ''' The Director getters return what the last LoadDirector call stored.
    ''' </summary>
    Public Function DirectorName() As String

        Return strDirectorName

    End Function

    Public Function DirectorPhoto() As String

        Return strDirectorPhoto

    End Function

    Public Function DirectorPhotoWidth() As Integer

        Return intDirectorPhotoWidth

    End Function

    Public Function DirectorPhotoHeight() As Integer

        Return intDirectorPhotoHeight

    End Function

    Public Function DirectorBiography() As String

        Return strDirectorBiography

    End Function

    ''' <summary>
    ''' Both HTML getters return the same field. The result is whatever GetFocusTable or
    ''' GetFocusSearchTable built last, whichever getter is called.
    ''' </summary>
    Public Function GetFocusTableHTML() As String

        Return strFocusTableHtml

    End Function

    Public Function GetFocusSearchTableHTML() As String

        Return strFocusTableHtml

    End Function

End Class
End Namespace

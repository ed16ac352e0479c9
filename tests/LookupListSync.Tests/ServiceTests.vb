Imports System.IO
Imports System.IO.Compression
Imports Xunit

''' <summary>
''' SyncLookuplist as its timer runs it: each test calls the Elapsed handler once against the
''' MELBETIX stand-in and the PostgreSQL DSN.
''' </summary>
Public Class ServiceTests
    Implements IDisposable

    Private m_strServerFolder As String
    Private m_objServer As MELBETIXServer.MELBETIXServer
    ''' <summary>
    ''' Field initializers run before the constructor body, so each test instance gets its own log
    ''' folder; IniText writes it as TempPath, which is where LogText reads MELBETIXSync.log.
    ''' </summary>
    Private m_strLogFolder As String = NewFolder()
    Private m_objService As New TaldeTra.SyncLookuplist

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this runs once per test. Prepare comes first
    ''' because it deletes the previous test's INI. The server must start before the INI is written,
    ''' since the INI's urls are built from its BaseUrl.
    ''' </summary>
    Public Sub New()
        Prepare()
        ' With the service's own timer stopped, the only run of the handler is the one RunInterval
        ' starts.
        Timer.Enabled = False
        m_objServer = StartServer(m_strServerFolder)
        File.WriteAllText(IniPath, IniText(m_objServer.BaseUrl, m_strLogFolder))
    End Sub

    ''' <summary>
    ''' The timer is stopped before the service is disposed and the server stopped, so no Elapsed
    ''' call can start against a server that is shutting down.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Timer.Enabled = False
        CType(m_objService, IDisposable).Dispose()
        m_objServer.Stop()
    End Sub

    ''' <summary>
    ''' GetPrivate looks the name up with GetProperty, so tmrSyncLookuplist must be reachable as a
    ''' non-public instance property of the service.
    ''' </summary>
    Private Function Timer() As Timers.Timer
        Return CType(GetPrivate(m_objService, "tmrSyncLookuplist"), Timers.Timer)
    End Function

    ''' <summary>
    ''' The edit is a plain text Replace, so strFind must match the INI exactly, including the
    ''' vbCrLf between keys; a mismatch leaves the INI unchanged. The handler then gets Nothing for
    ''' both sender and event arguments.
    ''' </summary>
    Private Sub RunInterval(Optional ByVal strFind As String = Nothing, Optional ByVal strReplace As String = Nothing)
        If strFind IsNot Nothing Then File.WriteAllText(IniPath, File.ReadAllText(IniPath).Replace(strFind, strReplace))
        CallPrivate(m_objService, "tmrSyncLookuplist_Elapsed", Nothing, Nothing)
    End Sub

    Private Function LogText() As String
        Return File.ReadAllText(Path.Combine(m_strLogFolder, "MELBETIXSync.log"))
    End Function

    <Fact>
    Public Sub OneIntervalPostsEachListRefreshesTheUrlsLogsAndMails()
        RunInterval()

        ' Columns are joined with Delimiter "|" and rows with vbCrLf. QUERY2 sorts by id
        ' descending, so row 3 comes first, and its NULL name becomes an empty field: "|3".
        Assert.Equal("1|A" & vbCrLf & "2|B & C", File.ReadAllText(Path.Combine(m_strServerFolder, "D7-11.txt")))
        Assert.Equal("|3" & vbCrLf & "B & C|2", File.ReadAllText(Path.Combine(m_strServerFolder, "D7-12.txt")))
        Dim objIni As New TaldeTra.IniFile(IniPath)
        ' IniText writes each url with "?ini"; after a run each stored url is the server's BaseUrl
        ' plus the bare path.
        Assert.Equal(m_objServer.BaseUrl & "sync", objIni.GetString("Sync", "url", ""))
        Assert.Equal(m_objServer.BaseUrl & "lookuplist", objIni.MELBETIXListUrl)
        Assert.Equal(m_objServer.BaseUrl & "email", objIni.EmailUrl)
        Assert.Contains("-- List 11 successfully uploaded", LogText)
        Assert.Contains("-- List 12 successfully uploaded", LogText)
        Assert.Contains("-- Interval complete - Sleeping for 5 minutes", LogText)
        Dim strMail As String = File.ReadAllText(Path.Combine(m_strServerFolder, "mail.txt"))
        Assert.Contains("<to><recipient>ops@example.com</recipient></to>", strMail)
        Assert.Contains("<body format=""1"">Processing list 12</body>", strMail)
        Assert.True(Timer.Enabled)
        ' Interval=5 in the INI becomes 5 * 60000 = 300000 milliseconds.
        Assert.Equal(5 * 60000.0, Timer.Interval)
    End Sub

    <Fact>
    Public Sub ZippedIntervalSendsAnArchiveOfTheRows()
        Dim strZipFolder As String = NewFolder()
        ' IniText writes Zip and ZipDir as adjacent lines, so one replacement turns zipping on and
        ' sets the archive folder.
        RunInterval("Zip=False" & vbCrLf & "ZipDir=", "Zip=True" & vbCrLf & "ZipDir=" & strZipFolder)

        Assert.Equal("1|A" & vbCrLf & "2|B & C", File.ReadAllText(Path.Combine(m_strServerFolder, "D7-11.txt")))
        Assert.Equal("|3" & vbCrLf & "B & C|2", File.ReadAllText(Path.Combine(m_strServerFolder, "D7-12.txt")))
        Using objArchive As ZipArchive = ZipFile.OpenRead(Path.Combine(strZipFolder, "lookup_list.zip"))
            Using objReader As New StreamReader(objArchive.Entries(0).Open)
                ' Only the first entry is read; it holds list 12's rows.
                Assert.Equal("|3" & vbCrLf & "B & C|2", objReader.ReadToEnd)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ReplyOtherThanSuccessLogsError123()
        ' The server was started with MELBETIXUID, so a different user name makes its reply
        ' something other than success, and no list file is written.
        RunInterval("MELBETIXUid=" & MELBETIXUID, "MELBETIXUid=someone_else")

        Assert.Contains("(123) Process failed. MELBETIX Error Code:2", LogText)
        Assert.Contains("Wrong user name or password.", LogText)
        Assert.False(File.Exists(Path.Combine(m_strServerFolder, "D7-11.txt")))
    End Sub

    <Fact>
    Public Sub OutsideTheWindowNoListIsPosted()
        ' Starting two hours ahead keeps the current time outside the window. For example, at
        ' 22:30 the window is 0030–0130, which still excludes 22:30.
        Dim strStart As String = Now.AddHours(2).ToString("HHmm")
        Dim strEnd As String = Now.AddHours(3).ToString("HHmm")
        RunInterval("Start=0000" & vbCrLf & "End=2400", "Start=" & strStart & vbCrLf & "End=" & strEnd)

        Assert.Contains("-- Interval complete", LogText)
        Assert.DoesNotContain("Processing list", LogText)
        Assert.Empty(Directory.GetFiles(m_strServerFolder, "D7-*"))
    End Sub

    <Fact>
    Public Sub ListWithNoRowsLogsItsErrorAndClosesItsConnection()
        ' The count is taken before the run, so a connection left open by the failing list would
        ' show as a larger count afterwards.
        Dim intConnections As Integer = Connections()
        ' QUERY1 appears only in List1's DBQuery, so only that list now reads the empty table.
        RunInterval(QUERY1, "select id from empty_items")

        Assert.Contains("(399) Error in ProcessClientSync. System.Exception: SQL query returned zero rows.", LogText)
        Assert.Equal(intConnections, Connections())
    End Sub

    ''' <summary>
    ''' A blank customer address stops Initialize before the e-mail url is read; the notice still
    ''' reaches the stand-in. A start that is not a time leaves SleepDuration its 30 seconds.
    ''' </summary>
    <Theory>
    <InlineData("Lists=2", "Lists=0", "Lists cannot be 0.", 5 * 60000.0)>
    <InlineData("customer_address=ops@example.com", "customer_address=", "Customer e-mail cannot be blank.", 5 * 60000.0)>
    <InlineData("Start=0000", "Start=ab", "Start time is invalid.", 30000.0)>
    Public Sub InvalidIniLogsItsErrorAndSetsTheTimerAgain(ByVal strFind As String, ByVal strReplace As String, ByVal strError As String, ByVal dblInterval As Double)
        RunInterval(strFind, strReplace)

        Assert.Contains("-- (100) System.Exception: System.Exception: Error reading INI file." & vbCrLf & strError, LogText)
        ' Prepare pointed Mono's event log at EventFolder through MONO_EVENTLOG_TYPE, so
        ' EventEntry can search the files written there.
        Assert.Contains("Source: " & AppDomain.CurrentDomain.FriendlyName & vbLf, EventEntry(strError))
        Assert.Contains(strError, File.ReadAllText(Path.Combine(m_strServerFolder, "mail.txt")))
        Assert.True(Timer.Enabled)
        Assert.Equal(dblInterval, Timer.Interval)
    End Sub

    ''' <summary>
    ''' A window whose end hour is before its start hour runs over midnight. Now is inside
    ''' [now - 1h, now - 2h] and outside [now + 1h, now - 1h].
    ''' </summary>
    <Fact>
    Public Sub WindowOverMidnight()
        ' At 10:30, the first window is 0930–0830: its end is before its start, so it covers
        ' everything except 08:30–09:30, and 10:30 is inside. The second is 1130–0930, and 10:30
        ' falls in the gap between them.
        Dim objInside As TaldeTra.IniFile = WindowIni(Now.AddHours(-1), Now.AddHours(-2))
        Dim objOutside As TaldeTra.IniFile = WindowIni(Now.AddHours(1), Now.AddHours(-1))

        Assert.True(CBool(CallPrivate(m_objService, "IsInInterval", objInside)))
        ' Inside the window, the sleep is the INI Interval alone: 5 minutes.
        Assert.Equal(5 * 60000L, CLng(CallPrivate(m_objService, "SleepDuration", objInside)))
        Assert.False(CBool(CallPrivate(m_objService, "IsInInterval", objOutside)))
        ' Outside, the service sleeps until the start plus the interval and a minute.
        Dim lngSleep As Long = CLng(CallPrivate(m_objService, "SleepDuration", objOutside))
        Assert.InRange(lngSleep, 60 * 60000L, 61 * 60000L)
    End Sub

    ''' <summary>
    ''' Each call writes a separate copy in a new folder, so the shared INI at IniPath keeps
    ''' Start=0000 and End=2400. "HHmm" drops the seconds.
    ''' </summary>
    Private Function WindowIni(ByVal dtStart As DateTime, ByVal dtEnd As DateTime) As TaldeTra.IniFile
        Dim strPath As String = Path.Combine(NewFolder(), "TaldeTra.ini")
        File.WriteAllText(strPath, File.ReadAllText(IniPath).Replace("Start=0000" & vbCrLf & "End=2400", "Start=" & dtStart.ToString("HHmm") & vbCrLf & "End=" & dtEnd.ToString("HHmm")))
        Return New TaldeTra.IniFile(strPath)
    End Function

End Class

Public Class InstallTests

    ''' <summary>
    ''' Mono's installutil finds ProjectInstaller in TaldeTra.exe and runs its install steps.
    ''' </summary>
    <Fact>
    Public Sub InstallUtilRunsProjectInstaller()
        ' The process runs in the test output folder, where TaldeTra.exe lies. Standard output is
        ' redirected so the installer's messages can be checked.
        Dim objInfo As New ProcessStartInfo("mono", "/usr/lib/mono/4.5/installutil.exe TaldeTra.exe") With {
            .WorkingDirectory = Folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        Using objProcess As Process = Process.Start(objInfo)
            ' Reading the output to its end before WaitForExit keeps a full pipe from holding the
            ' process open.
            Dim strOutput As String = objProcess.StandardOutput.ReadToEnd
            objProcess.WaitForExit()

            Assert.Equal(0, objProcess.ExitCode)
            Assert.Contains("OnAfterInstall", strOutput)
            Assert.Contains("OnCommitted", strOutput)
        End Using
    End Sub

End Class

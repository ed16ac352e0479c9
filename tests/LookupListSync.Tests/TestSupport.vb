Imports System.Data.Odbc
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the PostgreSQL DSN that .ci/run makes, with its table filled here; the
''' MELBETIX stand-in; the TaldeTra.ini beside the test assembly, where the service, the editor's
''' Logger and (pointed there) the editor look for it; and the closing of message boxes.
''' </summary>
Public Module TestSupport

    Public Const DSN As String = "LookupTest"
    Public Const DBUID As String = "lookup"
    Public Const DBPWD As String = "lookup_pw"
    Public Const MELBETIXUID As String = "drawer_user"
    Public Const MELBETIXPWD As String = "melbetix_pw"
    Public Const CONNECTION As String = "DSN=" & DSN & ";UID=" & DBUID & ";PWD=" & DBPWD
    Public Const QUERY1 As String = "select id, name from lookup_items where id < 3 order by id"
    Public Const QUERY2 As String = "select name, id from lookup_items where id > 1 order by id desc"

    Public ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly IniPath As String = Path.Combine(Folder, "TaldeTra.ini")
    Public ReadOnly EventFolder As String = NewFolder()

    Private m_blnReady As Boolean

    ''' <summary>
    ''' Fills lookup_items once: (1, A), (2, B &amp; C) and (3, NULL), and secret_items with one
    ''' DPAPI-encrypted password. Removes the INI and log files
    ''' of an earlier test.
    ''' </summary>
    Public Sub Prepare()
        If Not m_blnReady Then
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & EventFolder)
            Using cnn As New OdbcConnection(CONNECTION)
                cnn.Open()
                Using cmd As New OdbcCommand("DROP TABLE IF EXISTS lookup_items; CREATE TABLE lookup_items (id integer, name text); CREATE TABLE IF NOT EXISTS empty_items (id integer)", cnn)
                    cmd.ExecuteNonQuery()
                End Using
                Using cmd As New OdbcCommand("DROP TABLE IF EXISTS secret_items; CREATE TABLE secret_items (secret text); INSERT INTO secret_items (secret) VALUES (?)", cnn)
                    cmd.Parameters.AddWithValue("secret", New EvraZo.Encryption().Encrypt_DPAPI(DBPWD))
                    cmd.ExecuteNonQuery()
                End Using
                For Each objRow As Object() In {New Object() {1, "A"}, New Object() {2, "B & C"}, New Object() {3, DBNull.Value}}
                    Using cmd As New OdbcCommand("INSERT INTO lookup_items (id, name) VALUES (?, ?)", cnn)
                        cmd.Parameters.AddWithValue("id", objRow(0))
                        cmd.Parameters.AddWithValue("name", objRow(1))
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
            m_blnReady = True
        End If
        For Each strFile As String In {IniPath, Path.Combine(Folder, "ManageINI.log")}
            File.Delete(strFile)
        Next
    End Sub

    ''' <summary>
    ''' The text of the event log entry that holds strText.
    ''' </summary>
    Public Function EventEntry(ByVal strText As String) As String
        Return Directory.GetFiles(EventFolder, "*", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText).FirstOrDefault(Function(strEntry) strEntry.Contains(strText))
    End Function

    ''' <summary>
    ''' The number of connections that the test database has open.
    ''' </summary>
    Public Function Connections() As Integer
        Using cnn As New OdbcConnection(CONNECTION)
            cnn.Open()
            Using cmd As New OdbcCommand("SELECT count(*) FROM pg_stat_activity WHERE datname = 'lookups'", cnn)
                Return CInt(cmd.ExecuteScalar)
            End Using
        End Using
    End Function

    Public Function NewFolder() As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath, "lls-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    ''' <summary>
    ''' Starts the MELBETIX stand-in on a free port, saving into a new folder.
    ''' </summary>
    Public Function StartServer(ByRef strFolder As String) As MELBETIXServer.MELBETIXServer
        Dim objPort As New TcpListener(IPAddress.Loopback, 0)
        objPort.Start()
        Dim intPort As Integer = CType(objPort.LocalEndpoint, IPEndPoint).Port
        objPort.Stop()
        strFolder = NewFolder()
        Dim objServer As New MELBETIXServer.MELBETIXServer(intPort, MELBETIXUID, MELBETIXPWD, strFolder)
        objServer.Start()
        Return objServer
    End Function

    ''' <summary>
    ''' TaldeTra.ini as the editor writes it, with two lists, DPAPI-encrypted passwords and the
    ''' stand-in's urls (with "?ini", which the urls it answers lack); DEBUGLevel=1 is added as a
    ''' user would add it.
    ''' </summary>
    Public Function IniText(ByVal strBaseUrl As String, ByVal strTempPath As String) As String
        Dim objEncrypt As New EvraZo.Encryption
        Dim strDBPWD As String = objEncrypt.Encrypt_DPAPI(DBPWD)
        Return String.Join(vbCrLf, {
            "[General]", "Lists=2", "url=" & strBaseUrl & "lookuplist?ini", "Delimiter=|", "TempPath=" & strTempPath,
            "Start=0000", "End=2400", "Interval=5", "MELBETIXUid=" & MELBETIXUID,
            "MELBETIXPwd=" & objEncrypt.Encrypt_DPAPI(MELBETIXPWD), "Zip=False", "ZipDir=", "DEBUGLevel=1",
            "[Sync]", "url=" & strBaseUrl & "sync?ini",
            "[E-mail]", "customer_address=ops@example.com", "url=" & strBaseUrl & "email?ini", "Level=0",
            "[List1]", "DSN=" & DSN, "DBUID=" & DBUID, "DBPWD=" & strDBPWD, "MELBETIXDrawerID=D7",
            "MELBETIXListId=11", "DBQuery=" & QUERY1,
            "[List2]", "DSN=" & DSN, "DBUID=" & DBUID, "DBPWD=" & strDBPWD, "MELBETIXDrawerID=D7",
            "MELBETIXListId=12", "DBQuery=" & QUERY2, ""})
    End Function

    Public Function CallPrivate(ByVal objTarget As Object, ByVal strName As String, ParamArray arrArgs As Object()) As Object
        Try
            Return objTarget.GetType.GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objTarget, arrArgs)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Function GetPrivate(ByVal objTarget As Object, ByVal strName As String) As Object
        Return objTarget.GetType.GetProperty(strName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objTarget)
    End Function

    ''' <summary>
    ''' Runs a form test on its own STA thread and returns the texts of the message boxes that it
    ''' met. Each is answered with the next of arrAnswers (OK when they run out); any other modal
    ''' dialog is handed once to objOnDialog.
    ''' </summary>
    Public Function RunForm(ByVal objTest As Action, Optional ByVal arrAnswers As DialogResult() = Nothing,
                            Optional ByVal objOnDialog As Action(Of Form) = Nothing) As List(Of String)
        Dim colShown As New List(Of String)
        Dim objError As Exception = Nothing
        Dim objThread As New Thread(
            Sub()
                Dim objAnswers As New Queue(Of DialogResult)(If(arrAnswers, {}))
                Dim colHandled As New HashSet(Of Form)
                Dim objTimer As New Windows.Forms.Timer With {.Interval = 50}
                AddHandler objTimer.Tick,
                    Sub()
                        For Each objForm As Form In Application.OpenForms.Cast(Of Form).ToList
                            If Not objForm.Visible OrElse Not objForm.Modal OrElse Not colHandled.Add(objForm) Then Continue For
                            If objForm.GetType.Name = "MessageBoxForm" Then
                                colShown.Add(CStr(objForm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objForm)))
                                objForm.DialogResult = If(objAnswers.Count > 0, objAnswers.Dequeue, DialogResult.OK)
                            ElseIf objOnDialog IsNot Nothing Then
                                objOnDialog(objForm)
                            End If
                        Next
                    End Sub
                objTimer.Start()
                Try
                    objTest()
                Catch ex As Exception
                    objError = ex
                Finally
                    objTimer.Dispose()
                End Try
            End Sub)
        objThread.SetApartmentState(ApartmentState.STA)
        objThread.Start()
        objThread.Join()
        If objError IsNot Nothing Then Throw New Exception("Form test failed", objError)
        Return colShown
    End Function

    Public Function Find(Of T As Control)(ByVal objForm As Form, ByVal strName As String) As T
        Return CType(objForm.Controls.Find(strName, True)(0), T)
    End Function

End Module

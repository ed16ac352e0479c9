Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The editor's window, ManageINI, under Xvfb, pointed at the TaldeTra.ini beside the test
''' assembly as it would be beside its exe. Message boxes are closed as a user would close them.
''' </summary>
Public Class EditorTests

    ''' <summary>
    ''' xUnit builds a new instance for every Fact and every InlineData row, so Prepare runs before
    ''' each case.
    ''' </summary>
    Public Sub New()
        Prepare()
    End Sub

    Private Function OpenEditor() As EvraZo.ManageINI
        Dim objForm As New EvraZo.ManageINI
        ' m_strINIPath is private, so reflection sets it, and it is set before Show because the
        ' tests expect the controls to hold the file's values as soon as this returns.
        GetType(EvraZo.ManageINI).GetField("m_strINIPath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(objForm, IniPath)
        objForm.Show()
        ' Lets the messages queued by Show run before the caller reads or changes controls.
        Application.DoEvents()
        Return objForm
    End Function

    Private Sub Click(ByVal objForm As Form, ByVal strButton As String)
        Dim objButton As Button = Find(Of Button)(objForm, strButton)
        ' A button inside a container on a tab page sits two levels below that page, so the page
        ' is selected first; PerformClick does nothing for a button that cannot be selected, as on
        ' a hidden page.
        Dim objPage As TabPage = TryCast(objButton.Parent.Parent, TabPage)
        If objPage IsNot Nothing Then Find(Of TabControl)(objForm, "TabControl1").SelectedTab = objPage
        objButton.PerformClick()
        Application.DoEvents()
    End Sub

    Private Sub Type(ByVal objForm As Form, ByVal strControl As String, ByVal strText As String)
        Find(Of TextBox)(objForm, strControl).Text = strText
    End Sub

    ''' <summary>
    ''' Fills the three tabs as a new user would, starting from the defaults, changes one text box
    ''' where strControl names it, and clicks Apply. Returns the message boxes met.
    ''' </summary>
    Private Function ApplyTabs(ByVal strTempPath As String, Optional ByVal strControl As String = Nothing, Optional ByVal strText As String = Nothing) As List(Of String)
        Return RunForm(
            Sub()
                Dim objForm As EvraZo.ManageINI = OpenEditor()
                FillTabs(objForm, strTempPath)
                ' The override comes after FillTabs so it replaces one good value: txtStartTime
                ' 2300 against the filled end time 2200 gives the start-time message.
                If strControl IsNot Nothing Then Type(objForm, strControl, strText)
                Click(objForm, "btnApply")
                objForm.Close()
            End Sub)
    End Function

    ''' <summary>
    ''' The delimiter is left at the form's default of '|'. The values are those the Apply test
    ''' expects the service to read back, such as Interval 15 and EmailLevel 1.
    ''' </summary>
    Private Sub FillTabs(ByVal objForm As Form, ByVal strTempPath As String)
        Type(objForm, "txtMELBETIXUserID", MELBETIXUID)
        Type(objForm, "txtMELBETIXPassword", MELBETIXPWD)
        Type(objForm, "txtStartTime", "0600")
        Type(objForm, "txtEndTime", "2200")
        Type(objForm, "txtInterval", "15")
        Type(objForm, "txtTempPath", strTempPath)
        Type(objForm, "txtCustEmailAdd", "ops@example.com")
        Find(Of ComboBox)(objForm, "cboLevel").SelectedIndex = 1
        Type(objForm, "txtDSN", DSN)
        Type(objForm, "txtUID", DBUID)
        Type(objForm, "txtPassword", DBPWD)
        Type(objForm, "txtDrawerID", "D7")
        Type(objForm, "txtListID", "11")
        Type(objForm, "txtQuery", QUERY1)
        ' Add turns the fields of the third tab into the grid's first row, the list the Apply test
        ' reads back as D7 with QUERY1.
        Click(objForm, "btnAdd")
    End Sub

    Private Function Table(ByVal objForm As Form) As DataTable
        ' The grid's DataSource is the form's own DataTable, so a test holding it sees the rows
        ' that clicks add, change or remove.
        Return CType(Find(Of DataGrid)(objForm, "dtgList").DataSource, DataTable)
    End Function

    Private Function Decrypt(ByVal objValue As Object) As String
        ' The grid's PWD column holds DPAPI cipher text, not the typed password.
        Return New EvraZo.Encryption().Decrypt_DPAPI(CStr(objValue))
    End Function

    <Fact>
    Public Sub OpenShowsTheDefaultsOrTheSavedFile()
        Dim strTempPath As String = NewFolder()
        Dim colShown As List(Of String) = RunForm(
            Sub()
                Dim objForm As EvraZo.ManageINI = OpenEditor()
                ' This test has not written a file yet, so the form shows its defaults: delimiter
                ' '|', the first level and an empty grid.
                Assert.Equal("|", Find(Of TextBox)(objForm, "txtDelimiter").Text)
                Assert.Equal(0, Find(Of ComboBox)(objForm, "cboLevel").SelectedIndex)
                Assert.Equal(0, Table(objForm).Rows.Count)
                objForm.Close()

                ' IniText writes Level=0, so changing it to Level=1 shows that the combo follows
                ' the file and not its default.
                File.WriteAllText(IniPath, IniText("http://127.0.0.1:9/", strTempPath).Replace("Level=0", "Level=1"))
                objForm = OpenEditor()
                Assert.Equal(strTempPath, Find(Of TextBox)(objForm, "txtTempPath").Text)
                Assert.Equal("2400", Find(Of TextBox)(objForm, "txtEndTime").Text)
                Assert.Equal("5", Find(Of TextBox)(objForm, "txtInterval").Text)
                Assert.Equal(MELBETIXUID, Find(Of TextBox)(objForm, "txtMELBETIXUserID").Text)
                Assert.Equal(MELBETIXPWD, Find(Of TextBox)(objForm, "txtMELBETIXPassword").Text)
                Assert.False(Find(Of CheckBox)(objForm, "chkZip").Checked)
                Assert.Equal("ops@example.com", Find(Of TextBox)(objForm, "txtCustEmailAdd").Text)
                Assert.Equal(1, Find(Of ComboBox)(objForm, "cboLevel").SelectedIndex)
                ' Two lists come from the file. The first keeps its password encrypted in the
                ' table, and the second holds QUERY2.
                Assert.Equal(2, Table(objForm).Rows.Count)
                Assert.Equal(DBPWD, Decrypt(Table(objForm).Rows(0)("PWD")))
                Assert.Equal(QUERY2, Table(objForm).Rows(1)("SQL"))
                objForm.Close()
            End Sub)

        ' Neither open showed a message box.
        Assert.Empty(colShown)
    End Sub

    <Fact>
    Public Sub AddSelectUpdateAndDeleteChangeTheGrid()
        File.WriteAllText(IniPath, IniText("http://127.0.0.1:9/", "/tmp"))
        Dim colShown As List(Of String) = RunForm(
            Sub()
                Dim objForm As EvraZo.ManageINI = OpenEditor()
                Dim tblList As DataTable = Table(objForm)
                Dim objGrid As DataGrid = Find(Of DataGrid)(objForm, "dtgList")

                Type(objForm, "txtDSN", "OtherDSN")
                Type(objForm, "txtPassword", "pw3")
                Type(objForm, "txtDrawerID", "D9")
                Type(objForm, "txtListID", "13")
                Type(objForm, "txtQuery", "select 3")
                ' Add appends a third row, stores the password encrypted and clears the inputs.
                Click(objForm, "btnAdd")
                Assert.Equal(3, tblList.Rows.Count)
                Assert.Equal("OtherDSN", tblList.Rows(2)("DSN"))
                Assert.NotEqual("pw3", tblList.Rows(2)("PWD"))
                Assert.Equal("pw3", Decrypt(tblList.Rows(2)("PWD")))
                Assert.Equal("", Find(Of TextBox)(objForm, "txtDSN").Text)

                ' A double-click on the header of the second row selects it.
                objGrid.CurrentRowIndex = 1
                ' OnDoubleClick is protected, so reflection calls it. The form's handler then
                ' reads CurrentRowIndex, which was set to 1 just before, and fills the inputs from
                ' that row.
                GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objGrid, {EventArgs.Empty})
                ' The text box gets the decrypted password while the row keeps cipher text; ListID
                ' 12 belongs to the second list of the file.
                Assert.Equal(DBPWD, Find(Of TextBox)(objForm, "txtPassword").Text)
                Assert.Equal("12", Find(Of TextBox)(objForm, "txtListID").Text)
                Type(objForm, "txtListID", "14")
                ' Update writes back into the selected row 1 and encrypts the password again.
                Click(objForm, "btnUpdate")
                Assert.Equal("14", tblList.Rows(1)("ListID"))
                Assert.Equal(DBPWD, Decrypt(tblList.Rows(1)("PWD")))

                objGrid.CurrentRowIndex = 0
                ' Delete asks first. The Yes passed to RunForm answers the box, whose text names
                ' row 0 as list 1.
                Click(objForm, "btnDelete")
                Assert.Equal(2, tblList.Rows.Count)
                ' The former second row moves up to index 0.
                Assert.Equal("14", tblList.Rows(0)("ListID"))
                objForm.Close()
            End Sub, {DialogResult.Yes})

        Assert.Equal({"Do you want to delete list 1 with Drawer ID D7 and List ID 11"}, colShown)
    End Sub

    <Fact>
    Public Sub ApplyWritesAFileTheServiceAccepts()
        Dim strTempPath As String = NewFolder()
        Dim colShown As List(Of String) = ApplyTabs(strTempPath)

        Assert.Equal({"INI file created successfully. " & vbCrLf & "Please restart 'MELBETIX Lookup List Sync' service if your changes have to take effect immediately."}, colShown)
        ' The service's own reader must accept what the editor wrote, with the passwords readable
        ' through DPAPI.
        Dim objIni As New TaldeTra.IniFile(IniPath)
        Assert.True(objIni.IsValid, objIni.ValidationError)
        Assert.Equal("0600", objIni.StartTime)
        Assert.Equal("2200", objIni.EndTime)
        Assert.Equal(15S, objIni.Interval)
        Assert.Equal(MELBETIXPWD, objIni.MELBETIXPassword)
        Assert.Equal(strTempPath, objIni.LogFolder)
        Assert.Equal(1S, objIni.EmailLevel)
        ' No url was typed, so the file carries the public list and sync urls and not those of a
        ' test server.
        Assert.Equal("https://member2.docportal.example/enterdocs/lookuplistimporter.asp", objIni.MELBETIXListUrl)
        Assert.Equal("https://www.docportal.example/sync_urls.asp", objIni.GetString("Sync", "url", ""))
        ' Read by position here; IniFileTests reads the same collection by its drawer:list key.
        Dim objList As TaldeTra.MELBETIXList = CType(objIni.MELBETIXLists(1), TaldeTra.MELBETIXList)
        Assert.Equal(DBPWD, objList.DBPassword)
        Assert.Equal(QUERY1, objList.DBQuery)
        Assert.Equal("D7", objList.MELBETIXDrawerId)
    End Sub

    <Theory>
    <InlineData("txtDelimiter", "", "Please enter delimiter.")>
    <InlineData("txtStartTime", "2300", "Start time should be earlier than end time.")>
    Public Sub ApplyRefusesAnInvalidGeneralTab(ByVal strControl As String, ByVal strText As String, ByVal strMessage As String)
        ' Each row breaks one rule of the general tab. Apply must show just that message and write
        ' no file.
        Dim colShown As List(Of String) = ApplyTabs(NewFolder(), strControl, strText)

        Assert.Equal({strMessage}, colShown)
        Assert.False(File.Exists(IniPath))
    End Sub

    ''' <summary>
    ''' LogError writes ManageINI.log beside the program and the event log, and mails the
    ''' notice to the [E-mail] url.
    ''' </summary>
    <Fact>
    Public Sub LogErrorWritesTheLogAndTheEventLogAndMails()
        Dim strServerFolder As String = Nothing
        ' StartServer also fills strServerFolder with the folder where the server appends
        ' mail.txt.
        Dim objServer As MELBETIXServer.MELBETIXServer = StartServer(strServerFolder)
        ' The file's urls point at this server, so the notice is posted to it.
        File.WriteAllText(IniPath, IniText(objServer.BaseUrl, "/tmp"))

        Assert.True(New EvraZo.Logger().LogError(201, "Error Executing SQL statement"))
        ' The server appends to mail.txt before it answers a request, so stopping it here loses
        ' nothing that was already answered.
        objServer.Stop()

        Assert.Contains(" -- (201) Error Executing SQL statement", File.ReadAllText(Path.Combine(Folder, "ManageINI.log")))
        ' The event entry's source is the friendly name of the running app domain.
        Assert.Contains("Source: " & AppDomain.CurrentDomain.FriendlyName & vbLf, EventEntry("(201) Error Executing SQL statement"))
        ' The recipient is the CustomerEmail that IniText writes, and the cc element stays empty.
        Assert.Contains("<client_list_email><to_address>ops@example.com</to_address><cc_address></cc_address><message_subject>MELBETIX Client List Sync: - Error</message_subject><message_body>(201) Error Executing SQL statement</message_body></client_list_email>",
                        File.ReadAllText(Path.Combine(strServerFolder, "mail.txt")))
    End Sub

End Class

Option Explicit On 

Imports System.Text.RegularExpressions

Partial Public Class ManageINI

#Region "Variable Declaration"
    ''' <summary>
    ''' Count of [ListN] sections taken from the General "Lists" key. GetGeneralTab uses it as the
    ''' upper bound of its loading loop. Saving writes the grid's row count instead, so this value
    ''' only matters while the file is loaded.
    ''' </summary>
    Private m_intNoOfList As Int16 = 0
    ''' <summary>
    ''' One logger serves the whole form. Each handler passes its own code: 199 for UI handlers, 100
    ''' for reading the file, 503 and 502 for encrypting and decrypting, and 512 for the folder
    ''' check.
    ''' </summary>
    Private m_objLogger As New Logger
    ''' <summary>
    ''' ReadINI sets this to True once the file exists and GetGeneralTab has returned. GetGeneralTab
    ''' catches its own errors, so the flag is also True when loading stopped partway through.
    ''' </summary>
    Private bINIRead As Boolean = False
    ''' <summary>
    ''' -1 means no row is chosen for Update.
    ''' </summary>
    Private m_intSelected As Int16 = -1
    ''' <summary>
    ''' The settings file is expected next to the executable.
    ''' </summary>
    Private m_strINIPath As String = Application.StartupPath & "\" & "TaldeTra.ini"

    ''' <summary>
    ''' Filled from General/url by GetGeneralTab, or by SetDefaults when that key is empty, and
    ''' written back by CreateINIFile. No control on this form edits it, so it passes from the file
    ''' or the defaults to the saved file unchanged.
    ''' </summary>
    Private m_strMELBETIXPostingURL As String = ""
    ''' <summary>
    ''' Read from E-mail/url by LoadEmail, unless LoadEmail skips the E-mail section. SetDefaults
    ''' can also fill it. It is saved under the same key.
    ''' </summary>
    Private m_strEmailURL As String = ""
    ''' <summary>
    ''' Read from Sync/url in GetGeneralTab and written back under the same key. Only SetDefaults
    ''' supplies a value when the posting URL is empty.
    ''' </summary>
    Private m_strSyncURL As String = ""


#End Region

    ''' <summary>
    ''' Moves to the E-mail tab only when the General tab passes. ValidateGeneral has already shown
    ''' its message and set focus, so on failure this handler just stops.
    ''' </summary>
    Private Sub btnNextGeneral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Not ValidateGeneral() Then
                Exit Sub
            End If
            Me.TabControl1.SelectedTab = Me.tabEmail
        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same step for the E-mail tab, moving on to the list tab once ValidateEmail returns True.
    ''' </summary>
    Private Sub btnNextEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Not ValidateEmail() Then
                Exit Sub
            End If
            Me.TabControl1.SelectedTab = Me.tabList
        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the string table behind the grid, then loads the settings file into the controls and
    ''' into that table. The column names DSN, UID, PWD, Drawer, ListID and SQL are the keys used by
    ''' FillList, CreateINIFile, SelectedList, the Add and Update handlers and ValidateList.
    ''' Renaming a column means changing every one of those places.
    ''' </summary>
    Private Sub ManageINI_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim tblList As DataTable
        Dim colDSN As DataColumn
        Dim colUID As DataColumn
        Dim colPWD As DataColumn
        Dim colData As DataColumn
        Dim colDrawerID As DataColumn
        Dim colListID As DataColumn

        Try

            Me.CenterToScreen()
            tblList = New DataTable
            colDSN = New DataColumn
            colUID = New DataColumn
            colPWD = New DataColumn
            colData = New DataColumn
            colDrawerID = New DataColumn
            colListID = New DataColumn

            With colDSN
                ' Every column starts read-only so the grid cannot be edited directly. Changes go
                ' through Add, Update and Delete.
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "DSN"
                .Caption = "DSN"
                .ReadOnly = True
            End With
            ' Columns appear in the grid in the order they are added, so DSN comes first.
            tblList.Columns.Add(colDSN)


            With colUID
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "UID"
                .Caption = "UID"
                .ReadOnly = True
            End With
            tblList.Columns.Add(colUID)

            With colPWD
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "PWD"
                .Caption = "PWD"
                .ReadOnly = True
            End With
            tblList.Columns.Add(colPWD)

            With colDrawerID
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "Drawer"
                .Caption = "Drawer"
                .ReadOnly = True
            End With
            ' Drawer and ListID are added before colData, even though colData was created earlier.
            tblList.Columns.Add(colDrawerID)

            With colListID
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "ListID"
                .Caption = "List ID"
                .ReadOnly = True
            End With
            tblList.Columns.Add(colListID)

            With colData
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "SQL"
                .Caption = "SQL"
                .ReadOnly = True
            End With
            ' SQL is added last, so the query is the final grid column.
            tblList.Columns.Add(colData)
            ' The grid must be bound before ReadINI runs, because GetGeneralTab adds rows through
            ' dtgList.DataSource.
            Me.dtgList.DataSource = tblList
            ReadINI()
            ' SetDefaults must follow ReadINI so it can tell whether a posting URL was loaded.
            SetDefaults()

        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
        Finally
            ' Only the local references are cleared. The table lives on as the grid's DataSource.
            tblList = Nothing
            colDSN = Nothing
            colUID = Nothing
            colPWD = Nothing
            colData = Nothing
            colDrawerID = Nothing
            colListID = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' FileInfo is built before the Try, so a malformed path throws to the caller, which is
    ''' ReadINI's handler. The Catch path falls off the end and returns False, the Boolean default.
    ''' </summary>
    Private Function FileExists(ByVal strFileName As String) As Boolean
        Dim objFileInfo As New System.IO.FileInfo(strFileName)
        Try
            Return objFileInfo.Exists
        Catch ex As Exception
            m_objLogger.LogError(100, ex.ToString)
        Finally
            objFileInfo = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Called once from ManageINI_Load. With no file present, nothing is read and SetDefaults then
    ''' fills the URLs, the delimiter and the level.
    ''' </summary>
    Private Sub ReadINI()
        Try
            ' Without a file the fields keep their defaults.
            If FileExists(m_strINIPath) Then
                GetGeneralTab(m_strINIPath)
                bINIRead = True
            End If
        Catch exp As Exception
            MsgBox("Error reading INI file " & m_strINIPath, MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(100, exp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every setting of the three tabs, and a [ListN] section for each grid row, into the
    ''' file at m_strINIPath. The grid already holds each password encrypted.
    ''' </summary>
    Private Sub CreateINIFile()
        ' Every General, Sync and E-mail key is written, followed by one section per grid row. The
        ' keys match the ones GetGeneralTab and LoadEmail read, so a saved file loads back into
        ' the same controls.
        Dim objIniFile As New IniFile(m_strINIPath)
        ' The grid's DataSource is converted to DataTable implicitly. It is the table created in
        ' ManageINI_Load.
        Dim tblList As DataTable = dtgList.DataSource
        Dim objDr As DataRow
        Dim strINISection As String

        With objIniFile
            ' Lists is the row count. On the next load GetGeneralTab reads it to know how many
            ' sections to fetch: 3 rows give Lists=3 and sections List1 to List3.
            .WriteString("General", "Lists", tblList.Rows.Count.ToString)
            .WriteString("General", "url", m_strMELBETIXPostingURL)
            .WriteString("General", "Delimiter", txtDelimiter.Text)
            .WriteString("General", "TempPath", txtTempPath.Text)
            .WriteString("General", "Start", txtStartTime.Text)
            .WriteString("General", "End", txtEndTime.Text)
            .WriteString("General", "Interval", txtInterval.Text)
            .WriteString("General", "MELBETIXUid", txtMELBETIXUserID.Text)
            ' The General password is encrypted here, and GetGeneralTab decrypts it on load. List
            ' passwords, by contrast, are already stored encrypted in the grid.
            .WriteString("General", "MELBETIXPwd", Encrypt(txtMELBETIXPassword.Text))
            ' Boolean.ToString gives "True" or "False", both of which Convert.ToBoolean accepts
            ' when the file is read back.
            .WriteString("General", "Zip", chkZip.Checked.ToString)
            .WriteString("General", "ZipDir", txtZipFolder.Text)
            .WriteString("Sync", "url", m_strSyncURL)
            .WriteString("E-mail", "customer_address", txtCustEmailAdd.Text)
            .WriteString("E-mail", "url", m_strEmailURL)
            ' Stores 0 or 1. ValidateEmail rejects index -1 before either save path reaches this
            ' line.
            .WriteString("E-mail", "Level", cboLevel.SelectedIndex.ToString)

            ' Sections List1 through ListN follow the grid's rows in order.
            For intCounter As Int16 = 1 To tblList.Rows.Count
                ' Converts the one-based section number to the zero-based row index: section List2
                ' comes from row 1.
                objDr = tblList.Rows(intCounter - 1)
                strINISection = "List" & intCounter
                .WriteString(strINISection, "DSN", objDr.Item("DSN"))
                .WriteString(strINISection, "DBUID", objDr.Item("UID"))
                ' PWD is written exactly as held in the row, which is the encrypted text produced
                ' by Encrypt in the Add or Update handlers, or loaded unchanged from the file.
                .WriteString(strINISection, "DBPWD", objDr.Item("PWD"))
                .WriteString(strINISection, "MELBETIXDrawerID", objDr.Item("Drawer"))
                .WriteString(strINISection, "MELBETIXListId", objDr.Item("ListID"))
                .WriteString(strINISection, "DBQuery", objDr.Item("SQL"))
            Next intCounter
        End With

        objIniFile = Nothing
    End Sub

    ''' <summary>
    ''' The String result is never assigned, so callers get Nothing. The work is done by filling the
    ''' fields, the General tab controls, the E-mail tab (through LoadEmail) and the grid rows.
    ''' </summary>
    Private Function GetGeneralTab(ByVal strINIFile As String) As String

        Dim objIniFile As IniFile

        Try

            objIniFile = New IniFile(strINIFile)
            ' Lists is read as text and converted to Int16. A missing or non-numeric value throws
            ' here, so the handler below skips every setting and list after this line.
            m_intNoOfList = objIniFile.GetString("General", "Lists", "")
            ' Read here so SetDefaults, which runs after ReadINI, can tell whether the file
            ' supplied a posting URL.
            m_strMELBETIXPostingURL = objIniFile.GetString("General", "url", "")
            m_strSyncURL = objIniFile.GetString("Sync", "url", "")
            txtDelimiter.Text = objIniFile.GetString("General", "Delimiter", "")
            txtTempPath.Text = objIniFile.GetString("General", "TempPath", "")
            txtStartTime.Text = objIniFile.GetString("General", "Start", "")
            txtEndTime.Text = objIniFile.GetString("General", "End", "")
            txtInterval.Text = objIniFile.GetString("General", "Interval", "")
            txtMELBETIXUserID.Text = objIniFile.GetString("General", "MELBETIXUid", "")
            ' A missing key yields "", and Decrypt returns "" for that without calling the
            ' encryption class.
            txtMELBETIXPassword.Text = Decrypt(objIniFile.GetString("General", "MELBETIXPwd", ""))
            ' Convert.ToBoolean accepts only "True" or "False", in any case. Any other text
            ' throws, and the remaining settings and lists are not loaded. A missing key counts as
            ' True, with c:\temp as the default zip folder.
            If Convert.ToBoolean(objIniFile.GetString("General", "Zip", "True").Trim.ToUpper) Then

                chkZip.Checked = True
                txtZipFolder.Enabled = True
                btnZipFldBrowse.Enabled = True
                ' With zipping on, a missing ZipDir key gives c:\temp. Surrounding spaces are
                ' trimmed.
                txtZipFolder.Text = objIniFile.GetString("General", "ZipDir", "c:\temp").Trim
            Else

                chkZip.Checked = False
                txtZipFolder.Enabled = False
                btnZipFldBrowse.Enabled = False
                ' With zipping off, the folder box is emptied, so the next save writes an empty
                ' ZipDir.
                txtZipFolder.Text = ""

            End If
            ' LoadEmail has its own Try. An error there is reported by LoadEmail itself, and list
            ' loading below still runs.
            LoadEmail(strINIFile)

            Dim strINISection As String
            Dim strDSN As String
            Dim strUID As String
            Dim strPWD As String
            Dim strMELBETIXDrawerID As String
            Dim strMELBETIXListId As String
            Dim strDBQuery As String

            ' Sections are named List1 through ListN, and with N = 0 the grid stays empty. Rows
            ' enter the grid with the stored password still encrypted.
            For intCounter As Int16 = 1 To m_intNoOfList

                ' Builds names such as "List1", matching the sections CreateINIFile writes.
                strINISection = "List" & intCounter
                strDSN = objIniFile.GetString(strINISection, "DSN", "")
                strUID = objIniFile.GetString(strINISection, "DBUID", "")
                strPWD = objIniFile.GetString(strINISection, "DBPWD", "")
                strMELBETIXDrawerID = objIniFile.GetString(strINISection, "MELBETIXDrawerID", "")
                strMELBETIXListId = objIniFile.GetString(strINISection, "MELBETIXListId", "")
                strDBQuery = objIniFile.GetString(strINISection, "DBQuery", "")
                With dtgList
                    ' FillList reports a failing row by itself and returns, so the loop continues
                    ' with the next section.
                    FillList(.DataSource, strDSN, strUID, strPWD, strMELBETIXDrawerID, strMELBETIXListId, strDBQuery)
                End With
            Next intCounter

        Catch exp As Exception
            MsgBox("Error reading INI file " & strINIFile, MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(100, exp.ToString)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The Boolean result is never assigned, so it returns False in every case. It fills the E-mail
    ''' tab fields and m_strEmailURL from the file.
    ''' </summary>
    Private Function LoadEmail(ByVal strINIFile As String) As Boolean
        Try
            Dim objIniFile As IniFile
            Dim bGofilesync As Boolean
            objIniFile = New IniFile(strINIFile)

            ' Only a match past the first character of the path counts. For such a file the E-mail
            ' fields keep their current values.
            If strINIFile.IndexOf("GFRCLS.ini") > 0 Then
                bGofilesync = True
            End If
            ' GoTo jumps out of the Try to the label after End Try, skipping every E-mail read.
            ' The empty Finally still runs.
            If bGofilesync Then GoTo FunctionExit
            txtCustEmailAdd.Text = objIniFile.GetString("E-mail", "customer_address", "")

            m_strEmailURL = objIniFile.GetString("E-mail", "url", "")
            ' 0 selects "Errors Only". Any other stored integer selects "Success and errors".
            If objIniFile.GetInteger("E-mail", "Level", 0) = 0 Then
                Me.cboLevel.SelectedIndex = 0
            Else
                Me.cboLevel.SelectedIndex = 1
            End If

        Catch exp As Exception
            MsgBox("Error reading INI file " & strINIFile, MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(100, exp.ToString)
        Finally

        End Try
' Jump target for the skip above. Execution falls through to End Function.
FunctionExit:

    End Function

    ''' <summary>
    ''' Appends one row with the values exactly as given. The caller must pass the password in its
    ''' stored, encrypted form. Column ReadOnly only blocks changes to rows already in a table, so a
    ''' detached NewRow can be filled here without EnableListItems.
    ''' </summary>
    Private Sub FillList(ByRef tblList As DataTable, ByVal strDSN As String, ByVal strUID As String, _
                        ByVal strPWD As String, ByVal strMELBETIXDrawerID As String, _
                        ByVal strMELBETIXListId As String, ByVal strDBQuery As String)

        Dim objDr As DataRow

        Try
            objDr = tblList.NewRow
            With objDr

                .Item("DSN") = strDSN
                .Item("UID") = strUID
                .Item("PWD") = strPWD
                .Item("Drawer") = strMELBETIXDrawerID
                .Item("ListID") = strMELBETIXListId
                .Item("SQL") = strDBQuery

            End With
            ' Once the row is added, the read-only columns lock its values until EnableListItems
            ' unlocks them.
            tblList.Rows.Add(objDr)
        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
            Exit Sub
        Finally
            objDr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' On failure the message is shown and Nothing is returned.
    ''' </summary>
    Private Function Encrypt(ByVal strValue As String) As String
        ' Used for the General password when saving, and for list passwords in Add, Update and
        ' Preview. Every list password therefore goes through this same call.
        Dim objEncrypt As EvraZo.Encryption
        Try
            objEncrypt = New EvraZo.Encryption
            Return (objEncrypt.Encrypt_DPAPI(strValue))

        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(503, exp.ToString)

        Finally

            objEncrypt = Nothing

        End Try
    End Function

    ''' <summary>
    ''' A Nothing argument throws at Length and ends in the Catch, which logs code 502 and returns
    ''' Nothing. A failing decryption takes the same path.
    ''' </summary>
    Private Function Decrypt(ByVal strValue As String) As String
        Dim objEncrypt As EvraZo.Encryption
        Try
            ' An empty stored value returns "" without calling DPAPI, so a missing password loads
            ' as a blank field.
            If strValue.Length = 0 Then
                Return ""
            End If
            objEncrypt = New EvraZo.Encryption
            Return (objEncrypt.Decrypt_DPAPI(strValue))

        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(502, exp.ToString)

        Finally
            objEncrypt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the grid's current row into the edit boxes and records its index for btnUpdate_Click.
    ''' CurrentRowIndex is used directly as the index into tblList.Rows.
    ''' </summary>
    Private Sub SelectedList()
        Dim tblList As DataTable
        Dim objDr As DataRow
        Try

            tblList = dtgList.DataSource
            objDr = tblList.Rows.Item(dtgList.CurrentRowIndex)
            ' Assigned only after the row lookup above has succeeded. A bad index throws first and
            ' leaves any earlier selection unchanged.
            m_intSelected = dtgList.CurrentRowIndex
            txtDSN.Text = objDr.Item("DSN")
            txtUID.Text = objDr.Item("UID")
            ' Only the edit box shows the decrypted password. The grid keeps the encrypted text.
            txtPassword.Text = Decrypt(objDr.Item("PWD"))
            txtDrawerID.Text = objDr.Item("Drawer")
            txtListID.Text = objDr.Item("ListID")
            txtQuery.Text = objDr.Item("SQL")
        Catch exp As System.IndexOutOfRangeException
            ' Raised when the grid's current index has no matching table row.
            MsgBox("Please select a valid row.")
        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
            Exit Sub
        Finally
            tblList = Nothing
            objDr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking a row is the only way, in this form, to load a row into the edit boxes and
    ''' arm Update.
    ''' </summary>
    Private Sub dtgList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtgList.DoubleClick
        SelectedList()
    End Sub

    ''' <summary>
    ''' Writes the edit boxes back over the row chosen by the last double-click. It validates the
    ''' same fields as Add.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        Dim tblList As DataTable
        Dim objDr As DataRow

        Try

            ' m_intSelected is set only by double-clicking a row and is reset by ClearListValues.
            ' Update therefore needs a fresh double-click after each add, update or delete. Delete
            ' uses the grid's current row instead.
            If m_intSelected < 0 Then
                MsgBox("Please select a list to update.", MsgBoxStyle.Information, Me.Text)
                dtgList.Focus()
                Exit Sub
            End If
            If Not ValidateListValues() Then
                Exit Sub
            End If
            tblList = dtgList.DataSource
            objDr = tblList.Rows.Item(m_intSelected)
            ' The columns are read-only so the grid cannot be edited in place. The writes below
            ' must sit between these two calls, or they throw.
            EnableListItems(tblList, False)
            With objDr

                .Item("DSN") = txtDSN.Text
                .Item("UID") = txtUID.Text
                ' The edit box holds the decrypted password from SelectedList, so it is encrypted
                ' again before storing. An empty box stores whatever Encrypt returns for "".
                .Item("PWD") = Encrypt(txtPassword.Text)
                .Item("Drawer") = txtDrawerID.Text
                .Item("ListID") = txtListID.Text
                .Item("SQL") = txtQuery.Text

            End With
            EnableListItems(tblList, True)
            ' Clears the boxes and resets m_intSelected to -1, so another Update needs a new
            ' double-click.
            ClearListValues()

        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
            Exit Sub
        Finally
            tblList = Nothing
            objDr = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Removes the grid's current row after a Yes/No confirmation. It works from CurrentRowIndex,
    ''' not from the double-click selection.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim tblList As DataTable
        Dim objDr As DataRow


        Try

            ' CurrentRowIndex is -1 when the grid has no current row, for example when it is
            ' empty.
            If dtgList.CurrentRowIndex < 0 Then
                MsgBox("Please select a list to delete.", MsgBoxStyle.Information, Me.Text)
                dtgList.Focus()
                Exit Sub
            End If
            tblList = dtgList.DataSource
            objDr = tblList.Rows.Item(dtgList.CurrentRowIndex)
            ' The list number shown is the zero-based row index plus one.
            Dim strMsg As String = String.Format("Do you want to delete list {0} with Drawer ID {1} and List ID {2}", dtgList.CurrentRowIndex + 1, objDr.Item("Drawer"), objDr.Item("ListID"))
            If MsgBox(strMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.No Then
                Exit Sub
            End If
            EnableListItems(tblList, False)
            ' Rows enter only through Rows.Add, with no AcceptChanges call here, so Delete removes
            ' the row from Rows at once. Rows after it move up one index, and the next save
            ' renumbers the List sections to match.
            objDr.Delete()
            EnableListItems(tblList, True)
            ' Clearing also resets m_intSelected, which could otherwise point at a row that has
            ' shifted after the delete.
            ClearListValues()

        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
            Exit Sub
        Finally
            tblList = Nothing
            objDr = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Exit Function returns False. UID and password may be left empty.
    ''' </summary>
    Private Function ValidateListValues() As Boolean
        ' Fields are checked in the order DSN, Drawer ID, List ID, Query, stopping at the first
        ' one that is blank after trimming. An exception is swallowed and also gives False.
        Try
            If txtDSN.Text.Trim.Length = 0 Then
                MsgBox("Please enter DSN.", MsgBoxStyle.Information, Me.Text)
                txtDSN.Focus()
                Exit Function
            End If

            If txtDrawerID.Text.Trim.Length = 0 Then
                MsgBox("Please enter Drawer ID.", MsgBoxStyle.Information, Me.Text)
                txtDrawerID.Focus()
                Exit Function
            End If

            If txtListID.Text.Trim.Length = 0 Then
                MsgBox("Please enter List ID.", MsgBoxStyle.Information, Me.Text)
                txtListID.Focus()
                Exit Function
            End If

            If txtQuery.Text.Trim.Length = 0 Then
                MsgBox("Please enter Query.", MsgBoxStyle.Information, Me.Text)
                txtQuery.Focus()
                Exit Function
            End If
            Return True
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Appends a new row at the end of the grid, so it becomes the highest List section on the next
    ''' save.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click

        Dim tblList As DataTable
        Dim objDr As DataRow

        Try

            If Not ValidateListValues() Then
                Exit Sub
            End If

            tblList = dtgList.DataSource
            objDr = tblList.NewRow
            ' Unlocks the columns before filling the row and relocks them after Rows.Add, the same
            ' pattern Update uses.
            EnableListItems(tblList, False)
            With objDr

                .Item("DSN") = txtDSN.Text
                .Item("UID") = txtUID.Text
                ' The password is stored encrypted, matching what FillList loads from the file.
                .Item("PWD") = Encrypt(txtPassword.Text)
                .Item("Drawer") = txtDrawerID.Text
                .Item("ListID") = txtListID.Text
                .Item("SQL") = txtQuery.Text

            End With
            tblList.Rows.Add(objDr)
            EnableListItems(tblList, True)
            ClearListValues()

        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
            Exit Sub
        Finally
            tblList = Nothing
            objDr = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Checks the General tab in a fixed order: delimiter, user ID, password, temp path and its
    ''' existence, zip folder, then the times and the interval. Each failure shows a message,
    ''' focuses the control and exits with False. The Catch logs code 199 and also returns False.
    ''' </summary>
    Private Function ValidateGeneral() As Boolean
        Try
            If String.Compare(txtDelimiter.Text.Trim, String.Empty) = 0 Then
                MsgBox("Please enter delimiter.", MsgBoxStyle.Information, Me.Text)
                txtDelimiter.Focus()
                Exit Function
            End If

            If String.Compare(txtMELBETIXUserID.Text.Trim, String.Empty) = 0 Then
                MsgBox("Please enter MELBETIX User ID.", MsgBoxStyle.Information, Me.Text)
                txtMELBETIXUserID.Focus()
                Exit Function
            End If

            If String.Compare(txtMELBETIXPassword.Text.Trim, String.Empty) = 0 Then
                MsgBox("Please enter MELBETIX Password.", MsgBoxStyle.Information, Me.Text)
                txtMELBETIXPassword.Focus()
                Exit Function
            End If

            If String.Compare(txtTempPath.Text.Trim, String.Empty) = 0 Then
                MsgBox("Please enter temp path.", MsgBoxStyle.Information, Me.Text)
                txtTempPath.Focus()
                Exit Function
            End If

            ' The untrimmed text is passed on. The empty check just above guarantees it is not
            ' blank.
            If Not CheckIfFolderExits(txtTempPath.Text) Then
                MsgBox("Please enter a valid temp path.", MsgBoxStyle.Information, Me.Text)
                txtTempPath.Focus()
                Exit Function
            End If

            ' Only checked when zipping is on. The folder existence check below relies on this
            ' empty check coming first.
            If chkZip.Checked And txtZipFolder.Text.Trim.Length = 0 Then
                MsgBox("Please enter zip folder.", MsgBoxStyle.Information, Me.Text)
                txtZipFolder.Focus()
                Exit Function
            End If
            If chkZip.Checked Then
                If Not CheckIfFolderExits(txtZipFolder.Text) Then
                    MsgBox("Please enter a valid zip folder.", MsgBoxStyle.Information, Me.Text)
                    txtZipFolder.Focus()
                    Exit Function
                End If
            End If

            If String.Compare(txtStartTime.Text.Trim, String.Empty) = 0 Then
                MsgBox("Please enter start time.", MsgBoxStyle.Information, Me.Text)
                txtStartTime.Focus()
                Exit Function
            End If

            If String.Compare(txtEndTime.Text.Trim, String.Empty) = 0 Then
                MsgBox("Please enter end time.", MsgBoxStyle.Information, Me.Text)
                txtEndTime.Focus()
                Exit Function
            End If

            If String.Compare(txtInterval.Text.Trim, String.Empty) = 0 Then
                MsgBox("Please enter interval.", MsgBoxStyle.Information, Me.Text)
                txtInterval.Focus()
                Exit Function
            End If

            ' IsNumeric runs before the Int16 conversions below, so text such as "abc" is reported
            ' here rather than throwing a conversion error.
            If Not IsNumeric(txtStartTime.Text) Then
                MsgBox("Start time should be between 1-2359.", MsgBoxStyle.Information, Me.Text)
                txtStartTime.Focus()
                Exit Function
            End If
            If Not IsNumeric(txtEndTime.Text) Then
                MsgBox("End time should be between 1-2359.", MsgBoxStyle.Information, Me.Text)
                txtEndTime.Focus()
                Exit Function
            End If

            If Not IsNumeric(txtInterval.Text) Then
                MsgBox("Interval time should be between 1-1440 (1440 is the total number of minutes in a day).", MsgBoxStyle.Information, Me.Text)
                txtInterval.Focus()
                Exit Function
            End If
            ' Implicit conversion to Int16. MaxLength 4 keeps entries below 10000, within Int16.
            ' IsNumeric also accepts forms such as "12.5", which convert with rounding, here to
            ' 12.
            Dim intStartTime As Int16 = txtStartTime.Text
            Dim intEndTime As Int16 = txtEndTime.Text
            Dim intInterval As Int16 = txtInterval.Text
            ' Only the overall range 1 to 2359 is tested. A value such as 930 passes, and so does
            ' 1275.
            If intStartTime < 1 Or intStartTime > 2359 Then
                MsgBox("Start time should be between 1-2359", MsgBoxStyle.Information, Me.Text)
                txtStartTime.Focus()
                Exit Function
            End If

            If intEndTime < 1 Or intEndTime > 2359 Then
                MsgBox("End time should be between 1-2359", MsgBoxStyle.Information, Me.Text)
                txtEndTime.Focus()
                Exit Function
            End If

            ' Zero passes this check, so an interval of 0 is accepted. Any other value outside
            ' 1-1440 is rejected.
            If (intInterval < 1 Or intInterval > 1440) And intInterval <> 0 Then
                MsgBox("Interval time should be between 1-1440 (1440 is the total number of minutes in a day).", MsgBoxStyle.Information, Me.Text)
                txtInterval.Focus()
                Exit Function
            End If

            ' Equal start and end times pass. A window crossing midnight, such as 2200 to 0200, is
            ' rejected.
            If intStartTime > intEndTime Then
                MsgBox("Start time should be earlier than end time.", MsgBoxStyle.Information, Me.Text)
                txtStartTime.Focus()
                Exit Function
            End If
            Return True
        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Checks that a level is selected, that an address is present and that it matches
    ''' isValidEmail, in that order.
    ''' </summary>
    Private Function ValidateEmail() As Boolean
        Try
            If cboLevel.SelectedIndex < 0 Then
                MsgBox("Please select a level.", MsgBoxStyle.Information, Me.Text)
                cboLevel.Focus()
                Exit Function
            End If

            If String.Compare(txtCustEmailAdd.Text.Trim, String.Empty) = 0 Then
                MsgBox("Please enter customer email address.", MsgBoxStyle.Information, Me.Text)
                txtCustEmailAdd.Focus()
                Exit Function
            End If

            ' The untrimmed text is tested. Leading or trailing spaces fail the pattern even
            ' though the empty check above trims them.
            If Not isValidEmail(txtCustEmailAdd.Text) Then
                MsgBox("Please enter a valid customer email address.", MsgBoxStyle.Information, Me.Text)
                txtCustEmailAdd.Focus()
                Exit Function
            End If
            Return True
        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Returns False on an empty grid, or on any row whose Drawer or ListID is blank. Rows loaded
    ''' from the file skip ValidateListValues, so this is where their blanks are caught. An
    ''' unexpected exception is swallowed and also gives False.
    ''' </summary>
    Private Function ValidateList() As Boolean
        Try
            Dim counter As Int16
            Dim intCount As Int16
            Dim tblList As DataTable = dtgList.DataSource
            Dim objDr As DataRow
            Dim strDSN As String
            Dim strUID As String
            Dim strPWD As String
            Dim strQuery As String
            Dim strDrawer As String
            Dim strMELBETIXListID As String
            Dim objDB As Database

            intCount = tblList.Rows.Count
            ' An empty grid blocks saving.
            If intCount = 0 Then
                MsgBox("There should be at least one list item.", MsgBoxStyle.Information, Me.Text)
                Me.TabControl1.SelectedTab = Me.tabList
                Exit Function
            End If
            ' Each row's query is run once against its data source. A failing row shows a message
            ' and the loop moves on, so the function still returns True and the save goes ahead.
            For counter = 0 To intCount - 1

                objDr = tblList.Rows(counter)
                strDSN = objDr.Item("DSN")
                strUID = objDr.Item("UID")
                strPWD = objDr.Item("PWD")
                strQuery = objDr.Item("SQL")
                strDrawer = objDr.Item("Drawer")
                strMELBETIXListID = objDr.Item("ListID")

                ' Stops at the first blank row. The message uses counter + 1, which matches that
                ' row's List section number.
                If strDrawer.Trim.Length = 0 Then
                    MsgBox(String.Format("Please enter drawer id for list item {0}.", (counter + 1).ToString), MsgBoxStyle.Information, Me.Text)
                    Me.TabControl1.SelectedTab = Me.tabList
                    Exit Function
                End If

                If strMELBETIXListID.Trim.Length = 0 Then
                    MsgBox(String.Format("Please enter list id for list item {0}.", (counter + 1).ToString), MsgBoxStyle.Information, Me.Text)
                    Me.TabControl1.SelectedTab = Me.tabList
                    Exit Function
                End If


                ' A new Database object per row keeps each row's DSN and credentials separate from
                ' the previous row's.
                objDB = New Database
                objDB.DSN = strDSN
                objDB.DBUID = strUID
                ' The PWD column holds the encrypted password, and it is passed on in that form,
                ' as the preview also does.
                objDB.DBPWD = strPWD
                Try
                    ' The test run always uses "|" as the delimiter, whatever is entered on the
                    ' General tab.
                    objDB.Execute(strQuery, "|")
                Catch exp As Exception
                    MsgBox(String.Format("Error executing list item {0}. Check the database connection details and validate SQL statement.", (counter + 1).ToString), MsgBoxStyle.Information, Me.Text)
                    Me.TabControl1.SelectedTab = Me.tabList
                End Try
            Next

            ' Reached after every row's query has been tried, whether or not each one succeeded.
            Return True

        Catch

        End Try
    End Function

    ''' <summary>
    ''' Accepts word characters joined by single -, + or . in the part before @. After @ there must
    ''' be at least one dot followed by word characters, so a host name with no dot fails. Two
    ''' separators in a row fail, because each separator needs a word character after it. Nothing,
    ''' or any other exception, ends in the Catch and returns False.
    ''' </summary>
    Private Function isValidEmail(ByVal strEmail As String) As Boolean
        Try
            If Regex.IsMatch(strEmail, "^\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*$") Then
                Return True
            Else
                Return False
            End If
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Runs after ReadINI from ManageINI_Load. CreateINIFile saves the URLs set here, so once a
    ''' file has been saved, later loads find a posting URL and skip this block.
    ''' </summary>
    Private Sub SetDefaults()
        Try
            ' Defaults apply only when no posting URL was read. They also replace any delimiter
            ' and level that were loaded.
            If m_strMELBETIXPostingURL.Trim.Length = 0 Then
                ' Index 0 is the level LoadEmail also chooses for a stored 0.
                cboLevel.SelectedIndex = 0
                m_strMELBETIXPostingURL = "https://member2.docportal.example/enterdocs/lookuplistimporter.asp"
                txtDelimiter.Text = "|"
                m_strEmailURL = "https://member2.docportal.example/MELBETIXEmail.asp"
                m_strSyncURL = "https://www.docportal.example/sync_urls.asp"
            End If
        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' bStatus is assigned straight to ReadOnly, so False unlocks the columns and True locks them
    ''' again.
    ''' </summary>
    Private Sub EnableListItems(ByRef dtList As DataTable, ByVal bStatus As Boolean)
        ' Sets ReadOnly on all six columns together. No column is left unlocked on its own.
        Dim dc As DataColumn
        Try
            For Each dc In dtList.Columns
                dc.ReadOnly = bStatus

            Next
        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the six list edit boxes and sets m_intSelected back to -1. Update then refuses to
    ''' run until a row is double-clicked again.
    ''' </summary>
    Private Sub ClearListValues()
        txtDSN.Text = ""
        txtUID.Text = ""
        txtPassword.Text = ""
        txtDrawerID.Text = ""
        txtListID.Text = ""
        txtQuery.Text = ""
        m_intSelected = -1
    End Sub

    Private Sub tabEmail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabEmail.Click

    End Sub

    ''' <summary>
    ''' Keeps the zip folder box and its browse button in step with the check box. GetGeneralTab
    ''' sets the same three controls directly when loading.
    ''' </summary>
    Private Sub chkZip_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkZip.CheckedChanged
        txtZipFolder.Enabled = chkZip.Checked
        btnZipFldBrowse.Enabled = chkZip.Checked
    End Sub


    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Cancel ends the whole application without writing anything.
        Application.Exit()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            ' Checks run in tab order, and the first failure switches to its tab. The list check
            ' runs every query against the database, so it comes last.
            If Not ValidateGeneral() Then
                Me.TabControl1.SelectedTab = Me.tabGeneral
                Exit Sub
            End If

            If Not ValidateEmail() Then
                Me.TabControl1.SelectedTab = Me.tabEmail
                Exit Sub
            End If

            If Not ValidateList() Then
                Me.TabControl1.SelectedTab = Me.tabList
                Exit Sub
            End If
            ' CreateINIFile has no Try of its own. If it throws, control lands in the Catch below,
            ' and the success message and the exit are skipped.
            CreateINIFile()
            MsgBox("INI file created successfully. " & vbNewLine & "Please restart 'MELBETIX Lookup List Sync' service if your changes have to take effect immediately.", MsgBoxStyle.Information, Me.Text)
            ' OK closes the application after writing. Apply writes and keeps the form open.
            Application.Exit()

        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a connection from the edit boxes, not from the grid row. A row must be
    ''' double-clicked, or its values typed in, before previewing. Only the DSN box is checked,
    ''' after the Database object has been filled.
    ''' </summary>
    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        Dim objDB As Database
        Dim objPreview As Preview
        Try
            objDB = New Database
            objDB.DSN = txtDSN.Text
            objDB.DBUID = txtUID.Text
            ' Encrypted the same way as the PWD column, which is also what ValidateList hands to
            ' Database.
            objDB.DBPWD = Encrypt(txtPassword.Text)
            If Not txtDSN.Text = "" Then
                objPreview = New Preview
                objPreview.PreviewDB = objDB
                objPreview.Query = txtQuery.Text
                ' Making the preview an owned form and showing it modally keeps this form waiting
                ' until the preview closes.
                AddOwnedForm(objPreview)
                objPreview.ShowDialog()
            Else
                MsgBox("Please select list to preview.", MsgBoxStyle.Information)
            End If
        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
        Finally
            objDB = Nothing
            objPreview = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same three checks and the same write as btnSave_Click but leaves the form open.
    ''' Further edits can be applied again, and each Apply rewrites the whole file from the current
    ''' controls and grid.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Try
            If Not ValidateGeneral() Then
                Me.TabControl1.SelectedTab = Me.tabGeneral
                Exit Sub
            End If

            If Not ValidateEmail() Then
                Me.TabControl1.SelectedTab = Me.tabEmail
                Exit Sub
            End If

            If Not ValidateList() Then
                Me.TabControl1.SelectedTab = Me.tabList
                Exit Sub
            End If
            CreateINIFile()
            MsgBox("INI file created successfully. " & vbNewLine & "Please restart 'MELBETIX Lookup List Sync' service if your changes have to take effect immediately.", MsgBoxStyle.Information, Me.Text)

        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(199, exp.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Any non-empty SelectedPath replaces the zip folder text. ValidateGeneral checks later that
    ''' the folder exists.
    ''' </summary>
    Private Sub btnZipFldBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZipFldBrowse.Click
        FolderBrowserDialog1.ShowDialog()
        If FolderBrowserDialog1.SelectedPath <> "" Then
            txtZipFolder.Text = FolderBrowserDialog1.SelectedPath
        End If
        ' Reset clears SelectedPath, so the shared dialog starts empty next time and a cancelled
        ' browse leaves the field unchanged.
        FolderBrowserDialog1.Reset()
    End Sub

    ''' <summary>
    ''' Same browse pattern for the temp path, sharing FolderBrowserDialog1. The Reset below keeps
    ''' one browse from seeding the other.
    ''' </summary>
    Private Sub btnTmpPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTmpPath.Click
        FolderBrowserDialog1.ShowDialog()
        If FolderBrowserDialog1.SelectedPath <> "" Then
            txtTempPath.Text = FolderBrowserDialog1.SelectedPath
        End If
        FolderBrowserDialog1.Reset()
    End Sub


    ''' <summary>
    ''' DirectoryInfo.Exists returns False for a folder that is missing or cannot be reached. An
    ''' exception inside the Try is logged with code 512, and the function falls through to return
    ''' False.
    ''' </summary>
    Private Function CheckIfFolderExits(ByVal strFolderPath As String) As Boolean
        ' The constructor runs outside the Try and throws on an empty path. ValidateGeneral checks
        ' for empty text before each call.
        Dim DirInfo As New System.IO.DirectoryInfo(strFolderPath)
        Try
            Return DirInfo.Exists
        Catch exp As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(512, exp.ToString)
        Finally
            DirInfo = Nothing
        End Try
    End Function
End Class

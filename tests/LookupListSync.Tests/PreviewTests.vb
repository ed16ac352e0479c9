Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The editor's Database.Execute, which Preview and the list check run, on the PostgreSQL DSN
''' with a DPAPI-encrypted password.
''' </summary>
Public Class PreviewTests

    ''' <summary>
    ''' xUnit builds a new instance for each case, so Prepare runs before each one.
    ''' </summary>
    Public Sub New()
        Prepare()
    End Sub

    Private Function NewDatabase(ByVal strPassword As String) As EvraZo.Database
        Dim objDB As New EvraZo.Database
        objDB.DSN = DSN
        objDB.DBUID = DBUID
        ' The password is kept as DPAPI cipher text, as the editor keeps it.
        objDB.DBPWD = New EvraZo.Encryption().Encrypt_DPAPI(strPassword)
        Return objDB
    End Function

    ''' <summary>
    ''' Row 3's name is NULL; note is an empty string.
    ''' </summary>
    <Theory>
    <InlineData("select id, name from lookup_items order by id", "|", "1|A" & vbCrLf & "2|B & C" & vbCrLf & "3|  " & vbCrLf)>
    <InlineData("select name, id from lookup_items order by id", "|", "A|1" & vbCrLf & "B & C|2" & vbCrLf & "|3  " & vbCrLf)>
    <InlineData("select id, name from lookup_items where id < 3 order by id", ",", "1,A" & vbCrLf & "2,B & C  " & vbCrLf)>
    <InlineData("select id, ''::text as note from lookup_items where id = 1", "|", "1|  " & vbCrLf)>
    Public Sub ExecuteGivesOneLinePerRow(ByVal strQuery As String, ByVal strDelimiter As String, ByVal strRows As String)
        ' As the expected strings show, columns are joined by the delimiter and each row ends with
        ' CrLf. NULL and the empty string both give an empty field, and two spaces come before the
        ' last row's CrLf: ids 1 and 2 with ',' give '1,A' and then '2,B & C  '.
        Assert.Equal(strRows, NewDatabase(DBPWD).Execute(strQuery, strDelimiter))
    End Sub

    <Fact>
    Public Sub PreviewInTheEditorShowsTheRows()
        Dim strPreview As String = Nothing
        RunForm(
            Sub()
                Dim objForm As New EvraZo.ManageINI
                objForm.Show()
                ' The third tab holds Preview. It is selected so that PerformClick, which needs a
                ' selectable button, raises Click.
                Find(Of TabControl)(objForm, "TabControl1").SelectedIndex = 2
                Find(Of TextBox)(objForm, "txtDSN").Text = DSN
                Find(Of TextBox)(objForm, "txtUID").Text = DBUID
                ' Typed here in plain text, unlike the DPAPI value that NewDatabase sets.
                Find(Of TextBox)(objForm, "txtPassword").Text = DBPWD
                Find(Of TextBox)(objForm, "txtQuery").Text = "select id, name from lookup_items order by id"
                Find(Of Button)(objForm, "btnPreview").PerformClick()
                objForm.Close()
            End Sub,
            objOnDialog:=Sub(objDialog)
                             ' The preview text is read before the dialog is closed.
                             strPreview = Find(Of TextBox)(objDialog, "txtPreview").Text
                             objDialog.Close()
                         End Sub)

        Assert.Equal("1|A" & vbCrLf & "2|B & C" & vbCrLf & "3|  " & vbCrLf, strPreview)
    End Sub

    ''' <summary>
    ''' Text that is not one protected value gives the conversion's message.
    ''' </summary>
    <Theory>
    <InlineData("select secret from secret_items", DBPWD)>
    <InlineData("select id from lookup_items where id = 1", "The input is not a valid Base-64 string as it contains a non-base 64 character, more than two padding characters, or an illegal character among the padding characters.")>
    Public Sub DecryptShowsTheDecryptedPreview(ByVal strQuery As String, ByVal strMessage As String)
        Dim objPreview As EvraZo.Preview = Nothing
        Dim colShown As List(Of String) = RunForm(
            Sub()
                ' The Preview form is given its database and query and then shown modally;
                ' objOnDialog handles it once it opens.
                objPreview = New EvraZo.Preview With {.PreviewDB = NewDatabase(DBPWD), .Query = strQuery}
                objPreview.ShowDialog()
            End Sub,
            objOnDialog:=Sub(objDialog)
                             ' Any other dialog, such as that of an unhandled exception, is closed.
                             If TypeOf objDialog IsNot EvraZo.Preview Then
                                 objDialog.Close()
                                 Return
                             End If
                             ' Clicked after the timer's tick, so that the timer can close its message box.
                             objDialog.BeginInvoke(Sub()
                                                       Try
                                                           ' Finally closes the dialog even when the click
                                                           ' throws, so the modal ShowDialog call returns.
                                                           Find(Of Button)(objDialog, "Button1").PerformClick()
                                                       Finally
                                                           objDialog.Close()
                                                       End Try
                                                   End Sub)
                         End Sub)

        ' colShown holds just the one message box that the Button1 click raised.
        Assert.Equal({strMessage}, colShown)
    End Sub

    <Theory>
    <InlineData("wrong_pw", "select id from lookup_items", 1, "Unable to connect to the database using the given connection details. Please check the log file for more details.")>
    <InlineData(DBPWD, "select id from empty_items", 16, "Query returned zero rows. Please check the log file for more details.")>
    Public Sub EachFailureGivesItsMessage(ByVal strPassword As String, ByVal strQuery As String, ByVal lngErrorID As Long, ByVal strMessage As String)
        Dim objDB As EvraZo.Database = NewDatabase(strPassword)
        ' Connections are counted before and after, so a failing Preview must not leave a
        ' connection open.
        Dim intConnections As Integer = Connections()
        Dim colShown As List(Of String) = RunForm(
            Sub()
                Dim objPreview As New EvraZo.Preview With {.PreviewDB = objDB, .Query = strQuery}
                objPreview.ShowDialog()
            End Sub)

        ' ErrorID tells the failures apart: 1 for a refused login and 16 for a query with no rows.
        Assert.Equal(lngErrorID, objDB.ErrorID)
        Assert.Equal({strMessage}, colShown)
        Assert.Equal(intConnections, Connections())
    End Sub

End Class

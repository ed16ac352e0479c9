Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The editor's Database.Execute, which Preview and the list check run, on the PostgreSQL DSN
''' with a DPAPI-encrypted password.
''' </summary>
Public Class PreviewTests

    Public Sub New()
        Prepare()
    End Sub

    Private Function NewDatabase(ByVal strPassword As String) As EvraZo.Database
        Dim objDB As New EvraZo.Database
        objDB.DSN = DSN
        objDB.DBUID = DBUID
        objDB.DBPWD = New EvraZo.Encryption().Encrypt_DPAPI(strPassword)
        Return objDB
    End Function

    <Fact>
    Public Sub ExecuteGivesOneLinePerRow()
        Dim strText As String = NewDatabase(DBPWD).Execute("select id, name from lookup_items order by id", "|")

        Assert.Equal("1|A" & vbCrLf & "2|B & C" & vbCrLf & "3|  " & vbCrLf, strText)
    End Sub

    <Fact>
    Public Sub PreviewInTheEditorShowsTheRows()
        Dim strPreview As String = Nothing
        RunForm(
            Sub()
                Dim objForm As New EvraZo.ManageINI
                objForm.Show()
                Find(Of TabControl)(objForm, "TabControl1").SelectedIndex = 2
                Find(Of TextBox)(objForm, "txtDSN").Text = DSN
                Find(Of TextBox)(objForm, "txtUID").Text = DBUID
                Find(Of TextBox)(objForm, "txtPassword").Text = DBPWD
                Find(Of TextBox)(objForm, "txtQuery").Text = "select id, name from lookup_items order by id"
                Find(Of Button)(objForm, "btnPreview").PerformClick()
                objForm.Close()
            End Sub,
            objOnDialog:=Sub(objDialog)
                             strPreview = Find(Of TextBox)(objDialog, "txtPreview").Text
                             objDialog.Close()
                         End Sub)

        Assert.Equal("1|A" & vbCrLf & "2|B & C" & vbCrLf & "3|  " & vbCrLf, strPreview)
    End Sub

    <Fact>
    Public Sub DecryptShowsTheDecryptedPreview()
        Dim objPreview As EvraZo.Preview = Nothing
        Dim colShown As List(Of String) = RunForm(
            Sub()
                objPreview = New EvraZo.Preview With {.PreviewDB = NewDatabase(DBPWD), .Query = "select secret from secret_items"}
                objPreview.ShowDialog()
            End Sub,
            objOnDialog:=Sub(objDialog)
                             ' Clicked after the timer's tick, so that the timer can close its message box.
                             objDialog.BeginInvoke(Sub()
                                                       Find(Of Button)(objDialog, "Button1").PerformClick()
                                                       objDialog.Close()
                                                   End Sub)
                         End Sub)

        Assert.Equal({DBPWD}, colShown)
    End Sub

    <Theory>
    <InlineData("wrong_pw", "select id from lookup_items", 1, "Unable to connect to the database using the given connection details. Please check the log file for more details.")>
    <InlineData(DBPWD, "select id from empty_items", 16, "Query returned zero rows. Please check the log file for more details.")>
    Public Sub EachFailureGivesItsMessage(ByVal strPassword As String, ByVal strQuery As String, ByVal lngErrorID As Long, ByVal strMessage As String)
        Dim objDB As EvraZo.Database = NewDatabase(strPassword)
        Dim colShown As List(Of String) = RunForm(
            Sub()
                Dim objPreview As New EvraZo.Preview With {.PreviewDB = objDB, .Query = strQuery}
                objPreview.ShowDialog()
            End Sub)

        Assert.Equal(lngErrorID, objDB.ErrorID)
        Assert.Equal({strMessage}, colShown)
    End Sub

End Class

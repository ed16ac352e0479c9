' A form that runs a caller-supplied query against a caller-supplied Database when it loads and
' shows the returned text, passing "|" to Execute. If Execute throws, the database's error code
' picks a message, which is shown before the form closes. A second button reads the text box as
' DPAPI-protected Base64 and shows the decrypted text. Query and PreviewDB must both be set before
' the form is shown, because Load reads them.
Imports DataProtection

Public Class Preview

#Region " Declarations "

    ''' <summary>
    ''' Set only through PreviewDB; Load calls Execute on it and reads its ErrorID when Execute
    ''' fails.
    ''' </summary>
    Dim m_objDB As Database
    ''' <summary>
    ''' Set only through Query and passed unchanged to Execute when the form loads.
    ''' </summary>
    Dim m_strQuery As String

#End Region

#Region " Properties "

    Public Property Query() As String
        Get
            Return m_strQuery
        End Get
        Set(ByVal Value As String)
            m_strQuery = Value
        End Set
    End Property

    Public Property PreviewDB() As Database
        Get
            Return m_objDB
        End Get
        Set(ByVal Value As Database)
            m_objDB = Value
        End Set
    End Property

#End Region

#Region " Control Handlers "

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub Preview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strMsg As String

        Me.CenterToParent()
        Try
            ' Whatever string Execute returns replaces the text box contents, so Button1 later
            ' works on this result.
            Me.txtPreview.Text = Me.m_objDB.Execute(Me.m_strQuery, "|")
        Catch ex As Exception
            ' ErrorID is read only after Execute throws. Connection and OpenError both give the
            ' connection message.
            Select Case Me.m_objDB.ErrorID
                Case Database.DBErrors.Connection
                    strMsg = "Unable to connect to the database using the given connection details. Please check the log file for more details."
                Case Database.DBErrors.Executing
                    strMsg = "Error in executing the query. Please check the log file for more details."
                Case Database.DBErrors.NoColumns
                    strMsg = "Query returned zero columns. Please check the log file for more details."
                Case Database.DBErrors.NoRows
                    strMsg = "Query returned zero rows. Please check the log file for more details."
                Case Database.DBErrors.NoTables
                    strMsg = "Query returned zero tables. Please check the log file for more details."
                Case Database.DBErrors.OpenError
                    strMsg = "Unable to connect to the database using the given connection details. Please check the log file for more details."
                Case Database.DBErrors.Unknown
                    strMsg = "Unknow error occurred. Please check the log file for more details."
            End Select
            ' The message uses the form's caption as its title.
            MsgBox(strMsg, MsgBoxStyle.Information, Me.Text)
            ' The form closes on any failure, so an empty preview is never left open.
            Me.Close()
        End Try
    End Sub

#End Region

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            ' Button1 decrypts whatever the text box holds at click time, including text the user
            ' has edited.
            MsgBox(Decrypt_DPAPI(Me.txtPreview.Text))
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, Me.Text)
        End Try
    End Sub

    Public Function Decrypt_DPAPI(ByVal EncryptedValue As String) As String

        Dim objDP As New DataProtector(DataProtector.Store.USE_MACHINE_STORE)
        Try
            ' The whole text box must be one Base64 string protected under the machine store.
            ' Anything else throws, and the exception goes on to the caller. The bytes are read as
            ' UTF-8, as Encrypt_DPAPI writes them.
            Return (System.Text.Encoding.UTF8.GetString(objDP.Decrypt(System.Convert.FromBase64String(EncryptedValue), Nothing)))
        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its stack trace, so Button1_Click
            ' reports the original message.
            Throw
        End Try
    End Function

End Class

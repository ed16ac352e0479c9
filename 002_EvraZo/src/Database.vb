Imports System.Text
Imports System.Data.Odbc

Public Class Database
    'holds DSN name
    Private m_strDSN As String = String.Empty
    'holds user DSN login (temp.)
    Private m_strDBUID As String = String.Empty
    'holds user DSN paswd (temp)
    Private m_strDBPWD As String = String.Empty
    Private m_objErrorHandler As New Logger
    Private m_intErrorID As Long

    Enum DBErrors
        Connection = 1
        OpenError = 2
        Executing = 4
        NoTables = 8
        NoRows = 16
        NoColumns = 32
        Unknown = 64
    End Enum

    Public WriteOnly Property DSN() As String
        Set(ByVal Value As String)
            m_strDSN = Value
        End Set
    End Property
    Public WriteOnly Property DBUID() As String
        Set(ByVal Value As String)
            m_strDBUID = Value
        End Set
    End Property
    Public WriteOnly Property DBPWD() As String
        Set(ByVal Value As String)
            m_strDBPWD = Value
        End Set
    End Property

    Public ReadOnly Property ErrorID() As Long
        Get
            Return m_intErrorID
        End Get
    End Property

    ''' <summary>
    ''' Puts the stored login into ODBC form. Only the password is decrypted here, so DBPWD must
    ''' hold Encrypt_DPAPI output. Example: DSN "Lookups", UID "app" and a password of "pw" give
    ''' "DSN=Lookups;UID=app;PWD=pw".
    ''' </summary>
    Private Function BuildCnnString() As String
        Dim sb As New StringBuilder

        Try
            'build the connection string for the db
            sb.AppendFormat("DSN={0};", m_strDSN)
            sb.AppendFormat("UID={0};", m_strDBUID)
            ' An empty DBPWD goes through as "PWD=" with no DPAPI call.
            sb.AppendFormat("PWD={0}", Decrypt(m_strDBPWD))

            Return sb.ToString

        Catch ex As Exception
            Throw ex
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Turns the first result table into text with one line per row and the columns joined by
    ''' strDelimiter. On any failure it sets ErrorID, logs and rethrows. Example: columns ID,
    ''' Name, rows (1,A) and (2,B), delimiter "|" give "1|A" CrLf "2|B" followed by two spaces
    ''' and CrLf.
    ''' </summary>
    Public Function Execute(ByVal strSQL As String, ByVal strDelimiter As String) As String
        'this function gets data based on 'strSQL' and returns
        'the result with strDelimiter, creating a CSV result
        'or whatever delimeter was specified

        Dim cnn As OdbcConnection
        Dim adptr As New OdbcDataAdapter
        Dim ds As New DataSet
        Dim strReturnValue As String = String.Empty

        Try
            m_intErrorID = 0
            Dim intTableCount As Integer
            Dim intColCount As Integer
            Dim intLoopCounter As Integer
            Dim strColHdr, strColEndHdr As String
            Dim strLogMsg As String

            Try
                'open a connection to the db
                cnn = New OdbcConnection()
                cnn.ConnectionString = BuildCnnString()
                cnn.Open()

            Catch exDBConnect As OdbcException
                'could not open a connection to the client database
                m_intErrorID = DBErrors.Connection
                strLogMsg = "Error opening database connection."
                m_objErrorHandler.LogError(200, strLogMsg)
                Throw exDBConnect
            Catch ex As Exception
                Throw ex
            End Try
            ' The state check runs after the open attempt, so a connection that did not throw
            ' but is not open still gets an OpenError code.
            If cnn.State <> ConnectionState.Open Then
                'throw open error
                m_intErrorID = DBErrors.OpenError
                Throw New Exception("Unable to open database connection.")
            End If

            Try
                'execute the sql command
                adptr.SelectCommand = New OdbcCommand(strSQL, cnn)
                adptr.Fill(ds)
            Catch objOdbcException As OdbcException
                'there was an odbc error executing the sql statement
                m_intErrorID = DBErrors.Executing
                strLogMsg = String.Format("Error Executing SQL statement -OdbcException- {0}.", strSQL)
                m_objErrorHandler.LogError(201, strLogMsg)
                Throw objOdbcException
            Catch objException As Exception
                'there was a regular error executing sql statement
                m_intErrorID = DBErrors.Executing
                strLogMsg = String.Format("Error Executing SQL statement -Exception- {0}.", strSQL)
                m_objErrorHandler.LogError(201, strLogMsg)
                Throw objException
            End Try
            ' The conversion works by string replacement on the DataSet's XML form rather than
            ' by reading the rows.
            strReturnValue = ds.GetXml
            'Get rid of Carrage Returns line Feeds
            strReturnValue = strReturnValue.Replace(Environment.NewLine, "")

            ' Each check sets its specific code before throwing, so the outer handler keeps
            ' that code instead of Unknown.
            intTableCount = ds.Tables.Count
            If intTableCount = 0 Then
                'bail - there is nothing to do - return an error no table returned
                m_intErrorID = DBErrors.NoTables
                Throw New Exception("Execution returned zero tables.")
            End If

            intColCount = ds.Tables(0).Columns.Count
            If intColCount = 0 Then
                'bail - there is nothing to do - return an error no column returned
                m_intErrorID = DBErrors.NoColumns
                Throw New Exception("Execution returned zero columns.")
            End If

            If ds.Tables(0).Rows.Count = 0 Then
                'no data is returned! this sql statement blank then
                'gotta catch it here!
                m_intErrorID = DBErrors.NoRows
                Throw New Exception("SQL query returned zero rows.")
            End If
            ' A DBNull value has no element in the XML and an empty one is written "<name />",
            ' so each row gets both tags of every column, in column order, before they go.
            Dim doc As New Xml.XmlDocument
            doc.PreserveWhitespace = True
            doc.LoadXml(strReturnValue)
            For Each nRow As Xml.XmlNode In doc.DocumentElement.SelectNodes("Table")
                Dim nColumn As Xml.XmlElement = Nothing
                For intLoopCounter = 0 To intColCount - 1
                    strColHdr = Xml.XmlConvert.EncodeLocalName(ds.Tables(0).Columns(intLoopCounter).ColumnName)
                    If nRow(strColHdr) Is Nothing Then nRow.InsertAfter(doc.CreateElement(strColHdr), nColumn)
                    nColumn = nRow(strColHdr)
                    nColumn.IsEmpty = False
                Next
            Next
            strReturnValue = doc.OuterXml

            'chop off the column header start and ends 
            'leaves us with just the values and the specified delimeter
            For intLoopCounter = 0 To intColCount - 1
                ' The XML names a column as XmlConvert encodes it, so a space becomes "_x0020_".
                strColHdr = "<" & Xml.XmlConvert.EncodeLocalName(ds.Tables(0).Columns(intLoopCounter).ColumnName) & ">"
                strColEndHdr = "</" & Xml.XmlConvert.EncodeLocalName(ds.Tables(0).Columns(intLoopCounter).ColumnName) & ">"
                strReturnValue = strReturnValue.Replace(strColHdr, "")
                ' The last column's end tag becomes nothing, so rows carry no trailing
                ' delimiter.
                If intLoopCounter < intColCount - 1 Then
                    strReturnValue = strReturnValue.Replace(strColEndHdr, strDelimiter)
                Else
                    strReturnValue = strReturnValue.Replace(strColEndHdr, "")
                End If

            Next

            ' The forms with spaces go first so the indentation goes with the tag. The bare
            ' forms then catch what remains, such as the last row's tag before the closing
            ' NewDataSet tag.
            strReturnValue = strReturnValue.Replace("<Table>    ", "")
            strReturnValue = strReturnValue.Replace("<Table>", "")
            strReturnValue = strReturnValue.Replace("  </Table>  ", vbCrLf)
            strReturnValue = strReturnValue.Replace("</Table>", vbCrLf)


            strReturnValue = strReturnValue.Replace("<NewDataSet>  ", "")
            strReturnValue = strReturnValue.Replace("<NewDataSet>", "")
            strReturnValue = strReturnValue.Replace("</NewDataSet>", "")
            ' The indentation that follows each delimiter is removed.
            strReturnValue = strReturnValue.Replace(strDelimiter & "    ", strDelimiter)
            ' Unescaping comes after all tag removal, so escaped text inside a value is never
            ' taken for a tag.
            strReturnValue = strReturnValue.Replace("&lt;", "<")
            strReturnValue = strReturnValue.Replace("&gt;", ">")
            strReturnValue = strReturnValue.Replace("&amp;", "&")

            cnn.Close()

            Return strReturnValue

        Catch ex As Exception
            ' Unknown is used only when no earlier step recorded a code.
            If m_intErrorID = 0 Then m_intErrorID = DBErrors.Unknown
            ' Every failure is logged again here under 299, on top of any 200 or 201 entry.
            m_objErrorHandler.LogError(299, ex.ToString)
            Throw ex

        Finally
            If Not cnn Is Nothing Then cnn.Close()
            adptr = Nothing
            ds = Nothing
            cnn = Nothing
        End Try

    End Function

    ''' <summary>
    ''' On failure it shows a message, logs 503 and returns Nothing instead of throwing.
    ''' </summary>
    Private Function Encrypt(ByVal strValue As String) As String
        Dim strReturnValue As String

        Dim objEncrypt As Encryption

        Try
            objEncrypt = New Encryption
            strReturnValue = objEncrypt.Encrypt_DPAPI(strValue)

        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information)
            m_objErrorHandler.LogError(503, ex.ToString)
        Finally
            objEncrypt = Nothing
        End Try
        Return strReturnValue
    End Function

    ''' <summary>
    ''' An empty value returns "" without calling DPAPI. On failure it shows a message, logs 502
    ''' and returns Nothing, which BuildCnnString writes as an empty password.
    ''' </summary>
    Private Function Decrypt(ByVal strValue As String) As String
        Dim strReturnValue As String
        Dim objEncrypt As Encryption

        'check that the password is not null
        'if it is then just return empty string
        'else try to decrypt it 
        Try
            If strValue.Length = 0 Then
                strReturnValue = ""
                Return strReturnValue
            End If

            objEncrypt = New Encryption
            strReturnValue = objEncrypt.Decrypt_DPAPI(strValue)
        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.Information)
            m_objErrorHandler.LogError(502, ex.ToString)
        Finally
            objEncrypt = Nothing
        End Try

        Return strReturnValue
    End Function
End Class

' Records an error in three ways, one after another: it appends a line to ManageINI.log beside the
' executable, writes an Error entry to the Windows event log, and posts an XML notice over HTTP to
' a URL read from an INI file in the same folder. LogError runs the private methods in that order.
' eMail reads its settings again on every call and uses BuildEMailXML to build the payload.
' NextRunTime only stores a value for callers.
Imports System
Imports System.IO
Imports System.Diagnostics
Imports DataProtection
Imports System.Net
Imports System.Text
Imports System.Xml
Public Class Logger

    Private m_lngNextRunTime As Long

    ''' <summary>
    ''' Appends a dated "(code) message" line to ManageINI.log in the program's folder, writes it
    ''' to the event log and sends it as an error notice. Called from Catch blocks, so nothing
    ''' that fails here is thrown back.
    ''' </summary>
    Public Function LogError(ByVal intErrorCode As Integer, ByVal strMessage As String) As Boolean
        Dim strFolder As String = AppDomain.CurrentDomain.BaseDirectory()
        Dim strText As String = "(" & intErrorCode & ") " & strMessage
        Dim objWriter As StreamWriter = Nothing

        Try
            ' If the folder check returns False, the file step is skipped but the event log entry
            ' and the notice still go out. A failure while opening or writing the file skips both
            ' of them, because control jumps straight to the Catch.
            If CheckIfFolderExits(strFolder) Then
                objWriter = New StreamWriter(strFolder & "\ManageINI.log", True)
                objWriter.WriteLine(DateTime.Now.ToString & " -- " & strText)
            End If
            LogEvent(strText)
            ' The return value comes only from eMail. If eMail throws, the Catch leaves the result
            ' at its default False.
            LogError = eMail(1, strText)
        Catch ex As Exception
            'do not throw, the caller is already handling an error
        Finally
            ' Closing here flushes the appended line and releases the file even when LogEvent or
            ' eMail fails.
            If Not objWriter Is Nothing Then objWriter.Close()
            objWriter = Nothing
        End Try

    End Function

    Private Function LogEvent(ByVal strMessage As String) As Boolean


        'init log to NT Application Log
        Dim objLog As New EventLog()
        Try
            Dim strApp As String = AppDomain.CurrentDomain.FriendlyName
            Dim strSource As String = strApp
            Dim strLog As String = strApp & " " & "Log"
            ' Creating a source usually needs administrative rights; if that fails, the Catch
            ' returns False and no entry is written. For example, a FriendlyName of App.exe gives
            ' source App.exe in a log named App.exe Log.
            If EventLog.SourceExists(strSource) = False Then
                'create source
                EventLog.CreateEventSource(strSource, strLog)
            End If

            objLog.Source = strSource
            objLog.WriteEntry(strSource, DateTime.Now.ToString & vbCrLf & strMessage, EventLogEntryType.Error)
            objLog.Close()
            LogEvent = True
        Catch ex As Exception
            'do not log, just return
        Finally
            objLog = Nothing
        End Try

    End Function

    Private Function CheckIfFolderExits(ByVal strFolderPath As String) As Boolean

        'init folder object
        Dim objFolder As New DirectoryInfo(strFolderPath)
        Try
            CheckIfFolderExits = objFolder.Exists
        Catch ex As Exception
            ' A failure while reading Exists is reported to the event log instead, and the
            ' function returns its default False.
            LogEvent("Error in executing CheckIfFolderExits. strFolderPath=" & strFolderPath & " " & vbCrLf & ex.ToString)

            'do not throw, just return false
        Finally
            objFolder = Nothing
        End Try


    End Function

    Private Function eMail(ByVal intLevel As Int16, ByVal strMessage As String) As Boolean
        Dim strINIPath As String = AppDomain.CurrentDomain.BaseDirectory()

        Dim intEmailLevel As Int16
        Dim strEMailURL, strToAddress, strCCAddress, strSubject As String
        strSubject = String.Empty
        Dim strxml As String
        Dim stream As Stream, bytes() As Byte
        Dim httpReq As HttpWebRequest, httpResp As HttpWebResponse
        Try
            strINIPath = strINIPath & "\TaldeTra.ini"
            Dim objIni As New IniFile(strINIPath)
            intEmailLevel = objIni.GetInteger("E-mail", "Level", 0)
            ' Only level 0 (status) messages are held back by the configured Level. LogError
            ' passes 1, so errors are posted even when Level is 0 or missing.
            If intLevel = 0 And intEmailLevel = 0 Then
                'nothing to send
                objIni = Nothing
                Return True
            End If
            strEMailURL = objIni.GetString("E-mail", "url", "")
            strToAddress = objIni.GetString("E-mail", "customer_address", "")
            strCCAddress = "" 'leave as is in order to keep same format for .xml

            'set email subject based on level
            Select Case intLevel
                Case 0
                    strSubject = "MELBETIX Client List Sync: - Status"
                Case 1
                    strSubject = "MELBETIX Client List Sync: - Error"
                Case Else
                    strSubject = "MELBETIX Client List Sync: - {Unknown}"
            End Select
            'email
            strxml = BuildEMailXML(strToAddress, strCCAddress, strSubject, strMessage)
            ' ASCII encoding replaces characters outside ASCII with question marks. ContentLength
            ' must match this byte count, not the string length.
            bytes = Encoding.ASCII.GetBytes(strxml)
            httpReq = CType(WebRequest.Create(strEMailURL), HttpWebRequest)
            httpReq.ContentType = "application/x-www-form-urlencoded"
            httpReq.ContentLength = bytes.Length
            httpReq.AllowAutoRedirect = False
            httpReq.Method = "POST"
            stream = httpReq.GetRequestStream
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            'parse stream
            httpResp = CType(httpReq.GetResponse(), HttpWebResponse)

            Dim strResponse As String = New StreamReader(httpResp.GetResponseStream).ReadToEnd
            httpResp.Close()

            ' An empty reply body means success. Any non-blank text is treated as a failure and
            ' put into the thrown exception.
            If strResponse.Trim.Length > 0 Then
                Throw New Exception("Error emailing " & strResponse)
            End If

            eMail = True

        Catch ex As Exception
            ' Failures go back to the caller; when the caller is LogError, they are swallowed
            ' there.
            Throw ex
        Finally
            stream = Nothing
            bytes = Nothing
            httpReq = Nothing
            httpResp = Nothing
        End Try
    End Function

    Private Function BuildEMailXML(ByVal strToAddress As String, ByVal strCCAddress As String, ByVal strSubject As String, ByVal strBody As String) As String
        'builds xml string

        Dim xDoc As New XmlDocument
        Dim xNode As XmlElement

        Dim strDefaultXML As String = "<client_list_email>" & _
        "<to_address/>" & _
        "<cc_address/>" & _
        "<message_subject/>" & _
        "<message_body/>" & _
        "</client_list_email>"

        Try
            xDoc.Load(New IO.StringReader(strDefaultXML))

            xNode = CType(xDoc.SelectSingleNode("/client_list_email/to_address"), XmlElement)
            ' InnerText escapes characters such as < and &, so message text cannot change the
            ' element structure.
            xNode.InnerText = strToAddress

            xNode = CType(xDoc.SelectSingleNode("/client_list_email/cc_address"), XmlElement)
            xNode.InnerText = strCCAddress

            xNode = CType(xDoc.SelectSingleNode("/client_list_email/message_subject"), XmlElement)
            xNode.InnerText = strSubject

            xNode = CType(xDoc.SelectSingleNode("/client_list_email/message_body"), XmlElement)
            xNode.InnerText = strBody


            ' The template has no XML declaration, so the result is just the filled elements as
            ' one string.
            Return xDoc.InnerXml

        Catch ex As Exception
            Throw ex
        Finally
            xDoc = Nothing
            xNode = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Stored as a Long with no conversion or range check.
    ''' </summary>
    Public Property NextRunTime() As Long
        Get
            Return m_lngNextRunTime
        End Get
        Set(ByVal Value As Long)
            m_lngNextRunTime = Value
        End Set
    End Property

End Class

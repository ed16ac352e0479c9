Option Strict On
Option Explicit On

Imports System.Xml
Imports System.Net
Imports System.IO
''' <summary>
''' Writes status messages to a log file, optionally to the Windows event log, and posts each
''' message as an e-mail request. The IniFile must be assigned through objIniFile before LogStatus
''' is called, because every path reads its settings from it.
''' </summary>
Public Class Logger
    Private m_objIniFile As IniFile
    Private m_strDrawerID As String = String.Empty
    Private m_strListID As String = String.Empty

    ''' <summary>
    ''' NextRunTime is only stored and returned here; nothing in this class reads it.
    ''' </summary>
    Private m_lngNextRunTime As Long

    Public WriteOnly Property objIniFile() As IniFile
        Set(ByVal value As IniFile)
            m_objIniFile = value
        End Set
    End Property
    Public WriteOnly Property DrawerID() As String
        Set(ByVal value As String)
            m_strDrawerID = value
        End Set
    End Property
    Public WriteOnly Property ListID() As String
        Set(ByVal value As String)
            m_strListID = value
        End Set
    End Property
    Public Property NextRunTime() As Long
        Get
            Return m_lngNextRunTime
        End Get
        Set(ByVal value As Long)
            m_lngNextRunTime = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True once the file write, the optional event log entry and the e-mail post have all
    ''' finished. Any failure in them, including the e-mail post, is rethrown wrapped in a new
    ''' Exception whose message carries the original exception text.
    ''' </summary>
    Public Function LogStatus(ByVal strMessage As String, ByVal blnWriteInEventLog As Boolean, ByVal blnSuccess As Boolean) As Boolean
        Dim objStreamWriter As StreamWriter = Nothing

        Try

            ' Opens the file in append mode, so earlier entries are kept; the file is created if
            ' it is missing.
            objStreamWriter = New StreamWriter(m_objIniFile.LogFolder & "\MELBETIXSync.log", True)

            Dim StrToPrint As String
            StrToPrint = DateTime.Now.ToString() & " -- " & strMessage

            'if it needs to be logged then log else skip - this does not affect any logging of the keyword status file
            If m_objIniFile.DEBUGLevel > 0 Then
                objStreamWriter.WriteLine(StrToPrint)
                objStreamWriter.Flush()
            End If
            objStreamWriter.Close()

            ' The event log receives the timestamped text, while the e-mail body receives only the
            ' bare message.
            If blnWriteInEventLog Then LogEvent(StrToPrint)
            SendNewEmail(strMessage, blnSuccess)
            Return True

        Catch Ex As Exception
            Throw New Exception("Error logging to file. " & Ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Uses the application domain's friendly name as the event source: for a domain named
    ''' "Sync.exe" the source is "Sync.exe" and the log is "Sync.exe Log". Any error lands in the
    ''' empty Catch, so the function then returns its default False.
    ''' </summary>
    Private Function LogEvent(ByVal strMessage As String) As Boolean
        Dim objEventLog As EventLog = New EventLog

        Try
            Dim strFriendlyName As String
            Dim strSource As String
            Dim strLogName As String

            strFriendlyName = AppDomain.CurrentDomain.FriendlyName
            strSource = strFriendlyName
            strLogName = strFriendlyName & " " & "Log"

            ' Creating a source usually needs administrative rights; if it fails, control jumps to
            ' the empty Catch and no entry is written.
            If Not EventLog.SourceExists(strSource) Then EventLog.CreateEventSource(strSource, strLogName)

            objEventLog.Source = strSource
            ' The entry is written through the shared WriteEntry using the source name, always as
            ' type Error, even for success messages.
            EventLog.WriteEntry(strSource, DateTime.Now.ToString & ControlChars.NewLine & strMessage, EventLogEntryType.Error)
            objEventLog.Close()

            Return True
        Catch ex As Exception

        Finally
            objEventLog = Nothing
        End Try

    End Function

    ''' <summary>
    ''' DirectoryInfo.Exists returns False rather than throwing when the path is missing or cannot
    ''' be accessed.
    ''' </summary>
    Private Function CheckIfFolderExits(ByVal strFolderPath As String) As Boolean
        Dim objDirectoryInfo As IO.DirectoryInfo = New IO.DirectoryInfo(strFolderPath)
        Try
            Return objDirectoryInfo.Exists
        Catch ex As Exception
            LogEvent("Error in executing CheckIfFolderExits. strFolderPath=" & strFolderPath & " " & ControlChars.NewLine & ex.ToString)
        Finally
            objDirectoryInfo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' blnSuccess only chooses the subject line. The service is expected to reply with an empty
    ''' body; any reply text that is not blank is thrown as an error.
    ''' </summary>
    Private Function SendNewEmail(ByVal strMessage As String, ByVal blnSuccess As Boolean) As Boolean
        Dim strXML As String
        Dim strSubjectTxt As String
        Try
            'build xml for e-mail
            If blnSuccess Then
                strSubjectTxt = "MELBETIX Lookup List Sync success"
            Else
                strSubjectTxt = "MELBETIX Lookup List Sync Error"
            End If
            strXML = BuildEMailXML(m_objIniFile.CustomerEmail, "", strSubjectTxt, strMessage, m_objIniFile.MELBETIXUserName, m_objIniFile.MELBETIXPassword)

            'now post data to web site
            Try
                Dim objPost As HttpWebRequest = CType(HttpWebRequest.Create(m_objIniFile.EmailUrl), HttpWebRequest)
                objPost.Method = "POST"
                Dim myWriter As New StreamWriter(objPost.GetRequestStream)
                myWriter.Write(strXML)
                myWriter.Close()

                'send request and get response
                objPost.GetRequestStream.Close()
                Dim objResponse As HttpWebResponse
                objResponse = CType(objPost.GetResponse, HttpWebResponse)
                Dim objReader As New StreamReader(objResponse.GetResponseStream)
                'get return
                strXML = objReader.ReadToEnd
                objResponse.Close()
            Catch ex As Exception
                Throw ex
            End Try
            ' A reply made up only of whitespace trims to length 0 and counts as success.
            If strXML.Trim.Length > 0 Then Throw New Exception("Error emailing " & strXML)

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fills a fixed template by XPath. InnerText escapes characters such as &lt; and &amp;, so
    ''' message text cannot break the XML structure. The CC recipient is set even when it is empty,
    ''' which leaves an empty element. The bcc and importance elements keep their template values.
    ''' </summary>
    Private Function BuildEMailXML(ByVal strToAddress As String, ByVal strCCAddress As String, ByVal strSubject As String, ByVal strBody As String, ByVal strUID As String, ByVal strPWD As String) As String
        Dim xmlDoc As XmlDocument = New XmlDocument
        Dim xmlElemA As XmlElement
        Dim strXML As String

        ' Each SelectSingleNode path below must match an element in this template; otherwise CType
        ' yields Nothing and setting InnerText throws.
        strXML = "<mail><uid/><pwd/><to><recipient/></to><cc><recipient/></cc><bcc><recipient/></bcc><from/><subject/><body format='1'/><importance>1</importance></mail>"
        Try
            xmlDoc.Load(New StringReader(strXML))
            xmlElemA = CType(xmlDoc.SelectSingleNode("/mail/to/recipient"), XmlElement)
            xmlElemA.InnerText = strToAddress
            xmlElemA = CType(xmlDoc.SelectSingleNode("/mail/cc/recipient"), XmlElement)
            xmlElemA.InnerText = strCCAddress
            xmlElemA = CType(xmlDoc.SelectSingleNode("/mail/subject"), XmlElement)
            xmlElemA.InnerText = strSubject
            xmlElemA = CType(xmlDoc.SelectSingleNode("/mail/from"), XmlElement)
            xmlElemA.InnerText = "no-reply@cyvavio.com"
            xmlElemA = CType(xmlDoc.SelectSingleNode("/mail/body"), XmlElement)
            xmlElemA.InnerText = strBody
            xmlElemA = CType(xmlDoc.SelectSingleNode("/mail/uid"), XmlElement)
            xmlElemA.InnerText = strUID
            xmlElemA = CType(xmlDoc.SelectSingleNode("/mail/pwd"), XmlElement)
            xmlElemA.InnerText = strPWD
            ' The template has no XML declaration, so InnerXml returns just the mail element and
            ' its contents.
            BuildEMailXML = xmlDoc.InnerXml
        Catch ex As Exception
            Throw ex
        Finally
            xmlDoc = Nothing
            xmlElemA = Nothing
        End Try
    End Function
End Class

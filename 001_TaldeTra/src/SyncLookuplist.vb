Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Partial Public Class SyncLookuplist
    Inherits System.ServiceProcess.ServiceBase

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tmrSyncLookuplist As System.Timers.Timer
    Private m_objLogger As New Logger

    Private m_dtNextRunTime As DateTime
    Private m_dtTodayDate As DateTime

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'UserService overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'The main entry point for the process
    <MTAThread()> _
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New SyncLookuplist}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tmrSyncLookuplist = New System.Timers.Timer
        CType(Me.tmrSyncLookuplist, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'tmrSyncLookuplist
        '
        Me.tmrSyncLookuplist.Enabled = True
        Me.tmrSyncLookuplist.Interval = 30000
        '
        'SyncLookuplist
        '
        Me.ServiceName = "SyncLookuplist"
        CType(Me.tmrSyncLookuplist, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. This method should set things
        ' in motion so your service can do its work.
        tmrSyncLookuplist.Enabled = True

    End Sub

    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        tmrSyncLookuplist.Enabled = False
    End Sub

    Private Sub tmrSyncLookuplist_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrSyncLookuplist.Elapsed
        Dim sbLogText As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim objIniFile As IniFile

        Try
            tmrSyncLookuplist.Enabled = False
            objIniFile = New IniFile(AppDomain.CurrentDomain.BaseDirectory & "\TaldeTra.ini")
            m_objLogger.objIniFile = objIniFile
            m_objLogger.LogStatus(sbLogText.Append("*"c, 50).ToString, False, False)
            m_objLogger.LogStatus("Starting interval", False, False)
            m_objLogger.LogStatus("Getting configuration settings", False, False)

            If Not objIniFile.IsValid Then Throw New Exception(objIniFile.ValidationError)

            'check day
            'if the service has started, get new URL's
            If m_dtTodayDate = DateTime.MinValue Then
                m_dtTodayDate = Now()
                SyncNewURL(objIniFile)
            ElseIf m_dtTodayDate.Date <> Now().Date Then
                'day is different, get new URL's
                m_dtTodayDate = Now()
                SyncNewURL(objIniFile)
            End If

            If IsInInterval(objIniFile) Then
                ProcessClientSync(objIniFile)
            End If

        Catch ex As Exception
            m_objLogger.LogStatus("(" & 100 & ") " & ex.ToString, True, False)
        Finally
            'determined the interval to next run
            tmrSyncLookuplist.Interval = SleepDuration(objIniFile)
            m_objLogger.LogStatus("Interval complete - Sleeping for " & Convert.ToString(tmrSyncLookuplist.Interval / 60000) & " minutes", False, False)
            m_objLogger.LogStatus(sbLogText.ToString, False, False)
            objIniFile = Nothing
            sbLogText = Nothing
            tmrSyncLookuplist.Enabled = True
        End Try

    End Sub

    Private Function SleepDuration(ByRef objIniFile As IniFile) As Long
        'calculate the sleep time based on the current time and interval time passed through the ini file
        'if interval time is passed as 0 then the duration is until the next start time of the next dat
        Try
            Dim intStartHour As Int16 = Convert.ToInt16(Left(objIniFile.StartTime, 2))
            Dim intStartMin As Int16 = Convert.ToInt16(Right(objIniFile.StartTime, 2))
            Dim intEndHour As Int16 = Convert.ToInt16(Left(objIniFile.EndTime, 2))
            Dim intEndMin As Int16 = Convert.ToInt16(Right(objIniFile.EndTime, 2))

            Dim dtStartTime As DateTime = DateTime.Today.AddHours(intStartHour).AddMinutes(intStartMin)
            Dim dtEndTime As DateTime = DateTime.Today.AddHours(intEndHour).AddMinutes(intEndMin)

            Dim dtCurrentTime As DateTime = DateTime.Now()

            'make the current time ends in 00.00 seconds
            dtCurrentTime = dtCurrentTime.AddSeconds(dtCurrentTime.Second * -1)

            'if end time is less than start time then add a day to the end
            If intEndHour < intStartHour Then
                If dtStartTime > dtCurrentTime Then
                    dtStartTime = dtStartTime.AddDays(-1)
                Else
                    dtEndTime = dtEndTime.AddDays(1)
                End If
            ElseIf intEndHour = intStartHour And intEndMin < intStartMin Then
                If dtStartTime > dtCurrentTime Then
                    dtStartTime = dtStartTime.AddDays(-1)
                Else
                    dtEndTime = dtEndTime.AddDays(1)
                End If
            End If

            'if the interval is not construed yet then sleep until the start time of the next day - shouldnt happen
            If objIniFile.Interval = 0 Then
                SleepDuration = DateDiff(DateInterval.Minute, dtCurrentTime, dtStartTime.AddDays(1))
            Else
                'start checking the timings after interval secs
                dtCurrentTime = dtCurrentTime.AddMinutes(objIniFile.Interval)
                If dtCurrentTime >= dtStartTime And dtCurrentTime <= dtEndTime Then
                    'still inside start and end times
                    SleepDuration = objIniFile.Interval
                ElseIf dtCurrentTime < dtEndTime Then
                    'within the end date and start date and time
                    SleepDuration = DateDiff(DateInterval.Minute, dtCurrentTime, dtStartTime) + objIniFile.Interval + 1
                Else
                    'change of day, sleep time is until the next day and 1 minute for interval
                    SleepDuration = DateDiff(DateInterval.Minute, dtCurrentTime, DateAdd(DateInterval.Day, 1, dtStartTime)) + objIniFile.Interval + 1
                End If

            End If
            'convert to minutes
            SleepDuration = SleepDuration * 60000

        Catch ex As Exception
            SleepDuration = 30000
        End Try


    End Function

    Private Function IsInInterval(ByRef objIniFile As IniFile) As Boolean

        Dim intStartHour As Int16 = Convert.ToInt16(Left(objIniFile.StartTime, 2))
        Dim intStartMin As Int16 = Convert.ToInt16(Right(objIniFile.StartTime, 2))
        Dim intEndHour As Int16 = Convert.ToInt16(Left(objIniFile.EndTime, 2))
        Dim intEndMin As Int16 = Convert.ToInt16(Right(objIniFile.EndTime, 2))

        Dim dtStartTime As DateTime = DateTime.Today.AddHours(intStartHour).AddMinutes(intStartMin)
        Dim dtEndTime As DateTime = DateTime.Today.AddHours(intEndHour).AddMinutes(intEndMin)

        Dim dtCurrentTime As DateTime = DateTime.Now()

        'if end time is less than start time then add a day to the end
        If intEndHour < intStartHour Then
            'if the start time is more than the current time, then go back a day
            If dtStartTime > dtCurrentTime Then
                dtStartTime = dtStartTime.AddDays(-1)
            Else
                dtEndTime = dtEndTime.AddDays(1)
            End If
        ElseIf intEndHour = intStartHour And intEndMin < intStartMin Then
            If dtStartTime > dtCurrentTime Then
                dtStartTime = dtStartTime.AddDays(-1)
            Else
                dtEndTime = dtEndTime.AddDays(1)
            End If
        End If

        If dtCurrentTime >= dtStartTime And dtCurrentTime <= dtEndTime Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Function ProcessClientSync(ByRef objIniFile As IniFile) As Boolean
        Dim objList As MELBETIXList
        Dim objListC As Collection
        Dim objDB As Database
        Dim strList As String, strListXML As String

        Dim strError As String
        Try

            objListC = objIniFile.MELBETIXLists

            For Each objList In objListC
                m_objLogger.DrawerID = objList.MELBETIXDrawerId
                m_objLogger.ListID = CType(objList.MELBETIXListId, String)
                m_objLogger.LogStatus("Processing list " & CType(objList.MELBETIXListId, String), False, False)
                'execute list query
                objDB = New Database

                objDB.DSN = objList.DataSource
                objDB.DBUID = objList.DBUserName
                objDB.DBPWD = objList.DBPassword
                strList = objDB.Execute(objList.DBQuery, objIniFile.Delimiter)

                If objIniFile.ZipFiles Then strList = ZipFile(strList, objIniFile.ZipFolder)

                'build list xml
                Try
                    strListXML = BuildNewXML(objIniFile, objList.MELBETIXDrawerId, CType(objList.MELBETIXListId, String), strList)
                Catch ex As Exception
                    strError = String.Format("Error building list xml. {0}", ex.ToString)
                    m_objLogger.LogStatus("("c & 300 & ") " & strError, True, False)
                    'write error and stop
                    Exit For
                End Try

                'send xml 
                Try
                    Dim objPost As HttpWebRequest = HttpWebRequest.Create(objIniFile.MELBETIXListUrl)
                    objPost.Method = "POST"
                    Dim myWriter As New StreamWriter(objPost.GetRequestStream)
                    myWriter.Write(strListXML)
                    myWriter.Close()

                    'send request and get response
                    objPost.GetRequestStream.Close()
                    Dim objResponse As HttpWebResponse
                    objResponse = objPost.GetResponse
                    Dim objReader As New StreamReader(objResponse.GetResponseStream)

                    Dim strResponse As String = objReader.ReadToEnd
                    objResponse.Close()
                    ProcessAcknowledgement(objList, strResponse, objIniFile.EmailLevel)
                Catch ex As Exception
                    strError = String.Format("Error sending list xml. {0}", ex.ToString)
                    m_objLogger.LogStatus("("c & 301 & ") " & strError, True, False)
                    'write error and stop
                    Exit For
                Finally
                    strListXML = Nothing
                End Try

                objDB = Nothing
            Next

            Return True

        Catch ex As Exception
            strError = String.Format("Error in ProcessClientSync. {0}", ex.ToString)
            m_objLogger.LogStatus("("c & 399 & ") " & strError, True, False)
        Finally
            objListC = Nothing
            strListXML = Nothing
            objDB = Nothing
            objList = Nothing

        End Try

    End Function

    Private Function BuildNewXML(ByRef objIniFile As IniFile, ByVal strDrawerID As String, ByVal strListID As String, ByVal strList As String) As String
        Dim sbXML As StringBuilder = New StringBuilder
        Try
            strList = strList.TrimStart()
            ''create and load file
            'write to file

            Dim strPath As String = AppDomain.CurrentDomain.BaseDirectory & "\" & strDrawerID & "-" & strListID & ".txt"

            Dim iFileNum As Integer = FreeFile()
            FileOpen(iFileNum, strPath, OpenMode.Output)
            PrintLine(iFileNum, strList)
            FileClose(iFileNum)

            '' Now read the file and place it in a byte array.
            iFileNum = FreeFile()
            FileOpen(iFileNum, strPath, OpenMode.Binary, OpenAccess.Read)

            Dim iFileLen As Long
            iFileLen = FileLen(strPath)

            Dim arrBytes(iFileLen - 1) As Byte
            FileGet(iFileNum, arrBytes)
            FileClose(iFileNum)

            ' utf-8 encoding
            Dim utf8Array As Byte() = Encoding.UTF8.GetBytes(strList)

            'base64 string
            Dim myBase64String As String = Convert.ToBase64String(utf8Array)

            'datatypes namespace of the dt attribute
            Dim dataTypesNamespace As XNamespace = "urn:schemas-microsoft-com:datatypes"

            ' list XML

            Dim listXML As XElement

            If objIniFile.ZipFiles Then
                listXML = _
                New XElement("list", strList)
            Else
                listXML = _
                New XElement("list", myBase64String)
            End If
            listXML.SetAttributeValue(dataTypesNamespace + "dt", "bin.base64")

            Dim docX As XElement = _
            New XElement("lookup_list", _
                         New XAttribute(XNamespace.Xmlns + "dt", "urn:schemas-microsoft-com:datatypes"), _
                         New XElement("uid", objIniFile.MELBETIXUserName), _
                         New XElement("pwd", objIniFile.MELBETIXPassword), _
                         New XElement("drawer_id", strDrawerID), _
                         New XElement("list_id", strListID), _
                         New XElement("zip", IIf(objIniFile.ZipFiles, 1, 0)), _
                         listXML)
            sbXML.Append(docX.ToString)


        Catch ex As Exception
            Throw ex
        End Try
        Return sbXML.ToString
    End Function


    Private Function ZipFile(ByVal strList As String, ByVal strZipFolder As String) As String
        'write the list into a zip archive in the zip folder and return the archive as base64
        Dim strZipPath As String = strZipFolder & "\lookup_list.zip"
        Try
            Using objArchive As New Compression.ZipArchive(New FileStream(strZipPath, FileMode.Create), Compression.ZipArchiveMode.Create)
                Using objWriter As New StreamWriter(objArchive.CreateEntry("lookup_list.txt").Open, New UTF8Encoding(False))
                    objWriter.Write(strList)
                End Using
            End Using
            ZipFile = ReadZipFile(strZipPath)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function ReadZipFile(ByVal strFileName As String) As String
        Dim myFile As System.IO.FileStream
        Try
            myFile = New System.IO.FileStream(strFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim binaryData(myFile.Length - 1) As Byte
            myFile.Read(binaryData, 0, binaryData.Length)
            myFile.Close()
            ReadZipFile = Convert.ToBase64String(binaryData, 0, binaryData.Length)
        Catch ex As Exception
            Throw ex
        Finally
            myFile = Nothing
        End Try

    End Function
    Private Function ProcessAcknowledgement(ByRef objList As MELBETIXList, ByVal strXML As String, ByVal strEmailLevel As String) As Boolean
        Dim xmlDoc As New XmlDocument
        Dim xmlNode As XmlNode, xmlLookupList As XmlNode
        Dim lngResult As Long
        Dim strMessage As String = String.Empty
        Try
            With xmlDoc
                .LoadXml(strXML)

                xmlLookupList = .SelectSingleNode("/lookup_list")
                If xmlLookupList Is Nothing Then
                    m_objLogger.LogStatus("(" & 120 & ") " & "Response message did not have the node '/lookup_list[@status]'" & ControlChars.NewLine & "XML" & strXML, True, False)
                    Exit Function
                End If
                xmlNode = .SelectSingleNode("/lookup_list/message")
                If xmlNode Is Nothing Then
                    m_objLogger.LogStatus("(" & 121 & ") " & "Response message did not have the node '/lookup_list/message'" & ControlChars.NewLine & "XML" & strXML, True, False)
                    Exit Function
                Else
                    strMessage = xmlNode.InnerText
                End If

                If xmlLookupList.Attributes.GetNamedItem("status").Value.Trim.Length = 0 Then
                    m_objLogger.LogStatus("(" & 122 & ") " & "Response message did not have a code" & ControlChars.NewLine & "XML" & strXML, True, False)
                    Exit Function
                Else
                    lngResult = Convert.ToInt64(xmlLookupList.Attributes.GetNamedItem("status").Value)
                End If

                If lngResult = 1 Then
                    If strEmailLevel = "1" Then
                        m_objLogger.LogStatus("List " & CType(objList.MELBETIXListId, String) & " successfully uploaded", True, True)
                    Else
                        m_objLogger.LogStatus("List " & CType(objList.MELBETIXListId, String) & " successfully uploaded", False, False)
                    End If
                Else
                    m_objLogger.LogStatus("(" & 123 & ") " & "Process failed. MELBETIX Error Code:" & lngResult.ToString() & ControlChars.NewLine & " Message:" & strMessage & ControlChars.NewLine & " XML:" & strXML, True, False)
                End If

            End With
            xmlDoc = Nothing
            xmlLookupList = Nothing
            xmlNode = Nothing

            If lngResult = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            m_objLogger.LogStatus("("c & 199 & ") " & ex.ToString, True, False)
            Throw New Exception("Error in ProcessAcknowledgement" & ex.ToString)
        Finally
            xmlDoc = Nothing
            xmlLookupList = Nothing
            xmlNode = Nothing
        End Try
    End Function

    Private Function GetURL(ByVal objXML As Object, ByVal intID As Integer) As String
        Dim objXMLNode As Object
        Try
            objXMLNode = objXML.selectSingleNode("//url[@id=" & intID & "]")
            If objXMLNode Is Nothing Then
                GetURL = ""
            Else
                GetURL = Trim(objXMLNode.InnerText)
            End If
        Catch ex As Exception
            GetURL = ""
        Finally
            objXMLNode = Nothing
        End Try
    End Function
    Public Function SyncNewURL(ByRef objIniFile As IniFile) As Boolean
        Dim xmlDoc As XmlDocument
        Try
            Dim strLookupListURL As String
            Dim strEmailURL As String
            Dim strGeneralURL As String

            strLookupListURL = Trim(objIniFile.GetString("Sync", "URL", ""))
            Dim objPost As HttpWebRequest = HttpWebRequest.Create(strLookupListURL)
            objPost.Method = "POST"

            'get XML from MELBETIX to get all URL's
            'send request and get response
            objPost.GetRequestStream.Close()
            Dim objResponse As HttpWebResponse
            objResponse = objPost.GetResponse
            Dim objReader As New StreamReader(objResponse.GetResponseStream)
            Dim strXML As String
            strXML = objReader.ReadToEnd
            objResponse.Close()
            xmlDoc = New XmlDocument
            xmlDoc.LoadXml(strXML)
            If Not IsError(xmlDoc) Then

                strLookupListURL = GetURL(xmlDoc, 0)
                strEmailURL = GetURL(xmlDoc, 13)
                strGeneralURL = GetURL(xmlDoc, 48)

                If strLookupListURL.Trim.Length > 0 And strEmailURL.Trim.Length > 0 And strGeneralURL.Trim.Length > 0 Then
                    objIniFile.WriteString("Sync", "URL", strLookupListURL)
                    objIniFile.WriteString("General", "url", strGeneralURL)
                    objIniFile.WriteString("E-mail", "url", strEmailURL)
                End If
            End If
            Return True
        Catch ex As Exception
            m_objLogger.LogStatus("("c & 100 & ") " & ex.ToString, False, False)
        Finally
            xmlDoc = Nothing
        End Try
    End Function
End Class

' Stand-in for the MELBETIX server, which cannot be had here: a console program on HttpListener,
' bound to 127.0.0.1 on the port given on its command line.
'   mono MELBETIXServer.exe <port> <uid> <pwd> [folder]
' POST /sync answers the urls with ids 0, 13 and 48, all pointing at this server.
' POST /lookuplist checks uid and pwd against the ones given here, decodes the base64 list
' (unzipping it when zip is 1), saves the text as <drawer_id>-<list_id>.txt in the folder and
' answers <lookup_list status="1">; a wrong login or a list that cannot be decoded gets another
' status and a message that says why.
' POST /email appends the mail XML to mail.txt in the folder and answers with an empty body.
' The folder is the program's own unless a fourth argument names another.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Xml

Public Class MELBETIXServer

    Private m_objListener As New HttpListener
    Private m_strBaseUrl As String
    Private m_strUid As String
    Private m_strPwd As String
    Private m_strFolder As String

    Public Shared Sub Main(ByVal args() As String)
        Dim strFolder As String = AppDomain.CurrentDomain.BaseDirectory
        If args.Length > 3 Then strFolder = args(3)
        Dim objServer As New MELBETIXServer(CInt(args(0)), args(1), args(2), strFolder)
        objServer.Start()
        Console.WriteLine("MELBETIX stand-in listening on " & objServer.BaseUrl & ", saving to " & strFolder)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub New(ByVal intPort As Integer, ByVal strUid As String, ByVal strPwd As String, ByVal strFolder As String)
        m_strBaseUrl = "http://127.0.0.1:" & intPort & "/"
        m_strUid = strUid
        m_strPwd = strPwd
        m_strFolder = strFolder
        m_objListener.Prefixes.Add(m_strBaseUrl)
    End Sub

    Public ReadOnly Property BaseUrl() As String
        Get
            Return m_strBaseUrl
        End Get
    End Property

    Public Sub Start()
        m_objListener.Start()
        Dim objThread As New Thread(AddressOf Listen)
        objThread.IsBackground = True
        objThread.Start()
    End Sub

    Public Sub [Stop]()
        m_objListener.Close()
    End Sub

    Private Sub Listen()
        Do While m_objListener.IsListening
            Try
                Answer(m_objListener.GetContext)
            Catch ex As HttpListenerException
                Exit Do
            Catch ex As ObjectDisposedException
                Exit Do
            End Try
        Loop
    End Sub

    Private Sub Answer(ByVal objContext As HttpListenerContext)
        Dim strBody As String
        Dim strReply As String = String.Empty

        Using objReader As New StreamReader(objContext.Request.InputStream, Encoding.UTF8)
            strBody = objReader.ReadToEnd
        End Using
        Select Case objContext.Request.Url.AbsolutePath.ToLowerInvariant
            Case "/sync"
                strReply = String.Format("<urls><url id=""0"">{0}sync</url><url id=""13"">{0}email</url><url id=""48"">{0}lookuplist</url></urls>", m_strBaseUrl)
            Case "/lookuplist"
                strReply = ReceiveList(strBody)
            Case "/email"
                SyncLock Me
                    File.AppendAllText(Path.Combine(m_strFolder, "mail.txt"), strBody & Environment.NewLine)
                End SyncLock
            Case Else
                objContext.Response.StatusCode = 404
        End Select
        Dim arrReply As Byte() = Encoding.UTF8.GetBytes(strReply)
        objContext.Response.ContentType = "text/xml"
        objContext.Response.ContentLength64 = arrReply.Length
        objContext.Response.OutputStream.Write(arrReply, 0, arrReply.Length)
        objContext.Response.Close()
    End Sub

    Private Function ReceiveList(ByVal strXML As String) As String
        Dim xmlDoc As New XmlDocument
        Dim strText As String

        Try
            xmlDoc.LoadXml(strXML)
            If InnerText(xmlDoc, "uid") <> m_strUid OrElse InnerText(xmlDoc, "pwd") <> m_strPwd Then
                Return Acknowledgement(2, "Wrong user name or password.")
            End If
            Dim arrList As Byte() = Convert.FromBase64String(InnerText(xmlDoc, "list"))
            If InnerText(xmlDoc, "zip") = "1" Then
                Using objArchive As New ZipArchive(New MemoryStream(arrList), ZipArchiveMode.Read)
                    Using objReader As New StreamReader(objArchive.Entries(0).Open, Encoding.UTF8)
                        strText = objReader.ReadToEnd
                    End Using
                End Using
            Else
                strText = Encoding.UTF8.GetString(arrList)
            End If
            File.WriteAllText(Path.Combine(m_strFolder, InnerText(xmlDoc, "drawer_id") & "-" & InnerText(xmlDoc, "list_id") & ".txt"), strText)
            Return Acknowledgement(1, "List received.")
        Catch ex As Exception
            Return Acknowledgement(3, "The list could not be decoded: " & ex.Message)
        End Try
    End Function

    Private Shared Function InnerText(ByVal xmlDoc As XmlDocument, ByVal strName As String) As String
        Dim xmlNode As XmlNode = xmlDoc.SelectSingleNode("/lookup_list/" & strName)
        If xmlNode Is Nothing Then Return String.Empty
        Return xmlNode.InnerText
    End Function

    Private Shared Function Acknowledgement(ByVal intStatus As Integer, ByVal strMessage As String) As String
        Dim xmlReply As New XElement("lookup_list", New XAttribute("status", intStatus), New XElement("message", strMessage))
        Return xmlReply.ToString
    End Function

End Class

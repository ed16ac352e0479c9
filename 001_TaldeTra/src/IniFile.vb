Option Explicit On
Option Strict On

Imports System.Text

''' <summary>
''' Reads and validates the whole INI file in the constructor. A failure never escapes: it sets
''' IsValid to False and keeps the text in ValidationError, so callers must check IsValid before
''' using any other property.
''' </summary>
Public Class IniFile

  ' Member Variables
  Private m_colLists As Collection
  Private m_strValidationError As String
  Private m_strDelimiter As String
  Private m_strFilename As String
  Private m_strMELBETIXListUrl As String
  Private m_strStartTime As String
  Private m_strEndTime As String
  Private m_strZipFolder As String
  Private m_strMELBETIXUserName As String
  Private m_strMELBETIXPassword As String
  Private m_strCustomerEmail As String
  Private m_strEmailUrl As String
  Private m_intInterval As Int16
  Private m_intListCount As Int16
  Private m_intEmailLevel As Int16
  Private m_blnZip As Boolean
  Private m_blnIsValid As Boolean

  Public Sub New(ByVal Filename As String)
    m_strFilename = Filename
    m_blnIsValid = False
    Initialize()
  End Sub

  Private Sub Initialize()

    Dim objList As MELBETIXList
    Dim objEncrypt As Encryption = New Encryption

    Try

      ' Read general info.
      m_strStartTime = GetString("General", "Start", "")
      ' Times are HHMM digits. Example: "0630" gives hour 06 from the left two and minute 30 from
      ' the right two. A three-digit "630" reads hour 63 and is rejected.
      If m_strStartTime.Trim.Length = 0 Then
        Throw New Exception(String.Format("Error reading INI file.{0}Start time cannot be blank.", ControlChars.CrLf))
      Else
        If IsNumeric(m_strStartTime) = False Then
          Throw New Exception(String.Format("Error reading INI file.{0}Start time is invalid.", ControlChars.CrLf))
        Else
          If Convert.ToInt16(Left(m_strStartTime, 2)) >= 24 Then
            Throw New Exception(String.Format("Error reading INI file.{0}Start time is invalid.", ControlChars.CrLf))
          End If
          If Convert.ToInt16(Right(m_strStartTime, 2)) >= 60 Then
            Throw New Exception(String.Format("Error reading INI file.{0}Start time is invalid.", ControlChars.CrLf))
          End If
        End If
      End If

      ' Read general info.
      m_strEndTime = GetString("General", "End", "0")
      If m_strEndTime.Trim.Length = 0 Then
        Throw New Exception(String.Format("Error reading INI file.{0}End time cannot be blank.", ControlChars.CrLf))
      Else
        If IsNumeric(m_strEndTime) = False Then
          Throw New Exception(String.Format("Error reading INI file.{0}End time is invalid.", ControlChars.CrLf))
        Else
          ' Unlike the start time, an end hour of 24 is accepted, so "2400" is valid here.
          If Convert.ToInt16(Left(m_strEndTime, 2)) > 24 Or (Convert.ToInt16(Left(m_strEndTime, 2)) = 24 And Convert.ToInt16(Right(m_strEndTime, 2)) > 0) Then
            Throw New Exception(String.Format("Error reading INI file.{0}End time is invalid.", ControlChars.CrLf))
          End If
          If Convert.ToInt16(Right(m_strEndTime, 2)) >= 60 Then
            Throw New Exception(String.Format("Error reading INI file.{0}End time is invalid.", ControlChars.CrLf))
          End If
        End If
      End If
      ' A missing key gives "0", which is allowed. Non-numeric text makes CShort throw, and the
      ' file becomes invalid.
      m_intInterval = CShort(GetString("General", "Interval", "0"))
      If m_intInterval < 0 Then
        Throw New Exception(String.Format("Error reading INI file.{0}Interval is invalid.", ControlChars.CrLf))
      End If

      ' Read e-mail info.
      m_strCustomerEmail = GetString("E-mail", "customer_address", "")
      If m_strCustomerEmail.Trim.Length = 0 Then
        Throw New Exception(String.Format("Error reading INI file.{0}Customer e-mail cannot be blank.", ControlChars.CrLf))
      End If
      ' Defaults to 1. Non-numeric text throws in CShort.
      m_intEmailLevel = CShort(GetString("E-mail", "Level", "1"))
      m_strEmailUrl = GetString("E-mail", "url", "")
      If m_strEmailUrl.Trim.Length = 0 Then
        Throw New Exception(String.Format("Error reading INI file.{0}E-mail URL cannot be blank.", ControlChars.CrLf))
      End If

      ' Read lists.
      m_intListCount = CType(GetInteger("General", "Lists", 0), Int16)
      If m_intListCount = 0 Then
        Throw New Exception(String.Format("Error reading INI file.{0}Lists cannot be 0.", ControlChars.CrLf))
      Else
        m_strMELBETIXListUrl = GetString("General", "url", "")
        If m_strMELBETIXListUrl.Trim.Length = 0 Then
          Throw New Exception(String.Format("Error reading INI file.{0}MELBETIX List URL cannot be blank.", ControlChars.CrLf))
        End If
        ' CBool accepts "True", "False" or a number. Any other text throws and the file becomes
        ' invalid.
        m_blnZip = CBool(GetString("General", "Zip", "False"))
        If m_blnZip = True Then
          m_strZipFolder = GetString("General", "ZipDir", "")
          If m_strZipFolder.Trim.Length = 0 Then
            Throw New Exception(String.Format("Error reading INI file.{0}Zip folder cannot be blank.", ControlChars.CrLf))
          End If
        End If
      End If
      m_strMELBETIXUserName = GetString("General", "MELBETIXUid", "")
      If m_strMELBETIXUserName.Trim.Length = 0 Then
        Throw New Exception(String.Format("Error reading INI file.{0}MELBETIX user name cannot be blank.", ControlChars.CrLf))
      End If
      m_strMELBETIXPassword = GetString("General", "MELBETIXPwd", "")
      If m_strMELBETIXPassword.Trim.Length = 0 Then
        Throw New Exception(String.Format("Error reading INI file.{0}MELBETIX password cannot be blank.", ControlChars.CrLf))
      End If
      ' Stored as Base64 DPAPI text. From here on MELBETIXPassword returns the decrypted value.
      m_strMELBETIXPassword = objEncrypt.Decrypt_DPAPI(m_strMELBETIXPassword)
      m_strDelimiter = GetString("General", "Delimiter", "|")
      ' GetString already trims, so a space or tab delimiter cannot be configured. Anything not
      ' exactly one character long, such as "||" or an empty value, falls back to "|".
      If m_strDelimiter.Trim.Length <> 1 Then
        m_strDelimiter = "|"
      End If
      m_colLists = New Collection
      Dim strSection As String
      Dim intLoop As Int16
      For intLoop = 1 To m_intListCount
        ' Sections are read as List1 through ListN with no gaps. A missing section fails on its
        ' blank DSN.
        strSection = "List" & intLoop.ToString
        objList = New MELBETIXList
        ' Datasource (DSN).
        objList.DataSource = GetString(strSection, "DSN", "")
        If objList.DataSource.Trim.Length = 0 Then
          Throw New Exception(String.Format("Error reading INI file.{0}DSN cannot be blank for {1}.", ControlChars.CrLf, strSection))
        End If
        ' DBUID.
        objList.DBUserName = GetString(strSection, "DBUID", "")
        If objList.DBUserName.Trim.Length = 0 Then
          Throw New Exception(String.Format("Error reading INI file.{0}DBUID cannot be blank for {1}.", ControlChars.CrLf, strSection))
        End If
        ' DBPWD
        objList.DBPassword = objEncrypt.Decrypt_DPAPI(GetString(strSection, "DBPWD", ""))
        ' DBQuery.
        objList.DBQuery = GetString(strSection, "DBQuery", "")
        If objList.DBQuery.Trim.Length = 0 Then
          Throw New Exception(String.Format("Error reading INI file.{0}DBQuery cannot be blank for {1}.", ControlChars.CrLf, strSection))
        End If
        ' MELBETIXDrawerId.
        objList.MELBETIXDrawerId = GetString(strSection, "MELBETIXDrawerID", "")
        If objList.MELBETIXDrawerId.Trim.Length = 0 Then
          Throw New Exception(String.Format("Error reading INI file.{0}MELBETIXDrawerID cannot be blank for {1}.", ControlChars.CrLf, strSection))
        End If
        ' MELBETIXListId.
        objList.MELBETIXListId = CShort(GetString(strSection, "MELBETIXListId", ""))
        If objList.DataSource.Trim.Length = 0 Then
          Throw New Exception(String.Format("Error reading INI file.{0}MELBETIXListId cannot be blank for {1}.", ControlChars.CrLf, strSection))
        End If
        ' Add to list collection.
        m_colLists.Add(objList, objList.MELBETIXDrawerId & ":" & objList.MELBETIXListId.ToString, Nothing, Nothing)
        objList = Nothing
      Next
      m_blnIsValid = True

    Catch ex As Exception
      ' ex.ToString keeps the exception type and stack trace, not just the message.
      m_strValidationError = ex.ToString
      m_blnIsValid = False
    End Try

    objEncrypt = Nothing

  End Sub

#Region "Properties"

  ''' <summary>
  ''' Filename
  ''' </summary>
  ''' <returns>String</returns>
  Public ReadOnly Property FileName() As String
    Get
      Return m_strFilename
    End Get
  End Property

  ''' <summary>
  ''' Validation error.
  ''' </summary>
  ''' <returns>String</returns>
  Public ReadOnly Property ValidationError() As String
    Get
      Return m_strValidationError
    End Get
  End Property

  ''' <summary>
  ''' Is valid.
  ''' </summary>
  ''' <returns>bool.</returns>
  Public ReadOnly Property IsValid() As Boolean
    Get
      Return m_blnIsValid
    End Get
  End Property

  Public ReadOnly Property MELBETIXLists() As Collection
    Get
      Return m_colLists
    End Get
  End Property

  ''' <summary>
  ''' Gets the MELBETIX list URL.
  ''' </summary>
  ''' <value>String.</value>
  ''' <returns>String.</returns>
  Public ReadOnly Property MELBETIXListUrl() As String
    Get
      Return m_strMELBETIXListUrl
    End Get
  End Property

  ''' <summary>
  ''' Gets the start time for service processing.
  ''' </summary>
  ''' <value>String.</value>
  ''' <returns>String.</returns>
  ''' <remarks>This time is in a 24 hour format.</remarks>
  Public ReadOnly Property StartTime() As String
    Get
      Return m_strStartTime
    End Get
  End Property

  ''' <summary>
  ''' Gets the end time.
  ''' </summary>
  ''' <value>String.</value>
  ''' <returns>String.</returns>
  ''' <remarks>Represents a 24 hour time.</remarks>
  Public ReadOnly Property EndTime() As String
    Get
      Return m_strEndTime
    End Get
  End Property

  ''' <summary>
  ''' Gets the zip folder.
  ''' </summary>
  ''' <value>String.</value>
  ''' <returns>String.</returns>
  Public ReadOnly Property ZipFolder() As String
    Get
      Return m_strZipFolder
    End Get
  End Property

  ''' <summary>
  ''' Gets the MELBETIX server user name.
  ''' </summary>
  ''' <value>String.</value>
  ''' <returns>String.</returns>
  Public ReadOnly Property MELBETIXUserName() As String
    Get
      Return m_strMELBETIXUserName
    End Get
  End Property

  ''' <summary>
  ''' Gets the MELBETIX server password.
  ''' </summary>
  ''' <value>String.</value>
  ''' <returns>String.</returns>
  ''' <remarks>Decrypted when the INI file is read.</remarks>
  Public ReadOnly Property MELBETIXPassword() As String
    Get
      Return m_strMELBETIXPassword
    End Get
  End Property

  Public ReadOnly Property CustomerEmail() As String
    Get
      ' The field is Nothing only when Initialize stopped before reading it. In that case the
      ' value is read here without validation.
      If m_strCustomerEmail Is Nothing Then
        m_strCustomerEmail = GetString("E-mail", "customer_address", "")
      End If
      Return m_strCustomerEmail
    End Get
  End Property

  Public ReadOnly Property EmailUrl() As String
    Get
      ' The field is Nothing only when Initialize stopped before reading it. In that case the
      ' url is read here, as plain text, without validation.
      If m_strEmailUrl Is Nothing Then
        m_strEmailUrl = GetString("E-mail", "url", "")
      End If
      Return m_strEmailUrl
    End Get
  End Property

  ''' <summary>
  ''' Gets the interval time.
  ''' </summary>
  ''' <value>Int16.</value>
  ''' <returns>Int16.</returns>
  Public ReadOnly Property Interval() As Int16
    Get
      Return m_intInterval
    End Get
  End Property

  Public ReadOnly Property ListCount() As Int16
    Get
      Return m_intListCount
    End Get
  End Property

  ''' <summary>
  ''' Gets the zip files flag.
  ''' </summary>
  ''' <value>Boolean.</value>
  ''' <returns>Boolean.</returns>
  Public ReadOnly Property ZipFiles() As Boolean
    Get
      Return m_blnZip
    End Get
  End Property

  ''' <summary>
  ''' Gets the delimiter for output.
  ''' </summary>
  ''' <value>String.</value>
  ''' <returns>String.</returns>
  Public ReadOnly Property Delimiter() As String
    Get
      Return m_strDelimiter
    End Get
  End Property

  ''' <summary>
  ''' Gets the e-mail level for error reporting
  ''' </summary>
  ''' <value>Int16.</value>
  ''' <returns>Int16.</returns>
  Public ReadOnly Property EmailLevel() As Int16
    Get
      Return m_intEmailLevel
    End Get
  End Property

  ''' <summary>
  ''' Gets the folder of MELBETIXSync.log, saved by the editor as TempPath.
  ''' </summary>
  ''' <returns>String.</returns>
  Public ReadOnly Property LogFolder() As String
    Get
      Return GetString("General", "TempPath", "")
    End Get
  End Property

  ''' <summary>
  ''' Gets the debug level. Above 0 the log file is written.
  ''' </summary>
  ''' <returns>Integer.</returns>
  Public ReadOnly Property DEBUGLevel() As Integer
    Get
      Return GetInteger("General", "DEBUGLevel", 0)
    End Get
  End Property

#End Region

#Region "Private Functions"

  ''' <summary>
  ''' Gets a String value from the specified INI file.
  ''' </summary>
  ''' <returns>String.</returns>
  Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String) As String

    Dim length As Integer = 0

    Try
      ' GetPrivateProfileString truncates to the buffer, so values such as DBQuery longer than
      ' 7999 characters come back cut short.
      Dim sb As New StringBuilder(8000)
      length = GetPrivateProfileString(Section, Key, [Default], sb, sb.Capacity, m_strFilename)
      ' The return value is the count of characters copied. Values are trimmed, so leading and
      ' trailing spaces in the file are lost.
      If length > 0 Then
        Return Left(sb.ToString, length).Trim
      Else
        Return String.Empty
      End If
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Gets an Integer value from the specified INI file.
  ''' </summary>
  ''' <returns>Integer.</returns>
  Public Function GetInteger(ByVal Section As String, ByVal Key As String, _
  ByVal [Default] As Integer) As Integer
    Try
      Return GetPrivateProfileInt(Section, Key, [Default], m_strFilename)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Gets a Boolean value from the specified INI file.
  ''' </summary>
  ''' <returns>Boolean.</returns>
  Public Function GetBoolean(ByVal Section As String, ByVal Key As String, _
  ByVal [Default] As Boolean) As Boolean
    Try
      ' True only when the stored value parses to the integer 1. Text such as "True" reads as 0
      ' and gives False.
      Return (GetPrivateProfileInt(Section, Key, CType([Default], Integer), m_strFilename) = 1)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Writes a String value to the specified INI file.
  ''' </summary>
  Public Sub WriteString(ByVal Section As String, ByVal Key As String, _
  ByVal Value As String)
    Try
      WritePrivateProfileString(Section, Key, Value, m_strFilename)
      ' Flushes after each write so the change is on disk before the file is read again.
      Flush()
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Writes an Integer value to the specified INI file.
  ''' </summary>
  Public Sub WriteInteger(ByVal Section As String, ByVal Key As String, _
  ByVal Value As Integer)
    Try
      WriteString(Section, Key, CStr(Value))
      Flush()
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Writes a Boolean value to the specified INI file.
  ''' </summary>
  Public Sub WriteBoolean(ByVal Section As String, ByVal Key As String, _
  ByVal Value As Boolean)
    Try
      ' The file receives "1" for True and "0" for False, as GetBoolean reads them.
      WriteString(Section, Key, CStr(IIf(Value, 1, 0)))
      Flush()
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Flushes the INI file data from memory and into disk.
  ''' </summary>
  Private Sub Flush()
    Try
      ' Zero for section, key and value is the profile API's call form for flushing its cache of
      ' this file.
      FlushPrivateProfileString(0, 0, 0, m_strFilename)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

#End Region 'Private Functions

End Class

''' <summary>
''' Holds one ListN section of the INI file; IniFile's Initialize validates each value, sets the
''' properties and adds the object to its MELBETIXLists collection.
''' </summary>
Public Class MELBETIXList

  Private m_strDataSource As String
  Private m_strDBUserName As String
  ''' <summary>
  ''' Holds plain text, because IniFile stores the result of Decrypt_DPAPI here rather than the
  ''' Base64 value from the file.
  ''' </summary>
  Private m_strDBPassword As String
  Private m_strDBQuery As String
  ''' <summary>
  ''' Joined with the list id into the collection key, such as "D7:3". A second list with the same
  ''' pair makes Collection.Add throw, so the INI file is marked invalid.
  ''' </summary>
  Private m_strMELBETIXDrawerId As String
  ''' <summary>
  ''' Int16, so a MELBETIXListId above 32767 fails at the CShort in IniFile and makes the whole file
  ''' invalid.
  ''' </summary>
  Private m_intMELBETIXListId As Int16

  Public Property DataSource() As String
    Get
      Return m_strDataSource
    End Get
    Set(value As String)
      m_strDataSource = value
    End Set
  End Property

  Public Property DBUserName() As String
    Get
      Return m_strDBUserName
    End Get
    Set(value As String)
      m_strDBUserName = value
    End Set
  End Property

  Public Property DBPassword() As String
    Get
      Return m_strDBPassword
    End Get
    Set(value As String)
      m_strDBPassword = value
    End Set
  End Property

  Public Property DBQuery() As String
    Get
      Return m_strDBQuery
    End Get
    Set(value As String)
      m_strDBQuery = value
    End Set
  End Property

  Public Property MELBETIXDrawerId() As String
    Get
      Return m_strMELBETIXDrawerId
    End Get
    Set(value As String)
      m_strMELBETIXDrawerId = value
    End Set
  End Property

  Public Property MELBETIXListId() As Int16
    Get
      Return m_intMELBETIXListId
    End Get
    Set(value As Int16)
      m_intMELBETIXListId = value
    End Set
  End Property

End Class

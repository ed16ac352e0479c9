Imports System.Data.Odbc
Imports System.Xml

''' <summary>
''' Runs one SQL statement against an ODBC DSN and flattens the rows of the first result table into
''' delimited text. Credentials come in through the write-only properties and must be set before
''' Execute is called.
''' </summary>
Public Class Database

  Private m_strDSN As String = String.Empty
  Private m_strDBUID As String = String.Empty
  Private m_strDBPWD As String = String.Empty
  Private m_objErrorHandler As Logger = New Logger

#Region "Properties"

  Public WriteOnly Property DSN() As String
    Set(ByVal value As String)
      m_strDSN = value
    End Set
  End Property

  Public WriteOnly Property DBUID() As String
    Set(ByVal value As String)
      m_strDBUID = value
    End Set
  End Property

  Public WriteOnly Property DBPWD() As String
    Set(ByVal value As String)
      m_strDBPWD = value
    End Set
  End Property

#End Region 'Properties

#Region "Functions"

  ''' <summary>
  ''' Initializes a new instance of the class.
  ''' </summary>
  Public Sub New()

  End Sub

  ''' <summary>
  ''' Builds the database connection string.
  ''' </summary>
  ''' <returns>Concate for db connection</returns>
  Private Function BuildCnnString() As String

    ' Example: DSN "Sales", UID "app" and PWD "x" give "DSN=Sales;UID=app;PWD=x".
    Dim strConnection As New System.Text.StringBuilder

    Try
      strConnection.AppendFormat("DSN={0};", m_strDSN)
      strConnection.AppendFormat("UID={0};", m_strDBUID)
      strConnection.AppendFormat("PWD={0}", m_strDBPWD)

      Return strConnection.ToString
    Catch ex As Exception
      Throw ex
    End Try

  End Function ' BuildCnnString

  ''' <summary>
  ''' Executes the given SQL statement and returns the result as a delimited String.
  ''' </summary>
  ''' <param name="strSQL">The SQL to be executed, against the current database.</param>
  ''' <param name="strDelimiter">The delimiter to be used when concatenating field values.</param>
  ''' <returns>Concatenated list of values from the SQL statement's execution result.</returns>
  ''' <remarks>The returned list of values are concatenated from each row of the first table in the dataset. Each delimited row is separated with a CrLf sequence.</remarks>
  Public Function Execute(ByVal strSQL As String, ByVal strDelimiter As String) As String

    Dim cnn As OdbcConnection = Nothing
    Dim adptr As OdbcDataAdapter = New OdbcDataAdapter
    Dim ds As DataSet = New DataSet
    Dim doc As XmlDocument = Nothing
    Dim nlTables As XmlNodeList = Nothing
    Dim nTable As XmlNode = Nothing
    Dim nColumn As XmlNode = Nothing
    Dim strResult As New System.Text.StringBuilder()
    Dim lngTable As Long
    Dim lngColumn As Long
    Dim intTableCount As Integer
    Dim intColumnCount As Integer

    Try

      ' Establish database connection.
      Try
        cnn = New OdbcConnection
        cnn.ConnectionString = BuildCnnString()
        cnn.Open()
      Catch ex1 As OdbcException
        Throw ex1
      Catch ex2 As Exception
        Throw ex2
      End Try

      If cnn.State <> ConnectionState.Open Then
        Throw New Exception("Unable to open database connection.")
      End If

      ' Execute SQL statement and populate dataset with results.
      Try
        adptr.SelectCommand = New OdbcCommand(strSQL, cnn)
        adptr.Fill(ds)
      Catch ex1 As OdbcException
        Throw ex1
      Catch ex2 As Exception
        Throw ex2
      End Try

      ' Check for results.
      intTableCount = ds.Tables.Count
      ' An empty result is raised as an exception, never returned as an empty string, so callers
      ' can tell "no data" from a sync of nothing.
      If intTableCount = 0 Then
        Throw New Exception("Execution returned zero tables.")
      End If
      intColumnCount = ds.Tables(0).Columns.Count
      If intColumnCount = 0 Then
        Throw New Exception("Execution returned zero columns.")
      End If
      If ds.Tables(0).Rows.Count = 0 Then
        Throw New Exception("SQL query returned zero rows.")
      End If

      ' Populate XmlDocument.
      doc = New XmlDocument
      ' GetXml writes each row as an element named after its table, and Fill names the first table
      ' "Table", so "//Table" selects that table's rows. A column whose value is DBNull is left
      ' out of the row element, so each field is looked up by its column's name.
      doc.LoadXml(ds.GetXml)
      nlTables = doc.SelectNodes("//Table")

      ' Foreach table
      '    Foreach column
      '       Concatenate column value to build full query record.
      lngTable = 1
      For Each nTable In nlTables
        lngColumn = 1
        For Each objColumn As DataColumn In ds.Tables(0).Columns
          nColumn = nTable(XmlConvert.EncodeLocalName(objColumn.ColumnName))
          ' The delimiter goes only between fields. With columns A, B, C and "|", the row is
          ' "A|B|C".
          strResult.AppendFormat("{0}{1}", If(nColumn Is Nothing, "", nColumn.InnerText), IIf(lngColumn < intColumnCount, strDelimiter, ""))
          lngColumn = lngColumn + 1
        Next
        ' CrLf separates rows, with none after the last row.
        strResult.Append(IIf(lngTable < nlTables.Count, ControlChars.CrLf, ""))
        lngTable = lngTable + 1
        ' The counter is already one ahead here, so the 100 ms pause comes after rows 999, 1999,
        ' 2999 and so on.
        If lngTable Mod 1000 = 0 Then
          System.Threading.Thread.Sleep(100)
        End If
      Next

      ' Cleanup
      cnn.Close()

      ' Return
      Return strResult.ToString

    Catch ex As Exception

      Throw ex

    Finally

      If Not cnn Is Nothing Then cnn.Close()
      strResult = Nothing
      doc = Nothing
      nColumn = Nothing
      nTable = Nothing
      nlTables = Nothing
      adptr = Nothing
      ds = Nothing
      cnn = Nothing

    End Try

  End Function

#End Region 'Functions

End Class

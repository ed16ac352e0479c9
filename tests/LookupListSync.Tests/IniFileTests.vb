Imports System.IO
Imports Xunit

''' <summary>
''' The service's IniFile on a TaldeTra.ini written as the editor writes it, through the profile
''' stand-in and DataProtector.
''' </summary>
Public Class IniFileTests

    ''' <summary>
    ''' xUnit builds a new instance for each case, so Prepare runs before each one.
    ''' </summary>
    Public Sub New()
        Prepare()
    End Sub

    <Fact>
    Public Sub ReadsTheEditorsFileWithThePasswordsDecrypted()
        ' Port 9 only appears in the urls that are read back; nothing here contacts it.
        File.WriteAllText(IniPath, IniText("http://127.0.0.1:9/", "/tmp"))
        Dim objIni As New TaldeTra.IniFile(IniPath)

        Assert.True(objIni.IsValid, objIni.ValidationError)
        Assert.Equal("0000", objIni.StartTime)
        Assert.Equal("2400", objIni.EndTime)
        Assert.Equal(5S, objIni.Interval)
        Assert.Equal("|", objIni.Delimiter)
        Assert.Equal("http://127.0.0.1:9/lookuplist?ini", objIni.MELBETIXListUrl)
        Assert.Equal(MELBETIXUID, objIni.MELBETIXUserName)
        Assert.Equal(MELBETIXPWD, objIni.MELBETIXPassword)
        Assert.Equal("ops@example.com", objIni.CustomerEmail)
        Assert.Equal(0S, objIni.EmailLevel)
        Assert.False(objIni.ZipFiles)
        Assert.Equal("/tmp", objIni.LogFolder)
        Assert.Equal(1, objIni.DEBUGLevel)
        Assert.Equal(2, objIni.MELBETIXLists.Count)
        ' Lists are keyed as drawer:list. D7:12 is the second list, the one that holds QUERY2.
        Dim objList As TaldeTra.MELBETIXList = CType(objIni.MELBETIXLists("D7:12"), TaldeTra.MELBETIXList)
        Assert.Equal(DSN, objList.DataSource)
        Assert.Equal(DBUID, objList.DBUserName)
        Assert.Equal(DBPWD, objList.DBPassword)
        Assert.Equal(QUERY2, objList.DBQuery)
        Assert.Equal(12S, objList.MELBETIXListId)
    End Sub

    <Theory>
    <InlineData("Start=0000", "Start=", "Start time cannot be blank.")>
    <InlineData("End=2400", "End=2500", "End time is invalid.")>
    <InlineData("Lists=2", "Lists=0", "Lists cannot be 0.")>
    <InlineData("[List2]" & vbCrLf & "DSN=" & DSN, "[List2]" & vbCrLf & "DSN=", "DSN cannot be blank for List2.")>
    <InlineData("DBUID=" & DBUID, "DBUID=", "DBUID cannot be blank for List1.")>
    <InlineData("DBQuery=" & QUERY2, "DBQuery=", "DBQuery cannot be blank for List2.")>
    <InlineData("MELBETIXDrawerID=D7", "MELBETIXDrawerID=", "MELBETIXDrawerID cannot be blank for List1.")>
    Public Sub InvalidFileGivesItsValidationError(ByVal strFind As String, ByVal strReplace As String, ByVal strError As String)
        ' Replace changes every match. DBUID= therefore empties the value in both lists, and the
        ' error names List1. The DSN line appears in both lists, so the [List2] header is kept in
        ' the search to blank only that list.
        File.WriteAllText(IniPath, IniText("http://127.0.0.1:9/", "/tmp").Replace(strFind, strReplace))
        Dim objIni As New TaldeTra.IniFile(IniPath)

        Assert.False(objIni.IsValid)
        Assert.Contains("Error reading INI file." & vbCrLf & strError, objIni.ValidationError)
    End Sub

    <Fact>
    Public Sub WriteStringChangesOnlyItsKey()
        ' The mixed-case [sYnC] header and the spaced 'URL = ' key check that matching ignores
        ' case and the spaces around the key.
        Dim strText As String = "[General]" & vbCrLf & "Lists=1" & vbCrLf & vbCrLf & "[sYnC]" & vbCrLf & "URL = http://old" & vbCrLf & "Other=1" & vbCrLf
        File.WriteAllText(IniPath, strText)
        Dim objIni As New TaldeTra.IniFile(IniPath)

        objIni.WriteString("Sync", "url", "http://new")
        ' Only the key's line changes, rewritten as name=value in the caller's spelling; every
        ' other line and the CrLf breaks stay as they were.
        Assert.Equal(strText.Replace("URL = http://old", "url=http://new"), File.ReadAllText(IniPath))
        objIni.WriteString("general", "Added", "2")
        objIni.WriteString("E-mail", "Level", "1")
        ' 'general' finds [General], so Added goes right after Lists=1 and before the blank line.
        ' [E-mail] did not exist, so it is added at the end.
        Assert.Equal(strText.Replace("URL = http://old", "url=http://new").Replace("Lists=1" & vbCrLf, "Lists=1" & vbCrLf & "Added=2" & vbCrLf) & "[E-mail]" & vbCrLf & "Level=1" & vbCrLf,
                     File.ReadAllText(IniPath))
        Assert.Equal("http://new", objIni.GetString("SYNC", "Url", ""))
        Assert.Equal(2, objIni.GetInteger("General", "Added", 0))
        ' The value written by WriteBoolean reads back as True through GetBoolean.
        objIni.WriteBoolean("General", "Zip", True)
        Assert.True(objIni.GetBoolean("General", "Zip", False))
    End Sub

End Class

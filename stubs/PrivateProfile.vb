' Stand-in for the kernel32.dll profile calls that IniFile makes: GetPrivateProfileString,
' WritePrivateProfileString, GetPrivateProfileInt and the flush form of WritePrivateProfileString.
' There is no kernel32.dll here, so this module reads and writes the INI text itself: [Section]
' headers and key=value lines, with section and key names matched without regard to case.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text

Friend Module PrivateProfile

    ''' <summary>
    ''' Copies the value, or the default when the file, section or key is missing, into the buffer,
    ''' cut at nSize less one, and returns the count of characters copied.
    ''' </summary>
    Friend Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String,
                                            ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim strValue As String = FindValue(lpApplicationName, lpKeyName, lpFileName)

        If strValue Is Nothing Then strValue = If(lpDefault, String.Empty)
        If strValue.Length > nSize - 1 Then strValue = strValue.Substring(0, Math.Max(nSize - 1, 0))
        lpReturnedString.Length = 0
        lpReturnedString.Append(strValue)
        Return strValue.Length
    End Function

    ''' <summary>
    ''' Reads the leading digits of the value: "15min" gives 15 and "abc" gives 0. A missing key
    ''' gives the default.
    ''' </summary>
    Friend Function GetPrivateProfileInt(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer,
                                         ByVal lpFileName As String) As Integer
        Dim strValue As String = FindValue(lpApplicationName, lpKeyName, lpFileName)
        Dim intLength As Integer = 0

        If strValue Is Nothing Then Return nDefault
        Do While intLength < strValue.Length AndAlso strValue(intLength) >= "0"c AndAlso strValue(intLength) <= "9"c
            intLength += 1
        Loop
        If intLength = 0 Then Return 0
        Return Integer.Parse(strValue.Substring(0, intLength))
    End Function

    ''' <summary>
    ''' Replaces the key's value, or adds the key at the end of its section, or adds the section at
    ''' the end of the file, creating the file if needed.
    ''' </summary>
    Friend Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String,
                                              ByVal lpFileName As String) As Integer
        Dim colLines As New List(Of String)
        Dim intSection As Integer = -1
        Dim intInsertAt As Integer = -1
        Dim strNewLine As String = lpKeyName & "=" & lpString
        ' Lines end as they already do in the file; a new file gets CrLf.
        Dim strLineBreak As String = vbCrLf

        If File.Exists(lpFileName) Then
            Dim strText As String = File.ReadAllText(lpFileName)
            If strText.Contains(vbLf) AndAlso Not strText.Contains(vbCrLf) Then strLineBreak = vbLf
            colLines.AddRange(File.ReadAllLines(lpFileName))
        End If
        For intLine As Integer = 0 To colLines.Count - 1
            Dim strLine As String = colLines(intLine).Trim
            If strLine.StartsWith("[") AndAlso strLine.EndsWith("]") Then
                ' The first section of that name is the one read, so the write ends with it.
                If intSection >= 0 Then Exit For
                If SameName(strLine.Substring(1, strLine.Length - 2), lpApplicationName) Then
                    intSection = intLine
                    intInsertAt = intLine + 1
                End If
            ElseIf intSection >= 0 AndAlso strLine.Contains("=") Then
                If SameName(strLine.Substring(0, strLine.IndexOf("="c)), lpKeyName) Then
                    colLines(intLine) = strNewLine
                    File.WriteAllText(lpFileName, String.Join(strLineBreak, colLines) & strLineBreak)
                    Return 1
                End If
                intInsertAt = intLine + 1
            End If
        Next

        If intSection < 0 Then
            colLines.Add("[" & lpApplicationName & "]")
            colLines.Add(strNewLine)
        Else
            colLines.Insert(intInsertAt, strNewLine)
        End If
        File.WriteAllText(lpFileName, String.Join(strLineBreak, colLines) & strLineBreak)
        Return 1
    End Function

    ''' <summary>
    ''' The flush form of WritePrivateProfileString. Every write above already reached the disk,
    ''' so there is nothing to flush.
    ''' </summary>
    Friend Function FlushPrivateProfileString(ByVal lpApplicationName As Integer, ByVal lpKeyName As Integer, ByVal lpString As Integer,
                                              ByVal lpFileName As String) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Returns the trimmed value of the key, or Nothing when the file, section or key is missing.
    ''' </summary>
    Private Function FindValue(ByVal strSection As String, ByVal strKey As String, ByVal strFileName As String) As String
        Dim blnInSection As Boolean = False

        If Not File.Exists(strFileName) Then Return Nothing
        For Each strLine As String In File.ReadAllLines(strFileName)
            strLine = strLine.Trim
            If strLine.StartsWith("[") AndAlso strLine.EndsWith("]") Then
                If blnInSection Then Return Nothing
                blnInSection = SameName(strLine.Substring(1, strLine.Length - 2), strSection)
            ElseIf blnInSection AndAlso strLine.Contains("=") Then
                If SameName(strLine.Substring(0, strLine.IndexOf("="c)), strKey) Then
                    Return strLine.Substring(strLine.IndexOf("="c) + 1).Trim
                End If
            End If
        Next
        Return Nothing
    End Function

    Private Function SameName(ByVal strName As String, ByVal strWanted As String) As Boolean
        Return String.Equals(strName.Trim, strWanted, StringComparison.OrdinalIgnoreCase)
    End Function

End Module

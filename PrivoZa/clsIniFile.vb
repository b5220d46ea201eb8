Imports System.IO

''' <summary>Reads a value from an ini file: [section] key=value, names case-insensitive, ';' comments.
''' Gives "" where the file, the section or the key is missing.</summary>
Public Class clsIniFile
    Public Property INIFileName As String

    Public Function GetValue(ByVal Section As String, ByVal Key As String) As String
        If INIFileName = "" OrElse Not File.Exists(INIFileName) Then Return ""
        Dim inSection As Boolean = False
        For Each raw As String In File.ReadAllLines(INIFileName)
            Dim line As String = raw.Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), Section, StringComparison.OrdinalIgnoreCase)
            ElseIf inSection AndAlso line.Contains("=") AndAlso Not line.StartsWith(";") Then
                Dim eq As Integer = line.IndexOf("="c)
                If String.Equals(line.Substring(0, eq).Trim(), Key, StringComparison.OrdinalIgnoreCase) Then Return line.Substring(eq + 1).Trim()
            End If
        Next
        Return ""
    End Function
End Class

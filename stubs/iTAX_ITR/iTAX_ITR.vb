Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Stand-in for the iTax utility iTAX_ITR.exe, which the ITR generators start for a return's digest
''' with one argument "code^path^label". It computes the digest of the file at path (SHA-256, Base64)
''' and leaves it in TempITR.ini beside this program: section [ITR], the key is the path with its
''' spaces removed, and each "=" of the digest is written as "###1234###", as the caller reads it back.
''' </summary>
Module iTAX_ITR
    Function Main(ByVal args() As String) As Integer
        Dim parts() As String = String.Join(" ", args).Split("^"c)
        If parts.Length < 3 OrElse Not File.Exists(parts(1)) Then
            Console.Error.WriteLine("usage: iTAX_ITR code^path^label (path: an existing file)")
            Return 1
        End If
        Dim digest As String
        Using sha As SHA256 = SHA256.Create()
            digest = Convert.ToBase64String(sha.ComputeHash(File.ReadAllBytes(parts(1))))
        End Using
        WriteIni(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TempITR.ini"), "ITR", parts(1).Replace(" ", ""), digest.Replace("=", "###1234###"))
        Return 0
    End Function

    ''' <summary>Sets key=value in [section] of the ini file, keeping its other lines.</summary>
    Sub WriteIni(ByVal iniPath As String, ByVal section As String, ByVal key As String, ByVal value As String)
        Dim lines As New List(Of String)
        If File.Exists(iniPath) Then lines.AddRange(File.ReadAllLines(iniPath))
        Dim start As Integer = lines.FindIndex(Function(l) String.Equals(l.Trim(), "[" & section & "]", StringComparison.OrdinalIgnoreCase))
        If start < 0 Then
            lines.Add("[" & section & "]")
            start = lines.Count - 1
        End If
        Dim i As Integer = start + 1
        Do While i < lines.Count AndAlso Not lines(i).Trim().StartsWith("[")
            Dim eq As Integer = lines(i).IndexOf("="c)
            If eq > 0 AndAlso String.Equals(lines(i).Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                lines(i) = key & "=" & value
                File.WriteAllLines(iniPath, lines)
                Return
            End If
            i += 1
        Loop
        lines.Insert(i, key & "=" & value)
        File.WriteAllLines(iniPath, lines)
    End Sub
End Module

Imports System.IO

''' <summary>
''' What the ITR generators share (ITR-3 here, ITR-6 through its reference to this part): the data
''' folder, the drive and client code iTax left behind, the assessment year and the one connection
''' to JALRIVIATempN.mdb that the form and clsMain's fillers use.
''' </summary>
Public Module mdmain
    Public dataPath As String
    Public Glcode As String
    Public Glyear As String = ""
    Public GlDrive As String
    ''' <summary>Created here, since the forms only set its ConnectionString and open it.</summary>
    Public con As New ADODB.Connection

    Public Sub GetDatabasePath()
        Dim strPath As String = Application.StartupPath
        ' StartupPath may or may not end with a backslash, so one is added only when absent.
        If Strings.Right(strPath, 1) <> "\" Then
            strPath += "\"
        End If
        dataPath = strPath + "Data"
    End Sub

    Public Sub GetGlDrive()
        Dim existsFlag As Boolean = True
        Dim fInfo As FileInfo
        Dim strPath As String = Application.StartupPath
        If Strings.Right(strPath, 1) <> "\" Then
            strPath += "\"
        End If
        strPath += "Drive.txt"
        fInfo = New FileInfo(strPath)
        If fInfo.Exists = existsFlag Then
            Dim fsRead As FileStream = New FileStream(strPath, FileMode.Open)
            Dim sReader As StreamReader = New StreamReader(fsRead)
            ' Only the last line read is kept. Earlier lines are overwritten.
            While sReader.Peek() > -1
                GlDrive = sReader.ReadLine()
            End While
            sReader.Close()
        Else
            GlDrive = "C:\"
        End If
        ' This guarantees a trailing backslash so GetGlCode can append a file name directly.
        If Strings.Right(GlDrive, 1) <> "\" Then
            GlDrive += "\"
        End If
    End Sub

    Public Sub GetGlCode()
        Dim existsFlag As Boolean = True
        Dim fInfo As FileInfo
        ' This depends on GetGlDrive having already set GlDrive.
        Dim strPath As String = GlDrive + "itax.net"
        fInfo = New FileInfo(strPath)
        If fInfo.Exists = existsFlag Then
            Dim fsRead As FileStream = New FileStream(strPath, FileMode.Open)
            Dim sReader As StreamReader = New StreamReader(fsRead)
            While sReader.Peek() > -1
                Glcode = sReader.ReadLine()
            End While
            sReader.Close()
        Else
            ' A missing file leaves an empty code rather than Nothing.
            Glcode = ""
        End If
    End Sub

    ''' <summary>
    ''' "dd/mm/yy" or "dd/mm/yyyy" to "yyyy-mm-dd"; Nothing for "". A two-digit year is windowed:
    ''' "00" and 01-30 become 20xx, 31-99 become 19xx.
    ''' </summary>
    Public Function JalriviaDate(ByVal TempDate As String) As String
        If TempDate <> "" Then
            Dim TmpDate1 As Object
            If Len(Mid(TempDate, 7)) = 2 Then
                If Trim(Mid(TempDate, 7)) = "00" Then
                    TmpDate1 = "2000"
                ElseIf Val(Mid(TempDate, 7)) > 30 Then
                    TmpDate1 = "19" & Mid(TempDate, 7)
                ElseIf Val(Mid(TempDate, 7)) > 0 And Val(Mid(TempDate, 7)) <= 30 Then
                    TmpDate1 = "20" & Mid(TempDate, 7)
                End If
            Else
                TmpDate1 = Mid(TempDate, 7)
            End If

            JalriviaDate = CStr(TmpDate1 & "-" & Mid(TempDate, 4, 2) & "-" & Mid(TempDate, 1, 2))
        End If
    End Function
End Module

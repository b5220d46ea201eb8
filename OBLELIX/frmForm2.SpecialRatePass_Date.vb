' Renames every lowercase special_rates in the file at ClientPath to special_rate by writing a
' _Dup copy and copying it back over the original; JalriviaDate turns day-month-year strings into
' yyyy-mm-dd.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class frmForm2
	Inherits System.Windows.Forms.Form

    Private Sub edfun7()
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim FileCopy As New FileStream(ClientPath & "_Dup", FileMode.Create)
        Dim Sw_copy As New StreamWriter(FileCopy)
        Dim Sr As New StreamReader(fs)
        Dim path_info As FileInfo
        Dim newpath_info As FileInfo
        Dim ReadData As String
        ' Peek returns -1 at end of stream.
        While Sr.Peek > -1
            ReadData = Sr.ReadLine

            If InStr(ReadData, "special_rates", CompareMethod.Text) Then
                ReadData = Replace(ReadData, "special_rates", "special_rate")
            End If

            Sw_copy.WriteLine(ReadData)
        End While
        Sr.Close()
        Sw_copy.Close()
        path_info = New FileInfo(ClientPath & "_Dup")
        ' Overwrite is true, so the original is replaced before the duplicate is deleted.
        newpath_info = path_info.CopyTo(ClientPath, True)
        path_info.Delete()
    End Sub
	
    Private Function JalriviaDate(ByVal TempDate As String) As String
		Dim myYear As Object
		If TempDate = "" Then
		Else
			' A two-digit year pivots at 30, so 98 gives 1998 and 12 gives 2020.
			If Len(Mid(TempDate, 7)) = 2 Then
				If Trim(Mid(TempDate, 7)) = "00" Then
					myYear = "2000"
				ElseIf Val(Mid(TempDate, 7)) > 30 Then 
					myYear = "19" & Mid(TempDate, 7)
				ElseIf Val(Mid(TempDate, 7)) > 0 And Val(Mid(TempDate, 7)) <= 30 Then 
					myYear = "20" & Mid(TempDate, 7)
				End If
			Else
				myYear = Mid(TempDate, 7)
			End If
			' Day and month come from positions 1-2 and 4-5, so "05/03/98" becomes "1998-03-05".
			JalriviaDate = myYear & "-" & Mid(TempDate, 4, 2) & "-" & Mid(TempDate, 1, 2)
		End If
	End Function
End Class

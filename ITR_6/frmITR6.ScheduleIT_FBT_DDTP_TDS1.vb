' Copies tax-payment schedules from the client file at ClientPath into a companion file named
' ClientPath plus "_Dup", moving some lines within each payment entry as it goes. Each method
' opens the client file through the shared fs field and reads it line by line. It appends to the
' companion file, so calling several of these in turn builds that file schedule by schedule. Lines
' outside matched entries are not copied. In most of the methods, which lines are moved depends on
' the first four characters of GlYear read as a number.
Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' StartStr is first the schedule's opening tag; after the first match it becomes
    ''' "&lt;TaxPayment&gt;", so later matches are single payment entries. EndStr, when found on the
    ''' line after an entry, ends the copy.
    ''' </summary>
    Private Sub edfunGeneral_IT(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim FoundSchedule As Boolean = False
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim NameofBankBr As String
        Dim BSRCode As String
        Dim DateofDep As String
        Dim SerialNo As String
        Dim sw1 As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim str As String
        While sr.Peek() > -1
            str = sr.ReadLine
            ' This matches only the exact closing line, with its four leading spaces; that line is
            ' written again after the loop, but only if an entry was found.
            If str = "    </ScheduleIT>" Then Exit While
            ' InStr with CompareMethod.Text finds StartStr anywhere in the line, ignoring case.
            If InStr(str, StartStr, CompareMethod.Text) Then
                FoundSchedule = True
                ' On the first match the opening schedule line is copied, and the line after it is
                ' treated as the entry's first line.
                If StartStr = "<ScheduleIT >" Then
                    sw1.WriteLine(str)
                    str = sr.ReadLine
                End If
                ' A zero total is dropped here; a total is added back after the loop only for 2015
                ' onward with TAXPay_2015 above zero.
                If Trim(str) = "<TotalTaxPayments>0</TotalTaxPayments>" Then str = sr.ReadLine()
                sw1.WriteLine(str)
                str = sr.ReadLine
                ' The next four lines are held back rather than written, so they can be placed
                ' below the lines that follow them.
                NameofBankBr = str
                str = sr.ReadLine
                BSRCode = str
                str = sr.ReadLine
                DateofDep = str
                str = sr.ReadLine
                SerialNo = str
                ' For a GlYear beginning "2010", Val gives 2010. Lines up to and including the one
                ' containing </NameOfBankAndBranch> are then copied first, so the four held lines
                ' land after it. Do Until tests str before reading, so if the fourth held line
                ' already holds that tag, nothing is copied. From 2011 on, the four lines go back
                ' in their original order.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    Do Until InStr(str, "</NameOfBankAndBranch>", CompareMethod.Text) <> 0
                        str = sr.ReadLine
                        sw1.WriteLine(str)
                    Loop
                End If
                sw1.WriteLine(NameofBankBr)
                sw1.WriteLine(BSRCode)
                sw1.WriteLine(DateofDep)
                sw1.WriteLine(SerialNo)
                ' If the line after the entry contains EndStr, the loop ends without writing it;
                ' otherwise that line is copied.
                str = sr.ReadLine
                StartStr = "<TaxPayment>"
                ' The closing schedule line is written once, after the loop.
                If InStr(str, EndStr, CompareMethod.Text) Then
                    Exit While
                End If
                sw1.WriteLine(str)
            End If
        End While

        If FoundSchedule = True Then
            If Val(Mid(GlYear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then sw1.WriteLine("<TotalTaxPayments>" & TAXPay_2015 & "</TotalTaxPayments>")
            sw1.WriteLine("    </ScheduleIT>")
        End If
        ' Closing the reader also closes the shared fs stream, which frees the client file for the
        ' next method to open.
        sr.Close()
        sw1.Close()
    End Sub

    ''' <summary>
    ''' Copies the same way as the IT method, but for ScheduleFBT. Here the held lines are moved
    ''' whatever the year, no zero-total line is skipped and no total is added.
    ''' </summary>
    Private Sub edfunGeneral_FBT(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim NameofBankBr As String
        Dim BSRCode As String
        Dim DateofDep As String
        Dim SerialNo As String
        Dim FoundSchedule As Boolean

        Dim sw1 As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim str As String
        FoundSchedule = False
        While sr.Peek() > -1
            str = sr.ReadLine
            If str = "    </ScheduleFBT>" Then Exit While
            If InStr(str, StartStr, CompareMethod.Text) Then
                FoundSchedule = True
                If StartStr = "<ScheduleFBT >" Then
                    sw1.WriteLine(str)
                    str = sr.ReadLine
                End If
                sw1.WriteLine(str)
                str = sr.ReadLine
                NameofBankBr = str
                str = sr.ReadLine
                BSRCode = str
                str = sr.ReadLine
                DateofDep = str
                str = sr.ReadLine
                SerialNo = str
                Do Until InStr(str, "</NameOfBankAndBranch>", CompareMethod.Text) <> 0
                    str = sr.ReadLine
                    sw1.WriteLine(str)
                Loop
                sw1.WriteLine(NameofBankBr)
                sw1.WriteLine(BSRCode)
                sw1.WriteLine(DateofDep)
                sw1.WriteLine(SerialNo)
                str = sr.ReadLine
                StartStr = "<TaxPayment>"
                ' The closing schedule line is written once, after the loop.
                If InStr(str, EndStr, CompareMethod.Text) Then
                    Exit While
                End If
                sw1.WriteLine(str)
            End If
        End While
        If FoundSchedule Then sw1.WriteLine("    </ScheduleFBT>")
        sr.Close()
        sw1.Close()
    End Sub

    ''' <summary>
    ''' Copies the same way as the IT method, but for ScheduleDDTP. No closing schedule tag ends the
    ''' read, so only EndStr or the end of the file stops it, and no total line is handled.
    ''' </summary>
    Private Sub edfunGeneral_DDTP(ByVal StartStr As String, ByVal EndStr As String)
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim NameofBankBr As String
        Dim BSRCode As String
        Dim DateofDep As String
        Dim SerialNo As String
        Dim FoundSchedule As Boolean
        Dim sw1 As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim str As String
        FoundSchedule = False
        While sr.Peek() > -1
            str = sr.ReadLine
            If InStr(str, StartStr, CompareMethod.Text) Then
                FoundSchedule = True
                If StartStr = "<ScheduleDDTP >" Then
                    sw1.WriteLine(str)
                    str = sr.ReadLine
                End If
                sw1.WriteLine(str)
                str = sr.ReadLine
                NameofBankBr = str
                str = sr.ReadLine
                BSRCode = str
                str = sr.ReadLine
                DateofDep = str
                str = sr.ReadLine
                SerialNo = str
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    Do Until InStr(str, "</NameOfBankAndBranch>", CompareMethod.Text) <> 0
                        str = sr.ReadLine
                        sw1.WriteLine(str)
                    Loop
                End If
                sw1.WriteLine(NameofBankBr)
                sw1.WriteLine(BSRCode)
                sw1.WriteLine(DateofDep)
                sw1.WriteLine(SerialNo)
                str = sr.ReadLine
                StartStr = "<TaxPayment>"
                ' The closing schedule line is written once, after the loop.
                If InStr(str, EndStr, CompareMethod.Text) Then
                    Exit While
                End If
                sw1.WriteLine(str)
            End If
        End While
        If FoundSchedule Then sw1.WriteLine("    </ScheduleDDTP>")
        sr.Close()
        sw1.Close()
    End Sub

    ''' <summary>
    ''' StartStr never changes here and no closing schedule tag is written. Each line that matches
    ''' is treated as the start of an entry.
    ''' </summary>
    Private Sub edfunGeneral_TDS1(ByVal StartStr As String, ByVal EndStr As String)
        Dim DateofDep As String = Nothing
        Dim SerialNo As String = Nothing
        Dim ExtraLine As String = Nothing
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim NameofBankBr As String
        Dim BSRCode As String
        Dim sw1 As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim str As String
        While sr.Peek() > -1
            str = sr.ReadLine
            If str = "    </ScheduleTDS1>" Then Exit While
            ' The trimmed EndStr test keeps a line that also contains EndStr from being taken as a
            ' new entry. And joins an Integer with a Boolean bitwise, but the Boolean is -1 or 0,
            ' so the result is nonzero only when both tests hold.
            If InStr(str, StartStr, CompareMethod.Text) And InStr(str, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw1.WriteLine(str)
                str = sr.ReadLine
                NameofBankBr = str
                str = sr.ReadLine
                BSRCode = str

                ' Two lines are always held. Before 2011, three more are held, and the search
                ' below starts from the last of them.
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    str = sr.ReadLine
                    DateofDep = str
                    str = sr.ReadLine
                    SerialNo = str
                    str = sr.ReadLine
                    ExtraLine = str
                End If
                ' Copies lines up to and including the one containing
                ' </EmployerOrDeductorOrCollectDetl>, so the held lines are written just after it.
                Do Until InStr(str, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) <> 0
                    str = sr.ReadLine
                    sw1.WriteLine(str)
                Loop
                sw1.WriteLine(NameofBankBr)
                sw1.WriteLine(BSRCode)
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    sw1.WriteLine(DateofDep)
                    sw1.WriteLine(SerialNo)
                    sw1.WriteLine(ExtraLine)
                End If
                ' The line after an entry is copied only if it contains EndStr; otherwise it is
                ' dropped.
                str = sr.ReadLine
                If InStr(str, EndStr, CompareMethod.Text) Then sw1.WriteLine(str)
            End If
        End While
        sr.Close()
        sw1.Close()
    End Sub

End Class

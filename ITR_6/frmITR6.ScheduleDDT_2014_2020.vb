' Copies the ScheduleDDT blocks of the return file at ClientPath into ClientPath & "_Dup" and
' fills in tax payment details read from the ADODB connection mdMain.con. Both routines read the
' source line by line and copy only the blocks that open with StartStr. They take the dividend
' date from the second line of each block and use it to choose which of two DIVTAX payment sets in
' ret_taxes belongs to that block. The 2014 routine writes each payment entry and then the total;
' the 2020 routine adds a section line, writes the total first, and writes the payment entries
' after it. Both assign the shared field fs, need the source file to exist (FileMode.Open), and
' append to the output, so earlier content of the _Dup file stays in front of the new lines.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO

Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Lines outside a matched block are never written, so the _Dup file gets only the rewritten
    ''' blocks.
    ''' </summary>
    Private Sub edfunGeneral_DDT_2014(ByVal StartStr As String, ByVal EndStr As String)
        Dim ItemTag, br_code, br_sno, br_date, br_amt As String
        Dim TotAmt As Double
        Dim DivDate As String = ""
        Dim rsTmp As New ADODB.Recordset
        rsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        fs = New FileStream(ClientPath, FileMode.Open)
        ' FileMode.Append creates the _Dup file if it is missing and otherwise adds to its end.
        Dim file As System.IO.FileStream = New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim fwrite As System.IO.StreamWriter = New System.IO.StreamWriter(file)

        Dim frite As StreamReader
        frite = New StreamReader(fs)
        Dim fData As String
        While frite.Peek > -1
            fData = frite.ReadLine
            ' The match must be exact, including the four leading spaces. The closing ScheduleDDT
            ' line itself is not copied, and nothing after it is read.
            If fData = "    </ScheduleDDT>" Then Exit While
            ' With Option Strict Off, the position from the first InStr is And-ed bitwise with the
            ' Boolean from the second, which is -1 or 0. The result is nonzero only when StartStr
            ' is found and the trimmed EndStr is absent, so a line that both opens and closes an
            ' element is skipped.
            If InStr(fData, StartStr, CompareMethod.Text) And InStr(fData, Trim(EndStr), CompareMethod.Text) = 0 Then
                fwrite.WriteLine(fData)
                fData = frite.ReadLine
                fwrite.WriteLine(fData)

                ' Takes the 10 characters starting at position 34 of the trimmed line, which are
                ' expected to be a yyyy-mm-dd date. The result is rearranged to dd-mm-yyyy so it
                ' can be compared with the text of ret_Misc.div_date1/div_date2. For example,
                ' "2014-05-20" becomes "20-05-2014".
                DivDate = Mid(Trim(fData), 34, 10)
                DivDate = Mid(DivDate, 9, 2) & "-" & Mid(DivDate, 6, 2) & "-" & Mid(DivDate, 1, 4)

                fData = frite.ReadLine
                fwrite.WriteLine(fData)
                fData = frite.ReadLine
                fwrite.WriteLine(fData)
                fData = frite.ReadLine
                fwrite.WriteLine(fData)
                ' The next five lines are held back rather than copied, so they can be written
                ' again later in a different position around the generated payment data.
                fData = frite.ReadLine
                ItemTag = fData
                fData = frite.ReadLine
                br_code = fData
                fData = frite.ReadLine
                br_sno = fData
                fData = frite.ReadLine
                br_date = fData
                fData = frite.ReadLine
                br_amt = fData

                ' This loop tests the held-back amount line first. If that line already holds the
                ' closing tag, nothing more is copied here; otherwise lines are copied up to and
                ' including the closing tag.
                While InStr(fData, "</TaxPayOnDividDeclarOrPaid>", CompareMethod.Text) = 0
                    fData = frite.ReadLine
                    fwrite.WriteLine(fData)
                End While
                ' The held item tag and code lines are written after the copied closing tag and
                ' ahead of the generated payments.
                fwrite.WriteLine(ItemTag)
                fwrite.WriteLine(br_code)
                TotAmt = 0
                ' Set 1 is the default. Set 2 is chosen only when div_date2 equals the block's
                ' date; a date that matches neither field still selects set 1.
                Dim DDTDate2 As Boolean = False
                rsTmp.Open("select * from ret_Misc where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTmp.RecordCount > 0 Then
                    rsTmp.MoveFirst()
                    If rsTmp.Fields("div_date1").Value & "" = DivDate Then DDTDate2 = False
                    If rsTmp.Fields("div_date2").Value & "" = DivDate Then DDTDate2 = True
                End If
                rsTmp.Close()
                ' Single quotes in Glcode are doubled so the code can sit inside the SQL literal.
                ' fig_tot1 holds "1" or "2" to tell the two dividend payment sets apart.
                rsTmp.Open("select * from ret_taxes where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and D_type = 'DIVTAX' and fig_tot1 = '" & IIf(DDTDate2, "2", "1") & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTmp.RecordCount > 0 Then
                    rsTmp.MoveFirst()
                    Do While Not rsTmp.EOF
                        ' Rows whose bank_amt is zero, negative or non-numeric (Val gives 0)
                        ' produce no entry and add nothing to the total.
                        If Val(rsTmp.Fields("bank_amt").Value & "") > 0 Then
                            fwrite.WriteLine("<TaxPaymentOnDDTndBBS>")
                            fwrite.WriteLine("<DateDep>" & mdMain.JalriviaDate(rsTmp.Fields("date_dep").Value & "") & "</DateDep>")
                            fwrite.WriteLine("<NameOfBankAndBranch>")
                            ' The bank name is cut to its first 25 characters. The branch element
                            ' always gets the literal "Branch".
                            fwrite.WriteLine("<NameOfBank>" & Mid(rsTmp.Fields("name_bank").Value & "", 1, 25) & "</NameOfBank>")
                            fwrite.WriteLine("<NameOfBranch>" & "Branch" & "</NameOfBranch>")
                            fwrite.WriteLine("</NameOfBankAndBranch>")
                            fwrite.WriteLine("<BSRCode>" & rsTmp.Fields("BSR_bank").Value & "" & "</BSRCode>")
                            fwrite.WriteLine("<SrlNoOfChaln>" & rsTmp.Fields("sno_chal").Value & "" & "</SrlNoOfChaln>")
                            fwrite.WriteLine("<Amt>" & Val(rsTmp.Fields("bank_amt").Value & "") & "</Amt>")
                            fwrite.WriteLine("</TaxPaymentOnDDTndBBS>")
                            TotAmt += Val(rsTmp.Fields("bank_amt").Value & "")
                        End If
                        rsTmp.MoveNext()
                    Loop
                End If
                rsTmp.Close()

                ' TotAmt is the sum of the amounts written above, so the total matches the
                ' entries. With rows of 500 and 250, it is 750.
                fwrite.WriteLine("<TotalOfDDT>" & TotAmt & "</TotalOfDDT>")
                fwrite.WriteLine(br_date)
                fwrite.WriteLine(br_amt)
                ' The line after the held-back lines is copied only if it contains EndStr; any
                ' other line is dropped.
                fData = frite.ReadLine
                If InStr(fData, EndStr, CompareMethod.Text) Then fwrite.WriteLine(fData)
            End If
        End While
        frite.Close()
        fwrite.Close()
    End Sub
    ''' <summary>
    ''' Has the same block scan and held-back lines as the 2014 routine, but the output order
    ''' differs. It writes the section line, the copied lines, the total, the held date and amount
    ''' lines, and then the payment entries.
    ''' </summary>
    Private Sub edfunGeneral_DDT_2020(ByVal StartStr As String, ByVal EndStr As String)
        Dim ItemTag, br_code, br_sno, br_date, br_amt As String
        Dim TotAmt As Double
        Dim DivDate As String = ""
        Dim rsTmp As New ADODB.Recordset
        rsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim file As System.IO.FileStream = New System.IO.FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim fwrite As System.IO.StreamWriter = New System.IO.StreamWriter(file)

        Dim frite As StreamReader
        frite = New StreamReader(fs)
        Dim fData As String
        While frite.Peek > -1
            fData = frite.ReadLine
            If fData = "    </ScheduleDDT>" Then Exit While
            If InStr(fData, StartStr, CompareMethod.Text) And InStr(fData, Trim(EndStr), CompareMethod.Text) = 0 Then
                fwrite.WriteLine(fData)
                ' The fixed section element is written directly after the opening line, so the
                ' dividend date is still taken from the next source line.
                fwrite.WriteLine("<SecUnderDividendDlrd>2(22)(a)</SecUnderDividendDlrd>")
                fData = frite.ReadLine
                fwrite.WriteLine(fData)

                DivDate = Mid(Trim(fData), 34, 10)
                DivDate = Mid(DivDate, 9, 2) & "-" & Mid(DivDate, 6, 2) & "-" & Mid(DivDate, 1, 4)

                fData = frite.ReadLine
                fwrite.WriteLine(fData)
                fData = frite.ReadLine
                fwrite.WriteLine(fData)
                fData = frite.ReadLine
                fwrite.WriteLine(fData)
                fData = frite.ReadLine
                ItemTag = fData
                fData = frite.ReadLine
                br_code = fData
                fData = frite.ReadLine
                br_sno = fData
                fData = frite.ReadLine
                br_date = fData
                fData = frite.ReadLine
                br_amt = fData

                While InStr(fData, "</TaxPayOnDividDeclarOrPaid>", CompareMethod.Text) = 0
                    fData = frite.ReadLine
                    fwrite.WriteLine(fData)
                End While
                fwrite.WriteLine(ItemTag)
                fwrite.WriteLine(br_code)
                TotAmt = 0
                Dim DDTDate2 As Boolean = False
                rsTmp.Open("select * from ret_Misc where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTmp.RecordCount > 0 Then
                    rsTmp.MoveFirst()
                    If rsTmp.Fields("div_date1").Value & "" = DivDate Then DDTDate2 = False
                    If rsTmp.Fields("div_date2").Value & "" = DivDate Then DDTDate2 = True
                End If
                rsTmp.Close()
                rsTmp.Open("select * from ret_taxes where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and D_type = 'DIVTAX' and fig_tot1 = '" & IIf(DDTDate2, "2", "1") & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTmp.RecordCount > 0 Then
                    rsTmp.MoveFirst()
                    Do While Not rsTmp.EOF
                        If Val(rsTmp.Fields("bank_amt").Value & "") > 0 Then
                            ' This first pass over the selected rows only sums the amounts, so the
                            ' total can be written before the entries.
                            TotAmt += Val(rsTmp.Fields("bank_amt").Value & "")
                        End If
                        rsTmp.MoveNext()
                    Loop
                End If
                rsTmp.Close()

                fwrite.WriteLine("<TotalOfDDT>" & TotAmt & "</TotalOfDDT>")
                fwrite.WriteLine(br_date)
                fwrite.WriteLine(br_amt)

                ' The same query is run again to write the entries after the total. Entries are
                ' written only for rows with a positive amount, as in the summing pass, so the
                ' listed amounts add up to the total already written.
                rsTmp.Open("select * from ret_taxes where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and D_type = 'DIVTAX' and fig_tot1 = '" & IIf(DDTDate2, "2", "1") & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsTmp.RecordCount > 0 Then
                    rsTmp.MoveFirst()
                    Do While Not rsTmp.EOF
                        If Val(rsTmp.Fields("bank_amt").Value & "") > 0 Then
                            fwrite.WriteLine("<TaxPaymentOnDDTndBBS>")
                            fwrite.WriteLine("<DateDep>" & mdMain.JalriviaDate(rsTmp.Fields("date_dep").Value & "") & "</DateDep>")
                            fwrite.WriteLine("<NameOfBankAndBranch>")
                            fwrite.WriteLine("<NameOfBank>" & Mid(rsTmp.Fields("name_bank").Value & "", 1, 25) & "</NameOfBank>")
                            fwrite.WriteLine("<NameOfBranch>" & "Branch" & "</NameOfBranch>")
                            fwrite.WriteLine("</NameOfBankAndBranch>")
                            fwrite.WriteLine("<BSRCode>" & rsTmp.Fields("BSR_bank").Value & "" & "</BSRCode>")
                            fwrite.WriteLine("<SrlNoOfChaln>" & rsTmp.Fields("sno_chal").Value & "" & "</SrlNoOfChaln>")
                            fwrite.WriteLine("<Amt>" & Val(rsTmp.Fields("bank_amt").Value & "") & "</Amt>")
                            fwrite.WriteLine("</TaxPaymentOnDDTndBBS>")
                            TotAmt += Val(rsTmp.Fields("bank_amt").Value & "")
                        End If
                        rsTmp.MoveNext()
                    Loop
                End If
                rsTmp.Close()
                ' The closing line is handled as in the 2014 routine: it is copied only if it
                ' contains EndStr.
                fData = frite.ReadLine
                If InStr(fData, EndStr, CompareMethod.Text) Then fwrite.WriteLine(fData)
            End If
        End While
        frite.Close()
        fwrite.Close()
    End Sub
    
End Class

' Fills tables in the shared DataSet ds from ret_taxes rows for the current Glcode, and rebuilds
' the XML file at ClientPath by copying selected lines into a side file. The three FillSchedule
' methods each read one D_type of tax rows and add detail rows tied to totals or parent rows by
' fixed Id values. The text methods work on raw lines, not parsed XML, matching tags by
' case-insensitive substring, so a tag is found only on the line being tested. EditXmlFile creates
' ClientPath_Dup afresh, each edfun method reopens ClientPath from its start and appends its span
' to the side file, and edfun12 copies the side file over ClientPath and deletes it. The call
' order of the edfun methods is therefore the section order of the rebuilt file; EditXmlFile must
' come first and edfun12 last.
Imports System.IO
Imports ADODB
Partial Public Class frmxmlform1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds one FBT_SATax_detail row per FSELF tax row of Glcode, in Srno order. FillSchedule23Sub
    ''' runs once, before the first detail row, and only when the query returns rows. Dt1 is fetched
    ''' but not written here.
    ''' </summary>
    Private Sub FillSchedule23()
        Dim rs As New ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_taxes where code = ? and D_type='FSELF' order by Srno"
        ' The code goes in as a parameter, not into the SQL text; Glcode & "" turns Nothing into
        ' an empty string before Trim.
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode & "")))
        ' The static cursor is what makes RecordCount below return the real count; a forward-only
        ' cursor reports -1, and the If would then skip every row.
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim Dt1 As New System.Data.DataTable
        Dt1 = ds.Tables("FBT_SATax_details")
        Dim Dt2 As New System.Data.DataTable
        Dt2 = ds.Tables("FBT_SATax_detail")
        Dim dr As DataRow
        Dim recno As Int16
        ' An empty result adds nothing, not even what FillSchedule23Sub would add.
        If rs.RecordCount > 0 Then
            While rs.EOF <> True
                ' recno starts at 0 and is set to 1 after the first row, so this branch fires once
                ' per call.
                If recno = 0 Then
                    FillSchedule23Sub()
                End If
                dr = Dt2.NewRow
                dr("transaction_type") = "H"
                ' Appending "" makes a DBNull field read as an empty string, so Trim and Val never
                ' see DBNull; a missing BSR code becomes "".
                dr("bsrcode") = Trim((rs("BSR_Bank").Value & ""))
                ' Empty dates leave depositdate unassigned in the new row instead of passing "" to
                ' JalriviaDate.
                If rs("Date_Dep").Value & "" <> "" Then
                    dr("depositdate") = JalriviaDate(rs("Date_Dep").Value & "")
                End If
                ' Val reads leading digits and stops at the first character it cannot parse: "12"
                ' gives 12, "" gives 0, "7A" gives 7.
                dr("challanseqno") = Val(rs("SNO_Chal").Value & "")
                dr("FBTSATax") = Val(rs("Bank_Amt").Value & "")
                ' Val("23") is just the number 23, the link value that places each detail row
                ' under parent 23.
                dr("FBT_SATax_details_Id") = Val("23")
                Dt2.Rows.Add(dr)
                recno = 1
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub
    ''' <summary>
    ''' Builds the TDS section: two tdsdetails1 totals rows (Ids 24 and 25) and one Tdsdetail row
    ''' per TDS tax row, every detail under Id 24. Totals come from the first row's Fig_Tot1 and
    ''' Fig_Tot2 only; later rows' totals are ignored.
    ''' </summary>
    Private Sub FillSchedule24()
        Dim rs As New ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_taxes where code = ? and D_type='TDS' order by Srno"
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode & "")))
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim Dt1 As New System.Data.DataTable
        Dt1 = ds.Tables("tdsdetails1")
        Dim Dt2 As New System.Data.DataTable
        Dt2 = ds.Tables("Tdsdetail")
        Dim dr As DataRow
        Dim dr1 As DataRow
        Dim recno As Int16
        If rs.RecordCount > 0 Then
            While rs.EOF <> True
                If recno = 0 Then
                    ' Added ahead of the details, so this totals row precedes them in the table.
                    dr1 = Dt1.NewRow
                    dr1("TOT_TDS_SCHD_8850") = Val(rs("Fig_Tot1").Value & "")
                    dr1("TOT_TDS_SCHD_8855") = Val(rs("Fig_Tot2").Value & "")
                    dr1("tdsdetails1_Id") = Val("24")
                    ' formno1_Id 67 hangs both totals rows on the same formno1 parent.
                    dr1("formno1_Id") = Val("67")
                    Dt1.Rows.Add(dr1)
                End If
                dr = Dt2.NewRow
                dr("employername") = Trim((rs("Name_Bank").Value & ""))
                ' Joins the two address parts with one space and trims the result, so "A " and "
                ' B" give "A B", and two blanks give "".
                dr("employeraddress") = Trim(Trim((rs("Add_Bank1").Value & "")) & " " & Trim((rs("Add_Bank2").Value & "")))
                ' Area, officer type, range and number are fixed at zero: the first two as the
                ' string "0", the last two as the number 0.
                dr("tds_area_cd") = "0"
                dr("Tds_ao_typ") = "0"
                dr("Tds_range_cd") = Val("0")
                dr("Tds_ao_no") = Val("0")
                dr("circlepplrname") = Trim((rs("Circle").Value & ""))
                dr("tan") = Trim((rs("tan").Value & ""))
                ' Keeps the first three characters, then trims: "ABCD" gives "ABC", " AB" gives
                ' "AB".
                dr("sectioncode") = Trim(Strings.Left(rs("TDS_Sec").Value & "", 3))

                If rs("Date_Dep").Value & "" <> "" Then
                    dr("tdsdate") = JalriviaDate(rs("Date_Dep").Value & "")
                End If
                ' Every numeric field goes through Val, so blanks become 0 instead of raising a
                ' conversion error.
                dr("nature_of_payment") = Val(rs("Nat_Payment").Value & "")
                dr("amountpaid") = Val(rs("Amt_Recd").Value & "")
                dr("ded_rate") = Val(rs("Rate_Intt").Value & "")
                dr("incomeded") = Val(rs("Bank_Amt").Value & "")
                dr("tdscredit") = Val(rs("Last_Amt").Value & "")
                dr("Tdsdetails1_Id") = Val("24")
                Dt2.Rows.Add(dr)
                ' A second totals row, meant: RemoveRows_Xml merges the two rows, so the totals
                ' follow the details in one tdsdetails1 (tcsdetails1 below likewise).
                If recno = 0 Then
                    dr1 = Dt1.NewRow
                    ' Reads the first row's totals again, so both totals rows carry identical
                    ' figures.
                    dr1("TOT_TDS_SCHD_8850") = Val(rs("Fig_Tot1").Value & "")
                    dr1("TOT_TDS_SCHD_8855") = Val(rs("Fig_Tot2").Value & "")
                    dr1("tdsdetails1_Id") = Val("25")
                    dr1("formno1_Id") = Val("67")
                    Dt1.Rows.Add(dr1)
                End If

                recno = 1
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub
    ''' <summary>
    ''' Mirrors FillSchedule24 for TCS rows: tcsdetails1 totals rows with Ids 25 and 26 and
    ''' tcsdetail rows under Id 25, with the same first-row-only totals but no section code or
    ''' payment nature.
    ''' </summary>
    Private Sub FillSchedule25()

        Dim rs As New ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_taxes where code = ? and D_type='TCS' order by Srno"
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode & "")))
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim Dt1 As New System.Data.DataTable
        Dt1 = ds.Tables("tcsdetails1")
        Dim Dt2 As New System.Data.DataTable
        Dt2 = ds.Tables("tcsdetail")

        Dim dr As DataRow
        Dim dr1 As DataRow

        Dim recno As Int16
        If rs.RecordCount > 0 Then
            While rs.EOF <> True
                If recno = 0 Then
                    dr1 = Dt1.NewRow
                    dr1("TOT_TCS_SCHD_8860") = Val(rs("Fig_Tot1").Value & "")
                    dr1("TOT_TCS_SCHD_8865") = Val(rs("Fig_Tot2").Value & "")
                    dr1("tcsdetails1_Id") = Val("25")
                    dr1("formno1_Id") = Val("67")
                    Dt1.Rows.Add(dr1)
                End If
                dr = Dt2.NewRow
                dr("collectorname") = Trim((rs("Name_Bank").Value & ""))
                dr("collectoraddress") = Trim(Trim((rs("Add_Bank1").Value & "")) & " " & Trim((rs("Add_Bank2").Value & "")))
                dr("tcs_area_cd") = "0"
                dr("tcs_ao_typ") = "0"
                dr("tcs_range_cd") = Val("0")
                dr("tcs_ao_no") = Val("0")
                dr("circlepplrname") = Trim((rs("Circle").Value & ""))
                dr("tan") = Trim((rs("tan").Value & ""))
                ' date_of_receipt is filled from Date_Dep, the same column the TDS rows use for
                ' tdsdate.
                If rs("Date_Dep").Value & "" <> "" Then
                    dr("date_of_receipt") = JalriviaDate(rs("Date_Dep").Value & "")
                End If
                dr("amountreceived") = Val(rs("Amt_Recd").Value & "")
                dr("tcs_rate") = Val(rs("Rate_Intt").Value & "")
                dr("totaltcs") = Val(rs("Bank_Amt").Value & "")
                dr("tcscredit") = Val(rs("Last_Amt").Value & "")
                dr("tcsdetails1_Id") = Val("25")
                Dt2.Rows.Add(dr)
                ' Second totals row after the first detail, as in FillSchedule24, here with Id 26.
                If recno = 0 Then
                    dr1 = Dt1.NewRow
                    dr1("TOT_TCS_SCHD_8860") = Val(rs("Fig_Tot1").Value & "")
                    dr1("TOT_TCS_SCHD_8865") = Val(rs("Fig_Tot2").Value & "")
                    dr1("tcsdetails1_Id") = Val("26")
                    dr1("formno1_Id") = Val("67")
                    Dt1.Rows.Add(dr1)
                End If
                recno = 1
                rs.MoveNext()
            End While
        End If
        rs.Close()

    End Sub
    ''' <summary>
    ''' Starts the rebuild. It discards any old side file, then copies ClientPath line by line into
    ''' a new one, up to and including the first line containing &lt;company_nature&gt;. If no line
    ''' matches, the whole file is copied.
    ''' </summary>
    Private Sub EditXmlFile()
        ' fs is the class-level stream; each text method reassigns it, and closing the reader on
        ' it closes it.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fscheck As FileInfo = New FileInfo(Me.ClientPath & "_Dup")
        ' Deletion is needed because FileMode.CreateNew throws an IOException when the file
        ' already exists.
        If fscheck.Exists = True Then
            fscheck.Delete()
        End If

        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.CreateNew)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        '/*---------------filing details---*/
        While sr.Peek() > -1
            info = sr.ReadLine
            ' InStr returns the 1-based match position or 0, and If treats any nonzero value as
            ' True.
            If InStr(info, "<company_nature>", vbTextCompare) Then
                sw.WriteLine(info)
                Exit While
            Else
                sw.WriteLine(info)
            End If
        End While
        ' Closing the writer flushes the buffered lines; the later methods open the side file with
        ' FileMode.Append and add after this point.
        sr.Close()
        sw.Close()
        '/*---------end-----------*/

    End Sub


    ''' <summary>
    ''' Appends the companydetails element. Lines are skipped until one contains
    ''' &lt;companydetails&gt;, then copied through the line containing &lt;/companydetails&gt;;
    ''' when NatureNo is 3 the empty element is written instead and nothing is copied.
    ''' </summary>
    Private Sub edfun()
        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        Dim flag As Integer
        '/*---------------Company---*/
        While sr.Peek() > -1
            info = sr.ReadLine
            ' flag becomes 1 after the first copied line, so the NatureNo check and the start-tag
            ' search run only until the start is found.
            If flag <> 1 Then

                ' The check runs on the first line read, so an empty source file gets no
                ' <companydetails/> at all.
                If NatureNo = 3 Then '/*--no details should be there for R & P---*/
                    sw.WriteLine("<companydetails/>")
                    Exit While
                Else
                    If InStr(info, "<companydetails>", vbTextCompare) = 0 Then
                        Continue While
                    End If

                End If
            End If
            sw.WriteLine(info)
            ' A line holding both tags is copied and ends the loop at once.
            If (InStr(info, "</companydetails>", vbTextCompare)) Then

                Exit While
            End If
            flag = 1
        End While
        sr.Close()
        sw.Close()

        '/*------rep_details---*/
    End Sub

    ''' <summary>
    ''' Unlike the span copiers, this scans the whole file and copies every line containing any of
    ''' five names, wherever it occurs. An element split over several lines keeps only its tagged
    ''' lines.
    ''' </summary>
    Private Sub edfun1()
        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        While sr.Peek() > -1
            info = sr.ReadLine


            ' These are plain substring tests, so opening, closing and self-closing forms of these
            ' tags all match.
            If InStr(info, "compname_amalgamted", vbTextCompare) Then
                sw.WriteLine(info)
            ElseIf InStr(info, "compname_amalgamting", vbTextCompare) Then
                sw.WriteLine(info)
            ElseIf InStr(info, "compname_resulting", vbTextCompare) Then
                sw.WriteLine(info)
            ElseIf InStr(info, "compname_demerged", vbTextCompare) Then
                sw.WriteLine(info)
            ElseIf InStr(info, "ret_filedby_representative", vbTextCompare) Then
                sw.WriteLine(info)
            End If

        End While
        sr.Close()
        sw.Close()

    End Sub

    ''' <summary>
    ''' Copies from the first line containing &lt;rep_details&gt; through the first line from there
    ''' containing &lt;/profit_loss_account&gt;. With no end marker it copies to end of file; with
    ''' no start marker it copies nothing.
    ''' </summary>
    Private Sub edfun2()
        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String

        Dim flag As Integer
        While sr.Peek() > -1
            info = sr.ReadLine
            ' Or does not short-circuit, so InStr still runs once flag is 1. flag = 1 converts to
            ' -1, which keeps the combined value nonzero.
            If flag = 1 Or InStr(info, "<rep_details>", vbTextCompare) Then
                sw.WriteLine(info)
                ' The end test also runs on the start line, so a span that starts and ends on one
                ' line copies just that line.
                If InStr(info, "</profit_loss_account>", vbTextCompare) Then

                    Exit While
                End If
                flag = 1
            End If

        End While
        sr.Close()
        sw.Close()

    End Sub


    ''' <summary>
    ''' Same span copy, from &lt;comp_mgmt_details&gt; to &lt;/profit_loss_account&gt;. Every method
    ''' rereads the original from the top, so this span is taken independently of the one edfun2
    ''' copied.
    ''' </summary>
    Private Sub edfun5()
        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        Dim flag As Integer
        '/*---------comp_mgmt_details---*/
        While sr.Peek() > -1
            info = sr.ReadLine
            If flag = 1 Or InStr(info, "<comp_mgmt_details>", vbTextCompare) Then
                sw.WriteLine(info)
                If InStr(info, "</profit_loss_account>", vbTextCompare) Then
                    Exit While
                End If
                flag = 1
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Copies from &lt;other_info&gt; through the line holding the opening
    ''' &lt;othinfo_incomeexpend_amt&gt; tag, so that element's later lines, if any, are left out.
    ''' </summary>
    Private Sub edfun6()
        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        Dim flag As Integer

        While sr.Peek() > -1
            info = sr.ReadLine
            If flag = 1 Or InStr(info, "<other_info>", vbTextCompare) Then
                sw.WriteLine(info)
                If InStr(info, "<othinfo_incomeexpend_amt>", vbTextCompare) Then
                    Exit While
                End If
                flag = 1
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Copies the principalitemdet element, from its start-tag line through its end-tag line.
    ''' </summary>
    Private Sub edfun7()
        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        Dim flag As Integer

        While sr.Peek() > -1
            info = sr.ReadLine
            If flag = 1 Or InStr(info, "<principalitemdet>", vbTextCompare) Then
                sw.WriteLine(info)


                If InStr(info, "</principalitemdet>", vbTextCompare) Then
                    Exit While

                End If
                flag = 1
            End If

        End While
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Copies from &lt;othinfo_gross_turnover_perct&gt; through the line holding the opening
    ''' &lt;othinfo_material_consumption_perct&gt; tag.
    ''' </summary>
    Private Sub edfun8()
        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        Dim flag As Integer

        While sr.Peek() > -1
            info = sr.ReadLine
            If flag = 1 Or InStr(info, "<othinfo_gross_turnover_perct>", vbTextCompare) Then
                sw.WriteLine(info)
                If InStr(info, "<othinfo_material_consumption_perct>", vbTextCompare) Then
                    Exit While
                End If
                flag = 1
            End If
        End While
        ' Writes the closing other_info tag itself because the copied range ends partway inside
        ' that element, only when there was one to close.
        If flag = 1 Then sw.WriteLine("</other_info>")
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Copies from &lt;houseincome&gt; through &lt;/FBT_Payable_Refundable&gt; as one contiguous
    ''' span of the source, however many elements lie between.
    ''' </summary>
    Private Sub edfun3()
        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        Dim flag As Integer

        While sr.Peek() > -1
            info = sr.ReadLine

            If flag = 1 Or InStr(info, "<houseincome>", vbTextCompare) Then
                sw.WriteLine(info)
                If InStr(info, "</FBT_Payable_Refundable>", vbTextCompare) Then
                    Exit While
                End If
                flag = 1
            End If

        End While
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Copies from &lt;businessincome&gt; through &lt;/Agri_Income&gt;.
    ''' </summary>
    Private Sub edfun4()

        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        Dim flag As Integer

        While sr.Peek() > -1
            info = sr.ReadLine

            If flag = 1 Or InStr(info, "<businessincome>", vbTextCompare) Then
                sw.WriteLine(info)
                If InStr(info, "</Agri_Income>", vbTextCompare) Then
                    Exit While
                End If
                flag = 1
            End If
        End While
        sr.Close()
        sw.Close()


    End Sub
    ''' <summary>
    ''' Writes only the first line containing the self-closing &lt;special_rates /&gt; with its
    ''' space, and nothing if it is absent; &lt;special_rates/&gt; without the space does not match.
    ''' </summary>
    Private Sub edfun9()
        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        While sr.Peek() > -1
            info = sr.ReadLine

            If InStr(info, "<special_rates />", vbTextCompare) Then
                sw.WriteLine(info)
                Exit While
            End If
        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Copies the full &lt;special_rates&gt; element. This test does not match the self-closing
    ''' form edfun9 looks for, because there no &gt; follows the name directly.
    ''' </summary>
    Private Sub edfun10()
        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        Dim flag As Integer
        While sr.Peek() > -1
            info = sr.ReadLine

            If flag = 1 Or InStr(info, "<special_rates>", vbTextCompare) Then
                sw.WriteLine(info)
                If InStr(info, "</special_rates>", vbTextCompare) Then
                    Exit While
                End If
                flag = 1
            End If

        End While
        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Writes just the first line containing &lt;splrateincome&gt;, not the lines after it.
    ''' </summary>
    Private Sub edfun11()
        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        While sr.Peek() > -1
            info = sr.ReadLine

            If InStr(info, "<splrateincome>", vbTextCompare) Then
                sw.WriteLine(info)

                Exit While
            End If
        End While
        sr.Close()
        sw.Close()

    End Sub

    ''' <summary>
    ''' Final step: copies &lt;exemptincome&gt; through &lt;/formpatterns&gt;, then replaces
    ''' ClientPath with the side file.
    ''' </summary>
    Private Sub edfun12()

        fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Dim info As String
        Dim flag As Integer
        While sr.Peek() > -1
            info = sr.ReadLine

            If flag = 1 Or InStr(info, "<exemptincome>", vbTextCompare) Then
                sw.WriteLine(info)
                If InStr(info, "</formpatterns>", vbTextCompare) Then
                    Exit While
                End If
                flag = 1
            End If
        End While
        ' Both streams are closed before the copy, so this method no longer holds ClientPath or
        ' the side file open.
        sr.Close()
        sw.Close()

        ' "_Dup" is the side file the other steps wrote.
        Dim fs2 As New FileInfo(Me.ClientPath & "_Dup")
        Dim fs3 As FileInfo
        ' CopyTo with overwrite True replaces the original in place; it throws if the side file
        ' does not exist.
        fs3 = fs2.CopyTo(Me.ClientPath, True)
        ' With the side file removed, the next EditXmlFile finds none to delete.
        fs2.Delete()

    End Sub
End Class

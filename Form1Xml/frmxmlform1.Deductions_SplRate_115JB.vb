' Copies the ret_Misc record(s) for the current Glcode into tables of the shared DataSet ds, one
' schedule per FillSchedule method. Each method opens its own ADODB recordset on con with the same
' quoted code filter, walks it to EOF, converts fields with Val or Trim, and adds one new DataRow
' per record. FillSchedule10, FillSchedule12 and FillSchedule16 also add a single parent row on
' the first record, tracked by a local flag, and tag their child rows with a fixed id (10, 12 or
' 16). FillSchedule12 also adds to totspecial and writes the total into Form1TR, so Form1TR must
' already refer to a row before that call.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class frmxmlform1
	Inherits System.Windows.Forms.Form

    Private Sub FillSchedule9()
        Dim a As New ADODB.Recordset
        ' Glcode is trimmed and each single quote is doubled so the value stays inside the SQL
        ' string literal, and & "" turns a Nothing Glcode into text. Every method below repeats
        ' this query, so each one reads the same ret_Misc rows independently.
        a.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim dt As New DataTable
        dt = ds.Tables("deduction10A_Sch9")
        ' Rows are added only when RecordCount is positive. Otherwise the table is left untouched
        ' and the recordset is just closed.
        If a.RecordCount > 0 Then
            Do While Not a.EOF
                
                Dim TR As DataRow
                TR = dt.NewRow
                ' Only a value that Val reads as exactly 1 gives the char '1'. Anything else,
                ' including blank or Null (which & "" turns into "" and Val turns into 0), gives
                ' '2'. The same 1-or-2 mapping is used for the 10AA, 10B and 10BA flags below.
                If Val(a("Num_10A").Value & "") = 1 Then
                    TR("Sec_10A_flg") = "1"c
                Else
                    TR("Sec_10A_flg") = "2"c
                End If
                ' Val reads only the leading numeric part of the text. For example, "1500" gives
                ' 1500, and an empty or Null field gives 0.
                TR("Amt_ded_sec_10A") = Val(a("Fig_8800").Value & "")
                If Val(a("Num_10AA").Value & "") = 1 Then
                    TR("Sec_10AA_flg") = "1"c
                Else
                    TR("Sec_10AA_flg") = "2"c
                End If
                TR("Amt_ded_sec_10AA") = Val(a("Fig_8805").Value & "")
                If Val(a("Num_10B").Value & "") = 1 Then
                    TR("Sec_10B_flg") = "1"c
                Else
                    TR("Sec_10B_flg") = "2"c
                End If
                TR("Amt_ded_sec_10B") = Val(a("Fig_8810").Value & "")
                If Val(a("Num_10BA").Value & "") = 1 Then
                    TR("Sec_10BA_flg") = "1"c
                Else
                    TR("Sec_10BA_flg") = "2"c
                End If
                TR("Amt_ded_sec_10BA") = Val(a("Fig_8815").Value & "")
                TR("Tot_amt_ded_us_10") = Val(a("Fig_8830").Value & "")
                ' The constant 67 is written into formno1_Id on every top-level schedule row in
                ' this file, linking them all to the same form parent.
                TR("formno1_Id") = Val("67")
                dt.Rows.Add(TR)
                a.MoveNext()
            Loop
        End If
        a.Close()
    End Sub
    Private Sub FillSchedule10()
        Dim flag As Int16
        Dim a As New ADODB.Recordset
        a.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim maindt As DataTable
        Dim dt As New DataTable
        dt = ds.Tables("viadeductions")
        maindt = New DataTable
        maindt = ds.Tables("deductions-vi-a")

        If a.RecordCount > 0 Then
            Do While Not a.EOF
                ' flag starts at 0 because Int16 locals default to zero, and it is set to 1 after
                ' the first record. This keeps the parent viadeductions row with id 10 to exactly
                ' one, however many records match.
                If flag = 0 Then
                    Dim mainTR As DataRow
                    mainTR = dt.NewRow
                    mainTR("viadeductions_Id") = Val("10")
                    mainTR("formno1_Id") = Val("67")
                    dt.Rows.Add(mainTR)
                End If
                Dim i As Integer
                ' The loop starts at field index 1, so the first column is never considered. Any
                ' field whose value Val reads as 0 jumps to skip and produces no child row.
                For i = 1 To a.Fields.Count - 1
                    If Val(a.Fields(i).Value & "") = 0 Then GoTo skip
                    Dim code As Double
                    ' The deduction code comes from the last three characters of the field name.
                    ' For example, a column whose name ends in "235" yields 235. A name whose last
                    ' three characters are not numeric gives 0, which is not in the list below.
                    code = Val(VB.Right(a.Fields(i).Name, 3))
                    ' Only these 16 codes produce a row in deductions-vi-a. A non-zero field with
                    ' any other code is silently ignored.
                    If code = 262 OrElse code = 235 OrElse code = 236 OrElse code = 237 OrElse code = 240 OrElse code = 239 OrElse code = 242 OrElse code = 243 OrElse code = 248 OrElse code = 292 OrElse code = 295 OrElse code = 256 OrElse code = 257 OrElse code = 275 OrElse code = 282 OrElse code = 283 Then
                        Dim TR As DataRow
                        TR = maindt.NewRow

                        ' viacode is recomputed from the field name and equals code. Each child
                        ' row is linked to the parent through viadeductions_Id 10.
                        TR("viacode") = Val(VB.Right(a.Fields(i).Name, 3))
                        TR("viacodeamount") = Val(a.Fields(i).Value & "")
                        TR("viadeductions_Id") = Val("10")
                        maindt.Rows.Add(TR)
                    End If
skip:
                Next

                flag = 1
                a.MoveNext()
            Loop
        End If
        a.Close()
    End Sub
    Private Sub FillSchedule11()
        Dim a As New ADODB.Recordset
        a.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim dt As New DataTable
        dt = ds.Tables("Agri_Income")
        If a.RecordCount > 0 Then
            Do While Not a.EOF
                
                Dim TR As DataRow
                TR = dt.NewRow
                TR("Net_agri_income") = Val(a("Fig_762").Value & "")
                TR("other_income_chapVII") = Val(a("Fig_763").Value & "")
                TR("total_agri_income") = Val(a("Fig_767").Value & "")
                TR("formno1_Id") = Val("67")
                dt.Rows.Add(TR)
                a.MoveNext()
            Loop
        End If
        a.Close()
    End Sub

    Private Sub FillSchedule12()
        ''SPECIAL RATE INCOME
        Dim flag As Int16
        Dim a As New ADODB.Recordset
        a.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim i As Integer
        Dim maindt As DataTable
        Dim dt As New DataTable
        dt = ds.Tables("special_rates")
        maindt = New DataTable
        maindt = ds.Tables("special_rate")
        If a.RecordCount > 0 Then
            Do While Not a.EOF
                Dim mainTR As DataRow
                If flag = 0 Then
                    mainTR = dt.NewRow
                    mainTR("special_rates_Id") = Val("12")
                    mainTR("formno1_Id") = Val("67")
                    dt.Rows.Add(mainTR)
                End If
                ' Slots 1 to 4 are read by building the column names from the index, for example
                ' AmtTax_3, Nat_3, Sec_3, Rate_3 and AmtIn_3. A slot whose tax amount is 0 is
                ' skipped entirely, even if its income amount is non-zero.
                For i = 1 To 4
                    Dim tr1 As DataRow
                    If Val(a("AmtTax_" & i).Value & "") = 0 Then GoTo skip
                    tr1 = maindt.NewRow
                    tr1("Nature_of_income") = Trim(a("Nat_" & i).Value & "")
                    tr1("Section") = Trim(a("Sec_" & i).Value & "")
                    tr1("tax_rate") = Val(a("Rate_" & i).Value & "")
                    tr1("income_amt") = Val(a("AmtIn_" & i).Value & "")
                    tr1("tax_amt") = Val(a("AmtTax_" & i).Value & "")
                    ' totspecial is not reset in this method, so each kept tax amount is added to
                    ' whatever it held on entry. For example, tax amounts 1000 and 250 raise it by
                    ' 1250.
                    totspecial = totspecial + Val(a("AmtTax_" & i).Value & "")
                    tr1("special_rates_Id") = Val("12")
                    maindt.Rows.Add(tr1)
skip:
                Next
                ' The running total is written into Form1TR after every record, so the value left
                ' there is the sum over all records processed. It is wrapped in BeginEdit/EndEdit
                ' so the change is applied as one edit.
                Form1TR.BeginEdit()
                Form1TR("splrateincome") = Val(totspecial)
                Form1TR.EndEdit()
                flag = 1
                a.MoveNext()
            Loop
        End If
        a.Close()
    End Sub
    Private Sub FillSchedule13()

        Dim a As New ADODB.Recordset
        a.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim dt As New DataTable
        dt = ds.Tables("exemptincome")
        If a.RecordCount > 0 Then
            Do While Not a.EOF

                Dim TR As DataRow
                TR = dt.NewRow
                ' The columns are copied straight across. Note that agriincome comes from Fig_5505
                ' while others comes from Fig_5504. The total is taken from Fig_5520 rather than
                ' summed from the fields above.
                TR("interest") = Val(a("Fig_5501").Value & "")
                TR("dividend") = Val(a("Fig_5502").Value & "")
                TR("lngcapitalgains") = Val(a("Fig_5503").Value & "")
                TR("agriincome") = Val(a("Fig_5505").Value & "")
                TR("others") = Val(a("Fig_5504").Value & "")
                TR("total") = Val(a("Fig_5520").Value & "")
                
                TR("formno1_Id") = Val("67")
                dt.Rows.Add(TR)
                a.MoveNext()
            Loop
        End If
        a.Close()
    End Sub

    Private Sub FillSchedule14()

        Dim a As New ADODB.Recordset
        a.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim dt As New DataTable
        dt = ds.Tables("pg_txn_chrg_stt_sch14")
        If a.RecordCount > 0 Then
            Do While Not a.EOF

                Dim TR As DataRow
                TR = dt.NewRow
                ' Each column maps to one Fig_89xx field, and the total and tax figures are copied
                ' as stored, not recalculated here.
                TR("pg_tx_chrg_stt_non_spec") = Val(a("Fig_8900").Value & "")
                TR("pg_txn_chrg_stt_spec") = Val(a("Fig_8905").Value & "")
                TR("pg_tx_chrg_stt_tot") = Val(a("Fig_8910").Value & "")
                TR("pg_tax_stt") = Val(a("Fig_8915").Value & "")
                TR("pg_tax_stt_10db_10dc") = Val(a("Fig_8920").Value & "")
                TR("pg_rebate_88E") = Val(a("Fig_8930").Value & "")

                TR("formno1_Id") = Val("67")
                dt.Rows.Add(TR)
                a.MoveNext()
            Loop
        End If
        a.Close()

    End Sub

    Private Sub FillSchedule15()

        Dim a As New ADODB.Recordset
        a.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim dt As New DataTable
        dt = ds.Tables("tax_us115JB")
        If a.RecordCount > 0 Then
            Do While Not a.EOF

                Dim TR As DataRow
                TR = dt.NewRow
                ' Num_933 and Num_934 use the same rule as the section-10 flags: exactly 1 gives
                ' '1', and any other value gives '2'.
                If Val(a("Num_933").Value & "") = 1 Then
                    TR("PL_ACC_ACT_FLG") = "1"c
                Else
                    TR("PL_ACC_ACT_FLG") = "2"c
                End If
                If Val(a("Num_934").Value & "") = 1 Then
                    TR("PL_CALC_FLAG") = "1"c
                Else
                    TR("PL_CALC_FLAG") = "2"c
                End If
                ' Profit, adjustments, adjusted book profit and tax payable are copied from their
                ' Fig fields independently. Any consistency between them depends on the stored
                ' values.
                TR("Net_profit_115JB") = Val(a("Fig_935").Value & "")
                TR("Adj_prov_115jb") = Val(a("Fig_937").Value & "")
                TR("Adj_expln_115jb") = Val(a("Fig_938").Value & "")
                TR("Net_effect_115jb") = Val(a("Fig_939").Value & "")
                TR("Adj_book_profit") = Val(a("Fig_940").Value & "")
                TR("Tax_payable_115jb") = Val(a("Fig_945").Value & "")

                TR("formno1_Id") = Val("67")
                dt.Rows.Add(TR)
                a.MoveNext()
            Loop
        End If
        a.Close()
    End Sub


    Private Sub FillSchedule16()
        Dim flag As Int16
        Dim a As New ADODB.Recordset
        a.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim maindt As DataTable
        Dim dt As DataTable
        Dim TR As DataRow
        dt = New DataTable
        dt = ds.Tables("taxon_distributed_profit_Sch16s")
        maindt = New DataTable
        maindt = ds.Tables("taxon_distributed_profit_Sch16")
        If a.RecordCount > 0 Then
            Do While Not a.EOF
                ' As in FillSchedule10, the parent row with id 16 is added only for the first
                ' record.
                If flag = 0 Then
                    Dim mainTR As DataRow
                    mainTR = dt.NewRow
                    mainTR("taxon_distributed_profit_Sch16s_Id") = Val("16")
                    mainTR("formno1_Id") = Val("67")
                    dt.Rows.Add(mainTR)
                End If
                TR = maindt.NewRow
                ' The dividend date is set only when Num_950 is non-blank after trimming, and the
                ' text is passed through JalriviaDate. A blank value leaves date_of_dividend at
                ' the column's default.
                If Trim(a("Num_950").Value & "") <> "" Then

                    TR("date_of_dividend") = JalriviaDate(a("Num_950").Value & "")

                End If
                TR("rate_interim") = Val(a("Num_951").Value & "")
                TR("rate_final") = Val(a("Num_952").Value & "")
                TR("dividend_amount") = Val(a("Fig_953").Value & "")
                TR("taxpayable_Sec115O") = Val(a("Fig_954").Value & "")
                TR("Surcharge") = Val(a("Fig_955").Value & "")
                TR("Edu_Cess") = Val(a("Fig_963").Value & "")
                TR("taxSCEduCessSum") = Val(a("Fig_956").Value & "")
                TR("interest_us115p") = Val(a("Fig_959").Value & "")
                TR("add_tax_int") = Val(a("Fig_964").Value & "")
                ' Unlike FillSchedule10, exactly one child row is added per record. Each carries
                ' parent id 16, matching the parent row added on the first pass.
                TR("taxon_distributed_profit_Sch16s_Id") = Val("16")
                maindt.Rows.Add(TR)
                flag = 1
                a.MoveNext()
            Loop
        End If
        a.Close()
    End Sub
End Class

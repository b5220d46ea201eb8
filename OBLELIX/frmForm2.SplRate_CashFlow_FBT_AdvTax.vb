' Fills schedule tables in the shared dataset ds from database records keyed by Glcode:
' special-rate income, exempt income, transaction charges, cash flow, fringe benefit tax, bank
' details and advance tax. Each FillSchedule method opens its own static ADODB recordset on con,
' copies columns into new DataRows of named tables in ds, and closes the recordset. Parent rows
' carry fixed ids (13, 14, 17, 18, 19) that detail rows repeat to link to them, and parent rows
' carry formno2_Id 67. FillSchedule19 keeps its advancetax2 row in ATAXD/ATAXDR, which
' FillSchedule19_Sub writes into, so FillSchedule19 must run first.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class frmForm2
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Advance-tax header table and row, kept at class level so FillSchedule19_Sub can reach the
    ''' row FillSchedule19 added; ATAXDR is Nothing until FillSchedule19 runs.
    ''' </summary>
    Dim ATAXD As DataTable
    Dim ATAXDR As DataRow

    ''' <summary>
    ''' Builds special-rate parent rows 13 and 14 and one detail row per filled section slot, all
    ''' linked by special_rates_Id 13.
    ''' </summary>
    Private Sub FillSchedule13()
        'Note: For the time being taking Sec_1,Sec_4 node...
        Dim i As Short
        Dim t_amt As Double
        Dim rs As New ADODB.Recordset
        ' Doubling apostrophes keeps a quote inside Glcode from ending the SQL string literal.
        rs.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim dt As DataTable = New DataTable()
        Dim dtr As DataRow
        dt = ds.Tables("special_rates")


        Dim dtDets As DataTable = New DataTable()
        Dim dtrDets As DataRow
        dtDets = ds.Tables("special_rate")

        If rs.RecordCount > 0 Then
            ' Only the record current after opening is checked; if its fig_802 is zero or empty,
            ' no rows are added at all.
            If Val(rs.Fields("fig_802").Value & "") <> 0 Then
                While Not rs.EOF

                    ' i is 0 only on the first record, so parent row 13 is added once, before any
                    ' detail rows.
                    If i = 0 Then
                        dtr = dt.NewRow()
                        dtr("special_rates_Id") = Val("13")
                        dtr("splratetaxsch") = 0
                        dtr("formno2_Id") = Val("67")
                        dt.Rows.Add(dtr)
                    End If

                    ' Each record has four slots, read from columns Sec_1..Sec_4, Nat_n, Rate_n,
                    ' AmtIn_n and AmtTax_n.
                    For ictr As Integer = 1 To 4
                        ' A slot with a blank section gets no detail row.
                        If Trim(rs.Fields("Sec_" & ictr).Value & "") <> "" Then
                            dtrDets = dtDets.NewRow()
                            dtrDets("Nature_of_income") = Trim(rs.Fields("Nat_" & ictr).Value & "")
                            dtrDets("Section") = Trim(rs.Fields("Sec_" & ictr).Value & "")
                            dtrDets("tax_rate") = Val(rs.Fields("Rate_" & ictr).Value & "")
                            dtrDets("income_amt") = Val(rs.Fields("AmtIn_" & ictr).Value & "")
                            dtrDets("tax_amt") = Val(rs.Fields("AmtTax_" & ictr).Value & "")
                            dtrDets("special_rates_Id") = Val("13")
                            dtDets.Rows.Add(dtrDets)
                        End If
                        ' The running total sits outside the If, so tax amounts from slots with a
                        ' blank section still count.
                        t_amt = t_amt + Val(rs.Fields("AmtTax_" & ictr).Value & "")
                    Next ictr

                    ' Row 14 holds the tax total of the first record, e.g. AmtTax_1 = 100,
                    ' AmtTax_2 = 0, AmtTax_3 = 50, AmtTax_4 = 0 gives splratetaxsch 150.
                    If i = 0 Then
                        dtr = dt.NewRow()
                        dtr("special_rates_Id") = Val("14")
                        dtr("splratetaxsch") = Val(t_amt)
                        dtr("formno2_Id") = Val("67")
                        dt.Rows.Add(dtr)
                    End If

                    ' Later records add only detail rows; t_amt keeps growing but row 14 is not
                    ' updated.
                    i = 1
                    rs.MoveNext()
                End While
            End If
        End If
        rs.Close()
    End Sub

    ''' <summary>
    ''' Adds one exemptincome row per ret_Misc record.
    ''' </summary>
    Private Sub FillSchedule14()
        Dim rs As New ADODB.Recordset
        rs.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        Dim dt As DataTable = New DataTable()
        Dim dtr As DataRow
        dt = ds.Tables("exemptincome")

        If rs.RecordCount > 0 Then
            While Not rs.EOF

                dtr = dt.NewRow()
                dtr("interest") = Val(rs.Fields("Fig_5501").Value & "")
                dtr("dividend") = Val(rs.Fields("Fig_5502").Value & "")
                dtr("lngcapitalgains") = Val(rs.Fields("Fig_5503").Value & "")
                ' Fig_5505 feeds agriincome while Fig_5504 feeds others, so the column numbers do
                ' not follow the field order.
                dtr("agriincome") = Val(rs.Fields("Fig_5505").Value & "")
                dtr("others") = Val(rs.Fields("Fig_5504").Value & "")
                dtr("total") = Val(rs.Fields("Fig_5520").Value & "")
                dtr("formno2_Id") = Val("67")
                dt.Rows.Add(dtr)

                rs.MoveNext()
            End While
        End If
        rs.Close()

    End Sub

    ''' <summary>
    ''' Adds one pg_txn_chrg_stt_sch14 row per ret_Misc record.
    ''' </summary>
    Private Sub FillSchedule15()
        Dim rs As New ADODB.Recordset
        rs.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim dt As DataTable = New DataTable()
        Dim dtr As DataRow
        dt = ds.Tables("pg_txn_chrg_stt_sch14")
        If rs.RecordCount > 0 Then
            While Not rs.EOF
                dtr = dt.NewRow()
                dtr("pg_tx_chrg_stt_non_spec") = Val(rs.Fields("Fig_8900").Value & "")
                dtr("pg_txn_chrg_stt_spec") = Val(rs.Fields("Fig_8905").Value & "")
                dtr("pg_tx_chrg_stt_tot") = Val(rs.Fields("Fig_8910").Value & "")
                dtr("pg_tax_stt") = Val(rs.Fields("Fig_8915").Value & "")
                dtr("pg_tax_stt_10db_10dc") = Val(rs.Fields("Fig_8920").Value & "")
                dtr("pg_rebate_88E") = Val(rs.Fields("Fig_8930").Value & "")
                dtr("formno2_Id") = Val("67")
                dt.Rows.Add(dtr)
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub

    ''' <summary>
    ''' Adds one cashflowstatement23 row per ret_Cash record.
    ''' </summary>
    Private Sub FillSchedule16()
        Dim rs As New ADODB.Recordset
        rs.Open("select * from ret_Cash where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim dt As DataTable = New DataTable()
        Dim dtr As DataRow
        dt = ds.Tables("cashflowstatement23")
        If rs.RecordCount > 0 Then
            While Not rs.EOF
                dtr = dt.NewRow()
                dtr("cashbalance") = Val(rs.Fields("Fig_5001").Value & "")
                dtr("bankbalance") = Val(rs.Fields("Fig_5002").Value & "")
                dtr("Incomereceived") = Val(rs.Fields("Fig_5003").Value & "")
                dtr("otherreceipts") = Val(rs.Fields("Fig_5004").Value & "")
                dtr("totalincome") = Val(rs.Fields("Fig_5010").Value & "")
                dtr("expclaimed") = Val(rs.Fields("Fig_5020").Value & "")
                dtr("otherinvest") = Val(rs.Fields("Fig_5021").Value & "")
                dtr("netbalance") = Val(rs.Fields("Fig_5030").Value & "")
                ' total comes from Fig_5024, while netbalance comes from Fig_5030.
                dtr("total") = Val(rs.Fields("Fig_5024").Value & "")
                dtr("otheroutgoings") = Val(rs.Fields("Fig_5022").Value & "")
                dtr("formno2_Id") = Val("67")
                dt.Rows.Add(dtr)
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub

    ''' <summary>
    ''' Reads only the current ret_FBT record (there is no record loop) and writes parent rows 17
    ''' and 18 plus one FBT_detail row per filled expense pair.
    ''' </summary>
    Private Sub FillSchedule17()
        Dim rs As New ADODB.Recordset
        Dim i As Short
        rs.Open("select * from ret_FBT where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim dt As DataTable = New DataTable()
        Dim dtr As DataRow
        Dim dtdet As DataTable = New DataTable()
        Dim dtdetr As DataRow
        dt = ds.Tables("FBT_details")
        dtdet = ds.Tables("FBT_detail")

        If rs.RecordCount > 0 Then
            Dim fno As Integer
            Dim fcnt As Integer
            Dim frate As Integer

            ' i is still 0 here and at the second check, so both parent rows are added exactly
            ' once whenever any record exists.
            If i = 0 Then
                dtr = dt.NewRow()
                dtr("FBT_details_Id") = Val("17")
                dtr("totalvalueofFBT") = Val(rs.Fields("Fig_8573").Value & "")
                ' Any value other than 1, including an empty field, gives flag "2".
                If Val(rs.Fields("Num_8574").Value & "") = 1 Then
                    dtr("employee_in_out_india") = "1"c
                Else
                    dtr("employee_in_out_india") = "2"c
                End If
                If Val(rs.Fields("Num_8575").Value & "") = 1 Then
                    dtr("Sep_acc_book_flg") = "1"c
                Else
                    dtr("Sep_acc_book_flg") = "2"c
                End If
                dtr("No_of_indian_emp") = Val(rs.Fields("Num_8576").Value & "")
                dtr("Total_emp_cnt") = Val(rs.Fields("Num_8577").Value & "")
                dtr("Taxable_FBT_VAL_SCHD") = Val(rs.Fields("Fig_8578").Value & "")
                dtr("formno2_id") = Val("67")
                dt.Rows.Add(dtr)
            End If

            ' fno runs 1 to 22, so the pairs read are Fig_8551/Fig_8551_a through
            ' Fig_8572/Fig_8572_a.
            fcnt = 8550
            For fno = 1 To 22
                ' Both the expense and its FBT value must be nonzero; this also keeps the rate
                ' division below from dividing by zero.
                If (Val(rs.Fields("Fig_" & (fcnt + fno)).Value & "") <> 0) And (Val(rs.Fields("Fig_" & (fcnt + fno) & "_a").Value & "") <> 0) Then
                    ' Rate is the FBT value as a whole percent of the expense, rounded down by
                    ' Int: expense 1000, FBT 198 gives 19.8, so 19.
                    frate = Int(Val(rs.Fields("Fig_" & (fcnt + fno) & "_a").Value & "") * 100 / Val(rs.Fields("Fig_" & (fcnt + fno)).Value & ""))

                    ' These checks snap a rate within 4 of 5, 20, 50 or 100 onto that value: 19
                    ' becomes 20, 53 becomes 50, while 30 stays 30. The targets are more than 8
                    ' apart, so at most one check fires.
                    If (5 - frate = 1 Or 50 - frate = 1 Or 20 - frate = 1 Or 100 - frate = 1) Then
                        frate = frate + 1
                    End If
                    If (5 - frate = 2 Or 50 - frate = 2 Or 20 - frate = 2 Or 100 - frate = 2) Then
                        frate = frate + 2
                    End If
                    If (5 - frate = 3 Or 50 - frate = 3 Or 20 - frate = 3 Or 100 - frate = 3) Then
                        frate = frate + 3
                    End If
                    If (5 - frate = 4 Or 50 - frate = 4 Or 20 - frate = 4 Or 100 - frate = 4) Then
                        frate = frate + 4
                    End If
                    If (5 - frate = -1 Or 50 - frate = -1 Or 20 - frate = -1 Or 100 - frate = -1) Then
                        frate = frate - 1
                    End If
                    If (5 - frate = -2 Or 50 - frate = -2 Or 20 - frate = -2 Or 100 - frate = -2) Then
                        frate = frate - 2
                    End If
                    If (5 - frate = -3 Or 50 - frate = -3 Or 20 - frate = -3 Or 100 - frate = -3) Then
                        frate = frate - 3
                    End If
                    If (5 - frate = -4 Or 50 - frate = -4 Or 20 - frate = -4 Or 100 - frate = -4) Then
                        frate = frate - 4
                    End If

                    dtdetr = dtdet.NewRow()
                    ' FBT_code is the column number itself, e.g. 8553 for fno 3.
                    dtdetr("FBT_code") = (fno + fcnt)
                    dtdetr("FBT_rate") = frate
                    dtdetr("Expenditure_value") = Val(rs.Fields("Fig_" & (fcnt + fno)).Value & "")
                    dtdetr("FBTValue") = Val(rs.Fields("Fig_" & (fcnt + fno) & "_a").Value & "")
                    dtdetr("FBT_details_Id") = Val("17")
                    dtdet.Rows.Add(dtdetr)
                End If

            Next

            ' Row 18 repeats row 17's values under id 18.
            If i = 0 Then
                dtr = dt.NewRow()
                dtr("FBT_details_Id") = Val("18")
                dtr("totalvalueofFBT") = Val(rs.Fields("Fig_8573").Value & "")
                If Val(rs.Fields("Num_8574").Value & "") = 1 Then
                    dtr("employee_in_out_india") = "1"c
                Else
                    dtr("employee_in_out_india") = "2"c
                End If
                If Val(rs.Fields("Num_8575").Value & "") = 1 Then
                    dtr("Sep_acc_book_flg") = "1"c
                Else
                    dtr("Sep_acc_book_flg") = "2"c
                End If
                dtr("No_of_indian_emp") = Val(rs.Fields("Num_8576").Value & "")
                dtr("Total_emp_cnt") = Val(rs.Fields("Num_8577").Value & "")
                dtr("Taxable_FBT_VAL_SCHD") = Val(rs.Fields("Fig_8578").Value & "")
                dtr("formno2_id") = Val("67")
                dt.Rows.Add(dtr)
            End If

            i = 1
        End If
        rs.Close()
    End Sub

    ''' <summary>
    ''' Hands the ret_1 record to clshed.FillBankDetails, which fills ds; ctr starts at 0 and takes
    ''' the returned value.
    ''' </summary>
    Private Sub FillSchedule18() 'About refund...
        Dim ctr As Integer
        Dim rs As New ADODB.Recordset
        Dim clshed As New clshed
        rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ctr = clshed.FillBankDetails(rs, ds, ctr)
        rs.Close()

    End Sub

    ''' <summary>
    ''' Copies ret_Comp columns into ATAXDR, the advancetax2 row made by FillSchedule19, once per
    ''' record.
    ''' </summary>
    Private Sub FillSchedule19_Sub() 'About refund to be added in ds...
        Dim rs As New ADODB.Recordset
        rs.Open("select * from ret_Comp where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            While Not rs.EOF
                ATAXDR("") = Val(rs.Fields("").Value & "")
                ATAXDR("") = Val(rs.Fields("").Value & "")
                ATAXDR("") = Val(rs.Fields("").Value & "")
                ATAXDR("") = Val(rs.Fields("").Value & "")
                ATAXDR("") = Val(rs.Fields("").Value & "")
                ATAXDR("") = Val(rs.Fields("").Value & "")

                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub

    Private Sub FillSchedule19()
        Dim rs As New ADODB.Recordset
        Dim i As Short
        ' Only records of type ADVTAX are read.
        rs.Open("select * from ret_taxes where D_Type='ADVTAX' and code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' Stored at class level so FillSchedule19_Sub can use the header row afterwards.
        ATAXD = ds.Tables("advancetax2")
        Dim dt As DataTable = New DataTable()
        Dim dtr As DataRow
        dt = ds.Tables("advancetax")

        If rs.RecordCount > 0 Then

            While Not rs.EOF

                ' Header row 19 is added once, on the first record; each record then adds one
                ' advancetax payment row linked by advancetax2_Id 19.
                If i = 0 Then
                    ATAXDR = ATAXD.NewRow()
                    ATAXDR("advancetax2_Id") = Val("19")
                    ATAXDR("formno2_Id") = Val("67")
                    ATAXD.Rows.Add(ATAXDR)
                End If

                dtr = dt.NewRow()

                ' An empty deposit date leaves advtaxdate unset instead of converting it.
                If rs.Fields("Date_Dep").Value & "" = "" Then
                Else
                    dtr("advtaxdate") = JalriviaDate(rs.Fields("Date_Dep").Value & "")
                End If

                dtr("advtax") = Val(rs.Fields("Bank_Amt").Value & "")
                dtr("bsrcode") = Trim(rs.Fields("BSR_Bank").Value & "")
                dtr("challanseqno") = Val(rs.Fields("SNO_Chal").Value & "")
                ' Every row read here is tagged type "A".
                dtr("taxtype") = "A"
                dtr("advancetax2_Id") = Val("19")

                dt.Rows.Add(dtr)

                i = 1
                rs.MoveNext()
            End While
        Else
            ' With no payment records the header row 19 is still added, so advancetax2 always gets
            ' one row per call.
            ATAXDR = ATAXD.NewRow()
            ATAXDR("advancetax2_Id") = Val("19")
            ATAXDR("formno2_Id") = Val("67")
            ATAXD.Rows.Add(ATAXDR)
        End If

        rs.Close()
    End Sub

End Class

' Copies tax-payment and fringe benefit tax figures for the current Glcode from database tables
' into named tables of the shared DataSet ds, one schedule per method. Each method opens an ADODB
' recordset filtered on Glcode, turns each record into DataRows, adds them to ds tables and closes
' the recordset. Header rows carry a fixed schedule id and formno1_id 67, and detail rows repeat
' that schedule id to link to their header. FillSchedule22 calls FillSchedule22Sub once on its
' first payment record. FillSchedule19_Sub writes into the ATAXDR row that FillSchedule19 assigns,
' so it depends on FillSchedule19 having run first.
Imports ADODB
Partial Public Class frmxmlform1
    Inherits System.Windows.Forms.Form

    Private Sub FillSchedule17()
        Dim rs As ADODB.Recordset
        ' i is a local that starts at 0 on every call, so both header blocks below run whenever
        ' the recordset has records.
        Dim i As Int16
        rs = New ADODB.Recordset
        ' Single quotes inside Glcode are doubled so the value stays within the SQL string
        ' literal; the same pattern is used by every query here.
        rs.Open("select * from ret_FBT where code = '" & Replace(Trim("" & Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim comp1 As DataTable
        comp1 = New DataTable
        ' The DataTable made on the line above is replaced by the DataSet's own table, so rows
        ' added through comp1 land directly in ds.
        comp1 = ds.Tables("FBT_details")

        Dim comp2 As DataTable
        comp2 = New DataTable
        comp2 = ds.Tables("FBT_detail")

        ' Only the current record is read; this method never calls MoveNext.
        If rs.RecordCount > 0 Then
            ' fill details in ret_fbt becouse we have to fill one time only
            Dim dr1 As DataRow
            ' Header row for schedule 17; detail rows built in the loop below link to it through
            ' FBT_details_Id 17.
            If i = 0 Then
                dr1 = comp1.NewRow
                dr1("FBT_details_Id") = Val("17")
                dr1("totalvalueofFBT") = Val("" & rs.Fields("Fig_8573").Value & "")
                ' Flags are stored as the characters "1" or "2": a field value of 1 gives "1", and
                ' anything else gives "2", including an empty field, which Val turns into 0.
                If Val("" & rs.Fields("Num_8574").Value & "") = 1 Then dr1("employee_in_out_india") = Chr(49) Else dr1("employee_in_out_india") = Chr(50)
                If Val("" & rs.Fields("Num_8575").Value & "") = 1 Then dr1("Sep_acc_book_flg") = Chr(49) Else dr1("Sep_acc_book_flg") = Chr(50)
                dr1("No_of_indian_emp") = Val("" & rs.Fields("Num_8576").Value & "")
                dr1("Total_emp_cnt") = Val("" & rs.Fields("Num_8577").Value & "")
                dr1("Taxable_FBT_VAL_SCHD") = Val("" & rs.Fields("Fig_8578").Value & "")
                dr1("formno1_id") = Val("67")
                comp1.Rows.Add(dr1)
            End If
            ' j from 1 to 22 reads the expenditure field Fig_8551 to Fig_8572 and its FBT amount
            ' in the matching "_a" field; for example, j = 1 reads Fig_8551 and Fig_8551_a.
            For j = 1 To 22

                'Schedule 17..................................


                If Not (Val("" & rs.Fields("Fig_" & (8550 + j)).Value & "") = 0) And Not (Val("" & rs.Fields("Fig_" & (8550 + j) & "_a").Value & "") = 0) Then
                    ' A row is written only when both the expenditure and its FBT amount are
                    ' non-zero, which also keeps the rate division from dividing by zero.
                    Dim intRate As Integer

                    ' The rate is the FBT amount as a whole percent of the expenditure, truncated
                    ' by Int; for example, expenditure 1000 and FBT 198 give Int(19.8) = 19.
                    intRate = Int(Val("" & rs.Fields("Fig_" & (8550 + j) & "_a").Value & "") * 100 / Val("" & rs.Fields("Fig_" & (8550 + j)).Value & ""))
                    ' A rate within 4 below 5, 20, 50 or 100 is raised by exactly the gap to that
                    ' value. For example, 19 matches 20 - 19 = 1 and becomes 20, and 48 matches 50
                    ' - 48 = 2 on the next test and becomes 50. Once snapped, the rate equals its
                    ' target, so no later test matches; a rate such as 10 is left as it is.
                    If (5 - intRate = 1) Or (50 - intRate = 1) Or (20 - intRate = 1) Or (100 - intRate = 1) Then intRate += 1
                    If (5 - intRate = 2) Or (50 - intRate = 2) Or (20 - intRate = 2) Or (100 - intRate = 2) Then intRate += 2
                    If (5 - intRate = 3) Or (50 - intRate = 3) Or (20 - intRate = 3) Or (100 - intRate = 3) Then intRate += 3
                    If (5 - intRate = 4) Or (50 - intRate = 4) Or (20 - intRate = 4) Or (100 - intRate = 4) Then intRate += 4

                    ' Rates up to 4 above a target are lowered onto it in the same way: 22 matches
                    ' 20 - 22 = -2 and becomes 20, and 104 becomes 100.
                    If (5 - intRate = -1) Or (50 - intRate = -1) Or (20 - intRate = -1) Or (100 - intRate = -1) Then intRate = intRate - 1
                    If (5 - intRate = -2) Or (50 - intRate = -2) Or (20 - intRate = -2) Or (100 - intRate = -2) Then intRate = intRate - 2
                    If (5 - intRate = -3) Or (50 - intRate = -3) Or (20 - intRate = -3) Or (100 - intRate = -3) Then intRate = intRate - 3
                    If (5 - intRate = -4) Or (50 - intRate = -4) Or (20 - intRate = -4) Or (100 - intRate = -4) Then intRate = intRate - 4

                    Dim dr2 As DataRow
                    dr2 = comp2.NewRow

                    ' FBT_code keeps the source field number, from 8551 to 8572.
                    dr2("FBT_code") = j + 8550
                    dr2("FBT_rate") = intRate
                    dr2("Expenditure_value") = Val("" & rs.Fields("Fig_" & (8550 + j)).Value & "")
                    dr2("FBTValue") = Val("" & rs.Fields("Fig_" & (8550 + j) & "_a").Value & "")
                    ' Links the detail row to the schedule 17 header added above.
                    dr2("FBT_details_Id") = Val("17")

                    comp2.Rows.Add(dr2)

                End If


            Next
            ' A second header with id 18 repeats the same totals and flags as the schedule 17
            ' header.
            If i = 0 Then
                dr1 = comp1.NewRow
                dr1("FBT_details_Id") = Val("18")
                dr1("totalvalueofFBT") = Val("" & rs.Fields("Fig_8573").Value & "")
                If Val("" & rs.Fields("Num_8574").Value & "") = 1 Then dr1("employee_in_out_india") = Chr(49) Else dr1("employee_in_out_india") = Chr(50)
                If Val("" & rs.Fields("Num_8575").Value & "") = 1 Then dr1("Sep_acc_book_flg") = Chr(49) Else dr1("Sep_acc_book_flg") = Chr(50)

                dr1("No_of_indian_emp") = Val("" & rs.Fields("Num_8576").Value & "")
                dr1("Total_emp_cnt") = Val("" & rs.Fields("Num_8577").Value & "")
                dr1("Taxable_FBT_VAL_SCHD") = Val("" & rs.Fields("Fig_8578").Value & "")
                dr1("formno1_id") = Val("67")
                comp1.Rows.Add(dr1)
            End If
            ' Setting i here has no effect on later calls, because i is local and is reset to 0
            ' each time.
            i = 1
        End If

        rs.Close()

        ''''Schedule 18  Information of ADVANCE TAX paid other than TDS & SELF ASSESSMENT TAX
    End Sub
    Private Sub FillSchedule18()
        Dim rs As ADODB.Recordset
        Dim i As Integer
        rs = New ADODB.Recordset
        rs.Open("select * from ret_1 where code = '" & Replace(Trim("" & Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' The open recordset and ds are handed to clsObj.FillBankDetails with i at 0. rs is closed
        ' only after that call returns.
        i = clsObj.FillBankDetails(rs, ds, i)

        rs.Close()
    End Sub
    Private Sub FillSchedule19_Sub()
        Dim rs As ADODB.Recordset

        rs = New ADODB.Recordset
        rs.Open("select * from ret_Comp where code = '" & Replace(Trim("" & Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Finally closes rs even if reading a field or writing to ATAXDR throws.
        Try
        If rs.RecordCount > 0 Then
            While Not rs.EOF
                ' Values go into the shared ATAXDR row, which FillSchedule19 assigns and adds to
                ' advancetax1.
                ATAXDR.Item("") = Val("" & rs.Fields("Fig_856").Value & "")
                ATAXDR.Item("") = Val("" & rs.Fields("Fig_857").Value & "")
                ATAXDR.Item("") = Val("" & rs.Fields("Fig_859").Value & "")
                ATAXDR.Item("") = Val("" & rs.Fields("Fig_860").Value & "")
                ATAXDR.Item("") = Val("" & rs.Fields("Fig_861").Value & "")
                ATAXDR.Item("") = Val("" & rs.Fields("Fig_862").Value & "")
                rs.MoveNext()
            End While
        End If
        Finally
        rs.Close()
        End Try
    End Sub
    Private Sub FillSchedule19()
        Dim rs As ADODB.Recordset
        Dim i As Int16
        rs = New ADODB.Recordset
        ' Only advance-tax payments, those with D_Type ADVTAX, are read.
        rs.Open("select * from ret_taxes where D_Type='ADVTAX' and code = '" & Replace(Trim("" & Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' ATAXD is a shared field, so FillSchedule19_Sub and other code see the advancetax1 table
        ' through it.
        ATAXD = ds.Tables("advancetax1")
        Dim comp1 As DataTable
        comp1 = New DataTable
        comp1 = ds.Tables("advancetax")
        If rs.RecordCount > 0 Then
            While Not rs.EOF

                Dim dr1 As DataRow
                ' The header row is added once, on the first record, because i becomes 1 after the
                ' first pass. ATAXDR keeps pointing at that row.
                If i = 0 Then
                    ATAXDR = ATAXD.NewRow
                    ATAXDR("advancetax1_Id") = Val("19")
                    ATAXDR("formno1_Id") = Val("67")
                    ATAXD.Rows.Add(ATAXDR)
                End If
                ' One advancetax row is added per challan record.
                dr1 = comp1.NewRow
                ' An empty deposit date leaves advtaxdate unset instead of passing an empty
                ' string to JalriviaDate.
                If "" & rs.Fields("Date_Dep").Value & "" = "" Then
                Else
                    dr1("advtaxdate") = JalriviaDate("" & rs.Fields("Date_Dep").Value & "")
                End If
                dr1("advtax") = Val("" & rs.Fields("Bank_Amt").Value & "")
                dr1("bsrcode") = Trim("" & rs.Fields("BSR_Bank").Value & "")
                dr1("challanseqno") = Val("" & rs.Fields("SNO_Chal").Value & "")
                ' Every row from this method is tagged with tax type "A".
                dr1("taxtype") = "A"
                dr1("advancetax1_Id") = Val("19")
                comp1.Rows.Add(dr1)

                i = 1
                rs.MoveNext()
            End While
        Else
            ' With no advance-tax records, the header row is still added and ATAXDR is still
            ' assigned, leaving the schedule with no detail rows.
            ATAXDR = ATAXD.NewRow
            ATAXDR("advancetax1_Id") = Val("19")
            ATAXDR("formno1_Id") = Val("67")
            ATAXD.Rows.Add(ATAXDR)
        End If


        rs.Close()
        ''''Schedule 20  Information of Self assessment tax
    End Sub
    Private Sub FillSchedule20()
        Dim rs As ADODB.Recordset
        Dim i As Int16
        rs = New ADODB.Recordset
        ' Ordering by Srno adds the self-assessment challans in their serial order.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim("" & Glcode), "'", "''") & "' and D_type='SELFTAX' order by Srno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim dr As DataRow
        Dim comp1 As DataTable
        comp1 = New DataTable
        comp1 = ds.Tables("selfasttax1")
        Dim comp2 As DataTable
        comp2 = New DataTable
        comp2 = ds.Tables("SATax")
        If rs.RecordCount > 0 Then
            While Not rs.EOF

                ' The selfasttax1 header is added only once, on the first record. The SATax rows
                ' below link to it through id 20.
                If i = 0 Then
                    dr = comp1.NewRow
                    dr("selfasttax1_Id") = Val("20")
                    dr("formno1_Id") = Val("67")
                    comp1.Rows.Add(dr)
                End If
                Dim dr2 As DataRow
                dr2 = comp2.NewRow
                dr2("bankbranchname") = Trim("" & rs.Fields("Name_Bank").Value & "")
                dr2("bsrcode") = Trim("" & rs.Fields("BSR_Bank").Value & "")
                ' An empty deposit date leaves depositdate unset instead of passing an empty
                ' string to JalriviaDate.
                If "" & rs.Fields("Date_Dep").Value & "" = "" Then
                Else
                    dr2("depositdate") = JalriviaDate("" & rs.Fields("Date_Dep").Value & "")
                End If
                dr2("challanseqno") = Val("" & rs.Fields("SNO_Chal").Value & "")
                dr2("selfasttaxamt") = Val("" & rs.Fields("Bank_Amt").Value & "")

                dr2("selfasttax1_Id") = Val("20")
                comp2.Rows.Add(dr2)

                i = 1
                rs.MoveNext()
            End While
        Else
            ' With no self-assessment records, only the header row is added.
            dr = comp1.NewRow
            dr("selfasttax1_Id") = Val("20")
            dr("formno1_Id") = Val("67")
            comp1.Rows.Add(dr)

        End If
        rs.Close()
        ''''Schedule 21
    End Sub
    Private Sub FillSchedule21()
        Dim rs As ADODB.Recordset
        Dim i As Int16
        rs = New ADODB.Recordset
        ' Reads the dividend distribution tax payments, those with D_type DIVTAX, in Srno order.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim("" & Glcode), "'", "''") & "' and D_type='DIVTAX' order by Srno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim comp1 As DataTable
        comp1 = New DataTable
        comp1 = ds.Tables("dividend_dist_tax")

        Dim comp2 As DataTable
        comp2 = New DataTable
        comp2 = ds.Tables("dividend_dist_tax_Sch21")

        ' Unlike schedules 19 and 20, no header row is added when there are no records.
        If rs.RecordCount > 0 Then
            While Not rs.EOF

                Dim dr2 As DataRow
                If i = 0 Then
                    dr2 = comp1.NewRow
                    dr2("dividend_dist_tax_Id") = Val("21")
                    dr2("formno1_Id") = Val("67")
                    comp1.Rows.Add(dr2)
                End If
                Dim dr As DataRow
                dr = comp2.NewRow
                ' Every dividend distribution tax row is tagged with transaction type "O".
                dr("transaction_type") = "O"
                dr("bsrcode") = Trim("" & rs.Fields("BSR_Bank").Value & "")
                If "" & rs.Fields("Date_Dep").Value & "" = "" Then
                Else
                    dr("depositdate") = JalriviaDate("" & rs.Fields("Date_Dep").Value & "")
                End If
                dr("challanseqno") = Val("" & rs.Fields("SNO_Chal").Value & "")
                dr("taxamt") = Val("" & rs.Fields("Bank_Amt").Value & "")

                dr("dividend_dist_tax_Id") = Val("21")

                comp2.Rows.Add(dr)

                i = 1
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub
    ''''Schedule 22
    Private Sub FillSchedule22Sub()
        Dim rs As ADODB.Recordset
        Dim comp2 As DataTable
        rs = New ADODB.Recordset
        ' Each ret_FBT record for the code yields two advance_FBT_details rows.
        rs.Open("select * from ret_FBT where code = '" & Replace(Trim("" & Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim dr As DataRow
        comp2 = New DataTable
        comp2 = ds.Tables("advance_FBT_details")
        If rs.RecordCount > 0 Then
            While Not rs.EOF
                dr = comp2.NewRow
                dr("FBT_ADV_TAX_Q1") = Val("" & rs.Fields("Fig_8585").Value & "")
                dr("FBT_ADV_TAX_Q2") = Val("" & rs.Fields("Fig_8586").Value & "")
                dr("FBT_ADV_TAX_Q3") = Val("" & rs.Fields("Fig_8587").Value & "")
                dr("FBT_ADV_TAX_Q4") = Val("" & rs.Fields("Fig_8588").Value & "")
                dr("ADV_TAX_SCHD_22") = Val("" & rs.Fields("Fig_8590").Value & "")
                dr("advance_FBT_details_Id") = Val("22")
                dr("formno1_Id") = Val("67")
                comp2.Rows.Add(dr)

                ' The second row repeats the same quarterly figures under id 23; the first row
                ' uses id 22.
                dr = comp2.NewRow
                dr("FBT_ADV_TAX_Q1") = Val("" & rs.Fields("Fig_8585").Value & "")
                dr("FBT_ADV_TAX_Q2") = Val("" & rs.Fields("Fig_8586").Value & "")
                dr("FBT_ADV_TAX_Q3") = Val("" & rs.Fields("Fig_8587").Value & "")
                dr("FBT_ADV_TAX_Q4") = Val("" & rs.Fields("Fig_8588").Value & "")
                dr("ADV_TAX_SCHD_22") = Val("" & rs.Fields("Fig_8590").Value & "")
                dr("advance_FBT_details_Id") = Val("23")
                dr("formno1_Id") = Val("67")
                comp2.Rows.Add(dr)

                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub

    Private Sub FillSchedule22()
        Dim rs As ADODB.Recordset
        Dim i As Int16
        rs = New ADODB.Recordset
        ' Reads the FBT advance payments, those with D_type FADVANCE, in Srno order.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim("" & Glcode), "'", "''") & "' and D_type='FADVANCE' order by Srno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim comp2 As DataTable
        Dim dr As DataRow

        comp2 = New DataTable
        comp2 = ds.Tables("advance_FBT_detail")


        If rs.RecordCount > 0 Then
            While Not rs.EOF


                ' The quarterly advance rows from ret_FBT are added once, on the first payment,
                ' and are not added at all when there are no FADVANCE records.
                If i = 0 Then
                    Call FillSchedule22Sub()
                End If
                dr = comp2.NewRow
                ' Every FBT advance payment row is tagged with transaction type "G".
                dr("transaction_type") = "G"
                dr("bsrcode") = Trim("" & rs.Fields("BSR_Bank").Value & "")
                If "" & rs.Fields("Date_Dep").Value & "" = "" Then
                Else
                    dr("depositdate") = JalriviaDate("" & rs.Fields("Date_Dep").Value & "")
                End If
                dr("challanseqno") = Val("" & rs.Fields("SNO_Chal").Value & "")
                dr("adv_FBT") = Val("" & rs.Fields("Bank_Amt").Value & "")
                ' Links each payment to the advance_FBT_details row with id 22 built by
                ' FillSchedule22Sub.
                dr("advance_FBT_details_Id") = Val("22")
                comp2.Rows.Add(dr)

                i = 1
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub
    ''''Schedule 23
    Private Sub FillSchedule23Sub()
        Dim rs As ADODB.Recordset
        Dim comp2 As DataTable
        rs = New ADODB.Recordset
        ' Each ret_FBT record yields two FBT_SATax_details rows holding the same Fig_8591 amount.
        rs.Open("select * from ret_FBT where code = '" & Replace(Trim("" & Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim dr As DataRow
        comp2 = New DataTable
        comp2 = ds.Tables("FBT_SATax_details")
        If rs.RecordCount > 0 Then
            While Not rs.EOF
                dr = comp2.NewRow
                dr("SLF_TAX_SCHD_23") = Val("" & rs.Fields("Fig_8591").Value & "")
                dr("FBT_SATax_details_Id") = Val("23")
                dr("formno1_Id") = Val("67")
                comp2.Rows.Add(dr)

                ' The second row carries id 24, while the first carries id 23.
                dr = comp2.NewRow
                dr("SLF_TAX_SCHD_23") = Val("" & rs.Fields("Fig_8591").Value & "")
                dr("FBT_SATax_details_Id") = Val("24")
                dr("formno1_Id") = Val("67")
                comp2.Rows.Add(dr)

                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub
End Class

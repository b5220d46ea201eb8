' Copies the current code's tax payment records from the database into tables of the shared
' DataSet ds, one routine per schedule: self-assessment tax, advance and self-assessment fringe
' benefit tax, TDS and TCS. Each routine opens a recordset over con filtered by Glcode, adds one
' or two header rows (with formno2_Id 67 and a fixed schedule Id) to a summary table, then adds
' one detail row per record to a detail table whose Id column repeats a header's Id. The two FBT
' routines get their header rows from a Sub routine that reads ret_FBT, and call it once, either
' on the first record or when there are none. Dates go through JalriviaDate and numbers through
' Val, so blank or non-numeric numeric fields become 0.
Imports ADODB
Partial Public Class frmForm2
    Inherits System.Windows.Forms.Form
#Region "Self TAX"
    ''' <summary>
    ''' Exactly one selfasttax2 header row (Id 20) is added whether or not SELFTAX records exist;
    ''' FillSel starts at 0, so the loop adds the header on the first record only.
    ''' </summary>
    Private Sub FillSchedule20()
        Dim FillSel As Short

        Dim rsTDS As New Recordset

        ' Glcode is trimmed and each single quote doubled so it stays inside the SQL string
        ' literal. Cursor type 3 (static) with lock type 3 (optimistic) gives a usable
        ' RecordCount, which the check below relies on.
        rsTDS.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "' and D_type='SELFTAX' order by Srno", con, 3, 3)

        Dim _Row As DataRow
        Dim TDSTable As New DataTable
        ' The new DataTable is replaced at once, so rows go into the DataSet's existing table and
        ' its schema must already define these columns.
        TDSTable = ds.Tables("selfasttax2")

        Dim TDSTable1 As New DataTable
        TDSTable1 = ds.Tables("SATax")

        Dim newRow As DataRow

        If rsTDS.RecordCount > 0 Then
            Do While Not rsTDS.EOF

                If FillSel = 0 Then
                    _Row = TDSTable.NewRow
                    _Row("selfasttax2_Id") = Val("20")
                    _Row("formno2_Id") = Val("67")
                    TDSTable.Rows.Add(_Row)
                End If

                newRow = TDSTable1.NewRow
                newRow("bankbranchname") = Trim(rsTDS.Fields("Name_Bank").Value & "")
                newRow("bsrcode") = Trim(rsTDS.Fields("BSR_Bank").Value & "")
                ' A blank or null deposit date leaves depositdate unset instead of passing an
                ' empty string to JalriviaDate.
                If (rsTDS.Fields("Date_Dep").Value & "") = "" Then
                Else
                    newRow("depositdate") = JalriviaDate(rsTDS.Fields("Date_Dep").Value & "")
                End If

                newRow("challanseqno") = Val(rsTDS.Fields("SNO_Chal").Value & "")
                newRow("selfasttaxamt") = Val(rsTDS.Fields("Bank_Amt").Value & "")
                ' Detail rows are tied to the header only by repeating its Id value 20.
                newRow("selfasttax2_Id") = Val("20")
                TDSTable1.Rows.Add(newRow)
                FillSel = 1
                rsTDS.MoveNext()
            Loop
        Else
            ' With no records the header is still written, so the schedule appears with no
            ' payments rather than missing.
            _Row = TDSTable.NewRow
            _Row("selfasttax2_Id") = Val("20")
            _Row("formno2_Id") = Val("67")
            TDSTable.Rows.Add(_Row)

        End If

        rsTDS.Close()
    End Sub

#End Region

#Region "Advance Tax"

    ''' <summary>
    ''' For each ret_FBT row of the code, adds two advance_FBT_details rows that differ only in
    ''' their Id, 22 and 23, both holding the four quarterly figures and the schedule total. With no
    ''' ret_FBT row nothing is added, and without ORDER BY several rows come in database order.
    ''' </summary>
    Private Sub FillSchedule21Sub()
        Dim rsTDS As New Recordset
        rsTDS.Open("select * from ret_FBT where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, 3, 3)
        Dim _Row As DataRow

        Dim TDSTable1 As New DataTable

        TDSTable1 = ds.Tables("advance_FBT_details")

        If rsTDS.RecordCount > 0 Then
            Do While Not rsTDS.EOF

                _Row = TDSTable1.NewRow

                _Row("FBT_ADV_TAX_Q1") = Val(rsTDS.Fields("Fig_8585").Value & "")
                _Row("FBT_ADV_TAX_Q2") = Val(rsTDS.Fields("Fig_8586").Value & "")
                _Row("FBT_ADV_TAX_Q3") = Val(rsTDS.Fields("Fig_8587").Value & "")
                _Row("FBT_ADV_TAX_Q4") = Val(rsTDS.Fields("Fig_8588").Value & "")
                _Row("ADV_TAX_SCHD_22") = Val(rsTDS.Fields("Fig_8590").Value & "")
                _Row("advance_FBT_details_Id") = Val("22")
                _Row("formno2_Id") = Val("67")
                TDSTable1.Rows.Add(_Row)


                _Row = TDSTable1.NewRow

                _Row("FBT_ADV_TAX_Q1") = Val(rsTDS.Fields("Fig_8585").Value & "")
                _Row("FBT_ADV_TAX_Q2") = Val(rsTDS.Fields("Fig_8586").Value & "")
                _Row("FBT_ADV_TAX_Q3") = Val(rsTDS.Fields("Fig_8587").Value & "")
                _Row("FBT_ADV_TAX_Q4") = Val(rsTDS.Fields("Fig_8588").Value & "")
                _Row("ADV_TAX_SCHD_22") = Val(rsTDS.Fields("Fig_8590").Value & "")
                _Row("advance_FBT_details_Id") = Val("23")
                _Row("formno2_Id") = Val("67")
                TDSTable1.Rows.Add(_Row)



                rsTDS.MoveNext()
            Loop

        End If

        rsTDS.Close()


    End Sub

    ''' <summary>
    ''' Reads FADVANCE payments; headers come from FillSchedule21Sub, called once either on the
    ''' first record or in the Else branch, so they exist whether or not payments do, as long as
    ''' ret_FBT has a row for the code.
    ''' </summary>
    Private Sub FillSchedule21()
        Dim FillSel As Short
        Dim rsTDS As New Recordset
        rsTDS.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "' and D_type='FADVANCE' order by Srno", con, 3, 3)
        Dim _Row As DataRow
        Dim TDSTable1 As New DataTable
        TDSTable1 = ds.Tables("advance_FBT_detail")

        If rsTDS.RecordCount > 0 Then
            Do While Not rsTDS.EOF
                If FillSel = 0 Then
                    FillSchedule21Sub()
                End If
                _Row = TDSTable1.NewRow
                ' Each detail row here is tagged transaction type G and attached to header 22, not
                ' 23.
                _Row("transaction_type") = "G"
                _Row("bsrcode") = Trim(rsTDS.Fields("BSR_Bank").Value & "")
                If (rsTDS.Fields("Date_Dep").Value & "") = "" Then
                Else
                    _Row("depositdate") = JalriviaDate(rsTDS.Fields("Date_Dep").Value & "")
                End If
                _Row("challanseqno") = Val(rsTDS.Fields("SNO_Chal").Value & "")
                _Row("adv_FBT") = Val(rsTDS.Fields("Bank_Amt").Value & "")
                _Row("advance_FBT_details_Id") = Val("22")
                TDSTable1.Rows.Add(_Row)
                FillSel = 1
                rsTDS.MoveNext()
            Loop
        Else
            FillSchedule21Sub()
        End If
        rsTDS.Close()
    End Sub
#End Region

#Region "Self Tax"
    ''' <summary>
    ''' Same pattern as FillSchedule21Sub: each ret_FBT row yields two FBT_SATax_details rows, Ids
    ''' 23 and 24, both carrying Fig_8591.
    ''' </summary>
    Private Sub FillSchedule22Sub()
        Dim rsTDS As New Recordset
        rsTDS.Open("select * from ret_FBT where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, 3, 3)
        Dim _Row As DataRow
        Dim TDSTable As New DataTable
        TDSTable = ds.Tables("FBT_SATax_details")
        If rsTDS.RecordCount > 0 Then
            Do While Not rsTDS.EOF
                _Row = TDSTable.NewRow
                _Row("SLF_TAX_SCHD_23") = Val(rsTDS.Fields("Fig_8591").Value & "")
                _Row("FBT_SATax_details_Id") = Val("23")
                _Row("formno2_Id") = Val("67")
                TDSTable.Rows.Add(_Row)

                _Row = TDSTable.NewRow
                _Row("SLF_TAX_SCHD_23") = Val(rsTDS.Fields("Fig_8591").Value & "")
                _Row("FBT_SATax_details_Id") = Val("24")
                _Row("formno2_Id") = Val("67")
                TDSTable.Rows.Add(_Row)

                rsTDS.MoveNext()
            Loop
        End If
        rsTDS.Close()
    End Sub

    ''' <summary>
    ''' Unlike FillSchedule21, the no-records branch does not call the Sub routine; it writes
    ''' headers 23 and 24 directly with SLF_TAX_SCHD_23 set to 0, so Fig_8591 from ret_FBT is used
    ''' only when FSELF payments exist.
    ''' </summary>
    Private Sub FillSchedule22()
        Dim FillSel As Short
        Dim rsTDS As New Recordset
        rsTDS.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "' and D_type='FSELF' order by Srno", con, 3, 3)
        Dim _Row As DataRow
        Dim TDSTable1 As New DataTable
        TDSTable1 = ds.Tables("FBT_SATax_details")
        Dim TDSTable As New DataTable
        ' Header table name ends in "details", detail table in "detail"; the two are easy to swap
        ' by mistake.
        TDSTable = ds.Tables("FBT_SATax_detail")

        If rsTDS.RecordCount > 0 Then
            Do While Not rsTDS.EOF
                If FillSel = 0 Then
                    FillSchedule22Sub()
                End If
                _Row = TDSTable.NewRow
                ' Each detail row is tagged transaction type H and attached to header 23 only.
                _Row("transaction_type") = "H"
                _Row("bsrcode") = Trim(rsTDS.Fields("BSR_Bank").Value & "")
                If (rsTDS.Fields("Date_Dep").Value & "") = "" Then
                Else
                    _Row("depositdate") = JalriviaDate(rsTDS.Fields("Date_Dep").Value & "")
                End If
                _Row("challanseqno") = Val(rsTDS.Fields("SNO_Chal").Value & "")
                _Row("FBTSATax") = Val(rsTDS.Fields("Bank_Amt").Value & "")
                _Row("FBT_SATax_details_Id") = Val("23")
                TDSTable.Rows.Add(_Row)
                FillSel = 1
                rsTDS.MoveNext()
            Loop
        Else
            _Row = TDSTable1.NewRow
            _Row("SLF_TAX_SCHD_23") = 0
            _Row("FBT_SATax_details_Id") = Val("23")
            _Row("formno2_Id") = Val("67")
            TDSTable1.Rows.Add(_Row)

            _Row = TDSTable1.NewRow
            _Row("SLF_TAX_SCHD_23") = 0
            _Row("FBT_SATax_details_Id") = Val("24")
            _Row("formno2_Id") = Val("67")
            TDSTable1.Rows.Add(_Row)

        End If
        rsTDS.Close()
    End Sub
#End Region

#Region "TDS Receipts Portion"

    ''' <summary>
    ''' Writes two tdsdetails216 headers, Id 23 with total 0 and Id 24 holding the grand total, plus
    ''' one tdsdetail2 row per Ret_TaxDed record in Rec order.
    ''' </summary>
    Private Sub FillSchedule23()
        Dim FillSel As Short
        Dim rsTDS As New Recordset
        rsTDS.Open("select * from Ret_TaxDed where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "' order by Rec", con, 3, 3)
        Dim _Row As DataRow
        Dim TotRow As DataRow = Nothing
        Dim TDSTable As New DataTable
        TDSTable = ds.Tables("tdsdetails216")
        Dim TDSTable1 As New DataTable
        TDSTable1 = ds.Tables("tdsdetail2")

        ' Accumulates Fig_10 plus Fig_11 of every record; starts at 0.
        Dim TotTDS As Double

        If rsTDS.RecordCount > 0 Then
            Do While Not rsTDS.EOF
                If FillSel = 0 Then
                    _Row = TDSTable.NewRow
                    _Row("TOT_TDS_SCHD_8870") = 0

                    _Row("tdsdetails216_Id") = Val("23")
                    _Row("formno2_Id") = Val("67")
                    TDSTable.Rows.Add(_Row)
                End If

                _Row = TDSTable1.NewRow

                ' Employer name is written blank and the area, AO type, range and AO number codes
                ' are fixed zeros; only the address comes from the record.
                _Row("employername") = ""
                _Row("employeraddress") = Trim(rsTDS.Fields("Add1").Value & "")

                _Row("tds_area_cd") = "0"
                _Row("Tds_ao_typ") = "0"
                _Row("Tds_range_cd") = Val("0")
                _Row("Tds_ao_no") = Val("0")


                _Row("circlepplrname") = Trim(rsTDS.Fields("Fig_3").Value & "")
                _Row("tan") = Trim(rsTDS.Fields("Fig_4").Value & "")

                _Row("tds_sal_income") = Val(rsTDS.Fields("Fig_5").Value & "")
                _Row("tot_gross_inc") = Val(rsTDS.Fields("Fig_6").Value & "")
                _Row("deducvia") = Val(rsTDS.Fields("Fig_7").Value & "")
                _Row("totalincome") = Val(rsTDS.Fields("Fig_8").Value & "")
                _Row("taxpayble") = Val(rsTDS.Fields("Fig_9").Value & "")
                _Row("tds") = Val(rsTDS.Fields("Fig_10").Value & "")
                _Row("Tax_paid_by_employer") = Val(rsTDS.Fields("Fig_11").Value & "")
                _Row("Tax_payable_refund") = Val(rsTDS.Fields("Fig_12").Value & "")

                _Row("tdsdetails216_Id") = Val("23")

                TDSTable1.Rows.Add(_Row)

                'TDS Schedule
                TotTDS = TotTDS + Val(rsTDS.Fields("Fig_10").Value & "") + Val(rsTDS.Fields("Fig_11").Value & "")

                ' The Id 24 header is created on the first pass, when TotTDS holds only the first
                ' record's sum; TotRow keeps a reference so the final total can replace it after
                ' the loop.
                If FillSel = 0 Then
                    _Row = TDSTable.NewRow
                    _Row("TOT_TDS_SCHD_8870") = Val(TotTDS)
                    _Row("tdsdetails216_Id") = Val("24")
                    _Row("formno2_Id") = Val("67")
                    TDSTable.Rows.Add(_Row)
                    TotRow = _Row
                End If

                FillSel = 1
                rsTDS.MoveNext()
            Loop
            ' Example: records with Fig_10/Fig_11 of 1000/0 then 500/200 store 1000 at first, then
            ' 1700 here. TotRow is set whenever the loop ran, since the first pass always assigns
            ' it.
            If TotRow IsNot Nothing Then
                TotRow("TOT_TDS_SCHD_8870") = Val(TotTDS)
            End If
        Else
            ' With no records both headers are written with a zero total.
            _Row = TDSTable.NewRow
            _Row("TOT_TDS_SCHD_8870") = 0
            _Row("tdsdetails216_Id") = Val("23")
            _Row("formno2_Id") = Val("67")
            TDSTable.Rows.Add(_Row)
            _Row = TDSTable.NewRow
            _Row("TOT_TDS_SCHD_8870") = 0
            _Row("tdsdetails216_Id") = Val("24")
            _Row("formno2_Id") = Val("67")
            TDSTable.Rows.Add(_Row)
        End If
        rsTDS.Close()
    End Sub

#End Region
#Region "Year Wise TCS on sale Schedule"
    ''' <summary>
    ''' Header totals Fig_Tot1 and Fig_Tot2 come from the first TCS record only and are written
    ''' twice, to headers 24 and 25, on either side of the first detail row. Unlike the other
    ''' schedules, nothing at all is written when there are no TCS records.
    ''' </summary>
    Private Sub FillSchedule24()
        Dim FillSel As Short
        Dim rsTDS As New Recordset
        rsTDS.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "' and D_type='TCS' order by Srno", con, 3, 3)
        Dim _Row As DataRow
        Dim TDSTable As New DataTable
        Dim TCSTable As New DataTable
        TDSTable = ds.Tables("tcsdetails2")
        TCSTable = ds.Tables("tcsdetail")

        If rsTDS.RecordCount > 0 Then
            Do While Not rsTDS.EOF
                If FillSel = 0 Then
                    _Row = TDSTable.NewRow
                    _Row("TOT_TCS_SCHD_8860") = Val(rsTDS.Fields("Fig_Tot1").Value & "")
                    _Row("TOT_TCS_SCHD_8865") = Val(rsTDS.Fields("Fig_Tot2").Value & "")
                    _Row("tcsdetails2_Id") = Val("24")
                    _Row("formno2_Id") = Val("67")
                    TDSTable.Rows.Add(_Row)
                End If
                _Row = TCSTable.NewRow

                _Row("collectorname") = Trim(rsTDS.Fields("Name_Bank").Value & "")
                _Row("collectoraddress") = Trim((Trim(rsTDS.Fields("Add_Bank1").Value & "") & " " & Trim(rsTDS.Fields("Add_Bank2").Value & "")))

                _Row("tcs_area_cd") = "0"
                _Row("tcs_ao_typ") = "0"
                _Row("tcs_range_cd") = Val("0")
                _Row("tcs_ao_no") = Val("0")

                _Row("circlepplrname") = Trim(rsTDS.Fields("Circle").Value & "")

                _Row("tan") = Trim(rsTDS.Fields("tan").Value & "")
                ' A blank or null date leaves date_of_receipt unset instead of passing an empty
                ' string to JalriviaDate.
                If (rsTDS.Fields("Date_Dep").Value & "") = "" Then
                Else
                    _Row("date_of_receipt") = JalriviaDate(rsTDS.Fields("Date_Dep").Value & "")
                End If

                _Row("amountreceived") = Val(rsTDS.Fields("Amt_Recd").Value & "")
                _Row("tcs_rate") = Val(rsTDS.Fields("Rate_Intt").Value & "")
                _Row("totaltcs") = Val(rsTDS.Fields("Bank_Amt").Value & "")
                _Row("tcscredit") = Val(rsTDS.Fields("Last_Amt").Value & "")
                ' Detail rows attach to header 24 only; header 25 gets none.
                _Row("tcsdetails2_Id") = Val("24")
                TCSTable.Rows.Add(_Row)

                If FillSel = 0 Then
                    _Row = TDSTable.NewRow
                    _Row("TOT_TCS_SCHD_8860") = Val(rsTDS.Fields("Fig_Tot1").Value & "")
                    _Row("TOT_TCS_SCHD_8865") = Val(rsTDS.Fields("Fig_Tot2").Value & "")
                    _Row("tcsdetails2_Id") = Val("25")
                    _Row("formno2_Id") = Val("67")
                    TDSTable.Rows.Add(_Row)
                End If
                FillSel = 1
                rsTDS.MoveNext()
            Loop
        End If
        rsTDS.Close()
    End Sub
#End Region

End Class

' Copies one return's house-property figures, current-year loss set-off figures and
' brought-forward loss set-off figures from ADODB recordsets into tables of the form's ds DataSet.
' Each fill method follows the same path: it runs a parameterized query over con, keyed on the
' trimmed Glcode, then loops over the records and builds one DataRow per record (or per let-out
' property). It closes the recordset at the end. Every numeric field goes through Val, so blank or
' non-numeric text becomes 0 instead of raising an error. The methods share only con, Glcode and
' ds, and can run in any order, but the named tables must already exist in ds.
Imports ADODB
Partial Public Class frmForm2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills incomefromhousedetails with summary totals and incomefromhousedetail with one row per
    ''' let-out property, and links each property row to the summary through
    ''' incomefromhousedetails_Id 6.
    ''' </summary>
    Private Sub FillSchedule6()
        ' i stays 0 only while the first record is processed, so the two summary rows are written
        ' once however many records match.
        Dim i As Short
        Dim rs As New Recordset
        Dim cmd As New Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from Ret_House where code = ?"
        ' Glcode & "" turns a Nothing code into an empty string before Trim, and the code is bound
        ' as a 255-character text parameter instead of being spliced into the SQL text.
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode & "")))
        ' Records are only read and copied here, never edited through the recordset.
        rs.Open(cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim dtincomefromhousedetails, dtincomefromhousedetail As DataTable
        dtincomefromhousedetails = New DataTable()
        ' The rows are added to the DataSet's own table, so they remain in ds after this method
        ' returns; the New DataTable created just above is replaced at once.
        dtincomefromhousedetails = ds.Tables("incomefromhousedetails")

        dtincomefromhousedetail = New DataTable()
        dtincomefromhousedetail = ds.Tables("incomefromhousedetail")

        ' When no record matches, neither table gets a row, and the recordset is still closed at
        ' the end.
        If rs.RecordCount > 0 Then
            Do Until rs.EOF
                ' First record only: this summary row, keyed 6, carries the totals, and the
                ' property rows added below point to this same id.
                If i = 0 Then
                    Dim Drdtincomefromhousedetails As DataRow
                    Drdtincomefromhousedetails = dtincomefromhousedetails.NewRow
                    ' Appending "" makes the field value text before Val, which reads the leading
                    ' number and gives 0 when there is none, so "1200.50" gives 1200.5 and ""
                    ' gives 0.
                    Drdtincomefromhousedetails("total_annual_rent") = Val(rs.Fields("Fig_307").Value & "")
                    Drdtincomefromhousedetails("total_taxpaidtoLA") = Val(rs.Fields("Fig_312").Value & "")
                    Drdtincomefromhousedetails("total_unrealised_rent") = Val(rs.Fields("Fig_334").Value & "")
                    Drdtincomefromhousedetails("total_annual_value") = Val(rs.Fields("Fig_335").Value & "")
                    Drdtincomefromhousedetails("total_30Perct_AnnualValue") = Val(rs.Fields("Fig_336").Value & "")
                    Drdtincomefromhousedetails("total_interest_payable") = Val(rs.Fields("Fig_337").Value & "")
                    Drdtincomefromhousedetails("total_balance") = Val(rs.Fields("Fig_338").Value & "")
                    Drdtincomefromhousedetails("total_rent_earlieryear") = Val(rs.Fields("Fig_345").Value & "")
                    Drdtincomefromhousedetails("Arrear_rent_us_25B") = Val(rs.Fields("Fig_346").Value & "")
                    Drdtincomefromhousedetails("Tot_Inc_hs_prop_cur_yr") = Val(rs.Fields("Fig_347").Value & "")
                    ' Val("6") stores the id as the number 6, and formno2_Id 67 is the same value
                    ' written on every summary and loss row in this file.
                    Drdtincomefromhousedetails("incomefromhousedetails_Id") = Val("6")
                    Drdtincomefromhousedetails("formno2_Id") = Val("67")
                    dtincomefromhousedetails.Rows.Add(Drdtincomefromhousedetails)
                End If

                Dim RecCount, ColCount As Integer
                RecCount = 1
                Dim drincomefromhousedetail As DataRow
                ' Each record holds up to four properties in columns suffixed H1 to H4, and
                ' ColCount picks the suffix, so Add_H2, Q2_H2 and Fig_3_H2 all describe the second
                ' property.
                For ColCount = 1 To 4
                    drincomefromhousedetail = dtincomefromhousedetail.NewRow
                    ' The trimmed address is cut into three 25-character slices. A 60-character
                    ' address gives characters 1-25, 26-50 and 51-60. Anything past character 75
                    ' is dropped, and Mid returns an empty string for a slice that starts past the
                    ' end.
                    drincomefromhousedetail("prop_address1") = Mid(Trim(rs.Fields("Add_H" & ColCount).Value & ""), 1, 25)
                    drincomefromhousedetail("prop_address2") = Mid(Trim(rs.Fields("Add_H" & ColCount).Value & ""), 26, 25)
                    drincomefromhousedetail("prop_address3") = Mid(Trim(rs.Fields("Add_H" & ColCount).Value & ""), 51, 25)
                    ' A property gets a row only when its Q2 value is nonzero, so a property whose
                    ' Q2 is blank or zero is skipped even if its address and figures are filled.
                    ' The row made by NewRow above is added to the table only inside this branch.
                    If Val(rs.Fields("Q2_H" & ColCount).Value & "") <> 0 Then
                        drincomefromhousedetail("letoutduringyear") = Val(rs.Fields("Q2_H" & ColCount).Value & "")
                        drincomefromhousedetail("annualletablevalue") = Val(rs.Fields("Fig_3_H" & ColCount).Value & "")
                        drincomefromhousedetail("taxespaidtoLA") = Val(rs.Fields("Fig_4_H" & ColCount).Value & "")
                        drincomefromhousedetail("rentunrealised") = Val(rs.Fields("Fig_5_H" & ColCount).Value & "")
                        drincomefromhousedetail("anualvalue") = Val(rs.Fields("Fig_6_H" & ColCount).Value & "")
                        drincomefromhousedetail("annualvalue30") = Val(rs.Fields("Fig_7_H" & ColCount).Value & "")
                        drincomefromhousedetail("interestpaid") = Val(rs.Fields("Fig_8_H" & ColCount).Value & "")
                        drincomefromhousedetail("balance") = Val(rs.Fields("Fig_9_H" & ColCount).Value & "")
                        drincomefromhousedetail("rentofearlieryears") = Val(rs.Fields("Fig_10_H" & ColCount).Value & "")
                        ' Every property row, from any record, is linked to summary id 6 and not
                        ' to the id 7 row written after this loop.
                        drincomefromhousedetail("incomefromhousedetails_Id") = Val("6")
                        dtincomefromhousedetail.Rows.Add(drincomefromhousedetail)
                        RecCount = RecCount + 25
                    End If
                Next
                ' Second summary row for the first record: it holds the same totals as the id 6
                ' row but is keyed 7, and it is added after that record's property rows.
                If i = 0 Then
                    Dim Drdtincomefromhousedetails As DataRow
                    Drdtincomefromhousedetails = dtincomefromhousedetails.NewRow
                    Drdtincomefromhousedetails("total_annual_rent") = Val(rs.Fields("Fig_307").Value & "")
                    Drdtincomefromhousedetails("total_taxpaidtoLA") = Val(rs.Fields("Fig_312").Value & "")
                    Drdtincomefromhousedetails("total_unrealised_rent") = Val(rs.Fields("Fig_334").Value & "")
                    Drdtincomefromhousedetails("total_annual_value") = Val(rs.Fields("Fig_335").Value & "")
                    Drdtincomefromhousedetails("total_30Perct_AnnualValue") = Val(rs.Fields("Fig_336").Value & "")
                    Drdtincomefromhousedetails("total_interest_payable") = Val(rs.Fields("Fig_337").Value & "")
                    Drdtincomefromhousedetails("total_balance") = Val(rs.Fields("Fig_338").Value & "")
                    Drdtincomefromhousedetails("total_rent_earlieryear") = Val(rs.Fields("Fig_345").Value & "")
                    Drdtincomefromhousedetails("Arrear_rent_us_25B") = Val(rs.Fields("Fig_346").Value & "")
                    Drdtincomefromhousedetails("Tot_Inc_hs_prop_cur_yr") = Val(rs.Fields("Fig_347").Value & "")
                    Drdtincomefromhousedetails("incomefromhousedetails_Id") = Val("7")
                    Drdtincomefromhousedetails("formno2_Id") = Val("67")
                    dtincomefromhousedetails.Rows.Add(Drdtincomefromhousedetails)
                End If
                ' Setting i only after both summary blocks means later records add property rows
                ' only.
                i = 1
                rs.MoveNext()
            Loop
        End If
        rs.Close()
    End Sub

    ''' <summary>
    ''' Writes one Setoff_CurrYr_losses21 row for each Ret_CurLoss record, laying out how
    ''' current-year losses are set off against each income head.
    ''' </summary>
    Private Sub FillSchedule7()
        Dim rs As New Recordset
        Dim cmd As New Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from Ret_CurLoss where code = ?"
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode & "")))
        rs.Open(cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim dtSetoff_CurrYr_losses As DataTable
        dtSetoff_CurrYr_losses = New DataTable()
        dtSetoff_CurrYr_losses = ds.Tables("Setoff_CurrYr_losses21")

        If rs.RecordCount > 0 Then
            Do Until rs.EOF

                Dim drSetoff_CurrYr_losses As DataRow
                drSetoff_CurrYr_losses = dtSetoff_CurrYr_losses.NewRow()
                ' The three losses come from single fields. In the grid below, Fig_r_c gives
                ' income head r (1 house property, 2 business, 3 short-term gains, 4 long-term
                ' gains, 5 other sources) and column c (1 income, 2 to 4 house, business and
                ' other-source loss set off, 5 amount after set-off). Salary uses the same five
                ' columns under the Fig_Sal_ prefix.
                drSetoff_CurrYr_losses("HS_PROP_LOSS") = Val(rs.Fields("Fig_8700").Value & "")
                drSetoff_CurrYr_losses("Bus_prof_loss") = Val(rs.Fields("Fig_8705").Value & "")
                drSetoff_CurrYr_losses("Oth_src_loss") = Val(rs.Fields("Fig_8710").Value & "")
                drSetoff_CurrYr_losses("Sal_inc") = Val(rs.Fields("Fig_Sal_1").Value & "")
                drSetoff_CurrYr_losses("HS_loss_setoff_sal") = Val(rs.Fields("Fig_Sal_2").Value & "")
                drSetoff_CurrYr_losses("Bus_loss_setoff_sal") = Val(rs.Fields("Fig_Sal_3").Value & "")
                drSetoff_CurrYr_losses("Oth_loss_setoff_sal") = Val(rs.Fields("Fig_Sal_4").Value & "")
                drSetoff_CurrYr_losses("Sal_after_setoff") = Val(rs.Fields("Fig_Sal_5").Value & "")
                drSetoff_CurrYr_losses("Hs_prop_inc") = Val(rs.Fields("Fig_1_1").Value & "")
                drSetoff_CurrYr_losses("HS_loss_setoff_hs_prop") = Val(rs.Fields("Fig_1_2").Value & "")
                drSetoff_CurrYr_losses("Bus_loss_setoff_hs_prop") = Val(rs.Fields("Fig_1_3").Value & "")
                drSetoff_CurrYr_losses("Oth_loss_setoff_hs_prop") = Val(rs.Fields("Fig_1_4").Value & "")
                drSetoff_CurrYr_losses("Hs_prop_after_setoff") = Val(rs.Fields("Fig_1_5").Value & "")
                drSetoff_CurrYr_losses("Bus_prof_inc") = Val(rs.Fields("Fig_2_1").Value & "")
                drSetoff_CurrYr_losses("HS_loss_setoff_bus_inc") = Val(rs.Fields("Fig_2_2").Value & "")
                drSetoff_CurrYr_losses("bus_loss_setoff_bus_inc") = Val(rs.Fields("Fig_2_3").Value & "")
                drSetoff_CurrYr_losses("oth_loss_setoff_bus_inc") = Val(rs.Fields("Fig_2_4").Value & "")
                drSetoff_CurrYr_losses("Bus_inc_after_setoff") = Val(rs.Fields("Fig_2_5").Value & "")
                drSetoff_CurrYr_losses("stcg_inc") = Val(rs.Fields("Fig_3_1").Value & "")
                drSetoff_CurrYr_losses("HS_loss_setoff_stcg") = Val(rs.Fields("Fig_3_2").Value & "")
                drSetoff_CurrYr_losses("Bus_loss_setoff_stcg") = Val(rs.Fields("Fig_3_3").Value & "")
                drSetoff_CurrYr_losses("Oth_loss_setoff_stcg") = Val(rs.Fields("Fig_3_4").Value & "")
                drSetoff_CurrYr_losses("stcg_after_setoff") = Val(rs.Fields("Fig_3_5").Value & "")
                drSetoff_CurrYr_losses("LTCG_inc") = Val(rs.Fields("Fig_4_1").Value & "")
                drSetoff_CurrYr_losses("HS_loss_setoff_LTCG") = Val(rs.Fields("Fig_4_2").Value & "")
                drSetoff_CurrYr_losses("Bus_loss_setoff_LTCG") = Val(rs.Fields("Fig_4_3").Value & "")
                drSetoff_CurrYr_losses("Oth_loss_setoff_LTCG") = Val(rs.Fields("Fig_4_4").Value & "")
                drSetoff_CurrYr_losses("LTCG_after_setoff") = Val(rs.Fields("Fig_4_5").Value & "")
                drSetoff_CurrYr_losses("oth_src_inc") = Val(rs.Fields("Fig_5_1").Value & "")
                drSetoff_CurrYr_losses("HS_loss_setoff_oth_src") = Val(rs.Fields("Fig_5_2").Value & "")
                drSetoff_CurrYr_losses("Bus_loss_setoff_oth_src") = Val(rs.Fields("Fig_5_3").Value & "")
                drSetoff_CurrYr_losses("Oth_loss_setoff_oth_src") = Val(rs.Fields("Fig_5_4").Value & "")
                drSetoff_CurrYr_losses("Oth_src_after_setoff") = Val(rs.Fields("Fig_5_5").Value & "")
                ' Total_income is copied as stored and is not recomputed from the after-set-off
                ' columns.
                drSetoff_CurrYr_losses("Total_income") = Val(rs.Fields("Fig_8720").Value & "")
                drSetoff_CurrYr_losses("formno2_Id") = Val("67")
                dtSetoff_CurrYr_losses.Rows.Add(drSetoff_CurrYr_losses)

                ' Without MoveNext the loop would never reach EOF and would keep adding rows for
                ' the same record.
                rs.MoveNext()
            Loop
        End If
        rs.Close()
    End Sub

    ''' <summary>
    ''' Writes one Setoff_bf_losses row for each Ret_PrevLoss record, covering set-off of
    ''' brought-forward loss, depreciation and allowance against each income head.
    ''' </summary>
    Private Sub FillSchedule8()
        Dim rs As New Recordset
        Dim cmd As New Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from Ret_PrevLoss where code = ?"
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode & "")))
        rs.Open(cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim dtSetoff_bf_losses As DataTable
        dtSetoff_bf_losses = New DataTable()
        dtSetoff_bf_losses = ds.Tables("Setoff_bf_losses")

        If rs.RecordCount > 0 Then
            Do Until rs.EOF
                Dim drSetoff_bf_losses As DataRow
                drSetoff_bf_losses = dtSetoff_bf_losses.NewRow()

                ' Uses the same rows r 1 to 5 as FillSchedule7, but the columns differ: 1 is
                ' income after current-year set-off, 2 is brought-forward loss, 3 is
                ' brought-forward depreciation, 4 is brought-forward allowance and 5 is income
                ' remaining. The same field names therefore carry different meanings in this
                ' table.
                drSetoff_bf_losses("Hs_prop_aft_setoff_cur_loss") = Val(rs.Fields("Fig_1_1").Value & "")
                drSetoff_bf_losses("Hs_prop_bf_loss_setoff") = Val(rs.Fields("Fig_1_2").Value & "")
                drSetoff_bf_losses("Hs_prop_bf_depre_setoff") = Val(rs.Fields("Fig_1_3").Value & "")
                drSetoff_bf_losses("Hs_prop_bf_allow_setoff") = Val(rs.Fields("Fig_1_4").Value & "")
                drSetoff_bf_losses("Hs_prop_inc_after_setoff") = Val(rs.Fields("Fig_1_5").Value & "")
                drSetoff_bf_losses("Bus_inc_aft_setoff_cur_loss") = Val(rs.Fields("Fig_2_1").Value & "")
                drSetoff_bf_losses("Bus_inc_bf_loss_setoff") = Val(rs.Fields("Fig_2_2").Value & "")
                drSetoff_bf_losses("Bus_inc_bf_depre_setoff") = Val(rs.Fields("Fig_2_3").Value & "")
                drSetoff_bf_losses("Bus_inc_bf_allow_setoff") = Val(rs.Fields("Fig_2_4").Value & "")
                drSetoff_bf_losses("Bus_inc_after_setoff") = Val(rs.Fields("Fig_2_5").Value & "")
                drSetoff_bf_losses("STCG_aft_setoff_cur_loss") = Val(rs.Fields("Fig_3_1").Value & "")
                drSetoff_bf_losses("STCG_bf_loss_setoff") = Val(rs.Fields("Fig_3_2").Value & "")
                drSetoff_bf_losses("STCG_bf_depre_setoff") = Val(rs.Fields("Fig_3_3").Value & "")
                drSetoff_bf_losses("STCG_bf_allow_setoff") = Val(rs.Fields("Fig_3_4").Value & "")
                drSetoff_bf_losses("STCG_after_setoff") = Val(rs.Fields("Fig_3_5").Value & "")
                drSetoff_bf_losses("LTCG_aft_setoff_cur_loss") = Val(rs.Fields("Fig_4_1").Value & "")
                drSetoff_bf_losses("LTCG_bf_loss_setoff") = Val(rs.Fields("Fig_4_2").Value & "")
                drSetoff_bf_losses("LTCG_bf_depre_setoff") = Val(rs.Fields("Fig_4_3").Value & "")
                drSetoff_bf_losses("LTCG_bf_allow_setoff") = Val(rs.Fields("Fig_4_4").Value & "")
                drSetoff_bf_losses("LTCG_after_setoff") = Val(rs.Fields("Fig_4_5").Value & "")
                drSetoff_bf_losses("Oth_inc_aft_setoff_cur_loss") = Val(rs.Fields("Fig_5_1").Value & "")
                drSetoff_bf_losses("Oth_inc_bf_loss_setoff") = Val(rs.Fields("Fig_5_2").Value & "")
                drSetoff_bf_losses("Oth_inc_bf_depre_setoff") = Val(rs.Fields("Fig_5_3").Value & "")
                drSetoff_bf_losses("Oth_inc_bf_allow_setoff") = Val(rs.Fields("Fig_5_4").Value & "")
                drSetoff_bf_losses("Oth_inc_after_setoff") = Val(rs.Fields("Fig_5_5").Value & "")
                ' Tot_cur_yr_inc is copied as stored and is not summed from the five after-set-off
                ' values.
                drSetoff_bf_losses("Tot_cur_yr_inc") = Val(rs.Fields("Fig_8730").Value & "")
                drSetoff_bf_losses("formno2_Id") = Val("67")
                dtSetoff_bf_losses.Rows.Add(drSetoff_bf_losses)
                rs.MoveNext()
            Loop
        End If
        ' Closing releases the cursor, while the rows already added stay in ds for whatever reads
        ' these tables next.
        rs.Close()
    End Sub
End Class

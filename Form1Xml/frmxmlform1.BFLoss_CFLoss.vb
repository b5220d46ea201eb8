' Copies a taxpayer's stored loss figures from two ADO recordsets into tables of the shared
' DataSet ds. The set-off schedule gets one row per source record, and the carried-forward
' schedule gets one row per filled assessment year plus summary rows. Both methods filter by
' Glcode with single quotes doubled. They read every field through Val so that Null or blank
' becomes 0. They rely on con being open and on ds already holding tables with the named columns.
' Neither clears rows already in its target tables, so a second call adds the same rows again.
Imports System.Data.OleDb
Partial Public Class frmxmlform1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Adds one Setoff_bf_losses row for each Ret_PrevLoss record matching Glcode; with no matching
    ''' record nothing is added and the recordset is simply closed.
    ''' </summary>
    Private Sub FillSchedule7()
        Dim rsCFLoss As New ADODB.Recordset
        ' The arguments 3, 3 are the ADO static cursor and optimistic lock values; a static cursor
        ' reports a real RecordCount, which the checks below rely on.
        rsCFLoss.Open("select * from Ret_PrevLoss where code = '" & Replace(Trim("" & Glcode), "'", "''") & "'", con, 3, 3)
        Dim dtSETOFF_BF_LOSSES As New DataTable
        ' The New DataTable is replaced at once by the DataSet's own table, so the rows added here
        ' land in ds; if ds has no table of that name this is Nothing and NewRow fails.
        dtSETOFF_BF_LOSSES = ds.Tables("Setoff_bf_losses")

        If rsCFLoss.RecordCount > 0 Then

            Do While Not rsCFLoss.EOF
                Dim drSETOFF_BF_LOSSES As DataRow ' Declare the datarow here
                drSETOFF_BF_LOSSES = dtSETOFF_BF_LOSSES.NewRow()
                With drSETOFF_BF_LOSSES
                    ''  Adding value in to the datatable
                    .Item("Hs_prop_aft_setoff_cur_loss") = Val("" & rsCFLoss.Fields("Fig_1_1").Value & "")
                    .Item("Hs_prop_bf_loss_setoff") = Val("" & rsCFLoss.Fields("Fig_1_2").Value & "")
                    .Item("Hs_prop_bf_depre_setoff") = Val("" & rsCFLoss.Fields("Fig_1_3").Value & "")
                    .Item("Hs_prop_bf_allow_setoff") = Val("" & rsCFLoss.Fields("Fig_1_4").Value & "")
                    .Item("Hs_prop_inc_after_setoff") = Val("" & rsCFLoss.Fields("Fig_1_5").Value & "")
                    .Item("Bus_inc_aft_setoff_cur_loss") = Val("" & rsCFLoss.Fields("Fig_2_1").Value & "")
                    .Item("Bus_inc_bf_loss_setoff") = Val("" & rsCFLoss.Fields("Fig_2_2").Value & "")
                    .Item("Bus_inc_bf_depre_setoff") = Val("" & rsCFLoss.Fields("Fig_2_3").Value & "")
                    .Item("Bus_inc_bf_allow_setoff") = Val("" & rsCFLoss.Fields("Fig_2_4").Value & "")
                    .Item("Bus_inc_after_setoff") = Val("" & rsCFLoss.Fields("Fig_2_5").Value & "")
                    .Item("STCG_aft_setoff_cur_loss") = Val("" & rsCFLoss.Fields("Fig_3_1").Value & "")
                    .Item("STCG_bf_loss_setoff") = Val("" & rsCFLoss.Fields("Fig_3_2").Value & "")
                    .Item("STCG_bf_depre_setoff") = Val("" & rsCFLoss.Fields("Fig_3_3").Value & "")
                    .Item("STCG_bf_allow_setoff") = Val("" & rsCFLoss.Fields("Fig_3_4").Value & "")
                    .Item("STCG_after_setoff") = Val("" & rsCFLoss.Fields("Fig_3_5").Value & "")
                    .Item("LTCG_aft_setoff_cur_loss") = Val("" & rsCFLoss.Fields("Fig_4_1").Value & "")
                    .Item("LTCG_bf_loss_setoff") = Val("" & rsCFLoss.Fields("Fig_4_2").Value & "")
                    .Item("LTCG_bf_depre_setoff") = Val("" & rsCFLoss.Fields("Fig_4_3").Value & "")
                    .Item("LTCG_bf_allow_setoff") = Val("" & rsCFLoss.Fields("Fig_4_4").Value & "")
                    .Item("LTCG_after_setoff") = Val("" & rsCFLoss.Fields("Fig_4_5").Value & "")
                    .Item("Oth_inc_aft_setoff_cur_loss") = Val("" & rsCFLoss.Fields("Fig_5_1").Value & "")
                    .Item("Oth_inc_bf_loss_setoff") = Val("" & rsCFLoss.Fields("Fig_5_2").Value & "")
                    .Item("Oth_inc_bf_depre_setoff") = Val("" & rsCFLoss.Fields("Fig_5_3").Value & "")
                    .Item("Oth_inc_bf_allow_setoff") = Val("" & rsCFLoss.Fields("Fig_5_4").Value & "")
                    .Item("Oth_inc_after_setoff") = Val("" & rsCFLoss.Fields("Fig_5_5").Value & "")
                    ' The total is read from its own stored field, not summed from the twenty-five
                    ' columns above.
                    .Item("Tot_cur_yr_inc") = Val("" & rsCFLoss.Fields("Fig_8730").Value & "")
                    ' Val("67") stores the number 67, the form id put on every row this file
                    ' writes to the form tables.
                    .Item("formno1_Id") = Val("67")

                    ' The row is added only after all columns are set, so an unknown column name
                    ' throws before a half-filled row reaches the table.
                    dtSETOFF_BF_LOSSES.Rows.Add(drSETOFF_BF_LOSSES)
                End With
                rsCFLoss.MoveNext()
            Loop
        Else
        End If
        ' Reached on both the empty and the filled path; an exception earlier leaves the recordset
        ' open.
        rsCFLoss.Close()
    End Sub
    ''' <summary>
    ''' Turns Ret_CFLoss records for Glcode into per-year rows of bf_cf_losses and into summary rows
    ''' of bf_cf_losses_yr, with the summaries taken from the first record read only.
    ''' </summary>
    Private Sub FillSchedule8()
        ' cc starts at 0 and is set to 1 after the first record, which limits both summary rows to
        ' that record.
        Dim cc As Short
        Dim rsCFLoss As New ADODB.Recordset
        rsCFLoss.Open("select * from Ret_CFLoss where code = '" & Replace(Trim("" & Glcode), "'", "''") & "'", con, 3, 3)
        Dim dtbf_cf_losses_yr As New DataTable
        dtbf_cf_losses_yr = ds.Tables("bf_cf_losses_yr")

        Dim dtbf_cf_losses As New DataTable
        dtbf_cf_losses = ds.Tables("bf_cf_losses")

        If rsCFLoss.RecordCount > 0 Then


            Dim drbf_cf_losses As DataRow
            Dim drbf_cf_losses_yr As DataRow
            Dim y As Integer
            ' A lone record is used only if some field from index 2 onward is non-blank and
            ' non-zero. If all are 0 or blank, the loop finds nothing, and MoveLast then MoveNext
            ' leave the recordset at EOF, so the Do loop adds no rows at all.
            If rsCFLoss.RecordCount = 1 Then
                rsCFLoss.MoveFirst()
                For counter1 As Integer = 2 To (rsCFLoss.Fields.Count - 1)
                    ' Both sides of And are evaluated; since Val of text such as "0.00" or "abc"
                    ' is 0, such a field counts as empty here.
                    If Trim(rsCFLoss.Fields(counter1).Value & "") <> "" And Val(rsCFLoss.Fields(counter1).Value & "") <> 0 Then
                        ' Jumps into the loop with the cursor still on the first record, skipping
                        ' the move to EOF.
                        GoTo j
                    End If
                Next
                rsCFLoss.MoveLast()
                rsCFLoss.MoveNext()
            End If
' With two or more records no emptiness check is made, and the loop starts from the first record.
j:
            Do While Not rsCFLoss.EOF

                ' The first summary row holds the Tot, SET and CF figures of the first record and
                ' carries bf_cf_losses_yr_Id 8.
                If cc = 0 Then

                    drbf_cf_losses_yr = dtbf_cf_losses_yr.NewRow()

                    With drbf_cf_losses_yr
                        '' do loop for Losses B/F and C/F both sets of data  (Future and Past)
                        '' this table holds sum upto 8th accessment year

                        .Item("Tot_bf_Hs_prop_loss") = Val("" & rsCFLoss.Fields("Fig_3_Tot").Value & "")
                        .Item("Tot_bf_spec_bus_loss") = Val("" & rsCFLoss.Fields("Fig_4_Tot").Value & "")
                        .Item("Tot_bf_oth_bus_loss") = Val("" & rsCFLoss.Fields("Fig_5_Tot").Value & "")
                        .Item("Tot_bf_bus_dep_loss") = Val("" & rsCFLoss.Fields("Fig_6_Tot").Value & "")
                        .Item("Tot_bf_alow_35_loss") = Val("" & rsCFLoss.Fields("Fig_7_Tot").Value & "")
                        .Item("Tot_bf_cap_gain_loss") = Val("" & rsCFLoss.Fields("Fig_8_Tot").Value & "")
                        .Item("Tot_bf_rce_hrs_loss") = Val("" & rsCFLoss.Fields("Fig_9_Tot").Value & "")


                        .Item("Tot_Hs_prop_loss_setoff") = Val("" & rsCFLoss.Fields("Fig_3_SET").Value & "")
                        .Item("Tot_spec_bus_setoff") = Val("" & rsCFLoss.Fields("Fig_4_SET").Value & "")
                        .Item("Tot_oth_bus_setoff") = Val("" & rsCFLoss.Fields("Fig_5_SET").Value & "")
                        .Item("Tot_bus_dep_setoff") = Val("" & rsCFLoss.Fields("Fig_6_SET").Value & "")
                        .Item("Tot_alow_35_setoff") = Val("" & rsCFLoss.Fields("Fig_7_SET").Value & "")
                        .Item("Tot_cap_gain_loss_setoff") = Val("" & rsCFLoss.Fields("Fig_8_SET").Value & "")
                        .Item("Tot_rce_hrs_loss_setoff") = Val("" & rsCFLoss.Fields("Fig_9_SET").Value & "")


                        .Item("Tot_Hs_prop_loss_cf") = Val("" & rsCFLoss.Fields("Fig_3_CF").Value & "")
                        .Item("Tot_spec_bus_loss_cf") = Val("" & rsCFLoss.Fields("Fig_4_CF").Value & "")
                        .Item("Tot_oth_bus_loss_cf") = Val("" & rsCFLoss.Fields("Fig_5_CF").Value & "")
                        .Item("Tot_bus_dep_loss_cf") = Val("" & rsCFLoss.Fields("Fig_6_CF").Value & "")
                        .Item("Tot_alow_35_loss_cf") = Val("" & rsCFLoss.Fields("Fig_7_CF").Value & "")
                        .Item("Tot_cap_gain_loss_cf") = Val("" & rsCFLoss.Fields("Fig_8_CF").Value & "")
                        .Item("Tot_rce_hrs_loss_cf") = Val("" & rsCFLoss.Fields("Fig_9_CF").Value & "")
                        .Item("bf_cf_losses_yr_Id") = Val("8")
                        .Item("formno1_Id") = Val("67")


                        dtbf_cf_losses_yr.Rows.Add(drbf_cf_losses_yr)
                    End With
                End If

                ' counter 0 to 7 picks the fields Fig_n_0 to Fig_n_7. Counter 0 is stored as
                ' Year_No 8 and the others keep their own number, so counter 0 gives 8 and counter
                ' 3 gives 3.
                y = 8
                For counter As Integer = 0 To 7
                    If counter = 0 Then
                        y = 8
                    Else
                        y = counter
                    End If
                    ' A year is skipped when its Fig_1_ value reads as 0 (zero, blank, Null or
                    ' non-numeric), whatever its other columns hold.
                    If Val(rsCFLoss.Fields("Fig_1_" & counter).Value & "") = 0 Then
                    Else

                        drbf_cf_losses = dtbf_cf_losses.NewRow()
                        With drbf_cf_losses
                            .Item("Year_No") = y
                            .Item("Ast_yr") = Val("" & rsCFLoss.Fields("Fig_1_" & counter).Value & "")
                            ' When the source date is blank, Dt_filed keeps whatever value the new
                            ' row was created with.
                            If "" & rsCFLoss.Fields("Fig_2_" & counter).Value & "" <> "" Then
                                .Item("Dt_filed") = JalriviaDate("" & rsCFLoss.Fields("Fig_2_" & counter).Value & "")
                            Else
                            End If

                            .Item("Hs_prop_loss") = Val("" & rsCFLoss.Fields("Fig_3_" & counter).Value & "")
                            .Item("Spec_bus_loss") = Val("" & rsCFLoss.Fields("Fig_4_" & counter).Value & "")
                            .Item("Oth_bus_loss") = Val("" & rsCFLoss.Fields("Fig_5_" & counter).Value & "")
                            .Item("Bus_depreciation") = Val("" & rsCFLoss.Fields("Fig_6_" & counter).Value & "")
                            .Item("Allowance_us_35_4") = Val("" & rsCFLoss.Fields("Fig_7_" & counter).Value & "")
                            .Item("Cap_gain_loss") = Val("" & rsCFLoss.Fields("Fig_8_" & counter).Value & "")
                            .Item("Rce_Hrs_Loss") = Val("" & rsCFLoss.Fields("Fig_9_" & counter).Value & "")
                            ' Every per-year row gets id 8, whichever year or record it comes
                            ' from.
                            .Item("bf_cf_losses_yr_Id") = Val("8")
                            dtbf_cf_losses.Rows.Add(drbf_cf_losses)
                        End With
                    End If
                Next
                ' The second summary row repeats the same first-record values as the row above,
                ' but with bf_cf_losses_yr_Id 9.
                If cc = 0 Then
                    drbf_cf_losses_yr = dtbf_cf_losses_yr.NewRow()

                    With drbf_cf_losses_yr
                        '' do loop for Losses B/F and C/F both sets of data  (Future and Past)
                        '' this table holds sum upto 8th accessment year

                        .Item("Tot_bf_Hs_prop_loss") = Val("" & rsCFLoss.Fields("Fig_3_Tot").Value & "")
                        .Item("Tot_bf_spec_bus_loss") = Val("" & rsCFLoss.Fields("Fig_4_Tot").Value & "")
                        .Item("Tot_bf_oth_bus_loss") = Val("" & rsCFLoss.Fields("Fig_5_Tot").Value & "")
                        .Item("Tot_bf_bus_dep_loss") = Val("" & rsCFLoss.Fields("Fig_6_Tot").Value & "")
                        .Item("Tot_bf_alow_35_loss") = Val("" & rsCFLoss.Fields("Fig_7_Tot").Value & "")
                        .Item("Tot_bf_cap_gain_loss") = Val("" & rsCFLoss.Fields("Fig_8_Tot").Value & "")
                        .Item("Tot_bf_rce_hrs_loss") = Val("" & rsCFLoss.Fields("Fig_9_Tot").Value & "")


                        .Item("Tot_Hs_prop_loss_setoff") = Val("" & rsCFLoss.Fields("Fig_3_SET").Value & "")
                        .Item("Tot_spec_bus_setoff") = Val("" & rsCFLoss.Fields("Fig_4_SET").Value & "")
                        .Item("Tot_oth_bus_setoff") = Val("" & rsCFLoss.Fields("Fig_5_SET").Value & "")
                        .Item("Tot_bus_dep_setoff") = Val("" & rsCFLoss.Fields("Fig_6_SET").Value & "")
                        .Item("Tot_alow_35_setoff") = Val("" & rsCFLoss.Fields("Fig_7_SET").Value & "")
                        .Item("Tot_cap_gain_loss_setoff") = Val("" & rsCFLoss.Fields("Fig_8_SET").Value & "")
                        .Item("Tot_rce_hrs_loss_setoff") = Val("" & rsCFLoss.Fields("Fig_9_SET").Value & "")


                        .Item("Tot_Hs_prop_loss_cf") = Val("" & rsCFLoss.Fields("Fig_3_CF").Value & "")
                        .Item("Tot_spec_bus_loss_cf") = Val("" & rsCFLoss.Fields("Fig_4_CF").Value & "")
                        .Item("Tot_oth_bus_loss_cf") = Val("" & rsCFLoss.Fields("Fig_5_CF").Value & "")
                        .Item("Tot_bus_dep_loss_cf") = Val("" & rsCFLoss.Fields("Fig_6_CF").Value & "")
                        .Item("Tot_alow_35_loss_cf") = Val("" & rsCFLoss.Fields("Fig_7_CF").Value & "")
                        .Item("Tot_cap_gain_loss_cf") = Val("" & rsCFLoss.Fields("Fig_8_CF").Value & "")
                        .Item("Tot_rce_hrs_loss_cf") = Val("" & rsCFLoss.Fields("Fig_9_CF").Value & "")
                        .Item("bf_cf_losses_yr_Id") = Val("9")
                        .Item("formno1_Id") = Val("67")


                        dtbf_cf_losses_yr.Rows.Add(drbf_cf_losses_yr)
                    End With
                End If
                ' Later records add only per-year rows, so their Tot, SET and CF fields are never
                ' read.
                cc = 1
                rsCFLoss.MoveNext()
            Loop
        End If

        ' Also reached when no record matched, in which case no rows are added to either table.
        rsCFLoss.Close()
    End Sub
End Class

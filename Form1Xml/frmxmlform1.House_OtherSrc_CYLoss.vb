' Copies a client's house-property, other-sources and current-year loss set-off figures into
' tables of the shared DataSet ds. The figures come from three database tables, selected by the
' code in Glcode over the shared connection con. Each method opens a parameterised static
' recordset, turns each record into new DataRows and closes the recordset; nothing is written back
' to the database. Missing or non-numeric fields become 0, and every row except the house detail
' rows gets formno1_Id 67. ds must already hold the named tables, and every call appends rows, so
' calling a method twice duplicates them.
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports Microsoft.Win32
Imports ADODB

Partial Public Class frmxmlform1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds the house-property schedule from Ret_House. Only the first record adds summary rows
    ''' to incomefromhousedetails: two rows with the same totals, ids 4 and 5. Every record adds up
    ''' to four property rows to incomefromhousedetail, one for each slot H1 to H4 whose Q2 value is
    ''' nonzero.
    ''' </summary>
    Private Sub FillSchedule4()
        '****************************SCHEDULE4*****************************

        Dim i As Short
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from Ret_House where code = ?"
        ' Glcode & "" turns Nothing into an empty string before Trim, so the parameter always gets
        ' a string of at most 255 characters.
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode & "")))
        ' A static cursor gives a real RecordCount; a forward-only cursor reports -1, and the
        ' check below would then skip every record.
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim dtIncome As DataTable
        Dim dtHouse As New DataTable
        dtHouse = ds.Tables("incomefromhousedetails")
        dtIncome = New DataTable
        dtIncome = ds.Tables("incomefromhousedetail")
        If rs.RecordCount > 0 Then
            While Not rs.EOF
                If i = 0 Then
                    Dim drHouse As DataRow
                    drHouse = dtHouse.NewRow()
                    ' Joining the field with "" turns a Null into "", and Val("") is 0. Val reads
                    ' only the leading number, so "12abc" gives 12.
                    drHouse("total_annual_rent") = Val(rs.Fields("Fig_307").Value & "")
                    drHouse("total_taxpaidtoLA") = Val(rs.Fields("Fig_312").Value & "")
                    drHouse("total_unrealised_rent") = Val(rs.Fields("Fig_334").Value & "")
                    drHouse("total_annual_value") = Val(rs.Fields("Fig_335").Value & "")
                    drHouse("total_30Perct_AnnualValue") = Val(rs.Fields("Fig_336").Value & "")
                    drHouse("total_interest_payable") = Val(rs.Fields("Fig_337").Value & "")
                    drHouse("total_balance") = Val(rs.Fields("Fig_338").Value & "")
                    drHouse("total_rent_earlieryear") = Val(rs.Fields("Fig_345").Value & "")
                    drHouse("Arrear_rent_us_25B") = Val(rs.Fields("Fig_346").Value & "")
                    drHouse("Tot_Inc_hs_prop_cur_yr") = Val(rs.Fields("Fig_347").Value & "")
                    ' The property rows added below also carry id 4, so they belong with this
                    ' summary row and not the id-5 row.
                    drHouse("incomefromhousedetails_Id") = Val("4")
                    drHouse("formno1_Id") = Val("67")


                    dtHouse.Rows.Add(drHouse)

                End If




                Dim Row As DataRow
                Dim k As Integer
                Dim j As Integer

                ' j is the start position within each address field, and it advances by 25 only
                ' when a row is actually added. For example, if only H1 and H3 have nonzero Q2,
                ' H1's row gets characters 1 to 25 and H3's row gets characters 26 to 50.
                j = 1
                For k = 1 To 4
                    ' The row is created before the test, and when Q2 is zero it is never added,
                    ' so it is simply dropped.
                    Row = dtIncome.NewRow()

                    Row("prop_address1") = Mid(Trim(rs.Fields("Add_H1").Value & ""), j, 25)
                    Row("prop_address2") = Mid(Trim(rs.Fields("Add_H2").Value & ""), j, 25)
                    Row("prop_address3") = Mid(Trim(rs.Fields("Add_H3").Value & ""), j, 25)


                    ' k builds the column names; for k = 3 this reads Q2_H3 and then Fig_3_H3
                    ' through Fig_10_H3.
                    If Val(rs.Fields("Q2_H" & k).Value & "") <> 0 Then
                        Row("letoutduringyear") = Val(rs.Fields("Q2_H" & k).Value & "")
                        Row("annualletablevalue") = Val(rs.Fields("Fig_3_H" & k).Value & "")
                        Row("taxespaidtoLA") = Val(rs.Fields("Fig_4_H" & k).Value & "")
                        Row("rentunrealised") = Val(rs.Fields("Fig_5_H" & k).Value & "")
                        Row("anualvalue") = Val(rs.Fields("Fig_6_H" & k).Value & "")
                        Row("annualvalue30") = Val(rs.Fields("Fig_7_H" & k).Value & "")
                        Row("interestpaid") = Val(rs.Fields("Fig_8_H" & k).Value & "")
                        Row("balance") = Val(rs.Fields("Fig_9_H" & k).Value & "")
                        Row("rentofearlieryears") = Val(rs.Fields("Fig_10_H" & k).Value & "")


                        Row("incomefromhousedetails_Id") = Val("4")

                        dtIncome.Rows.Add(Row)
                        j = j + 25
                    End If


                Next

                ''Changes To insert record for Previous YR
                If i = 0 Then
                    ' The second summary row repeats the first one's totals under id 5. It is
                    ' added only for the first record, after that record's property rows.
                    Dim drHouse_PREVYR As DataRow
                    drHouse_PREVYR = dtHouse.NewRow()
                    drHouse_PREVYR("total_annual_rent") = Val(rs.Fields("Fig_307").Value & "")
                    drHouse_PREVYR("total_taxpaidtoLA") = Val(rs.Fields("Fig_312").Value & "")
                    drHouse_PREVYR("total_unrealised_rent") = Val(rs.Fields("Fig_334").Value & "")
                    drHouse_PREVYR("total_annual_value") = Val(rs.Fields("Fig_335").Value & "")
                    drHouse_PREVYR("total_30Perct_AnnualValue") = Val(rs.Fields("Fig_336").Value & "")
                    drHouse_PREVYR("total_interest_payable") = Val(rs.Fields("Fig_337").Value & "")
                    drHouse_PREVYR("total_balance") = Val(rs.Fields("Fig_338").Value & "")
                    drHouse_PREVYR("total_rent_earlieryear") = Val(rs.Fields("Fig_345").Value & "")
                    drHouse_PREVYR("Arrear_rent_us_25B") = Val(rs.Fields("Fig_346").Value & "")
                    drHouse_PREVYR("Tot_Inc_hs_prop_cur_yr") = Val(rs.Fields("Fig_347").Value & "")

                    drHouse_PREVYR("incomefromhousedetails_Id") = Val("5")
                    drHouse_PREVYR("formno1_Id") = Val("67")

                    dtHouse.Rows.Add(drHouse_PREVYR)
                End If


                i = 1
                ' Without MoveNext the loop never reaches EOF.
                rs.MoveNext()
            End While
        End If
        rs.Close()
        ' '**************************END*SCHEDULE4****************************


    End Sub

    ''' <summary>
    ''' Copies each Ret_Other record into one OtherSources_Income row. Several matching records give
    ''' several rows, and none are treated specially.
    ''' </summary>
    Private Sub FillSchedule5()
        'To Fill the values for Income from Other Sources

        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from Ret_Other where code = ?"
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode & "")))
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim dtSch5 As New DataTable
        dtSch5 = ds.Tables("OtherSources_Income")
        If rs.RecordCount > 0 Then
            While Not rs.EOF
                Dim drSch5 As DataRow
                drSch5 = dtSch5.NewRow()

                ' The income figures come first, then the deductions, then the race-horse and
                ' lottery figures. Each is copied as stored and not recomputed.
                drSch5("oth_dividends") = Val(rs.Fields("Fig_460").Value & "")
                drSch5("oth_interest") = Val(rs.Fields("Fig_461").Value & "")
                drSch5("oth_rent") = Val(rs.Fields("Fig_462").Value & "")
                drSch5("oth_other") = Val(rs.Fields("Fig_464").Value & "")
                drSch5("oth_total") = Val(rs.Fields("Fig_470").Value & "")

                ' These values are the section 57 expenses, depreciation and their total, taken as
                ' stored, not summed here.
                drSch5("oth_expenses") = Val(rs.Fields("Fig_3010").Value & "")
                drSch5("oth_depreciation") = Val(rs.Fields("Fig_3015").Value & "")
                drSch5("total_ded_Sec57") = Val(rs.Fields("Fig_3020").Value & "")
                drSch5("oth_balance") = Val(rs.Fields("Fig_473").Value & "")
                drSch5("income_race_horses") = Val(rs.Fields("Fig_474").Value & "")

                drSch5("ded_race_horses") = Val(rs.Fields("Fig_475").Value & "")
                drSch5("bal_race_horses") = Val(rs.Fields("Fig_476").Value & "")
                drSch5("income_lottery") = Val(rs.Fields("Fig_477").Value & "")
                drSch5("income_other_sources") = Val(rs.Fields("Fig_499").Value & "")
                drSch5("formno1_Id") = Val("67")

                dtSch5.Rows.Add(drSch5)
                rs.MoveNext()

            End While

        End If
        rs.Close()


        '**********************END*SCHEDULE5***********************************

    End Sub
    ''' <summary>
    ''' Copies each Ret_CurLoss record into one Setoff_CurrYr_losses row, taking the current-year
    ''' losses and how they were set off against each income head.
    ''' </summary>
    Private Sub FillSchedule6()
        ' to add values for schedule 6
        '*******************SCHEDULE6*************************************

        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from Ret_CurLoss where code = ?"
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode & "")))
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim dtcurr_loss As New DataTable
        dtcurr_loss = ds.Tables("Setoff_CurrYr_losses")
        If rs.RecordCount > 0 Then
            While Not rs.EOF
                Dim drS6 As DataRow
                drS6 = dtcurr_loss.NewRow()

                ' The first three fields are the loss available under each head: house property,
                ' business and other sources.
                drS6("HS_PROP_LOSS") = Val(rs.Fields("Fig_8700").Value & "")
                drS6("Bus_prof_loss") = Val(rs.Fields("Fig_8705").Value & "")
                drS6("Oth_src_loss") = Val(rs.Fields("Fig_8710").Value & "")
                ' Fig_r_c forms a grid, judging by the target column names. Rows r 1 to 5 are
                ' house property, business, short-term gains, long-term gains and other sources.
                ' Columns c are 1 for income, 2 to 4 for the house, business and other-source
                ' losses set off, and 5 for what remains after set-off.
                drS6("Hs_prop_inc") = Val(rs.Fields("Fig_1_1").Value & "")
                drS6("HS_loss_setoff_hs_prop") = Val(rs.Fields("Fig_1_2").Value & "")
                drS6("Bus_loss_setoff_hs_prop") = Val(rs.Fields("Fig_1_3").Value & "")
                drS6("Oth_loss_setoff_hs_prop") = Val(rs.Fields("Fig_1_4").Value & "")
                drS6("Hs_prop_after_setoff") = Val(rs.Fields("Fig_1_5").Value & "")
                drS6("Bus_prof_inc") = Val(rs.Fields("Fig_2_1").Value & "")
                drS6("HS_loss_setoff_bus_inc") = Val(rs.Fields("Fig_2_2").Value & "")
                drS6("bus_loss_setoff_bus_inc") = Val(rs.Fields("Fig_2_3").Value & "")
                drS6("oth_loss_setoff_bus_inc") = Val(rs.Fields("Fig_2_4").Value & "")
                drS6("Bus_inc_after_setoff") = Val(rs.Fields("Fig_2_5").Value & "")
                drS6("stcg_inc") = Val(rs.Fields("Fig_3_1").Value & "")

                drS6("HS_loss_setoff_stcg") = Val(rs.Fields("Fig_3_2").Value & "")
                drS6("Bus_loss_setoff_stcg") = Val(rs.Fields("Fig_3_3").Value & "")
                drS6("Oth_loss_setoff_stcg") = Val(rs.Fields("Fig_3_4").Value & "")
                drS6("stcg_after_setoff") = Val(rs.Fields("Fig_3_5").Value & "")
                drS6("LTCG_inc") = Val(rs.Fields("Fig_4_1").Value & "")
                drS6("HS_loss_setoff_LTCG") = Val(rs.Fields("Fig_4_2").Value & "")
                drS6("Bus_loss_setoff_LTCG") = Val(rs.Fields("Fig_4_3").Value & "")
                drS6("Oth_loss_setoff_LTCG") = Val(rs.Fields("Fig_4_4").Value & "")
                drS6("LTCG_after_setoff") = Val(rs.Fields("Fig_4_5").Value & "")
                drS6("oth_src_inc") = Val(rs.Fields("Fig_5_1").Value & "")

                drS6("HS_loss_setoff_oth_src") = Val(rs.Fields("Fig_5_2").Value & "")
                drS6("Bus_loss_setoff_oth_src") = Val(rs.Fields("Fig_5_3").Value & "")
                drS6("Oth_loss_setoff_oth_src") = Val(rs.Fields("Fig_5_4").Value & "")
                drS6("Oth_src_after_setoff") = Val(rs.Fields("Fig_5_5").Value & "")
                ' Total_income is read from its own field, not summed from the after-set-off
                ' columns, so it keeps whatever the database holds.
                drS6("Total_income") = Val(rs.Fields("Fig_8720").Value & "")
                drS6("formno1_Id") = Val("67")

                dtcurr_loss.Rows.Add(drS6)
                rs.MoveNext()
            End While

        End If
        ' The recordset is closed only on this normal path; an exception while filling rows leaves
        ' it open.
        rs.Close()

    End Sub
End Class

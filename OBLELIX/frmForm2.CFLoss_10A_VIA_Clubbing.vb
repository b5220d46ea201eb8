' Copies one client's return data, picked by Glcode over the ADODB connection con, into tables of
' the shared DataSet ds: brought-forward and carried-forward losses, 10A-style deductions, VI-A
' deduction codes and rows of ret_Taxes marked CLUB. Each FillSchedule method opens a static
' recordset on one source table filtered by the client code and walks it. It appends header rows
' carrying a fixed *_Id (9, 10, 11 or 12) and formno2_Id 67, plus detail rows carrying the same
' *_Id, so each detail row links to its header through that value. The methods share only Glcode,
' con and ds, and each closes its recordset before returning.
Imports ADODB

Partial Public Class frmForm2
    Inherits System.Windows.Forms.Form

#Region "Schedule Table Fucntions"

#Region "Schedule Category and Population"

    Private Sub FillSchedule9()
        Dim firstrecord As Short
        Dim rsMain As New ADODB.Recordset
        ' Single quotes in the code are doubled so the value can sit inside the quoted SQL
        ' literal. The static cursor gives a usable RecordCount, which the branches below rely on.
        rsMain.Open("select * from Ret_CFLoss where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)

        Dim DtTable As New DataTable
        Dim DTRow As DataRow
        Dim LossBFCF_dt As New DataTable
        Dim LossBFCF As DataRow
        DtTable = ds.Tables("bf_cf_losses_yr")
        LossBFCF_dt = ds.Tables("bf_cf_losses")

        If rsMain.RecordCount > 0 Then
            ' A lone record is loaded only if some field from index 2 onward holds a nonblank,
            ' nonzero value. Otherwise MoveLast then MoveNext leaves the cursor at EOF, so the
            ' loop below does nothing. With two or more records this check is skipped and every
            ' record is read.
            If rsMain.RecordCount = 1 Then
                rsMain.MoveFirst()
                For counter1 As Integer = 2 To rsMain.Fields.Count - 1
                    If Trim(rsMain.Fields(counter1).Value & "") <> "" And Val(rsMain.Fields(counter1).Value & "") <> 0 Then
                        GoTo ReadRecords
                    End If
                Next
                rsMain.MoveLast()
                rsMain.MoveNext()
            End If
ReadRecords:
            While rsMain.EOF = False

                ' Totals come only from the first record. This row gets bf_cf_losses_yr_Id 9, and
                ' an identical row with Id 10 is added after the year rows, so the first record
                ' yields two total rows.
                If firstrecord = 0 Then

                    DTRow = DtTable.NewRow
                    DTRow("Tot_bf_Hs_prop_loss") = Val(rsMain.Fields("Fig_3_Tot").Value & "")  'Sch9(iii)(d)
                    DTRow("Tot_bf_spec_bus_loss") = Val(rsMain.Fields("Fig_4_Tot").Value & "")
                    DTRow("Tot_bf_oth_bus_loss") = Val(rsMain.Fields("Fig_5_Tot").Value & "")
                    DTRow("Tot_bf_bus_dep_loss") = Val(rsMain.Fields("Fig_6_Tot").Value & "")
                    DTRow("Tot_bf_alow_35_loss") = Val(rsMain.Fields("Fig_7_Tot").Value & "")
                    DTRow("Tot_bf_cap_gain_loss") = Val(rsMain.Fields("Fig_8_Tot").Value & "")
                    DTRow("Tot_bf_rce_hrs_loss") = Val(rsMain.Fields("Fig_9_Tot").Value & "")
                    DTRow("Tot_Hs_prop_loss_setoff") = Val(rsMain.Fields("Fig_3_SET").Value & "")  'Sch9(iii)(e)
                    DTRow("Tot_spec_bus_setoff") = Val(rsMain.Fields("Fig_4_SET").Value & "")
                    DTRow("Tot_oth_bus_setoff") = Val(rsMain.Fields("Fig_5_SET").Value & "")
                    DTRow("Tot_bus_dep_setoff") = Val(rsMain.Fields("Fig_6_SET").Value & "")
                    DTRow("Tot_alow_35_setoff") = Val(rsMain.Fields("Fig_7_SET").Value & "")
                    DTRow("Tot_cap_gain_loss_setoff") = Val(rsMain.Fields("Fig_8_SET").Value & "")
                    DTRow("Tot_rce_hrs_loss_setoff") = Val(rsMain.Fields("Fig_9_SET").Value & "")
                    DTRow("Tot_Hs_prop_loss_cf") = Val(rsMain.Fields("Fig_3_CF").Value & "")  'Sch9(iii)(f)
                    DTRow("Tot_spec_bus_loss_cf") = Val(rsMain.Fields("Fig_4_CF").Value & "")
                    DTRow("Tot_oth_bus_loss_cf") = Val(rsMain.Fields("Fig_5_CF").Value & "")
                    DTRow("Tot_bus_dep_loss_cf") = Val(rsMain.Fields("Fig_6_CF").Value & "")
                    DTRow("Tot_alow_35_loss_cf") = Val(rsMain.Fields("Fig_7_CF").Value & "")
                    DTRow("Tot_cap_gain_loss_cf") = Val(rsMain.Fields("Fig_8_CF").Value & "")
                    DTRow("Tot_rce_hrs_loss_cf") = Val(rsMain.Fields("Fig_9_CF").Value & "")
                    DTRow("bf_cf_losses_yr_Id") = Val("9")
                    DTRow("formno2_Id") = Val("67")
                    DtTable.Rows.Add(DTRow)
                End If

                'Schedule 9-(iii)(g) (i)-(viii) 
                Dim SrNo As Integer
                ' SrNo counts down as f counts up: f = 0 gives Year_No 8 and f = 7 gives Year_No
                ' 1. It is decremented even for skipped slots, so a year keeps its number when
                ' earlier slots are empty.
                SrNo = 8
                For f As Integer = 0 To 7

                    ' A slot is written only when its Fig_1 value is nonzero. A blank or
                    ' non-numeric value reads as 0 through Val, and the slot is skipped.
                    If Not Val(rsMain.Fields("Fig_1_" & f).Value & "") = 0 Then
                        LossBFCF = LossBFCF_dt.NewRow
                        LossBFCF("Year_No") = SrNo
                        LossBFCF("Ast_yr") = Val(rsMain.Fields("Fig_1_" & f).Value & "")
                        ' Dt_filed is left unset when the date field is blank, so JalriviaDate is never
                        ' called with an empty string.
                        If (rsMain.Fields("Fig_2_" & f).Value & "") = "" Then
                        Else

                            LossBFCF("Dt_filed") = JalriviaDate(rsMain.Fields("Fig_2_" & f).Value & "")
                        End If
                        ' Each loss column maps to the Fig_3 to Fig_9 field of the same slot index
                        ' f, matching the order used in the total rows.
                        LossBFCF("Hs_prop_loss") = Val(rsMain.Fields("Fig_3_" & f).Value & "")
                        LossBFCF("Spec_bus_loss") = Val(rsMain.Fields("Fig_4_" & f).Value & "")
                        LossBFCF("Oth_bus_loss") = Val(rsMain.Fields("Fig_5_" & f).Value & "")
                        LossBFCF("Bus_depreciation") = Val(rsMain.Fields("Fig_6_" & f).Value & "")
                        LossBFCF("Allowance_us_35_4") = Val(rsMain.Fields("Fig_7_" & f).Value & "")
                        LossBFCF("Cap_gain_loss") = Val(rsMain.Fields("Fig_8_" & f).Value & "")
                        LossBFCF("Rce_Hrs_Loss") = Val(rsMain.Fields("Fig_9_" & f).Value & "")
                        LossBFCF("bf_cf_losses_yr_Id") = Val("9")
                        LossBFCF_dt.Rows.Add(LossBFCF)
                    End If
                    SrNo = SrNo - 1
                Next
                ' This row carries the same values as the first total row, but is tagged 10
                ' instead of 9.
                If firstrecord = 0 Then

                    DTRow = DtTable.NewRow
                    DTRow("Tot_bf_Hs_prop_loss") = Val(rsMain.Fields("Fig_3_Tot").Value & "")  'Sch9(iii)(d)
                    DTRow("Tot_bf_spec_bus_loss") = Val(rsMain.Fields("Fig_4_Tot").Value & "")
                    DTRow("Tot_bf_oth_bus_loss") = Val(rsMain.Fields("Fig_5_Tot").Value & "")
                    DTRow("Tot_bf_bus_dep_loss") = Val(rsMain.Fields("Fig_6_Tot").Value & "")
                    DTRow("Tot_bf_alow_35_loss") = Val(rsMain.Fields("Fig_7_Tot").Value & "")
                    DTRow("Tot_bf_cap_gain_loss") = Val(rsMain.Fields("Fig_8_Tot").Value & "")
                    DTRow("Tot_bf_rce_hrs_loss") = Val(rsMain.Fields("Fig_9_Tot").Value & "")
                    DTRow("Tot_Hs_prop_loss_setoff") = Val(rsMain.Fields("Fig_3_SET").Value & "")  'Sch9(iii)(e)
                    DTRow("Tot_spec_bus_setoff") = Val(rsMain.Fields("Fig_4_SET").Value & "")
                    DTRow("Tot_oth_bus_setoff") = Val(rsMain.Fields("Fig_5_SET").Value & "")
                    DTRow("Tot_bus_dep_setoff") = Val(rsMain.Fields("Fig_6_SET").Value & "")
                    DTRow("Tot_alow_35_setoff") = Val(rsMain.Fields("Fig_7_SET").Value & "")
                    DTRow("Tot_cap_gain_loss_setoff") = Val(rsMain.Fields("Fig_8_SET").Value & "")
                    DTRow("Tot_rce_hrs_loss_setoff") = Val(rsMain.Fields("Fig_9_SET").Value & "")
                    DTRow("Tot_Hs_prop_loss_cf") = Val(rsMain.Fields("Fig_3_CF").Value & "")  'Sch9(iii)(f)
                    DTRow("Tot_spec_bus_loss_cf") = Val(rsMain.Fields("Fig_4_CF").Value & "")
                    DTRow("Tot_oth_bus_loss_cf") = Val(rsMain.Fields("Fig_5_CF").Value & "")
                    DTRow("Tot_bus_dep_loss_cf") = Val(rsMain.Fields("Fig_6_CF").Value & "")
                    DTRow("Tot_alow_35_loss_cf") = Val(rsMain.Fields("Fig_7_CF").Value & "")
                    DTRow("Tot_cap_gain_loss_cf") = Val(rsMain.Fields("Fig_8_CF").Value & "")
                    DTRow("Tot_rce_hrs_loss_cf") = Val(rsMain.Fields("Fig_9_CF").Value & "")
                    DTRow("bf_cf_losses_yr_Id") = Val("10")
                    DTRow("formno2_Id") = Val("67")
                    DtTable.Rows.Add(DTRow)
                End If
                ' Setting the flag after the first pass stops later records from adding total
                ' rows; they add only year rows.
                firstrecord = 1

                rsMain.MoveNext()
            End While

        End If

        rsMain.Close()
    End Sub

    Private Sub FillSchedule10()

        Dim rsMain As New ADODB.Recordset
        rsMain.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)

        Dim DtTable As New DataTable
        Dim DTRow As DataRow
        DtTable = ds.Tables("deduction10A_SCH9")
        If rsMain.RecordCount > 0 Then
            ' Every record becomes one deduction10A_SCH9 row. No separate header row is written by
            ' this method.
            While rsMain.EOF = False
                DTRow = DtTable.NewRow
                ' Each flag is '1' only when the numeric field equals exactly 1. Blank, 0 or any
                ' other value gives '2'; for example, a blank Num_10A reads as 0 and stores '2'.
                If Val(rsMain.Fields("Num_10A").Value & "") = 1 Then
                    DTRow("Sec_10A_flg") = "1"c
                Else
                    DTRow("Sec_10A_flg") = "2"c
                End If
                DTRow("Amt_ded_sec_10A") = Val(rsMain.Fields("Fig_8800").Value & "")
                If Val(rsMain.Fields("Num_10AA").Value & "") = 1 Then
                    DTRow("Sec_10AA_flg") = "1"c
                Else
                    DTRow("Sec_10AA_flg") = "2"c
                End If
                DTRow("Amt_ded_sec_10AA") = Val(rsMain.Fields("Fig_8805").Value & "")
                If Val(rsMain.Fields("Num_10B").Value & "") = 1 Then
                    DTRow("Sec_10B_flg") = "1"c
                Else
                    DTRow("Sec_10B_flg") = "2"c
                End If
                DTRow("Amt_ded_sec_10B") = Val(rsMain.Fields("Fig_8810").Value & "")
                If Val(rsMain.Fields("Num_10BA").Value & "") = 1 Then
                    DTRow("Sec_10BA_flg") = "1"c
                Else
                    DTRow("Sec_10BA_flg") = "2"c
                End If
                DTRow("Amt_ded_sec_10BA") = Val(rsMain.Fields("Fig_8815").Value & "")
                ' The total is copied from its own field, not summed from the four amounts above,
                ' so it can differ from their sum if the source does.
                DTRow("Tot_amt_ded_us_10") = Val(rsMain.Fields("Fig_8830").Value & "")
                DTRow("formno2_Id") = Val("67")

                DtTable.Rows.Add(DTRow)
                rsMain.MoveNext()
            End While

        End If

        rsMain.Close()
    End Sub

    Private Sub FillSchedule11()
        Dim firstrecord As Short
        Dim rsMain As New ADODB.Recordset
        rsMain.Open("select * from ret_Misc where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)

        Dim DtTable As New DataTable
        Dim DTRow As DataRow
        Dim DTViaDeduction11 As New DataTable
        Dim ViaDeduction11 As DataRow
        DtTable = ds.Tables("viadeductions")
        DTViaDeduction11 = ds.Tables("deductions-vi-a")

        If rsMain.RecordCount > 0 Then
            While rsMain.EOF = False

                ' One viadeductions header with Id 11 is added for the first record, and every
                ' code row points to it through viadeductions_Id.
                If firstrecord = 0 Then
                    DTRow = DtTable.NewRow
                    DTRow("viadeductions_Id") = Val("11")
                    DTRow("formno2_Id") = Val("67")
                    DtTable.Rows.Add(DTRow)
                End If
                ' Fields are scanned from index 1, so field 0 is never considered. A field yields
                ' a row only when its value is nonzero and the last three characters of its name,
                ' read by Val, match one of the listed codes.
                For counter As Integer = 1 To rsMain.Fields.Count - 1
                    If Val(rsMain.Fields(counter).Value & "") = 0 Then
                    Else
                        Dim intcolumnname As Double
                        ' For a field whose name ends in 262 and holds 5000, one row with viacode
                        ' 262 and amount 5000 is added. If the last three characters start with a
                        ' letter, Val gives 0 and no case matches.
                        intcolumnname = Val(Strings.Right(rsMain.Fields(counter).Name, 3))
                        Select Case intcolumnname
                            Case 262, 235, 236, 237, 240, 239, 242, 243, 248, 292, 295, 256, 257, 252, 275, 282, 283
                                ViaDeduction11 = DTViaDeduction11.NewRow
                                ViaDeduction11("viacode") = Val(Strings.Right(rsMain.Fields(counter).Name, 3))
                                ViaDeduction11("viacodeamount") = Val(rsMain.Fields(counter).Value & "")
                                ViaDeduction11("viadeductions_Id") = Val("11")
                                DTViaDeduction11.Rows.Add(ViaDeduction11)
                        End Select
                    End If
                Next

                firstrecord = 1
                rsMain.MoveNext()
            End While

        End If

        rsMain.Close()
    End Sub

    Private Sub FillSchedule12()
        Dim firstrecord As Short
        Dim rsMain As New ADODB.Recordset
        ' Only rows with D_TYPE 'CLUB' for the client are read.
        rsMain.Open("select * from ret_Taxes where D_TYPE='CLUB' and code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1)

        Dim DtTable As New DataTable
        Dim DTRow As DataRow
        Dim dtOtherpersonIncome2 As New DataTable
        Dim OtherpersonIncome2 As DataRow
        DtTable = ds.Tables("OtherPersonIncome2")
        dtOtherpersonIncome2 = ds.Tables("OtherPersonIncome")

        If rsMain.RecordCount > 0 Then
            While rsMain.EOF = False
                ' The OtherPersonIncome2 header with Id 12 is written once, for the first record.
                ' The Else branch below writes it when there are no records, so the header exists
                ' in both cases.
                If firstrecord = 0 Then
                    DTRow = DtTable.NewRow
                    DTRow("OtherPersonIncome2_Id") = Val("12")
                    DTRow("formno2_Id") = Val("67")
                    DtTable.Rows.Add(DTRow)
                End If
                OtherpersonIncome2 = dtOtherpersonIncome2.NewRow
                OtherpersonIncome2("nameofperson") = Trim(rsMain.Fields("Name_Bank").Value & "")
                OtherpersonIncome2("relationship") = Trim(rsMain.Fields("Add_Bank1").Value & "")
                ' nature_of_income is stored as the numeric value of Add_Bank2, so non-numeric
                ' text becomes 0. Name and relationship are kept as trimmed text.
                OtherpersonIncome2("nature_of_income") = Val(rsMain.Fields("Add_Bank2").Value & "")
                OtherpersonIncome2("amount") = Val(rsMain.Fields("Bank_Amt").Value & "")
                OtherpersonIncome2("OtherPersonIncome2_Id") = Val("12")
                dtOtherpersonIncome2.Rows.Add(OtherpersonIncome2)
                firstrecord = 1
                rsMain.MoveNext()
            End While
        Else
            ' firstrecord is always 0 here because the loop never ran, so this header row is
            ' always added when the query returns nothing.
            If firstrecord = 0 Then
                DTRow = DtTable.NewRow
                DTRow("OtherPersonIncome2_Id") = Val("12")
                DTRow("formno2_Id") = Val("67")
                DtTable.Rows.Add(DTRow)
            End If
        End If
        rsMain.Close()
    End Sub

#End Region


#End Region


End Class

' Builds depreciation schedule data for the current Glcode in the form's dataset ds. FillSchedule3
' reads Ret_Dep figures summed per asset group and rate. For each group with one of four
' recognised names it writes a "depreciation_allowable" row and adds the figures to running
' totals. In "depreciation_Sch3" it writes a zero-filled row (Id 3) before the first group. Once
' every grouped row has been handled, it writes a totals row (Id 4) that also carries an asset
' value from a second Ret_Dep query. Glcode, con and ds must be set before the call, since both
' queries and both target tables depend on them.
Imports ADODB
Partial Public Class frmxmlform1
    Inherits System.Windows.Forms.Form
#Region " Schedule3 "
    ''' <summary>
    ''' Each recognised group maps to a block_of_asset code: Buildings 1, Furniture &amp; Fittings
    ''' 2, Machinery &amp; Plant 3, Intangible Assets 4. A record whose GRP holds any other value
    ''' gets no allowable row and adds nothing to the totals.
    ''' </summary>
    Private Sub FillSchedule3()
        Dim dtbl_sch3 As DataTable
        Dim drw_sch3 As DataRow
        Dim dtbl_alw As DataTable
        Dim drw_alw As DataRow
        Dim rsSch3 As ADODB.Recordset
        rsSch3 = New ADODB.Recordset
        ' tmpctr starts at 0, so the zero row is added on the first pass, and it is set to 1 at
        ' the end of every pass. ictr counts only the records that matched one of the four group
        ' names.
        Dim tmpctr As Short
        Dim ictr As Integer
        Dim sqltmp As String
        Dim Recordsgrp As Integer
        ' The nine running totals start at 0. Each one adds the same summed column (t4 to t12)
        ' that goes into the allowable row, so the totals row is the column-wise sum of the
        ' allowable rows written.
        Dim tot_initial_dep, tot_Dep, tot_Dep1st, tot_Dep2nd, tot_1st, tot_2nd, tot_Wdv, tot_Add, tot_Sale As Double
        ' Val inside the query turns each text figure into a number before Sum. Grouping on GRP
        ' and Rate means one group with two different rates yields two records and two allowable
        ' rows. Single quotes in Glcode are doubled so the value stays inside the SQL string
        ' literal.
        sqltmp = "SELECT Ret_Dep.GRP, Ret_Dep.Rate, Sum(Val(Ret_Dep.Fig_4)) AS t4, Sum(Val(Ret_Dep.Fig_5)) AS t5," & _
"Sum(Val(Ret_Dep.Fig_6)) AS t6, Sum(Val(Ret_Dep.Fig_7)) AS t7, Sum(Val(Ret_Dep.Fig_8)) AS t8," & _
"Sum(Val(Ret_Dep.Fig_9)) AS t9, Sum(Val(Ret_Dep.Fig_10)) AS t10, Sum(Val(Ret_Dep.Fig_11)) AS t11," & _
"Sum(Val(Ret_Dep.Fig_12)) AS t12 FROM Ret_Dep  " & _
       " where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "' GROUP BY Ret_Dep.GRP, Ret_Dep.Rate"

        ' A static cursor is used so that RecordCount returns the real row count. Recordsgrp takes
        ' that count and is later compared with ictr to decide when to write the totals row.
        rsSch3.Open(sqltmp, con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        dtbl_sch3 = New DataTable
        ' Rows are added to the dataset's own tables, so they remain in ds after this method
        ' returns.
        dtbl_sch3 = ds.Tables("depreciation_Sch3")
        dtbl_alw = New DataTable
        dtbl_alw = ds.Tables("depreciation_allowable")
        ' With no grouped records for the code, nothing is written to either table, not even the
        ' zero row.
        If rsSch3.RecordCount > 0 Then
            Recordsgrp = rsSch3.RecordCount
            While rsSch3.EOF = False
                ' On the first record only, a zero-filled summary row with Id 3 is written ahead
                ' of any allowable rows.
                If tmpctr = 0 Then
                    drw_sch3 = dtbl_sch3.NewRow
                    drw_sch3("total_wdv_prev_yr") = Val("0")
                    drw_sch3("total_add_1st_half") = Val("0")
                    drw_sch3("total_sale_realisation") = Val("0")
                    drw_sch3("total_amt_incl_1st_half") = Val("0")
                    drw_sch3("total_add_2nd_half") = Val("0")
                    drw_sch3("total_depreciate_1st_half") = Val("0")
                    drw_sch3("total_depreciate_2nd_half") = Val("0")
                    drw_sch3("total_initial_depreciation") = Val("0")
                    drw_sch3("total_depreciation_amt") = Val("0")
                    drw_sch3("total_value_of_asset") = Val("0")
                    drw_sch3("depreciation_Sch3_Id") = Val("3")
                    drw_sch3("formno1_Id") = Val("67")
                    dtbl_sch3.Rows.Add(drw_sch3)
                End If
                ' Appending "" turns a null field into an empty string before Trim. The same
                ' pattern ahead of each Val makes a null figure read as 0.
                Dim grp As String = Trim(rsSch3.Fields("GRP").Value & "")
                If grp = "Buildings" Then
                    drw_alw = dtbl_alw.NewRow
                    drw_alw("block_of_asset") = Trim("1")
                    ' Rate is stored as trimmed text, while every figure column goes through Val
                    ' and is stored as a number.
                    drw_alw("Rate") = Trim(rsSch3.Fields("rate").Value & "")
                    drw_alw("wdv_prev_yr") = Val(rsSch3.Fields("t4").Value & "")
                    drw_alw("add_1st_half") = Val(rsSch3.Fields("t5").Value & "")
                    drw_alw("sale_realisation") = Val(rsSch3.Fields("t6").Value & "")
                    drw_alw("amt_incl_1st_half") = Val(rsSch3.Fields("t7").Value & "")
                    drw_alw("add_2nd_half") = Val(rsSch3.Fields("t8").Value & "")
                    drw_alw("depreciate_amt_1st_half") = Val(rsSch3.Fields("t9").Value & "")
                    drw_alw("depreciate_amt_2nd_half") = Val(rsSch3.Fields("t10").Value & "")
                    drw_alw("initial_depreciation") = Val(rsSch3.Fields("t11").Value & "")
                    drw_alw("depreciation_amt") = Val(rsSch3.Fields("t12").Value & "")
                    drw_alw("depreciation_Sch3_Id") = Val("3")
                    ' Worked example: Buildings with t4 = 1000 followed by Machinery & Plant with
                    ' t4 = 500 leaves tot_Wdv at 1500, which becomes total_wdv_prev_yr on the
                    ' totals row.
                    tot_Wdv = tot_Wdv + Val(rsSch3.Fields("t4").Value & "")
                    tot_Add = tot_Add + Val(rsSch3.Fields("t5").Value & "")
                    tot_Sale = tot_Sale + Val(rsSch3.Fields("t6").Value & "")
                    tot_1st = tot_1st + Val(rsSch3.Fields("t7").Value & "")
                    tot_2nd = tot_2nd + Val(rsSch3.Fields("t8").Value & "")
                    tot_Dep1st = tot_Dep1st + Val(rsSch3.Fields("t9").Value & "")
                    tot_Dep2nd = tot_Dep2nd + Val(rsSch3.Fields("t10").Value & "")
                    tot_initial_dep = tot_initial_dep + Val(rsSch3.Fields("t11").Value & "")
                    tot_Dep = tot_Dep + Val(rsSch3.Fields("t12").Value & "")
                    dtbl_alw.Rows.Add(drw_alw)
                    ictr = ictr + 1
                ElseIf grp = "Furniture & Fittings" Then
                    drw_alw = dtbl_alw.NewRow
                    drw_alw("block_of_asset") = Trim("2")
                    drw_alw("Rate") = Trim(rsSch3.Fields("rate").Value & "")
                    drw_alw("wdv_prev_yr") = Val(rsSch3.Fields("t4").Value & "")
                    drw_alw("add_1st_half") = Val(rsSch3.Fields("t5").Value & "")
                    drw_alw("sale_realisation") = Val(rsSch3.Fields("t6").Value & "")
                    drw_alw("amt_incl_1st_half") = Val(rsSch3.Fields("t7").Value & "")
                    drw_alw("add_2nd_half") = Val(rsSch3.Fields("t8").Value & "")
                    drw_alw("depreciate_amt_1st_half") = Val(rsSch3.Fields("t9").Value & "")
                    drw_alw("depreciate_amt_2nd_half") = Val(rsSch3.Fields("t10").Value & "")
                    drw_alw("initial_depreciation") = Val(rsSch3.Fields("t11").Value & "")
                    drw_alw("depreciation_amt") = Val(rsSch3.Fields("t12").Value & "")
                    drw_alw("depreciation_Sch3_Id") = Val("3")
                    tot_Wdv = tot_Wdv + Val(rsSch3.Fields("t4").Value & "")
                    tot_Add = tot_Add + Val(rsSch3.Fields("t5").Value & "")
                    tot_Sale = tot_Sale + Val(rsSch3.Fields("t6").Value & "")
                    tot_1st = tot_1st + Val(rsSch3.Fields("t7").Value & "")
                    tot_2nd = tot_2nd + Val(rsSch3.Fields("t8").Value & "")
                    tot_Dep1st = tot_Dep1st + Val(rsSch3.Fields("t9").Value & "")
                    tot_Dep2nd = tot_Dep2nd + Val(rsSch3.Fields("t10").Value & "")
                    tot_initial_dep = tot_initial_dep + Val(rsSch3.Fields("t11").Value & "")
                    tot_Dep = tot_Dep + Val(rsSch3.Fields("t12").Value & "")
                    dtbl_alw.Rows.Add(drw_alw)
                    ictr = ictr + 1
                ElseIf grp = "Machinery & Plant" Then
                    drw_alw = dtbl_alw.NewRow
                    drw_alw("block_of_asset") = Trim("3")
                    drw_alw("Rate") = Trim(rsSch3.Fields("rate").Value & "")
                    drw_alw("wdv_prev_yr") = Val(rsSch3.Fields("t4").Value & "")
                    drw_alw("add_1st_half") = Val(rsSch3.Fields("t5").Value & "")
                    drw_alw("sale_realisation") = Val(rsSch3.Fields("t6").Value & "")
                    drw_alw("amt_incl_1st_half") = Val(rsSch3.Fields("t7").Value & "")
                    drw_alw("add_2nd_half") = Val(rsSch3.Fields("t8").Value & "")
                    drw_alw("depreciate_amt_1st_half") = Val(rsSch3.Fields("t9").Value & "")
                    drw_alw("depreciate_amt_2nd_half") = Val(rsSch3.Fields("t10").Value & "")
                    drw_alw("initial_depreciation") = Val(rsSch3.Fields("t11").Value & "")
                    drw_alw("depreciation_amt") = Val(rsSch3.Fields("t12").Value & "")
                    drw_alw("depreciation_Sch3_Id") = Val("3")
                    tot_Wdv = tot_Wdv + Val(rsSch3.Fields("t4").Value & "")
                    tot_Add = tot_Add + Val(rsSch3.Fields("t5").Value & "")
                    tot_Sale = tot_Sale + Val(rsSch3.Fields("t6").Value & "")
                    tot_1st = tot_1st + Val(rsSch3.Fields("t7").Value & "")
                    tot_2nd = tot_2nd + Val(rsSch3.Fields("t8").Value & "")
                    tot_Dep1st = tot_Dep1st + Val(rsSch3.Fields("t9").Value & "")
                    tot_Dep2nd = tot_Dep2nd + Val(rsSch3.Fields("t10").Value & "")
                    tot_initial_dep = tot_initial_dep + Val(rsSch3.Fields("t11").Value & "")
                    tot_Dep = tot_Dep + Val(rsSch3.Fields("t12").Value & "")
                    dtbl_alw.Rows.Add(drw_alw)
                    ictr = ictr + 1
                ElseIf grp = "Intangible Assets" Then
                    drw_alw = dtbl_alw.NewRow
                    drw_alw("block_of_asset") = Trim("4")
                    drw_alw("Rate") = Trim(rsSch3.Fields("rate").Value & "")
                    drw_alw("wdv_prev_yr") = Val(rsSch3.Fields("t4").Value & "")
                    drw_alw("add_1st_half") = Val(rsSch3.Fields("t5").Value & "")
                    drw_alw("sale_realisation") = Val(rsSch3.Fields("t6").Value & "")
                    drw_alw("amt_incl_1st_half") = Val(rsSch3.Fields("t7").Value & "")
                    drw_alw("add_2nd_half") = Val(rsSch3.Fields("t8").Value & "")
                    drw_alw("depreciate_amt_1st_half") = Val(rsSch3.Fields("t9").Value & "")
                    drw_alw("depreciate_amt_2nd_half") = Val(rsSch3.Fields("t10").Value & "")
                    drw_alw("initial_depreciation") = Val(rsSch3.Fields("t11").Value & "")
                    drw_alw("depreciation_amt") = Val(rsSch3.Fields("t12").Value & "")
                    drw_alw("depreciation_Sch3_Id") = Val("3")
                    tot_Wdv = tot_Wdv + Val(rsSch3.Fields("t4").Value & "")
                    tot_Add = tot_Add + Val(rsSch3.Fields("t5").Value & "")
                    tot_Sale = tot_Sale + Val(rsSch3.Fields("t6").Value & "")
                    tot_1st = tot_1st + Val(rsSch3.Fields("t7").Value & "")
                    tot_2nd = tot_2nd + Val(rsSch3.Fields("t8").Value & "")
                    tot_Dep1st = tot_Dep1st + Val(rsSch3.Fields("t9").Value & "")
                    tot_Dep2nd = tot_Dep2nd + Val(rsSch3.Fields("t10").Value & "")
                    tot_initial_dep = tot_initial_dep + Val(rsSch3.Fields("t11").Value & "")
                    tot_Dep = tot_Dep + Val(rsSch3.Fields("t12").Value & "")
                    dtbl_alw.Rows.Add(drw_alw)
                    ictr = ictr + 1
                End If
                ' ictr rises by at most one per record, so it can equal Recordsgrp only on the
                ' last record, and only if every record matched a group. For example, three
                ' records with one unrecognised group give ictr 2 against Recordsgrp 3, and no
                ' totals row is written.
                If Recordsgrp = ictr And ictr > 0 Then
                    tmpctr = 0
                End If
                If (tmpctr = 0) And Recordsgrp = ictr Then
                    Dim sql_wdv As String = ""
                    ' This second query is not grouped, so the first Ret_Dep row returned for the
                    ' code supplies fig_8650. If no row comes back, the asset value stays 0.
                    sql_wdv = "select fig_8650,fig_8660 from ret_dep where code='" & Replace(Trim(Glcode), "'", "''") & "'"
                    Dim rs_wdv As New Recordset
                    rs_wdv.Open(sql_wdv, con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    Dim tot_value_asset As Double
                    Dim tot_no_crd As Double
                    If rs_wdv.RecordCount > 0 Then
                        tot_value_asset = Val(rs_wdv.Fields("fig_8650").Value & "")
                        tot_no_crd = Val(rs_wdv.Fields("fig_8660").Value & "")
                    End If
                    rs_wdv.Close()
                    ' The totals row is built only after the last record's figures have been
                    ' added, so it holds the complete sums across all allowable rows.
                    drw_sch3 = dtbl_sch3.NewRow
                    drw_sch3("total_wdv_prev_yr") = Val(tot_Wdv)
                    drw_sch3("total_add_1st_half") = Val(tot_Add)
                    drw_sch3("total_sale_realisation") = Val(tot_Sale)
                    drw_sch3("total_amt_incl_1st_half") = Val(tot_1st)
                    drw_sch3("total_add_2nd_half") = Val(tot_2nd)
                    drw_sch3("total_depreciate_1st_half") = Val(tot_Dep1st)
                    drw_sch3("total_depreciate_2nd_half") = Val(tot_Dep2nd)
                    drw_sch3("total_initial_depreciation") = Val(tot_initial_dep)
                    drw_sch3("total_depreciation_amt") = Val(tot_Dep)
                    drw_sch3("total_value_of_asset") = Val(tot_value_asset)
                    ' Id 4 marks the totals row, distinct from the Id 3 zero row written at the
                    ' start.
                    drw_sch3("depreciation_Sch3_Id") = Val("4")
                    drw_sch3("formno1_Id") = Val("67")
                    dtbl_sch3.Rows.Add(drw_sch3)
                End If
                ' Setting tmpctr after the totals check keeps the zero row from being added again
                ' on later records.
                tmpctr = 1
                rsSch3.MoveNext()
            End While
        End If
        ' rs_wdv is opened and closed inside the loop, so only the grouped recordset is left to
        ' close here, after all its records have been read.
        rsSch3.Close()
    End Sub
#End Region
End Class

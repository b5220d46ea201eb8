' Copies stored return figures for one code from an ADO database into named tables of a shared
' ADO.NET DataSet, tagging each row with form id 67. Both routines read the class fields Glcode,
' con and ds, so these must be set before either is called. Each routine opens its own static
' recordset filtered by that code and closes it before returning. FillMainSch_BSAndPL turns every
' matching ret_BS record into one balance_sheet row and one profit_loss_account row.
' FillMainSch_OtherInfo walks Ret_TaxAudit records, filling the shared OIRow field and mapping
' yes/no figures to "1" or "2".
Imports ADODB
Partial Public Class frmForm2
    Inherits System.Windows.Forms.Form

    
    ''' <summary>
    ''' Code whose figures are read; both queries trim it before matching, and the &amp; ""
    ''' concatenation turns Nothing into an empty string.
    ''' </summary>
    Dim Glcode As String
    
    
    ''' <summary>
    ''' ADODB connection passed to every Recordset.Open here; it must already be open when either
    ''' routine runs.
    ''' </summary>
    Dim con As Connection
#Region " Form2 Data "
    
    ''' <summary>
    ''' Target DataSet; it must already hold tables named balance_sheet, profit_loss_account and
    ''' other_info, because a lookup by a missing name returns Nothing and the following NewRow call
    ''' would then fail.
    ''' </summary>
    Dim ds As DataSet
    Dim OtherInfoT As DataTable
    ''' <summary>
    ''' Row being filled by FillMainSch_OtherInfo; because it is a field, after the loop it still
    ''' refers to the row built from the last record read.
    ''' </summary>
    Dim OIRow As DataRow
#End Region
    
    Private Sub FillMainSch_BSAndPL()
        'fill BS data
        Dim rs As New ADODB.Recordset
        ' Single quotes in the code are doubled so the value stays inside the SQL literal, e.g.
        ' AB'C is sent as AB''C; the static cursor is what makes RecordCount below report the real
        ' number of rows.
        rs.Open("select * from ret_BS where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim i As Integer
        Dim rw As DataRow
        Dim BSTable As New DataTable
        Dim PLTable As New DataTable
        BSTable = ds.Tables("balance_sheet")
        PLTable = ds.Tables("profit_loss_account")
        ' An empty result skips the loop entirely; with a static cursor the count is exact, and
        ' the EOF test would also stop at once.
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                rw = BSTable.NewRow

                ' Each figure is read as Value & "" passed to Val, so a Null field becomes "" and
                ' then 0, and text is parsed only up to its first non-numeric character: "1500.50"
                ' gives 1500.5, while "1,500" gives 1.
                rw("capital_sharehldr_fund") = Val(rs.Fields("Fig_9001").Value & "")
                rw("surplus_sharehldr_fund") = Val(rs.Fields("Fig_9005").Value & "")
                rw("secured_loan") = Val(rs.Fields("Fig_9010").Value & "")
                rw("unsecured_loans") = Val(rs.Fields("Fig_9015").Value & "")
                rw("total_funds") = Val(rs.Fields("Fig_9020").Value & "")
                rw("grosss_block_fund") = Val(rs.Fields("Fig_9025").Value & "")
                rw("depreciation") = Val(rs.Fields("Fig_9030").Value & "")
                rw("workinprogress_fund") = Val(rs.Fields("Fig_9035").Value & "")
                rw("investment") = Val(rs.Fields("Fig_9040").Value & "")
                rw("inventories") = Val(rs.Fields("Fig_9045").Value & "")
                rw("sundry_debtors") = Val(rs.Fields("Fig_9050").Value & "")
                rw("cash_bank_balance") = Val(rs.Fields("Fig_9055").Value & "")
                rw("loan_advance") = Val(rs.Fields("Fig_9060").Value & "")
                ' Not read from the record; other current assets is written as 0 for every row.
                rw("othercurrassets") = 0
                rw("liabilities") = Val(rs.Fields("Fig_9065").Value & "")
                rw("provisions") = Val(rs.Fields("Fig_9070").Value & "")
                rw("netcurrent_assets") = Val(rs.Fields("Fig_9075").Value & "")
                rw("misc_expenditure") = Val(rs.Fields("Fig_9080").Value & "")
                rw("profitloss_account") = Val(rs.Fields("Fig_9085").Value & "")
                rw("total_balance") = Val(rs.Fields("Fig_9090").Value & "")
                rw("nobook_sundry_debtors") = Val(rs.Fields("Fig_9091").Value & "")
                rw("nobook_sundry_creditors") = Val(rs.Fields("Fig_9092").Value & "")
                rw("nobook_stock_in_trade") = Val(rs.Fields("Fig_9093").Value & "")
                rw("nobook_cash_balance") = Val(rs.Fields("Fig_9094").Value & "")
                ' Val("67") yields the number 67; every row written in both routines carries this
                ' same form id.
                rw("formno2_Id") = Val("67")
                BSTable.Rows.Add(rw)
                ' The profit and loss row comes from the same record as the balance sheet row, so
                ' the two tables grow in step, one row each per record.
                rw = PLTable.NewRow
                rw("net_business") = Val(rs.Fields("Fig_9250").Value & "")
                rw("misc_income") = Val(rs.Fields("Fig_9255").Value & "")
                rw("closing_stock") = Val(rs.Fields("Fig_9260").Value & "")
                rw("totalpl_income") = Val(rs.Fields("Fig_9265").Value & "")
                rw("opening_stock") = Val(rs.Fields("Fig_9270").Value & "")
                rw("purchases_net") = Val(rs.Fields("Fig_9275").Value & "")
                rw("freight") = Val(rs.Fields("Fig_9280").Value & "")
                rw("store_spare_exp") = Val(rs.Fields("Fig_9285").Value & "")
                rw("power_fuel_exp") = Val(rs.Fields("Fig_9290").Value & "")
                rw("rents") = Val(rs.Fields("Fig_9295").Value & "")
                rw("building_repair_exp") = Val(rs.Fields("Fig_9300").Value & "")
                rw("machinery_repair_exp") = Val(rs.Fields("Fig_9305").Value & "")
                rw("salary_exp") = Val(rs.Fields("Fig_9310").Value & "")
                rw("welfare_exp") = Val(rs.Fields("Fig_9315").Value & "")
                rw("insurance_exp") = Val(rs.Fields("Fig_9320").Value & "")
                rw("ratetaxes_exp") = Val(rs.Fields("Fig_9325").Value & "")
                rw("bad_debts") = Val(rs.Fields("Fig_9330").Value & "")
                rw("provision_baddebt") = Val(rs.Fields("Fig_9335").Value & "")
                rw("pl_interest") = Val(rs.Fields("Fig_9340").Value & "")
                rw("publicity_exp") = Val(rs.Fields("Fig_9345").Value & "")
                rw("advertisement_exp") = Val(rs.Fields("Fig_9350").Value & "")
                rw("commission") = Val(rs.Fields("Fig_9355").Value & "")
                rw("travelling_exp") = Val(rs.Fields("Fig_9360").Value & "")
                rw("pl_misc_exp") = Val(rs.Fields("Fig_9365").Value & "")
                rw("provident_fund") = Val(rs.Fields("Fig_9370").Value & "")
                rw("pl_other_exp") = Val(rs.Fields("Fig_9375").Value & "")
                rw("pl_depreciation") = Val(rs.Fields("Fig_9380").Value & "")
                rw("pl_total_exp") = Val(rs.Fields("Fig_9385").Value & "")
                rw("pl_net_profit") = Val(rs.Fields("Fig_9390").Value & "")
                rw("nobook_gross_rcpt") = Val(rs.Fields("Fig_9391").Value & "")
                rw("nobook_gross_profit") = Val(rs.Fields("Fig_9392").Value & "")
                rw("nobook_expenses") = Val(rs.Fields("Fig_9393").Value & "")
                rw("nobook_net_profit") = Val(rs.Fields("Fig_9394").Value & "")
                rw("formno2_Id") = Val("67")
                PLTable.Rows.Add(rw)
                ' Advancing here is what lets the EOF test end the loop; without it the same
                ' record would be copied endlessly.
                rs.MoveNext()
            Loop
        End If
        ' Closed whether or not any rows were found; the connection itself stays open for the next
        ' call.
        rs.Close()
    End Sub
    ''' <summary>
    ''' id is written into other_info_Id of the row; the query ignores it and, like the balance
    ''' sheet query, filters only on Glcode.
    ''' </summary>
    Private Sub FillMainSch_OtherInfo(ByVal id As Integer)
        Dim rs As New ADODB.Recordset
        rs.Open("select * from Ret_TaxAudit where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim i As Integer
        
        ' Stored in the OtherInfoT field so the table stays reachable from the rest of the class
        ' after this call.
        OtherInfoT = ds.Tables("other_info")
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                OIRow = OtherInfoT.NewRow
                ' Yes/no figure: only a value Val reads as exactly 1 gives "1"; 0, blank, null or
                ' any other number such as 2 gives "2". The other flag blocks below follow the
                ' same rule.
                If Val(rs.Fields("Fig_9515").Value & "") = 1 Then
                    OIRow("othinfo_accounting_method") = "1"c
                Else
                    OIRow("othinfo_accounting_method") = "2"c
                End If

                If Val(rs.Fields("Fig_9520").Value & "") = 1 Then
                    OIRow("othinfo_changein_acmethod") = "1"c
                Else
                    OIRow("othinfo_changein_acmethod") = "2"c
                End If
                ' Amount columns are converted with Val, so blank or null figures are stored as 0.
                OIRow("othinfo_effecton_pl") = Val(rs.Fields("Fig_9625").Value & "")
                OIRow("othinfo_raw_material") = Val(rs.Fields("Fig_9630").Value & "")
                OIRow("othinfo_finished_goods") = Val(rs.Fields("Fig_9635").Value & "")
                If Val(rs.Fields("Fig_9640").Value & "") = 1 Then
                    OIRow("othinfo_changein_stock_valuation") = "1"c
                Else
                    OIRow("othinfo_changein_stock_valuation") = "2"c
                End If
                OIRow("othinfo_effecton_plfromvaluation") = Val(rs.Fields("Fig_9645").Value & "")
                OIRow("othinfo_section28_amt") = Val(rs.Fields("Fig_9650").Value & "")
                OIRow("othinfo_proforma_credit") = Val(rs.Fields("Fig_9655").Value & "")
                OIRow("othinfo_escalation") = Val(rs.Fields("Fig_9660").Value & "")
                OIRow("othinfo_otheritem_income") = Val(rs.Fields("Fig_9665").Value & "")
                OIRow("othinfo_capital_receipt") = Val(rs.Fields("Fig_9670").Value & "")
                OIRow("othinfo_amtdebited_placcount") = Val(rs.Fields("Fig_9675").Value & "")
                OIRow("othinfo_amtnotdebited_placcount") = Val(rs.Fields("Fig_9680").Value & "")
                If Val(rs.Fields("Fig_9685").Value & "") = 1 Then
                    OIRow("othinfo_anysum_paid") = "1"c
                Else
                    OIRow("othinfo_anysum_paid") = "2"c
                End If
                OIRow("othinfo_anysum_notpaid") = Val(rs.Fields("Fig_9690").Value & "")
                OIRow("othinfo_capitalnature_exp") = Val(rs.Fields("Fig_9695").Value & "")
                OIRow("othinfo_personalnature_exp") = Val(rs.Fields("Fig_9700").Value & "")
                OIRow("othinfo_advert_exp") = Val(rs.Fields("Fig_9701").Value & "")
                OIRow("othinfo_entrancefees_exp") = Val(rs.Fields("Fig_9705").Value & "")
                OIRow("othinfo_clubservises_exp") = Val(rs.Fields("Fig_9710").Value & "")
                OIRow("othinfo_penalty_exp") = Val(rs.Fields("Fig_9715").Value & "")
                OIRow("othinfo_otherpenalty_exp") = Val(rs.Fields("Fig_9720").Value & "")
                OIRow("othinfo_offence_exp") = Val(rs.Fields("Fig_9725").Value & "")
                OIRow("amt_inadimissible_sec40a") = Val(rs.Fields("Fig_9730").Value & "")
                OIRow("othinfo_remuneration_inadimissible") = Val(rs.Fields("Fig_9735").Value & "")
                OIRow("amt_inadimissible_sec40A3") = Val(rs.Fields("Fig_9740").Value & "")
                OIRow("othinfo_gratuity_payment") = Val(rs.Fields("Fig_9745").Value & "")
                OIRow("othinfo_anysum_paid_Sec40A") = Val(rs.Fields("Fig_9750").Value & "")
                OIRow("othinfo_contigent_amt") = Val(rs.Fields("Fig_9755").Value & "")
                OIRow("othinfo_payment_made") = Val(rs.Fields("Fig_9760").Value & "")
                OIRow("othinfo_profitgains_amt") = Val(rs.Fields("Fig_9765").Value & "")
                OIRow("othinfo_taxableprofit_amt") = Val(rs.Fields("Fig_9770").Value & "")
                OIRow("othinfo_disallowed_amt") = Val(rs.Fields("Fig_9775").Value & "")
                OIRow("othinfo_amtdebited_topl") = Val(rs.Fields("Fig_9780").Value & "")
                If Val(rs.Fields("Fig_9785").Value & "") = 1 Then
                    OIRow("othinfo_plflag") = "1"c
                Else
                    OIRow("othinfo_plflag") = "2"c
                End If
                OIRow("othinfo_vat_amt") = Val(rs.Fields("Fig_9790").Value & "")
                OIRow("othinfo_incomeexpend_amt") = Val(rs.Fields("Fig_9795").Value & "")
                OIRow("othinfo_gross_turnover_perct") = Val(rs.Fields("Fig_9800").Value & "")
                OIRow("othinfo_net_turnover_perct") = Val(rs.Fields("Fig_9805").Value & "")
                OIRow("othinfo_stockintrade_perct") = Val(rs.Fields("Fig_9810").Value & "")
                OIRow("othinfo_material_consumption_perct") = Val(rs.Fields("Fig_9815").Value & "")
                ' Zero, including a blank or null source figure, is replaced by 2, so these two
                ' columns never remain 0; e.g. an empty Fig_9630 gives Val 0 and is stored as 2.
                ' The test must run after the assignments above so it sees the value just stored.
                If OIRow("othinfo_raw_material") = 0 Then OIRow("othinfo_raw_material") = 2
                If OIRow("othinfo_finished_goods") = 0 Then OIRow("othinfo_finished_goods") = 2
                ' Val of the integer id gives a Double with the same value, which is then stored
                ' in the row.
                OIRow("other_info_Id") = Val(id)
                OIRow("formno2_Id") = Val("67")
                ' The next pass builds a fresh row into the same OIRow field from the following
                ' record.
                rs.MoveNext()
            Loop
        End If
        ' Closed after the loop, whether or not any records matched; the shared connection is left
        ' open.
        rs.Close()
    End Sub
    
End Class

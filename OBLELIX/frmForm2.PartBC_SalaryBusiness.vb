' Copies one client's return figures into the shared DataSet ds and the shared DataRow Form2TR.
' Each method opens a static ADODB recordset over con, filtered by the client code in Glcode,
' walks it to EOF and closes it. Numbers pass through Val(field & ""), so a null or blank field
' becomes 0. FillMainSch_PartB and FillMainSch_PartC write single columns onto Form2TR. The other
' methods add new rows to named tables in ds and tie them to parents with the fixed ids 95 and 67.
Imports System.Xml.XPath

Partial Public Class frmForm2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' FillMainSch_PartB and FillMainSch_PartC write their columns straight onto this row. It must
    ''' therefore hold a row before either one runs, or the first column write fails on a null
    ''' reference.
    ''' </summary>
    Dim Form2TR As DataRow

    ''' <summary>
    ''' Reads the client's VALLAVEX_C2, C3 and C4 records and sends each one, by its C_TYPE, into
    ''' one of three item tables. Every row it adds, parent or child, carries principalitemdet_Id
    ''' 95.
    ''' </summary>
    Private Sub FillOtherInfo_Field14()
        'Table no. 9 Other Information ( Current Year-Manufacturing knitting yarn )
        Dim i As Int16
        Dim rs_8 As New ADODB.Recordset
        ' The code is trimmed and its single quotes are doubled, so A'B is sent as 'A''B'. A
        ' static cursor is used so that RecordCount gives the real count instead of -1.
        rs_8.Open("select * from Ret_eRET where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "' and (c_type = 'VALLAVEX_C2' or C_type = 'VALLAVEX_C3' or c_type = 'VALLAVEX_C4')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


        Dim dt As New DataTable, dt2 As New DataTable, dt3 As New DataTable, dt4 As New DataTable
        Dim dr As DataRow = Nothing, dr2 As DataRow = Nothing, dr3 As DataRow = Nothing, dr4 As DataRow = Nothing


        ' These lookups replace the empty tables created above. If a table name is missing from
        ' ds, the variable becomes Nothing and NewRow fails on the first record of that type.
        dt = ds.Tables("principalitemdet")
        dt2 = ds.Tables("principalitem_trading")
        dt3 = ds.Tables("principalitem_rawmetr")
        dt4 = ds.Tables("principalitem_finprod_byprod")

        If rs_8.RecordCount > 0 Then
            Do While rs_8.EOF = False

                ' The parent row is added before any child row, so every child's
                ' principalitemdet_Id 95 points at a row that already exists in the DataSet.
                If i = 0 Then
                    dr = dt.NewRow

                    dr("principalitemdet_Id") = Val("95")
                    dr("other_info_Id") = Val("85")
                    dt.Rows.Add(dr)
                End If

                Dim temp As String

                ' A null C_TYPE becomes an empty string. A record that matches none of the three
                ' branches adds no child row, but it still sets the flag below.
                temp = Trim(rs_8.Fields("C_TYPE").Value & "")
                If temp = "VALLAVEX_C2" Then
                    dr2 = dt2.NewRow

                    ' Category 101 takes Txt2 as the item name and Txt3 to Txt7 as the unit and
                    ' the four stock figures.
                    dr2("usagecat") = Val("101")
                    dr2("itemname") = Trim(rs_8.Fields("Txt2").Value & "")
                    dr2("unitofmm") = Val(rs_8.Fields("Txt3").Value & "")

                    dr2("openingstock") = Val(rs_8.Fields("Txt4").Value & "")
                    dr2("purchageduringyear") = Val(rs_8.Fields("Txt5").Value & "")
                    dr2("closingstock") = Val(rs_8.Fields("Txt6").Value & "")
                    dr2("netstock") = Val(rs_8.Fields("Txt7").Value & "")
                    dr2("principalitemdet_Id") = Val("95")
                    dt2.Rows.Add(dr2)

                ElseIf temp = "VALLAVEX_C3" Then
                    dr3 = dt3.NewRow
                    ' Category 102 maps ten source columns, Txt2 to Txt11, which add the
                    ' consumption, sales and yield figures to the stock ones.
                    dr3("usagecat") = Val("102")
                    dr3("itemname") = Trim(rs_8.Fields("Txt2").Value & "")
                    dr3("unitofmm") = Val(rs_8.Fields("Txt3").Value & "")
                    dr3("openingstock") = Val(rs_8.Fields("Txt4").Value & "")
                    dr3("purchageduringprevyear") = Val(rs_8.Fields("Txt5").Value & "")
                    dr3("consumptionprevyr") = Val(rs_8.Fields("Txt6").Value & "")
                    dr3("prevyersales") = Val(rs_8.Fields("Txt7").Value & "")
                    dr3("closingstock") = Val(rs_8.Fields("Txt8").Value & "")
                    dr3("yieldfinisgedprod") = Val(rs_8.Fields("Txt9").Value & "")
                    dr3("percentageofyield") = Val(rs_8.Fields("Txt10").Value & "")
                    dr3("netstock") = Val(rs_8.Fields("Txt11").Value & "")
                    dr3("principalitemdet_Id") = Val("95")
                    dt3.Rows.Add(dr3)

                ElseIf temp = "VALLAVEX_C4" Then
                    dr4 = dt4.NewRow
                    ' Category 103 maps Txt2 to Txt9, with the quantity manufactured in place of
                    ' the consumption and yield columns.
                    dr4("usagecat") = Val("103")
                    dr4("itemname") = Trim(rs_8.Fields("Txt2").Value & "")
                    dr4("unitofmm") = Val(rs_8.Fields("Txt3").Value & "")
                    dr4("openingstock") = Val(rs_8.Fields("Txt4").Value & "")
                    dr4("purchageduringprevyear") = Val(rs_8.Fields("Txt5").Value & "")
                    dr4("qntitymfduringprevyear") = Val(rs_8.Fields("Txt6").Value & "")
                    dr4("prevyersales") = Val(rs_8.Fields("Txt7").Value & "")
                    dr4("closingstock") = Val(rs_8.Fields("Txt8").Value & "")
                    dr4("netstock") = Val(rs_8.Fields("Txt9").Value & "")
                    dr4("principalitemdet_Id") = Val("95")
                    dt4.Rows.Add(dr4)
                End If

                i = 1
                rs_8.MoveNext()
            Loop
        End If
        rs_8.Close()

    End Sub
    ''' <summary>
    ''' Copies computed totals from ret_Comp onto Form2TR.
    ''' </summary>
    Private Sub FillMainSch_PartB()

        Dim f_id As Integer
        Dim rs_1 As New ADODB.Recordset
        rs_1.Open("select * from ret_Comp where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs_1.RecordCount > 0 Then
            ' Every pass writes to the same Form2TR columns. If several ret_Comp rows share the
            ' code, only the last record's values remain.
            Do While rs_1.EOF = False
                ' The Fig numbers do not follow the column order; for example, CG_total_STCG reads
                ' Fig_3260, placed between Fig_704 and Fig_705. Check each pair on its own when
                ' you edit it.
                Form2TR("salaryincome") = Val(rs_1.Fields("Fig_701").Value & "")
                Form2TR("houseincome") = Val(rs_1.Fields("Fig_702").Value & "")
                Form2TR("business_income") = Val(rs_1.Fields("Fig_703").Value & "")
                Form2TR("pg_txn_chrg_stt_income") = Val(rs_1.Fields("Fig_597").Value & "")
                Form2TR("CG_STCG_111A") = Val(rs_1.Fields("Fig_710").Value & "")
                Form2TR("CG_STCG_Other_111A") = Val(rs_1.Fields("Fig_704").Value & "")
                Form2TR("CG_total_STCG") = Val(rs_1.Fields("Fig_3260").Value & "")
                Form2TR("CG_total_ltcg") = Val(rs_1.Fields("Fig_705").Value & "")
                Form2TR("CG_total_capital_gain") = Val(rs_1.Fields("Fig_776").Value & "")
                Form2TR("other_sources_income") = Val(rs_1.Fields("Fig_706").Value & "")

                Form2TR("gross_total_income") = Val(rs_1.Fields("Fig_744").Value & "")
                Form2TR("totaldeductonsvia") = Val(rs_1.Fields("Fig_747").Value & "")
                Form2TR("totalincome2") = Val(rs_1.Fields("Fig_760").Value & "")

                Form2TR("otherperson_income") = Val(rs_1.Fields("Fig_775").Value & "")
                Form2TR("agriincome") = Val(rs_1.Fields("Fig_762").Value & "")

                ' The tax chain runs from normal and special rate tax, through rebate, surcharge,
                ' cess and relief, to the balance payable, interest and refund. Each value is
                ' copied as stored and is never recomputed here.
                Form2TR("normalrateincometax") = Val(rs_1.Fields("Fig_801").Value & "")
                Form2TR("splrateincometax") = Val(rs_1.Fields("Fig_802").Value & "")
                Form2TR("total_taxpayableontotalincome") = Val(rs_1.Fields("Fig_810").Value & "")
                Form2TR("rebate88E") = Val(rs_1.Fields("Fig_818").Value & "")
                Form2TR("tax_after_rebate") = Val(rs_1.Fields("Fig_819").Value & "")
                Form2TR("surcharge") = Val(rs_1.Fields("Fig_828").Value & "")
                Form2TR("educationcess") = Val(rs_1.Fields("Fig_834").Value & "")
                Form2TR("taxplusSCplusEduCess") = Val(rs_1.Fields("Fig_832").Value & "")
                Form2TR("relief89") = Val(rs_1.Fields("Fig_837").Value & "")
                Form2TR("reliefus-9091") = Val(rs_1.Fields("Fig_836").Value & "")
                Form2TR("balancetaxpayable") = Val(rs_1.Fields("Fig_840").Value & "")
                Form2TR("tds_tcs_amt") = Val(rs_1.Fields("Fig_870").Value & "")
                Form2TR("totaladvtaxpaid") = Val(rs_1.Fields("Fig_862").Value & "")
                Form2TR("baltaxpayable") = Val(rs_1.Fields("Fig_877").Value & "")
                Form2TR("intpay234a") = Val(rs_1.Fields("Fig_842").Value & "")
                Form2TR("intpay234b") = Val(rs_1.Fields("Fig_843").Value & "")
                Form2TR("intpay234c") = Val(rs_1.Fields("Fig_844").Value & "")
                Form2TR("totalintpayable") = Val(rs_1.Fields("Fig_880").Value & "")
                Form2TR("totalselfasttax") = Val(rs_1.Fields("Fig_888").Value & "")
                Form2TR("taxandinterestpayable") = Val(rs_1.Fields("Fig_883").Value & "")
                Form2TR("refund") = Val(rs_1.Fields("Fig_896").Value & "")


                rs_1.MoveNext()
            Loop
        End If
        rs_1.Close()
    End Sub

    ''' <summary>
    ''' Follows the same pattern as Part B, filling the FBT columns of Form2TR from ret_FBT. The
    ''' last matching record wins here too.
    ''' </summary>
    Private Sub FillMainSch_PartC()

        Dim f_id As Integer
        Dim rs_1 As New ADODB.Recordset
        rs_1.Open("select * from ret_FBT where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs_1.RecordCount > 0 Then
            Do While rs_1.EOF = False
                ' The source columns run in sequence from Fig_8500 to Fig_8513. Only the final
                ' payable or refundable amount jumps to Fig_8550.
                Form2TR("FBTQ1") = Val(rs_1.Fields("Fig_8500").Value & "")
                Form2TR("FBTQ2") = Val(rs_1.Fields("Fig_8501").Value & "")
                Form2TR("FBTQ3") = Val(rs_1.Fields("Fig_8502").Value & "")
                Form2TR("FBTQ4") = Val(rs_1.Fields("Fig_8503").Value & "")
                Form2TR("valueoftotalFBT") = Val(rs_1.Fields("Fig_8504").Value & "")
                Form2TR("FBTPayable") = Val(rs_1.Fields("Fig_8505").Value & "")
                Form2TR("FBT_Surcharge") = Val(rs_1.Fields("Fig_8506").Value & "")
                Form2TR("FBT_EduCess") = Val(rs_1.Fields("Fig_8507").Value & "")
                Form2TR("totalFBTPayable") = Val(rs_1.Fields("Fig_8508").Value & "")
                Form2TR("advance_FBT_paid") = Val(rs_1.Fields("Fig_8509").Value & "")
                Form2TR("balanceFBT") = Val(rs_1.Fields("Fig_8510").Value & "")
                Form2TR("interest_115WJ") = Val(rs_1.Fields("Fig_8511").Value & "")
                Form2TR("interest_115WK") = Val(rs_1.Fields("Fig_8512").Value & "")
                Form2TR("FBT_SATax_Paid") = Val(rs_1.Fields("Fig_8513").Value & "")
                Form2TR("FBT_Payable_Refundable") = Val(rs_1.Fields("Fig_8550").Value & "")
                rs_1.MoveNext()
            Loop
        End If
        rs_1.Close()
    End Sub

    ''' <summary>
    ''' Adds one Salaries row for each Ret_Sal record of the client, with every row tied to
    ''' formno2_Id 67.
    ''' </summary>
    Private Sub FillSchedule1()
        Dim rs_1 As New ADODB.Recordset
        rs_1.Open("select * from Ret_Sal where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim dt As New DataTable
        dt = ds.Tables("Salaries")
        Dim dr As DataRow


        If rs_1.RecordCount > 0 Then
            Do While rs_1.EOF = False
                dr = dt.NewRow

                ' An E_Gover of 1 gives the character "1". Any other value, including null or
                ' blank (which Val turns into 0), gives "2".
                If Val(rs_1.Fields("E_Gover").Value & "") = 1 Then
                    dr("govtemployment") = "1"c
                Else
                    dr("govtemployment") = "2"c
                End If
                dr("employername") = Trim(rs_1.Fields("Name").Value & "")
                dr("Address1") = Trim(rs_1.Fields("Add1").Value & "")
                dr("Address2") = Trim(rs_1.Fields("Add2").Value & "")
                dr("Address3") = Trim(rs_1.Fields("Add3").Value & "")
                ' The source provides only three address lines. Address4, Address5 and City are
                ' therefore left empty, and State and Pin are set to 0.
                dr("Address4") = ""
                dr("Address5") = ""
                dr("City") = ""
                dr("State") = 0
                dr("Pin") = 0
                dr("Salary") = Val(rs_1.Fields("Fig_201").Value & "")
                dr("allowance_us10") = Val(rs_1.Fields("Fig_202").Value & "")
                dr("allowance_not_exempt") = Val(rs_1.Fields("Fig_208").Value & "")
                dr("perquisite_value") = Val(rs_1.Fields("Fig_204").Value & "")
                dr("income_salary") = Val(rs_1.Fields("Fig_220").Value & "")
                ' All salary rows link to the same parent id, 67, which is the one FillSchedule2
                ' uses.
                dr("formno2_Id") = Val("67")
                dt.Rows.Add(dr)
                rs_1.MoveNext()
            Loop
        End If
        rs_1.Close()
    End Sub

    ''' <summary>
    ''' Adds one businessincome row for each ret_PGBP record by copying fields by position, not by
    ''' name.
    ''' </summary>
    Private Sub FillSchedule2()
        Dim dt2 As DataTable
        Dim dr3 As DataRow
        Dim i As Integer
        Dim rs_2 As New ADODB.Recordset
        rs_2.Open("select * from ret_PGBP where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        dt2 = New DataTable
        dt2 = ds.Tables("businessincome")


        If rs_2.RecordCount > 0 Then
            Do While rs_2.EOF = False

                dr3 = dt2.NewRow

                ' Recordset field i goes into DataTable column i-1, skipping field 0 and stopping
                ' 45 short of the field count. With 100 fields, for example, fields 1 to 55 fill
                ' columns 0 to 54. Both schemas must keep the same order. If there are 45 fields
                ' or fewer, nothing is copied.
                For i = 1 To rs_2.Fields.Count() - 45
                    dr3(i - 1) = Val(rs_2.Fields(i).Value & "")
                Next

                ' This is set by name after the positional copy, so it wins even if its column
                ' fell inside the copied range.
                dr3("formno2_Id") = Val("67")
                dt2.Rows.Add(dr3)
                rs_2.MoveNext()
            Loop
        End If
        rs_2.Close()
    End Sub

End Class

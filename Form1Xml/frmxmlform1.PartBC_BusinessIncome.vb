' Copies return figures for the client code in Glcode out of ADODB recordsets into the dataset
' tables in ds and into Form1TR. These hold the business-income schedule, main schedule parts B
' and C, and the principal-item "other info" section of the Form 1 XML. Each routine opens a
' static recordset on con filtered by the escaped code, reads every row, turns each field into a
' number with Val, and closes the recordset. Routines that fill child tables attach fixed parent
' ids (95, 85, 67) to link rows. Glcode, con, ds and Form1TR are shared and must be set before any
' routine runs, because none of them is checked.
Partial Public Class frmxmlform1
    Inherits System.Windows.Forms.Form

#Region "FillOtherInfo"

    ''' <summary>
    ''' Adds one principalitemdet parent row (id 95, linked to other_info id 85) and then one child
    ''' row per record. C_TYPE decides whether the child row goes to the trading, raw-material or
    ''' finished/by-product table.
    ''' </summary>
    Private Sub FillOtherInfo_Field20()
        Dim Rs As New ADODB.Recordset
        Dim Flag As Int16
        Dim trncls1, trncls2, trncls3 As DataTable
        Dim tr1, tr2, tr3 As DataRow
        Dim tr4 As DataRow
        Dim principalitemdet As DataTable
        ' Flag makes sure the parent row is added only on the first record. If the query returns
        ' no records, no parent row is added at all.
        Flag = 0
        ' Single quotes in Glcode are doubled, so O'Neil becomes O''Neil and stays inside the SQL
        ' literal. Cursor type 3 (static) with lock type 3 (optimistic) gives a RecordCount that
        ' can be used in the check below.
        Rs.Open("select * from Ret_eRET where code = '" & Replace(Trim("" & Glcode), "'", "''") & "' and (c_type = 'VALLAVEX_C2' or C_type = 'VALLAVEX_C3' or c_type = 'VALLAVEX_C4')", con, 3, 3)

        principalitemdet = New DataTable
        ' The New DataTable is replaced at once by the dataset's own table. NewRow and Rows.Add
        ' below therefore change the tables inside ds.
        principalitemdet = ds.Tables("principalitemdet")
        trncls1 = New DataTable
        trncls1 = ds.Tables("principalitem_trading")

        trncls2 = New DataTable
        trncls2 = ds.Tables("principalitem_rawmetr")

        trncls3 = New DataTable
        trncls3 = ds.Tables("principalitem_finprod_byprod")

        If Rs.RecordCount > 0 Then
            Do While Not Rs.EOF
                If Flag = 0 Then
                    tr4 = principalitemdet.NewRow()
                    tr4("principalitemdet_Id") = Val("95")
                    tr4("other_info_Id") = Val("85")
                    principalitemdet.Rows.Add(tr4)
                End If
                ' Wrapping the field in "" & ... & "" turns a Null into an empty string, so Trim
                ' does not fail. A C_TYPE that matches none of the three cases adds no child row.
                Select Case Trim("" & Rs.Fields("C_TYPE").Value & "")
                    Case "VALLAVEX_C2"
                        tr1 = trncls1.NewRow()
                        ' usagecat tells the three categories apart in the output: 101 for
                        ' trading, 102 for raw material, 103 for finished or by-products.
                        tr1("usagecat") = Val("101")
                        tr1("itemname") = Trim("" & Rs.Fields("Txt2").Value & "")
                        ' Val reads only the leading number: "12kg" gives 12, while "kg" or an
                        ' empty field gives 0.
                        tr1("unitofmm") = Val("" & Rs.Fields("Txt3").Value & "")
                        tr1("openingstock") = Val("" & Rs.Fields("Txt4").Value & "")
                        tr1("purchageduringyear") = Val("" & Rs.Fields("Txt5").Value & "")
                        tr1("closingstock") = Val("" & Rs.Fields("Txt6").Value & "")
                        tr1("netstock") = Val("" & Rs.Fields("Txt7").Value & "")
                        tr1("principalitemdet_Id") = Val("95")
                        trncls1.Rows.Add(tr1)
                    Case "VALLAVEX_C3"
                        tr2 = trncls2.NewRow()
                        tr2("usagecat") = Val("102")
                        tr2("itemname") = Trim("" & Rs.Fields("Txt2").Value & "")
                        tr2("unitofmm") = Val("" & Rs.Fields("Txt3").Value & "")
                        tr2("openingstock") = Val("" & Rs.Fields("Txt4").Value & "")
                        ' The raw-material mapping uses extra columns: Txt11 for consumption, Txt8
                        ' for sales, Txt9 for yield and Txt10 for yield percentage. The C4 case
                        ' below reads Txt9 as the quantity manufactured instead.
                        tr2("purchageduringprevyear") = Val("" & Rs.Fields("Txt5").Value & "")
                        tr2("consumptionprevyr") = Val("" & Rs.Fields("Txt11").Value & "")
                        tr2("prevyersales") = Val("" & Rs.Fields("Txt8").Value & "")
                        tr2("closingstock") = Val("" & Rs.Fields("Txt6").Value & "")
                        tr2("yieldfinisgedprod") = Val("" & Rs.Fields("Txt9").Value & "")
                        tr2("percentageofyield") = Val("" & Rs.Fields("Txt10").Value & "")
                        tr2("netstock") = Val("" & Rs.Fields("Txt7").Value & "")
                        tr2("principalitemdet_Id") = Val("95")
                        trncls2.Rows.Add(tr2)
                    Case "VALLAVEX_C4"
                        tr3 = trncls3.NewRow()
                        tr3("usagecat") = Val("103")
                        tr3("itemname") = Trim("" & Rs.Fields("Txt2").Value & "")
                        tr3("unitofmm") = Val("" & Rs.Fields("Txt3").Value & "")
                        tr3("openingstock") = Val("" & Rs.Fields("Txt4").Value & "")
                        tr3("purchageduringprevyear") = Val("" & Rs.Fields("Txt5").Value & "")
                        tr3("qntitymfduringprevyear") = Val("" & Rs.Fields("Txt9").Value & "")
                        tr3("prevyersales") = Val("" & Rs.Fields("Txt8").Value & "")
                        tr3("closingstock") = Val("" & Rs.Fields("Txt6").Value & "")
                        tr3("netstock") = Val("" & Rs.Fields("Txt7").Value & "")
                        tr3("principalitemdet_Id") = Val("95")
                        trncls3.Rows.Add(tr3)
                End Select
                ' Set after the first record, whatever its C_TYPE, so later records only add child
                ' rows.
                Flag = 1
                Rs.MoveNext()
            Loop
        End If
        Rs.Close()
    End Sub

#End Region

#Region "Main Schedule Part B"

    ''' <summary>
    ''' Copies the computed Fig_ columns of ret_Comp into named fields of Form1TR. If several rows
    ''' match, each one overwrites the last, so the last row wins. If none match, Form1TR keeps its
    ''' earlier values.
    ''' </summary>
    Private Sub FillMainSch_PartB()
        Dim Rs As New ADODB.Recordset
        Rs.Open("select * from ret_Comp where code = '" & Replace(Trim("" & Glcode), "'", "''") & "'", con, 3, 3)
        If Rs.RecordCount > 0 Then
            Do While Not Rs.EOF
                Form1TR("houseincome") = Val("" & Rs.Fields("Fig_702").Value & "")
                Form1TR("business_income") = Val("" & Rs.Fields("Fig_703").Value & "")
                Form1TR("pg_txn_chrg_stt_income") = Val("" & Rs.Fields("Fig_597").Value & "")
                Form1TR("CG_STCG_111A") = Val("" & Rs.Fields("Fig_710").Value & "")
                Form1TR("CG_STCG_Other_111A") = Val("" & Rs.Fields("Fig_704").Value & "")
                Form1TR("CG_total_STCG") = Val("" & Rs.Fields("Fig_3260").Value & "")
                Form1TR("CG_total_ltcg") = Val("" & Rs.Fields("Fig_705").Value & "")
                Form1TR("CG_total_capital_gain") = Val("" & Rs.Fields("Fig_776").Value & "")
                Form1TR("other_sources_income") = Val("" & Rs.Fields("Fig_706").Value & "")
                Form1TR("gross_total_income") = Val("" & Rs.Fields("Fig_744").Value & "")
                Form1TR("totaldeductonsvia") = Val("" & Rs.Fields("Fig_747").Value & "")
                Form1TR("totalincome") = Val("" & Rs.Fields("Fig_760").Value & "")
                Form1TR("agriincome") = Val("" & Rs.Fields("Fig_762").Value & "")
                Form1TR("normalrateincometax") = Val("" & Rs.Fields("Fig_801").Value & "")
                Form1TR("splrateincometax") = Val("" & Rs.Fields("Fig_802").Value & "")
                Form1TR("total_taxpayableontotalincome") = Val("" & Rs.Fields("Fig_810").Value & "")
                Form1TR("taxpayable_115JB") = Val("" & Rs.Fields("Fig_821").Value & "")
                Form1TR("nettaxpayable") = Val("" & Rs.Fields("Fig_826").Value & "")
                Form1TR("rebate88E") = Val("" & Rs.Fields("Fig_818").Value & "")
                Form1TR("tax_after_rebate") = Val("" & Rs.Fields("Fig_819").Value & "")
                Form1TR("surcharge") = Val("" & Rs.Fields("Fig_828").Value & "")
                Form1TR("educationcess") = Val("" & Rs.Fields("Fig_834").Value & "")
                Form1TR("taxplusSCplusEduCess") = Val("" & Rs.Fields("Fig_839").Value & "")
                Form1TR("reliefus-9091") = Val("" & Rs.Fields("Fig_836").Value & "")
                Form1TR("balancetaxpayable") = Val("" & Rs.Fields("Fig_840").Value & "")
                Form1TR("tds_tcs_amt") = Val("" & Rs.Fields("Fig_870").Value & "")
                Form1TR("totaladvtaxpaid") = Val("" & Rs.Fields("Fig_862").Value & "")
                Form1TR("baltaxpayable") = Val("" & Rs.Fields("Fig_877").Value & "")
                Form1TR("intpay234a") = Val("" & Rs.Fields("Fig_842").Value & "")
                Form1TR("intpay234b") = Val("" & Rs.Fields("Fig_843").Value & "")
                Form1TR("intpay234c") = Val("" & Rs.Fields("Fig_844").Value & "")
                Form1TR("totalintpayable") = Val("" & Rs.Fields("Fig_880").Value & "")
                Form1TR("totalselfasttax") = Val("" & Rs.Fields("Fig_888").Value & "")
                ' This field is always 0 and is not read from the recordset.
                Form1TR("taxcredit-us115") = Val("0")
                Form1TR("taxandinterestpayable") = Val("" & Rs.Fields("Fig_883").Value & "")
                Form1TR("refund") = Val("" & Rs.Fields("Fig_896").Value & "")
                Form1TR("taxon_dist_profit") = Val("" & Rs.Fields("Fig_899").Value & "")
                ' S16Flag gets the same Fig_899 value as taxon_dist_profit. Each row overwrites
                ' it, like the Form1TR fields.
                S16Flag = Val("" & Rs.Fields("Fig_899").Value & "")
                Form1TR("addtaxintpaid") = Val("" & Rs.Fields("Fig_900").Value & "")
                Form1TR("baladdtaxintpaid") = Val("" & Rs.Fields("Fig_897").Value & "")
                Form1TR("totalpayable") = Val("" & Rs.Fields("Fig_898").Value & "")
                Rs.MoveNext()
            Loop
        End If
        Rs.Close()
    End Sub

#End Region

#Region "Main Schedule Part C"
    ''' <summary>
    ''' Fills the fringe-benefit-tax fields of Form1TR from ret_FBT in the same way as Part B. The
    ''' last matching row wins, and with no rows nothing is changed.
    ''' </summary>
    Private Sub FillMainSch_PartC()
        Dim Rs As New ADODB.Recordset
        Rs.Open("select * from ret_FBT where code = '" & Replace(Trim("" & Glcode), "'", "''") & "'", con, 3, 3)
        If Rs.RecordCount > 0 Then
            Do While Not Rs.EOF
                Form1TR("FBTQ1") = Val("" & Rs.Fields("Fig_8500").Value & "")
                Form1TR("FBTQ2") = Val("" & Rs.Fields("Fig_8501").Value & "")
                Form1TR("FBTQ3") = Val("" & Rs.Fields("Fig_8502").Value & "")
                Form1TR("FBTQ4") = Val("" & Rs.Fields("Fig_8503").Value & "")
                Form1TR("valueoftotalFBT") = Val("" & Rs.Fields("Fig_8504").Value & "")
                Form1TR("FBTPayable") = Val("" & Rs.Fields("Fig_8505").Value & "")
                Form1TR("FBT_Surcharge") = Val("" & Rs.Fields("Fig_8506").Value & "")
                Form1TR("FBT_EduCess") = Val("" & Rs.Fields("Fig_8507").Value & "")
                Form1TR("totalFBTPayable") = Val("" & Rs.Fields("Fig_8508").Value & "")
                Form1TR("advance_FBT_paid") = Val("" & Rs.Fields("Fig_8509").Value & "")
                Form1TR("balanceFBT") = Val("" & Rs.Fields("Fig_8510").Value & "")
                Form1TR("interest_115WJ") = Val("" & Rs.Fields("Fig_8511").Value & "")
                Form1TR("interest_115WK") = Val("" & Rs.Fields("Fig_8512").Value & "")
                Form1TR("FBT_SATax_Paid") = Val("" & Rs.Fields("Fig_8513").Value & "")
                Form1TR("FBT_Payable_Refundable") = Val("" & Rs.Fields("Fig_8550").Value & "")
                Rs.MoveNext()
            Loop
        End If
        Rs.Close()
    End Sub
#End Region

#Region "Schedule1"
    ''' <summary>
    ''' Builds one businessincome row per ret_PGBP record by position, not by name. Recordset field
    ''' cls goes to column cls - 1, so field 1 fills column 0 and field 33 fills column 32. Field 0
    ''' is never copied.
    ''' </summary>
    Private Sub FillSchedule1()
        Dim tr1 As DataTable
        Dim tr2 As DataRow
        Dim cls As Int32
        Dim rs As New ADODB.Recordset
        rs.Open("select * from ret_PGBP where code = '" & Replace(Trim("" & Glcode), "'", "''") & "'", con, 3, 3)
        tr1 = New DataTable
        tr1 = ds.Tables("businessincome")
        If rs.RecordCount > 0 Then
            Do While Not rs.EOF
                tr2 = tr1.NewRow()
                ' The recordset needs at least 34 fields, and the first 33 table columns must be
                ' in the same order as fields 1 to 33. A change to either order moves values into
                ' the wrong columns without raising an error.
                For cls = 1 To 33
                    tr2(cls - 1) = Val("" & rs.Fields(cls).Value & "")
                Next
                ' Every businessincome row is linked to parent id 67. This overwrites any value
                ' the positional loop put in formno1_Id if that column falls within the first 33.
                tr2("formno1_Id") = Val("67")
                tr1.Rows.Add(tr2)
                rs.MoveNext()
            Loop
        End If
        ' The recordset is closed only after the loop ends normally.
        rs.Close()
    End Sub
#End Region

End Class

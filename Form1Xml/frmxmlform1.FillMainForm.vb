' Turns one client's database record, keyed by Glcode, into rows of the in-memory dataset for a
' return form. FillMainForm reads the ret_1 master row and fills one forms row and the main
' schedule row (Form1TR) field by field. It mostly turns numeric flags into '1' or '2' characters,
' adds the row to Form1T, then calls the other fill routines in a fixed order. GetCompanyNature
' rereads the company nature so FillMainForm can store it and also choose which company-detail
' routine runs. Every query shares the connection con, and nothing is written when the master row
' is missing.
Imports ADB = ADODB

Partial Public Class frmxmlform1
    Inherits System.Windows.Forms.Form

    Private Sub FillMainForm()

        Dim rstMaster As New ADB.Recordset
        ' Cursor type 3 and lock type 3 give a static recordset, so RecordCount holds a real
        ' count. Doubling single quotes stops a code that contains an apostrophe from ending the
        ' SQL string literal early. Open sits before Try, so a failed open never reaches the Close
        ' in Finally.
        rstMaster.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, 3, 3)
        Try
        If rstMaster.RecordCount > 0 Then
            ' MainFlag becomes 1 only when a master row exists; otherwise it keeps whatever value
            ' it had.
            MainFlag = 1

            'Forms
            FormPR = FormP.NewRow
            ' The formpatterns_Id of 1 is set again on the main row further down, which ties the
            ' two rows together.
            FormPR("formpatterns_Id") = Val("1")
            FormP.Rows.Add(FormPR)

            'Schedule-1 Main Schedule
            Form1TR = Form1T.NewRow
            Form1TR("formname") = "11"
            Form1TR("name") = Trim(rstMaster.Fields("Ass_name").Value & "")
            Form1TR("pan") = Trim(rstMaster.Fields("PAN").Value & "")
            ' doi is set only for a non-blank DOB, so an empty date never reaches JalriviaDate.
            ' The same holds for the other dates.
            If Trim(rstMaster.Fields("DOB").Value & "") <> "" Then
                Form1TR("doi") = JalriviaDate(rstMaster.Fields("DOB").Value & "")
            End If
            Form1TR("address1") = Trim(rstMaster.Fields("Add1").Value & "")
            Form1TR("address2") = Trim(rstMaster.Fields("Add2").Value & "")
            Form1TR("address3") = Trim(rstMaster.Fields("Add3").Value & "")
            Form1TR("address4") = Trim(rstMaster.Fields("Add4").Value & "")
            Form1TR("address5") = Trim(rstMaster.Fields("Add5").Value & "")
            Form1TR("city") = ""
            Form1TR("state") = Val("0")
            Form1TR("pin") = Val("0")
            ' Value 1 maps to '1'c. Any other value, including a blank field (Val gives 0), maps
            ' to '2'c. The flag blocks below follow the same rule.
            If Val(rstMaster.Fields("C_Add").Value & "") = 1 Then
                Form1TR("AddrChanged") = "1"c
            Else
                Form1TR("AddrChanged") = "2"c
            End If
            ' Each part passes through Val, so leading zeros are lost before joining: STD "011"
            ' and number "2345678" give "112345678". A blank part becomes "0".
            Form1TR("Telno") = CStr(Val(rstMaster.Fields("Tel_STD").Value & "")) + CStr(Val(rstMaster.Fields("Tel_NO").Value & ""))
            Form1TR("emailid") = Trim(rstMaster.Fields("eMail").Value & "")
            If Trim(rstMaster.Fields("OLD_Ward").Value & "") <> "" Then
                Form1TR("oldpplrname") = Trim(rstMaster.Fields("OLD_Ward").Value & "")
            End If
            Form1TR("curpplrname") = Trim(rstMaster.Fields("WARD").Value & "")
            Form1TR("assessmentyear") = "2006"
            ' Section 139 gives "11", 142 gives "12" and 148 gives "13". Any other value,
            ' including blank, falls back to "11".
            Select Case Val(rstMaster.Fields("R_Sec").Value & "")
                Case 139
                    Form1TR("returnofincomecode") = "11"
                Case 142
                    Form1TR("returnofincomecode") = "12"
                Case 148
                    Form1TR("returnofincomecode") = "13"
                Case Else
                    Form1TR("returnofincomecode") = "11"
            End Select
            Form1TR("returnofFBTcode") = Trim(rstMaster.Fields("R_SecFBT").Value & "")
            ' 1 means an original return. Every other value is treated as revised, and only that
            ' branch fills the receipt number and date.
            If Val(rstMaster.Fields("Ori_Rev").Value & "") = 1 Then
                Form1TR("returntype") = "1"c
            Else
                Form1TR("returntype") = "2"c
                Form1TR("receiptno") = Val(rstMaster.Fields("Rev_Rect").Value & "")
                If Trim(rstMaster.Fields("Rev_Date").Value & "") <> "" Then
                    Form1TR("receiptdate") = JalriviaDate(rstMaster.Fields("Rev_Date").Value & "")
                End If
            End If
            If Val(rstMaster.Fields("First_Ret").Value & "") = 1 Then
                Form1TR("firstreturn") = "1"c
            Else
                Form1TR("firstreturn") = "2"c
            End If
            If Val(rstMaster.Fields("NAT_MAN").Value & "") = 1 Then
                Form1TR("manufacturing_flag") = "1"c
            Else
                Form1TR("manufacturing_flag") = "2"c
            End If
            If Val(rstMaster.Fields("NAT_TRA").Value & "") = 1 Then
                Form1TR("trading_flag") = "1"c
            Else
                Form1TR("trading_flag") = "2"c
            End If
            If Val(rstMaster.Fields("NAT_M_T").Value & "") = 1 Then
                Form1TR("manufacture_trading_flag") = "1"c
            Else
                Form1TR("manufacture_trading_flag") = "2"c
            End If
            If Val(rstMaster.Fields("NAT_SER").Value & "") = 1 Then
                Form1TR("services") = "1"c
            Else
                Form1TR("services") = "2"c
            End If
            If Val(rstMaster.Fields("NAT_PRO").Value & "") = 1 Then
                Form1TR("profession") = "1"c
            Else
                Form1TR("profession") = "2"c
            End If
            If Val(rstMaster.Fields("NAT_OTH").Value & "") = 1 Then
                Form1TR("other") = "1"c
            Else
                Form1TR("other") = "2"c
            End If
            If Val(rstMaster.Fields("Q_44AA").Value & "") = 1 Then
                Form1TR("apply_44aa") = "1"c
            Else
                Form1TR("apply_44aa") = "2"c
            End If
            ' The audit report date is written only when the flag is 1 and the date is non-blank.
            ' Otherwise the column is left unset.
            If Val(rstMaster.Fields("Q_44AB_a").Value & "") = 1 Then
                Form1TR("apply_44AB_a_b") = "1"c
                If Trim(rstMaster.Fields("Q_44AB_a_Date").Value & "") <> "" Then
                    Form1TR("dateofauditreport44AB_a_b") = JalriviaDate(rstMaster.Fields("Q_44AB_a_Date").Value & "")
                End If
            Else
                Form1TR("apply_44AB_a_b") = "2"c
            End If
            If Val(rstMaster.Fields("Q_44AB_c").Value & "") = 1 Then
                Form1TR("apply_44AB_c") = "1"c
                If rstMaster.Fields("Q_44AB_c_Date").Value & "" <> "" Then
                    Form1TR("dateofauditreport44AB_c") = JalriviaDate(rstMaster.Fields("Q_44AB_c_Date").Value & "")
                End If
            Else
                Form1TR("apply_44AB_c") = "2"c
            End If
            If Val(rstMaster.Fields("Q_10A").Value & "") = 1 Then
                Form1TR("income_us10_flg") = "1"c
            Else
                Form1TR("income_us10_flg") = "2"c
            End If
            ' Residential status is stored as its numeric value; a blank field becomes 0.
            Form1TR("resistatus") = Val(rstMaster.Fields("Q_Resident").Value & "")
            If Val(rstMaster.Fields("Q_NRI").Value & "") = 1 Then
                Form1TR("non_res_PE_flg") = "1"c
            Else
                Form1TR("non_res_PE_flg") = "2"c
            End If

            If Val(rstMaster.Fields("Q_DTA_1").Value & "") = 1 Then
                Form1TR("tax_relief_under_agree") = "1"c
            Else
                Form1TR("tax_relief_under_agree") = "2"c
            End If

            If Val(rstMaster.Fields("Q_DTA_2").Value & "") = 1 Then
                Form1TR("tax_relief_under_no_agree") = "1"c
            Else
                Form1TR("tax_relief_under_no_agree") = "2"c
            End If

            If Val(rstMaster.Fields("Q_Resi_PE").Value & "") = 1 Then
                Form1TR("res_PE_flg") = "1"c
            Else
                Form1TR("res_PE_flg") = "2"c
            End If

            Form1TR("exempt_incomefrm1") = Val(rstMaster.Fields("Fig_125").Value & "")
            Form1TR("old_comp_nm1") = Trim(rstMaster.Fields("Old_Ass_Name").Value & "")
            Form1TR("old_comp_nm2") = ""

            ' Status 1, 2 and 3 map to 12, 13 and 15. Any other value leaves the status column
            ' unset.
            Select Case Val(rstMaster.Fields("Status").Value & "")
                Case 1
                    Form1TR("status") = Val("12")
                Case 2
                    Form1TR("status") = Val("13")
                Case 3
                    Form1TR("status") = Val("15")
            End Select

            ' NatureNo is kept in a variable because it also picks the company-detail routine
            ' after the row is added.
            NatureNo = GetCompanyNature()
            Form1TR("company_nature") = Val(NatureNo)

            Form1TR("compname_amalgamted") = Trim(rstMaster.Fields("Q_27_a").Value & "")
            Form1TR("compname_amalgamting") = Trim(rstMaster.Fields("Q_27_b").Value & "")
            Form1TR("compname_resulting") = Trim(rstMaster.Fields("Q_27_c").Value & "")
            Form1TR("compname_demerged") = Trim(rstMaster.Fields("Q_27_d").Value & "")

            ' retFlag is the reverse of the Q_Rep flag. It is 0 only when a representative files
            ' the return, and that later enables FillMainSch_Field28.
            If Val(rstMaster.Fields("Q_Rep").Value & "") = 1 Then
                Form1TR("ret_filedby_representative") = "1"c
                retFlag = 0
            Else
                Form1TR("ret_filedby_representative") = "2"c
                retFlag = 1
            End If

            Form1TR("formno1_id") = Val("67")
            Form1TR("formpatterns_Id") = Val("1")

            ' These two routines run while Form1TR is still detached from Form1T.
            FillMainSch_PartB()
            FillMainSch_PartC()

            Dim rstAO As New ADB.Recordset
            ' An optional GEN row supplies officer codes: Txt1 to Txt4 are the current area, type,
            ' range and number, and Txt5 to Txt8 the old ones. With no row, these columns stay
            ' unset.
            rstAO.Open("select * from Ret_eRET where C_TYPE='GEN' and code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, 3, 3)
            If rstAO.RecordCount > 0 Then
                Form1TR("area_cd") = Trim(rstAO.Fields("Txt1").Value & "")
                Form1TR("ao_typ") = Trim(rstAO.Fields("Txt2").Value & "")
                Form1TR("range_cd") = Val(rstAO.Fields("Txt3").Value & "")
                Form1TR("ao_no") = Val(rstAO.Fields("Txt4").Value & "")

                Form1TR("oarea_cd") = Trim(rstAO.Fields("Txt5").Value & "")
                Form1TR("oao_typ") = Trim(rstAO.Fields("Txt6").Value & "")
                Form1TR("orange_cd") = Val(rstAO.Fields("Txt7").Value & "")
                Form1TR("oao_no") = Val(rstAO.Fields("Txt8").Value & "")
            End If
            rstAO.Close()

            ' The row joins Form1T only after every main-schedule column, including the officer
            ' codes, has been assigned.
            Form1T.Rows.Add(Form1TR)

            ' Nature 1 fills holding-company details and 2 fills subsidiary details. Nature 3 and
            ' every other value add no company-detail rows.
            Select Case NatureNo
                Case 1
                    FillMainSch_Field26_Holding("1")
                Case 2
                    FillMainSch_Field26_Sub("2")
                Case 3

            End Select

            If retFlag = 0 Then
                FillMainSch_Field28()
            End If

            FillMainSch_MD_29()
            FillMainSch_BE_30()
            FillMainSch_BussNature_31()
            FillMainSch_BSAndPL()

            ' The tax audit percentages are written into OIRow. That row is added to OtherInfoT
            ' only when a tax audit record exists.
            FillMainSch_OtherInfo(85)

            Dim rstTa As ADB.Recordset 'Tax Audit
            rstTa = New ADB.Recordset
            rstTa.Open("select * from Ret_TaxAudit where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, 3, 3)
            If rstTa.RecordCount > 0 Then
                OIRow("othinfo_gross_turnover_perct") = Val(rstTa.Fields("Fig_9890").Value & "")
                OIRow("othinfo_net_turnover_perct") = Val(rstTa.Fields("Fig_9895").Value & "")
                OIRow("othinfo_stockintrade_perct") = Val(rstTa.Fields("Fig_9900").Value & "")
                OIRow("othinfo_material_consumption_perct") = Val(rstTa.Fields("Fig_9905").Value & "")
                OtherInfoT.Rows.Add(OIRow)
            End If
            rstTa.Close()

            FillOtherInfo_Field20()

            FillSchedule1()
            FillSchedule2()
            FillSchedule3()
            FillSchedule4()
            FillSchedule5()
            FillSchedule6()
            FillSchedule7()
            FillSchedule8()
            FillSchedule9()
            FillSchedule10()
            FillSchedule11()
            FillSchedule12()
            FillSchedule13()
            FillSchedule14()
            FillSchedule15()
            ' Schedule 16 is filled only when S16Flag is non-zero. The other schedules always run,
            ' in numeric order.
            If S16Flag <> 0 Then
                FillSchedule16()
            End If
            FillSchedule17()
            FillSchedule18()
            FillSchedule19()
            FillSchedule20()
            FillSchedule21()
            FillSchedule22()
            FillSchedule23()
            FillSchedule24()
            FillSchedule25()
        End If
        Finally
        ' Finally closes the master recordset even if one of the fill routines throws.
        rstMaster.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the N_Company value as an integer. If several rows match, the loop keeps the last
    ''' row's value; a blank value gives 0. With no matching row the function returns its default of
    ''' 0.
    ''' </summary>
    Private Function GetCompanyNature() As Integer
        Dim rstMaster As New ADB.Recordset
        rstMaster.Open("select N_Company from Ret_1 where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, 3, 3)
        If rstMaster.RecordCount > 0 Then
            While rstMaster.EOF = False
                ' A null field joined with "" becomes an empty string, so null and blank are both
                ' treated as 0.
                If rstMaster.Fields(0).Value & "" = "" Then
                    GetCompanyNature = 0
                Else
                    GetCompanyNature = Val(rstMaster.Fields(0).Value & "")
                End If
                rstMaster.MoveNext()
            End While
        End If
        rstMaster.Close()
    End Function

    ''' <summary>
    ''' Writes the company-detail rows for nature 1 from the SUB records in Ret_MD_BE. One
    ''' companydetails header row (Id 96, formno1_Id 67) is added for the first record only. Each
    ''' record, including the first, then adds a companydetail row carrying the same
    ''' companydetails_Id 96, which links it to that header. With no records, not even the header
    ''' row is written.
    ''' </summary>
    Private Sub FillMainSch_Field26_Holding(ByVal Nature As String)

        Dim rstMaster As New ADB.Recordset
        rstMaster.Open("select * from Ret_MD_BE where D_Type='SUB' and code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, 3, 3)
        ' i starts at 0 and is set to 1 after the first record, so the header row is added exactly
        ' once.
        Dim i As Short

        ' The new DataTable is replaced at once by the dataset's own table. Rows added here
        ' therefore land in ds.
        Dim ff As New DataTable
        ff = ds.Tables("companydetails")
        Dim dtt As New DataTable
        dtt = ds.Tables("companydetail")
        If rstMaster.RecordCount > 0 Then
            While rstMaster.EOF = False
                If i = 0 Then
                    Dim r As DataRow
                    r = ff.NewRow
                    r("companydetails_Id") = Val("96")
                    r("formno1_Id") = Val("67")
                    ff.Rows.Add(r)
                End If
                Dim dr As DataRow
                dr = dtt.NewRow
                ' Nature arrives as a string and is converted with Val, so "1" is stored as 1.
                dr("company_nature") = Val(Nature)
                dr("compname") = Trim(rstMaster.Fields("Name").Value & "")
                dr("Address1") = Trim(rstMaster.Fields("Add1").Value & "")
                dr("Address2") = Trim(rstMaster.Fields("Add2").Value & "")
                dr("Address3") = Trim(rstMaster.Fields("Add3").Value & "")
                ' The source record gives only three address lines. The remaining address parts
                ' are blank, and State and Pin are zero.
                dr("Address4") = ""
                dr("Address5") = ""
                dr("City") = ""
                dr("State") = Val("0")
                dr("Pin") = Val("0")
                dr("comppan") = Trim(rstMaster.Fields("PAN").Value & "")
                dr("companydetails_Id") = Val("96")
                dtt.Rows.Add(dr)
                i = 1
                rstMaster.MoveNext()
            End While
        End If
        rstMaster.Close()
    End Sub
End Class

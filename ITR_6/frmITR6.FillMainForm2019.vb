' Builds an ITR-6 return XML for the current client and assessment year, then stamps it with a
' digest. First clsMain fills the shared DataSet ds schedule by schedule, and ds is written to
' ClientPath. Then a long fixed sequence of helper calls works through the return's elements in
' the order they nest; each call is given a single tag or a start and end tag. Many sections are
' chosen by the year read from the first four characters of GlYear. Rows of ret_taxauditnew and
' ret_dep1 for Glcode are read, deleted or renumbered over con along the way. From 2015,
' iTAX_ITR.exe is run on the file, and the digest it leaves in TempITR.ini replaces the "-"
' placeholder.
Imports ITR_6.mdMain
Imports System.IO
Imports ADODB
Partial Public Class frmITR6
    Private Sub FillMainForm_2019()
        'Fill DataSet
        Dim oClsMain As New clsMain
        Dim MyIni As clsIniFile
        Dim iTaxFileStream As FileStream
        Dim iTaxSReader As StreamReader
        Dim iTaxContents As String
        Dim swrite As StreamWriter
        ' Starts as "-", the same text as the placeholder inside the Digest element that is
        ' searched for when the file is rewritten near the end.
        Dim Digesdt As String
        Dim fi4, fi5, fi3 As FileInfo
        Dim iTaxProcess As Process
        ' Despite its name, this holds the SQL text for each Schedule 10A, 10AA, 10B and 10BA
        ' query that is handed to the 10GEN helpers.
        Dim TCS_Sch As String
        Dim rs As New ADODB.Recordset
        ' A client-side cursor makes ADO report a real RecordCount, which the RecordCount > 0
        ' checks below rely on. The 3, 3 passed to each Open are adOpenStatic and
        ' adLockOptimistic.
        rs.CursorLocation = CursorLocationEnum.adUseClient

        ' Every clsMain call receives the same DataSet ds, and each one adds its own schedule's
        ' data. All of them must run before ds.WriteXml further down, because only what is in ds
        ' at that point reaches the file.
        Call oClsMain.CreationInfo_Details(ds)
        Call oClsMain.Form_ITR6_Details(ds)

        'Part A-General 1
        Call oClsMain.PartA_GEN1_Details(ds)

        'Part A-General 2
        Call oClsMain.PartA_GEN2_Details(ds)

        'Part B
        Call oClsMain.PartB_QD_Details(ds)

        Call oClsMain.ScheduleVIA_Details(ds)
        Call oClsMain.PartB_TI_Details(ds)
        ' The year is the numeric value of GlYear's first four characters; for example "2019-20"
        ' gives 2019, so the _2012 variant runs here. A GlYear that does not start with digits
        ' gives 0, which picks the oldest branch of every such test.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            Call oClsMain.PartB_TTI_Details_2012(ds)
        Else
            Call oClsMain.PartB_TTI_Details(ds)
        End If

        Call oClsMain.Verification_Details(ds)

        'Schedule BA
        Call oClsMain.ScheduleBA_Details(ds)

        ''Schedule HP
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            ' Years up to 2016 use the older house-property fill, and 2017 onward uses the _2017
            ' one.
            Call oClsMain.ScheduleHP_Details(ds)
        Else
            Call oClsMain.ScheduleHP_Details_2017(ds)
        End If

        Call oClsMain.CorpScheduleBP_Details(ds)

        Call oClsMain.ScheduleDPM_Details(ds)
        Call oClsMain.ScheduleDOA_Details(ds)
        Call oClsMain.ScheduleDEP_Details(ds)
        Call oClsMain.ScheduleDCG_Details(ds)

        Call oClsMain.ScheduleESR_Details(ds)
        ' Capital gains are filled here only up to 2013; later years get their capital-gains part
        ' from CapGain_2019 after the file is written.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            Call oClsMain.ScheduleCG_Details(ds)
        ElseIf Val(Mid(GlYear, 1, 4)) = 2013 Then
            Call oClsMain.ScheduleCGDetails_2013(ds)
        End If

        Call oClsMain.ScheduleOS_Details(ds)
        Call oClsMain.ScheduleCYLA_Details(ds)
        Call oClsMain.ScheduleBFLA_Details(ds)
        ' The 2019 carry-forward-loss fill runs only before 2020. For 2020 and later,
        ' ScheduleCFL_Details_2020 is called with ds after the XML has been written instead.
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            Call oClsMain.ScheduleCFL_Details_2019(ds)
        End If
        Call oClsMain.Schedule80G_Details_2019(ds)
        Call oClsMain.Schedule80_IA_Details(ds)
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call oClsMain.Schedule80_IB_Details(ds)
        End If
        Call oClsMain.Schedule80_IC_Details(ds)
        Call oClsMain.ScheduleSTTC_Details(ds)
        Call oClsMain.ScheduleSI_Details_2019(ds)
        Call oClsMain.ScheduleEI_Details(ds)
        Call oClsMain.ScheduleMAT_Details(ds)
        ' 2011 and earlier use the original MAT credit fill, and every later year uses the _2012
        ' variant.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            Call oClsMain.ScheduleMATC_Details(ds)
        Else
            Call oClsMain.ScheduleMATC_Details_2012(ds)
        End If
        Call oClsMain.ScheduleDDT_Details(ds)
        Call oClsMain.ScheduleFBI_Details(ds)
        Call oClsMain.ScheduleFB_Details(ds)
        Call oClsMain.ScheduleIT_Details(ds)
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Call oClsMain.ScheduleTR1_Details_2014(ds)
        End If
        Call oClsMain.ScheduleTCS_Details(ds)
        Call oClsMain.ScheduleFBT_Details(ds)
        Call oClsMain.ScheduleDDTP_Details(ds)
        ' Schedule UD and Schedule FA data are added to ds only from 2012.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            Call oClsMain.ScheduleUD(ds)
            Call oClsMain.ScheduleFA_Details(ds)
        End If
        ' Serialises the whole DataSet to the client's file; ClientPath is also the file that the
        ' digest step at the end reopens and rewrites.
        ds.WriteXml(ClientPath)
        Call RemoveRows_Xml()
        Call EditXmlFile()

        'Generate xml for the empty fields.
        Call edfunGeneral_2("<AssesseeName>", "</AssesseeName>", False)
        ' The single-tag calls from here on each name one element, and the two-tag calls name the
        ' first and last element of a range. They follow the nesting of the return, so an opening
        ' element comes before the calls for its children and its closing tag after them.
        Call edfunGeneral_1("<PAN")
        Call edfunGeneral_1("<CINissuedByMCA")
        Call edfunGeneral_2("<Address>", "</PinCode>", False)
        Call edfunGeneral_2("<Phone>", "</Phone>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' CountryCodeMobile is emitted only from 2018 and MobileNo only from 2011, so older
            ' years keep the shorter address block.
            Call edfunGeneral_1("<CountryCodeMobile>")

        End If
        If Val(Mid(GlYear, 1, 4)) >= 2011 Then
            Call edfunGeneral_1("<MobileNo>")
        End If

        Call edfunGeneral_1("<EmailAddress>")
        Call edfunGeneral_1("</Address>")

        Call edfunGeneral_2("<DateOFFormOrIncorp>", "</StatusOrCompanyType>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            Call edfunGeneral_2("<DomesticCompFlg>", "</DomesticCompFlg>", False)
        End If

        ''''Added on 06/02/2014
        Call edfunGeneral_1("</OrgFirmInfo>")
        Call edfunGeneral_1("<FilingStatus>")
        Call edfunGeneral_2("<ReturnFileSec>", "</ReturnFileSec>", False)
        ' Runs between ReturnFileSec and the TempRetFileSec test below, which decides whether the
        ' original-return receipt range is emitted.
        Call Fill_Ori_2019()

        ' A return-filing section of "21" also adds FillUp_Ret1 and FillUp_Ret2 below, and selects
        ' edfunGeneral_ITR_2014_Update near the end for years from 2014.
        If TempRetFileSec = "21" Then
            Call edfunGeneral_2("<ReceiptNo>", "</OrigRetFiledDate>", False)
        End If
        Call edfunGeneral_2("<ResidentialStatus>", "</AsseseeRepFlg>", False)
        Call edfunGeneral_2("<AssesseeRep>", "</AssesseeRep>", False)
        Call Fill_SCH("STARTUP")
        Call edfunGeneral_1("</FilingStatus>")

        Call edfunGeneral_1("</PartA_GEN1>")
        ' The PartA_GEN2For6 range is built piece by piece: audit flags, the 92E audit items,
        ' other audits, holding status, key persons and shareholders. Each piece is gated by year
        ' where its element exists only in some years.
        Call edfunGeneral_2("<PartA_GEN2For6 >", "</LiableSec44ABflg>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            Call edfunGeneral_2("<AuditedByAccountantFlg>", "</AuditedByAccountantFlg>", False)
        End If
        Call edfunGeneral_2("<AuditInfo>", "</AuditInfo>", False)
        Call edfunGeneral_2("<RepSec92EFlag>", "</RepSec92EFlag>", False)
        Call edfunGeneral_2("<LiableSec92Eflg>", "</LiableSec92Eflg>", False)
        Call edfunGeneral_2("<AuditDetails92E>", "</AuditDetails92E>", False)
        ' The _SI form of the range helper is used here and on the other repeating lists such as
        ' OtherExmptIncDtls, UtilMATCredAvl and ScheduleTR.
        Call edfunGeneral_2_SI("<AuditDetails>", "</AuditDetails>", False)
        Call ADDOthAudit()
        Call edfunGeneral_2("<HoldingStatus>", "</HoldingStatus>", False)
        Call edfunGeneral_2("<BusOrganisation>", "</BusOrganisation>", False)
        Call edfunGeneral_Key("<KeyPersons>", "</KeyPersons>")
        Call edfunGeneral_Share("<ShareHolderInfo>", "</ShareHolderInfo>")
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            ' Owner details are added only from 2019, after the shareholder block and before
            ' NatureOfComp.
            Call ADDOwner()
        End If

        Call edfunGeneral_2("<NatureOfComp>", "</NatureOfComp>", False)
        Call edfunGeneral_2("<NatOfBus>", "</NatOfBus>", False)
        Call edfunGeneral_1("</PartA_GEN2For6>")
        If TempRetFileSec = "21" Then
            Call FillUp_Ret1()
        End If
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            ' Up to 2012 the balance sheet is written as PARTA_BSFor6, with F_BSXML called between
            ' the FundSrc opening and the FundApply closing. From 2013 the PARTA_BSFor6FrmAY13
            ' layout is written through F_BSXML_13.
            Call edfunGeneral_WL("   <PARTA_BSFor6 >")
            Call edfunGeneral_WL("       <FundSrc>")
            F_BSXML("BAL")
            Call edfunGeneral_WL("       </FundApply>")
            Call edfunGeneral_WL("   </PARTA_BSFor6>")
        Else
            Call edfunGeneral_WL("   <PARTA_BSFor6FrmAY13 >")
            Call edfunGeneral_WL("       <EquityAndLiablities>")
            F_BSXML_13("BAL")
            Call edfunGeneral_WL("   </PARTA_BSFor6FrmAY13 >")
        End If
        ''Schedule Bs INDAS
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' Rows of type INDBS for this client decide between the full Ind AS balance sheet and
            ' edfunGeneral_BSInsAS. Single quotes in Glcode are doubled so the value stays inside
            ' the SQL string literal.
            rs.Open("select * from ret_taxauditnew where ((d_type = 'INDBS') and code = '" & Replace(Trim(Glcode), "'", "''") & "')", con, 3, 3)
            If rs.RecordCount > 0 Then
                Call edfunGeneral_WL("   <PARTA_BSIndAS>")
                Call edfunGeneral_WL("   <EquityAndLiablities>")
                F_INDBSXML("BAL")
                Call edfunGeneral_WL("   </PARTA_BSIndAS>")
            Else
                Call edfunGeneral_BSInsAS()
            End If
            ' rs is closed before it is reused for the INDPL and 10A queries, because ADO will not
            ' Open a recordset that is already open.
            rs.Close()
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' From 2014 the PL_6 rows numbered 449 and 520 are removed for this client before the
            ' profit and loss XML is generated from the table.
            con.Execute("delete * from ret_taxauditnew where d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (slno = 449 or slno=520)")
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                'b,c,d,e: the rows at 274 go before those at 273 (273.5 and 274.5), once, as the OI_6 rows below
                con.Execute("update ret_taxauditnew set pslno=273.5 where pslno = 274 and d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
                con.Execute("update ret_taxauditnew set pslno=274.5 where pslno = 273 and d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            End If
            ' OI_6 rows 201 to 204 are moved to 34.1 to 34.4, so any ordering on pslno places them
            ' right after row 34. Once moved, no row keeps the old numbers, so running this again
            ' changes nothing.
            con.Execute("update ret_taxauditnew set pslno=34.1 where pslno = 201 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.2 where pslno = 202 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.3 where pslno = 203 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.4 where pslno = 204 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")

        End If

        '''Schedule PL-General     
        Call F_BSXML_2019("PL")
        ' F_BSXML_2019 writes the profit and loss content, and only the closing PARTA_PL tag is
        ' added here.
        Call edfunGeneral_WL("   </PARTA_PL>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            rs.Open("select * from ret_taxauditnew where (( d_type = 'INDPL') and code = '" & Replace(Trim(Glcode), "'", "''") & "')", con, 3, 3)
            ' This has the same shape as the Ind AS balance sheet test: any INDPL rows give the
            ' full PARTA_PLIndAS block through F_INDBSXML, and none gives edfunGeneral_PLIndAS.
            If rs.RecordCount > 0 Then
                Call edfunGeneral_WL("<PARTA_PLIndAS>")
                Call edfunGeneral_WL("<CreditsToPL>")
                F_INDBSXML("PL")
                Call edfunGeneral_WL("</NoBooksOfAccPL>")
                Call edfunGeneral_WL("</PARTA_PLIndAS>")
            Else
                Call edfunGeneral_PLIndAS()
            End If
            rs.Close()
        End If

        Call edfunGeneral_WL("   <PARTA_OI >")
        Call F_PLXML_13("OI")
        ' When OI14A is false after F_PLXML_13, an explicit zero section 14A disallowance element
        ' is written.
        If Not OI14A Then Call edfunGeneral_WL("<AmountOfExpDisAllwUs14A>0</AmountOfExpDisAllwUs14A>")
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            Call edfunGeneral_WL("<ScheduleTPSAFlg>N</ScheduleTPSAFlg>")
        End If
        Call edfunGeneral_WL("   </PARTA_OI>")
        ' From 2018, a return marked as a manufacturing concern by GLManu gets the QD range split
        ' in two, with ADDManu writing the manufacturing details between ManfactrConcern and
        ' FinishrByProd. Every other return gets the QD range in one call.
        If Val(Mid(GlYear, 1, 4)) >= 2018 And GLManu Then
            Call edfunGeneral_2("<PARTA_QD >", "<ManfactrConcern>", False)
            Call ADDManu()
            Call edfunGeneral_2("<FinishrByProd>", "</PARTA_QD>", False)
        Else
            Call edfunGeneral_2("<PARTA_QD >", "</PARTA_QD>", False)
        End If

        Call edfunGeneral_1("<ScheduleHP >")
        Call edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>")
        Call edfunGeneral_1("</TotalIncomeChargeableUnHP>")
        Call edfunGeneral_1("</ScheduleHP>")

        Call edfunGeneral_1("<CorpScheduleBP >")
        Call edfunGeneral_2("<BusinessIncOthThanSpec>", "</NetProfLossSpecifiedBus>", False)
        Call edfunGeneral_2("<IncRecCredPLOthHeadDtls>", "</IncRecCredPLOthHeadDtls>", False)
        Call edfunGeneral_1("<PLUs44sChapXIIGOthrUs115B>")
        ' Fill_Bus_2019 runs inside the business schedule, after the PLUs44sChapXIIGOthrUs115B
        ' element and before the IncCredPL range.
        Call Fill_Bus_2019()
        Call edfunGeneral_2("<IncCredPL>", "</AOPBOISharInc>", False)
        Call edfunGeneral_2_SI("<OtherExmptIncDtls>", "</OtherExmptIncDtls>", False)
        Call edfunGeneral_2("<OthExempInc>", "</TotExempInc>", False)
        Call edfunGeneral_1("</IncCredPL>")
        Call edfunGeneral_1("<BalancePLOthThanSpecBus>")
        Call edfunGeneral_2("<ExpDebToPLOthHeadDtls>", "</ExpDebToPLOthHeadDtls>", False)
        Call edfunGeneral_2("<ExpDebToPLExemptInc>", "</DepreciationDebPLCosAct>", False)
        Call edfunGeneral_2("<DepreciationAllowITAct32>", "</DepreciationAllowITAct32>", False)
        Call edfunGeneral_2("<AdjustPLAfterDeprOthSpecInc>", "</AmtDisallUs43BNowAllow>", False)
        Call edfunGeneral_2("<DeductUs35AC>", "</DeductUs35AC>", False)
        Call edfunGeneral_2("<AnyOthAmtAllDeduct>", "</PLAftAdjDedBusOthThanSpec>", False)
        Call edfunGeneral_2("<DeemedProfitBusUs>", "</DeemedProfitBusUs>", False)
        Call edfunGeneral_1("</ProfitLossBfrDeductUs10s>")
        Call edfunGeneral_2("<DeductionUs10s>", "</DeductionUs10s>", False)
        Call edfunGeneral_2("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>", False)
        Call edfunGeneral_2("<ChrgblIncUndrRule7>", "</BalIncDeemedFrmAgri>", False)
        Call edfunGeneral_1("</BusinessIncOthThanSpec>")
        Call edfunGeneral_2("<SpecBusinessInc>", "</SpecBusinessInc>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' edfunGeneral_New1 is added only from 2012, and the business-loss block from
            ' FillBusLoss_2014 only from 2014. Both come before the business schedule is closed.
            Call edfunGeneral_New1()
        End If
        Call edfunGeneral_1("</IncChrgUnHdProftGain>")
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Call FillBusLoss_2014()
        End If
        Call edfunGeneral_1("</CorpScheduleBP>")

        Call edfunGeneral_2("<ScheduleDPM >", "</ScheduleDPM>", False)
        Call edfunGeneral_2("<ScheduleDOA >", "</ScheduleDOA>", False)

        Call edfunGeneral_1("<ScheduleDEP >")
        Call edfunGeneral_1("<SummaryFromDeprSch>")
        Call edfunGeneral_2("<PlantMachinerySummary>", "</PlantMachinerySummary>", False)
        Call edfunGeneral_2("<BuildingSummary>", "</BuildingSummary>", False)
        Call edfunGeneral_2("<FurnitureSummary>", "</TotalDepreciation>", False)

        Call edfunGeneral_1("</SummaryFromDeprSch>")

        Call edfunGeneral_1("</ScheduleDEP>")
        Call edfunGeneral_2("<ScheduleDCG >", "</ScheduleDCG>", False)
        Call edfunGeneral_2("<ScheduleESR >", "</ScheduleESR>", False)

        ''''Change on 02022010
        Call CapGain_2019()
        ' The other-sources schedule mixes ranges with single closing tags. OTH_OTH runs after
        ' AnyOtherIncome, and OTH_NewLast runs after IncChargeableFrmOthSrc.
        Call edfunGeneral_1("<ScheduleOS >")
        Call edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</AnyOtherIncome>", False)
        Call OTH_OTH()
        Call edfunGeneral_2("<IncChargeableSpecialRates>", "</PassThrIncOSChrgblSplRate>", False)
        Call edfunGeneral_2("<Deductions>", "</Deductions>", False)
        Call edfunGeneral_1("</AmtNotDeductibleUs58>")
        Call edfunGeneral_1("</ProfitChargTaxUs59>")
        Call edfunGeneral_1("</BalanceNoRaceHorse>")
        Call edfunGeneral_1("</IncOthThanOwnRaceHorse>")
        Call edfunGeneral_1("<TotOthSrcNoRaceHorse>")
        Call edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
        Call edfunGeneral_1("<IncChargeableFrmOthSrc>")
        Call OTH_NewLast()
        Call edfunGeneral_1("</ScheduleOS>")
        Call edfunGeneral_2("<ScheduleCYLA >", "</ScheduleCYLA>", False)
        Call edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            Call edfunGeneral_CFL("<ScheduleCFL >", "</ScheduleCFL>", False)
        Else
            Call ScheduleCFL_Details_2020(ds)
        End If

        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' Schedule UD, from 2014, is written as a range up to CurAllowBalCFNY, then the
            ' repeating ScheduleUD list, then the totals up to TotalBalCFNY.
            Call edfunGeneral_2("<ITRScheduleUD >", "</CurAllowBalCFNY>", False)
            Call edfunGeneral_2_SI("<ScheduleUD>", "</ScheduleUD>", False)
            Call edfunGeneral_2("<TotBFUDepritAmt>", "</TotalBalCFNY>", False)
            Call edfunGeneral_1("</ITRScheduleUD>")
        End If

        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            Call ICDS()
        End If

        ' Totals fig_1 over every 10A row of this client. Val(value & "") turns a Null field into
        ' 0; for example rows of 100, Null and 250 give 350.
        Dim Sec101Tot As Double = 0
        rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' order by grp", con, 3, 3)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF = False
                Sec101Tot = Sec101Tot + (Val(rs.Fields("fig_1").Value & ""))
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        ' A zero total leaves Schedule 10A out altogether, even when rows exist whose figures
        ' cancel out.
        If Not Val(Sec101Tot) = 0 Then
            Call edfunGeneral_WL("    <Schedule10A >")

            ' Each zone is fetched with its own query whose grp text must equal the stored group
            ' text exactly. The overall total written at the end is Sec101Tot, not a sum of the
            ' five parts.
            TCS_Sch = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Software Technology Park' order by grp"
            Call edfunGeneral_10GEN2("10A", TCS_Sch, "<DeductSTP>", "</DeductSTP>") 'slno 611

            TCS_Sch = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units in Electronic Hadrware Technology Park' order by grp"
            Call edfunGeneral_10GEN2("10A", TCS_Sch, "<DeductEHTP>", "</DeductEHTP>")

            TCS_Sch = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Free Trade Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", TCS_Sch, "<DeductFTZ>", "</DeductFTZ>")

            TCS_Sch = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Export Processing Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", TCS_Sch, "<DeductEPZ>", "</DeductEPZ>")

            TCS_Sch = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Special Economic Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", TCS_Sch, "<DeductSEZ>", "</DeductSEZ>")

            Call edfunGeneral_WL("          <TotalDedUs10A>" & Val(Sec101Tot) & "</TotalDedUs10A>")
            Call edfunGeneral_WL("    </Schedule10A>")
        End If


        ' Schedule 10AA is queried for every year, while Schedules 10B and 10BA exist only before
        ' 2013.
        TCS_Sch = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10AA' and grp='Units located in Special Economic Zone' order by grp"
        Call edfunGeneral_10GEN("10AA", TCS_Sch, "<Schedule10AA >", "<DeductSEZ>", "</DeductSEZ>", "</Schedule10AA>") 'Newly added
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            TCS_Sch = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10B' and grp = 'Units located in 100  Export Oriented Units' order by grp"
            Call edfunGeneral_10GEN("10B", TCS_Sch, "<Schedule10B >", "<DeductEOU>", "</DeductEOU>", "</Schedule10B>")

            TCS_Sch = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10BA' and grp='Exports of handmade wooden articles' order by grp"
            Call edfunGeneral_10GEN("10AB", TCS_Sch, "<Schedule10BA >", "<DeductHandWoodArt>", "</DeductHandWoodArt>", "</Schedule10BA>") 'slno 614
        End If
        Call edfunGeneral_1("<Schedule80G")
        ' The four 80G donation categories are written in this fixed order, followed by the four
        ' totals and then the closing tag.
        Call edfunGeneral_80_2019("<Don100Percent>", "</Don100Percent>")
        Call edfunGeneral_80_2019("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
        Call edfunGeneral_80_2019("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
        Call edfunGeneral_80_2019("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")

        Call edfunGeneral_1("<TotalDonationsUs80GCash>")
        Call edfunGeneral_1("<TotalDonationsUs80GOtherMode>")
        Call edfunGeneral_1("<TotalDonationsUs80G>")
        Call edfunGeneral_1("<TotalEligibleDonationsUs80G>")
        Call edfunGeneral_1("</Schedule80G>")

        ' Before 2014 the three 80-I schedules are plain ranges, and the last one stops at
        ' DeductInUttaranchal. From 2014 they come from the _2014 routines. Both paths then share
        ' the DeductInNorthEast range and the closing tags.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call edfunGeneral_2("<Schedule80_IA >", "</Schedule80_IA>", False)
            Call edfunGeneral_2("<Schedule80_IB >", "</Schedule80_IB>", False)
            Call edfunGeneral_2("<Schedule80_IC >", "</DeductInUttaranchal>", False)
        Else
            Call Schedule80IA_2014()
            Call Schedule80IB_2014()
            Call Schedule80IC_2014()
        End If

        Call edfunGeneral_2("<DeductInNorthEast>", "</DeductInNorthEast>", False)

        Call edfunGeneral_1("</TotSchedule80_IC>")
        Call edfunGeneral_1("</Schedule80_IC>")

        Call edfunGeneral_2("<ScheduleVIA >", "</ScheduleVIA>", False)

        Call edfunGeneral_1("<ScheduleSI >")
        Call edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>", False)

        ' The TotSplRateInc closing tag is added to Schedule SI only from 2020.
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            Call edfunGeneral_1("</TotSplRateInc>")
        End If

        Call edfunGeneral_1("</TotSplRateIncTax>")
        Call edfunGeneral_1("</ScheduleSI>")
        ' Only 2013 to 2015 split Schedule EI to insert the ShareOfProfitFirmAOPDtls list; other
        ' years write it as one range.
        If Val(Mid(GlYear, 1, 4)) >= 2013 And Val(Mid(GlYear, 1, 4)) < 2016 Then
            Call edfunGeneral_2("<ScheduleEI >", "</NetAgriIncOrOthrIncRule7>", False)
            'extra tag added on 17022018
            Call edfunGeneral_2("<ShareOfProfitFirmAOPDtls>", "</ShareOfProfitFirmAOPDtls>", False)
            Call edfunGeneral_2("<TotalShareIncAOP>", "</TotalExemptInc>", False)
            Call edfunGeneral_1("</ScheduleEI>")
        Else
            Call edfunGeneral_2("<ScheduleEI >", "</ScheduleEI>", False)
        End If


        Call edfunGeneral_1("<ScheduleMAT >")
        ' The first MAT range ends at ProfBeforeTaxPLAcnt before 2012 and at ProfAfterTaxPLAcnt
        ' from 2012.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            Call edfunGeneral_2("<PLAcntPrepSchedVICompAct>", "</ProfBeforeTaxPLAcnt>", False)
        Else
            Call edfunGeneral_2("<PLAcntPrepSchedVICompAct>", "</ProfAfterTaxPLAcnt>", False)
        End If
        Call edfunGeneral_2("<Additions>", "</Additions>", False)
        Call edfunGeneral_2("<Deducts>", "</Deducts>", False)
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            Call edfunGeneral_2("<BookProfUs115JB>", "</TaxPayableUs115JB>", False)
        Else
            ' From 2020 the book-profit range stops at FinancialStamentFlag so that ADDMAT2020 can
            ' insert its part, and then continues from DeemedTotalIncUs115JB.
            Call edfunGeneral_2("<BookProfUs115JB>", "</FinancialStamentFlag>", False)
            Call ADDMAT2020()
            Call edfunGeneral_2("<DeemedTotalIncUs115JB>", "</TaxPayableUs115JB>", False)
        End If

        Call edfunGeneral_1("</ScheduleMAT>")
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            Call edfunGeneral_2("<ScheduleMATC >", "</ScheduleMATC>", False)
        Else
            ' From 2013 Schedule MATC is built in parts around the repeating UtilMATCredAvl list.
            ' The current-year range is added from 2018.
            Call edfunGeneral_2("<ScheduleMATC >", "</AmtOfTaxWithCred>", False)
            Call edfunGeneral_2_SI("<UtilMATCredAvl>", "</UtilMATCredAvl>", False)
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                Call edfunGeneral_2("<CurAssYr>", "</BalMATCredCFCurAY>", False)
 
            End If
            Call edfunGeneral_2("<TotMatCredGross>", "</TotMatCredSetOff>", False)
            Call edfunGeneral_2("<TotMatCredBF>", "</AmtMATLiabAllAssYrAvailSubseqYr>", False)
            Call edfunGeneral_1("</ScheduleMATC>")
        End If

        Call edfunGeneral_1("<ScheduleDDT >")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            ' The DDT entries use the 2014 routine before 2020 and the 2020 routine after.
            Call edfunGeneral_DDT_2014("<DDT>", "</DDT>")
        Else
            Call edfunGeneral_DDT_2020("<DDT>", "</DDT>")
        End If
        Call edfunGeneral_1("</ScheduleDDT>")
        ' Although named like the DataSet fills above, this runs with ds after the file was
        ' written, between the DDT and TR1 schedules.
        Call ScheduleFSI_2014_Details(ds)
        Call edfunGeneral_1("<ScheduleTR1 >")
        Call edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>", False)
        Call edfunGeneral_1("<TotalTaxOutsideIndia>")
        Call edfunGeneral_1("<TotalTaxReliefOutsideIndia>")
        Call edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>")
        Call edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>")
        Call edfunGeneral_1("<TaxPaidOutsideIndFlg>")
        Call edfunGeneral_1("</ScheduleTR1>")


        Call edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>", False)

        Call Fill_SCH("SCH_SH1_2")
        Call Fill_SCH("SCH_SHAL1")

        If Val(Mid(GlYear, 1, 4)) = 2020 Then
            ' GenSchDI runs only when the year is exactly 2020.
            Call GenSchDI()
        End If

        'GST
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' The two GST blocks are added only from 2018, before Part B-TI.
            Call edfunGeneral_EXPGST()
            Call edfunGeneral_PRGST()

        End If

        Call edfunGeneral_2("<PartB-TI >", "</IncomeFromHP>", False)
        Call edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>", False)

        ''Capit Gain 2020
        Call edfunGeneral_1("<CapGain>")
        Call edfunGeneral_2("<ShortTerm>", "</ShortTerm>", False)
        Call edfunGeneral_2("<LongTerm>", "</LongTerm>", False)
        Call edfunGeneral_2("<TotalCapGains>", "</TotalCapGains>", False)

        ' This range starts at the CapGain closing tag and runs through IncFromOS.
        Call edfunGeneral_2("</CapGain>", "</IncFromOS>", False)

        Call edfunGeneral_2("<TotalTI>", "</IncChargeTaxSplRate111A112>", False)
        Call edfunGeneral_2("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>", False)
        Call edfunGeneral_1("<DeductionsUnder10Aor10AA>")
        Call edfunGeneral_2("<TotalIncome>", "</DeemedTotIncSec115JB>", False)

        Call edfunGeneral_1("</PartB-TI>")
        Call edfunGeneral_1("<PartB_TTI >")

        ' Before 2012 tax computation is a range that stops at TaxOnDeemedTotIncSec115JB. From
        ' 2012 it is assembled from smaller ranges whose end tags differ for 2012, 2013 and 2014
        ' on.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            Call edfunGeneral_2("<ComputationOfTaxLiability>", "<TaxOnDeemedTotIncSec115JB>", False)
            Call edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
            Call edfunGeneral_2("<GrossTaxPayable>", "</GrossTaxLiability>", False)
        Else
            Call edfunGeneral_1("<ComputationOfTaxLiability>")
            Call edfunGeneral_2("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>", False)
            Call edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
            If Val(Mid(GlYear, 1, 4)) = 2013 Then
                Call edfunGeneral_2("<SurchargeOnTaxPayable>", "</TaxPaidUnderCredit>", False)
            ElseIf Val(Mid(GlYear, 1, 4)) < 2013 Then
                Call edfunGeneral_2("<SurchargeOnTaxPayable>", "</TaxPayableAfterCredUs115JAA>", False)
            Else

                Call edfunGeneral_2("<GrossTaxPayable>", "</CredUs115JAATaxPaid>", False)
                Call edfunGeneral_1("<TaxPayableAfterCredUs115JAA>")
            End If
        End If

        Call edfunGeneral_2("<TaxRelief>", "</TaxRelief>", False)
        Call edfunGeneral_1("<NetTaxLiability>")
        Call edfunGeneral_2("<IntrstPay>", "</IntrstPay>", False)
        Call edfunGeneral_1("<AggregateTaxInterestLiability>")
        Call edfunGeneral_1("</ComputationOfTaxLiability>")

        Call edfunGeneral_1("<TaxPaid>")

        Call edfunGeneral_2("<TaxesPaid>", "</TaxesPaid>", False)
        Call edfunGeneral_BAL("</BalTaxPayable>")

        Call edfunGeneral_1("</TaxPaid>")
        ''''2015-2016-START
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call edfunGeneral_1("</RefundsDue>")
        Else
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                Call edfunGeneral_1("<Refund>")
                Call edfunGeneral_1("<RefundDue>")
                Call GenBank_2015()
                Call edfunGeneral_1("</Refund>")
            Else
                Call edfunGeneral_2("<Refund>", "</Refund>", False)
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Call edfunGeneral_1("<AssetOutsideIndiaFlg>")
            End If
        End If
        '''2015-2016-END

        Call edfunGeneral_1("</PartB_TTI>")


        ' The fringe-benefit-tax part is written only for years up to 2009.
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            Call edfunGeneral_1("<PartCAnd8B >")

            Call edfunGeneral_2("<ValueOfFBT>", "</ValueOfFBT>", False)
            Call edfunGeneral_2("<FBTPayable>", "</TotFBTLiability>", False)
            Call edfunGeneral_2("<FBTInterestPayable>", "</FBTInterestPayable>", False)
            Call edfunGeneral_1("<AggreFBTLiability>")
            Call edfunGeneral_2("<FBTTaxesPaid>", "</FBTTaxesPaid>", False)
            Call edfunGeneral_2("<BalFBTLiability>", "</RefundFBT>", False)
            Call edfunGeneral_1("</PartCAnd8B>")
        End If


        Call edfunGeneral_2("<ScheduleBA >", "</ScheduleBA>", False)
        Call edfunGeneral_IT("<ScheduleIT >", "</ScheduleIT>")

        ' The two TDS routines run between Schedule IT and Schedule TCS.
        Call FillTDS2019()

        Call FillTDS_3_2019()

        Call edfunGeneral_1("<ScheduleTCS >")
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call edfunGeneral_TDS2("<TCSDetails>", "</TCSDetails>", 2)
        Else
            Call edfunGeneral_TCS2014("<TCSDetails>", "</TCSDetails>")
        End If
        'Added 20150424
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
            Call ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        End If
        Call edfunGeneral_1("</ScheduleTCS>")

        If TempRetFileSec = "21" Then
            Call FillUp_Ret2()
        End If
        Call edfunGeneral_1("<Verification >")
        Call edfunGeneral_2("<Declaration>", "</Declaration>", False)

        Call edfunGeneral_2("<Place>", "</Date>", False)
        Call edfunGeneral_1("</Verification>")

        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Before 2014 both closing elements are handled by one range call with True. From 2014
            ' ITR6 is closed on its own before the ITR range call.
            Call edfunGeneral_2("</ITR6>", "</ITR>", True)
        Else
            Call edfunGeneral_1("</ITR6>")
            Call edfunGeneral_2("</ITR>", "</ITR>", True)
        End If
        Call CorrTrading()
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            Call Correction2020()
        End If
        ' The year routine is chosen by the exact GlYear text for 2007-08 through 2013-14. Any
        ' other year uses a 2014 routine: the _Update one when the section is "21", the plain one
        ' otherwise. For example "2016-17" with section "21" calls edfunGeneral_ITR_2014_Update.
        If GlYear = "2007-08" Then
            Call edfunGeneral_ITR()
        ElseIf GlYear = "2008-09" Then
            Call edfunGeneral_ITR_2008()
        ElseIf GlYear = "2009-10" Then
            Call edfunGeneral_ITR_2009()
        ElseIf GlYear = "2010-11" Then
            Call edfunGeneral_ITR_2010()
        ElseIf GlYear = "2011-12" Then
            Call edfunGeneral_ITR_2011()
        ElseIf GlYear = "2012-13" Then
            Call edfunGeneral_ITR_2012()
        ElseIf GlYear = "2013-14" Then
            Call edfunGeneral_ITR_2013()
        ElseIf TempRetFileSec = "21" Then
            Call edfunGeneral_ITR_2014_Update()
        Else
            Call edfunGeneral_ITR_2014()
        End If

        Call edfunGeneral_ITR1()
        Call edfunGeneral_PIN()
        Call Remarks()


        ' Years before 2015, and a missing iTAX_ITR.exe, both leave the placeholder digest "-" in
        ' the file.
        Digesdt = "-"
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            fi4 = New FileInfo(Application.StartupPath & "\iTAX_ITR.exe")
            If fi4.Exists Then
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    ' The argument is three parts joined by "^": a number that differs per year,
                    ' the path of the XML file, and a year-specific label. Each year from 2015 on
                    ' matches exactly one branch, so iTaxProcess is always set before the loop.
                    iTaxProcess = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "1526" & "^" & ClientPath & "^VERIFICATION_CODE_2015")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    iTaxProcess = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "1961" & "^" & ClientPath & "^VERIFICATION_CODE_2016")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    iTaxProcess = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "1624" & "^" & ClientPath & "^VERIFICATION_CODE_2017")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                    iTaxProcess = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "1405" & "^" & ClientPath & "^VERIFICATION_CODE_2018")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then
                    iTaxProcess = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "1248" & "^" & ClientPath & "^VERIFICATION_CODE_2019")
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    iTaxProcess = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "1645" & "^" & ClientPath & "^VERIFICATION_CODE_2020")
                End If

                ' Polls HasExited in a loop with no pause until the program ends, and only then
                ' reads the INI file that program leaves behind.
                Do
                    If iTaxProcess.HasExited = True Then
                        MyIni = New clsIniFile
                        MyIni.INIFileName = Application.StartupPath & "\TempITR.ini"
                        ' The digest is read from section "ITR" of TempITR.ini, keyed by
                        ' ClientPath with all spaces removed. It is stored with "###1234###" in
                        ' place of each "=", and that marker is turned back into "=" here.
                        Digesdt = Replace(MyIni.GetValue("ITR", Replace(ClientPath, " ", "")), "###1234###", "=")
                        MyIni = Nothing
                        Exit Do
                    End If
                Loop

                ' For an Ind AS return the digest is cleared, so the placeholder is replaced by an
                ' empty Digest element.
                If INDAS Then
                    Digesdt = ""
                End If

                ' The file cannot be rewritten while it is being read, so each line is copied to
                ' ClientPath & "_Dup" with the substitution applied. The copy is then put back
                ' over ClientPath and deleted.
                fs = New FileStream(ClientPath, FileMode.Open)
                iTaxFileStream = New FileStream(ClientPath & "_Dup", FileMode.Create)
                swrite = New StreamWriter(iTaxFileStream)
                iTaxSReader = New StreamReader(fs)

                While iTaxSReader.Peek() > -1
                    iTaxContents = iTaxSReader.ReadLine()
                    ' Only a line holding the exact placeholder element is changed; every other
                    ' line is copied as it is.
                    iTaxContents = Replace(iTaxContents, "<ITRForm:Digest>-</ITRForm:Digest>", "<ITRForm:Digest>" & Digesdt & "</ITRForm:Digest>")
                    swrite.WriteLine(iTaxContents)
                End While
                ' Closing the reader also closes fs, and closing the writer closes iTaxFileStream.
                ' Both must happen before the copy overwrites ClientPath.
                iTaxSReader.Close()
                swrite.Close()
                fi5 = New FileInfo(ClientPath & "_Dup")
                fi3 = fi5.CopyTo(ClientPath, True)
                fi5.Delete()

            Else
                ' Without iTAX_ITR.exe the return keeps the "-" digest, and the user is told to
                ' update.
                MsgBox("Please update the software to generate the return")
            End If
        End If

    End Sub
End Class

' Builds the ITR-6 return XML for the year in GlYear. First, clsMain loads each part of the return
' into the shared dataset ds, with year-specific variants picked by comparing the first four
' characters of GlYear. The dataset is then written to ClientPath, and a long run of
' edfunGeneral_* and schedule helpers works over that file, each given tag text, in the order the
' return's elements appear. Balance sheet, profit and loss, and section 10A deduction parts are
' driven by direct queries and updates on con. For 2015 and later, an external program in the
' application folder is run on the finished file. The digest it stores in an INI file replaces the
' placeholder Digest element, by rewriting the file through a temporary copy.
Imports System.IO

Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Called with no arguments. It reads and changes form-level state: ds, GlYear, Glcode, con,
    ''' ClientPath, fs and the total and flag fields used near the end.
    ''' </summary>
    Private Sub FillMainForm()

        Dim objmain As New clsMain
        ' Rs is reused for the Ind AS and 10A queries below, so each Open must be matched by a
        ' Close before the next Open.
        Dim Rs As New ADODB.Recordset

        ' A client-side cursor with a static cursor type makes RecordCount return the real row
        ' count, which the If tests below rely on.
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' All loaders fill the same dataset, which is serialised once at the WriteXml call, so any
        ' new section must be loaded above that point.
        objmain.CreationInfo_Details(ds)
        objmain.Form_ITR6_Details(ds)
        objmain.PartA_GEN1_Details(ds)
        objmain.PartA_GEN2_Details(ds)
        objmain.PartB_QD_Details(ds)
        objmain.ScheduleVIA_Details(ds)

        objmain.PartB_TI_Details(ds)


        ' The year is the number in the first four characters of GlYear, so "2013-14" gives 2013.
        ' A value whose start is not numeric gives 0 and falls into every "less than" branch.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            objmain.PartB_TTI_Details_2012(ds)
        Else
            objmain.PartB_TTI_Details(ds)
        End If
        objmain.Verification_Details(ds)
        objmain.ScheduleBA_Details(ds)
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            objmain.ScheduleHP_Details(ds)
        Else
            objmain.ScheduleHP_Details_2017(ds)
        End If

        objmain.CorpScheduleBP_Details(ds)
        objmain.ScheduleDPM_Details(ds)
        objmain.ScheduleDOA_Details(ds)
        objmain.ScheduleDEP_Details(ds)
        objmain.ScheduleDCG_Details(ds)
        objmain.ScheduleESR_Details(ds)
        ' From 2014 no capital gains loader runs here; that part of the return comes from
        ' CapGain_2014 in the editing phase.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            objmain.ScheduleCG_Details(ds)
        ElseIf Val(Mid(GlYear, 1, 4)) = 2013 Then
            objmain.ScheduleCGDetails_2013(ds)
        End If
        objmain.ScheduleOS_Details(ds)
        objmain.ScheduleCYLA_Details(ds)
        objmain.ScheduleBFLA_Details(ds)
        ' An exact string match: only "2007-08" uses the older CFL loader, and every other year
        ' string, including malformed ones, takes the 2008 variant.
        If GlYear = "2007-08" Then
            objmain.ScheduleCFL_Details(ds)
        Else
            objmain.ScheduleCFL_Details_2008(ds)
        End If

        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            objmain.Schedule80G_Details(ds)
        Else
            objmain.Schedule80G_Details_2012(ds)
        End If
        objmain.Schedule80_IA_Details(ds)
        ' Schedule 80-IB data is loaded only before 2014. Later years get 80-IA, IB and IC from
        ' the dedicated routines called in the 80-I section below.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            objmain.Schedule80_IB_Details(ds)
        End If
        objmain.Schedule80_IC_Details(ds)
        objmain.ScheduleSTTC_Details(ds)
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            objmain.ScheduleSI_Details_2015(ds)
        Else
            objmain.ScheduleSI_Details(ds)
        End If
        objmain.ScheduleEI_Details(ds)
        objmain.ScheduleMAT_Details(ds)
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            objmain.ScheduleMATC_Details(ds)
        Else
            objmain.ScheduleMATC_Details_2012(ds)
        End If
        objmain.ScheduleDDT_Details(ds)
        objmain.ScheduleFBI_Details(ds)
        objmain.ScheduleFB_Details(ds)
        objmain.ScheduleIT_Details(ds)
        objmain.ScheduleTDS2_Details(ds)
        ' These two loaders run only from 2014, matching the ScheduleTDS3 and ScheduleTR1 elements
        ' that are written only for those years.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            objmain.ScheduleTDS3_Details(ds)
            objmain.ScheduleTR1_Details_2014(ds)
        End If
        objmain.ScheduleTCS_Details(ds)
        objmain.ScheduleFBT_Details(ds)
        objmain.ScheduleDDTP_Details(ds)
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            objmain.ScheduleUD(ds)
            objmain.ScheduleFA_Details(ds)
        End If

        ' Everything after this point edits the file on disk rather than ds.
        ds.WriteXml(ClientPath)

        ' These two passes run on the raw serialised file before any tag-level edits.
        RemoveRows_Xml()
        EditXmlFile()

        ' From here each call names either one tag or a pair of tags bounding a run of elements.
        ' The calls follow the order the elements appear in the return, for example PartA_GEN1
        ' closes before PartA_GEN2For6 opens.
        edfunGeneral_2("<AssesseeName>", "</AssesseeName>")
        edfunGeneral_1("<PAN")
        edfunGeneral_1("<CINissuedByMCA")

        ' The contact fields are handled between the PinCode range and the closing Address tag, so
        ' Phone, mobile and email stay inside Address.
        edfunGeneral_2("<Address>", "</PinCode>")

        edfunGeneral_2("<Phone>", "</Phone>")
        ' CountryCodeMobile is added from 2018 and MobileNo from 2011. For 2012, for example,
        ' MobileNo is handled but CountryCodeMobile is not.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            edfunGeneral_1("<CountryCodeMobile>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2011 Then edfunGeneral_1("<MobileNo>")
        edfunGeneral_1("<EmailAddress>")

        edfunGeneral_1("</Address>")

        edfunGeneral_2("<DateOFFormOrIncorp>", "</StatusOrCompanyType>")
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then edfunGeneral_2("<DomesticCompFlg>", "</DomesticCompFlg>")
        edfunGeneral_1("</OrgFirmInfo>")
        edfunGeneral_1("<FilingStatus>")
        edfunGeneral_2("<ReturnFileSec>", "</ReturnFileSec>")

        edfunGeneral_2("<DesigTaxOfficeInfo>", "</DesigTaxOfficeInfo>")
        edfunGeneral_2("<ReturnType>", "</AsseseeRepFlg>")
        edfunGeneral_2("<AssesseeRep>", "</AssesseeRep>")
        edfunGeneral_1("</FilingStatus>")

        edfunGeneral_1("</PartA_GEN1>")

        ' From 2013 the section 92E reporting and audit detail elements sit between
        ' AuditedByAccountantFlg and HoldingStatus; earlier years go straight from AuditInfo to
        ' HoldingStatus.
        edfunGeneral_2("<PartA_GEN2For6 >", "</LiableSec44ABflg>")
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then edfunGeneral_2("<AuditedByAccountantFlg>", "</AuditedByAccountantFlg>")
        edfunGeneral_2("<AuditInfo>", "</AuditInfo>")
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            edfunGeneral_2("<RepSec92EFlag>", "</RepSec92EFlag>")
            edfunGeneral_2("<LiableSec92Eflg>", "</LiableSec92Eflg>")
            edfunGeneral_2("<AuditDetails92E>", "</AuditDetails92E>")
            edfunGeneral_2_SI("<AuditDetails>", "</AuditDetails>")
        End If
        edfunGeneral_2("<HoldingStatus>", "</HoldingStatus>")
        edfunGeneral_2("<BusOrganisation>", "</BusOrganisation>")
        edfunGeneral_Key("<KeyPersons>", "</KeyPersons>")
        edfunGeneral_Share("<ShareHolderInfo>", "</ShareHolderInfo>")
        edfunGeneral_2("<NatureOfComp>", "</NatureOfComp>")
        edfunGeneral_2("<NatOfBus>", "</NatOfBus>")
        edfunGeneral_1("</PartA_GEN2For6>")

        ' The balance sheet is written line by line. The wrapper tags come from edfunGeneral_WL
        ' and the body from F_BSXML or F_BSXML_13 with "BAL". Before 2013 the body runs from the
        ' FundSrc opening to the FundApply closing; from 2013 it starts at EquityAndLiablities.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            edfunGeneral_WL("   <PARTA_BSFor6 >")
            edfunGeneral_WL("       <FundSrc>")
            F_BSXML("BAL")
            edfunGeneral_WL("       </FundApply>")
            edfunGeneral_WL("   </PARTA_BSFor6>")
        Else
            edfunGeneral_WL("   <PARTA_BSFor6FrmAY13 >")
            edfunGeneral_WL("       <EquityAndLiablities>")
            F_BSXML_13("BAL")
            edfunGeneral_WL("   </PARTA_BSFor6FrmAY13 >")
        End If

        ' From 2018 the Ind AS balance sheet is built from INDBS rows for this code when any
        ' exist. Otherwise edfunGeneral_BSInsAS produces that part.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' Single quotes in Glcode are doubled so the code stays inside the SQL string literal;
            ' a code of A'B is sent as A''B.
            Rs.Open("select * from ret_taxauditnew where ((d_type = 'INDBS') and code = '" & Replace(Trim(Glcode), "'", "''") & "')", con, ADODB.CursorTypeEnum.adOpenStatic, 3)
            If Rs.RecordCount > 0 Then
                edfunGeneral_WL("   <PARTA_BSIndAS>")
                edfunGeneral_WL("   <EquityAndLiablities>")
                F_INDBSXML("BAL")
                edfunGeneral_WL("   </PARTA_BSIndAS>")
            Else
                edfunGeneral_BSInsAS()
            End If
            Rs.Close()
        End If


        ' From 2014 the stored PL_6 and OI_6 rows are changed before the P&L is written. Rows 449
        ' and 520 are deleted for this code, and OI_6 rows 201 to 204 become 34.1 to 34.4.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            con.Execute("delete * from ret_taxauditnew " & _
                                  "where d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (slno = 449 or slno=520)")
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                ' Puts the rows at 274 before those at 273 for this code: they end at 273.5 and
                ' 274.5. Each call changes the stored data itself, not only the return being
                ' written. Once moved, the rows no longer match 273 or 274, so a later run leaves
                ' them alone.
                con.Execute("update ret_taxauditnew " & _
                        "set pslno=273.5 " & _
                        "where pslno = 274 and d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
                con.Execute("update ret_taxauditnew " & _
                        "set pslno=274.5 " & _
                        "where pslno = 273 and d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            End If
            ' The values 34.1 to 34.4 fall between 34 and 35, so in pslno order these four rows
            ' follow row 34. They keep their relative order: 201 goes first and 204 last.
            con.Execute("update ret_taxauditnew " & _
                "set pslno=34.1 " & _
                "where pslno = 201 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew " & _
               "set pslno=34.2 " & _
               "where pslno = 202 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew " & _
               "set pslno=34.3 " & _
               "where pslno = 203 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew " & _
               "set pslno=34.4 " & _
               "where pslno = 204 and d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
        End If

        ' From 2013 the P&L and other-information parts come from F_PLXML_13 with "PL" and "OI".
        ' Earlier years reuse F_BSXML with the same keys inside the older wrapper tags.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            edfunGeneral_WL("   <PARTA_PL >")
            F_PLXML_13("PL")
            edfunGeneral_WL("   </PARTA_PL>")
            ' As with the balance sheet, INDPL rows for this code decide between writing
            ' PARTA_PLIndAS through F_INDBSXML("PL") and calling edfunGeneral_PLIndAS.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                Rs.Open("select * from ret_taxauditnew where (( d_type = 'INDPL') and code = '" & Replace(Trim(Glcode), "'", "''") & "')", con, ADODB.CursorTypeEnum.adOpenStatic, 3)
                If Rs.RecordCount > 0 Then
                    edfunGeneral_WL("<PARTA_PLIndAS>")
                    edfunGeneral_WL("<CreditsToPL>")
                    F_INDBSXML("PL")
                    edfunGeneral_WL("</NoBooksOfAccPL>")
                    edfunGeneral_WL("</PARTA_PLIndAS>")
                Else
                    edfunGeneral_PLIndAS()
                End If
                Rs.Close()
            End If
            edfunGeneral_WL("   <PARTA_OI >")
            F_PLXML_13("OI")
            edfunGeneral_WL("   </PARTA_OI>")
        Else
            edfunGeneral_WL("   <PARTA_PLFor6 >")
            edfunGeneral_WL("       <CreditsToPL>")
            F_BSXML("PL")
            edfunGeneral_WL("   </PARTA_PLFor6>")
            edfunGeneral_WL("   <PARTA_OI >")
            F_BSXML("OI")
            edfunGeneral_WL("   </PARTA_OI>")
        End If
        ' When both conditions hold, the QD range is split at ManfactrConcern so that ADDManu's
        ' output sits between it and FinishrByProd. In every other case QD is handled as one
        ' range.
        If Val(Mid(GlYear, 1, 4)) >= 2018 And GLManu = True Then
            edfunGeneral_2("<PARTA_QD >", "<ManfactrConcern>")
            ADDManu()
            edfunGeneral_2("<FinishrByProd>", "</PARTA_QD>")
        Else
            edfunGeneral_2("<PARTA_QD >", "</PARTA_QD>")
        End If

        edfunGeneral_2("<PartB-TI >", "</IncomeFromHP>")
        edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>")
        edfunGeneral_1("<CapGain>")
        edfunGeneral_2("<ShortTerm>", "</ShortTerm>")
        ' Before 2012 LongTerm through TotalCapGains is one range. From 2012 the two are separate
        ' ranges.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_2("<LongTerm>", "</TotalCapGains>")
        Else
            edfunGeneral_2("<LongTerm>", "</LongTerm>")
            edfunGeneral_2("<TotalCapGains>", "</TotalCapGains>")
        End If
        edfunGeneral_2("</CapGain>", "</IncFromOS>")
        ' From 2014 the range is broken around DeductionsUndSchVIADtl and TotalIncome. Before 2014
        ' TotalTI through DeemedTotIncSec115JB is handled in one call.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<TotalTI>", "</DeemedTotIncSec115JB>")
        Else
            edfunGeneral_2("<TotalTI>", "</DeductionsUnder10Aor10AA>")
            edfunGeneral_2("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>")
            edfunGeneral_2("<TotalIncome>", "</DeemedTotIncSec115JB>")
        End If
        edfunGeneral_1("</PartB-TI>")
        edfunGeneral_1("<PartB_TTI >")
        ' Four layouts are handled: before 2012, 2012, 2013, and 2014 onward. Inside the Else the
        ' year is at least 2012, so the "less than 2013" test there matches only 2012. For
        ' example, 2013 takes the first inner branch, 2012 the second, and 2015 the last.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_2("<ComputationOfTaxLiability>", "<TaxOnDeemedTotIncSec115JB>")
            edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>")
            edfunGeneral_2("<GrossTaxPayable>", "</GrossTaxLiability>")
        Else
            edfunGeneral_1("<ComputationOfTaxLiability>")
            edfunGeneral_2("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>")
            edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>")
            If Val(Mid(GlYear, 1, 4)) = 2013 Then
                edfunGeneral_2("<SurchargeOnTaxPayable>", "</TaxPaidUnderCredit>")
            ElseIf Val(Mid(GlYear, 1, 4)) < 2013 Then
                edfunGeneral_2("<SurchargeOnTaxPayable>", "</TaxPayableAfterCredUs115JAA>")
            Else
                edfunGeneral_2("<GrossTaxPayable>", "</CredUs115JAATaxPaid>")
                edfunGeneral_1("<TaxPayableAfterCredUs115JAA>")
            End If
        End If

        edfunGeneral_2("<TaxRelief>", "</TaxRelief>")
        edfunGeneral_1("<NetTaxLiability>")
        edfunGeneral_2("<IntrstPay>", "</IntrstPay>")
        edfunGeneral_1("<AggregateTaxInterestLiability>")
        edfunGeneral_1("</ComputationOfTaxLiability>")
        edfunGeneral_1("<TaxPaid>")
        edfunGeneral_2("<TaxesPaid>", "</TaxesPaid>")
        ' The balance payable closing tag goes through its own routine, edfunGeneral_BAL, not
        ' edfunGeneral_1.
        edfunGeneral_BAL("</BalTaxPayable>")
        edfunGeneral_1("</TaxPaid>")


        ' Refunds take three forms. Before 2014 only the RefundsDue closing tag is handled. In
        ' 2014 Refund is one range. From 2015 Refund and RefundDue wrap the bank details from
        ' GenBank_2015.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_1("</RefundsDue>")
        Else
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                edfunGeneral_1("<Refund>")
                edfunGeneral_1("<RefundDue>")
                GenBank_2015()
                edfunGeneral_1("</Refund>")
            Else
                edfunGeneral_2("<Refund>", "</Refund>")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                edfunGeneral_1("<AssetOutsideIndiaFlg>")
            End If
        End If
        edfunGeneral_1("</PartB_TTI>")
        ' The fringe benefit tax part is written only for 2009 and earlier.
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            edfunGeneral_1("<PartCAnd8B >")
            edfunGeneral_2("<ValueOfFBT>", "</ValueOfFBT>")
            edfunGeneral_2("<FBTPayable>", "</TotFBTLiability>")
            edfunGeneral_2("<FBTInterestPayable>", "</FBTInterestPayable>")
            edfunGeneral_1("<AggreFBTLiability>")
            edfunGeneral_2("<FBTTaxesPaid>", "</FBTTaxesPaid>")
            edfunGeneral_2("<BalFBTLiability>", "</RefundFBT>")
            edfunGeneral_1("</PartCAnd8B>")
        End If
        edfunGeneral_1("<Verification >")
        edfunGeneral_2("<Declaration>", "</Declaration>")
        edfunGeneral_2("<Place>", "</Date>")
        edfunGeneral_1("</Verification>")
        edfunGeneral_2("<ScheduleBA >", "</ScheduleBA>")
        ' The first three branches make the same calls, so every year before 2017 gets the same
        ' house property layout. Only 2017 and later switch to edfunGeneral_H_2017, which matches
        ' the ScheduleHP_Details_2017 loader chosen earlier.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H_2015("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>")
            edfunGeneral_1("</ScheduleHP>")
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2015 Then
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H_2015("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>")
            edfunGeneral_1("</ScheduleHP>")
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2015 And Val(Mid(GlYear, 1, 4)) < 2017 Then
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H_2015("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>")
            edfunGeneral_1("</ScheduleHP>")
        Else
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>")
            edfunGeneral_1("</ScheduleHP>")
        End If


        edfunGeneral_1("<CorpScheduleBP >")

        ' From 2014 business income is split more finely: other-head income and exempt income
        ' details sit inside IncCredPL, which is closed explicitly.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<BusinessIncOthThanSpec>", "</PLUs44sChapXIIG>")
            edfunGeneral_2("<IncCredPL>", "</IncCredPL>")
        Else
            edfunGeneral_2("<BusinessIncOthThanSpec>", "</NetProfLossSpecifiedBus>")
            edfunGeneral_2("<IncRecCredPLOthHeadDtls>", "</IncRecCredPLOthHeadDtls>")
            ' Before 2018 only the PLUs44sChapXIIG closing tag is handled. From 2018 that position
            ' holds the range from PLUs44sChapXIIGUs115B to PLUs44sChapXIIGOther.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                edfunGeneral_1("</PLUs44sChapXIIG>")
            Else
                edfunGeneral_2("<PLUs44sChapXIIGUs115B>", "</PLUs44sChapXIIGOther>")
            End If
            edfunGeneral_2("<IncCredPL>", "</AOPBOISharInc>")
            edfunGeneral_2_SI("<OtherExmptIncDtls>", "</OtherExmptIncDtls>")
            edfunGeneral_2("<OthExempInc>", "</TotExempInc>")
            edfunGeneral_1("</IncCredPL>")
        End If

        ' From 2014 BalancePLOthThanSpecBus is opened separately, so that the other-head and
        ' exempt-income expense details sit before the depreciation elements.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<BalancePLOthThanSpecBus>", "</DepreciationDebPLCosAct>")
        Else
            edfunGeneral_1("<BalancePLOthThanSpecBus>")
            edfunGeneral_2("<ExpDebToPLOthHeadDtls>", "</ExpDebToPLOthHeadDtls>")
            edfunGeneral_2("<ExpDebToPLExemptInc>", "</DepreciationDebPLCosAct>")
        End If

        edfunGeneral_2("<DepreciationAllowITAct32>", "</DepreciationAllowITAct32>")

        edfunGeneral_2("<AdjustPLAfterDeprOthSpecInc>", "</AmtDisallUs43BNowAllow>")
        edfunGeneral_2("<DeductUs35AC>", "</DeductUs35AC>")

        edfunGeneral_2("<AnyOthAmtAllDeduct>", "</PLAftAdjDedBusOthThanSpec>")
        edfunGeneral_2("<DeemedProfitBusUs>", "</DeemedProfitBusUs>")
        edfunGeneral_1("</ProfitLossBfrDeductUs10s>")
        edfunGeneral_2("<DeductionUs10s>", "</DeductionUs10s>")
        edfunGeneral_2("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>")
        edfunGeneral_1("</BusinessIncOthThanSpec>")
        edfunGeneral_2("<SpecBusinessInc>", "</SpecBusinessInc>")

        ' The extra business-income part from edfunGeneral_New1 is added from 2012, before
        ' IncChrgUnHdProftGain closes. Business loss details from FillBusLoss_2014 follow from
        ' 2014.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            edfunGeneral_New1()
        End If
        edfunGeneral_1("</IncChrgUnHdProftGain>")

        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            FillBusLoss_2014()
        End If
        edfunGeneral_1("</CorpScheduleBP>")

        edfunGeneral_2("<ScheduleDPM >", "</ScheduleDPM>")
        edfunGeneral_2("<ScheduleDOA >", "</ScheduleDOA>")
        ' The depreciation summary has its wrappers handled one tag at a time and its three
        ' summary groups as ranges. FurnitureSummary runs on to TotalDepreciation.
        edfunGeneral_1("<ScheduleDEP >")
        edfunGeneral_1("<SummaryFromDeprSch>")
        edfunGeneral_2("<PlantMachinerySummary>", "</PlantMachinerySummary>")
        edfunGeneral_2("<BuildingSummary>", "</BuildingSummary>")
        edfunGeneral_2("<FurnitureSummary>", "</TotalDepreciation>")
        edfunGeneral_1("</SummaryFromDeprSch>")
        edfunGeneral_1("</ScheduleDEP>")

        edfunGeneral_2("<ScheduleDCG >", "</ScheduleDCG>")

        edfunGeneral_2("<ScheduleESR >", "</ScheduleESR>")

        ' Capital gains follow the same year split as the loaders: the older short- and long-term
        ' routines before 2013, the _2013 routines for 2013, and CapGain_2014 from 2014.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then

            If Val(Mid(GlYear, 1, 4)) < 2013 Then
                edfunGeneral_1("<ScheduleCG >")
                edfunGeneral_ST("<ShortTermCapGain>", "</ShortTermCapGain>")
                edfunGeneral_LT("<LongTermCapGain>", "</LongTermCapGain>")
                edfunGeneral_2("<AccruOrRecOfCG>", "</ScheduleCG>")
            Else
                edfunGeneral_1("<ScheduleCG >")
                edfunGeneral_ST_2013("<ShortTermCapGain>", "</ShortTermCapGain>")
                edfunGeneral_LT_2013("<LongTermCapGain>", "</LongTermCapGain>")
                edfunGeneral_1("<IncChargeableHeadCapGain>")
                edfunGeneral_2("<AccruOrRecOfCG>", "</ScheduleCG>")
            End If
        Else
            CapGain_2014()
        End If


        edfunGeneral_1("<ScheduleOS >")
        ' From 2013 the other-sources income is split at RentFromMachPlantBldgs so that
        ' OthersGrossDtls goes through edfunGeneral_OTNew. From 2014 special-rate income and
        ' GrossAmtChargblNormalRate are added after TotalOSGross.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</TotalOSGross>")
        Else
            edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>")
            edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>")
            edfunGeneral_2("<OthersGross>", "</TotalOSGross>")
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                edfunGeneral_2("<IncChargblSplRateOS>", "</IncChargblSplRateOS>")
                edfunGeneral_1("<GrossAmtChargblNormalRate>")
            End If
        End If

        edfunGeneral_2("<Deductions>", "</Deductions>")
        edfunGeneral_1("<BalanceNoRaceHorse>")
        edfunGeneral_1("</IncOthThanOwnRaceHorse>")

        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<WinLottRacePuzz>", "</TotOthSrcNoRaceHorse>")
        Else
            edfunGeneral_1("<TotOthSrcNoRaceHorse>")
        End If

        edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>")
        edfunGeneral_1("<IncChargeableFrmOthSrc>")
        edfunGeneral_1("</ScheduleOS>")
        edfunGeneral_2("<ScheduleCYLA >", "</ScheduleCYLA>")
        edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")
        edfunGeneral_2("<ScheduleCFL >", "</ScheduleCFL>")

        ' From 2014 the unabsorbed depreciation schedule is placed here, after ScheduleCFL. For
        ' 2012 and 2013 it is handled as one range after ScheduleDDTP instead.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            edfunGeneral_2("<ITRScheduleUD >", "</CurAllowBalCFNY>")
            edfunGeneral_2_SI("<ScheduleUD>", "</ScheduleUD>")
            edfunGeneral_2("<TotBFUDepritAmt>", "</TotalBalCFNY>")
            edfunGeneral_1("</ITRScheduleUD>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            ICDS()
        End If
        Dim strsql As String
        ' dblSum totals fig_1 over every 10A row for this code, across all groups, and decides
        ' whether Schedule10A is written at all.
        Dim dblSum As Double = 0
        Rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' order by grp", con, ADODB.CursorTypeEnum.adOpenStatic, 3)
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()
            While Not Rs.EOF
                ' Appending "" turns a Null field into an empty string, which Val reads as 0. For
                ' example, rows holding 1500, Null and 250 give 1750.
                dblSum = dblSum + Val(Rs.Fields("fig_1").Value & "")
                Rs.MoveNext()
            End While
        End If
        Rs.Close()
        ' Schedule10A is skipped whenever the total is zero, including when rows exist but cancel
        ' out, such as 100 and -100.
        If Val(dblSum) <> 0 Then
            edfunGeneral_WL("    <Schedule10A >")
            strsql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Software Technology Park' order by grp"
            ' Each unit type is queried on its own with the same code and 10A filter plus an exact
            ' grp text, and is passed to edfunGeneral_10GEN2 with its own tag pair. The total
            ' element uses the sum taken over all groups.
            edfunGeneral_10GEN2("10A", strsql, "<DeductSTP>", "</DeductSTP>")
            strsql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units in Electronic Hadrware Technology Park' order by grp"
            edfunGeneral_10GEN2("10A", strsql, "<DeductEHTP>", "</DeductEHTP>")
            strsql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Free Trade Zone' order by grp"
            edfunGeneral_10GEN2("10A", strsql, "<DeductFTZ>", "</DeductFTZ>")
            strsql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Export Processing Zone' order by grp"
            edfunGeneral_10GEN2("10A", strsql, "<DeductEPZ>", "</DeductEPZ>")
            strsql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Special Economic Zone' order by grp"
            edfunGeneral_10GEN2("10A", strsql, "<DeductSEZ>", "</DeductSEZ>")

            edfunGeneral_WL("          <TotalDedUs10A>" & Val(dblSum) & "</TotalDedUs10A>")
            edfunGeneral_WL("    </Schedule10A>")
        End If
        strsql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10AA' and grp='Units located in Special Economic Zone' order by grp"
        ' Schedule 10AA is attempted for every year. Unlike the 10A parts, edfunGeneral_10GEN is
        ' passed both the outer schedule tags and the inner deduction tags.
        edfunGeneral_10GEN("10AA", strsql, "<Schedule10AA >", "<DeductSEZ>", "</DeductSEZ>", "</Schedule10AA>")

        ' The 10B and 10BA schedules are handled only before 2013, each from one fixed grp value.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            strsql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10B' and grp = 'Units located in 100  Export Oriented Units' order by grp"
            edfunGeneral_10GEN("10B", strsql, "<Schedule10B >", "<DeductEOU>", "</DeductEOU>", "</Schedule10B>")
            strsql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10BA' and grp='Exports of handmade wooden articles' order by grp"
            edfunGeneral_10GEN("10AB", strsql, "<Schedule10BA >", "<DeductHandWoodArt>", "</DeductHandWoodArt>", "</Schedule10BA>")
        End If


        ' Before 2012 the two 50 percent donation groups go through edfunGeneral_80_2019 only when
        ' their flag is True; otherwise they are treated as plain ranges. From 2012 all four
        ' donation groups always use edfunGeneral_80_2019.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_1("<Schedule80G >")
            edfunGeneral_80_2019("<Don100Percent>", "</Don100Percent>")
            If FLG_NO_50 = True Then
                edfunGeneral_80_2019("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            Else
                edfunGeneral_2("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            End If
            If FLG_50 = True Then
                edfunGeneral_80_2019("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            Else
                edfunGeneral_2("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            End If
            edfunGeneral_1("</TotalDonationsUs80G>")
            edfunGeneral_1("</Schedule80G>")
        Else
            edfunGeneral_1("<Schedule80G")
            edfunGeneral_80_2019("<Don100Percent>", "</Don100Percent>")
            edfunGeneral_80_2019("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            edfunGeneral_80_2019("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
            edfunGeneral_80_2019("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            edfunGeneral_1("<TotalDonationsUs80G>")
            edfunGeneral_1("<TotalEligibleDonationsUs80G>")
            edfunGeneral_1("</Schedule80G>")
        End If

        ' Before 2014 the 80-IA, IB and IC schedules are ranges. From 2014 three dedicated
        ' routines produce them. Both paths then share the North East element and the closing
        ' tags.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<Schedule80_IA >", "</Schedule80_IA>")
            edfunGeneral_2("<Schedule80_IB >", "</Schedule80_IB>")
            edfunGeneral_2("<Schedule80_IC >", "</DeductInUttaranchal>")
        Else
            Schedule80IA_2014()
            Schedule80IB_2014()
            Schedule80IC_2014()
        End If
        edfunGeneral_2("<DeductInNorthEast>", "</DeductInNorthEast>")
        edfunGeneral_1("</TotSchedule80_IC>")
        edfunGeneral_1("</Schedule80_IC>")


        edfunGeneral_2("<ScheduleVIA >", "</ScheduleVIA>")


        ' The securities transaction tax part is handled as two ranges, IncChrgSTT and
        ' TaxPaySTTAvgRate through RebateUs88E.
        edfunGeneral_1("<ScheduleSTTC >")
        edfunGeneral_2("<IncChrgSTT>", "</IncChrgSTT>")

        edfunGeneral_2("<TaxPaySTTAvgRate>", "</RebateUs88E>")
        edfunGeneral_1("</ScheduleSTTC>")


        ' Special-rate income rows go through edfunGeneral_2_SI. The total element and the
        ' schedule's closing tag are then handled separately.
        edfunGeneral_1("<ScheduleSI >")
        edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>")
        edfunGeneral_1("</TotSplRateIncTax>")

        edfunGeneral_1("</ScheduleSI>")
        ' Only 2013 to 2015 split exempt income around the firm and AOP profit share details.
        ' Every other year treats ScheduleEI as one range.
        If Val(Mid(GlYear, 1, 4)) >= 2013 And Val(Mid(GlYear, 1, 4)) < 2016 Then
            edfunGeneral_2("<ScheduleEI >", "</NetAgriIncOrOthrIncRule7>")
            edfunGeneral_2("<ShareOfProfitFirmAOPDtls>", "</ShareOfProfitFirmAOPDtls>")
            edfunGeneral_2("<TotalShareIncAOP>", "</TotalExemptInc>")
            edfunGeneral_1("</ScheduleEI>")
        Else
            edfunGeneral_2("<ScheduleEI >", "</ScheduleEI>")
        End If
        edfunGeneral_1("<ScheduleMAT >")
        ' The P&L lines in the MAT schedule end at profit before tax before 2012, and at profit
        ' after tax from 2012.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_2("<PLAcntPrepSchedVICompAct>", "</ProfBeforeTaxPLAcnt>")
        Else
            edfunGeneral_2("<PLAcntPrepSchedVICompAct>", "</ProfAfterTaxPLAcnt>")
        End If
        edfunGeneral_2("<Additions>", "</Additions>")
        edfunGeneral_2("<Deducts>", "</Deducts>")
        edfunGeneral_2("<BookProfUs115JB>", "</TaxPayableUs115JB>")
        edfunGeneral_1("</ScheduleMAT>")

        ' From 2013 MAT credit is split so that the credit-utilisation rows go through
        ' edfunGeneral_2_SI. From 2018 the current-year credit range is added before the totals.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            edfunGeneral_2("<ScheduleMATC >", "</ScheduleMATC>")
        Else
            edfunGeneral_2("<ScheduleMATC >", "</AmtOfTaxWithCred>")
            edfunGeneral_2_SI("<UtilMATCredAvl>", "</UtilMATCredAvl>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                edfunGeneral_2("<CurAssYr>", "</BalMATCredCFCurAY>")
            End If
            edfunGeneral_2("<TotMatCredGross>", "</TotMatCredSetOff>")
            edfunGeneral_2("<TotMatCredBF>", "</AmtMATLiabAllAssYrAvailSubseqYr>")
            edfunGeneral_1("</ScheduleMATC>")
        End If

        edfunGeneral_1("<ScheduleDDT >")

        ' Before 2014 DDT entries and the tax-paid range are handled separately. From 2014
        ' edfunGeneral_DDT_2014 covers the DDT part alone.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_DDT("<DDT>", "</DDT>")
            edfunGeneral_2("<TaxAndInterestPaid>", "</NetDDTPayableOrRefund>")
        Else
            edfunGeneral_DDT_2014("<DDT>", "</DDT>")
        End If

        edfunGeneral_1("</ScheduleDDT>")
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            edfunGeneral_2("<ScheduleFBI >", "</ScheduleFBI>")
            edfunGeneral_1("<ScheduleFB >")
            edfunGeneral_2("<FreeOrConcTktForEmpl>", "</TourTravelIncludForeign>")
            edfunGeneral_2("<ValueOfFringeBenefit>", "</TotValueOfFB>")
            edfunGeneral_1("</ScheduleFB>")
        End If

        edfunGeneral_IT("<ScheduleIT >", "</ScheduleIT>")

        edfunGeneral_1("<ScheduleTDS2 >")
        ' The third argument is 1 for the TDS on other-than-salary part. The TDS3 part below
        ' passes 2, as does the pre-2014 TCS part.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_TDS2("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
        Else
            edfunGeneral_TDS2_2014("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
        End If


        ' From 2015 the total is appended with ADDSTR only when it is positive or TempT2 is True.
        ' A zero total with TempT2 False writes no total element.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDSOTHSAL_2015 > 0 Or TempT2 = True) Then
            ADDSTR("<TotalTDSonOthThanSals>" & TDSOTHSAL_2015 & "</TotalTDSonOthThanSals>")
        End If
        edfunGeneral_1("</ScheduleTDS2>")


        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            edfunGeneral_1("<ScheduleTDS3 >")
            edfunGeneral_TDS2_2014("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2)

            ' Same rule as the TDS2 total, using TDS3OTHSAL_2015 and TempT3.
            If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDS3OTHSAL_2015 > 0 Or TempT3 = True) Then
                ADDSTR("<TotalTDS3OnOthThanSal>" & TDS3OTHSAL_2015 & "</TotalTDS3OnOthThanSal>")
            End If
            edfunGeneral_1("</ScheduleTDS3>")
        End If

        edfunGeneral_1("<ScheduleTCS >")
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_TDS2("<TCSDetails>", "</TCSDetails>", 2)
        Else
            edfunGeneral_TCS2014("<TCSDetails>", "</TCSDetails>")
        End If


        ' The TCS total has no companion flag, so a zero or negative TCS_2015 never writes
        ' TotalSchTCS.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
            ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        End If

        edfunGeneral_1("</ScheduleTCS>")

        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            edfunGeneral_FBT("<ScheduleFBT >", "</ScheduleFBT>")
        End If
        edfunGeneral_DDTP("<ScheduleDDTP >", "</ScheduleDDTP>")

        If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<ITRScheduleUD >", "</ITRScheduleUD>")
        End If
        ' For 2012 and 2013, ScheduleTR, the ScheduleFA range and ScheduleFSI are used. From 2014,
        ' ScheduleFSI_2014_Details is called with ds and ScheduleTR1 is built from its rows and
        ' summary tags, followed by the ScheduleFA range.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                ScheduleTR()
                edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>")
                ScheduleFSI()
            Else
                ScheduleFSI_2014_Details(ds)
                edfunGeneral_1("<ScheduleTR1 >")
                edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>")
                edfunGeneral_1("<TotalIncomeOutIndia>")
                edfunGeneral_1("<TotalTaxReliefOutsideIndia>")
                edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>")
                edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>")
                edfunGeneral_1("<TaxPaidOutsideIndFlg>")
                edfunGeneral_1("</ScheduleTR1>")
                edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>")
            End If
        End If

        ' The GST-related parts from edfunGeneral_EXPGST and edfunGeneral_PRGST are added only
        ' from 2018, just before the closing tags.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            edfunGeneral_EXPGST()
            edfunGeneral_PRGST()
        End If

        ' Before 2014 one call spans the ITR6 and ITR closing tags with the extra True argument.
        ' From 2014 ITR6 is closed on its own first.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("</ITR6>", "</ITR>", True)
        Else
            edfunGeneral_1("</ITR6>")
            edfunGeneral_2("</ITR>", "</ITR>", True)
        End If

        CorrTrading()

        ' An exact match on the full year string picks the header routine. Any other value falls
        ' to edfunGeneral_ITR_2014, so "2014-15" and "2019-20" both use it.
        If GlYear = "2007-08" Then
            edfunGeneral_ITR()
        ElseIf GlYear = "2008-09" Then
            edfunGeneral_ITR_2008()
        ElseIf GlYear = "2009-10" Then
            edfunGeneral_ITR_2009()
        ElseIf GlYear = "2010-11" Then
            edfunGeneral_ITR_2010()
        ElseIf GlYear = "2011-12" Then
            edfunGeneral_ITR_2011()
        ElseIf GlYear = "2012-13" Then
            edfunGeneral_ITR_2012()
        ElseIf GlYear = "2013-14" Then
            edfunGeneral_ITR_2013()
        Else
            edfunGeneral_ITR_2014()
        End If
        edfunGeneral_ITR1()
        edfunGeneral_PIN()

        Remarks()

        Dim wsDigest_1 As FileStream
        Dim oRead_1 As System.IO.StreamReader
        Dim Readdetails As String
        Dim Wrt As StreamWriter
        Dim Dt As FileInfo
        Dim CopyDt As System.IO.FileInfo

        Dim obj_iniFile As clsIniFile

        ' "-" is the default digest and also the content of the placeholder Digest element
        ' searched for below. For years before 2015 nothing replaces it.
        Dim strDigest As String = "-"
        Dim objProcess1 As System.Diagnostics.Process

        If Val(Mid(GlYear, 1, 4)) >= 2015 Then

            ' If the external program is not in the startup folder, a message is shown and the
            ' file stays as written, with the placeholder digest.
            Dim fiPath As New System.IO.FileInfo(Application.StartupPath & "\iTAX_ITR.exe")
            If fiPath.Exists = True Then
                ' The program gets one argument of three fields joined by "^", with ClientPath in
                ' the middle. Each year from 2015 to 2019 has its own outer fields, and 2020 and
                ' later share one set.
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    objProcess1 = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "APP_ID_2015" & "^" & ClientPath & "^" & "SECRET_KEY_2015")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    objProcess1 = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "APP_ID_2016" & "^" & ClientPath & "^" & "SECRET_KEY_2016")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    objProcess1 = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "APP_ID_2017" & "^" & ClientPath & "^" & "SECRET_KEY_2017")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                    objProcess1 = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "APP_ID_2018" & "^" & ClientPath & "^" & "SECRET_KEY_2018")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then
                    objProcess1 = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "APP_ID_2019" & "^" & ClientPath & "^" & "SECRET_KEY_2019")
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    objProcess1 = Process.Start(IO.Path.Combine(Application.StartupPath, "iTAX_ITR.exe"), "APP_ID_2020" & "^" & ClientPath & "^" & "SECRET_KEY_2020")
                End If

                ' The loop returns only after the process has exited, so this method does not
                ' finish until then. The digest is then read from TempITR.ini under section ITR.
                While True

                    If objProcess1.HasExited Then
                        obj_iniFile = New clsIniFile
                        obj_iniFile.INIFileName = Application.StartupPath & "\TempITR.ini"
                        ' The INI key is ClientPath with every space removed, so "C:\My
                        ' Files\r.xml" is looked up as "C:\MyFiles\r.xml". Each occurrence of the
                        ' fixed marker text in the value is replaced by "=".
                        strDigest = Replace(obj_iniFile.GetValue("ITR", Replace(ClientPath, " ", "")), "###1234###", "=")
                        obj_iniFile = Nothing
                        Exit While
                    End If
                End While
                ' The file is copied line by line into ClientPath & "_Dup". Append mode adds to
                ' any _Dup file already present rather than starting a new one.
                fs = New FileStream(ClientPath, System.IO.FileMode.Open)
                wsDigest_1 = New FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
                Wrt = New StreamWriter(wsDigest_1)
                oRead_1 = New System.IO.StreamReader(fs)

                While oRead_1.Peek > -1
                    Readdetails = oRead_1.ReadLine()
                    ' Only a line holding the exact text <ITRForm:Digest>-</ITRForm:Digest> is
                    ' changed. Every other line is copied unchanged.
                    Readdetails = Replace(Readdetails, "<ITRForm:Digest>-</ITRForm:Digest>", "<ITRForm:Digest>" & strDigest & "</ITRForm:Digest>")
                    Wrt.WriteLine(Readdetails)


                End While

                ' Closing the reader also closes fs, and closing the writer flushes the copy. Both
                ' must happen before CopyTo overwrites ClientPath.
                oRead_1.Close()
                Wrt.Close()
                Dt = New FileInfo(ClientPath & "_Dup")
                ' Overwriting the original with the copy and then deleting the copy leaves only
                ' ClientPath, now holding the digest.
                CopyDt = Dt.CopyTo(ClientPath, True)
                Dt.Delete()

            Else
                MsgBox("Please update the software to generate the return")
            End If
        End If
    End Sub

End Class
